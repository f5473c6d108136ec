' Replacement for the VB6 compatibility runtime (VBLibrary): the VB6 Format rules behind
' VB6Methods.Format6. Number formats are handed on to Microsoft.VisualBasic's Format, whose number
' formats are VB6's; date formats are read with the VB6 tokens here, because .NET's differ
' ("mm" is the month in VB6 but minutes in .NET, "n" is VB6's minute).

Imports System.Globalization
Imports System.Text

Namespace VBLibrary

    ''' <summary>
    ''' Turns a value and a VB6 Format mask into text. Nothing and DBNull give an empty string, and
    ''' an empty mask gives CStr of the value. A mask with @ or &amp; outside quotes goes to the
    ''' text formatter. A string value is first read as a number or a date. A mask with any date
    ''' letter outside quotes is rendered token by token by FormatDate, and any other mask goes to
    ''' Strings.Format. Unquoted strips quoted and \-escaped characters so literal text never
    ''' decides the kind of mask, and HasAmPm checks the whole mask first so that an hour placed
    ''' before its AM/PM token is already on the twelve-hour clock.
    ''' </summary>
    Friend Module VB6Format

        Friend Function FormatValue(ByVal value As Object, ByVal mask As String,
                                    ByVal firstDay As FirstDayOfWeek, ByVal firstWeek As FirstWeekOfYear) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            If String.IsNullOrEmpty(mask) Then Return CStr(value)
            If IsTextMask(mask) Then Return FormatText(CStr(value), mask)

            Dim dateMask As Boolean = IsDateMask(mask)
            If TypeOf value Is String Then
                Dim text As String = CStr(value)
                If IsNumeric(text) Then
                    value = CDbl(text)
                ElseIf IsDate(text) Then
                    value = CDate(text)
                Else
                    Return text
                End If
            End If

            If TypeOf value Is Date Then
                If dateMask Then Return FormatDate(CDate(value), mask, firstDay, firstWeek)
                Return Strings.Format(CDate(value).ToOADate(), mask)
            End If
            If TypeOf value Is Boolean Then value = If(CBool(value), -1, 0)
            If IsNumberType(value) Then
                If dateMask Then Return FormatDate(Date.FromOADate(CDbl(value)), mask, firstDay, firstWeek)
                Return Strings.Format(value, mask)
            End If
            Return CStr(value)
        End Function

        Private Function IsNumberType(ByVal value As Object) As Boolean
            Select Case Type.GetTypeCode(value.GetType())
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                     TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    Return True
            End Select
            Return False
        End Function

        ' The characters of the mask outside "quoted" text and \-escaped characters.
        Private Function Unquoted(ByVal mask As String) As String
            Dim result As New StringBuilder
            Dim i As Integer = 0
            While i < mask.Length
                Select Case mask(i)
                    Case """"c
                        Dim close As Integer = mask.IndexOf(""""c, i + 1)
                        i = If(close < 0, mask.Length, close + 1)
                    Case "\"c
                        i += 2
                    Case Else
                        result.Append(mask(i))
                        i += 1
                End Select
            End While
            Return result.ToString()
        End Function

        Private Function IsTextMask(ByVal mask As String) As Boolean
            Return Unquoted(mask).IndexOfAny(New Char() {"@"c, "&"c}) >= 0
        End Function

        Private Function IsDateMask(ByVal mask As String) As Boolean
            Return Unquoted(mask).ToLowerInvariant().IndexOfAny("dmyhnswqct".ToCharArray()) >= 0
        End Function

        ' VB6 text formats: @ a character or a space, & a character or nothing, filled from the
        ' right unless ! asks for left to right; < lower case, > upper case.
        Private Function FormatText(ByVal text As String, ByVal mask As String) As String
            Dim tokens As New List(Of String)
            Dim leftToRight As Boolean = False
            Dim i As Integer = 0
            While i < mask.Length
                Dim c As Char = mask(i)
                Select Case c
                    Case """"c
                        Dim close As Integer = mask.IndexOf(""""c, i + 1)
                        If close < 0 Then close = mask.Length
                        tokens.Add(mask.Substring(i + 1, close - i - 1))
                        i = close + 1
                        Continue While
                    Case "\"c
                        If i + 1 < mask.Length Then tokens.Add(mask(i + 1).ToString())
                        i += 2
                        Continue While
                    Case "!"c
                        leftToRight = True
                    Case "<"c
                        text = text.ToLower()
                    Case ">"c
                        text = text.ToUpper()
                    Case "@"c, "&"c
                        tokens.Add(Nothing)
                        tokens.Add(c.ToString())
                    Case Else
                        ' A ; is copied as literal text here, so a text mask never gets a second
                        ' section; VB6 reads ; in a text format as the start of the section used
                        ' for zero-length strings.
                        tokens.Add(c.ToString())
                End Select
                i += 1
            End While

            ' A placeholder is the pair (Nothing, "@" or "&"); anything else is literal text.
            Dim parts As New List(Of String)
            Dim k As Integer = 0
            While k < tokens.Count
                If tokens(k) Is Nothing Then
                    parts.Add(ChrW(0) & tokens(k + 1))
                    k += 2
                Else
                    parts.Add(tokens(k))
                    k += 1
                End If
            End While

            Dim result As New StringBuilder
            If leftToRight Then
                Dim position As Integer = 0
                For Each part As String In parts
                    If part.Length = 2 AndAlso part(0) = ChrW(0) Then
                        If position < text.Length Then
                            result.Append(text(position))
                            position += 1
                        ElseIf part(1) = "@"c Then
                            result.Append(" "c)
                        End If
                    Else
                        result.Append(part)
                    End If
                Next
                If position < text.Length Then result.Append(text.Substring(position))
            Else
                Dim position As Integer = text.Length - 1
                For p As Integer = parts.Count - 1 To 0 Step -1
                    Dim part As String = parts(p)
                    If part.Length = 2 AndAlso part(0) = ChrW(0) Then
                        If position >= 0 Then
                            result.Insert(0, text(position))
                            position -= 1
                        ElseIf part(1) = "@"c Then
                            result.Insert(0, " "c)
                        End If
                    Else
                        result.Insert(0, part)
                    End If
                Next
                If position >= 0 Then result.Insert(0, text.Substring(0, position + 1))
            End If
            Return result.ToString()
        End Function

        ' VB6 date tokens (any case): d dd ddd dddd ddddd dddddd, w ww, m mm mmm mmmm (m and mm
        ' are minutes right after an hour token), q, y yy yyyy, h hh, n nn, s ss, ttttt, c,
        ' AM/PM am/pm A/P a/p AMPM; / and : are the culture's separators.
        Private Function FormatDate(ByVal d As Date, ByVal mask As String,
                                    ByVal firstDay As FirstDayOfWeek, ByVal firstWeek As FirstWeekOfYear) As String
            Dim info As DateTimeFormatInfo = CultureInfo.CurrentCulture.DateTimeFormat
            Dim invariant As CultureInfo = CultureInfo.InvariantCulture
            Dim twelveHour As Boolean = HasAmPm(mask)
            Dim afterHour As Boolean = False
            Dim result As New StringBuilder
            Dim i As Integer = 0
            While i < mask.Length
                Dim c As Char = mask(i)
                If c = """"c Then
                    Dim close As Integer = mask.IndexOf(""""c, i + 1)
                    If close < 0 Then close = mask.Length
                    result.Append(mask, i + 1, close - i - 1)
                    i = close + 1
                    Continue While
                End If
                If c = "\"c Then
                    If i + 1 < mask.Length Then result.Append(mask(i + 1))
                    i += 2
                    Continue While
                End If
                If c = "/"c Then
                    result.Append(info.DateSeparator)
                    i += 1
                    Continue While
                End If
                If c = ":"c Then
                    result.Append(info.TimeSeparator)
                    i += 1
                    Continue While
                End If
                If At(mask, i, "AM/PM") Then
                    Dim designator As String = If(d.Hour < 12, "AM", "PM")
                    result.Append(If(Char.IsLower(c), designator.ToLowerInvariant(), designator))
                    i += 5
                    Continue While
                End If
                If At(mask, i, "A/P") Then
                    Dim designator As String = If(d.Hour < 12, "A", "P")
                    result.Append(If(Char.IsLower(c), designator.ToLowerInvariant(), designator))
                    i += 3
                    Continue While
                End If
                If At(mask, i, "AMPM") Then
                    result.Append(If(d.Hour < 12, info.AMDesignator, info.PMDesignator))
                    i += 4
                    Continue While
                End If

                Dim lower As Char = Char.ToLowerInvariant(c)
                Dim run As Integer = 1
                While i + run < mask.Length AndAlso Char.ToLowerInvariant(mask(i + run)) = lower
                    run += 1
                End While

                Dim take As Integer = 1
                Dim wasHour As Boolean = False
                Select Case lower
                    Case "d"c
                        take = Math.Min(run, 6)
                        Select Case take
                            Case 1 : result.Append(d.Day.ToString(invariant))
                            Case 2 : result.Append(d.Day.ToString("00", invariant))
                            Case 3 : result.Append(info.GetAbbreviatedDayName(d.DayOfWeek))
                            Case 4 : result.Append(info.GetDayName(d.DayOfWeek))
                            Case 5 : result.Append(d.ToString(info.ShortDatePattern, info))
                            Case 6 : result.Append(d.ToString(info.LongDatePattern, info))
                        End Select
                    Case "m"c
                        take = Math.Min(run, 4)
                        If take <= 2 AndAlso afterHour Then
                            result.Append(If(take = 1, d.Minute.ToString(invariant), d.Minute.ToString("00", invariant)))
                        Else
                            Select Case take
                                Case 1 : result.Append(d.Month.ToString(invariant))
                                Case 2 : result.Append(d.Month.ToString("00", invariant))
                                Case 3 : result.Append(info.GetAbbreviatedMonthName(d.Month))
                                Case 4 : result.Append(info.GetMonthName(d.Month))
                            End Select
                        End If
                    Case "n"c
                        take = Math.Min(run, 2)
                        result.Append(If(take = 1, d.Minute.ToString(invariant), d.Minute.ToString("00", invariant)))
                    Case "y"c
                        If run >= 4 Then
                            take = 4
                            result.Append(d.Year.ToString("0000", invariant))
                        ElseIf run >= 2 Then
                            take = 2
                            result.Append((d.Year Mod 100).ToString("00", invariant))
                        Else
                            result.Append(d.DayOfYear.ToString(invariant))
                        End If
                    Case "h"c
                        take = Math.Min(run, 2)
                        Dim hour As Integer = d.Hour
                        If twelveHour Then
                            hour = hour Mod 12
                            If hour = 0 Then hour = 12
                        End If
                        result.Append(If(take = 1, hour.ToString(invariant), hour.ToString("00", invariant)))
                        wasHour = True
                    Case "s"c
                        take = Math.Min(run, 2)
                        result.Append(If(take = 1, d.Second.ToString(invariant), d.Second.ToString("00", invariant)))
                    Case "w"c
                        If run >= 2 Then
                            take = 2
                            result.Append(DatePart(DateInterval.WeekOfYear, d, firstDay, firstWeek).ToString(invariant))
                        Else
                            result.Append(Weekday(d, firstDay).ToString(invariant))
                        End If
                    Case "q"c
                        result.Append(((d.Month - 1) \ 3 + 1).ToString(invariant))
                    Case "c"c
                        If d.TimeOfDay = TimeSpan.Zero Then
                            result.Append(d.ToString(info.ShortDatePattern, info))
                        ElseIf d.Date = Date.MinValue OrElse d.Date = New Date(1899, 12, 30) Then
                            result.Append(d.ToString(info.LongTimePattern, info))
                        Else
                            result.Append(d.ToString(info.ShortDatePattern, info) & " " & d.ToString(info.LongTimePattern, info))
                        End If
                    Case "t"c
                        If run >= 5 Then
                            take = 5
                            result.Append(d.ToString(info.LongTimePattern, info))
                        Else
                            result.Append(c)
                        End If
                    Case Else
                        result.Append(c)
                        i += 1
                        Continue While
                End Select
                afterHour = wasHour
                i += take
            End While
            Return result.ToString()
        End Function

        Private Function At(ByVal mask As String, ByVal index As Integer, ByVal token As String) As Boolean
            Return index + token.Length <= mask.Length AndAlso
                   String.Compare(mask, index, token, 0, token.Length, StringComparison.OrdinalIgnoreCase) = 0
        End Function

        Private Function HasAmPm(ByVal mask As String) As Boolean
            Dim text As String = Unquoted(mask).ToUpperInvariant()
            Return text.Contains("AM/PM") OrElse text.Contains("A/P") OrElse text.Contains("AMPM")
        End Function

    End Module

End Namespace
