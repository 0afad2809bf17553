' Lists practice documents in a grid, filtered by the drill types and age groups picked in two
' multi-select lists. It also lets the user attach a file with a name, description, drill type,
' age group and full-practice flag, and saves, opens or deletes those records through
' clsPracticeDocs. On load the helper objects are created first, then the combo and list boxes are
' filled from clsDrills, then the grid; every later handler depends on those fields already being
' set. Saving turns typed drill type and age group text into IDs, adding unknown values and
' reloading the lists. A name search filters the in-memory lstDocs, and the search button's
' caption serves as the on/off state of that filter.
Imports System.Windows.Media.Animation
Imports System.Printing
Imports System.ComponentModel
Imports System.Math
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input


Public Class wndPracticeDocs
    Private notify As clsNotify
    Private docs As clsPracticeDocs
    Private util As clsUtilityLib
    Private sPracDocsPath As String = "\Docs\PracticeDocs\"
    ''' <summary>
    ''' Holds the picked file's name without its folder, as set by cmdSelFile_Click; ClearAllFields
    ''' does not reset it, so it keeps its value until another file is picked.
    ''' </summary>
    Private sFileName As String
    Private drill As clsDrills
    ''' <summary>
    ''' Holds the whole result of the last FillDataGrid call; DoDocSearch filters this list, so a
    ''' name search only covers rows that already match the selected drill types and age groups.
    ''' </summary>
    Private lstDocs As ObservableCollection(Of clsPracticeDocRec)

    ''' <summary>
    ''' Initialize window and library variable
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub wndAddPracticeDocs_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' The helpers must exist before FillComboBoxes and FillDataGrid run, since both call
            ' through drill and docs.
            docs = New clsPracticeDocs
            util = New clsUtilityLib
            notify = New clsNotify
            drill = New clsDrills

            FillComboBoxes(True, True)

            ' Runs after the lists are bound and before anything is selected, so both ID arrays in
            ' FillDataGrid are left as Nothing on this first call.
            FillDataGrid()

            DisplayMsg("Window Loaded!", True)

        Catch ex As Exception
            Dim errObj As New clsErrorHandler
            ' Builds "wndPracticeDocs.wndAddPracticeDocs_Loaded->message" from reflection; the
            ' same pattern is used in every handler that reports errors.
            Dim strError As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message
            ' InsertError logs the text and its return value is handed to the notification shown
            ' to the user.
            notify.ErrorNotification("Could not load window.", strError, errObj.InsertError(strError), "Program Error")
        End Try

    End Sub

    ''' <summary>
    ''' Fill age group and drill type combo boxes
    ''' </summary>
    ''' <param name="bFillAgeGroups"></param>
    ''' <param name="bFillDrillTypes"></param>
    ''' <remarks></remarks>
    Private Sub FillComboBoxes(ByVal bFillAgeGroups As Boolean, ByVal bFillDrillTypes As Boolean)
        Dim lstAG As New ObservableCollection(Of clsAgeGroupRec)
        Dim lstDT As New ObservableCollection(Of clsDrillTypeRec)

        Try
            ' A Binding with no Path binds ItemsSource to the control's own DataContext, so
            ' setting DataContext to a collection shows it; the one Binding object is reused for
            ' all four controls.
            Dim binding As New Binding

            If bFillAgeGroups = True Then
                ' The empty collections created above are replaced here; they are kept only when
                ' the matching flag is False.
                lstAG = drill.GetAgeGroups(False)


                cbAgeGroup.SelectedValuePath = "Age_Group_ID"
                cbAgeGroup.DisplayMemberPath = "Age_Group"
                cbAgeGroup.DataContext = lstAG
                cbAgeGroup.SetBinding(ComboBox.ItemsSourceProperty, binding)
                ' Setting SelectedValue to -1 leaves no item selected, as long as no record
                ' carries that ID.
                cbAgeGroup.SelectedValue = -1

                ' The filter list box shares the same collection as the entry combo box, so both
                ' show the same age groups.
                lstAgeGroup.SelectedValuePath = "Age_Group_ID"
                lstAgeGroup.DisplayMemberPath = "Age_Group"
                lstAgeGroup.DataContext = lstAG
                lstAgeGroup.SetBinding(ListBox.ItemsSourceProperty, binding)
                lstAgeGroup.SelectedValue = -1
            End If

            If bFillDrillTypes = True Then
                lstDT = drill.GetDrillTypes(False)

                cbDrillType.SelectedValuePath = "Drill_Type_ID"
                cbDrillType.DisplayMemberPath = "Drill_Type"
                cbDrillType.DataContext = lstDT
                cbDrillType.SetBinding(ComboBox.ItemsSourceProperty, binding)
                cbDrillType.SelectedValue = -1

                lstDrillType.SelectedValuePath = "Drill_Type_ID"
                lstDrillType.DisplayMemberPath = "Drill_Type"
                lstDrillType.DataContext = lstDT
                lstDrillType.SetBinding(ListBox.ItemsSourceProperty, binding)
                lstDrillType.SelectedValue = -1
            End If

        Catch ex As Exception
            ' Rethrows with the method name prefixed and the original exception kept as
            ' InnerException, so the calling handler logs the full chain.
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Get list of drills based on selected drill types and fill data grid
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillDataGrid()
        Try
            ' Each array stays Nothing when its list has no selection and is passed to GetDrills
            ' that way.
            Dim iDrillTypeIDs(), iAgeGroupIDs() As Integer
            Dim binding As New Binding

            lstDocs = New ObservableCollection(Of clsPracticeDocRec)
            dgDocs.DataContext = Nothing

            Dim i As Integer = 0

            If lstDrillType.SelectedItems.Count > 0 Then
                ' Sizes the array to the selection count; for example three selected drill types
                ' give indexes 0 to 2, filled in selection order.
                ReDim iDrillTypeIDs(lstDrillType.SelectedItems.Count - 1)
                For Each oDrillType As clsDrillTypeRec In lstDrillType.SelectedItems
                    iDrillTypeIDs(i) = oDrillType.Drill_Type_ID
                    i = i + 1
                Next
            End If

            ' The counter is shared, so it must go back to zero before the age-group array is
            ' filled.
            i = 0
            If lstAgeGroup.SelectedItems.Count > 0 Then
                ReDim iAgeGroupIDs(lstAgeGroup.SelectedItems.Count - 1)
                For Each oAgeGroup As clsAgeGroupRec In lstAgeGroup.SelectedItems
                    iAgeGroupIDs(i) = oAgeGroup.Age_Group_ID
                    i = i + 1
                Next
            End If

            lstDocs = docs.GetDrills(iDrillTypeIDs, iAgeGroupIDs)

            dgDocs.DataContext = lstDocs
            dgDocs.SetBinding(DataGrid.ItemsSourceProperty, binding)
            dgDocs.SelectedIndex = -1

        Catch ex As Exception
            Throw New Exception("frmDrillSelect.FillDataGrid->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Get file selected by user
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdSelFile_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim fd As New Microsoft.Win32.OpenFileDialog
            fd.Filter = "All Files|*.*"
            ' ShowDialog returns a nullable Boolean; the branch runs only when the user confirms,
            ' not on cancel.
            If fd.ShowDialog() Then
                txtPath.Text = fd.FileName
                sFileName = fd.SafeFileName
                ' The suggested document name is the text before the first dot; for
                ' "Drill.Plan.pdf" InStr gives 6, so Left takes 5 characters, "Drill".
                If InStr(sFileName, ".") > 0 Then
                    txtDocName.Text = Microsoft.VisualBasic.Left(sFileName, InStr(sFileName, ".") - 1)
                Else
                    ' A name with no dot is used whole.
                    txtDocName.Text = sFileName
                End If
            End If

        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Save record
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim rec As New clsPracticeDocRec
            ' -1 stands for "none" and is kept when the combo text is empty.
            Dim iDrillTypeID As Integer = -1
            Dim iAgeGroupID As Integer = -1
            Dim rDT As New clsDrillTypeRec
            Dim rAG As New clsAgeGroupRec

            ' Text is read, not SelectedValue, so a value typed into the editable combo can be
            ' added as a new drill type.
            If cbDrillType.Text <> "" Then
                ' A lookup result of -1 means the text matched no existing type; the new ID comes
                ' back from AddDrillType and the combo lists are reloaded so the new entry
                ' appears.
                iDrillTypeID = drill.GetDrillTypeID(cbDrillType.Text)
                If iDrillTypeID = -1 Then
                    rDT.Drill_Type = cbDrillType.Text
                    iDrillTypeID = drill.AddDrillType(rDT)
                    FillComboBoxes(False, True)
                End If
            End If

            ' Same lookup-or-add steps as for the drill type, applied to the age group.
            If cbAgeGroup.Text <> "" Then
                iAgeGroupID = drill.GetAgeGroupID(cbAgeGroup.Text)
                If iAgeGroupID = -1 Then
                    rAG.Age_Group = cbAgeGroup.Text
                    iAgeGroupID = drill.AddAgeGroup(rAG)
                    FillComboBoxes(True, False)
                End If
            End If

            rec.Is_Full_Practice = chkFullPrac.IsChecked.Value
            rec.Description = txtDocDesc.Text
            rec.Age_Group_ID = iAgeGroupID
            rec.Drill_Type_ID = iDrillTypeID
            rec.Doc_Name = txtDocName.Text

            ' An empty document ID means a new record: only inserts receive the picked path and
            ' file name.
            If txtDocID.Text = "" Then
                If docs.AddPracticeDoc(rec, txtPath.Text, sFileName) = True Then
                    DisplayMsg("Document Inserted!", True)
                Else
                    DisplayMsg("Document Not Inserted!", False)
                End If
            Else
                ' Updates keep the stored file; file selection is disabled while an ID is shown,
                ' as set in txtDocID_TextChanged. CInt throws on non-numeric text, and that is
                ' reported by the Catch below.
                rec.Practice_Doc_ID = CInt(txtDocID.Text)
                If docs.UpdatePracticeDoc(rec) = True Then
                    DisplayMsg("Document Updated!", True)
                Else
                    DisplayMsg("Document Not Updated!", False)
                End If
            End If

            ' The grid is reloaded whatever the insert or update result was, and the entry fields
            ' are then cleared.
            FillDataGrid()

            ClearAllFields()

        Catch ex As Exception
            Dim errObj As New clsErrorHandler
            Dim strError As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not save document.", strError, errObj.InsertError(strError), "Program Error")
        End Try
    End Sub 'end cmdSave_Click

    ''' <summary>
    ''' Displays user messages on the window status bar
    ''' </summary>
    ''' <param name="sMsg">user message</param>
    ''' <param name="bIsSuccessMsg">success or error</param>
    ''' <remarks></remarks>
    Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)
        Try
            lblActivityMsg.Content = util.AddTimeToMsg(sMsg)
            ' IIf evaluates both arguments, so both style resources must be findable even though
            ' only one is applied; FindResource throws if either is missing.
            statMsgs.Style = IIf(bIsSuccessMsg, Me.FindResource("ActivityMsgSuccess"), Me.FindResource("ActivityMsgError"))
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub 'end DisplayMsg

    ''' <summary>
    ''' Open document
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdSelect_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim rec As New clsPracticeDocRec
            ' The action uses the grid's selected row, not the row whose button was clicked. With
            ' no selection, or a missing file, the error is reported to the user.
            rec = dgDocs.SelectedItem
            ' The full path is util.PracticeDocLoc followed by the stored File_Location;
            ' Process.Start opens it with the program the shell associates with its type.
            Process.Start(util.PracticeDocLoc & rec.File_Location)
        Catch ex As Exception
            Dim errObj As New clsErrorHandler
            Dim strError As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not open document.", strError, errObj.InsertError(strError), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Delete selected document
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim rec As New clsPracticeDocRec
            ' SelectedItem is Nothing when no row is selected, which the next check handles
            ' without raising an error.
            rec = dgDocs.SelectedItem

            If rec Is Nothing Then
                DisplayMsg("No Document Selected!", False)
                Exit Sub
            End If

            ' Deletion goes ahead only when the user answers yes; on yes the grid is reloaded
            ' whether or not the delete succeeded.
            If notify.QuestionNotification("Do you want to delete this document?", "Continue?") = True Then
                If docs.DeletePracticeDoc(rec) = True Then
                    DisplayMsg("Document Deleted!", True)
                Else
                    DisplayMsg("Document Not Deleted!", False)
                End If

                FillDataGrid()
            End If
        Catch ex As Exception
            Dim errObj As New clsErrorHandler
            Dim strError As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not delete document.", strError, errObj.InsertError(strError), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Update datagrid
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub lstAgeGroup_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            ' The search is reset before reloading, so the button caption matches the now
            ' unfiltered grid.
            ClearSearch()
            FillDataGrid()
        Catch ex As Exception
            Dim errObj As New clsErrorHandler
            Dim strError As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not retrieve data.", strError, errObj.InsertError(strError), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Update data grid
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub lstDrillType_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            ClearSearch()
            FillDataGrid()
        Catch ex As Exception
            Dim errObj As New clsErrorHandler
            Dim strError As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not retrieve data.", strError, errObj.InsertError(strError), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Clear fields
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try

            ' Clearing the grid selection first puts the form into new-record mode; errors in this
            ' handler are ignored.
            dgDocs.SelectedIndex = -1

            ClearAllFields()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Clear all field controls
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ClearAllFields()
        Try

            txtPath.Text = ""
            txtDocName.Text = ""
            txtDocDesc.Text = ""
            cbAgeGroup.SelectedIndex = -1
            ' Text is also cleared because an editable combo keeps typed text after SelectedIndex
            ' is set to -1.
            cbAgeGroup.Text = ""
            cbDrillType.SelectedIndex = -1
            cbDrillType.Text = ""
            chkFullPrac.IsChecked = False

            ' Re-enables file selection so that the next save can insert a new document with a
            ' file.
            cmdSelFile.IsEnabled = True
            txtPath.IsEnabled = True

        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Disable file selection if updating record
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtDocID_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        Try
            ' A shown document ID means an existing record is being edited, whose file cannot be
            ' changed here.
            If txtDocID.Text <> "" Then
                txtPath.IsEnabled = False
                cmdSelFile.IsEnabled = False
            Else
                txtPath.IsEnabled = True
                cmdSelFile.IsEnabled = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' search or clear search
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdSearchDocName_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            DoDocSearch()
        Catch ex As Exception
            Dim errObj As New clsErrorHandler
            Dim strError As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Problem with search.", strError, errObj.InsertError(strError), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' perform search by different types except document type,
    ''' which we do here to reduce data returned to be searched
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DoDocSearch()
        Try
            Dim binding As New Binding
            ' The button caption holds the filter state: "Search" means no filter is active, "X"
            ' means the grid shows filtered rows and a click clears them.
            If cmdSearchDocName.Content = "Search" Then
                ' Empty search text does nothing, and the caption stays "Search".
                If txtSearchDocName.Text <> "" Then
                    'Do Document Search
                    Dim qTempDoc = From allDocs In lstDocs Where allDocs.Doc_Name.ToLower.Contains(txtSearchDocName.Text.ToLower) Select allDocs
                    ' The query is evaluated lazily when the grid enumerates it through the
                    ' binding.
                    dgDocs.DataContext = qTempDoc
                    dgDocs.SetBinding(DataGrid.ItemsSourceProperty, binding)
                    dgDocs.SelectedIndex = -1
                    cmdSearchDocName.Content = "X"
                End If
            Else
                'clear search
                FillDataGrid()
                ' FillDataGrid reloads the unfiltered rows first, then the text box and caption
                ' are reset.
                ClearSearch()
            End If

        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' search if enter key pressed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtSearchDocName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        Try
            ' Only Enter triggers the toggle, so pressing Enter while the caption is "X" clears
            ' the search, the same as clicking the button.
            If e.Key = Key.Enter Then
                'perform the search
                DoDocSearch()
            End If
        Catch ex As Exception
            Dim errObj As New clsErrorHandler
            Dim strError As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Error Performing the search.", strError, errObj.InsertError(strError), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' clear search button and textbox
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ClearSearch()
        Try
            ' This only resets the search controls; callers must reload the grid themselves, as
            ' the selection handlers and DoDocSearch do.
            txtSearchDocName.Text = ""
            cmdSearchDocName.Content = "Search"
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
End Class
