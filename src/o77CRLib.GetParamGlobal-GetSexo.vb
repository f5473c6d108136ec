Option Strict Off
Option Explicit On
Imports ADODB
Partial Friend Class o77CRLib
	
	''' <summary>
	''' Returns parGloConteudoParam for the row whose parGloNroSequencial equals pNroParam. It
	''' returns an empty string when no row matches or when any error occurs.
	''' </summary>
	Public Function CR_fGetParamGlobal(ByVal pNroParam As Short) As String
		On Error GoTo trata_erro
		
		Dim sSql As String
		Dim rs As ADODB.Recordset
		Dim sParam As String
		
		sSql = "SELECT * FROM PARAMETRO_GLOBAL WHERE parGloNroSequencial=" & pNroParam
		sParam = ""
		rs = CR77LibLogin.HSIS.BDConexao.Execute(sSql)
		
		If rs.EOF Then
			sParam = ""
		Else 
			' CStr raises on a null value, so a null parameter content also ends in the handler
			' and yields an empty string.
			sParam = CStr(rs.Fields("parGloConteudoParam").Value)
		End If
		
		CR_fGetParamGlobal = sParam
		

Saida: 
		' rs is still Nothing when Execute itself failed, so the close is guarded.
		If Not rs Is Nothing Then rs.Close()
		rs = Nothing
		Exit Function

trata_erro: 
		CR_fGetParamGlobal = ""
		Resume Saida
		
	End Function
	
	''' <summary>
	''' Same lookup as CR_fGetParamGlobal, against PARAMETRO_ESOCIAL_GLOBAL.
	''' </summary>
	Public Function CR_fGetParamGlobalESocial(ByVal pNroParam As Short) As String
		On Error GoTo trata_erro
		
		Dim sSql As String
		Dim rs As ADODB.Recordset
		Dim sParam As String
		
		sSql = "SELECT * FROM PARAMETRO_ESOCIAL_GLOBAL WHERE parGloNroSequencial=" & pNroParam
		sParam = ""
		rs = CR77LibLogin.HSIS.BDConexao.Execute(sSql)
		
		If rs.EOF Then
			sParam = ""
		Else 
			' Concatenating with an empty string turns a null into text, so null content returns
			' an empty string without reaching the handler. Trim also strips the surrounding
			' spaces that the global version keeps.
			sParam = Trim("" & rs.Fields("parGloConteudoParam").Value)
		End If
		
		CR_fGetParamGlobalESocial = sParam
		

Saida: 
		If Not rs Is Nothing Then rs.Close()
		rs = Nothing
		Exit Function

trata_erro: 
		CR_fGetParamGlobalESocial = ""
		Resume Saida
		
	End Function
	
	''' <summary>
	''' Hands out the next collaborator code. It reads the highest existing pesCodPessoa and the
	''' stored counter ctlUltColab, proposes the counter plus one, and writes that value back before
	''' returning it. Example: max 120 and counter 130 give 131, and 131 is stored.
	''' </summary>
	Public Function CR_fGetProxCodColab() As Integer
		On Error GoTo trata_erro
		
		Dim Sql As String
		Dim rs As ADODB.Recordset
		Dim iResult As Short
		Dim iMaior As Integer
		Dim iCodControle As Integer
		
		Sql = ""
		Sql = "SELECT Max(pesCodPessoa) as M "
		Sql = Sql & " FROM PESSOA_PESS"
		rs = CR77LibLogin.HSIS.BDConexao.Execute(Sql)
		If rs.EOF Then
			iMaior = 0
		Else 
			If IsDbNull(rs.Fields("M").Value) Then
				iMaior = 0
			Else 
				iMaior = rs.Fields("M").Value
			End If
		End If
		
		Sql = "SELECT * FROM CONTROLE_GLOBAL"
		rs.Close()
		rs = Nothing
		rs = CR77LibLogin.HSIS.BDConexao.Execute(Sql)
		' Reading a field at EOF raises in ADO, so an empty CONTROLE_GLOBAL ends in the handler
		' with -1.
		iCodControle = rs.Fields("ctlUltColab").Value + 1
		rs.Close()
		rs = Nothing
		
		' A code already in use means the counter is behind the data. Example: counter 130
		' proposes 131, but max 135 is at least 131, so a message is shown, -1 is returned and
		' nothing is written.
		If iMaior >= iCodControle Then
			VBLibrary.VB6Methods.MsgBox6("O controle de numeração de colaboradores está inconsistente!", MsgBoxStyle.Critical, "Interno: Controle Global")
			CR_fGetProxCodColab = - 1
			GoTo Saida
		End If
		
		' The UPDATE has no WHERE clause, so every row of CONTROLE_GLOBAL receives the new value.
		Sql = "UPDATE CONTROLE_GLOBAL "
		Sql = Sql & " SET ctlUltColab = " & iCodControle
		CR77LibLogin.HSIS.BDConexao.Execute(Sql, , - 1)
		
		CR_fGetProxCodColab = iCodControle
		
Saida: 
		' On the normal path rs was already closed and set to Nothing above, so this close runs
		' only when a later query was open.
		If Not (rs Is Nothing) Then rs.Close()
		rs = Nothing
		Exit Function
		
trata_erro: 
		CR_fGetProxCodColab = - 1
		iResult = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Interno: Controle Global", 0)
		Resume Saida
		
	End Function
	
	''' <summary>
	''' Returns the next eSocial registration for a company without storing it. The candidate is the
	''' highest pffESMatrESocial among people with an external registration in that company, plus
	''' one. When ESO_REG_PRELIMINAR has the matriculaESocial column, that table's maximum for the
	''' company is also considered, and the larger of the two wins.
	''' </summary>
	Public Function CR_fGetProxMatrESocial(ByVal pCodEmpresa As String) As Integer
		On Error GoTo trata_erro
		
		Dim Sql As String
		Dim rs As ADODB.Recordset
		Dim iResult As Short
		Dim iMaior As Integer
		Dim iCodControle As Integer
		Dim lRet As Integer
		
		Sql = ""
		Sql = "SELECT Max(pffESMatrESocial) as M "
		Sql = Sql & " FROM PESSOA_FIS_FUNC, MATRICULA_EXTERNA"
		Sql = Sql & " WHERE pffCodPessoa = mteCodPessoa"
		Sql = Sql & " AND mteCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
		rs = CR77LibLogin.HSIS.BDConexao.Execute(Sql)
		If rs.EOF Then
			iMaior = 0
		Else 
			If IsDbNull(rs.Fields("M").Value) Then
				iMaior = 0
			Else 
				iMaior = rs.Fields("M").Value
			End If
		End If
		iCodControle = iMaior + 1
		
		lRet = CR77Lib.oModObj.CR_fGetExisteTabela("ESO_REG_PRELIMINAR", "matriculaESocial")
		' A result of 0 skips the second query and returns the candidate from the first.
		If lRet = 0 Then
			CR_fGetProxMatrESocial = iCodControle
			GoTo Saida
		End If
		
		rs.Close()
		rs = Nothing
		Sql = "SELECT Max(matriculaESocial) as M "
		Sql = Sql & " FROM ESO_REG_PRELIMINAR"
		Sql = Sql & " WHERE CodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
		rs = CR77LibLogin.HSIS.BDConexao.Execute(Sql)
		If rs.EOF Then
			iMaior = 0
		Else 
			If IsDbNull(rs.Fields("M").Value) Then
				iMaior = 0
			Else 
				iMaior = rs.Fields("M").Value
			End If
		End If
		
		' Example: a first maximum of 40 gives a candidate of 41. A preliminary maximum of 30
		' returns 41, while a preliminary maximum of 55 fails this test and returns 56.
		If iCodControle > iMaior Then
			CR_fGetProxMatrESocial = iCodControle
			GoTo Saida
		End If
		
		iCodControle = iMaior + 1
		CR_fGetProxMatrESocial = iCodControle
		
Saida: 
		If Not (rs Is Nothing) Then rs.Close()
		rs = Nothing
		Exit Function
		
trata_erro: 
		CR_fGetProxMatrESocial = - 1
		iResult = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Próx.Matr.eSocial", 0)
		Resume Saida
		
	End Function
	
	''' <summary>
	''' Sets pDataRet to the first day, on or after pData, that has no calendar row for the group of
	''' the person's schedule in company pEmp. Rows with TipoOcorrencia 4 are excluded, so those
	''' days count as free. Returns False only when pData is not a date, in which case pDataRet
	''' keeps the caller's value, or on error.
	''' </summary>
	Public Function CR_fGetProxDiaUtil(ByVal pEmp As String, ByVal pData As String, ByVal pCodPessoa As Integer, ByRef pDataRet As String) As Boolean
		On Error GoTo trata_erro
		
		Dim Sql As String
		Dim rsHoras As ADODB.Recordset
		Dim iErros As Short
		Dim ix As Short
		Dim bBrea As Boolean
		
		CR_fGetProxDiaUtil = False
		
		ix = 0
		bBrea = False
		
		If Not VBLibrary.VB6Methods.IsDate6(pData) Then
			Exit Function
		End If
		
		' pDataRet keeps the starting date, so a day without calendar rows comes back unchanged.
		' pData itself is advanced inside the loop.
		pDataRet = pData
		
		Sql = "SELECT C.TipoOcorrencia, C.Dia "
		Sql = Sql & " FROM PESSOA_FIS_FUNC,RGL_HORARIO_CALENDARIO C,RGL_HORARIO H"
		Sql = Sql & " WHERE pffCodPessoa=" & pCodPessoa
		Sql = Sql & " AND pffCodHorario=H.CodHorario"
		Sql = Sql & " AND H.CodGrupo=C.CodGrupo"
		Sql = Sql & " AND C.CodEmpresa='" & Replace(pEmp, "'", "''") & "'"
		Sql = Sql & " AND C.CodEmpresa=H.CodEmpresa"
		' The date literal's format comes from CR_FormatData and depends on mvarTipoBanco.
		Sql = Sql & " AND C.Dia >= " & CR77Lib.oLib.CR_FormatData(pData, mvarTipoBanco)
		Sql = Sql & " AND C.TipoOcorrencia <> 4"
		Sql = Sql & " ORDER BY Dia ASC"
		
		rsHoras = CR77LibLogin.HSIS.BDConexao.Execute(Sql)
		If Not rsHoras.EOF Then
			' The walk is needed only when the earliest row falls on pData itself. If the first
			' row is later, pData is already free.
			If VBLibrary.VB6VariantMethods.DateDiff6("d", rsHoras.Fields("Dia").Value, CDate(pData), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) = 0 Then
				' Rows come in ascending Dia order, and each row matching the current candidate
				' pushes it one day on. The first gap ends the walk. For example, pData 10/03 with
				' rows 10/03, 11/03 and 13/03 gives ix = 2 and returns 12/03. A second row for the
				' same day is skipped, because pData has already moved past it.
				While Not rsHoras.EOF
					If VBLibrary.VB6VariantMethods.DateDiff6("d", rsHoras.Fields("Dia").Value, CDate(pData), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) = 0 Then
						ix = ix + 1
						pData = CStr(VBLibrary.VB6VariantMethods.DateAdd6("d", 1, CDate(pData)))
					ElseIf VBLibrary.VB6VariantMethods.DateDiff6("d", rsHoras.Fields("Dia").Value, CDate(pData), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) < 0 Then
						Exit While
					End If
					rsHoras.MoveNext()
				End While
				' ix counts the days stepped over, so adding it to the starting date lands on the
				' day where the walk stopped.
				If Not ix = 0 Then
					pDataRet = CStr(VBLibrary.VB6VariantMethods.DateAdd6("d", ix, CDate(pDataRet)))
				End If
			End If
		End If
		
		CR_fGetProxDiaUtil = True
		
Saida: 
		If Not (rsHoras Is Nothing) Then
			rsHoras.Close()
		End If
		rsHoras = Nothing
		Exit Function
trata_erro: 
		iErros = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Próximo Dia Útil")
		CR_fGetProxDiaUtil = False
		Resume Saida
		
	End Function
	
	''' <summary>
	''' Returns the highest mteNroMatrExterno plus one within a scope chosen by global flags. The
	''' scope is the company when P_InsControleMatricula is 1, and branch pFilial unless
	''' P_InsNumMatr is 1 (then branch 0). It adds the grouping when P_InsMatriculaPorAgrupamento is
	''' 1 and always filters on the candidate flag pCand. Nothing is reserved, and no matching rows
	''' gives 1.
	''' </summary>
	Public Function CR_fGetProxMatricula(ByVal pCodEmp As String, ByVal pFilial As Short, ByVal pCodAgrup As String, ByVal pCand As Short) As Integer
		On Error GoTo trata_erro
		
		Dim Sql As String
		Dim rs As ADODB.Recordset
		Dim iResult As Short
		
		Sql = ""
		
		CR_fGetProxMatricula = - 1
		
		' Under this custom ID the grouping filter uses the person type's tppCodEspAgrupMatr,
		' reached through PESSOA_PESS and TIPO_PESSOA, instead of the registration's own
		' mteCodAgrupMatr.
		If mvarCustomID = "CST0007" Then
			
			Sql = "SELECT Max(mteNroMatrExterno) as M FROM MATRICULA_EXTERNA, PESSOA_PESS, TIPO_PESSOA"
			
			If CR77Lib.P_InsControleMatricula = 1 Then
				' The trailing AND, or the bare WHERE, is safe because a condition always follows:
				' the join in this branch and the branch filter in the other.
				Sql = Sql & " WHERE mteCodEmpresa='" & Replace(pCodEmp, "'", "''") & "' AND"
			Else 
				Sql = Sql & " WHERE"
			End If
			
			Sql = Sql & " mteCodPessoa = pesCodPessoa"
			Sql = Sql & " AND pesTipoPessoa = tppCodTipoPessoa"
			
			If CR77Lib.P_InsNumMatr <> 1 Then
				Sql = Sql & " AND mteNroFilialChave=" & pFilial
			Else 
				Sql = Sql & " AND mteNroFilialChave=0"
			End If
			
			If CR77Lib.P_InsMatriculaPorAgrupamento = 1 Then
				Sql = Sql & " AND tppCodEspAgrupMatr='" & Replace(pCodAgrup, "'", "''") & "'"
			End If
			
			Sql = Sql & " AND mteCandidato=" & pCand
			
		Else 
			
			Sql = "SELECT Max(mteNroMatrExterno) as M FROM MATRICULA_EXTERNA"
			
			If CR77Lib.P_InsControleMatricula = 1 Then
				Sql = Sql & " WHERE mteCodEmpresa='" & Replace(pCodEmp, "'", "''") & "' AND"
			Else 
				Sql = Sql & " WHERE"
			End If
			
			If CR77Lib.P_InsNumMatr <> 1 Then
				Sql = Sql & " mteNroFilialChave=" & pFilial
			Else 
				Sql = Sql & " mteNroFilialChave=0"
			End If
			
			If CR77Lib.P_InsMatriculaPorAgrupamento = 1 Then
				Sql = Sql & " AND mteCodAgrupMatr='" & Replace(pCodAgrup, "'", "''") & "'"
			End If
			
			Sql = Sql & " AND mteCandidato=" & pCand
			
		End If
		
		rs = CR77LibLogin.HSIS.BDConexao.Execute(Sql)
		If rs.EOF Then
			CR_fGetProxMatricula = 1
		Else 
			If IsDbNull(rs.Fields("M").Value) Then
				CR_fGetProxMatricula = 1
			Else 
				' Example: a highest number of 57 in scope returns 58.
				CR_fGetProxMatricula = rs.Fields("M").Value + 1
			End If
		End If
		
		
Saida: 
		If Not (rs Is Nothing) Then rs.Close()
		rs = Nothing
		Exit Function
		
trata_erro: 
		CR_fGetProxMatricula = - 1
		iResult = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Próxima Matrícula")
		Resume Saida
		
	End Function
	
	''' <summary>
	''' Returns the equipment's eqiNroCA in pNroCA. pNroCA is cleared first, so an unknown equipment
	''' yields an empty string with True. A null eqiNroCA raises in Trim, and the function then
	''' returns False through the handler.
	''' </summary>
	Public Function CR_fGetRegEquip(ByVal pCodEmpEquip As String, ByVal pCodEquip As String, ByRef pNroCA As String) As Boolean
		On Error GoTo trata_erro
		
		Dim rs As ADODB.Recordset
		Dim Sql As String
		Dim iResult As Short
		
		Sql = ""
		
		CR_fGetRegEquip = False
		pNroCA = ""
		
		Sql = "SELECT * FROM EQUIPAMENTO "
		Sql = Sql & " WHERE eqiCodEmpresa = '" & Replace(pCodEmpEquip, "'", "''") & "'"
		Sql = Sql & " AND eqiCodEquipamento = '" & Replace(pCodEquip, "'", "''") & "'"
		
		rs = CR77LibLogin.HSIS.BDConexao.Execute(Sql)
		
		If Not rs.EOF Then
			pNroCA = Trim(rs.Fields("eqiNroCA").Value)
		End If
		
		CR_fGetRegEquip = True
		
Saida: 
		If Not (rs Is Nothing) Then
			rs.Close()
		End If
		rs = Nothing
		Exit Function
		
trata_erro: 
		iResult = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Busca Registro Equipamento")
		CR_fGetRegEquip = False
		Resume Saida
		
	End Function
	
	''' <summary>
	''' Fills the manufacturer's CRF and CRI numbers and validity dates. All four outputs are
	''' cleared first, so an unknown manufacturer returns True with empty strings. A null validity
	''' becomes the text "__/__/____". A non-null date is converted to a string in the current
	''' culture's date format.
	''' </summary>
	Public Function CR_fGetRegFabrEquip(ByVal pCodEmpEquip As String, ByVal pCodFabr As String, ByRef pNroCRF As String, ByRef pValCRF As String, ByRef pNroCRI As String, ByRef pValCRI As String) As Boolean
		On Error GoTo trata_erro
		
		Dim rs As ADODB.Recordset
		Dim Sql As String
		Dim iResult As Short
		
		Sql = ""
		
		CR_fGetRegFabrEquip = False
		pNroCRF = ""
		pValCRF = ""
		pNroCRI = ""
		pValCRI = ""
		
		Sql = "SELECT * FROM SAU_FABR_EQUIP "
		Sql = Sql & " WHERE feqCodEmpresa = '" & Replace(pCodEmpEquip, "'", "''") & "'"
		Sql = Sql & " AND feqCodFabricante = '" & Replace(pCodFabr, "'", "''") & "'"
		
		rs = CR77LibLogin.HSIS.BDConexao.Execute(Sql)
		
		If Not rs.EOF Then
			pNroCRF = Trim(rs.Fields("feqNroCRF").Value)
			If IsDBNull(rs.Fields("feqValidadeCRF").Value) Then
				pValCRF = "__/__/____"
			Else 
				pValCRF = rs.Fields("feqValidadeCRF").Value
			End If
			pNroCRI = Trim(rs.Fields("feqNroCRI").Value)
			If IsDBNull(rs.Fields("feqValidadeCRI").Value) Then
				pValCRI = "__/__/____"
			Else 
				pValCRI = rs.Fields("feqValidadeCRI").Value
			End If
		End If
		
		CR_fGetRegFabrEquip = True
		
Saida: 
		If Not (rs Is Nothing) Then
			rs.Close()
		End If
		rs = Nothing
		Exit Function
		
trata_erro: 
		iResult = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Busca Registros Fabricante")
		CR_fGetRegFabrEquip = False
		Resume Saida
		
	End Function
	
	''' <summary>
	''' Returns the provider's prsRegistroANS, or an empty string when the provider is missing. A
	''' null value fails the conversion to String and also returns an empty string through the
	''' handler.
	''' </summary>
	Public Function CR_fGetRegistroANSFornecedor(ByVal pEmp As String, ByVal pCodFornec As String) As String
		On Error GoTo trata_erro
		
		Dim Sql As String
		Dim rs As ADODB.Recordset
		
		Sql = ""
		
		Sql = "SELECT prsRegistroANS FROM PRESTADOR_BENEFICIO "
		Sql = Sql & " WHERE prsCodEmpresa='" & Replace(pEmp, "'", "''") & "'"
		Sql = Sql & " AND prsCodPrestador='" & Replace(pCodFornec, "'", "''") & "'"
		
		rs = CR77LibLogin.HSIS.BDConexao.Execute(Sql)
		If rs.EOF Then
			CR_fGetRegistroANSFornecedor = ""
		Else 
			CR_fGetRegistroANSFornecedor = rs.Fields("prsRegistroANS").Value
		End If
		
Saida: 
		If Not (rs Is Nothing) Then rs.Close()
		rs = Nothing
		Exit Function
		
trata_erro: 
		CR_fGetRegistroANSFornecedor = ""
		Resume Saida
		
	End Function
	
	''' <summary>
	''' Returns the provider's registration through the ByRef outputs, which are reset first so they
	''' are defined on every path. prsTipoEmpresa 1 gives type 1 with prsCGCCompleto; any other
	''' value gives type 2 with prsCPFNumeroDigito. A missing provider returns False.
	''' </summary>
	Public Function CR_f77GetCnpjCpfFornecedor(ByVal pEmp As String, ByVal pCodFornec As String, ByRef pTpInscr As Short, ByRef pNrInscr As String) As Boolean
		On Error GoTo trata_erro
		
		Dim Sql As String
		Dim rs As ADODB.Recordset
		
		Sql = ""
		pTpInscr = 0
		pNrInscr = ""
		
		Sql = "SELECT * FROM PRESTADOR_BENEFICIO "
		Sql = Sql & " WHERE prsCodEmpresa='" & Replace(pEmp, "'", "''") & "'"
		Sql = Sql & " AND prsCodPrestador='" & Replace(pCodFornec, "'", "''") & "'"
		
		rs = CR77LibLogin.HSIS.BDConexao.Execute(Sql)
		If rs.EOF Then
			CR_f77GetCnpjCpfFornecedor = False
		Else 
			If rs.Fields("prsTipoEmpresa").Value = 1 Then
				pTpInscr = 1
				pNrInscr = "" & rs.Fields("prsCGCCompleto").Value
			Else 
				pTpInscr = 2
				' Concatenating with an empty string turns a null number into an empty string
				' rather than an error.
				pNrInscr = "" & rs.Fields("prsCPFNumeroDigito").Value
			End If
			CR_f77GetCnpjCpfFornecedor = True
		End If
		
Saida: 
		If Not (rs Is Nothing) Then rs.Close()
		rs = Nothing
		Exit Function
		
trata_erro: 
		CR_f77GetCnpjCpfFornecedor = False
		Resume Saida
		
	End Function
	
	''' <summary>
	''' Returns the rubric's rubDenominacao, or an empty string when it is not found or on error.
	''' </summary>
	Public Function CR_fGetRubNome(ByVal pEmp As String, ByVal pCodRub As Short) As String
		On Error GoTo trata_erro
		
		Dim Sql As String
		Dim rs As ADODB.Recordset
		
		Sql = ""
		
		Sql = "SELECT rubDenominacao FROM RUBRICA "
		Sql = Sql & " WHERE rubCodEmpresa='" & Replace(pEmp, "'", "''") & "'"
		Sql = Sql & " AND rubCodigoRubrica=" & pCodRub
		
		rs = CR77LibLogin.HSIS.BDConexao.Execute(Sql)
		If rs.EOF Then
			CR_fGetRubNome = ""
		Else 
			CR_fGetRubNome = rs.Fields("rubDenominacao").Value
		End If
		
Saida: 
		If Not (rs Is Nothing) Then rs.Close()
		rs = Nothing
		Exit Function
trata_erro: 
		CR_fGetRubNome = ""
		Resume Saida
		
	End Function
	
	''' <summary>
	''' pModo 0 returns rubTipo, 1 returns rubComposicao, and 2 returns both concatenated; for
	''' example "X" and "Y" give "XY". Any other pModo leaves the result at Nothing. A missing
	''' rubric returns an empty string.
	''' </summary>
	Public Function CR_fGetRubTipoNat(ByVal pEmp As String, ByVal pCodRub As Long, ByVal pModo As Short) As String
		On Error GoTo trata_erro
		
		Dim Sql As String
		Dim rs As ADODB.Recordset
		
		Sql = ""
		
		Sql = "SELECT rubTipo, rubComposicao FROM RUBRICA "
		Sql = Sql & " WHERE rubCodEmpresa ='" & Replace(pEmp, "'", "''") & "'"
		Sql = Sql & " AND rubCodigoRubrica = " & pCodRub
		
		rs = CR77LibLogin.HSIS.BDConexao.Execute(Sql)
		If rs.EOF Then
			CR_fGetRubTipoNat = ""
		Else 
			Select Case pModo
				Case 0
					CR_fGetRubTipoNat = rs.Fields("rubTipo").Value
				Case 1
					CR_fGetRubTipoNat = rs.Fields("rubComposicao").Value
				Case 2
					CR_fGetRubTipoNat = rs.Fields("rubTipo").Value & rs.Fields("rubComposicao").Value
			End Select
		End If
		
Saida: 
		If Not (rs Is Nothing) Then rs.Close()
		rs = Nothing
		Sql = ""
		Exit Function
		
trata_erro: 
		CR_fGetRubTipoNat = ""
		Resume Saida
		
	End Function
	
	''' <summary>
	''' Returns the first rubric code whose rubVinculacao matches pVinc. When none matches, message
	''' 251 is shown and -1 is returned. An error returns -1 without a message.
	''' </summary>
	Public Function CR_fGetRubVincGeral(ByVal pEmp As String, ByVal pVinc As String) As Short
		
		On Error GoTo trata_erro
		
		Dim Sql As String
		Dim rs As ADODB.Recordset
		Dim iRetorno As Short
		
		Sql = ""
		
		Sql = "SELECT rubCodigoRubrica FROM RUBRICA WHERE "
		Sql = Sql & " rubCodEmpresa ='" & Replace(pEmp, "'", "''") & "'"
		Sql = Sql & " AND rubVinculacao ='" & Replace(pVinc, "'", "''") & "'"
		
		rs = CR77LibLogin.HSIS.BDConexao.Execute(Sql)
		If rs.EOF Then
			GoTo nao_encontrado
		Else 
			CR_fGetRubVincGeral = rs.Fields("rubCodigoRubrica").Value
		End If
		

Saida: 
		If Not (rs Is Nothing) Then rs.Close()
		rs = Nothing
		Sql = ""
		Exit Function

nao_encontrado: 
		iRetorno = CR77Lib.oErr.CR_Msg(251, 16, "Vínculo: " & pVinc)
		CR_fGetRubVincGeral = - 1
		GoTo Saida

trata_erro: 
		CR_fGetRubVincGeral = - 1
		Resume Saida
	End Function
	
	''' <summary>
	''' Looks up a rubric code by vinculation, case-insensitively, for the company held in
	''' mvarCodEmpresa. EMPRESA_DESCRITOR maps that company to the companies owning rubrics and
	''' payroll types. With pCdFol, the result is limited to rubrics linked to that payroll type.
	''' The $[...] markers are resolved by CR_Traduz, and the translated text CR_SQLGerado is what
	''' runs.
	''' </summary>
	Public Function CR_fGetRubVinculo(ByVal pVinc As String, Optional ByVal pCdFol As String = "") As Short
		
		On Error GoTo trata_erro
		
		Dim Sql As String
		Dim rs As ADODB.Recordset
		Dim iResult As Short
		
		Sql = "SELECT rubCodigoRubrica "
		
		CR_fGetRubVinculo = - 1
		
		If Trim(pCdFol) <> "" Then
			Sql = Sql & " FROM RUBRICA, TIPOFOLHA_RUBRICA, EMPRESA_DESCRITOR "
			Sql = Sql & " WHERE rubCodigoRubrica=ttrCodigoRubrica"
			Sql = Sql & " AND rubCodEmpresa = dcrCodEmpRubrica"
			Sql = Sql & " AND ttrCodEmpresa= dcrCodEmpTpFolha"
			Sql = Sql & " AND dcrCodEmpresa=$[" & mvarCodEmpresa & "]"
			Sql = Sql & " AND ttrTipoFolha=$[" & pCdFol & "]"
		Else 
			Sql = Sql & " FROM RUBRICA,EMPRESA_DESCRITOR"
			Sql = Sql & " WHERE rubCodEmpresa = dcrCodEmpRubrica"
			Sql = Sql & " AND dcrCodEmpresa=$[" & mvarCodEmpresa & "]"
		End If
		
		Sql = Sql & " AND UPPER(rubVinculacao) =$[" & UCase(pVinc) & "]"
		
		' A translation failure shows error 1019 and returns the -1 set earlier, without querying.
		If Not CR77Lib.oSQL.CR_Traduz(Sql, False) Then
			iResult = CR77Lib.oErr.CR_ExibeErros(1019, CR77Lib.oSQL.CR_MsgErro, 16, "Tradução Sql", 0)
			GoTo Saida
		End If
		
		rs = CR77LibLogin.HSIS.BDConexao.Execute(CR77Lib.oSQL.CR_SQLGerado)
		If Not rs.EOF Then
			CR_fGetRubVinculo = rs.Fields("rubCodigoRubrica").Value
		End If
		
Saida: 
		If Not (rs Is Nothing) Then
			rs.Close()
		End If
		rs = Nothing
		Exit Function
		
trata_erro: 
		iResult = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Vínculo da Rubrica", 0)
		CR_fGetRubVinculo = - 1
		Resume Saida
		
	End Function
	
	''' <summary>
	''' Returns pfiSexo for the person, or -1 when no row exists or on error. A null pfiSexo fails
	''' the conversion to Short and so also returns -1.
	''' </summary>
	Public Function CR_fGetSexo(ByVal pCodPessoa As Long) As Short
		On Error GoTo trata_erro
		
		Dim Sql As String
		Dim rsDado As ADODB.Recordset
		
		Sql = ""
		
		Sql = "SELECT pfiSexo FROM PESSOA_FISICA WHERE pfiCodPessoa = " & pCodPessoa
		rsDado = CR77LibLogin.HSIS.BDConexao.Execute(Sql)
		If rsDado.EOF Then
			CR_fGetSexo = - 1
		Else 
			CR_fGetSexo = rsDado.Fields("pfiSexo").Value
		End If

Saida: 
		If Not rsDado Is Nothing Then rsDado.Close()
		rsDado = Nothing
		Sql = ""
		Exit Function
		
trata_erro: 
		CR_fGetSexo = - 1
		Resume Saida
		
	End Function
End Class
