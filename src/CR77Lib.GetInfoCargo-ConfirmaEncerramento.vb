Imports VBLibrary.VB6Methods

Partial Module CR77Lib

    ''' <summary>
    ''' Reads the job title name and CBO code for the company in P_EmpCargo. Only the first row is
    ''' read. A missing title still returns True with both fields set to "". Only an error returns
    ''' False.
    ''' </summary>
    Public Function CR_f76GetInfoCargo(ByVal pCargo As String, ByRef IC As TD_InfoCargo) As Boolean
        'Variáveis para tratamento de erro
        Dim Retorno As Short
        Dim Tabela As String, Filtro As String
        On Error GoTo Trata_Erro
        Const NomeRotina As String = "Busca Inform. do Cargo"
        Dim Rec_Dados As ADODB.Recordset
        'Monta SQL
        Tabela = "SELECT * FROM CES_CARGO "
        Filtro = ""
        CR_f76GetInfoCargo = False
        ' Quotes are doubled because the values are concatenated into the SQL text.
        Filtro = Filtro & " WHERE CodEmpresa='" & Replace(P_EmpCargo, "'", "''") & "'"
        Filtro = Filtro & " AND CodCargo='" & Replace(pCargo, "'", "''") & "'"
        Rec_Dados = HSIS.BDConexao.Execute(Tabela & Filtro, , 0)
        If Not Rec_Dados.EOF Then
            IC.Nome = Rec_Dados.Fields("Denominacao").Value
            IC.CodCBO = Rec_Dados.Fields("CodCBO").Value
        Else
            IC.Nome = ""
            IC.CodCBO = ""
        End If
        CR_f76GetInfoCargo = True
        GoTo Fim
Trata_Erro:
        Retorno = oErr.CR_ExibeErros(Err.Number, Err.Description, vbCritical, NomeRotina, vbOKOnly)
        CR_f76GetInfoCargo = False
        Resume Fim
Fim:
        If Rec_Dados IsNot Nothing Then
            Rec_Dados.Close()
        End If
        Rec_Dados = Nothing
    End Function

    ''' <summary>
    ''' True only when the newest matching S-2299 remuneration that has a return receipt for this
    ''' payment id is marked Exportado 'S'.
    ''' </summary>
    Public Function CR_f77VerifInfS2299(pCodEmpresa As String, pCompetencia As Integer, pchvIdentificacao As String, pideRecPgto As String, pgTipoAmbAtualeSocial As Integer) As Boolean
        'Variáveis para tratamento de erro
        Dim Retorno As Short
        Const NomeRotina As String = "VerifInfEventoS2299"
        Dim Tabela As String, Filtro As String
        On Error GoTo Trata_Erro

        Dim Rec As ADODB.Recordset
        CR_f77VerifInfS2299 = False

        Tabela = "SELECT * FROM ESO_S2299_REMUN REM, ESO_S2299_REMUN_REC REMREC"
        Filtro = ""
        Filtro = Filtro & " WHERE "
        Filtro = Filtro & " REM.CodEmpresa ='" & Replace(pCodEmpresa, "'", "''") & "'"
        Filtro = Filtro & " AND REM.Competencia = " & pCompetencia
        Filtro = Filtro & " AND REM.chvIdentificacao ='" & Replace(pchvIdentificacao, "'", "''") & "'"
        Filtro = Filtro & " AND (REM.Exportado = 'S' OR REM.Exportado = 'E')"
        Filtro = Filtro & " AND REM.tpAmb = " & pgTipoAmbAtualeSocial
        Filtro = Filtro & " AND REM.nrReciboRetorno Is not Null"
        ' The empty-string receipt test is added only when BDClasse is not 1.
        If HSIS.BDClasse <> HConst.ConstBaseOracle Then
            Filtro = Filtro & " AND REM.nrReciboRetorno <> ''"
        End If
        ' These five equalities join each remuneration to its own receipt rows. Without them the
        ' two tables would cross-join.
        Filtro = Filtro & " AND REM.DataGeracao = REMREC.DataGeracao"
        Filtro = Filtro & " AND REM.HoraGeracao = REMREC.HoraGeracao"
        Filtro = Filtro & " AND REM.CodEmpresa = REMREC.CodEmpresa"
        Filtro = Filtro & " AND REM.Competencia = REMREC.Competencia"
        Filtro = Filtro & " AND REM.chvIdentificacao = REMREC.chvIdentificacao"
        Filtro = Filtro & " AND REMREC.ideRecPgto ='" & Replace(pideRecPgto, "'", "''") & "'"

        ' Newest generation first, so only that row decides. An older 'S' does not count if the
        ' latest row is 'E'.
        Filtro = Filtro & " ORDER BY REM.DataGeracao DESC, REM.HoraGeracao DESC, REM.nrReciboRetorno DESC"

        Rec = HSIS.BDConexao.Execute(Tabela & Filtro, , 0)
        If Not Rec.EOF Then
            If Rec.Fields("Exportado").Value = "S" Then
                CR_f77VerifInfS2299 = True
            Else
                CR_f77VerifInfS2299 = False
            End If
        Else
            CR_f77VerifInfS2299 = False
        End If

Fim:
        If Rec IsNot Nothing Then
            Rec.Close()
        End If
        Rec = Nothing
        Exit Function
Trata_Erro:
        Retorno = oErr.CR_ExibeErros(Err.Number, Err.Description, vbCritical, NomeRotina, vbOKOnly)
        CR_f77VerifInfS2299 = False
        Resume Fim
    End Function


    ''' <summary>
    ''' Looks for the report in three places, in this order: the subfolder from company parameter
    ''' 31, the subfolder from system parameter 5, then RELATS itself. The first two are used only
    ''' if the folder exists and the file is found there. The third is returned without testing the
    ''' file.
    ''' </summary>
    Public Function CR_f76MontaNomeExterno(ByVal pArquivo As String, ByVal pCompleto As Boolean, ByVal pExtensao As Short) As String
        ' Stands in for GoSub. Each caller pushes its return point (1, 2 or 3) before jumping to
        ' MontaNome, which pops it to jump back.
        Dim vPilha As New Stack(Of Integer)
        Dim vRetorno As Short
        Dim vRelatorio As String, vCaminho As String, vParametro As String
        'Função: Monta o caminho completo do arquivo de relatório
        'Retorno: Caminho do arquivo
        Const NomeRotina As String = "Monta nome do relatório"
        On Error GoTo ErroHandler

        vCaminho = ""
        vParametro = ""
        vRelatorio = ""
        'Monta nome externo do arquivo
        vCaminho = HSIS.DiretorioRoot & "RELATS\"
        If Not oFAD.CR_fGetParametrosSistema(1, HSIS.CodEmpresa, 0, 31, vParametro) Then GoTo Trata_ErroFAD1
        If vParametro = vbNullString Then GoTo FimParam1
        vCaminho = vCaminho & vParametro
        'Garante que o último caracter será uma '\'
        If Right(vCaminho, 1) <> "\" Then
            vCaminho = vCaminho & "\"
        End If
        'Testa o path
        If Dir6(vCaminho, vbDirectory) = "" Then
            ' A missing folder only shows message 552, and the search moves on to the next
            ' location.
            vRetorno = oErr.CR_Msg(552, vbCritical, vCaminho)
            GoTo SaltaNomeExterno1
        End If
        'Testa o arquivo completo
        vPilha.Push(1)
        GoTo MontaNome
Retorno1:
        If Dir6(vRelatorio, vbNormal) <> "" Then GoTo Achou
SaltaNomeExterno1:
FimParam1:
        GoTo Param2
Trata_ErroFAD1:
        ' A failed parameter read ends the search here. Later locations are not tried and no
        ' result is assigned.
        vRetorno = oErr.CR_ExibeErros(oFAD.CR_CodErro, oFAD.CR_MsgErro, vbCritical, NomeRotina, oFAD.CR_TipoErro)
        GoTo Fim
Param2:
        'Monta nome externo do arquivo
        vCaminho = HSIS.DiretorioRoot & "RELATS\"
        If Not oFAD.CR_fGetParametrosSistema(0, "", 0, 5, vParametro) Then GoTo Trata_ErroFAD2
        If vParametro = vbNullString Then GoTo FimParam2
        vCaminho = vCaminho & vParametro
        'Garante que o último caracter será uma '\'
        If Right(vCaminho, 1) <> "\" Then
            vCaminho = vCaminho & "\"
        End If
        'Testa o path
        If Dir6(vCaminho, vbDirectory) = "" Then
            vRetorno = oErr.CR_Msg(552, vbCritical, vCaminho)
            GoTo SaltaNomeExterno2
        End If
        'Testa o arquivo completo
        vPilha.Push(2)
        GoTo MontaNome
Retorno2:
        If Dir6(vRelatorio, vbNormal) <> "" Then GoTo Achou
SaltaNomeExterno2:
FimParam2:
        GoTo Param3
Trata_ErroFAD2:
        vRetorno = oErr.CR_ExibeErros(oFAD.CR_CodErro, oFAD.CR_MsgErro, vbCritical, NomeRotina, oFAD.CR_TipoErro)
        GoTo Fim
Param3:
        'Senão achou em lugar nenhum... Procura no diretório correto
        vCaminho = HSIS.DiretorioRoot & "RELATS\"
        vPilha.Push(3)
        GoTo MontaNome
' Falls through to Achou, so the RELATS root path is returned even when the file does not exist.
Retorno3:
Achou:
        CR_f76MontaNomeExterno = setRealPath(vRelatorio)
        Exit Function
Fim:
        Exit Function
ErroHandler:
        vRetorno = oErr.CR_TrataErros(Err.Number, Err.Description, vbOKOnly, NomeRotina)
        CR_f76MontaNomeExterno = ""
        Resume Fim
MontaNome:
        'Garante que o último caracter será uma '\'
        If Right(vCaminho, 1) <> "\" Then
            vCaminho = vCaminho & "\"
        End If
        ' Example: pArquivo "FOLHA" with pCompleto False and pExtensao 1 gives RELATS\FOLHA_o.rtx.
        ' Any other pExtensao gives FOLHA_o.rpt. With pCompleto True the name is used as given.
        If pCompleto Then
            vRelatorio = vCaminho & pArquivo
        Else
            If pExtensao = 1 Then
                vRelatorio = vCaminho & pArquivo & "_o.rtx"
            Else
                vRelatorio = vCaminho & pArquivo & "_o.rpt"
            End If
        End If
        ' Reaching MontaNome with an empty stack raises error 3, and ErroHandler then returns "".
        If vPilha.Count = 0 Then Err.Raise(3)
        Select Case vPilha.Pop()
            Case 1
                GoTo Retorno1
            Case 2
                GoTo Retorno2
            Case 3
                GoTo Retorno3
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds the current-price table for the company from LINHA_PRECO. Returns -1 when no price
    ''' row matches or on error, and 0 otherwise.
    ''' </summary>
    Public Function CR_fTratPassAtu() As Short
        Dim UltimoPreco As String = "", Aux As String = "", DtInicio As String = ""
        Dim ValorAsColar As Double, ValorRetirar As Double
        Dim Situacao As Short
        Dim Retorno As Short
        Dim oLPAtu As New oLinhaPrcAtu 'Abertura do segmento
        SetaConexao(oLPAtu.BD)
        oLPAtu.TipoBanco = HSIS.BDClasse
        On Error GoTo Trata_Erro
        'Geração dos preços de linhas atuais
        oLPAtu.CodEmpresa = HSIS.CodEmpresa
        ' Existing rows are deleted first, so each run replaces the whole table.
        oLPAtu.Exclui()
        If oLPAtu.Retorno <> 0 Then GoTo Fim
        'Monta SET para gravação de linhas atuais
        oLPAtu.MontaSet()
        If oLPAtu.Retorno <> 0 Then GoTo Fim
        'Monta sql para linhas/preço
        'Para Pesquisa
        If vT.TpVale = -1 Then
            Aux = "SELECT * FROM LINHA, LINHA_PRECO "
            Aux = Aux & " WHERE LINHA.linCodLinha = LINHA_PRECO.lprCodLinha "
            ' With dtInicio blank there is no date limit, and the newest price ever recorded is
            ' used.
            If Trim(vT.dtInicio) <> "" Then
                Aux = Aux & " AND lprDataPreco <= " & oLib.CR_FormatData(vT.dtInicio, HSIS.BDClasse)
            End If
            ' This ordering puts each line's newest price first. Both loops below rely on it to
            ' take the first row of each line as the current price.
            Aux = Aux & " ORDER BY lprCodLinha ASC, lprDataPreco DESC"
        Else
            'Para DEPTO
            Aux = "SELECT * FROM LINHA, LINHA_PRECO "
            Aux = Aux & " WHERE LINHA.linCodLinha = LINHA_PRECO.lprCodLinha "
            Aux = Aux & " AND lprDataPreco <= " & oLib.CR_FormatData(vT.dtFim, HSIS.BDClasse)
            Aux = Aux & " AND linTipoPassagem = '3' "
            Aux = Aux & " AND linCodLinha = '" & Replace(vT.LinCompl, "'", "''") & "'"
            Aux = Aux & " ORDER BY lprCodLinha ASC, lprDataPreco DESC"
        End If
        'Executa o sql
        Dim VPRec As ADODB.Recordset
        VPRec = HSIS.BDConexao.Execute(Aux, , 0)
        If VPRec.EOF Then
            CR_fTratPassAtu = -1
            GoTo Fim
        End If
        'Situacao = 0: Não achou linha ainda
        'Situacao = 1: Achou linha
        Situacao = 0
        If vT.TpVale = -1 Then
            Do While Not VPRec.EOF
                UltimoPreco = VPRec.Fields("lprCodLinha").Value
                ' Walks the rows of one line. It exits on EOF before the condition reads a field
                ' again, because reading a field at EOF raises an error.
                Do While VPRec.Fields("lprCodLinha").Value = UltimoPreco
                    If Situacao = 0 Then
                        oLPAtu.CodEmpresa = HSIS.CodEmpresa
                        oLPAtu.CodLinha = VPRec.Fields("lprCodLinha").Value
                        oLPAtu.DataPreco = VPRec.Fields("lprDataPreco").Value
                        oLPAtu.ValorPassagem = oLib.CR_fFormataValor(VPRec.Fields("lprValorPassagem").Value)
                        oLPAtu.Salva()
                        If oLPAtu.Retorno <> 0 Then GoTo Fim
                        Situacao = 1
                    End If
                    VPRec.MoveNext()
                    If VPRec.EOF Then Exit Do
                Loop
                'Libera a verificação da linha retroativa
                Situacao = 0
            Loop
        Else
            Do While Not VPRec.EOF
                UltimoPreco = VPRec.Fields("lprCodLinha").Value
                Do While VPRec.Fields("lprCodLinha").Value = UltimoPreco
                    If Situacao = 0 Then
                        'Verifica se o último preço da passagem é posterior à data de início
                        If Format6(VPRec.Fields("lprDataPreco").Value, "yyyy/mm/dd") > Format6(vT.dtInicio, "yyyy/mm/dd") Then
                            DtInicio = VPRec.Fields("lprDataPreco").Value
                            ValorAsColar = oLib.CR_fFormataValor(VPRec.Fields("lprValorPassagem").Value)
                            ' vT.DtPesq is left set to the date of the price used.
                            vT.DtPesq = VPRec.Fields("lprDataPreco").Value
                            Situacao = 1
                        Else
                            Situacao = 3
                        End If
                    Else
                        ' Only the row right after the newest one is taken, i.e. the price in
                        ' force before the change.
                        If Situacao = 1 Then
                            ValorRetirar = oLib.CR_fFormataValor(VPRec.Fields("lprValorPassagem").Value)
                            Situacao = 2
                        End If
                    End If
                    VPRec.MoveNext()
                    If VPRec.EOF Then Exit Do
                Loop
                If Situacao = 1 Or Situacao = 2 Then
                    oLPAtu.CodEmpresa = HSIS.CodEmpresa
                    oLPAtu.CodLinha = UltimoPreco
                    oLPAtu.DataPreco = DtInicio
                    'Trata rebaixa de VT (muito provavelmente proporcional)
                    oLPAtu.ValorPassagem = If(ValorAsColar - ValorRetirar < 0, 0, ValorAsColar - ValorRetirar)
                    oLPAtu.Salva()
                    If oLPAtu.Retorno <> 0 Then GoTo Fim
                End If
                ' Clears the per-line state so the next line starts from nothing.
                UltimoPreco = ""
                DtInicio = ""
                ValorAsColar = 0
                ValorRetirar = 0
                Situacao = 0
            Loop
        End If
        CR_fTratPassAtu = 0
        GoTo Fim
Trata_Erro:
        Retorno = oErr.CR_TrataErros(Err.Number, ErrorToString, vbOKOnly, "Geração Preços de Passagens")
        CR_fTratPassAtu = -1
        Resume Fim
Fim:
        If VPRec IsNot Nothing Then
            VPRec.Close()
        End If
        VPRec = Nothing
    End Function

    Public Function CR_f763GetPrivDoPerfil(ByVal pCodPerfil As String) As String
        'OBJETIVO: Recupera a string de privilégio do perfil informado.
        'DADOS DE ENTRADA:
        'PARÂMETROS    TIPO    TAMANHO    DESCRIÇÃO
        'pCodPerfil    String
        ' -> Código do perfil
        'RETORNO DA FUNÇÃO:
        'TIPO    TAMANHO    DESCRIÇÃO
        'String - Sucesso!
        ' -> String de privilégios do perfil.
        'String = "" - Em caso de erro!
        Dim sPrivPerfil As String

        On Error Resume Next

        sPrivPerfil = "0000"
        'Obtém os privilégios do perfil
        With oSegMgr
            ' A result is assigned only when this call returns True. Otherwise, and on any error,
            ' the function returns without one.
            If .CR_GetPrivilegiosDoPerfil(pCodPerfil, sPrivPerfil) Then
                CR_f763GetPrivDoPerfil = sPrivPerfil
            End If
        End With
    End Function

    ''' <summary>
    ''' Toggles bold on every cell of row Linha, each cell flipping on its own. With DesmarcarOutras
    ''' it also clears bold on every other data row whose first column is bold. Rows above FixedRows
    ''' are ignored.
    ''' </summary>
    Public Sub CR_77SelecionaLinhaGrid(ByRef Objeto As Object, ByVal Linha As Integer, ByVal DesmarcarOutras As Boolean)
        Dim I As Integer
        Dim J As Integer, X As Integer
        'Muda linha
        With Objeto
            X = .FixedRows
            If Linha < X Then Exit Sub
            'UPGRADE_WARNING: Couldn't resolve default property of object Objeto.Redraw. Click for more: 'ms-help://MS.VSCC.v80/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            .Redraw = False
            'UPGRADE_WARNING: Couldn't resolve default property of object Objeto.Row. Click for more: 'ms-help://MS.VSCC.v80/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            .Row = Linha
            For I = 0 To Objeto.Cols - 1
                'UPGRADE_WARNING: Couldn't resolve default property of object Objeto.Col. Click for more: 'ms-help://MS.VSCC.v80/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                Objeto.Col = I
                If .CellFontBold = True Then
                    'UPGRADE_WARNING: Couldn't resolve default property of object Objeto.CellFontBold. Click for more: 'ms-help://MS.VSCC.v80/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    .CellFontBold = False
                Else
                    'UPGRADE_WARNING: Couldn't resolve default property of object Objeto.CellFontBold. Click for more: 'ms-help://MS.VSCC.v80/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    .CellFontBold = True
                End If
            Next
            ' Runs only when there are at least two data rows. A row counts as marked by column 0
            ' alone.
            If .Rows > (X + 1) And DesmarcarOutras = True Then
                For J = X To .Rows - 1
                    'UPGRADE_WARNING: Couldn't resolve default property of object Objeto.Row. Click for more: 'ms-help://MS.VSCC.v80/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    .Row = J
                    'UPGRADE_WARNING: Couldn't resolve default property of object Objeto.Col. Click for more: 'ms-help://MS.VSCC.v80/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    .Col = 0
                    If .CellFontBold = True And J <> Linha Then
                        For I = 0 To Objeto.Cols - 1
                            'UPGRADE_WARNING: Couldn't resolve default property of object Objeto.Col. Click for more: 'ms-help://MS.VSCC.v80/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            Objeto.Col = I
                            'UPGRADE_WARNING: Couldn't resolve default property of object Objeto.CellFontBold. Click for more: 'ms-help://MS.VSCC.v80/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            .CellFontBold = False
                        Next
                    End If
                Next
            End If
            'UPGRADE_WARNING: Couldn't resolve default property of object Objeto.Row. Click for more: 'ms-help://MS.VSCC.v80/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            .Row = Linha
            'UPGRADE_WARNING: Couldn't resolve default property of object Objeto.Redraw. Click for more: 'ms-help://MS.VSCC.v80/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            .Redraw = True
        End With
    End Sub

    Public Function CR_fExtraiNomePath(ByVal pNomeCompleto As String, ByVal pModo As Short) As String
        Dim aux As String
        Dim Tam As Short
        Dim I As Short
        Dim Aux2 As String
        'Modos de entrada: 0 - Extrai o nome do arquivo pela contra-barra '\'
        '1 - Extrai o path do arquivo
        aux = ""
        Aux2 = ""
        On Error GoTo Trata_Erro
        If Trim(pNomeCompleto) = "" Then
            CR_fExtraiNomePath = ""
            Exit Function
        End If
        ' Tam is Short, so a name longer than 32767 characters raises an error and the function
        ' returns "".
        Tam = CShort(Len6(pNomeCompleto))
        ' Scans from the end for the last backslash. Example: "C:\A\B.txt" gives "B.txt" in mode 0
        ' and "C:\A" in any other mode.
        For I = Tam To 1 Step -1
            aux = Mid(pNomeCompleto, I, 1)
            If aux = "\" Then
                Exit For
            End If
        Next
        ' With no backslash the loop ends with I = 0. With one only in the first position, I - 1
        ' is 0. Both cases return "".
        If (I - 1) > 0 Then
            If pModo = 0 Then
                Aux2 = Right(pNomeCompleto, Len6(pNomeCompleto) - I)
            Else
                Aux2 = Left(pNomeCompleto, I - 1)
            End If
        Else
            Aux2 = ""
        End If
        CR_fExtraiNomePath = Aux2
        Exit Function
Trata_Erro:
        CR_fExtraiNomePath = ""
        Exit Function

    End Function

    Public Function CR_f77Inicializa(ByVal pRunning As Short, ByVal pCommand As String, ByVal pNroModulo As Short) As Boolean
        'OBJETIVO: Inicializa a classe do programa
        'DADOS DE ENTRADA:
        '   pRunning -> Indica se já está rodando. Será obrigatoriamente 0 na primeira execução, esvaziando o objeto de sistema
        '   pCommand -> Contém a linha de comando, do "Start/Run" do Windows
        '   pNroModulo -> Contém o número do módulo lógico
        'RETORNO DA FUNÇÃO:
        'TIPO    TAMANHO    DESCRIÇÃO
        'Boolean - Sucesso!
        ' -> True = Retorno executado com sucesso
        ' -> False = Falha na rotina
        'SEQUÊNCIA LÓGICA DO PROCEDIMENTO:
        '   0) Definição de variáveis
        '   1) Teste de Inicialização do sistema
        '   2) Restauração dos contadores e variáveis padrão do sistema
        'Variáveis locais do procedimento
        Dim Retorno As Short
        Dim vParam As String = ""
        Dim AtivaMultEstacao As Boolean
        Dim vParamAuxVar As String = ""
        Dim vParametro As String = ""
        Dim vAuxiliar As String = ""
        Dim vNomeEstacao As String = ""
        Dim iCodUsuario As String = ""

        On Error GoTo Fim


        'Testa Inicialização do sistema (estrutura de segurança)
        CR_f77Inicializa = False
        ' The run flag, system initialisation and user access are checked before anything is read.
        ' Any failure returns False.
        If pRunning <> 0 Then
            Retorno = oErr.CR_Msg(5, vbCritical, "Inicialização.")
            GoTo Fim
        End If
        If Not oModObj.CR_fSistemaInicializado() Then
            Retorno = oErr.CR_Msg(23, vbCritical, "Inicialização")
            GoTo Fim
        End If
        With oSegMgr
            ' Access is granted only for a result of exactly 1.
            If .CR_UsuarioTemAcesso(HSIS.UsrNome, HSIS.NroModulo) <> 1 Then
                Retorno = oErr.CR_Msg(9, vbCritical, "Inicialização")
                GoTo Fim
            End If
            'Ao inicializar, deve ser definido o nome do nível de segurança do usuário para ser utilizado dentro do sistema
            If HSIS.UsrNivel = 0 Then
                ' Level 0 is Supervisor; any other level is Operador.
                HSIS.UsrNomeNivel = "Supervisor"
            Else
                HSIS.UsrNomeNivel = "Operador"
            End If
        End With
        ' From here on errors are ignored, so a failed CustomID or option read does not stop
        ' startup.
        On Error Resume Next
        'Novo CustomID default
        HSIS.CustomID = ""
        'Busca o CustomID dos parâmetros personalizados da empresa
        With oFAD
            If .CR_fGetParametrosSistema(0, "", 0, 6, vParam) Then
                HSIS.CustomID = UCase(vParam)
            End If
        End With
        ' Only with a debugger attached can the CustomID be overridden. An empty answer keeps the
        ' current one.
        If Debugger.IsAttached Then
            'Chamada para tela
            Dim custom As String
            custom = InputBox("Para continuar utilizando o CST atual, deixe o campo vazio. Informe o CST que deseja utilizar: ", String.Format("CustomID atual: {0}", If(HSIS.CustomID = "", "NENHUM", HSIS.CustomID)))
            If custom.Trim <> "" Then
                HSIS.CustomID = UCase(custom)
            End If
        End If
        'Chama rotina de restauração de contadores e variáveis do sistema
        If Not CR_f76GetDadosPrograma(VisualBasic6_Support.App6.Path, VisualBasic6_Support.App6.EXEName) Then GoTo Fim
        If HSIS.NroModulo <> 1 Then
            'Testa o conteúdo das variáveis de filial (pega dados do cadastro de Filiais)
            If oModObj.CR_fCadFilialVazio() Then
                ' An empty branch register shows message 149, but startup continues.
                Retorno = oErr.CR_Msg(149, vbCritical, "Inicialização")
            End If
        End If
        'Registra identificação do usuário (entrada)
        'Verifica se necessita ou não criar estações diferentes para usuários distintos
        AtivaMultEstacao = oFAD.CR_fGetOpcaoModulo(9, 11, vParamAuxVar)

        ' Option 9/11 set to "1" appends the station number zero-padded to five digits, e.g. 7
        ' becomes "00007", so each station is registered separately.
        vAuxiliar = If(Trim(vParamAuxVar) = "1", Format6(HSIS.NroEstacao, "00000"), "")

        If Not InIDE() Then
            ' Error handling points back to Fim around the station limit check, so a failure here
            ' stops startup.
            On Error GoTo Fim
            'Verifica se terminou o número de estações e não entra no sistema
            'UPGRADE_WARNING: Couldn't resolve default property of object oModObj.CR_f77VerifEntradaEstacao(). Click for more: 'ms-help://MS.VSCC.v80/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            AtivaMultEstacao = oModObj.CR_f77VerifEntradaEstacao(HSIS.UsrNome, HSIS.NomeEstacao & vAuxiliar)
            If AtivaMultEstacao = False Then
                oAudit.CR_aCodEmpresa = "000"
                oAudit.CR_Registra("Entrada Cancelada por excesso de estações" & CR_vModulo(HSIS.NroModulo).Nome)
                GoTo Fim
            End If
            On Error Resume Next
        End If
        'UPGRADE_WARNING: Couldn't resolve default property of object oModObj.CR_f77SalvaEntradaModulo(). Click for more: 'ms-help://MS.VSCC.v80/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        AtivaMultEstacao = oModObj.CR_f77SalvaEntradaModulo(HSIS.UsrNome, HSIS.NomeEstacao & vAuxiliar, HSIS.NroModulo)
        'Verifica se possui controle de tempo máximo de inatividade
        I_TempoMaxInatividade = 0
        ' The return values of these option reads are discarded. AtivaMultEstacao only receives
        ' them, and the value is read from vParamAuxVar.
        AtivaMultEstacao = oFAD.CR_fGetOpcaoModulo(9, 6, vParamAuxVar)
        'Retirar estas 4 linhas p/ não exigir o parâmetro Tempo Máximo de Inatividade
        'Inicio
        If Trim(vParamAuxVar) <> "" Then
            If IsNumeric6(Trim(vParamAuxVar)) Then
                ' 0 leaves the inactivity control off, and non-numeric text is ignored.
                I_TempoMaxInatividade = Val(Trim(vParamAuxVar))
            End If
        End If
        'Fim
        'Parametro de restrição de horário
        AtivaMultEstacao = oFAD.CR_fGetOpcaoModulo(9, 10, vParamAuxVar)
        If Trim(vParamAuxVar) = "1" Then
            I_RestricaoHorario = 1
        Else
            I_RestricaoHorario = 0
        End If
        ' The one-second timer starts only when an inactivity timeout or the time restriction is
        ' active. I_ProcGeracaoAtivo is reset to 0 first.
        If I_TempoMaxInatividade > 0 Or I_RestricaoHorario = 1 Then
            I_ProcGeracaoAtivo = 0
            CObj(CR77LibView.FMDI).Timer1.Interval = 1000
            CObj(CR77LibView.FMDI).Timer1.Enabled = True
        End If
        ' Entry is logged under company "000", only after all checks have passed.
        oAudit.CR_aCodEmpresa = "000"
        oAudit.CR_Registra("Entrada " & CR_vModulo(HSIS.NroModulo).Nome)
        CR_f77Inicializa = True
        Exit Function
Fim:
        CR_f77Inicializa = False
        Exit Function
    End Function

    ''' <summary>
    ''' Returns True to cancel closing, which happens only when the user answers No.
    ''' </summary>
    Public Function CR_f76ConfirmaEncerramento() As Boolean
        'Nome: CR_f76ConfirmaEncerramento
        'Função: Este procedimento registra a parada do módulo e descarrega a
        '        janela diretamente da memória.
        'Parâmetros: Nenhum parâmetro
        Dim aux As String
        CR_f76ConfirmaEncerramento = False
        aux = ""
        'Confirma o encerramento
        Dim sKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Mitadex\\8.0\\Aplicativo", False)
        If Not IsNothing(sKey) Then
            aux = CType(sKey.GetValue("ConfirmaFechamModulo"), String)
        End If
        If aux = "1" Then
            HSIS.ConfEncModulo = 1
        Else
            HSIS.ConfEncModulo = 0
        End If

        If HSIS.ConfEncModulo = 1 Then
            'chama opção de confirmação
            If MsgBox6("Deseja encerrar o Módulo de" & vbCrLf & CR_vModulo(HSIS.NroModulo).Nome, vbYesNo Or vbQuestion Or vbDefaultButton2, "Confirmação de Saída") = vbNo Then
                CR_f76ConfirmaEncerramento = True
            Else
                oAudit.CR_aCodEmpresa = "000"
                oAudit.CR_Registra("Saída " & CR_vModulo(HSIS.NroModulo).Nome)
            End If
        Else
            oAudit.CR_aCodEmpresa = "000"
            ' Without confirmation, the exit is logged with user "@@" and a "$$" prefix, unlike
            ' the confirmed exit.
            oAudit.CR_aUserID = "@@"
            oAudit.CR_Registra("$$Saída " & CR_vModulo(HSIS.NroModulo).Nome)
        End If

    End Function
End Module
