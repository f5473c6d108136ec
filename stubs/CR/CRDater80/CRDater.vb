' Replacement for the framework's date picker (CRDater80): a Windows Forms UserControl around a
' DateTimePicker whose Data is the picked day as dd/mm/yyyy text.

Imports System
Imports System.Globalization
Imports System.Windows.Forms

Namespace CRDater80

    ''' <summary>A date picker (f77Coleta's CRDater1 and CRDater2).</summary>
    Public Class CRDater
        Inherits UserControl

        Private ReadOnly mSeletor As DateTimePicker

        Public Sub New()
            MyBase.New()
            mSeletor = New DateTimePicker()
            mSeletor.Format = DateTimePickerFormat.Custom
            mSeletor.CustomFormat = "dd/MM/yyyy"
            mSeletor.Dock = DockStyle.Fill
            AddHandler mSeletor.ValueChanged, Sub(s As Object, e As EventArgs) OnClick(EventArgs.Empty)
            Controls.Add(mSeletor)
            Height = mSeletor.PreferredHeight
        End Sub

        ''' <summary>The picked day as dd/mm/yyyy.</summary>
        Public ReadOnly Property Data() As String
            Get
                Return mSeletor.Value.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
            End Get
        End Property

    End Class

End Namespace
