' Generates dated, sequenced event identifiers and records them in ESO_EVENTO_CONTROLE. Keeps one
' generation-control row per company and event in ESO_CONTRL_GER_EVENTOS, plus a log table, and
' looks up names and expressions in CENTRO_RESULTADO, FILIAL and GRUPAMENTO. Every method builds
' SQL text with single quotes doubled in string values and runs it on the shared connection
' CR77LibLogin.HSIS.BDConexao. The two control methods share the cached flags
' mvarVerExisteCtrlGerEvt and mvarTabExisteCtrlGerEvt, so the table-existence check runs once per
' instance, and they read mvarCodEmpresa and mvarTipoBanco, which must already be set. Failures
' are turned into "" or False instead of being raised.
Partial Friend Class o77CRLib

	''' <summary>
	''' Returns "ID" + TpInscr + 14-character NrInscr + yyyymmdd + hhmmss + 5-digit sequence. For
	''' example, pTpInscr=1 and pNrInscr="12345678" give "ID112345678000000" followed by the date,
	''' time and "00000". With an empty pEvento nothing is read or written and the sequence stays 0.
	''' Otherwise a control row is inserted whose IdChave matches the returned value. On any error
	''' the result is "".
	''' </summary>
	Public Function CR_f77GetIdEvento(ByVal pTpInscr As Short, ByVal pNrInscr As String, Optional ByVal pEvento As String = "") As String
		'
		Dim wSQL As String
		Dim rs As ADODB.Recordset
		Dim wGrupoEvento As Short
		Dim wDtEvento As String
		Dim wHrEvento As String
		Dim wNrInscr As String


		wSQL = ""
		wDtEvento = ""
		wHrEvento = ""
		wNrInscr = ""

		On Error GoTo PROC_ERR

		' Date and time are captured once, so the returned ID, the lookup and the inserted row all
		' use the same second.
		wDtEvento = VBLibrary.VB6Methods.Format6(Today, "yyyymmdd", 0, 0)
		wHrEvento = VBLibrary.VB6Methods.Format6(TimeOfDay, "hhmmss", 0, 0)
		' Pads on the right with zeros and then keeps the first 14 characters: "123" becomes
		' "12300000000000", and longer input is cut to 14.
		wNrInscr = Left(pNrInscr & VBLibrary.VB6Methods.String6(14, "0"), 14)

		Dim vNrSeql As Integer
		vNrSeql = 0

		' Groups are 1 for S-1000 and table events, 2 for the non-periodic list and 3 for the
		' periodic list. A code in none of the lists leaves wGrupoEvento at 0, and the row is
		' still inserted.
		If pEvento <> "" Then
			If pEvento = "S-1000" Then 'Empregador -> Informações do Empregador/Contribuinte/Órgao Público
				wGrupoEvento = 1
			ElseIf pEvento = "S-1005" Or pEvento = "S-1010" Or pEvento = "S-1020" Or pEvento = "S-1030" Or pEvento = "S-1035" Or pEvento = "S-1040" Or pEvento = "S-1050" Or pEvento = "S-1060" Or pEvento = "S-1065" Or pEvento = "S-1070" Or pEvento = "S-1080" Then  'Tabela - Evento de Tabelas
				wGrupoEvento = 1
			ElseIf pEvento = "S-2100" Or pEvento = "S-2190" Or pEvento = "S-2200" Or pEvento = "S-2300" Or pEvento = "S-2205" Or pEvento = "S-2206" Or pEvento = "S-2306" Or pEvento = "S-2210" Or pEvento = "S-2220" Or pEvento = "S-2221" Or pEvento = "S-2230" Or pEvento = "S-2231" Or pEvento = "S-3000" Or pEvento = "S-2240" Or pEvento = "S-2241" Or pEvento = "S-2245" Or pEvento = "S-2250" Or pEvento = "S-2260" Or pEvento = "S-2298" Or pEvento = "S-2299" Or pEvento = "S-2399" Or pEvento = "S-2400" Or pEvento = "S-2260" Or pEvento = "S-2405" Or pEvento = "S-2410" Or pEvento = "S-2016" Or pEvento = "S-2418" Or pEvento = "S-2420" Then  'Não Periódico
				wGrupoEvento = 2
            ElseIf pEvento = "S-1200" Or pEvento = "S-1202" Or pEvento = "S-1207" Or pEvento = "S-1210" Or pEvento = "S-1250" Or pEvento = "S-1260" Or pEvento = "S-1270" Or pEvento = "S-1280" Or pEvento = "S-1295" Or pEvento = "S-1298" Or pEvento = "S-1299" Or pEvento = "S-1300" Then 'Periódico
                wGrupoEvento = 3
            End If

			wSQL = ""
			wSQL = wSQL & " SELECT * FROM ESO_EVENTO_CONTROLE "
			wSQL = wSQL & " WHERE IdEvento='ID'"
			wSQL = wSQL & " AND TpInscr=" & CStr(pTpInscr)
			wSQL = wSQL & " AND NrInscr='" & Replace(wNrInscr, "'", "''") & "'"
			wSQL = wSQL & " AND DtEvento='" & wDtEvento & "'"
			wSQL = wSQL & " AND HrEvento='" & wHrEvento & "'"
			' Descending order puts the highest sequence already used for this inscription and
			' second in the first row.
			wSQL = wSQL & " ORDER BY NrSeql DESC "

			rs = CR77LibLogin.HSIS.BDConexao.Execute(wSQL, , 0)
			If rs.EOF Then
				vNrSeql = 0
			Else
				' Prefixing "0" turns a Null field into "0". A stored 4 becomes "04", then 4, then
				' 5 after the increment, so two calls in the same second get 00000 and 00001.
				vNrSeql = CInt(0 & rs.Fields("NrSeql").Value)
				vNrSeql = vNrSeql + 1
			End If

			wSQL = ""
			wSQL = wSQL & " INSERT INTO ESO_EVENTO_CONTROLE "
			wSQL = wSQL & " (IdEvento, TpInscr, NrInscr, DtEvento, HrEvento, NrSeql, Evento, GrupoEvento, IdChave) "
			wSQL = wSQL & " VALUES ( "
			wSQL = wSQL & " 'ID', "
			wSQL = wSQL & CStr(pTpInscr) & ", "
			wSQL = wSQL & " '" & Replace(wNrInscr, "'", "''") & "', "
			wSQL = wSQL & " '" & wDtEvento & "', "
			wSQL = wSQL & " '" & wHrEvento & "', "
			wSQL = wSQL & CStr(vNrSeql) & ", "
			wSQL = wSQL & " '" & Replace(pEvento, "'", "''") & "', "
			wSQL = wSQL & CStr(wGrupoEvento) & ", "
			' IdChave repeats the returned identifier, zero-padded with the same five-digit
			' format.
			wSQL = wSQL & " 'ID" & CStr(pTpInscr) & Replace(wNrInscr, "'", "''") & wDtEvento & wHrEvento & VBLibrary.VB6Methods.Format6(vNrSeql, "00000", 0, 0) & "') "
			CR77LibLogin.HSIS.BDConexao.Execute(wSQL)
		End If

		CR_f77GetIdEvento = "ID" & CStr(pTpInscr) & wNrInscr & wDtEvento & wHrEvento & VBLibrary.VB6Methods.Format6(vNrSeql, "00000", 0, 0)

PROC_EXIT:
		If Not rs Is Nothing Then
			rs.Close()
		End If
		rs = Nothing

		Exit Function

PROC_ERR:
		' The error path returns "" and still closes the recordset through PROC_EXIT.
		CR_f77GetIdEvento = ""
		Resume PROC_EXIT

	End Function

	''' <summary>
	''' Marks the company/event control row as executed (Situacao 1, execution date, time and user)
	''' and logs it. If no row exists, it inserts one with MesCompet 0 instead, along with its log
	''' row. When the control table is absent, it returns True without doing anything.
	''' </summary>
	Public Function CR_f77CtrGerEventoSet(ByVal pCodEvento As String) As Boolean
		'
		Dim wSQL As String
		Dim rs As ADODB.Recordset
		'
		Dim wAtuSitUpdNew As Short
		Dim wAtuSitInsertNew As Short
		Dim wDtEvento As Date
		Dim wHrEvento As String
		'
		Dim wNrSeq As Integer
		'
		wSQL = ""
		wHrEvento = ""
		wAtuSitUpdNew = 0
		wAtuSitInsertNew = 0

		On Error GoTo PROC_ERR

		' The existence check runs on the first call only. Its result is cached for this method
		' and CR_f77CtrGerEventoAlt.
		If Not mvarVerExisteCtrlGerEvt Then
			If CR77Lib.oModObj.CR_f77ExisteColunaTabela("ESO_CONTRL_GER_EVENTOS", "*") Then
				mvarTabExisteCtrlGerEvt = True
			Else
				mvarTabExisteCtrlGerEvt = False
			End If
			mvarVerExisteCtrlGerEvt = True
		End If

		If Not mvarTabExisteCtrlGerEvt Then
			CR_f77CtrGerEventoSet = True
			GoTo PROC_EXIT
		End If

		wNrSeq = 1

		' wDtEvento is a Date filled from a dd/mm/yyyy string. It is turned back into text with
		' CStr and formatted for the database type mvarTipoBanco.
		wDtEvento = VBLibrary.VB6Methods.Format6(Today, "dd/mm/yyyy", 0, 0)
		wHrEvento = VBLibrary.VB6Methods.Format6(TimeOfDay, "hh:mm:ss", 0, 0)
		wSQL = "SELECT * FROM ESO_CONTRL_GER_EVENTOS "
		wSQL = wSQL & " WHERE CodEmpresa='" & Replace(mvarCodEmpresa, "'", "''") & "'"
		wSQL = wSQL & " AND CodEvento='" & Replace(pCodEvento, "'", "''") & "'"

		rs = CR77LibLogin.HSIS.BDConexao.Execute(wSQL, , 0)

		' If several rows match, only the first row's MesCompet is used for the update and the
		' log.
		If rs.EOF Then
			GoTo PROC_INSERT
		End If

		wSQL = "UPDATE ESO_CONTRL_GER_EVENTOS"
		wSQL = wSQL & " SET Situacao = 1,"
		wSQL = wSQL & " DtExecucao = " & CR77Lib.oLib.CR_FormatDataEdit(CStr(wDtEvento), mvarTipoBanco, "") & ","
		wSQL = wSQL & " HrExecucao = '" & wHrEvento & "', "
		wSQL = wSQL & " NrSeqExecucao = 1, "
		wSQL = wSQL & " CodUsuario = '" & Replace(CR77LibLogin.HSIS.UsrNome, "'", "''") & "'"
		wSQL = wSQL & " WHERE CodEmpresa = '" & Replace("" & rs.Fields("CodEmpresa").Value, "'", "''") & "'"
		wSQL = wSQL & " AND CodEvento = '" & Replace("" & rs.Fields("CodEvento").Value, "'", "''") & "'"
		wSQL = wSQL & " AND MesCompet = " & rs.Fields("MesCompet").Value

		CR77LibLogin.HSIS.BDConexao.Execute(wSQL)

' The log row copies the original DtEvento, HrEvento and NrSeq from the control row. The execution
' columns get the current date, time and wNrSeq as NrSeqLog.
PROC_INSERT_LOG:
		wSQL = "INSERT INTO ESO_CONTRL_GER_EVENTOS_LOG "
		wSQL = wSQL & " (CodEmpresa, CodEvento, MesCompet, DtEvento, HrEvento, NrSeq, Situacao, DtExecucao, HrExecucao, NrSeqLog, CodUsuario) "
		wSQL = wSQL & " VALUES ( "
		wSQL = wSQL & "'" & Replace("" & rs.Fields("CodEmpresa").Value, "'", "''") & "', "
		wSQL = wSQL & "'" & Replace("" & rs.Fields("CodEvento").Value, "'", "''") & "', "
		wSQL = wSQL & rs.Fields("MesCompet").Value & ","
		wSQL = wSQL & CR77Lib.oLib.CR_FormatDataEdit(CStr(rs.Fields("DtEvento").Value), mvarTipoBanco, "") & ","
		wSQL = wSQL & "'" & rs.Fields("HrEvento").Value & "',"
		wSQL = wSQL & rs.Fields("NrSeq").Value & ", "
		wSQL = wSQL & "1,"
		wSQL = wSQL & CR77Lib.oLib.CR_FormatDataEdit(CStr(wDtEvento), mvarTipoBanco, "") & ","
		wSQL = wSQL & "'" & wHrEvento & "', "
		wSQL = wSQL & wNrSeq & ","
		wSQL = wSQL & "'" & Replace(CR77LibLogin.HSIS.UsrNome, "'", "''") & "')"

		' The flag is set only around this insert, so the error handler retries only a failure
		' here. It is cleared afterwards so later errors are not retried.
		wAtuSitUpdNew = 1

		CR77LibLogin.HSIS.BDConexao.Execute(wSQL)
		wAtuSitUpdNew = 0

		CR_f77CtrGerEventoSet = True
		GoTo PROC_EXIT

' New row: MesCompet 0, NrSeq 1 and Situacao 1, with the event and execution columns both set to
' now.
PROC_INSERT:
		wSQL = " INSERT INTO ESO_CONTRL_GER_EVENTOS "
		wSQL = wSQL & " (CodEmpresa, CodEvento, MesCompet, DtEvento, HrEvento, NrSeq, Situacao, DtExecucao, HrExecucao, NrSeqExecucao, CodUsuario) "
		wSQL = wSQL & " VALUES ( "
		wSQL = wSQL & "'" & Replace(mvarCodEmpresa, "'", "''") & "',"
		wSQL = wSQL & "'" & Replace(pCodEvento, "'", "''") & "',"
		wSQL = wSQL & "0, "
		wSQL = wSQL & CR77Lib.oLib.CR_FormatDataEdit(CStr(wDtEvento), mvarTipoBanco, "") & ", "
		wSQL = wSQL & "'" & wHrEvento & "', "
		wSQL = wSQL & "1, "
		wSQL = wSQL & "1,"
		wSQL = wSQL & CR77Lib.oLib.CR_FormatDataEdit(CStr(wDtEvento), mvarTipoBanco, "") & ", "
		wSQL = wSQL & "'" & wHrEvento & "', "
		wSQL = wSQL & wNrSeq & ","
		wSQL = wSQL & "'" & Replace(CR77LibLogin.HSIS.UsrNome, "'", "''") & "')"
		CR77LibLogin.HSIS.BDConexao.Execute(wSQL)

PROC_INSERT_LOG_2:
		wSQL = "INSERT INTO ESO_CONTRL_GER_EVENTOS_LOG "
		wSQL = wSQL & " (CodEmpresa, CodEvento, MesCompet, DtEvento, HrEvento, NrSeq, Situacao, DtExecucao, HrExecucao, NrSeqLog, CodUsuario) "
		wSQL = wSQL & " VALUES ( "
		wSQL = wSQL & "'" & Replace(mvarCodEmpresa, "'", "''") & "', "
		wSQL = wSQL & "'" & Replace(pCodEvento, "'", "''") & "', "
		wSQL = wSQL & "0,"
		wSQL = wSQL & CR77Lib.oLib.CR_FormatDataEdit(CStr(wDtEvento), mvarTipoBanco, "") & ","
		wSQL = wSQL & "'" & wHrEvento & "',"
		wSQL = wSQL & "1, "
		wSQL = wSQL & "1,"
		wSQL = wSQL & CR77Lib.oLib.CR_FormatDataEdit(CStr(wDtEvento), mvarTipoBanco, "") & ","
		wSQL = wSQL & "'" & wHrEvento & "', "
		wSQL = wSQL & wNrSeq & ","
		wSQL = wSQL & "'" & Replace(CR77LibLogin.HSIS.UsrNome, "'", "''") & "')"

		' Same retry flag as above, but for the second log insert. The control-row insert above it
		' is not repeated on retry.
		wAtuSitInsertNew = 1
		CR77LibLogin.HSIS.BDConexao.Execute(wSQL)
		wAtuSitInsertNew = 0

		CR_f77CtrGerEventoSet = True

PROC_EXIT:
		If Not rs Is Nothing Then
			rs.Close()
		End If
		rs = Nothing

		Exit Function

PROC_ERR:
		' Any failure of a flagged log insert raises NrSeqLog by one and retries. Starting at 1,
		' the attempts use 1 through 100, and a failure at 100 returns False. Every error is
		' retried, not only duplicate keys.
		If wNrSeq < 100 Then
			If wAtuSitUpdNew = 1 Then
				wNrSeq = wNrSeq + 1
				Resume PROC_INSERT_LOG
			End If

			If wAtuSitInsertNew = 1 Then
				wNrSeq = wNrSeq + 1
				Resume PROC_INSERT_LOG_2
			End If
		End If
		CR_f77CtrGerEventoSet = False
		Resume PROC_EXIT
	End Function

	'SE NÃO EXISTIR A CONFIGURAÇÃO PARA A EMPRESA/EVENTO, CRIA
	Public Function CR_f77CtrGerEventoAlt(ByVal pCodEvento As String) As Boolean
		' Sets or resets the MesCompet 0 control row for the company and event to Situacao 0 and
		' NrSeq 1, stamped with the current date and time. CR_f77CtrGerEventoSet later moves it to
		' Situacao 1. Returns True when the control table is absent, and False on error.
		Dim wSQL As String
		Dim rs As ADODB.Recordset

		Dim wNrSeq As Integer
		Dim wDtEvento As Date
		Dim wHrEvento As String

		wSQL = ""
		wHrEvento = ""

		On Error GoTo PROC_ERR

		' Shares the cached existence flags with CR_f77CtrGerEventoSet, so whichever method runs
		' first does the check.
		If Not mvarVerExisteCtrlGerEvt Then
			If CR77Lib.oModObj.CR_f77ExisteColunaTabela("ESO_CONTRL_GER_EVENTOS", "*") Then
				mvarTabExisteCtrlGerEvt = True
			Else
				mvarTabExisteCtrlGerEvt = False
			End If
			mvarVerExisteCtrlGerEvt = True
		End If

		If Not mvarTabExisteCtrlGerEvt Then
			CR_f77CtrGerEventoAlt = True
			GoTo PROC_EXIT
		End If

		wNrSeq = 1
		wDtEvento = VBLibrary.VB6Methods.Format6(Today, "dd/mm/yyyy", 0, 0)
		wHrEvento = VBLibrary.VB6Methods.Format6(TimeOfDay, "hh:mm:ss", 0, 0)

		Dim wMesCompet As Integer
		wMesCompet = 0

		wSQL = "SELECT * FROM ESO_CONTRL_GER_EVENTOS "
		wSQL = wSQL & " WHERE CodEmpresa='" & Replace(mvarCodEmpresa, "'", "''") & "'"
		wSQL = wSQL & " AND CodEvento='" & Replace(pCodEvento, "'", "''") & "'"
		' Only the MesCompet 0 row is looked at, unlike CR_f77CtrGerEventoSet, which takes the
		' first row for any MesCompet.
		wSQL = wSQL & " AND MesCompet= " & wMesCompet

		rs = CR77LibLogin.HSIS.BDConexao.Execute(wSQL, , 0)

		If rs.EOF Then

			wSQL = " INSERT INTO ESO_CONTRL_GER_EVENTOS "
			wSQL = wSQL & " (CodEmpresa, CodEvento, MesCompet, DtEvento, HrEvento, NrSeq, Situacao) "
			wSQL = wSQL & " VALUES ( "
			wSQL = wSQL & "'" & Replace(mvarCodEmpresa, "'", "''") & "',"
			wSQL = wSQL & "'" & Replace(pCodEvento, "'", "''") & "',"
			wSQL = wSQL & wMesCompet & ", "
			wSQL = wSQL & CR77Lib.oLib.CR_FormatDataEdit(CStr(wDtEvento), mvarTipoBanco, "") & ", "
			wSQL = wSQL & "'" & wHrEvento & "', "
			wSQL = wSQL & wNrSeq & ", "
			wSQL = wSQL & "0)"

		Else

			wSQL = "UPDATE ESO_CONTRL_GER_EVENTOS"
			wSQL = wSQL & " SET DtEvento = " & CR77Lib.oLib.CR_FormatDataEdit(CStr(wDtEvento), mvarTipoBanco, "") & ","
			wSQL = wSQL & " HrEvento = '" & wHrEvento & "',"
			wSQL = wSQL & " NrSeq = " & wNrSeq & ", "
			wSQL = wSQL & " Situacao = 0"
			wSQL = wSQL & " WHERE CodEmpresa = '" & Replace(mvarCodEmpresa, "'", "''") & "'"
			wSQL = wSQL & " AND CodEvento = '" & Replace(pCodEvento, "'", "''") & "'"
			wSQL = wSQL & " AND MesCompet = " & wMesCompet

		End If

		' A single Execute runs either the insert or the update built above. No log row is written
		' here.
		CR77LibLogin.HSIS.BDConexao.Execute(wSQL)

		CR_f77CtrGerEventoAlt = True

PROC_EXIT:
		If Not rs Is Nothing Then
			rs.Close()
		End If
		rs = Nothing

		Exit Function

PROC_ERR:
		CR_f77CtrGerEventoAlt = False
		Resume PROC_EXIT
	End Function

	''' <summary>
	''' Returns crsDenominacao for the company and result-centre code. It returns "" when no row
	''' matches or when an error occurs.
	''' </summary>
	Public Function CR_f77GetNomeCResultado(ByVal pEmp As String, ByVal pCodCResultado As String) As String
		Dim wSQL As String
		Dim rs As ADODB.Recordset

		On Error GoTo PROC_ERR

		wSQL = ""
		wSQL = "SELECT * FROM CENTRO_RESULTADO "
		wSQL = wSQL & " WHERE crsCodEmpresa = '" & Replace(pEmp, "'", "''") & "' "
		wSQL = wSQL & " AND crsCodCentroResultado = '" & Replace(pCodCResultado, "'", "''") & "'"
		rs = CR77LibLogin.HSIS.BDConexao.Execute(wSQL, , 0)
		If rs.EOF Then
			CR_f77GetNomeCResultado = ""
		Else
			CR_f77GetNomeCResultado = rs.Fields("crsDenominacao").Value
		End If

PROC_EXIT:
		If Not rs Is Nothing Then
			rs.Close()
		End If
		rs = Nothing

		Exit Function

PROC_ERR:
		CR_f77GetNomeCResultado = ""
		Resume PROC_EXIT
	End Function

	''' <summary>
	''' Returns filNomeFilial for the company and numeric branch. It returns "" when no row matches
	''' or on error, because the result is preset before the query.
	''' </summary>
	Public Function CR_f77GetNomeFilial(ByVal pCodEmpresa As String, ByVal pNroFilial As Short) As String
		Dim wSQL As String
		Dim rs As ADODB.Recordset

		On Error GoTo PROC_ERR

		wSQL = ""

		CR_f77GetNomeFilial = ""

		wSQL = "SELECT * FROM FILIAL WHERE filCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "' "
		wSQL = wSQL & " AND filNroFilial = " & CStr(pNroFilial)

		rs = CR77LibLogin.HSIS.BDConexao.Execute(wSQL, , 0)

		If rs.EOF Then
			CR_f77GetNomeFilial = ""
			GoTo PROC_EXIT
		End If

		CR_f77GetNomeFilial = rs.Fields("filNomeFilial").Value

PROC_EXIT:
		If Not rs Is Nothing Then
			rs.Close()
		End If
		rs = Nothing

		Exit Function

PROC_ERR:
		CR_f77GetNomeFilial = ""
		Resume PROC_EXIT

	End Function

	''' <summary>
	''' Returns gsgDenomGrupamento for company, group and subgroup, or "" when no row matches. With
	''' On Error Resume Next, errors never reach the caller.
	''' </summary>
	Public Function CR_f77GetNomeGrupamento(ByVal pEmp As String, ByVal pCodGrupo As Short, ByVal pCodSubGrupo As Short) As String
		Dim wSQL As String
		Dim rs As ADODB.Recordset

		On Error Resume Next

		wSQL = ""
		wSQL = "SELECT * FROM GRUPAMENTO"
		wSQL = wSQL & " WHERE gsgCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
		wSQL = wSQL & " AND gsgCodGrupo = " & CStr(pCodGrupo)
		wSQL = wSQL & " AND gsgCodSubGrupo = " & CStr(pCodSubGrupo)

		rs = CR77LibLogin.HSIS.BDConexao.Execute(wSQL, , 0)

		If rs.EOF Then
			CR_f77GetNomeGrupamento = ""
		Else
			CR_f77GetNomeGrupamento = rs.Fields("gsgDenomGrupamento").Value
		End If

		If Not rs Is Nothing Then
			rs.Close()
		End If
		rs = Nothing

	End Function

	''' <summary>
	''' Uses the same lookup as CR_f77GetNomeGrupamento, keyed by group and numeric subgroup, but
	''' returns the gsgReserva column.
	''' </summary>
	Public Function CR_f77GetExprMatGrupamento(ByVal pEmp As String, ByVal pCodGrupo As Short, ByVal pCodSubGrupo As Short) As String
		Dim wSQL As String
		Dim rs As ADODB.Recordset

		On Error Resume Next

		wSQL = ""
		wSQL = "SELECT * FROM GRUPAMENTO"
		wSQL = wSQL & " WHERE gsgCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
		wSQL = wSQL & " AND gsgCodGrupo = " & CStr(pCodGrupo)
		wSQL = wSQL & " AND gsgCodSubGrupo = " & CStr(pCodSubGrupo)

		rs = CR77LibLogin.HSIS.BDConexao.Execute(wSQL, , 0)

		If rs.EOF Then
			CR_f77GetExprMatGrupamento = ""
		Else
			CR_f77GetExprMatGrupamento = rs.Fields("gsgReserva").Value
		End If

		If Not rs Is Nothing Then
			rs.Close()
		End If
		rs = Nothing

	End Function

	''' <summary>
	''' Returns gsgReserva like CR_f77GetExprMatGrupamento, but matches the text code
	''' gsgCodGrupamento instead of the numeric subgroup.
	''' </summary>
	Public Function CR_f77GetExprGrupamento(ByVal pEmp As String, ByVal pCodGrupo As Short, ByVal pCodGrupamento As String) As String
		Dim wSQL As String
		Dim rs As ADODB.Recordset

		On Error Resume Next

		wSQL = ""
		wSQL = "SELECT * FROM GRUPAMENTO"
		wSQL = wSQL & " WHERE gsgCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
		wSQL = wSQL & " AND gsgCodGrupo = " & CStr(pCodGrupo)
		wSQL = wSQL & " AND gsgCodGrupamento = '" & Replace(pCodGrupamento, "'", "''") & "'"

		rs = CR77LibLogin.HSIS.BDConexao.Execute(wSQL, , 0)

		If rs.EOF Then
			CR_f77GetExprGrupamento = ""
		Else
			CR_f77GetExprGrupamento = rs.Fields("gsgReserva").Value
		End If

		If Not rs Is Nothing Then
			rs.Close()
		End If
		rs = Nothing

	End Function

End Class
