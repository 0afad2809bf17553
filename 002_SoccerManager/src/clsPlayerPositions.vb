''' <summary>
''' Reads and writes Player_Positions rows. Each row places one player in one position for one game
''' and break.
''' </summary>
Public Class clsPlayerPositions
    Private db As clsDataAccess         ' Call to access the database
    Private util As clsUtilityLib       ' Utility library instance

    '***************************************************************************************
    '* NAME:    New
    '* PURPOSE: constructor, initializes objects
    '***************************************************************************************
    Sub New()
        Try
            db = New clsDataAccess
            util = New clsUtilityLib
        Catch ex As Exception
            Throw New System.Exception("clsPlayers.New->" & ex.Message, ex)
        End Try
    End Sub

    '*****************************************************************************************************************************
    '* NAME:   AddPlayerPosition
    '* PURPOSE: Adds a player position record 
    '*****************************************************************************************************************************
    Sub AddPlayerPosition(ByVal myRec As clsPlayerPositionsRec)
        Dim sSQL As String                                      ' SQL String
        Dim iRowsAffected As Integer                            ' How many rows inserted

        Try
            ' The IDs are joined into the SQL as numbers. Player_Position_ID is not supplied here.
            sSQL = "INSERT INTO Player_Positions (Player_ID, Position_ID, Game_ID, Break_Number) VALUES (" & myRec.Player_ID _
                        & ", " & myRec.Position_ID & ", " & myRec.Game_ID & ", " & myRec.Break_Number & ")"
            ' An insert returns no rows, so no DataSet is passed, and the affected-row count is
            ' not used.
            db.ExecSQL(sSQL, iRowsAffected, Nothing)
        Catch ex As Exception
            Throw New System.Exception("clsPlayerPositions.AddPlayerPosition->" & ex.Message, ex)
        End Try
    End Sub

    '******************************************************************************************************************************
    '* NAME:    GetPlayerPositionsForGameAndBreak
    '* PURPOSE: To get player positions for a given game and break
    '******************************************************************************************************************************
    Function GetPlayerPositionsForGameAndBreak(ByVal iGameID As Integer, ByVal iBreakNum As Integer) As ObjectModel.ObservableCollection(Of clsPlayerPositionsRec)
        Dim rs As OleDb.OleDbDataReader = Nothing
        Dim sSQL As String
        Dim alPts As New ObjectModel.ObservableCollection(Of clsPlayerPositionsRec)
        Dim pprec As clsPlayerPositionsRec

        Try
            ' Put the player positions for the game and break specified into an arraylist sorted by block number
            sSQL = "SELECT pp.Player_Position_ID, pp.Player_ID, pp.Position_ID, pp.Game_ID, pp.Break_Number, Players.Player_Name, Positions.Block_Num FROM " & _
                    "Player_Positions pp, Players, Positions WHERE pp.Game_ID = " & iGameID & " AND pp.Break_Number = " & iBreakNum & _
                    " AND Players.Player_ID = pp.Player_ID AND Positions.Position_ID = pp.Position_ID ORDER BY Positions.Block_Num"
            rs = db.ExecSQL_DR(sSQL)

            Do While rs.Read
                pprec = New clsPlayerPositionsRec
                pprec.Player_Position_ID = util.RdrIntField(rs, "Player_Position_ID", 0)
                pprec.Player_ID = util.RdrIntField(rs, "Player_ID", 0)
                pprec.Position_ID = util.RdrIntField(rs, "Position_ID", 0)
                pprec.Game_ID = util.RdrIntField(rs, "Game_ID", 0)
                pprec.Break_Number = util.RdrIntField(rs, "Break_Number", 0)
                pprec.Player_Name = util.RdrStrField(rs, "Player_Name", False, Nothing)
                pprec.Block_Num = util.RdrIntField(rs, "Block_Num", 0)
                alPts.Add(pprec)
            Loop
            ' With no matching rows, this is an empty collection, never Nothing.
            Return alPts
        Catch ex As Exception
            Throw New System.Exception("clsPlayerPositions.GetPlayerPositionsForGameAndBreak->" & ex.Message, ex)
        Finally
            ' The reader is closed on both success and error, so the connection it holds is
            ' released.
            If Not rs Is Nothing Then
                rs.Close()
                rs = Nothing
            End If
        End Try
    End Function
    '******************************************************************************************************************************
    '* NAME:    GetPlayerPositionsForGameAndBreak_DS
    '* PURPOSE: To get player positions for a given game and break
    '******************************************************************************************************************************
    Function GetPlayerPositionsForGameAndBreak_DS(ByVal iGameID As Integer, ByVal iBreakNum As Integer) As ObjectModel.ObservableCollection(Of clsPlayerPositionsRec)
        Dim sSQL As String
        Dim alPts As New ObjectModel.ObservableCollection(Of clsPlayerPositionsRec)
        Dim pprec As clsPlayerPositionsRec
        Dim iRowCount As Integer
        Dim dsResult As DataSet
        Dim i As Integer
        Dim iRows As Int32

        Try
            dsResult = New DataSet
            ' Put the player positions for the game and break specified into an arraylist sorted by block number
            sSQL = "SELECT pp.Player_Position_ID, pp.Player_ID, pp.Position_ID, pp.Game_ID, pp.Break_Number, Players.Player_Name, Positions.Block_Num FROM " & _
                    "Player_Positions pp, Players, Positions WHERE pp.Game_ID = " & iGameID & " AND pp.Break_Number = " & iBreakNum & _
                    " AND Players.Player_ID = pp.Player_ID AND Positions.Position_ID = pp.Position_ID ORDER BY Positions.Block_Num"
            db.ExecSQL(sSQL, iRows, dsResult)
            ' With zero rows this is -1, so the loop below runs zero times.
            iRowCount = dsResult.Tables(0).Rows.Count - 1
            For i = 0 To iRowCount
                pprec = New clsPlayerPositionsRec
                pprec.Player_Position_ID = util.DsIntField(dsResult.Tables(0), i, "Player_Position_ID", 0)
                pprec.Player_ID = util.DsIntField(dsResult.Tables(0), i, "Player_ID", 0)
                pprec.Position_ID = util.DsIntField(dsResult.Tables(0), i, "Position_ID", 0)
                pprec.Game_ID = util.DsIntField(dsResult.Tables(0), i, "Game_ID", 0)
                pprec.Break_Number = util.DsIntField(dsResult.Tables(0), i, "Break_Number", 0)
                pprec.Player_Name = util.DsStrField(dsResult.Tables(0), i, "Player_Name", False, Nothing)
                pprec.Block_Num = util.DsIntField(dsResult.Tables(0), i, "Block_Num", 0)
                alPts.Add(pprec)
            Next
            Return alPts
        Catch ex As Exception
            Throw New System.Exception("clsPlayerPositions.GetPlayerPositionsForGameAndBreak->" & ex.Message, ex)
        End Try
    End Function

    '******************************************************************************************************************************
    '* NAME:    GetPlayerPositionsForGame
    '* PURPOSE: To get player positions for a given game
    '* PARAMETERS: iGameID - ID of the game for which positions is requested
    '* RETURNS: dataTable with Player ID, name, group ID, positions the Player played in the specified game
    '******************************************************************************************************************************
    Function GetPlayerPositionsForGame(ByVal iGameID As Integer) As DataTable
        ' One row is returned per stored position record, so a player appears once for every break
        ' they were placed in, sorted by name.
        Dim sSQL As String
        Dim iRowCount As Integer

        Try
            Dim dsResult As New DataSet
            ' Get the player positions for the game specified sorted by player name
            sSQL = "SELECT player.Player_ID, player.Player_Name, groups.Group_ID, groups.Group_Name, pos.Position_ID, pos.Position_Name FROM Player_Positions AS playerpos, Groups AS groups, " _
                        & "Positions AS pos, Players AS player, Games as games WHERE games.Game_ID = " & iGameID _
                        & " AND playerpos.Game_ID = games.Game_ID" _
                        & " AND player.Player_ID = playerpos.Player_ID" _
                        & " AND pos.Position_ID = playerpos.Position_ID" _
                        & " AND groups.Group_ID = pos.Group_ID" _
                        & " ORDER BY player.Player_Name"
            db.ExecSQL(sSQL, iRowCount, dsResult)
            ' ExecSQL fills the DataSet, and only its first table is returned.
            Return dsResult.Tables(0)

        Catch ex As Exception
            Throw New System.Exception("clsPlayerPositions.GetPlayerPositionsForGame->" & ex.Message, ex)
        End Try
    End Function

    '******************************************************************************************************************************
    '* NAME:    GetPlayerPositionsForSeasonID
    '* PURPOSE: To get player positions for a given season
    '* PARAMETERS: iSeasonID - ID of the season for which positions is requested
    '* RETURNS: dataTable with Player ID, name, group ID, positions the Player played in the specified season
    '******************************************************************************************************************************
    Function GetPlayerPositionsForSeasonID(ByVal iSeasonID As Integer) As DataTable
        Dim sSQL As String
        Dim iRowCount As Integer

        Try
            Dim dsResult As New DataSet
            ' Get the player positions for the season specified sorted by player name
            sSQL = "SELECT player.Player_ID, player.Player_Name, groups.Group_ID, groups.Group_Name, pos.Position_ID, pos.Position_Name FROM Player_Positions AS playerpos, Groups AS groups, " _
                        & "Positions AS pos, Players AS player, Games as games WHERE games.Season_ID = " & iSeasonID _
                        & " AND playerpos.Game_ID = games.Game_ID" _
                        & " AND player.Player_ID = playerpos.Player_ID" _
                        & " AND pos.Position_ID = playerpos.Position_ID" _
                        & " AND groups.Group_ID = pos.Group_ID" _
                        & " ORDER BY player.Player_Name"
            db.ExecSQL(sSQL, iRowCount, dsResult)
            Return dsResult.Tables(0)

        Catch ex As Exception
            Throw New System.Exception("clsPlayerPositions.GetPlayerPositionsForSeasonID->" & ex.Message, ex)
        End Try
    End Function

    '******************************************************************************************************************************
    '* NAME:   DeletePlayerPositionsForGameAndBreak
    '* PURPOSE: To delete player positions for a given game and break
    '******************************************************************************************************************************
    Sub DeletePlayerPositionsForGameAndBreak(ByVal iGameID As Integer, ByVal iBreakNum As Integer)
        Dim sSQL As String                          ' SQL to delete player positions
        Dim iRowCount As Integer                    ' Rows affected by SQL

        Try
            Dim dsResult As New DataSet
            ' Delete the player positions for the game and break specified
            sSQL = "DELETE FROM Player_Positions WHERE Game_ID = " & iGameID & " AND Break_Number = " & iBreakNum
            db.ExecSQL(sSQL, iRowCount, Nothing)

        Catch ex As Exception
            Throw New System.Exception("clsPlayerPositions.DeletePlayerPositionsForGame->" & ex.Message, ex)
        End Try
    End Sub

End Class
