Imports System.IO
Imports System.Windows.Data
Imports System.Text
Imports System.Collections.ObjectModel

Public Class clsPlayerStatsToFile
    '******************
    ' Color Objects
    '******************
    Dim BackgroundColor As System.Windows.Media.Color
    Dim TextColor As System.Windows.Media.Color
    Dim HeadColor As System.Windows.Media.Color
    Dim HeadTextColor As System.Windows.Media.Color

    '******************
    ' Objects
    '******************
    Dim season As clsSeasons
    Dim team As clsTeams
    Dim game As clsGames
    Dim goal As clsGoals
    Dim player As clsPlayers
    Dim util As clsUtilityLib

    '******************
    ' Member Variables
    '******************
    Dim sOutDir As String
    Dim bIncComments As Boolean
    Dim bIncIndex As Boolean
    Dim bIncPracticeAttendance As Boolean
    Dim seasontype As clsSeasonType
    Dim mySeason As clsSeasonRec
    Dim myTeam As clsTeamRec
    Dim fields As clsResultFields
    ''' <summary>
    ''' All helper objects are created once here and shared by every output call on this instance.
    ''' </summary>
    Public Sub New()
        Try
            season = New clsSeasons
            team = New clsTeams
            game = New clsGames
            goal = New clsGoals
            player = New clsPlayers
            util = New clsUtilityLib
            seasontype = New clsSeasonType
            fields = New clsResultFields

            '************************
            ' Set Default Colors
            '************************
            BackgroundColor = Windows.Media.Brushes.White.Color
            TextColor = Windows.Media.Brushes.Black.Color
            HeadColor = Windows.Media.Brushes.Blue.Color
            HeadTextColor = Windows.Media.Brushes.White.Color
        Catch ex As Exception
            Throw New Exception("clsSeasonToFile.New->" + ex.Message, ex)
        End Try
    End Sub

    '******************************************************************
    ' Purpose: Output the stats for all the players for the given team
    '   Inputs: myTeam
    '   Output: filename of the index file that contains links to the 
    '               individual player files
    '******************************************************************
    Public Function OutputStatsForPlayers(myTeam As clsTeamRec) As String
        Try
            Dim players As New ObservableCollection(Of clsPlayerRec)
            Dim lstIndex As New List(Of clsIndexOutput)
            Dim idx As New clsIndexOutput
            Dim sReturnFile As String = ""

            players = player.GetPlayersForTeamID(myTeam.Team_ID, False)

            '***************************
            ' Output a file for each player
            '***************************
            For Each p In players
                ' A new record is needed for each player. Reusing one object would leave every
                ' list entry pointing at the last player.
                idx = New clsIndexOutput
                ' SeasonName carries the player's full name here. The index page uses it as the
                ' link text.
                idx.SeasonName = p.Player_Full_Name
                ' Each player's page is written before the index, so every link in the index
                ' points to a file that already exists.
                idx.HtmlFile = OutputStatsToHtml(myTeam, p)
                lstIndex.Add(idx)
            Next

            '***************************
            ' Output the index file for the players
            '***************************
            sReturnFile = OutputIndexFile(myTeam, lstIndex)

            ' This is the index file name alone; it sits in Output_Directory next to the player
            ' pages.
            Return sReturnFile

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)

        End Try

    End Function

    '******************************************************************
    ' Purpose: Output the stats for a given player for each season
    '           for the given team
    '   Inputs: myPlayer
    '   Output: filename of the html file to view
    '   NOTE: This function is no longer being used, Fri Aug 2, 2013
    '******************************************************************
    Public Function OutputStatsToHtml2(myTeam As clsTeamRec, myPlayer As clsPlayerRec) As String
        Dim objWriter As System.IO.StreamWriter = Nothing
        Try
            Dim season As New clsSeasons
            Dim seasons As New ObservableCollection(Of clsSeasonRec)
            Dim b As New System.Windows.Data.Binding
            Dim goal As New clsGoals
            Dim results As New clsFieldResults
            Dim resultcnt As Integer
            ' stats is filled alongside the HTML but is not part of the returned value.
            Dim stats As New ObservableCollection(Of clsPlayerSeasonStatRec)
            Dim stat As clsPlayerSeasonStatRec
            Dim totals As Integer = 0
            Dim totalslst As New List(Of Integer)
            Dim resultfields As New ObservableCollection(Of clsResultFieldsRec)
            Dim sFile As String = ""

            '***********************
            ' Create output file
            '***********************
            sFile = "player_" + myPlayer.Player_Full_Name.Replace(" ", "_") + ".html"
            objWriter = New System.IO.StreamWriter(sOutDir + "\" + sFile)

            '***********************
            ' Output the html header
            '***********************
            objWriter.WriteLine("<html>")
            objWriter.WriteLine("<head><title>Season Results</title></head>")

            '***********************
            ' Output the CSS style info
            '***********************
            objWriter.WriteLine(AddHtmlStyles())
            objWriter.WriteLine("<body>")

            '**********************
            ' Center what is being displayed
            '**********************
            objWriter.WriteLine("<center>")

            '***********************
            ' Output the player name
            '***********************
            objWriter.WriteLine("<h1>" + myPlayer.Player_Full_Name + "</h1>")

            '***********************
            ' Output the Team we are bringing the stats for
            '***********************
            objWriter.WriteLine("<h2>" + myTeam.Team_Name + " Stats</h2>")

            '********************
            ' retrieve all the seasons for the given player
            '********************
            seasons = season.GetSeasonsForTeamAndPlayerID(myTeam.Team_ID, myPlayer.Player_ID, Nothing)

            '*******************
            ' Process all the result fields that are to be tracked
            '*******************
            resultfields = fields.GetResultFields(True, True)

            '****************************
            ' Since the goals field is not part of the result field
            '****************************
            resultfields.Insert(0, GetGoalResultField())

            '****************************
            ' Loop thru each result field
            '****************************
            For Each r In resultfields
                objWriter.WriteLine("<br /><br />")
                objWriter.WriteLine("<table border='1'>")
                objWriter.WriteLine("<tr><th colspan='2'>" + r.Field_Name + "</th></tr>")
                ' The total is reset per field so each table sums only its own column.
                totals = 0

                '******************
                ' Loop thru each season
                '******************
                For Each s In seasons
                    '******************
                    ' Set the resultcnt
                    ' To handle the goal fields, they are different cause of the way my software was 
                    ' Originally defined.
                    ' If field_id -1 then it is goals
                    '******************
                    If r.Field_ID = -1 Then
                        '***********
                        ' Get the Goal Count For Season And Player
                        '***********
                        resultcnt = goal.GetGoalCountForSeasonAndPlayer(s.Season_ID, myPlayer.Player_ID)
                    Else
                        '***********
                        ' Get result count for anything else
                        '***********
                        resultcnt = results.GetResultCountForSeasonPlayerAndFieldID(myPlayer.Player_ID, s.Season_ID, r.Field_ID)
                    End If

                    '***********
                    ' Add to total
                    '***********
                    totals = totals + resultcnt

                    '***********
                    ' Create stat and output 
                    '***********
                    stat = New clsPlayerSeasonStatRec
                    stat.Season_Name = s.Season_Name
                    stat.Stat_Type = r.Field_Name
                    stat.Stat_Value = resultcnt

                    '***********
                    ' Output row
                    '***********
                    objWriter.WriteLine("<tr><td>" + s.Season_Name + "</td><td>" & resultcnt & "</td></tr>")


                    '***********
                    ' Add to stats
                    '***********
                    stats.Add(stat)
                Next

                '***************************
                ' Create the stat for the totals
                '***************************
                stat = New clsPlayerSeasonStatRec
                stat.Season_Name = "Totals"
                stat.Stat_Type = r.Field_Name
                stat.Stat_Value = totals
                stats.Add(stat)

                '******************
                ' Output the totals
                '******************
                objWriter.WriteLine("<tr><td><strong>Totals</strong></td><td><strong>" & totals & "</strong></td></tr>")
                objWriter.WriteLine("</table>")
            Next

            objWriter.WriteLine("</center>")

            objWriter.WriteLine("</body>")
            objWriter.WriteLine("</html>")

            objWriter.Close()

            Return sFile

        Catch ex As Exception
            If objWriter IsNot Nothing Then objWriter.Close()
            Throw New Exception("clsSeasonToFile.OutputSeasonToHtml->" + ex.Message, ex)

        End Try


    End Function
    '******************************************************************
    ' Purpose: Output the stats for a given player for each season
    '           for the given team
    '   Inputs: myPlayer
    '   Output: filename of the html file to view
    '******************************************************************
    Public Function OutputStatsToHtml(myTeam As clsTeamRec, myPlayer As clsPlayerRec) As String
        Dim objWriter As System.IO.StreamWriter = Nothing
        Try
            ' This local season is a clsSeasonType and hides the class field of the same name,
            ' which is a clsSeasons.
            Dim season As New clsSeasonType
            Dim seasons As New ObservableCollection(Of clsSeasonTypeRec)
            Dim stats As New Text.StringBuilder
            Dim sFile As String = ""

            '***********************
            ' Create output file
            '***********************
            sFile = "player_" + myPlayer.Player_Full_Name.Replace(" ", "_") + ".html"
            ' Output_Directory must be set before this call, since the name is joined to it with a
            ' backslash. The StreamWriter creates the file or overwrites one of the same name.
            objWriter = New System.IO.StreamWriter(sOutDir + "\" + sFile)

            '***********************
            ' Output the html header
            '***********************
            objWriter.WriteLine("<html>")
            objWriter.WriteLine("<head><title>Season Results</title></head>")

            '***********************
            ' Output the CSS style info
            '***********************
            objWriter.WriteLine(AddHtmlStyles())
            objWriter.WriteLine("<body>")

            '**********************
            ' Center what is being displayed
            '**********************
            objWriter.WriteLine("<center>")

            '***********************
            ' Output the player name
            '***********************
            objWriter.WriteLine("<h1>" + myPlayer.Player_Full_Name + "</h1>")

            '***********************
            ' Output the Team we are bringing the stats for
            '***********************
            objWriter.WriteLine("<h2>" + myTeam.Team_Name + " Stats</h2>")

            '********************
            ' Output Stats for no season type defined
            '********************
            stats = OutputStats(myTeam, myPlayer, Nothing)
            ' Write is used rather than WriteLine because each builder already ends its lines with
            ' AppendLine.
            objWriter.Write(stats.ToString())

            '********************
            ' retrieve all the season types for the given player
            '********************
            seasons = season.GetSeasonTypesForTeam(myTeam.Team_ID)

            '********************
            ' Loop thru found season types and bring stats for that season type
            '********************
            For Each s In seasons
                ' One table is written per season type returned for the team, in the order
                ' returned.
                stats = OutputStats(myTeam, myPlayer, s)
                objWriter.Write(stats.ToString())
            Next

            '***************************
            ' Output Practices
            '***************************
            stats = OutputPracticeRpt(myTeam, myPlayer)
            objWriter.Write(stats.ToString())

            '**********************
            ' Close Center
            '**********************
            objWriter.WriteLine("</center>")

            objWriter.WriteLine("</body>")
            objWriter.WriteLine("</html>")

            objWriter.Close()

            ' Only the file name is returned, not the full path. The index uses it as a link
            ' relative to the same directory.
            Return sFile

        Catch ex As Exception
            If objWriter IsNot Nothing Then objWriter.Close()
            Throw New Exception("clsSeasonToFile.OutputSeasonToHtml->" + ex.Message, ex)

        End Try


    End Function

    '******************************************************************
    ' Purpose: Output the stats for a given player for each season
    '           for the given team
    '   Inputs: myPlayer
    '   Output: html table with the stats
    '******************************************************************
    Public Function OutputStats(myTeam As clsTeamRec, myPlayer As clsPlayerRec, Optional seastype As clsSeasonTypeRec = Nothing) As StringBuilder
        Try
            Dim sbHtmlTable As New StringBuilder
            Dim season As New clsSeasons
            Dim seasons As New ObservableCollection(Of clsSeasonRec)
            Dim goal As New clsGoals
            Dim results As New clsFieldResults
            Dim resultcnt As Integer
            Dim resultfields As New ObservableCollection(Of clsResultFieldsRec)
            Dim stats As New List(Of Integer)
            Dim total As Integer

            '*********************
            ' output the season type
            '*********************
            If seastype IsNot Nothing Then
                ' Each season type gets its own heading and table. Only seasons of this one type
                ' ID are passed to the lookup.
                sbHtmlTable.AppendLine("<br /><br /><h2>" + seastype.Season_Type + "</h2>")
                '*********************
                ' Yes, retrieve all the seasons for the given player and season type
                '*********************
                Dim seasontype As New List(Of Integer)
                seasontype.Add(seastype.Season_Type_ID)
                seasons = season.GetSeasonsForTeamAndPlayerID(myTeam.Team_ID, myPlayer.Player_ID, seasontype)
            Else
                '********************
                ' No, retrieve all the seasons for the given player
                '********************
                seasons = season.GetSeasonsForTeamAndPlayerID(myTeam.Team_ID, myPlayer.Player_ID, Nothing)
            End If

            '*******************
            ' Process all the result fields that are to be tracked
            '*******************
            resultfields = fields.GetResultFields(True, True)

            '****************************
            ' Since the goals field is not part of the result field
            '****************************
            resultfields.Insert(0, GetGoalResultField())

            '****************************
            ' Since the assist field is not part of the result field
            '****************************
            resultfields.Insert(1, GetAssistResultField())

            '**************************
            ' output the table's beginning
            '**************************
            sbHtmlTable.AppendLine("<table border='1'>")
            sbHtmlTable.AppendLine("<tr>")
            sbHtmlTable.AppendLine("<th>Season</th>")

            '************************
            ' output the table headers
            '************************
            For Each f In resultfields
                ' Columns follow resultfields order: Goals, Assists, then the tracked fields. One
                ' zero is added to stats per column, so stats(i) always lines up with column i.
                sbHtmlTable.AppendLine("<th>" + f.Field_Name + "</th>")
                stats.Add(0)
            Next
            sbHtmlTable.AppendLine("</tr>")

            '********************************
            ' Loop thru all seasons and get the results
            '********************************
            For Each s In seasons
                sbHtmlTable.AppendLine("<tr><td>" + s.Season_Name + "</td>")
                ' Reset the column index for each season row so the counts go back to column 0.
                total = 0

                '************
                ' Loop thru fields
                '************
                For Each f In resultfields
                    '************
                    ' Count Returned
                    '************
                    If f.Field_ID = -1 Then
                        ' Field_ID -1 and 0 are kept for the Goals and Assists records built in
                        ' this class; every other ID is counted as a tracked result field.
                        resultcnt = goal.GetGoalCountForSeasonAndPlayer(s.Season_ID, myPlayer.Player_ID)
                    ElseIf f.Field_ID = 0 Then
                        resultcnt = goal.GetAssistCountForSeasonAndPlayer(s.Season_ID, myPlayer.Player_ID)
                    Else
                        resultcnt = results.GetResultCountForSeasonPlayerAndFieldID(myPlayer.Player_ID, s.Season_ID, f.Field_ID)
                    End If
                    ' total is the column index here, not a sum; it picks the running total in
                    ' stats that matches this field's position in resultfields.
                    stats(total) = stats(total) + resultcnt
                    sbHtmlTable.AppendLine("<td>" & resultcnt & "</td>")
                    total += 1
                Next

                '*************
                ' Finish the row
                '*************
                sbHtmlTable.AppendLine("</tr>")
            Next

            '****************************
            ' Output the totals at the end
            '****************************
            sbHtmlTable.AppendLine("<tr><td><strong>Totals</strong></td>")

            ' The totals row is written from stats, so it always has one cell per header column.
            ' With no seasons every total stays 0.
            For total = 0 To stats.Count - 1
                sbHtmlTable.AppendLine("<td><strong>" + stats(total).ToString() + "</strong></td>")
            Next
            sbHtmlTable.AppendLine("</tr>")

            '********************
            ' Finish the table
            '********************
            sbHtmlTable.AppendLine("</table>")

            ' The builder is returned so the caller can write it straight into an open page.
            Return sbHtmlTable

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)

        End Try


    End Function

    ''' <summary>
    ''' Builds the practice section: a summary line of totals and percentage, then one row per
    ''' practice with a coloured attended or missed cell.
    ''' </summary>
    Private Function OutputPracticeRpt(myTeam As clsTeamRec, myPlayer As clsPlayerRec) As StringBuilder
        Try
            Dim season As New clsSeasons
            Dim seasons As New ObservableCollection(Of clsSeasonRec)
            Dim b As New Binding
            Dim sbHtmlTable As New StringBuilder
            Dim seasonids As New List(Of Integer)
            Dim practiceplan As New clsPracticePlan
            Dim practices As New ObservableCollection(Of clsPracticeRec)
            Dim practice As New clsPracticeRec
            Dim playerpractice As New clsPlayerPracticeRec
            Dim playerpractices As New ObservableCollection(Of clsPlayerPracticeRec)
            Dim PracticeCount As Integer = 0
            Dim TotalMissed As Integer = 0
            Dim sPct As String = ""

            '****************************
            ' retrieve all the seasons for the given player
            '****************************
            seasons = season.GetSeasonsForTeamAndPlayerID(myTeam.Team_ID, myPlayer.Player_ID, Nothing)

            '************************
            ' Loop thru all the seasons to get the practices
            '************************
            For Each s In seasons
                '**********************
                ' Get all the practices for the season
                ' True specifies that practices that are set to inactive are not included
                '**********************
                practices = practiceplan.GetPracticesForSeason(s.Season_ID, True)

                '****************************
                ' Loop thru each practice and determine if the player attended it or not
                '****************************
                For Each p In practices
                    playerpractice = New clsPlayerPracticeRec
                    playerpractice.Season_Name = s.Season_Name
                    playerpractice.Practice_Date = p.Practice_Date
                    playerpractice.Short_Description = p.Short_Description
                    '***********************
                    ' Determine if the player attended, pass in the plan id and the playerid
                    '***********************
                    playerpractice.Player_Attended = practiceplan.DidPlayerAttendPractice(p.Practice_Plan_ID, myPlayer.Player_ID)

                    '*****************
                    ' If the player did not attend increment count of practices missed
                    '*****************
                    If playerpractice.Player_Attended = False Then
                        ' Missed and total counts cover every active practice of every season the
                        ' player has with this team.
                        TotalMissed += 1
                    End If

                    '*******************
                    ' Increment total practice count
                    '*******************
                    PracticeCount += 1
                    playerpractices.Add(playerpractice)
                Next
            Next

            ' This query is deferred. It runs in the loop below, after playerpractices is filled,
            ' and lists practices from all seasons newest first. The Season column tells them
            ' apart.
            Dim q = From myList In playerpractices _
                    Select myList _
                    Order By myList.Practice_Date Descending

            '*******************
            ' calculate the attendance percentage
            '*******************
            If PracticeCount <> 0 Then
                ' The format multiplies by 100. For example, 20 practices with 3 missed gives 17 /
                ' 20 = 0.85, shown as "85.00%".
                sPct = Format((PracticeCount - TotalMissed) / PracticeCount, "#0.00%")
            Else
                ' With no practices, 0 / 0 would give NaN, so a fixed text is used instead.
                sPct = "0.0%"
            End If

            '*******************
            ' output the heading
            '*******************
            sbHtmlTable.AppendLine("<br /><br /><h2>Practices</h2>")

            '*******************
            ' output the summary for attendance data
            '*******************
            sbHtmlTable.AppendLine("<strong>Total Practices: " & PracticeCount & "&nbsp;&nbsp;&nbsp;Total Missed: " & TotalMissed & "&nbsp;&nbsp;&nbsp;Attendance Percentage: " + sPct + "</strong><br/>")

            '*******************
            ' output table heading
            '*******************
            sbHtmlTable.AppendLine("<table border='1'>")
            sbHtmlTable.AppendLine("<tr>")
            sbHtmlTable.AppendLine("<th></th><th>Date</th><th>Day</th><th>Practice</th><th>Season</th>")
            sbHtmlTable.AppendLine("</tr>")

            '******************
            ' Loop thru each practice
            '******************
            For Each p In q
                '*********************
                ' Start Row and set class of cell depending on if they attended or not
                '*********************
                sbHtmlTable.AppendLine("<tr>")
                ' The class names must match the .attendedpractice and .missedpractice rules in
                ' AddHtmlStyles. The cell holds only spaces, so its background colour is the whole
                ' marker.
                sbHtmlTable.AppendLine("" & "<td class='" & IIf(p.Player_Attended, "attendedpractice", "missedpractice") & "'>&nbsp;&nbsp;&nbsp;</td>" _
                                    & "<td>" & p.Practice_Date_Str & "</td>" _
                                    & "<td>" & p.Practice_Day & "</td>" _
                                    & "<td>" & p.Short_Description & "</td>" _
                                    & "<td>" & p.Season_Name & "</td>")
                sbHtmlTable.AppendLine("</tr>")
            Next

            '***************
            ' Finish the table
            '***************
            sbHtmlTable.AppendLine("</tr>")
            sbHtmlTable.AppendLine("</table>")

            Return sbHtmlTable

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)

        End Try

    End Function
    ''' <summary>
    ''' Writes the team index page linking to each player file, and returns its file name.
    ''' </summary>
    Public Function OutputIndexFile(myTeam As clsTeamRec, lstIndex As List(Of clsIndexOutput)) As String
        Try
            Dim sFile As String = ""

            '*******************
            ' Create the filename for the index file
            '*******************
            sFile = "teamplayerindex.html"

            ' The index always has the same name, so each run overwrites the previous index in
            ' this directory.
            Dim objWriter As New System.IO.StreamWriter(sOutDir + "\" + sFile)

            '**************
            ' Write the html Head with All the CSS Info
            '**************
            objWriter.WriteLine("<html>")
            objWriter.WriteLine("<head><title>Team Players</title></head>")

            '*******************
            ' Write the CSS info
            '*******************
            objWriter.WriteLine(AddHtmlStyles())

            '****************
            ' Start the html page
            '****************
            objWriter.WriteLine("<body>")
            objWriter.WriteLine("<center>")

            objWriter.WriteLine("<h1>" + myTeam.Team_Name + " Players</h1>")
            objWriter.WriteLine("<table border='1'>")
            objWriter.WriteLine("<tr><th>Player</th></tr>")

            '****************
            ' Loop thru each player
            '****************
            For Each l In lstIndex
                ' HtmlFile is a bare file name, so the link is relative and works while the index
                ' and player pages stay in one directory.
                objWriter.WriteLine("<tr><td><a href='" + l.HtmlFile.Replace("'", "&#39;") + "'>" + l.SeasonName + "</a></td></tr>")
            Next

            objWriter.WriteLine("</table>")
            objWriter.WriteLine("</center>")

            objWriter.WriteLine("</body>")
            objWriter.WriteLine("</html>")

            '******************
            ' Close file
            '******************
            objWriter.Close()

            '*******************
            ' return filename
            '*******************
            Return sFile

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)

        End Try

    End Function
    Private Function GetGoalResultField() As clsResultFieldsRec
        Try
            Dim rec As New clsResultFieldsRec

            ' -1 is the marker the stats loops check to count goals instead of looking up a result
            ' field.
            rec.Field_ID = -1
            rec.Field_Name = "Goals"
            rec.Is_Active = True
            rec.Track_For_Us = True
            rec.Track_For_Them = True

            Return rec

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)

        End Try

    End Function
    Private Function GetAssistResultField() As clsResultFieldsRec
        Try
            Dim rec As New clsResultFieldsRec

            ' 0 is the marker the stats loop checks to count assists. Only OutputStats handles it;
            ' OutputStatsToHtml2 does not insert this field.
            rec.Field_ID = 0
            rec.Field_Name = "Assists"
            rec.Is_Active = True
            rec.Track_For_Us = True
            rec.Track_For_Them = False

            Return rec

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)

        End Try

    End Function
    '******************************************************************
    ' Purpose: Setup the Style sheet to customize the display of 
    '           the html
    '   Inputs: none
    '   Output: complete style information for any data we bring back
    '               in html
    '******************************************************************
    Private Function AddHtmlStyles() As String
        Try
            ' Styles are rebuilt on every page from the current colour fields, so a colour set
            ' between calls affects only the files written after it.
            Dim sStyle As String = "<style type='text/css'>"

            '********************
            ' Set the body style
            ' For the body, set the background color used for the web page
            '********************
            sStyle += "body { background-color:" + GetRGB_ColorVals(BackgroundColor) + "; } "

            '*****************
            ' Set the heading element for first level headers
            '*****************
            sStyle += "h1, h2, h3, h4, h5 { color:" + GetRGB_ColorVals(HeadColor) + "; } "

            '******************
            ' Set the table heading style
            ' For table heading background color, set your header color, font color for the header set the header Text color,
            ' font size for the header you will see that you want that 14 px size,  and you want to set your header font size.
            '******************
            sStyle += "th { background-color:" + GetRGB_ColorVals(HeadColor) + "; color:" + GetRGB_ColorVals(HeadTextColor) + "; font-weight:bold; font-size:14px; font-family:Verdana, Sans-Serif; } "

            '*******************
            ' Set the table cell style
            ' For table cells, the normal background color is used, the font color used for the data should be set to the text color,
            ' font size and font should be set accordingly. You will see that you want it 12 px and you want the font that you chose.
            '*******************
            sStyle += "td { background-color:" + GetRGB_ColorVals(BackgroundColor) + "; color:" + GetRGB_ColorVals(TextColor) + "; font-size:12px; font-family:Verdana, Sans-Serif; } "

            '*******************
            ' Set the attended practice style
            '*******************
            sStyle += ".attendedpractice {border-width: 1px; background-color: lightgreen;}"

            '*******************
            ' Set the missed practice style
            '*******************
            sStyle += ".missedpractice {border-width: 1px; background-color: red;}"

            '***********************
            ' End the style
            '***********************
            sStyle += "</style>"

            Return sStyle

        Catch ex As Exception
            Throw New Exception("clsSeasonToFile.AddHtmlStyles->" + ex.Message, ex)

        End Try

    End Function
    Private Function GetRGB_ColorVals(myColor As Windows.Media.Color) As String
        Try
            ' Color channels are bytes from 0 to 255 and alpha is dropped. For example, the
            ' default blue gives "rgb(0,0,255)".
            Return "rgb(" & myColor.R & "," & myColor.G & "," & myColor.B & ")"
        Catch ex As Exception
            Throw New Exception("clsSeasonToFile.GetRGB_ColorVals->" + ex.Message, ex)

        End Try

    End Function

    '****************************
    ' Properties 
    '****************************
    Public Property Background_Color() As Windows.Media.Color
        Get
            Return BackgroundColor
        End Get
        Set(ByVal value As Windows.Media.Color)
            BackgroundColor = value
        End Set
    End Property
    Public Property Text_Color() As Windows.Media.Color
        Get
            Return TextColor
        End Get
        Set(ByVal value As Windows.Media.Color)
            TextColor = value
        End Set
    End Property
    Public Property Header_Color() As Windows.Media.Color
        Get
            Return HeadColor
        End Get
        Set(ByVal value As Windows.Media.Color)
            HeadColor = value
        End Set
    End Property
    Public Property Header_Text_Color() As Windows.Media.Color
        Get
            Return HeadTextColor
        End Get
        Set(ByVal value As Windows.Media.Color)
            HeadTextColor = value
        End Set
    End Property
    ''' <summary>
    ''' There is no default directory; this must be set before any file is written.
    ''' </summary>
    Public Property Output_Directory() As String
        Get
            Return sOutDir
        End Get
        Set(ByVal value As String)
            sOutDir = value
        End Set
    End Property


End Class
