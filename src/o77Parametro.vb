''' <summary>
''' One row of CPA_PARAMETRO: the value of parameter Codigo for a company ("000" holds the
''' values shared by every company). Valor is kept as text, numbers included.
''' </summary>
Friend Class o77Parametro
    Public Property CodEmpresa As String = ""
    Public Property Codigo As Short
    Public Property Descricao As String = ""
    Public Property Valor As String = ""
End Class
