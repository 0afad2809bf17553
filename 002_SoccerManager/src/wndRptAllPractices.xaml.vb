' Shows practices for one or more teams in a searchable grid and opens a chosen practice in
' detail. On load it fills the team list and selects every team. A change of team selection
' reloads practices from the plan object, then binding filters them by the search box and sorts
' them newest first. Typing in the search box only rebinds the list already loaded. Helpers
' rethrow errors with their class and method name prefixed, and the event handlers turn them into
' a user notification plus a logged error.
Imports System
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Windows.Controls

Public Class wndRptAllPractices

    ''' <summary>
    ''' Created on load and used by the event handlers to report errors.
    ''' </summary>
    Private notify As clsNotify
    Private practices As clsPracticePlan
    ''' <summary>
    ''' Holds the practices fetched by the last CreateRpt call; BindData filters this list rather
    ''' than querying again.
    ''' </summary>
    Private lstAllPractices As New ObservableCollection(Of clsAllPracticeRec)

    Private Sub wndRptAllPractices_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Try
            notify = New clsNotify
            practices = New clsPracticePlan

            LoadTeams()

        Catch ex As Exception
            Dim myError As New clsErrorHandler
            Dim sError As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not load window.", sError, myError.InsertError(sError), "Program Error")
        End Try

    End Sub


    Private Sub LoadTeams()
        Try
            Dim util As New clsLineupUtilLib

            util.FillTeamsListBox(lstTeams)

            ' Starts with every team selected, so the team filter begins unrestricted.
            lstTeams.SelectAll()
        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Sub

    
    Private Sub CreateRpt()

        Try
            Dim myTeamList As New List(Of Integer)

            ' With no team selected the report falls back to every team in the list, so clearing
            ' the selection never yields an empty team filter.
            If lstTeams.SelectedItems.Count > 0 Then
                For Each team As clsTeamRec In lstTeams.SelectedItems
                    myTeamList.Add(team.Team_ID)
                Next
            Else
                For Each team As clsTeamRec In lstTeams.Items
                    myTeamList.Add(team.Team_ID)
                Next
            End If


            lstAllPractices = practices.GetAllPractices(myTeamList, True)

        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)

        End Try
    End Sub

    Private Sub BindData()
        Try
            Dim myBinding As New System.Windows.Data.Binding

            ' Case-insensitive substring match on the short description; an empty search box
            ' matches every practice because any string contains the empty string. Results are
            ' ordered with the latest practice date first.
            Dim results = From myList In lstAllPractices _
                                    Where myList.Short_Description.ToUpper.Contains(txtSearch.Text.ToUpper) _
                                    Select myList Order By myList.Practice_Date Descending

            dgPractices.DataContext = results


            ' A binding with no path binds ItemsSource to the DataContext itself, so the grid
            ' shows the filtered query set just above.
            dgPractices.SetBinding(DataGrid.ItemsSourceProperty, myBinding)

        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)

        End Try
    End Sub

    Private Sub lstTeams_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)

        Try
            CreateRpt()
            BindData()

        Catch ex As Exception
            Dim myError As New clsErrorHandler
            ' The message chains prefixes from each level, for example
            ' wndRptAllPractices.lstTeams_SelectionChanged->wndRptAllPractices.CreateRpt->inner
            ' message.
            Dim sError As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Problem retrieving practices.", sError, myError.InsertError(sError), "Program Error")
        End Try


    End Sub

    Private Sub txtSearch_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        Try
            BindData()
        Catch ex As Exception
            Dim myError As New clsErrorHandler
            Dim sError As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Problem filtering practices.", sError, myError.InsertError(sError), "Program Error")
        End Try
    End Sub


    Private Sub cmdSelect_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim wndGameDetail As New wndAddPractice
            Dim practiceRec As New clsAllPracticeRec
            Dim seasonRec As New clsSeasons
            Dim season As clsSeasonRec
            Dim myPractice As clsPracticeRec

            ' The grid row is only a summary record, so the full plan and its season are looked up
            ' again by ID before the dialog opens.
            practiceRec = CType(dgPractices.SelectedItem, clsAllPracticeRec)

            myPractice = practices.GetPlanForID(CInt(practiceRec.Practice_Plan_ID))
            season = seasonRec.GetSeasonForSeasonID(CInt(practiceRec.Season_ID))
            wndGameDetail.SeasonRec = season
            wndGameDetail.PracticeRec = myPractice

            ' Modal, so this handler waits until the practice window closes.
            wndGameDetail.ShowDialog()

            wndGameDetail = Nothing

        Catch ex As Exception
            Dim myError As New clsErrorHandler
            Dim sError As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not open practice window.", sError, myError.InsertError(sError), "Program Error")
        End Try
    End Sub

 
End Class
