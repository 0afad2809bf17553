' Draws the goal timeline of one game as a row of per-period graph controls placed in the window's
' grid. When the window loads, it fills the controls for periods one and two from the goal list.
' It fills periods three and four only when the season has more than two breaks; otherwise it
' collapses them. Two counters run across all periods, so goal numbers keep climbing from period
' to period instead of restarting. The game, season and goal list must be assigned through the
' write-only properties before the window loads.
Imports System.Windows.Media

''' <summary>
''' Dialog box to display the period graph controls
''' </summary>
Public Class wndGameGraphCtrl


    ''' <summary>
    ''' These three fields are filled only through the write-only properties at the end of the class
    ''' and are read during Loaded.
    ''' </summary>
    Private myGame As clsGameRec
    Private mySeason As clsSeasonRec
    Private lstGoals As List(Of clsGoalResults)

    ''' <summary>
    ''' Each period is set up before its goals are added, because SetupGridControl calls BuildGraph
    ''' and AddGoal then draws onto that built graph.
    ''' </summary>
    Private Sub wndGameGraphCtrl_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        Dim myCtrl As ctrlPeriodGraph
        Dim iOurPrevGoals As Integer
        Dim iTheirPrevGoals As Integer
        Dim iferQuery As IEnumerable(Of clsGoalResults)
        Dim ifrGoal As clsGoalResults

        Try

            ' These counters are not reset between periods, so each goal gets its running number
            ' within the whole game.
            iOurPrevGoals = 0
            iTheirPrevGoals = 0

            myCtrl = myGrid.FindName("ctrlFirstPeriod")
            SetupGridControl(myCtrl, 1, iOurPrevGoals, iTheirPrevGoals)

            ' Goals keep the order of lstGoals, and that order decides which number each goal
            ' gets.
            iferQuery = From allgoals In lstGoals Where allgoals.GoalBreakNum = 1 Select allgoals

            ' add the individual goals
            For Each ifrGoal In iferQuery
                ' For example, if our team scores twice in period one and once in period two,
                ' those goals are numbered 1, 2 and 3, and period two starts with a previous count
                ' of 2.
                If ifrGoal.IsOurTeam Then
                    iOurPrevGoals += 1
                    myCtrl.AddGoal(ifrGoal.GoalTime, iOurPrevGoals, ifrGoal.IsOurTeam)
                Else
                    iTheirPrevGoals += 1
                    myCtrl.AddGoal(ifrGoal.GoalTime, iTheirPrevGoals, ifrGoal.IsOurTeam)

                End If
            Next

            myCtrl = myGrid.FindName("ctrlSecondPeriod")
            SetupGridControl(myCtrl, 2, iOurPrevGoals, iTheirPrevGoals)

            iferQuery = From allgoals In lstGoals Where allgoals.GoalBreakNum = 2 Select allgoals

            ' add the individual goals
            For Each ifrGoal In iferQuery
                If ifrGoal.IsOurTeam Then
                    iOurPrevGoals += 1
                    myCtrl.AddGoal(ifrGoal.GoalTime, iOurPrevGoals, ifrGoal.IsOurTeam)
                Else
                    iTheirPrevGoals += 1
                    myCtrl.AddGoal(ifrGoal.GoalTime, iTheirPrevGoals, ifrGoal.IsOurTeam)

                End If
            Next

            ' A value of 3 here still shows all four period controls, because only the comparison
            ' with 2 is checked.
            If mySeason.Number_Of_Breaks > 2 Then

                myCtrl = myGrid.FindName("ctrlThirdPeriod")
                SetupGridControl(myCtrl, 3, iOurPrevGoals, iTheirPrevGoals)

                iferQuery = From allgoals In lstGoals Where allgoals.GoalBreakNum = 3 Select allgoals

                ' add the individual goals
                For Each ifrGoal In iferQuery
                    If ifrGoal.IsOurTeam Then
                        iOurPrevGoals += 1
                        myCtrl.AddGoal(ifrGoal.GoalTime, iOurPrevGoals, ifrGoal.IsOurTeam)
                    Else
                        iTheirPrevGoals += 1
                        myCtrl.AddGoal(ifrGoal.GoalTime, iTheirPrevGoals, ifrGoal.IsOurTeam)

                    End If
                Next

                myCtrl = myGrid.FindName("ctrlFourthPeriod")
                SetupGridControl(myCtrl, 4, iOurPrevGoals, iTheirPrevGoals)

                iferQuery = From allgoals In lstGoals Where allgoals.GoalBreakNum = 4 Select allgoals

                ' add the individual goals
                For Each ifrGoal In iferQuery
                    If ifrGoal.IsOurTeam Then
                        iOurPrevGoals += 1
                        myCtrl.AddGoal(ifrGoal.GoalTime, iOurPrevGoals, ifrGoal.IsOurTeam)
                    Else
                        iTheirPrevGoals += 1
                        myCtrl.AddGoal(ifrGoal.GoalTime, iTheirPrevGoals, ifrGoal.IsOurTeam)

                    End If
                Next
            Else

                ' With two or fewer breaks, only the first two graphs stay visible.
                myCtrl = myGrid.FindName("ctrlThirdPeriod")
                myCtrl.Visibility = Windows.Visibility.Collapsed

                myCtrl = myGrid.FindName("ctrlFourthPeriod")
                myCtrl.Visibility = Windows.Visibility.Collapsed

            End If


        Catch ex As Exception

            ' Any failure in loading, including an unassigned record or goal list, ends here as a
            ' message box, and the remaining periods are left unfilled.
            MsgBox(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Copies the season and game settings and the goal counts from earlier periods into one
    ''' control, then builds its graph.
    ''' </summary>
    Private Sub SetupGridControl(ByVal myCtrl As ctrlPeriodGraph, ByVal iPeriodNum As Integer, ByVal iOurPrevPeriodGoals As Integer, ByVal iTheirPrevPeriodGoals As Integer)

        Try

            Dim iTotalPeriodTime As Integer

            ' The period length is 45 unless the season gives a positive Break_Time.
            iTotalPeriodTime = 45

            If mySeason.Break_Time > 0 Then
                iTotalPeriodTime = mySeason.Break_Time
            End If

            myCtrl.TotalPeriodTime = iTotalPeriodTime
            myCtrl.TotalPeriods = mySeason.Number_Of_Breaks
            myCtrl.PeriodNumber = iPeriodNum
            ' This is the larger of the two final scores, so a 3-1 game gives 3.
            myCtrl.HighestGoalNumber = If(myGame.Our_Goals > myGame.Their_Goals, myGame.Our_Goals, myGame.Their_Goals)

            myCtrl.OurPrevPeriodGoalNumber = iOurPrevPeriodGoals
            myCtrl.TheirPrevPeriodGoalNumber = iTheirPrevPeriodGoals

            ' Our goals are drawn in blue and theirs in red.
            myCtrl.OurGoalColor = New SolidColorBrush(Color.FromRgb(0, 0, 255))
            myCtrl.TheirGoalColor = New SolidColorBrush(Color.FromRgb(255, 0, 0))


            myCtrl.BuildGraph()

        Catch ex As Exception

            ' The message is prefixed with the class and method, giving
            ' "wndGameGraphCtrl.SetupGridControl->" followed by the original message.
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)

        End Try

    End Sub

    Public WriteOnly Property GameRec As clsGameRec
        Set(ByVal value As clsGameRec)
            myGame = value
        End Set
    End Property
    Public WriteOnly Property AllGoals As List(Of clsGoalResults)
        Set(ByVal value As List(Of clsGoalResults))
            lstGoals = value
        End Set
    End Property
    Public WriteOnly Property SeasonRec As clsSeasonRec
        Set(ByVal value As clsSeasonRec)
            Me.mySeason = value
        End Set
    End Property
End Class
