' Replacement for the framework's form toolbar (CRToolBar80): a Windows Forms UserControl holding a
' ToolStrip of VB6Button buttons, shown and enabled by a string of digits, with the exit button and
' the form's title.

Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports VBLibrary

Namespace CRToolBar80

    ''' <summary>
    ''' The toolbar of a form (CRTBAR1). It has seven buttons in a fixed order, set by
    ''' CR_SetBarra, and the exit button "SAI", always shown and enabled, after them. The fourth
    ''' button is "SALVA" (the support note's Save in f77InfoSessao); the program names no other,
    ''' so the rest are keyed by position: BOTAO1, BOTAO2, BOTAO3, SALVA, BOTAO5, BOTAO6,
    ''' BOTAO7. A click raises Clicado with the button (its Key tells which).
    ''' The buttons are VB6Buttons (ToolStripButtons) on the control's ToolStrip, so a button's
    ''' own PerformClick raises Clicado too.
    ''' </summary>
    Public Class CRTBAR
        Inherits UserControl
        Implements ISupportInitialize

        ''' <summary>Raised when a button is clicked, with that button.</summary>
        Public Event Clicado(ByVal Button As VB6Button)

        Private Shared ReadOnly ChavesBotoes As String() = {"BOTAO1", "BOTAO2", "BOTAO3", "SALVA", "BOTAO5", "BOTAO6", "BOTAO7"}
        Private Shared ReadOnly TextosBotoes As String() = {"1", "2", "3", "Salvar", "5", "6", "7"}

        Private ReadOnly mBarra As ToolStrip
        Private ReadOnly mBotoes(6) As VB6Button
        Private ReadOnly mSai As VB6Button
        Private ReadOnly mTitulo As ToolStripLabel
        Private mMostraTitulo As Boolean
        Private mPermiteSelecao As Boolean
        Private mAlign As VBRUN.AlignConstants = CType(0, VBRUN.AlignConstants)
        Private mAutoRedraw As Boolean

        Public Sub New()
            MyBase.New()
            mBarra = New ToolStrip()
            mBarra.Name = "Barra"
            mBarra.Dock = DockStyle.Fill
            mBarra.GripStyle = ToolStripGripStyle.Hidden
            mBarra.CanOverflow = False
            For i As Integer = 0 To 6
                mBotoes(i) = NovoBotao(ChavesBotoes(i), TextosBotoes(i))
                mBotoes(i).Visible = False
                mBarra.Items.Add(mBotoes(i))
            Next
            mSai = NovoBotao("SAI", "Sair")
            mBarra.Items.Add(mSai)
            mTitulo = New ToolStripLabel()
            mTitulo.Name = "Titulo"
            mTitulo.Alignment = ToolStripItemAlignment.Right
            mTitulo.Font = New Font(mBarra.Font, FontStyle.Bold)
            mTitulo.Visible = False
            mBarra.Items.Add(mTitulo)
            Controls.Add(mBarra)
        End Sub

        Private Function NovoBotao(ByVal chave As String, ByVal texto As String) As VB6Button
            Dim botao As New VB6Button()
            botao.Key = chave
            botao.Name = chave
            botao.Text = texto
            botao.DisplayStyle = ToolStripItemDisplayStyle.Text
            AddHandler botao.Click, AddressOf BotaoClicado
            Return botao
        End Function

        Private Sub BotaoClicado(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Clicado(DirectCast(sender, VB6Button))
        End Sub

        ''' <summary>
        ''' Sets the seven buttons from a string of digits, one per button in order: 0 hidden,
        ''' 1 shown and enabled, 2 shown but disabled; buttons past the end of the string are
        ''' hidden ("0" hides them all). SAI stays shown and enabled. Any other character raises
        ''' error 5. f77Importacao's "0000000" leaves only SAI; f77InfoSessao's "0001" enables
        ''' SALVA after the note is edited, "0002" shows it disabled, "0000" hides it.
        ''' </summary>
        Public Sub CR_SetBarra(ByVal pBotoes As String)
            Dim digitos As String = If(pBotoes, "")
            For Each c As Char In digitos
                If c <> "0"c AndAlso c <> "1"c AndAlso c <> "2"c Then
                    Err.Raise(5, "CRTBAR", "Estado de botão inválido em """ & digitos & """: use 0, 1 ou 2.")
                End If
            Next
            For i As Integer = 0 To 6
                Dim estado As Char = If(i < digitos.Length, digitos(i), "0"c)
                mBotoes(i).Visible = (estado <> "0"c)
                mBotoes(i).Enabled = (estado = "1"c)
            Next
            mSai.Visible = True
            mSai.Enabled = True
        End Sub

        ''' <summary>Shows (True) or hides the title of the form on the right of the bar.</summary>
        Public Sub CR_MostraTitulo(ByVal pMostra As Boolean)
            mMostraTitulo = pMostra
            AtualizaTitulo()
        End Sub

        ''' <summary>Whether the form is in selection mode; kept only (no button depends on it).</summary>
        Public Property CR_PermiteSelecao() As Boolean
            Get
                Return mPermiteSelecao
            End Get
            Set(ByVal value As Boolean)
                mPermiteSelecao = value
            End Set
        End Property

        ''' <summary>VB6 Align: 0 none, 1 top, 2 bottom, 3 left, 4 right (docks the bar to that edge).</summary>
        Public Property Align() As VBRUN.AlignConstants
            Get
                Return mAlign
            End Get
            Set(ByVal value As VBRUN.AlignConstants)
                Select Case CInt(value)
                    Case 0 : Dock = DockStyle.None
                    Case 1 : Dock = DockStyle.Top
                    Case 2 : Dock = DockStyle.Bottom
                    Case 3 : Dock = DockStyle.Left
                    Case 4 : Dock = DockStyle.Right
                    Case Else : Err.Raise(380, "CRTBAR", "Valor de Align inválido: " & CInt(value))
                End Select
                mAlign = value
            End Set
        End Property

        ''' <summary>Kept only: Windows Forms repaints the control itself.</summary>
        Public Property AutoRedraw() As Boolean
            Get
                Return mAutoRedraw
            End Get
            Set(ByVal value As Boolean)
                mAutoRedraw = value
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
            MyBase.OnParentChanged(e)
            AtualizaTitulo()
        End Sub

        Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
            MyBase.OnVisibleChanged(e)
            AtualizaTitulo()
        End Sub

        Private Sub AtualizaTitulo()
            Dim formulario As Form = FindForm()
            mTitulo.Text = If(formulario Is Nothing, "", formulario.Text)
            mTitulo.Visible = mMostraTitulo
        End Sub

    End Class

End Namespace
