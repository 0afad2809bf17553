' Lets the user edit a grid of position groups and save new or changed rows. On load it fetches
' the groups, appends one blank row and binds the list to the grid, so the list must exist before
' the blank row is added. Editing a cell marks its row Modified, and saving walks only the dirty
' rows, updating those with an ID above zero and adding the rest. Closing asks for confirmation
' while dirty rows remain, and GroupSaved tells the caller whether any save wrote a row.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Collections.ObjectModel
Imports System.Windows.Data
Imports System.ComponentModel

Public Class wndAddPositionGroup

    Private notify As clsNotify
    Private util As clsUtilityLib
    Private grp As clsGroups
    ''' <summary>
    ''' This collection is shared by the grid, the save routine and the close check, so grid edits
    ''' and inserted rows appear here directly.
    ''' </summary>
    Private lstGroups As ObservableCollection(Of clsGroupRec)
    ''' <summary>
    ''' Turns True on the first save that writes a row and is never reset afterwards.
    ''' </summary>
    Private bGroupSaved As Boolean = False

    '**************************************************************************************************************
    Private Sub wndAddPositionGroups_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        Try
            notify = New clsNotify
            grp = New clsGroups
            util = New clsUtilityLib
            ' Must run before AddBlankRowsToDataGrid, which adds straight into this list.
            lstGroups = grp.GetGroups(True)
            AddBlankRowsToDataGrid(1)
            BindToDataGrid()
            DisplayMsg("Window Loaded!", True)
        Catch ex As Exception
            Dim err As New clsErrorHandler
            Dim ErrSig As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                                   System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            ' Helpers rethrow with prefixed messages, so a failure in binding shows up here as
            ' wndAddPositionGroup.wndAddPositionGroups_Loaded->wndAddPositionGroup.BindToDataGrid->message.
            notify.ErrorNotification("Could not load window.", ErrSig, err.InsertError(ErrSig), "Program Error")
        End Try

    End Sub

    '**************************************************************************************************************
    Private Sub wndAddResultField_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        Try
            ' Closing is cancelled only when AreThereRecordsNotSaved returns True.
            If AreThereRecordsNotSaved() Then e.Cancel = True
        Catch ex As Exception
            Dim eX2 = ex
            eX2 = Nothing
        End Try


    End Sub

    '**************************************************************************************************************
    Private Function AreThereRecordsNotSaved() As Boolean

        Try

            ' Defaults to True so that a list with no dirty rows never prompts and the function
            ' returns False.
            Dim bDoNotContinue As Boolean = True
            Dim thereAreDirtyRecs As Boolean = False
            If lstGroups IsNot Nothing Then
                Dim dirtyRecs = From unsaved In lstGroups
                    Where unsaved.IsDirty
                    Select unsaved

                If dirtyRecs.Count > 0 Then thereAreDirtyRecs = True
            End If

            ' The answer matters only when dirty rows exist; a False answer makes the function
            ' return True, and the window stays open.
            If thereAreDirtyRecs Then bDoNotContinue = notify.QuestionNotification("There are unsaved records. Continue?", "Continue?")

            AreThereRecordsNotSaved = Not bDoNotContinue


        Catch ex As Exception
            ' Rethrows with Class.Method-> added in front of the message and keeps the original as
            ' the inner exception, so the caller's signature shows the full chain.
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." &
                                    System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Function

    '**************************************************************************************************************
    Private Sub BindToDataGrid()

        Try

            ' A Binding with no path binds to the DataContext itself, so ItemsSource becomes the
            ' collection and any inserts appear in the grid.
            Dim bind As New Binding

            dgGroups.DataContext = lstGroups
            dgGroups.SetBinding(ItemsControl.ItemsSourceProperty, bind)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                    System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Sub

    '**************************************************************************************************************
    Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)

        Try
            lblActivityMsg.Content = util.AddTimeToMsg(sMsg)
            ' IIf evaluates both arguments, so both style resources are looked up on every call,
            ' and FindResource throws if either one is missing.
            statMsgs.Style = CType(IIf(bIsSuccessMsg, FindResource("ActivityMsgSuccess"), FindResource("ActivityMsgError")), Style)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                    System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Sub

    '**************************************************************************************************************
    Private Sub AddBlankRowsToDataGrid(ByVal iRowCount As Integer)

        Try
            ' Each blank row starts as Unchanged, so it is not treated as dirty until it is
            ' edited.
            For iRow = 0 To iRowCount - 1
                Dim grpAdd As New clsGroupRec
                grpAdd.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                lstGroups.Add(grpAdd)
            Next
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." &
                   System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    '**************************************************************************************************************
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim iUpdate As Integer
        Dim iAdd As Integer

        Try
            ' This query is deferred, so Count and the loop each re-evaluate IsDirty across the
            ' list.
            Dim dirtyRecs = From ourChanged In lstGroups
                Where ourChanged.IsDirty
                Select ourChanged

            If dirtyRecs.Count > 0 Then
                For Each rec As clsGroupRec In dirtyRecs
                    ' Rows whose name is blank or only whitespace are skipped and not counted,
                    ' even when they are dirty.
                    If Trim(rec.Group_Name) <> "" Then
                        ' An ID above zero marks an existing row, and zero or less is treated as a
                        ' new one.
                        If rec.Group_ID > 0 Then
                            grp.UpdateGroup(rec)
                            iUpdate += 1
                        Else
                            grp.AddGroup(rec)
                            iAdd += 1
                        End If
                    End If
                Next
            End If

            If iAdd > 0 OrElse iUpdate > 0 Then
                ' Addition happens before concatenation, so one update and one add show "Saved
                ' (2)".
                DisplayMsg("Saved (" & iUpdate + iAdd & ")", True)
                bGroupSaved = True
            Else
                ' Shown with the error style, which also happens when every dirty row had a blank
                ' name.
                DisplayMsg("No changes made, nothing to save", False)
            End If
        Catch ex As Exception
            Dim err As New clsErrorHandler
            Dim ErrSig As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." &
                                    System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not save record(s).", ErrSig, err.InsertError(ErrSig), "Program Error")
        End Try
    End Sub

    '**************************************************************************************************************
    Private Sub cmdAddRow_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Try
            Dim grpNew As New clsGroupRec
            Dim grpSel As clsGroupRec
            Dim iIndex As Integer

            grpSel = CType(dgGroups.SelectedItem, clsGroupRec)

            ' With nothing selected, IndexOf returns -1, so the new row is inserted at index 0,
            ' the top of the grid.
            iIndex = lstGroups.IndexOf(grpSel)

            grpNew.EntityState = clsDirtyDog.EntityStateEnum.Unchanged

            lstGroups.Insert(iIndex + 1, grpNew)
        Catch ex As Exception
            Dim err As New clsErrorHandler
            Dim ErrSig As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                        System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not add row.", ErrSig, err.InsertError(ErrSig), "Program Error")
        End Try
    End Sub

    '**************************************************************************************************************
    Private Sub dgGroups_CellEditEnding(ByVal sender As Object, ByVal e As System.Windows.Controls.DataGridCellEditEndingEventArgs) Handles dgGroups.CellEditEnding

        Try

            Dim recWorking As New clsGroupRec

            recWorking = CType(e.Row.Item, clsGroupRec)

            ' Only a row that is not yet dirty is switched to Modified and has RowHeaderPropChange
            ' called; rows already dirty keep their current state.
            If Not recWorking.IsDirty Then
                recWorking.EntityState = clsDirtyDog.EntityStateEnum.Modified
                recWorking.RowHeaderPropChange()
            End If

        Catch ex As Exception
            Dim eX2 = ex
            eX2 = Nothing
        End Try

    End Sub

    '**************************************************************************************************************
    Public ReadOnly Property GroupSaved() As Boolean
        Get
            ' True if any save during this window's lifetime wrote at least one row.
            GroupSaved = bGroupSaved
        End Get
    End Property


End Class
