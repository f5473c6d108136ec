Imports CR77Lib
''' <summary>
''' The size, date and version last recorded for a program of the installation
''' (VERSAO_PROGRAMA, one row per program name). MontaSet reads the row of NomePrograma and Salva
''' records the current values. Retorno is 0 when the row was found or saved, 1 when there is no
''' row and 2 after an error.
''' </summary>
Friend Class o76VersaoPrograma

    Private mvarCn As ADODB.Connection
    Private mvarRetorno As Short
    Private mNomePrograma As String = ""
    Private mDataHora As String = ""
    Private mTamanho As Integer
    Private mVersao As String = ""

    Public Property BD() As ADODB.Connection
        Get
            BD = mvarCn
        End Get
        Set(ByVal Value As ADODB.Connection)
            mvarCn = Value
        End Set
    End Property

    Public ReadOnly Property Retorno() As Short
        Get
            Retorno = mvarRetorno
        End Get
    End Property

    Public Property NomePrograma() As String
        Get
            NomePrograma = mNomePrograma
        End Get
        Set(ByVal Value As String)
            mNomePrograma = Value
        End Set
    End Property

    ''' <summary>
    ''' Date and time of the executable as "dd/mm/yyyy hh:mm:ss".
    ''' </summary>
    Public Property DataHora() As String
        Get
            DataHora = mDataHora
        End Get
        Set(ByVal Value As String)
            mDataHora = Value
        End Set
    End Property

    Public Property Tamanho() As Integer
        Get
            Tamanho = mTamanho
        End Get
        Set(ByVal Value As Integer)
            mTamanho = Value
        End Set
    End Property

    Public Property VERSAO() As String
        Get
            VERSAO = mVersao
        End Get
        Set(ByVal Value As String)
            mVersao = Value
        End Set
    End Property

    Public Sub MontaSet()
        Dim lDset As ADODB.Recordset
        On Error GoTo Erro_Renamed

        lDset = fComando("SELECT * FROM VERSAO_PROGRAMA WHERE vprNomePrograma = ?").Execute()
        If lDset.EOF Then
            mvarRetorno = 1
        Else
            mDataHora = "" & lDset.Fields("vprDataHora").Value
            mTamanho = 0 & lDset.Fields("vprTamanho").Value
            mVersao = "" & lDset.Fields("vprVersao").Value
            mvarRetorno = 0
        End If
        lDset.Close()
        Exit Sub

Erro_Renamed:
        Dim lErro As Short = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Método: MontaSet")
        mvarRetorno = 2
    End Sub

    ''' <summary>
    ''' Replaces the row of NomePrograma with the current date, size and version.
    ''' </summary>
    Public Sub Salva()
        Dim lCmd As ADODB.Command
        On Error GoTo Erro_Renamed

        fComando("DELETE FROM VERSAO_PROGRAMA WHERE vprNomePrograma = ?").Execute()
        lCmd = fComando("INSERT INTO VERSAO_PROGRAMA (vprNomePrograma, vprDataHora, vprTamanho, vprVersao) VALUES (?, ?, ?, ?)")
        With lCmd
            .Parameters.Append(.CreateParameter("pDataHora", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(mDataHora)), mDataHora))
            .Parameters.Append(.CreateParameter("pTamanho", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 4, mTamanho))
            .Parameters.Append(.CreateParameter("pVersao", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(mVersao)), mVersao))
            .Execute()
        End With
        mvarRetorno = 0
        Exit Sub

Erro_Renamed:
        Dim lErro As Short = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Método: Salva")
        mvarRetorno = 2
    End Sub

    ''' <summary>
    ''' A command on BD whose first parameter is the program name.
    ''' </summary>
    Private Function fComando(ByVal pSQL As String) As ADODB.Command
        fComando = New ADODB.Command
        With fComando
            .ActiveConnection = mvarCn
            .CommandText = pSQL
            .CommandType = ADODB.CommandTypeEnum.adCmdText
            .Parameters.Append(.CreateParameter("pNomePrograma", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(mNomePrograma)), mNomePrograma))
        End With
    End Function

End Class
