' Replacement for the framework's progress window (CRProg80): a small modeless window with the
' process title, a line of text, a progress bar and, when allowed, a button to interrupt.

Imports System
Imports System.Drawing
Imports System.Windows.Forms

Namespace CRProg80

    ''' <summary>
    ''' The program's global oProgresso. CR_SetProgresso shows the window (the first time) and
    ''' updates it; CR_Termina closes it.
    ''' </summary>
    Public Class CRProgresso

        Private mTituloJanela As String = ""
        Private mTituloProcesso As String = ""
        Private mPermiteInterromper As Boolean = True
        Private mInterrompido As Boolean

        Private mJanela As Form
        Private mRotuloProcesso As Label
        Private mRotuloTexto As Label
        Private mBarra As ProgressBar
        Private mBotao As Button

        Public Sub New()
        End Sub

        ''' <summary>The window's caption.</summary>
        Public Property CR_iTituloJanela() As String
            Get
                Return mTituloJanela
            End Get
            Set(ByVal value As String)
                mTituloJanela = If(value, "")
                If mJanela IsNot Nothing Then mJanela.Text = mTituloJanela
            End Set
        End Property

        ''' <summary>The title of the process, above the text.</summary>
        Public Property CR_iTituloProcesso() As String
            Get
                Return mTituloProcesso
            End Get
            Set(ByVal value As String)
                mTituloProcesso = If(value, "")
                If mRotuloProcesso IsNot Nothing Then mRotuloProcesso.Text = mTituloProcesso
            End Set
        End Property

        ''' <summary>Whether the window offers "Interromper" (True until the program sets False).</summary>
        Public Property CR_iPermiteInterromper() As Boolean
            Get
                Return mPermiteInterromper
            End Get
            Set(ByVal value As Boolean)
                mPermiteInterromper = value
                If mBotao IsNot Nothing Then mBotao.Visible = value
            End Set
        End Property

        ''' <summary>
        ''' Shows pTexto and the bar at pPercentual (kept within 0-100), letting the window paint.
        ''' False once the user has pressed "Interromper", True otherwise.
        ''' </summary>
        Public Function CR_SetProgresso(ByVal pTexto As String, ByVal pPercentual As Integer) As Boolean
            If mJanela Is Nothing OrElse mJanela.IsDisposed Then CriaJanela()
            mRotuloTexto.Text = If(pTexto, "")
            mBarra.Value = Math.Max(0, Math.Min(100, pPercentual))
            If Not mJanela.Visible Then mJanela.Show()
            Application.DoEvents()
            Return Not mInterrompido
        End Function

        ''' <summary>Closes the window; the next CR_SetProgresso starts a new one.</summary>
        Public Sub CR_Termina()
            If mJanela IsNot Nothing AndAlso Not mJanela.IsDisposed Then
                mJanela.Close()
                mJanela.Dispose()
            End If
            mJanela = Nothing
            mInterrompido = False
        End Sub

        Private Sub CriaJanela()
            mInterrompido = False
            mJanela = New Form()
            mJanela.Text = mTituloJanela
            mJanela.FormBorderStyle = FormBorderStyle.FixedDialog
            mJanela.ControlBox = False
            mJanela.ShowInTaskbar = False
            mJanela.StartPosition = FormStartPosition.CenterScreen
            mJanela.ClientSize = New Size(380, 130)

            mRotuloProcesso = New Label()
            mRotuloProcesso.SetBounds(12, 10, 356, 20)
            mRotuloProcesso.Font = New Font(mJanela.Font, FontStyle.Bold)
            mRotuloProcesso.Text = mTituloProcesso

            mRotuloTexto = New Label()
            mRotuloTexto.SetBounds(12, 34, 356, 20)

            mBarra = New ProgressBar()
            mBarra.SetBounds(12, 60, 356, 20)
            mBarra.Minimum = 0
            mBarra.Maximum = 100

            mBotao = New Button()
            mBotao.SetBounds(268, 92, 100, 28)
            mBotao.Text = "Interromper"
            mBotao.Visible = mPermiteInterromper
            AddHandler mBotao.Click, Sub(s As Object, e As EventArgs) mInterrompido = True

            mJanela.Controls.AddRange(New Control() {mRotuloProcesso, mRotuloTexto, mBarra, mBotao})
        End Sub

    End Class

End Namespace
