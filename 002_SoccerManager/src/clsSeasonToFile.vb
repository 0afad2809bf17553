' Writes a team's season data as static HTML pages in an output directory. It produces one results
' page per season, plus optional practice, standings and image-carousel pages, and an index page
' that links them all. Each public season method loads a season record into mySeason, opens a
' StreamWriter and calls private builders that return table markup read from mySeason and the data
' classes. The season calls hand back what the index needs, either a clsIndexOutput or a file
' name, and the caller passes the collected records to OutputIndexFile. OutputIndexFile reads
' mySeason's team name, so at least one season call must run before it. Colours, the output
' directory and the include flags are set through properties before any output.
Imports System.Text
Imports System.Windows.Media.Color

Public Class clsSeasonToFile
    ''' <summary>
    ''' Page colours read by AddHtmlStyles. The constructor sets defaults, and the colour properties
    ''' at the end can replace them before any page is written.
    ''' </summary>
    Private BackgroundColor As System.Windows.Media.Color
    Private TextColor As System.Windows.Media.Color
    Private HeadColor As System.Windows.Media.Color
    Private HeadTextColor As System.Windows.Media.Color

    ''' <summary>
    ''' Data-access helpers are created once in the constructor and reused by every output call in
    ''' the class.
    ''' </summary>
    Dim season As clsSeasons            'season info
    Dim team As clsTeams
    Dim game As clsGames
    Dim goal As clsGoals
    Dim player As clsPlayers
    Dim util As clsUtilityLib       'general purpose utilities
    ''' <summary>
    ''' Base folder for every page and copied image. Each writer joins it to a file name with a
    ''' backslash, so it must be set through Output_Directory before any output call.
    ''' </summary>
    Dim sOutDir As String               'output direcectory
    ''' <summary>
    ''' The include flags start False, as Boolean fields do, so each optional section stays off
    ''' until its write-only property sets it.
    ''' </summary>
    Dim bIncComments As Boolean         'flag to include comments
    Dim bIncLineups As Boolean          'flag to include lineups
    Dim bIncIndex As Boolean            'bIncIndex
    Dim bIncPracticeAttendance As Boolean
    Dim bIncSeasonStandings As Boolean
    Dim bIncSeasonImages As Boolean
    Dim bIncTeamStatTotals As Boolean
    Dim seasontype As clsSeasonType
    Dim standing As clsSeasonStandings
    Dim unavailablePlyrs As clsUnavailablePlayers

    ''' <summary>
    ''' Season and team currently being written. OutputSeasonToHtml, OutputSeasonPracticesToHtml and
    ''' OutputSeasonStandingsToHtml load them, and the private builders read mySeason, so those
    ''' builders only work after one of these loads.
    ''' </summary>
    Dim mySeason As clsSeasonRec
    Dim myTeam As clsTeamRec

    ''' <summary>
    ''' initialize the objects being used
    ''' </summary>
    Public Sub New()
        ' A failure is rethrown with "ClassName.MethodName->" before the message, and the original
        ' is kept as the inner exception. Every method here does the same, so a nested failure
        ' reads like
        ' clsSeasonToFile.OutputSeasonToHtml->clsSeasonToFile.OutputGamesForSeason->original
        ' message.
        Try

            season = New clsSeasons
            team = New clsTeams
            game = New clsGames
            goal = New clsGoals
            player = New clsPlayers
            util = New clsUtilityLib
            seasontype = New clsSeasonType
            standing = New clsSeasonStandings
            unavailablePlyrs = New clsUnavailablePlayers

            ' Defaults are a white page and cell background, black text, and blue headings and
            ' header cells with white header text.
            BackgroundColor = Windows.Media.Brushes.White.Color
            TextColor = Windows.Media.Brushes.Black.Color
            HeadColor = Windows.Media.Brushes.Blue.Color
            HeadTextColor = Windows.Media.Brushes.White.Color

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' export the all games for a given season to a web page
    ''' </summary>
    ''' <param name="iSeasonID"></param>
    ''' <returns>index information for the html file that was created for the season</returns>
    ''' <remarks></remarks>
    Public Function OutputSeasonToHtml(iSeasonID As Integer) As clsIndexOutput
        ' Declared outside the Try so the Catch can dispose the writer and release the file handle
        ' if building the page fails partway.
        Dim sWriteFile As System.IO.StreamWriter = Nothing
        Try
            Dim seasonFileName As String = ""
            Dim Win As Integer = 0
            Dim Lost As Integer = 0
            Dim Tied As Integer = 0
            Dim iOurGoals As Integer = 0
            Dim iTheirGoals As Integer = 0
            Dim sGoalResults As New System.Text.StringBuilder
            Dim sAssists As New System.Text.StringBuilder
            Dim sGoalsByBreak As New Text.StringBuilder
            Dim indexOut As New clsIndexOutput
            Dim sSeasonImageFile As String = ""
            Dim sCalendarEvents As New System.Text.StringBuilder

            ' Must come first, because every helper below reads mySeason for the season ID, team
            ' name and number of breaks.
            mySeason = season.GetSeasonForSeasonID(iSeasonID)
            ' The index links to this name through HtmlFile. Example: "Spring League" becomes
            ' "Spring_League.html". Apostrophes are dropped, as the links are single-quoted.
            seasonFileName = mySeason.Season_Name.Replace(" ", "_").Replace("'", "") & ".html"
            myTeam = team.GetTeam(mySeason.Team_ID)
            ' Opens the page file in the output directory, replacing any earlier file of the same
            ' name.
            sWriteFile = New IO.StreamWriter(sOutDir & "\" & seasonFileName)
            sWriteFile.WriteLine("<html>")
            sWriteFile.WriteLine("<head><title>Season Results</title></head>")
            sWriteFile.WriteLine(AddHtmlStyles())
            sWriteFile.WriteLine("<body>")
            sWriteFile.WriteLine("<center><h1>" & mySeason.Team_Name & "</h1></center>")
            sWriteFile.WriteLine("<center><h2>" & mySeason.Season_Name & "</h2></center>")

            ' Returns an empty string when the season has no picture, which skips the image block
            ' below.
            sSeasonImageFile = CopySeasonImageToOutputDir(mySeason)
            If sSeasonImageFile <> "" Then
                sWriteFile.WriteLine("<center><a href='" & sSeasonImageFile & "'><img alt='season image' height='300' src='" & sSeasonImageFile & "' width='400' /></a></center>")
            End If
            sWriteFile.WriteLine("<center><h3>" & mySeason.Season_Description & "</h3></center>")

            ' Built now but written near the end of the page. The call adds to Win, Lost, Tied and
            ' both goal totals by reference, and the summary table written next needs those
            ' counts.
            sGoalResults = OutputGamesForSeason(bIncComments, Win, Lost, Tied, iOurGoals, iTheirGoals)
            sWriteFile.WriteLine("<center><table border='1'>")
            sWriteFile.WriteLine("<tr><th>Won</th><th>Lost</th><th>Tied</th></tr>")
            sWriteFile.WriteLine("<tr><strong><td>" & Win & "</td><td>" & Lost & "</td><td>" & Tied & "</td></strong></tr>")
            sWriteFile.WriteLine("</table></center>")
            sWriteFile.WriteLine("<br /><br />")

            'output total team goals
            sGoalsByBreak = OutputTeamGoalsByBreak()
            ' Season-wide goals per break, taken from per-break goal counts rather than from the
            ' per-game loop above.
            sWriteFile.WriteLine("<center>")
            sWriteFile.WriteLine(sGoalsByBreak.ToString)
            sWriteFile.WriteLine("</center>")
            sWriteFile.WriteLine("<br />")

            'output total team stats
            If bIncTeamStatTotals Then
                ' The stat tables appear only when Include_Team_Stat_Totals was set.
                sWriteFile.WriteLine("<center>")
                Dim statsByBreak As New StringBuilder
                statsByBreak = OutputTeamStatsByBreak()
                sWriteFile.WriteLine(statsByBreak.ToString())
                sWriteFile.WriteLine("</center>")
                sWriteFile.WriteLine("<br />")
            End If


            ' Per-player goals, assists and result-field counts for the whole season.
            sAssists = OutputPlayerGoalsForSeason()
            sWriteFile.WriteLine("<center>")
            sWriteFile.WriteLine(sAssists.ToString)
            sWriteFile.WriteLine("</center>")
            sWriteFile.WriteLine("<br /><br />")

            'output goals for the season
            sWriteFile.WriteLine(sGoalResults.ToString)
            sWriteFile.WriteLine("<br /><br />")
            ' The evaluation box is skipped when empty. Windows line breaks become <br /> so
            ' multi-line text keeps its lines in the page.
            If mySeason.Season_Evaluation <> "" Then
                sWriteFile.WriteLine("<center><table border='1'>")
                sWriteFile.WriteLine("<tr><th>Season Evaluation</th></tr>")
                sWriteFile.WriteLine("<tr><td>" & mySeason.Season_Evaluation.Replace(vbCrLf, "<br />") & "</td></tr>")
                sWriteFile.WriteLine("</table>")
                sWriteFile.WriteLine("</center>")
                sWriteFile.WriteLine("<br /><br />")
            End If

            sWriteFile.WriteLine("</body>")
            sWriteFile.WriteLine("</html>")
            ' Close flushes the buffered text to disk before the index record is filled.
            sWriteFile.Close()
            sWriteFile.Dispose()

            ' Record the index page uses for this season. HtmlFile is the bare file name, so links
            ' to it resolve only from pages in the same output directory. The win, loss, tie and
            ' goal counts come from the by-reference results of OutputGamesForSeason.
            indexOut.SeasonName = mySeason.Season_Name
            indexOut.SeasonTypeID = mySeason.Season_Type_ID
            indexOut.SeasonType = seasontype.GetSeasonTypeForID(mySeason.Season_Type_ID)
            indexOut.HtmlFile = seasonFileName
            indexOut.Won = Win
            indexOut.Lost = Lost
            indexOut.Tied = Tied
            indexOut.OurGoals = iOurGoals
            indexOut.TheirGoals = iTheirGoals

            Return indexOut
        Catch ex As Exception
            If sWriteFile IsNot Nothing Then sWriteFile.Dispose()
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' get the goals for the season and store them in string builder that will be output to the html file
    ''' </summary>
    ''' <param name="bIncComments"></param>
    ''' <param name="iWon"></param>
    ''' <param name="iLost"></param>
    ''' <param name="iTied"></param>
    ''' <returns>string builder with game results for the season</returns>
    ''' <remarks></remarks>
    Private Function OutputGamesForSeason(bIncComments As Boolean, ByRef iWon As Int32, ByRef iLost As Int32, ByRef iTied As Int32, ByRef iOurGoals As Int32, ByRef iTheirGoals As Int32) As StringBuilder
        ' Builds one table per game: a title row, a header row per break plus Total, a score row
        ' whose cells list each goal with the running score, an optional comment row, then
        ' optional lineup tables. The ByRef counters are added to and never reset here, so the
        ' caller passes them in at zero.
        Try
            Dim GameResults As SoccerManager.clsGameRec
            Dim brk As Integer
            Dim irow As Integer
            Dim sBrkDesc As String = "Half "
            Dim iGameOurGoals As Integer = 0
            Dim iGameTheirGoals As Integer = 0
            Dim iOurAccumGoals As Integer = 0
            Dim iTheirAccumGoals As Integer = 0
            Dim iIdx As Integer
            Dim sGoalList As String
            Dim iTdWidth As Integer
            Dim lstGoalResults As New List(Of clsGoalResults)
            Dim sBuilder As New StringBuilder

            ' Two breaks are labelled as halves, and any other count is labelled as quarters.
            sBrkDesc = IIf(mySeason.Number_Of_Breaks = 2, "Half ", "Quarter ")
            ' Each break column's percentage width, with the Total column counted as one more
            ' share. The division gives a Double that is rounded when stored in the Integer: 2
            ' breaks gives 100/3 = 33.33, stored as 33; 4 breaks gives 20.
            iTdWidth = 100 / (mySeason.Number_Of_Breaks + 1)

            Dim lstOfGames = game.GetGamesForSeason(mySeason.Season_ID)
            'Loop through all the games
            For Each GameResults In lstOfGames
                ' The row colour comes from the game record's WonLostColor. The id set to Game_ID
                ' on the title cell gives each game an anchor within the page.
                sBuilder.AppendLine("<table border='1' width='100%' bgcolor='" & GameResults.WonLostColor & "'>")
                ' The colspan of breaks + 1 spans every break column plus the Total column.
                sBuilder.AppendLine("<tr><th id=" & GameResults.Game_ID & " colspan='" & 1 + mySeason.Number_Of_Breaks & "'>Game " & GameResults.Game_Number & " - " & GameResults.Played_Against & " - " & GameResults.GameDateStr & "</th></tr>")
                'get the season goal results for each break and game
                For brk = 1 To mySeason.Number_Of_Breaks
                    sBuilder.AppendLine("<th width='" & iTdWidth & "%'>" & sBrkDesc & brk & "</th>")
                Next
                sBuilder.AppendLine("<th>Total</th></tr>")
                sBuilder.AppendLine("<tr>")

                ' Running score for this game only. It carries across breaks, so the bracketed
                ' score beside each goal is the match score at that moment.
                Dim iOurTotalGoals As Integer = 0
                Dim iTheirTotalGoals As Integer = 0
                For brk = 1 To mySeason.Number_Of_Breaks
                    ' Per-break counts, reset for each break, that fill the bold score at the top
                    ' of the break cell.
                    iGameOurGoals = 0
                    iGameTheirGoals = 0
                    sGoalList = ""
                    ' Goals for one game and break. The running score shown beside each goal
                    ' follows the order of this list.
                    lstGoalResults = goal.GetGoalResultsForGameAndBreak(GameResults.Game_ID, brk)
                    If lstGoalResults.Count > 0 Then
                        sGoalList = ""
                        For irow = 0 To lstGoalResults.Count - 1
                            If irow > 0 Then sGoalList &= "<br/> "
                            ' Example: break 1 lists our goal then theirs, giving "(1 - 0)
                            ' scorer..." then "(1 - 1)". A goal of ours early in break 2 then
                            ' shows "(2 - 1)". The scoring side's number is bold. A goal time
                            ' appears only when above zero, followed by a double-quote mark,
                            ' written as a doubled quote in the literal.
                            If lstGoalResults(irow).IsOurTeam = True Then
                                iOurTotalGoals += 1
                                iGameOurGoals += 1
                                sGoalList &= "(<strong>" & iOurTotalGoals & "</strong> - " & iTheirTotalGoals & ")&nbsp;&nbsp;" & lstGoalResults(irow).PlayerGoalName & If(lstGoalResults(irow).GoalTime > 0, " (" & lstGoalResults(irow).GoalTime & """) ", "") & If(lstGoalResults(irow).PlayerAssistNames <> "", "(" & lstGoalResults(irow).PlayerAssistNames & ")", "") & "</strong> <i>" & lstGoalResults(irow).GoalDescription & "</i>"
                            Else
                                ' Opponent goals show only the score and an optional time; no
                                ' scorer, assist or description is written for them.
                                iTheirTotalGoals += 1
                                iGameTheirGoals += 1
                                sGoalList &= "(" & iOurTotalGoals & " - <strong>" & iTheirTotalGoals & "</strong>)&nbsp;&nbsp;" & If(lstGoalResults(irow).GoalTime > 0, "(" & lstGoalResults(irow).GoalTime & """) ", "")
                            End If
                        Next
                    Else
                        'no goals were scored
                    End If
                    ' The goal list is appended only when the break had goals, so an empty break
                    ' shows just 0 - 0.
                    sBuilder.AppendLine("<td valign='top'><center><strong>" & iGameOurGoals & " - " & iGameTheirGoals & "</strong></center>" & IIf(iGameOurGoals + iGameTheirGoals > 0, " <br/> " & sGoalList, "") & "</td>")
                Next
                sBuilder.AppendLine("<td valign='top'><center><strong>" & iOurTotalGoals & " - " & iTheirTotalGoals & "</strong></center></td></tr>")
                ' The comment row spans all break columns plus Total. An empty comment still
                ' writes an empty row, keeping the table shape the same for every game.
                If bIncComments Then
                    sBuilder.AppendLine("<tr>")
                    If GameResults.Game_Results <> "" Then
                        sBuilder.AppendLine("<td colspan='" & mySeason.Number_Of_Breaks + 1 & "'>" & GameResults.Game_Results.Replace(vbCrLf, "<br />") & "</td></tr>")
                    Else
                        sBuilder.AppendLine("<td colspan='" & mySeason.Number_Of_Breaks + 1 & "'>" & GameResults.Game_Results & "</td></tr>")
                    End If
                End If
                sBuilder.AppendLine("</table>")

                ' Lineups and unavailable players follow the game's table as separate tables, and
                ' only when Include_Lineups was set.
                If bIncLineups Then
                    sBuilder.AppendLine(OutputLineupsForGame(GameResults.Game_ID))
                    sBuilder.AppendLine(OutputUnavailablePlayersForGame(GameResults.Game_ID))
                End If
                sBuilder.AppendLine("<br /><br />")
                ' Each game counts once: more goals for us is a win, fewer is a loss, and equal,
                ' including 0 - 0, is a tie.
                If iOurTotalGoals > iTheirTotalGoals Then
                    iWon = iWon + 1
                ElseIf iOurTotalGoals < iTheirTotalGoals Then
                    iLost = iLost + 1
                Else
                    iTied = iTied + 1
                End If
                ' Season goal totals are built from the same per-game totals shown in each game's
                ' Total cell.
                iOurGoals = iOurGoals + iOurTotalGoals
                iTheirGoals = iTheirGoals + iTheirTotalGoals
            Next
            Return sBuilder
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' build a table of goals, assists and result field counts for each player of the season
    ''' </summary>
    ''' <remarks></remarks>
    Private Function OutputPlayerGoalsForSeason() As StringBuilder
        ' Columns are Player, Goals, Assists, then one per result field from GetResultFields(True,
        ' True), the same call OutputTeamStatsByBreak uses for our side. Each row fills its cells
        ' in that same field order so values line up under their headers.
        Try
            Dim sBuilder As New StringBuilder
            Dim iResultCount As Integer
            Dim iGoalCount As Integer
            Dim iAssistCount As Integer
            Dim resultFld As New clsResultFields
            Dim fldRes As New clsFieldResults
            Dim lstResultFields As ObjectModel.ObservableCollection(Of clsResultFieldsRec)
            Dim fldResRec As clsResultFieldsRec

            Dim observableListOfPlayers As System.Collections.ObjectModel.ObservableCollection(Of SoccerManager.clsPlayerRec)
            'build list of players
            observableListOfPlayers = player.GetPlayersForSeasonID(mySeason.Season_ID, False)
            lstResultFields = resultFld.GetResultFields(True, True)

            'output column heads
            sBuilder.AppendLine("<table border='1'>")
            sBuilder.AppendLine("<tr><th>Player</th><th>Goals</th>")
            sBuilder.AppendLine("<th>Assists</th>")

            For Each fldResRec In lstResultFields
                sBuilder.AppendLine("<th>" & fldResRec.Field_Name & "</th>")
            Next
            sBuilder.AppendLine("</tr>")

            ' Each cell is its own lookup. With P players and F result fields this makes 2 + F
            ' calls per player, P × (2 + F) in all.
            For Each plyrRec In observableListOfPlayers
                sBuilder.AppendLine("<tr><th>" & plyrRec.Player_Name & "</th>")
                iGoalCount = goal.GetGoalCountForSeasonAndPlayer(mySeason.Season_ID, plyrRec.Player_ID)
                sBuilder.AppendLine("<td><strong>" & iGoalCount & "</strong></td>")
                iAssistCount = goal.GetAssistCountForSeasonAndPlayer(mySeason.Season_ID, plyrRec.Player_ID)
                sBuilder.AppendLine("<td><strong>" & iAssistCount & "</strong></td>")


                For Each fldResRec In lstResultFields
                    ' The argument order here is player ID then season ID, the reverse of the goal
                    ' and assist counters above.
                    iResultCount = fldRes.GetResultCountForSeasonPlayerAndFieldID(plyrRec.Player_ID, mySeason.Season_ID, fldResRec.Field_ID)
                    sBuilder.AppendLine("<td><strong>" & iResultCount & "</strong></td>")
                Next
                sBuilder.AppendLine("</tr>")
            Next

            sBuilder.AppendLine("</table>")

            Return sBuilder
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' bld a string buffer with team total values of goals for each type of break.
    ''' </summary>
    ''' <returns>string buffer with team total values of goals for each type of break.</returns>
    ''' <remarks></remarks>
    Private Function OutputTeamGoalsByBreak() As StringBuilder
        ' Builds a three-row table: headers, our team's goals per break, then the opponent's. Each
        ' row ends in a bold total summed from its own per-break counts.
        Try
            Dim sBuilder As New StringBuilder
            Dim bType As String = "Half "
            Dim iTeamGoals As Integer = 0
            Dim iOppGoals As Integer = 0
            Dim iBrkIdx As Integer
            Dim iTotalGoals As Integer

            bType = IIf(mySeason.Number_Of_Breaks = 2, "Half ", "Quarter ")

            'output the column/table headers
            sBuilder.AppendLine("<table border='1'>")
            ' The colspan covers the label column, one column per break and the Totals column, so
            ' 4 breaks gives 6.
            sBuilder.AppendLine("<tr><th colspan='" & mySeason.Number_Of_Breaks + 2 & "'>Goals</th></tr>")
            sBuilder.AppendLine("<tr><th>&nbsp;</th>")
            For iBrkIdx = 1 To mySeason.Number_Of_Breaks
                sBuilder.AppendLine("<th>" & bType & iBrkIdx & "</th>")
            Next
            sBuilder.AppendLine("<th>Totals</th></tr>")

            'output team totals by break
            sBuilder.AppendLine("<tr><th>" & mySeason.Team_Name & "</th>")  'team totals
            For iBrkIdx = 1 To mySeason.Number_Of_Breaks
                ' True asks for our team's goals in this break. False, in the opponent loop below,
                ' asks for the opponent's.
                iTeamGoals = goal.GetGoalCountForSeasonAndBreak(mySeason.Season_ID, iBrkIdx, True)
                sBuilder.AppendLine("<td>" & iTeamGoals & "</td>")
                iTotalGoals = iTotalGoals + iTeamGoals
            Next
            sBuilder.AppendLine("<td><strong>" & iTotalGoals & "</strong></td></tr>")

            'output opponent totals by break
            iTotalGoals = 0
            ' iTotalGoals was reset just above, so the opponent total does not carry our goals.
            sBuilder.AppendLine("<tr><th>Opponent</th>")
            For iBrkIdx = 1 To mySeason.Number_Of_Breaks
                iOppGoals = goal.GetGoalCountForSeasonAndBreak(mySeason.Season_ID, iBrkIdx, False)
                sBuilder.AppendLine("<td>" & iOppGoals & "</td>")
                iTotalGoals = iTotalGoals + iOppGoals
            Next
            sBuilder.AppendLine("<td><strong>" & iTotalGoals & "</strong></td></tr>")
            sBuilder.AppendLine("</table>")

            Return sBuilder
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    Private Function OutputTeamStatsByBreak() As StringBuilder
        ' Writes one table per tracked statistic. Our fields and the opponent's are paired by
        ' case-insensitive name. A pair gives one table with both rows, an unpaired field of ours
        ' gives a table with only our row, and unpaired opponent fields get opponent-only tables
        ' at the end. Example: ours {Shots, Corners} and theirs {shots, Fouls} give a Shots table
        ' with both rows, a Corners table, then a Fouls table.
        Try
            Dim sBuilder As New StringBuilder
            Dim bType As String = "Half "
            Dim iTeamStat As Integer = 0
            Dim iOppStat As Integer = 0
            Dim iBrkIdx As Integer
            Dim iTotalStat As Integer = 0
            Dim rFields As New clsResultFields
            Dim fldResu As New clsFieldResults

            Dim myOurResFldRec As New clsResultFieldsRec
            Dim myOppResFldRec As New clsResultFieldsRec
            Dim myBrkResults As New clsFieldResultsRec
            Dim breakFound As Boolean = False

            bType = IIf(mySeason.Number_Of_Breaks = 2, "Half ", "Quarter ")

            ' The first argument selects our fields (True) or the opponent's (False); both lists
            ' are fetched with the second argument True.
            Dim lstOurResultFields As ObjectModel.ObservableCollection(Of clsResultFieldsRec) = rFields.GetResultFields(True, True)
            Dim lstTheirResultFields As ObjectModel.ObservableCollection(Of clsResultFieldsRec) = rFields.GetResultFields(False, True)

            For Each myOurResFldRec In lstOurResultFields

                ' Reset for each of our fields. It records whether an opponent field with the same
                ' name exists.
                breakFound = False

                If lstTheirResultFields.Count > 0 Then
                    For Each myOppResFldRec In lstTheirResultFields
                        If myOurResFldRec.Field_Name.ToLower = myOppResFldRec.Field_Name.ToLower Then
                            'This statistic is tracked for our team for the season and the opponent for the season.  
                            'So we need to remove it from the opponent collection so that it is only processed once
                            breakFound = True

                            ' Exit For leaves myOppResFldRec on the matched opponent record, which
                            ' the removal and the opponent row below rely on.
                            Exit For
                        End If
                    Next
                End If

                If breakFound Then
                    ' The removal happens after the loop has ended, since changing a collection
                    ' while For Each walks it throws. Removing the match keeps the final opponent
                    ' pass from writing this statistic a second time.
                    lstTheirResultFields.Remove(myOppResFldRec)

                    sBuilder.AppendLine("<br /><table border='1'>")
                    sBuilder.AppendLine("<tr><th colspan='" & mySeason.Number_Of_Breaks + 2 & "'>" & myOurResFldRec.Field_Name & "</th></tr>")

                    sBuilder.AppendLine("<tr><th>&nbsp;</th>")
                    For iBrkIdx = 1 To mySeason.Number_Of_Breaks
                        sBuilder.AppendLine("<th>" & bType & iBrkIdx & "</th>")
                    Next
                    sBuilder.AppendLine("<th>Totals</th></tr>")

                    sBuilder.AppendLine("<tr><th>" & mySeason.Team_Name & "</th>")  'team totals

                    ' Break totals come back as fixed fields. Break_1 and Break_2 are always
                    ' written, and Break_3 and Break_4 only when the season has more than two
                    ' breaks, so the row matches the header for 2- or 4-break seasons.
                    myBrkResults = fldResu.GetBreakResultsForSeasonAndFieldID(mySeason.Season_ID, myOurResFldRec.Field_ID, True)
                    sBuilder.AppendLine("<td>" & myBrkResults.Break_1_Total & "</td>")
                    sBuilder.AppendLine("<td>" & myBrkResults.Break_2_Total & "</td>")
                    If mySeason.Number_Of_Breaks > 2 Then
                        sBuilder.AppendLine("<td>" & myBrkResults.Break_3_Total & "</td>")
                        sBuilder.AppendLine("<td>" & myBrkResults.Break_4_Total & "</td>")
                    End If
                    sBuilder.AppendLine("<td><strong>" & myBrkResults.All_Break_Total & "</strong></td></tr>")

                    ' The opponent row uses the opponent field's own ID with False, not our
                    ' field's ID.
                    myBrkResults = fldResu.GetBreakResultsForSeasonAndFieldID(mySeason.Season_ID, myOppResFldRec.Field_ID, False)
                    sBuilder.AppendLine("<tr><th>Opponent</th>")
                    sBuilder.AppendLine("<td>" & myBrkResults.Break_1_Total & "</td>")
                    sBuilder.AppendLine("<td>" & myBrkResults.Break_2_Total & "</td>")
                    If mySeason.Number_Of_Breaks > 2 Then
                        sBuilder.AppendLine("<td>" & myBrkResults.Break_3_Total & "</td>")
                        sBuilder.AppendLine("<td>" & myBrkResults.Break_4_Total & "</td>")
                    End If
                    sBuilder.AppendLine("<td><strong>" & myBrkResults.All_Break_Total & "</strong></td></tr>")

                    sBuilder.AppendLine("</table>")
                Else
                    ' With no opponent match, only our team's row is written.
                    sBuilder.AppendLine("<br /><table border='1'>")
                    sBuilder.AppendLine("<tr><th colspan='" & mySeason.Number_Of_Breaks + 2 & "'>" & myOurResFldRec.Field_Name & "</th></tr>")

                    sBuilder.AppendLine("<tr><th>&nbsp;</th>")
                    For iBrkIdx = 1 To mySeason.Number_Of_Breaks
                        sBuilder.AppendLine("<th>" & bType & iBrkIdx & "</th>")
                    Next
                    sBuilder.AppendLine("<th>Totals</th></tr>")

                    sBuilder.AppendLine("<tr><th>" & mySeason.Team_Name & "</th>")  'team totals

                    myBrkResults = fldResu.GetBreakResultsForSeasonAndFieldID(mySeason.Season_ID, myOurResFldRec.Field_ID, True)
                    sBuilder.AppendLine("<td>" & myBrkResults.Break_1_Total & "</td>")
                    sBuilder.AppendLine("<td>" & myBrkResults.Break_2_Total & "</td>")
                    If mySeason.Number_Of_Breaks > 2 Then
                        sBuilder.AppendLine("<td>" & myBrkResults.Break_3_Total & "</td>")
                        sBuilder.AppendLine("<td>" & myBrkResults.Break_4_Total & "</td>")
                    End If
                    sBuilder.AppendLine("<td><strong>" & myBrkResults.All_Break_Total & "</strong></td></tr>")

                    sBuilder.AppendLine("</table>")
                End If
            Next

            ' Whatever remains are opponent statistics with no same-named field of ours.
            If lstTheirResultFields.Count > 0 Then
                For Each myOppResFldRec In lstTheirResultFields

                    myBrkResults = fldResu.GetBreakResultsForSeasonAndFieldID(mySeason.Season_ID, myOppResFldRec.Field_ID, False)

                    sBuilder.AppendLine("<br /><table border='1'>")
                    sBuilder.AppendLine("<tr><th colspan='" & mySeason.Number_Of_Breaks + 2 & "'>" & myOppResFldRec.Field_Name & "</th></tr>")

                    sBuilder.AppendLine("<tr><th>&nbsp;</th>")
                    For iBrkIdx = 1 To mySeason.Number_Of_Breaks
                        sBuilder.AppendLine("<th>" & bType & iBrkIdx & "</th>")
                    Next
                    sBuilder.AppendLine("<th>Totals</th></tr>")

                    sBuilder.AppendLine("<tr><th>Opponent</th>")
                    sBuilder.AppendLine("<td>" & myBrkResults.Break_1_Total & "</td>")
                    sBuilder.AppendLine("<td>" & myBrkResults.Break_2_Total & "</td>")
                    If mySeason.Number_Of_Breaks > 2 Then
                        sBuilder.AppendLine("<td>" & myBrkResults.Break_3_Total & "</td>")
                        sBuilder.AppendLine("<td>" & myBrkResults.Break_4_Total & "</td>")
                    End If
                    sBuilder.AppendLine("<td><strong>" & myBrkResults.All_Break_Total & "</strong></td></tr>")

                    sBuilder.AppendLine("</table>")
                Next
            End If



            Return sBuilder
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' get the html formatting styles for all pages
    ''' </summary>
    ''' <returns>formatting styles</returns>
    ''' <remarks></remarks>
    Private Function AddHtmlStyles() As String
        ' Reads the colour fields at call time, so colour properties changed after construction
        ' apply to every page written afterwards. Header and data cells get their own colours,
        ' both in Verdana at 14px and 12px.
        Try
            Dim sStyles As String = "<style type='text/css'>"

            sStyles = sStyles & "body { background-color:" & GetRGB_ColorVals(BackgroundColor) & "; } "
            sStyles = sStyles & "h1, h2, h3, h4, h5 { color:" & GetRGB_ColorVals(HeadColor) & "; } "
            sStyles = sStyles & "th { background-color:" & GetRGB_ColorVals(HeadColor) & "; color:" & GetRGB_ColorVals(HeadTextColor) & "; font-weight:bold; font-size:14px; font-family:Verdana, Sans-Serif; } "
            sStyles = sStyles & "td { background-color:" & GetRGB_ColorVals(BackgroundColor) & "; color:" & GetRGB_ColorVals(TextColor) & "; font-size:12px; font-family:Verdana, Sans-Serif; } "

            sStyles = sStyles & "</style>"

            Return sStyles
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Link and script tags for the Bootstrap stylesheet, jQuery and Bootstrap's script, used by
    ''' the image page's carousel. jQuery comes before Bootstrap's script, which depends on it.
    ''' </summary>
    Private Function AddBootstrapLinks() As String
        Try
            Dim sLinks As String = "<link rel='stylesheet' href='http://maxcdn.bootstrapcdn.com/bootstrap/3.3.6/css/bootstrap.min.css'>"
            sLinks = sLinks & "<script src='https://ajax.googleapis.com/ajax/libs/jquery/1.12.0/jquery.min.js'></script>"
            sLinks = sLinks & "<script src='http://maxcdn.bootstrapcdn.com/bootstrap/3.3.6/js/bootstrap.min.js'></script>"
            Return sLinks
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' get the RGB strings for each of the colors selected.
    ''' </summary>
    ''' <param name="myColor"></param>
    ''' <returns>the formatting string for the RGB value of the color selected.</returns>
    ''' <remarks></remarks>
    Private Function GetRGB_ColorVals(myColor As Windows.Media.Color) As String
        ' Example: blue, with R 0, G 0 and B 255, gives rgb(0,0,255). The alpha channel is not
        ' included.
        Try
            Return "rgb(" & myColor.R & "," & myColor.G & "," & myColor.B & ")"
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' output the list of seasons available.
    ''' </summary>
    ''' <param name="saIndexOutput"></param>
    ''' <remarks></remarks>
    Public Sub OutputIndexFile(saIndexOutput As List(Of clsIndexOutput), bIncPractices As Boolean, saCalendarYears As List(Of clsIndexOutput), Optional sPlyrStatFile As String = "", Optional sAllGamesFile As String = "")
        ' Writes index.html with one row per season record and a totals row. It then adds optional
        ' links to the players and all-games pages, an optional calendar table, and the
        ' per-season-type tables from OutputSeasonTypesIndex. It reads mySeason.Team_Name, so a
        ' season output call must run first.
        Dim sWriteFile As System.IO.StreamWriter = Nothing
        Try
            Dim foIndexOutput As New clsIndexOutput
            Dim iTotalWon As Integer = 0
            Dim iTotalLost As Integer = 0
            Dim iTotalTied As Integer = 0
            Dim iTotalOurGoals As Integer = 0
            Dim iTotalTheirGoals As Integer = 0

            sWriteFile = New System.IO.StreamWriter(sOutDir & "\index.html")
            sWriteFile.WriteLine("<html>")
            sWriteFile.WriteLine("<head>")
            sWriteFile.WriteLine("<title>Team Results</title>")
            sWriteFile.WriteLine("<meta name='description' content='TalvoTix Soccer Manager Team Output'>")
            sWriteFile.WriteLine("</head>")
            sWriteFile.WriteLine(AddHtmlStyles())
            sWriteFile.WriteLine("<body>")
            sWriteFile.WriteLine("<center><h1>" & mySeason.Team_Name & "</h1>")
            sWriteFile.WriteLine("<table border='1'>")
            ' Optional header cells come in the order Practices, Standings, Images, the same order
            ' as the row cells and the blank totals cells below, which keeps columns aligned.
            ' Changing one of these three places means changing all of them.
            sWriteFile.WriteLine("<tr><th>Season</th><th>Won</th><th>Lost</th><th>Tied</th><th>Description</th>" & IIf(bIncPractices, "<th>Practices</th>", "") & IIf(bIncSeasonStandings, "<th>Standings</th>", "") & IIf(bIncSeasonImages, "<th>Images</th>", "") & "<th>Our Goals</th><th>Their Goals</th>" & "</tr>")
            For Each foIndexOutput In saIndexOutput
                sWriteFile.WriteLine("<tr>")
                sWriteFile.WriteLine("<td><a href='" & foIndexOutput.HtmlFile & "'>" & foIndexOutput.SeasonName & "</a></td>")
                sWriteFile.WriteLine("<td align='center'><strong>" & foIndexOutput.Won & "</strong></td>")
                sWriteFile.WriteLine("<td align='center'><strong>" & foIndexOutput.Lost & "</strong></td>")
                sWriteFile.WriteLine("<td align='center'><strong>" & foIndexOutput.Tied & "</strong></td>")
                sWriteFile.WriteLine("<td align='center'>" & foIndexOutput.SeasonDesc & "</td>")
                ' The practices link is written even when PracticeFile is empty, whereas standings
                ' and images fall back to a blank cell.
                If bIncPractices Then sWriteFile.WriteLine("<td><a href='" & foIndexOutput.PracticeFile & "'>Practices</a></td>")
                If bIncSeasonStandings Then
                    If foIndexOutput.SeasonStandingsFile <> "" Then
                        sWriteFile.WriteLine("<td><a href='" & foIndexOutput.SeasonStandingsFile & "'>Standings</a></td>")
                    Else
                        sWriteFile.WriteLine("<td>&nbsp;</td>")
                    End If
                End If
                If bIncSeasonImages Then
                    If foIndexOutput.SeasonImagesFile <> "" Then
                        sWriteFile.WriteLine("<td><a href='" & foIndexOutput.SeasonImagesFile & "'>Images</a></td>")
                    Else
                        sWriteFile.WriteLine("<td>&nbsp;</td>")
                    End If
                End If
                sWriteFile.WriteLine("<td align='center'><strong>" & foIndexOutput.OurGoals & "</strong></td>")
                sWriteFile.WriteLine("<td align='center'><strong>" & foIndexOutput.TheirGoals & "</strong></td>")
                sWriteFile.WriteLine("</tr>")
                ' Running totals for the Totals row, summed from the same values shown in each
                ' season row.
                iTotalWon += foIndexOutput.Won
                iTotalLost += foIndexOutput.Lost
                iTotalTied += foIndexOutput.Tied
                iTotalOurGoals += foIndexOutput.OurGoals
                iTotalTheirGoals += foIndexOutput.TheirGoals
            Next
            sWriteFile.WriteLine("<tr>")
            sWriteFile.WriteLine("<th>Totals</th>")
            sWriteFile.WriteLine("<th align='center'>" & iTotalWon & "</th>")
            sWriteFile.WriteLine("<th align='center'>" & iTotalLost & "</th>")
            sWriteFile.WriteLine("<th align='center'>" & iTotalTied & "</th>")
            ' Blank cells under Description and each optional column keep the goal totals under
            ' their own headers.
            sWriteFile.WriteLine("<th align='center'>" & "</th>")
            If bIncPractices Then sWriteFile.WriteLine("<th align='center'>" & "</th>")
            If bIncSeasonStandings Then sWriteFile.WriteLine("<th align='center'>" & "</th>")
            If bIncSeasonImages Then sWriteFile.WriteLine("<th align='center'>" & "</th>")
            sWriteFile.WriteLine("<th align='center'>" & iTotalOurGoals & "</th>")
            sWriteFile.WriteLine("<th align='center'>" & iTotalTheirGoals & "</th>")
            sWriteFile.WriteLine("</tr>")
            sWriteFile.WriteLine("</center>")
            sWriteFile.WriteLine("</table>")

            ' Optional links, given as file names relative to the output directory. An empty
            ' string, the default, leaves each link out.
            If sPlyrStatFile <> "" Then
                sWriteFile.WriteLine("<center><h3><a href='" & sPlyrStatFile & "'>Players</a></h3></center>")
            End If

            If sAllGamesFile <> "" Then
                sWriteFile.WriteLine("<center><h3><a href='" & sAllGamesFile & "'>All Games List</a></h3></center>")
            End If


            ' Calendar entries reuse clsIndexOutput: HtmlFile is the link target and SeasonName is
            ' the visible year text.
            If saCalendarYears IsNot Nothing Then
                sWriteFile.WriteLine("<br /><center>")
                sWriteFile.WriteLine("<h2>Calendars</h2>")
                sWriteFile.WriteLine("<table border='1'>")
                sWriteFile.WriteLine("<tr><th>Year</th></tr>")
                For Each foIndexOutput In saCalendarYears
                    sWriteFile.WriteLine("<tr><td><a href='" & foIndexOutput.HtmlFile & "'>" & foIndexOutput.SeasonName & "</a></td></tr>")
                Next
                sWriteFile.WriteLine("</table>")
                sWriteFile.WriteLine("</center>")
                sWriteFile.WriteLine("<br />")
            End If
            ' The season-type tables are written into the same open stream, before the footer.
            OutputSeasonTypesIndex(saIndexOutput, sWriteFile)

            ' The update stamp uses the machine's short date format.
            sWriteFile.WriteLine("<br /><br />Last Update: " & Date.Today.ToShortDateString)
            sWriteFile.WriteLine("</body>")
            sWriteFile.WriteLine("</html>")
            sWriteFile.Close()
            sWriteFile.Dispose()
        Catch ex As Exception
            If sWriteFile IsNot Nothing Then sWriteFile.Dispose()
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Output an html file containing all the practice plans for a given season
    ''' </summary>
    ''' <param name="iSeasonID"></param>
    ''' <returns>name of the html file containing the practice information</returns>
    ''' <remarks></remarks>
    Public Function OutputSeasonPracticesToHtml(iSeasonID As Integer) As String
        Dim sWriteFile As System.IO.StreamWriter = Nothing
        Try
            Dim seasonFileName As String = ""
            Dim sPracPlans As New System.Text.StringBuilder
            Dim sPracFreq As New System.Text.StringBuilder

            mySeason = season.GetSeasonForSeasonID(iSeasonID)
            ' Example: "Spring League" gives "Spring_League_practices.html". The bare name is
            ' returned so the caller can link it from the index.
            seasonFileName = mySeason.Season_Name.Replace(" ", "_").Replace("'", "") & "_practices.html"
            myTeam = team.GetTeam(mySeason.Team_ID)
            sWriteFile = New IO.StreamWriter(sOutDir & "\" & seasonFileName)
            sWriteFile.WriteLine("<html>")
            sWriteFile.WriteLine("<head><title>Season Practices</title></head>")
            sWriteFile.WriteLine(AddHtmlStyles())
            sWriteFile.WriteLine("<body>")
            sWriteFile.WriteLine("<center><h1>" & mySeason.Team_Name & "</h1></center>")
            sWriteFile.WriteLine("<center><h2>" & mySeason.Season_Name & "</h2></center>")
            sWriteFile.WriteLine("<center><h3>" & mySeason.Season_Description & "</h3></center>")

            ' Passes the Include_Comments flag, so practice comments appear only when that flag is
            ' set.
            sPracPlans = OutputPracticesForSeason(bIncComments)
            sWriteFile.WriteLine(sPracPlans.ToString)
            sWriteFile.WriteLine("<br /><br />")

            ' The attendance table is added only when Include_Practice_Attendance was set.
            If bIncPracticeAttendance Then
                sPracFreq = OutputPracticeAttendance()
                sWriteFile.WriteLine(sPracFreq.ToString)
                sWriteFile.WriteLine("<br /><br />")
            End If
            sWriteFile.WriteLine("</body>")
            sWriteFile.WriteLine("</html>")
            sWriteFile.Close()
            sWriteFile.Dispose()

            Return seasonFileName

        Catch ex As Exception
            If sWriteFile IsNot Nothing Then sWriteFile.Dispose()
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Writes one table per practice record: a header with the date and short description, the plan
    ''' with line breaks turned into &lt;br /&gt;, and the comments when the flag is on. Empty plans
    ''' and comments write no row. The header's id set to Practice_Plan_ID gives each practice an
    ''' anchor.
    ''' </summary>
    Private Function OutputPracticesForSeason(bIncComments As Boolean) As StringBuilder
        Dim practRecords As ObjectModel.ObservableCollection(Of clsPracticeRec)
        Dim practRecord As clsPracticeRec
        Dim sbPractices As StringBuilder
        Dim practice As New clsPracticePlan

        Try
            sbPractices = New Text.StringBuilder

            ' Called with False here; OutputPracticeAttendance calls the same method with True to
            ' count practices.
            practRecords = practice.GetPracticesForSeason(mySeason.Season_ID, False)

            For Each practRecord In practRecords
                sbPractices.AppendLine("<table border='1' width='100%'>")
                sbPractices.AppendLine("<tr><th id=" & practRecord.Practice_Plan_ID & ">" & practRecord.Practice_Date & " - " & practRecord.Short_Description & "</th></tr>")
                If practRecord.Plan <> "" Then sbPractices.AppendLine("<tr><td>" & practRecord.Plan.Replace(vbCrLf, "<br />") & "</td></tr>")
                If bIncComments Then
                    If practRecord.Comments <> "" Then sbPractices.AppendLine("<tr><td>" & practRecord.Comments.Replace(vbCrLf, "<br />") & "</td></tr>")
                End If
                sbPractices.AppendLine("</table>")
                sbPractices.AppendLine("<br /><br />")
            Next

            Return sbPractices
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Copies the season picture into the output directory, named after the season and keeping the
    ''' source extension. Season "Fall Cup" with a .png picture becomes Fall_Cup.png. Returns an
    ''' empty string when Season_Picture is empty. The copy overwrites an existing file, and the
    ''' relative name lets the season page in the same folder show it.
    ''' </summary>
    Private Function CopySeasonImageToOutputDir(mySeason As clsSeasonRec) As String
        Try
            Dim sImageFileName As String = ""
            If mySeason.Season_Picture <> "" Then
                sImageFileName = mySeason.Season_Name & My.Computer.FileSystem.GetFileInfo(mySeason.Season_Picture_Full_Path).Extension
                sImageFileName = sImageFileName.Replace(" ", "_")
                sImageFileName = sImageFileName.Replace("'", "")
                My.Computer.FileSystem.CopyFile(mySeason.Season_Picture_Full_Path, Output_Directory & "\" & sImageFileName, True)
            End If
            Return sImageFileName
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Attendance is found by subtraction: each player starts at every counted practice and loses
    ''' the count from GetNoPracticeCountForSeasonAndPlayer. Example: 10 practices and 12 players
    ''' give 120 possible; players missing 3 and 5, with the rest missing none, give 112 attended. A
    ''' player missing 3 of 10 shows 70, formatted with up to two decimals (2 of 3 gives 66.67).
    ''' </summary>
    Private Function OutputPracticeAttendance() As StringBuilder
        Try
            Dim myBinding As New System.Windows.Data.Binding()
            Dim plyrs As New clsPlayers
            Dim lstPlayers As New ObjectModel.ObservableCollection(Of clsPlayerRec)
            Dim lstPlayerPracStat As New ObjectModel.ObservableCollection(Of clsPracticeFrequencyRec)
            Dim iNoPrac As Integer
            Dim i As Integer
            Dim plyrRec As clsPlayerRec
            Dim iPracCount As Integer
            Dim iTotalPossible As Integer = 0
            Dim iAttended As Integer
            Dim practRec As clsPracticePlan = New clsPracticePlan
            Dim pracFRec As clsPracticeFrequencyRec
            Dim sBuilder As New Text.StringBuilder

            iAttended = 0

            ' Only the count is used. With no practices, no player rows are built and iAttended
            ' stays 0, so the team row is also skipped.
            iNoPrac = practRec.GetPracticesForSeason(mySeason.Season_ID, True).Count

            If iNoPrac > 0 Then
                lstPlayers = plyrs.GetPlayersForSeasonID(mySeason.Season_ID, False)
                iTotalPossible = iNoPrac * lstPlayers.Count
                iAttended = iTotalPossible
                For Each plyrRec In lstPlayers
                    iPracCount = practRec.GetNoPracticeCountForSeasonAndPlayer(mySeason.Season_ID, plyrRec.Player_ID)
                    iAttended = iAttended - iPracCount
                    pracFRec = New clsPracticeFrequencyRec
                    pracFRec.Player_Name = plyrRec.Player_Name
                    pracFRec.Practices_Missed = iPracCount
                    pracFRec.Number_Practices = iNoPrac
                    ' A player who missed every practice, or whose missed count reaches the
                    ' practice count, shows 0.
                    If (iNoPrac - iPracCount) > 0 Then
                        pracFRec.Attendance_Percent = Format((iNoPrac - iPracCount) / iNoPrac * 100, "##.##")
                    Else
                        pracFRec.Attendance_Percent = 0
                    End If
                    lstPlayerPracStat.Add(pracFRec)
                Next
            End If

            'add the team row
            If iAttended > 0 Then
                ' The team row is added only when some attendance remains. Its Total Practices
                ' cell holds players × practices, not the number of practices.
                pracFRec = New clsPracticeFrequencyRec
                pracFRec.Player_Name = "Team Totals"
                pracFRec.Practices_Missed = iTotalPossible - iAttended
                pracFRec.Number_Practices = iTotalPossible
                If iAttended > 0 Then
                    pracFRec.Attendance_Percent = Format(iAttended / iTotalPossible * 100, "##.##")
                Else
                    pracFRec.Attendance_Percent = 0
                End If
                lstPlayerPracStat.Add(pracFRec)
            End If

            ' The table header is always written, so with no rows the page still shows an empty
            ' attendance table when the flag is on.
            sBuilder.AppendLine("<center><table border='1'>")
            sBuilder.AppendLine("<tr><th>Player Name</th><th>Missed Practices</th><th>Total Practices</th><th>Attendance Percentage</th></tr>")
            For Each pracFRec In lstPlayerPracStat
                sBuilder.AppendLine("<tr><td>" & pracFRec.Player_Name & "</td><td>" & pracFRec.Practices_Missed & "</td><td>" & pracFRec.Number_Practices & "</td><td>" & pracFRec.Attendance_Percent & "</td></tr>")
            Next
            sBuilder.AppendLine("</table></center>")

            Return sBuilder

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Groups index records by SeasonTypeID. The records are sorted ascending, and OrderBy keeps
    ''' their original order within a type. A new table opens whenever the type changes, after the
    ''' previous table is closed with its totals row. Example: types [2, 1, 2] sort to [1, 2, 2],
    ''' giving a type-1 table with one season and totals, then a type-2 table with two seasons and
    ''' their totals.
    ''' </summary>
    Private Sub OutputSeasonTypesIndex(saIndexOut As List(Of clsIndexOutput), sWriteFile As IO.StreamWriter)
        Try
            ' Starting at -1 makes the first record open a table, unless a record's type ID is
            ' itself -1.
            Dim iSeasonTypeID As Integer = -1
            Dim iTotalOurGoals As Integer = 0
            Dim iTotalTheirGoals As Integer = 0
            Dim iTotalWon As Integer = 0
            Dim iTotalLost As Integer = 0
            Dim iTotalTied As Integer = 0
            Dim iIdx As Integer = 0
            Dim iTotalSeasons As Integer = 0

            sWriteFile.WriteLine("<h3><center>Totals by Season Type</center></h3>")

            'sort the list by season type
            Dim lstIndexOutput = saIndexOut.Select(Function(myList) myList).OrderBy(Function(myList) myList.SeasonTypeID)

            'output the seasons grouped by season type
            For Each foOut In lstIndexOutput
                If iSeasonTypeID <> foOut.SeasonTypeID Then
                    ' iTotalSeasons above zero means a table is already open and needs its totals
                    ' row. The win, loss, tie and goal counters reset for the next type, while the
                    ' season count keeps growing.
                    If iTotalSeasons > 0 Then
                        sWriteFile.WriteLine("<tr><th>Totals</th><th align='center'>" & iTotalWon & "</th><th align='center'>" & iTotalLost & "</th><th align='center'>" & iTotalTied & "</th><th align='center'></th><th align='center'>" & iTotalOurGoals & "</th><th align='center'>" & iTotalTheirGoals & "</th></table></br></br>")
                        iTotalWon = 0
                        iTotalLost = 0
                        iTotalTied = 0
                        iTotalOurGoals = 0
                        iTotalTheirGoals = 0
                    End If
                    sWriteFile.WriteLine("<table border='1' align='center'><tr><th colspan='7'>" & foOut.SeasonType & "</th></tr><tr><th>Season</th><th>Won</th><th>Lost</th><th>Tied</th><th>Description</th><th>Our Goals</th><th>Their Goals</th>")
                End If
                sWriteFile.WriteLine("<tr><td><a href='" & foOut.HtmlFile & "'>" & foOut.SeasonName & "</a></td><td align='center'><strong>" & foOut.Won & "</strong></td><td align='center'><strong>" & foOut.Lost & "</strong></td><td align='center'><strong>" & foOut.Tied & "</strong></td><td align='center'>" & foOut.SeasonDesc & "</td><td align='center'><strong>" & foOut.OurGoals & "</strong></td><td align='center'><strong>" & foOut.TheirGoals & "</strong></td></tr>")
                iTotalWon += foOut.Won
                iTotalLost += foOut.Lost
                iTotalTied += foOut.Tied
                iTotalOurGoals += foOut.OurGoals
                iTotalTheirGoals += foOut.TheirGoals
                iSeasonTypeID = foOut.SeasonTypeID
                iTotalSeasons += 1
            Next

            ' Closes the last open table. With an empty list, only the heading is written.
            If iTotalSeasons > 0 Then sWriteFile.WriteLine("<tr><th>Totals</th><th align='center'>" & iTotalWon & "</th><th align='center'>" & iTotalLost & "</th><th align='center'>" & iTotalTied & "</th><th align='center'></th><th align='center'>" & iTotalOurGoals & "</th><th align='center'>" & iTotalTheirGoals & "</th></table></br></br>")

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Public Function OutputSeasonStandingsToHtml(iSeasonID As Integer) As String
        Dim sWriteFile As System.IO.StreamWriter = Nothing
        Try
            Dim seasonFileName As String = ""
            Dim sStandings As New System.Text.StringBuilder

            ' Returns an empty string without loading the season or creating a file when no
            ' standings exist. OutputIndexFile writes an empty cell when a record's
            ' SeasonStandingsFile is empty.
            If standing.StandingsExistForSeason(iSeasonID) = False Then Return ""
            mySeason = season.GetSeasonForSeasonID(iSeasonID)
            ' Example: "Spring League" gives "Spring_League_standings.html".
            seasonFileName = mySeason.Season_Name.Replace(" ", "_").Replace("'", "") & "_standings.html"
            myTeam = team.GetTeam(mySeason.Team_ID)
            sWriteFile = New IO.StreamWriter(sOutDir & "\" & seasonFileName)
            sWriteFile.WriteLine("<html>")
            sWriteFile.WriteLine("<head><title>Season Standings</title></head>")
            sWriteFile.WriteLine(AddHtmlStyles())
            sWriteFile.WriteLine("<body>")
            sWriteFile.WriteLine("<center><h1>" & mySeason.Team_Name & "</h1></center>")
            sWriteFile.WriteLine("<center><h2>" & mySeason.Season_Name & "</h2></center>")
            sWriteFile.WriteLine("<center><h3>" & mySeason.Season_Description & "</h3></center>")

            sStandings = OutputStandingsForSeason(bIncComments)
            sWriteFile.WriteLine(sStandings.ToString)
            sWriteFile.WriteLine("<br /><br />")

            sWriteFile.WriteLine("</body>")
            sWriteFile.WriteLine("</html>")
            sWriteFile.Close()
            sWriteFile.Dispose()

            Return seasonFileName
        Catch ex As Exception
            If sWriteFile IsNot Nothing Then sWriteFile.Dispose()
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    Private Function OutputStandingsForSeason(bIncComments As Boolean) As StringBuilder
        Dim standRecords As ObjectModel.ObservableCollection(Of clsSeasonStandingsRec)
        Dim standRecord As clsSeasonStandingsRec
        Dim sbStandings As StringBuilder
        Dim practice As New clsPracticePlan

        ' Writes one row per standings record, in the order returned. The Comments column is added
        ' to the header and to every row only when the flag is on, with &nbsp; for empty comments
        ' so the cell still renders.
        Try
            sbStandings = New Text.StringBuilder

            standRecords = standing.GetStandingsForSeasonID(mySeason.Season_ID)

            sbStandings.AppendLine("<center><table border='1'>")
            sbStandings.AppendLine("<tr><th>Team</th><th>Won</th><th>Lost</th><th>Tied</th><th>Points</th><th>Goals For</th><th>Goals Against</th>" & IIf(bIncComments, "<th>Comments</th>", "") & "</tr>")

            For Each standRecord In standRecords
                sbStandings.AppendLine("<tr>")
                sbStandings.AppendLine("<th align='center' width=20%>" & standRecord.Team_Name & "</th>")
                sbStandings.AppendLine("<td align='center' width=7%><strong>" & standRecord.Won & "</strong></td>")
                sbStandings.AppendLine("<td align='center' width=7%><strong>" & standRecord.Lost & "</strong></td>")
                sbStandings.AppendLine("<td align='center' width=7%><strong>" & standRecord.Tied & "</strong></td>")
                sbStandings.AppendLine("<td align='center' width=7%><strong>" & standRecord.Points & "</strong></td>")
                sbStandings.AppendLine("<td align='center' width=7%><strong>" & standRecord.Goals_For & "</strong></td>")
                sbStandings.AppendLine("<td align='center' width=7%><strong>" & standRecord.Goals_Against & "</strong></td>")
                If bIncComments Then
                    If standRecord.Team_Comments <> "" Then
                        sbStandings.AppendLine("<td>" & standRecord.Team_Comments.Replace(vbCrLf, "<br />") & "</td>")
                    Else
                        sbStandings.AppendLine("<td>&nbsp;</td>")
                    End If
                End If
                sbStandings.AppendLine("</tr>")
            Next

            sbStandings.AppendLine("</table></center>")

            Return sbStandings
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Builds a carousel page from the .jpg files in the season's image folder, which is ImageStore
    ''' plus the team name plus the season name. Each image is copied into an images subfolder of
    ''' the output directory, with spaces turned into underscores and apostrophes removed. The page
    ''' is written into that same subfolder, so plain file names work as image sources. Returns
    ''' "./images/&lt;season&gt;.html" when at least one .jpg was copied, otherwise an empty string.
    ''' </summary>
    Public Function OutputImagesForSeason(mySeason As clsSeasonRec) As String
        Try
            Dim sBuilder As New Text.StringBuilder
            Dim myFileInfo As System.IO.FileInfo
            Dim idx As Integer = 0
            Dim sSeasonDirName As String = ""
            Dim sCopyToFileName As String = ""
            ' Ends in a backslash, so file names are appended to it directly.
            Dim sOutDirName As String = Me.sOutDir & "\images\"
            Dim sSeasonFileName As String = mySeason.Season_Name.Replace(" ", "_").Replace("'", "") & ".html"
            Dim foundImage As Boolean = False
            Dim sImgCarDesign As New Text.StringBuilder

            sBuilder.AppendLine("<html>")
            sBuilder.AppendLine(AddHtmlStyles())
            sBuilder.AppendLine(AddBootstrapLinks())
            sBuilder.AppendLine("<style>")
            sBuilder.AppendLine(".carousel-inner > .item > img,")
            sBuilder.AppendLine(".carousel-inner > .item > a > img {")
            sBuilder.AppendLine("width: 70%; margin: auto; }")
            sBuilder.AppendLine("</style>")
            sBuilder.AppendLine("<body>")
            sBuilder.AppendLine("<div class='jumbotron'>")
            sBuilder.AppendLine("<h1><center>" & mySeason.Team_Name & " - " & mySeason.Season_Name & "</center></h1><br />")
            sBuilder.AppendLine("</div>")
            sBuilder.AppendLine("<br />")

            sBuilder.AppendLine("<div class='container'>")
            sBuilder.AppendLine("<div id='myCarousel' class='carousel slide' data-ride='carousel'>")
            sBuilder.AppendLine("<br />")
            ' The season parameter shadows the mySeason field, so this method works without a
            ' prior season load.
            sSeasonDirName = util.ImageStore() & mySeason.Team_Name & "\" & mySeason.Season_Name
            If My.Computer.FileSystem.DirectoryExists(sSeasonDirName) Then


                ' Indicator items and slide divs go into two separate builders because the full
                ' indicator list must come before the carousel-inner block; they are joined after
                ' the loop.
                sBuilder.AppendLine("<ol class='carousel-indicators'>")


                sImgCarDesign.AppendLine("<div class='carousel-inner' role='listbox'>")
                For Each foundFile As String In My.Computer.FileSystem.GetFiles(sSeasonDirName)
                    myFileInfo = My.Computer.FileSystem.GetFileInfo(foundFile)
                    ' The extension check ignores case, so .JPG counts. Other file types are
                    ' skipped and do not advance idx.
                    If myFileInfo.Extension.ToLower = ".jpg" Then
                        ' Only the first indicator and slide carry the active class, which the
                        ' carousel needs to show a starting slide. data-slide-to uses the same
                        ' zero-based idx as the slide's position.
                        If idx = 0 Then
                            sBuilder.AppendLine("<li data-target='#myCarousel' data-slide-to='" & idx & "' class='active'></li>")
                        Else
                            sBuilder.AppendLine("<li data-target='#myCarousel' data-slide-to='" & idx & "'></li>")
                        End If
                        sCopyToFileName = myFileInfo.Name
                        sCopyToFileName = sCopyToFileName.Replace(" ", "_")
                        sCopyToFileName = sCopyToFileName.Replace("'", "")
                        If Not My.Computer.FileSystem.DirectoryExists(sOutDirName) Then
                            My.Computer.FileSystem.CreateDirectory(sOutDirName)
                        End If
                        ' Creates the images folder on first use, then copies the image over any
                        ' earlier copy with the same cleaned name.
                        myFileInfo.CopyTo(sOutDirName & sCopyToFileName, True)
                        If idx = 0 Then
                            sImgCarDesign.AppendLine("<div class='item active'>")
                        Else
                            sImgCarDesign.AppendLine("<div class='item'>")
                        End If
                        sImgCarDesign.AppendLine("<img src='" & sCopyToFileName & "' alt='Season Picture' width='460' height='345'>")
                        sImgCarDesign.AppendLine("</div>")
                        foundImage = True
                        idx += 1
                    End If
                Next
                sBuilder.AppendLine("</ol>")
                sBuilder.Append(sImgCarDesign.ToString)
                sBuilder.AppendLine("</div>")
                sBuilder.AppendLine("<a class='left carousel-control' href='#myCarousel' role='button' data-slide='prev'>")
                sBuilder.AppendLine("<span class='glyphicon glyphicon-chevron-left' aria-hidden='true'></span>")
                sBuilder.AppendLine("<span class='sr-only'>Previous</span>")
                sBuilder.AppendLine("</a>")
                sBuilder.AppendLine("<a class='right carousel-control' href='#myCarousel' role='button' data-slide='next'>")
                sBuilder.AppendLine("<span class='glyphicon glyphicon-chevron-right' aria-hidden='true'></span>")
                sBuilder.AppendLine("<span class='sr-only'>Next</span>")
                sBuilder.AppendLine("</a>")
                sBuilder.AppendLine("</div>") 'carousel
                sBuilder.AppendLine("</div>") 'container
                sBuilder.AppendLine("</body>")
                sBuilder.AppendLine("</html>")
                ' The return value, not this write, tells the caller whether there is an image
                ' page to link.
                My.Computer.FileSystem.WriteAllText(sOutDirName & sSeasonFileName, sBuilder.ToString, False)
            End If

            Return IIf(foundImage, "./images/" & sSeasonFileName, "")
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Lays out one small table per break, side by side, as a grid of numbered blocks five wide.
    ''' Blocks 1 to 20 fill four rows of five, and block 21 takes a whole row. The loop fills the
    ''' gap before each player with blank cells, so positions must come in ascending Block_Num
    ''' order. Example: blocks 2 and 7 give blank, name, blank, blank, blank, row break, blank,
    ''' name.
    ''' </summary>
    Private Function OutputLineupsForGame(iGameID As Integer) As String
        Try
            Dim sBuilder As New StringBuilder
            Dim idx As Integer
            Dim playrPositions As ObjectModel.ObservableCollection(Of clsPlayerPositionsRec)
            Dim plyrPos As clsPlayerPositionsRec
            Dim playerPositions As New clsPlayerPositions
            Dim iPrevIdx As Integer = 1
            ' Four breaks are labelled Quarter and any other count Half, the reverse test of the
            ' other builders. Both tests agree for 2 and 4 breaks.
            Dim sBreakDesc As String = IIf(mySeason.Number_Of_Breaks = 4, "Quarter", "Half")

            sBuilder.AppendLine("<center><table border='1'><tr>")
            For idx = 1 To mySeason.Number_Of_Breaks
                sBuilder.AppendLine("<td>")
                iPrevIdx = 1
                playrPositions = playerPositions.GetPlayerPositionsForGameAndBreak_DS(iGameID, idx)
                sBuilder.AppendLine("<table><tr><th colspan='5'><center>" & sBreakDesc & " " & idx & "</center></th></tr><tr>")
                For Each plyrPos In playrPositions

                    For idx3 = iPrevIdx To plyrPos.Block_Num
                        If idx3 = plyrPos.Block_Num Then
                            ' Block 21 gets colspan 5, so its single player spans the whole row.
                            If idx3 <> 21 Then
                                sBuilder.AppendLine("<td>" & plyrPos.Player_Name & "</td>")
                            Else
                                sBuilder.AppendLine("<td colspan='5'><center>" & plyrPos.Player_Name & "</center></td>")
                            End If
                        Else
                            sBuilder.AppendLine("<td>&nbsp;</td>")
                        End If

                        ' The row closes after every fifth block; after block 20 this opens the
                        ' row that block 21 fills.
                        If (idx3 Mod 5) = 0 Then
                            sBuilder.AppendLine("</tr><tr>")
                        End If
                    Next
                    ' The next player continues after this block. A Block_Num not above the
                    ' previous one writes no cell for that player.
                    iPrevIdx = plyrPos.Block_Num + 1
                Next
                sBuilder.AppendLine("</tr></table></td>")
            Next
            sBuilder.AppendLine("</tr></table></center>")

            Return sBuilder.ToString
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string when nobody is unavailable, so the caller appends only an empty
    ''' line. Otherwise it writes one row with a header cell and every name in a single cell, each
    ''' padded by non-breaking spaces.
    ''' </summary>
    Private Function OutputUnavailablePlayersForGame(iGameID As Integer) As String
        Try

            Dim sBuilder As New StringBuilder
            Dim lstUnavailablePlyrs As New ObjectModel.ObservableCollection(Of clsPlayerRec)
            Dim plyrRec As clsPlayerRec

            lstUnavailablePlyrs = Me.unavailablePlyrs.GetUnAvailablePlayersForGame(mySeason.Season_ID, iGameID, False)

            If lstUnavailablePlyrs.Count > 0 Then
                sBuilder.AppendLine("<center><table border='1'><tr>")


                sBuilder.Append("<th>Unavailable Players</th><td>")
                For Each plyrRec In lstUnavailablePlyrs
                    sBuilder.Append("&nbsp;" & plyrRec.Player_Name & "&nbsp;")
                Next
                sBuilder.AppendLine("</td></tr></table></center>")
            End If

            Return sBuilder.ToString
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

#Region "Properties"

    ''' <summary>
    ''' The colour properties feed AddHtmlStyles. Each page embeds the colours current when it is
    ''' written, so set them before output.
    ''' </summary>
    Public Property Background_Color As System.Windows.Media.Color
        Get
            Return BackgroundColor
        End Get
        Set(value As System.Windows.Media.Color)
            BackgroundColor = value
        End Set
    End Property

    Public Property Text_Color As System.Windows.Media.Color
        Get
            Return TextColor
        End Get
        Set(value As System.Windows.Media.Color)
            TextColor = value
        End Set
    End Property

    Public Property Header_Color As System.Windows.Media.Color
        Get
            Return HeadColor
        End Get
        Set(value As System.Windows.Media.Color)
            HeadColor = value
        End Set
    End Property

    Public Property Header_Text_Color As System.Windows.Media.Color
        Get
            Return HeadTextColor
        End Get
        Set(value As System.Windows.Media.Color)
            HeadTextColor = value
        End Set
    End Property


    ''' <summary>
    ''' Base folder for every page. OutputImagesForSeason adds an images subfolder beneath it.
    ''' </summary>
    Public Property Output_Directory As String
        Get
            Return sOutDir
        End Get
        Set(value As String)
            sOutDir = value
        End Set
    End Property

    'set only
    Public WriteOnly Property Include_Comments As Boolean
        Set(value As Boolean)
            ' The season, practice and standings pages pass this to their builders, which show
            ' game results, practice comments and team comments only when it is set.
            bIncComments = value
        End Set
    End Property

    Public WriteOnly Property Include_Lineups As Boolean
        Set(value As Boolean)
            ' Controls both the lineup tables and the unavailable-players table under each game.
            bIncLineups = value
        End Set
    End Property

    Public Property Include_Index As Boolean
        Get
            Return bIncIndex
        End Get
        Set(value As Boolean)
            bIncIndex = value
        End Set
    End Property

    Public WriteOnly Property Include_Practice_Attendance As Boolean
        Set(value As Boolean)
            ' Adds the attendance table to the practices page.
            bIncPracticeAttendance = value
        End Set
    End Property

    Public WriteOnly Property Include_Season_Standings As Boolean
        Set(value As Boolean)
            ' Affects only the index page's Standings column. The standings page itself is written
            ' whenever OutputSeasonStandingsToHtml is called.
            bIncSeasonStandings = value
        End Set
    End Property

    Public WriteOnly Property Include_Season_Images As Boolean
        Set(value As Boolean)
            ' Affects only the index page's Images column, which links each record's
            ' SeasonImagesFile.
            bIncSeasonImages = value
        End Set
    End Property

    Public WriteOnly Property Include_Team_Stat_Totals As Boolean
        Set(value As Boolean)
            ' Adds the per-statistic break tables from OutputTeamStatsByBreak to each season page.
            bIncTeamStatTotals = value
        End Set
    End Property

#End Region

End Class
