' Stand-in for the VB6 support functions of Microsoft.VisualBasic.Compatibility (namespace
' Microsoft.VisualBasic.Compatibility.VB6): Format with VB6's format codes.
Imports System.Globalization
Imports System.Text

Namespace Microsoft.VisualBasic.Compatibility.VB6

    ''' <summary>
    ''' Format routes its input by type: Nothing and DBNull give an empty string, numbers and
    ''' numeric text go to Strings.Format, and dates and date text go to FormatDate. FormatDate
    ''' first handles the named formats. It then splits the style into tokens, where literals are
    ''' marked with a leading quote character and code runs are lowercased, and renders each token
    ''' with the current culture. It checks neighbouring code tokens to tell minutes from months,
    ''' and any AM/PM-style token switches hours to 12-hour.
    ''' </summary>
    <HideModuleName()>
    Public Module Support

        ''' <summary>
        ''' VB6's Format. A date, or text that reads as a date (and not as a number), is written with VB6's
        ''' date/time codes (d dd ddd dddd ddddd dddddd, m mm mmm mmmm, yy yyyy, h hh, n nn, s ss, q, y, w, ww,
        ''' ttttt, c, AM/PM am/pm A/P a/p AMPM, "literal", \x; m after h or before s is the minute) or a named
        ''' format (General Date, Long Date, Medium Date, Short Date, Long Time, Medium Time, Short Time).
        ''' A number goes to Strings.Format, whose number codes and named formats are VB6's. Other text is
        ''' returned unchanged.
        ''' </summary>
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            If Expression Is Nothing OrElse TypeOf Expression Is DBNull Then Return ""
            If TypeOf Expression Is String Then
                Dim strValue As String = CStr(Expression)
                If IsNumeric(strValue) Then Return Strings.Format(CDbl(strValue), Style)
                If IsDate(strValue) Then Return FormatDate(CDate(strValue), Style)
                ' Text that is neither a number nor a date comes back unchanged whatever Style
                ' holds. VB6's Format would apply its string codes (@ & < > !) here, but this stub
                ' does not.
                Return strValue
            End If
            If TypeOf Expression Is Date Then Return FormatDate(CDate(Expression), Style)
            Return Strings.Format(Expression, Style)
        End Function

        Private Function FormatDate(ByVal dt As Date, ByVal strStyle As String) As String
            Dim dtf As DateTimeFormatInfo = CultureInfo.CurrentCulture.DateTimeFormat
            Select Case If(strStyle, "").Trim().ToLowerInvariant()
                Case "", "general date"
                    If dt.TimeOfDay = TimeSpan.Zero Then Return dt.ToString(dtf.ShortDatePattern)
                    If dt.Date = Date.MinValue.Date Then Return dt.ToString(dtf.LongTimePattern)
                    Return dt.ToString(dtf.ShortDatePattern & " " & dtf.LongTimePattern)
                Case "long date" : Return dt.ToString(dtf.LongDatePattern)
                Case "medium date" : Return dt.ToString("dd-MMM-yy")
                Case "short date" : Return dt.ToString(dtf.ShortDatePattern)
                Case "long time" : Return dt.ToString(dtf.LongTimePattern)
                Case "medium time" : Return dt.ToString("hh:mm tt")
                Case "short time" : Return dt.ToString("HH:mm")
            End Select

            ' Split into runs of one code letter (and the literals between them).
            Dim tokens As New List(Of String)
            Dim i As Integer = 0
            While i < strStyle.Length
                Dim c As Char = strStyle(i)
                If c = """"c Then
                    Dim j As Integer = strStyle.IndexOf(""""c, i + 1)
                    If j < 0 Then j = strStyle.Length
                    tokens.Add(ControlChars.Quote & strStyle.Substring(i + 1, Math.Max(0, j - i - 1)))
                    i = j + 1
                ElseIf c = "\"c AndAlso i + 1 < strStyle.Length Then
                    tokens.Add(ControlChars.Quote & strStyle(i + 1))
                    i += 2
                ElseIf StartsWithAt(strStyle, i, "AM/PM") OrElse StartsWithAt(strStyle, i, "A/P") Then
                    Dim n As Integer = If(StartsWithAt(strStyle, i, "AM/PM"), 5, 3)
                    tokens.Add(strStyle.Substring(i, n))
                    i += n
                ElseIf StartsWithAt(strStyle, i, "AMPM") Then
                    tokens.Add("AMPM")
                    i += 4
                ElseIf "dDmMyYhHnNsSqQwWtTcC".IndexOf(c) >= 0 Then
                    Dim j As Integer = i
                    While j < strStyle.Length AndAlso Char.ToLowerInvariant(strStyle(j)) = Char.ToLowerInvariant(c)
                        j += 1
                    End While
                    tokens.Add(strStyle.Substring(i, j - i).ToLowerInvariant())
                    i = j
                Else
                    tokens.Add(ControlChars.Quote & c)
                    i += 1
                End If
            End While

            Dim bol12Hour As Boolean = tokens.Exists(Function(t) t = "AMPM" OrElse (t.Contains("/") AndAlso Not t.StartsWith(ControlChars.Quote)))
            Dim sb As New StringBuilder
            Dim strLastCode As String = ""
            For k As Integer = 0 To tokens.Count - 1
                Dim t As String = tokens(k)
                If t.StartsWith(ControlChars.Quote) Then
                    Select Case t
                        Case ControlChars.Quote & "/" : sb.Append(dtf.DateSeparator)
                        Case ControlChars.Quote & ":" : sb.Append(dtf.TimeSeparator)
                        Case Else : sb.Append(t.Substring(1))
                    End Select
                    Continue For
                End If
                Select Case t
                    Case "d" : sb.Append(dt.Day)
                    Case "dd" : sb.Append(dt.Day.ToString("00"))
                    Case "ddd" : sb.Append(dtf.GetAbbreviatedDayName(dt.DayOfWeek))
                    Case "dddd" : sb.Append(dtf.GetDayName(dt.DayOfWeek))
                    Case "ddddd" : sb.Append(dt.ToString(dtf.ShortDatePattern))
                    Case "dddddd" : sb.Append(dt.ToString(dtf.LongDatePattern))
                    Case "w" : sb.Append(CInt(dt.DayOfWeek) + 1)
                    Case "ww" : sb.Append(dtf.Calendar.GetWeekOfYear(dt, CalendarWeekRule.FirstDay, DayOfWeek.Sunday))
                    Case "m", "mm"
                        Dim strNext As String = NextCode(tokens, k)
                        If strLastCode.StartsWith("h") OrElse strNext.StartsWith("s") Then
                            sb.Append(If(t = "m", dt.Minute.ToString(), dt.Minute.ToString("00")))
                        Else
                            sb.Append(If(t = "m", dt.Month.ToString(), dt.Month.ToString("00")))
                        End If
                    Case "mmm" : sb.Append(dtf.GetAbbreviatedMonthName(dt.Month))
                    Case "mmmm" : sb.Append(dtf.GetMonthName(dt.Month))
                    Case "q" : sb.Append((dt.Month - 1) \ 3 + 1)
                    Case "y" : sb.Append(dt.DayOfYear)
                    Case "yy" : sb.Append((dt.Year Mod 100).ToString("00"))
                    Case "yyy", "yyyy" : sb.Append(dt.Year.ToString("0000"))
                    Case "h", "hh"
                        Dim intHour As Integer = dt.Hour
                        If bol12Hour Then intHour = If(intHour Mod 12 = 0, 12, intHour Mod 12)
                        sb.Append(If(t = "h", intHour.ToString(), intHour.ToString("00")))
                    Case "n" : sb.Append(dt.Minute)
                    Case "nn" : sb.Append(dt.Minute.ToString("00"))
                    Case "s" : sb.Append(dt.Second)
                    Case "ss" : sb.Append(dt.Second.ToString("00"))
                    Case "ttttt" : sb.Append(dt.ToString(dtf.LongTimePattern))
                    Case "c" : sb.Append(FormatDate(dt, "General Date"))
                    Case "AM/PM" : sb.Append(If(dt.Hour < 12, "AM", "PM"))
                    Case "am/pm" : sb.Append(If(dt.Hour < 12, "am", "pm"))
                    Case "A/P" : sb.Append(If(dt.Hour < 12, "A", "P"))
                    Case "a/p" : sb.Append(If(dt.Hour < 12, "a", "p"))
                    Case "AMPM" : sb.Append(If(dt.Hour < 12, dtf.AMDesignator, dtf.PMDesignator))
                    Case Else
                        ' A run that is no VB6 code (e.g. "ddddddd") stands as written.
                        sb.Append(t)
                End Select
                strLastCode = t
            Next
            Return sb.ToString()
        End Function

        Private Function StartsWithAt(ByVal s As String, ByVal i As Integer, ByVal strWhat As String) As Boolean
            Return String.Compare(s, i, strWhat, 0, strWhat.Length, StringComparison.OrdinalIgnoreCase) = 0 AndAlso i + strWhat.Length <= s.Length
        End Function

        Private Function NextCode(ByVal tokens As List(Of String), ByVal k As Integer) As String
            For j As Integer = k + 1 To tokens.Count - 1
                If Not tokens(j).StartsWith(ControlChars.Quote) Then Return tokens(j)
            Next
            Return ""
        End Function

    End Module

End Namespace
