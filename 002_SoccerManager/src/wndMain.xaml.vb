' Runs the application's main window: on load it makes sure the database exists and is current,
' checks a key file, fills the team/season menu and the two stat-type combo boxes, and then loads
' the first team's first season. Loading a season disables the form and starts four
' BackgroundWorkers, for games, practices, our stats and opponent stats. Each worker fetches on
' its own thread, binds its grid through Dispatcher.Invoke, and on completion sets its flag and
' calls ProcessCompleted, which ends the load only once all four flags are set. A one-second timer
' animates a progress message in the meantime. The selected season and team are shared state: the
' workers read them, and the menu and button handlers pass them to dialogs, rerunning only the
' workers whose data a saved dialog can change.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media.Imaging
Imports System.Reflection
Imports System.IO
Imports System.Timers
Imports System.ComponentModel

Public Class wndMain
    Inherits System.Windows.Window
    ''' <summary>
    ''' Data-access helpers created once in wndMain_Loaded and reused by every handler; games, plan,
    ''' goals and results are also called from the worker threads.
    ''' </summary>
    Private team As clsTeams
    Private season As clsSeasons
    Private games As clsGames
    Private plan As clsPracticePlan
    Private player As clsPlayers
    Private goals As clsGoals
    ''' <summary>
    ''' The current selection. mySeason drives every season load, and a Season_ID of 0 means no real
    ''' season is selected, which the dialog openers check before opening season-based windows.
    ''' </summary>
    Private myTeam As clsTeamRec
    Private mySeason As clsSeasonRec
    Private util As clsUtilityLib
    Private notify As clsNotify
    ''' <summary>
    ''' Team list bound to mnuSeasonSel; each team record carries its Seasons, which are used to
    ''' pick a first season after the menu is refilled.
    ''' </summary>
    Private lstTeams As ObjectModel.ObservableCollection(Of clsTeamRec)
    ''' <summary>
    ''' Worker threads replace these lists wholesale and then bind them on the UI thread; lstGames
    ''' is also read on the UI thread to compute goals per game.
    ''' </summary>
    Private lstGames As ObjectModel.ObservableCollection(Of clsGameRec)
    Private lstPractices As ObjectModel.ObservableCollection(Of clsPracticeRec)
    ''' <summary>
    ''' Per-player goal and assist totals; for goals, the last entry's All_Break_Total is taken as
    ''' the team's total.
    ''' </summary>
    Private lstPlayerGoals As ObjectModel.ObservableCollection(Of clsPlayerGoalTotals)
    Private lstPlayerAssists As ObjectModel.ObservableCollection(Of clsPlayerGoalTotals)
    Private lstOpponentGoals As ObjectModel.ObservableCollection(Of clsPlayerGoalTotals)
    ''' <summary>
    ''' Per-break totals of a stored result field, bound when a stat other than Goals or Assists is
    ''' selected.
    ''' </summary>
    Private lstPlayerStats As New ObjectModel.ObservableCollection(Of clsFieldResultsRec)
    Private lstOpponentStats As New ObjectModel.ObservableCollection(Of clsFieldResultsRec)
    ''' <summary>
    ''' Seconds shown in the progress text; set to 1 when a load starts and increased once per timer
    ''' tick.
    ''' </summary>
    Private iSecsSinceRequest As Integer
    ''' <summary>
    ''' Dot suffix of the progress text, cycled by RetrievingTextUpdate and emptied when a load ends
    ''' so the next load starts again from one dot.
    ''' </summary>
    Private sRetrievingMsgDots As String = ""
    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a thread-pool thread, not the UI thread, which is why
    ''' its handler goes through the Dispatcher.
    ''' </summary>
    Private WithEvents tmrRetrieving As Timers.Timer
    ''' <summary>
    ''' Four independent workers. Each may only be started while it is not running, because
    ''' BackgroundWorker.RunWorkerAsync throws InvalidOperationException while IsBusy is True.
    ''' </summary>
    Private WithEvents bckgrndGetGames As New BackgroundWorker
    Private WithEvents bckgrndGetPractices As New BackgroundWorker
    Private WithEvents bckgrndGetPlyrStats As New BackgroundWorker
    Private WithEvents bckgrndGetOppStats As New BackgroundWorker
    ''' <summary>
    ''' Completion flags. Each worker's completed handler sets its own flag, and ProcessCompleted
    ''' finishes a load only when all four are True and then clears them. Callers that rerun only
    ''' some workers preset the other flags to True.
    ''' </summary>
    Private bGamesRetrieved As Boolean = False
    Private bPracticesRetrieved As Boolean = False
    Private bPlyrStatsRetrieved As Boolean = False
    Private bOppStatsRetrieved As Boolean = False
    ''' <summary>
    ''' Start time of the current load, used to report how long it took.
    ''' </summary>
    Private myTimeStart As DateTime
    Private myTimeSpan As TimeSpan
    Private fields As clsResultFields
    Private results As clsFieldResults
    ''' <summary>
    ''' Combo box sources: the stored result fields plus the Goals and Assists rows that
    ''' SetupFieldComboBoxes adds.
    ''' </summary>
    Private lstOurResultFields As New ObjectModel.ObservableCollection(Of clsResultFieldsRec)
    Private lstTheirResultFields As New ObjectModel.ObservableCollection(Of clsResultFieldsRec)
    ''' <summary>
    ''' Field_ID of the stat shown in each results grid. -1 is Goals and 0 is Assists (our side
    ''' only); these match the IDs of the rows added in SetupFieldComboBoxes, and the DoWork
    ''' handlers branch on them.
    ''' </summary>
    Private iOurStatField As Integer = -1
    Private iTheirStatField As Integer = -1
    ''' <summary>
    ''' False until the first full load finishes. The combo box handlers ignore selection changes
    ''' before then, so building the combos during startup does not start the stats workers early.
    ''' </summary>
    Private bWindowLoaded As Boolean = False
    ''' <summary>
    ''' Season goal totals from the last Goals load. They change only when Goals is the selected
    ''' stat, and ProcessCompleted shows them together with per-game averages.
    ''' </summary>
    Private iOurGoals As Integer = 0
    Private iTheirGoals As Integer = 0
    ''' <summary>
    ''' Result of CheckForKey; when False, the new-game button is disabled.
    ''' </summary>
    Private bMoreTrialRecords As Boolean
    ''' <summary>
    ''' Delegate types for Dispatcher.Invoke, so that worker and timer threads can run UI methods on
    ''' the UI thread. Each signature matches its target method; for example, SetWonLostCallback
    ''' carries the three result counts.
    ''' </summary>
    Delegate Sub SetupPlyrDataGridCallback()
    Delegate Sub SetupOppDataGridCallback(ByVal iSeasonID As Integer)
    Delegate Sub SetBindPlyrStatsCallback()
    Delegate Sub SetBindOppStatsCallback()
    Delegate Sub SetRetrievingMsgCallback()
    Delegate Sub SetPlyrGoalsCallback()
    Delegate Sub SetOppGoalsCallback()
    Delegate Sub SetBindGamesCallback()
    Delegate Sub SetBindPracticesCallback()
    Delegate Sub SetWonLostCallback(ByVal iWon As Integer, _
                                    ByVal iLost As Integer, _
                                    ByVal iTied As Integer)
    ''' <summary>
    ''' Order matters here. EnsureLatestDb runs before FillTeamSeasonMenu, the first step that reads
    ''' teams and seasons. The menu and combo boxes are filled before a season is chosen. The timer
    ''' is created before NewSeasonSelected starts it. Any failure is logged and shown to the user,
    ''' and the window stays open.
    ''' </summary>
    Private Sub wndMain_Loaded(ByVal sender As System.Object, _
                               ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            clsDbUpgrade.CreateDbIfMissing()
            Dim updDb As New clsDbUpgrade
            team = New clsTeams
            season = New clsSeasons
            games = New clsGames
            plan = New clsPracticePlan
            player = New clsPlayers
            goals = New clsGoals
            util = New clsUtilityLib
            notify = New clsNotify
            fields = New clsResultFields
            results = New clsFieldResults
            myTeam = New clsTeamRec
            mySeason = New clsSeasonRec
            tmrRetrieving = New Timers.Timer
            ' 1000 ms, so each tick adds one to the seconds-since-request counter.
            tmrRetrieving.Interval = 1000

            'This code is for the trial evaluation period only
            bMoreTrialRecords = CheckForKey()
            If Not bMoreTrialRecords Then
                'Stop the ability for the user to add new games
                'since further data cannot be saved
                cmdNewGame.IsEnabled = False
            End If
            'End trial evaluation code

            'Make sure latest version is applied before anything else
            updDb.EnsureLatestDb()
            FillTeamSeasonMenu()
            ' Attached to the routed Click event on the parent menu item, so clicks on any team or
            ' season entry generated beneath it bubble up to SeasonMenuItem_Click. Adding the
            ' handler once here also covers entries regenerated by later refills of the menu.
            mnuSeasonSel.AddHandler(MenuItem.ClickEvent, New RoutedEventHandler _
                                    (AddressOf SeasonMenuItem_Click))
            ' Built before any season is selected. The SelectedIndex changes it makes do not start
            ' workers, because bWindowLoaded is still False.
            SetupFieldComboBoxes()
            If lstTeams.Count > 0 Then
                ' The first team, so that Add Season adds to it while it has no season yet.
                myTeam = lstTeams(0)
                ' When the first team has no season, no workers are started; only the to-do hints
                ' are evaluated.
                If lstTeams(0).Seasons.Count > 0 Then
                    mySeason = lstTeams(0).Seasons(0)
                    NewSeasonSelected()
                Else
                    CheckForWhatsMissing()
                End If
            End If
        Catch ex As Exception
            ' The routine name is built as Class.Method->message. InsertError logs it, and its
            ' return value is passed on to the error notification.
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name() & "." & _
            MethodInfo.GetCurrentMethod().Name & "->" & ex.Message()
            notify.ErrorNotification("Could not load window.", sRoutine, _
                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when further records may be saved. A key file under util.ImageStore() is
    ''' compared with keyWindow.ValidKey. If the file is absent, the key dialog is shown and a
    ''' matching entry is written to the file. If it exists but differs, it is permanently deleted,
    ''' so the dialog appears again on the next start. When no valid key results, the answer comes
    ''' from keyWindow.AllowMoreTrialRecords.
    ''' </summary>
    Private Function CheckForKey() As Boolean
        Try
            Dim KeyEntered As Boolean = False
            Dim keyWindow As wndAddKey
            Dim bTrialVersion As Boolean = True
            ' Created even when it is not shown, because ValidKey and AllowMoreTrialRecords are
            ' read from it on every path.
            keyWindow = New wndAddKey
            If Not My.Computer.FileSystem.FileExists(util.ImageStore() & "LineupKeyFile") Then
                keyWindow.ShowDialog()
                If keyWindow.SelectedOK Then
                    If keyWindow.EnteredKey = keyWindow.ValidKey Then
                        ' Writes with append set to False, so the file holds exactly the entered
                        ' key, which is the whole text that the next start compares with ValidKey.
                        My.Computer.FileSystem.WriteAllText(util.ImageStore() & "LineupKeyFile", keyWindow.EnteredKey, False)
                        KeyEntered = True
                        notify.SuccessNotification("Valid Key Entered, Software is Enabled!", "Success")
                    Else
                        notify.WarningNotification("Invalid Key Entered", "Invalid Key")
                    End If
                End If
            Else
                If My.Computer.FileSystem.ReadAllText(util.ImageStore() & "LineupKeyFile") _
                        <> keyWindow.ValidKey Then
                    notify.WarningNotification("Invalid Key in file", "Invalid Key")
                    My.Computer.FileSystem.DeleteFile(util.ImageStore() & "LineupKeyFile", _
                        FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently, _
                        FileIO.UICancelOption.DoNothing)
                Else
                    KeyEntered = True
                End If
            End If
            ' A valid key, whether from the file or from the dialog, leaves bTrialVersion at True.
            If Not KeyEntered Then bTrialVersion = keyWindow.AllowMoreTrialRecords
            ' Close is called on every path, whether or not ShowDialog ran.
            keyWindow.Close()
            keyWindow = Nothing
            Return bTrialVersion
        Catch ex As Exception
            Throw New Exception("frmMain.CheckForKey->" & _
                                ex.Message(), ex)
        End Try
    End Function
    Private Sub CheckForWhatsMissing()
        Try
            Dim scheme As New clsSchemes
            Dim bMsgs As Boolean = False
            'There should be at least one team
            If lstTeams.Count = 0 Then
                txtAddTeam.Visibility = Visibility.Visible
                bMsgs = True
            Else
                'We have a team; a season with ID 0 is no season
                If mySeason.Season_ID = 0 Then
                    'There should be at least one season
                    txtAddSeason.Visibility = Visibility.Visible
                    txtAddScheme.Visibility = Visibility.Collapsed
                    txtAddPlayers.Visibility = Visibility.Collapsed
                    bMsgs = True
                Else
                    'We have a season
                    txtAddTeam.Visibility = Visibility.Collapsed
                    txtAddSeason.Visibility = Visibility.Collapsed
                    'There should be at least one scheme
                    If scheme.GetSchemeCountForSeason(mySeason.Season_ID) = 0 Then
                        txtAddScheme.Visibility = Visibility.Visible
                        bMsgs = True
                    Else
                        txtAddScheme.Visibility = Visibility.Collapsed
                    End If
                    If player.GetPlayersForSeasonID(mySeason.Season_ID, False).Count = 0 Then
                        'There should be at least one player
                        txtAddPlayers.Visibility = Visibility.Visible
                        bMsgs = True
                    Else
                        txtAddPlayers.Visibility = Visibility.Collapsed
                    End If
                End If
            End If
            If bMsgs Then
                'There is at least one issue to display
                ToDoGrid.Visibility = Visibility.Visible
            Else
                ToDoGrid.Visibility = Visibility.Collapsed
            End If
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & _
            "." & MethodInfo.GetCurrentMethod.Name & "->" & _
                     ex.Message(), ex)
        End Try
    End Sub
    ''' <summary>
    ''' Reloads lstTeams and rebinds the season menu. On an empty database it first creates a
    ''' default team and a season for it, so the window always has something to select. The
    ''' collection object is replaced on each call, so callers read lstTeams again afterwards.
    ''' </summary>
    Private Sub FillTeamSeasonMenu()
        Try
            Dim newTeam As clsTeamRec
            Dim newSeason As clsSeasonRec
            lstTeams = team.GetTeams()
            If lstTeams.Count = 0 Then
                'Add a default team
                newTeam = New clsTeamRec
                newTeam.Team_Name = "My Team"
                newTeam.Team_Description = "First Team"
                newTeam.Sort_Order = 1
                If team.AddTeam(newTeam, "") Then
                    'Now insert a default season for this team
                    newSeason = New clsSeasonRec
                    ' The name is the current year followed by " Season". Two breaks make the
                    ' stats grids label their columns as halves; 11 sets the players on the field.
                    newSeason.Season_Name = Now.Year & " Season"
                    newSeason.Season_Description = "First Season"
                    newSeason.Max_Players_On_Field = 11
                    newSeason.Number_Of_Breaks = 2
                    ' Team_ID is read from newTeam after AddTeam returns, so the season is linked
                    ' to whatever ID that call left on the record.
                    newSeason.Team_ID = newTeam.Team_ID 'Refers to team created above
                    ' The season is added only if the team insert reported success; in either case
                    ' the team list is read again below.
                    If season.AddSeason(newSeason, "") Then
                        notify.SuccessNotification("A new Team and Season have been created." _
                        & vbCrLf & "Please modify these items by selecting " _
                        & "'Teams...' and 'Seasons...' from the menu.", "Success")
                    End If
                End If
                lstTeams = team.GetTeams()
            End If
            mnuSeasonSel.DataContext = lstTeams
            ' A Binding with no path binds ItemsSource to the DataContext itself, which is the
            ' whole lstTeams collection. Each refill sets a fresh DataContext, so the menu
            ' regenerates its entries.
            Dim binding As New System.Windows.Data.Binding()
            mnuSeasonSel.SetBinding(MenuItem.ItemsSourceProperty, binding)
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & _
                   "." & MethodInfo.GetCurrentMethod.Name & "->" & _
                   ex.Message(), ex)
        End Try
    End Sub
    ''' <summary>
    ''' Enables or disables the menus, the header and the game, practice and stats panels together.
    ''' Loads call it with False so the user cannot pick another season or open a dialog that would
    ''' restart a worker that is still running. ProcessCompleted turns everything back on.
    ''' </summary>
    Private Sub EnableForm(ByVal bEnable As Boolean)
        Try
            mnuSeasonSel.IsEnabled = bEnable
            grpGames.IsEnabled = bEnable
            grpPractices.IsEnabled = bEnable
            grpStats.IsEnabled = bEnable
            HeaderGrid.IsEnabled = bEnable
            mnuMain.IsEnabled = bEnable
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & _
             "." & MethodInfo.GetCurrentMethod.Name & "->" & _
                     ex.Message(), ex)
        End Try
    End Sub
    ''' <summary>
    ''' Fills both stat-type combo boxes from the stored result fields and prepends extra rows:
    ''' Goals (Field_ID -1) at index 0 on both sides, and Assists (Field_ID 0) at index 1 on our
    ''' side only. SelectedValuePath makes SelectedValue the Field_ID, which the selection handlers
    ''' copy into iOurStatField and iTheirStatField. Both combos end on index 0, Goals.
    ''' </summary>
    Private Sub SetupFieldComboBoxes()
        Try
            ' Clearing the DataContext first empties the combo, so the later SelectedIndex = 0 is
            ' a real change that selects the new Goals row and raises SelectionChanged.
            cbOurStatTypes.DataContext = Nothing
            Dim goalRec As New clsResultFieldsRec
            With goalRec
                .Field_ID = -1
                .Field_Name = "Goals"
                .Is_Active = True
                .Track_For_Us = True
                .Track_For_Them = True
            End With
            Dim assistRec As New clsResultFieldsRec
            With assistRec
                .Field_ID = 0
                .Field_Name = "Assists"
                .Is_Active = True
                .Track_For_Us = True
                .Track_For_Them = False
            End With
            lstOurResultFields = fields.GetResultFields(True, True)
            lstOurResultFields.Insert(0, goalRec)
            lstOurResultFields.Insert(1, assistRec)
            cbOurStatTypes.DataContext = lstOurResultFields
            Dim bind As New System.Windows.Data.Binding()
            cbOurStatTypes.SetBinding(ComboBox.ItemsSourceProperty, bind)
            cbOurStatTypes.SelectedValuePath = "Field_ID"
            cbOurStatTypes.DisplayMemberPath = "Field_Name"
            cbOurStatTypes.SelectedIndex = 0

            cbTheirStatTypes.DataContext = Nothing
            lstTheirResultFields = fields.GetResultFields(False, True)
            ' The same goalRec object goes into both lists. The opponent list gets no Assists row,
            ' so the opponent worker only tells -1 apart from stored field IDs.
            lstTheirResultFields.Insert(0, goalRec)
            cbTheirStatTypes.DataContext = lstTheirResultFields
            bind = New System.Windows.Data.Binding()
            cbTheirStatTypes.SetBinding(ComboBox.ItemsSourceProperty, bind)
            cbTheirStatTypes.SelectedValuePath = "Field_ID"
            cbTheirStatTypes.DisplayMemberPath = "Field_Name"
            cbTheirStatTypes.SelectedIndex = 0
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & _
              "." & MethodInfo.GetCurrentMethod.Name & "->" & _
                      ex.Message(), ex)
        End Try
    End Sub
    ''' <summary>
    ''' Starts loading mySeason: disables the form, fills the header, starts the progress timer and
    ''' launches the workers. Each stats worker is started directly only when its combo is already
    ''' on Goals. Otherwise, resetting the combo to index 0 starts that worker through the selection
    ''' handler with the Goals ID, so each worker is launched once. The load finishes asynchronously
    ''' in ProcessCompleted.
    ''' </summary>
    Private Sub NewSeasonSelected()
        Try
            EnableForm(False)
            'Setup Header information
            lblSeasonHeader.Content = mySeason.Season_Name
            ' Team_Name is taken from the season record, so the header shows the team without
            ' waiting for the team lookup below.
            lblTeamHeader.Content = mySeason.Team_Name
            SetSeasonImageSource(util.ImageStore & mySeason.Season_Picture)
            txtSeasonDesc.Text = mySeason.Season_Description
            txtRetrieving.Visibility = Windows.Visibility.Visible
            txtSecsSinceReq.Visibility = Windows.Visibility.Visible
            tmrRetrieving.Start()
            ' Starts at 1 because the first tick, about a second later, displays this value before
            ' increasing it.
            iSecsSinceRequest = 1
            myTimeStart = New DateTime(Now.Ticks)
            ' The workers read mySeason from their own threads, so it must not change until the
            ' load finishes; disabling the season menu above guards against that.
            bckgrndGetGames.RunWorkerAsync()
            bckgrndGetPractices.RunWorkerAsync()
            If cbOurStatTypes.SelectedIndex = 0 Then
                bckgrndGetPlyrStats.RunWorkerAsync()
            Else
                cbOurStatTypes.SelectedIndex = 0
            End If
            If cbTheirStatTypes.SelectedIndex = 0 Then
                'The selected field id / stat will get retr when field id is changed
                bckgrndGetOppStats.RunWorkerAsync()
            Else
                cbTheirStatTypes.SelectedIndex = 0
            End If
            ' myTeam follows the season's team, so team-level dialogs opened later act on the team
            ' of the season being shown.
            myTeam = team.GetTeam(mySeason.Team_ID)
            CheckForWhatsMissing()
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & _
                                    "." & MethodInfo.GetCurrentMethod.Name & "->" & _
                                            ex.Message(), ex)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the season picture decoded at 200 pixels wide, or the embedded soccer-ball image when
    ''' the season has no picture. The file is read into a MemoryStream and closed at once, so the
    ''' bitmap does not keep the image file open. Any failure, such as a missing file, is discarded
    ''' and leaves the image blank, because Source was cleared first.
    ''' </summary>
    Private Sub SetSeasonImageSource(ByVal sImagePath As String)
        Try
            Dim bi As New BitmapImage
            imgSeason.Source = Nothing
            ' Decides on mySeason.Season_Picture, while the path to read comes from the caller,
            ' which builds it from util.ImageStore and that same picture name.
            If mySeason.Season_Picture <> "" Then
                Dim fs As New FileStream(sImagePath, FileMode.Open, FileAccess.Read)
                Dim bytes(fs.Length) As Byte
                fs.Read(bytes, 0, bytes.Length)
                fs.Close()
                Dim ms As New MemoryStream(bytes)
                bi.BeginInit()
                bi.StreamSource = ms
                ' DecodePixelWidth decodes straight to 200 px wide, keeping the aspect ratio,
                ' instead of holding the full-size image in memory.
                bi.DecodePixelWidth = 200
                bi.EndInit()
                imgSeason.Source = bi
                fs = Nothing
                bi = Nothing
                ms = Nothing
            Else
                With bi
                    .BeginInit()
                    ' Pack URI of an image resource compiled into the SoccerManager assembly.
                    .UriSource = New Uri("pack://application:,,,/SoccerManager;component/Resources/soccer-ball-large.jpg")
                    .DecodePixelWidth = 200
                    .EndInit()
                End With
                imgSeason.Source = bi
            End If
            bi = Nothing
        Catch ex As Exception
            ex = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Runs on a worker thread: fetches the season's games, binds them through the grid's
    ''' Dispatcher, then counts results. Dispatcher.Invoke is synchronous, so the grid is bound to
    ''' the list just fetched before counting starts. Ties are found by subtraction: 10 games with 6
    ''' wins and 3 losses give 1 tie.
    ''' </summary>
    Private Sub bckgrndGetGames_DoWork(ByVal sender As System.Object, _
                                       ByVal e As System.ComponentModel.DoWorkEventArgs) _
                                                Handles bckgrndGetGames.DoWork
        Dim iWon As Integer = 0
        Dim iLost As Integer = 0
        Dim iTied As Integer = 0
        Dim bindGamesDelegate As New SetBindGamesCallback(AddressOf BindGamesToDataGrid)
        ' There is no Try here on purpose: an exception ends the run and reaches
        ' RunWorkerCompleted as e.Error, where it is reported.
        lstGames = games.GetGamesForSeason(mySeason.Season_ID)
        dgGames.Dispatcher.Invoke(bindGamesDelegate)
        iWon = (From myResults As clsGameRec In lstGames Where myResults.Our_Goals > myResults.Their_Goals Select myResults).Count
        iLost = (From myResults As clsGameRec In lstGames Where myResults.Our_Goals < myResults.Their_Goals Select myResults).Count
        iTied = lstGames.Count - iWon - iLost
        Dim myWonLostCallback As New SetWonLostCallback(AddressOf SetWonLostText)
        ' The counts are passed as arguments rather than through fields, so the UI thread shows
        ' this run's values.
        lblWon.Dispatcher.Invoke(myWonLostCallback, iWon, iLost, iTied)
    End Sub
    ''' <summary>
    ''' Must run on the UI thread; the games worker reaches it through SetWonLostCallback.
    ''' </summary>
    Private Sub SetWonLostText(ByVal iWon As Integer, ByVal iLost As Integer, ByVal iTied As Integer)
        lblWon.Content = iWon
        lblLost.Content = iLost
        lblTied.Content = iTied
    End Sub
    ''' <summary>
    ''' Raised on the UI thread after DoWork ends. An error is reported, but the flag is still set,
    ''' so a failed fetch does not leave the form disabled.
    ''' </summary>
    Private Sub bckgrndGetGames_RunWorkerCompleted(ByVal sender As System.Object, _
                                                   ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) _
                                                          Handles bckgrndGetGames.RunWorkerCompleted
        Try
            If Not e.Error Is Nothing Then
                'An error occurred while executing the background worker's methode
                'Log the error and redisplay the form
                Dim objError As New clsErrorHandler

                notify.ErrorNotification("Error retrieving games.", e.Error.Message _
                                          , objError.InsertError(e.Error.Message), "Program Error")
            End If
            bGamesRetrieved = True
            ProcessCompleted()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Error retrieving games.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Setting DataContext to Nothing first makes the new list a definite change; the path-less
    ''' Binding then takes the DataContext itself as ItemsSource. Every grid binding method in this
    ''' window uses the same pattern.
    ''' </summary>
    Private Sub BindGamesToDataGrid()
        Dim binding As New System.Windows.Data.Binding()
        dgGames.DataContext = Nothing
        dgGames.DataContext = lstGames
        dgGames.SetBinding(DataGrid.ItemsSourceProperty, binding)
    End Sub
    ''' <summary>
    ''' Same pattern as the games worker, without result counting; errors reach the completed
    ''' handler as e.Error.
    ''' </summary>
    Private Sub bckgrndGetPractices_DoWork(ByVal sender As System.Object, _
                                       ByVal e As System.ComponentModel.DoWorkEventArgs) _
                                                Handles bckgrndGetPractices.DoWork
        Dim bindPracticesDelegate As New SetBindPracticesCallback(AddressOf BindPracticesToDataGrid)
        lstPractices = plan.GetPracticesForSeason(mySeason.Season_ID, False)
        dgPractices.Dispatcher.Invoke(bindPracticesDelegate)
    End Sub
    ''' <summary>
    ''' Like the games handler, it reports any error and still sets its flag so the load can finish.
    ''' </summary>
    Private Sub bckgrndGetPractices_RunWorkerCompleted(ByVal sender As System.Object, _
                                                   ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) _
                                                          Handles bckgrndGetPractices.RunWorkerCompleted
        Try
            If Not e.Error Is Nothing Then
                'An error occurred while executing the background worker's methode
                'Log the error and redisplay the form
                Dim objError As New clsErrorHandler

                notify.ErrorNotification("Error retrieving practices.", e.Error.Message _
                                          , objError.InsertError(e.Error.Message), "Program Error")
            End If
            bPracticesRetrieved = True
            ProcessCompleted()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Error retrieving practices.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    Private Sub BindPracticesToDataGrid()
        Dim binding As New System.Windows.Data.Binding()
        dgPractices.DataContext = Nothing
        dgPractices.DataContext = lstPractices
        dgPractices.SetBinding(DataGrid.ItemsSourceProperty, binding)
    End Sub
    ''' <summary>
    ''' Loads our side's stat for iOurStatField on a worker thread. The field ID is saved in
    ''' e.Result before fetching, so the completed handler can tell whether the user chose another
    ''' stat during the run. The grid columns are rebuilt first. Then -1 loads goals (and updates
    ''' iOurGoals), 0 loads assists, and any other ID loads that stored result field.
    ''' </summary>
    Private Sub bckgrndGetStats_DoWork(ByVal sender As System.Object, _
                                   ByVal e As System.ComponentModel.DoWorkEventArgs) _
                                        Handles bckgrndGetPlyrStats.DoWork
        Dim setupPlyrGridDel As New SetupPlyrDataGridCallback(AddressOf SetupPlyrDataGrid)
        e.Result = iOurStatField
        dgPlyrResults.Dispatcher.Invoke(setupPlyrGridDel)
        If iOurStatField = -1 Then
            'No results to display yet, GetResultsForSeasonAndFieldID will return nothing
            Dim bindPlyrStatsDel As New SetBindPlyrStatsCallback(AddressOf BindPlyrGoalsToDataGrid)
            lstPlayerGoals = goals.GetGoalsForSeason(mySeason.Season_ID, True)
            ' The last entry of the goals list is taken as the team total that ProcessCompleted
            ' later shows in lblGoalsFor.
            iOurGoals = lstPlayerGoals(lstPlayerGoals.Count - 1).All_Break_Total
            dgPlyrResults.Dispatcher.Invoke(bindPlyrStatsDel)
        ElseIf iOurStatField = 0 Then
            Dim bindPlyrAssistsDel As New SetBindPlyrStatsCallback(AddressOf BindPlyrAssistsToDataGrid)
            lstPlayerAssists = goals.GetAssistsForSeason(mySeason.Season_ID, True)
            dgPlyrResults.Dispatcher.Invoke(bindPlyrAssistsDel)
        Else
            Dim bindPlyrStatsDel As New SetBindPlyrStatsCallback(AddressOf BindPlyrStatsToDataGrid)
            ' True here and False in the opponent worker, matching GetGoalsForSeason's use of True
            ' for our players and False for opponents.
            lstPlayerStats = results.GetResultsForSeasonAndFieldID(mySeason.Season_ID, iOurStatField, True)
            dgPlyrResults.Dispatcher.Invoke(bindPlyrStatsDel)
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the player results columns on the UI thread: a hidden Player_ID, Player Name, one
    ''' column per game break and a styled Total. With Number_Of_Breaks = 2 the break columns read
    ''' "Half 1" and "Half 2". With 4 they read "Quarter 1" to "Quarter 4", bound to Break_1_Total
    ''' through Break_4_Total. The goal, assist and stats records must all expose properties with
    ''' these names.
    ''' </summary>
    Private Sub SetupPlyrDataGrid()
        Dim newColumn As DataGridTextColumn
        Dim QuarterOrHalfText As String = "Quarter "
        dgPlyrResults.Columns.Clear()
        'First add the ID column, not viewable, but is useful as a bookmark
        newColumn = New DataGridTextColumn
        newColumn.Header = "Player_ID"
        newColumn.Binding = New System.Windows.Data.Binding("Player_ID")
        newColumn.Visibility = Windows.Visibility.Hidden
        dgPlyrResults.Columns.Add(newColumn)
        'Now add the player name column
        newColumn = New DataGridTextColumn
        newColumn.Header = "Player Name"
        newColumn.Binding = New System.Windows.Data.Binding("Player_Name")
        dgPlyrResults.Columns.Add(newColumn)
        'Will we call it Halves or Quarters?
        If mySeason.Number_Of_Breaks = 2 Then QuarterOrHalfText = "Half "
        'Now add the detail game break columns
        For iQuarter As Integer = 1 To mySeason.Number_Of_Breaks
            newColumn = New DataGridTextColumn
            newColumn.Header = QuarterOrHalfText & iQuarter
            newColumn.Binding = New System.Windows.Data.Binding("Break_" & iQuarter & "_Total")
            dgPlyrResults.Columns.Add(newColumn)
        Next
        'Finally add the season total columns
        newColumn = New DataGridTextColumn
        newColumn.Header = "Total"
        newColumn.Binding = New System.Windows.Data.Binding("All_Break_Total")
        ' FindResource throws if StatTotalsStyle cannot be found, so that style must stay defined
        ' in the window's resources.
        newColumn.CellStyle = Me.FindResource("StatTotalsStyle")
        dgPlyrResults.Columns.Add(newColumn)
    End Sub
    ''' <summary>
    ''' Average goals per game is iOurGoals divided by the number of games, formatted with one
    ''' decimal: 17 goals in 6 games gives 2.833, shown as 2.8. With no games loaded, the average
    ''' shows 0 and no division is done.
    ''' </summary>
    Private Sub SetPlyrGoalCountText()
        Try
            lblGoalsFor.Content = iOurGoals
            If lstGames IsNot Nothing AndAlso lstGames.Count > 0 Then
                lblAvgGoalsFor.Content = Format((iOurGoals / lstGames.Count), "##.#")
            Else
                lblAvgGoalsFor.Content = 0
            End If
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name() _
                            & "." & MethodInfo.GetCurrentMethod.Name() & "->" _
                            & ex.Message(), ex)
        End Try
    End Sub
    ''' <summary>
    ''' If the stat selected now differs from the one this run loaded (e.Result), the worker is
    ''' restarted for the new choice and the flag stays False. For example, a run starts for Goals
    ''' (-1) and the user picks Assists (0) meanwhile; on completion -1 &lt;&gt; 0, so Assists is
    ''' loaded next. No rerun happens after an error.
    ''' </summary>
    Private Sub bckgrndGetStats_RunWorkerCompleted(ByVal sender As System.Object, _
                                                   ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) _
                                                          Handles bckgrndGetPlyrStats.RunWorkerCompleted
        Try
            If Not e.Error Is Nothing Then
                'An error occurred while executing the background worker's methode
                'Log the error and redisplay the form
                Dim objError As New clsErrorHandler

                notify.ErrorNotification("Error retrieving player stats.", e.Error.Message _
                                          , objError.InsertError(e.Error.Message), "Program Error")
            End If
            If e.Error Is Nothing AndAlso CInt(e.Result) <> iOurStatField Then
                ' IsBusy is already False when RunWorkerCompleted is raised, so RunWorkerAsync may
                ' be called from here.
                bckgrndGetPlyrStats.RunWorkerAsync()
            Else
                bPlyrStatsRetrieved = True
                ProcessCompleted()
            End If
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Error retrieving player stats.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    Private Sub BindPlyrGoalsToDataGrid()
        Dim binding As New System.Windows.Data.Binding()
        dgPlyrResults.DataContext = Nothing
        dgPlyrResults.DataContext = lstPlayerGoals
        dgPlyrResults.SetBinding(DataGrid.ItemsSourceProperty, binding)
    End Sub
    ''' <summary>
    ''' Assists use the same record type as goals, so the columns built by SetupPlyrDataGrid fit
    ''' both lists.
    ''' </summary>
    Private Sub BindPlyrAssistsToDataGrid()
        Dim binding As New System.Windows.Data.Binding()
        dgPlyrResults.DataContext = Nothing
        dgPlyrResults.DataContext = lstPlayerAssists
        dgPlyrResults.SetBinding(DataGrid.ItemsSourceProperty, binding)
    End Sub
    Private Sub BindPlyrStatsToDataGrid()
        Dim binding As New System.Windows.Data.Binding()
        dgPlyrResults.DataContext = Nothing
        dgPlyrResults.DataContext = lstPlayerStats
        dgPlyrResults.SetBinding(DataGrid.ItemsSourceProperty, binding)
    End Sub
    ''' <summary>
    ''' Opponent counterpart of the player stats worker. It rebuilds the opponent grid, then loads
    ''' either opponent goals (-1, which also updates iTheirGoals from the last entry) or the
    ''' opponent results of a stored field. There is no Assists branch because the opponent combo
    ''' has no Assists row.
    ''' </summary>
    Private Sub bckgrndGetOppStats_DoWork(ByVal sender As System.Object, _
                                   ByVal e As System.ComponentModel.DoWorkEventArgs) _
                                        Handles bckgrndGetOppStats.DoWork
        Dim setupOppGridDel As New SetupOppDataGridCallback(AddressOf SetupOppDataGrid)
        e.Result = iTheirStatField
        ' The season ID is passed as the delegate's argument, matching SetupOppDataGridCallback.
        dgOppResults.Dispatcher.Invoke(setupOppGridDel, mySeason.Season_ID)
        If iTheirStatField = -1 Then
            Dim bindOppStatsDel As New SetBindOppStatsCallback(AddressOf BindOppGoalsToDataGrid)
            lstOpponentGoals = goals.GetGoalsForSeason(mySeason.Season_ID, False)
            iTheirGoals = lstOpponentGoals(lstOpponentGoals.Count - 1).All_Break_Total
            dgOppResults.Dispatcher.Invoke(bindOppStatsDel)
        Else
            Dim bindOppStatsDel As New SetBindOppStatsCallback(AddressOf BindOppStatsToDataGrid)
            lstOpponentStats = results.GetResultsForSeasonAndFieldID(mySeason.Season_ID, iTheirStatField, False)
            dgOppResults.Dispatcher.Invoke(bindOppStatsDel)
        End If
    End Sub
    ''' <summary>
    ''' Same break and Total columns as the player grid, labelled halves or quarters by the same
    ''' rule, but without the player ID and name columns.
    ''' </summary>
    Private Sub SetupOppDataGrid(ByVal iSeasonID As Integer)
        Dim newColumn As DataGridTextColumn
        Dim QuarterOrHalfText As String = "Quarter "
        dgOppResults.Columns.Clear()
        'Will we call it Halves or Quarters?
        If mySeason.Number_Of_Breaks = 2 Then QuarterOrHalfText = "Half "
        'Now add the detail game break columns
        For iQuarter As Integer = 1 To mySeason.Number_Of_Breaks
            newColumn = New DataGridTextColumn
            newColumn.Header = QuarterOrHalfText & iQuarter
            newColumn.Binding = New System.Windows.Data.Binding("Break_" & iQuarter & "_Total")
            dgOppResults.Columns.Add(newColumn)
        Next
        'Finally add the season total columns
        newColumn = New DataGridTextColumn
        newColumn.Header = "Total"
        newColumn.Binding = New System.Windows.Data.Binding("All_Break_Total")
        newColumn.CellStyle = Me.FindResource("StatTotalsStyle")
        dgOppResults.Columns.Add(newColumn)
    End Sub
    Private Sub BindOppGoalsToDataGrid()
        Dim binding As New System.Windows.Data.Binding()
        dgOppResults.DataContext = Nothing
        dgOppResults.DataContext = lstOpponentGoals
        dgOppResults.SetBinding(DataGrid.ItemsSourceProperty, binding)
    End Sub
    Private Sub BindOppStatsToDataGrid()
        Dim binding As New System.Windows.Data.Binding()
        dgOppResults.DataContext = Nothing
        dgOppResults.DataContext = lstOpponentStats
        dgOppResults.SetBinding(DataGrid.ItemsSourceProperty, binding)
    End Sub
    ''' <summary>
    ''' Copies the chosen Field_ID and starts the player stats worker once the window is loaded.
    ''' Like every event handler here, it reports errors itself, while the helpers it calls rethrow
    ''' with a Class.Method-&gt; prefix, so a failure in a helper reaches the user with its call
    ''' path.
    ''' </summary>
    Private Sub cbOurStatTypes_SelectionChanged(ByVal sender As System.Object, _
                                                ByVal e As System.Windows.Controls.SelectionChangedEventArgs)

        Try
            If bWindowLoaded AndAlso cbOurStatTypes.SelectedValue IsNot Nothing Then
                ' SelectedValue is the Field_ID of the chosen row (SelectedValuePath). While the
                ' list is being rebuilt it can be Nothing, and that interim value is skipped. A
                ' change made while the worker is busy is loaded when that run completes.
                iOurStatField = cbOurStatTypes.SelectedValue
                If Not bckgrndGetPlyrStats.IsBusy Then
                    bckgrndGetPlyrStats.RunWorkerAsync()
                End If
            End If
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not change selection." _
                              , sRoutine, objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Opponent counterpart of cbOurStatTypes_SelectionChanged, with the same load and busy rules.
    ''' </summary>
    Private Sub cbTheirStatTypes_SelectionChanged(ByVal sender As System.Object, _
                                                  ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            If bWindowLoaded AndAlso cbTheirStatTypes.SelectedValue IsNot Nothing Then
                ' SelectedValue is the chosen Field_ID. A change made while the opponent worker is
                ' busy is loaded when that run completes.
                iTheirStatField = cbTheirStatTypes.SelectedValue
                If Not bckgrndGetOppStats.IsBusy Then
                    bckgrndGetOppStats.RunWorkerAsync()
                End If
            End If
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not change selection." _
                              , sRoutine, objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Mirror of SetPlyrGoalCountText for goals conceded: 9 goals against over 6 games shows 1.5.
    ''' </summary>
    Private Sub SetOppGoalCountText()
        Try
            lblGoalsAgainst.Content = iTheirGoals
            If lstGames IsNot Nothing AndAlso lstGames.Count > 0 Then
                lblAvgGoalsAgainst.Content = Format((iTheirGoals / lstGames.Count), "##.#")
            Else
                lblAvgGoalsAgainst.Content = 0
            End If
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name() _
                            & "." & MethodInfo.GetCurrentMethod.Name() & "->" _
                            & ex.Message(), ex)
        End Try
    End Sub
    ''' <summary>
    ''' Same rerun rule as the player stats worker, comparing the ID loaded (e.Result) with the
    ''' current iTheirStatField.
    ''' </summary>
    Private Sub bckgrndGetOppStats_RunWorkerCompleted(ByVal sender As System.Object, _
                                                   ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) _
                                                          Handles bckgrndGetOppStats.RunWorkerCompleted
        Try
            If Not e.Error Is Nothing Then
                'An error occurred while executing the background worker's methode
                'Log the error and redisplay the form
                Dim objError As New clsErrorHandler

                notify.ErrorNotification("Error retrieving opponent stats.", e.Error.Message _
                                          , objError.InsertError(e.Error.Message), "Program Error")
            End If
            If e.Error Is Nothing AndAlso CInt(e.Result) <> iTheirStatField Then
                bckgrndGetOppStats.RunWorkerAsync()
            Else
                bOppStatsRetrieved = True
                ProcessCompleted()
            End If
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Error retrieving opponent stats.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Runs on a thread-pool thread every second while the timer is on. The text update is
    ''' marshalled to the UI thread, and the counter is increased afterwards, so each tick shows the
    ''' value set by the previous one. Exceptions are discarded, and the next tick simply tries
    ''' again.
    ''' </summary>
    Private Sub tmrRetrieving_Elapsed(ByVal sender As System.Object, _
                                      ByVal e As System.Timers.ElapsedEventArgs) _
                                            Handles tmrRetrieving.Elapsed
        Try
            Dim retrievingTextUpdateDel As New SetRetrievingMsgCallback(AddressOf RetrievingTextUpdate)
            txtRetrieving.Dispatcher.Invoke(retrievingTextUpdateDel)
            iSecsSinceRequest += 1
        Catch ex As Exception
            ex = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Cycles the suffix one, two, three dots and back to one ('.  ', '.. ', '...'), padded to
    ''' three characters so the text keeps the same width. The empty starting value falls into Case
    ''' Else and becomes one dot.
    ''' </summary>
    Private Sub RetrievingTextUpdate()
        Try
            Select Case sRetrievingMsgDots
                Case ".  "
                    sRetrievingMsgDots = ".. "
                Case ".. "
                    sRetrievingMsgDots = "..."
                Case Else
                    sRetrievingMsgDots = ".  "
            End Select
            txtRetrieving.Text = "Retrieving LFAD" & sRetrievingMsgDots
            txtSecsSinceReq.Text = "(" & iSecsSinceRequest & " seconds since request)"
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & _
              "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message(), ex)
        End Try
    End Sub
    ''' <summary>
    ''' Called by every completed handler, but does nothing until all four flags are True. It then
    ''' ends the load: hides the progress text, stops the timer, reports the elapsed time, clears
    ''' the flags for the next load, shows goal totals and averages, and re-enables the form. The
    ''' first time it finishes, it sets bWindowLoaded, which lets the combo box handlers start stats
    ''' workers from then on.
    ''' </summary>
    Private Sub ProcessCompleted()
        Try
            Dim sRetrievingDuration As String = ""
            If bGamesRetrieved And _
               bPracticesRetrieved And _
               bPlyrStatsRetrieved And _
               bOppStatsRetrieved Then
                myTimeSpan = New TimeSpan(Now.Ticks - myTimeStart.Ticks)
                txtRetrieving.Visibility = Windows.Visibility.Collapsed
                txtSecsSinceReq.Visibility = Windows.Visibility.Collapsed
                tmrRetrieving.Stop()
                sRetrievingMsgDots = ""
                txtRetrieving.Text = ""
                txtSecsSinceReq.Text = ""
                ' Seconds is only the seconds component of the span: a 2.3 s load reports "2 sec",
                ' and a load under one second reports its milliseconds instead, e.g. "400 ms".
                sRetrievingDuration = "Season Retrieved (" _
                    & IIf(myTimeSpan.Seconds > 0, myTimeSpan.Seconds & " sec)", _
                          myTimeSpan.Milliseconds & " ms)")
                DisplayMsg(sRetrievingDuration, True)
                bPlyrStatsRetrieved = False
                bOppStatsRetrieved = False
                bGamesRetrieved = False
                bPracticesRetrieved = False
                ' The goal labels are set only now, after every worker has finished, so the
                ' averages use this load's lstGames.
                SetPlyrGoalCountText()
                SetOppGoalCountText()
                EnableForm(True)
                If Not bWindowLoaded Then bWindowLoaded = True
            End If
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name() _
            & "." & MethodInfo.GetCurrentMethod.Name() & "->" _
            & ex.Message(), ex)
        End Try
    End Sub
    ''' <summary>
    ''' Shows a timestamped message in the status bar and applies the success or error style. IIf
    ''' evaluates both FindResource calls before choosing, so both styles must be findable even
    ''' though only one is used.
    ''' </summary>
    Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)
        Try
            lblActivityMsg.Content = util.AddTimeToMsg(sMsg)
            statMsgs.Style = IIf(bIsSuccessMsg, Me.FindResource("ActivityMsgSuccess"), _
                                                Me.FindResource("ActivityMsgError"))
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name() _
            & "." & MethodInfo.GetCurrentMethod.Name() & "->" _
            & ex.Message(), ex)
        End Try
    End Sub
    ''' <summary>
    ''' Handles clicks bubbling from any item under mnuSeasonSel. For items generated from the bound
    ''' collection, Header holds the data item, so only entries whose Header has the same type as
    ''' mySeason switch the season; other entries, such as teams, are ignored.
    ''' </summary>
    Private Sub SeasonMenuItem_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim selectedItem As MenuItem = CType(e.OriginalSource, MenuItem)
            If selectedItem.Header.GetType Is mySeason.GetType Then
                mySeason = selectedItem.Header
                NewSeasonSelected()
            End If
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Error selecting season.", sRoutine, objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Shares EditSeason with mnuSeason_Click. Errors rethrown by EditSeason are logged and shown
    ''' here.
    ''' </summary>
    Private Sub cmdEditSeason_Click(ByVal sender As System.Object, _
                                ByVal e As System.Windows.RoutedEventArgs)
        Try
            EditSeason()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Opens the season editor for mySeason when a real season (ID &gt; 0) is selected. After a
    ''' save, the menu is rebuilt and the season reloaded, so the header, picture and stats reflect
    ''' the edits.
    ''' </summary>
    Private Sub EditSeason()
        Try
            Dim addSeasonWindow As wndAddSeason

            If mySeason.Season_ID > 0 Then
                addSeasonWindow = New wndAddSeason
                addSeasonWindow.Season_Record = mySeason
                addSeasonWindow.ShowDialog()
                If addSeasonWindow.Season_Saved Then
                    FillTeamSeasonMenu()
                    ' A deleted season is no longer in the menu: the menu's first season is shown
                    ' instead, or, with none left, an empty season (ID 0) of the same team.
                    If Not lstTeams.Any(Function(t) t.Seasons.Any(Function(s) s.Season_ID = mySeason.Season_ID)) Then _
                        mySeason = If(lstTeams.SelectMany(Function(t) t.Seasons).FirstOrDefault(),
                                      New clsSeasonRec With {.Team_ID = mySeason.Team_ID, .Team_Name = mySeason.Team_Name})
                    NewSeasonSelected()
                End If
                addSeasonWindow = Nothing
            Else
                notify.WarningNotification("No Season Selected.", "Missing Data Values")
            End If
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & _
              "." & MethodInfo.GetCurrentMethod.Name & "->" _
              & ex.Message(), ex)
        End Try
    End Sub

    ''' <summary>
    ''' The button and mnuAddSeason_Click below both go through AddSeason, so both behave the same.
    ''' </summary>
    Private Sub cmdAddSeason_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            AddSeason()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    Private Sub mnuAddSeason_Click(ByVal sender As System.Object, _
                               ByVal e As System.Windows.RoutedEventArgs)
        Try
            AddSeason()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Opens the season editor for a new season of myTeam. After a save, only the menu and the
    ''' to-do hints are refreshed; the season on screen stays the same until the user picks the new
    ''' one from the menu.
    ''' </summary>
    Private Sub AddSeason()
        Try
            Dim addSeasonWindow As New wndAddSeason
            addSeasonWindow.Team_Record = myTeam
            addSeasonWindow.ShowDialog()
            If addSeasonWindow.Season_Saved Then
                FillTeamSeasonMenu()
                CheckForWhatsMissing()
            End If
            addSeasonWindow = Nothing
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & _
                    "." & MethodInfo.GetCurrentMethod.Name & "->" _
                    & ex.Message(), ex)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the popup for the selected game row; dgGames_SelectionChanged keeps the popup in step
    ''' with the selection while it stays open.
    ''' </summary>
    Private Sub cmdGameDetails_Click(ByVal sender As System.Object, _
                        ByVal e As System.Windows.RoutedEventArgs)
        Try
            myGameDetail.GameRec = dgGames.SelectedItem
            myGameDetail.OpenPopup()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open game details.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    Private Sub cmdPracticeDetails_Click(ByVal sender As System.Object, _
                        ByVal e As System.Windows.RoutedEventArgs)
        Try
            OpenPracticeDetailPopup()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open practice details.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Refreshes the practice popup with the newly selected row only when the popup is already
    ''' open, so selecting rows never opens it on its own.
    ''' </summary>
    Private Sub dgPractices_SelectionChanged(ByVal sender As Object, _
                                         ByVal e As System.Windows.Controls.SelectionChangedEventArgs) _
                                         Handles dgPractices.SelectionChanged
        Try
            If myPracticeDetail.PracticeDetailPopup.IsOpen = True Then
                OpenPracticeDetailPopup()
            End If
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open practice detail.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Shared by the details button and the selection handler, so both fill the popup the same way;
    ''' errors are rethrown to whichever caller reports them.
    ''' </summary>
    Private Sub OpenPracticeDetailPopup()
        Try
            myPracticeDetail.PracticeRec = dgPractices.SelectedItem
            myPracticeDetail.OpenPopup()
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & _
                    "." & MethodInfo.GetCurrentMethod.Name & "->" _
                    & ex.Message(), ex)
        End Try
    End Sub
    ''' <summary>
    ''' Same rule as for practices: the game popup follows the selection only while it is open.
    ''' </summary>
    Private Sub dgGames_SelectionChanged(ByVal sender As Object, _
                                         ByVal e As System.Windows.Controls.SelectionChangedEventArgs) _
                                         Handles dgGames.SelectionChanged
        Try
            If myGameDetail.GameDetailPopup.IsOpen = True Then
                OpenGameDetailPopup()
            End If
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open game detail.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    Private Sub OpenGameDetailPopup()
        Try
            myGameDetail.GameRec = dgGames.SelectedItem
            myGameDetail.OpenPopup()
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & _
                    "." & MethodInfo.GetCurrentMethod.Name & "->" _
                    & ex.Message(), ex)
        End Try
    End Sub
    ''' <summary>
    ''' Opened modeless with Show, so the main window stays usable while the calendar is open; the
    ''' calendar receives only the current team's ID.
    ''' </summary>
    Private Sub mnuCalendar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim calendarWindow As New wndCalendar
            calendarWindow.Team_ID = myTeam.Team_ID
            calendarWindow.Show()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open calendar.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    Private Sub mnuTeam_Click(ByVal sender As System.Object, _
                              ByVal e As System.Windows.RoutedEventArgs)
        Try
            OpenTeamsWindow()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open teams window.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    Private Sub hyperAddTeam_RequestNavigate(ByVal sender As System.Object, _
                                   ByVal e As System.Windows.Navigation.RequestNavigateEventArgs)
        Try
            OpenTeamsWindow()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open teams window.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' After a team save, the menu is rebuilt and the first team's first season, if any, is loaded.
    ''' The to-do hints are refreshed whether or not anything was saved, since a team may now exist
    ''' where none did.
    ''' </summary>
    Private Sub OpenTeamsWindow()
        Try
            Dim teamWindow As wndAddTeam
            teamWindow = New wndAddTeam
            teamWindow.ShowDialog()
            If teamWindow.Team_Saved Then
                FillTeamSeasonMenu()
                If lstTeams.Count > 0 Then
                    If lstTeams(0).Seasons.Count > 0 Then
                        mySeason = lstTeams(0).Seasons(0)
                        NewSeasonSelected()
                    End If
                End If
            End If
            teamWindow = Nothing
            CheckForWhatsMissing()
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & _
                    "." & MethodInfo.GetCurrentMethod.Name & "->" _
                    & ex.Message(), ex)
        End Try
    End Sub
    Private Sub mnuPlayers_Click(ByVal sender As System.Object, _
                                 ByVal e As System.Windows.RoutedEventArgs)
        Try
            OpenPlayersWindow()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open players window.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    Private Sub hyperAddPlayers_RequestNavigate(ByVal sender As System.Object, _
                                 ByVal e As System.Windows.Navigation.RequestNavigateEventArgs)
        Try
            OpenPlayersWindow()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open players window.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Needs a real season. A saved player change reruns only our stats worker; games, practices
    ''' and opponent stats keep their current data.
    ''' </summary>
    Private Sub OpenPlayersWindow()
        Try
            Dim playerWindow As wndPlayers2
            If mySeason.Season_ID > 0 Then
                playerWindow = New wndPlayers2
                playerWindow.SeasonRec = mySeason
                playerWindow.ShowDialog()
                If playerWindow.Player_Saved Then
                    bckgrndGetPlyrStats.RunWorkerAsync()
                End If
                CheckForWhatsMissing()
                playerWindow = Nothing
            Else
                notify.WarningNotification("No Season Selected", "Missing Data Values")
            End If
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & _
                    "." & MethodInfo.GetCurrentMethod.Name & "->" _
                    & ex.Message(), ex)
        End Try
    End Sub
    ''' <summary>
    ''' Edits the current season when one exists; otherwise falls back to adding one for myTeam.
    ''' </summary>
    Private Sub mnuSeason_Click(ByVal sender As System.Object, _
                                ByVal e As System.Windows.RoutedEventArgs)
        Try
            If mySeason.Season_ID > 0 Then
                EditSeason()
            Else
                AddSeason()
            End If
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open seasons window.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    Private Sub hyperAddSeason_RequestNavigate(ByVal sender As System.Object, _
                        ByVal e As System.Windows.Navigation.RequestNavigateEventArgs)
        Try
            AddSeason()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open seasons window.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' ShowDialog returns a nullable Boolean, and only an explicit True rebuilds the menu. The copy
    ''' is not selected automatically.
    ''' </summary>
    Private Sub mnuCopySeason_Click(ByVal sender As System.Object, _
                               ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim copySeason As wndCopySeason
            copySeason = New wndCopySeason
            copySeason.Team_ID = myTeam.Team_ID
            copySeason.Season_ID = mySeason.Season_ID
            If copySeason.ShowDialog = True Then
                FillTeamSeasonMenu()
            End If
            copySeason = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open copy season window.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    Private Sub mnuFormations_Click(ByVal sender As System.Object, _
                   ByVal e As System.Windows.RoutedEventArgs)
        Try
            OpenFormationsWindow()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open formations window.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    Private Sub hyperAddScheme_RequestNavigate(ByVal sender As System.Object, _
                                      ByVal e As System.Windows.Navigation.RequestNavigateEventArgs)
        Try
            OpenFormationsWindow()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open formations window.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Formations do not feed any loaded grid, so only the to-do hints are refreshed after the
    ''' window closes, which can clear the scheme hint.
    ''' </summary>
    Private Sub OpenFormationsWindow()
        Try
            Dim formationWindow As wndAddFormation
            If mySeason.Season_ID > 0 Then
                formationWindow = New wndAddFormation
                formationWindow.SeasonRec = mySeason
                formationWindow.ShowDialog()
                CheckForWhatsMissing()
                formationWindow = Nothing
            Else
                notify.WarningNotification("No Season Selected", "Missing Data Values")
            End If
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & _
                    "." & MethodInfo.GetCurrentMethod.Name & "->" _
                    & ex.Message(), ex)
        End Try
    End Sub
    ''' <summary>
    ''' No refresh follows: the grids keep their current data until the next load.
    ''' </summary>
    Private Sub mnuEditAllPlayers_Click(ByVal sender As System.Object, _
                                ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim editPlayerWindow As wndEditAllPlayers
            editPlayerWindow = New wndEditAllPlayers
            editPlayerWindow.ShowDialog()
            editPlayerWindow = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open edit all players window.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Creates a game for mySeason. After a save, only the games worker reruns, refreshing the
    ''' games grid and the won/lost counts. wndMain_Loaded disables this button when CheckForKey
    ''' returns False.
    ''' </summary>
    Private Sub cmdNewGame_Click(ByVal sender As System.Object, _
                                ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim gameWindow As wndAddGame
            If mySeason.Season_ID > 0 Then
                gameWindow = New wndAddGame
                gameWindow.SeasonRec = mySeason
                gameWindow.ShowDialog()
                If gameWindow.Game_Saved Then
                    bckgrndGetGames.RunWorkerAsync()
                End If
                gameWindow = Nothing
            Else
                notify.WarningNotification("No Season Selected", "Missing Data Values")
            End If
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open new game window.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' After a save, only the practices worker reloads the practice grid.
    ''' </summary>
    Private Sub cmdNewPractice_Click(ByVal sender As System.Object, _
                        ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim practiceWindow As wndAddPractice
            If mySeason.Season_ID > 0 Then
                practiceWindow = New wndAddPractice
                practiceWindow.SeasonRec = mySeason
                practiceWindow.ShowDialog()
                If practiceWindow.Practice_Saved Then
                    bckgrndGetPractices.RunWorkerAsync()
                End If
                practiceWindow = Nothing
            Else
                notify.WarningNotification("No Season Selected", "Missing Data Values")
            End If
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open new practice window.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Passes the selected row as the practice to edit, together with the current season; a save
    ''' reloads only the practice grid.
    ''' </summary>
    Private Sub cmdEditPractice_Click(ByVal sender As System.Object, _
                        ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim editPracticeWindow As New wndAddPractice
            editPracticeWindow.SeasonRec = mySeason
            editPracticeWindow.PracticeRec = dgPractices.SelectedItem
            editPracticeWindow.ShowDialog()
            If editPracticeWindow.Practice_Saved Then
                bckgrndGetPractices.RunWorkerAsync()
            End If
            editPracticeWindow = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open practice window.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' The selected game row and the season are handed to the lineup window; nothing is reloaded
    ''' afterwards.
    ''' </summary>
    Private Sub cmdLineups_Click(ByVal sender As System.Object, _
                                 ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim lineupWindow As New wndLineups
            lineupWindow.SeasonRec = mySeason
            lineupWindow.GameRec = dgGames.SelectedItem
            lineupWindow.ShowDialog()
            lineupWindow = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open game lineups window.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Saved results change goals and stats, so the games worker and both stats workers rerun with
    ''' the form disabled. Practices are not affected, so their flag is preset to True and
    ''' ProcessCompleted finishes once the three reruns report back.
    ''' </summary>
    Private Sub cmdGameResults_Click(ByVal sender As System.Object, _
                                     ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim gameResultsWindow As wndGameResults2
            gameResultsWindow = New wndGameResults2
            gameResultsWindow.GameRec = dgGames.SelectedItem
            gameResultsWindow.ShowDialog()
            If gameResultsWindow.Game_Saved Then
                EnableForm(False)
                bGamesRetrieved = False
                bPlyrStatsRetrieved = False
                bOppStatsRetrieved = False
                bPracticesRetrieved = True
                bckgrndGetGames.RunWorkerAsync()
                bckgrndGetPlyrStats.RunWorkerAsync()
                bckgrndGetOppStats.RunWorkerAsync()
            End If
            gameResultsWindow = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open game results window.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Report windows opened with ShowDialog block the main window until they close; the player and
    ''' practice reports below use Show instead.
    ''' </summary>
    Private Sub mnuHtmlRpts_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim seasonToFileWindow As wndSeasonToFile
            seasonToFileWindow = New wndSeasonToFile
            seasonToFileWindow.TeamRec = myTeam
            seasonToFileWindow.ShowDialog()
            seasonToFileWindow = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
            MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
            MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open html reports window.", sRoutine, _
                                     objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Opened with Show (modeless), so the report can stay open while the main window remains
    ''' usable.
    ''' </summary>
    Private Sub mnuPlayerRpts_Click(ByVal sender As System.Object, _
                                    ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim best4Report As wndPlayerResults
            best4Report = New wndPlayerResults
            best4Report.SeasonRec = mySeason
            best4Report.Show()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub

    Private Sub mnuPracticeRpts_Click(ByVal sender As System.Object, _
                               ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim practiceReport As wndRptPractice
            practiceReport = New wndRptPractice
            practiceReport.Season_Rec = mySeason
            practiceReport.Show()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' After a restore the data may differ entirely, so the flags are cleared, the menu is rebuilt,
    ''' and the first team's first season is loaded from scratch.
    ''' </summary>
    Private Sub mnuBackup_Click(ByVal sender As System.Object, _
                                ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim backupWindow As wndBackup
            backupWindow = New wndBackup
            backupWindow.ShowDialog()
            If backupWindow.Files_Restored Then
                bGamesRetrieved = False
                bPracticesRetrieved = False
                bPlyrStatsRetrieved = False
                bOppStatsRetrieved = False
                FillTeamSeasonMenu()
                mySeason = lstTeams(0).Seasons(0)
                NewSeasonSelected()
            End If
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Same reload as after entering game results: games and both stats are fetched again, and
    ''' practices count as already done.
    ''' </summary>
    Private Sub cmdEditGame_Click(ByVal sender As System.Object, _
                                  ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim editGameWindow As wndAddGame
            editGameWindow = New wndAddGame
            editGameWindow.GameRec = dgGames.SelectedItem
            editGameWindow.SeasonRec = mySeason
            editGameWindow.ShowDialog()
            If editGameWindow.Game_Saved Then
                EnableForm(False)
                bGamesRetrieved = False
                bPlyrStatsRetrieved = False
                bOppStatsRetrieved = False
                bPracticesRetrieved = True
                bckgrndGetGames.RunWorkerAsync()
                bckgrndGetPlyrStats.RunWorkerAsync()
                bckgrndGetOppStats.RunWorkerAsync()
            End If
            editGameWindow = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Modal report of the current season's results; no reload follows.
    ''' </summary>
    Private Sub mnuWonLostRpts_Click(ByVal sender As System.Object, _
                               ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim wonLostReportsWindow As wndRptWonLost
            wonLostReportsWindow = New wndRptWonLost
            wonLostReportsWindow.SeasonRec = mySeason
            wonLostReportsWindow.ShowDialog()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Receives the team record rather than the season, and triggers no reload.
    ''' </summary>
    Private Sub mnuPlyrStatRpts_Click(ByVal sender As System.Object, _
                           ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim plyrStatRptsWindow As wndRptPlayerStats
            plyrStatRptsWindow = New wndRptPlayerStats
            plyrStatRptsWindow.TeamRec = myTeam
            plyrStatRptsWindow.ShowDialog()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Stat field changes alter only the combo lists. Games and practices are marked as retrieved,
    ''' and rebuilding the combos resets each to Goals. With bWindowLoaded True, those selection
    ''' changes start both stats workers, and their completion lets ProcessCompleted re-enable the
    ''' form.
    ''' </summary>
    Private Sub mnuStatFields_Click(ByVal sender As System.Object, _
                                    ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim statFieldsWindow As wndAddResultField
            statFieldsWindow = New wndAddResultField
            statFieldsWindow.ShowDialog()
            If statFieldsWindow.ResultFieldSaved Then
                EnableForm(False)
                bGamesRetrieved = True
                bPlyrStatsRetrieved = False
                bOppStatsRetrieved = False
                bPracticesRetrieved = True
                SetupFieldComboBoxes()
            End If
            statFieldsWindow = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Opened with no record passed in and followed by no reload.
    ''' </summary>
    Private Sub mnuGroups_Click(ByVal sender As System.Object, _
                                ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim positionGroupsWindow As wndAddPositionGroup
            positionGroupsWindow = New wndAddPositionGroup
            positionGroupsWindow.ShowDialog()
            positionGroupsWindow = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Like the groups window: no record passed in and no reload afterwards.
    ''' </summary>
    Private Sub mnuSeasonTypes_Click(ByVal sender As System.Object, _
                                ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim seasonTypesWindow As wndAddSeasonType
            seasonTypesWindow = New wndAddSeasonType
            seasonTypesWindow.ShowDialog()
            seasonTypesWindow = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' The season-level windows from here to the photo viewer all receive mySeason, and none of
    ''' them triggers a reload when closed.
    ''' </summary>
    Private Sub mnuSeasonStandings_Click(ByVal sender As System.Object, _
                                         ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim seasonStandingsWindow As wndSeasonStandings
            seasonStandingsWindow = New wndSeasonStandings
            seasonStandingsWindow.SeasonRec = mySeason
            seasonStandingsWindow.ShowDialog()
            seasonStandingsWindow = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Modal, with nothing passed in or refreshed.
    ''' </summary>
    Private Sub mnuHelpAbout_Click(ByVal sender As System.Object, _
                             ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim aboutInfo As wndAbout
            aboutInfo = New wndAbout
            aboutInfo.ShowDialog()
            aboutInfo = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub

    Private Sub mnuPositionCnts_Click(ByVal sender As System.Object, _
                                  ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim seasonPositionCts As wndSeasonPositionCount
            seasonPositionCts = New wndSeasonPositionCount
            seasonPositionCts.SeasonRec = mySeason
            seasonPositionCts.ShowDialog()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub

    Private Sub mnuSeasonEval_Click(ByVal sender As System.Object, _
                                    ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim seasonEval As wndSeasonEval
            seasonEval = New wndSeasonEval
            seasonEval.SeasonRec = mySeason
            seasonEval.ShowDialog()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub

    Private Sub mnuPlayerEval_Click(ByVal sender As System.Object, _
                                    ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim seasonEval As wndSeasonPlayerEval
            seasonEval = New wndSeasonPlayerEval
            seasonEval.SeasonRec = mySeason
            seasonEval.ShowDialog()
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    Private Sub mnuPhotos_Click(ByVal sender As System.Object, _
                                ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim photoViewer As wndPhotoViewer
            photoViewer = New wndPhotoViewer
            photoViewer.SeasonRec = mySeason
            photoViewer.ShowDialog()
            photoViewer = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' The team-level report windows from here on receive myTeam, so they act on the team of the
    ''' season being shown.
    ''' </summary>
    Private Sub mnuPlyrPracticeRpts_Click(ByVal sender As System.Object, _
                                       ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim plyrPracticeReport As wndRptPlayerPractices
            plyrPracticeReport = New wndRptPlayerPractices
            plyrPracticeReport.TeamRec = myTeam
            plyrPracticeReport.ShowDialog()
            plyrPracticeReport = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    Private Sub mnuAllGamesRpts_Click(ByVal sender As System.Object, _
                               ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim allGamesReport As wndRptAllGames
            allGamesReport = New wndRptAllGames
            allGamesReport.TeamRec = myTeam
            allGamesReport.ShowDialog()
            allGamesReport = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' The only report here that is given both the current season and the current team.
    ''' </summary>
    Private Sub mnuScoreAnalysis_Click(ByVal sender As System.Object, _
                               ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim scoreWindow As wndRptScoreAnalysis
            scoreWindow = New wndRptScoreAnalysis
            scoreWindow.SeasonRec = mySeason
            scoreWindow.TeamRec = myTeam
            scoreWindow.ShowDialog()
            scoreWindow = Nothing
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opened with no record; the loaded grids are not refreshed afterwards.
    ''' </summary>
    Private Sub mnuAgeGroups_Click(ByVal sender As System.Object, _
                                   ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim ageGroupsWindow As wndAddAgeGroup
            ageGroupsWindow = New wndAddAgeGroup
            ageGroupsWindow.ShowDialog()
            ageGroupsWindow = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub

    Private Sub mnuPlyrEvalRpts_Click(ByVal sender As System.Object, _
                                     ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim plyrEvalReport As wndRptPlayerEvals
            plyrEvalReport = New wndRptPlayerEvals
            plyrEvalReport.TeamRec = myTeam
            plyrEvalReport.ShowDialog()
            plyrEvalReport = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    Private Sub mnuSeasonEvalRpts_Click(ByVal sender As System.Object, _
                                        ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim seasonEvalReport As wndRptSeasonEvals
            seasonEvalReport = New wndRptSeasonEvals
            seasonEvalReport.TeamRec = myTeam
            seasonEvalReport.ShowDialog()
            seasonEvalReport = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Opened with no record; nothing is read back from it.
    ''' </summary>
    Private Sub mnuPracticeDocs_Click(ByVal sender As System.Object, _
                                      ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim pracDocsWindow As wndPracticeDocs2
            pracDocsWindow = New wndPracticeDocs2
            pracDocsWindow.ShowDialog()
            pracDocsWindow = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' IsDrillSelectable is set before ShowDialog, and no selection is read back once the window
    ''' closes.
    ''' </summary>
    Private Sub mnuPracticeDrills_Click(ByVal sender As System.Object, _
                                      ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim selDrill As New wndDrillSelect
            selDrill.IsDrillSelectable = False
            selDrill.ShowDialog()
            selDrill = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Like the calendar, this receives only the current team's ID.
    ''' </summary>
    Private Sub mnuBirthdays_Click(ByVal sender As System.Object, _
                                   ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim bdaysWindow As New wndRptBirthdays
            bdaysWindow.Team_ID = myTeam.Team_ID
            bdaysWindow.ShowDialog()
            bdaysWindow = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' No team or season is passed in, unlike most report windows here.
    ''' </summary>
    Private Sub mnuAllPractices_Click(ByVal sender As System.Object, _
                                      ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim allPracticesReport As New wndRptAllPractices
            allPracticesReport.ShowDialog()
            allPracticesReport = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Receives the whole team record and triggers no reload.
    ''' </summary>
    Private Sub mnuRichTextRpt_Click(ByVal sender As System.Object, _
                                     ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim rptWindow As New wndRichTextRpt
            rptWindow.TeamRec = myTeam
            rptWindow.ShowDialog()
            rptWindow = Nothing
        Catch ex As Exception
            Dim objError As New clsErrorHandler
            Dim sRoutine As String = _
                    MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sRoutine _
                              , objError.InsertError(sRoutine), "Program Error")
        End Try
    End Sub
End Class
