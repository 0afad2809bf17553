' Plain holder for one drill-type row; unlike the other record classes, its setters neither mark
' the record Modified nor raise change notifications.
Imports System.Windows

Public Class clsDrillTypeRec
    Inherits clsDirtyDog

    Private iDrillTypeID As Int32
    Private sDrillType As String

    Public Sub New()
        Try
            ' -1 marks a record that has no database ID yet.
            iDrillTypeID = -1
        Catch ex As Exception

        End Try
    End Sub

    Public Property Drill_Type_ID As Int32
        Get
            Return iDrillTypeID
        End Get
        Set(value As Int32)
            iDrillTypeID = value
        End Set
    End Property

    Public Property Drill_Type As String
        Get
            Return sDrillType
        End Get
        Set(value As String)
            sDrillType = value
        End Set
    End Property

End Class
