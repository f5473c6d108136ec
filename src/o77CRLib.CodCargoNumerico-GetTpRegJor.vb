' Read-only checks and lookups that run SQL through the shared connection
' CR77LibLogin.HSIS.BDConexao and read the ADODB recordsets it returns. The ...Numerico and
' ...Numerica functions scan one column of a whole table and stop at the first row that is null or
' rejected. The Existe... and Get... functions build a WHERE clause from their arguments and read
' only the first row that matches. Every function follows one pattern: it presets its result,
' jumps to CR_0Err on any error, and leaves through CR_0Exit, which closes the recordset if one
' was opened. CR_f76GetBenefGeralVincCargo calls CR_f76GetBenefVincCargo through CR77Lib.oModObj
' once per row, so its outcome depends on the False that function returns on error.
Imports ADODB
Imports VBLibrary.VB6Methods

Partial Friend Class o77CRLib

    ''' <summary>
    ''' Returns True only when every CodCargo in CES_CARGO is non-null, has no "." or "," after its
    ''' first character, and passes IsNumeric6. An empty table gives True because the loop never
    ''' runs. Example: "12.5" has "." at index 2, so the function returns False without checking
    ''' later rows.
    ''' </summary>
    Public Function CR_f76CodCargoNumerico() As Boolean

        On Error GoTo CR_0Err

        Dim lSql As String
        Dim lAdo As ADODB.Recordset

        lSql = "SELECT CodCargo FROM CES_CARGO"

        lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)
        ' Preset before the loop so that a table with no rows reports True. Each failing branch
        ' overwrites it with False and leaves the loop.
        CR_f76CodCargoNumerico = True
        Do While Not lAdo.EOF
            If Not IsDBNull(lAdo("CodCargo").Value) Then
                ' IndexOf is zero-based and returns -1 when the character is absent, so "> 0"
                ' matches a separator at any position except the first. The "" & prefix makes the
                ' value a string before the search.
                If ("" & lAdo("CodCargo").Value).ToString.IndexOf(".") > 0 Or ("" & lAdo("CodCargo").Value).ToString.IndexOf(",") > 0 Then
                    CR_f76CodCargoNumerico = False : Exit Do
                ElseIf Not IsNumeric6(lAdo("CodCargo").Value) Then
                    CR_f76CodCargoNumerico = False : Exit Do
                End If
            Else
                ' A null code counts the same as a non-numeric one.
                CR_f76CodCargoNumerico = False : Exit Do
            End If

            lAdo.MoveNext()
        Loop
' Shared exit, reached after the loop or through Resume from CR_0Err. If Execute itself failed,
' lAdo is still Nothing, so the check skips Close.
CR_0Exit:
        If Not lAdo Is Nothing Then
            lAdo.Close()
        End If
        lAdo = Nothing
        Exit Function
CR_0Err:
        ' Any database or conversion error also returns False, the same result as a non-numeric
        ' row, so callers cannot tell the two apart.
        CR_f76CodCargoNumerico = False
        Resume CR_0Exit

    End Function
    ''' <summary>
    ''' Same scan over codigo in cpa_cracha, but with no separate test for separators. Whether a
    ''' value such as "1.5" passes depends only on IsNumeric6.
    ''' </summary>
    Public Function CR_f77CodCrachaNumerico() As Boolean

        On Error GoTo CR_0Err

        Dim lSql As String
        Dim lAdo As ADODB.Recordset

        lSql = "select codigo from cpa_cracha"

        lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)
        CR_f77CodCrachaNumerico = True
        Do While Not lAdo.EOF
            If Not IsDBNull(lAdo("Codigo").Value) Then
                If Not IsNumeric6(lAdo("Codigo").Value) Then
                    CR_f77CodCrachaNumerico = False : Exit Do
                End If
            Else
                CR_f77CodCrachaNumerico = False : Exit Do
            End If

            lAdo.MoveNext()
        Loop
CR_0Exit:
        If Not lAdo Is Nothing Then
            lAdo.Close()
        End If
        lAdo = Nothing
        Exit Function
CR_0Err:
        CR_f77CodCrachaNumerico = False
        Resume CR_0Exit

    End Function
    ''' <summary>
    ''' Same scan over CodClasse in CES_CLASSE. It returns True for an empty table, and False at the
    ''' first null, at the first IsNumeric6 rejection, or on error.
    ''' </summary>
    Public Function CR_f76CodClasseNumerica() As Boolean

        On Error GoTo CR_0Err

        Dim lSql As String
        Dim lAdo As ADODB.Recordset

        lSql = "SELECT CodClasse FROM CES_CLASSE"

        lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)
        CR_f76CodClasseNumerica = True
        Do While Not lAdo.EOF
            If Not IsDBNull(lAdo("CodClasse").Value) Then
                If Not IsNumeric6(lAdo("CodClasse").Value) Then
                    CR_f76CodClasseNumerica = False : Exit Do
                End If
            Else
                CR_f76CodClasseNumerica = False : Exit Do
            End If

            lAdo.MoveNext()
        Loop
CR_0Exit:
        If Not lAdo Is Nothing Then
            lAdo.Close()
        End If
        lAdo = Nothing
        Exit Function
CR_0Err:
        CR_f76CodClasseNumerica = False
        Resume CR_0Exit

    End Function
    ''' <summary>
    ''' Same scan over CodHorario in RGL_HORARIO, with the same True result for an empty table.
    ''' </summary>
    Public Function CR_f76CodHorarioNumerico() As Boolean

        On Error GoTo CR_0Err

        Dim lSql As String
        Dim lAdo As ADODB.Recordset

        lSql = "SELECT CodHorario FROM RGL_HORARIO"

        lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)
        CR_f76CodHorarioNumerico = True
        Do While Not lAdo.EOF
            If Not IsDBNull(lAdo("CodHorario").Value) Then
                If Not IsNumeric6(lAdo("CodHorario").Value) Then
                    CR_f76CodHorarioNumerico = False : Exit Do
                End If
            Else
                CR_f76CodHorarioNumerico = False : Exit Do
            End If

            lAdo.MoveNext()
        Loop
CR_0Exit:
        If Not lAdo Is Nothing Then
            lAdo.Close()
        End If
        lAdo = Nothing
        Exit Function
CR_0Err:
        CR_f76CodHorarioNumerico = False
        Resume CR_0Exit

    End Function
    ''' <summary>
    ''' Scans pslCodProcSeletivo in RES_PROC_SELETIVO and requires each value to pass IsNumeric6 and
    ''' then to contain neither "." nor ",". Unlike the CES_CARGO check, the separator test runs
    ''' after IsNumeric6 and catches a separator in the first position too.
    ''' </summary>
    Public Function CR_f76CodProcSeletivoNumerico() As Boolean

        On Error GoTo CR_0Err

        Dim iPos As Short
        Dim lSql As String
        Dim lAdo As ADODB.Recordset

        lSql = "SELECT pslCodProcSeletivo FROM RES_PROC_SELETIVO"

        lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)
        CR_f76CodProcSeletivoNumerico = True
        Do While Not lAdo.EOF
            If Not IsDBNull(lAdo("pslCodProcSeletivo").Value) Then
                If Not IsNumeric6(lAdo("pslCodProcSeletivo").Value) Then
                    CR_f76CodProcSeletivoNumerico = False : Exit Do
                Else
                    ' InStr is one-based and returns 0 when the text is absent, so any nonzero
                    ' iPos means a separator was found. For example, "3,0" gives 2 and fails the
                    ' row.
                    iPos = InStr(lAdo("pslCodProcSeletivo").Value, ".")
                    If iPos <> 0 Then
                        CR_f76CodProcSeletivoNumerico = False : Exit Do
                    Else
                        iPos = InStr(lAdo("pslCodProcSeletivo").Value, ",")
                        If iPos <> 0 Then
                            CR_f76CodProcSeletivoNumerico = False : Exit Do
                        End If
                    End If
                End If
            Else
                CR_f76CodProcSeletivoNumerico = False : Exit Do
            End If

            lAdo.MoveNext()
        Loop
CR_0Exit:
        If Not lAdo Is Nothing Then
            lAdo.Close()
        End If
        lAdo = Nothing
        Exit Function
CR_0Err:
        CR_f76CodProcSeletivoNumerico = False
        Resume CR_0Exit

    End Function
    ''' <summary>
    ''' True when CES_CARGO has at least one row for the company and code pair. False when none
    ''' matches or the query fails.
    ''' </summary>
    Public Function CR_f76ExisteCargo(ByVal pEmp As String, ByVal pCodcargo As String) As Boolean

        On Error GoTo CR_0Err

        Dim lSql As String
        Dim lAdo As ADODB.Recordset

        ' Single quotes in each argument are doubled before it goes between quotes in the SQL
        ' text, so D'A becomes 'D''A'.
        lSql = "SELECT CodCargo FROM CES_CARGO WHERE CodEmpresa = '" & Replace(pEmp, "'", "''") & "' "
        lSql = lSql & " and CodCargo = '" & Replace(pCodcargo, "'", "''") & "'"

        lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)
        If lAdo.EOF Then
            CR_f76ExisteCargo = False
        Else
            CR_f76ExisteCargo = True
        End If
CR_0Exit:
        If Not lAdo Is Nothing Then
            lAdo.Close()
        End If
        lAdo = Nothing
        Exit Function
CR_0Err:
        CR_f76ExisteCargo = False
        Resume CR_0Exit

    End Function
    ''' <summary>
    ''' Same existence test, against LOTACAO on lotCodEmpresa and lotCodLotacao.
    ''' </summary>
    Public Function CR_f76ExisteLotacao(ByVal pEmp As String, ByVal pCodLotacao As String) As Boolean

        On Error GoTo CR_0Err

        Dim lSql As String
        Dim lAdo As ADODB.Recordset

        lSql = "SELECT lotCodLotacao FROM LOTACAO WHERE lotCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        lSql = lSql & " and lotCodLotacao = '" & Replace(pCodLotacao, "'", "''") & "'"

        lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)
        If lAdo.EOF Then
            CR_f76ExisteLotacao = False
        Else
            CR_f76ExisteLotacao = True
        End If
CR_0Exit:
        If Not lAdo Is Nothing Then
            lAdo.Close()
        End If
        lAdo = Nothing
        Exit Function
CR_0Err:
        CR_f76ExisteLotacao = False
        Resume CR_0Exit

    End Function
    ''' <summary>
    ''' Fills the five ByRef outputs from the TRN_ATRIBUTO row whose atrCodAtributo equals pCodAtr.
    ''' The return type is Short, so the True and False assignments reach callers as -1 when the row
    ''' is found and 0 when it is not found or an error occurs.
    ''' </summary>
    Public Function CR_f76GetAtributo(ByVal pCodAtr As Short, ByRef pTipo As Short, ByRef pTam As Short, ByRef pDec As Short, ByRef pLeg As String, ByRef pPlst As Short) As Short

        On Error GoTo CR_0Err

        Dim lSql As String
        Dim lAdo As ADODB.Recordset
        Dim CR_0 As Short

        lSql = "SELECT * FROM TRN_ATRIBUTO"
        CR_f76GetAtributo = False
        lSql += " WHERE atrCodAtributo=" & pCodAtr

        lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)
        If Not lAdo.EOF Then
            ' The outputs are assigned one at a time. If a later column fails to convert, the
            ' outputs set before it keep their new values and the rest keep the caller's values.
            pTipo = lAdo("atrTipoAtributo").Value
            pTam = lAdo("atrTamanho").Value
            pDec = lAdo("atrDecimais").Value
            pLeg = lAdo("atrLegenda").Value
            pPlst = lAdo("atrPickList").Value
            CR_f76GetAtributo = True
        End If

CR_0Exit:
        If Not lAdo Is Nothing Then
            lAdo.Close()
        End If
        lAdo = Nothing
        Exit Function
CR_0Err:
        ' The error is shown through CR77Lib.oErr.CR_ExibeErros with the caption "Atributos", and
        ' the function then returns 0.
        CR_0 = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Atributos", 0)
        CR_f76GetAtributo = False
        Resume CR_0Exit

    End Function
    ''' <summary>
    ''' Returns the Avaliador column of the CAD_FATOR row for the group and factor codes. It returns
    ''' 0 when no row matches, when the column is null, or when the query fails, and the error path
    ''' displays nothing.
    ''' </summary>
    Public Function CR_f76GetAvalFator(ByVal pCodGrupo As String, ByVal pCdFator As String) As Short

        On Error GoTo CR_0Err

        Dim lSql As String
        Dim lAdo As ADODB.Recordset

        lSql = "SELECT * FROM CAD_FATOR "
        ' In this Short function False converts to 0, which is the result whenever Avaliador is
        ' not read.
        CR_f76GetAvalFator = False
        lSql = lSql & " WHERE CodGrupoFator='" & Replace(pCodGrupo, "'", "''") & "'"
        lSql = lSql & " AND CodFator='" & Replace(pCdFator, "'", "''") & "'"

        lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)
        If Not lAdo.EOF Then
            If Not IsDBNull(lAdo("Avaliador").Value) Then
                CR_f76GetAvalFator = lAdo("Avaliador").Value
            End If
        End If
CR_0Exit:
        If Not lAdo Is Nothing Then
            lAdo.Close()
        End If
        lAdo = Nothing
        Exit Function
CR_0Err:
        Resume CR_0Exit

    End Function
    ''' <summary>
    ''' Returns True when every bopCodBeneficio recorded for pCodPessoa in BNF_OPCAO_PESSOA is
    ''' linked to the given cargo, as judged by CR_f76GetBenefVincCargo. It also returns True when
    ''' the person has no rows. The first benefit without a link ends the loop with False.
    ''' </summary>
    Public Function CR_f76GetBenefGeralVincCargo(ByVal pEmpBenef As String, ByVal pEmpCargo As String, ByVal pCodcargo As String, ByVal pCodPessoa As Integer) As Boolean

        On Error GoTo CR_0Err

        Dim lSql As String
        Dim lAdo As ADODB.Recordset
        Dim CR_0 As Short

        lSql = "SELECT bopCodPessoa,bopCodBeneficio "

        ' Preset to True so that a person with no benefit options passes.
        CR_f76GetBenefGeralVincCargo = True

        lSql = lSql & " FROM BNF_OPCAO_PESSOA WHERE bopCodPessoa = " & pCodPessoa

        lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)
        If Not lAdo.EOF Then
            Do While Not lAdo.EOF
                ' This function returns False when its own query fails, so a failed lookup counts
                ' here as a missing link and ends the loop.
                If Not CR77Lib.oModObj.CR_f76GetBenefVincCargo(pEmpBenef, lAdo.Fields("bopCodBeneficio").Value, pEmpCargo, pCodcargo) Then
                    CR_f76GetBenefGeralVincCargo = False : Exit Do
                End If
                lAdo.MoveNext()
                DoEvents6()
            Loop
        End If
CR_0Exit:
        If Not lAdo Is Nothing Then
            lAdo.Close()
        End If
        lAdo = Nothing
        Exit Function
CR_0Err:
        ' An error in this function's own query is displayed with this caption and returns False.
        CR_0 = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Verifica Vinculação Geral Benefício/Cargo", 0)
        CR_f76GetBenefGeralVincCargo = False
        Resume CR_0Exit

    End Function
    ''' <summary>
    ''' True when BNF_BENEFICIO_CARGO holds a row that matches all four keys: benefit company,
    ''' benefit code, cargo company and cargo code.
    ''' </summary>
    Public Function CR_f76GetBenefVincCargo(ByVal pEmpBenef As String, ByVal pCodBenef As String, ByVal pEmpCargo As String, ByVal pCodcargo As String) As Boolean

        On Error GoTo CR_0Err

        Dim lSql As String
        Dim lAdo As ADODB.Recordset
        Dim CR_0 As Short

        lSql = "SELECT * FROM BNF_BENEFICIO_CARGO"
        CR_f76GetBenefVincCargo = False
        lSql += " WHERE "

        lSql = lSql & " bcrCodEmpBenef ='" & Replace(pEmpBenef, "'", "''") & "'"
        lSql = lSql & " AND bcrCodBeneficio ='" & Replace(pCodBenef, "'", "''") & "'"
        lSql = lSql & " AND bcrCodEmpCargo ='" & Replace(pEmpCargo, "'", "''") & "'"
        lSql = lSql & " AND bcrCodCargo = '" & Replace(pCodcargo, "'", "''") & "'"

        lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)
        If Not lAdo.EOF Then
            CR_f76GetBenefVincCargo = True
        End If

CR_0Exit:
        If Not lAdo Is Nothing Then
            lAdo.Close()
        End If
        lAdo = Nothing
        Exit Function
CR_0Err:
        ' The error is displayed and the result keeps its preset False.
        CR_0 = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Verifica Vinculação Benefício/Cargo", 0)
        Resume CR_0Exit

    End Function
    ''' <summary>
    ''' Returns pffCodCargo for the person from PESSOA_FIS_FUNC as a string. The "" &amp; prefix
    ''' turns a null column into "", and a missing row also gives "". Errors are displayed and leave
    ''' the preset "".
    ''' </summary>
    Public Function CR_f76GetCodCargo(ByVal pCodPessoa As Integer) As String

        On Error GoTo CR_0Err

        Dim lSql As String
        Dim lAdo As ADODB.Recordset
        Dim CR_0 As Short

        lSql = "SELECT pffCodCargo FROM PESSOA_FIS_FUNC"
        CR_f76GetCodCargo = ""
        lSql = lSql & " WHERE pffCodPessoa=" & pCodPessoa

        lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)
        If Not lAdo.EOF Then
            CR_f76GetCodCargo = "" & lAdo("pffCodCargo").Value
        End If
CR_0Exit:
        If Not lAdo Is Nothing Then
            lAdo.Close()
        End If
        lAdo = Nothing
        Exit Function
CR_0Err:
        CR_0 = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Cód. Cargo", 0)
        Resume CR_0Exit

    End Function
    ''' <summary>
    ''' Same query and result as CR_f76GetCodCargo, except that errors are not displayed and simply
    ''' return "".
    ''' </summary>
    Public Function CR_f76GetCodCargoPessoa(ByVal pCodPessoa As Integer) As String

        On Error GoTo CR_0Err

        Dim lSql As String
        Dim lAdo As ADODB.Recordset

        lSql = "SELECT pffCodCargo FROM PESSOA_FIS_FUNC "
        CR_f76GetCodCargoPessoa = ""
        lSql = lSql & " WHERE pffCodPessoa = " & pCodPessoa

        lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)

        If Not lAdo.EOF Then
            CR_f76GetCodCargoPessoa = "" & lAdo("pffCodCargo").Value
        End If
CR_0Exit:
        If Not lAdo Is Nothing Then
            lAdo.Close()
        End If
        lAdo = Nothing
        Exit Function
CR_0Err:
        CR_f76GetCodCargoPessoa = ""
        Resume CR_0Exit

    End Function
    ''' <summary>
    ''' Looks up a CBO code by joining the EMPRESA_DESCRITOR rows of company pEmp to CES_CARGO rows
    ''' whose CodEmpresa equals dcrCodEmpCargo. pRet "9" selects CodCBO2002 and any other value
    ''' selects CodCBO; for example, pRet "1" returns the trimmed CodCBO. Only the first joined row
    ''' is read.
    ''' </summary>
    Public Function CR_f76GetCodCBO(ByVal pEmp As String, ByVal pCodcargo As String, ByVal pRet As String) As String

        Dim lSql As String = ""
        Dim lAdo As ADODB.Recordset

        On Error GoTo CR_0Err
        CR_f76GetCodCBO = ""

        lSql = "SELECT * FROM EMPRESA_DESCRITOR, CES_CARGO "
        ' pEmp filters only the descriptor table, and the cargo's company comes from
        ' dcrCodEmpCargo, so the cargo can belong to a different company than pEmp.
        lSql = lSql & " WHERE dcrCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        lSql = lSql & " AND CodEmpresa = dcrCodEmpCargo "
        lSql = lSql & " AND CodCargo = '" + Replace(pCodcargo, "'", "''") + "'"

        lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)
        If Not lAdo.EOF Then
            If pRet = "9" Then
                ' Trim receives the raw field value. Any failure reading or trimming it goes to
                ' CR_0Err, which returns "".
                CR_f76GetCodCBO = Trim(lAdo("CodCBO2002").Value)
            Else
                CR_f76GetCodCBO = Trim(lAdo("CodCBO").Value)
            End If
        End If

CR_0Exit:
        If Not lAdo Is Nothing Then
            lAdo.Close()
        End If
        lAdo = Nothing
        Exit Function

CR_0Err:
        CR_f76GetCodCBO = ""
        Resume CR_0Exit

    End Function
    ''' <summary>
    ''' Same join as CR_f76GetCodCBO, read for ESacumCargo. It returns "S" when the value is
    ''' nonzero, "N" when it is zero, null or no row matches, and "" only when an error occurs.
    ''' Example: 1 gives "S" and 0 gives "N".
    ''' </summary>
    Public Function CR_f76GetAcumCargo(ByVal pEmp As String, ByVal pCodcargo As String) As String

        Dim lSql As String = ""
        Dim lAdo As ADODB.Recordset

        On Error GoTo CR_0Err
        CR_f76GetAcumCargo = ""

        lSql = "SELECT * FROM EMPRESA_DESCRITOR, CES_CARGO "
        lSql = lSql & " WHERE dcrCodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        lSql = lSql & " AND CodEmpresa = dcrCodEmpCargo "
        lSql = lSql & " AND CodCargo = '" + Replace(pCodcargo, "'", "''") + "'"

        lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)
        If Not lAdo.EOF Then
            If Not IsDBNull(lAdo("ESacumCargo").Value) Then
                If lAdo("ESacumCargo").Value <> 0 Then
                    CR_f76GetAcumCargo = "S"
                Else
                    CR_f76GetAcumCargo = "N"
                End If
            Else
                CR_f76GetAcumCargo = "N"
            End If
        Else
            CR_f76GetAcumCargo = "N"
        End If

CR_0Exit:
        If Not lAdo Is Nothing Then
            lAdo.Close()
        End If
        lAdo = Nothing
        Exit Function

CR_0Err:
        CR_f76GetAcumCargo = ""
        Resume CR_0Exit

    End Function
    ''' <summary>
    ''' Finds the CBO code for a person. PESSOA_FIS_FUNC supplies the cargo through pffCodCargo, and
    ''' MATRICULA_EXTERNA supplies mteCodEmpresa, which must equal dcrCodEmpresa. The descriptor's
    ''' dcrCodEmpCargo then picks the cargo's company. pRet "9" again chooses CodCBO2002 over
    ''' CodCBO, and only the first row is used.
    ''' </summary>
    Public Function CR_f76GetCodCBOPessoa(ByVal pCodPessoa As Integer, ByVal pRet As String) As String

        Dim lSql As String = ""
        Dim lAdo As ADODB.Recordset

        On Error GoTo CR_0Err

        CR_f76GetCodCBOPessoa = ""

        lSql = "SELECT CodCBO, CodCBO2002 FROM EMPRESA_DESCRITOR, CES_CARGO, PESSOA_FIS_FUNC, MATRICULA_EXTERNA "
        lSql = lSql & " WHERE "
        lSql = lSql & " pffCodPessoa = mteCodPessoa"
        lSql = lSql & " AND pffCodPessoa = " & pCodPessoa
        lSql = lSql & " AND CodEmpresa = dcrCodEmpCargo"
        lSql = lSql & " AND CodEmpresa = dcrCodEmpCargo"
        lSql = lSql & " AND CodCargo = pffCodCargo"
        lSql = lSql & " AND dcrCodEmpresa = mteCodEmpresa"


        lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)
        If Not lAdo.EOF Then
            If pRet = "9" Then
                CR_f76GetCodCBOPessoa = Trim(lAdo("CodCBO2002").Value)
            Else
                CR_f76GetCodCBOPessoa = Trim(lAdo("codCBO").Value)
            End If
        End If
CR_0Exit:
        If Not lAdo Is Nothing Then
            lAdo.Close()
        End If
        lAdo = Nothing
        Exit Function

CR_0Err:
        CR_f76GetCodCBOPessoa = ""
        Resume CR_0Exit

    End Function
    ''' <summary>
    ''' Returns 0 when pCodBanco has no BANCO_GRUPO row or an error occurs, 1 for exactly one row,
    ''' and 2 for more than one. pCodGrupoBanco receives the lowest bcgCodAgrup, and pNomeGrupoBanco
    ''' receives that group's bcaDenominacao from BANCO_AGRUPAMENTO. Example: rows with 3 and 7 give
    ''' pCodGrupoBanco 3 and a return of 2.
    ''' </summary>
    Public Function CR_f76GetCodGrupoBanco(ByVal pCodBanco As String, ByRef pCodGrupoBanco As Short, ByRef pNomeGrupoBanco As String) As Short

        Dim lSql As String = ""
        Dim lAdo As ADODB.Recordset
        Dim iCont As Short = 0

        On Error GoTo CR_0Err

        CR_f76GetCodGrupoBanco = False
        ' The outputs are cleared first so that callers see 0 and "" when no row matches. After an
        ' error they hold whatever was set before it.
        pCodGrupoBanco = 0
        pNomeGrupoBanco = ""
        lSql = "SELECT * FROM BANCO_GRUPO"
        lSql = lSql & " WHERE "
        lSql = lSql & " bcgCodBancoAgencia ='" & Replace(pCodBanco, "'", "''") & "'"
        lSql = lSql & " ORDER BY bcgCodAgrup"

        lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)
        If lAdo.EOF Then
            CR_f76GetCodGrupoBanco = False
        Else
            Do While Not lAdo.EOF
                ' The rows are ordered by bcgCodAgrup, so the first row has the lowest value and
                ' is the only one kept. Later rows only increase iCont.
                If iCont = 0 Then
                    pCodGrupoBanco = lAdo("bcgCodAgrup").Value
                End If
                iCont = iCont + 1
                lAdo.MoveNext()
            Loop
            lSql = "SELECT * FROM BANCO_AGRUPAMENTO"
            lSql = lSql & " WHERE "
            lSql = lSql & " bcaCodAgrup =" & pCodGrupoBanco
            ' The first recordset is closed and released before lAdo is reused, so CR_0Exit closes
            ' only the second one. If the second Execute fails, lAdo is Nothing and no Close is
            ' attempted.
            lAdo.Close()
            lAdo = Nothing
            lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)
            If Not lAdo.EOF Then
                pNomeGrupoBanco = lAdo("bcaDenominacao").Value
            End If
            If iCont > 1 Then 'tem mais de um grupo
                CR_f76GetCodGrupoBanco = 2
            Else
                CR_f76GetCodGrupoBanco = 1
            End If
        End If
CR_0Exit:
        If Not lAdo Is Nothing Then
            lAdo.Close()
        End If
        lAdo = Nothing
        Exit Function

CR_0Err:
        CR_f76GetCodGrupoBanco = 0
        Resume CR_0Exit

    End Function
    ''' <summary>
    ''' Returns CodGrupo from the RGL_HORARIO row for the company and schedule code, or "" when no
    ''' row matches or the column is null. Errors are displayed and return "".
    ''' </summary>
    Public Function CR_f76GetCodGrupoHorario(ByVal pEmp As String, ByVal pCodHor As String) As String

        On Error GoTo CR_0Err

        Dim lSql As String
        Dim lAdo As ADODB.Recordset
        Dim CR_0 As Short

        lSql = "SELECT * FROM RGL_HORARIO WHERE CodEmpresa='" & Replace(pEmp, "'", "''") & "'"
        CR_f76GetCodGrupoHorario = ""
        lSql = lSql & " AND CodHorario='" & Replace(pCodHor, "'", "''") & "'"

        lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)
        If Not lAdo.EOF Then
            CR_f76GetCodGrupoHorario = "" & lAdo("CodGrupo").Value
        End If
CR_0Exit:
        If Not lAdo Is Nothing Then
            lAdo.Close()
        End If
        lAdo = Nothing
        Exit Function
CR_0Err:
        CR_0 = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Grupo Horário", 0)
        CR_f76GetCodGrupoHorario = ""
        Resume CR_0Exit

    End Function
    ''' <summary>
    ''' Returns pffCodHorario for the person from PESSOA_FIS_FUNC, or "" when there is no row or the
    ''' column is null. Errors are displayed and leave the preset "".
    ''' </summary>
    Public Function CR_f76GetCodHorario(ByVal pCodPessoa As Integer) As String

        On Error GoTo CR_0Err

        Dim lSql As String
        Dim lAdo As ADODB.Recordset
        Dim CR_0 As Short

        lSql = "SELECT pffCodHorario FROM PESSOA_FIS_FUNC"
        CR_f76GetCodHorario = ""
        lSql = lSql & " WHERE pffCodPessoa=" & pCodPessoa

        lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)
        If Not lAdo.EOF Then
            CR_f76GetCodHorario = "" & lAdo("pffCodHorario").Value
        End If
CR_0Exit:
        If Not lAdo Is Nothing Then
            lAdo.Close()
        End If
        lAdo = Nothing
        Exit Function
CR_0Err:
        CR_0 = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Cód. Horário", 0)
        Resume CR_0Exit

    End Function
    ''' <summary>
    ''' Returns pffESTpRegimeJor for the person as a Short. It returns 0 when there is no row, and 0
    ''' after a displayed error.
    ''' </summary>
    Public Function CR_f77GetTpRegJor(ByVal pCodPessoa As Integer) As Short

        On Error GoTo CR_0Err

        Dim lSql As String
        Dim lAdo As ADODB.Recordset
        Dim CR_0 As Short

        lSql = "SELECT pffESTpRegimeJor FROM PESSOA_FIS_FUNC"
        CR_f77GetTpRegJor = 0
        lSql = lSql & " WHERE pffCodPessoa=" & pCodPessoa

        lAdo = CR77LibLogin.HSIS.BDConexao.Execute(lSql)
        If Not lAdo.EOF Then
            ' "0" & value builds a string that is then converted to Short: 3 becomes "03" and then
            ' 3, and a null column becomes "0" and then 0. A value that cannot be converted sends
            ' control to CR_0Err with the result still 0.
            CR_f77GetTpRegJor = 0 & lAdo("PFFESTpRegimeJor").Value
        End If
CR_0Exit:
        If Not lAdo Is Nothing Then
            lAdo.Close()
        End If
        lAdo = Nothing
        Exit Function
CR_0Err:
        CR_0 = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Tipo de Jornada", 0)
        Resume CR_0Exit

    End Function

End Class
