''' <summary>
''' Holds one Player_Positions row plus the joined player name and position block number. The
''' clsPlayerPositions read methods fill one record per result row, and AddPlayerPosition reads
''' Player_ID, Position_ID, Game_ID and Break_Number back out to build its INSERT. Each property is
''' a plain get/set over its private field with no checks.
''' </summary>
Public Class clsPlayerPositionsRec
    Inherits clsDirtyDog

    ''' <summary>
    ''' Stays 0 on a new record because the constructor leaves it alone and AddPlayerPosition does
    ''' not insert it; it gets a value only when a row is read back.
    ''' </summary>
    Private iPlayerPositionID As Integer    ' Player position ID
    Private iPlayerID As Integer            ' ID of player
    Private iPositionID As Integer          ' Position ID
    Private iGameID As Integer              ' Game ID
    Private iBreakNum As Integer            ' Break number
    ''' <summary>
    ''' Starts as Nothing and is filled only by the read queries, from the Players join.
    ''' </summary>
    Private sPlayerName As String           ' Player Name
    ''' <summary>
    ''' Comes from the Positions table; both game-and-break reads sort by it, so their collections
    ''' arrive in block order.
    ''' </summary>
    Private iBlockNum As Integer            ' Block number


    '***************************************************************************************
    '* NAME:    New
    '* PURPOSE: constructor, initializes objects
    '***************************************************************************************
    Sub New()
        Try
            ' -1 marks player, position and game as unset, while break number and block number
            ' keep the Integer default of 0.
            iPlayerID = -1
            iPositionID = -1
            iGameID = -1
        Catch ex As Exception
            Throw New System.Exception("clsPlayers.New->" & ex.Message, ex)
        End Try
    End Sub

    ' Player_Position_ID property
    Public Property Player_Position_ID() As Integer
        Get
            Return iPlayerPositionID
        End Get
        Set(ByVal value As Integer)
            iPlayerPositionID = value
        End Set
    End Property

    ' Player_ID property
    Public Property Player_ID() As Integer
        Get
            Return iPlayerID
        End Get
        Set(ByVal value As Integer)
            iPlayerID = value
        End Set
    End Property
    ' Position_ID property
    Public Property Position_ID() As Integer
        Get
            Return iPositionID
        End Get
        Set(ByVal value As Integer)
            iPositionID = value
        End Set
    End Property
    ' Game_ID property
    Public Property Game_ID() As Integer
        Get
            Return iGameID
        End Get
        Set(ByVal value As Integer)
            iGameID = value
        End Set
    End Property
    ' Break_Number property
    Public Property Break_Number() As Integer
        Get
            Return iBreakNum
        End Get
        Set(ByVal value As Integer)
            iBreakNum = value
        End Set
    End Property
    ' Player_Name property
    Public Property Player_Name() As String
        Get
            Return sPlayerName
        End Get
        Set(ByVal value As String)
            sPlayerName = value
        End Set
    End Property
    ' Block_Num property
    Public Property Block_Num() As Integer
        Get
            Return iBlockNum
        End Get
        Set(ByVal value As Integer)
            iBlockNum = value
        End Set
    End Property
End Class
