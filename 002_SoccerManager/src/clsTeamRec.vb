' Models one team record for data binding, with change tracking taken from clsDirtyDog. Each
' editable setter skips unchanged values. Otherwise it stores the new value and marks the record
' Modified, unless the record is still Added. It then calls RowHeaderPropChange so bound views
' re-read the three row-header properties, which are all computed from the inherited IsDirty.
' Seasons and IsExpanded are plain holders with no tracking or notification.
Imports System.Collections.ObjectModel
Imports System.Windows

Public Class clsTeamRec
    Inherits clsDirtyDog

    Dim iTeamID As Integer
    Dim sTeamName As String
    Dim sTeamDescription As String
    Dim iSortOrder As Integer
    Dim sTeamPic As String
    Dim sTeamColor As String

    ''' <summary>
    ''' Used only to build the image-store path in Team_Picture_Full_Path.
    ''' </summary>
    Private util As clsUtilityLib
    ''' <summary>
    ''' The constructor does not create this collection, so Seasons returns Nothing until a caller
    ''' assigns one.
    ''' </summary>
    Dim lstSeasons As ObservableCollection(Of clsSeasonRec)
    Dim bIsExpanded As Boolean   'Needed for TreeListView Binding

    Public Sub New()

        util = New clsUtilityLib

    End Sub

    ''' <summary>
    ''' Raises change notifications for RowHeaderColor, RowHeaderText and Mod_Ctrl_Visibility, so
    ''' bound controls re-read them after the dirty state may have changed.
    ''' </summary>
    Public Sub RowHeaderPropChange()
        Try


                RaisePropertyChangedEvent("RowHeaderColor")
                RaisePropertyChangedEvent("RowHeaderText")
                RaisePropertyChangedEvent("Mod_Ctrl_Visibility")

        Catch ex As Exception
            ' Wraps any failure with a "clsTeamRec.RowHeaderPropChange->" prefix and keeps the
            ' original exception as the inner one.
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
               System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

#Region " Properites "

    ''' <summary>
    ''' Unlike the other setters, this one does no comparison, state change or notification.
    ''' Assigning an ID therefore leaves the entity state alone.
    ''' </summary>
    Public Property Team_ID() As Integer
        Get
            Return iTeamID
        End Get
        Set(ByVal Value As Integer)
            iTeamID = Value
        End Set
    End Property

    Public Property Team_Name() As String
        Get
            Return sTeamName
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and "" as equal, so replacing one with the other
            ' counts as no change.
            If sTeamName <> Value Then
                sTeamName = Value
                ' A record still in the Added state keeps that state, so a new row is not
                ' reclassified as Modified before it is first saved.
                If Me.EntityState <> EntityStateEnum.Added Then
                    Me.DataStateChanged(EntityStateEnum.Modified, "Team_Name")
                End If
                ' Notification follows the state change, so the header properties read the updated
                ' dirty flag.
                RowHeaderPropChange()
            End If
        End Set
    End Property

    Public Property Team_Description() As String
        Get
            Return sTeamDescription
        End Get
        Set(ByVal Value As String)
            If sTeamDescription <> Value Then
                sTeamDescription = Value
                If Me.EntityState <> EntityStateEnum.Added Then
                    Me.DataStateChanged(EntityStateEnum.Modified, "Team_Description")
                End If
                RowHeaderPropChange()
            End If
        End Set
    End Property

    Public Property Sort_Order() As Integer
        Get
            Return iSortOrder
        End Get
        Set(ByVal Value As Integer)
            If iSortOrder <> Value Then
                iSortOrder = Value
                If Me.EntityState <> EntityStateEnum.Added Then
                    Me.DataStateChanged(EntityStateEnum.Modified, "Sort_Order")
                End If
                RowHeaderPropChange()
            End If
        End Set
    End Property

    Public Property Team_Picture() As String
        Get
            Return sTeamPic
        End Get
        Set(ByVal Value As String)
            If sTeamPic <> Value Then
                sTeamPic = Value
                If Me.EntityState <> EntityStateEnum.Added Then
                    Me.DataStateChanged(EntityStateEnum.Modified, "Team_Picture")
                End If
                RowHeaderPropChange()
            End If
        End Set
    End Property

    'Since XAML Data Binding does not support Arguments to property accessors or access to SHARED class members,
    'I have to have an instance property to access the ImageStore() Method in the Utility Library...
    'NOTE: I do NOT save this into the Team Object state, because I don't need it in the object, except
    'to pass it to our XAML binding. Not all properties need to be part of the class.

    Public Property Team_Picture_Full_Path() As String
        Get
            ' Joins the store path and the file name with no separator added. If no picture name
            ' is set, the result is just the store path.
            Return util.ImageStore() & sTeamPic
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Public Property Team_Color() As String
        Get
            Return sTeamColor
        End Get
        Set(ByVal Value As String)
            If sTeamColor <> Value Then
                sTeamColor = Value
                If Me.EntityState <> EntityStateEnum.Added Then
                    Me.DataStateChanged(EntityStateEnum.Modified, "Team_Color")
                End If
                RowHeaderPropChange()
            End If
        End Set
    End Property

    Public Property Seasons() As ObservableCollection(Of clsSeasonRec)
        Get
            Return lstSeasons
        End Get
        Set(ByVal value As ObservableCollection(Of clsSeasonRec))
            lstSeasons = value
        End Set
    End Property

    'Needed for TreeListView Binding
    Public Property IsExpanded As Boolean
        Get
            Return bIsExpanded
        End Get
        Set(ByVal value As Boolean)
            bIsExpanded = value
        End Set
    End Property

#End Region

#Region " Calculated Properties "

    Public Property RowHeaderColor As String
        Get
            ' A dirty record shows a LightGreen header and a clean one shows White.
            If IsDirty Then
                Return "LightGreen"
            Else
                Return "White"
            End If
        End Get

        Set(ByVal value As String)
            ' Setters of the calculated properties ignore the value and only re-raise the
            ' notifications.
            Me.RowHeaderPropChange()
        End Set
    End Property

    Public Property RowHeaderText As String
        Get
            If IsDirty Then
                Return "*"
            Else
                Return ""
            End If
        End Get

        Set(ByVal value As String)
            Me.RowHeaderPropChange()
        End Set
    End Property

    Public Property Mod_Ctrl_Visibility As Visibility
        Get
            ' IIf returns Object, so the chosen enum value is converted through Byte back to
            ' Visibility. The result is Visible when dirty and Collapsed otherwise.
            Return CType(CByte(IIf(IsDirty, Visibility.Visible, Visibility.Collapsed)), Visibility)
        End Get
        Set(value As Visibility)
            Me.RowHeaderPropChange()
        End Set
    End Property

#End Region


End Class
