' A WPF month-view calendar that lays out a Sunday-to-Saturday grid of day buttons, padding the
' first and last rows with greyed days from the previous and next months, and overlays each day
' with game and practice entries taken from three caller-supplied lists. The month and year combo
' boxes hold the displayed period, and the navigation buttons only change those selections. A
' selection change stores the period and raises MonthChanged but does not redraw; the grid is
' rebuilt only when BuildCalendar or RefreshCalendar is called. BuildCalendar(False) must run
' first, because it fills the combo boxes that every later step reads. Clicking a day raises
' DateSelected, left-clicking an entry raises LinkSelected, right-clicking an entry opens a
' details popup, and an optional weekly results column is drawn beside the days.
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class CalendarControl
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

#Region "Declare Variables"

    ''' <summary>
    ''' Gate flag. While it is False, RefreshCalendar does nothing and the combo box handlers
    ''' neither update the period nor raise MonthChanged. FillComboBoxes clears it while it selects
    ''' the initial year and month in code.
    ''' </summary>
    Private bReadyToBuildCalendar As Boolean = True
    ''' <summary>
    ''' The displayed month and year are declared as String, so every numeric use depends on
    ''' implicit conversion, as in New Date(iYear, iMonth, 1) and CInt in the Month and Year
    ''' properties.
    ''' </summary>
    Private iMonth As String = Today.Month
    Private iYear As String = Today.Year
    ''' <summary>
    ''' The year combo box lists iFirstYear through today's year plus iNumberOfYearsInFuture,
    ''' inclusive. Navigation stays inside that range because SetYearInComboBox ignores years that
    ''' are not in the list.
    ''' </summary>
    Private iFirstYear As Integer = 1995
    Private iNumberOfYearsInFuture As Integer = 25
    ''' <summary>
    ''' Prefix for generated element names. Day buttons are named prefix plus date ticks, and
    ''' entries are named prefix plus LinkID. The click handlers strip this prefix with Mid to
    ''' recover the number, so both sides must use this constant.
    ''' </summary>
    Private Const sControlName As String = "CalCtrl"
    Private bShowAbbreviatedDays As Boolean = False
    ''' <summary>
    ''' The entry lists for the three visible segments. A day cell shows the entries whose LinkDate
    ''' equals its date exactly. A list left as Nothing simply shows no entries.
    ''' </summary>
    Private arrPrevMonthLinks As ArrayList
    Private arrCurrMonthLinks As ArrayList
    Private arrNextMonthLinks As ArrayList
    ''' <summary>
    ''' Applied as MinWidth and MinHeight of each day button when the grid is built.
    ''' </summary>
    Private iButtonWidth As Integer = 75
    Private iButtonHeight As Integer = 75
    Private iLinkWidth As Integer = 68 'Inside a 75 x 75 button grid
    Private iLinkHeight As Integer = 15
    ''' <summary>
    ''' The most entries drawn in one day cell; further matches are skipped without notice.
    ''' </summary>
    Private iNumLinksOnDate As Integer = 10
    ''' <summary>
    ''' Text colours for day numbers: the first is for days of the displayed month, the second for
    ''' the padding days from the adjacent months.
    ''' </summary>
    Private cCurrentMonthDateColor As System.Windows.Media.Color = System.Windows.Media.Color.FromRgb(0, 0, 0)
    Private cPrevNextMonthDateColor As System.Windows.Media.Color = System.Windows.Media.Color.FromRgb(180, 180, 180)
    Private iHeaderTextSize As Integer = 24
    Private iDayTextSize As Integer = 12
    Private fntHeaderFontFam As System.Windows.Media.FontFamily = New System.Windows.Media.FontFamily("Comic Sans MS")
    Private fntDayFontFam As System.Windows.Media.FontFamily = New System.Windows.Media.FontFamily("Comic Sans MS")
    Private fntDateFontFam As System.Windows.Media.FontFamily = New System.Windows.Media.FontFamily("Comic Sans MS")
    Private fntLinkFontFam As System.Windows.Media.FontFamily = New System.Windows.Media.FontFamily("Comic Sans MS")

#End Region

#Region "Events"

    'Event Declarations
    Public Event YearChanged(ByVal sMonthName As String, ByVal iMonthNumber As Integer, ByVal iYear As Integer)
    ''' <summary>
    ''' Raised by both the month and the year combo box handlers with the selected month name, its
    ''' number and the year.
    ''' </summary>
    Public Event MonthChanged(ByVal sMonthName As String, ByVal iMonthNumber As Integer, ByVal iYear As Integer)
    Public Event DateSelected(ByVal dtSelected As Date)
    ''' <summary>
    ''' Carries the entry type as well as its ID, so a game and a practice that share an ID can be
    ''' told apart.
    ''' </summary>
    Public Event LinkSelected(ByVal iLinkID As Integer, ByVal linkType As clsMonthLinkData.Link_Type)

    Private Sub ctrlCalendar_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
    End Sub

#End Region

#Region "Routines to Build and Format the Calendar"

    ''' <summary>
    ''' With False, fills the combo boxes, reads the period from them and applies the header font.
    ''' With True, removes every child of the grid, including the header labels and weekly results,
    ''' before redrawing. In both cases it then adds the day-name labels, the day cells from row 1
    ''' onward and the weekly results.
    ''' </summary>
    Public Sub BuildCalendar(ByVal bRefreshCalendar As Boolean)
        Try
            If bRefreshCalendar = False Then
                'Fill Combo Boxes If This Is A New Calendar
                FillComboBoxes()
                ' cbMonth.Text is the month name that FillComboBoxes just selected; it is
                ' converted back to a number here.
                iMonth = GetMonthNum(cbMonth.Text)
                iYear = cbYear.Text
                SetCalendarProperties()
            Else
                ClearCalendar()
            End If

            'Add Button For Each Day Of Calendar
            AddCalendarHeader()

            ' dtDateForButton walks through the leading padding days, dtTemp through the month
            ' itself, and dtEndingDate through the trailing padding days.
            Dim dtDateForButton As Date
            Dim dtEndingDate As Date
            Dim i As Integer
            ' iRowNum and iColNum act as a shared cursor that AddButtonToCalendar advances by
            ' reference after each cell; row 0 is kept for the day names.
            Dim iRowNum As Integer = 1
            Dim iColNum As Integer = 0

            'Get The First Date Of The Selected Month
            Dim dtTemp As New Date(iYear, iMonth, 1)
            'Get The Previous Sunday
            dtDateForButton = dtTemp.AddDays(dtTemp.DayOfWeek * -1)

            'Add Each Day Of The Previous Month To The Calendar because the control works from Sunday -> Saturday
            For i = 0 To dtTemp.DayOfWeek - 1
                ' Padding days are drawn in the grey colour and use the previous month's entry
                ' list.
                AddButtonToCalendar(dtDateForButton, iRowNum, iColNum, False, True, arrPrevMonthLinks)
                dtDateForButton = dtDateForButton.AddDays(1)
            Next

            'Add Day To Calendar for Each Day Of The Selected Month
            For i = 1 To Date.DaysInMonth(iYear, iMonth)
                ' After this loop dtTemp holds the last day of the month; the trailing padding
                ' below depends on that.
                dtTemp = New Date(dtTemp.Year, dtTemp.Month, i)
                AddButtonToCalendar(dtTemp, iRowNum, iColNum, True, True, arrCurrMonthLinks)
            Next

            'Get The First Date Of The Next Month
            dtEndingDate = dtTemp.AddDays(1)

            'Add Each Day Of The Next Month To The Calendar
            For i = dtTemp.DayOfWeek + 1 To 6
                ' Fills from the weekday after the last day through Saturday (6). If the month
                ' ends on a Thursday (4), Friday and Saturday are added. If it ends on a Saturday,
                ' the loop runs zero times and no next-month days appear.
                AddButtonToCalendar(dtEndingDate, iRowNum, iColNum, False, True, arrNextMonthLinks)
                dtEndingDate = dtEndingDate.AddDays(1)
            Next

            ' Runs last, after the cells it sits beside have been placed.
            AddWeeklyResults()
        Catch ex As Exception
            ' Errors wrapped by the helper methods end here as a message box and are not passed to
            ' the caller.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A rebuild that keeps the existing combo box items. It assumes BuildCalendar(False) has
    ''' already filled them.
    ''' </summary>
    Public Sub RefreshCalendar()
        Try
            If bReadyToBuildCalendar Then BuildCalendar(True)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only the header font is set here; the header text is written by AddCalendarHeader.
    ''' </summary>
    Private Sub SetCalendarProperties()
        Try
            'Set The Calendar Control Header Properties
            txtHeader.FontSize = iHeaderTextSize
            txtHeader.FontFamily = fntHeaderFontFam
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Creates one day button, places it at the cursor cell, adds the entry panel to the same cell,
    ''' and then advances the cursor. iRow and iCol are ByRef so the caller's cursor moves.
    ''' </summary>
    Private Sub AddButtonToCalendar(ByRef dt As Date, ByRef iRow As Integer, ByRef iCol As Integer, _
                                    ByVal bCurrentMonth As Boolean, ByVal bIsVisible As Boolean, _
                                    ByRef arrMonthLinks As ArrayList)

        Try
            Dim cmdDateButton As New Button

            SetDateButtonNameAndText(cmdDateButton, dt, bCurrentMonth, bIsVisible)

            AddHandler cmdDateButton.Click, AddressOf cmdDateButton_Click

            'Set The Row & Column Into Which To Add The Button
            cmdDateButton.SetValue(Grid.RowProperty, iRow)
            cmdDateButton.SetValue(Grid.ColumnProperty, iCol)

            ' FindResource throws if CalButtonStyle cannot be found in the control's resources;
            ' the exception is wrapped below.
            cmdDateButton.Style = Me.FindResource("CalButtonStyle")

            'Add The Button To The Calendar
            CalendarGrid.Children.Add(cmdDateButton)

            'Add Link To The Calendar
            AddLinksOnDate(arrMonthLinks, dt, iRow, iCol)

            'Set The Row & Column For The Next Day
            If iCol <> 0 Then
                ' Column 6 (Saturday) wraps to column 0 of the next row; any other column moves
                ' one to the right. Column 0 needs its own branch because 0 Mod 6 is also 0 and
                ' would otherwise wrap the Sunday cell. The sequence runs col 5 to 6, then col 6
                ' to the next row's col 0, then col 0 to 1.
                iRow = IIf(iCol Mod 6 = 0, iRow + 1, iRow)
                iCol = IIf(iCol Mod 6 = 0, 0, iCol + 1)
            Else
                iCol = iCol + 1
            End If 'If iCol<> 0
        Catch ex As Exception
            ' Prefixes the message with Class.Method->, so the message box shows the chain of
            ' methods the error passed through.
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub SetDateButtonNameAndText(ByRef cmdDateButton As Button, ByVal dt As Date, _
                                            ByVal bCurrentMonth As Boolean, ByVal bIsVisible As Boolean)

        Try
            'Set Button Name & Text For New Button
            Dim textDay As New TextBlock

            ' Encodes the exact date as ticks in the name, so cmdDateButton_Click can rebuild the
            ' Date from the button alone.
            cmdDateButton.Name = sControlName & dt.Ticks
            cmdDateButton.MinWidth = iButtonWidth
            cmdDateButton.MinHeight = iButtonHeight
            cmdDateButton.HorizontalContentAlignment = System.Windows.HorizontalAlignment.Right
            cmdDateButton.VerticalContentAlignment = System.Windows.VerticalAlignment.Top

            textDay.Text = dt.Day
            textDay.FontFamily = fntDateFontFam
            textDay.TextAlignment = TextAlignment.Right

            ' IIf returns Object; because both branches are Colors, the result converts back to a
            ' Color for the brush.
            textDay.Foreground = New SolidColorBrush(IIf(bCurrentMonth, cCurrentMonthDateColor, cPrevNextMonthDateColor))

            cmdDateButton.Content = textDay

            ' Hidden still reserves the cell's layout space, so the grid keeps its shape.
            If bIsVisible Then cmdDateButton.Visibility = Windows.Visibility.Visible Else cmdDateButton.Visibility = Windows.Visibility.Hidden

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the period into the header and adds seven day-name labels in row 0. Sunday goes in
    ''' column 0, matching the DayOfWeek numbering used to place the day cells.
    ''' </summary>
    Private Sub AddCalendarHeader()
        Try
            ' The combo items were added directly, so SelectedValue is the item itself: the month
            ' name or the year number.
            txtHeader.Text = cbMonth.SelectedValue & ", " & cbYear.SelectedValue

            Dim lblLabel As Label

            'Add Day Of Week
            For i As Integer = 0 To 6
                lblLabel = New Label
                lblLabel.Name = sControlName & "lbl" & i

                Select Case i
                    Case 0 : lblLabel.Content = IIf(bShowAbbreviatedDays, "Sun", "Sunday")
                    Case 1 : lblLabel.Content = IIf(bShowAbbreviatedDays, "Mon", "Monday")
                    Case 2 : lblLabel.Content = IIf(bShowAbbreviatedDays, "Tue", "Tuesday")
                    Case 3 : lblLabel.Content = IIf(bShowAbbreviatedDays, "Wed", "Wednesday")
                    Case 4 : lblLabel.Content = IIf(bShowAbbreviatedDays, "Thu", "Thursday")
                    Case 5 : lblLabel.Content = IIf(bShowAbbreviatedDays, "Fri", "Friday")
                    Case 6 : lblLabel.Content = IIf(bShowAbbreviatedDays, "Sat", "Saturday")
                End Select

                lblLabel.VerticalAlignment = System.Windows.VerticalAlignment.Bottom
                lblLabel.HorizontalAlignment = System.Windows.HorizontalAlignment.Center
                lblLabel.FontSize = iDayTextSize
                lblLabel.FontFamily = fntDayFontFam
                lblLabel.SetValue(Grid.RowProperty, 0)
                lblLabel.SetValue(Grid.ColumnProperty, i)

                CalendarGrid.Children.Add(lblLabel)
            Next
        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Updates only the header text; any failure is ignored.
    ''' </summary>
    Private Sub RefreshCalendarHeader()
        Try
            txtHeader.Text = cbMonth.SelectedValue & ", " & cbYear.SelectedValue
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Removes every child of the grid, including the header labels, entry panels and weekly
    ''' results, so a rebuild must add all of them again.
    ''' </summary>
    Private Sub ClearCalendar()
        Try
            Dim iChildCount As Integer = CalendarGrid.Children.Count
            CalendarGrid.Children.RemoveRange(0, iChildCount)
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Builds a StackPanel for one day cell. It is added after the day button in the same cell, so
    ''' it draws on top. Each matching entry becomes a white panel holding a coloured type label and
    ''' the clickable entry text. Any failure silently leaves the cell without entries.
    ''' </summary>
    Private Sub AddLinksOnDate(ByRef arrMonthLinks As ArrayList, ByVal dtCalDate As Date, ByVal iRow As Integer, ByVal iCol As Integer)
        Try
            Dim iRowNum As Integer = 0
            Dim iColNum As Integer = 0

            Dim myLink As New TextBlock
            Dim stkLinkHolder As New StackPanel

            stkLinkHolder.SetValue(Grid.RowProperty, iRow)
            stkLinkHolder.SetValue(Grid.ColumnProperty, iCol)
            stkLinkHolder.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
            stkLinkHolder.Margin = New Thickness(5, 2, 5, 0)

            ' An empty first line keeps the entries below the day number, which is aligned to the
            ' top right of the button.
            myLink.Text = ""
            stkLinkHolder.Children.Add(myLink)

            If arrMonthLinks IsNot Nothing Then
                'Add the link information at the selected date to the calendar
                Dim query = From links As clsMonthLinkData In arrMonthLinks Where links.LinkDate = dtCalDate
                For Each myLinks As clsMonthLinkData In query
                    ' iRowNum counts the entries drawn in this cell, which caps the cell at
                    ' iNumLinksOnDate.
                    If iRowNum < iNumLinksOnDate Then
                        'Create the "tooltip" above the link to indicate type of activity
                        Dim stkTypeHolder As New StackPanel
                        stkTypeHolder.Margin = New Thickness(0, 5, 0, 5)
                        stkTypeHolder.Background = New SolidColorBrush(Windows.Media.Color.FromArgb(255, 255, 255, 255))
                        Dim tbType As New TextBlock
                        tbType.Background = New SolidColorBrush(myLinks.LinkColor)
                        tbType.Foreground = New SolidColorBrush(Windows.Media.Color.FromArgb(255, 255, 255, 255))
                        ' Any type other than Game is labelled Practice.
                        tbType.Text = IIf(myLinks.LinkType = clsMonthLinkData.Link_Type.Game, "Game", "Practice")
                        stkTypeHolder.Children.Add(tbType)

                        'Create the "link" and add it to the calendar
                        myLink = New TextBlock
                        ' Together with the Tag below, the name is the only way the mouse handlers
                        ' identify the entry.
                        myLink.Name = sControlName & myLinks.LinkID
                        ' The type tells a game from a practice with the same ID.
                        myLink.Tag = myLinks.LinkType
                        myLink.Text = myLinks.LinkText
                        myLink.FontFamily = fntLinkFontFam
                        myLink.Foreground = New SolidColorBrush(myLinks.LinkColor)
                        ' A left click reports the entry through LinkSelected; a right click opens
                        ' its details popup.
                        AddHandler myLink.MouseLeftButtonDown, AddressOf myLink_MouseLeftButtonDown
                        AddHandler myLink.MouseRightButtonDown, AddressOf myLink_MouseRightButtonDown
                        stkTypeHolder.Children.Add(myLink)
                        stkLinkHolder.Children.Add(stkTypeHolder)
                        iRowNum = iRowNum + 1
                    End If
                Next
            End If

            CalendarGrid.Children.Add(stkLinkHolder)
        Catch
            Exit Sub
        End Try
    End Sub

#End Region

#Region "Click Events"

    Private Sub cmdDateButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            'Determine The Date Associated With The Selected Button
            Dim cmdDateButton As New Button
            ' The button name is the 7-character prefix followed by ticks. Mid from Length+1 takes
            ' the digits, CLng parses them, and New Date(ticks) gives the exact date the cell was
            ' built for.
            cmdDateButton = sender

            'Get The Selected Date
            Dim dtSelectedDate As Date = New Date(CLng(Mid(cmdDateButton.Name, sControlName.Length + 1)))

            RaiseEvent DateSelected(dtSelectedDate)

        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Recovers the entry ID from the name, relying on implicit conversion of the digit string to
    ''' Integer, and the entry type from Tag.
    ''' </summary>
    Private Sub myLink_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            'Determine The Link Name Selected
            Dim myLink As New TextBlock
            myLink = sender

            'Raise The Link Selected Event
            RaiseEvent LinkSelected(Mid(myLink.Name, sControlName.Length + 1), myLink.Tag)

        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Opens a popup at the mouse pointer listing the detail strings of the matching entry.
    ''' StaysOpen = False closes it on the next click elsewhere.
    ''' </summary>
    Private Sub myLink_MouseRightButtonDown(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            'Determine The Link Name Selected
            Dim myLink As New TextBlock
            Dim popDetails As New Primitives.Popup
            Dim tbTemp As New TextBlock
            Dim stkTextHolder As New StackPanel

            myLink = sender
            ' Parsed from the name in the same way as in the left-click handler.
            Dim iLinkID As Integer = Mid(myLink.Name, sControlName.Length + 1)

            'Add the link information at the selected date to the calendar
            Dim query = From links As clsMonthLinkData In arrCurrMonthLinks Where links.LinkID = iLinkID AndAlso links.LinkType = myLink.Tag
            ' The ID and the type together select the entry, because a game and a practice may
            ' share an ID.
            For Each lnk As clsMonthLinkData In query

                '****Add Details - They May Be Text Or Easy To Reach Links
                For Each sText As String In lnk.Details
                    tbTemp = New TextBlock()
                    tbTemp.Text = sText
                    tbTemp.Background = Brushes.LightBlue
                    tbTemp.Foreground = Brushes.Blue
                    tbTemp.FontFamily = fntLinkFontFam
                    tbTemp.Opacity = 0.9
                    stkTextHolder.Children.Add(tbTemp)
                Next
            Next

            '****Add The Text To The Popup
            popDetails.Child = stkTextHolder
            popDetails.Placement = System.Windows.Controls.Primitives.PlacementMode.Mouse
            popDetails.StaysOpen = False
            popDetails.PopupAnimation = System.Windows.Controls.Primitives.PopupAnimation.Scroll
            ' PopupAnimation only takes effect when AllowsTransparency is True.
            popDetails.AllowsTransparency = True
            ' The popup has a fixed 100 by 100 size, so longer details are cut off.
            popDetails.Height = 100
            popDetails.Width = 100
            popDetails.IsOpen = True

        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Stores the newly selected period and reports it through MonthChanged without redrawing. It
    ''' does nothing while FillComboBoxes has the gate closed.
    ''' </summary>
    Private Sub cbMonth_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbMonth.SelectionChanged
        Try

            If bReadyToBuildCalendar Then
                iYear = cbYear.SelectedValue
                iMonth = GetMonthNum(cbMonth.SelectedValue)
                RaiseEvent MonthChanged(cbMonth.SelectedItem, iMonth, iYear)
            End If
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Same as the month handler; a year change is also reported through MonthChanged.
    ''' </summary>
    Private Sub cbYear_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbYear.SelectionChanged
        Try

            If bReadyToBuildCalendar Then
                iYear = cbYear.SelectedValue
                iMonth = GetMonthNum(cbMonth.SelectedValue)
                RaiseEvent MonthChanged(cbMonth.SelectedItem, iMonth, iYear)
            End If
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Steps back one year from the first day of the displayed month. SetYearInComboBox ignores a
    ''' year outside the list, so at the first year nothing happens.
    ''' </summary>
    Private Sub cmdPrevYear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevYear.Click
        Try
            Dim dtCurrent As New Date(cbYear.Text, GetMonthNum(cbMonth.SelectedValue), 1)
            Dim dtPrev As Date = dtCurrent.AddYears(-1)

            SetYearInComboBox(dtPrev.Year)
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' January of year Y becomes December of Y-1. The month is selected first and the year
    ''' afterwards. Each selection raises MonthChanged, so crossing a year raises it twice, first
    ''' with the new month and the old year. If the previous year is not listed, nothing changes.
    ''' </summary>
    Private Sub cmdPrevMonth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevMonth.Click
        Try
            Dim dtCurrent As New Date(cbYear.SelectedValue, GetMonthNum(cbMonth.SelectedValue), 1)
            Dim dtPrev As Date = dtCurrent.AddMonths(-1)

            'Make Sure That The Calendar Date Is Within The Range Of Available Dates
            If cbYear.Items.IndexOf(dtPrev.Year) = -1 Then
                Exit Sub
            Else
                SetMonthInComboBox(dtPrev.Month)
            End If

            ' The year combo box is touched only when the step crosses into another year.
            If dtCurrent.Year = dtPrev.Year Then
            Else
                SetYearInComboBox(dtPrev.Year)
            End If
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the previous-month step: December of Y becomes January of Y+1, with the same double
    ''' MonthChanged at the year boundary and the same range check.
    ''' </summary>
    Private Sub cmdNextMonth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNextMonth.Click
        Try
            Dim dtCurrent As New Date(cbYear.SelectedValue, GetMonthNum(cbMonth.SelectedValue), 1)
            Dim dtNext As Date = dtCurrent.AddMonths(1)

            'Make Sure That The Calendar Date Is Within The Range Of Available Dates
            If cbYear.Items.IndexOf(dtNext.Year) = -1 Then
                Exit Sub
            Else
                SetMonthInComboBox(dtNext.Month)
            End If

            If dtCurrent.Year = dtNext.Year Then
            Else
                SetYearInComboBox(dtNext.Year)
            End If

        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Steps forward one year; a year past the end of the list is ignored.
    ''' </summary>
    Private Sub cmdNextYear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNextYear.Click
        Try
            Dim dtCurrent As New Date(cbYear.SelectedValue, GetMonthNum(cbMonth.SelectedValue), 1)
            Dim dtNext As Date = dtCurrent.AddYears(1)

            SetYearInComboBox(dtNext.Year)
        Catch
            Exit Sub
        End Try
    End Sub

#End Region

#Region "Combo Box Routines"

    ''' <summary>
    ''' Refills both combo boxes, then closes the gate while selecting the stored iYear and iMonth.
    ''' This keeps the selection handlers from raising MonthChanged during setup.
    ''' </summary>
    Private Sub FillComboBoxes()
        Try

            'Initialize the combo boxes
            cbYear.Items.Clear()
            cbMonth.Items.Clear()

            'add years
            For i As Integer = iFirstYear To Today.Year + iNumberOfYearsInFuture
                cbYear.Items.Add(i)
            Next

            'add month names
            For i As Integer = 1 To 12
                cbMonth.Items.Add(GetMonthName(i))
            Next

            'Stop the change month event from firing
            bReadyToBuildCalendar = False

            'Set the Year & Month for the current date
            SetYearInComboBox(iYear)
            SetMonthInComboBox(iMonth)

            'OK, the changing of the year/month combo boxes can actually build the calendar now
            'SoTurn the change month event back on
            bReadyToBuildCalendar = True

        Catch ex As Exception
            Throw New Exception("frmCalendar.FillComboBoxes->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the year only if it is listed, which keeps all year navigation inside the filled
    ''' range. The parameter shadows the iYear field.
    ''' </summary>
    Private Sub SetYearInComboBox(ByVal iYear As Integer)
        Try
            If cbYear.Items.IndexOf(iYear) = -1 Then
                Exit Sub
            Else
                cbYear.SelectedIndex = cbYear.Items.IndexOf(iYear)
            End If

        Catch ex As Exception
            Throw New Exception("frmCalendar.SetYearInComboBox->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Matches by month name. Because GetMonthName maps numbers outside 1 to 12 to January, such a
    ''' number selects January.
    ''' </summary>
    Private Sub SetMonthInComboBox(ByVal iMonth As Integer)
        Try
            If cbMonth.Items.IndexOf(GetMonthName(iMonth)) = -1 Then
                Exit Sub
            Else
                cbMonth.SelectedIndex = cbMonth.Items.IndexOf(GetMonthName(iMonth))
            End If

        Catch ex As Exception
            Throw New Exception("frmCalendar.SetMonthInComboBox->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Maps 1 to 12 to English month names, and any other number to January. These strings must
    ''' match the combo items and the names GetMonthNum recognises.
    ''' </summary>
    Public Function GetMonthName(ByVal iMonthNum As Integer) As String
        Try
            Select Case iMonthNum
                Case 1 : GetMonthName = "January"
                Case 2 : GetMonthName = "February"
                Case 3 : GetMonthName = "March"
                Case 4 : GetMonthName = "April"
                Case 5 : GetMonthName = "May"
                Case 6 : GetMonthName = "June"
                Case 7 : GetMonthName = "July"
                Case 8 : GetMonthName = "August"
                Case 9 : GetMonthName = "September"
                Case 10 : GetMonthName = "October"
                Case 11 : GetMonthName = "November"
                Case 12 : GetMonthName = "December"
                Case Else : GetMonthName = "January"
            End Select
        Catch ex As Exception
            Throw New Exception("GetMonthName->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' The inverse of GetMonthName by exact, case-sensitive match. Any other string, including
    ''' Nothing, gives 1.
    ''' </summary>
    Public Function GetMonthNum(ByVal sMonthName As String) As Integer
        Try
            Select Case sMonthName
                Case "January" : GetMonthNum = 1
                Case "February" : GetMonthNum = 2
                Case "March" : GetMonthNum = 3
                Case "April" : GetMonthNum = 4
                Case "May" : GetMonthNum = 5
                Case "June" : GetMonthNum = 6
                Case "July" : GetMonthNum = 7
                Case "August" : GetMonthNum = 8
                Case "September" : GetMonthNum = 9
                Case "October" : GetMonthNum = 10
                Case "November" : GetMonthNum = 11
                Case "December" : GetMonthNum = 12
                Case Else : GetMonthNum = 1
            End Select

        Catch ex As Exception
            Throw New Exception("GetMonthName->" & ex.Message, ex)
        End Try
    End Function

#End Region

#Region "Weekly Results"

    ''' <summary>
    ''' Per-week result texts: item i is drawn in row i + 1, column 7.
    ''' </summary>
    Private arrWeeklyResults As ArrayList

    ''' <summary>
    ''' Adds one TextBlock per list item to column 7, beside the day columns 0 to 6. Row 0 is
    ''' skipped because it holds the day names. A list left as Nothing adds nothing.
    ''' </summary>
    Public Sub AddWeeklyResults()
        Try
            'Add the Weekly Results area for all of the weeks - can only update week results for a particular week (ie 2 criteria required)
            Dim i As Integer = 0
            Dim c As Integer = 7

            If arrWeeklyResults IsNot Nothing Then
                For i = 0 To arrWeeklyResults.Count - 1
                    Dim tb_result As New TextBlock
                    ' CStr turns each item into the text shown for that week.
                    tb_result.Text = CStr(arrWeeklyResults.Item(i))
                    tb_result.SetValue(Grid.RowProperty, (i + 1)) 'add row with 1 offset because of header
                    tb_result.SetValue(Grid.ColumnProperty, c) 'last column for weekly results
                    tb_result.FontFamily = fntLinkFontFam
                    CalendarGrid.Children.Add(tb_result)
                Next
            End If
        Catch ex As Exception
            Throw New Exception("AddWeeklyResults->" & ex.Message, ex)
        End Try
    End Sub

#End Region

#Region "Properties"

    Public Property CalendarTitle() As String
        Get
            Return txtCalendarTitle.Text
        End Get
        Set(ByVal value As String)
            txtCalendarTitle.Text = value
        End Set
    End Property

    ''' <summary>
    ''' The colours are read only while cells are built, so a change shows at the next BuildCalendar
    ''' or RefreshCalendar.
    ''' </summary>
    Public Property CurrentMonthDateColor() As System.Windows.Media.Color
        Get
            Return cCurrentMonthDateColor
        End Get
        Set(ByVal value As System.Windows.Media.Color)
            cCurrentMonthDateColor = value
        End Set
    End Property

    Public Property PrevNextMonthDateColor() As System.Windows.Media.Color
        Get
            Return cPrevNextMonthDateColor
        End Get
        Set(ByVal value As System.Windows.Media.Color)
            cPrevNextMonthDateColor = value
        End Set
    End Property

    ''' <summary>
    ''' The control keeps the list given to it. New entries appear only when the calendar is next
    ''' rebuilt.
    ''' </summary>
    Public WriteOnly Property PrevMonthLinks() As ArrayList
        Set(ByVal value As ArrayList)
            arrPrevMonthLinks = value
        End Set
    End Property

    Public WriteOnly Property CurrMonthLinks() As ArrayList
        Set(ByVal value As ArrayList)
            arrCurrMonthLinks = value
        End Set
    End Property

    Public WriteOnly Property NextMonthLinks() As ArrayList
        Set(ByVal value As ArrayList)
            arrNextMonthLinks = value
        End Set
    End Property

    ''' <summary>
    ''' Applied as MinWidth of each day button at the next build; ButtonHeight below works the same
    ''' way for MinHeight.
    ''' </summary>
    Public Property ButtonWidth() As Integer
        Get
            Return iButtonWidth
        End Get
        Set(ByVal value As Integer)
            iButtonWidth = value
        End Set
    End Property

    Public Property ButtonHeight() As Integer
        Get
            Return iButtonHeight
        End Get
        Set(ByVal value As Integer)
            iButtonHeight = value
        End Set
    End Property

    ''' <summary>
    ''' Read by AddWeeklyResults on each build; setting it does not redraw.
    ''' </summary>
    Public Property WeeklyResults() As ArrayList
        Get
            Return arrWeeklyResults
        End Get
        Set(ByVal value As ArrayList)
            arrWeeklyResults = value
        End Set
    End Property

    ''' <summary>
    ''' Converts the stored period to Integer. It reflects the last selection made while the gate
    ''' was open, or the values read when the calendar was first built.
    ''' </summary>
    Public ReadOnly Property Month() As Integer
        Get
            Return CInt(iMonth)
        End Get
    End Property

    Public ReadOnly Property Year() As Integer
        Get
            Return CInt(iYear)
        End Get
    End Property

#End Region

End Class
