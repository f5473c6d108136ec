Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VBLibrary
Imports VBLibrary.FuncoesGlobais
Imports VBLibrary.VB6
Imports VBLibrary.VB6Conversion
Imports VBLibrary.ConstantesGlobais
Imports VBLibrary.TiposGlobais
Imports VBLibrary.TiposBancoGlobais

Partial Friend Class o77CRLib
	
	Public Function CR_f77VagaQuadroVagasBuscaVagasAbertas(ByVal pCodEmpresa As String) As Boolean
		
		On Error GoTo Trata_Erro
		
		' *** Define variável de erro provável
		Dim vErro As Short
		' *** Define uma variável Recordset
		Dim RR As ADODB.Recordset
		' *** Define uma variável de retorno da função
		Dim vResult As Boolean
		' *** Monta Sql Com string
		Dim sSql As String
		' *** Define Sql de Restrição de Acesso
		Dim sSql_Restricao As String
		
		' *** Monto string sql de Restrição de acesso
		sSql_Restricao = CR77Lib.CR_GetSqlAplRestricao(pCodEmpresa, "CES_QL_VAGA.NroFilial", "CES_QL_VAGA.CodLotacao", CR77Lib.oModObj.CR_TipoRestricao)
		
		sSql = "SELECT "
		vResult = False
		
		' The restriction text carries a placeholder for the person-type column, which must point
		' at CES_QL_VAGA before it is appended to the WHERE clause.
		sSql_Restricao = Replace(sSql_Restricao, "PESTIPOPESSOA", "CES_QL_VAGA.TipoPessoa")
		
		sSql = sSql & "RES_PROC_SELETIVO.pslCodEmpresa, RES_PROC_SELETIVO.pslCodProcSeletivo, RES_PROC_SELETIVO.pslStatus"
		sSql = sSql & ", RES_PROC_SELETIVO.pslCodProcSeletivo, CES_QL_REQUISICAO_PESSOAL.NroRequisicao, CES_QL_VAGA.NroVaga"
		sSql = sSql & ", CES_QL_VAGA.CodEmpresa, CES_QL_VAGA.NroFilial, CES_QL_VAGA.CodLotacao, CES_QL_VAGA.TipoPessoa"
		sSql = sSql & " FROM "
		sSql = sSql & "("
		sSql = sSql & "RES_PROC_SELETIVO INNER JOIN CES_QL_REQUISICAO_PESSOAL ON RES_PROC_SELETIVO.pslCodProcSeletivo = CES_QL_REQUISICAO_PESSOAL.CodProcSeletivo"
		sSql = sSql & " AND RES_PROC_SELETIVO.pslCodEmpresa = CES_QL_REQUISICAO_PESSOAL.CodEmpresa"
		sSql = sSql & ") "
		sSql = sSql & "INNER JOIN CES_QL_VAGA ON CES_QL_REQUISICAO_PESSOAL.NroVaga = CES_QL_VAGA.NroVaga"
		sSql = sSql & " AND CES_QL_REQUISICAO_PESSOAL.CodEmpresa = CES_QL_VAGA.CodEmpresa"
		
		' Single quotes are doubled so the company code stays one SQL literal; numeric parameters
		' go in unquoted.
		sSql = sSql & " WHERE CES_QL_VAGA.CodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
		' Only open selection processes whose requisitions are in situations 0, 1 or 2 count as
		' open vacancies.
		sSql = sSql & " AND RES_PROC_SELETIVO.pslStatus = 0"
		sSql = sSql & " AND CES_QL_REQUISICAO_PESSOAL.Situacao IN (0,1,2)"
		sSql = sSql & sSql_Restricao
		
		RR = CR77LibLogin.HSIS.BDConexao.Execute(sSql,  , 0)
		If Not RR.EOF Then
			vResult = True
		End If
		
Trata_Sair: 
		If Not RR Is Nothing Then
			RR.Close()
		End If
		RR = Nothing
		CR_f77VagaQuadroVagasBuscaVagasAbertas = vResult
		Exit Function
		
' Errors are logged and return False, the same value as finding nothing.
Trata_Erro: 
		vErro = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "CR_f77VagaQuadroVagasBuscaVagasAbertas")
		vResult = False
		Resume Trata_Sair
		
	End Function
	
	Public Function CR_f77VagaQuadroVagasMarcaDesocupada(ByVal pCodEmpresa As String, ByVal pNroVaga As Integer) As Boolean
		
		On Error GoTo Trata_Erro
		
		' *** Define variável de erro provável
		Dim vErro As Short
		' *** Define uma variável Recordset
		Dim RR As ADODB.Recordset
		' *** Define uma variável de retorno da função
		Dim vResult As Boolean
		' *** Monta Sql Com string
		Dim sSql As String
		
		sSql = "UPDATE CES_QL_VAGA"
		' True means only that the statement ran; a vacancy number matching no row still returns
		' True.
		vResult = True
		sSql = sSql & " SET Ocupada = 0"
		sSql = sSql & " WHERE CodEmpresa='" & Replace(pCodEmpresa, "'", "''") & "'"
		sSql = sSql & " AND NroVaga=" & pNroVaga
		
		CR77LibLogin.HSIS.BDConexao.Execute(sSql,  , -1)
		
Trata_Sair: 
		RR = Nothing
		CR_f77VagaQuadroVagasMarcaDesocupada = vResult
		Exit Function
		
Trata_Erro: 
		vErro = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "MarcaVagadesocupada")
		vResult = False
		Resume Trata_Sair
		
	End Function
	
	Public Function CR_f77VagaQuadroVagasMarcaOcupada(ByVal pCodEmpresa As String, ByVal pNroVaga As Integer) As Boolean
		
		On Error GoTo Trata_Erro
		
		' *** Define variável de erro provável
		Dim vErro As Short
		' *** Define uma variável Recordset
		Dim RR As ADODB.Recordset
		' *** Define uma variável de retorno da função
		Dim vResult As Boolean
		' *** Monta Sql Com string
		Dim sSql As String
		
		sSql = "UPDATE CES_QL_VAGA"
		' True means only that the statement ran; a vacancy number matching no row still returns
		' True.
		vResult = True
		sSql = sSql & " SET Ocupada = 1"
		sSql = sSql & " WHERE CodEmpresa='" & Replace(pCodEmpresa, "'", "''") & "'"
		sSql = sSql & " AND NroVaga=" & pNroVaga
		
		CR77LibLogin.HSIS.BDConexao.Execute(sSql,  , -1)
		
Trata_Sair: 
		RR = Nothing
		CR_f77VagaQuadroVagasMarcaOcupada = vResult
		Exit Function
		
Trata_Erro: 
		vErro = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "MarcaVagaOcupada")
		vResult = False
		Resume Trata_Sair
		
	End Function
	
	Public Function CR_f77VagaQuadroVagasRequisAprov(ByVal pCodEmpresa As String) As Boolean
		
		On Error GoTo Trata_Erro
		
		' *** Define variável de erro provável
		Dim vErro As Short
		' *** Define uma variável Recordset
		Dim RR As ADODB.Recordset
		' *** Define uma variàvel para verificar se já existe RH para realizar update
		Dim vRH As String
		' *** Define uma variável de retorno da função
		Dim vResult As Boolean
		' *** Monta Sql Com string
		Dim sSql As String
		
		
		vRH = ""
		sSql = "SELECT * FROM CES_QL_REQUISICAO_PESSOAL"
		vResult = False
		sSql = sSql & " WHERE CodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
		' True when the company has at least one requisition in situation 1.
		sSql = sSql & " AND Situacao = 1"
		RR = CR77LibLogin.HSIS.BDConexao.Execute(sSql,  , 0)
		If Not RR.EOF Then
			vResult = True
		End If
		
Trata_Sair: 
		If Not RR Is Nothing Then
			RR.Close()
		End If
		RR = Nothing
		CR_f77VagaQuadroVagasRequisAprov = vResult
		Exit Function
		
Trata_Erro: 
		vErro = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "PesquisaRequisiçõesAprovadas")
		vResult = False
		
		Resume Trata_Sair
		
	End Function
	
	'UPGRADE_NOTE: pDataOcupacao foi atualizado de 'Variant/Date' para 'String'.
	Public Function CR_f77VagaQuadroVagasSetaOcupante(ByVal pCodEmpresa As String, ByVal pNroVaga As Integer, ByVal pCodPessoa As Integer, ByVal pDataOcupacao As String, Optional ByRef pNroRequisicao As Integer = 0) As Boolean
		
		On Error GoTo Trata_Erro
		
		' *** Define variável de erro provável
		Dim vErro As Short
		' *** Define uma variável Recordset
		Dim RR As ADODB.Recordset
		' *** Define uma variável competência
		Dim vCompet As Integer
		' *** Define uma variável de retorno da função
		Dim vResult As Boolean
		' *** Monta Sql Com string
		Dim sSql As String
		
		' An unparseable occupation date falls back to today, which also sets the competence to
		' the current month.
		If Not IsDate(pDataOcupacao) Then
			pDataOcupacao = Format6(Today, "dd/MM/yyyy")
		End If
		sSql = "SELECT * FROM CES_QL_VAGA_OCUPACAO"
		' Competence is the year followed by the zero-padded month as one integer, so month 3 of
		' year yyyy gives yyyy03; this must match how Competencia is stored.
		vCompet = CInt(CStr(Year(CDate(pDataOcupacao))) & Format6(Month(CDate(pDataOcupacao)), "0#"))
		vResult = True
		sSql = sSql & " WHERE CodEmpresa='" & Replace(pCodEmpresa, "'", "''") & "'"
		sSql = sSql & " AND NroVaga=" & pNroVaga
		sSql = sSql & " AND Competencia=" & vCompet
		sSql = sSql & " AND CodPessoa=" & pCodPessoa
		
		' *** Verifica Reserva de Vaga

		Select Case CR77LibLogin.HSIS.CustomID
			Case "CST0085"
				sSql = sSql & " AND NroRequisicao=" & pNroRequisicao
				' For this CustomID, a missing vacancy or requisition number returns True without
				' writing anything.
				If pNroVaga = 0 Or pNroRequisicao = 0 Then
					CR_f77VagaQuadroVagasSetaOcupante = vResult
					Exit Function
				End If
			Case Else
		End Select
		RR = CR77LibLogin.HSIS.BDConexao.Execute(sSql,  , 0)
		' One occupation row per company, vacancy, competence and person: an existing row only
		' gets its date updated, otherwise a new row is inserted.
		If RR.EOF Then
			sSql = "INSERT INTO  CES_QL_VAGA_OCUPACAO"
			sSql = sSql & "("
			sSql = sSql & "CodEmpresa"
			sSql = sSql & ",NroVaga"
			sSql = sSql & ",Competencia"
			sSql = sSql & ",CodPessoa"
			sSql = sSql & ",DataOcupacao"
			' The column list and the VALUES list must gain NroRequisicao together and in the same
			' position, or the insert fails.
			Select Case CR77LibLogin.HSIS.CustomID
				Case "CST0085"
					sSql = sSql & ",NroRequisicao"
				Case Else
			End Select
			
			sSql = sSql & ")"
			sSql = sSql & " VALUES "
			sSql = sSql & "("
			sSql = sSql & "'" & Replace(pCodEmpresa, "'", "''") & "',"
			sSql = sSql & pNroVaga & ","
			sSql = sSql & vCompet & ","
			sSql = sSql & pCodPessoa & ","
			sSql = sSql & CR77Lib.oLib.CR_FormatDataEdit(pDataOcupacao, mvarTipoBanco, "")
			Select Case CR77LibLogin.HSIS.CustomID
				Case "CST0085"
					sSql = sSql & "," & pNroRequisicao
				Case Else
			End Select
			
			sSql = sSql & ")"
		Else
			sSql = "UPDATE CES_QL_VAGA_OCUPACAO"
			sSql = sSql & " SET DataOcupacao = " & CR77Lib.oLib.CR_FormatDataEdit(pDataOcupacao, mvarTipoBanco, "")
			sSql = sSql & " WHERE CodEmpresa='" & Replace(pCodEmpresa, "'", "''") & "'"
			sSql = sSql & " AND NroVaga=" & pNroVaga
			sSql = sSql & " AND Competencia=" & vCompet
			sSql = sSql & " AND CodPessoa=" & pCodPessoa
			Select Case CR77LibLogin.HSIS.CustomID
				Case "CST0085"
					sSql = sSql & " AND NroRequisicao=" & pNroRequisicao
				Case Else
			End Select
		End If
		CR77LibLogin.HSIS.BDConexao.Execute(sSql,  , -1)
		
		' *** Fechamento de vaga via WF
		' *** Caso exista uma requisição, muda situação da requisição para 3 - Efetivada
		If pNroRequisicao > 0 Then
			sSql = "UPDATE CES_QL_REQUISICAO_PESSOAL"
			sSql = sSql & " SET Situacao = 3"
			sSql = sSql & " WHERE CodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
			sSql = sSql & " AND NroRequisicao = " & pNroRequisicao
			CR77LibLogin.HSIS.BDConexao.Execute(sSql,  , -1)
		End If
		
Trata_Sair: 
		If Not RR Is Nothing Then
			RR.Close()
		End If
		RR = Nothing
		CR_f77VagaQuadroVagasSetaOcupante = vResult
		Exit Function
		
Trata_Erro: 
		vErro = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "SetaOcupante")
		vResult = False
		Resume Trata_Sair
		
	End Function
	Public Function CR_f77VagaQuadroVagasTotal(ByVal pCodEmpresa As String, ByVal pNroFilial As Short, ByVal pCodLotacao As String, ByVal pTipoPessoa As String, ByVal pCodcargo As String, ByVal pCompet As Integer, ByRef pTotVaga As Integer) As Boolean
		
		On Error GoTo Trata_Erro
		
		' *** Define variável de erro provável
		Dim vErro As Short
		' *** Define uma variável Recordset
		Dim RR As ADODB.Recordset
		' *** Define uma variável de retorno da função
		Dim vResult As Boolean
		' *** Monta Sql Com string
		Dim sSql As String
		
		sSql = "SELECT Count (NroVaga) as Tot FROM CES_QL_VAGA, EMPRESA_DESCRITOR"
		vResult = True
		' Reset first so the caller reads 0 when the query fails.
		pTotVaga = 0
		sSql = sSql & " WHERE CodEmpresa='" & Replace(pCodEmpresa, "'", "''") & "'"
		sSql = sSql & " AND CodEmpresa = dcrCodEmpresa"
		sSql = sSql & " AND NroFilial=" & pNroFilial
		sSql = sSql & " AND CodEmpLotacao= dcrCodEmpLotac"
		sSql = sSql & " AND CodLotacao='" & Replace(pCodLotacao, "'", "''") & "'"
		sSql = sSql & " AND TipoPessoa='" & Replace(pTipoPessoa, "'", "''") & "'"
		sSql = sSql & " AND CodEmpLotacao= dcrCodEmpCargo"
		sSql = sSql & " AND CodCargo='" & Replace(pCodcargo, "'", "''") & "'"
		' A vacancy counts for pCompet when created at or before it and either still enabled or
		' disabled only later: disabled at 202405, it still counts for 202404.
		sSql = sSql & " AND CompetenciaCriacao <= " & pCompet

		' *** Retirei a cláusula onde mostra que a competencia de Criação
		' *** da vag não pode ser menor que a competencia do Quadro de Vagas
		' *** por causa do Novo Demonstrativo onde a Empresa não consegue criar as
		' *** vagas para meses futuros

		sSql = sSql & " AND (Desabilitada = 0"
		sSql = sSql & " OR CompetDesabilitacao > " & pCompet & ")"
		RR = CR77LibLogin.HSIS.BDConexao.Execute(sSql,  , 0)
		If RR.EOF Then
			vResult = False
		Else
			pTotVaga = RR.Fields("Tot").Value
		End If
		
Trata_Sair: 
		If Not RR Is Nothing Then
			RR.Close()
		End If
		RR = Nothing
		CR_f77VagaQuadroVagasTotal = vResult
		Exit Function
		
Trata_Erro: 
		vErro = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "BuscaTotalVagas")
		vResult = False
		Resume Trata_Sair
		
	End Function
	
	Public Function CR_f77VagaQuadroVagasVerifVaga(ByVal pCodEmpresa As String, ByVal pNroFilial As Short, ByVal pCodLotacao As String, ByVal pTipoPessoa As String, ByVal pCodcargo As String, ByRef pNroVaga As Integer, ByRef pNroVagasLivres As Integer) As Boolean
		
		On Error GoTo Trata_Erro
		
		' *** Define variável de erro provável
		Dim vErro As Short
		' *** Define uma variável Recordset
		Dim RR As ADODB.Recordset
		' *** Define um contador
		Dim vContador As Short
		' *** Define uma variável de retorno da função
		Dim vResult As Boolean
		' *** Monta Sql Com string
		Dim sSql As String
		
		sSql = "SELECT * FROM CES_QL_VAGA, EMPRESA_DESCRITOR"
		vResult = True
		sSql = sSql & " WHERE CodEmpresa='" & Replace(pCodEmpresa, "'", "''") & "'"
		sSql = sSql & " AND CodEmpresa = dcrCodEmpresa"
		sSql = sSql & " AND NroFilial=" & pNroFilial
		sSql = sSql & " AND CodEmpLotacao= dcrCodEmpLotac"
		sSql = sSql & " AND CodLotacao='" & Replace(pCodLotacao, "'", "''") & "'"
		sSql = sSql & " AND TipoPessoa='" & Replace(pTipoPessoa, "'", "''") & "'"
		sSql = sSql & " AND CodEmpLotacao= dcrCodEmpCargo"
		sSql = sSql & " AND CodCargo='" & Replace(pCodcargo, "'", "''") & "'"
		sSql = sSql & " AND Desabilitada = 0"
		sSql = sSql & " AND Ocupada = 0"
		RR = CR77LibLogin.HSIS.BDConexao.Execute(sSql,  , 0)
		' With no free vacancy, pNroVaga and pNroVagasLivres keep whatever the caller passed in.
		If RR.EOF Then
			vResult = False
		Else
			vContador = 0
			Do While Not RR.EOF
				vContador = vContador + 1
				' Each row overwrites pNroVaga, so it ends as the last free vacancy returned; with
				' no ORDER BY that choice is up to the database.
				pNroVaga = RR.Fields("NroVaga").Value
				RR.MoveNext()
			Loop 
			
			pNroVagasLivres = vContador
		End If
		
Trata_Sair: 
		If Not RR Is Nothing Then
			RR.Close()
		End If
		RR = Nothing
		CR_f77VagaQuadroVagasVerifVaga = vResult
		Exit Function
		
Trata_Erro: 
		vErro = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "VerificaVagaLivre")
		vResult = False
		Resume Trata_Sair
		
	End Function
	
	Public Function CR_f77VagaQuadroVagasVerifVagaEspecifica(ByVal pCodEmpresa As String, ByVal pNroFilial As Short, ByVal pCodLotacao As String, ByVal pTipoPessoa As String, ByVal pCodcargo As String, ByVal pNroVaga As Integer) As Boolean
		
		On Error GoTo Trata_Erro
		
		' *** Define variável de erro provável
		Dim vErro As Short
		' *** Define uma variável Recordset
		Dim RR As ADODB.Recordset
		' *** Define uma variável de retorno da função
		Dim vResult As Boolean
		' *** Monta Sql Com string
		Dim sSql As String
		
		' True whenever the vacancy matches these keys, whether or not it is occupied or disabled.
		sSql = "SELECT * FROM CES_QL_VAGA, EMPRESA_DESCRITOR"
		vResult = True
		sSql = sSql & " WHERE CodEmpresa='" & Replace(pCodEmpresa, "'", "''") & "'"
		sSql = sSql & " AND CodEmpresa = dcrCodEmpresa"
		sSql = sSql & " AND NroVaga=" & pNroVaga
		sSql = sSql & " AND NroFilial=" & pNroFilial
		sSql = sSql & " AND CodEmpLotacao= dcrCodEmpLotac"
		sSql = sSql & " AND CodLotacao='" & Replace(pCodLotacao, "'", "''") & "'"
		sSql = sSql & " AND TipoPessoa='" & Replace(pTipoPessoa, "'", "''") & "'"
		sSql = sSql & " AND CodEmpCargo= dcrCodEmpCargo"
		sSql = sSql & " AND CodCargo='" & Replace(pCodcargo, "'", "''") & "'"
		RR = CR77LibLogin.HSIS.BDConexao.Execute(sSql,  , 0)
		If RR.EOF Then
			vResult = False
		End If
		
Trata_Sair: 
		If Not RR Is Nothing Then
			RR.Close()
		End If
		RR = Nothing
		CR_f77VagaQuadroVagasVerifVagaEspecifica = vResult
		Exit Function
		
Trata_Erro: 
		vErro = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "VerificaVagaEspecífica")
		vResult = False
		Resume Trata_Sair
		
	End Function
	
	Public Function CR_f77VerifAtestados(ByVal pCodPessoa As Integer, ByVal pCodTipoAfast As String, ByVal pDtIniAfastAtual As String, ByVal pDtFimAfastAtual As String, ByVal pCodCID As String, ByRef pTipoRetorno As Short, ByRef pDenMensRetorno As String) As Boolean
		' *** Executa operações do sql
		Dim rcBusca As ADODB.Recordset
		
		On Error GoTo Trata_Erro
		
		' *** Define variável de erro provável
		Dim vErro As Short
		' *** Monta Sql Com string
		Dim sSql As String
		' *** Variável de data de 60 dias antes do afastamento atual
		Dim vDataDe60Dias As String
		' *** Variável totalizadora de dias do atestado atual
		Dim vDiasAtestadoAtual As Short
		' *** Variável totalizadora de dias dos atestados já normatizados
		Dim vDiasAtestados As Short
		' *** Variável com opção da reserva do afastamento
		Dim vReserva As String
		' *** Define uma variável de retorno da função
		Dim vResult As Boolean
		
		sSql = ""
		' *** Pegar data com menos 60 dias
		vDataDe60Dias = CStr(DateAdd6("d", -60, CDate(pDtIniAfastAtual)))
		vReserva = ""
		vResult = False
		pDenMensRetorno = ""
		' *** Verificação do Atestado Atual caso não tenha sido informado a data final do atestado
		If Not IsDate6(pDtFimAfastAtual) Then
			' *** Afastamento atual sem data fim informada
			pTipoRetorno = 1
			' With no end date the result is True with code 1 and history is never read.
			vResult = True
		Else
			' *** Calcular dias de afastamento atual
			vDiasAtestadoAtual = CShort(DateDiff6("d", CDate(pDtIniAfastAtual), CDate(pDtFimAfastAtual)) + 1)
			
			' *** Inserido extra para colocar limite de 15 dias para atestado de 24 horas caso seja superior
			'    a data 01/03/2015. Isso porque tem valida da a reforma trabalhita que permite este limite
			If DateDiff6("d", CDate(pDtIniAfastAtual), Format6("01/03/2015", "dd/mm/yyyy")) > 0 Then
				If vDiasAtestadoAtual > 15 Then
					pTipoRetorno = 2
					pDenMensRetorno = "Afastamento atual superior a 15 dias."
					vResult = True
					GoTo Trata_Sair
				End If
			Else
				If vDiasAtestadoAtual > 30 Then
					pTipoRetorno = 2
					pDenMensRetorno = "Afastamento atual superior a 30 dias."
					vResult = True
					GoTo Trata_Sair
				End If
			End If
			
			' The running total starts with the current note's own days, so the query below leaves
			' out the row sharing its start date to avoid counting it twice.
			vDiasAtestados = vDiasAtestadoAtual
			pTipoRetorno = 0
			sSql = "SELECT * FROM HIST_AFASTAMENTO"
			sSql = sSql & " WHERE hafCodPessoa=" & pCodPessoa
			' *** Como se trata apenas de atestado, este deverá ser o código
			sSql = sSql & " AND (hafTipoAfastamento = '07' OR hafTipoAfastamento = '08')"
			' Strictly after the date 60 days before the current start, so a note starting exactly
			' 60 days earlier is left out.
			sSql = sSql & " AND hafDataInicioAfast > " & CR77Lib.oLib.CR_FormatData(vDataDe60Dias, CR77LibLogin.HSIS.BDClasse)
			sSql = sSql & " AND hafDataInicioAfast <> " & CR77Lib.oLib.CR_FormatData(pDtIniAfastAtual, CR77LibLogin.HSIS.BDClasse)
			sSql = sSql & " ORDER BY hafDataInicioAfast ASC"
			' *** Executa o SQL em Afastamentos
			rcBusca = CR77LibLogin.HSIS.BDConexao.Execute(sSql,  , 0)
			If rcBusca.EOF Then
				vResult = False
			Else
				' *** Existe um atestado nos últimos 60 dias
				Do While Not rcBusca.EOF
					vReserva = "" & rcBusca.Fields("hafReserva").Value
					' First pass counts only prior notes whose reserve code shares its first three
					' characters with pCodCID; with a blank CID every prior note counts.
					If (Trim(pCodCID) <> "" And Left(pCodCID, 3) = Left(vReserva, 3)) Or Trim(pCodCID) = "" Then
						If Not IsDate6(rcBusca.Fields("hafDataRetorno").Value) Then
							If Trim(pCodCID) <> "" Then
								pTipoRetorno = 3
							Else
								pTipoRetorno = 4
							End If
							' A prior note with no return date has no length to add, so the total
							' is set to 999 to force it past 15 and the loop stops with code 3
							' (CID given) or 4 (blank CID).
							vDiasAtestados = 999
							Exit Do
						End If
						vDiasAtestadoAtual = CShort(DateDiff6("d", rcBusca.Fields("hafDataInicioAfast").Value, rcBusca.Fields("hafDataRetorno").Value) + 1)
						If vDiasAtestadoAtual > 15 Then
							If Trim(pCodCID) <> "" Then
								pTipoRetorno = 5
							Else
								pTipoRetorno = 6
							End If
							' *** Coloco 999, apenas para que quebre a condição e consiga extrapolar os 15
							' *** (fica melhor estruturado este entendimento de que já existe um estouro de 15 dias
							' *** para não dar entendimento de que foi selecionado apenas 1 dia e este estourou)
							vDiasAtestados = 999
							Exit Do
						End If
						vDiasAtestados = vDiasAtestados + vDiasAtestadoAtual
					End If
					rcBusca.MoveNext()
				Loop 
				' Worked total: current 5 days plus matching prior notes of 8 and 4 days gives 17,
				' over 15, so the result is True with code 7 (CID given) or 8 (blank CID).
				If vDiasAtestados > 15 Then
					vResult = True
					If pTipoRetorno = 0 Then
						If Trim(pCodCID) <> "" Then
							pTipoRetorno = 7
						Else
							pTipoRetorno = 8
						End If
					End If
				Else
					' At or under 15 with a blank CID, the result stays False and code 0; only a
					' given CID goes on to the second pass.
					If Trim(pCodCID) = "" Then
						GoTo Trata_Sair
					End If
					' *** Verífico atestado já selecionado
					vDiasAtestadoAtual = CShort(DateDiff6("d", CDate(pDtIniAfastAtual), CDate(pDtFimAfastAtual)) + 1)
					vDiasAtestados = vDiasAtestadoAtual
					pTipoRetorno = 0
					' *** Executa o SQL pela segunda vez em Afastamentos
					rcBusca.Close()
					rcBusca = Nothing
					rcBusca = CR77LibLogin.HSIS.BDConexao.Execute(sSql,  , 0)
					If rcBusca.EOF Then
						vResult = False
					Else
						' *** Existe um atestado nos últimos 60 dias
						Do While Not rcBusca.EOF
							vReserva = "" & rcBusca.Fields("hafReserva").Value
							If Not IsDate6(rcBusca.Fields("hafDataRetorno").Value) Then
								vDiasAtestados = 999
								Exit Do
							End If
							vDiasAtestadoAtual = CShort(DateDiff6("d", rcBusca.Fields("hafDataInicioAfast").Value, rcBusca.Fields("hafDataRetorno").Value) + 1)
							vDiasAtestados = vDiasAtestados + vDiasAtestadoAtual
							rcBusca.MoveNext()
						Loop 
						If vDiasAtestados > 15 Then
							vResult = True
							If pTipoRetorno = 0 Then
								pTipoRetorno = 9
							End If
						Else
							vResult = False
						End If
					End If
				End If
				
			End If
		End If
		
Trata_Sair: 
		If Not rcBusca Is Nothing Then
			rcBusca.Close()
		End If
		rcBusca = Nothing
		CR_f77VerifAtestados = vResult
		Exit Function
		
Trata_Erro: 
		vErro = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Verifica Atestados", 1)
		Resume Trata_Sair
		
	End Function
End Class
