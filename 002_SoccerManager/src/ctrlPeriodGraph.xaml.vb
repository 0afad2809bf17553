' Draws a bar graph of the goals scored in one period of a match. The caller sets the write-only
' properties and both goal colours, then calls BuildGraph, which writes the header, labels six
' evenly spaced time marks and seeds the running score. Only after that should AddGoal be called
' for each goal. AddGoal reads those mark labels to interpolate the bar's left edge, scales its
' height by goal number, and adds score and time labels. All pixel positions come from one shared
' clsGraphDescription.
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes


Partial Public Class ctrlPeriodGraph
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Length of one period in the same units as goal times; divided by five to space the marks.
    ''' </summary>
    Dim iTotalPeriodTime As Integer
    Dim iTotalPeriods As Integer
    Dim iDivisionTime As Integer
    ''' <summary>
    ''' Goal number that gives the tallest bar; GetGoalHeight divides by it, so a zero value makes
    ''' AddGoal throw.
    ''' </summary>
    Dim iHighestGoalNumber As Integer
    Dim iPeriodNumber As Integer
    ''' <summary>
    ''' Side totals at the end of earlier periods; BuildGraph copies them into the running score.
    ''' </summary>
    Dim iOurPrevPeriodGoalNumber As Integer
    Dim iTheirPrevPeriodGoalNumber As Integer
    ''' <summary>
    ''' First time on the axis; period N starts at (N - 1) times the period length, e.g. period 3 of
    ''' 20-unit periods starts at 40.
    ''' </summary>
    Dim iPeriodStartTime As Integer
    Public Property OurGoalColor As SolidColorBrush
    Public Property TheirGoalColor As SolidColorBrush

    ''' <summary>
    ''' Assigned as DataContext to the canvases and mark labels; its mark locations are the pixel
    ''' positions that match the time values in those labels.
    ''' </summary>
    Private myGraphDimensions As New clsGraphDescription
    ''' <summary>
    ''' Running score. AddGoal overwrites the scoring side with the goal number, so goal numbers are
    ''' treated as that side's total for the match, not a count within the period.
    ''' </summary>
    Private iOurCurrentScore As Integer = 0
    Private iTheirCurrentScore As Integer = 0


   
    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

   
    Private Sub ctrlPeriodGraph_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Must run after the properties are set and before any AddGoal, because AddGoal reads the mark
    ''' labels and running score set here. Exceptions are swallowed, so a failure leaves the graph
    ''' partly built.
    ''' </summary>
    Public Sub BuildGraph()

        Try

            myGraphCanvas.DataContext = myGraphDimensions
            myLabelCanvas.DataContext = myGraphDimensions
            lblFirstMark.DataContext = myGraphDimensions
            lblSecondMark.DataContext = myGraphDimensions
            lblThirdMark.DataContext = myGraphDimensions
            lblFourthMark.DataContext = myGraphDimensions
            lblFifthMark.DataContext = myGraphDimensions
            lblSixthMark.DataContext = myGraphDimensions

            ' In later periods the first mark label is hidden, but its content is still set and
            ' still used as the lower bound in GetGoalLeftPosition.
            If iPeriodNumber = 1 Then
                iPeriodStartTime = 0
            Else
                iPeriodStartTime = (iPeriodNumber - 1) * iTotalPeriodTime
                lblFirstMark.Visibility = Windows.Visibility.Hidden
            End If


            ' Two periods read as halves and four as quarters. Any other count reads "Period n".
            ' With four periods and a number outside 1 to 4, the header is left unchanged.
            If iTotalPeriods = 2 Then
                If iPeriodNumber = 1 Then
                    lblHeader.Content = "First Half"
                Else
                    lblHeader.Content = "Second Half"

                End If
            ElseIf iTotalPeriods = 4 Then
                Select Case iPeriodNumber
                    Case 1
                        lblHeader.Content = "First Quarter"
                    Case 2
                        lblHeader.Content = "Second Quarter"
                    Case 3
                        lblHeader.Content = "Third Quarter"
                    Case 4
                        lblHeader.Content = "Fourth Quarter"
                End Select
            Else
                lblHeader.Content = "Period " & iPeriodNumber
            End If


            SetupTimeDivisions()

            ' Seeds the score so the first label in this period continues from the earlier totals.
            iOurCurrentScore = iOurPrevPeriodGoalNumber
            iTheirCurrentScore = iTheirPrevPeriodGoalNumber

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Labels the first mark with the start time and the next five with successive multiples of the
    ''' step. Example: length 25 in period 2 gives step 5 and marks 25, 30, 35, 40, 45, 50. The step
    ''' is rounded to an integer, so a length of 22 gives step 4 and a last mark of 42, not 44.
    ''' </summary>
    Private Sub SetupTimeDivisions()
        Try
            Dim iTempNumber As Integer = 0
            iDivisionTime = iTotalPeriodTime / 5
            lblFirstMark.Content = iPeriodStartTime
            For iTime As Integer = iDivisionTime + iPeriodStartTime To iTotalPeriodTime + iPeriodStartTime Step iDivisionTime
                iTempNumber += 1
                Select Case iTempNumber
                    Case 1
                        lblSecondMark.Content = iTime
                    Case 2
                        lblThirdMark.Content = iTime
                    Case 3
                        lblFourthMark.Content = iTime
                    Case 4
                        lblFifthMark.Content = iTime
                    Case 5
                        lblSixthMark.Content = iTime
                End Select
            Next
        Catch ex As Exception
            ' Wraps the error with a "Type.Method->" prefix and keeps the original as the inner
            ' exception, so nested failures build a chain of method names.
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Sub

    Public Sub AddGoal(ByVal iGoalTime As Integer, ByVal iGoalNumber As Integer, ByVal bIsOurGoal As Boolean)
        Try

            Dim myRectangle As New Rectangle
            myRectangle.Height = GetGoalHeight(iGoalNumber)
            Dim myColor As SolidColorBrush
            myColor = If(bIsOurGoal, OurGoalColor, TheirGoalColor)

            ' This sets opacity on the brush object held by the property, not on a copy, so the
            ' caller's brush becomes half transparent.
            myColor.Opacity = 0.5
            Dim iGoalLeftPosition As Integer

            Dim myScoreLabel As New Label
            Dim myTimeLabel As New Label

            If bIsOurGoal Then
                iOurCurrentScore = iGoalNumber
            Else
                iTheirCurrentScore = iGoalNumber
            End If

            ' Shows our score first, e.g. "2-1" after our second goal when they have one.
            myScoreLabel.Content = iOurCurrentScore & "-" & iTheirCurrentScore
            myGraphCanvas.Children.Add(myScoreLabel)

            myTimeLabel.Content = iGoalTime
            myGraphCanvas.Children.Add(myTimeLabel)

            myRectangle.Width = 20
            myRectangle.Stroke = myColor
            myRectangle.Fill = myColor

            ' represent the start time of the goal for opening up from the rectangle
            myRectangle.Name = "test" & iGoalTime
            AddHandler myRectangle.MouseLeftButtonDown, AddressOf GoalSelected


            ' Added after both labels, so the bar is drawn above them where they overlap.
            myGraphCanvas.Children.Add(myRectangle)

            ' always sit the goal on the bottom of canvas
            Canvas.SetBottom(myRectangle, 0)

            iGoalLeftPosition = GetGoalLeftPosition(iGoalTime)

            Canvas.SetLeft(myRectangle, iGoalLeftPosition)

            ' The score label sits on top of the bar, 4 pixels left of it; the time label sits
            ' halfway up the bar.
            Canvas.SetLeft(myScoreLabel, iGoalLeftPosition - 4)
            Canvas.SetBottom(myScoreLabel, myRectangle.Height)

            Canvas.SetLeft(myTimeLabel, iGoalLeftPosition)
            Canvas.SetBottom(myTimeLabel, myRectangle.Height / 2)

        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Click handler attached in AddGoal; it shows the name that AddGoal built from the goal time.
    ''' A failed cast of the sender is swallowed.
    ''' </summary>
    Private Sub GoalSelected(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim mySelectedRectangle As Rectangle
            mySelectedRectangle = sender

            MsgBox("selected" & mySelectedRectangle.Name)


        Catch ex As Exception
            ex = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Cases are tested in order, so a time exactly on a shared mark uses the earlier interval;
    ''' both give the same pixel. Label contents are converted for the comparisons. A time outside
    ''' the first to sixth marks, or any exception, returns 0, the left edge.
    ''' </summary>
    Private Function GetGoalLeftPosition(ByVal iGoalTime As Integer) As Integer
        Dim iGoalLeft As Integer
        Try

            Select Case iGoalTime
                Case lblFirstMark.Content To lblSecondMark.Content
                    iGoalLeft = GetGoalPosition(iGoalTime, myGraphDimensions.FirstMarkLocation, myGraphDimensions.SecondMarkLocation, lblFirstMark.Content, lblSecondMark.Content)
                Case lblSecondMark.Content To lblThirdMark.Content
                    iGoalLeft = GetGoalPosition(iGoalTime, myGraphDimensions.SecondMarkLocation, myGraphDimensions.ThirdMarkLocation, lblSecondMark.Content, lblThirdMark.Content)
                Case lblThirdMark.Content To lblFourthMark.Content
                    iGoalLeft = GetGoalPosition(iGoalTime, myGraphDimensions.ThirdMarkLocation, myGraphDimensions.FourthMarkLocation, lblThirdMark.Content, lblFourthMark.Content)
                Case lblFourthMark.Content To lblFifthMark.Content
                    iGoalLeft = GetGoalPosition(iGoalTime, myGraphDimensions.FourthMarkLocation, myGraphDimensions.FifthMarkLocation, lblFourthMark.Content, lblFifthMark.Content)
                Case lblFifthMark.Content To lblSixthMark.Content
                    iGoalLeft = GetGoalPosition(iGoalTime, myGraphDimensions.FifthMarkLocation, myGraphDimensions.SixthMarkLocation, lblFifthMark.Content, lblSixthMark.Content)
            End Select


            Return iGoalLeft
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Spreads the graph height minus 20 pixels evenly across goal numbers. Example: height 220 and
    ''' highest 4 give step 50, so goal 3 is 150 tall. The step is rounded first, so highest 3 gives
    ''' 67 and goal 3 gives 201.
    ''' </summary>
    Private Function GetGoalHeight(ByVal iGoalNumber) As Integer


        Try
            Dim iGoalHeight As Integer
            Dim iStep As Integer = (myGraphDimensions.GraphHeight - 20) / iHighestGoalNumber
            iGoalHeight = iStep * iGoalNumber

            Return iGoalHeight

        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Function

    ''' <summary>
    ''' Linear interpolation between two marks. Example: marks at 75 and 150 px with values 4 and 8,
    ''' and a goal at 6: delta 2 of 4 is 0.5, times 75 is 37.5, rounded to 38, plus 75 gives 113.
    ''' Equal mark values make the conversion throw.
    ''' </summary>
    Private Function GetGoalPosition(ByVal iGoalMinute As Integer, ByVal iLeftMarkerPos As Integer, ByVal iRightMarkerPos As Integer, ByVal iLeftMarkerVal As Integer, ByVal iRightMarkerVal As Integer) As Integer

        Try

            Dim iRange As Integer = iRightMarkerPos - iLeftMarkerPos
            Dim iMinuteRange As Integer = iRightMarkerVal - iLeftMarkerVal
            Dim iGoalMinuteDelta As Integer = iGoalMinute - iLeftMarkerVal
            Dim fGoalProximity = iGoalMinuteDelta / iMinuteRange
            Dim iInterval As Integer = iRange * fGoalProximity

            Return iInterval + iLeftMarkerPos


        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Function

    ''' <summary>
    ''' These write-only settings only take effect on the next BuildGraph or AddGoal; bars already
    ''' drawn are not redrawn.
    ''' </summary>
    Public WriteOnly Property TotalPeriodTime As Integer
        Set(ByVal value As Integer)
            iTotalPeriodTime = value

        End Set
    End Property

    Public WriteOnly Property TotalPeriods As Integer
        Set(ByVal value As Integer)

            iTotalPeriods = value
        End Set
    End Property

    Public WriteOnly Property PeriodNumber As Integer
        Set(ByVal value As Integer)
            iPeriodNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Set it to at least the largest goal number that will be drawn, or bars grow past the top of
    ''' the graph.
    ''' </summary>
    Public WriteOnly Property HighestGoalNumber As Integer
        Set(ByVal value As Integer)
            iHighestGoalNumber = value
        End Set
    End Property

    Public WriteOnly Property OurPrevPeriodGoalNumber As Integer
        Set(ByVal value As Integer)
            iOurPrevPeriodGoalNumber = value

        End Set
    End Property

    Public WriteOnly Property TheirPrevPeriodGoalNumber As Integer
        Set(ByVal value As Integer)

            iTheirPrevPeriodGoalNumber = value
        End Set
    End Property


End Class
