''' <summary>
''' Holds one season's summary as public fields: its name, description and type, several file names,
''' win, loss and tie counts, and goals for and against.
''' </summary>
Public Class clsIndexOutput

#Region " Properites "

    Public SeasonName As String
    Public HtmlFile As String
    Public Won As Integer
    Public Lost As Integer
    Public Tied As Integer
    Public SeasonDesc As String
    Public PracticeFile As String
    Public SeasonType As String
    Public SeasonTypeID As Integer
    Public SeasonStandingsFile As String
    Public SeasonImagesFile As String
    Public OurGoals As Integer
    Public TheirGoals As Integer

#End Region

End Class
