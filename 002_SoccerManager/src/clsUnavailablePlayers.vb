' Records which players are marked unavailable for a game in the Unavailable_Players table, and
' splits a season's roster into available and unavailable players using that table. Insert and
' delete change the marks, GetUnavailablePlayers returns the raw game and player pairs, and the
' two roster queries join Players with Season_Players and then filter with NOT IN or IN against
' the game's rows. Every method builds its SQL by concatenating integer arguments and runs it
' through the shared clsDataAccess instance. Field values are converted through the shared
' clsUtilityLib instance. Every failure is rethrown wrapped in a new exception whose message is
' prefixed with the class and method name.
Imports System.Collections.ObjectModel
Imports System.Data.OleDb

Public Class clsUnavailablePlayers

#Region "VAR DECLARATION"
    ''' <summary>
    ''' Created once in the constructor and used by every query method, so an instance must be
    ''' constructed before any call.
    ''' </summary>
    Private db As clsDataAccess
    Private util As clsUtilityLib
#End Region

#Region "NEW"
    ''' <summary>
    ''' For a constructor, GetCurrentMethod.Name is ".ctor", so a failure here reads like
    ''' "clsUnavailablePlayers..ctor-&gt;original message".
    ''' </summary>
    Public Sub New()

        Try
            db = New clsDataAccess
            util = New clsUtilityLib

        Catch ex As Exception
            ' The original exception is kept as InnerException, so the full stack survives while
            ' the message gains a "Class.Method->" prefix.
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try

    End Sub
#End Region

#Region "CRUD"
    ''' <summary>
    ''' Returns True only when the count left in iOut after ExecSQL is above zero. It does not check
    ''' whether the same game and player pair already exists.
    ''' </summary>
    Public Function InsertUnavailablePlayer(ByVal iGameID As Integer, ByVal iPlayerID As Integer) As Boolean

        Dim iOut As Integer
        Dim sSQL As String

        Try

            ' For game 5 and player 12 this builds "INSERT INTO Unavailable_Players (Game_ID,
            ' Player_ID) VALUES (5, 12)".
            sSQL = "INSERT INTO Unavailable_Players (Game_ID, Player_ID) VALUES" & _
                    " (" & iGameID & ", " & iPlayerID & ")"

            Call db.ExecSQL(sSQL, iOut)

            Return iOut > 0


        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try

    End Function

    ''' <summary>
    ''' Removes every mark for the game at once, not a single player. It returns the affected row
    ''' count from iOut, which is 0 when the game had no marks.
    ''' </summary>
    Public Function DeleteUnavailablePlayers(ByVal iGameID As Integer) As Integer

        Dim iOut As Integer
        Dim sSQL As String

        Try

            ' For game 5 this builds "DELETE FROM Unavailable_Players WHERE Game_ID = 5".
            sSQL = "DELETE FROM Unavailable_Players WHERE Game_ID = " & iGameID

            Call db.ExecSQL(sSQL, iOut)

            Return iOut


        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try

    End Function

#End Region

#Region "READ"

    ''' <summary>
    ''' Returns an empty collection, never Nothing, when the game has no marks. Game_ID is copied
    ''' from the argument because the query selects only Player_ID.
    ''' </summary>
    Public Function GetUnavailablePlayers(ByVal iGameID As Integer) As ObservableCollection(Of clsUnavailablePlayerRec)

        Dim Col As ObservableCollection(Of clsUnavailablePlayerRec)
        Dim Rec As clsUnavailablePlayerRec
        Dim dsTemp As DataSet
        Dim sSQL As String
        Dim i As Integer

        Try
            Col = New ObservableCollection(Of clsUnavailablePlayerRec)
            dsTemp = New DataSet

            sSQL = "SELECT Player_ID FROM Unavailable_Players WHERE Game_ID = " & iGameID

            ' ExecSQL fills dsTemp with the result and sets i to a count. The rows are only read
            ' when that count is positive.
            Call db.ExecSQL(sSQL, i, dsTemp)

            If i > 0 Then
                ' The loop bound comes from the table's own row count rather than from i.
                For l As Integer = 0 To dsTemp.Tables(0).Rows.Count - 1
                    Rec = New clsUnavailablePlayerRec
                    Rec.Game_ID = iGameID
                    ' Reads Player_ID from row l of the first table, passing 0 as the fallback
                    ' value.
                    Rec.Player_ID = util.DsLongField(dsTemp.Tables(0), l, "Player_ID", 0)
                    Col.Add(Rec)
                Next
            End If

            Return Col


        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns the season's roster minus the players marked for this game, sorted by Player_Name.
    ''' If the game has no marks, the NOT IN subquery is empty and the whole roster comes back. For
    ''' season 3 and game 5, this yields players linked to season 3 in Season_Players whose IDs are
    ''' not in Unavailable_Players rows with Game_ID 5.
    ''' </summary>
    Public Function GetAvailablePlayersForGame(ByVal iSeasonID As Integer, ByVal iGameID As Integer, Optional ByVal bFirstRowNull As Boolean = False) As ObservableCollection(Of clsPlayerRec)

        Dim sSQL As String
        Dim cn As OleDbDataReader = Nothing
        Dim Col As ObservableCollection(Of clsPlayerRec)
        Dim Rec As clsPlayerRec

        Try
            Col = New ObservableCollection(Of clsPlayerRec)

            ' The two tables are joined through the WHERE clause on Player_ID, not with a JOIN
            ' keyword.
            sSQL = "SELECT Players.Player_ID, Season_ID, Player_Name, Player_First_Name," & _
                        " Player_Last_Name, Uniform_Number, Parent1, Parent2, Address, Phone1," & _
                        " Phone2, Email, Birthdate, Player_Comments, Is_Active," & _
                        " Player_First_Name + ' ' + Player_Last_Name AS Player_Full_Name," & _
                        " Player_Evaluation" & _
                        " FROM Players, Season_Players" & _
                        " WHERE Season_ID = " & iSeasonID & _
                        " AND Players.Player_ID = Season_Players.Player_ID" & _
                        " AND Players.Player_ID NOT IN (SELECT Player_ID FROM Unavailable_Players WHERE Game_ID = " & iGameID & ")" & _
                        " ORDER BY Player_Name ASC"

            ' ExecSQL_DR hands back a reader that this method must close. The Finally block does
            ' that whether the loop ends normally or throws.
            cn = db.ExecSQL_DR(sSQL)

            While cn.Read
                Rec = New clsPlayerRec
                Rec.Player_ID = util.RdrIntField(cn, "Player_ID", 0)
                Rec.Season_ID = util.RdrIntField(cn, "Season_ID", 0)
                Rec.Player_Name = util.RdrStrField(cn, "Player_Name", False, Nothing)
                Rec.Player_First_Name = util.RdrStrField(cn, "Player_First_Name", False, Nothing)
                Rec.Player_Last_Name = util.RdrStrField(cn, "Player_Last_Name", False, Nothing)
                Rec.Uniform_Number = util.RdrStrField(cn, "Uniform_Number", False, Nothing)
                Rec.Parent1 = util.RdrStrField(cn, "Parent1", False, Nothing)
                Rec.Parent2 = util.RdrStrField(cn, "Parent2", False, Nothing)
                Rec.Address = util.RdrStrField(cn, "Address", False, Nothing)
                Rec.Phone1 = util.RdrStrField(cn, "Phone1", False, Nothing)
                Rec.Phone2 = util.RdrStrField(cn, "Phone2", False, Nothing)
                Rec.Email = util.RdrStrField(cn, "Email", False, Nothing)
                Rec.Birthdate = util.RdrDtField(cn, "Birthdate")
                Rec.Player_Comments = util.RdrStrField(cn, "Player_Comments", False, Nothing)
                ' Is_Active is read as text and converted with CBool. Text that is neither
                ' "True"/"False" nor numeric makes CBool throw, and the Catch below wraps that
                ' error.
                Rec.Is_Active = CBool(util.RdrStrField(cn, "Is_Active", False, Nothing))
                Rec.Player_Evaluation = util.RdrStrField(cn, "Player_Evaluation", False, Nothing)
                ' Records are flagged Unchanged because they were just loaded from the database.
                Rec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                Col.Add(Rec)
            End While

            Return Col

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        Finally
            ' cn is still Nothing if ExecSQL_DR itself threw, hence the check before Close.
            If Not cn Is Nothing Then
                cn.Close()
                cn = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Uses the same mapping as GetAvailablePlayersForGame but keeps only the marked players.
    ''' Unlike GetUnavailablePlayers, a marked player who is not on this season's roster is left
    ''' out, and full player records are returned instead of ID pairs.
    ''' </summary>
    Public Function GetUnAvailablePlayersForGame(ByVal iSeasonID As Integer, ByVal iGameID As Integer, Optional ByVal bFirstRowNull As Boolean = False) As ObservableCollection(Of clsPlayerRec)

        Dim sSQL As String
        Dim cn As OleDbDataReader = Nothing
        Dim Col As ObservableCollection(Of clsPlayerRec)
        Dim Rec As clsPlayerRec

        Try
            Col = New ObservableCollection(Of clsPlayerRec)

            sSQL = "SELECT Players.Player_ID, Season_ID, Player_Name, Player_First_Name," & _
                        " Player_Last_Name, Uniform_Number, Parent1, Parent2, Address, Phone1," & _
                        " Phone2, Email, Birthdate, Player_Comments, Is_Active," & _
                        " Player_First_Name + ' ' + Player_Last_Name AS Player_Full_Name," & _
                        " Player_Evaluation" & _
                        " FROM Players, Season_Players" & _
                        " WHERE Season_ID = " & iSeasonID & _
                        " AND Players.Player_ID = Season_Players.Player_ID" & _
                        " AND Players.Player_ID IN (SELECT Player_ID FROM Unavailable_Players WHERE Game_ID = " & iGameID & ")" & _
                        " ORDER BY Player_Name ASC"

            cn = db.ExecSQL_DR(sSQL)

            While cn.Read
                Rec = New clsPlayerRec
                Rec.Player_ID = util.RdrIntField(cn, "Player_ID", 0)
                Rec.Season_ID = util.RdrIntField(cn, "Season_ID", 0)
                Rec.Player_Name = util.RdrStrField(cn, "Player_Name", False, Nothing)
                Rec.Player_First_Name = util.RdrStrField(cn, "Player_First_Name", False, Nothing)
                Rec.Player_Last_Name = util.RdrStrField(cn, "Player_Last_Name", False, Nothing)
                Rec.Uniform_Number = util.RdrStrField(cn, "Uniform_Number", False, Nothing)
                Rec.Parent1 = util.RdrStrField(cn, "Parent1", False, Nothing)
                Rec.Parent2 = util.RdrStrField(cn, "Parent2", False, Nothing)
                Rec.Address = util.RdrStrField(cn, "Address", False, Nothing)
                Rec.Phone1 = util.RdrStrField(cn, "Phone1", False, Nothing)
                Rec.Phone2 = util.RdrStrField(cn, "Phone2", False, Nothing)
                Rec.Email = util.RdrStrField(cn, "Email", False, Nothing)
                Rec.Birthdate = util.RdrDtField(cn, "Birthdate")
                Rec.Player_Comments = util.RdrStrField(cn, "Player_Comments", False, Nothing)
                Rec.Is_Active = CBool(util.RdrStrField(cn, "Is_Active", False, Nothing))
                Rec.Player_Evaluation = util.RdrStrField(cn, "Player_Evaluation", False, Nothing)
                Rec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                Col.Add(Rec)
            End While

            Return Col

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name & "->" & ex.Message, ex)
        Finally
            If Not cn Is Nothing Then
                cn.Close()
                cn = Nothing
            End If
        End Try

    End Function

#End Region

End Class
