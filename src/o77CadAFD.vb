''' <summary>
''' Reads and writes REPAFD001 rows as o77AFD003 objects; BDConexao and BDClasse must be set before any
''' database method, which otherwise raises 1002 or 1020.
''' </summary>
Friend Class o77CadAFD
    Implements IDisposable
    '-------------------------------------------------------------------------------
    Private Const ctObj As String = "o77CadAFD:"
    Private Const ctErr As String = "MITADEX"
    '-------------------------------------------------------------------------------
    ' Objetos Internos
    '-------------------------------------------------------------------------------
    Private mCnx As ADODB.Connection
    Private mDset As ADODB.Recordset
    Private mAFDS As Microsoft.VisualBasic.Collection
    Private mOrdemSet As Short
    Private mTipoBanco As Short
    '-------------------------------------------------------------------------------
    Public WriteOnly Property BDConexao() As ADODB.Connection
        Set(ByVal Value As ADODB.Connection)
            mCnx = New ADODB.ConnectionClass()
            '
            mCnx = Value
        End Set
    End Property
    '
    Public WriteOnly Property BDClasse() As Short
        Set(ByVal Value As Short)
            mTipoBanco = Value
        End Set
    End Property
    '
    Public WriteOnly Property OrdemSet() As Short
        Set(ByVal Value As Short)
            mOrdemSet = Value
        End Set
    End Property
    '
    Public ReadOnly Property AFDS() As Collection
        Get
            AFDS = mAFDS
        End Get
    End Property
    '
    Default Public ReadOnly Property Item(ByVal pIndice As Short) As o77AFD003
        Get
            ' Microsoft.VisualBasic.Collection counts from 1; an index outside 1 to Contador
            ' raises an error.
            Item = mAFDS.Item(pIndice)
        End Get
    End Property
    '
    Public ReadOnly Property Contador() As Short
        Get
            ' Past 32767 items the count no longer fits in a Short and CShort raises an overflow.
            Contador = CShort(mAFDS.Count())
        End Get
    End Property
    '
    Public Sub Carrega()
        '
        ' Rotina que efetua a carga de um conjunto de objetos no recordset
        'onde        cnx - objeto Connection de conexao ja aberto
        '
        ' retorna    mAFDS - Colecao de objetos
        '
        '-------------------------------------------------------------------------------
        ' * Data - declara as variaveis de Trabalho
        '-------------------------------------------------------------------------------
        Dim obj As o77AFD003
        Dim strSQL As String = ""
        '
        If (mCnx Is Nothing ) Then
            ' Error 1002 is raised while no connection is held, as after construction or Dispose.
            Err.Raise(1002, "o77CadAFD:Carrega", Nothing, ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, "o77CadAFD:Carrega", Nothing, ctErr)
        End If
        '
        mDset = Nothing
        mDset = New ADODB.Recordset()
        '
        If Not (mAFDS Is Nothing ) Then
            ' The collection is replaced on every call, so calling Carrega twice does not double
            ' the items.
            mAFDS = Nothing
        End If
        '
        mAFDS = New Microsoft.VisualBasic.Collection()
        '
        Err.Clear()
        '
        '-------------------------------------------------------------------------------
        ' * SQL - montagem do SQL
        '-------------------------------------------------------------------------------
        strSQL = "SELECT * FROM REPAFD001"
        '
        With oSQL
            ' Only the statement text produced by CR_Traduz is executed; when it reports failure,
            ' error 1019 carries CR_MsgErro and that text.
            If .CR_Traduz(strSQL, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, "o77CadAFD:Carrega", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        While mDset.EOF = False
            obj = New o77AFD003()
            '
            'INICIO MODIFICACOES
            With obj
                ' Prefixing "" turns a Null column into an empty string, so the properties never
                ' receive DBNull.
                .END_IP = "" & mDset.Fields("END_IP").Value
                .REP = "" & mDset.Fields("REP").Value
                .NSR = "" & mDset.Fields("NSR").Value
                .TIPO_REG = "" & mDset.Fields("TIPO_REG").Value
                .STATUS = "" & mDset.Fields("STATUS").Value
                .INFORM = "" & mDset.Fields("INFORM").Value
            End With
            'FIM MODIFICACOES
            '
            ' Acrescenta objeto na coleção
            '
            mAFDS.Add(obj)
            '
            mDset.MoveNext()
            VBLibrary.VB6Methods.DoEvents6()
        End While
        '
        mDset.Close()
        ' The recordset is closed and dropped after the load; only the collection keeps the data.
        mDset = Nothing
    End Sub
    '
    Public Sub Inclui(ByVal pObjeto As o77AFD003)
        Dim strSQL As String = ""
        If (mCnx Is Nothing ) Then
            Err.Raise(1002, "o77CadAFD:Inclui", Nothing, ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, "o77CadAFD:Inclui", Nothing, ctErr)
        End If
        '
        ' ...Inclui não permite regitro sem chave
        If BuscaChave(pObjeto.END_IP, pObjeto.INFORM) Then Exit Sub
        '
        strSQL = "INSERT INTO REPAFD001("
        strSQL = strSQL & "END_IP,"
        strSQL = strSQL & "REP,"
        strSQL = strSQL & "NSR,"
        strSQL = strSQL & "TIPO_REG,"
        strSQL = strSQL & "STATUS,"
        strSQL = strSQL & "INFORM)"
        strSQL = strSQL & " VALUES ("
        ' Each value goes between $[ and ] exactly as the object holds it, and CR_Traduz receives
        ' the markers.
        With pObjeto
            'INICIO MODIFICACOES
            strSQL = strSQL & "$[" & .END_IP & "],"
            strSQL = strSQL & "$[" & .REP & "],"
            strSQL = strSQL & "$[" & .NSR & "],"
            strSQL = strSQL & "$[" & .TIPO_REG & "],"
            strSQL = strSQL & "$[" & .STATUS & "],"
            strSQL = strSQL & "$[" & .INFORM & "])"
            'FIM MODIFICACOES
            '
        End With
        '
        ' executando o Comando
        '
        With oSQL
            If .CR_Traduz(strSQL, False) Then
                mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, "o77CadAFD:Inclui", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
    End Sub
    '
    Public Sub Edita(ByVal pObjeto As o77AFD003)
        Dim strSQL As String = ""
        If (mCnx Is Nothing ) Then
            Err.Raise(1002, "o77CadAFD:Edita", Nothing, ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, "o77CadAFD:Edita", Nothing, ctErr)
        End If
        '
        ' ...Inclui não permite regitro sem chave
        If Not BuscaChave(pObjeto.END_IP, pObjeto.INFORM) Then Exit Sub
        '
        With pObjeto
            strSQL = "UPDATE REPAFD001 SET "
            strSQL = strSQL & "END_IP =$[" & .END_IP & "],"
            strSQL = strSQL & "REP =$[" & .REP & "],"
            strSQL = strSQL & "NSR =$[" & .NSR & "],"
            strSQL = strSQL & "TIPO_REG =$[" & .TIPO_REG & "],"
            strSQL = strSQL & "STATUS =$[" & .STATUS & "],"
            strSQL = strSQL & "INFORM =$[" & .INFORM & "]"
            strSQL = strSQL & " WHERE END_IP =$[" & .END_IP & "] AND INFORM =$[" & .INFORM & "]"
        End With
        '
        ' executando o Comando
        '
        With oSQL
            If .CR_Traduz(strSQL, False) Then
                mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, "o77CadAFD:Edita", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
    End Sub
    '
    Private Function BuscaChave(ByVal pEndIP As String, ByVal pInform As String) As Boolean
        ' True when REPAFD001 holds a row with this END_IP and INFORM; Inclui and Edita decide from
        ' this whether to run their statement.
        Dim strSQL As String = ""
        If (mCnx Is Nothing ) Then
            Err.Raise(1002, "o77CadAFD:BuscaChave", Nothing, ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, "o77CadAFD:BuscaChave", Nothing, ctErr)
        End If
        '
        strSQL = "SELECT * FROM REPAFD001 WHERE END_IP =$[" & pEndIP & "] AND INFORM =$[" & pInform & "]"
        '
        Dim mDset As ADODB.Recordset
        '
        With oSQL
            If .CR_Traduz(strSQL, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, "o77CadAFD:BuscaChave", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        If mDset.EOF = True Then
            BuscaChave = False
        Else
            BuscaChave = True
        End If
        '
        mDset.Close()
        mDset = Nothing
    End Function
    '
    Public Sub Exclui(ByVal pObjeto As o77AFD003)
        Dim strSQL As String = ""
        If (mCnx Is Nothing ) Then
            Err.Raise(1002, "o77CadAFD:Exclui", Nothing, ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, "o77CadAFD:Exclui", Nothing, ctErr)
        End If
        '
        With pObjeto
            strSQL = "DELETE FROM REPAFD001 WHERE END_IP =$[" & .END_IP & "] AND INFORM =$[" & .INFORM & "]"
        End With
        '
        ' executando o Comando
        '
        With oSQL
            If .CR_Traduz(strSQL, False) Then
                mCnx.Execute(.CR_SQLGerado)
            Else
                Err.Raise(1019, "o77CadAFD:Exclui", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
    End Sub
    '
    Public Function Proximo() As Short
        Dim strSQL As String = ""
        '
        ' .................Montagem e Disposição dos Dados
        '
        If (mCnx Is Nothing ) Then
            Err.Raise(1002, "o77CadAFD:Proximo", Nothing, ctErr)
        End If
        '
        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, "o77CadAFD:Proximo", Nothing, ctErr)
        End If
        '
        Proximo = -1
        '
        strSQL = "SELECT MAX(Codigo) as M FROM REPAFD001"
        '
        Dim mDset As ADODB.Recordset
        With oSQL
            If .CR_Traduz(strSQL, False) Then
                mDset = mCnx.Execute(.CR_SQLGerado, , 0)
            Else
                Err.Raise(1019, "o77CadAFD:Proximo", .CR_MsgErro & vbNewLine & .CR_SQLGerado, ctErr)
            End If
        End With
        '
        If mDset.EOF = False Then
            ' MAX over an empty table returns Null, so numbering starts at 1.
            If VBLibrary.VB6VariantMethods.IsNull6(mDset.Fields("M").Value) = True Then
                Proximo = 1
            Else
                ' The next code is the largest Codigo plus one, e.g. 41 gives 42. A maximum of
                ' 32767 gives 32768, which CShort cannot hold, so an overflow is raised.
                Proximo = CShort(mDset.Fields("M").Value + 1)
            End If
        End If
        '
        mDset.Close()
        mDset = Nothing
    End Function
    '

    Private Sub Class_Initialize_VB6()
        '
        ' Vamos mitigar o Class_Initialize_VB6 e deixar que o
        'Construtor New()  resolva o problema...
        '
    End Sub
    '
    Private Sub Class_Terminate_VB6()
        ' Errors are ignored here so a failure releasing one object does not stop the other or
        ' escape Dispose.
        On Error Resume Next
        mDset = Nothing
        mCnx = Nothing
    End Sub
    '
    Public Sub New()
        MyBase.New()
        mCnx = Nothing
        mDset = Nothing
        ' -1 means BDClasse has not been set yet; every database method checks for it and raises
        ' 1020 until a value is assigned.
        mTipoBanco = EBancoSQL.BancoNDefinido
        Class_Initialize_VB6() 'Cria o objeto
    End Sub
    '
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        ' Disposal has already run the release steps, so finalization is skipped for this object.
        GC.SuppressFinalize(Me)
    End Sub
    '
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        'não acrescente rotinas de usuário
        Class_Terminate_VB6()
        'Destroy o objeto
    End Sub

End Class
