' Replacement for the VB6 compatibility runtime (VBLibrary): VB6Methods, the VB6 runtime functions
' (Format, Dir, Len, MsgBox, Load/Unload, ...) with VB6 semantics, mostly handed on to
' Microsoft.VisualBasic.

Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace VBLibrary

    Public Module VB6Methods

        ''' <summary>Ends the program: closes every form (their Unload events run) and leaves the message loop.</summary>
        Public Sub ApplicationExit6()
            Application.Exit()
        End Sub

        Public Function CDate6(ByVal Expression As Object) As Date
            Return CDate(Expression)
        End Function

        Public Function IsDate6(ByVal Expression As Object) As Boolean
            Return IsDate(Expression)
        End Function

        Public Function IsNumeric6(ByVal Expression As Object) As Boolean
            Return IsNumeric(Expression)
        End Function

        Public Function Str6(ByVal Number As Object) As String
            Return Str(Number)
        End Function

        Public Function Abs6(ByVal Number As Double) As Double
            Return Math.Abs(Number)
        End Function

        Public Function Split6(ByVal Expression As String, Optional ByVal Delimiter As String = " ",
                               Optional ByVal Limit As Integer = -1,
                               Optional ByVal Compare As CompareMethod = CompareMethod.Binary) As String()
            Return Split(Expression, Delimiter, Limit, Compare)
        End Function

        ''' <summary>Length of the value's text; 0 for Nothing and Null.</summary>
        Public Function Len6(ByVal Expression As Object) As Integer
            If Expression Is Nothing OrElse TypeOf Expression Is DBNull Then Return 0
            Return CStr(Expression).Length
        End Function

        ''' <summary>Number copies of Character (a string's first character, or a character code Mod 256).</summary>
        Public Function String6(ByVal Number As Integer, ByVal Character As Object) As String
            If Character Is Nothing OrElse TypeOf Character Is DBNull Then Err.Raise(94, Nothing, "Invalid use of Null")
            If TypeOf Character Is Char OrElse TypeOf Character Is String Then Return StrDup(Number, Character)
            Return StrDup(Number, ChrW(CInt(Character) Mod 256))
        End Function

        Public Sub DoEvents6()
            Application.DoEvents()
        End Sub

        Public Function MsgBox6(ByVal Prompt As Object, Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly,
                                Optional ByVal Title As Object = Nothing) As MsgBoxResult
            Return MsgBox(Prompt, Buttons, Title)
        End Function

        ''' <summary>The current directory (Drive is ignored when empty).</summary>
        Public Function CurDir6(Optional ByVal Drive As String = "") As String
            If String.IsNullOrEmpty(Drive) Then Return CurDir()
            Return CurDir(Drive(0))
        End Function

        Public Function FileDateTime6(ByVal PathName As String) As Date
            Return FileDateTime(VB6Path.Native(PathName))
        End Function

        ''' <summary>
        ''' VB6 Dir: the first name matching PathName (wildcards * and ?, matched without regard to
        ''' case as on Windows) among the entries that Attributes admits; Dir6() gives the next one.
        ''' "" when nothing (more) matches. A path ending in a separator lists its folder.
        ''' </summary>
        Public Function Dir6(Optional ByVal PathName As String = Nothing,
                             Optional ByVal Attributes As FileAttribute = FileAttribute.Normal) As String
            If PathName Is Nothing Then Return VB6DirListing.NextName()
            Return VB6DirListing.Start(PathName, Attributes)
        End Function

        ''' <summary>
        ''' VB6 Format: expression formatted by a VB6 format string. Dates (and text that reads as a
        ''' date) take VB6 date tokens (m/mm is the month except right after an hour, n/nn the
        ''' minutes); numbers (and numeric text) take numeric formats; @ and &amp; format text.
        ''' </summary>
        Public Function Format6(ByVal ex As Object, Optional ByVal mymask As String = "",
                                Optional ByVal DayOfWeek As FirstDayOfWeek = FirstDayOfWeek.Sunday,
                                Optional ByVal WeekOfYear As FirstWeekOfYear = FirstWeekOfYear.Jan1) As String
            Return VB6Format.FormatValue(ex, mymask, DayOfWeek, WeekOfYear)
        End Function

        ''' <summary>VB6 Load: raises the form's Load event without showing it (once).</summary>
        Public Sub Load6(ByVal Form As VB6Form)
            Form.LoadForm()
        End Sub

        ''' <summary>VB6 Unload: closes the form (its Unload event may cancel) and disposes it.</summary>
        Public Sub Unload6(ByVal Form As Form)
            If Form Is Nothing OrElse Form.IsDisposed Then Return
            Dim vb6Form As VB6Form = TryCast(Form, VB6Form)
            If vb6Form IsNot Nothing Then
                vb6Form.UnloadForm()
            Else
                Form.Close()
                If Not Form.IsDisposed AndAlso Not Form.Visible Then Form.Dispose()
            End If
        End Sub

        ''' <summary>The picture in FileName ("" gives no picture); the file is not kept open.</summary>
        Public Function LoadPicture6(Optional ByVal FileName As Object = Nothing, Optional ByVal Size As Object = Nothing,
                                     Optional ByVal ColorDepth As Object = Nothing, Optional ByVal X As Object = Nothing,
                                     Optional ByVal Y As Object = Nothing) As Image
            Dim path As String = If(FileName Is Nothing, "", CStr(FileName))
            If path = "" Then Return Nothing
            path = VB6Path.Native(path)
            If Not File.Exists(path) Then Err.Raise(53, Nothing, "File not found")
            Using source As Image = Image.FromFile(path)
                Return New Bitmap(source)
            End Using
        End Function

        ''' <summary>
        ''' VB6 CreateObject without COM: an instance of a loaded class whose ProgId attribute or
        ''' full name is ProgId; error 429 when there is none.
        ''' </summary>
        Public Function CreateObject6(ByVal ProgId As String, Optional ByVal ServerName As String = "") As Object
            If String.IsNullOrEmpty(ServerName) Then
                For Each loaded As Assembly In AppDomain.CurrentDomain.GetAssemblies()
                    Dim types As Type()
                    Try
                        types = loaded.GetTypes()
                    Catch ex As ReflectionTypeLoadException
                        types = ex.Types
                    End Try
                    For Each candidate As Type In types
                        If candidate Is Nothing OrElse Not candidate.IsClass OrElse candidate.IsAbstract Then Continue For
                        Dim attribute As ProgIdAttribute = CType(System.Attribute.GetCustomAttribute(candidate, GetType(ProgIdAttribute)), ProgIdAttribute)
                        If (attribute IsNot Nothing AndAlso String.Equals(attribute.Value, ProgId, StringComparison.OrdinalIgnoreCase)) OrElse
                           String.Equals(candidate.FullName, ProgId, StringComparison.OrdinalIgnoreCase) Then
                            Return Activator.CreateInstance(candidate)
                        End If
                    Next
                Next
            End If
            Err.Raise(429, Nothing, "ActiveX component can't create object")
            Return Nothing
        End Function

    End Module

    ''' <summary>The listing that Dir6 walks: names matched by the last Dir6(PathName) call.</summary>
    Friend NotInheritable Class VB6DirListing

        Private Shared _names As List(Of String)
        Private Shared _next As Integer

        Friend Shared Function Start(ByVal pathName As String, ByVal attributes As FileAttribute) As String
            _names = Matches(pathName, attributes)
            _next = 0
            Return NextName()
        End Function

        Friend Shared Function NextName() As String
            If _names Is Nothing Then Err.Raise(5, Nothing, "Invalid procedure call or argument")
            If _next >= _names.Count Then
                _names = Nothing
                Return ""
            End If
            _next += 1
            Return _names(_next - 1)
        End Function

        Private Shared Function Matches(ByVal pathName As String, ByVal attributes As FileAttribute) As List(Of String)
            Dim result As New List(Of String)
            Dim path As String = VB6Path.Native(pathName)
            Dim folder As String
            Dim pattern As String
            If path = "" OrElse path.EndsWith(IO.Path.DirectorySeparatorChar) OrElse path.EndsWith(IO.Path.AltDirectorySeparatorChar) Then
                folder = If(path = "", ".", path)
                pattern = "*"
            Else
                folder = IO.Path.GetDirectoryName(path)
                If String.IsNullOrEmpty(folder) Then folder = If(IO.Path.IsPathRooted(path), path, ".")
                pattern = IO.Path.GetFileName(path)
            End If

            If pattern.IndexOfAny(New Char() {"*"c, "?"c}) < 0 Then
                ' A plain name: the file, or the folder when Attributes include vbDirectory.
                If File.Exists(path) AndAlso Admits(File.GetAttributes(path), attributes) Then
                    result.Add(pattern)
                ElseIf Directory.Exists(path) AndAlso (attributes And FileAttribute.Directory) <> 0 AndAlso
                       Admits(File.GetAttributes(path), attributes) Then
                    result.Add(pattern)
                End If
                Return result
            End If

            If Not Directory.Exists(folder) Then Return result
            Dim wildcard As Regex = WildcardRegex(pattern)
            Dim listDirectories As Boolean = (attributes And FileAttribute.Directory) <> 0
            If listDirectories AndAlso Directory.GetParent(IO.Path.GetFullPath(folder)) IsNot Nothing Then
                For Each dots As String In New String() {".", ".."}
                    If wildcard.IsMatch(dots) Then result.Add(dots)
                Next
            End If
            Dim names As New List(Of String)
            For Each entry As String In Directory.GetFileSystemEntries(folder)
                Dim name As String = IO.Path.GetFileName(entry)
                If Not wildcard.IsMatch(name) Then Continue For
                Dim entryAttributes As FileAttributes = File.GetAttributes(entry)
                If (entryAttributes And FileAttributes.Directory) <> 0 AndAlso Not listDirectories Then Continue For
                If Admits(entryAttributes, attributes) Then names.Add(name)
            Next
            names.Sort(StringComparer.OrdinalIgnoreCase)
            result.AddRange(names)
            Return result
        End Function

        ' Hidden and system entries only when Attributes ask for them, as VB6 Dir.
        Private Shared Function Admits(ByVal entry As FileAttributes, ByVal attributes As FileAttribute) As Boolean
            If (entry And FileAttributes.Hidden) <> 0 AndAlso (attributes And FileAttribute.Hidden) = 0 Then Return False
            If (entry And FileAttributes.System) <> 0 AndAlso (attributes And FileAttribute.System) = 0 Then Return False
            Return True
        End Function

        ' Windows wildcards, without regard to case: * any run, ? one character; "*.*" is everything.
        Private Shared Function WildcardRegex(ByVal pattern As String) As Regex
            If pattern = "*.*" Then pattern = "*"
            Dim expression As String = "^" & Regex.Escape(pattern).Replace("\*", ".*").Replace("\?", ".") & "$"
            Return New Regex(expression, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        End Function

    End Class

End Namespace
