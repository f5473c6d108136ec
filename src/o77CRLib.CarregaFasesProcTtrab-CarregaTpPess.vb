' Fills list and combo controls from database tables and computes a gratification total. Each
' routine builds a SQL SELECT string, runs it through CR77LibLogin.HSIS.BDConexao.Execute and
' walks the ADODB recordset until EOF. Rows become display text such as "code - description" added
' with AddItem, and some combos also store a numeric key in ItemData or preselect a row through
' ListIndex. The branch and person-type loaders read the shared fields mvarUsrNivel,
' mvarTipoRestricao, mvarCodEmpresa and mvarUsrNome to choose between an unrestricted query and
' one joined to the profiles of the user named in mvarUsrNome. Errors either pass to
' CR77Lib.oErr.CR_TrataErros and then a cleanup label, or are skipped with On Error Resume Next;
' either way the recordset is closed only when one was assigned.
Option Strict Off
Option Explicit On
Partial Class o77CRLib
	
	''' <summary>
	''' Lists every CPJ_TIPO_FASE row as "Codigo - Denominacao" in Codigo order. The list is not
	''' cleared first, so each call appends after any items already there.
	''' </summary>
	Public Sub CR_sCarregaFasesProcTtrab(ByRef pLstTpFase As VBLibrary.VB6ListBox)
		
        Dim sSQL_Renamed As String
        Dim rs_Renamed As ADODB.Recordset
        Dim lErro As Short
		
        sSQL_Renamed = ""

        '------------------------------------------------------------
        'Carrega combo com as fases do Processo Trabalhista
        '------------------------------------------------------------
        On Error GoTo Erro_CarregaFasesProc

        sSQL_Renamed = "SELECT * FROM CPJ_TIPO_FASE " & "ORDER BY Codigo"

        rs_Renamed = CR77LibLogin.HSIS.BDConexao.Execute(sSQL_Renamed)

        If Not rs_Renamed.EOF Then
            Do While Not rs_Renamed.EOF

                pLstTpFase.AddItem(rs_Renamed.Fields("Codigo").Value & " - " & rs_Renamed.Fields("Denominacao").Value)

                rs_Renamed.MoveNext()
            Loop
        End If

Exit_CR_sCarregaFasesProcTtrab: 
        ' This label is reached by normal flow and through Resume from the handler. If the error
        ' came before Execute assigned the recordset, it is still Nothing and Close is skipped.
        If Not rs_Renamed Is Nothing Then
            rs_Renamed.Close()
        End If
        rs_Renamed = Nothing

        sSQL_Renamed = ""
        Exit Sub

Erro_CarregaFasesProc: 
        ' CR_TrataErros returns a code. With 4, Resume re-runs the failing statement; with 5,
        ' Resume Next continues at the statement after it. Any other value leaves through the exit
        ' label, so the recordset is still closed.
        lErro = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Carga Fases Proc. Trabalhistas")
        Select Case lErro
            Case 4
                Resume
            Case 5
                Resume Next
        End Select
        Resume Exit_CR_sCarregaFasesProcTtrab
		
	End Sub
	
	'Carregar combo de filiais
	'pModo = indica se deve carregar somente o Nro ou Nro + Nome
	'pModo = 1 => Carrega somente Nro + Todas
	'pModo = 2 => Carrega Nro + Nome
	'pModo = 3 => Carrega Nro + Nome + Todas
	Public Sub CR_sCarregaFiliais(ByRef pCbFil As Object, ByVal pModo As Short)
		
        Dim sSQL_Renamed As String
		Dim rs_Renamed As ADODB.Recordset
        Dim lErro As Short
		Dim bTestaParam As Boolean
		
        ' With On Error Resume Next a failing statement is simply skipped and the routine carries
        ' on; there is no handler or cleanup label here.
        On Error Resume Next
		
        sSQL_Renamed = ""

        '------------------------------------------------------
        'BUSCA AS FILIAIS DA EMPRESA SELECIONADA E CARREGA
        'NA COMBO
        '-----------------------------------------------------
        If mvarUsrNivel = 0 Or (mvarUsrNivel > 0 And mvarTipoRestricao < 2) Then

            sSQL_Renamed = "SELECT filNroFilial, filNomeFilial FROM FILIAL"
            ' Single quotes are doubled so a company code containing ' stays inside the SQL string
            ' literal.
            sSQL_Renamed = sSQL_Renamed & " WHERE filCodEmpresa = '" & Replace(mvarCodEmpresa, "'", "''") & "'"
            sSQL_Renamed = sSQL_Renamed & " AND (filHabilitado = 0 OR filHabilitado Is Null) "
            ' bTestaParam records which path was taken, because only the unrestricted path may
            ' offer the TODAS row.
            bTestaParam = True
        Else

            sSQL_Renamed = "SELECT DISTINCT filNroFilial, filNomeFilial "
            sSQL_Renamed = sSQL_Renamed & " FROM SIS_PERFIL_FILIAL, FILIAL"
            sSQL_Renamed = sSQL_Renamed & " WHERE CodEmpresa = filCodEmpresa"
            sSQL_Renamed = sSQL_Renamed & " AND NroFilial = filNroFilial"
            sSQL_Renamed = sSQL_Renamed & " AND CodEmpresa = '" & Replace(mvarCodEmpresa, "'", "''") & "'"
            sSQL_Renamed = sSQL_Renamed & " AND (filHabilitado = 0 OR filHabilitado Is Null) "
            sSQL_Renamed = sSQL_Renamed & " AND CodPerfil IN"
            sSQL_Renamed = sSQL_Renamed & " (SELECT CodPerfil FROM SIS_USUARIO_PERFIL"
            sSQL_Renamed = sSQL_Renamed & " WHERE CodUsuario = " & Chr(39) & Replace(UCase(mvarUsrNome), "'", "''") & Chr(39) & ")"
            bTestaParam = False
        End If
        ' The shared ORDER BY keeps branches ascending by number on both paths, and that order
        ' becomes the combo order.
        sSQL_Renamed = sSQL_Renamed & " ORDER BY filNroFilial ASC"
		
        rs_Renamed = CR77LibLogin.HSIS.BDConexao.Execute(sSQL_Renamed)
		
        ' An empty result shows message 149 through CR_Msg and adds nothing, so ListIndex is not
        ' set.
        If rs_Renamed.EOF Then
			lErro = CR77Lib.oErr.CR_Msg(149, vbCritical + vbOKOnly, "Filiais")
		Else
			'
			If ((pModo = 1) Or (pModo = 3)) And bTestaParam Then
				pCbFil.AddItem("TODAS")
				pCbFil.ItemData(pCbFil.NewIndex) = 0
			End If
			
			Do While Not rs_Renamed.EOF
				
				' pModo 2 and 3 show number and name; any other value shows the number only. The
				' number is passed to CR_fAjustaDireita with width 4 and fill "0".
				If pModo = 2 Or pModo = 3 Then
					'Concatena Número + Nome
					pCbFil.AddItem(CR77Lib.oLib.CR_fAjustaDireita(rs_Renamed.Fields("FilNroFilial").Value, 4, "0") & " - " & rs_Renamed.Fields("filNomeFilial").Value)
				Else
					'Concatena somente Nro
					pCbFil.AddItem(CR77Lib.oLib.CR_fAjustaDireita(rs_Renamed.Fields("FilNroFilial").Value, 4, "0"))
				End If
				
				' ItemData holds the raw branch number, so callers can read the key of the
				' selected row without parsing its text. TODAS is told apart by its 0.
				pCbFil.ItemData(pCbFil.NewIndex) = rs_Renamed.Fields("FilNroFilial").Value
				
				rs_Renamed.MoveNext()
			Loop 
			
			' Selects the first row: TODAS when it was added, otherwise the lowest branch number.
			pCbFil.ListIndex = 0
		End If
		
		If Not rs_Renamed Is Nothing Then
			rs_Renamed.Close()
		End If
        rs_Renamed = Nothing

    End Sub
	
	''' <summary>
	''' Works the same as CR_sCarregaFiliais except for the query choice. Only mvarUsrNivel 0 gets
	''' the unrestricted list; any other level is filtered through CST_SIS_PERFIL_FILIAL whatever
	''' mvarTipoRestricao is. The control is also typed as VB6ComboBox rather than Object.
	''' </summary>
	Public Sub CR_sCarregaFiliaisVincEsp(ByRef pCbFil As VBLibrary.VB6ComboBox, ByVal pModo As Short)
		
        Dim sSQL_Renamed As String
		Dim rs_Renamed As ADODB.Recordset
        Dim lErro As Short
		Dim bTestaParam As Boolean
		
        On Error Resume Next
		
        sSQL_Renamed = ""

        '------------------------------------------------------
        'BUSCA AS FILIAIS DA EMPRESA SELECIONADA E CARREGA
        'NA COMBO
        '-----------------------------------------------------
        If mvarUsrNivel = 0 Then

            sSQL_Renamed = "SELECT filNroFilial, filNomeFilial FROM FILIAL"
            sSQL_Renamed = sSQL_Renamed & " WHERE filCodEmpresa = '" & Replace(mvarCodEmpresa, "'", "''") & "'"
            sSQL_Renamed = sSQL_Renamed & " AND (filHabilitado = 0 OR filHabilitado Is Null) "
            bTestaParam = True
        Else

            sSQL_Renamed = "SELECT DISTINCT filNroFilial, filNomeFilial "
            sSQL_Renamed = sSQL_Renamed & " FROM CST_SIS_PERFIL_FILIAL, FILIAL"
            sSQL_Renamed = sSQL_Renamed & " WHERE CodEmpresa = filCodEmpresa"
            sSQL_Renamed = sSQL_Renamed & " AND NroFilial = filNroFilial"
            sSQL_Renamed = sSQL_Renamed & " AND CodEmpresa = '" & Replace(mvarCodEmpresa, "'", "''") & "'"
            sSQL_Renamed = sSQL_Renamed & " AND (filHabilitado = 0 OR filHabilitado Is Null) "
            sSQL_Renamed = sSQL_Renamed & " AND CodPerfil IN"
            sSQL_Renamed = sSQL_Renamed & " (SELECT CodPerfil FROM SIS_USUARIO_PERFIL"
            sSQL_Renamed = sSQL_Renamed & " WHERE CodUsuario = " & Chr(39) & Replace(UCase(mvarUsrNome), "'", "''") & Chr(39) & ")"
            bTestaParam = False
        End If
        sSQL_Renamed = sSQL_Renamed & " ORDER BY filNroFilial ASC"
		
        rs_Renamed = CR77LibLogin.HSIS.BDConexao.Execute(sSQL_Renamed)
		
        If rs_Renamed.EOF Then
			lErro = CR77Lib.oErr.CR_Msg(149, vbCritical + vbOKOnly, "Filiais")
		Else
			'
			If ((pModo = 1) Or (pModo = 3)) And bTestaParam Then
				pCbFil.AddItem("TODAS")
				pCbFil.ItemData(pCbFil.NewIndex) = 0
			End If
			
			Do While Not rs_Renamed.EOF
				
				If pModo = 2 Or pModo = 3 Then
					'Concatena Número + Nome
					pCbFil.AddItem(CR77Lib.oLib.CR_fAjustaDireita(rs_Renamed.Fields("FilNroFilial").Value, 4, "0") & " - " & rs_Renamed.Fields("filNomeFilial").Value)
				Else
					'Concatena somente Nro
					pCbFil.AddItem(CR77Lib.oLib.CR_fAjustaDireita(rs_Renamed.Fields("FilNroFilial").Value, 4, "0"))
				End If
				
				pCbFil.ItemData(pCbFil.NewIndex) = rs_Renamed.Fields("FilNroFilial").Value
				
				rs_Renamed.MoveNext()
			Loop 
			
			pCbFil.ListIndex = 0
		End If
		
		If Not rs_Renamed Is Nothing Then
			rs_Renamed.Close()
		End If
        rs_Renamed = Nothing

    End Sub
	
	''' <summary>
	''' Lists the gratifications of person pCodPessoa under company pEmpCargo by joining
	''' GRATIF_PESSOA to GRATIF_VALOR on table code, effective date and gratification code. pPrivSal
	''' decides whether amounts are shown or masked.
	''' </summary>
	Public Sub CR_sCarregaGratif(ByRef pGratif As VBLibrary.VB6ComboBox, ByVal pCodPessoa As Integer, ByVal pEmpCargo As String, ByVal pPrivSal As Boolean)
		'
        Dim sSQL_Renamed As String
        Dim lErro As Short
        Dim rs_Renamed As ADODB.Recordset
		Dim sCodGratif As New FixedString(8)
		Dim sDenGratif As New FixedString(30)
		Dim sValorGrat As String
		
        sSQL_Renamed = ""
        sValorGrat = ""

        'Carrega gratificações do usuário
        On Error GoTo Erro_CR_sCarregaGratif

        ' Clearing first makes a reload for another person replace the previous list rather than
        ' append to it.
        pGratif.Clear()

        sSQL_Renamed = "SELECT * FROM GRATIF_PESSOA, GRATIF_VALOR "
        ' pCodPessoa is an Integer, so it is concatenated without quotes. The company code is
        ' quoted, with ' doubled.
        sSQL_Renamed = sSQL_Renamed & " WHERE gpsCodPessoa=" & pCodPessoa
        sSQL_Renamed = sSQL_Renamed & " AND gvlCodEmpresa='" & Replace(pEmpCargo, "'", "''") & "'"
        sSQL_Renamed = sSQL_Renamed & " AND gpsCodTabela=gvlCodTabela"
        sSQL_Renamed = sSQL_Renamed & " AND gpsDataVigencia=gvlDataVigencia"
        sSQL_Renamed = sSQL_Renamed & " AND gpsCodGratificacao=gvlCodGratificacao"
        sSQL_Renamed = sSQL_Renamed & " ORDER BY gpsCodTabela, gpsCodGratificacao"

        rs_Renamed = CR77LibLogin.HSIS.BDConexao.Execute(sSQL_Renamed)

        If Not rs_Renamed.EOF Then
            Do While Not rs_Renamed.EOF
                sCodGratif.Value = Trim(rs_Renamed.Fields("gvlCodGratificacao").Value)

                sDenGratif.Value = Trim(rs_Renamed.Fields("gvlDenominacao").Value)
                ' Pads the denomination with spaces to 30 characters so the amounts start at the
                ' same column in a fixed-width font; e.g. "Bonus" (5 characters) gets 25 spaces.
                sDenGratif.Value = sDenGratif.Value & Space(30 - VBLibrary.VB6Methods.Len6(sDenGratif.Value))

                'Formata valor
                If Not pPrivSal Then
                    ' Without pPrivSal the amount becomes twelve asterisks, the same width as a
                    ' padded real value.
                    sValorGrat = VBLibrary.VB6Methods.String6(12, "*")
                Else
                    ' Formats the amount with thousands grouping and two decimals, then left-pads
                    ' it to 12 characters so it right-aligns. E.g. 1234.5 becomes "1,234.50" (8
                    ' characters) plus 4 leading spaces; a string already longer than 12 is kept
                    ' whole.
                    sValorGrat = VBLibrary.VB6Methods.Format6(rs_Renamed.Fields("gvlValorGratificacao").Value, "#,##0.00", 0, 0)
                    If VBLibrary.VB6Methods.Len6(sValorGrat) > 12 Then
                        sValorGrat = sValorGrat
                    Else
                        sValorGrat = Space(12 - VBLibrary.VB6Methods.Len6(sValorGrat)) & sValorGrat
                    End If
                End If

                ' The row text is the code, " - ", the padded denomination, two spaces and the
                ' amount column.
                pGratif.AddItem(sCodGratif.Value & " - " & sDenGratif.Value & "  " & sValorGrat)

                rs_Renamed.MoveNext()
            Loop

            ' This is set only when at least one row was added, since it sits inside the EOF
            ' check.
            pGratif.ListIndex = 0
        End If

Exit_CR_sCarregaGratif: 
        If Not rs_Renamed Is Nothing Then
            rs_Renamed.Close()
        End If
        rs_Renamed = Nothing

        Exit Sub

Erro_CR_sCarregaGratif: 
        ' Any error is reported and the routine leaves through the cleanup label. Unlike the list
        ' loaders, the return code is not used to retry or resume.
        lErro = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Carrega Gratificações")
        Resume Exit_CR_sCarregaGratif

    End Sub
	
	''' <summary>
	''' Returns the sum of gvlValorGratificacao over the same join and filters as CR_sCarregaGratif,
	''' so the total matches the amounts that routine lists. It returns 0 when nothing matches.
	''' </summary>
	Public Function CR_f77BuscaGratificacao(ByVal pCodPessoa As Integer, ByVal pEmpCargo As String) As Double
		'
        Dim sSQL_Renamed As String
        Dim lErro As Short
        Dim rs_Renamed As ADODB.Recordset
		Dim CR_f77BuscaGratificacao_aux As Double
		
        sSQL_Renamed = ""

        'Carrega gratificações do usuário
        On Error GoTo Erro_CR_f77BuscaGratificacao

        CR_f77BuscaGratificacao = 0.0#
        ' The running sum lives in this local and is copied to the return value only after the
        ' loop ends. An error mid-loop therefore returns the 0 set above, not a partial total.
        CR_f77BuscaGratificacao_aux = 0.0#

        sSQL_Renamed = "SELECT * FROM GRATIF_PESSOA, GRATIF_VALOR "
        sSQL_Renamed = sSQL_Renamed & " WHERE gpsCodPessoa=" & pCodPessoa
        sSQL_Renamed = sSQL_Renamed & " AND gvlCodEmpresa='" & Replace(pEmpCargo, "'", "''") & "'"
        sSQL_Renamed = sSQL_Renamed & " AND gpsCodTabela=gvlCodTabela"
        sSQL_Renamed = sSQL_Renamed & " AND gpsDataVigencia=gvlDataVigencia"
        sSQL_Renamed = sSQL_Renamed & " AND gpsCodGratificacao=gvlCodGratificacao"
        sSQL_Renamed = sSQL_Renamed & " ORDER BY gpsCodTabela, gpsCodGratificacao"

        rs_Renamed = CR77LibLogin.HSIS.BDConexao.Execute(sSQL_Renamed)

        If Not rs_Renamed.EOF Then
            ' Each value passes through CR_fFormataValor and is formatted to two decimals before
            ' being added; with Option Strict Off the formatted string is converted implicitly to
            ' Double. E.g. rows of 100 and 50.25 give 150.25.
            Do While Not rs_Renamed.EOF
                '
                CR_f77BuscaGratificacao_aux = CR_f77BuscaGratificacao_aux + VBLibrary.VB6Methods.Format6(CR77Lib.oLib.CR_fFormataValor(rs_Renamed.Fields("gvlValorGratificacao").Value), "#,##0.00", 0, 0)

                rs_Renamed.MoveNext()
            Loop
        End If

        CR_f77BuscaGratificacao = CR_f77BuscaGratificacao_aux

Exit_CR_f77BuscaGratificacao: 
        If Not rs_Renamed Is Nothing Then
            rs_Renamed.Close()
        End If
        rs_Renamed = Nothing

        Exit Function

Erro_CR_f77BuscaGratificacao: 
        lErro = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Busca Gratificações")
        Resume Exit_CR_f77BuscaGratificacao

    End Function
	
	''' <summary>
	''' Fills a checked list from HSTSALAR as "cadCodDetAssunto - cadDenominacao", sorted by that
	''' code. It clears the list first, unlike CR_sCarregaFasesProcTtrab.
	''' </summary>
	Public Sub CR_sCarregaTpAltSal(ByRef pLstTpFol As VBLibrary.VB6CheckedListBox)
		
        Dim sSQL_Renamed As String
		Dim rs_Renamed As ADODB.Recordset
        Dim lErro As Short
		
        sSQL_Renamed = ""

        '------------------------------------------------------------
        'Carrega combo com o Tipo de Alteração Salarial da Relação
        'do CAGED - HSTSALAR
        '------------------------------------------------------------
        On Error GoTo Erro_CarregaTpAltSal

        With pLstTpFol
			.Clear()
		End With
		
		sSQL_Renamed = "SELECT * FROM HSTSALAR ORDER BY cadcodDetAssunto"
		
		rs_Renamed = CR77LibLogin.HSIS.BDConexao.Execute(sSQL_Renamed)
		
		If Not rs_Renamed.EOF Then
			Do While Not rs_Renamed.EOF
				
				pLstTpFol.AddItem(rs_Renamed.Fields("cadCodDetAssunto").Value & " - " & rs_Renamed.Fields("cadDenominacao").Value)
				
				rs_Renamed.MoveNext()
			Loop 
		End If
		
Exit_CR_sCarregaTpAltSal: 
        If Not rs_Renamed Is Nothing Then
            rs_Renamed.Close()
        End If
        rs_Renamed = Nothing
		sSQL_Renamed = ""
		Exit Sub
		
Erro_CarregaTpAltSal: 
        lErro = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Carga Tipos de Alt. Salarial")
        ' Same handling as in CR_sCarregaFasesProcTtrab: 4 retries, 5 continues at the next
        ' statement, anything else exits through cleanup.
        Select Case lErro
            Case 4
                Resume
            Case 5
                Resume Next
        End Select
        Resume Exit_CR_sCarregaTpAltSal
		
	End Sub
	
	''' <summary>
	''' Fills the combo from TIPBENEF with items joined by "-" without spaces, unlike the " - "
	''' separator of the other loaders. Code that splits this text must expect that form.
	''' </summary>
	Public Sub CR_sCarregaTpBeneficiarios(ByRef pCbBenef As VBLibrary.VB6ComboBox)
		
        Dim sSQL_Renamed As String
        Dim rs_Renamed As ADODB.Recordset

        sSQL_Renamed = ""

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Carrega combo com tipos de beneficiarios                        '
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		On Error Resume Next
		
		pCbBenef.Clear()
		
		sSQL_Renamed = "SELECT * FROM TIPBENEF ORDER BY cadCodDetAssunto"
		
		rs_Renamed = CR77LibLogin.HSIS.BDConexao.Execute(sSQL_Renamed)
		
		' Resume Next is the only error handling here. If Execute fails, the recordset stays
		' Nothing, the Nothing test ends the loop at once, and the combo stays empty.
		Do While Not rs_Renamed Is Nothing AndAlso Not rs_Renamed.EOF
			
			pCbBenef.AddItem(rs_Renamed.Fields("cadCodDetAssunto").Value & "-" & rs_Renamed.Fields("cadDenominacao").Value)
			
			rs_Renamed.MoveNext()
		Loop 
		
		' Checking ListCount keeps ListIndex from being set on an empty combo.
		If pCbBenef.ListCount > 0 Then
			pCbBenef.ListIndex = 0
        End If

        If Not rs_Renamed Is Nothing Then
            rs_Renamed.Close()
        End If
        rs_Renamed = Nothing

    End Sub
	
	''' <summary>
	''' Fills a checked list with every TIPOFOLHA row, shown as the masked folha code followed by
	''' tflDenominRotina.
	''' </summary>
	Public Sub CR_sCarregaTpFol(ByRef pLstTpFol As VBLibrary.VB6CheckedListBox)
		
        Dim sSQL_Renamed As String
		Dim rs_Renamed As ADODB.Recordset
        Dim lErro As Short
		
        sSQL_Renamed = ""

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Carrega combo com as traduções da chave                        '
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        On Error GoTo Erro_CarregaTradFol

        With pLstTpFol
			.Clear()
		End With
		
		sSQL_Renamed = "SELECT * FROM TIPOFOLHA ORDER BY tflCodFolha"
		
		rs_Renamed = CR77LibLogin.HSIS.BDConexao.Execute(sSQL_Renamed)
		
		If Not rs_Renamed.EOF Then
			' The mask "00\.00" gives two digits, a literal dot and two digits: 1234 shows as
			' "12.34" and 5 as "00.05".
			Do While Not rs_Renamed.EOF
				'
				pLstTpFol.AddItem(VBLibrary.VB6Methods.Format6(rs_Renamed.Fields("tflCodFolha").Value, "00\.00", 0, 0) & " - " & rs_Renamed.Fields("tflDenominRotina").Value)
				
				rs_Renamed.MoveNext()
			Loop 
		End If
		
Exit_CR_sCarregaTpFol: 
        If Not rs_Renamed Is Nothing Then
            rs_Renamed.Close()
        End If
        rs_Renamed = Nothing
		sSQL_Renamed = ""
		Exit Sub
		
Erro_CarregaTradFol: 
        ' Same return-code handling as the other list loaders: 4 retries, 5 continues, anything
        ' else exits through cleanup.
        lErro = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Carga Cód. Folhas")
        Select Case lErro
            Case 4
                Resume
            Case 5
                Resume Next
        End Select
        Resume Exit_CR_sCarregaTpFol
		
	End Sub
	
	''' <summary>
	''' Builds the same list as CR_sCarregaTpFol. When pVincEspFolhaUsr is True, a row is kept only
	''' if CR77Lib.oModObj.CR_f76VerifPerfilFolha returns True for its tflCodFolha; otherwise every
	''' row is shown.
	''' </summary>
	Public Sub CR_sCarregaTpFolPerfil(ByRef pLstTpFol As VBLibrary.VB6CheckedListBox, ByVal pVincEspFolhaUsr As Boolean)
		
        Dim sSQL_Renamed As String
        Dim rs_Renamed As ADODB.Recordset
        Dim lErro As Short
		
        sSQL_Renamed = ""

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Carrega combo com as traduções da chave                        '
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        On Error GoTo Erro_CarregaTradFol

        With pLstTpFol
			.Clear()
		End With
		
		sSQL_Renamed = "SELECT * FROM TIPOFOLHA ORDER BY tflCodFolha"
		
		rs_Renamed = CR77LibLogin.HSIS.BDConexao.Execute(sSQL_Renamed)
		
		If Not rs_Renamed.EOF Then
			Do While Not rs_Renamed.EOF
				'
				If pVincEspFolhaUsr Then
					'Verifica se o codigo da folha pertence ao perfil do usuário
					If CR77Lib.oModObj.CR_f76VerifPerfilFolha(rs_Renamed.Fields("tflCodFolha").Value) Then
						pLstTpFol.AddItem(VBLibrary.VB6Methods.Format6(rs_Renamed.Fields("tflCodFolha").Value, "00\.00", 0, 0) & " - " & rs_Renamed.Fields("tflDenominRotina").Value)
					End If
				Else
					pLstTpFol.AddItem(VBLibrary.VB6Methods.Format6(rs_Renamed.Fields("tflCodFolha").Value, "00\.00", 0, 0) & " - " & rs_Renamed.Fields("tflDenominRotina").Value)
				End If
				
				rs_Renamed.MoveNext()
			Loop 
		End If
		
Exit_CR_sCarregaTpFolPerfil: 
        If Not rs_Renamed Is Nothing Then
            rs_Renamed.Close()
        End If
        rs_Renamed = Nothing
		sSQL_Renamed = ""
		Exit Sub
		
' This label repeats the name used in CR_sCarregaTpFol, which is allowed because line labels are
' local to each procedure.
Erro_CarregaTradFol: 
        lErro = CR77Lib.oErr.CR_TrataErros(Err.Number, ErrorToString(), 0, "Carga Cód. Folhas")
        Select Case lErro
            Case 4
                Resume
            Case 5
                Resume Next
        End Select
        Resume Exit_CR_sCarregaTpFolPerfil
		
	End Sub
	
	'Carregar combo de tipos de pessoa
	'pModo = 0 => carrega só (Fisica), excluindo restrição de cadastro e validação por perfil
	'pModo = 1 => carrega só (Fisica), excluindo restrição de cadastro e validação por perfil + 'Todos'
	'pModo = 2 => carrega todas as pessoas logadas (Físicas e Jurídicas), excluindo validação por perfil
	'pModo = 3 => carrega todas as pessoas logadas (Físicas e Jurídicas), excluindo validação por perfil + "TODOS"
	'pModo = 4 => carrega só (Fisica), com restrição de cadastro e validação por perfil
	'pModo = 5 => carrega só (Fisica), com restrição de cadastro e validação por perfil, + 'Todos'
	Public Sub CR_sCarregaTpPess(ByRef pCbTpPess As VBLibrary.VB6ComboBox, ByVal pModo As Short)
		
        Dim sSQL_Renamed As String
        Dim lErro As Short
        Dim iIndex As Short
		Dim rs_Renamed As ADODB.Recordset
		Dim sTpPessSist As String
		Dim sCodTipoPess As String
        Dim n As Short
        Dim InStr2 As Short

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Carrega combo com tipos de pessoa                              '
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        On Error Resume Next

        sSQL_Renamed = ""

		sTpPessSist = ""
		sCodTipoPess = ""
		' Reads a system parameter into sTpPessSist; the return value kept in InStr2 is not used.
		' Only when it equals "CST0007" is a second parameter read for company mvarCodEmpresa into
		' sCodTipoPess, which then limits the listed types.
		InStr2 = CR77Lib.oFAD.CR_fGetParamGEF(0, "", 0, 6, sTpPessSist)
		If Trim(sTpPessSist) = "CST0007" Then
			InStr2 = CR77Lib.oFAD.CR_fGetParamGEF(1, mvarCodEmpresa, 0, 609, sCodTipoPess)
        End If
		
		' Uses the same unrestricted test as CR_sCarregaFiliais. pModo 0–1 keep physical persons
		' (tppTipoFisJur = 1), 2–3 keep all types, and 4–5 keep physical persons with
		' tppPesFisCadastro = 1. The restricted branch applies the same filters but also joins
		' SIS_PERFIL_TIPOPESSOA to the profiles of the upper-cased user, returning only code and
		' denomination. A pModo outside 0–5 leaves sSQL_Renamed empty.
		If mvarUsrNivel = 0 Or (mvarUsrNivel > 0 And mvarTipoRestricao < 2) Then
			'
			Select Case pModo
				Case 0, 1 'Só Físicas e sem restrição de cadastro
					sSQL_Renamed = "SELECT * FROM TIPO_PESSOA WHERE tppTipoFisJur = 1"
				Case 2, 3
					sSQL_Renamed = "SELECT * FROM TIPO_PESSOA"
				Case 4, 5 ' Ponto:
					sSQL_Renamed = "SELECT * FROM TIPO_PESSOA WHERE tppTipoFisJur = 1 and tppPesFisCadastro = 1"
			End Select
		Else
			Select Case pModo
				Case 0, 1 'Só Físicas e com restrição de cadastro
					sSQL_Renamed = "SELECT DISTINCT tppCodTipoPessoa, tppDenominacao FROM TIPO_PESSOA, SIS_PERFIL_TIPOPESSOA"
					sSQL_Renamed = sSQL_Renamed & " WHERE tppCodTipoPessoa = CodTipoPessoa AND tppTipoFisJur = 1"
					sSQL_Renamed = sSQL_Renamed & " AND CodPerfil IN"
					sSQL_Renamed = sSQL_Renamed & " (SELECT CodPerfil FROM SIS_USUARIO_PERFIL"
					sSQL_Renamed = sSQL_Renamed & " WHERE CodUsuario = " & Chr(39) & Replace(UCase(mvarUsrNome), "'", "''") & Chr(39) & ")"
				Case 2, 3 'Físicas e Jurídicas e sem restrição de cadastro
					sSQL_Renamed = "SELECT DISTINCT tppCodTipoPessoa, tppDenominacao FROM TIPO_PESSOA, SIS_PERFIL_TIPOPESSOA"
					sSQL_Renamed = sSQL_Renamed & " WHERE tppCodTipoPessoa = CodTipoPessoa"
					sSQL_Renamed = sSQL_Renamed & " AND CodPerfil IN"
					sSQL_Renamed = sSQL_Renamed & " (SELECT CodPerfil FROM SIS_USUARIO_PERFIL"
					sSQL_Renamed = sSQL_Renamed & " WHERE CodUsuario = " & Chr(39) & Replace(UCase(mvarUsrNome), "'", "''") & Chr(39) & ")"
				Case 4, 5 ' Ponto:
					sSQL_Renamed = "SELECT DISTINCT tppCodTipoPessoa, tppDenominacao FROM TIPO_PESSOA, SIS_PERFIL_TIPOPESSOA"
					sSQL_Renamed = sSQL_Renamed & " WHERE tppCodTipoPessoa = CodTipoPessoa AND tppTipoFisJur = 1 and tppPesFisCadastro = 1"
					sSQL_Renamed = sSQL_Renamed & " AND CodPerfil IN"
					sSQL_Renamed = sSQL_Renamed & " (SELECT CodPerfil FROM SIS_USUARIO_PERFIL"
					sSQL_Renamed = sSQL_Renamed & " WHERE CodUsuario = " & Chr(39) & Replace(UCase(mvarUsrNome), "'", "''") & Chr(39) & ")"
			End Select
		End If
		
		rs_Renamed = CR77LibLogin.HSIS.BDConexao.Execute(sSQL_Renamed)
		
		n = 0
		If Not rs_Renamed Is Nothing AndAlso Not rs_Renamed.EOF Then
			'
			If (pModo = 1) Or (pModo = 3) Or (pModo = 5) Then
				pCbTpPess.AddItem("TODOS")
				n = 1
			End If
			
			iIndex = 0
			Do While Not rs_Renamed.EOF
                '
                '
                If Trim(sTpPessSist) = "CST0007" Then
                    '
                    InStr2 = InStr(sCodTipoPess, rs_Renamed.Fields("tppCodTipoPessoa").Value)
                    ' Under "CST0007" a type is kept only if its code occurs anywhere as a
                    ' substring of sCodTipoPess. Otherwise GoTo Proximo skips both AddItem and the
                    ' increment of n.
                    If InStr2 = 0 Then
                        GoTo Proximo
                    End If
                    '
                End If
                '
                If Trim(rs_Renamed.Fields("tppCodTipoPessoa").Value) = CR77LibLogin.HSIS.TipoPessoaPadrao Then
                    '
                    iIndex = n
                    '
                End If
				pCbTpPess.AddItem(rs_Renamed.Fields("tppCodTipoPessoa").Value & "-" & rs_Renamed.Fields("tppDenominacao").Value)
				n = n + 1
				
Proximo: 
                '
                rs_Renamed.MoveNext()
            Loop

            ' Selects the default type when one was found, otherwise index 0.
            pCbTpPess.ListIndex = iIndex
        End If

        ' The recordset may be Nothing if Execute failed under Resume Next, so it is closed only
        ' when assigned.
        If Not rs_Renamed Is Nothing Then
            rs_Renamed.Close()
        End If
        rs_Renamed = Nothing

    End Sub
End Class
