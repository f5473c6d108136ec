''' <summary>
''' One imported time-clock record; every field is held as a string, numbers included, and each
''' setter stores whatever it is given without checks.
''' </summary>
Friend Class o77AFD003
    '-------------------------------------------------------------------------------
    Private Const ctObj As String = "o77AFD003"
    '-------------------------------------------------------------------------------
    ' Propriedades do Objeto
    '-------------------------------------------------------------------------------
    Private mEND_IP As String
    Private mREP As String
    Private mNSR As String
    Private mTIPO_REG As String
    Private mSTATUS As String
    Private mINFORM As String
    '-------------------------------------------------------------------------------
    Public Sub New()
        MyBase.New()
        '
        mEND_IP = "" ' Valor Inicial de uma Propriedade
        mREP = "" ' Valor Inicial de uma Propriedade
        mNSR = "" ' Valor Inicial de uma Propriedade
        mTIPO_REG = "" ' Valor Inicial de uma Propriedade
        mSTATUS = "" ' Valor Inicial de uma Propriedade
        mINFORM = "" ' Valor Inicial de uma Propriedade
    End Sub
    '
    Public Property END_IP() As String
        Get
            END_IP = mEND_IP
        End Get
        Set(ByVal vData As String)
            mEND_IP = vData
        End Set
    End Property
    '
    Public Property REP() As String
        Get
            REP = mREP
        End Get
        Set(ByVal vData As String)
            mREP = vData
        End Set
    End Property
    '
    Public Property NSR() As String
        Get
            NSR = mNSR
        End Get
        Set(ByVal vData As String)
            mNSR = vData
        End Set
    End Property
    '
    Public Property TIPO_REG() As String
        Get
            TIPO_REG = mTIPO_REG
        End Get
        Set(ByVal vData As String)
            mTIPO_REG = vData
        End Set
    End Property
    '
    Public Property STATUS() As String
        Get
            STATUS = mSTATUS
        End Get
        Set(ByVal vData As String)
            mSTATUS = vData
        End Set
    End Property
    '
    Public Property INFORM() As String
        Get
            INFORM = mINFORM
        End Get
        Set(ByVal vData As String)
            mINFORM = vData
        End Set
    End Property
    '
End Class
