''' <summary>
''' One row of table CP_NB; every field is held as text.
''' </summary>
Friend Class o77CP_NB
    Public Property END_IP As String = ""
    Public Property BLUEB As String = ""
    Public Property CODIN As String = ""
    Public Property ST As String = ""
    Public Property CC As String = ""
    Public Property TIPO_CC As String = ""
    Public Property ACAO As String = ""
End Class
