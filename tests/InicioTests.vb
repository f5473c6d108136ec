Imports System.IO
Imports Xunit
Imports PontoImpAFD.CR77LibLogin

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program's two starts (interactive and unattended), which stop at the licence, and the
''' main window that the interactive start opens behind it.
''' </summary>
Public Class InicioTests

    Public Sub New()
        Banco.Preparar()
    End Sub

    <Fact>
    Public Sub InicioInterativo_ConectaEntraEParaNaLicenca()
        ' With option 9/12 the sign-in registers this computer as a station, which shows that the
        ' start connected and signed in before the licence refused it.
        Banco.Opcao(9, 12, "1")
        Dim pasta As String = Programa.NovaPasta("interativo")

        Assert.Equal(0, Programa.Executar(pasta, ""))

        Assert.Equal(1, Banco.Contar("SELECT COUNT(*) FROM SIS_ESTACAO_TRABALHO WHERE NomeEstacao = ?", Environment.MachineName.ToUpper()))
        Assert.Equal(0, Banco.Contar("SELECT COUNT(*) FROM SIS_TRILHA_AUDITORIA"))
    End Sub

    <Fact>
    Public Sub InicioAutomatico_RegistraOsPassosEParaNaLicenca()
        Dim pasta As String = Programa.NovaPasta("automatico")
        Dim pastaAfd As String = Programa.NovaPasta("afd")
        File.WriteAllText(Path.Combine(pastaAfd, "relogio.txt"), Afd.Arquivo(Afd.Marcacao(1, "05022024", "0800", "12345678901")))
        File.WriteAllLines(Path.Combine(pasta, "config.ini"), {"ODBC=PontoAFD", "USUARIO=ADMIN", "DIASAFD=30", "GRAVALOG=TRUE"})

        Assert.Equal(0, Programa.Executar(pasta, "/S -path " & pastaAfd))

        Dim log As String() = File.ReadAllLines(Path.Combine(pasta, "imp_log.txt"))
        Assert.Contains("HSIS.VERSAO: 8.0", log(0))
        Assert.Contains("Logou mFonteODBC: PONTOAFD - mUsuarioH: ADMIN", log(1))
        Assert.EndsWith("NOT : VerificaLicencaLocal - mFonteODBC: PONTOAFD - mUsuarioH: ADMIN", log(log.Length - 1))
        Assert.Equal({"relogio.txt"}, Directory.GetFileSystemEntries(pastaAfd).Select(Function(f) Path.GetFileName(f)))
        Assert.Equal(0, Banco.Contar("SELECT COUNT(*) FROM CPA_AFD_TR3"))
    End Sub

    <Fact>
    Public Sub AtrasDaLicenca_AbreAJanelaPrincipalComMenusEmpresasEStatus()
        Dim r As New Roteiro
        Dim menus As String = "", ocultos As String = "", fonte As String = "", empresaStatus As String = Nothing
        Dim empresas As New List(Of String), escolhida As Integer = -1
        r.Esperar("janela principal", Function() Roteiro.Aberta(Of MDICustom)() IsNot Nothing AndAlso Roteiro.Aberta(Of MDICustom)().Visible) _
         .Fazer("ler e fechar", Sub()
                                    Dim j As MDICustom = Roteiro.Aberta(Of MDICustom)()
                                    For Each item As Windows.Forms.ToolStripItem In j.MenuStrip1.Items
                                        If item.Available Then menus &= item.Text & ";" Else ocultos &= item.Text & ";"
                                    Next
                                    fonte = j.stBar.Panels(1).Text
                                    empresaStatus = j.stBar.Panels(2).Text
                                    For i As Integer = 0 To j.cbEmpresa.ListCount - 1
                                        empresas.Add(j.cbEmpresa.List(i))
                                    Next
                                    escolhida = j.cbEmpresa.ListIndex
                                    VBLibrary.VB6Methods.Unload6(j)
                                End Sub)

        Tela.Executar(Sub()
                          Programa.Conectar()
                          r.Iniciar()
                          Programa.AbrirJanelaPrincipal()
                      End Sub)

        Assert.Equal("", r.Falha)
        Assert.Equal("&Arquivo;&Ponto Eletrônico;Aj&uda;", menus)
        Assert.Equal("PontoAFD", fonte)
        Assert.Equal({"001 - CONSTRUÇÃO ALFA LTDA", "002 - COMÉRCIO BETA S.A."}, empresas)
        Assert.Equal(0, escolhida)
        ' Selecting the company starts it; its activation key is refused (message 286), so the
        ' status bar keeps no company.
        Assert.Equal("001", HSIS.CodEmpresa)
        Assert.Contains(r.Mensagens, Function(m) m.StartsWith("Seleção de Empresa") AndAlso m.Contains("286"))
        Assert.Equal("", empresaStatus)
        Assert.Equal(1, Banco.Contar("SELECT COUNT(*) FROM SIS_TRILHA_AUDITORIA WHERE traDescricao LIKE 'Entrada%' AND traUserID = 'ADMIN'"))
    End Sub

End Class
