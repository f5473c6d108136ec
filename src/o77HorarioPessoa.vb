''' <summary>
''' Combines a schedule and its group into one record: company, group and schedule codes, the
''' schedule and group descriptions, and monthly, weekly and daily workload figures as Doubles.
''' These values repeat fields found on the group and schedule records above, but the record keeps
''' its own copies, so they change only through its own setters. Strings start empty and the Doubles
''' at 0.
''' </summary>
Class o77HorarioPessoa
	
	'--- Estrutura que contem os campos do dicionario de dados HorarioPessoa, mantidos em Classes
	'--- seguindo padrões de Orientação a Objeto
	
	Private Const ctObj As String = "o77HorarioPessoa:"
	Private Const ctErr As String = "HUMANUS"
	
	Private mCodEmpresa As String
	Private mCodGrupo As String
	''' <summary>
	''' The three workload figures are independent Doubles; setting one never updates or checks the
	''' others, and none is derived from the schedule code.
	''' </summary>
	Private mCHMensal As Double
	Private mCHSemanal As Double
	Private mCHDiaria As Double
	''' <summary>
	''' CodHorario, CodGrupo and the two descriptions are stored independently, so after changing a
	''' code a caller must set the matching description too, or the old text remains.
	''' </summary>
	Private mCodHorario As String
	Private mDescricao As String
	Private mDescricaoGrupo As String
	
	Public Sub New()
		
		mCodEmpresa = ""
		mCodGrupo = ""
		mCodHorario = ""
		mDescricao = ""
		mDescricaoGrupo = ""
		
	End Sub
	
	Public Property CodEmpresa() As String
		Get
			CodEmpresa = mCodEmpresa
		End Get
		Set(ByVal Value As String)
			mCodEmpresa = Value
		End Set
	End Property
	
	
	Public Property CodGrupo() As String
		Get
			CodGrupo = mCodGrupo
		End Get
		Set(ByVal Value As String)
			mCodGrupo = Value
		End Set
	End Property
	
	
	Public Property CHMensal() As Double
		Get
			CHMensal = mCHMensal
		End Get
		Set(ByVal Value As Double)
			mCHMensal = Value
		End Set
	End Property
	
	Public Property CHSemanal() As Double
		Get
			CHSemanal = mCHSemanal
		End Get
		Set(ByVal Value As Double)
			mCHSemanal = Value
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
	
	Public Property CodHorario() As String
		Get
			CodHorario = mCodHorario
		End Get
		Set(ByVal Value As String)
			mCodHorario = Value
		End Set
	End Property
	
	Public Property Descricao() As String
		Get
			Descricao = mDescricao
		End Get
		Set(ByVal Value As String)
			mDescricao = Value
		End Set
	End Property
	
	Public Property DescricaoGrupo() As String
		Get
			DescricaoGrupo = mDescricaoGrupo
		End Get
		Set(ByVal Value As String)
			mDescricaoGrupo = Value
		End Set
	End Property
End Class
