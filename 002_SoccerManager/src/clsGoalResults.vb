''' <summary>
''' Holds one goal entry (scorer, break number, minute, assists, description and which side scored)
''' and turns it into display values: colours, a placeholder name and visibility flags. Every
''' editable setter stores its value, reports a Modified state through the inherited
''' DataStateChanged, then raises a change for RowHeaderColor so the header can switch between
''' "LightGreen" (dirty) and "White". The team flag alone picks the border and background colours.
''' It also decides, together with the assist names, whether the assist area is shown.
''' </summary>
Public Class clsGoalResults
    Inherits clsDirtyDog

#Region "Properties"
    Private myPlayerGoalRec As clsPlayerRec
    Private iGoalBreakNum As Integer
    Private iGoalTime As Integer
    Private sPlayerAssistNames As String
    Private sPlayerAssistIDs As String
    Private sGoalDescription As String
    Private bIsOurTeam As Boolean
#End Region
    Public Sub New(plyr As clsPlayerRec, ByVal break As String, ByVal time As String, ByVal assists As String,
                   bGoalForOurTeam As Boolean, Optional ByVal sGoalDesc As String = "", Optional ByVal sPlyrAssistIDs As String = "")
        myPlayerGoalRec = plyr
        If plyr IsNot Nothing Then
            bIsOurTeam = True
        Else
            bIsOurTeam = False
        End If

        ' CInt throws on text that is not numeric, such as an empty string, and rounds fractions
        ' to even, so "12.5" gives 12 and "13.5" gives 14.
        iGoalBreakNum = CInt(break)
        iGoalTime = CInt(time)
        sPlayerAssistNames = assists
        sPlayerAssistIDs = sPlyrAssistIDs
        sGoalDescription = sGoalDesc
        ' The final team flag always comes from bGoalForOurTeam, whatever the null check on plyr
        ' set above.
        bIsOurTeam = bGoalForOurTeam
    End Sub
    Public Sub RowHeaderPropChange()
        Try
            RaisePropertyChangedEvent("RowHeaderColor")
        Catch ex As Exception
            ' Rethrows with the class and method name prefixed, e.g.
            ' "clsGoalResults.RowHeaderPropChange->" plus the original message, keeping the
            ' original as the inner exception.
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try
    End Sub
    Public Sub RaisePropChanged(ByVal sPropertyName As String)
        Try
            RaisePropertyChangedEvent(sPropertyName)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try
    End Sub
    Public Property PlayerGoalName() As String
        Get
            ' A missing record and a blank name both fall through to the "  -  " placeholder, so
            ' the display never shows an empty cell.
            If PlayerGoalRec IsNot Nothing AndAlso PlayerGoalRec.Player_Name <> "" Then
                Return PlayerGoalRec.Player_Name
            Else
                Return "  -  "
            End If
        End Get
        Set(value As String)

        End Set
    End Property
    Public Property PlayerGoalRec() As clsPlayerRec
        Get
            Return myPlayerGoalRec
        End Get
        Set(ByVal value As clsPlayerRec)
            myPlayerGoalRec = value
            ' The state is recorded before the header notification, so anything rereading
            ' RowHeaderColor sees the state DataStateChanged has just set.
            DataStateChanged(EntityStateEnum.Modified, "PlayerGoalRec")
            RowHeaderPropChange()
        End Set
    End Property
    Public Property GoalBreakNum() As Integer
        Get
            Return iGoalBreakNum
        End Get
        Set(ByVal value As Integer)
            iGoalBreakNum = value
            DataStateChanged(EntityStateEnum.Modified, "GoalBreakNum")
            RowHeaderPropChange()
        End Set
    End Property
    Public Property GoalTime() As Integer
        Get
            Return iGoalTime
        End Get
        Set(ByVal value As Integer)
            iGoalTime = value
            DataStateChanged(EntityStateEnum.Modified, "GoalTime")
            RowHeaderPropChange()
        End Set
    End Property
    Public Property PlayerAssistNames() As String
        Get
            Return sPlayerAssistNames
        End Get
        Set(ByVal value As String)
            sPlayerAssistNames = value
            DataStateChanged(EntityStateEnum.Modified, "PlayerAssistNames")
            RowHeaderPropChange()
        End Set
    End Property
    Public Property PlayerAssistIDs() As String
        Get
            Return sPlayerAssistIDs
        End Get
        Set(ByVal value As String)
            sPlayerAssistIDs = value
            DataStateChanged(EntityStateEnum.Modified, "PlayerAssistIDs")
            RowHeaderPropChange()
        End Set
    End Property
    Public Property GoalDescription() As String
        Get
            Return sGoalDescription
        End Get
        Set(ByVal value As String)
            sGoalDescription = value
            DataStateChanged(EntityStateEnum.Modified, "GoalDescription")
            RowHeaderPropChange()
        End Set
    End Property
    ''' <summary>
    ''' Derived only from the team flag, e.g. our goal gives "Blue" and the opponent's gives "Red".
    ''' </summary>
    Public ReadOnly Property TeamBorderColor() As String
        Get
            If bIsOurTeam Then
                Return "Blue"
            Else
                Return "Red"
            End If
        End Get
    End Property
    Public ReadOnly Property TeamBackgroundColor() As String
        Get
            If bIsOurTeam Then
                Return "LightBlue"
            Else
                Return "Salmon"
            End If
        End Get
    End Property
    Public Property IsOurTeam() As Boolean
        Get
            Return bIsOurTeam
        End Get
        Set(ByVal value As Boolean)
            ' Unlike the other setters, this one does not call DataStateChanged and raises no
            ' change notification. Bound colour and visibility values are not refreshed by it.
            bIsOurTeam = value
        End Set
    End Property
    Public Property OurGoalVisibility() As Windows.Visibility
        Get
            ' In VB, Nothing compares equal to "", so null assist names also collapse the assist
            ' area. It is shown only for our team's goals that have assists.
            If bIsOurTeam = True AndAlso sPlayerAssistNames <> "" Then
                Return Windows.Visibility.Visible
            Else
                Return Windows.Visibility.Collapsed
            End If
        End Get
        Set(value As Windows.Visibility)

        End Set
    End Property
    Public Property DescriptionVisibility() As Windows.Visibility
        Get
            ' A Nothing description counts as empty here, so it also returns Collapsed.
            If sGoalDescription <> "" Then
                Return Windows.Visibility.Visible
            Else
                Return Windows.Visibility.Collapsed
            End If
        End Get
        Set(value As Windows.Visibility)

        End Set
    End Property
    ''' <summary>
    ''' The colour depends only on the inherited IsDirty flag and not on the team.
    ''' </summary>
    Public Overloads Property RowHeaderColor() As String
        Get
            If IsDirty Then
                Return ("LightGreen")
            Else
                Return "White"
            End If
        End Get
        Set(value As String)
            ' The assigned value is discarded, and setting this property only re-raises the
            ' RowHeaderColor change.
            RowHeaderPropChange()
        End Set
    End Property
End Class
