Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Collections.ObjectModel
''' <summary>
''' Lineup editor. lstLineupPositions holds one record per available player, and the blocks in
''' MainGrid show the positions of the selected scheme.
''' </summary>
Public Class ctrlLineups

#Region " Variables "

    Dim mySeason As clsSeasonRec
    Dim myGame As clsGameRec
    Dim player As clsPlayers
    Dim lstLineupPositions As New ObservableCollection(Of clsLineupPositionRec)
    Dim lstSchemes As New ObservableCollection(Of clsSchemeRec)
    Dim hashScheme As Hashtable
    Dim hashPlayerPositions As Hashtable
    Dim sOutText As String = "Out"
    Private util As clsUtilityLib
    Private notify As clsNotify
    Private schemes As clsSchemes
    Private iBreakNum As Integer = -1
    Private bCtrlLoaded As Boolean = False

#End Region
    Public Event PlayerPositioned(ByVal myPlayer As clsLineupPositionRec)
    Public Event PlayerRemoved(ByVal myPlayer As clsLineupPositionRec)

    ''' <summary>
    ''' Loads schemes, then players, then any saved lineup. Errors are logged and shown to the user
    ''' rather than rethrown.
    ''' </summary>
    Private Sub ctrlLineups_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Try
            util = New clsUtilityLib
            schemes = New clsSchemes
            player = New clsPlayers
            notify = New clsNotify

            ' SeasonRec and GameRec must be set before the control loads. Break_Number should be
            ' set too, or the label and the lineup lookups use -1.
            If mySeason Is Nothing Or myGame Is Nothing Then Throw New Exception _
                            ("Programming Error! Season or Game not passed in.")

            lblBreakNum.Content = mySeason.Break_Name & " " & iBreakNum
            GetSchemesForSeason()    'loads all the schemes for this season
            GetPlayersForSeason()    'loads all the players for this season
            ' This is set before GetExistingLineup, and a later Loaded pass then keeps the current
            ' scheme instead of jumping back to the first one.
            bCtrlLoaded = True
            GetExistingLineup()      'this will check for an existing lineup and display it
        Catch ex As Exception
            Dim myHandler As New clsErrorHandler
            Dim sMess As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                            Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Error loading lineup control.", sMess, _
                                      myHandler.InsertError(sMess), "Program Error")
        End Try

    End Sub

    Private Sub GetSchemesForSeason()
        '------------------------------------------------------------
        'Procedure:	    GetSchemesForSeason
        'Purpose:		This function is to retrieve the schemes for the specified season
        '               of play
        'Notes:	        Called from ctrlLineups_Loaded
        '------------------------------------------------------------
        Try
            Dim oScheme_Binding As New Binding

            lstSchemes = New ObservableCollection(Of clsSchemeRec)()

            lstSchemes = schemes.GetSchemesForSeason(mySeason.Season_ID) 'get all schemes for this season

            cbSchemes.DataContext = lstSchemes
            cbSchemes.DisplayMemberPath = "Scheme_Name"
            cbSchemes.SelectedValuePath = "Scheme_ID"
            'Associates the observable collection with the combobox
            cbSchemes.SetBinding(ItemsControl.ItemsSourceProperty, oScheme_Binding)

            ' On first load, choosing index 0 triggers cbSchemes_SelectionChanged, which lays out
            ' the blocks. At that point no players are loaded yet, so ResetGrid raises no
            ' PlayerRemoved events.
            If bCtrlLoaded = False Then
                'sets the selection to be the first item if form is not already loaded
                If cbSchemes.Items.Count > 0 Then
                    cbSchemes.SelectedIndex = 0
                End If
            End If

        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                            Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub GetPlayersForSeason()
        Try
            Dim lst_Players As New ObservableCollection(Of clsPlayerRec)
            Dim oPlayer_binding As New Binding
            Dim player As clsLineupPositionRec
            Dim myGamePlayers As New clsUnavailablePlayers
            ' lstLineupPositions is never cleared, so loading it a second time would list every
            ' player twice.
            If lstPlayers.Items.Count = 0 Then            'takes care of multiple element calls
                lst_Players = myGamePlayers.GetAvailablePlayersForGame(mySeason.Season_ID, myGame.Game_ID, False)
                For Each roster As clsPlayerRec In lst_Players
                    player = New clsLineupPositionRec(roster)
                    lstLineupPositions.Add(player)
                Next
                lstPlayers.DataContext = lstLineupPositions
                lstPlayers.DisplayMemberPath = "Player_Name"
                lstPlayers.SelectedValuePath = "Player_ID"
                'Associates the observable collection with the listbox
                lstPlayers.SetBinding(ItemsControl.ItemsSourceProperty, oPlayer_binding)
            End If
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                        Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)

        End Try
    End Sub

    ''' <summary>
    ''' Starts a drag of the clicked player. Players who are already positioned are not dragged.
    ''' </summary>
    Private Sub lstPlayers_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            Dim lst As New ListBox
            Dim player As clsLineupPositionRec
            lst = CType(sender, ListBox)
            player = CType(lst.SelectedItem, clsLineupPositionRec)          'picking up the selected player

            'Start the Drag-and-drop operation
            If player.Player_Positioned = False Then        'added to take care of reselection error
                ' The dragged data is the list's own record, so the changes Grid_Drop makes to it
                ' show up in the list item.
                DragDrop.DoDragDrop(lst, player, DragDropEffects.Move)
            End If
            ' This raises SelectionChanged again with no selected item, and the Catch in this
            ' handler absorbs the resulting exception.
            lst.SelectedIndex = -1      'so the player can be selected again
        Catch ex As Exception
            Dim myEx = ex       'just here to capture the ex
        End Try
    End Sub

    Private Sub PlayerPreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Try
            Dim lbl As New Label
            lbl = CType(sender, Label)
            ' Start the Drag-and-drop operation
            DragDrop.DoDragDrop(lbl, lbl.Content, DragDropEffects.Move)
        Catch ex As Exception
            Dim myEx = ex       'just here to capture the ex
        End Try
    End Sub

    Private Sub Grid_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.DragEventArgs)
        Try
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Places the dragged player on the block he was dropped on, then locks that block against
    ''' further drops.
    ''' </summary>
    Private Sub Grid_Drop(ByVal sender As System.Object, ByVal e As System.Windows.DragEventArgs)
        Try
            Dim grd As New Grid
            Dim lbl As New Label
            Dim sGrid As String
            Dim sGridNum As String
            Dim NumCatch As Integer
            Dim sPosName As String = ""
            Dim myPositions As New clsPositions
            Dim myPosition As New clsPositionRec
            Dim myPlayer As New clsLineupPositionRec


            myPlayer = CType(e.Data.GetData(GetType(clsLineupPositionRec)), clsLineupPositionRec)   'picking up the dragged data
            grd = CType(sender, Grid)  'who it was dropped on
            sGrid = grd.Name
            ' A name like "grd12" yields "12", but "grd5" yields "d5", which fails TryParse, so
            ' the single last character "5" is used instead.
            sGridNum = Right(sGrid, 2)
            If Integer.TryParse(sGridNum, NumCatch) = False Then        'was not a number?
                sGridNum = Right(sGrid, 1)                              'get the only character
            End If
            ' Each block "grdN" holds a label "lblDropN" with the same N; that naming pair is what
            ' ties a drop target to its label.
            lbl = CType(grd.FindName("lblDrop" & sGridNum), Label)
            ' The label still shows the position name that SetupScheme wrote, so it must be read
            ' here, before the player's name replaces it below.
            sPosName = lbl.Content

            'get the postionID from the position name and SchemeID
            myPosition = myPositions.GetPositionForSchemeAndName(cbSchemes.SelectedValue, sPosName)
            lbl.Content = myPlayer.Player_Name          'place his name in the control
            grd.AllowDrop = False       'so no one else can take this spot
            grd.Style = FindResource("PositionedBackground")    'changes the color to green
            myPlayer.Player_Positioned = True       'change the underlying data
            ' Position_ID is stored on the record so that owners reading LineupPositions can see
            ' where each player stands.
            myPlayer.Position_ID = myPosition.Position_ID
            myPlayer.RaisePropChanged("Player_Positioned")
            myPlayer.RaisePropChanged("Background_Color")           'change the color to the incoming grid item
            RaiseEvent PlayerPositioned(myPlayer)               'raises the positioned event
            lstPlayers.SelectedIndex = -1        'this will prevent the tapping that causes the wobbling when click. Error is when drag-drop happens and positions are not filled
        Catch ex As Exception
            Dim myHandler As New clsErrorHandler
            Dim sMess As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                            Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Error positioning player.", sMess, _
                                      myHandler.InsertError(sMess), "Program Error")
        End Try

    End Sub

    ''' <summary>
    ''' Removes the player from the right-clicked block and puts the position name back on it.
    ''' </summary>
    Private Sub lblDrop_MouseRightButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Try
            Dim lbl As New Label
            lbl = CType(sender, Label)

            For Each player As clsLineupPositionRec In lstLineupPositions
                ' A positioned player is found by matching the label text to the player name;
                ' every player with that name is unpositioned.
                If player.Player_Name = lbl.Content Then
                    player.Player_Positioned = False
                    player.RaisePropChanged("Player_Positioned")
                    player.RaisePropChanged("Background_Color")
                    ' hashScheme is keyed by label name, for example "lblDrop5", and gives back
                    ' the position name that SetupScheme placed there.
                    lbl.Content = hashScheme.Item(lbl.Name)
                    Dim grd As New Grid
                    grd = CType(lbl.Parent, Grid)       'gets the grid that the player was in
                    grd.AllowDrop = True       'so the player can be posiitoned somewhere else in the next block
                    grd.Style = FindResource("UnpositionedBackground")
                    RaiseEvent PlayerRemoved(player)
                End If
            Next
        Catch ex As Exception
            Dim myHandler As New clsErrorHandler
            Dim sMess As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                            Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Error removing player.", sMess, _
                                      myHandler.InsertError(sMess), "Program Error")
        End Try
    End Sub

    Private Sub cbSchemes_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        '-----------------------------------------------------------------------------
        'Procedure:	    cbSchemes_SelectionChanged
        'Purpose:	    Handles when a schemes is selected. Combobox
        '-----------------------------------------------------------------------------
        Try
            ' ResetGrid hides every block, and SetupScheme then shows only the selected scheme's
            ' blocks, so this order must stay.
            ResetGrid()         'just in case this is a switch of schemes
            SetupScheme()       'change out the blocks per the scheme selected
        Catch ex As Exception
            Dim myHandler As New clsErrorHandler
            Dim sMess As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                            Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Problem with selection.", sMess, _
                                      myHandler.InsertError(sMess), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Shows and enables one block per position of the selected scheme, labelled with the position
    ''' name.
    ''' </summary>
    Private Sub SetupScheme()
        Try
            Dim myPositions As New clsPositions
            Dim positions As New ObservableCollection(Of clsPositionRec)
            Dim lbl As New Label
            Dim grd As New Grid

            positions = myPositions.GetPositionsForScheme(cbSchemes.SelectedValue)

            ' The table is rebuilt for each scheme. Two positions with the same Block_Num would
            ' make Add throw on the duplicate key.
            hashScheme = New Hashtable(positions.Count)
            For Each position As clsPositionRec In positions
                lbl = New Label
                grd = New Grid
                'this is used to get the labels and grid name to put into the hash table
                lbl = CType(MainGrid.FindName("lblDrop" & position.Block_Num), Label)
                grd = CType(MainGrid.FindName("grd" & position.Block_Num), Grid)
                'Place the position name and key into hash table
                lbl.Content = position.Position_Name
                hashScheme.Add(lbl.Name, position.Position_Name)  'put old content in hash table
                lbl.Visibility = Windows.Visibility.Visible
                'Enable droppable area if scheme was positioned
                grd.AllowDrop = True
            Next
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                            Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Try
            ResetGrid()
            SetupScheme()
        Catch ex As Exception
            Dim myHandler As New clsErrorHandler
            Dim sMess As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                            Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not clear positions.", sMess, _
                                      myHandler.InsertError(sMess), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Unpositions all players, raising PlayerRemoved for each one, and hides and locks every
    ''' block.
    ''' </summary>
    Private Sub ResetGrid()
        Try
            'reset the players in the list
            For Each player As clsLineupPositionRec In lstLineupPositions
                If player.Player_Positioned = True Then
                    player.Player_Positioned = False
                    player.RaisePropChanged("Player_Positioned")
                    player.RaisePropChanged("Background_Color")
                    RaiseEvent PlayerRemoved(player)
                End If
            Next
            'empty the control blocks for the reset
            For i As Integer = 1 To 21          'goes through the number of positions in the control
                Dim lbl As Label
                Dim grd As Grid
                lbl = CType(MainGrid.FindName("lblDrop" & i), Label)
                grd = CType(MainGrid.FindName("grd" & i), Grid)
                If lbl IsNot Nothing Then
                    lbl.Visibility = Windows.Visibility.Hidden
                End If
                If grd IsNot Nothing Then
                    grd.Style = FindResource("UnpositionedBackground")
                    ' All blocks stop accepting drops here; SetupScheme turns drops back on only
                    ' for the blocks the selected scheme uses.
                    grd.AllowDrop = False
                End If
            Next
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                            Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the players from the saved lineup for this game and break as positioned, then draws
    ''' them on the grid.
    ''' </summary>
    Private Sub GetExistingLineup(Optional ByVal bReset As Boolean = False)
        Try
            Dim myPlayerPositions As New clsPlayerPositions
            Dim myPositions As New clsPositions
            Dim myPosition As New clsPositionRec

            Dim myPlayerList As ObservableCollection(Of clsPlayerPositionsRec)
            myPlayerList = myPlayerPositions.GetPlayerPositionsForGameAndBreak(myGame.Game_ID, iBreakNum)

            If myPlayerList.Count > 0 Then          'lineup was found
                ' The scheme is taken from the first saved position alone, so every saved position
                ' for this game and break is expected to belong to that one scheme.
                myPosition = myPositions.GetPositionForID(myPlayerList.Item(0).Position_ID)
                Dim schemeCol As IEnumerable(Of clsSchemeRec) = From mySchemes In lstSchemes
                                                                Where mySchemes.Scheme_ID = myPosition.Scheme_ID
                                                                Select mySchemes
                If schemeCol.Count > 0 Then
                    ' Changing the selection runs cbSchemes_SelectionChanged, which calls
                    ' ResetGrid and SetupScheme. This happens before the loop below marks players
                    ' positioned, so ResetGrid does not unposition them again.
                    cbSchemes.SelectedIndex = cbSchemes.Items.IndexOf(schemeCol(0))
                End If
                For Each myPos In myPlayerList
                    Dim myPlayerCol As IEnumerable(Of clsLineupPositionRec) = From myRec In lstLineupPositions
                                                                                    Where myRec.Player_ID = myPos.Player_ID
                                                                                    Select myRec


                    ' Each saved Player_ID must be among the available players loaded into
                    ' lstLineupPositions; otherwise the query is empty and indexing it throws.
                    myPlayerCol(0).Position_ID = myPos.Position_ID
                    myPlayerCol(0).Player_Positioned = True
                Next
            End If
            ' bReset is True only from cmdReset_Click. Only then are PlayerPositioned events
            ' raised for the restored players; on the first load they are not.
            DisplayPositionsOnGrid(bReset)
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Draws each positioned player's name on the block of his position.
    ''' </summary>
    Private Sub DisplayPositionsOnGrid(Optional ByVal bReset As Boolean = False)
        Try
            Dim myPositions As New clsPositions
            Dim lbl As New Label
            Dim grd As New Grid
            Dim iBlockNum As Integer = 0
            Dim myPosition As New clsPositionRec
            'now that all the players are on the control, show playes on the grid
            For Each player As clsLineupPositionRec In lstLineupPositions
                If player.Player_Positioned Then
                    myPosition = myPositions.GetPositionForID(player.Position_ID)
                    grd = CType(MainGrid.FindName("grd" & myPosition.Block_Num), Grid)
                    lbl = CType(MainGrid.FindName("lblDrop" & myPosition.Block_Num), Label)
                    grd.AllowDrop = False       'so no one else can take this spot
                    lbl.Visibility = Windows.Visibility.Visible
                    lbl.Content = player.Player_Name
                    grd.Style = FindResource("PositionedBackground")    'changes the color to green
                    player.RaisePropChanged("Player_Positioned")
                    player.RaisePropChanged("Background_Color")
                    If bReset Then               'this will raise the event for the playing time grid to load the player
                        RaiseEvent PlayerPositioned(player)               'raises the positioned event
                    End If
                End If
            Next
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the saved lineup if one exists; otherwise it clears the current scheme's blocks.
    ''' </summary>
    Private Sub cmdReset_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

        Try
            Dim myPlayerPositions As New clsPlayerPositions

            ResetGrid()     'clear out everything on the display
            'if there is a lineup already in the database, get it from there
            If myPlayerPositions.GetPlayerPositionsForGameAndBreak(myGame.Game_ID, iBreakNum).Count > 0 Then
                SetupScheme()       'lays out the selected scheme's blocks in case the selection does not change
                GetExistingLineup(True)
            Else
                ' With no saved lineup, the blocks of the scheme already selected are laid out
                ' again, and that scheme stays selected.
                SetupScheme()       'this is called to reset the grid view to the original form
            End If
        Catch ex As Exception
            Dim myHandler As New clsErrorHandler
            Dim sMess As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                            Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not reset positions.", sMess, _
                                      myHandler.InsertError(sMess), "Program Error")
        End Try

    End Sub

#Region " Properties "

    Public WriteOnly Property SeasonRec As clsSeasonRec
        Set(ByVal value As clsSeasonRec)
            mySeason = value
        End Set
    End Property

    Public WriteOnly Property GameRec As clsGameRec
        Set(ByVal value As clsGameRec)
            myGame = value
        End Set
    End Property

    Public Property Break_Number As Integer
        Get
            Return iBreakNum
        End Get
        Set(ByVal value As Integer)
            iBreakNum = value
        End Set
    End Property

    ''' <summary>
    ''' This returns the control's own collection, so callers see every Player_Positioned and
    ''' Position_ID change as it happens.
    ''' </summary>
    Public ReadOnly Property LineupPositions As ObservableCollection(Of clsLineupPositionRec)
        Get
            Return lstLineupPositions
        End Get
    End Property

#End Region
End Class
