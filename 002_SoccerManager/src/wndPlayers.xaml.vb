' Maintains the roster of one season. It adds new players, attaches existing players, edits and
' removes roster entries, and prints or exports the list. The opener must set SeasonRec before the
' window loads, because the Loaded handler refuses to run without a season. lstPlayers holds the
' roster: each add or remove replaces it with a fresh fetch from clsPlayers and rebinds the grid,
' while printing, both exports and the close check read whatever list is current. bPlayerSaved
' records that a change was sent and is exposed through Player_Saved. Closing asks for
' confirmation when any roster row reports IsDirty.
#Region " Imports "

Imports System.ComponentModel
Imports System.DateTime
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports System.Windows.Data

#End Region

Partial Public Class wndPlayers

#Region " Class Variables "

    ''' <summary>
    ''' Used only at load, to fill the combo box of existing players for the add-to-team path.
    ''' </summary>
    Private myUtil As clsLineupUtilLib
    ''' <summary>
    ''' Every roster read and write goes through this object: fetch, add, update, season link and
    ''' unlink, and the duplicate check.
    ''' </summary>
    Private player As clsPlayers
    ''' <summary>
    ''' Stays Nothing until FillPlayersDataGrid runs. After an add or remove it is replaced by a new
    ''' fetch rather than edited in place, so the grid must be rebound each time.
    ''' </summary>
    Private lstPlayers As ObservableCollection(Of clsPlayerRec)
    ''' <summary>
    ''' Set to True before the data call in save, add and remove, so it stays True even when that
    ''' call throws. Nothing resets it to False.
    ''' </summary>
    Private bPlayerSaved As Boolean = False
    Private util As clsUtilityLib
    Private notify As clsNotify

    'Allows only one season to be passed in. If more needed, turn into an Observable collection
    Private mySeason As clsSeasonRec

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on PrintDocument1_PrintPage is wired; the preview
    ''' dialog below renders pages by raising that event.
    ''' </summary>
    Private WithEvents PrintDocument1 As New System.Drawing.Printing.PrintDocument()
    Private PrintPreviewDialog1 As New System.Windows.Forms.PrintPreviewDialog()

#End Region

#Region " Close Logic "

    ''' <summary>
    ''' Any exception from the unsaved-records check is swallowed, and e.Cancel then stays False, so
    ''' the window closes.
    ''' </summary>
    Private Sub wndPlayers_Closing(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            'User has been informed there are unsaved records if "Yes" button clicked
            If AreThereRecordsNotSaved() Then e.Cancel = True
        Catch ex As Exception
            'do nothing--Don't care
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when at least one row is dirty and QuestionNotification returns False. For
    ''' example, two dirty rows and a declined prompt give bContinue False, so the result is True
    ''' and the close is cancelled. With no dirty rows there is no prompt and the result is False.
    ''' </summary>
    Private Function AreThereRecordsNotSaved() As Boolean
        Try
            Dim bContinue As Boolean = True
            Dim bUnsavedRecordsExist As Boolean = False

            ' A Nothing list, as when loading failed before the grid was filled, counts as having
            ' nothing unsaved.
            If Not lstPlayers Is Nothing Then
                Dim IQueryableResults =
                From unsaved In lstPlayers
                             Where unsaved.IsDirty = True
                             Select unsaved

                If IQueryableResults.Count > 0 Then bUnsavedRecordsExist = True
            End If

            If bUnsavedRecordsExist Then bContinue = notify.QuestionNotification("There are unsaved records. Continue?", "Continue?")

            Return Not bContinue
        Catch ex As Exception
            ' Prefixes the message with type and method name and keeps the original as
            ' InnerException, so nested calls build a readable chain of names.
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." +
                                System.Reflection.MethodBase.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Function

#End Region

#Region " Load Logic "

    ''' <summary>
    ''' Helpers are created here rather than at construction, and notify is created before the
    ''' season check so that check's own exception can still be reported by the Catch below.
    ''' </summary>
    Private Sub wndPlayers_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            myUtil = New clsLineupUtilLib
            player = New clsPlayers
            util = New clsUtilityLib
            notify = New clsNotify

            If mySeason Is Nothing Then Throw New Exception("Programming Error! No Season Passed In.")

            #Region " Fix up UI "

                lblSeason.Content = mySeason.Team_Name + " - " + mySeason.Season_Name

            #End Region

            ' Fills the combo with players unrestricted by season or team (LimitByNothing, -1,
            ' -1); cmdAddToTeam_Click reads its SelectedValue as a player ID. The combo is filled
            ' only here, so players added later are not listed until the window reopens.
            myUtil.FillPlayersComboBox(cbExistingPlyrNames, clsLineupUtilLib.LimitPlayerResults.LimitByNothing, -1, -1, True, True)

            ' Must run after the season check, since it reads mySeason.Season_ID.
            FillPlayersDataGrid()

            DisplayMsg("Window Loaded!", True)

            txtDisplayName.Focus()
        Catch ex As Exception
            Dim err As New clsErrorHandler
            Dim sMsg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." +
                                System.Reflection.MethodBase.GetCurrentMethod.Name + "->" + ex.Message

            ' The error is logged through InsertError, and its result is passed on to the
            ' notification together with the detailed message.
            notify.ErrorNotification("Could not load window.", sMsg, err.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    Private Sub FillPlayersDataGrid()
        Try
            ' Any load error is passed up to the caller to be reported.
            lstPlayers = player.GetPlayersForSeasonID(mySeason.Season_ID, False)
            BindToDataGrid()
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." +
                                System.Reflection.MethodBase.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' A Binding with no Path binds ItemsSource to the DataContext itself, i.e. lstPlayers.
    ''' DataContext is cleared first so the assignment registers as a change even when the same list
    ''' instance is assigned again. If the grid does not exist yet, nothing is bound.
    ''' </summary>
    Private Sub BindToDataGrid()
        Try
            Dim bind As New Binding

            If Not dgPlayers Is Nothing Then
                dgPlayers.DataContext = Nothing
                dgPlayers.DataContext = lstPlayers
                dgPlayers.SetBinding(DataGrid.ItemsSourceProperty, bind)
            End If
        Catch ex As Exception
            Throw New Exception("frmPlayers.FillPlayerDataGrid->" + ex.Message, ex)
        End Try
    End Sub

#End Region

#Region " Data Manipulation Logic "

    ''' <summary>
    ''' Restores the button caption to "Save" once a row with an ID is shown; the caption is only a
    ''' label, as cmdSavePlayer_Click decides add versus update from txtPlayerID, not from it.
    ''' </summary>
    Private Sub dgPlayers_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            If txtPlayerID.Text <> "" Then cmdSavePlayer.Content = "Save"
        Catch ex As Exception
            'do nothing--don't care
        End Try
    End Sub

    ''' <summary>
    ''' Clearing the selection sets SelectedIndex to -1, so no row is selected for the add that
    ''' follows.
    ''' </summary>
    Private Sub cmdNewPlayer_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            cmdSavePlayer.Content = "Add Player"
            dgPlayers.SelectedIndex = -1
        Catch ex As Exception
            Dim err As New clsErrorHandler
            Dim sMsg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." +
                                System.Reflection.MethodBase.GetCurrentMethod.Name + "->" + ex.Message

            notify.ErrorNotification("Problem adding new player.", sMsg, err.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' An empty txtPlayerID means a new player: a record is built from the text boxes, stored,
    ''' linked to the season, and the grid is refetched and the fields cleared. Otherwise the
    ''' selected grid row object itself is sent as an update, with no refetch. AddPlayer must
    ''' precede AddPlayerToSeason because the link uses the record's IDs after the add.
    ''' </summary>
    Private Sub cmdSavePlayer_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            Dim selectedplayer As New clsPlayerRec

            'Ensure two minimum data values are filled in
            If txtDisplayName.Text <> "" And txtFirstName.Text <> "" Then
                bPlayerSaved = True

                If txtPlayerID.Text = "" Then
                    selectedplayer = FillPlayerClass()
                    player.AddPlayer(selectedplayer)
                    player.AddPlayerToSeason(selectedplayer.Season_ID, selectedplayer.Player_ID,
                                             selectedplayer.Uniform_Number)
                    lstPlayers = player.GetPlayersForSeasonID(selectedplayer.Season_ID, False)
                    BindToDataGrid()
                    ClearEditableFields()

                Else
                    ' The update path reads the row object from the grid, not from the text boxes,
                    ' so only edits that reached that object are saved.
                    selectedplayer = (dgPlayers.SelectedItem)
                    player.UpdatePlayer(selectedplayer)
                    player.UpdatePlayerInSeason(selectedplayer.Season_ID, selectedplayer.Player_ID,
                                                selectedplayer.Uniform_Number)
                End If
            Else
                notify.WarningNotification("Must enter Display Name and First Name.", "Missing Data Values")
            End If
        Catch ex As Exception
            Dim err As New clsErrorHandler
            Dim sMsg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." +
                                System.Reflection.MethodBase.GetCurrentMethod.Name + "->" + ex.Message

            notify.ErrorNotification("Could not save player.", sMsg, err.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a record for mySeason from the text boxes, with Is_Active always True. A blank ID
    ''' gives -1. An unparsable birthdate gives Nothing. The uniform number is parsed as an integer
    ''' and stored back as text: "07" becomes "7", while "10A" or blank becomes "-1".
    ''' </summary>
    Private Function FillPlayerClass() As clsPlayerRec
        Try
            Dim selectedplayer As New clsPlayerRec

            selectedplayer.Season_ID = mySeason.Season_ID
            ' IIf evaluates both branches and returns Object, so the ID text is converted
            ' implicitly to Player_ID's type. From the save path this is only reached with a blank
            ' ID, so the value is -1.
            selectedplayer.Player_ID = IIf(txtPlayerID.Text <> "", txtPlayerID.Text, -1)
            selectedplayer.Player_Name = txtDisplayName.Text
            selectedplayer.Player_First_Name = txtFirstName.Text
            selectedplayer.Player_Last_Name = txtLastName.Text
            selectedplayer.Phone1 = txtPhone1.Text
            selectedplayer.Phone2 = txtPhone2.Text
            selectedplayer.Email = txtEmail.Text
            Dim dtBirthdate As DateTime
            If DateTime.TryParse(txtBirthdate.Text, dtBirthdate) Then
                selectedplayer.Birthdate = dtBirthdate
            Else
                selectedplayer.Birthdate = Nothing
            End If
            selectedplayer.Address = txtAddress.Text
            selectedplayer.Parent1 = txtParent1.Text
            selectedplayer.Parent2 = txtParent2.Text
            selectedplayer.Player_Comments = txtComments.Text
            Dim iUniNum As Integer
            If Integer.TryParse(txtUniNum.Text, iUniNum) Then
                selectedplayer.Uniform_Number = CStr(iUniNum)
            Else
                selectedplayer.Uniform_Number = CStr(-1)
            End If
            selectedplayer.Is_Active = True

            Return selectedplayer
        Catch ex As Exception
            Throw New Exception("frmAddPlayers.FillPlayerClass->" + ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Removal is allowed only when the player has no goals and a zero count for every result field
    ''' in the season. Each nonzero count adds a line to the message. For example, 3 goals plus 2
    ''' entries in one field lists "3 Goals" and "2 " followed by that field's name.
    ''' </summary>
    Private Sub cmdRemoveFromTeam_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            Dim goals As New clsGoals
            Dim results As New clsResultFields
            Dim removePlayer As New clsPlayerRec
            Dim checkPlayerResults As New clsFieldResults
            Dim iGoalCount As Integer = 0
            Dim sMsg As String = ""
            Dim iResultCount As Integer = 0
            Dim bOkToRemove As Boolean = True

            If txtPlayerID.Text <> "" Then
                removePlayer = dgPlayers.SelectedItem

                'Check goals
                iGoalCount = goals.GetGoalCountForSeasonAndPlayer(removePlayer.Season_ID, removePlayer.Player_ID)
                If iGoalCount > 0 Then
                    bOkToRemove = False
                    sMsg += vbNewLine + CType(iGoalCount, String) + " Goals"
                End If

                'Check results
                Dim lstResults = results.GetResultFields(True, False)
                For Each resultfield As clsResultFieldsRec In lstResults

                    iResultCount = checkPlayerResults.GetResultCountForSeasonPlayerAndFieldID(
                        removePlayer.Player_ID, removePlayer.Season_ID, resultfield.Field_ID)
                    If iResultCount > 0 Then
                        bOkToRemove = False
                        sMsg += vbNewLine + CType(iResultCount, String) + " " + (resultfield.Field_Name)
                    End If
                Next

                If bOkToRemove = False Then
                    'Cannot remove, inform of existing results
                    sMsg = removePlayer.Player_Name + " cannot be removed from team. The following results prevent deletion." + sMsg
                    ' Uses MsgBox directly, not the notify helper used elsewhere in this window.
                    MsgBox(sMsg)
                Else
                    'CanRemove Player
                    If notify.QuestionNotification("Remove " + removePlayer.Player_Name + " from team?",
                                                   "Continue?") Then
                        'take off team
                        player.RemovePlayerFromSeason(removePlayer.Season_ID, removePlayer.Player_ID)

                        'Refresh datagrid
                        lstPlayers = player.GetPlayersForSeasonID(removePlayer.Season_ID, False)
                        BindToDataGrid()

                        bPlayerSaved = True
                    Else
                        'do nothing--chose not to delete
                    End If
                End If
            Else
                notify.WarningNotification("Please select a player for removal.", "Missing Data Values")
            End If
        Catch ex As Exception
            Dim err As New clsErrorHandler

            Dim sMsg As String = "frmAddPlayers.cmdRemoveFromTeam_Click->" + ex.Message
            notify.ErrorNotification("Could not remove player from team.", sMsg, err.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Links an existing player, chosen in the combo, to this season. A blank or whitespace-only
    ''' number box gives "-1". Any other text is trimmed but not checked as a number, unlike
    ''' FillPlayerClass: " 12 " becomes "12".
    ''' </summary>
    Private Sub cmdAddToTeam_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            Dim addPlayer As New clsPlayerRec

            ' SelectedValue is Object and is converted implicitly to Player_ID's type; with no
            ' selection it is Nothing.
            addPlayer.Player_ID = cbExistingPlyrNames.SelectedValue
            addPlayer.Season_ID = mySeason.Season_ID
            addPlayer.Uniform_Number = IIf(txtExistingPlyrNum.Text.Trim <> "", txtExistingPlyrNum.Text.Trim, "-1")

            ' The duplicate check runs first, so a player already on the team gets only a warning
            ' and no second link.
            If Not player.IsPlayerOnTeamThisSeason(addPlayer.Season_ID, addPlayer.Player_ID) Then
                bPlayerSaved = True
                player.AddPlayerToSeason(addPlayer.Season_ID, addPlayer.Player_ID, addPlayer.Uniform_Number)

                'refresh datagrid
                lstPlayers = player.GetPlayersForSeasonID(addPlayer.Season_ID, False)
                BindToDataGrid()
            Else
                notify.WarningNotification("Player is already on the team.", "Player on Team")
            End If
        Catch ex As Exception
            Dim err As New clsErrorHandler

            Dim sMsg As String = "frmAddPlayers.cmdAddToTeam_Click->" + ex.Message
            notify.ErrorNotification("Could not add player to team.", sMsg, err.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Selects all text on focus so typing replaces the old value; a sender that isn't a TextBox
    ''' fails the cast and is ignored.
    ''' </summary>
    Private Sub TextBox_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            Dim myTextBox As TextBox = CType(sender, TextBox)
            myTextBox.SelectAll()
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region " Print Logic "

    ''' <summary>
    ''' Landscape is set before the preview because the preview raises PrintPage to render, using
    ''' these settings.
    ''' </summary>
    Private Sub cmdPrintRoster_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            PrintDocument1.DefaultPageSettings.Landscape = True
            PrintPreviewDialog1.Document = PrintDocument1
            PrintPreviewDialog1.ShowDialog()
        Catch ex As Exception
            Dim err As New clsErrorHandler

            Dim sMsg As String = "frmAddPlayers.cmdPrint_Click->" + ex.Message
            notify.ErrorNotification("Could not print.", sMsg, err.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Draws the header, the column titles and one row per player onto a single page; HasMorePages
    ''' is left at its default, so the preview holds one page. If FontHgt is 13: the title sits at y
    ''' 25, a rule at 51, column titles at 64, a rule at 90, and the first row at 103, each row then
    ''' advancing 39.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        Try
            'setup variables
            Dim yPos As Integer = 25
            Dim basefont As New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Regular)
            Dim headerFont As New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Bold)
            ' GetHeight returns a Single, so it is rounded to Integer here; all vertical spacing
            ' is a multiple of this value.
            Dim FontHgt As Integer = basefont.GetHeight(e.Graphics)

            'Print Header
            e.Graphics.DrawString("Team: " + mySeason.Team_Name, headerFont, System.Drawing.Brushes.Black, 25, yPos)
            e.Graphics.DrawString("Season: " + mySeason.Season_Name, headerFont, System.Drawing.Brushes.Black, 300, yPos)

            yPos += (FontHgt * 2)

            e.Graphics.DrawLine(System.Drawing.Pens.Black, 25, yPos, 1000, yPos)

            yPos += (FontHgt * 1)

            'Column Headers
            Dim iColName As Integer = 25
            Dim iColParents As Integer = 225
            Dim iColPhone1 As Integer = 375
            Dim iColPhone2 As Integer = 475
            Dim iColEMail As Integer = 575
            Dim iColAddress As Integer = 875

            e.Graphics.DrawString("Name", headerFont, System.Drawing.Brushes.Black, iColName, yPos)
            e.Graphics.DrawString("Parents", headerFont, System.Drawing.Brushes.Black, iColParents, yPos)
            e.Graphics.DrawString("Phone1", headerFont, System.Drawing.Brushes.Black, iColPhone1, yPos)
            e.Graphics.DrawString("Phone2", headerFont, System.Drawing.Brushes.Black, iColPhone2, yPos)
            e.Graphics.DrawString("EMail", headerFont, System.Drawing.Brushes.Black, iColEMail, yPos)
            e.Graphics.DrawString("Address", headerFont, System.Drawing.Brushes.Black, iColAddress, yPos)

            yPos += FontHgt * 2

            e.Graphics.DrawLine(System.Drawing.Pens.Black, 25, yPos, 1000, yPos)

            yPos += FontHgt * 1

            'Go through each roster record and print
            For Each rec As clsPlayerRec In lstPlayers
                e.Graphics.DrawString(rec.Player_Full_Name, basefont, System.Drawing.Brushes.Black, iColName, yPos)
                ' " & " is added only when Parent2 is non-empty, so "Ann" with a blank Parent2
                ' prints as "Ann".
                e.Graphics.DrawString((rec.Parent1) + IIf(rec.Parent2 <> "", " & ", "") +
                                      (rec.Parent2), basefont, System.Drawing.Brushes.Black, iColParents, yPos)
                e.Graphics.DrawString((rec.Phone1), basefont, System.Drawing.Brushes.Black, iColPhone1, yPos)
                e.Graphics.DrawString((rec.Phone2), basefont, System.Drawing.Brushes.Black, iColPhone2, yPos)
                e.Graphics.DrawString((rec.Email), basefont, System.Drawing.Brushes.Black, iColEMail, yPos)
                ' The address is drawn 12 units above the row's baseline used by the other
                ' columns.
                e.Graphics.DrawString((rec.Address), basefont, System.Drawing.Brushes.Black, iColAddress, yPos - 12)

                yPos += (FontHgt * 2)

                e.Graphics.DrawLine(System.Drawing.Pens.Black, 25, yPos, 1000, yPos)

                yPos += FontHgt * 1
            Next
        Catch ex As Exception
            Dim err As New clsErrorHandler

            Dim sMsg As String = "frmAddPlayers.PrintDocument1_PrintPage->" + ex.Message
            notify.ErrorNotification("Could not print.", sMsg, err.InsertError(sMsg), "Program Error")
        End Try
    End Sub

#End Region

#Region " Export Logic "

    ''' <summary>
    ''' Writes every non-empty email followed by "; " on one line, so two emails A and B give "A; B;
    ''' " with a trailing separator. Nothing is written if the dialog is cancelled; ShowDialog
    ''' returns a nullable Boolean that If treats as False when Nothing.
    ''' </summary>
    Private Sub cmdEmailList_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            Dim list As New System.Text.StringBuilder
            Dim file As System.IO.StreamWriter
            Dim LogFile As New Microsoft.Win32.SaveFileDialog

            LogFile.Filter = "TXT|*.txt"
            LogFile.FileName = mySeason.Team_Name + "-" + mySeason.Season_Name + "_" + "EmailList.txt"

            If LogFile.ShowDialog Then
                For Each rec As clsPlayerRec In lstPlayers
                    If rec.Email <> "" Then list.Append(rec.Email + "; ")
                Next

                ' Append is False, so an existing file at the chosen path is overwritten.
                file = My.Computer.FileSystem.OpenTextFileWriter(LogFile.FileName, False)
                ' The StringBuilder goes to the Object overload of WriteLine, which writes its
                ' ToString.
                file.WriteLine(list)
                file.Close()

                notify.SuccessNotification("Wrote the file!", "Success")
            End If
        Catch ex As Exception
            Dim err As New clsErrorHandler
            Dim sMsg As String = "wndPlayers.cmdEmailList_Click->" + ex.Message
            notify.ErrorNotification("Cannot create list.", sMsg, err.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a header and one line per roster row. The seven header columns match the order of
    ''' fields in each row, and Address, Birthdate and comments are not exported. Each value passes
    ''' through util.CsvField before joining, and a player without a number appears with whatever
    ''' Uniform_Number holds, such as "-1".
    ''' </summary>
    Private Sub cmdCsvFile_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            Dim memory As New System.Text.StringBuilder
            Dim csvLine As String = ""
            Dim file As System.IO.StreamWriter
            Dim LogFile As New Microsoft.Win32.SaveFileDialog

            LogFile.Filter = "CSV|*.csv"
            LogFile.FileName = mySeason.Team_Name + "-" + mySeason.Season_Name + "_" + "Roster.csv"

            If LogFile.ShowDialog Then
                'Build Header
                csvLine = "Jersey #,Player,Parent1,Parent2,Phone1,Phone2,Email"
                memory.AppendLine(csvLine)

                'Go row by row with info
                For Each rec As clsPlayerRec In lstPlayers
                    csvLine = util.CsvField(rec.Uniform_Number) + "," + util.CsvField(rec.Player_Full_Name) + "," + util.CsvField(rec.Parent1) + "," + util.CsvField(rec.Parent2) +
                        "," + util.CsvField(rec.Phone1) + "," + util.CsvField(rec.Phone2) + "," + util.CsvField(rec.Email)
                    memory.AppendLine(csvLine)
                Next

                ' Overwrites any existing file; the closing blank line comes from WriteLine after
                ' AppendLine.
                file = My.Computer.FileSystem.OpenTextFileWriter(LogFile.FileName, False)
                file.WriteLine(memory)
                file.Close()

                notify.SuccessNotification("Wrote the file!", "Success")
            End If
        Catch ex As Exception
            Dim err As New clsErrorHandler
            Dim sMsg As String = "wndPlayers.cmdCsvFile_Click->" + ex.Message
            notify.ErrorNotification("Cannot create list.", sMsg, err.InsertError(sMsg), "Program Error")
        End Try
    End Sub

#End Region

#Region " Utility Logic "

    ''' <summary>
    ''' IIf evaluates both FindResource calls before choosing, so both ActivityMsgSuccess and
    ''' ActivityMsgError must exist as resources, or this throws even when the other one is wanted.
    ''' </summary>
    Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)
        Try
            lblActivityMsg.Content = util.AddTimeToMsg(sMsg)

            statMsgs.Style = IIf(bIsSuccessMsg, Me.FindResource("ActivityMsgSuccess"), Me.FindResource("ActivityMsgError"))
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." +
                                System.Reflection.MethodBase.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Also clears txtPlayerID, which makes the next save an add rather than an update.
    ''' </summary>
    Private Sub ClearEditableFields()
        Try
            'fields bound are editable, so clear those
            txtDisplayName.Text = ""
            txtFirstName.Text = ""
            txtPlayerID.Text = ""
            txtLastName.Text = ""
            txtUniNum.Text = ""
            txtParent1.Text = ""
            txtParent2.Text = ""
            txtPhone1.Text = ""
            txtPhone2.Text = ""
            txtEmail.Text = ""
            txtAddress.Text = ""
            txtBirthdate.Text = ""
            txtComments.Text = ""
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." +
                                System.Reflection.MethodBase.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' True once any save, add or remove was attempted while the window was open, whether or not it
    ''' succeeded.
    ''' </summary>
    Public ReadOnly Property Player_Saved() As Boolean
        Get
            Return bPlayerSaved
        End Get
    End Property

    ''' <summary>
    ''' Must be set before the window's Loaded event, which throws when no season was given and
    ''' reads the team and season names for the label, printing and file names.
    ''' </summary>
    Public WriteOnly Property SeasonRec() As clsSeasonRec
        Set(ByVal value As clsSeasonRec)
            mySeason = value
        End Set
    End Property

#End Region

End Class
