''' <summary>
''' Carries the settings of one device as plain properties: a code and name, serial link values
''' (device number, port, speed), network link values (IP address, TCP port), and status, location,
''' manufacturer and allocation codes. Each property reads and writes its own private field with no
''' checks, except PortaTCP, which converts between a String and an Integer field. No method ties
''' the fields to each other, so nothing here makes the serial or network values agree with
''' TipoComunicacao or ModoComunicacao.
''' </summary>
Class o77Dispositivo
	
	Private Const ctObj As String = "o77Dispositivo"
	
	Private mCodigo As Short
	Private mDenominacao As String
	Private mTipoComunicacao As Short
	Private mModoComunicacao As Short
	Private mCatraca As Short
	Private mCOMNroDispositivo As String
	Private mCOMPorta As String
	Private mCOMVelocidade As Short
	Private mSituacao As Short
	Private mCodLocal As Short
	Private mEndIP As String
	Private mPortaTCP As Integer
	Private mCodFabricante As Short
	Private mNroFabREP As String
	Private mCodEmpLotac As String
	Private mCodLotacao As String
	
	''' <summary>
	''' Only the string fields are set, to empty strings, so their getters never return Nothing on a
	''' new object; every Short field and the TCP port stay 0.
	''' </summary>
	Public Sub New()
		
		mDenominacao = ""
		mCOMNroDispositivo = ""
		mCOMPorta = ""
		mEndIP = ""
		mNroFabREP = ""
		mCodEmpLotac = ""
		mCodLotacao = ""
		
	End Sub
	
	Public Property CodEmpLotac() As String
		Get
			CodEmpLotac = mCodEmpLotac
		End Get
		Set(ByVal Value As String)
			mCodEmpLotac = Value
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
	
	Public Property Codigo() As Short
		Get
			Codigo = mCodigo
		End Get
		Set(ByVal Value As Short)
			mCodigo = Value
		End Set
	End Property
	
	Public Property Denominacao() As String
		Get
			Denominacao = mDenominacao
		End Get
		Set(ByVal Value As String)
			mDenominacao = Value
		End Set
	End Property
	
	Public Property TipoComunicacao() As Short
		Get
			TipoComunicacao = mTipoComunicacao
		End Get
		Set(ByVal Value As Short)
			mTipoComunicacao = Value
		End Set
	End Property
	
	Public Property ModoComunicacao() As Short
		Get
			ModoComunicacao = mModoComunicacao
		End Get
		Set(ByVal Value As Short)
			mModoComunicacao = Value
		End Set
	End Property
	
	Public Property Catraca() As Short
		Get
			Catraca = mCatraca
		End Get
		Set(ByVal Value As Short)
			mCatraca = Value
		End Set
	End Property
	
	Public Property COMNroDispositivo() As String
		Get
			COMNroDispositivo = mCOMNroDispositivo
		End Get
		Set(ByVal Value As String)
			mCOMNroDispositivo = Value
		End Set
	End Property
	
	Public Property COMPorta() As String
		Get
			COMPorta = mCOMPorta
		End Get
		Set(ByVal Value As String)
			mCOMPorta = Value
		End Set
	End Property
	
	Public Property COMVelocidade() As Short
		Get
			COMVelocidade = mCOMVelocidade
		End Get
		Set(ByVal Value As Short)
			mCOMVelocidade = Value
		End Set
	End Property
	
	Public Property Situacao() As Short
		Get
			Situacao = mSituacao
		End Get
		Set(ByVal Value As Short)
			mSituacao = Value
		End Set
	End Property
	
	Public Property CodLocal() As Short
		Get
			CodLocal = mCodLocal
		End Get
		Set(ByVal Value As Short)
			mCodLocal = Value
		End Set
	End Property
	
	
	Public Property EndIP() As String
		Get
			EndIP = mEndIP
		End Get
		Set(ByVal Value As String)
			mEndIP = Value
		End Set
	End Property
	
	
	''' <summary>
	''' The port is exposed as a String but stored as an Integer. A new object therefore reads back
	''' "0", and whatever was set comes back in its CInt form, never as the original text.
	''' </summary>
	Public Property PortaTCP() As String
		Get
			PortaTCP = CStr(mPortaTCP)
		End Get
		Set(ByVal Value As String)
			' Non-numeric input, including an empty string, stores 0, so "8080" gives 8080 and
			' "abc" gives 0. CInt rounds fractions half to even ("12.5" gives 12), and a numeric
			' text outside the Integer range makes CInt throw an overflow error instead of storing
			' 0.
			If IsNumeric(Value) Then mPortaTCP = CInt(Value) Else mPortaTCP = 0
		End Set
	End Property
	
	Public Property CodFabricante() As Short
		Get
			CodFabricante = mCodFabricante
		End Get
		Set(ByVal Value As Short)
			mCodFabricante = Value
		End Set
	End Property
	
	Public Property NroFabREP() As String
		Get
			NroFabREP = mNroFabREP
		End Get
		Set(ByVal Value As String)
			mNroFabREP = Value
		End Set
	End Property
End Class
