Imports CR77Lib
''' <summary>
''' Records the external registration number of a person in a company (MATRICULA_EXTERNA).
''' Salva inserts the row; Retorno is 0 after it was written and 2 after an error.
''' </summary>
Friend Class oMatrExterna

    ''' <summary>
    ''' Connection that Salva runs its INSERT on, set through BD; Salva stops with Retorno 2 before
    ''' building any command when it is Nothing.
    ''' </summary>
    Private mvarCn As ADODB.Connection
    ''' <summary>
    ''' Outcome of the last Salva: 0 when the row was written, 2 on a missing connection or any
    ''' error; it reads 0 before Salva is ever called.
    ''' </summary>
    Private mvarRetorno As Short
    Private mvarTipoBanco As Short = -1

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

    Public ReadOnly Property Retorno() As Short
        Get
            Retorno = mvarRetorno
        End Get
    End Property

    Public Property CodEmpresa As String = ""
    Public Property NroFilialChave As Short
    Public Property NroFilial As Short
    Public Property CodAgrupMatr As String = ""
    Public Property Candidato As Short
    Public Property NroMatrExterno As Integer
    Public Property CodPessoa As Integer
    Public Property NomeExtenso As String = ""
    Public Property UltSituacao As String = ""

    ''' <summary>
    ''' Builds one parameterized INSERT from the current property values; any exception after On
    ''' Error jumps to Erro_Renamed, so Retorno is 0 only when Execute returned.
    ''' </summary>
    Public Sub Salva()
        Dim lCmd As New ADODB.Command
        On Error GoTo Erro_Renamed

        If mvarCn Is Nothing Then
            Dim lErroCnx As Short = oErr.CR_ExibeErros(1002, "", 16, "Método: Salva", 1)
            mvarRetorno = 2
            Exit Sub
        End If

        With lCmd
            .ActiveConnection = mvarCn
            .CommandType = ADODB.CommandTypeEnum.adCmdText
            .CommandText = "INSERT INTO MATRICULA_EXTERNA (mteCodEmpresa, mteNroFilialChave, mteNroFilial, mteCodAgrupMatr, mteCandidato, mteNroMatrExterno, mteCodPessoa, mteNomeExtenso, mteUltSituacao) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)"
            ' The parameters bind by position to the "?" marks, so they must stay in the order of
            ' the column list; Math.Max keeps a text size positive, e.g. CodEmpresa "" gives size
            ' 1 and "001" gives 3, since a size of 0 would not be set on the ODBC parameter.
            .Parameters.Append(.CreateParameter("pCodEmpresa", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(CodEmpresa)), CodEmpresa))
            ' Short properties go as adSmallInt of 2 bytes and Integer properties as adInteger of
            ' 4, matching their .NET widths.
            .Parameters.Append(.CreateParameter("pNroFilialChave", ADODB.DataTypeEnum.adSmallInt, ADODB.ParameterDirectionEnum.adParamInput, 2, NroFilialChave))
            .Parameters.Append(.CreateParameter("pNroFilial", ADODB.DataTypeEnum.adSmallInt, ADODB.ParameterDirectionEnum.adParamInput, 2, NroFilial))
            .Parameters.Append(.CreateParameter("pCodAgrupMatr", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(CodAgrupMatr)), CodAgrupMatr))
            .Parameters.Append(.CreateParameter("pCandidato", ADODB.DataTypeEnum.adSmallInt, ADODB.ParameterDirectionEnum.adParamInput, 2, Candidato))
            .Parameters.Append(.CreateParameter("pNroMatrExterno", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 4, NroMatrExterno))
            .Parameters.Append(.CreateParameter("pCodPessoa", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 4, CodPessoa))
            .Parameters.Append(.CreateParameter("pNomeExtenso", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(NomeExtenso)), NomeExtenso))
            .Parameters.Append(.CreateParameter("pUltSituacao", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(UltSituacao)), UltSituacao))
            ' The Recordset that Execute returns is not kept; for an INSERT it has no columns.
            .Execute()
        End With
        mvarRetorno = 0
        Exit Sub

Erro_Renamed:
        ' Err.Number and Err.Description come from the COMException the command raised, such as a
        ' driver or server error; Retorno becomes 2 whatever the handler returns.
        Dim lErro As Short = oErr.CR_TrataErros(Err.Number, Err.Description, 0, "Método: Salva")
        mvarRetorno = 2
    End Sub

End Class
