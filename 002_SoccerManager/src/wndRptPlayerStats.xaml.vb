' Shows one player's per-season counts for a chosen statistic as a chart and a grid, for the team
' set through TeamRec before the window loads. The Loaded handler fills the statistic and player
' combo boxes, the season-type list and the grid columns, draws the first report, and only then
' sets the loaded flag. After that, changing the player, the statistic or the season types redraws
' both views through CreateChart. CreateChart reads the shared fields myTeam, myPlayer and
' myResultField, so SetupWindow must run before its first call.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Public Class wndRptPlayerStats

    Private notify As clsNotify
    Public WriteOnly Property TeamRec As clsTeamRec
        Set(value As clsTeamRec)
            myTeam = value
        End Set
    End Property
    Dim myTeam As clsTeamRec
    ''' <summary>
    ''' Result fields for our side, with the Goals and Assists entries that SetupWindow inserts at
    ''' the front; it is the statistic combo box's item source.
    ''' </summary>
    Dim lstOurResultFields As ObservableCollection(Of clsResultFieldsRec) = New ObservableCollection(Of clsResultFieldsRec)
    Dim fields As clsResultFields
    Dim player As clsPlayers
    Dim myPlayer As clsPlayerRec
    ''' <summary>
    ''' Statistic being reported; its Field_ID picks the counting query in CreateChart.
    ''' </summary>
    Dim myResultField As clsResultFieldsRec
    ''' <summary>
    ''' Stays False until the first report is drawn; the player and statistic handlers return early
    ''' while it is False, so setup-time selection changes do not redraw half-built state.
    ''' </summary>
    Private bWindowLoaded As Boolean = False
    Private Sub wndRptPlayerStats_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            notify = New clsNotify
            fields = New clsResultFields
            player = New clsPlayers
            myPlayer = New clsPlayerRec
            ' TeamRec is write-only and must be set before the window is shown; without it the
            ' window shows the load error and stays empty.
            If myTeam Is Nothing Then Throw New Exception("Programming Error! No Team passed in to window.")
            lblTeam.Content = myTeam.Team_Name
            ' SetupWindow must come before CreateChart because it sets myResultField and replaces
            ' myPlayer with the first player in the combo box.
            SetupWindow()
            LoadSeasonTypes()
            SetupDataGrid()
            CreateChart()
            bWindowLoaded = True
        Catch ex As Exception
            Dim myErr As New clsErrorHandler
            ' Builds a "Class.Method->message" trace that is shown to the user and stored through
            ' clsErrorHandler.
            Dim myTrace As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not load window.", myTrace,
                                         myErr.InsertError(myTrace), "Program Error")
        End Try
    End Sub
    Private Sub LoadSeasonTypes()
        Try
            Dim myLineup As New clsLineupUtilLib
            myLineup.FillSeasonTypesListBox(lstSeasonTypes, myTeam.Team_ID, True)
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    Private Sub SetupWindow()
        Try
            Dim lstPlayers As ObservableCollection(Of clsPlayerRec) = New ObservableCollection(Of clsPlayerRec)
            Dim goals As clsResultFieldsRec = New clsResultFieldsRec
            ' CreateChart reads Field_ID -1 as goals and 0 as assists, so these two entries must
            ' keep those IDs.
            goals.Field_ID = -1
            goals.Field_Name = "Goals"
            goals.Is_Active = True
            goals.Track_For_Us = True
            goals.Track_For_Them = True
            myResultField = goals
            Dim assists As clsResultFieldsRec = New clsResultFieldsRec
            assists.Field_ID = 0
            assists.Field_Name = "Assists"
            assists.Is_Active = True
            assists.Track_For_Us = True
            assists.Track_For_Them = False
            lstOurResultFields = fields.GetResultFields(True, True)
            ' Inserting at 0 and then 1 puts Goals first and Assists second, ahead of the fetched
            ' fields.
            lstOurResultFields.Insert(0, goals)
            lstOurResultFields.Insert(1, assists)
            cbOurStatTypes.DataContext = lstOurResultFields
            ' A Binding with no path binds ItemsSource to the control's DataContext, which is the
            ' list set just above.
            Dim bind As Binding = New Binding
            cbOurStatTypes.SetBinding(ComboBox.ItemsSourceProperty, bind)
            cbOurStatTypes.SelectedValuePath = "Field_ID"
            cbOurStatTypes.DisplayMemberPath = "Field_Name"
            cbOurStatTypes.SelectedIndex = 0
            lstPlayers = player.GetPlayersForTeamID(myTeam.Team_ID, False)
            cbPlayers.DataContext = lstPlayers
            Dim bind2 As Binding = New Binding
            cbPlayers.SetBinding(ComboBox.ItemsSourceProperty, bind2)
            cbPlayers.SelectedValuePath = "Player_ID"
            cbPlayers.DisplayMemberPath = "Player_Full_Name"
            cbPlayers.SelectedIndex = 0
            ' With no players, SelectedItem is Nothing and the first CreateChart call fails inside
            ' its Try, leaving both views cleared.
            myPlayer = cbPlayers.SelectedItem
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Any exception here is swallowed, and a failed reload clears the chart and grid so no
    ''' previous data stays showing.
    ''' </summary>
    Private Sub CreateChart()
        Try
            Dim mySeasons As New clsSeasons
            Dim listSeasons As ObservableCollection(Of clsSeasonRec) = New ObservableCollection(Of clsSeasonRec)
            Dim SeasonBind As New Binding
            Dim myGoals As New clsGoals
            Dim myResults As New clsFieldResults
            Dim lstStats As ObservableCollection(Of clsPlayerSeasonStatRec) = New ObservableCollection(Of clsPlayerSeasonStatRec)
            Dim lstStats2 As ObservableCollection(Of clsPlayerSeasonStatRec) = New ObservableCollection(Of clsPlayerSeasonStatRec)
            Dim lCount As Integer
            Dim iTotal As Integer = 0

            Dim lstIDs As List(Of Integer) = New List(Of Integer)
            ' With no season type selected, Nothing is passed instead of an ID list.
            If lstSeasonTypes.SelectedItems.Count > 0 Then
                For Each seasonType As clsSeasonTypeRec In lstSeasonTypes.SelectedItems
                    lstIDs.Add(seasonType.Season_Type_ID)
                Next
                listSeasons = mySeasons.GetSeasonsForTeamAndPlayerID(myTeam.Team_ID, myPlayer.Player_ID, lstIDs)
            Else
                listSeasons = mySeasons.GetSeasonsForTeamAndPlayerID(myTeam.Team_ID, myPlayer.Player_ID, Nothing)
            End If
            For Each season As clsSeasonRec In listSeasons
                ' The sentinel IDs route to goal or assist counts; any other ID counts that result
                ' field, with the player ID passed before the season ID.
                If myResultField.Field_ID = -1 Then       'they want goals
                    lCount = myGoals.GetGoalCountForSeasonAndPlayer(season.Season_ID, myPlayer.Player_ID)
                ElseIf myResultField.Field_ID = 0 Then    'they want assists
                    lCount = myGoals.GetAssistCountForSeasonAndPlayer(season.Season_ID, myPlayer.Player_ID)
                Else
                    lCount = myResults.GetResultCountForSeasonPlayerAndFieldID(myPlayer.Player_ID, season.Season_ID, myResultField.Field_ID)
                End If
                iTotal = iTotal + lCount
                Dim stat As clsPlayerSeasonStatRec = New clsPlayerSeasonStatRec
                stat.Season_Name = season.Season_Name
                stat.Stat_Type = myResultField.Field_Name
                stat.Stat_Value = lCount
                lstStats.Add(stat)
                ' The same record goes into both lists: the chart list holds seasons only, and the
                ' grid list gets a Totals row added after the loop.
                lstStats2.Add(stat)
            Next
            ' The chart is given the seasons in reverse order of the query result.
            myChart.DataContext = lstStats.Reverse
            Dim stat3 As clsPlayerSeasonStatRec = New clsPlayerSeasonStatRec
            stat3.Season_Name = "Totals"
            stat3.Stat_Type = myResultField.Field_Name
            stat3.Stat_Value = iTotal
            ' Totals is the sum of the season counts, e.g. counts 2, 0 and 5 give a Totals row of
            ' 7, shown only in the grid.
            lstStats2.Add(stat3)
            dgPlayerResults.DataContext = lstStats2
            ' Binds the grid's ItemsSource to the list just set as its DataContext.
            dgPlayerResults.SetBinding(DataGrid.ItemsSourceProperty, SeasonBind)
        Catch ex As Exception
            'may have no results.  that can happen. no error.
            myChart.DataContext = Nothing
            ' Any failure, including an empty or missing player, clears both views instead of
            ' reporting an error.
            dgPlayerResults.DataContext = Nothing
        End Try
    End Sub
    Private Sub SetupDataGrid()
        ' Columns are rebuilt in code, showing only the season name and the count; Stat_Type is
        ' not displayed.
        dgPlayerResults.Columns.Clear()
        Dim seasonCol As DataGridTextColumn = New DataGridTextColumn
        seasonCol.Header = "Season"
        seasonCol.Binding = New Binding("Season_Name")
        dgPlayerResults.Columns.Add(seasonCol)

        Dim countCol As DataGridTextColumn = New DataGridTextColumn
        countCol.Header = "Count"
        countCol.Binding = New Binding("Stat_Value")
        dgPlayerResults.Columns.Add(countCol)

    End Sub

    ''' <summary>
    ''' Changing the player redraws after loading; any exception here is ignored.
    ''' </summary>
    Private Sub cbPlayers_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            If bWindowLoaded = True Then
                myPlayer = cbPlayers.SelectedItem
                CreateChart()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Changing the statistic swaps myResultField and redraws after loading; any exception here is
    ''' ignored.
    ''' </summary>
    Private Sub cbOurStatTypes_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            If bWindowLoaded = True Then
                myResultField = cbOurStatTypes.SelectedItem
                CreateChart()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs without the loaded-flag check; CreateChart catches its own errors, so the rethrow here
    ''' is reached only by errors outside it.
    ''' </summary>
    Private Sub lstSeasonTypes_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            CreateChart()
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
End Class
''' <summary>
''' One row of the player report, shared by the chart and the grid; Stat_Type holds the statistic's
''' display name.
''' </summary>
Public Class clsPlayerSeasonStatRec
    Public Sub New()

    End Sub
    Private sSeasonName As String
    Public Property Season_Name As String
        Get
            Return sSeasonName
        End Get
        Set(value As String)
            sSeasonName = value
        End Set
    End Property
    Private sStatType As String
    Public Property Stat_Type As String
        Get
            Return sStatType
        End Get
        Set(value As String)
            sStatType = value
        End Set
    End Property
    Private iStatVal As Integer
    Public Property Stat_Value As Integer
        Get
            Return iStatVal
        End Get
        Set(value As Integer)
            iStatVal = value
        End Set
    End Property

End Class
