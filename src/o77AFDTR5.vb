''' <summary>
''' Employee record (type 5) of an AFD file, a row of CPA_AFD_TR5.
''' </summary>
Friend Class o77AFDTR5
    Public Property Competencia As Integer
    Public Property Sequencia As Integer
    Public Property DataGravacao As String = ""
    Public Property HoraGravacao As String = ""
    Public Property TipoOperacao As String = ""
    Public Property NroPIS As String = ""
    Public Property NomeEmpregado As String = ""
End Class
