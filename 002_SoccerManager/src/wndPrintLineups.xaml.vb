' Shows one game's lineups, one control per break, and prints them. The caller must set GameRec
' before the window loads. The Loaded handler then looks up the game's season, fills the header
' labels, and gives each lineup control the game, its break number and the season. The print
' button sizes the content grid to the chosen page and sends it to the printer. Both handlers log
' any failure and report it through notify.
Imports System.Windows
Public Class wndPrintLineups
    Private myGame As clsGameRec
    Private mySeason As clsSeasonRec
    Private notify As clsNotify
    Private util As clsUtilityLib

    Private Sub wndPrintLineups_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            Dim seasons As New clsSeasons
            ' Created before anything that can throw, because the Catch block uses notify to
            ' report the error.
            notify = New clsNotify
            util = New clsUtilityLib
            If myGame Is Nothing Then
                ' Thrown when GameRec was never set, which sends control to the Catch block and
                ' leaves every control unfilled.
                Throw New Exception("Programming Error! Game not passed in to form.")
            Else
                mySeason = seasons.GetSeasonForSeasonID(myGame.Season_ID)
                lblTeamSeason.Content = mySeason.Team_Name & " - " & mySeason.Season_Name
                lblGameInfo.Content = util.FormatDate(myGame.Game_Date) & " - " & myGame.Played_Against
                'populate first breaks lineup control for printing
                CtrlPrintLineup1.GameRec = myGame
                CtrlPrintLineup1.Break_Number = 1
                CtrlPrintLineup1.SeasonRec = mySeason
                'populate second breaks lineup control for printing
                CtrlPrintLineup2.GameRec = myGame
                CtrlPrintLineup2.Break_Number = 2
                CtrlPrintLineup2.SeasonRec = mySeason
                'now handle situations where we have more than 2 breaks
                If mySeason.Number_Of_Breaks > 2 Then
                    'populate third break control
                    CtrlPrintLineup3.GameRec = myGame
                    CtrlPrintLineup3.Break_Number = 3
                    CtrlPrintLineup3.SeasonRec = mySeason
                    'populate fourth break control
                    CtrlPrintLineup4.GameRec = myGame
                    CtrlPrintLineup4.Break_Number = 4
                    CtrlPrintLineup4.SeasonRec = mySeason
                Else
                    'hide breaks we don't need
                    CtrlPrintLineup3.Visibility = Visibility.Hidden
                    CtrlPrintLineup4.Visibility = Visibility.Hidden
                End If
            End If
        Catch ex As Exception
            Dim myErr As New clsErrorHandler
            ' The message has the form "ClassName.MethodName->error text". The value InsertError
            ' returns is converted to a string and passed on with it.
            Dim msg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." &
                System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not load window.",
                                     msg,
                                     CStr(myErr.InsertError(msg)),
                                     "Program Error")
        End Try
    End Sub

    Private Sub cmdPrint_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim pDlg As New System.Windows.Controls.PrintDialog
            'get orientation
            If rdoLandscape.IsChecked Then
                pDlg.PrintTicket.PageOrientation = System.Printing.PageOrientation.Landscape
            Else
                pDlg.PrintTicket.PageOrientation = System.Printing.PageOrientation.Portrait
            End If
            ' Only an explicit True from the dialog prints, so Cancel or closing the dialog does
            ' nothing.
            If pDlg.ShowDialog = True Then
                ' Measure, Arrange and UpdateLayout lay the grid out to the printable area, so the
                ' page matches the printer's size and not the window's.
                ContentGrid.Measure(New System.Windows.Size(pDlg.PrintableAreaWidth, pDlg.PrintableAreaHeight))
                ContentGrid.Arrange(New System.Windows.Rect(New System.Windows.Point(0, 0),
                                    New System.Windows.Size(pDlg.PrintableAreaWidth, pDlg.PrintableAreaHeight)))
                ContentGrid.UpdateLayout()
                pDlg.PrintVisual(ContentGrid, "Lineups")
            End If
        Catch ex As Exception
            Dim myErr As New clsErrorHandler
            Dim msg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." &
                System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not print lineups.",
                                     msg,
                                     CStr(myErr.InsertError(msg)),
                                     "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Write-only input that must be set before the window is shown, since the Loaded handler reads
    ''' it.
    ''' </summary>
    Public WriteOnly Property GameRec As clsGameRec
        Set(value As clsGameRec)
            myGame = value
        End Set
    End Property
End Class
