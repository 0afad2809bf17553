' Reports, for a team handed in through TeamRec, every practice of the chosen player in the
' seasons of the chosen season types, with attendance and totals. Loaded fills the player combo
' box and selects its first entry, defines the grid columns and fills the season type list. After
' that, CreateRpt rebuilds the grid and totals whenever either selection changes. Helper methods
' rethrow errors with a "Class.Method->" prefix, and the event handlers log the combined message
' through clsErrorHandler and show it through clsNotify.
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports System.Windows.Data

Partial Public Class wndRptPlayerPractices
    Dim notify As clsNotify
    Dim myTeam As clsTeamRec
    Dim player As clsPlayers
    Dim myPlayer As clsPlayerRec
    Dim bWindowLoaded As Boolean = False

    Private Sub wndRptPlayerPractices_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            notify = New clsNotify
            player = New clsPlayers
            myPlayer = New clsPlayerRec

            ' TeamRec must be set before the window loads, or this error is shown as "Could not
            ' load window."
            If myTeam Is Nothing Then
                Throw New Exception("Programming Error! No Team passed in to window.")
            End If

            lblTeam.Content = myTeam.Team_Name
            ' SetupWindow runs before LoadSeasonTypes so that myPlayer is already set when
            ' selecting season types fires lstSeasonTypes_SelectionChanged and builds the report.
            SetupWindow()
            SetupDataGrid()
            LoadSeasonTypes()
            ' Selecting the types builds the report; a team whose seasons have no type selects none.
            If lstSeasonTypes.SelectedItems.Count = 0 AndAlso myPlayer IsNot Nothing Then CreateRpt()
            ' Set last, so the player handler ignores the selection made by SetupWindow when it
            ' sets SelectedIndex to 0, and the report is not built before the season types exist.
            bWindowLoaded = True
        Catch ex As Exception
            Dim handler As New clsErrorHandler
            Dim sFullErrDesc As String = Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod.Name + "->" + ex.Message
            notify.ErrorNotification("Could not load window.", sFullErrDesc, handler.InsertError(sFullErrDesc), "Program Error")
        End Try
    End Sub

    Sub LoadSeasonTypes()
        Try
            Dim util As New clsLineupUtilLib
            util.FillSeasonTypesListBox(lstSeasonTypes, myTeam.Team_ID, True)
        Catch ex As Exception
            ' The original exception stays as the inner exception, and each level adds its own
            ' prefix. A failure here is reported as
            ' "wndRptPlayerPractices.wndRptPlayerPractices_Loaded->wndRptPlayerPractices.LoadSeasonTypes->"
            ' followed by the message.
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Sub

    Sub SetupWindow()
        Try
            Dim aryPlayersForTeam As New ObservableCollection(Of clsPlayerRec)

            aryPlayersForTeam = player.GetPlayersForTeamID(myTeam.Team_ID, False)

            cbPlayers.DataContext = aryPlayersForTeam
            Dim bindPlyr = New Binding
            ' An empty Binding makes ItemsSource the DataContext itself, so the combo box lists
            ' the collection returned by GetPlayersForTeamID.
            cbPlayers.SetBinding(ComboBox.ItemsSourceProperty, bindPlyr)
            cbPlayers.SelectedValuePath = "Player_ID"
            cbPlayers.DisplayMemberPath = "Player_Full_Name"

            cbPlayers.SelectedIndex = 0
            ' If the team has no players, SelectedItem is Nothing and so is myPlayer, which the
            ' check in the Loaded handler tests before building the report.
            myPlayer = cbPlayers.SelectedItem

        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Sub

    Sub SetupDataGrid()
        ' Each column binds by name to a property of clsPlayerPracticeRec, and the Date column
        ' uses the formatted string rather than the Date value.
        dgPractices.Columns.Clear()

        Dim txtPracticeCol As New DataGridTextColumn()
        txtPracticeCol.Header = "Season"
        txtPracticeCol.Binding = New Binding("Season_Name")
        dgPractices.Columns.Add(txtPracticeCol)

        txtPracticeCol = New DataGridTextColumn()
        txtPracticeCol.Header = "Date"
        txtPracticeCol.Binding = New Binding("Practice_Date_Str")
        dgPractices.Columns.Add(txtPracticeCol)

        txtPracticeCol = New DataGridTextColumn()
        txtPracticeCol.Header = "Day"
        txtPracticeCol.Binding = New Binding("Practice_Day")
        dgPractices.Columns.Add(txtPracticeCol)

        txtPracticeCol = New DataGridTextColumn()
        txtPracticeCol.Header = "Practice"
        txtPracticeCol.Binding = New Binding("Short_Description")
        dgPractices.Columns.Add(txtPracticeCol)

        txtPracticeCol = New DataGridTextColumn()
        txtPracticeCol.Header = "Attended?"
        txtPracticeCol.Binding = New Binding("Player_Attended")
        dgPractices.Columns.Add(txtPracticeCol)

    End Sub

    Sub CreateRpt()
        Dim seasons As clsSeasons
        Dim aryAllSeasons As ObservableCollection(Of clsSeasonRec)
        Dim dataBindGrid As Binding
        Dim aryPracticesInSeason As ObservableCollection(Of clsPracticeRec)
        Dim practicePlan As clsPracticePlan
        Dim prac As clsPracticeRec
        Dim rpt As clsPlayerPracticeRec
        Dim LRec As clsSeasonTypeRec
        Dim aryListRpt As ObservableCollection(Of clsPlayerPracticeRec)
        Dim iNumPracs As Integer = 0
        Dim iNumPracsMissed As Integer = 0

        Try
            seasons = New clsSeasons
            aryAllSeasons = New ObservableCollection(Of clsSeasonRec)
            dataBindGrid = New Binding
            Dim selSeasonTypes As New List(Of Integer)
            practicePlan = New clsPracticePlan
            aryPracticesInSeason = New ObservableCollection(Of clsPracticeRec)
            prac = New clsPracticeRec
            rpt = New clsPlayerPracticeRec
            aryListRpt = New ObservableCollection(Of clsPlayerPracticeRec)

            ' With no season type selected, Nothing is passed instead of an empty list.
            If lstSeasonTypes.SelectedItems.Count > 0 Then
                For Each LRec In lstSeasonTypes.SelectedItems
                    selSeasonTypes.Add(LRec.Season_Type_ID)
                Next
                aryAllSeasons = seasons.GetSeasonsForTeamAndPlayerID(myTeam.Team_ID, myPlayer.Player_ID, selSeasonTypes)
            Else
                aryAllSeasons = seasons.GetSeasonsForTeamAndPlayerID(myTeam.Team_ID, myPlayer.Player_ID, Nothing)
            End If

            ' Adds one report row per practice of each returned season, counting all practices and
            ' the missed ones as it goes.
            For Each s As clsSeasonRec In aryAllSeasons
                aryPracticesInSeason = practicePlan.GetPracticesForSeason(s.Season_ID, True)

                For Each prac In aryPracticesInSeason
                    rpt = New clsPlayerPracticeRec
                    rpt.Season_Name = s.Season_Name
                    rpt.Practice_Date = prac.Practice_Date
                    rpt.Short_Description = prac.Short_Description
                    rpt.Player_Attended = practicePlan.DidPlayerAttendPractice(prac.Practice_Plan_ID, myPlayer.Player_ID)
                    If rpt.Player_Attended = False Then
                        iNumPracsMissed += 1
                    End If
                    iNumPracs += 1
                    aryListRpt.Add(rpt)
                Next
            Next

            'Sort Report List newest to oldest
            Dim sortedData = From myList In aryListRpt Order By myList.Practice_Date Descending
            'Bind sorted data to grid control
            dgPractices.DataContext = sortedData
            ' The empty Binding makes ItemsSource the sorted query held in DataContext, so the
            ' grid shows the rows newest first.
            dgPractices.SetBinding(ItemsControl.ItemsSourceProperty, dataBindGrid)

            'Bind Totals to window
            txtTotalPracs.Text = iNumPracs
            txtTotalMissed.Text = iNumPracsMissed
            If iNumPracs = 0 Then
                txtAttendance.Text = "0.0%"
            Else
                ' "#0.00%" multiplies by 100. For example, 10 practices with 3 missed gives 7 / 10
                ' = 0.7, shown as "70.00%". Because the zero case is handled first, no division by
                ' zero happens.
                txtAttendance.Text = Format(CDbl(iNumPracs - iNumPracsMissed) / CDbl(iNumPracs), "#0.00%")
            End If

        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Exceptions are reported here, as in the season-type handler.
    ''' </summary>
    Private Sub cbPlayers_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            ' Changes made during setup, before the window finishes loading, are ignored.
            If bWindowLoaded = True Then
                myPlayer = cbPlayers.SelectedItem
                CreateRpt()
            End If
        Catch ex As Exception
            Dim handler As New clsErrorHandler
            Dim sFullErrDesc As String = Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod.Name + "->" + ex.Message
            notify.ErrorNotification("Could not create report.", sFullErrDesc, handler.InsertError(sFullErrDesc), "Program Error")
        End Try
    End Sub

    Private Sub lstSeasonTypes_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            ' This handler has no loaded check, so it also runs while LoadSeasonTypes selects the
            ' types. That is how the report is first built.
            CreateRpt()
        Catch ex As Exception
            Dim handler As New clsErrorHandler
            Dim sFullErrDesc As String = Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod.Name + "->" + ex.Message
            notify.ErrorNotification("Could not create report.", sFullErrDesc, handler.InsertError(sFullErrDesc), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Write-only: the caller sets the team before showing the window, and nothing reads it back
    ''' from outside.
    ''' </summary>
    Public WriteOnly Property TeamRec As clsTeamRec
        Set(value As clsTeamRec)
            myTeam = value
        End Set
    End Property
End Class
