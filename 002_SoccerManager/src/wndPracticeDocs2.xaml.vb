Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input

''' <summary>
''' Window for listing, filtering and editing practice documents. The detail ChildWindow is bound to
''' the grid's selected row, and an empty txtDocID marks a new document rather than an existing one.
''' </summary>
Public Class wndPracticeDocs2
    'Instantiate classes to be used
    Private notify As clsNotify
    Private docs As clsPracticeDocs
    Private util As clsUtilityLib
    

    'Path for all practice docs
    Private sPracDocsPath As String = "\Docs\PracticeDocs\"

    'Save Name of File Selected - do so in case user changes the doc name.
    Private sFileName As String

    'drill Records
    Private drill As clsDrills

    'List of all practice doc records
    Private lstDocs As ObservableCollection(Of clsPracticeDocRec)

    Private Sub wndAddPracticeDocs_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        Try

            'Instantiate
            docs = New clsPracticeDocs
            ' All helper objects must exist before FillComboBoxes and FillDataGrid run, since both
            ' call into drill and docs.
            util = New clsUtilityLib
            notify = New clsNotify
            drill = New clsDrills

            'Fill the Combo Boxes
            FillComboBoxes(True, True)

            ' Runs after the list boxes are filled and cleared, so the first load passes no tag
            ' filter.
            FillDataGrid()

            'Display Success Msg
            DisplayMsg("Window Loaded!", True)

        Catch ex As Exception
            Dim errhand As New clsErrorHandler
            Dim exMsg As String = System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message
            notify.ErrorNotification("Could not load window.", exMsg, errhand.InsertError(exMsg), "Program Error")
        End Try
    End Sub

    Private Sub FillComboBoxes(ByVal bFillAgeGroups As Boolean, ByVal bFillDrillTypes As Boolean)
        Try

            'Records to hold drill type and age groups for combo boxes
            Dim lstAgeGroupRecs As New ObservableCollection(Of clsAgeGroupRec)
            Dim lstDrillTypeRecs As New ObservableCollection(Of clsDrillTypeRec)
            Dim bindEmpty As New Binding

            If bFillAgeGroups = True Then
                'Get all of the age groups
                lstAgeGroupRecs = drill.GetAgeGroups(False)

                ' Populate comboBox.
                cbAgeGroup.SelectedValuePath = "Age_Group_ID"
                ' The combos get their lists as ItemsSource, as their DataContext is the shown
                ' document, whose tag their SelectedValue binds.
                cbAgeGroup.DisplayMemberPath = "Age_Group"
                cbAgeGroup.ItemsSource = lstAgeGroupRecs
                ' Leaves nothing selected unless a record has ID -1.
                cbAgeGroup.SelectedValue = -1

                ' Populate List Box.
                lstAgeGroup.SelectedValuePath = "Age_Group_ID"
                lstAgeGroup.DisplayMemberPath = "Age_Group"
                lstAgeGroup.DataContext = lstAgeGroupRecs
                ' ComboBox.ItemsSourceProperty is the inherited ItemsControl property, so it works
                ' on the ListBox as well.
                lstAgeGroup.SetBinding(ComboBox.ItemsSourceProperty, bindEmpty)
                lstAgeGroup.SelectedValue = -1
            End If

            If bFillDrillTypes = True Then
                'Get all the drill types
                lstDrillTypeRecs = drill.GetDrillTypes(False)

                ' Populate comboBox.
                cbDrillType.SelectedValuePath = "Drill_Type_ID"
                cbDrillType.DisplayMemberPath = "Drill_Type"
                cbDrillType.ItemsSource = lstDrillTypeRecs
                cbDrillType.SelectedValue = -1

                ' Populate List Box.
                lstDrillType.SelectedValuePath = "Drill_Type_ID"
                lstDrillType.DisplayMemberPath = "Drill_Type"
                lstDrillType.DataContext = lstDrillTypeRecs
                lstDrillType.SetBinding(ComboBox.ItemsSourceProperty, bindEmpty)
                lstDrillType.SelectedValue = -1
            End If
        Catch ex As Exception
            ' Each helper rethrows with a "Class.Method->" prefix, so the handler that finally
            ' reports it shows the whole call chain, e.g.
            ' "wndPracticeDocs2.FillComboBoxes->message".
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Sub

    Private Sub FillDataGrid()
        Try
            'Arrays to hold Drill Types and Age Groups selected in the List Boxes
            Dim sArrDrillTypes() As Integer = Nothing, sArrAgeGroups() As Integer = Nothing
            Dim bindEmpty As New Binding, i As Integer

            'List of all practice drill recs
            lstDocs = New ObservableCollection(Of clsPracticeDocRec)

            'clear datasource
            dgDocs.DataContext = Nothing

            i = 0
            If lstDrillType.SelectedItems.Count > 0 Then
                ' The array is sized to the selection count, e.g. 3 selected gives indices 0 to 2.
                ' With nothing selected it stays Nothing rather than zero-length.
                ReDim sArrDrillTypes(lstDrillType.SelectedItems.Count - 1)
                For Each dtList As clsDrillTypeRec In lstDrillType.SelectedItems
                    sArrDrillTypes(i) = dtList.Drill_Type_ID
                    i = i + 1
                Next
            End If


            i = 0
            If lstAgeGroup.SelectedItems.Count > 0 Then
                ReDim sArrAgeGroups(lstAgeGroup.SelectedItems.Count - 1)
                For Each agList As clsAgeGroupRec In lstAgeGroup.SelectedItems
                    sArrAgeGroups(i) = agList.Age_Group_ID
                    i = i + 1
                Next
            End If
            ' Both filters are passed together, and either may be Nothing.
            lstDocs = docs.GetDrills(sArrDrillTypes, sArrAgeGroups)

            'Datasource
            dgDocs.DataContext = lstDocs

            'Bind datagrid to list of practice docs
            dgDocs.SetBinding(DataGrid.ItemsSourceProperty, bindEmpty)
            ' Clearing the selection also empties the detail window, which is bound to
            ' SelectedItem.
            dgDocs.SelectedIndex = -1

        Catch ex As Exception
            Throw New Exception("frmDrillSelect.FillDataGrid->" + ex.Message, ex)
        End Try
    End Sub

    Private Sub cmdSelFile_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            'Browse Files Dialog Box
            Dim openDialogBox As New Microsoft.Win32.OpenFileDialog
            Dim result As Boolean? 'dialog box result

            'Set filter for file extension and default file extension 
            openDialogBox.Filter = "All Files|*.*"

            'display OpenFileDialog by calling ShowDialog method 
            result = openDialogBox.ShowDialog()

            'Get the selected file name and display in a TextBox 
            If result = True Then

                'Open document 
                txtPath.Text = openDialogBox.FileName
                ' SafeFileName is the name without its folder. It is kept separately because the
                ' user may change the document name.
                sFileName = openDialogBox.SafeFileName

                'Set the Document name to be the name of the file (minus the extentsion). User can changne if wanted.
                If InStr(sFileName, ".") > 0 Then
                    ' Keeps the text up to the first dot. For "passing.drill.pdf", InStr gives 8
                    ' and Left(…, 7) gives "passing".
                    txtDocName.Text = Strings.Left(sFileName, InStr(sFileName, ".") - 1)
                Else
                    txtDocName.Text = sFileName
                End If
            End If
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try

            ' A fresh record is built from the form fields instead of reusing the bound row. An
            ' update sends this whole record, keyed by Practice_Doc_ID.
            Dim newDoc As New clsPracticeDocRec
            ' -1 means no tag, and stays -1 when the combo text is empty.
            Dim DrillTypeID As Integer = -1, AgeGroupID As Integer = -1
            Dim DrillTypeRec As New clsDrillTypeRec, AgeGroup As New clsAgeGroupRec

            If cbDrillType.Text <> "" Then
                'Check if the drill Type name in combo box maps to an existing ID. If not, create a new drill type and get it's ID
                DrillTypeID = drill.GetDrillTypeID(cbDrillType.Text)
                ' A lookup result of -1 means no existing tag has this name, so the typed name is
                ' inserted as a new tag.
                If DrillTypeID = -1 Then
                    'New Drill Type
                    DrillTypeRec.Drill_Type = cbDrillType.Text
                    'Insert Drill Type
                    DrillTypeID = drill.AddDrillType(DrillTypeRec)

                    'Fill the Combo Boxes
                    FillComboBoxes(False, True)
                End If
            End If

            ' The drill type refill only touches drill type controls, so the age group text typed
            ' by the user is still intact here.
            If cbAgeGroup.Text <> "" Then
                'Check if the age group name in combo box maps to an existing ID. If not, create a new age group and get it's ID
                AgeGroupID = drill.GetAgeGroupID(cbAgeGroup.Text)
                If AgeGroupID = -1 Then
                    'New age group
                    AgeGroup.Age_Group = cbAgeGroup.Text
                    'Instert age group
                    AgeGroupID = drill.AddAgeGroup(AgeGroup)


                    'Fill the Combo Boxes
                    FillComboBoxes(True, False)
                End If
            End If

            'populate oject
            newDoc.Is_Full_Practice = chkFullPrac.IsChecked
            newDoc.Description = txtDocDesc.Text
            newDoc.Age_Group_ID = AgeGroupID
            newDoc.Drill_Type_ID = DrillTypeID
            newDoc.Doc_Name = txtDocName.Text

            ' The file path and file name are sent only on insert. An update passes the record
            ' alone, which is why the file is locked for existing documents.
            If txtDocID.Text = "" Then
                'New Document
                If docs.AddPracticeDoc(newDoc, txtPath.Text, sFileName) = True Then
                    'Show success msg
                    DisplayMsg("Document Inserted!", True)
                Else
                    'Show Error Msg
                    DisplayMsg("Document Not Inserted!", False)
                End If
            Else
                'Existing Document

                'Update Document Record
                newDoc.Practice_Doc_ID = txtDocID.Text
                If docs.UpdatePracticeDoc(newDoc) = True Then
                    'show success msg
                    DisplayMsg("Document Updated!", True)
                Else
                    'Show Error Msg
                    DisplayMsg("Document Not Updated!", False)
                End If
            End If

            ' Refilling clears the grid selection first. Clearing the fields afterwards therefore
            ' cannot write blanks back through the TwoWay bindings into a row's record.
            FillDataGrid()

            ClearAllFields()


        Catch ex As Exception
            Dim errhand As New clsErrorHandler
            Dim exMsg As String = System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message
            notify.ErrorNotification("Could not save document.", exMsg, errhand.InsertError(exMsg), "Program Error")
        End Try
    End Sub

    Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)
        Try
            'Prepends time to msg and displays msg and success or not success msg

            lblActivityMsg.Content = util.AddTimeToMsg(sMsg)

            ' IIf evaluates both arguments, so both styles must be findable or FindResource throws
            ' even for the unused branch.
            statMsgs.Style = IIf(bIsSuccessMsg = True, Me.FindResource("ActivityMsgSuccess"), Me.FindResource("ActivityMsgError"))
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Sub

    Private Sub cmdSelect_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            Dim docRec As New clsPracticeDocRec

            docRec = Me.dgDocs.SelectedItem

            ' File_Location is stored relative to util.PracticeDocLoc. Process.Start opens the
            ' file with its associated program.
            System.Diagnostics.Process.Start(util.PracticeDocLoc + docRec.File_Location)

        Catch ex As Exception
            Dim errhand As New clsErrorHandler
            Dim exMsg As String = System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message
            notify.ErrorNotification("Could not open document.", exMsg, errhand.InsertError(exMsg), "Program Error")
        End Try
    End Sub


    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            Dim docRec As New clsPracticeDocRec

            docRec = Me.dgDocs.SelectedItem


            ' Nothing is deleted or reloaded unless the user confirms.
            If notify.QuestionNotification("Do you want to delete this document?", "Continue?") Then

                If docs.DeletePracticeDoc(docRec) Then
                    DisplayMsg("Document Deleted!", True)
                Else
                    DisplayMsg("Document Not Deleted!", False)
                End If
                FillDataGrid()
            End If

        Catch ex As Exception
            Dim errhand As New clsErrorHandler
            Dim exMsg As String = System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message
            notify.ErrorNotification("Could not delete document.", exMsg, errhand.InsertError(exMsg), "Program Error")
        End Try
    End Sub

    Private Sub lstAgeGroup_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        Try
            'When the list box age group selection is changed repopulate the Doc grid
            ClearSearch()
            FillDataGrid()
        Catch ex As Exception
            Dim errhand As New clsErrorHandler
            Dim exMsg As String = System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message
            notify.ErrorNotification("Could not retrieve data.", exMsg, errhand.InsertError(exMsg), "Program Error")
        End Try
    End Sub

    Private Sub lstDrillType_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        Try
            'When the list box drill type selection is changed repopulate the Doc grid
            ClearSearch()
            FillDataGrid()
        Catch ex As Exception
            Dim errhand As New clsErrorHandler
            Dim exMsg As String = System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message
            notify.ErrorNotification("Could not retrieve data.", exMsg, errhand.InsertError(exMsg), "Program Error")
        End Try
    End Sub

    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            ' Deselecting before clearing keeps the bound record of the selected row from being
            ' blanked.
            dgDocs.SelectedIndex = -1
            ClearAllFields()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ClearAllFields()
        Try
            'Clear all fields.
            txtPath.Text = ""
            txtDocName.Text = ""
            txtDocDesc.Text = ""
            cbAgeGroup.SelectedIndex = -1
            ' An editable combo keeps typed text after its selection is cleared, so the text is
            ' reset separately.
            cbAgeGroup.Text = ""
            cbDrillType.SelectedIndex = -1
            cbDrillType.Text = ""
            chkFullPrac.IsChecked = False
            ' Re-enables file choice, which txtDocID_TextChanged disables for existing documents.
            cmdSelFile.IsEnabled = True
            txtPath.IsEnabled = True
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Sub

    Private Sub txtDocID_TextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs)
        Try
            ' This runs whenever the bound Practice_Doc_ID changes, i.e. on every change of grid
            ' selection.
            If txtDocID.Text <> "" Then
                'An existing document has been selected, so do not allow user to select a new doc
                txtPath.IsEnabled = False
                cmdSelFile.IsEnabled = False
            Else
                'A new document is being created, so allow user to select a new doc
                txtPath.IsEnabled = True
                cmdSelFile.IsEnabled = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmdSearchDocName_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            DoDocSearch()

        Catch ex As Exception
            Dim errhand As New clsErrorHandler
            Dim exMsg As String = System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message
            notify.ErrorNotification("Problem with search.", exMsg, errhand.InsertError(exMsg), "Program Error")
        End Try
    End Sub

    Private Sub DoDocSearch()
        Try

            Dim bindEmpty As New Binding


            ' The button toggles between two states. "Search" filters the grid, and "X" restores
            ' the full tag-filtered list.
            If cmdSearchDocName.Content = "Search" Then

                ' An empty search box does nothing and leaves the button as "Search".
                If txtSearchDocName.Text <> "" Then

                    'Create datasource and point to results of query that queries document records based on document name
                    Dim q = From allDocs In lstDocs _
                            Where allDocs.Doc_Name.ToLower.Contains(txtSearchDocName.Text.ToLower) _
                            Select allDocs

                    'Bind datagrid to the search results
                    dgDocs.DataContext = q

                    dgDocs.SetBinding(DataGrid.ItemsSourceProperty, bindEmpty)
                    'Clear Selection
                    dgDocs.SelectedIndex = -1
                    'Change the button text to X
                    cmdSearchDocName.Content = "X"
                End If
            Else

                ' Reloads from the data source with the current tag filters, then resets the
                ' search box and button.
                FillDataGrid()
                ClearSearch()
            End If

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try

    End Sub

    Private Sub txtSearchDocName_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Listen for the KEY and do something
        Try
            If e.Key = Key.Enter Then
                ' Enter goes through the same toggle, so pressing it while the button shows "X"
                ' clears the search.
                DoDocSearch()
            End If
        Catch ex As Exception
            Dim errhand As New clsErrorHandler
            Dim exMsg As String = System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message
            notify.ErrorNotification("Error Performing the search.", exMsg, errhand.InsertError(exMsg), "Program Error")
        End Try
    End Sub


    Private Sub ClearSearch()
        Try
            'Empties search box and resets button to Search
            txtSearchDocName.Text = ""

            cmdSearchDocName.Content = "Search"
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Sub


    Private Sub dgDocs_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        'Open Details window
        Try
            ShowDetailsWindow()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmdNewDoc_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        'Show details window
        Try
            dgDocs.SelectedIndex = -1
            ClearAllFields()
            ShowDetailsWindow()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ShowDetailsWindow()
        Try
            ' The window is modal, and its fields show whatever row is currently selected in the
            ' grid.
            DetailWindow.Show()
        Catch ex As Exception

        End Try
    End Sub
End Class
