''' <summary>
''' Holds one schedule-group record: a string code, a description and three Double workload figures,
''' monthly, weekly and daily. The setters store values exactly as given, so nothing keeps the three
''' figures consistent with one another, for example a weekly figure that matches five daily ones.
''' After construction the strings are empty and the Doubles are 0, so a group that has not been
''' filled in reads as having no workload.
''' </summary>
Class o77GrupoHorario
	
	'--- Estrutura que contem os campos do dicionario de dados GrupoHorario, mantidos em Classes
	'--- seguindo padrões de Orientação a Objeto
	
	Private Const ctObj As String = "o77GrupoHorario:"
	Private Const ctErr As String = "HUMANUS"
	
	Private mCodGrupo As String
	Private mDescricao As String
	Private mCHMensal As Double
	Private mCHSemanal As Double
	Private mCHDiaria As Double
	
	Public Sub New()
		
		mCodGrupo = ""
		mDescricao = ""
		
	End Sub
	
	Public Property CodGrupo() As String
		Get
			CodGrupo = mCodGrupo
		End Get
		Set(ByVal Value As String)
			mCodGrupo = Value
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
	
End Class
