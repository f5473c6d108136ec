' Plain stand-in for the framework's sign-in service (CRLgnMgr80): gives the profile of the user
' asked for, as a supervisor, without asking for a password, and remembers the sign-in for the
' audit trail.

Imports System
Imports CRComum

Namespace CRLgnMgr80

    ''' <summary>
    ''' The sign-in manager (the program's global oLogin). No dialog and no password: each login
    ''' call answers a supervisor profile (level 0, privileges "1111") for the user asked for:
    ''' the TD_ConexLoginAtivo's UserID, or the argument, or else CR_DefUserID. When that leaves no
    ''' user the profile's CR_UserID is "" (the program reads that as a cancelled login). Every
    ''' start is the station's first login (CR_PrimeiroLogin True) and the station is number 1.
    ''' </summary>
    Public Class CRGerenciadorLogin

        ''' <summary>A login to reuse, carried between programs (a VB6 user type).</summary>
        Public Structure TD_ConexLoginAtivo
            Dim CodEmpresa As String
            Dim FonteDados As String
            Dim NroEstacao As Short
            Dim UserID As String
            Dim UsrNivel As Short
        End Structure

        Private Const EstacaoUnica As Short = 1

        Private mBDConexao As ADODB.Connection
        Private mBDClasse As Short
        Private mBDCnxStr As String = ""
        Private mNomeEstacao As String = ""
        Private mNroModulo As Short
        Private mDefUserID As String = ""
        Private mCodEmpresa As String = ""

        Public Sub New()
        End Sub

        ''' <summary>The program's connection, when it hands one.</summary>
        Public Property CR_BDConexao() As ADODB.Connection
            Get
                Return mBDConexao
            End Get
            Set(ByVal value As ADODB.Connection)
                mBDConexao = value
            End Set
        End Property

        Public Property CR_BDClasse() As Short
            Get
                Return mBDClasse
            End Get
            Set(ByVal value As Short)
                mBDClasse = value
            End Set
        End Property

        ''' <summary>The program's connection string.</summary>
        Public Property CR_BDCnxStr() As String
            Get
                Return mBDCnxStr
            End Get
            Set(ByVal value As String)
                mBDCnxStr = If(value, "")
            End Set
        End Property

        ''' <summary>The computer's name.</summary>
        Public Property CR_NomeEstacao() As String
            Get
                Return mNomeEstacao
            End Get
            Set(ByVal value As String)
                mNomeEstacao = If(value, "")
            End Set
        End Property

        ''' <summary>The module signing in (9 the manager).</summary>
        Public Property CR_NroModulo() As Short
            Get
                Return mNroModulo
            End Get
            Set(ByVal value As Short)
                mNroModulo = value
            End Set
        End Property

        ''' <summary>The user signed in when no other is asked for.</summary>
        Public Property CR_DefUserID() As String
            Get
                Return mDefUserID
            End Get
            Set(ByVal value As String)
                mDefUserID = If(value, "")
            End Set
        End Property

        ''' <summary>The company selected; kept only.</summary>
        Public Property CR_CodEmpresa() As String
            Get
                Return mCodEmpresa
            End Get
            Set(ByVal value As String)
                mCodEmpresa = If(value, "")
            End Set
        End Property

        ''' <summary>The station number of the sign-in: always 1.</summary>
        Public ReadOnly Property CR_NroEstacao() As Short
            Get
                Return EstacaoUnica
            End Get
        End Property

        ''' <summary>Whether this is the station's first login: every start is.</summary>
        Public ReadOnly Property CR_PrimeiroLogin() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>The operator's login, with no login to reuse: CR_DefUserID.</summary>
        Public Function CR_LoginOperador() As CRPerfil
            Return Entra(mDefUserID)
        End Function

        ''' <summary>The operator's login reusing pLoginAtivo: its UserID, or CR_DefUserID when it has none.</summary>
        Public Function CR_LoginOperador(ByVal pLoginAtivo As TD_ConexLoginAtivo) As CRPerfil
            Dim usuario As String = If(pLoginAtivo.UserID, "").Trim()
            Return Entra(If(usuario <> "", usuario, mDefUserID))
        End Function

        ''' <summary>The profile of pUserID (CR_DefUserID when "").</summary>
        Public Function CR_BuscaPrivPerfil(ByVal pUserID As String) As CRPerfil
            Dim usuario As String = If(pUserID, "").Trim()
            Return Entra(If(usuario <> "", usuario, mDefUserID))
        End Function

        ''' <summary>The manager module's login: CR_DefUserID.</summary>
        Public Function CR_LoginGerenciador() As CRPerfil
            Return Entra(mDefUserID)
        End Function

        ''' <summary>Ends the sign-in: the audit trail no longer has a signed-in user.</summary>
        Public Sub CR_EfetuaLogout()
            SessaoLogin.Encerra()
        End Sub

        ''' <summary>Whether the typed password is the stored one (plain comparison, letter case counts).</summary>
        Public Function CR_ComparaSenhas(ByVal pSenhaDigitada As String, ByVal pSenhaGravada As String) As Boolean
            Return String.Equals(If(pSenhaDigitada, ""), If(pSenhaGravada, ""), StringComparison.Ordinal)
        End Function

        Private Function Entra(ByVal usuario As String) As CRPerfil
            Dim perfil As New CRPerfil(If(usuario, "").Trim())
            If perfil.CR_UserID <> "" Then
                SessaoLogin.Registra(mBDConexao, mBDCnxStr, mBDClasse, perfil.CR_UserID, mNomeEstacao, mNroModulo)
            End If
            Return perfil
        End Function

    End Class

    ''' <summary>
    ''' The profile of a signed-in user: always a supervisor (level 0, "Supervisor", privileges
    ''' "1111"), not the system administrator. CR_UserID "" means nobody signed in.
    ''' </summary>
    Public Class CRPerfil

        Private Const NivelSupervisor As Short = 0

        Private ReadOnly mUserID As String = ""

        Public Sub New()
        End Sub

        Friend Sub New(ByVal userID As String)
            mUserID = If(userID, "")
        End Sub

        Public ReadOnly Property CR_UserID() As String
            Get
                Return mUserID
            End Get
        End Property

        ''' <summary>0: supervisor.</summary>
        Public ReadOnly Property CR_UserNivel() As Short
            Get
                Return NivelSupervisor
            End Get
        End Property

        Public ReadOnly Property CR_UserNomeNivel() As String
            Get
                Return "Supervisor"
            End Get
        End Property

        ''' <summary>One character per privilege, "1" granted: all four.</summary>
        Public ReadOnly Property CR_UserPrivilegioNivel() As String
            Get
                Return "1111"
            End Get
        End Property

        Public ReadOnly Property CR_SysAdmin() As Boolean
            Get
                Return False
            End Get
        End Property

    End Class

End Namespace
