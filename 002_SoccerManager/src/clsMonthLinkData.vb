' Holds the data for one dated calendar entry, either a game or a practice: an ID, date, display
' text, two colors, a list of details and its kind. It is a plain property bag, and each property
' reads or writes its backing field with no checks, so duplicate IDs, empty text or a missing
' detail list are all accepted as given.
Imports System.Collections

Public Class clsMonthLinkData
    Private iLinkID As Integer
    Private dtLinkDate As Date
    Private sLinkText As String
    Private colLinkColor As Windows.Media.Color
    ''' <summary>
    ''' The explicit New gives the same all-channel-zero Color that colLinkColor gets by default, so
    ''' both colors start transparent until set.
    ''' </summary>
    Private colButtonColor As Windows.Media.Color = New Windows.Media.Color

    ''' <summary>
    ''' Stays Nothing until Details is assigned, so callers must supply a list before adding to it.
    ''' </summary>
    Private saDetails As ArrayList
    ''' <summary>
    ''' Game has value 0, so a new instance reports LinkType Game until it is set to Practice.
    ''' </summary>
    Public Enum Link_Type
        Game
        Practice
    End Enum

    Private myLinkType As clsMonthLinkData.Link_Type

    Public Property LinkID() As Integer 'unique ID of link
        Get
            Return iLinkID
        End Get
        Set(value As Integer)
            iLinkID = value
        End Set
    End Property


    Public Property LinkDate() As Date 'for calendar at bottom right of gameview
        Get
            Return dtLinkDate
        End Get
        Set(value As Date)
            dtLinkDate = value
        End Set
    End Property


    Public Property LinkText() As String  'for calendar at bottom right of gameview
        Get
            Return sLinkText
        End Get
        Set(value As String)
            sLinkText = value
        End Set
    End Property

    Public Property LinkColor() As Windows.Media.Color

        Get
            Return colLinkColor
        End Get
        Set(value As Windows.Media.Color)
            colLinkColor = value
        End Set
    End Property

    Public Property ButtonColor() As Windows.Media.Color
        Get
            Return colButtonColor
        End Get
        Set(value As Windows.Media.Color)
            colButtonColor = value
        End Set
    End Property



    ''' <summary>
    ''' Hands out the stored ArrayList reference itself, so a caller's changes to it change this
    ''' entry's details.
    ''' </summary>
    Public Property Details() As ArrayList

        Get
            Return saDetails
        End Get
        Set(value As ArrayList)
            saDetails = value
        End Set
    End Property

    Public Property LinkType() As clsMonthLinkData.Link_Type
        Get
            Return myLinkType
        End Get
        Set(value As clsMonthLinkData.Link_Type)
            myLinkType = value
        End Set
    End Property

End Class
