' Edits the results of one soccer game: the free-text game report, each player's goals per break
' for our side and the opponent, and any other per-player stat fields, each side in its own grid.
' The caller hands in the game through GameRec before the window loads, and reads Game_Saved
' afterward. Each side has a combo box that switches its grid between goals (the pseudo field -1)
' and a real stat field; before switching, dirty rows are offered for saving, and then the grid's
' columns are rebuilt and its rows reloaded. Goals are saved for both sides at once by deleting
' every stored goal for the game and re-adding the rows with a positive total, then recounting the
' score. Edits are tracked through each record's EntityState, which the closing check and the
' switch prompts read.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data

Public Class wndGameResults
    ''' <summary>
    ''' Game being edited; it is set only through GameRec and must be set before Loaded runs, or
    ''' loading fails.
    ''' </summary>
    Private myGame As clsGameRec
    ''' <summary>
    ''' Season of the game, looked up on load; its Number_Of_Breaks decides how many break columns
    ''' both grids get.
    ''' </summary>
    Private mySeason As clsSeasonRec
    Private season As clsSeasons
    Private notify As clsNotify
    Private util As clsUtilityLib
    Private game As clsGames
    Private goals As clsGoals
    ''' <summary>
    ''' Set after any successful save and never cleared, so Game_Saved reports whether anything was
    ''' written during this window's life.
    ''' </summary>
    Private bGameSaved As Boolean = False
    Private fields As clsResultFields
    Private results As clsFieldResults
    ''' <summary>
    ''' Field_ID shown in our grid; -1 means goals. It still holds the old value while a selection
    ''' change decides what to offer for saving, and it is updated only after the grid is rebuilt.
    ''' </summary>
    Private iOurStatType As Integer = -1
    ''' <summary>
    ''' Same as iOurStatType, for the opponent grid.
    ''' </summary>
    Private iTheirStatType As Integer = -1

    ''' <summary>
    ''' Choices for our combo box; entry 0 is the Goals pseudo field with Field_ID -1.
    ''' </summary>
    Private lstOurResultFields As New ObservableCollection(Of clsResultFieldsRec)
    Private lstTheirResultFields As New ObservableCollection(Of clsResultFieldsRec)
    ''' <summary>
    ''' Rows shown while our grid is in goals mode. It starts empty so the first selection change
    ''' finds nothing dirty to save.
    ''' </summary>
    Private lstPlayerGoals As New ObservableCollection(Of clsPlayerGoalTotals)
    Private lstOpponentGoals As New ObservableCollection(Of clsPlayerGoalTotals)
    ''' <summary>
    ''' Rows shown while our grid is in a stat mode; the dirty checks on close and on switch read
    ''' it.
    ''' </summary>
    Private lstPlayerStats As New ObservableCollection(Of clsFieldResultsRec)
    Private lstOpponentStats As New ObservableCollection(Of clsFieldResultsRec)

#Region "Form INIT Area"
    ''' <summary>
    ''' Cancels the close when the user declines to discard unsaved edits. An exception from the
    ''' check is swallowed, so the window then closes.
    ''' </summary>
    Private Sub wndGameResults_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            If AreThereRecordsNotSaved() = True Then
                e.Cancel = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when something is dirty and the user answers no to continuing. With
    ''' nothing dirty, bSaveDecision stays True and the function returns False; with dirty rows and
    ''' a yes answer it also returns False, so the edits are dropped.
    ''' </summary>
    Private Function AreThereRecordsNotSaved() As Boolean
        Try
            Dim bSaveDecision As Boolean = True
            Dim bIsDirty As Boolean = False

            ' The game counts as dirty after a key press in the report box; see
            ' txtGameResults_KeyDown.
            If Not myGame Is Nothing Then
                If myGame.IsDirty Then
                    bIsDirty = True
                End If
            End If
            ' All four lists are checked, so edits left in a grid's list count even after that
            ' grid has switched away and not been reloaded.
            If Not lstPlayerGoals Is Nothing Then
                Dim myUnsaved = From unsaved In lstPlayerGoals
                                Where unsaved.IsDirty
                                Select unsaved
                If myUnsaved.Count > 0 Then
                    bIsDirty = True
                End If
            End If
            If Not lstOpponentGoals Is Nothing Then
                Dim myUnsaved = From unsaved In lstOpponentGoals
                                Where unsaved.IsDirty
                                Select unsaved
                If myUnsaved.Count > 0 Then
                    bIsDirty = True
                End If
            End If
            If Not lstPlayerStats Is Nothing Then
                Dim myUnsaved = From unsaved In lstPlayerStats
                                Where unsaved.IsDirty
                                Select unsaved
                If myUnsaved.Count > 0 Then
                    bIsDirty = True
                End If
            End If
            If Not lstOpponentStats Is Nothing Then
                Dim myUnsaved = From unsaved In lstOpponentStats
                                Where unsaved.IsDirty
                                Select unsaved
                If myUnsaved.Count > 0 Then
                    bIsDirty = True
                End If
            End If
            If bIsDirty Then
                bSaveDecision = notify.QuestionNotification("There are unsaved records. Continue?", "Continue?")
            End If
            ' Inverted because the question asks whether to continue, while callers want to know
            ' whether to stop.
            Return Not bSaveDecision
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Creates the helper objects before anything else so the error path can use notify, then fills
    ''' the window from myGame.
    ''' </summary>
    Private Sub wndGameResults_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            notify = New clsNotify
            util = New clsUtilityLib
            game = New clsGames
            season = New clsSeasons
            fields = New clsResultFields
            goals = New clsGoals
            results = New clsFieldResults

            ' GameRec is write-only and set by the caller; without it nothing below can run.
            If myGame Is Nothing Then
                Throw New Exception("Programming Error! No Game Passed In.")
            End If
            mySeason = season.GetSeasonForSeasonID(myGame.Season_ID)
            lblSeason.Content = mySeason.Team_Name & " - " & mySeason.Season_Name
            ' Marks the game unchanged so that loading it does not count as an edit for the
            ' closing check.
            myGame.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            ' Binding comes before SetupWindow and ShowScore; the score and labels read myGame
            ' directly, while these controls take it as their DataContext.
            BindGameToControls()
            SetupWindow()
            ShowScore()
            DisplayMsg("Window Loaded!")
        Catch ex As Exception
            Dim Err As New clsErrorHandler
            Dim sError As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not load window.", sError, Err.InsertError(sError), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Gives the report box, the state indicator, the save button and myMod the game record as
    ''' their DataContext so their XAML bindings resolve against it.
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

#End Region

#Region "Form Setup Area"
    ''' <summary>
    ''' Fills the header labels and loads both combo boxes with the stat fields, putting a Goals
    ''' entry on top.
    ''' </summary>
    Private Sub SetupWindow()
        Try
            ' Goals is not a stored field, so a pseudo entry is built with Field_ID -1; the
            ' selection handlers treat -1 as goals mode. The same instance goes into both lists.
            Dim ourGoals As New clsResultFieldsRec
            ourGoals.Field_ID = -1
            ourGoals.Field_Name = "Goals"
            ourGoals.Is_Active = True
            ourGoals.Track_For_Us = True
            ourGoals.Track_For_Them = True

            lblGameNum.Content = myGame.Game_Number
            lblGameDate.Content = myGame.GameDateStr
            lblOpponent.Content = myGame.Played_Against
            ' The first argument is True for our list and False for the opponent list; the second
            ' is True in both calls.
            lstOurResultFields = fields.GetResultFields(True, True)
            lstOurResultFields.Insert(0, ourGoals)
            cbOurStatTypes.DataContext = lstOurResultFields
            ' A Binding with no path binds ItemsSource to the DataContext itself, that is, to the
            ' list just assigned.
            Dim myChoiceBinding As New Binding
            cbOurStatTypes.SetBinding(ItemsControl.ItemsSourceProperty, myChoiceBinding)
            cbOurStatTypes.SelectedValuePath = "Field_ID"
            cbOurStatTypes.DisplayMemberPath = "Field_Name"
            ' Index 0 is the inserted Goals entry, so each grid starts on goals.
            cbOurStatTypes.SelectedIndex = 0

            lstTheirResultFields = fields.GetResultFields(False, True)
            lstTheirResultFields.Insert(0, ourGoals)
            cbTheirStatTypes.DataContext = lstTheirResultFields
            myChoiceBinding = New Binding
            cbTheirStatTypes.SetBinding(ItemsControl.ItemsSourceProperty, myChoiceBinding)
            cbTheirStatTypes.SelectedValuePath = "Field_ID"
            cbTheirStatTypes.DisplayMemberPath = "Field_Name"
            cbTheirStatTypes.SelectedIndex = 0
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds our grid's columns from scratch, because the number of break columns comes from the
    ''' season and the grid is rebound to a different row type on each switch.
    ''' </summary>
    Private Sub SetupPlyrDataGrid()
        Try
            Dim colText As DataGridTextColumn
            Dim breaksText As String = "Quarter "

            dgPlyrResults.Columns.Clear()
            Dim FirstColumn As New DataGridTemplateColumn
            ' The first column is a Canvas whose background is bound to each row's RowHeaderColor,
            ' giving every row a colored marker cell.
            Dim c As New FrameworkElementFactory(GetType(Canvas))
            c.SetBinding(Canvas.BackgroundProperty, New Binding("RowHeaderColor"))
            Dim t As New DataTemplate
            t.VisualTree = c
            FirstColumn.CellTemplate = t
            dgPlyrResults.Columns.Add(FirstColumn)

            ' Player_ID is bound but hidden, so it is kept in the columns without being shown.
            colText = New DataGridTextColumn
            colText.Header = "Player_ID"
            colText.Binding = New Binding("Player_ID")
            colText.Visibility = Windows.Visibility.Hidden
            dgPlyrResults.Columns.Add(colText)

            colText = New DataGridTextColumn
            colText.Header = "Player Name"
            colText.Binding = New Binding("Player_Name")
            colText.IsReadOnly = True
            dgPlyrResults.Columns.Add(colText)


            ' Exactly two breaks are labeled as halves, any other count as quarters: 2 gives "Half
            ' 1", "Half 2"; 4 gives "Quarter 1" to "Quarter 4"; 0 adds no break columns.
            If mySeason.Number_Of_Breaks = 2 Then
                breaksText = "Half "
            End If
            For bi As Integer = 1 To mySeason.Number_Of_Breaks
                colText = New DataGridTextColumn
                colText.Header = breaksText & bi
                ' Column n binds to Break_n_Total, so the row types must expose one such property
                ' for each break the season can have.
                colText.Binding = New Binding("Break_" & bi & "_Total")
                dgPlyrResults.Columns.Add(colText)
            Next

            ' The total is read-only here; it is what the save filters compare with 0.
            Dim totalText As New DataGridTextColumn
            totalText.Header = "Total"
            totalText.Binding = New Binding("All_Break_Total")
            totalText.CellStyle = FindResource("StatTotalsStyle")
            totalText.IsReadOnly = True
            dgPlyrResults.Columns.Add(totalText)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
#End Region

#Region "Screen Field Actions"
    ''' <summary>
    ''' On new stat type selected - have to save 
    ''' </summary>
    Private Sub cbOurStatTypes_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' Saves the view being left. iOurStatType still holds the previous field, so goals mode
        ' checks the goals list and stat mode checks the stats list.
        Try
            If iOurStatType = -1 Then
                If Not lstPlayerGoals Is Nothing Then
                    Dim myGoals = From unsaved In lstPlayerGoals
                                  Where unsaved.IsDirty
                                  Select unsaved
                    If myGoals.Count > 0 Then
                        ' SaveGoals writes both sides' goals, so answering yes here also saves
                        ' unsaved opponent goals.
                        If notify.QuestionNotification("Save entered goals?", "Continue?") Then
                            SaveGoals()
                            ShowScore()
                            bGameSaved = True
                            DisplayMsg("Updated Game")
                        End If
                    End If
                End If
            Else
                If Not lstPlayerStats Is Nothing Then
                    Dim myStats = From unsaved In lstPlayerStats
                                  Where unsaved.IsDirty
                                  Select unsaved
                    If myStats.Count > 0 Then
                        ' A no answer drops these edits: the grid is reloaded from storage below.
                        If notify.QuestionNotification("Saved entered stats?", "Continue?") Then
                            SaveOurStats()
                            bGameSaved = True
                        End If
                    End If
                End If
            End If

            ' Columns are rebuilt before the new field is stored and the rows bound; the goals and
            ' stats row types both bind to the same break and total column names.
            SetupPlyrDataGrid()
            ' SelectedValue is the selected entry's Field_ID because SelectedValuePath is
            ' Field_ID; -1 is the Goals entry.
            iOurStatType = cbOurStatTypes.SelectedValue
            If iOurStatType = -1 Then
                BindPlyrGoalsToGrid()
                ' Goals are saved with the main save button, so the stat save button is hidden
                ' while goals are shown.
                cmdSaveOurStats.Visibility = Windows.Visibility.Hidden
            Else
                BindPlyrResultsToGrid(cbOurStatTypes.SelectedValue)
                cmdSaveOurStats.Visibility = Windows.Visibility.Visible
            End If
        Catch ex As Exception
            Dim Err As New clsErrorHandler
            Dim sError As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not change selection.", sError, Err.InsertError(sError), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' On new stat type selected - have to save 
    ''' </summary>
    Private Sub cbTheirStatTypes_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' Mirror of cbOurStatTypes_SelectionChanged for the opponent grid, using the opponent
        ' lists and iTheirStatType.
        Try
            If iTheirStatType = -1 Then
                If Not lstOpponentGoals Is Nothing Then
                    Dim myGoals = From unsaved In lstOpponentGoals
                                  Where unsaved.IsDirty
                                  Select unsaved
                    If myGoals.Count > 0 Then
                        ' SaveGoals writes both sides, so unsaved goals for our players are saved
                        ' too.
                        If notify.QuestionNotification("Save entered goals?", "Continue?") Then
                            SaveGoals()
                            ShowScore()
                            bGameSaved = True
                            DisplayMsg("Updated Game")
                        End If
                    End If
                End If
            Else
                If Not lstOpponentStats Is Nothing Then
                    Dim myStats = From unsaved In lstOpponentStats
                                  Where unsaved.IsDirty
                                  Select unsaved
                    If myStats.Count > 0 Then
                        If notify.QuestionNotification("Saved entered stats?", "Continue?") Then
                            SaveTheirStats()
                            bGameSaved = True
                        End If
                    End If
                End If
            End If

            ' The opponent grid is rebuilt before iTheirStatType is updated, as on our side.
            SetupOppDataGrid()
            iTheirStatType = cbTheirStatTypes.SelectedValue
            If iTheirStatType = -1 Then
                BindOppGoalsToDataGrid()
                cmdSaveTheirStats.Visibility = Windows.Visibility.Hidden
            Else
                BindOpponentResultsToGrid(cbTheirStatTypes.SelectedValue)
                cmdSaveTheirStats.Visibility = Windows.Visibility.Visible
            End If
        Catch ex As Exception
            Dim Err As New clsErrorHandler
            Dim sError As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not change selection.", sError, Err.InsertError(sError), "Program Error")
        End Try
    End Sub

#Region "Player Field Actions"


#Region "Grid Binds"
    ''' <summary>
    ''' Reloads our goals for the game from storage and shows them, which also leaves the rows with
    ''' the state they were loaded with.
    ''' </summary>
    Private Sub BindPlyrGoalsToGrid()
        Try
            lstPlayerGoals = goals.GetGoalsForGame(myGame.Season_ID, myGame.Game_ID, True)

            Dim gridBind As New Binding
            ' Clearing the DataContext first makes the change register even when the new list is
            ' the same object as the old one.
            dgPlyrResults.DataContext = Nothing
            dgPlyrResults.DataContext = lstPlayerGoals
            dgPlyrResults.SetBinding(ItemsControl.ItemsSourceProperty, gridBind)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the stored results for iOurStatType, so callers must set that field before calling;
    ''' the argument passed in is not read.
    ''' </summary>
    Private Sub BindPlyrResultsToGrid(ByVal iFieldID As Integer)
        Try
            lstPlayerStats = results.GetResultsForGame(mySeason.Season_ID, myGame.Game_ID, iOurStatType, True)
            Dim bind As New Binding
            dgPlyrResults.DataContext = Nothing
            dgPlyrResults.DataContext = lstPlayerStats
            dgPlyrResults.SetBinding(ItemsControl.ItemsSourceProperty, bind)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

#End Region

#End Region

#Region "Opponent Field Actions"
    ''' <summary>
    ''' Same layout as the player grid without the hidden Player_ID and the Player Name columns:
    ''' marker, one column per break, then Total.
    ''' </summary>
    Private Sub SetupOppDataGrid()
        Try
            Dim colText As DataGridTextColumn
            Dim breaksText As String = "Quarter "

            dgOppResults.Columns.Clear()

            Dim FirstColumn As New DataGridTemplateColumn
            Dim c As New FrameworkElementFactory(GetType(Canvas))
            c.SetBinding(Canvas.BackgroundProperty, New Binding("RowHeaderColor"))
            Dim t As New DataTemplate
            t.VisualTree = c
            FirstColumn.CellTemplate = t
            dgOppResults.Columns.Add(FirstColumn)

            ' Two breaks give "Half" headers, any other count "Quarter" headers.
            If mySeason.Number_Of_Breaks = 2 Then
                breaksText = "Half "
            End If
            For bi As Integer = 1 To mySeason.Number_Of_Breaks
                colText = New DataGridTextColumn
                colText.Header = breaksText & bi
                colText.Binding = New Binding("Break_" & bi & "_Total")
                dgOppResults.Columns.Add(colText)
            Next

            Dim totalText As New DataGridTextColumn
            totalText.Header = "Total"
            totalText.Binding = New Binding("All_Break_Total")
            totalText.CellStyle = FindResource("StatTotalsStyle")
            dgOppResults.Columns.Add(totalText)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

#Region "Grid Binds"
    ''' <summary>
    ''' Reloads the opponent goals for the game; the third argument False selects the opponent side,
    ''' as True does for ours.
    ''' </summary>
    Private Sub BindOppGoalsToDataGrid()
        Try
            lstOpponentGoals = goals.GetGoalsForGame(myGame.Season_ID, myGame.Game_ID, False)

            Dim gridBind As New Binding
            dgOppResults.DataContext = Nothing
            dgOppResults.DataContext = lstOpponentGoals
            dgOppResults.SetBinding(ItemsControl.ItemsSourceProperty, gridBind)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the opponent results for iTheirStatType, which the selection handler sets before
    ''' calling.
    ''' </summary>
    Private Sub BindOpponentResultsToGrid(ByVal iFieldID As Integer)
        Try
            lstOpponentStats = results.GetResultsForGame(mySeason.Season_ID, myGame.Game_ID, iTheirStatType, False)
            Dim bind As New Binding
            dgOppResults.DataContext = Nothing
            dgOppResults.DataContext = lstOpponentStats
            dgOppResults.SetBinding(ItemsControl.ItemsSourceProperty, bind)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

#End Region

#End Region

#End Region

#Region "Function Button Action"
    ''' <summary>
    ''' Saves goals first so that myGame holds the recounted score when UpdateGame writes the game,
    ''' then copies in the report text and refreshes the score boxes.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            SaveGoals()
            ' The report text is copied by hand from the box before the game is written.
            myGame.Game_Results = txtGameResults.Text
            game.UpdateGame(myGame)
            ShowScore()
            bGameSaved = True
            DisplayMsg("Updated Game")
        Catch ex As Exception
            Dim Err As New clsErrorHandler
            Dim sError As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not save record.", sError, Err.InsertError(sError), "Program Error")
        End Try
    End Sub

#Region "Common Data Actions"
    ''' <summary>
    ''' Copies the score from myGame, so it only changes after SaveGoals has recounted it.
    ''' </summary>
    Private Sub ShowScore()
        Try
            txtOurScore.Text = myGame.Our_Goals
            txtTheirScore.Text = myGame.Their_Goals
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
#End Region
#Region "Player Data Actions"

    ''' <summary>
    ''' Replaces all stored goals for the game, both sides, with the rows in the two lists. A row is
    ''' written only when its All_Break_Total is above 0: a player with 1 goal in the first break
    ''' and 2 in the second is stored, while a player with 0 in every break is left out.
    ''' </summary>
    Private Sub SaveGoals()
        Try
            ' Both sides are deleted before anything is added, so a failure partway leaves the
            ' game with only the goals written so far.
            goals.DeleteGoalsForGame(myGame.Game_ID, True)
            goals.DeleteGoalsForGame(myGame.Game_ID, False)
            ' The query is read by the For Each loop, after the deletes have run.
            Dim newGoals = From myGoals In lstPlayerGoals
                           Where myGoals.All_Break_Total > 0 Select myGoals
            For Each goal In newGoals
                goals.AddGoals(goal)
            Next
            Dim theirGoals = From myGoals In lstOpponentGoals
                             Where myGoals.All_Break_Total > 0 Select myGoals
            For Each goal In theirGoals
                goals.AddGoals(goal)
            Next
            ' Both lists are reloaded from storage, so the rows come back without the edited
            ' state. A grid is rebound only while it shows goals.
            If iOurStatType = -1 Then
                BindPlyrGoalsToGrid()
            Else
                lstPlayerGoals = goals.GetGoalsForGame(myGame.Season_ID, myGame.Game_ID, True)
            End If
            If iTheirStatType = -1 Then
                BindOppGoalsToDataGrid()
            Else
                lstOpponentGoals = goals.GetGoalsForGame(myGame.Season_ID, myGame.Game_ID, False)
            End If
            ' The score is recounted from storage rather than summed from the lists. SaveGoals
            ' does not write the game record itself; only cmdSave_Click follows it with
            ' game.UpdateGame.
            myGame.Our_Goals = goals.GetGoalCountForGame(myGame.Game_ID, True)
            myGame.Their_Goals = goals.GetGoalCountForGame(myGame.Game_ID, False)
            DisplayMsg("Goals Saved")
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
#End Region

#Region "Stat Data Actions"
    ''' <summary>
    ''' Saves our rows for the field currently shown; the button is visible only outside goals mode.
    ''' </summary>
    Private Sub cmdSaveOurStats_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            SaveOurStats()
            DisplayMsg("Stats Saved!")
            bGameSaved = True
        Catch ex As Exception
            Dim Err As New clsErrorHandler
            Dim sError As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not save stats.", sError, Err.InsertError(sError), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the stored results for our side and the current field with the rows whose total is
    ''' above 0, then reloads them, which gives the rows their stored state again.
    ''' </summary>
    Private Sub SaveOurStats()
        Try
            ' Only the current field is deleted; results for other fields stay as they are.
            results.DeleteResultForGameAndFieldID(myGame.Game_ID, iOurStatType, True)
            Dim newStat = From myStats In lstPlayerStats
                          Where myStats.All_Break_Total > 0 Select myStats
            For Each stats In newStat
                results.AddResults(stats)
            Next


            ' Reloading replaces lstPlayerStats, so the earlier list and its edits are dropped.
            BindPlyrResultsToGrid(cbOurStatTypes.SelectedValue)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the opponent rows for the field shown in the opponent grid.
    ''' </summary>
    Private Sub cmdSaveTheirStats_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            SaveTheirStats()
            DisplayMsg("Stats Saved!")
            bGameSaved = True
        Catch ex As Exception
            Dim Err As New clsErrorHandler
            Dim sError As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not save stats.", sError, Err.InsertError(sError), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Same replace-and-reload as SaveOurStats for the opponent side and iTheirStatType.
    ''' </summary>
    Private Sub SaveTheirStats()
        Try
            results.DeleteResultForGameAndFieldID(myGame.Game_ID, iTheirStatType, False)
            Dim newStat = From myStats In lstOpponentStats
                          Where myStats.All_Break_Total > 0 Select myStats
            For Each stats In newStat
                results.AddResults(stats)
            Next
            BindOpponentResultsToGrid(cbTheirStatTypes.SelectedValue)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
#End Region
#End Region

#Region "Status Msg Processor"
    ''' <summary>
    ''' Shows a message with the time added by AddTimeToMsg and colors the status bar for success or
    ''' error; success is the default.
    ''' </summary>
    Private Sub DisplayMsg(ByVal sMsg As String, Optional ByVal bIsSuccessMsg As Boolean = True)
        Try
            Me.lblActivityMsg.Content = util.AddTimeToMsg(sMsg)
            ' IIf evaluates both arguments, so both styles are looked up on every call and both
            ' resources must exist; FindResource throws when one is missing.
            Me.statMsgs.Style = CType(IIf(bIsSuccessMsg, Me.FindResource("ActivityMsgSuccess"), Me.FindResource("ActivityMsgError")), Style)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
#End Region

#Region "Changed Methods"
    ''' <summary>
    ''' Marks the game modified on the first key press so the closing check sees the report as
    ''' edited. Any key counts, navigation keys too, and errors are ignored.
    ''' </summary>
    Private Sub txtGameResults_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles txtGameResults.KeyDown
        Try
            ' Only the first change needs to set the state; later keys leave it as Modified.
            If Not myGame.IsDirty Then
                myGame.EntityState = clsDirtyDog.EntityStateEnum.Modified
                myGame.RowHeaderPropChange()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Marks the edited row modified so its marker changes and the dirty checks find it. The row's
    ''' type depends on the mode: goals rows in goals mode, field result rows otherwise.
    ''' </summary>
    Private Sub dgPlyrResults_CellEditEnding(ByVal sender As System.Object, ByVal e As System.Windows.Controls.DataGridCellEditEndingEventArgs) Handles dgPlyrResults.CellEditEnding
        Try
            ' The cast has to follow iOurStatType, which always matches what the grid holds
            ' because the grid is rebound whenever the field changes.
            If iOurStatType = -1 Then
                Dim plyrGoal As clsPlayerGoalTotals = e.Row.Item

                ' This event also fires when an edit is cancelled, so a cancelled edit still marks
                ' the row modified.
                If Not plyrGoal.IsDirty Then
                    plyrGoal.EntityState = clsDirtyDog.EntityStateEnum.Modified
                    plyrGoal.RowHeaderPropChange()
                End If
            Else
                Dim plyrStats As clsFieldResultsRec = e.Row.Item
                If Not plyrStats.IsDirty Then
                    plyrStats.EntityState = clsDirtyDog.EntityStateEnum.Modified
                    plyrStats.RowHeaderPropChange()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Mirror of dgPlyrResults_CellEditEnding for the opponent grid, keyed on iTheirStatType.
    ''' </summary>
    Private Sub dgOppResults_CellEditEnding(ByVal sender As System.Object, ByVal e As System.Windows.Controls.DataGridCellEditEndingEventArgs) Handles dgOppResults.CellEditEnding
        Try
            If iTheirStatType = -1 Then
                Dim plyrGoal As clsPlayerGoalTotals = e.Row.Item
                If Not plyrGoal.IsDirty Then
                    plyrGoal.EntityState = clsDirtyDog.EntityStateEnum.Modified
                    plyrGoal.RowHeaderPropChange()
                End If
            Else
                Dim plyrStats As clsFieldResultsRec = e.Row.Item
                If Not plyrStats.IsDirty Then
                    plyrStats.EntityState = clsDirtyDog.EntityStateEnum.Modified
                    plyrStats.RowHeaderPropChange()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Public Access"
    ''' <summary>
    ''' Must be set before the window loads; Loaded throws when it is missing.
    ''' </summary>
    Public WriteOnly Property GameRec() As clsGameRec
        Set(ByVal value As clsGameRec)
            myGame = value
        End Set
    End Property
    ''' <summary>
    ''' True once any save has run in this window, even if later edits were discarded.
    ''' </summary>
    Public ReadOnly Property Game_Saved() As Boolean
        Get
            Return bGameSaved
        End Get
    End Property
#End Region


End Class
