Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading

''' <summary>
''' Writes the team's html pages (seasons, practices, standings, images, all games, player stats,
''' calendars and the index) into one folder. TeamRec must be set before the window is shown.
''' </summary>
Partial Public Class wndSeasonToFile

    Private notify As clsNotify
    Private util As clsUtilityLib
    Private season As clsSeasons

    ''' <summary>
    ''' The team whose seasons are output. Required; Loaded throws without it.
    ''' </summary>
    Public Property TeamRec As clsTeamRec

    Private Sub wndSeasonToFile_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            notify = New clsNotify
            util = New clsUtilityLib
            season = New clsSeasons

            If TeamRec Is Nothing Then Throw New Exception("Programming Error! No Team passed in to window.")

            lblHeader.Content = "Html Reports - " & TeamRec.Team_Name

            ' all the team's seasons, newest first, all selected
            lstSeasons.ItemsSource = season.GetSeasonsForTeam(TeamRec.Team_ID, Nothing, True)
            lstSeasons.SelectAll()

            DisplayMsg("Window Loaded!", True)

        Catch ex As Exception
            Dim eh As New clsErrorHandler
            Dim sProcName As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not load window.", sProcName, eh.InsertError(sProcName), "Program Error")
        End Try
    End Sub

    Private Sub cmdBrowse_Click(sender As Object, e As RoutedEventArgs)
        Try
            Using dlg As New System.Windows.Forms.FolderBrowserDialog
                dlg.Description = "Select the folder for the html files"
                If txtOutputDir.Text.Trim <> "" AndAlso IO.Directory.Exists(txtOutputDir.Text.Trim) Then
                    dlg.SelectedPath = txtOutputDir.Text.Trim
                End If
                If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    txtOutputDir.Text = dlg.SelectedPath
                End If
            End Using

        Catch ex As Exception
            Dim eh As New clsErrorHandler
            Dim sProcName As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not select folder.", sProcName, eh.InsertError(sProcName), "Program Error")
        End Try
    End Sub

    Private Sub cmdCreate_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' the classes add "\" before each file name, so no trailing separator
            Dim sOutDir As String = txtOutputDir.Text.Trim.TrimEnd("\"c, "/"c)
            Dim clrBackground, clrText, clrHeader, clrHeaderText As Color

            If sOutDir = "" Then
                DisplayMsg("Choose an output folder first", False)
                Exit Sub
            End If
            If lstSeasons.SelectedItems.Count = 0 Then
                DisplayMsg("Select at least one season", False)
                Exit Sub
            End If
            If Not (TryGetColor(txtBackgroundColor.Text, clrBackground) AndAlso TryGetColor(txtTextColor.Text, clrText) AndAlso
                    TryGetColor(txtHeaderColor.Text, clrHeader) AndAlso TryGetColor(txtHeaderTextColor.Text, clrHeaderText)) Then
                DisplayMsg("Unknown colour; use a name such as Blue or a value such as #0000FF", False)
                Exit Sub
            End If

            cmdCreate.IsEnabled = False
            Me.Cursor = Cursors.Wait
            Try
                IO.Directory.CreateDirectory(sOutDir)
                CreateFiles(sOutDir, clrBackground, clrText, clrHeader, clrHeaderText)
            Finally
                Me.Cursor = Nothing
                cmdCreate.IsEnabled = True
            End Try

        Catch ex As Exception
            Dim eh As New clsErrorHandler
            Dim sProcName As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            DisplayMsg("Could not create html files", False)
            notify.ErrorNotification("Could not create html files.", sProcName, eh.InsertError(sProcName), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the exporters: each selected season (with its practices, standings and images), the
    ''' all-games page, the player pages and XML, the calendars, and last the index, which links
    ''' to what was written before it.
    ''' </summary>
    Private Sub CreateFiles(sOutDir As String, clrBackground As Color, clrText As Color, clrHeader As Color, clrHeaderText As Color)
        Try
            Dim seasonToFile As New clsSeasonToFile
            Dim lstIndex As New List(Of clsIndexOutput)
            Dim lstCalendarYears As List(Of clsIndexOutput) = Nothing
            Dim arrYears As New ArrayList
            Dim sAllGamesFile As String = ""
            Dim sPlyrStatFile As String = ""
            Dim bIncPractices As Boolean = (chkPractices.IsChecked = True)

            ' set up the season output; colours and flags must be set before any page is written
            seasonToFile.Output_Directory = sOutDir
            seasonToFile.Background_Color = clrBackground
            seasonToFile.Text_Color = clrText
            seasonToFile.Header_Color = clrHeader
            seasonToFile.Header_Text_Color = clrHeaderText
            seasonToFile.Include_Comments = (chkComments.IsChecked = True)
            seasonToFile.Include_Lineups = (chkLineups.IsChecked = True)
            seasonToFile.Include_Team_Stat_Totals = (chkTeamStatTotals.IsChecked = True)
            seasonToFile.Include_Practice_Attendance = (chkPracticeAttendance.IsChecked = True)
            seasonToFile.Include_Season_Standings = (chkStandings.IsChecked = True)
            seasonToFile.Include_Season_Images = (chkImages.IsChecked = True)
            seasonToFile.Include_Index = (chkIndex.IsChecked = True)

            ' seasons, in the order they are listed
            For Each seasonRec As clsSeasonRec In lstSeasons.Items
                If Not lstSeasons.SelectedItems.Contains(seasonRec) Then Continue For

                ShowProgress("Writing season " & seasonRec.Season_Name & "...")

                Dim idx As clsIndexOutput = seasonToFile.OutputSeasonToHtml(seasonRec.Season_ID)
                ' the season page does not fill these; the index reads them
                idx.SeasonDesc = seasonRec.Season_Description
                If bIncPractices Then idx.PracticeFile = seasonToFile.OutputSeasonPracticesToHtml(seasonRec.Season_ID)
                If chkStandings.IsChecked = True Then idx.SeasonStandingsFile = seasonToFile.OutputSeasonStandingsToHtml(seasonRec.Season_ID)
                If chkImages.IsChecked = True Then idx.SeasonImagesFile = seasonToFile.OutputImagesForSeason(seasonRec)
                lstIndex.Add(idx)

                If chkCalendars.IsChecked = True Then season.GetYearsForSeason(seasonRec.Season_ID, arrYears)
            Next

            ' all games of the team
            If chkAllGames.IsChecked = True Then
                ShowProgress("Writing all games page...")
                Dim allGames As New clsAllGamesToHtml
                allGames.Output_Directory = sOutDir
                allGames.Background_Color = clrBackground
                allGames.Text_Color = clrText
                allGames.Header_Color = clrHeader
                allGames.Header_Text_Color = clrHeaderText
                sAllGamesFile = allGames.OutputAllGames(TeamRec)
            End If

            ' a page per player plus the player index
            If chkPlayerStats.IsChecked = True Then
                ShowProgress("Writing player stats pages...")
                Dim plyrStats As New clsPlayerStatsToFile
                plyrStats.Output_Directory = sOutDir
                plyrStats.Background_Color = clrBackground
                plyrStats.Text_Color = clrText
                plyrStats.Header_Color = clrHeader
                plyrStats.Header_Text_Color = clrHeaderText
                sPlyrStatFile = plyrStats.OutputStatsForPlayers(TeamRec)
            End If

            ' player stats as xml
            If chkPlayerXml.IsChecked = True Then
                ShowProgress("Writing player stats XML...")
                Dim plyrXml As New clsPlayerStatsToXml(sOutDir & "\player_stats.xml")
                plyrXml.OutputStatsForPlayers(TeamRec)
            End If

            ' a calendar page per year of the selected seasons
            If chkCalendars.IsChecked = True Then
                lstCalendarYears = New List(Of clsIndexOutput)
                arrYears.Sort()
                arrYears.Reverse()
                For Each iYear As Integer In arrYears
                    ShowProgress("Writing calendar " & iYear & "...")
                    lstCalendarYears.Add(OutputCalendarForYear(iYear, sOutDir, clrBackground, clrText, clrHeader, clrHeaderText))
                Next
            End If

            ' the index links to everything above, so it goes last
            If chkIndex.IsChecked = True Then
                ShowProgress("Writing index page...")
                seasonToFile.OutputIndexFile(lstIndex, bIncPractices, lstCalendarYears, sPlyrStatFile, sAllGamesFile)
            End If

            DisplayMsg("Html files created in " & sOutDir & " (" & lstIndex.Count & " season(s))", True)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes calendar_YYYY.html: a year view of small months, then each month in full, with the
    ''' team's games and practices. Returns the index entry (SeasonName holds the year).
    ''' </summary>
    Private Function OutputCalendarForYear(iYear As Integer, sOutDir As String, clrBackground As Color, clrText As Color, clrHeader As Color, clrHeaderText As Color) As clsIndexOutput
        Try
            Dim cal As New clsHtmlCalendar
            Dim calIdx As New clsIndexOutput
            Dim arrLinks(12) As ArrayList
            Dim iMonth As Integer

            ' colours are read when the file is started
            cal.Output_Directory = sOutDir
            cal.Background_Color = clrBackground
            cal.Text_Color = clrText
            cal.Header_Color = clrHeader
            cal.Header_Text_Color = clrHeaderText

            calIdx.SeasonName = CStr(iYear)
            calIdx.HtmlFile = "calendar_" & iYear & ".html"

            For iMonth = 1 To 12
                arrLinks(iMonth) = GetMonthLinks(iMonth, iYear)
            Next

            cal.StartCalendarFile(calIdx.HtmlFile, TeamRec.Team_Name & " " & iYear)
            cal.AddCalendarHeader(TeamRec.Team_Name & " " & iYear)

            ' year view; only the current month's days show links
            cal.StartSmallMonthTable()
            For iMonth = 1 To 12
                cal.CurrMonthLinks = arrLinks(iMonth)
                cal.OutputSmallMonthToHtml(iMonth, iYear)
            Next
            cal.EndSmallMonthTable()

            ' each month in full
            For iMonth = 1 To 12
                cal.CurrMonthLinks = arrLinks(iMonth)
                cal.OutputMonthToHtml(iMonth, iYear)
            Next

            cal.EndCalendarFile()

            Return calIdx

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' The team's colour for its links, red when it has none, as wndCalendar colours them.
    ''' </summary>
    Private Function LinkColor(ByVal sTeamColor As String) As Color
        If sTeamColor <> "" Then Return ColorConverter.ConvertFromString(sTeamColor)
        Return Color.FromRgb(255, 0, 0)
    End Function

    ''' <summary>
    ''' The team's games and practices of one month as calendar links, built as wndCalendar does.
    ''' </summary>
    Private Function GetMonthLinks(iMonth As Integer, iYear As Integer) As ArrayList
        Try
            Dim game As New clsGames
            Dim prac As New clsPracticePlan
            Dim myLinks As New ArrayList
            Dim myLink As clsMonthLinkData
            Dim sCriteria As String = "AND Teams.Team_ID = " & TeamRec.Team_ID & " "

            For Each gameRec As clsGameRec In game.GetGamesForMonth(iMonth, iYear, sCriteria)
                myLink = New clsMonthLinkData
                myLink.LinkID = gameRec.Game_ID
                myLink.LinkDate = gameRec.Game_Date
                myLink.LinkText = gameRec.Played_Against
                myLink.LinkType = clsMonthLinkData.Link_Type.Game
                myLink.LinkColor = LinkColor(gameRec.Team_Color)
                myLinks.Add(myLink)
            Next

            For Each pracRec As clsPracticeRec In prac.GetPracticesForMonth(iMonth, iYear, sCriteria)
                myLink = New clsMonthLinkData
                myLink.LinkID = pracRec.Practice_Plan_ID
                myLink.LinkDate = pracRec.Practice_Date
                myLink.LinkText = pracRec.Short_Description
                myLink.LinkType = clsMonthLinkData.Link_Type.Practice
                myLink.LinkColor = LinkColor(pracRec.Team_Color)
                myLinks.Add(myLink)
            Next

            Return myLinks

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Colour text as the colour classes take it: a name (Blue) or #RRGGBB / #AARRGGBB.
    ''' </summary>
    Private Function TryGetColor(sColor As String, ByRef clr As Color) As Boolean
        Try
            clr = CType(ColorConverter.ConvertFromString(sColor.Trim), Color)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shows a progress message and lets the window repaint before the next (blocking) step.
    ''' </summary>
    Private Sub ShowProgress(sMsg As String)
        DisplayMsg(sMsg, True)
        Dispatcher.Invoke(New Action(Sub()
                                     End Sub), DispatcherPriority.Background)
    End Sub

    Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)
        Try
            lblActivityMsg.Content = util.AddTimeToMsg(sMsg)
            statMsgs.Style = IIf(bIsSuccessMsg, FindResource("ActivityMsgSuccess"), FindResource("ActivityMsgError"))

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

End Class
