' Each function runs one or two SQL lookups on the shared connection HSIS.BDConexao and turns the
' first row (or a loop over the rows) into a scalar result or ByRef outputs. String arguments are
' embedded with single quotes doubled, and dates go through CR_FormatData for the active
' HSIS.BDClasse. Most functions share one shape: set a default result, query, read, then close the
' recordset in a FimProc block that both the success path and the TrataErro path pass through. The
' three OIT functions all depend on holiday entries with TipoOcorrencia 2. CR_f77RegraOIT checks
' whether a person qualifies under parameters 14 to 17, CR_f77RegraOITFeriados counts holidays in
' a period, and CR_f77VerifDiaNaoTrab tests a single day.
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports VBLibrary

Partial Friend Class o77CRLib

    ''' <summary>
    ''' Returns sinEstabilLicMater for the given union code, or 0 when no row exists or the column
    ''' is null; with On Error Resume Next, failures are not reported and execution carries on to
    ''' the next line.
    ''' </summary>
    Public Function CR_fGetEstabilSindicato(ByVal pCodSind As String) As Short

        Dim sSQL As String
        Dim rsCadInfo As ADODB.Recordset
        '---------------------------------------------------------------------------------------
        On Error Resume Next

        sSQL = "SELECT * FROM SINDICATO "
        ' False converted to a Short is 0, so 0 is the starting result before the query runs.
        CR_fGetEstabilSindicato = False

        ' Doubling single quotes keeps the literal intact, e.g. D'ANGELO becomes D''ANGELO inside
        ' the quotes.
        sSQL = sSQL & " WHERE sinCodSindicato = '" & Replace(pCodSind, "'", "''") & "'"
        rsCadInfo = HSIS.BDConexao.Execute(sSQL)

        If rsCadInfo.EOF Then
            CR_fGetEstabilSindicato = 0
        Else
            If Not IsDBNull(rsCadInfo.Fields("sinEstabilLicMater").Value) Then
                CR_fGetEstabilSindicato = rsCadInfo.Fields("sinEstabilLicMater").Value
            Else
                CR_fGetEstabilSindicato = 0
            End If
        End If
        ' Guards Close against a recordset that Execute never assigned.
        If Not rsCadInfo Is Nothing Then
            rsCadInfo.Close()
        End If
        rsCadInfo = Nothing

    End Function

    ''' <summary>
    ''' Returns the evlEstoque value for one company, voucher line and branch, or 0 when no row
    ''' matches or any error occurs.
    ''' </summary>
    Public Function CR_fGetEstqVlTrans(ByVal pCodEmpresa As String, ByVal pCodLinha As String, ByVal pNroFilial As Short) As Double

        Dim sSQL As String = ""
        Dim rsTemp As ADODB.Recordset
        '---------------------------------------------------------------------------------------
        On Error GoTo TrataErro

        CR_fGetEstqVlTrans = 0

        sSQL = "SELECT * FROM ESTQ_VALE_TRANSP WHERE evlCodLinha = '" & Replace(pCodLinha, "'", "''") & "'"
        sSQL = sSQL & " AND  evlCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
        sSQL = sSQL & " AND evlNroFilial = " & pNroFilial

        rsTemp = HSIS.BDConexao.Execute(sSQL)

        ' Prepending "0" to the field text turns 15 into "015", which keeps the same numeric value
        ' when passed to CR_fFormataValor.
        If Not rsTemp.EOF Then CR_fGetEstqVlTrans = CR77Lib.oLib.CR_fFormataValor(0 & rsTemp.Fields("evlEstoque").Value)

' Shared exit point: both the normal path and TrataErro reach this cleanup, so the recordset is
' closed exactly here.
FimProc:

        If Not rsTemp Is Nothing Then rsTemp.Close()
        rsTemp = Nothing

        sSQL = ""
        Exit Function
TrataErro:
        Dim iRet As CR_RetDesc
        ' The branch and line are added to the error text so the reported message identifies which
        ' stock lookup failed.
        iRet = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, CR_Errors.RetornoDesc, "Busca Estoque - Filial: " & pNroFilial & " Linha: " & pCodLinha)
        CR_fGetEstqVlTrans = 0
        GoTo FimProc

    End Function

    ''' <summary>
    ''' Returns pesNroFilial for the person, using -1 both for "person not found" and for any error,
    ''' so callers cannot tell those two cases apart.
    ''' </summary>
    Public Function CR_fGetFilialPessoa(ByVal pCodPessoa As Integer) As Short

        Dim sSQL As String = ""
        Dim rsTemp As ADODB.Recordset
        '---------------------------------------------------------------------------------------
        On Error GoTo TrataErro

        CR_fGetFilialPessoa = -1

        sSQL = "SELECT pesNroFilial FROM PESSOA_PESS "
        ' pCodPessoa is an Integer, so it goes into the SQL unquoted.
        sSQL = sSQL & " WHERE pesCodPessoa = " & pCodPessoa

        rsTemp = HSIS.BDConexao.Execute(sSQL)
        If Not rsTemp.EOF Then
            CR_fGetFilialPessoa = rsTemp.Fields("pesNroFilial").Value
        End If

FimProc:

        If Not rsTemp Is Nothing Then rsTemp.Close()
        rsTemp = Nothing

        Exit Function
TrataErro:
        CR_fGetFilialPessoa = -1
        GoTo FimProc

    End Function

    ''' <summary>
    ''' Returns True only when the person exists across MATRICULA_EXTERNA, PESSOA_PESS and
    ''' PESSOA_FUNC and passes rules 1, 3 and 4 from PARAMETRO_FERIAS. Rule 2 only fills
    ''' pTpRetornoFer. A failing rule 1 or 2 aborts at once through FimProc with False; rules 3 and
    ''' 4 only raise their flags. pTpRetornoFer may already be set when a later rule makes the
    ''' result False.
    ''' </summary>
    Public Function CR_f77RegraOIT(ByVal pCodPessoa As Integer, ByRef pTpRetornoFer As Short) As Boolean

        Dim sSQL As String = ""
        Dim rsPesEmp As ADODB.Recordset
        Dim rsRetHeader As ADODB.Recordset
        Dim iValidaRegra1 As Boolean = False
        Dim iValidaRegra2 As Boolean = False
        Dim iValidaRegra3 As Boolean = False
        Dim iValidaRegra4 As Boolean = False
        Dim dDataParam As Date
        '---------------------------------------------------------------------------------------
        On Error GoTo TrataErro

        CR_f77RegraOIT = False

        'Verifica se a pessoa esta ativa e se a empresa faz parte do script
        sSQL = "SELECT mteCodEmpresa, mteNroFilial, mteCodPessoa, pestipopessoa, pfuDtInicioContrato"
        sSQL = sSQL & " FROM MATRICULA_EXTERNA, PESSOA_PESS, PESSOA_FUNC"
        sSQL = sSQL & " WHERE mteCodPessoa = pesCodPessoa"
        sSQL = sSQL & " AND pesCodPessoa = pfuCodPessoa"
        sSQL = sSQL & " AND mteCodPessoa = " & pCodPessoa

        'Veriticando se a pessoa existe em PESSOA_FUNC
        rsPesEmp = HSIS.BDConexao.Execute(sSQL)

        ' No joined person row means False, and pTpRetornoFer is left untouched.
        If rsPesEmp.EOF Then GoTo FimProc

        sSQL = "SELECT * FROM PARAMETRO_FERIAS"
        sSQL = sSQL & " WHERE (pfrNroParametro= 14  Or pfrNroParametro= 15"
        sSQL = sSQL & " Or pfrNroParametro= 16 Or pfrNroParametro= 17)"
        ' The ascending order processes every occurrence of parameter 14 before 15, 16 and 17, so
        ' a rule 1 abort happens before pTpRetornoFer is written.
        sSQL = sSQL & " ORDER BY pfrNroParametro ASC, pfrNroOcorPar ASC"

        rsRetHeader = HSIS.BDConexao.Execute(sSQL)

        If rsRetHeader.EOF Then GoTo FimProc

        Do While Not rsRetHeader.EOF

            'Regra 1 pode ser incluido apos esta data
            Select Case rsRetHeader.Fields("pfrNroParametro").Value
                ' Rule 1: the parameter holds a cut-off date, and a contract starting after it
                ' aborts. Example: with a parameter of 01/03/2020, a contract starting 05/03/2020
                ' gives DateDiff = 4 > 0 and returns False, while one starting on 01/03/2020 gives
                ' 0 and passes. A null or non-date value also aborts.
                Case 14
                    If IsDBNull(rsRetHeader.Fields("pfrValor").Value) Then GoTo FimProc
                    If Not IsDate(rsRetHeader.Fields("pfrValor").Value) Then GoTo FimProc
                    dDataParam = CDate(rsRetHeader.Fields("pfrValor").Value)
                    If DateDiff("d", dDataParam, rsPesEmp.Fields("pfuDtInicioContrato").Value) > 0 Then GoTo FimProc
                    iValidaRegra1 = True

                    'Regra 2 ponto inicial para preenchimento do tipo de retorno
                Case 15
                    If IsDBNull(rsRetHeader.Fields("pfrValor").Value) Then GoTo FimProc
                    If Not IsNumeric(rsRetHeader.Fields("pfrValor").Value) Then GoTo FimProc
                    ' Only 1 or 2 are accepted as the return type; any other numeric value aborts
                    ' with False.
                    If rsRetHeader.Fields("pfrValor").Value <> 1 And _
                     rsRetHeader.Fields("pfrValor").Value <> 2 Then GoTo FimProc

                    pTpRetornoFer = rsRetHeader.Fields("pfrValor").Value
                    iValidaRegra2 = True

                    'Regra 3 informação visual pode ser marcada
                Case 16
                    'Verifica o Tipo de Pessoa do parâmetro
                    If Not IsDBNull(rsRetHeader.Fields("pfrValor").Value) Then
                        'Tipo de pessoa está no parâmetro 16, RETORNO 3, que devem ser incluidos no relatório
                        If Trim(rsRetHeader.Fields("pfrValor").Value) = rsPesEmp.Fields("pesTipoPessoa").Value Then
                            iValidaRegra3 = True
                        End If
                    End If

                    'Regra 4 - 
                Case 17
                    'Verifica o codigo da Empresa e Filial para validar o relatório
                    If Not IsDBNull(rsRetHeader.Fields("pfrValor").Value) Then
                        ' The value has the form company-hyphen-branch, e.g. "BAG - 1". The
                        ' trimmed text before the first hyphen ("BAG") must equal mteCodEmpresa,
                        ' and Val of the text after it (1) must equal mteNroFilial. Only the first
                        ' row of rsPesEmp is compared.
                        If Trim(Left(rsRetHeader.Fields("pfrValor").Value, InStr(rsRetHeader.Fields("pfrValor").Value, "-") - 1)) = rsPesEmp.Fields("mteCodEmpresa").Value _
                            And Val(Mid(rsRetHeader.Fields("pfrValor").Value, InStr(rsRetHeader.Fields("pfrValor").Value, "-") + 1)) = rsPesEmp.Fields("mteNroFilial").Value Then
                            iValidaRegra4 = True
                        End If
                    End If

            End Select

            rsRetHeader.MoveNext()
        Loop

        'Valida se rsRetHeader viu 1 empresa valida, no caso só pode um valor nas tres regras
        If iValidaRegra1 And iValidaRegra3 And iValidaRegra4 Then
            CR_f77RegraOIT = True
        End If

' Either recordset may still be Nothing when an early GoTo reached here, hence the checks before
' each Close.
FimProc:
        If Not rsPesEmp Is Nothing Then rsPesEmp.Close()
        rsPesEmp = Nothing
        If Not rsRetHeader Is Nothing Then rsRetHeader.Close()
        rsRetHeader = Nothing

        Exit Function
TrataErro:
        CR_f77RegraOIT = False
        Dim iRet As CR_RetDesc
        iRet = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, CR_Errors.RetornoDesc, "Verifica Regra OIT")
        GoTo FimProc

    End Function

    ''' <summary>
    ''' Counts holidays (TipoOcorrencia 2) between pDtInicio and pDtFinal inclusive, from two
    ''' sources. Branch calendar days count only when CR_f77VerificaFeriado returns False for the
    ''' person; the schedule calendar contributes a plain Count. Example: 3 branch days, one
    ''' rejected by the check, plus a schedule count of 2 gives pNroFeriados = 4. Returns True on
    ''' success.
    ''' </summary>
    Public Function CR_f77RegraOITFeriados(ByVal pCodEmp As String, ByVal pNroFilial As Short, ByVal pDtInicio As Date, ByVal pDtFinal As Date, ByVal pCodHorario As String, ByVal pCodPessoa As Integer, ByRef pNroFeriados As Short) As Boolean

        Dim sSQL As String = ""
        Dim rsTemp As ADODB.Recordset
        Dim rsCalendario As ADODB.Recordset
        Dim iNroFeriado As Short = 0
        '---------------------------------------------------------------------------------------
        On Error GoTo TrataErro

        CR_f77RegraOITFeriados = False

        sSQL = "SELECT * from FILIAL_CALENDARIO"
        sSQL = sSQL & " WHERE CodEmpresa = '" & Replace(pCodEmp, "'", "''") & "'"
        sSQL = sSQL & " and NroFilial = " & pNroFilial
        ' BETWEEN includes both end dates, and CR_FormatData renders each date in the syntax of
        ' the current database class.
        sSQL = sSQL & " AND Dia BETWEEN " & CR77Lib.oLib.CR_FormatData(CStr(pDtInicio), CR77LibLogin.HSIS.BDClasse)
        sSQL = sSQL & " AND " & CR77Lib.oLib.CR_FormatData(CStr(pDtFinal), CR77LibLogin.HSIS.BDClasse)
        sSQL = sSQL & " AND TipoOcorrencia = 2"

        rsCalendario = HSIS.BDConexao.Execute(sSQL)

        If Not rsCalendario.EOF Then

            Do While Not rsCalendario.EOF
                ' Each branch holiday is checked against the schedule company held in
                ' CR77Lib.P_EmpHorar and the person; only days where that check returns False are
                ' counted.
                If Not CR77Lib.oModObj.CR_f77VerificaFeriado(CR77Lib.P_EmpHorar, rsCalendario.Fields("Dia").Value, pCodPessoa) Then
                    iNroFeriado = iNroFeriado + 1
                End If
                rsCalendario.MoveNext()
                VB6Methods.DoEvents6()
            Loop

        End If

        sSQL = "SELECT Count(HC.Dia) AS Soma FROM RGL_HORARIO_CALENDARIO HC,RGL_HORARIO H,EMPRESA_DESCRITOR"
        sSQL = sSQL & " WHERE HC.CodEmpresa=H.CodEmpresa"
        sSQL = sSQL & " AND HC.CodGrupo=H.CodGrupo"
        ' The schedule calendar is read under the company code that EMPRESA_DESCRITOR pairs with
        ' pCodEmp through dcrCodEmpHorar, not under pCodEmp itself.
        sSQL = sSQL & " AND HC.CodEmpresa=dcrCodEmpHorar"
        sSQL = sSQL & " AND dcrCodEmpresa='" & Replace(pCodEmp, "'", "''") & "'"
        sSQL = sSQL & " AND H.CodHorario='" & Replace(pCodHorario, "'", "''") & "'"
        sSQL = sSQL & " AND HC.Dia BETWEEN " & CR77Lib.oLib.CR_FormatData(CStr(pDtInicio), CR77LibLogin.HSIS.BDClasse)
        sSQL = sSQL & " AND " & CR77Lib.oLib.CR_FormatData(CStr(pDtFinal), CR77LibLogin.HSIS.BDClasse)
        sSQL = sSQL & " AND HC.TipoOcorrencia=2"

        rsTemp = HSIS.BDConexao.Execute(sSQL)

        If Not rsTemp.EOF Then
            ' The column is read as "soma" while the alias is Soma; ADO field lookup by name
            ' ignores case.
            If Not IsDBNull(rsTemp.Fields("soma").Value) Then
                iNroFeriado = iNroFeriado + rsTemp.Fields("soma").Value
            End If
        End If

        ' pNroFeriados is written only on the success path; after an error the caller's value is
        ' unchanged and the result is False.
        pNroFeriados = iNroFeriado

        CR_f77RegraOITFeriados = True

FimProc:
        If Not rsTemp Is Nothing Then rsTemp.Close()
        rsTemp = Nothing
        If Not rsCalendario Is Nothing Then rsCalendario.Close()
        rsCalendario = Nothing

        Exit Function
TrataErro:
        CR_f77RegraOITFeriados = False
        Dim iRet As CR_RetDesc
        iRet = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, CR_Errors.RetornoDesc, "Retorno Regra OIT")
        GoTo FimProc

    End Function

    ''' <summary>
    ''' Returns True when the person type's tppESTpRegimeTrab is 1 and pData is either a holiday in
    ''' the branch calendar or has occurrence 1 or 2 in the schedule calendar. A missing type, a
    ''' null regime or any other regime value returns False without looking at the calendars.
    ''' </summary>
    Public Function CR_f77VerifDiaNaoTrab(ByVal pCodEmp As String, ByVal pNroFilial As Short, ByVal pData As Date, ByVal pCodHorario As String, ByVal pCodPessoa As Integer, ByVal pCodTpPes As String) As Boolean

        Dim sSQL As String = ""
        Dim rsTemp As ADODB.Recordset
        Dim iGoResume As Short = 0
        '---------------------------------------------------------------------------------------
        On Error GoTo TrataErro

        CR_f77VerifDiaNaoTrab = False

        'Verificar se o trabalhador não é celetista
        sSQL = "SELECT * FROM TIPO_PESSOA "
        sSQL = sSQL & " WHERE tppCodTipoPessoa = '" & Replace(pCodTpPes, "'", "''") & "'"
        rsTemp = HSIS.BDConexao.Execute(sSQL)
        If Not rsTemp.EOF Then
            If Not IsDBNull(rsTemp.Fields("tppESTpRegimeTrab").Value) Then
                If rsTemp.Fields("tppESTpRegimeTrab").Value <> 1 Then GoTo FimProc
            Else
                GoTo FimProc
            End If
        Else
            GoTo FimProc
        End If

        'Verifica o calendario da Filial, no caso não inclui feriado
        sSQL = "SELECT * FROM FILIAL_CALENDARIO"
        sSQL = sSQL & " WHERE CodEmpresa = '" & Replace(pCodEmp, "'", "''") & "'"
        sSQL = sSQL & " AND NroFilial = " & pNroFilial
        sSQL = sSQL & " AND Dia = " & CR77Lib.oLib.CR_FormatData(CStr(pData), CR77LibLogin.HSIS.BDClasse)
        sSQL = sSQL & " AND (TipoOcorrencia = 2)"

        ' The type recordset is closed before the variable is reused for the calendar query.
        rsTemp.Close()
        rsTemp = Nothing

        ' While iGoResume is 1, an error in the branch-calendar query is not reported; TrataErro
        ' resumes at VerificaHorario, so the schedule check still runs.
        iGoResume = 1

        rsTemp = HSIS.BDConexao.Execute(sSQL)

        If Not rsTemp.EOF Then
            CR_f77VerifDiaNaoTrab = True
            GoTo FimProc
        End If
VerificaHorario:
        ' Reset so that errors in the schedule query go through normal reporting instead of
        ' looping back here.
        iGoResume = 0

        'Verifica o calendario do Horario, no caso não incluindo feriado e não trabalhado
        sSQL = "SELECT HC.Dia FROM RGL_HORARIO_CALENDARIO HC,RGL_HORARIO H,EMPRESA_DESCRITOR"
        sSQL = sSQL & " WHERE HC.CodEmpresa=H.CodEmpresa"
        sSQL = sSQL & " AND HC.CodGrupo=H.CodGrupo"
        sSQL = sSQL & " AND HC.CodEmpresa=dcrCodEmpHorar"
        sSQL = sSQL & " AND dcrCodEmpresa='" & Replace(pCodEmp, "'", "''") & "'"
        sSQL = sSQL & " AND H.CodHorario='" & Replace(pCodHorario, "'", "''") & "'"
        sSQL = sSQL & " AND HC.Dia = " & CR77Lib.oLib.CR_FormatData(CStr(pData), CR77LibLogin.HSIS.BDClasse)
        ' The schedule check accepts occurrence types 1 and 2, while the branch check above
        ' accepts only 2.
        sSQL = sSQL & " AND (HC.TipoOcorrencia=1 OR HC.TipoOcorrencia=2)"

        ' rsTemp is Nothing when this point is reached through Resume after a failed branch query,
        ' so the check is required before Close.
        If Not rsTemp Is Nothing Then rsTemp.Close()
        rsTemp = Nothing
        rsTemp = HSIS.BDConexao.Execute(sSQL)

        If Not rsTemp.EOF Then
            CR_f77VerifDiaNaoTrab = True
        End If

FimProc:
        If Not rsTemp Is Nothing Then rsTemp.Close()
        rsTemp = Nothing

        Exit Function
TrataErro:
        ' This branch is taken only for errors raised while the flag is 1; it clears the flag
        ' first so a second error cannot resume again.
        If iGoResume = 1 Then
            iGoResume = 0
            Resume VerificaHorario
        End If
        CR_f77VerifDiaNaoTrab = False
        Dim iRet As CR_RetDesc
        iRet = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, CR_Errors.RetornoDesc, "Verifica Dia Nao Trabalhado")
        GoTo FimProc

    End Function

    ''' <summary>
    ''' Takes a company and branch in the form "BAG - 1" and returns filEndEstado for that branch.
    ''' If no row matches, the result is never assigned and the String function returns Nothing; on
    ''' error it returns "".
    ''' </summary>
    Public Function CR_fGetUFfilial(ByVal pEmpFilial As String) As String

        Dim sSQL As String = ""
        Dim rsTemp As ADODB.Recordset
        '---------------------------------------------------------------------------------------
        On Error GoTo TrataErro

        sSQL = "SELECT filEndEstado FROM FILIAL "

        'Empresa/Filial - Aceita neste formato ex: BAG - 1
        sSQL = sSQL & " WHERE filCodEmpresa = '" & Replace(Trim(Left(pEmpFilial, InStr(pEmpFilial, "-") - 1)), "'", "''") & "'"
        ' Val reads the leading number after the hyphen, so " 1" gives 1 and non-numeric text
        ' gives 0.
        sSQL = sSQL & " AND filNroFilial = " & Val(Mid(pEmpFilial, InStr(pEmpFilial, "-") + 1))

        rsTemp = HSIS.BDConexao.Execute(sSQL)

        If Not rsTemp.EOF Then
            CR_fGetUFfilial = rsTemp.Fields("filEndEstado").Value
        End If

FimProc:

        If Not rsTemp Is Nothing Then rsTemp.Close()
        rsTemp = Nothing

        Exit Function
TrataErro:
        CR_fGetUFfilial = ""
        GoTo FimProc

    End Function

    ''' <summary>
    ''' Fetches at most one row, using TOP, ROWNUM or LIMIT according to HSIS.BDClasse. Returns the
    ''' DefinedSize of the column at zero-based ordinal pIndexCampo. The result is 0 when the table
    ''' has no rows or any error occurs. The table name is inserted unquoted.
    ''' </summary>
    Public Function CR_fGetSizeCampoSet(ByVal pNomeTabela As String, ByVal pIndexCampo As Integer) As Short

        Dim sSQL As String = ""
        Dim rsTemp As ADODB.Recordset
        '---------------------------------------------------------------------------------------
        On Error GoTo TrataErro

        CR_fGetSizeCampoSet = 0


        Select Case CR77LibLogin.HSIS.BDClasse
            Case CR_BDClasse.Sql2005, CR_BDClasse.Sql2012, CR_BDClasse.SqlServer

                sSQL = "SELECT top 1 * FROM " & pNomeTabela

            Case CR_BDClasse.Oracle

                sSQL = "SELECT *  FROM " & pNomeTabela & " where rownum < 2"

            Case CR_BDClasse.PostgreSQL

                sSQL = "SELECT  * FROM " & pNomeTabela & " Limit 1"

        End Select

        rsTemp = HSIS.BDConexao.Execute(sSQL)

        If Not rsTemp.EOF Then
            ' ADO's Fields collection is indexed from 0, so pIndexCampo 0 is the first column.
            CR_fGetSizeCampoSet = rsTemp.Fields(pIndexCampo).DefinedSize
        End If

FimProc:

        If Not rsTemp Is Nothing Then rsTemp.Close()
        rsTemp = Nothing

        Exit Function
TrataErro:
        CR_fGetSizeCampoSet = 0
        GoTo FimProc

    End Function


    ''' <summary>
    ''' Looks up the GPS code mapped to a company, branch and lotacao, joined to GPRS for its name.
    ''' Exactly one match returns that code and name with True. Several matches return 0 and "" but
    ''' still True. No match returns False with 0 and "".
    ''' </summary>
    Public Function CR_fGetGPSPessoa(ByVal pEmp As String, _
                                    ByVal pNroFilial As Short, _
                                    ByVal pCodLot As String, _
                                    ByRef pCodGPS As Short, _
                                    ByRef pDenomGPS As String) As Boolean

        Dim sSQL As String = ""
        Dim rsTemp As ADODB.Recordset
        Dim iNroReg As Short
        '---------------------------------------------------------------------------------------
        On Error GoTo TrataErro

        CR_fGetGPSPessoa = False

        pCodGPS = 0
        pDenomGPS = ""

        'Informe o codigo de GPS especifico p/ a Empresa/Filial e Lot.
        sSQL = "SELECT * FROM GPS_MAPA, GPRS"
        sSQL = sSQL & " WHERE "
        sSQL = sSQL & " CodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        sSQL = sSQL & " AND NroFilial = " & pNroFilial
        sSQL = sSQL & " AND CodLotacao = '" & Replace(pCodLot, "'", "''") & "'"

        sSQL = sSQL & " AND CodEmpresa = grpCodEmpresa"
        sSQL = sSQL & " AND CodGPS = grpCodGRPS"

        rsTemp = HSIS.BDConexao.Execute(sSQL)

        If Not rsTemp.EOF Then

            iNroReg = 0
            Do While Not rsTemp.EOF

                iNroReg = iNroReg + 1
                ' The text built with "" & is converted implicitly to the Short pCodGPS; after the
                ' loop it holds the last row read.
                pCodGPS = "" & rsTemp.Fields("GrpCodGRPS").Value
                pDenomGPS = "" & rsTemp.Fields("grpDenominacao").Value
                CR_fGetGPSPessoa = True
                rsTemp.MoveNext()

            Loop

            ' With more than one mapping the outputs are cleared, so callers receive True with
            ' code 0, meaning "mapped but ambiguous".
            If iNroReg > 1 Then 'mais de um, não atualiza
                pCodGPS = 0
                pDenomGPS = ""
                CR_fGetGPSPessoa = True
            End If

        End If

FimProc:
        If Not rsTemp Is Nothing Then rsTemp.Close()
        rsTemp = Nothing

        Exit Function
TrataErro:
        Dim iRet As CR_RetDesc
        iRet = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, CR_Errors.RetornoDesc, "Busca GPS da Lotação")
        pCodGPS = 0
        pDenomGPS = ""
        CR_fGetGPSPessoa = False
        GoTo FimProc
    End Function

    ''' <summary>
    ''' Returns True only when pCodGPS is among the codes mapped to this company, branch and lotacao
    ''' and exists in GPRS for the same company; errors are reported and give False.
    ''' </summary>
    Public Function CR_fGetGPSValida(ByVal pEmp As String, _
                                    ByVal pNroFilial As Short, _
                                    ByVal pCodLot As String, _
                                    ByVal pCodGPS As Short) As Boolean

        Dim sSQL As String = ""
        Dim rsTemp As ADODB.Recordset
        Dim iNroReg As Short
        '---------------------------------------------------------------------------------------
        On Error GoTo TrataErro

        CR_fGetGPSValida = False

        'Informe o codigo de GPS especifico p/ a Empresa/Filial e Lot.
        sSQL = "SELECT * FROM GPS_MAPA, GPRS"
        sSQL = sSQL & " WHERE "
        sSQL = sSQL & " CodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        sSQL = sSQL & " AND NroFilial = " & pNroFilial
        sSQL = sSQL & " AND CodLotacao = '" & Replace(pCodLot, "'", "''") & "'"
        sSQL = sSQL & " AND CodGPS = " & pCodGPS

        sSQL = sSQL & " AND CodEmpresa = grpCodEmpresa"
        sSQL = sSQL & " AND CodGPS = grpCodGRPS"

        rsTemp = HSIS.BDConexao.Execute(sSQL)

        If Not rsTemp.EOF Then
            CR_fGetGPSValida = True
        End If

FimProc:
        If Not rsTemp Is Nothing Then rsTemp.Close()
        rsTemp = Nothing

        Exit Function
TrataErro:
        Dim iRet As CR_RetDesc
        iRet = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, CR_Errors.RetornoDesc, "Valida GPS da Lotação")
        CR_fGetGPSValida = False
        GoTo FimProc
    End Function

    ''' <summary>
    ''' Returns cahDenominacao for the subject code, or "" when none exists; with On Error Resume
    ''' Next, errors are not reported.
    ''' </summary>
    Public Function CR_fGetHdrCarac(ByVal pAssunto As String) As String

        Dim sSQL As String = ""
        Dim rsCadInfo As ADODB.Recordset
        '---------------------------------------------------------------------------------------
        On Error Resume Next

        sSQL = "SELECT * FROM CARACTERISTICA_HEADER "
        sSQL = sSQL & " WHERE cahCodAssunto='" & Replace(pAssunto, "'", "''") & "'"

        rsCadInfo = HSIS.BDConexao.Execute(sSQL)

        If rsCadInfo.EOF Then
            CR_fGetHdrCarac = ""
        Else
            CR_fGetHdrCarac = rsCadInfo.Fields("cahDenominacao").Value
        End If
        rsCadInfo.Close()
        rsCadInfo = Nothing
        '-----------------------------

        sSQL = ""
        Exit Function

    End Function

    ''' <summary>
    ''' Returns ccuCodPatrAfetacao for the company and cost centre, or "" when the centre is missing
    ''' or an error occurs.
    ''' </summary>
    Public Function CR_fGetjPatrAfetacaoCCusto(ByVal pEmp As String, _
                                               ByVal pCodCCusto As String) As String

        Dim sSQL As String = ""
        Dim rsTemp As ADODB.Recordset
        '---------------------------------------------------------------------------------------
        On Error GoTo TrataErro

        sSQL = "SELECT * FROM CENTRO_CUSTO "
        sSQL = sSQL & " WHERE ccuCodEmpresa = '" & Replace(pEmp, "'", "''") & "' "
        sSQL = sSQL & " AND ccuCodCentroCusto = '" & Replace(pCodCCusto, "'", "''") & "'"

        rsTemp = HSIS.BDConexao.Execute(sSQL)

        If rsTemp.EOF Then
            CR_fGetjPatrAfetacaoCCusto = ""
        Else
            ' The "" & prefix turns a null column into an empty string.
            CR_fGetjPatrAfetacaoCCusto = "" & rsTemp.Fields("ccuCodPatrAfetacao").Value
        End If

FimProc:

        If Not rsTemp Is Nothing Then rsTemp.Close()
        rsTemp = Nothing

        Exit Function
TrataErro:
        CR_fGetjPatrAfetacaoCCusto = ""
        GoTo FimProc

    End Function

    ''' <summary>
    ''' Returns tflImprLiqZero for the company and payroll type, or 0 when no row exists or the
    ''' column is null; with On Error Resume Next, errors are not reported.
    ''' </summary>
    Public Function CR_fGetLiqZeroFolha(ByVal pEmp As String, ByVal pTpFol As String) As Short

        Dim sSQL As String = ""
        Dim rsCadInfo As ADODB.Recordset
        '---------------------------------------------------------------------------------------
        On Error Resume Next

        CR_fGetLiqZeroFolha = 0

        sSQL = "SELECT * FROM TIPOFOLHA WHERE tflCodEmpresa='" & Replace(pEmp, "'", "''") & "'"
        sSQL = sSQL & " AND tflCodFolha='" & Replace(pTpFol, "'", "''") & "'"

        rsCadInfo = HSIS.BDConexao.Execute(sSQL)

        If rsCadInfo.EOF Then
            CR_fGetLiqZeroFolha = 0
        Else
            If IsDBNull(rsCadInfo.Fields("tflImprLiqZero").Value) Then
                CR_fGetLiqZeroFolha = 0
            Else
                CR_fGetLiqZeroFolha = rsCadInfo.Fields("tflImprLiqZero").Value
            End If
        End If
        rsCadInfo.Close()
        rsCadInfo = Nothing
        '-----------------------------

        sSQL = ""
        Exit Function

    End Function


End Class
