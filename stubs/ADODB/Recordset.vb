' Replacement for the ADO library (ADODB): the Recordset object, the rows of one result held in memory and read forward.

Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Odbc

Namespace ADODB

    ''' <summary>
    ''' The rows a command returned, read into memory when the command ran and walked forward
    ''' with EOF and MoveNext. Fields are found by name whatever the letter case, or by position.
    ''' </summary>
    Public Class Recordset

        Private mIsOpen As Boolean
        Private mNames As String()
        Private mTypes As DataTypeEnum()
        Private mSizes As Integer()
        Private mOrdinals As Dictionary(Of String, Integer)
        Private mRows As List(Of Object())
        Private mPosition As Integer
        Private mFields As Fields
        Private mCursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer
        Private mCursorType As CursorTypeEnum = CursorTypeEnum.adOpenForwardOnly
        Private mLockType As LockTypeEnum = LockTypeEnum.adLockReadOnly

        ''' <summary>
        ''' Kept for the callers; the rows are always held in memory.
        ''' </summary>
        Public Property CursorLocation() As CursorLocationEnum
            Get
                Return mCursorLocation
            End Get
            Set(ByVal value As CursorLocationEnum)
                mCursorLocation = value
            End Set
        End Property

        ''' <summary>
        ''' Kept for the callers; the rows are always read forward.
        ''' </summary>
        Public Property CursorType() As CursorTypeEnum
            Get
                Return mCursorType
            End Get
            Set(ByVal value As CursorTypeEnum)
                mCursorType = value
            End Set
        End Property

        ''' <summary>
        ''' Kept for the callers; the rows are only read.
        ''' </summary>
        Public Property LockType() As LockTypeEnum
            Get
                Return mLockType
            End Get
            Set(ByVal value As LockTypeEnum)
                mLockType = value
            End Set
        End Property

        ''' <summary>
        ''' adStateOpen (1) while open, adStateClosed (0) once closed.
        ''' </summary>
        Public ReadOnly Property State() As Integer
            Get
                If mIsOpen Then Return ObjectStateEnum.adStateOpen
                Return ObjectStateEnum.adStateClosed
            End Get
        End Property

        ''' <summary>
        ''' True when there is no current row: past the last one, or no rows at all.
        ''' </summary>
        Public ReadOnly Property EOF() As Boolean
            Get
                CheckOpen()
                Return mPosition >= mRows.Count
            End Get
        End Property

        Public ReadOnly Property Fields() As Fields
            Get
                CheckOpen()
                Return mFields
            End Get
        End Property

        ''' <summary>
        ''' rs("name") and rs!name: the field of that name (or position).
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Return Fields(Index)
            End Get
        End Property

        ''' <summary>
        ''' Runs the command and holds the rows it returns.
        ''' </summary>
        Public Sub Open(ByVal Source As Command)
            If mIsOpen Then Throw AdoErrors.Create(AdoErrors.ErrObjectOpen, "ADODB.Recordset")
            TakeRows(Source.Execute())
        End Sub

        Public Sub MoveNext()
            If EOF Then Throw AdoErrors.Create(AdoErrors.ErrBofOrEof, "ADODB.Recordset")
            mPosition += 1
        End Sub

        Public Sub Close()
            CheckOpen()
            mIsOpen = False
            mRows = Nothing
            mFields = Nothing
        End Sub

        ''' <summary>
        ''' Reads the first result of the reader that has columns, and skips the other results
        ''' (the rest of a batch of statements). Statements that return no rows (INSERT, UPDATE,
        ''' SET, ...) give an empty Recordset.
        ''' </summary>
        Friend Shared Function Read(ByVal reader As OdbcDataReader) As Recordset
            Dim result As New Recordset()
            result.mNames = New String() {}
            result.mTypes = New DataTypeEnum() {}
            result.mSizes = New Integer() {}
            result.mRows = New List(Of Object())()
            Dim found As Boolean = False
            Do
                If Not found AndAlso reader.FieldCount > 0 Then
                    result.ReadColumns(reader)
                    While reader.Read()
                        Dim values(reader.FieldCount - 1) As Object
                        reader.GetValues(values)
                        result.mRows.Add(values)
                    End While
                    found = True
                End If
            Loop While reader.NextResult()
            result.Start()
            Return result
        End Function

        Private Sub ReadColumns(ByVal reader As OdbcDataReader)
            Dim count As Integer = reader.FieldCount
            Dim schema As DataTable = reader.GetSchemaTable()
            ReDim mNames(count - 1)
            ReDim mTypes(count - 1)
            ReDim mSizes(count - 1)
            For i As Integer = 0 To count - 1
                mNames(i) = reader.GetName(i)
                Dim column As DataRow = schema.Rows(i)
                mTypes(i) = AdoType(CType(column("ProviderType"), OdbcType))
                mSizes(i) = If(IsDBNull(column("ColumnSize")), 0, CInt(column("ColumnSize")))
            Next
        End Sub

        ''' <summary>
        ''' Takes the rows of another Recordset (Open(Command)).
        ''' </summary>
        Private Sub TakeRows(ByVal source As Recordset)
            mNames = source.mNames
            mTypes = source.mTypes
            mSizes = source.mSizes
            mRows = source.mRows
            Start()
        End Sub

        Private Sub Start()
            mOrdinals = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            ' With two columns of one name, as in "SELECT A.*, B.*", the first one is found.
            For i As Integer = 0 To mNames.Length - 1
                If Not mOrdinals.ContainsKey(mNames(i)) Then mOrdinals.Add(mNames(i), i)
            Next
            mFields = New Fields(Me, mNames.Length)
            mPosition = 0
            mIsOpen = True
        End Sub

        ''' <summary>
        ''' The position of a field given by name (any letter case) or by number, from 0.
        ''' </summary>
        Friend Function Ordinal(ByVal index As Object) As Integer
            Dim position As Integer
            If TypeOf index Is String Then
                If mOrdinals.TryGetValue(CStr(index), position) Then Return position
            ElseIf index IsNot Nothing AndAlso Not IsDBNull(index) Then
                position = CInt(index)
                If position >= 0 AndAlso position < mNames.Length Then Return position
            End If
            Throw AdoErrors.Create(AdoErrors.ErrItemNotFound, "ADODB.Fields")
        End Function

        ''' <summary>
        ''' The value of a column in the current row: DBNull for NULL, otherwise the .NET value
        ''' the driver gave.
        ''' </summary>
        Friend Function CurrentValue(ByVal ordinal As Integer) As Object
            If EOF Then Throw AdoErrors.Create(AdoErrors.ErrBofOrEof, "ADODB.Field")
            Return mRows(mPosition)(ordinal)
        End Function

        ''' <summary>
        ''' True for the result of a query, False for statements that return no rows.
        ''' </summary>
        Friend ReadOnly Property HasColumns() As Boolean
            Get
                Return mNames.Length > 0
            End Get
        End Property

        Friend Function ColumnType(ByVal ordinal As Integer) As DataTypeEnum
            Return mTypes(ordinal)
        End Function

        Friend Function ColumnSize(ByVal ordinal As Integer) As Integer
            Return mSizes(ordinal)
        End Function

        Private Sub CheckOpen()
            If Not mIsOpen Then Throw AdoErrors.Create(AdoErrors.ErrObjectClosed, "ADODB.Recordset")
        End Sub

        ''' <summary>
        ''' The ADO type of an ODBC column type. The Unicode driver reports text columns as wide
        ''' (NVarChar, ...); they are reported by their column type (varchar is adVarChar), as
        ''' ADO did for the same columns.
        ''' </summary>
        Private Shared Function AdoType(ByVal odbc As OdbcType) As DataTypeEnum
            Select Case odbc
                Case OdbcType.SmallInt
                    Return DataTypeEnum.adSmallInt
                Case OdbcType.Int
                    Return DataTypeEnum.adInteger
                Case OdbcType.BigInt
                    Return DataTypeEnum.adBigInt
                Case OdbcType.Real
                    Return DataTypeEnum.adSingle
                Case OdbcType.Double
                    Return DataTypeEnum.adDouble
                Case OdbcType.Numeric, OdbcType.Decimal
                    Return DataTypeEnum.adNumeric
                Case OdbcType.Bit
                    Return DataTypeEnum.adBoolean
                Case OdbcType.Char, OdbcType.NChar
                    Return DataTypeEnum.adChar
                Case OdbcType.VarChar, OdbcType.NVarChar
                    Return DataTypeEnum.adVarChar
                Case OdbcType.Text, OdbcType.NText
                    Return DataTypeEnum.adLongVarChar
                Case OdbcType.Date
                    Return DataTypeEnum.adDBDate
                Case OdbcType.Time
                    Return DataTypeEnum.adDBTime
                Case OdbcType.DateTime, OdbcType.SmallDateTime
                    Return DataTypeEnum.adDBTimeStamp
                Case OdbcType.Binary, OdbcType.VarBinary, OdbcType.Timestamp
                    Return DataTypeEnum.adVarBinary
                Case OdbcType.Image
                    Return DataTypeEnum.adLongVarBinary
                Case Else
                    Return DataTypeEnum.adEmpty
            End Select
        End Function

    End Class

End Namespace
