Imports System.Collections.ObjectModel
Imports System.Data.OleDb

''' <summary>
''' Data access for the Practice_Docs table and the copied files in util.PracticeDocLoc. A row's
''' File_Location holds only the file name, and that name is appended to PracticeDocLoc whenever the
''' file is copied or deleted.
''' </summary>
Public Class clsPracticeDocs

#Region " Class Attributes "
    Private db As clsDataAccess
    Private util As clsUtilityLib
#End Region

#Region " Constructors/Destructors "
    Public Sub New()
        Try
            'instantiate the base and utility classes
            db = New clsDataAccess
            util = New clsUtilityLib
        Catch ex As Exception
            ' Each rethrow puts "Class.Method->" in front of the message and keeps the inner
            ' exception, so nested failures read as a chain such as
            ' "clsPracticeDocs.GetDrills->...".
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

#End Region

#Region " Class Methods "
    '------------------------------------------------------------------------------------------------------------------------
    'add a new practioce doc to the access db, there is no check needed here, because the doc name may be duplicated,
    'as this table is only for real world docs
    '------------------------------------------------------------------------------------------------------------------------
    Public Function AddPracticeDoc(ByVal myDoc As clsPracticeDocRec, ByVal sOriginalPath As String, sFileName As String) As Boolean
        Try
            Dim sSQL As String
            Dim iRowsAffected As Integer = 0
            Dim sNewID As String = ""

            ' Both the name and the source path must be non-empty. Otherwise nothing is copied or
            ' inserted, sNewID stays "", the TryParse below sets Practice_Doc_ID to 0, and the
            ' function returns False.
            If myDoc.Doc_Name <> "" And sOriginalPath <> "" Then

                'if the practice doc directory doesn't exist yet, create it
                If My.Computer.FileSystem.DirectoryExists(util.PracticeDocLoc) = False Then
                    My.Computer.FileSystem.CreateDirectory(util.PracticeDocLoc)
                End If

                'make a copy of the selected file and put it in the practice doc directory
                My.Computer.FileSystem.CopyFile(sOriginalPath, util.PracticeDocLoc & sFileName, True)

                'insert the new record
                sSQL = "INSERT INTO Practice_Docs (File_Location, Doc_Name, Age_Group_ID, Drill_Type_ID, Description, Is_Full_Practice) " & _
                        "VALUES ('" & util.AddApostrophe(sFileName) & "', " & util.StrOrNull(myDoc.Doc_Name, True, True) & ", " & util.NumberOrNull(myDoc.Age_Group_ID) & ", " & _
                                    util.NumberOrNull(myDoc.Drill_Type_ID) & ", " & util.StrOrNull(myDoc.Description, True, True) & ", " & util.BoolValue(myDoc.Is_Full_Practice) & ")"
                db.ExecSQL(sSQL, iRowsAffected, Nothing)

                'if the insert was a success, get the unique ID of this just added doc
                If iRowsAffected > 0 Then
                    ' Practice_Doc_ID is a COUNTER (see CreatePracticeDocTable), so the highest ID
                    ' is taken to be the row just inserted.
                    sSQL = "SELECT MAX(Practice_Doc_ID) FROM Practice_Docs "
                    Call db.ExecScalarSQL(sSQL, sNewID)

                    'set the state flag for the calling sub/function
                    myDoc.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                    ' EntityState is reset first so the raised RowHeaderColor and
                    ' Mod_Ctrl_Visibility re-read as clean.
                    myDoc.RowHeaderPropChange()
                End If

            End If

            'set the unique id on the doc object
            Int32.TryParse(sNewID, myDoc.Practice_Doc_ID)
            Return iRowsAffected > 0

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------
    'update an existing practice doc in the database, no check, as the doc name may be duplicated,
    'as this table is only for the real world docs
    '------------------------------------------------------------------------------------------------------------------------
    Public Function UpdatePracticeDoc(ByVal myDoc As clsPracticeDocRec) As Boolean
        Try
            Dim sSQL As String
            Dim iRowsAffected%

            'update only works if you pass in the id of the row
            If myDoc.Practice_Doc_ID > -1 And myDoc.Doc_Name <> "" Then
                ' File_Location is not updated here, so the stored file and its name stay as they
                ' were when the doc was added.
                sSQL = "UPDATE Practice_Docs " & _
                       "SET Doc_Name = '" & util.AddApostrophe(myDoc.Doc_Name) & "', Age_Group_ID = " & util.NumberOrNull(myDoc.Age_Group_ID) & ", " & _
                       "Drill_Type_ID = " & util.NumberOrNull(myDoc.Drill_Type_ID) & ", Description = " & util.StrOrNull(myDoc.Description, True, True) & ", " & _
                       "Is_Full_Practice = " & util.BoolValue(myDoc.Is_Full_Practice) & " " & _
                       "WHERE Practice_Doc_ID = " & myDoc.Practice_Doc_ID

                Call db.ExecSQL(sSQL, iRowsAffected, Nothing)
            End If

            'set the state flag for the calling sub/function
            If iRowsAffected > 0 Then
                myDoc.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                myDoc.RowHeaderPropChange()
            End If

            Return iRowsAffected > 0

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------
    'delete a practice doc from the database
    '------------------------------------------------------------------------------------------------------------------------
    Public Function DeletePracticeDoc(ByVal myDoc As clsPracticeDocRec) As Boolean
        Try
            Dim sSQL As String
            Dim iRowsAffected%

            sSQL = "DELETE FROM Practice_Docs WHERE Practice_Doc_ID = " & myDoc.Practice_Doc_ID
            Call db.ExecSQL(sSQL, iRowsAffected, Nothing)
            ' The file is deleted only after the row is removed. If DeleteFile throws, the row is
            ' already gone and the exception is rethrown instead of True being returned.
            If iRowsAffected > 0 Then My.Computer.FileSystem.DeleteFile(util.PracticeDocLoc & myDoc.File_Location)

            Return iRowsAffected > 0

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------
    'save some code by returning the drills as an object
    '------------------------------------------------------------------------------------------------------------------------
    Public Function GetDrill(ByVal iParmDocID As Integer) As clsPracticeDocRec
        Try
            Dim sSQL As String
            Dim iRowsAffected As Integer
            Dim myDrill As New clsPracticeDocRec
            Dim ds As New DataSet
            Dim dsItems As New DataSet

            ' The correlated subqueries return the lookup names. An ID with no lookup row gives a
            ' null Drill_Type or Age_Group, not a missing row.
            sSQL = "SELECT Practice_Doc_ID, File_Location, Doc_Name, Drill_Type_ID, Age_Group_ID, Description, Is_Full_Practice, " & _
                   "(SELECT Drill_Type FROM Drill_Types WHERE Drill_Type_ID = Practice_Docs.Drill_Type_ID) AS Drill_Type, " & _
                   "(SELECT Age_Group FROM Age_Groups WHERE Age_Group_ID = Practice_Docs.Age_Group_ID) AS Age_Group " & _
                   "FROM Practice_Docs WHERE Practice_Doc_ID = " & iParmDocID
            Call db.ExecSQL(sSQL, iRowsAffected, ds)

            'get the principle row
            If iRowsAffected > 0 Then
                ' With no matching row, an empty record (Practice_Doc_ID 0) is returned rather
                ' than Nothing.
                myDrill.Practice_Doc_ID = iParmDocID
                myDrill.File_Location = util.DsStrField(ds.Tables(0), 0, "File_Location", False, Nothing)
                myDrill.Doc_Name = util.DsStrField(ds.Tables(0), 0, "Doc_Name", False, Nothing)
                myDrill.Drill_Type_ID = util.DsIntField(ds.Tables(0), 0, "Drill_Type_ID", 0)
                myDrill.Age_Group_ID = util.DsIntField(ds.Tables(0), 0, "Age_Group_ID", 0)
                myDrill.Description = util.DsStrField(ds.Tables(0), 0, "Description", False, Nothing)
                ' The text read here is converted implicitly to Boolean, so the field must hold
                ' text VB can convert, such as "True" or "False".
                myDrill.Is_Full_Practice = util.DsStrField(ds.Tables(0), 0, "Is_Full_Practice", False, Nothing)
                myDrill.Drill_Type = util.DsStrField(ds.Tables(0), 0, "Drill_Type", False, Nothing)
                myDrill.Age_Group = util.DsStrField(ds.Tables(0), 0, "Age_Group", False, Nothing)
            End If

            Return myDrill

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------
    'return the practice docs to the calling sub/function.  If an array of drill types and age groups are passed into this 
    'function, then return only those drills filtered on the criteria.
    '------------------------------------------------------------------------------------------------------------------------
    Public Function GetDrills(Optional ByVal iaDrillTypes() As Integer = Nothing, Optional ByVal iaAgeGroups() As Integer = Nothing) As ObservableCollection(Of clsPracticeDocRec)
        Dim oleDbRdr As OleDbDataReader = Nothing

        Try
            Dim sSQL As String
            Dim i As Integer
            Dim sDrillTypeWhere As String = ""
            Dim sAgeGroupWhere As String = ""
            Dim myDrill As clsPracticeDocRec
            Dim oDrills As New ObservableCollection(Of clsPracticeDocRec)

            'build the where clause for drill type filter, if there is one
            If Not iaDrillTypes Is Nothing Then
                ' An empty array skips the loop and leaves the clause "", so it filters nothing,
                ' the same as Nothing. Example: {2, 5} gives "d.Drill_Type_ID IN (2, 5) ".
                For i = 0 To iaDrillTypes.Length - 1
                    If i = 0 Then
                        sDrillTypeWhere = "d.Drill_Type_ID IN (" & iaDrillTypes(i)
                    Else
                        sDrillTypeWhere = sDrillTypeWhere & ", " & CStr(iaDrillTypes(i))
                    End If
                Next
                If sDrillTypeWhere <> "" Then sDrillTypeWhere = sDrillTypeWhere & ") "
            End If

            'build the where clause for age group filter, if there is one
            If Not iaAgeGroups Is Nothing Then
                For i = 0 To iaAgeGroups.Length - 1
                    If i = 0 Then
                        sAgeGroupWhere = "Age_Group_ID IN (" & iaAgeGroups(i)
                    Else
                        sAgeGroupWhere = sAgeGroupWhere & ", " & iaAgeGroups(i)
                    End If
                Next
                If sAgeGroupWhere <> "" Then sAgeGroupWhere = sAgeGroupWhere & ") "
            End If

            'build either 0, 1 or 2 where clauses
            If sDrillTypeWhere <> "" Then
                ' Every fragment ends in a space so ORDER BY follows cleanly. With both filters:
                ' "WHERE d.Drill_Type_ID IN (2, 5) AND Age_Group_ID IN (1) ".
                sDrillTypeWhere = "WHERE " & sDrillTypeWhere
                If sAgeGroupWhere <> "" Then sAgeGroupWhere = "AND " & sAgeGroupWhere
            ElseIf sAgeGroupWhere <> "" Then
                sAgeGroupWhere = "WHERE " & sAgeGroupWhere
            End If

            'get the drills
            sSQL = "SELECT d.Practice_Doc_ID, d.File_Location, d.Doc_Name, d.Drill_Type_ID, d.Age_Group_ID, d.Description, d.Is_Full_Practice, " & _
                   "(SELECT Drill_Type FROM Drill_Types WHERE Drill_Type_ID = d.Drill_Type_ID) AS Drill_Type, " & _
                   "(SELECT Age_Group FROM Age_Groups WHERE Age_Group_ID = d.Age_Group_ID) AS Age_Group " & _
                   "FROM Practice_Docs d " & _
                   sDrillTypeWhere & sAgeGroupWhere & _
                   "ORDER BY Doc_Name "

            oleDbRdr = db.ExecSQL_DR(sSQL)

            Do While oleDbRdr.Read
                myDrill = New clsPracticeDocRec
                myDrill.Practice_Doc_ID = util.RdrIntField(oleDbRdr, "Practice_Doc_ID", 0)
                myDrill.File_Location = util.RdrStrField(oleDbRdr, "File_Location", False, Nothing)
                myDrill.Doc_Name = util.RdrStrField(oleDbRdr, "Doc_Name", False, Nothing)
                myDrill.Drill_Type_ID = util.RdrIntField(oleDbRdr, "Drill_Type_ID", 0)
                myDrill.Age_Group_ID = util.RdrIntField(oleDbRdr, "Age_Group_ID", 0)
                myDrill.Description = util.RdrStrField(oleDbRdr, "Description", False, Nothing)
                myDrill.Is_Full_Practice = util.RdrStrField(oleDbRdr, "Is_Full_Practice", False, Nothing)
                myDrill.Drill_Type = util.RdrStrField(oleDbRdr, "Drill_Type", False, Nothing)
                myDrill.Age_Group = util.RdrStrField(oleDbRdr, "Age_Group", False, Nothing)
                ' Each property setter above marks the record Modified, so the state is reset
                ' after filling.
                myDrill.EntityState = clsDirtyDog.EntityStateEnum.Unchanged

                oDrills.Add(myDrill)
            Loop

            Return oDrills

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        Finally
            'close the reader
            If Not oleDbRdr Is Nothing Then
                ' Runs on both the success and the error path, so the reader is always closed.
                oleDbRdr.Close()
                oleDbRdr = Nothing
            End If
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------
    'determine if the practice drill tables exist in the current data file.  The upgrade may have been canceled or failed
    'on pervious upgrade activity
    '------------------------------------------------------------------------------------------------------------------------
    Public Function PracticeDocTablesExist() As Boolean
        Try
            Dim sSQL As String
            Dim sExists As String = ""
            Dim bResult As Boolean = True

            'try to select from the table, if you get an error the table does not exist
            sSQL = "SELECT COUNT(*) FROM Practice_Docs"
            Try
                ' Any exception from this query, not only a missing table, makes the method return
                ' False.
                db.ExecScalarSQL(sSQL, sExists)
            Catch ex As Exception
                ex = Nothing
                bResult = False
            End Try

            Return bResult

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------
    'create the practice doc table during an upgrade
    '------------------------------------------------------------------------------------------------------------------------
    Public Sub CreatePracticeDocTable()
        Try
            Dim sSQL As String
            Dim iRowsAffected%

            'doing a insert, edit, upgrade script
            sSQL = "CREATE TABLE Practice_Docs (" & _
                   "Practice_Doc_ID COUNTER, " & _
                   "File_Location TEXT(255) NOT NULL, " & _
                   "Doc_Name TEXT(255) NOT NULL, " & _
                   "Age_Group_ID INTEGER, " & _
                   "Drill_Type_ID INTEGER, " & _
                   "Description MEMO, " & _
                   "Is_Full_Practice YESNO, " & _
                   "PRIMARY KEY (Practice_Doc_ID))"
            ' This fails if Practice_Docs already exists, and the error is rethrown. Call it only
            ' after PracticeDocTablesExist returns False.
            Call db.ExecSQL(sSQL, iRowsAffected, Nothing)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
#End Region

End Class
