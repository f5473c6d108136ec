' Reads company, payroll and person records through the shared connection
' CR77LibLogin.HSIS.BDConexao and turns them into sums, yes/no checks, adjusted due dates,
' registration strings and person codes. Each function builds its SQL text, usually escaping
' single quotes in string arguments, runs it, walks the ADODB recordset and writes the result to
' its return value or to ByRef arguments. Most follow one shape: On Error GoTo Trata_Erro sends
' failures to CR77Lib.oErr.CR_TrataErros, sets a failure result and resumes at Trata_Fim, which
' closes any recordset still held. The CPF lookups first run a COUNT over the same FROM/WHERE text
' and only then decide what to fetch or return.
Option Strict Off
Option Explicit On

Partial Friend Class o77CRLib

    ''' <summary>
    ''' Sums grpValorRet over GPRS rows of one company whose tomador CGC or CEI matches
    ''' pInscrTomador and whose grpCodGRPS appears in REMAG_TRAB for that company and filial.
    ''' pTpTomador "1" selects the CGC column; any other value selects the CEI column. Only pOpcao =
    ''' 1 accumulates; any other option still walks the rows and returns True with pValorRet = 0. On
    ''' error it returns False, and pValorRet keeps whatever was summed before the failing row.
    ''' </summary>
    Public Function CR_f76SomaVlrGPSTomador(pCodEmpresa As String,
                                            pNroFilial As Short,
                                            pTpTomador As String,
                                            pInscrTomador As String,
                                            pOpcao As Short,
                                            ByRef pValorRet As Double) As Boolean
        Dim mvarSQL As String = ""
        Dim mvarErro As Short
        Dim rs As ADODB.Recordset

        On Error GoTo Trata_Erro

        ' Cleared before the query so a call that matches no rows reports 0.
        pValorRet = 0

        'Abre SQL
        mvarSQL = "SELECT * FROM GPRS WHERE grpCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "' and"
        If pTpTomador = "1" Then
            mvarSQL = mvarSQL & " grpCodCgcTomador = '" & Replace(pInscrTomador, "'", "''") & "'"
        Else
            mvarSQL = mvarSQL & " grpCodCeiTomador = '" & Replace(pInscrTomador, "'", "''") & "'"
        End If

        ' The subquery limits the sum to GRPS codes referenced by work records of this filial;
        ' pNroFilial is numeric and goes in unquoted.
        mvarSQL = mvarSQL & " AND grpCodGRPS IN "
        mvarSQL = mvarSQL & " (SELECT Distinct rmtCodGrps FROM REMAG_TRAB"
        mvarSQL = mvarSQL & " WHERE rmtCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
        mvarSQL = mvarSQL & " AND rmtNroFilial = " & pNroFilial & ")"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(mvarSQL)

        If rs.EOF = False Then
            Do Until rs.EOF
                If pOpcao = 1 Then
                    If Not IsDBNull(rs.Fields("grpValorRet").Value) Then
                        ' Null values are skipped, and the 0 prefix gives CR_fFormataValor text
                        ' that always starts with a digit before CDbl adds it to the running
                        ' total.
                        pValorRet = pValorRet + CDbl(CR77Lib.oLib.CR_fFormataValor(0 & rs.Fields("grpValorRet").Value))
                    End If
                End If
                rs.MoveNext()
            Loop
        End If

        ' Reached only when the loop ends without error; Trata_Fim then closes the recordset.
        CR_f76SomaVlrGPSTomador = True

Trata_Fim:
        If Not (rs Is Nothing) Then
            rs.Close()
        End If

        rs = Nothing

        Exit Function

Trata_Erro:
        mvarErro = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Soma GPS Tomador")

        CR_f76SomaVlrGPSTomador = False

        Resume Trata_Fim
    End Function

    ''' <summary>
    ''' Returns True when user pUsrCod, read from SIS_USUARIO, also appears as smdCodigoUsr on a
    ''' SAU_MEDICO row of company pEmpExMed and CR_ComparaSenhas accepts the two stored passwords.
    ''' Both queries use $[...] markers that CR77Lib.oSQL.CR_Traduz rewrites into CR_SQLGerado; if
    ''' translation fails the message is shown with CR_ExibeErros and the function returns False.
    ''' </summary>
    Public Function CR_f76VerificaSeMedico(pUsrCod As String, pEmpExMed As String) As Boolean

        Dim rs As ADODB.Recordset

        On Error GoTo Trata_Erro

        Dim mvarSQL As String
        Dim mvarErro As Short
        Dim mvarSenhaUsuario As String = ""
        Dim mvarCodUsuario As String = ""
        Dim mvarSenhaUsr As String = ""
        Dim mvarCodUsr As String = ""

        CR_f76VerificaSeMedico = False

        mvarSQL = "SELECT Codigo, Senha FROM SIS_USUARIO WHERE Codigo = $[" & UCase(pUsrCod) & "]"
        With CR77Lib.oSQL
            If .CR_Traduz(mvarSQL, False) = True Then
                rs = CR77LibLogin.HSIS.BDConexao.Execute(.CR_SQLGerado)
            Else
                mvarErro = CR77Lib.oErr.CR_ExibeErros(1019, .CR_MsgErro, 16, "Tradução Sql", 0)
                GoTo Trata_Fim
            End If
        End With
        ' Both assignments sit on the single-line If, so they run only when the user row exists;
        ' otherwise code and password stay empty.
        If Not rs.EOF Then mvarSenhaUsuario = rs.Fields("Senha").Value : mvarCodUsuario = rs.Fields("Codigo").Value
        rs.Close()
        ' Cleared before the second query so that, if its translation fails, Trata_Fim does not
        ' close this already closed recordset.
        rs = Nothing

        mvarSQL = "SELECT smdCodigoUsr, smdSenhaUsr FROM SAU_MEDICO WHERE smdCodEmpresa = $[" & pEmpExMed & "]"
        With CR77Lib.oSQL
            If .CR_Traduz(mvarSQL, False) = True Then
                rs = CR77LibLogin.HSIS.BDConexao.Execute(.CR_SQLGerado)
            Else
                mvarErro = CR77Lib.oErr.CR_ExibeErros(1019, .CR_MsgErro, 16, "Tradução Sql", 0)
                GoTo Trata_Fim
            End If
        End With

        mvarCodUsr = ""
        mvarSenhaUsr = ""
        ' Null code or password columns are compared as empty strings. The loop stops at the first
        ' doctor row whose trimmed code equals the user's trimmed code and whose password matches;
        ' a matching code with a different password moves on to the next row.
        Do While Not rs.EOF
            If Not IsDBNull(rs.Fields("smdCodigoUsr").Value) Then
                mvarCodUsr = rs.Fields("smdCodigoUsr").Value
            Else
                mvarCodUsr = ""
            End If

            If Not IsDBNull(rs.Fields("smdSenhaUsr").Value) Then
                mvarSenhaUsr = rs.Fields("smdSenhaUsr").Value
            Else
                mvarSenhaUsr = ""
            End If

            If mvarCodUsr.Trim = mvarCodUsuario.Trim Then
                If CR77LibLogin.oLogin.CR_ComparaSenhas(mvarSenhaUsr, mvarSenhaUsuario) Then
                    CR_f76VerificaSeMedico = True
                    Exit Do
                End If
            End If

            rs.MoveNext()
        Loop

Trata_Fim:
        If Not (rs Is Nothing) Then
            rs.Close()
        End If

        rs = Nothing

        Exit Function

Trata_Erro:
        mvarErro = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Busca Senha Usuário")

        CR_f76VerificaSeMedico = False

        Resume Trata_Fim

    End Function

    ''' <summary>
    ''' Tells whether the current user may open payroll pCodFolha. When mvarUsrNivel is 0 every
    ''' payroll is allowed without a query; otherwise access exists when SIS_PERFIL_FOLHA has a row
    ''' for the payroll under any profile linked to the upper-cased mvarUsrNome in
    ''' SIS_USUARIO_PERFIL. It uses On Error Resume Next instead of the Trata_Erro pattern, so a
    ''' failing statement is skipped and execution continues with the next one.
    ''' </summary>
    Public Function CR_f76VerifPerfilFolha(pCodFolha As String) As Boolean

        On Error Resume Next
        Dim mvarSQL As String = ""
        Dim rs As ADODB.Recordset

        'SE MANTER1 =0, NÃO HÁ CONTROLE POR PERFIL, E O USUÁRIO TEM
        'ACESSO A TODAS AS FOLHAS DO SISTEMA
        If mvarUsrNivel = 0 Then
            CR_f76VerifPerfilFolha = True
            Exit Function
        End If

        'MONTA UMA SIMILAR DA FUNÇÃO CR_f15VerificaPerfilFolha
        mvarSQL = "SELECT * FROM SIS_PERFIL_FOLHA"
        mvarSQL = mvarSQL & " WHERE CodFolha = '" & Replace(pCodFolha, "'", "''") & "'"
        mvarSQL = mvarSQL & " AND CodPerfil IN"
        mvarSQL = mvarSQL & " (SELECT CodPerfil FROM SIS_USUARIO_PERFIL"
        mvarSQL = mvarSQL & " WHERE CodUsuario = '" & Replace(UCase(mvarUsrNome), "'", "''") & "')"

        rs = CR77LibLogin.HSIS.BDConexao.Execute(mvarSQL)
        If rs.EOF Then
            CR_f76VerifPerfilFolha = False
        Else
            'ARQUIVO PERMITIDO
            CR_f76VerifPerfilFolha = True
        End If

Trata_Fim:
        If Not (rs Is Nothing) Then
            rs.Close()
        End If

        rs = Nothing

        Exit Function

    End Function

    ''' <summary>
    ''' Moves due date pVctoOrig by pDiasFlout days, forward when pSinalFlout is 0 and backward
    ''' otherwise, then, if that day is listed in FIN_CALEND_DETALHE for calendar pCodCalend, pushes
    ''' it past the run of consecutive listed days: backward when pPagtoTitulo is 0, forward
    ''' otherwise. The result goes to pNovoVecto and the function returns True; an invalid pVctoOrig
    ''' returns False with pNovoVecto untouched.
    ''' </summary>
    Public Function CR_f77AjustaVectoTitulo(pCodCalend As String,
                                             pVctoOrig As String,
                                             pDiasFlout As Short,
                                             pSinalFlout As Short,
                                             pPagtoTitulo As Short,
                                             ByRef pNovoVecto As String) _
                                             As Boolean

        Dim rs As ADODB.Recordset
        Dim mvarSQL As String = ""
        Dim mvarErro As Short
        Dim mvarDiaDif As Short
        Dim mvarNovoVecto As String
        Dim mvarDiaRef As String

        On Error GoTo Trata_Erro

        'inicialização
        CR_f77AjustaVectoTitulo = False

        'Valida data original
        If Not VBLibrary.VB6Methods.IsDate6(pVctoOrig) Then Exit Function

        ' Set before any query so an error after this point leaves the original date in
        ' pNovoVecto.
        pNovoVecto = pVctoOrig

        ' A nonzero Short counts as True, so any nonzero day count shifts the date and zero keeps
        ' it.
        If pDiasFlout Then
            If pSinalFlout = 0 Then
                'sinal > é para frente
                mvarNovoVecto = VBLibrary.VB6VariantMethods.DateAdd6("d", pDiasFlout, CDate(pVctoOrig))
            Else
                'sinal < é para trás
                mvarNovoVecto = VBLibrary.VB6VariantMethods.DateAdd6("d", -pDiasFlout, CDate(pVctoOrig))
            End If
        Else
            mvarNovoVecto = pVctoOrig
        End If

        'Verifica Se o Dia é Util
        mvarSQL = "SELECT * FROM FIN_CALEND_DETALHE "
        mvarSQL = mvarSQL & " WHERE CodCalend = '" & Replace(pCodCalend, "'", "''") & "'"
        ' CR_FormatData renders the date for the database type held in mvarTipoBanco.
        mvarSQL = mvarSQL & " AND Dia = " & CR77Lib.oLib.CR_FormatData(mvarNovoVecto, mvarTipoBanco)
        rs = CR77LibLogin.HSIS.BDConexao.Execute(mvarSQL)

        ' No calendar row for the day means the shifted date is accepted as it is.
        If rs.EOF Then
            CR_f77AjustaVectoTitulo = True
            pNovoVecto = mvarNovoVecto
        Else
            mvarDiaDif = 0
            mvarDiaRef = mvarNovoVecto
            rs.Close()
            rs = Nothing

            'Busca Dia Útil
            mvarSQL = "SELECT * FROM FIN_CALEND_DETALHE "
            mvarSQL = mvarSQL & " WHERE CodCalend = '" & Replace(pCodCalend, "'", "''") & "'"


            ' Lists calendar days from the reference day in the direction of travel, descending
            ' when pPagtoTitulo is 0 and ascending otherwise, so consecutive listed days come
            ' first.
            If pPagtoTitulo = 0 Then
                mvarSQL = mvarSQL & " AND Dia <= " & CR77Lib.oLib.CR_FormatData(mvarDiaRef, mvarTipoBanco)
                mvarSQL = mvarSQL & " ORDER BY Dia DESC"
            Else
                mvarSQL = mvarSQL & " AND Dia >= " & CR77Lib.oLib.CR_FormatData(mvarDiaRef, mvarTipoBanco)
                mvarSQL = mvarSQL & " ORDER BY Dia ASC"
            End If


            rs = CR77LibLogin.HSIS.BDConexao.Execute(mvarSQL)

            If Not rs.EOF Then
                'Conta Dias em redundancia
                If VBLibrary.VB6VariantMethods.DateDiff6("d", rs.Fields("Dia").Value, CDate(mvarDiaRef), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) = 0 Then
                    Do Until rs.EOF
                        If VBLibrary.VB6VariantMethods.DateDiff6("d", rs.Fields("Dia").Value, CDate(mvarDiaRef), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) = 0 Then
                            mvarDiaDif = mvarDiaDif + 1

                            If pPagtoTitulo = 0 Then
                                mvarDiaRef = VBLibrary.VB6VariantMethods.DateAdd6("d", -1, CDate(mvarDiaRef))
                            Else
                                mvarDiaRef = VBLibrary.VB6VariantMethods.DateAdd6("d", 1, CDate(mvarDiaRef))
                            End If
                        Else
                            Exit Do
                        End If

                        rs.MoveNext()
                    Loop

                    'Soma Diferença de dias úteis na data original do titulo
                    If mvarDiaDif Then
                        If pPagtoTitulo = 0 Then
                            pNovoVecto = VBLibrary.VB6VariantMethods.DateAdd6("d", -mvarDiaDif, CDate(mvarNovoVecto))
                        Else
                            pNovoVecto = VBLibrary.VB6VariantMethods.DateAdd6("d", mvarDiaDif, CDate(mvarNovoVecto))
                        End If
                    End If
                End If
            End If

            CR_f77AjustaVectoTitulo = True
        End If

Trata_Fim:
        If Not (rs Is Nothing) Then
            rs.Close()
        End If

        rs = Nothing

        Exit Function

Trata_Erro:
        ' Returns False; pNovoVecto keeps whatever it held when the error happened.
        mvarErro = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Próximo Dia Útil")

        CR_f77AjustaVectoTitulo = False
        Resume Trata_Fim

    End Function

    ''' <summary>
    ''' Returns pjuCGCCompleto of the PESSOA_JURIDICA row for CodPessoa, or an empty string when no
    ''' row exists or the query fails.
    ''' </summary>
    Public Function CR_f77BuscaCNPJ(ByVal CodPessoa As Integer) As String

        Dim mvarSQL As String = ""
        Dim mvarRetorno As String
        Dim mvarErro As Short
        Dim rs As ADODB.Recordset

        On Error GoTo Trata_Erro

        mvarSQL = "SELECT * FROM PESSOA_JURIDICA WHERE pjuCodPessoa = " & CodPessoa
        rs = CR77LibLogin.HSIS.BDConexao.Execute(mvarSQL)
        If Not rs.EOF Then
            mvarRetorno = "" & rs.Fields("pjuCGCCompleto").Value
        Else
            mvarRetorno = ""
        End If

        mvarSQL = ""
        CR_f77BuscaCNPJ = mvarRetorno
Trata_Fim:
        If Not (rs Is Nothing) Then
            rs.Close()
        End If

        rs = Nothing

        Exit Function

Trata_Erro:
        mvarErro = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Busca CNPJ")
        CR_f77BuscaCNPJ = ""
        Resume Trata_Fim
    End Function

    ''' <summary>
    ''' Same lookup as CR_f77BuscaCNPJ, but the number returned depends on pjuTipoPJuridica: type 1
    ''' gives pjuCGCCompleto, any other type gives pjuCEINumero.
    ''' </summary>
    Public Function CR_f77BuscaCNPJCEI(ByVal CodPessoa As Integer) As String

        Dim mvarSQL As String = ""
        Dim mvarRetorno As String
        Dim mvarErro As Short
        Dim rs As ADODB.Recordset

        On Error GoTo Trata_Erro

        mvarSQL = "SELECT * FROM PESSOA_JURIDICA WHERE pjuCodPessoa = " & CodPessoa
        rs = CR77LibLogin.HSIS.BDConexao.Execute(mvarSQL)
        If Not rs.EOF Then
            If rs.Fields("pjuTipoPJuridica").Value = 1 Then
                mvarRetorno = "" & rs.Fields("pjuCGCCompleto").Value
            Else
                mvarRetorno = "" & rs.Fields("pjuCEINumero").Value
            End If
        Else
            mvarRetorno = ""
        End If

        mvarSQL = ""
        CR_f77BuscaCNPJCEI = mvarRetorno
Trata_Fim:
        If Not (rs Is Nothing) Then
            rs.Close()
        End If

        rs = Nothing

        Exit Function

Trata_Erro:
        mvarErro = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Busca CNPJ/CEI")
        CR_f77BuscaCNPJCEI = ""
        Resume Trata_Fim
    End Function

    ''' <summary>
    ''' Returns the pfiCodPessoa joined to MATRICULA_EXTERNA for a CPF: 0 when nothing matches, -1
    ''' when the join yields more than one row, the code itself for exactly one row. A pNroMatr
    ''' above zero also requires that external registration number. The count is of joined rows, so
    ''' one person with two external registrations for the CPF counts 2 and gets -1.
    ''' </summary>
    Public Function CR_f77BuscaCodPessoaPeloCPF(ByVal pCPFNumeroDigito As String,
                                                Optional ByVal pNroMatr As Integer = 0) As Integer

        On Error GoTo Trata_Erro

        Dim rs As ADODB.Recordset
        Dim mvarErro As Short
        Dim mvarSQLJoins As String = " FROM PESSOA_FISICA, MATRICULA_EXTERNA "
        Dim mvarSQLWhere As String = ""
        Dim mvarQtdPessoa As Double

        mvarSQLJoins = mvarSQLJoins & " WHERE mteCodPessoa = pfiCodPessoa "
        mvarSQLJoins = mvarSQLJoins & " AND pfiCPFNumeroDigito = " & "'" & Replace(pCPFNumeroDigito, "'", "''") & "'"
        If pNroMatr > 0 Then
            mvarSQLJoins = mvarSQLJoins & " AND mteNroMatrExterno = " & pNroMatr
        End If

        mvarSQLWhere = "SELECT COUNT(1) AS TotReg" & mvarSQLJoins
        rs = CR77LibLogin.HSIS.BDConexao.Execute(mvarSQLWhere)
        ' The 0 prefix guarantees numeric text: a count of 3 becomes "03", which Val reads as 3.
        mvarQtdPessoa = Val(0 & rs.Fields("TotReg").Value)
        rs.Close()
        rs = Nothing

        If mvarQtdPessoa = 0 Then
            CR_f77BuscaCodPessoaPeloCPF = 0
        ElseIf mvarQtdPessoa > 1 Then
            CR_f77BuscaCodPessoaPeloCPF = -1
        Else
            mvarSQLWhere = "SELECT pfiCodPessoa" & mvarSQLJoins
            rs = CR77LibLogin.HSIS.BDConexao.Execute(mvarSQLWhere)
            If Not rs.EOF Then
                CR_f77BuscaCodPessoaPeloCPF = rs.Fields("pfiCodPessoa").Value
            End If
        End If

Trata_Fim:
        If Not (rs Is Nothing) Then
            rs.Close()
        End If

        rs = Nothing

        Exit Function

Trata_Erro:
        mvarErro = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "CR_f77BuscaCodPessoaPeloCPF")

        ' The error result is the same 0 as the not-found result.
        CR_f77BuscaCodPessoaPeloCPF = 0
        Resume Trata_Fim

    End Function

    ''' <summary>
    ''' Finds the person code for a CPF among people with both an external registration and a
    ''' PESSOA_FUNC row. Rows whose mteUltSituacao is not '3' are preferred; only when none exist
    ''' does it fall back to rows with situation '3'. In either set the row with the earliest
    ''' pfuDtInicioContrato wins, and 0 comes back when no row exists or an error occurs.
    ''' </summary>
    Public Function CR_f77BuscaCodPessoaPeloCPF_PrefereAtivo(ByVal pCPFNumeroDigito As String) As Integer

        On Error GoTo Trata_Erro

        Dim rs As ADODB.Recordset
        Dim mvarErro As Short
        Dim mvarSQLJoins As String = " FROM PESSOA_FISICA, MATRICULA_EXTERNA, PESSOA_FUNC "
        Dim mvarSQLWhere As String = ""
        Dim mvarQtdPessoa As Double

        mvarSQLJoins = mvarSQLJoins & " WHERE mteCodPessoa = pfiCodPessoa AND pfuCodPessoa = mteCodPessoa "
        mvarSQLJoins = mvarSQLJoins & " AND pfiCPFNumeroDigito = " & "'" & Replace(pCPFNumeroDigito, "'", "''") & "'"
        mvarSQLJoins = mvarSQLJoins & " AND mteUltSituacao <> '3'"

        mvarSQLWhere = "SELECT COUNT(1) AS TotReg" & mvarSQLJoins
        rs = CR77LibLogin.HSIS.BDConexao.Execute(mvarSQLWhere)
        mvarQtdPessoa = Val(0 & rs.Fields("TotReg").Value)
        rs.Close()
        rs = Nothing

        If mvarQtdPessoa = 0 Then
            ' Replace swaps the filter by exact text, so this string must stay identical to the
            ' one appended above or the fallback keeps the original filter.
            mvarSQLJoins = Replace(mvarSQLJoins, " AND mteUltSituacao <> '3'", " AND mteUltSituacao = '3'")
            ' Ascending order puts the earliest contract start first; only the first row is read.
            mvarSQLJoins = mvarSQLJoins & " Order by pfuDtInicioContrato"
            mvarSQLWhere = "SELECT pfiCodPessoa" & mvarSQLJoins
        Else
            mvarSQLJoins = mvarSQLJoins & " Order by pfuDtInicioContrato"
            mvarSQLWhere = "SELECT pfiCodPessoa" & mvarSQLJoins
        End If

        rs = CR77LibLogin.HSIS.BDConexao.Execute(mvarSQLWhere)
        If rs.EOF Then
            CR_f77BuscaCodPessoaPeloCPF_PrefereAtivo = 0
        Else
            CR_f77BuscaCodPessoaPeloCPF_PrefereAtivo = rs.Fields("pfiCodPessoa").Value
        End If

Trata_Fim:
        If Not (rs Is Nothing) Then
            rs.Close()
        End If

        rs = Nothing

        Exit Function

Trata_Erro:
        mvarErro = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "CR_f77BuscaCodPessoaPeloCPF_LIST")

        CR_f77BuscaCodPessoaPeloCPF_PrefereAtivo = 0
        Resume Trata_Fim

    End Function

    ''' <summary>
    ''' Status lookup of a CPF within the session company CR77LibLogin.HSIS.CodEmpresa: 0 when no
    ''' joined row exists or on error, 1 when exactly one exists, 2 when several do. pCodPessoa
    ''' receives the first code and pListaCodPessoa the codes as text; both start cleared.
    ''' </summary>
    Public Function CR_f77BuscaCodPessoaAtivaPeloCPF(ByVal pCPFNumeroDigito As String, ByRef pCodPessoa As Integer, ByRef pListaCodPessoa As String) As Short

        On Error GoTo Trata_Erro

        Dim rs As ADODB.Recordset
        Dim mvarErro As Short
        Dim mvarSQLJoins As String = " FROM PESSOA_FISICA,  MATRICULA_EXTERNA "
        Dim mvarSQLWhere As String = ""
        Dim mvarQtdPessoa As Double

        pCodPessoa = 0
        pListaCodPessoa = ""

        mvarSQLJoins = mvarSQLJoins & "  WHERE pfiCPFNumeroDigito = " & "'" & Replace(pCPFNumeroDigito, "'", "''") & "'"
        mvarSQLJoins = mvarSQLJoins & " AND mteCodPessoa=pfiCodPessoa"
        mvarSQLJoins = mvarSQLJoins & " and mteCodEmpresa = '" & Replace(CR77LibLogin.HSIS.CodEmpresa, "'", "''") & "'"

        mvarSQLWhere = "SELECT COUNT(1) AS TotReg" & mvarSQLJoins
        rs = CR77LibLogin.HSIS.BDConexao.Execute(mvarSQLWhere)
        mvarQtdPessoa = Val(0 & rs.Fields("TotReg").Value)
        rs.Close()
        rs = Nothing

        If mvarQtdPessoa = 0 Then
            CR_f77BuscaCodPessoaAtivaPeloCPF = 0
            pCodPessoa = 0
        ElseIf mvarQtdPessoa > 1 Then
            CR_f77BuscaCodPessoaAtivaPeloCPF = 2

            ' Ascending order makes pCodPessoa the lowest code and builds the list in that order,
            ' e.g. rows 15 and 42 give pCodPessoa 15 and "15,42".
            mvarSQLWhere = "SELECT pfiCodPessoa" & mvarSQLJoins
            mvarSQLWhere = mvarSQLWhere & " ORDER BY pfiCodPessoa ASC"
            rs = CR77LibLogin.HSIS.BDConexao.Execute(mvarSQLWhere)
            If Not rs.EOF Then
                pCodPessoa = rs.Fields("pfiCodPessoa").Value
                pListaCodPessoa = rs.Fields("pfiCodPessoa").Value

                rs.MoveNext()

                Do While Not rs.EOF
                    pListaCodPessoa = pListaCodPessoa & ","
                    pListaCodPessoa = pListaCodPessoa & rs.Fields("pfiCodPessoa").Value
                    rs.MoveNext()
                Loop
            End If

        Else
            ' If the counted row is gone by the time this runs, the return stays at its default 0
            ' and both outputs stay cleared.
            mvarSQLWhere = "SELECT pfiCodPessoa" & mvarSQLJoins
            rs = CR77LibLogin.HSIS.BDConexao.Execute(mvarSQLWhere)
            If Not rs.EOF Then
                CR_f77BuscaCodPessoaAtivaPeloCPF = 1
                pCodPessoa = rs.Fields("pfiCodPessoa").Value
                pListaCodPessoa = rs.Fields("pfiCodPessoa").Value
            End If
        End If

Trata_Fim:
        If Not (rs Is Nothing) Then
            rs.Close()
        End If

        rs = Nothing

        Exit Function

Trata_Erro:
        mvarErro = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "CR_f77BuscaCodPessoaAtivaPeloCPF")

        ' pListaCodPessoa is not reset here, so it may hold a partial list built before the error.
        CR_f77BuscaCodPessoaAtivaPeloCPF = 0
        pCodPessoa = 0
        Resume Trata_Fim
    End Function

End Class
