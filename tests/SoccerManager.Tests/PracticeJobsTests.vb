''' <summary>
''' The main window's Practices box: wndAddPractice with drills from wndDrillSelect and the
''' attendance list, through clsPracticePlan and clsDrills as the windows call them.
''' </summary>
Public Class PracticeJobsTests
    Inherits DbTest

    ''' <summary>Save Attendance: the practice's absences replaced by the players selected.</summary>
    Private Shared Sub SaveAttendance(ByVal iPracticeID As Integer, ByVal ParamArray lstMissed() As clsPlayerRec)
        ' Existing absences are deleted before the new ones are added, so saving again replaces a
        ' practice's list instead of adding to it. AttendanceIsKeptPerPractice depends on this
        ' when it saves iFirst twice. Each add is asserted to return True.
        Dim plan As New clsPracticePlan
        plan.DeleteNoAttendanceRecords(iPracticeID)
        For Each player As clsPlayerRec In lstMissed
            Assert.True(plan.AddNoAttendanceRecord(iPracticeID, player))
        Next
    End Sub

    <Fact>
    Public Sub NewPracticeKeepsItsPlanWithDrillsFromTheLibrary()
        Dim mySeason As clsSeasonRec = GameJobsTests.NewSeason("Spring")
        Dim drills As New clsDrills
        ' The Rondo drill's text holds a vbCrLf, so the plan built below has to indent each of its
        ' lines, not just the first.
        Assert.True(drills.AddDrill(New clsDrillRec With {.Drill_Name = "Rondo", .Drill = "Five around" & vbCrLf & "two inside"}))
        Assert.True(drills.AddDrill(New clsDrillRec With {.Drill_Name = "Cones", .Drill = "Dribble the cones"}))

        ' wndAddPractice opens a new plan; each drill chosen in wndDrillSelect is added to its text.
        Dim myPractice As New clsPracticeRec With {.Season_ID = mySeason.Season_ID, .Practice_Date = New Date(2026, 4, 2)}
        ' The record is set to Unchanged before the field edits, so the IsDirty check further down
        ' reflects only those edits.
        myPractice.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
        myPractice.Short_Description = "Passing"
        ' Rondo is added first but the expected plan lists Cones first, so GetDrills(Nothing,
        ' Nothing) is expected to return the library in name order.
        For Each d As clsDrillRec In drills.GetDrills(Nothing, Nothing)
            ' Example: Rondo becomes "Rondo" & vbCrLf & vbTab & "Five around" & vbCrLf & vbTab &
            ' "two inside" & vbCrLf, because Replace puts a tab after every line break inside the
            ' drill text.
            myPractice.Plan &= d.Drill_Name & vbCrLf & vbTab & d.Drill.Replace(vbCrLf, vbCrLf & vbTab) & vbCrLf
        Next
        myPractice.Comments = "Bring bibs"
        Assert.True(myPractice.IsDirty)
        Dim plan As New clsPracticePlan
        ' The asserts that follow expect InsertPlan to return the new ID, to write that ID back
        ' into myPractice and to leave the record no longer dirty.
        Dim iPlanID As Integer = plan.InsertPlan(myPractice)

        ' Single() also checks that exactly one practice is stored for the season.
        Dim saved As clsPracticeRec = plan.GetPracticesForSeason(mySeason.Season_ID, False).Single()
        Assert.Equal(iPlanID, saved.Practice_Plan_ID)
        Assert.Equal(iPlanID, myPractice.Practice_Plan_ID)
        Assert.False(myPractice.IsDirty)
        Assert.Equal("Cones" & vbCrLf & vbTab & "Dribble the cones" & vbCrLf & "Rondo" & vbCrLf & vbTab & "Five around" & vbCrLf & vbTab & "two inside" & vbCrLf, saved.Plan)
        ' PracticeDateStr is expected in year-month-day form, as in 2026-04-02.
        Assert.Equal("2026-04-02 Passing Bring bibs", saved.PracticeDateStr & " " & saved.Short_Description & " " & saved.Comments)
    End Sub

    <Fact>
    Public Sub EditedPracticeIsSavedAndADeletedOneIsGone()
        Dim mySeason As clsSeasonRec = GameJobsTests.NewSeason("Spring")
        Dim plan As New clsPracticePlan
        plan.InsertPlan(New clsPracticeRec With {.Season_ID = mySeason.Season_ID, .Practice_Date = New Date(2026, 4, 2), .Short_Description = "Passing"})
        plan.InsertPlan(New clsPracticeRec With {.Season_ID = mySeason.Season_ID, .Practice_Date = New Date(2026, 4, 9), .Short_Description = "Shooting"})

        ' The row's Edit, then Save; the other row's Edit, then Delete.
        Dim lstPractices As ObjectModel.ObservableCollection(Of clsPracticeRec) = plan.GetPracticesForSeason(mySeason.Season_ID, False)
        ' The final check expects index 0 to be the Passing practice of April 2 and index 1 the
        ' Shooting one.
        Dim editPractice As clsPracticeRec = lstPractices(0)
        editPractice.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
        editPractice.Practice_Date = New Date(2026, 4, 3)
        editPractice.Plan = "Warm up, passing in pairs"
        Assert.True(plan.UpdatePlan(editPractice))
        ' The delete takes its ID from the list that was read before the edit was saved.
        plan.DeletePlan(lstPractices(1).Practice_Plan_ID)

        Dim saved As clsPracticeRec = plan.GetPracticesForSeason(mySeason.Season_ID, False).Single()
        Assert.Equal("2026-04-03 Passing Warm up, passing in pairs", saved.PracticeDateStr & " " & saved.Short_Description & " " & saved.Plan)
    End Sub

    <Fact>
    Public Sub AttendanceIsKeptPerPractice()
        Dim mySeason As clsSeasonRec = GameJobsTests.NewSeason("Spring")
        Dim p As List(Of clsPlayerRec) = GameJobsTests.AddPlayers(mySeason.Season_ID, "Ann", "Bea", "Cat")
        Dim plan As New clsPracticePlan
        Dim iFirst As Integer = plan.InsertPlan(New clsPracticeRec With {.Season_ID = mySeason.Season_ID, .Practice_Date = New Date(2026, 4, 2)})
        Dim iSecond As Integer = plan.InsertPlan(New clsPracticeRec With {.Season_ID = mySeason.Season_ID, .Practice_Date = New Date(2026, 4, 9)})

        ' Order matters here. iFirst first gets Ann and Bea, iSecond gets Bea, and iFirst is then
        ' saved again with Ann alone, which drops Bea's absence there.
        SaveAttendance(iFirst, p(0), p(1))
        SaveAttendance(iSecond, p(1))
        SaveAttendance(iFirst, p(0))

        ' wndAddPractice selects the players read back for the practice it opens.
        Assert.Equal({p(0).Player_ID}, plan.GetNoAttendanceRecords(iFirst))
        Assert.Equal({p(1).Player_ID}, plan.GetNoAttendanceRecords(iSecond))
        ' True means Bea has no absence row left for iFirst after the second save, and the other
        ' practice's row does not affect it.
        Assert.True(plan.DidPlayerAttendPractice(iFirst, p(1).Player_ID))
        Assert.False(plan.DidPlayerAttendPractice(iSecond, p(1).Player_ID))
        ' Season counts per player: Ann missed iFirst, Bea missed iSecond, and Cat missed nothing,
        ' which gives 1, 1, 0.
        Assert.Equal({1, 1, 0}, p.Select(Function(r) plan.GetNoPracticeCountForSeasonAndPlayer(mySeason.Season_ID, r.Player_ID)))
    End Sub

    <Fact>
    Public Sub AttendanceSavedBeforeThePracticeIsRefused()
        Dim mySeason As clsSeasonRec = GameJobsTests.NewSeason("Spring")
        Dim ann As clsPlayerRec = GameJobsTests.AddPlayers(mySeason.Season_ID, "Ann").Single()
        ' This practice is never inserted, so its Practice_Plan_ID was never set by InsertPlan.
        Dim unsaved As New clsPracticeRec With {.Season_ID = mySeason.Season_ID}
        Dim plan As New clsPracticePlan

        ' Deleting absences for that ID is expected to succeed quietly, because Save Attendance
        ' deletes before it adds.
        plan.DeleteNoAttendanceRecords(unsaved.Practice_Plan_ID)
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() plan.AddNoAttendanceRecord(unsaved.Practice_Plan_ID, ann))

        Assert.Contains("Programming Error!", ex.Message)
        ' The failed add is expected to leave no absence row, so both the read-back and the season
        ' count stay empty.
        Assert.Empty(plan.GetNoAttendanceRecords(unsaved.Practice_Plan_ID))
        Assert.Equal(0, plan.GetNoPracticeCountForSeasonAndPlayer(mySeason.Season_ID, ann.Player_ID))
    End Sub

End Class
