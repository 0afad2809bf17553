' Shows a team's won, lost and tied counts as a chart and a data grid, either for one season or,
' when the team report box is checked, totalled across the team's seasons. The caller sets
' SeasonRec before the window loads, and the Loaded handler then builds the grid columns, header,
' season combo, season-type list and the single-season chart. Team totals are computed on a
' BackgroundWorker thread, which reports progress per season and then hands its totals to
' CreateWonLostChartForTeam through the dispatcher so the controls are updated on the UI thread.
' The bWindowLoaded flag keeps the selection and checkbox handlers from running reports before
' setup has finished.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Controls.DataVisualization.Charting

Public Class wndRptWonLost
    Private games As clsGames
    Private lstGames As ObservableCollection(Of clsGameRec)
    Private mySeason As clsSeasonRec
    Private notify As clsNotify
    ''' <summary>
    ''' Set True only as the last step of the Loaded handler, so if any setup step throws it stays
    ''' False and the combo, checkbox and list handlers leave the report alone.
    ''' </summary>
    Private bWindowLoaded As Boolean = False
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach DoWork, ProgressChanged and
    ''' RunWorkerCompleted.
    ''' </summary>
    Private WithEvents bckgrndGetRptData As New BackgroundWorker
    ''' <summary>
    ''' Per-season rows for the team report; DoWork replaces and fills it on the worker thread, then
    ''' CreateWonLostChartForTeam appends a Totals row and binds it on the UI thread.
    ''' </summary>
    Private lstWonLostSeasonsForTeam As New ObservableCollection(Of clsWonLostSeasonRec)
    ''' <summary>
    ''' Won, Lost and Tied totals for the team chart, built in DoWork and bound as the chart's
    ''' DataContext by CreateWonLostChartForTeam.
    ''' </summary>
    Private lstTeamWonLost As New ObservableCollection(Of clsWonLostRec)
    ''' <summary>
    ''' Nothing or an empty list both mean DoWork reports every season of the team with no
    ''' season-type filter.
    ''' </summary>
    Private lstSelectedSeasonTypes As List(Of Integer) 'SeasonTypes selected for the team charts

    ''' <summary>
    ''' Matches CreateWonLostChartForTeam so DoWork can pass the three totals to it through
    ''' Dispatcher.Invoke.
    ''' </summary>
    Public Delegate Sub CreateTeamChartCallback(ByVal iWon As Integer, ByVal iLost As Integer, ByVal iTied As Integer)
    Public Delegate Sub ReportTeamProgressCallback(ByVal iProgress As Integer)

    ''' <summary>
    ''' Requires SeasonRec to have been set; otherwise the thrown exception is caught below and
    ''' reported, and the window stays unloaded. SetupDataGrid runs before anything binds rows to
    ''' the grid.
    ''' </summary>
    Private Sub wndRptSeason_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'set up the window
        Try
            games = New clsGames
            notify = New clsNotify
            If mySeason Is Nothing Then
                Throw New Exception("Programming Error! Season not passed in to this window.")
            End If
            ' BackgroundWorker.ReportProgress throws InvalidOperationException unless this is
            ' True, so DoWork depends on it.
            bckgrndGetRptData.WorkerReportsProgress = True

            SetupDataGrid()
            SetSeasonHeaderText()
            LoadSeasonComboBox()
            LoadSeasonTypes()
            CreateWonLostChartForSeason()
            bWindowLoaded = True

        Catch ex As Exception
            Dim myError As New clsErrorHandler
            ' Produces text such as "wndRptWonLost.wndRptSeason_Loaded->" followed by the message;
            ' the helper methods wrap their errors with the same prefix, so the message carries
            ' the chain of methods that failed.
            Dim sError As String = MethodBase.GetCurrentMethod.DeclaringType.Name + "." + MethodBase.GetCurrentMethod.Name + "->" + ex.Message
            notify.ErrorNotification("Could not load window.", sError, myError.InsertError(sError), "Program Error")
        End Try

    End Sub

    Private Sub LoadSeasonTypes()
        Try
            Dim myLineupUtilLib As New clsLineupUtilLib
            ' Fills the list box the user picks from to limit team totals to certain season types.
            myLineupUtilLib.FillSeasonTypesListBox(lstSeasonTypes, -1, True)

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod.DeclaringType.Name + "." + MethodBase.GetCurrentMethod.Name + "->" + ex.Message, ex)

        End Try
    End Sub

    Private Sub SetSeasonHeaderText()
        Try
            ' IsChecked is a nullable Boolean; the single-season header shows team and season
            ' name, the team report shows the team name alone.
            If Not chkTeamRpt.IsChecked Then
                lblSeason.Content = mySeason.Team_Name + " - " + mySeason.Season_Name
            Else
                lblSeason.Content = mySeason.Team_Name
            End If

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod.DeclaringType.Name + "." + MethodBase.GetCurrentMethod.Name + "->" + ex.Message, ex)

        End Try
    End Sub

    Private Sub LoadSeasonComboBox()
        Try
            Dim mySeasons As New ObservableCollection(Of clsSeasonRec)
            Dim lstSeasons As New clsSeasons
            Dim bindDataRpt As New Binding

            ' Passing Nothing for the second argument is the same call DoWork uses when no
            ' season-type filter applies.
            mySeasons = lstSeasons.GetSeasonsForTeam(mySeason.Team_ID, Nothing, True)
            cbSeasons.DisplayMemberPath = "Season_Name"
            cbSeasons.SelectedValuePath = "Season_ID"
            cbSeasons.DataContext = mySeasons
            ' A Binding with no path binds ItemsSource to the DataContext itself, the seasons
            ' collection set just above.
            cbSeasons.SetBinding(ItemsControl.ItemsSourceProperty, bindDataRpt)
            ' Preselects the season the window was opened for, matched by Season_ID.
            cbSeasons.SelectedValue = mySeason.Season_ID

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod.DeclaringType.Name + "." + MethodBase.GetCurrentMethod.Name + "->" + ex.Message, ex)

        End Try
    End Sub

    ''' <summary>
    ''' Tallies the current season and shows it as three chart points and one grid row. Ties are
    ''' whatever is left after wins and losses: 10 games with 6 where Our_Goals is greater and 3
    ''' where it is less give 6-3-1.
    ''' </summary>
    Private Sub CreateWonLostChartForSeason()
        Try
            Dim iWon As Integer = 0
            Dim iLost As Integer = 0
            Dim iTied As Integer = 0
            Dim WonLostRec As New clsWonLostRec
            Dim lstWonLost As New ObservableCollection(Of clsWonLostRec)
            Dim lstWonLostSeasons As New ObservableCollection(Of clsWonLostSeasonRec)
            Dim lstWonLostSeason As New clsWonLostSeasonRec
            Dim bindDataRpt As New Binding

            lstGames = New ObservableCollection(Of clsGameRec)
            lstGames = games.GetGamesForSeason(mySeason.Season_ID)

            'first get season won/lost
            Dim q = From myResults In lstGames
                    Where myResults.Our_Goals > myResults.Their_Goals

            iWon = q.Count

            WonLostRec = New clsWonLostRec
            WonLostRec.WonLostType = clsWonLostRec.WonLostEnum.Won
            WonLostRec.WonLostVal = iWon
            lstWonLost.Add(WonLostRec)

            Dim q1 = From myResults In lstGames
                     Where myResults.Our_Goals < myResults.Their_Goals

            iLost = q1.Count

            WonLostRec = New clsWonLostRec
            WonLostRec.WonLostType = clsWonLostRec.WonLostEnum.Lost
            WonLostRec.WonLostVal = iLost
            lstWonLost.Add(WonLostRec)

            iTied = lstGames.Count - iWon - iLost

            WonLostRec = New clsWonLostRec
            WonLostRec.WonLostType = clsWonLostRec.WonLostEnum.Tied
            WonLostRec.WonLostVal = iTied
            lstWonLost.Add(WonLostRec)

            'for chart
            myChart.DataContext = lstWonLost

            'for datagrid
            lstWonLostSeason.Season_Name = mySeason.Season_Name
            lstWonLostSeason.Won = iWon
            lstWonLostSeason.Lost = iLost
            lstWonLostSeason.Tied = iTied
            lstWonLostSeasons.Add(lstWonLostSeason)

            dgWonLostResults.DataContext = lstWonLostSeasons
            ' Rebinding here replaces any team rows the grid was showing with this single-season
            ' row.
            dgWonLostResults.SetBinding(ItemsControl.ItemsSourceProperty, bindDataRpt)

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod.DeclaringType.Name + "." + MethodBase.GetCurrentMethod.Name + "->" + ex.Message, ex)

        End Try

    End Sub

    ''' <summary>
    ''' Runs on the UI thread, called from DoWork through Dispatcher.Invoke. It returns early if the
    ''' box was unchecked while the worker ran, so stale team totals do not replace the
    ''' single-season view. The Totals row is appended after the season rows: seasons at 5-2-1 and
    ''' 4-3-0 give Totals 9-5-1.
    ''' </summary>
    Private Sub CreateWonLostChartForTeam(ByVal iWon As Integer, ByVal iLost As Integer, ByVal iTied As Integer)
        If Not chkTeamRpt.IsChecked Then Exit Sub
        SetSeasonHeaderText()

        myChart.DataContext = lstTeamWonLost

        Dim lstWonLostSeason As New clsWonLostSeasonRec
        Dim bindDataRpt As New Binding

        lstWonLostSeason = New clsWonLostSeasonRec
        lstWonLostSeason.Season_Name = "Totals"
        lstWonLostSeason.Won = iWon
        lstWonLostSeason.Lost = iLost
        lstWonLostSeason.Tied = iTied
        lstWonLostSeasonsForTeam.Add(lstWonLostSeason)

        dgWonLostResults.DataContext = lstWonLostSeasonsForTeam
        dgWonLostResults.SetBinding(ItemsControl.ItemsSourceProperty, bindDataRpt)

    End Sub

#Region "Background_worker"
    ''' <summary>
    ''' Runs on the worker thread and touches no controls directly; it resets the shared team
    ''' collections, tallies each season, reports progress after each one, and only at the end
    ''' marshals the totals to the UI.
    ''' </summary>
    Private Sub bckgrndGetRptData_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bckgrndGetRptData.DoWork
        Dim iWon As Integer = 0
        Dim iLost As Integer = 0
        Dim iTied As Integer = 0
        Dim WonLostRec As New clsWonLostRec
        Dim lstSeasons As New clsSeasons
        Dim mySeasons As New ObservableCollection(Of clsSeasonRec)
        Dim lstWonLostSeason As New clsWonLostSeasonRec
        Dim bindDataRpt As New Binding
        Dim iSeasonCount As Integer = 0
        Dim CreateChartDelegate As CreateTeamChartCallback

        lstGames = New ObservableCollection(Of clsGameRec)
        lstWonLostSeasonsForTeam = New ObservableCollection(Of clsWonLostSeasonRec)
        lstTeamWonLost = New ObservableCollection(Of clsWonLostRec)

        'find the seasons for the team to work through
        If Not lstSelectedSeasonTypes Is Nothing Then
            If lstSelectedSeasonTypes.Count > 0 Then
                'this means that as season types are selected, if any are checked, limit the display to those season types
                mySeasons = lstSeasons.GetSeasonsForTeam(mySeason.Team_ID, lstSelectedSeasonTypes, True)
            Else
                'get all of the results with no season type restriction
                mySeasons = lstSeasons.GetSeasonsForTeam(mySeason.Team_ID, Nothing, True)
            End If
        Else
            'get all of the results with no season type restriction
            mySeasons = lstSeasons.GetSeasonsForTeam(mySeason.Team_ID, Nothing, True)
        End If

        For Each iSeason As clsSeasonRec In mySeasons
            lstGames = games.GetGamesForSeason(iSeason.Season_ID)

            'first get season won/lost
            Dim q = From myResults In lstGames
                    Where myResults.Our_Goals > myResults.Their_Goals

            ' q and q1 are deferred LINQ queries, so each Count call filters lstGames again.
            iWon += q.Count

            Dim q1 = From myResults In lstGames
                     Where myResults.Our_Goals < myResults.Their_Goals

            iLost += q1.Count

            'get ties
            iTied += lstGames.Count - q.Count - q1.Count

            'for datagrid
            lstWonLostSeason = New clsWonLostSeasonRec
            lstWonLostSeason.Season_Name = iSeason.Season_Name
            lstWonLostSeason.Won = q.Count
            lstWonLostSeason.Lost = q1.Count
            lstWonLostSeason.Tied = lstGames.Count - q.Count - q1.Count
            lstWonLostSeasonsForTeam.Add(lstWonLostSeason)
            iSeasonCount += 1
            ' Integer "/" in VB returns a Double, so 1 of 3 seasons gives 33.33, which CInt rounds
            ' to 33, and the last season gives 100. The loop body never runs for an empty season
            ' list, so there is no division by zero.
            bckgrndGetRptData.ReportProgress(CInt(iSeasonCount / mySeasons.Count * 100))

        Next

        'for chart
        WonLostRec = New clsWonLostRec
        WonLostRec.WonLostType = clsWonLostRec.WonLostEnum.Won
        WonLostRec.WonLostVal = iWon
        lstTeamWonLost.Add(WonLostRec)

        WonLostRec = New clsWonLostRec
        WonLostRec.WonLostType = clsWonLostRec.WonLostEnum.Lost
        WonLostRec.WonLostVal = iLost
        lstTeamWonLost.Add(WonLostRec)

        WonLostRec = New clsWonLostRec
        WonLostRec.WonLostType = clsWonLostRec.WonLostEnum.Tied
        WonLostRec.WonLostVal = iTied
        lstTeamWonLost.Add(WonLostRec)

        'create the chart in the main thread - use the Invoke to do this
        CreateChartDelegate = New CreateTeamChartCallback(AddressOf CreateWonLostChartForTeam)
        ' Invoke blocks this thread until the UI thread has bound the chart and grid, so the work
        ' is done before RunWorkerCompleted fires.
        myChart.Dispatcher.Invoke(CreateChartDelegate, New Object() {iWon, iLost, iTied})

    End Sub

    ''' <summary>
    ''' Passes the percentage to ReportTeamProgress through the progress bar's dispatcher, which
    ''' owns the control.
    ''' </summary>
    Private Sub bckgrndGetRptData_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bckgrndGetRptData.ProgressChanged
        Dim ReportProgressDelegate As New ReportTeamProgressCallback(AddressOf ReportTeamProgress)

        ReportProgress.Dispatcher.Invoke(ReportProgressDelegate, New Object() {e.ProgressPercentage})
    End Sub

    Private Sub ReportTeamProgress(ByVal iPercentComplete As Integer)
        ReportProgress.Value = iPercentComplete
    End Sub

    ''' <summary>
    ''' An exception thrown in DoWork arrives here as e.Error rather than being raised. The
    ''' season-type list is re-enabled whether or not it failed, so the user can filter again; the
    ''' season combo stays disabled until the box is unchecked.
    ''' </summary>
    Private Sub bckgrndGetRptData_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bckgrndGetRptData.RunWorkerCompleted
        If e.Error IsNot Nothing Then
            notify.ErrorNotification("Error Creating the Chart", e.Error.Message, "", "Program Error")
        End If
        lstSeasonTypes.IsEnabled = True
    End Sub

#End Region

    ''' <summary>
    ''' Column bindings use clsWonLostSeasonRec property names; clearing first keeps a second call
    ''' from doubling the columns.
    ''' </summary>
    Private Sub SetupDataGrid()
        dgWonLostResults.Columns.Clear()

        Dim colSeason As New DataGridTextColumn
        colSeason.Header = "Season"
        colSeason.Binding = New Binding("Season_Name")
        dgWonLostResults.Columns.Add(colSeason)

        Dim colWon As New DataGridTextColumn
        colWon.Header = "Won"
        colWon.Binding = New Binding("Won")
        dgWonLostResults.Columns.Add(colWon)

        Dim colLost As New DataGridTextColumn
        colLost.Header = "Lost"
        colLost.Binding = New Binding("Lost")
        dgWonLostResults.Columns.Add(colLost)

        Dim colTied As New DataGridTextColumn
        colTied.Header = "Tied"
        colTied.Binding = New Binding("Tied")
        dgWonLostResults.Columns.Add(colTied)

    End Sub

    ''' <summary>
    ''' The chosen season becomes mySeason, so later team reports use its Team_ID. During setup only
    ''' the header updates, since bWindowLoaded is still False.
    ''' </summary>
    Private Sub cbSeasons_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            mySeason = cbSeasons.SelectedItem
            SetSeasonHeaderText()
            If bWindowLoaded Then CreateWonLostChartForSeason()

        Catch ex As Exception
            Dim myError As New clsErrorHandler
            Dim sError As String = MethodBase.GetCurrentMethod.DeclaringType.Name + "." + MethodBase.GetCurrentMethod.Name + "->" + ex.Message
            notify.ErrorNotification("Could not load season records.", sError, myError.InsertError(sError), "Program Error")

        End Try

    End Sub

    ''' <summary>
    ''' Reads the season-type selection before starting the worker. The combo and list are disabled
    ''' during the run; RunWorkerCompleted re-enables only the list.
    ''' </summary>
    Private Sub chkTeamRpt_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        'aggregates the search for all of the seasons this team has played in 
        Try
            If bWindowLoaded Then
                GetSelectedSeasonTypes()
                ReportProgress.Visibility = Windows.Visibility.Visible
                lstSeasonTypes.Visibility = Windows.Visibility.Visible
                lblSeasonType.Visibility = Windows.Visibility.Visible

                ReportProgress.Value = 0
                cbSeasons.IsEnabled = False
                lstSeasonTypes.IsEnabled = False
                bckgrndGetRptData.RunWorkerAsync()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Hides the team controls and rebuilds the single-season view, which rebinds the chart and
    ''' grid away from the team totals.
    ''' </summary>
    Private Sub chkTeamRpt_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            If bWindowLoaded Then
                ReportProgress.Visibility = Windows.Visibility.Hidden
                lstSeasonTypes.Visibility = Windows.Visibility.Hidden
                lblSeasonType.Visibility = Windows.Visibility.Hidden
                cbSeasons.IsEnabled = True
                SetSeasonHeaderText()
                CreateWonLostChartForSeason()
            End If

        Catch ex As Exception
            Dim myError As New clsErrorHandler
            Dim sError As String = MethodBase.GetCurrentMethod.DeclaringType.Name + "." + MethodBase.GetCurrentMethod.Name + "->" + ex.Message
            notify.ErrorNotification("Could not load season records.", sError, myError.InsertError(sError), "Program Error")

        End Try
    End Sub

    ''' <summary>
    ''' Must be set before the window is shown; the Loaded handler refuses to continue without it.
    ''' </summary>
    Public WriteOnly Property SeasonRec() As clsSeasonRec
        Set(ByVal value As clsSeasonRec)
            mySeason = value
        End Set
    End Property

    ''' <summary>
    ''' Each change to the season-type selection reruns the team totals; the list is disabled until
    ''' RunWorkerCompleted re-enables it. If the box is unchecked, GetSelectedSeasonTypes leaves the
    ''' list empty and CreateWonLostChartForTeam discards the result.
    ''' </summary>
    Private Sub lstSeasonTypes_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            If bWindowLoaded Then
                GetSelectedSeasonTypes()
                lstSeasonTypes.IsEnabled = False
                bckgrndGetRptData.RunWorkerAsync()
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The list is recreated on every call and stays empty unless the team report is checked and at
    ''' least one type is selected. Each selected item is cast to clsSeasonTypeRec to read its ID.
    ''' </summary>
    Private Sub GetSelectedSeasonTypes()
        'checks to see if any season types have been selected and gets the selected season type IDs
        Try
            lstSelectedSeasonTypes = New List(Of Integer)
            If chkTeamRpt.IsChecked Then
                If lstSeasonTypes.SelectedItems.Count > 0 Then
                    For Each SeasonTypeRec As clsSeasonTypeRec In lstSeasonTypes.SelectedItems
                        lstSelectedSeasonTypes.Add(SeasonTypeRec.Season_Type_ID)
                    Next
                End If
            End If

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod.DeclaringType.Name + "." + MethodBase.GetCurrentMethod.Name + "->" + ex.Message, ex)

        End Try
    End Sub

End Class
