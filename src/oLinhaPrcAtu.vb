' Reads, inserts and deletes rows of the LINHA_PRECO_ATUAL table, and holds one row at a time in
' the CodEmpresa, CodLinha, DataPreco and ValorPassagem properties. The caller sets BD and
' TipoBanco, fills the key properties, then calls MontaSet_13017, which queries and copies the
' first row, or MontaSet, which only opens the cursor. LeProximo then walks the open recordset row
' by row, and sMoveDados copies each row into the fields. Salva and Exclui build SQL from the same
' fields. Each operation reports through Retorno: 0 for success, 1 for no row, 2 for an error.
Option Strict Off
Option Explicit On
Imports CR77Lib
Imports CR77LibLogin
Friend Class oLinhaPrcAtu
	Implements System.IDisposable
	
	Private mvarCn As ADODB.Connection
	''' <summary>
	''' Open cursor shared by MontaSet, MontaSet_13017 and LeProximo. It is replaced on each query
	''' and closed on dispose.
	''' </summary>
	Private mvarDset As ADODB.Recordset
	
	''' <summary>
	''' Status of the last operation: 0 for success, 1 for no row or end of data, 2 for an error.
	''' </summary>
	Private mvarRetorno As Short
	''' <summary>
	''' Used to reject an undefined database type in MontaSet_13017 and to format the date in Salva.
	''' </summary>
	Private mvarTipoBanco As Short
	
    'Conta registros da coleção---------------
    Private mTotalSet As Boolean


    'Ordena as linhas-------------------------
    Private mOrdemSet As Short

    Private mlpaCodEmpresa As String = ""
	Public Property CodEmpresa() As String
		Get
			CodEmpresa = mlpaCodEmpresa
		End Get
		Set (ByVal Value As String)
			mlpaCodEmpresa = value
		End Set
	End Property
    Private mlpaCodLinha As String = ""
	Public Property CodLinha() As String
		Get
			CodLinha = mlpaCodLinha
		End Get
		Set (ByVal Value As String)
			mlpaCodLinha = value
		End Set
	End Property
	Private mlpaDataPreco As String
	Public Property DataPreco() As String
		Get
			DataPreco = mlpaDataPreco
		End Get
		Set (ByVal Value As String)
			mlpaDataPreco = value
		End Set
	End Property
	Private mlpaValorPassagem As Double
	Public Property ValorPassagem() As Double
		Get
			ValorPassagem = mlpaValorPassagem
		End Get
		Set (ByVal Value As Double)
			mlpaValorPassagem = value
		End Set
	End Property
	
	Public Property BD() As ADODB.Connection
		Get
			BD = mvarCn
		End Get
		Set (ByVal Value As ADODB.Connection)
			mvarCn = value
		End Set
	End Property
	
	Public ReadOnly Property Retorno() As Short
		Get
			Retorno = mvarRetorno
		End Get
	End Property
	
	Public WriteOnly Property TipoBanco() As Short
		Set (ByVal Value As Short)
			mvarTipoBanco = Value
		End Set
	End Property
	
	
    ''' <summary>
    ''' Opens an unfiltered cursor over the whole table. It copies no row into the properties, and
    ''' fails with Retorno 2 when BD was never set.
    ''' </summary>
    Public Sub MontaSet()
        Dim lErro As Short
        Dim lSQL As String = ""

        If mvarCn Is Nothing Then
            VBLibrary.VB6Methods.MsgBox6("oLinhaPrcAtu:Banco de Dados não informado!", MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, "Método: MontaSet")
            mvarRetorno = 2
        Else

            On Error GoTo Erro_Renamed
            If Not mvarDset Is Nothing Then
                mvarDset.Close()
                mvarDset = Nothing
            End If

            lSQL = "SELECT * FROM LINHA_PRECO_ATUAL"

            ' The query runs on HSIS.BDConexao. BD is only checked for being set.
            mvarDset = HSIS.BDConexao.Execute(lSQL, , 0)
            mvarRetorno = 0

            Exit Sub

Erro_Renamed:

            lErro = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Método: MontaSet")

            mvarRetorno = 2
        End If


    End Sub
	
    ''' <summary>
    ''' With pOpcao 0 it filters by company, and also by line unless TotalSet is True. Any other
    ''' pOpcao reads every row. On success the first row is loaded into the properties.
    ''' </summary>
    Public Sub MontaSet_13017(ByVal pOpcao As Short)
        Dim lErro As Short
        Dim lSql As String = ""
        Dim lCmd As ADODB.Command


        On Error GoTo Erro_Renamed

        If mvarCn Is Nothing Then
            lErro = oErr.CR_ExibeErros(1002, "", 16, "Método: MontaSetMontaSet_13017", 1)
            mvarRetorno = 2
            Exit Sub
        End If

        If mvarTipoBanco = EBancoSQL.BancoNDefinido Then
            lErro = oErr.CR_ExibeErros(1020, "", 16, "Método: MontaSetMontaSet_13017", 1)
            mvarRetorno = 2
            Exit Sub
        End If

        lSql = "SELECT *"
        lSql = lSql & " FROM "
        lSql = lSql & "LINHA_PRECO_ATUAL"

        lCmd = New ADODB.Command

        Select Case pOpcao

        Case 0

            lSql = lSql & " WHERE "

            lSql = lSql & "LINHA_PRECO_ATUAL.lpaCodEmpresa = ?"
            ' The size is kept at least 1, so an empty code still gives a valid variable-length
            ' parameter. For example, "01" gives size 2 and "" gives size 1.
            lCmd.Parameters.Append(lCmd.CreateParameter("pCodEmpresa", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(mlpaCodEmpresa)), mlpaCodEmpresa))

            If Not mTotalSet Then

                lSql = lSql & " AND "

                lSql = lSql & "LINHA_PRECO_ATUAL.lpaCodLinha = ?"
                lCmd.Parameters.Append(lCmd.CreateParameter("pCodLinha", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(mlpaCodLinha)), mlpaCodLinha))

            End If
        End Select

        With oSQL
            ' CR_Traduz must succeed before anything runs. The SQL text it generates in
            ' CR_SQLGerado is what executes, and the ? placeholders bind in the order the
            ' parameters were appended.
            If .CR_Traduz(lSql, False) Then
                lCmd.ActiveConnection = HSIS.BDConexao
                lCmd.CommandText = .CR_SQLGerado
                lCmd.CommandType = ADODB.CommandTypeEnum.adCmdText
                If Not mvarDset Is Nothing Then
                    ' The old cursor is closed only if its State bitmask says it is open, because
                    ' closing a closed recordset raises an error.
                    If (mvarDset.State And ADODB.ObjectStateEnum.adStateOpen) <> 0 Then mvarDset.Close()
                    mvarDset = Nothing
                End If
                mvarDset = lCmd.Execute()
            Else
                lErro = oErr.CR_ExibeErros(1019, .CR_MsgErro & vbCrLf & .CR_SQLGerado, 16, "Método: MontaSet", 0)
                mvarRetorno = 2
                Exit Sub
            End If
        End With

        ' An empty result leaves the properties holding their previous values.
        If mvarDset.EOF Then
            mvarRetorno = 1
            Exit Sub
        End If

        sMoveDados()

Saida:
        Exit Sub

Erro_Renamed:

        lErro = oErr.CR_ExibeErros(Err.Number, Err.Description, 16, "Método: MontaSetMontaSet_13017", 0)

        mvarRetorno = 2
        Resume Saida

    End Sub
	
	''' <summary>
	''' There is no error handler here, so a failed insert raises to the caller and Retorno keeps
	''' its previous value.
	''' </summary>
	Public Sub Salva()
        Dim lSQL As String = ""

        lSQL = "INSERT INTO LINHA_PRECO_ATUAL("
        lSQL = lSQL & " lpaCodEmpresa,"
        lSQL = lSQL & " lpaCodLinha,"
        lSQL = lSQL & " lpaDataPreco,"
        lSQL = lSQL & "lpaValorPassagem)"
        lSQL = lSQL & " VALUES ("

        ' Single quotes are doubled so the value stays inside its SQL literal. For example, O'X
        ' becomes 'O''X'.
        lSQL = lSQL & "'" & Replace(Me.mlpaCodEmpresa, "'", "''") & "',"
        lSQL = lSQL & "'" & Replace(Me.mlpaCodLinha, "'", "''") & "',"
        ' A blank or all-space date is stored as NULL instead of being passed to the date
        ' formatter.
        If Trim(Me.mlpaDataPreco) = "" Then
            lSQL = lSQL & "NULL,"
        Else
            lSQL = lSQL & oLib.CR_FormatDataEdit(Me.mlpaDataPreco, Me.mvarTipoBanco, "") & ","
        End If
        lSQL = lSQL & oLib.CR_DesformatVlr(Me.mlpaValorPassagem) & ")"

        HSIS.BDConexao.Execute(lSQL)
        mvarRetorno = 0

    End Sub
	
	''' <summary>
	''' Copies the current row into the fields. A DBNull becomes "" for text or 0.0 for the fare, so
	''' the properties never hold nulls.
	''' </summary>
	Private Sub sMoveDados()

        On Error GoTo Erro_Renamed

        If mvarDset Is Nothing Then
            mvarRetorno = 1
            Exit Sub
        End If

        If mvarDset.EOF Then
            mvarRetorno = 1
            Exit Sub
        End If

        If IsDbNull(mvarDset.Fields("lpaCodEmpresa").Value) Then
            mlpaCodEmpresa = ""
        Else
            mlpaCodEmpresa = mvarDset.Fields("lpaCodEmpresa").Value
        End If

        If IsDbNull(mvarDset.Fields("lpaCodLinha").Value) Then
            mlpaCodLinha = ""
        Else
            mlpaCodLinha = mvarDset.Fields("lpaCodLinha").Value
        End If

        If IsDbNull(mvarDset.Fields("lpaDataPreco").Value) Then
            mlpaDataPreco = ""
        Else
            mlpaDataPreco = mvarDset.Fields("lpaDataPreco").Value
        End If

        If IsDbNull(mvarDset.Fields("lpaValorPassagem").Value) Then
            mlpaValorPassagem = 0.0#
        Else
            ' The fare goes through CR_fFormataValor instead of being assigned directly.
            mlpaValorPassagem = oLib.CR_fFormataValor(mvarDset.Fields("lpaValorPassagem").Value)
        End If

        mvarRetorno = 0

        Exit Sub

Erro_Renamed:

        Dim lErro As Short
        lErro = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Método: MoveDados")

        mvarRetorno = 2

    End Sub
	
	''' <summary>
	''' Deletes every row of the current company, whatever CodLinha holds.
	''' </summary>
	Public Sub Exclui()
		
		Dim lErro As Short
		Dim lSQL As String = ""
		
		On Error GoTo Erro_Renamed
		
		lSQL = "DELETE FROM LINHA_PRECO_ATUAL" & " WHERE lpaCodEmpresa = '" & Replace(mlpaCodEmpresa, "'", "''") & "'"
		
		HSIS.BDConexao.Execute(lSQL)
		
		mvarRetorno = 0
		
		Exit Sub
Erro_Renamed: 
		
		lErro = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Método: Exclui")
		
		mvarRetorno = 2
	End Sub
	
    ''' <summary>
    ''' Advances the cursor before copying, so each call loads the row after the current one.
    ''' Retorno becomes 1 at end of data or when no cursor exists.
    ''' </summary>
    Public Sub LeProximo()
        ' Errors from MoveNext are skipped here. sMoveDados has its own handler that sets Retorno
        ' to 2.
        On Error Resume Next

        If mvarDset Is Nothing Then
            mvarRetorno = 1
        Else
            mvarDset.MoveNext()

            If mvarDset.EOF Then
                mvarRetorno = 1
            Else
                sMoveDados()
            End If
        End If


    End Sub
	
	Public WriteOnly Property OrdemSet() As Short
		Set (ByVal Value As Short)
			mOrdemSet = Value
		End Set
	End Property
	
    ''' <summary>
    ''' When True, the pOpcao 0 filter in MontaSet_13017 leaves out the line code and returns every
    ''' row of the company.
    ''' </summary>
    Public WriteOnly Property TotalSet() As Boolean
		Set (ByVal Value As Boolean)
			mTotalSet = Value
		End Set
	End Property
	
	Private Sub Class_Initialize_VB6()
		mvarCn = Nothing
		mvarDset = Nothing
	End Sub
	
	''' <summary>
	''' Only the recordset is closed. The connection assigned through BD is left as it is.
	''' </summary>
	Private Sub Class_Terminate_VB6()
		On Error Resume Next
		
		If Not mvarDset Is Nothing Then
			mvarDset.Close()
		End If
		
		mvarDset = Nothing
	End Sub
	
	Public Sub New()
		MyBase.New()
        Class_Initialize_VB6()
	End Sub
	
	Protected Overrides Sub Finalize()
		Class_Terminate_VB6()
		MyBase.Finalize()
	End Sub
	''' <summary>
	''' Suppressing finalization stops Finalize from running the cleanup a second time after an
	''' explicit Dispose.
	''' </summary>
	Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
		Dispose(False)
		GC.SuppressFinalize(Me)
	End Sub
	
    Protected Overridable Overloads Sub Dispose(ByVal Disposing As Boolean)
        Class_Terminate_VB6()
    End Sub
	
End Class
