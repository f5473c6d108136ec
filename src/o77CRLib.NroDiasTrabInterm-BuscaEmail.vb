' Queries the database through the shared login connection (CR77LibLogin.HSIS.BDConexao) to look
' up people by CPF or person code and to summarise intermittent-contract history for a competence
' month. Date literals in every query are built by CR77Lib.oLib.CR_FormatData for the connection's
' database class held in HSIS.BDClasse. The two day functions first resolve the CPF to one person
' code or to a comma-separated list through CR_f77BuscaCodPessoaAtivaPeloCPF. They then mark each
' month day covered by any matching history row, so days from overlapping rows count once. Every
' function uses On Error GoTo L1, sets a fallback result there and resumes at L0, which closes the
' recordset.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VBLibrary

Partial Friend Class o77CRLib

    ''' <summary>
    ''' Returns how many distinct days of the competence month are covered by at least one
    ''' RGL_HIST_CONV_INTERM row of the person or persons tied to the CPF; returns 0 when no person
    ''' is found or on error.
    ''' </summary>
    Public Function CR_f77NroDiasTrabInterm(ByVal pCodCpf As String, ByVal lCompet As Integer) As Short
        On Error GoTo L1

        Dim tRs As ADODB.Recordset
        Dim tSql As String = ""
        Dim iCodPessoa As Integer
        Dim iRet As Short
        ' Indexes 1 to 31 are one flag per day of the month; index 0 is unused.
        Dim tTrabDia(31) As Short
        Dim i, iDiaIni, iDiaFim As Short
        Dim tCodPessoa() As String
        Dim iConta As Short
        Dim iCont As Short
        Dim iMesComp As Short
        Dim iAnoComp As Short
        Dim tPrimeiroDiaDoMes As String
        Dim tUltimoDiaDoMes As String
        Dim iNumDias As Short
        Dim tListaCodPessoa As String = ""

        CR_f77NroDiasTrabInterm = 0
        For i = 1 To 31
            tTrabDia(i) = 0
        Next i

        ' lCompet is read as yyyymm, e.g. 202403 gives year 2024 from the left four characters and
        ' month 3 from the right two.
        iAnoComp = CInt(VB.Left(lCompet, 4))
        iMesComp = CShort((VB.Right(lCompet, 2)))

        ' For 202403 this gives "01/03/2024"; the last-day string below uses the day number
        ' returned by CR_fUltimoDiaMes in place of 01.
        tPrimeiroDiaDoMes = VB6Methods.Format6("01" & "/" & VB6Methods.Format6(iMesComp, "0#", 0, 0) & "/" & iAnoComp, "dd/mm/yyyy", 0, 0)
        iNumDias = CR77Lib.oLib.CR_fUltimoDiaMes(iMesComp, iAnoComp)
        tUltimoDiaDoMes = VB6Methods.Format6(iNumDias & "/" & VB6Methods.Format6(iMesComp, "0#", 0, 0) & "/" & iAnoComp, "dd/mm/yyyy", 0, 0)

        ' A result of 1 means a single code in iCodPessoa; any other nonzero result means several
        ' codes in tListaCodPessoa, which is split into the array below.
        iRet = CR77Lib.oModObj.CR_f77BuscaCodPessoaAtivaPeloCPF(pCodCpf, iCodPessoa, tListaCodPessoa)
        If iRet = 0 Then Exit Function

        If iRet = 1 Then
            'Monta Array com pessoa selecionada
            ReDim tCodPessoa(0)
            tCodPessoa(0) = CStr(iCodPessoa)
        Else
            'Monta Array com Todas as pessoas
            tCodPessoa = VB6Methods.Split6(tListaCodPessoa, ",", -1, CompareMethod.Binary)
        End If

        For iConta = 0 To VB6ArrayMethods.UBound6(tCodPessoa, 1)
            tSql = "SELECT * FROM RGL_HIST_CONV_INTERM"
            tSql = tSql & " WHERE hciCodPessoa = " & CInt(tCodPessoa(iConta))
            ' Selects rows whose period overlaps the month: started on or before its last day and
            ' ended on or after its first day.
            tSql = tSql & " AND hciDataInicio <= " & CR77Lib.oLib.CR_FormatData(tUltimoDiaDoMes, CR77LibLogin.HSIS.BDClasse)
            tSql = tSql & " AND hciDataFinal >= " & CR77Lib.oLib.CR_FormatData(tPrimeiroDiaDoMes, CR77LibLogin.HSIS.BDClasse)

            tSql = tSql & " ORDER BY hciCodConv ASC"

            ' Closes the previous person's recordset before the next query replaces it.
            If Not tRs Is Nothing Then tRs.Close() : tRs = Nothing
            tRs = CR77LibLogin.HSIS.BDConexao.Execute(tSql)

            If Not tRs.EOF Then
                While Not tRs.EOF

                    ' Both sides are formatted year first, so string comparison follows date
                    ' order; a row starting before the month is clipped to day 1.
                    If VB6Methods.Format6(tRs.Fields("hciDataInicio").Value, "yyyy/mm/dd", 0, 0) < VB6Methods.Format6(tPrimeiroDiaDoMes, "yyyy/mm/dd", 0, 0) Then
                        iDiaIni = 1
                    Else
                        iDiaIni = VB.Day(tRs.Fields("hciDataInicio").Value)
                    End If

                    ' A row ending after the month is clipped to the month's last day; e.g. a row
                    ' from 2024/02/20 to 2024/03/10 marks days 1 to 10 of March.
                    If VB6Methods.Format6(tRs.Fields("hciDataFinal").Value, "yyyy/mm/dd", 0, 0) > VB6Methods.Format6(tUltimoDiaDoMes, "yyyy/mm/dd", 0, 0) Then
                        iDiaFim = CR77Lib.oLib.CR_fUltimoDiaMes(CShort(VB.DatePart(Microsoft.VisualBasic.DateInterval.Month, CDate(tUltimoDiaDoMes))), CShort(VB.DatePart(Microsoft.VisualBasic.DateInterval.Year, CDate(tUltimoDiaDoMes))))
                    Else
                        iDiaFim = VB.Day(tRs.Fields("hciDataFinal").Value)
                    End If

                    ' Setting flags instead of adding counts keeps overlapping rows from double
                    ' counting: rows covering days 1-10 and 5-15 give 15 days, not 21.
                    For i = iDiaIni To iDiaFim
                        tTrabDia(i) = 1
                    Next i

                    tRs.MoveNext()
                End While
            End If
        Next

        ' Counts the flagged days across all persons and rows.
        iCont = 0
        For i = 1 To 31
            If tTrabDia(i) = 1 Then
                iCont = iCont + 1
            End If
        Next i
        CR_f77NroDiasTrabInterm = iCont
' Cleanup reached both after the normal end and through Resume from the error handler.
L0:
        If Not tRs Is Nothing Then
            tRs.Close()
        End If
        tRs = Nothing
        tSql = ""
        Exit Function

L1:
        iRet = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Verifica TipoPessoa Folha")
        CR_f77NroDiasTrabInterm = 0
        Resume L0
    End Function

    ''' <summary>
    ''' Same scan as the day counter, but returns the covered days as ascending comma-separated
    ''' numbers, e.g. "1,2,3,10".
    ''' </summary>
    Public Function CR_f77ListaDiasTrabInterm(ByVal pCodCpf As String, ByVal lCompet As Integer) As String
        On Error GoTo L1

        Dim tRs As ADODB.Recordset
        Dim tSql As String = ""
        Dim iCodPessoa As Integer
        Dim iRet As Short
        Dim tTrabDia(31) As Short
        Dim i, iDiaIni, iDiaFim As Short
        Dim tCodPessoa() As String
        Dim iConta As Short
        Dim iCont As Short
        Dim iMesComp As Short
        Dim iAnoComp As Short
        Dim tPrimeiroDiaDoMes As String
        Dim tUltimoDiaDoMes As String
        Dim iNumDias As Short
        Dim tListaCodPessoa As String = ""
        Dim tListaDia As String = ""

        ' With Option Strict Off the 0 becomes the string "0", which is the result if the person
        ' lookup fails and the function exits early.
        CR_f77ListaDiasTrabInterm = 0
        For i = 1 To 31
            tTrabDia(i) = 0
        Next i

        iAnoComp = CInt(VB.Left(lCompet, 4))
        iMesComp = CShort((VB.Right(lCompet, 2)))

        tPrimeiroDiaDoMes = VB6Methods.Format6("01" & "/" & VB6Methods.Format6(iMesComp, "0#", 0, 0) & "/" & iAnoComp, "dd/mm/yyyy", 0, 0)
        iNumDias = CR77Lib.oLib.CR_fUltimoDiaMes(iMesComp, iAnoComp)
        tUltimoDiaDoMes = VB6Methods.Format6(iNumDias & "/" & VB6Methods.Format6(iMesComp, "0#", 0, 0) & "/" & iAnoComp, "dd/mm/yyyy", 0, 0)

        iRet = CR77Lib.oModObj.CR_f77BuscaCodPessoaAtivaPeloCPF(pCodCpf, iCodPessoa, tListaCodPessoa)
        If iRet = 0 Then Exit Function

        If iRet = 1 Then
            'Monta Array com pessoa selecionada
            ReDim tCodPessoa(0)
            tCodPessoa(0) = CStr(iCodPessoa)
        Else
            'Monta Array com Todas as pessoas
            tCodPessoa = VB6Methods.Split6(tListaCodPessoa, ",", -1, CompareMethod.Binary)
        End If

        For iConta = 0 To VB6ArrayMethods.UBound6(tCodPessoa, 1)
            tSql = "SELECT * FROM RGL_HIST_CONV_INTERM"
            tSql = tSql & " WHERE hciCodPessoa = " & CInt(tCodPessoa(iConta))
            tSql = tSql & " AND hciDataInicio <= " & CR77Lib.oLib.CR_FormatData(tUltimoDiaDoMes, CR77LibLogin.HSIS.BDClasse)
            tSql = tSql & " AND hciDataFinal >= " & CR77Lib.oLib.CR_FormatData(tPrimeiroDiaDoMes, CR77LibLogin.HSIS.BDClasse)

            tSql = tSql & " ORDER BY hciCodConv ASC"

            If Not tRs Is Nothing Then tRs.Close() : tRs = Nothing
            tRs = CR77LibLogin.HSIS.BDConexao.Execute(tSql)

            If Not tRs.EOF Then
                While Not tRs.EOF

                    If VB6Methods.Format6(tRs.Fields("hciDataInicio").Value, "yyyy/mm/dd", 0, 0) < VB6Methods.Format6(tPrimeiroDiaDoMes, "yyyy/mm/dd", 0, 0) Then
                        iDiaIni = 1
                    Else
                        iDiaIni = VB.Day(tRs.Fields("hciDataInicio").Value)
                    End If

                    If VB6Methods.Format6(tRs.Fields("hciDataFinal").Value, "yyyy/mm/dd", 0, 0) > VB6Methods.Format6(tUltimoDiaDoMes, "yyyy/mm/dd", 0, 0) Then
                        iDiaFim = CR77Lib.oLib.CR_fUltimoDiaMes(CShort(VB.DatePart(Microsoft.VisualBasic.DateInterval.Month, CDate(tUltimoDiaDoMes))), CShort(VB.DatePart(Microsoft.VisualBasic.DateInterval.Year, CDate(tUltimoDiaDoMes))))
                    Else
                        iDiaFim = VB.Day(tRs.Fields("hciDataFinal").Value)
                    End If

                    For i = iDiaIni To iDiaFim
                        tTrabDia(i) = 1
                    Next i

                    tRs.MoveNext()
                End While
            End If
        Next

        iCont = 0
        For i = 1 To 31
            If tTrabDia(i) = 1 Then
                iCont = iCont + 1
                ' Days are appended in loop order, so the list is ascending with a trailing comma
                ' removed below.
                tListaDia = tListaDia & i & ","
            End If
        Next i

        ' Skipped when no day is flagged, leaving an empty string.
        If tListaDia.Length > 0 Then
            tListaDia = VB.Left(tListaDia, tListaDia.Length - 1)
        End If

        CR_f77ListaDiasTrabInterm = tListaDia
L0:
        If Not tRs Is Nothing Then
            tRs.Close()
        End If
        tRs = Nothing
        tSql = ""
        Exit Function

L1:
        iRet = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Verifica TipoPessoa Folha")
        ' The error path likewise returns the string "0".
        CR_f77ListaDiasTrabInterm = 0
        Resume L0
    End Function

    ''' <summary>
    ''' Resolves a CPF to person codes that have an external registration in the logged company and
    ''' a row in FICHAFINANC_HEADER; returns 0 for none, 1 for one distinct person and 2 for
    ''' several.
    ''' </summary>
    Public Function CR_f77BuscaCodPessoaAtivaFFPeloCPF(ByVal pCPFNumeroDigito As String, ByVal pSqlMV As String, ByRef pCodPessoa As Integer, ByRef pListaCodPessoa As String) As Short
        On Error GoTo L1

        Dim tRs As ADODB.Recordset
        Dim iRet As Short
        ' The shared FROM/WHERE tail is built once and reused by the count and the detail queries.
        Dim tSql As String = " FROM PESSOA_FISICA,  MATRICULA_EXTERNA, FICHAFINANC_HEADER "
        Dim tSql1 As String = ""
        Dim iConta As Integer = 0
        pCodPessoa = 0
        pListaCodPessoa = ""

        tSql = tSql & "  WHERE pfiCPFNumeroDigito = '" & VB.Replace(pCPFNumeroDigito, "'", "''") & "'"
        tSql = tSql & " AND mteCodPessoa=pfiCodPessoa"
        tSql = tSql & " and mteCodEmpresa = '" & VB.Replace(CR77LibLogin.HSIS.CodEmpresa, "'", "''") & "'"
        tSql = tSql & " AND pfiCodPessoa = fihCodPessoa"
        ' pSqlMV is appended verbatim to the WHERE clause, so it must be empty or start with a
        ' connector such as " AND".
        tSql = tSql & pSqlMV

        tSql1 = "SELECT COUNT(1) AS TotReg" & tSql
        tRs = CR77LibLogin.HSIS.BDConexao.Execute(tSql1)

        ' Prefixing "0" makes an empty count read as 0 while leaving digits intact, e.g. "7"
        ' becomes "07", which Val reads as 7.
        Select Case Val("" & CStr(0) & tRs.Fields("TotReg").Value)
            Case 0
                CR_f77BuscaCodPessoaAtivaFFPeloCPF = 0
                pCodPessoa = 0
            ' More than one joined row may still be one person, since the joins can repeat the
            ' same code; the distinct query below settles it.
            Case Is > 1
                CR_f77BuscaCodPessoaAtivaFFPeloCPF = 2
                tSql1 = "SELECT DISTINCT pfiCodPessoa" & tSql
                ' Descending order makes pCodPessoa the highest code, and the list follows the
                ' same order, e.g. "58,41,12".
                tSql1 = tSql1 & " ORDER BY pfiCodPessoa DESC"
                tRs.Close()
                tRs = Nothing
                tRs = CR77LibLogin.HSIS.BDConexao.Execute(tSql1)
                If Not tRs.EOF Then
                    pCodPessoa = CInt(tRs.Fields("pfiCodPessoa").Value)
                    pListaCodPessoa = tRs.Fields("pfiCodPessoa").Value
                    iConta += 1
                    tRs.MoveNext()
                    Do While Not tRs.EOF
                        pListaCodPessoa = pListaCodPessoa & ","
                        pListaCodPessoa = pListaCodPessoa & tRs.Fields("pfiCodPessoa").Value
                        tRs.MoveNext()
                        iConta += 1
                    Loop
                    ' Several rows but only one distinct code is reported as a single person.
                    If iConta = 1 Then CR_f77BuscaCodPessoaAtivaFFPeloCPF = 1
                End If
            Case Else
                tSql1 = "SELECT pfiCodPessoa" & tSql
                tRs.Close()
                tRs = Nothing
                tRs = CR77LibLogin.HSIS.BDConexao.Execute(tSql1)
                If Not tRs.EOF Then
                    CR_f77BuscaCodPessoaAtivaFFPeloCPF = 1
                    pCodPessoa = CInt(tRs.Fields("pfiCodPessoa").Value)
                    pListaCodPessoa = tRs.Fields("pfiCodPessoa").Value
                End If
        End Select

L0:
        If Not tRs Is Nothing Then
            tRs.Close()
        End If
        tRs = Nothing
        Exit Function

L1:
        iRet = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "CR_f77BuscaCodPessoaAtivaFFPeloCPF")
        ' On error both the result and pCodPessoa return to 0; pListaCodPessoa keeps whatever was
        ' built so far.
        CR_f77BuscaCodPessoaAtivaFFPeloCPF = 0
        pCodPessoa = 0
        Resume L0
    End Function

    ''' <summary>
    ''' Returns 1 if a non-candidate collaborator with situation other than '3' matches company,
    ''' branch, lotação and cargo, or else if HIST_MULT_AMB_TRAB has a matching period; otherwise 0.
    ''' </summary>
    Public Function CR_f77SeExisteColabEmpFilLotCargo(pCodEmp As String, pNroFilial As Short, pCodLotacao As String, pCodCargo As String, pDataInicial As Object, pDataFinal As Object) As Short
        On Error GoTo L1

        Dim tSQL As String = ""
        Dim tRs As ADODB.Recordset

        CR_f77SeExisteColabEmpFilLotCargo = 0

        tSQL = "SELECT mteCodPessoa FROM MATRICULA_EXTERNA, PESSOA_FUNC, PESSOA_FIS_FUNC "
        tSQL = tSQL & " WHERE mteCodEmpresa = '" & VB.Replace(pCodEmp, "'", "''") & "'"
        tSQL = tSQL & " AND mteNroFilial = " & pNroFilial
        tSQL = tSQL & " AND mteCodPessoa = pfuCodPessoa"
        tSQL = tSQL & " AND mteCodPessoa = pffCodPessoa"
        tSQL = tSQL & " AND pfuCodLotacao = '" & VB.Replace(pCodLotacao, "'", "''") & "'"
        tSQL = tSQL & " AND pffCodCargo = '" & VB.Replace(pCodCargo, "'", "''") & "'"
        tSQL = tSQL & " AND mteUltSituacao <> '3'"
        tSQL = tSQL & " AND mteCandidato = 0"
        tRs = CR77LibLogin.HSIS.BDConexao.Execute(tSQL)

        If Not tRs.EOF Then
            CR_f77SeExisteColabEmpFilLotCargo = 1
        Else
            ' Fallback used only when no current registration matches.
            tSQL = "SELECT * FROM HIST_MULT_AMB_TRAB "
            tSQL = tSQL & " WHERE CodEmpresa =  '" & VB.Replace(pCodEmp, "'", "''") & "'"
            tSQL = tSQL & " AND NroFilial = " & pNroFilial
            tSQL = tSQL & " AND CodLotacao = '" & VB.Replace(pCodLotacao, "'", "''") & "'"
            tSQL = tSQL & " AND CodCargo = '" & VB.Replace(pCodCargo, "'", "''") & "'"
            ' The history period must start on or before pDataInicial and end on or after
            ' pDataFinal, or be open-ended with a null end, so it covers the whole requested
            ' range.
            tSQL = tSQL & " AND HistDtInicio <= " & CR77Lib.oLib.CR_FormatData(pDataInicial, CR77LibLogin.HSIS.BDClasse)
            tSQL = tSQL & " AND (HistDtFim >= " & CR77Lib.oLib.CR_FormatData(pDataFinal, CR77LibLogin.HSIS.BDClasse)
            tSQL = tSQL & " OR HistDtFim is Null)"
            tRs.Close()
            tRs = Nothing
            tRs = CR77LibLogin.HSIS.BDConexao.Execute(tSQL)
            If Not tRs.EOF Then
                CR_f77SeExisteColabEmpFilLotCargo = 1
            End If
        End If
L0:
        If Not tRs Is Nothing Then
            tRs.Close()
        End If
        tRs = Nothing
        Exit Function
L1:
        ' Errors here are not passed to the error routine; the function just returns 0.
        CR_f77SeExisteColabEmpFilLotCargo = 0
        Resume L0
    End Function

    ''' <summary>
    ''' Resolves a CPF to a person whose contract started on or before pDtFimVigencia; returns 0 for
    ''' none, 1 for exactly one row and 2 for several.
    ''' </summary>
    Public Function CR_f77BuscaCodPessoaAtivaPeloCPFAdmissao(ByVal pCPFNumeroDigito As String, ByVal pDtFimVigencia As Date, ByRef pCodPessoa As Integer) As Short
        On Error GoTo L1

        Dim tRs As ADODB.Recordset
        Dim iRet As Short
        Dim tSql As String = " FROM PESSOA_FISICA, PESSOA_FUNC"
        Dim tSql1 As String = ""
        pCodPessoa = 0

        tSql = tSql & " WHERE pfiCPFNumeroDigito = '" & VB.Replace(pCPFNumeroDigito, "'", "''") & "'"
        tSql = tSql & " AND pfiCodPessoa=pfuCodPessoa"
        tSql = tSql & " AND pfuDtInicioContrato <= " & CR77Lib.oLib.CR_FormatData(pDtFimVigencia, CR77LibLogin.HSIS.BDClasse)

        tSql1 = "SELECT COUNT(1) AS TotReg" & tSql
        tRs = CR77LibLogin.HSIS.BDConexao.Execute(tSql1)

        Select Case Val("" & CStr(0) & tRs.Fields("TotReg").Value)
            Case 0
                CR_f77BuscaCodPessoaAtivaPeloCPFAdmissao = 0
                pCodPessoa = 0
            Case Is > 1
                CR_f77BuscaCodPessoaAtivaPeloCPFAdmissao = 2
                ' With several rows pCodPessoa takes the most recent contract start, ties broken
                ' by the highest code; the result stays 2 even if all rows share one person.
                tSql1 = "SELECT pfiCodPessoa" & tSql
                tSql1 = tSql1 & " ORDER BY pfuDtInicioContrato DESC, pfiCodPessoa DESC"
                tRs.Close()
                tRs = Nothing
                tRs = CR77LibLogin.HSIS.BDConexao.Execute(tSql1)
                If Not tRs.EOF Then
                    pCodPessoa = CInt(tRs.Fields("pfiCodPessoa").Value)
                End If
            Case Else
                tSql1 = "SELECT pfiCodPessoa" & tSql
                tRs.Close()
                tRs = Nothing
                tRs = CR77LibLogin.HSIS.BDConexao.Execute(tSql1)
                If Not tRs.EOF Then
                    CR_f77BuscaCodPessoaAtivaPeloCPFAdmissao = 1
                    pCodPessoa = CInt(tRs.Fields("pfiCodPessoa").Value)
                End If
        End Select

L0:
        If Not tRs Is Nothing Then
            tRs.Close()
        End If
        tRs = Nothing
        Exit Function

L1:
        iRet = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "CR_f77BuscaCodPessoaAtivaPeloCPFAdmissao")
        CR_f77BuscaCodPessoaAtivaPeloCPFAdmissao = 0
        pCodPessoa = 0
        Resume L0
    End Function

    ''' <summary>
    ''' Returns the full name from the first registration joined to the CPF; with no row the return
    ''' value is never assigned and stays Nothing.
    ''' </summary>
    Public Function CR_f77BuscaNomePessoaPeloCPF(ByVal pCPFNumeroDigito As String) As String
        On Error GoTo L1

        Dim tRs As ADODB.Recordset
        Dim tSql As String = " FROM PESSOA_FISICA, MATRICULA_EXTERNA WHERE pfiCPFNumeroDigito = '" & VB.Replace(pCPFNumeroDigito, "'", "''") & "'"
        Dim tSql1 As String = ""
        Dim iRet As Short

        tSql = tSql & " AND mteCodPessoa = pfiCodPessoa"

        tSql1 = "SELECT mteNomeExtenso" & tSql
        tRs = CR77LibLogin.HSIS.BDConexao.Execute(tSql1)

        If Not tRs.EOF Then
            CR_f77BuscaNomePessoaPeloCPF = tRs.Fields("mteNomeExtenso").Value
        End If
L0:
        If Not tRs Is Nothing Then
            tRs.Close()
        End If
        tRs = Nothing
        Exit Function

L1:
        iRet = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "CR_f77BuscaCodPessoaPeloCPF")
        CR_f77BuscaNomePessoaPeloCPF = ""
        Resume L0
    End Function

    ''' <summary>
    ''' Same lookup as CR_f77BuscaNomePessoaPeloCPF, but registrations with situation '3' are
    ''' skipped.
    ''' </summary>
    Public Function CR_f77BuscaNomePessoaAtivaPeloCPF(ByVal pCPFNumeroDigito As String) As String
        On Error GoTo L1

        Dim tRs As ADODB.Recordset
        Dim tSql As String = " FROM PESSOA_FISICA, MATRICULA_EXTERNA WHERE pfiCPFNumeroDigito = '" & VB.Replace(pCPFNumeroDigito, "'", "''") & "'"
        Dim tSql1 As String = ""
        Dim iRet As Short

        tSql = tSql & " AND mteCodPessoa = pfiCodPessoa"
        tSql = tSql & " AND mteUltSituacao <> '3'"

        tSql1 = "SELECT mteNomeExtenso" & tSql
        tRs = CR77LibLogin.HSIS.BDConexao.Execute(tSql1)

        If Not tRs.EOF Then
            CR_f77BuscaNomePessoaAtivaPeloCPF = tRs.Fields("mteNomeExtenso").Value
        End If
L0:
        If Not tRs Is Nothing Then
            tRs.Close()
        End If
        tRs = Nothing
        Exit Function

L1:
        iRet = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "CR_f77BuscaCodPessoaAtivaPeloCPF")
        CR_f77BuscaNomePessoaAtivaPeloCPF = ""
        Resume L0
    End Function

    ''' <summary>
    ''' Fills the CAGED unemployment-insurance flag and registration date of a person; returns True
    ''' whenever the query runs, including when no row exists.
    ''' </summary>
    Public Function CR_f77BuscaComplementoCAGED(ByVal CodPessoa As Integer, ByRef pSegDesemprego As Short, ByRef pDtRegistro As String) As Boolean
        On Error GoTo L1

        Dim tSql As String
        Dim tRs As ADODB.Recordset
        Dim iRet As Short

        tSql = "SELECT pffCAGEDSegDesemprego, pffCAGEDDtRegistro FROM PESSOA_FIS_FUNC WHERE pffCodPessoa = " & CodPessoa

        tRs = CR77LibLogin.HSIS.BDConexao.Execute(tSql)
        ' Outputs are reset first, so a missing row leaves 0 and an empty string.
        pSegDesemprego = 0
        pDtRegistro = ""
        If Not tRs.EOF Then
            ' Prefixing 0 turns an empty field into 0 before the Short conversion; the date is
            ' returned as text, empty when null.
            pSegDesemprego = CShort(0 & tRs.Fields("pffCAGEDSegDesemprego").Value)
            pDtRegistro = "" & tRs.Fields("pffCAGEDDtRegistro").Value
        End If
        CR_f77BuscaComplementoCAGED = True
L0:
        If Not tRs Is Nothing Then
            tRs.Close()
        End If
        tRs = Nothing

        Exit Function

L1:
        ' Unlike the other functions, errors here are shown through CR_ExibeErros and the function
        ' returns False.
        iRet = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Complemento CAGED", 0)
        CR_f77BuscaComplementoCAGED = False
        Resume L0
    End Function

    ''' <summary>
    ''' Returns the CPF stored for a person code, or an empty string when no row matches or on
    ''' error.
    ''' </summary>
    Public Function CR_f77BuscaCPF(ByVal CodPessoa As Integer) As String
        Dim tSql As String = ""
        Dim tRs As ADODB.Recordset
        Dim iRet As Short
        On Error GoTo L1

        tSql = "SELECT pfiCPFNumeroDigito FROM PESSOA_FISICA WHERE pfiCodPessoa = " & CodPessoa

        tRs = CR77LibLogin.HSIS.BDConexao.Execute(tSql)
        If Not tRs.EOF Then
            CR_f77BuscaCPF = tRs.Fields("pfiCPFNumeroDigito").Value
        Else
            CR_f77BuscaCPF = ""
        End If
        tSql = ""

L0:
        If Not tRs Is Nothing Then
            tRs.Close()
        End If
        tRs = Nothing
        Exit Function

L1:
        iRet = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Busca CPF")
        CR_f77BuscaCPF = ""
        Resume L0
    End Function

    ''' <summary>
    ''' Returns the e-mail stored in pessoa_pess for a person code, or an empty string when no row
    ''' matches or on error.
    ''' </summary>
    Public Function CR_f77BuscaEmail(ByVal CodPessoa As Integer) As String
        Dim tSql As String = ""
        Dim tRs As ADODB.Recordset
        Dim iRet As Short
        On Error GoTo L1

        tSql = "SELECT pesemail FROM pessoa_pess WHERE pesCodPessoa = " & CodPessoa

        tRs = CR77LibLogin.HSIS.BDConexao.Execute(tSql)
        If Not tRs.EOF Then
            CR_f77BuscaEmail = tRs.Fields("pesEmail").Value
        Else
            CR_f77BuscaEmail = ""
        End If
        tSql = ""

L0:
        If Not tRs Is Nothing Then
            tRs.Close()
        End If
        tRs = Nothing
        Exit Function

L1:
        iRet = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Busca Email")
        CR_f77BuscaEmail = ""
        Resume L0
    End Function

End Class
