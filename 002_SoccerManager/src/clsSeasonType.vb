' Manages the lookup table of season types, whose rows carry an ID, a name and a Sort_Order that
' fixes their listing order. clsSeasonType builds SQL text, runs it through clsDataAccess and maps
' rows into clsSeasonTypeRec objects. Deletion first counts the Seasons rows that use the type and
' refuses while any exist. After an add or update, the record is set to Unchanged and its header
' properties are refreshed, so the grid's dirty marking clears.
Imports System.Data.OleDb
Imports System.Data
Imports Microsoft.Win32
Imports System.Collections.ObjectModel
Imports System.Windows

Public Class clsSeasonType

  Private db As clsDataAccess
  Private util As clsUtilityLib

  Public Sub New()
    Try
      db = New clsDataAccess()
      util = New clsUtilityLib()
    Catch excp As Exception
      Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod().Name + "->" + excp.Message, excp)
    End Try
  End Sub

  ''' <summary>
  ''' Lists all season types by Sort_Order. With bFirstValueNull, a blank placeholder row (ID -1,
  ''' empty name, Sort_Order -1) is added, which sorts ahead of any type whose Sort_Order is above
  ''' -1, so a combo box can offer "no selection".
  ''' </summary>
  Public Function GetSeasonTypes(Optional bFirstValueNull As Boolean = False) As ObservableCollection(Of clsSeasonTypeRec)
    Dim dr As OleDbDataReader = Nothing

    Try
      Dim lst As New ObservableCollection(Of clsSeasonTypeRec)
      Dim sSQL As String
      Dim sFirstVal As String = ""
      If bFirstValueNull Then
        ' UNION, not UNION ALL, collapses the placeholder repeated once per Season_Types row into
        ' a single row. Because it selects from Season_Types, an empty table yields no placeholder
        ' either.
        sFirstVal = "UNION SELECT -1, '', -1 FROM Season_Types "
      End If
      sSQL = "SELECT Season_Type_ID, Season_Type, Sort_Order " & _
                                  "FROM Season_Types " & sFirstVal & _
                                  "ORDER BY Sort_Order ASC"

      dr = db.ExecSQL_DR(sSQL)

      Dim rec As clsSeasonTypeRec
      Do While dr.Read()
        rec = New clsSeasonTypeRec()
        With rec
          .Season_Type_ID = util.RdrIntField(dr, "Season_Type_ID", -1)
          .Season_Type = util.RdrStrField(dr, "Season_Type")
          .Sort_Order = util.RdrIntField(dr, "Sort_Order", -1)

          lst.Add(rec)
        End With
      Loop
      Return lst
    Catch excp As Exception
      Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod().Name + _
                          "->" + excp.Message, excp)
    Finally
      If dr IsNot Nothing Then
        dr.Close()
        dr = Nothing
      End If
    End Try
  End Function
  ''' <summary>
  ''' Returns only the season types used by at least one of the team's seasons. The join produces
  ''' one row per season, and DISTINCT collapses them, so a team with three league seasons yields
  ''' that type once.
  ''' </summary>
  Public Function GetSeasonTypesForTeam(iTeamID As Integer) As ObservableCollection(Of clsSeasonTypeRec)
    Dim dr As OleDbDataReader = Nothing

    Try
      Dim lst As New ObservableCollection(Of clsSeasonTypeRec)
      Dim sSQL As String
      sSQL = "SELECT DISTINCT(Season_Types.Season_Type_ID), Season_Types.Season_Type, Season_Types.Sort_Order" & _
                                  " FROM Season_Types, Seasons" & _
                                  " WHERE Seasons.Season_Type_ID = Season_Types.Season_Type_ID" & _
                                  " AND Seasons.Team_ID = " & iTeamID & _
                                  " ORDER BY Sort_Order ASC"

      dr = db.ExecSQL_DR(sSQL)

      Dim rec As clsSeasonTypeRec
      Do While dr.Read()
        rec = New clsSeasonTypeRec()
        With rec
          .Season_Type_ID = util.RdrIntField(dr, "Season_Type_ID", -1)
          .Season_Type = util.RdrStrField(dr, "Season_Type")
          .Sort_Order = util.RdrIntField(dr, "Sort_Order", -1)

          lst.Add(rec)
        End With
      Loop
      Return lst
    Catch excp As Exception
      Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod().Name + _
                          "->" + excp.Message, excp)
    Finally
      If dr IsNot Nothing Then
        dr.Close()
        dr = Nothing
      End If
    End Try
  End Function

  ''' <summary>
  ''' A negative ID, such as the -1 placeholder, skips the query and returns an empty string. An ID
  ''' with no matching row also comes back empty.
  ''' </summary>
  Public Function GetSeasonTypeForID(iSeasonTypeID As Integer) As String
    Dim sSQL As String

    Try
      Dim sResults As String = ""
      If iSeasonTypeID > -1 Then
        sSQL = "SELECT Season_Type FROM Season_Types WHERE Season_Type_ID = " & iSeasonTypeID
        db.ExecScalarSQL(sSQL, sResults)
      End If
      Return sResults
    Catch excp As Exception
      Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod().Name + _
                          "->" + excp.Message, excp)
    End Try
  End Function

  ''' <summary>
  ''' Requires a non-empty Season_Type and throws otherwise. The new ID is read back even when no
  ''' row was reported inserted; the Boolean result alone reports whether the insert took effect.
  ''' </summary>
  Public Function AddSeasonType(ByVal mySeasonType As clsSeasonTypeRec) As Boolean
    Dim sSQL As String
    Dim iAffRows As Integer
    Try
      Dim sMyID As String = ""
      If mySeasonType.Season_Type = "" Then
        Throw New Exception("Programming Error! Season Type not passed in to method.")
      End If
      sSQL = "INSERT INTO Season_Types " & _
            "(Season_Type, Sort_Order) " & _
             "VALUES ('" & util.AddApostrophe(mySeasonType.Season_Type) & "', " & mySeasonType.Sort_Order & ")"

      db.ExecSQL(sSQL, iAffRows)
      ' Treats the highest Season_Type_ID as the one just inserted, then stores it on the record
      ' and clears its dirty marking.
      sSQL = "SELECT MAX(Season_Type_ID) FROM Season_Types"
      db.ExecScalarSQL(sSQL, sMyID)
      mySeasonType.Season_Type_ID = CInt(sMyID)
      mySeasonType.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
      mySeasonType.RowHeaderPropChange()
      Return iAffRows > 0
    Catch excp As Exception
      Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod().Name + _
                          "->" + excp.Message, excp)
    End Try
  End Function

  ''' <summary>
  ''' Unlike the standings update, this resets the record to Unchanged whether or not a row matched.
  ''' The result is True only when a row was changed.
  ''' </summary>
  Public Function UpdateSeasonType(ByVal mySeasonType As clsSeasonTypeRec) As Boolean
    Dim sSQL As String
    Dim iAffRows As Integer

    Try
      sSQL = "UPDATE Season_Types SET " & _
             "Season_Type = '" & util.AddApostrophe(mySeasonType.Season_Type) & "', " & _
             "Sort_Order = " & mySeasonType.Sort_Order & _
             " WHERE Season_Type_ID = " & mySeasonType.Season_Type_ID
      db.ExecSQL(sSQL, iAffRows)
      mySeasonType.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
      mySeasonType.RowHeaderPropChange()
      Return iAffRows > 0
    Catch excp As Exception
      Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod().Name + "->" + excp.Message, excp)
    End Try
  End Function

  ''' <summary>
  ''' Refuses to delete a type that any season refers to and explains why in sMsg. Otherwise it
  ''' deletes by ID, and sMsg and the return value both report whether a row went away.
  ''' </summary>
  Public Function DeleteSeasonType(ByVal mySeasonType As clsSeasonTypeRec, ByRef sMsg As String) As Boolean
    Dim iNumTeams As Integer
    Dim sSQL As String
    Dim iNumRows As Integer
    Try
      iNumTeams = CountSeasonsForSeasonType(mySeasonType.Season_Type_ID)

      If iNumTeams > 0 Then
        sMsg = "Can't delete Season Type! Reference exists in a season."
        Return False
      Else
        sSQL = "DELETE FROM Season_Types" & _
               " WHERE Season_Type_ID = " & mySeasonType.Season_Type_ID
        db.ExecSQL(sSQL, iNumRows)
        sMsg = IIf(iNumRows > 0, "Season Type Deleted!", "Season Type not Deleted.")
        Return iNumRows > 0
      End If

    Catch excp As Exception
      Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod().Name + "->" + _
                          excp.Message, excp)
    End Try

  End Function

  ''' <summary>
  ''' COUNT(*) always yields one row, so the scalar text converts straight to an Integer; a type
  ''' with no seasons gives 0.
  ''' </summary>
  Public Function CountSeasonsForSeasonType(iSeasonTypeID As Integer) As Integer
    Try
      Dim sResults As String = ""
      Dim sSQL As String = "SELECT COUNT(*) FROM Seasons WHERE Season_Type_ID = " & iSeasonTypeID
      db.ExecScalarSQL(sSQL, sResults)
      Return CInt(sResults)
    Catch excp As Exception
      Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod().Name + _
                          "->" + excp.Message, excp)
    End Try
  End Function

  ''' <summary>
  ''' One past the current maximum, e.g. a highest Sort_Order of 4 gives 5. The scalar text is
  ''' parsed as Double before converting to Integer. An empty table (MAX gives NULL) gives 1.
  ''' </summary>
  Public Function GetNextSortVal() As Integer
    Try
      Dim sResults As String = ""
      Dim sSQL As String = "SELECT MAX(Sort_Order) FROM Season_Types"
      db.ExecScalarSQL(sSQL, sResults)
      If sResults = "" Then Return 1
      Return CInt(CDbl(sResults) + 1)
    Catch excp As Exception
      Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod().Name + _
                          "->" + excp.Message, excp)
    End Try
  End Function

End Class

''' <summary>
''' Bindable season-type row. Its three data setters only store values and raise no change events,
''' so edits here do not alter IsDirty; the header properties follow whatever entity state
''' clsDirtyDog holds.
''' </summary>
Public Class clsSeasonTypeRec
  Inherits clsDirtyDog

  Private iSeasonTypeID As Integer
  Private sSeasonType As String
  Private iSortOrder As Integer

  ''' <summary>
  ''' Also notifies Mod_Ctrl_Visibility, since that property depends on IsDirty as well.
  ''' </summary>
  Public Sub RowHeaderPropChange()
    Try
      RaisePropertyChangedEvent("RowHeaderColor")
      RaisePropertyChangedEvent("RowHeaderText")
      RaisePropertyChangedEvent("Mod_Ctrl_Visibility")
    Catch excp As Exception
      Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod().Name + "->" + excp.Message, excp)
    End Try
  End Sub

  Public Property Season_Type_ID As Integer
    Get
      Return iSeasonTypeID
    End Get
    Set(value As Integer)
      iSeasonTypeID = value
    End Set
  End Property
  Public Property Season_Type As String
    Get
      Return sSeasonType
    End Get
    Set(value As String)
      sSeasonType = value
    End Set
  End Property
  Public Property Sort_Order As Integer
    Get
      Return iSortOrder
    End Get
    Set(value As Integer)
      iSortOrder = value
    End Set
  End Property

  Public Property RowHeaderColor As String
    Get
      If IsDirty Then Return "LightGreen"
      Return "White"
    End Get
    Set(value As String)
      RowHeaderPropChange()
    End Set
  End Property
  ''' <summary>
  ''' Shows "*" beside unsaved rows and nothing otherwise. The setter ignores its value and only
  ''' re-raises the header events.
  ''' </summary>
  Public Property RowHeaderText As String
    Get
      If IsDirty Then Return "*"
      Return ""
    End Get
    Set(value As String)
      RowHeaderPropChange()
    End Set
  End Property
  ''' <summary>
  ''' Visible while the record is dirty and Collapsed otherwise, so row-level controls appear only
  ''' for unsaved rows. IIf returns Object, which is converted back to Visibility here.
  ''' </summary>
  Public Property Mod_Ctrl_Visibility As Visibility
    Get
      Return IIf(IsDirty, Visibility.Visible, Visibility.Collapsed)
    End Get
    Set(value As Visibility)
      RowHeaderPropChange()
    End Set
  End Property

End Class
