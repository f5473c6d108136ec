''' <summary>
''' Punch record (type 3) of an AFD file, a row of CPA_AFD_TR3. DataMarcacao is "dd/mm/yyyy" text,
''' HoraMarcacao "HHMM" and NroFabricaREP the 17-character serial of the clock.
''' </summary>
Friend Class o77AFDTR3
    Public Property Competencia As Integer
    Public Property DataMarcacao As String = ""
    Public Property HoraMarcacao As String = ""
    Public Property NroPIS As String = ""
    Public Property NroFabricaREP As String = ""
    Public Property Desconsidera As Short
    Public Property PontoWEB As Short
    Public Property Situacao As Short
    Public Property TipoOperacao As Short
    Public Property CodPessoa As Integer
End Class
