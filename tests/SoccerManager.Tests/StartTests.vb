Imports System.Collections.ObjectModel

''' <summary>
''' The start job: wndMain_Loaded's first start, database upgrade, default team and season,
''' trial count, and the error log every window's error path writes to.
''' </summary>
Public Class StartTests
    Inherits DbTest

    ''' <summary>
    ''' The tables the first start is expected to create, 24 in all; each is checked for existence
    ''' and emptiness before anything is added.
    ''' </summary>
    Private Shared ReadOnly AllTables As String() = {"Teams", "Seasons", "Season_Types", "Players", "Season_Players",
        "Games", "Goals", "Assists", "Groups", "Schemes", "Positions", "Player_Positions", "Practice_Plans",
        "Practice_No_Attendance", "Result_Field_Def", "Result_Field_Value", "Error_Log", "Season_Pictures",
        "Age_Groups", "Drill_Types", "Drills", "Practice_Docs", "Season_Standings", "Unavailable_Players"}

    <Fact>
    Public Sub FirstStartMakesEveryTableAndASecondStartChangesNothing()
        ' Each listed table must answer COUNT(*) with the text "0", which is the form Scalar
        ' returns it in.
        For Each sTable As String In AllTables
            Assert.Equal("0", Scalar("SELECT COUNT(*) FROM " & sTable))
        Next
        ' A row is added before the start code runs again, so a rerun that recreated or cleared
        ' Teams would show up in the checks below.
        Dim myTeam As New clsTeamRec With {.Team_Name = "Hawks", .Sort_Order = 1}
        Assert.True(New clsTeams().AddTeam(myTeam, ""))

        ' This repeats the start sequence, with EnsureLatestDb following CreateDbIfMissing, on a
        ' database that already holds data.
        clsDbUpgrade.CreateDbIfMissing()
        Call New clsDbUpgrade().EnsureLatestDb()

        ' Checking both the name and a count of 1 shows the team row survived the second start
        ' without being lost or duplicated.
        Assert.Equal("Hawks", Scalar("SELECT Team_Name FROM Teams"))
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM Teams"))
    End Sub

    <Fact>
    Public Sub UpgradeAddsStandingsUnavailablePlayersAndEvaluations()
        ' Dropping the newer tables and columns makes the database look older, so EnsureLatestDb
        ' has to add them back.
        Dim db As New clsDataAccess
        db.ExecSQL("DROP TABLE Season_Standings")
        db.ExecSQL("DROP TABLE Unavailable_Players")
        db.ExecSQL("ALTER TABLE Seasons DROP COLUMN Season_Evaluation")
        db.ExecSQL("ALTER TABLE Season_Players DROP COLUMN Player_Evaluation")

        Call New clsDbUpgrade().EnsureLatestDb()

        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM Season_Standings"))
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM Unavailable_Players"))
        Assert.Equal("", Scalar("SELECT Season_Evaluation FROM Seasons"))
        Assert.Equal("", Scalar("SELECT Player_Evaluation FROM Season_Players"))
    End Sub

    <Fact>
    Public Sub DefaultTeamAndSeasonAsTheMenuMakesThem()
        Dim teams As New clsTeams
        Assert.Empty(teams.GetTeams())
        Dim newTeam As New clsTeamRec With {.Team_Name = "My Team", .Team_Description = "First Team", .Sort_Order = 1}
        Assert.True(teams.AddTeam(newTeam, ""))
        ' In 2026 the name is "2026 Season". Team_ID is read after AddTeam has run, and the season
        ' is later found under that team, so AddTeam must have filled in the new ID.
        Dim newSeason As New clsSeasonRec With {.Season_Name = Now.Year & " Season", .Season_Description = "First Season",
            .Max_Players_On_Field = 11, .Number_Of_Breaks = 2, .Team_ID = newTeam.Team_ID}
        Assert.True(New clsSeasons().AddSeason(newSeason, ""))

        Dim lstTeams As ObservableCollection(Of clsTeamRec) = teams.GetTeams()
        Assert.Equal("My Team", lstTeams.Single().Team_Name)
        ' Single requires that GetTeams loaded exactly one season under the team.
        Dim mySeason As clsSeasonRec = lstTeams(0).Seasons.Single()
        Assert.Equal(Now.Year & " Season", mySeason.Season_Name)
        Assert.Equal(11, mySeason.Max_Players_On_Field)
        Assert.Equal(2, mySeason.Number_Of_Breaks)
    End Sub

    <Fact>
    Public Sub TrialCountsTheGamesThereAre()
        Dim games As New clsGames
        Assert.Equal(0, games.GetTotalGameCount())
        ' Two games numbered 1 and 2 on consecutive April days take the total from 0 to 2.
        For i As Integer = 1 To 2
            Assert.True(games.AddGame(New clsGameRec With {.Season_ID = 1, .Game_Date = New Date(2026, 4, i),
                .Played_Against = "Rovers", .Game_Number = i, .Game_Plan = "", .Game_Results = ""}))
        Next
        Assert.Equal(2, games.GetTotalGameCount())
    End Sub

    <Fact>
    Public Sub InsertErrorWritesItsRowAndReturnsItsId()
        Dim handler As New clsErrorHandler
        Dim iFirst As Integer = handler.InsertError("wndMain.Loaded->first")
        ' The apostrophe checks that the text is stored as given and is not broken by SQL quoting;
        ' it is read back below.
        Dim iSecond As Integer = handler.InsertError("clsGames.AddGame->it's broken")
        ' IDs are consecutive, so if the first insert returns 5, the second must return 6.
        Assert.Equal(iFirst + 1, iSecond)
        Assert.Equal(CStr(iSecond), Scalar("SELECT MAX(Error_ID) FROM Error_Log"))
        Assert.Equal("clsGames.AddGame->it's broken", Scalar("SELECT Error_Text FROM Error_Log WHERE Error_ID = (SELECT MAX(Error_ID) FROM Error_Log)"))
    End Sub

End Class
