Option Strict Off
Option Explicit On

Imports ADODB

''' <summary>
''' Keeps the REPEMPR002 employee table, keyed by IFUNC, with PIS and NOME. Every statement goes
''' through CR77Lib.oSQL.CR_Traduz before it runs on mCnx.
''' </summary>
Friend Class o77CadEmpregado
	Implements System.IDisposable
	
	' Classe CadEmpregados:
	' Descricao/Funcao:
	'   Manipulacao_da_Tabelas de Empregados
	' Principais propriedades:
	'   Todas fornecidas atraves da colecao mEmpregados
	' Principais metodos:
	' Carrega=Carrega conjunto de objetos
	' Inclui=Inclui Empregado
	' Edita=Edita Empregado
	' Exclui=Exclui Empregado
	
	'Definicao de constantes
	Private Const ctObj As String = "o77CadEmpregado:"
	Private Const ctErr As String = "HUMANUS"
	
	'Variaveis Locais para guardar os valores das propriedades
	Private mCnx As Connection = Nothing
	Private mDset As Recordset = Nothing
	Private mEmpregados As Collection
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
	
	Public ReadOnly Property Empregados() As Collection
		Get
			Empregados = mEmpregados
		End Get
	End Property
	
	Default Public ReadOnly Property Item(ByVal pIndice As Short) As o77Empregado
		Get
			Item = mEmpregados.Item(pIndice)
		End Get
	End Property
	
	Public ReadOnly Property Contador() As Short
		Get
			Contador = mEmpregados.Count
		End Get
	End Property
	
	'Duplica apostrofos para uso em literais SQL
	Private Function TrataAspas(ByVal pValor As String) As String
		' Doubles each apostrophe so a name such as D'Avila becomes D''Avila and stays inside one
		' SQL literal.
		TrataAspas = Replace(pValor, "'", "''")
	End Function
	
	''' <summary>
	''' An empty pIdent loads every employee. Any other value loads only that ifunc. With no rows,
	''' mEmpregados stays Nothing rather than an empty collection.
	''' </summary>
	Public Sub Carrega(ByRef pIdent As String)
		
		'Declaracao de Variaveis:
		Dim xEmpregado As o77Empregado
		Dim xSQL As String
		
		'Checa  conexao passada
		If mCnx Is Nothing Then
			Err.Raise(1002, "o77CadEmpregado:Carrega", , ctErr)
		End If
		'Checa o tipo de  banco
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
			Err.Raise(1020, "o77CadEmpregado:Carrega", , ctErr)
		End If
		
		'Destroi conjunto
		mDset = Nothing
		mDset = New Recordset
		'Destroi objetos da colecao
		If Not mEmpregados Is Nothing Then
			mEmpregados = Nothing
		End If
		'Trata erro
		Err.Clear()
		
		'Monta o SQL
		xSQL = "SELECT * FROM " & Owner & "REPEMPR002 "
		
		If pIdent <> "" Then
			xSQL = xSQL & " where ifunc = '" & TrataAspas(pIdent) & "'"
		End If
		
		' Order by is appended after the optional where clause, so it has to remain the last part
		' of the statement.
		xSQL = xSQL & " Order by Nome"
		
		'Obtem conjunto, traduzindo via CRSQL
		With CR77Lib.oSQL
			If .CR_Traduz(xSQL, True) Then
				mDset = mCnx.Execute(.CR_SQLGerado, , 0)
			Else
				Err.Raise(1019, "o77CadEmpregado:Carrega", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
			End If
		End With
		
		'Preenche coleção
		If Not mDset.EOF Then
			mEmpregados = New Collection
			Do While Not mDset.EOF
				xEmpregado = New o77Empregado
				With xEmpregado
					' Concatenating with "" turns a Null field into an empty string, so the
					' properties never receive DBNull.
					.IFUNC = "" & mDset.Fields("IFUNC").Value
					.PIS = "" & mDset.Fields("PIS").Value
					.NOME = "" & mDset.Fields("Nome").Value
				End With
				mEmpregados.Add(xEmpregado)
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
	''' Calling Inclui with an IFUNC that already exists updates PIS and NOME through Edita instead
	''' of inserting a second row.
	''' </summary>
	Public Sub Inclui(ByVal pObjeto As o77Empregado)
		
		Dim xSQL As String
		
		'Checa  conexao passada
		If mCnx Is Nothing Then
			Err.Raise(1002, "o77CadEmpregado:Inclui", , ctErr)
		End If
		'Checa o tipo de  banco
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
			Err.Raise(1020, "o77CadEmpregado:Inclui", , ctErr)
		End If
		
		If BuscaChave(VBLibrary.VB6SpecialMethods.ByVal6(Of String)(pObjeto.IFUNC)) Then
			Call Edita(pObjeto)
		Else
			'Monta o SQL
			xSQL = "INSERT INTO " & Owner & "REPEMPR002("
			xSQL = xSQL & "IFUNC,"
			xSQL = xSQL & "PIS,"
			xSQL = xSQL & "NOME)"
			xSQL = xSQL & " VALUES ("
			
			With pObjeto
				xSQL = xSQL & "'" & TrataAspas(.IFUNC) & "',"
				xSQL = xSQL & "'" & TrataAspas(.PIS) & "',"
				xSQL = xSQL & "'" & TrataAspas(.NOME) & "')"
			End With
			
			'Insere na base, traduzindo via CRSQL
			With CR77Lib.oSQL
				If .CR_Traduz(xSQL, True) Then
					mCnx.Execute((.CR_SQLGerado), , -1)
				Else
					Err.Raise(1019, "o77CadEmpregado:Inclui", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
				End If
			End With
		End If
	End Sub
	
	''' <summary>
	''' Does nothing, and raises nothing, when no row has this IFUNC. IFUNC itself is never changed.
	''' </summary>
	Public Sub Edita(ByVal pObjeto As o77Empregado)
		
		Dim xSQL As String
		
		'Checa  conexao passada
		If mCnx Is Nothing Then
			Err.Raise(1002, "o77CadEmpregado:Edita", , ctErr)
		End If
		'Checa o tipo de  banco
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
			Err.Raise(1020, "o77CadEmpregado:Edita", , ctErr)
		End If
		
		
		If BuscaChave(VBLibrary.VB6SpecialMethods.ByVal6(Of String)(pObjeto.IFUNC)) Then
			'Monta o SQL
			With pObjeto
				xSQL = "UPDATE  " & Owner & "REPEMPR002 SET "
				xSQL = xSQL & "PIS ='" & TrataAspas(.PIS) & "',"
				xSQL = xSQL & "NOME ='" & TrataAspas(.NOME) & "'"
				xSQL = xSQL & " where IFUNC ='" & TrataAspas(.IFUNC) & "'"
			End With
			
			'Edita no banco, traduzindo via CRSQL
			With CR77Lib.oSQL
				If .CR_Traduz(xSQL, True) Then
					mCnx.Execute((.CR_SQLGerado), , -1)
				Else
					Err.Raise(1019, "o77CadEmpregado:Edita", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
				End If
			End With
		End If
		
	End Sub
	
	''' <summary>
	''' True when a row with this ifunc exists. It uses its own recordset, so mDset and the loaded
	''' collection are untouched.
	''' </summary>
	Private Function BuscaChave(ByRef pIdent As String) As Boolean
		
		Dim xSQL As String
		Dim xDset As Recordset
		
		'Checa  conexao passada
		If mCnx Is Nothing Then
			Err.Raise(1002, "o77CadEmpregado:BuscaChave", , ctErr)
		End If
		'Checa o tipo de  banco
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
			Err.Raise(1020, "o77CadEmpregado:BuscaChave", , ctErr)
		End If
		
		
		'Monta o SQL
		xSQL = "SELECT * FROM " & Owner & "REPEMPR002 where ifunc = '" & TrataAspas(pIdent) & "'"
		
		'Obtem conjunto, traduzindo via CRSQL
		With CR77Lib.oSQL
			If .CR_Traduz(xSQL, True) Then
				xDset = mCnx.Execute(.CR_SQLGerado, , 0)
			Else
				Err.Raise(1019, "o77CadEmpregado:BuscaChave", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
			End If
		End With
		
		'Testa EOF
		If xDset.EOF Then
			BuscaChave = False
		Else
			BuscaChave = True
		End If
		
		'Destroi o objeto
		xDset.Close()
		xDset = Nothing
		
	End Function
	
	''' <summary>
	''' Only IFUNC is used to pick the row. The loaded collection is not refreshed, so call Carrega
	''' again to see the change.
	''' </summary>
	Public Sub Exclui(ByVal pObjeto As o77Empregado)
		
		Dim xSQL As String
		
		'Checa  conexao passada
		If mCnx Is Nothing Then
			Err.Raise(1002, "o77CadEmpregado:Exclui", , ctErr)
		End If
		'Checa o tipo de  banco
		If mTipoBanco = EBancoSQL.BancoNDefinido Then
			Err.Raise(1020, "o77CadEmpregado:Exclui", , ctErr)
		End If
		
		With pObjeto
			'Monta o SQL
			xSQL = "DELETE FROM " & Owner & "REPEMPR002 where IFUNC ='" & TrataAspas(.IFUNC) & "'"
		End With
		
		'Exclui do banco, traduzindo via CRSQL
		With CR77Lib.oSQL
			If .CR_Traduz(xSQL, True) Then
				mCnx.Execute((.CR_SQLGerado), , -1)
			Else
				Err.Raise(1019, "o77CadEmpregado:Exclui", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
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
