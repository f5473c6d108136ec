' Runs lookups and checks for person, payroll and request data through the shared connection
' CR77LibLogin.HSIS.BDConexao, building SQL by concatenation and doubling single quotes in text
' arguments with Replace. Every method uses the same shape: On Error jumps to a handler that sets
' a failure value and resumes at an exit label, where the recordset is closed. All handlers except
' the one in CR_fUnicoAgrupMatr report the error through CR77Lib.oErr.CR_TrataErros. The methods
' clear a person as secretary, check payroll configuration links, detect duplicate account, CPF,
' PIS or RG values, and detect pending requests. When pTipoPesquisa is 2, the pending-request
' checks also write a report through CRResMgr80.CRGerenciadorResumos. The methods keep only local
' variables and read session values from CR77LibLogin.HSIS and CR77Lib.
Partial Friend Class o77CRLib

    'Inicializa a secretária contratada para a pessoa
    Function CR_f77SecretariaInic(ByVal pCodPessoa As Long) As Boolean

        Dim oRs As ADODB.Recordset
        Dim vSQL As String = ""

        ' Any runtime error, including a failed UPDATE, jumps to the handler, which reports it and
        ' makes the function return False.
        On Error GoTo CR_f77SecretariaInic_Err

        ' Clears the first secretary slot on every PESSOA_FUNC row pointing at this person;
        ' pCodPessoa is a Long, so it is appended as a bare number without quotes.
        vSQL = "UPDATE PESSOA_FUNC"
        vSQL = vSQL & " SET "
        vSQL = vSQL & " pfuCodSecretaria1 = 0"
        vSQL = vSQL & " WHERE pfuCodSecretaria1 = " & pCodPessoa
        ' Execute is used only for its side effect; no recordset is kept from the UPDATE, and zero
        ' affected rows is not treated as an error.
        CR77LibLogin.HSIS.BDConexao.Execute(vSQL)
        ' Each secretary column is zeroed only on rows where it holds this person; the other
        ' column on the same row keeps its value.
        vSQL = "UPDATE PESSOA_FUNC SET pfuCodSecretaria2 = 0"
        vSQL = vSQL & " WHERE pfuCodSecretaria2 = " & pCodPessoa

        CR77LibLogin.HSIS.BDConexao.Execute(vSQL)
        ' Reached only when both UPDATEs ran without error. This method opens no transaction, so
        ' if the second UPDATE fails the first stays applied while the function returns False.
        CR_f77SecretariaInic = True

CR_f77SecretariaInic_End:
        If Not oRs Is Nothing Then oRs.Close()
        oRs = Nothing
        Exit Function

CR_f77SecretariaInic_Err:
        'Chamar Rotina de Tratamento de Erro
        '--------------------------------------
        Dim vRetorno As Short = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Secretária Inicializa Campo")
        CR_f77SecretariaInic = False
        Resume CR_f77SecretariaInic_End
        '----------------------------------------------

    End Function

    'Verifica se existe somente um agrupador de matriculas
    '----------------------------------------------------
    Function CR_fUnicoAgrupMatr() As String

        Dim vSQL As String = ""
        Dim oRs As ADODB.Recordset
        Dim wTotReg As Short
        Dim wTpAgrup As String = ""

        On Error GoTo CR_fUnicoAgrupMatr_Err

        ' Empty string is the default answer, covering no rows, several distinct codes and any
        ' error.
        CR_fUnicoAgrupMatr = ""
        ' DISTINCT collapses repeated grouping codes, so the loop below counts different codes,
        ' not person types.
        vSQL = "SELECT Distinct tppCodAgrupMatr FROM TIPO_PESSOA "
        oRs = CR77LibLogin.HSIS.BDConexao.Execute(vSQL, , 0)
        wTotReg = 0
        ' Counts every distinct code and keeps the last one read, e.g. codes 'A','A','B' come back
        ' as two rows, so wTotReg = 2.
        Do While Not oRs.EOF
            wTotReg = wTotReg + 1
            wTpAgrup = oRs.Fields("tppCodAgrupMatr").Value
            oRs.MoveNext()
        Loop
        ' Only a single distinct code is returned, e.g. all person types sharing 'A' gives 'A';
        ' the two-row example above gives an empty string.
        If wTotReg = 1 Then
            CR_fUnicoAgrupMatr = wTpAgrup
        End If

CR_fUnicoAgrupMatr_End:
        If Not oRs Is Nothing Then oRs.Close()
        oRs = Nothing
        Exit Function

' Unlike every other handler here, this one does not call CR_TrataErros, so an error is silent and
' simply yields an empty string.
CR_fUnicoAgrupMatr_Err:
        CR_fUnicoAgrupMatr = ""
        Resume CR_fUnicoAgrupMatr_End

    End Function

    ''' <summary>
    ''' Returns True when one payroll type is linked at once to the given person type, salary type
    ''' and receipt code in the three link tables; all four conditions must hold together.
    ''' </summary>
    Public Function CR_fVerifFolha(ByVal pTpFolha As String, ByVal pTpPess As String, ByVal pTpSal As String, ByVal pCodReceb As String) As Boolean

        Dim oRs As ADODB.Recordset
        Dim vSQL As String = ""

        On Error GoTo CR_fVerifFolha_Err

        ' The three link tables are joined only on the payroll type column and no company code is
        ' filtered, so a matching combination in any company counts.
        vSQL = "SELECT * FROM TIPOFOLHA_TIPOPESSOA, TIPOFOLHA_TIPOSALARIO, TIPOFOLHA_CODRECEB"
        ' Doubling single quotes keeps a value such as O'B inside its SQL literal instead of
        ' ending it.
        vSQL = vSQL & " WHERE ttpTipoFolha='" & Replace(pTpFolha, "'", "''") & "'"
        vSQL = vSQL & " AND ttpTipoFolha=ttsTipoFolha"
        vSQL = vSQL & " AND ttsTipoFolha=ttcTipoFolha"
        vSQL = vSQL & " AND ttpTipoPessoa='" & Replace(pTpPess, "'", "''") & "'"
        vSQL = vSQL & " AND ttsTipoSalario='" & Replace(pTpSal, "'", "''") & "'"
        vSQL = vSQL & " AND ttcCodRecebimento='" & Replace(pCodReceb, "'", "''") & "'"

        oRs = CR77LibLogin.HSIS.BDConexao.Execute(vSQL, , 0)
        ' Any returned row is enough; none of its columns are read.
        If Not oRs.EOF Then
            CR_fVerifFolha = True
        Else
            CR_fVerifFolha = False
        End If

CR_fVerifFolha_End:
        If Not oRs Is Nothing Then oRs.Close()
        oRs = Nothing
        vSQL = ""
        Exit Function

CR_fVerifFolha_Err:
        'Chamar Rotina de Tratamento de Erro
        '--------------------------------------
        Dim vRetorno As Short = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Verifica Vínculos Folha")
        CR_fVerifFolha = False
        Resume CR_fVerifFolha_End
        '----------------------------------------------

    End Function

    'Verifica se o agrupamento de Incidência x Base está OK
    '------------------------------------------------------
    Function CR_f77VerifBase(ByVal pEmpRubrica As String, ByVal pRubBase As Integer, ByVal pRubIncid As Integer) As Boolean

        Dim oRs As ADODB.Recordset
        Dim vSQL As String = ""

        On Error GoTo CR_f77VerifBase_Err

        ' Looks for a BASE row pairing the incidence rubric with the base rubric inside the
        ' rubric's company; the two Integer codes are appended unquoted.
        vSQL = "SELECT * FROM BASE"
        vSQL = vSQL & " WHERE "
        vSQL = vSQL & " basCodEmpresa ='" & Replace(pEmpRubrica, "'", "''") & "'"
        vSQL = vSQL & " AND basCodigoRubricaBase = " & pRubBase
        vSQL = vSQL & " AND basCodigoRubricaIncid = " & pRubIncid

        oRs = CR77LibLogin.HSIS.BDConexao.Execute(vSQL, , 0)
        ' True only if such a pairing exists; False covers both a missing row and an error.
        If Not oRs.EOF Then
            CR_f77VerifBase = True
        Else
            CR_f77VerifBase = False
        End If

CR_f77VerifBase_End:
        If Not oRs Is Nothing Then oRs.Close()
        oRs = Nothing
        vSQL = ""
        Exit Function

CR_f77VerifBase_Err:
        'Chamar Rotina de Tratamento de Erro
        '--------------------------------------
        Dim vRetorno As Short = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Verifica Incidência/Base")
        CR_f77VerifBase = False
        Resume CR_f77VerifBase_End
        '----------------------------------------------

    End Function

    'verifica se o tipo de pessoa está associado com o tipo de folha,
    'cód. empresa
    'retorna -1 se houve erro ou 0 (zero) se associação OK
    '-----------------------------------------------------
    Function CR_fVerifFolhaVincTpPessoa(ByVal pEmpTpFolha As String, ByVal pTpFolha As String, ByVal pTpPessoa As String) As Short

        Dim vtResp As Short
        Dim vSQL As String = ""
        Dim oRs As ADODB.Recordset
        Dim vCodEmpresa As String = ""

        On Error GoTo Local_Err

        ' Company, payroll type and person type must all match on one row; only the existence of
        ' that row matters.
        vSQL = "SELECT * FROM TIPOFOLHA_TIPOPESSOA"
        vSQL = vSQL & " WHERE ttpCodEmpresa='" & Replace(pEmpTpFolha, "'", "''") & "'"
        vSQL = vSQL & " AND ttpTipoFolha='" & Replace(pTpFolha, "'", "''") & "'"
        vSQL = vSQL & " AND ttpTipoPessoa='" & Replace(pTpPessoa, "'", "''") & "'"
        oRs = CR77LibLogin.HSIS.BDConexao.Execute(vSQL, , 0)

        ' 0 means linked and -1 means not linked; the handler also returns -1, so the result alone
        ' cannot tell a missing link from a database error.
        If Not oRs.EOF Then
            CR_fVerifFolhaVincTpPessoa = 0
        Else
            'Tipo de Pessoa não vinculado com Tipo de Folha
            CR_fVerifFolhaVincTpPessoa = -1
        End If

' Both the normal path and the handler's Resume arrive here, so the recordset is closed on either
' outcome.
Local_End:
        If Not oRs Is Nothing Then oRs.Close()
        oRs = Nothing
        vSQL = ""
        Exit Function

Local_Err:
        'Chamar Rotina de Tratamento de Erro
        vtResp = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "FolhaVincTpPessoa")
        CR_fVerifFolhaVincTpPessoa = -1
        Resume Local_End
        '----------------------------------------------

    End Function

    'Função que devolve o tipo de pessoa associado com o tipo de folha e empresa
    '--------------------------------------------------------------------------
    Function CR_f77GetTpPessoaFolha(ByVal pEmpTpFolha As String, ByVal pTpFolha As String) As String

        Dim vtResp As Short
        Dim vSQL As String = ""
        Dim oRs As ADODB.Recordset
        Dim vCodEmpresa As String = ""

        On Error GoTo Local_Err

        ' Empty string is the answer when the company and payroll type have no linked person type.
        CR_f77GetTpPessoaFolha = ""

        ' Only company and payroll type filter the rows, so several person types can match.
        vSQL = "SELECT * FROM TIPOFOLHA_TIPOPESSOA"
        vSQL = vSQL & " WHERE ttpCodEmpresa='" & Replace(pEmpTpFolha, "'", "''") & "'"
        vSQL = vSQL & " AND ttpTipoFolha='" & Replace(pTpFolha, "'", "''") & "'"
        oRs = CR77LibLogin.HSIS.BDConexao.Execute(vSQL, , 0)

        If Not oRs.EOF Then
            ' Takes the person type of the first row returned; with no ORDER BY, which row comes
            ' first when several links exist is left to the database.
            CR_f77GetTpPessoaFolha = oRs.Fields("ttpTipoPessoa").Value
        End If

Local_End:
        If Not oRs Is Nothing Then oRs.Close()
        oRs = Nothing
        vSQL = ""
        Exit Function

Local_Err:
        'Chamar Rotina de Tratamento de Erro
        vtResp = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "TpPessoaVincFolha")
        CR_f77GetTpPessoaFolha = -1
        Resume Local_End
        '----------------------------------------------

    End Function

    '---------------------------------------------------------------
    'Retornos da Função:
    'True-> Já existe um funcionário com aquela CCorrente
    '---------------------------------------------------------------
    Function CR_fVerifPreExistCCorrente(ByVal pCCorrente As String, ByVal pCodPessoa As Integer, ByRef pEmp As String, ByRef pNroFilial As Short, ByRef pTipoPessoa As String, ByRef pMatricula As Integer) As Boolean

        Dim vSQL As String = ""
        Dim oRs As ADODB.Recordset

        On Error GoTo Err_Local

        ' The ByRef outputs are reset before the query so that, after a False result, a caller
        ' sees empty strings and zeros rather than values from an earlier call.
        pEmp = ""
        pNroFilial = 0
        pTipoPessoa = ""
        pMatricula = 0
        CR_fVerifPreExistCCorrente = False

        ' Finds other people's external registrations whose employee record holds the same account
        ' number, joining PESSOA_FUNC, PESSOA_PESS and MATRICULA_EXTERNA by person code.
        vSQL = "SELECT mteCodEmpresa, mteNroFilial, mteNroMatrExterno, pestipopessoa, mteCodPessoa"
        vSQL = vSQL & " FROM PESSOA_FUNC, MATRICULA_EXTERNA, PESSOA_PESS"
        vSQL = vSQL & " WHERE mteCodPessoa = pesCodPessoa"
        vSQL = vSQL & " AND pesCodPessoa = pfuCodPessoa"
        ' The argument is trimmed before comparison, so ' 123 ' is searched as '123'; the stored
        ' column itself is compared as it is.
        vSQL = vSQL & " AND pfuNroDigCCorrente = '" & Replace(Trim(pCCorrente), "'", "''") & "'"
        ' Excludes the person being edited, so a person's own account is never reported as a
        ' duplicate.
        vSQL = vSQL & " AND mteCodPessoa <> " & pCodPessoa
        oRs = CR77LibLogin.HSIS.BDConexao.Execute(vSQL, , 0)

        If oRs.EOF Then
            CR_fVerifPreExistCCorrente = False
        Else
            ' Only the first matching row fills the outputs; when several registrations match,
            ' just one of them is reported.
            CR_fVerifPreExistCCorrente = True
            pEmp = oRs.Fields("mteCodEmpresa").Value
            pNroFilial = oRs.Fields("mteNroFilial").Value
            pTipoPessoa = oRs.Fields("pesTipoPessoa").Value
            pMatricula = oRs.Fields("mteNroMatrExterno").Value
        End If


Err_Exit:

        If Not oRs Is Nothing Then oRs.Close()
        oRs = Nothing
        Exit Function

Err_Local:

        ' The outputs keep whatever was assigned before the error, which is the reset values
        ' unless the failure happened while reading the fields.
        CR_fVerifPreExistCCorrente = False
        Dim pRetorno As Short = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica pré-existência CCorrente")
        Resume Err_Exit


    End Function

    '---------------------------------------------------------------
    'Retornos da Função:
    'True-> Já existe um funcionário com aquele CPF
    '---------------------------------------------------------------
    Function CR_fVerifPreExistCPF(ByVal pCPF As String, ByVal pCodPessoa As Integer, ByRef pEmp As String, ByRef pNroFilial As Short, ByRef pTipoPessoa As String, ByRef pMatricula As Integer) As Boolean

        Dim vSQL As String = ""
        Dim oRs As ADODB.Recordset

        On Error GoTo Err_Local

        pEmp = ""
        pNroFilial = 0
        pTipoPessoa = ""
        pMatricula = 0
        CR_fVerifPreExistCPF = False

        ' Same shape as the account check, but keyed on the CPF stored in PESSOA_FISICA.
        vSQL = "SELECT mteCodEmpresa, mteNroFilial, mteNroMatrExterno, pestipopessoa"
        vSQL = vSQL & " FROM PESSOA_FISICA, MATRICULA_EXTERNA, PESSOA_PESS"
        vSQL = vSQL & " WHERE mteCodPessoa = pesCodPessoa"
        vSQL = vSQL & " AND pesCodPessoa = pfiCodPessoa"
        vSQL = vSQL & " AND pfiCPFNumeroDigito = '" & Replace(Trim(pCPF), "'", "''") & "'"
        vSQL = vSQL & " AND mteCodPessoa <> " & pCodPessoa
        ' Registrations whose last situation is '3' are left out, so they do not count as holders
        ' of this CPF.
        vSQL = vSQL & " AND mteUltSituacao<>'3'"
        oRs = CR77LibLogin.HSIS.BDConexao.Execute(vSQL, , 0)

        If oRs.EOF Then
            CR_fVerifPreExistCPF = False
        Else
            ' As with the account check, only the first matching registration fills the outputs.
            CR_fVerifPreExistCPF = True
            pEmp = oRs.Fields("mteCodEmpresa").Value
            pNroFilial = oRs.Fields("mteNroFilial").Value
            pTipoPessoa = oRs.Fields("pesTipoPessoa").Value
            pMatricula = oRs.Fields("mteNroMatrExterno").Value
        End If


Err_Exit:

        If Not oRs Is Nothing Then oRs.Close()
        oRs = Nothing
        Exit Function

Err_Local:

        CR_fVerifPreExistCPF = False
        Dim pRetorno As Short = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica pré-existência CPF")
        Resume Err_Exit


    End Function

    '----------------------------------------------------------------------
    'Esta função consiste em verificar se já existe algum PIS
    'na tabela PESSOA_FISICA
    'Seu retorno será:
    ' n  -> Pessoa Existe
    '       o Valor retornado n é o código desta pessoa (pfiCodPessoa)
    ' 0  -> Pessoa não existe
    '-1 ->  Houve algum erro durante a execução
    '----------------------------------------------------------------------
    Function CR_fVerifPreExistPIS(ByVal pPIS As String) As Integer

        Dim vSQL As String = ""
        Dim oRs As ADODB.Recordset

        On Error GoTo Err_Local

        ' Starting at -1 means any path that leaves before the lookup completes reports the error
        ' value.
        CR_fVerifPreExistPIS = -1

        ' Searches every PESSOA_FISICA row by trimmed PIS without excluding anyone, so the
        ' returned code may belong to the person being edited.
        vSQL = "SELECT pfiCodPessoa FROM PESSOA_FISICA"
        vSQL = vSQL & " WHERE pfiPISNumeroDigito = '" & Replace(Trim(pPIS), "'", "''") & "'"
        oRs = CR77LibLogin.HSIS.BDConexao.Execute(vSQL, , 0)

        If oRs.EOF Then
            CR_fVerifPreExistPIS = 0
        Else
            ' Returns the code from the first matching row; with a PIS stored for several people,
            ' only one code is reported.
            CR_fVerifPreExistPIS = oRs.Fields("pfiCodPessoa").Value
        End If


Err_Exit:

        If Not oRs Is Nothing Then oRs.Close()
        oRs = Nothing
        Exit Function

Err_Local:

        CR_fVerifPreExistPIS = -1
        Dim pRetorno As Short = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica pré-existência PIS")
        Resume Err_Exit


    End Function

    '----------------------------------------------------------------------
    'Esta função consiste em verificar se já existe algum RG
    'na tabela PESSOA_FISICA
    'Seu retorno será:
    ' n  -> Pessoa Existe
    '       o Valor retornado n é o código desta pessoa (pfiCodPessoa)
    ' 0  -> Pessoa não existe
    '-1 ->  Houve algum erro durante a execução
    '----------------------------------------------------------------------
    Function CR_fVerifPreExistRG(ByVal pRG As String) As Integer

        Dim vSQL As String = ""
        Dim oRs As ADODB.Recordset

        On Error GoTo Err_Local

        ' Starting at -1 again makes an early exit read as an error.
        CR_fVerifPreExistRG = -1

        vSQL = "SELECT pfiCodPessoa FROM PESSOA_FISICA"
        ' Compares the trimmed RG with pfiDINumero; as with the PIS check, the person being edited
        ' is not excluded.
        vSQL = vSQL & " WHERE pfiDINumero = '" & Replace(Trim(pRG), "'", "''") & "'"
        oRs = CR77LibLogin.HSIS.BDConexao.Execute(vSQL, , 0)

        If oRs.EOF Then
            CR_fVerifPreExistRG = 0
        Else
            CR_fVerifPreExistRG = oRs.Fields("pfiCodPessoa").Value
        End If


Err_Exit:

        If Not oRs Is Nothing Then oRs.Close()
        oRs = Nothing
        Exit Function

Err_Local:

        CR_fVerifPreExistRG = -1
        Dim pRetorno As Short = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica pré-existência RG")
        Resume Err_Exit


    End Function

    'A função retorna:
    '>0 -> Existem solicitações pendentes
    '<=0 -> Não existe pendência
    '--------------------------------------
    Function CR_fVerifSolicitacaoMovimento(ByVal pCodEmpresa As String, ByVal pTipoPesquisa As Short) As Short

        On Error GoTo CR_fVerifSolicitacaoMovimento_Err

        Dim vSQL As String = ""
        Dim oRs As ADODB.Recordset
        Dim vResumo As CRResMgr80.CRGerenciadorResumos

        ' Type 2 asks for a readable report: the summary is created and its header written before
        ' the query, holding company, date and file name.
        If pTipoPesquisa = 2 Then
            vResumo = New CRResMgr80.CRGerenciadorResumos()
            With vResumo
                .CR_DirTemp = CR77LibLogin.HSIS.DiretorioTemp
                .CR_Formato = CRResMgr80.crEnumRESNomeArquivo.crNOMREST_SOLICMOVIM
                .CR_NomeArquivo = "SolicMovimentos"
                .CR_NroEstacao = CR77LibLogin.HSIS.NroEstacao
                .CR_Titulo = "Relação das Solicitações de movimentos existentes"
                .CR_GravaTexto(CR77LibLogin.HSIS.CodEmpresa & " - " & CR77LibLogin.HSIS.NomeEmpresa)
                .CR_GravaTexto("Existem solicitações pendentes:")
                ' Today is joined to text by string conversion, so the date follows the current
                ' culture's format.
                .CR_GravaTexto("Data da verificação: " & Today)
                .CR_GravaTexto("Arquivo: SolicMovimentos")
                .CR_GravaTexto("*---------------------------------")
            End With
        End If

        'Inicializa a função como falso (não existe)
        'essa variável será modificada caso o flag abaixo seja verdadeiro
        CR_fVerifSolicitacaoMovimento = 0

        'Preenche a variável de trabalho com o Select (Para buscar a Solicitação de Movimento)
        vSQL = "SELECT * FROM PES_SOLICITACAO_MOVIMENTO"
        ' Situacao = 0 selects pending movement requests; rows with any other value are ignored.
        vSQL = vSQL & " WHERE Situacao = 0"
        oRs = CR77LibLogin.HSIS.BDConexao.Execute(vSQL, , 0)
        ' With no pending rows the function exits before the report step, so for type 2 the
        ' header-only summary is built but not displayed.
        If oRs.EOF Then
            'Não existe solicitação de movimento pendente
            GoTo CR_fVerifSolicitacaoMovimento_End
        End If

        If oRs.EOF Then
            CR_fVerifSolicitacaoMovimento = 0
        Else
            ' The result is 1 for any number of pending requests, not a count.
            CR_fVerifSolicitacaoMovimento = 1
        End If

        If pTipoPesquisa = 2 Then
            Do While Not oRs.EOF
                ' Pads the request number to ten characters so the requester column lines up, e.g.
                ' number 123 has length 3 and gets 7 spaces; the requester's code is turned into a
                ' name by CR_fGetNomePessoa.
                vResumo.CR_GravaTexto("Número da solicitação: " & oRs.Fields("NroSolicitacao").Value & Space(10 - VBLibrary.VB6Methods.Len6(oRs.Fields("NroSolicitacao").Value)) & " Requisitante: " & CR77Lib.oModObj.CR_fGetNomePessoa((oRs.Fields("CodSolicitante").Value)))
                oRs.MoveNext()
            Loop
            ' Displayed only after every pending row has been written to the summary.
            vResumo.CR_ExibeResumo(True)
        End If

CR_fVerifSolicitacaoMovimento_End:
        If Not oRs Is Nothing Then oRs.Close()
        oRs = Nothing
        Exit Function

CR_fVerifSolicitacaoMovimento_Err:
        'Chamar Rotina de Tratamento de Erro
        '--------------------------------------
        CR_fVerifSolicitacaoMovimento = 0
        Dim vRetorno As Short = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica Solicitações de movimento")
        Resume CR_fVerifSolicitacaoMovimento_End
        Resume
        '----------------------------------------------

    End Function

    'A função retorna:
    '>0 -> Existem solicitações pendentes
    '<=0 -> Não existe pendência
    '--------------------------------------
    Function CR_fVerifSolicitacaoDepend(ByVal pCodEmpresa As String, ByVal pTipoPesquisa As Short) As Short

        On Error GoTo CR_fVerifSolicitacaoDepend_Err

        Dim vSQL As String = ""
        Dim oRs As ADODB.Recordset
        Dim vResumo As CRResMgr80.CRGerenciadorResumos

        ' Same report setup as the movement check, with its own file name and title.
        If pTipoPesquisa = 2 Then
            vResumo = New CRResMgr80.CRGerenciadorResumos()
            With vResumo
                .CR_DirTemp = CR77LibLogin.HSIS.DiretorioTemp
                ' Reuses the movement report's format value; only file name and title tell the two
                ' reports apart.
                .CR_Formato = CRResMgr80.crEnumRESNomeArquivo.crNOMREST_SOLICMOVIM
                .CR_NomeArquivo = "SolicDepends"
                .CR_NroEstacao = CR77LibLogin.HSIS.NroEstacao
                .CR_Titulo = "Relação das Solicitações de Inclusão de Dependentes existentes"
                .CR_GravaTexto(CR77LibLogin.HSIS.CodEmpresa & " - " & CR77LibLogin.HSIS.NomeEmpresa)
                .CR_GravaTexto("Existem solicitações pendentes:")
                .CR_GravaTexto("Data da verificação: " & Today)
                .CR_GravaTexto("Arquivo: SolicDepends")
                .CR_GravaTexto("*---------------------------------")
            End With
        End If

        'Inicializa a função como falso (não existe)
        'essa variável será modificada caso o flag abaixo seja verdadeiro
        CR_fVerifSolicitacaoDepend = 0

        'Preenche a variável de trabalho com o Select (Para buscar a Solicitação de Dependentes)
        vSQL = "SELECT * FROM SOLICITACAO_DEPEND"
        ' Status = 0 selects pending dependant requests in SOLICITACAO_DEPEND.
        vSQL = vSQL & " WHERE Status = 0"
        oRs = CR77LibLogin.HSIS.BDConexao.Execute(vSQL, , 0)
        If oRs.EOF Then
            'Não existe solicitação de depend pendente
            GoTo CR_fVerifSolicitacaoDepend_End
        End If

        If oRs.EOF Then
            CR_fVerifSolicitacaoDepend = 0
        Else
            CR_fVerifSolicitacaoDepend = 1
        End If

        If pTipoPesquisa = 2 Then
            Do While Not oRs.EOF
                ' Same ten-character padding of the request number as in the movement report, e.g.
                ' 45 gets 8 spaces.
                vResumo.CR_GravaTexto("Número da solicitação: " & oRs.Fields("NroSolicitacao").Value & Space(10 - VBLibrary.VB6Methods.Len6(oRs.Fields("NroSolicitacao").Value)) & " Requisitante: " & CR77Lib.oModObj.CR_fGetNomePessoa((oRs.Fields("CodSolicitante").Value)))
                oRs.MoveNext()
            Loop
            vResumo.CR_ExibeResumo(True)
        End If

CR_fVerifSolicitacaoDepend_End:
        If Not oRs Is Nothing Then oRs.Close()
        oRs = Nothing
        Exit Function

CR_fVerifSolicitacaoDepend_Err:
        'Chamar Rotina de Tratamento de Erro
        '--------------------------------------
        CR_fVerifSolicitacaoDepend = 0
        Dim vRetorno As Short = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica Solicitações de Depend")
        Resume CR_fVerifSolicitacaoDepend_End
        Resume
        '----------------------------------------------

    End Function

    'Verifica se existem solicitações pendentes referentes a solicitação de alt. salarial
    ' - Solicitação de Alterações Salariais Pendente
    ' - Processo de Aprovação Pendente
    '---------------------------------------------------
    Function CR_fVerifSolicAltSalarial(ByVal pCodEmpresa As String, ByVal pTipoPesquisa As Short) As Short

        On Error GoTo CR_fVerifSolicAltSalarial_Err

        Dim vSQL As String = ""
        Dim oRs As ADODB.Recordset
        Dim vResumo As CRResMgr80.CRGerenciadorResumos
        ' vTpNotific carries the result: 0 for nothing pending, 1 for approval log rows only, 2
        ' whenever salary change requests are pending.
        Dim vTpNotific As Short

        If pTipoPesquisa = 2 Then
            vResumo = New CRResMgr80.CRGerenciadorResumos()
            With vResumo
                .CR_DirTemp = CR77LibLogin.HSIS.DiretorioTemp
                .CR_Formato = CRResMgr80.crEnumRESNomeArquivo.crNOMREST_SOLICMOVIM
                .CR_NomeArquivo = "SolicAltSalarial"
                .CR_NroEstacao = CR77LibLogin.HSIS.NroEstacao
                .CR_Titulo = "Relação das Solicitações de Alt. Salariais existentes"
                .CR_GravaTexto(CR77LibLogin.HSIS.CodEmpresa & " - " & CR77LibLogin.HSIS.NomeEmpresa)
                .CR_GravaTexto("Existem solicitações pendentes:")
                .CR_GravaTexto("Data da verificação: " & Today)
                .CR_GravaTexto("Arquivo: SolicAltSalarial")
                .CR_GravaTexto("*---------------------------------")
            End With
        End If

        'Inicializa a função como falso (não existe)
        'essa variável será modificada caso o flag abaixo seja verdadeiro
        vTpNotific = 0

        'Processo de aprovação pendente
        '------------------------------
        vSQL = "SELECT * FROM RGL_LOG_APROVACAO "
        ' Approval log rows are filtered by CR77Lib.P_EmpCargo, a value read from CR77Lib, not
        ' from the pCodEmpresa argument.
        vSQL = vSQL & " WHERE CodEmpresaCargo = '" & Replace(CR77Lib.P_EmpCargo, "'", "''") & "'"
        oRs = CR77LibLogin.HSIS.BDConexao.Execute(vSQL, , 0)
        If oRs.EOF Then
            vTpNotific = 0
        Else
            ' Any approval row sets 1; for a report, a section heading is written before the names
            ' that follow.
            vTpNotific = 1
            If pTipoPesquisa = 2 Then
                vResumo.CR_GravaTexto("Informações na tela de Aprovações")
            End If
        End If
        If pTipoPesquisa = 2 Then
            Do While Not oRs.EOF
                ' Lists each approval entry by the name of the person held in CodPessoa.
                vResumo.CR_GravaTexto("Requisitado: " & CR77Lib.oModObj.CR_fGetNomePessoa((oRs.Fields("CodPessoa").Value)))
                oRs.MoveNext()
            Loop
        End If

        ' Solicitação de Alterações Salariais Pendente
        '---------------------------------------------
        If Not oRs Is Nothing Then oRs.Close()
        oRs = Nothing
        vSQL = "SELECT * FROM SOLIC_ALTERACAO_SALARIO "
        ' sasSituacao = 0 selects pending salary change requests.
        vSQL = vSQL & " WHERE sasSituacao = 0"
        oRs = CR77LibLogin.HSIS.BDConexao.Execute(vSQL, , 0)
        If Not oRs.EOF Then
            ' 2 overrides 1, e.g. three approval rows plus one pending request give 2, while
            ' approval rows alone give 1.
            vTpNotific = 2
            If pTipoPesquisa = 2 Then
                vResumo.CR_GravaTexto("Informações na tela de Solicitações")
            End If
        End If
        If pTipoPesquisa = 2 Then
            Do While Not oRs.EOF
                ' Each pending request shows both the person affected and the person who asked,
                ' each code resolved to a name.
                vResumo.CR_GravaTexto("Requisitado: " & CR77Lib.oModObj.CR_fGetNomePessoa((oRs.Fields("sasCodRequisitado").Value)) & " Requisitante: " & CR77Lib.oModObj.CR_fGetNomePessoa((oRs.Fields("sasCodRequisitante").Value)))
                oRs.MoveNext()
            Loop
        End If

        If pTipoPesquisa = 2 Then
            ' The report is displayed only when at least one of the two checks found something;
            ' otherwise the header-only summary stays hidden.
            If vTpNotific > 0 Then
                vResumo.CR_ExibeResumo(True)
            End If
        End If

CR_fVerifSolicAltSalarial_End:
        ' The normal path sets the result here from vTpNotific, just before the recordset is
        ' closed.
        CR_fVerifSolicAltSalarial = vTpNotific
        If Not oRs Is Nothing Then oRs.Close()
        oRs = Nothing
        Exit Function

CR_fVerifSolicAltSalarial_Err:
        'Chamar Rotina de Tratamento de Erro
        '--------------------------------------
        CR_fVerifSolicAltSalarial = 0
        Dim vRetorno As Short = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica Solicitações de Alt. Salariais")
        Resume CR_fVerifSolicAltSalarial_End
        Resume
        '----------------------------------------------

    End Function

End Class
