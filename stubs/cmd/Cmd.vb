' Plain stand-in for the Windows command interpreter (cmd), which can't be had here: "cmd /c
' <program> <arguments> [>> <file>]" runs the program, appends its output to the file (or leaves
' it on the console without one) and returns the program's exit code. Words with spaces or
' backslashes are handed on in double quotes.

Imports System.Diagnostics
Imports System.IO

Module Cmd

    Function Main(ByVal args As String()) As Integer
        If args.Length < 2 OrElse args(0).ToLower() <> "/c" Then
            Console.Error.WriteLine("cmd: only ""/c <command>"" is known here.")
            Return 1
        End If
        Dim palavras As List(Of String) = args.Skip(2).ToList()
        Dim redirecao As Integer = palavras.IndexOf(">>")
        Dim arquivo As String = Nothing
        If redirecao >= 0 Then
            arquivo = palavras(redirecao + 1)
            palavras = palavras.Take(redirecao).ToList()
        End If
        Dim programa As New ProcessStartInfo(args(1), String.Join(" ", palavras.Select(Function(p) If(p.Contains(" ") OrElse p.Contains("\"), """" & p & """", p)))) With {
            .UseShellExecute = False, .RedirectStandardOutput = arquivo IsNot Nothing}
        Using processo As Process = Process.Start(programa)
            If arquivo IsNot Nothing Then
                File.AppendAllText(arquivo, processo.StandardOutput.ReadToEnd())
            End If
            processo.WaitForExit()
            Return processo.ExitCode
        End Using
    End Function

End Module
