''' <summary>
''' Records one change to a person's schedule: the person's Integer code, the change date, the
''' schedule code, a free-text note and a Short schedule type. Properties pass values straight
''' through, so an unfilled record has CodPessoa 0, TipoHorario 0 and all three strings empty.
''' </summary>
Class o77HistoricoHorario
	
	Private Const ctObj As String = "o77HistoricoHorario"
	
	Private mCodPessoa As Integer
	Private mDataAlteracao As String
	Private mCodHorario As String
	Private mObservacao As String
	Private mTipoHorario As Short
	
	Public Sub New()
		
		mDataAlteracao = ""
		mCodHorario = ""
		mObservacao = ""
		
	End Sub
	
	Public Property CodPessoa() As Integer
		Get
			CodPessoa = mCodPessoa
		End Get
		Set(ByVal Value As Integer)
			mCodPessoa = Value
		End Set
	End Property
	
	''' <summary>
	''' The date is held as plain text, so no format or validity is checked and comparisons between
	''' records sort as strings.
	''' </summary>
	Public Property DataAlteracao() As String
		Get
			DataAlteracao = mDataAlteracao
		End Get
		Set(ByVal Value As String)
			mDataAlteracao = Value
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
	
	Public Property Observacao() As String
		Get
			Observacao = mObservacao
		End Get
		Set(ByVal Value As String)
			mObservacao = Value
		End Set
	End Property
	
	Public Property TipoHorario() As Short
		Get
			TipoHorario = mTipoHorario
		End Get
		Set(ByVal Value As Short)
			mTipoHorario = Value
		End Set
	End Property
End Class
