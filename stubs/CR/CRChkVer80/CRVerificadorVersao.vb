' Plain stand-in for the framework's component version checker (CRChkVer80): holds the settings
' the program gives it; the program calls no check.

Namespace CRChkVer80

    ''' <summary>The version checker: four settings, kept only.</summary>
    Public Class CRVerificadorVersao

        Public Sub New()
        End Sub

        Public Property CR_DirRepositorio() As String = ""
        Public Property CR_DirRootEstacao() As String = ""
        Public Property CR_Versao() As String = ""
        Public Property CR_MostraMensagem() As Boolean

    End Class

End Namespace
