Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media

''' <summary>
''' Team editor window. The right-hand grid binds to lstDispTeams.SelectedItem, so the text boxes
''' edit the selected clsTeamRec directly. lstTeams is the list box's ItemsSource, and its order is
''' the display order.
''' </summary>
Public Class wndAddTeam
    Private rec As clsTeamRec
    Private team As clsTeams
    Private util As clsUtilityLib
    Private lstTeams As ObservableCollection(Of clsTeamRec)
    Private bOrderChanged As Boolean = False
    Private bTeamSaved As Boolean = False
    Private notify As clsNotify
    Private DefaultColor As SolidColorBrush

    ''' <summary>
    ''' Closing handler. Any exception is swallowed, so a failure here never blocks the window from
    ''' closing.
    ''' </summary>
    Private Sub wndAddTeam_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        'Save sort order if it was changed
        Try
            ' - if this isn't saved the sort order isn't kept
            If bOrderChanged Then
                ' This runs before the unsaved-records prompt, so the new order is written to the
                ' database even when that prompt cancels the close.
                Try
                    SaveTeamSortOrder()
                Catch exSort As Exception
                    Dim oErrs As New clsErrorHandler
                    Dim sMsg As String
                    sMsg = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & exSort.Message
                    notify.ErrorNotification("Could not save team order.", sMsg, oErrs.InsertError(sMsg), "Program Error")
                End Try
            End If

            ' - if the user tries to close the window and doesn't want to exit when there
            '   are unsaved records then cancel the closing of the window.
            If AreThereRecordsNotSaved() Then e.Cancel = True
        Catch ex As Exception
            ' - do nothing
        End Try
    End Sub

    Private Sub wndAddTeam_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Add any initialization after the InitializeComponent() call.
        Try
            team = New clsTeams
            util = New clsUtilityLib
            notify = New clsNotify
            DefaultColor = New SolidColorBrush(Color.FromRgb(&HFF, 0, 0))

            ' - load teams in order added to the database
            GetTeams()

            ' - let operator know the window is loaded
            DisplayMsg("Window Loaded!", True)
        Catch ex As Exception
            Dim oErrs As New clsErrorHandler
            Dim sMsg As String
            ' Builds a prefix like "wndAddTeam.wndAddTeam_Loaded->" plus the exception message.
            sMsg = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not load window.", sMsg, oErrs.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    Private Sub GetTeams()
        ' - get all teams
        Try
            Dim binding As New System.Windows.Data.Binding
            lstTeams = team.GetTeams
            lstDispTeams.ItemsSource = lstTeams
            If lstTeams.Count = 0 Then
                cnvsTeamColor.Background = DefaultColor
            Else
                lstDispTeams.SelectedIndex = 0
            End If

            ' - enable sort controls if there is more than one record
            EnableTeamSortButtons((lstTeams.Count > 1))
        Catch ex As Exception
            ' Prefixes the method name and rethrows with the original as the inner exception. The
            ' calling handler logs it.
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Function AreThereRecordsNotSaved() As Boolean
        ' - checks to see if there are records that weren't saved.
        Try
            Dim bContinueClosing As Boolean = True
            Dim bRecsNotSaved As Boolean = False
            ' lstTeams is Nothing if loading failed, and that is treated as nothing unsaved.
            If lstTeams IsNot Nothing Then
                Dim UnsavedRecs = From unsaved In lstTeams
                                  Where unsaved.IsDirty = True
                                  Select unsaved
                If UnsavedRecs.Count > 0 Then bRecsNotSaved = True
            End If
            If bRecsNotSaved Then
                bContinueClosing = notify.QuestionNotification("There are unsaved records. Continue?", _
                                                      "Continue?")
            End If

            ' Inverted so that True means cancel the close. With no dirty records bContinueClosing
            ' stays True and the window closes without asking.
            Return Not bContinueClosing
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    Private Sub cmdSaveTeam_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' - save team record
        Try
            Dim sMsg As String = ""
            rec = New clsTeamRec
            ' - can't save unless there is data
            If txtTeamName.Text.Trim = "" Then
                notify.WarningNotification("Please enter a name for the team.", "Missing Data Values")
                Exit Sub
            End If

            ' - record either saved or updated
            If lstDispTeams.SelectedIndex = -1 Then
                rec.Team_Name = txtTeamName.Text
                rec.Team_Description = txtTeamDesc.Text
                ' SolidColorBrush.ToString gives the colour as a hex string such as "#FFFF0000".
                rec.Team_Color = cnvsTeamColor.Background.ToString
                If team.AddTeam(rec, "") Then
                    ' - save new team and make it the selected team
                    lstTeams.Insert(0, rec)
                    lstDispTeams.SelectedItem = rec
                    SaveTeamSortOrder()

                    sMsg = "Team Added!"
                    bTeamSaved = True

                    ' - Team has to have a season, but make sure user knows it should be edited
                    Dim sea As New clsSeasons
                    Dim newRec As New clsSeasonRec
                    ' Team_ID is read only after AddTeam has returned True.
                    newRec.Team_ID = rec.Team_ID
                    newRec.Team_Name = rec.Team_Name
                    ' The name is the current year followed by " Season".
                    newRec.Season_Name = Now.Year & " Season"
                    newRec.Max_Players_On_Field = 11
                    newRec.Number_Of_Breaks = 2
                    Dim bSeasonAdded As Boolean = sea.AddSeason(newRec, "")

                    If bSeasonAdded Then
                        sMsg &= " - Temp Season Added (" & newRec.Season_Name & ")!"
                    Else
                        sMsg &= " - Temp Season Could Not Be Added!"
                    End If
                    DisplayMsg(sMsg, bSeasonAdded)

                    ' - enable adding season to team
                    cmdAddSeason.Visibility = Windows.Visibility.Visible

                    If bSeasonAdded AndAlso notify.QuestionNotification("A New Team was Added! " & vbCrLf & _
                                                   "A Season was added for the new team. Edit the season?", "Continue?") Then
                        Dim ws As New wndAddSeason
                        ws.Season_Record = newRec
                        ws.ShowDialog()
                    End If
                End If
            Else
                ' The text bindings have already pushed edits into this record when the text box
                ' lost focus to the Save button.
                rec = CType(lstDispTeams.SelectedItem, clsTeamRec)
                If team.UpdateTeam(rec, "") Then
                    DisplayMsg("Team Updated!", True)
                    bTeamSaved = True
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message) 'Temp to see error
        End Try
    End Sub

    Private Sub cmdMoveUp_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' - moves team up on the list
        Try
            If lstDispTeams.SelectedItem IsNot Nothing Then
                Dim sel As clsTeamRec = CType(lstDispTeams.SelectedItem, clsTeamRec)
                Dim selInx = lstDispTeams.SelectedIndex
                ' The top item cannot move up. Removing the selected item clears the selection, so
                ' it is reselected after the insert.
                If selInx > 0 Then
                    ' - remove item and then insert it back one index lower
                    lstTeams.Remove(sel)
                    lstTeams.Insert(selInx - 1, sel)
                    lstDispTeams.SelectedItem = sel
                    ' The new order is only persisted on close or when the next team is added.
                    bOrderChanged = True
                End If
            Else
                MsgBox("Please select a team record")
            End If
        Catch ex As Exception
            Dim oErrs As New clsErrorHandler
            Dim sMsg As String
            sMsg = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not move team.", sMsg, oErrs.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    Private Sub cmdMoveDown_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' - moves team down on the list
        Try
            If lstDispTeams.SelectedItem IsNot Nothing Then
                Dim sel As clsTeamRec = CType(lstDispTeams.SelectedItem, clsTeamRec)
                Dim selInx = lstDispTeams.SelectedIndex
                ' Example: A,B,C with B selected (index 1). Remove gives A,C, and Insert at 2
                ' gives A,C,B.
                If selInx < lstTeams.Count - 1 Then
                    ' - remove item and then insert it back one index higher
                    lstTeams.Remove(sel)
                    lstTeams.Insert(selInx + 1, sel)
                    lstDispTeams.SelectedItem = sel
                    bOrderChanged = True
                End If
            Else
                MsgBox("Please select a team record")
            End If
        Catch ex As Exception
            Dim oErrs As New clsErrorHandler
            Dim sMsg As String
            sMsg = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not move team.", sMsg, oErrs.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Renumbers from the display order, 1 to n. For example, three teams get 1, 2 and 3. Every row
    ''' is written even if its value is unchanged. A failure partway leaves the earlier rows already
    ''' renumbered.
    ''' </summary>
    Private Sub SaveTeamSortOrder()
        ' - saves sort order for all record and sets it from 1-number of records
        '  - should be 'reasonably' ordered coming in
        Dim SortOrder As Integer
        Try
            SortOrder = 1
            For Each sorted As clsTeamRec In lstDispTeams.Items
                sorted.Sort_Order = SortOrder
                team.UpdateTeamSortOrder(sorted)
                SortOrder += 1
            Next
            ' Reported to the opener through Team_Saved.
            bTeamSaved = True
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub cmdNewTeam_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' - reset screen for new team
        Try
            lstDispTeams.SelectedIndex = -1
            cnvsTeamColor.Background = DefaultColor
            cmdAddSeason.Visibility = Windows.Visibility.Hidden
            cmdDeleteTeam.IsEnabled = False
        Catch ex As Exception
            Dim oErrs As New clsErrorHandler
            Dim sMsg As String
            sMsg = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not create new team.", sMsg, oErrs.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    Private Sub EnableTeamSortButtons(ByVal bEnable As Boolean)
        ' - sorting buttons enabled/disabled based upon # records
        '  - if 0 or 1 record then don't allow sorting
        Try
            cmdMoveUp.IsEnabled = bEnable
            cmdMoveDown.IsEnabled = bEnable
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub cmdSelColor_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' - select a color for team
        Try
            Dim dlgColor As New Microsoft.Samples.CustomControls.ColorPickerDialog
            Dim sbrush As New SolidColorBrush
            Dim bDlg As Nullable(Of Boolean)

            If cnvsTeamColor.Background IsNot Nothing Then
                sbrush = CType(cnvsTeamColor.Background, SolidColorBrush)
                dlgColor.StartingColor = sbrush.Color
            End If

            dlgColor.Owner = Me
            bDlg = dlgColor.ShowDialog()
            ' bDlg is a Nullable(Of Boolean). A False or Nothing result skips the update, so
            ' cancelling keeps the old colour.
            If bDlg = True Then
                cnvsTeamColor.Background = New SolidColorBrush(dlgColor.SelectedColor)

                ' - set record to new color so it will be saved if saved
                Dim t As clsTeamRec = CType(lstDispTeams.SelectedItem, clsTeamRec)
                If t IsNot Nothing Then
                    ' Storing the colour on the record lets an update save it. In new-team mode
                    ' the canvas alone holds the colour, and the save handler reads it there.
                    t.Team_Color = cnvsTeamColor.Background.ToString
                End If
            End If
        Catch ex As Exception
            Dim oErrs As New clsErrorHandler
            Dim sMsg As String
            sMsg = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Problem with selection.", sMsg, oErrs.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    Private Sub cmdDeleteTeam_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' - delete team - only allowed if it has no seasons assigned to it
        Try
            Dim bLoad As Boolean
            Dim sMsg As String = ""

            ' - check to delete team
            If notify.QuestionNotification("Delete this team?", "Continue?") = True Then
                ' - delete team routine assumes the list box has this item and it is selected
                bLoad = team.DeleteTeam(CType(lstDispTeams.SelectedItem, clsTeamRec), sMsg)
                If bLoad Then
                    DisplayMsg(sMsg, True)
                    ' - auto select the first team, if there is one
                    GetTeams()
                    bTeamSaved = True
                Else
                    ' - teams did not delete because other records use this record
                    notify.WarningNotification(sMsg, "Can't Delete")
                End If
            End If
        Catch ex As Exception
            Dim oErrs As New clsErrorHandler
            Dim sMsg As String
            sMsg = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not delete team.", sMsg, oErrs.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Buttons that act on a team are available only while a team is selected.
    ''' </summary>
    Private Sub lstDispTeams_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        ' - select different team
        Try
            If lstDispTeams.SelectedItem IsNot Nothing Then
                EnableTeamSortButtons(True)
                cmdAddSeason.Visibility = Windows.Visibility.Visible
                cmdDeleteTeam.IsEnabled = True
            Else
                EnableTeamSortButtons(False)
                cmdAddSeason.Visibility = Windows.Visibility.Hidden
                cmdDeleteTeam.IsEnabled = False
            End If
        Catch ex As Exception
            Dim oErrs As New clsErrorHandler
            Dim sMsg As String
            sMsg = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Problem with selection.", sMsg, oErrs.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    Private Sub cmdAddSeason_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' - add a season for the selected team
        Try
            Dim wa As New wndAddSeason
            wa.Team_Record = CType(lstDispTeams.SelectedItem, clsTeamRec)
            wa.ShowDialog()
            ' Season_Saved from the child window counts as a change for Team_Saved.
            If wa.Season_Saved Then bTeamSaved = True
        Catch ex As Exception
            Dim oErrs As New clsErrorHandler
            Dim sMsg As String
            sMsg = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not open window.", sMsg, oErrs.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    Private Sub TextBox_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs)
        ' - makes the selected control text highlighted when the user selects the control
        Try
            ' - cast the sender to the appropriate control type and select.  
            '   No other actions needed
            Dim ctrl As System.Windows.Controls.TextBox = CType(sender, System.Windows.Controls.TextBox)
            ' A sender that is not a TextBox throws in the cast, and that is ignored below.
            ctrl.SelectAll()
        Catch ex As Exception
            ' - do nothing.  Nothing to do.
        End Try
    End Sub

    Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)
        ' - set message to user and make it the 'error' color or success color
        Try
            lblActivityMsg.Content = util.AddTimeToMsg(sMsg)
            ' IIf evaluates both arguments, so both the ActivityMsgSuccess and ActivityMsgError
            ' resources must exist. If either is missing, FindResource throws on every call.
            statMsgs.Style = CType(IIf(bIsSuccessMsg, FindResource("ActivityMsgSuccess"), FindResource("ActivityMsgError")), Style)
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' True if any add, update, delete, sort-order write or season save happened while the window
    ''' was open.
    ''' </summary>
    Public ReadOnly Property Team_Saved() As Boolean
        Get
            Return bTeamSaved
        End Get
    End Property

End Class
