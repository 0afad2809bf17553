''' <summary>
''' Holds one position row: its own ID, the scheme it belongs to, a group ID, a block number and a
''' display name. Every property only stores and returns its field, with no change tracking or
''' validation. clsPositions fills these records from the Positions table and orders scheme lists of
''' them by Block_Num. When adding a position, it writes the scheme, block, group and name back.
''' </summary>
Public Class clsPositionRec

    Private iPositionID As Integer
    Private iSchemeID As Integer
    Private iGroupID As Integer
    Private iBlockNum As Integer
    Private sPositionName As String

    Public Sub New()

    End Sub


    Public Property Position_ID() As Integer
        Get
            Return (iPositionID)
        End Get
        Set(ByVal value As Integer)
            iPositionID = value
        End Set
    End Property
    Public Property Scheme_ID() As Integer
        Get
            Return (iSchemeID)
        End Get
        Set(ByVal value As Integer)
            iSchemeID = value
        End Set
    End Property
    Public Property Group_ID() As Integer
        Get
            Return (iGroupID)
        End Get
        Set(ByVal value As Integer)
            iGroupID = value
        End Set
    End Property

    Public Property Block_Num() As Integer
        Get
            Return (iBlockNum)
        End Get
        Set(ByVal value As Integer)
            iBlockNum = value
        End Set
    End Property
    


    Public Property Position_Name() As String
        Get
            Return (sPositionName)
        End Get
        Set(ByVal value As String)
            sPositionName = value
        End Set
    End Property

End Class
