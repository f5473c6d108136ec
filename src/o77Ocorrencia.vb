''' <summary>
''' One time-keeping occurrence, a row of CPA_OCORRENCIA. Sindicato "XXX" and TpPessoa "XX" mean
''' every union and every person type; Desabilitada is kept in column Habilitado.
''' </summary>
Friend Class o77Ocorrencia
    Public Property Codigo As Short
    Public Property Descricao As String = ""
    Public Property Opcional As Short
    Public Property Duracao As Short
    Public Property CodRubrica As Integer
    Public Property CausaExcecao As Short
    Public Property Sindicato As String = ""
    Public Property TpPessoa As String = ""
    Public Property VeNoPortal As Short
    Public Property Desabilitada As Short

    ''' <summary>
    ''' Number of predefined occurrences that o77CadOcorrenciaNew.Consiste seeds. This program
    ''' carries no catalogue of them, so there are none.
    ''' </summary>
    Public Function NroOcorrPreDefinidas() As Short
        Return 0
    End Function

    ''' <summary>
    ''' Name of the predefined occurrence pCodigo; with no catalogue there is no name.
    ''' </summary>
    Public Function GetNomeOcorrPreDefinida(ByVal pCodigo As Short) As String
        Return ""
    End Function
End Class
