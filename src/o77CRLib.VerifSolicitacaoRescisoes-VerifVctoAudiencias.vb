' Checks the database for open items of a company and returns a Short flag that callers test:
' pending rescission, 13th-salary advance, dependent and benefit requests, a person's type against
' a company/payroll type, and hearings falling within a number of days. Every query goes through
' HSIS.BDConexao.Execute and is read forward only with EOF and MoveNext. When pTipoPesquisa is 2,
' the request and hearing checks first create a CRGerenciadorResumos and write its header. They
' then add one text line per row and finally call CR_ExibeResumo. Each function has an On Error
' handler that reports through CR77Lib.oErr.CR_TrataErros and resumes at Documento_Visual_Final,
' which closes the recordset and assigns the return value.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Friend Class o77CRLib
	
	
	'Verifica se existem solicitações de rescisão pendentes
	Public Function CR_fVerifSolicitacaoRescisoes(ByVal pCodEmpresa As String, ByVal pTipoPesquisa As Short) As Short
		
		' Any runtime error from here on, including a failed Execute or a bad field read, jumps to
		' TrataErro, and the function then returns 0.
		On Error GoTo TrataErro
		
		Dim MeuSQL As String
		Dim rs As ADODB.Recordset
		Dim vRetorno As Short
		' Stays Nothing unless pTipoPesquisa is 2, so the row loop below is entered only in that
		' mode.
		Dim xResumo As CRResMgr80.CRGerenciadorResumos
		
		MeuSQL = ""
		
		' The header is written before the query runs. If no row is found, the summary is never
		' shown, because the early exit skips CR_ExibeResumo.
		If pTipoPesquisa = 2 Then
			xResumo = New CRResMgr80.CRGerenciadorResumos
			With xResumo
				.CR_DirTemp = CR77LibLogin.HSIS.DiretorioTemp
				.CR_Formato = 0 'crRESNomeLivre
				.CR_NomeArquivo = "SolicRescisoes"
				.CR_NroEstacao = CR77LibLogin.HSIS.NroEstacao
				.CR_Titulo = "Relação das Solicitações de rescisão existentes"
				.CR_GravaTexto(CR77LibLogin.HSIS.CodEmpresa & " - " & CR77LibLogin.HSIS.NomeEmpresa)
				.CR_GravaTexto("Existem solicitações pendentes:")
				.CR_GravaTexto("Data da verificação: " & Today)
				.CR_GravaTexto("Arquivo: SolicRescisoes")
				.CR_GravaTexto("*---------------------------------")
			End With
		End If
		
		vRetorno = 0
		
        MeuSQL = "SELECT * FROM REM_SOLICITACAO_RESCISAO"
		' Doubling single quotes keeps a quote inside pCodEmpresa from closing the SQL string
		' literal early.
		MeuSQL = MeuSQL & " WHERE CodEmpresa ='" & Replace(pCodEmpresa, "'", "''") & "'"
		
        ' Only rows whose Situacao is 0 count as pending. Any other value is excluded from both
        ' the flag and the listing.
        MeuSQL = MeuSQL & " AND Situacao = 0"

        rs = HSIS.BDConexao.Execute(MeuSQL)

        ' With no pending rows, vRetorno stays 0 and control goes straight to cleanup.
        If rs.EOF Then
            GoTo Documento_Visual_Final
        End If
			
		If rs.EOF Then
			vRetorno = 0
		Else
			' Any pending row sets the flag to 1, whatever pTipoPesquisa is, so mode 1 is a pure
			' existence check with no listing.
			vRetorno = 1
			If pTipoPesquisa = 2 Then
                Do While Not rs.EOF

                    ' Pads the request number to a 10-character column, e.g. "123" gets Space(7).
                    ' A number longer than 10 characters makes Space get a negative count, which
                    ' raises an error and ends in TrataErro with a 0 result. The requester is
                    ' printed as the name CR_fGetNomePessoa gives for CodSolicitante.
                    xResumo.CR_GravaTexto("Número da solicitação: " & rs.Fields("NroSolicitacao").Value & Space(10 - VBLibrary.VB6Methods.Len6(rs.Fields("NroSolicitacao").Value)) & " Requisitante: " & CR77Lib.oModObj.CR_fGetNomePessoa(rs.Fields("CodSolicitante").Value))

                    rs.MoveNext()
                Loop
                ' Shown only after every row has been written, so the summary contains the full
                ' list.
                xResumo.CR_ExibeResumo(True)
			End If
		End If
		
' Shared exit for the normal, empty and error paths. rs may still be Nothing if the error happened
' before Execute returned.
Documento_Visual_Final: ' Finaliza a rotina
		
		'UPGRADE_NOTE: Object rs may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		If Not rs Is Nothing Then
			rs.Close()
		End If
		'UPGRADE_NOTE: Object rs may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		rs = Nothing
		
		' The function's result is assigned only here, so every path must pass through this label
		' to return a value.
		CR_fVerifSolicitacaoRescisoes = vRetorno
		
		Exit Function
' Forces the result to 0 on error, so a caller cannot tell a failure apart from "no pending
' requests".
TrataErro: 
		vRetorno = 0
		Dim vTmp As Short
		vTmp = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica Solicitações de rescisão")
		' Resuming at the label, not just exiting, makes sure the recordset is closed after an
		' error.
		Resume Documento_Visual_Final
		Resume
		CR_fVerifSolicitacaoRescisoes = vRetorno
		
	End Function
	
	'Verifica se existem solicitações de Adiantamento de 13
	Public Function CR_fVerifSolicitacaoAdto13s(ByVal pCodEmpresa As String, ByVal pTipoPesquisa As Short) As Short

		' Same flow as the rescission check, run against REM_SOLICITACAO_ADTO13, with the report
		' file named SolicADTO13s.
		On Error GoTo TrataErro
		
		Dim MeuSQL As String
		Dim rs As ADODB.Recordset
		Dim vRetorno As Short
		Dim xResumo As CRResMgr80.CRGerenciadorResumos
		
		MeuSQL = ""
		
		If pTipoPesquisa = 2 Then
			xResumo = New CRResMgr80.CRGerenciadorResumos
			With xResumo
				.CR_DirTemp = CR77LibLogin.HSIS.DiretorioTemp
				.CR_Formato = 0 'crRESNomeLivre
				.CR_NomeArquivo = "SolicADTO13s"
				.CR_NroEstacao = CR77LibLogin.HSIS.NroEstacao
				.CR_Titulo = "Relação das Solicitações de Adiantamento de 13º existentes"
				.CR_GravaTexto(CR77LibLogin.HSIS.CodEmpresa & " - " & CR77LibLogin.HSIS.NomeEmpresa)
				.CR_GravaTexto("Existem solicitações pendentes:")
				.CR_GravaTexto("Data da verificação: " & Today)
				.CR_GravaTexto("Arquivo: SolicADTO13s")
				.CR_GravaTexto("*---------------------------------")
			End With
		End If
		
		vRetorno = 0
		
		MeuSQL = "SELECT * FROM REM_SOLICITACAO_ADTO13"
		MeuSQL = MeuSQL & " WHERE CodEmpresa ='" & Replace(pCodEmpresa, "'", "''") & "'"

        ' This table marks pending rows with a status column equal to 0, not Situacao.
        MeuSQL = MeuSQL & " AND status = 0"

        rs = HSIS.BDConexao.Execute(MeuSQL)

        ' No rows means a 0 result and no summary shown.
        If rs.EOF Then
            GoTo Documento_Visual_Final
        End If

		If rs.EOF Then
			vRetorno = 0
		Else
			vRetorno = 1
			If pTipoPesquisa = 2 Then
                Do While Not rs.EOF

                    ' Same 10-character padding rule as the rescission listing; request numbers
                    ' over 10 characters end in the error handler.
                    xResumo.CR_GravaTexto("Número da solicitação: " & rs.Fields("NroSolicitacao").Value & Space(10 - VBLibrary.VB6Methods.Len6(rs.Fields("NroSolicitacao").Value)) & " Requisitante: " & CR77Lib.oModObj.CR_fGetNomePessoa(rs.Fields("CodSolicitante").Value))
                    rs.MoveNext()
                Loop
                xResumo.CR_ExibeResumo(True)
			End If
		End If
		
Documento_Visual_Final: ' Finaliza a rotina
		
		'UPGRADE_NOTE: Object rs may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		If Not rs Is Nothing Then
			rs.Close()
		End If
		'UPGRADE_NOTE: Object rs may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		rs = Nothing
		
		CR_fVerifSolicitacaoAdto13s = vRetorno
		
		Exit Function
TrataErro: 
		vRetorno = 0
		Dim vTmp As Short
		' The context text passed to CR_TrataErros identifies this check in the reported error.
		vTmp = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica Solicitações de Adiantamentos 13º")
		Resume Documento_Visual_Final
		Resume
		CR_fVerifSolicitacaoAdto13s = vRetorno
		
	End Function

    ''' <summary>
    ''' Same flow as the rescission check, run against REM_SOLICITACAO_DEPEND where status is 0,
    ''' writing to SolicDEPENDs. Returns 1 when any such row exists, otherwise 0, and also 0 on
    ''' error.
    ''' </summary>
    Public Function CR_fVerifSolicitacaoDEPENDs(ByVal pCodEmpresa As String, ByVal pTipoPesquisa As Short) As Short

        On Error GoTo TrataErro

        Dim MeuSQL As String
        Dim rs As ADODB.Recordset
        Dim vRetorno As Short
        Dim xResumo As CRResMgr80.CRGerenciadorResumos

        MeuSQL = ""

        If pTipoPesquisa = 2 Then
            xResumo = New CRResMgr80.CRGerenciadorResumos
            With xResumo
                .CR_DirTemp = CR77LibLogin.HSIS.DiretorioTemp
                .CR_Formato = 0 'crRESNomeLivre
                .CR_NomeArquivo = "SolicDEPENDs"
                .CR_NroEstacao = CR77LibLogin.HSIS.NroEstacao
                .CR_Titulo = "Relação das Solicitações de Adiantamento de 13º existentes"
                .CR_GravaTexto(CR77LibLogin.HSIS.CodEmpresa & " - " & CR77LibLogin.HSIS.NomeEmpresa)
                .CR_GravaTexto("Existem solicitações pendentes:")
                .CR_GravaTexto("Data da verificação: " & Today)
                .CR_GravaTexto("Arquivo: SolicDEPENDs")
                .CR_GravaTexto("*---------------------------------")
            End With
        End If

        vRetorno = 0

        MeuSQL = "SELECT * FROM REM_SOLICITACAO_DEPEND"
        MeuSQL = MeuSQL & " WHERE CodEmpresa ='" & Replace(pCodEmpresa, "'", "''") & "'"

        ' Only status 0 rows are treated as pending.
        MeuSQL = MeuSQL & " AND status = 0"

        rs = HSIS.BDConexao.Execute(MeuSQL)

        If rs.EOF Then
            GoTo Documento_Visual_Final
        End If

        If rs.EOF Then
            vRetorno = 0
        Else
            vRetorno = 1
            If pTipoPesquisa = 2 Then
                Do While Not rs.EOF

                    ' The line layout matches the other request listings: the number padded to 10
                    ' characters, then the requester name.
                    xResumo.CR_GravaTexto("Número da solicitação: " & rs.Fields("NroSolicitacao").Value & Space(10 - VBLibrary.VB6Methods.Len6(rs.Fields("NroSolicitacao").Value)) & " Requisitante: " & CR77Lib.oModObj.CR_fGetNomePessoa(rs.Fields("CodSolicitante").Value))
                    rs.MoveNext()
                Loop
                xResumo.CR_ExibeResumo(True)
            End If
        End If

Documento_Visual_Final: ' Finaliza a rotina

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing

        CR_fVerifSolicitacaoDEPENDs = vRetorno

        Exit Function
TrataErro: 
        vRetorno = 0
        Dim vTmp As Short
        vTmp = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica Solicitações de Adiantamentos 13º")
        Resume Documento_Visual_Final
        Resume
        CR_fVerifSolicitacaoDEPENDs = vRetorno

    End Function

    ''' <summary>
    ''' Same flow as the other request checks, run against SOLICITACAO_BENEF where status is 0,
    ''' writing to SolicBENEFs. Returns 1 when any such row exists, otherwise 0, and also 0 on
    ''' error.
    ''' </summary>
    Public Function CR_fVerifSolicitacaoBENEFs(ByVal pCodEmpresa As String, ByVal pTipoPesquisa As Short) As Short

        On Error GoTo TrataErro

        Dim MeuSQL As String
        Dim rs As ADODB.Recordset
        Dim vRetorno As Short
        Dim xResumo As CRResMgr80.CRGerenciadorResumos

        MeuSQL = ""

        If pTipoPesquisa = 2 Then
            xResumo = New CRResMgr80.CRGerenciadorResumos
            With xResumo
                .CR_DirTemp = CR77LibLogin.HSIS.DiretorioTemp
                .CR_Formato = 0 'crRESNomeLivre
                .CR_NomeArquivo = "SolicBENEFs"
                .CR_NroEstacao = CR77LibLogin.HSIS.NroEstacao
                .CR_Titulo = "Relação das Solicitações de Beneficios existentes"
                .CR_GravaTexto(CR77LibLogin.HSIS.CodEmpresa & " - " & CR77LibLogin.HSIS.NomeEmpresa)
                .CR_GravaTexto("Existem solicitações pendentes:")
                .CR_GravaTexto("Data da verificação: " & Today)
                .CR_GravaTexto("Arquivo: SolicBENEFs")
                .CR_GravaTexto("*---------------------------------")
            End With
        End If

        vRetorno = 0

        ' This table name has no REM_ prefix, unlike the other three request tables.
        MeuSQL = "SELECT * FROM SOLICITACAO_BENEF"
        MeuSQL = MeuSQL & " WHERE CodEmpresa ='" & Replace(pCodEmpresa, "'", "''") & "'"

        MeuSQL = MeuSQL & " AND status = 0"

        rs = HSIS.BDConexao.Execute(MeuSQL)

        If rs.EOF Then
            GoTo Documento_Visual_Final
        End If

        If rs.EOF Then
            vRetorno = 0
        Else
            vRetorno = 1
            If pTipoPesquisa = 2 Then
                Do While Not rs.EOF

                    ' The padding rule is the same, so request numbers over 10 characters raise an
                    ' error and the result is 0.
                    xResumo.CR_GravaTexto("Número da solicitação: " & rs.Fields("NroSolicitacao").Value & Space(10 - VBLibrary.VB6Methods.Len6(rs.Fields("NroSolicitacao").Value)) & " Requisitante: " & CR77Lib.oModObj.CR_fGetNomePessoa(rs.Fields("CodSolicitante").Value))
                    rs.MoveNext()
                Loop
                xResumo.CR_ExibeResumo(True)
            End If
        End If

Documento_Visual_Final: ' Finaliza a rotina

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing

        CR_fVerifSolicitacaoBENEFs = vRetorno

        Exit Function
TrataErro: 
        vRetorno = 0
        Dim vTmp As Short
        vTmp = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica Solicitações de Adiantamentos 13º")
        Resume Documento_Visual_Final
        Resume
        CR_fVerifSolicitacaoBENEFs = vRetorno

    End Function
	
	
	' [ Verifica se a Pessoa é do mesmo tipo da Empresa/TPFolha ]
	Public Function CR_fVerifTpPessFolha(ByVal pCodPessoa As Integer, ByVal pEmpTpFolha As String, ByVal pTpFolha As String) As Short
		
		' Returns 0 when the person's type is allowed for the given company and payroll type, and
		' -1 in every other case: no such person, a null person type, no matching
		' TIPOFOLHA_TIPOPESSOA row, or an error. Callers must test for 0, not for a nonzero value.
		On Error GoTo TrataErro
		
		Dim MeuSQL As String
		Dim rs As ADODB.Recordset
		
		Dim vTpPessoa As String
		Dim vRetorno As Short
		
		MeuSQL = ""
		
		' [ Descobre o Tipo da Pessoa
		MeuSQL = "SELECT * FROM PESSOA_PESS" & " WHERE pesCodPessoa = " & pCodPessoa
        ' pCodPessoa is an Integer, so it is put into the SQL unquoted as a number.
        rs = HSIS.BDConexao.Execute(MeuSQL)

        If Not rs.EOF() Then
            If Not IsDBNull(rs.Fields("pesTipoPessoa").Value) Then
                ' Concatenating with "" turns the field value into a String for use in the next
                ' query.
                vTpPessoa = "" & rs.Fields("pesTipoPessoa").Value
            Else
                vRetorno = -1

                GoTo Documento_Visual_Final
            End If
        Else
            ' An unknown person code gives -1 without running the second query.
            vRetorno = -1

            GoTo Documento_Visual_Final
        End If


        ' [ Compatibiliza a Pessoa ]
        MeuSQL = "SELECT * FROM TIPOFOLHA_TIPOPESSOA"
        MeuSQL = MeuSQL & " WHERE ttpCodEmpresa='" & Replace(pEmpTpFolha, "'", "''") & "'"
        MeuSQL = MeuSQL & " AND ttpTipoFolha='" & Replace(pTpFolha, "'", "''") & "'"
        MeuSQL = MeuSQL & " AND ttpTipoPessoa='" & Replace(vTpPessoa, "'", "''") & "'"
        ' The first recordset is closed before rs is reused, so only the compatibility query's
        ' recordset is left for cleanup to close.
        rs.Close()
        rs = Nothing
        rs = HSIS.BDConexao.Execute(MeuSQL)

        ' The pair is compatible if at least one row links the company, payroll type and person
        ' type.
        If Not rs.EOF Then
            vRetorno = 0
        Else
            vRetorno = -1
        End If

Documento_Visual_Final:

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing
        MeuSQL = ""

        CR_fVerifTpPessFolha = vRetorno

        Exit Function
TrataErro: 
        Dim vTmp As Short
        ' Reports with ErrorToString rather than Err.Description. The result is then forced to -1,
        ' the same as "not compatible".
        vTmp = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString, 0, "Verifica TipoPessoa Folha")
        vRetorno = -1
        Resume Documento_Visual_Final

    End Function
	
	
	' [ Verifica datas de audiências a Vencer ]
	Public Function CR_fVerifVctoAudiencias(ByVal pCodEmpresa As String, ByVal pDiasPrazo As Short, ByVal pTipoPesquisa As Short) As Short
		
		' Returns 1 when at least one hearing of an open process for HSIS.CodEmpresa falls between
		' today and today plus pDiasPrazo days, otherwise 0. pCodEmpresa does not take part in the
		' query.
		Dim MeuSQL As String
		Dim rs As ADODB.Recordset
		Dim vRetorno As Short
		Dim xResumo As CRResMgr80.CRGerenciadorResumos
		Dim vDataLimite As Date
		Dim xProcesso As String
		Dim xAudiencia As String
		
		MeuSQL = ""
		
		' Set after the declarations, so errors anywhere in the body, including in the zero-days
		' branch, reach TrataErro.
		On Error GoTo TrataErro
		
		vRetorno = 0
		
		'   Se o parâmetro de Dias de prazo for ZERO não processa nada.
		If pDiasPrazo = 0 Then
		Else
			
			' Reached only when pDiasPrazo is nonzero. With zero, rs stays Nothing and the
			' function returns 0 through the shared exit.
			If pTipoPesquisa = 2 Then
				xResumo = New CRResMgr80.CRGerenciadorResumos
				With xResumo
					.CR_DirTemp = CR77LibLogin.HSIS.DiretorioTemp
					.CR_Formato = 0 'crRESNomeLivre
					.CR_NomeArquivo = "AudienciaVenc"
					.CR_NroEstacao = CR77LibLogin.HSIS.NroEstacao
					.CR_Titulo = "Relação de audiências a Vencer em " & CStr(pDiasPrazo) & " Dias"
					.CR_GravaTexto(CR77LibLogin.HSIS.CodEmpresa & " - " & CR77LibLogin.HSIS.NomeEmpresa)
					.CR_GravaTexto("Data Corrente: " & Today)
					.CR_GravaTexto("Arquivo: AudienciaVenc")
					.CR_GravaTexto("*---------------------------------")
				End With
			End If
			
			' Starts the window at today's date, built through a dd/mm/yyyy text round trip and
			' parsed back with CDate.
			vDataLimite = CDate(VBLibrary.VB6Methods.Format6(Today, "dd/mm/yyyy", 0, 0))
			' With pDiasPrazo 15, the limit is 15 days after today, and BETWEEN includes both
			' today and that day. A negative value puts the limit before today, so the range
			' matches no rows.
			vDataLimite = VBLibrary.VB6VariantMethods.DateAdd6("d", pDiasPrazo, vDataLimite)
			
			' Mode 1 only sets the flag. Any other value takes the listing branch, which writes to
			' the xResumo created above for mode 2.
			If pTipoPesquisa = 1 Then
				MeuSQL = "SELECT "

                MeuSQL = MeuSQL & " CPJ_PROCESSO.CodEmpresa, CPJ_PROCESSO.Reclamacao1, CPJ_PROCESSO.Reclamacao2, CPJ_PROCESSO.Reclamacao3, CPJ_PROCESSO.Reclamacao4, "
                MeuSQL = MeuSQL & " CPJ_FASE_AUDIENCIA.DataAudiencia , CPJ_FASE_AUDIENCIA.HoraAudiencia, "
                MeuSQL = MeuSQL & " CPJ_FASE_AUDIENCIA.Processo, CPJ_ADVOGADO_DEFESA.Nome, CPJ_MOTIVO_AUDIENCIA.Denominacao, CPJ_PROCESSO.DataEncerramento "
                MeuSQL = MeuSQL & " FROM (((CPJ_PROCESSO CPJ_PROCESSO INNER JOIN CPJ_PROCESSO_FASE CPJ_PROCESSO_FASE "
                MeuSQL = MeuSQL & " ON CPJ_PROCESSO.NUMERO=CPJ_PROCESSO_FASE.NUMERO) "
                MeuSQL = MeuSQL & " LEFT OUTER JOIN CPJ_ADVOGADO CPJ_ADVOGADO_DEFESA "
                MeuSQL = MeuSQL & " ON CPJ_PROCESSO.CODADVDEFESA=CPJ_ADVOGADO_DEFESA.CODIGO) "
                MeuSQL = MeuSQL & " INNER JOIN CPJ_FASE_AUDIENCIA CPJ_FASE_AUDIENCIA "
                ' An audience row must match the process phase on number, phase type and phase
                ' date, so only hearings tied to a recorded phase are counted.
                MeuSQL = MeuSQL & " ON ((CPJ_PROCESSO_FASE.NUMERO=CPJ_FASE_AUDIENCIA.PROCESSO) AND (CPJ_PROCESSO_FASE.TIPOFASE=CPJ_FASE_AUDIENCIA.CODFASE)) "
                MeuSQL = MeuSQL & " AND (CPJ_PROCESSO_FASE.DATAFASE=CPJ_FASE_AUDIENCIA.DATAFASE)) "
                ' Left joins keep a hearing even when it has no defense lawyer or no motive
                ' record; those columns then come back null.
                MeuSQL = MeuSQL & " LEFT OUTER JOIN CPJ_MOTIVO_AUDIENCIA CPJ_MOTIVO_AUDIENCIA "
                MeuSQL = MeuSQL & " ON CPJ_FASE_AUDIENCIA.CODMOTIVO=CPJ_MOTIVO_AUDIENCIA.CODIGO"
                ' Only processes with no closing date are considered. The company filter uses the
                ' logged-in HSIS.CodEmpresa.
                MeuSQL = MeuSQL & " WHERE CPJ_PROCESSO.DATAENCERRAMENTO IS NULL AND CPJ_PROCESSO.CODEMPRESA= '" & Replace(HSIS.CodEmpresa, "'", "''") & "' "
                ' Dates are rendered by CR_FormatData according to HSIS.BDClasse, so the literal
                ' syntax follows the database class in use.
                MeuSQL = MeuSQL & " AND (CPJ_FASE_AUDIENCIA.DataAudiencia Between " & CR77Lib.oLib.CR_FormatData(Today, HSIS.BDClasse)
                MeuSQL = MeuSQL & " AND " & CR77Lib.oLib.CR_FormatData(vDataLimite, HSIS.BDClasse) & ")"
                ' Ordering by hearing date makes the listing run from the nearest hearing to the
                ' farthest.
                MeuSQL = MeuSQL & " ORDER BY CPJ_FASE_AUDIENCIA.DATAAUDIENCIA "
                rs = HSIS.BDConexao.Execute(MeuSQL)

                If rs.EOF Then
                    vRetorno = 0
                Else
                    vRetorno = 1
                End If
            Else
				
				' This SQL text is the same as in mode 1. Only what is done with the result
				' differs.
				MeuSQL = "SELECT "

                MeuSQL = MeuSQL & " CPJ_PROCESSO.CodEmpresa, CPJ_PROCESSO.Reclamacao1, CPJ_PROCESSO.Reclamacao2, CPJ_PROCESSO.Reclamacao3, CPJ_PROCESSO.Reclamacao4, "
                MeuSQL = MeuSQL & " CPJ_FASE_AUDIENCIA.DataAudiencia , CPJ_FASE_AUDIENCIA.HoraAudiencia, "
                MeuSQL = MeuSQL & " CPJ_FASE_AUDIENCIA.Processo, CPJ_ADVOGADO_DEFESA.Nome, CPJ_MOTIVO_AUDIENCIA.Denominacao, CPJ_PROCESSO.DataEncerramento "
                MeuSQL = MeuSQL & " FROM (((CPJ_PROCESSO CPJ_PROCESSO INNER JOIN CPJ_PROCESSO_FASE CPJ_PROCESSO_FASE "
                MeuSQL = MeuSQL & " ON CPJ_PROCESSO.NUMERO=CPJ_PROCESSO_FASE.NUMERO) "
                MeuSQL = MeuSQL & " LEFT OUTER JOIN CPJ_ADVOGADO CPJ_ADVOGADO_DEFESA "
                MeuSQL = MeuSQL & " ON CPJ_PROCESSO.CODADVDEFESA=CPJ_ADVOGADO_DEFESA.CODIGO) "
                MeuSQL = MeuSQL & " INNER JOIN CPJ_FASE_AUDIENCIA CPJ_FASE_AUDIENCIA "
                MeuSQL = MeuSQL & " ON ((CPJ_PROCESSO_FASE.NUMERO=CPJ_FASE_AUDIENCIA.PROCESSO) AND (CPJ_PROCESSO_FASE.TIPOFASE=CPJ_FASE_AUDIENCIA.CODFASE)) "
                MeuSQL = MeuSQL & " AND (CPJ_PROCESSO_FASE.DATAFASE=CPJ_FASE_AUDIENCIA.DATAFASE)) "
                MeuSQL = MeuSQL & " LEFT OUTER JOIN CPJ_MOTIVO_AUDIENCIA CPJ_MOTIVO_AUDIENCIA "
                MeuSQL = MeuSQL & " ON CPJ_FASE_AUDIENCIA.CODMOTIVO=CPJ_MOTIVO_AUDIENCIA.CODIGO"
                MeuSQL = MeuSQL & " WHERE CPJ_PROCESSO.DATAENCERRAMENTO IS NULL AND CPJ_PROCESSO.CODEMPRESA= '" & Replace(HSIS.CodEmpresa, "'", "''") & "' "
                MeuSQL = MeuSQL & " AND (CPJ_FASE_AUDIENCIA.DataAudiencia Between " & CR77Lib.oLib.CR_FormatData(Today, HSIS.BDClasse)
                MeuSQL = MeuSQL & " AND " & CR77Lib.oLib.CR_FormatData(vDataLimite, HSIS.BDClasse) & ")"
                MeuSQL = MeuSQL & " ORDER BY CPJ_FASE_AUDIENCIA.DATAAUDIENCIA "
                rs = HSIS.BDConexao.Execute(MeuSQL)

                If rs.EOF Then
                    vRetorno = 0
                Else
                    vRetorno = 1
                End If

                ' The same query is run again so the listing loop starts on a fresh recordset. The
                ' first one was used only to set vRetorno.
                rs.Close()
                rs = Nothing
                rs = HSIS.BDConexao.Execute(MeuSQL)

                ' With no hearings in the window, nothing is shown and the result stays 0.
                If rs.EOF Then
                    GoTo Documento_Visual_Final
                End If

                Do While Not rs.EOF

                    ' Left(value & Space(n), n) pads or cuts each field to a fixed width: 30
                    ' characters for the process and 70 for the motive text.
                    xResumo.CR_GravaTexto("Processo: " & Left(rs.Fields("Processo").Value & Space(30), 30) & "   Audiência.: " & Left(rs.Fields("Denominacao").Value & Space(70), 70))
                    ' HoraAudiencia is read as an HHMM number and shown with a colon, e.g. 930
                    ' becomes "09:30" and 1415 becomes "14:15". A negative value cannot convert to
                    ' UInt64 and ends in the error handler.
                    xResumo.CR_GravaTexto("Data Audiência: " & CDate(rs.Fields("DataAudiencia").Value).ToString("dd/MM/yyyy") & " - Hora: " & Convert.ToUInt64(rs.Fields("HoraAudiencia").Value).ToString("00\:00"))

                    rs.MoveNext()
                Loop
                ' The summary is shown once, after every hearing line has been written.
                xResumo.CR_ExibeResumo(True)

            End If
        End If

' Reached from the zero-days path, the empty-result path, the listing path and the error handler.
' rs is closed only if it was ever assigned.
Documento_Visual_Final: ' Finaliza a rotina

        If Not rs Is Nothing Then
            rs.Close()
        End If
        rs = Nothing

        CR_fVerifVctoAudiencias = vRetorno

        Exit Function
TrataErro: 
        vRetorno = 0
        Dim vTmp As Short
        ' The message tells the user to check parameter 1 in the module's options, which is where
        ' pDiasPrazo comes from.
        vTmp = CR77Lib.oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Verifica Audiências a Vencer - Verifique o parâmetro 1 em OPÇÕES do Módulo")
        Resume Documento_Visual_Final
        Resume
        CR_fVerifVctoAudiencias = vRetorno

    End Function

End Class
