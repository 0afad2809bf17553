' A WPF window that loads every player into an editable data grid, tracks which rows the user
' changed, and writes back only those rows on Save. A cell edit marks its row Modified, and
' cmdSave_Click then updates each Modified row through clsPlayers. On closing, dirty rows cause
' the close to be cancelled unless the user confirms leaving them. All three paths share
' lstPlayers, which is filled on load.
Imports System.Data
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Public Class wndEditAllPlayers
    Private player As clsPlayers
    Private util As clsUtilityLib
    Private myutil As clsLineupUtilLib
    Private notify As clsNotify
    ''' <summary>
    ''' Serves as the grid's DataContext. Rows are edited in place, so this collection holds the
    ''' unsaved changes.
    ''' </summary>
    Private lstPlayers As ObservableCollection(Of clsPlayerRec)

    Private Sub wndEditAllPlayers_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            player = New clsPlayers
            util = New clsUtilityLib
            myutil = New clsLineupUtilLib
            notify = New clsNotify

            Call FillPlayerDataGrid()
            Call DisplayMsg("Window Loaded!", True)
        Catch ex As Exception
            Dim myerr As New clsErrorHandler
            Dim msg As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            Dim errorInserted As String = myerr.InsertError(msg)
            notify.ErrorNotification("Could not load window.", msg, errorInserted, "Program Error")
        End Try
    End Sub

    Private Sub wndEditAllPlayers_Closing(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            ' If the user declines to continue, the close is cancelled. An exception here is
            ' swallowed, so the window closes.
            If AreThereRecordsNotSaved() Then
                e.Cancel = True
            End If
        Catch ex As Exception
            ex = Nothing
        End Try
    End Sub

    Private Sub FillPlayerDataGrid()
        Try
            lstPlayers = player.GetAllPlayers(False, False)
            ' An empty Binding has no path, so ItemsSource binds to the DataContext itself, which
            ' is lstPlayers.
            Dim dtbinding As New Binding
            dgPlayers.DataContext = lstPlayers
            dgPlayers.SetBinding(DataGrid.ItemsSourceProperty, dtbinding)

        Catch ex As Exception
            Throw New Exception("frmEditAllPlayers.FillPlayerDataGrid->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub cmdSave_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            Dim myPlayerRec As New clsPlayerRec

            ' Rows are selected by EntityState rather than IsDirty. CellEditEnding is what sets a
            ' row to Modified.
            For Each myPlayerRec In (From plyrs As clsPlayerRec In lstPlayers Where plyrs.EntityState = clsDirtyDog.EntityStateEnum.Modified Select plyrs)
                player.UpdatePlayer(myPlayerRec)
            Next

            Call DisplayMsg("Players Updated", True)
        Catch ex As Exception
            ' An exception stops the loop. Rows updated before it stay saved, and the rest keep
            ' their Modified state.
            MsgBox("Could not save")
        End Try
    End Sub

    Private Function AreThereRecordsNotSaved() As Boolean
        Try
            ' Starts as True, so the function returns False and closing proceeds when nothing is
            ' dirty or lstPlayers was never loaded.
            Dim bContinue As Boolean = True

            If lstPlayers IsNot Nothing Then

                Dim lst = From myRec As clsPlayerRec In lstPlayers Where myRec.IsDirty Select myRec

                If lst.Count > 0 Then
                    bContinue = notify.QuestionNotification("There are unsaved records on the screen. Continue?", "Continue?")
                End If
            End If

            ' The result is inverted to mean "cancel the close". For example, one dirty row and a
            ' No answer give bContinue = False, and the function returns True.
            Return Not bContinue

        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)
        Try
            lblActivityMsg.Content = util.AddTimeToMsg(sMsg)
            statMsgs.Style = IIf(bIsSuccessMsg, Me.FindResource("ActivityMsgSuccess"), Me.FindResource("ActivityMsgError"))
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub dgPlayers_CellEditEnding(sender As System.Object, e As System.Windows.Controls.DataGridCellEditEndingEventArgs) Handles dgPlayers.CellEditEnding
        Try
            ' The row in the event args is the one being edited.
            Dim mdr As clsPlayerRec = e.Row.Item
            ' Only rows not yet dirty are marked, so an already dirty row is not marked again.
            If mdr.IsDirty = False Then
                mdr.EntityState = clsDirtyDog.EntityStateEnum.Modified
                mdr.RowHeaderPropChange()
            End If
        Catch ex As Exception
            ' Errors, such as a row item that is not a clsPlayerRec, are discarded so editing can
            ' continue.
            ex = Nothing
        End Try
    End Sub
End Class
