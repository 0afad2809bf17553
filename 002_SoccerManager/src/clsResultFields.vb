' Reads and writes rows of the Result_Field_Def table as clsResultFieldsRec objects, each with a
' name, a sort order and three flags. The two lookups build records from query rows, turn the
' integer flag columns into "True"/"False" strings and mark each record Unchanged. The add and
' update methods write those strings back through util.BoolValue, and mark the record Unchanged
' again only when a row was affected. GetNextSortNumber returns one past the highest Sort_Order in
' one Track_For_Us group. Every method wraps any exception in a new one whose message starts with
' the class and method name, and keeps the original as the inner exception.
Imports System.Collections.ObjectModel

Public Class clsResultFields
    Private util As clsUtilityLib
    Private db As clsDataAccess

    '//-------------------------------------------------------------------------------
    Public Sub New()
        Try
            util = New clsUtilityLib
            db = New clsDataAccess
        Catch ex As Exception
            ' The wrapped message reads like "clsResultFields.New->" followed by the inner
            ' message, so nested failures build a chain of method names.
            Throw(New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex))
        End Try
    End Sub

    '//-------------------------------------------------------------------------------
    Public Function GetResultFields(ByVal bOurFields As Boolean, ByVal bOnlyGetActive As Boolean) As ObservableCollection(Of clsResultFieldsRec)
        Try
            Dim myData As New DataSet
            Dim iRowCtr As Integer
            Dim sWhereClause As String = ""
            Dim sSQL As String
            Dim iNumRows As Integer
            Dim myRec As New clsResultFieldsRec
            Dim myPlayers As New ObservableCollection(Of clsResultFieldsRec)

            ' Example: with bOurFields True and bOnlyGetActive True, the query filters on
            ' Track_For_Us and then "AND Is_Active = ...". With bOnlyGetActive False the clause
            ' stays empty. Its trailing space keeps it from running into ORDER BY.
            If bOnlyGetActive Then
                '//Get ONLY Active fields
                sWhereClause = "AND Is_Active = " & util.BoolValue(True) & " "
            End If

            ' Ordering by Sort_Order means the returned collection is already in display order,
            ' and callers do not need to sort it.
            sSQL = "SELECT Field_ID, Field_Name, Sort_Order, Is_Active, Track_For_Us, Track_For_Them " & _
                   "FROM Result_Field_Def  " & _
                   "WHERE Track_For_Us = " & util.BoolValue(bOurFields) & " " & sWhereClause & _
                   "ORDER BY Sort_Order"
            db.ExecSQL(sSQL, iNumRows, myData)
            ' An empty result table skips the loop, so the caller gets an empty collection rather
            ' than Nothing.
            For iRowCtr = 0 To myData.Tables(0).Rows.Count - 1
                ' A new instance is needed on each pass; reusing one object would add the same
                ' record to the collection once per row, and every entry would show the last row.
                myRec = New clsResultFieldsRec
                myRec.Field_ID = util.DsIntField(myData.Tables(0), iRowCtr, "Field_ID", 0)
                myRec.Field_Name = util.DsStrField(myData.Tables(0), iRowCtr, "Field_Name", False, Nothing)
                myRec.Sort_Order = util.DsIntField(myData.Tables(0), iRowCtr, "Sort_Order", 0)
                ' The flag columns are read as integers with a default of 0, then stored as the
                ' strings "True" or "False". Add and update convert these strings back with
                ' util.BoolValue.
                myRec.Is_Active = util.BoolToString(util.DsIntField(myData.Tables(0), iRowCtr, "Is_Active", 0), "True", "False")
                myRec.Track_For_Us = util.BoolToString(util.DsIntField(myData.Tables(0), iRowCtr, "Track_For_Us", 0), "True", "False")
                myRec.Track_For_Them = util.BoolToString(util.DsIntField(myData.Tables(0), iRowCtr, "Track_For_Them", 0), "True", "False")
                ' Marking loaded records Unchanged keeps freshly read rows from being treated as
                ' edits needing a save.
                myRec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                myPlayers.Add(myRec)
            Next
            Return (myPlayers)
        Catch ex As Exception
            Throw(New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex))
        End Try
    End Function

    '//------------------------------------------------------------------------------------------------
    Public Function GetResultFieldForID(ByVal iFieldID As Integer) As clsResultFieldsRec

        Try
            Dim myData As New DataSet
            Dim iNumRows As Integer
            Dim myRec As New clsResultFieldsRec
            Dim sSQL As String

            sSQL = "SELECT Field_ID, Field_Name, Sort_Order, Is_Active, Track_For_Us, Track_For_Them " & _
                   "FROM Result_Field_Def  " & _
                   "WHERE Field_ID = " & iFieldID
            db.ExecSQL(sSQL, iNumRows, myData)
            ' When no row has this ID, the method returns the new record from above with no fields
            ' read and its EntityState not set here.
            If iNumRows > 0 Then
                myRec.Field_ID = util.DsIntField(myData.Tables(0), 0, "Field_ID", 0)
                myRec.Field_Name = util.DsStrField(myData.Tables(0), 0, "Field_Name", False, Nothing)
                myRec.Sort_Order = util.DsIntField(myData.Tables(0), 0, "Sort_Order", 0)
                myRec.Is_Active = util.BoolToString(util.DsIntField(myData.Tables(0), 0, "Is_Active", 0), "True", "False")
                myRec.Track_For_Us = util.BoolToString(util.DsIntField(myData.Tables(0), 0, "Track_For_Us", 0), "True", "False")
                myRec.Track_For_Them = util.BoolToString(util.DsIntField(myData.Tables(0), 0, "Track_For_Them", 0), "True", "False")
                myRec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            End If

            Return (myRec)

        Catch ex As Exception
            Throw(New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex))
        End Try
    End Function

    '//------------------------------------------------------------------------------------------------
    Public Sub AddResultField(ByVal rec As clsResultFieldsRec)
        Try
            Dim sSQL As String
            Dim iNumRows As Integer

            ' In Visual Basic, a Field_Name of Nothing also compares equal to "", so a missing
            ' name throws too, before any SQL is built. The catch below then adds the method
            ' prefix.
            If rec.Field_Name = "" Then
                Throw New Exception("Programming Error! Field Name not passed in to method.")
            End If

            sSQL = "INSERT INTO Result_Field_Def (Field_Name, Sort_Order, Is_Active, Track_For_Us, Track_For_Them) " & _
                   "VALUES ('" & util.AddApostrophe(rec.Field_Name) & "', " & _
                               rec.Sort_Order & ", " & _
                               util.BoolValue(rec.Is_Active) & ", " & _
                               util.BoolValue(rec.Track_For_Us) & ", " & _
                               util.BoolValue(rec.Track_For_Them) & ")"


            db.ExecSQL(sSQL, iNumRows, Nothing)
            ' The record becomes Unchanged only when a row was actually inserted. Otherwise it
            ' stays dirty and its row header stays green. The new row's ID (the highest, as in the
            ' other Add methods) lets a later Save in the same window update the row, not add it again.
            If iNumRows > 0 Then
                Dim sNewID As String = ""
                ' MAX is read only after the insert reports a row, so the new row is included in
                ' the result.
                db.ExecScalarSQL("SELECT MAX(Field_ID) FROM Result_Field_Def", sNewID)
                rec.Field_ID = CInt(sNewID)
                rec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                rec.RowHeaderPropChange()
            End If
        Catch ex As Exception
            Throw(New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex))
        End Try

    End Sub

    '//---------------------------------------------------------------------------------------------
    Public Sub UpdateResultField(ByVal rec As clsResultFieldsRec)
        Try
            Dim sSQL As String
            Dim iNumRows As Integer

            ' The row is chosen only by rec.Field_ID. A record that never got an ID from
            ' AddResultField matches no row, leaves iNumRows at 0, and stays dirty.
            sSQL = "UPDATE Result_Field_Def SET Field_Name = '" & util.AddApostrophe(rec.Field_Name) & "', " & _
                                              "Sort_Order = " & rec.Sort_Order & ", " & _
                                              "Is_Active = " & util.BoolValue(rec.Is_Active) & ", " & _
                                              "Track_For_Us = " & util.BoolValue(rec.Track_For_Us) & ", " & _
                                              "Track_For_Them = " & util.BoolValue(rec.Track_For_Them) & " " & _
                    "WHERE Field_ID = " & rec.Field_ID

            db.ExecSQL(sSQL, iNumRows, Nothing)

            If iNumRows > 0 Then
                rec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                rec.RowHeaderPropChange()
            End If
        Catch ex As Exception
            Throw(New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex))
        End Try
    End Sub

    '//------------------------------------------------------------------------------
    Public Function GetNextSortNumber(ByVal bOurFields As Boolean) As Integer

        Try
            Dim sSQL As String
            Dim sMax As String = ""
            Dim iMax As Integer = 1

            '//Get next available sort number
            sSQL = "SELECT MAX(Sort_Order) " & _
                   "FROM Result_Field_Def " & _
                   "WHERE Track_For_Us = " & util.BoolValue(bOurFields)
            db.ExecScalarSQL(sSQL, sMax)
            ' Example: a stored maximum of 7 gives 8. If sMax is still empty, for example when the
            ' group has no rows, the default of 1 is returned. CDbl comes first so that a numeric
            ' string is parsed before adding 1.
            If sMax <> "" Then iMax = CInt(CDbl(sMax) + 1)

            Return (iMax)

        Catch ex As Exception
            Throw(New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex))
        End Try

    End Function

End Class
