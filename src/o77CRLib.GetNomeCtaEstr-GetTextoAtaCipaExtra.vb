' Looks up display names and stored texts in the database for codes that callers pass in, with one
' public function per lookup. Every function builds a SELECT by concatenation, doubling single
' quotes in string arguments and appending numeric ones as they are. It runs the query on the
' shared connection CR77LibLogin.HSIS.BDConexao and reads either the first row or, for the CIPA
' meeting functions, every row into one string. A missing row gives an empty string, except in
' CR_fGetNomeGRPS, which returns the code itself. Some lookups take the company from the class's
' mvarCodEmpresa instead of a parameter, so that value has to be set before they are called.
Partial Class o77CRLib

    ''' <summary>
    ''' Returns the cstDenominacao of the structure account matching company, chart of accounts and
    ''' master structure code, or an empty string when no row matches. Errors are skipped with
    ''' Resume Next rather than sent to a handler.
    ''' </summary>
    Public Function CR_fGetNomeCtaEstr(ByVal pEmp As String, ByVal pCodPlContas As String, ByVal pCodCtaEstr As String) As String
        Dim strSql As String = ""

        'executa o comando SQL
        On Error Resume Next
        strSql = "SELECT * FROM CONTA_ESTRUTURA "
        ' Doubling each single quote keeps the argument inside its SQL literal, so a code such as
        ' A'B is sent as 'A''B'.
        strSql = strSql & " WHERE cstCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        strSql = strSql & " AND cstCodPlanoContas = '" & Replace(pCodPlContas, "'", "''") & "'"
        strSql = strSql & " AND cstCodContaEstrutMestra = '" & Replace(pCodCtaEstr, "'", "''") & "'"


        Dim rs As ADODB.Recordset
        ' Only the first returned row is read, so if several rows match, the one the database
        ' returns first wins.
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        If rs.EOF Then
            CR_fGetNomeCtaEstr = ""
        Else
            CR_fGetNomeCtaEstr = rs.Fields("cstDenominacao").Value
        End If

        ' Cleanup runs on both paths so the recordset is closed before the function returns.
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
    End Function

    ''' <summary>
    ''' Returns the name of dependent number pNroDep of person pCodPessoa, or an empty string when
    ''' none exists or any error occurs.
    ''' </summary>
    Public Function CR_fGetNomeDependente(ByVal pCodPessoa As Integer, ByVal pNroDep As Short) As String
        Dim strSql As String = ""

        'executa o comando SQL
        On Error GoTo GetNomeDependente_Err

        'initializes output string
        CR_fGetNomeDependente = ""

        strSql = "SELECT * FROM DEPENDENTE "
        ' Both keys are numeric and appended without quotes, so their VB string forms go straight
        ' into the SQL.
        strSql = strSql & " WHERE depCodPessoa=" & pCodPessoa
        strSql = strSql & " AND depNroDepend=" & pNroDep

        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        ' The result was preset to an empty string, so the no-row case needs no Else branch.
        If Not rs.EOF Then
            CR_fGetNomeDependente = rs.Fields("depNomeDepend").Value
        End If

' Normal flow and the error handler both end here, and both close the recordset.
GetNomeDependente_Fim:

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        ' Exit Function keeps normal flow from falling into the error handler below.
        Exit Function

' The handler leaves the preset empty result and jumps back to cleanup, so callers never see the
' error.
GetNomeDependente_Err:
        Resume GetNomeDependente_Fim
    End Function

    ''' <summary>
    ''' Returns the name of a medical exam and, through the ByRef pTpInf, its exmTipoExame value.
    ''' When no row matches, pTpInf keeps whatever the caller passed in.
    ''' </summary>
    Public Function CR_fGetNomeExame(ByVal pEmp As String, ByVal pCodExame As String, ByRef pTpInf As Short) As String
        Dim strSql As String = ""

        'executa o comando SQL
        On Error GoTo GetNomeExame_Err

        'initializes output string
        CR_fGetNomeExame = ""

        strSql = "SELECT * FROM EXAME_MEDICO "
        strSql = strSql & " WHERE exmCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        strSql = strSql & " AND exmCodExameMedico = '" & Replace(pCodExame, "'", "''") & "'"

        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        If Not rs.EOF Then
            CR_fGetNomeExame = rs.Fields("exmDenominacao").Value
            ' The exam type is written only after the name, so the two values always come from the
            ' same row.
            pTpInf = rs.Fields("exmTipoExame").Value
        End If

GetNomeExame_Fim:

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function

' Resetting the result here discards any partial value set before the error.
GetNomeExame_Err:
        CR_fGetNomeExame = ""
        Resume GetNomeExame_Fim
    End Function

    ''' <summary>
    ''' Returns the company name (feqRazaoSocial) of an equipment maker for the given company, or an
    ''' empty string on no match or error.
    ''' </summary>
    Public Function CR_fGetNomeFabrEquip(ByVal pEmp As String, ByVal pCodFabricante As String) As String
        Dim strSql As String = ""

        'executa o comando SQL
        On Error GoTo GetNomeFabrEquip_Err

        'initializes output string
        CR_fGetNomeFabrEquip = ""

        strSql = "SELECT * FROM SAU_FABR_EQUIP"
        strSql = strSql & " WHERE feqCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        strSql = strSql & " AND feqCodFabricante = '" & Replace(pCodFabricante, "'", "''") & "'"


        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        If Not rs.EOF Then
            CR_fGetNomeFabrEquip = rs.Fields("feqRazaoSocial").Value
        End If

GetNomeFabrEquip_Fim:

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function

GetNomeFabrEquip_Err:
        CR_fGetNomeFabrEquip = ""
        Resume GetNomeFabrEquip_Fim
    End Function

    ''' <summary>
    ''' Returns the denomination of an evaluation form, identified by company and form code, or an
    ''' empty string on no match or error.
    ''' </summary>
    Public Function CR_fGetNomeFichaAval(ByVal pEmp As String, ByVal pCodFicha As String) As String
        Dim strSql As String = ""

        'executa o comando SQL
        On Error GoTo GetNomeFichaAval_Err

        'initializes output string
        CR_fGetNomeFichaAval = ""

        strSql = "SELECT * FROM SAU_ESTRUT_FICHA_AVAL "
        strSql = strSql & " WHERE sfaCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        strSql = strSql & " AND sfaCodFicha = '" & Replace(pCodFicha, "'", "''") & "'"


        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        If Not rs.EOF Then
            CR_fGetNomeFichaAval = rs.Fields("sfaDenomFicha").Value
        End If

GetNomeFichaAval_Fim:

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function

GetNomeFichaAval_Err:
        CR_fGetNomeFichaAval = ""
        Resume GetNomeFichaAval_Fim
    End Function

    ''' <summary>
    ''' Returns the name of branch pNroFilial. The company comes from mvarCodEmpresa instead of a
    ''' parameter.
    ''' </summary>
    Public Function CR_fGetNomeFilial(ByVal pNroFilial As Integer) As String
        Dim strSql As String = ""

        'executa o comando SQL
        On Error GoTo GetNomeFilial_Err

        'initializes output string
        CR_fGetNomeFilial = ""

        ' The company value is quoted and escaped, while the branch number is appended as a bare
        ' number.
        strSql = "SELECT * FROM FILIAL WHERE filCodEmpresa = '" & Replace(mvarCodEmpresa, "'", "''") & "' "
        strSql = strSql & " AND filNroFilial = " & pNroFilial

        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        If rs.EOF Then
            CR_fGetNomeFilial = ""
        Else
            CR_fGetNomeFilial = rs.Fields("filNomeFilial").Value
        End If

GetNomeFilial_Fim:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function

GetNomeFilial_Err:
        CR_fGetNomeFilial = ""
        Resume GetNomeFilial_Fim
    End Function

    ''' <summary>
    ''' Returns the routine denomination of a payroll type for the given company, or an empty string
    ''' on no match. Errors are skipped with Resume Next.
    ''' </summary>
    Public Function CR_fGetNomeFolha(ByVal pEmp As String, ByVal pCodFolha As String) As String
        Dim strSql As String = ""

        'Executa o SQL
        On Error Resume Next
        strSql = "SELECT * FROM TIPOFOLHA "
        strSql = strSql & " WHERE tflCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        strSql = strSql & " AND tflCodFolha = '" & Replace(pCodFolha, "'", "''") & "'"

        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        If rs.EOF Then
            CR_fGetNomeFolha = ""
        Else
            CR_fGetNomeFolha = rs.Fields("tflDenominRotina").Value
        End If

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
    End Function

    ''' <summary>
    ''' Returns the company name of a benefit provider. Only prsRazaoSocial is selected, because
    ''' nothing else is read.
    ''' </summary>
    Public Function CR_fGetNomeFornecedor(ByVal pEmp As String, ByVal pCodFornec As String) As String
        Dim strSql As String = ""

        'executa o comando SQL
        On Error GoTo GetNomeFornec_Err

        'compoe o SQL
        strSql = "SELECT prsRazaoSocial FROM PRESTADOR_BENEFICIO "
        strSql = strSql & " WHERE prsCodEmpresa='" & Replace(pEmp, "'", "''") & "'"
        strSql = strSql & " AND prsCodPrestador='" & Replace(pCodFornec, "'", "''") & "'"

        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        If rs.EOF Then
            CR_fGetNomeFornecedor = ""
        Else
            CR_fGetNomeFornecedor = rs.Fields("prsRazaoSocial").Value
        End If

GetNomeFornec_Fim:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function

GetNomeFornec_Err:
        CR_fGetNomeFornecedor = ""
        Resume GetNomeFornec_Fim
    End Function

    ''' <summary>
    ''' Returns the denomination of a benefit for the given company and benefit code, or an empty
    ''' string.
    ''' </summary>
    Public Function CR_fGetNomeBeneficio(ByVal pEmp As String, ByVal pCodFornec As String, ByVal pCodBenef As String) As String
        Dim strSql As String = ""

        'executa o comando SQL
        On Error GoTo GetNomeBenef_Err

        'compoe o SQL
        strSql = "SELECT bnfdenominacao FROM BENEFICIO "
        strSql = strSql & " WHERE bnfCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        strSql = strSql & " AND bnfCodbeneficio = '" & Replace(pCodBenef, "'", "''") & "'"
        ' Only rows whose bnfHabilitado is 0 or Null match. A benefit with any other value in that
        ' column gives an empty string, just as a missing one does.
        strSql = strSql & " AND (bnfHabilitado = 0 OR bnfHabilitado Is Null)"

        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        If rs.EOF Then
            CR_fGetNomeBeneficio = ""
        Else
            CR_fGetNomeBeneficio = rs.Fields("bnfDenominacao").Value
        End If

GetNomeBenef_Fim:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function

GetNomeBenef_Err:
        CR_fGetNomeBeneficio = ""
        Resume GetNomeBenef_Fim
    End Function

    ''' <summary>
    ''' Returns the function denomination stored with the lotação and cargo data for the given
    ''' company and numeric function code.
    ''' </summary>
    Public Function CR_fGetNomeFuncao(ByVal pEmp As String, ByVal pCodFuncao As Short) As String
        Dim strSql As String = ""

        'executa o comando SQL
        On Error GoTo GetNomeFuncao_Err

        'initializes output string
        CR_fGetNomeFuncao = ""

        strSql = "SELECT * FROM SAU_LOTACAO_CARGO "
        strSql = strSql & " WHERE slcCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        ' pCodFuncao is a Short and is appended unquoted, so it is compared as a number.
        strSql = strSql & " AND slcCodFuncao = " & pCodFuncao

        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        If Not rs.EOF Then
            CR_fGetNomeFuncao = rs.Fields("slcDenominacaoFuncao").Value
        End If

GetNomeFuncao_Fim:

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function

GetNomeFuncao_Err:
        CR_fGetNomeFuncao = ""
        Resume GetNomeFuncao_Fim
    End Function

    ''' <summary>
    ''' Returns the grpDenominacao from GPRS for the given company and GRPS code, or an empty string
    ''' on no match or error.
    ''' </summary>
    Public Function CR_fGetNomeGPS(ByVal pEmp As String, ByVal pCodGPS As Long) As String
        Dim strSql As String = ""

        'executa o comando SQL
        On Error GoTo GetNomeGPS_Err

        'initializes output string
        CR_fGetNomeGPS = ""

        strSql = "SELECT * FROM GPRS "
        strSql = strSql & " WHERE grpCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        strSql = strSql & " AND grpCodGRPS = " & pCodGPS

        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        If Not rs.EOF Then
            CR_fGetNomeGPS = rs.Fields("grpDenominacao").Value
        End If

GetNomeGPS_Fim:

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function

GetNomeGPS_Err:
        CR_fGetNomeGPS = ""
        Resume GetNomeGPS_Fim
    End Function

    ''' <summary>
    ''' Looks up the same GPRS denomination as CR_fGetNomeGRPS, but takes the company from
    ''' mvarCodEmpresa and uses a different fallback.
    ''' </summary>
    Public Function CR_fGetNomeGRPS(ByVal pCodGRPS As Long) As String
        Dim strSql As String = ""

        'executa o comando SQL
        On Error Resume Next
        strSql = "SELECT * FROM GPRS WHERE grpCodEmpresa = '" & Replace(mvarCodEmpresa, "'", "''") & "' and  grpCodGRPS = " & pCodGRPS

        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        If rs.EOF Then
            ' With no match, the numeric code itself is returned as text, so code 15 yields "15"
            ' instead of an empty string.
            CR_fGetNomeGRPS = pCodGRPS
        Else
            CR_fGetNomeGRPS = rs.Fields("grpDenominacao").Value
        End If

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        ' Clearing strSql has no effect on the result, because the variable is local.
        strSql = ""
    End Function

    ''' <summary>
    ''' Returns the denomination of a group from GRUPO for the given company and numeric group code,
    ''' or an empty string.
    ''' </summary>
    Public Function CR_fGetNomeGrupo(ByVal pEmp As String, ByVal pCodGrupo As Long) As String
        Dim strSql As String = ""

        'apura o nome do grupo
        On Error Resume Next
        strSql = "SELECT * FROM GRUPO"
        strSql = strSql & " WHERE grpCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        strSql = strSql & " AND grpCodGrupo = " & pCodGrupo

        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        If rs.EOF Then
            CR_fGetNomeGrupo = ""
        Else
            CR_fGetNomeGrupo = rs.Fields("grpDenominacao").Value
        End If

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
    End Function

    ''' <summary>
    ''' Returns the activity group code of the cargo held by person pCodPessoa, as seen from the
    ''' company in mvarCodEmpresa.
    ''' </summary>
    Public Function CR_fGetCodGrupoAtividade(ByVal pCodPessoa As Integer) As String
        Dim strSql As String

        'apura o grupo de atividade do cargo
        On Error Resume Next

        ' EMPRESA_DESCRITOR maps the current company (dcrCodEmpresa) to the company whose cargo
        ' classes apply (dcrCodEmpCargo). The cargo class is then matched to the person's cargo
        ' through PESSOA_FIS_FUNC.
        strSql = "SELECT CA.CodGrupo"
        strSql = strSql & " FROM CES_CLASSE_CARGO CA, EMPRESA_DESCRITOR ED, PESSOA_FIS_FUNC PFF"
        strSql = strSql & " WHERE CA.CodEmpresa = ED.dcrCodEmpCargo"
        strSql = strSql & " AND ED.dcrCodEmpresa='" & Replace(mvarCodEmpresa, "'", "''") & "'"
        strSql = strSql & " AND CA.CodCargo = PFF.pffCodCargo "
        strSql = strSql & " AND PFF.pffCodPessoa = " & pCodPessoa

        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        If rs.EOF Then
            CR_fGetCodGrupoAtividade = ""
        Else
            ' Concatenating with an empty string makes the returned value a String whatever type
            ' the CodGrupo field has.
            CR_fGetCodGrupoAtividade = "" & rs.Fields("CodGrupo").Value
        End If

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
    End Function

    ''' <summary>
    ''' Returns the denomination of an activity group, for example a code returned by
    ''' CR_fGetCodGrupoAtividade. It resolves the company through the same EMPRESA_DESCRITOR
    ''' mapping.
    ''' </summary>
    Public Function CR_fGetNomeGrupoAtividade(ByVal pCodGrupo As String) As String
        Dim strSql As String

        'apura a denominação do grupo de atividade
        On Error Resume Next

        ' The activity group table is filtered by the mapped cargo company (dcrCodEmpCargo), not
        ' by mvarCodEmpresa directly.
        strSql = "SELECT GA.Denominacao"
        strSql = strSql & " FROM CES_GRUPO_ATIVIDADE GA, EMPRESA_DESCRITOR ED"
        strSql = strSql & " WHERE GA.CodEmpresa = ED.dcrCodEmpCargo"
        strSql = strSql & " AND ED.dcrCodEmpresa='" & Replace(mvarCodEmpresa, "'", "''") & "'"
        strSql = strSql & " AND GA.CodGrupo = '" & Replace(pCodGrupo, "'", "''") & "'"

        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        If rs.EOF Then
            CR_fGetNomeGrupoAtividade = ""
        Else
            CR_fGetNomeGrupoAtividade = "" & rs.Fields("Denominacao").Value
        End If

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
    End Function

    ''' <summary>
    ''' Returns the denomination of a question group from CRL_QUESTAOADM_GRUPO. The lookup uses only
    ''' the group code, with no company filter.
    ''' </summary>
    Public Function CR_fGetNomeGrupoQuestao(ByVal pCodGrupo As String) As String
        Dim intResp As Short
        Dim strSql As String = ""

        On Error GoTo GetNomeGrupoQuestao_Err
        'retrieves the section
        strSql = "SELECT * FROM CRL_QUESTAOADM_GRUPO WHERE"
        strSql = strSql & " egrCodGrupo='" & Replace(pCodGrupo, "'", "''") & "'"

        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        If rs.EOF Then
            CR_fGetNomeGrupoQuestao = ""
        Else
            CR_fGetNomeGrupoQuestao = rs.Fields("egrDenominacao").Value
        End If

GetNomeGrupoQuestao_Fim:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function

GetNomeGrupoQuestao_Err:
        ' Unlike most lookups here, errors are first reported through CR_TrataErros with the error
        ' number, its message and a caption, and then an empty string is returned.
        intResp = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Nome do Grupo de Questões")
        CR_fGetNomeGrupoQuestao = ""
        Resume GetNomeGrupoQuestao_Fim
    End Function

    ''' <summary>
    ''' Works the same way as CR_fGetNomeGrupoQuestao but reads AVD_QUESTAOAVAL_GRUPO. It reuses the
    ''' same label names and error caption.
    ''' </summary>
    Public Function CR_fGetNomeGrupoQuestaoAvalEfic(ByVal pCodGrupo As String) As String
        Dim intResp As Short
        Dim strSql As String = ""

        On Error GoTo GetNomeGrupoQuestao_Err
        'retrieves the section
        strSql = "SELECT * FROM AVD_QUESTAOAVAL_GRUPO WHERE"
        strSql = strSql & " egrCodGrupo='" & Replace(pCodGrupo, "'", "''") & "'"

        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        If rs.EOF Then
            CR_fGetNomeGrupoQuestaoAvalEfic = ""
        Else
            CR_fGetNomeGrupoQuestaoAvalEfic = rs.Fields("egrDenominacao").Value
        End If

GetNomeGrupoQuestao_Fim:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function

GetNomeGrupoQuestao_Err:
        ' The caption passed to CR_TrataErros is the same as in CR_fGetNomeGrupoQuestao, so
        ' reports from the two functions look alike.
        intResp = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Nome do Grupo de Questões")
        CR_fGetNomeGrupoQuestaoAvalEfic = ""
        Resume GetNomeGrupoQuestao_Fim
    End Function

    ''' <summary>
    ''' Returns the denomination of a lotação for the given company and lotação code, or an empty
    ''' string on no match or error.
    ''' </summary>
    Public Function CR_fGetNomeLotacao(ByVal pEmp As String, ByVal pCodLotacao As String) As String
        Dim strSql As String = ""

        'executa o comando SQL
        On Error GoTo GetNomeLotacao_Err

        'initializes output string
        CR_fGetNomeLotacao = ""

        strSql = "SELECT * FROM LOTACAO "
        strSql = strSql & " WHERE lotCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        strSql = strSql & " AND lotCodLotacao = '" & Replace(pCodLotacao, "'", "''") & "'"

        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        If Not rs.EOF Then
            CR_fGetNomeLotacao = rs.Fields("lotDenominacao").Value
        End If

GetNomeLotacao_Fim:

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function

GetNomeLotacao_Err:
        CR_fGetNomeLotacao = ""
        Resume GetNomeLotacao_Fim
    End Function

    ''' <summary>
    ''' Translates a lotação code kept in CPA_LOTACAO's DePara column into the denomination of the
    ''' mapped LOTACAO row.
    ''' </summary>
    Public Function CR_fGetNomeLotacaoPonto(ByVal pCodLotDP As String) As String
        Dim strSql As String = ""

        'executa o comando SQL
        On Error GoTo GetNomeLotacaoPonto_Err

        'initializes output string
        CR_fGetNomeLotacaoPonto = ""

        strSql = "SELECT lotDenominacao FROM LOTACAO, CPA_LOTACAO "
        ' Two different company codes are used: the logged-in company
        ' (CR77LibLogin.HSIS.CodEmpresa) filters the unprefixed CodEmpresa column, and
        ' CR77Lib.P_EmpLotac filters the LOTACAO side.
        strSql = strSql & " WHERE CodEmpresa = '" & Replace(CR77LibLogin.HSIS.CodEmpresa, "'", "''") & "'"
        strSql = strSql & " and lotCodEmpresa= '" & Replace(CR77Lib.P_EmpLotac, "'", "''") & "' "
        ' This join condition links the mapping row's CodLotacao to the real lotação code. The
        ' DePara filter below then picks the mapping by the caller's code.
        strSql = strSql & " AND lotCodlotacao=CodLotacao"
        strSql = strSql & " AND DePara = '" & Replace(pCodLotDP, "'", "''") & "'"

        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        If Not rs.EOF Then
            CR_fGetNomeLotacaoPonto = rs.Fields("lotDenominacao").Value
        End If

GetNomeLotacaoPonto_Fim:

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function

GetNomeLotacaoPonto_Err:
        CR_fGetNomeLotacaoPonto = ""
        Resume GetNomeLotacaoPonto_Fim
    End Function

    ''' <summary>
    ''' Returns the responsible person's name recorded for a company and branch in the CIPA
    ''' employer-responsibility table.
    ''' </summary>
    Public Function CR_fGetResponCipa(ByVal pEmp As String, ByVal pNroFilial As Short) As String
        Dim strSql As String = ""

        'executa o comando SQL
        On Error GoTo GetRespCIPA_Err

        'initializes output string
        CR_fGetResponCipa = ""

        strSql = "SELECT * FROM SAU_CIPA_EMPREGADOR_RESP "
        strSql = strSql & " WHERE crpCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        strSql = strSql & " AND crpNroFilial = " & pNroFilial
        ' Sorting by start date descending puts the latest entry first, so reading only the first
        ' row returns the most recent person.
        strSql = strSql & " ORDER BY crpDataInicio DESC "

        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        If Not rs.EOF Then
            CR_fGetResponCipa = rs.Fields("crpNomeResp").Value
        End If

GetRespCIPA_Fim:

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function

GetRespCIPA_Err:
        CR_fGetResponCipa = ""
        Resume GetRespCIPA_Fim
    End Function

    ''' <summary>
    ''' Builds a list of the people present at a CIPA meeting, each with their CIPA role, for a
    ''' company, CIPA code and effective meeting date.
    ''' </summary>
    Public Function CR_fGetPresencaCipa(ByVal pCodEmp As String, ByVal pCodCipa As String, ByVal pDataReu As String) As String
        Dim strSql As String = ""

        'executa o comando SQL
        On Error GoTo GetPresencaCipa_Err

        'initializes output string
        CR_fGetPresencaCipa = ""

        strSql = ""
        ' DISTINCT keeps each name and role pair once, even when the joins yield the same pair
        ' more than once.
        strSql += " SELECT DISTINCT MATRICULA_EXTERNA.mteNomeExtenso, CARGOCIP.cadDenominacao "
        ' The parentheses nest the inner joins one after another. The convocation is matched to
        ' its meeting order by date, company and CIPA, then to the CIPA member, then to
        ' MATRICULA_EXTERNA for the name and to CARGOCIP for the role.
        strSql += " FROM ((((SAU_CIPA_REUNIAO_CONVOC SAU_CIPA_REUNIAO_CONVOC"
        strSql += " INNER JOIN SAU_CIPA_REUNIAO_ORD SAU_CIPA_REUNIAO_ORD ON SAU_CIPA_REUNIAO_CONVOC.crcDataReuniao = SAU_CIPA_REUNIAO_ORD.croDataReuniao"
        strSql += " AND SAU_CIPA_REUNIAO_CONVOC.crcCodEmpresa = SAU_CIPA_REUNIAO_ORD.croCodEmpresa "
        strSql += " AND SAU_CIPA_REUNIAO_CONVOC.crcCodCipa = SAU_CIPA_REUNIAO_ORD.croCodCipa)"
        strSql += " INNER JOIN SAU_CIPA_MEMBRO SAU_CIPA_MEMBRO ON SAU_CIPA_MEMBRO.cipCodPessoa = SAU_CIPA_REUNIAO_CONVOC.crcCodPessoa"
        strSql += " AND SAU_CIPA_MEMBRO.cipCodEmpresa = SAU_CIPA_REUNIAO_ORD.croCodEmpresa "
        strSql += " AND SAU_CIPA_MEMBRO.cipCodCipa = SAU_CIPA_REUNIAO_ORD.croCodCipa)"
        strSql += " INNER JOIN MATRICULA_EXTERNA MATRICULA_EXTERNA ON SAU_CIPA_REUNIAO_CONVOC.crcCodPessoa = MATRICULA_EXTERNA.mteCodPessoa)"
        strSql += " INNER JOIN CARGOCIP CARGOCIP ON SAU_CIPA_MEMBRO.cipCodCargoCIPA = CARGOCIP.cadCodDetAssunto)"
        ' Only convocations flagged with crcPresenca = 1 are listed.
        strSql += " WHERE SAU_CIPA_REUNIAO_CONVOC.crcPresenca = 1 "
        strSql = strSql & " AND SAU_CIPA_REUNIAO_CONVOC.crcCodEmpresa = '" & Replace(pCodEmp, "'", "''") & "' "
        strSql = strSql & " AND SAU_CIPA_REUNIAO_CONVOC.crcCodCIPA = '" & Replace(pCodCipa, "'", "''") & "' "
        ' The CR_FormatData output is appended without quotes, so it has to be a complete date
        ' expression for the database kind held in mvarTipoBanco.
        strSql = strSql & " AND SAU_CIPA_REUNIAO_ORD.croDataReuniaoEfetiva = " & CR77Lib.oLib.CR_FormatData(pDataReu, mvarTipoBanco)
        strSql += " ORDER BY CARGOCIP.cadDenominacao ASC "

        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        Do While Not rs.EOF
            ' Each row adds name, a hyphen, role and a comma plus a space. Rows "Ana/Secretário"
            ' and "Rui/Membro" give "Ana-Secretário, Rui-Membro, ", including the trailing
            ' separator.
            CR_fGetPresencaCipa = CR_fGetPresencaCipa & rs.Fields("mteNomeExtenso").Value & "-" & rs.Fields("cadDenominacao").Value & ", "
            rs.MoveNext()
        Loop

GetPresencaCipa_Fim:

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function

GetPresencaCipa_Err:
        CR_fGetPresencaCipa = ""
        Resume GetPresencaCipa_Fim
    End Function

    ''' <summary>
    ''' Rebuilds the minutes text of an ordinary CIPA meeting from the chunks stored for it,
    ''' selecting the meeting by its effective date.
    ''' </summary>
    Public Function CR_fGetTextoAtaCipa(ByVal pCodEmp As String, ByVal pCodCipa As String, ByVal pDataReu As String) As String
        Dim strSql As String = ""

        'executa o comando SQL
        On Error GoTo GetAtaCipa_Err

        'initializes output string
        CR_fGetTextoAtaCipa = ""

        strSql = ""
        strSql += " SELECT craTextoAta "
        strSql += " FROM SAU_CIPA_REUNIAO_ORD_ATA, SAU_CIPA_REUNIAO_ORD "
        ' The minutes rows carry the scheduled date, so they are joined to the meeting order on
        ' date, company and CIPA. This lets the query filter on croDataReuniaoEfetiva.
        strSql += " WHERE craDataReuniao = croDataReuniao "
        strSql += " AND craCodEmpresa = croCodEmpresa "
        strSql += " AND craCodCIPA = croCodCipa "
        strSql = strSql & " AND croDataReuniaoEfetiva = " & CR77Lib.oLib.CR_FormatData(pDataReu, mvarTipoBanco)
        strSql = strSql & " AND craCodEmpresa = '" & Replace(pCodEmp, "'", "''") & "' "
        strSql = strSql & " AND craCodCIPA = '" & Replace(pCodCipa, "'", "''") & "' "
        ' Ordering by craNroSeql gives the chunks in stored sequence, which the loop below relies
        ' on.
        strSql += " ORDER BY craNroSeql ASC "

        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        Do While Not rs.EOF
            ' Chunks are joined with no separator, so "abc" followed by "def" gives "abcdef". Any
            ' spacing has to be inside the stored text.
            CR_fGetTextoAtaCipa = CR_fGetTextoAtaCipa & rs.Fields("craTextoAta").Value
            rs.MoveNext()
        Loop

GetAtaCipa_Fim:

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function

GetAtaCipa_Err:
        ' If an error occurs part way through the loop, the partial text is dropped and an empty
        ' string is returned.
        CR_fGetTextoAtaCipa = ""
        Resume GetAtaCipa_Fim
    End Function

    ''' <summary>
    ''' Rebuilds the minutes text of an extraordinary CIPA meeting, using the same chunk order and
    ''' concatenation as CR_fGetTextoAtaCipa.
    ''' </summary>
    Public Function CR_fGetTextoAtaCipaExtra(ByVal pCodEmp As String, ByVal pCodCipa As String, ByVal pDataReu As String) As String
        Dim strSql As String = ""

        'executa o comando SQL
        On Error GoTo GetAtaCipaExt_Err

        'initializes output string
        CR_fGetTextoAtaCipaExtra = ""

        strSql = ""
        strSql += " SELECT creTextoAta "
        strSql += " FROM SAU_CIPA_REUNIAO_EXTR_ATA "
        ' Extraordinary minutes are filtered directly on their own creDataReuniao, with no join to
        ' the meeting order table.
        strSql = strSql & " WHERE creDataReuniao = " & CR77Lib.oLib.CR_FormatData(pDataReu, mvarTipoBanco)
        strSql = strSql & " AND creCodEmpresa = '" & Replace(pCodEmp, "'", "''") & "' "
        strSql = strSql & " AND creCodCIPA = '" & Replace(pCodCipa, "'", "''") & "' "
        strSql += " ORDER BY creNroSeql ASC "

        Dim rs As ADODB.Recordset
        rs = CR77LibLogin.HSIS.BDConexao.Execute(strSql, , 0)

        Do While Not rs.EOF
            ' Chunks are appended in creNroSeql order with no separator between them.
            CR_fGetTextoAtaCipaExtra = CR_fGetTextoAtaCipaExtra & rs.Fields("creTextoAta").Value
            rs.MoveNext()
        Loop

GetAtaCipaExt_Fim:

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function

GetAtaCipaExt_Err:
        CR_fGetTextoAtaCipaExtra = ""
        Resume GetAtaCipaExt_Fim
    End Function
End Class
