Option Strict Off
Option Explicit On


Partial Module CR77Lib
	
	''' <summary>
	''' Clears this workstation's rows in ESO_TEMP_RETORNO_5000 for the given calling and return
	''' event pair, refills them from the grid, and then prints a report over those rows. If the
	''' grid has a selected row, only that row is considered. Otherwise every data row from 1 on is
	''' scanned, but only when the calling event is not "S-1299". A row is inserted only when its
	''' receipt cell is non-empty and fBuscaRetorno5000 returns True for it with the return event.
	''' Any SQL translation failure shows error 1019 and leaves the routine before the report step
	''' and before the selection reset.
	''' </summary>
	Public Sub pCarregaTempRetorno(ByVal pEventoChamada As String, ByVal pEventoRetorno As String, ByRef pNomeGrid As Object, ByVal pNrColReciboGrid As Integer, ByVal pNrColEmpresaGrid As Integer, ByVal pNrColCompetenciaGrid As Integer, ByVal pNrColFilialGrid As Integer, ByVal pNrColCPFGrid As Integer, ByRef pNrColNomeTrabGrid As Integer, ByRef pNrColIndApuracaoGrid As Integer, ByVal pNrColPerApurGrid As Integer, ByVal pNrColTpInscricaoGrid As Integer, ByVal pNrColNrInscricaoGrid As Integer)
		'------------------------------------------------------------------------
		'Rotina destinada a carregar a tabela ESO_TEMP_RETORNO_5000 com
		'os recibos do evento de retorno
		'------------------------------------------------------------------------
		Dim i As Integer
		Dim mSQL As String
		' Becomes True after any successful insert, and decides between printing the report and
		' showing the "no return event" message.
		Dim mRodaProc As Boolean
		Dim mSelEmp As String
		Dim mReportName As String
		mSQL = ""
		mRodaProc = False
		mSelEmp = ""
		mReportName = ""
		
		' The delete is limited to this station and event pair, so rows of other stations or other
		' pairs stay untouched, and a repeated call starts from an empty set instead of adding to
		' the previous one.
		mSQL = mSQL & " DELETE FROM ESO_TEMP_RETORNO_5000"
		mSQL = mSQL & " WHERE NroEstacao = %" & HSIS.NroEstacao
		mSQL = mSQL & " AND EventoChamada = $[" & pEventoChamada & "]"
		mSQL = mSQL & " AND EventoRetorno = $[" & pEventoRetorno & "]"
		
		' The SQL is executed only when oSQL.CR_Traduz succeeds, and it is executed in its
		' generated form (CR_SQLGerado) rather than as mSQL itself.
		If oSQL.CR_Traduz(mSQL, False) Then
			HSIS.BDConexao.Execute(oSQL.CR_SQLGerado)
		Else
			Call oErr.CR_ExibeErros(1019, oSQL.CR_MsgErro & vbNewLine & oSQL.CR_SQLGerado, 16, "Método: MontaSet", 0)
			Exit Sub
		End If
		
		' A RowSel above zero is treated as a single selection. Row 0 is never read as data, as
		' the loop below also starts at 1.
		If pNomeGrid.RowSel > 0 Then
			' Setting Row and Col points pNomeGrid.Text at the receipt cell of the selected row,
			' which the next checks read.
			pNomeGrid.Row = pNomeGrid.RowSel
			pNomeGrid.Col = pNrColReciboGrid
			
			If pNomeGrid.Text <> "" Then
				If fBuscaRetorno5000(pEventoRetorno, pNomeGrid.Text) Then
					' Events other than "S-1299" carry worker columns (cpfTrab, nomeTrab,
					' indApuracao). The "S-1299" insert leaves them out.
					If pEventoChamada <> "S-1299" Then
						mSQL = ""
						mSQL = mSQL & " INSERT INTO ESO_TEMP_RETORNO_5000 (NroEstacao, "
						mSQL = mSQL & " EventoChamada, EventoRetorno, nrReciboRetorno, "
						mSQL = mSQL & " CodEmpresa, Competencia, NroFilial, cpfTrab, "
						mSQL = mSQL & " nomeTrab, indApuracao, perApur, tpInscricao, "
						mSQL = mSQL & " nrInscricao) Values ("
						mSQL = mSQL & "%" & HSIS.NroEstacao & ", "
						mSQL = mSQL & "$[" & pEventoChamada & "], "
						mSQL = mSQL & "$[" & pEventoRetorno & "], "
						mSQL = mSQL & "$[" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColReciboGrid) & "],"

						mSQL = mSQL & "$[" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColEmpresaGrid) & "], "
						mSQL = mSQL & "%" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColCompetenciaGrid) & ", "
						mSQL = mSQL & "%" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColFilialGrid) & ", "
						mSQL = mSQL & "%" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColCPFGrid) & ","
						mSQL = mSQL & "$[" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColNomeTrabGrid) & "], "
						' Only the first character of the cell is kept, so a cell "2 - abc" is
						' stored as 2. tpInscricao below is handled the same way.
						mSQL = mSQL & "%" & Left(pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColIndApuracaoGrid), 1) & ", "
						mSQL = mSQL & "$[" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColPerApurGrid) & "], "
						mSQL = mSQL & "%" & Left(pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColTpInscricaoGrid), 1) & ", "
						mSQL = mSQL & "$[" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColNrInscricaoGrid) & "])"
						If oSQL.CR_Traduz(mSQL, False) Then
							HSIS.BDConexao.Execute(oSQL.CR_SQLGerado)
						Else
							Call oErr.CR_ExibeErros(1019, oSQL.CR_MsgErro & vbNewLine & oSQL.CR_SQLGerado, 16, "Método: MontaSet", 0)
							Exit Sub
						End If
					Else
						mSQL = ""
						mSQL = mSQL & " INSERT INTO ESO_TEMP_RETORNO_5000 (NroEstacao, "
						mSQL = mSQL & " EventoChamada, EventoRetorno, nrReciboRetorno, "
						mSQL = mSQL & " CodEmpresa, Competencia, NroFilial, tpInscricao, "
						mSQL = mSQL & " perApur, nrInscricao) Values ("
						mSQL = mSQL & "%" & HSIS.NroEstacao & ", "
						mSQL = mSQL & "$[" & pEventoChamada & "], "
						mSQL = mSQL & "$[" & pEventoRetorno & "], "
						mSQL = mSQL & "$[" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColReciboGrid) & "],"
						
						mSQL = mSQL & "$[" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColEmpresaGrid) & "], "
						' For "S-1299" the slashes are stripped from the competência cell, so
						' "12/3456" becomes 123456.
						mSQL = mSQL & "%" & Replace(pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColCompetenciaGrid), "/", "") & ", "

						mSQL = mSQL & "%" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColFilialGrid) & ", "

						mSQL = mSQL & "%" & Left(pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColTpInscricaoGrid), 1) & ", "
						' Here the slashes in perApur become hyphens instead, so "1234/56" is
						' stored as "1234-56".
						mSQL = mSQL & "$[" & Replace(pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColPerApurGrid), "/", "-") & "], "

						mSQL = mSQL & "$[" & pNomeGrid.TextMatrix(pNomeGrid.RowSel, pNrColNrInscricaoGrid) & "])"
						If oSQL.CR_Traduz(mSQL, False) Then
							HSIS.BDConexao.Execute(oSQL.CR_SQLGerado)
						Else
							Call oErr.CR_ExibeErros(1019, oSQL.CR_MsgErro & vbNewLine & oSQL.CR_SQLGerado, 16, "Método: MontaSet", 0)
							Exit Sub
						End If
					End If
					mRodaProc = True
				End If
			End If
		Else
			
			' With no selection and a calling event of "S-1299", nothing is inserted, so mRodaProc
			' stays False and only the message is shown.
			If pEventoChamada <> "S-1299" Then
				' The loop covers rows 1 to Rows - 1. A grid with only row 0 skips it entirely.
				For i = 1 To pNomeGrid.Rows - 1
					pNomeGrid.Row = i
					pNomeGrid.Col = pNrColReciboGrid
					
					If pNomeGrid.Text <> "" Then
						If fBuscaRetorno5000(pEventoRetorno, pNomeGrid.Text) Then
							mSQL = ""
							mSQL = mSQL & " INSERT INTO ESO_TEMP_RETORNO_5000 (NroEstacao, "
							mSQL = mSQL & " EventoChamada, EventoRetorno, nrReciboRetorno, "
							mSQL = mSQL & " CodEmpresa, Competencia, NroFilial, cpfTrab, "
							mSQL = mSQL & " nomeTrab, indApuracao, perApur, tpInscricao, "
							mSQL = mSQL & " nrInscricao) Values ("
							mSQL = mSQL & "%" & HSIS.NroEstacao & ", "
							mSQL = mSQL & "$[" & pEventoChamada & "], "
							mSQL = mSQL & "$[" & pEventoRetorno & "], "
							mSQL = mSQL & "$[" & pNomeGrid.TextMatrix(i, pNrColReciboGrid) & "],"
							mSQL = mSQL & "$[" & pNomeGrid.TextMatrix(i, pNrColEmpresaGrid) & "], "
							mSQL = mSQL & "%" & pNomeGrid.TextMatrix(i, pNrColCompetenciaGrid) & ", "
							mSQL = mSQL & "%" & pNomeGrid.TextMatrix(i, pNrColFilialGrid) & ", "
							mSQL = mSQL & "%" & pNomeGrid.TextMatrix(i, pNrColCPFGrid) & ","
							mSQL = mSQL & "$[" & pNomeGrid.TextMatrix(i, pNrColNomeTrabGrid) & "], "
							mSQL = mSQL & "%" & Left(pNomeGrid.TextMatrix(i, pNrColIndApuracaoGrid), 1) & ", "
							mSQL = mSQL & "$[" & pNomeGrid.TextMatrix(i, pNrColPerApurGrid) & "], "
							mSQL = mSQL & "%" & Left(pNomeGrid.TextMatrix(i, pNrColTpInscricaoGrid), 1) & ", "
							mSQL = mSQL & "$[" & pNomeGrid.TextMatrix(i, pNrColNrInscricaoGrid) & "])"
							If oSQL.CR_Traduz(mSQL, False) Then
								HSIS.BDConexao.Execute(oSQL.CR_SQLGerado)
							Else
								Call oErr.CR_ExibeErros(1019, oSQL.CR_MsgErro & vbNewLine & oSQL.CR_SQLGerado, 16, "Método: MontaSet", 0)
								Exit Sub
							End If
							mRodaProc = True
						End If
					End If
				Next 
			End If
		End If
		
		If mRodaProc Then
			Dim oRel As New CRRelMgr80.CRGerenciadorRelatorios
			CR_s77SetRPreviewDim(oRel, "Eventos Retorno 5000")
			oRel.LogOnServer(CR_oRegConexao.FonteDados, CR_oRegConexao.UserID, CR_oRegConexao.UserPWD)
			
			mSelEmp = ""
			
			' The report filter repeats the station and event pair used by the delete and inserts,
			' so it shows only the rows loaded by this call.
			mSelEmp = mSelEmp & "{ESO_TEMP_RETORNO_5000.NroEstacao} = " & HSIS.NroEstacao & " "
			mSelEmp = mSelEmp & "and {ESO_TEMP_RETORNO_5000.EventoChamada} = '" & pEventoChamada & "' "
			mSelEmp = mSelEmp & "and {ESO_TEMP_RETORNO_5000.EventoRetorno} = '" & pEventoRetorno & "' "
			
			' A return event outside these six leaves mReportName empty before it is passed to
			' CR_f76MontaNomeExterno.
			If pEventoRetorno = "S-5012" Then
				mReportName = "eso_5012_v221"
			ElseIf pEventoRetorno = "S-5011" Then 
				mReportName = "eso_5011_v221"
			ElseIf pEventoRetorno = "S-5002" Then 
				mReportName = "eso_5002_v221"
			ElseIf pEventoRetorno = "S-5001" Then 
				mReportName = "eso_5001_v221"
			ElseIf pEventoRetorno = "S-5003" Then 
				mReportName = "eso_5003"
			ElseIf pEventoRetorno = "S-5013" Then 
				mReportName = "eso_5013"
			End If
			
			oRel.SelectionFormula = mSelEmp
			oRel.SetFormula("NomEmpr= '" & HSIS.NomeEmpresa & "'", 1)
			oRel.ReportFileName = CR_f76MontaNomeExterno(mReportName, False, 0)
			' If Action(1) returns False, the report's own CodErro and MsgErro are shown instead
			' of error 1019.
			If Not oRel.Action(1) Then
				Call oErr.CR_ExibeErros(oRel.CodErro, oRel.MsgErro, 16, "Impressão", 0)
			End If
		Else
			Call VBLibrary.VB6Methods.MsgBox6("Não existe evento de retorno para a geração selecionada!", MsgBoxStyle.Information, Nothing)
		End If
		
		' Clearing the selection means the next call takes the whole-grid path unless a row is
		' selected again.
		pNomeGrid.RowSel = 0
	End Sub
	
End Module
