' Decides whether a person is under a job-stability period on a given date and returns a numeric
' code for which rule matched, 0 for none or -1 on error. Union leadership, safety-committee
' membership and leave records are each queried in turn, and later matches overwrite earlier ones,
' so the last rule to match sets the result. Some installations then apply extra rules selected by
' HSIS.CustomID. Those rules read numeric and date parameters plus per-person user fields and
' compare date windows. One ADODB recordset variable is reused for every query and is closed
' before each new query and again on exit.
Imports VBLibrary.VB6Methods
Imports VBLibrary.VB6VariantMethods

Partial Friend Class o77CRLib

    ''' <summary>
    ''' pData is the reference date as a string. pDenom is cleared and filled only by the leave and
    ''' PCD rules; other matches leave it empty. Possible results are 1 union, 2 committee, 3 leave,
    ''' 4/5 user-field pre-retirement, 6/7 base-date pre-retirement, 8/9 vacation return, 10
    ''' marriage leave and 11 PCD. Most rules can overwrite an earlier code, so the order of the
    ''' sections decides the outcome when several apply.
    ''' </summary>
    Function CR_fSePessTemEstab(pCodPessoa As Integer, pData As String, ByRef pDenom As String) As Short
        Dim RsDir As ADODB.Recordset
        Dim Sql As String
        Dim Sair As Short
        Dim iRet As Short
        Dim valorString As String
        Dim IntCampoData, IntCampoSimOuNao As Short
        Dim valorData, campoValorSimOuNao As String
        Dim valorNumerico1, valorNumerico2, valorNumerico3 As Integer
        Dim valorNumerico4, valorNumerico5, valorNumerico6 As Integer
        Dim bEstabil As Short
        Dim DataRef As String
        Dim DtNascim, DtAdm, DataBase, DataFim, DtFerias As String
        Dim IntCampoCasamento As Short
        Dim DtCasamento As String

        ' Any runtime or database error jumps to Err_Local, which reports it and returns -1 after
        ' the recordset is closed.
        On Error GoTo Err_Local
        pDenom = ""
        ' Sair is the running result. Each later section may replace it, and the PCD rule runs
        ' only while it is still 0.
        Sair = 0

        ' DIR_SINDICAL
        If Sair = 0 Then

            Sql = "SELECT * FROM DIR_SINDICAL "
            Sql = Sql & " WHERE disCodPessoa = " & pCodPessoa
            ' Sorting by end date descending puts the latest stability end in the first row, so
            ' checking only that row answers whether any union stability is still running.
            Sql = Sql & " ORDER BY disDtFimEstabilidade DESC "
            RsDir = CR77LibLogin.HSIS.BDConexao.Execute(Sql)

            If RsDir.EOF = False Then
                ' DateDiff with "d" is negative when pData falls before the stored end date,
                ' meaning the stability period has not ended yet. The week arguments do not affect
                ' day counts.
                If DateDiff6("d", RsDir.Fields("disDtFimEstabilidade").Value, pData, vbSunday, vbFirstJan1) < 0 Then
                    Sair = 1
                End If
            End If
        End If

        ' SAU_CIPA_MEMBRO
        Sql = "SELECT cipCodPessoa, cipDataFimEstabilidade "
        Sql = Sql & " FROM SAU_CIPA_MEMBRO WHERE cipCodPessoa = " & pCodPessoa
        ' The first row holds the latest committee stability end date. A NULL end date leaves Sair
        ' unchanged, and a match replaces any union result with 2.
        Sql = Sql & " ORDER BY cipDataFimEstabilidade DESC "
        ' The previous recordset is closed before the variable is reused, so only one result set
        ' is held open at a time.
        If Not RsDir Is Nothing Then RsDir.Close()
        RsDir = Nothing
        RsDir = CR77LibLogin.HSIS.BDConexao.Execute(Sql)

        If RsDir.EOF = False Then
            If Not IsDBNull(RsDir.Fields("cipDataFimEstabilidade").Value) Then
                If DateDiff6("d", RsDir.Fields("cipDataFimEstabilidade").Value, pData, vbSunday, vbFirstJan1) < 0 Then
                    Sair = 2
                End If
            End If
        End If

        ' HIST_AFASTAMENTO
        Sql = "SELECT * FROM HIST_AFASTAMENTO "
        Sql = Sql & " WHERE hafCodPessoa = " & pCodPessoa
        ' Leaves are scanned from the most recent start date backwards, and the loop stops at the
        ' first record that still grants stability.
        Sql = Sql & " ORDER BY hafDataInicioAfast DESC "
        If Not RsDir Is Nothing Then RsDir.Close()
        RsDir = Nothing
        RsDir = CR77LibLogin.HSIS.BDConexao.Execute(Sql)

        If RsDir.EOF = False Then
            Do While RsDir.EOF = False
                ' When a stability end date is stored, only that date decides. If pData is on or
                ' after it, the record is skipped even if a return date exists.
                If Not IsDBNull(RsDir.Fields("hafDataFimEstabil").Value) Then
                    If DateDiff6("d", RsDir.Fields("hafDataFimEstabil").Value, pData, vbSunday, vbFirstJan1) < 0 Then
                        Sair = 3
                        pDenom = CR77Lib.oModObj.CR_fGetTipoAfastDenominacao(CStr(RsDir.Fields("hafTipoAfastamento").Value))
                        Exit Do
                    End If
                Else
                    ' With no stability end date, the return date is used instead. If pData is
                    ' before the return, the person is still on leave.
                    If Not IsDBNull(RsDir.Fields("hafDataRetorno").Value) Then
                        If DateDiff6("d", RsDir.Fields("hafDataRetorno").Value, pData, vbSunday, vbFirstJan1) < 0 Then
                            Sair = 3
                            pDenom = CR77Lib.oModObj.CR_fGetTipoAfastDenominacao(CStr(RsDir.Fields("hafTipoAfastamento").Value))
                            Exit Do
                        End If
                    Else
                        ' A leave with neither a stability end nor a return date counts as open,
                        ' so it always yields 3. pDenom then takes the denomination of that
                        ' leave's type.
                        Sair = 3
                        pDenom = CR77Lib.oModObj.CR_fGetTipoAfastDenominacao(CStr(RsDir.Fields("hafTipoAfastamento").Value))
                        Exit Do
                    End If
                End If
                RsDir.MoveNext()
            Loop
        End If

        ' Only installations whose CustomID matches one of these cases get the extra rules. Any
        ' other ID returns the result of the three table checks above.
        Select Case CR77LibLogin.HSIS.CustomID

            Case "CST0080"

                ' ESTABILIDADE PRE-APOSENTADORIA (CAMPOS DE USUARIO)
                bEstabil = 0
                valorString = ""
                ' Global parameters 55 and 56 give the user-field numbers that hold the person's
                ' date and yes/no flag. A blank or non-numeric value is reported, and the whole
                ' user-field pre-retirement rule is skipped.
                iRet = CR77Lib.oFAD.CR_fGetParamGEF(0, "", 0, 55, valorString)
                If Len6(Trim(valorString)) = 0 Or Not IsNumeric6(Trim(valorString)) Then
                    iRet = CR77Lib.oErr.CR_ExibeErros(24, "", 64, "Comando: EstAposentadoria (Falta Parâmetro Global 55 ou Inválido)", 1)
                    GoTo FimEstAposentadoria
                End If
                IntCampoData = CShort(Val(Trim(valorString)))
                valorString = ""
                iRet = CR77Lib.oFAD.CR_fGetParamGEF(0, "", 0, 56, valorString)
                If Len6(Trim(valorString)) = 0 Or Not IsNumeric6(Trim(valorString)) Then
                    iRet = CR77Lib.oErr.CR_ExibeErros(24, "", 64, "Comando: EstAposentadoria (Falta Parâmetro Global 56 ou Inválido)", 1)
                    GoTo FimEstAposentadoria
                End If
                IntCampoSimOuNao = CShort(Val(Trim(valorString)))
                valorData = ""
                campoValorSimOuNao = ""
                ' The two user-field values are read with the field numbers taken from the
                ' parameters. If the date field is not a valid date, or the flag is "S" in any
                ' letter case, the rule ends with bEstabil 0.
                iRet = CR_fGetCampoUsuario(pCodPessoa, IntCampoData, valorData)
                iRet = CR_fGetCampoUsuario(pCodPessoa, IntCampoSimOuNao, campoValorSimOuNao)
                If Not IsDate6(valorData) Then GoTo FimEstAposentadoria
                If UCase(campoValorSimOuNao) = "S" Then GoTo FimEstAposentadoria
                ' Company parameters 65 to 70 are loaded into valorNumerico1 to 6. Any blank or
                ' non-numeric one is reported and aborts this rule.
                iRet = CR77Lib.oFAD.CR_fGetParamGEF(1, CR77LibLogin.HSIS.CodEmpresa, 0, 65, valorString)
                If Len6(Trim(valorString)) = 0 Or Not IsNumeric6(Trim(valorString)) Then
                    iRet = CR77Lib.oErr.CR_ExibeErros(24, "", 64, "Com.:EstAposentadoria (PG 65)", 1)
                    GoTo FimEstAposentadoria
                End If
                valorNumerico1 = CInt(Val(Trim(valorString)))
                iRet = CR77Lib.oFAD.CR_fGetParamGEF(1, CR77LibLogin.HSIS.CodEmpresa, 0, 66, valorString)
                If Len6(Trim(valorString)) = 0 Or Not IsNumeric6(Trim(valorString)) Then
                    iRet = CR77Lib.oErr.CR_ExibeErros(24, "", 64, "Com.:EstAposentadoria (PG 66)", 1)
                    GoTo FimEstAposentadoria
                End If
                valorNumerico2 = CInt(Val(Trim(valorString)))
                iRet = CR77Lib.oFAD.CR_fGetParamGEF(1, CR77LibLogin.HSIS.CodEmpresa, 0, 67, valorString)
                If Len6(Trim(valorString)) = 0 Or Not IsNumeric6(Trim(valorString)) Then
                    iRet = CR77Lib.oErr.CR_ExibeErros(24, "", 64, "Com.:EstAposentadoria (PG 67)", 1)
                    GoTo FimEstAposentadoria
                End If
                valorNumerico3 = CInt(Val(Trim(valorString)))
                iRet = CR77Lib.oFAD.CR_fGetParamGEF(1, CR77LibLogin.HSIS.CodEmpresa, 0, 68, valorString)
                If Len6(Trim(valorString)) = 0 Or Not IsNumeric6(Trim(valorString)) Then
                    iRet = CR77Lib.oErr.CR_ExibeErros(24, "", 64, "Com.:EstAposentadoria (PG 68)", 1)
                    GoTo FimEstAposentadoria
                End If
                valorNumerico4 = CInt(Val(Trim(valorString)))
                iRet = CR77Lib.oFAD.CR_fGetParamGEF(1, CR77LibLogin.HSIS.CodEmpresa, 0, 69, valorString)
                If Len6(Trim(valorString)) = 0 Or Not IsNumeric6(Trim(valorString)) Then
                    iRet = CR77Lib.oErr.CR_ExibeErros(24, "", 64, "Com.:EstAposentadoria (PG 69)", 1)
                    GoTo FimEstAposentadoria
                End If
                valorNumerico5 = CInt(Val(Trim(valorString)))
                iRet = CR77Lib.oFAD.CR_fGetParamGEF(1, CR77LibLogin.HSIS.CodEmpresa, 0, 70, valorString)
                If Len6(Trim(valorString)) = 0 Or Not IsNumeric6(Trim(valorString)) Then
                    iRet = CR77Lib.oErr.CR_ExibeErros(24, "", 64, "Com.:EstAposentadoria (PG 70)", 1)
                    GoTo FimEstAposentadoria
                End If
                valorNumerico6 = CInt(Val(Trim(valorString)))
                DataRef = pData
                DtNascim = CR77Lib.oModObj.CR_fGetDtNascim(pCodPessoa)
                If Not IsDate6(DtNascim) Then GoTo FimEstAposentadoria
                DtAdm = CR77Lib.oModObj.CR_fGetDtAdm(pCodPessoa)
                If Not IsDate6(DtAdm) Then GoTo FimEstAposentadoria
                ' First tier, with every test measured against pData. The person must have reached
                ' valorNumerico3 years of age and have valorNumerico2 months since admission.
                If DateDiff6("d", DateAdd6("yyyy", valorNumerico3, CDate(DtNascim)), CDate(DataRef), vbSunday, vbFirstJan1) < 0 Then GoTo FimEstAposentadoria
                If DateDiff6("d", DateAdd6("m", valorNumerico2, CDate(DtAdm)), CDate(DataRef), vbSunday, vbFirstJan1) < 0 Then GoTo FimEstAposentadoria
                ' The user-field date must fall between pData and pData plus valorNumerico2
                ' months, inclusive. For example, with valorNumerico2 = 6, a date 4 months after
                ' pData passes and one 7 months after fails.
                If DateDiff6("d", CDate(DataRef), CDate(valorData), vbSunday, vbFirstJan1) < 0 Then GoTo FimEstAposentadoria
                If DateDiff6("d", DateAdd6("m", valorNumerico2, CDate(DataRef)), CDate(valorData), vbSunday, vbFirstJan1) > 0 Then GoTo FimEstAposentadoria
                ' bEstabil is set between the two tiers, so failing the second tier still leaves
                ' the first-tier result of 1.
                bEstabil = 1
                ' Second tier repeats the same four tests with valorNumerico6 years of age and
                ' valorNumerico5 months for both tenure and window. Passing all of them upgrades
                ' the result to 2.
                If DateDiff6("d", DateAdd6("yyyy", valorNumerico6, CDate(DtNascim)), CDate(DataRef), vbSunday, vbFirstJan1) < 0 Then GoTo FimEstAposentadoria
                If DateDiff6("d", DateAdd6("m", valorNumerico5, CDate(DtAdm)), CDate(DataRef), vbSunday, vbFirstJan1) < 0 Then GoTo FimEstAposentadoria
                If DateDiff6("d", CDate(DataRef), CDate(valorData), vbSunday, vbFirstJan1) < 0 Then GoTo FimEstAposentadoria
                If DateDiff6("d", DateAdd6("m", valorNumerico5, CDate(DataRef)), CDate(valorData), vbSunday, vbFirstJan1) > 0 Then GoTo FimEstAposentadoria
                bEstabil = 2

FimEstAposentadoria:

                ' A match here overwrites whatever union, committee or leave code was found
                ' earlier. With bEstabil 0, Sair keeps its previous value.
                If bEstabil = 1 Then
                    Sair = 4
                Else
                    If bEstabil = 2 Then
                        Sair = 5
                    End If
                End If

                ' ESTABILIDADE PRE-APOSENTADORIA (DATA BASE)
                bEstabil = 0
                valorString = ""
                ' Company parameter 71 must be a date: the base date, normalised to dd/mm/yyyy
                ' before use. Parameters 72 to 75 give, in order, days and months for tier one and
                ' days and months for tier two.
                iRet = CR77Lib.oFAD.CR_fGetParamGEF(1, CR77LibLogin.HSIS.CodEmpresa, 0, 71, valorString)
                If Len6(Trim(valorString)) = 0 Or Not IsDate6(Trim(valorString)) Then
                    iRet = CR77Lib.oErr.CR_ExibeErros(24, "", 64, "Com.:EstAposentadoria (PG 71)", 1)
                    GoTo FimEstAposentadoriaDataBase
                End If
                DataBase = Format6(Trim(valorString), "dd/mm/yyyy", 0, 0)
                iRet = CR77Lib.oFAD.CR_fGetParamGEF(1, CR77LibLogin.HSIS.CodEmpresa, 0, 72, valorString)
                If Len6(Trim(valorString)) = 0 Or Not IsNumeric6(Trim(valorString)) Then
                    iRet = CR77Lib.oErr.CR_ExibeErros(24, "", 64, "Com.:EstAposentadoria (PG 72)", 1)
                    GoTo FimEstAposentadoriaDataBase
                End If
                valorNumerico1 = CInt(Val(Trim(valorString)))
                iRet = CR77Lib.oFAD.CR_fGetParamGEF(1, CR77LibLogin.HSIS.CodEmpresa, 0, 73, valorString)
                If Len6(Trim(valorString)) = 0 Or Not IsNumeric6(Trim(valorString)) Then
                    iRet = CR77Lib.oErr.CR_ExibeErros(24, "", 64, "Com.:EstAposentadoria (PG 73)", 1)
                    GoTo FimEstAposentadoriaDataBase
                End If
                valorNumerico2 = CInt(Val(Trim(valorString)))
                iRet = CR77Lib.oFAD.CR_fGetParamGEF(1, CR77LibLogin.HSIS.CodEmpresa, 0, 74, valorString)
                If Len6(Trim(valorString)) = 0 Or Not IsNumeric6(Trim(valorString)) Then
                    iRet = CR77Lib.oErr.CR_ExibeErros(24, "", 64, "Com.:EstAposentadoria (PG 74)", 1)
                    GoTo FimEstAposentadoriaDataBase
                End If
                valorNumerico4 = CInt(Val(Trim(valorString)))
                iRet = CR77Lib.oFAD.CR_fGetParamGEF(1, CR77LibLogin.HSIS.CodEmpresa, 0, 75, valorString)
                If Len6(Trim(valorString)) = 0 Or Not IsNumeric6(Trim(valorString)) Then
                    iRet = CR77Lib.oErr.CR_ExibeErros(24, "", 64, "Com.:EstAposentadoria (PG 75)", 1)
                    GoTo FimEstAposentadoriaDataBase
                End If
                valorNumerico5 = CInt(Val(Trim(valorString)))
                DataRef = pData
                DtAdm = CR77Lib.oModObj.CR_fGetDtAdm(pCodPessoa)
                If Not IsDate6(DtAdm) Then GoTo FimEstAposentadoriaDataBase
                ' Tier one window: pData must be at least valorNumerico2 months after admission
                ' and no later than DataBase plus valorNumerico1 days. DataBase must also be no
                ' later than pData plus valorNumerico2 months. With valorNumerico1 = 30 and
                ' DataBase 10 days before pData, DataFim lands 20 days after pData and the test
                ' passes.
                DataFim = CStr(DateAdd6("d", valorNumerico1, CDate(DataBase)))
                If DateDiff6("d", DateAdd6("m", valorNumerico2, CDate(DtAdm)), CDate(DataRef), vbSunday, vbFirstJan1) < 0 Then GoTo FimEstAposentadoriaDataBase
                If DateDiff6("d", CDate(DataRef), CDate(DataFim), vbSunday, vbFirstJan1) < 0 Then GoTo FimEstAposentadoriaDataBase
                If DateDiff6("d", DateAdd6("m", valorNumerico2, CDate(DataRef)), CDate(DataBase), vbSunday, vbFirstJan1) > 0 Then GoTo FimEstAposentadoriaDataBase
                bEstabil = 1
                ' DataFim is recomputed with the tier-two day count, and the same three tests run
                ' with valorNumerico5 months. Passing them all gives 2, otherwise tier one's 1
                ' stands.
                DataFim = CStr(DateAdd6("d", valorNumerico4, CDate(DataBase)))
                If DateDiff6("d", DateAdd6("m", valorNumerico5, CDate(DtAdm)), CDate(DataRef), vbSunday, vbFirstJan1) < 0 Then GoTo FimEstAposentadoriaDataBase
                If DateDiff6("d", CDate(DataRef), CDate(DataFim), vbSunday, vbFirstJan1) < 0 Then GoTo FimEstAposentadoriaDataBase
                If DateDiff6("d", DateAdd6("m", valorNumerico5, CDate(DataRef)), CDate(DataBase), vbSunday, vbFirstJan1) > 0 Then GoTo FimEstAposentadoriaDataBase
                bEstabil = 2

FimEstAposentadoriaDataBase:

                ' The base-date result replaces the user-field pre-retirement code when it
                ' matches, because it is evaluated later.
                If bEstabil = 1 Then
                    Sair = 6
                Else
                    If bEstabil = 2 Then
                        Sair = 7
                    End If
                End If

                ' ESTABILIDADE RETORNO DE FERIAS
                bEstabil = 0
                ' Company parameters 76 to 79 configure the vacation-return rule with the same
                ' day/month/day/month layout used by the base-date rule.
                iRet = CR77Lib.oFAD.CR_fGetParamGEF(1, CR77LibLogin.HSIS.CodEmpresa, 0, 76, valorString)
                If Len6(Trim(valorString)) = 0 Or Not IsNumeric6(Trim(valorString)) Then
                    iRet = CR77Lib.oErr.CR_ExibeErros(24, "", 64, "Com.:EstRetornoFerias (PG 76)", 1)
                    GoTo FimEstRetornoFerias
                End If
                valorNumerico1 = CInt(Val(Trim(valorString)))
                iRet = CR77Lib.oFAD.CR_fGetParamGEF(1, CR77LibLogin.HSIS.CodEmpresa, 0, 77, valorString)
                If Len6(Trim(valorString)) = 0 Or Not IsNumeric6(Trim(valorString)) Then
                    iRet = CR77Lib.oErr.CR_ExibeErros(24, "", 64, "Com.:EstRetornoFerias (PG 77)", 1)
                    GoTo FimEstRetornoFerias
                End If
                valorNumerico2 = CInt(Val(Trim(valorString)))
                iRet = CR77Lib.oFAD.CR_fGetParamGEF(1, CR77LibLogin.HSIS.CodEmpresa, 0, 78, valorString)
                If Len6(Trim(valorString)) = 0 Or Not IsNumeric6(Trim(valorString)) Then
                    iRet = CR77Lib.oErr.CR_ExibeErros(24, "", 64, "Com.:EstRetornoFerias (PG 78)", 1)
                    GoTo FimEstRetornoFerias
                End If
                valorNumerico4 = CInt(Val(Trim(valorString)))
                iRet = CR77Lib.oFAD.CR_fGetParamGEF(1, CR77LibLogin.HSIS.CodEmpresa, 0, 79, valorString)
                If Len6(Trim(valorString)) = 0 Or Not IsNumeric6(Trim(valorString)) Then
                    iRet = CR77Lib.oErr.CR_ExibeErros(24, "", 64, "Com.:EstRetornoFerias (PG 79)", 1)
                    GoTo FimEstRetornoFerias
                End If
                valorNumerico5 = CInt(Val(Trim(valorString)))
                DataRef = pData
                DtAdm = CR77Lib.oModObj.CR_fGetDtAdm(pCodPessoa)
                If Not IsDate6(DtAdm) Then GoTo FimEstRetornoFerias
                ' The base date here is the last day of vacation enjoyment returned for the
                ' person. If it is not a valid date, the rule is skipped.
                DtFerias = CR77Lib.oModObj.CR_f77DtUldDiaGozoFerias(pCodPessoa)
                If Not IsDate6(DtFerias) Then GoTo FimEstRetornoFerias
                ' The stability runs from the vacation end for valorNumerico1 days. pData must
                ' fall on or before that end, and the vacation end must be no later than pData
                ' plus valorNumerico2 months.
                DataFim = CStr(DateAdd6("d", valorNumerico1, CDate(DtFerias)))
                If DateDiff6("d", DateAdd6("m", valorNumerico2, CDate(DtAdm)), CDate(DataRef), vbSunday, vbFirstJan1) < 0 Then GoTo FimEstRetornoFerias
                If DateDiff6("d", CDate(DataRef), CDate(DataFim), vbSunday, vbFirstJan1) < 0 Then GoTo FimEstRetornoFerias
                If DateDiff6("d", DateAdd6("m", valorNumerico2, CDate(DataRef)), CDate(DtFerias), vbSunday, vbFirstJan1) > 0 Then GoTo FimEstRetornoFerias
                bEstabil = 1
                ' Tier two uses valorNumerico4 days and valorNumerico5 months. A pass yields 9,
                ' and a tier-one-only pass yields 8.
                DataFim = CStr(DateAdd6("d", valorNumerico4, CDate(DtFerias)))
                If DateDiff6("d", DateAdd6("m", valorNumerico5, CDate(DtAdm)), CDate(DataRef), vbSunday, vbFirstJan1) < 0 Then GoTo FimEstRetornoFerias
                If DateDiff6("d", CDate(DataRef), CDate(DataFim), vbSunday, vbFirstJan1) < 0 Then GoTo FimEstRetornoFerias
                If DateDiff6("d", DateAdd6("m", valorNumerico5, CDate(DataRef)), CDate(DtFerias), vbSunday, vbFirstJan1) > 0 Then GoTo FimEstRetornoFerias
                bEstabil = 2

FimEstRetornoFerias:

                If bEstabil = 1 Then
                    Sair = 8
                Else
                    If bEstabil = 2 Then
                        Sair = 9
                    End If
                End If

                ' ESTABILIDADE LICENCA CASAMENTO
                bEstabil = 0
                valorString = ""
                ' Global parameter 57 names the user field that holds the marriage date. This
                ' section uses nested If/Else instead of jumps for its parameter errors, so a bad
                ' parameter just leaves bEstabil at 0.
                iRet = CR77Lib.oFAD.CR_fGetParamGEF(0, "", 0, 57, valorString)
                If Len6(Trim(valorString)) = 0 Or Not IsNumeric6(Trim(valorString)) Then
                    iRet = CR77Lib.oErr.CR_ExibeErros(24, "", 64, "Comando: EstLicCasamentoa (Falta Parâmetro Global 57 ou Inválido)", 1)
                Else
                    IntCampoCasamento = CShort(Val(Trim(valorString)))
                    DtCasamento = ""
                    iRet = CR_fGetCampoUsuario(pCodPessoa, IntCampoCasamento, DtCasamento)
                    If Not IsDate6(DtCasamento) Then GoTo FimEstLicCasamento
                    ' Company parameters 80 (days) and 81 (months) configure the single tier of
                    ' the marriage rule.
                    iRet = CR77Lib.oFAD.CR_fGetParamGEF(1, CR77LibLogin.HSIS.CodEmpresa, 0, 80, valorString)
                    If Len6(Trim(valorString)) = 0 Or Not IsNumeric6(Trim(valorString)) Then
                        iRet = CR77Lib.oErr.CR_ExibeErros(24, "", 64, "Com.:EstRetornoFerias (PG 80)", 1)
                    Else
                        valorNumerico1 = CInt(Val(Trim(valorString)))
                        iRet = CR77Lib.oFAD.CR_fGetParamGEF(1, CR77LibLogin.HSIS.CodEmpresa, 0, 81, valorString)
                        If Len6(Trim(valorString)) = 0 Or Not IsNumeric6(Trim(valorString)) Then
                            iRet = CR77Lib.oErr.CR_ExibeErros(24, "", 64, "Com.:EstRetornoFerias (PG 81)", 1)
                        Else
                            valorNumerico2 = CInt(Val(Trim(valorString)))
                            DataRef = pData
                            DtAdm = CR77Lib.oModObj.CR_fGetDtAdm(pCodPessoa)
                            If Not IsDate6(DtAdm) Then GoTo FimEstLicCasamento
                            ' The stability lasts valorNumerico1 days from the marriage date. It
                            ' also requires valorNumerico2 months since admission and a marriage
                            ' date no later than pData plus valorNumerico2 months.
                            DataFim = CStr(DateAdd6("d", valorNumerico1, CDate(DtCasamento)))
                            If DateDiff6("d", DateAdd6("m", valorNumerico2, CDate(DtAdm)), CDate(DataRef), vbSunday, vbFirstJan1) < 0 Then GoTo FimEstLicCasamento
                            If DateDiff6("d", CDate(DataRef), CDate(DataFim), vbSunday, vbFirstJan1) < 0 Then GoTo FimEstLicCasamento
                            If DateDiff6("d", DateAdd6("m", valorNumerico2, CDate(DataRef)), CDate(DtCasamento), vbSunday, vbFirstJan1) > 0 Then GoTo FimEstLicCasamento
                            bEstabil = 1
                        End If
                    End If
                End If

FimEstLicCasamento:

                ' The marriage rule has only one tier, so it can only produce 10, again
                ' overwriting earlier codes.
                If bEstabil = 1 Then
                    Sair = 10
                End If

            Case "CST0097"

                ' PCD
                If Sair = 0 Then
                    Sql = "SELECT pfiEstabilidadePCD FROM PESSOA_FISICA WHERE pfiCodPessoa = " & pCodPessoa
                    If Not RsDir Is Nothing Then RsDir.Close()
                    RsDir = Nothing
                    RsDir = CR77LibLogin.HSIS.BDConexao.Execute(Sql)
                    If RsDir.EOF = False Then
                        ' Both dates are formatted as fixed-width yyyymmdd strings, so comparing
                        ' the strings orders them the same way as the dates. pData must be
                        ' strictly before the stored PCD stability end.
                        If Format6(pData, "yyyymmdd", 0, 0) < Format6(RsDir.Fields("pfiEstabilidadePCD").Value, "yyyymmdd", 0, 0) Then
                            Sair = 11
                            pDenom = "Estabilidade - PCD"
                        End If
                    End If
                End If

        End Select

        ' The result is assigned before falling into Final, so the normal path and the error path
        ' share the same cleanup.
        CR_fSePessTemEstab = Sair

Final:

        ' Cleanup runs on both the success and error paths and closes whichever recordset was
        ' opened last.
        If Not RsDir Is Nothing Then
            RsDir.Close()
        End If
        RsDir = Nothing
        Sql = ""
        Exit Function

Err_Local:

        ' The error is handed to the shared error handler with this routine's label. The function
        ' then returns -1, and Resume Final clears the error state while still closing the
        ' recordset.
        iRet = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Verifica Estabilidade")
        CR_fSePessTemEstab = -1
        Resume Final

    End Function

End Class
