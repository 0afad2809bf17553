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

    ''' <summary>
    ''' One value read straight from the database, as text.
    ''' </summary>
    Protected Shared Function Scalar(ByVal sSQL As String) As String
        Dim sReturn As String = ""
        Call New clsDataAccess().ExecScalarSQL(sSQL, sReturn)
        Return sReturn
    End Function

End Class
