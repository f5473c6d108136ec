''' <summary>
''' Clock adjustment record (type 4) of an AFD file, a row of CPA_AFD_TR4.
''' </summary>
Friend Class o77AFDTR4
    Public Property Competencia As Integer
    Public Property Sequencia As Integer
    Public Property DataAntesAjuste As String = ""
    Public Property HoraAntesAjuste As String = ""
    Public Property DataAjustada As String = ""
    Public Property HoraAjustada As String = ""
End Class
