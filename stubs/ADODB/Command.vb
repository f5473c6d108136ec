' Replacement for the ADO library (ADODB): the Command object with its Parameters, run through System.Data.Odbc.

Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Odbc

Namespace ADODB

    ''' <summary>
    ''' A statement with parameters. The parameters travel as ODBC parameters, in the order they
    ''' were appended, for the "?" marks of the text. A stored procedure is called with the ODBC
    ''' call syntax, {call name(?, ...)}.
    ''' </summary>
    Public Class Command

        Private mConnection As Connection
        Private mCommandText As String = ""
        Private mCommandType As CommandTypeEnum = CommandTypeEnum.adCmdUnknown
        Private ReadOnly mParameters As New Parameters()

        Public Property ActiveConnection() As Connection
            Get
                Return mConnection
            End Get
            Set(ByVal value As Connection)
                mConnection = value
            End Set
        End Property

        ''' <summary>
        ''' The setter of ActiveConnection under the name the COM interop gives it.
        ''' </summary>
        Public Sub let_ActiveConnection(ByVal Connection As Connection)
            mConnection = Connection
        End Sub

        Public Property CommandText() As String
            Get
                Return mCommandText
            End Get
            Set(ByVal value As String)
                mCommandText = If(value, "")
            End Set
        End Property

        ''' <summary>
        ''' adCmdStoredProc calls CommandText as a procedure; any other value runs it as text.
        ''' </summary>
        Public Property CommandType() As CommandTypeEnum
            Get
                Return mCommandType
            End Get
            Set(ByVal value As CommandTypeEnum)
                mCommandType = value
            End Set
        End Property

        Public ReadOnly Property Parameters() As Parameters
            Get
                Return mParameters
            End Get
        End Property

        ''' <summary>
        ''' A new parameter, to be appended to Parameters. Direction is always adParamInput here.
        ''' </summary>
        Public Function CreateParameter(ByVal Name As String, ByVal Type As DataTypeEnum, ByVal Direction As ParameterDirectionEnum, ByVal Size As Integer, Optional ByVal Value As Object = Nothing) As Parameter
            Return New Parameter(Name, Type, Size, Value)
        End Function

        ''' <summary>
        ''' Runs the command on ActiveConnection and returns its rows, as Connection.Execute does.
        ''' </summary>
        Public Function Execute() As Recordset
            If mConnection Is Nothing Then Throw AdoErrors.Create(AdoErrors.ErrInvalidConnection, "ADODB.Command")
            Dim text As String = mCommandText
            If mCommandType = CommandTypeEnum.adCmdStoredProc Then
                Dim marks As New List(Of String)()
                For i As Integer = 1 To mParameters.Count
                    marks.Add("?")
                Next
                text = "{call " & mCommandText & If(marks.Count > 0, "(" & String.Join(", ", marks) & ")", "") & "}"
            End If
            Dim affected As Integer
            Return mConnection.Run(text, mParameters, affected)
        End Function

    End Class

    ''' <summary>
    ''' The parameters of a Command, in the order of the "?" marks.
    ''' </summary>
    Public Class Parameters

        Private ReadOnly mItems As New List(Of Parameter)()

        Friend Sub New()
        End Sub

        Public Sub Append(ByVal Parameter As Parameter)
            mItems.Add(Parameter)
        End Sub

        ''' <summary>
        ''' The parameter at that position, from 0.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As Parameter
            Get
                If Index < 0 OrElse Index >= mItems.Count Then Throw AdoErrors.Create(AdoErrors.ErrItemNotFound, "ADODB.Parameters")
                Return mItems(Index)
            End Get
        End Property

        Friend ReadOnly Property Count() As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        Friend Sub AddTo(ByVal command As OdbcCommand)
            For Each item As Parameter In mItems
                command.Parameters.Add(item.ToOdbc())
            Next
        End Sub

    End Class

    ''' <summary>
    ''' One input parameter: its name (for the reader only: ODBC binds by position), type, size
    ''' and Value. A Value of Nothing or DBNull is sent as NULL.
    ''' </summary>
    Public Class Parameter

        Private ReadOnly mName As String
        Private ReadOnly mType As DataTypeEnum
        Private ReadOnly mSize As Integer
        Private mValue As Object

        Public Sub New()
            Me.New("", DataTypeEnum.adEmpty, 0, Nothing)
        End Sub

        Friend Sub New(ByVal name As String, ByVal type As DataTypeEnum, ByVal size As Integer, ByVal value As Object)
            mName = If(name, "")
            mType = type
            mSize = size
            mValue = value
        End Sub

        Public Property Value() As Object
            Get
                Return mValue
            End Get
            Set(ByVal value As Object)
                mValue = value
            End Set
        End Property

        Friend Function ToOdbc() As OdbcParameter
            Dim result As New OdbcParameter()
            result.ParameterName = mName
            result.Direction = ParameterDirection.Input
            Select Case mType
                Case DataTypeEnum.adVarChar
                    result.OdbcType = OdbcType.VarChar
                Case DataTypeEnum.adInteger
                    result.OdbcType = OdbcType.Int
                Case DataTypeEnum.adSmallInt
                    result.OdbcType = OdbcType.SmallInt
                Case DataTypeEnum.adNumeric
                    result.OdbcType = OdbcType.Numeric
            End Select
            If mSize > 0 Then result.Size = mSize
            result.Value = If(mValue Is Nothing, DBNull.Value, mValue)
            Return result
        End Function

    End Class

End Namespace
