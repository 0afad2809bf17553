''' <summary>
''' Reads and writes practice plans and per-player absence rows in an Access database. It builds SQL
''' text and passes it to clsDataAccess, with clsUtilityLib quoting strings, formatting dates and
''' reading typed fields. InsertPlan and UpdatePlan write a clsPracticeRec and, on success, reset
''' its EntityState to Unchanged and refresh its row-header notifications so the bound row stops
''' showing as edited. The list readers build clsPracticeRec or clsAllPracticeRec collections from a
''' data reader that is closed in each Finally block, while GetPlanForID fills one record from a
''' DataSet. Absence is stored as the presence of a Practice_No_Attendance row, so a player counts
''' as attending unless such a row links them to the practice. Every method wraps failures in a new
''' exception whose message is prefixed with the class and method name.
''' </summary>
Public Class clsPracticePlan
    Dim db As clsDataAccess
    Dim util As clsUtilityLib

    Public Sub New()
        Try
            db = New clsDataAccess
            util = New clsUtilityLib
        Catch ex As Exception
            ' Prefixes the failure with the class and method name plus "->" and keeps the original
            ' as InnerException; in a constructor GetCurrentMethod reports ".ctor", so a failure
            ' here reads "clsPracticePlan..ctor->" followed by the inner message, and nested calls
            ' chain such prefixes.
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Sub

    Public Function InsertPlan(ByVal myRec As clsPracticeRec) As Integer
        Dim sSQL As String
        Dim iRecCount As Integer
        Dim sPlanID As String

        Try
            'LastModifiedDate is automatically maintained by MS-Access, do not set.

            sPlanID = ""
            ' -1 is the unset Season_ID left by the clsPracticeRec constructor, so an insert
            ' without a season is rejected before any SQL is built.
            If myRec.Season_ID = -1 Then
                Throw New Exception("Programming Error! No Season ID passed in to method.")
            End If

            'Insert the record
            sSQL = "INSERT INTO Practice_Plans (Season_ID, " & _
                   "Practice_Date, " & _
                   "Short_Description, " & _
                   "Plan, " & _
                   "Comments) " & _
                   "VALUES (" & _
                   myRec.Season_ID & ", " & _
                   "'" & util.FormatDate(myRec.Practice_Date) & "', " & _
                   "'" & util.AddApostrophe(myRec.Short_Description) & "', " & _
                   "'" & util.AddApostrophe(myRec.Plan) & "', " & _
                   "'" & util.AddApostrophe(myRec.Comments) & "')"

            ' iRecCount comes back with the affected row count, and no DataSet is wanted for a
            ' non-query; a count of zero leaves sPlanID empty.
            db.ExecSQL(sSQL, iRecCount, Nothing)

            If iRecCount > 0 Then
                'Get the new plan ID, to return back to caller
                sSQL = "SELECT MAX(Practice_Plan_ID) FROM Practice_Plans"
                ' Takes the highest Practice_Plan_ID as the new row's key, which relies on the
                ' newest insert holding the largest ID; the scalar arrives as a string.
                db.ExecScalarSQL(sSQL, sPlanID)
                ' The string ID is converted to the Integer property on assignment.
                myRec.Practice_Plan_ID = sPlanID
                'Initialize the object with it's new from database state
                myRec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                ' Must follow the EntityState reset so bound controls re-read RowHeaderColor and
                ' Mod_Ctrl_Visibility from the now clean state.
                myRec.RowHeaderPropChange()
            End If

            ' Returns the new ID, or -1 when the insert reported no rows; IIf yields Object, which
            ' is converted to Integer on return.
            Return IIf(sPlanID <> "", sPlanID, -1)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Overwrites every editable column of the row whose Practice_Plan_ID matches myRec, Season_ID
    ''' included, so a plan can be moved to another season; a record still holding -1 matches no row
    ''' and False is returned.
    ''' </summary>
    Public Function UpdatePlan(ByVal myRec As clsPracticeRec) As Boolean
        Dim sSQL As String
        Dim iRecCount As Integer

        Try
            'LastModifiedDate is automatically maintained by MS-Access, do not set.

            sSQL = "UPDATE Practice_Plans SET " & _
                "Season_ID = " & myRec.Season_ID & ", " & _
                "Practice_Date = '" & util.FormatDate(myRec.Practice_Date) & "', " & _
                "Short_Description = '" & util.AddApostrophe(myRec.Short_Description) & "', " & _
                "Plan = '" & util.AddApostrophe(myRec.Plan) & "', " & _
                "Comments = '" & util.AddApostrophe(myRec.Comments) & "' " & _
                "WHERE Practice_Plan_ID = " & myRec.Practice_Plan_ID

            db.ExecSQL(sSQL, iRecCount, Nothing)

            ' The record is marked Unchanged only when a row was actually updated; on False it
            ' keeps its current state.
            If iRecCount > 0 Then
                'Initialize the object with it's new from database state
                myRec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                myRec.RowHeaderPropChange()
            End If

            Return iRecCount > 0
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns a new clsPracticeRec even when no row matches, in which case both IDs stay -1 and
    ''' the other fields keep their defaults.
    ''' </summary>
    Public Function GetPlanForID(iPlanID As Integer) As clsPracticeRec
        Dim sSQL As String
        Dim iRecCount As Integer
        Dim ds As New DataSet
        Dim myRec As New clsPracticeRec

        Try
            'get the Plan record for the ID passed in
            sSQL = "SELECT Practice_Plan_ID, Season_ID, Practice_Date, " & _
                "Short_Description, Plan, Comments " & _
                "FROM Practice_Plans " & _
                "WHERE Practice_Plan_ID = " & iPlanID
            ' Fills ds with the result set; only row 0 of the first table is read below.
            db.ExecSQL(sSQL, iRecCount, ds)

            If iRecCount > 0 Then
                ' Null integer columns fall back to 0.
                myRec.Practice_Plan_ID = util.DsIntField(ds.Tables(0), 0, "Practice_Plan_ID", 0)
                myRec.Season_ID = util.DsIntField(ds.Tables(0), 0, "Season_ID", 0)
                ' The stored date text is wrapped in # signs, the VB date-literal delimiters,
                ' before being assigned to the Date-typed property.
                myRec.Practice_Date = "#" & util.DsStrField(ds.Tables(0), 0, "Practice_Date", False, Nothing) & "#"
                ' Each assignment runs through the change-tracking setters of clsPracticeRec, and
                ' this method does not reset EntityState afterward.
                myRec.Short_Description = util.DsStrField(ds.Tables(0), 0, "Short_Description", False, Nothing)
                myRec.Plan = util.DsStrField(ds.Tables(0), 0, "Plan", False, Nothing)
                myRec.Comments = util.DsStrField(ds.Tables(0), 0, "Comments", False, Nothing)
            End If

            Return myRec
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Lists one season's plans oldest first; with bLimitByTodaysDate set, only plans up to the
    ''' present are returned.
    ''' </summary>
    Public Function GetPracticesForSeason(ByVal iSeasonID As Integer, _
                                          Optional ByVal bLimitByTodaysDate As Boolean = False) As ObjectModel.ObservableCollection(Of clsPracticeRec)
        Dim sSQL As String
        Dim rdr As OleDb.OleDbDataReader = Nothing
        Dim blah As New ObjectModel.ObservableCollection(Of clsPracticeRec)
        Dim myRec As clsPracticeRec
        Dim sWhereStr As String = ""

        Try
            ' Now is evaluated by Access when the query runs, so the cut-off includes the current
            ' time of day.
            If bLimitByTodaysDate = True Then sWhereStr = " AND Practice_Date <= Now "
            sSQL = "SELECT Practice_Plan_ID, Season_ID, Practice_Date, " & _
                "Short_Description, Plan, Comments " & _
                "FROM Practice_Plans " & _
                "WHERE Season_ID = " & iSeasonID & " " & sWhereStr & "" & _
                "ORDER BY Practice_Date ASC"
            rdr = db.ExecSQL_DR(sSQL)

            Do While rdr.Read
                myRec = New clsPracticeRec
                myRec.Practice_Plan_ID = util.RdrIntField(rdr, "Practice_Plan_ID", 0)
                ' Taken from the argument rather than the reader, because the WHERE clause
                ' guarantees every row belongs to this season.
                myRec.Season_ID = iSeasonID
                myRec.Practice_Date = util.RdrDtField(rdr, "Practice_Date")
                myRec.Short_Description = util.RdrStrField(rdr, "Short_Description", False, Nothing)
                myRec.Plan = util.RdrStrField(rdr, "Plan", False, Nothing)
                myRec.Comments = util.RdrStrField(rdr, "Comments", False, Nothing)
                blah.Add(myRec)
            Loop

            Return blah
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        Finally
            ' Runs on success and failure alike, so the reader is closed even when a row fails to
            ' load.
            If Not (rdr Is Nothing) Then
                rdr.Close()
                rdr = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists plans in one calendar month across all seasons, joined through Seasons to Teams to
    ''' pick up each plan's Team_Color; sWhereStr is pasted in after the join conditions, so a
    ''' non-empty value must begin with its own AND.
    ''' </summary>
    Public Function GetPracticesForMonth(ByVal iMonth As Integer, ByVal iYear As Integer, _
                                         Optional ByVal sWhereStr As String = "") As ObjectModel.ObservableCollection(Of clsPracticeRec)
        Dim sSQL As String
        Dim rdr As OleDb.OleDbDataReader = Nothing
        Dim blah As New ObjectModel.ObservableCollection(Of clsPracticeRec)
        Dim myRec As clsPracticeRec

        Try
            ' Format with 'yyyy' and 'M' yields the year and the month without a leading zero, so
            ' a March practice gives '3' and matches iMonth = 3; Season_ID is qualified because
            ' both Practice_Plans and Seasons carry that column.
            sSQL = "SELECT Practice_Plan_ID, Practice_Plans.Season_ID, Practice_Date, " & _
                "Short_Description, Plan, Comments, Team_Color " & _
                "FROM Practice_Plans, Seasons, Teams " & _
                "WHERE Format(Practice_Date, 'yyyy') = " & iYear & " " & _
                "AND Format(Practice_Date, 'M') = " & iMonth & " " & _
                "AND Seasons.Season_ID = Practice_Plans.Season_ID " & _
                "AND Teams.Team_ID = Seasons.Team_ID " & _
                "" & sWhereStr & " " & _
                "ORDER BY Practice_Date ASC"
            rdr = db.ExecSQL_DR(sSQL)

            Do While rdr.Read
                myRec = New clsPracticeRec
                myRec.Practice_Plan_ID = util.RdrIntField(rdr, "Practice_Plan_ID", 0)
                ' Read from the row here, unlike GetPracticesForSeason, because a month can span
                ' several seasons.
                myRec.Season_ID = util.RdrIntField(rdr, "Season_ID", 0)
                myRec.Practice_Date = util.RdrDtField(rdr, "Practice_Date")
                myRec.Short_Description = util.RdrStrField(rdr, "Short_Description", False, Nothing)
                myRec.Plan = util.RdrStrField(rdr, "Plan", False, Nothing)
                myRec.Comments = util.RdrStrField(rdr, "Comments", False, Nothing)
                myRec.Team_Color = util.RdrStrField(rdr, "Team_Color", False, Nothing)
                blah.Add(myRec)
            Loop

            Return blah
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        Finally
            If Not (rdr Is Nothing) Then
                rdr.Close()
                rdr = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Removes only the Practice_Plans row; the plan's absence rows are removed separately through
    ''' DeleteNoAttendanceRecords. An unknown ID deletes nothing and raises no error.
    ''' </summary>
    Public Sub DeletePlan(ByVal iPlanID As Integer)
        Dim sSQL As String
        Dim iRecCount As Integer

        Try
            sSQL = "DELETE FROM Practice_Plans WHERE Practice_Plan_ID = " & iPlanID
            db.ExecSQL(sSQL, iRecCount, Nothing)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Records that a player missed a practice by inserting one linking row; returns True when the
    ''' row was written.
    ''' </summary>
    Public Function AddNoAttendanceRecord(ByVal iPracticeID As Integer, ByVal myRec As clsPlayerRec) As Boolean
        Dim sSQL As String
        Dim iRecCount As Integer

        ' A Nothing myRec throws when Player_ID is read in the check below and reaches the caller
        ' wrapped by the Catch; -1 in either ID is the unset value and is rejected before any SQL
        ' is built.
        Try
            'LastModifiedDate is automatically maintained by MS-Access, do not set.

            If iPracticeID = -1 Or myRec.Player_ID = -1 Then
                Throw New Exception("Programming Error! Pracitce ID or Player ID not passed in to method.")
            End If

            'Insert the record
            sSQL = "INSERT INTO Practice_No_Attendance (Practice_Plan_ID, " & _
                   "Player_ID) " & _
                   "VALUES (" & _
                   iPracticeID & ", " & _
                   myRec.Player_ID & ")"

            db.ExecSQL(sSQL, iRecCount, Nothing)

            Return iRecCount > 0
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Clears every absence row for one practice, which marks all players as attending; False only
    ''' means there were none, not a failure.
    ''' </summary>
    Public Function DeleteNoAttendanceRecords(ByVal iPracticeID As Integer) As Boolean
        Dim sSQL As String
        Dim iRecCount As Integer

        Try
            sSQL = "DELETE FROM Practice_No_Attendance WHERE Practice_Plan_ID = " & iPracticeID
            db.ExecSQL(sSQL, iRecCount, Nothing)

            Return iRecCount > 0
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Returns the IDs of players recorded absent from the practice, empty when everyone attended;
    ''' a null Player_ID becomes 0.
    ''' </summary>
    Public Function GetNoAttendanceRecords(ByVal iPracticeID As Integer) As List(Of Integer)
        Dim sSQL As String
        Dim rdr As OleDb.OleDbDataReader = Nothing
        Dim lstPlayerIDs As New List(Of Integer)

        Try
            sSQL = "SELECT Player_ID FROM Practice_No_Attendance WHERE Practice_Plan_ID = " & iPracticeID
            rdr = db.ExecSQL_DR(sSQL)

            Do While rdr.Read
                lstPlayerIDs.Add(util.RdrIntField(rdr, "Player_ID", 0))
            Loop

            Return lstPlayerIDs
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        Finally
            If Not (rdr Is Nothing) Then
                rdr.Close()
                rdr = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Attendance is the inverse of an absence row: a non-empty scalar means a row exists and the
    ''' player is reported absent. For example, with no Practice_No_Attendance row for the pair,
    ''' sResult stays "" and True is returned.
    ''' </summary>
    Public Function DidPlayerAttendPractice(iPracticeID As Integer, iPlayerID As Integer) As Boolean
        Dim sSQL As String
        Dim sResult As String = ""
        Dim lstPlayerIDs As New List(Of Integer)

        Try
            sSQL = "SELECT Player_ID FROM Practice_No_Attendance WHERE Practice_Plan_ID = " & iPracticeID & _
                   " AND Player_ID = " & iPlayerID
            db.ExecScalarSQL(sSQL, sResult)

            Return IIf(sResult <> "", False, True)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Counts a player's absences within one season by joining absence rows to plans on
    ''' Practice_Plan_ID and filtering on the plan's Season_ID.
    ''' </summary>
    Public Function GetNoPracticeCountForSeasonAndPlayer(iSeasonID As Integer, iPlayerID As Integer) As Integer
        Dim sSQL As String
        Dim sResult As String = ""

        Try
            sSQL = "SELECT Count(*) FROM Practice_No_Attendance attend, Practice_Plans plan " & _
                   "WHERE plan.Season_ID = " & iSeasonID & _
                   " AND attend.Practice_Plan_ID = plan.Practice_Plan_ID" & _
                   " AND attend.Player_ID = " & iPlayerID
            db.ExecScalarSQL(sSQL, sResult)

            ' An empty result is treated as zero absences; otherwise the count text is parsed.
            Return IIf(sResult <> "", Integer.Parse(sResult), 0)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Lists practices with their team and season names, filtered by the clause
    ''' InWhereClauseForList builds from lstTeamIDs, and sorted newest first by default.
    ''' </summary>
    Public Function GetAllPractices(Optional ByVal lstTeamIDs As List(Of Integer) = Nothing, _
                                    Optional bSortDescending As Boolean = True) As ObjectModel.ObservableCollection(Of clsAllPracticeRec)
        Dim sSQL As String
        Dim rdr As OleDb.OleDbDataReader = Nothing
        Dim g_lstAllPractices As New ObjectModel.ObservableCollection(Of clsAllPracticeRec)
        Dim myRec As clsAllPracticeRec
        Dim sWhereClause As String = ""
        Dim sSortOrder As String = "DESC"

        Try
            'get the practice description(s) for the given team(s)
            sSortOrder = IIf(bSortDescending = True, "DESC", "ASC")
            ' The clause sits between the join conditions and ORDER BY with nothing added around
            ' it, so when non-empty it must carry its own leading AND and trailing space.
            sWhereClause = util.InWhereClauseForList("Teams.Team_ID", lstTeamIDs)

            sSQL = "SELECT Teams.Team_ID, Teams.Team_Name, Seasons.Season_Name, " & _
                   "Season_Description, Practice_Plan_ID, Practice_Date, Short_Description, " & _
                   "Seasons.Season_ID " & _
                   "FROM Teams, Seasons, Practice_Plans " & _
                   "WHERE Seasons.Team_ID = Teams.Team_ID " & _
                   "AND Seasons.Season_ID = Practice_Plans.Season_ID " & _
                   "" & sWhereClause & _
                   "ORDER BY Practice_Date " & sSortOrder
            rdr = db.ExecSQL_DR(sSQL)

            Do While rdr.Read
                myRec = New clsAllPracticeRec
                ' Missing team and plan IDs default to -1 here, while Season_ID defaults to 0.
                myRec.Team_ID = util.RdrIntField(rdr, "Team_ID", -1)
                myRec.Team_Name = util.RdrStrField(rdr, "Team_Name", False, Nothing)
                myRec.Season_Name = util.RdrStrField(rdr, "Season_Name", False, Nothing)
                myRec.Season_Description = util.RdrStrField(rdr, "Season_Description", False, Nothing)
                myRec.Practice_Plan_ID = util.RdrIntField(rdr, "Practice_Plan_ID", -1)
                myRec.Practice_Date = util.RdrDtField(rdr, "Practice_Date")
                myRec.Short_Description = util.RdrStrField(rdr, "Short_Description", False, Nothing)
                myRec.Season_ID = util.RdrIntField(rdr, "Season_ID", 0)
                g_lstAllPractices.Add(myRec)
            Loop

            Return g_lstAllPractices
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        Finally
            If Not (rdr Is Nothing) Then
                rdr.Close()
                rdr = Nothing
            End If
        End Try
    End Function
End Class
