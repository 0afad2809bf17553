''' <summary>
''' Holds the pixel layout for the period graph: a 400 by 220 canvas and six tick positions spaced
''' 75 apart, from 0 to 375, which ctrlPeriodGraph uses to place goal bars.
''' </summary>
Public Class clsGraphDescription
    Public Sub New()
        GraphWidth = 400
        GraphHeight = 220
        FirstMarkLocation = 0
        SecondMarkLocation = 75
        ThirdMarkLocation = 150
        FourthMarkLocation = 225
        FifthMarkLocation = 300
        SixthMarkLocation = 375
    End Sub

    Public Property GraphWidth() As Integer

    Public Property GraphHeight() As Integer

    Public Property FirstMarkLocation() As Integer

    Public Property SecondMarkLocation() As Integer

    Public Property ThirdMarkLocation() As Integer

    Public Property FourthMarkLocation() As Integer

    Public Property FifthMarkLocation() As Integer

    Public Property SixthMarkLocation() As Integer

End Class
