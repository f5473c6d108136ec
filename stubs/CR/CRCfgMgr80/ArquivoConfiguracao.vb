' Replacement for the framework's configuration store (CRCfgMgr80), internal part: reads the plain
' settings file CRCfgMgr80.ini that ships beside the executable.

Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Microsoft.VisualBasic

Namespace CRCfgMgr80

    ''' <summary>
    ''' The settings file: "[Section]" lines open a section, "Key=Value" lines fill it, lines
    ''' starting with ";" are comments. Section and key names are matched without regard to case
    ''' and surrounding blanks; values are trimmed. The file is read again at every lookup, so a
    ''' change made while the program runs is seen by the next lookup.
    ''' </summary>
    Friend NotInheritable Class ArquivoConfiguracao

        Friend Const NomeArquivo As String = "CRCfgMgr80.ini"

        Private ReadOnly mSecoes As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly mOrdem As New List(Of String)

        Private Sub New()
        End Sub

        ''' <summary>The folder of the executable (the test output folder under the tests).</summary>
        Friend Shared ReadOnly Property PastaExecutavel() As String
            Get
                Return AppDomain.CurrentDomain.BaseDirectory
            End Get
        End Property

        Friend Shared ReadOnly Property Caminho() As String
            Get
                Return Path.Combine(PastaExecutavel, NomeArquivo)
            End Get
        End Property

        ''' <summary>The settings file as it is now; empty when the file does not exist.</summary>
        Friend Shared Function Le() As ArquivoConfiguracao
            Dim arquivo As New ArquivoConfiguracao()
            If Not File.Exists(Caminho) Then Return arquivo
            Dim secao As Dictionary(Of String, String) = Nothing
            For Each linhaLida As String In File.ReadAllLines(Caminho, Encoding.UTF8)
                Dim linha As String = linhaLida.Trim()
                If linha = "" OrElse linha.StartsWith(";") Then Continue For
                If linha.StartsWith("[") AndAlso linha.EndsWith("]") Then
                    Dim nome As String = NormalizaNome(linha.Substring(1, linha.Length - 2))
                    If Not arquivo.mSecoes.TryGetValue(nome, secao) Then
                        secao = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                        arquivo.mSecoes.Add(nome, secao)
                        arquivo.mOrdem.Add(nome)
                    End If
                    Continue For
                End If
                Dim igual As Integer = linha.IndexOf("="c)
                If secao Is Nothing OrElse igual <= 0 Then Continue For
                secao(linha.Substring(0, igual).Trim()) = linha.Substring(igual + 1).Trim()
            Next
            Return arquivo
        End Function

        ''' <summary>The keys of a section, or Nothing when the file has no such section.</summary>
        Friend Function Secao(ByVal nome As String) As Dictionary(Of String, String)
            Dim resultado As Dictionary(Of String, String) = Nothing
            If mSecoes.TryGetValue(NormalizaNome(nome), resultado) Then Return resultado
            Return Nothing
        End Function

        ''' <summary>The names of the sections, in file order.</summary>
        Friend ReadOnly Property Secoes() As IList(Of String)
            Get
                Return mOrdem
            End Get
        End Property

        ' "Aplicativo   8.0" and "aplicativo 8.0" name the same section.
        Private Shared Function NormalizaNome(ByVal nome As String) As String
            Return String.Join(" ", nome.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries))
        End Function

        ' Reading values of a section.

        Friend Shared Function LeTexto(ByVal secao As Dictionary(Of String, String), ByVal chave As String) As String
            Dim valor As String = Nothing
            If secao IsNot Nothing AndAlso secao.TryGetValue(chave, valor) Then Return valor
            Return ""
        End Function

        ''' <summary>A whole number; an empty or missing key is 0, anything else not a number is an error.</summary>
        Friend Shared Function LeInteiro(ByVal secao As Dictionary(Of String, String), ByVal nomeSecao As String, ByVal chave As String) As Integer
            Dim texto As String = LeTexto(secao, chave)
            If texto = "" Then Return 0
            Dim valor As Integer
            If Integer.TryParse(texto, NumberStyles.Integer, CultureInfo.InvariantCulture, valor) Then Return valor
            Err.Raise(13, NomeArquivo, "Valor inválido em " & NomeArquivo & ", [" & nomeSecao & "] " & chave & "=" & texto & ": é esperado um número inteiro.")
            Return 0
        End Function

        ''' <summary>1/0, Sim/Nao, True/False (any case); empty or missing is False, anything else an error.</summary>
        Friend Shared Function LeLogico(ByVal secao As Dictionary(Of String, String), ByVal nomeSecao As String, ByVal chave As String) As Boolean
            Dim texto As String = LeTexto(secao, chave).ToUpperInvariant()
            Select Case texto
                Case "", "0", "N", "NAO", "NÃO", "FALSE", "F"
                    Return False
                Case "1", "S", "SIM", "TRUE", "T", "-1"
                    Return True
            End Select
            Err.Raise(13, NomeArquivo, "Valor inválido em " & NomeArquivo & ", [" & nomeSecao & "] " & chave & "=" & texto & ": é esperado 1 ou 0.")
            Return False
        End Function

        ''' <summary>A folder: a relative one is taken from the executable's folder; "" stays "".</summary>
        Friend Shared Function LePasta(ByVal secao As Dictionary(Of String, String), ByVal chave As String) As String
            Dim texto As String = LeTexto(secao, chave)
            If texto = "" Then Return ""
            If Path.IsPathRooted(texto) Then Return texto
            Return Path.GetFullPath(Path.Combine(PastaExecutavel, texto))
        End Function

    End Class

End Namespace
