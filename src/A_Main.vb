' Starts the application and connects it to its database. Main reads the command line. If a silent
' switch (/S or \S) is given and config.ini exists beside the executable, it takes a local path:
' read settings from config.ini, pick a connection registration, open an ADODB connection, log in
' a fixed user, check the license, and log each step with gravaLog. Otherwise it uses the shared
' open, login and license routines. The local path calls CR_f77AbreConexaoLocal, then
' CR_AbreConexao, then sAbreConexao, and passes the chosen registration, connection strings and
' connection through the module fields.
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports VBLibrary
Imports VisualBasic6_Support
Module A_Main
    ''' <summary>
    ''' Win32 imports used only by TimerProc, to stop its timer and push Enter into the dialog it
    ''' finds.
    ''' </summary>
    Private Declare Function KillTimer Lib "user32" (ByVal hWnd As Integer, ByVal nIDEvent As Integer) As Integer
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As Integer) As Integer
    Public Const CT_CLIENTE As String = "Todos"
    Public Const CT_NomeProgDebug As String = "PONTOEL"
    Public Owner As Object
    Public Const AtrasoArtigo58CLT As Short = 5

    Public bImportacaoAutomatica As Boolean

    ''' <summary>
    ''' Set by Main when config.ini exists. Together with a /S or \S switch it selects the local
    ''' startup path. CR_f77AbreConexaoLocal's error handler uses the same test to decide between
    ''' logging and showing a message.
    ''' </summary>
    Public bConfig As Boolean
    ''' <summary>
    ''' One-based position in mRegs of the registration whose FonteDados matches the ODBC= setting,
    ''' compared case-insensitively. It stays 0 when only one registration exists or none matches.
    ''' CR_AbreConexao reads it directly to choose the registration in silent mode.
    ''' </summary>
    Private mNroFonteODBC As Short
    ''' <summary>
    ''' Connection opened by sAbreConexao. CR_AbreConexao sets it to Nothing when anything fails,
    ''' and CR_f77AbreConexaoLocal treats Nothing as failure.
    ''' </summary>
    Public mCon As ADODB.Connection
    Public oCadCP_NB As o77CadCP_NB = New o77CadCP_NB
    Public oCP_NB As o77CP_NB = New o77CP_NB
    Public oCadCP_BN As o77CadCP_BN = New o77CadCP_BN
    Public oCP_BN As o77CP_BN = New o77CP_BN

    Public sDescrAfast As String = ""
    Public sDescrAfast2 As String = ""

    ''' <summary>
    ''' Full path of config.ini. gravaLog builds its log path by replacing "config.ini" with
    ''' "imp_log.txt", so the log sits in the same folder.
    ''' </summary>
    Public sCaminho As String = ""
    ''' <summary>
    ''' Configuration objects shared by Main and CR_AbreConexao. Main replaces oCfgCnx with the
    ''' configuration loaded for the current version.
    ''' </summary>
    Public oCfgMgr As CRCfgMgr80.CRGerenciadorConfiguracao = New CRCfgMgr80.CRGerenciadorConfiguracao
    Public oCfgCnx As CRCfgMgr80.CRCfgConexao = New CRCfgMgr80.CRCfgConexao
    Public oRegMgr As CRCfgMgr80.CRRegConexaoMgr = New CRCfgMgr80.CRRegConexaoMgr
    ''' <summary>
    ''' Registration list from BuscaRegistros. Main fills it first, and CR_AbreConexao reloads it
    ''' before choosing a registration.
    ''' </summary>
    Public mRegs As Collection = New Collection
    ''' <summary>
    ''' Currently selected registration. Main's For Each loop leaves the matched item here,
    ''' CR_AbreConexao may replace it, and sAbreConexao builds the connection string from it and
    ''' sets it to Nothing on failure.
    ''' </summary>
    Public mReg As CRCfgMgr80.CRRegConexao = New CRCfgMgr80.CRRegConexao
    ''' <summary>
    ''' Holds the value of the ODBC= line. Because every config line is uppercased, this value is in
    ''' upper case.
    ''' </summary>
    Public mFonteODBC As String = ""
    ''' <summary>
    ''' When this is already non-empty on Main's local path, Main skips opening a connection and
    ''' only logs the masked string. Otherwise sAbreConexao builds it from mReg.
    ''' </summary>
    Public mBDCnxString As String = ""
    ''' <summary>
    ''' User name from the USUARIO= line. It becomes the default user id for the connection
    ''' configuration and is the profile used by a silent CR_f77LoginLocal.
    ''' </summary>
    Private mUsuarioH As String = ""
    Public mDiasAfd As String = ""
    ''' <summary>
    ''' gravaLog writes only when this equals "true", ignoring case, so an uppercased
    ''' "GRAVALOG=TRUE" line turns logging on. While it is empty, nothing is logged.
    ''' </summary>
    Private mGravaLog As String = ""

    Private mVersao As String = ""
    ''' <summary>
    ''' Report DSN taken from the connection configuration. In the ODBC branch of sAbreConexao it
    ''' falls back to the registration's FonteDados when empty.
    ''' </summary>
    Private mDSNRel As String = ""
    ''' <summary>
    ''' Report connection string built next to mBDCnxString. CR_f77AbreConexaoLocal copies it into
    ''' HSIS.BDCnxStrRelat.
    ''' </summary>
    Private mBDCnxStrRelats As String = ""

    '/ Name: Main
    '/ Purpose: Application startup entry point
    Public Sub Main()

        ' Errors do not stop startup; execution just moves to the next statement. Startup ends
        ' only through the explicit Exit Sub checks after each step returns False.
        On Error Resume Next

        Application.EnableVisualStyles()
        ' Version string is major and minor joined by a dot, for example 8 and 0 give "8.0".
        ' Configuration is loaded by this key.
        HSIS.VERSAO = App6.Major & "." & App6.Minor
        HSIS.Custom = True

        Dim bLoginSilencioso As Boolean
        Dim nPosS As Short
        ' A single-element array keeps UBound at 0 when the command line has no separator, so the
        ' field assignments below are skipped.
        Dim aLinhaCmds(0) As String

        ' Any non-blank command text makes the login silent.
        gsCommand = VB.Command() & ""

        If Trim(gsCommand) <> "" Then
            bLoginSilencioso = True
        End If

        ' Backslash is tried before slash. For example "X\DSN\3\USER\1" gives data source "DSN",
        ' station 3, user "USER" and level 1. Prefixing "0" makes an empty field convert to 0.
        If InStr(gsCommand, "\") > 0 Then
            aLinhaCmds = gsCommand.Split("\"c)
        ElseIf InStr(gsCommand, "/") > 0 Then
            aLinhaCmds = gsCommand.Split("/"c)
        End If

        If UBound(aLinhaCmds) > 0 Then
            HConexLoginAtivo.FonteDados = aLinhaCmds(1).Trim & ""
            HConexLoginAtivo.NroEstacao = CShort(0 & aLinhaCmds(2).Trim)
            HConexLoginAtivo.UserID = aLinhaCmds(3).Trim & ""
            HConexLoginAtivo.UsrNivel = CShort(0 & aLinhaCmds(4).Trim)
        End If

        gsCommand = VB.Command()
        ' A /S anywhere in the uppercased command line also forces silent login.
        nPosS = InStr(Trim(UCase(gsCommand)), "/S")
        If nPosS > 0 Then
            bLoginSilencioso = True
        End If

        ' Configuration lookup must succeed before either startup path runs.
        If Not CR_f77BuscaConfiguracao() Then
            Exit Sub
        End If
        sCaminho = App6.Path & "\config.ini"
        If VB6Methods.Dir6(sCaminho, FileAttribute.Archive) <> "" Then
            bConfig = True
        End If


        ' Local path: needs both a silent switch and an existing config.ini.
        If (InStr(Trim(UCase(gsCommand)), "/S") > 0 Or InStr(Trim(UCase(gsCommand)), "\S") > 0) And bConfig Then

            Dim arquivo As Short
            Dim linha As String = ""

            mUsuarioH = ""
            If MDICustom.P_Path = "" Then
                MDICustom.P_Path = Mid(gsCommand, InStr(gsCommand, "-path ") + 6, VB6Methods.Len6(gsCommand))
                If MDICustom.P_Path = "" Or VB6Methods.Dir6(MDICustom.P_Path, FileAttribute.Directory) = "" Then
                    MDICustom.P_Path = ""
                End If
            End If

            ' Lines are read until end of file. Each line is uppercased, so keys must match in
            ' upper case and the stored values keep upper case.
            arquivo = VB6FileMethods.FreeFile6(0)
            VB6FileMethods.FileOpen6(arquivo, sCaminho, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)

            While Not VB6FileMethods.EOF6(arquivo)
                linha = VB6FileMethods.FileLineInput6(arquivo)
                linha = linha.ToUpper
                ' A blank line is skipped; reading goes on with the next line.
                If linha = "" Then
                    Continue While
                End If
                ' Keys are tested in a fixed order and the first match wins, so a line containing
                ' "ODBC" is never treated as USUARIO or DIASAFD.
                If InStr(1, linha, "ODBC") > 0 Then
                    mFonteODBC = Replace(linha, "ODBC=", "")
                Else
                    If InStr(1, linha, "ConnectionString") > 0 Then
                        mBDCnxString = Replace(linha, "ConnectionString=", "")
                    Else
                        If InStr(1, linha, "USUARIO") > 0 Then
                            mUsuarioH = Replace(linha, "USUARIO=", "") & ""
                        Else
                            If InStr(1, linha, "DIASAFD") > 0 Then
                                mDiasAfd = Replace(linha, "DIASAFD=", "") & ""
                            Else
                                If InStr(1, linha, "GRAVALOG") > 0 Then
                                    mGravaLog = Replace(linha, "GRAVALOG=", "") & ""
                                Else
                                    ' A line that matches no key but names an existing directory
                                    ' becomes P_Path, but only while P_Path is empty or not an
                                    ' existing directory.
                                    If Dir(linha & "", FileAttribute.Directory).Length > 0 Then
                                        If MDICustom.P_Path = "" Or Dir(MDICustom.P_Path, FileAttribute.Directory) = "" Then
                                            MDICustom.P_Path = linha & ""
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End While

            VB6FileMethods.FileClose6(arquivo)
            ' The connection configuration for this version supplies the registration directory
            ' under the system root's Bin folder. A configured user overrides the default user id
            ' before the registrations are listed.
            oCfgCnx = oCfgMgr.CR_CarregaCfgConexao(HSIS.VERSAO)
            If Not oCfgCnx Is Nothing Then
                oRegMgr.DirSistema = HSIS.DiretorioRoot & "Bin\"
                If mUsuarioH <> "" Then
                    oCfgCnx.CR_DefaultUserID = mUsuarioH
                End If
                mRegs = oRegMgr.BuscaRegistros(False)
            Else
                Err.Raise(1030, "Main", "", "HUMANUS")
            End If
            If Not mRegs Is Nothing Then
                ' With a single registration it is used directly and the index stays 0.
                ' CR_AbreConexao also uses a lone registration whatever the index.
                If mRegs.Count = 1 Then
                    mReg = CType(mRegs.Item(1), CRCfgMgr80.CRRegConexao)
                    mNroFonteODBC = 0
                Else
                    ' cont1 is one-based, to match Collection.Item. For registrations A, B and C
                    ' with ODBC=B, the loop stops at 2 and leaves mReg on B.
                    Dim cont1 As Short = 1
                    For Each mReg In mRegs


                        ' For Each assigns the module field mReg, so after Exit For the matched
                        ' registration stays in mReg for CR_AbreConexao to reuse.
                        If LCase(mReg.FonteDados) = LCase(mFonteODBC) Then

                            Dim msg3 As String = "mFonteODBC: " & mFonteODBC & " - mReg.FonteDados: " & mReg.FonteDados
                            gravaLog(msg3)

                            mNroFonteODBC = cont1
                            Exit For
                        End If
                        cont1 += 1
                    Next
                End If

            End If

            If mBDCnxString <> "" Then
                Dim msg2 As String = "mBDCnxString: " & OcultaSenha(mBDCnxString)
                gravaLog(msg2)
            Else

                ' Opens the connection with cursor type 0 in silent mode, passing the matched
                ' index as the silent DSN number.
                If Not CR_f77AbreConexaoLocal(0, True, mNroFonteODBC, False) Then
                    Dim msg2 As String = "Not CR_f77AbreConexao mFonteODBC: " & mFonteODBC & " - mUsuarioH: " & mUsuarioH
                    gravaLog(msg2)
                    Exit Sub
                End If

            End If

            ' Logs in with the USUARIO value and no interactive prompt. On failure the log records
            ' the masked connection string and the HSIS user fields.
            If Not CR_f77LoginLocal(False, True, mUsuarioH) Then
                Dim msg2 As String = "n logou mFonteODBC: " & mFonteODBC & " - mUsuarioH: " & mUsuarioH & " hSIS" & OcultaSenha(HSIS.BDCnxString) & " - " & HSIS.DefaultUserName & " - " & HSIS.UsrNome & " - " & HSIS.UsrNivel & " - " & HSIS.UsrNomeNivel

                gravaLog(msg2)
                Exit Sub
            End If
            Dim msg As String = "Logou mFonteODBC: " & mFonteODBC & " - mUsuarioH: " & mUsuarioH
            gravaLog(msg)


            ' Both arguments are 0, so VerificaLicencaLocal checks the module stored in
            ' HSIS.NroModulo rather than an explicit one.
            Dim tttt As Integer = 0
            Dim uuuu As Integer = 0
            If Not VerificaLicencaLocal(tttt, uuuu) Then
                Dim msg2 As String = "NOT : VerificaLicencaLocal - mFonteODBC: " & mFonteODBC & " - mUsuarioH: " & mUsuarioH
                gravaLog(msg2)
                Exit Sub
            End If

        Else
            ' The DSN number is the last character of the command line, for example a command
            ' ending in "2" gives 2. A non-digit gives Val("0x") = 0.
            If Not CR_f77AbreConexao(0, bLoginSilencioso, CShort(Val("0" & Right(gsCommand, 1))), False, "", "") Then
                Exit Sub
            End If
            If Not CR_f77Login(False, bLoginSilencioso, "ADMIN") Then
                Exit Sub
            End If
            If Not CR_f77VerificaLicenca(0, 0) Then
                Exit Sub
            End If
        End If

        ' Both paths end by booting the system and loading MDICustom, and only when every earlier
        ' step succeeded.
        If Not CR_f77BootUp() Then
            Exit Sub
        End If
        VB6Methods.Load6(MDICustom)
    End Sub

    ''' <summary>
    ''' Loads the stored license, decodes it, and copies the people counts and license mode into
    ''' HSIS. It then validates a module key: the expected key is Int(nFator / module + modkey),
    ''' where nFator is the first 8 license characters read as hex. For example, nFator 1000, module
    ''' 4 and modkey 7 give Int(250 + 7) = 257, which must equal CR_ModuloLiberado's key. An
    ''' explicit module checks that module's key only when pNroChaveModKey is above 0. Otherwise the
    ''' HSIS fields are used.
    ''' </summary>
    Public Function VerificaLicencaLocal(Optional ByRef pNroModulo As Integer = 0, Optional ByRef pNroChaveModKey As Integer = 0) As Boolean
        On Error GoTo erro

        Dim sChar As String = ""
        Dim nFator As Integer
        Dim nKeyLicenca As Integer

        '/ Limpar licencia antes de digitar uma nova...
        CR_oLicencaUso = New CRLicMgr80.CRLicencaUso

        '/ Inicio dos Testes de booleanos..
        VerificaLicencaLocal = False

        With oLicMgr
            .CR_BDClasse = HSIS.BDClasse
            .CR_BDConexao = HSIS.BDConexao
            CR_oLicencaUso = oLicMgr.CR_BuscaLicenca

            CR_oLicencaUso.CR_Decodifica(CR_oLicencaUso.CR_Licenca)
            ' An explicit module keeps its released key in a local variable. The default case
            ' stores it in HSIS.NroChaveModulo, where the check below reads it.
            If pNroModulo > 0 Then
                nKeyLicenca = .CR_ModuloLiberado(pNroModulo)
            Else
                HSIS.NroChaveModulo = .CR_ModuloLiberado(HSIS.NroModulo)
            End If
            nFator = oLib.CR_fCHex2Decimal(Left(CR_oLicencaUso.CR_Licenca, 8))
            HSIS.NroPessoasCadastradas = .CR_PessoasCadastradas()

            HSIS.NroPessoasContratadas = CR_oLicencaUso.CR_NroColaboradores
            HSIS.TipoLicenca = CR_oLicencaUso.CR_Modo
        End With

        If pNroModulo > 0 Then
            If pNroChaveModKey > 0 Then
                If Int(nFator / pNroModulo + pNroChaveModKey) = nKeyLicenca Then
                Else
                    Exit Function
                End If
            End If
        Else
            ' A zero HSIS.NroChaveModKey skips the key test. A zero released key means the module
            ' is not released; that fails with a logged 1039.
            If HSIS.NroChaveModKey > 0 Then
                If HSIS.NroChaveModulo = 0 Then
                    Dim msg23 As String = "1039  Inicialização linha: " & Erl()
                    gravaLog(msg23)
                    Exit Function
                ElseIf Int(nFator / HSIS.NroModulo + HSIS.NroChaveModKey) = HSIS.NroChaveModulo Then
                Else
                    Dim msg23 As String = "1040  Inicialização: Chave = " & HSIS.NroChaveModulo & " linha: " & Erl()
                    gravaLog(msg23)
                    Exit Function
                End If
            End If
        End If

        If pNroModulo > 0 Then
            VerificaLicencaLocal = True
        Else
            If HSIS.PrimeiroLogin Then
                '/ Isto significa que a aplicação não setou
                '/ o módulo o mais cedo possível, ou seja, vá
                '/ corrigir o seu erro, pois o Humanus não pode rodar
                '/ com problemas de licenciamento danificado, FIM!
                Exit Function
            Else
                VerificaLicencaLocal = True
            End If
        End If

sair:
        Exit Function

' Error 1052, or running inside the IDE, still counts as a valid license. Every other error
' returns False after logging.
erro:

        Dim msg2 As String = "1039  Inicialização linha: " & Erl()
        gravaLog(msg2)
        If Err.Number = 1052 Then
            VerificaLicencaLocal = True
        ElseIf InIDE() Then
            VerificaLicencaLocal = True
        Else
            VerificaLicencaLocal = False
        End If
        Resume sair
        Resume
    End Function

    ''' <summary>
    ''' Clears HSIS connection state and calls CR_AbreConexao. On a non-Nothing mCon it copies the
    ''' connection, both strings, and mReg's type, method and DSN into HSIS. CR_AbreConexao catches
    ''' its own failures and reports them only as mCon = Nothing, so that case logs and returns
    ''' False without retrying. The retry below applies only to errors raised later in this method.
    ''' </summary>
    Public Function CR_f77AbreConexaoLocal(ByVal pTipoCursor As Short, Optional ByRef pLoginSilencioso As Boolean = False, Optional ByRef pNroDSN As Short = 0, Optional ByRef pAddonB1 As Boolean = False) As Boolean

        On Error GoTo erro

        Dim cont1 As Short

        CR_f77AbreConexaoLocal = False
        HSIS.BDAberto = False
        HSIS.WithNolock = ""
        CR_oRegConexao = New CRCfgMgr80.CRRegConexao

tenta:
        With oCnxMgr
            .CR_Versao = HSIS.VERSAO
            cont1 += 1
            .CR_NroDSNSilencioso = pNroDSN
            CR_AbreConexao(pTipoCursor, pLoginSilencioso, pAddonB1)
            If Not mCon Is Nothing Then
                HSIS.BDAberto = True
                HSIS.BDCnxString = mCon.ConnectionString
                HSIS.BDCnxStrRelat = mBDCnxStrRelats
                HSIS.BDConexao = mCon
                ' An ADO CommandTimeout of 0 lets commands wait without limit.
                HSIS.BDConexao.CommandTimeout = 0
                M_sRdUnc = ""
                CR_oRegConexao = mReg
                HSIS.BDClasse = mReg.TipoBD
                HSIS.BDMetodo = mReg.Metodo
                HSIS.BDDSN = mReg.FonteDados
                Select Case HSIS.BDClasse
                    Case HConst.ConstBaseMSAccess
                        HSIS.BDModelo = "MS ACCESS"
                    Case HConst.ConstBaseOracle
                        HSIS.BDModelo = "ORACLE"
                    ' The SQL Server type alone sets a NOLOCK hint and a read-uncommitted prefix.
                    ' Both were reset above, so every other type leaves them empty.
                    Case HConst.ConstBaseMSSQLSrv
                        HSIS.BDModelo = "MS SQL SERVER"
                        HSIS.WithNolock = " WITH (NOLOCK)"
                        M_sRdUnc = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED;"
                    Case HConst.ConstBasePostgreSQL
                        HSIS.BDModelo = "POSTGRES"
                    Case HConst.ConstBaseSAPHana
                        HSIS.BDModelo = "SAP HANA"
                End Select
            Else
                Dim msg As String = "onde: CR_f77AbreConexaoLocal - mCon: IsNothing: " & IsNothing(mCon) & ""
                gravaLog(msg)
                GoTo sai
            End If
        End With

        CR_f77AbreConexaoLocal = True
sai:
        Exit Function

erro:
        ' Uses the same local-mode test as Main: log silently there, otherwise show the error.
        If (InStr(Trim(UCase(gsCommand)), "/S") > 0 Or InStr(Trim(UCase(gsCommand)), "\S") > 0) And bConfig Then

            Dim msg As String = "Abertura de Conexão falhou. onde: CR_f77AbreConexaoLocal - mCon: IsNothing: " & IsNothing(mCon) & " "
            gravaLog(msg)
        Else
            CR_s77ExibeMsg(Err(), "Abertura de Conexão")
        End If
        If oCnxMgr.CR_BDRegConexao Is Nothing Then
            ' cont1 grows on each pass through tenta, so there are at most three attempts, and
            ' only while oCnxMgr has no registration.
            If cont1 < 3 Then
                Resume tenta
            End If
        End If
        Resume sai

    End Function

    ''' <summary>
    ''' Loads the application configuration for HSIS.VERSAO to get the system directory, always
    ''' ending in a backslash, and the report DSN. It then reloads the registration list, settles
    ''' mReg, and calls sAbreConexao. Errors raised with Err.Raise inside the Try, such as 1014 for
    ''' an empty version or 665 for a missing directory, arrive as exceptions in the Catch.
    ''' </summary>
    Public Sub CR_AbreConexao(ByVal pTipoCursor As Short, ByVal Silecioso As Boolean, Optional ByVal pB1 As Boolean = False)
        Dim oCfgApl As CRCfgMgr80.CRCfgAplicativo
        Dim oCfgMgrCnx As CRCfgMgr80.CRCfgConexao
        Dim oMgr As CRCfgMgr80.CRRegConexaoMgr = New CRCfgMgr80.CRRegConexaoMgr
        Dim oReg As CRCfgMgr80.CRRegConexao
        Dim nCont As Short
        Dim sDirSistema As String = ""
        Dim bB1 As Boolean

494:
495:
        ' Any exception in the block leaves mCon Nothing, which is the only failure signal callers
        ' see.
        Try
496:        mVersao = HSIS.VERSAO
            Dim msg As String = "HSIS.VERSAO: " & HSIS.VERSAO
            gravaLog(msg)
498:        If Trim(mVersao) = "" Then
499:            Err.Raise(1014, "AbreConexao", "", "HUMANUS")
500:
            End If
501:        bB1 = False
502:        mDSNRel = ""
505:        oCfgApl = oCfgMgr.CR_CarregaCfgAplicativo(mVersao)
506:        If Not oCfgApl Is Nothing Then
507:            If oCfgApl.CR_DirSistema = "" Then
508:                Err.Raise(665, "AbreConexao", "", "HUMANUS")
509:
                End If
510:
            Else
511:            Err.Raise(1030, "AbreConexao", "", "HUMANUS")
512:
            End If
514:        sDirSistema = oCfgApl.CR_DirSistema
515:        If Right(sDirSistema, 1) <> "\" Then
516:            sDirSistema = sDirSistema & "\"
517:
            End If
520:        oCfgMgrCnx = oCfgMgr.CR_CarregaCfgConexao(mVersao)
521:        If Not oCfgMgrCnx Is Nothing Then
522:            oMgr.DirSistema = sDirSistema & "Bin\"
523:            mDSNRel = oCfgMgrCnx.CR_DSNRelatorios()
524:            mRegs = oMgr.BuscaRegistros(False)
525:
            Else
526:            Err.Raise(1030, "AbreConexao", "", "HUMANUS")
527:
            End If

529:        oReg = mReg
531:        If oReg.FonteDados = "" Or gsCommand = "/S" Then
533:            bB1 = True
                ' Reached when the registration carried in mReg has no data source, or the whole
                ' command line is exactly "/S". In that case mReg is chosen again from the fresh
                ' list. Otherwise the else branch copies oReg into a new mReg, so later changes to
                ' mReg no longer touch the earlier object.
                If mRegs Is Nothing Then
                    Dim msg1 As String = "mRegs IsNothing: " & IsNothing(mRegs)
                    gravaLog(msg1)
                End If
534:            If Not mRegs Is Nothing Then
                    Dim msg1 As String = "mRegs IsNothing: " & IsNothing(mRegs)
                    gravaLog(msg1)
535:                If mRegs.Count = 1 Then
537:                    mReg = CType(mRegs.Item(1), CRCfgMgr80.CRRegConexao)
                        ' A single registration is used whatever the silent flag or mNroFonteODBC
                        ' say.
                        Dim msg2 As String = "mReg1: FonteDados: " & mReg.FonteDados & " - mReg.UserID: " & mReg.UserID & " - mReg.TipoBD: " & mReg.TipoBD & ""
                        gravaLog(msg2)
538:
                    Else
539:                    If pB1 Then
550:
                        Else
552:                        If Silecioso Then
555:                            If mNroFonteODBC > 0 Then
556:                                If mNroFonteODBC > mRegs.Count Then
557:                                    For nCont = 1 To mRegs.Count
558:                                        mReg = CType(mRegs.Item(nCont), CRCfgMgr80.CRRegConexao)
559:                                        If mReg.DSNDefault = 1 Then
560:                                            Exit For
                                            End If
562:
                                        Next
563:
                                    Else
564:                                    mReg = CType(mRegs.Item(mNroFonteODBC), CRCfgMgr80.CRRegConexao)
565:
                                    End If
566:
                                Else
567:                                For nCont = 1 To mRegs.Count
568:                                    mReg = CType(mRegs.Item(nCont), CRCfgMgr80.CRRegConexao)
569:                                    If Not mReg Is Nothing Then
                                            ' Silent choice among several registrations works as
                                            ' follows. An in-range mNroFonteODBC picks that item.
                                            ' An index of 0, or one above the count, picks the
                                            ' first item with DSNDefault = 1; if none has it, the
                                            ' loop ends on the last item. For example, 3
                                            ' registrations, index 5 and no default give item 3.
                                            ' If pB1 is set, or the login is not silent, mReg
                                            ' stays as it was.
                                            If mReg.DSNDefault = 1 Then
570:                                            Exit For
                                            End If
                                        End If
572:
                                    Next
                                    ' Logs the registration left after the default scan, with
                                    ' mNroFonteODBC, user and database type, before its fields are
                                    ' copied back into oReg.
                                    Dim msg2 As String = "mReg: isNothing: " & IsNothing(mReg) & " -  FonteDados: " & mReg.FonteDados & " - mNroFonteODBC: " & mNroFonteODBC & "  - mReg.UserID: " & mReg.UserID & " - mReg.TipoBD: " & mReg.TipoBD & ""
                                    gravaLog(msg2)
573:
                                End If
574:
                            Else
585:
                            End If
586:
                        End If
587:
                    End If

589:                With oReg
590:                    .DSNDefault = mReg.DSNDefault
591:                    .FonteDados = mReg.FonteDados
592:                    .Metodo = mReg.Metodo
593:                    .OleDBNET = mReg.OleDBNET
594:                    .PathBD = mReg.PathBD
595:                    .PersistSecInfo = mReg.PersistSecInfo
596:                    .ProtIntSec = mReg.ProtIntSec
597:                    .Servidor = mReg.Servidor
598:                    .TipoBD = mReg.TipoBD
599:                    .Trusted = mReg.Trusted
600:                    .UserID = mReg.UserID
601:                    .UserPWD = mReg.UserPWD
602:                    .UseSPAppRole = mReg.UseSPAppRole
603:
                    End With
605:
                Else
606:                Err.Raise(1030, "AbreConexao", "", "HUMANUS")
607:                Exit Sub
                End If
609:
            Else
612:            mReg = New CRCfgMgr80.CRRegConexao
613:            With mReg
614:                .DSNDefault = oReg.DSNDefault
615:                .FonteDados = oReg.FonteDados
616:                .Metodo = oReg.Metodo
617:                .OleDBNET = oReg.OleDBNET
618:                .PathBD = oReg.PathBD
619:                .PersistSecInfo = oReg.PersistSecInfo
620:                .ProtIntSec = oReg.ProtIntSec
621:                .Servidor = oReg.Servidor
622:                .TipoBD = oReg.TipoBD
623:                .Trusted = oReg.Trusted
624:                .UserID = oReg.UserID
625:                .UserPWD = oReg.UserPWD
626:                .UseSPAppRole = oReg.UseSPAppRole
627:
                End With
628:
            End If

631:        sAbreConexao(pTipoCursor, bB1)
        Catch ex As Exception
            ' The Catch ends the method, so sAbreConexao's re-raised error also lands here.
            mCon = Nothing

            Dim msg As String = "CR_AbreConexao (local) ex.mess: " & ex.Message & " - erl:" & Erl() & " - Stack: " & ex.StackTrace
            gravaLog(msg)

        End Try
    End Sub

    ''' <summary>
    ''' Builds mBDCnxString and mBDCnxStrRelats from mReg, choosing by method (ODBC or not) and
    ''' database type. It opens a new ADODB connection with a 300-second open timeout. Cursors run
    ''' on the server when pTipoCursor is 1 or the database is SQL Server, and on the client
    ''' otherwise. For an ODBC SQL Server registration that is not trusted, with DSN X and user U,
    ''' the string is "DSN=X;UID=U;PWD=" plus the password. A non-ODBC type other than the Access
    ''' and SQL Server constants takes the Oracle OLE DB provider string.
    ''' </summary>
    Private Sub sAbreConexao(ByVal pTipoCursor As Short, Optional ByRef pPrimeiraConexao As Boolean = False)

        ' Any failure sets mReg to Nothing, logs the string with its password masked, and
        ' re-raises the same error number to CR_AbreConexao.
        On Error GoTo erro
655:    If mReg Is Nothing Then
656:        Exit Sub
        End If
659:    If mReg.Metodo = HConst.ConstMetodoODBC Then
661:        If mDSNRel = "" Then
662:            mDSNRel = mReg.FonteDados
663:
            End If
665:        If mReg.TipoBD = HConst.ConstBaseMSAccess Then
668:            mBDCnxString = "DSN=" & mReg.FonteDados
669:            mBDCnxStrRelats = mBDCnxString
670:
            Else
672:            If mReg.TipoBD = HConst.ConstBaseMSSQLSrv Then
673:                If mReg.Trusted = True Then
675:                    mBDCnxString = "DSN=" & mReg.FonteDados
676:                    mBDCnxStrRelats = "DSN=" & mDSNRel & ";UID=<<Use Integrated Security>>"
677:
                    Else
678:                    mBDCnxString = "DSN=" & mReg.FonteDados & ";UID=" & mReg.UserID & ";PWD=" & mReg.UserPWD
679:                    mBDCnxStrRelats = "DSN=" & mReg.Servidor & ";DSQ=" & mReg.FonteDados & ";UID=" & mReg.UserID & ";PWD=" & mReg.UserPWD
680:
                    End If
681:
                Else
683:                mBDCnxString = "DSN=" & mReg.FonteDados & ";UID=" & mReg.UserID & ";PWD=" & mReg.UserPWD
684:                mBDCnxStrRelats = "DSN=" & mDSNRel & ";UID=" & mReg.UserID & ";PWD=" & mReg.UserPWD
685:
                End If
686:
            End If
687:
        Else
689:        If mReg.TipoBD = HConst.ConstBaseMSAccess Then
692:            mBDCnxString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mReg.PathBD
693:            mBDCnxStrRelats = "DSN=" & mDSNRel
694:
            Else
695:            If mReg.TipoBD = HConst.ConstBaseMSSQLSrv Then
697:                mBDCnxString = "Provider=SQLOLEDB.1"
698:                mBDCnxString = mBDCnxString & ";Initial Catalog=" & mReg.FonteDados
699:                mBDCnxString = mBDCnxString & ";Data Source=" & mReg.Servidor
700:                If mReg.PersistSecInfo <> 0 Then
701:                    mBDCnxString = mBDCnxString & ";Persist Security Info=True"
702:
                    Else
703:                    mBDCnxString = mBDCnxString & ";Persist Security Info=False"
704:
                    End If
705:                If mReg.Trusted Then
706:                    mBDCnxString = mBDCnxString & ";Integrated Security =" & mReg.ProtIntSec
707:                    mBDCnxStrRelats = "DSN=" & mReg.Servidor & ";DSQ=" & mReg.FonteDados & ";UID=<<Use Integrated Security>>"
708:
                    Else
709:                    mBDCnxString = mBDCnxString & ";User ID=" & mReg.UserID & ";Password=" & mReg.UserPWD
710:                    mBDCnxStrRelats = "DSN=" & mReg.Servidor & ";DSQ=" & mReg.FonteDados & ";UID=" & mReg.UserID & ";PWD=" & mReg.UserPWD
711:
                    End If
712:
                Else
714:                mBDCnxString = "Provider=oraOLEDB.Oracle"
715:                mBDCnxString = mBDCnxString & ";Data Source=" & mReg.FonteDados
716:                mBDCnxString = mBDCnxString & ";User ID=" & mReg.UserID & ";Password=" & mReg.UserPWD
717:                If mReg.OleDBNET = 1 Then
718:                    mBDCnxString = mBDCnxString & ";OLEDB.NET=True"
719:
                    End If
720:                mBDCnxStrRelats = "DSN=" & mDSNRel & ";UID=" & mReg.UserID & ";PWD=" & mReg.UserPWD
721:
                End If
722:
            End If
723:
        End If
726:    mCon = New ADODB.Connection
727:    With mCon
728:        .ConnectionTimeout = 300
729:        If pTipoCursor = 1 Then
730:            .CursorLocation = CursorLocationEnum.adUseServer
731:
            Else
732:            If mReg.TipoBD = HConst.ConstBaseMSSQLSrv Then
733:                .CursorLocation = CursorLocationEnum.adUseServer
734:
                Else
735:                .CursorLocation = CursorLocationEnum.adUseClient
736:
                End If
737:
            End If
738:        .Open(mBDCnxString)

741:        Select Case mReg.TipoBD
                ' Sets the session date format to day/month/year right after opening, so that date
                ' text built elsewhere in that form is read correctly.
                Case HConst.ConstBaseOracle
743:                .Execute("ALTER SESSION SET NLS_DATE_FORMAT='DD/MM/YYYY'", Missing.Value)
                ' European DateStyle puts the day before the month for PostgreSQL date input.
                Case HConst.ConstBasePostgreSQL
745:                .Execute("SET DateStyle='European'", Missing.Value)
748:
            End Select
752:        If mReg.TipoBD = HConst.ConstBaseMSSQLSrv And mReg.UseSPAppRole = 1 Then
753:            Call sExecStoredProcedure(mCon, mReg.UserID, mReg.UserPWD)
754:
            End If
755:
        End With

759:    Exit Sub

erro:
762:    mReg = Nothing
        Dim msg As String = "sAbreConexao (local) - erl: " & Erl() & " - mBDCnxString: " & OcultaSenha(mBDCnxString) & " - " & Err.Description
        gravaLog(msg)
765:    Err.Raise(Err.Number)
766:    Resume 759

    End Sub

    ''' <summary>
    ''' Fills oLogin from HSIS and mCon, then finds a user profile. If module option (9, 12) returns
    ''' "1", the user comes from pComando, or else from the USERNAME environment variable; the user
    ''' is dropped when CR_fGetUsuarioSistema returns blank. A found user's profile is fetched
    ''' directly and PrimeiroLogin is set True, the value VerificaLicencaLocal's default check
    ''' rejects. A silent login without that option fetches mUsuarioH's profile. Success needs a
    ''' non-empty CR_UserID, and level 0 gets privilege "1111" as "Supervisor".
    ''' </summary>
    Public Function CR_f77LoginLocal(ByVal pGerenciador As Boolean, _
                                Optional ByVal pLoginSilencioso As Boolean = False, _
                                Optional ByRef pComando As String = "") As Boolean
        ' Module number put on oLogin before a manager login, replacing HSIS.NroModulo for that
        ' call.
        Const K_Accessos = 9


        On Error GoTo erro


        Dim oRegCorrente As CRLgnMgr80.CRPerfil
        Dim oLogin As CRLgnMgr80.CRGerenciadorLogin

        Dim nErro As Short
        Dim sUserID As String = ""
        Dim bTemCRPonto As Boolean
        Dim sTempCrPonto As String = ""

        Dim nCrCntrRefe As Short
        Dim nIDEstacao As Short

        With oFAD
            .CR_ClasseBD = HSIS.BDClasse
            .CR_StrConexao = HSIS.BDCnxString
        End With
        ' The option value comes back in sTempCrPonto. Only a trimmed "1" turns on the user lookup
        ' mode.
        bTemCRPonto = oFAD.CR_fGetOpcaoModulo(9, 12, sTempCrPonto)
796:    If Trim(sTempCrPonto) = "1" Then
797:        nCrCntrRefe = 1
798:
        Else
799:        nCrCntrRefe = 0
800:
        End If

802:    CR_f77LoginLocal = False
803:    HSIS.NomeEstacao = CR_fGetNomeComputador()
804:    oLogin = CR77LibLogin.oLogin
        ' oLogin must carry the open connection, class and station name before any profile lookup
        ' below uses it.
        With oLogin
805:        .CR_BDConexao = mCon
806:        .CR_BDClasse = HSIS.BDClasse
807:        .CR_BDCnxStr = HSIS.BDCnxString
808:        .CR_NomeEstacao = HSIS.NomeEstacao
809:        .CR_NroModulo = HSIS.NroModulo
810:        .CR_DefUserID = HSIS.DefaultUserName
        End With

815:    If nCrCntrRefe = 1 Then
817:        If VB6VariantMethods.IsMissing6(pComando) Then
818:            pComando = ""
819:
            End If
820:        If Trim(pComando) = "" Then
821:            If Environ("USERNAME") <> "" Then
822:                sUserID = UCase(Environ("USERNAME"))
823:                bTemCRPonto = CR_fGetUsuarioSistema(sUserID, sTempCrPonto)
824:                If Trim(sTempCrPonto) = "" Then
825:                    sUserID = ""
826:
                    End If
827:
                Else
828:                sUserID = ""
829:
                End If
830:
            Else
832:            sUserID = pComando
833:            bTemCRPonto = CR_fGetUsuarioSistema(sUserID, sTempCrPonto)
834:            If Trim(sTempCrPonto) = "" Then
835:                sUserID = ""
836:
                End If
839:
            End If
841:        If pGerenciador Then
842:            oLogin.CR_NroModulo = K_Accessos
843:            oRegCorrente = oLogin.CR_LoginGerenciador()
844:
            Else
845:            If sUserID <> "" Then
846:                nIDEstacao = CR_f77GetIDEstacao(sUserID, HSIS.NomeEstacao)
848:                oRegCorrente = oLogin.CR_BuscaPrivPerfil(sUserID)
850:
                Else
851:                oLogin.CR_NroModulo = HSIS.NroModulo
854:                If Not IsNothing(HConexLoginAtivo.FonteDados) Then
855:                    oRegCorrente = oLogin.CR_LoginOperador(HConexLoginAtivo)
857:
                    Else
858:                    oRegCorrente = oLogin.CR_LoginOperador()
859:
                    End If
862:
                End If
863:
            End If
864:
        Else
865:        If pLoginSilencioso Then
866:            oLogin.CR_NroModulo = HSIS.NroModulo
868:            oRegCorrente = oLogin.CR_BuscaPrivPerfil(mUsuarioH)
870:
            Else
871:            If pGerenciador Then
872:                oLogin.CR_NroModulo = K_Accessos
873:                oRegCorrente = oLogin.CR_LoginGerenciador()
874:
                Else
875:                oLogin.CR_NroModulo = HSIS.NroModulo
878:                If Not IsNothing(HConexLoginAtivo.FonteDados) Then
879:                    oRegCorrente = oLogin.CR_LoginOperador(HConexLoginAtivo)
881:
                    Else
882:                    oRegCorrente = oLogin.CR_LoginOperador()
883:
                    End If
887:
                End If
888:
            End If
889:
        End If
892:    If Not oRegCorrente Is Nothing Then
893:        If IsNothing(HConexLoginAtivo.FonteDados) Then
894:            HConexLoginAtivo.FonteDados = HSIS.BDDSN & ""
895:            HConexLoginAtivo.NroEstacao = CShort(0 & oLogin.CR_NroEstacao)
896:            HConexLoginAtivo.UserID = oRegCorrente.CR_UserID & ""
897:            HConexLoginAtivo.UsrNivel = CShort(0 & oRegCorrente.CR_UserNivel)
898:            HConexLoginAtivo.CodEmpresa = HSIS.CodEmpresa & ""
899:
            End If
900:
        End If

        '/ Determina variáveis com o uso de utilização no Sistema
922:    If oRegCorrente Is Nothing Then
923:        Exit Function
        Else
925:        If oRegCorrente.CR_UserID = "" Then
926:            Exit Function
            Else
928:            HSIS.UsrNivel = oRegCorrente.CR_UserNivel
929:            HSIS.UsrNome = oRegCorrente.CR_UserID
930:            HSIS.UsrNomeNivel = oRegCorrente.CR_UserNomeNivel
931:            HSIS.UsrPrivilegioNivel = oRegCorrente.CR_UserPrivilegioNivel
932:            HSIS.SysAdmin = oRegCorrente.CR_SysAdmin
933:            If nCrCntrRefe = 1 And sUserID <> "" Then
934:                HSIS.NroEstacao = nIDEstacao
935:                HSIS.PrimeiroLogin = True
936:
                Else
937:                HSIS.NroEstacao = oLogin.CR_NroEstacao
938:                HSIS.PrimeiroLogin = oLogin.CR_PrimeiroLogin
939:
                End If
940:            oLogin = Nothing
944:            If HSIS.UsrNivel = 0 Then
945:                HSIS.UsrPrivilegioNivel = "1111"
946:                HSIS.UsrNomeNivel = "Supervisor"
947:
                End If
948:            CR_f77LoginLocal = True
            End If
        End If

952:    Exit Function

' Errors go to CR_TrataErros, then to sai2, which returns False and clears HSIS.BDConexao. A
' profile that is Nothing or empty returns False earlier without clearing it.
erro:
        Dim msg As String = "CR_f77LoginLocal - erl: " & Erl()
        gravaLog(msg)

955:    nErro = oErr.CR_TrataErros(Err.Number, Err.Description, 16, "LoginIn")
956:    Resume sai2

sai2:
958:    CR_f77LoginLocal = False
959:    HSIS.BDConexao = Nothing

    End Function

    ''' <summary>
    ''' Runs sp_setapprole on the given connection with two 25-character varchar inputs.
    ''' sAbreConexao passes the registration's UserID as the role and UserPWD as its password.
    ''' Values are set by position, so index 0 must stay the role and index 1 the password, in
    ''' append order.
    ''' </summary>
    Private Sub sExecStoredProcedure(ByRef pCon As ADODB.Connection, ByVal pRole As String, ByVal pSenha As String)

        Dim oCmd As ADODB.Command = New ADODB.Command
        Dim prmRegra As ADODB.Parameter = New ADODB.Parameter
        Dim prmSenha As ADODB.Parameter = New ADODB.Parameter

        prmRegra = oCmd.CreateParameter("NomeRegra", ADODB.DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 25)
        oCmd.Parameters.Append(prmRegra)

        prmSenha = oCmd.CreateParameter("Senha", ADODB.DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 25)
        oCmd.Parameters.Append(prmSenha)

        With oCmd
            .CommandText = "sp_setapprole"
            .CommandType = CommandTypeEnum.adCmdStoredProc
            .ActiveConnection = pCon

            .Parameters.Item(0).Value = pRole
            .Parameters.Item(1).Value = pSenha

            .Execute()

        End With


    End Sub

    ''' <summary>
    ''' Replaces the value after any PWD or Password key, up to the next semicolon, ignoring case.
    ''' For example "DSN=X;UID=U;PWD=abc" becomes "DSN=X;UID=U;PWD=***", and "Password =abc" becomes
    ''' "Password=***". Nothing gives "".
    ''' </summary>
    Private Function OcultaSenha(ByVal sCnx As String) As String
        If sCnx Is Nothing Then Return ""
        Return Regex.Replace(sCnx, "(PWD|Password)\s*=[^;]*", "$1=***", RegexOptions.IgnoreCase)
    End Function

    '/ Name: gravaLog
    '/ Purpose: 'sistema de Log' de forma rapida e facil
    '/ Inputs: byref sLinha as string
    Public Sub gravaLog(ByRef sLinha As String)

        ' Logging errors are ignored so a failed write never interrupts the caller.
        On Error Resume Next

        Dim nNroArqLog As Integer

        ' Each call opens the log in append mode, writes one line tagged with the current time,
        ' and closes it again. Nothing is written until a GRAVALOG setting has been read.
        If mGravaLog.ToLower() = "true" Then
            nNroArqLog = VB6FileMethods.FreeFile6(0)
            VB6FileMethods.FileOpen6(nNroArqLog, Replace(sCaminho, "config.ini", "imp_log.txt"), OpenMode.Append, OpenAccess.Default, OpenShare.Default, -1)
            VB6FileMethods.FilePrintLine6(nNroArqLog, "[ImportadorAFD]: [" & Now & "]" & sLinha)
            VB6FileMethods.FileClose6(nNroArqLog)
        End If

    End Sub

    ''' <summary>
    ''' Win32 timer callback. Killing the timer first means it fires once. Only the NV_CLOSEMSGBOX
    ''' id is handled, and FindWindow returns 0 when no such dialog exists, so nothing is sent in
    ''' that case.
    ''' </summary>
    Public Sub TimerProc(ByVal hWnd As Integer, ByVal uMsg As Integer, ByVal idEvent As Integer, ByVal dwTime As Integer)
        Dim lReturn As Integer
        'Kill the timer
        KillTimer(hWnd, idEvent)
        Select Case idEvent
            Case NV_CLOSEMSGBOX
                'In this case our message box has a dialog class of #32770
                lReturn = FindWindow("#32770", "Self Closing Message Box")

                'If we find the window then we can set focus to it and send a return
                'This "closes" the message box instantly
                If lReturn Then
                    SetForegroundWindow(lReturn)
                    My.Computer.Keyboard.SendKeys("{enter}")
                End If
        End Select
    End Sub


    ''' <summary>
    ''' Timer id that TimerProc matches. Whatever starts the timer must pass this same id.
    ''' </summary>
    Public Const NV_CLOSEMSGBOX As Integer = 20480

End Module
