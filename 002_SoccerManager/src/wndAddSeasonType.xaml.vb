' Lets the user edit season types in a grid and save them. On load it creates the helper objects,
' fetches the existing types into lstTypes, adds one blank row and binds that list to the grid.
' The load handler must run first, because every other handler uses the objects it creates.
' Editing a cell marks its record Modified. Save walks the dirty records and updates or adds each
' one through typ, and closing asks for confirmation while dirty records remain.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Public Class wndAddSeasonType

    Dim notify As clsNotify
    Dim util As clsUtilityLib
    Dim typ As clsSeasonType

    ''' <summary>
    ''' Set to True only after a save that writes at least one record. It is never reset and is
    ''' exposed through GroupSaved.
    ''' </summary>
    Dim bTypeSaved As Boolean = False

    ''' <summary>
    ''' This one collection is both the grid's source and the set that save and close scan. Because
    ''' it is observable, rows inserted here appear in the grid without rebinding.
    ''' </summary>
    Dim lstTypes As ObjectModel.ObservableCollection(Of clsSeasonTypeRec)


    Private Sub wndAddPositionGroups_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            notify = New clsNotify()
            typ = New clsSeasonType
            util = New clsUtilityLib

            ' The list must exist before the blank row is appended and the grid is bound.
            lstTypes = typ.GetSeasonTypes(False)

            ' The blank row is marked Unchanged, so it does not count as dirty. An untouched blank
            ' row therefore neither triggers the close prompt nor reaches save.
            AddBlankRowsToDataGrid(1)
            BindToDataGrid()
            DisplayMsg("Window Loaded!", True)

        Catch ex As Exception
            Dim errHandle As New clsErrorHandler()
            Dim errMsg As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not load window.", errMsg, errHandle.InsertError(errMsg), "Program Error")
        End Try
    End Sub


    Private Sub wndAddResultField_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            ' Cancelling here keeps the window open when the user declines to discard unsaved
            ' edits.
            If AreThereRecordsNotSaved() Then
                e.Cancel = True
            End If

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Returns True only when the close must be stopped. For example, two dirty records and a "No"
    ''' answer make bMayClose False, so the result is True. With no dirty records there is no prompt
    ''' and the result is False.
    ''' </summary>
    Private Function AreThereRecordsNotSaved() As Boolean
        Try
            Dim bMayClose As Boolean = True
            Dim bUnsavedRecordsExist As Boolean = False

            If lstTypes IsNot Nothing Then
                Dim dgCntLst = From unsaved In lstTypes
                        Where unsaved.IsDirty = True
                        Select unsaved

                If dgCntLst.Count > 0 Then
                    bUnsavedRecordsExist = True
                End If
            End If

            If bUnsavedRecordsExist = True Then
                bMayClose = notify.QuestionNotification("There are unsaved records. Continue?", "Continue?")
            End If

            Return Not bMayClose

        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function


    Private Sub BindToDataGrid()
        Try
            ' A Binding with no path binds to the DataContext itself, so ItemsSource becomes
            ' lstTypes.
            Dim qrBind As New Binding()
            dgTypes.DataContext = lstTypes
            dgTypes.SetBinding(DataGrid.ItemsSourceProperty, qrBind)

        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub


    Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)
        Try
            lblActivityMsg.Content = util.AddTimeToMsg(sMsg)
            ' Chooses the status bar style by the success flag. Both resource keys must exist or
            ' FindResource throws.
            statMsgs.Style = IIf(bIsSuccessMsg, FindResource("ActivityMsgSuccess"), FindResource("ActivityMsgError"))

        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub


    Private Sub AddBlankRowsToDataGrid(ByVal iRowCount As Integer)
        Try
            Dim iRow As Integer
            Dim oRec As clsSeasonTypeRec

            ' A count of zero or less adds no rows.
            For iRow = 0 To (iRowCount - 1)
                oRec = New clsSeasonTypeRec()
                oRec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                lstTypes.Add(oRec)
            Next

        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub


    Private Sub cmdSave_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim iCountUpdates, iCountAdds As Integer
            Const sType As String = "Season Type"

            ' The query is deferred, so Count and For Each each run it again over the current
            ' list.
            Dim dgCntLines = From ourChanged In lstTypes
                    Where ourChanged.IsDirty = True
                    Select ourChanged

            If dgCntLines.Count > 0 Then
                For Each oRec In dgCntLines
                    ' Dirty records with a blank or whitespace-only name are skipped and are not
                    ' counted in the totals.
                    If Trim(oRec.Season_Type) <> "" Then
                        ' A positive ID marks a record that already exists. Zero or a negative ID
                        ' means a new record.
                        If oRec.Season_Type_ID > 0 Then
                            'this is an update
                            typ.UpdateSeasonType(oRec)
                            iCountUpdates = iCountUpdates + 1
                        Else
                            'this is an add
                            oRec.Sort_Order = typ.GetNextSortVal()
                            typ.AddSeasonType(oRec)
                            iCountAdds = iCountAdds + 1
                        End If
                    End If
                Next
            End If


            If iCountAdds > 0 OrElse iCountUpdates > 0 Then
                ' Shows the combined count: 2 updates and 1 add display "Saved (3)".
                DisplayMsg("Saved (" & CStr(iCountUpdates + iCountAdds) & ")", True)
                bTypeSaved = True
            Else
                DisplayMsg("No changes made, nothing to save", False)
            End If

        Catch ex As Exception
            Dim errHandle As New clsErrorHandler()
            Dim errMsg As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not save record(s).", errMsg, errHandle.InsertError(errMsg), "Program Error")
        End Try
    End Sub


    Private Sub cmdAddRow_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim oNewGroup As New clsSeasonTypeRec
            Dim oSelectedRec As clsSeasonTypeRec = dgTypes.SelectedItem
            ' With nothing selected, IndexOf returns -1 and the new row goes in at index 0. With
            ' the row at index 2 selected, it goes in at index 3.
            Dim iSelectedIndex As Integer = lstTypes.IndexOf(oSelectedRec)

            oNewGroup.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            lstTypes.Insert(iSelectedIndex + 1, oNewGroup)

        Catch ex As Exception
            Dim errHandle As New clsErrorHandler()
            Dim errMsg As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not add row.", errMsg, errHandle.InsertError(errMsg), "Program Error")
        End Try
    End Sub


    Private Sub dgTypes_CellEditEnding(sender As Object, e As DataGridCellEditEndingEventArgs) Handles dgTypes.CellEditEnding
        Try
            Dim dgEdit As New clsSeasonTypeRec()

            ' The edited row's bound item is the record that gets marked.
            dgEdit = e.Row.Item
            ' Only the first edit on a clean row sets Modified and refreshes the row header. The
            ' row edited is the one in the event args.
            If dgEdit.IsDirty = False Then
                dgEdit.EntityState = clsDirtyDog.EntityStateEnum.Modified
                dgEdit.RowHeaderPropChange()
            End If

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Reports whether any save in this window wrote a record. Once True, it stays True.
    ''' </summary>
    Public ReadOnly Property GroupSaved() As Boolean
        Get
            Return bTypeSaved
        End Get
    End Property

End Class
