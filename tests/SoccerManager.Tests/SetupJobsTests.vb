Imports System.Collections.ObjectModel

''' <summary>
''' The main window's File and Setup menus: each job through the data classes as its window calls
''' them (wndAddResultField, wndAddPositionGroup, wndAddSeasonType, wndAddAgeGroup, wndAddTeam,
''' wndAddSeason, wndPlayers2, wndAddFormation, wndEditAllPlayers, wndCopySeason), read back as
''' wndMain and the windows read it; then the rules they rest on. Practice documents and drills are
''' in SetupJobsLibraryTests.
''' </summary>
Public Class SetupJobsTests
    Inherits DbTest

    ''' <summary>A grid's blank row as the windows add it (Unchanged until typed into).</summary>
    Private Shared Function BlankFieldRow(ByVal lst As ObservableCollection(Of clsResultFieldsRec), ByVal bOurs As Boolean) As clsResultFieldsRec
        ' Sort_Order is the row count plus one, so the blank row sorts after the loaded rows: with
        ' two fields loaded it gets 3. The two Track flags are set as opposites, so the row
        ' belongs to one side's grid only.
        Dim rec As New clsResultFieldsRec With {.Track_For_Us = bOurs, .Track_For_Them = Not bOurs, .Is_Active = True, .Sort_Order = lst.Count + 1}
        ' The state is set after the initializer. The row counts as dirty only once a later
        ' property change marks it, as when Field_Name is assigned in the stat-fields test, and
        ' only then does SaveFieldRows pick it up.
        rec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
        lst.Add(rec)
        Return rec
    End Function

    ''' <summary>wndAddResultField's Save: dirty named rows updated when they have an ID, else added.</summary>
    Private Shared Sub SaveFieldRows(ByVal lst As IEnumerable(Of clsResultFieldsRec))
        Dim fields As New clsResultFields
        ' ToList takes a snapshot before any Add or Update runs, so a save that changes a record's
        ' dirty state cannot change the sequence being walked. Rows whose name is blank or only
        ' spaces, such as an untouched grid row, are skipped.
        For Each rec As clsResultFieldsRec In lst.Where(Function(r) r.IsDirty AndAlso r.Field_Name.Trim <> "").ToList()
            ' A positive Field_ID means the row is already stored. The second Save in the
            ' stat-fields test needs AddResultField to leave a positive ID on the record, or the
            ' mended "Shots" would be added as a second row beside "Shtos".
            If rec.Field_ID > 0 Then fields.UpdateResultField(rec) Else fields.AddResultField(rec)
        Next
    End Sub

    ''' <summary>The Up button: the row moved one place up, then the named rows renumbered 1..n.</summary>
    Private Shared Sub MoveUp(Of T)(ByVal lst As ObservableCollection(Of T), ByVal item As T, ByVal renumber As Action(Of T, Integer))
        ' The item must not already be first. At index 0, Insert would be called with -1 and
        ' throw.
        Dim i As Integer = lst.IndexOf(item)
        lst.RemoveAt(i)
        lst.Insert(i - 1, item)
        ' Every row is renumbered by its new position, not only the two that swapped. For example,
        ' [Shots, Saves, Fouls] with Fouls moved up becomes [Shots, Fouls, Saves] with orders 1, 2
        ' and 3.
        For n As Integer = 0 To lst.Count - 1
            renumber(lst(n), n + 1)
        Next
    End Sub

    ''' <summary>wndAddTeam's Save in new-team mode: added at the top, renumbered, given its temporary season.</summary>
    Private Shared Function AddTeamAsWindow(ByVal lstTeams As ObservableCollection(Of clsTeamRec), ByVal sName As String, ByVal sColor As String) As clsTeamRec
        Dim teams As New clsTeams
        Dim rec As New clsTeamRec With {.Team_Name = sName, .Team_Description = sName & " desc", .Team_Color = sColor}
        ' The Team_ID filled in here is read again at the season step below. Without it the
        ' temporary season would not belong to the new team.
        Assert.True(teams.AddTeam(rec, ""))
        ' The new team goes in at index 0, and each team's Sort_Order is rewritten and saved.
        ' After adding Hawks and then Owls the list is [Owls, Hawks] with orders 1 and 2.
        lstTeams.Insert(0, rec)
        For i As Integer = 0 To lstTeams.Count - 1
            lstTeams(i).Sort_Order = i + 1
            teams.UpdateTeamSortOrder(lstTeams(i))
        Next
        ' The season name carries the current year. The teams test builds its expected text from
        ' Now.Year in the same way.
        Dim newRec As New clsSeasonRec With {.Team_ID = rec.Team_ID, .Team_Name = rec.Team_Name, .Season_Name = Now.Year & " Season",
            .Max_Players_On_Field = 11, .Number_Of_Breaks = 2}
        Assert.True(New clsSeasons().AddSeason(newRec, ""))
        Return rec
    End Function

    ''' <summary>wndAddSeason's Save in add mode, for the team passed in.</summary>
    Private Shared Function AddSeasonAsWindow(ByVal myTeam As clsTeamRec, ByVal sName As String, Optional ByVal iMaxPlayers As Integer = 11) As clsSeasonRec
        ' Team_Name is copied as well as Team_ID, so the record reads the same as one loaded with
        ' its team.
        Dim mySeason As New clsSeasonRec With {.Team_ID = myTeam.Team_ID, .Team_Name = myTeam.Team_Name}
        mySeason.Season_Name = sName
        mySeason.Max_Players_On_Field = iMaxPlayers
        mySeason.Number_Of_Breaks = 4
        mySeason.Break_Time = 5
        mySeason.Season_Description = sName & " desc"
        ' -1 stands for "no season type", the same ID that GetSeasonTypes(True) gives its blank
        ' choice.
        mySeason.Season_Type_ID = -1
        ' The Season_ID assigned by AddSeason is what every later helper and query uses.
        Assert.True(New clsSeasons().AddSeason(mySeason, ""))
        Return mySeason
    End Function

    ''' <summary>wndPlayers2's Add New Player: FillPlayerClass, AddPlayer, AddPlayerToSeason.</summary>
    Private Shared Function AddNewPlayer(ByVal iSeasonID As Integer, ByVal sName As String, ByVal sUniform As String) As clsPlayerRec
        Dim players As New clsPlayers
        Dim iNum As Integer
        ' Player_ID starts at -1 before AddPlayer. A uniform that parses is normalised through
        ' CStr, so "07" becomes "7", and a blank or non-numeric entry becomes "-1".
        Dim newPlayer As New clsPlayerRec With {.Season_ID = iSeasonID, .Player_ID = -1, .Player_Name = sName, .Player_First_Name = sName,
            .Player_Last_Name = "Lee", .Email = sName.ToLower & "@example.org", .Phone1 = "555-0100", .Is_Active = True,
            .Uniform_Number = If(Integer.TryParse(sUniform, iNum), CStr(iNum), "-1")}
        players.AddPlayer(newPlayer)
        ' This call uses the Player_ID that AddPlayer set. CInt turns "-1" into -1, and the copy
        ' test shows such a player read back with an empty Uniform_Number.
        players.AddPlayerToSeason(newPlayer.Season_ID, newPlayer.Player_ID, CInt(newPlayer.Uniform_Number))
        Return newPlayer
    End Function

    Private Shared Function AddGame(ByVal iSeasonID As Integer) As clsGameRec
        ' The returned record's Game_ID is what goals, stat values and player positions are
        ' attached to.
        Dim myGame As New clsGameRec With {.Season_ID = iSeasonID, .Game_Date = New Date(2026, 4, 4), .Played_Against = "Rovers", .Game_Number = 1}
        Assert.True(New clsGames().AddGame(myGame))
        Return myGame
    End Function

    ''' <summary>A formation as wndAddFormation saves a new one: the scheme, then one position per block.</summary>
    Private Shared Function AddFormation(ByVal iSeasonID As Integer, ByVal sName As String, ByVal ParamArray blocks() As Tuple(Of Integer, String, Integer)) As clsSchemeRec
        Dim rec As New clsSchemeRec With {.Season_ID = iSeasonID, .Scheme_Name = sName}
        Dim schemes As New clsSchemes
        ' The same name check as the window runs before it saves. A name already used in this
        ' season fails the test here.
        Assert.False(schemes.SchemeNameExistsForSeason(iSeasonID, sName))
        schemes.AddScheme(rec)
        ' In each tuple, Item1 is the block number, Item2 the position name and Item3 the group
        ' ID; the tests pass 0 where no group is chosen.
        For Each b In blocks
            Call New clsPositions().AddPosition(New clsPositionRec With {.Scheme_ID = rec.Scheme_ID, .Block_Num = b.Item1, .Position_Name = b.Item2, .Group_ID = b.Item3})
        Next
        Return rec
    End Function

    <Fact>
    Public Sub StatFieldsAreAddedEditedAndReorderedAndTheMainStatCombosFollow()
        ' Stat Fields: a name typed into each grid's blank row, Save; then, still open, the first name mended, Save.
        Dim fields As New clsResultFields
        ' The first argument picks our side or theirs. The second limits the list to active
        ' fields, as the asserts at the end show.
        Dim lstOur As ObservableCollection(Of clsResultFieldsRec) = fields.GetResultFields(True, False)
        Dim lstTheir As ObservableCollection(Of clsResultFieldsRec) = fields.GetResultFields(False, False)
        Dim shots As clsResultFieldsRec = BlankFieldRow(lstOur, True)
        shots.Field_Name = "Shtos"
        BlankFieldRow(lstTheir, False).Field_Name = "Corners"
        ' One Save covers both grids, so the two lists are joined and saved in a single pass.
        SaveFieldRows(lstOur.Concat(lstTheir))
        shots.Field_Name = "Shots"
        SaveFieldRows(lstOur.Concat(lstTheir))
        ' The list is reloaded each time, so each blank row's Sort_Order follows the stored count:
        ' Saves gets 2 and Fouls gets 3.
        For Each sName As String In {"Saves", "Fouls"}
            lstOur = fields.GetResultFields(True, False)
            BlankFieldRow(lstOur, True).Field_Name = sName
            SaveFieldRows(lstOur)
        Next
        ' Reopened: "Fouls" moved to the top, "Saves" switched off, Save.
        lstOur = fields.GetResultFields(True, False)
        Dim fouls As clsResultFieldsRec = lstOur.Single(Function(f) f.Field_Name = "Fouls")
        ' Two moves take [Shots, Saves, Fouls] to [Shots, Fouls, Saves] and then to [Fouls, Shots,
        ' Saves], renumbered 1, 2 and 3.
        MoveUp(lstOur, fouls, Sub(f, n) f.Sort_Order = n)
        MoveUp(lstOur, fouls, Sub(f, n) f.Sort_Order = n)
        ' An inactive field stays in the full list with its order but drops out of the active-only
        ' list read by the main window.
        lstOur.Single(Function(f) f.Field_Name = "Saves").Is_Active = False
        SaveFieldRows(lstOur)

        ' The stored order follows Sort_Order: the inactive Saves keeps place 3.
        Assert.Equal({"Fouls 1", "Shots 2", "Saves 3"}, fields.GetResultFields(True, False).Select(Function(f) f.Field_Name & " " & f.Sort_Order))
        ' wndMain.SetupFieldComboBoxes: the active fields of each side, in order.
        Assert.Equal({"Fouls", "Shots"}, fields.GetResultFields(True, True).Select(Function(f) f.Field_Name))
        Assert.Equal({"Corners"}, fields.GetResultFields(False, True).Select(Function(f) f.Field_Name))
    End Sub

    <Fact>
    Public Sub PositionGroupsAreAddedAndEdited()
        ' Position Groups: names typed into the blank row and an added row, Save; a name mended while still open, Save.
        Dim groups As New clsGroups
        ' The table starts empty, so the two rows added below become lst(0) and lst(1).
        Dim lst As ObservableCollection(Of clsGroupRec) = groups.GetGroups(True)
        lst.Add(New clsGroupRec With {.Group_Name = "Forwrd"})
        lst.Add(New clsGroupRec With {.Group_Name = "Keeper"})
        ' This mirrors SaveFieldRows: dirty, named rows are updated when Group_ID is positive and
        ' added otherwise. ToList keeps the walk stable while records are saved.
        Dim save As Action = Sub()
                                 For Each rec As clsGroupRec In lst.Where(Function(g) g.IsDirty AndAlso g.Group_Name.Trim() <> "").ToList()
                                     If rec.Group_ID > 0 Then groups.UpdateGroup(rec) Else groups.AddGroup(rec)
                                 Next
                             End Sub
        save()
        ' The second save must update lst(0) through the ID that AddGroup gave it. If it added
        ' instead, a third group would appear and the assert would fail.
        lst(0).Group_Name = "Forward"
        save()

        ' Both flag values return the same two names here.
        Assert.Equal({"Forward", "Keeper"}, groups.GetGroups(True).Select(Function(g) g.Group_Name))
        Assert.Equal({"Forward", "Keeper"}, groups.GetGroups(False).Select(Function(g) g.Group_Name))
    End Sub

    <Fact>
    Public Sub SeasonTypesAreNumberedFromOneOnAnEmptyTableAndEdited()
        Dim types As New clsSeasonType
        ' With no season types stored, GetNextSortVal must start from an empty table.
        Assert.Empty(types.GetSeasonTypes(False))
        ' Season Types, Save: each new row takes GetNextSortVal, then is added.
        For Each sName As String In {"League", "Cup"}
            Dim rec As New clsSeasonTypeRec With {.Season_Type = sName}
            ' On an empty table GetNextSortVal gives 1, and after League is added it gives 2, as
            ' the final assert shows.
            rec.Sort_Order = types.GetNextSortVal()
            Assert.True(types.AddSeasonType(rec))
        Next
        ' Index 1 is Cup because the list comes back in Sort_Order.
        Dim cup As clsSeasonTypeRec = types.GetSeasonTypes(False)(1)
        cup.Season_Type = "Tournament"
        Assert.True(types.UpdateSeasonType(cup))

        ' wndAddSeason's combo: a blank choice, then the types by Sort_Order.
        Assert.Equal({"-1  -1", "1 League 1", "2 Tournament 2"},
                     types.GetSeasonTypes(True).Select(Function(t) t.Season_Type_ID & " " & t.Season_Type & " " & t.Sort_Order))
    End Sub

    <Fact>
    Public Sub AgeGroupsAreAddedEditedAndReordered()
        Dim drills As New clsDrills
        For Each sName As String In {"U8", "U10", "U12"}
            Dim rec As New clsAgeGroupRec With {.Age_Group = sName}
            ' AddAgeGroup returns the new row's ID, which must be positive.
            Assert.True(drills.AddAgeGroup(rec) > 0)
        Next
        ' Reopened: "U12" renamed and moved to the top, Save updates the dirty rows.
        Dim lst As ObservableCollection(Of clsAgeGroupRec) = drills.GetAgeGroups(False)
        ' Index 2 is U12, the last group added.
        Dim oldest As clsAgeGroupRec = lst(2)
        oldest.Age_Group = "U13"
        ' Two moves take [U8, U10, U12] to [U13, U8, U10], and the renumbering gives them 1, 2 and
        ' 3.
        MoveUp(lst, oldest, Sub(a, n) a.Sort_Order = n)
        MoveUp(lst, oldest, Sub(a, n) a.Sort_Order = n)
        ' Only dirty rows are written. Every row's order changed here, so all three are updated.
        For Each rec As clsAgeGroupRec In lst.Where(Function(a) a.IsDirty).ToList()
            Assert.True(drills.UpdateAgeGroup(rec))
        Next

        Assert.Equal({"U13 1", "U8 2", "U10 3"}, drills.GetAgeGroups(False).Select(Function(a) a.Age_Group & " " & a.Sort_Order))
    End Sub

    <Fact>
    Public Sub TeamsAreAddedWithASeasonEditedColouredReorderedAndDeleted()
        Dim teams As New clsTeams
        Dim lstTeams As ObservableCollection(Of clsTeamRec) = teams.GetTeams()
        ' Each call adds its team at the top, so after Owls the list is [Owls, Hawks].
        Dim hawks As clsTeamRec = AddTeamAsWindow(lstTeams, "Hawks", "#FFFF0000")
        Dim owls As clsTeamRec = AddTeamAsWindow(lstTeams, "Owls", "#FF00FF00")
        ' Hawks selected: renamed, a colour picked, Save; then Up (the order is saved on close).
        hawks.Team_Name = "Red Hawks"
        hawks.Team_Color = "#FF0000FF"
        ' Name and colour are saved here. The order is saved separately by the UpdateTeamSortOrder
        ' loop below, as the window does on close.
        Assert.True(teams.UpdateTeam(hawks, ""))
        ' Hawks moves from index 1 to 0, giving Hawks 1 and Owls 2.
        MoveUp(lstTeams, hawks, Sub(t, n) t.Sort_Order = n)
        For Each t As clsTeamRec In lstTeams
            teams.UpdateTeamSortOrder(t)
        Next

        ' wndMain.FillTeamSeasonMenu: the teams in order, each with its season.
        Assert.Equal({"Red Hawks #FF0000FF " & Now.Year & " Season", "Owls #FF00FF00 " & Now.Year & " Season"},
                     teams.GetTeams().Select(Function(t) t.Team_Name & " " & t.Team_Color & " " & t.Seasons.Single().Season_Name))
        ' Delete Team once its season is gone.
        Dim sMsg As String = ""
        ' The season goes first because DeleteTeam refuses a team that still has seasons (see the
        ' in-use test). GetTeam reloads Owls with its Seasons.
        Assert.True(New clsSeasons().DeleteSeason(teams.GetTeam(owls.Team_ID).Seasons.Single(), sMsg))
        Assert.True(teams.DeleteTeam(owls, sMsg))
        ' The message comes back through the ByRef sMsg.
        Assert.Equal("Team Deleted!", sMsg)
        Assert.Equal({"Red Hawks"}, teams.GetTeams().Select(Function(t) t.Team_Name))
    End Sub

    <Fact>
    Public Sub SeasonsAreAddedEditedAndDeletedAndTheMenuFollows()
        Dim myTeam As clsTeamRec = AddTeam("Hawks")
        Dim types As New clsSeasonType
        ' The Season_Type_ID filled in by AddSeasonType is read after this call.
        Dim cup As New clsSeasonTypeRec With {.Season_Type = "Cup", .Sort_Order = 1}
        types.AddSeasonType(cup)
        ' Spring has 7 players on the field; Fall keeps the default of 11.
        Dim spring As clsSeasonRec = AddSeasonAsWindow(myTeam, "Spring", 7)
        AddSeasonAsWindow(myTeam, "Fall")
        AddFormation(spring.Season_ID, "2-1", Tuple.Create(3, "Striker", 0))
        AddNewPlayer(spring.Season_ID, "Ann", "7")
        ' Edit Season on Spring: every field changed, Save.
        spring.Season_Name = "Spring A"
        spring.Season_Description = "Indoor"
        spring.Max_Players_On_Field = 9
        spring.Number_Of_Breaks = 2
        spring.Break_Time = 10
        spring.Season_Type_ID = cup.Season_Type_ID
        Assert.True(New clsSeasons().UpdateSeason(spring, ""))

        Dim saved As clsSeasonRec = New clsSeasons().GetSeasonForSeasonID(spring.Season_ID)
        ' GetSeasonTypeForID turns the stored ID back into "Cup". Team_Name shows the season is
        ' still read with its team.
        Assert.Equal("Spring A Indoor 9 2 10 Cup Hawks", String.Join(" ", saved.Season_Name, saved.Season_Description, saved.Max_Players_On_Field,
            saved.Number_Of_Breaks, saved.Break_Time, types.GetSeasonTypeForID(saved.Season_Type_ID), saved.Team_Name))
        ' Delete on Spring: its formation and roster links go with it; the menu keeps Fall only.
        Dim sMsg As String = ""
        ' Deleting a season takes its formations and roster links with it, but the player record
        ' itself stays.
        Assert.True(New clsSeasons().DeleteSeason(spring, sMsg))
        Assert.Equal("Season Deleted!", sMsg)
        Assert.Equal({"Fall"}, New clsTeams().GetTeams().Single().Seasons.Select(Function(s) s.Season_Name))
        Assert.Equal(0, New clsSchemes().GetSchemeCountForSeason(spring.Season_ID))
        Assert.Empty(New clsPlayers().GetPlayersForSeasonID(spring.Season_ID, False))
        ' Ann is still listed among all players after her only season is gone.
        Assert.Equal({"Ann"}, New clsPlayers().GetAllPlayers(False, False).Select(Function(p) p.Player_Name))
    End Sub

    <Fact>
    Public Sub RosterTakesNewAndExistingPlayersEditsThemAndRemovesOne()
        Dim myTeam As clsTeamRec = AddTeam("Hawks")
        Dim spring As clsSeasonRec = AddSeasonAsWindow(myTeam, "Spring")
        Dim fall As clsSeasonRec = AddSeasonAsWindow(myTeam, "Fall")
        Dim players As New clsPlayers
        Dim ann As clsPlayerRec = AddNewPlayer(spring.Season_ID, "Ann", "7")
        AddNewPlayer(spring.Season_ID, "Bea", "")
        ' Fall: Add Existing Player, picked from the active players (blank first) with a number.
        Dim lstAll As ObservableCollection(Of clsPlayerRec) = players.GetAllPlayers(True, True)
        ' GetAllPlayers(True, True) starts with a blank entry of ID -1 and an empty name, then the
        ' active players. Bea's ID is expected to be Ann's plus one because the two are added one
        ' after the other.
        Assert.Equal({"-1 ", ann.Player_ID & " Ann", ann.Player_ID + 1 & " Bea"}, lstAll.Select(Function(p) p.Player_ID & " " & p.Player_Name))
        ' The window checks the roster before adding, so a player is not linked to the same season
        ' twice.
        Assert.False(players.IsPlayerOnTeamThisSeason(fall.Season_ID, ann.Player_ID))
        ' The uniform number belongs to the season link: Ann is 7 in Spring and 10 in Fall.
        players.AddPlayerToSeason(fall.Season_ID, ann.Player_ID, 10)
        ' Spring: double-click Bea, e-mail and number changed, Save; then Ann removed.
        Dim bea As clsPlayerRec = players.GetPlayersForSeasonID(spring.Season_ID, False).Single(Function(p) p.Player_Name = "Bea")
        bea.Email = "bea@example.net"
        bea.Uniform_Number = "12"
        ' Player details and the season's uniform number are stored separately, so both calls are
        ' needed for one Save.
        players.UpdatePlayer(bea)
        players.UpdatePlayerInSeason(bea.Season_ID, bea.Player_ID, CInt(bea.Uniform_Number))
        ' Removing Ann unlinks her from Spring only; her Fall link stays.
        players.RemovePlayerFromSeason(spring.Season_ID, ann.Player_ID)

        ' What the grid, the e-mail list and the CSV file are built from.
        Assert.Equal({"12 Bea Lee bea@example.net"}, players.GetPlayersForSeasonID(spring.Season_ID, False).Select(Function(p) p.Uniform_Number & " " & p.Player_Full_Name & " " & p.Email))
        Assert.Equal({"10 Ann"}, players.GetPlayersForSeasonID(fall.Season_ID, False).Select(Function(p) p.Uniform_Number & " " & p.Player_Name))
    End Sub

    <Fact>
    Public Sub FormationIsSavedWithItsPositionsAndEditedWhileUnused()
        ' Three players on the field match the three blocks named below.
        Dim mySeason As clsSeasonRec = AddSeasonAsWindow(AddTeam("Hawks"), "Spring", 3)
        Dim groups As New clsGroups
        groups.AddGroup(New clsGroupRec With {.Group_Name = "Forward"})
        groups.AddGroup(New clsGroupRec With {.Group_Name = "Goalie"})
        ' The group IDs are read back by position, in the order the groups were added.
        Dim iFwd As Integer = groups.GetGroups(False)(0).Group_ID
        Dim iKeeper As Integer = groups.GetGroups(False)(1).Group_ID
        ' Max_Players_On_Field (3) blocks named, one group per line, Save as a new formation.
        Dim rec As clsSchemeRec = AddFormation(mySeason.Season_ID, "2-0-1", Tuple.Create(2, "Left", iFwd), Tuple.Create(4, "Right", iFwd), Tuple.Create(21, "Keeper", iKeeper))
        ' Shown again, a block moved and renamed, Save over the same formation.
        Dim schemes As New clsSchemes
        Dim positions As New clsPositions
        ' Editing a formation is only done while no player is positioned in it. The positions are
        ' then replaced whole, deleted and added again, rather than updated row by row.
        Assert.False(schemes.ArePlayersPositionedInScheme(rec.Scheme_ID))
        positions.DeletePositionsForScheme(rec.Scheme_ID)
        For Each b In {Tuple.Create(2, "Left", iFwd), Tuple.Create(3, "Centre", iFwd), Tuple.Create(21, "Keeper", iKeeper)}
            positions.AddPosition(New clsPositionRec With {.Scheme_ID = rec.Scheme_ID, .Block_Num = b.Item1, .Position_Name = b.Item2, .Group_ID = b.Item3})
        Next

        ' Editing the formation leaves the season's Max_Players_On_Field as it was.
        Assert.Equal(mySeason.Max_Players_On_Field, New clsSeasons().GetSeasonForSeasonID(mySeason.Season_ID).Max_Players_On_Field)
        Dim saved As clsSchemeRec = schemes.GetSchemesForSeason(mySeason.Season_ID).Single()
        Assert.Equal("2-0-1", saved.Scheme_Name)
        ' Block 4 "Right" is gone and block 3 "Centre" takes its place, and each group ID maps
        ' back to its name.
        Assert.Equal({"2 Left Forward", "3 Centre Forward", "21 Keeper Goalie"}, positions.GetPositionsForScheme(saved.Scheme_ID).Select(
            Function(p) p.Block_Num & " " & p.Position_Name & " " & groups.GetGroupForID(p.Group_ID).Group_Name))
        ' Still one scheme: saving over it did not add a second.
        Assert.Equal(1, schemes.GetSchemeCountForSeason(mySeason.Season_ID))
    End Sub

    <Fact>
    Public Sub EditAllPlayersSavesTheModifiedRowsIncludingInactivePlayers()
        Dim mySeason As clsSeasonRec = AddSeasonAsWindow(AddTeam("Hawks"), "Spring")
        AddNewPlayer(mySeason.Season_ID, "Ann", "7")
        AddNewPlayer(mySeason.Season_ID, "Bea", "8")
        Dim players As New clsPlayers
        ' The grid: every player; Ann made inactive and Bea's phone changed, each cell edit marking its row.
        Dim lst As ObservableCollection(Of clsPlayerRec) = players.GetAllPlayers(False, False)
        ' The state is set to Modified by hand, standing in for the grid's cell edit. The save
        ' filter below tests EntityState rather than IsDirty.
        lst(0).Is_Active = False
        lst(0).EntityState = clsDirtyDog.EntityStateEnum.Modified
        lst(1).Phone1 = "555-0199"
        lst(1).EntityState = clsDirtyDog.EntityStateEnum.Modified
        For Each rec As clsPlayerRec In lst.Where(Function(p) p.EntityState = clsDirtyDog.EntityStateEnum.Modified).ToList()
            players.UpdatePlayer(rec)
        Next

        ' The inactive player still appears when inactive players are included.
        Assert.Equal({"Ann False", "Bea True"}, players.GetAllPlayers(False, False).Select(Function(p) p.Player_Name & " " & p.Is_Active))
        ' With the active-only flag, Ann drops out.
        Assert.Equal({"Bea"}, players.GetAllPlayers(False, True).Select(Function(p) p.Player_Name))
        Assert.Equal("555-0199", players.GetPlayerForID(lst(1).Player_ID).Phone1)
    End Sub

    <Fact>
    Public Sub CopySeasonCopiesItsSettingsPlayersAndFormations()
        Dim myTeam As clsTeamRec = AddTeam("Hawks")
        Dim types As New clsSeasonType
        Dim cup As New clsSeasonTypeRec With {.Season_Type = "Cup", .Sort_Order = 1}
        types.AddSeasonType(cup)
        Dim spring As clsSeasonRec = AddSeasonAsWindow(myTeam, "Spring", 7)
        spring.Season_Type_ID = cup.Season_Type_ID
        ' AddSeasonAsWindow stores type -1, so the Cup type is set with a second save.
        Call New clsSeasons().UpdateSeason(spring, "")
        AddNewPlayer(spring.Season_ID, "Ann", "7")
        AddNewPlayer(spring.Season_ID, "Bea", "")
        AddFormation(spring.Season_ID, "2-1", Tuple.Create(2, "Left", 0), Tuple.Create(21, "Keeper", 0))
        ' Copy Season: the team and season picked, a new name, Players and Formations checked.
        Dim iNewID As Integer = New clsSeasons().CopySeason(myTeam.Team_ID, spring.Season_ID, "Fall", "Outdoor")
        ' Both Spring players are copied, so the count is 2.
        Assert.Equal(2, New clsPlayers().CopyPlayersToNewSeason(spring.Season_ID, iNewID))
        ' One scheme is copied.
        Assert.Equal(1, New clsSchemes().CopySchemesToSeason(spring.Season_ID, iNewID))

        Dim fall As clsSeasonRec = New clsTeams().GetTeams().Single().Seasons.Single(Function(s) s.Season_ID = iNewID)
        Assert.Equal("Fall Outdoor 7 4 5 Cup", String.Join(" ", fall.Season_Name, fall.Season_Description, fall.Max_Players_On_Field,
            fall.Number_Of_Breaks, fall.Break_Time, types.GetSeasonTypeForID(fall.Season_Type_ID)))
        ' Bea's number, stored as -1, reads back empty in the copied roster too.
        Assert.Equal({"Ann 7", "Bea "}, New clsPlayers().GetPlayersForSeasonID(iNewID, False).Select(Function(p) p.Player_Name & " " & p.Uniform_Number))
        Dim copied As clsSchemeRec = New clsSchemes().GetSchemesForSeason(iNewID).Single()
        Assert.Equal({"2 Left", "21 Keeper"}, New clsPositions().GetPositionsForScheme(copied.Scheme_ID).Select(Function(p) p.Block_Num & " " & p.Position_Name))
        ' The original scheme keeps its own two positions, so the copy made new position rows.
        Assert.Equal(2, New clsPositions().GetPositionsForScheme(New clsSchemes().GetSchemesForSeason(spring.Season_ID).Single().Scheme_ID).Count)
    End Sub

    <Fact>
    Public Sub TeamAndSeasonDeletesAreRefusedWhileInUse()
        Dim teams As New clsTeams
        Dim myTeam As clsTeamRec = AddTeam("Hawks")
        Dim spring As clsSeasonRec = AddSeasonAsWindow(myTeam, "Spring")
        Dim fall As clsSeasonRec = AddSeasonAsWindow(myTeam, "Fall")
        ' Spring has a game and Fall a practice, so each season is blocked by a different kind of
        ' record.
        AddGame(spring.Season_ID)
        Call New clsPracticePlan().InsertPlan(New clsPracticeRec With {.Season_ID = fall.Season_ID, .Practice_Date = New Date(2026, 9, 1), .Short_Description = "Passing"})
        Dim sMsg As String = ""

        ' The team still has seasons, so it is refused and the message says why.
        Assert.False(teams.DeleteTeam(myTeam, sMsg))
        Assert.Equal("Can't delete Team! Must delete all seasons for team first.", sMsg)
        For Each mySeason As clsSeasonRec In {spring, fall}
            Assert.False(New clsSeasons().DeleteSeason(mySeason, sMsg))
            Assert.Equal("Can't delete Season! Must delete all games and practices for season first.", sMsg)
        Next
        ' Both seasons survive. They are listed Fall before Spring, which is not the order they
        ' were added.
        Assert.Equal({"Fall", "Spring"}, teams.GetTeams().Single().Seasons.Select(Function(s) s.Season_Name))
    End Sub

    <Fact>
    Public Sub RemoveFromTeamIsBlockedByGoalsOrStatValuesInTheSeason()
        Dim mySeason As clsSeasonRec = AddSeasonAsWindow(AddTeam("Hawks"), "Spring")
        Dim ann As clsPlayerRec = AddNewPlayer(mySeason.Season_ID, "Ann", "7")
        Dim bea As clsPlayerRec = AddNewPlayer(mySeason.Season_ID, "Bea", "8")
        Dim cy As clsPlayerRec = AddNewPlayer(mySeason.Season_ID, "Cy", "9")
        Dim myGame As clsGameRec = AddGame(mySeason.Season_ID)
        ' The goal is credited to Ann.
        Call New clsGoals().AddGoal(myGame.Game_ID, New clsGoalResults(ann, "1", "10", "", True))
        Dim fields As New clsResultFields
        ' The field is inactive yet still blocks removal, because the check reads our fields with
        ' inactive ones included.
        fields.AddResultField(New clsResultFieldsRec With {.Field_Name = "Shots", .Sort_Order = 1, .Is_Active = False, .Track_For_Us = True})
        ' Bea gets a stat value of 2 in break 2 for our field.
        Call New clsFieldResults().AddResults(New clsFieldResultsRec With {.Game_ID = myGame.Game_ID, .Player_ID = bea.Player_ID,
            .Field_ID = fields.GetResultFields(True, False).Single().Field_ID, .Is_Our_Team = True, .Break_2_Total = 2})

        ' wndPlayers2.cmdRemoveFromTeam_Click: goals, then every one of our stat fields.
        Dim results As New clsFieldResults
        ' A player can go only with no goals in the season and a zero result count for every one
        ' of our fields. Here Ann fails on goals, Bea on the stat, and Cy passes.
        Dim canRemove As Func(Of clsPlayerRec, Boolean) = Function(p) New clsGoals().GetGoalCountForSeasonAndPlayer(mySeason.Season_ID, p.Player_ID) = 0 _
            AndAlso fields.GetResultFields(True, False).All(Function(f) results.GetResultCountForSeasonPlayerAndFieldID(p.Player_ID, mySeason.Season_ID, f.Field_ID) = 0)
        Assert.Equal({False, False, True}, {ann, bea, cy}.Select(canRemove))
    End Sub

    <Fact>
    Public Sub FormationEditIsRefusedOnceLineupsUseItAndANameIsUsedOncePerSeason()
        ' One player on the field and one block make a single-position formation.
        Dim mySeason As clsSeasonRec = AddSeasonAsWindow(AddTeam("Hawks"), "Spring", 1)
        Dim rec As clsSchemeRec = AddFormation(mySeason.Season_ID, "Solo", Tuple.Create(21, "Keeper", 0))
        Dim ann As clsPlayerRec = AddNewPlayer(mySeason.Season_ID, "Ann", "1")
        Dim schemes As New clsSchemes
        Assert.False(schemes.ArePlayersPositionedInScheme(rec.Scheme_ID))

        ' Ann takes the scheme's only position in break 1 of a new game, which marks the scheme as
        ' in use.
        Call New clsPlayerPositions().AddPlayerPosition(New clsPlayerPositionsRec With {.Game_ID = AddGame(mySeason.Season_ID).Game_ID,
            .Break_Number = 1, .Player_ID = ann.Player_ID, .Position_ID = New clsPositions().GetPositionsForScheme(rec.Scheme_ID).Single().Position_ID})

        ' Once a lineup uses the scheme, the edit check reports players positioned.
        Assert.True(schemes.ArePlayersPositionedInScheme(rec.Scheme_ID))
        Assert.True(schemes.SchemeNameExistsForSeason(mySeason.Season_ID, "Solo"))
        ' Name clashes are per season: the same name in another team's season is not counted.
        Assert.False(schemes.SchemeNameExistsForSeason(AddSeasonAsWindow(AddTeam("Owls"), "Spring", 1).Season_ID, "Solo"))
    End Sub

    <Fact>
    Public Sub AddExistingPlayerFindsAPlayerAlreadyOnTheRoster()
        Dim mySeason As clsSeasonRec = AddSeasonAsWindow(AddTeam("Hawks"), "Spring")
        Dim ann As clsPlayerRec = AddNewPlayer(mySeason.Season_ID, "Ann", "7")
        Dim players As New clsPlayers

        ' The same check the Add Existing Player step uses finds Ann already linked to this
        ' season.
        Assert.True(players.IsPlayerOnTeamThisSeason(mySeason.Season_ID, ann.Player_ID))
        Assert.Equal({"7 Ann"}, players.GetPlayersForSeasonID(mySeason.Season_ID, False).Select(Function(p) p.Uniform_Number & " " & p.Player_Name))
    End Sub

End Class
