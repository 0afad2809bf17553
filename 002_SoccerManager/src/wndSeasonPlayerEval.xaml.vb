''' <summary>
''' Shows the players of one season in a grid so their evaluations can be edited and saved. The
''' caller sets SeasonRec before the window loads. Loaded creates the helpers, fills lstPlayers from
''' GetPlayersForSeasonID and binds that list to the grid. lstPlayers is the shared state: the grid
''' edits it, cmdSave_Click writes each dirty row back and resets it, and the close check asks for
''' confirmation while any row is still dirty.
''' </summary>
Public Class wndSeasonPlayerEval

    Private mySeason As clsSeasonRec
    Private player As clsPlayers

    Private lstPlayers As ObjectModel.ObservableCollection(Of clsPlayerRec)

    Private util As clsUtilityLib
    Private notify As clsNotify
    Private season As clsSeasons


    Private Sub wndSeasonPlayerEval_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            ' AreThereRecordsNotSaved returns True only when unsaved rows exist and the user
            ' declines to continue; any exception here is swallowed and the window closes.
            If AreThereRecordsNotSaved() = True Then
                e.Cancel = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Function AreThereRecordsNotSaved() As Boolean
        Try
            ' Starting at True means that with no list or no dirty rows the function returns
            ' False, and the window closes without asking.
            Dim bYesIquit As Boolean = True
            Dim bHasChanges As Boolean = False

            If lstPlayers IsNot Nothing Then
                ' With three rows of which one is dirty, Count is 1, so the question is shown.
                Dim qUnsaved As IEnumerable(Of clsPlayerRec) = (From unsaved In lstPlayers Where unsaved.IsDirty Select unsaved)
                If qUnsaved.Count > 0 Then
                    bHasChanges = True
                End If
            End If

            If bHasChanges = True Then
                bYesIquit = notify.QuestionNotification("There are unsaved records. Continue?", "Continue?")
            End If

            ' The result is inverted: True here means keep the window open.
            Return Not bYesIquit
        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function

    Private Sub wndSeasonPlayerEval_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Try
            player = New clsPlayers
            util = New clsUtilityLib
            notify = New clsNotify

            ' The helpers are created before this check so that the catch block can report the
            ' missing season through notify.
            If mySeason Is Nothing Then Throw New Exception("Programming Error! No Season Passed In.")

            Me.lblSeason.Content = mySeason.Team_Name & " - " & mySeason.Season_Name

            FillPlayersDataGrid()

            DisplayMsg("Window Loaded!", True)

        Catch ex As Exception
            Dim eh As New clsErrorHandler
            Dim sMsg As String = System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not load window.", sMsg, eh.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    Private Sub FillPlayersDataGrid()
        Try
            ' The list is replaced on each fill, so the grid must be rebound afterwards to show
            ' the new instance.
            lstPlayers = player.GetPlayersForSeasonID(mySeason.Season_ID, False)

            BindToDataGrid()

        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub BindToDataGrid()
        Try

            ' A Binding with no Path binds to the DataContext itself, so ItemsSource becomes
            ' lstPlayers.
            Dim binding As New System.Windows.Data.Binding

            If Me.dgPlayers IsNot Nothing Then
                ' Clearing the DataContext first makes it change even when the same list instance
                ' is assigned again, so the binding is evaluated afresh.
                Me.dgPlayers.DataContext = Nothing
                Me.dgPlayers.DataContext = lstPlayers
                ' ItemsSourceProperty is reached through ListView but is declared on ItemsControl.
                Me.dgPlayers.SetBinding(System.Windows.Controls.ListView.ItemsSourceProperty, binding)
                Me.dgPlayers.SelectedIndex = 0
            End If
        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)
        Try
            Me.lblActivityMsg.Content = util.AddTimeToMsg(sMsg)
            Me.statMsgs.Style = IIf(bIsSuccessMsg = True, Me.FindResource("ActivityMsgSuccess"), Me.FindResource("ActivityMsgError"))
        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            ' i counts only successful writes; a row whose update fails stays dirty, so the close
            ' check still warns about it.
            Dim i As Integer = 0
            For Each rec In lstPlayers
                If rec.IsDirty Then
                    ' With two dirty rows where one update returns False, the status reads
                    ' "Updated 1 Players!" and that row keeps its dirty state.
                    If player.UpdatePlayerEvaluation(mySeason.Season_ID, rec.Player_ID, rec.Player_Evaluation) Then
                        rec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                        rec.RowHeaderPropChange()
                        i += 1
                    End If
                End If
            Next

            ' If nothing was dirty or every update failed, no message is shown and the previous
            ' status text stays.
            If i > 0 Then
                DisplayMsg("Updated " & i & " Players!", True)
            End If
        Catch ex As Exception
            Dim eh As New clsErrorHandler
            Dim sMsg As String = System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not update a record.", sMsg, eh.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' This must be set before the window is shown, because Loaded throws when no season has been
    ''' set.
    ''' </summary>
    Public WriteOnly Property SeasonRec As clsSeasonRec
        Set(ByVal value As clsSeasonRec)
            mySeason = value
        End Set
    End Property

End Class
