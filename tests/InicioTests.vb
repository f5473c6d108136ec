Imports System.IO
Imports Xunit
Imports PontoImpAFD.CR77LibLogin

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program's two starts (interactive and unattended), which stop at the licence, and the
''' main window that the interactive start opens behind it.
''' </summary>
Public Class InicioTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from the rows Banco.Preparar
    ''' writes; the assembly attribute above keeps tests from running side by side over the one
    ''' database and the one window thread.
    ''' </summary>
    Public Sub New()
        Banco.Preparar()
    End Sub

    <Fact>
    Public Sub InicioInterativo_ConectaEntraEParaNaLicenca()
        ' With option 9/12 the sign-in registers this computer as a station, which shows that the
        ' start connected and signed in before the licence refused it.
        Banco.Opcao(9, 12, "1")
        ' Each run gets a fresh temporary folder, so a config.ini or imp_log.txt left by another
        ' test cannot reach this one; Programa.Executar copies the program into it before starting
        ' it under Mono.
        Dim pasta As String = Programa.NovaPasta("interativo")

        ' An empty command line takes the interactive start, and the process still ends with exit
        ' code 0 after the licence refuses.
        Assert.Equal(0, Programa.Executar(pasta, ""))

        ' The station row is looked up by the upper-cased machine name, and exactly one is
        ' expected.
        Assert.Equal(1, Banco.Contar("SELECT COUNT(*) FROM SIS_ESTACAO_TRABALHO WHERE NomeEstacao = ?", Environment.MachineName.ToUpper()))
        ' This start leaves no audit row, unlike the start behind the licence below, where ADMIN's
        ' entry is written.
        Assert.Equal(0, Banco.Contar("SELECT COUNT(*) FROM SIS_TRILHA_AUDITORIA"))
    End Sub

    <Fact>
    Public Sub InicioAutomatico_RegistraOsPassosEParaNaLicenca()
        Dim pasta As String = Programa.NovaPasta("automatico")
        Dim pastaAfd As String = Programa.NovaPasta("afd")
        ' One punch for the PIS that Preparar gives ANA LIMA, dated inside the header's period, so
        ' the file would be importable if the start got that far.
        File.WriteAllText(Path.Combine(pastaAfd, "relogio.txt"), Afd.Arquivo(Afd.Marcacao(1, "05022024", "0800", "12345678901")))
        ' The data source and user named here are the ones the log lines below echo in upper case.
        File.WriteAllLines(Path.Combine(pasta, "config.ini"), {"ODBC=PontoAFD", "USUARIO=ADMIN", "", "DIASAFD=30", "GRAVALOG=TRUE"})

        ' "/S" selects the unattended start and "-path" hands it the folder of AFD files.
        Assert.Equal(0, Programa.Executar(pasta, "/S -path " & pastaAfd))

        Dim log As String() = File.ReadAllLines(Path.Combine(pasta, "imp_log.txt"))
        ' The first log line holds the version, the second the sign-in, and the last the licence
        ' refusal, so the start stopped at the licence.
        Assert.Contains("HSIS.VERSAO: 8.0", log(0))
        Assert.Contains("Logou mFonteODBC: PONTOAFD - mUsuarioH: ADMIN", log(1))
        Assert.EndsWith("NOT : VerificaLicencaLocal - mFonteODBC: PONTOAFD - mUsuarioH: ADMIN", log(log.Length - 1))
        ' The AFD file is still alone in its folder and no punch reached CPA_AFD_TR3, so nothing
        ' was imported.
        Assert.Equal({"relogio.txt"}, Directory.GetFileSystemEntries(pastaAfd).Select(Function(f) Path.GetFileName(f)))
        Assert.Equal(0, Banco.Contar("SELECT COUNT(*) FROM CPA_AFD_TR3"))
    End Sub

    <Fact>
    Public Sub AtrasDaLicenca_AbreAJanelaPrincipalComMenusEmpresasEStatus()
        ' empresaStatus starts as Nothing, so the Equal("") below passes only if the step really
        ' read the panel.
        Dim menus As String = "", fonte As String = "", empresaStatus As String = Nothing
        Dim empresas As New List(Of String), escolhida As Integer = -1
        Dim r As Roteiro = Programa.NaJanelaPrincipal(
            Sub(passos)
                ' The controls are read inside a step, on the window thread while the main window
                ' is up; the values go to the outer variables and are asserted after the window
                ' has closed.
                passos.Fazer("ler a janela", Sub()
                                                 Dim j As MDICustom = Programa.Principal()
                                                 For Each item As Windows.Forms.ToolStripItem In j.MenuStrip1.Items
                                                     ' Only available items are joined, each with its
                                                     ' ampersand, ended by ";".
                                                     If item.Available Then menus &= item.Text & ";"
                                                 Next
                                                 fonte = j.stBar.Panels(1).Text
                                                 empresaStatus = j.stBar.Panels(2).Text
                                                 For i As Integer = 0 To j.cbEmpresa.ListCount - 1
                                                     empresas.Add(j.cbEmpresa.List(i))
                                                 Next
                                                 escolhida = j.cbEmpresa.ListIndex
                                             End Sub)
            End Sub)

        Assert.Equal("&Arquivo;&Ponto Eletrônico;Aj&uda;", menus)
        Assert.Equal("PontoAFD", fonte)
        Assert.Equal({"001 - CONSTRUÇÃO ALFA LTDA", "002 - COMÉRCIO BETA S.A."}, empresas)
        Assert.Equal(0, escolhida)
        ' Selecting the company starts it; its activation key is refused (message 286), so the
        ' status bar keeps no company.
        Assert.Equal("001", HSIS.CodEmpresa)
        ' The Roteiro's timer closed every message box; its "title | text" records are searched
        ' for the company-selection one carrying 286.
        Assert.Contains(r.Mensagens, Function(m) m.StartsWith("Seleção de Empresa") AndAlso m.Contains("286"))
        Assert.Equal("", empresaStatus)
        ' Exactly one entry row for ADMIN in the audit trail.
        Assert.Equal(1, Banco.Contar("SELECT COUNT(*) FROM SIS_TRILHA_AUDITORIA WHERE traDescricao LIKE 'Entrada%' AND traUserID = 'ADMIN'"))
    End Sub

    <Fact>
    Public Sub AtrasDaLicenca_SemEmpresasOuSemFiliaisAJanelaPrincipalFecha()
        Banco.Executar("DELETE FROM EMPRESA")
        ' The Roteiro has no steps, so it cannot time out; ExecutarNaTela returns once the main
        ' window closes on its own after the message.
        Dim semEmpresas As Roteiro = Programa.ExecutarNaTela(New Roteiro)
        Assert.Contains(semEmpresas.Mensagens, Function(m) m.StartsWith("Inicialização |") AndAlso m.Contains(" 519 "))

        ' Preparar runs again so the companies are back and only the branches are missing for the
        ' second case.
        Banco.Preparar()
        Banco.Executar("DELETE FROM FILIAL")
        Dim semFiliais As Roteiro = Programa.ExecutarNaTela(New Roteiro)
        Assert.Contains(semFiliais.Mensagens, Function(m) m.StartsWith("Inicialização |") AndAlso m.Contains(" 149 "))

        Dim abertas As Integer = -1
        ' abertas starts at -1 so the assertion fails if the work never ran; counting on the
        ' window thread shows neither start left a form open.
        Tela.Executar(Sub() abertas = Roteiro.AbertasDoTipo(Of Windows.Forms.Form)().Count)
        Assert.Equal(0, abertas)
    End Sub

    <Fact>
    Public Sub InicioAutomatico_AtrasDaLicenca_SemPastaSoRegistraNoLog()
        Dim pasta As String = Programa.NovaPasta("sempasta")
        ' mGravaLog is a private Shared field, set through reflection; the Finally restores it and
        ' sCaminho, so later tests in this process see the values they had.
        Dim gravaLog As Reflection.FieldInfo = GetType(A_Main).GetField("mGravaLog", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim caminho As String = A_Main.sCaminho
        gravaLog.SetValue(Nothing, "TRUE")
        ' Pointing sCaminho into the fresh folder is what places imp_log.txt there, where the
        ' lines are read below.
        A_Main.sCaminho = Path.Combine(pasta, "config.ini")
        Try
            ' "/S" with an empty folder: the unattended start behind the licence with no AFD
            ' folder to read.
            Programa.ExecutarNaTela(New Roteiro, "/S", "")
        Finally
            gravaLog.SetValue(Nothing, "")
            A_Main.sCaminho = caminho
        End Try

        ' After the connection's own lines, the main window's load logs that there is no folder.
        Dim log As String() = File.ReadAllLines(Path.Combine(pasta, "imp_log.txt"))
        ' The last two lines come from the main window's load and carry "/S", an empty folder and
        ' company 001; no earlier line mentions gsCommand.
        Assert.All(log.Skip(log.Length - 2), Sub(linha) Assert.EndsWith("]gsCommand: /S - oRegParam.DiretorioConex:  - HSIS.CodEmpresa: 001", linha))
        Assert.DoesNotContain(log.Take(log.Length - 2), Function(linha) linha.Contains("gsCommand"))
        Assert.Equal(0, Banco.Contar("SELECT COUNT(*) FROM CPA_AFD_TR1"))
    End Sub

    <Fact>
    Public Sub InicioSemConfiguracaoDaVersao_TerminaSemConectar()
        ' With option 9/12 a sign-in registers a station, so an empty SIS_ESTACAO_TRABALHO below
        ' shows that the start never signed in.
        Banco.Opcao(9, 12, "1")
        Dim pasta As String = Programa.NovaPasta("semconfiguracao")
        ' The program is copied first so its configuration can be edited; Executar copies only
        ' when the executable is not yet there.
        Programa.Copiar(pasta)
        ' The same program with a configuration only for another version.
        Dim configuracao As String = Path.Combine(pasta, "CRCfgMgr80.ini")
        ' Renaming the 8.0 sections to 7.9 leaves the configuration file without a section for the
        ' program's own version.
        File.WriteAllText(configuracao, File.ReadAllText(configuracao).Replace(" 8.0]", " 7.9]"))

        Assert.Equal(0, Programa.Executar(pasta, ""))

        ' No station row, while the exit code was still 0.
        Assert.Equal(0, Banco.Contar("SELECT COUNT(*) FROM SIS_ESTACAO_TRABALHO"))
    End Sub

End Class
