Imports System.IO
Imports System.Text
Imports Xunit
Imports PontoImpAFD.CR77LibLogin

''' <summary>
''' The import of the AFD files of a folder: the Importação screen of the main window, the rules
''' the import rests on, the folder choice, the schedule and the unattended run.
''' </summary>
Public Class ImportacaoTests

    ''' <summary>
    ''' xUnit builds a new instance for every test method, so Banco.Preparar("20") runs again before
    ''' each test below and none of them relies on rows left by another.
    ''' </summary>
    Public Sub New()
        Banco.Preparar("20")
    End Sub

    ''' <summary>
    ''' Opens Ponto Eletrônico > Importação in the main window, imports pasta with Importar and
    ''' returns the LOG list and the messages shown.
    ''' </summary>
    Private Function Importar(ByVal pasta As String) As (Log As List(Of String), Mensagens As List(Of String))
        ' The list is filled inside the "importar" step, right after the click, so it holds
        ' whatever lstLog shows once cmdImporta's handler has returned.
        Dim log As New List(Of String)
        ' The steps run in order: open the menu, wait until an f77Importacao is open, then set the
        ' folder and click. The wait keeps the click from reaching a screen that is not yet there.
        Dim r As Roteiro = Programa.NaJanelaPrincipal(
            Sub(passos)
                passos.Fazer("menu Importação", Sub() Programa.Principal().mnuPtoOpc_004.PerformClick()) _
                      .Esperar("tela de importação", Function() Roteiro.Aberta(Of f77Importacao)() IsNot Nothing) _
                      .Fazer("importar", Sub()
                                             Dim tela As f77Importacao = Roteiro.Aberta(Of f77Importacao)()
                                             tela.txtdir.Text = pasta
                                             tela.cmdImporta.PerformClick()
                                             For i As Integer = 0 To tela.lstLog.Items.Count - 1
                                                 log.Add(tela.lstLog.Items(i).ToString())
                                             Next
                                         End Sub)
            End Sub)
        ' Mensagens comes from the Roteiro, so the tests can check boxes shown during the import
        ' alongside the LOG lines.
        Return (log, r.Mensagens)
    End Function

    Private Shared Sub Gravar(ByVal arquivo As String, ByVal ParamArray marcacoes As String())
        ' Encoding.ASCII turns any non-ASCII letter into "?", so the test that needs accented text
        ' writes its files itself.
        File.WriteAllText(arquivo, Afd.Arquivo(marcacoes), Encoding.ASCII)
    End Sub

    <Fact>
    Public Sub Importacao_PeloMenu_GravaAsMarcacoesEMoveOArquivo()
        ' Punch 4 repeats punch 1 (same date, time and PIS). Punches 1, 3 and 5 belong to one PIS,
        ' and punch 2 to another.
        Dim pasta As String = Programa.NovaPasta("importacao")
        Gravar(Path.Combine(pasta, "relogio.txt"),
               Afd.Marcacao(1, "05022024", "0800", "12345678901"),
               Afd.Marcacao(2, "05022024", "0805", "10987654321"),
               Afd.Marcacao(3, "05022024", "1200", "12345678901"),
               Afd.Marcacao(4, "05022024", "0800", "12345678901"),
               Afd.Marcacao(5, "06022024", "0800", "12345678901"))

        Dim resultado = Importar(pasta)

        ' After the import the file is gone from the folder and sits in Processados, which the
        ' next two asserts check.
        Assert.Equal({"Importação por AFD em: ", "Registros importados do arquivo relogio.txt", "Processo concluído"}, resultado.Log)
        Assert.False(File.Exists(Path.Combine(pasta, "relogio.txt")))
        Assert.True(File.Exists(Path.Combine(pasta, "Processados", "relogio.txt")))
        ' The header is rebuilt from the punches: the first and the last punch date.
        Dim tr1 As Object() = Banco.Linhas("SELECT Competencia, RazaoSocial, DataInicial, DataFinal, Sequencia FROM CPA_AFD_TR1")(0)
        ' DataInicial and DataFinal are 05/02 and 06/02, the earliest and latest of the five
        ' punches, and the competence 202402 follows from them.
        Assert.Equal({CObj(202402), "CONSTRUCAO ALFA LTDA", New Date(2024, 2, 5), New Date(2024, 2, 6), 1}, tr1)
        ' The repeated punch is stored once; the 12-digit PIS loses its leading zero.
        Assert.Equal(4, Banco.Contar("SELECT COUNT(*) FROM CPA_AFD_TR3 WHERE Competencia = 202402"))
        Assert.Equal(3, Banco.Contar("SELECT COUNT(*) FROM CPA_AFD_TR3 WHERE NroPIS = '12345678901'"))
        ' One pending day per person and day, indexed within the period 21/01-20/02.
        Dim pendentes = Banco.Linhas("SELECT CodPessoa, Indice, DiaPendente, Origem FROM CPA_PROC_PENDENTE ORDER BY CodPessoa, Indice")
        ' Person 10 has punches on 05/02 and 06/02 and person 11 only on 05/02, which gives three
        ' rows. Index 16 is 05/02 counted from 21/01 (11 days to 31/01, then 5), and 06/02 gives
        ' 17.
        Assert.Equal(3, pendentes.Count)
        Assert.Equal({CObj(10), CShort(16), New Date(2024, 2, 5), CShort(3)}, pendentes(0))
        Assert.Equal({CObj(10), CShort(17), New Date(2024, 2, 6), CShort(3)}, pendentes(1))
        Assert.Equal({CObj(11), CShort(16), New Date(2024, 2, 5), CShort(3)}, pendentes(2))
    End Sub

    <Fact>
    Public Sub Importacao_DesviaACompetenciaDasMarcacoesForaDoPeriodo()
        ' The first punch, 25/01, falls after the period of 01/2024 (21/12-20/01), so the file's
        ' competence moves to 02/2024 (21/01-20/02); each punch outside that period moves one month.
        Dim pasta As String = Programa.NovaPasta("competencia")
        Gravar(Path.Combine(pasta, "relogio.txt"),
               Afd.Marcacao(1, "25012024", "0800", "12345678901"),
               Afd.Marcacao(2, "18012024", "0800", "12345678901"),
               Afd.Marcacao(3, "22022024", "0800", "12345678901"))

        Importar(pasta)

        ' Banco.Contar is used here to read the single competence value, not to count rows.
        Assert.Equal(202402, Banco.Contar("SELECT Competencia FROM CPA_AFD_TR1"))
        Dim competencias = Banco.Linhas("SELECT DataMarcacao, Competencia FROM CPA_AFD_TR3 ORDER BY DataMarcacao")
        ' 18/01 lies in 21/12-20/01, so it keeps 202401. Its index is 29: 11 days of December from
        ' the 21st, then 18.
        Assert.Equal({CObj(New Date(2024, 1, 18)), 202401}, competencias(0))
        ' 25/01 is the 5th day of 21/01-20/02, and 22/02 is the 2nd day of 21/02-20/03. The string
        ' assert below checks these indexes.
        Assert.Equal({CObj(New Date(2024, 1, 25)), 202402}, competencias(1))
        Assert.Equal({CObj(New Date(2024, 2, 22)), 202403}, competencias(2))
        ' Each pending day takes its punch's competence and its index within that period.
        Assert.Equal({"202401:29", "202402:5", "202403:2"}, Banco.Linhas("SELECT Competencia, Indice FROM CPA_PROC_PENDENTE ORDER BY Competencia").Select(Function(l) l(0) & ":" & l(1)))
    End Sub

    <Fact>
    Public Sub Importacao_PulaLinhasCurtasOuDeOutroTipoEGuardaPisSemPessoa()
        Dim pasta As String = Programa.NovaPasta("linhas")
        ' Only the first and last lines are whole punches. The second is cut short and the third
        ' carries another record type, so only two PIS values reach CPA_AFD_TR3.
        Gravar(Path.Combine(pasta, "relogio.txt"),
               Afd.Marcacao(1, "05022024", "0800", "12345678901"),
               "0000000023050220240801123",
               "000000003205022024080012345678000199",
               Afd.Marcacao(4, "05022024", "0900", "99999999999"))

        Dim resultado = Importar(pasta)

        Assert.Contains("Registros importados do arquivo relogio.txt", resultado.Log)
        ' 99999999999 is stored even though no person holds it, so an unknown PIS does not stop
        ' the line.
        Assert.Equal({"12345678901", "99999999999"}, Banco.Linhas("SELECT NroPIS FROM CPA_AFD_TR3 ORDER BY NroPIS").Select(Function(l) CStr(l(0))))
        ' A PIS that no person holds still gives a pending day, for person 0.
        Assert.Equal({0, 10}, Banco.Linhas("SELECT CodPessoa FROM CPA_PROC_PENDENTE ORDER BY CodPessoa").Select(Function(l) CInt(l(0))))
    End Sub

    <Fact>
    Public Sub Importacao_DecodificaArquivosUtf8()
        Dim pasta As String = Programa.NovaPasta("utf8")
        ' UTF8Encoding(True) writes the byte-order mark, and Encoding.Unicode is UTF-16 with its
        ' own mark. Only the Latin-1 file has none, so it must be told apart from UTF-8 by its
        ' bytes.
        Dim utf8 As New UTF8Encoding(True)
        ' The names begin with a_, b_ and c_ so the files are imported, and logged, in that order.
        File.WriteAllText(Path.Combine(pasta, "a_utf8.txt"),
                          Afd.Arquivo(Afd.Marcacao(1, "05022024", "0800", "12345678901")).Replace("CONSTRUCAO", "CONSTRUÇÃO"), utf8)
        ' A Latin-1 file whose accented letters stand side by side is not taken for UTF-8.
        File.WriteAllText(Path.Combine(pasta, "b_latin1.txt"),
                          Afd.Arquivo(Afd.Marcacao(1, "05032024", "0800", "10987654321")).Replace("CONSTRUCAO", "CONSTRUÇÃO"), Encoding.GetEncoding("iso-8859-1"))
        ' Each file's punch falls on its own date (02, 03 and 04/2024). That gives every file its
        ' own competence, so the ORDER BY Competencia below lists them a, b, c.
        File.WriteAllText(Path.Combine(pasta, "c_utf16.txt"),
                          Afd.Arquivo(Afd.Marcacao(1, "05042024", "0800", "10987654321")).Replace("CONSTRUCAO", "CONSTRUÇÃO"), Encoding.Unicode)

        Dim resultado = Importar(pasta)

        Assert.Equal({"Importação por AFD em: ", "Registros importados do arquivo a_utf8.txt", "Registros importados do arquivo b_latin1.txt", "Registros importados do arquivo c_utf16.txt", "Processo concluído"}, resultado.Log)
        ' All three headers read back with the Ç and Ã intact, so each encoding was decoded rather
        ' than read byte for byte.
        Assert.Equal({"CONSTRUÇÃO ALFA LTDA", "CONSTRUÇÃO ALFA LTDA", "CONSTRUÇÃO ALFA LTDA"}, Banco.Linhas("SELECT RazaoSocial FROM CPA_AFD_TR1 ORDER BY Competencia").Select(Function(l) CStr(l(0))))
        Assert.Equal(1, Banco.Contar("SELECT COUNT(*) FROM CPA_AFD_TR3 WHERE NroPIS = '10987654321' AND DataMarcacao = '2024-04-05'"))
        Assert.Equal(1, Banco.Contar("SELECT COUNT(*) FROM CPA_AFD_TR3 WHERE NroPIS = '12345678901' AND DataMarcacao = '2024-02-05'"))
        Assert.Equal(1, Banco.Contar("SELECT COUNT(*) FROM CPA_AFD_TR3 WHERE NroPIS = '10987654321' AND DataMarcacao = '2024-03-05'"))
    End Sub

    <Fact>
    Public Sub Importacao_RecusaArquivoComDataInvalida()
        Dim pasta As String = Programa.NovaPasta("recusado")
        ' The date 00000000 cannot be parsed, so the whole file is rejected instead of having that
        ' line skipped.
        Gravar(Path.Combine(pasta, "relogio.txt"), Afd.Marcacao(1, "00000000", "0800", "12345678901"))

        Dim resultado = Importar(pasta)

        ' Only the end of the message is matched, since the text before the "|" is not what this
        ' test checks.
        Assert.Contains(resultado.Mensagens, Function(m) m.EndsWith("| Data Inválida no arquivo! Verifique."))
        Assert.Contains("Arquivo relogio.txt movido para inconsistentes. Verifique Layout !  ", resultado.Log)
        Assert.True(File.Exists(Path.Combine(pasta, "Inconsistentes", "relogio.txt")))
        Assert.False(File.Exists(Path.Combine(pasta, "relogio.txt")))
        ' No header row is written, so nothing from the rejected file is kept.
        Assert.Equal(0, Banco.Contar("SELECT COUNT(*) FROM CPA_AFD_TR1"))
    End Sub

    <Fact>
    Public Sub Importacao_AvisaPastaVaziaOuInexistente()
        ' With an empty folder the LOG stops after its first line, and no per-file line or
        ' "Processo concluído" follows.
        Dim vazia = Importar("")
        Assert.Equal({"Importação por AFD em: ", "Caminho da Pasta vazio !!!"}, vazia.Log)
        Assert.Contains(vazia.Mensagens, Function(m) m.EndsWith("| Verifique o caminho do arquivo AFD!"))

        Dim inexistente As String = Path.Combine(Path.GetTempPath(), "pontoimpafd-nao-existe")
        Dim faltando = Importar(inexistente)
        ' The message shows the folder with a trailing backslash added.
        Assert.Contains(faltando.Mensagens, Function(m) m.EndsWith("| Diretório dos arquivos AFD inválido!(" & inexistente & "\)"))
        ' A folder that is missing is reported and not created.
        Assert.False(Directory.Exists(inexistente))
    End Sub

    <Fact>
    Public Sub Importacao_ComDiasAfdApagaOsArquivosAntigosUmaVezPorDia()
        Dim pasta As String = Programa.NovaPasta("expurgo")
        ' Both folders are made before the import, so the old files can be placed in them and
        ' dated back.
        Dim processados As String = Directory.CreateDirectory(Path.Combine(pasta, "Processados")).FullName
        Dim inconsistentes As String = Directory.CreateDirectory(Path.Combine(pasta, "Inconsistentes")).FullName
        For Each antigo As String In {Path.Combine(processados, "velho.txt"), Path.Combine(inconsistentes, "velho.txt")}
            File.WriteAllText(antigo, "x")
            ' Forty days is beyond the 30 set in mDiasAfd below, while recente.txt keeps today's
            ' date and must survive.
            File.SetLastWriteTime(antigo, Now.AddDays(-40))
        Next
        File.WriteAllText(Path.Combine(processados, "recente.txt"), "x")
        Gravar(Path.Combine(pasta, "relogio.txt"), Afd.Marcacao(1, "05022024", "0800", "12345678901"))
        ' mDiasAfd is shared static state, so the Finally resets it. Otherwise the other tests
        ' would purge too.
        A_Main.mDiasAfd = "30"
        Try
            Importar(pasta)

            Assert.False(File.Exists(Path.Combine(processados, "velho.txt")))
            Assert.False(File.Exists(Path.Combine(inconsistentes, "velho.txt")))
            Assert.True(File.Exists(Path.Combine(processados, "recente.txt")))
            ' The purge leaves exactly one .tmp file in Processados, the marker that the rest of
            ' this test relies on.
            Assert.Single(Directory.GetFiles(processados, "*.tmp"))

            ' The marker written today keeps a second import of the day from purging again.
            File.WriteAllText(Path.Combine(processados, "velho.txt"), "x")
            ' A second 40-day-old file lets the second import show whether it purges again.
            File.SetLastWriteTime(Path.Combine(processados, "velho.txt"), Now.AddDays(-40))
            Gravar(Path.Combine(pasta, "outro.txt"), Afd.Marcacao(1, "06022024", "0800", "12345678901"))
            Importar(pasta)

            ' velho.txt is still there while outro.txt was moved, so the second import ran but
            ' skipped the purge.
            Assert.True(File.Exists(Path.Combine(processados, "velho.txt")))
            Assert.True(File.Exists(Path.Combine(processados, "outro.txt")))
        Finally
            A_Main.mDiasAfd = ""
        End Try
    End Sub

    <Fact>
    Public Sub ImportacaoAutomatica_AtrasDaLicenca_ImportaSemJanelaETermina()
        Dim pasta As String = Programa.NovaPasta("automatica")
        Gravar(Path.Combine(pasta, "relogio.txt"), Afd.Marcacao(1, "05022024", "0800", "12345678901"))
        Dim janelaVista As Boolean = False
        Dim r As New Roteiro
        ' This wait never returns True. It only keeps polling, recording whether the main window
        ' was ever visible, until r.Parar stops it.
        r.Esperar("o fim da importação", Function()
                                              janelaVista = janelaVista OrElse (Programa.Principal() IsNot Nothing AndAlso Programa.Principal().Visible)
                                              Return False
                                          End Function)
        ' The limit is long so the polling does not give up while the import runs.
        r.Limite = TimeSpan.FromMinutes(10)

        Tela.Executar(Sub()
                          ' The program gets the unattended "/S -path" command line, the same "/S"
                          ' that the scheduled task passes in
                          ' Agendamento_RegistraATarefaNoAgendador.
                          Programa.Conectar("/S -path " & pasta)
                          r.Iniciar()
                          Try
                              Programa.AbrirJanelaPrincipal(pasta)
                              ' Once AbrirJanelaPrincipal returns, no form may be left open,
                              ' because the unattended run ends by itself.
                              Assert.Empty(Roteiro.AbertasDoTipo(Of Windows.Forms.Form)())
                          Finally
                              ' The Finally stops the polling even when the assert fails, so the
                              ' Roteiro does not outlive the test.
                              r.Parar()
                          End Try
                      End Sub)

        Assert.False(janelaVista)
        Assert.True(File.Exists(Path.Combine(pasta, "Processados", "relogio.txt")))
        Assert.Equal(1, Banco.Contar("SELECT COUNT(*) FROM CPA_AFD_TR3"))
        Assert.Equal(1, Banco.Contar("SELECT COUNT(*) FROM CPA_PROC_PENDENTE"))
        ' The folder imported is kept as the screen's folder for the next opening.
        Assert.Equal(pasta, File.ReadAllLines(Path.Combine(Programa.PastaPrograma, "config.default"))(0))
    End Sub

    <Fact>
    Public Sub Agendamento_RegistraATarefaNoAgendador()
        Dim stubs As String = Path.GetFullPath(Path.Combine(Programa.PastaPrograma, "..", "..", "..", "..", "stubs"))
        Dim saida As String = Path.Combine("bin", Path.GetFileName(Path.GetDirectoryName(Programa.PastaPrograma)), "net48")
        Dim agendador As String = Path.Combine(stubs, "schtasks", saida)
        Dim tarefas As String = Path.Combine(agendador, "tarefas")
        ' The task file and log.txt are deleted first, so the waits below see only what this run
        ' writes.
        If File.Exists(tarefas) Then File.Delete(tarefas)
        ' The task's listing is appended to log.txt through the command interpreter.
        Dim registro As String = Path.Combine(Environment.CurrentDirectory, "log.txt")
        If File.Exists(registro) Then File.Delete(registro)
        Environment.SetEnvironmentVariable("PATH", agendador & Path.PathSeparator & Path.Combine(stubs, "cmd", saida) & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Dim campos As String = ""

        Programa.NaJanelaPrincipal(
            Sub(r)
                r.Fazer("menu Importação", Sub() Programa.Principal().mnuPtoOpc_004.PerformClick()) _
                 .Esperar("tela de importação", Function() Roteiro.Aberta(Of f77Importacao)() IsNot Nothing) _
                 .Fazer("agendamento", Sub()
                                           Dim tela As f77Importacao = Roteiro.Aberta(Of f77Importacao)()
                                           tela.cmdAgendar.PerformClick()
                                           ' campos records the schedule frame's visibility, the
                                           ' program path and the default interval of 10 before
                                           ' the fields are edited.
                                           campos = tela.Frame3.Visible & "|" & tela.txtCaminho.Text & "|" & tela.txtIntervalo.Text
                                           tela.txtData.Text = "20/03/2024"
                                           tela.txtHora.Text = "07:30:00"
                                           tela.txtIntervalo.Text = "15"
                                           tela.Command1.PerformClick()
                                       End Sub) _
                 .Esperar("a tarefa", Function() File.Exists(tarefas)) _
                 .Esperar("a listagem da tarefa", Function() File.Exists(registro) AndAlso File.ReadAllText(registro).Contains("Task To Run:")) _
                 .Fazer("cancelar", Sub()
                                        Dim tela As f77Importacao = Roteiro.Aberta(Of f77Importacao)()
                                        ' Command2 cancels, and the frame is expected to be hidden
                                        ' afterwards.
                                        tela.Command2.PerformClick()
                                        campos &= "|" & tela.Frame3.Visible
                                    End Sub)
            End Sub)

        Dim exe As String = Path.Combine(Programa.PastaPrograma, "PontoImpAFD.exe").Replace("/", "\")
        ' Slashes are turned into backslashes on both sides, since the program path is compared as
        ' the Windows form the screen shows.
        Assert.Equal("True|" & exe & "|10|False", campos.Replace("/", "\"))
        Dim tarefa As String() = File.ReadAllLines(tarefas).Single().Split(ControlChars.Tab)
        Assert.EndsWith("\ImportaAFD", tarefa(0))
        Assert.StartsWith("/create /TN " & tarefa(0) & " /TR ""'", tarefa(1))
        ' The interval typed (15), the start time and the start date come back as /MO, /st and
        ' /sd, and /S makes the task run the import unattended.
        Assert.EndsWith("PontoImpAFD.exe' /S"" /SC MINUTE /rl HIGHEST /MO 15 /st 07:30:00 /f /sd 20/03/2024", tarefa(1))
        Assert.Contains("TaskName:      " & tarefa(0), File.ReadAllText(registro))
    End Sub

    <Fact>
    Public Sub Pasta_EscolhidaNoDialogoFicaParaAProximaAbertura()
        Dim pasta As String = Programa.NovaPasta("escolhida")
        Dim mostrada As String = "", reaberta As String = ""

        Programa.NaJanelaPrincipal(
            Sub(r)
                r.Fazer("menu Importação", Sub() Programa.Principal().mnuPtoOpc_004.PerformClick()) _
                 .Esperar("tela de importação", Function() Roteiro.Aberta(Of f77Importacao)() IsNot Nothing) _
                 .Disparar("clique na pasta", Sub()
                                               ' Control.OnClick is protected and a TextBox has no
                                               ' PerformClick, so the click on txtdir is raised
                                               ' through reflection.
                                               Dim clique As Reflection.MethodInfo = GetType(Windows.Forms.Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                               clique.Invoke(Roteiro.Aberta(Of f77Importacao)().txtdir, {EventArgs.Empty})
                                               mostrada = Roteiro.Aberta(Of f77Importacao)().txtdir.Text
                                           End Sub)
                ' Meanwhile the folder dialog is up: the user goes into the folder and confirms.
                r.Esperar("escolher a pasta no diálogo", Function()
                                                             ' The dialog is found by its type name, DialogForm.
                                                             Dim dialogo As Windows.Forms.Form = Roteiro.AbertasDoTipo(Of Windows.Forms.Form)().FirstOrDefault(Function(f) f.GetType().Name = "DialogForm")
                                                             If dialogo Is Nothing Then Return False
                                                             For Each campo As Windows.Forms.ComboBox In dialogo.Controls.OfType(Of Windows.Forms.ComboBox)()
                                                                 ' Each box reading "Selecione uma Pasta" gets that
                                                                 ' name placed under pasta, so confirming leaves
                                                                 ' pasta as the folder chosen.
                                                                 If campo.Text = "Selecione uma Pasta" Then campo.Text = Path.Combine(pasta, "Selecione uma Pasta")
                                                             Next
                                                             ' Confirming through AcceptButton closes the dialog,
                                                             ' and returning True ends this wait.
                                                             CType(dialogo.AcceptButton, Windows.Forms.Button).PerformClick()
                                                             Return True
                                                         End Function)
                ' mostrada is set only after the dialog has closed and the click handler has
                ' returned.
                r.Esperar("a pasta escolhida", Function() mostrada <> "") _
                 .Fazer("fechar e reabrir", Sub()
                                                ' Unload6 closes the screen before the menu opens it
                                                ' again, so the folder read afterwards comes from
                                                ' the new screen.
                                                VBLibrary.VB6Methods.Unload6(Roteiro.Aberta(Of f77Importacao)())
                                                Programa.Principal().mnuPtoOpc_004.PerformClick()
                                            End Sub) _
                 .Esperar("tela reaberta", Function() Roteiro.Aberta(Of f77Importacao)() IsNot Nothing) _
                 .Fazer("ler a pasta", Sub() reaberta = Roteiro.Aberta(Of f77Importacao)().txtdir.Text)
            End Sub)

        Assert.Equal(pasta, mostrada)
        ' The reopened screen shows the same folder, so the choice outlived the screen that made
        ' it.
        Assert.Equal(pasta, reaberta)
    End Sub

End Class
