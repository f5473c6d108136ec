''' <summary>
''' Holds the bounds of one schedule as Short values, keyed by a schedule code: an entry window, an
''' interval window with minimum and maximum lengths, and an exit window. Properties store and
''' return values unchanged, so no ordering such as start before end is enforced. Every time starts
''' at 0 and the code starts empty.
''' </summary>
Class o77HorarioNucleo
	
	Private Const ctObj As String = "o77HorarioNucleo"
	
	Private mCodHorario As String
	Private mEntInicio As Short
	Private mEntFim As Short
	Private mIntInicio As Short
	Private mIntFim As Short
	''' <summary>
	''' IntMin and IntMax are separate from the IntInicio and IntFim window, and nothing here checks
	''' that IntMin is no greater than IntMax or that either fits inside the window.
	''' </summary>
	Private mIntMin As Short
	Private mIntMax As Short
	Private mSaidaInicio As Short
	Private mSaidaFim As Short
	
	Public Sub New()
		
		mCodHorario = ""
		
	End Sub
	
	Public Property CodHorario() As String
		Get
			CodHorario = mCodHorario
		End Get
		Set(ByVal Value As String)
			mCodHorario = Value
		End Set
	End Property
	
	Public Property EntInicio() As Short
		Get
			EntInicio = mEntInicio
		End Get
		Set(ByVal Value As Short)
			mEntInicio = Value
		End Set
	End Property
	
	Public Property EntFim() As Short
		Get
			EntFim = mEntFim
		End Get
		Set(ByVal Value As Short)
			mEntFim = Value
		End Set
	End Property
	
	Public Property IntInicio() As Short
		Get
			IntInicio = mIntInicio
		End Get
		Set(ByVal Value As Short)
			mIntInicio = Value
		End Set
	End Property
	
	Public Property IntFim() As Short
		Get
			IntFim = mIntFim
		End Get
		Set(ByVal Value As Short)
			mIntFim = Value
		End Set
	End Property
	
	Public Property IntMin() As Short
		Get
			IntMin = mIntMin
		End Get
		Set(ByVal Value As Short)
			mIntMin = Value
		End Set
	End Property
	
	Public Property IntMax() As Short
		Get
			IntMax = mIntMax
		End Get
		Set(ByVal Value As Short)
			mIntMax = Value
		End Set
	End Property
	
	Public Property SaidaInicio() As Short
		Get
			SaidaInicio = mSaidaInicio
		End Get
		Set(ByVal Value As Short)
			mSaidaInicio = Value
		End Set
	End Property
	
	Public Property SaidaFim() As Short
		Get
			SaidaFim = mSaidaFim
		End Get
		Set(ByVal Value As Short)
			mSaidaFim = Value
		End Set
	End Property
End Class
