''' <summary>
''' One Result_Field_Def row. Only Field_Name, Sort_Order and Is_Active changes mark the record
''' dirty.
''' </summary>
Public Class clsResultFieldsRec
    Inherits clsDirtyDog

    ''' <summary>
    ''' Holds the -1 set in New until Field_ID is assigned. The Field_ID setter has no change check
    ''' and never calls DataStateChanged, so loading or assigning the ID leaves the record clean.
    ''' </summary>
    Private iFieldID As Integer
    Private sFieldName As String
    Private iSortOrder As Integer
    Private bIsActive As Boolean
    ''' <summary>
    ''' Backing flags for Track_For_Us and Track_For_Them. Their setters skip dirty tracking, so
    ''' changing them never alters RowHeaderColor.
    ''' </summary>
    Private bTrackForUs As Boolean
    Private bTrackForThem As Boolean

    '//---------------------------------------------------------------------------
    Public Sub New()
        Try
            ' -1 marks a record that has not been loaded from a row.
            iFieldID = -1
            iSortOrder = -1
        Catch ex As Exception
            ' The rethrow prefixes the class and method name (here "clsResultFieldsRec.New->") to
            ' the message and keeps the original as InnerException. Nested failures then read as a
            ' call chain, and every method in both files follows this pattern.
            Throw(New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex))
        End Try
    End Sub

    '///-------------------------------------------------------------------------------------------
    Public Sub RowHeaderPropChange()

        Try
            ' Both header properties are raised together so a bound grid re-reads them.
            ' RowHeaderColor is computed from IsDirty, so it has to be refreshed after every
            ' change that can alter the dirty state.
            RaisePropertyChangedEvent("RowHeaderColor")
            RaisePropertyChangedEvent("RowHeaderText")
        Catch ex As Exception
            Throw(New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex))
        End Try
    End Sub

    '///-------------------------------------------------------------------------------------------
    Public Sub RaisePropChanged(ByVal sPropertyName As String)

        Try
            ' A public wrapper so code outside the class can raise a change notification for any
            ' property name. Examples are a column the record does not track itself, or a refresh
            ' after a save.
            RaisePropertyChangedEvent(sPropertyName)
        Catch ex As Exception
            Throw(New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex))
        End Try
    End Sub

    '//---------------------------------------------------------------------------
    Public Property Field_ID() As Integer
        Get
            Return (iFieldID)
        End Get
        Set(ByVal value As Integer)
            iFieldID = value
        End Set
    End Property

    '//---------------------------------------------------------------------------
    Public Property Field_Name() As String
        Get
            Return (sFieldName)
        End Get
        Set(ByVal value As String)
            ' Assigning the current value again leaves the record's state untouched.
            If sFieldName <> value Then
                sFieldName = value
                ' The state change is recorded before the header refresh. When listeners re-read
                ' RowHeaderColor, IsDirty has already been evaluated after DataStateChanged ran.
                DataStateChanged(EntityStateEnum.Modified, "Field_Name")
                RowHeaderPropChange()
            End If
        End Set
    End Property

    '//---------------------------------------------------------------------------
    Public Property Sort_Order() As Integer
        Get
            Return (iSortOrder)
        End Get
        Set(ByVal value As Integer)
            ' Same guard as Field_Name. Setting Sort_Order to 3 when it is already 3 raises
            ' nothing and leaves the record's state as it was.
            If iSortOrder <> value Then
                iSortOrder = value
                DataStateChanged(EntityStateEnum.Modified, "Sort_Order")
                RowHeaderPropChange()
            End If
        End Set
    End Property

    '//-----------------------------------------------------------------------
    Public Property Is_Active() As Boolean
        Get
            Return (bIsActive)
        End Get
        Set(ByVal value As Boolean)
            ' Same guard again. Only a real flip of the flag, False to True or True to False,
            ' marks the record Modified.
            If bIsActive <> value Then
                bIsActive = value
                DataStateChanged(EntityStateEnum.Modified, "Is_Active")
                RowHeaderPropChange()
            End If
        End Set
    End Property

    '//------------------------------------------------------------------------
    Public Property Track_For_Us() As Boolean
        Get
            Return (bTrackForUs)
        End Get
        Set(ByVal value As Boolean)
            ' Unlike the fields above, changing this does not mark the record Modified or refresh
            ' the row header.
            bTrackForUs = value
        End Set
    End Property

    '//-------------------------------------------------------------------------
    Public Property Track_For_Them() As Boolean
        Get
            Return (bTrackForThem)
        End Get
        Set(ByVal value As Boolean)
            ' Same as Track_For_Us: no Modified flag and no notification.
            bTrackForThem = value
        End Set
    End Property


    '\\-----------------------------------------------------------------------------------
    Public Property RowHeaderColor() As String
        Get
            ' LightGreen while the record has unsaved changes.
            If IsDirty Then Return "LightGreen" Else Return "White"
        End Get
        Set(value As String)
            ' The assigned value is ignored. Setting the property only triggers a header refresh.
            RowHeaderPropChange()
        End Set
    End Property

End Class
