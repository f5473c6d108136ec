''' <summary>
''' Holds a date kept as a string, empty after construction, with a Short occurrence value that
''' starts at 0.
''' </summary>
Class o77DiaCalendario
	
	Private mData As String
	Private mOcorrencia As Short
	
	Public Sub New()
		
		mData = ""
		
	End Sub
	
	Public Property Data() As String
		Get
			Data = mData
		End Get
		Set(ByVal Value As String)
			mData = Value
		End Set
	End Property
	
	Public Property Ocorrencia() As Short
		Get
			Ocorrencia = mOcorrencia
		End Get
		Set(ByVal Value As Short)
			mOcorrencia = Value
		End Set
	End Property
End Class
