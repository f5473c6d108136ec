' These functions each read one or more columns from a single database table through the shared
' connection CR77LibLogin.HSIS.BDConexao and hand the values back as a return value or through
' ByRef arguments. Each one builds a SQL string, runs it, and reads only the first row when the
' recordset is not at EOF. Text arguments are placed inside quoted literals with apostrophes
' doubled, while numeric arguments and table names are concatenated as they are. Most functions
' set a default result first, and on error jump to Trata_Erro, which resumes at Sai so the
' recordset is still closed. Two of them use On Error Resume Next instead and give the caller no
' error signal.
Imports CR77Util20.CR77Util
Imports VB = Microsoft.VisualBasic
Imports CR77Tipos.oCR77Tipos

Partial Friend Class o77CRLib

	'----------------------------------------------------------------------------------------------
	Function CR_fGetCodLegalTransf(ByVal pCod As String, ByRef pCodFGTS As String, ByRef pCodRAIS As String, ByRef pCodCAGED As String, ByRef pCodESocial As String) As Boolean
		Dim vSql As String
		Dim vRs As ADODB.Recordset
		
		On Error GoTo Trata_Erro
		
		' True means the query ran, not that a row was found. A code with no matching row still
		' returns True, with all four outputs left empty.
		CR_fGetCodLegalTransf = False
		
		' The outputs are cleared before the query so that a missing row or a NULL column leaves
		' "". An error partway through the reads can still return False with the earlier outputs
		' filled.
		pCodFGTS = ""
		pCodRAIS = ""
		pCodCAGED = ""
		pCodESocial = ""
		
		vSql = "SELECT * FROM TIPO_MOVIMENTACAO "
		' Doubling apostrophes keeps the value inside the literal. A code written O'X becomes
		' 'O''X' in the SQL.
		vSql = vSql & " WHERE tpmCodTipMovim ='" & Replace(pCod, "'", "''") & "'"
		
		vRs = CR77LibLogin.HSIS.BDConexao.Execute(vSql)
		If Not vRs.EOF Then
			' Each column is checked for DBNull on its own. Assigning a NULL field straight to a
			' String would raise an error and send the whole call to Trata_Erro.
			If Not IsDbNull(vRs("tpmCodFGTS").Value) Then pCodFGTS = vRs("tpmCodFGTS").Value
			If Not IsDbNull(vRs("tpmCodRAIS").Value) Then pCodRAIS = vRs("tpmCodRAIS").Value
			If Not IsDbNull(vRs("tpmCodCAGED").Value) Then pCodCAGED = vRs("tpmCodCAGED").Value
			If Not IsDbNull(vRs("tpmCodESocial").Value) Then pCodESocial = vRs("tpmCodESocial").Value
		End If
		CR_fGetCodLegalTransf = True
		
Sai: 
		' vRs is still Nothing when Execute itself failed, so this check keeps the cleanup from
		' calling Close on nothing.
		If Not vRs Is Nothing Then
			vRs.Close()
		End If
		vRs = Nothing
		
		Exit Function
		
Trata_Erro: 
		CR_fGetCodLegalTransf = False
		' Resume Sai clears the error state and continues at the cleanup, so the recordset is
		' closed on the failure path too.
		Resume Sai
	End Function
	
	'----------------------------------------------------------------------------------------------
	Function CR_fGetCodLotPessoa(ByVal pCodPessoa As Integer) As String
		Dim vSql As String
		Dim vRs As ADODB.Recordset
		
		On Error GoTo Trata_Erro
		
		CR_fGetCodLotPessoa = ""
		
		vSql = "SELECT pfuCodLotacao FROM PESSOA_FUNC "
		' pCodPessoa is an Integer and goes into the SQL unquoted. If several PESSOA_FUNC rows
		' match, there is no ORDER BY, so the row read is whichever the database returns first.
		vSql = vSql & " WHERE pfuCodPessoa = " & pCodPessoa
		vRs = CR77LibLogin.HSIS.BDConexao.Execute(vSql)
		If Not vRs.EOF Then
			' A NULL pfuCodLotacao cannot be converted to String, so it raises an error, and the
			' handler turns that into "".
			CR_fGetCodLotPessoa = vRs("pfuCodLotacao").Value
		End If
		
Sai: 
		If Not vRs Is Nothing Then
			vRs.Close()
		End If
		vRs = Nothing
		
		Exit Function
		
Trata_Erro: 
		CR_fGetCodLotPessoa = ""
		Resume Sai
	End Function
	'----------------------------------------------------------------------------------------------
	Function CR_fGetCodOcorrGFIP(ByVal pCodPessoa As Long, ByVal pDataI As String, ByVal pDataF As String, ByRef pCodOcorrGfip As String, Optional ByVal pCampo As Short = 0) As Boolean
		Dim vSql As String
		Dim vRs As ADODB.Recordset
		Dim vErro As Short
		
		On Error GoTo Trata_Erro
		
		CR_fGetCodOcorrGFIP = False
		
		pCodOcorrGfip = ""
		
		vSql = "SELECT * FROM HIST_COD_GFIP "
		' Only the person and the end date filter the rows, so the history entry chosen depends on
		' pDataF alone.
		vSql = vSql & " WHERE hcgCodPessoa = " & pCodPessoa
		' The output of CR_FormatData is appended without quotes, so that call must produce the
		' complete date term for the database type given by BDClasse.
		vSql = vSql & " AND hcgDataCodigo <= " & CR77Lib.oLib.CR_FormatData(pDataF, CR77LibLogin.HSIS.BDClasse)
		' Descending order puts the most recent entry dated on or before pDataF first. With
		' entries dated in January and March and pDataF in February, the January entry is read.
		vSql = vSql & " ORDER BY hcgDataCodigo DESC"
		vRs = CR77LibLogin.HSIS.BDConexao.Execute(vSql)
		If Not vRs.EOF Then
			' pCampo 0 returns the occurrence code and 1 returns the worker category. Any other
			' value leaves pCodOcorrGfip empty but still returns True.
			If pCampo = 0 Then
				If Not IsDbNull(vRs("hcgOcorrencia").Value) Then
					pCodOcorrGfip = Trim(vRs("hcgOcorrencia").Value)
				End If
			Else
				If pCampo = 1 Then
					If Not IsDbNull(vRs("hcgCategTrab").Value) Then
						pCodOcorrGfip = Trim(vRs("hcgCategTrab").Value)
					End If
				End If
			End If
		End If
		CR_fGetCodOcorrGFIP = True
		
Sai: 
		If Not vRs Is Nothing Then
			vRs.Close()
		End If
		vRs = Nothing
		
		Exit Function
		
Trata_Erro: 
		' The error is passed to CR_TrataErros with a context label before False is returned.
		vErro = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, , "Busca Ocorrência GFIP")
		CR_fGetCodOcorrGFIP = False
		Resume Sai
	End Function
	'---------------------------------------------------------------------------------------------
	Function CR_fGetCodPteCarac(ByVal pAssunto As String, ByVal pCodAssunto As String, Optional ByVal pEsoCodNovo As Short = 0) As String
		Dim vSql As String
		Dim vRs As ADODB.Recordset
		
		On Error GoTo Trata_Erro
		
		CR_fGetCodPteCarac = ""
		' pAssunto is a table name and is concatenated unquoted. The table must have
		' cadCodDetAssunto and whichever code column is read below.
		vSql = "SELECT * FROM " & pAssunto
		vSql = vSql & " WHERE cadCodDetAssunto='" & Replace(pCodAssunto, "'", "''") & "'"
		vRs = CR77LibLogin.HSIS.BDConexao.Execute(vSql)
		If Not vRs.EOF Then
			' Only pEsoCodNovo = 1 selects the eSocial education-level column. Every other value,
			' including the default 0, selects the RAIS code.
			If pEsoCodNovo = 1 Then
				' IIf evaluates both branches, so the column is read twice. A NULL value is
				' replaced by "" before it is converted to String.
				CR_fGetCodPteCarac = IIf(IsDbNull(vRs("cadGrauInstESocial").Value), "", vRs("cadGrauInstESocial").Value)
			Else
				CR_fGetCodPteCarac = IIf(IsDbNull(vRs("cadCodRAIS").Value), "", vRs("cadCodRAIS").Value)
			End If
		End If
		
Sai: 
		If Not vRs Is Nothing Then
			vRs.Close()
		End If
		vRs = Nothing
		
		Exit Function
		
Trata_Erro: 
		CR_fGetCodPteCarac = ""
		Resume Sai
	End Function
	'-------------------------------------------------------------------------------------------------
	Function CR_fGetConceito(ByVal pCodConc As String) As String
		Dim vSql As String
		Dim vRs As ADODB.Recordset
		Dim vCadastro As String
		
		On Error GoTo Trata_Erro
		
		vSql = ""
		vCadastro = ""
		vSql = "SELECT * FROM TRN_CONCEITO"
		vSql = vSql & " WHERE conCodConceito='" & Replace(pCodConc, "'", "''") & "'"
		' Only concepts with category 0 are searched, so a code that exists only under another
		' category returns "".
		vSql = vSql & " AND conCategoria=0"
		vRs = CR77LibLogin.HSIS.BDConexao.Execute(vSql)
		If vRs.EOF Then
			CR_fGetConceito = ""
		Else
			' A NULL conDenominacao fails the String conversion and comes back as "" through the
			' handler.
			CR_fGetConceito = vRs("conDenominacao").Value
		End If
		
Sai: 
		If Not vRs Is Nothing Then
			vRs.Close()
		End If
		vRs = Nothing
		
		Exit Function
		
Trata_Erro: 
		CR_fGetConceito = ""
		Resume Sai
	End Function
	'----------------------------------------------------------------------------------------------
	Function CR_fGetContaMDO(ByVal pEmpCtbl As String, ByVal pCodPlano As String, ByVal pContaMestra As String, ByVal pCodMDO As String) As String
		Dim vSql As String
		Dim vRs As ADODB.Recordset
		
		On Error GoTo Trata_Erro
		
		vSql = "SELECT * FROM CONTA_CONTABIL"
		vSql = vSql & " WHERE ccoCodEmpresa ='" & Replace(pEmpCtbl, "'", "''") & "'"
		vSql = vSql & " AND ccoCodPlanoContas ='" & Replace(pCodPlano, "'", "''") & "'"
		vSql = vSql & " AND ccoCodContaEstrutMestra ='" & Replace(pContaMestra, "'", "''") & "'"
		' All four keys must match: company, chart of accounts, master account and labour
		' characteristic.
		vSql = vSql & " AND ccoCaracFuncCodMaoObra ='" & Replace(pCodMDO, "'", "''") & "'"
		vRs = CR77LibLogin.HSIS.BDConexao.Execute(vSql)
		If vRs.EOF Then
			CR_fGetContaMDO = ""
		Else
			' Prefixing "" makes a NULL exported code come back as an empty string instead of
			' raising an error.
			CR_fGetContaMDO = "" & vRs("ccoCodContabilExportado").Value
		End If
		
Sai: 
		If Not vRs Is Nothing Then
			vRs.Close()
		End If
		vRs = Nothing
		
		Exit Function
		
Trata_Erro: 
		CR_fGetContaMDO = ""
		Resume Sai
	End Function
	'-----------------------------------------------------------------------------------------------------------
	Function CR_fGetCResultado(ByVal pEmp As String, ByVal pCodCCusto As String) As String
		Dim vSql As String
		Dim vRs As ADODB.Recordset
		
		On Error GoTo Trata_Erro
		
		vSql = "SELECT * FROM VINC_CENTRO_RESULTADO "
		vSql = vSql & " WHERE vccCodEmpresa = '" & Replace(pEmp, "'", "''") & "' "
		vSql = vSql & " AND vccCodCentroCusto = '" & Replace(pCodCCusto, "'", "''") & "'"
		vRs = CR77LibLogin.HSIS.BDConexao.Execute(vSql)
		If vRs.EOF Then
			CR_fGetCResultado = ""
		Else
			' Trim removes the padding that fixed-width columns carry. A NULL value fails the
			' conversion and is returned as "" by the handler.
			CR_fGetCResultado = Trim(vRs("vccCodCentroResultado").Value)
		End If
		
Sai: 
		If Not vRs Is Nothing Then
			vRs.Close()
		End If
		vRs = Nothing
		
		Exit Function
		
Trata_Erro: 
		CR_fGetCResultado = ""
		Resume Sai
	End Function
	'----------------------------------------------------------------------------------------------
	Function CR_fGetDescrCarac(ByVal pAssunto As String, ByVal pCodAssunto As String) As String
		Dim vSql As String
		Dim vRs As ADODB.Recordset
		
		On Error GoTo Trata_Erro
		
		CR_fGetDescrCarac = ""
		
		' This uses the same table-name convention as CR_fGetCodPteCarac but returns the
		' description column.
		vSql = "SELECT * FROM " & pAssunto
		vSql = vSql & " WHERE cadCodDetAssunto='" & Replace(pCodAssunto, "'", "''") & "'"
		vRs = CR77LibLogin.HSIS.BDConexao.Execute(vSql)
		If Not vRs.EOF Then
			CR_fGetDescrCarac = vRs("cadDenominacao").Value
		End If
		
Sai: 
		If Not vRs Is Nothing Then
			vRs.Close()
		End If
		vRs = Nothing
		
		Exit Function
		
Trata_Erro: 
		CR_fGetDescrCarac = ""
		Resume Sai
	End Function
	'----------------------------------------------------------------------------------------------
	Function CR_f77BuscaInfoCNES(ByVal pCodCNES As String, ByRef pFormaContato As String, ByRef pEmail As String) As Boolean
		Dim vSql As String
		Dim vRs As ADODB.Recordset
		Dim vErro As Short
		
		On Error GoTo Trata_Erro
		
		' Unlike CR_fGetCodLegalTransf, this returns True only when a CNES row was found. Both
		' outputs stay "" otherwise.
		CR_f77BuscaInfoCNES = False
		pFormaContato = ""
		pEmail = ""
		
		vSql = "SELECT * FROM CAD_CNES WHERE codCNES = '" & Replace(pCodCNES, "'", "''") & "'"
		vRs = CR77LibLogin.HSIS.BDConexao.Execute(vSql)
		If Not vRs.EOF Then
			
			' The Telefone column is what gets returned as the contact form.
			pFormaContato = "" & vRs("Telefone").Value
			pEmail = "" & vRs("Email").Value
			
			CR_f77BuscaInfoCNES = True
		End If
		
		
Sai: 
		If Not vRs Is Nothing Then
			vRs.Close()
		End If
		vRs = Nothing
		Exit Function
		
Trata_Erro: 
		vErro = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), , "Busca Inf.CNES")
		CR_f77BuscaInfoCNES = False
		Resume Sai
	End Function
	'----------------------------------------------------------------------------------------------
	Function CR_fGetDescrCaracPadrao(ByVal pAssunto As String, ByVal pCodAssunto As String, ByRef pCodAssuntoRet As String, ByRef pDenominacaoRet As String) As Boolean
		Dim vSql As String
		Dim vRs As ADODB.Recordset
		
		On Error GoTo Trata_Erro
		
		' The return value is never set to False explicitly, so it keeps the Boolean default False
		' unless a row is read. The ByRef outputs are not cleared and keep the caller's values
		' when nothing is found.
		vSql = "SELECT * FROM " & pAssunto
		' An empty pCodAssunto drops the filter. The ascending ORDER BY then makes the row with
		' the lowest code the one returned, which serves as a default entry.
		If pCodAssunto <> "" Then
			vSql = vSql & " WHERE cadCodDetAssunto='" & Replace(pCodAssunto, "'", "''") & "'"
		End If
		vSql = vSql & " ORDER BY cadCodDetAssunto ASC"
		vRs = CR77LibLogin.HSIS.BDConexao.Execute(vSql)
		If Not vRs.EOF Then
			pCodAssuntoRet = vRs("cadCodDetAssunto").Value
			pDenominacaoRet = vRs("cadDenominacao").Value
			CR_fGetDescrCaracPadrao = True
		End If
		
Sai: 
		If Not vRs Is Nothing Then
			vRs.Close()
		End If
		vRs = Nothing
		
		Exit Function
		
Trata_Erro: 
		
		' Errors are not reported here. The function just closes up and returns False.
		Resume Sai
	End Function
	'----------------------------------------------------------------------------------------------
	Function CR_fGetDescrCargo(ByVal pEmp As String, ByVal pCodcargo As String, ByVal pTipoDescr As Short, ByRef pDescrCargo As String) As Boolean
		Dim vSql As String
		Dim vErro As Short
		Dim vRs As ADODB.Recordset
		Dim vSegmento As String
		
		On Error GoTo Trata_Erro
		
		CR_fGetDescrCargo = False
		pDescrCargo = ""
		
		' Types 1 and 3 run the same query on CES_CARGO_DESCRICAO but read different column
		' groups. Type 2 reads a multi-row segment table.
		Select Case pTipoDescr
			Case 1 'DESCRIÇÃO HISTÓRICO DE CARGO
				vSql = "SELECT * FROM CES_CARGO_DESCRICAO "
				vSql = vSql & " WHERE CodEmpresa='" & Replace(pEmp, "'", "''") & "'"
				vSql = vSql & " AND CodCargo='" & Replace(pCodcargo, "'", "''") & "'"
			Case 2 'DESCRIÇÃO DOS DELHAMENTOS DA FUNÇÃO, ATRIBUIÇÕES ETC(CARGO FIXO CÓDIGO ATUAL)
				vSql = "SELECT * FROM CES_CARGO_DESCR_DET "
				vSql = vSql & " WHERE CodEmpresa='" & Replace(pEmp, "'", "''") & "'"
				vSql = vSql & " AND CodCargo='" & Replace(pCodcargo, "'", "''") & "'"
				vSql = vSql & " ORDER BY NroSegmento ASC "
			Case 3
				vSql = "SELECT * FROM CES_CARGO_DESCRICAO "
				vSql = vSql & " WHERE CodEmpresa='" & Replace(pEmp, "'", "''") & "'"
				vSql = vSql & " AND CodCargo='" & Replace(pCodcargo, "'", "''") & "'"
		End Select
		
		vRs = CR77LibLogin.HSIS.BDConexao.Execute(vSql)
		If Not vRs.EOF Then
			If pTipoDescr = 1 Then
				' Each part is prefixed with "", so NULL columns add nothing instead of raising an
				' error.
				pDescrCargo = "" & vRs("DescrSumaria").Value & "" & vRs("DescrSumaria1").Value & "" & vRs("DescrSumaria2").Value & "" & vRs("DescrSumaria3").Value
			Else
				If pTipoDescr = 2 Then
					pDescrCargo = ""
					' Every segment is appended in NroSegmento order with no separator. Segments
					' "Abc" and "Def" give "AbcDef".
					Do While Not vRs.EOF() = True
						vSegmento = "" & vRs("TextoSegmento").Value
						pDescrCargo = pDescrCargo & vSegmento
						vRs.MoveNext()
					Loop 
				Else
					If pTipoDescr = 3 Then
						pDescrCargo = "" & vRs("DescrRequis1").Value & "" & vRs("DescrRequis2").Value & "" & vRs("DescrRequis3").Value & "" & vRs("DescrRequis4").Value
					End If
				End If
			End If
		End If
		CR_fGetDescrCargo = True
		
Sai: 
		If Not vRs Is Nothing Then
			vRs.Close()
		End If
		vRs = Nothing
		
		Exit Function
		
Trata_Erro: 
		vErro = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, , "Busca Descrição do Cargo")
		CR_fGetDescrCargo = False
		Resume Sai
	End Function
	'----------------------------------------------------------------------------------------------
	Function CR_fGetDescrFuncao(ByVal pEmp As String, ByVal pCodFuncao As Short) As String
		Dim vSql As String
		Dim vRs As ADODB.Recordset
		Dim vDescr As String
		
		On Error GoTo Trata_Erro
		
		CR_fGetDescrFuncao = ""
		vDescr = ""
		
		vSql = "SELECT * FROM SAU_LOTACAO_CARGO "
		vSql = vSql & " WHERE slcCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
		' pCodFuncao is a Short and is placed unquoted in the SQL.
		vSql = vSql & " AND slcCodFuncao = " & pCodFuncao
		vRs = CR77LibLogin.HSIS.BDConexao.Execute(vSql)
		If Not vRs.EOF Then
			' Only the first description column is read without a DBNull check. A NULL there
			' raises an error and the whole result becomes "".
			vDescr = vRs("slcDescricaoAtividade").Value
			If Not IsDbNull(vRs("slcDescricaoAtividade1").Value) Then
				vDescr = vDescr & vRs("slcDescricaoAtividade1").Value
			End If
			If Not IsDbNull(vRs("slcDescricaoAtividade2").Value) Then
				vDescr = vDescr & vRs("slcDescricaoAtividade2").Value
			End If
			If Not IsDbNull(vRs("slcDescricaoAtividade3").Value) Then
				vDescr = vDescr & vRs("slcDescricaoAtividade3").Value
			End If
			CR_fGetDescrFuncao = vDescr
		End If
		
Sai: 
		If Not vRs Is Nothing Then
			vRs.Close()
		End If
		vRs = Nothing
		
		Exit Function
		
Trata_Erro: 
		CR_fGetDescrFuncao = ""
		Resume Sai
	End Function
	'----------------------------------------------------------------------------------------------
	Function CR_fGetDescrHistCtbl(ByVal pEmp As String, ByVal pCodHist As Short, ByVal pTipo As Short) As String
		Dim vSql As String
		Dim vRs As ADODB.Recordset
		
		' With Resume Next a failing statement is skipped and execution carries on to the cleanup.
		' The caller cannot tell an error from a missing record.
		On Error Resume Next
		
		
		vSql = ""
		' pTipo 0 reads the accounting history text. Any other value reads the history complement,
		' using pCodHist as the complement code.
		If pTipo = 0 Then
			vSql = "SELECT * FROM HISTORICO_CONTABIL "
			vSql = vSql & " WHERE hisCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
			vSql = vSql & " AND hisCodhistorico = " & pCodHist
		Else
			vSql = "SELECT * FROM COMPL_HISTORICO "
			vSql = vSql & " WHERE cplCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
			vSql = vSql & " AND cplCodComplHistorico = " & pCodHist
		End If
		vRs = CR77LibLogin.HSIS.BDConexao.Execute(vSql)
		If vRs.EOF Then
			CR_fGetDescrHistCtbl = ""
		Else
			If pTipo = 0 Then
				CR_fGetDescrHistCtbl = vRs("hisDenominacao").Value
			Else
				CR_fGetDescrHistCtbl = vRs("cplComplemento").Value
			End If
		End If
		
		If Not vRs Is Nothing Then
			vRs.Close()
		End If
		vRs = Nothing
		
	End Function
	'----------------------------------------------------------------------------------------------
	Function CR_fGetDescrTpMov(ByVal pTpMov As String) As String
		Dim vSql As String
		Dim vRs As ADODB.Recordset
		
		On Error Resume Next
		
		' This is the same TIPO_MOVIMENTACAO lookup as CR_fGetCodLegalTransf, but it returns the
		' description and silently ignores errors.
		vSql = "SELECT * FROM TIPO_MOVIMENTACAO WHERE tpmCodTipMovim = '" & Replace(pTpMov, "'", "''") & "'"
		vRs = CR77LibLogin.HSIS.BDConexao.Execute(vSql)
		If vRs.EOF Then
			CR_fGetDescrTpMov = ""
		Else
			CR_fGetDescrTpMov = vRs("tpmDenominacao").Value
		End If
		
		If Not vRs Is Nothing Then
			vRs.Close()
		End If
		vRs = Nothing
		vSql = ""
		
	End Function
	'----------------------------------------------------------------------------------------------
	Function CR_fGetDtAdm(ByVal pCodPessoa As Integer) As String
		Dim vSql As String
		Dim vRs As ADODB.Recordset
		
		On Error GoTo Trata_Erro
		
		CR_fGetDtAdm = ""
		
		vSql = "SELECT pfuDtInicioContrato FROM PESSOA_FUNC "
		vSql = vSql & " WHERE pfuCodPessoa = " & pCodPessoa
		vRs = CR77LibLogin.HSIS.BDConexao.Execute(vSql)
		If Not vRs.EOF Then
			' The date field is converted to String by the runtime, so its text format follows
			' VB's Date-to-String conversion rather than a fixed pattern.
			CR_fGetDtAdm = vRs("pfuDtInicioContrato").Value
		End If
		
Sai: 
		If Not vRs Is Nothing Then
			vRs.Close()
		End If
		vRs = Nothing
		
		Exit Function
		
Trata_Erro: 
		CR_fGetDtAdm = ""
		Resume Sai
	End Function
	'----------------------------------------------------------------------------------------------
	Function CR_fGetDtNascim(ByVal pCodPessoa As Integer) As String
		Dim vSql As String
		Dim vRs As ADODB.Recordset
		
		On Error GoTo Trata_Erro
		
		CR_fGetDtNascim = ""
		
		vSql = "SELECT pfiDataNascim FROM PESSOA_FISICA "
		vSql = vSql & " WHERE pfiCodPessoa = " & pCodPessoa
		vRs = CR77LibLogin.HSIS.BDConexao.Execute(vSql)
		If Not vRs.EOF Then
			' A NULL birth date fails the conversion, and the handler returns "".
			CR_fGetDtNascim = vRs("pfiDataNascim").Value
		End If
		
Sai: 
		If Not vRs Is Nothing Then
			vRs.Close()
		End If
		vRs = Nothing
		
		Exit Function
		
Trata_Erro: 
		CR_fGetDtNascim = ""
		Resume Sai
	End Function
	'----------------------------------------------------------------------------------------------
	Function CR_fGetDtNascimDep(ByVal pCodPessoa As Integer, ByVal pNroDep As Short) As String
		Dim vSql As String
		Dim vRs As ADODB.Recordset
		
		On Error GoTo Trata_Erro
		
		CR_fGetDtNascimDep = ""
		
		vSql = "SELECT * FROM DEPENDENTE "
		vSql = vSql & " WHERE depCodPessoa=" & pCodPessoa
		' A dependent is identified by the person code together with the dependent number, and
		' both are concatenated unquoted.
		vSql = vSql & " AND depNroDepend=" & pNroDep
		vRs = CR77LibLogin.HSIS.BDConexao.Execute(vSql)
		If Not vRs.EOF Then
			CR_fGetDtNascimDep = vRs("depDataNascDep").Value
		End If
		
Sai: 
		If Not vRs Is Nothing Then
			vRs.Close()
		End If
		vRs = Nothing
		
		Exit Function
		
Trata_Erro: 
		' The result was already set to "" before the query and is assigned only as the last step,
		' so every failure path returns "".
		Resume Sai
	End Function
	'-----------------------------------------------------------------------------------------------
	Function CR_fGetEmpresaPessoa(ByVal pCodPessoa As Integer) As String
		Dim vSql As String
		Dim vRs As ADODB.Recordset
		
		On Error GoTo Trata_Erro
		
		CR_fGetEmpresaPessoa = ""
		
		vSql = "SELECT * FROM MATRICULA_EXTERNA "
		' MATRICULA_EXTERNA is filtered only by person. If a person has several rows, the company
		' read comes from whichever row the database returns first.
		vSql = vSql & " WHERE mteCodPessoa = " & pCodPessoa
		vRs = CR77LibLogin.HSIS.BDConexao.Execute(vSql)
		If Not vRs.EOF Then
			CR_fGetEmpresaPessoa = vRs("mteCodEmpresa").Value
		End If
		
Sai: 
		If Not vRs Is Nothing Then
			vRs.Close()
		End If
		vRs = Nothing
		
		Exit Function
		
Trata_Erro: 
		CR_fGetEmpresaPessoa = ""
		Resume Sai
	End Function
	'----------------------------------------------------------------------------------------------
End Class
