' Keeps the CPA_DISPOSITIVO table in step with o77Dispositivo objects: it loads rows into a
' collection, inserts, updates and deletes rows, looks up a name and works out the next free code.
' A caller must assign BDConexao and BDClasse before any data method, or error 1002 or 1020 is
' raised. Every statement is first written with % before numbers and $[...] around text. It is
' then passed to CR77Lib.oSQL.CR_Traduz, and only the resulting CR_SQLGerado is executed; a failed
' translation raises 1019 with the message and generated text. Inclui and Edita query for the key
' first, through BuscaChave.
Option Strict Off
Option Explicit On

Friend Class o77CadDispositivo
	
	Implements IDisposable
	
	'********* Constantes *********
	Private Const ctObj As String = "o77CadDispositivo:"
	''' <summary>
	''' Passed as the fourth Err.Raise argument, the help-file slot, in every error this class
	''' raises.
	''' </summary>
	Private Const ctErr As String = "HUMANUS"
	
	'********* Propriedades *********
	Private mCodErro As Integer
	Private mDescErro As String
	Private mTipoErro As Short
	
	'********* Variáveis privadas *********
	Private mCnx As ADODB.Connection
	''' <summary>
	''' Opened and closed inside each Carrega call; no other method uses it.
	''' </summary>
	Private mDset As ADODB.Recordset
	''' <summary>
	''' Rebuilt by each Carrega; until the first Carrega it is Nothing, so Item, Contador and
	''' Dispositivos need a load first.
	''' </summary>
	Private mDispositivos As Collection
	Private mOrdemSet As Short
	''' <summary>
	''' Starts as BancoNDefinido in New, and every data method raises 1020 while it still holds that
	''' value.
	''' </summary>
	Private mTipoBanco As Short
	
	
	Public WriteOnly Property BDConexao() As ADODB.Connection
		Set(ByVal Value As ADODB.Connection)
			
			' The next line replaces this object with Value, so mCnx ends up as the caller's
			' connection, which this class never opens or closes.
			mCnx = New ADODB.Connection
			mCnx = Value
			
		End Set
	End Property
	
	Public WriteOnly Property BDClasse() As Short
		Set(ByVal Value As Short)
			
			mTipoBanco = Value
		End Set
	End Property
	
	Public WriteOnly Property OrdemSet() As Short
		Set(ByVal Value As Short)
			
			mOrdemSet = Value
		End Set
	End Property
	
	Public ReadOnly Property Dispositivos() As Collection
		Get
			
			Dispositivos = mDispositivos
		End Get
	End Property
	
	
	''' <summary>
	''' Collection indexes start at 1, so valid values of pIndice run from 1 to Contador; as the
	''' default property it also allows obj(i).
	''' </summary>
	Default Public ReadOnly Property Item(ByVal pIndice As Short) As o77Dispositivo
		Get
			
			Item = mDispositivos.Item(pIndice)
		End Get
	End Property
	
	Public ReadOnly Property Contador() As Short
		Get
			
			Contador = mDispositivos.Count
		End Get
	End Property
	
	''' <summary>
	''' pDesabilitado picks Situacao 1 instead of 0. A positive pCodigo narrows the load to that one
	''' code; zero or negative loads all rows, ordered by Codigo. For example, Carrega(5) builds
	''' "SELECT * FROM CPA_DISPOSITIVO WHERE Situacao = 0 AND Codigo = 5".
	''' </summary>
	Public Sub Carrega(ByVal pCodigo As Short, Optional ByVal pDesabilitado As Boolean = False)
		
		Dim wDispositivo As o77Dispositivo
		Dim wSQL As String
        Dim wSitDes As String
		
		wSQL = ""
		wSitDes = ""
		
		If mCnx Is Nothing Then
            Err.Raise(1002, "o77CadDispositivo:Carrega",,  ctErr)
		End If
		
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
			Err.Raise(1020, "o77CadDispositivo:Carrega",,  ctErr)
		End If
		
		mDset = Nothing
		mDset = New ADODB.Recordset
		
		' A new Collection replaces the old one rather than being cleared, so a reference taken
		' earlier from Dispositivos keeps the previous list.
		If Not mDispositivos Is Nothing Then
			mDispositivos = Nothing
		End If
		mDispositivos = New Collection
		Err.Clear()
		
		If pDesabilitado Then
			wSitDes = "1"
		Else
			wSitDes = "0"
		End If
		
		wSQL = "SELECT * FROM CPA_DISPOSITIVO"
		wSQL = wSQL & " WHERE Situacao = " & wSitDes
		If pCodigo > 0 Then
			wSQL = wSQL & " AND Codigo = " & CStr(pCodigo)
		Else
			wSQL = wSQL & " ORDER BY Codigo "
		End If
		With CR77Lib.oSQL
			If .CR_Traduz(wSQL, True) Then
				mDset = mCnx.Execute(.CR_SQLGerado, , 0)
			Else
				Err.Raise(1019, "o77CadDispositivo:Carrega", .CR_MsgErro & vbNewLine & .CR_SQLGerado,  ctErr)
			End If
		End With
		
		Do While Not mDset.EOF
			wDispositivo = New o77Dispositivo
			With wDispositivo
				' Concatenating onto 0 turns an empty field into "0", which becomes 0 under Option
				' Strict Off, while a value 12 gives "012", read back as 12; the "" & pattern does
				' the same for text fields.
				.Codigo = 0 & mDset.Fields("Codigo").Value
				.Denominacao = "" & mDset.Fields("Denominacao").Value
				.TipoComunicacao = 0 & mDset.Fields("TipoComunicacao").Value
				.ModoComunicacao = 0 & mDset.Fields("ModoComunicacao").Value
				.Catraca = 0 & mDset.Fields("Catraca").Value
				.COMNroDispositivo = "" & mDset.Fields("COMNroDispositivo").Value
				.COMPorta = "" & mDset.Fields("COMPorta").Value
				.COMVelocidade = 0 & mDset.Fields("COMVelocidade").Value
				.Situacao = 0 & mDset.Fields("Situacao").Value
				.CodLocal = 0 & mDset.Fields("CodLocal").Value
				.EndIP = "" & mDset.Fields("EndIP").Value
				.PortaTCP = 0 & mDset.Fields("PortaTCP").Value
				.CodFabricante = 0 & mDset.Fields("CodFabricante").Value
				.NroFabREP = "" & mDset.Fields("NroFabricacaoREP").Value
				' An empty CodEmpLotac column falls back to the library-wide CR77Lib.P_EmpLotac
				' value.
				.CodEmpLotac = If("" & mDset.Fields("CodEmpLotac").Value = "", CR77Lib.P_EmpLotac, "" & mDset.Fields("CodEmpLotac").Value)
				.CodLotacao = "" & mDset.Fields("CodLotacao").Value
			End With
			mDispositivos.Add(wDispositivo)
			mDset.MoveNext()
			' Yields to pending window messages once per row, so a long load does not freeze the
			' interface.
			VBLibrary.VB6Methods.DoEvents6()
		Loop 
		mDset.Close()
		mDset = Nothing
		
	End Sub
	
	''' <summary>
	''' Raises 15 when a row with pObjeto.Codigo already exists. The check and the INSERT are
	''' separate statements on the connection.
	''' </summary>
	Public Sub Inclui(ByVal pObjeto As o77Dispositivo)
		
		Dim wSQL As String
		
		wSQL = ""
		
		If mCnx Is Nothing Then
            Err.Raise(1002, "o77CadDispositivo:Inclui",,  ctErr)
		End If
		
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, "o77CadDispositivo:Inclui",, ctErr)
		End If
		
		If BuscaChave(pObjeto.Codigo) Then
			mCodErro = 15
            Err.Raise(mCodErro, "o77CadDispositivo:Inclui",, ctErr)
		End If
		
		wSQL = "INSERT INTO CPA_DISPOSITIVO("
		wSQL = wSQL & "Codigo,"
		wSQL = wSQL & "Denominacao,"
		wSQL = wSQL & "TipoComunicacao,"
		wSQL = wSQL & "ModoComunicacao,"
		wSQL = wSQL & "Catraca,"
		wSQL = wSQL & "COMNroDispositivo,"
		wSQL = wSQL & "COMPorta,"
		wSQL = wSQL & "COMVelocidade,"
		wSQL = wSQL & "Situacao,"
		wSQL = wSQL & "CodLocal,"
		wSQL = wSQL & "EndIP,"
		wSQL = wSQL & "PortaTCP,"
		wSQL = wSQL & "CodFabricante,"
		wSQL = wSQL & "NroFabricacaoREP,"
		wSQL = wSQL & "CodEmpLotac,"
		wSQL = wSQL & "CodLotacao)"
		wSQL = wSQL & " VALUES ("
		With pObjeto
			' Numbers carry a % prefix and text is wrapped in $[ ]; CR_Traduz rewrites these
			' markers in the generated SQL that is then executed.
			wSQL = wSQL & "%" & .Codigo & ","
			wSQL = wSQL & "$[" & .Denominacao & "],"
			wSQL = wSQL & "%" & .TipoComunicacao & ","
			wSQL = wSQL & "%" & .ModoComunicacao & ","
			wSQL = wSQL & "%" & .Catraca & ","
			wSQL = wSQL & "$[" & .COMNroDispositivo & "],"
			wSQL = wSQL & "$[" & .COMPorta & "],"
			wSQL = wSQL & "%" & .COMVelocidade & ","
			wSQL = wSQL & "%" & .Situacao & ","
			wSQL = wSQL & "%" & .CodLocal & ","
			wSQL = wSQL & "$[" & .EndIP & "],"
			wSQL = wSQL & "%" & .PortaTCP & ","
			wSQL = wSQL & "%" & .CodFabricante & ","
			wSQL = wSQL & "$[" & .NroFabREP & "],"
			wSQL = wSQL & "$[" & .CodEmpLotac & "],"
			wSQL = wSQL & "$[" & .CodLotacao & "])"
		End With
		With CR77Lib.oSQL
			If .CR_Traduz(wSQL, False) Then
				mCnx.Execute(.CR_SQLGerado)
			Else
                Err.Raise(1019, "o77CadDispositivo:Inclui",.CR_MsgErro & vbNewLine & .CR_SQLGerado,  ctErr)
			End If
		End With
		
	End Sub
	
	''' <summary>
	''' Rewrites every column except Codigo, which serves only as the WHERE key. Raises 45 when no
	''' row has that code.
	''' </summary>
	Public Sub Edita(ByVal pObjeto As o77Dispositivo)
		
		Dim wSQL As String
		
		wSQL = ""
		
		If mCnx Is Nothing Then
            Err.Raise(1002, "o77CadDispositivo:Edita",,  ctErr)
		End If
		
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, "o77CadDispositivo:Edita",,  ctErr)
		End If
		
		If Not BuscaChave(pObjeto.Codigo) Then
        mCodErro = 45
        Err.Raise(mCodErro, "o77CadDispositivo:Edita",,  ctErr)
		End If
		
		With pObjeto
			wSQL = "UPDATE CPA_DISPOSITIVO SET "
			wSQL = wSQL & "Denominacao =$[" & .Denominacao & "],"
			wSQL = wSQL & "TipoComunicacao = %" & .TipoComunicacao & ","
			wSQL = wSQL & "ModoComunicacao = %" & .ModoComunicacao & ","
			wSQL = wSQL & "Catraca = %" & .Catraca & ","
			wSQL = wSQL & "COMNroDispositivo =$[" & .COMNroDispositivo & "],"
			wSQL = wSQL & "COMPorta =$[" & .COMPorta & "],"
			wSQL = wSQL & "COMVelocidade = %" & .COMVelocidade & ","
			wSQL = wSQL & "Situacao = %" & .Situacao & ","
			wSQL = wSQL & "CodLocal = %" & .CodLocal & ","
			wSQL = wSQL & "EndIP = $[" & .EndIP & "],"
			wSQL = wSQL & "PortaTCP = %" & .PortaTCP & ","
			wSQL = wSQL & "CodFabricante = %" & .CodFabricante & ","
			wSQL = wSQL & "NroFabricacaoREP = $[" & .NroFabREP & "],"
			wSQL = wSQL & "CodEmpLotac =$[" & .CodEmpLotac & "],"
			wSQL = wSQL & "CodLotacao =$[" & .CodLotacao & "]"
			wSQL = wSQL & " WHERE Codigo = %" & .Codigo
		End With
		With CR77Lib.oSQL
			If .CR_Traduz(wSQL, False) Then
				mCnx.Execute(.CR_SQLGerado)
			Else
                Err.Raise(1019, "o77CadDispositivo:Edita",.CR_MsgErro & vbNewLine & .CR_SQLGerado,  ctErr)
			End If
		End With
		
	End Sub
	
	''' <summary>
	''' Returns True when at least one row has pCodigo, and closes its own recordset before
	''' returning.
	''' </summary>
	Private Function BuscaChave(ByVal pCodigo As Short) As Boolean
		
		Dim wSQL As String
		Dim wRst As ADODB.Recordset
		
		wSQL = ""
		
		If mCnx Is Nothing Then
            Err.Raise(1002, "o77CadDispositivo:BuscaChave",,  ctErr)
		End If
		
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, "o77CadDispositivo:BuscaChave",,  ctErr)
		End If
		
		wSQL = "SELECT * FROM CPA_DISPOSITIVO"
		wSQL = wSQL & " WHERE Codigo = %" & pCodigo
		With CR77Lib.oSQL
			If .CR_Traduz(wSQL, False) Then
				wRst = mCnx.Execute(.CR_SQLGerado, , 0)
			Else
				Err.Raise(1019, "o77CadDispositivo:BuscaChave", .CR_MsgErro & vbNewLine & .CR_SQLGerado,  ctErr)
			End If
		End With
		If wRst.EOF Then
			BuscaChave = False
		Else
			BuscaChave = True
		End If
		wRst.Close()
		wRst = Nothing
		
	End Function
	
	''' <summary>
	''' Returns "" when no row has pCodDisp; otherwise it returns the stored Denominacao.
	''' </summary>
	Public Function GetNomeDispositivo(ByVal pCodDisp As Short) As String
		
		Dim wSQL As String
		Dim wRst As ADODB.Recordset
		
		wSQL = ""
		
		If mCnx Is Nothing Then
			Err.Raise(1002, "o77CadDispositivo:GetNomeDispositivo",,  ctErr)
		End If
		
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, "o77CadDispositivo:GetNomeDispositivo",, ctErr)
		End If
		
		wSQL = "SELECT Denominacao FROM CPA_DISPOSITIVO"
		wSQL = wSQL & " WHERE Codigo = %" & pCodDisp
		With CR77Lib.oSQL
			If .CR_Traduz(wSQL, False) Then
				wRst = mCnx.Execute(.CR_SQLGerado, , 0)
			Else
                Err.Raise(1019, "o77CadDispositivo:GetNomeDispositivo", .CR_MsgErro & vbNewLine & .CR_SQLGerado,  ctErr)
			End If
		End With
		If wRst.EOF Then
			GetNomeDispositivo = ""
		Else
			GetNomeDispositivo = wRst.Fields("Denominacao").Value
		End If
		wRst.Close()
		wRst = Nothing
		
	End Function
	
	''' <summary>
	''' Does not check that the code exists, so deleting a missing code changes nothing and raises
	''' nothing from this class.
	''' </summary>
	Public Sub Exclui(ByVal pObjeto As o77Dispositivo)
		
		Dim wSQL As String
		
		wSQL = ""
		
		If mCnx Is Nothing Then
            Err.Raise(1002, "o77CadDispositivo:Exclui",,  ctErr)
		End If
		
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, "o77CadDispositivo:Exclui",,  ctErr)
		End If
		
		With pObjeto
			wSQL = "DELETE FROM CPA_DISPOSITIVO"
			wSQL = wSQL & " WHERE Codigo = %" & .Codigo
		End With
		With CR77Lib.oSQL
			If .CR_Traduz(wSQL, False) Then
				mCnx.Execute(.CR_SQLGerado)
			Else
                Err.Raise(1019, "o77CadDispositivo:Exclui", .CR_MsgErro & vbNewLine & .CR_SQLGerado,  ctErr)
			End If
		End With
		
	End Sub
	
	''' <summary>
	''' Returns MAX(Codigo) + 1; for example, codes 3 and 7 give 8. An empty table gives a null
	''' maximum and thus 1. The initial -1 is returned only if the query yields no row.
	''' </summary>
	Public Function Proximo() As Short
		
		Dim wSQL As String
		Dim wRst As ADODB.Recordset
		
		wSQL = ""
		
		If mCnx Is Nothing Then
            Err.Raise(1002, "o77CadDispositivo:Proximo",,  ctErr)
		End If
		
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, "o77CadDispositivo:Proximo",,  ctErr)
		End If
		
		Proximo = -1
		wSQL = "SELECT MAX(Codigo) as M FROM CPA_DISPOSITIVO"
		With CR77Lib.oSQL
			If .CR_Traduz(wSQL, False) Then
				wRst = mCnx.Execute(.CR_SQLGerado, , 0)
			Else
                Err.Raise(1019, "o77CadDispositivo:Proximo", .CR_MsgErro & vbNewLine & .CR_SQLGerado,  ctErr)
			End If
		End With
		If Not wRst.EOF Then
			' Reads the alias M as "m"; ADO field names are matched without regard to case.
			If VBLibrary.VB6VariantMethods.IsNull6(wRst.Fields("m").Value) Then
				Proximo = 1
			Else
				Proximo = wRst.Fields("m").Value + 1
			End If
		End If
		wRst.Close()
		wRst = Nothing
		
	End Function
	
	
	Private Sub Class_Initialize_VB6()
		
	End Sub
	
	''' <summary>
	''' Only drops the references; the caller's connection is not closed here.
	''' </summary>
	Private Sub Class_Terminate_VB6()
        On Error Resume Next
        mDset = Nothing
        mCnx = Nothing

	End Sub
	''' <summary>
	''' Leaves mTipoBanco undefined, so BDClasse must be set before any query runs.
	''' </summary>
	Public Sub New()
		MyBase.New()
		mDescErro = ""
		mCnx = Nothing
		mDset = Nothing
		mTipoBanco = EBancoSQL.BancoNDefinido
		Class_Initialize_VB6()
	End Sub
	Protected Overrides Sub Finalize()
		Class_Terminate_VB6()
		MyBase.Finalize()
	End Sub
	
	'·········································································
	'· IDispose()
	'·········································································
	Public Overloads Sub Dispose() Implements IDisposable.Dispose
		' SuppressFinalize stops Finalize from running the same cleanup a second time.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
	
	'·········································································
	'· Dispose(boolean) | Libera memória
	'·········································································
	Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
		' disposing is not consulted; both paths run the same cleanup as the finalizer.
		Class_Terminate_VB6()
	End Sub
	
End Class
