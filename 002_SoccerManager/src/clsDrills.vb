''' <summary>
''' Reads and writes drill records and their two lookup lists, age groups and drill types, in an
''' OleDb database, building SQL text that a clsDataAccess instance runs while clsUtilityLib formats
''' values for the SQL and reads fields back. The add and update methods for drills and age groups
''' check the required text fields, run one statement, and, when a row was affected, mark the passed
''' object Unchanged and raise its row-header notifications so a bound grid stops showing it as
''' modified. The read methods build a new record object per returned row and hand them back in
''' ObservableCollections for binding. DrillTablesExist probes for the Drills table, and
''' CreateDrillTables creates Age_Groups, Drill_Types and then Drills as three separate statements.
''' </summary>
Public Class clsDrills
    Private db As clsDataAccess
    Private util As clsUtilityLib

    Public Sub New()
        ' Every method uses both helpers, so they are created once per instance, and any failure
        ' here is rethrown with the class and method name attached.
        Try
            db = New clsDataAccess
            util = New clsUtilityLib
        Catch ex As Exception
            ' Each method wraps errors the same way, so a failure deep in a call chain reaches the
            ' caller with a prefix like "clsDrills.AddDrill->" in front of the inner message, and
            ' the original exception is kept as InnerException.
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

#Region " Drills Specific Logic "

    ''' <summary>
    ''' Inserts only when both Drill_Name and Drill are non-empty; otherwise no SQL runs,
    ''' RowsAffected stays 0 and False is returned. On success the new ID is written back into the
    ''' passed object rather than returned.
    ''' </summary>
    Public Function AddDrill(ByVal myDrill As clsDrillRec) As Boolean
        Dim sSQLStatement As String     'string to store SQL statement
        Dim RowsAffected As Integer = 0

        Try
            Dim sResult As String = ""
            If myDrill.Drill_Name <> "" And myDrill.Drill <> "" Then
                ' The two text columns are quoted here after AddApostrophe, while the StrOrNull
                ' result for Comments is placed with no surrounding quotes, so whatever it returns
                ' becomes the whole SQL literal for that column.
                sSQLStatement = "INSERT INTO Drills (Drill_Type_ID, Age_Group_ID, Drill_Name, " & _
                                "Drill, Comments) VALUES (" & _
                util.NumberOrNull(myDrill.Drill_Type_ID) & ", " & _
                util.NumberOrNull(myDrill.Age_Group_ID) & ", '" & _
                util.AddApostrophe(myDrill.Drill_Name) & "', '" & _
                util.AddApostrophe(myDrill.Drill) & "', " & _
                util.StrOrNull(myDrill.Comments, True, True) & ")"

                ' RowsAffected is read right after this call, so ExecSQL is relied on to set it
                ' through the argument.
                db.ExecSQL(sSQLStatement, RowsAffected)
                'need to get newly inserted Row ID to return via the object received (Return db.LastAutoNumber)
                If RowsAffected > 0 Then
                    ' The ID of the row just inserted is read back as the largest Drill_ID in the
                    ' table, since the COUNTER column hands out increasing values.
                    sSQLStatement = "SELECT MAX(Drill_ID) FROM Drills "
                    db.ExecScalarSQL(sSQLStatement, sResult)
                    'reset since no longer new
                    myDrill.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                    ' After EntityState goes back to Unchanged, this re-raises RowHeaderColor,
                    ' RowHeaderText and Mod_Ctrl_Visibility, so a bound grid re-reads the
                    ' IsDirty-based header color and hides the modification cell.
                    myDrill.RowHeaderPropChange()
                End If
            End If

            'return result
            Int32.TryParse(sResult, myDrill.Drill_ID)
            ' The TryParse above runs on every path, not only after a successful insert. When
            ' nothing was inserted, sResult is still "", the parse fails and Drill_ID is set to 0,
            ' replacing the -1 from clsDrillRec's constructor.
            Return (RowsAffected > 0)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when Drill_ID is above -1 and Drill_Name and Drill are non-empty. A fresh record
    ''' still holding -1 is skipped and returns False, but an ID of 0 passes the check and the
    ''' UPDATE is sent.
    ''' </summary>
    Public Function UpdateDrill(ByVal myDrill As clsDrillRec) As Boolean
        Dim sSQLStatement As String
        Dim RowsAffected As Integer

        Try
            'make sure Drill_ID is set and the required fields
            If myDrill.Drill_ID > -1 And myDrill.Drill_Name <> "" And myDrill.Drill <> "" Then
                ' Every editable column is rewritten from the object, not just the changed ones,
                ' so the object must hold the full current row before this is called.
                sSQLStatement = "UPDATE Drills " & _
                    "SET Drill_Name = '" & util.AddApostrophe(myDrill.Drill_Name) & "', " & _
                    "Drill_Type_ID = " & util.NumberOrNull(myDrill.Drill_Type_ID) & ", " & _
                    "Age_Group_ID = " & util.NumberOrNull(myDrill.Age_Group_ID) & ", " & _
                    "Drill = '" & util.AddApostrophe(myDrill.Drill) & "', " & _
                    "Comments = " & util.StrOrNull(myDrill.Comments, True, True) & " " & _
                    "WHERE Drill_ID = " & myDrill.Drill_ID

                'execute query
                db.ExecSQL(sSQLStatement, RowsAffected)
            End If

            ' The state is reset only when a row actually matched. With zero rows the object stays
            ' dirty and the grid keeps showing it as modified.
            If RowsAffected > 0 Then
                'reset since no longer new
                myDrill.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                myDrill.RowHeaderPropChange()
            End If

            Return (RowsAffected > 0) 'if successful return true

        Catch ex As Exception
            ' MethodBase.GetCurrentMethod is the same shared member the other handlers reach
            ' through MethodInfo, so the message format is identical.
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Requires an ID above 0, stricter than UpdateDrill's above -1, so both 0 and -1 do nothing
    ''' and return False. Only the Drills row is removed; the lookup tables are not touched.
    ''' </summary>
    Public Function DeleteDrill(ByVal iDrillID As Integer) As Boolean
        Dim sSQLStatement As String 'string to store SQL statement
        Dim RowsAffected As Integer

        Try
            If iDrillID > 0 Then   'only perform if there is a drill ID to delete
                'delete from Drills records
                sSQLStatement = "DELETE FROM Drills WHERE Drill_ID = " & iDrillID
                db.ExecSQL(sSQLStatement, RowsAffected)
            End If

            Return (RowsAffected > 0) 'if successful return true

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Always returns an object, never Nothing. When no row matches, it is a fresh clsDrillRec
    ''' whose Drill_ID is still -1 from its constructor, which callers can test for.
    ''' </summary>
    Public Function GetDrill(ByVal iParmDrillID As Integer) As clsDrillRec
        Dim sSQLStatement As String     'string to store SQL statement
        Dim RowsAffected As Integer = 0

        Try
            Dim myItem As New clsDrillRec
            Dim dsItem As New DataSet
            Dim dsList As New DataSet

            'need to retrieve the Drill with its Drill Type and Age Group
            sSQLStatement = "SELECT Drill_ID, Drill_Type_ID, Age_Group_ID, Drill_Name, Drill, Comments, (SELECT Drill_Type FROM Drill_Types WHERE Drill_Type_ID = Drills.Drill_Type_ID) AS Drill_Type, (SELECT Age_Group FROM Age_Groups WHERE Age_Group_ID = Drills.Age_Group_ID) AS Age_Group " & _
                "FROM Drills WHERE Drill_ID = " & iParmDrillID
            ' This ExecSQL overload fills dsItem, and only row 0 of its first table is read below.
            db.ExecSQL(sSQLStatement, RowsAffected, dsItem)

            'set object properties from dataset
            If RowsAffected > 0 Then   'check that the table contains data
                ' The ID is copied from the parameter rather than read from the result, since the
                ' WHERE clause guarantees they match.
                myItem.Drill_ID = iParmDrillID

                myItem.Drill_Type_ID = util.DsIntField(dsItem.Tables(0), 0, "Drill_Type_ID", 0)
                myItem.Age_Group_ID = util.DsIntField(dsItem.Tables(0), 0, "Age_Group_ID", 0)
                myItem.Drill_Name = util.DsStrField(dsItem.Tables(0), 0, "Drill_Name")
                ' Drill, Comments, Drill_Type and Age_Group go through setters that call
                ' DataStateChanged with Modified whenever the value differs. Unlike GetDrills,
                ' this method does not set EntityState afterwards, so the returned object keeps
                ' whatever state those calls produced.
                myItem.Drill = util.DsStrField(dsItem.Tables(0), 0, "Drill")
                myItem.Comments = util.DsStrField(dsItem.Tables(0), 0, "Comments")

                myItem.Drill_Type = util.DsStrField(dsItem.Tables(0), 0, "Drill_Type")
                myItem.Age_Group = util.DsStrField(dsItem.Tables(0), 0, "Age_Group")
            End If

            Return myItem

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Either filter may be Nothing or empty, and then it adds no condition. For example, types {2,
    ''' 5} and ages {1} give "WHERE d.Drill_Type_ID IN (2, 5) AND Age_Group_ID IN (1) ", while no
    ''' filters return every drill.
    ''' </summary>
    Public Function GetDrills(Optional ByVal iaDrillTypes() As Integer = Nothing, Optional ByVal iaAgeGroups() As Integer = Nothing) As ObjectModel.ObservableCollection(Of clsDrillRec)
        Dim sSQLStatement As String
        Dim dReader As Data.OleDb.OleDbDataReader = Nothing
        Dim myItem As clsDrillRec
        Dim oitems As New ObjectModel.ObservableCollection(Of clsDrillRec)
        Dim sWhere1 As String = "", sWhere2 As String = ""

        Try
            'build WHERE clause with Drill Types
            If Not iaDrillTypes Is Nothing Then
                For i As Integer = 0 To iaDrillTypes.Length - 1
                    'constructing several SOQ filters to be concatenated
                    If i = 0 Then
                        ' The first element opens the IN list and later ones append ", n", so {2,
                        ' 5} builds "d.Drill_Type_ID IN (2, 5".
                        sWhere1 = "d.Drill_Type_ID IN (" & iaDrillTypes(i)
                    Else
                        sWhere1 &= ", " & iaDrillTypes(i)
                    End If
                Next
                ' The parenthesis is closed only when the loop produced text, so a zero-length
                ' array leaves sWhere1 empty instead of producing an unbalanced "IN (".
                If sWhere1 <> "" Then sWhere1 &= ") "
            End If

            'build WHERE clause with Age Group
            If Not iaAgeGroups Is Nothing Then
                For i As Integer = 0 To iaAgeGroups.Length - 1
                    'constructing several SOQ filters to be concatenated
                    If i = 0 Then
                        ' This clause carries no table alias, unlike the drill-type clause; it
                        ' resolves to the Drills column because Age_Groups appears only inside a
                        ' subquery.
                        sWhere2 = "Age_Group_ID IN (" & iaAgeGroups(i)
                    Else
                        sWhere2 &= ", " & iaAgeGroups(i)
                    End If
                Next
                If sWhere2 <> "" Then sWhere2 &= ") "
            End If

            'add AND between two optional parms
            If sWhere1 <> "" Then
                ' Whichever clause comes first gets WHERE and a second one gets AND. Each clause
                ' already ends in a space, which keeps ORDER BY separate in the final statement.
                sWhere1 = "WHERE " & sWhere1
                If sWhere2 <> "" Then sWhere2 = "AND " & sWhere2
            Else
                If sWhere2 <> "" Then
                    sWhere2 = "WHERE " & sWhere2
                End If
            End If


            ' The two correlated subqueries supply the display names. A drill whose type or
            ' age-group ID matches no lookup row gets NULL in that column instead of being
            ' dropped, as it would be with an inner join.
            sSQLStatement = "SELECT d.Drill_ID, d.Drill_Type_ID, d.Age_Group_ID, d.Drill_Name, d.Drill, d.Comments, " & _
                " (SELECT Drill_Type FROM Drill_Types WHERE Drill_Type_ID = d.Drill_Type_ID) AS Drill_Type, (SELECT Age_Group FROM Age_Groups WHERE Age_Group_ID = d.Age_Group_ID) AS Age_Group " & _
                "FROM Drills d " & sWhere1 & sWhere2 & "ORDER BY Drill_Name "

            'retrieve items
            dReader = db.ExecSQL_DR(sSQLStatement)

            'return a ObservableCollection with the items found
            Do While dReader.Read()
                'add item to list
                myItem = New clsDrillRec
                With myItem
                    ' A fresh record is filled per row, and each setter that raises a change is
                    ' called on the new object, not on an existing one.
                    .Drill_ID = util.RdrIntField(dReader, "Drill_ID", 0)
                    .Drill_Type_ID = util.RdrIntField(dReader, "Drill_Type_ID", 0)
                    .Age_Group_ID = util.RdrIntField(dReader, "Age_Group_ID", 0)
                    .Drill_Name = util.RdrStrField(dReader, "Drill_Name")
                    .Drill = util.RdrStrField(dReader, "Drill")
                    .Comments = util.RdrStrField(dReader, "Comments")
                    .Drill_Type = util.RdrStrField(dReader, "Drill_Type")
                    .Age_Group = util.RdrStrField(dReader, "Age_Group")
                    ' EntityState is set last, after the setters have raised Modified, so every
                    ' loaded row starts clean with a white header and a hidden modification cell.
                    .EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                    oitems.Add(myItem)
                End With
            Loop

            Return oitems

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        Finally
            ' The Finally block closes the reader whether the loop finished or threw; the returned
            ' collection was fully built before this runs.
            If Not dReader Is Nothing Then
                dReader.Close()
                dReader = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Decides that the tables exist by whether a COUNT(*) on Drills succeeds. Any query error, not
    ''' only a missing table, gives False, and the two lookup tables are not checked.
    ''' </summary>
    Public Function DrillTablesExist() As Boolean
        Dim sSQLStatement As String
        Dim bResult As Boolean = True
        Dim sMsg As String = ""

        Try
            sSQLStatement = "SELECT COUNT(*) FROM Drills"
            Try
                db.ExecScalarSQL(sSQLStatement, sMsg)
            Catch exQuery As Exception 'trapped query error
                ' The inner exception is deliberately swallowed so that a failed probe becomes
                ' False rather than reaching the outer handler.
                exQuery = Nothing
                bResult = False
            End Try

            Return bResult

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' COUNTER is the Jet/Access autonumber type that the MAX(...) read-backs in the add methods
    ''' depend on. The three tables are created by separate statements, so if a later one fails, the
    ''' tables already created remain.
    ''' </summary>
    Public Sub CreateDrillTables()
        Dim sSQLStatement As String
        Dim RowsAffected As Integer

        Try
            'Age_Groups
            sSQLStatement = "CREATE TABLE Age_Groups (Age_Group_ID COUNTER, Age_Group TEXT(50) NOT NULL, Sort_Order INTEGER NOT NULL, PRIMARY KEY (Age_Group_ID))"
            db.ExecSQL(sSQLStatement, RowsAffected)

            'Drill_Types
            sSQLStatement = "CREATE TABLE Drill_Types (Drill_Type_ID COUNTER, Drill_Type TEXT(50) NOT NULL, PRIMARY KEY (Drill_Type_ID))"
            db.ExecSQL(sSQLStatement, RowsAffected)

            'Drills
            sSQLStatement = "CREATE TABLE Drills (Drill_ID COUNTER, Drill_Type_ID INTEGER, Age_Group_ID INTEGER, Drill_Name TEXT(50) NOT NULL, Drill MEMO NOT NULL, Comments MEMO, PRIMARY KEY (Drill_ID))"
            db.ExecSQL(sSQLStatement, RowsAffected)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub


#End Region

#Region " Age_Groups Table "

    ''' <summary>
    ''' Returns the new Age_Group_ID, or -1 when Age_Group is empty or no row was inserted, and also
    ''' stores the ID and the chosen Sort_Order on the passed object.
    ''' </summary>
    Public Function AddAgeGroup(ByVal myAgeGroup As clsAgeGroupRec) As Integer
        Dim sSQLStatement As String
        Dim RowsAffected As Integer

        Try
            Dim sMax As String = ""
            Dim sResult As String = ""
            If myAgeGroup.Age_Group <> "" Then
                'get next sort order number
                sSQLStatement = "SELECT MAX(Sort_Order) FROM Age_Groups "
                db.ExecScalarSQL(sSQLStatement, sMax)

                ' An empty result is treated as an empty table, so the first group gets order 1.
                ' Otherwise the order is one past the current maximum; for example, existing
                ' orders 1, 2 and 5 give 6.
                If sMax = "" Then
                    myAgeGroup.Sort_Order = 1  'initialize
                Else
                    myAgeGroup.Sort_Order = (CDbl(sMax) + 1)
                End If

                sSQLStatement = "INSERT INTO Age_Groups (Age_Group, Sort_Order) VALUES ('" & _
                    util.AddApostrophe(myAgeGroup.Age_Group) & "', " & myAgeGroup.Sort_Order & ")"

                'add record
                db.ExecSQL(sSQLStatement, RowsAffected)

                'need to get newly inserted Row ID to return via the object received (Return db.LastAutoNumber)
                If RowsAffected > 0 Then
                    ' The new ID is read back as the largest Age_Group_ID. The string result is
                    ' also what the final IIf returns, converted to Integer on the way out.
                    sSQLStatement = "SELECT MAX(Age_Group_ID) FROM Age_Groups "
                    db.ExecScalarSQL(sSQLStatement, sResult)
                    'reset since no longer new
                    Int32.TryParse(sResult, myAgeGroup.Age_Group_ID)
                    myAgeGroup.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                    myAgeGroup.RowHeaderPropChange()
                End If
            End If

            'return result
            Return IIf(sResult <> "", sResult, -1)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Requires a non-empty name and an ID above 0. Sort_Order is written only when it is above -1;
    ''' for example, ID 3, name U10 and order -1 give "UPDATE Age_Groups SET Age_Group = 'U10' WHERE
    ''' Age_Group_ID = 3".
    ''' </summary>
    Public Function UpdateAgeGroup(ByVal myAgeGroup As clsAgeGroupRec) As Boolean
        Dim sSQLStatement As String
        Dim RowsAffected As Integer = 0
        ' The default of a single space is what separates the closing quote from WHERE when no
        ' Sort_Order clause is added.
        Dim sOrder As String = " " 'assume there is no sort order)

        Try
            'make sure the required fields
            If myAgeGroup.Age_Group <> "" And myAgeGroup.Age_Group_ID > 0 Then
                'see if sort_order change; if so, then build UPDATE statement
                If myAgeGroup.Sort_Order > -1 Then sOrder = ", Sort_Order = " & myAgeGroup.Sort_Order & " "
                sSQLStatement = "UPDATE Age_Groups SET Age_Group = '" & util.AddApostrophe(myAgeGroup.Age_Group) & "'" & _
                    sOrder & "WHERE Age_Group_ID = " & myAgeGroup.Age_Group_ID
                'execute query
                db.ExecSQL(sSQLStatement, RowsAffected)
                If RowsAffected > 0 Then
                    'reset since no longer new
                    myAgeGroup.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                    myAgeGroup.RowHeaderPropChange()
                End If
            End If

            'return result
            Return (RowsAffected > 0)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' With bFirstValueNull, a blank row with ID -1 and order 0 is added for combo boxes. UNION
    ''' collapses the copies of the constant row into one, and it sorts ahead of groups added by
    ''' AddAgeGroup, whose orders start at 1. Because the constant row is selected FROM Age_Groups,
    ''' an empty table yields no blank row either.
    ''' </summary>
    Public Function GetAgeGroups(Optional ByVal bFirstValueNull As Boolean = False) As ObjectModel.ObservableCollection(Of clsAgeGroupRec)
        Dim sSQLStatement As String
        Dim dReader As Data.OleDb.OleDbDataReader = Nothing
        Dim myAgeGroup As clsAgeGroupRec
        Dim oAgeGroups As New ObjectModel.ObservableCollection(Of clsAgeGroupRec)
        Dim sFirst As String = ""

        Try
            'see if first NULL row should be added
            If bFirstValueNull Then sFirst = "UNION SELECT -1, '', 0 FROM Age_Groups "

            sSQLStatement = "SELECT Age_Group_ID, Age_Group, Sort_Order FROM Age_Groups " & sFirst & _
                "ORDER BY Sort_Order ASC"
            dReader = db.ExecSQL_DR(sSQLStatement)

            'return a ObservableCollection with the entries
            Do While dReader.Read()
                myAgeGroup = New clsAgeGroupRec
                With myAgeGroup
                    ' The blank row comes back like any other, with ID -1, empty text and order 0,
                    ' and callers tell it apart by its ID.
                    .Age_Group_ID = util.RdrIntField(dReader, "Age_Group_ID", 0)
                    .Age_Group = util.RdrStrField(dReader, "Age_Group")
                    .Sort_Order = util.RdrIntField(dReader, "Sort_Order", 0)
                    'set object state so that we can track modifications
                    .EntityState = clsDirtyDog.EntityStateEnum.Unchanged
                    oAgeGroups.Add(myAgeGroup)
                End With
            Loop

            Return oAgeGroups

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        Finally
            If Not dReader Is Nothing Then
                dReader.Close()
                dReader = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Looks a group up by exact name and returns its ID, or -1 when the scalar query returns
    ''' nothing.
    ''' </summary>
    Public Function GetAgeGroupID(ByVal sAgeGroup As String) As Integer
        Dim sSQLStatement As String
        Dim sResult As String = ""

        Try
            sSQLStatement = "SELECT Age_Group_ID FROM Age_Groups " & _
                "WHERE Age_Group = '" & util.AddApostrophe(sAgeGroup) & "'"
            db.ExecScalarSQL(sSQLStatement, sResult)
            'return value
            Return IIf(sResult <> "", sResult, -1)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

#End Region

#Region " Drill_Types Table "

    ''' <summary>
    ''' Same insert-then-read-MAX pattern as AddAgeGroup, returning the new ID or -1. This method
    ''' does not reset EntityState or raise row-header notifications on the passed object.
    ''' </summary>
    Public Function AddDrillType(ByVal myDrillType As clsDrillTypeRec) As Integer
        Dim sSQLStatement As String
        Dim RowsAffected As Integer

        Try
            Dim sResult As String = ""
            If myDrillType.Drill_Type <> "" Then
                'add new record
                sSQLStatement = "INSERT INTO Drill_Types (Drill_Type) VALUES ('" & _
                    util.AddApostrophe(myDrillType.Drill_Type) & "')"
                db.ExecSQL(sSQLStatement, RowsAffected)
                'need to get newly inserted Row ID to return via the object received (Return db.LastAutoNumber)
                If RowsAffected > 0 Then
                    ' The ID of the row just inserted is taken as the largest Drill_Type_ID, and
                    ' TryParse stores it on the object.
                    sSQLStatement = "SELECT MAX(Drill_Type_ID) FROM Drill_Types "
                    db.ExecScalarSQL(sSQLStatement, sResult)
                    Int32.TryParse(sResult, myDrillType.Drill_Type_ID)
                End If
            End If

            'return result
            Return IIf(sResult <> "", sResult, -1)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Accepts any ID above -1 together with a non-empty name. It returns True only when a row
    ''' matched and does not change the object's state.
    ''' </summary>
    Public Function UpdateDrillType(ByVal myDrillType As clsDrillTypeRec) As Boolean
        Dim sSQLStatement As String
        Dim RowsAffected As Integer = 0

        Try
            'make sure the required fields
            If myDrillType.Drill_Type_ID > -1 And myDrillType.Drill_Type <> "" Then
                sSQLStatement = "UPDATE Drill_Types " & _
                    "SET Drill_Type = '" & util.AddApostrophe(myDrillType.Drill_Type) & "' " & _
                    "WHERE Drill_Type_ID = " & myDrillType.Drill_Type_ID
                'execute query
                db.ExecSQL(sSQLStatement, RowsAffected)
            End If

            'return result
            Return (RowsAffected > 0)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' The optional blank row has ID -1 and empty text. Ordering is by Drill_Type, so the empty
    ''' string sorts ahead of the named types, and an empty table yields no blank row.
    ''' </summary>
    Public Function GetDrillTypes(Optional ByVal bFirstValueNull As Boolean = False) As ObjectModel.ObservableCollection(Of clsDrillTypeRec)
        Dim sSQLStatement As String
        Dim dReader As Data.OleDb.OleDbDataReader = Nothing
        Dim myDrillType As clsDrillTypeRec
        Dim oDrillTypes As New ObjectModel.ObservableCollection(Of clsDrillTypeRec)
        Dim sFirst As String = ""

        Try
            'see if first NULL should be added
            If bFirstValueNull Then sFirst = "UNION SELECT -1, '' FROM Drill_Types "

            'go get rows
            sSQLStatement = "SELECT Drill_Type_ID, Drill_Type FROM Drill_Types " & sFirst & _
                "ORDER BY Drill_Type"
            dReader = db.ExecSQL_DR(sSQLStatement)

            'return a ObservableCollection with the entries
            Do While dReader.Read()
                myDrillType = New clsDrillTypeRec
                With myDrillType
                    ' Records here are not set to Unchanged after loading, unlike in GetAgeGroups
                    ' and GetDrills.
                    .Drill_Type_ID = util.RdrIntField(dReader, "Drill_Type_ID", 0)
                    .Drill_Type = util.RdrStrField(dReader, "Drill_Type")
                    oDrillTypes.Add(myDrillType)
                End With
            Loop

            Return oDrillTypes

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        Finally
            If Not dReader Is Nothing Then
                dReader.Close()
                dReader = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Exact-name lookup that returns the matching Drill_Type_ID, or -1 when the query returns
    ''' nothing.
    ''' </summary>
    Public Function GetDrillTypeID(ByVal sDrillType As String) As Integer
        Dim sSQLStatement As String
        Dim sResult As String = ""

        Try
            sSQLStatement = "SELECT Drill_Type_ID FROM Drill_Types " & _
                "WHERE Drill_Type = '" & util.AddApostrophe(sDrillType) & "'"
            db.ExecScalarSQL(sSQLStatement, sResult)

            'return value
            Return IIf(sResult <> "", sResult, -1)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

#End Region


End Class
