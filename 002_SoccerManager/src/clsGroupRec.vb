' Holds one group row for editing. A name change marks the record Modified through clsDirtyDog and
' notifies the row-header properties, whose colour reads LightGreen while IsDirty holds and White
' otherwise. RaisePropChanged lets other code raise a notification for any property name.
Imports System.Reflection

Public Class clsGroupRec
    Inherits clsDirtyDog

    ''' <summary>
    ''' The empty constructor leaves this at 0, so a group that was never loaded or saved has
    ''' Group_ID 0, not the -1 used by the other record classes.
    ''' </summary>
    Private iGroupID As Int32
    Private sGroupName As String

    Public Sub New()

    End Sub

    Public Sub RowHeaderPropChange()
        Try
            RaisePropertyChangedEvent("RowHeaderColor")
            RaisePropertyChangedEvent("RowHeaderText")

        Catch ex As Exception
            ' Puts "clsGroupRec.RowHeaderPropChange->" in front of the message and keeps the
            ' original as the inner exception.
            Throw New Exception(MethodBase.GetCurrentMethod.DeclaringType.Name & "." & MethodBase.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Public Sub RaisePropChanged(ByVal sPropertyName As String)
        Try
            RaisePropertyChangedEvent(sPropertyName)

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod.DeclaringType.Name & "." & MethodBase.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Public Property Group_ID As Int32
        Get
            Return iGroupID
        End Get
        Set(value As Int32)
            iGroupID = value
        End Set
    End Property


    Public Property Group_Name As String
        Get
            Return sGroupName
        End Get
        Set(value As String)
            If sGroupName <> value Then
                sGroupName = value
                DataStateChanged(clsDirtyDog.EntityStateEnum.Modified, "Group_Name")
                RowHeaderPropChange()
            End If
        End Set
    End Property

    Public Property RowHeaderColor As String
        Get
            RowHeaderColor = If(IsDirty, "LightGreen", "White")
        End Get
        Set(value As String)
            ' The value is ignored; assigning only makes bindings read RowHeaderColor again.
            RowHeaderPropChange()
        End Set
    End Property

End Class
