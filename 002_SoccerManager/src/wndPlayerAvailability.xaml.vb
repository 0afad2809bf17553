' Lets the user mark which players of a season are unavailable for one game. The caller must set
' SeasonRec and GameRec before the window loads. On Loaded, the window creates its helper objects,
' fills the header labels, binds the season's players to the list box, and pre-selects those
' already recorded as unavailable. Save replaces the game's stored unavailable players with the
' current selection and reports the counts. Helper methods rethrow errors prefixed with
' "Class.Method->". The event handlers catch them, log them through clsErrorHandler and show them
' through clsNotify.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Data.SqlClient
Imports System.Collections.ObjectModel

Public Class wndPlayerAvailability
    ''' <summary>
    ''' Set only through SeasonRec, and read when the window loads.
    ''' </summary>
    Private mySeason As clsSeasonRec
    ''' <summary>
    ''' Set only through GameRec; its Game_ID keys every read, delete and insert of unavailable
    ''' players.
    ''' </summary>
    Private myGame As clsGameRec
    Private player As clsPlayers
    Private util As clsUtilityLib
    Private notify As clsNotify
    Private unavail As clsUnavailablePlayers

    Private Sub wndPlayerAvailability_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            player = New clsPlayers()
            util = New clsUtilityLib()
            notify = New clsNotify()
            unavail = New clsUnavailablePlayers()
            ' And does not short-circuit, so both null checks run. If either record is missing,
            ' the list stays empty, but the success message below is still shown.
            If (mySeason IsNot Nothing And myGame IsNot Nothing) Then
                lblTeamSeason.Content = mySeason.Team_Name & " - " & mySeason.Season_Name
                lblGameInfo.Content = "Game: " & myGame.Game_Number & " - " & myGame.Played_Against
                GetPlayersForSeason()
            End If
            DisplayMsg("Window Loaded!", True)
        Catch ex As Exception
            Dim errHndlr As New clsErrorHandler
            ' The error text has the form "Class.Method->message", and InsertError's return value
            ' is passed to the notification along with it.
            Dim sErrMsg As String = _
                System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & _
                ex.Message
            notify.ErrorNotification("Could not load window." _
                                     , sErrMsg _
                                     , errHndlr.InsertError(sErrMsg) _
                                     , "Program Error")
        End Try
    End Sub
    Private Sub GetPlayersForSeason()
        Try
            ' This empty collection is replaced by the result of GetPlayersForSeasonID.
            Dim myPlayers As New ObservableCollection(Of clsPlayerRec)
            Dim myBinding As New Binding
            ' Players load only while the list is empty, but the unavailable selection below is
            ' reapplied on every call.
            If lstPlayers.Items.Count = 0 Then
                myPlayers = player.GetPlayersForSeasonID(mySeason.Season_ID, False)
                lstPlayers.DataContext = myPlayers
                lstPlayers.DisplayMemberPath = "Player_Name"
                lstPlayers.SelectedValuePath = "Player_ID"
                ' A Binding with no Path binds ItemsSource to the DataContext itself, which is the
                ' player collection set above.
                lstPlayers.SetBinding(ListBox.ItemsSourceProperty, myBinding)
            End If
            SetUnavailablePlayers()
        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & _
                ex.Message, ex)
        End Try
    End Sub
    Private Sub SetUnavailablePlayers()
        Try
            Dim plyr As clsPlayerRec
            Dim aryAvailPlyr As New ObservableCollection(Of clsUnavailablePlayerRec)
            aryAvailPlyr = unavail.GetUnavailablePlayers(myGame.Game_ID)
            ' Each list item is treated as a clsPlayerRec. A selected item means the player is
            ' unavailable for this game.
            For Each plyr In lstPlayers.Items
                ' Matches on Player_ID, so a player recorded several times is still selected only
                ' once.
                If (From plyrs In aryAvailPlyr _
                     Where _
                        plyrs.Player_ID = plyr.Player_ID _
                    Select _
                        plyrs).Count _
                        > 0 Then
                    lstPlayers.SelectedItems.Add(plyr)
                End If
            Next
        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & _
                ex.Message, ex)
        End Try
    End Sub
    Private Sub cmdSave_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim sel As clsPlayerRec
            Dim ins As Integer = 0
            Dim del As Integer = 0
            ' All stored rows for the game are deleted first, then one row is inserted per
            ' selected player. If an insert throws partway, the deletions stand and only the
            ' earlier inserts are kept.
            del = unavail.DeleteUnavailablePlayers(myGame.Game_ID)
            For Each sel In lstPlayers.SelectedItems
                ' Only inserts that return True are counted. With 3 old rows and 2 selected
                ' players, the message reads "Deleted 3 records - Inserted 2 records."
                If (unavail.InsertUnavailablePlayer(myGame.Game_ID, sel.Player_ID)) Then
                    ins += 1
                End If
            Next
            DisplayMsg("Deleted " & del & " records - " & "Inserted " & ins & " records.", True)
        Catch ex As Exception
            Dim errHndlr As New clsErrorHandler
            Dim sErrMsg As String = _
                System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & _
                ex.Message
            notify.ErrorNotification("Could not save records." _
                                     , sErrMsg _
                                     , errHndlr.InsertError(sErrMsg) _
                                     , "Program Error")
        End Try
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs)
        Try
            Me.Close()
        Catch ex As Exception
            Dim errHndlr As New clsErrorHandler
            Dim sErrMsg As String = _
                System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & _
                ex.Message
            notify.ErrorNotification("Problem with selection." _
                                     , sErrMsg _
                                     , errHndlr.InsertError(sErrMsg) _
                                     , "Program Error")
        End Try
    End Sub
    Private Sub DisplayMsg(ByVal sMsg As String _
                            , ByVal bIsSuccessMsg As Boolean)
        Try
            lblActivityMsg.Content = util.AddTimeToMsg(sMsg)

            ' IIf evaluates both FindResource calls, so both the ActivityMsgSuccess and
            ' ActivityMsgError styles must be reachable, or FindResource throws even for the style
            ' that is not chosen.
            statMsgs.Style = CType( _
                                IIf(bIsSuccessMsg,
                                    FindResource("ActivityMsgSuccess"),
                                    FindResource("ActivityMsgError")),
                                Style)
        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & _
                System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & _
                ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Write-only property. It must be set before Loaded fires, because only the load handler reads
    ''' the value.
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
