' Extends the game record with a season name, and lets a plain game record be copied into this
' extended form field by field so it can also carry that name. Copy fills only the inherited
' fields, so Season_Name must be set separately afterward.
Imports Microsoft.VisualBasic
Imports System
Public Class clsAllGamesRec
    Inherits clsGameRec

    Private sSeasonName As String

    ''' <summary>
    ''' Assigns each inherited property from the source record; any failure is rethrown with this
    ''' class and method name prepended, for example clsAllGamesRec.Copy-&gt;original message.
    ''' </summary>
    Public Sub Copy(myGameRec As SoccerManager.clsGameRec)
        Try
            Me.Game_Date = myGameRec.Game_Date
            Me.Game_ID = myGameRec.Game_ID
            Me.Game_Number = myGameRec.Game_Number
            Me.Game_Plan = myGameRec.Game_Plan
            Me.Game_Results = myGameRec.Game_Results
            Me.IsDirty = myGameRec.IsDirty
            Me.Mod_Ctrl_Visibility = myGameRec.Mod_Ctrl_Visibility
            Me.Our_Goals = myGameRec.Our_Goals
            Me.Played_Against = myGameRec.Played_Against
            Me.Player_Goal_Totals = myGameRec.Player_Goal_Totals
            Me.RowHeaderColor = myGameRec.RowHeaderColor
            Me.RowHeaderText = myGameRec.RowHeaderText
            Me.Season_ID = myGameRec.Season_ID
            Me.Team_Color = myGameRec.Team_Color
            Me.Their_Goals = myGameRec.Their_Goals
            Me.WonLostColor = myGameRec.WonLostColor
        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Public Property Season_Name As String
        Get
            Return sSeasonName
        End Get
        Set(value As String)
            sSeasonName = value
        End Set
    End Property

End Class
