' Reads and writes goal and assist rows for games and seasons. Each method builds SQL text from
' its arguments and runs it through clsDataAccess, with clsUtilityLib turning values into SQL
' literals and reading typed fields back. Writes come in two shapes: per-player break totals
' (clsPlayerGoalTotals) become one Goals row per break above zero, and single goals
' (clsGoalResults) add one Goals row plus one Assists row per listed assisting player. Reads
' either sum Goals into a scalar, return raw DataTables, or fold rows into per-player records with
' four break columns followed by a totals record. The two helper objects are created once in the
' constructor and shared by every method, and every method rethrows errors prefixed with its class
' and method name.
Imports System.Collections.ObjectModel

''' <summary>
''' Holds no data between calls beyond the two helper objects; every method builds its own query and
''' its own result objects, so one instance can serve repeated calls for different games and
''' seasons.
''' </summary>
Public Class clsGoals
    ''' <summary>
    ''' Formats values into SQL literals (NumberOrNull, StrOrNull, BoolValue) and reads typed fields
    ''' from DataSet rows and data readers, taking a default to use when the field has no value.
    ''' </summary>
    Dim util As clsUtilityLib
    ''' <summary>
    ''' Runs every statement here: ExecSQL executes a statement or fills a DataSet and can report a
    ''' row count, ExecScalarSQL writes a single result into a string argument, and ExecSQL_DR
    ''' returns an open data reader that the caller closes.
    ''' </summary>
    Dim db As clsDataAccess
    ''' <summary>
    ''' Building both helpers here means a failure in either constructor surfaces from New itself,
    ''' wrapped in the same name-prefixed message as the other methods.
    ''' </summary>
    Public Sub New()
        Try
            util = New clsUtilityLib
            db = New clsDataAccess
        Catch ex As Exception
            ' Each method rethrows in this form, so nested failures produce a message chain such
            ' as "clsGoals.AddGoals->..." while the original exception is kept as InnerException.
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Turns one player's four break totals into Goals rows, one row per break whose total is above
    ''' zero, then marks the record Unchanged. Example: totals 2, 0, 1, 0 insert two rows, break 1
    ''' with 2 goals and break 3 with 1 goal. Nothing is deleted first, so calling it twice for the
    ''' same record adds that player's goals to the game twice.
    ''' </summary>
    Public Sub AddGoals(ByVal myRec As clsPlayerGoalTotals)
        Dim sSQL As String
        Dim iRows As Integer
        Try
            Dim iCounter As Integer
            Dim iGoals As Integer = 0
            Dim iBreak As Integer = 0
            ' Each pass handles one break: iCounter 0 reads Break_1_Total and stores break 1,
            ' through iCounter 3, which reads Break_4_Total and stores break 4.
            For iCounter = 0 To 3
                Select Case iCounter
                    Case 0
                        If myRec.Break_1_Total > 0 Then
                            iBreak = 1
                            iGoals = myRec.Break_1_Total
                        End If
                    Case 1
                        If myRec.Break_2_Total > 0 Then
                            iBreak = 2
                            iGoals = myRec.Break_2_Total
                        End If
                    Case 2
                        If myRec.Break_3_Total > 0 Then
                            iBreak = 3
                            iGoals = myRec.Break_3_Total
                        End If
                    Case 3
                        If myRec.Break_4_Total > 0 Then
                            iBreak = 4
                            iGoals = myRec.Break_4_Total
                        End If
                End Select
                ' A break whose total is zero or negative leaves iGoals at 0 from the reset below,
                ' so no row is written for it.
                If iGoals > 0 Then
                    ' Player_ID goes through NumberOrNull and Is_Our_Team through BoolValue, while
                    ' Game_ID, the break number and the goal count are appended as plain numbers.
                    sSQL = "INSERT INTO Goals (Game_ID, Break_Number, Player_ID, Goals, Is_Our_Team) " & _
                        "VALUES (" & myRec.Game_ID & ", " & _
                        iBreak & ", " & _
                         util.NumberOrNull(myRec.Player_ID) & ", " & _
                         iGoals & ", " & _
                         util.BoolValue(myRec.Is_Our_Team) & ")"
                    db.ExecSQL(sSQL, iRows)
                End If
                ' Without this reset, a zero break would keep the previous break's iGoals and
                ' iBreak and insert that same row a second time; for totals 2, 0, 0, 0 break 1
                ' would be written four times.
                iGoals = 0
            Next
            ' Reached only after all four passes succeed; if an insert throws, the record keeps
            ' its earlier state while rows already inserted stay in the table.
            myRec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            myRec.RowHeaderPropChange()
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stores a single goal: one Goals row with a count of 1, then one Assists row per id in the
    ''' comma-separated PlayerAssistIDs, each tied to the new Goal_ID and the game.
    ''' </summary>
    Public Sub AddGoal(ByVal iGameID As Integer, ByVal myRec As clsGoalResults)

        Dim sSQL As String
        Dim iRows As Integer
        Try
            Dim iGoals As Integer = 1
            Dim iTime As Integer = 0
            Dim sAssists() As String
            Dim sAssist As String = ""
            Dim sGoalID As String = ""
            ' The two statements differ only in Player_ID: our team stores the scorer's id from
            ' PlayerGoalRec, the other team a literal NULL, so PlayerGoalRec is never read for the
            ' other team's goals.
            If myRec.IsOurTeam Then
                sSQL = "INSERT INTO Goals (Game_ID, Break_Number, Game_Time, Player_ID, Goals, Goal_Description, Is_Our_Team) " & _
                    "VALUES (" & CStr(iGameID) & ", " & _
                    myRec.GoalBreakNum & ", " & _
                    util.NumberOrNull(myRec.GoalTime) & ", " & _
                     util.NumberOrNull(myRec.PlayerGoalRec.Player_ID) & ", " & _
                     CStr(iGoals) & ", " & _
                     util.StrOrNull(myRec.GoalDescription, True, True) & ", " & _
                    util.BoolValue(myRec.IsOurTeam) & ")"
            Else
                sSQL = "INSERT INTO Goals (Game_ID, Break_Number, Game_Time, Player_ID, Goals, Goal_Description, Is_Our_Team) " & _
                    "VALUES (" & CStr(iGameID) & ", " & _
                    myRec.GoalBreakNum & ", " & _
                    util.NumberOrNull(myRec.GoalTime) & ", " & _
                     "NULL, " & _
                      CStr(iGoals) & ", " & _
                     util.StrOrNull(myRec.GoalDescription, True, True) & ", " & _
                    util.BoolValue(myRec.IsOurTeam) & ")"

            End If

            ' The goal row has to be inserted before the Goal_ID lookup below, because the Assists
            ' rows reference it.
            db.ExecSQL(sSQL, iRows)

            'Get the Goal_ID of the record just created
            sSQL = "SELECT MAX(Goal_ID) FROM Goals"
            ' The id comes back as a string and is pasted into each Assists statement as it is.
            db.ExecScalarSQL(sSQL, sGoalID)

            'Parse the assist id string (if it exists) 
            'and create a record in the Assists table 
            'for each player who had an assist
            If myRec.PlayerAssistIDs <> "" Then
                ' Example: "12,7" splits into "12" and "7" and gives two Assists rows for this
                ' goal. Each piece goes through CInt, so a blank or non-numeric piece, as from a
                ' trailing comma, throws and stops the remaining inserts after the goal row is
                ' already written.
                sAssists = myRec.PlayerAssistIDs.Split(","c)
                For Each sAssist In sAssists
                    sSQL = "INSERT INTO Assists (Goal_ID, Player_ID, Game_ID) " & _
                        "VALUES (" & sGoalID & ", " & _
                        CStr(CInt(sAssist)) & ", " & _
                        CStr(iGameID) & ")"
                    db.ExecSQL(sSQL, iRows)
                Next
            End If
            ' The record becomes Unchanged only after the goal row and every assist row have been
            ' inserted.
            myRec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sums the Goals column over one side's rows for a game, all breaks together.
    ''' </summary>
    Public Function GetGoalCountForGame(ByVal iGameID As Integer, ByVal bOurTeam As Boolean) As Integer
        Try
            Dim sSQL As String
            Dim iTotalGoals As String = "0"
            sSQL = "SELECT SUM(Goals) FROM Goals WHERE " & _
            "Game_ID = " & iGameID & " AND Is_Our_Team = " & util.BoolValue(bOurTeam)
            db.ExecScalarSQL(sSQL, iTotalGoals)
            ' iTotalGoals is a String here; an empty result, which is what comes back when there
            ' are no rows to sum, returns 0, and otherwise the text is converted to Integer on
            ' return. Rows of 2 and 1 goals return 3.
            Return IIf(iTotalGoals <> "", iTotalGoals, 0)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Sums one side's goals for one break across every game of a season, joining Goals to Games on
    ''' Game_ID to reach Season_ID.
    ''' </summary>
    Public Function GetGoalCountForSeasonAndBreak(ByVal iSeasonID As Integer, ByVal iBreakNum As Integer, ByVal bOurTeam As Boolean) As Integer
        Try
            Dim sSQL As String
            Dim iTotalGoals As String = "0"

            ' Only -1 is rejected as a season id; any other value, including 0, is queried and
            ' simply matches no games if it does not exist.
            If iSeasonID = -1 Then _
            Throw New Exception("Programming Error! No Season ID passed in to method.")

            sSQL = "SELECT SUM(Goals) FROM Goals, Games" & _
                    " WHERE Games.Season_ID = " & iSeasonID & _
                    " AND Goals.Break_Number = " & iBreakNum & _
                    " AND Goals.Is_Our_Team = " & util.BoolValue(bOurTeam) & _
                   " AND Goals.Game_ID = Games.Game_ID"
            db.ExecScalarSQL(sSQL, iTotalGoals)
            Return IIf(iTotalGoals <> "", iTotalGoals, 0)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Folds one side's Goals rows for a game into one clsPlayerGoalTotals per player, adding each
    ''' row's goals into its break column. The ORDER BY Player_ID keeps each player's rows together:
    ''' a record is pushed when the player id changes, and the last one after the loop. Example:
    ''' rows (player 5, break 1, 1), (5, 3, 2), (8, 1, 1) give player 5 with 1, 0, 2, 0 and player 8
    ''' with 1, 0, 0, 0.
    ''' </summary>
    Public Function GetGoalsForGame(ByVal iGameID As Integer, ByVal bOurTeam As Boolean) As ObservableCollection(Of clsPlayerGoalTotals)
        Dim sSQL As String
        Dim ds As DataSet
        Try
            ds = New DataSet
            ' Rows whose Player_ID reads as -1 at the start match the initial iPrevPlayer, so they
            ' add into this first record instead of a new one; it is then pushed when the first
            ' real player appears.
            Dim myGoalRec As New clsPlayerGoalTotals
            Dim iPrevPlayer As Integer = -1
            Dim iThisPlayer As Integer = -1
            Dim colGoals As New ObservableCollection(Of clsPlayerGoalTotals)

            sSQL = "SELECT Goal_ID, " & _
                   "Game_ID, Break_Number, Player_ID, Goals, Is_Our_Team, (SELECT Player_Name FROM Players WHERE Player_ID = Goals.Player_ID) " & _
                   "AS Player_Name" & _
                   " FROM Goals WHERE" & _
                   " Game_ID = " & iGameID & _
                   " AND Is_Our_Team = " & util.BoolValue(bOurTeam) & _
                   " ORDER BY Player_ID, Break_Number"

            ' The row-count argument is omitted and ds is filled; Tables(0) holds the query result
            ' for the loop.
            db.ExecSQL(sSQL, , ds)
            For iRow As Integer = 0 To ds.Tables(0).Rows.Count - 1
                'If the curr rec player_ID isn't the same as last time,
                'create a new output rec
                iThisPlayer = util.DsIntField(ds.Tables(0), iRow, "Player_ID", -1)
                ' The id is read with a default of -1 for comparison, but the new record below
                ' stores it with a default of 0.
                If iThisPlayer <> iPrevPlayer Then
                    'Save the previous objGoal to collection
                    If iRow <> 0 Then colGoals.Add(myGoalRec)

                    'Create new objGoal 
                    myGoalRec = New clsPlayerGoalTotals
                    myGoalRec.Player_ID = util.DsIntField(ds.Tables(0), iRow, "Player_ID", 0)
                    myGoalRec.Player_Name = util.DsStrField(ds.Tables(0), iRow, "Player_Name")
                End If
                ' Break numbers outside 1 to 4 match no case, so those rows add nothing to any
                ' column.
                Select Case util.DsIntField(ds.Tables(0), iRow, "Break_Number", 0)
                    Case 1
                        myGoalRec.Break_1_Total += util.DsIntField(ds.Tables(0), iRow, "Goals", 0)
                    Case 2
                        myGoalRec.Break_2_Total += util.DsIntField(ds.Tables(0), iRow, "Goals", 0)
                    Case 3
                        myGoalRec.Break_3_Total += util.DsIntField(ds.Tables(0), iRow, "Goals", 0)
                    Case 4
                        myGoalRec.Break_4_Total += util.DsIntField(ds.Tables(0), iRow, "Goals", 0)
                End Select
                iPrevPlayer = iThisPlayer
            Next
            ' Needed because the loop pushes a record only when the player changes; an empty
            ' result returns an empty collection.
            If ds.Tables(0).Rows.Count > 0 Then colGoals.Add(myGoalRec)
            Return colGoals
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns every goal of the game, for both sides, as one clsGoalResults each, in break and
    ''' then game-time order. For each goal row a second query reads its Assists rows, and the
    ''' assisting players are joined into two parallel comma lists, ids and names, in the order
    ''' those rows come back.
    ''' </summary>
    Public Function GetGoalResultsForGame(ByVal iGameID As Integer) As List(Of clsGoalResults)
        Dim sSQL As String
        Dim ds As DataSet
        Try
            ds = New DataSet
            Dim myGoalRec As clsGoalResults
            Dim iPrevPlayer As Integer = -1
            Dim iThisPlayer As Integer = -1
            Dim colGoals As New List(Of clsGoalResults)
            Dim myPlayerRec As clsPlayerRec
            Dim myPlayerRecs As New clsPlayers
            Dim isOurTeam As Boolean
            Dim sAssists As String
            Dim sAssistPlayerIDs As String
            Dim iAssists As Integer
            Dim iGoalID As Integer
            Dim dsAssists As New DataSet

            sSQL = "SELECT Goal_ID, " & _
                   "Game_ID, Break_Number, Player_ID, Goals, Is_Our_Team, " & _
                   " (SELECT Player_Name FROM Players WHERE Player_ID = Goals.Player_ID) " & _
                   "AS Player_Name, Game_Time, Goal_Description" & _
                   " FROM Goals WHERE" & _
                   " Game_ID = " & iGameID & _
                   " ORDER BY Break_Number, Game_Time"

            db.ExecSQL(sSQL, , ds)
            For iRow As Integer = 0 To ds.Tables(0).Rows.Count - 1
                iThisPlayer = util.DsIntField(ds.Tables(0), iRow, "Player_ID", -1)
                iGoalID = util.DsIntField(ds.Tables(0), iRow, "Goal_ID", -1)
                myPlayerRec = New clsPlayerRec
                ' The new record from the previous line is replaced by the lookup result; for
                ' other-team goals the id passed here is -1, since their Player_ID is empty.
                myPlayerRec = myPlayerRecs.GetPlayerForID(iThisPlayer)

                ' Both lists are cleared for each goal so one goal's assists do not carry into the
                ' next.
                sAssists = ""
                sAssistPlayerIDs = ""
                sSQL = "SELECT Assist_ID, Player_ID, " & _
                               " (SELECT Player_Name FROM Players WHERE Player_ID = Assists.Player_ID) " & _
                               "AS Assist_Player_Name " & _
                               "FROM Assists WHERE Goal_ID = " & iGoalID
                ' iAssists, the row count ExecSQL writes back, decides whether Tables(0) of
                ' dsAssists is read at all.
                db.ExecSQL(sSQL, iAssists, dsAssists)
                If iAssists > 0 Then
                    For iAssistRow As Integer = 0 To dsAssists.Tables(0).Rows.Count - 1
                        ' Example: assists by players 12 and 7 give "12,7", the same shape AddGoal
                        ' splits, with the matching names joined the same way in the next line.
                        sAssistPlayerIDs &= If(sAssistPlayerIDs = "", "", ",") & util.DsIntField(dsAssists.Tables(0), iAssistRow, "Player_ID", 0)
                        sAssists &= If(sAssists = "", "", ",") & util.DsStrField(dsAssists.Tables(0), iAssistRow, "Assist_Player_Name")
                    Next
                End If

                ' Break number and game time are passed as strings from the row. Is_Our_Team is
                ' read as an integer and compared with True, which VB widens to -1, so only -1
                ' gives True and any other value, including a missing one read as 0, gives False.
                myGoalRec = New clsGoalResults(myPlayerRec, _
                                               util.DsStrField(ds.Tables(0), iRow, "Break_Number"), _
                                               util.DsStrField(ds.Tables(0), iRow, "Game_Time"), _
                                               sAssists, _
                                               If(util.DsIntField(ds.Tables(0), iRow, "Is_Our_Team", 0) = True, True, False), _
                                               util.DsStrField(ds.Tables(0), iRow, "Goal_Description"), _
                                               sAssistPlayerIDs)
                colGoals.Add(myGoalRec)
            Next

            Return colGoals
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same per-goal records as GetGoalResultsForGame, narrowed to one break and one
    ''' side; with a single break number the ORDER BY orders by game time only.
    ''' </summary>
    Public Function GetGoalResultsForGameAndBreak(ByVal iGameID As Integer, ByVal bIsOurTeam As Boolean, ByVal iBreakNum As Integer) As List(Of clsGoalResults)
        Dim sSQL As String
        Dim ds As DataSet
        Try
            ds = New DataSet
            Dim myGoalRec As clsGoalResults
            Dim iPrevPlayer As Integer = -1
            Dim iThisPlayer As Integer = -1
            Dim colGoals As New List(Of clsGoalResults)
            Dim myPlayerRec As clsPlayerRec
            Dim myPlayerRecs As New clsPlayers
            Dim isOurTeam As Boolean
            Dim sAssists As String
            Dim sAssistPlayerIDs As String
            Dim iAssists As Integer
            Dim iGoalID As Integer
            Dim dsAssists As New DataSet

            sSQL = "SELECT Goal_ID, " & _
                   "Game_ID, Break_Number, Player_ID, Goals, Is_Our_Team, " & _
                   " (SELECT Player_Name FROM Players WHERE Player_ID = Goals.Player_ID) " & _
                   "AS Player_Name, Game_Time, Goal_Description" & _
                   " FROM Goals WHERE" & _
                   " Game_ID = " & iGameID & _
                   " AND Break_Number = " & iBreakNum & _
                   " AND Is_Our_Team = " & util.BoolValue(bIsOurTeam) & _
                   " ORDER BY Break_Number, Game_Time"

            db.ExecSQL(sSQL, , ds)
            For iRow As Integer = 0 To ds.Tables(0).Rows.Count - 1
                iThisPlayer = util.DsIntField(ds.Tables(0), iRow, "Player_ID", -1)
                iGoalID = util.DsIntField(ds.Tables(0), iRow, "Goal_ID", -1)
                myPlayerRec = New clsPlayerRec
                ' A goal row without a Player_ID passes -1 to the lookup, the same as in
                ' GetGoalResultsForGame.
                myPlayerRec = myPlayerRecs.GetPlayerForID(iThisPlayer)

                sAssists = ""
                sAssistPlayerIDs = ""
                sSQL = "SELECT Assist_ID, Player_ID, " & _
                               " (SELECT Player_Name FROM Players WHERE Player_ID = Assists.Player_ID) " & _
                               "AS Assist_Player_Name " & _
                               "FROM Assists WHERE Goal_ID = " & iGoalID
                db.ExecSQL(sSQL, iAssists, dsAssists)
                If iAssists > 0 Then
                    For iAssistRow As Integer = 0 To dsAssists.Tables(0).Rows.Count - 1
                        ' This list carries Player_ID values from the Assists rows.
                        sAssistPlayerIDs &= If(sAssistPlayerIDs = "", "", ",") & util.DsIntField(dsAssists.Tables(0), iAssistRow, "Player_ID", 0)
                        sAssists &= If(sAssists = "", "", ",") & util.DsStrField(dsAssists.Tables(0), iAssistRow, "Assist_Player_Name")
                    Next
                End If
                myGoalRec = New clsGoalResults(myPlayerRec, _
                                               util.DsStrField(ds.Tables(0), iRow, "Break_Number"), _
                                               util.DsStrField(ds.Tables(0), iRow, "Game_Time"), _
                                               sAssists, _
                                               If(util.DsIntField(ds.Tables(0), iRow, "Is_Our_Team", 0) = True, True, False), _
                                               util.DsStrField(ds.Tables(0), iRow, "Goal_Description"), _
                                               sAssistPlayerIDs)
                colGoals.Add(myGoalRec)
            Next

            Return colGoals
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Same as the overload above but without the team filter, so both sides' goals for the break
    ''' come back mixed and ordered by game time.
    ''' </summary>
    Public Function GetGoalResultsForGameAndBreak(ByVal iGameID As Integer, ByVal iBreakNum As Integer) As List(Of clsGoalResults)
        Dim sSQL As String
        Dim ds As DataSet
        Try
            ds = New DataSet
            Dim myGoalRec As clsGoalResults
            Dim iPrevPlayer As Integer = -1
            Dim iThisPlayer As Integer = -1
            Dim colGoals As New List(Of clsGoalResults)
            Dim myPlayerRec As clsPlayerRec
            Dim myPlayerRecs As New clsPlayers
            Dim isOurTeam As Boolean
            Dim sAssists As String
            Dim sAssistPlayerIDs As String
            Dim iAssists As Integer
            Dim iGoalID As Integer
            Dim dsAssists As New DataSet

            sSQL = "SELECT Goal_ID, " & _
                   "Game_ID, Break_Number, Player_ID, Goals, Is_Our_Team, " & _
                   " (SELECT Player_Name FROM Players WHERE Player_ID = Goals.Player_ID) " & _
                   "AS Player_Name, Game_Time, Goal_Description" & _
                   " FROM Goals WHERE" & _
                   " Game_ID = " & iGameID & _
                   " AND Break_Number = " & iBreakNum & _
                   " ORDER BY Break_Number, Game_Time"

            db.ExecSQL(sSQL, , ds)
            For iRow As Integer = 0 To ds.Tables(0).Rows.Count - 1
                iThisPlayer = util.DsIntField(ds.Tables(0), iRow, "Player_ID", -1)
                iGoalID = util.DsIntField(ds.Tables(0), iRow, "Goal_ID", -1)
                myPlayerRec = New clsPlayerRec
                myPlayerRec = myPlayerRecs.GetPlayerForID(iThisPlayer)

                sAssists = ""
                sAssistPlayerIDs = ""
                sSQL = "SELECT Assist_ID, Player_ID, " & _
                               " (SELECT Player_Name FROM Players WHERE Player_ID = Assists.Player_ID) " & _
                               "AS Assist_Player_Name " & _
                               "FROM Assists WHERE Goal_ID = " & iGoalID
                db.ExecSQL(sSQL, iAssists, dsAssists)
                If iAssists > 0 Then
                    For iAssistRow As Integer = 0 To dsAssists.Tables(0).Rows.Count - 1
                        ' This list carries Player_ID values from the Assists rows.
                        sAssistPlayerIDs &= If(sAssistPlayerIDs = "", "", ",") & util.DsIntField(dsAssists.Tables(0), iAssistRow, "Player_ID", 0)
                        sAssists &= If(sAssists = "", "", ",") & util.DsStrField(dsAssists.Tables(0), iAssistRow, "Assist_Player_Name")
                    Next
                End If
                myGoalRec = New clsGoalResults(myPlayerRec, _
                                               util.DsStrField(ds.Tables(0), iRow, "Break_Number"), _
                                               util.DsStrField(ds.Tables(0), iRow, "Game_Time"), _
                                               sAssists, _
                                               If(util.DsIntField(ds.Tables(0), iRow, "Is_Our_Team", 0) = True, True, False), _
                                               util.DsStrField(ds.Tables(0), iRow, "Goal_Description"), _
                                               sAssistPlayerIDs)
                colGoals.Add(myGoalRec)
            Next

            Return colGoals
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Returns raw Goals rows for one break and one side as a DataTable, with the goal count
    ''' renamed Field_Value.
    ''' </summary>
    Public Function GetGoalsForGameAndBreak(ByVal iGameID As Integer, _
                                  ByVal bOurTeam As Boolean, _
                                  ByVal iBreak As Integer) As DataTable
        Dim sSQL As String
        Dim ds As DataSet
        Try
            ds = New DataSet
            ' Our team's query inner-joins Players, so a goal row whose Player_ID has no Players
            ' match is left out. The other team's query has no join and returns an empty
            ' Player_Name, keeping both column sets alike.
            If bOurTeam Then
                sSQL = "SELECT Goal_ID, " & _
               "Game_ID, Break_Number, Goals.Player_ID, Goals AS Field_Value, Is_Our_Team, Player_Name" & _
               " FROM Goals, Players WHERE" & _
               " Game_ID = " & iGameID & _
               " AND Break_Number = " & iBreak & _
               " AND Is_Our_Team = " & util.BoolValue(bOurTeam) & _
               " AND Players.Player_ID = Goals.Player_ID"
            Else
                sSQL = "SELECT Goal_ID, " & _
               "Game_ID, Break_Number, Player_ID, Goals AS Field_Value, Is_Our_Team, '' AS Player_Name" & _
               " FROM Goals WHERE" & _
               " Game_ID = " & iGameID & _
               " AND Break_Number = " & iBreak & _
               " AND Is_Our_Team = " & util.BoolValue(bOurTeam)
            End If
            db.ExecSQL(sSQL, , ds)
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Removes one side's goals for a game, then clears the assists whose goals are gone.
    ''' </summary>
    Public Sub DeleteGoalsForGame(ByVal iGameID As Integer, ByVal bOurTeam As Boolean)
        Dim sSQL As String
        Dim iRows As Integer
        Try
            sSQL = "DELETE FROM Goals WHERE Game_ID = " & iGameID & " AND Is_Our_Team = " & util.BoolValue(bOurTeam)
            db.ExecSQL(sSQL, iRows)
            ' Assists are removed only for goals of the game that no longer exist, so goals that
            ' remain keep their assists.
            sSQL = "DELETE FROM Assists WHERE Game_ID = " & iGameID & _
                " AND Goal_ID NOT IN (SELECT Goal_ID FROM Goals WHERE Game_ID = " & iGameID & ")"
            ' This must run after the goal delete above, because which assists it removes depends
            ' on the Goal_IDs still left for the game.
            db.ExecSQL(sSQL, iRows)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sums one player's goals in one game over all breaks; with no rows the empty result returns
    ''' 0.
    ''' </summary>
    Public Function GetGoalCountForGameAndPlayer(ByVal iGameID As Integer, ByVal iPlayerID As Integer) As Integer
        Try
            Dim sSQL As String
            Dim iTotalGoals As String = "0"
            sSQL = "SELECT SUM(Goals) FROM Goals WHERE " & _
            "Game_ID = " & iGameID & " AND Player_ID = " & iPlayerID
            db.ExecScalarSQL(sSQL, iTotalGoals)
            Return IIf(iTotalGoals <> "", iTotalGoals, 0)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Sums one player's goals over every game of a season, reaching Season_ID through the Games
    ''' join on Game_ID.
    ''' </summary>
    Public Function GetGoalCountForSeasonAndPlayer(ByVal iSeasonID As Integer, ByVal iPlayerID As Integer) As Integer
        Try
            Dim sSQL As String
            Dim iTotalGoals As String = "0"
            sSQL = "SELECT SUM(Goals) FROM Goals, Games" & _
                    " WHERE Games.Season_ID = " & iSeasonID & _
                    " AND Goals.Player_ID = " & iPlayerID & _
                    " AND Games.Game_ID = Goals.Game_ID"
            db.ExecScalarSQL(sSQL, iTotalGoals)
            Return IIf(iTotalGoals <> "", iTotalGoals, 0)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Counts Assists rows instead of summing a column, since each Assists row stands for one
    ''' assist. Example: three Assists rows for the player in the season's games return 3.
    ''' </summary>
    Public Function GetAssistCountForSeasonAndPlayer(ByVal iSeasonID As Integer, ByVal iPlayerID As Integer) As Integer
        Try
            Dim sSQL As String
            Dim iTotalAssists As String = "0"
            sSQL = "SELECT COUNT(*) FROM Assists, Games" & _
                    " WHERE Games.Season_ID = " & iSeasonID & _
                    " AND Assists.Player_ID = " & iPlayerID & _
                    " AND Games.Game_ID = Assists.Game_ID"
            db.ExecScalarSQL(sSQL, iTotalAssists)
            Return IIf(iTotalAssists <> "", iTotalAssists, 0)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns one player's raw Goals rows for a season; the goal count appears twice, under its
    ''' own name and as Field_Value, the alias GetGoalsForGameAndBreak also uses.
    ''' </summary>
    Public Function GetGoalsForSeasonIDAndPlayerID(ByVal iSeasonID As Integer, ByVal iPlayerID As Integer) As DataTable
        Dim sSQL As String
        Dim iRows As Integer
        Try
            Dim ds As New DataSet
            sSQL = "SELECT Goal_ID, " & _
               "Goals.Game_ID, Break_Number, Player_ID, Goals, Is_Our_Team, Goals AS Field_Value" & _
               " FROM Goals, Games WHERE" & _
               " Games.Season_ID = " & iSeasonID & _
                   " AND Goals.Player_ID = " & iPlayerID & _
                   " AND Games.Game_ID = Goals.Game_ID"

            db.ExecSQL(sSQL, iRows, ds)
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Builds one side's season goals by break. For our team it first seeds a zero record per
    ''' season player, then reads grouped sums and writes each into that player's break column while
    ''' keeping running totals per break; a totals record goes last. For the other team every
    ''' grouped row lands in one record with Player_ID -1.
    ''' </summary>
    Public Function GetGoalsForSeason(ByVal iSeasonID As Integer, ByVal bIsOurTeam As Boolean) As ObservableCollection(Of clsPlayerGoalTotals)
        Dim sSQL As String
        Dim myReader As OleDb.OleDbDataReader = Nothing
        Try
            Dim myGoalRec As clsPlayerGoalTotals
            Dim colGoals As New ObservableCollection(Of clsPlayerGoalTotals)
            Dim iBreakNum As Integer = 0
            Dim myPlayerRecs As New clsPlayers
            Dim myPlayerRec As clsPlayerRec
            Dim colPlayers As New ObservableCollection(Of clsPlayerRec)
            Dim myOtherTeamTotals As New clsPlayerGoalTotals
            Dim iPlayerID As Integer = 0
            Dim iAwayGoals1 As Integer = 0
            Dim iAwayGoals2 As Integer = 0
            Dim iAwayGoals3 As Integer = 0
            Dim iAwayGoals4 As Integer = 0

            If bIsOurTeam Then
                colPlayers = myPlayerRecs.GetPlayersForSeasonID(iSeasonID, False)
                'Loop thru player list for our team and create a 
                'Goal record for each
                For Each myPlayerRec In colPlayers
                    myGoalRec = New clsPlayerGoalTotals
                    myGoalRec.Player_ID = myPlayerRec.Player_ID
                    myGoalRec.Player_Name = myPlayerRec.Player_Name
                    colGoals.Add(myGoalRec)
                Next
            End If
            'Get ready to read the Goals,  sum totals grouped by Player Break 
            sSQL = "SELECT Goals.Player_ID, Sum(Goals) AS SumGoals, Break_Number FROM Goals, Games " & _
                   "WHERE Games.Season_ID = " & iSeasonID & _
                   " AND Games.Game_ID = Goals.Game_ID" & _
                   " AND Goals.Is_Our_Team = " & CStr(bIsOurTeam) & _
                   " GROUP BY Goals.Player_ID, Goals.Break_Number" & _
                   " ORDER BY Player_ID, Goals.Break_Number"
            ' The team flag goes in through CStr, which produces the words True or False, not
            ' util.BoolValue as the other queries use. The reader stays open for the loop and is
            ' closed in Finally, also on error.
            myReader = db.ExecSQL_DR(sSQL)
            Do While myReader.Read
                iPlayerID = util.RdrIntField(myReader, "Player_ID", 0)
                iBreakNum = util.RdrIntField(myReader, "Break_Number", 0)
                ' The lookup takes the first record with this Player_ID; a grouped row for a
                ' player missing from the seeded list leaves the query empty and indexing (0)
                ' throws, which ends the method through Catch.
                If bIsOurTeam Then
                    'Find the correct Player, 
                    Dim myGoalTotals As IEnumerable(Of clsPlayerGoalTotals) = (From myGoalTotal In colGoals _
                                             Where myGoalTotal.Player_ID = iPlayerID).Select(Function(myGoalTotal) myGoalTotal)

                    'then set the correct column for the sum of goals by break
                    Select Case iBreakNum
                        Case 1
                            myGoalTotals(0).Break_1_Total = util.RdrIntField(myReader, "SumGoals", 0)
                            ' These counters add up all our players' sums per break for the totals
                            ' record added after the loop. Example: break-1 sums of 2 and 3 give
                            ' 5.
                            iAwayGoals1 += myGoalTotals(0).Break_1_Total
                        Case 2
                            myGoalTotals(0).Break_2_Total = util.RdrIntField(myReader, "SumGoals", 0)
                            iAwayGoals2 += myGoalTotals(0).Break_2_Total
                        Case 3
                            myGoalTotals(0).Break_3_Total = util.RdrIntField(myReader, "SumGoals", 0)
                            iAwayGoals3 += myGoalTotals(0).Break_3_Total
                        Case 4
                            myGoalTotals(0).Break_4_Total = util.RdrIntField(myReader, "SumGoals", 0)
                            iAwayGoals4 += myGoalTotals(0).Break_4_Total
                    End Select
                Else
                    'Put all away team goals in one rec
                    'set Player_ID to -1 and Player_Name to blank
                    'which tells the datagrid not to display them
                    myOtherTeamTotals.Player_ID = -1
                    myOtherTeamTotals.Player_Name = ""
                    ' The other team's rows have no Player_ID, so grouping gives at most one row
                    ' per break and each assignment fills a distinct column.
                    Select Case iBreakNum
                        Case 1
                            myOtherTeamTotals.Break_1_Total = util.RdrIntField(myReader, "SumGoals", 0)
                        Case 2
                            myOtherTeamTotals.Break_2_Total = util.RdrIntField(myReader, "SumGoals", 0)
                        Case 3
                            myOtherTeamTotals.Break_3_Total = util.RdrIntField(myReader, "SumGoals", 0)
                        Case 4
                            myOtherTeamTotals.Break_4_Total = util.RdrIntField(myReader, "SumGoals", 0)
                    End Select
                End If
            Loop
            ' Other team: the single collapsed record. Our team: the seeded players followed by a
            ' totals record whose Player_ID and Player_Name keep their defaults.
            If Not bIsOurTeam Then
                colGoals.Add(myOtherTeamTotals)
            Else
                myGoalRec = New clsPlayerGoalTotals
                myGoalRec.Break_1_Total = iAwayGoals1
                myGoalRec.Break_2_Total = iAwayGoals2
                myGoalRec.Break_3_Total = iAwayGoals3
                myGoalRec.Break_4_Total = iAwayGoals4
                colGoals.Add(myGoalRec)
            End If

            Return colGoals
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        Finally
            ' Runs on success and on error, so the reader opened above is always closed once it
            ' was created.
            If myReader IsNot Nothing Then
                myReader.Close()
                myReader = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Counts one assist per Assists row, grouped by the break of the goal it belongs to. The query
    ''' does not filter on team, so every assisting Player_ID must be among the seeded season
    ''' players or the lookup below throws. Assists are kept for our goals only, so for the other
    ''' team only the totals record is returned, at zero.
    ''' </summary>
    Public Function GetAssistsForSeason(ByVal iSeasonID As Integer, ByVal bIsOurTeam As Boolean) As ObservableCollection(Of clsPlayerGoalTotals)
        Dim sSQL As String
        Dim myReader As OleDb.OleDbDataReader = Nothing
        Try
            Dim myAssistRec As clsPlayerGoalTotals
            Dim colAssists As New ObservableCollection(Of clsPlayerGoalTotals)
            Dim iBreakNum As Integer = 0
            Dim myPlayerRecs As New clsPlayers
            Dim myPlayerRec As clsPlayerRec
            Dim colPlayers As New ObservableCollection(Of clsPlayerRec)
            Dim iPlayerID As Integer = 0
            Dim iAwayAssists1 As Integer = 0
            Dim iAwayAssists2 As Integer = 0
            Dim iAwayAssists3 As Integer = 0
            Dim iAwayAssists4 As Integer = 0

            ' Seeds one zero record per season player, as GetGoalsForSeason does, so players with
            ' no assists still appear.
            If bIsOurTeam Then
                colPlayers = myPlayerRecs.GetPlayersForSeasonID(iSeasonID, False)
                'Loop thru player list for our team and create a 
                'Assists record for each
                For Each myPlayerRec In colPlayers
                    myAssistRec = New clsPlayerGoalTotals
                    myAssistRec.Player_ID = myPlayerRec.Player_ID
                    myAssistRec.Player_Name = myPlayerRec.Player_Name
                    colAssists.Add(myAssistRec)
                Next
            End If
            'Get ready to read the Goal records and join to Assist records,
            'then sum total assists grouped by Player and break 
            sSQL = "SELECT Assists.Player_ID, Count(*) AS SumAssists, Break_Number FROM Goals, Games, Assists " & _
                   "WHERE Games.Season_ID = " & iSeasonID & _
                   " AND Games.Game_ID = Goals.Game_ID" & _
                   " AND Goals.Game_ID = Assists.Game_ID" & _
                   " AND Goals.Goal_ID = Assists.Goal_ID" & _
                   " GROUP BY Assists.Player_ID, Goals.Break_Number" & _
                   " ORDER BY Assists.Player_ID, Goals.Break_Number"
            ' The query joins each Assists row to its goal on both Game_ID and Goal_ID to take the
            ' goal's Break_Number, then counts rows per player and break. Example: three assists
            ' by player 7 in break 2 come back as one row with SumAssists 3.
            myReader = db.ExecSQL_DR(sSQL)
            Do While myReader.Read
                ' Exiting before any field is read leaves all four counters at zero.
                If Not bIsOurTeam Then Exit Do
                iPlayerID = util.RdrIntField(myReader, "Player_ID", 0)
                iBreakNum = util.RdrIntField(myReader, "Break_Number", 0)
                'Find the correct Player, 
                Dim myAssistTotals As IEnumerable(Of clsPlayerGoalTotals) = (From myAssistTotal In colAssists _
                                         Where myAssistTotal.Player_ID = iPlayerID).Select(Function(myAssistTotal) myAssistTotal)

                'then set the correct column for the sum of assists by break
                Select Case iBreakNum
                    Case 1
                        myAssistTotals(0).Break_1_Total = util.RdrIntField(myReader, "SumAssists", 0)
                        ' As in GetGoalsForSeason, these counters sum every player's count per
                        ' break for the totals record.
                        iAwayAssists1 += myAssistTotals(0).Break_1_Total
                    Case 2
                        myAssistTotals(0).Break_2_Total = util.RdrIntField(myReader, "SumAssists", 0)
                        iAwayAssists2 += myAssistTotals(0).Break_2_Total
                    Case 3
                        myAssistTotals(0).Break_3_Total = util.RdrIntField(myReader, "SumAssists", 0)
                        iAwayAssists3 += myAssistTotals(0).Break_3_Total
                    Case 4
                        myAssistTotals(0).Break_4_Total = util.RdrIntField(myReader, "SumAssists", 0)
                        iAwayAssists4 += myAssistTotals(0).Break_4_Total
                End Select
            Loop
            ' The totals record is added for both sides, after any seeded players.
            myAssistRec = New clsPlayerGoalTotals
            myAssistRec.Break_1_Total = iAwayAssists1
            myAssistRec.Break_2_Total = iAwayAssists2
            myAssistRec.Break_3_Total = iAwayAssists3
            myAssistRec.Break_4_Total = iAwayAssists4
            colAssists.Add(myAssistRec)
            Return colAssists
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        Finally
            If myReader IsNot Nothing Then
                myReader.Close()
                myReader = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Game version of GetGoalsForSeason: it seeds our records only from players available for that
    ''' game, and sets Game_ID, Is_Our_Team and an Unchanged state on each record, so the records
    ''' carry every field AddGoals reads. The other team's goals collapse into one record with
    ''' Player_ID -1.
    ''' </summary>
    Public Function GetGoalsForGame(ByVal iSeasonID As Integer, ByVal iGameID As Integer, ByVal bIsOurTeam As Boolean) As ObservableCollection(Of clsPlayerGoalTotals)
        Dim sSQL As String
        Dim myReader As OleDb.OleDbDataReader = Nothing
        Try
            Dim myGoalRec As clsPlayerGoalTotals
            Dim colGoals As New ObservableCollection(Of clsPlayerGoalTotals)
            Dim iBreakNum As Integer = 0
            Dim myPlayerRecs As New clsPlayers
            Dim myPlayerRec As clsPlayerRec
            Dim colPlayers As New ObservableCollection(Of clsPlayerRec)
            Dim myOtherTeamTotals As New clsPlayerGoalTotals
            Dim iPlayerID As Integer = 0
            Dim iAwayGoals1 As Integer = 0
            Dim iAwayGoals2 As Integer = 0
            Dim iAwayGoals3 As Integer = 0
            Dim iAwayGoals4 As Integer = 0
            Dim myUnavailablePlayers As New clsUnavailablePlayers
            If bIsOurTeam Then
                ' Only players returned for this game get a record; a scorer left out of that list
                ' makes the lookup below throw.
                colPlayers = myUnavailablePlayers.GetAvailablePlayersForGame(iSeasonID, iGameID, False)
                'Loop thru player list for our team and create a 
                'Goal record for each
                For Each myPlayerRec In colPlayers
                    myGoalRec = New clsPlayerGoalTotals
                    myGoalRec.Player_ID = myPlayerRec.Player_ID
                    myGoalRec.Player_Name = myPlayerRec.Player_Name
                    myGoalRec.Game_ID = iGameID
                    myGoalRec.Is_Our_Team = True
                    myGoalRec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                    colGoals.Add(myGoalRec)
                Next
            End If
            'Get ready to read the Goals,  sum totals grouped by Player and Break 
            sSQL = "SELECT " & _
                  "Player_ID, Sum(Goals) AS SumGoals, Break_Number FROM Goals " & _
                  "WHERE Game_ID = " & iGameID & _
                  " AND Goals.Is_Our_Team = " & CStr(bIsOurTeam) & _
                  " GROUP BY Player_ID, Break_Number" & _
                  " ORDER BY Player_ID, Break_Number"
            ' The query filters on Game_ID in Goals directly, so no Games join is needed; the
            ' grouping gives one row per player and break.
            myReader = db.ExecSQL_DR(sSQL)
            Do While myReader.Read
                iPlayerID = util.RdrIntField(myReader, "Player_ID", 0)
                iBreakNum = util.RdrIntField(myReader, "Break_Number", 0)
                ' As in the season version, the first seeded record with this Player_ID receives
                ' the sum, and an empty match throws on the (0) index.
                If bIsOurTeam Then
                    'Find the correct Player in col
                    Dim myGoalTotals As IEnumerable(Of clsPlayerGoalTotals) = (From myGoalTotal In colGoals _
                                                         Where myGoalTotal.Player_ID = iPlayerID).Select(Function(myGoalTotal) myGoalTotal)

                    'then set the correct column for the sum of goals by break
                    Select Case iBreakNum
                        Case 1
                            myGoalTotals(0).Break_1_Total = util.RdrIntField(myReader, "SumGoals", 0)
                            iAwayGoals1 += myGoalTotals(0).Break_1_Total
                        Case 2
                            myGoalTotals(0).Break_2_Total = util.RdrIntField(myReader, "SumGoals", 0)
                            iAwayGoals2 += myGoalTotals(0).Break_2_Total
                        Case 3
                            myGoalTotals(0).Break_3_Total = util.RdrIntField(myReader, "SumGoals", 0)
                            iAwayGoals3 += myGoalTotals(0).Break_3_Total
                        Case 4
                            myGoalTotals(0).Break_4_Total = util.RdrIntField(myReader, "SumGoals", 0)
                            iAwayGoals4 += myGoalTotals(0).Break_4_Total
                    End Select
                    ' Set again after the break column is filled, so records loaded with totals
                    ' count as not edited.
                    myGoalTotals(0).EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                Else
                    'Put all away team goals in one rec
                    'set Player_ID to -1 and Player_Name to blank
                    'which tells the datagrid not to display them
                    myOtherTeamTotals.Player_ID = -1
                    myOtherTeamTotals.Player_Name = ""
                    Select Case iBreakNum
                        Case 1
                            myOtherTeamTotals.Break_1_Total = util.RdrIntField(myReader, "SumGoals", 0)
                        Case 2
                            myOtherTeamTotals.Break_2_Total = util.RdrIntField(myReader, "SumGoals", 0)
                        Case 3
                            myOtherTeamTotals.Break_3_Total = util.RdrIntField(myReader, "SumGoals", 0)
                        Case 4
                            myOtherTeamTotals.Break_4_Total = util.RdrIntField(myReader, "SumGoals", 0)
                    End Select
                    myOtherTeamTotals.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                End If
            Loop
            ' The other-team record gets Game_ID and Is_Our_Team False here, after the loop, so it
            ' is complete for AddGoals even when no rows were read; in that case it holds zeros
            ' and Player_ID keeps its default.
            If Not bIsOurTeam Then
                myOtherTeamTotals.Game_ID = iGameID
                myOtherTeamTotals.Is_Our_Team = False
                myOtherTeamTotals.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                colGoals.Add(myOtherTeamTotals)
            Else
                ' The totals record gets no Game_ID, Player_ID or Is_Our_Team, unlike the player
                ' records above it.
                myGoalRec = New clsPlayerGoalTotals
                myGoalRec.Break_1_Total = iAwayGoals1
                myGoalRec.Break_2_Total = iAwayGoals2
                myGoalRec.Break_3_Total = iAwayGoals3
                myGoalRec.Break_4_Total = iAwayGoals4
                myGoalRec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                colGoals.Add(myGoalRec)
            End If

            Return colGoals
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        Finally
            If myReader IsNot Nothing Then
                myReader.Close()
                myReader = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sums one side's goals over every game of a season through the Games join.
    ''' </summary>
    Public Function GetGoalCountForSeason(ByVal iSeasonID As Integer, ByVal bOurTeam As Boolean) As Integer
        Try
            Dim sSQL As String
            Dim iTotalGoals As String = "0"
            sSQL = "SELECT SUM(Goals) FROM Goals, Games" & _
                    " WHERE Games.Season_ID = " & iSeasonID & _
                    " AND Goals.Game_ID = Games.Game_ID" & _
                    " AND Goals.Is_Our_Team = " & util.BoolValue(bOurTeam)
            db.ExecScalarSQL(sSQL, iTotalGoals)
            Return IIf(iTotalGoals <> "", iTotalGoals, 0)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Sums one player's goals over every game in the table, with no season or team filter.
    ''' </summary>
    Public Function GetGoalCountForPlayer(ByVal iPlayerID As Integer) As Integer
        Try
            Dim sSQL As String
            Dim iTotalGoals As String = "0"
            sSQL = "SELECT SUM(Goals) FROM Goals WHERE" & _
                    " Player_ID = " & iPlayerID

            db.ExecScalarSQL(sSQL, iTotalGoals)
            Return IIf(iTotalGoals <> "", iTotalGoals, 0)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Sums one side's goals over all seasons of a team, chaining Seasons to Games by Season_ID and
    ''' Games to Goals by Game_ID.
    ''' </summary>
    Public Function GetGoalCountForTeamID(ByVal iTeamID As Integer, ByVal bOurTeam As Boolean) As Integer
        Try
            Dim sSQL As String
            Dim iTotalGoals As String = "0"
            sSQL = "SELECT SUM(Goals) FROM Goals, Games, Seasons WHERE Seasons.Team_ID = " & iTeamID & _
                    " AND Games.Season_ID = Seasons.Season_ID " & _
                    " AND Goals.Game_ID = Games.Game_ID " & _
                    " AND Goals.Is_Our_Team = " & util.BoolValue(bOurTeam)
            db.ExecScalarSQL(sSQL, iTotalGoals)
            Return IIf(iTotalGoals <> "", iTotalGoals, 0)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns one row per game of the season with both sides' sums from correlated subqueries and
    ''' 0 or 1 flags for won, lost and tied. won and lost treat a missing sum as 0 through IsNull;
    ''' tied compares the raw sums, so it is 1 only when both sides have goal rows with equal
    ''' totals. Example: our_goals 3 and their_goals empty give won 1, lost 0, tied 0.
    ''' </summary>
    Public Function GetGameGoalsForSeason(ByVal iSeasonID As Integer) As DataTable
        Dim sSQL As String
        Dim iRows As Integer
        Try
            Dim ds As New DataSet
            sSQL = "SELECT Game_ID, " & _
                   "(SELECT SUM(Goals) FROM Goals WHERE Game_ID = Games.Game_ID AND Is_Our_Team = " & util.BoolValue(True) & ") " & _
                   "AS our_goals, " & _
                   "(SELECT SUM(Goals) FROM Goals WHERE Game_ID = Games.Game_ID AND Is_Our_Team = " & util.BoolValue(False) & ") " & _
                   "AS their_goals, " & _
                   "IIf(IIf(IsNull(our_goals),0,our_goals)>IIf(IsNull(their_goals),0,their_goals),1,0) AS won, " & _
                   "IIf(IIf(IsNull(our_goals),0,our_goals)<IIf(IsNull(their_goals),0,their_goals),1,0) AS lost, " & _
                   "IIf(our_goals=their_goals,1,0) AS tied " & _
                   "FROM Games WHERE Season_ID= " & iSeasonID & " ORDER BY Game_ID"
            ' Rows come back in Game_ID order, one per game of the season even when a game has no
            ' goal rows.
            db.ExecSQL(sSQL, iRows, ds)
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Same per-game sums and flags as GetGameGoalsForSeason, over all seasons of a team through
    ''' the Seasons join.
    ''' </summary>
    Public Function GetGameGoalsForTeam(ByVal iTeamID As Integer) As DataTable
        Dim sSQL As String
        Dim iRows As Integer
        Try
            Dim ds As New DataSet
            sSQL = "SELECT Game_ID, " & _
                   "(SELECT SUM(Goals) FROM Goals WHERE Game_ID = Games.Game_ID AND Is_Our_Team = " & util.BoolValue(True) & ") " & _
                   "AS our_goals, " & _
                   "(SELECT SUM(Goals) FROM Goals WHERE Game_ID = Games.Game_ID AND Is_Our_Team = " & util.BoolValue(False) & ") " & _
                   "AS their_goals, " & _
                   "IIf(IIf(IsNull(our_goals),0,our_goals)>IIf(IsNull(their_goals),0,their_goals),1,0) AS won, " & _
                   "IIf(IIf(IsNull(our_goals),0,our_goals)<IIf(IsNull(their_goals),0,their_goals),1,0) AS lost, " & _
                   "IIf(our_goals=their_goals,1,0) AS tied " & _
                   "FROM Games, Seasons " & _
                   "WHERE Team_ID = " & iTeamID & " AND Games.Season_ID = Seasons.Season_ID ORDER BY Game_ID"
            db.ExecSQL(sSQL, iRows, ds)
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Reports our goals per position group across a list of seasons and returns the overall total
    ''' through iTotalGoals. Each goal is credited to the group of the position its scorer held in
    ''' that game and break in PLAYER_POSITIONS, so goals without a matching position row count in
    ''' the total but in no group.
    ''' </summary>
    Public Function GetGroupGoalCounts(ByVal iaSeasonIDs As ArrayList, _
                                       ByRef iTotalGoals As Integer) As DataTable
        Dim sSQL As String
        Dim iRows As Integer
        Try
            Dim ds As New DataSet
            Dim sSeasonIDs As String = ""
            Dim sResults As String = ""
            Dim iSeasonNum As Integer

            ' An empty list is rejected before any SQL is built.
            If iaSeasonIDs.Count < 1 Then _
                Throw New Exception("Programming Error! Season ID not passed in to method.")
            ' For Each converts each ArrayList element to Integer. Example: elements 3, 5 and 8
            ' give "3, 5, 8" for the IN list used by both queries.
            For Each iSeasonNum In iaSeasonIDs
                If sSeasonIDs = "" Then
                    sSeasonIDs &= CStr(iSeasonNum)
                Else
                    sSeasonIDs &= ", " & CStr(iSeasonNum)
                End If
            Next

            sSQL = "SELECT SUM(Goals) FROM Games, Goals" & _
                    " WHERE Games.Season_ID IN (" & sSeasonIDs & ")" & _
                    " AND Goals.Game_ID = Games.Game_ID" & _
                    " AND Goals.Is_Our_Team = True"
            ' This total, or 0 when the result is empty, becomes the divisor written into the next
            ' query.
            db.ExecScalarSQL(sSQL, sResults)
            If sResults <> "" Then
                iTotalGoals = CInt(sResults)
            Else : iTotalGoals = 0
            End If

            ' Percentage is the group's sum divided by the total times 100, then formatted and
            ' given a percent sign. Example: 6 of 24 goals gives 25 before formatting.
            sSQL = "SELECT SUM(GOALS) AS Total_Goals, " & _
                    "Group_Name, " & _
                    "FORMAT((Total_Goals / " & iTotalGoals & ") * 100, " & _
                    "'##.##') + '%'  AS Percentage" & _
                     " FROM Goals, GAMES, PLAYER_POSITIONS, POSITIONS, GROUPS " & _
                     "WHERE GAMES.SEASON_ID IN (" & sSeasonIDs & ") " & _
                     "AND GOALS.GAME_ID = GAMES.GAME_ID " & _
                     "AND GOALS.IS_OUR_TEAM = TRUE " & _
                     "AND PLAYER_POSITIONS.GAME_ID = GOALS.GAME_ID " & _
                     "AND PLAYER_POSITIONS.BREAK_NUMBER = GOALS.BREAK_NUMBER " & _
                     "AND PLAYER_POSITIONS.PLAYER_ID = GOALS.PLAYER_ID " & _
                     "AND POSITIONS.POSITION_ID = PLAYER_POSITIONS.POSITION_ID " & _
                     "AND GROUPS.GROUP_ID = POSITIONS.GROUP_ID " & _
                    "GROUP BY GROUP_NAME"
            ' Returns one row per group name with Total_Goals and Percentage; iTotalGoals has
            ' already been set for the caller.
            db.ExecSQL(sSQL, iRows, ds)
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Function

End Class
