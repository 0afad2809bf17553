''' <summary>
''' Holds one stored result value for a game, player and field, plus four break subtotals and a
''' derived overall total. The constructor sets the ID fields and Season_ID to -1 and the value to
''' 0, so -1 marks an ID not yet assigned. Only the four Break_n_Total setters report a Modified
''' state to the clsDirtyDog base, naming the changed property and All_Break_Total, and then raise
''' notices for RowHeaderColor and RowHeaderText; the other setters store silently. All_Break_Total
''' sums the subtotals, e.g. 2+1+0+3 gives 6, and ignores assignment. RowHeaderColor is LightGreen
''' while the base reports IsDirty, otherwise White.
''' </summary>
Public Class clsFieldResultsRec
    Inherits clsDirtyDog

#Region "'Member properties'"

    'Member level variables.  All access is through an accessor property

    Private iResultFieldValueID As Integer
    Private iGameID As Integer
    Private iPlayerID As Integer
    Private iFieldID As Integer
    Private iFieldValue As Integer
    Private bIsOurTeam As Boolean
    Private iSeasonID As Integer
    Private sRowHeaderText As String
    Private sPlayerName As String
    Private iBreak1Total As Integer
    Private iBreak2Total As Integer
    Private iBreak3Total As Integer
    Private iBreak4Total As Integer
#End Region
    Public Sub RowHeaderPropChange()
        Try
            Me.RaisePropertyChangedEvent("RowHeaderColor")
            Me.RaisePropertyChangedEvent("RowHeaderText")
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Public Sub RaisePropChanged(ByVal sPropertyName As String)
        Try
            Me.RaisePropertyChangedEvent(sPropertyName)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    Public Sub New()
        Try
            ' always good form to init member level variables 
            Me.iResultFieldValueID = -1
            Me.iGameID = -1
            Me.iPlayerID = -1
            Me.iFieldID = -1
            Me.iFieldValue = 0
            Me.iSeasonID = -1
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

#Region "'accessor properties'"

    Public Property Result_Field_Value_ID() As Integer
        Get
            Return Me.iResultFieldValueID
        End Get
        Set(ByVal value As Integer)
            Me.iResultFieldValueID = value
        End Set
    End Property

    Public Property Game_ID() As Integer
        Get
            Return Me.iGameID
        End Get
        Set(ByVal value As Integer)
            Me.iGameID = value
        End Set
    End Property

    Public Property Player_ID() As Integer
        Get
            Return Me.iPlayerID
        End Get
        Set(ByVal value As Integer)
            Me.iPlayerID = value
        End Set
    End Property

    Public Property Field_ID() As Integer
        Get
            Return Me.iFieldID
        End Get
        Set(ByVal value As Integer)
            Me.iFieldID = value
        End Set
    End Property

    Public Property Field_Value() As Integer
        Get
            Return Me.iFieldValue
        End Get
        Set(ByVal value As Integer)
            Me.iFieldValue = value
        End Set
    End Property

    Public Property Is_Our_Team() As Boolean
        Get
            Return Me.bIsOurTeam
        End Get
        Set(ByVal value As Boolean)
            Me.bIsOurTeam = value
        End Set
    End Property

    Public Property Season_ID() As Integer
        Get
            Return Me.iSeasonID
        End Get
        Set(ByVal value As Integer)
            Me.iSeasonID = value
        End Set
    End Property
    Public Property Player_Name() As String
        Get
            Return sPlayerName
        End Get
        Set(ByVal value As String)
            sPlayerName = value
        End Set
    End Property

    Public Property Break_1_Total() As Integer
        Get
            Return Me.iBreak1Total
        End Get
        Set(ByVal value As Integer)
            Me.iBreak1Total = value
            MyBase.DataStateChanged(EntityStateEnum.Modified, "Break_1_Total")
            Me.DataStateChanged(EntityStateEnum.Modified, "All_Break_Total")
            Me.RowHeaderPropChange()
        End Set
    End Property
    Public Property Break_2_Total() As Integer
        Get
            Return Me.iBreak2Total
        End Get
        Set(ByVal value As Integer)
            Me.iBreak2Total = value
            MyBase.DataStateChanged(EntityStateEnum.Modified, "Break_2_Total")
            Me.DataStateChanged(EntityStateEnum.Modified, "All_Break_Total")
            Me.RowHeaderPropChange()
        End Set
    End Property

    Public Property Break_3_Total() As Integer
        Get
            Return Me.iBreak3Total
        End Get
        Set(ByVal value As Integer)
            Me.iBreak3Total = value
            MyBase.DataStateChanged(EntityStateEnum.Modified, "Break_3_Total")
            Me.DataStateChanged(EntityStateEnum.Modified, "All_Break_Total")
            Me.RowHeaderPropChange()
        End Set
    End Property

    Public Property Break_4_Total() As Integer
        Get
            Return Me.iBreak4Total
        End Get
        Set(ByVal value As Integer)
            Me.iBreak4Total = value
            MyBase.DataStateChanged(EntityStateEnum.Modified, "Break_4_Total")
            Me.DataStateChanged(EntityStateEnum.Modified, "All_Break_Total")
            Me.RowHeaderPropChange()
        End Set
    End Property

    Public Property All_Break_Total() As Integer
        Get
            Return Me.iBreak1Total + Me.iBreak2Total + Me.iBreak3Total + Me.iBreak4Total
        End Get
        Set(ByVal value As Integer)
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
            Call Me.RowHeaderPropChange()
        End Set
    End Property

    Public Property RowHeaderText() As String
        Get
            Return Me.sRowHeaderText
        End Get
        Set(ByVal value As String)
            Me.sRowHeaderText = value
        End Set
    End Property
#End Region

End Class
