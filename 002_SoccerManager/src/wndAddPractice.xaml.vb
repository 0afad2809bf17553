' A WPF window for adding or editing one practice plan for a season, printing it, and recording
' which players missed it. The caller must set SeasonRec, and may set PracticeRec, before the
' window loads. Loaded fills the attendance list, then either creates a new record or reuses the
' one passed in, and binds it to the date picker, text boxes and state controls. Key handlers and
' bindings mark the record dirty, and Save inserts or updates it through clsPracticePlan depending
' on whether it has an ID. Practice_Saved reports afterwards whether anything was written, and
' Closing asks before unsaved edits are dropped.
Imports System.Windows
Imports System.Windows.Controls

Public Class wndAddPractice

   Dim mySeason As clsSeasonRec
   Dim myPractice As clsPracticeRec
   Dim notify As clsNotify
   Dim practice As clsPracticePlan
   Dim bIsInsert As Boolean = True
   ''' <summary>
   ''' Set to True after any successful insert, update or delete, and read by the caller through
   ''' Practice_Saved. It stays False if the window is only opened and closed.
   ''' </summary>
   Dim bPracticeSaved As Boolean = False

   ''' <summary>
   ''' Declared WithEvents so that PrintDocument1_PrintPage handles its PrintPage event, which the
   ''' preview dialog raises to draw each page.
   ''' </summary>
   Dim WithEvents PrintDocument1 As New System.Drawing.Printing.PrintDocument
   Dim PrintPreviewDialog1 As New Windows.Forms.PrintPreviewDialog
   Private util As clsUtilityLib

   ''' <summary>
   ''' Declared WithEvents so DrillSelected reaches wndDrillSelect_DrillSelected. Because the field
   ''' is replaced on each click of the drill button, only the most recently opened selector is
   ''' handled.
   ''' </summary>
   Private WithEvents wndDrillSelect As wndDrillSelect

   ''' <summary>
   ''' Asks only when a record exists and is dirty, and answering no sets e.Cancel so the window
   ''' stays open. If myPractice is Nothing, or any call throws, the close goes ahead without a
   ''' prompt.
   ''' </summary>
   Private Sub wndAddPractice_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
      Try
         If Not myPractice Is Nothing Then
            If myPractice.IsDirty Then
               If Not notify.QuestionNotification("Practice has not been saved. Continue?", "Continue?") Then
                  e.Cancel = True
               End If
            End If
         End If
      Catch ex As Exception

      End Try

   End Sub

   ''' <summary>
   ''' The helpers are created here, so notify and practice are Nothing until the window has loaded.
   ''' SetPlayersInAttendanceList must run before SelectPlayersInAttendanceList, because the
   ''' selection walks the items it loads.
   ''' </summary>
   Private Sub wndAddPractice_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
      Try
         notify = New clsNotify
         practice = New clsPracticePlan
         util = New clsUtilityLib

         ' With no season the exception goes to the catch below, which reports it, and the window
         ' stays open with nothing bound.
         If (mySeason Is Nothing) Then
            Throw New Exception("Programming Error! No Season Passed In.")
         Else
            lblSeason.Content = mySeason.Team_Name + " - " + mySeason.Season_Name
            SetPlayersInAttendanceList()
            If (myPractice Is Nothing) Then
               bIsInsert = True
               cmdDelete.IsEnabled = False
               myPractice = New clsPracticeRec
               myPractice.Season_ID = mySeason.Season_ID
               myPractice.Practice_Date = Today
               ' Reset after the defaults are assigned so the defaults alone do not count as
               ' edits, and closing a new, untouched practice does not prompt.
               myPractice.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
               BindPracticeToControls()
            Else
               bIsInsert = False
               ' An existing record starts clean here whatever state it had in the caller, so only
               ' edits made in this window make it dirty.
               myPractice.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
               BindPracticeToControls()
               SelectPlayersInAttendanceList()
            End If
         End If

         DisplayMsg("Window Loaded!", True)
      Catch ex As Exception
         Dim myError As clsErrorHandler
         myError = New clsErrorHandler
         Dim sMsg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
         notify.ErrorNotification("Could not load window.", sMsg, myError.InsertError(sMsg), "Program Error")
      End Try

   End Sub

   ''' <summary>
   ''' Every input and state control shares the same record as its DataContext, so their bindings
   ''' read and write one object. Failures are ignored and leave the controls unbound.
   ''' </summary>
   Private Sub BindPracticeToControls()
      Try
         dtpickPractice.DataContext = myPractice
         txtShortDesc.DataContext = myPractice
         txtPlan.DataContext = myPractice
         txtComments.DataContext = myPractice
         PracticeDataState.DataContext = myPractice
         cmdSave.DataContext = myPractice
         myMod.DataContext = myPractice
      Catch ex As Exception

      End Try

   End Sub

   ''' <summary>
   ''' Does nothing unless the record is dirty. An ID below 1 means the plan was never stored; for
   ''' example, a new record with ID 0 goes to InsertPlan, and any positive ID goes to UpdatePlan.
   ''' </summary>
   Private Sub cmdSave_Click(sender As Object, e As RoutedEventArgs)
      Try
         If myPractice.IsDirty Then
            If myPractice.Practice_Plan_ID < 1 Then
               practice.InsertPlan(myPractice)
               DisplayMsg("Practice Inserted!", True)
               bPracticeSaved = True
            Else
               practice.UpdatePlan(myPractice)
               DisplayMsg("Practice Updated!", True)
               bPracticeSaved = True
            End If
            cmdDelete.IsEnabled = True
         End If
      Catch ex As Exception
         Dim myError As clsErrorHandler
         myError = New clsErrorHandler
         Dim sMsg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
         notify.ErrorNotification("Could not save practice.", sMsg, myError.InsertError(sMsg), "Program Error")
      End Try

   End Sub

   ''' <summary>
   ''' Only a stored plan (ID above 0) can be deleted. After deletion every input and button is
   ''' disabled so the removed record cannot be saved or printed again, and Practice_Saved reports
   ''' the change.
   ''' </summary>
   Private Sub cmdDelete_Click(sender As Object, e As RoutedEventArgs)
      Try
         If myPractice.Practice_Plan_ID > 0 Then
            If (notify.QuestionNotification("Delete this plan?", "Delete?")) Then
               practice.DeletePlan(myPractice.Practice_Plan_ID)
               notify.SuccessNotification("Practice Plan Deleted!", "Success")
               bPracticeSaved = True
               cmdSave.IsEnabled = False
               cmdPrint.IsEnabled = False
               cmdDelete.IsEnabled = False
               txtShortDesc.IsEnabled = False
               txtComments.IsEnabled = False
               txtPlan.IsEnabled = False
               dtpickPractice.IsEnabled = False
            End If
         Else
            notify.WarningNotification("Practice has not been saved! Nothing to delete.", "Can't Delete")
         End If
      Catch ex As Exception
         Dim myError As clsErrorHandler
         myError = New clsErrorHandler
         Dim sMsg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
         notify.ErrorNotification("Could not delete practice.", sMsg, myError.InsertError(sMsg), "Program Error")
      End Try

   End Sub

   ''' <summary>
   ''' Landscape is set on each click before the preview. Showing the dialog is what raises
   ''' PrintPage.
   ''' </summary>
   Private Sub cmdPrint_Click(sender As Object, e As RoutedEventArgs)
      Try
         PrintDocument1.DefaultPageSettings.Landscape = True
         PrintPreviewDialog1.Document = PrintDocument1
         PrintPreviewDialog1.ShowDialog()
      Catch ex As Exception
         Dim myError As clsErrorHandler
         myError = New clsErrorHandler
         Dim sMsg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
         notify.ErrorNotification("Could not print.", sMsg, myError.InsertError(sMsg), "Program Error")
      End Try

   End Sub

   ''' <summary>
   ''' Draws one page from the live control text rather than the record, so unsaved edits are
   ''' printed. The header sits at y 25 with columns at x 25, 300 and 600.
   ''' </summary>
   Private Sub PrintDocument1_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
      Try
         Dim nTopOfPage As Integer = 25
         Dim myFont As System.Drawing.Font = New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Regular)
         ' GetHeight returns a Single and is rounded into an Integer, so for example a height of
         ' 12.3 becomes 12.
         Dim nLineHeight As Integer = myFont.GetHeight(e.Graphics)

         e.Graphics.DrawString("Team: " & mySeason.Team_Name, myFont, System.Drawing.Brushes.Black, 25, nTopOfPage)
         e.Graphics.DrawString("Season: " & mySeason.Season_Name, myFont, System.Drawing.Brushes.Black, 300, nTopOfPage)
         e.Graphics.DrawString("Practice Date: " & util.FormatDate(dtpickPractice.SelectedDate), myFont, System.Drawing.Brushes.Black, 600, nTopOfPage)

         ' With a line height of 12, the first rule is drawn at 25 + 24 = 49, the short
         ' description at 61, the second rule at 85 and the plan text at 97.
         nTopOfPage = nTopOfPage + nLineHeight * 2
         e.Graphics.DrawLine(System.Drawing.Pens.Black, 25, nTopOfPage, 800, nTopOfPage)
         nTopOfPage = nTopOfPage + nLineHeight * 1
         e.Graphics.DrawString(txtShortDesc.Text, myFont, System.Drawing.Brushes.Black, 25, nTopOfPage)

         nTopOfPage = nTopOfPage + nLineHeight * 2
         e.Graphics.DrawLine(System.Drawing.Pens.Black, 25, nTopOfPage, 800, nTopOfPage)
         nTopOfPage = nTopOfPage + nLineHeight * 1
         e.Graphics.DrawString(txtPlan.Text, myFont, System.Drawing.Brushes.Black, 25, nTopOfPage)

      Catch ex As Exception
         Dim myError As clsErrorHandler
         myError = New clsErrorHandler
         Dim sMsg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
         notify.ErrorNotification("Could not print.", sMsg, myError.InsertError(sMsg), "Program Error")
      End Try
   End Sub

   ''' <summary>
   ''' Stamps the message with the time and switches the status bar style between the success and
   ''' error resources. IIf evaluates both FindResource calls. Errors are rethrown with this
   ''' method's name so the caller's catch reports them.
   ''' </summary>
   Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)
      Try
         lblActivityMsg.Content = util.AddTimeToMsg(sMsg)
         statMsgs.Style = IIf(bIsSuccessMsg, _
         Me.FindResource("ActivityMsgSuccess"), _
         Me.FindResource("ActivityMsgError"))


      Catch ex As Exception
         Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
      End Try

   End Sub

   ''' <summary>
   ''' Write-only, and it must be set before the window loads, or Loaded reports a programming
   ''' error.
   ''' </summary>
   Public WriteOnly Property SeasonRec As clsSeasonRec
      Set(value As clsSeasonRec)
         mySeason = value
      End Set
   End Property

   ''' <summary>
   ''' Leave this unset or Nothing to start a new practice. Read it back after closing to get the
   ''' edited record.
   ''' </summary>
   Public Property PracticeRec As clsPracticeRec
      Get
         Return myPractice
      End Get
      Set(value As clsPracticeRec)
         myPractice = value
      End Set
   End Property

   Public ReadOnly Property Practice_Saved As Boolean
      Get
         Return bPracticeSaved
      End Get
   End Property

   ''' <summary>
   ''' Each click opens a new non-modal selector and replaces the one held in the field.
   ''' </summary>
   Private Sub cmdDrillSelect_Click(sender As Object, e As RoutedEventArgs)
      Try

         Me.wndDrillSelect = New wndDrillSelect
         Me.wndDrillSelect.Show()

      Catch ex As Exception
         Dim myError As clsErrorHandler = New clsErrorHandler
         Dim sMsg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
         notify.ErrorNotification("Could not open window.", sMsg, myError.InsertError(sMsg), "Program Error")
      End Try
   End Sub

   Private Sub wndDrillSelect_DrillSelected(ByVal sDrillName As String, ByVal sDrill As String) Handles wndDrillSelect.DrillSelected

      Try
         ' Indent every line of the drill under its name. For example, "Pass" & vbCrLf & "Shoot"
         ' becomes vbTab & "Pass" & vbCrLf & vbTab & "Shoot". The Text binding hands the new text
         ' to Plan at once, which marks the record Modified, so Save stores it.
         sDrill = vbTab & sDrill.Replace(vbCrLf, vbCrLf & vbTab)
         txtPlan.Text = txtPlan.Text & sDrillName & vbCrLf & sDrill & vbCrLf

      Catch ex As Exception
         Dim myError As clsErrorHandler = New clsErrorHandler
         Dim sMsg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
         notify.ErrorNotification("Problem selecting drill.", sMsg, myError.InsertError(sMsg), "Program Error")
      End Try


   End Sub

   ''' <summary>
   ''' The players collection becomes the list's DataContext. A Binding with no path binds
   ''' ItemsSource to that DataContext itself, so the list shows the collection. On failure the list
   ''' is left empty.
   ''' </summary>
   Private Sub SetPlayersInAttendanceList()
      Try
         Dim players As New clsPlayers
         Dim listPlayers As New ObjectModel.ObservableCollection(Of clsPlayerRec)

         listPlayers = players.GetPlayersForSeasonID(mySeason.Season_ID, False)
         lstAttendance.DataContext = listPlayers

         Dim binding As New System.Windows.Data.Binding
         lstAttendance.SetBinding(ListBox.ItemsSourceProperty, binding)
      Catch ex As Exception

      End Try

   End Sub

   ''' <summary>
   ''' In this list a selected player means absent. The stored no-attendance IDs are matched against
   ''' the listed players, so an ID with no matching player selects nothing, and a repeated ID
   ''' selects its player once.
   ''' </summary>
   Private Sub SelectPlayersInAttendanceList()
      Try
         Dim lstIDWithNoAttendance As New List(Of Integer)
         Dim player As New clsPlayerRec

         lstIDWithNoAttendance = practice.GetNoAttendanceRecords(myPractice.Practice_Plan_ID)
         If lstIDWithNoAttendance.Count > 0 Then

            For Each player In lstAttendance.Items
               'As long as we find at least one record, then we want to select this player
               If (From myId In lstIDWithNoAttendance Where myId = player.Player_ID Select myId).Count > 0 Then
                  lstAttendance.SelectedItems.Add(player)
               End If
            Next

         End If


      Catch ex As Exception

      End Try

   End Sub

   ''' <summary>
   ''' Saving replaces rather than merges: all absences for the plan are deleted, then one record is
   ''' added for each selected player. Deselecting a player clears that player's absence, and saving
   ''' with nothing selected leaves the plan with none.
   ''' </summary>
   Private Sub cmdSaveAttendance_Click(sender As Object, e As RoutedEventArgs)
      Try
         Dim player As clsPlayerRec
         Dim nCount As Integer = 0

         ' A plan not yet saved has no ID to keep its absences under.
         If myPractice.Practice_Plan_ID < 1 Then
            notify.WarningNotification("Practice has not been saved! Save it before saving attendance.", "Can't Save")
            Return
         End If

         practice.DeleteNoAttendanceRecords(myPractice.Practice_Plan_ID)
         For Each player In lstAttendance.SelectedItems
            practice.AddNoAttendanceRecord(myPractice.Practice_Plan_ID, player)
            nCount = nCount + 1
         Next
         DisplayMsg("Saved " & nCount & " as not attending this practice.", True)


      Catch ex As Exception
         Dim myError As clsErrorHandler = New clsErrorHandler
         Dim sMsg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
         notify.ErrorNotification("Could not save attendance.", sMsg, myError.InsertError(sMsg), "Program Error")
      End Try

   End Sub

   ''' <summary>
   ''' KeyDown fires before the text changes, so the record turns Modified as soon as typing begins,
   ''' and the controls bound to its state can react. Once the record is dirty, later keys skip
   ''' this.
   ''' </summary>
   Private Sub txtPlan_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles txtPlan.KeyDown
      Try
         If (myPractice.IsDirty = False) Then
            myPractice.EntityState = clsDirtyDog.EntityStateEnum.Modified
            myPractice.RowHeaderPropChange()
         End If
      Catch ex As Exception

      End Try

   End Sub

   ''' <summary>
   ''' Follows the same rule as txtPlan_KeyDown, here for the comments box.
   ''' </summary>
   Private Sub txtComments_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles txtComments.KeyDown
      Try
         If Not myPractice.IsDirty Then
            myPractice.EntityState = clsDirtyDog.EntityStateEnum.Modified
            myPractice.RowHeaderPropChange()
         End If
      Catch ex As Exception

      End Try

   End Sub

   ''' <summary>
   ''' Follows the same rule as txtPlan_KeyDown, here for the short description.
   ''' </summary>
   Private Sub txtShortDesc_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles txtShortDesc.KeyDown
      Try
         If Not myPractice.IsDirty Then
            myPractice.EntityState = clsDirtyDog.EntityStateEnum.Modified
            myPractice.RowHeaderPropChange()
         End If
      Catch ex As Exception

      End Try

   End Sub

   ''' <summary>
   ''' Opens a separate documents window on each click. The current practice is not passed to it.
   ''' </summary>
   Private Sub cmdDocSelect_Click(sender As Object, e As RoutedEventArgs)
      Try

         Dim wndPracticeDocs As wndPracticeDocs2
         wndPracticeDocs = New wndPracticeDocs2
         wndPracticeDocs.Show()

      Catch ex As Exception
         Dim myError As clsErrorHandler = New clsErrorHandler
         Dim sMsg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
         notify.ErrorNotification("Could not open window.", sMsg, myError.InsertError(sMsg), "Program Error")
      End Try
   End Sub
End Class
