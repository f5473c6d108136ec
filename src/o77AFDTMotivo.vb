''' <summary>
''' Reason for a punch change in the AFDT file, a row of CPA_AFDT_MOTIVO.
''' </summary>
Friend Class o77AFDTMotivo
    Public Property Codigo As Short
    Public Property Descricao As String = ""
End Class
