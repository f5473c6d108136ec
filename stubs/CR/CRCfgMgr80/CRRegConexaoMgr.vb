' Replacement for the framework's list of connection registrations (CRCfgMgr80): the "[Registro n]"
' sections of the settings file beside the executable.

Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports Microsoft.VisualBasic

Namespace CRCfgMgr80

    ''' <summary>
    ''' Lists the registered connections. They are kept in the settings file beside the
    ''' executable, in sections "[Registro 1]", "[Registro 2]", ...
    ''' </summary>
    Public Class CRRegConexaoMgr

        Private mDirSistema As String = ""

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The system folder the program gives ("...\Bin\"). It is kept only: the registrations
        ''' are read from the settings file beside the executable whatever it holds.
        ''' </summary>
        Public Property DirSistema() As String
            Get
                Return mDirSistema
            End Get
            Set(ByVal value As String)
                mDirSistema = If(value, "")
            End Set
        End Property

        ''' <summary>
        ''' The registrations as a Collection of CRRegConexao, 1-based, in the order of their
        ''' numbers; empty when there are none. The flag (the program always passes False) does
        ''' not change the list.
        ''' </summary>
        Public Function BuscaRegistros(ByVal pFlag As Boolean) As Collection
            Dim arquivo As ArquivoConfiguracao = ArquivoConfiguracao.Le()
            Dim numerados As New SortedDictionary(Of Integer, String)
            For Each nome As String In arquivo.Secoes
                Dim partes As String() = nome.Split(" "c)
                Dim numero As Integer
                If partes.Length = 2 AndAlso String.Equals(partes(0), "Registro", StringComparison.OrdinalIgnoreCase) AndAlso
                   Integer.TryParse(partes(1), NumberStyles.None, CultureInfo.InvariantCulture, numero) AndAlso
                   Not numerados.ContainsKey(numero) Then
                    numerados.Add(numero, nome)
                End If
            Next
            Dim resultado As New Collection
            For Each item As KeyValuePair(Of Integer, String) In numerados
                resultado.Add(New CRRegConexao(item.Value, arquivo.Secao(item.Value)))
            Next
            Return resultado
        End Function

    End Class

End Namespace
