''' <summary>
''' Header record (type 1) of an AFD file, kept as a row of CPA_AFD_TR1. Dates are "dd/mm/yyyy"
''' text and HoraGeracao is "HHMM".
''' </summary>
Friend Class o77AFDTR1
    Public Property Competencia As Integer
    Public Property TipoEmpregador As Short
    Public Property CNPJCPF As String = ""
    Public Property CEI As String = ""
    Public Property RazaoSocial As String = ""
    Public Property NroFabREP As String = ""
    Public Property DataInicial As String = ""
    Public Property DataFinal As String = ""
    Public Property DataGeracao As String = ""
    Public Property HoraGeracao As String = ""
    Public Property Sequencia As Integer
End Class
