''' <summary>
''' Holds a string at a fixed width set in the constructor: shorter values are padded with spaces
''' and longer ones are cut to that width.
''' </summary>
Friend Class FixedString

    Private mTamanho As Short
    Private texto As String

    Public Sub New(ByVal Tamanho As Short)
        mTamanho = Tamanho
        texto = ""
        texto = texto.PadRight(mTamanho)
    End Sub

    Public Property Value() As String
        Get
            Return texto
        End Get
        Set(ByVal value As String)
            ' With width 5, "abcdefg" is stored as "abcde" and "ab" is stored as "ab   ".
            If (value.Length > mTamanho) Then
                texto = value.Substring(0, mTamanho)
            Else
                texto = value.PadRight(mTamanho)
            End If

        End Set
    End Property


End Class
