' Lookup helpers that each build a SQL string, run it on the shared connection
' CR77LibLogin.HSIS.BDConexao, read the first row (or count rows) and close the recordset at a
' common exit label. Text parameters are embedded with single quotes doubled, and numbers are
' embedded through CStr or Val. Dates are formatted by CR77Lib.oLib.CR_FormatData for the database
' type held in mvarTipoBanco, which also selects an Oracle-only retry. On failure, each method
' either returns a sentinel value, falls back to one of its inputs, or reports through
' CR77Lib.oErr and returns its default.
Option Strict Off
Option Explicit On

Imports VBLibrary

Partial Friend Class o77CRLib
	
	''' <summary>
	''' Returns mteCodPessoa only when exactly one non-candidate external registration matches the
	''' company and number. It returns -2 when no row matches, -3 when several rows match, and -1 on
	''' any error.
	''' </summary>
	Public Function CR_f76GetCodPessoa(ByVal pCodEmpresa As String, ByVal pNroMatricula As Integer) As Integer
		
		Dim msfParam As String
		msfParam = ""
		
		On Error GoTo CR_f76GetCodPessoa_ERR
		
		Dim rs As ADODB.Recordset
		Dim nroReg As Short
		
		nroReg = 0
		
		msfParam = "SELECT * FROM MATRICULA_EXTERNA WHERE mteCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
		
		msfParam = msfParam & " AND mteCandidato = 0"
		msfParam = msfParam & " AND mteNroMatrExterno = " & CStr(pNroMatricula)
		
		rs = CR77LibLogin.HSIS.BDConexao.Execute(msfParam)
		
		' A separate empty check is needed so that "no rows" (-2) is told apart from "several
		' rows" (-3).
		If rs.EOF Then
			CR_f76GetCodPessoa = -2
			GoTo CRSaidaFunctST
		End If
		
		Do While Not rs.EOF
			CR_f76GetCodPessoa = rs.Fields("mteCodPessoa").Value
			nroReg = nroReg + 1
			rs.MoveNext()
		Loop 
		
		If nroReg <> 1 Then
			CR_f76GetCodPessoa = -3
		End If
		
CRSaidaFunctST: 
		' The error handler resumes here, so rs may still be Nothing if Execute itself failed.
		If Not rs Is Nothing Then rs.Close()
		rs = Nothing
		
		Exit Function
CR_f76GetCodPessoa_ERR: 
		CR_f76GetCodPessoa = -1
		Resume CRSaidaFunctST
		
	End Function
	
	
	''' <summary>
	''' Unlike CR_f76GetCodPessoa, 0 means both "not found" and "failed", and when several rows
	''' match, the first row wins without any uniqueness check.
	''' </summary>
	Public Function CR_f77GetCodPessoaSeguro(ByVal pCodEmpresa As String, ByVal pNroFilial As Integer, ByVal pNroMatricula As Integer, ByVal pTipoPessoa As String) As Integer
		
		Dim msfParam As String
		msfParam = ""
		
		On Error GoTo CR_f77GetCodPessoaSeguro_ERR
		
		Dim rs As ADODB.Recordset
		
		CR_f77GetCodPessoaSeguro = 0
		
		msfParam = ""
		msfParam = msfParam & " SELECT mteCodPessoa "
		msfParam = msfParam & " FROM MATRICULA_EXTERNA, PESSOA_PESS "
		msfParam = msfParam & " WHERE mteCodPessoa = pesCodPessoa "
		msfParam = msfParam & " AND mteCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
		
		msfParam = msfParam & " AND pesTipoPessoa = '" & Replace(pTipoPessoa, "'", "''") & "'"
		
		msfParam = msfParam & " AND mteNroMatrExterno = " & CStr(pNroMatricula)
		msfParam = msfParam & " AND mteNroFilial = " & CStr(pNroFilial)
		
		rs = CR77LibLogin.HSIS.BDConexao.Execute(msfParam)
		
		If rs.EOF Then
			CR_f77GetCodPessoaSeguro = 0
			GoTo CRSaidaFunctST
		Else
			CR_f77GetCodPessoaSeguro = rs.Fields("mteCodPessoa").Value
		End If
		
CRSaidaFunctST: 
		If Not rs Is Nothing Then rs.Close()
		rs = Nothing
		
		Exit Function
CR_f77GetCodPessoaSeguro_ERR: 
		CR_f77GetCodPessoaSeguro = 0
		Resume CRSaidaFunctST
		
	End Function
	
	
	''' <summary>
	''' A person with no PESSOA_FIS_FUNC row gets an empty string; a database error is shown through
	''' CR_ExibeErros and also yields an empty string, because the result is set before Execute.
	''' </summary>
	Public Function CR_f76GetCodSindicato(ByVal pCodPessoa As Integer) As String
		Dim msfParam As String
		
		On Error GoTo CR_f76GetCodSindicato_ERR
		
		Dim rs As ADODB.Recordset
		Dim CodAlf As Short
		
		msfParam = "SELECT pffCodSindicato FROM PESSOA_FIS_FUNC"
		CR_f76GetCodSindicato = ""
		msfParam = msfParam & " WHERE pffCodPessoa=" & CStr(pCodPessoa)
		rs = CR77LibLogin.HSIS.BDConexao.Execute(msfParam)
		If Not rs.EOF Then
			' Prefixing "" turns a DBNull field into an empty string instead of raising.
			CR_f76GetCodSindicato = "" & rs.Fields("pffCodSindicato").Value
		End If
		
CRSaidaFunctST: 
		If Not rs Is Nothing Then rs.Close()
		rs = Nothing
		
		Exit Function
CR_f76GetCodSindicato_ERR: 
		CodAlf = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Cód. Sindicato", 0)
		Resume CRSaidaFunctST
		
	End Function
	
	
	Public Function CR_f76GetCodSindicatoCategProf(ByVal pCodPessoa As Integer) As String
		Dim msfParam As String
		
		On Error GoTo CR_f76GetCodSindicatoCategProf_ERR
		
		Dim rs As ADODB.Recordset
		Dim CodAlf As Short
		
		msfParam = "SELECT pfiCodSindCategProf FROM PESSOA_FISICA"
		CR_f76GetCodSindicatoCategProf = ""
		msfParam = msfParam & " WHERE pfiCodPessoa=" & CStr(pCodPessoa)
		rs = CR77LibLogin.HSIS.BDConexao.Execute(msfParam)
		If Not rs.EOF Then
			CR_f76GetCodSindicatoCategProf = "" & rs.Fields("pfiCodSindCategProf").Value
		End If
		
CRSaidaFunctST: 
		If Not rs Is Nothing Then rs.Close()
		rs = Nothing
		
		Exit Function
CR_f76GetCodSindicatoCategProf_ERR: 
		CodAlf = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Cód. Sindicato Categ.Profissional", 0)
		Resume CRSaidaFunctST
		
	End Function
	
	''' <summary>
	''' Builds a display string from the DB_VERSAO row with the highest number found from character
	''' 7 of dbvVersao onward. For example, "7701SP02" yields 2 from that position and displays as
	''' "7.7.01(SP02) - " followed by the generation date.
	''' </summary>
	Public Function CR_f76GetDBVersao() As String
		Dim msfParam As String
		Dim msfVersao As String
		Dim msfMaxVersao As String
		Dim msfVersaoAux As String
		Dim msfDataGer As String
		
		msfParam = ""
		msfVersao = ""
		msfMaxVersao = ""
		msfVersaoAux = ""
		msfDataGer = ""
		Dim rsLib As ADODB.Recordset = Nothing
		
		Try
			Dim nPos As Short
			Dim nVersao As Short
			Dim nMaxVersao As Short
			
			' The filter compares strings, not numbers; the DESC order only decides which row
			' seeds the maximum.
			msfParam = "SELECT * FROM DB_VERSAO WHERE dbvVersao >= '770' ORDER BY dbvVersao DESC"
			
			rsLib = CR77LibLogin.HSIS.BDConexao.Execute(msfParam)
			
			If Not rsLib.EOF Then
				msfVersaoAux = "" & rsLib.Fields("dbvVersao").Value
				msfDataGer = VB6Methods.Format6("" & rsLib.Fields("dbvDataGeracao").Value, "dd/mm/yyyy", 0, 0)
			End If
			
			' On an empty result, reading the field here raises, so the Catch returns an empty
			' string.
			nMaxVersao = CShort(Val(Mid("" & rsLib.Fields("dbvVersao").Value, 7)))
			
			While Not rsLib.EOF
				
				nVersao = CShort(Val(Mid("" & rsLib.Fields("dbvVersao").Value, 7)))
				
				' Strictly greater, so on a tie the earlier row (higher in string order) is kept.
				If nVersao > nMaxVersao Then
					
					msfVersaoAux = "" & rsLib.Fields("dbvVersao").Value
					msfDataGer = VB6Methods.Format6("" & rsLib.Fields("dbvDataGeracao").Value, "dd/mm/yyyy", 0, 0)
					nMaxVersao = nVersao
				End If
				
				rsLib.MoveNext()
			End While
			
			If Trim(msfVersaoAux) <> "" Then
				
				nPos = InStr(msfVersaoAux, "SP")
				If nPos > 4 Then
					msfVersao = Left(msfVersaoAux, 1) & "." & Mid(msfVersaoAux, 2, 1) & "." & Mid(msfVersaoAux, 3, 2)
				End If
				msfVersao = msfVersao & "(" & Mid(msfVersaoAux, nPos) & ")" & " - " & msfDataGer
			End If
		Catch excRead As Exception
			msfVersao = ""
		Finally
			' Assigned in Finally, so the Catch's empty string and the success value both reach
			' the caller.
			CR_f76GetDBVersao = msfVersao
			If Not rsLib Is Nothing Then rsLib.Close()
			rsLib = Nothing
		End Try
	End Function
	
	
	Public Function CR_f76GetDescHorario(ByVal pEmp As String, ByVal pCodHor As String) As String
		Dim msfParam As String
		
		On Error GoTo CR_f76GetDescHorario_ERR
		
		Dim rs As ADODB.Recordset
		Dim CodAlf As Short
		
		msfParam = "SELECT Descricao FROM RGL_HORARIO WHERE CodEmpresa='" & Replace(pEmp, "'", "''") & "'"
		CR_f76GetDescHorario = ""
		
		msfParam = msfParam & " AND CodHorario='" & Replace(pCodHor, "'", "''") & "'"
		
		rs = CR77LibLogin.HSIS.BDConexao.Execute(msfParam)
		
		If Not rs.EOF Then
			CR_f76GetDescHorario = "" & rs.Fields("Descricao").Value
		End If
		
CRSaidaFunctST: 
		If Not rs Is Nothing Then rs.Close()
		rs = Nothing
		
		Exit Function
CR_f76GetDescHorario_ERR: 
		CodAlf = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Descrição Horário", 0)
		CR_f76GetDescHorario = ""
		Resume CRSaidaFunctST
		
	End Function
	
	
	''' <summary>
	''' Returns the dictionary description of a column. It falls back to pCodCampo when the
	''' description is null or blank or when an error occurs, and returns an empty string when no
	''' row is found.
	''' </summary>
	Public Function CR_f76GetDescrCampoTabelaDic(ByVal pTabela As String, ByVal pCodCampo As String) As String
		Dim msfParam As String
		
		On Error GoTo CR_f76GetDescrCampoTabelaDic_ERR
		msfParam = "SELECT cmpDescricao FROM DCN_CAMPO "
		
		Dim rsLib As ADODB.Recordset
		Dim nPrimTentat As Boolean
		nPrimTentat = False
		
		CR_f76GetDescrCampoTabelaDic = ""
		
		msfParam = msfParam & " WHERE cmpTabNome = '" & Replace(pTabela, "'", "''") & "' "
		msfParam = msfParam & " AND cmpNome =  '" & Replace(pCodCampo, "'", "''") & "'"
		
ExecConsulta: 
		rsLib = CR77LibLogin.HSIS.BDConexao.Execute(msfParam)
		If Not rsLib.EOF Then
			If IsDBNull(rsLib.Fields("cmpdescricao").Value) Then
				CR_f76GetDescrCampoTabelaDic = pCodCampo
			Else
				If Trim(rsLib.Fields("cmpdescricao").Value) = "" Then
					CR_f76GetDescrCampoTabelaDic = pCodCampo
				Else
					CR_f76GetDescrCampoTabelaDic = rsLib.Fields("cmpdescricao").Value
				End If
			End If
			GoTo SaidaFunction
		End If
		
		' Oracle gets a single retry comparing the upper-cased column name with pCodCampo exactly
		' as passed. nPrimTentat stops a second retry, so a miss on the retry falls through with
		' the empty result.
		If mvarTipoBanco = HConst.ConstBaseOracle And Not nPrimTentat Then
			
			msfParam = "SELECT cmpDescricao FROM DCN_CAMPO "
			msfParam = msfParam & " WHERE cmpTabNome = '" & Replace(pTabela, "'", "''") & "' "
			msfParam = msfParam & " AND UPPER(cmpNome) =  '" & Replace(pCodCampo, "'", "''") & "'"
			nPrimTentat = True
			' The first recordset is closed before the jump so that the reassignment at
			' ExecConsulta does not leave it open.
			rsLib.Close()
			rsLib = Nothing
			GoTo ExecConsulta
		End If
		
SaidaFunction: 
		If Not rsLib Is Nothing Then rsLib.Close()
		rsLib = Nothing
		
		Exit Function
CR_f76GetDescrCampoTabelaDic_ERR: 
		CR_f76GetDescrCampoTabelaDic = pCodCampo
		Resume SaidaFunction
		
	End Function
	
	
	''' <summary>
	''' Returns DescricaoFator followed by DescricaoFator1, DescricaoFator2 and DescricaoFator3 for
	''' the group and factor. Errors resume silently with whatever result was already set.
	''' </summary>
	Public Function CR_f76GetDescrFator(ByVal pCodGrupo As String, ByVal pCdFator As String, ByVal pNroGrau As String) As String
		Dim msfParam As String
		Dim msfDescr As String
		On Error GoTo CR_f76GetDescrFator_ERR
		msfParam = "SELECT * FROM CAD_FATOR "
		
		Dim rsLib As ADODB.Recordset
		msfDescr = ""
		
		CR_f76GetDescrFator = ""
		
		msfParam = msfParam & " WHERE CodGrupoFator='" & Replace(pCodGrupo, "'", "''") & "'"
		msfParam = msfParam & " AND CodFator='" & Replace(pCdFator, "'", "''") & "'"
		
		rsLib = CR77LibLogin.HSIS.BDConexao.Execute(msfParam)
		If Not rsLib.EOF Then
			If Not IsDBNull(rsLib.Fields("DescricaoFator").Value) Then
				msfDescr = rsLib.Fields("DescricaoFator").Value
			End If
			' Storing the main text first means that, if the concatenation below raises, the
			' caller still receives DescricaoFator on its own.
			CR_f76GetDescrFator = msfDescr
			msfDescr = msfDescr & rsLib.Fields("DescricaoFator1").Value & rsLib.Fields("DescricaoFator2").Value & rsLib.Fields("DescricaoFator3").Value
			CR_f76GetDescrFator = msfDescr
		End If
		
CRSaidaFunctST: 
		If Not rsLib Is Nothing Then rsLib.Close()
		rsLib = Nothing
		
		Exit Function
CR_f76GetDescrFator_ERR: 
		Resume CRSaidaFunctST
		
	End Function
	
	
	Public Function CR_f76GetDescrGrau(ByVal pCodGrupo As String, ByVal pCdFator As String, ByVal pNroGrau As String) As String
		Dim msfParam As String
		Dim msfDescr As String
		On Error GoTo CR_f76GetDescrGrau_ERR
		msfParam = "SELECT * FROM CAD_FATOR_GRAU "
		
		Dim rsLib As ADODB.Recordset
		msfDescr = ""
		
		CR_f76GetDescrGrau = ""
		
		msfParam = msfParam & " WHERE CodGrupoFator='" & Replace(pCodGrupo, "'", "''") & "'"
		msfParam = msfParam & " AND CodFator='" & Replace(pCdFator, "'", "''") & "'"
		' Val turns a non-numeric grade into 0, so the query still runs and simply matches
		' OrdemGrau 0.
		msfParam = msfParam & " AND OrdemGrau=" & Val(pNroGrau)
		
		rsLib = CR77LibLogin.HSIS.BDConexao.Execute(msfParam)
		If Not rsLib.EOF Then
			
			If Not IsDBNull(rsLib.Fields("DescricaoGrau").Value) Then
				msfDescr = rsLib.Fields("DescricaoGrau").Value
			End If
			' As in CR_f76GetDescrFator, the main text is kept if the concatenation below fails.
			CR_f76GetDescrGrau = msfDescr
			msfDescr = msfDescr & rsLib.Fields("DescricaoGrau1").Value & rsLib.Fields("DescricaoGrau2").Value & rsLib.Fields("DescricaoGrau3").Value
			CR_f76GetDescrGrau = msfDescr
		End If
		
CRSaidaFunctST: 
		If Not rsLib Is Nothing Then rsLib.Close()
		rsLib = Nothing
		
		Exit Function
CR_f76GetDescrGrau_ERR: 
		Resume CRSaidaFunctST
		
	End Function
	
	
	''' <summary>
	''' Returns the table's description, using pTabela when the description is null or blank or an
	''' error occurs; it returns an empty string when the table is not in DCN_Tabela.
	''' </summary>
	Public Function CR_f76GetDescrTabelaDic(ByVal pTabela As String) As String
		Dim msfParam As String
		On Error GoTo CR_f76GetDescrTabelaDic_ERR
		msfParam = "SELECT tabDescricao FROM DCN_Tabela "
		
		Dim rsLib As ADODB.Recordset
		
		CR_f76GetDescrTabelaDic = ""
		
		msfParam = msfParam & " WHERE tabNome = '" & Replace(pTabela, "'", "''") & "' "
		
		rsLib = CR77LibLogin.HSIS.BDConexao.Execute(msfParam)
		If Not rsLib.EOF Then
			If IsDBNull(rsLib.Fields("tabdescricao").Value) Then
				CR_f76GetDescrTabelaDic = pTabela
			Else
				If Trim(rsLib.Fields("tabdescricao").Value) = "" Then
					CR_f76GetDescrTabelaDic = pTabela
				Else
					CR_f76GetDescrTabelaDic = rsLib.Fields("tabdescricao").Value
				End If
			End If
		End If
		
CRSaidaFunctST: 
		If Not rsLib Is Nothing Then rsLib.Close()
		rsLib = Nothing
		
		Exit Function
CR_f76GetDescrTabelaDic_ERR: 
		CR_f76GetDescrTabelaDic = pTabela
		Resume CRSaidaFunctST
		
	End Function
	
	
	''' <summary>
	''' Returns the Portuguese weekday name for pData, adding a calendar marker from the person's
	''' schedule group when one exists for that day. An invalid date yields an empty string, and
	''' pCodPessoa 0 skips the database lookup.
	''' </summary>
	Public Function CR_f76GetDiaSemana(ByVal pEmp As String, ByVal pData As String, ByVal pCodPessoa As Integer) As String
		
		On Error GoTo CR_f76GetDiaSemana_ERR
		
		' Index 0 is left unused; Weekday6 with first day 1 returns 1 for Sunday through 7 for
		' Saturday, matching slots 1 to 7.
		Dim vDiasSemana(7) As String 
		
		Dim rsTmp As ADODB.Recordset
		Dim CodAlf As Short
		Dim Param As String
		Param = ""
		CR_f76GetDiaSemana = ""
		
		If Not VB6Methods.IsDate6(pData) Then
			CR_f76GetDiaSemana = ""
			' These early exits occur before any recordset is opened, so skipping the cleanup
			' label leaves nothing open.
			Exit Function
		End If
		
		vDiasSemana(1) = "Domingo"
		vDiasSemana(2) = "Segunda-feira"
		vDiasSemana(3) = "Terça-feira"
		vDiasSemana(4) = "Quarta-feira"
		vDiasSemana(5) = "Quinta-feira"
		vDiasSemana(6) = "Sexta-feira"
		vDiasSemana(7) = "Sábado"
		
		CR_f76GetDiaSemana = vDiasSemana(VB6Support.Weekday6(CDate(pData), 1))
		
		If pCodPessoa = 0 Then
			Exit Function
		End If
		
		' The calendar rows are chosen through the group of the schedule assigned to the person in
		' PESSOA_FIS_FUNC, within the given company. Only the first row is checked.
		Param = "SELECT HC.TipoOcorrencia FROM RGL_HORARIO_CALENDARIO HC"
		Param = Param & " WHERE HC.Dia=" & CR77Lib.oLib.CR_FormatData(pData, mvarTipoBanco)
		Param = Param & " AND HC.CodGrupo IN"
		Param = Param & " (SELECT H.CodGrupo FROM RGL_HORARIO H,PESSOA_FIS_FUNC PFF"
		Param = Param & " WHERE H.CodEmpresa='" & Replace(pEmp, "'", "''") & "'"
		Param = Param & " AND H.CodHorario=PFF.pffCodHorario"
		Param = Param & " AND PFF.pffCodPessoa=" & CStr(pCodPessoa) & ")"
		
		rsTmp = CR77LibLogin.HSIS.BDConexao.Execute(Param)
		
		If Not rsTmp.EOF Then
			If rsTmp.Fields("TipoOcorrencia").Value = 1 Then
				CR_f76GetDiaSemana = vDiasSemana(VB6Support.Weekday6(CDate(pData), 1)) & ", Descanso"
			ElseIf rsTmp.Fields("TipoOcorrencia").Value = 2 Then 
				CR_f76GetDiaSemana = vDiasSemana(VB6Support.Weekday6(CDate(pData), 1)) & ", Feriado"
			ElseIf rsTmp.Fields("TipoOcorrencia").Value = 3 Then 
				CR_f76GetDiaSemana = vDiasSemana(VB6Support.Weekday6(CDate(pData), 1)) & ", Sem Vale"
			ElseIf rsTmp.Fields("TipoOcorrencia").Value = 4 Then 
				CR_f76GetDiaSemana = vDiasSemana(VB6Support.Weekday6(CDate(pData), 1)) & ", Feriado Trb."
			End If
		End If
		
CRSaida76DS: 
		
		If Not rsTmp Is Nothing Then rsTmp.Close()
		rsTmp = Nothing
		
		Exit Function
CR_f76GetDiaSemana_ERR: 
		CodAlf = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Dia da Semana", 0)
		CR_f76GetDiaSemana = ""
		Resume CRSaida76DS
		
	End Function
	
	
	''' <summary>
	''' Returns True after a successful query even when there is no row or the stored value is not a
	''' date; in both cases pDtPerAqs is an empty string. False means an error, which is reported
	''' through CR_TrataErros.
	''' </summary>
	Public Function CR_f76GetDtPerAqs(ByVal pCodPessoa As Integer, ByRef pDtPerAqs As String) As Boolean
		
		Dim sSQL As String
		
		sSQL = ""
		On Error GoTo CR_f76GetDtPerAqs_Erro
		
		Dim CodAlf As Short
		Dim rsTemp As ADODB.Recordset
		
		CR_f76GetDtPerAqs = False
		pDtPerAqs = ""
		
		sSQL = "SELECT pffPerAquisitivo FROM PESSOA_FIS_FUNC "
		
		sSQL = sSQL & " WHERE pffCodPessoa = " & pCodPessoa
		
		rsTemp = CR77LibLogin.HSIS.BDConexao.Execute(sSQL)
		
		If Not rsTemp.EOF Then
			If VB6Methods.IsDate6(rsTemp.Fields("pffPerAquisitivo").Value) Then
				pDtPerAqs = rsTemp.Fields("pffPerAquisitivo").Value
			End If
		End If
		
		CR_f76GetDtPerAqs = True
		
CRSaida78Prts: 
		If Not rsTemp Is Nothing Then rsTemp.Close()
		rsTemp = Nothing
		
		sSQL = ""
		Exit Function
CR_f76GetDtPerAqs_Erro: 
		
		CodAlf = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "BuscaPerAquisitivo")
		
		CR_f76GetDtPerAqs = False
		Resume CRSaida78Prts
	End Function
	
	
	''' <summary>
	''' Looks for an absence whose type has tafAfetaFerias 1 or 3 and that overlaps pDtIni..pDtFim.
	''' It returns True with pDtRetorno set from the absence that started most recently.
	''' </summary>
	Public Function CR_f76GetDtRetornoAfast(ByVal pCodPessoa As Integer, ByVal pDtIni As String, ByVal pDtFim As String, ByRef pDtRetorno As String) As Boolean
		Dim msfParam As String
		
		On Error GoTo CR_f76GetDtRetornoAfast_ERR
		
		Dim rsLib As ADODB.Recordset
		Dim CodAlf As Short
		
		msfParam = "SELECT hafDataRetorno"
		CR_f76GetDtRetornoAfast = False
		pDtRetorno = ""
		
		msfParam = msfParam & " FROM HIST_AFASTAMENTO"
		msfParam = msfParam & " ,TIPO_AFASTAMENTO"
		msfParam = msfParam & " WHERE hafTipoAfastamento=tafTipoAfastamento"
		msfParam = msfParam & " AND (tafAfetaFerias=1 OR tafAfetaFerias=3)"
		msfParam = msfParam & " AND hafCodPessoa=" & CStr(pCodPessoa)
		
		' The two conditions form an overlap test. For example, a period from 01/03 to 31/03
		' matches an absence that started on 20/02 and returned on 05/03, and also one with no
		' return date.
		msfParam = msfParam & " AND hafDataInicioAfast <= " & CR77Lib.oLib.CR_FormatData(pDtFim, mvarTipoBanco)
		msfParam = msfParam & " AND (hafDataRetorno is Null or hafDataRetorno >=" & CR77Lib.oLib.CR_FormatData(pDtIni, mvarTipoBanco) & ")"
		msfParam = msfParam & " ORDER BY hafDataInicioAfast DESC"
		
		rsLib = CR77LibLogin.HSIS.BDConexao.Execute(msfParam)
		If Not rsLib.EOF Then
			' A matching absence that is still open (a null return date) leaves pDtRetorno empty,
			' just as when no absence is found; the caller cannot tell these two cases apart from
			' the result.
			If Not IsDBNull(rsLib.Fields("hafDataRetorno").Value) Then
				pDtRetorno = rsLib.Fields("hafDataRetorno").Value
			End If
		End If
		
		CR_f76GetDtRetornoAfast = True
CRSaidaFunctST: 
		If Not rsLib Is Nothing Then rsLib.Close()
		rsLib = Nothing
		
		Exit Function
CR_f76GetDtRetornoAfast_ERR: 
		CodAlf = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "BuscaRetornoAfastamento", 0)
		Resume CRSaidaFunctST
		
	End Function
	
End Class
