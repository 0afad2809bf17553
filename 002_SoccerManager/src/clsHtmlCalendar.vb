' Writes an HTML calendar page to a file through one shared StreamWriter, as full-size month grids
' that list each day's game and practice entries or as compact month grids that only mark days
' with an entry. A caller sets Output_Directory, the colors and the link lists, then calls
' StartCalendarFile, which opens the writer and emits a style block built from the colors. After
' that come any of AddCalendarHeader, OutputMonthToHtml, or StartSmallMonthTable,
' OutputSmallMonthToHtml and EndSmallMonthTable, and finally EndCalendarFile, which closes the
' document and the file. Every month grid is built the same way: leading days of the previous
' month, every day of the month, then trailing days of the next month, with a column counter
' closing the row after each seventh cell.
Imports System.IO
Imports System.Reflection

Public Class clsHtmlCalendar
    Private BackgroundColor As System.Windows.Media.Color
    Private TextColor As System.Windows.Media.Color
    Private HeadColor As System.Windows.Media.Color
    Private HeadTextColor As System.Windows.Media.Color
    Private sOutDir As String
    Private bIncComments As Boolean
    Private bIncIndex As Boolean
    Private bIncPracticeAttendance As Boolean
    Dim iButtonWidth As Integer = 75
    Dim iButtonHeight As Integer = 75

    ''' <summary>
    ''' Each list holds clsMonthLinkData entries, and each element is cast to that type when it is
    ''' searched, so an element of any other type throws when a day cell is built. Only the
    ''' current-month list adds content to cells, because cells outside the displayed month show
    ''' just their day number.
    ''' </summary>
    Private arrPrevMonthLinks As ArrayList
    Private arrCurrMonthLinks As ArrayList
    Private arrNextMonthLinks As ArrayList
    ''' <summary>
    ''' The one writer for the whole page, so each instance writes one file at a time; every output
    ''' method needs it opened by StartCalendarFile and not yet closed by EndCalendarFile.
    ''' </summary>
    Dim io As StreamWriter

    ''' <summary>
    ''' Defaults give a white page, black text, and blue headers with white header text until the
    ''' color properties are set.
    ''' </summary>
    Sub New()
        BackgroundColor = System.Windows.Media.Brushes.White.Color
        TextColor = System.Windows.Media.Brushes.Black.Color
        HeadColor = System.Windows.Media.Brushes.Blue.Color
        HeadTextColor = System.Windows.Media.Brushes.White.Color
    End Sub

#Region "HTML Calendar"

    ''' <summary>
    ''' Opens the output file and writes the document head, leaving the body open for the
    ''' month-writing methods.
    ''' </summary>
    Public Sub StartCalendarFile(sHtmlFile As String, sHeader As String)
        Try
            ' The path is Output_Directory joined with a backslash, so the directory must be set
            ' first; the StreamWriter path constructor overwrites an existing file of that name.
            io = New StreamWriter(sOutDir & "\" & sHtmlFile)

            io.WriteLine("<html>")
            io.WriteLine("<head><title>" & sHeader & "</title></head>")
            ' The colors are read here, once, so color properties set after this call do not
            ' affect the current file.
            io.WriteLine(AddHtmlStyles())
            io.WriteLine("<body>")
        Catch ex As Exception
            ' Failures are rethrown with a "Class.Method->" prefix and the original as the inner
            ' exception, so a chain of calls produces a readable trail of method names.
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message(), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a centered page heading into the open body; the text is inserted into the markup as
    ''' given.
    ''' </summary>
    Public Sub AddCalendarHeader(sHeaderText As String)
        Try
            io.WriteLine("<center><h1>" & sHeaderText & "</h1></center><br />")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Closing flushes the buffered text to disk; after this, every writing method fails until
    ''' StartCalendarFile opens a new file.
    ''' </summary>
    Public Sub EndCalendarFile()
        Try
            io.WriteLine("</body>")
            io.WriteLine("</html>")
            io.Close()
            io.Dispose()
        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message(), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Appends one full-size month: a title table with month name and year, a Sunday-first weekday
    ''' header row, then complete weeks of day cells.
    ''' </summary>
    Public Sub OutputMonthToHtml(iMonth As Integer, iYear As Integer)
        Try

            Dim sDateTextCurrentCell As String = ""

            io.WriteLine("<TABLE WIDTH=100% class='CalendarHead' BORDER=1 CELLSPACING=1 CELLPADDING=1>")
            io.WriteLine("<TR class='CalendarHeadBG'><TH><FONT class='CalendarHeadFont'>")
            ' The title is written before the DateTime is built, so a month outside 1 to 12 is
            ' titled January and then fails when the date is built below.
            io.WriteLine(GetMonthName(iMonth) & " " & iYear)
            io.WriteLine("</FONT></TH></TR></TABLE>")

            io.WriteLine("<TABLE WIDTH=100% class='CalendarBG' BORDER=1 CELLSPACING=1 CELLPADDING=1>")
            io.WriteLine("<TR class='CalendarHeadBG'><TH><FONT class='CalendarTHFont'>Sunday</FONT></TH>")
            io.WriteLine("<TH><FONT class='CalendarTHFont'>Monday</FONT></TH>")
            io.WriteLine("<TH><FONT class='CalendarTHFont'>Tuesday</FONT></TH>")
            io.WriteLine("<TH><FONT class='CalendarTHFont'>Wednesday</FONT></TH>")
            io.WriteLine("<TH><FONT class='CalendarTHFont'>Thursday</FONT></TH>")
            io.WriteLine("<TH><FONT class='CalendarTHFont'>Friday</FONT></TH>")
            io.WriteLine("<TH><FONT class='CalendarTHFont'>Saturday</FONT></TD></TH>")
            io.WriteLine("<TR>")

            Dim dtSOM As New DateTime(iYear, iMonth, 1)

            ' Steps back DayOfWeek days (Sunday is 0) to the Sunday that starts the first week; if
            ' the 1st is a Wednesday, DayOfWeek is 3 and the grid starts three days earlier.
            Dim dPrevMonthDateInc As DateTime = dtSOM.AddDays(-dtSOM.DayOfWeek)

            Dim iRow As Integer = 1
            Dim iCol As Integer = 0

            Dim iIndex As Integer

            ' Writes DayOfWeek leading cells, three in the Wednesday case; when the month starts
            ' on a Sunday the range 0 to -1 is empty and no leading cells appear.
            For iIndex = 0 To dtSOM.DayOfWeek - 1
                sDateTextCurrentCell = sDateTextCurrentCell & AddDateToCalendar(dPrevMonthDateInc, iRow, iCol, False, arrPrevMonthLinks)
                dPrevMonthDateInc = dPrevMonthDateInc.AddDays(1)
            Next

            Dim iDayNum As Integer = DateTime.DaysInMonth(iYear, iMonth)

            For iIndex = 1 To iDayNum
                ' dtSOM is reused, so after the loop it holds the last day of the month, which the
                ' trailing-day step below depends on.
                dtSOM = New DateTime(dtSOM.Year, dtSOM.Month, iIndex)

                sDateTextCurrentCell = sDateTextCurrentCell & AddDateToCalendar(dtSOM, iRow, iCol, True, arrCurrMonthLinks)
            Next

            Dim dNextMonthInc As DateTime = dtSOM.AddDays(1)

            ' Pads the last week up to Saturday: if the last day is a Thursday (4), cells 5 and 6
            ' add two next-month days; a Saturday last day gives the empty range 7 to 6.
            For iIndex = dtSOM.DayOfWeek + 1 To 6
                sDateTextCurrentCell = sDateTextCurrentCell & AddDateToCalendar(dNextMonthInc, iRow, iCol, False, arrNextMonthLinks)
                dNextMonthInc = dNextMonthInc.AddDays(1)
            Next

            ' Cells are gathered in one string and written together; row breaks inside it come
            ' from AddDateToCalendar.
            io.Write(sDateTextCurrentCell)

            ' The seventh cell of the last week already appended a new row start, so this closes
            ' that empty row along with the table.
            io.WriteLine("</TR></TABLE>")

            io.WriteLine("<br /><br />")

        Catch ex As Exception
            Throw New Exception("clsSeasonToFile.OutputSeasonToHtml->" & ex.Message(), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns one cell's markup and advances the shared column counter, which runs 0 through 6 for
    ''' the seven weekdays. Only iRow and iCol are changed through ByRef, while dt is just read.
    ''' </summary>
    Private Function AddDateToCalendar(ByRef dt As DateTime, ByRef iRow As Integer, ByRef iCol As Integer, bCurrentMonth As Boolean, arrMonthLinks As ArrayList) As String
        Try

            Dim sDateText As String = SetDateText(dt, bCurrentMonth, arrMonthLinks)

            ' Trace: calls entering with iCol 0 through 5 move it to 1 through 6; the call
            ' entering with 6 appends a row break after its cell, bumps iRow and resets iCol to 0.
            ' So each row gets exactly seven cells.
            If iCol <> 0 Then
                If iCol Mod 6 = 0 Then
                    sDateText = sDateText & "</TR><TR>"
                End If

                iRow = IIf(iCol Mod 6 <> 0, iRow, iRow + 1)
                iCol = IIf(iCol Mod 6 <> 0, iCol + 1, 0)

            Else
                iCol = iCol + 1
            End If

            Return sDateText
        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message(), ex)
        End Try
    End Function

    ''' <summary>
    ''' For current-month days, builds a cell with the bold day number and an inner table holding
    ''' one labeled box per matching entry. Other days get only the number.
    ''' </summary>
    Private Function SetDateText(dt As DateTime, bCurrentMonth As Boolean, arrMonthLinks As ArrayList) As String
        Dim linkList As IEnumerable(Of clsMonthLinkData)

        Try

            If bCurrentMonth = True Then
                Dim str As String = "<TD valign=top width='14%' height=90px><STRONG>" & dt.Day & "</STRONG>"
                str = str & "<br /><br />"
                str = str & "<table border=0 width='100%'>"
                If arrMonthLinks IsNot Nothing Then
                    ' Matches on exact DateTime equality, and dt is always midnight, so an entry
                    ' whose LinkDate carries a time of day never appears.
                    linkList = From l In arrMonthLinks
                               Let myLinks = CType(l, clsMonthLinkData)
                               Where myLinks.LinkDate = dt
                               Select myLinks

                    For Each link In linkList

                        str = str & "<tr><td><table border=1 width='100%'><tr><th bgcolor='" & link.LinkColor.ToString() & "'>"
                        ' Any link type other than Game is labeled Practice.
                        If link.LinkType = clsMonthLinkData.Link_Type.Game Then
                            str = str & "Game"
                        Else
                            str = str & "Practice"
                        End If
                        str = str & "</th><tr><td>"
                        str = str & link.LinkText
                        str = str & "</td></tr></table>"
                        str = str & "</td></tr>"
                    Next
                End If
                str = str & "</table>"
                str = str & "</TD>"
                SetDateText = str
            Else
                SetDateText = "<TD valign=top width='14%' height=90px>" & dt.Day & "</TD>"
            End If

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message(), ex)
        End Try
    End Function

    ''' <summary>
    ''' Builds the inline style block from the four colors. The th and td rules apply to every
    ''' header and data cell in the page, nested entry tables included.
    ''' </summary>
    Private Function AddHtmlStyles() As String
        Try
            Dim sHtml As String

            sHtml = "<style type='text/css'>"

            sHtml = sHtml & "body { background-color:" & GetRGB_ColorVals(BackgroundColor) & "; } "

            sHtml = sHtml & "h1, h2, h3, h4, h5 { color:" & GetRGB_ColorVals(HeadColor) & "; } "

            sHtml = sHtml & "th { background-color:" & GetRGB_ColorVals(HeadColor) & "; color:" & GetRGB_ColorVals(HeadTextColor) & "; font-weight:bold; font-size:14px; font-family:Verdana, Sans-Serif; } "

            sHtml = sHtml & "td { background-color:" & GetRGB_ColorVals(BackgroundColor) & "; color:" & GetRGB_ColorVals(TextColor) & "; font-size:12px; font-family:Verdana, Sans-Serif; } "

            ' These two rules have fixed colors and style the single-letter marker tables written
            ' by SetSmallDateText.
            sHtml = sHtml & "table.smallcal { background-color:rgb(0,0,255); color:rgb(0,0,0); font-size:12px; font-family:Verdana, Sans-Serif; vertical-align:top; } "
            sHtml = sHtml & "td.smallcal { background-color:rgb(102, 204, 255); color:rgb(0,0,0); font-size:12px; font-family:Verdana, Sans-Serif; } "

            sHtml = sHtml & "</style>"

            Return sHtml
        Catch ex As Exception
            Throw New Exception("clsSeasonToFile.AddHtmlStyles->" & ex.Message(), ex)
        End Try
    End Function

    ''' <summary>
    ''' Drops the alpha channel; for example, white gives rgb(255,255,255) and the default blue
    ''' header gives rgb(0,0,255).
    ''' </summary>
    Private Function GetRGB_ColorVals(myColor As System.Windows.Media.Color) As String
        Try
            Return "rgb(" & myColor.R & "," & myColor.G & "," & myColor.B & ")"
        Catch ex As Exception
            Throw New Exception("clsSeasonToFile.GetRGB_ColorVals->" & ex.Message(), ex)
        End Try
    End Function

    Public Function GetMonthName(iMonthNum As Integer) As String
        Try
            Select Case iMonthNum
                Case 1
                    Return "January"
                Case 2
                    Return "February"
                Case 3
                    Return "March"
                Case 4
                    Return "April"
                Case 5
                    Return "May"
                Case 6
                    Return "June"
                Case 7
                    Return "July"
                Case 8
                    Return "August"
                Case 9
                    Return "September"
                Case 10
                    Return "October"
                Case 11
                    Return "November"
                Case 12
                    Return "December"
                ' Any number outside 1 to 12 falls back to January instead of failing.
                Case Else
                    Return "January"
            End Select

        Catch ex As Exception
            Throw New Exception("GetMonthName->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Opens the outer table and its first row; each OutputSmallMonthToHtml call then adds one
    ''' month as a cell of that row.
    ''' </summary>
    Public Sub StartSmallMonthTable()
        Try
            io.WriteLine("<TABLE WIDTH=100% class='CalendarHead' BORDER=1 CELLSPACING=1 CELLPADDING=1>")
            io.WriteLine("<tr>")
        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message(), ex)
        End Try
    End Sub

    Public Sub EndSmallMonthTable()
        Try
            io.WriteLine("</tr></TABLE>")
            io.WriteLine("<br /><br />")
        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message(), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Appends one compact month, titled by month name only, as a cell of the outer table opened by
    ''' StartSmallMonthTable.
    ''' </summary>
    Public Sub OutputSmallMonthToHtml(iMonth As Integer, iYear As Integer)
        Try

            Dim sDateTextCurrentCell As String = ""

            io.WriteLine("<td style='vertical-align:top'>")

            io.WriteLine("<TABLE WIDTH=100% class='CalendarHead' BORDER=1 CELLSPACING=1 CELLPADDING=1 valign='top'>")
            io.WriteLine("<TR class='CalendarHeadBG'><TH><FONT class='CalendarHeadFont'>")
            io.WriteLine(GetMonthName(iMonth))
            io.WriteLine("</FONT></TH></TR></TABLE>")

            io.WriteLine("<TABLE WIDTH=100% class='CalendarBG' BORDER=1 CELLSPACING=1 CELLPADDING=1>")
            io.WriteLine("<TR class='CalendarHeadBG'><TH><FONT class='CalendarTHFont'>Sun</FONT></TH>")
            io.WriteLine("<TH><FONT class='CalendarTHFont'>Mon</FONT></TH>")
            io.WriteLine("<TH><FONT class='CalendarTHFont'>Tue</FONT></TH>")
            io.WriteLine("<TH><FONT class='CalendarTHFont'>Wed</FONT></TH>")
            io.WriteLine("<TH><FONT class='CalendarTHFont'>Thu</FONT></TH>")
            io.WriteLine("<TH><FONT class='CalendarTHFont'>Fri</FONT></TH>")
            io.WriteLine("<TH><FONT class='CalendarTHFont'>Sat</FONT></TD></TH>")
            io.WriteLine("<TR>")

            Dim dtSOM As New DateTime(iYear, iMonth, 1)

            Dim dPrevMonthDateInc As DateTime = dtSOM.AddDays(-dtSOM.DayOfWeek)

            Dim iRow As Integer = 1
            Dim iCol As Integer = 0

            Dim iIndex As Integer

            For iIndex = 0 To dtSOM.DayOfWeek - 1
                sDateTextCurrentCell = sDateTextCurrentCell & AddDateToSmallCalendar(dPrevMonthDateInc, iRow, iCol, False, arrPrevMonthLinks)
                dPrevMonthDateInc = dPrevMonthDateInc.AddDays(1)
            Next

            Dim iDayNum As Integer = DateTime.DaysInMonth(iYear, iMonth)

            For iIndex = 1 To iDayNum
                dtSOM = New DateTime(dtSOM.Year, dtSOM.Month, iIndex)

                sDateTextCurrentCell = sDateTextCurrentCell & AddDateToSmallCalendar(dtSOM, iRow, iCol, True, arrCurrMonthLinks)
            Next

            Dim dNextMonthInc As DateTime = dtSOM.AddDays(1)

            For iIndex = dtSOM.DayOfWeek + 1 To 6
                sDateTextCurrentCell = sDateTextCurrentCell & AddDateToSmallCalendar(dNextMonthInc, iRow, iCol, False, arrNextMonthLinks)
                dNextMonthInc = dNextMonthInc.AddDays(1)
            Next

            io.Write(sDateTextCurrentCell)

            io.WriteLine("</TR></TABLE></td>")

            ' Rows break after months 4, 8 and 12, so rows hold January to April, May to August
            ' and September to December; a run starting at June puts only June to August in its
            ' first row.
            If iMonth Mod 4 = 0 Then
                io.WriteLine("</tr><tr>")
            End If
        Catch ex As Exception
            Throw New Exception("clsSeasonToFile.OutputSeasonToHtml->" & ex.Message(), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same seven-cell row logic as AddDateToCalendar, but with cells from SetSmallDateText.
    ''' </summary>
    Private Function AddDateToSmallCalendar(ByRef dt As DateTime, ByRef iRow As Integer, ByRef iCol As Integer, bCurrentMonth As Boolean, arrMonthLinks As ArrayList) As String
        Try

            Dim sDateText As String = SetSmallDateText(dt, bCurrentMonth, arrMonthLinks)

            If iCol <> 0 Then
                If iCol Mod 6 = 0 Then
                    sDateText = sDateText & "</TR><TR>"
                End If

                iRow = IIf(iCol Mod 6 <> 0, iRow, iRow + 1)
                iCol = IIf(iCol Mod 6 <> 0, iCol + 1, 0)

            Else
                iCol = iCol + 1
            End If

            Return sDateText
        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message(), ex)
        End Try
    End Function

    ''' <summary>
    ''' Builds a 40px-high cell for compact months: day number plus at most one letter marker, G or
    ''' P.
    ''' </summary>
    Private Function SetSmallDateText(dt As DateTime, bCurrentMonth As Boolean, arrMonthLinks As ArrayList) As String
        Dim linkList As IEnumerable(Of clsMonthLinkData)

        Try

            If bCurrentMonth = True Then
                Dim str As String = "<TD valign=top width='14%' height=40px><STRONG>" & dt.Day & "</STRONG>"
                str = str & "<br /><br />"

                If arrMonthLinks IsNot Nothing Then
                    linkList = From l In arrMonthLinks
                               Let myLinks = CType(l, clsMonthLinkData)
                               Where myLinks.LinkDate = dt
                               Select myLinks
                    Dim smallLink As clsMonthLinkData
                    Dim sHeader As String

                    ' When the day has several entries, only the first match decides the letter.
                    If linkList.Count > 0 Then

                        smallLink = linkList.ElementAtOrDefault(0)

                        If smallLink.LinkType = clsMonthLinkData.Link_Type.Game Then
                            sHeader = "G"
                        Else
                            sHeader = "P"
                        End If

                        str = str & "<table class='smallcal' border=0 width='100%'>"
                        str = str & "<tr><td class='smallcal'>" & sHeader
                        str = str & "</td></tr>"
                    Else
                        str = str & "<table border=0 width='100%'>"
                        str = str & "<tr><td><br/>"
                        str = str & "</td></tr>"
                    End If
                    str = str & "</table>"
                End If

                str = str & "</TD>"

                SetSmallDateText = str
            Else
                SetSmallDateText = "<TD valign=top width='14%' height=40px>" & dt.Day & "</TD>"
            End If

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message(), ex)
        End Try
    End Function


#End Region

    ''' <summary>
    ''' Like the other color setters, this takes effect only for files started afterwards.
    ''' </summary>
    Public WriteOnly Property Background_Color() As System.Windows.Media.Color
        Set(value As System.Windows.Media.Color)
            BackgroundColor = value
        End Set
    End Property

    Public WriteOnly Property Text_Color() As System.Windows.Media.Color
        Set(value As System.Windows.Media.Color)
            TextColor = value
        End Set
    End Property

    Public WriteOnly Property Header_Color() As System.Windows.Media.Color
        Set(value As System.Windows.Media.Color)
            HeadColor = value
        End Set
    End Property

    Public WriteOnly Property Header_Text_Color() As System.Windows.Media.Color
        Set(value As System.Windows.Media.Color)
            HeadTextColor = value
        End Set
    End Property

    Public Property Output_Directory() As String
        Get
            Return sOutDir
        End Get
        Set(value As String)
            sOutDir = value
        End Set
    End Property

    Public WriteOnly Property Include_Comments() As Boolean
        Set(value As Boolean)
            bIncComments = value
        End Set
    End Property

    Public Property Include_Index() As Boolean
        Get
            Return bIncIndex
        End Get
        Set(value As Boolean)
            bIncIndex = value
        End Set
    End Property

    Public WriteOnly Property Include_Practice_Attendance() As Boolean
        Set(value As Boolean)
            bIncPracticeAttendance = value
        End Set
    End Property

    ''' <summary>
    ''' The three list setters keep the caller's ArrayList itself, so entries the caller adds later
    ''' are still seen by months written afterwards.
    ''' </summary>
    Public WriteOnly Property PrevMonthLinks() As ArrayList
        Set(value As ArrayList)
            arrPrevMonthLinks = value
        End Set
    End Property

    Public WriteOnly Property CurrMonthLinks() As ArrayList
        Set(value As ArrayList)
            arrCurrMonthLinks = value
        End Set
    End Property

    Public WriteOnly Property NextMonthLinks() As ArrayList
        Set(value As ArrayList)
            arrNextMonthLinks = value
        End Set
    End Property
End Class
