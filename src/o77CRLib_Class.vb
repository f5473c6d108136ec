' Database helpers that run on the shared connection CR77LibLogin.HSIS.BDConexao. They read
' service-execution control rows, vacation history and pending activities, check login uniqueness,
' and read or update complementary employee columns in PESSOA_FUNC and PESSOA_FIS_FUNC. Each
' method builds its SQL by concatenation, doubling single quotes in string arguments and inlining
' numbers. Each query method then reads the first row, or loops over the rows. An On Error handler
' jumps to a label that closes any open recordset and returns a default result, and several
' handlers also report the error through oErr. The Busca and Set methods read and write the same
' columns.
Imports VBLibrary

Partial Friend Class o77CRLib

    ''' <summary>
    ''' Fills pvtDbVersao with one text line per SIS_CONTROLE_SERVICO row, starting at index 1, so
    ''' callers read from 1 to UBound and slot 0 stays empty. Returns True only when at least one
    ''' row exists. For example, Versao "5.2" and NroServico 3 give "5.2 - 3 " followed by
    ''' DataExecucao as dd/mm/yyyy.
    ''' </summary>
    Public Function CR_f77CarregaServAtlAdic(ByRef pvtDbVersao() As String) As Boolean

        On Error GoTo Erro_Renamed

        Dim Sql As String
        Dim strVersao As String

        strVersao = ""
        ' The ORDER BY fixes the array order: services grouped by version, then by service number.
        Sql = "SELECT * FROM SIS_CONTROLE_SERVICO ORDER BY Versao ASC, NroServico ASC"
        Dim rs As ADODB.Recordset = CR77LibLogin.HSIS.BDConexao.Execute(Sql, , 0)
        Dim liQtdVers As Short
        liQtdVers = 0

        CR_f77CarregaServAtlAdic = False
        ' After this reset, an empty table leaves only slot 0. An error inside the loop returns
        ' False but keeps the rows already added.
        ReDim pvtDbVersao(0)

        If Not rs.EOF Then
            While Not rs.EOF
                liQtdVers = liQtdVers + 1
                ' ReDim Preserve grows the array by one slot per row and keeps the earlier
                ' entries.
                ReDim Preserve pvtDbVersao(liQtdVers)
                ' The "" & prefix turns a Null DataExecucao into an empty string before it is
                ' formatted.
                pvtDbVersao(liQtdVers) = rs.Fields("versao").Value & " - " & rs.Fields("NroServico").Value & " " & VB6Methods.Format6("" & rs.Fields("DataExecucao").Value, "dd/mm/yyyy", 0, 0)
                rs.MoveNext()
            End While
            CR_f77CarregaServAtlAdic = True
        End If

Exit_Renamed:
        ' If Execute itself failed, rs is still Nothing here, and the check keeps the cleanup from
        ' raising a second error.
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function
Erro_Renamed:
        CR_f77CarregaServAtlAdic = False
        Resume Exit_Renamed
    End Function

    ''' <summary>
    ''' Returns, as text, the hfgFimUsofruicao of the person's vacation record with the latest
    ''' hfgInicUsofruicao. An empty string means no record, a Null end date or a query error.
    ''' </summary>
    Public Function CR_f77DtUldDiaGozoFerias(ByVal pCodPessoa As Integer) As String
        'private

        Dim Sql As String
        Sql = ""

        On Error GoTo Erro_Renamed
        CR_f77DtUldDiaGozoFerias = ""
        Sql = "SELECT * FROM HIST_FERIAS_GOZO  "
        Sql = Sql & " WHERE hfgCodPessoa=" & pCodPessoa
        Sql = Sql & " ORDER BY hfgInicUsofruicao DESC"
        Dim rs As ADODB.Recordset = CR77LibLogin.HSIS.BDConexao.Execute(Sql, , 0)
        ' Only the first row is read, which the DESC ordering makes the most recent vacation
        ' start.
        If Not rs.EOF Then
            CR_f77DtUldDiaGozoFerias = "" & rs.Fields("hfgFimUsofruicao").Value
        End If

Exit_Renamed:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function
Erro_Renamed:
        CR_f77DtUldDiaGozoFerias = ""
        Resume Exit_Renamed
    End Function

    ''' <summary>
    ''' Finds the vacation record whose enjoyment start equals pDtIniGozoFerias and copies its
    ''' acquisition-period start and end into the ByRef outputs. It returns True even when no row
    ''' matches and then leaves both outputs untouched, so callers must preset them. It returns
    ''' False only on error.
    ''' </summary>
    Public Function CR_f77BuscaDataFimPerAqsFerias(ByVal pCodPessoa As Integer, ByVal pDtIniGozoFerias As String, ByRef pDtIniPAFerias As String, ByRef pDtFimPAFerias As String) As Boolean
        'private

        Dim Sql As String
        Sql = ""

        On Error GoTo Erro_Renamed
        CR_f77BuscaDataFimPerAqsFerias = False
        Sql = "SELECT * FROM HIST_FERIAS_GOZO  "
        Sql = Sql & " WHERE hfgCodPessoa=" & pCodPessoa
        ' The date goes through oLib.CR_FormatData with HSIS.BDClasse, which builds the literal
        ' used in the equality test.
        Sql = Sql & " AND hfgInicUsoFruicao = " & oLib.CR_FormatData(pDtIniGozoFerias, CR77LibLogin.HSIS.BDClasse)
        Dim rs As ADODB.Recordset = CR77LibLogin.HSIS.BDConexao.Execute(Sql, , 0)
        If Not rs.EOF Then
            pDtIniPAFerias = "" & rs.Fields("hfgInicPerAquisitivo").Value
            pDtFimPAFerias = "" & rs.Fields("hfgFimPerAquisitivo").Value
        End If
        CR_f77BuscaDataFimPerAqsFerias = True
Exit_Renamed:
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Function
Erro_Renamed:
        CR_f77BuscaDataFimPerAqsFerias = False
        Resume Exit_Renamed
    End Function

    ''' <summary>
    ''' True when SIS_CONTROLE_SERVICO holds a row for this version and service number. Any query
    ''' error counts as not executed.
    ''' </summary>
    Public Function CR_f77ExecutouServico(ByVal pVersao As String, ByVal pNroServico As Short) As Boolean
        Dim bExecutou As Boolean
        Dim Sql As String

        On Error GoTo Trata_Erro

        ' Doubling single quotes keeps a version containing an apostrophe inside the string
        ' literal.
        Sql = "SELECT * FROM SIS_CONTROLE_SERVICO WHERE Versao = '" & Replace(pVersao, "'", "''") & "' AND NroServico = " & pNroServico
        Dim rs As ADODB.Recordset = CR77LibLogin.HSIS.BDConexao.Execute(Sql, , 0)
        If Not rs.EOF Then
            bExecutou = True
        End If
Saida:
        CR_f77ExecutouServico = bExecutou
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function
Trata_Erro:
        bExecutou = False
        Resume Saida
    End Function

    ''' <summary>
    ''' Probes for a column by selecting it. Success means the table and column both exist, and any
    ''' failure yields False. No row is read, so an empty table still gives True.
    ''' </summary>
    Public Function CR_f77ExisteColunaTabela(ByVal pTabela As String, ByVal pColuna As String) As Boolean

        Dim Sql As String
        Dim bExiste As Boolean

        On Error GoTo Trata_Erro

        Sql = "SELECT " & pColuna & " FROM " & pTabela
        Dim rs As ADODB.Recordset = CR77LibLogin.HSIS.BDConexao.Execute(Sql, , 0)
        bExiste = True
Saida:
        CR_f77ExisteColunaTabela = bExiste
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function
Trata_Erro:
        bExiste = False
        Resume Saida
    End Function

    ''' <summary>
    ''' Returns False when the company has an activity of this control type that was planned before
    ''' today and is not yet performed; otherwise True.
    ''' </summary>
    Public Function CR_f77VerifAtivExecCompet(ByVal pCodEmp As String, ByVal pTipoCtrl As Short) As Boolean

        Dim Sql As String
        Dim wDataAtual As String

        On Error GoTo Trata_Erro

        Sql = "SELECT * FROM CAD_ATIV_EXEC"
        wDataAtual = VB6Methods.Format6(Today, "dd/mm/yyyy", 0, 0)
        ' True is set before the query, so an error after this point still returns True. An error
        ' in the date formatting above returns the default False.
        CR_f77VerifAtivExecCompet = True

        Sql = Sql & " WHERE CodEmpresa = '" & Replace(pCodEmp, "'", "''") & "'"
        Sql = Sql & " AND TipoControle = " & pTipoCtrl
        ' Today's date, as dd/mm/yyyy text, is converted by CR_FormatData using mvarTipoBanco. The
        ' strict < leaves activities planned for today out of the check.
        Sql = Sql & " AND DataPrevista < " & oLib.CR_FormatData(wDataAtual, mvarTipoBanco)
        Sql = Sql & " AND AtivRealizada = 0"

        Dim rs As ADODB.Recordset = CR77LibLogin.HSIS.BDConexao.Execute(Sql, , 0)
        'Analisa se houve retorno do Select
        If Not rs.EOF Then
            'A Atividade existe!
            CR_f77VerifAtivExecCompet = False
        End If
Saida:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function
Trata_Erro:
        Resume Saida
    End Function

    ''' <summary>
    ''' Runs in two steps. It first reads the planned date of the activity linked to operation pOper
    ''' for this company, competence and control type. It then returns False when another activity
    ''' of the same company, competence and control type, planned before that date, is still
    ''' unperformed. For example, if the linked activity is planned for the 10th and one planned for
    ''' the 5th has AtivRealizada = 0, the result is False.
    ''' </summary>
    Public Function CR_f77VerifAtivExecutada(ByVal pCodEmp As String, ByVal pCompet As Integer, ByVal pTipoCtrl As Short, ByVal pOper As Short) As Boolean
        'Parâmetros: Código da Empresa
        '            Código da Competencia (AAAAMM)
        '            Tipo de Controle     (1- Mensal / 2- trimestral /etc.)
        '            Código da Atividade de Execução (CodAtivHumanus)
        Dim Sql As String
        Dim wDataPrev As String

        On Error GoTo Trata_Erro

        Sql = "SELECT * FROM CAD_ATIV_EXEC,CAD_ATIV_CTRL "
        CR_f77VerifAtivExecutada = True

        Sql = Sql & " WHERE CodEmpresa = '" & Replace(pCodEmp, "'", "''") & "'"
        Sql = Sql & " AND Competencia = " & pCompet
        Sql = Sql & " AND TipoControle = " & pTipoCtrl
        ' The join ties each execution row to the control row that carries CodAtivHumanus. If
        ' several rows match, only the first row's DataPrevista is used.
        Sql = Sql & " AND CAD_ATIV_EXEC.CodAtividade = CAD_ATIV_CTRL.CodAtividade"
        Sql = Sql & " AND CodAtivHumanus = " & pOper
        Dim rs As ADODB.Recordset = CR77LibLogin.HSIS.BDConexao.Execute(Sql, , 0)
        'Analisa se houve retorno do Select
        If Not rs.EOF Then
            wDataPrev = "" & rs.Fields("DataPrevista").Value
            ' A Null or non-date value becomes text that fails IsDate6, so the second check is
            ' skipped and the result stays True.
            If Not VB6Methods.IsDate6(wDataPrev) Then GoTo Saida
            Sql = "SELECT * FROM CAD_ATIV_EXEC"
            Sql = Sql & " WHERE CodEmpresa = '" & Replace(pCodEmp, "'", "''") & "'"
            Sql = Sql & " AND Competencia = " & pCompet
            Sql = Sql & " AND TipoControle = " & pTipoCtrl
            Sql = Sql & " AND DataPrevista < " & oLib.CR_FormatData(wDataPrev, mvarTipoBanco)
            Sql = Sql & " AND AtivRealizada = 0"
            ' The first recordset is closed before rs is reassigned, and Saida then closes the
            ' second one.
            rs.Close()
            rs = Nothing
            rs = CR77LibLogin.HSIS.BDConexao.Execute(Sql, , 0)
            'Analisa se houve retorno do Select
            If Not rs.EOF Then
                'A Atividade não foi executada, não libera para usar a operação.
                CR_f77VerifAtivExecutada = False
            End If
        End If
Saida:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function
Trata_Erro:
        Resume Saida

    End Function

    ''' <summary>
    ''' True when a different person already uses this user ID. Errors return False, so the ID is
    ''' treated as free.
    ''' </summary>
    Public Function CR_f77ExisteUserID(ByVal pUserID As String, ByVal pCodPessoa As Integer) As Boolean

        Dim Sql As String

        On Error GoTo Trata_Erro

        Sql = "SELECT pesUserID FROM PESSOA_PESS"
        CR_f77ExisteUserID = False
        Sql = Sql & " WHERE pesUserID = '" & Replace(pUserID, "'", "''") & "' "
        ' Excluding the person's own code means re-saving an unchanged ID is not counted as a
        ' duplicate.
        Sql = Sql & " AND pesCodPessoa <> " & pCodPessoa
        Dim rs As ADODB.Recordset = CR77LibLogin.HSIS.BDConexao.Execute(Sql, , 0)
        'Analisa se houve retorno do Select
        If Not rs.EOF Then
            CR_f77ExisteUserID = True
        End If
Saida:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function
Trata_Erro:
        Resume Saida

    End Function

    ''' <summary>
    ''' Runs the same duplicate check for evaluator logins, excluding pCodAvaliador's own row.
    ''' Unlike CR_f77ExisteUserID, an error goes to oErr.CR_TrataErros and returns True, which
    ''' reports the name as taken.
    ''' </summary>
    Public Function fExisteUserIDAval(ByVal pUsuario As String, ByVal pCodAvaliador As Integer) As Boolean
        Dim Sql As String
        Dim iErr As Short
        Sql = ""

        On Error GoTo Trata_Erro

        Sql = "SELECT Usuario FROM ADC_AVALIADOR "
        Sql = Sql & " WHERE CodAvaliador <> " & pCodAvaliador
        Sql = Sql & " AND Usuario = '" & Replace(pUsuario, "'", "''") & "'"
        Dim rs As ADODB.Recordset = CR77LibLogin.HSIS.BDConexao.Execute(Sql, , 0)
        fExisteUserIDAval = False
        If Not rs.EOF Then
            fExisteUserIDAval = True
        End If
Saida:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function
Trata_Erro:
        iErr = oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "fExisteUserIDAval")
        fExisteUserIDAval = True
        Resume Saida

    End Function

    ''' <summary>
    ''' Reads the person's GPS contract code and description through PESSOA_FUNC, MATRICULA_EXTERNA
    ''' and CONTRATO_GPS. The contract's company must equal the company of the person's external
    ''' registration. Both outputs are cleared first, so no match gives empty strings with True. An
    ''' error shows a message and returns False.
    ''' </summary>
    Public Function CR_f77BuscaContratoGPS(ByVal pCodPessoa As Integer, ByRef pCodContratoGPS As String, ByRef pDenominacao As String) As Boolean

        Dim Sql As String
        Dim iErr As Short

        On Error GoTo Trata_Erro

        Sql = "SELECT pfuCodContratoGPS, cttDenominacao FROM PESSOA_FUNC, MATRICULA_EXTERNA, CONTRATO_GPS "
        pCodContratoGPS = ""
        pDenominacao = ""
        Sql = Sql & " WHERE pfuCodPessoa = mteCodPessoa"
        Sql = Sql & " AND cttCodEmpresa = mteCodEmpresa"
        Sql = Sql & " AND pfuCodPessoa = " & pCodPessoa
        Sql = Sql & " AND pfuCodContratoGPS = cttCodContrato "

        Dim rs As ADODB.Recordset = CR77LibLogin.HSIS.BDConexao.Execute(Sql, , 0)

        If Not rs.EOF Then
            pCodContratoGPS = "" & rs.Fields("pfuCodContratoGPS").Value
            pDenominacao = "" & rs.Fields("cttDenominacao").Value
        End If
        CR_f77BuscaContratoGPS = True
Sair:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function
Trata_Erro:
        iErr = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "CR_f77BuscaContratoGPS", 0)
        CR_f77BuscaContratoGPS = False
        Resume Sair

    End Function

    ''' <summary>
    ''' Writes pfuCodContratoGPS for the person and returns True directly after Execute. On error,
    ''' the handler shows the message and Resume Sair returns the False assigned at the start.
    ''' </summary>
    Public Function CR_f77AtualizaContratoGPS(ByVal pCodPessoa As Integer, ByVal pCodContratoGPS As String) As Boolean

        Dim Sql As String
        Dim iErr As Short

        On Error GoTo Trata_Erro

        Sql = "UPDATE PESSOA_FUNC"
        CR_f77AtualizaContratoGPS = False
        Sql = Sql & " SET pfuCodContratoGPS = '" & Replace(pCodContratoGPS, "'", "''") & "'"
        Sql = Sql & " WHERE pfuCodPessoa = " & pCodPessoa
        CR77LibLogin.HSIS.BDConexao.Execute(Sql)
        Return True
Sair:
        Return CR_f77AtualizaContratoGPS
Trata_Erro:
        iErr = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Atualiza Contrato GPS", 0)
        Resume Sair

    End Function
    ''' <summary>
    ''' Reads the expense, branch, secretary and company-car columns of PESSOA_FUNC into the ByRef
    ''' outputs. A missing row yields empty strings and zeros with True. If Execute itself fails,
    ''' the outputs keep the caller's values, because the reset below runs only after the query.
    ''' </summary>
    Public Function CR_f77ExpBranchMandBusca(ByVal CodPessoa As Integer, _
                                             ByRef pExpCodBancoPgto As String, _
                                             ByRef pExpNroDigCCorrente As String, _
                                             ByRef pMandTimeRep As Short, _
                                             ByRef pBranch As Short, _
                                             ByRef pActingManager As Short, _
                                             ByRef pCodSecr1 As Integer, _
                                             ByRef pCodSecr2 As Integer, _
                                             ByRef pPossuiCarro As Short, _
                                             ByRef pDtInicioCarro As String, _
                                             ByRef pDtFimCarro As String, _
                                             ByRef pValorReembolsoCarro As Double) As Boolean

        Dim Sql As String
        Dim iErr As Short

        On Error GoTo Trata_Erro
        'Carrega dados complementares Gerais
        Sql = "SELECT pfuExpCodBancoPgto, pfuExpNroDigCCorrente, pfuMandTimeRep, pfuBranch, " & _
              "pfuActingManager,pfuCodSecretaria1,pfuCodSecretaria2,pfuPossuiCarro,pfuDtInicioCarro,pfuDtFimCarro,pfuValorReembolsoCarro " & _
              "FROM PESSOA_FUNC WHERE pfuCodPessoa = " & CodPessoa

        Dim rs As ADODB.Recordset = CR77LibLogin.HSIS.BDConexao.Execute(Sql, , 0)
        'Analisa se houve retorno do Select
        pExpCodBancoPgto = ""
        pExpNroDigCCorrente = ""
        pMandTimeRep = 0
        pBranch = 0
        pActingManager = 0
        pCodSecr1 = 0
        pCodSecr2 = 0
        pPossuiCarro = 0
        pDtInicioCarro = ""
        pDtFimCarro = ""
        pValorReembolsoCarro = 0
        If Not rs.EOF Then
            pExpCodBancoPgto = "" & rs.Fields("pfuExpCodBancoPgto").Value
            pExpNroDigCCorrente = "" & rs.Fields("pfuExpNroDigCCorrente").Value
            ' Concatenating with "0" turns Null into "0" and 3 into "03", and the implicit
            ' conversion back to Short then gives 0 or 3.
            pMandTimeRep = 0 & rs.Fields("pfuMandTimeRep").Value
            pBranch = 0 & rs.Fields("pfuBranch").Value
            pActingManager = 0 & rs.Fields("pfuActingManager").Value
            pCodSecr1 = 0 & rs.Fields("pfuCodSecretaria1").Value
            pCodSecr2 = 0 & rs.Fields("pfuCodSecretaria2").Value
            pPossuiCarro = 0 & rs.Fields("pfuPossuiCarro").Value
            pDtInicioCarro = "" & rs.Fields("pfuDtInicioCarro").Value
            pDtFimCarro = "" & rs.Fields("pfuDtFimCarro").Value
            ' The formatted value gets the same "0" prefix before it is converted to Double.
            pValorReembolsoCarro = 0 & oLib.CR_fFormataValor(rs.Fields("pfuValorReembolsoCarro").Value)

        End If
        CR_f77ExpBranchMandBusca = True
Sair:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function
Trata_Erro:
        iErr = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Expense/Branch/Mandatory", 0)
        CR_f77ExpBranchMandBusca = False
        Resume Sair

    End Function
    ''' <summary>
    ''' Reads the foreign-worker NIF indicator and the beneficiary NIF, with the same
    ''' reset-after-query and Null handling as CR_f77ExpBranchMandBusca.
    ''' </summary>
    Public Function CR_f77EstragInfBusca(ByVal CodPessoa As Integer, _
                                         ByRef pESindNIF As Short, _
                                         ByRef pESnifBeneficiario As String) As Boolean

        Dim Sql As String
        Dim iErr As Short

        On Error GoTo Trata_Erro
        'Carrega dados complementares Gerais
        Sql = "SELECT pffESindNIF, pffESnifBeneficiario FROM PESSOA_FIS_FUNC " & _
              "WHERE pffCodPessoa = " & CodPessoa

        Dim rs As ADODB.Recordset = CR77LibLogin.HSIS.BDConexao.Execute(Sql, , 0)
        'Analisa se houve retorno do Select
        pESindNIF = 0
        pESnifBeneficiario = ""
        If Not rs.EOF Then
            pESindNIF = 0 & rs.Fields("pffESindNIF").Value
            pESnifBeneficiario = "" & rs.Fields("pffESnifBeneficiario").Value
        End If
        CR_f77EstragInfBusca = True
Sair:
        If Not rs Is Nothing Then rs.Close()
        rs = Nothing
        Exit Function
Trata_Erro:
        iErr = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Busca Inf.Estrangeiro", 0)
        CR_f77EstragInfBusca = False
        Resume Sair

    End Function

    ''' <summary>
    ''' Writes back, in one UPDATE, the columns read by CR_f77ExpBranchMandBusca. The car arguments
    ''' are declared ByRef but are only read here.
    ''' </summary>
    Public Function CR_f77ExpBranchMandSet(ByVal pCodPessoa As Integer, ByVal pExpCodBancoPgto As String, _
         ByVal pExpNroDigCCorrente As String, ByVal pMandTimeRep As Short, ByVal pBranch As Short, _
         ByVal pActingManager As Short, ByVal pCodSecr1 As Integer, ByVal pCodSecr2 As Integer, ByRef pPossuiCarro As Short, _
         ByRef pDtInicioCarro As String, _
         ByRef pDtFimCarro As String, _
         ByRef pValorReembolsoCarro As Double) As Boolean

        Dim Sql As String
        Dim iErr As Short

        On Error GoTo Trata_Erro

        Sql = "UPDATE PESSOA_FUNC"
        CR_f77ExpBranchMandSet = False
        Sql = Sql & " SET pfuExpCodBancoPgto = '" & Replace(pExpCodBancoPgto, "'", "''") & "'"
        Sql = Sql & ",pfuExpNroDigCCorrente = '" & Replace(pExpNroDigCCorrente, "'", "''") & "'"
        Sql = Sql & ",pfuMandTimeRep = " & pMandTimeRep
        Sql = Sql & ",pfuBranch = " & pBranch
        Sql = Sql & ",pfuActingManager = " & pActingManager
        Sql = Sql & ",pfuCodSecretaria1 = " & pCodSecr1
        Sql = Sql & ",pfuCodSecretaria2 = " & pCodSecr2

        Sql = Sql & ",pfuPossuiCarro = " & pPossuiCarro


        ' A blank or unparseable date is stored as NULL rather than rejected, so "" writes
        ' pfuDtInicioCarro = NULL.
        If VB6Methods.IsDate6(pDtInicioCarro) Then
            Sql = Sql & ",pfuDtInicioCarro= " & oLib.CR_FormatDataEdit(pDtInicioCarro, mvarTipoBanco, "")
        Else
            Sql = Sql & ",pfuDtInicioCarro = NULL"
        End If
        If VB6Methods.IsDate6(pDtFimCarro) Then
            Sql = Sql & ",pfuDtFimCarro= " & oLib.CR_FormatDataEdit(pDtFimCarro, mvarTipoBanco, "")
        Else
            Sql = Sql & ",pfuDtFimCarro = NULL"
        End If

        ' The Double becomes text through CStr and passes through oLib.CR_DesformatVlr before it
        ' is inlined.
        Sql = Sql & ",pfuValorReembolsoCarro = " & oLib.CR_DesformatVlr(CStr(pValorReembolsoCarro))

        Sql = Sql & " WHERE pfuCodPessoa = " & pCodPessoa
        CR77LibLogin.HSIS.BDConexao.Execute(Sql)
        Return True
Sair:
        Return CR_f77ExpBranchMandSet
Trata_Erro:
        iErr = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Atualiza Expense/Branch/Mandatory", 0)
        Resume Sair

    End Function

    ''' <summary>
    ''' Updates the NIF indicator and the beneficiary NIF in PESSOA_FIS_FUNC. Returns True on
    ''' success, or False after showing a message.
    ''' </summary>
    Public Function CR_f77EstrangInfSet(ByVal pCodPessoa As Integer, ByVal pESindNIF As Short, ByVal pESnifBeneficiario As String) As Boolean

        Dim Sql As String
        Dim iErr As Short

        On Error GoTo Trata_Erro

        Sql = "UPDATE PESSOA_FIS_FUNC"
        CR_f77EstrangInfSet = False
        ' The Short indicator is written inside quotes as a text literal, which leaves the
        ' conversion to the database.
        Sql = Sql & " SET pffESindNIF = '" & pESindNIF & "'"
        Sql = Sql & ",pffESnifBeneficiario = '" & Replace(pESnifBeneficiario, "'", "''") & "'"
        Sql = Sql & " WHERE pffCodPessoa = " & pCodPessoa
        CR77LibLogin.HSIS.BDConexao.Execute(Sql)
        Return True
Sair:
        Return CR_f77EstrangInfSet
Trata_Erro:
        iErr = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Seta Inf.Estrangeiro", 0)
        Resume Sair

    End Function

    ''' <summary>
    ''' Changes the person's CAGED flag from 2 to 1. The condition on 2 leaves any other value,
    ''' including 1, untouched, and the call still returns True.
    ''' </summary>
    Public Function CR_f77SetGeracaoCaged(ByVal pCodPessoa As Integer) As Boolean

        Dim Sql As String

        On Error GoTo Trata_Erro

        Sql = "UPDATE PESSOA_FIS_FUNC SET pffCagedSegDesemprego= 1"
        CR_f77SetGeracaoCaged = False
        Sql = Sql & " WHERE pffCodPessoa = " & pCodPessoa
        Sql = Sql & " AND pffCagedSegDesemprego=2"

        CR77LibLogin.HSIS.BDConexao.Execute(Sql)
        Return True
Saida:
        Return CR_f77SetGeracaoCaged
Trata_Erro:
        Dim iErr As Short
        iErr = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Situação Caged", 0)
        Resume Saida

    End Function

    ''' <summary>
    ''' Stores both transferred-worker regime codes for the person, with no range check on either
    ''' value. Returns True on success, or False after showing a message.
    ''' </summary>
    Public Function CR_f77SetComplTrabCed(ByVal pCodPessoa As Integer, _
                                          ByVal pTpRegTrab As Short, _
                                          ByVal pTpRegPrev As Short) As Boolean

        Dim Sql As String

        On Error GoTo Trata_Erro

        Sql = "UPDATE PESSOA_FIS_FUNC SET pffESTpRegTrabCedente = " & pTpRegTrab & ","
        CR_f77SetComplTrabCed = False
        Sql = Sql & " pffESTpRegPrevCedente = " & pTpRegPrev
        Sql = Sql & " WHERE pffCodPessoa = " & pCodPessoa
        CR77LibLogin.HSIS.BDConexao.Execute(Sql)
        Return True
Saida:
        Return CR_f77SetComplTrabCed
Trata_Erro:
        Dim iErr As Short
        iErr = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Gravação Compl. Inf. Trab. Cedido", 0)
        Resume Saida

    End Function

End Class
