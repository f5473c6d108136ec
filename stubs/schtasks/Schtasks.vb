' Plain stand-in for Windows' Task Scheduler command (schtasks), which can't be had here: it
' records the task that "/create" gives and lists a recorded task for "/query". Tasks are kept in
' the file "tarefas" beside this program, one line each: the task name, a tab, the arguments of
' its /create. Nothing is ever run on a schedule.

Imports System.IO

Module Schtasks

    Private ReadOnly Arquivo As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tarefas")

    Function Main(ByVal args As String()) As Integer
        Dim nome As String = Valor(args, "/TN")
        If args.Length > 0 AndAlso args(0).ToLower() = "/create" AndAlso nome <> "" Then
            Dim tarefas As List(Of String) = Lidas().FindAll(Function(l) Not l.StartsWith(nome & vbTab))
            tarefas.Add(nome & vbTab & String.Join(" ", args.Select(Function(a) If(a.Contains(" "), """" & a & """", a))))
            File.WriteAllLines(Arquivo, tarefas)
            Console.WriteLine("SUCCESS: The scheduled task """ & nome & """ has successfully been created.")
            Return 0
        End If
        If args.Length > 0 AndAlso args(0).ToLower() = "/query" Then
            For Each linha As String In Lidas()
                Dim partes As String() = linha.Split(ControlChars.Tab)
                If nome = "" OrElse partes(0) = nome Then
                    Console.WriteLine("TaskName:      " & partes(0))
                    Console.WriteLine("Task To Run:   " & partes(1))
                    If nome <> "" Then Return 0
                End If
            Next
            If nome = "" Then Return 0
            Console.Error.WriteLine("ERROR: The system cannot find the file specified.")
            Return 1
        End If
        Console.Error.WriteLine("ERROR: Invalid syntax.")
        Return 1
    End Function

    ''' <summary>
    ''' The argument that follows the option given (any letter case), or "".
    ''' </summary>
    Private Function Valor(ByVal args As String(), ByVal opcao As String) As String
        For i As Integer = 0 To args.Length - 2
            If args(i).ToUpper() = opcao Then Return args(i + 1)
        Next
        Return ""
    End Function

    Private Function Lidas() As List(Of String)
        If Not File.Exists(Arquivo) Then Return New List(Of String)
        Return File.ReadAllLines(Arquivo).Where(Function(l) l <> "").ToList()
    End Function

End Module
