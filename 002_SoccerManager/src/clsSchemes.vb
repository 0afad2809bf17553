Imports System.Collections.ObjectModel

''' <summary>
''' Data access for formation schemes, which belong to a season and own their rows in Positions.
''' </summary>
Public Class clsSchemes

    ''' <summary>
    ''' db runs every SQL statement in this class. util reads typed values out of DataTable rows and
    ''' prepares text for quoted SQL literals.
    ''' </summary>
    Private db As clsDataAccess
    Private util As clsUtilityLib

    '//---------------------------------------------------------------------------------------
    Public Sub New()
        Try
            ' Each clsSchemes instance creates its own data-access and utility objects. Callers
            ' such as CopySchemesToSeason can therefore reuse one instance for many calls.
            db = New clsDataAccess
            util = New clsUtilityLib
        Catch ex As Exception
            Throw(New System.Exception("clsSchemes.New->" + ex.Message, ex))
        End Try
    End Sub

    '///--------------------------------------------------------------------------------------
    Public Function GetSchemesForSeason(ByVal iSeasonID As Integer) As ObservableCollection(Of clsSchemeRec)
        Try
            Dim myData As DataSet
            Dim sSQL As String
            Dim iNumRows As Integer
            Dim iRowCtr As Integer
            Dim myRec As clsSchemeRec
            Dim mySchemes As ObservableCollection(Of clsSchemeRec)

            mySchemes = New ObservableCollection(Of clsSchemeRec)
            myData = New DataSet
            ' iSeasonID is an Integer, so it enters the SQL text as plain digits. ORDER BY
            ' Scheme_ID returns schemes in ascending ID order.
            sSQL = "SELECT Scheme_ID, Season_ID, Scheme_Name " & _
                   "FROM Schemes " & _
                   "WHERE Season_ID = " & iSeasonID & " " & _
                   "ORDER BY Scheme_ID ASC"
            db.ExecSQL(sSQL, iNumRows, myData)
            ' A season with no schemes gives zero rows, so the loop does not run and an empty
            ' collection, not Nothing, is returned.
            For iRowCtr = 0 To myData.Tables(0).Rows.Count - 1
                myRec = New clsSchemeRec
                myRec.Scheme_ID = util.DsIntField(myData.Tables(0), iRowCtr, "Scheme_ID", 0)
                ' Taken from the parameter rather than the column. The WHERE clause makes the two
                ' equal.
                myRec.Season_ID = iSeasonID
                myRec.Scheme_Name = util.DsStrField(myData.Tables(0), iRowCtr, "Scheme_Name", False, Nothing)
                mySchemes.Add(myRec)
            Next

            Return (mySchemes)

        Catch ex As Exception
            Throw(New System.Exception("clsSchemes.GetSchemesForTeamAndSeason->" + ex.Message, ex))
        End Try
    End Function

    '//The datagrid.itemsource cannot handle anything but collection or data objects! duh!
    '//---------------------------------------------------------------------------------------
    Public Function GetSchemesForTeamAndSeason(ByVal iSeasonID As Integer) As DataTable
        ' Runs the same query as GetSchemesForSeason but hands back the raw DataTable, which can
        ' be bound as a grid's item source. CopySchemesToSeason also uses it, reading Scheme_ID
        ' and Scheme_Name by column name.
        Try
            Dim myData As DataSet
            Dim sSQL As String
            Dim iNumRows As Integer

            myData = New DataSet
            sSQL = "SELECT Scheme_ID, Season_ID, Scheme_Name " & _
                   "FROM Schemes " & _
                   "WHERE Season_ID = " & iSeasonID & " " & _
                   "ORDER BY Scheme_ID ASC"
            ' Only the first table of the filled DataSet is returned.
            db.ExecSQL(sSQL, iNumRows, myData)

            Return (myData.Tables(0))

        Catch ex As Exception
            Throw(New System.Exception("clsSchemes.GetSchemesForTeamAndSeason->" + ex.Message, ex))
        End Try
    End Function

    '///--------------------------------------------------------------------------------------
    Public Function GetSchemeNameForID(ByVal iSchemeID As Integer) As String

        Try
            Dim sSQL As String
            ' sRes starts as empty text. That is the value returned whenever ExecScalarSQL does
            ' not assign it.
            Dim sRes As String = ""

            sSQL = "SELECT Scheme_Name " & _
                   "FROM Schemes " & _
                   "WHERE Scheme_ID = " & iSchemeID
            db.ExecScalarSQL(sSQL, sRes)
            Return (sRes)
        Catch ex As Exception
            Throw(New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex))
        End Try
    End Function

    '///--------------------------------------------------------------------------------------
    Public Function GetSchemeCountForSeason(ByVal iSeasonID As Integer) As Integer
        Try
            Dim sSQL As String
            Dim sRes As String = ""
            Dim iRes As Integer

            ' COUNT returns one number for the season. Schemes of other seasons are excluded by
            ' the WHERE clause.
            sSQL = "SELECT COUNT(Scheme_ID) " & _
                   "FROM Schemes " & _
                   "WHERE Season_ID = " & iSeasonID
            db.ExecScalarSQL(sSQL, sRes)
            ' An empty scalar result counts as 0 schemes.
            iRes = IIf(sRes = "", 0, sRes)
            Return (iRes)

        Catch ex As Exception
            Throw(New System.Exception("clsSchemes.GetSchemesForTeamAndSeason->" + ex.Message, ex))
        End Try
    End Function


    '//----------------------------------------------------------------------------------------
    Public Sub AddScheme(ByVal myRec As clsSchemeRec)

        Try
            Dim sSQL As String
            Dim iRes As Integer


            ' Scheme_ID is left out of the column list, so the database assigns it. AddApostrophe
            ' is applied to the name so a name containing an apostrophe can sit inside the
            ' single-quoted literal.
            sSQL = "INSERT INTO Schemes (Season_ID, Scheme_Name) " & _
                   "VALUES (" & myRec.Season_ID & ", " & _
                               "'" & util.AddApostrophe(myRec.Scheme_Name) & "')"
            db.ExecSQL(sSQL, iRes, Nothing)

            '//Get ID of inserted record.
            sSQL = "SELECT MAX(Scheme_ID) FROM Schemes"
            ' The highest Scheme_ID in the table is read into myRec.Scheme_ID as the ID of the row
            ' just inserted. CopySchemesToSeason reads that value to attach the copied positions.
            db.ExecScalarSQL(sSQL, myRec.Scheme_ID)

        Catch ex As Exception
            Throw(New System.Exception("clsSchemes.AddScheme->" + ex.Message, ex))
        End Try

    End Sub


    '//-------------------------------------------------------------------------------------------------
    Public Function SchemeNameExistsForSeason(ByVal iSeasonID As Integer, ByVal sSchemeName As String) As Boolean

        Try
            Dim sSQL As String
            Dim sRes As String = ""

            ' The match is on the exact name within one season. The same name used in a different
            ' season does not count as existing.
            sSQL = "SELECT Scheme_ID FROM Schemes WHERE Season_ID = " & iSeasonID & " AND Scheme_Name = '" & util.AddApostrophe(sSchemeName) & "'"
            db.ExecScalarSQL(sSQL, sRes)
            ' Any returned Scheme_ID means the name is taken. An empty result means no row matched
            ' and gives False.
            Return sRes <> ""
        Catch ex As Exception
            Throw(New System.Exception("clsSchemes.SchemeNameExistsForSeason->" + ex.Message, ex))
        End Try
    End Function


    '//--------------------------------------------------------------------------------------------------
    Public Function CopySchemesToSeason(ByVal iOldSeasonID As Integer, ByVal iNewSeasonID As Integer) As Integer


        Try
            Dim mySchemeTbl As DataTable
            Dim iSchemeCtr As Integer
            Dim myPositions As clsPositions
            Dim mySchemeRec As clsSchemeRec
            Dim myPosRec As clsPositionRec
            Dim _PositionRec As ObservableCollection(Of clsPositionRec)

            ' One clsPositions object serves both for reading the old scheme's positions and for
            ' inserting their copies.
            myPositions = New clsPositions
            mySchemeRec = New clsSchemeRec

            ' The old season's rows keep their original Scheme_ID. That value is used below to
            ' find the positions to copy.
            mySchemeTbl = GetSchemesForTeamAndSeason(iOldSeasonID)

            For iSchemeCtr = 0 To mySchemeTbl.Rows.Count - 1

                '//Add Schemes
                mySchemeRec = New clsSchemeRec
                ' AddScheme must run before the positions are copied, because it fills
                ' mySchemeRec.Scheme_ID with the new ID.
                mySchemeRec.Season_ID = iNewSeasonID
                mySchemeRec.Scheme_Name = util.DsStrField(mySchemeTbl, iSchemeCtr, "Scheme_Name", False, Nothing)
                AddScheme(mySchemeRec)

                '//Get All Positions assigned to the scheme of the old season and which we just cloned into the new season....
                _PositionRec = myPositions.GetPositionsForScheme(util.DsIntField(mySchemeTbl, iSchemeCtr, "Scheme_ID", 0))

                For Each myPosRec In _PositionRec

                    ' Each position is re-pointed at the new scheme and inserted as a new
                    ' position.
                    myPosRec.Scheme_ID = mySchemeRec.Scheme_ID
                    ' Positions are read in full before any are added. Two schemes with 11
                    ' positions each therefore lead to 22 AddPosition calls under the new season's
                    ' schemes.
                    myPositions.AddPosition(myPosRec)

                Next

            Next

            ' After a For loop, the counter is one past its upper bound, so this returns the
            ' number of schemes copied. Three rows give 3, and no rows give 0.
            Return (iSchemeCtr)

        Catch ex As Exception
            Throw(New System.Exception("clsSchemes.CopySchemesToSeason->" + ex.Message, ex))
        End Try


    End Function

    '//-------------------------------------------------------------------------------------------------
    Public Function ArePlayersPositionedInScheme(ByVal iSchemeID As Integer) As Boolean

        Try
            Dim sRes As String = ""
            Dim iRes As Integer = 0
            Dim sSQL As String

            ' Joins Positions to Player_Positions on Position_ID, counting player assignments
            ' across every position that belongs to the scheme.
            sSQL = "SELECT COUNT(*) FROM Positions, Player_Positions " & _
                   "WHERE Positions.Scheme_ID = " & iSchemeID & " AND " & _
                          "Player_Positions.Position_ID = Positions.Position_ID"
            db.ExecScalarSQL(sSQL, sRes)
            ' An empty result leaves iRes at 0, which is read as no players positioned.
            If sRes <> "" Then iRes = sRes
            ' Three assignments give a count of 3 and return True. A scheme with positions but no
            ' assigned players returns False.
            Return iRes > 0

        Catch ex As Exception
            Throw(New System.Exception("clsSchemes.ArePlayersPositionedInScheme->" + ex.Message, ex))
        End Try

    End Function

    '//------------------------------------------------------------------------------------------------
    Public Function DeleteScheme(ByVal iSchemeID As Integer) As Boolean
        Try

            Dim sSQL As String
            Dim iNumRows As Integer

            ' This statement removes only the Schemes row. It does not touch the scheme's rows in
            ' Positions.
            sSQL = "DELETE FROM Schemes WHERE Scheme_ID = " & iSchemeID
            db.ExecSQL(sSQL, iNumRows, Nothing)
            ' iNumRows receives the affected-row count from ExecSQL. An unknown Scheme_ID deletes
            ' nothing and returns False.
            Return (iNumRows > 0)

        Catch ex As Exception
            Throw(New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex))
        End Try
    End Function

End Class
