''' <summary>
''' Holds a game outcome as Won, Lost or Tied with an integer value, and maps the outcome to a color
''' name: "LightGreen" for Won, "Red" for Lost, and "LightYellow" for Tied or anything else.
''' WonLostTypeStr returns the enum name, such as "Tied". A new instance defaults to Won (value 0),
''' so it shows LightGreen. clsWonLostSeasonRec separately carries a season name with its win, loss
''' and tie counts.
''' </summary>
Public Class clsWonLostRec

    Enum WonLostEnum
        Won
        Lost
        Tied
    End Enum

#Region "MANUAL PROPERTIES"
    Public Property WonLostType As WonLostEnum
        Get
            Return Me.eWonLost
        End Get
        Set(ByVal Value As WonLostEnum)
            Me.eWonLost = Value
        End Set
    End Property
    Public ReadOnly Property WonLostTypeStr As String
        Get
            Return Me.eWonLost.ToString
        End Get
    End Property

    Public Property WonLostVal As Integer
        Get
            Return Me.iWonLostVal
        End Get
        Set(ByVal Value As Integer)
            Me.iWonLostVal = Value
        End Set
    End Property
#End Region

#Region "PUBLIC PROPERTIES"
    Public ReadOnly Property WonLostColor As String
        Get
            Select Case eWonLost
                Case WonLostEnum.Won
                    Return "LightGreen"
                Case WonLostEnum.Lost
                    Return "Red"
                Case Else
                    Return "LightYellow"
            End Select
        End Get
    End Property
#End Region

#Region "VAR DECLARATION"
    Dim eWonLost As WonLostEnum
    Dim iWonLostVal As Integer
#End Region

End Class

Public Class clsWonLostSeasonRec

    Property Season_Name As String
    Property Won As Integer
    Property Lost As Integer
    Property Tied As Integer

End Class
