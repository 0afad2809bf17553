Imports System.Data
Imports System.Data.OleDb
Imports System.Collections.ObjectModel

''' <summary>
''' Data layer for the Teams table. Every method works through the db and util objects created in
''' New, never its own connection object.
''' </summary>
Public Class clsTeams

#Region " Constructors "

    'This is IMPORTANT! Don't forget to instantiate a data object for the class to work with.
    'Remeber to ALWAYS use your Data Layer, or local Data ScourceID (db) property
    'in your Methods! Don't create a new instant of the DB object in your methods...

    Dim db As clsDataAccess
    Dim util As clsUtilityLib

    Public Sub New()

        Try
            db = New clsDataAccess
            util = New clsUtilityLib

        Catch ex As Exception

            Throw New Exception("clsTeams.New->" & ex.Message, ex)

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Returns every team ordered by Sort_Order, each with its seasons already loaded. With no rows
    ''' the result is an empty collection, not Nothing.
    ''' </summary>
    Public Function GetTeams() As ObservableCollection(Of clsTeamRec)

        Dim dr As OleDbDataReader = Nothing
        Try

            'Sets up our return object
            Dim sql As String
            Dim tmpTeam As clsTeamRec

            'Make sure list is empty before filling it.
            Dim lstTeams As New ObservableCollection(Of clsTeamRec)

            Dim SeasMgr As New clsSeasons

            sql = "SELECT Team_ID, Team_Name, Team_Description, Sort_Order, Team_Picture, Team_Color" & _
                  " FROM Teams" & _
                  " ORDER BY Sort_Order ASC"

            dr = db.ExecSQL_DR(sql)

            Do While dr.Read
                'Store values from each field in temp class object, 
                'then save object to our itemList (items), the collection.

                tmpTeam = New clsTeamRec
                ' A null Team_ID reads as -1 and a null Sort_Order as 0.
                tmpTeam.Team_ID = util.RdrIntField(dr, "Team_ID", -1)
                tmpTeam.Team_Name = util.RdrStrField(dr, "Team_Name", False, Nothing)
                tmpTeam.Team_Description = util.RdrStrField(dr, "Team_Description", False, Nothing)
                tmpTeam.Sort_Order = util.RdrIntField(dr, "Sort_Order", 0)
                tmpTeam.Team_Picture = util.RdrStrField(dr, "Team_Picture", False, Nothing)
                tmpTeam.Team_Color = util.RdrStrField(dr, "Team_Color", False, Nothing)
                ' Seasons are fetched after Team_ID is set because the lookup is keyed on it; this
                ' runs one extra query per team.
                tmpTeam.Seasons = SeasMgr.GetSeasonsForTeam(tmpTeam.Team_ID, Nothing, True)
                ' This must come after all the setters above, since each setter marks the record
                ' Modified; resetting here keeps freshly loaded rows from showing as edited.
                tmpTeam.EntityState = clsDirtyDog.EntityStateEnum.Unchanged

                lstTeams.Add(tmpTeam)

            Loop

            Return lstTeams

        Catch ex As Exception

            Throw New Exception("clsTeams.GetTeamsAsList->" & ex.Message, ex)

        Finally

            'Cleanup DataReader object to avoid memory leaks!!
            If Not dr Is Nothing Then
                ' Runs on success and on error, so the reader is always closed before leaving.
                dr.Close()
                dr = Nothing
            End If

        End Try


    End Function

    ''' <summary>
    ''' If no row matches iTeamID, the fresh clsTeamRec from the declaration is returned with
    ''' default values (Team_ID 0), not Nothing.
    ''' </summary>
    Public Function GetTeam(ByVal iTeamID As Integer) As clsTeamRec

        Dim dr As OleDbDataReader = Nothing
        Try

            'Sets up our return object
            Dim sql As String
            Dim tmpTeam As New clsTeamRec

            Dim SeasMgr As New clsSeasons

            sql = "SELECT Team_ID, Team_Name, Team_Description, Sort_Order, Team_Picture, Team_Color" & _
                  " FROM Teams WHERE Team_ID = " & iTeamID & _
                  " ORDER BY Sort_Order ASC"

            dr = db.ExecSQL_DR(sql)

            Do While dr.Read
                'Store values from each field in temp class object, 
                'then save object to our itemList (items), the collection.

                tmpTeam = New clsTeamRec
                tmpTeam.Team_ID = util.RdrIntField(dr, "Team_ID", -1)
                tmpTeam.Team_Name = util.RdrStrField(dr, "Team_Name", False, Nothing)
                tmpTeam.Team_Description = util.RdrStrField(dr, "Team_Description", False, Nothing)
                tmpTeam.Sort_Order = util.RdrIntField(dr, "Sort_Order", 0)
                tmpTeam.Team_Picture = util.RdrStrField(dr, "Team_Picture", False, Nothing)
                tmpTeam.Team_Color = util.RdrStrField(dr, "Team_Color", False, Nothing)
                tmpTeam.Seasons = SeasMgr.GetSeasonsForTeam(tmpTeam.Team_ID, Nothing, True)
                tmpTeam.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            Loop

            Return tmpTeam

        Catch ex As Exception

            Throw New Exception("clsTeams.GetTeamsAsList->" & ex.Message, ex)

        Finally

            'Cleanup DataReader object to avoid memory leaks!!
            If Not dr Is Nothing Then
                dr.Close()
                dr = Nothing
            End If

        End Try


    End Function

    ''' <summary>
    ''' Inserts the team, copies its picture, then reads back the new ID. Returns True when the
    ''' insert reported at least one affected row.
    ''' </summary>
    Public Function AddTeam(ByVal myTeam As clsTeamRec, ByVal sSourcePic As String) As Boolean

        Dim iReturn As Integer
        Dim sSql As String

        Try

            Dim sIdentity As String = ""

            ' In VB a Nothing string equals "", so a missing name is rejected here too.
            If myTeam.Team_Name = "" Then
                Throw New Exception("Programming Error! Team Name not passed in to method.")
            End If

            'Build the SQL to Insert team into DB
            sSql = "INSERT INTO Teams (Team_Name, Team_Description, Team_Picture, Team_Color, Sort_Order) VALUES ('" & _
                    util.AddApostrophe(myTeam.Team_Name) & "', " & util.StrOrNull(myTeam.Team_Description, True, True) & ", " & _
                    util.StrOrNull(myTeam.Team_Picture, True, True) & ", " & util.StrOrNull(myTeam.Team_Color, True, True) & ", " & _
                   myTeam.Sort_Order & ")"

            db.ExecSQL(sSql, iReturn, Nothing)

            If sSourcePic <> "" Then
                ' The picture is stored under the Team_Picture file name inside the image store,
                ' overwriting any file of that name. A copy failure here is ignored, so the
                ' inserted row still gets its ID and counts as added.
                Try
                    My.Computer.FileSystem.CopyFile(sSourcePic, util.ImageStore() & myTeam.Team_Picture, True)
                Catch ex As Exception
                End Try
            End If

            'Get newly added team ID and place into TeamID field
            sSql = "SELECT MAX(Team_ID) FROM Teams"
            ' The highest Team_ID is taken as the new row's ID.
            db.ExecScalarSQL(sSql, sIdentity)
            myTeam.Team_ID = CType(sIdentity, Integer)


            'Tell team object that we're done adding it, and it's now just a normal team
            myTeam.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            ' Refreshes the row header bindings so the grid drops the modified highlight.
            myTeam.RowHeaderPropChange()

            Return (iReturn > 0)

        Catch ex As Exception

            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." &
                System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)

        End Try

    End Function

    ''' <summary>
    ''' Writes every editable field back by Team_ID and returns True when a row was updated.
    ''' </summary>
    Public Function UpdateTeam(ByVal myTeam As clsTeamRec, ByVal sSourcePic As String) As Boolean

        Dim sSql As String
        Dim iReturn As Integer

        Try

            sSql = "UPDATE Teams SET Team_Name = '" & util.AddApostrophe(myTeam.Team_Name) & "', " & _
                   "Team_Description = " & util.StrOrNull(myTeam.Team_Description, True, True) & ", " & _
                   "Team_Picture = " & util.StrOrNull(myTeam.Team_Picture, True, True) & ", " & _
                   "Team_Color = " & util.StrOrNull(myTeam.Team_Color, True, True) & ", " & _
                   "Sort_Order = " & myTeam.Sort_Order & " " & _
                   "WHERE Team_ID = " & myTeam.Team_ID

            db.ExecSQL(sSql, iReturn, Nothing)

            If sSourcePic <> "" Then
                ' A failed picture copy is ignored here, so the saved row still counts as updated.
                Try
                    My.Computer.FileSystem.CopyFile(sSourcePic, util.ImageStore() & myTeam.Team_Picture, True)
                Catch ex As Exception
                End Try
            End If

            'Tell team object that we didn't change after UPDATE
            myTeam.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            myTeam.RowHeaderPropChange()

            Return (iReturn > 0)

        Catch ex As Exception

            Throw New Exception("clsTeams.UpdateTeam->" & ex.Message, ex)

        End Try

    End Function

    ''' <summary>
    ''' Writes only Sort_Order, yet clears the record's dirty state even if other fields were
    ''' edited.
    ''' </summary>
    Public Function UpdateTeamSortOrder(ByVal myTeam As clsTeamRec) As Boolean

        Dim sSql As String
        Dim iReturn As Integer

        Try

            sSql = "UPDATE Teams SET Sort_Order = " & myTeam.Sort_Order & " WHERE Team_ID = " & myTeam.Team_ID

            db.ExecSQL(sSql, iReturn, Nothing)

            'Tell team object that we didn't change after UPDATE
            myTeam.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            myTeam.RowHeaderPropChange()

            Return (iReturn > 0)

        Catch ex As Exception

            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." &
                System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)

        End Try

    End Function

    ''' <summary>
    ''' Returns one past the highest Sort_Order, e.g. a maximum of 7 gives 8.
    ''' </summary>
    Public Function GetNextSortNumber() As Integer

        Try

            Dim sSql As String
            Dim sNextItem As String = ""
            Dim iReturn As Integer = 1

            'Get last sort number from items
            sSql = "SELECT MAX(Sort_Order) FROM Teams"
            db.ExecScalarSQL(sSql, sNextItem)

            ' When no value comes back, numbering starts at 1.
            If sNextItem <> "" Then
                ' Parsed as Double first so a value like "7.0" is also accepted before adding 1.
                iReturn = CInt(CType(sNextItem, Double) + 1)
            End If

            Return iReturn


        Catch ex As Exception

            Throw New Exception("clsTeams.GetNextSortNumber->" & ex.Message, ex)

        End Try

    End Function

    ''' <summary>
    ''' Refuses to delete while any season belongs to the team; sMsg is set on every normal return.
    ''' </summary>
    Public Function DeleteTeam(ByVal myTeam As clsTeamRec, ByRef sMsg As String) As Boolean

        Dim SM_Seasons As clsSeasons
        Dim iSeasonCount As Integer
        Dim sSql As String
        Dim iResult As Integer

        Try

            SM_Seasons = New clsSeasons
            iSeasonCount = SM_Seasons.GetSeasonsForTeam(myTeam.Team_ID, Nothing, True).Count
            If iSeasonCount > 0 Then
                sMsg = "Can't delete Team! Must delete all seasons for team first."
                Return False
            End If

            sSql = "DELETE FROM Teams WHERE Team_ID = " & myTeam.Team_ID
            db.ExecSQL(sSql, iResult, Nothing)
            ' iResult of 0 means no row had this Team_ID.
            sMsg = CStr(IIf(iResult > 0, "Team Deleted!", "Team not Deleted."))

            Return (iResult > 0)

        Catch ex As Exception

            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." &
                System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)

        End Try

    End Function

End Class
