Imports System.IO
Imports Xunit
Imports PontoImpAFD.CR77Lib
Imports PontoImpAFD.CR77LibLogin

''' <summary>
''' Starts the program for the tests. In a process of its own (Executar), the program runs from
''' Sub Main with a command line and stops at the licence, which the licence manager refuses. In
''' this process (Conectar, AbrirJanelaPrincipal), the tests begin behind the licence: they join
''' the steps of Sub Main as it does, leaving out only the licence check.
''' </summary>
Friend Module Programa

    ''' <summary>
    ''' The folder of the built program: the tests' output folder holds it with its libraries and
    ''' settings.
    ''' </summary>
    ReadOnly Property PastaPrograma As String
        Get
            Return Path.GetDirectoryName(GetType(A_Main).Assembly.Location)
        End Get
    End Property

    Function NovaPasta(ByVal nome As String) As String
        Dim pasta As String = Path.Combine(Path.GetTempPath(), "pontoimpafd-testes", nome & "-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(pasta)
        Return pasta
    End Function

    ''' <summary>
    ''' Copies the program into a folder of its own: config.ini and imp_log.txt go beside the
    ''' executable.
    ''' </summary>
    Sub Copiar(ByVal pasta As String)
        For Each arquivo As String In Directory.GetFiles(PastaPrograma)
            Dim nome As String = Path.GetFileName(arquivo)
            If nome.StartsWith("PontoImpAFD.exe") OrElse nome.EndsWith(".ini") OrElse
               {"ADODB.dll", "VBLibrary.dll", "CRFramework.dll"}.Contains(nome) Then
                File.Copy(arquivo, Path.Combine(pasta, nome), True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs the program copied into pasta (copying it first when it is not there) under Mono with
    ''' argumentos and returns its exit code.
    ''' </summary>
    Function Executar(ByVal pasta As String, ByVal argumentos As String) As Integer
        If Not File.Exists(Path.Combine(pasta, "PontoImpAFD.exe")) Then Copiar(pasta)
        Dim inicio As New ProcessStartInfo("mono", """" & Path.Combine(pasta, "PontoImpAFD.exe") & """ " & argumentos) With {
            .UseShellExecute = False, .WorkingDirectory = pasta}
        Using processo As Process = Process.Start(inicio)
            If Not processo.WaitForExit(120000) Then
                processo.Kill()
                Assert.True(False, "O programa não terminou: " & argumentos)
            End If
            Return processo.ExitCode
        End Using
    End Function

    ''' <summary>
    ''' Sub Main's steps up to the licence in a fresh session: the configuration, the connection,
    ''' the sign-in and the licence check, which refuses, of the interactive start (comando "")
    ''' or, with "/S" in comando, of the unattended start through A_Main's local routines.
    ''' </summary>
    Sub Conectar(Optional ByVal comando As String = "")
        HSIS = Nothing
        ZENTATRA = Nothing
        HConexLoginAtivo = New CRLgnMgr80.CRGerenciadorLogin.TD_ConexLoginAtivo
        oConexaoAtiva = New CRCnxMgr80.TD_ConexaoAtiva
        oModObj = Nothing
        gsCommand = comando
        Dim versao As Version = GetType(A_Main).Assembly.GetName().Version
        HSIS.VERSAO = versao.Major & "." & versao.Minor
        HSIS.Custom = True
        Assert.True(CR_f77BuscaConfiguracao(), "configuração")
        If comando.ToUpper().Contains("/S") Then
            Assert.True(A_Main.CR_f77AbreConexaoLocal(0, True, 0, False), "conexão local")
            Assert.True(A_Main.CR_f77LoginLocal(False, True, ""), "login local")
            Assert.False(A_Main.VerificaLicencaLocal(0, 0), "a licença recusa")
        Else
            Assert.True(CR_f77AbreConexao(0, False, 0, False, "", ""), "conexão")
            Assert.True(CR_f77Login(False, False, "ADMIN"), "login")
            Assert.False(CR_f77VerificaLicenca(0, 0), "a licença recusa")
        End If
    End Sub

    ''' <summary>
    ''' What Sub Main does behind the licence: boot-up and the main window, which runs until it is
    ''' closed.
    ''' </summary>
    Sub AbrirJanelaPrincipal(Optional ByVal pasta As String = "")
        Assert.True(CR_f77BootUp(), "boot-up")
        Dim janela As MDICustom = Global.PontoImpAFD.My.MyProject.Forms.MDICustom
        janela.P_Path = pasta
        VBLibrary.VB6Methods.Load6(janela)
    End Sub

    ''' <summary>
    ''' Runs a start behind the licence on the window thread, with r driving the windows, until the
    ''' main window has gone; pasta is the folder of the unattended start.
    ''' </summary>
    Function ExecutarNaTela(ByVal r As Roteiro, Optional ByVal comando As String = "", Optional ByVal pasta As String = "") As Roteiro
        Tela.Executar(Sub()
                          Conectar(comando)
                          r.Iniciar()
                          Try
                              AbrirJanelaPrincipal(pasta)
                          Finally
                              r.Parar()
                          End Try
                      End Sub)
        Assert.Equal("", r.Falha)
        Return r
    End Function

    ''' <summary>
    ''' The interactive start behind the licence with the main window driven by passos: they run
    ''' once the window is up, and the window is closed after them if they left it open.
    ''' </summary>
    Function NaJanelaPrincipal(ByVal passos As Action(Of Roteiro)) As Roteiro
        Dim r As New Roteiro
        r.Esperar("janela principal", Function() Principal() IsNot Nothing AndAlso Principal().Visible)
        passos(r)
        r.Fazer("fechar a janela principal", Sub()
                                                 If Principal() IsNot Nothing Then VBLibrary.VB6Methods.Unload6(Principal())
                                             End Sub)
        Return ExecutarNaTela(r)
    End Function

    Function Principal() As MDICustom
        Return Roteiro.Aberta(Of MDICustom)()
    End Function

End Module
