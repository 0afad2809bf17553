' Lets the user set a game's lineup for each break and keeps a running tally of how many breaks
' each player spends in each position group. Four lineup controls, one per break, share the season
' and game records, and the break buttons switch between them. Their PlayerPositioned and
' PlayerRemoved events go through shared handlers that map the position to its group and adjust
' the tally table shown in dgPositions. SeasonRec and GameRec must be set before the window loads,
' and Save rewrites each break's stored positions.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Media

Public Class wndLineups
    Private mySeason As clsSeasonRec
    Private myGame As clsGameRec
    Private season As clsSeasons
    Private game As clsGames
    Private dtblPlayerGroups As DataTable
    Private dtblPlayerPos As DataTable
    Private util As clsUtilityLib
    ''' <summary>
    ''' Serves both as the name of the tally column that counts the breaks a player sits out and as
    ''' the group name passed to AddPlayerToGroup, so the two uses must stay the same text.
    ''' </summary>
    Private sOutText As String = "Out"
    Private bFormIsBuilt As Boolean = False
    Private notify As clsNotify
    ''' <summary>
    ''' wndLineups_Closing compares the save button's foreground against this exact brush instance
    ''' by reference. Unsaved state must therefore be marked by assigning this field, not a brush
    ''' that merely looks the same.
    ''' </summary>
    Private UnsavedRecBrush As Brush = Brushes.LightGreen

    ''' <summary>
    ''' Checks the passed-in records, labels the window and break buttons, and gives each lineup
    ''' control its break number. It then builds and fills the tally table. Any failure is logged
    ''' and shown rather than passed on.
    ''' </summary>
    Private Sub wndLineups_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Try
            Dim newGroup As New ctrlLineups
            Dim newTab As New TabItem()

            util = New clsUtilityLib
            season = New clsSeasons
            game = New clsGames
            notify = New clsNotify
            ' If either record is missing, loading stops here, before either one is used for the
            ' labels.
            If IsNothing(mySeason) = True Or IsNothing(myGame) = True Then
                Throw New Exception("Programming Error! Season or Game not passed in.")
            End If

            lblSeason.Content = mySeason.Team_Name & " - " & mySeason.Season_Name
            lblGame.Content = "Game " & myGame.Game_Number & ": " & myGame.Played_Against & " - " & myGame.GameDateStr

            cmdBreak1.Content = mySeason.Break_Name & " 1"
            cmdBreak2.Content = mySeason.Break_Name & " 2"
            cmdBreak3.Content = mySeason.Break_Name & " 3"
            cmdBreak4.Content = mySeason.Break_Name & " 4"

            CtrlLineups1.SeasonRec = mySeason
            CtrlLineups1.GameRec = myGame
            CtrlLineups1.Break_Number = 1
            ' Break 1 is the one shown at start. The other three are Hidden rather than Collapsed,
            ' so they keep their layout space.
            CtrlLineups1.Visibility = Windows.Visibility.Visible

            CtrlLineups2.SeasonRec = mySeason
            CtrlLineups2.GameRec = myGame
            CtrlLineups2.Break_Number = 2
            CtrlLineups2.Visibility = Windows.Visibility.Hidden

            CtrlLineups3.SeasonRec = mySeason
            CtrlLineups3.GameRec = myGame
            CtrlLineups3.Break_Number = 3
            CtrlLineups3.Visibility = Windows.Visibility.Hidden

            CtrlLineups4.SeasonRec = mySeason
            CtrlLineups4.GameRec = myGame
            CtrlLineups4.Break_Number = 4
            CtrlLineups4.Visibility = Windows.Visibility.Hidden

            ' With two breaks only the first two buttons show. Controls 3 and 4 stay hidden,
            ' although they are still configured above.
            If mySeason.Number_Of_Breaks = 2 Then
                cmdBreak3.Visibility = Windows.Visibility.Collapsed
                cmdBreak4.Visibility = Windows.Visibility.Collapsed
            End If

            'Build the groups datatable
            dtblPlayerGroups = BuildPlayerGroupDataTable()
            ' This must run after the table exists, because it counts into dtblPlayerGroups by
            ' matching player names.
            AddGroupOrPositionRowsForGame(True, "Group_Name")
            bFormIsBuilt = True
            DisplayMsg("Window Loaded!", True)
        Catch ex As Exception
            Dim myErr As New clsErrorHandler
            Dim sMsg As String = Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not load window.", sMsg, myErr.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Asks before closing only while the save button carries UnsavedRecBrush, and declining
    ''' cancels the close. Exceptions here are discarded, so the close goes ahead.
    ''' </summary>
    Private Sub wndLineups_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            If cmdSave.Foreground Is UnsavedRecBrush Then
                If notify.QuestionNotification("There are unsaved records on the screen. Continue?", "Continue?") = False Then
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shows the lineup of the break whose button was clicked and hides the other three.
    ''' </summary>
    Private Sub cmdBreak_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles cmdBreak1.Click, cmdBreak2.Click, cmdBreak3.Click, cmdBreak4.Click
        CtrlLineups1.Visibility = If(sender Is cmdBreak1, Windows.Visibility.Visible, Windows.Visibility.Hidden)
        CtrlLineups2.Visibility = If(sender Is cmdBreak2, Windows.Visibility.Visible, Windows.Visibility.Hidden)
        CtrlLineups3.Visibility = If(sender Is cmdBreak3, Windows.Visibility.Visible, Windows.Visibility.Hidden)
        CtrlLineups4.Visibility = If(sender Is cmdBreak4, Windows.Visibility.Visible, Windows.Visibility.Hidden)
    End Sub

    ''' <summary>
    ''' Builds the tally table: a Player_Name column, one Integer column named after each group, and
    ''' the Out column. Each player gets a row with Out preset to the season's number of breaks,
    ''' meaning they sit out every break until placed. Group cells are left unset.
    ''' </summary>
    Private Function BuildPlayerGroupDataTable() As DataTable
        Try
            Dim myDtbl As New DataTable
            Dim col As New DataColumn
            Dim row As DataRow
            Dim groups As New clsGroups
            Dim myGroups As New Collections.ObjectModel.ObservableCollection(Of clsGroupRec)
            Dim availPlayers As New Collections.ObjectModel.ObservableCollection(Of clsPlayerRec)
            Dim players As New clsPlayers
            Dim unavailableplayers As New clsUnavailablePlayers

            'Add the first column which is the player name.
            col = New DataColumn("Player_Name", GetType(String))
            myDtbl.Columns.Add(col)

            'Add a column for each group
            myGroups = groups.GetGroups(True)
            For Each g As clsGroupRec In myGroups
                col = New DataColumn(g.Group_Name, GetType(Integer))
                myDtbl.Columns.Add(col)
            Next

            'Add a column for players who are taking the lineup's "out".
            col = New DataColumn(sOutText, GetType(Integer))
            myDtbl.Columns.Add(col)

            'Add a row for each player
            availPlayers = unavailableplayers.GetAvailablePlayersForGame(mySeason.Season_ID, myGame.Game_ID, False)
            For Each p As clsPlayerRec In availPlayers
                row = myDtbl.NewRow()
                row("Player_Name") = p.Player_Name
                row(sOutText) = mySeason.Number_Of_Breaks
                myDtbl.Rows.Add(row)
            Next
            Return myDtbl
        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Seeds the tally from the game's saved positions: each saved row adds one to the player's
    ''' column named by that row's sGroupOrPositionFieldName value. With nothing saved, each player
    ''' goes through AddPlayerToGroup with the Out column, which raises Out by one and then lowers
    ''' it by one. For example, with 4 breaks Out goes 4, then 5, then 4, so the counts keep their
    ''' defaults while the grid still gets bound. When bAddToGroup is False, nothing is counted.
    ''' </summary>
    Private Sub AddGroupOrPositionRowsForGame(ByVal bAddToGroup As Boolean, ByVal sGroupOrPositionFieldName As String)
        Try
            Dim positions As New DataTable
            positions = game.GetPlayerPositionsForGameID(myGame.Game_ID)
            If positions.Rows.Count > 0 Then
                'If positions exist, count positions into the group DataTable.
                For i As Integer = 0 To positions.Rows.Count - 1
                    If bAddToGroup Then
                        AddPlayerToGroup(util.DsStrField(positions, i, "Player_Name", False, Nothing), util.DsStrField(positions, i, sGroupOrPositionFieldName, False, Nothing))
                    End If
                Next
            Else
                ' If there are no players either, AddPlayerToGroup never runs and the grid is not
                ' bound here.
                If dtblPlayerGroups.Rows.Count > 0 Then
                    'There are no rows, add the players with "out"s equal to the defaults.
                    For i As Integer = 0 To dtblPlayerGroups.Rows.Count - 1
                        If bAddToGroup Then
                            AddPlayerToGroup(util.DsStrField(dtblPlayerGroups, i, "Player_Name", False, Nothing), sOutText)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each break's control raises its own event. The four handlers pass it to one shared routine
    ''' and discard any exception it throws, so a failed lookup leaves the tally unchanged without
    ''' notice.
    ''' </summary>
    Private Sub Break1_PlayerPositioned(myPlayer As clsLineupPositionRec) Handles CtrlLineups1.PlayerPositioned
        Try
            PlayerPositioned(myPlayer)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Break2_PlayerPositioned(myPlayer As clsLineupPositionRec) Handles CtrlLineups2.PlayerPositioned
        Try
            PlayerPositioned(myPlayer)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Break3_PlayerPositioned(myPlayer As clsLineupPositionRec) Handles CtrlLineups3.PlayerPositioned
        Try
            PlayerPositioned(myPlayer)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Break4_PlayerPositioned(myPlayer As clsLineupPositionRec) Handles CtrlLineups4.PlayerPositioned
        Try
            PlayerPositioned(myPlayer)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Maps the placed position to its group through two lookups and counts one more break for the
    ''' player in that group. It then marks the screen as unsaved with the green save button and the
    ''' myMod indicator.
    ''' </summary>
    Private Sub PlayerPositioned(myPlayer As clsLineupPositionRec)
        Try
            Dim positions As New clsPositions
            Dim groups As New clsGroups
            Dim myPos As New clsPositionRec
            Dim myGroup As New clsGroupRec

            myPos = positions.GetPositionForID(myPlayer.Position_ID)
            myGroup = groups.GetGroupForID(myPos.Group_ID)
            AddPlayerToGroup(myPlayer.Player_Name, myGroup.Group_Name)
            cmdSave.Foreground = UnsavedRecBrush
            myMod.Visibility = Windows.Visibility.Visible
        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one break to the player's group count and takes one from Out, never going below zero.
    ''' Every row with a matching name is updated, so duplicate names both change. Example with 4
    ''' breaks: placing a player in the same group twice takes that group from unset to 2 and Out
    ''' from 4 to 2. The grid is rebound on every call.
    ''' </summary>
    Private Sub AddPlayerToGroup(ByVal sPlayerName As String, ByVal sGroupName As String)
        Try
            Dim i As Integer
            Dim preVal As Integer = 0
            Dim defaultOutsVal As Integer = 0
            For i = 0 To dtblPlayerGroups.Rows.Count - 1
                If util.DsStrField(dtblPlayerGroups, i, "Player_Name", False, Nothing) = sPlayerName Then
                    ' 0 is passed as the fallback value for a group cell that has not been counted
                    ' yet.
                    preVal = util.DsIntField(dtblPlayerGroups, i, sGroupName, 0)
                    preVal = preVal + 1
                    dtblPlayerGroups.Rows(i)(sGroupName) = preVal
                    ' Clamped at zero, so placing a player in more breaks than the season has
                    ' cannot push Out negative.
                    defaultOutsVal = util.DsIntField(dtblPlayerGroups, i, sOutText, mySeason.Number_Of_Breaks)
                    If defaultOutsVal > 0 Then
                        defaultOutsVal = defaultOutsVal - 1
                    End If
                    dtblPlayerGroups.Rows(i)(sOutText) = defaultOutsVal
                End If
            Next

            ' A Binding with no path uses the DataContext itself as its source, so ItemsSource
            ' becomes the tally table.
            Dim myBinding As New Binding()
            dgPositions.DataContext = dtblPlayerGroups
            dgPositions.SetBinding(DataGrid.ItemsSourceProperty, myBinding)
        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub Break1_PlayerRemoved(myPlayer As clsLineupPositionRec) Handles CtrlLineups1.PlayerRemoved
        Try
            PlayerRemoved(myPlayer)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Break2_PlayerRemoved(myPlayer As clsLineupPositionRec) Handles CtrlLineups2.PlayerRemoved
        Try
            PlayerRemoved(myPlayer)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Break3_PlayerRemoved(myPlayer As clsLineupPositionRec) Handles CtrlLineups3.PlayerRemoved
        Try
            PlayerRemoved(myPlayer)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Break4_PlayerRemoved(myPlayer As clsLineupPositionRec) Handles CtrlLineups4.PlayerRemoved
        Try
            PlayerRemoved(myPlayer)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Does the reverse of PlayerPositioned. The same position-to-group lookup runs, then one break
    ''' is taken back from that group and returned to Out. It also marks the screen as unsaved.
    ''' </summary>
    Private Sub PlayerRemoved(myPlayer As clsLineupPositionRec)
        Try
            Dim positions As New clsPositions
            Dim groups As New clsGroups
            Dim myPos As New clsPositionRec
            Dim myGroup As New clsGroupRec

            myPos = positions.GetPositionForID(myPlayer.Position_ID)
            myGroup = groups.GetGroupForID(myPos.Group_ID)
            RemovePlayerFromGroup(myPlayer.Player_Name, myGroup.Group_Name)
            cmdSave.Foreground = UnsavedRecBrush
            myMod.Visibility = Windows.Visibility.Visible
        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The group count stops at zero and Out stops at the season's number of breaks, so removals
    ''' keep both values within 0 to Number_Of_Breaks. Example with 4 breaks: a player with a group
    ''' count of 2 and Out of 2 becomes 1 and 3. Unlike AddPlayerToGroup, this method does not
    ''' rebind the grid.
    ''' </summary>
    Private Sub RemovePlayerFromGroup(ByVal sPlayerName As String, ByVal sGroupName As String)
        Try
            Dim i As Integer
            Dim preVal As Integer = 0
            Dim defaultOutsVal As Integer = 0
            For i = 0 To dtblPlayerGroups.Rows.Count - 1
                If util.DsStrField(dtblPlayerGroups, i, "Player_Name", False, Nothing) = sPlayerName Then
                    preVal = util.DsIntField(dtblPlayerGroups, i, sGroupName, 0)
                    If preVal > 0 Then
                        preVal = preVal - 1
                    End If
                    dtblPlayerGroups.Rows(i)(sGroupName) = preVal
                    defaultOutsVal = util.DsIntField(dtblPlayerGroups, i, sOutText, mySeason.Number_Of_Breaks)
                    If defaultOutsVal < mySeason.Number_Of_Breaks Then
                        defaultOutsVal = defaultOutsVal + 1
                    End If
                    dtblPlayerGroups.Rows(i)(sOutText) = defaultOutsVal
                End If
            Next
        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes breaks 1 and 2 always, and breaks 3 and 4 only when the season has more than two
    ''' breaks. It then clears the unsaved markers. If one break throws, the breaks already written
    ''' stay written and the markers stay set, because the reset lines are skipped.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            SavePositionsForBreak(CtrlLineups1.LineupPositions, 1)
            SavePositionsForBreak(CtrlLineups2.LineupPositions, 2)
            If mySeason.Number_Of_Breaks > 2 Then
                SavePositionsForBreak(CtrlLineups3.LineupPositions, 3)
                SavePositionsForBreak(CtrlLineups4.LineupPositions, 4)
            End If

            cmdSave.Foreground = Brushes.White
            myMod.Visibility = Windows.Visibility.Collapsed
            DisplayMsg("Positions Saved!", True)
        Catch ex As Exception
            Dim myErr As New clsErrorHandler
            Dim sMsg As String = Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not save positions.", sMsg, myErr.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the stored positions for one game and break. The existing rows are deleted first,
    ''' then one row is added for each entry flagged Player_Positioned. An empty list, or one with
    ''' nothing positioned, leaves that break with no stored positions.
    ''' </summary>
    Private Sub SavePositionsForBreak(ByVal lstPlayerPositions As Collections.ObjectModel.ObservableCollection(Of clsLineupPositionRec), ByVal iBreakNum As Integer)
        Try
            Dim playerPositions As New clsPlayerPositions
            Dim myPositions As New clsPlayerPositionsRec

            playerPositions.DeletePlayerPositionsForGameAndBreak(myGame.Game_ID, iBreakNum)

            For Each p As clsLineupPositionRec In lstPlayerPositions
                If p.Player_Positioned = True Then
                    myPositions = New clsPlayerPositionsRec
                    myPositions.Break_Number = iBreakNum
                    myPositions.Game_ID = myGame.Game_ID
                    myPositions.Player_ID = p.Player_ID
                    myPositions.Position_ID = p.Position_ID
                    playerPositions.AddPlayerPosition(myPositions)

                End If
            Next
        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows a timestamped status message and switches the status bar style to match. IIf evaluates
    ''' both FindResource calls, so both styles must resolve or the call throws, even for the style
    ''' that is not chosen.
    ''' </summary>
    Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)
        Try
            Me.lblActivityMsg.Content = util.AddTimeToMsg(sMsg)
            Me.statMsgs.Style = IIf(bIsSuccessMsg, Me.FindResource("ActivityMsgSuccess"), Me.FindResource("ActivityMsgError")) 'Either normal or error color
        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the print window without waiting for it and passes it only the game record.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim myPrintWnd As New wndPrintLineups
            myPrintWnd.GameRec = myGame
            myPrintWnd.Show()
        Catch ex As Exception
            Dim myErr As New clsErrorHandler
            Dim sMsg As String = Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not open print window.", sMsg, myErr.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Must be set before the window loads, like GameRec, because the Loaded handler stops without
    ''' it.
    ''' </summary>
    Public WriteOnly Property SeasonRec() As clsSeasonRec
        Set(value As clsSeasonRec)
            mySeason = value
        End Set
    End Property

    Public WriteOnly Property GameRec() As clsGameRec
        Set(value As clsGameRec)
            myGame = value
        End Set
    End Property
End Class
