''' <summary>
''' Pairs a game ID with the ID of a player marked unavailable for that game.
''' </summary>
Public Class clsUnavailablePlayerRec

    Property Game_ID As Integer
    Property Player_ID As Integer

End Class
