' A WPF dialog that copies one team's season into a new named season, and can also bring along
' that season's players and formations. On load it creates its helper objects and fills the team
' and season combo boxes. If the caller set both Team_ID and Season_ID before showing it, those
' values are preselected. Picking another team refills the seasons list. Save creates the new
' season first, copies players and schemes under the returned id, reports the counts and closes
' with a True dialog result.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls


Public Class wndCopySeason
    Private myutil As clsLineupUtilLib
    Private season As clsSeasons
    ''' <summary>
    ''' A value of -1 means no preselection. It is set through Season_ID and read only when the
    ''' window loads.
    ''' </summary>
    Private iSeasonID As Integer = -1
    Private iTeamID As Integer = -1
    Private notify As clsNotify
    Private util As clsUtilityLib

    Private Sub wndCopySeason_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            myutil = New clsLineupUtilLib
            season = New clsSeasons
            notify = New clsNotify
            util = New clsUtilityLib

            Call FillComboBoxes()
            Call DisplayMsg("Window Loaded!", True)
        Catch ex As Exception
            Dim myerr As New clsErrorHandler
            ' Reflection builds a "ClassName.MethodName->" prefix, so the logged and displayed
            ' message names the place of failure.
            Dim msg As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            Dim errorInserted As String = myerr.InsertError(msg)
            notify.ErrorNotification("Could not load window.", msg, errorInserted, "Program Error")
        End Try
    End Sub

    Private Sub FillComboBoxes()
        Try
            Call myutil.FillTeamsComboBox(cbTeams)
            ' Seasons are filled for whatever team the team combo currently selects, which may be
            ' none.
            Call myutil.FillSeasonsComboBox(cbSeasons, cbTeams.SelectedValue)

            ' Both ids must be positive. If either one is still -1, the default selections stay.
            If iTeamID > 0 And iSeasonID > 0 Then
                cbTeams.SelectedValue = iTeamID
                ' The seasons list is refilled after the team changes, because otherwise iSeasonID
                ' would be looked up among the previous team's seasons.
                Call myutil.FillSeasonsComboBox(cbSeasons, cbTeams.SelectedValue)
                cbSeasons.SelectedValue = iSeasonID
            End If

        Catch ex As Exception
            ' The error is wrapped and rethrown so the Loaded handler logs and shows it with this
            ' method's prefix.
            Throw New Exception("frmCopySeason.FillComboBoxes->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Refilling the seasons box on each team change keeps the copy source limited to that team's
    ''' seasons.
    ''' </summary>
    Private Sub cbTeams_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            Call myutil.FillSeasonsComboBox(cbSeasons, cbTeams.SelectedValue)
        Catch ex As Exception
            Dim myerr As New clsErrorHandler
            Dim sMsg As String = "frmCopySeason.cbTeams_SelectedIndexChanged->" & ex.Message
            notify.ErrorNotification("Problem with selection.", sMsg, myerr.InsertError(sMsg), "Program Error")
        End Try

    End Sub

    Private Sub cmdSave_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            Dim newSeasID As Integer = -1
            Dim nbrPlyrs As Integer = 0
            Dim lstPlyrs As clsPlayers
            Dim lstSchems As clsSchemes
            Dim nbrSchemCopied As Integer = 0

            ' Only the new season name is required. A blank or whitespace-only name stops before
            ' anything is copied.
            If txtNewSeason.Text.Trim <> "" Then
                newSeasID = season.CopySeason(cbTeams.SelectedValue, cbSeasons.SelectedValue, txtNewSeason.Text.Trim, txtNewSeasonDesc.Text.Trim)

                ' CopySeason returns -1 on failure, and any value of 0 or greater counts as
                ' success. Players and formations are copied from the selected source season to
                ' newSeasID only after the new season exists.
                If newSeasID > -1 Then
                    If chkPlayers.IsChecked Then
                        lstPlyrs = New clsPlayers
                        nbrPlyrs = lstPlyrs.CopyPlayersToNewSeason(cbSeasons.SelectedValue, newSeasID)
                    End If
                    If chkFormations.IsChecked Then
                        lstSchems = New clsSchemes
                        nbrSchemCopied = lstSchems.CopySchemesToSeason(cbSeasons.SelectedValue, newSeasID)
                    End If
                    Call DisplayMsg("Copied Season!", True)
                    ' A count stays 0 when its checkbox is unchecked. For example, with only
                    ' players ticked and 12 copied, the message reads "Copied 12 players." and
                    ' then "Copied 0 formations."
                    notify.SuccessNotification("Successfully copied season!" & vbNewLine & "Copied " & nbrPlyrs & " players." & vbNewLine & "Copied " & nbrSchemCopied & " formations.", "Success")
                    ' Setting DialogResult closes the dialog and hands True back to the caller of
                    ' ShowDialog.
                    Me.DialogResult = True
                Else
                    Call DisplayMsg("Could not copy season.", False)
                    notify.WarningNotification("Could not Copy Season.", "Error")
                End If
            Else
                notify.WarningNotification("Please enter a new season name!", "Missing Data Values")
            End If

        Catch ex As Exception
            Dim myerr As New clsErrorHandler
            Dim sMsg As String = "frmCopySeason.cmdCopySeason_Click->" & ex.Message
            notify.ErrorNotification("Could not copy season.", sMsg, myerr.InsertError(sMsg), "Program Error")
        End Try

    End Sub
    Private Sub TextBox_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            Dim tb As TextBox = CType(sender, TextBox)
            ' Selecting all text on focus means typing replaces the old value. A sender that is
            ' not a TextBox throws, and that error is ignored.
            tb.SelectAll()
        Catch ex As Exception
            ex = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Must be set before the window loads, together with Team_ID, or no preselection happens.
    ''' </summary>
    Public WriteOnly Property Season_ID() As Integer
        Set(ByVal value As Integer)
            iSeasonID = value
        End Set
    End Property

    Public WriteOnly Property Team_ID() As Integer
        Set(ByVal value As Integer)
            iTeamID = value
        End Set
    End Property
    Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)
        Try
            lblActivityMsg.Content = util.AddTimeToMsg(sMsg)
            ' Chooses the success or error style from the window's resources. FindResource throws
            ' if the key is missing, and that error is rethrown with this method's name.
            statMsgs.Style = IIf(bIsSuccessMsg, Me.FindResource("ActivityMsgSuccess"), Me.FindResource("ActivityMsgError"))
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

End Class
