Imports System.Windows

''' <summary>
''' One row of Drills plus the looked-up Drill_Type and Age_Group names. Only the Drill, Comments,
''' Drill_Type and Age_Group setters mark the record Modified; the ID and Drill_Name setters assign
''' without tracking.
''' </summary>
Public Class clsDrillRec
    Inherits clsDirtyDog

#Region " Class Variables "

    Private iDrillID As Integer
    Private iDrillTypeID As Integer
    Private iAgeGroupID As Integer
    Private sDrillName As String
    Private sDrill As String
    Private sComments As String
    Private sDrillType As String
    Private sAgeGroup As String

#End Region

#Region " Constructors & Methods "

    Public Sub New()
        Try
            ' -1 marks an unsaved record, which clsDrills.UpdateDrill refuses. Age_Group_ID is
            ' left at 0.
            iDrillID = -1   'initialized to allow checking to see if it was set
            iDrillTypeID = -1
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Tells bindings to re-read the three computed properties whenever the dirty state may have
    ''' changed.
    ''' </summary>
    Public Sub RowHeaderPropChange()
        Try
            RaisePropertyChangedEvent("RowHeaderColor")
            RaisePropertyChangedEvent("RowHeaderText")
            RaisePropertyChangedEvent("Mod_Ctrl_Visibility")
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Public Sub RaisePropChanged(ByVal sPropertyName As String)
        Try
            RaisePropertyChangedEvent(sPropertyName)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

#End Region

#Region " Drill Properties "

    Public Property Drill_ID() As Integer
        Get
            Return iDrillID
        End Get
        Set(ByVal value As Integer)
            iDrillID = value
        End Set
    End Property

    Public Property Drill_Type_ID() As Integer
        Get
            Return iDrillTypeID
        End Get
        Set(ByVal value As Integer)
            iDrillTypeID = value
        End Set
    End Property

    Public Property Age_Group_ID() As Integer
        Get
            Return iAgeGroupID
        End Get
        Set(ByVal value As Integer)
            iAgeGroupID = value
        End Set
    End Property

    Public Property Drill_Name() As String
        Get
            Return sDrillName
        End Get
        Set(ByVal value As String)
            sDrillName = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning equal text changes nothing, including "" over Nothing, which VB treats as equal.
    ''' Any real change marks the record Modified and refreshes the row header.
    ''' </summary>
    Public Property Drill() As String
        Get
            Return sDrill
        End Get
        Set(ByVal value As String)
            ' If new value, then trigger a state change
            If sDrill <> value Then
                sDrill = value
                DataStateChanged(EntityStateEnum.Modified, "Drill")
                RowHeaderPropChange()
            End If
        End Set
    End Property

    Public Property Comments() As String
        Get
            Return sComments
        End Get
        Set(ByVal value As String)
            ' If new value, then trigger a state change
            If sComments <> value Then
                sComments = value
                DataStateChanged(EntityStateEnum.Modified, "Comments")
                RowHeaderPropChange()
            End If
        End Set
    End Property

    Public Property Drill_Type() As String
        Get
            Return sDrillType
        End Get
        Set(ByVal value As String)
            ' If new value, then update and trigger a state change
            If sDrillType <> value Then
                sDrillType = value
                DataStateChanged(EntityStateEnum.Modified, "Drill_Type")
                RowHeaderPropChange()
            End If
        End Set
    End Property

    Public Property Age_Group() As String
        Get
            Return sAgeGroup
        End Get
        Set(ByVal value As String)
            ' If new value, then update and trigger a state change
            If sAgeGroup <> value Then
                sAgeGroup = value
                DataStateChanged(EntityStateEnum.Modified, "Age_Group")
                RowHeaderPropChange()
            End If
        End Set
    End Property

#End Region


#Region " Modification Methods - Common "

    ''' <summary>
    ''' LightGreen while IsDirty, White otherwise. The setter ignores value and only raises the
    ''' change notifications.
    ''' </summary>
    Public Property RowHeaderColor() As String
        ' we need to implement a Get/Set for the header because of the
        '   way it gets evaluated (calculated field)
        Get
            If IsDirty Then
                Return "LightGreen"
            Else
                Return "White"
            End If
        End Get
        Set(ByVal value As String)
            'this is is included solely so we can raise a change event as needed
            RowHeaderPropChange()
        End Set
    End Property

    Public Property Mod_Ctrl_Visibility() As System.Windows.Visibility
        ' we need to implement a Get/Set for the Modification Cell Displayed On/Off (calculated field)
        Get
            ' IIf evaluates both arms and returns Object, which is converted back to Visibility on
            ' return.
            Return IIf(IsDirty = True, Visibility.Visible, Visibility.Collapsed)
        End Get
        Set(ByVal value As Windows.Visibility)
            'this is is included solely so we can raise a change event as needed
            RowHeaderPropChange()
        End Set
    End Property

#End Region


End Class
