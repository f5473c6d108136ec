''' <summary>
''' Holds the company's attendance rules as plain values. No property checks range, sign or the
''' consistency of related settings, so any such rule must be applied where the values are loaded or
''' used. The class has no access modifier, so it is Friend and visible only inside this assembly.
''' </summary>
Class o77RegParametro

  ''' <summary>
  ''' The constant holds the class name as fixed text, and as a Const it belongs to the type rather
  ''' than to any object and cannot be reassigned. Apart from it nothing in the class is Shared, so
  ''' each instance keeps its own full set of values and changing one object never affects another.
  ''' </summary>
  Const ctObj As String = "o77RegParametro"
  ''' <summary>
  ''' Every numeric setting is a Short that starts at 0, so a new instance has all of them at 0
  ''' until they are loaded. Assigning a wider number outside -32768 to 32767 raises an overflow
  ''' error during the conversion.
  ''' </summary>
  Dim mAtrasoMaximo As Short
  ''' <summary>
  ''' Like the other counts, the badge digit count takes any Short, so a negative or zero count is
  ''' stored as readily as a positive one, and 0 stays in place until a value is loaded.
  ''' </summary>
  Dim mCrachaNumDigitos As Short
  ''' <summary>
  ''' This and the other Usa, Gera, Depende and Permite settings are numbers rather than Boolean, so
  ''' values other than 0 and 1 are kept exactly as assigned. Any meaning given to 2 or -1 comes
  ''' from the code that reads them.
  ''' </summary>
  Dim mCrachaUsaDV As Short
  Dim mDiaFechamPonto As Short
  Dim mRubricaContFaltas As Short
  Dim mGeraPerdaDSR As Short
  Dim mFormasPerdaDSR As Short
  Dim mCompensaIntervalo As Short
  Dim mIntervaloEntreMarcas As Short
  ''' <summary>
  ''' These three fields and their properties have accented letters in their names, and callers must
  ''' spell them exactly, accents included.
  ''' </summary>
  Dim mSaídaAntecipadaMáxima As Short
  Dim mEntradaAntecipadaMáxima As Short
  Dim mSaídaPostergadaMáxima As Short
  ''' <summary>
  ''' Text settings start as an empty string, so an unloaded one reads as "" rather than Nothing.
  ''' </summary>
  Dim mDiretorioAtualizacao As String = ""
  ''' <summary>
  ''' TempoAtualizacao is a Short like the other numeric settings, so 32767 is the largest value it
  ''' can hold, whatever unit the callers give it.
  ''' </summary>
  Dim mTempoAtualizacao As Short
  Dim mUsaServidorAtualizacao As Short
  Dim mUsaIdentFolgaEferiado As Short
  Dim mUsaIdentIntervaloNusu As Short
  Dim mESCALAHorasNormalExtra As Short
  Dim mUsaContadorDiasDSRFolga As Short
  Dim mPrazoEdMarcacoes As Short
  Dim mTipoAbragOcor As Short
  Dim mDescontaInterv As Short
  Dim mHorasMinDesc As Short
  Dim mHorasAdescontar As Short
  Dim mUsaRateio As Short
  Dim mPrazoEdMarcacoesFim As Short
  Dim mUsaIdentIntervaloNusuFlex As Short
  Dim mUsaIdentIntervaloExtrapolado As Short

  Dim mGrupodeRubricasEspelhoPto As Short
  ''' <summary>
  ''' Owner and DiretorioConex are free text. Nothing trims, checks or joins them, so leading spaces
  ''' or a trailing separator are returned exactly as they were stored.
  ''' </summary>
  Dim mOwner As String = ""
  Dim mDiretorioConex As String = ""
  ''' <summary>
  ''' These are reached through HoraNotInicio and HoraNotFim, whose names differ from these fields.
  ''' Nothing here requires the start to come before the end.
  ''' </summary>
  Dim mHorNotInicio As Short
  Dim mHorNotFim As Short
  Dim mUsaHorNotExtendida As Short

  ''' <summary>
  ''' The bank-hour values come in negative and positive pairs for saldo, atual and pago, plus
  ''' BcoHorasFolha. Each is set separately, so changing one side never updates its pair.
  ''' </summary>
  Dim mBcoHorasFolha As String = ""
  Dim mBcoHorasSaldoNeg As String = ""
  Dim mBcoHorasSaldoPos As String = ""
  Dim mBcoHorasAtualNeg As String = ""
  Dim mBcoHorasAtualPos As String = ""
  Dim mExcluiOcor34 As Short
  Dim mUsaToleranciaFlexivel As Short
  Dim mToleranciaFlexAtraso As Short
  Dim mToleranciaFlexExtra As Short
  Dim mBcoHorasPagoNeg As String = ""
  Dim mBcoHorasPagoPos As String = ""
  Dim mUsaToleranciaDiaria As Short
  Dim mToleranciaDiaria As Short
  Dim mJustificativaPadrao As Short
  Dim mUsaToleranciaDiariaTotal As Short
  Dim mDependeAprovacaoPWEB As Short
  Dim mDependeAprovacaoPortal As Short
  ''' <summary>
  ''' The compensation hours use the same negative and positive pairing. They are kept apart from
  ''' the BcoHoras values, with no link between the two sets.
  ''' </summary>
  Dim mHorasCompSaldoNeg As String = ""
  Dim mHorasCompSaldoPos As String = ""
  Dim mHorasCompAtualNeg As String = ""
  Dim mHorasCompAtualPos As String = ""
  Dim mHorasCompPagoNeg As String = ""
  Dim mHorasCompPagoPos As String = ""
  Dim mGeraInterjornada As Short
  ''' <summary>
  ''' Exposed as IntervaloNotFixo, a different name from this field.
  ''' </summary>
  Dim mIntervaloNoturnoFixo As Short
  Dim mJustificativaAutomatica As Short
  Dim mToleranciaMudaFlexFixo As Short
  Dim mTipoInterPreAssinalado As Short
  Dim mSeparaIntervaloNusu As Short
  Dim mUsaLimiteCHDiaria As Short
  Dim mHorasLimiteCHDiaria As Short
  Dim mFaltasDetalhadasMov As Short
  Dim mGeraAdicNotEstFlex As Short
  Dim mGrupoRubricaBH As Short
  Dim mUsaQuadroBHComp As Short
  Dim mUsaGpsPWEB As Short
  Dim mUsaRestricaoLocalPWEB As Short
  Dim mPermiteProcFuturo As Short
  Dim mGeraInterjornadaEscala As Short
 
  ''' <summary>
  ''' A property declared without an access modifier, like this one, is Public by default, so these
  ''' behave like the ones marked Public.
  ''' </summary>
  Property TipoAbragOcor() As Short
    Get
      ' Assigning to the property's own name inside Get sets the value the getter returns, as a
      ' Return statement would. It does not call the getter again, so it does not recurse. Every
      ' getter in the class uses this form.
      TipoAbragOcor = mTipoAbragOcor
    End Get
    Set(ByVal Value As Short)
      ' Every setter in the class writes straight to its field, with no check, event or other side
      ' effect. Reading a property back therefore gives the last value set, or its starting value
      ' if none was set.
      mTipoAbragOcor = Value
    End Set
  End Property


  Property UsaRateio() As Short
    Get
      UsaRateio = mUsaRateio
    End Get
    Set(ByVal Value As Short)
      mUsaRateio = Value
    End Set
  End Property
  ''' <summary>
  ''' HorasAdescontar, HorasMinDesc and DescontaInterv are stored independently, and setting the
  ''' hours does not depend on DescontaInterv being on.
  ''' </summary>
  Public Property HorasAdescontar() As Short
    Get
      HorasAdescontar = mHorasAdescontar
    End Get
    Set(ByVal Value As Short)
      ' If a caller passes a wider number and Option Strict is Off, the number is narrowed to
      ' Short before the setter runs. Halves round to the even neighbour, so 90.5 becomes 90 and
      ' 91.5 becomes 92. A value of 40000 raises an overflow error before the assignment, so the
      ' field keeps its old value.
      mHorasAdescontar = Value
    End Set
  End Property
  Public Property HorasMinDesc() As Short
    Get
      HorasMinDesc = mHorasMinDesc
    End Get
    Set(ByVal Value As Short)
      mHorasMinDesc = Value
    End Set
  End Property
  Public Property DescontaInterv() As Short
    Get
      DescontaInterv = mDescontaInterv
    End Get
    Set(ByVal Value As Short)
      mDescontaInterv = Value
    End Set
  End Property

  ''' <summary>
  ''' Visual Basic names are case-insensitive, so a caller writing EscalaHorasNormalExtra reaches
  ''' this same property despite the capitalised prefix.
  ''' </summary>
  Property ESCALAHorasNormalExtra() As Short
    Get
      ESCALAHorasNormalExtra = mESCALAHorasNormalExtra
    End Get
    Set(ByVal Value As Short)
      mESCALAHorasNormalExtra = Value
    End Set
  End Property


  Property UsaContadorDiasDSRFolga() As Short
    Get
      UsaContadorDiasDSRFolga = mUsaContadorDiasDSRFolga
    End Get
    Set(ByVal Value As Short)
      mUsaContadorDiasDSRFolga = Value
    End Set
  End Property


  ''' <summary>
  ''' PrazoEdMarcacoes and PrazoEdMarcacoesFim are separate values, with no check that one is not
  ''' after the other.
  ''' </summary>
  Public Property PrazoEdMarcacoes() As Short
    Get
      PrazoEdMarcacoes = mPrazoEdMarcacoes
    End Get
    Set(ByVal Value As Short)
      mPrazoEdMarcacoes = Value
    End Set
  End Property


  Public Property PrazoEdMarcacoesFim() As Short
    Get
      PrazoEdMarcacoesFim = mPrazoEdMarcacoesFim
    End Get
    Set(ByVal Value As Short)
      mPrazoEdMarcacoesFim = Value
    End Set
  End Property

  Public Property UsaIdentIntervaloNusu() As Short
    Get
      ' The UsaIdentIntervalo settings and SeparaIntervaloNusu are stored separately. Setting one
      ' leaves the others exactly as they were, so any combination of them can be held at once.
      UsaIdentIntervaloNusu = mUsaIdentIntervaloNusu
    End Get
    Set(ByVal Value As Short)
      mUsaIdentIntervaloNusu = Value
    End Set
  End Property
  Public Property UsaIdentIntervaloNusuFlex() As Short
    Get
      UsaIdentIntervaloNusuFlex = mUsaIdentIntervaloNusuFlex
    End Get
    Set(ByVal Value As Short)
      mUsaIdentIntervaloNusuFlex = Value
    End Set
  End Property
  Public Property UsaIdentIntervaloExtrapolado() As Short
    Get
      UsaIdentIntervaloExtrapolado = mUsaIdentIntervaloExtrapolado
    End Get
    Set(ByVal Value As Short)
      mUsaIdentIntervaloExtrapolado = Value
    End Set
  End Property

  ''' <summary>
  ''' UsaServidorAtualizacao, DiretorioAtualizacao and TempoAtualizacao are independent values. A
  ''' directory can be stored while this flag is 0, and its getter still returns that directory.
  ''' </summary>
  Public Property UsaServidorAtualizacao() As Short
    Get
      UsaServidorAtualizacao = mUsaServidorAtualizacao
    End Get
    Set(ByVal Value As Short)
      mUsaServidorAtualizacao = Value
    End Set
  End Property

  Property UsaIdentFolgaEferiado() As Short
    Get
      UsaIdentFolgaEferiado = mUsaIdentFolgaEferiado
    End Get
    Set(ByVal Value As Short)
      mUsaIdentFolgaEferiado = Value
    End Set
  End Property


  Public Property DiretorioAtualizacao() As String
    Get
      DiretorioAtualizacao = mDiretorioAtualizacao
    End Get
    Set(ByVal Value As String)
      ' A String setter accepts Nothing and stores it, replacing the "" start value, so the getter
      ' can then return Nothing. A comparison with "" using = still matches, because Visual Basic
      ' string comparison treats Nothing as empty. Calling an instance method such as Trim on the
      ' result raises a null reference error.
      mDiretorioAtualizacao = Value
    End Set
  End Property

  Public Property TempoAtualizacao() As Short
    Get
      TempoAtualizacao = mTempoAtualizacao
    End Get
    Set(ByVal Value As Short)
      mTempoAtualizacao = Value
    End Set
  End Property


  Public Property SaídaAntecipadaMáxima() As Short
    Get
      SaídaAntecipadaMáxima = mSaídaAntecipadaMáxima
    End Get
    Set(ByVal Value As Short)
      mSaídaAntecipadaMáxima = Value
    End Set
  End Property


  ''' <summary>
  ''' The early-entry limit is not compared with the early-exit or late-exit limits, so each of the
  ''' three keeps whatever number it was given, including negatives.
  ''' </summary>
  Public Property EntradaAntecipadaMáxima() As Short
    Get
      EntradaAntecipadaMáxima = mEntradaAntecipadaMáxima
    End Get
    Set(ByVal Value As Short)
      mEntradaAntecipadaMáxima = Value
    End Set
  End Property


  Public Property SaídaPostergadaMáxima() As Short
    Get
      SaídaPostergadaMáxima = mSaídaPostergadaMáxima
    End Get
    Set(ByVal Value As Short)
      mSaídaPostergadaMáxima = Value
    End Set
  End Property

  Public Property AtrasoMaximo() As Short
    Get
      AtrasoMaximo = mAtrasoMaximo
    End Get
    Set(ByVal Value As Short)
      ' The number is stored with no unit attached. Nothing here converts between minutes and
      ' hours, so the same value means whatever the loading and reading code agree on.
      mAtrasoMaximo = Value
    End Set
  End Property


  Public Property CrachaNumDigitos() As Short
    Get
      CrachaNumDigitos = mCrachaNumDigitos
    End Get
    Set(ByVal Value As Short)
      mCrachaNumDigitos = Value
    End Set
  End Property

  Public Property CrachaUsaDV() As Short
    Get
      CrachaUsaDV = mCrachaUsaDV
    End Get
    Set(ByVal Value As Short)
      mCrachaUsaDV = Value
    End Set
  End Property

  ''' <summary>
  ''' Stored as given, and nothing here limits it to a valid day of the month.
  ''' </summary>
  Public Property DiaFechamPonto() As Short
    Get
      DiaFechamPonto = mDiaFechamPonto
    End Get
    Set(ByVal Value As Short)
      ' A value of 0, the start value, is returned until the setting is loaded. Nothing here maps
      ' 0 to a day of its own.
      mDiaFechamPonto = Value
    End Set
  End Property

  Public Property RubricaContFaltas() As Short
    Get
      RubricaContFaltas = mRubricaContFaltas
    End Get
    Set(ByVal Value As Short)
      mRubricaContFaltas = Value
    End Set
  End Property

  Public Property GeraPerdaDSR() As Short
    Get
      GeraPerdaDSR = mGeraPerdaDSR
    End Get
    Set(ByVal Value As Short)
      ' GeraPerdaDSR and FormasPerdaDSR are set apart, so FormasPerdaDSR keeps its value while
      ' GeraPerdaDSR is 0 and is returned unchanged.
      mGeraPerdaDSR = Value
    End Set
  End Property

  Public Property FormasPerdaDSR() As Short
    Get
      FormasPerdaDSR = mFormasPerdaDSR
    End Get
    Set(ByVal Value As Short)
      mFormasPerdaDSR = Value
    End Set
  End Property

  Public Property CompensaIntervalo() As Short
    Get
      CompensaIntervalo = mCompensaIntervalo
    End Get
    Set(ByVal Value As Short)
      ' CompensaIntervalo and IntervaloEntreMarcas are separate Shorts. Setting the flag does not
      ' alter the interval number, and the interval is stored even when the flag is 0.
      mCompensaIntervalo = Value
    End Set
  End Property

  Public Property IntervaloEntreMarcas() As Short
    Get
      IntervaloEntreMarcas = mIntervaloEntreMarcas
    End Get
    Set(ByVal Value As Short)
      mIntervaloEntreMarcas = Value
    End Set
  End Property
  Public Property GrupodeRubricasEspelhoPto() As Short
    Get
      GrupodeRubricasEspelhoPto = mGrupodeRubricasEspelhoPto
    End Get
    Set(ByVal Value As Short)
      mGrupodeRubricasEspelhoPto = Value
    End Set
  End Property
  Public Property Owner() As String
    Get
      Owner = mOwner
    End Get
    Set(ByVal Value As String)
      mOwner = Value
    End Set
  End Property

  Public Property DiretorioConex() As String
    Get
      DiretorioConex = mDiretorioConex
    End Get
    Set(ByVal Value As String)
      mDiretorioConex = Value
    End Set
  End Property

  Public Property HoraNotInicio() As Short
    Get
      HoraNotInicio = mHorNotInicio
    End Get
    Set(ByVal Value As Short)
      mHorNotInicio = Value
    End Set
  End Property

  Public Property HoraNotFim() As Short
    Get
      HoraNotFim = mHorNotFim
    End Get
    Set(ByVal Value As Short)
      mHorNotFim = Value
    End Set
  End Property

  Public Property UsaHorNotExtendida() As Short
    Get
      UsaHorNotExtendida = mUsaHorNotExtendida
    End Get
    Set(ByVal Value As Short)
      ' UsaHorNotExtendida is kept apart from HoraNotInicio and HoraNotFim, so setting it moves
      ' neither value.
      mUsaHorNotExtendida = Value
    End Set
  End Property

  Public Property ExcluiOcor34() As Short
    Get
      ExcluiOcor34 = mExcluiOcor34
    End Get
    Set(ByVal Value As Short)
      mExcluiOcor34 = Value
    End Set
  End Property

  Public Property BcoHorasFolha() As String
    Get
      BcoHorasFolha = mBcoHorasFolha
    End Get
    Set(ByVal Value As String)
      ' The bank-hour values are strings, so nothing here parses or compares them. "10" and "010"
      ' are kept as written, and text that is not a number is accepted without error.
      mBcoHorasFolha = Value
    End Set
  End Property

  Public Property BcoHorasAtualPos() As String
    Get
      BcoHorasAtualPos = mBcoHorasAtualPos
    End Get
    Set(ByVal Value As String)
      mBcoHorasAtualPos = Value
    End Set
  End Property

  Public Property BcoHorasAtualNeg() As String
    Get
      BcoHorasAtualNeg = mBcoHorasAtualNeg
    End Get
    Set(ByVal Value As String)
      mBcoHorasAtualNeg = Value
    End Set
  End Property

  Public Property BcoHorasSaldoPos() As String
    Get
      BcoHorasSaldoPos = mBcoHorasSaldoPos
    End Get
    Set(ByVal Value As String)
      mBcoHorasSaldoPos = Value
    End Set
  End Property

  Public Property BcoHorasSaldoNeg() As String
    Get
      BcoHorasSaldoNeg = mBcoHorasSaldoNeg
    End Get
    Set(ByVal Value As String)
      mBcoHorasSaldoNeg = Value
    End Set
  End Property

  Public Property BcoHorasPagoNeg() As String
    Get
      BcoHorasPagoNeg = mBcoHorasPagoNeg
    End Get
    Set(ByVal Value As String)
      mBcoHorasPagoNeg = Value
    End Set
  End Property

  Public Property BcoHorasPagoPos() As String
    Get
      BcoHorasPagoPos = mBcoHorasPagoPos
    End Get
    Set(ByVal Value As String)
      mBcoHorasPagoPos = Value
    End Set
  End Property
  ''' <summary>
  ''' The flexible tolerance values keep whatever was assigned, regardless of UsaToleranciaFlexivel.
  ''' No property here clears a value when its flag changes.
  ''' </summary>
  Public Property UsaToleranciaFlexivel() As Short
    Get
      UsaToleranciaFlexivel = mUsaToleranciaFlexivel
    End Get
    Set(ByVal Value As Short)
      mUsaToleranciaFlexivel = Value
    End Set
  End Property

  Public Property ToleranciaFlexAtraso() As Short
    Get
      ToleranciaFlexAtraso = mToleranciaFlexAtraso
    End Get
    Set(ByVal Value As Short)
      ' ToleranciaFlexAtraso and ToleranciaFlexExtra are separate limits. Either may be larger,
      ' and ToleranciaMudaFlexFixo changes neither of them.
      mToleranciaFlexAtraso = Value
    End Set
  End Property

  Public Property ToleranciaFlexExtra() As Short
    Get
      ToleranciaFlexExtra = mToleranciaFlexExtra
    End Get
    Set(ByVal Value As Short)
      mToleranciaFlexExtra = Value
    End Set
  End Property
  ''' <summary>
  ''' ToleranciaDiaria is kept separately from UsaToleranciaDiaria and UsaToleranciaDiariaTotal, and
  ''' the three are not tied together.
  ''' </summary>
  Public Property UsaToleranciaDiaria() As Short
    Get
      UsaToleranciaDiaria = mUsaToleranciaDiaria
    End Get
    Set(ByVal Value As Short)
      mUsaToleranciaDiaria = Value
    End Set
  End Property
  Public Property ToleranciaDiaria() As Short
    Get
      ToleranciaDiaria = mToleranciaDiaria
    End Get
    Set(ByVal Value As Short)
      mToleranciaDiaria = Value
    End Set
  End Property
  Property JustificativaPadrao() As Short
    Get
      JustificativaPadrao = mJustificativaPadrao
    End Get
    Set(ByVal Value As Short)
      ' JustificativaPadrao and JustificativaAutomatica are independent numbers. Setting one does
      ' not fill in or clear the other.
      mJustificativaPadrao = Value
    End Set
  End Property


  Public Property UsaToleranciaDiariaTotal() As Short
    Get
      UsaToleranciaDiariaTotal = mUsaToleranciaDiariaTotal
    End Get
    Set(ByVal Value As Short)
      mUsaToleranciaDiariaTotal = Value
    End Set
  End Property
  Public Property DependeAprovacaoPWEB() As Short
    Get
      DependeAprovacaoPWEB = mDependeAprovacaoPWEB
    End Get
    Set(ByVal Value As Short)
      ' DependeAprovacaoPWEB and DependeAprovacaoPortal are two separate settings. Both can be
      ' nonzero at once, and setting one leaves the other as it was.
      mDependeAprovacaoPWEB = Value
    End Set
  End Property

  Public Property GeraInterjornada() As Short
    Get
      GeraInterjornada = mGeraInterjornada
    End Get
    Set(ByVal Value As Short)
      ' GeraInterjornada and GeraInterjornadaEscala are stored apart, so either can be on while
      ' the other is 0.
      mGeraInterjornada = Value
    End Set
  End Property

  Public Property DependeAprovacaoPortal() As Short
    Get
      DependeAprovacaoPortal = mDependeAprovacaoPortal
    End Get
    Set(ByVal Value As Short)
      mDependeAprovacaoPortal = Value
    End Set
  End Property

  Public Property HorasCompAtualPos() As String
    Get
      HorasCompAtualPos = mHorasCompAtualPos
    End Get
    Set(ByVal Value As String)
      ' Like the bank-hour strings, each HorasComp value accepts any text or Nothing. A value set
      ' on one side of a pair is never mirrored to the other side.
      mHorasCompAtualPos = Value
    End Set
  End Property

  Public Property HorasCompAtualNeg() As String
    Get
      HorasCompAtualNeg = mHorasCompAtualNeg
    End Get
    Set(ByVal Value As String)
      mHorasCompAtualNeg = Value
    End Set
  End Property

  Public Property HorasCompSaldoPos() As String
    Get
      HorasCompSaldoPos = mHorasCompSaldoPos
    End Get
    Set(ByVal Value As String)
      mHorasCompSaldoPos = Value
    End Set
  End Property

  Public Property HorasCompSaldoNeg() As String
    Get
      HorasCompSaldoNeg = mHorasCompSaldoNeg
    End Get
    Set(ByVal Value As String)
      mHorasCompSaldoNeg = Value
    End Set
  End Property

  Public Property HorasCompPagoNeg() As String
    Get
      HorasCompPagoNeg = mHorasCompPagoNeg
    End Get
    Set(ByVal Value As String)
      mHorasCompPagoNeg = Value
    End Set
  End Property

  Public Property HorasCompPagoPos() As String
    Get
      HorasCompPagoPos = mHorasCompPagoPos
    End Get
    Set(ByVal Value As String)
      mHorasCompPagoPos = Value
    End Set
  End Property
  Public Property IntervaloNotFixo() As Short
    Get
      IntervaloNotFixo = mIntervaloNoturnoFixo
    End Get
    Set(ByVal value As Short)
      ' This setter names its parameter value in lower case. Visual Basic is case-insensitive, so
      ' it behaves exactly like the Value parameter of the other setters.
      mIntervaloNoturnoFixo = value
    End Set
  End Property

  Public Property JustificativaAutomatica() As Short
    Get
      JustificativaAutomatica = mJustificativaAutomatica
    End Get
    Set(ByVal Value As Short)
      mJustificativaAutomatica = Value
    End Set
  End Property

  Public Property ToleranciaMudaFlexFixo() As Short
    Get
      ToleranciaMudaFlexFixo = mToleranciaMudaFlexFixo
    End Get
    Set(ByVal Value As Short)
      mToleranciaMudaFlexFixo = Value
    End Set
  End Property

  Public Property TipoInterPreAssinalado() As Short
    Get
      TipoInterPreAssinalado = mTipoInterPreAssinalado
    End Get
    Set(ByVal Value As Short)
      ' The type is a Short rather than an enumeration, so any number in the Short range is
      ' accepted and later returned unchanged.
      mTipoInterPreAssinalado = Value
    End Set
  End Property
  Public Property SeparaIntervaloNusu() As Short
    Get
      SeparaIntervaloNusu = mSeparaIntervaloNusu
    End Get
    Set(ByVal Value As Short)
      mSeparaIntervaloNusu = Value
    End Set
  End Property

  ''' <summary>
  ''' HorasLimiteCHDiaria keeps its value whether or not UsaLimiteCHDiaria is set.
  ''' </summary>
  Public Property UsaLimiteCHDiaria() As Short
    Get
      UsaLimiteCHDiaria = mUsaLimiteCHDiaria
    End Get
    Set(ByVal Value As Short)
      mUsaLimiteCHDiaria = Value
    End Set
  End Property
  Public Property HorasLimiteCHDiaria() As Short
    Get
      HorasLimiteCHDiaria = mHorasLimiteCHDiaria
    End Get
    Set(ByVal Value As Short)
      mHorasLimiteCHDiaria = Value
    End Set
  End Property
  Public Property FaltasDetalhadasMov() As Short
    Get
      FaltasDetalhadasMov = mFaltasDetalhadasMov
    End Get
    Set(ByVal Value As Short)
      ' Like the other flags, FaltasDetalhadasMov is a plain number. It has no effect inside this
      ' class beyond being stored and returned.
      mFaltasDetalhadasMov = Value
    End Set
  End Property
  Public Property GeraAdicNotEstFlex() As Short
    Get
      GeraAdicNotEstFlex = mGeraAdicNotEstFlex
    End Get
    Set(ByVal Value As Short)
      mGeraAdicNotEstFlex = Value
    End Set
  End Property

  Public Property GrupoRubricaBH() As Short
    Get
      GrupoRubricaBH = mGrupoRubricaBH
    End Get
    Set(ByVal Value As Short)
      ' GrupoRubricaBH and GrupodeRubricasEspelhoPto are separate numbers. UsaQuadroBHComp does
      ' not change either of them.
      mGrupoRubricaBH = Value
    End Set
  End Property
  Public Property UsaQuadroBHComp() As Short
    Get
      UsaQuadroBHComp = mUsaQuadroBHComp
    End Get
    Set(ByVal Value As Short)
      mUsaQuadroBHComp = Value
    End Set
  End Property
  Public Property UsaGpsPWEB() As Short
    Get
      UsaGpsPWEB = mUsaGpsPWEB
    End Get
    Set(ByVal Value As Short)
      ' UsaGpsPWEB and UsaRestricaoLocalPWEB are independent, so the restriction flag can be set
      ' while the GPS flag is 0.
      mUsaGpsPWEB = Value
    End Set
  End Property
  Public Property UsaRestricaoLocalPWEB() As Short
    Get
      UsaRestricaoLocalPWEB = mUsaRestricaoLocalPWEB
    End Get
    Set(ByVal Value As Short)
      mUsaRestricaoLocalPWEB = Value
    End Set
  End Property
  Public Property PermiteProcFuturo() As Short
    Get
      PermiteProcFuturo = mPermiteProcFuturo
    End Get
    Set(ByVal Value As Short)
      mPermiteProcFuturo = Value
    End Set
  End Property
  ''' <summary>
  ''' Every property has both Get and Set, and none reads another property or field. The object can
  ''' therefore be filled from a stored source in any order and read back in any order, with no call
  ''' required to come first.
  ''' </summary>
  Public Property GeraInterjornadaEscala() As Short
    Get
      GeraInterjornadaEscala = mGeraInterjornadaEscala
    End Get
    Set(ByVal Value As Short)
      mGeraInterjornadaEscala = Value
    End Set
  End Property

End Class
