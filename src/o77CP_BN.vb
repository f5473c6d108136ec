''' <summary>
''' One row of table CP_BN; every field is held as text.
''' </summary>
Friend Class o77CP_BN
    Public Property END_IP As String = ""
    Public Property BLUEB As String = ""
    Public Property AVISO As String = ""
    Public Property ST As String = ""
    Public Property TERM As String = ""
    Public Property EPN3 As String = ""
End Class
