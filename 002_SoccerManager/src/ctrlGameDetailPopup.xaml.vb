' Code-behind for a popup that shows one game record. The caller sets GameRec and then calls
' OpenPopup, which binds that record as the data context of GameDetailGrid and opens
' GameDetailPopup. The close button hides it again, and the thumb handlers pass drag events to
' clsUtilityLib so the popup can be moved.
Imports System.Windows
Imports System.Windows.Data

Partial Public Class ctrlGameDetailPopup
    Private myGame As clsGameRec
    Private util As New clsUtilityLib

    ''' <summary>
    ''' OpenPopup reads myGame only when it runs, so set this first; assigning a new record later
    ''' does not rebind an open popup.
    ''' </summary>
    Public WriteOnly Property GameRec() As clsGameRec
        Set(value As clsGameRec)
            myGame = value
        End Set

    End Property

    Private Sub ctrlGameDetailPopup_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
    End Sub

    Public Sub OpenPopup()
        Try
            Dim myBinding As New Binding
            With myBinding
                .Source = myGame
            End With

            ' A Binding with no Path targets the source object itself, so the grid's child
            ' bindings resolve against the record's properties.
            GameDetailGrid.SetBinding(FrameworkElement.DataContextProperty, myBinding)
            GameDetailPopup.IsOpen = True
        Catch ex As Exception
            ' Prefixes the message with class and method, e.g. "ctrlGameDetailPopup.OpenPopup->"
            ' plus the original text, and keeps the original as the inner exception.
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub cmdCloseGameDetail_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        GameDetailPopup.IsOpen = False
    End Sub


    ''' <summary>
    ''' The empty Catch drops a failed drag step, leaving the popup where it was instead of raising
    ''' an error.
    ''' </summary>
    Private Sub GameDetailsThumb_DragDelta(sender As Object, e As System.Windows.Controls.Primitives.DragDeltaEventArgs)
        Try
            util.ThumbDragDelta(GameDetailPopup, e)
        Catch

        End Try
    End Sub


    Private Sub GameDetailsThumb_DragStarted(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.DragStartedEventArgs)
        Try
            util.ThumbDragStarted(GameDetailsThumb)
        Catch

        End Try
    End Sub

    Private Sub GameDetailsThumb_DragCompleted(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.DragCompletedEventArgs)
        Try
            util.ThumbDragCompleted(GameDetailsThumb)
        Catch

        End Try
    End Sub

End Class
