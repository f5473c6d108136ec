' Replacement for the VB6 compatibility runtime (VBLibrary): VB6CommonDialog, the CommonDialog
' component, here over the Windows Forms file dialogs.

Imports System.ComponentModel
Imports System.IO

Namespace VBLibrary

    ''' <summary>
    ''' VB6 CommonDialog. ShowSave shows a save-file dialog set up from DialogTitle, InitDir,
    ''' Filter, FileName and Flags. On OK, FileName is the chosen file and, unless Flags has
    ''' cdlOFNNoChangeDir (8), the current directory becomes its folder, as the Windows dialog left
    ''' it. On Cancel with CancelError set, error 32755 is raised.
    ''' </summary>
    Public Class VB6CommonDialog
        Inherits Component

        Private Const cdlCancel As Integer = 32755
        Private Const cdlOFNOverwritePrompt As Integer = &H2
        Private Const cdlOFNNoChangeDir As Integer = &H8
        Private Const cdlOFNPathMustExist As Integer = &H800
        Private Const cdlOFNCreatePrompt As Integer = &H2000

        Public Property CancelError As Boolean
        Public Property DialogTitle As String = ""
        Public Property FileName As String = ""
        Public Property Filter As String = ""
        Public Property Flags As Integer
        Public Property InitDir As String = ""
        Public Property FontSize As Single
        Public Property Name As String = ""
        Public Property Name6 As String = ""
        Public Property ParentForm As Form

        ''' <summary>The dialog ShowSave uses; created on first use when the designer leaves it Nothing.</summary>
        Public Property SaveFileDialog As SaveFileDialog
        Public Property OpenFileDialog As OpenFileDialog
        Public Property ColorDialog As ColorDialog
        Public Property FontDialog As FontDialog
        Public Property PrintDialog As PrintDialog

        Public Sub ShowSave()
            If SaveFileDialog Is Nothing Then SaveFileDialog = New SaveFileDialog
            Dim dialog As SaveFileDialog = SaveFileDialog
            dialog.Title = DialogTitle
            dialog.Filter = Filter
            dialog.FileName = FileName
            dialog.InitialDirectory = VB6Path.Native(InitDir)
            dialog.OverwritePrompt = (Flags And cdlOFNOverwritePrompt) <> 0
            dialog.CheckPathExists = (Flags And cdlOFNPathMustExist) <> 0
            dialog.CreatePrompt = (Flags And cdlOFNCreatePrompt) <> 0
            dialog.AddExtension = False
            dialog.RestoreDirectory = True

            Dim result As DialogResult
            If ParentForm Is Nothing Then
                result = dialog.ShowDialog()
            Else
                result = dialog.ShowDialog(ParentForm)
            End If

            If result <> DialogResult.OK Then
                If CancelError Then Err.Raise(cdlCancel, Nothing, "Cancel was selected.")
                Return
            End If
            FileName = dialog.FileName
            If (Flags And cdlOFNNoChangeDir) = 0 Then
                Dim folder As String = Path.GetDirectoryName(FileName)
                If folder <> "" AndAlso Directory.Exists(folder) Then Directory.SetCurrentDirectory(folder)
            End If
        End Sub

    End Class

End Namespace
