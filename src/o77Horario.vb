''' <summary>
''' Holds the settings of one work schedule: company and schedule codes, a group code with the
''' group's and schedule's descriptions, a Double daily workload, a Double DSR value and a set of
''' Short options for single shift, weekly rest, cycle type and starting weekday, compensation,
''' interval and inter-shift rules. Each property reads or writes its own field with no validation
''' or conversion, so any Short is accepted for an option and no option limits another. DescrGrupo
''' is stored next to CodGrupo rather than looked up, so changing the group code leaves the old
''' description in place until a caller sets it too.
''' </summary>
Class o77Horario
	
	'--- Estrutura que contem os campos do dicionario de dados de o77Horario, mantidos em Classes
	'--- seguindo padrões de Orientação a Objeto
	
	Private Const ctObj As String = "o77Horario"
	
	''' <summary>
	''' Both codes start empty, so a new object names no schedule until a caller sets them.
	''' </summary>
	Private mCodEmpHorario As String
	Private mCodHorario As String
	Private mTurnoUnico As Short
	Private mCHDiaria As Double
	Private mRepousoSemanal As Short
	Private mTipoCiclo As Short
	''' <summary>
	''' A plain Short with no range check; until set it is 0, like the other options.
	''' </summary>
	Private mDiaSemanaInicioCiclo As Short
	Private mCompensatoria As Short
	Private mCodigoCJEF As Short
	''' <summary>
	''' These Short options are read as flags or codes elsewhere; here a value such as 5 or -1 is
	''' stored as freely as 0 or 1.
	''' </summary>
	Private mIntervPreAssinalado As Short
	Private mInterjornada As Short
	Private mCodGrupo As String
	Private mDescrHorario As String
	Private mDescrGrupo As String
	''' <summary>
	''' Kept as a Double with no rounding, so any fraction passed in is returned unchanged.
	''' </summary>
	Private mValorDSR As Double
	Private mIntervaloAdicional As Short
	Private mDescontaIntervaloTunico As Short
	Private mMudaFlexFixo As Short
	
	''' <summary>
	''' Only the string fields are initialised, to empty strings. Every Short option, CHDiaria and
	''' ValorDSR starts at 0.
	''' </summary>
	Public Sub New()
		
		mCodEmpHorario = ""
		mCodHorario = ""
		mCodGrupo = ""
		mDescrHorario = ""
		mDescrGrupo = ""
		
	End Sub
	
	''' <summary>
	''' The setter accepts Nothing as well as text; only the constructor guarantees an empty string.
	''' </summary>
	Public Property CodGrupo() As String
		Get
			CodGrupo = mCodGrupo
		End Get
		Set(ByVal Value As String)
			mCodGrupo = Value
		End Set
	End Property
	
	Public Property CodEmpHorario() As String
		Get
			CodEmpHorario = mCodEmpHorario
		End Get
		Set(ByVal Value As String)
			mCodEmpHorario = Value
		End Set
	End Property
	
	Public Property CodHorario() As String
		Get
			CodHorario = mCodHorario
		End Get
		Set(ByVal Value As String)
			mCodHorario = Value
		End Set
	End Property
	
	Public Property TurnoUnico() As Short
		Get
			TurnoUnico = mTurnoUnico
		End Get
		Set(ByVal Value As Short)
			mTurnoUnico = Value
		End Set
	End Property
	
	Public Property CHDiaria() As Double
		Get
			CHDiaria = mCHDiaria
		End Get
		Set(ByVal Value As Double)
			mCHDiaria = Value
		End Set
	End Property
	
	Public Property RepousoSemanal() As Short
		Get
			RepousoSemanal = mRepousoSemanal
		End Get
		Set(ByVal Value As Short)
			mRepousoSemanal = Value
		End Set
	End Property
	
	Public Property TipoCiclo() As Short
		Get
			TipoCiclo = mTipoCiclo
		End Get
		Set(ByVal Value As Short)
			mTipoCiclo = Value
		End Set
	End Property
	
	Public Property DiaSemanaInicioCiclo() As Short
		Get
			DiaSemanaInicioCiclo = mDiaSemanaInicioCiclo
		End Get
		Set(ByVal Value As Short)
			mDiaSemanaInicioCiclo = Value
		End Set
	End Property
	
	Public Property Compensatoria() As Short
		Get
			Compensatoria = mCompensatoria
		End Get
		Set(ByVal Value As Short)
			mCompensatoria = Value
		End Set
	End Property
	
	Public Property CodigoCJEF() As Short
		Get
			CodigoCJEF = mCodigoCJEF
		End Get
		Set(ByVal Value As Short)
			mCodigoCJEF = Value
		End Set
	End Property
	
	Public Property IntervPreAssinalado() As Short
		Get
			IntervPreAssinalado = mIntervPreAssinalado
		End Get
		Set(ByVal Value As Short)
			mIntervPreAssinalado = Value
		End Set
	End Property
	
	Public Property Interjornada() As Short
		Get
			Interjornada = mInterjornada
		End Get
		Set(ByVal Value As Short)
			mInterjornada = Value
		End Set
	End Property
	
	Public Property DescrGrupo() As String
		Get
			DescrGrupo = mDescrGrupo
		End Get
		Set(ByVal Value As String)
			mDescrGrupo = Value
		End Set
	End Property
	
	Public Property DescrHorario() As String
		Get
			DescrHorario = mDescrHorario
		End Get
		Set(ByVal Value As String)
			mDescrHorario = Value
		End Set
	End Property
	
	Public Property ValorDSR() As Double
		Get
			ValorDSR = mValorDSR
		End Get
		Set(ByVal Value As Double)
			mValorDSR = Value
		End Set
	End Property
	
	Public Property IntervaloAdicional() As Short
		Get
			IntervaloAdicional = mIntervaloAdicional
		End Get
		Set(ByVal Value As Short)
			mIntervaloAdicional = Value
		End Set
	End Property
	
	Public Property DescontaIntervaloTunico() As Short
		Get
			DescontaIntervaloTunico = mDescontaIntervaloTunico
		End Get
		Set(ByVal Value As Short)
			mDescontaIntervaloTunico = Value
		End Set
	End Property
	
	Public Property MudaFlexFixo() As Short
		Get
			MudaFlexFixo = mMudaFlexFixo
		End Get
		Set(ByVal Value As Short)
			mMudaFlexFixo = Value
		End Set
	End Property
End Class
