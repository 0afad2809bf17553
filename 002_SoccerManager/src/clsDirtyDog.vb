' Base class for data objects that tracks whether an entity is unchanged, added, deleted or
' modified and reports changes through INotifyPropertyChanged, announcing IsDirty on every state
' change so bindings follow it.
Option Explicit On
Option Strict On

Imports System.ComponentModel

Public Class clsDirtyDog
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler _
Implements INotifyPropertyChanged.PropertyChanged

#Region "Public Enums"

    Public Enum EntityStateEnum
        Unchanged = 0
        Added = 1
        Deleted = 2
        Modified = 3
    End Enum

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Raises the event for the named property first, then sets the state, which raises a second
    ''' event for IsDirty; a null or empty name skips only the first.
    ''' </summary>
    Protected Sub DataStateChanged(ByVal dataState As EntityStateEnum, ByVal sPropertyName As String)

        If Not String.IsNullOrEmpty(sPropertyName) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(sPropertyName))
        End If
        Me.EntityState = dataState

    End Sub

    Protected Sub RaisePropertyChangedEvent(ByVal sPropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(sPropertyName))
    End Sub

#End Region

#Region "Properties"
    Private myEntityState As EntityStateEnum

    ''' <summary>
    ''' Every change announces IsDirty, so a control bound to IsDirty follows the state.
    ''' </summary>
    Public Property EntityState As EntityStateEnum
        Get
            Return myEntityState
        End Get
        Set(ByVal value As EntityStateEnum)
            myEntityState = value
            RaisePropertyChangedEvent("IsDirty")
        End Set
    End Property

    Public Property IsDirty As Boolean
        Get
            Return Me.EntityState <> EntityStateEnum.Unchanged
        End Get
        Set(ByVal value As Boolean)
            ' Setting True turns Added or Deleted into Modified, and setting False marks the
            ' entity Unchanged whatever it was.
            Me.EntityState = If(value, EntityStateEnum.Modified, EntityStateEnum.Unchanged)
        End Set
    End Property
#End Region

End Class
