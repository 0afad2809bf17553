''' <summary>
''' Builds one XDocument whose Player_Stats root holds Season_Types, Stat_Types and Players, and
''' saves it to the path given to the constructor.
''' </summary>
Public Class clsPlayerStatsToXml

#Region " Class Attributes "
    Private sXmlFile As String
    Private myXdoc As System.Xml.Linq.XDocument
    Private player As clsPlayers
    Private allPlyrNode As New System.Xml.Linq.XElement("Players")
#End Region

#Region " Constructor/Destructors "

    ''' <summary>
    ''' An empty path throws at once; Nothing also throws, because VB compares Nothing equal to "".
    ''' A valid path replaces the document with a fresh Player_Stats root.
    ''' </summary>
    Public Sub New(ByVal sPath As String)
        Try
            'create a doc object to put all our goodies in
            myXdoc = New System.Xml.Linq.XDocument

            'instantiate all the classes needed
            player = New clsPlayers

            'make sure a path was passed in
            If sPath = "" Then
                Throw New Exception("Programming Error! Player Stat XML path not pass in to this method.")
            Else
                'put vars on a class level
                sXmlFile = sPath

                'always build a "new" file that will replace any previously
                'generated lineup that has the same path
                CreateFile()
            End If

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
#End Region

#Region " Class Methods "
    '---------------------------------------------------------------------------------------------
    'for the given team and players, output a players stats to xml
    '---------------------------------------------------------------------------------------------
    Public Sub OutputStatsForPlayers(ByVal myTeam As clsTeamRec)
        Try
            Dim oPlayers As New System.Collections.ObjectModel.ObservableCollection(Of clsPlayerRec)

            Dim sSeasons As String = ""
            Dim oSeasonType As New clsSeasonType
            Dim oSeasonTypes As New System.Collections.ObjectModel.ObservableCollection(Of clsSeasonTypeRec)
            Dim seasonTypesNode As New System.Xml.Linq.XElement("Season_Types")

            Dim oResultFields As New clsResultFields
            Dim oStatFields As New System.Collections.ObjectModel.ObservableCollection(Of clsResultFieldsRec)
            Dim statTypeNode As New System.Xml.Linq.XElement("Stat_Types")

            'clear out any previously created node
            allPlyrNode = New System.Xml.Linq.XElement("Players")
            CreateFile()

            'put the season types into the node
            oSeasonTypes = oSeasonType.GetSeasonTypesForTeam(myTeam.Team_ID)
            For Each season As clsSeasonTypeRec In oSeasonTypes
                seasonTypesNode.Add((New System.Xml.Linq.XElement("Season_Type", season.Season_Type)))
            Next
            myXdoc.Root.Add(seasonTypesNode)

            'put the stat types into the node
            statTypeNode.Add((New System.Xml.Linq.XElement("Stat_Type", "Goals")))

            ' "Goals" is added first because it is not in the result field table. This matches
            ' OutputPlyrStatsToXML, which inserts the goals field at index 0.
            oStatFields = oResultFields.GetResultFields(True, True)

            'add the result fields to the xml
            For Each statField As clsResultFieldsRec In oStatFields
                statTypeNode.Add(New System.Xml.Linq.XElement("Stat_Type", statField.Field_Name))
            Next
            myXdoc.Root.Add(statTypeNode)

            'get the players for this team
            oPlayers = player.GetPlayersForTeamID(myTeam.Team_ID, False)

            For Each thePlayer As clsPlayerRec In oPlayers
                ' Each call appends one Player element to allPlyrNode, in the order
                ' GetPlayersForTeamID returns the players.
                OutputPlyrStatsToXML(myTeam, thePlayer)
            Next

            'add the players to the xml
            myXdoc.Root.Add(allPlyrNode)

            'save the xml doc
            myXdoc.Save(sXmlFile)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    '----------------------------------------------------------------------------------------
    'output the player stats to xml
    '----------------------------------------------------------------------------------------
    Public Sub OutputPlyrStatsToXML(ByVal myTeam As clsTeamRec, ByVal myPlayer As clsPlayerRec)

        ' Appends to the class-level allPlyrNode only. Nothing is written to disk until
        ' OutputStatsForPlayers saves.
        Try
            Dim oSeasons As New System.Collections.ObjectModel.ObservableCollection(Of clsSeasonRec)
            Dim oSeason As New clsSeasons
            Dim oFields As New System.Collections.ObjectModel.ObservableCollection(Of clsResultFieldsRec)
            Dim oField As New clsResultFields
            Dim oGoal As New clsGoals
            Dim oResult As New clsFieldResults
            Dim iResultCnt As Integer

            'element nodes for output
            Dim allSeasonsNode As System.Xml.Linq.XElement
            Dim playerNode As New System.Xml.Linq.XElement("Player")
            Dim seasonNode As New System.Xml.Linq.XElement("Season")

            'put the player name in the player node
            playerNode.SetAttributeValue("Name", myPlayer.Player_Full_Name)

            'get the seasons and result fields
            oSeasons = oSeason.GetSeasonsForTeamAndPlayerID(myTeam.Team_ID, myPlayer.Player_ID, Nothing)
            oFields = oField.GetResultFields(True, True)

            'include goals in the list of fields to track
            oFields.Insert(0, GetGoalResultField())

            'loop through all the seasons that the player was active
            For Each season As clsSeasonRec In oSeasons

                're-initialize this node
                seasonNode = New System.Xml.Linq.XElement("Season")
                seasonNode.SetAttributeValue("Name", season.Season_Name)
                seasonNode.SetAttributeValue("SeasonType", season.Season_Type)

                'loop thru all of the result fields for this team/season
                For Each field As clsResultFieldsRec In oFields

                    'special processing for goals and all other fields
                    If field.Field_ID = -1 Then
                        ' Field_ID -1 is the marker set by GetGoalResultField, so goals are
                        ' counted from clsGoals instead of from field results.
                        iResultCnt = oGoal.GetGoalCountForSeasonAndPlayer(season.Season_ID, myPlayer.Player_ID)
                        seasonNode.Add(New System.Xml.Linq.XElement("Goals", iResultCnt))
                    Else
                        iResultCnt = oResult.GetResultCountForSeasonPlayerAndFieldID(myPlayer.Player_ID, season.Season_ID, field.Field_ID)
                        ' Field_Name becomes the element name, encoded so that any name, such as
                        ' one with a space, is a valid XML name ("Shots_x0020_On_x0020_Goal").
                        seasonNode.Add(New System.Xml.Linq.XElement(System.Xml.XmlConvert.EncodeName(field.Field_Name), iResultCnt))
                    End If

                Next

                ' A player with no seasons still gets an empty Player element carrying only the
                ' Name attribute.
                playerNode.Add(seasonNode)

            Next

            'add the player node to the players node
            allPlyrNode.Add(playerNode)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    '----------------------------------------------------------------------------------------
    'create the initial xml for all players
    '----------------------------------------------------------------------------------------
    Private Sub CreateFile()
        ' Every later Root.Add needs this Player_Stats root; this replaces any document built
        ' earlier in the instance.
        Try
            'create a base xml hierchy
            myXdoc = <?xml version="1.0"?>
                     <Player_Stats></Player_Stats>

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    '----------------------------------------------------------------------------------------
    'create a goals result field as it is not part of the result field table
    '----------------------------------------------------------------------------------------
    Private Function GetGoalResultField() As clsResultFieldsRec
        Try
            Dim oGoalResultField As New clsResultFieldsRec

            ' -1 must not match a real result field ID, or that field would be counted as goals.
            oGoalResultField.Field_ID = -1
            oGoalResultField.Field_Name = "Goals"
            oGoalResultField.Is_Active = True
            oGoalResultField.Track_For_Us = True
            oGoalResultField.Track_For_Them = True

            Return oGoalResultField

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

#End Region
End Class
