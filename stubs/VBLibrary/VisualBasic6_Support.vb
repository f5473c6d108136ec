' Replacement for the VB6 compatibility runtime (VisualBasic6_Support): App6 and Screen6, the VB6
' App and Screen objects.

Imports System.Diagnostics
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace VisualBasic6_Support

    ''' <summary>The VB6 App object: facts about the running program.</summary>
    Public NotInheritable Class App6

        Private Sub New()
        End Sub

        ' The program is the assembly whose code asks, as VB6's App is the object of the project
        ' that uses it (the executable when it runs, also when a test host loads it): each member
        ' reads its caller, so none may be inlined.
        Private Shared Function Version(ByVal caller As Assembly) As Version
            Return caller.GetName().Version
        End Function

        Public Shared ReadOnly Property Major As Integer
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                Return Version(Assembly.GetCallingAssembly()).Major
            End Get
        End Property

        Public Shared ReadOnly Property Minor As Integer
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                Return Version(Assembly.GetCallingAssembly()).Minor
            End Get
        End Property

        ''' <summary>The fourth part of the assembly version (0 when it has none).</summary>
        Public Shared ReadOnly Property Revision As Integer
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                Return Math.Max(Version(Assembly.GetCallingAssembly()).Revision, 0)
            End Get
        End Property

        ''' <summary>The folder of the executable, without a trailing separator.</summary>
        Public Shared ReadOnly Property Path As String
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                Return IO.Path.GetDirectoryName(Assembly.GetCallingAssembly().Location)
            End Get
        End Property

        ''' <summary>The executable's file name without its extension.</summary>
        Public Shared ReadOnly Property EXEName As String
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                Return IO.Path.GetFileNameWithoutExtension(Assembly.GetCallingAssembly().Location)
            End Get
        End Property

        ''' <summary>The program's copyright text ("" when it has none).</summary>
        Public Shared ReadOnly Property LegalCopyright As String
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                Dim copyright As AssemblyCopyrightAttribute =
                    CType(Attribute.GetCustomAttribute(Assembly.GetCallingAssembly(), GetType(AssemblyCopyrightAttribute)), AssemblyCopyrightAttribute)
                If copyright Is Nothing Then Return ""
                Return copyright.Copyright
            End Get
        End Property

        ''' <summary>
        ''' Whether another instance of this program is running. Under Mono every program's process
        ''' is "mono", so there the processes that run the same runtime are looked at, and the
        ''' assembly each one runs (its first argument that is not an option) is compared with ours.
        ''' </summary>
        Public Shared ReadOnly Property PrevInstance As Boolean
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                Dim exe As String = Assembly.GetCallingAssembly().Location
                Dim self As Integer = Process.GetCurrentProcess().Id
                If Type.GetType("Mono.Runtime") IsNot Nothing AndAlso Directory.Exists("/proc") Then
                    Dim runtime As String = RealPath("/proc/self/exe")
                    Dim mine As String = RealPath(exe)
                    For Each folder As String In Directory.GetDirectories("/proc")
                        Dim pid As Integer
                        If Not Integer.TryParse(IO.Path.GetFileName(folder), pid) OrElse pid = self Then Continue For
                        If RealPath(folder & "/exe") <> runtime Then Continue For
                        Try
                            Dim arguments As String() = File.ReadAllText(folder & "/cmdline").Split(ChrW(0))
                            For i As Integer = 1 To arguments.Length - 1
                                Dim argument As String = arguments(i)
                                If argument = "" OrElse argument.StartsWith("-") Then Continue For
                                Dim full As String = If(argument.StartsWith("/"), argument, folder & "/cwd/" & argument)
                                If RealPath(full) = mine Then Return True
                                Exit For
                            Next
                        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                            ' The process has ended or is not ours to read.
                        End Try
                    Next
                    Return False
                End If
                Dim current As Process = Process.GetCurrentProcess()
                For Each other As Process In Process.GetProcessesByName(current.ProcessName)
                    If other.Id = self Then Continue For
                    Try
                        If String.Equals(other.MainModule.FileName, exe, StringComparison.OrdinalIgnoreCase) Then Return True
                    Catch ex As Exception When TypeOf ex Is System.ComponentModel.Win32Exception OrElse TypeOf ex Is InvalidOperationException
                        ' The process has ended or is not ours to read.
                    End Try
                Next
                Return False
            End Get
        End Property

        <DllImport("libc", EntryPoint:="realpath")>
        Private Shared Function NativeRealPath(ByVal path As String, ByVal resolved As IntPtr) As IntPtr
        End Function

        <DllImport("libc", EntryPoint:="free")>
        Private Shared Sub NativeFree(ByVal pointer As IntPtr)
        End Sub

        ' The path with every link resolved ("" when it does not exist).
        Private Shared Function RealPath(ByVal path As String) As String
            Dim resolved As IntPtr = NativeRealPath(path, IntPtr.Zero)
            If resolved = IntPtr.Zero Then Return ""
            Try
                Return Marshal.PtrToStringAnsi(resolved)
            Finally
                NativeFree(resolved)
            End Try
        End Function

    End Class

    ''' <summary>
    ''' The VB6 Screen object. Width and Height are in pixels, the unit of the forms' sizes here
    ''' (VB6 gave twips); TwipsPerPixelX/Y convert.
    ''' </summary>
    Public NotInheritable Class Screen6

        Private Shared _mousePointer As VBLibrary.VBRUN.MousePointerConstants = VBLibrary.VBRUN.MousePointerConstants.vbDefault

        Private Sub New()
        End Sub

        ''' <summary>The pointer of the whole program: vbHourglass shows the wait cursor on every form.</summary>
        Public Shared Property MousePointer As VBLibrary.VBRUN.MousePointerConstants
            Get
                Return _mousePointer
            End Get
            Set(ByVal value As VBLibrary.VBRUN.MousePointerConstants)
                _mousePointer = value
                Application.UseWaitCursor = (value = VBLibrary.VBRUN.MousePointerConstants.vbHourglass)
                Cursor.Current = VBLibrary.VB6Form.CursorOf(value)
            End Set
        End Property

        Public Shared ReadOnly Property Width As Integer
            Get
                Return Screen.PrimaryScreen.Bounds.Width
            End Get
        End Property

        Public Shared ReadOnly Property Height As Integer
            Get
                Return Screen.PrimaryScreen.Bounds.Height
            End Get
        End Property

        Public Shared ReadOnly Property TwipsPerPixelX As Single
            Get
                Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                    Return 1440.0F / g.DpiX
                End Using
            End Get
        End Property

        Public Shared ReadOnly Property TwipsPerPixelY As Single
            Get
                Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                    Return 1440.0F / g.DpiY
                End Using
            End Get
        End Property

        ''' <summary>The control with the focus on the active form (Nothing when there is none).</summary>
        Public Shared ReadOnly Property ActiveControl As Object
            Get
                Dim active As Form = Form.ActiveForm
                If active Is Nothing Then Return Nothing
                If active.ActiveMdiChild IsNot Nothing Then active = active.ActiveMdiChild
                Return active.ActiveControl
            End Get
        End Property

    End Class

End Namespace
