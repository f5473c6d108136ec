''' <summary>
''' Helpers over the programs running on this computer.
''' </summary>
Module CR77LibWAPI

    ''' <summary>
    ''' Asks the program whose main window has the title pTitulo to close, as its close button
    ''' would.
    ''' </summary>
    Public Sub CR_sFechaModulo(ByVal pTitulo As String)
        For Each oProcesso As System.Diagnostics.Process In System.Diagnostics.Process.GetProcesses()
            If oProcesso.MainWindowTitle = pTitulo Then
                oProcesso.CloseMainWindow()
            End If
        Next
    End Sub

End Module
