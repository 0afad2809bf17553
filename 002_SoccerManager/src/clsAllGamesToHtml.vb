' Writes one HTML page, AllGames.html, listing every game a team has played, first across all its
' seasons and then once per season type. OutputAllGames gathers the games season by season and
' wraps each game in an all-games record tagged with its season name. It hands each group to
' OutputGames, which returns the totals, the streaks and a results table for that group. Streak
' counts live in class fields that GetStreak updates game by game, so ResetStreaks must run before
' each group. The page colours come from four colour properties, and Output_Directory must be set
' before any output is written.
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Windows.Data
Imports System.Windows.Media


''' <summary>
''' Builds a team's all-games HTML report; set the colour properties and Output_Directory before
''' calling OutputAllGames, because both are read while the file is written.
''' </summary>
Public Class clsAllGamesToHtml
    Private BackgroundColor As Color
    Private TextColor As Color
    Private HeadColor As Color
    Private HeadTextColor As Color
    Private util As clsUtilityLib
    Private sOutDir As String
    Private games As clsGames
    Private bWindowLoaded As Boolean = False
    ''' <summary>
    ''' Running and longest streak counters shared by OutputGames and GetStreak; they hold the state
    ''' of the group being processed and are cleared by ResetStreaks.
    ''' </summary>
    Private iWonStreak As Integer = 0
    Private iLostStreak As Integer = 0
    Private iLongestWonStreak As Integer = 0
    Private iLongestLostStreak As Integer = 0
    Private iUnbeatenStreak As Integer = 0
    Private iLongestUnbeatenStreak As Integer = 0
    Private Enum WonLostType
        Won
        Lost
        Tied
    End Enum
    ''' <summary>
    ''' Holds the combined records of the current group; OutputAllGames replaces it with a new
    ''' collection before each group so earlier games do not carry over.
    ''' </summary>
    Private lstGameRecs As New ObservableCollection(Of clsAllGamesRec)
    Private fields As clsResultFields
    Private lstSeasonTypes As ObservableCollection(Of clsSeasonTypeRec)
    Private seasontype As clsSeasonType

    ''' <summary>
    ''' Initilaizes new instance.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Default page colours are a white background, black text, a blue header and white header
        ' text; the properties can override them before output.
        Try
            games = New clsGames
            seasontype = New clsSeasonType
            BackgroundColor = Brushes.White.Color
            TextColor = Brushes.Black.Color
            HeadColor = Brushes.Blue.Color
            HeadTextColor = Brushes.White.Color
        Catch ex As Exception
            Throw New Exception("clsSeasonToFile.New->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gets all games for all seasons for the team and outputs http file.
    ''' </summary>
    ''' <param name="myTeam"></param>
    ''' <remarks></remarks>
    Public Function OutputAllGames(ByVal myTeam As clsTeamRec) As String
        ' Returns only the file name, not the full path, so a caller that needs the location must
        ' join it with Output_Directory.
        Dim seasons As New clsSeasons
        Dim season As New ObservableCollection(Of clsSeasonRec)
        Dim bind As New Binding
        Dim lstSeasOpts As New List(Of Integer)
        Dim lstGames As New ObservableCollection(Of clsGameRec)
        Dim onegame As New clsAllGamesRec
        Dim oldplayedgame As New clsGameRec
        Dim sFile As String = ""
        Dim sw As StreamWriter = Nothing
        Dim sb As New Text.StringBuilder

        Try
            sFile = "AllGames.html"
            ' The file is created in the folder held by Output_Directory, and any existing
            ' AllGames.html there is overwritten.
            sw = New StreamWriter(sOutDir & "\" & sFile)
            sw.WriteLine("<html>")
            sw.WriteLine("<head><title>All Games</title></head>")
            ' The style block must come before the body because the result classes it defines are
            ' used by the table cells OutputGames writes.
            sw.WriteLine(AddHtmlStyles)
            sw.WriteLine("<body>")
            sw.WriteLine("<center>")

            ' Cleared so records from an earlier call or an earlier group are not counted again.
            lstGameRecs = New ObservableCollection(Of clsAllGamesRec)

            'gets season types for team
            lstSeasonTypes = seasontype.GetSeasonTypesForTeam(myTeam.Team_ID)

            'gets seasons for team, with no season types
            season = seasons.GetSeasonsForTeam(myTeam.Team_ID, Nothing, False)

            sw.WriteLine("<h1>All Games</h1>")
            'gets all games for each season for team
            For Each seas As clsSeasonRec In season
                ' Every game of every season goes into one list, so the first block's totals and
                ' streaks run across season boundaries in date order.
                lstGames = games.GetGamesForSeason(seas.Season_ID)
                For Each oldplayedgame In lstGames
                    ' A new record is made for each game so every entry keeps the name of the
                    ' season it was fetched under; that name is used for the Season column and for
                    ' the link target.
                    onegame = New clsAllGamesRec
                    onegame.Season_Name = seas.Season_Name
                    onegame.Copy(oldplayedgame)
                    lstGameRecs.Add(onegame)
                Next
            Next
            ' The first block covers all seasons; the loop below repeats the same output for each
            ' season type the team has.
            sb = OutputGames(lstGameRecs)
            sw.Write(sb.ToString)

            For Each season_type As clsSeasonTypeRec In lstSeasonTypes
                ' The streak counters are cleared before each season type so one type's streaks
                ' cannot carry into the next.
                ResetStreaks()

                lstGameRecs = New ObservableCollection(Of clsAllGamesRec)
                lstSeasOpts.Clear()
                ' A one-element list limits GetSeasonsForTeam to seasons of this single season
                ' type.
                lstSeasOpts.Add(season_type.Season_Type_ID)
                season = seasons.GetSeasonsForTeam(myTeam.Team_ID, lstSeasOpts, False)

                sw.WriteLine("<br /><h2>" & season_type.Season_Type & "</h2>")
                For Each seas As clsSeasonRec In season
                    lstGames = games.GetGamesForSeason(seas.Season_ID)
                    For Each oldplayedgame In lstGames
                        onegame = New clsAllGamesRec
                        onegame.Season_Name = seas.Season_Name
                        onegame.Copy(oldplayedgame)
                        lstGameRecs.Add(onegame)
                    Next
                Next
                sb = OutputGames(lstGameRecs)
                sw.Write(sb.ToString)
            Next

            sw.WriteLine("</center>")
            sw.WriteLine("</body>")
            sw.WriteLine("</html>")
            ' Closing the writer flushes the page to disk; the file is not complete until this
            ' runs.
            sw.Close()

            Return sFile
        Catch ex As Exception
            ' The writer is closed before rethrowing so the file handle is released, and the error
            ' is wrapped with this method's name.
            If sw IsNot Nothing Then sw.Close()
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Builds all the game information into string.
    ''' </summary>
    ''' <param name="lstGameRecs"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function OutputGames(ByVal lstGameRecs As ObservableCollection(Of clsAllGamesRec)) As Text.StringBuilder
        ' Makes two passes over the same records: an ascending pass that counts results and
        ' streaks, then a descending pass that writes the table with the newest game first.
        Try
            Dim totgames As Integer = 0, wongames As Integer = 0, lostgames As Integer = 0, tiegames As Integer = 0
            Dim bind As New Binding
            Dim sb As New Text.StringBuilder
            Dim sStreakText As String
            Dim sBackGround As String = ""

            ' Streaks are class fields, so they must start from zero for each group or the
            ' previous group's counts would leak in.
            ResetStreaks()


            ' Streaks depend on play order, so games are walked oldest first, with Game_Number
            ' breaking ties between games on the same date.
            For Each game As clsAllGamesRec In From myList In lstGameRecs Order By myList.Game_Date, myList.Game_Number

                ' The result comes from comparing goals alone, so equal scores, including 0-0,
                ' count as ties.
                If game.Our_Goals > game.Their_Goals Then '--Won Game
                    wongames += 1
                    GetStreak(WonLostType.Won)
                ElseIf game.Our_Goals < game.Their_Goals Then '--Lost Game
                    lostgames += 1
                    GetStreak(WonLostType.Lost)
                Else '--Tied Game
                    tiegames += 1
                    GetStreak(WonLostType.Tied)
                End If

                totgames += 1
            Next
            sb.AppendLine("<strong>Total Games: " & totgames & "&nbsp;&nbsp;&nbsp;Won: " & wongames & "&nbsp;&nbsp;&nbsp;Lost: " & lostgames & "&nbsp;&nbsp;&nbsp;Tied: " & tiegames & "</strong><br/>")

            '--get longest streaks
            iLongestUnbeatenStreak = IIf(iUnbeatenStreak > iLongestUnbeatenStreak, iUnbeatenStreak, iLongestUnbeatenStreak)
            ' GetStreak records a longest value only when a streak ends, so the streak still
            ' running after the last game is compared here; for three straight wins, longest won
            ' becomes 3 only through this step.
            iLongestWonStreak = IIf(iWonStreak > iLongestWonStreak, iWonStreak, iLongestWonStreak)
            iLongestLostStreak = IIf(iLostStreak > iLongestLostStreak, iLostStreak, iLongestLostStreak)

            ' Picks the current streak to show. For W, T, W the won streak is 1 and unbeaten is 3,
            ' so the text is "Unbeaten 3 Games". For W, W both are 2, so the text is "Won 2
            ' Games". For L, L it is "Lost 2 Games". An empty group falls through to "No Streak".
            If iUnbeatenStreak > iWonStreak Then
                sStreakText = "Unbeaten " & iUnbeatenStreak & " Games"
            ElseIf iLostStreak <> 0 Then
                sStreakText = "Lost " & iLostStreak & " Games"
            ElseIf iWonStreak <> 0 Then
                sStreakText = "Won " & iWonStreak & " Games"
            Else
                sStreakText = "No Streak"
            End If
            '--set longest streaks
            sb.AppendLine("<strong>Longest Unbeaten Streak: " & iLongestUnbeatenStreak & "<br />" & _
                          "Longest Winning Streak: " & iLongestWonStreak & "<br />" & _
                          "Longest Losing Streak: " & iLongestLostStreak & "<br />" & _
                          "Current Streak: " & sStreakText & "</strong><br/>")

            '--Output Table containing game information
            sb.AppendLine("<table border='1'>")
            sb.AppendLine("<tr>")
            sb.AppendLine("<th></th><th>Game</th><th>Date</th><th>Opponent</th><th>Us</th><th>Them</th><th>Season</th>")
            sb.AppendLine("</tr>")

            For Each game In From myList In lstGameRecs Order By myList.Game_Date Descending, myList.Game_Number Descending
                sb.AppendLine("<tr>")

                ' The class names chosen here must match the .wongame, .lostgame and .tiedgame
                ' rules in AddHtmlStyles, which set the colour of the first cell of the row.
                If game.Our_Goals > game.Their_Goals Then
                    sBackGround = "wongame"
                ElseIf game.Their_Goals > game.Our_Goals Then
                    sBackGround = "lostgame"
                Else
                    sBackGround = "tiedgame"
                End If

                ' The opponent links to the season page named after Season_Name with spaces turned
                ' into underscores and apostrophes dropped, at the anchor given by Game_ID. For
                ' example, season "Spring League" and game 42 give "Spring_League.html#42".
                sb.AppendLine("<td class='" & sBackGround & "'>&nbsp;&nbsp;&nbsp;</td><td>" & game.Game_Number & "</td><td>" & game.GameDateStr & "</td><td><a href='" & game.Season_Name.Replace(" ", "_").Replace("'", "") & ".html#" & game.Game_ID & "'>" & game.Played_Against & "</td><td>" & game.Our_Goals & "</td><td>" & game.Their_Goals & "</td><td>" & game.Season_Name & "</td>")
                sb.AppendLine("</tr>")
            Next
            sb.AppendLine("</tr>")
            sb.AppendLine("</table>")

            Return sb
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Updates the streak counters for one game. A win extends the won and unbeaten streaks. A tie
    ''' extends only the unbeaten streak. A loss extends the lost streak. Any streak that is broken
    ''' is first compared with its longest value and then set to zero. For example, W, W, L leaves
    ''' longest won at 2, longest unbeaten at 2 and lost at 1.
    ''' </summary>
    Private Sub GetStreak(ByVal myWonLost As WonLostType)
        Try
            Select Case myWonLost
                Case WonLostType.Won
                    iWonStreak += 1
                    iUnbeatenStreak += 1
                    ' A win ends a losing streak; a tie needs the same check for both won and lost
                    ' streaks.
                    If iLostStreak <> 0 Then
                        If iLostStreak > iLongestLostStreak Then iLongestLostStreak = iLostStreak
                        iLostStreak = 0
                    End If
                Case WonLostType.Tied
                    iUnbeatenStreak += 1
                    If iWonStreak <> 0 Then
                        If iWonStreak > iLongestWonStreak Then iLongestWonStreak = iWonStreak
                        iWonStreak = 0
                    End If
                    If iLostStreak <> 0 Then
                        If iLostStreak > iLongestLostStreak Then iLongestLostStreak = iLostStreak
                        iLostStreak = 0
                    End If
                Case WonLostType.Lost
                    iLostStreak += 1
                    If iWonStreak <> 0 Then
                        If iWonStreak > iLongestWonStreak Then iLongestWonStreak = iWonStreak
                        iWonStreak = 0
                    End If
                    ' A loss is the only result that ends the unbeaten streak, because ties keep
                    ' it going.
                    If iUnbeatenStreak <> 0 Then
                        If iUnbeatenStreak > iLongestUnbeatenStreak Then iLongestUnbeatenStreak = iUnbeatenStreak
                        iUnbeatenStreak = 0
                    End If
            End Select
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the running and the longest counters, so the longest values describe only the group
    ''' processed next.
    ''' </summary>
    Private Sub ResetStreaks()
        Try
            iWonStreak = 0
            iLostStreak = 0
            iLongestWonStreak = 0
            iLongestLostStreak = 0
            iUnbeatenStreak = 0
            iLongestUnbeatenStreak = 0
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Adds html styles to html page.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AddHtmlStyles() As String
        ' Builds an inline CSS block from the four colour fields, so colour changes made through
        ' the properties appear in the next page written.
        Try
            Dim sStyle As String = "<style type='text/css'>"

            '--Body style
            sStyle &= "body { background-color:" & GetRGB_ColorVals(BackgroundColor) & "; } "

            '--Header style
            sStyle &= "h1, h2, h3, h4, h5 { color:" & GetRGB_ColorVals(HeadColor) & "; } "

            '--Table Style
            sStyle &= "th { background-color:" & GetRGB_ColorVals(HeadColor) & "; " & _
                                    "color:" & GetRGB_ColorVals(HeadTextColor) & "; " & _
                                    "font-weight:bold; " & _
                                    "font-size:14px; " & _
                                    "font-family:Verdana, Sans-Serif; " & _
                                "} "

            '--Table Data style
            sStyle &= "td { background-color:" & GetRGB_ColorVals(BackgroundColor) & "; " & _
                                    "color:" & GetRGB_ColorVals(TextColor) & "; " & _
                                    "font-size:12px; " & _
                                    "font-family:Verdana, Sans-Serif; " & _
                                "} "

            '--Game result styles
            sStyle &= ".wongame {border-width: 1px; background-color: lightgreen;}"
            ' A class selector outranks the td element rule in CSS, so these backgrounds replace
            ' the default cell background on the result cells.
            sStyle &= ".lostgame {border-width: 1px; background-color: red;}"
            sStyle &= ".tiedgame {border-width: 1px; background-color: white;}"

            sStyle &= "</style>"
            Return sStyle
        Catch ex As Exception
            Throw New Exception("clsSeasonToFile.AddHtmlStyles->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Gets RGB color string from passed color value.
    ''' </summary>
    ''' <param name="myColor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetRGB_ColorVals(ByVal myColor As Color) As String
        Try
            ' Colour channels are bytes from 0 to 255; for example, the default blue header gives
            ' "rgb(0,0,255)".
            Return "rgb(" & myColor.R & "," & myColor.G & "," & myColor.B & ")"
        Catch ex As Exception
            Throw New Exception("clsSeasonToFile.GetRGB_ColorVals->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Used for the page body and for ordinary table cells.
    ''' </summary>
    Public Property Background_Color() As Color
        Get
            Return Me.BackgroundColor
        End Get
        Set(ByVal value As Color)
            BackgroundColor = value
        End Set
    End Property

    Public Property Text_Color() As Color
        Get
            Return Me.TextColor
        End Get
        Set(ByVal value As Color)
            TextColor = value
        End Set
    End Property
    ''' <summary>
    ''' Used for heading text and for table header backgrounds.
    ''' </summary>
    Public Property Header_Color() As Color
        Get
            Return Me.HeadColor
        End Get
        Set(ByVal value As Color)
            HeadColor = value
        End Set
    End Property
    Public Property Header_Text_Color() As Color
        Get
            Return Me.HeadTextColor
        End Get
        Set(ByVal value As Color)
            HeadTextColor = value
        End Set
    End Property


    ''' <summary>
    ''' The folder where AllGames.html is written; it is joined to the file name with a backslash,
    ''' so it should not end with one.
    ''' </summary>
    Public Property Output_Directory() As String
        Get
            Return Me.sOutDir
        End Get
        Set(ByVal value As String)
            sOutDir = value
        End Set
    End Property

End Class
