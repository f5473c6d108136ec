Imports CRSql80

Friend Class o77ACJEFTR3
    ''' <summary>
    ''' Integer field, so it reads 0 until Competencia is set. The string fields below start as "",
    ''' so their getters return an empty string rather than Nothing until they are assigned.
    ''' </summary>
    Private mCompetencia As Integer
    Private mNroPIS As String = ""
    Private mDataInicio As String = ""
    Private mHoraInicio As String = ""
    Private mCodHorario As String = ""
    Private mHorasDiurnas As String = ""
    Private mHorasNoturnas As String = ""
    ''' <summary>
    ''' HE1 to HE4 each get three string fields with the same pattern (the value, Perc and Modo).
    ''' Each has the same pass-through property, and nothing links the four groups or checks what
    ''' they hold.
    ''' </summary>
    Private mHE1 As String = ""
    Private mHE1Perc As String = ""
    Private mHE1Modo As String = ""
    Private mHE2 As String = ""
    Private mHE2Perc As String = ""
    Private mHE2Modo As String = ""
    Private mHE3 As String = ""
    Private mHE3Perc As String = ""
    Private mHE3Modo As String = ""
    Private mHE4 As String = ""
    Private mHE4Perc As String = ""
    Private mHE4Modo As String = ""
    ''' <summary>
    ''' Backing field for HorasFaltas. The property name differs from the field name, so search for
    ''' both when tracing uses.
    ''' </summary>
    Private mFaltas As String = ""
    ''' <summary>
    ''' Not initialised, so it holds the enum's zero value until Compensacao is set.
    ''' </summary>
    Private mCompensacao As crEnumPtoCompensacao
    Private mSaldoHoras As String = ""

    ''' <summary>
    ''' Every property in this class is a plain pass-through: the setter stores the value as given,
    ''' with no trimming, conversion or checks, and the getter returns it unchanged.
    ''' </summary>
    Public Property Competencia() As Integer
        Get
            Return (Me.mCompetencia)
        End Get
        Set(ByVal Value As Integer)
            Me.mCompetencia = Value
        End Set
    End Property

    ''' <summary>
    ''' A setter accepts Nothing, and after that the getter returns Nothing instead of the initial
    ''' empty string.
    ''' </summary>
    Public Property NroPIS() As String
        Get
            Return (Me.mNroPIS)
        End Get
        Set(ByVal Value As String)
            Me.mNroPIS = Value
        End Set
    End Property

    Public Property DataInicio() As String
        Get
            Return (Me.mDataInicio)
        End Get
        Set(ByVal Value As String)
            Me.mDataInicio = Value
        End Set
    End Property

    Public Property HoraInicio() As String
        Get
            Return (Me.mHoraInicio)
        End Get
        Set(ByVal Value As String)
            Me.mHoraInicio = Value
        End Set
    End Property

    Public Property CodHorario() As String
        Get
            Return (Me.mCodHorario)
        End Get
        Set(ByVal Value As String)
            Me.mCodHorario = Value
        End Set
    End Property

    Public Property HorasDiurnas() As String
        Get
            Return (Me.mHorasDiurnas)
        End Get
        Set(ByVal Value As String)
            Me.mHorasDiurnas = Value
        End Set
    End Property

    Public Property HorasNoturnas() As String
        Get
            Return (Me.mHorasNoturnas)
        End Get
        Set(ByVal Value As String)
            Me.mHorasNoturnas = Value
        End Set
    End Property

    Public Property HE1() As String
        Get
            Return (Me.mHE1)
        End Get
        Set(ByVal Value As String)
            Me.mHE1 = Value
        End Set
    End Property

    Public Property HE1Perc() As String
        Get
            Return (Me.mHE1Perc)
        End Get
        Set(ByVal Value As String)
            Me.mHE1Perc = Value
        End Set
    End Property

    Public Property HE1Modo() As String
        Get
            Return (Me.mHE1Modo)
        End Get
        Set(ByVal Value As String)
            Me.mHE1Modo = Value
        End Set
    End Property

    Public Property HE2() As String
        Get
            Return (Me.mHE2)
        End Get
        Set(ByVal Value As String)
            Me.mHE2 = Value
        End Set
    End Property

    Public Property HE2Perc() As String
        Get
            Return (Me.mHE2Perc)
        End Get
        Set(ByVal Value As String)
            Me.mHE2Perc = Value
        End Set
    End Property

    Public Property HE2Modo() As String
        Get
            Return (Me.mHE2Modo)
        End Get
        Set(ByVal Value As String)
            Me.mHE2Modo = Value
        End Set
    End Property

    Public Property HE3() As String
        Get
            Return (Me.mHE3)
        End Get
        Set(ByVal Value As String)
            Me.mHE3 = Value
        End Set
    End Property

    Public Property HE3Perc() As String
        Get
            Return (Me.mHE3Perc)
        End Get
        Set(ByVal Value As String)
            Me.mHE3Perc = Value
        End Set
    End Property

    Public Property HE3Modo() As String
        Get
            Return (Me.mHE3Modo)
        End Get
        Set(ByVal Value As String)
            Me.mHE3Modo = Value
        End Set
    End Property

    Public Property HE4() As String
        Get
            Return (Me.mHE4)
        End Get
        Set(ByVal Value As String)
            Me.mHE4 = Value
        End Set
    End Property

    Public Property HE4Perc() As String
        Get
            Return (Me.mHE4Perc)
        End Get
        Set(ByVal Value As String)
            Me.mHE4Perc = Value
        End Set
    End Property

    Public Property HE4Modo() As String
        Get
            Return (Me.mHE4Modo)
        End Get
        Set(ByVal Value As String)
            Me.mHE4Modo = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes mFaltas, not a field named after the property.
    ''' </summary>
    Public Property HorasFaltas() As String
        Get
            Return (Me.mFaltas)
        End Get
        Set(ByVal Value As String)
            Me.mFaltas = Value
        End Set
    End Property

    ''' <summary>
    ''' The only property that is not a String or Integer. Its value is stored and returned without
    ''' any range check.
    ''' </summary>
    Public Property Compensacao() As crEnumPtoCompensacao
        Get
            Return (Me.mCompensacao)
        End Get
        Set(ByVal Value As crEnumPtoCompensacao)
            Me.mCompensacao = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept as text like the other string fields, so any parsing or formatting is up to the caller.
    ''' </summary>
    Public Property SaldoHoras() As String
        Get
            Return (Me.mSaldoHoras)
        End Get
        Set(ByVal Value As String)
            Me.mSaldoHoras = Value
        End Set
    End Property

End Class
