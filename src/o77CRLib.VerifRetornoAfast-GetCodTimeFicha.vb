' Collects alert checks and small database lookups for the o77CRLib class. Every function builds a
' plain SQL string, runs it through HSIS.BDConexao and reads the ADODB recordset. Two checks look
' a given number of days ahead from today, for returns from leave or for expiring equipment
' approval certificates. Each check either answers whether any rows exist or writes them into an
' RTF summary report and displays it. Most functions set a default result first and close the
' recordset in a Cleanup block that both the normal path and the error path reach, so a failure
' yields an empty or zero result.
Imports ADODB
Imports CRHSIS77.CRTempMgr77
Imports CRHSIS77.CRFuncoes77

Imports CRProcessoDB.CRProcesso

Imports CRDB77.CRDB77
Imports CRESOCIAL77.CRESOCIAL77

Imports CRResMgr80
Imports CRResMgr80.CRGerenciadorResumos
Imports CommonMDI.Mensagens77

Imports VBLibrary.VB6Methods
Imports VBLibrary.VB6VariantMethods


Friend Partial Class o77CRLib

#Region "Verificação de Retorno de Afastamento "

    ''' <summary>
    ''' Returns 1 when pTipoPesquisa is 1 and at least one active, non-candidate person of
    ''' pCodEmpresa returns from leave inside the window, otherwise 0. With any other pTipoPesquisa
    ''' the matching rows are listed in a report instead, and the result stays 0.
    ''' </summary>
    Public Function CR_fVerifRetornoAfast(ByVal pCodEmpresa As String, ByVal pTipoPesquisa As Short, ByVal pDiasMens As Short) As Short

        Dim lrs As ADODB.Recordset
        Dim lSql As String
        Dim mCodErro As Short

        Dim lDia1 As String
        Dim lDia2 As String

        Dim rgResumos As CRResMgr80.CRGerenciadorResumos
        Dim rsRetorno As String

        lSql = ""
        lDia1 = ""
        lDia2 = ""
        rsRetorno = ""

        On Error GoTo Err_Rotina

        CR_fVerifRetornoAfast = 0
        ' A zero-day window means nothing to check, so the function leaves before touching the
        ' database.
        If pDiasMens = 0 Then Exit Function

        lDia1 = Today
        ' The window is inclusive on both ends, so pDiasMens days are covered. For example,
        ' pDiasMens = 5 gives today through today + 4.
        lDia2 = DateAdd6("d", pDiasMens - 1, CDate(lDia1))

        ' The report object is only created here, for pTipoPesquisa 2. The listing branch below
        ' writes into it, so that branch expects this setup to have run.
        If pTipoPesquisa = 2 Then
            rgResumos = New CRGerenciadorResumos
            With rgResumos
                .CR_DirTemp = HSIS.DiretorioTemp
                .CR_Formato = crEnumRESNomeArquivo.crResNomeArquivoRTF
                .CR_NomeArquivo = "RetAfast"
                .CR_NroEstacao = HSIS.NroEstacao
                .CR_Titulo = "Relação de Retornos de Afastamentos nos Próximos " & CInt(pDiasMens) & " Dias"
                .CR_GravaTexto(HSIS.CodEmpresa & " - " & HSIS.NomeEmpresa)
                .CR_GravaTexto("Retornos de Afastamentos nos Próximos " & CInt(pDiasMens) & " Dias")
                .CR_GravaTexto("Período de Verificação: " & lDia1 & " a " & lDia2)
                .CR_GravaTexto("Arquivo: RetAfast")
                .CR_GravaTexto("*---------------------------------------")
            End With
        End If

        If pTipoPesquisa = 1 Then
            lSql = "SELECT mteCodPessoa"
            lSql = lSql & " FROM MATRICULA_EXTERNA, HIST_AFASTAMENTO"
            ' Single quotes in the company code are doubled so the value stays inside its SQL
            ' literal.
            lSql = lSql & " WHERE mteCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
            lSql = lSql & " AND mteCodPessoa = hafCodPessoa"
            ' Both dates go through oLib.CR_FormatData with HSIS.BDClasse so the literal matches
            ' the date syntax of the connected database type.
            lSql = lSql & " AND hafDataRetorno BETWEEN " & oLib.CR_FormatData(lDia1, HSIS.BDClasse) & " AND " & oLib.CR_FormatData(lDia2, HSIS.BDClasse)
            ' Rows with last situation '3' and candidate rows are excluded, and the listing query
            ' repeats the same filters so both modes agree on what counts.
            lSql = lSql & " AND mteUltSituacao<>'3'"
            lSql = lSql & " AND mteCandidato = 0"

            ' Only the presence of a row matters here, so the single selected column is never
            ' read.
            lrs = HSIS.BDConexao.Execute(lSql)
            If lrs.EOF Then
                CR_fVerifRetornoAfast = 0
            Else
                CR_fVerifRetornoAfast = 1
            End If
        Else
            lSql = "SELECT mteCodEmpresa, mteNroFilial, mteNroMatrExterno, mteNomeExtenso, pfuCodLotacao, pesTipoPessoa, hafDataRetorno"
            lSql = lSql & " FROM MATRICULA_EXTERNA, PESSOA_FUNC, PESSOA_PESS, HIST_AFASTAMENTO "
            lSql = lSql & " WHERE mteCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
            lSql = lSql & " AND mteCodPessoa = pfuCodPessoa"
            lSql = lSql & " AND mteCodPessoa = pesCodPessoa"
            lSql = lSql & " AND mteCodPessoa = hafCodPessoa"
            lSql = lSql & " AND hafDataRetorno BETWEEN " & oLib.CR_FormatData(lDia1, HSIS.BDClasse) & " AND " & oLib.CR_FormatData(lDia2, HSIS.BDClasse)
            lSql = lSql & " AND mteUltSituacao<>'3'"
            lSql = lSql & " AND mteCandidato = 0"
            ' Ordering by branch and then name groups the report lines by branch.
            lSql = lSql & " ORDER BY mteNroFilial, mteNomeExtenso ASC"

            lrs = HSIS.BDConexao.Execute(lSql)
            ' With no rows the jump skips CR_ExibeResumo, so no report is shown for an empty
            ' window.
            If lrs.EOF Then GoTo Cleanup

            Do While Not lrs.EOF

                ' A missing return date becomes ten blanks, so the registration number and name
                ' after it keep their position on the line.
                If IsDBNull(lrs.Fields("hafDataRetorno").Value) Then
                    rsRetorno = Space(10)
                Else
                    rsRetorno = lrs.Fields("hafDataRetorno").Value
                End If

                ' Format6 with "0000" pads the branch to four digits (7 becomes "0007"), and the
                ' ten "@" placeholders fit the registration number into a ten-character field.
                rgResumos.CR_GravaTexto("Fil.: " & Format6(lrs.Fields("mteNroFilial").Value, "0000", 0, 0) & _
                        "  Retorno: " & rsRetorno & Space(1) & Format6(lrs.Fields("mteNroMatrExterno").Value, "@@@@@@@@@@", 0, 0) & _
                        " " & lrs.Fields("pesTipoPessoa").Value & "-" & _
                        lrs.Fields("mteNomeExtenso").Value & " (Lot.: " & lrs.Fields("pfuCodLotacao").Value & ")")
                lrs.MoveNext()

            Loop

            ' The report is displayed only after every row has been written.
            rgResumos.CR_ExibeResumo(True)

        End If


Cleanup:
        ' The Nothing test covers errors raised before Execute assigned the recordset.
        If Not lrs Is Nothing Then lrs.Close()
        lrs = Nothing

        Exit Function

Err_Rotina:

        CR_fVerifRetornoAfast = 0

        ' The error is passed to the shared handler for reporting, and execution resumes at
        ' Cleanup so the recordset is still closed.
        mCodErro = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica Retorno de Afastamentos")
        Resume Cleanup
        Resume

    End Function

#End Region

#Region "Verificação de Vencimento CA "

    ''' <summary>
    ''' Follows the same two modes as the leave-return check, but over EQUIPAMENTO rows whose
    ''' certificate validity falls inside the window. There is no company filter.
    ''' </summary>
    Public Function CR_fVerifVctoCA(ByVal pTipoPesquisa As Short, ByVal pDiasMens As Short) As Short

        Dim lrs As ADODB.Recordset
        Dim lSql As String
        Dim mCodErro As Short

        Dim lDia1 As String
        Dim lDia2 As String

        Dim rgResumos As CRResMgr80.CRGerenciadorResumos
        Dim rsRetorno As String
        Dim rsItem As String

        lSql = ""
        lDia1 = ""
        lDia2 = ""
        rsRetorno = ""
        rsItem = ""

        On Error GoTo Err_Rotina

        CR_fVerifVctoCA = 0
        ' As in the leave check, zero days returns 0 without querying.
        If pDiasMens = 0 Then Exit Function

        lDia1 = Today
        lDia2 = DateAdd6("d", pDiasMens - 1, CDate(lDia1))

        If pTipoPesquisa = 2 Then
            rgResumos = New CRGerenciadorResumos
            With rgResumos
                .CR_DirTemp = HSIS.DiretorioTemp
                .CR_Formato = crEnumRESNomeArquivo.crResNomeArquivoRTF
                .CR_NomeArquivo = "VctoCA"
                .CR_NroEstacao = HSIS.NroEstacao
                .CR_Titulo = "Relação de Vencimento Certificado de Aprovação nos Próximos " & CInt(pDiasMens) & " Dias"
                .CR_GravaTexto(HSIS.CodEmpresa & " - " & HSIS.NomeEmpresa)
                .CR_GravaTexto("Vencimento Certificado de Aprovação nos Próximos " & CInt(pDiasMens) & " Dias")
                .CR_GravaTexto("Período de Verificação: " & lDia1 & " a " & lDia2)
                .CR_GravaTexto("Arquivo: VctoCA")
                .CR_GravaTexto("*---------------------------------------")
            End With
        End If

        If pTipoPesquisa = 1 Then
            lSql = "SELECT eqiCodEquipamento "
            lSql = lSql & " FROM EQUIPAMENTO"
            lSql = lSql & " WHERE eqiValidadeCA BETWEEN " & oLib.CR_FormatData(lDia1, HSIS.BDClasse) & " AND " & oLib.CR_FormatData(lDia2, HSIS.BDClasse)
            ' Only non-disposable equipment is considered.
            lSql = lSql & " AND eqiEquipDescartavel = 0"
            lrs = HSIS.BDConexao.Execute(lSql)
            If lrs.EOF Then
                CR_fVerifVctoCA = 0
            Else
                CR_fVerifVctoCA = 1
            End If
        Else
            lSql = "SELECT eqiCodEquipamento, eqiDenominacao, eqiValidadeCA "
            lSql = lSql & " FROM EQUIPAMENTO"
            lSql = lSql & " WHERE eqiValidadeCA BETWEEN " & oLib.CR_FormatData(lDia1, HSIS.BDClasse) & " AND " & oLib.CR_FormatData(lDia2, HSIS.BDClasse)
            lSql = lSql & " AND eqiEquipDescartavel = 0"
            lSql = lSql & " ORDER BY eqiCodEquipamento"

            lrs = HSIS.BDConexao.Execute(lSql)
            ' An empty result skips the report display entirely.
            If lrs.EOF Then GoTo Cleanup

            Do While Not lrs.EOF

                If IsDBNull(lrs.Fields("eqiValidadeCA").Value) Then
                    rsRetorno = Space(10)
                Else
                    rsRetorno = lrs.Fields("eqiValidadeCA").Value
                End If

                rsItem = "Equipamento.: " & lrs.Fields("eqiCodEquipamento").Value & " - " & lrs.Fields("eqiDenominacao").Value

                ' PadRight(70) lines up the "Validade" column. It does not cut longer text, so an
                ' item longer than 70 characters pushes its date further right.
                rgResumos.CR_GravaTexto(rsItem.PadRight(70) & "  Validade: " & rsRetorno)
                lrs.MoveNext()

            Loop

            rgResumos.CR_ExibeResumo(True)

        End If

Cleanup:
        If Not lrs Is Nothing Then lrs.Close()
        lrs = Nothing

        Exit Function

Err_Rotina:

        CR_fVerifVctoCA = 0

        mCodErro = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica Vencimento CA")
        Resume Cleanup
        Resume

    End Function

#End Region

#Region "Função que busca codCategoria ESocial"

    ''' <summary>
    ''' Returns the trimmed pfuESCodCateg of the person, or "" when there is no row, the value is
    ''' null or any error occurs. ADO field lookup ignores case, so "PFUESCodCateg" finds the
    ''' column.
    ''' </summary>
    Public Function CR_f77GetCodCategoriaESocial(ByVal pCodPessoa As Integer) As String

        Dim lSql As String
        On Error GoTo Err_Rotina

        Dim rs As ADODB.Recordset

        lSql = ""
        CR_f77GetCodCategoriaESocial = ""

        lSql = "SELECT pfuESCodCateg FROM PESSOA_FUNC "
        lSql = lSql & " WHERE pfuCodPessoa = " & pCodPessoa
        rs = HSIS.BDConexao.Execute(lSql)

        If Not rs.EOF Then
            If Not IsDBNull(rs.Fields("PFUESCodCateg").Value) Then
                CR_f77GetCodCategoriaESocial = Trim(rs.Fields("PFUESCodCateg").Value)
            End If
        End If

Cleanup:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function

Err_Rotina:
        CR_f77GetCodCategoriaESocial = ""
        ' No error is reported here; the empty result is the only sign of failure.
        Resume Cleanup

    End Function

#End Region

#Region "CR_f77GetHistExamToxic"

    ''' <summary>
    ''' Builds one text from all toxicology exam rows of a person, oldest first. Each exam becomes a
    ''' parenthesised group numbered from 1, and groups are joined by " - ". Two exams give "(Exame
    ''' Toxicológico nro_1 ...) - (Exame Toxicológico nro_2 ...)".
    ''' </summary>
    Public Function CR_f77GetHistExamToxic(ByVal pCodPessoa As Integer) As String

        On Error GoTo Err_Rotina
        Dim rs As ADODB.Recordset
        Dim lSQL As String = "SELECT * FROM RGL_HIST_EXM_CAGED "
        Dim lRetorno As Short
        Dim lResult As String = ""
        Dim lNroControle As Integer

        CR_f77GetHistExamToxic = ""

        lSQL = lSQL & " WHERE rheCodPessoa = " & pCodPessoa
        lSQL = lSQL & " ORDER BY rheDataExame ASC"

        rs = HSIS.BDConexao.Execute(lSQL)
        If Not rs.EOF Then
            lResult = ""
            lNroControle = 1
            Do While Not rs.EOF

                ' The separator is added only once something is already in the text, so the first
                ' group has no leading " - ".
                If lResult <> "" Then
                    lResult = lResult & " - "
                End If


                lResult = lResult & "(Exame Toxicológico nro_" & CStr(lNroControle)

                lResult &= Space(2) & "Data: " & rs.Fields("rheDataExame").Value

                lResult &= Space(2) & "NroExame: " & rs.Fields("rheNroExame").Value

                lResult &= Space(2) & "CNPJLab: " & rs.Fields("rheCNPJLab").Value

                lResult &= Space(2) & "UFCRM: " & rs.Fields("rheUFCRM").Value

                lResult &= Space(2) & "NroCRM: " & rs.Fields("rheCRM").Value & ")"

                rs.MoveNext()

                ' The counter is independent of any table column and only numbers the groups in
                ' date order.
                lNroControle += 1

            Loop

            CR_f77GetHistExamToxic = lResult
        Else
            CR_f77GetHistExamToxic = ""
        End If


Cleanup:

        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function

Err_Rotina:

        CR_f77GetHistExamToxic = ""

        ' The handler's answer decides the next step: 4 retries the failing statement, 5 continues
        ' after it, and anything else goes to Cleanup with an empty result.
        lRetorno = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Histórico de Exames Toxicológicos")
        Select Case lRetorno
            Case 4
                Resume
            Case 5
                Resume Next
        End Select
        Resume Cleanup

    End Function

#End Region

#Region "CR_f77GetHistTreinaNR"

    ''' <summary>
    ''' Same layout as the toxicology history, built from TREINAM_NR rows. The rows are ordered by
    ''' date and then by sequence number, so trainings on the same day keep a stable order.
    ''' </summary>
    Public Function CR_f77GetHistTreinaNR(ByVal pCodPessoa As Integer) As String

        On Error GoTo Err_Rotina
        Dim rs As ADODB.Recordset
        Dim lSQL As String = "SELECT * FROM TREINAM_NR "
        Dim lRetorno As Short
        Dim lResult As String = ""
        Dim lNroControle As Integer

        CR_f77GetHistTreinaNR = ""

        lSQL = lSQL & " WHERE tnrCodPessoa = " & pCodPessoa
        lSQL = lSQL & " ORDER BY tnrData ASC, tnrNroSequencial ASC"

        rs = HSIS.BDConexao.Execute(lSQL)
        If Not rs.EOF Then
            lResult = ""
            lNroControle = 1
            Do While Not rs.EOF

                If lResult <> "" Then
                    lResult = lResult & " - "
                End If

                lResult = lResult & "(Treinamento NR nro_" & CStr(lNroControle)

                ' The regulation code and the training name are joined with "-". Institution, city
                ' and state follow, separated by commas.
                lResult &= Space(2) & "Denominação: " & rs.Fields("tnrCodNorRegul").Value & "-" & _
                           rs.Fields("tnrDenominacao").Value

                lResult &= Space(2) & "Instituição: " & rs.Fields("tnrEntidade").Value & ", " & _
                           rs.Fields("tnrCidade").Value & ", " & _
                           rs.Fields("tnrEstado").Value

                lResult &= Space(2) & "Data: " & rs.Fields("tnrData").Value

                lResult &= Space(2) & "Carga Horária: " & rs.Fields("tnrCargaHoraria").Value & ")"

                rs.MoveNext()

                lNroControle += 1

            Loop

            CR_f77GetHistTreinaNR = lResult
        Else
            CR_f77GetHistTreinaNR = ""
        End If


Cleanup:

        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function

Err_Rotina:

        CR_f77GetHistTreinaNR = ""

        ' The same retry (4), continue (5) or Cleanup choice applies as in the toxicology history.
        lRetorno = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Histórico de Exames Toxicológicos")
        Select Case lRetorno
            Case 4
                Resume
            Case 5
                Resume Next
        End Select
        Resume Cleanup

    End Function

#End Region

#Region "CR_fBuscaDataEntradaCargo"

    ''' <summary>
    ''' Returns the earliest DataAlteracao in the salary history for the person and cargo code. It
    ''' gives "" when there are no rows, the date is null or an error occurs.
    ''' </summary>
    Public Function CR_f77GetDataIngressoCargo(ByVal pCodPessoa As Integer, _
                                               ByVal pCodcargo As String) As String

        Dim lSql As String = ""
        Dim lrs As ADODB.Recordset
        Dim lRetorno As Short

        On Error GoTo Err_Rotina

        CR_f77GetDataIngressoCargo = ""

        lSql = "SELECT * FROM RGL_HISTORICO_SALARIAL "
        lSql &= " WHERE "
        lSql &= " CodPessoa = " & pCodPessoa
        lSql &= " AND CodEmpresaCargo ='" & Replace(pCodcargo, "'", "''") & "'"
        ' Ascending order makes the first row the oldest change, and only that row is read.
        lSql &= " ORDER BY DataAlteracao ASC"

        lrs = HSIS.BDConexao.Execute(lSql)
        If Not lrs.EOF Then
            CR_f77GetDataIngressoCargo = _
    If(IsDBNull(lrs.Fields("DataAlteracao").Value) = True, "", lrs.Fields("DataAlteracao").Value)
        End If

Cleanup:
        If Not lrs Is Nothing Then lrs.Close()
        lrs = Nothing

        Exit Function

Err_Rotina:

        lRetorno = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "BuscaDataEntradaCargo")
        CR_f77GetDataIngressoCargo = ""
        Resume Cleanup

    End Function

#End Region

#Region "CR_fGetExisteTabela"
    ''' <summary>
    ''' Reports whether a table, and optionally a column, can be queried. It asks for at most one
    ''' row in the dialect of the connected database, and any error turns the answer into False.
    ''' </summary>
    Public Function CR_fGetExisteTabela(ByVal pNomeTabela As String, Optional ByVal pNomeColuna As String = "") As Boolean

        Dim lrs As ADODB.Recordset
        Dim lSql As String

        lSql = ""

        On Error GoTo Err_Rotina

        ' With no column given, the probe selects every column, so only the table itself is
        ' checked.
        If pNomeColuna = "" Then pNomeColuna = "*"

        CR_fGetExisteTabela = False
        Select Case (HSIS.BDClasse)
            Case ConsTipoBanco77.conBCSybase, ConsTipoBanco77.conBCSQLServer, ConsTipoBanco77.conBCAccess
                lSql = "SELECT top 1 " & pNomeColuna & " FROM " & pNomeTabela

            Case ConsTipoBanco77.conBCOracle
                lSql = "SELECT " & pNomeColuna & " FROM " & pNomeTabela & " where rownum < 2"

            Case ConsTipoBanco77.conBCMySQL
                lSql = "SELECT " & pNomeColuna & " FROM " & pNomeTabela & " Limit 1"

        End Select

        lrs = HSIS.BDConexao.Execute(lSql)
        ' Reaching this line means the query ran, so the answer is True even when the table has no
        ' rows.
        CR_fGetExisteTabela = True

Cleanup:
        If Not lrs Is Nothing Then lrs.Close()
        lrs = Nothing

        Exit Function

Err_Rotina:

        CR_fGetExisteTabela = False
        Resume Cleanup

    End Function

#End Region

#Region "CR_f77GetNroTipoVinculo"

    ''' <summary>
    ''' Returns the tppESTipoVinculo value of the person's type, found by joining the person to
    ''' TIPO_PESSOA through pesTipoPessoa. It is 0 when there is no row, the value is null or an
    ''' error occurs.
    ''' </summary>
    Public Function CR_f77GetNroTipoVinculo(ByVal pCodPessoa As Long) As Short

        Dim rs As ADODB.Recordset
        Dim lSql As String = ""
        Dim lRetorno As Short

        On Error GoTo Err_Rotina

        CR_f77GetNroTipoVinculo = 0
        lSql = ""
        lSql &= "SELECT * FROM TIPO_PESSOA TIPO_PESSOA "
        lSql &= "INNER JOIN PESSOA_PESS PESSOA_PESS ON TIPO_PESSOA.tppCodTipoPessoa = PESSOA_PESS.pesTipoPessoa "
        lSql &= "WHERE PESSOA_PESS.pesCodPessoa = " & pCodPessoa

        rs = HSIS.BDConexao.Execute(lSql)
        If Not rs.EOF Then
            If Not IsDBNull(rs.Fields("tppESTipoVinculo").Value) Then
                ' Prefixing "0" forms a string before the conversion to Short. A value of 2
                ' becomes "02" and then 2, and an empty value becomes "0" and then 0.
                CR_f77GetNroTipoVinculo = 0 & rs.Fields("tppESTipoVinculo").Value
            End If
        End If

Cleanup:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function

Err_Rotina:
        CR_f77GetNroTipoVinculo = 0
        Resume Cleanup

    End Function

#End Region

#Region "CR_fGetNomeGenerica"

    ''' <summary>
    ''' Reads one column from any table where a key column equals a text value, and returns its
    ''' first row as text. The column is aliased to Campo so it can be read back under one name.
    ''' </summary>
    Public Function CR_fGetNomeGenerica(ByVal pTabela As String, _
                                        ByVal pCampo As String, _
                                        ByVal pCod As String, _
                                        ByVal pCodFiltro As String, _
                                        Optional ByVal pFiltro2 As String = "") As String

        Dim lSQL As String = ""
        Dim rs As ADODB.Recordset

        On Error GoTo Err_Rotina

        lSQL &= "SELECT " & pCampo & " as Campo FROM " & pTabela
        lSQL &= " WHERE " & pCod & " = '" & Replace(pCodFiltro, "'", "''") & "'"
        If pFiltro2 <> "" Then
            ' pFiltro2 is appended exactly as given, so it must start with a space and its own
            ' connector, for example " AND x = 1".
            lSQL &= pFiltro2
        End If

        rs = HSIS.BDConexao.Execute(lSQL)
        If rs.EOF Then
            CR_fGetNomeGenerica = ""
        Else
            ' The field is read as "campo". ADO matches names without regard to case, so this
            ' finds the alias Campo.
            CR_fGetNomeGenerica = rs.Fields("campo").Value

        End If

Cleanup:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function

Err_Rotina:

        CR_fGetNomeGenerica = ""
        Resume Cleanup

    End Function
#End Region

#Region "CR_f77GetCodTimeFicha "

    ''' <summary>
    ''' Looks up the team code on financial headers for competence pFichaCompet and the current
    ''' company. Only headers whose lotação is mapped, under company P_EmpLotac, to cost center
    ''' pCodCCusto are included.
    ''' </summary>
    Public Function CR_f77GetCodTimeFicha(ByVal pFichaCompet As Integer, ByVal pCodCCusto As String) As String

        Dim lSql As String = ""
        Dim rs As ADODB.Recordset

        On Error GoTo Err_Rotina

        lSql = "select distinct fihcodtime from fichafinanc_header"
        lSql &= " WHERE fihdatacompet = " & pFichaCompet
        lSql &= " and fihCodEmpresa = '" & Replace(HSIS.CodEmpresa, "'", "''") & "'"
        ' The subquery turns the cost center into the set of lotações it covers, so headers of any
        ' of them match.
        lSql &= " and fihCodLotacao IN ("
        lSql &= " select mapCodlotacao from MAPA_CUSTO"
        lSql &= " WHERE mapCodEmpresa = '" & Replace(P_EmpLotac, "'", "''") & "' "
        lSql &= " AND mapCodCentroCusto = '" & Replace(pCodCCusto, "'", "''") & "' "
        lSql &= " )"

        rs = HSIS.BDConexao.Execute(lSql)
        If rs.EOF Then
            CR_f77GetCodTimeFicha = ""
        Else
            ' Blank codes are skipped. Every non-blank code overwrites the previous one, so with
            ' several distinct codes the last row read wins, and the query sets no order.
            Do While Not rs.EOF
                If Not (Trim(rs.Fields("fihCodTime").Value) = "") Then
                    CR_f77GetCodTimeFicha = Trim(rs.Fields("fihCodTime").Value)
                End If
                rs.MoveNext()
            Loop
        End If

Cleanup:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function

Err_Rotina:

        ' Unlike the other lookups, errors are shown directly in a message box rather than passed
        ' to the shared handler, before the empty result is returned.
        MsgBox6("Erro: " & Err.Number & " - " & Err.Description, MsgBoxStyle.Critical, "Aviso - CR_f77GetCodTimeFicha")
        CR_f77GetCodTimeFicha = ""
        Resume Cleanup

    End Function

#End Region

End Class
