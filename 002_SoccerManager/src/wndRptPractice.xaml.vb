' Reports practice attendance for every player in a season, as a grid and a bar chart, with a Team
' Totals row. The caller sets Season_Rec before the window loads. Loading sets the header, fills
' the season combo box with the team's seasons, selects the given season and builds the report.
' Choosing another season replaces the shared mySeason record and rebuilds the header and report.
' LoadChartData recreates the grid columns and the row list on each call, so repeated calls do not
' pile up rows.
Option Explicit On

Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Public Class wndRptPractice

    Dim practice As clsPracticePlan
    ''' <summary>
    ''' Season being reported; it is replaced by the combo box selection, and the Team_ID used to
    ''' list seasons comes from it.
    ''' </summary>
    Dim mySeason As clsSeasonRec
    Dim notify As clsNotify

    Public WriteOnly Property Season_Rec As clsSeasonRec
        Set(value As clsSeasonRec)
            mySeason = value
        End Set
    End Property

    Private Sub wndRptPractice_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            notify = New clsNotify
            practice = New clsPracticePlan
            ' Season_Rec is write-only and must be set before showing; without it only the load
            ' error is shown.
            If mySeason Is Nothing Then Throw New Exception("Programming Error! Season not passed in to this window.")
            SetSeasonHeaderText()
            LoadSeasonComboBox()
            LoadChartData()
        Catch ex As Exception
            Dim myErr As New clsErrorHandler
            Dim myTrace As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not load window.", myTrace,
                                         myErr.InsertError(myTrace), "Program Error")
        End Try
    End Sub
    Private Sub SetSeasonHeaderText()
        Try
            lblSeason.Content = mySeason.Team_Name & " - " & mySeason.Season_Name
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    Private Sub LoadSeasonComboBox()
        Try
            Dim listSeasons As ObservableCollection(Of clsSeasonRec) = New ObservableCollection(Of clsSeasonRec)
            Dim mySeasons As New clsSeasons
            Dim SeasonBind As New Binding
            ' Lists all seasons of the season's team, then selects the current one by Season_ID
            ' through SelectedValuePath.
            listSeasons = mySeasons.GetSeasonsForTeam(mySeason.Team_ID, Nothing, True)
            cbSeasons.DisplayMemberPath = "Season_Name"
            cbSeasons.SelectedValuePath = "Season_ID"
            cbSeasons.DataContext = listSeasons
            cbSeasons.SetBinding(ComboBox.ItemsSourceProperty, SeasonBind)
            cbSeasons.SelectedValue = mySeason.Season_ID
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    Private Sub LoadChartData()
        Try
            Dim PlayerBind As New Binding
            Dim players As New clsPlayers
            Dim listPlayers As ObservableCollection(Of clsPlayerRec) = New ObservableCollection(Of clsPlayerRec)
            Dim lstPracFreq As ObservableCollection(Of clsPracticeFrequencyRec) = New ObservableCollection(Of clsPracticeFrequencyRec)

            Dim totalMissed As Integer = 0
            SetupPlyrDataGrid()
            'do this first
            Dim practices As Integer = practice.GetPracticesForSeason(mySeason.Season_ID, True).Count
            Dim sums, pmissed As Integer
            If practices > 0 Then
                listPlayers = players.GetPlayersForSeasonID(mySeason.Season_ID, False)
                ' sums is the number of possible attendances, e.g. 10 practices times 2 players
                ' gives 20; totalMissed starts there and each player's misses are subtracted, so
                ' it ends as the number attended.
                sums = practices * listPlayers.Count
                totalMissed = sums
                For Each player As clsPlayerRec In listPlayers
                    pmissed = practice.GetNoPracticeCountForSeasonAndPlayer(mySeason.Season_ID, player.Player_ID)
                    totalMissed = totalMissed - pmissed
                    Dim ylist As clsPracticeFrequencyRec = New clsPracticeFrequencyRec
                    ylist.Player_Name = player.Player_Name
                    ylist.Practices_Missed = pmissed
                    ylist.Number_Practices = practices
                    If practices - pmissed > 0 Then
                        ' Attended share as a percentage, passed through Format and stored as a
                        ' Double, e.g. 1 missed of 3 gives 66.666… and then 66.67; 3 missed of 10
                        ' gives 70.
                        ylist.Attendance_Percent = Format(((practices - pmissed) / practices) * 100, "##.##")
                    Else
                        ' A player who missed every practice gets 0 without going through Format.
                        ylist.Attendance_Percent = 0
                    End If
                    lstPracFreq.Add(ylist)
                Next
            End If

            ' A totals row appears only when someone attended at least once; with no practices,
            ' sums and totalMissed both stay 0 and no row is added.
            If totalMissed > 0 Then
                Dim ylist As clsPracticeFrequencyRec = New clsPracticeFrequencyRec
                ylist.Player_Name = "Team Totals"
                ' sums minus attended is the team's total misses, e.g. 20 possible with 16
                ' attended gives 4 missed and 80 percent.
                ylist.Practices_Missed = sums - totalMissed
                ylist.Number_Practices = sums
                If totalMissed > 0 Then
                    ylist.Attendance_Percent = Format((totalMissed / sums) * 100, "##.##")
                Else
                    ylist.Attendance_Percent = 0
                End If
                lstPracFreq.Add(ylist)
            End If

            'raw data display
            dgPracticeResults.DataContext = lstPracFreq
            ' An empty Binding makes the grid show its DataContext list.
            dgPracticeResults.SetBinding(DataGrid.ItemsSourceProperty, PlayerBind)

            'bar chart display
            myChart.Title = "Attendance"
            ' With no rows, one blank record is added so the chart still has data; the grid shares
            ' this collection and shows that record too.
            If lstPracFreq.Count = 0 Then
                Dim ylist As clsPracticeFrequencyRec = New clsPracticeFrequencyRec
                lstPracFreq.Add(ylist)
            End If
            ' Reversed, so the chart lists Team Totals first and the players in reverse order.
            myChart.DataContext = lstPracFreq.Reverse
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears and re-adds the four columns on each load, so switching seasons does not duplicate
    ''' them.
    ''' </summary>
    Private Sub SetupPlyrDataGrid()
        'Player Name, Missed Practices/Total, percent attended
        dgPracticeResults.Columns.Clear()
        Dim playerName As DataGridTextColumn = New DataGridTextColumn
        playerName.Header = "Player Name"
        playerName.Binding = New Binding("Player_Name")
        dgPracticeResults.Columns.Add(playerName)

        Dim nextCol As DataGridTextColumn = New DataGridTextColumn
        nextCol.Header = "Missed Practices"
        nextCol.Binding = New Binding("Practices_Missed")
        dgPracticeResults.Columns.Add(nextCol)

        Dim nextCol2 As DataGridTextColumn = New DataGridTextColumn
        nextCol2.Header = "Total Practices"
        nextCol2.Binding = New Binding("Number_Practices")
        dgPracticeResults.Columns.Add(nextCol2)

        Dim nextCol3 As DataGridTextColumn = New DataGridTextColumn
        nextCol3.Header = "Attendance Percentage"
        nextCol3.Binding = New Binding("Attendance_Percent")
        dgPracticeResults.Columns.Add(nextCol3)

    End Sub
    ''' <summary>
    ''' There is no loaded-flag check here: any selection change, including one raised while the
    ''' combo box is filled, rebuilds the report, and a failure is reported instead of rethrown.
    ''' </summary>
    Private Sub cbSeasons_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            mySeason = cbSeasons.SelectedItem
            SetSeasonHeaderText()
            LoadChartData()
        Catch ex As Exception
            Dim myErr As New clsErrorHandler
            Dim myTrace As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not load season records.", myTrace,
                                         myErr.InsertError(myTrace), "Program Error")
        End Try
    End Sub
End Class
''' <summary>
''' One attendance row, used by both the grid and the chart; Attendance_Percent is 0 on the blank
''' placeholder record.
''' </summary>
Public Class clsPracticeFrequencyRec

    Private sPlayerName As String
    Public Property Player_Name As String
        Get
            Return sPlayerName
        End Get
        Set(value As String)
            sPlayerName = value
        End Set
    End Property
    Private iPracticesMissed As Integer
    Public Property Practices_Missed As Integer
        Get
            Return iPracticesMissed
        End Get
        Set(value As Integer)
            iPracticesMissed = value
        End Set
    End Property

    Private iNumPractices As Integer
    Public Property Number_Practices As Integer
        Get
            Return iNumPractices
        End Get
        Set(value As Integer)
            iNumPractices = value
        End Set
    End Property
    Private dAttendancePercent As Double
    Public Property Attendance_Percent As Double
        Get
            Return dAttendancePercent
        End Get
        Set(value As Double)
            dAttendancePercent = value
        End Set
    End Property
End Class
