Imports VBLibrary.VB6Methods

Partial Module CR77Lib

#Region "Variaveis"

   'Cria o objeto do Gerenciador de Erros

   'Cria o objeto Biblioteca

   'Cria o objeto do Gerador de Instruções SQL

   'Cria as Tabelas Temporárias

#End Region
#Region "Geracao eSocial"

    ''' <summary>
    ''' Truncates to plNrCasasDecimais places, then formats with the matching mask; for any other
    ''' count from 0 to 10 the mask stays empty. Negatives use the second mask section and appear in
    ''' parentheses.
    ''' </summary>
    Public Function ESO_Valida_Valor(ByVal plValor As String, Optional ByVal plNrCasasDecimais As Integer = 0) As String

      Dim sMascara As String = ""

      If Not IsDBNull(plValor) Then

         'Apresenta os valores de acordo com o format do banco e trunca o Valor para o Numero de Casas GRAVADO no BD
         plValor = CStr(oLib.CR_fTrunca(plValor, plNrCasasDecimais))

         ' Cases are written as strings but compared with the Integer argument, so "2" matches 2.
         ' From 3 places up, only two decimals are fixed and the rest are optional. For example, 3
         ' places uses "#,##0.00#", so 1,5 shows as 1,50 and 1,555 shows as 1,555.
         Select Case plNrCasasDecimais

            'Máscaras para os números com decimais
            Case "0" : sMascara = "#,##0;(#,##0)"
            Case "1" : sMascara = "#,##0.0;(#,##0.0)"
            Case "2" : sMascara = "#,##0.00;(#,##0.00)"
            Case "3" : sMascara = "#,##0.00#;(#,##0.00#)"
            Case "4" : sMascara = "#,##0.00##;(#,##0.00##)"
            Case "5" : sMascara = "#,##0.00###;(#,##0.00###)"
            Case "6" : sMascara = "#,##0.00####;(#,##0.00####)"
            Case "7" : sMascara = "#,##0.00#####;(#,##0.00#####)"
            Case "8" : sMascara = "#,##0.00######;(#,##0.00######)"
            Case "9" : sMascara = "#,##0.00#######;(#,##0.00#######)"
            Case "10" : sMascara = "#,##0.00########;(#,##0.00########)"

         End Select

         ' Every "." is stripped before formatting, so at this point the fraction must be
         ' separated by a comma. Otherwise a value like 12.34 would become 1234.
         plValor = Replace(plValor, ".", "")

         Return Format6(plValor, sMascara, 0, 0)
      Else
         'Caso o Valor Passado seja NULO, repassa para o SELECT
      End If

   End Function

    ''' <summary>
    ''' Counts the rows of pTabela that were generated at the given date and time for one company.
    ''' Returns 0 when the SQL cannot be translated.
    ''' </summary>
    Public Function ESO_ContaReg(ByVal pDataGera As String, ByVal pHoraGera As String, ByVal pEmp As String, ByVal pTabela As String, Optional ByVal pTpAmb As String = "") As Integer
        Dim sSQL As String = ""
        Dim RsTabs As ADODB.Recordset
        Dim sMsgErro As String
        Dim iResposta As Short
        Dim totreg As Integer = 0

        ' The default of 0 is what the caller gets when the code jumps to MontaSet_Erro.
        ESO_ContaReg = 0

        sSQL = sSQL & " SELECT count(*) as registros" & " FROM " & pTabela
        ' The @ and $[ ] markers are rewritten by oSQL.CR_Traduz. Only CR_SQLGerado is executed,
        ' never sSQL itself.
        sSQL = sSQL & " WHERE DataGeracao = @" & pDataGera
        sSQL = sSQL & " AND HoraGeracao = $[" & pHoraGera & "]"
        sSQL = sSQL & " AND CodEmpresa = $[" & pEmp & "]"

        'Somente o Exportado de Ambiente de Produção
        If pTpAmb = "1" Then
            ' Only applied when pTpAmb is "1". Any other value counts rows whatever their
            ' Exportado flag.
            sSQL = sSQL & " AND Exportado <> $[S]"
        End If

        If Not oSQL.CR_Traduz(sSQL, False) Then
            iResposta = oErr.CR_ExibeErros(1019, oSQL.CR_MsgErro & vbNewLine & oSQL.CR_SQLGerado, 16, "Método: MontaSet", 0)
            GoTo MontaSet_Erro
        Else
            'Abre o RecordSet
            RsTabs = HSIS.BDConexao.Execute(oSQL.CR_SQLGerado, , 0)
        End If

        With RsTabs
            If Not .EOF Then
                totreg = .Fields.Item("registros").Value
            End If
        End With

        'Libera a variável
        If Not RsTabs Is Nothing Then
            RsTabs.Close()
        End If
        RsTabs = Nothing

        ESO_ContaReg = totreg

MontaSet_Erro:

    End Function

    ''' <summary>
    ''' Maps a request type code to its description. Codes outside 1 to 24 return "Reservado".
    ''' </summary>
    Public Function fGetDescRotina(ByVal pRotina As Short) As String

        Select Case pRotina
            Case 1 : Return "Deficiente Físico"
            Case 2 : Return "Endereço"
            Case 3 : Return "Foto"
            Case 4 : Return "Curso"
            Case 5 : Return "Escolaridade"
            Case 6 : Return "Experiência"
            Case 7 : Return "Histórico Profissional"
            Case 8 : Return "Divulgações e Palestras"
            Case 9 : Return "Outras Experiências"
            Case 10 : Return "Currículo Idiomas"

                'Programações Uteis
            Case 11 : Return "Programação de Férias"
            Case 12 : Return "Requisição de Pessoal"
            Case 13 : Return "Solicitação de Movimento"
            Case 14 : Return "Solicitação de Rescisão"
            Case 15 : Return "Solicitação de Vaga"
            Case 16 : Return "Solicitação de Alt. Salarial"
            Case 17 : Return "Solicitação de Alt. Horário"
            Case 18 : Return "Criação de Metas da Aval."
            Case 19 : Return "Solicitação do 13º Salário"

            Case 20 : Return "Inclusão de Dependente"
            Case 21 : Return "Solicitações de Benefícios"

                'CR_Aux
            Case 22 : Return "Solicitações de Treinamento"

                'V7.4
            Case 23 : Return "Alteração Estado Civil"

                'V7.4.1
            Case 24 : Return "Alt. Marcações Ponto Equipe"

            Case Else
                Return "Reservado"
        End Select

    End Function

#End Region

   ''' <summary>
   ''' Accepts either the abbreviation in any case or its index as a string from "0" to "26". The
   ''' index must match exactly, so "05" is not found. Indexes follow the order of the state names,
   ''' not the abbreviations (AP is 2, AM is 3). They must stay in step with CR_f77GetUFeSocialX.
   ''' </summary>
   Public Function CR_f77GetUFeSocial(ByVal pEstado As String) As String

      If UCase(pEstado) = "AC" Or pEstado = "0" Then
         Return "AC" 'Acre - "ACRE"
      ElseIf UCase(pEstado) = "AL" Or pEstado = "1" Then
         Return "AL" 'Alagoas - "ALAGOAS"
      ElseIf UCase(pEstado) = "AP" Or pEstado = "2" Then
         Return "AP" 'Amapá - "AMAPA"
      ElseIf UCase(pEstado) = "AM" Or pEstado = "3" Then
         Return "AM" 'Amazonas - "AMAZONAS"
      ElseIf UCase(pEstado) = "BA" Or pEstado = "4" Then
         Return "BA" 'Bahia - "BAHIA"
      ElseIf UCase(pEstado) = "CE" Or pEstado = "5" Then
         Return "CE" 'Ceará - "CEARA"
      ElseIf UCase(pEstado) = "DF" Or pEstado = "6" Then
         Return "DF" 'Distrito Federal - "DISTRITO FEDERAL"
      ElseIf UCase(pEstado) = "ES" Or pEstado = "7" Then
         Return "ES" 'Espírito Santo - "ESPIRITO SANTO"
      ElseIf UCase(pEstado) = "GO" Or pEstado = "8" Then
         Return "GO" 'Goiás - "GOIAS"
      ElseIf UCase(pEstado) = "MA" Or pEstado = "9" Then
         Return "MA" 'Maraahão - "MARANHAO"
      ElseIf UCase(pEstado) = "MT" Or pEstado = "10" Then
         Return "MT" 'Mato Grosso - "MATO GROSSO"
      ElseIf UCase(pEstado) = "MS" Or pEstado = "11" Then
         Return "MS" 'Mato Grosso do Sul - "MATO GROSSO DO SUL"
      ElseIf UCase(pEstado) = "MG" Or pEstado = "12" Then
         Return "MG" 'Minas Gerais - "MINAS GERAIS"
      ElseIf UCase(pEstado) = "PA" Or pEstado = "13" Then
         Return "PA" 'Pará - "PARA"
      ElseIf UCase(pEstado) = "PB" Or pEstado = "14" Then
         Return "PB" 'Paraíba - "PARAIBA"
      ElseIf UCase(pEstado) = "PR" Or pEstado = "15" Then
         Return "PR" 'Paraná - "PARANA"
      ElseIf UCase(pEstado) = "PE" Or pEstado = "16" Then
         Return "PE" 'Pernambuco - "PERNAMBUCO"
      ElseIf UCase(pEstado) = "PI" Or pEstado = "17" Then
         Return "PI" 'Piauí - "PIAUI"
      ElseIf UCase(pEstado) = "RJ" Or pEstado = "18" Then
         Return "RJ" 'Rio de Janeiro - "RIO DE JANEIRO"
      ElseIf UCase(pEstado) = "RN" Or pEstado = "19" Then
         Return "RN" 'Rio Grande do Norte - "RIO GRANDE DO NORTE"
      ElseIf UCase(pEstado) = "RS" Or pEstado = "20" Then
         Return "RS" 'Rio Grande do Sul - "RIO GRANDE DO SUL"
      ElseIf UCase(pEstado) = "RO" Or pEstado = "21" Then
         Return "RO" 'Rondônia - "RONDONIA"
      ElseIf UCase(pEstado) = "RR" Or pEstado = "22" Then
         Return "RR" 'Roraima - "RORAIMA"
      ElseIf UCase(pEstado) = "SC" Or pEstado = "23" Then
         Return "SC" 'Santa Catarina - "SANTA CATARINA"
      ElseIf UCase(pEstado) = "SP" Or pEstado = "24" Then
         Return "SP" 'São Paulo - "SAO PAULO"
      ElseIf UCase(pEstado) = "SE" Or pEstado = "25" Then
         Return "SE" 'Sergipe - "SERGIPE"
      ElseIf UCase(pEstado) = "TO" Or pEstado = "26" Then
         Return "TO" 'Tocantins - "TOCANTINS"
      Else
         ' Unknown input returns an empty string, not an error.
         Return "" 'Não Encontrado
      End If

   End Function

   ''' <summary>
   ''' Inverse of CR_f77GetUFeSocial. Only the abbreviation is accepted here, not the index, and -1
   ''' means not found.
   ''' </summary>
   Public Function CR_f77GetUFeSocialX(ByVal pEstado As String) As Integer

      If UCase(pEstado) = "AC" Then
         Return 0 'Acre - "ACRE"
      ElseIf UCase(pEstado) = "AL" Then
         Return 1 'Alagoas - "ALAGOAS"
      ElseIf UCase(pEstado) = "AP" Then
         Return 2 'Amapá - "AMAPA"
      ElseIf UCase(pEstado) = "AM" Then
         Return 3 'Amazonas - "AMAZONAS"
      ElseIf UCase(pEstado) = "BA" Then
         Return 4 'Bahia - "BAHIA"
      ElseIf UCase(pEstado) = "CE" Then
         Return 5 'Ceará - "CEARA"
      ElseIf UCase(pEstado) = "DF" Then
         Return 6 'Distrito Federal - "DISTRITO FEDERAL"
      ElseIf UCase(pEstado) = "ES" Then
         Return 7 'Espírito Santo - "ESPIRITO SANTO"
      ElseIf UCase(pEstado) = "GO" Then
         Return 8 'Goiás - "GOIAS"
      ElseIf UCase(pEstado) = "MA" Then
         Return 9 'Maraahão - "MARANHAO"
      ElseIf UCase(pEstado) = "MT" Then
         Return 10 'Mato Grosso - "MATO GROSSO"
      ElseIf UCase(pEstado) = "MS" Then
         Return 11 'Mato Grosso do Sul - "MATO GROSSO DO SUL"
      ElseIf UCase(pEstado) = "MG" Then
         Return 12 'Minas Gerais - "MINAS GERAIS"
      ElseIf UCase(pEstado) = "PA" Then
         Return 13 'Pará - "PARA"
      ElseIf UCase(pEstado) = "PB" Then
         Return 14 'Paraíba - "PARAIBA"
      ElseIf UCase(pEstado) = "PR" Then
         Return 15 'Paraná - "PARANA"
      ElseIf UCase(pEstado) = "PE" Then
         Return 16 'Pernambuco - "PERNAMBUCO"
      ElseIf UCase(pEstado) = "PI" Then
         Return 17 'Piauí - "PIAUI"
      ElseIf UCase(pEstado) = "RJ" Then
         Return 18 'Rio de Janeiro - "RIO DE JANEIRO"
      ElseIf UCase(pEstado) = "RN" Then
         Return 19 'Rio Grande do Norte - "RIO GRANDE DO NORTE"
      ElseIf UCase(pEstado) = "RS" Then
         Return 20 'Rio Grande do Sul - "RIO GRANDE DO SUL"
      ElseIf UCase(pEstado) = "RO" Then
         Return 21 'Rondônia - "RONDONIA"
      ElseIf UCase(pEstado) = "RR" Then
         Return 22 'Roraima - "RORAIMA"
      ElseIf UCase(pEstado) = "SC" Then
         Return 23 'Santa Catarina - "SANTA CATARINA"
      ElseIf UCase(pEstado) = "SP" Then
         Return 24 'São Paulo - "SAO PAULO"
      ElseIf UCase(pEstado) = "SE" Then
         Return 25 'Sergipe - "SERGIPE"
      ElseIf UCase(pEstado) = "TO" Then
         Return 26 'Tocantins - "TOCANTINS"
      Else
         Return -1 'Não Encontrado
      End If

   End Function


   Public Sub pAnaliseTempo(ByVal vlTempoTotal As Integer, ByVal vlRegistros As Integer)

      'Esta procedure, mostra a Análise da Performance em cada Pesquisa Executada

      Dim sMsg As String = ""
      Dim dPerf As Double

      ' With no records there is nothing to rate, so no message is shown.
      If vlRegistros = 0 Then
         Exit Sub
      End If

      ' Time is in whole seconds, so 0 means the search finished in under one second. This check
      ' also avoids dividing by zero.
      If vlTempoTotal = 0 Then
         MsgBox6("Esta pesquisa Encontrou " & vlRegistros & " Registros em menos de um segundo. Este Resultado é considerado Muito Bom.", MsgBoxStyle.Information, "Análise de Performance")
      Else
         ' Records per second, rounded to two decimals. For example, 150 records in 4 s gives
         ' 37.5, which rates as "Bom".
         dPerf = CDbl(Format6(vlRegistros / vlTempoTotal, "0.00", 0, 0))

         If dPerf >= 100 Then
            sMsg = "Exelente"
         ElseIf dPerf < 100 And dPerf >= 50 Then
            sMsg = "Muito Bom"
         ElseIf dPerf < 50 And dPerf >= 20 Then
            sMsg = "Bom"
         ElseIf dPerf < 20 And dPerf >= 10 Then
            sMsg = "Razoável"
         ElseIf dPerf < 10 And dPerf >= 5 Then
            sMsg = "de Baixa Performance"
         ElseIf dPerf < 5 Then
            sMsg = "de Baixíssima Performance"

         End If

         MsgBox6("Esta pesquisa Encontrou uma média de " & dPerf & " Registros por segundo. Este Resultado é considerado " & sMsg & ".", MsgBoxStyle.Information, "Análise de Performance")

      End If

   End Sub

   ''' <summary>
   ''' True only when the receipt number is stored in the table for that return event type. An
   ''' unknown type, a missing receipt or any error all give False.
   ''' </summary>
   Public Function fBuscaRetorno5000(ByVal pTipoConsulta As String, ByVal pNroRecibo As String) As Boolean

        Dim sSQL As String = ""
        Dim RsConsulta As ADODB.Recordset
        Dim sTabela As String = ""

        On Error GoTo Trata_Erro

        fBuscaRetorno5000 = False

        Select Case pTipoConsulta

            Case "S-5001" : sTabela = "ESO_S5001_BASETRAB"
            Case "S-5002" : sTabela = "ESO_S5002_IRRF"

            Case "S-5011" : sTabela = "ESO_S5011_CSCC"
            Case "S-5012" : sTabela = "ESO_S5012_IRRF_CC"

            Case "S-5003" : sTabela = "ESO_S5003_FGTS_TRAB"
            Case "S-5013" : sTabela = "ESO_S5013_FGTS_CONTR"

            ' An unlisted type skips the query and leaves RsConsulta as Nothing.
            Case Else : GoTo Libera

        End Select

        sSQL = "SELECT nrRecArqBase FROM " & sTabela
        ' Single quotes are doubled so that the receipt number stays inside the SQL literal. This
        ' query is sent as is, without passing through CR_Traduz.
        sSQL &= " WHERE nrRecArqBase = '" & Replace(pNroRecibo, "'", "''") & "'"

        'Chama a String de Conexão.
        RsConsulta = HSIS.BDConexao.Execute(sSQL, , 0)

        With RsConsulta
            If Not .EOF Then
                fBuscaRetorno5000 = True

            End If

        End With


Libera:
        'Libera a variável
        If Not RsConsulta Is Nothing Then
            RsConsulta.Close()
        End If

        RsConsulta = Nothing

        Exit Function

' Resume Libera makes sure the recordset is closed even after an error.
Trata_Erro:
        fBuscaRetorno5000 = False
        Resume Libera

   End Function

End Module
