' Reads and writes season rows, joining Teams for the team name, and returns them as clsSeasonRec
' objects or DataTables. Every public method builds a SQL string by concatenation, runs it through
' the shared clsDataAccess instance, and maps columns with the clsUtilityLib reader helpers,
' passing a fallback value for each column. AddSeason and UpdateSeason also copy a chosen picture
' into the image store, then mark the record Unchanged. DeleteSeason refuses while games or
' practices exist; otherwise it clears the season's schemes, player links and pictures before
' removing the season row. Each method wraps any failure in a new exception whose message is
' prefixed with the class and method name.
Imports System.Reflection
Imports System.Collections.ObjectModel

Public Class clsSeasons
    ''' <summary>
    ''' Created once in the constructor and used by every method to run its SQL.
    ''' </summary>
    Private db As clsDataAccess
    ''' <summary>
    ''' Supplies the where-clause builder, the typed field readers, apostrophe quoting and the
    ''' Null-or-value formatters used to assemble SQL.
    ''' </summary>
    Private util As clsUtilityLib
    Public Sub New()
        Try
            db = New clsDataAccess
            util = New clsUtilityLib
        Catch ex As Exception
            ' Builds messages such as "clsSeasons.New->inner message" and keeps the original as
            ' InnerException, so errors from nested calls read as a chain of Class.Method
            ' prefixes; every method below repeats this pattern.
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns one team's seasons with the team name attached, optionally limited to the given
    ''' season type IDs, and newest Season_ID first unless bSortDescending is False. A team with no
    ''' seasons yields an empty collection, not Nothing.
    ''' </summary>
    Public Function GetSeasonsForTeam(iTeamID As Integer, Optional lstSeasonTypeIDs As List(Of Integer) = Nothing, Optional bSortDescending As Boolean = True) As ObservableCollection(Of clsSeasonRec)
        Dim dr As OleDb.OleDbDataReader = Nothing
        Try
            Dim iSeasons As New ObservableCollection(Of clsSeasonRec)
            Dim strSQL As String
            Dim mySeason As clsSeasonRec
            Dim strWC As String = "" 'WhereClause for Season_Type
            Dim strSort As String = "DESC"
            ' Only -1 is rejected; any other ID, even one with no team behind it, just runs the
            ' query and returns an empty collection.
            If iTeamID = -1 Then Throw New Exception("Programming Error! No Team ID passed in to the method.")
            ' IIf evaluates both branches and returns Object, hence the CStr; passing False gives
            ' ASC, listing the oldest seasons first.
            strSort = CStr(IIf(bSortDescending, "DESC", "ASC"))
            ' The fragment sits directly between the join condition and ORDER BY, so for the
            ' statement to parse it must be empty or begin with a connector such as AND and end
            ' with a space.
            strWC = util.InWhereClauseForList("Season_Type_ID", lstSeasonTypeIDs)

            strSQL = "SELECT Seasons.Season_ID, Seasons.Team_ID, Season_Name, " & _
                "Max_Players_On_Field, Number_Of_Breaks, Team_Name, Season_Picture, " & _
                "Season_Description, Season_Type_ID, Season_Evaluation, Break_Time " & _
                "FROM Seasons, Teams WHERE Seasons.Team_ID = " & iTeamID & " " & _
                "AND Seasons.Team_ID = Teams.Team_ID " & _
                strWC & _
                "ORDER BY Season_ID " & strSort

            dr = db.ExecSQL_DR(strSQL)
            While dr.Read
                mySeason = New clsSeasonRec
                ' The last argument is the fallback: IDs fall back to -1, counts and times to 0,
                ' and text to Nothing.
                mySeason.Season_ID = util.RdrIntField(dr, "Season_ID", -1)
                mySeason.Team_ID = util.RdrIntField(dr, "Team_ID", -1)
                mySeason.Season_Name = util.RdrStrField(dr, "Season_Name", False, Nothing)
                mySeason.Max_Players_On_Field = util.RdrIntField(dr, "Max_Players_On_Field", 0)
                mySeason.Number_Of_Breaks = util.RdrIntField(dr, "Number_Of_Breaks", 0)
                mySeason.Team_Name = util.RdrStrField(dr, "Team_Name", False, Nothing)
                mySeason.Season_Picture = util.RdrStrField(dr, "Season_Picture", False, Nothing)
                mySeason.Season_Description = util.RdrStrField(dr, "Season_Description", False, Nothing)
                mySeason.Season_Type_ID = util.RdrIntField(dr, "Season_Type_ID", 0)
                mySeason.Season_Evaluation = util.RdrStrField(dr, "Season_Evaluation", False, Nothing)
                mySeason.Break_Time = util.RdrIntField(dr, "Break_Time", 0)
                ' Freshly loaded records start as Unchanged, so only later edits change their
                ' state.
                mySeason.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                iSeasons.Add(mySeason)
            End While
            Return iSeasons
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        Finally
            ' Runs on success and on failure, so the reader is closed even when a Read or field
            ' conversion throws partway through.
            If dr IsNot Nothing Then dr.Close()
            dr = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the raw Season_ID/Player_ID link rows for one player, newest season first, as the
    ''' first table the query fills; no join to Seasons or Teams is made.
    ''' </summary>
    Public Function GetSeasonsForPlayerID(iPlayerID As Integer, Optional lstSeasonTypeIDs As List(Of Integer) = Nothing) As DataTable
        Try
            Dim ds As New DataSet
            Dim strSQL As String
            Dim iResults As Integer
            Dim strWC As String = "" 'WhereClause for Season_Type
            strWC = util.InWhereClauseForList("Season_Type_ID", lstSeasonTypeIDs)

            strSQL = "SELECT Season_ID, Player_ID FROM Season_Players" & _
                " WHERE Player_ID = " & iPlayerID & " " & _
                strWC & _
                "ORDER BY Season_ID DESC"
            db.ExecSQL(strSQL, iResults, ds)
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Returns the seasons of one team that a player is linked to, by joining Season_Players to
    ''' Seasons on Season_ID. Team_Name is not selected, so it stays unset on these records, while
    ''' Season_Type is filled from the subquery.
    ''' </summary>
    Public Function GetSeasonsForTeamAndPlayerID(iTeamID As Integer, iPlayerID As Integer, Optional lstSeasonTypeIDs As List(Of Integer) = Nothing) As ObservableCollection(Of clsSeasonRec)
        Dim dr As OleDb.OleDbDataReader = Nothing
        Try
            Dim iSeasons As New ObservableCollection(Of clsSeasonRec)
            Dim strSQL As String
            Dim mySeason As clsSeasonRec
            Dim strWC As String = "" 'WhereClause for Season_Type
            strWC = util.InWhereClauseForList("Season_Type_ID", lstSeasonTypeIDs)

            strSQL = "SELECT sp.Season_ID, sp.Player_ID, s.Team_ID, s.Season_Name, " & _
                "s.Max_Players_On_Field, s.Number_Of_Breaks, " & _
                "s.Season_Picture, s.Season_Description, s.Season_Evaluation," & _
                " s.Season_Type_ID, s.Break_Time, (SELECT Season_Type FROM Season_Types WHERE Season_Type_ID = s.Season_Type_ID) AS Season_Type FROM Season_Players sp, seasons s WHERE " & _
                "s.Team_ID = " & iTeamID & " AND " & _
                "sp.Player_ID = " & iPlayerID & " " & _
                "AND s.Season_ID = sp.Season_ID " & _
                strWC & _
                "ORDER BY sp.Season_ID DESC"

            dr = db.ExecSQL_DR(strSQL)
            While dr.Read
                mySeason = New clsSeasonRec
                mySeason.Season_ID = util.RdrIntField(dr, "Season_ID", -1)
                mySeason.Team_ID = util.RdrIntField(dr, "Team_ID", -1)
                mySeason.Season_Name = util.RdrStrField(dr, "Season_Name", False, Nothing)
                mySeason.Max_Players_On_Field = util.RdrIntField(dr, "Max_Players_On_Field", 0)
                mySeason.Number_Of_Breaks = util.RdrIntField(dr, "Number_Of_Breaks", 0)
                mySeason.Season_Picture = util.RdrStrField(dr, "Season_Picture", False, Nothing)
                mySeason.Season_Description = util.RdrStrField(dr, "Season_Description", False, Nothing)
                mySeason.Season_Evaluation = util.RdrStrField(dr, "Season_Evaluation", False, Nothing)
                mySeason.Season_Type_ID = util.RdrStrField(dr, "Season_Type_ID", False, Nothing)
                mySeason.Season_Type = util.RdrStrField(dr, "Season_Type", False, Nothing)
                mySeason.Break_Time = util.RdrStrField(dr, "Break_Time", False, Nothing)
                iSeasons.Add(mySeason)
            End While
            Return iSeasons
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        Finally
            If dr IsNot Nothing Then dr.Close()
            dr = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads a single season by ID. If no row matches, the new clsSeasonRec is returned with only
    ''' its constructor values, so callers must check its fields rather than test for Nothing.
    ''' Missing IDs fall back to 0 here, unlike the -1 used by the reader-based methods.
    ''' </summary>
    Public Function GetSeasonForSeasonID(iSeasonID As Integer) As clsSeasonRec
        Try
            Dim ds As New DataSet
            Dim strSQL As String
            Dim iResults As Integer
            Dim mySeason As New clsSeasonRec
            strSQL = "SELECT Seasons.Season_ID, Seasons.Team_ID, Seasons.Season_Name, " & _
                "Seasons.Max_Players_On_Field, Seasons.Number_Of_Breaks, Seasons.Season_Picture, " & _
                "Teams.Team_Name, Season_Description, Season_Type_ID, " & _
                "Seasons.Season_Evaluation, Seasons.Break_Time " & _
                "FROM Seasons, Teams WHERE Season_ID = " & iSeasonID & _
                " AND Teams.Team_ID = Seasons.Team_ID"

            db.ExecSQL(strSQL, iResults, ds)
            ' Only row 0 is read; any further rows the join returns are ignored.
            If ds.Tables(0).Rows.Count > 0 Then
                mySeason.Season_ID = util.DsIntField(ds.Tables(0), 0, "Season_ID", 0)
                mySeason.Team_ID = util.DsIntField(ds.Tables(0), 0, "Team_ID", 0)
                mySeason.Team_Name = util.DsStrField(ds.Tables(0), 0, "Team_Name", False, Nothing)
                mySeason.Season_Name = util.DsStrField(ds.Tables(0), 0, "Season_Name", False, Nothing)
                mySeason.Max_Players_On_Field = util.DsIntField(ds.Tables(0), 0, "Max_Players_On_Field", 0)
                mySeason.Number_Of_Breaks = util.DsIntField(ds.Tables(0), 0, "Number_Of_Breaks", 0)
                mySeason.Season_Picture = util.DsStrField(ds.Tables(0), 0, "Season_Picture", False, Nothing)
                mySeason.Season_Description = util.DsStrField(ds.Tables(0), 0, "Season_Description", False, Nothing)
                mySeason.Season_Type_ID = util.DsIntField(ds.Tables(0), 0, "Season_Type_ID", 0)
                mySeason.Season_Evaluation = util.DsStrField(ds.Tables(0), 0, "Season_Evaluation", False, Nothing)
                mySeason.Break_Time = util.DsIntField(ds.Tables(0), 0, "Break_Time", 0)
                mySeason.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            End If
            Return mySeason
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Inserts the record, copies its picture when a source path is given, then writes the new
    ''' Season_ID back onto the same object. The Boolean result reflects only whether the INSERT
    ''' affected rows.
    ''' </summary>
    Public Function AddSeason(mySeason As clsSeasonRec, sSourcePic As String) As Boolean

        Try
            Dim iResults As Integer
            Dim strSQL As String
            Dim strwc As String = ""

            ' In Visual Basic, Nothing compares equal to "", so a name left as Nothing is rejected
            ' here as well.
            If mySeason.Season_Name = "" Then Throw New Exception("Programming Error! Season Name not passed in to method.")

            ' The required name is always quoted after doubling apostrophes; the optional columns
            ' go through StrOrNull and NumberOrNull.
            strSQL = "INSERT INTO Seasons (Team_ID, Season_Name, " & _
                    "Max_Players_On_Field, Number_Of_Breaks, " & _
                    "Season_Description, Season_Picture, Season_Type_ID, " & _
                    "Season_Evaluation, Break_Time) " & _
                    "VALUES (" & mySeason.Team_ID & ", " & _
                    "'" & util.AddApostrophe(mySeason.Season_Name) & "', " & _
                    mySeason.Max_Players_On_Field & ", " & _
                    mySeason.Number_Of_Breaks & ", " & _
                    util.StrOrNull(mySeason.Season_Description, True, True) & ", " & _
                    util.StrOrNull(mySeason.Season_Picture, True, True) & ", " & _
                    util.NumberOrNull(mySeason.Season_Type_ID) & ", " & _
                    util.StrOrNull(mySeason.Season_Evaluation, True, True) & ", " & _
                    util.NumberOrNull(mySeason.Break_Time) & ")"
            db.ExecSQL(strSQL, iResults)

            ' A failed picture copy is swallowed, so the inserted row still gets its ID.
            If sSourcePic <> "" Then
                Try
                    ' The destination is the image store plus Season_Picture, so Season_Picture
                    ' must hold the file name relative to that store; True overwrites an existing
                    ' file of the same name.
                    My.Computer.FileSystem.CopyFile(sSourcePic, util.ImageStore & mySeason.Season_Picture, True)
                Catch pex As Exception
                    pex = Nothing
                End Try
            End If

            ' The highest Season_ID is taken as the ID of the row just inserted, and is returned
            ' as a string through strwc.
            strSQL = "SELECT MAX(Season_ID) FROM Seasons"
            db.ExecScalarSQL(strSQL, strwc)

            ' CInt raises an error if strwc is still empty, and the outer Catch then wraps that
            ' error.
            mySeason.Season_ID = CInt(strwc)
            mySeason.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            mySeason.RowHeaderPropChange()

            ' iResults is the affected-row count that ExecSQL returns by reference.
            Return iResults > 0
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try

    End Function

    ''' <summary>
    ''' Writes every editable column of the row whose Season_ID matches, so the record must carry
    ''' the full current values, not just the changed ones. Returns False when no row matched, for
    ''' example when Season_ID was never set.
    ''' </summary>
    Public Function UpdateSeason(mySeason As clsSeasonRec, sSourcePic As String) As Boolean

        Try
            Dim iResults As Integer
            Dim strSQL As String

            strSQL = "UPDATE Seasons SET Season_Name = '" & util.AddApostrophe(mySeason.Season_Name) & "', " & _
                        "Team_ID = " & mySeason.Team_ID & ", " & _
                        "Max_Players_On_Field = " & mySeason.Max_Players_On_Field & ", " & _
                        "Number_Of_Breaks = " & mySeason.Number_Of_Breaks & ", " & _
                        "Season_Description = " & util.StrOrNull(mySeason.Season_Description, True, True) & ", " & _
                        "Season_Picture = " & util.StrOrNull(mySeason.Season_Picture, True, True) & ", " & _
                        "Season_Type_ID = " & util.NumberOrNull(mySeason.Season_Type_ID) & ", " & _
                        "Season_Evaluation = " & util.StrOrNull(mySeason.Season_Evaluation, True, True) & ", " & _
                        "Break_Time = " & util.NumberOrNull(mySeason.Break_Time) & " " & _
                        "WHERE Season_ID = " & mySeason.Season_ID

            db.ExecSQL(strSQL, iResults)
            ' As in AddSeason, a failed picture copy is swallowed here. The database update has
            ' already run and stands either way.
            If sSourcePic <> "" Then
                Try
                    My.Computer.FileSystem.CopyFile(sSourcePic, util.ImageStore & mySeason.Season_Picture, True)
                Catch pex As Exception
                    pex = Nothing  'probably source and target locs are the same
                End Try
            End If
            ' The record is reset to Unchanged even when the UPDATE matched no row.
            mySeason.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            mySeason.RowHeaderPropChange()
            Return iResults > 0
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try

    End Function

    ''' <summary>
    ''' Deletes in dependency order: it first refuses if any game or practice exists, then deletes
    ''' schemes one by one, unlinks each player, removes Season_Pictures rows and finally the
    ''' Seasons row. sMsg is set on both the refusal and the final outcome, but not when an
    ''' exception is thrown.
    ''' </summary>
    Public Function DeleteSeason(mySeason As clsSeasonRec, ByRef sMsg As String) As Boolean

        Try
            Dim myGames As New clsGames
            Dim myPracticePlan As New clsPracticePlan
            Dim mySchemes As New clsSchemes
            Dim myplayers As New clsPlayers
            Dim lstSchemes As New ObservableCollection(Of clsSchemeRec)
            Dim lstPlayers As New ObservableCollection(Of clsPlayerRec)
            ' The counts come from loading the full collections; only whether either count is
            ' above zero matters.
            Dim iCountOfGames As Integer = myGames.GetGamesForSeason(mySeason.Season_ID).Count
            Dim iCountOfPractices As Integer = myPracticePlan.GetPracticesForSeason(mySeason.Season_ID, False).Count

            If iCountOfGames > 0 Or iCountOfPractices > 0 Then
                sMsg = "Can't delete Season! Must delete all games and practices for season first."
                Return False
            Else
                'get all schemes
                lstSchemes = mySchemes.GetSchemesForSeason(mySeason.Season_ID)
                ' Each scheme is removed through clsSchemes.DeleteScheme, so whatever cleanup that
                ' method performs runs for each scheme in turn.
                For Each mySchemeRec In lstSchemes
                    mySchemes.DeleteScheme(mySchemeRec.Scheme_ID)
                Next

                'remove all players from season
                lstPlayers = myplayers.GetPlayersForSeasonID(mySeason.Season_ID, False)
                For Each myPlayerRec In lstPlayers
                    myplayers.RemovePlayerFromSeason(mySeason.Season_ID, myPlayerRec.Player_ID)
                Next

                'Delete any season pictures associated with season
                Dim strSQL As String
                Dim iResults As Integer = 0
                strSQL = "DELETE FROM Season_Pictures WHERE Season_ID = " & mySeason.Season_ID
                ' iResults is overwritten by the next statement, so only the Seasons delete
                ' decides the result; for example, three picture rows removed but no season row
                ' gives "Season not Deleted." and False.
                db.ExecSQL(strSQL, iResults)
                strSQL = "DELETE FROM Seasons WHERE Season_ID = " & mySeason.Season_ID
                db.ExecSQL(strSQL, iResults)
                sMsg = IIf(iResults > 0, "Season Deleted!", "Season not Deleted.")
                Return iResults > 0
            End If

        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try

    End Function

    ''' <summary>
    ''' Creates a new season under iTeamID with the given name and description, copying only the
    ''' player count, break count, season type and break time from the source. The picture,
    ''' evaluation, games and players are not copied. Returns the new Season_ID, or -1 when the
    ''' INSERT affects no rows.
    ''' </summary>
    Public Function CopySeason(iTeamID As Integer, iSeasonID As Integer, sNewSeasonName As String, sNewSeasonDesc As String) As Integer

        Try
            Dim ds As New DataSet
            Dim myreturn As String = "-1"

            'First, get stuff from seasons table (to fill in)
            Dim iResults As Integer
            Dim strSQL As String = "SELECT Max_Players_On_Field, Number_Of_Breaks, Season_Type_ID, " & _
                                        "Break_Time FROM Seasons WHERE Season_ID = " & iSeasonID
            db.ExecSQL(strSQL, iResults, ds)

            ' If the source season is not found these stay -1; the two counts are inserted as -1,
            ' while the type and break time go through NumberOrNull.
            Dim iMaxPlayers As Integer = -1
            Dim iNumOfBreaks As Integer = -1
            Dim iSeasonTypeID As Integer = -1
            Dim iBreakTime As Integer = -1

            If iResults > 0 Then
                iMaxPlayers = util.DsIntField(ds.Tables(0), 0, "Max_Players_On_Field", 0)
                iNumOfBreaks = util.DsIntField(ds.Tables(0), 0, "Number_Of_Breaks", 0)
                iSeasonTypeID = util.DsIntField(ds.Tables(0), 0, "Season_Type_ID", 0)
                iBreakTime = util.DsIntField(ds.Tables(0), 0, "Break_Time", 0)
            End If

            'Start inserting

            'Copy Seasons
            strSQL = "INSERT INTO Seasons (Team_ID, Season_Name, " & _
                        "Max_Players_On_Field, Number_Of_Breaks, " & _
                        "Season_Description, Season_Type_ID, Break_Time) " & _
                        "VALUES (" & iTeamID & ", " & _
                        "'" & util.AddApostrophe(sNewSeasonName) & "', " & _
                        iMaxPlayers & ", " & _
                        iNumOfBreaks & ", " & _
                        util.StrOrNull(sNewSeasonDesc, True, True) & ", " & _
                        util.NumberOrNull(iSeasonTypeID) & ", " & _
                        util.NumberOrNull(iBreakTime) & ")"
            db.ExecSQL(strSQL, iResults)

            ' The new ID is looked up only after a successful insert; otherwise myreturn keeps
            ' "-1" and CInt turns it into -1.
            If iResults > 0 Then
                strSQL = "SELECT MAX(Season_ID) FROM Seasons"
                db.ExecScalarSQL(strSQL, myreturn)
            End If

            Return CInt(myreturn)

        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try

    End Function

    ''' <summary>
    ''' Adds to the caller's list the distinct years of the earliest and latest game date and of the
    ''' earliest and latest practice date. Only these end years are added, not the years between
    ''' them: games in 2018 and 2021 add 2021 and 2018 but not 2019 or 2020. The list is not cleared
    ''' first, so years already in it are kept and are not added again.
    ''' </summary>
    Public Sub GetYearsForSeason(iSeasonID As Integer, lstYears As ArrayList)
        Try
            Dim ds As New DataSet
            Dim strSQL As String
            Dim iResults As Integer
            Dim dtMinDate, dtMaxDate As Nullable(Of DateTime)
            dtMinDate = Nothing
            dtMaxDate = Nothing
            Dim iMinyear, iMaxYear As Integer
            iMinyear = -1
            iMaxYear = -1

            strSQL = "SELECT MIN(Game_Date) AS MinDate, MAX(Game_Date) AS MaxDate FROM Games" & _
                        " WHERE Season_ID = " & iSeasonID

            db.ExecSQL(strSQL, iResults, ds)
            ' An aggregate query without GROUP BY returns one row even when the season has no
            ' games; MIN and MAX are then Null, and the HasValue checks skip them.
            If iResults > 0 Then
                dtMinDate = util.DsDtField(ds.Tables(0), 0, "MinDate")
                dtMaxDate = util.DsDtField(ds.Tables(0), 0, "MaxDate")
                If dtMaxDate.HasValue Then
                    iMaxYear = dtMaxDate.Value.Year
                    ' Years are added in the order max game, min game, min practice, max practice:
                    ' games in 2019–2020 and practices in 2020–2021 give 2020, 2019, 2021.
                    AddYearToList(iMaxYear, lstYears)
                End If
                If dtMinDate.HasValue Then
                    iMinyear = dtMinDate.Value.Year
                    AddYearToList(iMinyear, lstYears)
                End If
            End If

            strSQL = "SELECT MIN(Practice_Date) AS MinDate, Max(Practice_Date) AS MaxDate FROM Practice_Plans" & _
                        " WHERE Season_ID = " & iSeasonID

            db.ExecSQL(strSQL, iResults, ds)
            If iResults > 0 Then
                dtMinDate = util.DsDtField(ds.Tables(0), 0, "MinDate")
                dtMaxDate = util.DsDtField(ds.Tables(0), 0, "MaxDate")
                If dtMinDate.HasValue Then
                    iMinyear = dtMinDate.Value.Year
                    AddYearToList(iMinyear, lstYears)
                End If
                If dtMaxDate.HasValue Then
                    iMaxYear = dtMaxDate.Value.Year
                    AddYearToList(iMaxYear, lstYears)
                End If
            End If

        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Appends iYear only if no existing element equals it, so the list stays free of duplicates
    ''' and keeps its insertion order rather than being sorted.
    ''' </summary>
    Private Sub AddYearToList(iYear As Integer, lstYears As ArrayList)
        Try
            ' The ArrayList is cast to Object, so the equality test compares the boxed values at
            ' run time; a stored 2020 matches an incoming 2020.
            Dim results = From years In lstYears.Cast(Of Object)() _
                            Where years = iYear _
                                Select years
            If results.Count = 0 Then lstYears.Add(iYear)
        Catch ex As Exception
            Throw New Exception(MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub
End Class
