''' <summary>
''' Reads and writes player data through string-built SQL against a Players table, a Season_Players
''' link table and a Seasons table, using the db and util helpers created in the constructor. Reads
''' come back as clsPlayerRec or clsPlayerEval objects, either streamed from a data reader into an
''' ObservableCollection or taken from row 0 of a DataSet. Loaded records are marked Unchanged, and
''' AddPlayer and UpdatePlayer reset that state after a write that affects at least one row. Every
''' method rethrows failures as a new Exception whose message starts with the class and method name,
''' keeping the original as the inner exception.
''' </summary>
Public Class clsPlayers
    ''' <summary>
    ''' Runs every SQL statement in the class; created once in the constructor and shared by all
    ''' methods.
    ''' </summary>
    Dim db As clsDataAccess
    ''' <summary>
    ''' Supplies field readers and SQL value formatting (apostrophe escaping and boolean, date,
    ''' number and NULL literals) for every query built here.
    ''' </summary>
    Dim util As clsUtilityLib

    ''' <summary>
    ''' Both helpers must exist before any other method runs, because none of them checks for
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        Try
            db = New clsDataAccess()
            util = New clsUtilityLib()
        Catch ex As Exception
            ' The prefix is the declaring type plus the method name, so a constructor failure
            ' reads "clsPlayers..ctor->" followed by the inner message, since a constructor's
            ' method name is ".ctor".
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns players sorted by Player_Name, by default only active ones, with an optional blank
    ''' row so a picker can offer "no player".
    ''' </summary>
    Public Function GetAllPlayers(Optional ByVal bFirstRowNull As Boolean = False, Optional ByVal bOnlyGetActive As Boolean = True) As ObjectModel.ObservableCollection(Of clsPlayerRec)
        Dim dr As OleDb.OleDbDataReader = Nothing
        Dim sSQL As String
        Dim rec As clsPlayerRec
        Dim list As ObjectModel.ObservableCollection(Of clsPlayerRec)

        Dim sNullRow As String = ""
        Dim sOnlyGetActive As String = ""

        Try
            list = New ObjectModel.ObservableCollection(Of clsPlayerRec)

            ' The NULLs make the blank row 14 columns wide, matching the 14 columns of the main
            ' SELECT, as a UNION requires. Because it selects FROM Players, UNION collapses the
            ' repeats into one blank row, and an empty Players table yields no blank row at all.
            If bFirstRowNull Then sNullRow = "UNION SELECT -1, '', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL FROM Players "
            ' The WHERE clause is placed before the UNION, so it filters only the real players and
            ' never removes the blank row.
            If bOnlyGetActive Then sOnlyGetActive = "WHERE Is_Active = " & util.BoolValue(True) & " "
            ' ORDER BY comes last and sorts the combined result, so the blank row (Player_ID -1,
            ' empty name) is sorted among the players by its empty name rather than simply
            ' appended.
            sSQL = "SELECT Player_ID, Player_Name, Player_First_Name, Player_Last_Name, Parent1, Parent2, " &
                "Address, Phone1, Phone2, Email, Birthdate, Player_Comments, Is_Active, " &
                "Player_First_Name + ' ' + Player_Last_Name AS Player_Full_Name " &
                "FROM Players " & sOnlyGetActive & sNullRow & "ORDER BY Player_Name ASC"

            ' A failure here leaves dr as Nothing, which the Finally block checks before closing.
            dr = db.ExecSQL_DR(sSQL)

            ' Each row becomes a new record, and any field the reader lacks or finds NULL falls
            ' back to the default passed to the util reader.
            Do While dr.Read
                rec = New clsPlayerRec()

                rec.Player_ID = util.RdrIntField(dr, "Player_ID", 0)
                rec.Player_Name = util.RdrStrField(dr, "Player_Name", False)
                rec.Player_First_Name = util.RdrStrField(dr, "Player_First_Name", False)
                rec.Player_Last_Name = util.RdrStrField(dr, "Player_Last_Name", False)
                rec.Parent1 = util.RdrStrField(dr, "Parent1", False)
                rec.Parent2 = util.RdrStrField(dr, "Parent2", False)
                rec.Address = util.RdrStrField(dr, "Address", False)
                rec.Phone1 = util.RdrStrField(dr, "Phone1", False)
                rec.Phone2 = util.RdrStrField(dr, "Phone2", False)
                rec.Email = util.RdrStrField(dr, "Email", False)
                rec.Birthdate = util.RdrDtField(dr, "Birthdate")
                rec.Player_Comments = util.RdrStrField(dr, "Player_Comments", False)
                ' Is_Active is kept as a string; only this method passes "False" as its fallback,
                ' while the other list methods pass none.
                rec.Is_Active = util.RdrStrField(dr, "Is_Active", False, "False")
                ' Set after all fields are filled, so a freshly loaded record starts as Unchanged.
                rec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                list.Add(rec)

            Loop

            Return list

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        Finally
            ' Runs on success and on failure, so the reader is closed even when a row fails to
            ' map.
            If dr IsNot Nothing Then dr.Close() : dr = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the roster of one season, adding the per-season Uniform_Number and Player_Evaluation
    ''' from the link table to each player's data.
    ''' </summary>
    Public Function GetPlayersForSeasonID(ByVal iSeasonID As Integer, Optional ByVal bFirstRowNull As Boolean = False) As ObjectModel.ObservableCollection(Of clsPlayerRec)
        Dim dr As OleDb.OleDbDataReader = Nothing
        Dim sSQL As String
        Dim rec As clsPlayerRec
        Dim list As ObjectModel.ObservableCollection(Of clsPlayerRec)

        Try
            list = New ObjectModel.ObservableCollection(Of clsPlayerRec)

            ' Player_ID is qualified because both tables have it, yet the reader still exposes it
            ' under the plain name "Player_ID". The comma join with the ID match in WHERE gives
            ' one row per link row of the season.
            sSQL = "SELECT Players.Player_ID, Season_ID, Player_Name, Player_First_Name, Player_Last_Name, Uniform_Number, " &
                "Parent1, Parent2, Address, Phone1, Phone2, Email, Birthdate, Player_Comments, Is_Active, " &
                "Player_First_Name + ' ' + Player_Last_Name AS Player_Full_Name, Player_Evaluation " &
                "FROM Players, Season_Players WHERE Season_ID = " & iSeasonID & " AND Players.Player_ID = Season_Players.Player_ID " &
                "ORDER BY Player_Name ASC"

            dr = db.ExecSQL_DR(sSQL)

            Do While dr.Read
                rec = New clsPlayerRec()
                rec.Player_ID = util.RdrIntField(dr, "Player_ID", 0)
                rec.Season_ID = util.RdrIntField(dr, "Season_ID", 0)
                rec.Player_Name = util.RdrStrField(dr, "Player_Name", False)
                rec.Player_First_Name = util.RdrStrField(dr, "Player_First_Name", False)
                rec.Player_Last_Name = util.RdrStrField(dr, "Player_Last_Name", False)
                rec.Uniform_Number = util.RdrStrField(dr, "Uniform_Number", False)
                rec.Parent1 = util.RdrStrField(dr, "Parent1", False)
                rec.Parent2 = util.RdrStrField(dr, "Parent2", False)
                rec.Address = util.RdrStrField(dr, "Address", False)
                rec.Phone1 = util.RdrStrField(dr, "Phone1", False)
                rec.Phone2 = util.RdrStrField(dr, "Phone2", False)
                rec.Email = util.RdrStrField(dr, "Email", False)
                rec.Birthdate = util.RdrDtField(dr, "Birthdate")
                rec.Player_Comments = util.RdrStrField(dr, "Player_Comments", False)
                rec.Is_Active = util.RdrStrField(dr, "Is_Active", False)
                rec.Player_Evaluation = util.RdrStrField(dr, "Player_Evaluation", False)
                rec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                list.Add(rec)

            Loop

            Return list

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        Finally
            If dr IsNot Nothing Then dr.Close() : dr = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns every player who was linked to any season of the given team; unlike GetAllPlayers,
    ''' it includes inactive players unless asked not to.
    ''' </summary>
    Public Function GetPlayersForTeamID(ByVal iTeamID As Integer, Optional ByVal bOnlyGetActive As Boolean = False) As ObjectModel.ObservableCollection(Of clsPlayerRec)
        Dim dr As OleDb.OleDbDataReader = Nothing
        Dim sSQL As String
        Dim rec As clsPlayerRec
        Dim list As ObjectModel.ObservableCollection(Of clsPlayerRec)

        Dim sOnlyGetActive As String = ""

        Try
            list = New ObjectModel.ObservableCollection(Of clsPlayerRec)

            ' Starts with AND because it is appended after the join conditions in an existing
            ' WHERE clause.
            If bOnlyGetActive Then sOnlyGetActive = "AND Is_Active = " & util.BoolValue(True) & " "
            ' DISTINCT applies to the whole selected row, not just the parenthesized ID. Every
            ' column comes from Players, so a player on seasons 3 and 5 of team 2 produces two
            ' joined rows that are identical and collapse into one.
            sSQL = "SELECT DISTINCT(Players.Player_ID), Player_Name, Player_First_Name, Player_Last_Name, " &
                "Parent1, Parent2, Address, Phone1, Phone2, Email, Birthdate, Player_Comments, Is_Active, " &
                "Player_First_Name + ' ' + Player_Last_Name AS Player_Full_Name FROM Players, " &
                "Season_Players, Seasons WHERE Seasons.Team_ID = " & iTeamID & " " &
                "AND Season_Players.Season_ID = Seasons.Season_ID AND Players.Player_ID = Season_Players.Player_ID " & sOnlyGetActive &
                "ORDER BY Players.Player_Name ASC"

            dr = db.ExecSQL_DR(sSQL)

            Do While dr.Read
                rec = New clsPlayerRec()
                rec.Player_ID = util.RdrIntField(dr, "Player_ID", 0)
                rec.Player_Name = util.RdrStrField(dr, "Player_Name", False)
                rec.Player_First_Name = util.RdrStrField(dr, "Player_First_Name", False)
                rec.Player_Last_Name = util.RdrStrField(dr, "Player_Last_Name", False)
                rec.Parent1 = util.RdrStrField(dr, "Parent1", False)
                rec.Parent2 = util.RdrStrField(dr, "Parent2", False)
                rec.Address = util.RdrStrField(dr, "Address", False)
                rec.Phone1 = util.RdrStrField(dr, "Phone1", False)
                rec.Phone2 = util.RdrStrField(dr, "Phone2", False)
                rec.Email = util.RdrStrField(dr, "Email", False)
                rec.Birthdate = util.RdrDtField(dr, "Birthdate")
                rec.Player_Comments = util.RdrStrField(dr, "Player_Comments", False)
                rec.Is_Active = util.RdrStrField(dr, "Is_Active", False)
                rec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                list.Add(rec)

            Loop

            Return list

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        Finally
            If dr IsNot Nothing Then dr.Close() : dr = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Finds a player in a season by exact Player_Name, returning a default clsPlayerRec rather
    ''' than Nothing when there is no match.
    ''' </summary>
    Public Function GetPlayerForSeasonAndName(ByVal iSeasonID As Integer, ByVal sPlayerName As String) As clsPlayerRec
        Dim dsCoach As DataSet
        Dim iRecs As Integer
        Dim sSQL As String
        Dim rec As clsPlayerRec

        Try
            dsCoach = New DataSet
            rec = New clsPlayerRec
            ' The name goes through AddApostrophe before being wrapped in quotes, so a name such
            ' as O'Neil does not end the SQL literal early.
            sSQL = "SELECT Players.Player_ID, Season_ID, Player_Name, Player_First_Name, " &
                "Player_Last_Name, Parent1, Parent2, Address, Phone1, Phone2, Email, Birthdate, Player_Comments, Is_Active " &
                "FROM Players, Season_Players WHERE Season_ID = " & iSeasonID & " " &
                "AND Player_Name = '" & util.AddApostrophe(sPlayerName) & "' AND Players.Player_ID = Season_Players.Player_ID"
            ' iRecs receives the number of rows and dsCoach receives the result table read below.
            db.ExecSQL(sSQL, iRecs, dsCoach)

            ' Only row 0 is read, so if several links share the name the first returned row wins.
            ' With no match the record keeps its defaults and its EntityState is never set.
            If iRecs > 0 Then
                rec.Player_ID = util.DsIntField(dsCoach.Tables(0), 0, "Player_ID", 0)
                rec.Season_ID = util.DsIntField(dsCoach.Tables(0), 0, "Season_ID", 0)
                rec.Player_Name = util.DsStrField(dsCoach.Tables(0), 0, "Player_Name", False)
                rec.Player_First_Name = util.DsStrField(dsCoach.Tables(0), 0, "Player_First_Name", False)
                rec.Player_Last_Name = util.DsStrField(dsCoach.Tables(0), 0, "Player_Last_Name", False)
                rec.Parent1 = util.DsStrField(dsCoach.Tables(0), 0, "Parent1", False)
                rec.Parent2 = util.DsStrField(dsCoach.Tables(0), 0, "Parent2", False)
                rec.Address = util.DsStrField(dsCoach.Tables(0), 0, "Address", False)
                rec.Phone1 = util.DsStrField(dsCoach.Tables(0), 0, "Phone1", False)
                rec.Phone2 = util.DsStrField(dsCoach.Tables(0), 0, "Phone2", False)
                rec.Email = util.DsStrField(dsCoach.Tables(0), 0, "Email", False)
                rec.Birthdate = util.DsDtField(dsCoach.Tables(0), 0, "Birthdate")
                rec.Player_Comments = util.DsStrField(dsCoach.Tables(0), 0, "Player_Comments", False)
                ' Unlike the list methods, which read Is_Active as a string, this one reads it as
                ' an integer with fallback 0 and converts it to the text "True" or "False".
                rec.Is_Active = util.BoolToString(util.DsIntField(dsCoach.Tables(0), 0, "Is_Active", 0), "True", "False")
                rec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            End If

            Return rec

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Looks up one player by primary key, with the same not-found behaviour as
    ''' GetPlayerForSeasonAndName: a record with default fields.
    ''' </summary>
    Public Function GetPlayerForID(ByVal iPlayerID As Integer) As clsPlayerRec
        Dim dsCoach As DataSet
        Dim iRecs As Integer
        Dim sSQL As String
        Dim rec As clsPlayerRec

        Try
            dsCoach = New DataSet
            rec = New clsPlayerRec
            sSQL = "SELECT Player_ID, Player_Name, Player_First_Name, Player_Last_Name, " &
                "Parent1, Parent2, Address, Phone1, Phone2, Email, Birthdate, Player_Comments, Is_Active " &
                "FROM Players WHERE Player_ID = " & iPlayerID
            db.ExecSQL(sSQL, iRecs, dsCoach)

            ' Player_ID is unique, so at most one row can come back and reading row 0 covers every
            ' match.
            If iRecs > 0 Then
                rec.Player_ID = util.DsIntField(dsCoach.Tables(0), 0, "Player_ID", 0)
                rec.Player_Name = util.DsStrField(dsCoach.Tables(0), 0, "Player_Name", False)
                rec.Player_First_Name = util.DsStrField(dsCoach.Tables(0), 0, "Player_First_Name", False)
                rec.Player_Last_Name = util.DsStrField(dsCoach.Tables(0), 0, "Player_Last_Name", False)
                rec.Parent1 = util.DsStrField(dsCoach.Tables(0), 0, "Parent1", False)
                rec.Parent2 = util.DsStrField(dsCoach.Tables(0), 0, "Parent2", False)
                rec.Address = util.DsStrField(dsCoach.Tables(0), 0, "Address", False)
                rec.Phone1 = util.DsStrField(dsCoach.Tables(0), 0, "Phone1", False)
                rec.Phone2 = util.DsStrField(dsCoach.Tables(0), 0, "Phone2", False)
                rec.Email = util.DsStrField(dsCoach.Tables(0), 0, "Email", False)
                rec.Birthdate = util.DsDtField(dsCoach.Tables(0), 0, "Birthdate")
                rec.Player_Comments = util.DsStrField(dsCoach.Tables(0), 0, "Player_Comments", False)
                rec.Is_Active = util.BoolToString(util.DsIntField(dsCoach.Tables(0), 0, "Is_Active", 0), "True", "False")
                rec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            End If

            Return rec

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Lists one evaluation per season of the given team that the player was linked to, newest
    ''' Season_ID first; fields on the link row can be NULL.
    ''' </summary>
    Public Function GetAllPlayerEvaluationsForTeam(ByVal iTeamID As Integer, ByVal iPlayerID As Integer) As ObjectModel.ObservableCollection(Of clsPlayerEval)
        Dim dr As OleDb.OleDbDataReader = Nothing
        Dim sSQL As String
        Dim rec As clsPlayerEval
        Dim list As ObjectModel.ObservableCollection(Of clsPlayerEval)

        Try
            list = New ObjectModel.ObservableCollection(Of clsPlayerEval)

            ' The player filter is on Season_Players, and joining Players only adds Player_Name to
            ' each row.
            sSQL = "SELECT Season_Name, Player_Name, Player_Evaluation " &
                "FROM Players, Season_Players, Seasons WHERE Seasons.Team_ID = " & iTeamID & " AND " &
                "Season_Players.Player_ID = " & iPlayerID & " AND Season_Players.Season_ID = Seasons.Season_ID " &
                "AND Players.Player_ID = Season_Players.Player_ID ORDER BY Seasons.Season_ID DESC"

            dr = db.ExecSQL_DR(sSQL)

            Do While dr.Read
                rec = New clsPlayerEval()
                rec.Player_Name = util.RdrStrField(dr, "Player_Name", False)
                rec.Season_Name = util.RdrStrField(dr, "Season_Name", False)
                rec.Player_Evaluation = util.RdrStrField(dr, "Player_Evaluation", False)
                list.Add(rec)

            Loop

            Return list

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        Finally
            If dr IsNot Nothing Then dr.Close() : dr = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts a new Players row, then writes the generated Player_ID back into the caller's record
    ''' and marks it Unchanged.
    ''' </summary>
    Public Sub AddPlayer(ByVal rec As clsPlayerRec)
        Dim sSQL As String
        Dim iRecs As Integer

        Try
            Dim sTmp As String
            sTmp = ""
            ' The column list and the VALUES list follow the same order, including Phone1, Phone2,
            ' Address. Date and boolean values are left unquoted because DateOrNull and BoolValue
            ' produce the complete literal.
            sSQL = "INSERT INTO Players (Player_Name, Player_First_Name, Player_Last_Name, Parent1, Parent2, Phone1, Phone2, Address, Email, " &
                "Birthdate, Player_Comments, Is_Active) VALUES (" &
                "'" & util.AddApostrophe(rec.Player_Name) & "', " &
                "'" & util.AddApostrophe(rec.Player_First_Name) & "', " &
                "'" & util.AddApostrophe(rec.Player_Last_Name) & "', " &
                "'" & util.AddApostrophe(rec.Parent1) & "', " &
                "'" & util.AddApostrophe(rec.Parent2) & "', " &
                "'" & util.AddApostrophe(rec.Phone1) & "', " &
                "'" & util.AddApostrophe(rec.Phone2) & "', " &
                "'" & util.AddApostrophe(rec.Address) & "', " &
                "'" & util.AddApostrophe(rec.Email) & "', " &
                util.DateOrNull(rec.Birthdate) & ", " &
                "'" & util.AddApostrophe(rec.Player_Comments) & "', " &
                util.BoolValue(rec.Is_Active) & ")"

            ' iRecs receives the number of inserted rows; the follow-up below runs only when it is
            ' positive.
            db.ExecSQL(sSQL, iRecs)

            If iRecs > 0 Then
                ' The highest Player_ID is taken as the new row's ID, which assumes the new row
                ' got the largest key.
                sSQL = "SELECT MAX(Player_ID) FROM Players"
                db.ExecScalarSQL(sSQL, sTmp)
                rec.Player_ID = CInt(sTmp)
                rec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                ' Called after the state reset so any row header bound to the record can refresh.
                rec.RowHeaderPropChange()
            End If

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites every stored player column with the record's values, matching the row by
    ''' rec.Player_ID.
    ''' </summary>
    Public Sub UpdatePlayer(ByVal rec As clsPlayerRec)
        Dim sSQL As String
        Dim iRecs As Integer

        Try
            sSQL = "UPDATE Players SET " & _
           "Player_Name = '" & util.AddApostrophe(rec.Player_Name) & "', " & _
           "Player_First_Name = '" & util.AddApostrophe(rec.Player_First_Name) & "', " & _
           "Player_Last_Name = '" & util.AddApostrophe(rec.Player_Last_Name) & "', " & _
           "Parent1 = '" & util.AddApostrophe(rec.Parent1) & "', " & _
           "Parent2 = '" & util.AddApostrophe(rec.Parent2) & "', " & _
           "Phone1 = '" & util.AddApostrophe(rec.Phone1) & "', " & _
           "Phone2 = '" & util.AddApostrophe(rec.Phone2) & "', " & _
           "Address = '" & util.AddApostrophe(rec.Address) & "', " & _
           "Email = '" & util.AddApostrophe(rec.Email) & "', " & _
           "Birthdate = " & util.DateOrNull(rec.Birthdate) & ", " & _
           "Player_Comments = '" & util.AddApostrophe(rec.Player_Comments) & "', " & _
           "Is_Active = " & util.BoolValue(rec.Is_Active) & " " & _
           "WHERE Player_ID = " & rec.Player_ID

            db.ExecSQL(sSQL, iRecs)

            ' If no row matched, for example an unsaved record with Player_ID 0, nothing is raised
            ' and the record keeps its current EntityState.
            If iRecs > 0 Then
                rec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                rec.RowHeaderPropChange()
            End If

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Changes only the uniform number on an existing season link; if no link exists, zero rows
    ''' change and the method reports nothing.
    ''' </summary>
    Public Sub UpdatePlayerInSeason(ByVal iSeasonID As Integer, ByVal iPlayerID As Integer, ByVal iUniNum As Integer)
        Dim sSQL As String
        Dim iRecs As Integer

        Try
            ' NumberOrNull produces the SQL literal for the number, so the value is left unquoted.
            sSQL = "UPDATE Season_Players SET Uniform_Number = " & util.NumberOrNull(iUniNum) & " " &
                "WHERE Player_ID = " & iPlayerID & " AND Season_ID = " & iSeasonID
            db.ExecSQL(sSQL, iRecs)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the evaluation text on the player's season link and returns True only if a link row
    ''' was actually updated.
    ''' </summary>
    Public Function UpdatePlayerEvaluation(ByVal iSeasonID As Integer, ByVal iPlayerID As Integer, ByVal sPlayerEval As String) As Boolean
        Dim sSQL As String
        Dim iRecs As Integer

        Try
            sSQL = "UPDATE Season_Players SET Player_Evaluation = " & util.StrOrNull(sPlayerEval, True, True) & " " &
                "WHERE Player_ID = " & iPlayerID & " " &
                "AND Season_ID = " & iSeasonID
            db.ExecSQL(sSQL, iRecs)
            ' Returns False when the player is not in that season, because then no row matched.
            Return iRecs > 0

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Creates the season link with a uniform number. It does not check for an existing link, so
    ''' callers can use IsPlayerOnTeamThisSeason first.
    ''' </summary>
    Public Sub AddPlayerToSeason(ByVal iSeasonID As Integer, ByVal iPlayerID As Integer, ByVal iUniNum As Integer)
        Dim sSQL As String
        Dim iRecs As Integer

        Try
            sSQL = "INSERT INTO Season_Players (Season_ID, Player_ID, Uniform_Number) VALUES (" & iSeasonID & ", " & iPlayerID & ", " & util.NumberOrNull(iUniNum) & ")"
            db.ExecSQL(sSQL, iRecs)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes only the link row, so the Players row remains. The uniform number and evaluation
    ''' stored on that link are removed with it.
    ''' </summary>
    Public Sub RemovePlayerFromSeason(ByVal iSeasonID As Integer, ByVal iPlayerID As Integer)
        Dim sSQL As String
        Dim iRecs As Integer

        Try
            sSQL = "DELETE FROM Season_Players WHERE Season_ID = " & iSeasonID & " AND Player_ID = " & iPlayerID
            db.ExecSQL(sSQL, iRecs)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checks for a link row by reading its Player_ID as a scalar.
    ''' </summary>
    Public Function IsPlayerOnTeamThisSeason(ByVal iSeasonID As Integer, ByVal iPlayerID As Integer) As Boolean
        Dim sTmp As String
        Dim sSQL As String

        Try
            sTmp = ""
            sSQL = "SELECT Player_ID FROM Season_Players WHERE Season_ID = " & iSeasonID & " AND Player_ID = " & iPlayerID
            db.ExecScalarSQL(sSQL, sTmp)
            ' sTmp starts as "", so the result is True only when ExecScalarSQL puts a non-empty
            ' value into it, which happens when a row was found.
            Return sTmp <> ""

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Builds a new season roster from an old one and returns the number of players read from the
    ''' old season.
    ''' </summary>
    Public Function CopyPlayersToNewSeason(ByVal iOldSeasonID As Integer, ByVal iNewSeasonID As Integer) As Integer
        Dim curPlayers As ObjectModel.ObservableCollection(Of clsPlayerRec)
        Dim oPlayer As clsPlayerRec

        Try
            ' Only IDs and uniform numbers are carried over, because AddPlayerToSeason writes no
            ' evaluation.
            curPlayers = GetPlayersForSeasonID(iOldSeasonID)
            ' Inserts run one at a time, so if one fails the earlier links stay in the new season
            ' and the error arrives double-prefixed, as
            ' "clsPlayers.CopyPlayersToNewSeason->clsPlayers.AddPlayerToSeason->..." followed by
            ' the inner message. The string form of the uniform number is converted implicitly to
            ' the Integer parameter.
            For Each oPlayer In curPlayers
                ' No number (Nothing) goes on as -1, which AddPlayerToSeason stores as NULL, not 0.
                AddPlayerToSeason(iNewSeasonID, oPlayer.Player_ID, If(oPlayer.Uniform_Number, "-1"))
            Next

            ' Reached only if every insert ran without an exception, so the count matches the
            ' number of AddPlayerToSeason calls made.
            Return curPlayers.Count

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try
    End Function

End Class
