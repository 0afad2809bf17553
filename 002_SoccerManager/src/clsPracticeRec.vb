' Holds practice-plan rows for data binding. clsPracticeRec inherits change tracking from
' clsDirtyDog: its date and text setters report each real change through DataStateChanged, then
' raise notifications for RowHeaderColor, RowHeaderText and Mod_Ctrl_Visibility. The values of
' RowHeaderColor and Mod_Ctrl_Visibility follow IsDirty. clsPracticePlan fills these records and,
' after a successful save, sets EntityState back to Unchanged and calls RowHeaderPropChange.
' clsAllPracticeRec is a plain row for listing practices across teams, with no change tracking.
Imports System.Windows

''' <summary>
''' Practice_Plan_ID and Season_ID start at -1, the value clsPracticePlan treats as unset;
''' InsertPlan rejects a Season_ID of -1.
''' </summary>
Public Class clsPracticeRec
    Inherits clsDirtyDog

    Private util As clsUtilityLib
    Dim iPlanID As Integer
    Dim iSeasonID As Integer
    Dim dtPracticeDate As Date
    Dim sShortDesc As String
    Dim sPlan As String
    Dim sComments As String
    Dim sTeamColor As String

    Public Sub New()
        Try
            util = New clsUtilityLib
            iPlanID = -1
            iSeasonID = -1
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The computed row-header properties have no backing fields, so bound controls see them change
    ''' only when they are re-announced here after an edit or a state reset.
    ''' </summary>
    Public Sub RowHeaderPropChange()
        Try
            RaisePropertyChangedEvent("RowHeaderColor")
            RaisePropertyChangedEvent("RowHeaderText")
            RaisePropertyChangedEvent("Mod_Ctrl_Visibility")
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The ID, Season_ID and Team_Color setters record no change, so assigning keys while loading
    ''' does not mark the record dirty.
    ''' </summary>
    Public Property Practice_Plan_ID() As Integer
        Get
            Return iPlanID
        End Get
        Set(value As Integer)
            iPlanID = value
        End Set
    End Property

    Public Property Season_ID() As Integer
        Get
            Return iSeasonID
        End Get
        Set(value As Integer)
            iSeasonID = value
        End Set
    End Property

    Public Property Practice_Date() As Date
        Get
            Return dtPracticeDate
        End Get
        Set(value As Date)
            ' Only a real change is tracked; assigning the same date leaves the state as it was.
            If (dtPracticeDate <> value) Then
                dtPracticeDate = value
                ' A record still in Added state stays Added when edited, instead of being reported
                ' as Modified.
                If (Me.EntityState = EntityStateEnum.Added) Then
                    DataStateChanged(EntityStateEnum.Added, "Practice_Date")
                Else
                    DataStateChanged(EntityStateEnum.Modified, "Practice_Date")
                End If
                Me.RowHeaderPropChange()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter discards its value; the string is always rebuilt from dtPracticeDate.
    ''' </summary>
    Public Property PracticeDateStr() As String
        Get
            Return util.FormatDate(dtPracticeDate)
        End Get
        Set(value As String)
        End Set
    End Property

    Public Property Short_Description() As String
        Get
            Return sShortDesc
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and "" as equal, so replacing one with the other
            ' is not tracked as an edit.
            If (sShortDesc <> value) Then
                sShortDesc = value
                If (Me.EntityState = EntityStateEnum.Added) Then
                    DataStateChanged(EntityStateEnum.Added, "Short_Description")
                Else
                    DataStateChanged(EntityStateEnum.Modified, "Short_Description")
                End If
                Me.RowHeaderPropChange()
            End If
        End Set
    End Property

    Public Property Plan() As String
        Get
            Return sPlan
        End Get
        Set(value As String)
            If (sPlan <> value) Then
                sPlan = value
                If (Me.EntityState = EntityStateEnum.Added) Then
                    DataStateChanged(EntityStateEnum.Added, "Plan")
                Else
                    DataStateChanged(EntityStateEnum.Modified, "Plan")
                End If
                Me.RowHeaderPropChange()
            End If
        End Set
    End Property

    Public Property Comments() As String
        Get
            Return sComments
        End Get
        Set(value As String)
            If (sComments <> value) Then
                sComments = value
                If (Me.EntityState = EntityStateEnum.Added) Then
                    DataStateChanged(EntityStateEnum.Added, "Comments")
                Else
                    DataStateChanged(EntityStateEnum.Modified, "Comments")
                End If
                Me.RowHeaderPropChange()
            End If
        End Set
    End Property

    Public Property Team_Color() As String
        Get
            Return sTeamColor
        End Get
        Set(value As String)
            sTeamColor = value
        End Set
    End Property

    Public Property RowHeaderColor() As String
        Get
            Dim sReturn As String
            ' Dirty rows get a LightGreen header and clean rows a White one.
            If (Me.IsDirty = True) Then
                sReturn = "LightGreen"
            Else
                sReturn = "White"
            End If
            Return sReturn
        End Get
        Set(value As String)
            ' The assigned value is ignored; a set only re-raises the header notifications.
            Me.RowHeaderPropChange()
        End Set
    End Property

    Public Property Mod_Ctrl_Visibility() As Visibility
        Get
            ' IIf evaluates both branches and returns Object, which is converted back to
            ' Visibility; dirty rows show their modify controls, and clean rows collapse them.
            Return IIf(Me.IsDirty = True, Visibility.Visible, Visibility.Collapsed)
        End Get
        Set(value As Visibility)
            Me.RowHeaderPropChange()
        End Set
    End Property
End Class

''' <summary>
''' Listing row filled by GetAllPractices. Its IDs are Long although they are read as integers, and
''' -1 marks a value not yet set.
''' </summary>
Public Class clsAllPracticeRec
    Public Property Team_ID As Long
    Public Property Team_Name As String
    Public Property Season_Name As String
    Public Property Season_Description As String
    Public Property Practice_Plan_ID As Long
    Public Property Practice_Date As Date
    Public Property Short_Description As String
    Public Property Season_ID As Long

    Dim util As clsUtilityLib

    Public Sub New()
        util = New clsUtilityLib

        Team_ID = -1
        Team_Name = ""
        Season_Name = ""
        Season_Description = ""
        Practice_Plan_ID = -1
        ' Nothing gives the Date type's default value.
        Practice_Date = Nothing
        Short_Description = ""
        Season_ID = -1
    End Sub

    Public Property PracticeDateStr() As String
        Get
            Return util.FormatDate(Practice_Date)
        End Get
        Set(value As String)
        End Set
    End Property

End Class
