' Builds a report window listing every game a team has played across its seasons, with win, loss
' and tie totals and streaks. The caller sets TeamRec before the window loads. On load the
' season-type list is filled, and changing its selection (or having no selection on load) calls
' CreateRpt, which gathers games for the matching seasons into lstGameRecs. BindData then filters
' that collection by the search box, walks it oldest first to count results and drive GetStreak,
' and binds it newest first to the grid. Inner methods wrap and rethrow errors with a Class.Method
' prefix, while event handlers log them and show a notification.
Imports System.Collections.ObjectModel

Public Class wndRptAllGames

#Region "Private Members"

    'Common class members
    Private notify As clsNotify
    ''' <summary>
    ''' Only set through the write-only TeamRec property; the Loaded handler throws while it is
    ''' still Nothing, so the caller must assign it before the window loads.
    ''' </summary>
    Private myTeam As clsTeamRec
    'Windows class members
    Dim games As clsGames
    Dim bWindowLoaded As Boolean = False

    'Streak counters
    Dim iWonStreak As Integer = 0
    ''' <summary>
    ''' Current runs count consecutive results up to the last game passed to GetStreak, while the
    ''' Longest values only take a run once it ends. BindData folds the still-open runs in after its
    ''' loop.
    ''' </summary>
    Dim iLostStreak As Integer = 0
    Dim iLongestWonStreak As Integer = 0
    Dim iLongestLostStreak As Integer = 0
    Dim iUnbeatenStreak As Integer = 0
    Dim iLongestUnbeatenStreak As Integer = 0
    ''' <summary>
    ''' Unfiltered rows for the selected season types. CreateRpt replaces it with a new collection
    ''' each time, and the search box filters from it without querying again.
    ''' </summary>
    Private lstGameRecs As New ObservableCollection(Of clsAllGamesRec)

    'won/lost type
    Private Enum WonLostType
        ''' <summary>
        ''' Only used to tell GetStreak which counters to advance and which runs to close.
        ''' </summary>
        Won = 0
        Lost = 1
        Tied = 2
    End Enum

#End Region

#Region "Form Level Events"

    ''' <summary>
    ''' notify is created first so the catch block below can report any later failure, including a
    ''' missing team.
    ''' </summary>
    Private Sub wndRptAllGames_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Try
            'Create new notify class
            notify = New clsNotify

            'Create games object
            games = New clsGames

            'Check for the team passed in
            If myTeam Is Nothing Then
                ' Checked before any control is filled, because every later step reads
                ' myTeam.Team_ID or Team_Name.
                Throw New System.Exception("Programming Error! No Team passed in to window.")
            End If

            'Set the teams name on the window
            Me.lblTeam.Content = myTeam.Team_Name

            'Load the types of seasons for the team
            Call LoadSeasonTypes()
            ' Selecting the types builds the report; a team whose seasons have no type selects none.
            If Me.lstSeasonTypes.SelectedItems.Count = 0 Then Call CreateRpt()

            'Set a boolean used for relaoding the report
            bWindowLoaded = True

        Catch ex As Exception
            Dim myHandler As New clsErrorHandler
            ' With wrapped inner errors, the text reads like
            ' wndRptAllGames.wndRptAllGames_Loaded->wndRptAllGames.CreateRpt->wndRptAllGames.BindData->message,
            ' since each inner method puts its own prefix into ex.Message. The same string is
            ' logged through InsertError and shown in the notification.
            Dim myStackTrace As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & _
                                                   "." & _
                                                   Reflection.MethodBase.GetCurrentMethod().Name & _
                                                   "->" & _
                                                   ex.Message
            notify.ErrorNotification("Could not load window.", myStackTrace, myHandler.InsertError(myStackTrace), "Program Error")
        End Try

    End Sub

#End Region

#Region "Methods"

    'Load the types of season for the team
    Private Sub LoadSeasonTypes()
        Try
            Dim myLineupUtilLib As New clsLineupUtilLib
            With myLineupUtilLib
                ' The list is filled from the team ID, so myTeam must already be set when this
                ' runs.
                .FillSeasonTypesListBox(Me.lstSeasonTypes, Me.myTeam.Team_ID, True)
            End With
        Catch ex As Exception
            ' The original exception is kept as the inner exception, and the Class.Method prefix
            ' is added to the message for the handler's trace.
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & _
                                    "." & _
                                    Reflection.MethodBase.GetCurrentMethod().Name & _
                                    "->" & _
                                    ex.Message, ex)
        End Try
    End Sub

    'Create the report
    Private Sub CreateRpt()
        Try
            'Create the seasons object that will hold all of the seasons
            Dim mySeasons As New clsSeasons
            Dim lstSeasons As New ObservableCollection(Of clsSeasonRec)

            'Create a binding object that will be used to bind the grid to a collection
            'of seasons
            Dim myBinding As New System.Windows.Data.Binding

            'Create a list object that will be used for grabbing games from the seasons
            'only for the season types selected and for thoses grabbed create a collection
            'of game objects
            Dim myGameIDList As New List(Of Integer)
            Dim lstGames As New ObservableCollection(Of clsGameRec)
            Dim myAllGamesRec As New clsAllGamesRec
            Dim myGame As New clsGameRec

            'Counter to show all games that were played against the season
            Dim iTotalGames As Integer = 0
            Dim iWonGames As Integer = 0
            Dim iLostGames As Integer = 0
            Dim iTiedGames As Integer = 0

            'Clear the list of game records
            Me.lstGameRecs = New ObservableCollection(Of clsAllGamesRec)

            'Get a list of seasons for the the team only for the types that have been selected
            If Me.lstSeasonTypes.SelectedItems.Count > 0 Then

                'Load list of IDs
                For Each mySeasonTypeRec As clsSeasonTypeRec In Me.lstSeasonTypes.SelectedItems
                    ' Despite its name, myGameIDList collects season type IDs, which restrict the
                    ' seasons GetSeasonsForTeam returns.
                    myGameIDList.Add(mySeasonTypeRec.Season_Type_ID)
                Next

                lstSeasons = mySeasons.GetSeasonsForTeam(Me.myTeam.Team_ID, myGameIDList, False)
            Else
                ' With no type selected, Nothing is passed instead of an ID list, and the choice
                ' of seasons is left to GetSeasonsForTeam.
                lstSeasons = mySeasons.GetSeasonsForTeam(Me.myTeam.Team_ID, Nothing, False)
            End If

            'Cycle through the list of seasons and create the main game record that will be bound to the
            'datagrid control
            For Each mySeasonRec As clsSeasonRec In lstSeasons

                'Get the games that are tied to the season
                lstGames = Me.games.GetGamesForSeason(mySeasonRec.Season_ID)

                'Go through the list of games for the season
                For Each myGameRec As clsGameRec In lstGames

                    'Create the record
                    myAllGamesRec = New clsAllGamesRec
                    ' A fresh record is made for each game, so each grid row is its own object.
                    ' Copy is handed only the game record, so the season name comes from the
                    ' enclosing season loop.
                    myAllGamesRec.Season_Name = mySeasonRec.Season_Name
                    myAllGamesRec.Copy(myGameRec)
                    'Add record to the list of game records
                    lstGameRecs.Add(myAllGamesRec)
                Next
            Next

            'Bind the collection to the datagrid
            Call Me.BindData(lstGameRecs)

        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & _
                        "." & _
                        Reflection.MethodBase.GetCurrentMethod().Name & _
                        "->" & _
                        ex.Message, ex)
        End Try
    End Sub
    'Bind the datagrid
    Private Sub BindData(ByVal lstGameRecs As ObservableCollection(Of clsAllGamesRec))
        Try
            ' Totals are local and recounted on every call, but the streak fields live on the
            ' window, which is why ResetStreaks runs first.
            Dim iAllGames As Integer = 0
            Dim iWonGames As Integer = 0
            Dim iLostGames As Integer = 0
            Dim iTiedGames As Integer = 0
            ' A Binding with no path or source binds ItemsSource to the grid's own DataContext,
            ' which is the reversed sequence assigned just before SetBinding.
            Dim myBinding As New System.Windows.Data.Binding

            ' Without this reset, longest-streak values from an earlier search or season-type
            ' selection would carry into the new count.
            Call Me.ResetStreaks()

            ' Upper-casing both sides makes the opponent match case-insensitive. An empty search
            ' box matches every row, because every string contains the empty string. Ascending
            ' Game_Date order is needed because streaks are only meaningful when walked in the
            ' order the games were played.
            Dim lstFiltered As IOrderedEnumerable(Of clsAllGamesRec) = From myList In lstGameRecs _
                                                                  Where myList.Played_Against.ToUpper.Contains(Me.txtSearch.Text.ToUpper) _
                                                                  Select myList _
                                                                 Order By myList.Game_Date

            ' The query is lazy, so it is evaluated here and again by Reverse below.
            For Each gameRec As clsAllGamesRec In lstFiltered
                ' Goals decide the result: 3-1 counts as a win, 1-3 as a loss and 2-2 as a tie.
                ' Every game advances exactly one of the three totals, so won plus lost plus tied
                ' equals iAllGames.
                If gameRec.Our_Goals > gameRec.Their_Goals Then
                    iWonGames += 1
                    Call GetStreak(WonLostType.Won)
                ElseIf gameRec.Our_Goals < gameRec.Their_Goals Then
                    iLostGames += 1
                    Call GetStreak(WonLostType.Lost)
                Else
                    iTiedGames += 1
                    Call GetStreak(WonLostType.Tied)
                End If

                iAllGames += 1
            Next

            ' Reverse shows the newest game first, while the counting above ran oldest first.
            dgGames.DataContext = lstFiltered.Reverse

            'Bind the grid
            Me.dgGames.SetBinding(System.Windows.Controls.DataGrid.ItemsSourceProperty, myBinding)

            'Set the corresponding label values with the everything on the grid
            Me.txtTotalGames.Text = iAllGames
            ' The integer counts reach Text through Visual Basic's implicit conversion to String.
            Me.txtWon.Text = iWonGames
            Me.txtLost.Text = iLostGames
            Me.txtTied.Text = iTiedGames

            ' GetStreak records a longest value only when a run is broken, so the run still open
            ' at the last game is compared here. For example, W, W, W ends with iWonStreak 3 and
            ' iLongestWonStreak 0, and this line lifts it to 3.
            iLongestUnbeatenStreak = IIf(iUnbeatenStreak > iLongestUnbeatenStreak, iUnbeatenStreak, iLongestUnbeatenStreak)
            iLongestWonStreak = IIf(iWonStreak > iLongestWonStreak, iWonStreak, iLongestWonStreak)
            iLongestLostStreak = IIf(iLostStreak > iLongestLostStreak, iLostStreak, iLongestLostStreak)


            Me.txtLongUnbeaten.Text = iLongestUnbeatenStreak
            Me.txtLongWon.Text = iLongestWonStreak
            Me.txtLongLost.Text = iLongestLostStreak

            ' The won streak never exceeds the unbeaten streak, so a larger unbeaten streak means
            ' a tie falls inside the current run. W, T, W leaves won 1 and unbeaten 3, giving
            ' "Unbeaten 3 Games". W, W leaves both at 2 and falls through to "Won 2 Games". After
            ' a loss, both are 0 and the lost count is shown. With no rows, all are 0 and the
            ' result is "No Streak".
            If iUnbeatenStreak > iWonStreak Then
                Me.txtCurrentStreak.Text = "Unbeaten " & iUnbeatenStreak & " Games"
            ElseIf iLostStreak <> 0 Then
                Me.txtCurrentStreak.Text = "Lost " & iLostStreak & " Games"
            ElseIf iWonStreak <> 0 Then
                Me.txtCurrentStreak.Text = "Won " & iWonStreak & " Games"
            Else
                Me.txtCurrentStreak.Text = "No Streak"
            End If

        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & _
            "." & _
            Reflection.MethodBase.GetCurrentMethod().Name & _
            "->" & _
            ex.Message, ex)
        End Try
    End Sub

    'Streak calculator
    Private Sub GetStreak(ByVal myWonLost As WonLostType)
        Try
            ' Each result extends the runs it belongs to and closes the others, first saving a
            ' closed run as the longest if it beats the old value. A win extends won and unbeaten,
            ' a tie extends only unbeaten, and a loss extends only lost, so the won and lost
            ' streaks are never both nonzero.
            Select Case myWonLost
                Case WonLostType.Won
                    iWonStreak += 1
                    iUnbeatenStreak += 1
                    If iLostStreak <> 0 Then
                        If iLostStreak > iLongestLostStreak Then
                            iLongestLostStreak = iLostStreak
                        End If
                        iLostStreak = 0
                    End If
                Case WonLostType.Tied
                    ' A tie keeps the unbeaten run going but ends both a winning and a losing run.
                    iUnbeatenStreak += 1
                    If iWonStreak <> 0 Then
                        If iWonStreak > iLongestWonStreak Then
                            iLongestWonStreak = iWonStreak
                        End If
                        iWonStreak = 0
                    End If
                    If iLostStreak <> 0 Then
                        If iLostStreak > iLongestLostStreak Then
                            iLongestLostStreak = iLostStreak
                        End If
                        iLostStreak = 0
                    End If
                Case WonLostType.Lost
                    iLostStreak += 1
                    If iWonStreak <> 0 Then
                        If iWonStreak > iLongestWonStreak Then
                            iLongestWonStreak = iWonStreak
                        End If
                        iWonStreak = 0
                    End If
                    ' A loss is the only result that ends the unbeaten run.
                    If iUnbeatenStreak <> 0 Then
                        If iUnbeatenStreak > iLongestUnbeatenStreak Then
                            iLongestUnbeatenStreak = iUnbeatenStreak
                        End If
                        iUnbeatenStreak = 0
                    End If
            End Select
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & _
            "." & _
            Reflection.MethodBase.GetCurrentMethod().Name & _
            "->" & _
            ex.Message, ex)
        End Try
    End Sub

    Private Sub ResetStreaks()
        Try
            ' Current and longest values are cleared alike, because BindData recomputes all of
            ' them from the filtered rows.
            iWonStreak = 0
            iLostStreak = 0
            iLongestWonStreak = 0
            iLongestLostStreak = 0
            iUnbeatenStreak = 0
            iLongestUnbeatenStreak = 0
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & _
            "." & _
            Reflection.MethodBase.GetCurrentMethod().Name & _
            "->" & _
            ex.Message, ex)
        End Try
    End Sub

    'Reload list of games when season types are selected
    Private Sub lstSeasonTypes_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        ' Each selection change rebuilds lstGameRecs from the season and game queries, so the
        ' search box then filters the new set.
        Try
            'Reload the games
            Call CreateRpt()
        Catch ex As Exception
            Dim myHandler As New clsErrorHandler
            Dim myStackTrace As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & _
                                                   "." & _
                                                   Reflection.MethodBase.GetCurrentMethod().Name & _
                                                   "->" & _
                                                   ex.Message
            notify.ErrorNotification("Could not load games.", myStackTrace, myHandler.InsertError(myStackTrace), "Program Error")
        End Try
    End Sub

    'Game details
    Private Sub cmdGameDetails_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Try
            ' SelectedItem is passed as it is, so the popup receives the clsAllGamesRec row bound
            ' to the grid.
            Me.myGameDetail.GameRec = Me.dgGames.SelectedItem
            Me.myGameDetail.OpenPopup()
        Catch ex As Exception
            Dim myHandler As New clsErrorHandler
            Dim myStackTrace As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & _
                                                   "." & _
                                                   Reflection.MethodBase.GetCurrentMethod().Name & _
                                                   "->" & _
                                                   ex.Message
            notify.ErrorNotification("Could not open game details.", myStackTrace, myHandler.InsertError(myStackTrace), "Program Error")
        End Try
    End Sub

    Private Sub dgGames_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles dgGames.SelectionChanged
        ' The popup only follows the grid selection while it is already open; selecting a row
        ' never opens it.
        Try
            'Check if the game detail popup is open
            If Me.myGameDetail.GameDetailPopup.IsOpen = True Then
                'Refresh the popup with the selected game
                Call Me.OpenGameDetailPopup()
            End If
        Catch ex As Exception
            Dim myHandler As New clsErrorHandler
            Dim myStackTrace As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & _
                                                   "." & _
                                                   Reflection.MethodBase.GetCurrentMethod().Name & _
                                                   "->" & _
                                                   ex.Message
            notify.ErrorNotification("Could not open game detail.", myStackTrace, myHandler.InsertError(myStackTrace), "Program Error")
        End Try
    End Sub

    Private Sub OpenGameDetailPopup()
        Try
            ' The same steps as cmdGameDetails_Click, but errors are rethrown for the calling
            ' handler to report.
            Me.myGameDetail.GameRec = Me.dgGames.SelectedItem
            Me.myGameDetail.OpenPopup()
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & _
            "." & _
            Reflection.MethodBase.GetCurrentMethod().Name & _
            "->" & _
            ex.Message, ex)
        End Try
    End Sub

#End Region

#Region "Properties"

    Public WriteOnly Property TeamRec() As clsTeamRec
        Set(value As clsTeamRec)
            ' Write-only, so the team is read back only through myTeam inside the window.
            Me.myTeam = value
        End Set
    End Property
#End Region

#Region "Events"

    Private Sub txtSearch_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs)
        Try
            ' Filtering reuses lstGameRecs in memory, so typing does not query seasons or games
            ' again. Totals and streaks then describe only games against opponents whose name
            ' contains the text.
            Call Me.BindData(Me.lstGameRecs)
        Catch ex As Exception
            Dim myHandler As New clsErrorHandler
            Dim myStackTrace As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & _
                                                   "." & _
                                                   Reflection.MethodBase.GetCurrentMethod().Name & _
                                                   "->" & _
                                                   ex.Message
            notify.ErrorNotification("Could not filter games.", myStackTrace, myHandler.InsertError(myStackTrace), "Program Error")
        End Try
    End Sub
#End Region
End Class
