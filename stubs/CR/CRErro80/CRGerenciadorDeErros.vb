' Replacement for the framework's error and message dialogs (CRErro80): shows the program's errors
' and catalogue messages in Windows Forms message boxes, and a modeless note on its own thread.

Imports System
Imports System.Drawing
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Namespace CRErro80

    ''' <summary>
    ''' The program's global oErr. The texts of the framework's message catalogue are not known
    ''' here, so a catalogue message shows its number (and the description, when the caller gives
    ''' one). Styles are VB MsgBox styles (buttons + icon + default button); results are VB
    ''' MsgBoxResult numbers (1 OK, 2 Cancel, 3 Abort, 4 Retry, 5 Ignore, 6 Yes, 7 No).
    ''' </summary>
    Public Class CRGerenciadorDeErros

        Private Const IconeErro As Integer = 16

        Private ReadOnly mTravaNota As New Object()
        Private mNota As Form
        Private mThreadNota As Thread

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Shows an error with an OK button and answers the button pressed (1). pIcone is the
        ''' style (16 error, 48 warning, 64 information). pCatalogo 1 marks a number of the
        ''' framework's catalogue (the program passes 1 for its own error numbers such as 726 or
        ''' 1039 with no description, 0 with Err.Number and Err.Description).
        ''' </summary>
        Public Function CR_ExibeErros(ByVal pNumero As Integer, ByVal pDescricao As String, ByVal pIcone As Integer,
                                      ByVal pTitulo As String, Optional ByVal pCatalogo As Integer = 0) As Short
            Dim texto As String
            If pCatalogo = 1 OrElse (pDescricao Is Nothing OrElse pDescricao.Trim() = "") Then
                texto = "Mensagem " & pNumero & " do catálogo de mensagens."
                If pDescricao IsNot Nothing AndAlso pDescricao.Trim() <> "" Then texto &= ControlChars.CrLf & pDescricao
            Else
                texto = "Erro " & pNumero & ": " & pDescricao
            End If
            Dim estilo As Integer = (pIcone And &H70)
            If estilo = 0 Then estilo = IconeErro
            Return Mostra(texto, estilo, pTitulo)
        End Function

        ''' <summary>
        ''' Shows an error with Abort, Retry and Ignore and answers the button: the program's
        ''' handlers Resume on 4 (Retry), Resume Next on 5 (Ignore) and leave on anything else
        ''' (e.g. o77CRLib "Case 4 : Resume / Case 5 : Resume Next", L_LIB "If wCodRetorno = 5
        ''' Then Resume Next"). pModo is the icon part of a style (16, or 0 for the error icon).
        ''' </summary>
        Public Function CR_TrataErros(ByVal pNumero As Integer, ByVal pDescricao As String, Optional ByVal pModo As Integer = 0,
                                      Optional ByVal pTitulo As String = "") As Short
            Dim texto As String = "Erro " & pNumero & ": " & pDescricao
            Dim icone As Integer = (pModo And &H70)
            If icone = 0 Then icone = IconeErro
            Return Mostra(texto, CInt(MsgBoxStyle.AbortRetryIgnore) Or icone, pTitulo)
        End Function

        ''' <summary>
        ''' Shows catalogue message pNumero (its text is not known here: the number is shown) with
        ''' the buttons and icon of the style, and answers the button pressed (6 for Yes).
        ''' </summary>
        Public Function CR_Msg(ByVal pNumero As Integer, ByVal pEstilo As Integer, ByVal pTitulo As String) As Short
            Return Mostra("Mensagem " & pNumero & " do catálogo de mensagens.", pEstilo, pTitulo)
        End Function

        ''' <summary>
        ''' Shows pTexto in a small window without buttons, on a thread of its own, and returns
        ''' that thread; the caller goes on at once. CR_HideStaticMsg closes it; a new note closes
        ''' the previous one.
        ''' </summary>
        Public Function CR_ShowStaticMsg(ByVal pTexto As String) As Thread
            CR_HideStaticMsg("")
            Dim pronta As New ManualResetEvent(False)
            Dim texto As String = If(pTexto, "")
            Dim t As New Thread(
                Sub()
                    Dim nota As Form = CriaNota(texto)
                    AddHandler nota.Shown, Sub(s As Object, e As EventArgs) pronta.Set()
                    SyncLock mTravaNota
                        mNota = nota
                    End SyncLock
                    Try
                        Application.Run(nota)
                    Finally
                        SyncLock mTravaNota
                            If mNota Is nota Then mNota = Nothing
                        End SyncLock
                        pronta.Set()
                    End Try
                End Sub)
            t.IsBackground = True
            t.SetApartmentState(ApartmentState.STA)
            t.Name = "CR_ShowStaticMsg"
            SyncLock mTravaNota
                mThreadNota = t
            End SyncLock
            t.Start()
            pronta.WaitOne(10000)
            Return t
        End Function

        ''' <summary>Closes the note shown by CR_ShowStaticMsg, if any (the text argument is not needed).</summary>
        Public Sub CR_HideStaticMsg(ByVal pTexto As String)
            Dim nota As Form
            Dim t As Thread
            SyncLock mTravaNota
                nota = mNota
                t = mThreadNota
                mThreadNota = Nothing
            End SyncLock
            If nota IsNot Nothing AndAlso Not nota.IsDisposed Then
                Try
                    If nota.IsHandleCreated Then nota.BeginInvoke(New MethodInvoker(AddressOf nota.Close))
                Catch ex As InvalidOperationException
                    ' The note closed on its own meanwhile.
                End Try
            End If
            If t IsNot Nothing AndAlso t IsNot Thread.CurrentThread Then t.Join(5000)
        End Sub

        Private Shared Function CriaNota(ByVal texto As String) As Form
            Dim nota As New Form()
            nota.FormBorderStyle = FormBorderStyle.FixedToolWindow
            nota.ControlBox = False
            nota.ShowInTaskbar = False
            nota.StartPosition = FormStartPosition.CenterScreen
            nota.TopMost = True
            nota.Text = ""
            nota.ClientSize = New Size(360, 80)
            Dim rotulo As New Label()
            rotulo.Dock = DockStyle.Fill
            rotulo.TextAlign = ContentAlignment.MiddleCenter
            rotulo.Text = texto
            nota.Controls.Add(rotulo)
            Return nota
        End Function

        ' A message box for a VB MsgBox style; the result is the VB number of the button.
        Private Shared Function Mostra(ByVal texto As String, ByVal estilo As Integer, ByVal titulo As String) As Short
            Dim botoes As MessageBoxButtons
            Select Case estilo And 7
                Case 1 : botoes = MessageBoxButtons.OKCancel
                Case 2 : botoes = MessageBoxButtons.AbortRetryIgnore
                Case 3 : botoes = MessageBoxButtons.YesNoCancel
                Case 4 : botoes = MessageBoxButtons.YesNo
                Case 5 : botoes = MessageBoxButtons.RetryCancel
                Case Else : botoes = MessageBoxButtons.OK
            End Select
            Dim icone As MessageBoxIcon
            Select Case estilo And &H70
                Case 16 : icone = MessageBoxIcon.Error
                Case 32 : icone = MessageBoxIcon.Question
                Case 48 : icone = MessageBoxIcon.Warning
                Case 64 : icone = MessageBoxIcon.Information
                Case Else : icone = MessageBoxIcon.None
            End Select
            Dim padrao As MessageBoxDefaultButton
            Select Case estilo And &H300
                Case &H100 : padrao = MessageBoxDefaultButton.Button2
                Case &H200 : padrao = MessageBoxDefaultButton.Button3
                Case Else : padrao = MessageBoxDefaultButton.Button1
            End Select
            Dim resultado As DialogResult = MessageBox.Show(texto, If(titulo, ""), botoes, icone, padrao)
            Return CShort(resultado)
        End Function

    End Class

End Namespace
