' Looks up single values in the HR database for the partial class o77CRLib: eSocial and HomologNet
' termination codes, branch CNPJ/CPF/CEI, lotação managers, cost centres, accounting-account data,
' union CNPJ and legal codes for admission, leave and termination. Every function builds a SELECT
' by string concatenation, doubling single quotes in string arguments, runs it on the shared
' connection CR77LibLogin.HSIS.BDConexao and reads only the first row returned. Each function
' except CR_fGetCNPJSind sends errors to I_Erro, which resumes at I_sair so the recordset is
' closed and released before exit. Results are preset or reset so that a missing row or a failure
' yields blanks, zero or False. The only state used besides the connection is the class field
' mvarCodEmpresa, read by CR_fGetCgcCpfCompleto.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports CRDater80
Imports CREmpMgr80
Imports CRErro80
Imports CRProg80

Partial Friend Class o77CRLib
	
	'**********************************************************************************
	'*** Obtem o Codigo do Esocial
	'**********************************************************************************
	Public Function CR_fGetCausaESocial(ByVal pCodAssunto As String, ByRef pCodAssuntoRet As String, ByRef pDenominacaoRet As String) As Boolean
		
		Dim sSQL As String
		Dim rsRecordSet As ADODB.Recordset
		
		On Error GoTo I_Erro
		
		' Out parameters are cleared first, so the caller sees empty strings both when no TPRSESOC
		' row matches and when the query fails.
		pCodAssuntoRet = ""
		pDenominacaoRet = ""
		sSQL = "SELECT * FROM TPRSESOC"
		' Doubling each single quote keeps the value inside the SQL literal; a code O'1 is sent as
		' 'O''1'. If several rows match, only the first is used.
		sSQL = sSQL & " WHERE cadCausaRescHumanus='" & Replace(pCodAssunto, "'", "''") & "'"
		
		rsRecordSet = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
		
		If Not rsRecordSet.EOF Then
			' Concatenating with an empty string turns a database Null into "" instead of raising.
			pCodAssuntoRet = "" & rsRecordSet.Fields("cadCodDetAssunto").Value
            pDenominacaoRet = "" & rsRecordSet.Fields("cadDenominacao").Value
		End If
		
I_sair: 
		' If Execute itself failed, rsRecordSet was never assigned, so this Nothing check avoids
		' calling Close on no object.
		If Not rsRecordSet Is Nothing Then
			rsRecordSet.Close()
		End If
		rsRecordSet = Nothing
		Exit Function
		
I_Erro: 
		
		' Resume clears the pending error and jumps to cleanup, so no error reaches the caller.
		Resume I_sair
		
	End Function
	
	'**********************************************************************************
	'*** Obtem o Codigo do HomologNet
	'**********************************************************************************
	Public Function CR_fGetCausaHomologNet(ByVal pCodAssunto As String, ByRef pCodAssuntoRet As String, ByRef pDenominacaoRet As String) As Boolean
		
		Dim sSQL As String
		Dim rsRecordSet As ADODB.Recordset
		
		On Error GoTo I_Erro
		
		pCodAssuntoRet = ""
		pDenominacaoRet = ""
		' Same lookup as CR_fGetCausaESocial, but against TPAFHNET; it uses the same
		' cadCausaRescHumanus key and returns the same two columns.
		sSQL = "SELECT * FROM TPAFHNET"
		sSQL = sSQL & " WHERE cadCausaRescHumanus='" & Replace(pCodAssunto, "'", "''") & "'"
		
		rsRecordSet = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
		
		If Not rsRecordSet.EOF Then
			pCodAssuntoRet = "" & rsRecordSet.Fields("cadCodDetAssunto").Value
            pDenominacaoRet = "" & rsRecordSet.Fields("cadDenominacao").Value
		End If
		
I_sair: 
		If Not rsRecordSet Is Nothing Then
			rsRecordSet.Close()
		End If
		rsRecordSet = Nothing
		Exit Function
		
I_Erro: 
		
		Resume I_sair
		
	End Function
	
	
	
	'**********************************************************************************
	'*** Obtem o CNPJ e o CEI da filial
	'**********************************************************************************
	Public Function CR_fGetCgcCEICompleto(ByVal pEmp As String, ByVal pNroFilial As Short, ByRef pCNPJ As String, ByRef pCei As String) As Boolean
		
		Dim sSQL As String
		Dim rsRecordSet As ADODB.Recordset
		
		On Error GoTo I_Erro
		
		' The return value only says whether the query ran. It stays False on error, but becomes
		' True even when no FILIAL row matches, with both out values empty.
		CR_fGetCgcCEICompleto = False
		pCNPJ = ""
		pCei = ""
		
		sSQL = "SELECT * FROM FILIAL WHERE filCodEmpresa = '" & Replace(pEmp, "'", "''") & "' "
		' pNroFilial is numeric, so it is appended without quotes.
		sSQL = sSQL & " AND filNroFilial = " & pNroFilial
		
		rsRecordSet = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
		
		If Not rsRecordSet.EOF Then
			' Each column is tested for Null on its own, so a branch with a CNPJ but no CEI still
			' returns its CNPJ.
			If IsDbNull(rsRecordSet.Fields("filCGCCompleto").Value) Then
				pCNPJ = ""
			Else
				pCNPJ = Trim(rsRecordSet.Fields("filCGCCompleto").Value)
			End If
			If IsDbNull(rsRecordSet.Fields("filCEINumero").Value) Then
				pCei = ""
			Else
				pCei = Trim(rsRecordSet.Fields("filCEINumero").Value)
			End If
		End If
		
		CR_fGetCgcCEICompleto = True
		
I_sair: 
		If Not rsRecordSet Is Nothing Then
			rsRecordSet.Close()
		End If
		rsRecordSet = Nothing
		Exit Function
		
I_Erro: 
		
		Resume I_sair
		
	End Function
	
	'**********************************************************************************
	'*** Obtem o Cgc/Cpf do tipo de empresa e numero da filial
	'**********************************************************************************
	Public Function CR_fGetCgcCpfEmpresa(ByVal pEmp As String, ByVal pNroFilial As Short) As String
		
		Dim sSQL As String
		Dim rsRecordSet As ADODB.Recordset
		
		On Error GoTo I_Erro
		
		' Preset to "" so that a missing branch row and every error path both return an empty
		' string.
		CR_fGetCgcCpfEmpresa = ""
		
		sSQL = "SELECT * FROM FILIAL WHERE filCodEmpresa = '" & Replace(pEmp, "'", "''") & "' "
		sSQL = sSQL & " AND filNroFilial = " & pNroFilial
		
		rsRecordSet = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
		
		
		If Not rsRecordSet.EOF Then
			' The CNPJ is returned when it is present and not blank; otherwise the CPF is used.
			' For example, a CNPJ stored as spaces falls through to the CPF.
			If Not IsDbNull(rsRecordSet.Fields("filCGCCompleto").Value) AndAlso Trim(rsRecordSet.Fields("filCGCCompleto").Value) <> "" Then
				CR_fGetCgcCpfEmpresa = Trim(rsRecordSet.Fields("filCGCCompleto").Value)
			Else
                ' A Null CPF makes Trim raise, so control goes to I_Erro and the result stays "".
                CR_fGetCgcCpfEmpresa = Trim(rsRecordSet.Fields("filCPFNumero").Value)
			End If
		End If
		
		
I_sair: 
		If Not rsRecordSet Is Nothing Then
			rsRecordSet.Close()
		End If
		rsRecordSet = Nothing
		Exit Function
		
I_Erro: 
		
		Resume I_sair
		
	End Function
	
	'**********************************************************************************
	'*** Obtem o Cgc/Cpf/Cei do tipo de empresa e numero da filial
	'**********************************************************************************
	Public Function CR_fGetCgcCpfCompleto(ByVal pTpEmp As String, ByVal pNroFilial As Short) As String
		
		Dim sSQL As String
		Dim rsRecordSet As ADODB.Recordset
		
		On Error GoTo I_Erro
		
		CR_fGetCgcCpfCompleto = ""
		
		' The company comes from the class field mvarCodEmpresa, not from a parameter, so that
		' field must hold the wanted company before this call. pTpEmp only chooses which column is
		' read.
		sSQL = "SELECT * FROM FILIAL WHERE filCodEmpresa = '" & Replace(mvarCodEmpresa, "'", "''") & "' "
		sSQL = sSQL & " AND filNroFilial = " & pNroFilial
		
		rsRecordSet = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
		
		If rsRecordSet.EOF Then
			CR_fGetCgcCpfCompleto = ""
		Else
			' pTpEmp "1" returns the CNPJ and "2" the CPF; any other value, "" included, returns
			' the CEI. A Null in the chosen column raises in Trim, and the handler returns "".
			If pTpEmp = "1" Then
                CR_fGetCgcCpfCompleto = Trim(rsRecordSet.Fields("filCGCCompleto").Value)
			ElseIf pTpEmp = "2" Then 
				CR_fGetCgcCpfCompleto = Trim(rsRecordSet.Fields("filCPFNumero").Value)
			Else
                CR_fGetCgcCpfCompleto = Trim(rsRecordSet.Fields("filCEINumero").Value)
			End If
		End If
		
I_sair: 
		If Not rsRecordSet Is Nothing Then
			rsRecordSet.Close()
		End If
		rsRecordSet = Nothing
		Exit Function
		
I_Erro: 
		
		' Resetting here makes every error path return "", wherever the error was raised.
		CR_fGetCgcCpfCompleto = ""
		Resume I_sair
		
	End Function
	
	'**********************************************************************************
	'*** Obtem o nome do chefe da lotacao
	'**********************************************************************************
	Public Function CR_fGetChefeLotacao(ByVal pEmp As String, ByVal pCdLotac As String) As String
		
		Dim sSQL As String
		Dim rsRecordSet As ADODB.Recordset
		
		On Error GoTo I_Erro
		
		' Joins LOTACAO to PESSOA_PESS through lotCodResponsavel, so the name returned belongs to
		' the person recorded as responsible for the lotação. No lotação row, or no matching
		' person, gives "".
		sSQL = "SELECT pesNomeExtenso FROM LOTACAO, PESSOA_PESS "
		sSQL = sSQL & " WHERE lotCodResponsavel=pesCodPessoa"
		sSQL = sSQL & " AND lotCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
		sSQL = sSQL & " AND lotCodLotacao = '" & Replace(pCdLotac, "'", "''") & "'"
		
		
		rsRecordSet = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
		
		If rsRecordSet.EOF Then
			CR_fGetChefeLotacao = ""
		Else
            CR_fGetChefeLotacao = "" & rsRecordSet.Fields("pesNomeExtenso").Value
		End If
		
I_sair: 
		If Not rsRecordSet Is Nothing Then
			rsRecordSet.Close()
		End If
		rsRecordSet = Nothing
		Exit Function
		
I_Erro: 
		
		CR_fGetChefeLotacao = ""
		Resume I_sair
		
	End Function
	
	'**********************************************************************************
	'*** Obtem o nome do chefe da lotacao
	'**********************************************************************************
	Public Function CR_fGetChefePessoa(ByVal pEmp As String, ByVal pCdPessoa As Integer) As String
		
		Dim sSQL As String
		Dim rsRecordSet As ADODB.Recordset
		
		On Error GoTo I_Erro
		
		' Three-table join: the person's lotação is found through PESSOA_FUNC, and that lotação's
		' responsible person is resolved to a name in PESSOA_PESS. pCdPessoa is an Integer and
		' goes in unquoted.
		sSQL = "SELECT pesNomeExtenso FROM PESSOA_FUNC,PESSOA_PESS,LOTACAO "
		sSQL = sSQL & " WHERE pfuCodLotacao=lotCodLotacao"
		sSQL = sSQL & " AND lotCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
		sSQL = sSQL & " AND pesCodPessoa=lotCodResponsavel"
		sSQL = sSQL & " AND pfuCodPessoa =" & pCdPessoa
		
		rsRecordSet = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
		
		If rsRecordSet.EOF Then
			CR_fGetChefePessoa = ""
		Else
            CR_fGetChefePessoa = "" & rsRecordSet.Fields("pesNomeExtenso").Value
		End If
		
I_sair: 
		If Not rsRecordSet Is Nothing Then
			rsRecordSet.Close()
		End If
		rsRecordSet = Nothing
		Exit Function
		
I_Erro: 
		
		CR_fGetChefePessoa = ""
		Resume I_sair
		
	End Function
	
	'**********************************************************************************
	'*** Obtem a Reserva da Conta Contabil MDO
	'**********************************************************************************
	Public Function CR_fGetClasseMDO(ByVal pEmpCtbl As String, ByVal pCodPlano As String, ByVal pContaMestra As String, ByVal pCodMDO As String) As String
		
		Dim sSQL As String
		Dim rsRecordSet As ADODB.Recordset
		
		On Error GoTo I_Erro
		
		' The four keys select an accounting account for a labour code. The ccoReserva of the
		' first match is returned, and the concatenation turns Null into "".
		sSQL = "SELECT * FROM CONTA_CONTABIL"
		sSQL = sSQL & " WHERE ccoCodEmpresa ='" & Replace(pEmpCtbl, "'", "''") & "'"
		sSQL = sSQL & " AND ccoCodPlanoContas ='" & Replace(pCodPlano, "'", "''") & "'"
		sSQL = sSQL & " AND ccoCodContaEstrutMestra ='" & Replace(pContaMestra, "'", "''") & "'"
		sSQL = sSQL & " AND ccoCaracFuncCodMaoObra ='" & Replace(pCodMDO, "'", "''") & "'"
		
		rsRecordSet = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
		
		If rsRecordSet.EOF Then
			CR_fGetClasseMDO = ""
		Else
            CR_fGetClasseMDO = "" & rsRecordSet.Fields("ccoReserva").Value
		End If
		
I_sair: 
		If Not rsRecordSet Is Nothing Then
			rsRecordSet.Close()
		End If
		rsRecordSet = Nothing
		Exit Function
		
I_Erro: 
		
		CR_fGetClasseMDO = ""
		Resume I_sair
		
	End Function
	
	'**********************************************************************************
	'*** Obtem o Cnpj do Sindicato
	'**********************************************************************************
	Public Function CR_fGetCNPJSind(ByVal pCodSind As String) As String
		
		Dim sSQL As String
		Dim rsRecordSet As ADODB.Recordset
		
		' Unlike the other functions, errors here skip to the next statement instead of going to a
		' cleanup label, and none reaches the caller.
		On Error Resume Next
		
		CR_fGetCNPJSind = ""
		
		sSQL = "SELECT * FROM SINDICATO WHERE sinCodSindicato = '" & Replace(pCodSind, "'", "''") & "'"
		
		rsRecordSet = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
		
		If Not rsRecordSet.EOF Then
			' A Null CNPJ leaves the result at ""; otherwise the value is converted with CStr and
			' returned untrimmed.
			If Not IsDbNull(rsRecordSet.Fields("sinCGCCompleto").Value) Then
				CR_fGetCNPJSind = CStr(rsRecordSet.Fields("sinCGCCompleto").Value)
			End If
		End If
		
		rsRecordSet.Close()
		rsRecordSet = Nothing
		sSQL = ""
		
	End Function
	
	'**********************************************************************************
	'*** Obtem o codigo do Centro de Custo
	'**********************************************************************************
	Public Function CR_fGetCodCCusto(ByVal pEmpLotac As String, ByVal pCodLotac As String) As String
		
		Dim sSQL As String
		Dim rsRecordSet As ADODB.Recordset
		
		On Error GoTo I_Erro
		
		' Maps a lotação to its cost centre through MAPA_CUSTO. The caller passes the company that
		' owns the lotação mapping.
		sSQL = "SELECT mapCodCentroCusto FROM MAPA_CUSTO"
		sSQL = sSQL & " WHERE mapCodEmpresa = '" & Replace(pEmpLotac, "'", "''") & "' "
		sSQL = sSQL & " AND mapCodLotacao = '" & Replace(pCodLotac, "'", "''") & "' "
		
		rsRecordSet = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
		
		If rsRecordSet.EOF Then
			CR_fGetCodCCusto = ""
		Else
			' Trim raises on a Null column, so a mapping row with a Null cost centre returns ""
			' through the handler.
			CR_fGetCodCCusto = Trim(rsRecordSet.Fields("mapCodCentroCusto").Value)
		End If
		
I_sair: 
		If Not rsRecordSet Is Nothing Then
			rsRecordSet.Close()
		End If
		rsRecordSet = Nothing
		Exit Function
		
I_Erro: 
		
		CR_fGetCodCCusto = ""
		Resume I_sair
		
	End Function
	
	
	'**********************************************************************************
	'*** Obtem o codigo do Mapa Custo Alternativo
	'**********************************************************************************
	Public Function CR_fGetCodCCustoAlt(ByVal pEmpLotac As String, ByVal pCodLotac As String) As String
		
		Dim sSQL As String
		Dim rsRecordSet As ADODB.Recordset
		
		On Error GoTo I_Erro
		
		' Same query shape as CR_fGetCodCCusto, reading MAPA_CUSTOALT instead.
		sSQL = "SELECT mapCodCentroCusto FROM MAPA_CUSTOALT"
		sSQL = sSQL & " WHERE mapCodEmpresa = '" & Replace(pEmpLotac, "'", "''") & "' "
		sSQL = sSQL & " AND mapCodLotacao = '" & Replace(pCodLotac, "'", "''") & "' "
		
		rsRecordSet = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
		
		If rsRecordSet.EOF Then
			CR_fGetCodCCustoAlt = ""
		Else
			CR_fGetCodCCustoAlt = Trim(rsRecordSet.Fields("mapCodCentroCusto").Value)
		End If
		
I_sair: 
		If Not rsRecordSet Is Nothing Then
			rsRecordSet.Close()
		End If
		rsRecordSet = Nothing
		Exit Function
		
I_Erro: 
		
		CR_fGetCodCCustoAlt = ""
		Resume I_sair
		
	End Function
	
	'**********************************************************************************
	'*** Obtem o codigo de Centro Custo MegaFolha
	'**********************************************************************************
	Public Function CR_fGetCodCCustoMega(ByVal pEmpCCus As String, ByVal pCodCCus As String) As String
		
		Dim sSQL As String
		Dim rsRecordSet As ADODB.Recordset
		
		On Error GoTo I_Erro
		
        ' Translates an internal cost centre in CENTRO_CUSTO into its CCUCODCENTROCUSTOMEGA code.
        sSQL = "select CCUCODCENTROCUSTOMEGA from CENTRO_CUSTO"
		sSQL = sSQL & " WHERE ccuCodEmpresa = '" & Replace(pEmpCCus, "'", "''") & "' "
		sSQL = sSQL & " AND CCUCODCENTROCUSTO = '" & Replace(pCodCCus, "'", "''") & "' "

		
		rsRecordSet = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
		
		If rsRecordSet.EOF Then
			CR_fGetCodCCustoMega = ""
		Else
            ' The trailing & "" runs after Trim, so it does not absorb a Null. A Null code raises
            ' in Trim and ends with "" via I_Erro.
            CR_fGetCodCCustoMega = Trim(rsRecordSet.Fields("CCUCODCENTROCUSTOMEGA").Value) & ""
		End If
		
I_sair: 
		If Not rsRecordSet Is Nothing Then
			rsRecordSet.Close()
		End If
		rsRecordSet = Nothing
		Exit Function
		
I_Erro: 
		
		CR_fGetCodCCustoMega = ""
		Resume I_sair
		
	End Function
	
	'**********************************************************************************
	'*** Obtem o codigo de Lotacao MegaFolha
	'**********************************************************************************
	Public Function CR_fGetCodLotacaoMega(ByVal pEmpLotac As String, ByVal pCodLot As String) As String
		
		Dim sSQL As String
		Dim rsRecordSet As ADODB.Recordset
		
		On Error GoTo I_Erro
		
        ' Translates a lotação code into its LOTCODLOTACAOMEGA code, with the same empty results
        ' as CR_fGetCodCCustoMega.
        sSQL = "select LOTCODLOTACAOMEGA from LOTACAO"
		sSQL = sSQL & " WHERE lotCodEmpresa = '" & Replace(pEmpLotac, "'", "''") & "' "
		sSQL = sSQL & " AND lotCodLotacao = '" & Replace(pCodLot, "'", "''") & "' "

		
		rsRecordSet = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
		
		If rsRecordSet.EOF Then
			CR_fGetCodLotacaoMega = ""
		Else
            CR_fGetCodLotacaoMega = Trim(rsRecordSet.Fields("lotCodLotacaoMega").Value) & ""
		End If
		
I_sair: 
		If Not rsRecordSet Is Nothing Then
			rsRecordSet.Close()
		End If
		rsRecordSet = Nothing
		Exit Function
		
I_Erro: 
		
		CR_fGetCodLotacaoMega = ""
		Resume I_sair
		
	End Function
	
	'**********************************************************************************
	'*** Obtem o codigo do Centro de Custo
	'**********************************************************************************
	Public Function CR_f77GetCodCCusto(ByVal pEmp As String, ByVal pCodLotac As String) As String
		Dim sSQL As String
		Dim rsRecordSet As ADODB.Recordset
		
		On Error GoTo I_Erro
		
		' Unlike CR_fGetCodCCusto, pEmp is not searched in MAPA_CUSTO directly. EMPRESA_DESCRITOR
		' supplies, in dcrCodEmpLotac, the company whose cost map is searched.
		sSQL = "SELECT mapCodCentroCusto FROM MAPA_CUSTO, EMPRESA_DESCRITOR"
		sSQL = sSQL & " WHERE dcrCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
		sSQL = sSQL & " And dcrCodEmpLotac = mapCodEmpresa"
		sSQL = sSQL & " AND mapCodLotacao = '" & Replace(pCodLotac, "'", "''") & "' "
		
		rsRecordSet = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
		
		If rsRecordSet.EOF Then
			CR_f77GetCodCCusto = ""
		Else
			CR_f77GetCodCCusto = Trim(rsRecordSet.Fields("mapCodCentroCusto").Value)
		End If
		
I_sair: 
		If Not rsRecordSet Is Nothing Then
			rsRecordSet.Close()
		End If
		rsRecordSet = Nothing
		Exit Function
		
I_Erro: 
		
		CR_f77GetCodCCusto = ""
		Resume I_sair
	End Function
	
	'**********************************************************************************
	'*** Obtem o Codigo do Historico Pessoal MDO
	'**********************************************************************************
	Public Function CR_fGetCodHistMDO(ByVal pEmpCtbl As String, ByVal pCodPlano As String, ByVal pContaMestra As String, ByVal pCodMDO As String) As Short
		
		Dim sSQL As String
		Dim rsRecordSet As ADODB.Recordset
		
		On Error GoTo I_Erro
		
		' Same four-key lookup as CR_fGetClasseMDO, but it returns ccoCodHistorico as a Short.
		sSQL = "SELECT * FROM CONTA_CONTABIL"
		sSQL = sSQL & " WHERE ccoCodEmpresa ='" & Replace(pEmpCtbl, "'", "''") & "'"
		sSQL = sSQL & " AND ccoCodPlanoContas ='" & Replace(pCodPlano, "'", "''") & "'"
		sSQL = sSQL & " AND ccoCodContaEstrutMestra ='" & Replace(pContaMestra, "'", "''") & "'"
		sSQL = sSQL & " AND ccoCaracFuncCodMaoObra ='" & Replace(pCodMDO, "'", "''") & "'"
		
		
		rsRecordSet = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
		
		If rsRecordSet.EOF Then
			CR_fGetCodHistMDO = 0
		Else
			If Not IsDbNull(rsRecordSet.Fields("ccoCodHistorico").Value) Then
                ' The "" & prefix makes the value a string before CShort. "12" gives 12, while
                ' non-numeric text, or a value such as 40000 beyond the Short range, raises and
                ' the handler returns 0.
                CR_fGetCodHistMDO = CShort("" & rsRecordSet.Fields("ccoCodHistorico").Value)
			Else
				CR_fGetCodHistMDO = 0
			End If
		End If
		
I_sair: 
		If Not rsRecordSet Is Nothing Then
			rsRecordSet.Close()
		End If
		rsRecordSet = Nothing
		Exit Function
		
I_Erro: 
		
		CR_fGetCodHistMDO = 0
		Resume I_sair
		
	End Function
	
	'**********************************************************************************
	'*** Obtem o Cod da Relacao Legal do Adm/Res
	'**********************************************************************************
	Public Function CR_fGetCodLegalAdm(ByVal pTpTab As String, ByVal pCod As String, ByRef pCodFGTS As String, ByRef pCodRAIS As String, ByRef pCodCAGED As String) As Boolean
		
		Dim sSQL As String
		Dim rsRecordSet As ADODB.Recordset
		Dim sNomeTab As String
		
		On Error GoTo I_Erro
		
		CR_fGetCodLegalAdm = False
		pCodFGTS = ""
		pCodRAIS = ""
		pCodCAGED = ""
		
		' pTpTab is a String compared with numbers, so with Option Strict Off it is converted
		' numerically. "1" and "01" both pick TPADCAGE, "2" picks TPADFGTS and any other number
		' picks TPADRAIS. Non-numeric text raises, and the function returns False.
		If pTpTab = 1 Then
			sNomeTab = "TPADCAGE"
		ElseIf pTpTab = 2 Then 
			sNomeTab = "TPADFGTS"
		Else
			sNomeTab = "TPADRAIS"
		End If
		' Whichever table is chosen, the same cadCodAdm columns are read below, so all three
		' tables must carry them; a missing column raises and the function returns False.
		sSQL = "SELECT * FROM " & sNomeTab
		sSQL = sSQL & " WHERE cadCodDetAssunto ='" & Replace(pCod, "'", "''") & "'"
		
		rsRecordSet = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
		
		If Not rsRecordSet.EOF Then
			' Each code is copied only when it is not Null, so a partly filled row returns some
			' codes and leaves the rest empty.
			If Not IsDbNull(rsRecordSet.Fields("cadCodAdmFGTS").Value) Then
				pCodFGTS = CStr(rsRecordSet.Fields("cadCodAdmFGTS").Value)
			End If
			If Not IsDbNull(rsRecordSet.Fields("cadCodAdmRAIS").Value) Then
				pCodRAIS = CStr(rsRecordSet.Fields("cadCodAdmRAIS").Value)
			End If
			If Not IsDbNull(rsRecordSet.Fields("cadCodAdmCAGED").Value) Then
				pCodCAGED = CStr(rsRecordSet.Fields("cadCodAdmCAGED").Value)
			End If
		End If
		
		CR_fGetCodLegalAdm = True
		
I_sair: 
		If Not rsRecordSet Is Nothing Then
			rsRecordSet.Close()
		End If
		rsRecordSet = Nothing
		Exit Function
		
I_Erro: 
		
		CR_fGetCodLegalAdm = False
		Resume I_sair
		
	End Function
	
	'**********************************************************************************
	'*** Obtem o Cod da Relacao Legal do Afastamento
	'**********************************************************************************
	Public Function CR_fGetCodLegalAfast(ByVal pCod As String, ByRef pCodFGTS As String, ByRef pCodRAIS As String, ByRef pCodCAGED As String, ByVal pTipo As Short) As Boolean
		
		Dim sSQL As String
		Dim rsRecordSet As ADODB.Recordset
		
		On Error GoTo I_Erro
		
		CR_fGetCodLegalAfast = False
		pCodFGTS = ""
		pCodRAIS = ""
		pCodCAGED = ""
		
		sSQL = "SELECT * FROM TIPO_AFASTAMENTO "
		sSQL = sSQL & " WHERE tafTipoAfastamento ='" & Replace(pCod, "'", "''") & "'"
		
		
		
		rsRecordSet = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
		
		If Not rsRecordSet.EOF Then
			
			' pTipo 1 reads the tafCod columns. Any other value, 0 included, reads the tafRetCod
			' columns of the same TIPO_AFASTAMENTO row.
			If pTipo = 1 Then
				If Not IsDbNull(rsRecordSet.Fields("tafCodFGTS").Value) Then
                    pCodFGTS = CStr(rsRecordSet.Fields("tafCodFGTS").Value)
				End If
				If Not IsDbNull(rsRecordSet.Fields("tafCodRAIS").Value) Then
                    pCodRAIS = CStr(rsRecordSet.Fields("tafCodRAIS").Value)
				End If
				If Not IsDbNull(rsRecordSet.Fields("tafCodCAGED").Value) Then
                    pCodCAGED = CStr(rsRecordSet.Fields("tafCodCAGED").Value)
				End If
			Else
				If Not IsDbNull(rsRecordSet.Fields("tafRetCodFGTS").Value) Then
                    pCodFGTS = CStr(rsRecordSet.Fields("tafRetCodFGTS").Value)
				End If
				If Not IsDbNull(rsRecordSet.Fields("tafRetCodRAIS").Value) Then
                    pCodRAIS = CStr(rsRecordSet.Fields("tafRetCodRAIS").Value)
				End If
				If Not IsDbNull(rsRecordSet.Fields("tafRetCodCAGED").Value) Then
                    pCodCAGED = CStr(rsRecordSet.Fields("tafRetCodCAGED").Value)
				End If
			End If
			
		End If
		
		' True only means the lookup ran; an unknown leave type also returns True, with all three
		' codes empty.
		CR_fGetCodLegalAfast = True
		
I_sair: 
		If Not rsRecordSet Is Nothing Then
			rsRecordSet.Close()
		End If
		rsRecordSet = Nothing
		Exit Function
		
I_Erro: 
		
		CR_fGetCodLegalAfast = False
		Resume I_sair
		
	End Function
	
	'**********************************************************************************
	'*** Obtem o Cod da Relacao Legal da Rescisao
	'**********************************************************************************
	Public Function CR_fGetCodLegalResc(ByVal pCod As String, ByRef pCodFGTS As String, ByRef pCodRAIS As String, ByRef pCodCAGED As String) As Boolean
		
		Dim sSQL As String
		Dim rsRecordSet As ADODB.Recordset
		
		On Error GoTo I_Erro
		
		CR_fGetCodLegalResc = False
		pCodFGTS = ""
		pCodRAIS = ""
		pCodCAGED = ""
		
		' Termination causes are looked up in CAUSARES by cadCodDetAssunto, a column with the same
		' name as the one CR_fGetCausaESocial returns in pCodAssuntoRet.
		sSQL = "SELECT * FROM CAUSARES "
		sSQL = sSQL & " WHERE cadCodDetAssunto ='" & Replace(pCod, "'", "''") & "'"
		
		rsRecordSet = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
		
		If Not rsRecordSet.EOF Then
			If Not IsDbNull(rsRecordSet.Fields("cadCodRsFGTS").Value) Then
                pCodFGTS = CStr(rsRecordSet.Fields("cadCodRsFGTS").Value)
			End If
			If Not IsDbNull(rsRecordSet.Fields("cadCodRsRAIS").Value) Then
                pCodRAIS = CStr(rsRecordSet.Fields("cadCodRsRAIS").Value)
			End If
			If Not IsDbNull(rsRecordSet.Fields("cadCodRsCAGED").Value) Then
                pCodCAGED = CStr(rsRecordSet.Fields("cadCodRsCAGED").Value)
			End If
		End If
		
		' As in the other legal-code functions, False means only that an error occurred, not that
		' no row matched.
		CR_fGetCodLegalResc = True
		
I_sair: 
		If Not rsRecordSet Is Nothing Then
			rsRecordSet.Close()
		End If
		rsRecordSet = Nothing
		Exit Function
		
I_Erro: 
		
		CR_fGetCodLegalResc = False
		Resume I_sair
		
	End Function
	
End Class
