Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' The one thread on which the tests run the program's windows, as the program runs them on its
''' main thread: each test hands its work to it and waits.
''' </summary>
Friend Module Tela

    Private ReadOnly Fila As New BlockingCollection(Of Action)
    Private Linha As Thread

    Sub Executar(ByVal trabalho As Action)
        SyncLock Fila
            If Linha Is Nothing Then
                Linha = New Thread(Sub()
                                       For Each item As Action In Fila.GetConsumingEnumerable()
                                           item()
                                       Next
                                   End Sub) With {.IsBackground = True, .Name = "Tela"}
                Linha.SetApartmentState(ApartmentState.STA)
                Linha.Start()
            End If
        End SyncLock
        Dim erro As Exception = Nothing
        Dim feito As New ManualResetEventSlim()
        Fila.Add(Sub()
                     Try
                         trabalho()
                     Catch ex As Exception
                         erro = ex
                     Finally
                         feito.Set()
                     End Try
                 End Sub)
        If Not feito.Wait(TimeSpan.FromMinutes(3)) Then Throw New TimeoutException("As janelas do programa não terminaram.")
        If erro IsNot Nothing Then Throw New Exception(erro.Message, erro)
    End Sub

End Module

''' <summary>
''' Drives the program's windows the way a user would, from a timer of the window thread: each
''' step is tried at every tick until it reports done, so it can wait for a window to appear.
''' Every message box that shows up is read and closed, so no test waits on one. When the steps
''' do not finish in time, every open window is closed and the failure is kept in Falha.
''' </summary>
Friend Class Roteiro

    Private ReadOnly Passos As New Queue(Of Func(Of Boolean))
    Private Postador As Control
    Private WithEvents Relogio As System.Windows.Forms.Timer
    Private Inicio As DateTime
    Private Descricao As String = ""

    ''' <summary>
    ''' "title | text" of every message box shown, in order.
    ''' </summary>
    Public ReadOnly Mensagens As New List(Of String)
    Public Falha As String = ""
    Public Limite As TimeSpan = TimeSpan.FromSeconds(90)

    ''' <summary>
    ''' A step that is done once condicao holds.
    ''' </summary>
    Function Esperar(ByVal descricao As String, ByVal condicao As Func(Of Boolean)) As Roteiro
        Passos.Enqueue(Function()
                           Me.Descricao = descricao
                           Return condicao()
                       End Function)
        Return Me
    End Function

    ''' <summary>
    ''' A step that does acao once, posted to the window thread so that a modal window it opens
    ''' does not stop the timer; the step is done when acao has returned.
    ''' </summary>
    Function Fazer(ByVal descricao As String, ByVal acao As Action) As Roteiro
        Dim postado As Boolean = False, feito As Boolean = False
        Passos.Enqueue(Function()
                           Me.Descricao = descricao
                           If Not postado Then
                               postado = True
                               Postador.BeginInvoke(Sub()
                                                        Try
                                                            acao()
                                                        Catch ex As Exception
                                                            Falha = descricao & ": " & ex.ToString()
                                                        Finally
                                                            feito = True
                                                        End Try
                                                    End Sub)
                           End If
                           Return feito
                       End Function)
        Return Me
    End Function

    ''' <summary>
    ''' A step that posts acao and goes on at once: for an action that opens a modal window, which
    ''' the next steps then drive.
    ''' </summary>
    Function Disparar(ByVal descricao As String, ByVal acao As Action) As Roteiro
        Passos.Enqueue(Function()
                           Me.Descricao = descricao
                           Postador.BeginInvoke(acao)
                           Return True
                       End Function)
        Return Me
    End Function

    ''' <summary>
    ''' Starts the steps; called on the window thread, which owns the timer.
    ''' </summary>
    Sub Iniciar()
        Postador = New Control()
        Postador.CreateControl()
        Dim handle As IntPtr = Postador.Handle
        Relogio = New System.Windows.Forms.Timer With {.Interval = 50}
        Inicio = Now
        Relogio.Start()
    End Sub

    ''' <summary>
    ''' Stops the timer once the windows it drove have closed.
    ''' </summary>
    Sub Parar()
        Relogio.Stop()
        Relogio.Dispose()
    End Sub

    Private Sub Relogio_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Relogio.Tick
        For Each janela As Form In AbertasDoTipo(Of Form)()
            If janela.GetType().Name = "MessageBoxForm" Then
                Dim texto As Object = janela.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(janela)
                Mensagens.Add(janela.Text & " | " & CStr(texto))
                janela.Close()
                Return
            End If
        Next
        If Passos.Count > 0 Then
            Try
                If Passos.Peek()() Then Passos.Dequeue()
            Catch ex As Exception
                Falha = Descricao & ": " & ex.ToString()
                Passos.Clear()
            End Try
        End If
        If Passos.Count > 0 AndAlso Now - Inicio > Limite Then
            Falha = "Tempo esgotado em: " & Descricao
            Passos.Clear()
        End If
        ' After a failure the windows are closed newest first, one a tick, so that a modal window
        ' ends its own loop before the windows beneath it close.
        If Falha <> "" AndAlso AbertasDoTipo(Of Form)().Count > 0 Then AbertasDoTipo(Of Form)()(0).Close()
    End Sub

    ''' <summary>
    ''' The open windows of type T, newest first.
    ''' </summary>
    Shared Function AbertasDoTipo(Of T As Form)() As List(Of T)
        Dim lista As New List(Of T)
        For Each janela As Form In Application.OpenForms
            If TypeOf janela Is T AndAlso Not janela.IsDisposed Then lista.Insert(0, CType(janela, T))
        Next
        Return lista
    End Function

    Shared Function Aberta(Of T As Form)() As T
        Dim lista As List(Of T) = AbertasDoTipo(Of T)()
        Return If(lista.Count = 0, Nothing, lista(0))
    End Function

End Class
