' Replacement for the VB6 compatibility runtime (VBLibrary): VB6FileMethods, VB6 file-number I/O
' (Open/Line Input/Print/Get/EOF/Close/FreeFile). Files are read and written in the ANSI code
' page (Windows-1252) as VB6 did, lines end in CR LF, and reading past the end raises error 62.
' Mono's Microsoft.VisualBasic file I/O uses UTF-8 and raises error 5 past the end, so the work is
' done here.

Imports System.IO
Imports System.Text

Namespace VBLibrary

    Public Module VB6FileMethods

        Private ReadOnly OpenFiles As New Dictionary(Of Integer, VB6OpenFile)

        ''' <summary>The lowest file number not in use: 1-255 for range 0, 256-511 for range 1.</summary>
        Public Function FreeFile6(Optional ByVal RangeNumber As Integer = 0) As Integer
            Dim first As Integer
            Select Case RangeNumber
                Case 0 : first = 1
                Case 1 : first = 256
                Case Else : Err.Raise(5)
            End Select
            For number As Integer = first To first + 254
                If Not OpenFiles.ContainsKey(number) Then Return number
            Next
            Err.Raise(67, Nothing, "Too many files")
            Return 0
        End Function

        ''' <summary>
        ''' Opens FileName as FileNumber. Input needs an existing file (error 53); Output creates or
        ''' empties it; Append adds at its end; Binary reads and writes at any position.
        ''' </summary>
        Public Sub FileOpen6(ByVal FileNumber As Integer, ByVal FileName As String, ByVal Mode As OpenMode,
                             Optional ByVal Access As OpenAccess = OpenAccess.Default,
                             Optional ByVal Share As OpenShare = OpenShare.Default,
                             Optional ByVal RecordLength As Integer = -1)
            If FileNumber < 1 OrElse FileNumber > 511 Then Err.Raise(52, Nothing, "Bad file name or number")
            If OpenFiles.ContainsKey(FileNumber) Then Err.Raise(55, Nothing, "File already open")
            If String.IsNullOrEmpty(FileName) Then Err.Raise(75, Nothing, "Path/File access error")

            Dim path As String = VB6Path.Native(FileName)
            Dim folder As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(path))
            If folder IsNot Nothing AndAlso Not Directory.Exists(folder) Then Err.Raise(76, Nothing, "Path not found")

            Dim fileShare As FileShare
            Select Case Share
                Case OpenShare.LockRead : fileShare = FileShare.Write
                Case OpenShare.LockWrite : fileShare = FileShare.Read
                Case OpenShare.LockReadWrite : fileShare = FileShare.None
                Case Else : fileShare = FileShare.ReadWrite
            End Select

            Dim stream As FileStream = Nothing
            Select Case Mode
                Case OpenMode.Input
                    If Not File.Exists(path) Then Err.Raise(53, Nothing, "File not found")
                    stream = New FileStream(path, FileMode.Open, FileAccess.Read, fileShare)
                Case OpenMode.Output
                    stream = New FileStream(path, FileMode.Create, FileAccess.Write, fileShare)
                Case OpenMode.Append
                    stream = New FileStream(path, FileMode.Append, FileAccess.Write, fileShare)
                Case OpenMode.Binary
                    Select Case Access
                        Case OpenAccess.Read
                            If Not File.Exists(path) Then Err.Raise(53, Nothing, "File not found")
                            stream = New FileStream(path, FileMode.Open, FileAccess.Read, fileShare)
                        Case OpenAccess.Write
                            stream = New FileStream(path, FileMode.OpenOrCreate, FileAccess.Write, fileShare)
                        Case Else
                            ' As VB6 without an Access clause: read/write, else read-only.
                            Try
                                stream = New FileStream(path, FileMode.OpenOrCreate, FileAccess.ReadWrite, fileShare)
                            Catch ex As UnauthorizedAccessException When File.Exists(path)
                                stream = New FileStream(path, FileMode.Open, FileAccess.Read, fileShare)
                            End Try
                    End Select
                Case Else
                    Err.Raise(54, Nothing, "Bad file mode")
            End Select
            OpenFiles.Add(FileNumber, New VB6OpenFile(stream, Mode))
        End Sub

        ''' <summary>Closes the given file numbers (all open files when none is given); numbers not open are ignored.</summary>
        Public Sub FileClose6(ByVal ParamArray FileNumbers() As Integer)
            Dim numbers As New List(Of Integer)
            If FileNumbers Is Nothing OrElse FileNumbers.Length = 0 Then
                numbers.AddRange(OpenFiles.Keys)
            Else
                numbers.AddRange(FileNumbers)
            End If
            For Each number As Integer In numbers
                Dim entry As VB6OpenFile = Nothing
                If OpenFiles.TryGetValue(number, entry) Then
                    OpenFiles.Remove(number)
                    entry.Stream.Dispose()
                End If
            Next
        End Sub

        ''' <summary>True when the file's position is at its end.</summary>
        Public Function EOF6(ByVal FileNumber As Integer) As Boolean
            Dim stream As FileStream = OpenFile(FileNumber).Stream
            Return stream.Position >= stream.Length
        End Function

        ''' <summary>Reads the next line (ended by CR LF, CR or LF) of a file opened for Input; error 62 at the end.</summary>
        Public Function FileLineInput6(ByVal FileNumber As Integer) As String
            Dim entry As VB6OpenFile = OpenFile(FileNumber)
            If entry.Mode <> OpenMode.Input Then Err.Raise(54, Nothing, "Bad file mode")
            Dim stream As FileStream = entry.Stream
            If stream.Position >= stream.Length Then Err.Raise(62, Nothing, "Input past end of file")

            Dim bytes As New List(Of Byte)
            Do
                Dim b As Integer = stream.ReadByte()
                If b = -1 OrElse b = 10 Then Exit Do
                If b = 13 Then
                    Dim following As Integer = stream.ReadByte()
                    If following <> 10 AndAlso following <> -1 Then stream.Position -= 1
                    Exit Do
                End If
                bytes.Add(CByte(b))
            Loop
            Return VB6OpenFile.Ansi.GetString(bytes.ToArray())
        End Function

        ''' <summary>
        ''' Writes the values and a line end to a file opened for Output or Append; values after the
        ''' first start at the next 14-column print zone, as VB6 Print # with commas.
        ''' </summary>
        Public Sub FilePrintLine6(ByVal FileNumber As Integer, ByVal ParamArray Output() As Object)
            Dim entry As VB6OpenFile = OpenFile(FileNumber)
            If entry.Mode <> OpenMode.Output AndAlso entry.Mode <> OpenMode.Append Then Err.Raise(54, Nothing, "Bad file mode")
            Dim line As New StringBuilder
            If Output IsNot Nothing Then
                For i As Integer = 0 To Output.Length - 1
                    If i > 0 Then line.Append(" "c, 14 - line.Length Mod 14)
                    line.Append(PrintText(Output(i)))
                Next
            End If
            line.Append(vbCrLf)
            Dim bytes As Byte() = VB6OpenFile.Ansi.GetBytes(line.ToString())
            entry.Stream.Write(bytes, 0, bytes.Length)
        End Sub

        ''' <summary>Reads one byte from a file opened for Binary (0 past the end), at byte RecordNumber when it is 1 or more.</summary>
        Public Sub FileGet6(ByVal FileNumber As Integer, ByRef Value As Byte, Optional ByVal RecordNumber As Long = -1,
                            Optional ByVal ArrayIsDynamic As Boolean = False, Optional ByVal StringIsFixedLength As Boolean = False)
            Dim stream As FileStream = BinaryStream(FileNumber, RecordNumber)
            Dim b As Integer = stream.ReadByte()
            Value = If(b = -1, CByte(0), CByte(b))
        End Sub

        ''' <summary>Fills Value from a file opened for Binary (zeros past the end), from byte RecordNumber when it is 1 or more.</summary>
        Public Sub FileGet6(ByVal FileNumber As Integer, ByRef Value As Byte(), Optional ByVal RecordNumber As Long = -1,
                            Optional ByVal ArrayIsDynamic As Boolean = False, Optional ByVal StringIsFixedLength As Boolean = False)
            If ArrayIsDynamic Then Throw New NotSupportedException("FileGet6 reads byte arrays without a descriptor only.")
            Dim stream As FileStream = BinaryStream(FileNumber, RecordNumber)
            If Value Is Nothing Then Return
            Dim count As Integer = 0
            While count < Value.Length
                Dim read As Integer = stream.Read(Value, count, Value.Length - count)
                If read = 0 Then Exit While
                count += read
            End While
            Array.Clear(Value, count, Value.Length - count)
        End Sub

        Private Function OpenFile(ByVal fileNumber As Integer) As VB6OpenFile
            Dim result As VB6OpenFile = Nothing
            If Not OpenFiles.TryGetValue(fileNumber, result) Then Err.Raise(52, Nothing, "Bad file name or number")
            Return result
        End Function

        Private Function BinaryStream(ByVal fileNumber As Integer, ByVal recordNumber As Long) As FileStream
            Dim entry As VB6OpenFile = OpenFile(fileNumber)
            If entry.Mode <> OpenMode.Binary Then Err.Raise(54, Nothing, "Bad file mode")
            If recordNumber = 0 OrElse recordNumber < -1 Then Err.Raise(63, Nothing, "Bad record number")
            If recordNumber > 0 Then entry.Stream.Position = recordNumber - 1
            Return entry.Stream
        End Function

        ' Print # writes numbers with a leading space for the sign and a trailing space.
        Private Function PrintText(ByVal value As Object) As String
            If value Is Nothing Then Return ""
            If TypeOf value Is DBNull Then Return "Null"
            If TypeOf value Is String OrElse TypeOf value Is Char Then Return CStr(value)
            If TypeOf value Is Boolean Then Return If(CBool(value), "True", "False")
            If TypeOf value Is Date Then Return CStr(value)
            If IsNumeric(value) Then
                Dim text As String = CStr(value)
                Return If(text.StartsWith("-"), text, " " & text) & " "
            End If
            Return CStr(value)
        End Function

        ''' <summary>An open file: its stream and the mode it was opened in.</summary>
        Private NotInheritable Class VB6OpenFile

            ''' <summary>The ANSI code page of VB6 files.</summary>
            Public Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252)

            Public ReadOnly Stream As FileStream
            Public ReadOnly Mode As OpenMode

            Public Sub New(ByVal stream As FileStream, ByVal mode As OpenMode)
                Me.Stream = stream
                Me.Mode = mode
            End Sub

        End Class

    End Module

    ''' <summary>Turns a Windows path ("C:\dir\\file") into one the running system takes.</summary>
    Friend Module VB6Path

        Friend Function Native(ByVal path As String) As String
            If String.IsNullOrEmpty(path) OrElse IO.Path.DirectorySeparatorChar = "\"c Then Return path
            Dim result As String = path.Replace("\"c, "/"c)
            While result.Contains("//")
                result = result.Replace("//", "/")
            End While
            Return result
        End Function

    End Module

End Namespace
