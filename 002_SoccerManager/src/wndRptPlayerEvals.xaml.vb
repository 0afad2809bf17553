Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

''' <summary>
''' Evaluation history for players of the team given through TeamRec. Loading without a team shows a
''' load error instead.
''' </summary>
Public Class wndRptPlayerEvals

    Dim notify As clsNotify
    Dim myTeam As clsTeamRec
    Dim player As clsPlayers
    Dim myPlayer As clsPlayerRec

    Dim bWindowLoaded As Boolean = False

    Private Sub wndRptPlayerEvals_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            'instantiate classes
            notify = New clsNotify
            player = New clsPlayers
            myPlayer = New clsPlayerRec

            'if myTeam is nothing then throw error
            If myTeam Is Nothing Then
                Throw New Exception("Programming Error! No Team passed in to window.")
            Else
                Me.lblTeam.Content = myTeam.Team_Name
            End If

            'setup window
            Call SetupWindow()

            'show report for the first player
            If myPlayer IsNot Nothing Then Call CreateRpt()

            'set flag to true
            bWindowLoaded = True

        Catch ex As Exception
            Dim myerror As New clsErrorHandler
            Dim eMsg As String = MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not load window.", eMsg, myerror.InsertError(eMsg), "Program Error")
        End Try
    End Sub

    Private Sub SetupWindow()
        Try
            'get list of players for team
            Dim lstPlayers As New ObservableCollection(Of clsPlayerRec)
            ' Unlike the birthday report's active-only option, False is passed here, so inactive
            ' players are listed too.
            lstPlayers = player.GetPlayersForTeamID(myTeam.Team_ID, False)

            'fill cbPlayers
            Me.cbPlayers.DataContext = lstPlayers
            Dim bind As New Binding

            'set A binding for the ComboBox source.
            Me.cbPlayers.SetBinding(ItemsControl.ItemsSourceProperty, bind)
            Me.cbPlayers.SelectedValuePath = "Player_ID"
            Me.cbPlayers.DisplayMemberPath = "Player_Full_Name"
            ' Runs before bWindowLoaded is True, so the SelectionChanged handler ignores this
            ' change and myPlayer is set directly. Loaded checks myPlayer for Nothing before
            ' reporting.
            Me.cbPlayers.SelectedIndex = 0  'select first item
            myPlayer = cbPlayers.SelectedItem   'set myPlayer object
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Selection changes are ignored until Loaded has finished its own first report.
    ''' </summary>
    Private Sub cbPlayers_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            'if window is loaded
            If bWindowLoaded = True Then
                'get selected item and convert to a clsPlayerRec object
                myPlayer = cbPlayers.SelectedItem

                'generate report
                Call CreateRpt()
            End If
        Catch ex As Exception
            'clear grid so the previous player's evaluations are not shown
            dgEvals.DataContext = Nothing
            Dim myerror As New clsErrorHandler
            Dim eMsg As String = MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message
            notify.ErrorNotification("Could not load player evaluations.", eMsg, myerror.InsertError(eMsg), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Needs myTeam and myPlayer set. Evaluations are limited to that player within this team.
    ''' </summary>
    Private Sub CreateRpt()
        Try
            'create list
            Dim lstEval As New ObservableCollection(Of clsPlayerEval)
            'create binding object
            Dim bind As New Binding
            'get list
            lstEval = player.GetAllPlayerEvaluationsForTeam(myTeam.Team_ID, myPlayer.Player_ID)
            'fill dgEvals
            dgEvals.DataContext = lstEval
            'set A binding for the datagrid source.
            dgEvals.SetBinding(ItemsControl.ItemsSourceProperty, bind)
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Must be set before the window loads. Loaded reads it once.
    ''' </summary>
    Public WriteOnly Property TeamRec As clsTeamRec
        Set(value As clsTeamRec)
            myTeam = value
        End Set
    End Property

End Class
