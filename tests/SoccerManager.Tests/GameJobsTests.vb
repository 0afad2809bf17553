Imports System.Collections.ObjectModel

''' <summary>
''' The main window's Games box and season picker: each job through the data classes as its window
''' calls them (wndMain, wndAddGame, wndPlayerAvailability, wndLineups/ctrlLineups,
''' wndPrintLineups/ctrlPrintLineup, wndGameResults2/ctrlGoalScored), then the rules they rest on.
''' </summary>
Public Class GameJobsTests
    Inherits DbTest

    ''' <summary>A team and its season, as wndAddTeam and wndAddSeason make them.</summary>
    Friend Shared Function NewSeason(ByVal sName As String, Optional ByVal iTeamID As Integer = -1) As clsSeasonRec
        ' The -1 default makes a new "Hawks" team. Passing a team ID, as the tests do with
        ' spring.Team_ID, adds a second season to the same team.
        Return AddSeason(If(iTeamID = -1, AddTeam("Hawks").Team_ID, iTeamID), sName)
    End Function

    ''' <summary>Players added to the season's roster, as wndPlayers2 adds them.</summary>
    Friend Shared Function AddPlayers(ByVal iSeasonID As Integer, ByVal ParamArray sNames() As String) As List(Of clsPlayerRec)
        Dim players As New clsPlayers
        Dim lst As New List(Of clsPlayerRec)
        For i As Integer = 0 To sNames.Length - 1
            Dim newPlayer As New clsPlayerRec With {.Player_Name = sNames(i), .Is_Active = True}
            ' Player_ID is read from the record straight after AddPlayer, so this helper relies on
            ' AddPlayer filling in the new ID.
            players.AddPlayer(newPlayer)
            ' The third argument is the 1-based position of the name in sNames, so the roster
            ' keeps the order the names were given in.
            players.AddPlayerToSeason(iSeasonID, newPlayer.Player_ID, i + 1)
            lst.Add(newPlayer)
        Next
        Return lst
    End Function

    ''' <summary>A game as wndAddGame saves it: its number proposed by GetNextGameNumberForSeasonID.</summary>
    Private Shared Function AddGame(ByVal iSeasonID As Integer, ByVal sOpponent As String, ByVal dtDate As Date) As clsGameRec
        Dim games As New clsGames
        Dim myGame As New clsGameRec With {.Season_ID = iSeasonID, .Game_Date = dtDate, .Played_Against = sOpponent}
        ' The proposed number is one past the season's highest, so the first two games get 1 and
        ' 2; NextGameNumberIsOnePastTheSeasonsHighest checks this rule.
        myGame.Game_Number = games.GetNextGameNumberForSeasonID(iSeasonID)
        ' Asserting here stops the test at the failing insert rather than at a later, less clear
        ' assertion.
        Assert.True(games.AddGame(myGame))
        Return myGame
    End Function

    ''' <summary>One goal as ctrlGoalScored builds it and wndGameResults2.SaveGoals stores it.</summary>
    Private Shared Sub AddGoal(ByVal iGameID As Integer, ByVal scorer As clsPlayerRec, ByVal iBreak As Integer, ByVal iMinute As Integer,
                               Optional ByVal assist As clsPlayerRec = Nothing)
        ' A goal with no scorer is stored as the opponent's, because isOurTeam is passed as scorer
        ' IsNot Nothing. With no assist, both the assist name and the assist ID are empty strings.
        Dim myGoal As New clsGoalResults(scorer, CStr(iBreak), CStr(iMinute), If(assist Is Nothing, "", assist.Player_Name),
                                         scorer IsNot Nothing, "", If(assist Is Nothing, "", CStr(assist.Player_ID)))
        Call New clsGoals().AddGoal(iGameID, myGoal)
    End Sub

    ''' <summary>A stat field as wndAddResultField adds it, found again by name.</summary>
    Private Shared Function AddField(ByVal sName As String) As Integer
        Dim fields As New clsResultFields
        fields.AddResultField(New clsResultFieldsRec With {.Field_Name = sName, .Sort_Order = 1, .Is_Active = True,
            .Track_For_Us = True, .Track_For_Them = True})
        ' Single throws if the name was added twice or cannot be found, so each test adds a given
        ' field name only once.
        Return fields.GetResultFields(True, True).Single(Function(f) f.Field_Name = sName).Field_ID
    End Function

    ''' <summary>A formation as wndAddFormation saves it: two groups, one scheme, its positions.</summary>
    Private Shared Function AddScheme(ByVal iSeasonID As Integer) As Integer
        Dim groups As New clsGroups
        ' Groups are read back by name at 442 to get their IDs. A second AddScheme call in the
        ' same test would therefore make the Single lookups throw.
        groups.AddGroup(New clsGroupRec With {.Group_Name = "Forward"})
        groups.AddGroup(New clsGroupRec With {.Group_Name = "Goalie"})
        Dim lstGroups As ObservableCollection(Of clsGroupRec) = groups.GetGroups(True)
        Dim myScheme As New clsSchemeRec With {.Season_ID = iSeasonID, .Scheme_Name = "1-1"}
        Call New clsSchemes().AddScheme(myScheme)
        Dim positions As New clsPositions
        ' Block 2 for Striker and block 20 for Keeper are the numbers that the lineup assertions
        ' show, as in "Ann 2" and "Bea 20".
        positions.AddPosition(New clsPositionRec With {.Scheme_ID = myScheme.Scheme_ID, .Block_Num = 2, .Position_Name = "Striker",
            .Group_ID = lstGroups.Single(Function(g) g.Group_Name = "Forward").Group_ID})
        positions.AddPosition(New clsPositionRec With {.Scheme_ID = myScheme.Scheme_ID, .Block_Num = 20, .Position_Name = "Keeper",
            .Group_ID = lstGroups.Single(Function(g) g.Group_Name = "Goalie").Group_ID})
        Return myScheme.Scheme_ID
    End Function

    ''' <summary>
    ''' One break's lineup as ctrlLineups places it (Grid_Drop names the position by scheme and
    ''' name) and wndLineups.SavePositionsForBreak stores it.
    ''' </summary>
    Private Shared Sub SaveLineup(ByVal mySeason As clsSeasonRec, ByVal iGameID As Integer, ByVal iSchemeID As Integer,
                                  ByVal iBreak As Integer, ByVal sStriker As String, ByVal sKeeper As String)
        Dim lineup As New List(Of clsLineupPositionRec)
        ' The lineup is built only from players available for the game. Naming an unavailable
        ' player makes the Single at 465 throw.
        For Each roster As clsPlayerRec In New clsUnavailablePlayers().GetAvailablePlayersForGame(mySeason.Season_ID, iGameID, False)
            lineup.Add(New clsLineupPositionRec(roster))
        Next
        Dim positions As New clsPositions
        For Each placed In {Tuple.Create(sStriker, "Striker"), Tuple.Create(sKeeper, "Keeper")}
            Dim p As clsLineupPositionRec = lineup.Single(Function(r) r.Player_Name = placed.Item1)
            ' The position is looked up by scheme and name, which is how Grid_Drop identifies it.
            p.Position_ID = positions.GetPositionForSchemeAndName(iSchemeID, placed.Item2).Position_ID
            p.Player_Positioned = True
        Next
        Dim playerPositions As New clsPlayerPositions
        ' Deleting the break's rows first makes a second save of the same break replace the first
        ' one, as LineupsAreSavedPerBreakAndReadBack does for break 1.
        playerPositions.DeletePlayerPositionsForGameAndBreak(iGameID, iBreak)
        ' Only placed players are stored, so with three players and two positions the one left out
        ' gets no row. This is why two position rows are expected per game.
        For Each p As clsLineupPositionRec In lineup.Where(Function(r) r.Player_Positioned)
            playerPositions.AddPlayerPosition(New clsPlayerPositionsRec With {.Break_Number = iBreak, .Game_ID = iGameID,
                .Player_ID = p.Player_ID, .Position_ID = p.Position_ID})
        Next
    End Sub

    ''' <summary>Availability as wndPlayerAvailability saves it: the game's list replaced.</summary>
    Private Shared Sub SaveUnavailable(ByVal iGameID As Integer, ByVal ParamArray lstOut() As clsPlayerRec)
        Dim unavail As New clsUnavailablePlayers
        ' Deleting the game's list before inserting means each save replaces the previous list
        ' rather than adding to it.
        unavail.DeleteUnavailablePlayers(iGameID)
        For Each sel As clsPlayerRec In lstOut
            Assert.True(unavail.InsertUnavailablePlayer(iGameID, sel.Player_ID))
        Next
    End Sub

    <Fact>
    Public Sub PickedSeasonShowsItsGamesPracticesAndStatsByType()
        Dim spring As clsSeasonRec = NewSeason("Spring")
        Dim fall As clsSeasonRec = NewSeason("Fall", spring.Team_ID)
        Dim p As List(Of clsPlayerRec) = AddPlayers(spring.Season_ID, "Ann", "Bea")
        Dim g1 As clsGameRec = AddGame(spring.Season_ID, "Rovers", New Date(2026, 4, 4))
        Dim g2 As clsGameRec = AddGame(spring.Season_ID, "United", New Date(2026, 4, 11))
        ' The Fall game must not show up among Spring's games at 508.
        AddGame(fall.Season_ID, "City", New Date(2026, 9, 5))
        AddGoal(g1.Game_ID, p(0), 1, 10, p(1))
        AddGoal(g1.Game_ID, p(1), 2, 30)
        AddGoal(g2.Game_ID, Nothing, 1, 5)
        Dim plan As New clsPracticePlan
        plan.InsertPlan(New clsPracticeRec With {.Season_ID = spring.Season_ID, .Practice_Date = New Date(2026, 4, 2), .Short_Description = "Passing"})
        plan.InsertPlan(New clsPracticeRec With {.Season_ID = spring.Season_ID, .Practice_Date = New Date(2026, 4, 9), .Short_Description = "Shooting"})
        Dim iShots As Integer = AddField("Shots")
        Dim results As New clsFieldResults
        results.AddResults(New clsFieldResultsRec With {.Game_ID = g1.Game_ID, .Player_ID = p(0).Player_ID, .Field_ID = iShots, .Is_Our_Team = True, .Break_1_Total = 3})
        results.AddResults(New clsFieldResultsRec With {.Game_ID = g2.Game_ID, .Field_ID = iShots, .Is_Our_Team = False, .Break_2_Total = 4})

        ' wndMain: the menu's team and season, then its four loads.
        Dim mySeason As clsSeasonRec = New clsTeams().GetTeams().Single().Seasons.Single(Function(s) s.Season_Name = "Spring")
        ' Neither game was given a score, so Our_Goals and Their_Goals come from the goal rows.
        ' Rovers has two goals by our players and United has one opponent goal.
        Dim lstGames As ObservableCollection(Of clsGameRec) = New clsGames().GetGamesForSeason(mySeason.Season_ID)
        Assert.Equal({"Rovers 2-0", "United 0-1"}, lstGames.Select(Function(g) g.Played_Against & " " & g.Our_Goals & "-" & g.Their_Goals))
        Assert.Equal({"Passing", "Shooting"}, plan.GetPracticesForSeason(mySeason.Season_ID, False).Select(Function(r) r.Short_Description))
        Dim goals As New clsGoals
        Dim ourGoals As ObservableCollection(Of clsPlayerGoalTotals) = goals.GetGoalsForSeason(mySeason.Season_ID, True)
        ' The last row has no name and carries the sum, 1 + 1 = 2.
        Assert.Equal({"Ann 1", "Bea 1", " 2"}, ourGoals.Select(Function(r) r.Player_Name & " " & r.All_Break_Total))
        Assert.Equal(1, goals.GetGoalsForSeason(mySeason.Season_ID, False).Last().All_Break_Total)
        ' Ann made no assists, Bea assisted Ann's goal once, and the totals row gives 1.
        Assert.Equal({0, 1, 1}, goals.GetAssistsForSeason(mySeason.Season_ID, True).Select(Function(r) r.All_Break_Total))
        ' The opponent side has no assists, so only a single row with a total of 0 comes back.
        Assert.Equal(0, goals.GetAssistsForSeason(mySeason.Season_ID, False).Single().All_Break_Total)
        Assert.Equal("Shots", New clsResultFields().GetResultFields(True, True).Single().Field_Name)
        ' Ann has 3 shots and Bea has none, so the rows are 3, 0 and a total of 3. The opponent's
        ' break 2 row stays apart at 518.
        Assert.Equal({3, 0, 3}, results.GetResultsForSeasonAndFieldID(mySeason.Season_ID, iShots, True).Select(Function(r) r.All_Break_Total))
        Assert.Equal(4, results.GetResultsForSeasonAndFieldID(mySeason.Season_ID, iShots, False).Single().Break_2_Total)
    End Sub

    <Fact>
    Public Sub NewGameTakesTheProposedNumberThenIsEditedAndDeleted()
        Dim mySeason As clsSeasonRec = NewSeason("Spring")
        Dim games As New clsGames
        ' wndAddGame.CreateNewGame, Save, then Create Another.
        Dim first As clsGameRec = AddGame(mySeason.Season_ID, "Rovers", New Date(2026, 4, 4))
        Dim second As clsGameRec = AddGame(mySeason.Season_ID, "United", New Date(2026, 4, 11))
        ' The numbers are 1 then 2, as proposed by GetNextGameNumberForSeasonID.
        Assert.Equal({1, 2}, {first.Game_Number, second.Game_Number})
        Assert.True(first.Game_ID > 0 And second.Game_ID > first.Game_ID)

        ' First() is Rovers, the game numbered 1.
        Dim editGame As clsGameRec = games.GetGamesForSeason(mySeason.Season_ID).First()
        editGame.Played_Against = "Rovers B"
        editGame.Game_Date = New Date(2026, 4, 5)
        Assert.True(games.UpdateGame(editGame))
        ' After this delete, only the edited game should remain.
        Assert.True(games.DeleteGame(second.Game_ID))

        Dim lstGames As ObservableCollection(Of clsGameRec) = games.GetGamesForSeason(mySeason.Season_ID)
        Assert.Equal("Rovers B", lstGames.Single().Played_Against)
        Assert.Equal(New Date(2026, 4, 5), lstGames.Single().Game_Date)
    End Sub

    ''' <summary>
    ''' wndAddGame's and wndSeasonEval's Save buttons bind IsDirty: the record must announce it when
    ''' an edit marks it, or Save stays disabled.
    ''' </summary>
    <Fact>
    Public Sub EditedGameAndSeasonEvaluationAnnounceIsDirty()
        Dim lstAnnounced As New List(Of String)
        ' wndAddGame.BindGameToControls, then typing in txtOpponent.
        Dim myGame As New clsGameRec
        ' Marking the record Unchanged before attaching the handler means any IsDirty notice comes
        ' from the edit at 553.
        myGame.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
        AddHandler myGame.PropertyChanged, Sub(s, e) lstAnnounced.Add("game " & e.PropertyName)
        myGame.Played_Against = "Rovers"
        ' wndSeasonEval.TextBox_KeyDown on the main window's season.
        NewSeason("Spring")
        Dim mySeason As clsSeasonRec = New clsTeams().GetTeams().Single().Seasons.Single()
        AddHandler mySeason.PropertyChanged, Sub(s, e) lstAnnounced.Add("season " & e.PropertyName)
        ' A season freshly loaded through GetTeams starts out clean.
        Assert.False(mySeason.IsDirty)
        mySeason.EntityState = clsDirtyDog.EntityStateEnum.Modified
        ' The season reports dirty only once it is marked Modified and RowHeaderPropChange has
        ' been called; the assertion at 564 expects that call to raise the IsDirty notice.
        mySeason.RowHeaderPropChange()

        Assert.True(myGame.IsDirty And mySeason.IsDirty)
        Assert.Contains("game IsDirty", lstAnnounced)
        Assert.Contains("season IsDirty", lstAnnounced)
    End Sub

    <Fact>
    Public Sub AvailabilitySavedForAGameReplacesItsList()
        Dim mySeason As clsSeasonRec = NewSeason("Spring")
        Dim p As List(Of clsPlayerRec) = AddPlayers(mySeason.Season_ID, "Ann", "Bea", "Cat")
        Dim myGame As clsGameRec = AddGame(mySeason.Season_ID, "Rovers", New Date(2026, 4, 4))
        Dim unavail As New clsUnavailablePlayers

        ' Ann and Cat are marked out. The IDs are sorted before comparing, so the order in which
        ' they are stored does not matter.
        SaveUnavailable(myGame.Game_ID, p(0), p(2))
        Assert.Equal({p(0).Player_ID, p(2).Player_ID}, unavail.GetUnavailablePlayers(myGame.Game_ID).Select(Function(r) CInt(r.Player_ID)).OrderBy(Function(i) i))
        ' Saving only Cat replaces the earlier list, which leaves Ann available again.
        SaveUnavailable(myGame.Game_ID, p(2))
        Assert.Equal({"Cat"}, unavail.GetUnAvailablePlayersForGame(mySeason.Season_ID, myGame.Game_ID).Select(Function(r) r.Player_Name))
        Assert.Equal({"Ann", "Bea"}, unavail.GetAvailablePlayersForGame(mySeason.Season_ID, myGame.Game_ID).Select(Function(r) r.Player_Name))
    End Sub

    <Fact>
    Public Sub LineupsAreSavedPerBreakAndReadBack()
        Dim mySeason As clsSeasonRec = NewSeason("Spring")
        AddPlayers(mySeason.Season_ID, "Ann", "Bea", "Cat")
        Dim myGame As clsGameRec = AddGame(mySeason.Season_ID, "Rovers", New Date(2026, 4, 4))
        Dim iScheme As Integer = AddScheme(mySeason.Season_ID)

        SaveLineup(mySeason, myGame.Game_ID, iScheme, 1, "Ann", "Bea")
        SaveLineup(mySeason, myGame.Game_ID, iScheme, 2, "Bea", "Cat")
        ' Re-saving break 1 with Cat as Striker and Ann as Keeper replaces that break's first
        ' lineup, while break 2 is left alone.
        SaveLineup(mySeason, myGame.Game_ID, iScheme, 1, "Cat", "Ann")

        ' ctrlLineups.GetExistingLineup per break, and the scheme it selects from the first position.
        Dim playerPositions As New clsPlayerPositions
        Dim break1 As ObservableCollection(Of clsPlayerPositionsRec) = playerPositions.GetPlayerPositionsForGameAndBreak(myGame.Game_ID, 1)
        ' Rows come back Striker (block 2) before Keeper (block 20).
        Assert.Equal({"Cat 2", "Ann 20"}, break1.Select(Function(r) r.Player_Name & " " & r.Block_Num))
        Assert.Equal({"Bea 2", "Cat 20"}, playerPositions.GetPlayerPositionsForGameAndBreak(myGame.Game_ID, 2).Select(Function(r) r.Player_Name & " " & r.Block_Num))
        ' As in ctrlLineups, the scheme is recovered from the position of the first row.
        Assert.Equal(iScheme, New clsPositions().GetPositionForID(break1(0).Position_ID).Scheme_ID)
        ' wndLineups counts each player's breaks per position group.
        Dim dtbl As System.Data.DataTable = New clsGames().GetPlayerPositionsForGameID(myGame.Game_ID)
        ' The rows span both breaks. Bea appears only as a Forward because her break 1 Keeper row
        ' was replaced at 590. The rows are sorted so that database order does not matter.
        Assert.Equal({"Ann Goalie", "Bea Forward", "Cat Forward", "Cat Goalie"},
                     dtbl.Rows.Cast(Of System.Data.DataRow)().Select(Function(r) CStr(r("Player_Name")) & " " & CStr(r("Group_Name"))).OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub PrintedLineupShowsEachBreaksPlayersAndWhoSitsOut()
        Dim mySeason As clsSeasonRec = NewSeason("Spring")
        AddPlayers(mySeason.Season_ID, "Ann", "Bea", "Cat")
        Dim myGame As clsGameRec = AddGame(mySeason.Season_ID, "Rovers", New Date(2026, 4, 4))
        Dim iScheme As Integer = AddScheme(mySeason.Season_ID)
        SaveLineup(mySeason, myGame.Game_ID, iScheme, 1, "Ann", "Bea")
        SaveLineup(mySeason, myGame.Game_ID, iScheme, 2, "Bea", "Cat")

        ' wndPrintLineups reads the season of the game; each ctrlPrintLineup its break.
        Dim printSeason As clsSeasonRec = New clsSeasons().GetSeasonForSeasonID(myGame.Season_ID)
        Assert.Equal("Hawks - Spring", printSeason.Team_Name & " - " & printSeason.Season_Name)
        ' The season as created has two breaks, which is why the loop at 619 covers breaks 1 and
        ' 2.
        Assert.Equal(2, printSeason.Number_Of_Breaks)
        Dim available As ObservableCollection(Of clsPlayerRec) = New clsUnavailablePlayers().GetAvailablePlayersForGame(printSeason.Season_ID, myGame.Game_ID, False)
        Dim playerPositions As New clsPlayerPositions
        ' Each tuple holds a break, its placed players with their blocks, and the one available
        ' player who sits out.
        For Each expected In {Tuple.Create(1, "Ann 2, Bea 20", "Cat"), Tuple.Create(2, "Bea 2, Cat 20", "Ann")}
            Dim placed As ObservableCollection(Of clsPlayerPositionsRec) = playerPositions.GetPlayerPositionsForGameAndBreak(myGame.Game_ID, expected.Item1)
            Assert.Equal(expected.Item2, String.Join(", ", placed.Select(Function(r) r.Player_Name & " " & New clsPositions().GetPositionForID(r.Position_ID).Block_Num)))
            ' Single requires exactly one available player to be left unplaced in each break: Cat
            ' in break 1 and Ann in break 2.
            Assert.Equal(expected.Item3, available.Single(Function(a) Not placed.Any(Function(r) r.Player_ID = a.Player_ID)).Player_Name)
        Next
    End Sub

    <Fact>
    Public Sub GameResultsAreSavedAndTheGoalCountsFollow()
        Dim mySeason As clsSeasonRec = NewSeason("Spring")
        AddPlayers(mySeason.Season_ID, "Ann", "Bea")
        Dim myGame As clsGameRec = AddGame(mySeason.Season_ID, "Rovers", New Date(2026, 4, 4))
        Dim iShots As Integer = AddField("Shots")
        Dim goals As New clsGoals
        Dim games As New clsGames
        Dim results As New clsFieldResults

        ' wndGameResults2: its season and players, the goals from ctrlGoalScored, then Save.
        Dim season As clsSeasonRec = New clsSeasons().GetSeasonForSeasonID(myGame.Season_ID)
        ' The roster keeps its insert order, so index 0 is Ann and index 1 is Bea.
        Dim lstPlayers As ObservableCollection(Of clsPlayerRec) = New clsPlayers().GetPlayersForSeasonID(season.Season_ID, False)
        Dim lstGoalResults As List(Of clsGoalResults) = goals.GetGoalResultsForGame(myGame.Game_ID)
        ' Bea's break 2 goal is added first, to show at 666 that reading back does not keep insert
        ' order.
        lstGoalResults.Add(New clsGoalResults(lstPlayers(1), "2", "31", "Ann", True, "header", CStr(lstPlayers(0).Player_ID)))
        lstGoalResults.Add(New clsGoalResults(lstPlayers(0), "1", "12", "", True, "", ""))
        lstGoalResults.Add(New clsGoalResults(Nothing, "1", "20", "", False, "", ""))
        ' Both our goals and the opponent's are deleted before re-adding, so Save replaces the
        ' game's goals instead of doubling them.
        goals.DeleteGoalsForGame(myGame.Game_ID, True)
        goals.DeleteGoalsForGame(myGame.Game_ID, False)
        For Each goal As clsGoalResults In lstGoalResults
            goals.AddGoal(myGame.Game_ID, goal)
        Next
        ' The counts give 2 for us and 1 for them, which is what 671 shows as "2-1".
        myGame.Our_Goals = goals.GetGoalCountForGame(myGame.Game_ID, True)
        myGame.Their_Goals = goals.GetGoalCountForGame(myGame.Game_ID, False)
        myGame.Game_Results = "Won in the rain"
        Assert.True(games.UpdateGame(myGame))
        ' Save Stats: our players' and the opponent's rows for one stat.
        Dim lstPlayerStats As ObservableCollection(Of clsFieldResultsRec) = results.GetResultsForGame(season.Season_ID, myGame.Game_ID, iShots, True)
        lstPlayerStats(0).Break_1_Total = 2
        lstPlayerStats(0).Break_2_Total = 1
        results.DeleteResultForGameAndFieldID(myGame.Game_ID, iShots, True)
        ' Only rows with a non-zero total are stored, so Bea's all-zero row is not saved.
        For Each myRec In lstPlayerStats.Where(Function(r) r.All_Break_Total > 0)
            results.AddResults(myRec)
        Next
        Dim lstOpponentStats As ObservableCollection(Of clsFieldResultsRec) = results.GetResultsForGame(season.Season_ID, myGame.Game_ID, iShots, False)
        ' The opponent side has a single row, which gets 5 in break 2.
        lstOpponentStats(0).Break_2_Total = 5
        results.DeleteResultForGameAndFieldID(myGame.Game_ID, iShots, False)
        results.AddResults(lstOpponentStats(0))

        Dim readBack As List(Of clsGoalResults) = goals.GetGoalResultsForGame(myGame.Game_ID)
        ' The goals read back ordered by break and then minute, so Bea's break 2 goal ends up last
        ' even though it was added first.
        Assert.Equal({"1 12 Ann  True", "1 20   -    False", "2 31 Bea Ann True"},
                     readBack.Select(Function(r) r.GoalBreakNum & " " & r.GoalTime & " " & r.PlayerGoalName & " " & r.PlayerAssistNames & " " & r.IsOurTeam))
        Assert.Equal("header", readBack(2).GoalDescription)
        ' The assist ID string passed at 640 comes back unchanged.
        Assert.Equal(CStr(lstPlayers(0).Player_ID), readBack(2).PlayerAssistIDs)
        Dim shownGame As clsGameRec = games.GetGamesForSeason(season.Season_ID).Single()
        Assert.Equal("2-1 Won in the rain", shownGame.Our_Goals & "-" & shownGame.Their_Goals & " " & shownGame.Game_Results)
        ' Ann 3, Bea 0 and a total of 3 confirm that the saved row survived the delete and re-add.
        Assert.Equal({3, 0, 3}, results.GetResultsForGame(season.Season_ID, myGame.Game_ID, iShots, True).Select(Function(r) r.All_Break_Total))
        Assert.Equal(5, results.GetResultsForGame(season.Season_ID, myGame.Game_ID, iShots, False).Single().Break_2_Total)
    End Sub

    <Fact>
    Public Sub GoalsDecideEachGameWonLostOrTied()
        Dim mySeason As clsSeasonRec = NewSeason("Spring")
        Dim p As List(Of clsPlayerRec) = AddPlayers(mySeason.Season_ID, "Ann")
        Dim won As clsGameRec = AddGame(mySeason.Season_ID, "Rovers", New Date(2026, 4, 4))
        Dim lost As clsGameRec = AddGame(mySeason.Season_ID, "United", New Date(2026, 4, 11))
        Dim tied As clsGameRec = AddGame(mySeason.Season_ID, "City", New Date(2026, 4, 18))
        AddGame(mySeason.Season_ID, "Town", New Date(2026, 4, 25))
        AddGoal(won.Game_ID, p(0), 1, 3)
        AddGoal(won.Game_ID, p(0), 2, 40)
        AddGoal(won.Game_ID, Nothing, 2, 44)
        AddGoal(lost.Game_ID, Nothing, 1, 8)
        AddGoal(tied.Game_ID, p(0), 1, 9)
        AddGoal(tied.Game_ID, Nothing, 2, 30)

        Dim lstGames As ObservableCollection(Of clsGameRec) = New clsGames().GetGamesForSeason(mySeason.Season_ID)
        ' Each score comes from the goals: Rovers 2-1, United 0-1, City 1-1, and Town, which has
        ' no goals, 0-0.
        Assert.Equal({"2-1", "0-1", "1-1", "0-0"}, lstGames.Select(Function(g) g.Our_Goals & "-" & g.Their_Goals))
        ' A win shows LightGreen and a loss Salmon; both the 1-1 tie and the goalless 0-0 show
        ' White.
        Assert.Equal({"LightGreen", "Salmon", "White", "White"}, lstGames.Select(Function(g) g.WonLostColor))
        ' Only our scorers are listed, so the opponent's goal in this game adds no entry.
        Assert.Equal({"Ann-2"}, lstGames(0).Player_Goal_Totals.Select(Function(t) t.Player_Name & "-" & t.All_Break_Total))
    End Sub

    <Fact>
    Public Sub NextGameNumberIsOnePastTheSeasonsHighest()
        Dim spring As clsSeasonRec = NewSeason("Spring")
        Dim fall As clsSeasonRec = NewSeason("Fall", spring.Team_ID)
        Dim games As New clsGames
        Assert.Equal(1, games.GetNextGameNumberForSeasonID(spring.Season_ID))
        ' Numbers are added out of order and with gaps: 4, then 2.
        Assert.True(games.AddGame(New clsGameRec With {.Season_ID = spring.Season_ID, .Game_Number = 4, .Played_Against = "Rovers"}))
        Assert.True(games.AddGame(New clsGameRec With {.Season_ID = spring.Season_ID, .Game_Number = 2, .Played_Against = "United"}))
        ' The result is 5, one past the highest number (4), not the count of games plus one, which
        ' would give 3.
        Assert.Equal(5, games.GetNextGameNumberForSeasonID(spring.Season_ID))
        ' Numbering is per season, so Fall still starts at 1.
        Assert.Equal(1, games.GetNextGameNumberForSeasonID(fall.Season_ID))
    End Sub

    <Fact>
    Public Sub DeletingAGameRemovesItsGoalsStatsLineupsAndAvailability()
        Dim mySeason As clsSeasonRec = NewSeason("Spring")
        Dim p As List(Of clsPlayerRec) = AddPlayers(mySeason.Season_ID, "Ann", "Bea", "Cat")
        Dim iScheme As Integer = AddScheme(mySeason.Season_ID)
        Dim iShots As Integer = AddField("Shots")
        Dim lstGames As New List(Of clsGameRec)
        ' Both games get the same data: two goals, one stat row, Cat marked out, and a break 1
        ' lineup of Ann and Bea. Their counts can then be compared directly.
        For Each sOpponent As String In {"Rovers", "United"}
            Dim myGame As clsGameRec = AddGame(mySeason.Season_ID, sOpponent, New Date(2026, 4, 4))
            AddGoal(myGame.Game_ID, p(0), 1, 5)
            AddGoal(myGame.Game_ID, Nothing, 2, 30)
            Call New clsFieldResults().AddResults(New clsFieldResultsRec With {.Game_ID = myGame.Game_ID, .Player_ID = p(0).Player_ID,
                .Field_ID = iShots, .Is_Our_Team = True, .Break_1_Total = 2})
            SaveUnavailable(myGame.Game_ID, p(2))
            SaveLineup(mySeason, myGame.Game_ID, iScheme, 1, "Ann", "Bea")
            lstGames.Add(myGame)
        Next

        ' Only the first game is deleted. The second stays as a control to show the delete touches
        ' nothing outside that game.
        Assert.True(New clsGames().DeleteGame(lstGames(0).Game_ID))

        For Each myGame As clsGameRec In lstGames
            ' The deleted game (matched by reference) expects 0 and the kept one 1, so the kept
            ' game expects 2 goals and 2 position rows.
            Dim iExpect As Integer = If(myGame Is lstGames(0), 0, 1)
            Assert.Equal(2 * iExpect, New clsGoals().GetGoalResultsForGame(myGame.Game_ID).Count)
            Assert.Equal(iExpect, New clsFieldResults().GetResultForGameAndFieldID(myGame.Game_ID, iShots, True).Rows.Count)
            Assert.Equal(2 * iExpect, New clsGames().GetPlayerPositionsForGameID(myGame.Game_ID).Rows.Count)
            Assert.Equal(iExpect, New clsUnavailablePlayers().GetUnavailablePlayers(myGame.Game_ID).Count)
        Next
        Assert.Equal("United", New clsGames().GetGamesForSeason(mySeason.Season_ID).Single().Played_Against)
    End Sub

    <Fact>
    Public Sub UnavailablePlayersAreLeftOutOfThatGamesLineupAndStatLists()
        Dim mySeason As clsSeasonRec = NewSeason("Spring")
        ' The names are added out of alphabetical order, so roster order is Cat, Ann, Bea and p(1)
        ' is Ann.
        Dim p As List(Of clsPlayerRec) = AddPlayers(mySeason.Season_ID, "Cat", "Ann", "Bea")
        Dim out As clsGameRec = AddGame(mySeason.Season_ID, "Rovers", New Date(2026, 4, 4))
        Dim other As clsGameRec = AddGame(mySeason.Season_ID, "United", New Date(2026, 4, 11))
        Dim iShots As Integer = AddField("Shots")
        SaveUnavailable(out.Game_ID, p(1))
        ' a result stored for Ann before she was marked out must not break the game's stat list
        Call New clsFieldResults().AddResults(New clsFieldResultsRec With {.Game_ID = out.Game_ID, .Player_ID = p(1).Player_ID,
            .Field_ID = iShots, .Is_Our_Team = True, .Break_1_Total = 1})

        Dim unavail As New clsUnavailablePlayers
        ' The available list comes back sorted by name (Bea, Cat), not in roster order.
        Assert.Equal({"Bea", "Cat"}, unavail.GetAvailablePlayersForGame(mySeason.Season_ID, out.Game_ID, False).Select(Function(r) r.Player_Name))
        Assert.Equal({"Ann", "Bea", "Cat"}, unavail.GetAvailablePlayersForGame(mySeason.Season_ID, other.Game_ID, False).Select(Function(r) r.Player_Name))
        ' Ann's stored result is left out of the out-game's list, which holds Bea, Cat and a final
        ' row with Player_ID -1.
        Assert.Equal({p(2).Player_ID, p(0).Player_ID, -1}, New clsFieldResults().GetResultsForGame(mySeason.Season_ID, out.Game_ID, iShots, True).Select(Function(r) r.Player_ID))
    End Sub

    <Fact>
    Public Sub OurGoalsAndTheirsAreKeptApart()
        Dim mySeason As clsSeasonRec = NewSeason("Spring")
        Dim p As List(Of clsPlayerRec) = AddPlayers(mySeason.Season_ID, "Ann")
        Dim myGame As clsGameRec = AddGame(mySeason.Season_ID, "Rovers", New Date(2026, 4, 4))
        AddGoal(myGame.Game_ID, p(0), 1, 5)
        AddGoal(myGame.Game_ID, p(0), 2, 33)
        AddGoal(myGame.Game_ID, Nothing, 1, 12)
        Dim goals As New clsGoals
        ' Two goals have scorers and one has none, giving 2 for us and 1 for them.
        Assert.Equal({2, 1}, {goals.GetGoalCountForGame(myGame.Game_ID, True), goals.GetGoalCountForGame(myGame.Game_ID, False)})

        ' Deleting with False removes only the opponent's goals, so our count stays 2.
        goals.DeleteGoalsForGame(myGame.Game_ID, False)

        Assert.Equal({2, 0}, {goals.GetGoalCountForGame(myGame.Game_ID, True), goals.GetGoalCountForGame(myGame.Game_ID, False)})
        ' Our season totals are untouched: Ann 2 and a totals row of 2.
        Assert.Equal({"Ann 2", " 2"}, goals.GetGoalsForSeason(mySeason.Season_ID, True).Select(Function(r) r.Player_Name & " " & r.All_Break_Total))
        ' The opponent side keeps one row, now with a total of 0.
        Assert.Equal(0, goals.GetGoalsForSeason(mySeason.Season_ID, False).Single().All_Break_Total)
    End Sub

End Class
