' Reads and writes games in the database through clsDataAccess, building SQL text by concatenation
' with clsUtilityLib helpers for quoting, dates and boolean literals. The list loaders create one
' clsGameRec per row and fill it through its setters. They then reset EntityState to Unchanged, so
' a freshly loaded record shows as clean. AddGame and UpdateGame likewise mark the record
' Unchanged and call RowHeaderPropChange after the write succeeds. Goal totals come from
' sub-queries over the Goals table, and per-player goal lists are fetched for each game through
' clsGoals. DeleteGame clears dependent tables before the game row.
Imports System.Collections.ObjectModel

Public Class clsGames
    Private db As clsDataAccess
    Private util As clsUtilityLib
    ''' <summary>
    ''' Supplies the per-player goal list attached to every game the list loaders return.
    ''' </summary>
    Private goal As clsGoals

    Public Sub New()
        Try
            Me.db = New clsDataAccess
            Me.util = New clsUtilityLib
            Me.goal = New clsGoals
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Inserts the record's fields, then reads the new ID back as the highest Game_ID in the table.
    ''' The result is True only when that ID is stored on the record and is above zero, so a failed
    ''' insert leaves Game_ID at -1 and returns False.
    ''' </summary>
    Public Function AddGame(ByVal myRec As clsGameRec) As Boolean
        Dim iRetVal As Integer
        Dim sSql As String
        Dim sLastIdentity As String
        Dim iLastIdentity As Integer

        Try
            ' Starts empty so that, if no value comes back, Integer.TryParse fails and the record
            ' keeps its old ID and state.
            sLastIdentity = ""
            'bld the sql and execute the Insert
            sSql = "INSERT INTO Games (Season_ID, Game_Date, Played_Against, Game_Number, Game_Plan, Game_Results) " & _
                   "VALUES (" & myRec.Season_ID & ", " & _
                              "'" & util.FormatDate(myRec.Game_Date) & "', " & _
                              "'" & util.AddApostrophe(myRec.Played_Against) & "', " & _
                              "" & myRec.Game_Number & ", " & _
                              "'" & util.AddApostrophe(myRec.Game_Plan) & "', " & _
                              "'" & util.AddApostrophe(myRec.Game_Results) & "')"

            ' iRetVal is read afterwards as the number of rows inserted; Nothing goes where other
            ' calls here pass a DataSet, since an insert returns no rows.
            db.ExecSQL(sSql, iRetVal, Nothing)
            'if a record was inserted, get the last identity value
            If iRetVal > 0 Then
                sSql = "SELECT MAX(Game_ID) FROM Games"
                Call db.ExecScalarSQL(sSql, sLastIdentity)
                If Integer.TryParse(sLastIdentity, iLastIdentity) Then
                    myRec.Game_ID = iLastIdentity
                    myRec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged 'reset the update flag
                    ' Refreshes the header bindings so that the asterisk, the green color and the
                    ' modify control clear now that the record is Unchanged.
                    myRec.RowHeaderPropChange()
                End If
            End If

            Return myRec.Game_ID > 0
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites all six data columns of the row matching Game_ID, with text passed through
    ''' AddApostrophe and the date through FormatDate, as in AddGame.
    ''' </summary>
    Public Function UpdateGame(ByVal myRec As clsGameRec) As Boolean
        Dim iRetVal As Integer
        Dim sSql As String

        Try
            'bld the sql and execute the Update
            sSql = "UPDATE Games SET " & _
                    "Season_ID = " & myRec.Season_ID & ", " & _
                    "Game_Date = '" & util.FormatDate(myRec.Game_Date) & "', " & _
                    "Played_Against = '" & util.AddApostrophe(myRec.Played_Against) & "', " & _
                    "Game_Number = " & myRec.Game_Number & ", " & _
                    "Game_Plan = '" & util.AddApostrophe(myRec.Game_Plan) & "', " & _
                    "Game_Results = '" & util.AddApostrophe(myRec.Game_Results) & "' " & _
                    "WHERE Game_ID = " & myRec.Game_ID

            db.ExecSQL(sSql, iRetVal, Nothing)

            ' The record is marked clean only when a row matched; a record whose Game_ID matches
            ' nothing, such as an unsaved one at -1, stays dirty and the call returns False.
            If iRetVal > 0 Then
                myRec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged 'reset the update flag
                myRec.RowHeaderPropChange()
            End If

            Return iRetVal > 0
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function
    Public Function GetGamesForSeason(ByVal iSeasonID As Integer) As ObservableCollection(Of clsGameRec)
        Dim rdr As System.Data.OleDb.OleDbDataReader = Nothing
        Dim sSql As String
        Dim tmpRec As clsGameRec

        Try
            Dim oc As New ObservableCollection(Of clsGameRec)
            ' Each sub-query sums the Goals rows of one side, chosen by the literal that
            ' util.BoolValue returns for True or False. A game with no goal rows for a side gives
            ' a NULL sum, which is read below through RdrIntField with 0 passed as the default.
            sSql = "SELECT Game_ID, Season_ID, Game_Date, Played_Against, Game_Number, Game_Plan, Game_Results, " & _
                   "(SELECT SUM(Goals) FROM Goals WHERE Goals.Game_ID = Games.Game_ID And Is_Our_Team = " & util.BoolValue(True) & ") AS Our_Goals, " & _
                   "(SELECT SUM(Goals) FROM Goals WHERE Goals.Game_ID = Games.Game_ID And Is_Our_Team = " & util.BoolValue(False) & ") AS Their_Goals " & _
                   "FROM Games " & _
                   "WHERE Season_ID = " & iSeasonID & " " & _
                   "ORDER BY Game_Date, Game_Number ASC"

            rdr = db.ExecSQL_DR(sSql)
            Do While rdr.Read
                tmpRec = New clsGameRec

                tmpRec.Game_ID = util.RdrIntField(rdr, "Game_ID", 0)
                ' Taken from the parameter rather than the row, since the WHERE clause makes them
                ' equal.
                tmpRec.Season_ID = iSeasonID
                tmpRec.Game_Date = util.RdrDtField(rdr, "Game_Date")
                tmpRec.Played_Against = util.RdrStrField(rdr, "Played_Against", False, Nothing)
                tmpRec.Game_Number = util.RdrIntField(rdr, "Game_Number", 0)
                tmpRec.Game_Plan = util.RdrStrField(rdr, "Game_Plan", False, Nothing)
                tmpRec.Game_Results = util.RdrStrField(rdr, "Game_Results", False, Nothing)
                tmpRec.Our_Goals = util.RdrIntField(rdr, "Our_Goals", 0)
                tmpRec.Their_Goals = util.RdrIntField(rdr, "Their_Goals", 0)
                ' Runs one further query per game to fetch its player goal totals, so the number
                ' of calls grows with the number of games in the season.
                tmpRec.Player_Goal_Totals = goal.GetGoalsForGame(tmpRec.Game_ID, True)
                ' Reset last, because the constructor starts the record as Added and every tracked
                ' setter above has reported a change.
                tmpRec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                '  add them to the collection to be returned
                oc.Add(tmpRec)
            Loop

            Return oc
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        Finally
            ' Runs on success and on error, so the reader is closed before the exception is
            ' rethrown or the collection is returned.
            If Not rdr Is Nothing Then
                rdr.Close()
                rdr = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the games of every season whose date falls in the given month and year, joined to
    ''' Seasons and Teams to add each team's color. sWhereStr is inserted as written between the
    ''' join conditions and ORDER BY, so a non-empty value must begin with AND.
    ''' </summary>
    Public Function GetGamesForMonth(ByVal iMonth As Integer, ByVal iYear As Integer, Optional ByVal sWhereStr As String = "") As ObservableCollection(Of clsGameRec)
        Dim rdr As System.Data.OleDb.OleDbDataReader = Nothing
        Dim sSql As String
        Dim tmpRec As clsGameRec

        Try
            Dim oc As New ObservableCollection(Of clsGameRec)
            ' Season_ID is qualified because Games and Seasons both carry that column. The 'M'
            ' format has no leading zero, so a March date yields 3, not 03, in line with iMonth.
            sSql = "SELECT Game_ID, Games.Season_ID, Game_Date, Played_Against, Game_Number, Game_Plan, Game_Results, " & _
                   "(SELECT SUM(Goals) FROM Goals WHERE Goals.Game_ID = Games.Game_ID And Is_Our_Team = " & util.BoolValue(True) & ") AS Our_Goals, " & _
                   "(SELECT SUM(Goals) FROM Goals WHERE Goals.Game_ID = Games.Game_ID And Is_Our_Team = " & util.BoolValue(False) & ") AS Their_Goals, " & _
                    "Team_Color " & _
                   "FROM Games, Seasons, Teams " & _
                   "WHERE Format(Game_Date, 'yyyy') = " & iYear & " AND " & _
                   "Format(Game_Date, 'M') = " & iMonth & " AND " & _
                   "Seasons.Season_ID = Games.Season_ID AND " & _
                   "Teams.Team_ID = Seasons.Team_ID " & _
                    sWhereStr & " " & _
                   "ORDER BY Game_Date, Game_Number ASC"

            rdr = db.ExecSQL_DR(sSql)
            Do While rdr.Read
                tmpRec = New clsGameRec

                tmpRec.Game_ID = util.RdrIntField(rdr, "Game_ID", 0)
                tmpRec.Season_ID = util.RdrIntField(rdr, "Season_ID", 0)
                tmpRec.Game_Date = util.RdrDtField(rdr, "Game_Date")
                tmpRec.Played_Against = util.RdrStrField(rdr, "Played_Against", False, Nothing)
                tmpRec.Game_Number = util.RdrIntField(rdr, "Game_Number", 0)
                tmpRec.Game_Plan = util.RdrStrField(rdr, "Game_Plan", False, Nothing)
                tmpRec.Game_Results = util.RdrStrField(rdr, "Game_Results", False, Nothing)
                ' Only this loader fills Team_Color; records from the other loaders here leave it
                ' Nothing.
                tmpRec.Team_Color = util.RdrStrField(rdr, "Team_Color", False, Nothing)
                tmpRec.Our_Goals = util.RdrIntField(rdr, "Our_Goals", 0)
                tmpRec.Their_Goals = util.RdrIntField(rdr, "Their_Goals", 0)
                tmpRec.Player_Goal_Totals = goal.GetGoalsForGame(tmpRec.Game_ID, True)
                tmpRec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                '  add them to the collection to be returned
                oc.Add(tmpRec)
            Loop

            Return oc
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        Finally
            If Not rdr Is Nothing Then
                rdr.Close()
                rdr = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Lists each player placed in the game with the position and its group, sorted by player name,
    ''' as the first table of the DataSet that ExecSQL fills.
    ''' </summary>
    Public Function GetPlayerPositionsForGameID(ByVal iGameID As Integer) As DataTable
        Dim sSql As String
        Dim iRetVal As Integer
        Try
            Dim ds As New DataSet
            sSql = "SELECT player.Player_ID, player.Player_Name, groups.Group_ID, groups.Group_Name, pos.Position_ID, pos.Position_Name " & _
                   "FROM Player_Positions AS playerpos, Groups AS groups, Positions AS pos, Players AS player " & _
                   "WHERE playerpos.Game_ID = " & iGameID & " " & _
                   "AND player.Player_ID = playerpos.Player_ID " & _
                   "AND pos.Position_ID = playerpos.Position_ID " & _
                   "AND groups.Group_ID=pos.Group_ID " & _
                   "ORDER BY player.Player_Name"

            db.ExecSQL(sSql, iRetVal, ds)
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Returns one more than the season's highest Game_Number, e.g. 4 gives 5. When the query
    ''' raises, which the inner comment ties to no rows being found, the value stays 0 and the
    ''' result is 1.
    ''' </summary>
    Public Function GetNextGameNumberForSeasonID(ByVal iSeasonID As Integer) As Integer
        Dim sSql As String
        Dim iMaxGameNumber As Integer = 0

        Try
            sSql = "SELECT MAX(Game_Number) FROM Games WHERE Season_ID = " & iSeasonID
            Try
                Call db.ExecScalarSQL(sSql, iMaxGameNumber)
            Catch ex As Exception
                'exception thrown when no rows found.
            End Try
            Return iMaxGameNumber + 1
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' When no row matches, the record is returned as the constructor built it, still Added with
    ''' Game_ID -1, so callers can test the ID.
    ''' </summary>
    Public Function GetGameForGameID(ByVal iGameID As Integer) As clsGameRec
        Dim sSql As String
        Dim iRetVal As Integer
        Try
            Dim ds As New DataSet
            Dim tmpRec As New clsGameRec

            sSql = "SELECT Game_ID, Season_ID, Game_Date, Played_Against, Game_Number, Game_Plan, Game_Results " & _
                   "FROM Games " & _
                   "WHERE Game_ID = " & iGameID

            db.ExecSQL(sSql, iRetVal, ds)
            If iRetVal > 0 Then
                tmpRec.Game_ID = util.DsIntField(ds.Tables(0), 0, "Game_ID", 0)
                tmpRec.Season_ID = util.DsIntField(ds.Tables(0), 0, "Season_ID", 0)
                tmpRec.Game_Date = "#" & util.DsStrField(ds.Tables(0), 0, "Game_Date", False, Nothing) & "#"
                tmpRec.Played_Against = util.DsStrField(ds.Tables(0), 0, "Played_Against", False, Nothing)
                tmpRec.Game_Number = util.DsIntField(ds.Tables(0), 0, "Game_Number", 0)
                tmpRec.Game_Plan = util.DsStrField(ds.Tables(0), 0, "Game_Plan", False, Nothing)
                tmpRec.Game_Results = util.DsStrField(ds.Tables(0), 0, "Game_Results", False, Nothing)
                tmpRec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            End If
            Return tmpRec
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Removes the game's rows from the four dependent tables before the game itself. The result
    ''' reflects only the final delete, because iRetVal is overwritten each time, so dependent rows
    ''' already removed stay removed even when the call returns False.
    ''' </summary>
    Public Function DeleteGame(ByVal iGameID As Integer) As Boolean
        Dim iRetVal As Integer
        Dim sSql As String
        Try
            sSql = "DELETE FROM Unavailable_Players WHERE Game_ID = " & iGameID
            db.ExecSQL(sSql, iRetVal, Nothing)

            sSql = "DELETE FROM Result_Field_Value WHERE Game_ID = " & iGameID
            db.ExecSQL(sSql, iRetVal, Nothing)

            sSql = "DELETE FROM Goals WHERE Game_ID = " & iGameID
            db.ExecSQL(sSql, iRetVal, Nothing)

            sSql = "DELETE FROM Player_Positions WHERE Game_ID = " & iGameID
            db.ExecSQL(sSql, iRetVal, Nothing)

            sSql = "DELETE FROM Games WHERE Game_ID = " & iGameID
            db.ExecSQL(sSql, iRetVal, Nothing)

            Return iRetVal > 0
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Counts every game in every season; an empty scalar result becomes 0, and otherwise text such
    ''' as 12 is converted to the Integer 12.
    ''' </summary>
    Public Function GetTotalGameCount() As Integer
        Dim sSql As String
        Dim sReturn As String
        Dim iGameCnt As Integer

        Try
            sReturn = ""

            sSql = "SELECT COUNT(Game_ID) FROM Games"

            Call db.ExecScalarSQL(sSql, sReturn)
            iGameCnt = IIf(sReturn = "", 0, sReturn)

            Return iGameCnt
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function
End Class
