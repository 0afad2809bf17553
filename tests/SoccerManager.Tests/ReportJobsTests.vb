Imports System.Collections.ObjectModel

''' <summary>
''' wndMain's View and Reports menus: each window's data through the classes it calls, as it
''' calls them (wndCalendar, wndSeasonStandings, wndSeasonEval, wndSeasonPlayerEval,
''' wndSeasonPositionCount, wndRptBirthdays and the wndRpt* reports), then the rules they rest on.
''' </summary>
Public Class ReportJobsTests
    Inherits DbTest

    ''' <summary>Season types as wndAddSeasonType adds them (Sort_Order given: see the report).</summary>
    Friend Shared Function AddSeasonType(ByVal sName As String, ByVal iSort As Integer) As Integer
        ' The caller chooses Sort_Order. SeasonTypeFiltersKeepOnlySeasonsOfTheTypesListed gives
        ' League 2 and Cup 1 and expects Cup listed first. The returned ID is the one
        ' AddSeasonType is expected to fill in on the record.
        Dim myType As New clsSeasonTypeRec With {.Season_Type = sName, .Sort_Order = iSort}
        Assert.True(New clsSeasonType().AddSeasonType(myType))
        Return myType.Season_Type_ID
    End Function

    ''' <summary>A player made in wndPlayers2 and put on the roster; an existing one only put on it.</summary>
    Friend Shared Function AddPlayer(ByVal iSeasonID As Integer, ByVal sName As String, Optional ByVal existing As clsPlayerRec = Nothing) As clsPlayerRec
        ' A new player gets the same name as first name and the last name "Lee", which is why the
        ' full names read back as "Ann Lee".
        Dim players As New clsPlayers
        If existing Is Nothing Then
            existing = New clsPlayerRec With {.Player_Name = sName, .Player_First_Name = sName, .Player_Last_Name = "Lee", .Is_Active = True}
            players.AddPlayer(existing)
        End If
        ' When a player is passed in, only this roster step runs. That puts one Player_ID on
        ' several seasons, which the per-player, cross-season reports need.
        players.AddPlayerToSeason(iSeasonID, existing.Player_ID, 1)
        Return existing
    End Function

    ''' <summary>A game as wndAddGame adds it, and its goals (break 1) as wndGameResults2 saves them.</summary>
    Friend Shared Function AddGame(ByVal iSeasonID As Integer, ByVal sOpponent As String, ByVal dtDate As Date,
                                   ByVal iTheirGoals As Integer, ByVal ParamArray ourScorers() As clsPlayerRec) As clsGameRec
        Dim games As New clsGames
        Dim myGame As New clsGameRec With {.Season_ID = iSeasonID, .Game_Date = dtDate, .Played_Against = sOpponent}
        ' The game number comes from the season's next number before the game is added, as the
        ' window does it.
        myGame.Game_Number = games.GetNextGameNumberForSeasonID(iSeasonID)
        Assert.True(games.AddGame(myGame))
        ' Each of our scorers adds one goal credited to that player. After them, iTheirGoals
        ' entries of Nothing are appended, each saved with the fifth argument False. Example:
        ' AddGame(..., 1, ann, ann) makes three goals and reads back as Us=2 Them=1.
        For Each scorer As clsPlayerRec In ourScorers.Concat(Enumerable.Repeat(Of clsPlayerRec)(Nothing, iTheirGoals))
            Call New clsGoals().AddGoal(myGame.Game_ID, New clsGoalResults(scorer, "1", "10", "", scorer IsNot Nothing, "", ""))
        Next
        Return myGame
    End Function

    ''' <summary>A practice as wndAddPractice saves it, with Save Attendance's list of who missed it.</summary>
    Friend Shared Function AddPractice(ByVal iSeasonID As Integer, ByVal sDesc As String, ByVal dtDate As Date,
                                       ByVal ParamArray missed() As clsPlayerRec) As Integer
        Dim plan As New clsPracticePlan
        ' Absences are cleared and then added right after the insert, in the same delete-then-add
        ' order Save Attendance uses.
        Dim iPlanID As Integer = plan.InsertPlan(New clsPracticeRec With {.Season_ID = iSeasonID, .Practice_Date = dtDate, .Short_Description = sDesc})
        plan.DeleteNoAttendanceRecords(iPlanID)
        For Each p As clsPlayerRec In missed
            Assert.True(plan.AddNoAttendanceRecord(iPlanID, p))
        Next
        Return iPlanID
    End Function

    ''' <summary>
    ''' The fragment is appended to the month query as given, with its leading AND and trailing
    ''' space. An empty string stands for All Teams.
    ''' </summary>
    Private Shared Function Criteria(ByVal iTeamID As Integer) As String
        Return "AND Teams.Team_ID = " & iTeamID & " "   ' as wndCalendar.GetData builds it
    End Function

    <Fact>
    Public Sub CalendarShowsAMonthsGamesAndPracticesForOneTeamOrAll()
        Dim hawks As clsSeasonRec = AddSeason(AddTeam("Hawks").Team_ID, "Spring")
        Dim owls As clsSeasonRec = AddSeason(AddTeam("Owls").Team_ID, "Spring")
        Dim ann As clsPlayerRec = AddPlayer(hawks.Season_ID, "Ann")
        AddGame(hawks.Season_ID, "Rovers", New Date(2026, 4, 4), 1, ann, ann)
        AddGame(hawks.Season_ID, "United", New Date(2026, 5, 2), 0)
        AddGame(owls.Season_ID, "City", New Date(2026, 4, 11), 0)
        AddPractice(hawks.Season_ID, "Passing", New Date(2026, 4, 7))
        AddPractice(owls.Season_ID, "Shooting", New Date(2026, 5, 5))
        Dim games As New clsGames
        Dim plan As New clsPracticePlan

        Dim lstGames As ObservableCollection(Of clsGameRec) = games.GetGamesForMonth(4, 2026, Criteria(hawks.Team_ID))
        ' Hawks' April has one game. Ann's two goals and the one Nothing goal give Us=2 Them=1,
        ' while the May game and Owls' City game stay out.
        Assert.Equal({"2026-04-04 Rovers Us=2 Them=1"}, lstGames.Select(Function(g) g.GameDateStr & " " & g.Played_Against & " Us=" & g.Our_Goals & " Them=" & g.Their_Goals))
        Assert.Equal({"Passing"}, plan.GetPracticesForMonth(4, 2026, Criteria(hawks.Team_ID)).Select(Function(p) p.Short_Description))
        ' All Teams passes no criteria; the next month is asked for when the month changes.
        Assert.Equal({"Rovers", "City"}, games.GetGamesForMonth(4, 2026, "").Select(Function(g) g.Played_Against))
        Assert.Equal({"United"}, games.GetGamesForMonth(5, 2026, Criteria(hawks.Team_ID)).Select(Function(g) g.Played_Against))
        Assert.Empty(plan.GetPracticesForMonth(5, 2026, Criteria(hawks.Team_ID)))
        Assert.Equal({"Shooting"}, plan.GetPracticesForMonth(5, 2026, "").Select(Function(p) p.Short_Description))
        ' A link carries the ID; the popup takes the record of that ID from the month's list.
        Assert.Equal(New Date(2026, 4, 4), lstGames.Single(Function(g) g.Game_ID = lstGames(0).Game_ID).Game_Date)
    End Sub

    <Fact>
    Public Sub StandingsAreKeptInPointsOrderAsTeamsAreAddedUpdatedAndRemoved()
        ' Here -1 stands for a count left empty. City's record below uses it for Lost, Tied,
        ' Goals_For and Goals_Against.
        Dim mySeason As clsSeasonRec = AddSeason(AddTeam("Hawks").Team_ID, "Spring")
        Dim standings As New clsSeasonStandings
        ' Add Team: FillTeamStandingsClass stores -1 for a count left empty.
        standings.AddTeam(New clsSeasonStandingsRec With {.Season_ID = mySeason.Season_ID, .Team_Standings_ID = -1, .Team_Name = "Rovers",
            .Won = 3, .Lost = 1, .Tied = 0, .Points = 9, .Goals_For = 8, .Goals_Against = 3, .Team_Comments = "Top"})
        ' The apostrophe in "City's" checks that a quoted name is stored and read back unchanged.
        standings.AddTeam(New clsSeasonStandingsRec With {.Season_ID = mySeason.Season_ID, .Team_Standings_ID = -1, .Team_Name = "City's",
            .Won = 1, .Lost = -1, .Tied = -1, .Points = 3, .Goals_For = -1, .Goals_Against = -1})
        standings.AddTeam(New clsSeasonStandingsRec With {.Season_ID = mySeason.Season_ID, .Team_Standings_ID = -1, .Team_Name = "United",
            .Won = 2, .Lost = 2, .Tied = 0, .Points = 6, .Goals_For = 4, .Goals_Against = 4})
        ' Rows are expected in descending Points order: 9, 6, 3, not the order they were added in.
        Assert.Equal({"Rovers 9", "United 6", "City's 3"}, standings.GetStandingsForSeasonID(mySeason.Season_ID).Select(Function(r) r.Team_Name & " " & r.Points))

        ' Save on the selected row (its boxes are bound to it), then Remove Team on another.
        Dim lstStandings As ObservableCollection(Of clsSeasonStandingsRec) = standings.GetStandingsForSeasonID(mySeason.Season_ID)
        ' The row is taken from the list that was read, so UpdateTeamStandings works on the record
        ' the bound boxes edited.
        Dim city As clsSeasonStandingsRec = lstStandings.Single(Function(r) r.Team_Name = "City's")
        city.Won = 4
        city.Points = 12
        Assert.True(city.IsDirty)
        ' After the update City has 12 points, which is more than Rovers' 9, so it is expected to
        ' move to the top.
        standings.UpdateTeamStandings(city)
        Assert.False(city.IsDirty)
        standings.RemoveTeamFromStandings(lstStandings.Single(Function(r) r.Team_Name = "United").Team_Standings_ID)

        ' City's Lost and Tied were added as -1 and are expected to read back as 0, giving 4-0-0.
        ' United is gone.
        Assert.Equal({"City's 4-0-0 12", "Rovers 3-1-0 9"}, standings.GetStandingsForSeasonID(mySeason.Season_ID).Select(Function(r) r.Team_Name & " " & r.Won & "-" & r.Lost & "-" & r.Tied & " " & r.Points))
        Assert.True(standings.StandingsExistForSeason(mySeason.Season_ID))
    End Sub

    <Fact>
    Public Sub SeasonEvaluationIsSavedAndTheReportListsEverySeasonsEvaluation()
        Dim iTeamID As Integer = AddTeam("Hawks").Team_ID
        Dim spring As clsSeasonRec = AddSeason(iTeamID, "Spring")
        AddSeason(iTeamID, "Fall")
        ' wndSeasonEval: typing marks the season modified; Save writes it.
        spring.Season_Evaluation = "Good passing," & vbCrLf & "weak finishing"
        ' Setting the evaluation alone is expected to mark the season dirty, and a successful
        ' UpdateSeason clears the flag.
        Assert.True(spring.IsDirty)
        Assert.True(New clsSeasons().UpdateSeason(spring, ""))
        Assert.False(spring.IsDirty)

        Assert.Equal("Good passing," & vbCrLf & "weak finishing", New clsSeasons().GetSeasonForSeasonID(spring.Season_ID).Season_Evaluation)
        ' wndRptSeasonEvals: the team's seasons, newest first.
        Assert.Equal({"Fall ", "Spring Good passing," & vbCrLf & "weak finishing"},
                     New clsSeasons().GetSeasonsForTeam(iTeamID, Nothing, True).Select(Function(s) s.Season_Name & " " & s.Season_Evaluation))
    End Sub

    <Fact>
    Public Sub PlayerEvaluationsAreSavedPerSeasonAndReportedPerPlayer()
        Dim iTeamID As Integer = AddTeam("Hawks").Team_ID
        Dim spring As clsSeasonRec = AddSeason(iTeamID, "Spring")
        Dim fall As clsSeasonRec = AddSeason(iTeamID, "Fall")
        Dim ann As clsPlayerRec = AddPlayer(spring.Season_ID, "Ann")
        AddPlayer(spring.Season_ID, "Bea")
        AddPlayer(fall.Season_ID, "Ann", ann)
        Dim players As New clsPlayers

        ' wndSeasonPlayerEval: the box edits the selected row; Save writes every dirty row.
        For Each season As clsSeasonRec In {spring, fall}
            Dim lstPlayers As ObservableCollection(Of clsPlayerRec) = players.GetPlayersForSeasonID(season.Season_ID, False)
            ' For Spring lstPlayers(0) is Ann, as the check after the loop shows. Fall has only
            ' Ann, so her two seasons get different texts.
            lstPlayers(0).Player_Evaluation = season.Season_Name & ": good first touch"
            For Each rec As clsPlayerRec In lstPlayers.Where(Function(r) r.IsDirty)
                Assert.True(players.UpdatePlayerEvaluation(season.Season_ID, rec.Player_ID, rec.Player_Evaluation))
            Next
        Next
        Assert.Equal({"Ann Spring: good first touch", "Bea "}, players.GetPlayersForSeasonID(spring.Season_ID, False).Select(Function(r) r.Player_Name & " " & r.Player_Evaluation))

        ' wndRptPlayerEvals: the team's players once each, then one player's seasons, newest first.
        Assert.Equal({"Ann Lee", "Bea Lee"}, players.GetPlayersForTeamID(iTeamID, False).Select(Function(r) r.Player_Full_Name))
        ' Ann's evaluations are kept per season and come back with the later-added Fall first.
        Assert.Equal({"Fall Fall: good first touch", "Spring Spring: good first touch"},
                     players.GetAllPlayerEvaluationsForTeam(iTeamID, ann.Player_ID).Select(Function(r) r.Season_Name & " " & r.Player_Evaluation))
    End Sub

    <Fact>
    Public Sub PositionCountsListEachPlayersPositionGroupPerBreakPlayed()
        Dim mySeason As clsSeasonRec = AddSeason(AddTeam("Hawks").Team_ID, "Spring")
        Dim ann As clsPlayerRec = AddPlayer(mySeason.Season_ID, "Ann")
        Dim bea As clsPlayerRec = AddPlayer(mySeason.Season_ID, "Bea")
        Dim groups As New clsGroups
        groups.AddGroup(New clsGroupRec With {.Group_Name = "Forward"})
        groups.AddGroup(New clsGroupRec With {.Group_Name = "Goalie"})
        ' The groups read back in the order added: index 0 is Forward and index 1 is Goalie, which
        ' the positions below rely on.
        Dim lstGroups As ObservableCollection(Of clsGroupRec) = groups.GetGroups(True)
        Dim myScheme As New clsSchemeRec With {.Season_ID = mySeason.Season_ID, .Scheme_Name = "1-1"}
        Call New clsSchemes().AddScheme(myScheme)
        Dim positions As New clsPositions
        positions.AddPosition(New clsPositionRec With {.Scheme_ID = myScheme.Scheme_ID, .Block_Num = 2, .Position_Name = "Striker", .Group_ID = lstGroups(0).Group_ID})
        positions.AddPosition(New clsPositionRec With {.Scheme_ID = myScheme.Scheme_ID, .Block_Num = 20, .Position_Name = "Keeper", .Group_ID = lstGroups(1).Group_ID})
        Dim iStriker As Integer = positions.GetPositionForSchemeAndName(myScheme.Scheme_ID, "Striker").Position_ID
        Dim iKeeper As Integer = positions.GetPositionForSchemeAndName(myScheme.Scheme_ID, "Keeper").Position_ID
        Dim playerPositions As New clsPlayerPositions
        ' Each of the two games records Ann as Striker in break 1 and Keeper in break 2, and Bea
        ' as Keeper in break 1 only.
        For Each myGame As clsGameRec In {AddGame(mySeason.Season_ID, "Rovers", New Date(2026, 4, 4), 0), AddGame(mySeason.Season_ID, "City", New Date(2026, 4, 11), 0)}
            For iBreak As Integer = 1 To 2
                playerPositions.AddPlayerPosition(New clsPlayerPositionsRec With {.Game_ID = myGame.Game_ID, .Break_Number = iBreak, .Player_ID = ann.Player_ID, .Position_ID = If(iBreak = 1, iStriker, iKeeper)})
            Next
            playerPositions.AddPlayerPosition(New clsPlayerPositionsRec With {.Game_ID = myGame.Game_ID, .Break_Number = 1, .Player_ID = bea.Player_ID, .Position_ID = iKeeper})
        Next

        ' wndSeasonPositionCount: columns from the groups, one row a roster player, Out starting at games x breaks.
        Assert.Equal({"Forward", "Goalie"}, lstGroups.Select(Function(g) g.Group_Name))
        Assert.Equal({"Ann", "Bea"}, New clsPlayers().GetPlayersForSeasonID(mySeason.Season_ID, False).Select(Function(p) p.Player_Name))
        ' 2 games times the season's Number_Of_Breaks is expected to equal 4, the starting Out
        ' value.
        Assert.Equal(4, New clsGames().GetGamesForSeason(mySeason.Season_ID).Count * mySeason.Number_Of_Breaks)
        Dim dtbl As System.Data.DataTable = playerPositions.GetPlayerPositionsForSeasonID(mySeason.Season_ID)
        ' Each returned row is one player in one group for one break. Grouping on name plus group
        ' and counting rows gives Ann Forward 2, Ann Goalie 2 and Bea Goalie 2.
        Dim counts = From r In dtbl.Rows.Cast(Of System.Data.DataRow)() Group By sKey = r("Player_Name").ToString() & " " & r("Group_Name").ToString() Into n = Count() Order By sKey
        Assert.Equal({"Ann Forward 2", "Ann Goalie 2", "Bea Goalie 2"}, counts.Select(Function(c) c.sKey & " " & c.n))
    End Sub

    <Fact>
    Public Sub BirthdaysListPlayersWithADateApartFromThoseWithout()
        Dim iTeamID As Integer = AddTeam("Hawks").Team_ID
        Dim mySeason As clsSeasonRec = AddSeason(iTeamID, "Spring")
        Dim players As New clsPlayers
        ' Ann has a birthdate, Bea has none, and Cat has one but is inactive. All three go on the
        ' roster.
        For Each p As clsPlayerRec In {New clsPlayerRec With {.Player_Name = "Ann", .Birthdate = New Date(2015, 3, 2), .Is_Active = True},
                                       New clsPlayerRec With {.Player_Name = "Bea", .Is_Active = True},
                                       New clsPlayerRec With {.Player_Name = "Cat", .Birthdate = New Date(2014, 12, 30), .Is_Active = False}}
            players.AddPlayer(p)
            players.AddPlayerToSeason(mySeason.Season_ID, p.Player_ID, 1)
        Next
        ' Dee is active but goes on no season, so only the every-player list can show her.
        players.AddPlayer(New clsPlayerRec With {.Player_Name = "Dee", .Birthdate = New Date(2016, 7, 1), .Is_Active = True})

        ' The team's active players; the window splits them on NextBirthday.
        Dim lstPlayers As ObservableCollection(Of clsPlayerRec) = players.GetPlayersForTeamID(iTeamID, True)
        Assert.Equal({"Ann"}, lstPlayers.Where(Function(p) p.NextBirthday IsNot Nothing).Select(Function(p) p.Player_Name))
        Assert.Equal({"Bea"}, lstPlayers.Where(Function(p) p.NextBirthday Is Nothing).Select(Function(p) p.Player_Name))
        Dim dtNext As Date = lstPlayers(0).NextBirthday.Value
        ' The next birthday must fall on March 2 between today and a year from today, whatever
        ' date the test runs on.
        Assert.True(dtNext >= Today AndAlso dtNext <= Today.AddYears(1) AndAlso dtNext.Month = 3 AndAlso dtNext.Day = 2)
        ' Active only unticked, and All Teams (every player).
        Assert.Equal({"Ann", "Bea", "Cat"}, players.GetPlayersForTeamID(iTeamID, False).Select(Function(p) p.Player_Name))
        ' Inactive Cat is dropped here, while Dee is included though she is on no team.
        Assert.Equal({"Ann", "Bea", "Dee"}, players.GetAllPlayers(False, True).Select(Function(p) p.Player_Name))
    End Sub

    <Fact>
    Public Sub PlayerResultsAndPlayerStatsCountEachPlayersGoalsAssistsAndStats()
        Dim iTeamID As Integer = AddTeam("Hawks").Team_ID
        Dim spring As clsSeasonRec = AddSeason(iTeamID, "Spring")
        Dim fall As clsSeasonRec = AddSeason(iTeamID, "Fall")
        Dim ann As clsPlayerRec = AddPlayer(spring.Season_ID, "Ann")
        Dim bea As clsPlayerRec = AddPlayer(spring.Season_ID, "Bea")
        AddPlayer(fall.Season_ID, "Ann", ann)
        ' Ann scores twice for us in Spring. Next Bea scores in break 2 with Ann named as the
        ' assister by name and by her ID as text.
        Dim g1 As clsGameRec = AddGame(spring.Season_ID, "Rovers", New Date(2026, 4, 4), 0, ann, ann)
        Call New clsGoals().AddGoal(g1.Game_ID, New clsGoalResults(bea, "2", "30", "Ann", True, "", CStr(ann.Player_ID)))
        Dim g2 As clsGameRec = AddGame(fall.Season_ID, "City", New Date(2026, 9, 5), 0, ann)
        Dim fields As New clsResultFields
        fields.AddResultField(New clsResultFieldsRec With {.Field_Name = "Shots", .Sort_Order = 1, .Is_Active = True, .Track_For_Us = True, .Track_For_Them = True})
        Dim iShots As Integer = fields.GetResultFields(True, True).Single().Field_ID
        ' Four shots are recorded for Ann in break 1 of the Fall game only.
        Call New clsFieldResults().AddResults(New clsFieldResultsRec With {.Game_ID = g2.Game_ID, .Player_ID = ann.Player_ID, .Field_ID = iShots, .Is_Our_Team = True, .Break_1_Total = 4})

        ' wndPlayerResults: the season picked in its combo, leaders per stat; the last row (all players) is the grid's total.
        Dim picked As clsSeasonRec = New clsSeasons().GetSeasonsForTeam(iTeamID, Nothing, True).Single(Function(s) s.Season_Name = "Spring")
        ' In Spring Ann has 2 goals and Bea 1. The last row has an empty name and holds the total
        ' of 3.
        Assert.Equal({"Ann 2", "Bea 1", " 3"}, New clsGoals().GetGoalsForSeason(picked.Season_ID, True).Select(Function(r) r.Player_Name & " " & r.All_Break_Total))
        ' Ann's assist on Bea's goal is her only one. Bea has none, and the total row shows 1.
        Assert.Equal({"Ann 1", "Bea 0", " 1"}, New clsGoals().GetAssistsForSeason(picked.Season_ID, True).Select(Function(r) r.Player_Name & " " & r.All_Break_Total))

        ' wndRptPlayerStats: one player's seasons (newest first), a count each, and their sum as Totals.
        Dim lstSeasons As ObservableCollection(Of clsSeasonRec) = New clsSeasons().GetSeasonsForTeamAndPlayerID(iTeamID, ann.Player_ID, Nothing)
        ' Ann's seasons come newest first: Fall with 1 goal, Spring with 2.
        Assert.Equal({"Fall 1", "Spring 2"}, lstSeasons.Select(Function(s) s.Season_Name & " " & New clsGoals().GetGoalCountForSeasonAndPlayer(s.Season_ID, ann.Player_ID)))
        Assert.Equal({0, 1}, lstSeasons.Select(Function(s) New clsGoals().GetAssistCountForSeasonAndPlayer(s.Season_ID, ann.Player_ID)))
        ' GetResultCountForSeasonPlayerAndFieldID takes the player before the season. The 4 shots
        ' count only in Fall.
        Assert.Equal({4, 0}, lstSeasons.Select(Function(s) New clsFieldResults().GetResultCountForSeasonPlayerAndFieldID(ann.Player_ID, s.Season_ID, iShots)))
    End Sub

    <Fact>
    Public Sub WonLostAllGamesAndScoreAnalysisCountTheTeamsResults()
        Dim iTeamID As Integer = AddTeam("Hawks").Team_ID
        Dim iLeague As Integer = AddSeasonType("League", 1)
        Dim iCup As Integer = AddSeasonType("Cup", 2)
        Dim spring As clsSeasonRec = AddSeason(iTeamID, "Spring", iLeague)
        Dim cup As clsSeasonRec = AddSeason(iTeamID, "Cup 2026", iCup)
        Dim ann As clsPlayerRec = AddPlayer(spring.Season_ID, "Ann")
        AddGame(spring.Season_ID, "Rovers", New Date(2026, 4, 4), 0, ann)
        AddGame(spring.Season_ID, "United", New Date(2026, 4, 11), 1)
        AddGame(spring.Season_ID, "City", New Date(2026, 4, 18), 0)
        AddGame(cup.Season_ID, "Rovers", New Date(2026, 6, 6), 0, ann, ann)
        Dim games As New clsGames

        ' wndRptWonLost, one season: won, lost, and the rest tied.
        Dim lstGames As ObservableCollection(Of clsGameRec) = games.GetGamesForSeason(spring.Season_ID)
        ' In Spring, Rovers 1-0 is a win, United 0-1 a loss, and City 0-0 falls into the remainder
        ' as a tie.
        Dim iWon As Integer = lstGames.Where(Function(g) g.Our_Goals > g.Their_Goals).Count
        Dim iLost As Integer = lstGames.Where(Function(g) g.Our_Goals < g.Their_Goals).Count
        Assert.Equal({1, 1, 1}, {iWon, iLost, lstGames.Count - iWon - iLost})
        ' All seasons, the types ticked in its list (all at first), then Cup alone.
        Dim seasons As New clsSeasons
        Dim lstTypes As ObservableCollection(Of clsSeasonTypeRec) = New clsSeasonType().GetSeasonTypes(False)
        ' With all types listed and True, the later-added Cup season comes before Spring.
        Assert.Equal({"Cup 2026", "Spring"}, seasons.GetSeasonsForTeam(iTeamID, lstTypes.Select(Function(t) t.Season_Type_ID).ToList(), True).Select(Function(s) s.Season_Name))
        Assert.Equal({"Cup 2026"}, seasons.GetSeasonsForTeam(iTeamID, New List(Of Integer) From {iCup}, True).Select(Function(s) s.Season_Name))

        ' wndRptAllGames: the team's own types, each season's games (copied into clsAllGamesRec
        ' with the season's name, which needs WPF); Score Analysis charts the same rows.
        Assert.Equal({"League", "Cup"}, New clsSeasonType().GetSeasonTypesForTeam(iTeamID).Select(Function(t) t.Season_Type))
        Dim lstAll As New List(Of String)
        ' The rows are built here as strings, because clsAllGamesRec needs WPF. With False the
        ' seasons come in the order added, so Spring's games precede the Cup game.
        For Each s As clsSeasonRec In seasons.GetSeasonsForTeam(iTeamID, New List(Of Integer) From {iLeague, iCup}, False)
            lstAll.AddRange(games.GetGamesForSeason(s.Season_ID).Select(Function(g) g.GameDateStr & " " & g.Played_Against & " " & g.Our_Goals & "-" & g.Their_Goals & " " & s.Season_Name))
        Next
        Assert.Equal({"2026-04-04 Rovers 1-0 Spring", "2026-04-11 United 0-1 Spring", "2026-04-18 City 0-0 Spring", "2026-06-06 Rovers 2-0 Cup 2026"}, lstAll)
    End Sub

    <Fact>
    Public Sub PracticeReportsCountEachPlayersHeldAndMissedPractices()
        Dim iTeamID As Integer = AddTeam("Hawks").Team_ID
        Dim spring As clsSeasonRec = AddSeason(iTeamID, "Spring")
        Dim fall As clsSeasonRec = AddSeason(iTeamID, "Fall")
        Dim ann As clsPlayerRec = AddPlayer(spring.Season_ID, "Ann")
        Dim bea As clsPlayerRec = AddPlayer(spring.Season_ID, "Bea")
        AddPlayer(fall.Season_ID, "Ann", ann)
        ' These practices are dated in 2025, so they count as already held. Ann misses Passing and
        ' Corners, and Bea misses Corners.
        Dim iMissed As Integer = AddPractice(spring.Season_ID, "Passing", New Date(2025, 4, 2), ann)
        AddPractice(spring.Season_ID, "Shooting", New Date(2025, 4, 9))
        AddPractice(spring.Season_ID, "Corners", New Date(2025, 4, 16), ann, bea)
        AddPractice(fall.Season_ID, "Rondo", New Date(2025, 9, 3))
        Dim plan As New clsPracticePlan

        ' wndRptPractice: practices held so far, and each roster player's missed count.
        Assert.Equal(3, plan.GetPracticesForSeason(spring.Season_ID, True).Count)
        Assert.Equal({"Ann 2", "Bea 1"}, New clsPlayers().GetPlayersForSeasonID(spring.Season_ID, False).Select(Function(p) p.Player_Name & " " & plan.GetNoPracticeCountForSeasonAndPlayer(spring.Season_ID, p.Player_ID)))

        ' wndRptPlayerPractices: every practice of the player's seasons, attended or not.
        Dim lstRows As New List(Of String)
        ' Ann's seasons come newest first, and within a season the practices run in date order.
        For Each s As clsSeasonRec In New clsSeasons().GetSeasonsForTeamAndPlayerID(iTeamID, ann.Player_ID, Nothing)
            For Each p As clsPracticeRec In plan.GetPracticesForSeason(s.Season_ID, True)
                ' A practice with no absence row for Ann reads as attended (True).
                lstRows.Add(s.Season_Name & " " & p.Short_Description & " " & plan.DidPlayerAttendPractice(p.Practice_Plan_ID, ann.Player_ID))
            Next
        Next
        Assert.Equal({"Fall Rondo True", "Spring Passing False", "Spring Shooting True", "Spring Corners False"}, lstRows)

        ' wndRptAllPractices: the ticked teams' practices, newest first; Select opens the plan.
        Dim lstAll As ObservableCollection(Of clsAllPracticeRec) = plan.GetAllPractices(New List(Of Integer) From {iTeamID}, True)
        Assert.Equal({"Rondo Fall", "Corners Spring", "Shooting Spring", "Passing Spring"}, lstAll.Select(Function(p) p.Short_Description & " " & p.Season_Name))
        ' The last row is the oldest practice, Passing, which is the one AddPractice returned as
        ' iMissed.
        Dim picked As clsAllPracticeRec = lstAll.Last()
        Assert.Equal("Passing", plan.GetPlanForID(CInt(picked.Practice_Plan_ID)).Short_Description)
        Assert.Equal(iMissed, CInt(picked.Practice_Plan_ID))
        Assert.Equal("Spring", New clsSeasons().GetSeasonForSeasonID(CInt(picked.Season_ID)).Season_Name)
    End Sub

    ' ---- the rules the reports rest on ----

    <Fact>
    Public Sub CalendarQueriesMatchTheMonthAndTheYearExactly()
        Dim mySeason As clsSeasonRec = AddSeason(AddTeam("Hawks").Team_ID, "All year")
        ' The dates are chosen so that a month 1 query must exclude the October and November games
        ' and the January 2025 game.
        AddGame(mySeason.Season_ID, "January", New Date(2026, 1, 10), 0)
        AddGame(mySeason.Season_ID, "November", New Date(2026, 11, 10), 0)
        AddGame(mySeason.Season_ID, "Last January", New Date(2025, 1, 31), 0)
        AddGame(mySeason.Season_ID, "October", New Date(2026, 10, 1), 0)
        AddPractice(mySeason.Season_ID, "New year", New Date(2026, 1, 1))
        AddPractice(mySeason.Season_ID, "Christmas", New Date(2026, 12, 24))
        Dim games As New clsGames

        Assert.Equal({"January"}, games.GetGamesForMonth(1, 2026, "").Select(Function(g) g.Played_Against))
        Assert.Equal({"November"}, games.GetGamesForMonth(11, 2026, "").Select(Function(g) g.Played_Against))
        Assert.Equal({"Last January"}, games.GetGamesForMonth(1, 2025, "").Select(Function(g) g.Played_Against))
        ' The October 1 and November games must not show up as December.
        Assert.Empty(games.GetGamesForMonth(12, 2026, ""))
        ' The January 1 and December 24 practices check the first and last months of the year.
        Assert.Equal({"New year"}, New clsPracticePlan().GetPracticesForMonth(1, 2026, "").Select(Function(p) p.Short_Description))
        Assert.Equal({"Christmas"}, New clsPracticePlan().GetPracticesForMonth(12, 2026, "").Select(Function(p) p.Short_Description))
    End Sub

    <Fact>
    Public Sub SeasonTypeFiltersKeepOnlySeasonsOfTheTypesListed()
        Dim iTeamID As Integer = AddTeam("Hawks").Team_ID
        Dim iLeague As Integer = AddSeasonType("League", 2)
        Dim iCup As Integer = AddSeasonType("Cup", 1)
        ' Indoor is used by no season, so it must not appear in the team's type list.
        AddSeasonType("Indoor", 3)
        Dim league As clsSeasonRec = AddSeason(iTeamID, "League 2026", iLeague)
        AddSeason(iTeamID, "Cup 2026", iCup)
        ' Friendlies has no type, and Owls League belongs to another team.
        AddSeason(iTeamID, "Friendlies")
        AddSeason(AddTeam("Owls").Team_ID, "Owls League", iLeague)
        Dim ann As clsPlayerRec = AddPlayer(league.Season_ID, "Ann")
        Dim seasons As New clsSeasons

        ' The lists offer the team's own types in sort order; nothing ticked means every season.
        Assert.Equal({"Cup", "League"}, New clsSeasonType().GetSeasonTypesForTeam(iTeamID).Select(Function(t) t.Season_Type))
        ' Nothing means no filter, so the untyped Friendlies season is included, in the order
        ' added.
        Assert.Equal({"League 2026", "Cup 2026", "Friendlies"}, seasons.GetSeasonsForTeam(iTeamID, Nothing, False).Select(Function(s) s.Season_Name))
        ' Cup 2026 comes before League 2026 here, the reverse of the order added.
        Assert.Equal({"Cup 2026", "League 2026"}, seasons.GetSeasonsForTeam(iTeamID, New List(Of Integer) From {iLeague, iCup}, True).Select(Function(s) s.Season_Name))
        Assert.Equal({"League 2026"}, seasons.GetSeasonsForTeam(iTeamID, New List(Of Integer) From {iLeague}, False).Select(Function(s) s.Season_Name))
        ' The returned season carries its type's name in Season_Type.
        Assert.Equal({"League"}, seasons.GetSeasonsForTeamAndPlayerID(iTeamID, ann.Player_ID, New List(Of Integer) From {iLeague}).Select(Function(s) s.Season_Type))
        ' Ann is on no Cup season, so filtering to Cup leaves nothing.
        Assert.Empty(seasons.GetSeasonsForTeamAndPlayerID(iTeamID, ann.Player_ID, New List(Of Integer) From {iCup}))
    End Sub

    <Fact>
    Public Sub TotalsRowsAddUpEachBreakAndStatCountsStayInTheirSeason()
        Dim iTeamID As Integer = AddTeam("Hawks").Team_ID
        Dim spring As clsSeasonRec = AddSeason(iTeamID, "Spring")
        Dim fall As clsSeasonRec = AddSeason(iTeamID, "Fall")
        Dim ann As clsPlayerRec = AddPlayer(spring.Season_ID, "Ann")
        Dim bea As clsPlayerRec = AddPlayer(spring.Season_ID, "Bea")
        AddPlayer(fall.Season_ID, "Ann", ann)
        ' This game has Ann's break-1 goal and one opponents' goal. The adds below put Bea and Ann
        ' in break 2.
        Dim myGame As clsGameRec = AddGame(spring.Season_ID, "Rovers", New Date(2026, 4, 4), 1, ann)
        Dim goals As New clsGoals
        goals.AddGoal(myGame.Game_ID, New clsGoalResults(bea, "2", "31", "", True))
        goals.AddGoal(myGame.Game_ID, New clsGoalResults(ann, "2", "40", "", True))
        AddGame(fall.Season_ID, "City", New Date(2026, 9, 5), 0, ann, ann, ann)

        ' The last row is the totals row. Break 1 holds only Ann's goal, since the opponents' goal
        ' is left out, and break 2 holds Bea's and Ann's.
        Dim totals As clsPlayerGoalTotals = goals.GetGoalsForSeason(spring.Season_ID, True).Last()
        Assert.Equal({1, 2, 3}, {totals.Break_1_Total, totals.Break_2_Total, totals.All_Break_Total})
        Assert.Equal({2, 1}, {goals.GetGoalCountForSeasonAndPlayer(spring.Season_ID, ann.Player_ID), goals.GetGoalCountForSeasonAndPlayer(spring.Season_ID, bea.Player_ID)})
        ' The 3 Fall goals count only for Fall, leaving Ann's Spring count at 2.
        Assert.Equal(3, goals.GetGoalCountForSeasonAndPlayer(fall.Season_ID, ann.Player_ID))
        ' The opponents' goal is theirs alone: one row, not counted for any player.
        Assert.Equal(1, goals.GetGoalsForSeason(spring.Season_ID, False).Single().All_Break_Total)
    End Sub

    <Fact>
    Public Sub AttendanceCountsOnlyPracticesAlreadyHeld()
        Dim mySeason As clsSeasonRec = AddSeason(AddTeam("Hawks").Team_ID, "Spring")
        Dim ann As clsPlayerRec = AddPlayer(mySeason.Season_ID, "Ann")
        AddPractice(mySeason.Season_ID, "Held", New Date(2025, 4, 2), ann)
        AddPractice(mySeason.Season_ID, "Held too", New Date(2025, 4, 9))
        ' Placing this practice 30 days after today makes it planned, not held.
        AddPractice(mySeason.Season_ID, "Planned", Today.AddDays(30))
        Dim plan As New clsPracticePlan

        ' 2 held, 1 missed: the report shows 50 % attended; the planned practice is not counted.
        Assert.Equal({"Held", "Held too"}, plan.GetPracticesForSeason(mySeason.Season_ID, True).Select(Function(p) p.Short_Description))
        Assert.Equal(3, plan.GetPracticesForSeason(mySeason.Season_ID, False).Count)
        ' Ann missed one of the two held practices, which is the 50 % the report shows.
        Assert.Equal(1, plan.GetNoPracticeCountForSeasonAndPlayer(mySeason.Season_ID, ann.Player_ID))
    End Sub

    <Fact>
    Public Sub EvaluationOfAPlayerNotOnTheSeasonIsNotSaved()
        Dim iTeamID As Integer = AddTeam("Hawks").Team_ID
        Dim spring As clsSeasonRec = AddSeason(iTeamID, "Spring")
        Dim fall As clsSeasonRec = AddSeason(iTeamID, "Fall")
        Dim ann As clsPlayerRec = AddPlayer(spring.Season_ID, "Ann")
        Dim players As New clsPlayers

        ' False keeps the row dirty in wndSeasonPlayerEval; no other season's row is touched.
        Assert.False(players.UpdatePlayerEvaluation(fall.Season_ID, ann.Player_ID, "Not here"))
        ' The evaluation read from Season_Players is expected to be still empty, so her Spring row
        ' was not written either.
        Assert.Equal("", Scalar("SELECT Player_Evaluation FROM Season_Players"))
        Assert.Empty(players.GetPlayersForSeasonID(fall.Season_ID, False))
    End Sub

End Class
