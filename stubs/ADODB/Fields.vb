' Replacement for the ADO library (ADODB): the Fields collection and the Field object of a Recordset.

Imports System.Globalization

Namespace ADODB

    ''' <summary>
    ''' The columns of a Recordset, found by name (any letter case) or by position from 0.
    ''' </summary>
    Public Class Fields

        Private ReadOnly mRecordset As Recordset
        Private ReadOnly mFields As Field()

        Friend Sub New(ByVal recordset As Recordset, ByVal count As Integer)
            mRecordset = recordset
            ReDim mFields(count - 1)
            For i As Integer = 0 To count - 1
                mFields(i) = New Field(recordset, i)
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Return mFields(mRecordset.Ordinal(Index))
            End Get
        End Property

    End Class

    ''' <summary>
    ''' One column of a Recordset. Value reads the column in the row that is current when it is
    ''' read, as in ADO.
    ''' The program also uses a Field itself as a value (rs!col assigned to String, Short or
    ''' Integer, joined with &amp;, compared with Strings). For that a Field converts to
    ''' String/Short/Integer/Double/Date/Boolean, has the String operators, and is IConvertible so
    ''' that VB's own conversions (CStr, CDate, ... on an Object) work on it too. The conversions
    ''' and comparisons are VB's own ones applied to Value, so a NULL fails to convert and
    ''' compares as neither equal nor different, as Null did.
    ''' Note that IsDBNull(rs!col) is always False, as rs!col is the Field: use rs!col.Value.
    ''' </summary>
    Public Class Field
        Implements IConvertible

        Private ReadOnly mRecordset As Recordset
        Private ReadOnly mOrdinal As Integer

        Friend Sub New(ByVal recordset As Recordset, ByVal ordinal As Integer)
            mRecordset = recordset
            mOrdinal = ordinal
        End Sub

        ''' <summary>
        ''' The value in the current row: DBNull for NULL, otherwise the column's .NET value.
        ''' </summary>
        Public ReadOnly Property Value() As Object
            Get
                Return mRecordset.CurrentValue(mOrdinal)
            End Get
        End Property

        ''' <summary>
        ''' The column size the driver reports: characters for text, bytes for fixed types.
        ''' </summary>
        Public ReadOnly Property DefinedSize() As Integer
            Get
                Return mRecordset.ColumnSize(mOrdinal)
            End Get
        End Property

        Public ReadOnly Property [Type]() As DataTypeEnum
            Get
                Return mRecordset.ColumnType(mOrdinal)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Convert.ToString(Value, CultureInfo.CurrentCulture)
        End Function

        ' Conversions (VB's own, on Value).

        Public Shared Narrowing Operator CType(ByVal field As Field) As String
            Return CStr(field.Value)
        End Operator

        Public Shared Narrowing Operator CType(ByVal field As Field) As Short
            Return CShort(field.Value)
        End Operator

        Public Shared Narrowing Operator CType(ByVal field As Field) As Integer
            Return CInt(field.Value)
        End Operator

        Public Shared Narrowing Operator CType(ByVal field As Field) As Double
            Return CDbl(field.Value)
        End Operator

        Public Shared Narrowing Operator CType(ByVal field As Field) As Date
            Return CDate(field.Value)
        End Operator

        Public Shared Narrowing Operator CType(ByVal field As Field) As Boolean
            Return CBool(field.Value)
        End Operator

        ' Joining with Strings; NULL joins as "".

        Public Shared Operator &(ByVal left As Field, ByVal right As String) As String
            Return CStr(left.Value & right)
        End Operator

        Public Shared Operator &(ByVal left As String, ByVal right As Field) As String
            Return CStr(left & right.Value)
        End Operator

        ' Comparisons with Strings: VB's comparison of Value with the String (numeric when Value
        ' is a number); any comparison with NULL is False.

        Public Shared Operator =(ByVal left As Field, ByVal right As String) As Boolean
            Return Compare(left.Value, right, ComparisonKind.Equal)
        End Operator

        Public Shared Operator <>(ByVal left As Field, ByVal right As String) As Boolean
            Return Compare(left.Value, right, ComparisonKind.NotEqual)
        End Operator

        Public Shared Operator <(ByVal left As Field, ByVal right As String) As Boolean
            Return Compare(left.Value, right, ComparisonKind.Less)
        End Operator

        Public Shared Operator >(ByVal left As Field, ByVal right As String) As Boolean
            Return Compare(left.Value, right, ComparisonKind.Greater)
        End Operator

        Public Shared Operator <=(ByVal left As Field, ByVal right As String) As Boolean
            Return Compare(left.Value, right, ComparisonKind.LessOrEqual)
        End Operator

        Public Shared Operator >=(ByVal left As Field, ByVal right As String) As Boolean
            Return Compare(left.Value, right, ComparisonKind.GreaterOrEqual)
        End Operator

        Public Shared Operator =(ByVal left As String, ByVal right As Field) As Boolean
            Return Compare(left, right.Value, ComparisonKind.Equal)
        End Operator

        Public Shared Operator <>(ByVal left As String, ByVal right As Field) As Boolean
            Return Compare(left, right.Value, ComparisonKind.NotEqual)
        End Operator

        Public Shared Operator <(ByVal left As String, ByVal right As Field) As Boolean
            Return Compare(left, right.Value, ComparisonKind.Less)
        End Operator

        Public Shared Operator >(ByVal left As String, ByVal right As Field) As Boolean
            Return Compare(left, right.Value, ComparisonKind.Greater)
        End Operator

        Public Shared Operator <=(ByVal left As String, ByVal right As Field) As Boolean
            Return Compare(left, right.Value, ComparisonKind.LessOrEqual)
        End Operator

        Public Shared Operator >=(ByVal left As String, ByVal right As Field) As Boolean
            Return Compare(left, right.Value, ComparisonKind.GreaterOrEqual)
        End Operator

        Private Enum ComparisonKind
            Equal
            NotEqual
            Less
            Greater
            LessOrEqual
            GreaterOrEqual
        End Enum

        ''' <summary>
        ''' VB's comparison of two Objects (Option Strict Off), False when either is NULL.
        ''' </summary>
        Private Shared Function Compare(ByVal left As Object, ByVal right As Object, ByVal kind As ComparisonKind) As Boolean
            If IsDBNull(left) OrElse IsDBNull(right) Then Return False
            Select Case kind
                Case ComparisonKind.Equal
                    Return CBool(left = right)
                Case ComparisonKind.NotEqual
                    Return CBool(left <> right)
                Case ComparisonKind.Less
                    Return CBool(left < right)
                Case ComparisonKind.Greater
                    Return CBool(left > right)
                Case ComparisonKind.LessOrEqual
                    Return CBool(left <= right)
                Case Else
                    Return CBool(left >= right)
            End Select
        End Function

        ' IConvertible, for VB's conversions of a Field passed as an Object: the value's own.

        Private Function GetTypeCode() As TypeCode Implements IConvertible.GetTypeCode
            Return Convert.GetTypeCode(Value)
        End Function

        Private Function ToBoolean(ByVal provider As IFormatProvider) As Boolean Implements IConvertible.ToBoolean
            Return Convert.ToBoolean(Value, provider)
        End Function

        Private Function ToChar(ByVal provider As IFormatProvider) As Char Implements IConvertible.ToChar
            Return Convert.ToChar(Value, provider)
        End Function

        Private Function ToSByte(ByVal provider As IFormatProvider) As SByte Implements IConvertible.ToSByte
            Return Convert.ToSByte(Value, provider)
        End Function

        Private Function ToByte(ByVal provider As IFormatProvider) As Byte Implements IConvertible.ToByte
            Return Convert.ToByte(Value, provider)
        End Function

        Private Function ToInt16(ByVal provider As IFormatProvider) As Short Implements IConvertible.ToInt16
            Return Convert.ToInt16(Value, provider)
        End Function

        Private Function ToUInt16(ByVal provider As IFormatProvider) As UShort Implements IConvertible.ToUInt16
            Return Convert.ToUInt16(Value, provider)
        End Function

        Private Function ToInt32(ByVal provider As IFormatProvider) As Integer Implements IConvertible.ToInt32
            Return Convert.ToInt32(Value, provider)
        End Function

        Private Function ToUInt32(ByVal provider As IFormatProvider) As UInteger Implements IConvertible.ToUInt32
            Return Convert.ToUInt32(Value, provider)
        End Function

        Private Function ToInt64(ByVal provider As IFormatProvider) As Long Implements IConvertible.ToInt64
            Return Convert.ToInt64(Value, provider)
        End Function

        Private Function ToUInt64(ByVal provider As IFormatProvider) As ULong Implements IConvertible.ToUInt64
            Return Convert.ToUInt64(Value, provider)
        End Function

        Private Function ToSingle(ByVal provider As IFormatProvider) As Single Implements IConvertible.ToSingle
            Return Convert.ToSingle(Value, provider)
        End Function

        Private Function ToDouble(ByVal provider As IFormatProvider) As Double Implements IConvertible.ToDouble
            Return Convert.ToDouble(Value, provider)
        End Function

        Private Function ToDecimal(ByVal provider As IFormatProvider) As Decimal Implements IConvertible.ToDecimal
            Return Convert.ToDecimal(Value, provider)
        End Function

        Private Function ToDateTime(ByVal provider As IFormatProvider) As Date Implements IConvertible.ToDateTime
            Return Convert.ToDateTime(Value, provider)
        End Function

        Private Function ToStringWith(ByVal provider As IFormatProvider) As String Implements IConvertible.ToString
            Return Convert.ToString(Value, provider)
        End Function

        Private Function ToType(ByVal conversionType As System.Type, ByVal provider As IFormatProvider) As Object Implements IConvertible.ToType
            Return Convert.ChangeType(Value, conversionType, provider)
        End Function

    End Class

End Namespace
