' Looks up single values by code in database tables through the shared connection
' CR77LibLogin.HSIS.BDConexao. The values include names and descriptions, eSocial parameters, a
' rubric code, doctor CRM numbers and codes, and whether a person's situation or trust-function
' role overlaps a date range. Every function builds its SQL by concatenation, runs it, reads only
' the first row if there is one, then closes and releases the recordset in a shared exit block.
' The functions share no state and need no call order. Most return an empty string, zero or False
' when no row is found or an error occurs.
Partial Friend Class o77CRLib

#Region "Busca descrições"

    ''' <summary>
    ''' Returns the first matching line's denomination, or "" when none matches. With pHabilitado =
    ''' 1 only rows with linHabilitado 0 or Null count; any other value applies no filter. Because
    ''' of On Error Resume Next, no error ever reaches the caller.
    ''' </summary>
    Function CR_f77GetNomeLinha(ByVal pCodLinha As String, ByVal pHabilitado As Short) As String
        On Error Resume Next

        Dim rs As ADODB.Recordset
        Dim sSql As String

        sSql = "SELECT * FROM LINHA "
        CR_f77GetNomeLinha = ""

        ' Doubling single quotes keeps the code inside the SQL literal, so O'K is sent as 'O''K'.
        sSql = sSql & " WHERE linCodLinha = '" & Replace(pCodLinha, "'", "''") & "'"
        If pHabilitado = 1 Then
            sSql = sSql & " AND (linHabilitado = 0 OR linHabilitado Is Null)"
        End If

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSql)

        If rs.EOF Then
            CR_f77GetNomeLinha = ""
        Else
            CR_f77GetNomeLinha = rs.Fields("linDenominacao").Value
        End If

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
    End Function

    ''' <summary>
    ''' Errors are reported through CR_ExibeErros with code 16 before cleanup, so the caller also
    ''' gets "" on failure.
    ''' </summary>
    Function CR_f77GetNomeLinhaNeg(ByVal pCodEmp As String, ByVal pCodLinha As String) As String
        On Error GoTo Erro

        Dim rs As ADODB.Recordset
        Dim sSql As String
        Dim iResp As Short

        sSql = "SELECT Descricao FROM LINHA_NEGOCIO"
        CR_f77GetNomeLinhaNeg = ""

        sSql = sSql & " WHERE CodEmpresa= '" & Replace(pCodEmp, "'", "''") & "'"
        sSql = sSql & " and CodLinha = '" & Replace(pCodLinha, "'", "''") & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSql)

        If Not rs.EOF Then
            ' Prefixing "" turns a Null Descricao into an empty string instead of a conversion
            ' error.
            CR_f77GetNomeLinhaNeg = "" & rs.Fields("Descricao").Value
        End If

resume_exit:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function

Erro:
        iResp = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Nome Linha Negócio", 0)
        Resume resume_exit
    End Function

    ''' <summary>
    ''' The lotação is searched under the company that EMPRESA_DESCRITOR maps from pEmp through
    ''' dcrCodEmpLotac, not directly under pEmp.
    ''' </summary>
    Function CR_f77GetNomeLotacao(ByVal pEmp As String, ByVal pCodLotacao As String) As String
        Dim rs As ADODB.Recordset
        Dim sSql As String = ""

        On Error GoTo Erro

        CR_f77GetNomeLotacao = ""
        sSql = "SELECT * FROM LOTACAO, EMPRESA_DESCRITOR "
        sSql = sSql & " WHERE dcrCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        sSql = sSql & " And dcrCodEmpLotac = lotCodEmpresa"
        sSql = sSql & " AND lotCodLotacao = '" & Replace(pCodLotacao, "'", "''") & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSql)

        If Not rs.EOF Then
            ' No "" prefix here, so a Null lotDenominacao fails the conversion to String; the
            ' handler then returns "".
            CR_f77GetNomeLotacao = rs.Fields("lotDenominacao").Value
        End If

Resume_Exit:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing

        Exit Function

Erro:
        CR_f77GetNomeLotacao = ""
        Resume Resume_Exit

    End Function

    ''' <summary>
    ''' Reads the same row as CR_f77GetSituacaoProcSeletivo but returns pslDenominacao; "" when not
    ''' found or on error.
    ''' </summary>
    Function CR_f77GetNomeProcSeletivo(ByVal pCodEmpresa As String, ByVal pCodProcSeletivo As String) As String
        On Error GoTo Erro

        Dim rs As ADODB.Recordset
        Dim sSql As String

        sSql = "SELECT * FROM RES_PROC_SELETIVO"
        CR_f77GetNomeProcSeletivo = ""

        sSql = sSql & " WHERE pslCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "' AND pslCodProcSeletivo = '" & Replace(pCodProcSeletivo, "'", "''") & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSql)

        If rs.EOF Then
        Else
            CR_f77GetNomeProcSeletivo = rs.Fields("pslDenominacao").Value
        End If

Resume_Exit:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing

        Exit Function

Erro:
        CR_f77GetNomeProcSeletivo = ""
        Resume Resume_Exit

    End Function

    Function CR_f77GetSituacaoProcSeletivo(ByVal pCodEmpresa As String, ByVal pCodProcSeletivo As String) As Short
        On Error GoTo Erro

        Dim rs As ADODB.Recordset
        Dim sSql As String

        sSql = "SELECT * FROM RES_PROC_SELETIVO"
        CR_f77GetSituacaoProcSeletivo = 0

        sSql = sSql & " WHERE pslCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "' AND pslCodProcSeletivo = '" & Replace(pCodProcSeletivo, "'", "''") & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSql)

        If rs.EOF Then
        Else
            ' Concatenating onto 0 makes Null read as "0". Status 3 gives "03", which converts
            ' back to Short 3. A value that cannot convert or overflows Short goes to the handler
            ' and yields 0.
            CR_f77GetSituacaoProcSeletivo = 0 & rs.Fields("pslStatus").Value
        End If

Resume_Exit:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing

        Exit Function

Erro:
        CR_f77GetSituacaoProcSeletivo = 0
        Resume Resume_Exit

    End Function

    ''' <summary>
    ''' Same pattern as CR_f77GetNomeLinhaNeg, reading PROJETO_LINHA_NEGOCIO.Denominacao by company
    ''' and project.
    ''' </summary>
    Function CR_f77GetNomeProjetoLinhaNeg(ByVal pCodEmp As String, ByVal pCodProjeto As String) As String
        On Error GoTo Erro

        Dim rs As ADODB.Recordset
        Dim sSql As String
        Dim iResp As Short

        sSql = "SELECT Denominacao FROM PROJETO_LINHA_NEGOCIO"
        CR_f77GetNomeProjetoLinhaNeg = ""

        sSql = sSql & " WHERE CodEmpresa= '" & Replace(pCodEmp, "'", "''") & "'"
        sSql = sSql & " and CodProjeto = '" & Replace(pCodProjeto, "'", "''") & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSql)

        If Not rs.EOF Then
            CR_f77GetNomeProjetoLinhaNeg = "" & rs.Fields("Denominacao").Value
        End If

resume_exit:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function

Erro:
        iResp = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Nome do Projeto da Linha de Negócio", 0)
        Resume resume_exit
    End Function

#End Region

#Region "Pesquisa de códigos do GSE"

    Function CR_f77GetNomeGSECargo(ByVal pEmp As String, ByVal pCodcargo As String) As String
        On Error GoTo Erro

        Dim oRs As ADODB.Recordset
        Dim sSql As String

        sSql = "SELECT Denominacao FROM GSE_CARGO "
        CR_f77GetNomeGSECargo = ""

        sSql = sSql & " WHERE CodEmpresa = '" & Replace(pEmp, "'", "''") & "' "
        sSql = sSql & " AND CodGSE ='" & Replace(pCodcargo, "'", "''") & "'"

        oRs = CR77LibLogin.HSIS.BDConexao.Execute(sSql)

        If Not oRs.EOF Then
            ' The denomination is trimmed, so padding stored in the column is removed before
            ' returning.
            CR_f77GetNomeGSECargo = Trim(oRs.Fields("Denominacao").Value) & ""
        End If

Resume_Exit:
        If Not oRs Is Nothing Then
            oRs.Close()
        End If
        oRs = Nothing

        Exit Function

Erro:
        CR_f77GetNomeGSECargo = ""
        Resume Resume_Exit

    End Function
#End Region

#Region "Interfaces com ESocial"

    ''' <summary>
    ''' The institution is keyed by its code alone, with no company filter; "" is returned on no
    ''' match or error.
    ''' </summary>
    Function CR_f77GetNomeInstEnsino(ByVal pCodigo As String) As String
        Dim rs As ADODB.Recordset
        Dim sSql As String = ""

        On Error GoTo Erro

        sSql = "SELECT eieNomeInstEnsino FROM ESO_INST_ENSINO "
        sSql = sSql & " WHERE eieCodInstEnsino='" & Replace(pCodigo, "'", "''") & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSql)

        If rs.EOF Then
            CR_f77GetNomeInstEnsino = ""
        Else
            CR_f77GetNomeInstEnsino = rs.Fields("eieNomeInstEnsino").Value
        End If

Resume_Exit:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing

        Exit Function

Erro:
        CR_f77GetNomeInstEnsino = ""
        Resume Resume_Exit

    End Function

#Region "Parametrização eSocial"
    ''' <summary>
    ''' Returns the trimmed content of the company's eSocial parameter number pNroPar, or "" when
    ''' the parameter is absent.
    ''' </summary>
    Function CR_f77GetParamEmpESocial(ByVal pCodEmp As String, ByVal pNroPar As Short) As String
        On Error GoTo Erro

        Dim rs As ADODB.Recordset
        Dim sSql As String
        Dim iResp As Integer

        sSql = "SELECT * FROM PARAMETRO_ESOCIAL_EMPRESA "
        CR_f77GetParamEmpESocial = ""

        sSql = sSql & " WHERE parEmpCodEmpresa = '" & Replace(pCodEmp, "'", "''") & "'"
        ' pNroPar is numeric, so it is appended without quotes.
        sSql = sSql & " AND parEmpNroSequencial= " & pNroPar

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSql)

        If Not rs.EOF Then
            CR_f77GetParamEmpESocial = Trim(rs.Fields("parEmpConteudoParam").Value) & ""
        Else
            CR_f77GetParamEmpESocial = ""
        End If

Resume_Exit:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing

        Exit Function

Erro:
        CR_f77GetParamEmpESocial = ""
        ' The CR_TrataErros answer drives recovery. vbRetry re-runs the failing statement and
        ' vbIgnore continues after it. Any other answer goes to cleanup with "" already set.
        iResp = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Parâmetro de Empresa eSocial")

        Select Case iResp
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select
        Resume Resume_Exit

    End Function

    ''' <summary>
    ''' Same as CR_f77GetParamEmpESocial but keyed also by branch number; the error handling with
    ''' retry, ignore or exit is identical.
    ''' </summary>
    Function CR_f77GetParamFilialESocial(ByVal pCodEmp As String, ByVal pNroFilial As Short,
                                         ByVal pNroPar As Short) As String
        On Error GoTo Erro

        Dim rs As ADODB.Recordset
        Dim sSql As String
        Dim iResp As Short

        sSql = "SELECT * FROM PARAMETRO_ESOCIAL_FILIAL "
        CR_f77GetParamFilialESocial = ""

        sSql = sSql & " WHERE parFilCodEmpresa = '" & Replace(pCodEmp, "'", "''") & "'"
        sSql = sSql & " AND parFilNroFilial = " & pNroFilial
        sSql = sSql & " AND parFilNroSequencial= " & pNroPar

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSql)

        If Not rs.EOF Then
            CR_f77GetParamFilialESocial = Trim(rs.Fields("parFilConteudoParam").Value) & ""
        Else
            CR_f77GetParamFilialESocial = ""
        End If

Resume_Exit:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing

        Exit Function
Erro:
        CR_f77GetParamFilialESocial = ""
        iResp = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Parâmetro de Filial eSocial")
        Select Case iResp
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select
        Resume Resume_Exit
    End Function

    ''' <summary>
    ''' On success pRub receives the rubric code of the first row linked to pVinc, and True is
    ''' returned. When there is no match, message 251 is shown, pRub is left unchanged and False is
    ''' returned.
    ''' </summary>
    Function CR_f77GetRubVinculo(ByVal pVinc As String, ByRef pRub As Integer) As Boolean
        Dim rs As ADODB.Recordset
        Dim sSql As String = ""
        Dim iResp As Short

        On Error GoTo Erro

        sSql = "SELECT rubCodigoRubrica FROM RUBRICA WHERE "
        sSql = sSql & " rubVinculacao ='" & Replace(pVinc, "'", "''") & "'"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSql)
        If Not rs.EOF Then
            pRub = rs.Fields("rubCodigoRubrica").Value
            CR_f77GetRubVinculo = True
        Else
            iResp = CR77Lib.oErr.CR_Msg(251, 16, "Vínculo: " & pVinc)
            CR_f77GetRubVinculo = False
        End If

Resume_exit:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        sSql = ""
        Exit Function

Erro:
        CR_f77GetRubVinculo = False
        Resume Resume_exit

    End Function

#End Region

    ''' <summary>
    ''' Returns the CRM number of doctor pCodMedico in company pEmp, or "" if absent or on error.
    ''' CR_f77GetMedicoPeloCRM does the reverse lookup.
    ''' </summary>
    Function CR_f77GetNrCrmMedico(ByVal pEmp As String, ByVal pCodMedico As Integer) As String
        On Error GoTo Erro

        Dim oRs As ADODB.Recordset
        Dim sSql As String

        sSql = "SELECT * FROM SAU_MEDICO "
        CR_f77GetNrCrmMedico = ""

        sSql = sSql & " WHERE smdCodempresa = '" & Replace(pEmp, "'", "''") & "'"
        sSql = sSql & " AND smdCodMedico = " & pCodMedico

        oRs = CR77LibLogin.HSIS.BDConexao.Execute(sSql)

        If Not oRs.EOF Then
            CR_f77GetNrCrmMedico = oRs.Fields("smdNroCRM").Value
        End If

Resume_Exit:
        If Not oRs Is Nothing Then
            oRs.Close()
        End If
        oRs = Nothing

        Exit Function

Erro:
        CR_f77GetNrCrmMedico = ""
        Resume Resume_Exit

    End Function

    Function CR_f77GetMedicoPeloCRM(ByVal pEmp As String, ByVal pNrCRM As String) As Integer
        On Error GoTo Erro

        Dim oRs As ADODB.Recordset
        Dim sSql As String

        sSql = "SELECT * FROM SAU_MEDICO "
        CR_f77GetMedicoPeloCRM = 0

        sSql = sSql & " WHERE smdCodempresa = '" & Replace(pEmp, "'", "''") & "'"
        sSql = sSql & " AND smdNroCRM = '" & Replace(pNrCRM, "'", "''") & "'"

        oRs = CR77LibLogin.HSIS.BDConexao.Execute(sSql)

        If Not oRs.EOF Then
            ' The "0" prefix turns a Null code into 0, and code 125 becomes "0125", which converts
            ' to 125.
            CR_f77GetMedicoPeloCRM = 0 & oRs.Fields("smdCodMedico").Value
        End If

Resume_Exit:
        If Not oRs Is Nothing Then
            oRs.Close()
        End If
        oRs = Nothing

        Exit Function

Erro:
        CR_f77GetMedicoPeloCRM = 0
        Resume Resume_Exit

    End Function

#End Region

#Region "Funções para pesquisa Situações específicas de pessoas e usuário do ponto"

    ''' <summary>
    ''' Only the existence of a matching row matters; the sort order does not affect the Boolean
    ''' returned.
    ''' </summary>
    Function CR_f77GetSitEspecifPessoa(ByVal pCodPessoa As Integer, ByVal pDtIni As String,
                                       ByVal pDtFim As String, ByVal pSit As String) As Boolean

        On Error GoTo Erro

        Dim rs As ADODB.Recordset
        Dim rs2 As ADODB.Recordset
        Dim sSql As String
        Dim iResp As Short
        '-------------------------------------------
        'CR_f77GetSitEspecifPessoa: Identifica situação específica da pessoa
        '--------------------------------------------
        'RETORNO:   True   - Pessoa está na situação especificada
        '           False  - Pessoa não está no período
        '-------------------------------------------

        sSql = "SELECT * FROM SITUACAO_PESSOA WHERE"
        sSql = sSql & " sitCodPessoa=" & pCodPessoa
        ' Without a valid end date, any record ending on or after pDtIni matches; rows with a Null
        ' sitDataFim fail that comparison. With both dates, an overlap test is used. For example,
        ' for 01/03 to 31/03 a record from 15/02 to 10/03 matches, as does one starting 20/03 with
        ' no end.
        If Not VBLibrary.VB6Methods.IsDate6(pDtFim) Then
            sSql = sSql & " AND sitDataFim >=" & CR77Lib.oLib.CR_FormatData(pDtIni, CR77LibLogin.HSIS.BDClasse)
        Else
            sSql = sSql & " AND sitDataInicio <= " & CR77Lib.oLib.CR_FormatData(pDtFim, CR77LibLogin.HSIS.BDClasse)
            sSql = sSql & " AND (sitDataFim >=" & CR77Lib.oLib.CR_FormatData(pDtIni, CR77LibLogin.HSIS.BDClasse)
            sSql = sSql & " OR sitDataFim is Null)"
        End If
        sSql = sSql & " AND sitCodSituacao = '" & Replace(pSit, "'", "''") & "'"
        sSql = sSql & " ORDER BY sitDataInicio ASC"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSql)

        If rs.EOF Then
            CR_f77GetSitEspecifPessoa = False
        Else
            CR_f77GetSitEspecifPessoa = True
        End If

Resume_Exit:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing

        If Not rs2 Is Nothing Then
            rs2.Close()
        End If

        rs2 = Nothing
        Exit Function

Erro:
        iResp = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Identificação de Situação Específica")
        CR_f77GetSitEspecifPessoa = False
        Resume Resume_Exit

    End Function


    ''' <summary>
    ''' Checks whether the person's absence (pTipo 1), vacation (2) or other event (any other value)
    ''' conflicts with a trust-function role. The titular check runs first, then the substitute
    ''' check. True means a conflict was found, and pMsg then holds the warning to show; pMsg is
    ''' left unchanged when False is returned.
    ''' </summary>
    Public Function CR_f77GetRestricaoFuncConf(ByVal pCodPessoa As Integer, ByVal pDtIni As String,
                                               ByVal pDtFim As String, ByVal pTipo As Short,
                                               ByRef pMsg As String) As Boolean
        On Error GoTo Erro

        Dim rs As ADODB.Recordset
        Dim sSql As String
        Dim iResp As Short

        sSql = ""
        CR_f77GetRestricaoFuncConf = False

        ' The titular check only applies to absences and vacations; other pTipo values go straight
        ' to the substitute check.
        If pTipo = 1 Or pTipo = 2 Then 'Situações de afastamento/Férias
            ' The conditions are grouped after gpsCodPessoa so the OR alternatives never escape
            ' the person filter. The closing parenthesis is added once both branches are built.
            sSql = "SELECT * FROM GRATIF_PESSOA where gpsCodPessoa = " & pCodPessoa
            sSql = sSql & " and ((gpsDataIniFuncConf <= " & CR77Lib.oLib.CR_FormatData(pDtIni, CR77LibLogin.HSIS.BDClasse)
            sSql = sSql & " and gpsDataFimFuncConf is null)"

            If Not VBLibrary.VB6Methods.IsDate6(pDtFim) Then
                ' With no end date, any assignment still open at pDtIni or ending on or after it
                ' counts.
                sSql = sSql & " or gpsDataFimFuncConf >= " & CR77Lib.oLib.CR_FormatData(pDtIni, CR77LibLogin.HSIS.BDClasse)
            Else
                ' The four alternatives cover assignments that start inside the range, lie wholly
                ' inside it, contain it, or end inside it.
                sSql = sSql & " or (gpsDataIniFuncConf >= " & CR77Lib.oLib.CR_FormatData(pDtIni, CR77LibLogin.HSIS.BDClasse)
                sSql = sSql & " and gpsDataFimFuncConf >= " & CR77Lib.oLib.CR_FormatData(pDtFim, CR77LibLogin.HSIS.BDClasse)
                sSql = sSql & " and gpsDataIniFuncConf <= " & CR77Lib.oLib.CR_FormatData(pDtFim, CR77LibLogin.HSIS.BDClasse) & ")"
                sSql = sSql & " or (gpsDataIniFuncConf >= " & CR77Lib.oLib.CR_FormatData(pDtIni, CR77LibLogin.HSIS.BDClasse)
                sSql = sSql & " and gpsDataFimFuncConf <= " & CR77Lib.oLib.CR_FormatData(pDtFim, CR77LibLogin.HSIS.BDClasse) & ")"
                sSql = sSql & " or (gpsDataIniFuncConf <= " & CR77Lib.oLib.CR_FormatData(pDtIni, CR77LibLogin.HSIS.BDClasse)
                sSql = sSql & " and gpsDataFimFuncConf >= " & CR77Lib.oLib.CR_FormatData(pDtFim, CR77LibLogin.HSIS.BDClasse) & ")"
                sSql = sSql & " or (gpsDataIniFuncConf <= " & CR77Lib.oLib.CR_FormatData(pDtIni, CR77LibLogin.HSIS.BDClasse)
                sSql = sSql & " and gpsDataFimFuncConf <= " & CR77Lib.oLib.CR_FormatData(pDtFim, CR77LibLogin.HSIS.BDClasse)
                sSql = sSql & " and gpsDataFimFuncConf >= " & CR77Lib.oLib.CR_FormatData(pDtIni, CR77LibLogin.HSIS.BDClasse) & ")"
            End If
            sSql = sSql & ")"

            rs = CR77LibLogin.HSIS.BDConexao.Execute(sSql)
            If Not rs.EOF Then
                CR_f77GetRestricaoFuncConf = True
                If pTipo = 1 Then
                    pMsg = "Titular da função de confiança sendo afastado! O substituto imediato receberá o valor da função de confiança no período em que o titular estiver afastado."
                Else
                    pMsg = "Titular da função de confiança saindo de férias! O substituto imediato receberá o valor da função de confiança no período em que o titular estiver de férias."
                End If
                ' When a conflict is found as titular, the substitute check is skipped and the
                ' titular message is kept.
                GoTo Resume_Exit
            End If
        End If

        ' Second check: the person is registered as an immediate substitute in
        ' HIST_FUNCAO_CONFIANCA.
        sSql = "SELECT * FROM HIST_FUNCAO_CONFIANCA WHERE CodPessoaSubstituto = " & pCodPessoa
        sSql = sSql & " and (DataDispensa is null"
        If VBLibrary.VB6Methods.IsDate6(pDtFim) Then
            ' AND binds tighter than OR. A record matches when it has no dispensation and was
            ' designated by pDtFim, or when it was designated between pDtIni and pDtFim. Without a
            ' valid pDtFim, only the open designation test remains.
            sSql = sSql & " AND DataDesignacao <= " & CR77Lib.oLib.CR_FormatData(pDtFim, CR77LibLogin.HSIS.BDClasse)
            sSql = sSql & " or (DataDesignacao >= " & CR77Lib.oLib.CR_FormatData(pDtIni, CR77LibLogin.HSIS.BDClasse)
            sSql = sSql & " and DataDesignacao <= " & CR77Lib.oLib.CR_FormatData(pDtFim, CR77LibLogin.HSIS.BDClasse) & ")"
        End If
        sSql = sSql & ")"

        ' The recordset from the titular query may still be open, so it is closed before rs is
        ' reused.
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        rs = CR77LibLogin.HSIS.BDConexao.Execute(sSql)

        If rs.EOF Then
            CR_f77GetRestricaoFuncConf = False
        Else
            CR_f77GetRestricaoFuncConf = True
            If pTipo = 1 Then
                pMsg = "Substituto de confiança sendo afastado! Outro substituto imediato deve ser nomeado."
            ElseIf pTipo = 2 Then
                pMsg = "Substituto de confiança saindo de férias! Outro substituto imediato deve ser nomeado."
            Else
                ' Any pTipo other than 1 or 2 is reported as a termination.
                pMsg = "Substituto de confiança sendo desligado! Outro substituto imediato deve ser nomeado."
            End If
        End If

Resume_Exit:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing

        Exit Function

Erro:
        ' Errors are reported through CR_TrataErros without retry, and False is returned after
        ' cleanup.
        iResp = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Pesquisa Função de Confiança")
        CR_f77GetRestricaoFuncConf = False
        Resume Resume_Exit
    End Function

#End Region

End Class
