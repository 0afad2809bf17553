' Stands in for the Jet 4.0 OLE DB provider (System.Data.OleDb) for tests on Linux, handing on to SQLite.
' This file: how Jet values are kept in SQLite (dates as 'yyyy-MM-dd HH:mm:ss' text, Yes/No as -1/0) and
' the conversions and VBA-style formatting that Jet's expression service does.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace System.Data.OleDb

    ''' <summary>
    ''' Reads and writes the SQLite forms of Jet values: dates as sortable text or OLE date serials,
    ''' and numbers as Long or Double. It also turns values into the text that VBA's CStr and Format
    ''' give under US settings. VbFormat splits the format on unquoted semicolons and checks named
    ''' formats first. It then sends date values, and numbers given a date-like format, to
    ''' FormatDate's token walk. Other numbers go to .NET custom numeric formatting, picking the
    ''' negative or zero section, after which a trailing decimal point is restored.
    ''' </summary>
    Friend Module JetValues

        ''' <summary>DATETIME values are kept as this text: it sorts and compares like the dates.</summary>
        Public Const StoreFormat As String = "yyyy-MM-dd HH:mm:ss"

        ''' <summary>Jet's day zero: a time without a date falls on it.</summary>
        Public ReadOnly DayZero As New DateTime(1899, 12, 30)

        Public ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        Private ReadOnly StoredDateRx As New Regex("^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}$", RegexOptions.CultureInvariant)
        Private ReadOnly TimeOnlyRx As New Regex("^\s*\d{1,2}:\d{2}(:\d{2})?\s*([AaPp][Mm]?)?\s*$", RegexOptions.CultureInvariant)

        ' ISO first, then the US forms that Jet's #..# literals and text conversion use.
        Private ReadOnly DateFormats As String() = {
            "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd", "yyyy-MM-dd HH:mm", "yyyy-MM-dd'T'HH:mm:ss",
            "yyyy-MM-dd'T'HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd'T'HH:mm",
            "yyyy-M-d", "yyyy-M-d H:mm:ss", "yyyy-M-d H:mm", "yyyy/M/d", "yyyy/M/d H:mm:ss", "yyyy/M/d H:mm",
            "M/d/yyyy", "M/d/yyyy H:mm:ss", "M/d/yyyy H:mm", "M/d/yyyy h:mm:ss tt", "M/d/yyyy h:mm tt",
            "M/d/yy", "M/d/yy H:mm:ss", "M/d/yy h:mm:ss tt", "M-d-yyyy", "M-d-yyyy H:mm:ss",
            "d-MMM-yyyy", "d-MMM-yy", "d MMM yyyy", "d MMMM yyyy", "MMM d, yyyy", "MMMM d, yyyy",
            "dddd, MMMM d, yyyy", "MMMM d yyyy", "MMM d yyyy"}

        Private ReadOnly TimeFormats As String() = {"H:mm:ss", "H:mm", "h:mm:ss tt", "h:mm tt", "h:mm:ss t", "h:mm t"}

        Public Function DateToStore(d As DateTime) As String
            Return d.ToString(StoreFormat, Inv)
        End Function

        Public Function IsStoredDate(s As String) As Boolean
            Return s IsNot Nothing AndAlso s.Length = 19 AndAlso StoredDateRx.IsMatch(s)
        End Function

        ''' <summary>Text to date the way Jet reads a #..# literal or converts text: ISO or US month/day/year,
        ''' with or without a time; a time alone falls on 1899-12-30.</summary>
        Public Function TryParseDate(text As String, ByRef d As DateTime) As Boolean
            If text Is Nothing Then Return False
            Dim s = text.Trim()
            If s.Length = 0 Then Return False
            If TimeOnlyRx.IsMatch(s) Then
                Dim t As DateTime
                If DateTime.TryParseExact(s.ToUpperInvariant(), TimeFormats, Inv, DateTimeStyles.NoCurrentDateDefault Or DateTimeStyles.AllowWhiteSpaces, t) Then
                    d = DayZero.Add(t.TimeOfDay)
                    Return True
                End If
            End If
            If DateTime.TryParseExact(s, DateFormats, Inv, DateTimeStyles.AllowWhiteSpaces, d) Then Return True
            ' month names etc.: the invariant culture reads like en-US
            If Regex.IsMatch(s, "[0-9]") AndAlso DateTime.TryParse(s, Inv, DateTimeStyles.AllowWhiteSpaces Or DateTimeStyles.NoCurrentDateDefault, d) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>Any SQLite value that stands for a date: stored text or a date serial number.</summary>
        Public Function TryGetDate(v As Object, ByRef d As DateTime) As Boolean
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return False
            If TypeOf v Is String Then Return TryParseDate(DirectCast(v, String), d)
            If TypeOf v Is Long OrElse TypeOf v Is Double OrElse TypeOf v Is Integer Then
                Dim x = Convert.ToDouble(v, Inv)
                If x < -657434 OrElse x > 2958465 Then Return False
                d = DateTime.FromOADate(x)
                Return True
            End If
            If TypeOf v Is DateTime Then
                d = DirectCast(v, DateTime)
                Return True
            End If
            Return False
        End Function

        Public Function IsNumber(v As Object) As Boolean
            Return TypeOf v Is Long OrElse TypeOf v Is Double OrElse TypeOf v Is Integer
        End Function

        ''' <summary>Number from a number or from text that reads as one (Jet converts text in arithmetic).</summary>
        Public Function TryGetNumber(v As Object, ByRef n As Object) As Boolean
            If TypeOf v Is Long OrElse TypeOf v Is Double Then
                n = v
                Return True
            End If
            If TypeOf v Is Integer Then
                n = CLng(DirectCast(v, Integer))
                Return True
            End If
            If TypeOf v Is String Then
                Dim s = DirectCast(v, String).Trim()
                Dim l As Long
                If Long.TryParse(s, NumberStyles.AllowLeadingSign, Inv, l) Then
                    n = l
                    Return True
                End If
                Dim d As Double
                If s.Length > 0 AndAlso Double.TryParse(s, NumberStyles.Float Or NumberStyles.AllowThousands, Inv, d) Then
                    n = d
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>VBA's CStr: what Jet shows for a value turned into text.</summary>
        Public Function ToJetString(v As Object) As String
            ' Nothing and DBNull give an empty string here, unlike VBA's CStr, which raises the
            ' "Invalid use of Null" error.
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return ""
            If TypeOf v Is String Then
                Dim s = DirectCast(v, String)
                If IsStoredDate(s) Then
                    Dim d As DateTime
                    If TryParseDate(s, d) Then Return GeneralDate(d)
                End If
                Return s
            End If
            If TypeOf v Is Double Then Return GeneralNumber(DirectCast(v, Double))
            If TypeOf v Is Byte() Then Return Encoding.Unicode.GetString(DirectCast(v, Byte()))
            Return Convert.ToString(v, Inv)
        End Function

        Public Function GeneralNumber(d As Double) As String
            If d = Math.Floor(d) AndAlso Math.Abs(d) < 1.0E+15 Then Return CLng(d).ToString(Inv)
            Return d.ToString("G15", Inv)
        End Function

        Public Function GeneralDate(d As DateTime) As String
            If d.TimeOfDay = TimeSpan.Zero Then Return d.ToString("M/d/yyyy", Inv)
            If d.Date = DayZero Then Return d.ToString("h:mm:ss tt", Inv)
            Return d.ToString("M/d/yyyy h:mm:ss tt", Inv)
        End Function

        ' ---------------------------------------------------------------- Format()

        ''' <summary>VBA's Format(value, format) as Jet's expression service does it (US settings).</summary>
        Public Function VbFormat(v As Object, fmt As String) As Object
            If fmt Is Nothing Then fmt = ""
            Dim sections = SplitSections(fmt)
            If v Is Nothing OrElse TypeOf v Is DBNull Then
                If sections.Count >= 4 Then Return Unescape(sections(3))
                Return DBNull.Value
            End If

            Dim named = NamedFormat(v, fmt)
            If named IsNot Nothing Then Return named

            Dim d As DateTime
            Dim n As Object = Nothing
            If fmt.Length = 0 Then
                If TypeOf v Is String Then Return ToJetString(v)
                Return ToJetString(v)
            End If

            If TypeOf v Is String Then
                Dim s = DirectCast(v, String)
                If TryParseDate(s, d) AndAlso Not TryGetNumber(s, n) Then Return FormatDate(d, fmt)
                If TryGetNumber(s, n) Then Return FormatNumber(n, sections)
                ' Text that reads as neither a date nor a number comes back unchanged whatever the
                ' format, unlike VBA's Format, which applies the text codes @, &, < and > to it.
                Return s
            End If
            If IsNumber(v) Then
                If LooksLikeDateFormat(fmt) AndAlso TryGetDate(v, d) Then Return FormatDate(d, fmt)
                TryGetNumber(v, n)
                Return FormatNumber(n, sections)
            End If
            Return ToJetString(v)
        End Function

        Private Function NamedFormat(v As Object, fmt As String) As String
            Dim d As DateTime
            Dim n As Object = Nothing
            Dim isDate = TypeOf v Is String AndAlso TryParseDate(DirectCast(v, String), d)
            If Not isDate AndAlso IsNumber(v) Then TryGetDate(v, d)
            Select Case fmt.Trim().ToLowerInvariant()
                Case "general date"
                    If isDate OrElse IsNumber(v) Then Return GeneralDate(d)
                    Return ToJetString(v)
                Case "long date" : If TryGetDate(v, d) Then Return d.ToString("dddd, MMMM d, yyyy", Inv)
                Case "medium date" : If TryGetDate(v, d) Then Return d.ToString("dd-MMM-yy", Inv)
                Case "short date" : If TryGetDate(v, d) Then Return d.ToString("M/d/yyyy", Inv)
                Case "long time" : If TryGetDate(v, d) Then Return d.ToString("h:mm:ss tt", Inv)
                Case "medium time" : If TryGetDate(v, d) Then Return d.ToString("hh:mm tt", Inv)
                Case "short time" : If TryGetDate(v, d) Then Return d.ToString("HH:mm", Inv)
                Case "general number" : If TryGetNumber(v, n) Then Return ToJetString(n)
                Case "currency" : If TryGetNumber(v, n) Then Return FormatNumber(n, SplitSections("$#,##0.00;($#,##0.00)"))
                Case "fixed" : If TryGetNumber(v, n) Then Return FormatNumber(n, SplitSections("0.00"))
                Case "standard" : If TryGetNumber(v, n) Then Return FormatNumber(n, SplitSections("#,##0.00"))
                Case "percent" : If TryGetNumber(v, n) Then Return FormatNumber(n, SplitSections("0.00%"))
                Case "scientific" : If TryGetNumber(v, n) Then Return Convert.ToDouble(n, Inv).ToString("0.00E+00", Inv)
                Case "yes/no" : If TryGetNumber(v, n) Then Return If(Convert.ToDouble(n, Inv) <> 0, "Yes", "No")
                Case "true/false" : If TryGetNumber(v, n) Then Return If(Convert.ToDouble(n, Inv) <> 0, "True", "False")
                Case "on/off" : If TryGetNumber(v, n) Then Return If(Convert.ToDouble(n, Inv) <> 0, "On", "Off")
            End Select
            Return Nothing
        End Function

        Private Function SplitSections(fmt As String) As List(Of String)
            Dim res As New List(Of String)
            Dim sb As New StringBuilder
            Dim inQ = False
            Dim i = 0
            While i < fmt.Length
                Dim c = fmt(i)
                If c = """"c Then
                    inQ = Not inQ
                    sb.Append(c)
                ElseIf c = "\"c AndAlso Not inQ AndAlso i + 1 < fmt.Length Then
                    sb.Append(c).Append(fmt(i + 1))
                    i += 1
                ElseIf c = ";"c AndAlso Not inQ Then
                    res.Add(sb.ToString())
                    sb.Clear()
                Else
                    sb.Append(c)
                End If
                i += 1
            End While
            res.Add(sb.ToString())
            Return res
        End Function

        Private Function Unescape(section As String) As String
            Dim sb As New StringBuilder
            Dim i = 0
            While i < section.Length
                Dim c = section(i)
                If c = """"c Then
                Else
                    If c = "\"c AndAlso i + 1 < section.Length Then
                        i += 1
                        c = section(i)
                    End If
                    sb.Append(c)
                End If
                i += 1
            End While
            Return sb.ToString()
        End Function

        Private Function LooksLikeDateFormat(fmt As String) As Boolean
            Dim inQ = False
            Dim hasDate = False
            For Each c In fmt
                If c = """"c Then inQ = Not inQ : Continue For
                If inQ Then Continue For
                If c = "0"c OrElse c = "#"c Then Return False
                If "dDmMyYhHnNsSqQwWcC".IndexOf(c) >= 0 Then hasDate = True
            Next
            Return hasDate
        End Function

        Private Function FormatNumber(n As Object, sections As List(Of String)) As String
            Dim x = Convert.ToDouble(n, Inv)
            Dim sec As String
            Dim value As Double = x
            If x < 0 AndAlso sections.Count >= 2 AndAlso sections(1).Length > 0 Then
                sec = sections(1)
                value = -x
            ElseIf x = 0 AndAlso sections.Count >= 3 AndAlso sections(2).Length > 0 Then
                sec = sections(2)
            Else
                sec = sections(0)
            End If
            If sec.Length = 0 Then Return GeneralNumber(x)
            Dim res As String
            If TypeOf n Is Long AndAlso value = x Then
                res = DirectCast(n, Long).ToString(ToNetNumberFormat(sec), Inv)
            Else
                res = value.ToString(ToNetNumberFormat(sec), Inv)
            End If
            ' VBA keeps the decimal point when the format has one but only optional digits after it:
            ' Format(50, "##.##") gives "50."
            Dim dot = IndexOutsideQuotes(sec, "."c)
            If dot >= 0 AndAlso res.IndexOf("."c) < 0 Then
                Dim after = sec.Substring(dot + 1)
                Dim zeros = 0
                For Each c In after
                    If c = "0"c Then zeros += 1
                    If c <> "0"c AndAlso c <> "#"c Then Exit For
                Next
                If zeros = 0 Then
                    Dim lastDigit = -1
                    For k = res.Length - 1 To 0 Step -1
                        If Char.IsDigit(res(k)) Then lastDigit = k : Exit For
                    Next
                    res = res.Insert(lastDigit + 1, ".")
                End If
            End If
            Return res
        End Function

        Private Function IndexOutsideQuotes(s As String, ch As Char) As Integer
            Dim inQ = False
            For i = 0 To s.Length - 1
                Dim c = s(i)
                If c = """"c Then
                    inQ = Not inQ
                ElseIf c = "\"c Then
                    i += 1
                ElseIf c = ch AndAlso Not inQ Then
                    Return i
                End If
            Next
            Return -1
        End Function

        Private Function ToNetNumberFormat(sec As String) As String
            ' .NET custom numeric formats read 0 # . , % E+ \x and "..." as VBA does.
            Return sec
        End Function

        Private Function FormatDate(d As DateTime, fmt As String) As String
            ' tokens: (letter, count) for date parts; literals as text
            Dim toks As New List(Of KeyValuePair(Of String, String)) ' kind, text
            Dim i = 0
            Dim hasAmPm = False
            While i < fmt.Length
                Dim c = fmt(i)
                Dim rest = fmt.Substring(i)
                If c = """"c Then
                    Dim j = fmt.IndexOf(""""c, i + 1)
                    If j < 0 Then j = fmt.Length
                    toks.Add(New KeyValuePair(Of String, String)("lit", fmt.Substring(i + 1, Math.Max(0, j - i - 1))))
                    i = j + 1
                    Continue While
                End If
                If c = "\"c AndAlso i + 1 < fmt.Length Then
                    toks.Add(New KeyValuePair(Of String, String)("lit", fmt(i + 1).ToString()))
                    i += 2
                    Continue While
                End If
                If rest.StartsWith("AM/PM", StringComparison.OrdinalIgnoreCase) Then
                    toks.Add(New KeyValuePair(Of String, String)("ampm", rest.Substring(0, 5)))
                    hasAmPm = True
                    i += 5
                    Continue While
                End If
                If rest.StartsWith("A/P", StringComparison.OrdinalIgnoreCase) Then
                    toks.Add(New KeyValuePair(Of String, String)("ap", rest.Substring(0, 3)))
                    hasAmPm = True
                    i += 3
                    Continue While
                End If
                If rest.StartsWith("AMPM", StringComparison.OrdinalIgnoreCase) Then
                    toks.Add(New KeyValuePair(Of String, String)("ampm", "AM/PM"))
                    hasAmPm = True
                    i += 4
                    Continue While
                End If
                Dim lc = Char.ToLowerInvariant(c)
                If "dmyhnswqct".IndexOf(lc) >= 0 Then
                    Dim j = i
                    While j < fmt.Length AndAlso Char.ToLowerInvariant(fmt(j)) = lc
                        j += 1
                    End While
                    toks.Add(New KeyValuePair(Of String, String)(lc.ToString(), New String(lc, j - i)))
                    i = j
                    Continue While
                End If
                toks.Add(New KeyValuePair(Of String, String)("lit", c.ToString()))
                i += 1
            End While

            Dim sb As New StringBuilder
            For k = 0 To toks.Count - 1
                Dim kind = toks(k).Key
                Dim cnt = toks(k).Value.Length
                Select Case kind
                    Case "lit"
                        sb.Append(toks(k).Value)
                    Case "d"
                        Select Case cnt
                            Case 1 : sb.Append(d.Day.ToString(Inv))
                            Case 2 : sb.Append(d.ToString("dd", Inv))
                            Case 3 : sb.Append(d.ToString("ddd", Inv))
                            Case 4 : sb.Append(d.ToString("dddd", Inv))
                            Case 5 : sb.Append(d.ToString("M/d/yyyy", Inv))
                            Case Else : sb.Append(d.ToString("dddd, MMMM d, yyyy", Inv))
                        End Select
                    Case "m"
                        If cnt <= 2 AndAlso IsMinuteContext(toks, k) Then
                            sb.Append(If(cnt = 1, d.Minute.ToString(Inv), d.ToString("mm", Inv)))
                        Else
                            Select Case cnt
                                Case 1 : sb.Append(d.Month.ToString(Inv))
                                Case 2 : sb.Append(d.ToString("MM", Inv))
                                Case 3 : sb.Append(d.ToString("MMM", Inv))
                                Case Else : sb.Append(d.ToString("MMMM", Inv))
                            End Select
                        End If
                    Case "y"
                        Select Case cnt
                            Case 1 : sb.Append(d.DayOfYear.ToString(Inv))
                            Case 2 : sb.Append(d.ToString("yy", Inv))
                            Case 3 : sb.Append(d.ToString("yy", Inv)).Append(d.DayOfYear.ToString(Inv))
                            Case Else : sb.Append(d.Year.ToString("0000", Inv))
                        End Select
                    Case "h"
                        Dim h = d.Hour
                        If hasAmPm Then
                            h = h Mod 12
                            If h = 0 Then h = 12
                        End If
                        sb.Append(If(cnt = 1, h.ToString(Inv), h.ToString("00", Inv)))
                    Case "n"
                        sb.Append(If(cnt = 1, d.Minute.ToString(Inv), d.Minute.ToString("00", Inv)))
                    Case "s"
                        sb.Append(If(cnt = 1, d.Second.ToString(Inv), d.Second.ToString("00", Inv)))
                    Case "q"
                        sb.Append(((d.Month - 1) \ 3 + 1).ToString(Inv))
                    Case "w"
                        If cnt = 1 Then
                            sb.Append((CInt(d.DayOfWeek) + 1).ToString(Inv))
                        Else
                            sb.Append(Inv.Calendar.GetWeekOfYear(d, CalendarWeekRule.FirstDay, DayOfWeek.Sunday).ToString(Inv))
                        End If
                    Case "c"
                        sb.Append(GeneralDate(d))
                    Case "t"
                        If cnt >= 5 Then sb.Append(d.ToString("h:mm:ss tt", Inv)) Else sb.Append(toks(k).Value)
                    Case "ampm"
                        Dim am = d.Hour < 12
                        Dim t = toks(k).Value
                        Dim word = If(am, t.Substring(0, 2), t.Substring(3, 2))
                        sb.Append(word)
                    Case "ap"
                        Dim am = d.Hour < 12
                        Dim t = toks(k).Value
                        sb.Append(If(am, t.Substring(0, 1), t.Substring(2, 1)))
                End Select
            Next
            Return sb.ToString()
        End Function

        ''' <summary>m/mm is minutes right after an hour or right before seconds (separators between).</summary>
        Private Function IsMinuteContext(toks As List(Of KeyValuePair(Of String, String)), k As Integer) As Boolean
            For j = k - 1 To 0 Step -1
                Dim kind = toks(j).Key
                If kind = "lit" Then
                    If toks(j).Value = ":" OrElse toks(j).Value = " " Then Continue For
                    Exit For
                End If
                If kind = "h" Then Return True
                Exit For
            Next
            For j = k + 1 To toks.Count - 1
                Dim kind = toks(j).Key
                If kind = "lit" Then
                    If toks(j).Value = ":" Then Continue For
                    Exit For
                End If
                If kind = "s" Then Return True
                Exit For
            Next
            Return False
        End Function

    End Module

End Namespace
