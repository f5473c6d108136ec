' Describes one day's working hours inside a schedule, with times held as Short minute counts from
' midnight: two shifts, two intervals with durations and types, a rest-day flag and a calendar
' flag. Besides plain properties, three methods read the shift fields: isCruzada decides whether
' the day runs past midnight, CalculaCHTurno adds up shift minutes, and GetDescricaoJornada
' renders the shifts as HH:MM text through Format6 from the imported library. All three treat a
' time of 0 as unset, so a shift cannot be described as starting at exactly midnight.
Imports VBLibrary.VB6Methods

''' <summary>
''' The properties T1Inicio, T1Fim, T2Inicio and T2Fim write the mTurno fields that the methods
''' below read, so those must be filled before the methods are called.
''' </summary>
Class o77HorarioJornada
	
	Private Const ctObj As String = "o77HorarioJornada"
	
	Private mCodHorario As String
	Private mCiclo As Short
	Private mDiaSemana As Short
	Private mTurno1Inicio As Short
	Private mTurno1Fim As Short
	Private mTurno2Inicio As Short
	Private mTurno2Fim As Short
	Private mFolga As Short
	Private mDispensaCalendario As Short
	Private mInterv1Ini As Short
	Private mInterv1Fim As Short
	Private mInterv2Ini As Short
	Private mInterv2Fim As Short
	Private mDurInterv1 As Short
	Private mDurInterv2 As Short
	Private mTipoIntervalo1 As Short
	Private mTipoIntervalo2 As Short
	Private mTUHorasTrab As Short
	Private mTUInterv As Short
	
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
	
	Public Property Ciclo() As Short
		Get
			Ciclo = mCiclo
		End Get
		Set(ByVal Value As Short)
			mCiclo = Value
		End Set
	End Property
	
	Public Property DiaSemana() As Short
		Get
			DiaSemana = mDiaSemana
		End Get
		Set(ByVal Value As Short)
			mDiaSemana = Value
		End Set
	End Property
	
	Public Property T1Inicio() As Short
		Get
			T1Inicio = mTurno1Inicio
		End Get
		Set(ByVal Value As Short)
			mTurno1Inicio = Value
		End Set
	End Property
	
	Public Property T1Fim() As Short
		Get
			T1Fim = mTurno1Fim
		End Get
		Set(ByVal Value As Short)
			mTurno1Fim = Value
		End Set
	End Property
	
	Public Property T2Inicio() As Short
		Get
			T2Inicio = mTurno2Inicio
		End Get
		Set(ByVal Value As Short)
			mTurno2Inicio = Value
		End Set
	End Property
	
	Public Property T2Fim() As Short
		Get
			T2Fim = mTurno2Fim
		End Get
		Set(ByVal Value As Short)
			mTurno2Fim = Value
		End Set
	End Property
	
	Public Property Folga() As Short
		Get
			Folga = mFolga
		End Get
		Set(ByVal Value As Short)
			mFolga = Value
		End Set
	End Property
	
	Public Property DispensaCalendario() As Short
		Get
			DispensaCalendario = mDispensaCalendario
		End Get
		Set(ByVal Value As Short)
			mDispensaCalendario = Value
		End Set
	End Property
	
	Public Property Interv1Ini() As Short
		Get
			Interv1Ini = mInterv1Ini
		End Get
		Set(ByVal Value As Short)
			mInterv1Ini = Value
		End Set
	End Property
	
	Public Property Interv2Ini() As Short
		Get
			Interv2Ini = mInterv2Ini
		End Get
		Set(ByVal Value As Short)
			mInterv2Ini = Value
		End Set
	End Property
	
	Public Property Interv1fim() As Short
		Get
			Interv1fim = mInterv1Fim
		End Get
		Set(ByVal Value As Short)
			mInterv1Fim = Value
		End Set
	End Property
	
	Public Property Interv2fim() As Short
		Get
			Interv2fim = mInterv2Fim
		End Get
		Set(ByVal Value As Short)
			mInterv2Fim = Value
		End Set
	End Property
	
	Public Property DurInterv1() As Short
		Get
			DurInterv1 = mDurInterv1
		End Get
		Set(ByVal Value As Short)
			mDurInterv1 = Value
		End Set
	End Property
	
	Public Property DurInterv2() As Short
		Get
			DurInterv2 = mDurInterv2
		End Get
		Set(ByVal Value As Short)
			mDurInterv2 = Value
		End Set
	End Property
	
	Public Property TipoIntervalo1() As Short
		Get
			TipoIntervalo1 = mTipoIntervalo1
		End Get
		Set(ByVal Value As Short)
			mTipoIntervalo1 = Value
		End Set
	End Property
	
	Public Property TipoIntervalo2() As Short
		Get
			TipoIntervalo2 = mTipoIntervalo2
		End Get
		Set(ByVal Value As Short)
			mTipoIntervalo2 = Value
		End Set
	End Property
	
	Public Property TUHorasTrab() As Short
		Get
			TUHorasTrab = mTUHorasTrab
		End Get
		Set(ByVal Value As Short)
			mTUHorasTrab = Value
		End Set
	End Property
	
	Public Property TUInterv() As Short
		Get
			TUInterv = mTUInterv
		End Get
		Set(ByVal Value As Short)
			mTUInterv = Value
		End Set
	End Property
	
	'--- Indica se é turno que cruza a meia-noite
	Public Function isCruzada() As Boolean
		' Each test below can only switch the result to True, never back, so any one matching
		' condition marks the day as crossing midnight.
		isCruzada = False
		' Shift 1 wraps when it ends before it starts, e.g. 22:00-02:00 is 1320 to 120.
		If mTurno1Fim < mTurno1Inicio Then
			isCruzada = True
		End If
		'-- Inicio do 2o. turno menor que o fim do anterior
		'-- ou fim é 0h00
		If mTurno2Inicio <> 0 Then
			' Shift 2 counts as crossing when it wraps or ends exactly at 1440 (24:00), e.g. 1380
			' to 1440.
			If mTurno2Fim < mTurno2Inicio Or mTurno2Fim = 1440 Then
				isCruzada = True
				'O primeiro turno não pode começar depois do segundo
			Else
				' Here shift 2 does not wrap, so shift 1 starting after shift 2 ends means the
				' wrap happens between shifts: shift 1 at 1200-1320 and shift 2 at 60-240 gives
				' 1200 > 240, so True.
				If mTurno1Inicio > mTurno2Fim Then
					isCruzada = True
				End If
			End If
		End If
	End Function
	
	''' <summary>
	''' pTurno 1 or 2 returns that shift's minutes; any other value sums both. An early Exit
	''' Function returns the Short default 0. The Double sum is converted to Short on return.
	''' </summary>
	Public Function CalculaCHTurno(ByVal pTurno As Short) As Short
		Dim vCH1 As Double
		Dim vCH2 As Double
		
		vCH1 = 0
		vCH2 = 0
		
		If pTurno = 1 Then
			
			' For a single shift, a start or end of 0 means the shift is unset, giving 0.
			If mTurno1Inicio = 0 Or mTurno1Fim = 0 Then Exit Function
			
			vCH1 = mTurno1Fim - mTurno1Inicio
		ElseIf pTurno = 2 Then 
			If mTurno2Inicio = 0 Or mTurno2Fim = 0 Then Exit Function
			
			vCH2 = mTurno2Fim - mTurno2Inicio
		Else
			' The combined sum needs only shift 1's start; a shift 1 end of 0 or a shift 2 start
			' of 0 adds 0 minutes for that shift.
			If mTurno1Inicio = 0 Then Exit Function
			
			If mTurno1Fim <> 0 Then
				vCH1 = mTurno1Fim - mTurno1Inicio
			Else
				vCH1 = 0
			End If
			
			If mTurno2Inicio <> 0 Then
				vCH2 = mTurno2Fim - mTurno2Inicio
			Else
				vCH2 = 0
			End If
			
			' Only the combined case wraps past midnight by adding 1440: shift 1 from 1320 to 120
			' gives -1200 + 1440 = 240 minutes, and a shift 2 from 1200 with an end of 0 likewise
			' gives 240.
			If vCH1 < 0 Then vCH1 = vCH1 + 1440
			If vCH2 < 0 Then vCH2 = vCH2 + 1440
		End If
		CalculaCHTurno = (vCH1 + vCH2)
	End Function
	
	Public Function GetDescricaoJornada() As String
		
		Dim vHora As Short
		Dim vMin As Short
		Dim vRet As String
		
		vRet = ""
		
		' Without both shift 1 times there is nothing to show, so the result is empty even if
		' shift 2 is set.
		If mTurno1Inicio = 0 Or mTurno1Fim = 0 Then
			GetDescricaoJornada = ""
			Exit Function
		End If
		
		' Int of the division gives whole hours and Mod gives the rest, so 485 becomes 8 and 5.
		' The pattern 0# adds a leading zero, giving "08:05".
		vHora = Int(mTurno1Inicio / 60)
		vMin = (mTurno1Inicio Mod 60)
		
		vRet = Format6(vHora, "0#", 0, 0) & ":" & Format6(vMin, "0#", 0, 0)
		
		vHora = Int(mTurno1Fim / 60)
		vMin = (mTurno1Fim Mod 60)
		
		vRet = vRet & "-" & Format6(vHora, "0#", 0, 0) & ":" & Format6(vMin, "0#", 0, 0)
		
		' Shift 2 is appended after "/" only when both of its times are nonzero, e.g. 480, 720,
		' 780 and 1080 give "08:00-12:00/13:00-18:00"; an end of 1440 shows as "24:00".
		If mTurno2Inicio <> 0 And mTurno2Fim <> 0 Then
			
			vHora = Int(mTurno2Inicio / 60)
			vMin = (mTurno2Inicio Mod 60)
			
			vRet = vRet & "/" & Format6(vHora, "0#", 0, 0) & ":" & Format6(vMin, "0#", 0, 0)
			
			vHora = Int(mTurno2Fim / 60)
			vMin = (mTurno2Fim Mod 60)
			
			vRet = vRet & "-" & Format6(vHora, "0#", 0, 0) & ":" & Format6(vMin, "0#", 0, 0)
		End If
		
		GetDescricaoJornada = vRet
		
	End Function
End Class
