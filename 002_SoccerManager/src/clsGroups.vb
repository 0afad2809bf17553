' Reads and writes the Groups table for clsGroupRec objects through clsDataAccess, building SQL
' text with names passed through util.AddApostrophe. The loaders return records in the Unchanged
' state. AddGroup and UpdateGroup write a record, reset it to Unchanged and refresh its row-header
' bindings, so the edit highlight clears. Each method rethrows a failure with its own name in
' front of the message.
Imports System.Collections.ObjectModel

Public Class clsGroups

    Private db As clsDataAccess
    Private util As clsUtilityLib

    Public Sub New()
        Try
            db = New clsDataAccess
            util = New clsUtilityLib
        Catch ex As Exception
            Throw New Exception("clsGroups.New->" & ex.Message, ex)
        End Try
    End Sub

#Region "AddUpdateTeam"
    Public Sub AddGroup(ByVal myGroup As clsGroupRec)
        Dim iRetVal As Int32
        Try
            ' Group_ID is left out of the column list, so the database assigns it; it is read back
            ' below.
            Dim sSQL As String = ("INSERT INTO Groups (Group_Name) " & "VALUES ('" _
             & util.AddApostrophe(myGroup.Group_Name) & "')")

            db.ExecSQL(sSQL, iRetVal)
            ' Reached only if ExecSQL did not throw, so a failed insert leaves the row marked
            ' unsaved. The new row's ID (the highest) lets a later Save in the same window update it.
            Dim sNewID As String = ""
            db.ExecScalarSQL("SELECT MAX(Group_ID) FROM Groups", sNewID)
            myGroup.Group_ID = CInt(sNewID)
            ' The reset comes before the notification, so the RowHeaderColor that bindings read
            ' again returns White.
            myGroup.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            myGroup.RowHeaderPropChange()

        Catch ex As Exception
            Throw New Exception("clsGroups.AddGroup->" & ex.Message, ex)
        End Try

    End Sub

    Public Sub UpdateGroup(ByVal myGroup As clsGroupRec)
        Dim iRetVal As Int32
        Try
            Dim sSQL As String = ("UPDATE Groups SET " & _
             "Group_Name = '" & util.AddApostrophe(myGroup.Group_Name) & "' " & _
             "WHERE Group_ID = " & myGroup.Group_ID)

            db.ExecSQL(sSQL, iRetVal)
            myGroup.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            myGroup.RowHeaderPropChange()

        Catch ex As Exception
            Throw New Exception("clsGroups.UpdateGroup0>" & ex.Message, ex)
        End Try

    End Sub
#End Region

#Region "GetData"

    Public Function GetGroups(ByVal bOrderByGroupID As Boolean) As ObservableCollection(Of clsGroupRec)
        Dim iRetVal As Int32
        Try
            Dim ds As New DataSet
            Dim sCriteria As String
            Dim sSQL As String
            Dim myGroup As clsGroupRec
            Dim myGroups As New ObservableCollection(Of clsGroupRec)


            ' Example: False gives "SELECT Group_ID, Group_Name FROM Groups ORDER BY Group_Name
            ' ASC", and True sorts by Group_ID.
            If bOrderByGroupID Then
                sCriteria = "Group_ID"
            Else
                sCriteria = "Group_Name"
            End If

            sSQL = "SELECT Group_ID, Group_Name FROM Groups " & _
               "ORDER BY " & sCriteria & " ASC"

            db.ExecSQL(sSQL, iRetVal, ds)

            ' Reads the first table ExecSQL filled; when there are zero rows, the loop is skipped
            ' and an empty collection is returned.
            For i As Int32 = 0 To ds.Tables(0).Rows.Count - 1
                myGroup = New clsGroupRec
                With myGroup
                    .Group_ID = util.DsIntField(ds.Tables(0), i, "Group_ID")
                    .Group_Name = util.DsStrField(ds.Tables(0), i, "Group_Name")
                    ' This must come after the field assignments, because the Group_Name setter
                    ' marks a new record Modified whenever the loaded name differs from its unset
                    ' value.
                    .EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                    myGroups.Add(myGroup)
                End With
            Next i

            Return myGroups

        Catch ex As Exception
            Throw New Exception("clsGroups.GetGroups->" & ex.Message, ex)
        End Try

    End Function


    Public Function GetGroupForID(ByVal iGroupID As Int32) As clsGroupRec
        Dim iRetVal As Int32
        Try
            Dim ds As New DataSet
            Dim myGroup As New clsGroupRec
            Dim sSQL As String


            sSQL = "SELECT Group_ID, Group_Name FROM Groups " & _
               "WHERE Group_ID = " & iGroupID

            db.ExecSQL(sSQL, iRetVal, ds)

            ' When iRetVal is not positive, the fresh record is returned as constructed, with
            ' Group_ID 0 and no name, rather than Nothing.
            If iRetVal > 0 Then
                With myGroup
                    .Group_ID = util.DsIntField(ds.Tables(0), 0, "Group_ID")
                    .Group_Name = util.DsStrField(ds.Tables(0), 0, "Group_Name")
                    .EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                End With
            End If

            Return myGroup

        Catch ex As Exception
            Throw New Exception("clsGroups.GetGroupForID->" & ex.Message, ex)
        End Try

    End Function
#End Region

End Class
