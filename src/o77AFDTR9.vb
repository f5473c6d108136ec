''' <summary>
''' Trailer record (type 9) of an AFD file with the count of each record type, a row of
''' CPA_AFD_TR9.
''' </summary>
Friend Class o77AFDTR9
    Public Property Competencia As Integer
    Public Property Sequencia As Integer
    Public Property QuantosTR2 As Integer
    Public Property QuantosTR3 As Integer
    Public Property QuantosTR4 As Integer
    Public Property QuantosTR5 As Integer
End Class
