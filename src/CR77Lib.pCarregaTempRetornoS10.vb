Option Strict Off
Option Explicit On

Imports ADODB
Imports CRAtributos
Imports CRBases
Imports CRCfgMgr80
Imports CRErro80
Imports CRLib80 'BDConexao
Imports CRLibFAD80
Imports CRLibS80
Imports VBLibrary

Partial Module CR77Lib
    ''' <summary>
    ''' Fills ESO_TEMP_RETORNO_5000 with the grid rows that have a return event and prints them as a
    ''' report. With a row selected, only that row is used. Otherwise every data row is used, from
    ''' row 1 to Rows - 1, so a grid with Rows = 5 visits rows 1 to 4. The pNrCol... arguments give
    ''' the grid column of each field. The report is chosen by pEventoRetorno. If no row is written,
    ''' a message is shown and no report is made.
    ''' </summary>
    Sub pCarregaTempRetornoS10(
            ByVal pEventoChamada As String, ByVal pEventoRetorno As String, ByRef pNomeGrid As Object,
            ByVal pNrColReciboGrid As Integer,
            ByVal pNrColEmpresaGrid As Integer,
            ByVal pNrColCompetenciaGrid As Integer,
            ByVal pNrColFilialGrid As Integer,
            ByVal pNrColCPFGrid As Integer,
            ByRef pNrColNomeTrabGrid As Integer,
            ByRef pNrColIndApuracaoGrid As Integer,
            ByVal pNrColPerApurGrid As Integer,
            ByVal pNrColTpInscricaoGrid As Integer,
            ByVal pNrColNrInscricaoGrid As Integer
        )

        'Carrega tabela temp retorno

        Dim LINHA As Integer

        Dim SQLST As String
        Dim SQLEX As String
        ' Set to True only after an INSERT has run. It decides between printing the report and
        ' showing the "no return event" message.
        Dim bAchouReg As Boolean
        Dim SelFormula As String
        Dim oReport As CRRelMgr80.CRGerenciadorRelatorios
        Dim nCodErro As Integer
        Dim cNomeForm As String

        SQLST = ""

        bAchouReg = False
        SelFormula = ""
        ' Clears the rows this station left earlier for the same call/return event pair. This
        ' keeps the report, which filters on the same three keys, from showing rows of an earlier
        ' run.
        SQLST &=
            " DELETE" &
            " FROM ESO_TEMP_RETORNO_5000"
        ' Numeric values are written after % and text values inside $[...]. CR_Traduz must accept
        ' the string before CR_SQLGerado is executed. If it fails, error 1019 is shown and the Sub
        ' ends before any grid row is read.
        SQLST &=
            " WHERE NroEstacao = %" & HSIS.NroEstacao &
                " AND EventoChamada = $[" & pEventoChamada & "]" &
                " AND EventoRetorno = $[" & pEventoRetorno & "]"

        If oSQL.CR_Traduz(SQLST, False) Then
            SQLEX = oSQL.CR_SQLGerado
            HSIS.BDConexao.Execute(SQLEX)
        Else
            nCodErro = oErr.CR_ExibeErros(1019, oSQL.CR_MsgErro & vbCrLf & oSQL.CR_SQLGerado, 16, "Método: MontaSet")
            Exit Sub
        End If

        ' RowSel > 0 means the user picked a data row, because row 0 is never read as data. Only
        ' that row's receipt column is checked.
        If pNomeGrid.RowSel > 0 Then
            pNomeGrid.Row = pNomeGrid.RowSel
            pNomeGrid.Col = pNrColReciboGrid

            If pNomeGrid.Text <> "" Then
                ' A row is written only when fBuscaRetorno5000 returns True for the return event
                ' and the receipt in the cell. Rows with an empty receipt are not passed to it.
                If fBuscaRetorno5000(pEventoRetorno, pNomeGrid.Text) Then
                    ' S-1299 uses a shorter column list. It leaves out cpfTrab, nomeTrab and
                    ' indApuracao, and it reformats the competence and period cells.
                    If (pEventoChamada <> "S-1299") Then

                        SQLST = ""
                        SQLST &=
                            " INSERT INTO ESO_TEMP_RETORNO_5000 (NroEstacao, " &
                            " EventoChamada, EventoRetorno, nrReciboRetorno, " &
                            " CodEmpresa, Competencia, NroFilial, cpfTrab, " &
                            " nomeTrab, indApuracao, perApur, tpInscricao, " &
                            " nrInscricao) Values ("

                        SQLST &= "%" & HSIS.NroEstacao & ", "
                        SQLST &= "$[" & pEventoChamada & "], "
                        SQLST &= "$[" & pEventoRetorno & "], "
                        SQLST &=
                            "$[" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColReciboGrid) & "],"
                        SQLST &=
                            "$[" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColEmpresaGrid) & "], "
                        SQLST &=
                            "%" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColCompetenciaGrid) & ", "
                        SQLST &=
                            "%" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColFilialGrid) & ", "
                        SQLST &=
                            "%" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColCPFGrid) & ","
                        SQLST &=
                            "$[" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColNomeTrabGrid) & "], "
                        ' Only the first character of the cell is stored. A cell reading "1 -
                        ' text" is stored as 1. The same is done for tpInscricao below.
                        SQLST &=
                            "%" & Left(pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColIndApuracaoGrid), 1) & ", "
                        SQLST &=
                            "$[" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColPerApurGrid) & "], "
                        SQLST &=
                            "%" & Left(pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColTpInscricaoGrid), 1) & ", "
                        SQLST &=
                            "$[" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColNrInscricaoGrid) & "])"

                        If oSQL.CR_Traduz(SQLST, False) Then
                            SQLEX = oSQL.CR_SQLGerado
                            HSIS.BDConexao.Execute(SQLEX)
                        Else
                            ' When translation fails here, the table has already been cleared but
                            ' not filled. The Sub ends without a report and without the "no event"
                            ' message.
                            nCodErro = oErr.CR_ExibeErros(1019, oSQL.CR_MsgErro & vbCrLf & oSQL.CR_SQLGerado, 16, "Método: MontaSet")
                            Exit Sub
                        End If

                    Else

                        SQLST = ""
                        SQLST &=
                            " INSERT INTO ESO_TEMP_RETORNO_5000 (NroEstacao, " &
                            " EventoChamada, EventoRetorno, nrReciboRetorno, " &
                            " CodEmpresa, Competencia, NroFilial, tpInscricao, " &
                            " perApur, nrInscricao) Values ("

                        SQLST &= "%" & HSIS.NroEstacao & ", "
                        SQLST &= "$[" & pEventoChamada & "], "
                        SQLST &= "$[" & pEventoRetorno & "], "
                        SQLST &=
                            "$[" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColReciboGrid) & "],"
                        SQLST &=
                            "$[" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColEmpresaGrid) & "], "
                        ' Slashes are removed so the cell can be written as a number. For example,
                        ' "12/34" becomes 1234.
                        SQLST &=
                            "%" & Replace(pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColCompetenciaGrid), "/", "") & ", "
                        SQLST &=
                            "%" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColFilialGrid) & ", "
                        SQLST &=
                            "%" & Left(pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColTpInscricaoGrid), 1) & ", "
                        ' Slashes in the period become dashes. For example, "ab/cd" is stored as
                        ' "ab-cd".
                        SQLST &=
                            "$[" & Replace(pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColPerApurGrid), "/", "-") & "], "
                        SQLST &=
                            "$[" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColNrInscricaoGrid) & "])"

                        If oSQL.CR_Traduz(SQLST, False) Then
                            SQLEX = oSQL.CR_SQLGerado
                            HSIS.BDConexao.Execute(SQLEX)
                        Else
                            nCodErro = oErr.CR_ExibeErros(1019, oSQL.CR_MsgErro & vbCrLf & oSQL.CR_SQLGerado, 16, "Método: MontaSet")
                            Exit Sub
                        End If

                    End If


                    ' Marks that a row was written. This happens in both branches, after the
                    ' INSERT has run.
                    bAchouReg = True
                End If  ' fBuscaRetorno()
            End If  ' Recibo Chamada <> ""

        Else

            ' With no selection, S-1299 is skipped entirely. bAchouReg stays False and the message
            ' below is shown.
            If (pEventoChamada <> "S-1299") Then

                ' Setting Row and Col moves the grid's current cell, so Text below reads the
                ' receipt column of LINHA. The values themselves are read with TextMatrix.
                For LINHA = 1 To (pNomeGrid.Rows - 1)

                    pNomeGrid.Row = LINHA
                    pNomeGrid.Col = pNrColReciboGrid

                    If pNomeGrid.Text <> "" Then

                        If fBuscaRetorno5000(pEventoRetorno, pNomeGrid.Text) Then

                            SQLST = ""
                            SQLST &=
                                " INSERT INTO ESO_TEMP_RETORNO_5000 (NroEstacao, " &
                                " EventoChamada, EventoRetorno, nrReciboRetorno, " &
                                " CodEmpresa, Competencia, NroFilial, cpfTrab, " &
                                " nomeTrab, indApuracao, perApur, tpInscricao, " &
                                " nrInscricao) Values ("

                            SQLST &= "%" & HSIS.NroEstacao & ", "
                            SQLST &= "$[" & pEventoChamada & "], "
                            SQLST &= "$[" & pEventoRetorno & "], "
                            SQLST &=
                                "$[" & pNomeGrid.TextMatrix(LINHA, pNrColReciboGrid) & "],"
                            SQLST &=
                                "$[" & pNomeGrid.TextMatrix(LINHA, pNrColEmpresaGrid) & "], "
                            SQLST &=
                                "%" & pNomeGrid.TextMatrix(LINHA, pNrColCompetenciaGrid) & ", "
                            SQLST &=
                                "%" & pNomeGrid.TextMatrix(LINHA, pNrColFilialGrid) & ", "
                            SQLST &=
                                "%" & pNomeGrid.TextMatrix(LINHA, pNrColCPFGrid) & ","
                            SQLST &=
                                "$[" & pNomeGrid.TextMatrix(LINHA, pNrColNomeTrabGrid) & "], "
                            SQLST &=
                                "%" & Left(pNomeGrid.TextMatrix(LINHA, pNrColIndApuracaoGrid), 1) & ", "
                            SQLST &=
                                "$[" & pNomeGrid.TextMatrix(LINHA, pNrColPerApurGrid) & "], "
                            SQLST &=
                                "%" & Left(pNomeGrid.TextMatrix(LINHA, pNrColTpInscricaoGrid), 1) & ", "
                            SQLST &=
                                "$[" & pNomeGrid.TextMatrix(LINHA, pNrColNrInscricaoGrid) & "])"

                            If oSQL.CR_Traduz(SQLST, False) Then
                                SQLEX = oSQL.CR_SQLGerado
                                HSIS.BDConexao.Execute(SQLEX)
                            Else
                                ' A failure part way through the loop ends the Sub. Rows inserted
                                ' for earlier lines stay in the table, and no report is printed.
                                nCodErro = oErr.CR_ExibeErros(1019, oSQL.CR_MsgErro & vbCrLf & oSQL.CR_SQLGerado, 16, "Método: MontaSet")
                                Exit Sub
                            End If

                            bAchouReg = True
                        End If
                    End If  ' Recibo Chamada <> ""
                Next

            End If
        End If

        ' The report reads the rows just inserted, through its own server logon with the
        ' connection's source, user and password.
        If bAchouReg Then

            oReport = New CRRelMgr80.CRGerenciadorRelatorios
            ' Places and titles the preview window from the saved position before the report runs.
            CR77LibRelats.CR_s77SetRPreviewDim(oReport, "Eventos Retorno 5000")
            oReport.LogOnServer(CR_oRegConexao.FonteDados, CR_oRegConexao.UserID, CR_oRegConexao.UserPWD)

            SelFormula = ""
            ' Uses the same station, call event and return event keys as the DELETE. The report
            ' therefore covers only this run's rows.
            SelFormula &= "{ESO_TEMP_RETORNO_5000.NroEstacao} = " + CStr(HSIS.NroEstacao) & " "
            SelFormula &= "and {ESO_TEMP_RETORNO_5000.EventoChamada} = '" & pEventoChamada & "' "
            SelFormula &= "and {ESO_TEMP_RETORNO_5000.EventoRetorno} = '" & pEventoRetorno & "' "

            cNomeForm = ""
            ' Picks the report definition for each return event handled here. Any other return
            ' event leaves cNomeForm as "" when it is passed to CR_f76MontaNomeExterno.
            If pEventoRetorno = "S-5012" Then
                cNomeForm = "eso_5012_v221"

            ElseIf pEventoRetorno = "S-5011" Then
                cNomeForm = "eso_5011_v300"

            ElseIf pEventoRetorno = "S-5002" Then
                cNomeForm = "eso_5002_v300"

            ElseIf pEventoRetorno = "S-5001" Then
                cNomeForm = "eso_5001_v300"

            ElseIf pEventoRetorno = "S-5003" Then
                cNomeForm = "eso_5003_v300"

            ElseIf pEventoRetorno = "S-5013" Then
                cNomeForm = "eso_5013_v300"

            End If

            oReport.SelectionFormula = SelFormula

            ' Passes the company name to the report formula NomEmpr.
            oReport.SetFormula("NomEmpr= '" & HSIS.NomeEmpresa & "'", 1)

            oReport.ReportFileName = CR_f76MontaNomeExterno(cNomeForm, False, 0)

            ' Action(1) returns False when the report fails. The report's own error code and
            ' message are then shown.
            If Not oReport.Action(1) Then
                nCodErro = oErr.CR_ExibeErros(oReport.CodErro, oReport.MsgErro, 16, "Impressão")
            End If

        Else

            VB6Methods.MsgBox6("Não existe evento de retorno para a geração selecionada!", MsgBoxStyle.Information, Nothing)

        End If

        ' Clears the selection. A later call with no new selection then goes through every row.
        pNomeGrid.RowSel = 0


    End Sub

End Module
