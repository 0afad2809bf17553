' Shows a read-only lineup for one break of a game. Saved players appear as names in numbered grid
' blocks, and everyone else appears in an out-players list. The caller sets SeasonRec, GameRec and
' Break_Number before the control loads. On Loaded, lstLineupPositions is filled with the players
' available for the game, and saved positions for the break are then applied to it. Both displays
' are drawn from that same list, which every private method reads or updates.
Imports System.Collections.ObjectModel
Imports System.Data
Imports System.Windows.Controls
Imports System.Windows.Data

Public Class ctrlPrintLineup
    Private mySeason As clsSeasonRec
    Private myGame As clsGameRec
    Private player As clsPlayers
    Private lstLineupPositions As New ObservableCollection(Of clsLineupPositionRec)
    Private hashScheme As Hashtable
    Private hashPlayerPositions As Hashtable
    Private util As clsUtilityLib
    Private notify As clsNotify
    Private schemes As clsSchemes
    ''' <summary>
    ''' Stays -1 until Break_Number is set, and that value would then appear in the label and be
    ''' used in the lineup query.
    ''' </summary>
    Private iBreakNum As Integer = -1
    Sub New()

        InitializeComponent()
    End Sub

    Private Sub ctrlPrintLineup_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Try
            util = New clsUtilityLib
            schemes = New clsSchemes
            player = New clsPlayers
            notify = New clsNotify

            ' Any exception here or in the loaders below ends up in the message box in the Catch.
            If mySeason Is Nothing Or myGame Is Nothing Then Throw New Exception("Programming Error! Season or Game not passed in.")

            ' For example, with Number_Of_Breaks = 2 and break 1 the label reads "Half 1", while
            ' any other break count gives "Quarter 1".
            lblBreakNum.Content = IIf(mySeason.Number_Of_Breaks = 2, "Half ", "Quarter ") & iBreakNum
            ' Players must be loaded first, because GetExistingLineup finds each saved player by
            ' Player_ID in lstLineupPositions.
            GetPlayersForSeason()
            GetExistingLineup()

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub GetPlayersForSeason()
        Try
            Dim oColl As New ObservableCollection(Of clsPlayerRec)
            Dim myLineupPos As clsLineupPositionRec
            Dim myBinding As New Binding
            Dim myUnavailableCls As clsUnavailablePlayers

            myUnavailableCls = New clsUnavailablePlayers
            ' Each available player is wrapped in a clsLineupPositionRec and starts unplaced until
            ' GetExistingLineup marks it.
            oColl = myUnavailableCls.GetAvailablePlayersForGame(mySeason.Season_ID, myGame.Game_ID, False)

            For Each player As clsPlayerRec In oColl

                myLineupPos = New clsLineupPositionRec(player)
                lstLineupPositions.Add(myLineupPos)

            Next

        Catch ex As Exception
            ' Prefixes the message with class and method name so the message box shows the call
            ' path.
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub GetExistingLineup(Optional bReset As Boolean = False)
        Try
            Dim myPositionCls As clsPositions
            Dim myPlayerPositionsCls As clsPlayerPositions
            Dim oColl As ObservableCollection(Of clsPlayerPositionsRec)
            Dim myPosition As clsPositionRec

            myPlayerPositionsCls = New clsPlayerPositions
            myPositionCls = New clsPositions
            myPosition = New clsPositionRec

            oColl = myPlayerPositionsCls.GetPlayerPositionsForGameAndBreak(myGame.Game_ID, iBreakNum)
            If oColl.Count > 0 Then
                myPosition = myPositionCls.GetPositionForID(oColl(0).Position_ID)

                For Each myPlayerPositionRec As clsPlayerPositionsRec In oColl

                    ' Takes the first list entry with a matching Player_ID. If a saved player is
                    ' not among the available players, indexing the empty result throws, and the
                    ' message box reports it.
                    lstLineupPositions.Where(Function(myRec) myRec.Player_ID = myPlayerPositionRec.Player_ID).Select(Function(myRec) myRec)(0).Position_ID = myPlayerPositionRec.Position_ID
                    lstLineupPositions.Where(Function(myRec) myRec.Player_ID = myPlayerPositionRec.Player_ID).Select(Function(myRec) myRec)(0).Player_Positioned = True

                Next

            End If

            ' Both displays run even when no lineup is saved, in which case every player lands in
            ' the out list.
            DisplayPositionsOnGrid()
            DisplayOutPlayers()

        Catch ex As Exception
            Throw New Exception("ctrlLineups.GetExistingLineup->" & ex.Message, ex)

        End Try

    End Sub

    Private Sub DisplayPositionsOnGrid()

        Try
            Dim myPositionCls As New clsPositions
            Dim myLabel As New Label
            Dim myGrid As New Grid

            Dim i As Integer = 0
            Dim myPosition As New clsPositionRec

            For Each myRec As clsLineupPositionRec In lstLineupPositions
                If myRec.Player_Positioned = True Then

                    myPosition = myPositionCls.GetPositionForID(myRec.Position_ID)
                    'now set each player in the correct position based on ID
                    myGrid = Me.MainGrid.FindName("grd" & myPosition.Block_Num)
                    myLabel = Me.MainGrid.FindName("lblDrop" & myPosition.Block_Num)
                    ' Turning off drop on the block keeps another player from being dropped onto
                    ' an occupied spot.
                    myGrid.AllowDrop = False
                    myLabel.Visibility = Windows.Visibility.Visible
                    myLabel.Content = myRec.Player_Name

                End If
            Next

        Catch ex As Exception
            Throw New Exception("ctrlLineups.DisplayPositionsOnGrid->" & ex.Message, ex)

        End Try

    End Sub

    Private Sub DisplayOutPlayers()

        Try
            Dim myBinding As New Binding
            ' The query is deferred, so it filters lstLineupPositions again whenever the list box
            ' enumerates it.
            Dim myLineupPos = From myRec In lstLineupPositions Where myRec.Player_Positioned = False Select myRec

            lstOutPlayers.DataContext = myLineupPos
            lstOutPlayers.DisplayMemberPath = "Player_Name"
            lstOutPlayers.SelectedValuePath = "Player_ID"
            ' A Binding with no path binds ItemsSource to the DataContext, so the list shows the
            ' query's unplaced players by Player_Name, with Player_ID as the selected value.
            lstOutPlayers.SetBinding(ListBox.ItemsSourceProperty, myBinding)


        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Must be assigned before Loaded, or the load check raises the programming-error message.
    ''' </summary>
    Public WriteOnly Property SeasonRec As clsSeasonRec
        Set(value As clsSeasonRec)
            mySeason = value
        End Set
    End Property

    Public WriteOnly Property GameRec As clsGameRec
        Set(value As clsGameRec)
            myGame = value
        End Set
    End Property

    ''' <summary>
    ''' Read only during Loaded, so changing it after the control has loaded does not refresh the
    ''' display.
    ''' </summary>
    Public Property Break_Number As Integer
        Get
            Return iBreakNum

        End Get
        Set(value As Integer)
            iBreakNum = value
        End Set
    End Property

End Class
