' Reads and updates rows of the REPAFD003 table through an ADODB connection supplied by the
' caller. BDConexao and BDClasse must be set first, because every query method raises error 1002
' without a connection and 1020 while the database type is still the BancoNDefinido value set in
' New. Carrega fills an internal Collection of o77AFD003 items with the STATUS '0', TIPO_REG '3'
' rows for one address. Item and Contador read that collection, and Edita marks a single row with
' STATUS '1'. Each SQL text goes through oSQL.CR_Traduz, and only the text it returns in
' CR_SQLGerado is executed.
Option Strict Off
Option Explicit On

Friend Class o77CadAFD003
    Implements IDisposable

  ''' <summary>
  ''' Used as the start of the Source argument of each Err.Raise, followed by the name of the
  ''' raising method.
  ''' </summary>
  Private Const ctObj As String = "o77CadAFD003:"
  Private Const ctErr As String = "HUMANUS"

  ''' <summary>
  ''' Set through BDConexao; Dispose drops this reference.
  ''' </summary>
  Private mCnx As ADODB.Connection
  Private mDset As ADODB.Recordset

  ''' <summary>
  ''' Holds the items from the last Carrega, in INFORM order; it stays Nothing when that call found
  ''' no rows.
  ''' </summary>
  Private mAFDS003 As Collection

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

  Public ReadOnly Property AFDS003() As Collection
    Get
      AFDS003 = mAFDS003
    End Get
  End Property

  ''' <summary>
  ''' pIndice goes straight to Collection.Item, which is 1-based, so the first loaded row is
  ''' Item(1).
  ''' </summary>
  Default Public ReadOnly Property Item(ByVal pIndice As Short) As o77AFD003
    Get
      Item = mAFDS003.Item(pIndice)
    End Get
  End Property

  Public ReadOnly Property Contador() As Short
    Get
      Contador = mAFDS003.Count
    End Get
  End Property

  Public Sub Carrega(ByRef pEndIP As String)

    Dim mAFDS003Item As o77AFD003

    Dim mComando As String = ""

    If mCnx Is Nothing Then
      Err.Raise(1002, ctObj & "Carrega", , ctErr)
    End If
    If mTipoBanco = EBancoSQL.BancoNDefinido Then
      Err.Raise(1020, ctObj & "Carrega", , ctErr)
    End If

    ' The earlier result is discarded before the query runs, so a failed or empty load leaves no
    ' stale items behind.
    mDset = Nothing
    mDset = New ADODB.Recordset
    If Not mAFDS003 Is Nothing Then
      mAFDS003 = Nothing
    End If
    Err.Clear()

    ' Quotes in pEndIP are doubled, so an address a'b is sent as 'a''b'.
    mComando = "SELECT * FROM " & Owner & "REPAFD003"

    mComando = mComando & " Where END_IP = '" & Replace(pEndIP, "'", "''") & "'"
    mComando = mComando & " and STATUS = '0'"
    mComando = mComando & " and TIPO_REG = '3'"

    mComando = mComando & " ORDER BY INFORM"

    If oSQL.CR_Traduz(mComando, True) Then
      mDset = mCnx.Execute(oSQL.CR_SQLGerado, , 0)
    Else
      Err.Raise(1019, ctObj & "Carrega", oSQL.CR_MsgErro & vbNewLine & oSQL.CR_SQLGerado, ctErr)
    End If

    If Not mDset.EOF Then
      mAFDS003 = New Collection
      Do While Not mDset.EOF
        mAFDS003Item = New o77AFD003
        With mAFDS003Item
          ' Concatenating with an empty string turns a Null field into an empty string instead of
          ' failing the assignment.
          .END_IP = "" & mDset.Fields("END_IP").Value
          .REP = "" & mDset.Fields("REP").Value
          .NSR = "" & mDset.Fields("NSR").Value
          .TIPO_REG = "" & mDset.Fields("TIPO_REG").Value
          .STATUS = "" & mDset.Fields("STATUS").Value
          .INFORM = "" & mDset.Fields("INFORM").Value
        End With
        mAFDS003.Add(mAFDS003Item)
        mDset.MoveNext()
        VBLibrary.VB6Methods.DoEvents6()
      Loop
    End If
    mDset.Close()
    mDset = Nothing
  End Sub

  ''' <summary>
  ''' Sets STATUS to '1' on the rows matching the END_IP and INFORM of pObjeto. Carrega reads only
  ''' STATUS '0', so a row edited here no longer appears in later loads.
  ''' </summary>
  Public Sub Edita(ByVal pObjeto As o77AFD003)

    Dim mComando As String = ""

    If mCnx Is Nothing Then
      Err.Raise(1002, ctObj & "Edita", , ctErr)
    End If
    If mTipoBanco = EBancoSQL.BancoNDefinido Then
      Err.Raise(1020, ctObj & "Edita", , ctErr)
    End If

    With pObjeto
      mComando = "UPDATE " & Owner & "REPAFD003 SET STATUS = '1'"

      mComando = mComando & " where END_IP ='" & Replace(.END_IP, "'", "''") & "'"
      mComando = mComando & " and INFORM ='" & Replace(.INFORM, "'", "''") & "'"
    End With

    If oSQL.CR_Traduz(mComando, True) Then
      mCnx.Execute(oSQL.CR_SQLGerado)
    Else
      Err.Raise(1019, ctObj & "Edita", oSQL.CR_MsgErro & vbNewLine & oSQL.CR_SQLGerado, ctErr)
    End If

  End Sub

  ''' <summary>
  ''' Returns True when REPAFD003 holds at least one row of any kind; the name has no Owner prefix
  ''' and goes to CR_Traduz with False.
  ''' </summary>
  Private Function BuscaChave() As Boolean
    Dim mDset As ADODB.Recordset
    Dim mComando As String = ""

    If mCnx Is Nothing Then
      Err.Raise(1002, ctObj & "BuscaChave", , ctErr)
    End If
    If mTipoBanco = EBancoSQL.BancoNDefinido Then
      Err.Raise(1020, ctObj & "BuscaChave", , ctErr)
    End If

    mComando = "SELECT * FROM REPAFD003"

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
    mDset = Nothing
  End Function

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
  ''' Only drops the references held in mDset and mCnx; the connection passed in through BDConexao
  ''' is not closed here.
  ''' </summary>
  Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
    Class_Terminate_VB6()
  End Sub

End Class
