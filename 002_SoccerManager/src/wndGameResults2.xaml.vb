' Records the results of one game: the goals scored by both sides, a free-text summary, and
' per-break stat values for our players and for the opponent. The caller must pass the game in
' through GameRec before the window loads. Loaded then uses it to fetch the season, the players
' and the stored goals. Goals are edited only in an in-memory list until Save, which replaces
' every stored goal for the game with that list and reads the totals back. Each stat grid is
' rebuilt whenever its stat type changes, and the user is asked about dirty rows before switching
' types or closing.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports Microsoft.Windows.Controls
Imports System.Windows
Imports System.Windows.Controls
Partial Public Class wndGameResults2
    ''' <summary>
    ''' Starts as an empty collection that SetupPlayerList replaces with the season's players; the
    ''' replacement is what the goal control receives as PlayerList.
    ''' </summary>
    Private lstPlayers As ObservableCollection(Of clsPlayerRec) = New ObservableCollection (Of clsPlayerRec)
    ''' <summary>
    ''' The working set of goals for this game. The add, update and delete handlers change only this
    ''' list; the store is touched only in SaveGoals.
    ''' </summary>
    Private lstGoalResults As List(Of clsGoalResults) = New List(Of clsGoalResults)
    ''' <summary>
    ''' Must be assigned through GameRec before the window is shown, or Loaded throws and the window
    ''' stays unconfigured.
    ''' </summary>
    Private myGame As clsGameRec
    Private mySeason As clsSeasonRec
    Private season As clsSeasons
    Private notify As clsNotify
    Private util As clsUtilityLib
    Private game As clsGames
    Private goals As clsGoals
    ''' <summary>
    ''' Set after any successful game or stat save and exposed through Game_Saved; nothing here
    ''' resets it to False.
    ''' </summary>
    Private bGameSaved As Boolean = False
    Private fields As clsResultFields
    Private results As clsFieldResults
    ''' <summary>
    ''' -1 means no stat type has been bound yet, so the first combo selection skips the
    ''' unsaved-rows prompt; afterwards it holds the Field_ID used to load, delete and reload our
    ''' stat rows.
    ''' </summary>
    Private iOurStatType As Integer = -1
    Private iTheirStatType As Integer = -1
    Private lstOurResultFields As ObservableCollection(Of clsResultFieldsRec) = New ObservableCollection(Of clsResultFieldsRec)
    Private lstTheirResultFields As ObservableCollection(Of clsResultFieldsRec) = New ObservableCollection (Of clsResultFieldsRec)
    ''' <summary>
    ''' Rows shown in the player stat grid, only for the currently selected stat type; the list is
    ''' replaced on every rebind.
    ''' </summary>
    Private lstPlayerStats As ObservableCollection(Of clsFieldResultsRec) = New ObservableCollection (Of clsFieldResultsRec)
    Private lstOpponentStats As ObservableCollection(Of clsFieldResultsRec) = New ObservableCollection (Of clsFieldResultsRec)

    ''' <summary>
    ''' Cancels the close only when AreThereRecordsNotSaved returns True; any exception is
    ''' swallowed, so the window then closes anyway.
    ''' </summary>
    Private Sub wndGameResults2_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        'https://msdn.microsoft.com/en-us/library/system.windows.window.closing(v=vs.85).aspx 
        'https://msdn.microsoft.com/en-us/library/system.componentmodel.canceleventargs(v=vs.85).aspx

        Try
            If AreThereRecordsNotSaved() = True Then
                e.Cancel = True
            End If

        Catch ex As Exception

        End Try

        
    End Sub



    ''' <summary>
    ''' Returns True only when something is dirty and the user's answer comes back False. The result
    ''' starts True, may be overwritten by the answer, and is then inverted. Traces: nothing dirty
    ''' gives True then False, so the close proceeds; dirty with a True answer gives False after
    ''' inversion; dirty with a False answer gives True and the close is cancelled.
    ''' </summary>
    Private Function AreThereRecordsNotSaved() As Boolean
        Try
            ' Defaulting to True means that, after the final inversion, a clean window reports
            ' False without showing any prompt.
            AreThereRecordsNotSaved = True
            Dim bFound As Boolean = False

            'First check the game record
            If Me.myGame IsNot Nothing Then
                ' The our-goal handlers and the delete handler set this flag, so goal list edits
                ' show up here even before the goals themselves are saved.
                If Me.myGame.IsDirty = True Then
                    bFound = True
                End If
            End If

            'Now check the goal results
            If Me.lstGoalResults IsNot Nothing Then
                ' Each goal record is also checked on its own, so a goal edited in place is caught
                ' as well.
                Dim unsavedGoals = From unsaved In lstGoalResults Where unsaved.IsDirty = True Select unsaved
                If unsavedGoals.Count > 0 Then
                    bFound = True
                End If

            End If

            'Now check all the player Results
            If Me.lstPlayerStats IsNot Nothing Then
                ' Only rows of the currently selected stat type can be found here; rows of earlier
                ' types were saved or dropped when the combo changed.
                Dim unsaved = From unsaved1 In lstPlayerStats Where unsaved1.IsDirty = True Select unsaved1
                If unsaved.Count > 0 Then
                    bFound = True
                End If
            End If

            'Now check all the opponent Results
            If Me.lstOpponentStats IsNot Nothing Then
                Dim unsaved = From unsaved1 In lstOpponentStats Where unsaved1.IsDirty = True Select unsaved1
                If unsaved.Count > 0 Then
                    bFound = True
                End If
            End If

            

            ' All four checks run first so the user sees at most one prompt, however many kinds of
            ' record are dirty.
            If bFound = True Then
                AreThereRecordsNotSaved = notify.QuestionNotification("There are unsaved records. Continue?", "Continue?")

            End If

            'If continue is selected then AreThereRecordsNotSaved is False
            'But since we return that the file wasn't saved we invert the result
            AreThereRecordsNotSaved = Not AreThereRecordsNotSaved

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Order matters here. The helper objects are created first, and the season is fetched before
    ''' SetupWindow. SetupWindow selects the first stat type in each combo, and the stat handlers
    ''' read results, mySeason and myGame. The goal control is configured before any goal can be
    ''' added through it.
    ''' </summary>
    Private Sub wndGameResults2_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Try

            notify = New clsNotify
            util = New clsUtilityLib
            game = New clsGames
            season = New clsSeasons
            fields = New clsResultFields
            goals = New clsGoals
            results = New clsFieldResults

            ' Precondition: GameRec must have been set by the caller.
            If Me.myGame Is Nothing Then Throw New Exception("Programming Error! No Game Passed In.")
            mySeason = season.GetSeasonForSeasonID(myGame.Season_ID)
            lblSeason.Content = mySeason.Team_Name & " - " & mySeason.Season_Name
            ' The game record starts out Unchanged, so later dirty state reflects only edits made
            ' in this window.
            Me.myGame.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            BindGameToControls()

            SetupWindow()
            DisplayMsg("Window Loaded!", True)

            SetupPlayerList()

            myGoalScoredCtrl.PlayerList = Me.lstPlayers
            ' The goal control needs the season's break count and break length to place each goal
            ' in a break.
            myGoalScoredCtrl.NumBreaks = Me.mySeason.Number_Of_Breaks

            ' A Break_Time of zero or less falls back to 45.
            If mySeason.Break_Time > 0 Then
                myGoalScoredCtrl.BreakTime = mySeason.Break_Time
            Else
                myGoalScoredCtrl.BreakTime = 45

            End If
            ' Replaces the empty list created at construction; BindResultsGrid then sorts it and
            ' computes the scores.
            lstGoalResults = goals.GetGoalResultsForGame(myGame.Game_ID)

            BindResultsGrid()

        Catch ex As Exception
            ' Any load failure is only shown to the user; the window stays open with whatever
            ' setup finished before the error.
            MsgBox(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Four controls share myGame as their DataContext, so their XAML bindings follow the game's
    ''' properties and change notifications.
    ''' </summary>
    Private Sub BindGameToControls()
        Try
            txtGameResults.DataContext = myGame
            GameDataState.DataContext = myGame
            cmdSave.DataContext = myGame
            myMod.DataContext = myGame
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces lstPlayers with the season's roster; Loaded hands this new collection to the goal
    ''' control right after.
    ''' </summary>
    Private Sub SetupPlayerList()
        Try
            Dim players As clsPlayers = New clsPlayers
            lstPlayers = players.GetPlayersForSeasonID(mySeason.Season_ID, False)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' One popup, OurGoalWindow, serves both teams. ResetControl(True) prepares it for our side,
    ''' and the control later raises OurGoalAdded or TheirGoalAdded.
    ''' </summary>
    Private Sub cmdAddOurGoal_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Try
            myGoalScoredCtrl.ResetControl(True)
            OurGoalWindow.Show()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub cmdAddTheirGoal_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Try
            myGoalScoredCtrl.ResetControl(False)
            OurGoalWindow.Show()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shows goals ordered by break, then by time. For example, goals at (break 2, 10), (break 1,
    ''' 30) and (break 1, 5) are listed as (1,5), (1,30), (2,10). The query is set as DataContext
    ''' and a path-less Binding makes ItemsSource that query. Because the query is not observable,
    ''' this runs again after every change to lstGoalResults.
    ''' </summary>
    Private Sub BindResultsGrid()
        Dim sortedResults = From allgoals In lstGoalResults Select allgoals Order By allgoals.GoalBreakNum, allgoals.GoalTime
        ' Clearing ItemsSource first detaches the previous query before the new binding is set.
        lstTeamResults.ItemsSource = Nothing
        lstTeamResults.DataContext = sortedResults
        Dim myBinding As New Data.Binding()
        lstTeamResults.SetBinding(ListView.ItemsSourceProperty, myBinding)

        UpdateScore()
    End Sub

    ''' <summary>
    ''' Recounts both scores from the in-memory list, so they reflect unsaved edits. For example,
    ''' three of our goals and one of theirs show "3" and "1". Exceptions are swallowed, so the
    ''' score boxes may already be updated when the per-player totals fail.
    ''' </summary>
    Private Sub UpdateScore()
        Try
            Dim OurGoals = From allgoals In lstGoalResults Where allgoals.IsOurTeam = True Select allgoals
            txtOurScore.Text = OurGoals.Count

            Dim TheirGoals = From allgoals In lstGoalResults Where allgoals.IsOurTeam = False Select allgoals
            txtTheirScore.Text = TheirGoals.Count()


            ' Groups our goals by scorer name and counts the goals whose PlayerGoalRec.Player_ID
            ' differs from Nothing. For example, goals by A, A and B give the rows (A, 2) and (B,
            ' 1).
            Dim PlayerTotals = From allgoals In lstGoalResults Where allgoals.IsOurTeam = True Group By PlayerGoalName = allgoals.PlayerGoalName Into Total_Goals = Count(allgoals.PlayerGoalRec.Player_ID <> Nothing) Select PlayerGoalName, Total_Goals
            dgPlyrGoals.ItemsSource = PlayerTotals

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds the goal, refreshes the list and scores, and closes the popup. It then flags the game
    ''' dirty and calls RowHeaderPropChange so controls bound to the game refresh their state.
    ''' </summary>
    Private Sub myGoalScoredCtrl_OurGoalAdded(myGoal As clsGoalResults) Handles myGoalScoredCtrl.OurGoalAdded
        Try
            lstGoalResults.Add(myGoal)
            BindResultsGrid()
            OurGoalWindow.Close()
            myGame.IsDirty = True
            myGame.RowHeaderPropChange()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The control edits the goal object in place, so a rebind is enough to show the change; no
    ''' list update is needed.
    ''' </summary>
    Private Sub myGoalScoredCtrl_OurGoalUpdated(theGoal As clsGoalResults) Handles myGoalScoredCtrl.OurGoalUpdated
        Try
            BindResultsGrid()
            OurGoalWindow.Close()
            myGame.IsDirty = True
            myGame.RowHeaderPropChange()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opponent goals go into the same list, distinguished by IsOurTeam, which UpdateScore uses to
    ''' split the two scores.
    ''' </summary>
    Private Sub myGoalScoredCtrl_TheirGoalAdded(myGoal As clsGoalResults) Handles myGoalScoredCtrl.TheirGoalAdded
        Try
            lstGoalResults.Add(myGoal)
            BindResultsGrid()
            OurGoalWindow.Close()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub myGoalScoredCtrl_TheirGoalUpdated(theGoal As clsGoalResults) Handles myGoalScoredCtrl.TheirGoalUpdated
        Try
            BindResultsGrid()
            OurGoalWindow.Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The grid items are the same objects held in lstGoalResults, so the selected item can be
    ''' removed from the list directly. The grid is rebound afterwards whether or not anything was
    ''' selected.
    ''' </summary>
    Private Sub cmdDeleteGoal_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Try
            If lstTeamResults.SelectedIndex > -1 Then
                lstGoalResults.Remove(CType(lstTeamResults.SelectedItem, clsGoalResults))
                myGame.IsDirty = True
                myGame.RowHeaderPropChange()
            End If
            BindResultsGrid()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The delete button is enabled only while a goal is selected.
    ''' </summary>
    Private Sub lstTeamResults_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            If lstTeamResults.SelectedIndex > -1 Then
                cmdDeleteGoal.IsEnabled = True
            Else
                cmdDeleteGoal.IsEnabled = False
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reopens the shared popup in edit mode for the selected goal; the control reports back
    ''' through the Updated events.
    ''' </summary>
    Private Sub lstTeamResults_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        Try
            Dim myGoal As clsGoalResults = CType(lstTeamResults.SelectedItem, clsGoalResults)
            myGoalScoredCtrl.EditGoal(myGoal)
            OurGoalWindow.Show()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Depends on util and on the two style resources, so it can only be called after Loaded has
    ''' created the helpers.
    ''' </summary>
    Private Sub DisplayMsg(sMsg As String, bIsSuccessMsg As Boolean)
        Try
            Me.lblActivityMsg.Content = util.AddTimeToMsg(sMsg)
            Me.statMsgs.Style = IIf(bIsSuccessMsg, Me.FindResource("ActivityMsgSuccess"), Me.FindResource("ActivityMsgError"))
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Goals are saved first because SaveGoals refreshes Our_Goals and Their_Goals, and UpdateGame
    ''' then writes those fresh totals with the result text. On failure the error is logged and
    ''' shown, and bGameSaved is left unchanged.
    ''' </summary>
    Private Sub cmdSave_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Try
            SaveGoals()
            myGame.Game_Results = txtGameResults.Text
            game.UpdateGame(myGame)
            bGameSaved = True
            DisplayMsg("Updated Game", True)
        Catch ex As Exception
            Dim errhandler As New clsErrorHandler
            Dim sError As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not save record.", sError, errhandler.InsertError(sError), "Program Error")

        End Try
    End Sub
    ''' <summary>
    ''' Saves by replacement: the two delete calls clear the stored goals for both sides, then every
    ''' goal in the list is inserted again. This makes stored goals match the list, including
    ''' deletions. If an insert fails part way, the loop stops, and the goals already deleted are
    ''' not restored here.
    ''' </summary>
    Private Sub SaveGoals()
        Try
            'First erase all the goals that are on record for this game
            goals.DeleteGoalsForGame(myGame.Game_ID, True)
            goals.DeleteGoalsForGame(myGame.Game_ID, False)

            For Each goal As clsGoalResults In lstGoalResults
                goals.AddGoal(myGame.Game_ID, goal)
            Next

            ' Totals are read back from the store after insertion rather than counted from the
            ' list.
            myGame.Our_Goals = goals.GetGoalCountForGame(myGame.Game_ID, True)
            myGame.Their_Goals = goals.GetGoalCountForGame(myGame.Game_ID, False)

            DisplayMsg("Goals Saved", True)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Write-only entry point through which the caller supplies the game; it must run before the
    ''' window loads.
    ''' </summary>
    Public WriteOnly Property GameRec As clsGameRec
        Set(value As clsGameRec)
            myGame = (value)
        End Set
    End Property

    ''' <summary>
    ''' Lets the caller check after closing whether any save succeeded.
    ''' </summary>
    Public ReadOnly Property Game_Saved As Boolean
        Get
            Game_Saved = bGameSaved
        End Get
    End Property

    ''' <summary>
    ''' Fills the header labels and loads the stat types for each side into its combo. Each combo
    ''' uses Field_ID as its value and Field_Name as its text. A side with no stat types has its tab
    ''' collapsed, and the whole stats expander is hidden when both sides have none.
    ''' </summary>
    Private Sub SetupWindow()

        Try
            lblGameNum.Content = myGame.Game_Number
            lblGameDate.Content = myGame.GameDateStr
            lblOpponent.Content = myGame.Played_Against

            lstOurResultFields = fields.GetResultFields(True, True)
            Me.cbOurStatTypes.DataContext = lstOurResultFields
            Dim myBinding As New Data.Binding()
            cbOurStatTypes.SetBinding(ItemsControl.ItemsSourceProperty, myBinding)
            cbOurStatTypes.SelectedValuePath = "Field_ID"
            cbOurStatTypes.DisplayMemberPath = "Field_Name"
            ' Selecting the first entry binds a stat type right away; with an empty list the
            ' selection stays at -1.
            cbOurStatTypes.SelectedIndex = 0

            lstTheirResultFields = fields.GetResultFields(False, True)
            Me.cbTheirStatTypes.DataContext = lstTheirResultFields
            myBinding = New Data.Binding()
            cbTheirStatTypes.SetBinding(ItemsControl.ItemsSourceProperty, myBinding)
            cbTheirStatTypes.SelectedValuePath = "Field_ID"
            cbTheirStatTypes.DisplayMemberPath = "Field_Name"
            cbTheirStatTypes.SelectedIndex = 0

            If lstTheirResultFields.Count = 0 Then
                tabitemOppResults.Visibility = Windows.Visibility.Collapsed
            End If

            If lstOurResultFields.Count = 0 Then
                tabitemOurResults.Visibility = Windows.Visibility.Collapsed
            End If

            If lstTheirResultFields.Count = 0 And lstOurResultFields.Count = 0 Then
                StatsExpander.Visibility = Windows.Visibility.Collapsed
            End If

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the player stat columns for the season's break count: a colour strip, a hidden
    ''' Player_ID, a read-only name, one editable column per break, and a read-only total. Two
    ''' breaks give "Half 1" and "Half 2", bound to Break_1_Total and Break_2_Total. Any other count
    ''' uses "Quarter", such as "Quarter 1" to "Quarter 4" for four breaks.
    ''' </summary>
    Private Sub SetupPlyrDataGrid()
        Try
            Dim sHalfDesc As String = "Quarter "

            dgPlyrResults.Columns.Clear()
            Dim templateColumn As New DataGridTemplateColumn
            ' The factory creates a Canvas in each cell whose background is bound to the row's
            ' RowHeaderColor, giving a per-row colour marker.
            Dim c As Canvas = New Canvas
            Dim fef As New FrameworkElementFactory(c.GetType())
            Dim binding As New Data.Binding("RowHeaderColor")
            fef.SetBinding(Canvas.BackgroundProperty, binding)

            Dim T As New DataTemplate()
            T.VisualTree = fef
            templateColumn.CellTemplate = T
            dgPlyrResults.Columns.Add(templateColumn)

            'Now add the player ID
            Dim col As DataGridTextColumn = New DataGridTextColumn
            col.Header = "Player_ID"
            col.Binding = New System.Windows.Data.Binding("Player_ID")
            col.Visibility = Windows.Visibility.Hidden
            dgPlyrResults.Columns.Add(col)

            col = New DataGridTextColumn
            col.Header = "Player Name"
            col.Binding = New System.Windows.Data.Binding("Player_Name")
            col.IsReadOnly = True
            dgPlyrResults.Columns.Add(col)


            If mySeason.Number_Of_Breaks = 2 Then sHalfDesc = "Half "

            For i = 1 To mySeason.Number_Of_Breaks
                Dim Halfcol As New DataGridTextColumn
                Halfcol.Header = sHalfDesc & i
                Halfcol.Binding = New System.Windows.Data.Binding("Break_" & i & "_Total")
                dgPlyrResults.Columns.Add(Halfcol)

            Next

            Dim totcol As New DataGridTextColumn
            totcol.Header = "Total"
            totcol.Binding = New System.Windows.Data.Binding("All_Break_Total")
            totcol.CellStyle = Me.FindResource("StatTotalsStyle")
            totcol.IsReadOnly = True
            dgPlyrResults.Columns.Add(totcol)



            

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Reloads the rows for iOurStatType, the stored field ID. Resetting DataContext to Nothing
    ''' before assigning the new list forces the path-less ItemsSource binding to pick up the
    ''' replaced collection.
    ''' </summary>
    Private Sub BindPlyrResultsToGrid(iFieldID As Integer)
        Try

            ' The final True selects rows for our players; the opponent version passes False.
            lstPlayerStats = results.GetResultsForGame(mySeason.Season_ID, myGame.Game_ID, iOurStatType, True)

            Dim myBinding As New Data.Binding()
            dgPlyrResults.DataContext = Nothing
            dgPlyrResults.DataContext = lstPlayerStats
            dgPlyrResults.SetBinding(ListView.ItemsSourceProperty, myBinding)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same layout as the player grid, but without the player ID and name columns, and the total
    ''' column is not set read-only.
    ''' </summary>
    Private Sub SetupOppDataGrid()
        Try
            Dim sHalfDesc As String = "Quarter "

            dgOppResults.Columns.Clear()
            Dim templateColumn As New DataGridTemplateColumn
            Dim c As Canvas = New Canvas
            Dim fef As New FrameworkElementFactory(c.GetType())
            Dim binding As New Data.Binding("RowHeaderColor")
            fef.SetBinding(Canvas.BackgroundProperty, binding)

            Dim T As New DataTemplate()
            T.VisualTree = fef
            templateColumn.CellTemplate = T
            dgOppResults.Columns.Add(templateColumn)


            If mySeason.Number_Of_Breaks = 2 Then sHalfDesc = "Half "

            For i = 1 To mySeason.Number_Of_Breaks
                Dim Halfcol As New DataGridTextColumn
                Halfcol.Header = sHalfDesc & i
                Halfcol.Binding = New System.Windows.Data.Binding("Break_" & i & "_Total")
                dgOppResults.Columns.Add(Halfcol)
            Next

            Dim totcol As New DataGridTextColumn
            totcol.Header = "Total"
            totcol.Binding = New System.Windows.Data.Binding("All_Break_Total")
            totcol.CellStyle = Me.FindResource("StatTotalsStyle")

            dgOppResults.Columns.Add(totcol)
           
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    Private Sub BindOpponentResultsToGrid(iFieldID As Integer)
        Try

            lstOpponentStats = results.GetResultsForGame(mySeason.Season_ID, myGame.Game_ID, iTheirStatType, False)

            Dim myBinding As New Data.Binding()
            dgOppResults.DataContext = Nothing
            dgOppResults.DataContext = lstOpponentStats
            dgOppResults.SetBinding(ListView.ItemsSourceProperty, myBinding)


        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Before switching stat types, any dirty rows of the previous type can be saved. SaveOurStats
    ''' runs while iOurStatType still holds the old field ID, so the old rows are stored under the
    ''' right field. If the user declines, those edits are dropped when the rows are reloaded below.
    ''' </summary>
    Private Sub cbOurStatTypes_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            If iOurStatType <> -1 Then
                If lstPlayerStats IsNot Nothing Then
                    Dim unsaved = From unsaved1 In lstPlayerStats Where unsaved1.IsDirty = True Select unsaved1
                    If unsaved.Count > 0 Then 'Entries were found so nothing was saved, so ask if user wants to continue without saving
                        If notify.QuestionNotification("Saved entered stats?", "Continue?") Then
                            SaveOurStats()
                        End If
                    End If
                End If
            End If
            

            ' Columns are rebuilt before the new rows are bound, so the grid never shows new rows
            ' under stale columns.
            SetupPlyrDataGrid()
            iOurStatType = cbOurStatTypes.SelectedValue
            ' A value of -1 hides the save button and leaves the grid without rows.
            If iOurStatType = -1 Then
                cmdSaveOurStats.Visibility = Windows.Visibility.Hidden
            Else
                BindPlyrResultsToGrid(cbOurStatTypes.SelectedValue)
                cmdSaveOurStats.Visibility = Windows.Visibility.Visible
            End If


        Catch ex As Exception
            Dim errhandler As New clsErrorHandler
            Dim sError As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not change selection.", sError, errhandler.InsertError(sError), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Marks the window as having saved something, so Game_Saved reports True to the caller.
    ''' </summary>
    Private Sub cmdSaveOurStats_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Try
            SaveOurStats()
            DisplayMsg("Stats Saved!", True)
            bGameSaved = True
        Catch ex As Exception
            Dim errhandler As New clsErrorHandler
            Dim sError As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not save stats.", sError, errhandler.InsertError(sError), "Program Error")
        End Try
    End Sub


    ''' <summary>
    ''' Replaces the stored rows for this game and stat field with the grid's rows whose
    ''' All_Break_Total is above zero. For example, rows totalling 0, 3 and 1 store two records, and
    ''' a player whose value was set back to 0 loses the stored row. Reloading afterwards gives the
    ''' grid fresh records, so their dirty flags reflect the store.
    ''' </summary>
    Private Sub SaveOurStats()
        Try
            results.DeleteResultForGameAndFieldID(myGame.Game_ID, iOurStatType, True)
            Dim WithStatsOnly = From myStats In lstPlayerStats Where myStats.All_Break_Total > 0 Select myStats
            For Each myRec As clsFieldResultsRec In WithStatsOnly
                results.AddResults(myRec)
            Next

            BindPlyrResultsToGrid(cbOurStatTypes.SelectedValue)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors the player handler for the opponent grid: it offers to save dirty rows under the old
    ''' iTheirStatType before that field is replaced.
    ''' </summary>
    Private Sub cbTheirStatTypes_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            If iTheirStatType <> -1 Then
                If lstOpponentStats IsNot Nothing Then
                    Dim unsaved = From unsaved1 In lstOpponentStats Where unsaved1.IsDirty = True Select unsaved1
                    If unsaved.Count > 0 Then 'Entries were found so nothing was saved, so ask if user wants to continue without saving
                        If notify.QuestionNotification("Saved entered stats?", "Continue?") Then
                            SaveTheirStats()
                        End If
                    End If
                End If
            End If

            SetupOppDataGrid()
            iTheirStatType = cbTheirStatTypes.SelectedValue
            If iTheirStatType = -1 Then
                cmdSaveTheirStats.Visibility = Windows.Visibility.Hidden
            Else
                BindOpponentResultsToGrid(cbTheirStatTypes.SelectedValue)
                cmdSaveTheirStats.Visibility = Windows.Visibility.Visible
            End If

        Catch ex As Exception
            Dim errhandler As New clsErrorHandler
            Dim sError As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not change selection.", sError, errhandler.InsertError(sError), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Like cmdSaveOurStats_Click, but saves the opponent's rows for the selected stat type.
    ''' </summary>
    Private Sub cmdSaveTheirStats_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Try
            SaveTheirStats()
            DisplayMsg("Stats Saved!", True)
            bGameSaved = True
        Catch ex As Exception
            Dim errhandler As New clsErrorHandler
            Dim sError As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not save stats.", sError, errhandler.InsertError(sError), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Same replace-then-insert rule as SaveOurStats, with False selecting the opponent's stored
    ''' rows.
    ''' </summary>
    Private Sub SaveTheirStats()
        Try
            results.DeleteResultForGameAndFieldID(myGame.Game_ID, iTheirStatType, False)
            Dim WithStatsOnly = From myStats In lstOpponentStats Where myStats.All_Break_Total > 0 Select myStats

            For Each myRec As clsFieldResultsRec In WithStatsOnly
                results.AddResults(myRec)
            Next

            BindOpponentResultsToGrid(cbTheirStatTypes.SelectedValue)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The graph window receives the in-memory goal list, so it also shows goals that have not been
    ''' saved yet; it opens modelessly next to this window.
    ''' </summary>
    Private Sub cmdGameGraph_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Try
            Dim wndGraph As New wndGameGraphCtrl
            wndGraph.SeasonRec = mySeason
            wndGraph.AllGoals = lstGoalResults
            wndGraph.GameRec = myGame

            wndGraph.Show()
        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
    End Sub
End Class
