' Replacement for the VB6 compatibility runtime (VBLibrary): the form base classes VB6Form and
' VB6MdiForm, which give a Windows Forms Form the VB6 form life cycle (Load without showing,
' Show(modal, owner), Unload with Cancel) and the VB6 form members that the program uses.

Imports System.Drawing

Namespace VBLibrary

    ''' <summary>
    ''' A Form with VB6 semantics. Load is raised once, by Load6 or by the first Show, before the
    ''' window appears; Unload(Cancel) is raised when the form closes and a Cancel other than 0
    ''' keeps it open. The first form shown modelessly while no message loop runs runs the loop
    ''' until it is closed, as the VB6 runtime kept a program alive while a form was shown.
    ''' </summary>
    Public Class VB6Form
        Inherits Form

        ''' <summary>VB6 Load: raised once per load, before the form is first shown.</summary>
        Public Shadows Event Load As EventHandler

        ''' <summary>VB6 Unload: raised when the form closes; setting Cancel to non-zero keeps it.</summary>
        Public Event Unload(ByRef Cancel As Short)

        ' True while a message loop started by Show runs (Mono's Application.MessageLoop turns
        ' False once a nested modal loop has ended, so it cannot be relied on alone).
        Private Shared _loopRunning As Boolean

        Private _loadRaised As Boolean
        Private _loaded As Boolean
        Private _mdiChild As Boolean
        Private _borderStyle As VBRUN.FormBorderStyleConstants = CType(2, VBRUN.FormBorderStyleConstants)
        Private _startUpPosition As VBRUN.StartUpPositionConstants = CType(3, VBRUN.StartUpPositionConstants)
        Private _mousePointer As VBRUN.MousePointerConstants = VBRUN.MousePointerConstants.vbDefault

        ''' <summary>Overridden by each form: sets ObjectIsInitializing around InitializeComponent.</summary>
        Protected Overridable Sub InitializeComponents()
        End Sub

        ''' <summary>True while the form's designer code runs.</summary>
        Public Property ObjectIsInitializing As Boolean

        ''' <summary>
        ''' Whether a control's VB6 events are held back: VB6 raised none for the values the designer
        ''' sets, and the designer sets them before it puts the controls on the form.
        ''' </summary>
        Friend Shared Function DesignerIsRunning(ByVal control As Control) As Boolean
            Dim owner As Form = control.FindForm()
            If owner Is Nothing Then Return True
            Dim vb6Owner As VB6Form = TryCast(owner, VB6Form)
            Return vb6Owner IsNot Nothing AndAlso vb6Owner.ObjectIsInitializing
        End Function

        ''' <summary>The window title (VB6 Caption).</summary>
        Public Property Caption As String
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
            End Set
        End Property

        ''' <summary>The mouse pointer over the form and its controls.</summary>
        Public Property MousePointer As VBRUN.MousePointerConstants
            Get
                Return _mousePointer
            End Get
            Set(ByVal value As VBRUN.MousePointerConstants)
                _mousePointer = value
                Cursor = CursorOf(value)
            End Set
        End Property

        ''' <summary>The cursor that stands for a VB6 MousePointer value.</summary>
        Friend Shared Function CursorOf(ByVal pointer As VBRUN.MousePointerConstants) As Cursor
            If pointer = VBRUN.MousePointerConstants.vbHourglass Then
                Return Cursors.WaitCursor
            End If
            Return Cursors.Default
        End Function

        ''' <summary>The VB6 form border style (0 none, 1 fixed single, 2 sizable, 3 fixed dialog, 4 and 5 tool windows).</summary>
        Public Property BorderStyle As VBRUN.FormBorderStyleConstants
            Get
                Return _borderStyle
            End Get
            Set(ByVal value As VBRUN.FormBorderStyleConstants)
                _borderStyle = value
                Select Case CInt(value)
                    Case 0 : FormBorderStyle = FormBorderStyle.None
                    Case 1 : FormBorderStyle = FormBorderStyle.FixedSingle
                    Case 2 : FormBorderStyle = FormBorderStyle.Sizable
                    Case 3 : FormBorderStyle = FormBorderStyle.FixedDialog
                    Case 4 : FormBorderStyle = FormBorderStyle.FixedToolWindow
                    Case 5 : FormBorderStyle = FormBorderStyle.SizableToolWindow
                    Case Else : Err.Raise(380)
                End Select
            End Set
        End Property

        ''' <summary>VB6 MaxButton: the maximize box.</summary>
        Public Property MaxButton As Boolean
            Get
                Return MaximizeBox
            End Get
            Set(ByVal value As Boolean)
                MaximizeBox = value
            End Set
        End Property

        ''' <summary>VB6 MinButton: the minimize box.</summary>
        Public Property MinButton As Boolean
            Get
                Return MinimizeBox
            End Get
            Set(ByVal value As Boolean)
                MinimizeBox = value
            End Set
        End Property

        ''' <summary>VB6 MDIChild: when shown while the MDI main window is up, the form opens inside it.</summary>
        Public Property MDIChild As Boolean
            Get
                Return _mdiChild
            End Get
            Set(ByVal value As Boolean)
                _mdiChild = value
            End Set
        End Property

        ''' <summary>VB6 StartUpPosition (0 manual, 1 centre on owner, 2 centre on screen, 3 Windows default).</summary>
        Public Property StartUpPosition As VBRUN.StartUpPositionConstants
            Get
                Return _startUpPosition
            End Get
            Set(ByVal value As VBRUN.StartUpPositionConstants)
                _startUpPosition = value
                Select Case CInt(value)
                    Case 0 : StartPosition = FormStartPosition.Manual
                    Case 1 : StartPosition = FormStartPosition.CenterParent
                    Case 2 : StartPosition = FormStartPosition.CenterScreen
                    Case 3 : StartPosition = FormStartPosition.WindowsDefaultLocation
                    Case Else : Err.Raise(380)
                End Select
            End Set
        End Property

        ''' <summary>The window handle (VB6 hWnd).</summary>
        Public ReadOnly Property hWnd As Integer
            Get
                Return Handle.ToInt32()
            End Get
        End Property

        ''' <summary>
        ''' VB6 Controls: every control of the form, menus included. Controls6("name") gives the
        ''' control of that name, Controls6("name", i) element i of a control array.
        ''' </summary>
        Public ReadOnly Property Controls6 As VB6FormControls
            Get
                Return New VB6FormControls(Me)
            End Get
        End Property

        ''' <summary>VB6 Line: draws a line on the form in the given OLE colour.</summary>
        Public Sub Line(ByVal Flags As VBRUN.GraphicsOptions, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal Color As Integer)
            If Flags <> VBRUN.GraphicsOptions.None Then
                Throw New NotSupportedException("Line draws plain lines only (no box or fill).")
            End If
            Using g As Graphics = CreateGraphics(), p As New Pen(ColorTranslator.FromOle(Color))
                g.DrawLine(p, X1, Y1, X2, Y2)
            End Using
        End Sub

        ''' <summary>
        ''' VB6 Show: loads the form if needed, then shows it modally (Modal 1) or modelessly (0).
        ''' A modeless form with MDIChild set opens inside the MDI main window when that window is
        ''' up. When no message loop runs yet, this call runs one until the form is closed.
        ''' </summary>
        Public Overloads Sub Show(ByVal Modal As Integer, ByVal OwnerForm As Object)
            If Not LoadForm() Then Return
            Dim owner As Form = TryCast(OwnerForm, Form)

            If Modal <> 0 Then
                If owner Is Nothing Then
                    ShowDialog()
                Else
                    ShowDialog(owner)
                End If
                ' Closing a modal form only hides it; once closed it is unloaded as in VB6.
                If Not _loaded AndAlso Not IsDisposed Then Dispose()
                Return
            End If

            If _mdiChild AndAlso MdiParent Is Nothing Then
                Dim mdi As VB6MdiForm = VB6MdiForm.Current
                If mdi IsNot Nothing AndAlso mdi IsNot Me AndAlso Not mdi.IsDisposed AndAlso mdi.Visible Then
                    MdiParent = mdi
                End If
            End If

            If _loopRunning OrElse Application.MessageLoop Then
                If owner Is Nothing Then
                    MyBase.Show()
                Else
                    MyBase.Show(owner)
                End If
            Else
                _loopRunning = True
                Try
                    Application.Run(Me)
                Finally
                    _loopRunning = False
                End Try
            End If
        End Sub

        ''' <summary>Closes the form as VB6 Unload does (the Unload event may cancel).</summary>
        Public Shadows Sub Close()
            UnloadForm()
        End Sub

        ''' <summary>
        ''' Raises Load once (VB6 Load statement): the form is loaded but not shown. Returns False
        ''' when the form was unloaded by its own Load handler.
        ''' </summary>
        Friend Function LoadForm() As Boolean
            If IsDisposed Then Throw New ObjectDisposedException(Name, "The form was unloaded.")
            If Not _loadRaised Then
                _loadRaised = True
                _loaded = True
                RaiseEvent Load(Me, EventArgs.Empty)
            End If
            Return _loaded AndAlso Not IsDisposed
        End Function

        ''' <summary>
        ''' Unloads the form (VB6 Unload statement): a shown form is closed, which raises Unload; a
        ''' form loaded but never shown gets its Unload event here. Unless cancelled, the form is
        ''' disposed. A form that was never loaded is just disposed.
        ''' </summary>
        Friend Sub UnloadForm()
            If IsDisposed Then Return
            If Not _loaded Then
                Dispose()
            ElseIf IsHandleCreated Then
                MyBase.Close()
                If Not _loaded AndAlso Not IsDisposed AndAlso Not Modal Then Dispose()
            ElseIf Not CancelUnload() Then
                Dispose()
            End If
        End Sub

        ' Raises Unload; returns True when the handler cancelled it.
        Private Function CancelUnload() As Boolean
            If Not _loaded Then Return False
            Dim cancel As Short = 0
            RaiseEvent Unload(cancel)
            If cancel <> 0 Then Return True
            _loaded = False
            Return False
        End Function

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            LoadForm()
        End Sub

        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            MyBase.OnFormClosing(e)
            If Not e.Cancel AndAlso CancelUnload() Then e.Cancel = True
        End Sub

    End Class

    ''' <summary>
    ''' The VB6 MDIForm: a VB6Form that holds MDI children. ActiveForm is the active child (Nothing
    ''' when no child is open).
    ''' </summary>
    Public Class VB6MdiForm
        Inherits VB6Form

        ' The program's MDI main window; a form with MDIChild set opens inside it while it is shown.
        Friend Shared Current As VB6MdiForm

        Public Sub New()
            MyBase.New()
            IsMdiContainer = True
            Current = Me
        End Sub

        ''' <summary>VB6 MDIForm.ActiveForm: the active MDI child.</summary>
        Public Shadows ReadOnly Property ActiveForm As Form
            Get
                Return ActiveMdiChild
            End Get
        End Property

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If Current Is Me Then Current = Nothing
            MyBase.Dispose(disposing)
        End Sub

    End Class

    ''' <summary>
    ''' What VB6Form.Controls6 returns: the form's controls, menu items included, enumerable, and
    ''' indexed by name (and control-array index).
    ''' </summary>
    Public Class VB6FormControls
        Implements IEnumerable

        Private ReadOnly _form As Form

        Friend Sub New(ByVal form As Form)
            _form = form
        End Sub

        ''' <summary>
        ''' The control named Name; with Index, element Index of the control array Name (the
        ''' control named Name_NNN). VB6 errors 730 and 340 when there is none.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Name As String, Optional ByVal Index As Integer = -1) As Object
            Get
                Dim found As Boolean = False
                For Each element As Object In Elements()
                    Dim thisName As String = ElementName(element)
                    If Index < 0 Then
                        If String.Equals(thisName, Name, StringComparison.OrdinalIgnoreCase) Then Return element
                    Else
                        Dim arrayName As String = Nothing
                        Dim elementIndex As Integer
                        If VB6ControlArrayName.TryParse(thisName, arrayName, elementIndex) AndAlso
                           String.Equals(arrayName, Name, StringComparison.OrdinalIgnoreCase) Then
                            found = True
                            If elementIndex = Index Then Return element
                        End If
                    End If
                Next
                If found Then
                    Err.Raise(340, Nothing, "Control array element '" & Index & "' doesn't exist")
                End If
                Err.Raise(730, Nothing, "Control '" & Name & "' not found")
                Return Nothing
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Elements().GetEnumerator()
        End Function

        Private Function Elements() As List(Of Object)
            Dim result As New List(Of Object)
            AddControls(_form.Controls, result)
            Return result
        End Function

        Private Shared Function ElementName(ByVal element As Object) As String
            If TypeOf element Is ToolStripItem Then Return DirectCast(element, ToolStripItem).Name
            Return DirectCast(element, Control).Name
        End Function

        Private Shared Sub AddControls(ByVal controls As Control.ControlCollection, ByVal result As List(Of Object))
            For Each c As Control In controls
                If TypeOf c Is MdiClient Then Continue For
                result.Add(c)
                If TypeOf c Is MenuStrip Then AddMenuItems(DirectCast(c, MenuStrip).Items, result)
                AddControls(c.Controls, result)
            Next
        End Sub

        Private Shared Sub AddMenuItems(ByVal items As ToolStripItemCollection, ByVal result As List(Of Object))
            For Each item As ToolStripItem In items
                result.Add(item)
                Dim dropDown As ToolStripDropDownItem = TryCast(item, ToolStripDropDownItem)
                If dropDown IsNot Nothing Then AddMenuItems(dropDown.DropDownItems, result)
            Next
        End Sub

    End Class

End Namespace
