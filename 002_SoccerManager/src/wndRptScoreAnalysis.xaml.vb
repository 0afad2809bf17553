' Shows a grid and a goals chart of games, either for the one season picked in the combo box or,
' with the team checkbox on, for every season of the team, optionally narrowed to the season types
' selected in the list. The caller must set SeasonRec, and TeamRec for the team report, before the
' window loads. Loaded then fills the header, the combo box and the type list, and builds the
' first report. Later rebuilds come from the combo box, checkbox and type list handlers. These are
' gated by bWindowLoaded so events raised while controls are filled during load don't build the
' report early. Team-report rebuilds go through a BackgroundWorker whose DoWork sends CreateRpt
' back to the window's dispatcher, so the build itself still runs on the UI thread.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Controls.DataVisualization.Charting

Partial Public Class wndRptScoreAnalysis

    Private games As clsGames
    Private lstGames As ObjectModel.ObservableCollection(Of clsGameRec)
    Private mySeason As clsSeasonRec
    Private notify As clsNotify
    ''' <summary>
    ''' Stays False until Loaded has built the first report; every handler that rebuilds checks it
    ''' first.
    ''' </summary>
    Private bWindowLoaded As Boolean = False

    ''' <summary>
    ''' Used only for team-report rebuilds; Loaded turns on progress reporting before any run can
    ''' start.
    ''' </summary>
    Private WithEvents bckgrndGetRptData As New BackgroundWorker

    Delegate Sub CreateTeamChartCallback(ByVal iWon As Integer, ByVal iLost As Integer, ByVal iTied As Integer)
    Delegate Sub ReportTeamProgressCallback(ByVal iProgress As Integer)
    Private lstWonLostSeasonsForTeam As New ObjectModel.ObservableCollection(Of clsWonLostSeasonRec)
    Private lstTeamWonLost As New ObjectModel.ObservableCollection(Of clsWonLostRec)
    Private lstSelectedSeasonTypes As List(Of Integer)
    Private lstGameRecs As New ObjectModel.ObservableCollection(Of clsAllGamesRec)
    ''' <summary>
    ''' Starts as an empty record until TeamRec replaces it; only the team report reads its Team_ID.
    ''' </summary>
    Private myTeam As New clsTeamRec

    Private Sub wndRptScoreAnalysis_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            games = New clsGames
            notify = New clsNotify
            ' notify is created before this check so the Catch below can still report the failure.
            If mySeason Is Nothing Then Throw New Exception("Programming Error! Season not passed in to this window.")
            bckgrndGetRptData.WorkerReportsProgress = True

            SetSeasonHeaderText()
            LoadSeasonComboBox()
            LoadSeasonTypes()
            CreateRpt()

            bWindowLoaded = True

        Catch ex As Exception
            Dim ErrHandle As New clsErrorHandler
            ' Each nested Catch prefixes Class.Method-> and keeps the inner message, so a failure
            ' inside CreateRpt arrives here as
            ' "wndRptScoreAnalysis.wndRptScoreAnalysis_Loaded->wndRptScoreAnalysis.CreateRpt->"
            ' followed by the original message.
            Dim ErrorString As String = System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not load window.", ErrorString, CStr(ErrHandle.InsertError(ErrorString)), "Program Error")
        End Try
    End Sub

    Private Sub LoadSeasonTypes()
        Try
            Dim lineups As New clsLineupUtilLib
            lineups.FillSeasonTypesListBox(lstSeasonTypes, -1, True)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub SetSeasonHeaderText()
        Try
            If Not chkTeamRpt.IsChecked Then
                ' Single-season mode shows team and season, e.g. "Hawks - Fall"; team mode shows
                ' only the team name.
                lblSeason.Content = mySeason.Team_Name & " - " & mySeason.Season_Name
            Else
                lblSeason.Content = mySeason.Team_Name
            End If
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub LoadSeasonComboBox()
        Try
            Dim lstSeasons As New ObjectModel.ObservableCollection(Of clsSeasonRec)
            Dim seasons As New clsSeasons
            Dim myBinding As New Binding

            lstSeasons = seasons.GetSeasonsForTeam(mySeason.Team_ID, Nothing, True)

            cbSeasons.DisplayMemberPath = "Season_Name"
            cbSeasons.SelectedValuePath = "Season_ID"
            cbSeasons.DataContext = lstSeasons
            ' A Binding with no Path binds ItemsSource to the DataContext itself, so the items are
            ' lstSeasons.
            cbSeasons.SetBinding(ItemsControl.ItemsSourceProperty, myBinding)
            ' Any selection handler raised by this assignment finds bWindowLoaded still False, so
            ' it does not build the report; Loaded calls CreateRpt once afterwards.
            cbSeasons.SelectedValue = mySeason.Season_ID
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub bckgrndGetRptData_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bckgrndGetRptData.DoWork
        ' CreateRpt reads and binds the window's controls, so it runs on the window's thread.
        Dispatcher.Invoke(New Action(AddressOf CreateRpt))
        ' Dispatcher.Invoke blocks until CreateRpt finishes and rethrows its exception here, which
        ' skips this call and puts the exception in e.Error for RunWorkerCompleted.
        bckgrndGetRptData.ReportProgress(100)
    End Sub

    Private Sub bckgrndGetRptData_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bckgrndGetRptData.ProgressChanged
        Dim sReportTeamProgressCallback As New ReportTeamProgressCallback(AddressOf ReportTeamProgress)
        ' The progress bar is set through its own dispatcher.
        ReportProgress.Dispatcher.Invoke(sReportTeamProgressCallback, New Object() {e.ProgressPercentage})
    End Sub

    Private Sub ReportTeamProgress(ByVal iPercentComplete As Integer)
        ReportProgress.Value = iPercentComplete
    End Sub

    Private Sub bckgrndGetRptData_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bckgrndGetRptData.RunWorkerCompleted
        If Not e.Error Is Nothing Then
            notify.ErrorNotification("Error Creating the Chart", e.Error.Message, "", "Program Error")
        End If
        ' Re-enables the type list that was disabled before RunWorkerAsync, whether the run failed
        ' or not.
        lstSeasonTypes.IsEnabled = True
    End Sub

    Private Sub cbSeasons_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            ' mySeason follows the combo box, so the header and any later rebuild use the newly
            ' chosen season.
            mySeason = cbSeasons.SelectedItem
            SetSeasonHeaderText()
            If bWindowLoaded Then CreateRpt()
        Catch ex As Exception
            Dim ErrHandle As New clsErrorHandler
            Dim ErrorString As String = System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not load season records.", ErrorString, CStr(ErrHandle.InsertError(ErrorString)), "Program Error")
        End Try
    End Sub

    Private Sub chkTeamRpt_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            If bWindowLoaded Then
                GetSelectedSeasonTypes()
                SetSeasonHeaderText()

                ReportProgress.Visibility = Windows.Visibility.Visible
                lstSeasonTypes.Visibility = Windows.Visibility.Visible
                lblSeasonType.Visibility = Windows.Visibility.Visible
                ReportProgress.Value = 0
                ' In team mode CreateRpt ignores the combo box, so it stays disabled until
                ' unchecked; the type list stays disabled until RunWorkerCompleted.
                cbSeasons.IsEnabled = False
                lstSeasonTypes.IsEnabled = False
                bckgrndGetRptData.RunWorkerAsync()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub chkTeamRpt_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            If bWindowLoaded Then
                ReportProgress.Visibility = Windows.Visibility.Collapsed
                lstSeasonTypes.Visibility = Windows.Visibility.Collapsed
                lblSeasonType.Visibility = Windows.Visibility.Collapsed
                cbSeasons.IsEnabled = True
                SetSeasonHeaderText()
                ' Back to single-season mode: rebuilt directly on the UI thread from the combo
                ' box's selection.
                CreateRpt()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub lstSeasonTypes_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            If bWindowLoaded Then
                GetSelectedSeasonTypes()
                ' Disabled so that no further selection can start the worker while it is busy,
                ' since RunWorkerAsync on a busy worker throws.
                lstSeasonTypes.IsEnabled = False
                bckgrndGetRptData.RunWorkerAsync()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Leaves an empty list in single-season mode or when no type is selected.
    ''' </summary>
    Private Sub GetSelectedSeasonTypes()
        Try
            lstSelectedSeasonTypes = New List(Of Integer)
            If chkTeamRpt.IsChecked Then 'only need to get selected season types if doing team report
                If lstSeasonTypes.SelectedItems.Count > 0 Then
                    For Each seasonType As clsSeasonTypeRec In lstSeasonTypes.SelectedItems
                        lstSelectedSeasonTypes.Add(seasonType.Season_Type_ID)
                    Next
                End If
            End If
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Team mode takes the team's seasons, filtered by the selected types or unfiltered when none
    ''' are selected. Otherwise it takes the combo box's season. Every game of each season becomes a
    ''' clsAllGamesRec tagged with its season name, so seasons with 10 and 8 games give 18 rows.
    ''' </summary>
    Private Sub CreateRpt()
        Try
            Dim seasons As New clsSeasons
            Dim lstSeasons As New ObjectModel.ObservableCollection(Of clsSeasonRec)
            Dim myBinding As New Binding
            Dim lstSeasonTypeIDs As New List(Of Integer)
            Dim lstGames As New ObjectModel.ObservableCollection(Of clsGameRec)
            Dim allgame As New clsAllGamesRec
            Dim game As New clsGameRec
            ' A fresh collection on each call, so rows from the previous report are not carried
            ' over.
            lstGameRecs = New ObjectModel.ObservableCollection(Of clsAllGamesRec)

            If chkTeamRpt.IsChecked Then
                If lstSeasonTypes.SelectedItems.Count > 0 Then 'get all games for selected season types
                    For Each sType As clsSeasonTypeRec In lstSeasonTypes.SelectedItems
                        lstSeasonTypeIDs.Add(sType.Season_Type_ID)
                    Next
                    lstSeasons = seasons.GetSeasonsForTeam(myTeam.Team_ID, lstSeasonTypeIDs, False)
                Else 'wanted all seasons
                    ' Passing Nothing for the type list applies no season-type filter.
                    lstSeasons = seasons.GetSeasonsForTeam(myTeam.Team_ID, Nothing, False)
                End If
            Else
                lstSeasons.Add(cbSeasons.SelectedItem)
            End If

            For Each season As clsSeasonRec In lstSeasons
                lstGames = games.GetGamesForSeason(season.Season_ID)
                For Each game In lstGames
                    ' A new record per game; the season name is set, then Copy fills in the game's
                    ' fields.
                    allgame = New clsAllGamesRec
                    allgame.Season_Name = season.Season_Name
                    allgame.Copy(game)
                    lstGameRecs.Add(allgame)
                Next
            Next

            BindData(lstGameRecs)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gives the same collection instance to both the grid and the chart.
    ''' </summary>
    Private Sub BindData(ByVal lstGameRecs As ObjectModel.ObservableCollection(Of clsAllGamesRec))
        Try
            Dim iTeamWon As Integer = 0
            Dim iTeamLost As Integer = 0
            Dim iTeamTied As Integer = 0
            Dim iCurrentTeamCount As Integer = 0
            Dim myBinding As New Binding

            dgGames.DataContext = lstGameRecs
            dgGames.SetBinding(ItemsControl.ItemsSourceProperty, myBinding)

            myChart.Title = "Goals"
            myChart.LegendTitle = "Goals"

            If lstGameRecs.Count = 0 Then
                ' An empty report gets one blank record before it reaches the chart. The grid is
                ' bound to the same collection, so it shows that row too.
                lstGameRecs.Add(New clsAllGamesRec)
            End If
            myChart.DataContext = lstGameRecs
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Must be set before the window loads, or Loaded stops with its programming-error exception.
    ''' </summary>
    Public WriteOnly Property SeasonRec() As clsSeasonRec
        Set(ByVal value As clsSeasonRec)
            mySeason = value
        End Set
    End Property

    ''' <summary>
    ''' Needed only for the team report; until set, the default empty team record is used.
    ''' </summary>
    Public WriteOnly Property TeamRec() As clsTeamRec
        Set(ByVal value As clsTeamRec)
            myTeam = value
        End Set
    End Property
End Class
