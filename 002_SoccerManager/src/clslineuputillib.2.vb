Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Windows.Controls

Public Class clsLineupUtilLib


    Public Sub FillTeamsComboBox(ByRef cbTeams As ComboBox)
        Try
            'create list of teams
            Dim lstTeams As New ObservableCollection(Of clsTeamRec)
            Dim myteam As New clsTeams
            'get list of teams from Teams Table
            lstTeams = myteam.GetTeamsAll
            'clear cbTeams
            cbTeams.Items.Clear()
            'iterate through each team to fill cbTeams
            For Each team In lstTeams
                ' SelectedValuePath and DisplayMemberPath below name these anonymous-type
                ' properties, so renaming Key or Value breaks selection and display.
                cbTeams.Items.Add(New With {.Key = team.Team_ID, .Value = team.Team_Name})
            Next
            cbTeams.SelectedValuePath = "Key"
            cbTeams.DisplayMemberPath = "Value"
            'set default selected value of cbTeams to 1
            cbTeams.SelectedValue = 1
        Catch ex As Exception
            ' Prefix the class and method name and keep the original exception as InnerException,
            ' so the caller's message shows the call path.
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

End Class
