Option Strict Off
Option Explicit On

Imports ADODB
Imports VBLibrary

Partial Friend Class o77CRLib

	''' <summary>
	''' Returns "" when the person has no row. Errors are skipped, so a failed query also leaves "".
	''' </summary>
	Public Function CR_fGetTipoPessoa(pCodPessoa As Integer) As String
		'objetivo: carregar tipo de pessoa
		Dim BDConsulta As ADODB.Recordset
		Dim sBuffer As String
		' Se há erro, trap dele e prossiga
		On Error Resume Next
		
		CR_fGetTipoPessoa = ""
		
		sBuffer = "SELECT * FROM PESSOA_PESS WHERE pesCodPessoa = " & pCodPessoa
		
		BDConsulta = CR77LibLogin.HSIS.BDConexao.Execute(sBuffer)
		
		If Not BDConsulta.EOF Then
			' Prefixing "" turns a null column into "" instead of failing the assignment.
			CR_fGetTipoPessoa = "" & BDConsulta.Fields("pesTipoPessoa").value
		End If
		
		BDConsulta.Close()
		BDConsulta = Nothing
		sBuffer = ""
		
	End Function


    ''' <summary>
    ''' Returns 0 both when the subject has no row and when its ESocial type column is null.
    ''' </summary>
    Public Function CR_fGetTipoSalESocial(pCodTipoSAl As String) As Integer
        ' objetivo: carregar Tipo do Assunto Salario tabela TipSal
        ' com campos utilizados na Integração ESocial
        'dado chave    - Cod . tipo do Assunto Salario
        'dado relacao  - nenhum
        ' retorno: tipo do assunto salario no ESocial, 0 se nao existir
        Dim BDConsulta As Recordset

        Dim sTabela, sBuffer As String

        ' Se há erro, trap dele e prossiga
        On Error Resume Next
        sTabela = "TIPOSAL"

        sBuffer = "SELECT * FROM " & sTabela & " WHERE "

        CR_fGetTipoSalESocial = 0

        ' Doubling single quotes keeps a quote in the code from closing the SQL literal. The other
        ' text keys in this class are handled the same way.
        sBuffer = sBuffer & " cadCodDetAssunto = '" & Replace(pCodTipoSAl, "'", "''") & "'"

        BDConsulta = CR77LibLogin.HSIS.BDConexao.Execute(sBuffer)
        If Not BDConsulta.EOF Then
            If IsDBNull(BDConsulta.Fields("cadTipoSalESocial").value) Then
                CR_fGetTipoSalESocial = 0
            Else
                CR_fGetTipoSalESocial = BDConsulta.Fields("cadTipoSalESocial").value
            End If
        Else
            CR_fGetTipoSalESocial = 0
        End If
        If Not BDConsulta Is Nothing Then BDConsulta.Close()
        BDConsulta = Nothing

    End Function
    ''' <summary>
    ''' Returns "" when the subject has no row.
    ''' </summary>
    Public Function CR_fGetTipoSalHmlg(pCodTipoSAl As String) As String
        ' objetivo: carregar Tipo do Assunto Salario tabela TipSal
        ' com campos utilizados na Integração ESocial
        'dado chave    - Cod . tipo do Assunto Salario
        'dado relacao  - nenhum
        ' retorno: tipo de homologacao do assunto salario, "" se nao existir
        Dim BDConsulta As Recordset

        Dim sTabela, sBuffer As String

        ' Se há erro, trap dele e prossiga
        On Error Resume Next
        sTabela = "TIPOSAL"

        sBuffer = "SELECT * FROM " & sTabela & " WHERE "

        CR_fGetTipoSalHmlg = ""

        sBuffer = sBuffer & " cadCodDetAssunto = '" & Replace(pCodTipoSAl, "'", "''") & "'"

        BDConsulta = CR77LibLogin.HSIS.BDConexao.Execute(sBuffer)
        If Not BDConsulta.EOF Then
            If IsDBNull(BDConsulta.Fields("cadTipoSalHmlg").value) Then
                CR_fGetTipoSalHmlg = ""
            Else
                CR_fGetTipoSalHmlg = BDConsulta.Fields("cadTipoSalHmlg").value
            End If
        End If
        If Not BDConsulta Is Nothing Then BDConsulta.Close()
        BDConsulta = Nothing

    End Function

    ''' <summary>
    ''' Returns "" when the report is missing or the query fails. The error branch only sets the
    ''' result and goes to cleanup.
    ''' </summary>
    Public Function CR_fGetTituloRel(pCodIdent As String, pCodRelat As String) As String
        'objetivo: pesquisar descricao de relatorio
        Dim BDConsulta As Recordset
		Dim sBuffer As String
		' Se há erro, trap dele e prossiga
		On Error GoTo CR_fGetTituloRel_Erro
		
		CR_fGetTituloRel = ""
		
		sBuffer = "SELECT * FROM RELDOC_DETAL "
		sBuffer = sBuffer & " WHERE rldCodIdent = '" & Replace(pCodIdent, "'", "''") & "'"
		sBuffer = sBuffer & " AND  rldCodDetal = " & "'" & Replace(pCodRelat, "'", "''") & "'"
		
		BDConsulta = CR77LibLogin.HSIS.BDConexao.Execute(sBuffer)
		If Not BDConsulta.EOF Then
			CR_fGetTituloRel = BDConsulta.Fields("rldDenominacao").value
		End If
		
CR_fGetTituloRel_FIM:
		If Not BDConsulta Is Nothing Then BDConsulta.Close()
		BDConsulta = Nothing
		Exit Function
		
CR_fGetTituloRel_Erro: 
		CR_fGetTituloRel = ""
		Resume CR_fGetTituloRel_FIM
		
	End Function

    ''' <summary>
    ''' This and the next two functions differ only in the table they read. Each returns the column
    ''' title for a question type and answer order, or "" when there is no row. Errors are reported
    ''' through CR_TrataErros and also return "".
    ''' </summary>
    Public Function CR_fGetTituloResp(pTpQuestao As Short, pResp As Short) As String
        Dim oBD As Recordset
        Dim sBuffer As String
        Dim iResult As Short
        ' Se há erro, trap dele e prossiga
        On Error GoTo CR_FsGetTituloResp_Erro

        sBuffer = "SELECT * FROM CRL_TPQUESTAOADM_TITCOL"
        sBuffer = sBuffer & " WHERE "
        sBuffer = sBuffer & " etcTipoQuestao = " & pTpQuestao
        sBuffer = sBuffer & " AND etcNroOrdem = " & pResp

        oBD = CR77LibLogin.HSIS.BDConexao.Execute(sBuffer)

        If oBD.EOF Then
            CR_fGetTituloResp = ""
        Else
            CR_fGetTituloResp = oBD.Fields("etcTituloColuna").value
        End If

CR_FsGetTituloResp_FIM:

        If Not oBD Is Nothing Then oBD.Close()
        oBD = Nothing
        Exit Function

CR_FsGetTituloResp_Erro:
        iResult = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Título Coluna")
        CR_fGetTituloResp = ""
        Resume CR_FsGetTituloResp_FIM

    End Function

    Public Function CR_fGetTituloRespAvalEfic(pTpQuestao As Short, pResp As Short) As String
        Dim oBD As Recordset
        Dim sBuffer As String
        Dim iResult As Short
        ' Se há erro, trap dele e prossiga
        On Error GoTo CR_FsGetTituloRespAvalEfic_Erro

        sBuffer = "SELECT * FROM TRN_TPQUESTAOAVAL_TITCOL"
        sBuffer = sBuffer & " WHERE "
        sBuffer = sBuffer & " etcTipoQuestao = " & pTpQuestao
        sBuffer = sBuffer & " AND etcNroOrdem = " & pResp

        oBD = CR77LibLogin.HSIS.BDConexao.Execute(sBuffer)

        If oBD.EOF Then
            CR_fGetTituloRespAvalEfic = ""
        Else
            CR_fGetTituloRespAvalEfic = oBD.Fields("etcTituloColuna").value
        End If

CR_FsGetTituloRespAvalEfic_FIM:

        If Not oBD Is Nothing Then oBD.Close()
        oBD = Nothing
        Exit Function

CR_FsGetTituloRespAvalEfic_Erro:
        iResult = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Título Coluna")
        CR_fGetTituloRespAvalEfic = ""
        Resume CR_FsGetTituloRespAvalEfic_FIM

    End Function

    Public Function CR_fGetTituloRespEntrDesl(pTpQuestao As Short, pResp As Short) As String
        Dim oBD As Recordset
        Dim sBuffer As String
        Dim iResult As Short
        ' Se há erro, trap dele e prossiga
        On Error GoTo CR_FsGetTituloRespEntrDesl_Erro

        sBuffer = "SELECT * FROM RES_TPQUESTAO_TITCOL"
        sBuffer = sBuffer & " WHERE "
        sBuffer = sBuffer & " etcTipoQuestao = " & pTpQuestao
        sBuffer = sBuffer & " AND etcNroOrdem = " & pResp

        oBD = CR77LibLogin.HSIS.BDConexao.Execute(sBuffer)

        If oBD.EOF Then
            CR_fGetTituloRespEntrDesl = ""
        Else
            CR_fGetTituloRespEntrDesl = oBD.Fields("etcTituloColuna").value
        End If

CR_FsGetTituloRespEntrDesl_FIM:

        If Not oBD Is Nothing Then oBD.Close()
        oBD = Nothing
        Exit Function

CR_FsGetTituloRespEntrDesl_Erro:
        iResult = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Título Coluna")
        CR_fGetTituloRespEntrDesl = ""
        Resume CR_FsGetTituloRespEntrDesl_FIM

    End Function

    ''' <summary>
    ''' Both output parameters are cleared first, so on a miss or an error the caller never sees
    ''' values from an earlier call. The result stays False unless a match is found.
    ''' </summary>
    Public Function CR_fGetTpDepESocial(pCodAssunto As String, ByRef pCodAssuntoRet As String, ByRef pDenominacaoRet As String) As Boolean
        'objetivo: recupera o cod.da correspondencia do assunto sistema x ESOC
        ' na tpdpesoc, recupera a cod.
        'entrada: pCodAssunto - codigo assunto sistema
        '           pCodAssuntoRet -retorna o cod da correspondencia assunto no ESOC
        '               pDenominacaoRet: retorna a denominação do cod retornado na pos pCodAssuntoRet
        'retorno: true se existir associação no ESOC, se nao false
        Dim BDConsulta As Recordset
        Dim sTabela As String, sSql As String

        'Se houver erro, finalizar execução
        On Error GoTo CR_fGetTpDepESocial_Erro

        pCodAssuntoRet = ""
        pDenominacaoRet = ""

        sSql = "SELECT * FROM TIPO_DEPEND, TPDPESOC"
        sSql = sSql & " WHERE tdpTipoDepend='" & Replace(pCodAssunto, "'", "''") & "'"
        ' The join keeps only dependant types that are linked to an ESocial code. A type with no
        ' link returns False even if it exists in TIPO_DEPEND.
        sSql = sSql & " AND tdpESTpDepESocial=cadCodDetAssunto"
        'executar SQL 
        BDConsulta = CR77LibLogin.HSIS.BDConexao.Execute(sSql)

        If Not BDConsulta.EOF Then
            pCodAssuntoRet = "" & BDConsulta.Fields("cadCodDetAssunto").value
            pDenominacaoRet = "" & BDConsulta.Fields("cadDenominacao").value
            CR_fGetTpDepESocial = True
        End If

CR_fGetTpDepESocial_FIM:
        If Not BDConsulta Is Nothing Then BDConsulta.Close()
        BDConsulta = Nothing

        Exit Function

CR_fGetTpDepESocial_Erro:
        Resume CR_fGetTpDepESocial_FIM
    End Function
	
	''' <summary>
	''' A missing row and a situation of two spaces both default to "01". A failed query returns "",
	''' so callers can tell a failure apart from the default.
	''' </summary>
	Public Function CR_fGetUltSitPessoa(pCodPessoa As Long) As String
		' objetivo: carregar a última situação de matricula da pessoa
		Dim BDConsulta As ADODB.Recordset
		Dim sBuffer As String
		' Se há erro, trap dele e prossiga
		On Error GoTo CR_FSgetUltSitPessoa_Erro
		sBuffer = "SELECT * FROM MATRICULA_EXTERNA WHERE"
		sBuffer = sBuffer & " mteCodPessoa=" & pCodPessoa
		
		BDConsulta = CR77LibLogin.HSIS.BDConexao.Execute(sBuffer)
		
		If Not BDConsulta.EOF Then
			If BDConsulta.Fields("mteUltSituacao").value = Space(2) Then
				CR_fGetUltSitPessoa = "01"
			Else
				CR_fGetUltSitPessoa = VB6Methods.Format6(BDConsulta.Fields("mteUltSituacao").value, "0#", 0, 0)
			End If
		Else
			CR_fGetUltSitPessoa = "01"
		End If
		
CR_FSgetUltSitPessoa_FIM: 
		
		If Not BDConsulta Is Nothing Then BDConsulta.Close()
		BDConsulta = Nothing
		Exit Function
		
CR_FSgetUltSitPessoa_Erro: 
		CR_fGetUltSitPessoa = ""
		Resume CR_FSgetUltSitPessoa_FIM
		
	End Function

    ''' <summary>
    ''' -1 means no user row was found, since valid levels are &gt;= 0. The level is also cached in
    ''' mvarUsrNivel.
    ''' </summary>
    Public Function CR_fGetUsrNivel(pUsrID As String) As Short
        'Objetivo: receber o nivel de acesso do usuario
        'Parametros: UsrId = Identificacao Unicado do Usuario
        'Retorno: nivel de acesso>=0

        Dim oRs As Recordset
        Dim sSql As String

        On Error Resume Next

        'Inicializa o NIvel de Acesso do Usuario
        CR_fGetUsrNivel = -1

        sSql = "SELECT usrNvlAcesso FROM SIS_USUARIO WHERE "
        ' The ID is upper-cased before lookup, so the match does not depend on the caller's
        ' casing.
        sSql = sSql & "usrCodigo = '" & Replace(UCase(pUsrID), "'", "''") & "'"

        oRs = CR77LibLogin.HSIS.BDConexao.Execute(sSql)

        If Not oRs.EOF Then
            CR_fGetUsrNivel = oRs.Fields("usrNvlAcesso").value
            mvarUsrNivel = oRs.Fields("usrNvlAcesso").value
        End If

        oRs.Close()
        oRs = Nothing

    End Function

    ''' <summary>
    ''' pSql is supplied by the caller and must return rows only when other tables reference the
    ''' record. Any row shows the message and returns True. An error also returns True, so a failed
    ''' check blocks disabling.
    ''' </summary>
    Public Function CR_fNaoPodeDesabilitar(pSql As String, pOnde As String) As Boolean
        Dim oRs As Recordset, iResult As Integer

        'Se houver erro, emitir mensagem de erro e finalizar execução
        On Error GoTo CR_fNaoPodeDesabilitar_Erro


        oRs = CR77LibLogin.HSIS.BDConexao.Execute(pSql)


        CR_fNaoPodeDesabilitar = False
        If Not oRs.EOF Then
            VB6Methods.MsgBox6("Registro não pode ser desabilitado! Possui referência em outras tabelas!", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Onde: " & pOnde)
            CR_fNaoPodeDesabilitar = True
        End If

CR_fNaoPodeDesabilitar_FIM:
        If Not oRs Is Nothing Then oRs.Close()
        oRs = Nothing
        Exit Function

CR_fNaoPodeDesabilitar_Erro:
        iResult = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verificação de Desabilitação")
        CR_fNaoPodeDesabilitar = True
        Resume CR_fNaoPodeDesabilitar_FIM
    End Function

    ''' <summary>
    ''' The logic is inverted compared with CR_fNaoPodeDesabilitar. Any row returned by pSql means
    ''' the schedule's group is disabled, and the result is False. An error also returns False,
    ''' blocking re-enabling.
    ''' </summary>
    Public Function CR_fPodeHabilitar(pSql As String, pOnde As String) As Boolean
        Dim oRs As Recordset, iResult As Integer

        'Se houver erro, emitir mensagem de erro e finalizar execução
        On Error GoTo CR_fPodeHabilitar_Erro


        oRs = CR77LibLogin.HSIS.BDConexao.Execute(pSql)
        CR_fPodeHabilitar = True
        If Not oRs.EOF Then
            VB6Methods.MsgBox6("Horário vinculado a um grupo de horário desabilitado, Habilite o Grupo de Horário antes.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Onde: " & pOnde)
            CR_fPodeHabilitar = False
        End If

CR_fPodeHabilitar_FIM:
        If Not oRs Is Nothing Then oRs.Close()
        oRs = Nothing
        Exit Function

CR_fPodeHabilitar_Erro:
        iResult = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verificação de Desabilitação")
        CR_fPodeHabilitar = False
        Resume CR_fPodeHabilitar_FIM
    End Function

    ''' <summary>
    ''' Returns a Short instead of a Boolean: 0 allows deletion, and -1 blocks it. -1 is returned
    ''' both when pSql returns a row and when the check fails.
    ''' </summary>
    Public Function CR_fNaoPodeExcluir(pSql As String, pOnde As String) As Short
        Dim oRs As Recordset, iResult As Integer

        'Se houver erro, emitir mensagem de erro e finalizar execução
        On Error GoTo CR_fNaoPodeExcluir_Erro


        oRs = CR77LibLogin.HSIS.BDConexao.Execute(pSql)
        CR_fNaoPodeExcluir = 0
        If Not oRs.EOF Then
            iResult = CR77Lib.oErr.CR_Msg(309, 16, "Onde: " & pOnde)
            CR_fNaoPodeExcluir = -1
        End If

CR_fNaoPodeExcluir_FIM:
        If Not oRs Is Nothing Then oRs.Close()
        oRs = Nothing
        Exit Function

CR_fNaoPodeExcluir_Erro:
        iResult = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verificação de Exclusão")
        CR_fNaoPodeExcluir = -1
        Resume CR_fNaoPodeExcluir_FIM
    End Function

    ''' <summary>
    ''' Returns the last position of this cost-centre level within the code. For example, a start of
    ''' 5 and 3 positions gives 5 + (3 - 1) = 7. Both a missing level and an error give 0.
    ''' </summary>
    Public Function CR_fNroPosCCu(pNroParam As Short) As Short

        Dim BDConsulta As Recordset
        Dim sBuffer As String
        ' Se há erro, trap dele e prossiga
        On Error GoTo CR_fNroPosCCu_Erro

        sBuffer = "SELECT * FROM ESTRUTURA_CENTRO_CUSTO "
        sBuffer = sBuffer & " WHERE escCentrCusNroSeql=" & pNroParam

        'executar SQL 
        BDConsulta = CR77LibLogin.HSIS.BDConexao.Execute(sBuffer)

        If BDConsulta.EOF Then
            CR_fNroPosCCu = 0
        Else
            CR_fNroPosCCu = BDConsulta.Fields("escCentrCusPosInic").value + (BDConsulta.Fields("escCentrCusQtdePos").value - 1)
        End If

CR_fNroPosCCu_FIM:
        'fechar conjunto de dados
        If Not BDConsulta Is Nothing Then BDConsulta.Close()
        BDConsulta = Nothing
        Exit Function

CR_fNroPosCCu_Erro:

        CR_fNroPosCCu = 0
        Resume CR_fNroPosCCu_FIM

    End Function

    ''' <summary>
    ''' Same calculation as CR_fNroPosCCu, applied to the location structure. A start of 1 and 4
    ''' positions gives 4. Both a missing level and an error give 0.
    ''' </summary>
    Public Function CR_fNroPosLot(pNroParam As Short) As Short
        'obj: retornar nro de posicoes acumulado de uma lotacao
        'ent: consiste se há alguma estrutura menor que a informada, 
        'ret: nro de posições acumulado de uma lotacao

        Dim BDConsulta As Recordset
        Dim sBuffer As String
        ' Se há erro, trap dele e prossiga
        On Error GoTo CR_fNroPosLot_Erro
        sBuffer = "SELECT * FROM ESTRUTURA_LOTACAO "
        sBuffer = sBuffer & " WHERE eslLotacaoNroSeql=" & pNroParam

        'executar SQL 
        BDConsulta = CR77LibLogin.HSIS.BDConexao.Execute(sBuffer)

        If BDConsulta.EOF Then
            CR_fNroPosLot = 0
        Else
            CR_fNroPosLot = BDConsulta.Fields("eslLotacaoPosInic").value + (BDConsulta.Fields("eslLotacaoQtdePos").value - 1)
        End If

CR_fNroPosLot_FIM:
        'fechar
        If Not BDConsulta Is Nothing Then BDConsulta.Close()
        BDConsulta = Nothing
        Exit Function

CR_fNroPosLot_Erro:
        CR_fNroPosLot = 0
        Resume CR_fNroPosLot_FIM

    End Function

    Public Function CR_fNroQbrLot() As Short
        'obj: retornar qbra
        'ent: consiste se há alguma estrutura menor que a informada, 
        'ret: nro de posições acumulado de uma lotacao

        Dim BDConsulta As Recordset
        Dim sBuffer As String
        ' Se há erro, trap dele e prossiga
        On Error GoTo CR_fbrLot_Erro
        sBuffer = "SELECT * FROM ESTRUTURA_LOTACAO "
        ' The descending order puts the highest sequence number in the first row, and only that
        ' row is read. An empty table gives 0.
        sBuffer = sBuffer & " ORDER BY eslLotacaoNroSeql DESC"

        'executar SQL 
        BDConsulta = CR77LibLogin.HSIS.BDConexao.Execute(sBuffer)

        If BDConsulta.EOF Then
            CR_fNroQbrLot = 0
        Else
            CR_fNroQbrLot = BDConsulta.Fields("eslLotacaoNroSeql").value
        End If

CR_fbrLot_FIM:
        'fechar
        If Not BDConsulta Is Nothing Then BDConsulta.Close()
        BDConsulta = Nothing
        Exit Function

CR_fbrLot_Erro:
        CR_fNroQbrLot = 0
        Resume CR_fbrLot_FIM

    End Function

	''' <summary>
	''' Needs mvarCodEmpresa set, since the company filter comes from it and not from a parameter.
	''' The result is trimmed, and a missing row gives "".
	''' </summary>
	Public Function CR_fPesqPrFil(pNroFilial As Integer, pNroPar As Short) As String
		'objetivo: monta parametro de Filial concatenado com empresa 
		'entrada: codigo de empresa, nro da filial e nro de parametro
		'retorno: parametro correspondente a filial e "" se não encontrado
		Dim BDConsulta As Recordset
		Dim sBuffer As String
		' Se há erro, trap dele e prossiga
		On Error GoTo CR_fPesqPrFil_Erro
		
		sBuffer = "SELECT * FROM PARAMETRO_FILIAL "
		sBuffer = sBuffer & " WHERE parFilCodEmpresa = '" & Replace(mvarCodEmpresa, "'", "''") & "'"
		sBuffer = sBuffer & " AND parFilNroFilial = " & Val(pNroFilial)
		sBuffer = sBuffer & " AND parFilNroSequencial= " & pNroPar
		
		'executar SQL 
		BDConsulta = CR77LibLogin.HSIS.BDConexao.Execute(sBuffer)
		
		If Not BDConsulta.EOF Then
			CR_fPesqPrFil = Trim(BDConsulta.Fields("parFilConteudoParam").value)
		Else
			CR_fPesqPrFil = ""
		End If
CR_fPesqPrFil_FIM: 
		
		If Not BDConsulta Is Nothing Then BDConsulta.Close()
		BDConsulta = Nothing
		Exit Function
		
CR_fPesqPrFil_Erro: 
		Dim iResult As Short
		CR_fPesqPrFil = ""
		iResult = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Parâmetro de Filial")
		' If CR_TrataErros returns 4, the failing statement is retried. If it returns 5, execution
		' continues after it. Any other value ends the function with "".
		Select Case iResult
			Case 4
				Resume 
			Case 5
				Resume Next
		End Select
		Resume CR_fPesqPrFil_FIM
	End Function
	
	''' <summary>
	''' Needs mvarCodEmpresa set. Errors are reported, the function returns "", and the lookup is
	''' not retried.
	''' </summary>
	Public Function CR_fPesqPrGrp(pCodGRPS As Short, pNroPar As Short) As String
		'objetivo: recuperar parametro grupo - tabela de parametro grps
		' com campos utilizados na Integração ponto
		'dado chave    - Cod do Grupos da empresa e no de parametro
		'dado relacao  - conteudo parametro
		' retorno: conteudo do parametro em nivel de grps, "" se nao encontrado
		' se houver erro, emitir critica
		Dim BDConsulta As Recordset
		
		Dim sBuffer As String
		' Se há erro, trap dele e prossiga
		On Error GoTo CR_fPesqPrGrp_Erro
		
		
		sBuffer = "SELECT * FROM PARAMETRO_GRPS "
		sBuffer = sBuffer & " WHERE parGrpCodEmpresa = '" & Replace(mvarCodEmpresa, "'", "''") & "'"
		sBuffer = sBuffer & " AND parGrpCodGrps = " & Val(pCodGRPS)
		sBuffer = sBuffer & " AND parGrpNroSequencial= " & pNroPar
		
		'executar SQL
		BDConsulta = CR77LibLogin.HSIS.BDConexao.Execute(sBuffer)
		'se houver parametro em nivel de grps, aceita este
		If Not BDConsulta.EOF Then
			' Prefixing "" lets a null content value pass through Trim as "".
			CR_fPesqPrGrp = Trim("" & BDConsulta.Fields("parGrpConteudoParametro").value)
		Else
			CR_fPesqPrGrp = ""
		End If
		
CR_fPesqPrGrp_FIM: 
		
		'fechar conjunto de dados
		If Not BDConsulta Is Nothing Then BDConsulta.Close()
		BDConsulta = Nothing
		Exit Function
		
CR_fPesqPrGrp_Erro: 
		Dim iResult As Short
		CR_fPesqPrGrp = ""
		iResult = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Parâmetro de Grps")
		Resume CR_fPesqPrGrp_FIM
	End Function
	
	''' <summary>
	''' Tests whether any other holiday booking of the person overlaps the given range, endpoints
	''' included. For example, an existing booking from day 10 to 20 clashes with a new one from 20
	''' to 25, because both contain day 20.
	''' </summary>
	Public Function CR_fPessoaComFerias(pCPess As Integer, pDataInicio As String, pDataTermino As String, pDataPerAqs As String, pNroPeriodo As Short) As Boolean
		'objetivo: verificar se pessoa possui outras programações de férias no intervalo das férias sendo programadas
		'entrada: codpessoa, datainicio, datatermino, data perido aquisitivo e nro de periodo de gozo das férias
		'retorno: true-existem programações que chocam
		Dim BDConsulta As Recordset '        Objeto de dados para consulta de registros
		Dim sBuffer As String
		On Error GoTo CR_fPessoaComFerias_Erro
		
		sBuffer = "SELECT prfCodPessoa FROM PROGRAMACAO_FERIAS WHERE "
		sBuffer = sBuffer & " prfCodPessoa=" & pCPess
		sBuffer = sBuffer & " AND prfInicUsofruicao <=" & CR77Lib.oLib.CR_FormatData(pDataTermino, mvarTipoBanco)
		sBuffer = sBuffer & " AND prfFimUsofruicao >=" & CR77Lib.oLib.CR_FormatData(pDataInicio, mvarTipoBanco)
		' The booking being edited is excluded: same acquisition-period start and same leave
		' period number. Any other period number within the same acquisition start still counts as
		' a clash.
		sBuffer = sBuffer & " AND (prfInicPerAquisitivo <>" & CR77Lib.oLib.CR_FormatData(pDataPerAqs, mvarTipoBanco)
		sBuffer = sBuffer & " OR (prfInicPerAquisitivo =" & CR77Lib.oLib.CR_FormatData(pDataPerAqs, mvarTipoBanco)
		sBuffer = sBuffer & " AND prfNroPeriodoGozo <>" & pNroPeriodo & "))"
		
		BDConsulta = CR77LibLogin.HSIS.BDConexao.Execute(sBuffer)
		If BDConsulta.EOF Then
			CR_fPessoaComFerias = False
		Else
			CR_fPessoaComFerias = True
		End If
		
CR_fPessoaComFerias_FIM: 
		If Not BDConsulta Is Nothing Then BDConsulta.Close()
		BDConsulta = Nothing
		Exit Function
		
' An error returns False, which reads as "no clash".
CR_fPessoaComFerias_Erro: 
		CR_fPessoaComFerias = False
		Resume CR_fPessoaComFerias_FIM
	End Function
	
	''' <summary>
	''' Unlike CR_fPessoaComFerias, this needs an exact match on both leave dates, not an overlap.
	''' Only the first matching row's acquisition dates are returned.
	''' </summary>
	Public Function CR_f77BuscaPAqsProgFer(pCodPessoa As Integer, pCompet As Integer, pDataInicio As String, pDataTermino As String, ByRef pDtIniPerAqs As String, ByRef pDtFimPerAqs As String) As Boolean
		'objetivo: verifica se existe progr.férias para a pessoa,competencia, datainicio e datafim
		' verifica se data inicio e fim previstas estão dentro do periodo de gozo das férias
		'entrada: cod pessoa, competencia, datas de gozo previstas
		'retorno: true - achou programação para este periodo, false - não achou
		Dim BDConsulta As Recordset '        Objeto de dados para consulta de registros
		Dim sBuffer As String
		On Error GoTo CR_f77BuscaPAqsProgFer_Erro
		
		' The outputs are cleared first, so a miss or an error leaves them empty.
		pDtIniPerAqs = ""
		pDtFimPerAqs = ""
		
		sBuffer = "SELECT * FROM PROGRAMACAO_FERIAS WHERE "
		sBuffer = sBuffer & " prfCodPessoa=" & pCodPessoa
		sBuffer = sBuffer & " AND prfCompetFerias =" & pCompet
		sBuffer = sBuffer & " AND prfInicUsofruicao =" & CR77Lib.oLib.CR_FormatData(pDataInicio, mvarTipoBanco)
		sBuffer = sBuffer & " AND prfFimUsofruicao =" & CR77Lib.oLib.CR_FormatData(pDataTermino, mvarTipoBanco)
		
		BDConsulta = CR77LibLogin.HSIS.BDConexao.Execute(sBuffer)
		If BDConsulta.EOF Then
			CR_f77BuscaPAqsProgFer = False
		Else
			CR_f77BuscaPAqsProgFer = True
			pDtIniPerAqs = BDConsulta.Fields("prfInicPerAquisitivo").value
			pDtFimPerAqs = BDConsulta.Fields("prfFimPerAquisitivo").value
		End If
		
CR_f77BuscaPAqsProgFer_FIM: 
		If Not BDConsulta Is Nothing Then BDConsulta.Close()
		BDConsulta = Nothing
		Exit Function
		
CR_f77BuscaPAqsProgFer_Erro: 
		CR_f77BuscaPAqsProgFer = False
		Resume CR_f77BuscaPAqsProgFer_FIM
	End Function
	
	''' <summary>
	''' Only the first selection row for the person and competence is read. On a miss or an error,
	''' the outputs keep the defaults set below, and the result is False.
	''' </summary>
	Public Function CR_f77BuscaPAqsSelResc(pCodPessoa As Integer, pCompet As Integer, ByRef pDtIniPerAqs As String, ByRef pNroAvosVenc As Short, ByRef pNroAvosprop As Short) As Boolean
		'objetivo: verifica se existe seleção de rescisão para a pessoa e competencia
		'entrada: cod pessoa, competencia
		'retorno: true - achou seleção, com os dados da selecao da rescisao nos parametros
		Dim BDConsulta As Recordset '        Objeto de dados para consulta de registros
		Dim sBuffer As String
		On Error GoTo CR_f77BuscaPAqsSelResc_Erro
		
		pDtIniPerAqs = ""
		pNroAvosVenc = 0
		pNroAvosprop = 0
		
		sBuffer = "SELECT * FROM SELECAO_RESCISAO WHERE"
		sBuffer = sBuffer & " rscCodPessoa=" & pCodPessoa
		sBuffer = sBuffer & " AND rscCompetRescisao =" & pCompet
		
		BDConsulta = CR77LibLogin.HSIS.BDConexao.Execute(sBuffer)
		
		If BDConsulta.EOF Then
			CR_f77BuscaPAqsSelResc = False
		Else
			CR_f77BuscaPAqsSelResc = True
			pDtIniPerAqs = BDConsulta.Fields("rscDtInicPerAquisitivo").value
			pNroAvosVenc = BDConsulta.Fields("rscAvosFeriasVenc").value
			pNroAvosprop = BDConsulta.Fields("rscAvosFeriasProp").value
		End If
		
CR_f77BuscaPAqsSelResc_FIM: 
		If Not BDConsulta Is Nothing Then BDConsulta.Close()
		BDConsulta = Nothing
		Exit Function
		
CR_f77BuscaPAqsSelResc_Erro: 
		CR_f77BuscaPAqsSelResc = False
		Resume CR_f77BuscaPAqsSelResc_FIM
	End Function
End Class
