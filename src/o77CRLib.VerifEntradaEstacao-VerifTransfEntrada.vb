' Runs database checks for login, medical exams, preliminary admissions, training groups,
' holidays, time restrictions, duplicate identifiers and the latest entry movement. Each function
' builds SQL text, runs it on HSIS.BDConexao and decides mostly by whether the recordset has rows,
' closing it at libera_ptr on both the normal and the error path. Queries holding $[...] or %
' markers first go through oSQL.CR_Traduz and run the text in CR_SQLGerado; the others are
' concatenated with single quotes doubled. Messages go through oErr, and date literals come from
' oLib.CR_FormatData with mvarTipoBanco. CR_f77SetaAdmRegPrelim sets Admitido on the same
' ESO_REG_PRELIMINAR rows that CR_f77VerifAdmPendentes looks for.
Option Strict Off
Option Explicit On

Partial Friend Class o77CRLib

    ''' <summary>
    ''' Decides whether the user may enter from this station under a licence count read from module
    ''' option (9, 5). Returns False only when the user is new to this station and already holds as
    ''' many distinct stations as there are licences, or when an error occurs.
    ''' </summary>
    Public Function CR_f77VerifEntradaEstacao(ByVal pUserID As String, ByVal pNomeEstacao As String) As Boolean
        On Error GoTo error_

        Dim mQuery As String
        Dim nResult As Integer
        Dim oRs As ADODB.Recordset

        Dim aAcesso As String = ""
        Dim lAcesso As Boolean = False
        Dim nLicencas As Short = 0

        ' Defaults to allowed, so a missing or zero licence count and the early exits all return
        ' True.
        CR_f77VerifEntradaEstacao = True

        ' The licence count is taken from the text placed in aAcesso. A blank or non-numeric value
        ' leaves nLicencas at 0, and a value too large for Short raises an error that is handled
        ' at error_.
        lAcesso = oFAD.CR_fGetOpcaoModulo(9, 5, aAcesso)
        If Trim(aAcesso) <> "" Then
            If VBLibrary.VB6Methods.IsNumeric6(Trim(aAcesso)) Then nLicencas = Val(aAcesso)
        End If

        ' With no licence count set, no station limit applies and no query runs.
        If nLicencas = 0 Then Exit Function

        'Verifica privilégio do usuário
        mQuery = "SELECT * FROM SIS_USUARIO_ESTACAO "
        ' The user code is upper-cased before matching, and the $[...] markers are left for
        ' oSQL.CR_Traduz to turn into the final SQL.
        mQuery = mQuery & " WHERE Codigo=$[" & UCase(pUserID) & "]"
        mQuery = mQuery & " AND Estacao=$[" & pNomeEstacao & "]"

        If oSQL.CR_Traduz(mQuery, False) Then
            oRs = HSIS.BDConexao.Execute(oSQL.CR_SQLGerado, , 0)
        Else
            nResult = oErr.CR_ExibeErros(1019, oSQL.CR_MsgErro & vbCrLf & oSQL.CR_SQLGerado, 16, "VerificaEntradaEstação", 0)
            GoTo libera_ptr
        End If

        ' A row for this exact user and station means the station is already counted, so entry is
        ' allowed without checking the limit.
        If Not oRs.EOF Then GoTo libera_ptr


        'Caso não exista privilégio específico, verifica se o privilégio genérico é válido
        mQuery = "SELECT DISTINCT Estacao FROM SIS_USUARIO_ESTACAO "
        mQuery = mQuery & " WHERE Codigo=$[" & UCase(pUserID) & "]"

        If oSQL.CR_Traduz(mQuery, False) Then
            oRs = HSIS.BDConexao.Execute(oSQL.CR_SQLGerado, , 0)
        Else
            nResult = oErr.CR_ExibeErros(1019, oSQL.CR_MsgErro & vbCrLf & oSQL.CR_SQLGerado, 16, "VerificaEntradaEstação", 0)
            GoTo libera_ptr
        End If

        ' Counts the distinct stations already recorded for this user, one per row of the DISTINCT
        ' query.
        Dim nLicEmUso As Short = 0
        While Not oRs.EOF
            nLicEmUso = nLicEmUso + 1
            oRs.MoveNext()
        End While

        ' With nLicencas = 3, a user on 2 recorded stations gets 2 < 3 and is allowed. With 3
        ' stations the user gets message 848 and False.
        If nLicEmUso < nLicencas Then
            GoTo libera_ptr
        Else
            nResult = oErr.CR_Msg(848, 16, "Inicialização")
            CR_f77VerifEntradaEstacao = False
        End If

' Every path ends here. The Nothing check is needed because a failed CR_Traduz on the first query
' jumps here before any recordset exists.
libera_ptr:
        If Not oRs Is Nothing Then
            oRs.Close()
        End If

        oRs = Nothing
        Exit Function

error_:
        ' Any runtime error is shown with the routine name, makes the result False and still goes
        ' through cleanup.
        nResult = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "VerificaEntradaEstação", 0)
        CR_f77VerifEntradaEstacao = False

        Resume libera_ptr

    End Function

    ''' <summary>
    ''' True when the exam of company pEmpExMed and code pCodExMed is linked to a GHE that
    ''' GSE_CARGO_VINC ties to cargo pCodcargo of company pEmpCargo. Errors give False with no
    ''' message.
    ''' </summary>
    Public Function CR_f77VerifExameGHECargos(ByVal pEmpExMed As String, ByVal pCodExMed As String, ByVal pEmpCargo As String, ByVal pCodcargo As String) As Boolean
        On Error GoTo error_

        Dim oRs As ADODB.Recordset

        Dim lAcesso As Boolean = False
        Dim mQuery As String = "SELECT GSE_CARGO_VINC.CodCargo FROM  SAU_EXM_GHE_CARGOS, GSE_CARGO_VINC "

        CR_f77VerifExameGHECargos = False

        ' Each single quote is doubled so the value stays inside its SQL string literal.
        mQuery = mQuery & " WHERE SAU_EXM_GHE_CARGOS.sgcCodEmpresa = '" & Replace(pEmpExMed, "'", "''") & "'"
        mQuery = mQuery & " AND SAU_EXM_GHE_CARGOS.sgcCodExameMedico = '" & Replace(pCodExMed, "'", "''") & "'"
        mQuery = mQuery & " AND SAU_EXM_GHE_CARGOS.sgcCodEmpresaCargo = '" & Replace(pEmpCargo, "'", "''") & "'"
        ' The exam row's cargo company and GHE must equal the link row's CodEmpresa and CodGSE, so
        ' only cargos tied to that same GHE match.
        mQuery = mQuery & " AND SAU_EXM_GHE_CARGOS.sgcCodEmpresaCargo = GSE_CARGO_VINC.CodEmpresa"
        mQuery = mQuery & " AND SAU_EXM_GHE_CARGOS.sgcCodGHE = GSE_CARGO_VINC.CodGSE"
        mQuery = mQuery & " AND GSE_CARGO_VINC.CodCargo = '" & Replace(pCodcargo, "'", "''") & "'"

        oRs = HSIS.BDConexao.Execute(mQuery, , 0)

        If Not oRs.EOF Then
            CR_f77VerifExameGHECargos = True
        End If

libera_ptr:
        If Not oRs Is Nothing Then
            oRs.Close()
        End If

        oRs = Nothing
        Exit Function

error_:
        CR_f77VerifExameGHECargos = False

        Resume libera_ptr

    End Function
    ''' <summary>
    ''' Same check as CR_f77VerifExameGHECargos, but it links through GHE_LOTACAO_CARGO, matching
    ''' its CodEmpCargo and CodGHE.
    ''' </summary>
    Public Function CR_f77VerifExameGHECargosLot(ByVal pEmpExMed As String, ByVal pCodExMed As String, ByVal pEmpCargo As String, ByVal pCodcargo As String) As Boolean
        On Error GoTo error_

        Dim oRs As ADODB.Recordset
        Dim lAcesso As Boolean = False
        Dim mQuery As String = "SELECT GHE_LOTACAO_CARGO.CodCargo FROM  SAU_EXM_GHE_CARGOS, GHE_LOTACAO_CARGO "

        CR_f77VerifExameGHECargosLot = False

        mQuery = mQuery & " WHERE SAU_EXM_GHE_CARGOS.sgcCodEmpresa = '" & Replace(pEmpExMed, "'", "''") & "'"
        mQuery = mQuery & " AND SAU_EXM_GHE_CARGOS.sgcCodExameMedico = '" & Replace(pCodExMed, "'", "''") & "'"
        mQuery = mQuery & " AND SAU_EXM_GHE_CARGOS.sgcCodEmpresaCargo = '" & Replace(pEmpCargo, "'", "''") & "'"
        mQuery = mQuery & " AND SAU_EXM_GHE_CARGOS.sgcCodEmpresaCargo = GHE_LOTACAO_CARGO.CodEmpCargo"
        mQuery = mQuery & " AND SAU_EXM_GHE_CARGOS.sgcCodGHE = GHE_LOTACAO_CARGO.CodGHE"
        mQuery = mQuery & " AND GHE_LOTACAO_CARGO.CodCargo = '" & Replace(pCodcargo, "'", "''") & "'"

        oRs = HSIS.BDConexao.Execute(mQuery, , 0)

        If Not oRs.EOF Then
            CR_f77VerifExameGHECargosLot = True
        End If

libera_ptr:
        If Not oRs Is Nothing Then
            oRs.Close()
        End If

        oRs = Nothing
        Exit Function

error_:
        CR_f77VerifExameGHECargosLot = False

        Resume libera_ptr

    End Function

    ''' <summary>
    ''' True when company pEmp has any preliminary registration already generated (Gerado = 1) but
    ''' not yet admitted (Admitido = 0). Errors give False silently.
    ''' </summary>
    Public Function CR_f77VerifAdmPendentes(ByVal pEmp As String) As Boolean
        On Error GoTo error_

        Dim oRs As ADODB.Recordset
        Dim lAcesso As Boolean = False
        Dim mQuery As String = "SELECT * FROM  ESO_REG_PRELIMINAR"

        CR_f77VerifAdmPendentes = False

        mQuery = mQuery & " WHERE CodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        mQuery = mQuery & " AND Gerado = 1"
        mQuery = mQuery & " AND Admitido = 0"

        oRs = HSIS.BDConexao.Execute(mQuery, , 0)

        If Not oRs.EOF Then
            CR_f77VerifAdmPendentes = True
        End If

libera_ptr:
        If Not oRs Is Nothing Then
            oRs.Close()
        End If

        oRs = Nothing
        Exit Function

error_:
        CR_f77VerifAdmPendentes = False

        Resume libera_ptr

    End Function

    ''' <summary>
    ''' Sets Admitido = 1 on the preliminary registrations of the given company, CPF and admission
    ''' date, which removes them from what CR_f77VerifAdmPendentes finds.
    ''' </summary>
    Public Function CR_f77SetaAdmRegPrelim(ByVal pEmp As String, ByVal pNroCPF As String, ByVal pDtAdmissao As String) As Boolean
        On Error GoTo error_

        Dim oRs As ADODB.Recordset
        Dim lAcesso As Boolean = False
        Dim mQuery As String
        mQuery = "UPDATE ESO_REG_PRELIMINAR SET "
        CR_f77SetaAdmRegPrelim = False
        mQuery = mQuery & "Admitido = 1"
        mQuery = mQuery & " WHERE CodEmpresa='" & Replace(pEmp, "'", "''") & "'"
        mQuery = mQuery & " AND NroCPF = '" & Replace(pNroCPF, "'", "''") & "'"
        ' The date literal is built by oLib.CR_FormatData for the database type in mvarTipoBanco,
        ' so the comparison uses that database's date syntax.
        mQuery = mQuery & " AND DtAdmissao=" & oLib.CR_FormatData(pDtAdmissao, mvarTipoBanco)
        HSIS.BDConexao.Execute(mQuery)
        ' True means only that the UPDATE ran without error; it is also True when no row matched.
        CR_f77SetaAdmRegPrelim = True

libera_ptr:
        If Not oRs Is Nothing Then
            oRs.Close()
        End If

        oRs = Nothing
        Exit Function

error_:
        CR_f77SetaAdmRegPrelim = False

        Resume libera_ptr

    End Function

    ''' <summary>
    ''' True when course pCodCurso of company pEmp is linked to course group pCodGrupoCurso in
    ''' TRN_CURSO_GRUPO_VINC.
    ''' </summary>
    Public Function CR_f77VerifGrupoCursos(ByVal pEmp As String, ByVal pCodCurso As String, ByVal pCodGrupoCurso As String) As Boolean

        Dim mQuery As String = ""
        On Error GoTo error_

        Dim nResult As Integer
        Dim lAcesso As Boolean = False
        Dim oRs As ADODB.Recordset

        mQuery = "SELECT * FROM TRN_CURSO_GRUPO_VINC "
        mQuery = mQuery & " WHERE CodEmpresa = '" & Replace(pEmp, "'", "''") & "'"
        mQuery = mQuery & " AND CodCurso = '" & Replace(pCodCurso, "'", "''") & "'"
        mQuery = mQuery & " AND CodCursoGrupo='" & Replace(pCodGrupoCurso, "'", "''") & "'"
        oRs = HSIS.BDConexao.Execute(mQuery, , 0)
        If Not oRs.EOF Then
            lAcesso = True
        End If

libera_ptr:
        ' The result is copied from lAcesso here, so the normal path and the error path both set
        ' it before returning.
        CR_f77VerifGrupoCursos = lAcesso
        If Not oRs Is Nothing Then
            oRs.Close()
        End If

        oRs = Nothing
        Exit Function

error_:
        ' An error leaves the answer False, and no message is shown.
        lAcesso = False

        Resume libera_ptr
        Resume

    End Function

    ''' <summary>
    ''' True when the calendar of the person's work schedule has an entry on pData for company pEmp.
    ''' An invalid date or an error gives False.
    ''' </summary>
    Public Function CR_f77VerificaFeriado(ByVal pEmp As String, ByVal pData As String, ByVal pCodPessoa As Integer) As Boolean

        Dim mQuery As String = ""
        On Error GoTo error_

        Dim nResult As Integer
        Dim oRs As ADODB.Recordset

        Dim lObrigaCracha As Boolean = False

        CR_f77VerificaFeriado = False
        nResult = 0
        '
        Dim bAchouRestr As Boolean = False

        '
        ' *** Valida data
        '
        If Not VBLibrary.VB6Methods.IsDate6(pData) Then
            ' A text that is not a valid date returns False before any query is built.
            Exit Function
        End If

        '-->1 - Verifica Feriado

        mQuery = "SELECT C.TipoOcorrencia, C.Dia "

        ' The person's schedule (pffCodHorario) leads to its group in RGL_HORARIO, and that
        ' group's entries in RGL_HORARIO_CALENDARIO are the ones checked. Company must match on
        ' both the calendar and the schedule.
        mQuery = mQuery & " FROM PESSOA_FIS_FUNC,RGL_HORARIO_CALENDARIO C,RGL_HORARIO H"

        mQuery = mQuery & " WHERE pffCodPessoa=" & pCodPessoa
        mQuery = mQuery & " AND pffCodHorario=H.CodHorario"
        mQuery = mQuery & " AND H.CodGrupo=C.CodGrupo"
        mQuery = mQuery & " AND C.CodEmpresa='" & Replace(pEmp, "'", "''") & "'"
        mQuery = mQuery & " AND C.CodEmpresa=H.CodEmpresa"

        '
        ' *** Valida data inteira pois tem feriado que é determinado por mês
        '
        mQuery = mQuery & " AND C.Dia = " & oLib.CR_FormatData(pData, mvarTipoBanco)
        ' Calendar rows with TipoOcorrencia 4 never make the day count.
        mQuery = mQuery & " AND C.TipoOcorrencia <> 4"

        oRs = HSIS.BDConexao.Execute(mQuery, , 0)
        ' Any matching row is enough; which occurrence type matched is not returned.
        If Not oRs.EOF Then
            CR_f77VerificaFeriado = True
        Else
            CR_f77VerificaFeriado = False
        End If

libera_ptr:
        If Not oRs Is Nothing Then
            oRs.Close()
        End If

        oRs = Nothing
        Exit Function

error_:
        ' Errors are passed to CR_TrataErros, and its return value is not acted on here.
        nResult = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica Feriado")
        CR_f77VerificaFeriado = False

        Resume libera_ptr

    End Function
    ''' <summary>
    ''' True when the current time falls inside a restriction window of today's weekday for any
    ''' non-supervisor profile of the user. If the next window starts within five minutes, a warning
    ''' is shown unless pProcGeracaoAtivo is nonzero.
    ''' </summary>
    Public Function CR_f77VerificaRestrHorario(ByVal pUserID As String, ByVal pProcGeracaoAtivo As Short) As Boolean

        On Error GoTo error_

        Dim nResult As Integer
        Dim oRs As ADODB.Recordset
        Dim mQuery As String

        '
        ' *** Determina dia da semana atual
        '
        Dim nDiaSemana As Short
        ' Counting from vbSunday gives 1 for Sunday up to 7 for Saturday, and this number is
        ' compared with PR.DiaSemana.
        nDiaSemana = VBLibrary.VB6Support.Weekday6(Today, vbSunday)
        '
        ' *** Determina hora atual
        '
        Dim mHoraAtual As String
        mHoraAtual = TimeOfDay
        ' Keeps the first two characters and characters 4 and 5 of the time text, so "14:07:33"
        ' becomes "1407", the HHMM form compared with the window bounds.
        mHoraAtual = Left(mHoraAtual, 2) & Mid(mHoraAtual, 4, 2)

        Dim nDesc As Short

        ' Stays False unless a window containing the current time is found.
        CR_f77VerificaRestrHorario = False
        '
        '**** Valida Restrição de Horário
        '
        mQuery = "SELECT PR.* FROM SIS_PERFIL_RESTRICAO PR, SIS_USUARIO_PERFIL UP, SIS_PERFIL P"

        mQuery = mQuery & " WHERE UP.CodUsuario = $[" & UCase(pUserID) & "]"
        mQuery = mQuery & " AND UP.CodPerfil = PR.CodPerfil"

        mQuery = mQuery & " AND UP.CodPerfil = P.Codigo"

        '
        ' *** Perfis supervisores estão liberados sempre
        '
        mQuery = mQuery & " AND P.Supervisor <> %0"
        ' Only rows of profiles whose Supervisor value is not 0 are returned, and only for today's
        ' weekday.
        mQuery = mQuery & " AND PR.DiaSemana = %" & nDiaSemana

        ' Windows are scanned from the earliest start, and the scan stops at the first one that
        ' contains the current time.
        mQuery = mQuery & " ORDER BY PR.InicioRestricao ASC"

        If oSQL.CR_Traduz(mQuery, False) Then
            oRs = HSIS.BDConexao.Execute(oSQL.CR_SQLGerado, , 0)
        Else
            nResult = oErr.CR_ExibeErros(1019, oSQL.CR_MsgErro & vbCrLf & oSQL.CR_SQLGerado, 16, "Login: VerificaRestriçãoHorário", 0)
            GoTo libera_ptr
        End If

        ' No restriction rows for today leaves the result False.
        If oRs.EOF Then
            '
            ' *** Próxima validação
            '
            GoTo libera_ptr

        Else

            While Not oRs.EOF
                ' Both bounds are inclusive: with a window of 1200 to 1300, both 1200 and 1300
                ' give True.
                If (mHoraAtual >= oRs!InicioRestricao) And (mHoraAtual <= oRs!FimRestricao) Then
                    CR_f77VerificaRestrHorario = True
                    Exit While

                ElseIf mHoraAtual < oRs!InicioRestricao Then
                    '
                    ' *** Calcula com quanto tempo deverá ser avisado
                    '
                    Dim nHoraIni As Short
                    Dim nMinIni As Short
                    Dim nWarnings As Short
                    ' nWarnings counts how many one-minute steps the time takes to reach the
                    ' window start.
                    nWarnings = 0
                    Dim mHoraSalva As String
                    mHoraSalva = mHoraAtual

                    While (mHoraAtual < oRs!InicioRestricao)
                        '
                        ' *** Calcula número de minutos restantes para expirar o ticket
                        '
                        nHoraIni = Val(Mid(mHoraAtual, 1, 2))
                        nMinIni = Val(Mid(mHoraAtual, 3, 2))
                        '
                        ' *** Incrementa minuto
                        '
                        nMinIni = nMinIni + 1
                        ' Rolls minutes into the hour, for example 1459 plus one minute gives hour
                        ' 15 and minute 0, which is "1500".
                        If nMinIni = 60 Then
                            nHoraIni = nHoraIni + 1
                            nMinIni = 0

                        End If

                        nWarnings = nWarnings + 1
                        '
                        ' *** Condicional para evitar looping infinito
                        '
                        If nWarnings >= 6 Then
                            Exit While
                        End If

                        ' mHoraAtual is advanced here and is restored after this loop, so later
                        ' rows of this recordset are compared with the current time.
                        mHoraAtual = Right("0" & nHoraIni, 2) & Right("0" & nMinIni, 2)

                    End While
                    mHoraAtual = mHoraSalva

                    ' At 1407 with a window starting at 1410, the loop steps to 1408, 1409 and
                    ' 1410, so nWarnings = 3 and "Aviso (3 Minutos)" is shown. A start of 1430
                    ' reaches 6 and shows nothing.
                    If nWarnings <= 5 Then
                        ' The warning is skipped when pProcGeracaoAtivo is nonzero. Each upcoming
                        ' window within five minutes can raise its own warning.
                        If pProcGeracaoAtivo = 0 Then
                            If nWarnings = 1 Then
                                nResult = oErr.CR_Msg(852, 64, "Aviso  (" & nWarnings & " Minuto)")
                            Else
                                nResult = oErr.CR_Msg(852, 64, "Aviso  (" & nWarnings & " Minutos)")
                            End If
                        End If
                    End If
                End If

                oRs.MoveNext()
            End While
        End If


libera_ptr:
        If Not oRs Is Nothing Then
            oRs.Close()
        End If
        oRs = Nothing
        Exit Function

error_:
        ' On error the message names the login routine and the result is False.
        nResult = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Login: VerificaRestriçãoHorário", 0)
        CR_f77VerificaRestrHorario = False

        Resume libera_ptr

    End Function

    ''' <summary>
    ''' Looks for another person whose badge number equals pChapeira and whose external record is
    ''' not in situation '3'. The first match's company, branch, person type and external number are
    ''' returned through the ByRef parameters.
    ''' </summary>
    Public Function CR_f77VerifPreExistChapeira(ByVal pChapeira As String, ByVal pCodPessoa As Integer, ByRef pEmp As String, ByRef pNroFilial As Short, ByRef pTipoPessoa As String, ByRef pMatricula As Integer) As Boolean

        Dim mQuery As String = ""
        On Error GoTo error_
        Dim nResult As Integer
        Dim oRs As ADODB.Recordset

        ' The outputs are cleared first, so callers see empty or zero values whenever no duplicate
        ' is found or an error occurs.
        pEmp = ""
        pNroFilial = 0
        pTipoPessoa = ""
        pMatricula = 0

        CR_f77VerifPreExistChapeira = False

        mQuery = "SELECT mteCodEmpresa, mteNroFilial, mteNroMatrExterno, pestipopessoa, mteCodPessoa"
        mQuery = mQuery & " FROM PESSOA_FIS_FUNC, MATRICULA_EXTERNA, PESSOA_PESS"
        mQuery = mQuery & " WHERE mteCodPessoa = pesCodPessoa"
        mQuery = mQuery & " AND pesCodPessoa = pffCodPessoa"
        ' The badge number is trimmed before matching, and rows of pCodPessoa itself are excluded
        ' so a person never conflicts with their own badge.
        mQuery = mQuery & " AND pffNroChapeira = '" & Replace(Trim(pChapeira), "'", "''") & "'"
        mQuery = mQuery & " AND mteCodPessoa <> " & pCodPessoa
        mQuery = mQuery & " AND mteUltSituacao<>'3'"
        oRs = HSIS.BDConexao.Execute(mQuery, , 0)

        If oRs.EOF Then
            CR_f77VerifPreExistChapeira = False
        Else
            ' Only the first returned row fills the outputs when several people share the badge.
            CR_f77VerifPreExistChapeira = True
            pEmp = oRs!mteCodEmpresa
            pNroFilial = oRs!mteNroFilial
            pTipoPessoa = oRs!pesTipoPessoa
            pMatricula = oRs!mteNroMatrExterno

        End If

libera_ptr:
        If Not oRs Is Nothing Then
            oRs.Close()
        End If
        oRs = Nothing
        Exit Function

error_:
        CR_f77VerifPreExistChapeira = False
        ' Errors go to CR_TrataErros, and the function returns False with the cleared outputs.
        nResult = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica pré-existência Chapeira")

        Resume libera_ptr

    End Function

    ''' <summary>
    ''' Looks for another person of company pCodEmpresa with the same numeric eSocial registration,
    ''' with no situation filter, and returns the first match through the ByRef parameters.
    ''' </summary>
    Public Function CR_f77VerifPreExistMatrESocial(ByVal pCodEmpresa As String, ByVal pMatrESocial As Integer, ByVal pCodPessoa As Integer, ByRef pEmp As String, ByRef pNroFilial As Short, ByRef pTipoPessoa As String, ByRef pMatricula As Integer) As Boolean

        Dim mQuery As String = ""
        On Error GoTo error_
        Dim nResult As Integer
        Dim oRs As ADODB.Recordset

        pEmp = ""
        pNroFilial = 0
        pTipoPessoa = ""
        pMatricula = 0

        CR_f77VerifPreExistMatrESocial = False

        mQuery = "SELECT mteCodEmpresa, mteNroFilial, mteNroMatrExterno, pestipopessoa, mteCodPessoa"
        mQuery = mQuery & " FROM PESSOA_FIS_FUNC, MATRICULA_EXTERNA, PESSOA_PESS"
        mQuery = mQuery & " WHERE mteCodPessoa = pesCodPessoa"
        mQuery = mQuery & " AND pesCodPessoa = pffCodPessoa"
        mQuery = mQuery & " AND mteCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
        ' The numeric registration is placed into the SQL without quotes.
        mQuery = mQuery & " AND pffESMatrESocial = " & pMatrESocial
        mQuery = mQuery & " AND mteCodPessoa <> " & pCodPessoa
        oRs = HSIS.BDConexao.Execute(mQuery, , 0)

        If oRs.EOF Then
            CR_f77VerifPreExistMatrESocial = False
        Else
            CR_f77VerifPreExistMatrESocial = True
            pEmp = oRs!mteCodEmpresa
            pNroFilial = oRs!mteNroFilial
            pTipoPessoa = oRs!pesTipoPessoa
            pMatricula = oRs!mteNroMatrExterno

        End If

libera_ptr:
        If Not oRs Is Nothing Then
            oRs.Close()
        End If
        oRs = Nothing
        Exit Function

error_:
        CR_f77VerifPreExistMatrESocial = False
        nResult = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica pré-existência Matr. eSocial")

        Resume libera_ptr

    End Function

    ''' <summary>
    ''' Text version of the eSocial registration check. When no person matches, it also searches
    ''' preliminary registrations.
    ''' </summary>
    Public Function CR_f77VerifPreExistMatrESocialTx(ByVal pCodEmpresa As String, ByVal pMatrESocial As String, ByVal pCodPessoa As Integer, ByRef pEmp As String, ByRef pNroFilial As Short, ByRef pTipoPessoa As String, ByRef pMatricula As Integer) As Boolean

        Dim mQuery As String = ""
        On Error GoTo error_
        Dim nResult As Integer
        Dim oRs As ADODB.Recordset

        ' The value that comes in through pEmp is kept before the outputs are cleared, because the
        ' fallback query compares it with NroCPF.
        Dim mEmpOriginal As String = pEmp
        pEmp = ""
        pNroFilial = 0
        pTipoPessoa = ""
        pMatricula = 0

        CR_f77VerifPreExistMatrESocialTx = False

        mQuery = "SELECT mteCodEmpresa, mteNroFilial, mteNroMatrExterno, pestipopessoa, mteCodPessoa"
        mQuery = mQuery & " FROM PESSOA_FIS_FUNC, MATRICULA_EXTERNA, PESSOA_PESS"
        mQuery = mQuery & " WHERE mteCodPessoa = pesCodPessoa"
        mQuery = mQuery & " AND pesCodPessoa = pffCodPessoa"
        mQuery = mQuery & " AND mteCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
        mQuery = mQuery & " AND pffESMatrESocialTx = '" & Replace(pMatrESocial, "'", "''") & "'"
        mQuery = mQuery & " AND mteCodPessoa <> " & pCodPessoa
        oRs = HSIS.BDConexao.Execute(mQuery, , 0)

        ' A matching person takes priority, and the preliminary registration table is not
        ' consulted.
        If Not oRs.EOF Then
            CR_f77VerifPreExistMatrESocialTx = True
            pEmp = oRs!mteCodEmpresa
            pNroFilial = oRs!mteNroFilial
            pTipoPessoa = oRs!pesTipoPessoa
            pMatricula = oRs!mteNroMatrExterno
        Else
            'caso o funcionário executou uma nova recontratação, essa implementação checa se o funcionário esta em um registro preliminar
            If CR77Lib.oModObj.CR_fGetExisteTabela("ESO_REG_PRELIMINAR", "matriculaESocial") = False Then
                GoTo libera_ptr
            End If

            ' The first recordset is closed before the variable is reused, because cleanup only
            ' closes the last one.
            oRs.Close()
            oRs = Nothing
            mQuery = "SELECT * FROM ESO_REG_PRELIMINAR"
            mQuery = mQuery & " WHERE CodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
            mQuery = mQuery & " AND matriculaESocial = '" & Replace(pMatrESocial, "'", "''") & "'"
            ' Preliminary registrations whose NroCPF equals the incoming pEmp value are excluded.
            mQuery = mQuery & " AND NroCPF <> '" & Replace(mEmpOriginal, "'", "''") & "'"
            oRs = HSIS.BDConexao.Execute(mQuery, , 0)
            If oRs.EOF Then
                CR_f77VerifPreExistMatrESocialTx = False
            Else
                CR_f77VerifPreExistMatrESocialTx = True
                pEmp = oRs!CodEmpresa
                pNroFilial = oRs!NroFilial
                ' A fixed label marks the match as a preliminary registration, and its Codigo is
                ' returned as the registration number.
                pTipoPessoa = "Registro Preliminar"
                pMatricula = oRs!Codigo

            End If

        End If

libera_ptr:
        If Not oRs Is Nothing Then
            oRs.Close()
        End If
        oRs = Nothing
        Exit Function

error_:
        CR_f77VerifPreExistMatrESocialTx = False
        nResult = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica pré-existência Matr. eSocial")

        Resume libera_ptr


    End Function

    '1   -   Tratar em procedimento próprio
    '2   -   Transferência
    '3   -   Ultima CE, IE, FE
    Public Function CR_f77VerifTransfEntrada(ByVal pCodEmpresa As String, ByVal pCodPessoa As Integer) As Short

        Dim mQuery As String = ""
        On Error GoTo error_

        Dim oRs As ADODB.Recordset
        ' Reads the person's CE, FE, IE and TE movements in the company, using the return codes
        ' listed above.
        mQuery = "SELECT * FROM HIST_MOVIMENTACAO WHERE hmvCodPessoa = " & pCodPessoa
        mQuery = mQuery & " AND hmvCodEmpresa ='" & Replace(pCodEmpresa, "'", "''") & "'"
        mQuery = mQuery & " AND (hmvTipoMovimentacao ='CE' OR hmvTipoMovimentacao ='FE'"
        mQuery = mQuery & " Or hmvTipoMovimentacao ='IE' OR hmvTipoMovimentacao ='TE')"
        ' Newest first, so only the latest of these movements decides the result.
        mQuery = mQuery & " ORDER BY hmvDataMovimentacao DESC"

        oRs = HSIS.BDConexao.Execute(mQuery, , 0)

        ' A person with none of these movements gets 1.
        If oRs.EOF Then
            CR_f77VerifTransfEntrada = 1
        Else
            ' A latest movement of TE gives 2, and CE, IE or FE gives 3.
            If oRs!hmvTipoMovimentacao = "TE" Then
                CR_f77VerifTransfEntrada = 2

            ElseIf oRs!hmvTipoMovimentacao = "IE" Or oRs!hmvTipoMovimentacao = "FE" _
                       Or oRs!hmvTipoMovimentacao = "CE" Then
                CR_f77VerifTransfEntrada = 3
            Else
                CR_f77VerifTransfEntrada = 1

            End If

        End If

libera_ptr:
        If Not oRs Is Nothing Then
            oRs.Close()
        End If

        oRs = Nothing
        mQuery = ""
        Exit Function

error_:
        ' CR_TrataErros decides what happens next: 4 retries the failing statement, 5 continues
        ' after it, and any other value returns -1 after cleanup.
        Dim nResult As Integer = oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Verif.TransferênciaEntrada")
        Select Case nResult
            Case 4
                Resume
            Case 5
                Resume Next
        End Select
        CR_f77VerifTransfEntrada = -1
        Resume libera_ptr

    End Function

End Class
