' Replacement for the VB6 compatibility runtime (VBLibrary): the smaller helper modules
' VB6VariantMethods (dates and Variant tests), VB6ArrayMethods (VB6 array statements),
' VB6SpecialMethods (ByVal and pointer helpers) and VB6Support (colour and weekday conversions).

Imports System.Drawing

Namespace VBLibrary

    Public Module VB6VariantMethods

        ''' <summary>VB6 Empty, which .NET has as Nothing (CStr gives "", numbers 0).</summary>
        Public ReadOnly Property Empty6 As Object
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>Date plus Number intervals ("yyyy", "q", "m", "y", "d", "w", "ww", "h", "n", "s").</summary>
        Public Function DateAdd6(ByVal Interval As String, ByVal Number As Double, ByVal DateValue As Object) As Date
            Return DateAdd(Interval, Number, DateValue)
        End Function

        ''' <summary>Number of intervals from Date1 to Date2.</summary>
        Public Function DateDiff6(ByVal Interval As String, ByVal Date1 As Object, ByVal Date2 As Object,
                                  Optional ByVal DayOfWeek As FirstDayOfWeek = FirstDayOfWeek.Sunday,
                                  Optional ByVal WeekOfYear As FirstWeekOfYear = FirstWeekOfYear.Jan1) As Long
            Return DateDiff(Interval, Date1, Date2, DayOfWeek, WeekOfYear)
        End Function

        ''' <summary>
        ''' VB6 IsMissing: True only for an argument that holds no value (Nothing or Missing). An
        ''' optional parameter with a default value is never missing, as in VB6 for typed parameters.
        ''' </summary>
        Public Function IsMissing6(ByVal ArgName As Object) As Boolean
            Return ArgName Is Nothing OrElse TypeOf ArgName Is Reflection.Missing
        End Function

        ''' <summary>VB6 IsNull: True for a database Null.</summary>
        Public Function IsNull6(ByVal Expression As Object) As Boolean
            Return TypeOf Expression Is DBNull
        End Function

    End Module

    Public Module VB6ArrayMethods

        ''' <summary>Upper bound of dimension Rank (from 1); VB6 error 9 for an array never dimensioned.</summary>
        Public Function UBound6(ByVal ArrayName As Array, Optional ByVal Rank As Integer = 1) As Integer
            If ArrayName Is Nothing Then Err.Raise(9, Nothing, "Subscript out of range")
            Return UBound(ArrayName, Rank)
        End Function

        ''' <summary>Lower bound of dimension Rank (from 1); VB6 error 9 for an array never dimensioned.</summary>
        Public Function LBound6(ByVal ArrayName As Array, Optional ByVal Rank As Integer = 1) As Integer
            If ArrayName Is Nothing Then Err.Raise(9, Nothing, "Subscript out of range")
            Return LBound(ArrayName, Rank)
        End Function

        ''' <summary>
        ''' VB6 ReDim: a new array with the bounds given as pairs {lower1, upper1, lower2, upper2, ...};
        ''' the element type of the old array is kept (Object when there was none).
        ''' </summary>
        Public Sub Redim6(ByRef ArrayValue As Object, ByVal Bounds As Integer())
            ArrayValue = NewArray(ElementTypeOf(ArrayValue), Bounds)
        End Sub

        ''' <summary>VB6 ReDim Preserve: as Redim6, keeping the elements that are inside both arrays.</summary>
        Public Sub RedimPreserve6(ByRef ArrayValue As Object, ByVal Bounds As Integer())
            Dim old As Array = TryCast(ArrayValue, Array)
            Dim result As Array = NewArray(ElementTypeOf(ArrayValue), Bounds)
            If old IsNot Nothing AndAlso old.Rank = result.Rank AndAlso old.Length > 0 AndAlso result.Length > 0 Then
                CopyCommon(old, result, 0, New Integer(result.Rank - 1) {})
            End If
            ArrayValue = result
        End Sub

        ''' <summary>VB6 Erase of a dynamic array: it is freed (Nothing).</summary>
        Public Sub Erase6(ByRef ArrayValue As Array)
            ArrayValue = Nothing
        End Sub

        ''' <summary>
        ''' A copy of the array, as VB6 array assignment made (the elements are copied; objects that
        ''' elements refer to are shared). Deep is not supported.
        ''' </summary>
        Public Function CloneArray6(ByVal ArrayValue As Array, ByVal Deep As Boolean) As Array
            If Deep Then Throw New NotSupportedException("CloneArray6 makes element copies only.")
            If ArrayValue Is Nothing Then Return Nothing
            Return DirectCast(ArrayValue.Clone(), Array)
        End Function

        Private Function ElementTypeOf(ByVal value As Object) As Type
            Dim old As Array = TryCast(value, Array)
            If old Is Nothing Then Return GetType(Object)
            Return old.GetType().GetElementType()
        End Function

        Private Function NewArray(ByVal elementType As Type, ByVal bounds As Integer()) As Array
            If bounds Is Nothing OrElse bounds.Length = 0 OrElse bounds.Length Mod 2 <> 0 Then Err.Raise(5)
            Dim rank As Integer = bounds.Length \ 2
            Dim lengths(rank - 1) As Integer
            Dim lowers(rank - 1) As Integer
            For d As Integer = 0 To rank - 1
                lowers(d) = bounds(2 * d)
                lengths(d) = bounds(2 * d + 1) - bounds(2 * d) + 1
                If lengths(d) < 0 Then Err.Raise(9, Nothing, "Subscript out of range")
            Next
            Return Array.CreateInstance(elementType, lengths, lowers)
        End Function

        ' Copies the elements whose indices lie inside both arrays, dimension by dimension.
        Private Sub CopyCommon(ByVal source As Array, ByVal target As Array, ByVal dimension As Integer, ByVal indices As Integer())
            Dim low As Integer = Math.Max(source.GetLowerBound(dimension), target.GetLowerBound(dimension))
            Dim high As Integer = Math.Min(source.GetUpperBound(dimension), target.GetUpperBound(dimension))
            For i As Integer = low To high
                indices(dimension) = i
                If dimension = source.Rank - 1 Then
                    target.SetValue(source.GetValue(indices), indices)
                Else
                    CopyCommon(source, target, dimension + 1, indices)
                End If
            Next
        End Sub

    End Module

    Public Module VB6SpecialMethods

        ''' <summary>Passes a value (a property, say) where a ByRef argument would otherwise write it back.</summary>
        Public Function ByVal6(Of T)(ByVal Value As T) As T
            Return Value
        End Function

    End Module

    Public Module VB6Support

        ''' <summary>The colour of a VB6 (OLE) colour number such as &amp;HC0FFFF.</summary>
        Public Function FromOleColor6(ByVal OleColor As Integer) As Color
            Return ColorTranslator.FromOle(OleColor)
        End Function

        Public Function Weekday6(ByVal DateValue As Date, Optional ByVal DayOfWeek As FirstDayOfWeek = FirstDayOfWeek.Sunday) As Integer
            Return Weekday(DateValue, DayOfWeek)
        End Function

    End Module

End Namespace
