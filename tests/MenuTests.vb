Imports System.IO
Imports Xunit
Imports PontoImpAFD.CR77LibLogin

''' <summary>
''' The main window's other menus, behind the licence: company selection, the session
''' information with its support note, and exit.
''' </summary>
Public Class MenuTests

    ''' <summary>
    ''' Each test starts from Preparar's rows: two companies, ADMIN and two people.
    ''' </summary>
    Public Sub New()
        Banco.Preparar()
    End Sub

    ''' <summary>
    ''' Finds a toolbar button by its key; Single throws unless the bar holds exactly one ToolStrip
    ''' and exactly one button has that key, which fails the step.
    ''' </summary>
    Private Shared Function Botao(ByVal barra As CRToolBar80.CRTBAR, ByVal chave As String) As VBLibrary.VB6Button
        Return barra.Controls.OfType(Of Windows.Forms.ToolStrip)().Single().Items.OfType(Of VBLibrary.VB6Button)().Single(Function(b) b.Key = chave)
    End Function

    <Fact>
    Public Sub SelecaoDeEmpresa_IniciaAEscolhidaQueTemAChaveRecusada()
        ' painel keeps the panel's Visible as text; depois joins the session values read after the
        ' choice with "|".
        Dim painel As String = "", depois As String = ""
        Dim mensagensAntes As Integer
        Dim r As Roteiro = Nothing
        r = Programa.NaJanelaPrincipal(
            Sub(passos)
                ' NaJanelaPrincipal creates the Roteiro itself, so r is taken here, before any
                ' step runs, for the steps that read r.Mensagens; the outer assignment later
                ' yields the same object.
                r = passos
                passos.Fazer("menu Seleção de Empresa", Sub()
                                                            Programa.Principal().mnuArqSelEmp_000.PerformClick()
                                                            painel = CStr(Programa.Principal().picSelEmp.Visible)
                                                            ' Messages are counted after the menu click, so the
                                                            ' wait below is satisfied only by a message shown
                                                            ' after the company is chosen.
                                                            mensagensAntes = r.Mensagens.Count
                                                        End Sub) _
                      .Fazer("escolher a empresa 002", Sub() Programa.Principal().cbEmpresa.SelectedIndex = 1) _
                      .Esperar("a mensagem da chave", Function() r.Mensagens.Count > mensagensAntes) _
                      .Fazer("fechar o painel", Sub()
                                                    ' The session and the panel are read before
                                                    ' cmdFechaPic is clicked, so the panel's Visible is
                                                    ' recorded before and after closing it.
                                                    Dim j As MDICustom = Programa.Principal()
                                                    depois = HSIS.CodEmpresa & "|" & HSIS.NomeEmpresa & "|" & HSIS.NroChaveEmpresa & "|" & j.stBar.Panels(2).Text & "|" & j.picSelEmp.Visible
                                                    j.cmdFechaPic.PerformClick()
                                                    depois &= "|" & j.picSelEmp.Visible
                                                End Sub)
            End Sub)

        ' The menu opened the selection panel.
        Assert.Equal("True", painel)
        ' The company is started from its row; its activation key is refused (message 286), so
        ' it is not shown in the status bar and the panel stays until Fecha.
        Assert.EndsWith("286 do catálogo de mensagens.", r.Mensagens(mensagensAntes))
        ' Order: company code, name, key number, status panel text, panel visible before Fecha,
        ' after Fecha.
        Assert.Equal("002|COMÉRCIO BETA S.A.|-1||True|False", depois)
    End Sub

    <Fact>
    Public Sub SelecaoDeEmpresa_ComUmaTelaAbertaPedeParaFecharAsTelas()
        ' painel starts True, so the False assertion proves the click actually hid or never showed
        ' the panel.
        Dim painel As Boolean = True
        Dim r As Roteiro = Programa.NaJanelaPrincipal(
            Sub(passos)
                ' The import window is opened and awaited first, so a window is open when company
                ' selection is clicked.
                passos.Fazer("menu Importação", Sub() Programa.Principal().mnuPtoOpc_004.PerformClick()) _
                      .Esperar("tela de importação", Function() Roteiro.Aberta(Of f77Importacao)() IsNot Nothing) _
                      .Fazer("menu Seleção de Empresa", Sub()
                                                            Programa.Principal().mnuArqSelEmp_000.PerformClick()
                                                            painel = Programa.Principal().picSelEmp.Visible
                                                        End Sub)
            End Sub)

        ' The refusal arrives as a message box, which the Roteiro recorded and closed.
        Assert.Contains("Seleção | Feche todas as telas para selecionar Empresa!", r.Mensagens)
        Assert.False(painel)
    End Sub

    <Fact>
    Public Sub Sobre_MostraASessaoEGuardaANotaDeSuporte()
        Dim suporte As String = Path.Combine(Path.GetTempPath(), "Suporte.txt")
        ' The note is written in the temporary folder before the window opens; the assertions
        ' below show the About window loads it into txDados and saves edits back to it. The
        ' Finally deletes it whatever happens.
        File.WriteAllText(suporte, "Ligar para o suporte")
        Dim linhas As New Dictionary(Of String, String), nota As String = "", fechada As Boolean
        Dim larguraDaGrade, larguraDasColunas As Integer
        Try
            Programa.NaJanelaPrincipal(
                Sub(r)
                    ' Disparar, not Fazer: the About window is modal, so the click returns only
                    ' once it closes, and Fazer would wait for that; with Disparar the next steps
                    ' drive the window while it is open.
                    r.Disparar("menu Sobre", Sub() Programa.Principal().mnuAjuOpc_001.PerformClick()) _
                     .Esperar("a janela Sobre", Function() Roteiro.Aberta(Of f77InfoSessao)() IsNot Nothing AndAlso Roteiro.Aberta(Of f77InfoSessao)().Visible) _
                     .Fazer("ler, editar e salvar", Sub()
                                                        Dim sobre As f77InfoSessao = Roteiro.Aberta(Of f77InfoSessao)()
                                                        For i As Integer = 0 To sobre.grDados.Rows - 1
                                                            ' Rows whose first cell is empty are skipped; the
                                                            ' others are keyed by their label in column 0, with
                                                            ' column 1 as the value.
                                                            If sobre.grDados.TextMatrix(i, 0) <> "" Then linhas(sobre.grDados.TextMatrix(i, 0)) = sobre.grDados.TextMatrix(i, 1)
                                                        Next
                                                        ' The caption is stored under a key of its own
                                                        ' beside the grid rows, so one dictionary holds
                                                        ' everything asserted.
                                                        linhas("Versão (rótulo)") = sobre.lblVersao.Caption
                                                        larguraDaGrade = sobre.grDados.Width
                                                        ' The two column widths are summed to compare with
                                                        ' the grid's width below.
                                                        larguraDasColunas = sobre.grDados.DataGridView.Columns(0).Width + sobre.grDados.DataGridView.Columns(1).Width
                                                        nota = sobre.txDados.Text
                                                        sobre.txDados.Text = "Novo telefone do suporte"
                                                        ' SALVA writes the edited note and SAI closes the
                                                        ' window in the same step, so the next step waits
                                                        ' for the window to be gone.
                                                        Botao(sobre.CRTBAR1, "SALVA").PerformClick()
                                                        Botao(sobre.CRTBAR1, "SAI").PerformClick()
                                                    End Sub) _
                     .Esperar("a janela Sobre fechada", Function() Roteiro.Aberta(Of f77InfoSessao)() Is Nothing) _
                     .Fazer("a janela principal segue aberta", Sub() fechada = Programa.Principal() Is Nothing)
                End Sub)

            ' Each value is read from the grid row with that label.
            Assert.Equal("Integração Ponto Eletrônico", linhas("Módulo"))
            Assert.Equal("Versão 8.0.0", linhas("Versão (rótulo)"))
            Assert.Equal("8.0.0 para POSTGRES", linhas("Versão"))
            Assert.Equal("7.7.00(SP02) - 15/03/2024", linhas("Versão do BD"))
            Assert.Equal("001-CONSTRUÇÃO ALFA LTDA", linhas("Empresa"))
            Assert.Equal("ADMIN (Supervisor)", linhas("Usuário"))
            Assert.Equal("Standard", linhas("Licença do Módulo"))
            Assert.Equal("PontoAFD", linhas("Banco de Dados"))
            Assert.Equal("Ligada", linhas("Auditoria"))
            ' Column 1 takes what the grid's width leaves after column 0, to a pixel's rounding.
            Assert.InRange(larguraDasColunas, larguraDaGrade - 1, larguraDaGrade + 1)
            ' StartsWith, since the box may hold more than the file's text.
            Assert.StartsWith("Ligar para o suporte", nota)
            ' TrimEnd lets the saved file end with a line break.
            Assert.Equal("Novo telefone do suporte", File.ReadAllText(suporte).TrimEnd())
            ' The About window closed without taking the main window with it.
            Assert.False(fechada)
        Finally
            File.Delete(suporte)
        End Try
    End Sub

    <Fact>
    Public Sub Sair_FechaAJanelaPrincipalETerminaOPrograma()
        Dim abertas As Integer = -1
        ' After Sair the main window is gone, so NaJanelaPrincipal's closing step finds nothing
        ' left to unload.
        Programa.NaJanelaPrincipal(
            Sub(r)
                r.Fazer("menu Sair", Sub() Programa.Principal().mnuArqOpc_001.PerformClick()) _
                 .Esperar("a janela principal fechada", Function() Programa.Principal() Is Nothing)
            End Sub)
        ' Counting forms on the window thread shows that Sair closed every window, not only the
        ' main one.
        Tela.Executar(Sub() abertas = Roteiro.AbertasDoTipo(Of Windows.Forms.Form)().Count)
        Assert.Equal(0, abertas)
    End Sub

    <Fact>
    Public Sub InicioDaEmpresa_AtrasDaChave_AplicaOsParametrosDeInicializacao()
        ' Each pair is passed whole as Executar's ParamArray, content first: parameter 1 gets "1",
        ' parameters 11 and 15 get "2", and the rest keep Preparar's "0".
        For Each parametro As Object() In {New Object() {"1", 1}, New Object() {"2", 11}, New Object() {"2", 15}}
            Banco.Executar("UPDATE PARAMETRO_INICIALIZACAO SET parIniConteudo = ? WHERE parIniNroParam = ?", parametro)
        Next
        Dim lidos As Boolean, semParametros As Boolean = True, valores As String = ""
        Dim r As New Roteiro

        ' Only Conectar runs, with no boot-up or main window; setting CodEmpresa to 002 stands in
        ' for a started company, so the reads below resolve codes for 002.
        Tela.Executar(Sub()
                          Programa.Conectar()
                          HSIS.CodEmpresa = "002"
                          ' The Roteiro has no steps; its timer only records and closes the
                          ' message boxes the reads raise.
                          r.Iniciar()
                          Try
                              lidos = CR77Lib.CR_f76LeParamInicializacao()
                              valores = CR77Lib.P_EmpLotac & "|" & CR77Lib.P_EmpCargo & "|" & CR77Lib.P_EmpTabSalar & "|" & CR77Lib.P_InsCIPA & "|" & CR77Lib.P_InsControleMatricula & "|" & CR77Lib.P_InsMatriculaPorAgrupamento
                              ' With the table emptied, the second read returns False and shows
                              ' the message checked below.
                              Banco.Executar("DELETE FROM PARAMETRO_INICIALIZACAO")
                              semParametros = CR77Lib.CR_f76LeParamInicializacao()
                          Finally
                              r.Parar()
                          End Try
                      End Sub)

        ' Content "1" takes the codes shared by every company (000), any other the company's own.
        Assert.True(lidos)
        ' The six values in the order they were joined.
        Assert.Equal("000|002|002|2|2|1", valores)
        Assert.False(semParametros)
        Assert.Contains(r.Mensagens, Function(m) m.StartsWith("Parâm. de Inicialização |") AndAlso m.Contains(" 732 "))
    End Sub

End Class
