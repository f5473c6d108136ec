Imports CR77Lib
''' <summary>
''' Reads the initialisation parameters of the installation (PARAMETRO_INICIALIZACAO) one row at
''' a time: Abre reads the first, LeProximo the next. Retorno is 0 while a row is loaded, 1 at the
''' end of the rows and 2 after an error.
''' </summary>
Friend Class o76ParametroInicializacao

    Private mvarCn As ADODB.Connection
    Private mvarDset As ADODB.Recordset
    Private mvarRetorno As Short
    Private mvarTipoBanco As Short = -1
    Private mNroParam As Short
    Private mConteudo As String = ""

    Public Property BDConexao() As ADODB.Connection
        Get
            BDConexao = mvarCn
        End Get
        Set(ByVal Value As ADODB.Connection)
            mvarCn = Value
        End Set
    End Property

    Public WriteOnly Property BDClasse() As Short
        Set(ByVal Value As Short)
            mvarTipoBanco = Value
        End Set
    End Property

    Public ReadOnly Property Retorno() As Short
        Get
            Retorno = mvarRetorno
        End Get
    End Property

    Public ReadOnly Property NroParam() As Short
        Get
            NroParam = mNroParam
        End Get
    End Property

    Public ReadOnly Property Conteudo() As String
        Get
            Conteudo = mConteudo
        End Get
    End Property

    Public Sub Abre()
        On Error GoTo Erro_Renamed

        ' Abre needs BDConexao set first; without it the error is shown and no query runs.
        If mvarCn Is Nothing Then
            Dim lErroCnx As Short = oErr.CR_ExibeErros(1002, "", mdErro, "Método: Abre", ctSim)
            mvarRetorno = 2
            Exit Sub
        End If

        ' Ordering by parameter number makes LeProximo return parameters in ascending number
        ' order.
        mvarDset = mvarCn.Execute("SELECT * FROM PARAMETRO_INICIALIZACAO ORDER BY parIniNroParam", , 0)
        sMoveDados()
        Exit Sub

Erro_Renamed:
        Dim lErro As Short = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Método: Abre")
        mvarRetorno = 2
    End Sub

    Public Sub LeProximo()
        On Error GoTo Erro_Renamed

        ' When no recordset has been loaded yet, LeProximo reports the end of the rows rather than
        ' an error.
        If mvarDset Is Nothing Then
            mvarRetorno = 1
            Exit Sub
        End If
        ' ADO raises an error on MoveNext past the end, so calling LeProximo again after Retorno 1
        ' ends in the handler with 2, and that error is not reported.
        mvarDset.MoveNext()
        sMoveDados()
        Exit Sub

Erro_Renamed:
        mvarRetorno = 2
    End Sub

    Private Sub sMoveDados()
        ' At the end of the rows, NroParam and Conteudo keep the values of the previous row.
        If mvarDset.EOF Then
            mvarRetorno = 1
            Exit Sub
        End If
        ' Prefixing 0 turns a Null field into "0" and so 0, while a value of 12 becomes "012" and
        ' converts to 12.
        mNroParam = 0 & mvarDset.Fields("parIniNroParam").Value
        ' Concatenating with "" turns a Null field into an empty string.
        mConteudo = "" & mvarDset.Fields("parIniConteudo").Value
        mvarRetorno = 0
    End Sub

End Class
