' Lets the user edit the list of age groups in a data grid: on load the records come from
' clsDrills, one blank row is appended and the collection is bound to dgAgeGroups. The toolbar
' handlers insert a row below the selection or move the selected row up or down, renumbering
' Sort_Order as they go. Save walks the dirty records and routes each to an update or an add by
' its ID. The collection and the helper objects are created in the Loaded handler, which every
' other handler depends on. Closing asks before discarding dirty records, and ResultFieldSaved
' tells the caller whether anything was written.
#Region "Imports"

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Data

#End Region

Public Class wndAddAgeGroup

#Region "Class-level declarations"

    Private notify As clsNotify
    Private util As clsUtilityLib
    Private drill As clsDrills
    ''' <summary>
    ''' Set to True after any save that wrote at least one record and never reset, so it stays True
    ''' even if later saves find nothing to write.
    ''' </summary>
    Private bAgeGroupSaved As Boolean = False
    ''' <summary>
    ''' Items source of the grid; Nothing until the Loaded handler fills it.
    ''' </summary>
    Private lstAgeGroups As ObservableCollection(Of clsAgeGroupRec)

#End Region

#Region " Event Procedures "

    Private Sub wndAddAgeGroup_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
                                       Handles Me.Closing

        Try

            ' AreThereRecordsNotSaved returns True only when the user declines to discard dirty
            ' records, which is when the close is cancelled; any exception is swallowed and the
            ' window closes without asking.
            If AreThereRecordsNotSaved() Then
                e.Cancel = True
            End If

        Catch ex As Exception
            ' no major implication if error occurs
            ex = Nothing
        End Try

    End Sub

    Private Sub wndAddAgeGroup_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) _
                                  Handles Me.Loaded

        Try

            ' notify is created first because every error path in this window reports through it.
            notify = New clsNotify
            drill = New clsDrills
            util = New clsUtilityLib

            lstAgeGroups = drill.GetAgeGroups(False)

            ' A single blank record gives the user a row to type a new age group into.
            AddBlankRowsToDataGrid(1)
            ' Binding comes after the blank row is added, so the grid shows it from the start.
            BindToDataGrid()

            DisplayMsg("Window Loaded!", True)

        Catch ex As Exception

            Dim errhand As New clsErrorHandler
            Dim strTechMsg As String =
                System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." &
                System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not load window.", strTechMsg, errhand.InsertError(strTechMsg),
                                     "Program Error")

        End Try

    End Sub

    Private Sub cmdAddRow_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Try

            AddRow(dgAgeGroups, lstAgeGroups)

        Catch ex As Exception

            Dim errhand As New clsErrorHandler
            Dim strTechMsg As String =
                System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." &
                System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not add row.", strTechMsg, errhand.InsertError(strTechMsg),
                                     "Program Error")

        End Try

    End Sub

    ''' <summary>
    ''' Inserts an empty record directly below the selected one. With index 2 selected, the new
    ''' record goes in at index 3 with Sort_Order 3. With no selection, IndexOf returns -1, so the
    ''' record goes to the top with Sort_Order 0. Later rows keep their old Sort_Order until a move
    ''' calls ResetSortOrder.
    ''' </summary>
    Private Sub AddRow(ByVal dg As DataGrid, ByVal lst As ObservableCollection(Of clsAgeGroupRec))
        Try

            Dim objNewRecord = New clsAgeGroupRec
            Dim objSelectedRecord As clsAgeGroupRec
            ' If the selection is not a clsAgeGroupRec, the cast throws and the catch below
            ' reports it.
            objSelectedRecord = CType(dg.SelectedItem, Global.SoccerManager.clsAgeGroupRec)

            Dim iIndexNo As Integer
            iIndexNo = lst.IndexOf(objSelectedRecord)

            objNewRecord.Sort_Order = iIndexNo + 1
            objNewRecord.EntityState = clsDirtyDog.EntityStateEnum.Unchanged

            lst.Insert(iIndexNo + 1, objNewRecord)

        Catch ex As Exception
            Dim errhand As New clsErrorHandler
            Dim strTechMsg As String =
                System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." &
                System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not add row.", strTechMsg, errhand.InsertError(strTechMsg),
                                     "Program Error")
        End Try
    End Sub

    Private Sub cmdMoveRowUp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Try

            MoveRowUp(dgAgeGroups, lstAgeGroups)

        Catch ex As Exception

            Dim errhand As New clsErrorHandler
            Dim strTechMsg As String =
                System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." &
                System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not move row.", strTechMsg, errhand.InsertError(strTechMsg),
                                     "Program Error")

        End Try

    End Sub

    Private Sub cmdMoveRowDown_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Try

            MoveRowDown(dgAgeGroups, lstAgeGroups)

        Catch ex As Exception

            Dim errhand As New clsErrorHandler
            Dim strTechMsg As String =
                System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." &
                System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not move row.", strTechMsg, errhand.InsertError(strTechMsg),
                                     "Program Error")

        End Try

    End Sub

    Private Sub MoveRowUp(ByVal dg As DataGrid, ByVal lst As ObservableCollection(Of clsAgeGroupRec))

        Try

            Dim objSelectedRecord As clsAgeGroupRec
            Dim iIndexNo As Integer
            objSelectedRecord = CType(dg.SelectedItem, Global.SoccerManager.clsAgeGroupRec)

            iIndexNo = lst.IndexOf(objSelectedRecord)

            ' Index 0 is already the top and -1 means nothing is selected, so neither moves.
            If iIndexNo > 0 Then

                ' Removing and then inserting one slot earlier swaps the record with its upper
                ' neighbour; for example, index 3 becomes index 2.
                lst.RemoveAt(iIndexNo)
                lst.Insert(iIndexNo - 1, objSelectedRecord)
                ' Reselecting the moved record lets repeated clicks keep moving the same row.
                dg.SelectedItem = lst(iIndexNo - 1)
                ResetSortOrder(lst)

            End If

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." &
                System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Sub

    Private Sub MoveRowDown(ByVal dg As DataGrid, ByVal lst As ObservableCollection(Of clsAgeGroupRec))

        Try

            Dim objSelectedRecord As clsAgeGroupRec
            Dim iIndexNo As Integer
            objSelectedRecord = CType(dg.SelectedItem, Global.SoccerManager.clsAgeGroupRec)

            iIndexNo = lst.IndexOf(objSelectedRecord)

            ' Excludes no selection (-1) and the last row; with 5 rows, index 4 cannot move down.
            If iIndexNo >= 0 AndAlso iIndexNo <> (lst.Count - 1) Then

                lst.RemoveAt(iIndexNo)
                ' After RemoveAt(i), inserting at i + 1 places the record after the item that used
                ' to follow it.
                lst.Insert(iIndexNo + 1, objSelectedRecord)
                dg.SelectedItem = lst(iIndexNo + 1)
                ResetSortOrder(lst)

            End If

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." &
                System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Numbers the records in list order, starting at 1, counting only records whose Age_Group is
    ''' not empty. VB treats Nothing as equal to "", so null names are skipped too. For U8, blank,
    ''' U10 the result is 1, unchanged, 2.
    ''' </summary>
    Private Sub ResetSortOrder(ByVal lst As ObservableCollection(Of clsAgeGroupRec))
        Try


            Dim iSort As Integer = 1

            For Each entry In lst

                If entry.Age_Group <> "" Then
                    entry.Sort_Order = iSort
                    iSort += 1
                End If

            Next

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." &
                System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub BindToDataGrid()
        Try

            ' A Binding with no path binds to the DataContext itself, so ItemsSource becomes the
            ' collection. Its change notifications make inserts and moves appear in the grid.
            Dim dgBinding As New Binding()

            dgAgeGroups.DataContext = lstAgeGroups
            dgAgeGroups.SetBinding(ItemsControl.ItemsSourceProperty, dgBinding)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." &
                    System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Sub

    Private Sub dgOurFields_CellEditEnding(ByVal sender As Object, ByVal e As System.Windows.Controls.DataGridCellEditEndingEventArgs) _
        Handles dgAgeGroups.CellEditEnding

        Try

            Dim objSelectedRecord As New clsAgeGroupRec
            objSelectedRecord = CType(e.Row.Item, Global.SoccerManager.clsAgeGroupRec)
            ' Only the first edit of a clean record changes its state to Modified; records that
            ' are already dirty keep their current state.
            If objSelectedRecord.IsDirty = False Then
                objSelectedRecord.EntityState = clsDirtyDog.EntityStateEnum.Modified
                objSelectedRecord.RowHeaderPropChange()
            End If

        Catch ex As Exception
            ' No major implication if error occurs
            ex = Nothing
        End Try

    End Sub

    Private Sub dgOurFields_RowEditEnding(ByVal sender As Object, ByVal e As System.Windows.Controls.DataGridRowEditEndingEventArgs) _
        Handles dgAgeGroups.RowEditEnding

        Try

            Dim objSelectedRecord As clsAgeGroupRec
            objSelectedRecord = CType(e.Row.Item, Global.SoccerManager.clsAgeGroupRec)
            ' Runs at the end of every row edit, whatever the record's state.
            objSelectedRecord.RowHeaderPropChange()

        Catch ex As Exception
            ' No major implication if error occurs
            ex = Nothing
        End Try

    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Try

            Dim iChanged As Integer = 0
            Dim iInserted As Integer = 0

            ' Add/Update new records

            Dim Changes =
                   From Changed In lstAgeGroups
                   Where Changed.IsDirty()
                   Select Changed

            ' The query is deferred, so Count and the loop below each re-evaluate IsDirty on every
            ' record.
            If Changes.Count > 0 Then

                For Each newsec In Changes

                    ' Dirty rows whose name is blank or only spaces are skipped and not counted.
                    If Trim(newsec.Age_Group) <> "" Then

                        ' A positive ID marks a record that already exists in the store; zero or
                        ' less means it is new. For example, two dirty rows with IDs 7 and 0 give
                        ' one update and one add, shown as "Saved (2)".
                        If newsec.Age_Group_ID > 0 Then

                            drill.UpdateAgeGroup(newsec)
                            iChanged += 1

                        Else

                            drill.AddAgeGroup(newsec)
                            iInserted += 1

                        End If

                    End If

                Next

            End If

            If iInserted > 0 OrElse iChanged > 0 Then
                ' + binds tighter than &, so the two counts are summed before the text is joined.
                DisplayMsg("Saved (" & iChanged + iInserted & ")", True)
                bAgeGroupSaved = True
            Else
                DisplayMsg("No changes made, nothing to save", False)
            End If

        Catch ex As Exception

            Dim errhand As New clsErrorHandler
            Dim strTechMsg As String =
                System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." &
                System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not save record(s).", strTechMsg, errhand.InsertError(strTechMsg),
                                     "Program Error")

        End Try

    End Sub

    Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)

        Try

            lblActivityMsg.Content = util.AddTimeToMsg(sMsg)
            ' IIf evaluates both FindResource calls, so both styles must exist or the call throws
            ' even when only one is used.
            statMsgs.Style = IIf(bIsSuccessMsg, FindResource("ActivityMsgSuccess"), FindResource("ActivityMsgError"))

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." &
                            System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Sub

    Private Sub AddBlankRowsToDataGrid(ByVal iRowCount As Integer)

        Try

            ' Adds iRowCount records; zero or a negative count adds none. lstAgeGroups must
            ' already be loaded.
            For i As Integer = 0 To iRowCount - 1

                Dim objRecord As New clsAgeGroupRec
                objRecord.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                lstAgeGroups.Add(objRecord)

            Next

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." &
                          System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when dirty records exist and the question returns False. Result starts as
    ''' True, is replaced by the answer only when something is dirty, and is negated on return. An
    ''' unloaded list asks nothing and returns False.
    ''' </summary>
    Private Function AreThereRecordsNotSaved() As Boolean

        Try

            Dim Result As Boolean = True
            Dim bUnsavedExists As Boolean = False

            ' OK if list is empty
            If Not lstAgeGroups Is Nothing Then

                ' Unsaved records (if any)
                Dim UnsavedRecords =
                From unsaved In lstAgeGroups
                Where unsaved.IsDirty()
                Select unsaved

                ' Dirty blank rows count here, even though the save skips them.
                If UnsavedRecords.Count > 0 Then bUnsavedExists = True

            End If

            If bUnsavedExists = True Then
                Result = notify.QuestionNotification("There are unsaved records. Continue?", "Continue?")
            End If

            Return Not Result

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." &
                        System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Function

#End Region

#Region "Public Methods and Properties"

    ''' <summary>
    ''' Read by the caller after the window closes, to find out whether any record was written.
    ''' </summary>
    Public ReadOnly Property ResultFieldSaved() As Boolean
        Get
            Return bAgeGroupSaved
        End Get
    End Property

#End Region

End Class
