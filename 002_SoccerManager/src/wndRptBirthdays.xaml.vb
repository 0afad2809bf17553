' Shows a birthday report for players in two grids: those with a NextBirthday value, sorted by it,
' and those without one. On Loaded the window fills the team ComboBox, runs DoReport once, and
' only then sets bWindowLoaded. The checkbox and ComboBox handlers rerun DoReport only after that
' flag is set, so selection events raised while the ComboBox is being filled do not trigger extra
' reports. Helper methods rethrow errors with a "Class.Method->" prefix, and the event handlers
' log them through clsErrorHandler and report them through clsNotify.
Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Public Class wndRptBirthdays

    Dim player As clsPlayers
    Dim lstPlayers As ObservableCollection(Of clsPlayerRec)
    Dim notify As clsNotify
    Dim myutil As clsLineupUtilLib

    ''' <summary>
    ''' -1 means no team was passed in through Team_ID, so the ComboBox keeps the default selection
    ''' that FillTeamsComboBox sets.
    ''' </summary>
    Dim iTeamID As Integer = -1
    ''' <summary>
    ''' Stays False until Loaded finishes, which lets every change handler skip DoReport during
    ''' setup.
    ''' </summary>
    Dim bWindowLoaded As Boolean = False

    Private Sub wndRptBirthdays_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try

            'instantiate classes
            player = New clsPlayers
            ' This placeholder list is replaced by each DoReport call.
            lstPlayers = New ObservableCollection(Of clsPlayerRec)
            notify = New clsNotify
            myutil = New clsLineupUtilLib

            'fill team ComboBox
            FillTeamComboBox()

            'show report
            Call DoReport()

            'set flag
            bWindowLoaded = True

        Catch ex As Exception
            Dim myerror As New clsErrorHandler
            ' Builds a message such as "wndRptBirthdays.wndRptBirthdays_Loaded->" followed by the
            ' original exception text.
            Dim eMsg As String = MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not load window.", eMsg, myerror.InsertError(eMsg), "Program Error")
        End Try
    End Sub

    Private Sub FillTeamComboBox()
        Try

            'fill team ComboBox
            myutil.FillTeamsComboBox(Me.cbTeams)
            ' Only a positive ID overrides the default. For example, Team_ID = 3 set before the
            ' window loads selects team 3, while -1 leaves value 1 selected.
            If iTeamID > 0 Then Me.cbTeams.SelectedValue = iTeamID

        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Both grids read the same player list. Each grid's DataContext is a LINQ query, and an empty
    ''' Binding binds ItemsSource to that DataContext itself. The queries are evaluated when the
    ''' grids enumerate them.
    ''' </summary>
    Private Sub DoReport()
        Try

            Dim bind As New Binding

            'get players
            If Me.chkAllTeams.IsChecked Then
                ' When all teams are checked, the team ComboBox selection is ignored entirely.
                lstPlayers = player.GetAllPlayers(False, Me.chkShowActive.IsChecked)
            Else
                ' SelectedValue is the Key of the anonymous item, which is the team's Team_ID,
                ' converted implicitly to the parameter type.
                lstPlayers = player.GetPlayersForTeamID(Me.cbTeams.SelectedValue, Me.chkShowActive.IsChecked)
            End If

            'get players with birthdays
            Dim lstBday = From allplyrs In lstPlayers Where allplyrs.NextBirthday IsNot Nothing Select allplyrs Order By allplyrs.NextBirthday

            'fill players with birthdays
            dgBdays.DataContext = lstBday
            ' The same path-less Binding is reused for both grids because it carries no source of
            ' its own.
            dgBdays.SetBinding(ItemsControl.ItemsSourceProperty, bind)

            'get players with missing birthdays
            Dim lstNoBday = From allplyrs In lstPlayers Where allplyrs.NextBirthday Is Nothing Select allplyrs

            'fill players with missing birthdays
            Me.dgMissingBdays.DataContext = lstNoBday
            dgMissingBdays.SetBinding(ItemsControl.ItemsSourceProperty, bind)

        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub chkShowActive_Checked(sender As Object, e As RoutedEventArgs)
        Try
            'if window is loaded
            If bWindowLoaded = True Then
                ' Toggling the active filter on or off reruns the whole query against the current
                ' team choice.
                Call DoReport()
            End If
        Catch ex As Exception
            Dim myerror As New clsErrorHandler
            Dim eMsg As String = MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Problem with selection.", eMsg, myerror.InsertError(eMsg), "Program Error")
        End Try
    End Sub

    Private Sub chkShowActive_Unchecked(sender As Object, e As RoutedEventArgs)
        Try
            'if window is loaded
            If bWindowLoaded = True Then
                Call DoReport()
            End If
        Catch ex As Exception
            Dim myerror As New clsErrorHandler
            Dim eMsg As String = MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Problem with selection.", eMsg, myerror.InsertError(eMsg), "Program Error")
        End Try
    End Sub

    Private Sub chkAllTeams_Checked(sender As Object, e As RoutedEventArgs)
        Try
            'if window is loaded
            If bWindowLoaded = True Then
                'disable the cbTeams 
                Me.cbTeams.IsEnabled = False
                ' The ComboBox is disabled because DoReport ignores it while all teams are shown.
                Call DoReport()
            End If
        Catch ex As Exception
            Dim myerror As New clsErrorHandler
            Dim eMsg As String = MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Problem with selection.", eMsg, myerror.InsertError(eMsg), "Program Error")
        End Try
    End Sub

    Private Sub chkAllTeams_Unchecked(sender As Object, e As RoutedEventArgs)
        Try
            'if window is loaded
            If bWindowLoaded = True Then
                'enable the cbTeams 
                Me.cbTeams.IsEnabled = True
                ' Re-enabling the ComboBox restores its selection as the team filter for the new
                ' report.
                Call DoReport()
            End If
        Catch ex As Exception
            Dim myerror As New clsErrorHandler
            Dim eMsg As String = MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Problem with selection.", eMsg, myerror.InsertError(eMsg), "Program Error")
        End Try
    End Sub

    Private Sub cbTeams_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            'if window is loaded
            If bWindowLoaded = True Then
                ' FillTeamsComboBox changes the selection while the ComboBox is being filled, so
                ' this guard keeps those changes from running extra reports.
                Call DoReport()
            End If

        Catch ex As Exception
            Dim myerror As New clsErrorHandler
            Dim eMsg As String = MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Problem with selection.", eMsg, myerror.InsertError(eMsg), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' This value is read only in FillTeamComboBox during Loaded, so it must be set before the
    ''' window loads to take effect.
    ''' </summary>
    Public WriteOnly Property Team_ID As Integer
        Set(value As Integer)
            Me.iTeamID = value
        End Set
    End Property

End Class
