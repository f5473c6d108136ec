Partial Class o77CRLib

    Public Function CR_f77BuscaRequisicao(ByVal pCodEmpresa As String, ByVal pCodPessoa As Integer, ByRef pNroRequisicoes As Short, ByRef pNroRequisicao As Integer, ByRef pNroVaga As Integer, ByRef pNroProcessos As Short, ByRef pCodProcesso As String) As Boolean

        Dim Sql As String
        Dim ADODBSet As ADODB.Recordset
        Dim NrRequis As Short
        Dim wProcAnterior As String
        Dim NrProcessos As Short

        ''==================================================
        ''DESCRIÇÃO: Verifica se a pessoa está envolvida
        ''em algum processo seletivo, dentro da primeira
        ''requisição de pessoal encontrada
        ''PARÂMETROS: cod.empresa - Cód. empresa
        ''           cod.pessoa - Cód. pessoa
        ''RETORNO: TRUE = - encontrou requisição
        ''          FALSE - não encontrou requisição
        ''==================================================

        On Error GoTo TrataErro

        Sql = "SELECT * FROM RES_PROC_CANDIDATO, RES_PROC_SELETIVO, RES_PROC_SELETIVO_REQUIS,"

        NrRequis = 0
        wProcAnterior = ""
        NrProcessos = 0
        ' Preset so that any error path falls through to False with pCodProcesso blank.
        CR_f77BuscaRequisicao = False
        pCodProcesso = ""

        Sql = Sql & " CES_QL_REQUISICAO_PESSOAL"
        Sql = Sql & " WHERE cnpCodPessoa = " & pCodPessoa
        Sql = Sql & " AND cnpCodProcesso = pslCodProcSeletivo"
        ' Doubling single quotes keeps a code that contains an apostrophe inside the SQL string
        ' literal.
        Sql = Sql & " AND pslCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
        Sql = Sql & " AND pslCodEmpresa = psrCodEmpresa"
        Sql = Sql & " AND pslCodProcSeletivo = psrCodProcSeletivo"
        Sql = Sql & " AND psrCodEmpresa = CodEmpresa"
        Sql = Sql & " AND psrNroRequisicao = NroRequisicao"
        ' Only candidates with status 0 or 1 in processes tied to a requisition vacancy are
        ' counted, and only for open requisitions.
        Sql = Sql & " AND (cnpStatus = 0 OR cnpStatus = 1)"
        Sql = Sql & " AND pslVincRequisVaga = 1"
        Sql = Sql & " AND Situacao = 2" 'requisição aberta
        Sql = Sql & " ORDER BY psrCodProcSeletivo, psrNroRequisicao ASC"

        ADODBSet = HSIS.BDConexao.Execute(Sql, , 0)

        If ADODBSet.EOF Then
            CR_f77BuscaRequisicao = False
        Else
            CR_f77BuscaRequisicao = True

            Do While Not ADODBSet.EOF

                NrRequis = NrRequis + 1

                ' Counting distinct processes this way works only because the query sorts by
                ' psrCodProcSeletivo, which keeps each process's rows together. Because
                ' wProcAnterior starts blank, the first row always counts as a new process.
                If ADODBSet.Fields("psrCodProcSeletivo").Value <> wProcAnterior Then
                    NrProcessos = NrProcessos + 1
                    wProcAnterior = ADODBSet.Fields("psrCodProcSeletivo").Value
                End If
                ' These three outputs are overwritten on every row, so they end holding the last
                ' row in the sort order: the highest process code and, within it, the highest
                ' requisition number.
                pNroRequisicao = ADODBSet.Fields("psrNroRequisicao").Value
                pNroVaga = ADODBSet.Fields("NroVaga").Value
                pCodProcesso = ADODBSet.Fields("psrCodProcSeletivo").Value


                ADODBSet.MoveNext()
            Loop
            ' pNroRequisicoes and pNroProcessos are assigned only when at least one row exists.
            ' With no rows they keep whatever the caller passed in.
            pNroRequisicoes = NrRequis
            pNroProcessos = NrProcessos
        End If

        GoTo Fechar

TrataErro:

        ' Any error gives the same False as "no open requisition".
        CR_f77BuscaRequisicao = False
        Resume Fechar

Fechar:

        If Not ADODBSet Is Nothing Then
            ADODBSet.Close()
        End If
        ADODBSet = Nothing

    End Function

    Public Function CR_f77BuscaTransfEntrada(ByVal pCodEmpresa As String, ByVal pNroFilial As Short, ByVal pCodPessoa As Integer, ByVal pDataReferencia As String, ByRef pDataEntrada As String) As Short

        ''Se o tipo de movimento for TE (Transferência), a data de entrada é
        ''a data da transferência. No caso de CE (Contratação), FE (Reintegração) e
        ''IE (Readmissão), a data de entrada é a data do movimento.
        ''Para qualquer outro caso, registrar a condição 1

        ''==================================================
        '' DESCRIÇÃO: Verifica se houve transferência ou entrada
        ''            na empresa e filial até a data de referência,
        ''            se houve retorna a data do último movimento.
        '' PARÂMETROS: cod.empresa        - Cód. empresa
        ''            cod.pessoa         - Cód. pessoa
        ''            data.referencia    - Data para busca de transferencia
        ''            data.entrada       - Data de atualização do processo
        '' RETORNO:    1 - não houve movimento de entrada até a data de referência
        ''            2 - se houve transferência (por TE)
        ''            3 - Houve entrada por CE, FE ou IE
        ''           -1 - Deu erro
        ''==================================================
        Dim Sql As String = ""

        On Error GoTo TrataErro

        Dim rsTrans As ADODB.Recordset

        Sql = "SELECT * FROM HIST_MOVIMENTACAO WHERE hmvCodPessoa = " & pCodPessoa
        Sql = Sql & " AND hmvCodEmpresa ='" & Replace(pCodEmpresa, "'", "''") & "'"
        Sql = Sql & " AND hmvnrofilial =" & pNroFilial
        Sql = Sql & " AND (hmvTipoMovimentacao ='CE' OR hmvTipoMovimentacao ='FE'"
        Sql = Sql & " Or hmvTipoMovimentacao ='IE' OR hmvTipoMovimentacao ='TE')"
        Sql = Sql & " AND hmvDataMovimentacao <= " & CR77Lib.oLib.CR_FormatData(pDataReferencia, HSIS.BDClasse)
        ' Sorting newest first means only the first row is read: the latest CE, FE, IE or TE
        ' movement on or before the reference date.
        Sql = Sql & " ORDER BY hmvDataMovimentacao DESC"

        rsTrans = HSIS.BDConexao.Execute(Sql, , 0)

        If rsTrans.EOF Then
            ''Não há movimento anterior - registrou em branco , entrada antes do início do processamento,
            CR_f77BuscaTransfEntrada = 1
            pDataEntrada = ""
        Else
            If rsTrans.Fields("hmvTipoMovimentacao").Value = "TE" Then
                ''É transferência
                CR_f77BuscaTransfEntrada = 2
                pDataEntrada = rsTrans.Fields("hmvDataMovimentacao").Value
            ElseIf rsTrans.Fields("hmvTipoMovimentacao").Value = "IE" Or rsTrans.Fields("hmvTipoMovimentacao").Value = "FE" Or rsTrans.Fields("hmvTipoMovimentacao").Value = "CE" Then
                CR_f77BuscaTransfEntrada = 3
                pDataEntrada = rsTrans.Fields("hmvDataMovimentacao").Value
            Else
                CR_f77BuscaTransfEntrada = 1
                pDataEntrada = ""
            End If
        End If

        GoTo Fechar

TrataErro:
        ' A result of 4 retries the failing statement and 5 continues after it. Any other result
        ' returns -1.
        Select Case CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "BuscaTransferênciaEntrada")
            Case 4 : Resume
            Case 5 : Resume Next
        End Select
        CR_f77BuscaTransfEntrada = -1
        Resume Fechar

Fechar:
        If Not rsTrans Is Nothing Then
            rsTrans.Close()
        End If
        rsTrans = Nothing
        Sql = ""

    End Function

    Public Function CR_f77BuscaTransfEntradaEmpresa(ByVal pCodEmpresa As String, ByVal pNroFilial As Short, ByVal pCodPessoa As Integer, ByVal pDataReferencia As String, ByRef pDataEntrada As String, Optional ByVal pESTpAdmissao As Short = 0, Optional ByVal pESInicioVinculo As String = "") As Short
        'ATENÇÃO: A diferença entre essa função e CR_f77BuscaTransfEntrada é que 
        'essa considera a existência de saída em outra empresa.

        '==================================================
        'DESCRIÇÃO: busca se houve transferência entre empresas,
        '           se houve retorna a data de entrada na empresa.
        'PARÂMETROS:    cod.empresa        - Cód. empresa
        '           cod.pessoa         - Cód. pessoa
        '           data.referencia    - Data para busca de transferencia
        '           data.entrada       - Data de atualização do processo
        'RETORNO:   1 - não houve entrada ou não houve saída de outra empresa
        '           2 - se houve transferência entre empresas
        '           -1 - deu erro
        '==================================================

        Dim rsSaida As ADODB.Recordset
        Dim Sql As String = ""

        On Error GoTo TrataErro

        Dim rsTrans As ADODB.Recordset

        ' Clearing an invalid start date makes the IsDate test in the special case below fail, so
        ' that case is skipped.
        If VBLibrary.VB6Methods.IsDate6(pESInicioVinculo) = False Then
            pESInicioVinculo = ""
        End If

        ' Unlike CR_f77BuscaTransfEntrada, pNroFilial is not part of this filter, so an entry in
        ' any branch of the company counts.
        Sql = "SELECT * FROM HIST_MOVIMENTACAO WHERE hmvCodPessoa = " & pCodPessoa
        Sql = Sql & " AND hmvCodEmpresa ='" & Replace(pCodEmpresa, "'", "''") & "'"
        Sql = Sql & " AND (hmvTipoMovimentacao ='CE' OR hmvTipoMovimentacao ='FE'"
        Sql = Sql & " Or hmvTipoMovimentacao ='IE' OR hmvTipoMovimentacao ='TE')"
        Sql = Sql & " AND hmvDataMovimentacao <= " & CR77Lib.oLib.CR_FormatData(pDataReferencia, HSIS.BDClasse)
        Sql = Sql & " ORDER BY hmvDataMovimentacao DESC"

        rsTrans = HSIS.BDConexao.Execute(Sql, , 0)

        If rsTrans.EOF Then
            ''não houve entrada na empresa
            CR_f77BuscaTransfEntradaEmpresa = 1
            pDataEntrada = ""
            GoTo Fechar
        Else
            ' This looks for an exit from any other company on or before the date of the latest
            ' entry found above. Such an exit is what marks the entry as an inter-company
            ' transfer.
            Sql = "SELECT * FROM HIST_MOVIMENTACAO WHERE hmvCodPessoa = " & pCodPessoa
            Sql = Sql & " AND hmvCodEmpresa <>'" & Replace(pCodEmpresa, "'", "''") & "'"
            Sql = Sql & " AND (hmvTipoMovimentacao ='CS' OR hmvTipoMovimentacao ='FS'"
            Sql = Sql & " Or hmvTipoMovimentacao ='IS' OR hmvTipoMovimentacao ='TS')"
            Sql = Sql & " AND hmvDataMovimentacao <= " & CR77Lib.oLib.CR_FormatData(rsTrans.Fields("hmvDataMovimentacao").Value, HSIS.BDClasse)
            Sql = Sql & " ORDER BY hmvDataMovimentacao DESC"

            rsSaida = HSIS.BDConexao.Execute(Sql, , 0)

            If rsSaida.EOF Then
                ''não houve saída
                If pESTpAdmissao = 2 AndAlso IsDate(pESInicioVinculo) AndAlso rsTrans.Fields("hmvDataMovimentacao").Value = pESInicioVinculo Then
                    ' retorna o dia de início do vínculo
                    CR_f77BuscaTransfEntradaEmpresa = 2
                    pDataEntrada = rsTrans.Fields("hmvDataMovimentacao").Value
                Else
                    CR_f77BuscaTransfEntradaEmpresa = 1
                    pDataEntrada = ""
                End If
            Else
                ''houve transferência de outra empresa. 
                CR_f77BuscaTransfEntradaEmpresa = 2
                pDataEntrada = rsTrans.Fields("hmvDataMovimentacao").Value
            End If
        End If

        GoTo Fechar

TrataErro:
        Select Case CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "CR_f77BuscaTransfEntradaEmpresa")
            Case 4 : Resume
            Case 5 : Resume Next
        End Select
        CR_f77BuscaTransfEntradaEmpresa = -1
        Resume Fechar
        Resume

Fechar:
        If Not rsTrans Is Nothing Then
            rsTrans.Close()
        End If
        rsTrans = Nothing
        ' rsSaida is still Nothing when the first query found no entry, hence the check before
        ' closing.
        If Not rsSaida Is Nothing Then
            rsSaida.Close()
        End If
        rsSaida = Nothing
        Sql = ""

    End Function

    Public Function CR_f77BuscaTransfEntradaLotacao(ByVal pCodEmpresa As String, ByVal pNroFilial As Short, ByVal pCodLotacao As String, ByVal pCodPessoa As Integer, ByVal pDataReferencia As String, ByRef pDataEntrada As String) As Short

        ''==================================================
        'DESCRIÇÃO: busca a última entrada na lotação
        '           na mesma filial e empresa até a data
        '           de referência, se houve a retorna.
        'PARÂMETROS:    cod.empresa        - Cód. empresa
        '           cod.pessoa         - Cód. pessoa
        '           data.referencia    - Data para busca de transferencia
        '           data.entrada       - Data de entrada na lotação
        'RETORNO:   0 - executou sem erro
        '           -1 - deu erro
        '==================================================

        Dim Sql As String = ""

        On Error GoTo TrataErro

        Dim rsTrans As ADODB.Recordset

        ' The function's return value is never assigned on success, so it returns 0. A blank
        ' pDataEntrada then means no entry in this department up to the reference date.
        pDataEntrada = ""

        Sql = "SELECT hltDataEntrada FROM HIST_LOTACAO "
        Sql = Sql & " WHERE "
        Sql = Sql & " hltCodPessoa = " & pCodPessoa
        Sql = Sql & " AND hltCodEmpresa ='" & Replace(pCodEmpresa, "'", "''") & "'"
        Sql = Sql & " AND hltNroFilial =" & pNroFilial
        Sql = Sql & " AND hltCodLotacao ='" & Replace(pCodLotacao, "'", "''") & "'"
        Sql = Sql & " AND hltDataEntrada <= " & CR77Lib.oLib.CR_FormatData(pDataReferencia, HSIS.BDClasse)
        ' Newest first, so the single row read is the latest entry on or before the reference
        ' date.
        Sql = Sql & " ORDER BY hltDataEntrada DESC"

        rsTrans = HSIS.BDConexao.Execute(Sql, , 0)

        If Not rsTrans.EOF Then
            pDataEntrada = rsTrans.Fields("hltDataEntrada").Value
        End If

        GoTo Fechar

TrataErro:
        Select Case CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "BuscaTransferênciaEntradaLotação")
            Case 4 : Resume
            Case 5 : Resume Next
        End Select
        CR_f77BuscaTransfEntradaLotacao = -1
        Resume Fechar

Fechar:
        If Not rsTrans Is Nothing Then
            rsTrans.Close()
        End If
        rsTrans = Nothing
        Sql = ""

    End Function

    Public Function CR_f77BuscaUltimoAcesso(ByVal pUsrCod As String, ByRef pData As String, ByRef pHora As String, ByRef pEstacao As String, ByRef pNroTentativas As String) As Boolean

        Dim RsMem As ADODB.Recordset

        ''==================================================
        'DESCRIÇÃO: busca o último acesso do usuário ao sistema.
        'PARÂMETROS: pUsrCod - código do usuário
        '           pData - data do último acesso**
        '           pHora - hora do último acesso**
        '           pEstacao - estação do último acesso**
        '           pNroTentativas - número de tentativas sem sucesso anteriores ao último acesso
        '           ** parâmetros passados por referência
        'RETORNO: TRUE - caso tenha executado a busca
        '           FALSE - caso tenha ocorrido erro
        '==================================================

        On Error GoTo TrataErro

        Dim Sql As String = ""
        Dim Result As Short
        Dim wDataAcesso As String = ""
        Dim wHoraAcesso As String = ""
        Dim wEstacao As String = ""
        Dim wNroSenhas As String = ""

        CR_f77BuscaUltimoAcesso = False

        pData = ""
        pHora = ""
        pEstacao = ""
        pNroTentativas = ""

        ''Monta select
        If HSIS.SysAdmin = True Then
            ' SysAdmin sessions read the administrator table, and others read the user table. The
            ' code is upper-cased before the lookup.
            Sql = "SELECT * FROM SIS_ADMIN " & "WHERE UserID = $[" & UCase(pUsrCod) & "]"
        Else
            Sql = "SELECT * FROM SIS_USUARIO " & "WHERE Codigo = $[" & UCase(pUsrCod) & "]"
        End If

        With CR77Lib.oSQL
            ' CR_Traduz turns the $[...] text into the SQL actually executed. If translation
            ' fails, the error is shown and the function returns False without querying.
            If .CR_Traduz(Sql, False) = True Then
                RsMem = HSIS.BDConexao.Execute(.CR_SQLGerado, , 0)
            Else
                Result = CR77Lib.oErr.CR_ExibeErros(1019, .CR_MsgErro, 16, "Tradução Sql", 0)
                GoTo Fechar
            End If
        End With

        ''Verifica se tem usuário
        If RsMem.EOF = False Then
            ' Prefixing "" turns a null field into an empty string instead of raising an error.
            pData = "" & RsMem.Fields("DataAcessoAnt").Value
            pHora = "" & RsMem.Fields("HoraAcessoAnt").Value
            pEstacao = "" & RsMem.Fields("EstacaoAcessoAnt").Value
            If IsDBNull(RsMem.Fields("TentativasSemSucessoAnt").Value) Then
                pNroTentativas = ""
            Else
                pNroTentativas = RsMem.Fields("TentativasSemSucessoAnt").Value
            End If
        End If

        CR_f77BuscaUltimoAcesso = True

        GoTo Fechar

TrataErro:
        Result = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Busca Senha Usuário")
        CR_f77BuscaUltimoAcesso = False
        Resume Fechar

Fechar:
        If Not RsMem Is Nothing Then
            RsMem.Close()
        End If
        RsMem = Nothing

    End Function

    Public Function CR_f77CandAdmAprovProcSeletivo(ByVal pCodPessoa As Integer, ByVal pCodProcSeletivo As String) As Boolean

        'pCodPessoa é recebido para manter uniformidade nas chamadas desta função.
        ''==================================================
        'DESCRIÇÃO: atualiza o número de vagas disponíveis com
        '           pré-admissão de um processo seletivo
        'PARÂMETROS: cod.pessoa - Código da pessoa
        '           cod.processo - Código do Processo Seletivo
        'RETORNO: TRUE - caso tenha executado
        '           FALSE - caso tenha erro ao atualizar
        '==================================================

        Dim Sql As String
        Dim ADODBSet As ADODB.Recordset
        Dim NroVagas As Short

        On Error GoTo TrataErro
        Sql = "SELECT * FROM RES_PROC_SELETIVO"
        ' The result is True also when the process code does not exist. In that case nothing is
        ' updated.
        CR_f77CandAdmAprovProcSeletivo = True

        Sql = Sql & " WHERE pslCodProcSeletivo = '" & Replace(pCodProcSeletivo, "'", "''") & "'"

        ADODBSet = HSIS.BDConexao.Execute(Sql, , 0)

        If ADODBSet.EOF = True Then
            GoTo Fechar
        End If

        ' A null count is treated as 0, so the first pre-admission writes 1.
        If IsDBNull(ADODBSet.Fields("pslVagasDispCPreAdm").Value) Then
            NroVagas = 0
        Else
            NroVagas = ADODBSet.Fields("pslVagasDispCPreAdm").Value
        End If

        ''Acumula 1 na quantidade de vagas preadmitidas
        NroVagas = NroVagas + 1

        ' The new value is computed from the row read above and written back in a separate
        ' statement.
        Sql = "UPDATE RES_PROC_SELETIVO"
        Sql = Sql & " SET pslVagasDispCPreAdm=" & NroVagas
        Sql = Sql & " WHERE pslCodProcSeletivo='" & Replace(pCodProcSeletivo, "'", "''") & "'"

        HSIS.BDConexao.Execute(Sql)

        GoTo Fechar

TrataErro:
        CR_f77CandAdmAprovProcSeletivo = False
        Resume Fechar

Fechar:
        If Not ADODBSet Is Nothing Then
            ADODBSet.Close()
        End If
        ADODBSet = Nothing

    End Function

    Public Function CR_f77CandAdmProcSeletivo(ByVal pCodPessoa As Integer) As Boolean

        ''==================================================
        'DESCRIÇÃO: atualiza numero de candidatos admitidos
        '           de um processo seletivo
        'PARÂMETROS: cod.pessoa - Código da pessoa
        'RETORNO: TRUE - caso tenha executado
        '           FALSE - caso tenha erro ao atualizar
        '==================================================

        Dim Sql As String
        Dim ADODBSet As ADODB.Recordset
        Dim NroDispPreAdm As Short
        Dim CodProcSeletivo As String = ""
        Dim TotalVagas As Short
        Dim NroDisponiveis As Short
        Dim NroVagasAdm As Short

        On Error GoTo TrataErro

        Sql = "SELECT pcaCodProcSeletivo FROM PESSOA_CANDIDATO"
        ' The result is True also when the person has no candidate row, no process code, or a
        ' process code with no matching process. In those cases nothing is updated.
        CR_f77CandAdmProcSeletivo = True
        Sql = Sql & " WHERE pcaCodPessoa = " & pCodPessoa

        ADODBSet = HSIS.BDConexao.Execute(Sql, , 0)
        If ADODBSet.EOF = True Then
            GoTo Fechar
        End If

        ' Only the first PESSOA_CANDIDATO row for the person is used.
        If IsDBNull(ADODBSet.Fields("pcaCodProcSeletivo").Value) Then
            GoTo Fechar
        End If

        ''Obtem a quantidades de vagas e de candidatos aprovados
        CodProcSeletivo = ADODBSet.Fields("pcaCodProcSeletivo").Value

        Sql = "SELECT * FROM RES_PROC_SELETIVO"
        Sql = Sql & " WHERE pslCodProcSeletivo = '" & Replace(CodProcSeletivo, "'", "''") & "'"

        ADODBSet.Close()
        ADODBSet = Nothing
        ADODBSet = HSIS.BDConexao.Execute(Sql, , 0)
        If ADODBSet.EOF = True Then
            GoTo Fechar
        End If

        ' The counts are held in Short. A stored value above 32767 raises an error and the
        ' function returns False.
        If IsDBNull(ADODBSet.Fields("pslTotalVagas").Value) Then
            TotalVagas = 0
        Else
            TotalVagas = ADODBSet.Fields("pslTotalVagas").Value
        End If

        If IsDBNull(ADODBSet.Fields("pslVagasAdmitidas").Value) Then
            NroVagasAdm = 0
        Else
            NroVagasAdm = ADODBSet.Fields("pslVagasAdmitidas").Value
        End If

        If IsDBNull(ADODBSet.Fields("pslVagasDispCPreAdm").Value) Then
            NroDispPreAdm = 0
        Else
            NroDispPreAdm = ADODBSet.Fields("pslVagasDispCPreAdm").Value
        End If
        NroVagasAdm = NroVagasAdm + 1
        ' Worked example: 10 total vacancies, 3 admitted and 2 pre-admitted are written back as 4
        ' admitted, 6 available and 1 pre-admitted. A null or zero pre-admission count is written
        ' back as -1.
        NroDisponiveis = TotalVagas - NroVagasAdm
        NroDispPreAdm = NroDispPreAdm - 1

        Sql = "UPDATE RES_PROC_SELETIVO"
        Sql = Sql & " SET pslVagasAdmitidas=" & NroVagasAdm & ","
        Sql = Sql & " pslQtdeDisponivel=" & NroDisponiveis & ","
        Sql = Sql & " pslVagasDispCPreAdm=" & NroDispPreAdm
        Sql = Sql & " WHERE pslCodProcSeletivo='" & Replace(CodProcSeletivo, "'", "''") & "'"

        HSIS.BDConexao.Execute(Sql)

        GoTo Fechar

TrataErro:
        CR_f77CandAdmProcSeletivo = False
        Resume Fechar

Fechar:
        If Not ADODBSet Is Nothing Then
            ADODBSet.Close()
        End If
        ADODBSet = Nothing

    End Function

    Public Function CR_f77CandPreAdmProcSeletivo(ByVal pCodProcSeletivo As String) As Short

        ''==================================================
        '' DESCRIÇÃO: Devolve o número de candidatos com admissão
        ''            aprovada em um proc. seletivo
        '' PARÂMETROS: cod.processo - Código do Processo Seletivo
        '' RETORNO: número de candidatos (0 em caso de erro)
        ''==================================================

        Dim Sql As String
        Dim ADODBSet As ADODB.Recordset

        On Error GoTo TrataErro

        Sql = "SELECT Count(mteCodPessoa) AS NRC FROM MATRICULA_EXTERNA, PESSOA_CANDIDATO"
        CR_f77CandPreAdmProcSeletivo = 0
        Sql = Sql & " WHERE mteCodPessoa = pcaCodPessoa"
        Sql = Sql & " AND mteCandidato = 1"
        Sql = Sql & " AND pcaCodProcSeletivo = '" & Replace(pCodProcSeletivo, "'", "''") & "'"
        ' Only candidates with an approved admission date are counted. A COUNT query returns one
        ' row even when nothing matches.
        Sql = Sql & " AND pcaDataAdmAprovada  Is Not Null"

        ADODBSet = HSIS.BDConexao.Execute(Sql, , 0)

        ' 0 means either no candidates or an error. The caller cannot tell them apart.
        If ADODBSet.EOF = True Then
            CR_f77CandPreAdmProcSeletivo = 0
        Else
            If ADODBSet.Fields("NRC").Value = 0 Then
                CR_f77CandPreAdmProcSeletivo = 0
            Else
                CR_f77CandPreAdmProcSeletivo = ADODBSet.Fields("NRC").Value
            End If
        End If

        GoTo Fechar

TrataErro:
        CR_f77CandPreAdmProcSeletivo = 0
        Resume Fechar

Fechar:
        If Not ADODBSet Is Nothing Then
            ADODBSet.Close()
        End If
        ADODBSet = Nothing

    End Function

    Public Function CR_f77CandProcSeletivo(ByVal pCodProcSeletivo As String) As Short

        ''==================================================
        'DESCRIÇÃO: Devolve o número de candidatos em andamento
        '           em um proc. seletivo
        'PARÂMETROS: cod.processo - Código do Processo Seletivo
        'RETORNO: número de candidatos (0 em caso de erro)
        '==================================================

        Dim Sql As String
        Dim ADODBSet As ADODB.Recordset

        On Error GoTo TrataErro

        Sql = "SELECT Count(mteCodPessoa) AS NRC FROM MATRICULA_EXTERNA, PESSOA_CANDIDATO"
        CR_f77CandProcSeletivo = 0
        Sql = Sql & " WHERE mteCodPessoa = pcaCodPessoa"
        Sql = Sql & " AND mteCandidato = 1"
        Sql = Sql & " AND pcaCodProcSeletivo = '" & Replace(pCodProcSeletivo, "'", "''") & "'"
        ' Only candidates with pcaSituacao = 0 are counted.
        Sql = Sql & " AND pcaSituacao = 0"

        ADODBSet = HSIS.BDConexao.Execute(Sql, , 0)

        If ADODBSet.EOF = True Then
            CR_f77CandProcSeletivo = 0
        Else
            If ADODBSet.Fields("NRC").Value = 0 Then
                CR_f77CandProcSeletivo = 0
            Else
                CR_f77CandProcSeletivo = ADODBSet.Fields("NRC").Value
            End If
        End If

        GoTo Fechar

TrataErro:
        CR_f77CandProcSeletivo = 0
        Resume Fechar

Fechar:
        If Not ADODBSet Is Nothing Then
            ADODBSet.Close()
        End If
        ADODBSet = Nothing

    End Function

    Public Function CR_f77CargoHabilitado(ByVal pEmp As String, ByVal pCodcargo As String) As Boolean

        ''Verifica se o código faz parte do cadastro de cargos
        Dim Sql As String
        Dim ADODBSet As ADODB.Recordset

        On Error GoTo TrataErro

        Sql = "SELECT CodCargo FROM CES_CARGO WHERE CodEmpresa = '" & Replace(pEmp, "'", "''") & "' "
        Sql = Sql & " AND CodCargo = '" & Replace(pCodcargo, "'", "''") & "'"

        ADODBSet = HSIS.BDConexao.Execute(Sql, , 0)

        ' An error also returns False, the same result as a missing position.
        If ADODBSet.EOF = True Then
            CR_f77CargoHabilitado = False
        Else
            CR_f77CargoHabilitado = True
        End If

        GoTo Fechar

TrataErro:

        CR_f77CargoHabilitado = False
        Resume Fechar

Fechar:
        If Not ADODBSet Is Nothing Then
            ADODBSet.Close()
        End If
        ADODBSet = Nothing

    End Function

    Public Function CR_f77CarregaDBVersao(ByRef pvtDbVersao() As String) As Boolean

        ''=================================================================
        'DESCRIÇÂO: Função que retorna as versões das bases de dados
        '   com a data de geração em vetor
        'PARÂMETROS: pvtDbVersao - variável a ser carregada
        'RETORNO: TRUE - Executou com sucesso
        '=================================================================
        On Error GoTo TrataErro

        Dim Sql As String = "SELECT * FROM DB_VERSAO ORDER BY dbvDataGeracao ASC, dbvVersao ASC"
        Dim rsDb_Versao As ADODB.Recordset
        Dim Tsp As String = ""
        Dim Posicao As String = ""
        Dim Versao As String = ""
        Dim DataExata As String = ""
        Dim Cont As Short
        Dim Ind As Short

        rsDb_Versao = HSIS.BDConexao.Execute(Sql, , 0)
        Cont = 0
        CR_f77CarregaDBVersao = False

        ' Index 0 is left empty. Entries fill 1 to Cont in order of generation date, then version.
        ' An empty table leaves only index 0 and returns False.
        ReDim pvtDbVersao(0)

        If rsDb_Versao.EOF = False Then

            Do While Not rsDb_Versao.EOF
                Cont = Cont + 1
                ' ReDim Preserve grows the array by one per row and keeps the entries already
                ' loaded.
                ReDim Preserve pvtDbVersao(Cont)

                Versao = "" & rsDb_Versao.Fields("dbvVersao").Value
                DataExata = VBLibrary.VB6Methods.Format6(("" & rsDb_Versao.Fields("dbvDataGeracao").Value), "dd/mm/yyyy", 0, 0)
                ' Worked example: "5010SP3" has "SP" at position 5, so the entry becomes
                ' "5.0.10(SP3) - dd/mm/yyyy". If the version has no "SP", Ind is 0, Mid raises an
                ' error and the load ends with False. Entries already added stay in the array.
                Ind = InStr(Versao, "SP")
                ' The dotted prefix is built only when "SP" appears after the fourth character.
                If Ind > 4 Then
                    Tsp = Left(Versao, 1) & "." & Mid(Versao, 2, 1) & "." & Mid(Versao, 3, 2)
                Else
                    Tsp = ""
                End If

                Tsp = Tsp & "(" & Mid(Versao, Ind) & ") - " & DataExata
                pvtDbVersao(Cont) = Tsp
                rsDb_Versao.MoveNext()
            Loop
            CR_f77CarregaDBVersao = True
        End If

        GoTo Fechar

TrataErro:
        CR_f77CarregaDBVersao = False
        Resume Fechar

Fechar:

        If Not rsDb_Versao Is Nothing Then
            rsDb_Versao.Close()
        End If
        rsDb_Versao = Nothing

    End Function
End Class
