' Reads and writes rows of the Positions table through clsDataAccess, turning each row into a
' clsPositionRec. The data and utility helpers are created once in the constructor and shared by
' every method. A scheme's full list is read through a data reader in Block_Num order. Single
' lookups, by scheme and name or by ID, run through a DataSet and return a blank record when
' nothing matches. Adding inserts one row, deleting removes all of a scheme's positions at once,
' and each method rethrows failures with its name prefixed to the message.
Imports System.Collections.ObjectModel
Imports System.Data.OleDb
Imports System.Windows.Controls
Public Class clsPositions

    Dim db As clsDataAccess
    Dim util As clsUtilityLib

    Public Sub New()
        MyBase.New()
        Try
            db = New clsDataAccess
            util = New clsUtilityLib
        Catch ex As Exception
            Throw New Exception("clsPositions.New->" & ex.Message, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Rows arrive in ascending Block_Num order and the ObservableCollection keeps that order,
    ''' while a scheme with no positions gives an empty collection. The reader is closed in Finally,
    ''' so it is released whether the loop finishes or throws.
    ''' </summary>
    Public Function GetPositionsForScheme(ByVal iSchemeID As Integer) As ObservableCollection(Of clsPositionRec)
        'Return all the positions for the specified scheme
        Dim dr As OleDbDataReader = Nothing
        Try
            Dim sSQL As String
            Dim myPositionRec As clsPositionRec
            Dim myPositions As New ObservableCollection(Of clsPositionRec)

        sSQL = "SELECT Position_ID, Scheme_ID, Group_ID, Block_Num, Position_Name " & _
                "FROM Positions " & _
                "WHERE Scheme_ID = " & iSchemeID & _
                " ORDER BY Block_Num ASC" 


            dr = db.ExecSQL_DR(sSQL)
            Do While dr.Read
                myPositionRec = New clsPositionRec
                myPositionRec.Position_ID = util.RdrIntField(dr, "Position_ID", 0)
                myPositionRec.Scheme_ID = util.RdrIntField(dr, "Scheme_ID", 0)
                myPositionRec.Group_ID = util.RdrIntField(dr, "Group_ID", 0)
                myPositionRec.Block_Num = util.RdrIntField(dr, "Block_Num", 0)
                myPositionRec.Position_Name = util.RdrStrField(dr, "Position_Name", False, Nothing)
                myPositions.Add(myPositionRec)
            Loop

            Return myPositions

        Catch ex As Exception
            Throw New Exception("clsPositions.GetPositionsForScheme->" + ex.Message, ex)

        Finally
            If dr Is Nothing = False Then
                dr.Close()
                dr = Nothing
            End If
        End Try

    End Function

    Public Function GetPositionForSchemeAndName(ByVal iSchemeID As Integer, ByVal sPositionName As String) As clsPositionRec
        Try
            Dim sSQL As String
            Dim ds As New DataSet
            Dim iRows As Integer
            ' Never returns Nothing: when no row matches, this record comes back as created, so a
            ' miss shows as Position_ID left at 0.
            Dim myPosition = New clsPositionRec

            ' The name goes through util.AddApostrophe before being placed between single quotes,
            ' while the numeric scheme ID is concatenated directly.
            sSQL = "SELECT Position_ID, Scheme_ID, Group_ID, Block_Num, Position_Name " & _
                   "FROM Positions " & _
                   "WHERE Scheme_ID = " & iSchemeID & _
                   " AND Position_Name = '" & util.AddApostrophe(sPositionName) & "'"

            db.ExecSQL(sSQL, iRows, ds)


            If iRows > 0 Then
                'There should only be one row returned
                myPosition.Position_ID = util.DsIntField(ds.Tables(0), 0, "Position_ID", 0)
                myPosition.Scheme_ID = util.DsIntField(ds.Tables(0), 0, "Scheme_ID", 0)
                myPosition.Group_ID = util.DsIntField(ds.Tables(0), 0, "Group_ID", 0)
                myPosition.Block_Num = util.DsIntField(ds.Tables(0), 0, "Block_Num", 0)
                myPosition.Position_Name = util.DsStrField(ds.Tables(0), 0, "Position_Name", False, Nothing)

            End If

            Return (myPosition)

        Catch ex As Exception
            Throw New Exception("clsPositions.GetPositionForSchemeAndName->" + ex.Message, ex)
        End Try
    End Function

    Public Function GetPositionForID(ByVal iPositionID As Integer) As clsPositionRec
        Try
            Dim sSQL As String
            Dim ds As New DataSet
            Dim iRows As Integer
            ' Same blank-record result as the lookup by name when the ID is not found.
            Dim myPosition = New clsPositionRec

            sSQL = "SELECT Position_ID, Scheme_ID, Group_ID, Block_Num, Position_Name " & _
                   "FROM Positions " & _
                   "WHERE Position_ID = " & iPositionID

            db.ExecSQL(sSQL, iRows, ds)


            If iRows > 0 Then
                'There should only be one row returned
                myPosition.Position_ID = util.DsIntField(ds.Tables(0), 0, "Position_ID", 0)
                myPosition.Scheme_ID = util.DsIntField(ds.Tables(0), 0, "Scheme_ID", 0)
                myPosition.Group_ID = util.DsIntField(ds.Tables(0), 0, "Group_ID", 0)
                myPosition.Block_Num = util.DsIntField(ds.Tables(0), 0, "Block_Num", 0)
                myPosition.Position_Name = util.DsStrField(ds.Tables(0), 0, "Position_Name", False, Nothing)

            End If

            Return (myPosition)

        Catch ex As Exception
            Throw New Exception("clsPositions.GetPositionForID->" + ex.Message, ex)
        End Try
    End Function

    Public Sub AddPosition(ByVal myPosition As clsPositionRec)
        Try
            Dim sSQL As String
            Dim iRows As Integer
            ' Position_ID is left out of the insert, and no new ID is read back into myPosition,
            ' so the passed record keeps whatever ID it had. The name is passed through
            ' util.AddApostrophe as in the lookup.
            sSQL = "INSERT INTO Positions (Scheme_ID,  Block_Num, Group_ID, Position_Name) " & _
                    "VALUES (" & myPosition.Scheme_ID & ", " & _
                               myPosition.Block_Num & ", " & _
                               myPosition.Group_ID & ", " & _
                               "'" & util.AddApostrophe(myPosition.Position_Name) + "')"
            db.ExecSQL(sSQL, iRows, Nothing)
        
        Catch ex As Exception
            Throw New Exception("clsPositions.AddPosition->" + ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes every position row of the given scheme in one statement. This message carries the
    ''' method name only, without the class prefix the other methods use.
    ''' </summary>
    Public Sub DeletePositionsForScheme(ByVal iSchemeID As Integer)
        Try
            Dim sSQL As String
            Dim iRows As Integer
            sSQL = "DELETE FROM Positions " & _
                    "WHERE Scheme_ID = " & iSchemeID
            db.ExecSQL(sSQL, iRows, Nothing)

        Catch ex As Exception
            Throw New Exception("DeletePositionsForScheme->" + ex.Message, ex)
        End Try
    End Sub
End Class
