''' <summary>
''' Declares a class with no members, so it adds no behavior here.
''' </summary>
Public Class wndPositions

End Class
