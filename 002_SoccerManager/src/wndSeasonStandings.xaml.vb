' A WPF window that shows and edits the team standings of one season. The caller must set
' SeasonRec before the window loads. The Loaded handler then creates the helper objects, checks
' the season and fills the grid through FillStandingsDataGrid and BindToDataGrid. The button
' handlers pass records to the standings object, and the add and remove paths reload and rebind
' the whole list afterwards. Helper methods wrap errors with the class and method name and rethrow
' them, while the event handlers log the errors and show them to the user.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Public Class wndSeasonStandings

#Region "Class Variables"
    Private myUtil As clsLineupUtilLib
    Private standings As clsSeasonStandings
    ''' <summary>
    ''' The list bound to dgStandings; the add and remove paths replace it with a freshly loaded
    ''' list rather than editing it in place.
    ''' </summary>
    Private lstStandings As ObservableCollection(Of clsSeasonStandingsRec)
    Private util As clsUtilityLib
    Private notify As clsNotify
    ''' <summary>
    ''' Set only through SeasonRec; Loaded throws if it is still Nothing, and every load and save
    ''' uses its Season_ID.
    ''' </summary>
    Private mySeason As clsSeasonRec
#End Region

#Region "Constructors"

    ''' <summary>
    ''' Acts as the window's initialiser because the helpers are created here rather than in a
    ''' constructor; notify is created before the season check so the Catch block can report a
    ''' missing season.
    ''' </summary>
    Private Sub wndSeasonStandings_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            Me.myUtil = New clsLineupUtilLib
            Me.standings = New clsSeasonStandings
            Me.util = New clsUtilityLib
            Me.notify = New clsNotify

            ' The season is a precondition, because the label, the grid query and new records all
            ' read from it.
            If Me.mySeason Is Nothing Then
                Throw New Exception("Programming Error! " & _
                                    "No Season Passed In.")
            Else
                lblSeason.Content = Me.mySeason.Team_Name & " - " & _
                                    Me.mySeason.Season_Name
            End If
            ' The grid must be filled after mySeason is confirmed, because the query uses
            ' mySeason.Season_ID.
            FillStandingsDataGrid()

            DisplayMsg("Window Loaded!", True)
            txtTeamName.Focus()
        Catch ex As Exception
            Dim myErr As New clsErrorHandler
            ' Builds a message such as "wndSeasonStandings.wndSeasonStandings_Loaded->No Season
            ' Passed In." which is both logged and shown.
            Dim sMsg As String = System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                                 System.Reflection.MethodInfo.GetCurrentMethod().Name & _
                                 "->" & ex.Message
            ' The value returned by myErr.InsertError(sMsg) is passed as the third argument, so
            ' the error is logged before the dialog appears.
            notify.ErrorNotification("Problem loading season standings.", _
                                     sMsg, _
                                     myErr.InsertError(sMsg), _
                                     "Program Error")
        End Try
    End Sub


#End Region

#Region "Fill DataGrid"

    Private Sub FillStandingsDataGrid()
        Try
            ' Replaces the whole list with the rows stored for this season, then rebinds the grid
            ' to the new list.
            lstStandings = standings.GetStandingsForSeasonID(Me.mySeason.Season_ID)
            BindToDataGrid()
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                               System.Reflection.MethodInfo.GetCurrentMethod().Name & _
                               "->" & ex.Message, _
                                ex)
        End Try
    End Sub

    Private Sub BindToDataGrid()
        Try
            ' A Binding with no Path binds to the DataContext itself, so ItemsSource becomes
            ' whatever list is in DataContext.
            Dim bind As New Binding

            If Me.dgStandings IsNot Nothing Then
                ' Clearing DataContext first forces a change even when the same list instance is
                ' assigned again, so the grid always refreshes.
                Me.dgStandings.DataContext = Nothing
                Me.dgStandings.DataContext = Me.lstStandings

                Me.dgStandings.SetBinding(DataGrid.ItemsSourceProperty, bind)
            End If
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                               System.Reflection.MethodInfo.GetCurrentMethod().Name & _
                               "->" & ex.Message, _
                                ex)
        End Try
    End Sub

#End Region

#Region "Selection Changed"
    ''' <summary>
    ''' Switches the save button caption to "Save" when an existing record's ID is showing; any
    ''' exception is swallowed so a selection change never raises an error.
    ''' </summary>
    Private Sub dgPlayers_SelectionChanged(ByVal sender As System.Object, _
                                           ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Try

            ' A non-empty ID box marks an existing record, and cmdSaveTeam_Click uses the same
            ' test to choose update over add.
            If Not txtTeamStandingsID.Text = "" Then
                cmdSaveTeam.Content = "Save"
            End If


        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Selects all text when a text box gains focus so that typing replaces the old value; a sender
    ''' that is not a TextBox fails the cast and is ignored.
    ''' </summary>
    Private Sub TextBox_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim myTextBox As TextBox = CType(sender, TextBox)
            myTextBox.SelectAll()
        Catch ex As Exception
            ex = Nothing
        End Try
    End Sub

#End Region

#Region "Display Msg"

    Private Sub DisplayMsg(ByVal sMsg As String, _
                           ByVal bIsSuccessMsg As Boolean)
        Try
            ' The message shown in the status bar is first passed through util.AddTimeToMsg.
            Me.lblActivityMsg.Content = util.AddTimeToMsg(sMsg)

            ' IIf evaluates both FindResource calls, so both ActivityMsgSuccess and
            ' ActivityMsgError must exist as resources, or FindResource throws.
            Me.statMsgs.Style = CType(IIf(bIsSuccessMsg = True, Me.FindResource("ActivityMsgSuccess"), Me.FindResource("ActivityMsgError")), Style)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                               System.Reflection.MethodInfo.GetCurrentMethod().Name & _
                               "->" & ex.Message, _
                                ex)
        End Try
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Write-only input; it must be set before the window is shown, because Loaded reads it.
    ''' </summary>
    Public WriteOnly Property SeasonRec() As clsSeasonRec
        Set(ByVal value As clsSeasonRec)
            Me.mySeason = value
        End Set

    End Property

#End Region

#Region "Buttons"


    Private Sub cmdNewTeam_Click(ByVal sender As System.Object, _
                                 ByVal e As System.Windows.RoutedEventArgs)
        Try
            Me.cmdSaveTeam.Content = "Add Team"
            ' A SelectedIndex of -1 clears the grid selection.
            Me.dgStandings.SelectedIndex = -1
        Catch ex As Exception
            Dim myErr As New clsErrorHandler
            Dim sMsg As String = System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                                 System.Reflection.MethodInfo.GetCurrentMethod().Name & _
                                 "->" & ex.Message
            notify.ErrorNotification("Problem adding new team.", _
                                     sMsg, _
                                     myErr.InsertError(sMsg), _
                                     "Program Error")
        End Try
    End Sub

    Private Sub cmdSaveTeam_Click(ByVal sender As System.Object, _
                                  ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim myTeamStandings As New clsSeasonStandingsRec

            ' An empty team name stops both add and update and shows a warning instead.
            If Not Me.txtTeamName.Text = "" Then
                If Me.txtTeamStandingsID.Text = "" Then 'Add Team
                    myTeamStandings = FillTeamStandingsClass()
                    standings.AddTeam(myTeamStandings)
                    ' Reloads using the Season_ID copied from mySeason in FillTeamStandingsClass,
                    ' so the new row appears in the grid.
                    lstStandings = standings.GetStandingsForSeasonID(myTeamStandings.Season_ID)
                    BindToDataGrid()
                    ClearEditableFields()

                Else 'Update Team
                    ' The update sends the grid's selected record as it currently is, not a record
                    ' built from the text boxes, and does not reload the list.
                    myTeamStandings = CType(dgStandings.SelectedItem, clsSeasonStandingsRec)
                    standings.UpdateTeamStandings(myTeamStandings)
                End If
            Else
                notify.WarningNotification("Must enter Team Name.", _
                                           "Missing Data Values")

            End If

        Catch ex As Exception
            Dim myErr As New clsErrorHandler
            Dim sMsg As String = System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                                 System.Reflection.MethodInfo.GetCurrentMethod().Name & _
                                 "->" & ex.Message
            notify.ErrorNotification("Could not save team.", _
                                     sMsg, _
                                     myErr.InsertError(sMsg), _
                                     "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a record from the text boxes. Any count that fails Integer.TryParse becomes -1; for
    ''' example, txtWon "3" gives Won = 3, while "" or "three" gives Won = -1.
    ''' </summary>
    Private Function FillTeamStandingsClass() As clsSeasonStandingsRec
        Try
            Dim iTemp As Integer = 0
            Dim myOut As New clsSeasonStandingsRec
            myOut.Season_ID = Me.mySeason.Season_ID
            ' An empty ID box gives -1, which is the only case the add path reaches; text that is
            ' not numeric would make CType throw, and the Catch would wrap that error.
            myOut.Team_Standings_ID = CType(IIf(Not Me.txtTeamStandingsID.Text = "", Me.txtTeamStandingsID.Text, -1), Integer)
            myOut.Team_Name = Me.txtTeamName.Text
            ' iTemp is reused for each field, and because a failed TryParse leaves it at 0, the
            ' Else branch must set the -1 explicitly.
            If Integer.TryParse(Me.txtWon.Text, iTemp) = True Then
                myOut.Won = iTemp
            Else
                myOut.Won = -1
            End If

            If Integer.TryParse(Me.txtLost.Text, iTemp) = True Then
                myOut.Lost = iTemp
            Else
                myOut.Lost = -1
            End If

            If Integer.TryParse(Me.txtTied.Text, iTemp) = True Then
                myOut.Tied = iTemp
            Else
                myOut.Tied = -1
            End If

            If Integer.TryParse(Me.txtPoints.Text, iTemp) = True Then
                myOut.Points = iTemp
            Else
                myOut.Points = -1
            End If

            If Integer.TryParse(Me.txtGoalsFor.Text, iTemp) = True Then
                myOut.Goals_For = iTemp
            Else
                myOut.Goals_For = -1
            End If

            If Integer.TryParse(Me.txtGoalsAgainst.Text, iTemp) = True Then
                myOut.Goals_Against = iTemp
            Else
                myOut.Goals_Against = -1
            End If
            myOut.Team_Comments = Me.txtComments.Text

            Return myOut
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                               System.Reflection.MethodInfo.GetCurrentMethod().Name & _
                               "->" & ex.Message, _
                                ex)
        End Try
    End Function

    Private Sub cmdRemoveTeam_Click(ByVal sender As System.Object, _
                                    ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim myTeamStandings As New clsSeasonStandingsRec
            Dim sMsg As String = ""


            ' Removal requires an ID in the box; the record removed is the grid's selected item,
            ' not the text-box contents.
            If Me.txtTeamStandingsID.Text <> "" Then
                myTeamStandings = CType(Me.dgStandings.SelectedItem, clsSeasonStandingsRec)

                ' The record is removed only if the user answers yes; otherwise nothing changes.
                If notify.QuestionNotification("Remove " & myTeamStandings.Team_Name & " from standings?", _
                                               "Continue?") = True Then
                    standings.RemoveTeamFromStandings(myTeamStandings.Team_Standings_ID)
                    ' Reloads and rebinds so that the removed team disappears from the grid.
                    Me.lstStandings = standings.GetStandingsForSeasonID(Me.mySeason.Season_ID)
                    BindToDataGrid()
                End If
            Else
                notify.WarningNotification("Please select a team for removal.", _
                                           "Missing Data Values")

            End If
        Catch ex As Exception
            Dim myErr As New clsErrorHandler
            Dim sMsg As String = System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                                 System.Reflection.MethodInfo.GetCurrentMethod().Name & _
                                 "->" & ex.Message
            notify.ErrorNotification("Could not remove team.", _
                                     sMsg, _
                                     myErr.InsertError(sMsg), _
                                     "Program Error")
        End Try
    End Sub

    Private Sub dgStandings_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Try

            ' Same rule as dgPlayers_SelectionChanged: an ID in the box means an existing team is
            ' being edited.
            If Not txtTeamStandingsID.Text = "" Then
                cmdSaveTeam.Content = "Save"
            End If

        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Utility Functions"

    ''' <summary>
    ''' Empties every edit box; with the ID box empty, the next save is treated as an add.
    ''' </summary>
    Private Sub ClearEditableFields()
        Try

            Me.txtTeamStandingsID.Text = ""
            Me.txtTeamName.Text = ""
            Me.txtWon.Text = ""
            Me.txtLost.Text = ""
            Me.txtTied.Text = ""
            Me.txtPoints.Text = ""
            Me.txtGoalsFor.Text = ""
            Me.txtGoalsAgainst.Text = ""
            Me.txtComments.Text = ""

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                               System.Reflection.MethodInfo.GetCurrentMethod().Name & _
                               "->" & ex.Message, _
                                ex)
        End Try
    End Sub

#End Region

End Class
