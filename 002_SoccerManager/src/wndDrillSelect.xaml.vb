' Lists soccer drills in a grid filtered by two multi-select list boxes (age groups and drill
' types), and lets the user add, edit, delete, save and search them by name. When selection is
' enabled, it hands the chosen drill back to its owner through the DrillSelected event. Loaded
' creates the helper objects, fills the list boxes, then the grid; later selection changes and
' dialog saves reload through FillDataGrid, which rebuilds lstDrills from drill.GetDrills. Before
' a reload or closing, AreThereRecordsNotSaved checks lstDrills for dirty rows. Event handlers
' report failures through clsNotify and clsErrorHandler, while helper methods rethrow with a
' "Class.Method->" prefix so messages chain.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input

''' <summary>
''' Interaction logic for wndDrillSelect.xaml
''' </summary>
Public Class wndDrillSelect

    ''' <summary>
    ''' notify, drill and util are created only in the Loaded handler, so every other handler
    ''' depends on Loaded having run first.
    ''' </summary>
    Private notify As clsNotify                             ' Notification Functions
    Private drill As clsDrills                              ' Drill Class
    Private util As clsUtilityLib                           ' Miscellaneous Functions
    Private iDrillID As Integer = -1                        ' ID of selected Age Type
    Private sSelectedDrill As String                        ' Selected Drill
    ''' <summary>
    ''' Raised only by cmdSelect_Click, carrying the selected row's Drill_Name and Drill text; the
    ''' window stays open afterwards.
    ''' </summary>
    Public Event DrillSelected(sDrillName As String, _
                               sDrill As String)       ' Returns Drill Selected
    ''' <summary>
    ''' Holds the full result of the last FillDataGrid call. A name search binds the grid to a
    ''' filtered query over this list without replacing it, so the dirty check still sees every
    ''' loaded row.
    ''' </summary>
    Private lstDrills As ObservableCollection(Of clsDrillRec)   ' Drill List
    ''' <summary>
    ''' Defaults to True; the owner can turn it off through IsDrillSelectable, and the Select button
    ''' then only shows a warning.
    ''' </summary>
    Private bIsDrillSelectable As Boolean = True            ' A Drill can be selected and returned (else used just for input)

    ' ******************************************************************************************
    ' * Form Load
    ' ******************************************************************************************
    Private Sub wndDrillSelect_Loaded(sender As System.Object, _
                                      e As System.Windows.RoutedEventArgs) _
            Handles Me.Loaded

        ' drill must be created before FillListBoxes and FillDataGrid run, because both read from
        ' it.
        Try
            ' Instantiate Classes
            drill = New clsDrills
            notify = New clsNotify
            util = New clsUtilityLib

            ' Fill Age Group & Drill Listboxes
            FillListBoxes(True, True)

            ' Fill Data Grid
            FillDataGrid()

            ' Display Message
            DisplayMsg("Window Loaded!", True)

        Catch ex As Exception
            Dim sErr As String
            Dim errClass As New clsErrorHandler

            ' Builds "Class.Method->message". A helper that rethrew adds its own prefix, so a
            ' failed load can read
            ' "wndDrillSelect.wndDrillSelect_Loaded->frmDrillSelect.FillDataGrid->..." followed by
            ' the original message.
            sErr = Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                   Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message

            ' The result of InsertError for the built text is passed along with the user message
            ' and the detail string.
            notify.ErrorNotification("Could not load window.", sErr, errClass.InsertError(sErr), "Program Error")
        End Try

    End Sub            ' Load Form

    ' ******************************************************************************************
    ' * Form Closing
    ' ******************************************************************************************
    Private Sub wndDrillSelect_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

        ' AreThereRecordsNotSaved returns True only when dirty rows exist and the user declines to
        ' continue, and that case cancels the close.
        Try
            ' If there are unsaved records, ask user if he/she wants to proceed
            If AreThereRecordsNotSaved() Then e.Cancel = True

        Catch ex As Exception       ' Error
            ' Any exception here is discarded, so the close goes ahead as if nothing were unsaved.
            ex = Nothing
        End Try

    End Sub         ' Form Closing

    ' ******************************************************************************************
    ' * See if there are records not saved
    ' ******************************************************************************************
    Private Function AreThereRecordsNotSaved() As Boolean

        Try
            ' Starts as True, so with no dirty rows the function returns False and the caller goes
            ' on.
            Dim bProceed As Boolean = True
            Dim bRecordsUnsaved As Boolean = False

            ' Before the first FillDataGrid, lstDrills is Nothing, which is treated as nothing
            ' unsaved.
            If Not lstDrills Is Nothing Then
                ' Get Dirty records
                Dim results = From unsaved In lstDrills
                              Where unsaved.IsDirty
                              Select unsaved

                ' A single row with IsDirty set is enough to trigger the question.
                If results.Count > 0 Then
                    bRecordsUnsaved = True
                End If
            End If

            If bRecordsUnsaved Then
                ' The user's answer decides the result: True means go on despite the unsaved rows.
                bProceed = notify.QuestionNotification("There are unsaved records. Continue?", "Continue?")
            End If

            ' The result is inverted. For example, with two dirty rows and the user answering No,
            ' bProceed is False and the function returns True, which tells callers to stop.
            Return Not bProceed

        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                                Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Function         ' Unsaved Records

    ' ******************************************************************************************
    ' * Fill Group Age & Drill Listboxes
    ' ******************************************************************************************
    Private Sub FillListBoxes(bFillAgeGroups As Boolean, _
                              bFillDrillTypes As Boolean)

        Try
            ' These start as empty collections, and the ones whose flag is set are replaced by the
            ' collections the drill class returns.
            Dim collAgeGroups As New ObservableCollection(Of clsAgeGroupRec)
            Dim collDrillTypes As New ObservableCollection(Of clsDrillTypeRec)
            ' A Binding with no Path binds to the control's DataContext itself, so setting
            ' DataContext and then this binding makes the collection the ItemsSource. The same
            ' instance serves both list boxes.
            Dim bindingList As New Binding

            ' Fill Age Groups
            If bFillAgeGroups Then
                ' Fill Collection
                collAgeGroups = drill.GetAgeGroups(False)

                ' Fill List Box
                lstAgeGroup.SelectedValuePath = "Age_Group_ID"
                ' SelectedValuePath makes SelectedValue use the record ID, while DisplayMemberPath
                ' shows the name text.
                lstAgeGroup.DisplayMemberPath = "Age_Group"
                lstAgeGroup.DataContext = collAgeGroups
                lstAgeGroup.SetBinding(ItemsControl.ItemsSourceProperty, bindingList)

                ' Setting the selected value to -1 leaves no age group selected unless some record
                ' has that ID.
                lstAgeGroup.SelectedValue = -1
            End If

            ' Fill Drill Types
            If bFillDrillTypes Then
                ' Fill Collection
                collDrillTypes = drill.GetDrillTypes(False)

                ' Fill List Box
                lstDrillType.SelectedValuePath = "Drill_Type_ID"
                lstDrillType.DisplayMemberPath = "Drill_Type"
                ' Drill types follow the same pattern as age groups: ID as the value, name as the
                ' display text, and the collection as DataContext.
                lstDrillType.DataContext = collDrillTypes
                lstDrillType.SetBinding(ItemsControl.ItemsSourceProperty, bindingList)

                ' Starts with no drill type selected, unless a record has ID -1.
                lstDrillType.SelectedValue = -1
            End If

        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                                Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Sub           ' Fill Listboxes

    ' ******************************************************************************************
    ' * Fill Data Grid
    ' ******************************************************************************************
    Private Sub FillDataGrid()

        Try
            ' Each array stays Nothing when its list box has no selection, rather than being an
            ' empty array, and is passed to GetDrills that way.
            Dim iDrillIDs() As Integer = Nothing                    ' Array of Selected Drills
            Dim iAgeGroupIDs() As Integer = Nothing                 ' Array of Selected Age Groups
            Dim bindingList As New Binding                          ' Binding List

            ' Create Age Group/Drill List for Datagrid
            lstDrills = New ObservableCollection(Of clsDrillRec)
            ' Clears the grid and the drill text box before the reload, so a failure partway
            ' through leaves them empty instead of showing stale rows.
            dgDrills.DataContext = Nothing
            txtDrill.Text = ""

            ' Load Drill Types into Array
            Dim iIndex As Integer = 0

            ' ReDim takes an upper bound, so the count is reduced by one. For example, two
            ' selected drill types with IDs 3 and 7 give ReDim iDrillIDs(1) and the contents {3,
            ' 7}.
            If lstDrillType.SelectedItems.Count > 0 Then
                ReDim iDrillIDs(lstDrillType.SelectedItems.Count - 1)

                ' Items are copied in the list box's SelectedItems order, and iIndex advances once
                ' per item.
                For Each Item As clsDrillTypeRec In lstDrillType.SelectedItems
                    iDrillIDs(iIndex) = Item.Drill_Type_ID
                    iIndex = iIndex + 1
                Next
            End If

            ' Load Age Groups into Array
            iIndex = 0

            ' Age groups are gathered the same way. iIndex was reset just before, so this array
            ' also starts at slot 0.
            If lstAgeGroup.SelectedItems.Count > 0 Then
                ReDim iAgeGroupIDs(lstAgeGroup.SelectedItems.Count - 1)

                For Each Item As clsAgeGroupRec In lstAgeGroup.SelectedItems
                    iAgeGroupIDs(iIndex) = Item.Age_Group_ID
                    iIndex = iIndex + 1
                Next
            End If

            ' Fill Drill Collection
            lstDrills = drill.GetDrills(iDrillIDs, iAgeGroupIDs)

            ' Fill Datagrid
            dgDrills.DataContext = lstDrills
            ' Binds ItemsSource to the new DataContext, which replaces any filtered search result
            ' the grid was showing.
            dgDrills.SetBinding(ItemsControl.ItemsSourceProperty, bindingList)

        Catch ex As Exception
            ' Unlike the other helpers, the prefix here is a fixed string rather than being read
            ' through reflection.
            Throw New Exception("frmDrillSelect.FillDataGrid->" & ex.Message, ex)
        End Try

    End Sub        ' Fill Drill Data Grid

    ' ******************************************************************************************
    ' * Open Drill Details Window
    ' ******************************************************************************************
    Private Sub cmdDrillDetails_Click(sender As System.Object, _
                                      e As System.Windows.RoutedEventArgs)

        Try
            ' The detail dialog is the same window used for adding, but it is given the selected
            ' record first.
            Dim wndDet As New wndAddDrill

            ' With no row selected, the click does nothing and shows no message.
            If Not dgDrills.SelectedItem Is Nothing Then
                wndDet.DrillRec = dgDrills.SelectedItem
                wndDet.ShowDialog()

                ' The list boxes and grid are reloaded only after a save. Reloading the list boxes
                ' resets their selections, so the grid then shows the unfiltered result.
                If wndDet.Drill_Saved Then
                    FillListBoxes(True, True)
                    FillDataGrid()
                End If
            End If

        Catch ex As Exception
            Dim sErr As String
            Dim errClass As New clsErrorHandler

            sErr = Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                   Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message

            notify.ErrorNotification("Could not open window.", sErr, errClass.InsertError(sErr), "Program Error")
        End Try

    End Sub       ' Edit Drill Details

    ' ******************************************************************************************
    ' * Select Drill
    ' ******************************************************************************************
    Private Sub cmdSelect_Click(sender As System.Object, _
                                e As System.Windows.RoutedEventArgs)

        Try
            If bIsDrillSelectable Then
                ' Select Drill
                Dim drillSelected As New clsDrillRec

                ' SelectedItem is Nothing when no row is selected, which the next check catches.
                drillSelected = dgDrills.SelectedItem
                If drillSelected Is Nothing Then
                    notify.WarningNotification("Please select a drill.", "Invalid Selection")
                Else
                    ' Only the name and drill text are passed to the owner, not the record itself.
                    RaiseEvent DrillSelected(drillSelected.Drill_Name, drillSelected.Drill)
                End If
            Else
                ' This path is taken when the owner set IsDrillSelectable to False.
                notify.WarningNotification("The 'Select' button is only valid if a practice is being edited.", "Invalid Selection")
            End If

        Catch ex As Exception
            Dim sErr As String
            Dim errClass As New clsErrorHandler

            sErr = Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                   Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message

            notify.ErrorNotification("Problem selecting drill.", sErr, errClass.InsertError(sErr), "Program Error")
        End Try

    End Sub       ' Select Drill

    ' ******************************************************************************************
    ' * Delete Drill
    ' ******************************************************************************************
    Private Sub cmdDelete_Click(sender As System.Object, _
                                e As System.Windows.RoutedEventArgs)

        Try
            ' The confirmation comes before the selection check, so with no row selected the user
            ' is asked and then warned.
            If notify.QuestionNotification("Delete this Drill?", "Continue?") Then
                Dim drillDelete As clsDrillRec = dgDrills.SelectedItem

                If drillDelete Is Nothing Then
                    notify.WarningNotification("Please select a drill.", "Invalid Selection")
                ElseIf drill.DeleteDrill(drillDelete.Drill_ID) Then
                    DisplayMsg("Drill Deleted!", True)
                    FillDataGrid()
                Else
                    DisplayMsg("Could not delete drill", False)
                End If
            End If

        Catch ex As Exception
            Dim sErr As String
            Dim errClass As New clsErrorHandler

            sErr = Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                   Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message

            notify.ErrorNotification("Could not delete drill.", sErr, errClass.InsertError(sErr), "Program Error")
        End Try

    End Sub       ' Delete Drill

    ' ******************************************************************************************
    ' * Drill Type List Box Selection Changed
    ' ******************************************************************************************
    Private Sub lstDrillType_SelectionChanged(sender As System.Object, _
                                              e As System.Windows.Controls.SelectionChangedEventArgs)

        Try
            ' The reload would drop unsaved edits, so the user is asked first, as on closing.
            If AreThereRecordsNotSaved() Then Return
            ' The search box is reset before the reload, because FillDataGrid replaces any
            ' filtered view with the full filtered list.
            ClearSearch()
            FillDataGrid()

        Catch ex As Exception
            Dim sErr As String
            Dim errClass As New clsErrorHandler

            sErr = Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                   Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message

            notify.ErrorNotification("Could not retrieve data.", sErr, errClass.InsertError(sErr), "Program Error")
        End Try

    End Sub       ' Drill Group Type Changed

    ' ******************************************************************************************
    ' * Drill Age Group List Box Selection Changed
    ' ******************************************************************************************
    Private Sub lstAgeGroup_SelectionChanged(sender As System.Object, _
                                             e As System.Windows.Controls.SelectionChangedEventArgs)

        Try
            ' This uses the same unsaved-row check and reload order as the drill type handler.
            If AreThereRecordsNotSaved() Then Return
            ClearSearch()
            FillDataGrid()

        Catch ex As Exception
            Dim sErr As String
            Dim errClass As New clsErrorHandler

            sErr = Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                   Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message

            notify.ErrorNotification("Could not retrieve data.", sErr, errClass.InsertError(sErr), "Program Error")
        End Try

    End Sub        ' Age Group Type Changed

    ' ******************************************************************************************
    ' * Save Drill
    ' ******************************************************************************************
    Private Sub cmdSave_Click(sender As System.Object, _
                              e As System.Windows.RoutedEventArgs)

        Try
            Dim drillRec As New clsDrillRec

            ' With no row selected, the click does nothing and shows no message.
            If dgDrills.SelectedIndex > -1 Then
                ' The next line pushes the grid's ItemsSource binding back to its source before
                ' the record's state is read.
                drillRec = dgDrills.SelectedItem

                ' Update Grid and Drill Class
                dgDrills.GetBindingExpression(ItemsControl.ItemsSourceProperty).UpdateSource()

                ' Save Drill if Modified
                If drillRec.EntityState = clsDirtyDog.EntityStateEnum.Modified Then
                    ' Only a record whose EntityState is Modified is sent to UpdateDrill. Any
                    ' other state shows the "not modified" message, and dirty rows other than the
                    ' selected one are left unsaved.
                    If drill.UpdateDrill(drillRec) Then
                        DisplayMsg("Drill Updated!", True)
                    Else
                        DisplayMsg("Could not update drill.", False)
                    End If
                Else
                    DisplayMsg("Drill not modified - nothing to save.", False)
                End If
            End If

        Catch ex As Exception
            Dim sErr As String
            Dim errClass As New clsErrorHandler

            sErr = Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                   Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message

            notify.ErrorNotification("Could not update drill.", sErr, errClass.InsertError(sErr), "Program Error")
        End Try

    End Sub        ' Save Drill

    ' ******************************************************************************************
    ' * Display Message on Screen
    ' ******************************************************************************************
    Private Sub DisplayMsg(ByVal sMsg As String, _
                           ByVal bIsSuccessMsg As Boolean)

        Try
            ' The message text and the status bar style are set together, so the colour matches
            ' the outcome.
            lblActivityMsg.Content = sMsg
            ' IIf evaluates both arguments, so both ActivityMsgSuccess and ActivityMsgError must
            ' be findable resources, even though only one of them is used.
            statMsgs.Style = IIf(bIsSuccessMsg, Me.FindResource("ActivityMsgSuccess"), Me.FindResource("ActivityMsgError"))

        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                                Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Sub     ' Display Message

    ' ******************************************************************************************
    ' * Add a Drill
    ' ******************************************************************************************
    Private Sub cmdAddDrill_Click(sender As System.Object, _
                                  e As System.Windows.RoutedEventArgs)

        Try
            Dim wndAdd As New wndAddDrill

            ' ShowDialog blocks until the add window closes, and Drill_Saved is read afterwards.
            wndAdd.ShowDialog()
            If wndAdd.Drill_Saved Then
                FillListBoxes(True, True)
                ' List boxes are reloaded before the grid, so the grid is built from the reset
                ' selections.
                FillDataGrid()
            End If

        Catch ex As Exception
            Dim sErr As String
            Dim errClass As New clsErrorHandler

            sErr = Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                   Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message

            notify.ErrorNotification("Could not open window.", sErr, errClass.InsertError(sErr), "Program Error")
        End Try

    End Sub       ' Add a Drill

    ' ******************************************************************************************
    ' * Search Drill Name
    ' ******************************************************************************************
    Private Sub cmdSearchDrillName_Click(sender As System.Object, _
                                         e As System.Windows.RoutedEventArgs)

        Try
            ' The work is shared with the Return-key handler, and each caller reports its own
            ' error text.
            DoDrillSearch()

        Catch ex As Exception
            Dim sErr As String
            Dim errClass As New clsErrorHandler

            sErr = Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                   Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message

            notify.ErrorNotification("Problem with search.", sErr, errClass.InsertError(sErr), "Program Error")
        End Try

    End Sub    ' Search Name Button Click

    ' ******************************************************************************************
    ' * Search Drill Name by pressing Return Key
    ' ******************************************************************************************
    Private Sub txtSearchDrillName_KeyDown(sender As Object, _
                                           e As System.Windows.Input.KeyEventArgs)

        Try
            ' Only the Return key triggers a search; all other keys pass through.
            If e.Key = Key.Return Then DoDrillSearch()

        Catch ex As Exception
            Dim sErr As String
            Dim errClass As New clsErrorHandler

            sErr = Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                   Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message

            notify.ErrorNotification("Error Performing the search.", sErr, errClass.InsertError(sErr), "Program Error")
        End Try

    End Sub     ' Search Drill Key Down

    ' ******************************************************************************************
    ' * Search Drill Name
    ' ******************************************************************************************
    Private Sub DoDrillSearch()

        Try
            Dim bindingList As New Binding

            ' Search Name
            If cmdSearchDrillName.Content = "Search" Then
                ' An empty search box does nothing, and the button keeps showing "Search".
                If txtSearchDrillName.Text <> "" Then
                    ' The match is case-insensitive and finds the text anywhere in the name. For
                    ' example, "pass" matches "Passing Square". The query is deferred, so it is
                    ' evaluated over lstDrills when the grid enumerates it.
                    Dim results = From allDrills In lstDrills
                                  Where allDrills.Drill_Name.ToLower().Contains(txtSearchDrillName.Text.ToLower())
                                  Select allDrills

                    ' Fill Datagrid
                    dgDrills.DataContext = results
                    dgDrills.SetBinding(ItemsControl.ItemsSourceProperty, bindingList)
                    ' Clears the row selection, since the previously selected row may not be in
                    ' the filtered result.
                    dgDrills.SelectedIndex = -1

                    ' The button text doubles as state: "X" means a filter is showing, and the
                    ' next click takes the reset branch.
                    cmdSearchDrillName.Content = "X"
                End If
            Else
                ' Reset display
                FillDataGrid()
                ' Runs after the reload, which puts the button back to "Search" and empties the
                ' search box.
                ClearSearch()
            End If

        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                                Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Sub       ' Do Drill Search

    ' ******************************************************************************************
    ' * Clear Drill Search
    ' ******************************************************************************************
    Private Sub ClearSearch()

        Try
            ' Also called by the list box handlers, so any filter change ends an active search.
            txtSearchDrillName.Text = ""
            cmdSearchDrillName.Content = "Search"

        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                                Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Sub       ' Clear Search

    ' ******************************************************************************************
    ' * Set to Selectable (if Selecting for a Practice)
    ' ******************************************************************************************
    Public WriteOnly Property IsDrillSelectable() As Boolean
        Set(value As Boolean)
            ' Write-only, and read only by cmdSelect_Click. It has to be set before the user
            ' clicks Select to have any effect.
            bIsDrillSelectable = value
        End Set
    End Property          ' Set Drill Selectable

End Class
