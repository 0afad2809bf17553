Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports Xceed.Wpf.Toolkit

Public Class ctrlGoalScored

    ''' <summary>
    ''' Event to notify form that our team scored a goal and accumulate players, assist, and date 
    ''' of goal.  Once info is accumulated, call the controls function to Save data
    ''' </summary>
    ''' <param name="theGoal"></param>
    ''' <remarks></remarks>
    Public Event OurGoalAdded(ByVal theGoal As clsGoalResults)
    Public Event TheirGoalAdded(ByVal theGoal As clsGoalResults)
    Public Event OurGoalUpdated(ByVal theGoal As clsGoalResults)
    Public Event TheirGoalUpdated(ByVal theGoal As clsGoalResults)

    Dim lstPlayers As ObservableCollection(Of clsPlayerRec)
    Dim bAddOurGoal As Boolean
    Dim bEditingGoal As Boolean
    Dim myGoalRec As clsGoalResults

    ''' <summary>
    ''' Number of periods. It is read only when the control loads, so it must be set before the
    ''' control is shown.
    ''' </summary>
    Public Property NumBreaks As Integer
    ''' <summary>
    ''' Minutes in each period. SetGameTimeMinMax multiplies it by the period number to get the
    ''' allowed minute range.
    ''' </summary>
    Public Property BreakTime As Integer
    ''' <summary>
    ''' Init controls when loaded
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ctrlGoalScored_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' The player lists are bound only here, so PlayerList must be assigned before the
            ' control loads. A later assignment is not picked up.
            BindPlayerList()
            txtBreakNum.Minimum = 1
            txtBreakNum.Maximum = NumBreaks
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Reset the controls for this add/update of goal
    ''' Set up for our team or theirs from passed param
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ResetControl(ByVal bIsOurTeam As Boolean)
        Try
            bEditingGoal = False
            bAddOurGoal = bIsOurTeam
            ' The period and minute keep their previous values. Only the minute range is
            ' recalculated below.
            cbPlayers.SelectedIndex = -1
            lstAssistNames.SelectedValue = ""
            cmdAddGoal.Content = "Add Goal"
            txtGoalDesc.Text = ""
            SetupForCorrectTeam()
            SetGameTimeMinMax()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Show/hide controls based on adding our goal or their goal
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetupForCorrectTeam()
        Try
            If bAddOurGoal Then
                cbPlayers.Visibility = Visibility.Visible
                lstAssistNames.Visibility = Visibility.Visible
                cmdAddAssistDropDown.Visibility = Visibility.Visible
                lblPlyrAssists.Visibility = Visibility.Visible
                lblPlayer.Visibility = Visibility.Visible
            Else
                cbPlayers.Visibility = Visibility.Collapsed
                lstAssistNames.Visibility = Visibility.Collapsed
                cmdAddAssistDropDown.Visibility = Visibility.Collapsed
                lblPlyrAssists.Visibility = Visibility.Collapsed
                lblPlayer.Visibility = Visibility.Collapsed
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Called when form is in edit mode for this goal scored record.  Set goal record private var
    ''' with passed in record and initialize the contents of the controls with the goal rec details
    ''' </summary>
    ''' <param name="theGoal"></param>
    ''' <remarks></remarks>
    Public Sub EditGoal(ByVal theGoal As clsGoalResults)
        Try
            myGoalRec = theGoal
            ' The period is set before the minute so that its ValueChanged handler updates the
            ' minute range first.
            txtBreakNum.Text = myGoalRec.GoalBreakNum
            txtGameTime.Text = myGoalRec.GoalTime
            cbPlayers.SelectedValue = myGoalRec.PlayerGoalName
            ' Assigning the stored names string back to SelectedValue re-checks the matching
            ' players.
            lstAssistNames.SelectedValue = myGoalRec.PlayerAssistNames
            SetPlayerAssistNames()
            txtGoalDesc.Text = myGoalRec.GoalDescription
            cmdAddGoal.Content = "Update Goal"
            ' The team mode comes from the record being edited, not from the last ResetControl
            ' call.
            bAddOurGoal = myGoalRec.IsOurTeam
            bEditingGoal = True
            SetupForCorrectTeam()
            SetGameTimeMinMax()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Bind the players list to the player combo box and assist checklist box
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub BindPlayerList()
        Try
            Dim bndLst As New System.Windows.Data.Binding
            Dim bndLst2 As New System.Windows.Data.Binding

            cbPlayers.DataContext = lstPlayers
            cbPlayers.SelectedValuePath = "Player_Name"
            cbPlayers.DisplayMemberPath = "Player_Name"
            ' A Binding with no path binds ItemsSource to the DataContext itself, the player
            ' collection.
            cbPlayers.SetBinding(ComboBox.ItemsSourceProperty, bndLst)

            lstAssistNames.DataContext = lstPlayers
            lstAssistNames.DisplayMemberPath = "Player_Name"
            ' With ValueMemberPath set, SelectedValue holds the checked players' names as one
            ' delimited string, which the assist label shows and the record stores.
            lstAssistNames.ValueMemberPath = "Player_Name"
            lstAssistNames.SelectedMemberPath = Nothing
            lstAssistNames.SetBinding(CheckListBox.ItemsSourceProperty, bndLst2)

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Save the parent players to this control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public WriteOnly Property PlayerList As ObservableCollection(Of clsPlayerRec)
        Set(ByVal value As ObservableCollection(Of clsPlayerRec))
            ' Stores the reference only. The same collection feeds both the scorer combo and the
            ' assist checklist.
            lstPlayers = value
        End Set
    End Property

    ''' <summary>
    ''' User clicked on an Assist checklist box item
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub lstAssistNames_ItemSelectionChanged(ByVal sender As Object, ByVal e As Xceed.Wpf.Toolkit.Primitives.ItemSelectionChangedEventArgs) Handles lstAssistNames.ItemSelectionChanged
        Try
            SetPlayerAssistNames()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Display the player assist checklist items selected
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetPlayerAssistNames()
        Try
            lblPlyrAssists.Content = lstAssistNames.SelectedValue
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Add/Update the goal scored record for this game
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdAddGoal_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try

            Dim plyr As clsPlayerRec
            Dim sAssistNames As String
            sAssistNames = ""

            ' Rejects a minute outside the range of the chosen period before any record is built
            ' or event raised.
            If txtGameTime.Value > txtGameTime.Maximum Or txtGameTime.Value < txtGameTime.Minimum Then
                MsgBox("Game Time Problem")
                Exit Sub
            End If

            If lstAssistNames.SelectedItems.Count > 0 Then
                For Each plyr In lstAssistNames.SelectedItems
                    ' Builds a comma-joined list of the checked players' IDs with no leading or
                    ' trailing comma, for example "3,7,12". It stays empty when nothing is
                    ' checked.
                    sAssistNames = If(sAssistNames = "", plyr.Player_ID, sAssistNames & "," & plyr.Player_ID)
                Next
            End If

            If bEditingGoal = False Then
                'New goal
                If bAddOurGoal Then
                    myGoalRec = New clsGoalResults(cbPlayers.SelectedItem, _
                                                   txtBreakNum.Text, _
                                                   txtGameTime.Text, _
                                                   lstAssistNames.SelectedValue, _
                                                   bAddOurGoal, _
                                                   txtGoalDesc.Text, _
                                                   sAssistNames)
                    myGoalRec.EntityState = clsDirtyDog.EntityStateEnum.Added
                    RaiseEvent OurGoalAdded(myGoalRec)
                Else
                    ' A goal for the other team has no scorer and empty assist names and IDs.
                    myGoalRec = New clsGoalResults(Nothing, _
                                                   txtBreakNum.Text, _
                                                   txtGameTime.Text, _
                                                   "", _
                                                   bAddOurGoal, _
                                                   txtGoalDesc.Text, _
                                                   "")
                    myGoalRec.EntityState = clsDirtyDog.EntityStateEnum.Added
                    RaiseEvent TheirGoalAdded(myGoalRec)
                End If
            Else
                'Update goal
                myGoalRec.GoalBreakNum = txtBreakNum.Text
                ' The record passed to EditGoal is changed in place before the update event is
                ' raised.
                myGoalRec.GoalTime = txtGameTime.Text
                myGoalRec.GoalDescription = txtGoalDesc.Text
                If bAddOurGoal Then
                    myGoalRec.PlayerGoalRec = cbPlayers.SelectedItem
                    myGoalRec.PlayerAssistNames = lstAssistNames.SelectedValue
                    myGoalRec.PlayerAssistIDs = sAssistNames
                    RaiseEvent OurGoalUpdated(myGoalRec)
                Else
                    RaiseEvent TheirGoalUpdated(myGoalRec)
                End If


            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub txtGameTime_ValueChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object))

    End Sub

    ''' <summary>
    ''' Changing the period moves the allowed minute range with it.
    ''' </summary>
    Private Sub txtBreakNum_ValueChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object))
        Try
            SetGameTimeMinMax()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SetGameTimeMinMax()
        Try
            ' Period 1 gets the same range the general formula would give, 1 to BreakTime.
            If txtBreakNum.Value = 1 Then
                txtGameTime.Minimum = 1
                txtGameTime.Maximum = BreakTime
            Else
                ' Period N allows minutes (N-1)*BreakTime+1 through N*BreakTime. With BreakTime
                ' 45, period 2 allows 46 to 90.
                txtGameTime.Minimum = ((txtBreakNum.Value - 1) * BreakTime) + 1
                txtGameTime.Maximum = txtBreakNum.Value * BreakTime
            End If
        Catch ex As Exception

        End Try
    End Sub


End Class
