' Holds one practice document row for binding in the interface, with change tracking from
' clsDirtyDog. Each text and flag setter does work only when the value really changes. It then
' stores the value, marks the record Modified through DataStateChanged, and calls
' RowHeaderPropChange. That call makes bound row headers read RowHeaderColor and
' Mod_Ctrl_Visibility again, and both are worked out from IsDirty. The ID setters store the value
' quietly. The loaders in clsPracticeDocs fill every property and then set EntityState back to
' Unchanged, so a freshly loaded row shows as unmodified.
Imports System.ComponentModel
Imports System.Data.OleDb

Imports System.Windows

Public Class clsPracticeDocRec : Inherits clsDirtyDog

#Region " Class Attributes "
    ''' <summary>
    ''' Key of the row; AddPracticeDoc fills it from SELECT MAX(Practice_Doc_ID) after an insert,
    ''' and UpdatePracticeDoc only runs when it is above -1.
    ''' </summary>
    Private iPracticeDocID As Integer
    ''' <summary>
    ''' Only the file name; clsPracticeDocs puts util.PracticeDocLoc in front of it when copying and
    ''' deleting the file.
    ''' </summary>
    Private sFileLocation As String
    Private sDocName As String
    Private iAgeGroupID As Integer
    Private sAgeGroup As String
    Private iDrillTypeID As Integer
    Private sDrillType As String
    Private sDescription As String
    Private bIsFullPractice As Boolean
#End Region

#Region " Constructors/Destructors "
    Public Sub New()
        Try

        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Class Methods "
    '---------------------------------------------------------------------------------------------
    'when certain properties have been changed, raise the property change event so row header can update
    '---------------------------------------------------------------------------------------------
    Public Sub RowHeaderPropChange()
        ' Raises change events for these three names one after another, so every bound row header
        ' part picks up the new dirty state at once.
        Try
            RaisePropertyChangedEvent("RowHeaderColor")
            RaisePropertyChangedEvent("RowHeaderText")
            RaisePropertyChangedEvent("Mod_Ctrl_Visibility")
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    '---------------------------------------------------------------------------------------------
    'raise the property changed event so a text box/combo box will fill properly
    '---------------------------------------------------------------------------------------------
    Public Sub RaisePropChanged(ByVal sPropertyName As String)
        Try
            RaisePropertyChangedEvent(sPropertyName)
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
#End Region

#Region " Properties "
    Public Property Practice_Doc_ID() As Integer
        Get
            Return Me.iPracticeDocID
        End Get
        Set(value As Integer)
            ' No dirty flag and no change event here, so setting an ID never marks the record
            ' Modified.
            Me.iPracticeDocID = value
        End Set
    End Property

    Public Property File_Location() As String
        Get
            Return Me.sFileLocation
        End Get
        Set(ByVal value As String)
            ' VB string <> treats Nothing and "" as equal, so setting "" onto an unset field
            ' leaves the record unmodified.
            If Me.sFileLocation <> value Then
                Me.sFileLocation = value
                Me.DataStateChanged(clsDirtyDog.EntityStateEnum.Modified, "File_Location")
                RowHeaderPropChange()
            End If
        End Set
    End Property

    Public Property Doc_Name() As String
        Get
            Return Me.sDocName
        End Get
        Set(ByVal value As String)
            If Me.sDocName <> value Then
                Me.sDocName = value
                Me.DataStateChanged(clsDirtyDog.EntityStateEnum.Modified, "Doc_Name")
                RowHeaderPropChange()
            End If
        End Set
    End Property

    Public Property Drill_Type_ID() As Integer
        Get
            Return Me.iDrillTypeID
        End Get
        Set(value As Integer)
            Me.iDrillTypeID = value
        End Set
    End Property

    Public Property Drill_Type() As String
        Get
            Return Me.sDrillType
        End Get
        Set(ByVal value As String)
            ' The type text is shown to the user; Drill_Type_ID is the value written to the
            ' database.
            If Me.sDrillType <> value Then
                Me.sDrillType = value
                Me.DataStateChanged(clsDirtyDog.EntityStateEnum.Modified, "Drill_Type")
                RowHeaderPropChange()
            End If
        End Set
    End Property

    Public Property Age_Group_ID() As Integer
        Get
            Return Me.iAgeGroupID
        End Get
        Set(value As Integer)
            Me.iAgeGroupID = value
        End Set
    End Property

    Public Property Age_Group() As String
        Get
            Return Me.sAgeGroup
        End Get
        Set(ByVal value As String)
            If Me.sAgeGroup <> value Then
                Me.sAgeGroup = value
                Me.DataStateChanged(clsDirtyDog.EntityStateEnum.Modified, "Age_Group")
                RowHeaderPropChange()
            End If
        End Set
    End Property

    Public Property Description() As String
        Get
            Return Me.sDescription
        End Get
        Set(ByVal value As String)
            If Me.sDescription <> value Then
                Me.sDescription = value
                Me.DataStateChanged(clsDirtyDog.EntityStateEnum.Modified, "Description")
                RowHeaderPropChange()
            End If
        End Set
    End Property

    Public Property Is_Full_Practice() As Boolean
        Get
            Return Me.bIsFullPractice
        End Get
        Set(ByVal value As Boolean)
            ' A repeated assignment of the same value does nothing, so reloading a row with the
            ' same flag does not mark it Modified.
            If Me.bIsFullPractice <> value Then
                Me.bIsFullPractice = value
                Me.DataStateChanged(clsDirtyDog.EntityStateEnum.Modified, "Is_Full_Practice")
                RowHeaderPropChange()
            End If
        End Set
    End Property


    ''' <summary>
    ''' Returns LightGreen while the record has unsaved changes, for example after Doc_Name is
    ''' edited, and White once a save sets EntityState to Unchanged.
    ''' </summary>
    Public Property RowHeaderColor() As String
        Get
            'if the record has a modification, then display the header with a color
            If Me.IsDirty Then
                Return ("LightGreen")
            Else
                Return "White"
            End If
        End Get
        Set(ByVal value As String)
            ' The assigned value is ignored; assigning here only sends the change events again.
            RowHeaderPropChange()
        End Set
    End Property

    Public Property Mod_Ctrl_Visibility() As Visibility
        Get
            ' IIf works out both branches and returns Object, so CType turns the result back into
            ' Visibility: Visible while dirty, Collapsed otherwise.
            Return CType(IIf(Me.IsDirty, Visibility.Visible, Visibility.Collapsed), Visibility)
        End Get
        Set(ByVal value As Visibility)
            RowHeaderPropChange()
        End Set
    End Property
#End Region

End Class
