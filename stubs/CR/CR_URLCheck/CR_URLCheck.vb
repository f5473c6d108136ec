' Plain stand-in for the licence server's reachability check (CR_URLCheck): it contacts nothing and
' answers that the host cannot be reached.

Namespace CR_URLCheck.NS_CR_URLCheck

    ''' <summary>The licence server's reachability check.</summary>
    Public Class CR_URLCheck

        Public Sub New()
        End Sub

        ''' <summary>Whether the licence server at pEndereco answers: False, no server is contacted.</summary>
        Public Function ICR_URLCheck_ConnectionToHost(ByVal pEndereco As String) As Boolean
            Return False
        End Function

    End Class

End Namespace
