' Helpers that read or write single records through the shared ADODB connection
' CR77LibLogin.ZENTATRA.BDConexao, building each SQL statement by string concatenation. Most
' methods follow one pattern: build the query, execute it, test EOF, read a field, then fall
' through to a cleanup label that closes the recordset and sets it to Nothing. Errors jump to a
' handler that usually reports through CR77Lib.oErr and resumes at that cleanup label, so the
' caller gets an empty string, zero or False. Text arguments have single quotes doubled before
' they go into the SQL, while numeric arguments are inserted as they are. CR_fBuscaEmpNome,
' CR_fBuscaValorPassagem and CR_fBuscaRI also write their results into class or CRObsoletas
' fields, so callers must run them before reading those fields.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports ADODB
Imports VBLibrary.VB6Methods
Imports VBLibrary.VB6VariantMethods

Partial Friend Class o77CRLib

#Region "Propriedades"      'local variable(s) to hold property value(s)
#End Region

	''' <summary>
	''' Inserts or updates the SITUACAO_PESSOA row keyed by person and start date. A SELECT first
	''' checks whether the row exists: if not, an INSERT stores the start date, end date and
	''' situation code; if it does, an UPDATE changes only the end date and the code. Returns True
	''' once the write has run, and False if the error handler falls through.
	''' </summary>
	Public Function CR_fAlteraSituacao(ByVal pCodPessoa As Integer, ByVal pDtIni As String, ByVal pDtFim As String, ByVal pSit As String) As Boolean
		
        Dim lLinha As String = ""
        Dim rsSit As ADODB.Recordset
		
        On Error GoTo CR_fAlteraSituacao_Erro
		
		'Verifica se já existe a situação neste perídoo
		lLinha = "SELECT * FROM SITUACAO_PESSOA  "
        lLinha = lLinha & " WHERE sitCodPessoa=" & pCodPessoa
		' The lookup and the UPDATE filter format the start date with CR_FormatData, while the
		' stored values use CR_FormatDataEdit. Both are passed mvarTipoBanco so the date literal
		' suits the database in use.
		lLinha = lLinha & " AND sitDataInicio=" & CR77Lib.oLib.CR_FormatData(pDtIni, mvarTipoBanco)
		rsSit = CR77LibLogin.ZENTATRA.BDConexao.Execute(lLinha, , 0)
		If rsSit.EOF() = True Then
			lLinha = "INSERT INTO SITUACAO_PESSOA"
			lLinha = lLinha & "(sitCodPessoa,sitDatainicio,sitDataFim,sitCodSituacao)"
            lLinha = lLinha & " VALUES ("
            lLinha = lLinha & pCodPessoa & ","
            lLinha = lLinha & CR77Lib.oLib.CR_FormatDataEdit(pDtIni, mvarTipoBanco, "") & ","
            lLinha = lLinha & CR77Lib.oLib.CR_FormatDataEdit(pDtFim, mvarTipoBanco, "") & ","
            lLinha = lLinha & "'" & Replace(pSit, "'", "''") & "')"
		Else
' Target of the Resume in the handler. When CR_TrataErros returns 4, execution continues here,
' rebuilds lLinha as the UPDATE and executes it, so a failed statement turns into an update of the
' existing row.
CR_fAlteraSituacao_Atualiza:
			lLinha = "UPDATE SITUACAO_PESSOA"
            lLinha = lLinha & " SET sitDataFim = " & CR77Lib.oLib.CR_FormatDataEdit(pDtFim, mvarTipoBanco, "") & ","
            lLinha = lLinha & " sitCodSituacao = '" & Replace(pSit, "'", "''") & "'"
            lLinha = lLinha & " WHERE sitCodPessoa=" & pCodPessoa
			lLinha = lLinha & " AND sitDataInicio=" & CR77Lib.oLib.CR_FormatData(pDtIni, mvarTipoBanco)
		End If
		CR77LibLogin.ZENTATRA.BDConexao.Execute(lLinha)
		
		CR_fAlteraSituacao = True
		
CR_fAlteraSituacao_Resume: 
		' rsSit is still Nothing if the SELECT failed before assignment, so the check avoids
		' calling Close on Nothing.
		If Not rsSit Is Nothing Then rsSit.Close()
		rsSit = Nothing
		Exit Function
CR_fAlteraSituacao_Erro: 
		Dim errval As Short
		errval = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Atualiza Situação")
		' Any other return value leaves the function with False, and the statement is not retried.
		If errval = 4 Then
			Resume CR_fAlteraSituacao_Atualiza
		End If
		CR_fAlteraSituacao = False
		
		Resume CR_fAlteraSituacao_Resume
		
	End Function


	''' <summary>
	''' Returns the denomination of a concept in category pEscala. With pPontos = -1 it looks up the
	''' concept by code pCdConc. Otherwise it scans every concept in the category, ordered by code,
	''' and returns the first one whose range contains pPontos. Returns an empty string when nothing
	''' matches or on error.
	''' </summary>
	Public Function CR_fBuscaConceito(ByVal pPontos As Integer, ByVal pCdConc As String, ByVal pEscala As Short) As String
		
		Dim rsCon As ADODB.Recordset
		Dim lLinha As String = ""
		Dim erro As Short
		Dim Val01, Val02 As Double
		
		On Error GoTo Erro_Busca_Conceito
		
		'Inicializa o Retorno
		CR_fBuscaConceito = ""
		
		'Verifica se existe informação
		lLinha = "SELECT * FROM TRN_CONCEITO"
		' -1 is the sentinel that selects lookup by code instead of lookup by score.
		If pPontos = -1 Then
			lLinha = lLinha & " WHERE conCodConceito='" & Replace(pCdConc, "'", "''") & "'"
			lLinha = lLinha & " AND conCategoria=" & pEscala
		Else 
			lLinha = lLinha & " WHERE conCategoria=" & pEscala
		End If
		lLinha = lLinha & " ORDER BY conCodConceito ASC"
		
		'Executa o SQL
		rsCon = CR77LibLogin.ZENTATRA.BDConexao.Execute(lLinha, , 0)
		
		If rsCon.EOF Then
			'Nenhum Registro
		Else 
			
			If pPontos <> -1 Then 
                'Varre o RS
				Do While rsCon.EOF = False
                    Val01 = CR77Lib.oLib.CR_fFormataValor(rsCon.Fields("conNotaMinima").Value)
                    Val02 = CR77Lib.oLib.CR_fFormataValor(rsCon.Fields("conNotaMaxima").Value)

					
					' Both bounds are exclusive, and a maximum of 0 means there is no upper bound.
					' Example with rows (0,50,C), (50,80,B) and (80,0,A): a score of 60 gives B
					' and 90 gives A, but exactly 50 matches neither C nor B and returns an empty
					' string. Rows are ordered by code, not by minimum, so when ranges overlap the
					' lowest code wins.
					If Val01 < pPontos Then 
						If Val02 > pPontos Or Val02 = 0 Then 
							CR_fBuscaConceito = rsCon.Fields("conDenominacao").Value
							Exit Do
						End If
					End If
					
					'Vai para o próximo registro
					rsCon.MoveNext()
				Loop 
			Else
                'Pega a primeira por ordem
                CR_fBuscaConceito = rsCon.Fields("conDenominacao").Value
			End If
		End If

		
Erro_Busca_Conceito_Resume: 
		'Fecha recordset
		If rsCon Is Nothing = False Then rsCon.Close()
		rsCon = Nothing
		Exit Function
Erro_Busca_Conceito: 
		erro = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Conceitos")
		CR_fBuscaConceito = ""
		Resume Erro_Busca_Conceito_Resume
		
	End Function


    ''' <summary>
    ''' Returns the CPF field of the person, or an empty string when there is no PESSOA_FISICA row
    ''' or the query fails.
    ''' </summary>
    Public Function CR_fBuscaCPF(CodPessoa As Integer) As String
        Dim strSQL As String = ""
        Dim rsCPF As ADODB.Recordset

        On Error GoTo CPF_Erro

        strSQL = "SELECT pfiCPFNumeroDigito FROM PESSOA_FISICA " & _
                 "WHERE pfiCodPessoa = " & CodPessoa

        rsCPF = CR77LibLogin.ZENTATRA.BDConexao.Execute(strSQL, , 0)

        If Not rsCPF.EOF Then
            CR_fBuscaCPF = (rsCPF("pfiCPFNumeroDigito").Value)
        Else
            CR_fBuscaCPF = ""
        End If

        strSQL = ""

CPF_Prox:
        If Not rsCPF Is Nothing Then rsCPF.Close()
        rsCPF = Nothing
        Exit Function

CPF_Erro:
        Dim iErr As Short
        iErr = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Busca CPF")
        CR_fBuscaCPF = ""
        Resume CPF_Prox
    End Function
    ''' <summary>
    ''' Returns the CPF of dependent pNroDep of the person. The result starts as an empty string,
    ''' and the handler just resumes at cleanup without reporting, so errors also give an empty
    ''' string.
    ''' </summary>
    Public Function CR_fBuscaCPFDependente(ByVal pCodPessoa As Integer, ByVal pNroDep As Short) As String
        On Error GoTo Tratar_Erro

        Dim lLinha As String = ""
        '\ Inicializa o Retorno
        CR_fBuscaCPFDependente = ""

        '\ Bloco para fazer a consulta
        lLinha = "SELECT * FROM DEPENDENTE "
        lLinha = lLinha & " WHERE depCodPessoa=" & pCodPessoa
        lLinha = lLinha & " AND depNroDepend=" & pNroDep

        '\ Executa o SQL
        Dim rsDep As ADODB.Recordset
        rsDep = CR77LibLogin.ZENTATRA.BDConexao.Execute(lLinha, , 0)

        If Not (rsDep.EOF) Then
            '\ Preenche Variável
            CR_fBuscaCPFDependente = rsDep.Fields("depCPFNumeroDigito").Value
        End If

Tratar_Erro_Resume:
        ' rsDep is declared after On Error and stays Nothing if Execute fails, which is why Close
        ' is guarded.
        If Not rsDep Is Nothing Then rsDep.Close()
        rsDep = Nothing
        Exit Function

Tratar_Erro:
        Resume Tratar_Erro_Resume

    End Function

    ''' <summary>
    ''' Returns the company's legal name and also stores the name, license count and station count
    ''' in the class fields. Because of On Error Resume Next, a failed statement is skipped and does
    ''' not abort the function.
    ''' </summary>
    Public Function CR_fBuscaEmpNome(ByVal pCodEmp As String) As String
        Dim rsEmp As ADODB.Recordset

        Dim strSQL As String = ""

        On Error Resume Next

        ' The counts are reset before the query so that values from an earlier company do not
        ' survive a miss. mvarEmpNome is not reset and keeps its earlier value when no row is
        ' found.
        mvarNrolicenca = 0
        mvarNroEstacoes = 0

        CR_fBuscaEmpNome = ""

        'Verifica se existe informação
        strSQL = "SELECT * FROM " & mvarEsquema & "EMPRESA "
        strSQL = strSQL & " WHERE empCodEmpresa = '" & Replace(pCodEmp, "'", "''") & "'"
        rsEmp = CR77LibLogin.ZENTATRA.BDConexao.Execute(strSQL, , 0)

        If rsEmp.EOF() Then
            'Não deu em nada
        Else
            CR_fBuscaEmpNome = rsEmp.Fields("empRazaoSocial").Value
            mvarEmpNome = rsEmp.Fields("empRazaoSocial").Value
            mvarNrolicenca = rsEmp.Fields("empNroLicenca").Value
            mvarNroEstacoes = rsEmp.Fields("empNroEstacoes").Value
        End If
        rsEmp.Close()
        rsEmp = Nothing

    End Function

    ''' <summary>
    ''' Like CR_fBuscaEmpNome but returns the trade name, uses no schema prefix and touches no class
    ''' fields.
    ''' </summary>
    Public Function CR_fBuscaEmpNomeFantasia(ByVal pCodEmp As String) As String
        Dim rsEmp As ADODB.Recordset

        Dim strSQL As String = ""

        On Error Resume Next

        'Verifica se existe informação
        strSQL = "SELECT * FROM EMPRESA WHERE empCodEmpresa = '" & Replace(pCodEmp, "'", "''") & "' "
        rsEmp = CR77LibLogin.ZENTATRA.BDConexao.Execute(strSQL, , 0)

        If rsEmp.EOF() Then
            CR_fBuscaEmpNomeFantasia = ""
        Else
            CR_fBuscaEmpNomeFantasia = rsEmp.Fields("empNomeFantasia").Value
        End If
        rsEmp.Close()
        rsEmp = Nothing

    End Function


    ''' <summary>
    ''' Sums FICHAFINANC_DETALHE entries of one person and rubric p4 over a range of competences,
    ''' which are integers of the form year followed by two-digit month. p1 is the end date. p2
    ''' either carries an explicit start date after an "@" or is a secondary payroll type filter
    ''' used with characteristic P3. P6 is the number of months when no start date is given. P5 = 0
    ''' returns the reference sum, and any other P5 returns the monetary sum.
    ''' </summary>
    Public Function CR_fBuscaFaltas(ByVal pCodPess As Integer, _
                                  ByVal P6 As Short, _
                                  ByVal P5 As Short, _
                                  ByVal p4 As Short, _
                                  ByVal P3 As String, _
                                  ByVal p2 As String, _
                                  ByVal p1 As String) As Double
        Dim rsFic As ADODB.Recordset
        Dim strSQL As String = ""
        Dim Comp01, Comp02 As Integer
        Dim Data01, Data02 As String
        Dim Val01 As Double
        Dim erro As Short


        On Error GoTo Erro_Busca_Faltas

        ' An invalid end date shows message 22 and returns 0 through the Busca_Faltas_DataInvalida
        ' label, without running any query.
        If Not (IsDate6(p1)) Then
            erro = CR77Lib.oErr.CR_Msg(22, 16, "Busca Faltas Acumuladas")
            GoTo Busca_Faltas_DataInvalida
        End If

        Data02 = p1
        ' The year and zero-padded month are concatenated, then converted to an integer so the
        ' value can be compared with finDataCompet. Example: year Y and month 7 give Y*100+7.
        Comp02 = CInt(CStr(Year(CDate(Data02))) & Format6(Month(CDate(Data02)), "0#", 0, 0))
        ' With an "@" prefix, the last 10 characters are taken as the start date. p2 is then
        ' cleared so the secondary payroll filter below is skipped.
        If Microsoft.VisualBasic.Left(p2, 1) = "@" Then
            Data01 = Microsoft.VisualBasic.Right(p2, 10)
            Comp01 = CInt(CStr(Year(CDate(Data01))) & Format6(Month(CDate(Data01)), "0#", 0, 0))
            p2 = ""
        Else
            ' Goes back P6-1 months so the window holds P6 competences, the end month included.
            ' Example: a March end date with P6 = 3 starts in January of the same year, and P6 = 1
            ' covers only the end month.
            Data01 = DateAdd6("m", (P6 * -1) + 1, CDate(Data02))
            Comp01 = CInt(CStr(Year(CDate(Data01))) & Format6(Month(CDate(Data01)), "0#", 0, 0))
        End If
        ' Selects para buscar eventos em Fichas Financeiras
        strSQL = "SELECT sum(finValorReferencia) as SR, Sum(finValorMonetario) As SV"
        strSQL = strSQL & " FROM FICHAFINANC_DETALHE WHERE "
        strSQL = strSQL & " finCodPessoa=" & pCodPess
        strSQL = strSQL & " AND finDataCompet >= " & Comp01
        strSQL = strSQL & " AND finDataCompet <= " & Comp02
        'Por Tipo de Folha Secundário
        If Trim(p2) <> "" Then
            ' A blank P3 becomes "0" so the finCaracFolha condition always has a value.
            If Trim(P3) = "" Then P3 = 0
            strSQL = strSQL & " AND finTipoFolhaSecund='" & Replace(p2, "'", "''") & "'"
            strSQL = strSQL & " AND finCaracFolha=" & P3
        End If
        ' Por código de Rubrica
        strSQL = strSQL & " AND finCodigoRubrica=" & p4

        Val01 = 0
        ' Executa a query
        rsFic = CR77LibLogin.ZENTATRA.BDConexao.Execute(strSQL, , 0)

        If Not rsFic.EOF Then
            ' Carrega valores de UPS
            If P5 = 0 Then
                ' SUM returns one row even when nothing matches, and its value is then Null.
                ' Prefixing "0" turns that Null into "0", so the result is 0. A real sum only
                ' gains a leading zero.
                Val01 = CR77Lib.oLib.CR_fFormataValor(0 & rsFic.Fields("SR").Value)
            Else
                Val01 = CR77Lib.oLib.CR_fFormataValor(0 & rsFic.Fields("sV").Value)
            End If


        End If
        'Retorna o valor
        CR_fBuscaFaltas = Val01
        

Erro_Busca_Faltas_Resume:
        ' Encerra recordsets abertos localmente
        If Not (rsFic Is Nothing) Then rsFic.Close()
        rsFic = Nothing
        Exit Function
Erro_Busca_Faltas:
        erro = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Busca Faltas Acumuladas")
        Resume Erro_Busca_Faltas_Resume
' Reached only by GoTo from the date check. It jumps to cleanup, where rsFic is still Nothing.
Busca_Faltas_DataInvalida:
        CR_fBuscaFaltas = 0
        GoTo Erro_Busca_Faltas_Resume


    End Function

    ''' <summary>
    ''' Looks for the start dates of payroll headers in competence pCompet whose secondary payroll
    ''' type maps to tflTipoFolha = 1, ordered by date. The first date goes into pFeriaUm and the
    ''' second into pFeriaDois, and any later dates are ignored. Returns True only when at least two
    ''' headers exist: with one header pFeriaUm is filled but the result is False.
    ''' </summary>
    Public Function CR_fBuscaFeriasCompet(ByVal pCodPess As Integer, _
                                       ByVal pCompet As Integer, _
                                       ByRef pFeriaUm As String, _
                                       ByRef pFeriaDois As String) As Boolean


        Dim rsFic As ADODB.Recordset
        Dim strSQL As String = ""
        Dim erro As Short
        On Error GoTo Erro_Busca_FeriasCompet

        strSQL = "SELECT fihDtInicVigencia"
        CR_fBuscaFeriasCompet = False

        'Inicializa o retorno
        pFeriaUm = ""
        pFeriaDois = ""

        'Verifica se existe informação
        strSQL = strSQL & " FROM FICHAFINANC_HEADER, TIPOFOLHA WHERE "
        strSQL = strSQL & " fihCodPessoa=" & pCodPess
        strSQL = strSQL & " AND fihDataCompet = " & pCompet
        strSQL = strSQL & " AND fihTipoFolhaSecund = tflCodFolha"
        strSQL = strSQL & " AND tflTipoFolha = 1"
        strSQL = strSQL & " ORDER BY fihDtInicVigencia"
        
        rsFic = CR77LibLogin.ZENTATRA.BDConexao.Execute(strSQL, , 0)
        
        Dim ctFer As Short

        If rsFic.EOF() Then
            'Nenhum Registro
        Else
            
            ctFer = 0

            Do While rsFic.EOF = False
                ctFer = ctFer + 1
                If ctFer = 1 Then
                    ' Primeira Pagemanto
                    pFeriaUm = rsFic.Fields("fihDtInicVigencia").Value
                ElseIf ctFer = 2 Then 
                    'Segundo Pagemento
                    pFeriaDois = rsFic.Fields("fihDtInicVigencia").Value
                End If


                rsFic.MoveNext()
            Loop
            
            If ctFer > 1 Then
                CR_fBuscaFeriasCompet = True
            End If

        End If
        

Erro_Busca_FeriasCompet_Resume: 
        If rsFic Is Nothing = False Then rsFic.Close()
        rsFic = Nothing
        Exit Function
Erro_Busca_FeriasCompet: 
        erro = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Busca Férias na Competência")
        CR_fBuscaFeriasCompet = False
        Resume Erro_Busca_FeriasCompet_Resume


    End Function


    ''' <summary>
    ''' Returns the trimmed education level of the person, or an empty string. Errors are shown
    ''' through CR_ExibeErros with code 16 instead of CR_TrataErros.
    ''' </summary>
    Public Function CR_fBuscaGrauInstr(CodPessoa As Integer) As String
        Dim strSQL As String = ""
        Dim rsGrInstr As ADODB.Recordset

        On Error GoTo GrauInstr_Erro


        strSQL = "SELECT pfiGrauInstrucao FROM PESSOA_FISICA " & _
                 "WHERE pfiCodPessoa = " & CodPessoa

        rsGrInstr = CR77LibLogin.ZENTATRA.BDConexao.Execute(strSQL, , 0)
        If Not rsGrInstr.EOF Then
            CR_fBuscaGrauInstr = Trim(CStr(rsGrInstr("pfiGrauInstrucao").Value))
        Else
            CR_fBuscaGrauInstr = ""
        End If

        strSQL = ""

GrauInstr_Prox:
        If Not rsGrInstr Is Nothing Then rsGrInstr.Close()
        rsGrInstr = Nothing
        Exit Function

GrauInstr_Erro:
        Dim iErr As Short
        iErr = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Grau Instrução", 0)
        CR_fBuscaGrauInstr = ""
        Resume GrauInstr_Prox
    End Function

    Public Function CR_fBuscaPIS(ByVal CodPessoa As Integer) As String
        Dim strSQL As String = ""
        Dim rsPIS As ADODB.Recordset

        On Error GoTo PIS_Erro


        strSQL = "SELECT pfiPISNumeroDigito FROM PESSOA_FISICA " & _
                 "WHERE pfiCodPessoa = " & CodPessoa

        rsPIS = CR77LibLogin.ZENTATRA.BDConexao.Execute(strSQL, , 0)

        If Not rsPIS.EOF Then
            ' Concatenating with "" makes a Null field give an empty string instead of failing the
            ' assignment.
            CR_fBuscaPIS = "" & (rsPIS("pfiPISNumeroDigito").Value)
        Else
            CR_fBuscaPIS = ""
        End If

        strSQL = ""

PIS_Prox:
        If Not rsPIS Is Nothing Then rsPIS.Close()
        rsPIS = Nothing
        Exit Function

PIS_Erro:
        Dim iErr As Short
        iErr = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Busca PIS")
        CR_fBuscaPIS = ""
        Resume PIS_Prox
    End Function

    ''' <summary>
    ''' Returns the identity document number of the person. Errors are shown through CR_ExibeErros,
    ''' as in CR_fBuscaGrauInstr.
    ''' </summary>
    Public Function CR_fBuscaRG(CodPessoa As Integer) As String
        Dim strSQL As String = ""
        Dim rsRG As ADODB.Recordset

        On Error GoTo RG_Erro


        strSQL = "SELECT pfiDINumero FROM PESSOA_FISICA " & _
                 "WHERE pfiCodPessoa = " & CodPessoa

        rsRG = CR77LibLogin.ZENTATRA.BDConexao.Execute(strSQL, , 0)

        If Not rsRG.EOF Then
            CR_fBuscaRG = (rsRG("pfiDINumero").Value)
        Else
            CR_fBuscaRG = ""
        End If

        strSQL = ""

RG_Prox:
        If Not rsRG Is Nothing Then rsRG.Close()
        rsRG = Nothing
        Exit Function

RG_Erro:
        Dim iErr As Short
        iErr = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca RG", 0)
        CR_fBuscaRG = ""
        Resume RG_Prox
    End Function

    ''' <summary>
    ''' Looks up a REGINTERNO code and returns the number that starts at its third character. It
    ''' also sets CRObsoletas.I_iRITipo to the entry's data type. Example: a code "XY12" gives 12,
    ''' and "XYAB" gives 0 because Val stops at the first non-digit. A missing entry or an error
    ''' sets both the result and I_iRITipo to -1.
    ''' </summary>
    Public Function CR_fBuscaRI(pLexeme As String) As Short
        Dim rsRegInt As ADODB.Recordset
        Dim sSQL As String = ""

        On Error GoTo BuscaRI_Erro

        sSQL = "SELECT * FROM REGINTERNO "
        sSQL = sSQL + " WHERE rgiCodigo='" + Replace(pLexeme, "'", "''") + "'"
        rsRegInt = CR77LibLogin.ZENTATRA.BDConexao.Execute(sSQL, , 0)

        If rsRegInt.EOF Then
            CR_fBuscaRI = -1
            CRObsoletas.I_iRITipo = -1
        Else
            CR_fBuscaRI = Val(Mid(rsRegInt.Fields("rgiCodigo").Value, 3))
            CRObsoletas.I_iRITipo = Val(rsRegInt.Fields("rgiTipoDado").Value)
        End If
BuscaRI_Proxi:
        If Not rsRegInt Is Nothing Then rsRegInt.Close()
        rsRegInt = Nothing
        Exit Function
BuscaRI_Erro:
        CR_fBuscaRI = -1
        CRObsoletas.I_iRITipo = -1
        Resume BuscaRI_Proxi
    End Function

    ''' <summary>
    ''' Loads the most recent passenger fare for the line into mvarValorPassagem, taken from the
    ''' first row when sorted by price date descending. Returns True whenever the query ran,
    ''' including when the value is 0 because the line has no fares. On error it returns False and
    ''' leaves mvarValorPassagem unchanged.
    ''' </summary>
    Public Function CR_fBuscaValorPassagem(ByVal pCodLinha As String) As Boolean


        Dim rsLin As ADODB.Recordset
        Dim lLinha As String = ""
        Dim erro As Short

        On Error GoTo Erro_ValorPassagem

        CR_fBuscaValorPassagem = False

        'Verifica se existe informação
        lLinha = "SELECT * FROM LINHA_PRECO WHERE lprCodLinha = '" & Replace(pCodLinha, "'", "''") & "'"
        lLinha = lLinha & " ORDER BY lprDataPreco DESC"

        rsLin = CR77LibLogin.ZENTATRA.BDConexao.Execute(lLinha, , 0)

        If rsLin.EOF Then
            'Nenhum Registro.. Retorna 0
            mvarValorPassagem = 0
        Else
            'Já tem valor inserido
            mvarValorPassagem = CR77Lib.oLib.CR_fFormataValor(rsLin.Fields("lprValorPassagem").Value)

        End If

        CR_fBuscaValorPassagem = True

CR_fBuscaValorPassagem_Resume: 

        If rsLin Is Nothing = False Then rsLin.Close()
        rsLin = Nothing
        Exit Function
Erro_ValorPassagem: 
        erro = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Busca Valor Passagem")
        CR_fBuscaValorPassagem = False
        Resume CR_fBuscaValorPassagem_Resume
        
    End Function


	''' <summary>
	''' True when FILIAL has no rows. The count query should always return one row, so the EOF
	''' branch only covers an unexpected empty result. Any error also gives True, with no message.
	''' </summary>
	Public Function CR_fCadFilialVazio() As Boolean
		
		Dim rsFil As ADODB.Recordset
		Dim lLinha As String = ""
		
		On Error GoTo Erro_Cad_Filial_Vazio
		
		lLinha = "SELECT Count(filNroFilial) as C FROM FILIAL "
		
		rsFil = CR77LibLogin.ZENTATRA.BDConexao.Execute(lLinha, , 0)
		
		CR_fCadFilialVazio = False
		
		If rsFil.EOF() Then 
			'Se não houver nada está caindo fora (True)
			CR_fCadFilialVazio = True
		Else
			If rsFil.Fields("c").Value = 0 Then
				CR_fCadFilialVazio = True
			Else
				CR_fCadFilialVazio = False
			End If
		End If
		
		
Erro_Cad_Filial_Vazio_Resume: 
		If rsFil Is Nothing = False Then rsFil.Close()
		rsFil = Nothing
		Exit Function
Erro_Cad_Filial_Vazio: 
		CR_fCadFilialVazio = True
		Resume Erro_Cad_Filial_Vazio_Resume
		
	End Function


	''' <summary>
	''' Checks whether a salary table exists for the company, table code and union. A blank pSind
	''' skips the query and counts as not found.
	''' </summary>
	Public Function CR_fChecaSindTabSal(ByVal pEmp As String, ByVal pCodTab As String, ByVal pSind As String) As Short
		
		Dim rsTab As ADODB.Recordset
        Dim lLinha As String = ""
		
		On Error GoTo ChecaSindTabSal_Erro
		
		Dim bFlg As Boolean
		bFlg = False
		
		If Trim(pSind) = "" Then
			'Se estiver vazio é porque está desmarcado (False)
		Else
			'\ Bloco para fazer a consulta
			lLinha = "SELECT * FROM TABELA_SALARIAL "
            lLinha = lLinha & " WHERE tbsCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
			lLinha = lLinha & " AND tbsCodTabela = '" & Replace(pCodTab, "'", "''") & "'"
			lLinha = lLinha & " AND tbsCodSindicato='" & Replace(pSind, "'", "''") & "'"
			
			'\ Executa o SQL
			rsTab = CR77LibLogin.ZENTATRA.BDConexao.Execute(lLinha, , 0)
			If Not (rsTab.EOF) Then
				'\ Achou pelo menos uma tabela salarial nessa condição... Retorna True
				bFlg = True
			End If
		End If
		
ChecaSindTabSal_Resume: 
		' The result is set at the cleanup label so both the normal path and the error path go
		' through it. CInt turns True into -1 and False into 0, so callers get -1 or 0, never 1.
		CR_fChecaSindTabSal = CInt(bFlg)
		If rsTab Is Nothing = False Then rsTab.Close()
		rsTab = Nothing
		Exit Function
ChecaSindTabSal_Erro: 
		bFlg = False
		Resume ChecaSindTabSal_Resume
		
	End Function
	

	''' <summary>
	''' Returns the denomination of a question group, or an empty string when the group does not
	''' exist or on error.
	''' </summary>
	Public Function CR_fEDGetNomeGrupoQuestao(ByVal pCodGrupo As String) As String
        Dim rsGrupo As ADODB.Recordset
        Dim lLinha As String = ""
		Dim iRetorno As Short
		
		On Error GoTo Erro_fEDGetNomeGrupoQuestao
		
		lLinha = "SELECT * FROM RES_QUESTAO_GRUPO WHERE"
		lLinha = lLinha & " egrCodGrupo='" & Replace(pCodGrupo, "'", "''") & "'"
		

		rsGrupo = CR77LibLogin.ZENTATRA.BDConexao.Execute(lLinha, , 0)

		If rsGrupo.EOF() Then 
            CR_fEDGetNomeGrupoQuestao = ""
		Else 
			CR_fEDGetNomeGrupoQuestao = rsGrupo.Fields("egrDenominacao").Value
		End If


Sair: 
		If rsGrupo Is Nothing = False Then rsGrupo.Close()
		rsGrupo = Nothing

		Exit Function
		
Erro_fEDGetNomeGrupoQuestao: 
		iRetorno = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Nome do Grupo de Questões")
		CR_fEDGetNomeGrupoQuestao = ""
		Resume Sair
		
	End Function


    ''' <summary>
    ''' Runs the caller's SQL unchanged and returns True when it yields at least one row. Quoting
    ''' any values inside pSql is the caller's job. On error it shows a message and returns False.
    ''' </summary>
    Public Function CR_fExisteConteudo(pSql As String, pOnde As String) As Boolean
        Dim rs As ADODB.Recordset
        Dim iRetorno As Short

        On Error GoTo Erro_SelectPes

        rs = CR77LibLogin.ZENTATRA.BDConexao.Execute(pSql, , 0)

        CR_fExisteConteudo = False

        If Not rs.EOF Then
            CR_fExisteConteudo = True
        End If

SelecionaPessoa_Resume:
        If rs Is Nothing = False Then rs.Close()
        rs = Nothing
        Exit Function

Erro_SelectPes:
        iRetorno = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Verificação de Conteúdo", 0)

        Resume SelecionaPessoa_Resume
    End Function
	

	''' <summary>
	''' Returns True when the rubric code exists for the company. Under On Error Resume Next a
	''' failed Execute leaves rsRub as Nothing, and the Nothing test makes the function return False
	''' instead of reading EOF.
	''' </summary>
	Public Function CR_fExisteRubrica(ByVal pEmp As String, ByVal pRubCod As Short) As Boolean
        Dim rsRub As ADODB.Recordset
		Dim strSQL As String = ""

        On Error Resume Next

        CR_fExisteRubrica = False
		
		'Verifica se existe informação
		strSQL = "SELECT rubCodigoRubrica FROM RUBRICA "
        strSQL = strSQL & " WHERE rubCodEmpresa ='" & Replace(pEmp, "'", "''") & "'"
        strSQL = strSQL + " AND rubCodigoRubrica = " & pRubCod
		
        rsRub = CR77LibLogin.ZENTATRA.BDConexao.Execute(strSQL, , 0)

        If Not rsRub Is Nothing AndAlso rsRub.EOF = False Then
            CR_fExisteRubrica = True
        End If

        If rsRub Is Nothing = False Then rsRub.Close()
        rsRub = Nothing
	End Function
	

End Class
