' Stores and reads per-period counts of one statistic field in the Result_Field_Value table. Each
' row there holds a game, a period number, an optional player, the field, a value and a flag for
' our team versus the opponent. AddResults writes one row per positive period total of a record,
' then marks the record Unchanged so a later save skips it. The count functions sum Field_Value
' under a filter and return 0 when the sum comes back empty, and the table functions return the
' raw rows. The collection functions group sums by player and period into records and end with a
' totals record. All methods use the util and db helpers made in the constructor and rethrow any
' error with the class and method name in front of the message.
Imports System.Reflection
Imports System.Collections.ObjectModel

Public Class clsFieldResults
    ''' <summary>
    ''' Formats values for the SQL text (NumberOrNull, BoolValue) and reads reader columns with a
    ''' given default; created once in the constructor and shared by every method.
    ''' </summary>
    Dim util As clsUtilityLib
    ''' <summary>
    ''' Runs the SQL built here: ExecSQL for statements and DataSet fills, ExecScalarSQL for a
    ''' single value, and ExecSQL_DR for a reader that each method closes in its Finally block.
    ''' </summary>
    Dim db As clsDataAccess

    ''' <summary>
    ''' Creates both helpers. If either fails, the message is prefixed with the declaring type and
    ''' method name; for a constructor that reads "clsFieldResults..ctor-&gt;" followed by the inner
    ''' message.
    ''' </summary>
    Public Sub New()
        Try
            util = New clsUtilityLib
            db = New clsDataAccess
        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts up to four rows, one for each period whose total is above zero. A record with totals
    ''' 2, 0, 1, 0 writes rows for periods 1 and 3 with values 2 and 1. Nothing here removes earlier
    ''' rows for the same game and field; DeleteResultForGameAndFieldID clears that set.
    ''' </summary>
    Public Sub AddResults(ByVal myRec As clsFieldResultsRec)
        Dim strSQL As String
        Dim iResult As Integer

        Try
            Dim iBreakTotal As Integer = 0
            Dim iBreakNumber As Integer = 0

            ' The loop index only selects which period property to read, mapping 0 to 3 onto
            ' periods 1 to 4.
            For iCounter As Integer = 0 To 3
                Select Case iCounter
                    Case 0
                        If myRec.Break_1_Total > 0 Then
                            iBreakNumber = 1
                            iBreakTotal = myRec.Break_1_Total
                        End If
                    Case 1
                        If myRec.Break_2_Total > 0 Then
                            iBreakNumber = 2
                            iBreakTotal = myRec.Break_2_Total
                        End If
                    Case 2
                        If myRec.Break_3_Total > 0 Then
                            iBreakNumber = 3
                            iBreakTotal = myRec.Break_3_Total
                        End If
                    Case 3
                        If myRec.Break_4_Total > 0 Then
                            iBreakNumber = 4
                            iBreakTotal = myRec.Break_4_Total
                        End If
                End Select

                ' Only positive totals are written, so a zero period leaves no row, and the SUM
                ' queries below then count it as nothing.
                If iBreakTotal > 0 Then
                    ' Values are concatenated into the SQL text. Player_ID and Is_Our_Team are
                    ' formatted by util helpers, and the remaining ids and the total are written
                    ' as plain integers.
                    strSQL = "INSERT INTO Result_Field_Value " & _
                        "(Game_ID, Break_Number, Player_ID, Field_ID, Field_Value, Is_Our_Team) " & _
                        "VALUES (" & _
                        myRec.Game_ID & ", " & _
                        iBreakNumber & ", " & _
                        util.NumberOrNull(myRec.Player_ID) & ", " & _
                        myRec.Field_ID & ", " & _
                        iBreakTotal & ", " & _
                        util.BoolValue(myRec.Is_Our_Team) & _
                        ")"
                    db.ExecSQL(strSQL, iResult, Nothing)
                End If
                ' Reset before the next pass so a zero period does not reuse the previous one.
                ' Without it, totals 3, 0 would leave iBreakNumber at 1 and iBreakTotal at 3 on
                ' the second pass, inserting the period 1 row twice.
                iBreakTotal = 0
            Next

            'Set the Dirty Dog back so we don't try to save it again if we hit another save before something changes
            myRec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            ' Called after the state reset, so whatever it signals sees the record as Unchanged.
            myRec.RowHeaderPropChange()

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sums Field_Value over all periods and players for one game, field and side. strReturn starts
    ''' as "0", and an empty result from the scalar call becomes 0, so a game with no stored rows
    ''' yields 0.
    ''' </summary>
    Public Function GetResultCountForGameAndFieldID(ByVal iGameID As Integer, ByVal iFieldID As Integer, ByVal bOurTeam As Boolean) As Integer
        Dim strSQL As String
        Dim strReturn As String = "0"

        Try
            strSQL = "SELECT SUM(Field_Value) FROM Result_Field_Value" & _
                " WHERE Game_ID = " & iGameID & " AND Field_ID = " & iFieldID & " AND Is_Our_Team = " & util.BoolValue(bOurTeam)
            db.ExecScalarSQL(strSQL, strReturn)

            ' IIf returns Object and evaluates both branches. The chosen value is converted to the
            ' Integer return type, so a summed "7" returns 7.
            Return IIf(strReturn <> "", strReturn, 0)

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns one row per stored period and player for this game, field and side, taken from the
    ''' first table ExecSQL fills into the new DataSet.
    ''' </summary>
    Public Function GetResultForGameAndFieldID(ByVal iGameID As Integer, ByVal iFieldID As Integer, ByVal bOurTeam As Boolean) As DataTable
        Dim strSQL As String
        Dim dsData As DataSet
        Dim iResult As Integer

        Try
            dsData = New DataSet
            strSQL = "SELECT Result_Field_Value_ID, Game_ID, Break_Number, Player_ID, Field_ID, Field_Value, Is_Our_Team FROM Result_Field_Value WHERE Game_ID = " & iGameID & " AND Field_ID = " & iFieldID & " AND Is_Our_Team = " & util.BoolValue(bOurTeam)
            db.ExecSQL(strSQL, iResult, dsData)
            Return dsData.Tables(0)

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Builds a grid for one game and field. For our team, it starts with one record per available
    ''' player, fills each player's period sums from a grouped query, and appends a totals record of
    ''' column sums. For example, player 5 with period 1 = 2 and period 2 = 1, plus player 8 with
    ''' period 1 = 1, gives a last record of 3, 1, 0, 0. For the opponent, it returns a single
    ''' record with Player_ID -1.
    ''' </summary>
    Public Function GetResultsForGame(ByVal iSeasonID As Integer, ByVal iGameID As Integer, ByVal iFieldID As Integer, ByVal bIsOurTeam As Boolean) As ObservableCollection(Of clsFieldResultsRec)
        Dim rdr As OleDb.OleDbDataReader = Nothing
        Dim strSQL As String
        Dim myRowRes As New clsFieldResultsRec
        Dim mySumRes As New clsFieldResultsRec
        Dim colSumResTotals As New ObservableCollection(Of clsFieldResultsRec)
        Dim colSumRes As New ObservableCollection(Of clsFieldResultsRec)
        Dim iPlayerID As Integer = 0
        Dim myPlayers As New clsPlayers
        Dim myPlayersRec As New ObservableCollection(Of clsPlayerRec)
        Dim iBreak_1_Total As Integer = 0
        Dim iBreak_2_Total As Integer = 0
        Dim iBreak_3_Total As Integer = 0
        Dim iBreak_4_Total As Integer = 0
        Dim iBreakNumber As Integer = 0
        ' Supplies the player list for our side; only players it returns for this game get a
        ' record.
        Dim myUnavailablePlayers As New clsUnavailablePlayers

        Try
            If bIsOurTeam Then
                myPlayersRec = myUnavailablePlayers.GetAvailablePlayersForGame(iSeasonID, iGameID, False)
                For Each myPlayerRec In myPlayersRec
                    ' Each player record starts Unchanged with no totals set, so a player with no
                    ' stored rows still appears in the grid.
                    myRowRes = New clsFieldResultsRec
                    myRowRes.Player_ID = myPlayerRec.Player_ID
                    myRowRes.Player_Name = myPlayerRec.Player_Name
                    myRowRes.Game_ID = iGameID
                    myRowRes.Field_ID = iFieldID
                    myRowRes.Is_Our_Team = True
                    myRowRes.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                    colSumResTotals.Add(myRowRes)
                Next
            End If

            ' Grouping by player and period gives one summed row per pair. The player lookup below
            ' matches by Player_ID, so the ORDER BY only fixes the reading order.
            strSQL = "SELECT Player_ID, Sum(Field_Value) AS SumRes, Break_Number FROM Result_Field_Value" & _
               " WHERE Game_ID = " & iGameID & " AND Field_ID = " & iFieldID & " AND Is_Our_Team = " & bIsOurTeam & _
               " GROUP BY Player_ID, Break_Number" & _
               " ORDER BY Player_ID, Break_Number"

            rdr = db.ExecSQL_DR(strSQL)

            Do While rdr.Read
                ' Both columns are read through RdrIntField with 0 passed as the default.
                iPlayerID = util.RdrIntField(rdr, "Player_ID", 0)
                iBreakNumber = util.RdrIntField(rdr, "Break_Number", 0)
                If bIsOurTeam Then
                    'Get the record from within the collection
                    Dim myResQuery = From myResTotals In colSumResTotals Where myResTotals.Player_ID = iPlayerID Select myResTotals
                    ' Each grouped row fills one period of that player's record and adds to the
                    ' running period total. Period numbers outside 1 to 4 are ignored, and so are
                    ' rows of a player who is not available for this game.
                    If myResQuery.Any() Then
                        Select Case iBreakNumber
                            Case 1
                                myResQuery(0).Break_1_Total = util.RdrIntField(rdr, "SumRes", 0)
                                ' Each player's period sum is added to a running column total that
                                ' feeds the final totals record.
                                iBreak_1_Total = iBreak_1_Total + myResQuery(0).Break_1_Total
                            Case 2
                                myResQuery(0).Break_2_Total = util.RdrIntField(rdr, "SumRes", 0)
                                iBreak_2_Total = iBreak_2_Total + myResQuery(0).Break_2_Total
                            Case 3
                                myResQuery(0).Break_3_Total = util.RdrIntField(rdr, "SumRes", 0)
                                iBreak_3_Total = iBreak_3_Total + myResQuery(0).Break_3_Total
                            Case 4
                                myResQuery(0).Break_4_Total = util.RdrIntField(rdr, "SumRes", 0)
                                iBreak_4_Total = iBreak_4_Total + myResQuery(0).Break_4_Total
                        End Select
                        myResQuery(0).EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                    End If
                Else
                    ' Opponent rows all land in one record. Each period value is assigned rather
                    ' than added, so if several player groups are read for a period, the last one
                    ' read is kept.
                    mySumRes.Player_ID = -1
                    mySumRes.Player_Name = ""
                    Select Case iBreakNumber
                        Case 1
                            mySumRes.Break_1_Total = util.RdrIntField(rdr, "SumRes", 0)
                        Case 2
                            mySumRes.Break_2_Total = util.RdrIntField(rdr, "SumRes", 0)
                        Case 3
                            mySumRes.Break_3_Total = util.RdrIntField(rdr, "SumRes", 0)
                        Case 4
                            mySumRes.Break_4_Total = util.RdrIntField(rdr, "SumRes", 0)
                    End Select
                    mySumRes.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                End If
            Loop

            'If it's not our team, create one summary/totals record to return
            If bIsOurTeam = False Then
                ' Game, side and field are set on the opponent record only. The our-team totals
                ' record below carries just the four period sums.
                mySumRes.Game_ID = iGameID
                mySumRes.Is_Our_Team = False
                mySumRes.Field_ID = iFieldID
                colSumResTotals.Add(mySumRes)
            Else
                ' The totals record has no player set and is always added last, after the player
                ' records.
                myRowRes = New clsFieldResultsRec
                myRowRes.Break_1_Total = iBreak_1_Total
                myRowRes.Break_2_Total = iBreak_2_Total
                myRowRes.Break_3_Total = iBreak_3_Total
                myRowRes.Break_4_Total = iBreak_4_Total
                myRowRes.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                colSumResTotals.Add(myRowRes)
            End If

            ' For our team, the result is one record per available player followed by the totals
            ' record. For the opponent, it is a single record.
            Return colSumResTotals
        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        Finally
            ' Closing the reader in Finally releases it whether the loop finishes or throws.
            If rdr IsNot Nothing Then
                rdr.Close()
                rdr = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Removes every row for this game, field and side across all periods and players. Per-player
    ''' and opponent rows of the same side go together.
    ''' </summary>
    Public Sub DeleteResultForGameAndFieldID(ByVal iGameID As Integer, ByVal iFieldID As Integer, ByVal bOurTeam As Boolean)
        Dim strSQL As String
        Dim iResult As Integer

        Try
            strSQL = "DELETE FROM Result_Field_Value WHERE Game_ID = " & iGameID & " AND Field_ID = " & iFieldID & " AND Is_Our_Team = " & util.BoolValue(bOurTeam)
            db.ExecSQL(strSQL, iResult, Nothing)

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Sums one player's values for a field in one game over all periods. No Is_Our_Team filter is
    ''' applied here.
    ''' </summary>
    Public Function GetResultCountForGamePlayerAndFieldID(ByVal iGameID As Integer, ByVal iPlayerID As Integer, ByVal iFieldID As Integer) As Integer
        Dim strSQL As String
        Dim strReturn As String = "0"

        Try
            strSQL = "SELECT SUM(Field_Value) FROM Result_Field_Value" & _
                " WHERE Game_ID = " & iGameID & " AND Player_ID = " & iPlayerID & " AND Field_ID = " & iFieldID
            db.ExecScalarSQL(strSQL, strReturn)

            Return IIf(strReturn <> "", strReturn, 0)

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' The join to Games limits rows to one season. The parameters come in the order player,
    ''' season, field, unlike the table method that follows.
    ''' </summary>
    Public Function GetResultCountForSeasonPlayerAndFieldID(ByVal iPlayerID As Integer, ByVal iSeasonID As Integer, ByVal iFieldID As Integer) As Integer
        Dim strSQL As String
        Dim strReturn As String = "0"

        Try
            strSQL = "SELECT SUM(Field_Value) FROM Result_Field_Value val, Games" & _
                " WHERE Games.Season_ID = " & iSeasonID & " AND val.Player_ID = " & iPlayerID & " AND Games.Game_ID = val.Game_ID and val.Field_ID = " & iFieldID
            db.ExecScalarSQL(strSQL, strReturn)

            Return IIf(strReturn <> "", strReturn, 0)

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Returns the raw rows of one player and field across the season's games. Game_ID is taken
    ''' from Games and equals val.Game_ID through the join.
    ''' </summary>
    Public Function GetResultForSeasonPlayerAndFieldID(ByVal iSeasonID As Integer, ByVal iPlayerID As Integer, ByVal iFieldID As Integer) As DataTable
        Dim strSQL As String
        Dim dsData As DataSet
        Dim iResult As Integer

        Try
            dsData = New DataSet
            strSQL = "SELECT Result_Field_Value_ID, Games.Game_ID, Break_Number, Player_ID, Field_ID, Field_Value, Is_Our_Team FROM Result_Field_Value val, Games" & _
                " WHERE Games.Season_ID = " & iSeasonID & " AND val.Player_ID = " & iPlayerID & " AND Games.Game_ID = val.Game_ID and val.Field_ID = " & iFieldID
            db.ExecSQL(strSQL, iResult, dsData)
            Return dsData.Tables(0)

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Season-wide sum for one field and side over all players and periods, joined through Games to
    ''' pick the season.
    ''' </summary>
    Public Function GetResultCountForSeasonAndFieldID(ByVal iSeasonID As Integer, ByVal iFieldID As Integer, ByVal bOurTeam As Boolean) As Integer
        Dim strSQL As String
        Dim strReturn As String = "0"

        Try
            strSQL = "SELECT SUM(Field_Value) FROM Result_Field_Value val, Games" & _
                " WHERE Games.Season_ID = " & iSeasonID & " AND val.Game_ID = Games.Game_ID AND val.Is_Our_Team = " & util.BoolValue(bOurTeam) & " AND val.Field_ID = " & iFieldID
            db.ExecScalarSQL(strSQL, strReturn)

            Return IIf(strReturn <> "", strReturn, 0)

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Has the same shape as GetResultsForGame but covers the whole season. Our-team records come
    ''' from GetPlayersForSeasonID rather than one game's available players. No record here is given
    ''' an EntityState, and the opponent record has no Game_ID, Field_ID or side set.
    ''' </summary>
    Public Function GetResultsForSeasonAndFieldID(ByVal iSeasonID As Integer, ByVal iFieldID As Integer, ByVal bIsOurTeam As Boolean) As ObservableCollection(Of clsFieldResultsRec)
        Dim rdr As OleDb.OleDbDataReader = Nothing
        Dim strSQL As String
        Dim myRowRes As clsFieldResultsRec
        Dim colSumRes As New ObservableCollection(Of clsFieldResultsRec)
        Dim iPlayerID As Integer = 0
        Dim myPlayers As New clsPlayers
        Dim myPlayersRec As New ObservableCollection(Of clsPlayerRec)
        Dim myResTotal As New clsFieldResultsRec
        Dim iBreak_1_Total As Integer = 0
        Dim iBreak_2_Total As Integer = 0
        Dim iBreak_3_Total As Integer = 0
        Dim iBreak_4_Total As Integer = 0
        Dim iBreakNumber As Integer = 0

        Try
            If bIsOurTeam Then
                ' Each season player gets a record carrying only id and name, so players with no
                ' rows show up without totals.
                myPlayersRec = myPlayers.GetPlayersForSeasonID(iSeasonID, False)
                For Each myPlayerRec In myPlayersRec
                    myRowRes = New clsFieldResultsRec
                    myRowRes.Player_ID = myPlayerRec.Player_ID
                    myRowRes.Player_Name = myPlayerRec.Player_Name
                    colSumRes.Add(myRowRes)
                Next
            End If

            ' Sums are grouped by player and period across all season games joined through
            ' Games.Game_ID.
            strSQL = "SELECT Player_ID, Sum(Field_Value) AS SumStats, Break_Number FROM Result_Field_Value val, Games" & _
               " WHERE Games.Season_ID = " & iSeasonID & " AND Games.Game_ID = val.Game_ID AND val.Field_ID = " & iFieldID & " AND Is_Our_Team = " & util.BoolValue(bIsOurTeam) & _
               " GROUP BY Player_ID, Break_Number" & _
               " ORDER BY Player_ID, Break_Number"

            rdr = db.ExecSQL_DR(strSQL)

            Do While rdr.Read
                iPlayerID = util.RdrIntField(rdr, "Player_ID", 0)
                iBreakNumber = util.RdrIntField(rdr, "Break_Number", 0)
                If bIsOurTeam Then
                    'Get the record from within the collection
                    Dim myGoalQuery = From myGoalTotals In colSumRes _
                                Where myGoalTotals.Player_ID = iPlayerID _
                                Select myGoalTotals
                    Select Case iBreakNumber
                        Case 1
                            myGoalQuery(0).Break_1_Total = util.RdrIntField(rdr, "SumStats", 0)
                            ' Running column sums feed the totals record appended after the loop.
                            iBreak_1_Total = iBreak_1_Total + myGoalQuery(0).Break_1_Total
                        Case 2
                            myGoalQuery(0).Break_2_Total = util.RdrIntField(rdr, "SumStats", 0)
                            iBreak_2_Total = iBreak_2_Total + myGoalQuery(0).Break_2_Total
                        Case 3
                            myGoalQuery(0).Break_3_Total = util.RdrIntField(rdr, "SumStats", 0)
                            iBreak_3_Total = iBreak_3_Total + myGoalQuery(0).Break_3_Total
                        Case 4
                            myGoalQuery(0).Break_4_Total = util.RdrIntField(rdr, "SumStats", 0)
                            iBreak_4_Total = iBreak_4_Total + myGoalQuery(0).Break_4_Total
                    End Select
                Else
                    ' Opponent sums go into one record with Player_ID -1. As in GetResultsForGame,
                    ' period values are assigned, not added.
                    myResTotal.Player_ID = -1
                    myResTotal.Player_Name = ""
                    Select Case iBreakNumber
                        Case 1
                            myResTotal.Break_1_Total = util.RdrIntField(rdr, "SumStats", 0)
                        Case 2
                            myResTotal.Break_2_Total = util.RdrIntField(rdr, "SumStats", 0)
                        Case 3
                            myResTotal.Break_3_Total = util.RdrIntField(rdr, "SumStats", 0)
                        Case 4
                            myResTotal.Break_4_Total = util.RdrIntField(rdr, "SumStats", 0)
                    End Select
                End If
            Loop

            'If it's not our team, create one summary/totals record to return
            If bIsOurTeam = False Then
                ' Opponent case returns a one-element collection.
                colSumRes.Add(myResTotal)
            Else
                ' The totals record is appended after the player records and holds only the four
                ' period sums.
                myRowRes = New clsFieldResultsRec
                myRowRes.Break_1_Total = iBreak_1_Total
                myRowRes.Break_2_Total = iBreak_2_Total
                myRowRes.Break_3_Total = iBreak_3_Total
                myRowRes.Break_4_Total = iBreak_4_Total
                colSumRes.Add(myRowRes)
            End If

            Return colSumRes

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        Finally
            If rdr IsNot Nothing Then
                rdr.Close()
                rdr = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Sums a field for one player over every stored game and period, with no season or side
    ''' filter.
    ''' </summary>
    Public Function GetResultCountForPlayerAndFieldID(ByVal iPlayerID As Integer, ByVal iFieldID As Integer) As Integer
        Dim strSQL As String
        Dim strReturn As String = "0"

        Try
            strSQL = "SELECT SUM(Field_Value) FROM Result_Field_Value" & _
                " WHERE Player_ID = " & iPlayerID & " AND Field_ID = " & iFieldID
            db.ExecScalarSQL(strSQL, strReturn)

            Return IIf(strReturn <> "", strReturn, 0)

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Returns one record of period sums for a season, field and side. Rows are grouped only by
    ''' period, so all players fold together. For example, period 1 rows of 2 and 3 and a period 2
    ''' row of 4 give 5, 4, 0, 0.
    ''' </summary>
    Public Function GetBreakResultsForSeasonAndFieldID(ByVal iSeasonID As Integer, ByVal iFieldID As Integer, ByVal bIsOurTeam As Boolean) As clsFieldResultsRec
        Dim rdr As OleDb.OleDbDataReader = Nothing
        Dim strSQL As String
        Dim myResTotal As New clsFieldResultsRec
        Dim iBreakNumber As Integer = 0

        Try
            strSQL = "SELECT Sum(Field_Value) AS SumStats, Break_Number FROM Result_Field_Value val, Games" & _
               " WHERE Games.Season_ID = " & iSeasonID & " AND Games.Game_ID = val.Game_ID AND val.Field_ID = " & iFieldID & " AND Is_Our_Team = " & util.BoolValue(bIsOurTeam) & _
               " GROUP BY Break_Number" & _
               " ORDER BY Break_Number"

            rdr = db.ExecSQL_DR(strSQL)

            Do While rdr.Read
                iBreakNumber = util.RdrIntField(rdr, "Break_Number", 0)

                ' Identity fields are set inside the loop. When the query returns no rows, the
                ' record is returned just as it was constructed.
                myResTotal.Player_ID = -1
                myResTotal.Player_Name = ""
                myResTotal.Field_ID = iFieldID
                myResTotal.Season_ID = iSeasonID

                ' Period numbers outside 1 to 4 are read but not stored.
                Select Case iBreakNumber
                    Case 1
                        myResTotal.Break_1_Total = util.RdrIntField(rdr, "SumStats", 0)
                    Case 2
                        myResTotal.Break_2_Total = util.RdrIntField(rdr, "SumStats", 0)
                    Case 3
                        myResTotal.Break_3_Total = util.RdrIntField(rdr, "SumStats", 0)
                    Case 4
                        myResTotal.Break_4_Total = util.RdrIntField(rdr, "SumStats", 0)
                End Select

            Loop

            ' Returns a single record rather than a collection, so callers get the season's period
            ' totals without player rows.
            Return myResTotal

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod().DeclaringType.Name & "." & MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        Finally
            If rdr IsNot Nothing Then
                rdr.Close()
                rdr = Nothing
            End If
        End Try
    End Function
End Class
