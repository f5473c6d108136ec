' Plain stand-in for the framework's universal calendar (CRCalUnv80): the program only creates it.

Namespace CRCalUnv80

    ''' <summary>The universal calendar (the program's global oCalend); the program uses no member.</summary>
    Public Class CRCalendarioUniversal

        Public Sub New()
        End Sub

    End Class

End Namespace
