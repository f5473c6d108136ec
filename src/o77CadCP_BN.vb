' Keeps the CP_BN table in step with o77CP_BN objects, where a row is identified by the pair
' END_IP and AVISO. Carrega reads matching rows into an internal Collection that Item and Contador
' expose. Inclui inserts a row only when BuscaChave finds none with that pair, Edita rewrites a
' row's columns, and Exclui deletes by the pair. BDConexao and BDClasse must be set before any of
' these, or error 1002 or 1020 is raised. Every statement is handed to oSQL.CR_Traduz, and the
' text it returns in CR_SQLGerado is what runs on the connection.
Option Strict Off
Option Explicit On

Friend Class o77CadCP_BN
    Implements IDisposable

  Private Const ctObj As String = "o77CadCP_BN:"
  Private Const ctErr As String = "HUMANUS"

  Private mCnx As ADODB.Connection
  Private mDset As ADODB.Recordset

  ''' <summary>
  ''' Holds the result of the last Carrega; it is Nothing until a load returns at least one row.
  ''' </summary>
  Private mCP_BNs As Collection

  Private mOrdemSet As Short
  Private mTipoBanco As Short

  Public WriteOnly Property BDConexao() As ADODB.Connection
    Set(ByVal Value As ADODB.Connection)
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

  Public ReadOnly Property CP_BNs() As Collection
    Get
      CP_BNs = mCP_BNs
    End Get
  End Property

  Default Public ReadOnly Property Item(ByVal pIndice As Short) As o77CP_BN
    Get
      Item = mCP_BNs.Item(pIndice)
    End Get
  End Property

  ''' <summary>
  ''' Returns 0 when no load has produced rows, so callers can loop from 1 to Contador without
  ''' testing for Nothing.
  ''' </summary>
  Public ReadOnly Property Contador() As Short
    Get
      If mCP_BNs Is Nothing Then
        Contador = 0
      Else
        Contador = mCP_BNs.Count
      End If
    End Get
  End Property

  '%Carrega: Carrega a Collection Colecao
  Public Sub Carrega(ByRef pEndIP As String, ByRef pAviso As String)

    Dim mCP_BNItem As o77CP_BN

    Dim mComando As String = ""

    If mCnx Is Nothing Then
      Err.Raise(1002, ctObj & "Carrega", , ctErr)
    End If
    If mTipoBanco = EBancoSQL.BancoNDefinido Then
      Err.Raise(1020, ctObj & "Carrega", , ctErr)
    End If

    ' Clearing the old collection first means that a call finding no rows, or failing in
    ' CR_Traduz, leaves CP_BNs as Nothing.
    mDset = Nothing
    mDset = New ADODB.Recordset
    If Not mCP_BNs Is Nothing Then
      mCP_BNs = Nothing
    End If
    Err.Clear()

    mComando = "SELECT * FROM " & Owner & "CP_BN "

    ' With an empty pEndIP no WHERE clause is added, so every CP_BN row is loaded and pAviso is
    ' ignored. Otherwise both values must match, with single quotes doubled, so x'y is sent as
    ' 'x''y'.
    If pEndIP <> "" Then
      mComando = mComando & " where end_ip = '" & Replace(pEndIP, "'", "''") & "'"
      mComando = mComando & " and aviso = '" & Replace(pAviso, "'", "''") & "'"
    End If


    If oSQL.CR_Traduz(mComando, True) Then
      mDset = mCnx.Execute(oSQL.CR_SQLGerado, , 0)
    Else
      Err.Raise(1019, ctObj & "Carrega", oSQL.CR_MsgErro & vbNewLine & oSQL.CR_SQLGerado, ctErr)
    End If

    If Not mDset.EOF Then
      mCP_BNs = New Collection

      Do While Not mDset.EOF
        mCP_BNItem = New o77CP_BN
        With mCP_BNItem
          ' Each column is concatenated with an empty string, so a Null value becomes an empty
          ' string.
          .END_IP = "" & mDset.Fields("END_IP").Value
          .BLUEB = "" & mDset.Fields("BLUEB").Value
          .AVISO = "" & mDset.Fields("AVISO").Value
          .ST = "" & mDset.Fields("ST").Value
          .TERM = "" & mDset.Fields("TERM").Value
          .EPN3 = "" & mDset.Fields("EPN3").Value
        End With
        mCP_BNs.Add(mCP_BNItem)
        mDset.MoveNext()
        VBLibrary.VB6Methods.DoEvents6()
      Loop
    End If
    mDset.Close()
    mDset = Nothing

  End Sub

  ''' <summary>
  ''' When the pair already exists, Inclui returns without raising an error and leaves the stored
  ''' row unchanged, so changes to an existing row must go through Edita.
  ''' </summary>
  Public Sub Inclui(ByVal pObjeto As o77CP_BN)

    Dim mComando As String = ""

    If mCnx Is Nothing Then
      Err.Raise(1002, ctObj & "Inclui", , ctErr)
    End If
    If mTipoBanco = EBancoSQL.BancoNDefinido Then
      Err.Raise(1020, ctObj & "Inclui", , ctErr)
    End If

    ' BuscaChave tests the key of pObjeto, so the insert runs when no row holds that address and
    ' notice.
    If Me.BuscaChave(pObjeto) Then
      Exit Sub
    End If

    mComando = "INSERT INTO CP_BN("

    mComando = mComando & "END_IP,"
    mComando = mComando & "BLUEB,"
    mComando = mComando & "AVISO,"
    mComando = mComando & "ST,"
    mComando = mComando & "TERM,"
    mComando = mComando & "EPN3)"

    mComando = mComando & " VALUES ("

    With pObjeto
      ' Each value sits inside $[ ] markers, in the same column order as the list above. The text
      ' goes to CR_Traduz with False, unlike the Owner-prefixed queries, which pass True.
      mComando = mComando & "$[" & .END_IP & "],"
      mComando = mComando & "$[" & .BLUEB & "],"
      mComando = mComando & "$[" & .AVISO & "],"
      mComando = mComando & "$[" & .ST & "],"
      mComando = mComando & "$[" & .TERM & "],"
      mComando = mComando & "$[" & .EPN3 & "])"
    End With

    If oSQL.CR_Traduz(mComando, False) Then
      mCnx.Execute(oSQL.CR_SQLGerado)
    Else
      Err.Raise(1019, ctObj & "Inclui", oSQL.CR_MsgErro & vbNewLine & oSQL.CR_SQLGerado, ctErr)
    End If
  End Sub

  Public Sub Edita(ByVal pObjeto As o77CP_BN)

    Dim mComando As String = ""

    If mCnx Is Nothing Then
      Err.Raise(1002, ctObj & "Edita", , ctErr)
    End If
    If mTipoBanco = EBancoSQL.BancoNDefinido Then
      Err.Raise(1020, ctObj & "Edita", , ctErr)
    End If

    If Not Me.BuscaChave(pObjeto) Then
    End If
    ' The UPDATE is limited to the row holding the address and notice of pObjeto.
    With pObjeto
      mComando = "UPDATE CP_BN SET "

      ' END_IP and AVISO are set to the same values the WHERE clause matches, so Edita can never
      ' move a row to another pair; that takes Exclui followed by Inclui.
      mComando = mComando & "END_IP =$[" & .END_IP & "],"
      mComando = mComando & "BLUEB =$[" & .BLUEB & "],"
      mComando = mComando & "AVISO =$[" & .AVISO & "],"
      mComando = mComando & "ST =$[" & .ST & "],"
      mComando = mComando & "TERM =$[" & .TERM & "],"
      mComando = mComando & "EPN3 =$[" & .EPN3 & "]"
      mComando = mComando & " WHERE END_IP =$[" & .END_IP & "] AND AVISO =$[" & .AVISO & "]"

    End With

    If oSQL.CR_Traduz(mComando, False) Then
      mCnx.Execute(oSQL.CR_SQLGerado)
    Else
      Err.Raise(1019, ctObj & "Edita", oSQL.CR_MsgErro & vbNewLine & oSQL.CR_SQLGerado, ctErr)
    End If
  End Sub

  ''' <summary>
  ''' Returns True when at least one CP_BN row has the END_IP and AVISO of pObjeto. Inclui uses this
  ''' as its duplicate test.
  ''' </summary>
  Private Function BuscaChave(ByVal pObjeto As o77CP_BN) As Boolean
    Dim mDset As ADODB.Recordset
    Dim mComando As String = ""

    If mCnx Is Nothing Then
      Err.Raise(1002, ctObj & "BuscaChave", , ctErr)
    End If
    If mTipoBanco = EBancoSQL.BancoNDefinido Then
      Err.Raise(1020, ctObj & "BuscaChave", , ctErr)
    End If

    mComando = "SELECT * FROM CP_BN WHERE END_IP =$[" & pObjeto.END_IP & "] AND AVISO =$[" & pObjeto.AVISO & "]"

    If oSQL.CR_Traduz(mComando, False) Then
      mDset = mCnx.Execute(oSQL.CR_SQLGerado, , 0)
    Else
      Err.Raise(1019, ctObj & "BuscaChave", oSQL.CR_MsgErro & vbNewLine & oSQL.CR_SQLGerado, ctErr)
    End If
    If mDset.EOF Then
      BuscaChave = False
    Else
      BuscaChave = True
    End If
    mDset.Close()
    mDset = Nothing
  End Function

  ''' <summary>
  ''' Deletes every row whose end_ip and aviso equal the arguments, with quotes doubled as in
  ''' Carrega. A pair with no match deletes nothing and raises no error.
  ''' </summary>
  Public Sub Exclui(ByRef pEndIP As String, ByRef pAviso As String)

    Dim mComando As String = ""

    If mCnx Is Nothing Then
      Err.Raise(1002, ctObj & "Exclui", , ctErr)
    End If
    If mTipoBanco = EBancoSQL.BancoNDefinido Then
      Err.Raise(1020, ctObj & "Exclui", , ctErr)
    End If

    mComando = "DELETE  FROM " & Owner & "CP_BN "

    mComando = mComando & " where end_ip = '" & Replace(pEndIP, "'", "''") & "'"
    mComando = mComando & " and aviso = '" & Replace(pAviso, "'", "''") & "'"

    If oSQL.CR_Traduz(mComando, True) Then
      mCnx.Execute(oSQL.CR_SQLGerado)
    Else
      Err.Raise(1019, ctObj & "Exclui", oSQL.CR_MsgErro & vbNewLine & oSQL.CR_SQLGerado, ctErr)
    End If
  End Sub

    Private Sub Class_Initialize_VB6()
    End Sub

    Private Sub Class_Terminate_VB6()
        On Error Resume Next
        mDset = Nothing
        mCnx = Nothing
    End Sub

  Public Sub New()
    MyBase.New()
    ' Inicializes private variables
    mCnx = Nothing
    mDset = Nothing
    mTipoBanco = EBancoSQL.BancoNDefinido
    Class_Initialize_VB6()
  End Sub

  Public Overloads Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

  ''' <summary>
  ''' Only drops the references to mDset and mCnx; the connection passed through BDConexao is not
  ''' closed here.
  ''' </summary>
  Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
    Class_Terminate_VB6()
  End Sub

End Class
