''' <summary>
''' Keeps a list of employer records read from the REPEMPR001 table and writes single records back
''' to it through an ADODB connection supplied by the caller. The caller must set BDConexao and
''' BDClasse first: every data method raises error 1002 without a connection, and error 1020 while
''' the database type is EBancoSQL.BancoNDefinido. Each SQL text is passed through the shared oSQL
''' translator's CR_Traduz, and only its CR_SQLGerado output is executed; a failed translation
''' raises 1019. Carrega fills the Empregadores collection that Item and Contador read, while Inclui
''' and Edita ask BuscaChave whether to act.
''' </summary>
Class o77CadEmpregador
    Implements IDisposable
    Private Const ctObj As String = "o77CadEmpregador:"
    Private Const ctErr As String = "MITADEX"

    ''' <summary>
    ''' Connection owned by the caller; this class never closes it and only drops its reference on
    ''' teardown.
    ''' </summary>
    Private mCnx As ADODB.Connection = Nothing
    Private mDset As ADODB.Recordset = Nothing

    ''' <summary>
    ''' Starts at -1 until BDClasse sets it; every data method compares it with
    ''' EBancoSQL.BancoNDefinido before doing any work.
    ''' </summary>
    Private mTipoBanco As Short = -1

    ''' <summary>
    ''' Nothing until the first Carrega and rebuilt as a new Collection on each one, so Item,
    ''' Contador and Empregadores need Carrega to have run.
    ''' </summary>
    Private mEmpregadores As Collection

    'Variáves públicas do objeto
    Public WriteOnly Property BDConexao() As ADODB.Connection
        Set(ByVal Value As ADODB.Connection)
            ' The new Connection made here is replaced at once by the caller's object, so the
            ' class shares the caller's connection rather than opening its own.
            mCnx = New ADODB.Connection
            mCnx = Value
        End Set
    End Property

    Public WriteOnly Property BDClasse() As Short
        Set(ByVal Value As Short)
            mTipoBanco = Value
        End Set
    End Property

    Private mOrdemSet As Short
    Public WriteOnly Property OrdemSet() As Short
        Set(ByVal Value As Short)
            mOrdemSet = Value
        End Set
    End Property
    '----------------------------------------------------

    'Propriedades de acesso
    Public ReadOnly Property Empregadores() As Collection
        Get
            Empregadores = mEmpregadores
        End Get
    End Property

    ''' <summary>
    ''' Indexes a VB Collection, which is 1-based: with three employers loaded, valid values run
    ''' from 1 to 3.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal pIndice As Short) As o77Empregador
        Get
            Item = CType(mEmpregadores.Item(pIndice), o77Empregador)
        End Get
    End Property

    Public ReadOnly Property Contador() As Short
        Get
            Contador = mEmpregadores.Count
        End Get
    End Property

    'Métodos
    Public Sub Carrega()
        Dim lObjeto As o77Empregador
        Dim lComando As String = ""

        'Verificação de erros
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "Carrega", , ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "Carrega", , ctErr)
        End If

        mDset = Nothing
        mDset = New ADODB.Recordset

        ' Replacing the collection leaves any reference a caller took earlier from Empregadores
        ' pointing at the old list, which is not refreshed.
        If Not (mEmpregadores Is Nothing) Then
            mEmpregadores = Nothing
        End If
        mEmpregadores = New Collection

        'Cria a instrução de carga de dados
        Err.Clear()

        lComando = "SELECT * FROM REPEMPR001"

        Dim lSQL As CRSql80.CRSql
        lSQL = oSQL

        If lSQL.CR_Traduz(lComando) Then
            mDset = mCnx.Execute(lSQL.CR_SQLGerado, , 0)
        Else
            Err.Raise(1019, ctObj & "Carrega", lSQL.CR_MsgErro & vbNewLine & lSQL.CR_SQLGerado, ctErr)
        End If

        lSQL = Nothing

        ' Builds one o77Empregador per row, in whatever order the recordset returns them, since
        ' the query has no ORDER BY.
        Do While Not mDset.EOF
            '##################################################
            'Cria objeto de empregador

            lObjeto = New o77Empregador

            With lObjeto
                ' Concatenating with a string forces each field value to a String before it is
                ' assigned.
                .IDENT = "" & mDset.Fields("IDENT").Value
                .TIPO_ID = "" & mDset.Fields("TIPO_ID").Value
                .CEI = "" & mDset.Fields("CEI").Value
                .RSOCIAL = "" & mDset.Fields("RSOCIAL").Value
                .LOCAL_SERV = "" & mDset.Fields("LOCAL_SERV").Value
            End With

            mEmpregadores.Add(lObjeto)

            mDset.MoveNext()

            VBLibrary.VB6Methods.DoEvents6()

        Loop

        ' Closing and clearing the recordset here means mDset holds no open recordset between
        ' calls.
        mDset.Close()
        mDset = Nothing
    End Sub

    Public Sub Inclui(ByVal pObjeto As o77Empregador)
        Dim lComando As String = ""

        'Verificação de erros
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "Inclui", , ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "Inclui", , ctErr)
        End If

        ' An IDENT already in the table makes Inclui return without inserting and without raising
        ' an error.
        If BuscaChave(VBLibrary.VB6SpecialMethods.ByVal6(pObjeto.IDENT)) Then
            Exit Sub
        End If

        lComando = "INSERT INTO " & A_Main.Owner & "REPEMPR001("
        lComando &= "IDENT,"
        lComando &= "TIPO_ID,"
        lComando &= "CEI,"
        lComando &= "RSOCIAL,"
        lComando &= "LOCAL_SERV)"
        lComando &= " VALUES ("

        With pObjeto
            ' Single quotes are doubled to fit inside the quoted literal; for example, a value A'B
            ' becomes 'A''B'.
            lComando &= "'" & Replace(.IDENT, "'", "''") & "',"
            lComando &= "'" & Replace(.TIPO_ID, "'", "''") & "',"
            lComando &= "'" & Replace(.CEI, "'", "''") & "',"
            lComando &= "'" & Replace(.RSOCIAL, "'", "''") & "',"
            lComando &= "'" & Replace(.LOCAL_SERV, "'", "''") & "')"
        End With


        Dim lSQL As CRSql80.CRSql
        lSQL = oSQL

        If lSQL.CR_Traduz(lComando, True) Then
            mCnx.Execute(lSQL.CR_SQLGerado, , -1)
        Else
            Err.Raise(1019, ctObj & "Inclui", lSQL.CR_MsgErro & vbNewLine & lSQL.CR_SQLGerado, ctErr)
        End If

        lSQL = Nothing

    End Sub

    Public Sub Edita(ByVal pObjeto As o77Empregador)
        Dim lComando As String = ""

        'Verificação de erros
        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "Edita", , ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "Edita", , ctErr)
        End If

        ' Edita is the reverse of Inclui: it updates only an IDENT that BuscaChave finds, and
        ' returns silently otherwise.
        If Not BuscaChave(VBLibrary.VB6SpecialMethods.ByVal6(pObjeto.IDENT)) Then
            Exit Sub
        End If

        With pObjeto
            ' Values are wrapped in $[ ] markers rather than quoted literals, and the text goes to
            ' CR_Traduz with those markers in place.
            lComando = "UPDATE REPEMPR001 SET "
            lComando &= "IDENT =$[" & .IDENT & "],"
            lComando &= "TIPO_ID =$[" & .TIPO_ID & "],"
            lComando &= "CEI =$[" & .CEI & "],"
            lComando &= "RSOCIAL =$[" & .RSOCIAL & "],"
            lComando &= "LOCAL_SERV =$[" & .LOCAL_SERV & "]"
            ' IDENT is both set and matched with the same value, so Edita cannot change a record's
            ' key; it rewrites the other four columns of that row.
            lComando &= " WHERE IDENT =$[" & .IDENT & "]"
        End With

        Dim lSQL As CRSql80.CRSql
        lSQL = oSQL

        If lSQL.CR_Traduz(lComando) Then
            mCnx.Execute(lSQL.CR_SQLGerado, , -1)
        Else
            Err.Raise(1019, ctObj & "Edita", lSQL.CR_MsgErro & vbNewLine & lSQL.CR_SQLGerado, ctErr)
        End If

        lSQL = Nothing
    End Sub

    ''' <summary>
    ''' Returns True when the SELECT for pIdent yields at least one row. It closes its own
    ''' recordset, so callers get only the flag.
    ''' </summary>
    Private Function BuscaChave(ByRef pIdent As String) As Boolean
        Dim lComando As String = ""
        Dim lDset As ADODB.Recordset = Nothing

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "BuscaChave", , ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "BuscaChave", , ctErr)
        End If

        lComando = "SELECT * FROM " & A_Main.Owner & "REPEMPR001 where ident = '" & Replace(pIdent, "'", "''") & "'"

        Dim lSQL As CRSql80.CRSql
        lSQL = oSQL

        If lSQL.CR_Traduz(lComando, True) Then
            lDset = mCnx.Execute(lSQL.CR_SQLGerado, , 0)
        Else
            Err.Raise(1019, ctObj & "BuscaChave", lSQL.CR_MsgErro & vbNewLine & lSQL.CR_SQLGerado, ctErr)
        End If

        lSQL = Nothing

        If lDset.EOF Then
            BuscaChave = False
        Else
            BuscaChave = True
        End If

        lDset.Close()
        lDset = Nothing
    End Function

    Public Sub Exclui(ByVal pObjeto As o77Empregador)
        Dim lComando As String = ""

        If mCnx Is Nothing Then
            Err.Raise(1002, ctObj & "Exclui", , ctErr)
        End If

        If mTipoBanco = EBancoSQL.BancoNDefinido Then
            Err.Raise(1020, ctObj & "Exclui", , ctErr)
        End If

        ' There is no BuscaChave check here: the DELETE is sent for any IDENT, whether or not it
        ' is present in the table.
        With pObjeto
            lComando = "DELETE FROM REPEMPR001 WHERE IDENT =$[" & .IDENT & "]"
        End With

        Dim lSQL As CRSql80.CRSql
        lSQL = oSQL

        If lSQL.CR_Traduz(lComando) Then
            mCnx.Execute(lSQL.CR_SQLGerado, , -1)
        Else
            Err.Raise(1019, ctObj & "Exclui", lSQL.CR_MsgErro & vbNewLine & lSQL.CR_SQLGerado, ctErr)
        End If

        lSQL = Nothing
    End Sub

    'Construtor da classe
    Private Sub Class_Initialize_VB6()
    End Sub

    ''' <summary>
    ''' On Error Resume Next keeps teardown from raising. Only references are dropped, so the
    ''' caller's connection stays open.
    ''' </summary>
    Private Sub Class_Terminate_VB6()
        On Error Resume Next
        mDset = Nothing
        mCnx = Nothing
    End Sub


#Region " VB6.0 to VB.NET Conversions - Use this instead of above Class_Initialize_VB6 "
    Public Sub New()
        MyBase.New()
        Class_Initialize_VB6()
    End Sub
#End Region

#Region " VB6.0 to VB.NET Conversions - Use this instead of above Class_Terminate_VB6 "
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The disposing flag is not read; every call runs Class_Terminate_VB6.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        Class_Terminate_VB6()
    End Sub
#End Region
End Class
