Imports CR77Lib
''' <summary>
''' Reads the function held by a job title in a lotação of a company branch
''' (SAU_LOTACAO_CARGO). MontaSet loads the row of CodEmpresa, NroFilial, CodLotacao and CodCargo,
''' or with TotalSet every row of the company. Retorno is 0 while a row
''' is loaded, 1 when there is none and 2 after an error.
''' </summary>
Friend Class o76SauLotacCargo

    Private mvarCn As ADODB.Connection
    Private mvarDset As ADODB.Recordset
    Private mvarRetorno As Short
    Private mvarTipoBanco As Short = -1
    ''' <summary>
    ''' When True, MontaSet filters by company alone and ignores NroFilial, CodLotacao and CodCargo;
    ''' the flag stays as set across calls.
    ''' </summary>
    Private mTotalSet As Boolean
    Private mCodEmpresa As String = ""
    Private mNroFilial As Short
    Private mCodLotacao As String = ""
    Private mCodCargo As String = ""
    Private mCodFuncao As Short
    Private mDenominacaoFuncao As String = ""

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

    Public WriteOnly Property CodEmpresa() As String
        Set(ByVal Value As String)
            mCodEmpresa = Value
        End Set
    End Property

    Public WriteOnly Property NroFilial() As Short
        Set(ByVal Value As Short)
            mNroFilial = Value
        End Set
    End Property

    Public WriteOnly Property CodLotacao() As String
        Set(ByVal Value As String)
            mCodLotacao = Value
        End Set
    End Property

    Public WriteOnly Property CodCargo() As String
        Set(ByVal Value As String)
            mCodCargo = Value
        End Set
    End Property

    Public ReadOnly Property CodFuncao() As Short
        Get
            CodFuncao = mCodFuncao
        End Get
    End Property

    Public ReadOnly Property DenominacaoFuncao() As String
        Get
            DenominacaoFuncao = mDenominacaoFuncao
        End Get
    End Property

    ''' <summary>
    ''' pEmpLotac and pEmpCargo name the companies whose lotação and job-title codes the branch
    ''' uses; the rows of SAU_LOTACAO_CARGO already hold those codes, so they add no condition.
    ''' </summary>
    Public Sub MontaSet(ByVal pEmpLotac As String, ByVal pEmpCargo As String)
        ' A new command on each call keeps parameters from earlier calls from piling up.
        Dim lCmd As New ADODB.Command
        On Error GoTo Erro_Renamed

        ' BD must be set before MontaSet; otherwise the error is shown and no query runs.
        If mvarCn Is Nothing Then
            Dim lErroCnx As Short = oErr.CR_ExibeErros(1002, "", 16, "Método: MontaSet", 1)
            mvarRetorno = 2
            Exit Sub
        End If

        With lCmd
            .ActiveConnection = mvarCn
            .CommandType = ADODB.CommandTypeEnum.adCmdText
            ' Values are passed as parameters bound by position, so each Append must follow the
            ' order of the ? marks in the text.
            .CommandText = "SELECT * FROM SAU_LOTACAO_CARGO WHERE slcCodEmpresa = ?"
            ' ADO rejects a size of 0 for variable-length parameters, so the size is Len held to
            ' at least 1: an empty code gets 1 and "0001" gets 4.
            .Parameters.Append(.CreateParameter("pCodEmpresa", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(mCodEmpresa)), mCodEmpresa))
            If Not mTotalSet Then
                ' The three extra conditions and their parameters are added together, keeping the
                ' placeholder order company, branch, lotação, job title.
                .CommandText = .CommandText & " AND slcNroFilial = ? AND slcCodLotacao = ? AND slcCodCargo = ?"
                ' adSmallInt with size 2 matches the Short held in NroFilial.
                .Parameters.Append(.CreateParameter("pNroFilial", ADODB.DataTypeEnum.adSmallInt, ADODB.ParameterDirectionEnum.adParamInput, 2, mNroFilial))
                .Parameters.Append(.CreateParameter("pCodLotacao", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(mCodLotacao)), mCodLotacao))
                .Parameters.Append(.CreateParameter("pCodCargo", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(mCodCargo)), mCodCargo))
            End If
            mvarDset = .Execute()
        End With
        ' Right after Execute the recordset is on its first row, so that row is the one copied
        ' into CodFuncao and DenominacaoFuncao.
        sMoveDados()
        Exit Sub

' Any error from building or running the command is reported through CR_TrataErros before Retorno
' becomes 2.
Erro_Renamed:
        Dim lErro As Short = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Método: MontaSet")
        mvarRetorno = 2
    End Sub

    Private Sub sMoveDados()
        ' With no row, CodFuncao and DenominacaoFuncao keep whatever an earlier call loaded.
        If mvarDset.EOF Then
            mvarRetorno = 1
            Exit Sub
        End If
        ' 0 & value turns Null into 0, and a code of 7 becomes "07" and converts to 7.
        mCodFuncao = 0 & mvarDset.Fields("slcCodFuncao").Value
        ' A Null denomination comes back as an empty string.
        mDenominacaoFuncao = "" & mvarDset.Fields("slcDenominacaoFuncao").Value
        mvarRetorno = 0
    End Sub

End Class
