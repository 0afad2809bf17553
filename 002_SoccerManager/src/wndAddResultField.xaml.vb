Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data


Partial Public Class wndAddResultField

    ''' <summary>
    ''' keeps track of whether result field records have been saved
    ''' </summary>
    ''' <remarks>
    ''' 
    ''' </remarks>
    Dim bResultFieldSaved As Boolean = False

    ''' <summary>
    ''' list of Our fields (datatype=ObservableCollection(Of clsResultFieldsRec)), which stores all of our result fields
    ''' </summary>
    ''' <remarks></remarks>
    Dim lstOurFields As ObservableCollection(Of clsResultFieldsRec)

    ''' <summary>
    ''' list of Their fields (datatype=ObservableCollection(Of clsResultFieldsRec)), which stores all of their result fields
    ''' </summary>
    ''' <remarks></remarks>
    Dim lstTheirFields As ObservableCollection(Of clsResultFieldsRec)

    ''' <summary>
    ''' These objects are created in Loaded, and every handler below assumes Loaded has already run.
    ''' </summary>
    Private notify As clsNotify
    Private util As clsUtilityLib
    Private resfld As clsResultFields

    Private Sub wndAddResultField_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ''' <summary>
        ''' Loads the window and populates the form
        ''' </summary>
        ''' <remarks></remarks>
        Try

            ' create a notification object
            notify = New clsNotify

            ' create the result field object
            resfld = New clsResultFields

            ' create a utility object
            util = New clsUtilityLib

            ' populate list of our result fields
            lstOurFields = GetResultFields(True)

            ' add rows to dgOurFields and bind to the datagrid
            AddBlankRowsToDataGrid(1, True)
            BindToDataGrid(True)

            ' populate list of their result fields
            lstTheirFields = GetResultFields(False)

            ' add rows to dgTheirFields and bind to the datagrid
            AddBlankRowsToDataGrid(1, False)
            BindToDataGrid(False)

            ' display activity message, if all succeeded
            DisplayMsg("Window Loaded!", True)

        Catch ex As Exception

            ' create error handling object
            Dim eh As New clsErrorHandler
            ' The name here is the declaring type plus this method plus the error text, for
            ' example "wndAddResultField.wndAddResultField_Loaded->" followed by the message.
            Dim sProcName As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message.ToString

            ' display message
            notify.ErrorNotification("Could not load window.", _
                                     sProcName, _
                                     eh.InsertError(sProcName), _
                                     "Program Error")
        End Try
    End Sub
    Private Sub wndAddResultField_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' The Catch swallows any error, so if the unsaved check throws, e.Cancel stays False and
        ' the window closes without asking.
        Try

            ' were there any records not saved?
            If AreThereRecordsNotSaved() Then

                ' if there are records not saved, then cancel the close
                e.Cancel = True
            End If
        Catch ex As Exception

            ' stop the error message from appearing
        End Try
    End Sub
    Private Function GetResultFields(ByVal bOurFields As Boolean) As ObservableCollection(Of clsResultFieldsRec)
        Try

            ' create a new observable collection
            Dim lstResults As New ObservableCollection(Of clsResultFieldsRec)

            ' get list of result fields
            lstResults = resfld.GetResultFields(bOurFields, False)

            ' return collection
            Return lstResults
        Catch ex As Exception
            ' The error is rethrown with this method's name as a prefix and the original kept as
            ' the inner exception. Each layer adds its own prefix, so the caller's handler shows
            ' the whole chain.
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function
    Private Sub BindToDataGrid(ByVal bOurFields As Boolean)

        ''' <summary>
        ''' populates the result field datagrid with the list of result fields
        ''' </summary>
        ''' <remarks></remarks>
        Try

            ' create new binding
            Dim b As New Binding

            ' data grid object will take its data from the result fields collection
            If bOurFields Then

                ' A Binding with no Path binds ItemsSource to the DataContext itself. Setting a
                ' new collection as DataContext is therefore enough to refresh the grid.
                dgOurFields.DataContext = lstOurFields
                dgOurFields.SetBinding(DataGrid.ItemsSourceProperty, b)

            Else

                dgTheirFields.DataContext = lstTheirFields
                dgTheirFields.SetBinding(DataGrid.ItemsSourceProperty, b)

            End If

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)

        ''' <summary>
        ''' displays a time stamped message
        ''' </summary>
        ''' <param name="sMsg">message to display</param>
        ''' <param name="bIsSuccessMsg">success message?</param>
        ''' <remarks></remarks>
        Try

            ' put text to display in label at bottom of screen
            lblActivityMsg.Content = util.AddTimeToMsg(sMsg)

            ' set the style of the activity message to use [blue for success; red for failure]
            statMsgs.Style = IIf(bIsSuccessMsg, FindResource("ActivityMsgSuccess"), FindResource("ActivityMsgError"))

        Catch ex As Exception

            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    Private Sub AddBlankRowsToDataGrid(ByVal iRowCount As Integer, ByVal bOurField As Boolean)
        ''' <summary>
        ''' Adds a blank row to the data grid and one to the collection
        ''' </summary>
        ''' <remarks></remarks>

        Try

            ' add additional rows to datagrid
            For i As Integer = 0 To iRowCount - 1

                ' define a new result field record
                Dim recResult As New clsResultFieldsRec

                If bOurField Then

                    ' A row tracks either us or them, never both. The two flags are always set as
                    ' opposites.
                    recResult.Track_For_Us = True
                    recResult.Track_For_Them = False
                    recResult.Is_Active = True
                    ' The new row gets a Sort_Order one past the current count, so it sorts last.
                    ' With 3 rows it gets 4.
                    recResult.Sort_Order = lstOurFields.Count + 1

                    ' set the activity; the ID will determine whether a record is updated or inserted
                    recResult.EntityState = clsDirtyDog.EntityStateEnum.Unchanged

                    ' add a blank row at the end
                    lstOurFields.Add(recResult)

                Else

                    recResult.Track_For_Them = True
                    recResult.Track_For_Us = False
                    recResult.Is_Active = True
                    recResult.Sort_Order = lstTheirFields.Count + 1

                    ' set the activity; the ID will determine whether a record is updated or inserted
                    recResult.EntityState = clsDirtyDog.EntityStateEnum.Unchanged

                    ' add a blank row at the end
                    lstTheirFields.Add(recResult)
                End If
            Next

        Catch ex As Exception

            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' This becomes True after any save that wrote at least one row. It never resets to False, even
    ''' if later edits are left unsaved.
    ''' </summary>
    Public ReadOnly Property ResultFieldSaved As Boolean
        Get
            ''' <summary>
            ''' this returns whether result fields were saved
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Return bResultFieldSaved
        End Get
    End Property
    Private Sub cmdAddOurRow_Click(sender As Object, e As RoutedEventArgs)
        Try

            AddRow(dgOurFields, lstOurFields, True)

        Catch ex As Exception

            ' create error handling object
            Dim eh As New clsErrorHandler
            Dim sProcName As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message.ToString

            ' display message
            notify.ErrorNotification("Could not add row.", _
                                     sProcName, _
                                     eh.InsertError(sProcName), _
                                     "Program Error")
        End Try
    End Sub
    Private Sub cmdAddTheirRow_Click(sender As Object, e As RoutedEventArgs)
        Try

            AddRow(dgTheirFields, lstTheirFields, False)

        Catch ex As Exception

            ' create error handling object
            Dim eh As New clsErrorHandler
            Dim sProcName As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message.ToString

            ' display message
            notify.ErrorNotification("Could not add row.", _
                                     sProcName, _
                                     eh.InsertError(sProcName), _
                                     "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' With no row selected, SelectedItem is Nothing and IndexOf returns -1, so the new row goes in
    ''' at the top with Sort_Order 0. The local resfld hides the class field of the same name, so
    ''' inside this method resfld is the selected row, not the data object.
    ''' </summary>
    Private Sub AddRow(ByVal dg As DataGrid, ByVal lst As ObservableCollection(Of clsResultFieldsRec), ByVal bOurField As Boolean)
        Try

            ' define a new result field record
            Dim recResult As New clsResultFieldsRec

            ' get res field
            Dim resfld As clsResultFieldsRec = DirectCast(dg.SelectedItem, clsResultFieldsRec)

            ' get index of selected row
            Dim i As Integer = lst.IndexOf(resfld)

            recResult.Track_For_Us = bOurField
            recResult.Track_For_Them = Not bOurField
            recResult.Is_Active = True
            ' Sort_Order is the new row's zero-based position, so selecting the row at index 2
            ' inserts at index 3 with Sort_Order 3. Rows below it keep their old numbers until
            ' ResetSortOrder runs after a move.
            recResult.Sort_Order = i + 1

            ' set the activity; the ID will determine whether a record is updated or inserted
            recResult.EntityState = clsDirtyDog.EntityStateEnum.Unchanged

            ' insert a blank row after the selected row
            lst.Insert(i + 1, recResult)

        Catch ex As Exception

            ' create error handling object
            Dim eh As New clsErrorHandler
            Dim sProcName As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message.ToString

            ' display message
            notify.ErrorNotification("Could not add row.", _
                                     sProcName, _
                                     eh.InsertError(sProcName), _
                                     "Program Error")
        End Try
    End Sub
    Private Sub cmdMoveOurStatUp_Click(sender As Object, e As RoutedEventArgs)
        Try

            MoveStatUp(dgOurFields, lstOurFields)

        Catch ex As Exception

            ' create error handling object
            Dim eh As New clsErrorHandler
            Dim sProcName As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message.ToString

            ' display message
            notify.ErrorNotification("Could not move row.", _
                                     sProcName, _
                                     eh.InsertError(sProcName), _
                                     "Program Error")
        End Try
    End Sub
    Private Sub cmdMoveOurStatDown_Click(sender As Object, e As RoutedEventArgs)
        Try

            MoveStatDown(dgOurFields, lstOurFields)

        Catch ex As Exception

            ' create error handling object
            Dim eh As New clsErrorHandler
            Dim sProcName As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message.ToString

            ' display message
            notify.ErrorNotification("Could not move row.", _
                                     sProcName, _
                                     eh.InsertError(sProcName), _
                                     "Program Error")
        End Try
    End Sub
    Private Sub cmdMoveTheirStatUp_Click(sender As Object, e As RoutedEventArgs)
        Try

            MoveStatUp(dgTheirFields, lstTheirFields)

        Catch ex As Exception

            ' create error handling object
            Dim eh As New clsErrorHandler
            Dim sProcName As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message.ToString

            ' display message
            notify.ErrorNotification("Could not move row.", _
                                     sProcName, _
                                     eh.InsertError(sProcName), _
                                     "Program Error")
        End Try
    End Sub
    Private Sub cmdMoveTheirStatDown_Click(sender As Object, e As RoutedEventArgs)
        Try

            MoveStatDown(dgTheirFields, lstTheirFields)

        Catch ex As Exception

            ' create error handling object
            Dim eh As New clsErrorHandler
            Dim sProcName As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message.ToString

            ' display message
            notify.ErrorNotification("Could not move row.", _
                                     sProcName, _
                                     eh.InsertError(sProcName), _
                                     "Program Error")
        End Try
    End Sub
    Private Sub MoveStatUp(ByVal dg As DataGrid, ByVal lst As ObservableCollection(Of clsResultFieldsRec))
        Try

            ' get res field
            Dim resfld As clsResultFieldsRec = DirectCast(dg.SelectedItem, clsResultFieldsRec)

            ' get index of selected row
            Dim i As Integer = lst.IndexOf(resfld)

            ' cannot move up if at the beginning
            If i = 0 Then Exit Sub

            ' delete row from observable collection
            lst.RemoveAt(i)

            ' add row into observable collection at position just before selected index
            lst.Insert(i - 1, resfld)

            ' set selected row to moved row
            dg.SelectedItem = lst(i - 1)

            ResetSortOrder(lst)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    Private Sub MoveStatDown(ByVal dg As DataGrid, ByVal lst As ObservableCollection(Of clsResultFieldsRec))
        Try

            ' Get the selected item
            Dim resfld As clsResultFieldsRec = DirectCast(dg.SelectedItem, clsResultFieldsRec)

            ' get index of selected row
            Dim i As Integer = lst.IndexOf(resfld)

            ' cannot move down if at the last row
            If i = (lst.Count - 1) Then Exit Sub

            ' delete row from observable collection
            lst.RemoveAt(i)

            ' add row into observable collection at position just after selected index
            lst.Insert(i + 1, resfld)

            ' set selected row to moved row
            dg.SelectedItem = lst(i + 1)

            ResetSortOrder(lst)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    Private Sub ResetSortOrder(ByVal lst As ObservableCollection(Of clsResultFieldsRec))
        Try

            ' reset the sort order to be integers 1-n
            Dim iSortOrder As Integer = 1
            For Each recResult As clsResultFieldsRec In lst

                ' don't set for blank (newly-added rows)
                If recResult.Field_Name <> "" Then

                    recResult.Sort_Order = iSortOrder
                    iSortOrder += 1
                End If
            Next

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' e.EditAction is not checked, so this runs for both committed and cancelled edits. A row that
    ''' is already dirty keeps its current EntityState, which leaves a row that was never saved from
    ''' being turned into Modified here.
    ''' </summary>
    Private Sub dgOurFields_CellEditEnding(sender As Object, e As DataGridCellEditEndingEventArgs) Handles dgOurFields.CellEditEnding
        Try

            Dim recResults As New clsResultFieldsRec

            ' get the edited row
            recResults = DirectCast(e.Row.Item, clsResultFieldsRec)

            ' if this is existing record, mark as modified
            If Not recResults.IsDirty Then

                recResults.EntityState = clsDirtyDog.EntityStateEnum.Modified
                recResults.RowHeaderPropChange()

            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub dgOurFields_RowEditEnding(sender As Object, e As DataGridRowEditEndingEventArgs) Handles dgOurFields.RowEditEnding
        Try

            ' get the datagrid’s selected item
            ' raise the row header prop changed
            Dim leagues As clsResultFieldsRec = DirectCast(dgOurFields.SelectedItem, clsResultFieldsRec)

            ' The header change is raised at the end of every row edit on this grid, whether or
            ' not any cell changed.
            leagues.RowHeaderPropChange()

        Catch ex As Exception

        End Try
    End Sub
    Private Sub cmdSave_Click(sender As Object, e As RoutedEventArgs)
        Try

            ' messages
            Dim iUpdateCounterOur As Integer = 0
            Dim iInsertCounterOur As Integer = 0
            Dim iUpdateCounterTheir As Integer = 0
            Dim iInsertCounterTheir As Integer = 0

            ' query for all modified records and return only those that have changes
            Dim modrecsOur = From ourChanged In lstOurFields.Where(Function(ourChanged) ourChanged.IsDirty = True) _
                             Select ourChanged

            ' are there changed records?
            If modrecsOur.Count > 0 Then

                ' loop thru each changed record
                For Each recModifiedLeague As clsResultFieldsRec In modrecsOur

                    ' only save records if the text has been entered into the field
                    If Trim(recModifiedLeague.Field_Name) <> "" Then

                        ' A Field_ID above zero means the row already has an ID and is updated.
                        ' Zero or less means it is inserted, which includes the blank rows added
                        ' in this window.
                        If recModifiedLeague.Field_ID > 0 Then

                            ' Each row is written as it is reached. If a later row throws, the
                            ' rows already written stay saved and bResultFieldSaved keeps its old
                            ' value.
                            resfld.UpdateResultField(recModifiedLeague)
                            iUpdateCounterOur += 1

                        Else

                            resfld.AddResultField(recModifiedLeague)
                            iInsertCounterOur += 1

                        End If
                    End If
                Next

            End If

            ' query for all modified records and return only those that have changes
            Dim modrecsTheir = From theirChanged In lstTheirFields.Where(Function(theirChanged) theirChanged.IsDirty = True) _
                               Select theirChanged

            ' are there changed records?
            If modrecsTheir.Count > 0 Then

                ' loop thru each changed record
                For Each recModifiedLeague As clsResultFieldsRec In modrecsTheir

                    ' only save records if the text has been entered into the field
                    If Trim(recModifiedLeague.Field_Name) <> "" Then

                        If recModifiedLeague.Field_ID > 0 Then

                            resfld.UpdateResultField(recModifiedLeague)
                            iUpdateCounterTheir += 1

                        Else

                            resfld.AddResultField(recModifiedLeague)
                            iInsertCounterTheir += 1

                        End If
                    End If
                Next

            End If

            ' were there any changes?
            If iInsertCounterOur > 0 OrElse iUpdateCounterOur > 0 OrElse iInsertCounterTheir > 0 OrElse iUpdateCounterTheir > 0 Then

                ' display activity
                DisplayMsg("Ours - Saved (" & iUpdateCounterOur + iInsertCounterOur & ") " & _
                           "Theirs - Saved (" & iUpdateCounterTheir + iInsertCounterTheir & ")", True)

                ' records were saved
                bResultFieldSaved = True

            Else

                ' display activity
                DisplayMsg("No changes made, nothing to save", False)
            End If

        Catch ex As Exception
            ' create error handling object
            Dim eh As New clsErrorHandler
            Dim sProcName As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message.ToString

            ' display message
            notify.ErrorNotification("Could not save record(s).", _
                                     sProcName, _
                                     eh.InsertError(sProcName), _
                                     "Program Error")
            Exit Sub
        End Try
    End Sub
    Private Function AreThereRecordsNotSaved() As Boolean
        Try

            ' assume user wants to save any changes
            Dim bContinue As Boolean = True
            Dim bDirtyFound As Boolean = False

            ' see whether our fields grid has any unsaved records
            If Not lstOurFields Is Nothing Then

                Dim modrecsOur = From unsaved In lstOurFields.Where(Function(unsaved) unsaved.IsDirty = True) _
                                 Select unsaved

                If modrecsOur.Count > 0 Then
                    bDirtyFound = True
                End If
            End If

            ' see whether their fields grid has any unsaved records
            If Not lstTheirFields Is Nothing Then

                Dim modrecsTheir = From unsaved In lstTheirFields.Where(Function(unsaved) unsaved.IsDirty = True) _
                                   Select unsaved

                If modrecsTheir.Count > 0 Then
                    bDirtyFound = True
                End If
            End If

            ' if dirty records found, see if continue
            If bDirtyFound Then
                ' The question is asked once, whichever grid holds the unsaved rows.
                bContinue = notify.QuestionNotification("There are unsaved records. Continue?", "Continue?")
            End If

            ' This returns True to cancel the close. With no dirty rows, or when the user answers
            ' True to the question, it returns False and the window closes.
            Return Not bContinue

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function
    Private Sub dgTheirFields_CellEditEnding(sender As Object, e As DataGridCellEditEndingEventArgs) Handles dgTheirFields.CellEditEnding
        Try

            Dim recResults As New clsResultFieldsRec

            ' get the edited row
            recResults = DirectCast(e.Row.Item, clsResultFieldsRec)

            ' if this is existing record, mark as modified
            If Not recResults.IsDirty Then

                recResults.EntityState = clsDirtyDog.EntityStateEnum.Modified
                recResults.RowHeaderPropChange()

            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
