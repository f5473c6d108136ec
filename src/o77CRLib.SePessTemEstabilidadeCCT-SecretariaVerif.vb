Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VBLibrary

Partial Class o77CRLib

    ''' <summary>
    ''' Warns, by message box only, when a dismissal date falls inside a collective-agreement
    ''' stability window or a post-vacation stability window. The result does not say whether
    ''' stability exists: it is True after the checks and False only when an error occurs.
    ''' </summary>
    Function CR_f77SePessTemEstabilidadeCCT(ByVal pCodPessoa As Integer, ByVal pDtDemissao As String, ByVal pTpAvPrevio As Short) As Boolean
        Dim rs As ADODB.Recordset
        Dim S As String
        Dim StrDtIniEstab As String
        Dim StrDtFimEstab As String
        Dim StrDtRetornoFerias As String
        Dim StrDtFimGozoFerias As String
        Dim I As Short

        On Error GoTo TrataErro

        S = ""
        StrDtIniEstab = ""
        StrDtFimEstab = ""
        StrDtRetornoFerias = ""
        StrDtFimGozoFerias = ""

        ' When the SINDICATO_PARAM_GERAIS table lacks the spgParametro column, every check is
        ' skipped and the function still returns True.
        If oModObj.CR_f77ExisteColunaTabela("SINDICATO_PARAM_GERAIS", "spgParametro") = True Then

            S = ""
            S = S & " SELECT mteNomeExtenso, pffCodSindicato, sinDataDissidio FROM MATRICULA_EXTERNA, PESSOA_FIS_FUNC, SINDICATO"
            S = S & " WHERE mteCodPessoa = " & pCodPessoa
            S = S & " AND pffCodPessoa = mteCodPessoa"
            S = S & " AND pffCodSindicato = sinCodSindicato"
            rs = HSIS.BDConexao.Execute(S)

            If rs.EOF = False Then

                ' Window start is built from the first six characters of sinDataDissidio (day and
                ' month with separators), the year of the dismissal, and union parameter 20 in
                ' days before that date. Val of an empty parameter gives 0, so the start then
                ' equals the dissidio date itself.
                StrDtIniEstab = Format6(DateAdd6("d", -Val(CR_fGetParamSindicato(ByVal6(rs.Fields("pffCodSindicato").Value), 20)), Left(rs.Fields("sinDataDissidio").Value, 6) & Year(CDate6(pDtDemissao))), "dd/mm/yyyy")

                ' Window end is the day before the dissidio date in the dismissal year. Example:
                ' dissidio 01/05, dismissal 10/06/2023, parameter 30 gives 01/04/2023 to
                ' 30/04/2023.
                If IsDate6(StrDtIniEstab) Then StrDtFimEstab = DateAdd6("d", -1, Format6(Left(rs.Fields("sinDataDissidio").Value, 6) & Year(CDate6(pDtDemissao)), "dd/mm/yyyy"))

                ' A dismissal after the window end moves both dates one year ahead, so the
                ' upcoming window is tested. In the example this gives 01/04/2024 to 30/04/2024,
                ' and 10/06/2023 then falls outside it.
                If DateDiff("d", CDate(StrDtFimEstab), CDate(pDtDemissao)) > 0 Then

                    StrDtIniEstab = Format6(DateAdd("yyyy", 1, CDate(StrDtIniEstab)), "dd/mm/yyyy")
                    StrDtFimEstab = Format6(DateAdd("yyyy", 1, CDate(StrDtFimEstab)), "dd/mm/yyyy")

                End If

                If IsDate6(StrDtIniEstab) And IsDate6(StrDtFimEstab) Then

                    ' Comparing to False behaves here as comparing to 0. The test holds when the
                    ' start is on or before the dismissal and the end is on or after it, so both
                    ' ends count.
                    If DateDiff("d", CDate(pDtDemissao).ToShortDateString, CDate(StrDtIniEstab).ToShortDateString) <= False And DateDiff("d", CDate(pDtDemissao).ToShortDateString, CDate(StrDtFimEstab).ToShortDateString) >= 0 Then

                        ' pTpAvPrevio = 1 selects the "Indenizado" title, and any other value
                        ' selects "Trabalhado". The message text is the same in both cases.
                        If pTpAvPrevio = 1 Then

                            MsgBox6("ATENÇÃO - O Colaborador(a) " & UCase(rs.Fields("mteNomeExtenso").Value) & " possui estabilidade de acordo coletivo no período de " & StrDtIniEstab & " a " & StrDtFimEstab & "!", vbInformation, "Aviso Prévio Indenizado")
                        Else

                            MsgBox6("ATENÇÃO - O Colaborador(a) " & UCase(rs.Fields("mteNomeExtenso").Value) & " possui estabilidade de acordo coletivo no período de " & StrDtIniEstab & " a " & StrDtFimEstab & "!", vbInformation, "Aviso Prévio Trabalhado")
                        End If

                    End If

                End If

                ' If the returned value is not a date, the vacation-stability check is skipped.
                StrDtRetornoFerias = Format6(CR_f77DtUldDiaGozoFerias(pCodPessoa), "dd/mm/yyyy")

                If IsDate6(StrDtRetornoFerias) Then

                    ' End of the vacation window is the last vacation day plus union parameter 10
                    ' in days. It is computed before the start is shifted, so it counts from the
                    ' unshifted date.
                    StrDtFimGozoFerias = Format6(DateAdd6("d", Val(CR_fGetParamSindicato(ByVal6(rs.Fields("pffCodSindicato").Value), 10)), StrDtRetornoFerias), "dd/mm/yyyy")

                End If

                ' Start is the day after the last vacation day. Example: last day 10/03 with
                ' parameter 30 gives the window 11/03 to 09/04.
                If IsDate6(StrDtRetornoFerias) Then StrDtRetornoFerias = DateAdd6("d", 1, StrDtRetornoFerias)

                If IsDate6(StrDtRetornoFerias) And IsDate6(StrDtFimGozoFerias) Then

                    If DateDiff("d", CDate(pDtDemissao).ToShortDateString, CDate(StrDtRetornoFerias).ToShortDateString) <= False And DateDiff("d", CDate(pDtDemissao).ToShortDateString, CDate(StrDtFimGozoFerias).ToShortDateString) >= 0 Then

                        MsgBox6("ATENÇÃO - O Colaborador(a) " & UCase(rs.Fields("mteNomeExtenso").Value) & " possui estabilidade de férias no período de " & StrDtRetornoFerias & " a " & StrDtFimGozoFerias & "!", vbInformation, "Férias")

                    End If

                End If

            End If

        End If

        CR_f77SePessTemEstabilidadeCCT = True

VerificaFim:

        ' rs is still Nothing if an error occurs before the first query, so the Close is guarded.
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        S = ""

        Exit Function

TrataErro:

        I = oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Verifica EstabilidadeCCT")
        CR_f77SePessTemEstabilidadeCCT = False
        Resume VerificaFim


    End Function

    ''' <summary>
    ''' Returns 1 when any vacation record of the person has a return date later than pData, 0 when
    ''' none does or there are no records, and -1 on error.
    ''' </summary>
    Function CR_fSePessTemFerias(ByVal pCodPessoa As Integer, ByVal pData As String) As Short
        Dim rs As ADODB.Recordset
        Dim strSQL As String
        Dim I As Short
        Dim retorno As Short
        On Error GoTo TrataErro
        retorno = 0
        strSQL = "SELECT * FROM HIST_FERIAS_GOZO "
        strSQL = strSQL & " WHERE hfgCodPessoa = " & pCodPessoa
        ' Most recent vacations come first, so the loop usually finds a match early and stops at
        ' the first one.
        strSQL = strSQL & " ORDER BY hfgInicUsofruicao DESC "
        rs = HSIS.BDConexao.Execute(strSQL)
        If Not rs.EOF Then
            Do While Not rs.EOF
                ' A negative difference means the return date is after pData. Example: return
                ' 15/07 and pData 10/07 give -5, so the result is 1.
                If DateDiff6("d", rs.Fields("hfgDataRetorno").Value, CDate(pData)) < 0 Then
                    retorno = 1
                    Exit Do
                End If
                rs.MoveNext()
            Loop
        End If

        CR_fSePessTemFerias = retorno

VerificaFim:

        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        strSQL = ""
        Exit Function

TrataErro:

        I = oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Verifica Férias")
        CR_fSePessTemFerias = -1
        Resume VerificaFim

    End Function

    ''' <summary>
    ''' True when a vacation ended before pData but its return date is still after it, that is, the
    ''' person is between the end of the vacation and the return. Otherwise, or on error, it returns
    ''' False.
    ''' </summary>
    Function CR_f77PessFeriasNaoRetornou(ByVal pCodPessoa As Integer, ByVal pData As String) As Boolean

        Dim rs As ADODB.Recordset
        Dim strSQL As String
        Dim I As Short

        On Error GoTo TrataErro

        CR_f77PessFeriasNaoRetornou = False

        strSQL = "SELECT * FROM HIST_FERIAS_GOZO "
        strSQL = strSQL & " WHERE hfgCodPessoa = " & pCodPessoa
        ' Both date bounds go through oLib.CR_FormatData with HSIS.BDClasse, which gives the date
        ' literal format for the connected database.
        strSQL = strSQL & " AND hfgFimUsofruicao < " & oLib.CR_FormatData(pData, HSIS.BDClasse)
        strSQL = strSQL & " AND hfgDataRetorno > " & oLib.CR_FormatData(pData, HSIS.BDClasse)

        rs = HSIS.BDConexao.Execute(strSQL)

        If Not rs.EOF Then

            CR_f77PessFeriasNaoRetornou = True

        End If

VerificaFim:

        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        strSQL = ""

        Exit Function

TrataErro:

        I = oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Verifica Retorno Férias")
        CR_f77PessFeriasNaoRetornou = False
        Resume VerificaFim


    End Function


    Function CR_fGetParamSindicato(ByVal pCodSindicato As String, ByVal pCopParametro As Integer) As String


        '+-------------------------------------------------------------------------------------------------+
        '| Objetivo..: Retorna paramêtro do Sindicato .                                                    |
        '| Parâmetros: Cod. do Sindicato e Cod. do Parametro                                               |
        '| Retorno...:                                                                                     |
        '|             Parametro válido                                                                    |
        '+-------------------------------------------------------------------------------------------------+

        Dim rs As ADODB.Recordset
        ' Failures are not reported here. Callers get "" both for a missing row and for an error,
        ' and the Val calls above turn that into 0.
        Dim S As String
        On Error GoTo TrataErro

        CR_fGetParamSindicato = ""

        S = ""
        S = S & " SELECT spgParametro FROM SINDICATO_PARAM_GERAIS"
        ' Single quotes in the code are doubled, so the value stays inside its SQL string literal.
        S = S & " WHERE spgCodSindicato = '" & Replace(pCodSindicato, "'", "''") & "'"
        S = S & " AND spgCodParam = " & pCopParametro

        rs = HSIS.BDConexao.Execute(S)

        If rs.EOF = False Then

            ' Concatenating with "" turns a Null parameter value into an empty string instead of
            ' raising an error.
            CR_fGetParamSindicato = "" & rs.Fields("spgParametro").Value

        Else

            CR_fGetParamSindicato = ""

        End If


VerificaFim:

        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        S = ""

        Exit Function

TrataErro:

        CR_fGetParamSindicato = ""
        Resume VerificaFim

    End Function

    ''' <summary>
    ''' True when a leave of the given type covers pData, meaning it started on or before pData and
    ''' returns on or after it, both ends included.
    ''' </summary>
    Function CR_fSePessTemTermEstabInf(ByVal pCodPessoa As Integer, ByVal pTipoAfastamento As String, ByVal pData As String) As Boolean

        Dim rs As ADODB.Recordset
        Dim strSQL As String
        Dim ErrPos As Short

        On Error GoTo TrataErro

        CR_fSePessTemTermEstabInf = False

        strSQL = "SELECT * FROM HIST_AFASTAMENTO WHERE"
        strSQL = strSQL & " hafCodPessoa=" & pCodPessoa
        strSQL = strSQL & " AND hafDataRetorno >= " & oLib.CR_FormatData(pData, HSIS.BDClasse)
        strSQL = strSQL & " AND hafDataInicioAfast <= " & oLib.CR_FormatData(pData, HSIS.BDClasse)
        strSQL = strSQL & " AND hafTipoAfastamento = '" & Replace(pTipoAfastamento, "'", "''") & "'"
        strSQL = strSQL & " ORDER BY hafDataRetorno DESC"

        rs = HSIS.BDConexao.Execute(strSQL)

        If Not rs.EOF Then

            CR_fSePessTemTermEstabInf = True

        End If

VerificaFim:

        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        strSQL = ""

        Exit Function

TrataErro:

        ErrPos = oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Verifica Afastamento/Term.Estabilidade")
        CR_fSePessTemTermEstabInf = False
        Resume VerificaFim

    End Function

    ''' <summary>
    ''' Writes the extended name of the external registration. A blank or whitespace-only name
    ''' returns False without touching the database. True means the UPDATE ran without error, even
    ''' if no row matched the person.
    ''' </summary>
    Public Function CR_fSetNomeExtenso(ByVal pCodPess As Integer, ByVal pNome As String) As Boolean
        Dim StrSql As String
        Dim I As Short

        On Error GoTo TrataErro

        If Trim(pNome) = "" Then CR_fSetNomeExtenso = False : Exit Function

        StrSql = "UPDATE MATRICULA_EXTERNA "
        ' The name passes through oLib.CR_fCheckTexto before it is placed between quotes.
        StrSql = StrSql & " SET mteNomeExtenso='" & oLib.CR_fCheckTexto(pNome) & "'"
        StrSql = StrSql & " WHERE mteCodPessoa=" & pCodPess
        HSIS.BDConexao.Execute(StrSql)

        CR_fSetNomeExtenso = True

VerificaFim:

        Exit Function

TrataErro:

        I = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Alteração do Nome")
        CR_fSetNomeExtenso = False
        Resume VerificaFim

    End Function

    ''' <summary>
    ''' Marks the external registration as in use (pTpInf = 1 sets 'X') or frees it. Any value other
    ''' than 1 clears the mark to Null.
    ''' </summary>
    Public Function CR_fSetRegOcup(ByVal pCodPess As Integer, ByVal pTpInf As Short) As Boolean
        Dim StrSql As String
        Dim I As Short

        On Error GoTo TrataErro

        StrSql = "UPDATE MATRICULA_EXTERNA "
        If pTpInf = 1 Then '1-Registro Ocupado
            StrSql = StrSql & " SET mteReserva='X'"
        Else '2-Registro Disponível
            StrSql = StrSql & " SET mteReserva=Null"
        End If
        StrSql = StrSql & " WHERE mteCodPessoa=" & pCodPess
        HSIS.BDConexao.Execute(StrSql)

        CR_fSetRegOcup = True

VerificaFim:

        Exit Function

TrataErro:

        I = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Registro Ocupado")
        CR_fSetRegOcup = False
        Resume VerificaFim

    End Function

    ''' <summary>
    ''' True when PARAMETRO_INSTALACAO has at least one row. An empty table or any error gives
    ''' False.
    ''' </summary>
    Public Function CR_fSistemaInicializado() As Boolean
        Dim rs As ADODB.Recordset
        Dim strSQL As String
        Dim I As Short

        On Error GoTo TrataErro

        strSQL = "SELECT * FROM PARAMETRO_INSTALACAO"
        rs = HSIS.BDConexao.Execute(strSQL)

        If rs.EOF Then
            CR_fSistemaInicializado = False
        Else
            CR_fSistemaInicializado = True
        End If

VerificaFim:

        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function

TrataErro:

        CR_fSistemaInicializado = False
        Resume VerificaFim

    End Function

    ''' <summary>
    ''' Copies the new allocation code onto every training-plan detail row of the person whose plan
    ''' header has capStatus 0. Detail and header are matched on company, plan, version and
    ''' revision.
    ''' </summary>
    Public Function CR_fTrocaLotacao(ByVal pCodPessoa As Integer, ByVal pCodLotacao As String) As Boolean
        Dim rs As ADODB.Recordset
        Dim StrSql As String
        Dim I As Short

        On Error GoTo TrataErro

        CR_fTrocaLotacao = False

        StrSql = "SELECT * FROM TRN_PLANOCAP_DETALHE, TRN_PLANOCAP_HEADER"
        StrSql = StrSql & " WHERE "
        StrSql = StrSql & " pcdCodEmpresa = capCodEmpresa"
        StrSql = StrSql & " AND pcdCodPlanoCapacitacao = capCodPlanoCapacitacao"
        StrSql = StrSql & " AND pcdVersao = capVersao"
        StrSql = StrSql & " AND pcdRevisao = capRevisao"
        StrSql = StrSql & " AND pcdCodPessoa = " & pCodPessoa
        StrSql = StrSql & " AND capStatus = 0"
        rs = HSIS.BDConexao.Execute(StrSql)

        ' With no open plan rows nothing is updated, and the result is still True.
        If rs.EOF = True Then GoTo FimOcorrencia

        Do While Not rs.EOF

            StrSql = "UPDATE TRN_PLANOCAP_DETALHE"
            StrSql = StrSql & " SET pcdCodLotacao = '" & Replace(pCodLotacao, "'", "''") & "'"
            StrSql = StrSql & " WHERE "
            ' Each UPDATE targets a single detail row by its full key, taken from the current row
            ' of the selection. Text keys are quoted and numeric keys are not.
            StrSql = StrSql & " pcdCodEmpresa = '" & rs.Fields("pcdCodempresa").Value & "'"
            StrSql = StrSql & " AND pcdCodPlanoCapacitacao = '" & rs.Fields("pcdcodplanocapacitacao").Value & "'"
            StrSql = StrSql & " AND pcdVersao = " & rs.Fields("pcdversao").Value
            StrSql = StrSql & " AND pcdRevisao = " & rs.Fields("pcdrevisao").Value
            StrSql = StrSql & " AND pcdCodPessoa = " & rs.Fields("pcdCodPessoa").Value
            StrSql = StrSql & " AND pcdCodHabilConhecimento = '" & rs.Fields("pcdCodHabilConhecimento").Value & "'"
            HSIS.BDConexao.Execute(StrSql)
            rs.MoveNext()

        Loop

FimOcorrencia:

        CR_fTrocaLotacao = True

VerificaFim:

        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function

TrataErro:

        I = oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Troca Lotação")
        ' When the handler returns 4, Resume runs the failing statement again instead of ending
        ' with False.
        If I = 4 Then Resume
        CR_fTrocaLotacao = False
        Resume VerificaFim

    End Function

    ''' <summary>
    ''' Sets Situacao = 1 in SIS_USUARIO, but only when the person's login is "OPERADOR", compared
    ''' without regard to case. Any other or Null login updates nothing and still returns True.
    ''' </summary>
    Public Function CR_fTrocaSitUsuario(ByVal pCodPessoa As Long) As Boolean
        Dim rs As ADODB.Recordset
        Dim StrSql As String
        Dim I As Short
        Dim StrCodUserID As String

        On Error GoTo TrataErro

        StrCodUserID = ""

        StrSql = "SELECT peslogin, pesUserID FROM PESSOA_PESS "
        StrSql = StrSql & " WHERE pesCodPessoa = " & pCodPessoa
        rs = HSIS.BDConexao.Execute(StrSql)

        If rs.EOF = False Then

            If IsDBNull(rs.Fields("peslogin").Value) = False Then

                If UCase(rs.Fields("peslogin").Value) = "OPERADOR" Then
                    StrCodUserID = "" & rs.Fields("pesUserId").Value
                End If

            End If

            If Trim(StrCodUserID) <> "" Then

                StrSql = "UPDATE SIS_USUARIO "
                StrSql = StrSql & " SET Situacao = 1"
                StrSql = StrSql & " WHERE Codigo='" & StrCodUserID & "'"
                HSIS.BDConexao.Execute(StrSql)

            End If

        End If

        CR_fTrocaSitUsuario = True

VerificaFim:

        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function

TrataErro:

        I = oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Troca Situação Usuário")
        CR_fTrocaSitUsuario = False

        Resume VerificaFim

    End Function

    ''' <summary>
    ''' True when at least one PESSOA_FUNC row names this person as secretary 1 or secretary 2. No
    ''' match, or an error, gives False.
    ''' </summary>
    Function CR_f77SecretariaVerif(ByVal pCodPessoa As Long) As Boolean


        Dim rs As ADODB.Recordset
        Dim strSQL As String
        Dim ErrPos As Short

        On Error GoTo TrataErro

        strSQL = "SELECT pfuCodPessoa FROM PESSOA_FUNC "
        strSQL = strSQL & "WHERE (pfuCodSecretaria1 = " & pCodPessoa & " Or pfuCodSecretaria2 = " & pCodPessoa & ")"
        rs = HSIS.BDConexao.Execute(strSQL)
        If rs.EOF = True Then
            CR_f77SecretariaVerif = False
        Else
            CR_f77SecretariaVerif = True
        End If


VerificaFim:

        If Not rs Is Nothing Then rs.Close()
        rs = Nothing

        Exit Function

TrataErro:

        ErrPos = oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Verifica Secretária")
        CR_f77SecretariaVerif = False

        Resume VerificaFim

    End Function

End Class
