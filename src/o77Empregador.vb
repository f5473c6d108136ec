''' <summary>
''' Carries one employer record between code and the REPEMPR001 table: o77CadEmpregador fills its
''' five string properties from matching columns in Carrega and reads them back to build INSERT,
''' UPDATE and DELETE statements. Every field starts as an empty string and accepts any value
''' unchanged; IDENT is the field used to look up, update and delete the row.
''' </summary>
Class o77Empregador
    Private Const ctObj As String = "o77Empregador"

    Private mIDENT As String = ""
    Private mTIPO_ID As String = ""
    Private mCEI As String = ""
    Private mRSOCIAL As String = ""
    Private mLOCAL_SERV As String = ""

    Public Property IDENT() As String
        Get
            IDENT = mIDENT
        End Get
        Set(ByVal Value As String)
            mIDENT = Value
        End Set
    End Property

    Public Property TIPO_ID() As String
        Get
            TIPO_ID = mTIPO_ID
        End Get
        Set(ByVal Value As String)
            mTIPO_ID = Value
        End Set
    End Property

    Public Property CEI() As String
        Get
            CEI = mCEI
        End Get
        Set(ByVal Value As String)
            mCEI = Value
        End Set
    End Property

    Public Property RSOCIAL() As String
        Get
            RSOCIAL = mRSOCIAL
        End Get
        Set(ByVal Value As String)
            mRSOCIAL = Value
        End Set
    End Property

    Public Property LOCAL_SERV() As String
        Get
            LOCAL_SERV = mLOCAL_SERV
        End Get
        Set(ByVal Value As String)
            mLOCAL_SERV = Value
        End Set
    End Property

End Class
