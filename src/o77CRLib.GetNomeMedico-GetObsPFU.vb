' Looks up single values (names, codes, counts and notes) by running one SELECT per call on the
' shared ADO connection CR77LibLogin.ZENTATRA.BDConexao and reading only the first row returned.
' Each function builds its SQL by concatenation: string keys have their single quotes doubled, and
' numeric keys are turned into text with CStr or the & operator. Most functions use On Error GoTo
' L1, where L1 sets a neutral default and resumes at Trata_Erro, so the recordset is closed on
' both success and failure. A few use On Error Resume Next instead. A missing row gives an empty
' string, zero, -1 or the input code, depending on the function. CR_fGetNomePessoa also stores its
' results in the class fields mvarNomePessoa and mvarNroMatricula.
Option Explicit On

Partial Class o77CRLib

    ''' <summary>
    ''' Returns smdNomeMedico for the doctor identified by company and doctor code, or an empty
    ''' string when no row matches or the query fails.
    ''' </summary>
    Function CR_fGetNomeMedico(ByVal pEmp As String, ByVal pCodMedico As Integer) As String
        On Error GoTo L1
        Dim mAdor As ADODB.Recordset
        Dim mSQL As String
        ' The default is set first, so the empty-string result also holds when the row is missing.
        CR_fGetNomeMedico = ""
        mSQL = "SELECT * FROM SAU_MEDICO "
        ' Doubling quotes keeps the company code inside the SQL literal, e.g. D'A is sent as
        ' 'D''A'.
        mSQL = mSQL & " WHERE smdCodempresa = '" & Replace(pEmp, "'", "''") & "'"
        mSQL = mSQL & " AND smdCodMedico = " & CStr(pCodMedico)
        ' Only the first matching row is read, so if several rows share the key, any later ones
        ' are ignored.
        mAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        If Not mAdor.EOF Then
            CR_fGetNomeMedico = mAdor.Fields("smdNomeMedico").Value
        End If
' Both the normal path and the L1 handler arrive here, so the recordset is closed exactly once
' whichever way the function ends.
Trata_Erro:
        ' The Nothing check is needed because an error in Execute leaves mAdor unassigned before
        ' the handler resumes here.
        If Not mAdor Is Nothing Then
            mAdor.Close()
        End If
        mAdor = Nothing
        Exit Function
L1:
        CR_fGetNomeMedico = ""
        ' Resume clears the pending error and continues at the cleanup label; a plain GoTo would
        ' leave the error active.
        Resume Trata_Erro
    End Function
    ''' <summary>
    ''' Same lookup as CR_fGetNomeMedico, but returns smdCPFNumeroDigito, with an empty string when
    ''' absent or on error.
    ''' </summary>
    Function CR_fGetCpfMedico(ByVal pEmp As String, ByVal pCodMedico As Integer) As String
        On Error GoTo L1

        Dim mAdor As ADODB.Recordset
        Dim mSQL As String
        CR_fGetCpfMedico = ""
        mSQL = "SELECT * FROM SAU_MEDICO "
        mSQL = mSQL & " WHERE smdCodempresa = '" & Replace(pEmp, "'", "''") & "'"
        mSQL = mSQL & " AND smdCodMedico = " & CStr(pCodMedico)
        mAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        If Not mAdor.EOF Then
            CR_fGetCpfMedico = mAdor.Fields("smdCPFNumeroDigito").Value
        End If
Trata_Erro:
        If Not mAdor Is Nothing Then
            mAdor.Close()
        End If
        mAdor = Nothing
        Exit Function
L1:
        CR_fGetCpfMedico = ""
        Resume Trata_Erro
    End Function

    ''' <summary>
    ''' Same doctor lookup, returning smdNIS; a missing row or any failure yields an empty string.
    ''' </summary>
    Function CR_fGetNisMedico(ByVal pEmp As String, ByVal pCodMedico As Integer) As String
        On Error GoTo L1

        Dim mAdor As ADODB.Recordset
        Dim mSQL As String
        CR_fGetNisMedico = ""
        mSQL = "SELECT * FROM SAU_MEDICO "
        mSQL = mSQL & " WHERE smdCodempresa = '" & Replace(pEmp, "'", "''") & "'"
        mSQL = mSQL & " AND smdCodMedico = " & CStr(pCodMedico)
        mAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        If Not mAdor.EOF Then
            CR_fGetNisMedico = mAdor.Fields("smdNIS").Value
        End If
Trata_Erro:
        If Not mAdor Is Nothing Then
            mAdor.Close()
        End If
        mAdor = Nothing
        Exit Function
L1:
        CR_fGetNisMedico = ""
        Resume Trata_Erro
    End Function

    ''' <summary>
    ''' Returns smdTpProfis as a Short, with 0 for a missing row, a null column or an error.
    ''' </summary>
    Function CR_f77GetTpProfisional(ByVal pEmp As String, ByVal pCodMedico As Integer) As Short
        On Error GoTo L1
        Dim mAdor As ADODB.Recordset
        Dim mSQL As String
        CR_f77GetTpProfisional = 0
        mSQL = "SELECT * FROM SAU_MEDICO "
        mSQL = mSQL & " WHERE smdCodempresa = '" & Replace(pEmp, "'", "''") & "'"
        mSQL = mSQL & " AND smdCodMedico = " & CStr(pCodMedico)
        mAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        If Not mAdor.EOF Then
            ' The null check comes first because CShort would fail on DBNull; the handler would
            ' then still return 0, but through the error path.
            If Not IsDBNull(mAdor.Fields("smdTpProfis").Value) Then
                ' Prefixing "0" keeps the conversion numeric when the value is blank, e.g. 3
                ' becomes "03" and then 3, and an empty value becomes "0" and then 0.
                CR_f77GetTpProfisional = CShort(0 & mAdor.Fields("smdTpProfis").Value)
            End If
        End If
Trata_Erro:
        If Not mAdor Is Nothing Then
            mAdor.Close()
        End If
        mAdor = Nothing
        Exit Function
L1:
        CR_f77GetTpProfisional = 0
        Resume Trata_Erro

    End Function

    '*********************************************************
    '*** Retorna o Nome de acordo com o Codigo Informado  ***
    '*********************************************************
    Function CR_fGetNomePessoa(ByVal pCodPessoa As Long) As String
        ' Besides returning the full name, this sets mvarNomePessoa and mvarNroMatricula so other
        ' members can read the registration without a second query; mvarNroMatricula stays -1 when
        ' no row is found.
        Dim mAdor As ADODB.Recordset
        Dim mSQL As String
        mSQL = ""
        On Error GoTo L1
        mvarNomePessoa = ""
        mvarNroMatricula = -1
        mSQL = "SELECT pesNomeExtenso,pesMatrExterna FROM PESSOA_PESS "
        mSQL = mSQL & " WHERE pesCodPessoa = " & CStr(pCodPessoa)
        mAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        If Not mAdor.EOF Then
            ' Concatenating with "" turns a DBNull name into an empty string instead of raising.
            mvarNomePessoa = "" & mAdor.Fields("pesNomeExtenso").Value
            ' Same prefix idea as elsewhere: an external registration of 123 becomes "0123" before
            ' assignment, and a null becomes "0".
            mvarNroMatricula = 0 & mAdor.Fields("pesMatrExterna").Value
        End If
        CR_fGetNomePessoa = mvarNomePessoa
Trata_Erro:
        If Not mAdor Is Nothing Then
            mAdor.Close()
        End If
        mAdor = Nothing
        Exit Function
L1:
        Dim mOk As Short
        ' Unlike the doctor lookups, errors here are passed to CR77Lib.oErr.CR_TrataErros with the
        ' error number, its text and a context label before the empty result is returned.
        mOk = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Get Nome de Pessoa")
        CR_fGetNomePessoa = ""
        Resume Trata_Erro
    End Function

    ''' <summary>
    ''' Returns Nome from SIS_USUARIO for a user code, or an empty string when the code is unknown
    ''' or the query fails.
    ''' </summary>
    Function CR_fGetNomeUsuario(ByVal pCodUsuario As String) As String
        On Error GoTo L1

        Dim mAdor As ADODB.Recordset
        Dim mSQL As String
        CR_fGetNomeUsuario = ""
        mSQL = "SELECT Nome FROM SIS_USUARIO "
        mSQL = mSQL & " WHERE Codigo = '" & Replace(pCodUsuario, "'", "''") & "'"
        mAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        If Not mAdor.EOF Then
            CR_fGetNomeUsuario = mAdor.Fields("Nome").Value
        End If
Trata_Erro:
        If Not mAdor Is Nothing Then
            mAdor.Close()
        End If
        mAdor = Nothing
        Exit Function
L1:
        CR_fGetNomeUsuario = ""
        Resume Trata_Erro
    End Function

    ''' <summary>
    ''' Reports whether a person was marked present at the committee meeting on the given date, as
    ''' "Sim" or "Não".
    ''' </summary>
    Function CR_fGetPresencaPessoa(ByVal pCodPessoa As Long, ByVal pDataReuniao As String) As String
        Dim mAdor As ADODB.Recordset
        Dim mSQL As String
        mSQL = ""
        On Error GoTo L1
        mSQL = "SELECT crcPresenca FROM SAU_CIPA_REUNIAO_CONVOC "
        mSQL = mSQL & " WHERE crcCodPessoa = " & CStr(pCodPessoa)
        ' The date is not quoted here; CR_FormatData receives the database class so it can produce
        ' a date literal in that database's syntax.
        mSQL = mSQL & " AND crcDataReuniao = " & CR77Lib.oLib.CR_FormatData(pDataReuniao, CR77LibLogin.ZENTATRA.BDClasse)
        mAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        If Not mAdor.EOF Then
            ' Only the value 1 counts as present; any other stored value, including 0, gives
            ' "Não".
            If mAdor.Fields("crcPresenca").Value = 1 Then
                CR_fGetPresencaPessoa = "Sim"
            Else
                CR_fGetPresencaPessoa = "Não"
            End If
        End If
Trata_Erro:
        If Not mAdor Is Nothing Then
            mAdor.Close()
        End If
        mAdor = Nothing
        Exit Function
L1:
        Dim mOk As Short
        ' Errors go through CR_TrataErros and then resume at cleanup with an empty result.
        mOk = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Get Nome de Pessoa")
        CR_fGetPresencaPessoa = ""
        Resume Trata_Erro
    End Function

    '*********************************************************
    '*** Retorna o Nome de acordo com o Codigo Informado  ***
    '*********************************************************
    Function CR_fGetNomePlContas(ByVal pEmp As String, ByVal pCodPlContas As String) As String
        ' Returns the chart-of-accounts name for a company and code, and falls back to the code
        ' itself when no row matches, so callers always have something to show.
        Dim mAdor As ADODB.Recordset
        Dim mSQL As String
        mSQL = ""
        ' On Error Resume Next means a failing statement is skipped and execution continues with
        ' the next one, rather than jumping to a handler.
        On Error Resume Next
        mSQL = "SELECT * FROM TIPO_PLANO " & _
               "WHERE tplCodEmpresa = '" & Replace(pEmp, "'", "''") & "' and " & _
               "tplCodPlanoContas = '" & Replace(pCodPlContas, "'", "''") & "'"
        mAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        If mAdor.EOF Then
            CR_fGetNomePlContas = pCodPlContas
        Else
            CR_fGetNomePlContas = mAdor.Fields("tplDenominacao").Value
        End If
        If Not mAdor Is Nothing Then
            mAdor.Close()
        End If
        mAdor = Nothing
        mSQL = ""
    End Function

    ''' <summary>
    ''' Returns prjDenominacao for a project code, or an empty string when the project is not found
    ''' or the query fails.
    ''' </summary>
    Function CR_fGetNomeProjeto(ByVal pCodProjeto As String) As String
        Dim mAdor As ADODB.Recordset
        Dim mSQL As String
        mSQL = ""
        On Error GoTo L1

        mSQL = "SELECT * FROM PROJETO "
        mSQL = mSQL & " WHERE prjCodProjeto = '" & Replace(pCodProjeto, "'", "''") & "'"
        mAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        If mAdor.EOF Then
            CR_fGetNomeProjeto = ""
        Else
            CR_fGetNomeProjeto = mAdor.Fields("prjDenominacao").Value
        End If
Trata_Erro:
        If Not mAdor Is Nothing Then
            mAdor.Close()
        End If
        mAdor = Nothing
        Exit Function
L1:
        CR_fGetNomeProjeto = ""
        Resume Trata_Erro
    End Function

    '*********************************************************
    '*** Retorna o Nome de acordo com o Codigo Informado  ***
    '*********************************************************
    Function CR_fGetNomeProjetoAtividade(ByVal pCodProjeto As String, ByVal pCodAtividade As String) As String
        ' Looks up an activity by the pair of project code and activity code, since the activity
        ' code alone is not used as the key.
        Dim mAdor As ADODB.Recordset
        Dim mSQL As String
        mSQL = ""
        On Error GoTo L1

        mSQL = "SELECT * FROM PROJETO_ATIVIDADE "
        mSQL = mSQL & " WHERE CodProjeto = '" & Replace(pCodProjeto, "'", "''") & "'"
        mSQL = mSQL & " AND CodAtividade = '" & Replace(pCodAtividade, "'", "''") & "'"
        mAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        If mAdor.EOF Then
            CR_fGetNomeProjetoAtividade = ""
        Else
            CR_fGetNomeProjetoAtividade = mAdor.Fields("Denominacao").Value
        End If
Trata_Erro:
        If Not mAdor Is Nothing Then
            mAdor.Close()
        End If
        mAdor = Nothing
        Exit Function
L1:
        CR_fGetNomeProjetoAtividade = ""
        Resume Trata_Erro
    End Function

    '*********************************************************
    '*** Retorna o Nome de acordo com o Codigo Informado  ***
    '*********************************************************
    Function CR_fGetNomeProjetoTime(ByVal pCodTime As String) As String
        ' Returns the Denominacao of a project team by team code, or an empty string.
        Dim mAdor As ADODB.Recordset
        Dim mSQL As String
        mSQL = ""
        On Error GoTo L1

        mSQL = "SELECT * FROM PROJETO_TIME "
        mSQL = mSQL & " WHERE CodTime = '" & Replace(pCodTime, "'", "''") & "'"
        mAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        If mAdor.EOF Then
            CR_fGetNomeProjetoTime = ""
        Else
            CR_fGetNomeProjetoTime = mAdor.Fields("Denominacao").Value
        End If
Trata_Erro:
        If Not mAdor Is Nothing Then
            mAdor.Close()
        End If
        mAdor = Nothing
        Exit Function
L1:
        CR_fGetNomeProjetoTime = ""
        Resume Trata_Erro
    End Function

    ''' <summary>
    ''' Returns the name of a payroll item (rubrica) by its numeric code.
    ''' </summary>
    Function CR_fGetNomeRub(ByVal pRubCod As Long) As String
        On Error GoTo L1
        CR_fGetNomeRub = ""
        Dim mSQL As String
        mSQL = ""
        mSQL = "SELECT rubDenominacao "
        mSQL = mSQL & " FROM RUBRICA "
        ' The company is not a parameter; it comes from the class field mvarCodEmpTab, which must
        ' hold the intended company before this is called.
        mSQL = mSQL & " WHERE rubCodEmpresa ='" & Replace(mvarCodEmpTab, "'", "''") & "'"
        ' The Long code is appended by the & operator, e.g. 1050 produces rubCodigoRubrica = 1050.
        mSQL = mSQL & " AND rubCodigoRubrica = " & pRubCod
        Dim oADOR As ADODB.Recordset
        oADOR = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        If Not oADOR.EOF Then
            CR_fGetNomeRub = oADOR.Fields("rubDenominacao").Value
        End If
Trata_Erro:
        If Not oADOR Is Nothing Then
            oADOR.Close()
        End If
        oADOR = Nothing
        Exit Function
L1:
        CR_fGetNomeRub = ""
        Resume Trata_Erro
    End Function

    ''' <summary>
    ''' Returns sinNomeSindicato for a union code, using On Error Resume Next instead of a cleanup
    ''' label.
    ''' </summary>
    Function CR_fGetNomeSind(ByVal pCodSind As String) As String
        On Error Resume Next
        CR_fGetNomeSind = ""
        Dim mSql As String
        mSql = "SELECT * FROM SINDICATO WHERE sinCodSindicato = '" & Replace(pCodSind, "'", "''") & "'"
        Dim oAdor As ADODB.Recordset
        oAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSql, , 0)
        If Not oAdor.EOF Then
            CR_fGetNomeSind = oAdor.Fields("sinNomeSindicato").Value
        End If
        oAdor.Close()
        oAdor = Nothing
        mSql = ""

    End Function

    ''' <summary>
    ''' Same union-name lookup as CR_fGetNomeSind, but it selects only the name column and checks
    ''' mAdor for Nothing before closing it.
    ''' </summary>
    Function CR_fGetNomeSindicato(ByVal pCodSind As String) As String
        On Error Resume Next
        Dim mAdor As ADODB.Recordset
        Dim mSql As String
        mSql = "SELECT sinNomeSindicato FROM SINDICATO "
        mSql = mSql & " WHERE sinCodSindicato = '" & Replace(pCodSind, "'", "''") & "'"
        mAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSql, , 0)
        If mAdor.EOF Then
            CR_fGetNomeSindicato = ""
        Else
            CR_fGetNomeSindicato = mAdor.Fields("sinNomeSindicato").Value
        End If
        If Not mAdor Is Nothing Then
            mAdor.Close()
        End If
        mAdor = Nothing

    End Function

    ''' <summary>
    ''' Returns the grouping name for a company, group and subgroup, so all three keys must match.
    ''' </summary>
    Function CR_fGetNomeSubGrupo(ByVal pEmp As String, ByVal pCodGrupo As Long, ByVal pCodSubGrupo As Long) As String
        On Error Resume Next
        Dim mSql As String
        Dim oAdor As ADODB.Recordset

        mSql = ""
        mSql = "SELECT * FROM GRUPAMENTO"
        mSql = mSql & " WHERE gsgCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        mSql = mSql & " AND gsgCodGrupo = " & pCodGrupo
        mSql = mSql & " AND gsgCodSubGrupo = " & pCodSubGrupo
        oAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSql, , 0)
        If oAdor.EOF Then
            CR_fGetNomeSubGrupo = ""
        Else
            CR_fGetNomeSubGrupo = oAdor.Fields("gsgDenomGrupamento").Value
        End If
        If Not oAdor Is Nothing Then
            oAdor.Close()
        End If
        oAdor = Nothing

    End Function

    ''' <summary>
    ''' Returns the description of a dependent type code, or an empty string.
    ''' </summary>
    Function CR_fGetNomeTipoDependente(ByVal pCodTpDep As String) As String
        On Error GoTo L1
        CR_fGetNomeTipoDependente = ""
        Dim mSQL As String
        mSQL = ""
        mSQL = "SELECT * FROM TIPO_DEPEND "
        mSQL = mSQL & " WHERE tdpTipoDepend = '" & Replace(pCodTpDep, "'", "''") & "'"
        Dim oAdor As ADODB.Recordset
        oAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        If Not oAdor.EOF Then
            CR_fGetNomeTipoDependente = oAdor.Fields("tdpDescTpDepend").Value
        End If
Trata_Erro:
        If Not oAdor Is Nothing Then
            oAdor.Close()
        End If
        oAdor = Nothing
        Exit Function
L1:
        CR_fGetNomeTipoDependente = ""
        Resume Trata_Erro
    End Function

    ''' <summary>
    ''' Returns tppDenominacao for a person-type code, or an empty string.
    ''' </summary>
    Function CR_fGetNomeTipoPessoa(ByVal pCodTpPes As String) As String
        On Error GoTo L1
        CR_fGetNomeTipoPessoa = ""
        Dim mSQL As String
        mSQL = ""
        mSQL = "SELECT * FROM TIPO_PESSOA "
        mSQL = mSQL & " WHERE tppCodTipoPessoa = '" & Replace(pCodTpPes, "'", "''") & "'"
        Dim oAdor As ADODB.Recordset
        oAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        If Not oAdor.EOF Then
            CR_fGetNomeTipoPessoa = oAdor.Fields("tppDenominacao").Value
        End If
Trata_Erro:
        If Not oAdor Is Nothing Then
            oAdor.Close()
        End If
        oAdor = Nothing
        Exit Function
L1:
        CR_fGetNomeTipoPessoa = ""
        Resume Trata_Erro
    End Function

    ''' <summary>
    ''' Returns the question-type name for a numeric type code, or an empty string.
    ''' </summary>
    Function CR_fGetNomeTpQuestao(ByVal pTipoQuestao As Short) As String
        On Error GoTo L1
        CR_fGetNomeTpQuestao = ""
        Dim mSQL As String
        mSQL = ""
        mSQL = "SELECT * FROM SAU_TPQUESTAO"
        mSQL = mSQL & " WHERE "
        mSQL = mSQL & " stqTipoQuestao = " & pTipoQuestao
        Dim oAdor As ADODB.Recordset
        oAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        If Not oAdor.EOF Then
            CR_fGetNomeTpQuestao = oAdor.Fields("stqDenominacao").Value
        End If
Trata_Erro:
        If Not oAdor Is Nothing Then
            oAdor.Close()
        End If
        oAdor = Nothing
        Exit Function
L1:
        CR_fGetNomeTpQuestao = ""
        Resume Trata_Erro
    End Function

    ''' <summary>
    ''' Returns the benefit points stored for a person, with 0 for no row, a null value or an error.
    ''' </summary>
    Function CR_fGetNroPontosBenef(ByVal pCodPessoa As Integer) As Short
        On Error GoTo L1
        Dim mSQL As String
        Dim mAdor As ADODB.Recordset
        Dim i As Short
        mSQL = ""

        mSQL = "SELECT pffNroPontosBeneficio FROM PESSOA_FIS_FUNC "
        mSQL = mSQL & " WHERE pffCodPessoa = " & CStr(pCodPessoa)

        mAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        i = 0
        If Not mAdor.EOF Then
            ' Val reads the leading number from the prefixed text, e.g. 12 becomes "012" and then
            ' 12, and a null becomes "0" and then 0; CShort then narrows the result to Short.
            i = CShort(Val(0 & mAdor.Fields("pffNroPontosBeneficio").Value))
        End If
        CR_fGetNroPontosBenef = i
Trata_Erro:
        If Not mAdor Is Nothing Then
            mAdor.Close()
        End If
        mAdor = Nothing
        mSQL = ""
        Exit Function
L1:
        Dim mOk As Short
        ' The error is reported through CR_TrataErros with a benefit-specific label before 0 is
        ' returned.
        mOk = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Número de Pontos (Benefício)")
        CR_fGetNroPontosBenef = 0
        Resume Trata_Erro

    End Function

    ''' <summary>
    ''' Returns pffNroRegistro for a person, using -1 for both a missing row and an error, so
    ''' callers can tell those cases from a real registration number.
    ''' </summary>
    Public Function CR_fGetNroRegistro(ByVal pCodPessoa As Long) As Integer
        On Error GoTo L1
        Dim mSQL As String
        Dim mAdorL As ADODB.Recordset
        mSQL = ""
        mSQL = "SELECT pffNroRegistro FROM PESSOA_FIS_FUNC WHERE pffCodPessoa = " & CStr(pCodPessoa)
        mAdorL = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        If mAdorL.EOF Then
            CR_fGetNroRegistro = -1
        Else
            CR_fGetNroRegistro = mAdorL.Fields("pffNroRegistro").Value
        End If
Trata_Erro:
        If Not mAdorL Is Nothing Then
            mAdorL.Close()
        End If
        mAdorL = Nothing

        Exit Function
L1:
        CR_fGetNroRegistro = -1
        Resume Trata_Erro
    End Function

    ''' <summary>
    ''' Returns the eSocial registration as text, with CR77Lib.I_TpMatrESocial choosing which column
    ''' is used and which default applies.
    ''' </summary>
    Function CR_f77GetMatrESocial(ByVal pCodPessoa As Long) As String
        On Error GoTo L1
        Dim mAdor As ADODB.Recordset
        Dim mSQL As String = ""

        mSQL = "SELECT pffESMatrESocial"
        ' With setting 2, the text column pffESMatrESocialTx is also selected so the branch below
        ' can read it.
        If CR77Lib.I_TpMatrESocial = 2 Then
            mSQL = mSQL & " ,pffESMatrESocialTx "
        End If
        mSQL = mSQL & " FROM PESSOA_FIS_FUNC WHERE pffCodPessoa = " & CStr(pCodPessoa)

        mAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        ' Setting 1 uses the original column, and a missing row or null becomes "0"; otherwise the
        ' text column is used, and a missing row gives "".
        If CR77Lib.I_TpMatrESocial = 1 Then
            If mAdor.EOF Then
                CR_f77GetMatrESocial = "0"
            Else
                If IsDBNull(mAdor.Fields("PFFESmatresocial").Value) Then
                    CR_f77GetMatrESocial = "0"
                Else
                    CR_f77GetMatrESocial = mAdor.Fields("PFFESmatresocial").Value
                End If
            End If
        Else
            If mAdor.EOF Then
                CR_f77GetMatrESocial = ""
            Else
                ' Concatenating with "" turns a null text registration into an empty string.
                CR_f77GetMatrESocial = "" & mAdor.Fields("PFFESmatresocialTx").Value
            End If
        End If
Trata_Erro:
        If Not mAdor Is Nothing Then
            mAdor.Close()
        End If
        mAdor = Nothing
        Exit Function
L1:
        ' The error default follows the same setting as the normal path, so callers see "0" in
        ' mode 1 and "" otherwise.
        If CR77Lib.I_TpMatrESocial = 1 Then
            CR_f77GetMatrESocial = "0"
        Else
            CR_f77GetMatrESocial = ""
        End If
        Resume Trata_Erro
    End Function

    ''' <summary>
    ''' Returns rldNroTabelas for a report identifier and detail code, or 0 when absent or on error.
    ''' </summary>
    Function CR_fGetNroTabRel(ByVal pCodIdent As String, ByVal pCodRelat As String) As Short
        On Error GoTo L1
        Dim mSQL As String = ""
        Dim mAdor As ADODB.Recordset
        CR_fGetNroTabRel = 0
        mSQL = "SELECT * FROM RELDOC_DETAL "
        mSQL = mSQL & " WHERE rldCodIdent = '" & Replace(pCodIdent, "'", "''") & "'"
        mSQL = mSQL & " AND  rldCodDetal = '" & Replace(pCodRelat, "'", "''") & "'"
        mAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        If Not mAdor.EOF Then
            CR_fGetNroTabRel = mAdor.Fields("rldNroTabelas").Value
        End If
Trata_Erro:
        If Not mAdor Is Nothing Then
            mAdor.Close()
        End If
        mAdor = Nothing
        Exit Function
L1:
        CR_fGetNroTabRel = 0
        Resume Trata_Erro
    End Function

    ''' <summary>
    ''' Joins the four candidate observation columns into one string, or returns an empty string
    ''' when the candidate row does not exist.
    ''' </summary>
    Function CR_fGetObsCandidato(ByVal pCodPessoa As Integer) As String
        Dim mSQL As String = ""
        Dim mAdor As ADODB.Recordset
        Dim mObs As String = ""
        Dim mObs1 As String = ""
        Dim mObs2 As String = ""
        Dim mObs3 As String = ""

        On Error GoTo L1
        CR_fGetObsCandidato = ""
        mObs = ""
        mObs1 = ""
        mObs2 = ""
        mObs3 = ""
        mSQL = "SELECT pcaObservacao, pcaObservacao1, pcaObservacao2, pcaObservacao3 FROM PESSOA_CANDIDATO "
        mSQL = mSQL & " WHERE pcaCodPessoa = " & CStr(pCodPessoa)
        mAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        If Not mAdor.EOF Then
            ' Each column is checked for DBNull separately, so a null one adds nothing while the
            ' others are still included.
            If Not IsDBNull(mAdor.Fields("pcaObservacao").Value) Then
                mObs = Trim(mAdor.Fields("pcaObservacao").Value)
            End If
            If Not IsDBNull(mAdor.Fields("pcaObservacao1").Value) Then
                mObs1 = Trim(mAdor.Fields("pcaObservacao1").Value)
            End If
            If Not IsDBNull(mAdor.Fields("pcaObservacao2").Value) Then
                mObs2 = Trim(mAdor.Fields("pcaObservacao2").Value)
            End If
            If Not IsDBNull(mAdor.Fields("pcaObservacao3").Value) Then
                mObs3 = Trim(mAdor.Fields("pcaObservacao3").Value)
            End If
            ' The parts are joined with no separator after trimming, e.g. "Bom " and "aluno" give
            ' "Bomaluno".
            CR_fGetObsCandidato = mObs & mObs1 & mObs2 & mObs3
        End If
Trata_Erro:
        If Not mAdor Is Nothing Then
            mAdor.Close()
        End If
        mAdor = Nothing
        Exit Function
L1:
        CR_fGetObsCandidato = ""
        Resume Trata_Erro
    End Function

    ''' <summary>
    ''' Returns the trimmed pfuObservacao for a person from PESSOA_FUNC, with an empty string for no
    ''' row, a null or an error.
    ''' </summary>
    Function CR_fGetObsPFU(ByVal pCodPessoa As Integer) As String
        On Error GoTo L1
        CR_fGetObsPFU = ""
        Dim mSQL As String = ""
        mSQL = "SELECT pfuObservacao FROM PESSOA_FUNC "
        mSQL = mSQL & " WHERE pfuCodPessoa = " & CStr(pCodPessoa)
        Dim mAdor As ADODB.Recordset
        mAdor = CR77LibLogin.ZENTATRA.BDConexao.Execute(mSQL, , 0)
        If Not mAdor.EOF Then
            ' Skipping nulls avoids passing DBNull to Trim, so a null observation keeps the empty
            ' default set at the start.
            If Not IsDBNull(mAdor.Fields("pfuObservacao").Value) Then
                CR_fGetObsPFU = Trim(mAdor.Fields("pfuObservacao").Value)
            End If
        End If
Trata_Erro:
        If Not mAdor Is Nothing Then
            mAdor.Close()
        End If
        mAdor = Nothing
        Exit Function
L1:
        CR_fGetObsPFU = ""
        Resume Trata_Erro
    End Function

End Class
