Imports System.Data.SqlClient
Imports Ionic.Zip
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media

''' <summary>
''' Window for naming the positions of one formation in a season. Each of the 21 pitch slots
''' (Panel1..Panel21 / Label1..Label21) is a block number, and the block number decides which
''' position-group combo applies to the slot.
''' </summary>
Public Class wndAddFormation
    ''' <summary>
    ''' Key is the Integer block number 1-21 and value is the position name. Names are kept
    ''' unique within the table because the group lookup in DisplayPositionsOnGrid finds a
    ''' position by scheme and name.
    ''' </summary>
    Private hashPositions As Hashtable  'Block #, Position Name
    Private util As clsUtilityLib
    Private myutil As clsLineupUtilLib
    Private season As clsSeasons
    Private mySeason As clsSeasonRec
    Private notify As clsNotify
    Private scheme As clsSchemes
    ''' <summary>
    ''' Set only through ShowModRecCtrl. The Closing handler reads it to decide whether to ask
    ''' before closing.
    ''' </summary>
    Private bFormationModified As Boolean = False
    Private UnsavedRecBrush As Brush = Brushes.LightGreen

    Private Sub wndAddFormation_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        'Are they sure they want to exit - had they saved?
        Try
            ' Cancelling the event keeps the window open when the user declines to continue
            ' with unsaved changes.
            If Not HasRecordBeenSaved() Then
                e.Cancel = True
            End If
        Catch ex As Exception
            'Do nothing if cancels
        End Try
    End Sub

    Private Sub wndAddFormation_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Init some classes
        Try
            hashPositions = New Hashtable
            util = New clsUtilityLib
            myutil = New clsLineupUtilLib
            season = New clsSeasons
            notify = New clsNotify
            scheme = New clsSchemes

            'What season are we dealing with - show the season information!
            If mySeason Is Nothing Then Throw New Exception("Programming Error! No Season Passed In.")
            lblSeason.Content = mySeason.Team_Name & " - " & mySeason.Season_Name

            'Set up the combo boxes, then show box for add/update/remove
            'based on existing player mapping records.
            FillComboBoxes()
            ' Must run after FillComboBoxes. "Show Existing" is checked by default, so
            ' ShowSchemeBox reads cbSchemes.SelectedValue and needs the list filled and
            ' selected first.
            ShowSchemeBox()
            DisplayMsg("Window Loaded!", True)
        Catch ex As Exception
            Dim errhdlr As New clsErrorHandler
            Dim sMsg As String
            sMsg = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & _
                   ex.Message
            notify.ErrorNotification("Could not load window.", sMsg, _
                                     errhdlr.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    Private Sub FillComboBoxes()
        Try
            'Options
            FillSchemeComboBox()
            ' Setting the index raises cbSchemes_SelectionChanged, which loads that scheme's
            ' positions onto the grid.
            If cbSchemes.Items.Count > 0 Then
                cbSchemes.SelectedIndex = 0
            End If
            FillGroupsComboBoxes()
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & _
                ex.Message, ex)
        End Try
    End Sub

    Private Sub FillSchemeComboBox()
        Dim schemes As ObservableCollection(Of clsSchemeRec)
        Dim b As Binding
        Try
            'Init
            schemes = New ObservableCollection(Of clsSchemeRec)
            b = New Binding
            'Fill
            schemes = scheme.GetSchemesForSeason(mySeason.Season_ID)
            'Set comboboxes
            cbSchemes.DisplayMemberPath = "Scheme_Name"
            cbSchemes.SelectedValuePath = "Scheme_ID"
            cbSchemes.DataContext = schemes
            ' A Binding with no path binds ItemsSource to the DataContext itself, so the combo
            ' lists the whole collection.
            cbSchemes.SetBinding(ComboBox.ItemsSourceProperty, b)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & _
                ex.Message, ex)
        End Try
    End Sub

    Private Sub FillGroupsComboBoxes()
        Dim groups As clsGroups
        Dim listGroups As ObservableCollection(Of clsGroupRec)
        Dim b As Binding
        Try
            'Init
            groups = New clsGroups
            listGroups = New ObservableCollection(Of clsGroupRec)
            b = New Binding
            'Get Groups
            listGroups = groups.GetGroups(True)
            'Set comboboxes
            cbGroupForward.DisplayMemberPath = "Group_Name"
            cbGroupForward.SelectedValuePath = "Group_ID"
            cbGroupForward.DataContext = listGroups
            cbGroupForward.SetBinding(ComboBox.ItemsSourceProperty, b)
            ' The default groups are chosen by position in the list GetGroups returns, not by
            ' ID, so they depend on that order.
            cbGroupForward.SelectedIndex = 0
            cbGroupHalfback.DisplayMemberPath = "Group_Name"
            cbGroupHalfback.SelectedValuePath = "Group_ID"
            cbGroupHalfback.DataContext = listGroups
            cbGroupHalfback.SetBinding(ComboBox.ItemsSourceProperty, b)
            cbGroupHalfback.SelectedIndex = 1
            cbGroupHalfFull.DisplayMemberPath = "Group_Name"
            cbGroupHalfFull.SelectedValuePath = "Group_ID"
            cbGroupHalfFull.DataContext = listGroups
            cbGroupHalfFull.SetBinding(ComboBox.ItemsSourceProperty, b)
            cbGroupHalfFull.SelectedIndex = 2
            cbGroupFullback.DisplayMemberPath = "Group_Name"
            cbGroupFullback.SelectedValuePath = "Group_ID"
            cbGroupFullback.DataContext = listGroups
            cbGroupFullback.SetBinding(ComboBox.ItemsSourceProperty, b)
            cbGroupFullback.SelectedIndex = 2
            cbGroupGoalie.DisplayMemberPath = "Group_Name"
            cbGroupGoalie.SelectedValuePath = "Group_ID"
            cbGroupGoalie.DataContext = listGroups
            cbGroupGoalie.SetBinding(ComboBox.ItemsSourceProperty, b)
            cbGroupGoalie.SelectedIndex = 3
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
            System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & _
            ex.Message, ex)
        End Try
    End Sub

    Private Sub ShowSchemeBox()
        Try
            'Should be able to select scheme and view saved positions.
            txtSchemeName.Visibility = CType(IIf(rdoAddNew.IsChecked = True, Visibility.Visible, Visibility.Collapsed), Visibility)
            cbSchemes.Visibility = CType(IIf(rdoShowExisting.IsChecked = True, Visibility.Visible, Visibility.Collapsed), Visibility)
            'Are we showing existing positions for saved scheme?  If so, get and display.
            If rdoShowExisting.IsChecked Then
                GetPositionsForScheme()
            Else    'clean sweep of window
                ClearPositionsOnGrid()
                ' hashPositions is Nothing until Loaded creates it.
                If Not hashPositions Is Nothing Then
                    hashPositions.Clear()
                End If
            End If
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & _
                ex.Message, ex)
        End Try
    End Sub

    Private Sub GetPositionsForScheme()
        'Get all scheme positions from db and display.
        Dim posn As clsPositions
        Dim lbp As ObservableCollection(Of clsPositionRec)
        Dim pos As clsPositionRec

        Try
            'Init
            posn = New clsPositions
            lbp = New ObservableCollection(Of clsPositionRec)
            'GET positions for current scheme
            lbp = posn.GetPositionsForScheme(CType(cbSchemes.SelectedValue, Integer))
            'Fill our list
            hashPositions = New Hashtable
            For Each pos In lbp
                hashPositions.Add(pos.Block_Num, pos.Position_Name)
            Next
            'Display them on the grid
            DisplayPositionsOnGrid()
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & _
                ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Repaints the grid from hashPositions and sets each line's group combo from the stored
    ''' group of the positions in that line.
    ''' </summary>
    Private Sub DisplayPositionsOnGrid()
        'Display positions - hashPositions has BLOCK, and position - we will walk
        'through and set label/ panel according to block.

        'Fills in the positions for the selected formation.

        Dim lbl As Label, pnl As DockPanel
        Dim iBlockNum As Integer
        Dim myKey As Integer
        Dim posn As clsPositions
        Dim pos As clsPositionRec
        Dim enumerator As IDictionaryEnumerator

        Try
            'Init
            lbl = New Label
            pnl = New DockPanel
            iBlockNum = 0
            posn = New clsPositions
            pos = New clsPositionRec

            'Clean grid first
            ClearPositionsOnGrid()

            'Iterate through hashtable and set values on grid
            enumerator = hashPositions.GetEnumerator()
            Do While enumerator.MoveNext()
                'Init
                myKey = CType(enumerator.Key, Integer)
                'Get label and panel
                pnl = CType(SchemeGrid.FindName("Panel" & CType(myKey, String)), DockPanel)
                lbl = CType(pnl.FindName("Label" & CType(myKey, String)), Label)
                'Show and set values
                lbl.Visibility = Visibility.Visible
                lbl.Content = enumerator.Value
                pnl.Background = Brushes.LightBlue

                'Get the associated group to display
                pos = posn.GetPositionForSchemeAndName(CType(cbSchemes.SelectedValue, Integer), CType(enumerator.Value, String))
                'Set groups combo
                Select Case myKey
                    ' These ranges follow the grid rows in the XAML. Row 0 holds blocks 1-5,
                    ' row 1 holds 6-10, row 2 holds 11-15, row 3 holds 16-20, and block 21 is
                    ' the goalie. They must stay in step with the same Select in
                    ' cmdSave_Click.
                    Case 1 To 5
                        cbGroupForward.SelectedValue = pos.Group_ID
                    Case 6 To 10
                        cbGroupHalfback.SelectedValue = pos.Group_ID
                    Case 11 To 15
                        cbGroupHalfFull.SelectedValue = pos.Group_ID
                    Case 16 To 20
                        cbGroupFullback.SelectedValue = pos.Group_ID
                    Case Else
                        cbGroupGoalie.SelectedValue = pos.Group_ID
                End Select
            Loop
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & _
                ex.Message, ex)
        End Try
    End Sub

    Private Sub cbSchemes_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            ' In add-new mode this does nothing, so refilling the list after adding a scheme
            ' does not wipe the grid.
            If rdoShowExisting.IsChecked Then
                GetPositionsForScheme()
                ' A scheme just loaded from the database counts as unmodified.
                ShowModRecCtrl(False)
            End If
        Catch ex As Exception
            'Put in for initialization of form.  Sometimes, the FillSchemeComboBox with
            'default binging to ObservableCollection(Of clsSchemeRec) results in a Null object
            'being accessed - occurs on initialization of form only.  We'll trap this error and
            'clear the slots so none from a previous scheme remain.
            ClearPositionsOnGrid()
            If Not hashPositions Is Nothing Then
                hashPositions.Clear()
            End If
        End Try
    End Sub

    Private Sub ClearPositionsOnGrid()
        'Cleans the grid - we will reuse the slots over and over.  Need to 
        'clear them out on switching of schemes.
        Try
            'Set Panels and labels
            SetPanelCleared(Panel1, Label1)
            SetPanelCleared(Panel2, Label2)
            SetPanelCleared(Panel3, Label3)
            SetPanelCleared(Panel4, Label4)
            SetPanelCleared(Panel5, Label5)
            SetPanelCleared(Panel6, Label6)
            SetPanelCleared(Panel7, Label7)
            SetPanelCleared(Panel8, Label8)
            SetPanelCleared(Panel9, Label9)
            SetPanelCleared(Panel10, Label10)
            SetPanelCleared(Panel11, Label11)
            SetPanelCleared(Panel12, Label12)
            SetPanelCleared(Panel13, Label13)
            SetPanelCleared(Panel14, Label14)
            SetPanelCleared(Panel15, Label15)
            SetPanelCleared(Panel16, Label16)
            SetPanelCleared(Panel17, Label17)
            SetPanelCleared(Panel18, Label18)
            SetPanelCleared(Panel19, Label19)
            SetPanelCleared(Panel20, Label20)
            SetPanelCleared(Panel21, Label21)
        Catch ex As Exception
            Throw New Exception("frmAddScheme.ClearPositionsOnGrid->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub SetPanelCleared(ByVal pnl As DockPanel, ByVal lbl As Label)
        Try
            pnl.Background = Brushes.Transparent
            lbl.Visibility = Visibility.Hidden
            ' Label1.Name is "Label1", so every label is reset to the same text the XAML gives
            ' them.
            lbl.Content = Label1.Name
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & _
                ex.Message, ex)
        End Try
    End Sub

    Private Sub rdoAddNew_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            ShowSchemeBox()
            ' Switching mode clears the modified flag without asking, so unsaved slot edits
            ' are discarded.
            ShowModRecCtrl(False)
        Catch ex As Exception
            'Only can error on the GetPositions call, hence we'll swallow any errors here
        End Try
    End Sub

    Private Sub rdoAddNew_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            ShowSchemeBox()
            ShowModRecCtrl(False)
        Catch ex As Exception
            'Only can error on the GetPositions call, hence we'll swallow any errors here
        End Try
    End Sub

    ''' <summary>
    ''' Left click names an empty slot and right click clears a slot. Both change only the
    ''' in-memory table until Save.
    ''' </summary>
    Private Sub Panel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        'Update hashtable with block level and position type
        Dim lbl As Label = New Label()
        Dim ctl As Control = New Control()
        Dim tIndex As Integer = 0
        Dim pnl As New DockPanel()
        Dim iBlockNum As Integer
        Dim sName As String = ""

        Try
            pnl = CType(sender, DockPanel)
            ' Parses the block number from the panel name. For "Panel12", the first "l" is at
            ' index 4, so tIndex is 5. Right takes 7 - 5 = 2 characters, giving 12. This
            ' relies on every panel name starting with "Panel".
            tIndex = pnl.Name.IndexOf("l") + 1
            iBlockNum = CInt(Right(pnl.Name, pnl.Name.Length - tIndex))
            lbl = CType(pnl.FindName("Label" & CType(iBlockNum, String)), Label)

            'What mouse button did they use
            'MouseButtonState.Pressed = Naming a slot (adding it to the formation)
            'MouseButtonState.Released = Removing a slot from the formation
            If e.LeftButton = Input.MouseButtonState.Pressed Then
                'Did he just set a label and panel?
                If lbl.Visibility <> Visibility.Visible Then
                    'If max positions set (by managers), then no more are added until
                    'user deletes one.
                    If hashPositions.Count <> mySeason.Max_Players_On_Field Then

                        'Get Block Number and Position Name
                        sName = InputBox("Position Name", "Name the Position")

                        'Insure that we have set Block#, Position, etc before saving data
                        If sName <> "" Then
                            ' InputBox returns an empty string on Cancel, so nothing is added.
                            ' The duplicate check compares names as exact, case-sensitive
                            ' strings.
                            If Not hashPositions.ContainsValue(sName) Then
                                'Set the value on the panel and in the hash record
                                lbl.Visibility = Visibility.Visible
                                lbl.Content = sName
                                pnl.Background = Brushes.LightBlue
                                'Add to Position hash table 
                                If Not hashPositions.Contains(iBlockNum) Then 'Add value
                                    ' The slot's label was hidden, so the block is normally
                                    ' absent and gets added. The update branch covers a block
                                    ' still present in the table.
                                    hashPositions.Add(iBlockNum, lbl.Content)
                                Else    'Update value
                                    hashPositions(iBlockNum) = lbl.Content
                                End If
                                'MODREC control
                                ShowModRecCtrl(True)
                            Else
                                notify.WarningNotification("Position Name is already defined.", "Missing Data Values")
                            End If
                        End If
                    Else
                        ' Adding stops once the table holds exactly the season's limit. The
                        ' user must right-click a slot to free one.
                        notify.WarningNotification("You have reached the maximum number of players on the field (" & mySeason.Max_Players_On_Field & ").", "Max Players Reached")
                    End If
                Else
                    ' A named slot is not renamed in place. It has to be removed and named
                    ' again.
                    notify.WarningNotification("Right-Click to remove existing position.", "Missing Data Values")
                End If
            ElseIf e.RightButton = Input.MouseButtonState.Pressed Then
                'Can only remove if already set
                lbl.Visibility = Visibility.Hidden
                pnl.Background = Brushes.Transparent
                'Remove from Position hash table 
                hashPositions.Remove(iBlockNum)
                'MODREC control
                ShowModRecCtrl(True)
            End If
        Catch ex As Exception
            Dim errhdlr As New clsErrorHandler
            Dim sMsg As String
            sMsg = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                   System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & _
                   ex.Message
            notify.ErrorNotification("Problem with selection.", sMsg, _
                                     errhdlr.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Saves a new or existing formation. An existing one is rewritten by deleting all its
    ''' positions and adding the current slots back.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        'Need to check if scheme has been used in a lineup.  If so, can't 
        'delete.  Alert the user. If unused - then just delete.

        Dim posn As clsPositions
        Dim pos As clsPositionRec
        Dim e2 As IDictionaryEnumerator
        Dim rec As clsSchemeRec

        Try
            'Init vars
            posn = New clsPositions
            pos = New clsPositionRec
            rec = New clsSchemeRec

            'If they selected too many, must be at max_players_on_field record value
            If hashPositions.Count <> mySeason.Max_Players_On_Field Then
                ' The count must equal the limit exactly. With a limit of 11, both 10 and 12
                ' named slots are refused.
                notify.WarningNotification("You have not defined all positions on the field! Should be " & mySeason.Max_Players_On_Field & " players on the field.", "Missing Data Values")
            Else
                'Init
                e2 = hashPositions.GetEnumerator()
                'Do we need to add a scheme first?
                If rdoAddNew.IsChecked Then
                    'New scheme name - must be unique
                    If txtSchemeName.Text.Trim = "" Then
                        notify.WarningNotification("Please enter a name for the formation!", "Missing Data Values")
                        Exit Sub
                    Else
                        ' The name is trimmed before both the uniqueness check and the save,
                        ' so "  4-4-2 " and "4-4-2" count as the same name.
                        rec.Season_ID = mySeason.Season_ID
                        rec.Scheme_Name = txtSchemeName.Text.Trim
                        If scheme.SchemeNameExistsForSeason(mySeason.Season_ID, rec.Scheme_Name) Then
                            notify.WarningNotification("Formation name already exists for this season. Please enter a different name.", "Missing Data Values")
                            Exit Sub
                        End If
                        ' The positions written below use rec.Scheme_ID, so they depend on rec
                        ' carrying the new scheme's ID after this call.
                        scheme.AddScheme(rec)
                        ' Refreshes the list so the new formation appears under "Show
                        ' Existing".
                        FillSchemeComboBox()
                    End If
                Else
                    rec = CType(cbSchemes.SelectedItem, clsSchemeRec)
                    'Tell them nothing is selected
                    If rec.Scheme_ID < 1 Then
                        notify.WarningNotification("No formation selected - can't save!", "Missing Data Values")
                        Exit Sub
                        'Tell them if they are any positions assigned
                    ElseIf scheme.ArePlayersPositionedInScheme(rec.Scheme_ID) Then
                        notify.WarningNotification("Can't update this formation! Players have been positioned using this formation.", "Can't Update")
                        Exit Sub
                    Else
                        'Assume they want to modify - so we have to
                        'delete all records in the db for the updated scheme
                        'The add will bucket them back in.
                        posn.DeletePositionsForScheme(rec.Scheme_ID)
                    End If
                End If

                'Add the positions
                While e2.MoveNext()
                    ' Each position gets its own record, so no AddPosition call shares an
                    ' object with another.
                    pos = New clsPositionRec
                    pos.Scheme_ID = rec.Scheme_ID
                    pos.Block_Num = CType(e2.Key, Integer)
                    pos.Position_Name = CType(e2.Value, String)
                    ' Same block ranges as DisplayPositionsOnGrid. Every slot in a line takes
                    ' that line's combo value.
                    Select Case pos.Block_Num
                        Case 1 To 5
                            pos.Group_ID = CType(cbGroupForward.SelectedValue, Integer)
                        Case 6 To 10
                            pos.Group_ID = CType(cbGroupHalfback.SelectedValue, Integer)
                        Case 11 To 15
                            pos.Group_ID = CType(cbGroupHalfFull.SelectedValue, Integer)
                        Case 16 To 20
                            pos.Group_ID = CType(cbGroupFullback.SelectedValue, Integer)
                        Case Else
                            pos.Group_ID = CType(cbGroupGoalie.SelectedValue, Integer)
                    End Select

                    posn.AddPosition(pos)
                End While
                'Show that we are successful!
                DisplayMsg("Positions successfully added to the formation!", True)
                ' Clears the modified flag only after every position has been added. A failure
                ' above leaves it set, so closing still asks.
                ShowModRecCtrl(False)
            End If
        Catch ex As Exception
            Dim errhdlr As New clsErrorHandler
            Dim sMsg As String = "frmAddScheme.cmdSave_Click->" & ex.Message
            notify.ErrorNotification("Could not save formation.", sMsg, errhdlr.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)
        Try
            lblActivityMsg.Content = util.AddTimeToMsg(sMsg)
            ' Both style keys must be resolvable from this window, or FindResource throws.
            statMsgs.Style = CType(IIf(bIsSuccessMsg, MyBase.FindResource("ActivityMsgSuccess"), MyBase.FindResource("ActivityMsgError")), Style)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & _
                ex.Message, ex)
        End Try
    End Sub

    Private Sub ShowModRecCtrl(ByVal bShow As Boolean)
        'Only show when we are modifying a record (updating an existing
        'formation/name).
        Try
            bFormationModified = bShow
            If bFormationModified Then
                myMod.Visibility = Visibility.Visible
                ' A green Save caption marks unsaved changes. The flag and the caption colour
                ' are always set together here.
                cmdSave.Foreground = UnsavedRecBrush
            Else
                myMod.Visibility = Visibility.Collapsed
                cmdSave.Foreground = Brushes.White
            End If
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & _
                ex.Message, ex)
        End Try
    End Sub

    Private Function HasRecordBeenSaved() As Boolean
        'Ask the user if they have saved the modified record, or is that 
        'they are not concerned with this.
        Try
            ' Defaults to True so the window closes without a prompt when nothing was
            ' modified.
            HasRecordBeenSaved = True
            If bFormationModified Then
                ' The user answering not to continue makes this return False, which cancels
                ' the close.
                If Not notify.QuestionNotification("Formation has not been saved. Continue?", "Continue?") Then
                    HasRecordBeenSaved = False
                End If
            End If
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & _
                ex.Message, ex)
        End Try
    End Function

    Public WriteOnly Property SeasonRec() As clsSeasonRec
        Set(ByVal value As clsSeasonRec)
            ' Must be set before the window loads, because Loaded reads the season's team,
            ' name, ID and player limit.
            mySeason = value
        End Set
    End Property
End Class
