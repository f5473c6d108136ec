''' <summary>
''' Holds one employee's data as three string properties, IFUNC, PIS and NOME, each starting empty
''' and storing whatever the caller assigns without checks or conversion.
''' </summary>
Class o77Empregado
    Private Const ctObj As String = "o77Empregado"

    Private mIFUNC As String = ""
    Private mPIS As String = ""
    Private mNOME As String = ""

    Public Property IFUNC() As String
        Get
            IFUNC = mIFUNC
        End Get
        Set(ByVal Value As String)
            mIFUNC = Value
        End Set
    End Property

    Public Property PIS() As String
        Get
            PIS = mPIS
        End Get
        Set(ByVal Value As String)
            mPIS = Value
        End Set
    End Property

    Public Property NOME() As String
        Get
            NOME = mNOME
        End Get
        Set(ByVal Value As String)
            mNOME = Value
        End Set
    End Property

End Class
