' Code-behind for a popup that shows one practice record, built the same way as the game popup.
' The caller sets PracticeRec, then OpenPopup binds that record as the data context of
' PracticeDetailGrid and opens PracticeDetailPopup. The thumb handlers pass drag events to
' clsUtilityLib to move the popup, and the close button hides it.
Imports System.Windows
Imports System.Windows.Data

Partial Public Class ctrlPracticeDetailPopup
    Private myPractice As clsPracticeRec
    Private util As New clsUtilityLib


    ''' <summary>
    ''' Must be set before OpenPopup, because the binding takes whatever myPractice holds at that
    ''' moment.
    ''' </summary>
    Public WriteOnly Property PracticeRec() As clsPracticeRec
        Set(value As clsPracticeRec)
            myPractice = value
        End Set

    End Property

    Private Sub ctrlPracticeDetailPopup_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
    End Sub

    Public Sub OpenPopup()
        Try
            Dim myBinding As New Binding
            With myBinding
                .Source = myPractice
            End With

            ' With no Path, the grid's data context is the practice record itself.
            PracticeDetailGrid.SetBinding(FrameworkElement.DataContextProperty, myBinding)
            PracticeDetailPopup.IsOpen = True
        Catch ex As Exception
            ' The rethrown message starts with "ctrlPracticeDetailPopup.OpenPopup->", and the
            ' original exception is kept as the inner one.
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Any error while moving is swallowed, so a failed step just leaves the popup in place.
    ''' </summary>
    Private Sub PracticeDetailsThumb_DragDelta(sender As Object, e As System.Windows.Controls.Primitives.DragDeltaEventArgs)
        Try
            util.ThumbDragDelta(PracticeDetailPopup, e)
        Catch

        End Try
    End Sub


    Private Sub PracticeDetailsThumb_DragStarted(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.DragStartedEventArgs)
        Try
            util.ThumbDragStarted(PracticeDetailsThumb)
        Catch

        End Try
    End Sub

    Private Sub PracticeDetailsThumb_DragCompleted(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.DragCompletedEventArgs)
        Try
            util.ThumbDragCompleted(PracticeDetailsThumb)
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Unlike the game popup's close handler, this one also ignores any error raised while closing.
    ''' </summary>
    Private Sub cmdClosePracticeDetail_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            PracticeDetailPopup.IsOpen = False

        Catch

        End Try
    End Sub

End Class
