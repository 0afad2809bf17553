Public Class wndAbout
    Private Sub wndAbout_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            'Load up the main window name and version into the labels
            Me.lblAppName.Content = My.Application.Info.ProductName
            Me.lblAppVersion.Content = My.Application.Info.Version

        Catch ex As Exception
            ' Errors are only reported here, so the window still opens, possibly with empty
            ' labels.
            MsgBox("Could not load window->" & ex.Message)
        End Try
    End Sub
End Class
