''' <summary>
''' Holds one person's attributes as plain get/set properties, with no validation or derived values.
''' Strings start empty and numbers start at zero. The schedule object is created with each
''' instance, while the Locais collection stays Nothing until a caller assigns one. The constructor
''' runs Class_Initialize_VB6 after the field initializers.
''' </summary>
Class o77Pessoa

  Const ctObj As String = "o77CadPessoa"
  Dim mCodPessoa As Integer
  Dim mNomePessoa As String = ""
  Dim mCracha As String = ""
  Dim mMatricula As Integer
  Dim mVIP As Short
  Dim mTipoMarcacao As Short
  Dim mMarcaIntervalo As Short
  Dim mTipoHorario As Short
  Dim mNroPIS As String = ""
  Dim mCodLotacao As String = ""
  Dim mNroFilial As Short
  Dim mCodAgrupMatr As String = ""
  ''' <summary>
  ''' Created with New in the declaration, so Horario returns an instance on a freshly built person
  ''' without any setup call.
  ''' </summary>
  Dim mHorario As New o77HorarioPessoa
  Dim mCodSindicato As String = ""
  ''' <summary>
  ''' Not instantiated here, so Locais returns Nothing until a collection is assigned; callers must
  ''' assign one before adding items.
  ''' </summary>
  Dim mLocais As Collection
  Dim mCodEscala As String = ""
  ''' <summary>
  ''' Declared as Double, unlike the other numeric fields, so fractional values are kept as given.
  ''' </summary>
  Dim mCargaHorDSR As Double
  Dim mCodLotDP As String = ""
  Dim mTpPes As String = ""
  Dim mGeolocalizacao As Short

  Property CodPessoa() As Integer
    Get
      CodPessoa = mCodPessoa
    End Get
    Set(ByVal Value As Integer)
      mCodPessoa = Value
    End Set
  End Property

  Property Nome() As String
    Get
      Nome = mNomePessoa
    End Get
    Set(ByVal Value As String)
      mNomePessoa = Value
    End Set
  End Property

  Property CodSindicato() As String
    Get
      CodSindicato = mCodSindicato
    End Get
    Set(ByVal Value As String)
      mCodSindicato = Value
    End Set
  End Property

  Property Cracha() As String
    Get
      Cracha = mCracha
    End Get
    Set(ByVal Value As String)
      mCracha = Value
    End Set
  End Property

  Public Property Matricula() As Integer
    Get
      Matricula = mMatricula
    End Get
    Set(ByVal Value As Integer)
      mMatricula = Value
    End Set
  End Property

  Property VIP() As Short
    Get
      VIP = mVIP
    End Get
    Set(ByVal Value As Short)
      mVIP = Value
    End Set
  End Property

  Property TipoMarcacao() As Short
    Get
      TipoMarcacao = mTipoMarcacao
    End Get
    Set(ByVal Value As Short)
      mTipoMarcacao = Value
    End Set
  End Property

  Property MarcaIntervalo() As Short
    Get
      MarcaIntervalo = mMarcaIntervalo
    End Get
    Set(ByVal Value As Short)
      mMarcaIntervalo = Value
    End Set
  End Property

  Property TipoHorario() As Short
    Get
      TipoHorario = mTipoHorario
    End Get
    Set(ByVal Value As Short)
      mTipoHorario = Value
    End Set
  End Property

  Public Property NroPIS() As String
    Get
      NroPIS = mNroPIS
    End Get
    Set(ByVal Value As String)
      mNroPIS = Value
    End Set
  End Property

  Public Property CodLotacao() As String
    Get
      CodLotacao = mCodLotacao
    End Get
    Set(ByVal Value As String)
      mCodLotacao = Value
    End Set
  End Property

  Public Property CodAgrupMatriculas() As String
    Get
      CodAgrupMatriculas = mCodAgrupMatr
    End Get
    Set(ByVal Value As String)
      mCodAgrupMatr = Value
    End Set
  End Property

  Public Property NroFilial() As Short
    Get
      NroFilial = mNroFilial
    End Get
    Set(ByVal Value As Short)
      mNroFilial = Value
    End Set
  End Property

  Property Horario() As o77HorarioPessoa
    Get
      Horario = mHorario
    End Get
    Set(ByVal Value As o77HorarioPessoa)
      ' Replaces the instance created with the field; assigning Nothing leaves Horario returning
      ' Nothing from then on.
      mHorario = Value
    End Set
  End Property

  Public Property Locais() As Collection
    Get
      ' Returns the stored Collection object itself, so items the caller adds or removes change
      ' this person's list.
      Locais = mLocais
    End Get
    Set(ByVal Value As Collection)
      ' Keeps a reference to the caller's Collection rather than a copy; later edits made through
      ' either reference show up in both.
      mLocais = Value
    End Set
  End Property

  ''' <summary>
  ''' Empty routine, so construction currently does nothing beyond the field initializers;
  ''' per-instance setup added here runs after those defaults are in place.
  ''' </summary>
  Private Sub Class_Initialize_VB6()


  End Sub

  Public Property CodEscala As String
    Get
      CodEscala = mCodEscala
    End Get

    Set(ByVal Value As String)
      mCodEscala = Value
    End Set
  End Property

  Public Property CodLotDP As String
    Get
      CodLotDP = mCodLotDP
    End Get
    Set(ByVal Value As String)
      mCodLotDP = Value
    End Set
  End Property

  Public Property CargaHorDSR As Double
    Get
      CargaHorDSR = mCargaHorDSR
    End Get
    Set(ByVal Value As Double)
      mCargaHorDSR = Value
    End Set
  End Property

  Public Property TpPes As String
    Get
      TpPes = mTpPes
    End Get
    Set(ByVal Value As String)
      mTpPes = Value
    End Set
  End Property

  Public Property Geolocalizacao As Short
    Get
      Geolocalizacao = mGeolocalizacao
    End Get
    Set(ByVal Value As Short)
      mGeolocalizacao = Value
    End Set
  End Property

  ''' <summary>
  ''' Field initializers, including the New o77HorarioPessoa, run after MyBase.New and before
  ''' Class_Initialize_VB6, so that routine already sees the default values.
  ''' </summary>
  Public Sub New()

    MyBase.New()
    Class_Initialize_VB6()
  End Sub
End Class
