' Loads, replaces and deletes the rows of table CPA_HORARIO_NUCLEO for one schedule code within
' the company given by CR77Lib.P_EmpHorar, and keeps the loaded rows as a Collection of
' o77HorarioNucleo objects. Callers must set BDConexao and BDClasse before calling Carrega, Inclui
' or Exclui, because each of those checks both and raises otherwise. Carrega and Inclui send their
' SQL through CR77LibLogin.HSIS.BDConexao, while Exclui sends it through the stored connection
' after CR77Lib.oSQL translates it. The remaining functions hold no state and convert between
' HH:MM text, minute counts and comma-decimal hour values.
Option Strict Off
Option Explicit On

Imports VBLibrary.VB6Methods

Friend Class o77CadHorarioNucleo
	Implements System.IDisposable
	'-----------------------------------------------------------------------------------
	' Objetivo: Acesso/Manutencao Tabela Horario - Trabalho Nucleo mensal
	' Ambiente: Visual Basic 6.0
	' Criação : 09/12/2002
	' Chamada : Colocativa.
	'-----------------------------------------------------------------------------------
	
	'Dados do Erro (API Load Metodo/Classe)
	Const ctObj As String = "o77CadHorarioNucleo:"
	''' <summary>
	''' Passed as the fourth Err.Raise argument by every raise in this class.
	''' </summary>
	Const ctErr As String = "HUMANUS"
	Private mCodErro As Integer
	Private mDescErro As String
	Private mTipoErro As Short
	
	Private mCnx As ADODB.Connection
	Private mDset As ADODB.Recordset
	
	''' <summary>
	''' Stays Nothing until the first Carrega, so HorariosNucleo returns Nothing and Item and
	''' Contador raise before then.
	''' </summary>
	Private mHorariosNucleo As Collection
	
	Private mOrdemSet As Short
	Private mTipoBanco As Short
	
	'Ponteiros das tabelas de sistema
	
	Public WriteOnly Property BDConexao() As ADODB.Connection
		Set(ByVal Cnx As ADODB.Connection)
			
			mCnx = New ADODB.Connection
			mCnx = Cnx
			
		End Set
	End Property
	''' <summary>
	''' Carrega, Inclui and Exclui raise 1020 while this still equals EBancoSQL.BancoNDefinido; New
	''' starts it at -1.
	''' </summary>
	Public WriteOnly Property BDClasse() As Short
		Set(ByVal Tp As Short)
			mTipoBanco = Tp
		End Set
	End Property
	Public WriteOnly Property OrdemSet() As Short
		Set(ByVal pValue As Short)
			mOrdemSet = pValue
		End Set
	End Property
	
	Public ReadOnly Property HorariosNucleo() As Collection
		Get
			HorariosNucleo = mHorariosNucleo
		End Get
	End Property
	''' <summary>
	''' Visual Basic Collection indexes start at 1, so valid values run from 1 to Contador.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal pIndice As Short) As o77HorarioNucleo
		Get
			Item = mHorariosNucleo.Item(pIndice)
		End Get
	End Property
	Public ReadOnly Property Contador() As Short
		Get
			Contador = mHorariosNucleo.Count()
		End Get
	End Property
	
	''' <summary>
	''' Rebuilds the collection from every row matching pCodHorario and the current company. Errors
	''' raised here, including 1002 and 1020, are not passed to the caller: handler L1 shows them
	''' through CR_ExibeErros and resumes at L0, which closes the recordset.
	''' </summary>
	Public Sub Carrega(ByVal pCodHorario As String)
		'-----------------------------------------------------------------------------------
		' Objetivo: Carrega colecao de objetos.
		'-----------------------------------------------------------------------------------
		Dim vDSql As String
		Dim vHNuc As o77HorarioNucleo
		Dim vVblErr As Object
		
		On Error GoTo L1
		
		If mCnx Is Nothing Then
			Err.Raise(1002, "o77CadHorarioNucleo:Carrega", , ctErr)
		End If
		
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
			Err.Raise(1020, "o77CadHorarioNucleo:Carrega", , ctErr)
		End If
		
		mDset = Nothing
		mDset = New ADODB.Recordset
		
		' The old collection is dropped before the query. If no rows match, it stays empty, and
		' Item raises until a later load finds rows.
		If Not (mHorariosNucleo Is Nothing) Then
			mHorariosNucleo = Nothing
		End If
		mHorariosNucleo = New Collection
		
		Err.Clear()
		
		'Select
		'--------------
		vDSql = "select * from CPA_HORARIO_NUCLEO where codhorario = '" & Replace(pCodHorario, "'", "''") & "' and CodEmpHorario = '" & Replace(CR77Lib.P_EmpHorar, "'", "''") & "'"
		' The recordset returned by Execute replaces the one created above, which is never opened.
		mDset = CR77LibLogin.HSIS.BDConexao.Execute(vDSql, , 0)
		If mDset.EOF = False Then
			
			mHorariosNucleo = New Collection
			Do While Not mDset.EOF
				
				vHNuc = New o77HorarioNucleo
				
				With vHNuc
					' Concatenating with "" turns a Null CodHorario into an empty string; the
					' other columns are assigned directly, so a Null there raises and leaves the
					' rows read so far in the collection.
					.CodHorario = "" & mDset.Fields("CodHorario").Value
					
					.EntInicio = mDset.Fields("EntInicio").Value
					.EntFim = mDset.Fields("EntFim").Value
					
					.IntInicio = mDset.Fields("IntInicio").Value
					.IntFim = mDset.Fields("IntFim").Value
					.IntMin = mDset.Fields("IntMin").Value
					.IntMax = mDset.Fields("IntMax").Value
					
					.SaidaInicio = mDset.Fields("SaidaInicio").Value
					.SaidaFim = mDset.Fields("SaidaFim").Value
				End With
				
				mHorariosNucleo.Add(vHNuc)
				
				mDset.MoveNext()
				
			Loop 
			
		End If
		
		mDset.Close()
		mDset = Nothing
		
' Reached both on normal exit and from the error handler, so the recordset is closed only if it is
' still open.
L0: 
		
		'Libera Objeto da Memoria
		If Not (mDset Is Nothing) Then
			If mDset.State <> ADODB.ObjectStateEnum.adStateClosed Then mDset.Close()
		End If
		mDset = Nothing
		
		Exit Sub
L1: 
		vVblErr = CR77Lib.oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Método: Carrega.")
		Resume L0
		
	End Sub
	
	''' <summary>
	''' Builds a four-character code of three integer digits plus one decimal digit. Example: 50.5
	''' gives vInt "50" and vDec "5", so the result is "0505"; 1234.5 keeps only the last three
	''' integer digits and gives "2345". Only the first character of vDec is used, so 12.25 gives
	''' vDec "2.5" and the result "0122".
	''' </summary>
	Public Function ConvertePercHE(ByVal pPerc As Double) As String
		'-----------------------------------------------------------------------------------
		' Objetivo      : Converter decimal percentual para uso HE.
		'                 Formato 3 inteiros + 1 decimal
		'-----------------------------------------------------------------------------------
		Dim vStr As String
		Dim vInt As String
		Dim vDec As String
		
		If pPerc = 0 Then
			ConvertePercHE = "0000"
		Else
			vInt = CStr(Fix(pPerc))
			vDec = CStr((CDec(pPerc) - CDec(vInt)) * 10)
			
			If Len6(vInt) > 3 Then
				vInt = Right(vInt, 3)
			End If
			
			ConvertePercHE = String6(3 - Len6(vInt), "0") & vInt & Left(vDec, 1)
			
		End If
		
	End Function
	
	''' <summary>
	''' Deletes every row for the company and the object's CodHorario, then inserts one row, so
	''' after this call the pair has exactly that one row. There is no error handler, so failures
	''' reach the caller.
	''' </summary>
	Public Sub Inclui(ByVal pObjeto As o77HorarioNucleo)
		Dim vSql As String
		
		If mCnx Is Nothing Then
			Err.Raise(1002, "o77CadHorarioNucleo:Inclui", , ctErr)
		End If
		
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
			Err.Raise(1020, "o77CadHorarioNucleo:Inclui", , ctErr)
		End If
		
		With pObjeto
			'Limpa registro
			vSql = "Delete from CPA_HORARIO_NUCLEO where " & "CodEmpHorario ='" & Replace(CR77Lib.P_EmpHorar, "'", "''") & "' and " & "CodHorario ='" & Replace(.CodHorario, "'", "''") & "'"
			CR77LibLogin.HSIS.BDConexao.Execute(vSql, ,  - 1)
			
			vSql = "Insert into CPA_HORARIO_NUCLEO (CodEmpHorario,CodHorario,EntInicio,EntFim," & " IntInicio,IntFim,IntMin,IntMax,SaidaInicio,SaidaFim)"
			vSql = vSql & " Values ('" & Replace(CR77Lib.P_EmpHorar, "'", "''") & "','" & Replace(.CodHorario, "'", "''") & "',"
			vSql = vSql & CStr(.EntInicio) & ","
			vSql = vSql & CStr(.EntFim) & ","
			vSql = vSql & CStr(.IntInicio) & ","
			vSql = vSql & CStr(.IntFim) & ","
			vSql = vSql & CStr(.IntMin) & ","
			vSql = vSql & CStr(.IntMax) & ","
			vSql = vSql & CStr(.SaidaInicio) & ","
			vSql = vSql & CStr(.SaidaFim) & ")"
			CR77LibLogin.HSIS.BDConexao.Execute(vSql, ,  - 1)
		End With
		
	End Sub
	
	''' <summary>
	''' The $[ ] markers are placeholders for CR_Traduz; when translation fails, error 1019 carries
	''' the translator message and the generated SQL.
	''' </summary>
	Public Sub Exclui(ByVal pObjeto As o77HorarioNucleo)
		'-----------------------------------------------------------------------------------
		' Objetivo: Deletar um registro.
		'-----------------------------------------------------------------------------------
		Dim vSql As String
		
		
		If mCnx Is Nothing Then
			Err.Raise(1002, "o77CadHorarioNucleo:Exclui", , ctErr)
		End If
		
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
			Err.Raise(1020, "o77CadHorarioNucleo:Exclui", , ctErr)
		End If
		
		With pObjeto
			
			vSql = "DELETE FROM CPA_HORARIO_NUCLEO "
			vSql = vSql & "WHERE CodEmpHorario =$[" & CR77Lib.P_EmpHorar & "]"
			vSql = vSql & " AND CodHorario =$[" & .CodHorario & "]"
			
		End With
		
		With CR77Lib.oSQL
			
			If .CR_Traduz(vSql, False) = True Then
				mCnx.Execute(.CR_SQLGerado, , -1)
			Else
				Err.Raise(1019, "o77CadHorarioNucleo:Exclui", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
			End If
			
		End With
		
	End Sub
	
	''' <summary>
	''' Normalises the input to HH:MM before converting it. Examples: "8" becomes "08:00" (480),
	''' "12" becomes "12:00" (720), "8:30" becomes "08:30" (510), and "0830" becomes "08:30" (510).
	''' Empty input, "12:" and hours outside 0-24 return 0, the same value as midnight. Non-numeric
	''' digits make CShort raise to the caller.
	''' </summary>
	Public Function ConvHora2Inteiro(ByVal pHora As String) As Short
		'-----------------------------------------------------------------------------------
		' Objetivo      : Converter uma hora legivel (HH:MM) que pode receber do usuario
		'                 em inteiro (minutos)
		'-----------------------------------------------------------------------------------
		Dim vHora As String
		Dim vHH As Short
		Dim vMM As Short
		
		vHora = ""
		ConvHora2Inteiro = 0
		
		
		If Trim(pHora) = "" Then
			GoTo L0
		ElseIf Len6(pHora) = 1 Then
			vHora = "0" & pHora & ":00"
		ElseIf Len6(pHora) < 5 Then
			If Len6(pHora) = 2 Then
				vHora = pHora & ":00"
			ElseIf Mid(pHora, 2, 1) = ":" Then
				vHora = "0" & pHora
			ElseIf Mid(pHora, 3, 1) <> ":" Then
				' Four characters with no colon are split into two-digit halves. "830" has three
				' characters and also reaches this line; it becomes "83:30", and the hour check
				' then returns 0.
				vHora = Left(pHora, 2) & ":" & Right(pHora, 2)
			Else
				GoTo L0
			End If
		ElseIf Len6(pHora) > 5 Then 
			vHora = Left(pHora, 5)
		Else
			vHora = pHora
		End If
		
		vHH = CShort(Left(vHora, 2))
		vMM = CShort(Right(vHora, 2))
		
		If vHH < 0 Or vHH > 24 Then
			GoTo L0
		End If
		
		If vMM < 0 Or vMM > 59 Then
			GoTo L0
		End If
		
		' Minutes are dropped when the hour is 24, so "24:30" gives 1440.
		If vHH = 24 Then
			vMM = 0
		End If
		
		ConvHora2Inteiro = (vHH * 60) + vMM
L0: 
	End Function
	
	''' <summary>
	''' Input is trimmed and cut to five characters, and must have at least four. "8:30" is padded
	''' to "08:30", and "0830" splits into 08 and 30. "24:00" is accepted but "24:01" is not. As in
	''' ConvHora2Inteiro, non-numeric text makes CShort raise rather than return False.
	''' </summary>
	Public Function ValidaHora(ByVal pHora As String) As Boolean
		'-----------------------------------------------------------------------------------
		' Objetivo      : Validar uma hora legivel (HH:MM) que pode receber do usuario
		'-----------------------------------------------------------------------------------
		Dim vHora As String
		Dim vHH As Short
		Dim vMM As Short
		
		vHora = Trim(pHora)
		
		ValidaHora = False
		
		If Len6(Trim(vHora)) > 5 Then
			vHora = Left(Trim(pHora), 5)
		End If
		
		If Len6(Trim(vHora)) < 4 Then
			GoTo L0
		End If
		
		If Mid(vHora, 2, 1) = ":" Then
			vHora = "0" & vHora
		End If
		
		vHH = CShort(Left(vHora, 2))
		vMM = CShort(Right(vHora, 2))
		
		If vHH < 0 Or vHH > 24 Then
			GoTo L0
		End If
		
		If vMM < 0 Or vMM > 59 Then
			GoTo L0
		End If
		
		If vHH = 24 And vMM > 0 Then
			GoTo L0
		End If
		
		ValidaHora = True
L0: 
	End Function
	
	Public Function ConvInt2Hora(ByVal pMinutos As Short, Optional ByVal pSep As String = "") As String
		'-----------------------------------------------------------------------------------
		' Objetivo      : Converter Inteiro (minutos) Nucleo em Hora Legivel
		'-----------------------------------------------------------------------------------
		Dim vSep As String
		
		vSep = ""
		
		' Any non-blank separator other than ":" is replaced by ":". A blank or ":" is kept as
		' given, so 510 gives "08:30" with ":" and "0830" with the default.
		If Trim(pSep) <> "" And pSep <> ":" Then
			vSep = ":"
		Else
			vSep = pSep
		End If
		
		Select Case pMinutos
			Case Is <= 0
				ConvInt2Hora = "00" & vSep & "00"
			Case Is < 60
				ConvInt2Hora = "00" & vSep & Format6(pMinutos, "0#")
			Case Is >= 60
				' Hours are not wrapped at 24, so 1500 gives "25:00".
				ConvInt2Hora = Format6(Int(pMinutos / 60), "0#") & vSep & Format6(pMinutos Mod 60, "0#")
		End Select
	End Function
	
	''' <summary>
	''' Builds text such as "1,15" for 75 minutes and converts it to Double under the current
	''' culture. It reads as 1.15 where the comma is the decimal separator, so the part after the
	''' comma is minutes, not a fraction of an hour.
	''' </summary>
	Public Function ConvInt2QH(ByVal pMinutos As Short) As Double
		'-----------------------------------------------------------------------------------
		' Objetivo            : Retorna hora em decimal (quarto-hora)
		'-----------------------------------------------------------------------------------
		Dim vHora As Short
		
		vHora = 0
		
		If pMinutos < 60 Then
			ConvInt2QH = "0," & Format6(pMinutos, "0#")
		Else
			vHora = pMinutos \ 60
			ConvInt2QH = CStr(vHora) & "," & Format6(pMinutos Mod 60, "0#")
		End If
		
	End Function
	
	''' <summary>
	''' Same form as ConvInt2QH, but values under ten minutes get a leading zero: 5 gives "0,05" and
	''' 90 gives "1,30", each converted to Double under the current culture.
	''' </summary>
	Public Function ConvMin2Hora(ByVal pMinutos As Short) As Double
		'-----------------------------------------------------------------------------------
		' Objetivo      : Converter inteiro (minutos) em hora decimal
		'-----------------------------------------------------------------------------------
		
		If pMinutos <= 0 Then
			ConvMin2Hora = 0
			Exit Function
		End If
		
		If pMinutos < 60 Then
			If pMinutos < 10 Then
				ConvMin2Hora = "0,0" & CStr(pMinutos)
			Else
				ConvMin2Hora = "0," & CStr(pMinutos)
			End If
		Else
			ConvMin2Hora = CStr(Int(pMinutos / 60)) & "," & Format6(pMinutos Mod 60, "0#")
		End If
		
	End Function
	
	
	''' <summary>
	''' Reads the fractional part as minutes, the inverse of ConvMin2Hora: 8.30 gives 8 * 60 + 30 =
	''' 510. Zero or negative input gives 0, or 480 when pDefault is True.
	''' </summary>
	Public Function ConvQH2Inteiro(ByVal pHoras As Double, Optional ByVal pDefault As Boolean = False) As Short
		'-----------------------------------------------------------------------------------
		' Objetivo : Converter quarto de hora em minutos (Ex: Turno de 8 Hs = 480 Min.)
		'-----------------------------------------------------------------------------------
		Dim vHH As Short
		Dim vMin As Short
		
		If pHoras > 0 Then
			vHH = CShort(Int(pHoras))
			vMin = CShort((pHoras - vHH) * 100)
			ConvQH2Inteiro = (vHH * 60) + vMin
		Else
			If pDefault = True Then
				ConvQH2Inteiro = 8 * 60
			Else
				ConvQH2Inteiro = 0
			End If
		End If
		
	End Function
	
	
	
	Private Sub Class_Initialize_VB6()
		
	End Sub
	
	''' <summary>
	''' Only drops references; the connection received through BDConexao is not closed here.
	''' </summary>
	Private Sub Class_Terminate_VB6()
		On Error Resume Next
		
		mDset = Nothing
		mCnx = Nothing
		
	End Sub
	
	Public Sub New()
		MyBase.New()
		mDescErro = ""
		mCnx = Nothing
		mDset = Nothing
		
		mTipoBanco = - 1
		Class_Initialize_VB6()
	End Sub
	
	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
	
	''' <summary>
	''' The disposing flag is ignored; both Dispose paths run the same cleanup.
	''' </summary>
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		Class_Terminate_VB6()
	End Sub
End Class
