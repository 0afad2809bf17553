' Manages the roster of one team season: it lists the season's players in a grid and lets the user
' add new or existing players, edit a player, remove a player who has no recorded goals or
' results, print the roster, and export an email list or a CSV file. The caller must set SeasonRec
' before the window loads, because loading, saving, printing and exporting all read that season
' record. Player changes go through the clsPlayers object; after each add or removal, lstPlayers
' is reloaded for the season and rebound to the grid. The printing code and both exports read the
' same lstPlayers collection. Closing asks for confirmation while any listed record is dirty, and
' Player_Saved lets the caller see whether something was written.
Imports Microsoft.Win32
Imports Xceed.Wpf.Toolkit
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Ionic.Zip
Imports System.IO
Public Class wndPlayers2

    Private myUtil As clsLineupUtilLib
    ''' <summary>
    ''' Data-access object that every add, update, removal and reload in this window goes through.
    ''' </summary>
    Private player As clsPlayers
    ''' <summary>
    ''' Current season roster, shared by the grid binding, the printing code and both exports; it is
    ''' replaced with a fresh list after each add or removal, never edited in place.
    ''' </summary>
    Private lstPlayers As ObservableCollection(Of clsPlayerRec)
    ''' <summary>
    ''' Becomes True after any save, add or removal path runs, and stays True; the caller reads it
    ''' through Player_Saved.
    ''' </summary>
    Private bPlayerSaved As Boolean = False
    Private util As clsUtilityLib
    Private notify As clsNotify
    Private mySeason As clsSeasonRec

    Private WithEvents PrintDocument1 As New System.Drawing.Printing.PrintDocument
    Private PrintPreviewDialog1 As New System.Windows.Forms.PrintPreviewDialog
    ''' <summary>
    ''' Index of the next player to print, which carries the roster across PrintPage calls when it
    ''' spans several pages.
    ''' </summary>
    Private iPrintIndex As Integer = 0

    ''' <summary>
    ''' Cancelling the event keeps the window open; if the check throws, the exception is swallowed
    ''' and the close goes ahead.
    ''' </summary>
    Private Sub wndPlayers_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            If AreThereRecordsNotSaved() Then
                e.Cancel = True
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when at least one listed player is dirty and the user declines to
    ''' continue. With no dirty records, bYes stays True and the method returns False.
    ''' </summary>
    Private Function AreThereRecordsNotSaved() As Boolean
        Try
            Dim bYes As Boolean = True
            Dim bRecFound As Boolean = False

            'see if there were original values
            If Not lstPlayers Is Nothing Then
                Dim dirtyPlayers = From unsaved In lstPlayers
                                Where unsaved.IsDirty
                                Select unsaved

                'Check to see if players were changed.
                If dirtyPlayers.Count > 0 Then
                    bRecFound = True
                End If
            End If

            If bRecFound Then
                bYes = Me.notify.QuestionNotification("There are unsaved records. Continue?", "Continue?")
            End If

            Return Not bYes
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Builds the helper objects before checking the season so that notify exists for the Catch
    ''' block if the season is missing.
    ''' </summary>
    Private Sub wndPlayers_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            'Set up initial variables.
            Me.myUtil = New clsLineupUtilLib
            Me.player = New clsPlayers
            Me.util = New clsUtilityLib
            Me.notify = New clsNotify

            ' SeasonRec must have been set before the window was shown; without it the Catch
            ' reports an error and the grid stays empty.
            If Me.mySeason Is Nothing Then
                Throw New Exception("Programming Error! No Season Passed In.")
            End If

            'set the label names
            Me.lblSeason.Content = Me.mySeason.Team_Name + " - " + Me.mySeason.Season_Name

            myUtil.FillPlayersComboBox(Me.cbExistingPlyrNames, clsLineupUtilLib.LimitPlayerResults.LimitByNothing, -1, -1, True, True)

            'bind the data grid
            Call FillPlayersDataGrid()

            'Let user know everything's fine.
            Call DisplayMsg("Window Loaded!", True)

            'Set the focus!
            Me.txtDisplayName.Focus()

        Catch ex As Exception
            Dim myError = New clsErrorHandler
            Dim strError As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message

            notify.ErrorNotification("Could not load window.", strError, myError.InsertError(strError), "Program Error")

        End Try

    End Sub

    ''' <summary>
    ''' Errors are passed up to the caller, which reports them.
    ''' </summary>
    Private Sub FillPlayersDataGrid()
        Try
            Me.lstPlayers = player.GetPlayersForSeasonID(Me.mySeason.Season_ID, False)
            Call BindToDataGrid()
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try

    End Sub


    ''' <summary>
    ''' A Binding with no path binds to the DataContext itself, so the grid's ItemsSource becomes
    ''' lstPlayers.
    ''' </summary>
    Private Sub BindToDataGrid()
        Try
            Dim myBinding As New Binding

            If Not dgPlayers Is Nothing Then
                ' Clearing DataContext first forces the binding to re-evaluate even if the same
                ' collection instance is assigned again.
                Me.dgPlayers.DataContext = Nothing
                Me.dgPlayers.DataContext = lstPlayers
                Me.dgPlayers.SetBinding(ItemsControl.ItemsSourceProperty, myBinding)
            End If

        Catch ex As Exception
            Throw New Exception("frmPlayers.FillPlayerDataGrid->" + ex.Message, ex)

        End Try

    End Sub

    ''' <summary>
    ''' A non-empty player ID means an existing player is loaded, so the save button switches back
    ''' to update mode.
    ''' </summary>
    Private Sub dgPlayers_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            If Me.txtPlayerID.Text <> "" Then
                Me.cmdSavePlayer.Content = "Save"
            End If

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Puts the form into new-player mode; clearing the grid selection means the next save has no
    ''' selected record to update.
    ''' </summary>
    Private Sub cmdNewPlayer_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Me.cmdSavePlayer.Content = "Add Player"
            Me.dgPlayers.SelectedIndex = -1
        Catch ex As Exception
            Dim myError = New clsErrorHandler
            Dim strError As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message

            notify.ErrorNotification("Problem adding new player.", strError, myError.InsertError(strError), "Program Error")

        End Try

    End Sub

    ''' <summary>
    ''' Chooses between insert and update by whether txtPlayerID is empty. Both paths require
    ''' Display Name and First Name.
    ''' </summary>
    Private Sub cmdSavePlayer_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim newPlayer As New clsPlayerRec

            If Me.txtDisplayName.Text <> "" And Me.txtFirstName.Text <> "" Then
                ' Set before the data calls, so Player_Saved reports True even if one of the calls
                ' below throws.
                bPlayerSaved = True

                If Me.txtPlayerID.Text = "" Then
                    'New Player
                    newPlayer = Me.FillPlayerClass

                    ' AddPlayer runs before AddPlayerToSeason, and both receive the same record,
                    ' whose Player_ID and Uniform_Number the season link then uses.
                    player.AddPlayer(newPlayer)
                    player.AddPlayerToSeason(newPlayer.Season_ID, newPlayer.Player_ID, CInt(newPlayer.Uniform_Number))

                    ' Reloading and clearing the fields returns the form to new-player mode, with
                    ' an empty txtPlayerID, for the next entry.
                    Me.lstPlayers = player.GetPlayersForSeasonID(newPlayer.Season_ID, False)

                    Call BindToDataGrid()
                    Call ClearEditableFields()
                Else
                    'Update Player
                    newPlayer = Me.dgPlayers.SelectedItem

                    player.UpdatePlayer(newPlayer)
                    ' As in FillPlayerClass, a jersey text that is not a number (none, or cleared)
                    ' is stored as no number (-1 gives NULL).
                    player.UpdatePlayerInSeason(newPlayer.Season_ID, newPlayer.Player_ID, If(IsNumeric(newPlayer.Uniform_Number), CInt(newPlayer.Uniform_Number), -1))

                End If
            Else
                Me.notify.WarningNotification("Must enter Display Name and First Name.", "Missing Data Values")
            End If

        Catch ex As Exception
            Dim myError = New clsErrorHandler
            Dim strError As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message

            Me.notify.ErrorNotification("Could not save player.", strError, myError.InsertError(strError), "Program Error")

        End Try

    End Sub

    ''' <summary>
    ''' Builds a new active player record from the edit boxes and the current season, turning
    ''' unparsable dates and jersey numbers into empty values.
    ''' </summary>
    Private Function FillPlayerClass() As clsPlayerRec
        Try
            Dim newPlayer As New clsPlayerRec
            Dim dtTempDate As DateTime
            Dim iTempInt As Integer

            newPlayer.Season_ID = mySeason.Season_ID
            ' An empty ID box gives -1; otherwise the text is converted to the ID's type on
            ' assignment.
            newPlayer.Player_ID = IIf(Me.txtPlayerID.Text <> "", Me.txtPlayerID.Text, -1)
            newPlayer.Player_Name = Me.txtDisplayName.Text
            newPlayer.Player_First_Name = Me.txtFirstName.Text
            newPlayer.Player_Last_Name = Me.txtLastName.Text
            newPlayer.Phone1 = Me.txtPhone1.Text
            newPlayer.Phone2 = Me.txtPhone2.Text
            newPlayer.Email = Me.txtEmail.Text
            If DateTime.TryParse(Me.txtBirthdate.Text, dtTempDate) Then
                newPlayer.Birthdate = dtTempDate
            Else
                newPlayer.Birthdate = Nothing
            End If

            newPlayer.Address = Me.txtAddress.Text
            newPlayer.Parent1 = Me.txtParent1.Text
            newPlayer.Parent2 = Me.txtParent2.Text
            newPlayer.Player_Comments = Me.txtComments.Text

            ' Integer.TryParse allows surrounding spaces, so " 7 " is stored as "7", while "" or
            ' "7a" is stored as "-1".
            If Integer.TryParse(Me.txtUniNum.Text, iTempInt) Then
                newPlayer.Uniform_Number = CStr(iTempInt)
            Else
                newPlayer.Uniform_Number = CStr(-1)
            End If
            newPlayer.Is_Active = True

            Return newPlayer
        Catch ex As Exception
            Throw New Exception("frmAddPlayers.FillPlayerClass->" + ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Removal is refused if the player has any goals this season or a non-zero count in any
    ''' regular league result field. Each blocking item adds one line to the warning.
    ''' </summary>
    Private Sub cmdRemoveFromTeam_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim goals As New clsGoals
            Dim fields As New clsResultFields
            Dim myPlayer As New clsPlayerRec
            Dim fieldResults As New clsFieldResults
            Dim iGoalCount As Integer = 0
            Dim strWarning As String = ""
            Dim iFieldCount As Integer = 0
            Dim bCanBeDeleted As New Boolean
            Dim resultFields As ObservableCollection(Of clsResultFieldsRec)
            bCanBeDeleted = True


            If Me.txtPlayerID.Text <> "" Then
                myPlayer = CType(Me.dgPlayers.SelectedItem, clsPlayerRec)

                'Get Goal info
                iGoalCount = goals.GetGoalCountForSeasonAndPlayer(myPlayer.Season_ID, myPlayer.Player_ID)
                If iGoalCount > 0 Then
                    bCanBeDeleted = False
                    ' For example, 2 goals and 1 entry in one field produce a message with a line
                    ' "2 Goals" followed by a line "1 " plus that field's name.
                    strWarning = strWarning + vbCrLf + CStr(iGoalCount) + " Goals"
                End If

                'Get all the regular league result fields
                resultFields = fields.GetResultFields(True, False)
                For Each fld As clsResultFieldsRec In resultFields
                    iFieldCount = fieldResults.GetResultCountForSeasonPlayerAndFieldID(myPlayer.Player_ID, myPlayer.Season_ID, fld.Field_ID)
                    If iFieldCount > 0 Then
                        bCanBeDeleted = False
                        strWarning = strWarning + vbCrLf + CStr(iFieldCount) + " " + fld.Field_Name
                    End If
                Next

                If bCanBeDeleted = False Then
                    strWarning = myPlayer.Player_Name + " cannot be removed from team. The following results prevent deletion." + strWarning
                    MsgBox(strWarning)
                Else
                    'not here so remove it!
                    If Me.notify.QuestionNotification("Remove " + myPlayer.Player_Name + " from team?", "Continue?") Then
                        ' Only the season link is removed; the list is then reloaded and rebound
                        ' so the player disappears from the grid.
                        player.RemovePlayerFromSeason(myPlayer.Season_ID, myPlayer.Player_ID)
                        Me.lstPlayers = player.GetPlayersForSeasonID(myPlayer.Season_ID, False)
                        Call BindToDataGrid()
                        bPlayerSaved = True
                    End If
                End If
            Else
                Me.notify.WarningNotification("Please select a player for removal.", "Missing Data Values")
            End If
        Catch ex As Exception
            Dim myError As New clsErrorHandler

            Dim sMsg As String = "frmAddPlayers.cmdRemoveFromTeam_Click->" + ex.Message
            Me.notify.ErrorNotification("Could not remove player from team.", sMsg, CStr(myError.InsertError(sMsg)), "Program Error")

        End Try
    End Sub

    ''' <summary>
    ''' Links the player chosen in the combo box to this season, unless that player is already on
    ''' the team.
    ''' </summary>
    Private Sub cmdAddToTeam_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim myPlayer As New clsPlayerRec

            myPlayer.Player_ID = CInt(Me.cbExistingPlyrNames.SelectedValue)
            myPlayer.Season_ID = Me.mySeason.Season_ID
            ' A blank jersey box becomes "-1". Non-numeric text such as "7a" makes the CInt below
            ' throw, which is reported by the Catch.
            myPlayer.Uniform_Number = IIf(Me.txtExistingPlyrNum.Text.Trim <> "", Me.txtExistingPlyrNum.Text.Trim, "-1")
            If Me.player.IsPlayerOnTeamThisSeason(myPlayer.Season_ID, myPlayer.Player_ID) = False Then
                bPlayerSaved = True
                'If player is not on team then add him
                player.AddPlayerToSeason(myPlayer.Season_ID, myPlayer.Player_ID, CInt(myPlayer.Uniform_Number))
                'redisplay data grid
                Me.lstPlayers = player.GetPlayersForSeasonID(myPlayer.Season_ID, False)
                Call BindToDataGrid()
            Else
                'Player is already there.
                Me.notify.WarningNotification("Player is already on the team.", "Player on Team")
            End If

        Catch ex As Exception
            Dim myError As New clsErrorHandler

            Dim sMsg As String = "frmAddPlayers.cmdAddToTeam_Click->" + ex.Message
            Me.notify.ErrorNotification("Could not add player to team.", sMsg, CStr(myError.InsertError(sMsg)), "Program Error")

        End Try
    End Sub

    ''' <summary>
    ''' Selects all of a text box's contents on focus, so typing replaces the old value.
    ''' </summary>
    Private Sub TextBox_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim tb As TextBox = CType(sender, TextBox)

            tb.SelectAll()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub cmdPrintRoster_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            PrintDocument1.DefaultPageSettings.Landscape = True
            ' Resets the print position so each preview starts at the first player.
            iPrintIndex = 0
            PrintPreviewDialog1.Document = PrintDocument1
            PrintPreviewDialog1.ShowDialog()

        Catch ex As Exception
            Dim myError = New clsErrorHandler

            Dim sMsg As String = "frmAddPlayers.cmdPrint_Click->" + ex.Message
            Me.notify.ErrorNotification("Could not print.", sMsg, CStr(myError.InsertError(sMsg)), "Program Error")

        End Try

    End Sub

    ''' <summary>
    ''' This draws the roster over as many pages as needed, continuing from iPrintIndex. Each player
    ''' takes three row heights: two for the text and one after the separator line.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) _
      Handles PrintDocument1.PrintPage
        ' Starts each page at y = 25 with a title row and a heading row, each followed by a
        ' separator line. That header takes six row heights before the first player.
        Try
            Dim iYValue As Integer = 25
            Dim printFont As New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Regular)
            Dim boldFont As New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Bold)
            Dim iRowHeight As Integer
            Dim iNameXVal As Integer = 25
            Dim iParentXVal As Integer = 225
            Dim iPhone1 As Integer = 375
            Dim iPhone2 As Integer = 475
            Dim iEMailVal As Integer = 575
            Dim iAddressVal As Integer = 875

            ' The Single height is converted to Integer, so every row step uses a whole number of
            ' units.
            iRowHeight = printFont.GetHeight(e.Graphics)

            e.Graphics.DrawString("Team: " + Me.mySeason.Team_Name, boldFont, System.Drawing.Brushes.Black, 25, iYValue)
            e.Graphics.DrawString("Season: " + Me.mySeason.Season_Name, boldFont, System.Drawing.Brushes.Black, 300, iYValue)

            iYValue += (iRowHeight * 2)

            e.Graphics.DrawLine(System.Drawing.Pens.Black, 25, iYValue, 1000, iYValue)

            iYValue += iRowHeight * 1

            'Write out the headings
            e.Graphics.DrawString("Name", boldFont, System.Drawing.Brushes.Black, iNameXVal, iYValue)
            e.Graphics.DrawString("Parents", boldFont, System.Drawing.Brushes.Black, iParentXVal, iYValue)
            e.Graphics.DrawString("Phone1", boldFont, System.Drawing.Brushes.Black, iPhone1, iYValue)
            e.Graphics.DrawString("Phone2", boldFont, System.Drawing.Brushes.Black, iPhone2, iYValue)
            e.Graphics.DrawString("EMail", boldFont, System.Drawing.Brushes.Black, iEMailVal, iYValue)
            e.Graphics.DrawString("Address", boldFont, System.Drawing.Brushes.Black, iAddressVal, iYValue)

            iYValue += (iRowHeight * 2)

            e.Graphics.DrawLine(System.Drawing.Pens.Black, 25, iYValue, 1000, iYValue)

            iYValue += iRowHeight * 1

            ' With a row height of 13 and a margin bottom of 750, the first player starts at 103
            ' and each player adds 39, so 16 players fit on the first page.
            For i As Integer = iPrintIndex To lstPlayers.Count - 1
                Dim plyr As clsPlayerRec = lstPlayers(i)
                ' The i > iPrintIndex test always prints at least one player per page, so printing
                ' moves forward even when a single row would not fit.
                If i > iPrintIndex AndAlso iYValue + (iRowHeight * 3) > e.MarginBounds.Bottom Then
                    iPrintIndex = i
                    e.HasMorePages = True
                    Exit Sub
                End If
                e.Graphics.DrawString(plyr.Player_Full_Name, printFont, System.Drawing.Brushes.Black, iNameXVal, iYValue)
                ' The parents are joined with " & " only when a second parent exists, so a lone
                ' Parent1 prints without a dangling separator.
                e.Graphics.DrawString(plyr.Parent1 & IIf(plyr.Parent2 <> "", " & ", "") & plyr.Parent2, printFont, System.Drawing.Brushes.Black, iParentXVal, iYValue)
                e.Graphics.DrawString(plyr.Phone1, printFont, System.Drawing.Brushes.Black, iPhone1, iYValue)
                e.Graphics.DrawString(plyr.Phone2, printFont, System.Drawing.Brushes.Black, iPhone2, iYValue)
                e.Graphics.DrawString(plyr.Email, printFont, System.Drawing.Brushes.Black, iEMailVal, iYValue)
                ' The address is drawn 12 units above the row's other text.
                e.Graphics.DrawString(plyr.Address, printFont, System.Drawing.Brushes.Black, iAddressVal, iYValue - 12)

                iYValue += (iRowHeight * 2)
                e.Graphics.DrawLine(System.Drawing.Pens.Black, 25, iYValue, 1000, iYValue)

                iYValue += iRowHeight * 1
            Next
            ' Resetting after the last page lets a later print run, such as printing from the
            ' preview, start again at the first player.
            iPrintIndex = 0

        Catch ex As Exception
            Dim myError = New clsErrorHandler

            ' Also reset on error, so the next attempt does not resume partway through the roster.
            iPrintIndex = 0
            Dim sMsg As String = "frmAddPlayers.PrintDocument1_PrintPage->" + ex.Message
            Me.notify.ErrorNotification("Could not print.", sMsg, CStr(myError.InsertError(sMsg)), "Program Error")

        End Try

    End Sub


    ''' <summary>
    ''' Writes every non-empty player email, each followed by "; ", on a single line. Two players
    ''' with emails give "first; second; ".
    ''' </summary>
    Private Sub cmdEmailList_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim sb As New System.Text.StringBuilder
            Dim s As System.IO.StreamWriter
            Dim SaveFileDialog1 As New Microsoft.Win32.SaveFileDialog

            SaveFileDialog1.Filter = "TXT|*.txt"
            SaveFileDialog1.FileName = Me.mySeason.Team_Name + "-" + Me.mySeason.Season_Name + "_EmailList.txt"

            'If the file name is not an empty string open it for saving.
            If SaveFileDialog1.ShowDialog() = True Then
                For Each plyr In Me.lstPlayers
                    If plyr.Email <> "" Then
                        sb.Append(plyr.Email + "; ")
                    End If
                Next

                ' Append is False, so an existing file with the chosen name is overwritten.
                s = My.Computer.FileSystem.OpenTextFileWriter(SaveFileDialog1.FileName, False)

                ' WriteLine writes the builder's text followed by a line break.
                s.WriteLine(sb)
                s.Close()
                Me.notify.SuccessNotification("Wrote the file!", "Success")
            End If

        Catch ex As Exception
            Dim myError As New clsErrorHandler
            Dim sMsg As String = "wndPlayers.cmdEmailList_Click->" + ex.Message
            Me.notify.ErrorNotification("Cannot create list.", sMsg, CStr(myError.InsertError(sMsg)), "Program Error")

        End Try
    End Sub


    ''' <summary>
    ''' Writes a header row, then one row per player with seven columns that match the header. Each
    ''' value passes through util.CsvField before the commas are added.
    ''' </summary>
    Private Sub cmdCsvFile_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim sb As New System.Text.StringBuilder
            Dim strLine As String
            Dim s As System.IO.StreamWriter
            Dim SaveFileDialog1 As New Microsoft.Win32.SaveFileDialog

            SaveFileDialog1.Filter = "CSV|*.csv"
            SaveFileDialog1.FileName = Me.mySeason.Team_Name + "-" + Me.mySeason.Season_Name + "_Roster.csv"

            'If the file name is not an empty string open it for saving.
            If SaveFileDialog1.ShowDialog() = True Then
                'Got to write columns first
                strLine = "Jersey #,Player,Parent1,Parent2,Phone1,Phone2,Email"
                sb.AppendLine(strLine)
                For Each plyr In Me.lstPlayers
                    strLine = util.CsvField(plyr.Uniform_Number) + "," + util.CsvField(plyr.Player_Full_Name) + "," + util.CsvField(plyr.Parent1) + "," + util.CsvField(plyr.Parent2) + "," + util.CsvField(plyr.Phone1) + "," + util.CsvField(plyr.Phone2) + "," + util.CsvField(plyr.Email)
                    sb.AppendLine(strLine)
                Next
                ' Overwrites any existing file with the chosen name.
                s = My.Computer.FileSystem.OpenTextFileWriter(SaveFileDialog1.FileName, False)

                s.WriteLine(sb)
                s.Close()
                Me.notify.SuccessNotification("Wrote the file!", "Success")
            End If

        Catch ex As Exception
            Dim myError As New clsErrorHandler
            Dim sMsg As String = "wndPlayers.cmdCsvFile_Click->" + ex.Message
            Me.notify.ErrorNotification("Cannot create list.", sMsg, CStr(myError.InsertError(sMsg)), "Program Error")

        End Try
    End Sub

    ''' <summary>
    ''' Shows a time-stamped status message and styles the status bar as success or error.
    ''' </summary>
    Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)
        Try
            Me.lblActivityMsg.Content = util.AddTimeToMsg(sMsg)
            ' IIf evaluates both FindResource calls, so both styles must exist; FindResource
            ' throws when a key is missing.
            Me.statMsgs.Style = IIf(bIsSuccessMsg = True, Me.FindResource("ActivityMsgSuccess"), Me.FindResource("ActivityMsgError"))

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)

        End Try
    End Sub

    ''' <summary>
    ''' Clearing txtPlayerID is what puts the next save on the insert path in cmdSavePlayer_Click.
    ''' </summary>
    Private Sub ClearEditableFields()
        Try
            Me.txtDisplayName.Text = ""
            Me.txtFirstName.Text = ""
            Me.txtPlayerID.Text = ""
            Me.txtLastName.Text = ""
            Me.txtUniNum.Text = ""
            Me.txtParent1.Text = ""
            Me.txtParent2.Text = ""
            Me.txtPhone1.Text = ""
            Me.txtPhone2.Text = ""
            Me.txtEmail.Text = ""
            Me.txtAddress.Text = ""
            Me.txtBirthdate.Text = ""
            Me.txtComments.Text = ""

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)

        End Try
    End Sub

    ''' <summary>
    ''' Lets the caller find out, after the window closes, whether any add, update or removal path
    ''' ran.
    ''' </summary>
    Public ReadOnly Property Player_Saved() As Boolean
        Get
            Return bPlayerSaved
        End Get
    End Property


    ''' <summary>
    ''' Must be set before the window loads; the Loaded handler throws when no season has been set.
    ''' </summary>
    Public WriteOnly Property SeasonRec() As clsSeasonRec
        Set(ByVal value As clsSeasonRec)
            Me.mySeason = value
        End Set
    End Property

    Private Sub cmdAddNewPlayer_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            ' Clears the grid selection before showing PlayerWindow, so it opens for a new player
            ' rather than the selected one.
            dgPlayers.SelectedIndex = -1
            PlayerWindow.Show()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmdAddExistingPlayer_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            ExistingPlayerWindow.Show()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shows PlayerWindow with the grid selection kept, unlike cmdAddNewPlayer_Click.
    ''' </summary>
    Private Sub dgPlayers_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Try
            PlayerWindow.Show()
        Catch ex As Exception

        End Try
    End Sub
End Class
