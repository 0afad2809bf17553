''' <summary>
''' Holds one team's season record: ids, names, picture, description, evaluation and break setup.
''' Most setters only store their value. The Season_Evaluation and Break_Time setters act only when
''' the value changes: they mark the record Modified through the base class's DataStateChanged, then
''' call RowHeaderPropChange. The three row-header properties derive their values from IsDirty, so a
''' changed record shows a green header, a "*" and a visible modify control. Number_Of_Breaks,
''' Break_Type and Break_Name all read or write the same iNumBreaks field.
''' </summary>
Public Class clsSeasonRec
    Inherits clsDirtyDog
    Private iSeasonID As Integer
    Private iTeamID As Integer
    Private sSeasonName As String
    Private iMaxPlayers As Integer
    Private iNumBreaks As Integer
    Private iSeasonTypeID As Integer
    Private sTeamName As String
    Private sSeasonPic As String
    Private sSeasonDesc As String
    Private sSeasonEval As String
    Private sSeasonType As String
    ''' <summary>
    ''' Supplies the image-store prefix used by Season_Picture_Full_Path.
    ''' </summary>
    Private util As New clsUtilityLib
    Private iBreakTime As Integer 'time in minutes of break
    ''' <summary>
    ''' Tells bindings to re-read the three IsDirty-derived row-header properties, so it must run
    ''' after any change that can alter IsDirty.
    ''' </summary>
    Public Sub RowHeaderPropChange()
        Try
            RaisePropertyChangedEvent("RowHeaderColor")
            RaisePropertyChangedEvent("RowHeaderText")
            RaisePropertyChangedEvent("Mod_Ctrl_Visibility")
        Catch ex As Exception
            ' Rethrows as "clsSeasonRec.RowHeaderPropChange->" plus the original message, keeping
            ' the original exception as the inner one.
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try
    End Sub
    Property Season_ID() As Integer
        Get
            Return iSeasonID
        End Get
        Set(ByVal value As Integer)
            iSeasonID = value
        End Set
    End Property
    Property Team_ID() As Integer
        Get
            Return iTeamID
        End Get
        Set(ByVal value As Integer)
            iTeamID = value
        End Set
    End Property
    Property Season_Name() As String
        Get
            Return sSeasonName
        End Get
        Set(ByVal value As String)
            sSeasonName = value
        End Set
    End Property
    Property Max_Players_On_Field() As Integer
        Get
            Return iMaxPlayers
        End Get
        Set(ByVal value As Integer)
            iMaxPlayers = value
        End Set
    End Property
    Property Number_Of_Breaks() As Integer
        Get
            Return iNumBreaks
        End Get
        Set(ByVal value As Integer)
            iNumBreaks = value
        End Set
    End Property
    Property Team_Name() As String
        Get
            Return sTeamName
        End Get
        Set(ByVal value As String)
            sTeamName = value
        End Set
    End Property
    Property Season_Picture() As String
        Get
            Return sSeasonPic
        End Get
        Set(ByVal value As String)
            sSeasonPic = value
        End Set
    End Property
    Public ReadOnly Property Season_Picture_Full_Path As String
        Get
            ' Plain concatenation with no separator added; if sSeasonPic is Nothing, & treats it
            ' as empty and the result is just the store path.
            Return util.ImageStore() & sSeasonPic
        End Get
    End Property
    Property Season_Description() As String
        Get
            Return sSeasonDesc
        End Get
        Set(ByVal value As String)
            sSeasonDesc = value
        End Set
    End Property
    Property Break_Type() As String
        Get
            ' Only a count of exactly 4 reads as "Quarters"; 2, 0, 3 or any other count reads as
            ' "Halves".
            Return IIf(iNumBreaks = 4, "Quarters", "Halves")
        End Get
        Set(ByVal value As String)
            ' Any string other than "Quarters", including Nothing, stores 2 breaks, so setting
            ' then reading this property always yields one of the two names.
            Me.iNumBreaks = IIf(value = "Quarters", 4, 2)
        End Set
    End Property
    Property Season_Type_ID() As Integer
        Get
            Return iSeasonTypeID
        End Get
        Set(ByVal value As Integer)
            iSeasonTypeID = value
        End Set
    End Property
    ReadOnly Property Break_Name() As String
        Get
            ' Singular form of Break_Type, decided by the same test on iNumBreaks.
            Return IIf(iNumBreaks = 4, "Quarter", "Half")
        End Get
    End Property
    Public Property Season_Evaluation() As String
        Get
            Return sSeasonEval
        End Get
        Set(ByVal value As String)
            ' Guards against marking the record dirty on a same-value assignment; VB string
            ' comparison treats Nothing and "" as equal, so clearing an unset evaluation changes
            ' nothing.
            If value <> sSeasonEval Then
                sSeasonEval = value
                DataStateChanged(EntityStateEnum.Modified, "Season_Evaluation")
                RowHeaderPropChange()
            End If
        End Set
    End Property
    Public Property Season_Type() As String
        Get
            Return sSeasonType
        End Get
        Set(ByVal value As String)
            sSeasonType = value
        End Set
    End Property
    Public Property Break_Time() As Integer
        Get
            Return iBreakTime
        End Get
        Set(ByVal value As Integer)
            ' Same guard as Season_Evaluation: reassigning the current minutes neither marks
            ' Modified nor raises notifications.
            If value <> iBreakTime Then
                iBreakTime = value
                DataStateChanged(EntityStateEnum.Modified, "Break_Time")
                RowHeaderPropChange()
            End If
        End Set
    End Property

    Public Property RowHeaderColor() As String
        Get
            ' The setter discards its value and only re-raises the notifications, so the header
            ' colour always follows IsDirty.
            If IsDirty Then Return "LightGreen" Else Return "White"
        End Get
        Set(ByVal value As String)
            RowHeaderPropChange()
        End Set
    End Property
    Public Property RowHeaderText() As String
        Get
            If IsDirty Then Return "*" Else Return ""
        End Get
        Set(ByVal value As String)
            RowHeaderPropChange()
        End Set
    End Property
    Public Property Mod_Ctrl_Visibility() As Windows.Visibility
        Get
            ' Visible only while the record is dirty, Collapsed otherwise.
            Return IIf(IsDirty, Windows.Visibility.Visible, Windows.Visibility.Collapsed)
        End Get
        Set(ByVal value As Windows.Visibility)
            RowHeaderPropChange()
        End Set
    End Property
End Class
