' Shows one month of games and practices on a calendar control, either for the team picked in the
' combo box or for all teams. Loading creates the data helpers, sizes the calendar, fills the team
' list and loads the current month. Month or year changes, team selection and the all-teams
' checkbox all go through GetDataForSelectedTeam to GetData. GetData refills lstGames and
' lstPractices and turns each record into a calendar link. Clicking a link searches those same
' lists to open a detail popup. Team_ID only preselects a team if it is set before the window
' loads.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Media

Public Class wndCalendar
    Dim myButtonColor As Color = Color.FromArgb(0, 0, 255, 0)
    Dim game As clsGames
    ''' <summary>
    ''' Replaced on every GetData call; link clicks search it, so it holds only the month on screen.
    ''' </summary>
    Dim lstGames As New ObservableCollection(Of clsGameRec)
    Dim prac As clsPracticePlan
    Dim lstPractices As New ObservableCollection(Of clsPracticeRec)
    Dim notify As clsNotify
    Dim myutil As clsLineupUtilLib

    ''' <summary>
    ''' -1 means no team to preselect; FillTeamComboBox only applies values above zero.
    ''' </summary>
    Dim iTeamID As Integer = -1

    '--------------------------------------------------
    '--------------------------------------------------
    'Event handlers
    '--------------------------------------------------
    '--------------------------------------------------

    Private Sub wndCalendar_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Fires when control is shown on screen. 
        'Use to initialize and fill cntrls.
        Try
            ' Created here, before any data call, because FillTeamComboBox and GetData use these
            ' helpers.
            game = New clsGames()
            prac = New clsPracticePlan()
            notify = New clsNotify
            myutil = New clsLineupUtilLib

            ' Set dimensions of the calendar
            myCal.ButtonWidth = 125
            myCal.ButtonHeight = 125
            myCal.CalendarTitle = ""
            ' Built before loading data, since GetData reads the calendar's Month and Year and
            ' then refreshes it.
            myCal.BuildCalendar(False)

            ' The combo box is filled first so GetDataForSelectedTeam has a selection to read.
            FillTeamComboBox()
            GetDataForSelectedTeam()
        Catch ex As Exception
            Dim o As New clsErrorHandler
            ' Builds text such as "wndCalendar.wndCalendar_Loaded->message"; the InsertError
            ' result goes into the notification.
            Dim sError As String = Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name & "." & _
                                   Reflection.MethodBase.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not load window.", sError, o.InsertError(sError), "Program Error")
        End Try
    End Sub

    Private Sub FillTeamComboBox()
        'Fill all the team comboboxes
        Try
            myutil.FillTeamsComboBox(cbTeams)
            ' With the default -1 the selection stays as the fill left it.
            If iTeamID > 0 Then
                cbTeams.SelectedValue = iTeamID
            End If
        Catch ex As Exception
            ' Adds this method's name to the message and keeps the original as the inner
            ' exception; the Loaded handler reports it.
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType().Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub myCal_DateSelected(dtSelected As Date) Handles myCal.DateSelected
    End Sub

    Private Sub myCal_LinkSelected(iLinkID As Integer, linkType As clsMonthLinkData.Link_Type) Handles myCal.LinkSelected
        ' The link's type picks the list, as a game and a practice may share an ID. Only entries
        ' loaded for the month on screen can be found.
        If linkType = clsMonthLinkData.Link_Type.Game Then
            ' Only the first match is shown; if nothing matches, no popup opens.
            Dim lstTempGames = From g In lstGames Let theGame = g Where theGame.Game_ID = iLinkID Select theGame

            If lstTempGames.Count > 0 Then
                myGameDetail.GameRec = lstTempGames(0)
                myGameDetail.OpenPopup()
            End If
        Else
            Dim lstTempPracs = From p In lstPractices Let thePrac = p Where thePrac.Practice_Plan_ID = iLinkID Select thePrac

            If lstTempPracs.Count > 0 Then
                myPracticeDetail.PracticeRec = lstTempPracs(0)
                myPracticeDetail.OpenPopup()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reloads using the calendar's Month and Year rather than these arguments.
    ''' </summary>
    Private Sub myCal_MonthChanged(sMonthName As String, iMonthNumber As Integer, iYear As Integer) Handles myCal.MonthChanged
        GetDataForSelectedTeam()
    End Sub

    ''' <summary>
    ''' Same reload as a month change, for the new year.
    ''' </summary>
    Private Sub myCal_YearChanged(sMonthName As String, iMonthNumber As Integer, iYear As Integer) Handles myCal.YearChanged
        GetDataForSelectedTeam()
    End Sub

    Private Sub GetData(iMonth As Integer, iYear As Integer, Optional iMyTeamID As Integer = -1)
        'Get all games and practices for this month and display.
        Try
            Dim myLink As New clsMonthLinkData
            Dim myLinks As New ArrayList
            Dim LinkDetails As New ArrayList
            Dim tmpLinkPieces As New ArrayList
            Dim sCriteria As String = ""
            Dim gameRec As New clsGameRec
            Dim pracRec As New clsPracticeRec

            ' For example, team 7 gives "AND Teams.Team_ID = 7 ". A value of zero or less leaves
            ' the criteria empty, so all teams are loaded.
            If iMyTeamID > 0 Then
                sCriteria = "AND Teams.Team_ID = " & iMyTeamID & " "
            End If

            ' Replacing both lists keeps link lookups in step with what the calendar draws.
            lstGames = game.GetGamesForMonth(iMonth, iYear, sCriteria)
            lstPractices = prac.GetPracticesForMonth(iMonth, iYear, sCriteria)

            ' Create proper objects for calendar
            'GAMES
            For Each gameRec In lstGames
                myLink = New clsMonthLinkData
                myLink.LinkID = gameRec.Game_ID
                myLink.LinkDate = gameRec.Game_Date
                myLink.LinkText = gameRec.Played_Against
                myLink.LinkType = clsMonthLinkData.Link_Type.Game
                ' An empty team colour falls back to red. Otherwise the string must parse as a WPF
                ' colour, or the whole load ends in the catch below.
                If gameRec.Team_Color <> "" Then
                    myLink.LinkColor = ColorConverter.ConvertFromString(gameRec.Team_Color)
                Else
                    myLink.LinkColor = Color.FromRgb(255, 0, 0)
                End If

                ' Add game results to the link's Details()
                tmpLinkPieces = New ArrayList() 'Need to clear tmpLinkPieces...
                ' A 3-1 result gives the details "Us=3" and "Them=1".
                tmpLinkPieces.Add("Us=" & gameRec.Our_Goals)
                tmpLinkPieces.Add("Them=" & gameRec.Their_Goals)
                myLink.Details = tmpLinkPieces
                ' Add to the LinkTitles list
                myLinks.Add(myLink)
            Next 'GAMES

            'PRACTICES
            For Each pracRec In lstPractices
                ' Practice links get no Details, only text, date, type and colour.
                myLink = New clsMonthLinkData
                myLink.LinkID = pracRec.Practice_Plan_ID
                myLink.LinkDate = pracRec.Practice_Date
                myLink.LinkText = pracRec.Short_Description
                myLink.LinkType = clsMonthLinkData.Link_Type.Practice
                If pracRec.Team_Color <> "" Then
                    myLink.LinkColor = ColorConverter.ConvertFromString(pracRec.Team_Color)
                Else
                    myLink.LinkColor = Color.FromRgb(255, 0, 0)
                End If
                myLinks.Add(myLink)
            Next 'PRACTICES

            ' Add link titles array to month
            myCal.CurrMonthLinks = myLinks
            ' Trigger redraw of calendar
            myCal.RefreshCalendar()
        Catch ex As Exception
            ' GetData reports its own failures in a message box, so callers see no exception from
            ' it.
            MsgBox("GetData->" & ex.Message)
        End Try
    End Sub

    Private Sub cbTeams_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            ' Called whenever the selection changes; the new SelectedValue becomes the team
            ' filter.
            GetDataForSelectedTeam()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub chkAllTeams_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            ' The combo box is disabled because its selection is ignored while all teams are
            ' shown.
            cbTeams.IsEnabled = False
            GetDataForSelectedTeam()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub chkAllTeams_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            ' Enabling the box again makes its current selection the filter.
            cbTeams.IsEnabled = True
            GetDataForSelectedTeam()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub GetDataForSelectedTeam()
        Try
            If Not chkAllTeams.IsChecked Then
                ' If no teams are listed and the box is unchecked, nothing loads and the calendar
                ' keeps its previous links.
                If cbTeams.Items.Count > 0 Then
                    ' SelectedValue is converted to the Integer team ID that GetData expects.
                    GetData(myCal.Month, myCal.Year, cbTeams.SelectedValue)
                End If
            Else
                ' -1 gives empty criteria, so every team's games and practices are loaded.
                GetData(myCal.Month, myCal.Year, -1)
            End If


        Catch ex As Exception

        End Try
    End Sub

    '--------------------------------------------------
    '--------------------------------------------------
    'Properties
    '--------------------------------------------------
    '--------------------------------------------------
    Public WriteOnly Property Team_ID As Integer
        Set(value As Integer)
            ' The value is only stored here. FillTeamComboBox reads it when the window loads.
            iTeamID = value
        End Set
    End Property

End Class
