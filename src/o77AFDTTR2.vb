''' <summary>
''' Punch record (type 2) of an AFDT file, a row of CPA_AFDT_TR2. TipoMarcacao is E, S or D.
''' </summary>
Friend Class o77AFDTTR2
    Public Property Competencia As Integer
    Public Property DataMarcacao As String = ""
    Public Property HoraMarcacao As String = ""
    Public Property NroPIS As String = ""
    Public Property NroFabREP As String = ""
    Public Property TipoMarcacao As String = ""
    Public Property NroSeqEmpregado As Integer
    Public Property TipoOperacao As String = ""
    Public Property Motivo As String = ""
    Public Property CodHorCJEF As Integer
End Class
