' Shows a team's per-player season statistics as a data grid and a chart, and lets the user switch
' the season and the statistic shown. The caller must set SeasonRec before the window loads;
' Window_Loaded then fills the header, both combo boxes and the first data set. Both selection
' handlers send goals and assists (Field_ID -1 and 0) to LoadChartData and every other field to
' LoadFieldResultChartData. Each of these reloads rebuilds the grid columns through
' SetupPlyrDataGrid. Inner methods wrap errors with a "Class.Method->" prefix, and the event
' handlers log them and show a notification.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Reflection
Imports System.Collections.Generic

Public Class wndPlayerResults
   ''' <summary>
   ''' Loads goal and assist totals; it is created in Window_Loaded, so it is only usable after
   ''' that.
   ''' </summary>
   Private goal As clsGoals
   ''' <summary>
   ''' Season being shown; it comes from SeasonRec and is replaced whenever the season combo
   ''' changes.
   ''' </summary>
   Private mySeason As clsSeasonRec
   Private notify As clsNotify
   ''' <summary>
   ''' Stays False until every load step succeeds, so selection events raised while the combos are
   ''' filled do not reload data early.
   ''' </summary>
   Private bWindowLoaded As Boolean = False
   ''' <summary>
   ''' Steps run in order: header, seasons, stat types, then data, because LoadChartData reads the
   ''' stat type combo's selected value.
   ''' </summary>
   Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

      Try
         goal = New clsGoals
         notify = New clsNotify
         ' Without a season, every later step would fail, so this stops early with a clear message
         ' that reaches the handler below.
         If mySeason Is Nothing Then
            Throw New Exception("Programming Error! Season not passed in to this window.")
         End If

         SetSeasonHeaderText()

         LoadSeasonComboBox()
         LoadStatTypeComboBox()
         LoadChartData()

         bWindowLoaded = True
      Catch ex As Exception
         ' Logs the wrapped message chain, such as
         ' "wndPlayerResults.Window_Loaded->wndPlayerResults.LoadChartData->...", and passes the
         ' logged result on to the notification.
         Dim err As New clsErrorHandler
         Dim errorMsg As String = MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & MethodInfo.GetCurrentMethod().Name & "->" & ex.Message
         notify.ErrorNotification("Could not load window.", errorMsg, err.InsertError(errorMsg), "Program Error")
      End Try
   End Sub
   Private Sub SetSeasonHeaderText()
      Try
         lblSeason.Content = mySeason.Team_Name & " - " & mySeason.Season_Name
      Catch ex As Exception
         Throw New Exception(MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
      End Try
   End Sub
   Private Sub LoadSeasonComboBox()
      Try
         ' Lists the team's seasons so the user can move between them. The empty-path binding set
         ' below binds ItemsSource to this DataContext collection itself.
         Dim SeasonRecs As New ObservableCollection(Of clsSeasonRec)
         Dim Seasons As New clsSeasons
         Dim myBinding As New Binding

         SeasonRecs = Seasons.GetSeasonsForTeam(mySeason.Team_ID, Nothing, True)
         cbSeasons.DisplayMemberPath = "Season_Name"
         cbSeasons.SelectedValuePath = "Season_ID"
         cbSeasons.DataContext = SeasonRecs

         cbSeasons.SetBinding(cbSeasons.ItemsSourceProperty, myBinding)
         ' Selects the entry whose Season_ID matches the season passed in, so the combo opens on
         ' the current season.
         cbSeasons.SelectedValue = (mySeason.Season_ID)

      Catch ex As Exception
         Throw New Exception(MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
      End Try
   End Sub
   Private Sub LoadStatTypeComboBox()
      Try
         Dim myResultFieldRecs As New ObservableCollection(Of clsResultFieldsRec)
         Dim myResultFields As New clsResultFields
         ' Goals and assists are not database result fields, so they are added by hand. Their IDs,
         ' -1 and 0, let the handlers tell them apart from stored fields, which are treated as
         ' having IDs of 1 or more.
         Dim myGoalsRec As New clsResultFieldsRec
         myGoalsRec.Field_ID = -1
         myGoalsRec.Field_Name = "Goals"
         myGoalsRec.Is_Active = True
         myGoalsRec.Track_For_Us = True
         myGoalsRec.Track_For_Them = True

         Dim myAssistsRec As New clsResultFieldsRec
         myAssistsRec.Field_ID = 0
         myAssistsRec.Field_Name = "Assists"
         myAssistsRec.Is_Active = True
         myAssistsRec.Track_For_Us = True
         myAssistsRec.Track_For_Them = False

         'Get field results settings from database for our team (add goals and assists to the list).
         myResultFieldRecs = myResultFields.GetResultFields(True, True)
         ' Inserted at the front, so index 0 is Goals, which is the default selection below, and
         ' index 1 is Assists.
         myResultFieldRecs.Insert(0, myGoalsRec)
         myResultFieldRecs.Insert(1, myAssistsRec)

         cbOurStatTypes.DataContext = myResultFieldRecs

         Dim myBinding As New Binding

         cbOurStatTypes.SetBinding(cbOurStatTypes.ItemsSourceProperty, myBinding)
         cbOurStatTypes.SelectedValuePath = "Field_ID"
         cbOurStatTypes.DisplayMemberPath = "Field_Name"
         cbOurStatTypes.SelectedIndex = 0


      Catch ex As Exception
         Throw New Exception(MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
      End Try
   End Sub
   Private Sub LoadChartData()
      Try
         Dim myBinding As New Binding
         ' In this VB declaration both variables get their own new collection; the grid's copy
         ' keeps every record, while the chart's list is trimmed.
         Dim mySeasonPlyrGoalRecs, myDataGridPlyrGoalRecs As New ObservableCollection(Of clsPlayerGoalTotals)
         Dim bIsGoals As Boolean = True

         ' -1 means Goals; any other value that reaches here (0) means Assists.
         bIsGoals = (cbOurStatTypes.SelectedValue = -1)

         If bIsGoals Then
            mySeasonPlyrGoalRecs = goal.GetGoalsForSeason(mySeason.Season_ID, True)
         Else
            mySeasonPlyrGoalRecs = goal.GetAssistsForSeason(mySeason.Season_ID, True)
         End If
         ' Copies every record, including the final all-players total, for the grid before the
         ' chart list loses that total.
         For Each PlyrGoalRec As clsPlayerGoalTotals In mySeasonPlyrGoalRecs
            myDataGridPlyrGoalRecs.Add(PlyrGoalRec)
         Next
         SetupPlyrDataGrid()

         dgPlyrResults.DataContext = myDataGridPlyrGoalRecs
         dgPlyrResults.SetBinding(dgPlyrResults.ItemsSourceProperty, myBinding)
         'remove the last record (all players).
         mySeasonPlyrGoalRecs.RemoveAt(mySeasonPlyrGoalRecs.Count - 1)
         myChart.Title = If(bIsGoals, "Goals", "Assists")
         myChart.LegendTitle = If(bIsGoals, "Goals", "Assists")

         'Reverse the list of objects.
         'This ensures the leader (highest total) is at the top of the list. This needs to be done backwards when displaying on graph (bottom to top).
         If mySeasonPlyrGoalRecs.Count = 0 Then
            ' Adds a blank record so the chart still has an item to bind when no player has a
            ' total.
            mySeasonPlyrGoalRecs.Add(New clsPlayerGoalTotals)
         End If
         ' Enumerable.Reverse puts the chart's list in reverse order. Because the chart draws from
         ' the bottom up, [A, B] becomes [B, A] and the leader, A, appears at the top.
         myChart.DataContext = mySeasonPlyrGoalRecs.Reverse()

      Catch ex As Exception
         Throw New Exception(MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
      End Try
   End Sub
   ''' <summary>
   ''' Works like LoadChartData, but for a stored result field, using the field's name as the chart
   ''' title.
   ''' </summary>
   Private Sub LoadFieldResultChartData(ByVal myStatType As clsResultFieldsRec)
      Try
         Dim myBinding As New Binding
         Dim mySeasonFieldResultsRecs, myDataGridFieldResultRecs As New ObservableCollection(Of clsFieldResultsRec)
         Dim FieldResults As New clsFieldResults

         mySeasonFieldResultsRecs = FieldResults.GetResultsForSeasonAndFieldID(mySeason.Season_ID, myStatType.Field_ID, True)
         For Each SeasonResultRec As clsFieldResultsRec In mySeasonFieldResultsRecs
            myDataGridFieldResultRecs.Add(SeasonResultRec)
         Next
         SetupPlyrDataGrid()

         dgPlyrResults.DataContext = myDataGridFieldResultRecs
         dgPlyrResults.SetBinding(dgPlyrResults.ItemsSourceProperty, myBinding)
         'remove the last record (all players).
         mySeasonFieldResultsRecs.RemoveAt(mySeasonFieldResultsRecs.Count - 1)

         'Reverse the list of objects.
         'This ensures the player with the largest value is at the top of the list. This needs to be done backwards when displaying on graph (bottom to top).
         If mySeasonFieldResultsRecs.Count = 0 Then
            mySeasonFieldResultsRecs.Add(New clsFieldResultsRec)
         End If
         myChart.DataContext = mySeasonFieldResultsRecs.Reverse()
         myChart.Title = myStatType.Field_Name
         myChart.LegendTitle = myStatType.Field_Name
      Catch ex As Exception
         Throw New Exception(MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
      End Try
   End Sub
   Private Sub SetupPlyrDataGrid()
      Dim myDataGridColumn As DataGridTextColumn
      Dim myBinding As Binding
      Dim sQuarter As String = "Quarter "
      ' Columns are rebuilt on each load because the season's break count can differ between
      ' seasons.
      dgPlyrResults.Columns.Clear()

      myDataGridColumn = New DataGridTextColumn
      myDataGridColumn.Header = "Player_ID"
      myBinding = New Binding("Player_ID")
      myDataGridColumn.Binding = myBinding
      ' Player_ID is kept as a bound but hidden column.
      myDataGridColumn.Visibility = Visibility.Hidden
      dgPlyrResults.Columns.Add(myDataGridColumn)

      myDataGridColumn = New DataGridTextColumn
      myDataGridColumn.Header = "Player Name"
      myBinding = New Binding("Player_Name")
      myDataGridColumn.Binding = myBinding
      dgPlyrResults.Columns.Add(myDataGridColumn)

      ' Two breaks are labelled as halves, and any other count as quarters. For example, 4 gives
      ' "Quarter 1" to "Quarter 4" and 2 gives "Half 1" and "Half 2". A count of 0 adds no break
      ' columns.
      If mySeason.Number_Of_Breaks = 2 Then
         sQuarter = "Half "
      End If

      For i As Integer = 1 To mySeason.Number_Of_Breaks
         Dim BreakDataGridColumn As DataGridTextColumn
         BreakDataGridColumn = New DataGridTextColumn
         BreakDataGridColumn.Header = sQuarter & i
         ' Each column binds to a property named by its break number, such as Break_3_Total for i
         ' = 3.
         BreakDataGridColumn.Binding = New Binding("Break_" & i & "_Total")
         dgPlyrResults.Columns.Add(BreakDataGridColumn)
      Next

      Dim TotalDataGridColumn As DataGridTextColumn
      TotalDataGridColumn = New DataGridTextColumn
      TotalDataGridColumn.Header = "Total"
      TotalDataGridColumn.Binding = New Binding("All_Break_Total")
      ' FindResource throws if StatTotalsStyle is not defined in the window's reachable resources.
      TotalDataGridColumn.CellStyle = Me.FindResource("StatTotalsStyle")
      dgPlyrResults.Columns.Add(TotalDataGridColumn)
   End Sub
   Private Sub cbSeasons_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
      Try
         'Get the new season to display.
         mySeason = cbSeasons.SelectedItem
         'Set the new season name.
         SetSeasonHeaderText()
         If bWindowLoaded Then
            'Change to the new season data to display.
            If cbOurStatTypes.SelectedValue < 1 Then
               LoadChartData()
            Else
               LoadFieldResultChartData(cbOurStatTypes.SelectedItem)
            End If
         End If
      Catch ex As Exception
         Dim err As New clsErrorHandler
         Dim errorMsg As String = MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & MethodInfo.GetCurrentMethod().Name & "->" & ex.Message
         notify.ErrorNotification("Could not load season records.", errorMsg, err.InsertError(errorMsg), "Program Error")
      End Try

   End Sub
   ''' <summary>
   ''' Has to be set before the window is shown, or Window_Loaded reports an error.
   ''' </summary>
   Public WriteOnly Property SeasonRec As clsSeasonRec
      Set(value As clsSeasonRec)
         mySeason = value
      End Set
   End Property

   Private Sub cbOurStatTypes_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
      Try
         'Change to the new season data to display.
         If bWindowLoaded Then
            ' Uses the same split as the season handler, but always keeps the current season.
            If cbOurStatTypes.SelectedValue < 1 Then
               LoadChartData()
            Else
               LoadFieldResultChartData(cbOurStatTypes.SelectedItem)
            End If
         End If
      Catch ex As Exception
         Dim err As New clsErrorHandler
         Dim errorMsg As String = MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & MethodInfo.GetCurrentMethod().Name & "->" & ex.Message
         notify.ErrorNotification("Could not change selection.", errorMsg, err.InsertError(errorMsg), "Program Error")
      End Try
   End Sub


End Class
