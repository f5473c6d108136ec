Imports CRSql80

Partial Friend Class o77CRLib


    ''' <summary>
    ''' Busca a folha consolidadora do tipo pessoa
    ''' </summary>
    ''' <param name="TipoPessoa"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CR_f77GetFolhaConsolidadoraPorTipoPessoa(ByVal TipoPessoa As String) As String
        Dim sSQL As String
        Dim rc As ADODB.Recordset
        Dim ErrNum As Short

        Try
            ' Single quotes in TipoPessoa are doubled before it goes into the literal, so O'X
            ' becomes 'O''X'. Only rows whose joined TIPOFOLHA row has tflFolhaConsolidadora = 1
            ' match.
            sSQL = $"SELECT  
                    	ttpTipoFolha,
                    	tflDenominFolha,
                    	ttpTipoPessoa
                    FROM TIPOFOLHA_TIPOPESSOA
                     INNER JOIN TIPOFOLHA ON ttpCodEmpresa = tflCodEmpresa AND ttpTipoFolha = tflCodFolha
                    	WHERE ttpTipoPessoa = '{Replace(TipoPessoa, "'", "''")}' AND tflFolhaConsolidadora = 1"

            rc = HSIS.BDConexao.Execute(sSQL)

            ' Only the first row's ttpTipoFolha is returned. With no matching row, or after an
            ' exception, control reaches the end without a Return and the String result is
            ' Nothing.
            If Not rc.EOF Then
                Return (rc.Fields("ttpTipoFolha").Value)
            End If

        Catch excp As System.Exception
            ' The error goes to oErr.CR_TrataErros and is not rethrown here, so the caller only
            ' sees the Nothing result.
            ErrNum = oErr.CR_TrataErros(0, excp.Message, 0, "GetFolhaConsolidadoraPorTipoPessoa")
        Finally
            ' The null-conditional Close handles the case where Execute threw and rc was never
            ' assigned.
            rc?.Close()
            rc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Busca o conteudo de um valor Opção de um módulo
    ''' </summary>
    ''' <param name="CodModulo">Numero do modulo</param>
    ''' <param name="CodOpcao">Codigo da opção a buscar</param>
    ''' <param name="TipoCampo">Tipo do campo a retornar</param>
    ''' <returns></returns>
    Public Function CR_f77GetConteudoOpcaoModulo(ByVal CodModulo As Integer, ByVal CodOpcao As Integer, ByVal CodTipo As Integer, ByVal TipoCampo As Integer) As Object
        Dim sSQL As String
        Dim rc As ADODB.Recordset
        Dim ErrNum As Short
        Dim ResultField As Object = Nothing

        Try
            ' The option row is picked by module, option and CodTipo together. All three are
            ' integers and are placed straight into the SQL.
            sSQL = $"SELECT * FROM SIS_OPCAO_MODULO
                      WHERE cfgNroModulo = {CodModulo}
                       AND  cfgNroOpcao =  {CodOpcao}
                       AND cfgTipo = {CodTipo}"

            rc = HSIS.BDConexao.Execute(sSQL)

            If Not rc.EOF Then
                ' TipoCampo chooses the value column: 1 cfgValorString, 2 cfgValorInt, 3
                ' cfgValorDec, 4 cfgValorData. Any other code, or no row, gives Nothing. A null
                ' column comes back as DBNull, not converted.
                Select Case TipoCampo
                    Case 1 'Texto
                        ResultField = rc.Fields("cfgValorString").Value
                    Case 2 'Inteiro
                        ResultField = rc.Fields("cfgValorInt").Value
                    Case 3 'Decimal
                        ResultField = rc.Fields("cfgValorDec").Value
                    Case 4 'Data
                        ResultField = rc.Fields("cfgValorData").Value
                    Case Else
                        ResultField = Nothing
                End Select
            End If

            Return (ResultField)

        Catch excp As System.Exception
            ' If an exception is thrown, the Return inside Try is skipped and the function ends
            ' with Nothing.
            ErrNum = oErr.CR_TrataErros(0, excp.Message, 0, "GetFolhaConsolidadoraPorTipoPessoa")
        Finally
            rc?.Close()
            rc = Nothing
        End Try
    End Function


    ''' <summary>
    ''' With an empty or Nothing Mask the raw Text is returned. Otherwise ClipText is returned,
    ''' which is the text without the mask's literal characters.
    ''' </summary>
    Public Function GetTextBoxValue(ByVal field As VBLibrary.VB6MaskEdBox) As String

        '' Has mask?
        If (String.IsNullOrEmpty(field.Mask)) Then
            Return (field.Text)
        End If

        '' Return Text without mask
        Return field.ClipText

    End Function

    ''' <summary>
    ''' Verifica se um campo do banco é nulo, precisando ser substituído por outro valor
    ''' </summary>
    ''' <param name="field"></param>
    ''' <returns></returns>
    Public Function GetDBValue(ByVal field As ADODB.Field) As Object

        ' A DBNull value becomes 0 for adSmallInt, adInteger and adNumeric, "" for adVarChar, and
        ' Nothing for any other type such as adDate. Non-null values pass through unchanged.
        If (IsDBNull(field.Value)) Then

            Select Case field.Type

                Case ADODB.DataTypeEnum.adSmallInt, ADODB.DataTypeEnum.adInteger, ADODB.DataTypeEnum.adNumeric
                    ' An Integer 0 is returned for all three types, including adNumeric, so a
                    ' caller expecting a Decimal gets an Integer.
                    Return (0)

                Case ADODB.DataTypeEnum.adVarChar
                    Return ("")

            End Select

            Return Nothing

        End If

        Return (field.Value)
    End Function

End Class
