' Replacement for the framework's connection manager (CRCnxMgr80): chooses a connection
' registration, builds its connection strings as the program's own start-up does and opens the
' ADODB connection.

Imports System
Imports Microsoft.VisualBasic
Imports CRCfgMgr80
Imports CRComum

Namespace CRCnxMgr80

    ''' <summary>
    ''' The active connection as the program carries it between calls (a VB6 user type).
    ''' </summary>
    Public Structure TD_ConexaoAtiva
        ''' <summary>The data source of the connection; asks CR_AbreConexao for that registration.</summary>
        Dim FonteDados As String
    End Structure

    ''' <summary>
    ''' Opens the program's database connection (the global oCnxMgr). There is no chooser dialog:
    ''' the registration is CR_NroDSNSilencioso's (1-based) when it is above 0 and names one; else
    ''' the one whose FonteDados the given TD_ConexaoAtiva names; else the first with DSNDefault =
    ''' 1; else the first one.
    ''' </summary>
    Public Class CRGerenciadorConexao

        ' Connection method of a registration that goes through an ODBC data source.
        Private Const MetodoODBC As Short = 1

        Private mVersao As String = ""
        Private mNroDSNSilencioso As Short
        Private mRegConexao As CRRegConexao
        Private mCnxString As String = ""
        Private mCnxStrRelats As String = ""
        Private mConexao As ADODB.Connection

        Public Sub New()
        End Sub

        ''' <summary>The program version ("8.0"): the connection configuration read is that version's.</summary>
        Public Property CR_Versao() As String
            Get
                Return mVersao
            End Get
            Set(ByVal value As String)
                mVersao = If(value, "")
            End Set
        End Property

        ''' <summary>The registration to use, 1-based; 0 leaves the choice to the rules above.</summary>
        Public Property CR_NroDSNSilencioso() As Short
            Get
                Return mNroDSNSilencioso
            End Get
            Set(ByVal value As Short)
                mNroDSNSilencioso = value
            End Set
        End Property

        ''' <summary>The registration of the connection opened by the last CR_AbreConexao; Nothing when none was opened.</summary>
        Public ReadOnly Property CR_BDRegConexao() As CRRegConexao
            Get
                Return mRegConexao
            End Get
        End Property

        ''' <summary>The ADO connection string of the connection opened.</summary>
        Public ReadOnly Property CR_BDCnxString() As String
            Get
                Return mCnxString
            End Get
        End Property

        ''' <summary>The connection string for the reports.</summary>
        Public ReadOnly Property CR_BDCnxStrRelats() As String
            Get
                Return mCnxStrRelats
            End Get
        End Property

        ''' <summary>The connection opened.</summary>
        Public ReadOnly Property CR_BDConexao() As ADODB.Connection
            Get
                Return mConexao
            End Get
        End Property

        ''' <summary>
        ''' Chooses the registration and opens its connection; the report data source is the
        ''' version's DSNRelatorios (or the registration's own data source). The silent flag and the
        ''' add-on flag change nothing, as there is no dialog. Returns the connection as
        ''' TD_ConexaoAtiva. An open failure is raised (CR_BDRegConexao stays Nothing); with no
        ''' registration at all nothing is opened and CR_BDRegConexao stays Nothing.
        ''' </summary>
        Public Function CR_AbreConexao(ByVal pTipoCursor As Short, ByVal pLoginSilencioso As Boolean,
                                       ByVal pConexaoAtiva As TD_ConexaoAtiva, ByVal pAddonB1 As Boolean) As TD_ConexaoAtiva
            Dim dsnRelatorios As String = ""
            Dim cfg As CRCfgConexao = New CRGerenciadorConfiguracao().CR_CarregaCfgConexao(mVersao)
            If cfg IsNot Nothing Then dsnRelatorios = cfg.CR_DSNRelatorios()
            Return Abre(pTipoCursor, pConexaoAtiva, dsnRelatorios)
        End Function

        ''' <summary>
        ''' As the other overload, with the report data source given (pDSNRelatorios; "" takes the
        ''' registration's own). pDirSistema is kept for nothing: the registrations are read from
        ''' the settings file beside the executable.
        ''' </summary>
        Public Function CR_AbreConexao(ByVal pTipoCursor As Short, ByVal pLoginSilencioso As Boolean,
                                       ByVal pConexaoAtiva As TD_ConexaoAtiva, ByVal pDirSistema As String,
                                       ByVal pDSNRelatorios As String, ByVal pAddonB1 As Boolean) As TD_ConexaoAtiva
            Return Abre(pTipoCursor, pConexaoAtiva, If(pDSNRelatorios, ""))
        End Function

        Private Function Abre(ByVal pTipoCursor As Short, ByVal pConexaoAtiva As TD_ConexaoAtiva, ByVal dsnRelatorios As String) As TD_ConexaoAtiva
            mRegConexao = Nothing
            mCnxString = ""
            mCnxStrRelats = ""
            mConexao = Nothing

            Dim reg As CRRegConexao = EscolheRegistro(New CRRegConexaoMgr().BuscaRegistros(False), pConexaoAtiva.FonteDados)
            If reg Is Nothing Then Return pConexaoAtiva

            Dim cnxString As String = ""
            Dim cnxStrRelats As String = ""
            MontaStrings(reg, dsnRelatorios, cnxString, cnxStrRelats)

            Dim cnx As New ADODB.Connection
            cnx.ConnectionTimeout = 300
            If pTipoCursor = 1 OrElse reg.TipoBD = BancoDados.ClasseSQLServer Then
                cnx.CursorLocation = ADODB.CursorLocationEnum.adUseServer
            Else
                cnx.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            End If
            cnx.Open(cnxString)
            Try
                BancoDados.AjustaSessao(cnx, reg.TipoBD)
                If reg.TipoBD = BancoDados.ClasseSQLServer AndAlso reg.UseSPAppRole = 1 Then
                    AtivaPapelAplicacao(cnx, reg.UserID, reg.UserPWD)
                End If
            Catch
                cnx.Close()
                Throw
            End Try

            mConexao = cnx
            mCnxString = cnxString
            mCnxStrRelats = cnxStrRelats
            mRegConexao = reg
            Dim resultado As TD_ConexaoAtiva
            resultado.FonteDados = reg.FonteDados
            Return resultado
        End Function

        Private Function EscolheRegistro(ByVal registros As Collection, ByVal fonteDados As String) As CRRegConexao
            If registros.Count = 0 Then Return Nothing
            If mNroDSNSilencioso > 0 AndAlso mNroDSNSilencioso <= registros.Count Then
                Return CType(registros.Item(CInt(mNroDSNSilencioso)), CRRegConexao)
            End If
            If fonteDados IsNot Nothing AndAlso fonteDados.Trim() <> "" Then
                For Each reg As CRRegConexao In registros
                    If String.Equals(reg.FonteDados, fonteDados.Trim(), StringComparison.OrdinalIgnoreCase) Then Return reg
                Next
            End If
            For Each reg As CRRegConexao In registros
                If reg.DSNDefault = 1 Then Return reg
            Next
            Return CType(registros.Item(1), CRRegConexao)
        End Function

        ''' <summary>
        ''' The connection strings, as the program's own start-up builds them (A_Main.sAbreConexao).
        ''' ODBC method: "DSN=..." with the user and password, except Access (no user) and a trusted
        ''' SQL Server. Other methods: the engine's OLE DB provider.
        ''' </summary>
        Private Shared Sub MontaStrings(ByVal reg As CRRegConexao, ByVal dsnRelatorios As String, ByRef cnxString As String, ByRef cnxStrRelats As String)
            Dim dsnRel As String = dsnRelatorios
            If reg.Metodo = MetodoODBC Then
                If dsnRel = "" Then dsnRel = reg.FonteDados
                If reg.TipoBD = BancoDados.ClasseAccess Then
                    cnxString = "DSN=" & reg.FonteDados
                    cnxStrRelats = cnxString
                ElseIf reg.TipoBD = BancoDados.ClasseSQLServer Then
                    If reg.Trusted Then
                        cnxString = "DSN=" & reg.FonteDados
                        cnxStrRelats = "DSN=" & dsnRel & ";UID= ;PWD="
                    Else
                        cnxString = "DSN=" & reg.FonteDados & ";UID=" & reg.UserID & ";PWD=" & reg.UserPWD
                        cnxStrRelats = "DSN=" & reg.Servidor & ";DSQ=" & reg.FonteDados & ";UID=<<Use Integrated Security>>"
                    End If
                Else
                    cnxString = "DSN=" & reg.FonteDados & ";UID=" & reg.UserID & ";PWD=" & reg.UserPWD
                    cnxStrRelats = "DSN=" & dsnRel & ";UID=" & reg.UserID & ";PWD=" & reg.UserPWD
                End If
            Else
                If reg.TipoBD = BancoDados.ClasseAccess Then
                    cnxString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & reg.PathBD
                    cnxStrRelats = "DSN=" & dsnRel
                ElseIf reg.TipoBD = BancoDados.ClasseSQLServer Then
                    cnxString = "Provider=SQLOLEDB.1;Initial Catalog=" & reg.FonteDados & ";Data Source=" & reg.Servidor
                    cnxString &= If(reg.PersistSecInfo <> 0, ";Persist Security Info=True", ";Persist Security Info=False")
                    If reg.Trusted Then
                        cnxString &= ";Integrated Security =" & reg.ProtIntSec
                        cnxStrRelats = "DSN=" & reg.Servidor & ";DSQ=" & reg.FonteDados & ";UID=<<Use Integrated Security>>"
                    Else
                        cnxString &= ";User ID=" & reg.UserID & ";Password=" & reg.UserPWD
                        cnxStrRelats = "DSN=" & reg.Servidor & ";DSQ=" & reg.FonteDados & ";UID=" & reg.UserID & ";PWD=" & reg.UserPWD
                    End If
                Else
                    cnxString = "Provider=oraOLEDB.Oracle;Data Source=" & reg.FonteDados & ";User ID=" & reg.UserID & ";Password=" & reg.UserPWD
                    If reg.OleDBNET = 1 Then cnxString &= ";OLEDB.NET=True"
                    cnxStrRelats = "DSN=" & dsnRel & ";UID=" & reg.UserID & ";PWD=" & reg.UserPWD
                End If
            End If
        End Sub

        ''' <summary>SQL Server application role of the registration (sp_setapprole), as the program does.</summary>
        Private Shared Sub AtivaPapelAplicacao(ByVal cnx As ADODB.Connection, ByVal papel As String, ByVal senha As String)
            Dim cmd As New ADODB.Command
            cmd.Parameters.Append(cmd.CreateParameter("NomeRegra", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 25, papel))
            cmd.Parameters.Append(cmd.CreateParameter("Senha", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 25, senha))
            cmd.CommandText = "sp_setapprole"
            cmd.CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
            cmd.ActiveConnection = cnx
            cmd.Execute()
        End Sub

    End Class

End Namespace
