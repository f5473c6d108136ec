Option Strict Off
Option Explicit On

Imports ADODB

''' <summary>
''' Keeps the CP_NB table, one row of settings per clock terminal keyed by END_IP. Every statement
''' goes through CR77Lib.oSQL.CR_Traduz before it runs on mCnx.
''' </summary>
Friend Class o77CadCP_NB
	Implements System.IDisposable
	
	' Classe CadCP_NBs:
	' Descricao/Funcao:
	'   Manipulacao_da_Tabelas de CP_NBs
	' Principais propriedades:
	'   Todas fornecidas atraves da colecao mCP_NBs
	' Principais metodos:
	' Carrega=Carrega conjunto de objetos
	' Inclui=Inclui Cp_NBo
	' Edita=Edita Cp_NBo
	' Exclui=Exclui Cp_NBo
	
	'Definicao de constantes
	Private Const ctObj As String = "o77CadCP_NB:"
	Private Const ctErr As String = "HUMANUS"
	
	'Variaveis Locais para guardar os valores das propriedades
	Private mCnx As Connection = Nothing
	Private mDset As Recordset = Nothing
	Private mCP_NBs As Collection
	Private mOrdemSet As Short
	''' <summary>
	''' -1 means no database type has been given. Every method raises 1020 until BDClasse is set.
	''' </summary>
	Private mTipoBanco As Short = -1
	
	
	Public WriteOnly Property BDConexao() As Connection
		Set(ByVal Value As Connection)
			mCnx = New Connection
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
	
	Public ReadOnly Property CP_NBs() As Collection
		Get
			CP_NBs = mCP_NBs
		End Get
	End Property
	
	Default Public ReadOnly Property Item(ByVal pIndice As Short) As o77CP_NB
		Get
			Item = mCP_NBs.Item(pIndice)
		End Get
	End Property
	
	Public ReadOnly Property Contador() As Short
		Get
			Contador = mCP_NBs.Count
		End Get
	End Property
	
	'Duplica apostrofos para uso em literais SQL
	Private Function TrataAspas(ByVal pValor As String) As String
		' Doubles each apostrophe so the value stays inside one SQL literal, for example O'Brien
		' becomes O''Brien. Use it only for values placed between single quotes.
		TrataAspas = Replace(pValor, "'", "''")
	End Function
	
	''' <summary>
	''' An empty pEndIP loads every terminal. Any other value loads only the row with that end_ip.
	''' The previous collection is dropped first, so after a failed load CP_NBs is Nothing.
	''' </summary>
	Public Sub Carrega(ByRef pEndIP As String)
		
		'Declaracao de Variaveis:
		Dim xCP_NB As o77CP_NB
		Dim xSQL As String
		
		'Checa  conexao passada
		If mCnx Is Nothing Then
			Err.Raise(1002, "o77CadCP_NB:Carrega", , ctErr)
		End If
		'Checa o tipo de  banco
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
			Err.Raise(1020, "o77CadCP_NB:Carrega", , ctErr)
		End If
		
		'Destroi conjunto
		mDset = Nothing
		mDset = New Recordset
		'Destroi objetos da colecao
		If Not mCP_NBs Is Nothing Then
			mCP_NBs = Nothing
		End If
		'Trata erro
		Err.Clear()
		
		'Monta o SQL
		xSQL = "SELECT * FROM " & Owner & "CP_NB "
		
		If pEndIP <> "" Then
			xSQL = xSQL & " where end_ip = '" & TrataAspas(pEndIP) & "'"
		End If
		
		'Obtem conjunto, traduzindo via CRSQL
		With CR77Lib.oSQL
			' When translation fails, error 1019 carries the translator message and the generated
			' SQL in its description.
			If .CR_Traduz(xSQL, True) Then
				mDset = mCnx.Execute(.CR_SQLGerado, , 0)
			Else
				Err.Raise(1019, "o77CadCP_NB:Carrega", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
			End If
		End With
		
		'Preenche coleção
		If Not mDset.EOF Then
			mCP_NBs = New Collection
			Do While Not mDset.EOF
				xCP_NB = New o77CP_NB
				With xCP_NB
					' Concatenating with "" turns a Null field into an empty string, so the
					' properties never receive DBNull.
					.END_IP = "" & mDset.Fields("END_IP").Value
					.BLUEB = "" & mDset.Fields("BLUEB").Value
					.CODIN = "" & mDset.Fields("CODIN").Value
					.ST = "" & mDset.Fields("ST").Value
					.CC = "" & mDset.Fields("CC").Value
					.TIPO_CC = "" & mDset.Fields("TIPO_CC").Value
					.ACAO = "" & mDset.Fields("ACAO").Value
				End With
				mCP_NBs.Add(xCP_NB)
				mDset.MoveNext()
				'DoEvents
				VBLibrary.VB6Methods.DoEvents6()
			Loop 
		End If
		'Destroi ponteiro de arquivos
		mDset.Close()
		mDset = Nothing
		
	End Sub
	
	''' <summary>
	''' No key lookup is made before the insert. All seven columns are written as quoted strings.
	''' </summary>
	Public Sub Inclui(ByVal pObjeto As o77CP_NB)
		
		Dim xSQL As String
		
		'Checa  conexao passada
		If mCnx Is Nothing Then
			Err.Raise(1002, "o77CadCP_NB:Inclui", , ctErr)
		End If
		'Checa o tipo de  banco
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
			Err.Raise(1020, "o77CadCP_NB:Inclui", , ctErr)
		End If
		
		'Monta o SQL
		xSQL = "INSERT INTO " & Owner & "CP_NB("
		xSQL = xSQL & "END_IP,"
		xSQL = xSQL & "BLUEB,"
		xSQL = xSQL & "CODIN,"
		xSQL = xSQL & "ST,"
		xSQL = xSQL & "CC,"
		xSQL = xSQL & "TIPO_CC,"
		xSQL = xSQL & "ACAO)"
		xSQL = xSQL & " VALUES ("
		
		With pObjeto
			xSQL = xSQL & "'" & TrataAspas(.END_IP) & "',"
			xSQL = xSQL & "'" & TrataAspas(.BLUEB) & "',"
			xSQL = xSQL & "'" & TrataAspas(.CODIN) & "',"
			xSQL = xSQL & "'" & TrataAspas(.ST) & "',"
			xSQL = xSQL & "'" & TrataAspas(.CC) & "',"
			xSQL = xSQL & "'" & TrataAspas(.TIPO_CC) & "',"
			xSQL = xSQL & "'" & TrataAspas(.ACAO) & "')"
		End With
		
		'Insere na base, traduzindo via CRSQL
		With CR77Lib.oSQL
			If .CR_Traduz(xSQL, True) Then
				mCnx.Execute((.CR_SQLGerado), , -1)
			Else
				Err.Raise(1019, "o77CadCP_NB:Inclui", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
			End If
		End With
		
	End Sub
	
	''' <summary>
	''' END_IP appears only in the WHERE clause, so a terminal's IP cannot change here. That needs
	''' Exclui followed by Inclui. When no row matches, nothing is updated and no error is raised.
	''' </summary>
	Public Sub Edita(ByVal pObjeto As o77CP_NB)
		
		Dim xSQL As String
		
		'Checa  conexao passada
		If mCnx Is Nothing Then
			Err.Raise(1002, "o77CadCP_NB:Edita", , ctErr)
		End If
		'Checa o tipo de  banco
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
			Err.Raise(1020, "o77CadCP_NB:Edita", , ctErr)
		End If
		
		
		'Monta o SQL
		With pObjeto
			xSQL = "UPDATE " & Owner & "CP_NB SET "
			xSQL = xSQL & "BLUEB ='" & TrataAspas(.BLUEB) & "',"
			xSQL = xSQL & "CODIN ='" & TrataAspas(.CODIN) & "',"
			xSQL = xSQL & "ST ='" & TrataAspas(.ST) & "',"
			xSQL = xSQL & "CC ='" & TrataAspas(.CC) & "',"
			xSQL = xSQL & "TIPO_CC ='" & TrataAspas(.TIPO_CC) & "',"
			xSQL = xSQL & "ACAO ='" & TrataAspas(.ACAO) & "'"
			xSQL = xSQL & " Where END_IP ='" & TrataAspas(.END_IP) & "'"
		End With
		
		'Edita no banco, traduzindo via CRSQL
		With CR77Lib.oSQL
			If .CR_Traduz(xSQL, True) Then
				mCnx.Execute((.CR_SQLGerado), , -1)
			Else
				Err.Raise(1019, "o77CadCP_NB:Edita", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
			End If
		End With
		
	End Sub
	
	''' <summary>
	''' True when CP_NB holds any row at all, whatever its IP. It uses its own recordset, so mDset
	''' and the loaded collection are untouched.
	''' </summary>
	Private Function BuscaChave() As Boolean
		
		Dim xSQL As String
		Dim xDset As Recordset
		
		'Checa  conexao passada
		If mCnx Is Nothing Then
			Err.Raise(1002, "o77CadCP_NB:BuscaChave", , ctErr)
		End If
		'Checa o tipo de  banco
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
			Err.Raise(1020, "o77CadCP_NB:BuscaChave", , ctErr)
		End If
		
		
		'Monta o SQL
		xSQL = "SELECT * FROM CP_NB"
		
		'Obtem conjunto, traduzindo via CRSQL
		With CR77Lib.oSQL
			If .CR_Traduz(xSQL, False) Then
				xDset = mCnx.Execute(.CR_SQLGerado, , 0)
			Else
				Err.Raise(1019, "o77CadCP_NB:BuscaChave", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
			End If
		End With
		
		'Testa EOF
		If xDset.EOF Then
			BuscaChave = False
		Else
			BuscaChave = True
		End If
		
		'Destroi o objeto
		xDset = Nothing
		
	End Function
	
	''' <summary>
	''' Only END_IP is used to pick the row. The loaded collection is not refreshed, so call Carrega
	''' again to see the change.
	''' </summary>
	Public Sub Exclui(ByVal pObjeto As o77CP_NB)
		
		Dim xSQL As String
		
		'Checa  conexao passada
		If mCnx Is Nothing Then
			Err.Raise(1002, "o77CadCP_NB:Exclui", , ctErr)
		End If
		'Checa o tipo de  banco
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
			Err.Raise(1020, "o77CadCP_NB:Exclui", , ctErr)
		End If
		
		
		With pObjeto
			'Monta o SQL
			xSQL = "DELETE FROM " & Owner & "CP_NB "
			xSQL = xSQL & " Where END_IP ='" & TrataAspas(.END_IP) & "'"
		End With
		
		'Exclui do banco, traduzindo via CRSQL
		With CR77Lib.oSQL
			If .CR_Traduz(xSQL, True) Then
				mCnx.Execute((.CR_SQLGerado), , -1)
			Else
				Err.Raise(1019, "o77CadCP_NB:Exclui", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
			End If
		End With
		
	End Sub
	
	
	Private Sub Class_Initialize_VB6()
	End Sub
	
	
	''' <summary>
	''' The connection is only released, not closed. On Error Resume Next keeps teardown from
	''' raising when it runs from Finalize.
	''' </summary>
	Private Sub Class_Terminate_VB6()
		On Error Resume Next
		'*****************************************
		'Tratamento finalizacao de propriedades
		'*****************************************
		'Destroi objetos
		mDset = Nothing
		mCnx = Nothing
	End Sub
	
	Public Sub New()
		MyBase.New()
		Class_Initialize_VB6()
	End Sub
	Protected Overrides Sub Finalize()
		Class_Terminate_VB6()
		MyBase.Finalize()
	End Sub
	Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
	''' <summary>
	''' Dispose and Finalize both end here. Repeating it is harmless because it only sets fields to
	''' Nothing.
	''' </summary>
	Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
		Class_Terminate_VB6()
	End Sub
End Class
