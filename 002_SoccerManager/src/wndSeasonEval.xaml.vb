''' <summary>
''' Lets the user edit and save the evaluation text for one season record, and warns before closing
''' while edits are unsaved. The caller must set SeasonRec before the window loads. Loaded then
''' creates the helper objects, shows the team and season names, and binds the record to the form
''' controls. The first keystroke in the text box marks the record Modified, and both the save and
''' the close check depend on that flag. Status text goes through DisplayMsg, which adds a time and
''' switches the status bar style between success and error.
''' </summary>
Public Class wndSeasonEval

    Private mySeason As clsSeasonRec
    Private util As clsUtilityLib
    Private notify As clsNotify
    Private season As clsSeasons


    Private Sub wndSeasonEval_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        Try

            If mySeason IsNot Nothing Then
                If mySeason.IsDirty Then
                    ' A False answer means the user chose not to continue, so setting e.Cancel
                    ' keeps the window open with its edits; any exception in this handler is
                    ' swallowed and the window closes.
                    If notify.QuestionNotification("Evaluation has not been saved. Continue?", "Continue?") = False Then
                        e.Cancel = True
                    End If
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub wndSeasonEval_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Try
            notify = New clsNotify
            util = New clsUtilityLib
            season = New clsSeasons


            ' The helpers are created before this check so that the catch block below can use
            ' notify to report the missing record.
            If mySeason Is Nothing Then Throw New Exception("Programming Error! No Season Passed In.")

            Me.lblSeason.Content = mySeason.Team_Name & " - " & mySeason.Season_Name

            BindSeasonToControls()

            DisplayMsg("Window Loaded!", True)
        Catch ex As Exception
            Dim eh As New clsErrorHandler
            Dim sMsg As String = System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not load window.", sMsg, eh.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    Private Sub BindSeasonToControls()
        Try

            ' All three controls share the same record instance, so text typed into the box lands
            ' on the object that cmdSave_Click checks and saves.
            Me.myMod.DataContext = mySeason
            Me.txtSeasonEval.DataContext = mySeason
            Me.cmdSave.DataContext = mySeason


        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub


    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try

            ' Only a dirty record is sent to UpdateSeason; TextBox_KeyDown sets that state on the
            ' first keystroke.
            If mySeason.IsDirty Then
                If season.UpdateSeason(mySeason, "") Then
                    DisplayMsg("Season Evaluation Saved!", True)
                Else
                    DisplayMsg("Could not save evaluation.", False)
                End If
            Else
                DisplayMsg("No updates to save.", False)
            End If

        Catch ex As Exception
            Dim eh As New clsErrorHandler
            Dim sMsg As String = System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not save evaluation.", sMsg, eh.InsertError(sMsg), "Program Error")
        End Try
    End Sub

    Private Sub TextBox_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        Try

            ' Any key counts, even one that leaves the text unchanged; later keys skip this block,
            ' so RowHeaderPropChange runs once per change from clean to dirty.
            If Not mySeason.IsDirty Then
                mySeason.EntityState = clsDirtyDog.EntityStateEnum.Modified
                mySeason.RowHeaderPropChange()
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)
        Try
            Me.lblActivityMsg.Content = util.AddTimeToMsg(sMsg)
            ' IIf is an ordinary function, so both FindResource calls run every time and both
            ' styles must exist, or the lookup throws and the error is wrapped and rethrown.
            Me.statMsgs.Style = IIf(bIsSuccessMsg = True, Me.FindResource("ActivityMsgSuccess"), Me.FindResource("ActivityMsgError"))
        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The setter is the only way in, and it must run before the window is shown, since Loaded
    ''' throws if no record has been set.
    ''' </summary>
    Public WriteOnly Property SeasonRec As clsSeasonRec
        Set(ByVal value As clsSeasonRec)
            mySeason = value
        End Set
    End Property

End Class
