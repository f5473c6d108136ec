Imports CR77Lib
''' <summary>
''' Reads absence types (TIPO_AFASTAMENTO). MontaSet loads the type TipoAfastamento, or with
''' TotalSet every type. Retorno is 0 while a row is loaded, 1 when
''' there is none and 2 after an error.
''' </summary>
Friend Class oTipoAfast

    Private mvarCn As ADODB.Connection
    ''' <summary>
    ''' Rows of the last MontaSet, held in memory; only the first row is copied into the properties.
    ''' </summary>
    Private mvarDset As ADODB.Recordset
    Private mvarRetorno As Short
    Private mvarTipoBanco As Short = -1
    ''' <summary>
    ''' True loads every type ordered by code and ignores TipoAfastamento; False looks up the single
    ''' type TipoAfastamento.
    ''' </summary>
    Private mTotalSet As Boolean
    ''' <summary>
    ''' Serves both as the key MontaSet searches for and, after a row is found, as the value read
    ''' back from that row.
    ''' </summary>
    Private mTipoAfastamento As String = ""
    Private mDenominacao As String = ""

    Public Property BD() As ADODB.Connection
        Get
            BD = mvarCn
        End Get
        Set(ByVal Value As ADODB.Connection)
            mvarCn = Value
        End Set
    End Property

    Public WriteOnly Property TipoBanco() As Short
        Set(ByVal Value As Short)
            mvarTipoBanco = Value
        End Set
    End Property

    Public WriteOnly Property TotalSet() As Boolean
        Set(ByVal Value As Boolean)
            mTotalSet = Value
        End Set
    End Property

    Public ReadOnly Property Retorno() As Short
        Get
            Retorno = mvarRetorno
        End Get
    End Property

    Public Property TipoAfastamento() As String
        Get
            TipoAfastamento = mTipoAfastamento
        End Get
        Set(ByVal Value As String)
            mTipoAfastamento = Value
        End Set
    End Property

    Public ReadOnly Property Denominacao() As String
        Get
            Denominacao = mDenominacao
        End Get
    End Property

    Public Sub MontaSet()
        Dim lCmd As New ADODB.Command
        On Error GoTo Erro_Renamed

        If mvarCn Is Nothing Then
            Dim lErroCnx As Short = oErr.CR_ExibeErros(1002, "", mdErro, "Método: MontaSet", ctSim)
            mvarRetorno = 2
            Exit Sub
        End If

        With lCmd
            .ActiveConnection = mvarCn
            .CommandType = ADODB.CommandTypeEnum.adCmdText
            ' With TotalSet the first row, the lowest code, is the one copied.
            If mTotalSet Then
                .CommandText = "SELECT * FROM TIPO_AFASTAMENTO ORDER BY tafTipoAfastamento"
            Else
                .CommandText = "SELECT * FROM TIPO_AFASTAMENTO WHERE tafTipoAfastamento = ?"
                ' The key binds to the single "?" mark; an empty key gets size 1.
                .Parameters.Append(.CreateParameter("pTipo", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(mTipoAfastamento)), mTipoAfastamento))
            End If
            mvarDset = .Execute()
        End With
        ' Reached only when Execute did not throw; after an error mvarDset and the properties keep
        ' their earlier values.
        sMoveDados()
        Exit Sub

Erro_Renamed:
        Dim lErro As Short = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Método: MontaSet")
        mvarRetorno = 2
    End Sub

    ''' <summary>
    ''' On no row Retorno is 1 and the properties are left as they were, so searching for "X" that
    ''' is not there leaves TipoAfastamento "X" and Denominacao from any earlier load.
    ''' </summary>
    Private Sub sMoveDados()
        If mvarDset.EOF Then
            mvarRetorno = 1
            Exit Sub
        End If
        ' Concatenating with "" turns a NULL column into an empty string.
        mTipoAfastamento = "" & mvarDset.Fields("tafTipoAfastamento").Value
        mDenominacao = "" & mvarDset.Fields("tafDenominacao").Value
        mvarRetorno = 0
    End Sub

End Class
