' Shows, for one season, how many times each player was placed in each position group and how many
' breaks they sat out. On load the window works out the season's total break count, builds a table
' with one row per season player, one column per group and an "Out" column, then walks the
' season's recorded positions. For each position it adds one to the player's group cell and takes
' one off their Out count. The finished DataTable is bound to dgPositions, and SeasonRec must be
' set before the window loads because every step reads mySeason.
Imports System.Data
Imports System.Collections.ObjectModel
Imports System.Windows.Controls

Public Class wndSeasonPositionCount

    Private mySeason As clsSeasonRec
    Private season As clsSeasons
    Private dtblPlayerGroups As DataTable
    Private util As clsUtilityLib
    ''' <summary>
    ''' Header of the column holding breaks a player was not placed, also used as that column's key
    ''' when counts are updated.
    ''' </summary>
    Private sOutText As String = "Out"
    ''' <summary>
    ''' Total breaks in the season; every player's Out count starts at this value.
    ''' </summary>
    Private iBreakCnt As Integer = 1
    Private notify As clsNotify
    Private playerpos As clsPlayerPositions
    Private game As clsGames

    Private Sub wndSeasonPositionCount_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try


            season = New clsSeasons
            notify = New clsNotify
            playerpos = New clsPlayerPositions
            util = New clsUtilityLib
            game = New clsGames

            ' mySeason must already be set through SeasonRec, otherwise this throws and the catch
            ' below reports it.
            lblSeason.Content = mySeason.Team_Name + " - " + mySeason.Season_Name
            ' Must run before the table is built, since each row's Out cell is seeded from
            ' iBreakCnt.
            Call GetBreakCount()

            dtblPlayerGroups = BuildPlayerGroupDataTable()
            ShowPositions()

        Catch ex As Exception
            Dim eh As New clsErrorHandler
            Dim sMessage As String
            Dim sReference As String

            sMessage = ex.Message
            sReference = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + sMessage
            Call notify.ErrorNotification("Error retrieving position counts.", sReference, CStr(eh.InsertError(sReference)), "Program Error")
        End Try
    End Sub

    Private Sub GetBreakCount()
        Try
            Dim colGames As New ObservableCollection(Of clsGameRec)
            Dim iNumGames As Integer = 1

            colGames = game.GetGamesForSeason(mySeason.Season_ID)

            iNumGames = colGames.Count
            ' A season with no games is counted as one game, so Out still shows one game's breaks:
            ' 0 games and 4 breaks gives 4, while 10 games gives 40.
            If iNumGames = 0 Then
                iNumGames = 1
            End If

            iBreakCnt = iNumGames * mySeason.Number_Of_Breaks

        Catch ex As Exception
            Throw New Exception("frmSeasonPositionCount.GetBreakCount->" + ex.Message, ex)
        End Try
    End Sub

    Private Function BuildPlayerGroupDataTable() As DataTable
        Try
            Dim dt As New DataTable
            Dim col As New DataColumn
            Dim row As DataRow
            Dim groups As New clsGroups
            Dim colGroups As New ObservableCollection(Of clsGroupRec)
            Dim colPlayers As New ObservableCollection(Of clsPlayerRec)
            Dim players As New clsPlayers

            col = New DataColumn("Player_Name", GetType(System.String))
            dt.Columns.Add(col)

            colGroups = groups.GetGroups(True)

            For Each group As clsGroupRec In colGroups
                ' Group cells start as DBNull and are only filled once a position is counted;
                ' AddPlayerToGroup reads them with a default of 0.
                col = New DataColumn(group.Group_Name, GetType(System.Int32))
                dt.Columns.Add(col)
            Next

            col = New DataColumn(sOutText, GetType(System.Int32))
            dt.Columns.Add(col)

            colPlayers = players.GetPlayersForSeasonID(mySeason.Season_ID, False)

            ' Players are later matched by name, so two players with the same name share every
            ' increment.
            For Each player As clsPlayerRec In colPlayers
                row = dt.NewRow
                row("Player_Name") = player.Player_Name
                row(sOutText) = iBreakCnt

                dt.Rows.Add(row)
            Next

            Return dt

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try
    End Function

    Private Sub ShowPositions()

        Try
            Dim dtbl As New DataTable
            dtbl = playerpos.GetPlayerPositionsForSeasonID(mySeason.Season_ID)

            Dim i As Int32
            Dim binding As System.Windows.Data.Binding

            ' Each row here is one placement of a player into a group for some break.
            For i = 0 To dtbl.Rows.Count - 1
                AddPlayerToGroup(util.DsStrField(dtbl, i, "Player_Name"), util.DsStrField(dtbl, i, "Group_Name"))
            Next

            binding = New System.Windows.Data.Binding
            dgPositions.DataContext = dtblPlayerGroups
            ' A Binding with no path binds ItemsSource to the DataContext itself, which is the
            ' DataTable.
            dgPositions.SetBinding(ItemsControl.ItemsSourceProperty, binding)

        Catch ex As Exception
            Throw New Exception("frmSeasonPositionCount.ShowPositions->" + ex.Message, ex)
        End Try

    End Sub

    Private Sub AddPlayerToGroup(ByVal sPlayerName As String, ByVal sGroupName As String)

        Try
            Dim i As Int32
            Dim cnt As Integer = 0
            Dim outcnt As Integer = 0
            Dim binding As System.Windows.Data.Binding

            ' Every row whose name matches is updated; a name with no row leaves the table
            ' unchanged.
            For i = 0 To dtblPlayerGroups.Rows.Count - 1
                If util.DsStrField(dtblPlayerGroups, i, "Player_Name") = sPlayerName Then
                    cnt = util.DsIntField(dtblPlayerGroups, i, sGroupName, 0)
                    cnt += 1
                    dtblPlayerGroups.Rows(i)(sGroupName) = cnt

                    ' An empty Out cell counts as iBreakCnt, and the count stops at zero: with 40
                    ' breaks and 3 placements Out ends at 37.
                    outcnt = util.DsIntField(dtblPlayerGroups, i, sOutText, iBreakCnt)
                    If outcnt > 0 Then
                        outcnt -= 1
                    End If
                    dtblPlayerGroups.Rows(i)(sOutText) = outcnt
                End If
            Next

            binding = New System.Windows.Data.Binding
            dgPositions.DataContext = dtblPlayerGroups
            dgPositions.SetBinding(ItemsControl.ItemsSourceProperty, binding)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Set the seasonrec object used to populate the form.
    ''' </summary>
    Public WriteOnly Property SeasonRec() As clsSeasonRec
        Set(ByVal msg As clsSeasonRec)
            ' Only stored here; it is read when the window's Loaded event fires.
            mySeason = msg
        End Set
    End Property

End Class
