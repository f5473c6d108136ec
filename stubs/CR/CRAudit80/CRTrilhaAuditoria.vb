' Replacement for the framework's audit trail (CRAudit80): writes a line to SIS_TRILHA_AUDITORIA
' with the company, user, station and module of the session.

Imports System
Imports Microsoft.VisualBasic
Imports CRComum

Namespace CRAudit80

    ''' <summary>
    ''' Records audit lines. Whatever its own properties leave unset comes from the last sign-in
    ''' made through the sign-in stand-in (CRLgnMgr80.CRGerenciadorLogin): the user, the station
    ''' name, the module and the database (its connection, or a connection opened from its
    ''' connection string). The program's global oAudit is given only the company code.
    ''' </summary>
    Public Class CRTrilhaAuditoria

        ''' <summary>The connection to write with (the program passes this field ByRef to SetaConexao).</summary>
        Public CR_iConexao As ADODB.Connection

        Private mCodEmpresa As String = ""
        Private mUserID As String = ""
        Private mClasseBD As Short = -1
        Private mConexaoPropria As ADODB.Connection

        Public Sub New()
        End Sub

        ''' <summary>The company of the next lines.</summary>
        Public Property CR_aCodEmpresa() As String
            Get
                Return mCodEmpresa
            End Get
            Set(ByVal value As String)
                mCodEmpresa = If(value, "")
            End Set
        End Property

        ''' <summary>The user of the next lines; when "" the signed-in user is recorded.</summary>
        Public Property CR_aUserID() As String
            Get
                Return mUserID
            End Get
            Set(ByVal value As String)
                mUserID = If(value, "")
            End Set
        End Property

        ''' <summary>The database class; when not set, the sign-in's.</summary>
        Public Property CR_iClasseBD() As Short
            Get
                Return mClasseBD
            End Get
            Set(ByVal value As Short)
                mClasseBD = value
            End Set
        End Property

        ''' <summary>
        ''' Inserts (traDataHora = now, traCodEmpresa, traUserID, traNomeEstacao, traNroModulo,
        ''' traDescricao = pDescricao) into SIS_TRILHA_AUDITORIA. With no connection of its own and
        ''' no sign-in to take one from it raises error 3709; a database failure is raised too.
        ''' </summary>
        Public Sub CR_Registra(ByVal pDescricao As String)
            Dim usuario As String = If(mUserID <> "", mUserID, SessaoLogin.UserID)
            BancoDados.Executa(Conexao(),
                "INSERT INTO SIS_TRILHA_AUDITORIA (traDataHora, traCodEmpresa, traUserID, traNomeEstacao, traNroModulo, traDescricao) VALUES (?, ?, ?, ?, ?, ?)",
                DateTime.Now, mCodEmpresa, usuario, SessaoLogin.NomeEstacao, SessaoLogin.NroModulo, If(pDescricao, ""))
        End Sub

        ' Its own connection, else the sign-in's, else one opened from the sign-in's connection string.
        Private Function Conexao() As ADODB.Connection
            If BancoDados.EstaAberta(CR_iConexao) Then Return CR_iConexao
            Dim daSessao As ADODB.Connection = SessaoLogin.Conexao
            If BancoDados.EstaAberta(daSessao) Then Return daSessao
            If BancoDados.EstaAberta(mConexaoPropria) Then Return mConexaoPropria
            If SessaoLogin.CnxString = "" Then
                Err.Raise(3709, "CRTrilhaAuditoria", "Não há conexão para gravar a trilha de auditoria: nenhum login foi feito.")
            End If
            mConexaoPropria = BancoDados.AbreConexao(SessaoLogin.CnxString, If(mClasseBD >= 0, mClasseBD, SessaoLogin.ClasseBD))
            Return mConexaoPropria
        End Function

    End Class

End Namespace
