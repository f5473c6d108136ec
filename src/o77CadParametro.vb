''' <summary>
''' Loads, looks up and saves parameter rows of the CPA_PARAMETRO table, and reads
''' CPA_PARAMETRO_SIND rows for one Sindicato, through an ADODB connection the caller supplies.
''' BDConexao and BDClasse must be set first: every method that runs SQL raises error 1002 without a
''' connection and 1020 while the database type is still BancoNDefinido. Each query is written with
''' $[...] and % markers and turned into executable SQL by CR77Lib.oSQL.CR_Traduz; if that
''' translation fails, the method raises 1019 with the translator message. Carrega and CarregaSind
''' rebuild a Collection of o77Parametro objects, which is read back through Parametros, Item and
''' Contador. Edita inserts or updates one row after checking its key with BuscaChave.
''' </summary>
Friend Class o77CadParametro
   Implements System.IDisposable
   '==============================================================================
   ' Objeto.....: CadParametro
   ' Objetivo...: Implementa a entidade Cad_Parametro no Banco de Dados, permitindo
   '              Editar
   '              Carregar   Dado - Retorna  Objeto
   '                         Geral  Mostra   Tela, por Coleção
   '              Referências          - R77Tools
   '              Classe de erros      - Erro
   '              Serviços de Terminal - Terminal
   ' Data.......: 11/12/1999
   '==============================================================================
   ' Atribui o Erro
   Const ctObj = "o77CadParametro:"
   ''' <summary>
   ''' Passed in the HelpFile position of every Err.Raise below, while ctObj plus the method name
   ''' forms the Source, e.g. "o77CadParametro:Edita".
   ''' </summary>
   Const ctErr = "HUMANUS"
   ' Retorno de Erro
   Private mCodErro As Integer
   Private mDescErro As String
   Private mTipoErro As Short
   ' Objeto Conexão
   Private mCnx As ADODB.Connection
   ' Objeto Busca 1
   Private mDset As ADODB.Recordset
   ' Objeto Coleção
   Private mParametros As Collection
   ' Informação do SET
   Private mOrdemSet As Short
   ' Tipo de Banco de Dados
   Private mTipoBanco As Short
   '==============================================================================
   ' Define  Objeto  de Conexão
   '==============================================================================
   Public WriteOnly Property BDConexao() As ADODB.Connection
      Set(ByVal NewValue As ADODB.Connection)
         mCnx = New ADODB.Connection
         ' The net result is a reference to the caller's connection; this class never opens or
         ' closes it, only executes on it and drops the reference at termination.
         mCnx = NewValue
      End Set
   End Property
   '==============================================================================
   ' Define Tipo de Banco de Dados
   '==============================================================================
   Public WriteOnly Property BDClasse() As Short
      Set(ByVal NewValue As Short)
         ' Every method compares this with EBancoSQL.BancoNDefinido, the value New assigns, before
         ' it runs SQL; other values are not inspected here.
         mTipoBanco = NewValue
      End Set
   End Property
   '==============================================================================
   ' Busca no Banco de Dados
   '==============================================================================
   Public Function BuscaParametro(ByVal pNroParam As Short) As String
    Dim mSql As String
    ' This local recordset shadows the mDset field, so the lookup leaves the field alone.
    Dim mDset As ADODB.Recordset

    mSql = ""

    '++
    If mCnx Is Nothing Then
        ' Err.Raise throws, so the method stops here when no connection was set.
        Err.Raise(1002, ctObj & "BuscaParametro", , ctErr, vbNullString)
    End If
    If mTipoBanco = EBancoSQL.BancoNDefinido Then
        Err.Raise(1020, ctObj & "BuscaParametro", , ctErr, vbNullString)
    End If
    Err.Clear()

    BuscaParametro = ""

    mSql = "SELECT * FROM CPA_PARAMETRO"
    ' Only the company 000 row is read; the company-specific rows that Carrega can return are not
    ' consulted here.
    mSql = mSql & " WHERE CodEmpresa = $[000]"
    ' pNroParam goes into the % marker as its decimal text, e.g. 12 gives "%12".
    mSql = mSql & " AND Codigo = %" & CStr(pNroParam)
    With CR77Lib.oSQL
        If .CR_Traduz(mSql, False) Then
            mDset = mCnx.Execute(.CR_SQLGerado, , 0)
        Else
            Err.Raise(1019, ctObj & "BuscaParametro", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr, vbNullString)
        End If
    End With
    ' With no matching row the result stays "", so callers cannot tell a missing parameter from
    ' one stored empty; the "" prefix makes the field value a String.
    If Not mDset.EOF Then BuscaParametro = "" & mDset.Fields("Valor").Value
    mDset.Close()
    mDset = Nothing
End Function
   '==============================================================================
   '==============================================================================
   Public WriteOnly Property OrdemSet() As Short
      Set(ByVal NewValue As Short)
         mOrdemSet = NewValue
      End Set
   End Property
   '==============================================================================
   ' Retorna uma COLEÇÃO
   '==============================================================================
   Public ReadOnly Property Parametros() As Collection
      Get
         Parametros = mParametros
      End Get
   End Property
   '==============================================================================
   '==============================================================================
   Default Public ReadOnly Property Item(ByVal pIndice As Short) As o77Parametro
      Get
         ' VB Collection indices start at 1, so valid pIndice values run from 1 to Contador; any
         ' other value raises from Collection.Item.
         Item = mParametros.Item(pIndice)
      End Get
   End Property
   Public ReadOnly Property Contador() As Short
      Get
         Contador = mParametros.Count
      End Get
   End Property
   '==============================================================================
   ' Carrega a tabela CPA_PARAMETRO
   '==============================================================================
   Public Sub Carrega(ByVal pCodEmpresa As String, ByVal pCodigo As Short)
    Dim mObj As o77Parametro
    Dim mSql As String

    mSql = ""

    '++
    If mCnx Is Nothing Then
        Err.Raise(1002, ctObj & "Carrega", , ctErr, vbNullString)
    End If
    If mTipoBanco = EBancoSQL.BancoNDefinido Then
        Err.Raise(1020, ctObj & "Carrega", , ctErr, vbNullString)
    End If
    ' Uses the mDset field, not a local; the fresh Recordset is discarded once Execute assigns its
    ' result.
    mDset = Nothing
    mDset = New ADODB.Recordset
    If Not mParametros Is Nothing Then
        mParametros = Nothing
    End If
    ' Each call starts an empty collection, so the results of an earlier Carrega or CarregaSind
    ' are dropped rather than merged.
    mParametros = New Collection
    Err.Clear()
    '++
    mSql = "SELECT * FROM CPA_PARAMETRO"
    ' For company 000 only its own rows are read; for any other company both the 000 defaults and
    ' that company's rows are returned, so one code may appear twice.
    If pCodEmpresa = "000" Then
        mSql = mSql & " WHERE CodEmpresa = $[" & pCodEmpresa & "]"
    Else
        mSql = mSql & " WHERE (CodEmpresa = $[000]"
        mSql = mSql & " or CodEmpresa = $[" & pCodEmpresa & "])"
    End If
    ' A pCodigo of 0 or below loads every code; a positive value restricts the load to that single
    ' code.
    If pCodigo > 0 Then
        mSql = mSql & " AND Codigo = %" & CStr(pCodigo)
    End If
    ' Rows come grouped by code and, within one code, sorted by CodEmpresa, so the order of the
    ' 000 row and the company row follows the database's comparison of those values.
    mSql = mSql & " ORDER BY CODIGO, CodEmpresa"
    With CR77Lib.oSQL
        If .CR_Traduz(mSql, False) Then
            mDset = mCnx.Execute(.CR_SQLGerado, , 0)
        Else
            Err.Raise(1019, ctObj & "Carrega", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr, vbNullString)
        End If
    End With
    While Not mDset.EOF
        mObj = New o77Parametro
        With mObj
            .CodEmpresa = "" & mDset.Fields("CodEmpresa").Value
            ' Prefixing "0" yields text such as "015" for code 15, or "0" when the field is null,
            ' before it is assigned to Codigo.
            .Codigo = 0 & mDset.Fields("Codigo").Value
            .Descricao = "" & mDset.Fields("Descricao").Value
            .Valor = "" & mDset.Fields("Valor").Value
        End With
        ' Added without a key, so Item access is only by position, in query order.
        mParametros.Add(mObj)
        mDset.MoveNext()
        VBLibrary.VB6Methods.DoEvents6()
    End While
    mDset.Close()
    mDset = Nothing
End Sub
   '==============================================================================
   ' Carrega a tabela CPA_PARAMETRO_SIND
   '         Armazena os dados como se fosse o padrao de empresa 000 .
   '==============================================================================
   Public Sub CarregaSind(ByVal pSind As String)
    Dim mObj As o77Parametro
    Dim mSql As String

    mSql = ""

    '++
    If mCnx Is Nothing Then
        Err.Raise(1002, ctObj & "CarregaSind", , ctErr, vbNullString)
    End If
    If mTipoBanco = EBancoSQL.BancoNDefinido Then
        Err.Raise(1020, ctObj & "CarregaSind", , ctErr, vbNullString)
    End If
    mDset = Nothing
    mDset = New ADODB.Recordset
    If Not mParametros Is Nothing Then
        mParametros = Nothing
    End If
    ' Like Carrega, this replaces any earlier collection instead of adding to it.
    mParametros = New Collection
    Err.Clear()
    '++
    mSql = "SELECT * FROM CPA_PARAMETRO_SIND WHERE Sindicato = $[" & pSind & "]"
    With CR77Lib.oSQL
        If .CR_Traduz(mSql, False) Then
            mDset = mCnx.Execute(.CR_SQLGerado, , 0)
        Else
            Err.Raise(1019, ctObj & "CarregaSind", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr, vbNullString)
        End If
    End With
    ' No ORDER BY is used here, so the collection follows whatever order the database returns.
    While Not mDset.EOF
        mObj = New o77Parametro
        With mObj
            ' Every Sindicato row is stored as company 000 with an empty description, so callers
            ' read it like the defaults Carrega returns for company 000.
            .CodEmpresa = "000"
            .Codigo = 0 & mDset.Fields("Codigo").Value
            .Descricao = ""
            .Valor = "" & mDset.Fields("Valor").Value
        End With
        mParametros.Add(mObj)
        mDset.MoveNext()
        VBLibrary.VB6Methods.DoEvents6()
    End While
    mDset.Close()
    mDset = Nothing
End Sub
   '==============================================================================
   ' Editar
   '==============================================================================
   Public Sub Edita(ByVal pObjeto As o77Parametro)
    Dim mSql As String
    mSql = ""

    '++
    If mCnx Is Nothing Then
        Err.Raise(1002, ctObj & "Edita", , ctErr, vbNullString)
    End If
    If mTipoBanco = EBancoSQL.BancoNDefinido Then
        Err.Raise(1020, ctObj & "Edita", , ctErr, vbNullString)
    End If
    ' Whether the (CodEmpresa, Codigo) key exists decides the statement: no row means an INSERT of
    ' all four columns, an existing row means an UPDATE of Descricao and Valor only, leaving the
    ' key unchanged.
    If Not BuscaChave(pObjeto.CodEmpresa, pObjeto.Codigo) Then
        mSql = "INSERT INTO CPA_PARAMETRO("
        mSql = mSql & "CodEmpresa,"
        mSql = mSql & "Codigo,"
        mSql = mSql & "Descricao,"
        mSql = mSql & "Valor)"
        mSql = mSql & " VALUES ("
        With pObjeto
            mSql = mSql & "$[" & .CodEmpresa & "],"
            mSql = mSql & "%" & CStr(.Codigo) & ","
            mSql = mSql & "$[" & .Descricao & "],"
            mSql = mSql & "$[" & .Valor & "])"
        End With
    Else
        With pObjeto
            mSql = "UPDATE CPA_PARAMETRO SET "
            mSql = mSql & "Descricao = $[" & .Descricao & "],"
            mSql = mSql & "Valor = $[" & .Valor & "]"
            mSql = mSql & " WHERE CodEmpresa = $[" & .CodEmpresa & "]"
            mSql = mSql & " AND Codigo = %" & CStr(.Codigo)
        End With
    End If
    With CR77Lib.oSQL
        If .CR_Traduz(mSql, False) Then
            ' Runs without reading a result; success is assumed unless Execute itself raises.
            mCnx.Execute(.CR_SQLGerado)
        Else
            Err.Raise(1019, ctObj & "Edita", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr, vbNullString)
        End If
    End With
End Sub
   '==============================================================================
   ' BuscaChave
   '==============================================================================
   Private Function BuscaChave(ByVal pCodEmpresa As String, ByVal pCodigo As Short) As Boolean
    Dim mSql As String
    Dim mDset As ADODB.Recordset

    mSql = ""

    '++
    If mCnx Is Nothing Then
        Err.Raise(1002, ctObj & "BuscaChave", , ctErr, vbNullString)
    End If
    If mTipoBanco = EBancoSQL.BancoNDefinido Then
        Err.Raise(1020, ctObj & "BuscaChave", , ctErr, vbNullString)
    End If
    mSql = "SELECT * FROM CPA_PARAMETRO"
    ' Uses the same key as Edita, so a row counts as existing only for this exact company, with no
    ' fallback to 000.
    mSql = mSql & " WHERE CodEmpresa = $[" & pCodEmpresa & "]"
    mSql = mSql & " AND Codigo = %" & CStr(pCodigo)
    With CR77Lib.oSQL
        If .CR_Traduz(mSql, False) Then
            mDset = mCnx.Execute(.CR_SQLGerado, , 0)
        Else
            Err.Raise(1019, ctObj & "BuscaChave", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr, vbNullString)
        End If
    End With
    ' Any matching row gives True; more than one match is not distinguished.
    If mDset.EOF Then
        BuscaChave = False
    Else
        BuscaChave = True
    End If
    mDset.Close()
    mDset = Nothing
End Function

   '==============================================================================
   ' INICIALIZA ERRO
   '==============================================================================
   Private Sub Class_Initialize_VB6()
   End Sub
   '==============================================================================
   ' TERMINA CLASSE - FINALIZAÇÃO
   '==============================================================================
   Private Sub Class_Terminate_VB6()
      ' Errors during release are ignored so termination always completes.
      On Error Resume Next
      mDset = Nothing
      ' Drops this object's reference to the connection without calling Close on it.
      mCnx = Nothing
   End Sub
   '==============================================================================
   Public Sub New()
      MyBase.New()
      ' Inicialização Obrigatória
      mDescErro = ""
      mCnx = Nothing
      mDset = Nothing
      ' Starts undefined, so every SQL method raises 1020 until BDClasse is set.
      mTipoBanco = EBancoSQL.BancoNDefinido
      Class_Initialize_VB6()
   End Sub

   Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
      Dispose(True)
      GC.SuppressFinalize(Me)
   End Sub

   Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
      ' Runs the release whether disposing is True or False.
      Class_Terminate_VB6()
   End Sub
End Class
