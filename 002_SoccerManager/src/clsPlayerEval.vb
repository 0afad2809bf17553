''' <summary>
''' Plain data record tying a player ID and a trait ID to a comment and a date.
''' </summary>
Public Class clsPlayerEval

#Region "Properties"
    Public Property EvalID As Integer
    Public Property PlayerID As Integer
    Public Property TraitID As Integer
    Public Property Comment As String
    Public Property EvalDate As Date

#End Region

End Class
