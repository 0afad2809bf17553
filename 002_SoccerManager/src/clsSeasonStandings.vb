' Reads, inserts, updates and deletes rows of the Season_Standings table through OleDb SQL text,
' and holds each row in an editable record that tracks its own dirty state. clsSeasonStandings
' builds each statement, runs it through clsDataAccess and maps reader columns onto
' clsSeasonStandingsRec objects with the clsUtilityLib helpers. Property setters on the record
' mark it Modified and raise row-header change events, so a bound grid can show which rows need
' saving. After a successful save or a fresh load, the data class resets the record to Unchanged,
' which is what clears that marking.
Imports System.Data.OleDb
Imports System.Data
Imports Microsoft.Win32
Imports System.Collections.ObjectModel

Public Class clsSeasonStandings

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
  ''' Returns every standings row for the season, highest Points first, as an ObservableCollection
  ''' so a bound view sees the list. A season with no rows gives an empty collection, not Nothing.
  ''' </summary>
  Public Function GetStandingsForSeasonID(iSeasonID As Integer) As ObservableCollection(Of clsSeasonStandingsRec)
    Dim dr As OleDbDataReader = Nothing

    Try
      Dim lst As New ObservableCollection(Of clsSeasonStandingsRec)
      Dim sSQL As String = "SELECT Team_Standings_ID, Season_ID, Team_Name, Won, " & _
                                  "Lost, Tied, Points, Goals_For, Goals_Against, " & _
                                  "Team_Comments" & _
                                  " FROM Season_Standings" & _
                                  " WHERE Season_ID = " & iSeasonID & _
                                  " ORDER BY Points DESC"

      dr = db.ExecSQL_DR(sSQL)

      Dim rec As clsSeasonStandingsRec
      ' Each property setter marks the record Modified when the value differs from its default
      ' (Nothing or 0). Loading a row with 3 wins would therefore flag it dirty, which is why the
      ' state is reset to Unchanged once all fields are copied.
      Do While dr.Read()
        rec = New clsSeasonStandingsRec()
        With rec
          .Team_Standings_ID = util.RdrIntField(dr, "Team_Standings_ID")
          .Season_ID = util.RdrIntField(dr, "Season_ID")
          .Team_Name = util.RdrStrField(dr, "Team_Name")
          .Won = util.RdrIntField(dr, "Won")
          .Lost = util.RdrIntField(dr, "Lost")
          .Tied = util.RdrIntField(dr, "Tied")
          .Points = util.RdrIntField(dr, "Points")
          .Goals_For = util.RdrIntField(dr, "Goals_For")
          .Goals_Against = util.RdrIntField(dr, "Goals_Against")
          .Team_Comments = util.RdrStrField(dr, "Team_Comments")

          .EntityState = clsDirtyDog.EntityStateEnum.Unchanged
          lst.Add(rec)
        End With
      Loop
      Return lst
    Catch excp As Exception
      Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod().Name + _
                          "->" + excp.Message, excp)
    Finally
      ' Runs on success and on failure, so the reader is closed even when mapping a field throws.
      If dr IsNot Nothing Then
        dr.Close()
        dr = Nothing
      End If
    End Try
  End Function

  ''' <summary>
  ''' Inserts the record as a new row. On success, writes the generated key back into the record and
  ''' clears its dirty marking so the grid header returns to normal.
  ''' </summary>
  Public Sub AddTeam(ByVal rec As clsSeasonStandingsRec)
    Dim sSQL As String
    Dim iNumRows As Integer
    Try
      Dim sMyID As String = ""
      sSQL = "INSERT INTO Season_Standings " & _
             "(Season_ID, Team_Name, Won, Lost, Tied, Points, Goals_For, Goals_Against, Team_Comments) " & _
             "VALUES (" & rec.Season_ID & ", " & util.StrOrNull(rec.Team_Name, True, True) & ", " & _
             util.NumberOrNull(rec.Won) & ", " & _
             util.NumberOrNull(rec.Lost) & ", " & _
             util.NumberOrNull(rec.Tied) & ", " & _
             util.NumberOrNull(rec.Points) & ", " & _
             util.NumberOrNull(rec.Goals_For) & ", " & _
             util.NumberOrNull(rec.Goals_Against) & ", " & _
             util.StrOrNull(rec.Team_Comments, True, True) & ")"

      ' iNumRows is filled by ExecSQL. The key read-back and state reset only happen when at least
      ' one row was inserted; otherwise the record keeps its current state.
      db.ExecSQL(sSQL, iNumRows)
      If iNumRows > 0 Then
        ' Takes the highest Team_Standings_ID in the table as the key of the row just inserted.
        sSQL = "SELECT MAX(Team_Standings_ID) FROM Season_Standings"
        db.ExecScalarSQL(sSQL, sMyID)
        rec.Team_Standings_ID = CInt(sMyID)
        rec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
        rec.RowHeaderPropChange()

      End If
    Catch excp As Exception
      Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod().Name + _
                          "->" + excp.Message, excp)
    End Try
  End Sub
  ''' <summary>
  ''' Writes every editable column back to the row matching Team_Standings_ID. Team_Name is always
  ''' written as a quoted string, while the comments go through StrOrNull.
  ''' </summary>
  Public Sub UpdateTeamStandings(ByVal rec As clsSeasonStandingsRec)
    Dim sSQL As String
    Dim iNumRows As Integer
    Try
      sSQL = "UPDATE Season_Standings SET " & _
             "Team_Name = '" & util.AddApostrophe(rec.Team_Name) & "', " & _
             "Won = " & util.NumberOrNull(rec.Won) & ", " & _
             "Lost = " & util.NumberOrNull(rec.Lost) & ", " & _
             "Tied = " & util.NumberOrNull(rec.Tied) & ", " & _
             "Points = " & util.NumberOrNull(rec.Points) & ", " & _
             "Goals_For = " & util.NumberOrNull(rec.Goals_For) & ", " & _
             "Goals_Against = " & util.NumberOrNull(rec.Goals_Against) & ", " & _
             "Team_Comments = " & util.StrOrNull(rec.Team_Comments, True, True) & " " & _
             "WHERE Team_Standings_ID = " & rec.Team_Standings_ID

      db.ExecSQL(sSQL, iNumRows)
      ' When no row matches the ID, the record stays Modified, so the grid still shows it as
      ' unsaved.
      If iNumRows > 0 Then
        rec.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
        rec.RowHeaderPropChange()
      End If
    Catch excp As Exception
      Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod().Name + _
                          "->" + excp.Message, excp)
    End Try
  End Sub

  ''' <summary>
  ''' Deletes by key. The affected-row count is not checked, so deleting a missing ID passes
  ''' silently.
  ''' </summary>
  Public Sub RemoveTeamFromStandings(iTeamStandingsID As Integer)
    Dim sSQL As String
    Dim iNumRows As Integer
    Try
      sSQL = "DELETE FROM Season_Standings" & _
             " WHERE Team_Standings_ID = " & iTeamStandingsID

      db.ExecSQL(sSQL, iNumRows)
    Catch excp As Exception
      Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod().Name + _
                          "->" + excp.Message, excp)
    End Try
  End Sub

  ''' <summary>
  ''' True when the scalar lookup returns any Season_ID for the season, that is, when at least one
  ''' standings row exists. sResults starts empty, so no result gives False.
  ''' </summary>
  Public Function StandingsExistForSeason(iSeasonID As Integer) As Boolean
    Try
      Dim sResults As String = ""
      Dim sSQL As String = "SELECT Season_ID FROM Season_Standings WHERE Season_ID = " & iSeasonID
      db.ExecScalarSQL(sSQL, sResults)
      Return sResults <> ""
    Catch excp As Exception
      Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod().Name + _
                          "->" + excp.Message, excp)
    End Try
  End Function

End Class

''' <summary>
''' Bindable row for one team's season record. Editing a tracked field marks it Modified through
''' clsDirtyDog and refreshes the header properties that a grid binds to.
''' </summary>
Public Class clsSeasonStandingsRec
  Inherits clsDirtyDog

  Private iTeamStandingsID As Integer
  Private iSeasonID As Integer
  Private sTeamName As String
  Private iWon As Integer
  Private iLost As Integer
  Private iTied As Integer
  Private iPoints As Integer
  Private iGoalsFor As Integer
  Private iGoalsAgainst As Integer
  Private sTeamComments As String
  Private sRowHeaderText As String

  Private util As clsUtilityLib

  Public Sub New()
    util = New clsUtilityLib()
  End Sub
  ''' <summary>
  ''' Raises change events for the two header properties so bound controls re-read them after the
  ''' dirty state moves.
  ''' </summary>
  Public Sub RowHeaderPropChange()
    Try
      RaisePropertyChangedEvent("RowHeaderColor")
      RaisePropertyChangedEvent("RowHeaderText")
    Catch excp As Exception
      Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod().Name + "->" + excp.Message, excp)
    End Try
  End Sub
  ''' <summary>
  ''' Lets callers raise a change notification for any property name, such as after changing state
  ''' from outside the record.
  ''' </summary>
  Public Sub RaisePropChanged(sPropertyName As String)
    Try
      RaisePropertyChangedEvent(sPropertyName)
    Catch excp As Exception
      Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod().Name + "->" + excp.Message, excp)
    End Try
  End Sub

  Public Property Team_Standings_ID As Integer
    Get
      Return iTeamStandingsID
    End Get
    Set(value As Integer)
      iTeamStandingsID = value
    End Set
  End Property
  Public Property Season_ID As Integer
    Get
      Return iSeasonID
    End Get
    Set(value As Integer)
      iSeasonID = value
    End Set
  End Property
  ''' <summary>
  ''' The guard means that assigning the current value leaves the state alone. Because VB compares a
  ''' Nothing string equal to "", setting "" on a fresh record does not mark it dirty.
  ''' </summary>
  Public Property Team_Name As String
    Get
      Return sTeamName
    End Get
    Set(value As String)
      If value <> sTeamName Then
        sTeamName = value
        DataStateChanged(EntityStateEnum.Modified, "Team_Name")
        RowHeaderPropChange()
      End If
    End Set
  End Property
  Public Property Won As Integer
    Get
      Return iWon
    End Get
    Set(value As Integer)
      If value <> iWon Then
        iWon = value
        DataStateChanged(EntityStateEnum.Modified, "Won")
        RowHeaderPropChange()
      End If
    End Set
  End Property
  Public Property Lost As Integer
    Get
      Return iLost
    End Get
    Set(value As Integer)
      If value <> iLost Then
        iLost = value
        DataStateChanged(EntityStateEnum.Modified, "Lost")
        RowHeaderPropChange()
      End If
    End Set
  End Property
  Public Property Tied As Integer
    Get
      Return iTied
    End Get
    Set(value As Integer)
      If value <> iTied Then
        iTied = value
        DataStateChanged(EntityStateEnum.Modified, "Tied")
        RowHeaderPropChange()
      End If
    End Set
  End Property
  Public Property Points As Integer
    Get
      Return iPoints
    End Get
    Set(value As Integer)
      If value <> iPoints Then
        iPoints = value
        DataStateChanged(EntityStateEnum.Modified, "Points")
        RowHeaderPropChange()
      End If
    End Set
  End Property
  Public Property Goals_For As Integer
    Get
      Return iGoalsFor
    End Get
    Set(value As Integer)
      If value <> iGoalsFor Then
        iGoalsFor = value
        DataStateChanged(EntityStateEnum.Modified, "Goals_For")
        RowHeaderPropChange()
      End If
    End Set
  End Property
  Public Property Goals_Against As Integer
    Get
      Return iGoalsAgainst
    End Get
    Set(value As Integer)
      If value <> iGoalsAgainst Then
        iGoalsAgainst = value
        DataStateChanged(EntityStateEnum.Modified, "Goals_Against")
        RowHeaderPropChange()
      End If
    End Set
  End Property
  Public Property Team_Comments As String
    Get
      Return sTeamComments
    End Get
    Set(value As String)
      If value <> sTeamComments Then
        sTeamComments = value
        DataStateChanged(EntityStateEnum.Modified, "Team_Comments")
        RowHeaderPropChange()
      End If
    End Set
  End Property

  ''' <summary>
  ''' Derived from IsDirty: LightGreen for unsaved edits, White otherwise. The setter ignores its
  ''' value and only re-raises the header events.
  ''' </summary>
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
  ''' Unlike RowHeaderColor, this is plain stored text. Its getter does not follow IsDirty.
  ''' </summary>
  Public Property RowHeaderText As String
    Get
      Return sRowHeaderText
    End Get
    Set(value As String)
      sRowHeaderText = value
    End Set
  End Property

End Class
