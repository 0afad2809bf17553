Imports System.IO
Imports System.Xml
Imports System.Xml.Linq

''' <summary>
''' Reports › Html Reports (wndSeasonToFile): of its exporters only clsPlayerStatsToXml runs here;
''' clsSeasonToFile, clsAllGamesToHtml, clsPlayerStatsToFile and clsHtmlCalendar hold WPF colours
''' (System.Windows.Media.Color), so they cannot be made without WPF.
''' </summary>
Public Class ExportJobsTests
    Inherits DbTest

    <Fact>
    Public Sub PlayerStatsXmlHoldsEachPlayersSeasonsWithTheirCounts()
        ' Spring has the League season type and Fall has none. In the file Fall's SeasonType is
        ' empty, so the trimmed label in the last assertion reads just "Fall".
        Dim iTeamID As Integer = AddTeam("Hawks").Team_ID
        Dim iLeague As Integer = ReportJobsTests.AddSeasonType("League", 1)
        Dim spring As clsSeasonRec = AddSeason(iTeamID, "Spring", iLeague)
        Dim fall As clsSeasonRec = AddSeason(iTeamID, "Fall")
        Dim ann As clsPlayerRec = ReportJobsTests.AddPlayer(spring.Season_ID, "Ann")
        ReportJobsTests.AddPlayer(spring.Season_ID, "Bea")
        ' Passing the existing Ann record puts the same player on the Fall roster, so her two
        ' seasons appear under one Player element.
        ReportJobsTests.AddPlayer(fall.Season_ID, "Ann", ann)
        ReportJobsTests.AddGame(spring.Season_ID, "Rovers", New Date(2026, 4, 4), 1, ann, ann)
        Dim myGame As clsGameRec = ReportJobsTests.AddGame(fall.Season_ID, "City", New Date(2026, 9, 5), 0, ann)
        Dim fields As New clsResultFields
        fields.AddResultField(New clsResultFieldsRec With {.Field_Name = "Shots On Goal", .Sort_Order = 1, .Is_Active = True, .Track_For_Us = True, .Track_For_Them = True})
        ' The 4 shots go only to Ann in the Fall game, which is where the "/4" in "Fall 1/4" comes
        ' from; the Spring game has no stat rows, so Spring shows "/0".
        Call New clsFieldResults().AddResults(New clsFieldResultsRec With {.Game_ID = myGame.Game_ID, .Player_ID = ann.Player_ID,
            .Field_ID = fields.GetResultFields(True, True).Single().Field_ID, .Is_Our_Team = True, .Break_1_Total = 4})
        ' A fresh GUID-named folder under the temp path keeps each run's output apart from earlier
        ' runs and from parallel tests.
        Dim sOutDir As String = Path.Combine(Path.GetTempPath(), "soccermanager-tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sOutDir)

        ' wndSeasonToFile.CreateFiles with "Player stats XML" ticked (it joins the folder with "\").
        Dim sFile As String = Path.Combine(sOutDir, "player_stats.xml")
        Call New clsPlayerStatsToXml(sFile).OutputStatsForPlayers(New clsTeams().GetTeam(iTeamID))

        Dim root As XElement = XDocument.Load(sFile).Root
        Assert.Equal("Player_Stats", root.Name.LocalName)
        Assert.Equal({"League"}, root.Element("Season_Types").Elements().Select(Function(x) x.Value))
        ' Goals comes first, ahead of the one stat field added.
        Assert.Equal({"Goals", "Shots On Goal"}, root.Element("Stat_Types").Elements().Select(Function(x) x.Value))
        ' Bea has no goals or stats yet still gets a Season element with 0/0.
        Assert.Equal({"Ann Lee: Fall 1/4, Spring League 2/0", "Bea Lee: Spring League 0/0"},
                     root.Element("Players").Elements("Player").Select(Function(p) p.@Name & ": " & String.Join(", ",
                         p.Elements("Season").Select(Function(s) (s.@Name & " " & s.@SeasonType).Trim() & " " & s.<Goals>.Value & "/" & s.Element(XmlConvert.EncodeName("Shots On Goal")).Value))))
    End Sub

End Class
