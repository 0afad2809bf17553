Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Every test starts on a new home folder, so My Documents\SoccerManager\ is new. Where Windows'
''' ADOX would make the empty .mdb, an empty file is made; the tables come from the program's own
''' start code. The data classes share one connection, so the old database is closed first.
''' </summary>
Public MustInherit Class DbTest

    Protected Sub New()
        If File.Exists(DbFile()) Then Call New clsDataAccess().CloseConnection()
        Dim sHome As String = Path.Combine(Path.GetTempPath(), "soccermanager-tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sHome)
        Environment.SetEnvironmentVariable("HOME", sHome)
        File.Create(DbFile()).Dispose()
        clsDbUpgrade.CreateDbIfMissing()
    End Sub

    Protected Shared Function DbFile() As String
        Return New clsUtilityLib().ImageStore() & "SoccerLineups.mdb"
    End Function

    ''' <summary>A team as wndAddTeam adds it.</summary>
    Protected Shared Function AddTeam(ByVal sName As String) As clsTeamRec
        Dim myTeam As New clsTeamRec With {.Team_Name = sName, .Sort_Order = 1}
        Assert.True(New clsTeams().AddTeam(myTeam, ""))
        Return myTeam
    End Function

    ''' <summary>A season as wndAddSeason adds it, read back; 0 is "no season type chosen".</summary>
    Protected Shared Function AddSeason(ByVal iTeamID As Integer, ByVal sName As String, Optional ByVal iTypeID As Integer = 0) As clsSeasonRec
        Dim mySeason As New clsSeasonRec With {.Team_ID = iTeamID, .Season_Name = sName, .Max_Players_On_Field = 2,
            .Number_Of_Breaks = 2, .Break_Time = 25, .Season_Type_ID = iTypeID}
        Assert.True(New clsSeasons().AddSeason(mySeason, ""))
        Return New clsSeasons().GetSeasonForSeasonID(mySeason.Season_ID)
    End Function

    ''' <summary>
    ''' One value read straight from the database, as text.
    ''' </summary>
    Protected Shared Function Scalar(ByVal sSQL As String) As String
        Dim sReturn As String = ""
        Call New clsDataAccess().ExecScalarSQL(sSQL, sReturn)
        Return sReturn
    End Function

End Class
