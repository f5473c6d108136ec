' A session-information form that fills a grid with program, database, company, license, user,
' station and update-server details, and shows and saves a free-text support note. The note is
' read from Suporte.txt in the temporary directory, or from the root directory if that fails; it
' is written back only to the temporary directory. The toolbar's Clicado handler drives
' save-then-reload, and the lfloading flag keeps the reload from counting as a user edit.
' pVerificarNrAcessos is separate: it counts distinct client addresses connected to the current
' PostgreSQL database. It can report them, and it can end the process when a numeric limit is
' exceeded.
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports VBLibrary

Partial Friend Class f77InfoSessao
	Inherits VB6Form
	''' <summary>
	''' Set to True only while sCarregaTexto fills txDados, so txDados_Change does not update the
	''' toolbar for text the user did not type.
	''' </summary>
	Dim lfloading As Boolean

    ''' <summary>
    ''' Fills plArray with one header row plus one row per distinct client address connected to the
    ''' current database. If plControlarLicencas is set and the distinct count exceeds the limit, it
    ''' shows the list and terminates the application. If plDarMsg is set and more than one address
    ''' is found, it only shows the list. The array is indexed (column 0..2, row), with columns
    ''' address, machine and user.
    ''' </summary>
    Public Sub pVerificarNrAcessos(ByRef plArray As Object, ByRef plControlarLicencas As Boolean, ByRef plDarMsg As Boolean)

        On Error GoTo vErro

        Dim sCmd As String = ""
        Dim oRs As ADODB.Recordset = Nothing
        Dim iLinha, I, vQuant As Integer

        Dim vArrTemp, vArrAcessos As Object
        vArrTemp = Nothing
        vArrAcessos = Nothing
        Dim sListaTemp As String = ""
        Dim sIP As String = ""
        Dim sDataReferencia As String = ""
        Dim sListaIPMaq As String = ""

        '----------------------
        'Definindo o array de lista de processos do pv4
        VB6ArrayMethods.Redim6(vArrTemp, New Integer() {0, 2, 0, 0})
        vArrTemp(0, 0) = "IP - Maquina"
        vArrTemp(1, 0) = ""
        vArrTemp(2, 0) = ""
        '----------------------

        sDataReferencia = VisualBasic6_Support.App6.LegalCopyright
        If VB6Methods.IsNumeric6(sDataReferencia) = False Then sDataReferencia = ""

        ' Everything from the fourth character of connection property 8 is used as the database
        ' name that pg_stat_activity.datname is compared against.
        sIP = Mid(HSIS.BDConexao.Properties(8).Value, 4)

        '----------------------
        'Lista de usuários
        sCmd = ""
        sCmd = sCmd & " SELECT PGS.*, A.* "
        sCmd = sCmd & " FROM (pg_stat_activity PGS "
        ' A LEFT JOIN keeps sessions with no matching faucontip row, so their machine and user
        ' come back NULL. Those NULLs, and a NULL client_addr, are stored as empty strings below.
        sCmd = sCmd & " LEFT JOIN faucontip A ON A.ip = host(PGS.client_addr)) "
        sCmd = sCmd & " WHERE datname = '" & Replace(sIP, "'", "''") & "'  "

        oRs = HSIS.BDConexao.Execute(sCmd)
        vQuant = 0
        sListaTemp = ""
        Do Until oRs.EOF
            ' The array grows by one row per recordset row, keeping earlier rows. The new last
            ' index is where this row's values go.
            VB6ArrayMethods.RedimPreserve6(vArrTemp, New Integer() {0, 2, 0, VB6ArrayMethods.UBound6(vArrTemp, 2) + 1})
            vArrTemp(0, VB6ArrayMethods.UBound6(vArrTemp, 2)) = If(IsDBNull(oRs.Fields("client_addr").Value), "", oRs.Fields("client_addr").Value)
            vArrTemp(1, VB6ArrayMethods.UBound6(vArrTemp, 2)) = If(IsDBNull(oRs.Fields("Maquina").Value), "", oRs.Fields("Maquina").Value)
            vArrTemp(2, VB6ArrayMethods.UBound6(vArrTemp, 2)) = If(IsDBNull(oRs.Fields("Usuario").Value), "", oRs.Fields("Usuario").Value)
            vQuant = vQuant + 1
            oRs.MoveNext()
        Loop
        oRs.Close()

        '----------------------
        'Guardando a primeira
        VB6ArrayMethods.Redim6(vArrAcessos, New Integer() {0, 2, 0, 0})
        vArrAcessos(0, 0) = vArrTemp(0, 0)
        vArrAcessos(1, 0) = vArrTemp(1, 0)
        vArrAcessos(2, 0) = vArrTemp(2, 0)
        vQuant = 0
        sListaTemp = ""
        ' The first session is copied unconditionally because there is nothing to compare it with
        ' yet.
        If VB6ArrayMethods.UBound6(vArrTemp, 2) > 0 Then
            VB6ArrayMethods.RedimPreserve6(vArrAcessos, New Integer() {0, 2, 0, VB6ArrayMethods.UBound6(vArrAcessos, 2) + 1})
            vArrAcessos(0, VB6ArrayMethods.UBound6(vArrAcessos, 2)) = vArrTemp(0, 1)
            vArrAcessos(1, VB6ArrayMethods.UBound6(vArrAcessos, 2)) = vArrTemp(1, 1)
            vArrAcessos(2, VB6ArrayMethods.UBound6(vArrAcessos, 2)) = vArrTemp(2, 1)
            vQuant = vQuant + 1
            If Trim(sListaTemp) <> "" Then sListaTemp = sListaTemp & vbNewLine
            sListaTemp = sListaTemp & VB.Left(vArrTemp(0, 1), 15) & Space(15 - VB6Methods.Len6(VB.Left(vArrTemp(0, 1), 15))) & " - " & VB.Left(vArrTemp(1, 1), 20) & Space(20 - VB6Methods.Len6(VB.Left(vArrTemp(1, 1), 20))) & " - " & VB.Left(vArrTemp(2, 1), 20) & Space(20 - VB6Methods.Len6(VB.Left(vArrTemp(2, 1), 20)))
        End If

        'Guardando as demais
        For iLinha = 2 To VB6ArrayMethods.UBound6(vArrTemp, 2)
            For I = 1 To VB6ArrayMethods.UBound6(vArrAcessos, 2)
                If vArrAcessos(0, I) = vArrTemp(0, iLinha) Then
                    Exit For
                End If
                ' The row is appended only once the scan reaches the last stored row without an
                ' address match. A match exits before this test.
                If I = VB6ArrayMethods.UBound6(vArrAcessos, 2) Then
                    VB6ArrayMethods.RedimPreserve6(vArrAcessos, New Integer() {0, 2, 0, VB6ArrayMethods.UBound6(vArrAcessos, 2) + 1})
                    vArrAcessos(0, VB6ArrayMethods.UBound6(vArrAcessos, 2)) = vArrTemp(0, iLinha)
                    vArrAcessos(1, VB6ArrayMethods.UBound6(vArrAcessos, 2)) = vArrTemp(1, iLinha)
                    vArrAcessos(2, VB6ArrayMethods.UBound6(vArrAcessos, 2)) = vArrTemp(2, iLinha)
                    vQuant = vQuant + 1
                    If Trim(sListaTemp) <> "" Then sListaTemp = sListaTemp & vbNewLine
                    sListaTemp = sListaTemp & VB.Left(vArrTemp(0, iLinha), 15) & Space(15 - VB6Methods.Len6(VB.Left(vArrTemp(0, iLinha), 15))) & " - " & VB.Left(vArrTemp(1, iLinha), 20) & Space(20 - VB6Methods.Len6(VB.Left(vArrTemp(1, iLinha), 20))) & " - " & VB.Left(vArrTemp(2, iLinha), 20) & Space(20 - VB6Methods.Len6(VB.Left(vArrTemp(2, iLinha), 20)))

                End If
            Next I
        Next iLinha
        'FIM Guardando as demais
        '----------------------

        plArray = vArrAcessos

        '----------------------
        'Controlar se o número de cliente abertos extrapolou o número de licensas
        If plControlarLicencas = True Then
            ' The check runs only with a positive limit, more distinct addresses than the limit,
            ' and a non-empty list. It then shows the addresses and ends the process immediately,
            ' so nothing after it runs.
            If Val(sDataReferencia) > 0 Then
                If vQuant > Val(sDataReferencia) Then
                    If Trim(sListaTemp) <> "" Then
                        sListaTemp = "O número de acessos simultaneos esta esgotado. " & vbNewLine & "N° de Licenças ''" & CStr(Val(sDataReferencia)) & "''" & vbNewLine & vbNewLine & "Estes endereços IP(s) estão com o MAXCE aberto: " & vbNewLine & sListaTemp

                        VB6Methods.MsgBox6(sListaTemp, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, Nothing)
                        VB6Methods.ApplicationExit6()
                        End
                    End If
                End If
            End If
        End If
        '----------------------
        If vQuant > 1 Then
            If plDarMsg = True Then
                sListaTemp = "Estes endereços IP(s) estão com o MaxSig aberto: " & vbNewLine & sListaTemp
                VB6Methods.MsgBox6(sListaTemp, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, Nothing)
            End If
        End If

        Me.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbDefault
        Exit Sub

' Shows the error text and closes the recordset if it is still open. plArray is left untouched if
' the error happened before it was assigned.
vErro:
        VB6Methods.MsgBox6(Err.Description, MsgBoxStyle.OkOnly, Nothing)
        If Not oRs Is Nothing AndAlso oRs.State = ADODB.ObjectStateEnum.adStateOpen Then oRs.Close()
        Me.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbDefault

    End Sub

    ''' <summary>
    ''' SAI closes the form. SALVA writes the note, reloads it from disk so the box shows what was
    ''' stored, and resets the toolbar state. Errors are reported through oErr and then resume at
    ''' lblSai so the pointer is restored.
    ''' </summary>
    Private Sub CRTBAR1_Clicado(ByVal Button As VB6Button) Handles CRTBAR1.Clicado

        On Error GoTo TrataErro

        Dim Msg As String = ""
        Select Case Button.Key

            Case "SAI"
                Me.Close()
            Case "SALVA"
                sSalvaArquivo()
                'Carrega textos da tela
                sCarregaTexto()
                CRTBAR1.CR_SetBarra("0002")
        End Select

lblSai:
        Me.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbDefault
        Exit Sub

TrataErro:
        Dim vErro As Integer
        vErro = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Operação", 0)
        Resume lblSai

    End Sub

    ''' <summary>
    ''' With On Error Resume Next, any failing step is skipped and the rest of the grid is still
    ''' filled, so a row can be left blank.
    ''' </summary>
    Private Sub Form_Load() Handles MyBase.Load

        On Error Resume Next

        Dim vData As Short
        Dim vMesAno As Short
        Dim vAno As Short
        Dim I, J As Short
        Dim bRet As Boolean
        Dim sConteudo As String = ""
        Dim iOrdem As Short
        Dim bUsaUltLogin As Short
        Dim sModoControleUltLogin As String = ""
        Dim sDataInversa As String = ""
        Dim sHora As String = ""
        Dim sEstacao As String = ""
        Dim sNroInvalidos As String = ""
        Dim aServAtl() As String

        CR_s76CenterForm(Me)

        CRTBAR1.CR_MostraTitulo(HSIS.MostraTituloTBar)
        CRTBAR1.CR_SetBarra("0")

        ' Whether the last-access row is shown depends on module option (9, 9) being exactly "1".
        bRet = oFAD.CR_fGetOpcaoModulo(9, 9, sModoControleUltLogin)
        If Trim(sModoControleUltLogin) = "1" Then
            bUsaUltLogin = 1
        Else
            bUsaUltLogin = 0
        End If

        Me.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbHourglass
        lblCopyright.Caption = "(C) 1995-2016 by Empresa Exemplo"
        lblData.Caption = ""
        lblVersao.Caption = "Versão " & HSIS.VERSAO & "." & VisualBasic6_Support.App6.Revision

        pbIcone.Picture = FMDI.Icon.ToBitmap
        pbIcone.Refresh()
        Me.Icon = FMDI.Icon

        iOrdem = 0
        With grDados
            .Rows = 15
            .CellAlignment = VBLibrary.MSFlexGridLib.AlignmentSettings.flexAlignLeftBottom
            .ColWidth(0) = 2200
            ' The pixel width is converted to twips, and the first column's 2200 twips are
            ' subtracted, so column 1 takes the rest of the grid.
            .ColWidth(1) = .Width * VisualBasic6_Support.Screen6.TwipsPerPixelX - 2200

            'MÓDULO
            .Row = 0
            .Col = 0
            .Text = "Módulo"
            .Col = 1
            .Text = FMDI.Caption

            'VERSÃO
            .Row = 1
            .Col = 0
            .Text = "Versão"
            .Col = 1
            .ColAlignment(1) = VBLibrary.MSFlexGridLib.AlignmentSettings.flexAlignLeftBottom
            .Text = VisualBasic6_Support.App6.Major & "." & VisualBasic6_Support.App6.Minor & "." & VisualBasic6_Support.App6.Revision & " para " & HSIS.BDModelo

            'EXECUTÁVEL
            .Row = 2
            .Col = 0
            .Text = "Programa"
            .Col = 1
            .Text = UCase(VisualBasic6_Support.App6.Path & "\" & VisualBasic6_Support.App6.EXEName & ".exe ")

            'TAMANHO E DATA
            .Row = 3
            .Col = 0
            .Text = "Tamanho/Data"
            .Col = 1
            .Text = HSIS.DadosPrograma

            'VERSÃO DO BANCO DE DADOS
            .Row = 4
            .Col = 0
            .Text = "Versão do BD"
            .Col = 1
            .Text = oModObj.CR_f76GetDBVersao()
            ' iOrdem marks the last fixed row used so far. The rows that follow are placed
            ' relative to it, shifting down by three when the company rows are present.
            iOrdem = 4

            'Empresa
            If Not (HSIS.NomeEmpresa = "") Then
                .Row = 5
                .Col = 0
                .Text = "Empresa"
                .Col = 1
                .Text = HSIS.CodEmpresa & "-" & HSIS.NomeEmpresa
                .Row = 6
                .Col = 0
                .Text = "Chave de Ativação"
                .Col = 1
                .Text = HSIS.NroChaveEmpresa
                .Row = 7
                .Col = 0
                .Text = "Nro Usuários/Colaboradores"
                .Col = 1
                .Text = CStr(CR_oLicencaUso.CR_NroUsuarios) & "/" & CStr(CR_oLicencaUso.CR_NroColaboradores)
                iOrdem = 7

            End If

            .Row = iOrdem + 1
            .Col = 0
            .Text = "Usuário"
            .Col = 1
            .Text = HSIS.UsrNome & " (" & HSIS.UsrNomeNivel & ")"

            ' LICENÇA DO MÓDULO CADASTRADO
            .Row = iOrdem + 2
            .Col = 0
            .Text = "Licença do Módulo"
            .Col = 1
            If HSIS.NroChaveModKey = 0 Then
                .Text = "Standard"
            Else
                .Text = "Opcional (Chave = " & HSIS.NroChaveModulo & ")"
            End If

            '----------------------------------------
            'BANCO DE DADOS
            '----------------------------------------
            .Row = iOrdem + 3
            .Col = 0
            .Text = "Banco de Dados"
            .Col = 1
            If HSIS.BDClasse = 0 Then
                .Text = HSIS.BDDSN & " (" & HSIS.BDConexao.DefaultDatabase & ")"
            Else
                .Text = HSIS.BDDSN
            End If

            '----------------------------------------
            'ESTAÇÃO
            '----------------------------------------
            .Row = iOrdem + 4
            .Col = 0
            .Text = "Estação"
            .Col = 1
            .Text = HSIS.NomeEstacao & " (PID " & HSIS.NroEstacao & ")"

            .Row = iOrdem + 5
            .Col = 0
            .Text = "Auditoria"
            .Col = 1

            If HSIS.GeraTrilha = True Then
                .Text = "Ligada"
            Else
                .Text = "Desligada"
            End If

            If bUsaUltLogin = 1 Then
                .Row = iOrdem + 6
                .Col = 0
                .Text = "Último Acesso"
                .Col = 1

                I = oModObj.CR_f77BuscaUltimoAcesso(HSIS.UsrNome, sDataInversa, sHora, sEstacao, sNroInvalidos)
                If Trim(sDataInversa) <> "" Then .Text = "Data: " & sDataInversa & "   Hora :" & sHora & "   Estação: " & sEstacao & "   Tentativas Inválidas: " & sNroInvalidos
            End If

            ' The grid starts with 15 rows. iOrdem becomes a counter just past the current row
            ' count, and each written line enlarges .Rows so that moving .Row down never leaves
            ' the grid.
            bRet = oModObj.CR_f77CarregaDBVersao(aServAtl)
            If bRet = True Then
                iOrdem = .Rows
                iOrdem = iOrdem + 1
                If iOrdem > .Rows - 1 Then
                    .Rows = iOrdem + 1
                End If
                .Row = .Row + 1
                .Col = 0
                .Text = "Serv.Atualização Princ.:"
                ' Each server name goes into column 1 on its own row. Only the first row carries
                ' the caption in column 0.
                For J = 1 To VB6ArrayMethods.UBound6(aServAtl, 1)
                    .Col = 1
                    .Text = aServAtl(J)
                    iOrdem = iOrdem + 1
                    If iOrdem > .Rows - 1 Then
                        .Rows = iOrdem + 1
                    End If
                    .Row = .Row + 1
                Next
            End If

            bRet = oModObj.CR_f77CarregaServAtlAdic(aServAtl)
            If bRet = True Then
                iOrdem = .Rows
                iOrdem = iOrdem + 1
                If iOrdem > .Rows - 1 Then
                    .Rows = iOrdem + 1
                End If
                ' Moves down only if the current cell has text. After the first server list, .Row
                ' already sits on an empty row, so this avoids leaving a blank row between the two
                ' lists.
                If .Text <> "" Then .Row = .Row + 1
                .Col = 0
                .Text = "Serv.Atualização Adic.:"
                For J = 1 To VB6ArrayMethods.UBound6(aServAtl, 1)
                    .Col = 1
                    .Text = aServAtl(J)
                    iOrdem = iOrdem + 1
                    If iOrdem > .Rows - 1 Then
                        .Rows = iOrdem + 1
                    End If
                    .Row = .Row + 1
                Next
            End If

        End With

        vData = VB6Methods.Format6(Day(Now), "0#", 0, 0)
        vMesAno = Month(Now)
        vAno = VB6Methods.Format6(Year(Now), "0000", 0, 0)
        ' Builds a date caption such as "05 de <month name>  de <year>", with the month name
        ' supplied by oLib.
        lblData.Caption = vData & " de " & oLib.CR_fNomeDoMes(vMesAno, False) & "  de " & vAno

        'Carrega textos da tela
        sCarregaTexto()

        Me.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbDefault
    End Sub

    Private Sub Form_Unload(ByRef Cancel As Short) Handles MyBase.Unload
    End Sub

    ''' <summary>
    ''' Chooses the toolbar state from the tab being left: tab 0 gets one code and any other tab
    ''' gets another.
    ''' </summary>
    Private Sub SSTab1_Click(ByRef PreviousTab As Short) Handles SSTab1.Click
        If PreviousTab = 0 Then
            CRTBAR1.CR_SetBarra("0002")
        Else
            CRTBAR1.CR_SetBarra("0000")
        End If
    End Sub
    ''' <summary>
    ''' Writes the note only if it is non-blank and does not begin with a carriage return. Output
    ''' mode replaces any existing file in the temporary directory.
    ''' </summary>
    Private Sub sSalvaArquivo()

        Dim vIndice As Short

        On Error GoTo TrataErro
        If Trim(txDados.Text) <> "" Then
            If Asc(VB.Left(txDados.Text, 1)) = 13 Then
                Exit Sub
            End If
            Me.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbHourglass
            vIndice = VB6FileMethods.FreeFile6(0)
            VB6FileMethods.FileOpen6(vIndice, HSIS.DiretorioTemp & "Suporte.txt", OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
            ' One trailing newline is removed because FilePrintLine6 adds its own. sCarregaTexto
            ' appends a newline to every line it reads, so "a\r\nb\r\n" is saved as a, b and
            ' reloads as the same text.
            VB6FileMethods.FilePrintLine6(vIndice, If(txDados.Text.EndsWith(vbNewLine), VB.Left(txDados.Text, Len(txDados.Text) - Len(vbNewLine)), txDados.Text))
        End If

lblSai:
        VB6FileMethods.FileClose6(vIndice)
        Me.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbDefault
        Exit Sub

TrataErro:
        Dim vErro As Short
        vErro = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Salva", 0)
        Resume lblSai
    End Sub
    ''' <summary>
    ''' Only user edits reach the toolbar update. Programmatic loads are masked by lfloading.
    ''' </summary>
    Private Sub txDados_Change() Handles txDados.Change
        If lfloading = False Then CRTBAR1.CR_SetBarra("0001")
    End Sub

    ''' <summary>
    ''' Loads the note line by line, first from the temporary directory (viI = 1) and then from the
    ''' root directory (viI = 2). The error handler uses viI to decide whether a fallback is still
    ''' possible.
    ''' </summary>
    Private Sub sCarregaTexto()

        On Error GoTo TrataErro
        Dim vstr As String = ""
        Dim viIndice As Short
        Dim viI As Short = 0

        Me.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbHourglass
        lfloading = True
        txDados.Text = ""
        viIndice = VB6FileMethods.FreeFile6(0)

        viI = 1
        VB6FileMethods.FileOpen6(viIndice, HSIS.DiretorioTemp & "Suporte.txt", OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)

        Do While VB6FileMethods.EOF6(viIndice) = False
            vstr = VB6FileMethods.FileLineInput6(viIndice)
            ' Each line read has its line break removed, so one is appended to keep the original
            ' line structure in the text box.
            txDados.AppendText(vstr & vbNewLine)
        Loop

        GoTo lblSai

lblTrata2:
        viI = 2
        VB6FileMethods.FileOpen6(viIndice, HSIS.DiretorioRoot & "Suporte.txt", OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)
        Do While VB6FileMethods.EOF6(viIndice) = False
            vstr = VB6FileMethods.FileLineInput6(viIndice)
            txDados.AppendText(vstr & vbNewLine)
        Loop

lblSai:
        VB6FileMethods.FileClose6(viIndice)
        lfloading = False
        Me.MousePointer = VBLibrary.VBRUN.MousePointerConstants.vbDefault
        Exit Sub

TrataErro:
        ' Errors 52 and 53 (bad file name or number, file not found) on the first attempt retry
        ' from the root directory. If the retry fails too, the box gets a contact message instead.
        ' Error 76 (path not found) is reported through oErr and does not trigger the fallback.
        If Err.Number = 52 Or Err.Number = 53 Then
            If viI = 1 Then
                Resume lblTrata2
            End If
            txDados.Text = vbNewLine & "Contate o serviço de atendimento através do www.atendimento.example"
        ElseIf Err.Number = 76 Then
            Dim viErro As Short
            viErro = oErr.CR_ExibeErros(11, "", 16, "Suporte", 0)
        End If

        ' Every path ends at lblSai so the file is closed, lfloading is cleared and the pointer is
        ' restored.
        Resume lblSai
    End Sub

End Class
