' Holds one game for data binding: its season, date, opponent, number, plan, results, goal counts,
' per-player goal totals and team color. The constructor marks a new record Added, with ID, number
' and season at -1 and the date set to today. The setters for Game_Date, Game_Number, Game_Plan,
' Game_Results and Played_Against act only when the value differs. They report the change to the
' clsDirtyDog base as Modified, or as Added while the record is still new, and then call
' RowHeaderPropChange. The remaining properties are either plain storage or are computed for
' display, with empty setters that discard assignments.
Imports System.Collections.ObjectModel
Imports System.Windows

Public Class clsGameRec
    Inherits clsDirtyDog

#Region "'Member properties'"
    Private iGameID As Integer
    Private iSeasonID As Integer
    Private dtGameDate As Date
    Private sPlayedAgainst As String
    Private iGameNum As Integer
    Private sGamePlan As String
    Private sGameResults As String
    Private iOurGoals As Integer
    Private iTheirGoals As Integer
    ''' <summary>
    ''' Only GameDateStr uses this, to format the stored date for display.
    ''' </summary>
    Private util As clsUtilityLib
    ''' <summary>
    ''' The constructor does not set this, so it stays Nothing until Player_Goal_Totals is assigned;
    ''' PlayerGoalTotalText enumerates it directly and needs it assigned first.
    ''' </summary>
    Private lstPlayerGoals As ObservableCollection(Of clsPlayerGoalTotals)
    Private sTeamColor As String


#End Region
    Public Sub New()
        Try
            Me.util = New clsUtilityLib
            Me.iGameNum = -1
            Me.iSeasonID = -1
            Me.iGameID = -1
            Me.dtGameDate = Today()
            ' New records begin as Added, so the tracked setters below report Added rather than
            ' Modified; loaders that fill a record from stored data set EntityState to Unchanged
            ' afterwards.
            Me.EntityState = clsDirtyDog.EntityStateEnum.Added
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

#Region "Public Methods"
    ''' <summary>
    ''' Raises change notices for the three properties computed from the base IsDirty flag, so a
    ''' bound row header and modify control refresh after any tracked edit or save.
    ''' </summary>
    Public Sub RowHeaderPropChange()
        Try
            Me.RaisePropertyChangedEvent("RowHeaderColor")
            Me.RaisePropertyChangedEvent("RowHeaderText")
            Me.RaisePropertyChangedEvent("Mod_Ctrl_Visibility")
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
#End Region

#Region "'accessor properties'"

    Public Property Game_ID() As Integer
        Get
            Return iGameID
        End Get
        Set(ByVal value As Integer)
            iGameID = value
        End Set
    End Property

    Public Property Season_ID() As Integer
        Get
            Return iSeasonID
        End Get
        Set(ByVal value As Integer)
            iSeasonID = value
        End Set
    End Property

    Public Property Game_Date() As Date
        Get
            Return dtGameDate
        End Get
        Set(ByVal value As Date)
            ' Comparing first means that assigning the current date again leaves the entity state
            ' and the notices untouched.
            If value <> dtGameDate Then
                dtGameDate = value
                ' A record not yet saved stays Added instead of becoming Modified; only a record
                ' already in another state is moved to Modified.
                If Me.EntityState <> EntityStateEnum.Added Then
                    Call MyBase.DataStateChanged(EntityStateEnum.Modified, "Game_Date")
                Else
                    Call MyBase.DataStateChanged(EntityStateEnum.Added, "Game_Date")
                End If
                Call Me.RowHeaderPropChange()
            End If
        End Set
    End Property
    ''' <summary>
    ''' The text comes from clsUtilityLib.FormatDate on the stored date, and the setter discards any
    ''' assignment.
    ''' </summary>
    Public Property GameDateStr() As String
        Get
            Return util.FormatDate(dtGameDate)
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Property Game_Number() As Integer
        Get
            Return iGameNum
        End Get
        Set(ByVal value As Integer)
            If value <> iGameNum Then
                iGameNum = value
                If Me.EntityState <> EntityStateEnum.Added Then
                    Call MyBase.DataStateChanged(EntityStateEnum.Modified, "Game_Number")
                Else
                    Call MyBase.DataStateChanged(EntityStateEnum.Added, "Game_Number")
                End If
                Call Me.RowHeaderPropChange()
            End If
        End Set
    End Property
    Public Property Game_Plan() As String
        Get
            Return sGamePlan
        End Get
        Set(ByVal value As String)
            ' Visual Basic string comparison treats Nothing and an empty string as equal, so
            ' assigning empty text to a plan that is still Nothing is not counted as a change.
            If sGamePlan <> value Then
                sGamePlan = value
                If Me.EntityState <> EntityStateEnum.Added Then
                    Call MyBase.DataStateChanged(EntityStateEnum.Modified, "Game_Plan")
                Else
                    Call MyBase.DataStateChanged(EntityStateEnum.Added, "Game_Plan")
                End If
                Call Me.RowHeaderPropChange()
            End If
        End Set
    End Property
    Public Property Game_Results() As String
        Get
            Return sGameResults
        End Get
        Set(ByVal value As String)
            If sGameResults <> value Then
                sGameResults = value
                If Me.EntityState <> EntityStateEnum.Added Then
                    Call MyBase.DataStateChanged(EntityStateEnum.Modified, "Game_Results")
                Else
                    Call MyBase.DataStateChanged(EntityStateEnum.Added, "Game_Results")
                End If
                Call Me.RowHeaderPropChange()
            End If
        End Set
    End Property
    Public Property Played_Against() As String
        Get
            Return sPlayedAgainst
        End Get
        Set(ByVal value As String)

            If sPlayedAgainst <> value Then
                sPlayedAgainst = value
                If Me.EntityState <> EntityStateEnum.Added Then
                    Call MyBase.DataStateChanged(EntityStateEnum.Modified, "Played_Against")
                Else
                    Call MyBase.DataStateChanged(EntityStateEnum.Added, "Played_Against")
                End If
                Call Me.RowHeaderPropChange()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Plain storage without change tracking; the loaders fill it from summed goal rows, and
    ''' WonLostColor compares it with Their_Goals.
    ''' </summary>
    Public Property Our_Goals() As Integer
        Get
            Return iOurGoals
        End Get
        Set(ByVal value As Integer)
            iOurGoals = value
        End Set
    End Property
    Public Property Their_Goals() As Integer
        Get
            Return iTheirGoals
        End Get
        Set(ByVal value As Integer)
            iTheirGoals = value
        End Set
    End Property
    '  this is not a property that is directly bond to
    '  this column to a field in the database.  It derives
    '  it's value from the clsGoals table
    Public Property Player_Goal_Totals() As ObservableCollection(Of clsPlayerGoalTotals)
        Get
            Return lstPlayerGoals
        End Get
        Set(ByVal value As ObservableCollection(Of clsPlayerGoalTotals))
            lstPlayerGoals = value
        End Set
    End Property
    ''' <summary>
    ''' Appends a space, the name, a dash and the total for each entry, e.g. entries named A and B
    ''' with totals 2 and 1 give " A-2 B-1" with a leading space; an empty list gives an empty
    ''' string.
    ''' </summary>
    Public Property PlayerGoalTotalText() As String
        Get
            Dim sTemp As String = ""

            For Each tmp As clsPlayerGoalTotals In lstPlayerGoals
                sTemp = sTemp & " " & tmp.Player_Name & "-" & tmp.All_Break_Total
            Next
            Return sTemp
        End Get
        Set(ByVal value As String)
            ' leave this empty 
        End Set
    End Property
    Public Property Team_Color() As String
        Get
            Return sTeamColor
        End Get
        Set(ByVal value As String)
            sTeamColor = value
        End Set
    End Property
    ''' <summary>
    ''' Colors the result from the goal counts: 3 to 1 gives LightGreen, 1 to 2 gives Salmon, and
    ''' any draw such as 0 to 0 gives White.
    ''' </summary>
    Public Property WonLostColor() As String
        Get
            Dim sTemp As String = ""
            ' compare our goals to their 
            If iOurGoals > iTheirGoals Then
                sTemp = "LightGreen"
            ElseIf iOurGoals < iTheirGoals Then
                sTemp = "Salmon"
            Else
                sTemp = "White"
            End If

            Return sTemp
        End Get
        Set(ByVal value As String)
            ' leave this empty 
        End Set
    End Property

    Public Property RowHeaderColor() As String
        Get
            If IsDirty = True Then
                Return "LightGreen"
            Else
                Return "White"
            End If
        End Get
        Set(ByVal value As String)
            ' The assigned color is ignored; the setter only re-raises the header notices.
            Call Me.RowHeaderPropChange()
        End Set
    End Property

    ''' <summary>
    ''' An asterisk marks a row with unsaved edits, and the text is blank once the base reports the
    ''' record clean.
    ''' </summary>
    Public Property RowHeaderText() As String
        Get
            If IsDirty = True Then
                Return "*"
            Else
                Return ""
            End If
        End Get
        Set(ByVal value As String)
            Call Me.RowHeaderPropChange()
        End Set
    End Property
    ''' <summary>
    ''' IIf returns Object, so the chosen Visibility value is boxed and converted back; Collapsed
    ''' hides the control and takes no layout space while the record is clean.
    ''' </summary>
    Public Property Mod_Ctrl_Visibility() As System.Windows.Visibility
        Get
            Return IIf(IsDirty = True, Visibility.Visible, Visibility.Collapsed)
        End Get
        Set(ByVal value As System.Windows.Visibility)
            Call Me.RowHeaderPropChange()
        End Set
    End Property
#End Region


End Class
