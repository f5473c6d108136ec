' Fills list controls from any table, reads a dependent's DIRF type, records or removes a
' user/workstation/module entry, writes CAGED and PCD fields, lists employees with a pending CAGED
' unemployment-insurance flag, and finds the vacancy a person occupies. Each member builds its SQL
' as text and runs it on HSIS.BDConexao. Statements written with $[ ] and % markers go through
' oSQL.CR_Traduz first, and the translated CR_SQLGerado is what gets executed. Errors go to oErr,
' then jump to a cleanup label that closes any open recordset.
Option Strict Off
Option Explicit On

Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports VBLibrary
Imports VBLibrary.VB6Methods

Partial Friend Class o77CRLib

	''' <summary>
	''' Loads plObjeto, late bound and needing Clear and AddItem, with one fixed-width text line per
	''' row. The line holds the description, then Cod1 starting at character 101, then Cod2 starting
	''' at character 201. The columns are read through the aliases Descricao, Cod1 and Cod2, so the
	''' loop works whatever column expressions the caller passes.
	''' </summary>
	Public Sub CR_f77pCarregaCboGenerica(ByVal plTabela As String, ByVal plCampoDescricao As String, ByVal plCampoCod1 As String, ByVal plCampoCod2 As String, ByVal plFiltro As String, ByVal plDistinct As Boolean, ByVal plOrdem As String, ByRef plObjeto As Object, Optional ByVal plLinhaBranca As Boolean = False)
		
		Dim wvSql As String
		Dim wrr As ADODB.Recordset
		Dim wLinha As String
		Dim vErro As Short
		
		On Error GoTo L1
		
		' The control is emptied before the query runs, so a failing query leaves it empty rather
		' than stale.
		plObjeto.Clear()
		
		wvSql = ""
		wvSql = wvSql & " SELECT "
		If plDistinct Then
			wvSql = wvSql & " DISTINCT "
		End If
		wvSql = wvSql & " " & plCampoDescricao & " AS Descricao "
		If plCampoCod1 <> "" Then
			wvSql = wvSql & " ," & plCampoCod1 & " AS Cod1 "
		End If
		If plCampoCod2 <> "" Then
			wvSql = wvSql & " ," & plCampoCod2 & " AS Cod2 "
		End If
		wvSql = wvSql & " FROM " & plTabela & " "
		' Only the filter is trimmed, so a whitespace-only filter adds no WHERE; the code and
		' order arguments are tested for exactly "".
		If plFiltro.Trim() <> "" Then
			wvSql = wvSql & " WHERE " & plFiltro & " "
		End If
		If plOrdem <> "" Then
			wvSql = wvSql & " ORDER BY " & plOrdem & " "
		End If
		
		wrr = HSIS.BDConexao.Execute(wvSql, , 0)
		
		' The blank first entry is added only after the query has succeeded, ahead of all data
		' rows.
		If plLinhaBranca Then
			Call plObjeto.AddItem("")
		End If
		
		With wrr
			Do While Not .EOF
				wLinha = ""
				wLinha = wLinha & .Fields("Descricao").Value
				If plCampoCod1 <> "" Then
					' Pads the description out to 100 characters, so "ABC" (length 3) gets 97
					' spaces before Cod1.
					wLinha = wLinha & Space(100 - Len6(wLinha)) & .Fields("Cod1").Value
				End If
				If plCampoCod2 <> "" Then
					' The 200 is measured over the whole line built so far. With Cod1 present,
					' Cod2 therefore starts at character 201 no matter how long Cod1 is.
					wLinha = wLinha & Space(200 - Len6(wLinha)) & .Fields("Cod2").Value
				End If
				Call plObjeto.AddItem(wLinha)
				.MoveNext()
			Loop 
		End With
		Call wrr.Close()
		wrr = Nothing
		Exit Sub
		
L0: 
		'-- Finaliza Objetos
		If Not wrr Is Nothing Then Call wrr.Close()
		wrr = Nothing
		Exit Sub
		
L1: 
		' Reports the error, then resumes at the cleanup label so the recordset is closed.
		vErro = oErr.CR_ExibeErros(Err.Number, Err.Description, vbCritical, "Carga das Empresas CarregaCboGenerica", 0)
		Resume L0
		
	End Sub
	
	''' <summary>
	''' Same query and line layout as CR_f77pCarregaCboGenerica. Rows are kept only when their
	''' description exactly equals one of the listed codes, but the optional blank entry is still
	''' added.
	''' </summary>
	Public Sub CR_f77pCarregaCboGenerica30(ByVal plTabela As String, ByVal plCampoDescricao As String, ByVal plCampoCod1 As String, ByVal plCampoCod2 As String, ByVal plFiltro As String, ByVal plDistinct As Boolean, ByVal plOrdem As String, ByRef plObjeto As Object, Optional ByVal plLinhaBranca As Boolean = False)
		
		Dim wvSql As String
		Dim wrr As ADODB.Recordset
		Dim wLinha As String
		Dim vErro As Short
		
		On Error GoTo L2
		
		plObjeto.Clear()
		
		wvSql = ""
		wvSql = wvSql & " SELECT "
		If plDistinct Then
			wvSql = wvSql & " DISTINCT "
		End If
		wvSql = wvSql & " " & plCampoDescricao & " AS Descricao "
		If plCampoCod1 <> "" Then
			wvSql = wvSql & " ," & plCampoCod1 & " AS Cod1 "
		End If
		If plCampoCod2 <> "" Then
			wvSql = wvSql & " ," & plCampoCod2 & " AS Cod2 "
		End If
		wvSql = wvSql & " FROM " & plTabela & " "
		If plFiltro.Trim() <> "" Then
			wvSql = wvSql & " WHERE " & plFiltro & " "
		End If
		If plOrdem <> "" Then
			wvSql = wvSql & " ORDER BY " & plOrdem & " "
		End If
		
		wrr = HSIS.BDConexao.Execute(wvSql, , 0)
		
		If plLinhaBranca Then
			Call plObjeto.AddItem("")
		End If
		
		With wrr
			Do While Not .EOF
				wLinha = ""
				' Any description outside the Case list is skipped silently, so a new code must be
				' added here before it can appear in the control.
				Select Case .Fields("Descricao").Value
					Case "S-1030", "S-1035", "S-1040", "S-1050", "S-1060", "S-1080", "S-1250", "S-1295", "S-1300", "S-2221", "S-2245", "S-2250", "S-2260"
						wLinha = wLinha & .Fields("Descricao").Value
						If plCampoCod1 <> "" Then
							wLinha = wLinha & Space(100 - Len6(wLinha)) & .Fields("Cod1").Value
						End If
						If plCampoCod2 <> "" Then
							wLinha = wLinha & Space(200 - Len6(wLinha)) & .Fields("Cod2").Value
						End If
						Call plObjeto.AddItem(wLinha)
				End Select
				.MoveNext()
			Loop 
		End With
		Call wrr.Close()
		wrr = Nothing
		Exit Sub
		
L1: 
		'-- Finaliza Objetos
		If Not wrr Is Nothing Then Call wrr.Close()
		wrr = Nothing
		Exit Sub
		
L2: 
		vErro = oErr.CR_ExibeErros(Err.Number, Err.Description, vbCritical, "Carga das Empresas CarregaCboGenerica30", 0)
		Resume L1
		
	End Sub
	
	
	''' <summary>
	''' Returns tdpTipoDepDIRF for dependent pNroDep of person pCodPessoa by joining DEPENDENTE to
	''' TIPO_DEPEND on the dependent type. Only the first row is used. No match, or any error,
	''' yields "", and the handler shows no message.
	''' </summary>
	Public Function CR_f77RelDependDIRF(ByVal pCodPessoa As Integer, ByVal pNroDep As Short) As String
		
		Dim wvSql As String
		Dim wrr As ADODB.Recordset
		
		On Error GoTo L1
		
		CR_f77RelDependDIRF = ""
		
		wvSql = "SELECT tdpTipoDepDIRF FROM DEPENDENTE, TIPO_DEPEND "
		wvSql = wvSql & " WHERE depCodPessoa=" & CStr(pCodPessoa)
		wvSql = wvSql & " AND depNroDepend=" & CStr(pNroDep)
		wvSql = wvSql & " AND depTipoDepend=tdpTipoDepend"
		
		wrr = HSIS.BDConexao.Execute(wvSql, , 0)
		
		If Not wrr.EOF Then
			CR_f77RelDependDIRF = wrr.Fields("tdpTipoDepDIRF").Value
		End If
L0: 
		'-- Finaliza Objetos
		If Not wrr Is Nothing Then Call wrr.Close()
		wrr = Nothing
		Exit Function
		
L1: 
		Resume L0
		
	End Function
	
	''' <summary>
	''' Deletes the SIS_USUARIO_ESTACAO row for this user, workstation and module. It returns True
	''' only after the delete runs.
	''' </summary>
	Public Function CR_f77RemoveEntradaModulo(ByVal pUserID As String, ByVal pNomeEstacao As String, ByVal pNroModulo As Short) As Boolean
		
		Dim vErro As Integer
		Dim wvSql As String
		Dim wbOpcao As Boolean
		Dim wvModeloComponente As String
		Dim wvEMLinearProporcional As Short
		
		On Error GoTo L2
		
		' Module option 9/5 decides whether entries are kept at all. A missing, non-numeric or
		' zero value leaves wvEMLinearProporcional at 0.
		wbOpcao = oFAD.CR_fGetOpcaoModulo(9, 5, wvModeloComponente)
		If Trim(wvModeloComponente) <> "" Then
			If IsNumeric6(Trim(wvModeloComponente)) Then
				wvEMLinearProporcional = CShort(Val(wvModeloComponente))
			End If
		End If
		' Leaves with the default False, so callers cannot tell a disabled option from a failure.
		If wvEMLinearProporcional = 0 Then Exit Function
		
		wvSql = "DELETE FROM SIS_USUARIO_ESTACAO "
		' The user code is upper-cased here and in CR_f77SalvaEntradaModulo, so both look up the
		' same row.
		wvSql = wvSql & " WHERE Codigo=$[" & VB.UCase(pUserID)
		wvSql = wvSql & "] AND Estacao=$[" & pNomeEstacao
		wvSql = wvSql & "] AND Modulo=%" & CStr(pNroModulo)
		
		With oSQL
			If .CR_Traduz(wvSql, False) Then
				Call HSIS.BDConexao.Execute(.CR_SQLGerado)
			Else
				' A translation failure is reported as error 1019 together with the generated
				' text; nothing is executed and False is returned.
				vErro = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbCrLf & .CR_SQLGerado, vbCritical, "RemoveEntradaModulo", 0)
				GoTo L1
			End If
		End With
		
		CR_f77RemoveEntradaModulo = True
		Exit Function
		
L1: 
		Exit Function
		
L2: 
		vErro = oErr.CR_ExibeErros(Err.Number, Err.Description, vbCritical, "RemoveEntradaModulo", 0)
		CR_f77RemoveEntradaModulo = False
		Resume L1
		
	End Function
	
	''' <summary>
	''' Ensures a SIS_USUARIO_ESTACAO row exists for this user, workstation and module. It does
	''' nothing and returns False when option 9/5 is off or pNroModulo is 0.
	''' </summary>
	Public Function CR_f77SalvaEntradaModulo(ByVal pUserID As String, ByVal pNomeEstacao As String, ByVal pNroModulo As Short) As Boolean
		
		Dim wrr As ADODB.Recordset
		Dim vErro As Integer
		Dim wvSql As String
		Dim wbOpcao As Boolean
		Dim wvModeloComponente As String
		Dim wvEMLinearProporcional As Short
		
		On Error GoTo L2
		
		wbOpcao = oFAD.CR_fGetOpcaoModulo(9, 5, wvModeloComponente)
		If Trim(wvModeloComponente) <> "" Then
			If IsNumeric6(Trim(wvModeloComponente)) Then
				wvEMLinearProporcional = CShort(Val(wvModeloComponente))
			End If
		End If
		If wvEMLinearProporcional = 0 Then GoTo L1
		If pNroModulo = 0 Then GoTo L1
		
		wvSql = "SELECT * FROM SIS_USUARIO_ESTACAO "
		wvSql = wvSql & " WHERE Codigo=$[" & VB.UCase(pUserID)
		wvSql = wvSql & "] AND Estacao=$[" & pNomeEstacao
		wvSql = wvSql & "] AND Modulo=%" & CStr(pNroModulo)
		
		With oSQL
			If .CR_Traduz(wvSql, False) Then
				wrr = HSIS.BDConexao.Execute(.CR_SQLGerado, , 0)
			Else
				vErro = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbCrLf & .CR_SQLGerado, vbCritical, "SalvaEntradaModulo", 0)
				GoTo L1
			End If
		End With
		
		' If the row already exists, wvSql still holds the SELECT. The next block translates and
		' executes that SELECT again and the function returns True without inserting.
		If wrr.EOF Then
			' VALUES has no column list, so this relies on the table columns being user code,
			' workstation and module, in that order.
			wvSql = "INSERT INTO SIS_USUARIO_ESTACAO VALUES("
			wvSql = wvSql & "$[" & VB.UCase(pUserID)
			wvSql = wvSql & "],$[" & pNomeEstacao
			wvSql = wvSql & "],%" & CStr(pNroModulo) & ")"
		End If
		
		With oSQL
			If .CR_Traduz(wvSql, False) Then
				Call HSIS.BDConexao.Execute(.CR_SQLGerado)
			Else
				vErro = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbCrLf & .CR_SQLGerado, vbCritical, "SalvaEntradaModulo", 0)
				GoTo L1
			End If
		End With
		
		CR_f77SalvaEntradaModulo = True
		
L1: 
		'-- Finaliza Objetos
		If Not wrr Is Nothing Then Call wrr.Close()
		wrr = Nothing
		Exit Function
		
L2: 
		vErro = oErr.CR_ExibeErros(Err.Number, Err.Description, vbCritical, "SalvaEntradaModulo", 0)
		CR_f77SalvaEntradaModulo = False
		Resume L1
		
	End Function
	
	''' <summary>
	''' Sets the CAGED unemployment-insurance flag and registration date for one employee. A value
	''' IsDate6 rejects stores NULL as the date. The date is formatted for mvarTipoBanco by
	''' oLib.CR_FormatDataEdit.
	''' </summary>
	Public Function CR_f77SetComplementoCAGED(ByVal pCodPessoa As Integer, ByVal pSegDesemprego As Short, ByVal pDtRegistro As String) As Boolean
		
		Dim wvSql As String
		Dim vErro As Short
		
		On Error GoTo L1
		
		wvSql = "UPDATE PESSOA_FIS_FUNC"
		
		CR_f77SetComplementoCAGED = False
		
		wvSql = wvSql & " SET pffCAGEDSegDesemprego = " & CStr(pSegDesemprego)
		If IsDate6(pDtRegistro) Then
			wvSql = wvSql & ",pffCAGEDDtRegistro= " & oLib.CR_FormatDataEdit(pDtRegistro, mvarTipoBanco, "")
		Else
			wvSql = wvSql & ",pffCAGEDDtRegistro = NULL"
		End If
		wvSql = wvSql & " WHERE pffCodPessoa = " & CStr(pCodPessoa)
		
		HSIS.BDConexao.Execute(wvSql)
		
		CR_f77SetComplementoCAGED = True
		Exit Function
		
L0: 
		Exit Function
		
L1: 
		vErro = oErr.CR_ExibeErros(Err.Number, Err.Description, vbCritical, "Atualiza Complemento CAGED", 0)
		Resume L0
		
	End Function
	
	''' <summary>
	''' Looks for the company's employees whose mteUltSituacao is not '3' and whose
	''' pffCagedSegDesemprego is 2. Type 1 only returns 1 if any exist and 0 otherwise. Any other
	''' type lists them in a summary report and returns 0.
	''' </summary>
	Public Function CR_fVerifaCAGEDSegDes(ByVal pCodEmpresa As String, ByVal pTipoPesquisa As Short) As Short
		
		Dim wResumo As CRResMgr80.CRGerenciadorResumos
		Dim wvSql As String
		Dim wrr As ADODB.Recordset
		Dim vErro As Short
		
		On Error GoTo L2
		
		CR_fVerifaCAGEDSegDes = 0
		
		' The summary object and its header are created only for type 2, and the listing branch
		' below writes to wResumo.
		If pTipoPesquisa = 2 Then
			wResumo = New CRResMgr80.CRGerenciadorResumos
			With wResumo
				.CR_DirTemp = HSIS.DiretorioTemp
				.CR_Formato = CRResMgr80.crEnumRESNomeArquivo.crRESFIXO
				.CR_NomeArquivo = "CAGEDSegDes"
				.CR_NroEstacao = HSIS.NroEstacao
				.CR_Titulo = "Relação de colaboradores"
				.CR_GravaTexto(HSIS.CodEmpresa & " - " & HSIS.NomeEmpresa)
				.CR_GravaTexto("Falta gerar o CAGED para os seguintes colaboradores:")
				.CR_GravaTexto("Arquivo: CAGEDSegDes")
				.CR_GravaTexto("*---------------------------------------")
			End With
		End If
		
		If pTipoPesquisa = 1 Then
			wvSql = "SELECT mteCodPessoa"
			wvSql = wvSql & " FROM MATRICULA_EXTERNA, PESSOA_FIS_FUNC"
			wvSql = wvSql & " WHERE mteCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
			wvSql = wvSql & " AND mteCodPessoa = pffCodPessoa"
			wvSql = wvSql & " AND mteUltSituacao<>'3'"
			wvSql = wvSql & " AND pffCagedSegDesemprego=2"
			wrr = HSIS.BDConexao.Execute(wvSql, , 0)
			If wrr.EOF Then
				CR_fVerifaCAGEDSegDes = 0
			Else
				CR_fVerifaCAGEDSegDes = 1
			End If
		Else
			wvSql = "SELECT mteCodEmpresa, mteNroFilial, mteNroMatrExterno, mteNomeExtenso, pfuCodLotacao, pesTipoPessoa, pfuDtTerminoContrato, pfuDtTermProrrogContr"
			wvSql = wvSql & " FROM MATRICULA_EXTERNA,  PESSOA_FUNC, PESSOA_PESS, PESSOA_FIS_FUNC "
			wvSql = wvSql & " WHERE mteCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
			wvSql = wvSql & " AND mteCodPessoa = pfuCodPessoa"
			wvSql = wvSql & " AND mteCodPessoa = pesCodPessoa"
			wvSql = wvSql & " AND mteCodPessoa = pffCodPessoa"
			wvSql = wvSql & " AND mteUltSituacao<>'3'"
			wvSql = wvSql & " AND pffCagedSegDesemprego=2"
			wvSql = wvSql & " ORDER BY mteNroFilial, mteNomeExtenso ASC"
			wrr = HSIS.BDConexao.Execute(wvSql, , 0)
			' With nothing to list, the function goes straight to cleanup and the summary is never
			' displayed.
			If wrr.EOF Then GoTo L1
			Do While Not wrr.EOF
				' Each line is "Fil.: " plus the branch number under mask 0000, the external
				' registration under a ten-character @ mask, then person type, hyphen, name and
				' the lotação in parentheses.
				Call wResumo.CR_GravaTexto("Fil.: " & Format6(wrr.Fields("mteNroFilial").Value, "0000", 0, 0) & Space(1) & Format6(wrr.Fields("mteNroMatrExterno").Value, "@@@@@@@@@@", 0, 0) & " " & wrr.Fields("pesTipoPessoa").Value & "-" & wrr.Fields("mteNomeExtenso").Value & " (Lot.: " & wrr.Fields("pfuCodLotacao").Value & ")")
				wrr.MoveNext()
			Loop 
			Call wResumo.CR_ExibeResumo(True)
		End If
		
L1: 
		'-- Finaliza Objetos
		If Not wrr Is Nothing Then Call wrr.Close()
		wrr = Nothing
		Exit Function
		
L2: 
		' An error returns 0, the same value type 1 gives when nobody is pending.
		CR_fVerifaCAGEDSegDes = 0
		vErro = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica Contratos a Vencer")
		Resume L1
		
	End Function
	
	''' <summary>
	''' Stores the PCD stability date for one person, or NULL when IsDate6 rejects the text. It
	''' returns True only after the update runs.
	''' </summary>
	Public Function CR_f77SetEstabilidadePCD(ByVal pCodPessoa As Integer, ByVal pEstabilidadePCD As String) As Boolean
		
		Dim wvSql As String
		Dim vErro As Short
		
		On Error GoTo L1
		
		wvSql = "UPDATE PESSOA_FISICA"
		
		CR_f77SetEstabilidadePCD = False
		
		If IsDate6(pEstabilidadePCD) Then
			wvSql = wvSql & " SET pfiEstabilidadePCD = " & oLib.CR_FormatDataEdit(pEstabilidadePCD, mvarTipoBanco, "")
		Else
			wvSql = wvSql & " SET pfiEstabilidadePCD = NULL"
		End If
		wvSql = wvSql & " WHERE pfiCodPessoa = " & CStr(pCodPessoa)
		
		HSIS.BDConexao.Execute(wvSql)
		
		CR_f77SetEstabilidadePCD = True
		Exit Function
		
L0: 
		Exit Function
		
L1: 
		vErro = oErr.CR_ExibeErros(Err.Number, Err.Description, vbCritical, "Atualiza Estabilidade PCD", 0)
		Resume L0
		
	End Function
	
	'Busca se a pessoa informada possui vaga ocupada
	Public Function CR_f77VagaQuadroVagasBuscaVagaOcupante(ByVal pCodEmpresa As String, ByVal pCodPessoa As Integer, ByRef pNroVagaRet As Integer, Optional ByRef pNroRequisicao As Integer = 0) As Boolean
		
		' Returns True unless an error occurs; the result itself comes back through pNroVagaRet,
		' with 0 meaning no vacancy to report.
		Dim wvSql As String
		Dim wrr As ADODB.Recordset
		Dim vErro As Short
		
		On Error GoTo L1
		
		wvSql = "SELECT VO.NroVaga FROM CES_QL_VAGA_OCUPACAO VO, CES_QL_VAGA VA"
		' Set to True before the query is built, so finding no vacancy still returns True.
		CR_f77VagaQuadroVagasBuscaVagaOcupante = True
		wvSql = wvSql & " WHERE VO.CodEmpresa='" & Replace(pCodEmpresa, "'", "''") & "'"
		wvSql = wvSql & " AND VO.CodPessoa=" & CStr(pCodPessoa)
		wvSql = wvSql & " AND VO.CodEmpresa=VA.CodEmpresa"
		wvSql = wvSql & " AND VO.NroVaga=VA.NroVaga"
		wvSql = wvSql & " AND VA.Ocupada=1"
		
		' Only customer CST0085 narrows the search by requisition, and only when one is passed.
		' The same filter is repeated in the second query.
		Select Case HSIS.CustomID
			Case "CST0085"
				If pNroRequisicao <> 0 Then
					wvSql = wvSql & " AND VO.NroRequisicao=" & CStr(pNroRequisicao)
				End If
			Case Else
				
		End Select
		' Newest occupation first, so the vacancy read below is the person's latest one still
		' marked occupied.
		wvSql = wvSql & " ORDER BY VO.DataOcupacao DESC"
		
		wrr = HSIS.BDConexao.Execute(wvSql, , 0)
		
		If wrr.EOF Then
			pNroVagaRet = 0
		Else
			'pega a vaga em que o colaborador esta sendo transferido
			pNroVagaRet = wrr.Fields("NroVaga").Value
			'verifica se existe outra ocupacao para esta vaga
			wvSql = "SELECT CodPessoa FROM CES_QL_VAGA_OCUPACAO"
			' The second query looks at every occupation of that vacancy, not just this person's,
			' to see who occupied it last.
			wvSql = wvSql & " WHERE CodEmpresa='" & Replace(pCodEmpresa, "'", "''") & "'"
			wvSql = wvSql & " AND NroVaga=" & CStr(pNroVagaRet)
			Select Case HSIS.CustomID
				Case "CST0085"
					If pNroRequisicao <> 0 Then
						wvSql = wvSql & " AND NroRequisicao=" & CStr(pNroRequisicao)
					End If
				Case Else
					
			End Select
			wvSql = wvSql & " ORDER BY DataOcupacao DESC"
			' The first recordset is closed before the variable is reused, so cleanup only has to
			' close the second one.
			Call wrr.Close()
			wrr = Nothing
			wrr = HSIS.BDConexao.Execute(wvSql, , 0)
			' Example: person 10 occupied vacancy 5, then person 12 occupied it later. The newest
			' row has CodPessoa 12, which differs from 10, so pNroVagaRet becomes 0.
			If Not wrr.EOF Then
				'caso esteja ocupada por outra pessoa zera a vaga para nao dar mensagem de erro
				If wrr.Fields("CodPessoa").Value <> pCodPessoa Then
					pNroVagaRet = 0
				End If
			Else
				' If the vacancy has no occupation row under these filters, 0 is returned as well.
				pNroVagaRet = 0
			End If
		End If
L0: 
		'-- Finaliza Objetos
		If Not wrr Is Nothing Then Call wrr.Close()
		wrr = Nothing
		Exit Function
		
L1: 
		' Errors are passed to CR_TrataErros. The function then returns False, and pNroVagaRet
		' keeps whatever it held at that point.
		vErro = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "BuscaVagaOcupante")
		CR_f77VagaQuadroVagasBuscaVagaOcupante = False
		Resume L0
		
	End Function
End Class
