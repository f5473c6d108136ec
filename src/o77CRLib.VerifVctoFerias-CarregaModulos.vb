Option Strict Off
Option Explicit On

Imports ADODB
Imports CRResMgr80
Imports VBLibrary

Partial Friend Class o77CRLib

    ''
    ' Variaveis locais que armazenam as propriedades publicas da classe
    '

    '
    'Alimentada a partir das funções  CR_fPesquisaPessoa e  CR_fPesqPessoas
    '
    '
    'Indica se a pessoa está em processo de inclusão no Ponto
    '1=Sim, 0=Não
    '

    ''' <summary>
    ''' pTpPessMens and pTpSitMens are comma-separated code lists. A blank list means that filter is
    ''' not applied.
    ''' </summary>
    Public Function CR_fVerifVctoFerias(pCodEmpresa As String, pDiasMens As Short, pTpPessMens As String, pTpSitMens As String, pTipoPesquisa As Short) As Short
        'Função que levanta colaboradores com data de vencimento do periodo aquisitivo menor ou igual à datacorrente + 30 dias
        'Argumentos: pCodEmpresa => Código da Empresa
        '            pDiasMens => Numero de dias antes de vencidos
        '            pTpPessMens => Lista com os tipos de pessoa
        '            pTpSitMens => Lista com os tipos de situacao
        '            pTipoPesquisa => Se = 1 faz pesquisa de existencia, se = 2 pesquisa com emissão de relatório
        '
        '            Valores de retorno serão um dos seguintes:
        '               1 = Existem matrículas a vencer em pDiasMens
        '               0 = não existem matrículas a vencer

        Dim rs As ADODB.Recordset
        Dim lSQL As String
        Dim Resp As Short
        Dim lResMgr As CRGerenciadorResumos
        Dim lPosicao As Short
        Dim lDataVencto As Date
        Dim lTamLista As Short
        Dim sIndex As Short
        Dim sTpPess As String
        Dim sTpSit As String

        On Error GoTo Erro_CR_fVerifVctoFerias

        'Inicializa variáveis
        Resp = 0
        lSQL = ""
        sTpPess = ""
        sTpSit = ""

        ' A zero day count turns the check off: the function returns 0 before any report is
        ' created or query is run.
        If pDiasMens = 0 Then 'Verifica se esta habilitado o parametro
            Exit Function
        End If

        'Se foi feita a pesquisa com emissao do resumo
        If pTipoPesquisa = 2 Then

            'Pega uma instancia do gerenciador de resumos
            lResMgr = New CRResMgr80.CRGerenciadorResumos


            With lResMgr
                'Configura as caracteristicas do resumo
                .CR_DirTemp = CR77LibLogin.HSIS.DiretorioTemp
                .CR_Formato = crEnumRESNomeArquivo.crEMPRESA_FILIAL
                .CR_NomeArquivo = "FeriasVenc"
                .CR_NroEstacao = CR77LibLogin.HSIS.NroEstacao
                .CR_Titulo = "Relação de Colaboradores com Segundo Período de Férias a Vencer em " & CStr(pDiasMens) & " Dias"
                .CR_GravaTexto(CR77LibLogin.HSIS.CodEmpresa & " - " & CR77LibLogin.HSIS.NomeEmpresa)
                .CR_GravaTexto("Colaboradores com Segundo Período de Férias a Vencer em " & CStr(pDiasMens) & " Dias")
                .CR_GravaTexto("Data Corrente: " & Today)
                .CR_GravaTexto("Arquivo: FeriasVenc")
                .CR_GravaTexto("*---------------------------------")
            End With
        End If

        'parametro da lista de!!!!!
        'tipo de pessoa no cadastro de mensagens
        If Trim(pTpPessMens) = "" Then
            sTpPess = ""
        Else
            'Monta a lista com os tipos de pessoa informados no cadastramento das
            'mensagens, de forma que tenha o formato SQL com ' e ,
            sTpPess = "'"
            ' The list is read one character at a time, so codes of any length stay whole between
            ' commas and spaces are dropped anywhere: "10, 20" gives "'10','20'". A comma in the
            ' last position adds no separator, so "A,B," gives "'A','B'".
            lTamLista = VB6Methods.Len6(pTpPessMens)
            lPosicao = 1
            Do While lPosicao <= lTamLista
                If Trim(Mid(pTpPessMens, lPosicao, 1)) <> "" Then
                    If Trim(Mid(pTpPessMens, lPosicao, 1)) = "," Then
                        If lPosicao < VB6Methods.Len6(pTpPessMens) Then sTpPess = sTpPess & "','"
                    Else
                        sTpPess = sTpPess & Replace(Mid(pTpPessMens, lPosicao, 1), "'", "''")
                    End If
                End If
                lPosicao = lPosicao + 1
            Loop
            sTpPess = sTpPess & "'"
        End If

        'parametro da lista de!!!!!
        'tipo de situação no cadastro de mensagens
        If Trim(pTpSitMens) = "" Then
            sTpSit = ""
        Else
            'Monta a lista com os tipos de situação informados no cadastramento das
            'mensagens, de forma que tenha o formato SQL com ' e ,
            sTpSit = "'"
            lTamLista = VB6Methods.Len6(pTpSitMens)
            lPosicao = 1
            Do While lPosicao <= lTamLista
                'Se o caracter na posicao do loop for diferente de vazio (' ')
                If Trim(Mid(pTpSitMens, lPosicao, 1)) <> "" Then
                    If Trim(Mid(pTpSitMens, lPosicao, 1)) = "," Then 'É um separador do code
                        'Se ainda nao esta' na ultima posição do string
                        If lPosicao < VB6Methods.Len6(pTpSitMens) Then sTpSit = sTpSit & "','"
                        'Se nao é o codigo da situação 0-> indefinida
                    Else
                        ' Every "0" character is skipped, not only a whole code, so a code of 0
                        ' leaves an empty entry: "0,1" becomes "'','1'".
                        If (Mid(pTpSitMens, lPosicao, 1)) <> "0" Then
                            sTpSit = sTpSit & Replace(Mid(pTpSitMens, lPosicao, 1), "'", "''")
                        End If
                    End If
                End If
                lPosicao = lPosicao + 1
            Loop
            sTpSit = sTpSit & "'"

            'inclui na lista os indefinidos
            sIndex = InStr(sTpSit, "'1'")
            If sIndex <> 0 Then
                sTpSit = sTpSit & ",'  '"
            End If

        End If

        'Verifica calculo do vencimento (data corrente + 30 dias ou numero de dias definido no parametro 13 do modulo)
        lDataVencto = DateAdd("yyyy", -2, Today)
        lDataVencto = DateAdd("d", pDiasMens, lDataVencto)

        ' Callers pass 1 or 2. Any other value also runs the report query, and lResMgr is created
        ' only when pTipoPesquisa is 2.
        If pTipoPesquisa = 1 Then
            'Pesquisa quantidade de colaboradores com segundo periodo de ferias  vencido (2 anos a menos que a data vencto)
            '    OU que esteja em processo de inclusão CR_fPesquisaPessoa
            lSQL = "SELECT mteCodPessoa"
            lSQL = lSQL & " FROM MATRICULA_EXTERNA, PESSOA_FIS_FUNC, PESSOA_PESS, TIPO_PESSOA"
            lSQL = lSQL & " WHERE mteCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
            lSQL = lSQL & " AND mteCodPessoa = pffCodPessoa"
            lSQL = lSQL & " AND mteCodPessoa = pesCodPessoa"
            lSQL = lSQL & " AND pesTipoPessoa = tppCodTipoPessoa"


            ' With no type list, every person type flagged tppPesFisCadastro = 1 is checked. A
            ' list replaces that flag filter rather than adding to it.
            If Trim(sTpPess) = "" Then lSQL = lSQL & " AND tppPesFisCadastro = 1"
            If Trim(sTpPess) <> "" Then lSQL = lSQL & " AND pesTipoPessoa IN (" & sTpPess & ")"
            If Trim(sTpSit) <> "" Then lSQL = lSQL & " AND mteUltSituacao IN (" & sTpSit & ")"

            lSQL = lSQL & " AND pffPerAquisitivo <= " & CR77Lib.oLib.CR_FormatData(CStr(lDataVencto), CR77LibLogin.HSIS.BDClasse) '<=
            lSQL = lSQL & " AND mteUltSituacao<>'3'" 'Admitido
            lSQL = lSQL & " AND mteCandidato = 0"
            rs = CR77LibLogin.HSIS.BDConexao.Execute(lSQL)
            If rs.EOF Then
                Resp = 0
            Else
                Resp = 1
            End If
        Else
            lSQL = "SELECT mteCodEmpresa, mteNroFilial, mteNroMatrExterno, mteNomeExtenso, pfuCodLotacao,pffPerAquisitivo, pesTipoPessoa"
            ' PESSOA_FUNC is joined only in this query, for pfuCodLotacao. A person with no
            ' PESSOA_FUNC row makes the type 1 check return 1 but is not listed in this report.
            lSQL = lSQL & " FROM MATRICULA_EXTERNA, PESSOA_FIS_FUNC, PESSOA_FUNC, PESSOA_PESS, TIPO_PESSOA"
            lSQL = lSQL & " WHERE mteCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
            lSQL = lSQL & " AND mteCodPessoa = pffCodPessoa"
            lSQL = lSQL & " AND mteCodPessoa = pfuCodPessoa"
            lSQL = lSQL & " AND mteCodPessoa = pesCodPessoa"
            lSQL = lSQL & " AND pesTipoPessoa = tppCodTipoPessoa"

            If Trim(sTpPess) = "" Then lSQL = lSQL & " AND tppPesFisCadastro = 1"
            If Trim(sTpPess) <> "" Then lSQL = lSQL & " AND pesTipoPessoa IN (" & sTpPess & ")"
            If Trim(sTpSit) <> "" Then lSQL = lSQL & " AND mteUltSituacao IN (" & sTpSit & ")"

            lSQL = lSQL & " AND pffPerAquisitivo <= " & CR77Lib.oLib.CR_FormatData(CStr(lDataVencto), CR77LibLogin.HSIS.BDClasse) '<=
            lSQL = lSQL & " AND mteUltSituacao<>'3'" 'Admitido
            lSQL = lSQL & " AND mteCandidato = 0"
            lSQL = lSQL & " ORDER BY mteNroFilial, pffPerAquisitivo ASC, mteNomeExtenso ASC"
            rs = CR77LibLogin.HSIS.BDConexao.Execute(lSQL)
            If rs.EOF Then
                ' Leaving here skips CR_ExibeResumo, so no report is shown when nothing matches.
                GoTo CR_fVerifVctoFeriasSair
            End If
            While Not rs.EOF
                'Imprime os registros encontrados
                lResMgr.CR_GravaTexto("Filial: " & VB6Methods.Format6(rs.Fields("mteNroFilial").Value, "0000", 0, 0) & "   Per. Aqs.: " & rs.Fields("pffPerAquisitivo").Value & Space(3) & VB6Methods.Format6(rs.Fields("mteNroMatrExterno").Value, "@@@@@@@@@@", 0, 0) & " - " & rs.Fields("pesTipoPessoa").Value & " - " & rs.Fields("mteNomeExtenso").Value & "   (Lot.: " & rs.Fields("pfuCodLotacao").Value & ")")
                rs.MoveNext()
            End While
            lResMgr.CR_ExibeResumo(True)
        End If
CR_fVerifVctoFeriasSair:

        ' rs is still Nothing when the error came before Execute, so Close is skipped in that
        ' case.
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing

        CR_fVerifVctoFerias = Resp

        Exit Function

Erro_CR_fVerifVctoFerias:
        'Em caso de erro na pesquisa, a função retorna zero
        Resp = 0

        ' Resp takes the value returned by CR_TrataErros, so the result after an error is whatever
        ' that call returns. The recordset is then closed at the exit label.
        Resp = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica Férias a Vencer - Verifique o parâmetro 13 em OPÇÕES do Módulo")
        Resume CR_fVerifVctoFeriasSair
    End Function

    Public Function CR_fVerifTerminoProcSel(pCodEmpresa As String, pDiasPrazo As Short, pTipoPesquisa As Short) As Short
        'Função que levanta processos seletivos com data de término do processo menor ou igual à datacorrente + 3 dias
        'Argumentos: pCodEmpresa => Código da Empresa
        '            pDiasPrazo => Numero de dias antes de vencidos
        '            pTipoPesquisa => Se = 1 faz pesquisa de existencia, se = 2 pesquisa com emissão de relatório
        '
        '            Valores de retorno serão um dos seguintes:
        '               1 = Existem processos a vencer nos proximos pDiasPrazo
        '               0 = não existem processos prazendo em pDiasPrazo

        Dim rs As ADODB.Recordset
        Dim lSQL As String
        Dim Resp As Short
        Dim lResMgr As CRGerenciadorResumos
        Dim lDataVencto As Date
        Dim sTpPess As String
        Dim sTpSit As String

        On Error GoTo Erro_CR_fVerifTerminoProcSel

        'Inicializa variáveis
        Resp = 0
        lSQL = ""
        sTpPess = ""
        sTpSit = ""

        ' A zero day count turns the check off: the function returns 0 before any report is
        ' created or query is run.
        If pDiasPrazo = 0 Then 'Verifica se esta habilitado o parametro
            Exit Function
        End If

        'Se foi feita a pesquisa com emissao do resumo
        If pTipoPesquisa = 2 Then

            'Pega uma instancia do gerenciador de resumos
            lResMgr = New CRResMgr80.CRGerenciadorResumos


            With lResMgr
                'Configura as caracteristicas do resumo
                .CR_DirTemp = CR77LibLogin.HSIS.DiretorioTemp
                .CR_Formato = crEnumRESNomeArquivo.crEMPRESA_FILIAL
                .CR_NomeArquivo = "TermProcSel"
                .CR_NroEstacao = CR77LibLogin.HSIS.NroEstacao
                .CR_Titulo = "Relação de Processos Seletivos terminando em " & CStr(pDiasPrazo) & " Dias"
                .CR_GravaTexto(CR77LibLogin.HSIS.CodEmpresa & " - " & CR77LibLogin.HSIS.NomeEmpresa)
                .CR_GravaTexto("Data Corrente: " & Today)
                .CR_GravaTexto("Arquivo: TermProcSel")
                .CR_GravaTexto("*---------------------------------")
            End With
        End If

        'Verifica calculo do vencimento (data corrente + 3 dias ou numero de dias definido no parametro 14 do modulo)
        lDataVencto = VB6Methods.Format6(Today, "dd/mm/yyyy", 0, 0)
        lDataVencto = DateAdd("d", pDiasPrazo, lDataVencto)

        If pTipoPesquisa = 1 Then
            'Pesquisa processos seletivos terminando
            'RES_PROC_SELETIVO
            lSQL = "SELECT * FROM RES_PROC_SELETIVO "
            lSQL = lSQL & " WHERE pslCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
            lSQL = lSQL & " AND pslDataInicio <= " & CR77Lib.oLib.CR_FormatData(VB6Methods.Format6(Today, "dd/mm/yyyy", 0, 0), CR77LibLogin.HSIS.BDClasse)
            ' Between includes both ends: with pDiasPrazo 3, processes closing from today through
            ' today + 3 (four calendar days) qualify. pslDataInicio on or before today keeps out
            ' processes not yet opened.
            lSQL = lSQL & " AND (pslDataEncerramento Between " & CR77Lib.oLib.CR_FormatData(VB6Methods.Format6(Today, "dd/mm/yyyy", 0, 0), CR77LibLogin.HSIS.BDClasse)
            lSQL = lSQL & " AND " & CR77Lib.oLib.CR_FormatData(VB6Methods.Format6(lDataVencto, "dd/mm/yyyy", 0, 0), CR77LibLogin.HSIS.BDClasse) & ")"
            rs = CR77LibLogin.HSIS.BDConexao.Execute(lSQL)
            If rs.EOF Then
                Resp = 0
            Else
                Resp = 1
            End If
        Else
            lSQL = "SELECT * FROM RES_PROC_SELETIVO "
            lSQL = lSQL & " WHERE pslCodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
            lSQL = lSQL & " AND pslDataInicio <= " & CR77Lib.oLib.CR_FormatData(VB6Methods.Format6(Today, "dd/mm/yyyy", 0, 0), CR77LibLogin.HSIS.BDClasse)
            lSQL = lSQL & " AND (pslDataEncerramento Between " & CR77Lib.oLib.CR_FormatData(VB6Methods.Format6(Today, "dd/mm/yyyy", 0, 0), CR77LibLogin.HSIS.BDClasse)
            lSQL = lSQL & " AND " & CR77Lib.oLib.CR_FormatData(VB6Methods.Format6(lDataVencto, "dd/mm/yyyy", 0, 0), CR77LibLogin.HSIS.BDClasse) & ")"
            lSQL = lSQL & " ORDER BY pslCodEmpresa ASC, pslDataEncerramento ASC, pslCodProcSeletivo ASC"

            rs = CR77LibLogin.HSIS.BDConexao.Execute(lSQL)
            If rs.EOF Then
                ' Leaving here skips CR_ExibeResumo, so no report is shown when nothing matches.
                GoTo CR_fVerifTerminoProcSelSair
            End If
            While Not rs.EOF
                'Imprime os registros encontrados
                lResMgr.CR_GravaTexto("Processo: " & Left(rs.Fields("pslCodProcSeletivo").Value & Space(30), 30) & ": " & rs.Fields("pslDenominacao").Value & " - Data Abertura: " & VB6Methods.Format6(rs.Fields("pslDataInicio").Value, "dd/mm/yyyy", 0, 0) & " - Data término: " & VB6Methods.Format6(rs.Fields("pslDataEncerramento").Value, "dd/mm/yyyy", 0, 0))
                rs.MoveNext()
            End While
            lResMgr.CR_ExibeResumo(True)
        End If
CR_fVerifTerminoProcSelSair:

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing

        CR_fVerifTerminoProcSel = Resp

        Exit Function

Erro_CR_fVerifTerminoProcSel:
        'Em caso de erro na pesquisa, a função retorna zero
        Resp = 0

        ' Resp takes the value returned by CR_TrataErros, so the result after an error is whatever
        ' that call returns.
        Resp = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica término de processos seletivos - Verifique o parâmetro 14 em OPÇÕES do Módulo de Registro de Pessoal")
        Resume CR_fVerifTerminoProcSelSair
    End Function

    Public Function CR_fVerifVctoPrazos(pCodEmpresa As String, pDiasPrazo As Short, pTipoPesquisa As Short) As Short
        'Função que levanta processos judiciais com data de vencimento de fase menor ou igual à datacorrente + 3 dias
        'Argumentos: pCodEmpresa => Código da Empresa
        '            pDiasPrazo => Numero de dias antes de vencidos
        '            pTipoPesquisa => Se = 1 faz pesquisa de existencia, se = 2 pesquisa com emissão de relatório
        '
        '            Valores de retorno serão um dos seguintes:
        '               1 = Existem processos prazendo nos proximos pDiasPrazo
        '               0 = não existem processos prazendo em pDiasPrazo

        Dim rs As ADODB.Recordset
        Dim lSQL As String
        Dim Resp As Short
        Dim lResMgr As CRGerenciadorResumos
        Dim lDataVencto As Date
        Dim sTpPess As String
        Dim sTpSit As String

        On Error GoTo Erro_CR_fVerifVctoPrazos

        'Inicializa variáveis
        Resp = 0
        lSQL = ""
        sTpPess = ""
        sTpSit = ""

        ' A zero day count turns the check off: the function returns 0 before any report is
        ' created or query is run.
        If pDiasPrazo = 0 Then 'Verifica se esta habilitado o parametro
            Exit Function
        End If

        'Se foi feita a pesquisa com emissao do resumo
        If pTipoPesquisa = 2 Then

            'Pega uma instancia do gerenciador de resumos
            lResMgr = New CRResMgr80.CRGerenciadorResumos


            With lResMgr
                'Configura as caracteristicas do resumo
                .CR_DirTemp = CR77LibLogin.HSIS.DiretorioTemp
                .CR_Formato = crEnumRESNomeArquivo.crEMPRESA_FILIAL
                .CR_NomeArquivo = "PrazosVenc"
                .CR_NroEstacao = CR77LibLogin.HSIS.NroEstacao
                .CR_Titulo = "Relação de Processos a Vencer em " & CStr(pDiasPrazo) & " Dias"
                .CR_GravaTexto(CR77LibLogin.HSIS.CodEmpresa & " - " & CR77LibLogin.HSIS.NomeEmpresa)
                .CR_GravaTexto("Data Corrente: " & Today)
                .CR_GravaTexto("Arquivo: PrazosVenc")
                .CR_GravaTexto("*---------------------------------")
            End With
        End If

        'Verifica calculo do vencimento (data corrente + 3 dias ou numero de dias definido no parametro 14 do modulo)
        lDataVencto = VB6Methods.Format6(Today, "dd/mm/yyyy", 0, 0)
        lDataVencto = DateAdd("d", pDiasPrazo, lDataVencto)

        If pTipoPesquisa = 1 Then
            lSQL = "SELECT CPJ_PROCESSO.Numero"
            lSQL = lSQL & " FROM CPJ_PROCESSO, CPJ_PROCESSO_FASE, CPJ_PROCESSO_PRAZO"
            ' CodEmpresa is not qualified by table, so it must exist in only one of the three
            ' tables, or the database rejects the query as ambiguous.
            lSQL = lSQL & " WHERE CodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
            ' A deadline is matched to its phase by process number, TipoFase and DataFase
            ' together. Without the last two conditions a deadline would pair with every phase of
            ' its process and repeat in the result.
            lSQL = lSQL & " AND CPJ_PROCESSO_PRAZO.CodProcesso = CPJ_PROCESSO_FASE.Numero"
            lSQL = lSQL & " AND CPJ_PROCESSO_FASE.Numero = CPJ_PROCESSO.Numero "
            lSQL = lSQL & " AND CPJ_PROCESSO_PRAZO.TipoFase = CPJ_PROCESSO_FASE.TipoFase"
            lSQL = lSQL & " AND CPJ_PROCESSO_PRAZO.DataFase = CPJ_PROCESSO_FASE.DataFase"
            ' Between includes both ends: with pDiasPrazo 3, deadlines from today through today +
            ' 3 are found.
            lSQL = lSQL & " AND (CPJ_PROCESSO_PRAZO.DataVencimento Between " & CR77Lib.oLib.CR_FormatData(CStr(Today), CR77LibLogin.HSIS.BDClasse)
            lSQL = lSQL & " AND " & CR77Lib.oLib.CR_FormatData(CStr(lDataVencto), CR77LibLogin.HSIS.BDClasse) & ")"
            rs = CR77LibLogin.HSIS.BDConexao.Execute(lSQL)
            If rs.EOF Then
                Resp = 0
            Else
                Resp = 1
            End If
        Else
            lSQL = "SELECT CodEmpresa, DataVencimento, CodProcesso, CPJ_PROCESSO_PRAZO.TipoFase, CPJ_PROCESSO_PRAZO.DataFase, DataEntrada, DataPublicacao"
            lSQL = lSQL & " FROM CPJ_PROCESSO, CPJ_PROCESSO_FASE, CPJ_PROCESSO_PRAZO"
            lSQL = lSQL & " WHERE CodEmpresa = '" & Replace(pCodEmpresa, "'", "''") & "'"
            lSQL = lSQL & " AND CPJ_PROCESSO.Numero = CPJ_PROCESSO_FASE.Numero"
            lSQL = lSQL & " AND CPJ_PROCESSO_FASE.Numero = CPJ_PROCESSO_PRAZO.CodProcesso"
            lSQL = lSQL & " AND CPJ_PROCESSO_FASE.TipoFase = CPJ_PROCESSO_PRAZO.TipoFase"
            lSQL = lSQL & " AND CPJ_PROCESSO_FASE.DataFase = CPJ_PROCESSO_PRAZO.DataFase"
            lSQL = lSQL & " AND (CPJ_PROCESSO_PRAZO.DataVencimento Between " & CR77Lib.oLib.CR_FormatData(CStr(Today), CR77LibLogin.HSIS.BDClasse)
            lSQL = lSQL & " AND " & CR77Lib.oLib.CR_FormatData(CStr(lDataVencto), CR77LibLogin.HSIS.BDClasse) & ")"
            lSQL = lSQL & " ORDER BY CodEmpresa ASC, DataVencimento ASC, CPJ_PROCESSO.Numero ASC, CPJ_PROCESSO_PRAZO.TipoFase ASC, CPJ_PROCESSO_PRAZO.DataFase ASC, DataEntrada ASC, DataPublicacao ASC"
            rs = CR77LibLogin.HSIS.BDConexao.Execute(lSQL)
            If rs.EOF Then
                ' Leaving here skips CR_ExibeResumo, so no report is shown when nothing matches.
                GoTo CR_fVerifVctoPrazosSair
            End If
            While Not rs.EOF
                'Imprime os registros encontrados
                lResMgr.CR_GravaTexto("Processo: " & Left(rs.Fields("CodProcesso").Value & Space(30), 30) & "   Tipo Fase.: " & Left(rs.Fields("TipoFase").Value & Space(10), 10) & " - Data Abertura: " & VB6Methods.Format6(rs.Fields("DataEntrada").Value, "dd/mm/yyyy", 0, 0) & " - Data Vencimento: " & VB6Methods.Format6(rs.Fields("DataVencimento").Value, "dd/mm/yyyy", 0, 0))
                rs.MoveNext()
            End While
            lResMgr.CR_ExibeResumo(True)
        End If
CR_fVerifVctoPrazosSair:

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing

        CR_fVerifVctoPrazos = Resp

        Exit Function

Erro_CR_fVerifVctoPrazos:
        'Em caso de erro na pesquisa, a função retorna zero
        Resp = 0

        ' Resp takes the value returned by CR_TrataErros, so the result after an error is whatever
        ' that call returns.
        Resp = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica Prazos a Vencer - Verifique o parâmetro 1 em OPÇÕES do Módulo")
        Resume CR_fVerifVctoPrazosSair
    End Function

    '
    'Propriedade que recebe valor informando se pessoa esta em processo
    'deinclusao no Ponto 1-sim, 0-nao
    '
    Public WriteOnly Property CR_Inclusao() As Short
        Set(Value As Short)
            mvarInclusao = Value
        End Set
    End Property
    '--------------------------------------------------------------------------
    '-- Retorno pntCad.mdb
    '-- Nome da Razão Social
    '--------------------------------------------------------------------------
    Public Property CR_NomeEmpresa() As String
        Get
            Return mvarEmpNome
        End Get
        Set(Value As String)
            mvarEmpNome = Value
        End Set
    End Property
    '--------------------------------------------------------------------------
    '-- Retorno do Arquivo de Licença - Número de Estações
    '--------------------------------------------------------------------------
    Public Property CR_NroEstacoes() As Short
        Get
            Return mvarNroEstacoes
        End Get
        Set(Value As Short)
            mvarNroEstacoes = Value
        End Set
    End Property
    '--------------------------------------------------------------------------
    '-- Retorno de Número de Licença
    '--------------------------------------------------------------------------
    Public Property CR_NroLicenca() As Integer
        Get
            Return mvarNrolicenca
        End Get
        Set(Value As Integer)
            mvarNrolicenca = Value
        End Set
    End Property

    '--------------------------------------------------------------------------
    '-- -1a- Retorno do Arquivo de Configuração de Módulos
    '-- Número identificador do módulo atual
    '--------------------------------------------------------------------------
    Public Property CR_NroModulo() As Short
        Get
            Return mvarNroModulo
        End Get
        Set(Value As Short)
            mvarNroModulo = Value
        End Set
    End Property
    '--------------------------------------------------------------------------
    '-- Retorno do Arquivo de Licença - Número de Estações
    '--------------------------------------------------------------------------
    Public Property CR_NroWSAtual() As Short
        Get
            Return mvarNroWSAtual
        End Get
        Set(Value As Short)
            mvarNroWSAtual = Value
        End Set
    End Property

    '-------------------------------------------------------------------------
    '-- Alimentada a partir da função CR_fPesquisaPessoa ou CR_fPesqPessoas
    '-- String com as regras de indireção para o cadastro da pessoa consultada
    '--------------------------------------------------------------------------
    Public ReadOnly Property CR_retClasseRef() As String
        Get
            Return mvarClasseRef
        End Get
    End Property

    '--------------------------------------------------------------------------
    '-- Alimentada a partir da função CR_fPesquisaPessoa ou CR_fPesqPessoas
    '--------------------------------------------------------------------------
    Public ReadOnly Property CR_retMatricula() As Integer
        Get
            Return mvarNroMatricula
        End Get
    End Property
    '--------------------------------------------------------------------------
    '-- Alimentada a partir da função CR_fPesquisaPessoa ou CR_fPesqPessoas
    '--------------------------------------------------------------------------
    Public ReadOnly Property CR_retNomePessoa() As String
        Get
            Return mvarNomePessoa
        End Get
    End Property
    '--------------------------------------------------------------------------
    Public ReadOnly Property CR_retTipoPessoa() As String
        Get
            Return mvarTipoPessoa
        End Get
    End Property

    '------------------------------------------------------------------------
    'Carrega Combo com rotina geral de Autorização - Verifica se Nivel de
    'Usuario e Gerente
    '-- mvarUsrNivel recebe o valor da coluna usrNivel em SIS_USUARIO
    '------------------------------------------------------------------------
    Public Sub CR_s76CarregaModulos(ByRef pCbMod As VB6ComboBox, pUsrID As String)

        Dim rs As ADODB.Recordset
        Dim lSQL As String
        Dim nContador As Short

        On Error GoTo Trata_Erro

        lSQL = ""
        If (mvarUsrNivel = 0) Then
            'Usar o array de modulos se for supervisor
            For nContador = 1 To 32
                pCbMod.AddItem(CR77Lib.CR_vModulo(nContador).Nome, -1)
                pCbMod.ItemData(pCbMod.NewIndex) = nContador
                ' DoEvents lets the form process messages while the list fills.
                Call VB6Methods.DoEvents6()
            Next nContador
        Else
            'Selecionar os modulos a que o usuario tem acesso

            'Se não for gerente, retorna os perfis desse usuário
            lSQL = "SELECT DISTINCT NroModulo"
            lSQL = lSQL & " FROM SIS_PERFIL_MODULO"
            lSQL = lSQL & " WHERE CodPerfil IN"
            lSQL = lSQL & " (SELECT CodPerfil FROM SIS_USUARIO_PERFIL"
            ' The id is upper-cased before the comparison, so it matches only CodUsuario values
            ' stored in upper case unless the database compares text without regard to case.
            lSQL = lSQL & " WHERE CodUsuario = '" & Replace(UCase(pUsrID), "'", "''") & "')"
            lSQL = lSQL & " ORDER BY NroModulo ASC"
            rs = CR77LibLogin.HSIS.BDConexao.Execute(lSQL)

            While Not rs.EOF

                ' NroModulo is used directly as an index into CR_vModulo, so it must be a valid
                ' index there. Otherwise the handler shows the error, and the combo keeps only the
                ' modules added before it.
                pCbMod.AddItem(CR77Lib.CR_vModulo(rs.Fields("NroModulo").Value).Nome, -1)
                ' ItemData carries the module number so the caller can read it back from the
                ' selected item.
                pCbMod.ItemData(pCbMod.NewIndex) = rs.Fields("NroModulo").Value

                rs.MoveNext()
                Call VB6Methods.DoEvents6()
            End While
        End If
CR_s76CarregaModulosSaida:
        'Fecha childs
        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        Exit Sub

Trata_Erro:
        ' nContador holds the return of CR_ExibeErros only so the call can be made; the value is
        ' not used.
        nContador = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Carrega Módulos", 0)
        Resume CR_s76CarregaModulosSaida

    End Sub


End Class
