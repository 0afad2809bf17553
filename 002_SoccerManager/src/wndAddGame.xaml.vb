' Lets the user add a new game to a season, or edit, save and delete an existing one. The caller
' sets SeasonRec, and also GameRec when editing, before the window loads. On load, a missing game
' leads to a new record numbered by clsGames; otherwise the given record is bound to the controls.
' Save chooses insert or update from bIsInsert, and a successful insert unlocks the lineup and
' availability dialogs, which receive the same game and season. Game_Saved tells the caller
' whether a save or delete succeeded, and status text goes through DisplayMsg.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Public Class wndAddGame

#Region " Properties "

    Private mySeason As clsSeasonRec
    Private myGame As clsGameRec
    Private notify As clsNotify
    Private util As clsUtilityLib
    Private game As clsGames
    ''' <summary>
    ''' True until an insert succeeds or an existing game is loaded; it decides whether
    ''' cmdSave_Click calls AddGame or UpdateGame.
    ''' </summary>
    Private bIsInsert As Boolean = True
    ''' <summary>
    ''' Set from each save or delete result and exposed through Game_Saved, so a later failed save
    ''' sets it back to False.
    ''' </summary>
    Private bGameSaved As Boolean = False

#End Region

#Region " Window Event Methods "

    ''' <summary>
    ''' Asks only when the bound game is dirty; answering no cancels the close, and any error here
    ''' is ignored so the close goes ahead.
    ''' </summary>
    Private Sub wndAddGame_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try

            If Not myGame Is Nothing Then
                If myGame.IsDirty Then
                    If Not notify.QuestionNotification("Game has not been saved. Continue?", _
                                                                       "Continue?") Then
                        e.Cancel = True 'This will prevent the window from closing.
                    End If

                End If
            End If

        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Private Sub wndAddGame_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Try
            ' The services are created here, so notify, util and game stay Nothing until the
            ' window has loaded.
            notify = New clsNotify
            util = New clsUtilityLib
            game = New clsGames

            If mySeason Is Nothing And myGame Is Nothing Then
                Throw New Exception("Programming Error! No Season or Game Passed In.")
            Else
                lblSeason.Content = mySeason.Team_Name & " - " & mySeason.Season_Name
                ' Runs before CreateNewGame, so for a new game it still sees myGame as Nothing and
                ' shows the insert layout.
                EnableFormButtons()
                If myGame Is Nothing Then
                    CreateNewGame()
                Else
                    bIsInsert = False
                    BindGameToControls()
                End If

            End If

            DisplayMsg("Window Loaded!", True)

        Catch ex As Exception
            ' Builds "Class.Method->error", logs it through InsertError and passes that result to
            ' the error notification.
            Dim ERR As New clsErrorHandler
            Dim strMsg As String = _
                Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & _
                "." & _
                Reflection.MethodInfo.GetCurrentMethod().Name & _
                "->" & _
                ex.Message
            notify.ErrorNotification("Could not load window.", strMsg, ERR.InsertError(strMsg), "Program Error")
        End Try
    End Sub

#End Region

#Region " New Game Methods "

    ''' <summary>
    ''' Save is always shown and Create Another stays hidden until an insert succeeds; editing shows
    ''' Delete and hides Set Lineup, while a new game hides Delete and shows Set Lineup disabled,
    ''' with Player Availability also disabled.
    ''' </summary>
    Private Sub EnableFormButtons()
        Try
            cmdSave.Visibility = System.Windows.Visibility.Visible

            cmdCreateAnother.Visibility = System.Windows.Visibility.Collapsed

            If Not myGame Is Nothing Then
                cmdDelete.Visibility = System.Windows.Visibility.Visible
                cmdCreateAnother.Visibility = System.Windows.Visibility.Collapsed
                cmdSetLineup.Visibility = System.Windows.Visibility.Collapsed
            Else
                cmdDelete.Visibility = System.Windows.Visibility.Collapsed
                cmdSetLineup.Visibility = System.Windows.Visibility.Visible
                cmdSetLineup.IsEnabled = False
                cmdPlyrAvail.IsEnabled = False
            End If
        Catch ex As Exception
            Exit Sub
        End Try

    End Sub

    Private Sub BindGameToControls()
        Try
            ' Puts the record in the Unchanged state before the controls, the state display and
            ' myMod all take the same myGame as their data context.
            myGame.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            txtGameNum.DataContext = myGame
            dtpickGame.DataContext = myGame
            txtOpponent.DataContext = myGame
            GameDataState.DataContext = myGame
            cmdSave.DataContext = myGame
            myMod.DataContext = myGame
        Catch ex As Exception
            Exit Sub
        End Try

    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            ' Both fields must be non-blank after trimming; otherwise a warning is shown and
            ' nothing is saved.
            If txtOpponent.Text.Trim <> "" And txtGameNum.Text.Trim <> "" Then
                If bIsInsert Then
                    ' After a successful insert the window switches to update mode, so the next
                    ' click calls UpdateGame on the same record.
                    bGameSaved = game.AddGame(myGame)
                    If bGameSaved Then
                        bIsInsert = False
                        cmdSetLineup.IsEnabled = True
                        cmdPlyrAvail.IsEnabled = True
                        cmdCreateAnother.Visibility = System.Windows.Visibility.Visible
                        DisplayMsg("Game Inserted!", True)
                    Else
                        DisplayMsg("Game Not Inserted.", False)
                    End If
                Else
                    bGameSaved = game.UpdateGame(myGame)
                    If bGameSaved Then
                        DisplayMsg("Game Updated!", True)
                    Else
                        DisplayMsg("Game Not Updated.", False)
                    End If
                End If
            Else
                notify.WarningNotification("Must enter a game number and an opponent.", "Missing Data Values")
            End If
        Catch ex As Exception
            Dim ERR As New clsErrorHandler
            Dim strMsg As String = _
                Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & _
                "." & _
                Reflection.MethodInfo.GetCurrentMethod().Name & _
                "->" & _
                ex.Message
            notify.ErrorNotification("Could not save game.", strMsg, ERR.InsertError(strMsg), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Selects the whole text on focus so typing replaces it; a sender that is not a TextBox fails
    ''' the cast and is ignored.
    ''' </summary>
    Private Sub TextBox_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim txt As TextBox = CType(sender, TextBox)
            txt.SelectAll()
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

#End Region

#Region " Delete Methods "

    ''' <summary>
    ''' Deletes by Game_ID after confirmation; on success Game_Saved becomes True and Save, Delete
    ''' and Player Availability are disabled.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdDelete.Click
        Try
            If Not myGame Is Nothing Then
                If notify.QuestionNotification("Delete this game?", "Continue?") Then
                    If game.DeleteGame(myGame.Game_ID) Then
                        DisplayMsg("Game Deleted!", True)
                        bGameSaved = True
                        Me.cmdSave.IsEnabled = False
                        Me.cmdDelete.IsEnabled = False
                        cmdPlyrAvail.IsEnabled = False
                    Else
                        DisplayMsg("Game Not Deleted.", False)
                    End If
                End If
            Else
                Throw New Exception("Programming Error! Game not passed in to window.")
            End If
        Catch ex As Exception
            Dim ERR As New clsErrorHandler
            Dim strMsg As String = _
                Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & _
                "." & _
                Reflection.MethodInfo.GetCurrentMethod().Name & _
                "->" & _
                ex.Message
            notify.ErrorNotification("Could not delete game.", strMsg, ERR.InsertError(strMsg), "Program Error")
        End Try
    End Sub

#End Region

#Region " Default Status Message "

    ''' <summary>
    ''' Adds the time through AddTimeToMsg and picks the success or error style; failures are
    ''' rethrown with the method name so the calling handler reports them.
    ''' </summary>
    Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)
        Try
            lblActivityMsg.Content = util.AddTimeToMsg(sMsg)
            ' IIf evaluates both FindResource calls, so both style keys must resolve even though
            ' only one is used.
            statMsgs.Style = IIf(bIsSuccessMsg, FindResource("ActivityMsgSuccess"), FindResource("ActivityMsgError"))
        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & _
                            "." & _
                            Reflection.MethodInfo.GetCurrentMethod().Name & _
                            "->" & _
                            ex.Message, ex)
        End Try
    End Sub

#End Region

#Region " Create Another Methods "

    ''' <summary>
    ''' Replaces myGame with a fresh record; the game already saved stays as it is and bGameSaved
    ''' keeps its value.
    ''' </summary>
    Private Sub cmdCreateAnother_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            CreateNewGame()
        Catch ex As Exception
            Dim ERR As New clsErrorHandler
            Dim strMsg As String = _
                Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & _
                "." & _
                Reflection.MethodInfo.GetCurrentMethod().Name & _
                "->" & _
                ex.Message
            notify.ErrorNotification("Could not create game.", strMsg, ERR.InsertError(strMsg), "Program Error")
        End Try
    End Sub

#End Region

#Region " Set Lineup Methods "

    ''' <summary>
    ''' Opens the lineup dialog modally with this window's game and season; errors are ignored.
    ''' </summary>
    Private Sub cmdSetLineup_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim dlg As New wndLineups
            dlg.GameRec = Me.myGame
            dlg.SeasonRec = Me.mySeason
            dlg.ShowDialog()
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

#End Region

#Region " Create New Game Methods "

    ''' <summary>
    ''' Builds an unsaved game for the current season, numbered by GetNextGameNumberForSeasonID and
    ''' dated today; if that call returns 5, the form shows game 5. The flags and dialog buttons are
    ''' reset until it is saved.
    ''' </summary>
    Private Sub CreateNewGame()
        Try

            Dim newGame As New clsGameRec
            newGame.Season_ID = mySeason.Season_ID
            newGame.Game_Number = game.GetNextGameNumberForSeasonID(mySeason.Season_ID)
            newGame.Game_Date = Today
            bIsInsert = True
            myGame = newGame
            cmdPlyrAvail.IsEnabled = False
            cmdSetLineup.IsEnabled = False

            BindGameToControls()

        Catch ex As Exception
            ' Rethrown with this method's name so Loaded or cmdCreateAnother_Click can log and
            ' show it.
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & _
                                "." & _
                                Reflection.MethodInfo.GetCurrentMethod().Name & _
                                "->" & _
                                ex.Message, ex)
        End Try
    End Sub

#End Region

#Region " Public Methods "


    ''' <summary>
    ''' Has no getter; it must be set before the window loads.
    ''' </summary>
    Public WriteOnly Property SeasonRec() As clsSeasonRec
        Set(ByVal value As clsSeasonRec)
            mySeason = value
        End Set
    End Property

    ''' <summary>
    ''' Set before showing to edit a game; after closing it returns the current record, which may be
    ''' one made by Create Another.
    ''' </summary>
    Public Property GameRec() As clsGameRec
        Get
            Return myGame
        End Get
        Set(ByVal value As clsGameRec)
            myGame = value
        End Set
    End Property

    ''' <summary>
    ''' Reflects only the most recent save or delete attempt.
    ''' </summary>
    Public ReadOnly Property Game_Saved() As Boolean
        Get
            Return bGameSaved
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Enabled only after a successful insert in this window; opens the availability dialog modally
    ''' and ignores errors.
    ''' </summary>
    Private Sub cmdPlyrAvail_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim dlg As New wndPlayerAvailability
            dlg.GameRec = myGame
            dlg.SeasonRec = mySeason
            dlg.ShowDialog()
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub
End Class
