' Holds one age-group row for editing, with change tracking through the clsDirtyDog base. Changing
' the name or sort order marks the record Modified and raises notifications for the row-header
' properties. A bound header then recolours from White to LightGreen while IsDirty holds.
Imports System.Reflection

Public Class clsAgeGroupRec
    Inherits clsDirtyDog

    Private iAgeGroupID As Int32
    Private sAgeGroup As String
    Private iSortOrder As Int32

    Public Sub New()
        Try
            ' -1 in both fields marks a record not yet loaded or saved, so a later Sort_Order
            ' assignment of -1 counts as no change.
            iAgeGroupID = -1
            iSortOrder = -1
        Catch ex As Exception

        End Try
    End Sub

    Public Sub RowHeaderPropChange()
        Try
            RaisePropertyChangedEvent("RowHeaderColor")
            RaisePropertyChangedEvent("RowHeaderText")

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod.DeclaringType.Name & "." & MethodBase.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Public Property Age_Group_ID As Int32
        Get
            Return iAgeGroupID
        End Get
        Set(value As Int32)
            iAgeGroupID = value
        End Set
    End Property

    Public Property Age_Group As String
        Get
            Return sAgeGroup
        End Get
        Set(value As String)
            ' Only a real change marks the record and notifies, so assigning the same value leaves
            ' it clean.
            If sAgeGroup <> value Then
                sAgeGroup = value
                DataStateChanged(clsDirtyDog.EntityStateEnum.Modified, "Age_Group")
                RowHeaderPropChange()
            End If
        End Set
    End Property

    Public Property Sort_Order As Int32
        Get
            Return iSortOrder
        End Get
        Set(value As Int32)
            If iSortOrder <> value Then
                iSortOrder = value
                DataStateChanged(clsDirtyDog.EntityStateEnum.Modified, "Sort_Order")
                RowHeaderPropChange()
            End If
        End Set
    End Property

    Public Property RowHeaderColor As String
        Get
            ' Worked out on each read from the base class's IsDirty; no colour is stored.
            RowHeaderColor = If(IsDirty, "LightGreen", "White")
        End Get
        Set(value As String)
            ' The assigned value is ignored; setting only tells bindings to read the colour again.
            RowHeaderPropChange()
        End Set
    End Property

End Class
