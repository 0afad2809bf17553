''' <summary>
''' Holds one row of a player's practice attendance report: the season name, practice date, short
''' practice description and whether the player attended, plus read-only display values derived from
''' the date and the attendance flag. The report window fills the settable properties for each
''' practice, and its grid columns bind to the properties by name. The date reaches the grid as text
''' from the utility library's formatter, created in the constructor, and as an English weekday
''' name, while the attendance flag also maps to a color name.
''' </summary>
Public Class clsPlayerPracticeRec
    Dim sSeasonName As String
    Dim dtPracticeDate As Date
    Dim sShortDesc As String
    Dim bPlyrAttended As Boolean
    Dim util As clsUtilityLib

    Sub New()

        Try

            util = New clsUtilityLib

        Catch ex As Exception


        End Try

    End Sub

    Public Property Season_Name() As String
        Get
            Return sSeasonName
        End Get
        Set(ByVal value As String)
            sSeasonName = value
        End Set
    End Property

    Public Property Practice_Date() As Date
        Get
            Return dtPracticeDate
        End Get
        Set(ByVal value As Date)
            dtPracticeDate = value
        End Set
    End Property

    Public ReadOnly Property Practice_Date_Str() As String
        Get
            ' Formats through the clsUtilityLib instance created in New, so the text depends on
            ' that library's FormatDate.
            Return util.FormatDate(dtPracticeDate)
        End Get
    End Property

    Public ReadOnly Property Practice_Day As String
        Get
            ' An unset date is Date.MinValue, 1 January of year 1, which falls on a Monday, so a
            ' record whose date was never assigned reports "Monday".
            Select Case dtPracticeDate.DayOfWeek
                Case DayOfWeek.Sunday
                    Return "Sunday"
                Case DayOfWeek.Monday
                    Return "Monday"
                Case DayOfWeek.Tuesday
                    Return "Tuesday"
                Case DayOfWeek.Wednesday
                    Return "Wednesday"
                Case DayOfWeek.Thursday
                    Return "Thursday"
                Case DayOfWeek.Friday
                    Return "Friday"
                Case DayOfWeek.Saturday
                    Return "Saturday"
                Case Else
                    Return "Unknown"
            End Select
        End Get
    End Property

    Public Property Short_Description() As String
        Get
            Return sShortDesc
        End Get
        Set(ByVal value As String)
            sShortDesc = value
        End Set
    End Property

    Public Property Player_Attended() As Boolean
        Get
            Return bPlyrAttended
        End Get
        Set(ByVal value As Boolean)
            bPlyrAttended = value
        End Set
    End Property

    Public ReadOnly Property AttendedColor() As String
        Get
            ' An unset flag defaults to False, so a record reports "Red" until attendance is set
            ' to True.
            If bPlyrAttended = True Then
                Return "LightGreen"
            Else
                Return "Red"
            End If
        End Get
    End Property
End Class
