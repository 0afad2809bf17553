' Extends a player record with lineup state: whether the player has been placed, a position ID,
' and a background brush that follows the placed flag. The copying constructor takes the contact
' and name fields from an existing player record and starts the copy as not placed.
Imports System.Windows.Media

Public Class clsLineupPositionRec
    Inherits clsPlayerRec

    Private bPlayerPositioned As Boolean
    Private iPositionID As Integer

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Fields are copied in order inside a Try that swallows every exception, so a failure part way
    ''' through leaves the remaining fields at their defaults.
    ''' </summary>
    Public Sub New(ByVal myPlayer As SoccerManager.clsPlayerRec)
        Try
            Address = myPlayer.Address
            Email = myPlayer.Email
            Is_Active = myPlayer.Is_Active
            Parent1 = myPlayer.Parent1
            Parent2 = myPlayer.Parent2
            Phone1 = myPlayer.Phone1
            Phone2 = myPlayer.Phone2
            Player_Comments = myPlayer.Player_Comments
            Player_First_Name = myPlayer.Player_First_Name
            Player_ID = myPlayer.Player_ID
            Player_Last_Name = myPlayer.Player_Last_Name
            Player_Name = myPlayer.Player_Name
            Player_Positioned = False
        Catch ex As Exception

        End Try

    End Sub
    Public Property Player_Positioned() As Boolean
        Get
            Return bPlayerPositioned
        End Get
        Set(ByVal newValue As Boolean)
            bPlayerPositioned = newValue
        End Set
    End Property

    Public Property Position_ID() As Integer

        Get
            Return iPositionID
        End Get
        Set(ByVal value As Integer)
            iPositionID = value
        End Set
    End Property

    ''' <summary>
    ''' A new brush is created on every read: opaque red (255, 255, 0, 0) once the player is placed,
    ''' and opaque white otherwise.
    ''' </summary>
    Public ReadOnly Property Background_Color() As SolidColorBrush
        Get
            If bPlayerPositioned Then
                Dim colBrush As New SolidColorBrush(Color.FromArgb(255, 255, 0, 0))
                Return colBrush
            Else
                Dim colBrush As New SolidColorBrush(Color.FromArgb(255, 255, 255, 255))
                Return colBrush
            End If

        End Get
    End Property
End Class
