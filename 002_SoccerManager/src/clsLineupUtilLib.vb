Imports System.Collections.ObjectModel
Imports System.Windows.Controls

''' <summary>
''' Fills WPF combo boxes and list boxes with teams, seasons, players and season types. Errors are
''' rethrown with the "Class.Method-&gt;" prefix.
''' </summary>
Public Class clsLineupUtilLib
    ''' <summary>
    ''' The values are LimitBySeason = 0, LimitByTeam = 1 and LimitByNothing = 2. They choose which
    ''' player query FillPlayersComboBox runs.
    ''' </summary>
    Public Enum LimitPlayerResults
        LimitBySeason = 0
        LimitByTeam
        LimitByNothing
    End Enum
    Private sOutText As String = "Out"
    Private util As New clsUtilityLib

    Public Sub FillTeamsComboBox(ByRef cbTeams As ComboBox)
        Try
            Dim oTeamCls As New clsTeams
            Dim myObservableCollection As New ObservableCollection(Of clsTeamRec)

            myObservableCollection = oTeamCls.GetTeams()

            ' Bind the ComboBox to all the team Items in the collection
            cbTeams.DataContext = myObservableCollection
            ' A Binding with no Path binds to the DataContext itself, so ItemsSource becomes the
            ' whole collection just set there.
            Dim myBinding As New System.Windows.Data.Binding()
            cbTeams.SetBinding(ItemsControl.ItemsSourceProperty, myBinding)

            'set which column to pull the pulldown values, and which column
            'to show in the pulldown
            cbTeams.SelectedValuePath = "Team_ID"
            ' These are property names of clsTeamRec looked up at run time. Renaming a property
            ' breaks the list without a compile error.
            cbTeams.DisplayMemberPath = "Team_Name"

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)

        End Try
    End Sub

    ''' <summary>
    ''' Works the same way as FillTeamsComboBox, but for a ListBox.
    ''' </summary>
    Public Sub FillTeamsListBox(ByRef lstTeams As ListBox)
        Try
            Dim oTeamCls As New clsTeams
            Dim myObservableCollection As New ObservableCollection(Of clsTeamRec)

            myObservableCollection = oTeamCls.GetTeams()

            ' Bind the ListBox to all the team Items in the collection
            lstTeams.DataContext = myObservableCollection
            Dim myBinding As New System.Windows.Data.Binding()
            lstTeams.SetBinding(ItemsControl.ItemsSourceProperty, myBinding)

            'set which column to pull the values, and which column
            'to show in the listbox
            lstTeams.SelectedValuePath = "Team_ID"
            lstTeams.DisplayMemberPath = "Team_Name"

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)

        End Try
    End Sub

    Public Sub FillSeasonsComboBox(ByRef cbSeasons As ComboBox, ByVal iTeamID As Int32)
        Try
            Dim oSeasonCls As New clsSeasons
            Dim myObservableCollection As New ObservableCollection(Of clsSeasonRec)

            myObservableCollection = oSeasonCls.GetSeasonsForTeam(iTeamID, Nothing, True)

            ' Bind the ComboBox to all the season Items in the collection
            cbSeasons.DataContext = myObservableCollection
            Dim myBinding As New System.Windows.Data.Binding()
            cbSeasons.SetBinding(ItemsControl.ItemsSourceProperty, myBinding)

            'set which column to pull the pulldown values, and which column
            'to show in the pulldown
            cbSeasons.SelectedValuePath = "Season_ID"
            ' Season_ID and Season_Name must match the clsSeasonRec property names, because they
            ' are resolved only at run time.
            cbSeasons.DisplayMemberPath = "Season_Name"

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)

        End Try
    End Sub

    ''' <summary>
    ''' Only the ID that matches LimitBy is used. bOnlyGetActive and bFirstRowNull only take effect
    ''' with LimitByNothing.
    ''' </summary>
    Public Sub FillPlayersComboBox(ByRef cbPlayers As ComboBox, ByVal LimitBy As LimitPlayerResults, _
                                   Optional ByVal iSeasonID As Int32 = -1, Optional ByVal iTeamID As Int32 = -1, Optional ByVal bOnlyGetActive As Boolean = False, Optional ByVal bFirstRowNull As Boolean = False)
        Try
            Dim oPlayerCls As New clsPlayers
            Dim myObservableCollection As New ObservableCollection(Of clsPlayerRec)

            If LimitBy = LimitPlayerResults.LimitBySeason Then
                ' The default iSeasonID of -1 is passed through unchanged, so a caller using
                ' LimitBySeason must supply a real season.
                myObservableCollection = oPlayerCls.GetPlayersForSeasonID(iSeasonID, False)

            ElseIf LimitBy = LimitPlayerResults.LimitByTeam Then
                ' The default iTeamID of -1 is passed through unchanged, so a caller using
                ' LimitByTeam must supply a real team.
                myObservableCollection = oPlayerCls.GetPlayersForTeamID(iTeamID, False)

            Else
                ' Any LimitBy value other than season or team lands here, including
                ' LimitByNothing.
                myObservableCollection = oPlayerCls.GetAllPlayers(bFirstRowNull, bOnlyGetActive)
            End If


            ' Bind the ComboBox to all the player Items in the collection
            cbPlayers.DataContext = myObservableCollection
            Dim myBinding As New System.Windows.Data.Binding()
            cbPlayers.SetBinding(ItemsControl.ItemsSourceProperty, myBinding)

            'set which column to pull the pulldown values, and which column
            'to show in the pulldown
            cbPlayers.SelectedValuePath = "Player_ID"
            ' Player_ID and Player_Full_Name must match the clsPlayerRec property names.
            cbPlayers.DisplayMemberPath = "Player_Full_Name"

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)

        End Try
    End Sub

    Public Sub FillSeasonsListBox(ByRef lstSeasons As ListBox, ByVal iTeamID As Int32)
        Try
            Dim oSeasonCls As New clsSeasons
            Dim myObservableCollection As New ObservableCollection(Of clsSeasonRec)

            myObservableCollection = oSeasonCls.GetSeasonsForTeam(iTeamID, Nothing, True)

            ' Bind the ListBox to all the season Items in the collection
            lstSeasons.DataContext = myObservableCollection
            Dim myBinding As New System.Windows.Data.Binding()
            lstSeasons.SetBinding(ItemsControl.ItemsSourceProperty, myBinding)

            'set which column to pull the values, and which column
            'to show in the listbox
            lstSeasons.SelectedValuePath = "Season_ID"
            lstSeasons.DisplayMemberPath = "Season_Name"

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)

        End Try
    End Sub

    ''' <summary>
    ''' bAllSelected selects every item after binding. The ListBox must allow multiple selection,
    ''' because SelectAll throws when SelectionMode is Single.
    ''' </summary>
    Public Sub FillSeasonTypesListBox(ByRef lstSeasonTypes As ListBox, Optional ByVal iTeamID As Int32 = -1, Optional ByVal bAllSelected As Boolean = False)
        Try
            Dim oSeasonTypeCls As New clsSeasonType
            Dim myObservableCollection As New ObservableCollection(Of clsSeasonTypeRec)

            ' A team ID of 0 counts as a team here. Only a negative ID, including the default -1,
            ' loads every season type.
            If iTeamID > -1 Then
                myObservableCollection = oSeasonTypeCls.GetSeasonTypesForTeam(iTeamID)
            Else
                myObservableCollection = oSeasonTypeCls.GetSeasonTypes(False)
            End If

            ' Bind the ListBox to all the season type Items in the collection
            lstSeasonTypes.DataContext = myObservableCollection
            Dim myBinding As New System.Windows.Data.Binding()
            ' The binding is set before SelectAll runs, so the list already holds the items to be
            ' selected.
            lstSeasonTypes.SetBinding(ItemsControl.ItemsSourceProperty, myBinding)

            'set which column to pull the values, and which column
            'to show in the listbox
            lstSeasonTypes.SelectedValuePath = "Season_Type_ID"
            lstSeasonTypes.DisplayMemberPath = "Season_Type"

            '-----------------------------------------------------------------
            ' Select all the records in the list box
            '-----------------------------------------------------------------
            If bAllSelected Then lstSeasonTypes.SelectAll()

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)

        End Try
    End Sub

End Class
