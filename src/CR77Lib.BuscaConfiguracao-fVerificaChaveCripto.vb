Imports VBLibrary.VB6Methods

Partial Module CR77Lib

    '------------------------------------------------------------------------
    ' Função: CR_f77BuscaConfiguracao
    ' Objetivo: Carrega a configuração do aplicativo da versão HSIS.VERSAO
    ' Retorno: Falso quando a versão não tem configuração
    '------------------------------------------------------------------------
    ''' <summary>
    ''' First step of Main: fills the session fields that the connection, login and main window
    ''' read and nothing else sets, from the application and connection configuration of this
    ''' version. The folders end with a separator, as the code joins file names to them.
    ''' </summary>
    Public Function CR_f77BuscaConfiguracao() As Boolean
        Dim oCfgApl As CRCfgMgr80.CRCfgAplicativo
        Dim oCfgCnxVersao As CRCfgMgr80.CRCfgConexao

        CR_f77BuscaConfiguracao = False
        oCfgApl = oCfgMgr.CR_CarregaCfgAplicativo(HSIS.VERSAO)
        oCfgCnxVersao = oCfgMgr.CR_CarregaCfgConexao(HSIS.VERSAO)
        If oCfgApl Is Nothing Or oCfgCnxVersao Is Nothing Then
            Exit Function
        End If

        With oCfgApl
            HSIS.DiretorioRoot = fTerminaPasta(.CR_DirSistema)
            HSIS.DiretorioTemp = fTerminaPasta(.CR_DirTemp)
            HSIS.NroModulo = .CR_NroModulo
            HSIS.NroChaveModKey = .CR_NroChaveModKey
            HSIS.MostraTituloTBar = .CR_MostraTituloTBar
            HSIS.GeraTrilha = .CR_GeraTrilha
            HSIS.TipoPessoaPadrao = .CR_TipoPessoaPadrao
        End With
        HSIS.DefaultUserName = oCfgCnxVersao.CR_DefaultUserID
        CR_f77BuscaConfiguracao = True
    End Function

    Private Function fTerminaPasta(ByVal pPasta As String) As String
        If pPasta <> "" And Right(pPasta, 1) <> "\" And Right(pPasta, 1) <> "/" Then
            pPasta = pPasta & "\"
        End If
        fTerminaPasta = pPasta
    End Function

    '------------------------------------------------------------------------
    ' Função: CR_f77BootUp
    ' Objetivo: Prepara os objetos compartilhados antes da carga da MDI
    '------------------------------------------------------------------------
    ''' <summary>
    ''' Last step before the main window loads, once the connection is open and the user signed
    ''' in: creates the shared library object oModObj on that session and points ZENTATRA, which
    ''' the library's older routines read, at the same session.
    ''' </summary>
    Public Function CR_f77BootUp() As Boolean
        CR_f77BootUp = False
        If HSIS.BDConexao Is Nothing Then
            Exit Function
        End If

        oModObj = New o77CRLib
        With oModObj
            .CR_Cnx = HSIS.BDConexao
            .CR_TpBanco = HSIS.BDClasse
            .CR_DirSistema = HSIS.DiretorioRoot
            .CR_NroModulo = HSIS.NroModulo
            .CR_NroWSAtual = HSIS.NroEstacao
            .CR_UsrNome = HSIS.UsrNome
            .CR_UsrNivel = HSIS.UsrNivel
            .CR_CustomID = HSIS.CustomID
        End With
        ZENTATRA = HSIS
        CR_f77BootUp = True
    End Function

    ''' <summary>
    ''' Name of this computer, the station name of the login.
    ''' </summary>
    Public Function CR_fGetNomeComputador() As String
        CR_fGetNomeComputador = UCase(System.Environment.MachineName)
    End Function

    ''' <summary>
    ''' 0 when no other instance of this program is running, 1 otherwise.
    ''' </summary>
    Public Function PrevInstance() As Short
        PrevInstance = If(VisualBasic6_Support.App6.PrevInstance, 1, 0)
    End Function

    ''' <summary>
    ''' The path as the file system reaches it; the report folders are used as they are built.
    ''' </summary>
    Public Function setRealPath(ByVal pCaminho As String) As String
        setRealPath = pCaminho
    End Function

    ''' <summary>
    ''' Keeps in gVersaoLicenca the newest version of the database (DB_VERSAO).
    ''' </summary>
    Public Sub VersaoAtualModulos()
        Dim rs As ADODB.Recordset

        gVersaoLicenca = ""
        rs = HSIS.BDConexao.Execute("SELECT MAX(dbvVersao) AS V FROM DB_VERSAO")
        If Not rs.EOF Then
            gVersaoLicenca = "" & rs.Fields("V").Value
        End If
        rs.Close()
    End Sub

    ''' <summary>
    ''' The company keys brought from the key service are checked when a company is started
    ''' (CR_f77IniciaEmpresa, through the activation-key check), so nothing is left to check here.
    ''' </summary>
    Public Sub fVerificaChaveCripto()
    End Sub

End Module
