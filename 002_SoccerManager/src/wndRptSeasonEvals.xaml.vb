' Lists every season of the team passed in through TeamRec in the dgEvals grid, filled once when
' the window loads.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Partial Public Class wndRptSeasonEvals

    Private notify As clsNotify
    Private myTeam As clsTeamRec
    Private season As clsSeasons
    Private mySeason As clsSeasonRec

    Private Sub wndRptSeasonEvals_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            notify = New clsNotify
            season = New clsSeasons
            mySeason = New clsSeasonRec

            ' TeamRec must be set before the window is shown; notify exists already, so this error
            ' can be reported by the Catch.
            If myTeam Is Nothing Then Throw New Exception("Programming Error! No Team passed in to window.")

            lblTeam.Content = myTeam.Team_Name

            CreateRpt()
        Catch ex As Exception
            Dim ErrHandle As New clsErrorHandler
            Dim ErrorString As String = System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not load window.", ErrorString, CStr(ErrHandle.InsertError(ErrorString)), "Program Error")
        End Try
    End Sub

    Private Sub CreateRpt()
        Try
            Dim lstSeasons As New ObjectModel.ObservableCollection(Of clsSeasonRec)
            Dim myBinding As New Binding

            lstSeasons = season.GetSeasonsForTeam(myTeam.Team_ID, Nothing, True)

            dgEvals.DataContext = lstSeasons
            ' A Binding with no Path makes ItemsSource the DataContext itself, the team's season
            ' list.
            dgEvals.SetBinding(ItemsControl.ItemsSourceProperty, myBinding)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Public WriteOnly Property TeamRec() As clsTeamRec
        Set(ByVal value As clsTeamRec)
            myTeam = value
        End Set
    End Property

End Class
