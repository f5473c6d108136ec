''' <summary>
''' Employer record (type 2) of an AFD file, a row of CPA_AFD_TR2.
''' </summary>
Friend Class o77AFDTR2
    Public Property Competencia As Integer
    Public Property Sequencia As Integer
    Public Property DataGravacao As String = ""
    Public Property HoraGravacao As String = ""
    Public Property TipoEmpregador As Short
    Public Property CNPJCPF As String = ""
    Public Property CEI As String = ""
    Public Property RazaoSocial As String = ""
    Public Property LocalPrestacao As String = ""
End Class
