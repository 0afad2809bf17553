' Brings the Jet database up to the schema the program expects. A shared first-start routine
' creates the .mdb file and runs a shipped SQL script when the Teams table cannot be queried. An
' instance method then compares a version string kept in per-user isolated storage with the
' constant. On a mismatch it probes each later schema addition by querying it, and adds only those
' whose probe fails. The version is written back only after every step has run without an
' exception, so a failed upgrade is tried again on the next start, and all errors except storage
' errors are rethrown with the class and method name prefixed.
Option Explicit On
Option Strict On
Imports Microsoft.VisualBasic
Imports System
Imports System.IO.IsolatedStorage
Imports System.IO
Imports System.Xml

Public Class clsDbUpgrade
    '_____________________________________________________________________
    '
    ' Purpose: This class checks to see whether the DB is the latest version
    '   and if not, it upgrades it.
    '
    '_____________________________________________________________________

    Private db As clsDataAccess
    'When new upgrade code is added, increment this value
    Private Const LATEST_DB_VERSION As String = "2.03"

#Region "Public Methods"
    Public Sub New()
        Try
            ' If clsDataAccess cannot be created, the error reaches the caller as
            ' "clsDbUpgrade.New->" followed by its message.
            db = New clsDataAccess
        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name _
                                & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Public Sub EnsureLatestDb()
        Try
            ' This is plain string equality: a missing or unreadable version file yields "", which
            ' differs from "2.03" and sends the run through every probe.
            If ReadDbVersion() = LATEST_DB_VERSION Then Exit Sub

            ' Each step probes before changing anything, so a database left half upgraded by an
            ' earlier failed run only gets what it still lacks; adding a column that already
            ' exists would fail.
            If Not SeasonStandingsTableExists() Then CreateSeasonStandingsTable()
            If Not IsLatestSeasonsTableVer() Then AlterSeasonsTable()
            If Not IsLatestSeasonPlayersTableVer() Then AlterSeasonPlayersTable()
            If Not UnavailablePlayersTableExists() Then CreateUnavailablePlayersTable()

            ' Reached only if all four steps returned without throwing; otherwise the old version
            ' stays stored and the next call repeats the probes.
            SaveDbVersion()
        Catch ex As Exception
            ' Nested wraps chain the names. For example, a failure in CreateSeasonStandingsTable
            ' reaches the caller as
            ' "clsDbUpgrade.EnsureLatestDb->clsDbUpgrade.CreateSeasonStandingsTable->" followed by
            ' the data layer's message.
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name _
                                & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' First start: makes the empty database file when it is missing, and its tables from
    ''' SoccerLineups.sql (shipped beside the program) when they are missing. It runs before
    ''' anything else opens the database.
    ''' </summary>
    Public Shared Sub CreateDbIfMissing()
        Dim sDbFile As String
        Dim sReturn As String = ""

        Try
            ' ImageStore's result is joined to the file name by plain concatenation, so it must
            ' end in a path separator for the file to land inside that folder.
            sDbFile = New clsUtilityLib().ImageStore() & "SoccerLineups.mdb"
            If Not File.Exists(sDbFile) Then
                ' ADOX is bound late through COM, so this needs the ADOX and Jet 4.0 providers
                ' registered; Create writes a database file with no tables.
                CallByName(CreateObject("ADOX.Catalog"), "Create", CallType.Method, _
                           "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sDbFile & ";")
            End If

            ' This runs whether or not the file was just created, so a file that exists but has no
            ' tables also gets them.
            Dim newDb As New clsDataAccess
            Try
                ' Used only as a probe: any failure here, not just a missing Teams table, is taken
                ' to mean the schema is absent.
                newDb.ExecScalarSQL("SELECT Count(*) FROM Teams", sReturn)
            Catch
                ' The script is split on every semicolon, so it must not hold a semicolon inside a
                ' literal or comment; blank pieces, such as the one after the final semicolon, are
                ' skipped.
                For Each sSQL As String In File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SoccerLineups.sql")).Split(";"c)
                    If sSQL.Trim() <> "" Then newDb.ExecSQL(sSQL)
                Next
            End Try

        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name _
                                & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

#End Region

#Region "Private Methods"
    Private Sub SaveDbVersion()

        Dim store As IsolatedStorageFile = Nothing
        Dim stream As IsolatedStorageFileStream = Nothing
        Dim writer As XmlTextWriter = Nothing

        Try
            'Get the user store for this application & domain.
            store = IsolatedStorageFile.GetUserStoreForAssembly()

            ' Create a new file name 
            stream = New IsolatedStorageFileStream("DbVerFile", FileMode.OpenOrCreate, store)
            writer = New XmlTextWriter(stream, System.Text.Encoding.UTF8)

            writer.Formatting = Formatting.Indented
            writer.WriteStartDocument()
            ' Produces DatabaseVersion containing a single DbVer element whose text is the
            ' constant, the shape ReadDbVersion scans for.
            writer.WriteStartElement("DatabaseVersion")

            'Write the Db Ver
            writer.WriteStartElement("DbVer")
            writer.WriteString(LATEST_DB_VERSION)
            writer.WriteEndElement()

            writer.WriteEndElement()
            writer.WriteEndDocument()
            writer.Flush()
        Catch ex As Exception
            'Don't fail because of problem getting or saving DB version
            ex = Nothing
        Finally
            ' Closed in reverse order of opening; each is checked for Nothing because the failure
            ' may come before it was assigned.
            If Not writer Is Nothing Then writer.Close()
            If Not stream Is Nothing Then stream.Close()
            If Not store Is Nothing Then store.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Returns the text of the DbVer element from the isolated-storage file, or "" when the file is
    ''' missing, cannot be read or has no DbVer element.
    ''' </summary>
    Private Function ReadDbVersion() As String

        Dim store As IsolatedStorageFile = Nothing
        Dim stream As IsolatedStorageFileStream = Nothing
        Dim reader As XmlTextReader = Nothing

        Try
            Dim sDbVer As String

            sDbVer = ""

            'Get the user store for this application & domain.
            store = IsolatedStorageFile.GetUserStoreForAssembly()

            ' FileMode.Open throws when the version has never been saved, and the Catch turns that
            ' into "".
            stream = New IsolatedStorageFileStream("DbVerFile", FileMode.Open, store)
            reader = New XmlTextReader(stream)

            While reader.Read()

                ' Matches the element by its name at any depth of the document.
                Select Case reader.Name
                    Case "DbVer"
                        sDbVer = reader.ReadString()
                End Select
            End While

            Return sDbVer
        Catch ex As Exception
            'If release of application does not yet have Db ver, then it won't exist
            ex = Nothing
            Return ""
        Finally
            If Not reader Is Nothing Then reader.Close()
            If Not stream Is Nothing Then stream.Close()
            If Not store Is Nothing Then store.Close()
        End Try

    End Function

    ''' <summary>
    ''' Existence probe: True unless the count query throws. Any error, not only a missing table,
    ''' gives False, and EnsureLatestDb then tries to create the table.
    ''' </summary>
    Private Function SeasonStandingsTableExists() As Boolean
        Dim sSQL As String
        Dim sReturn As String

        Try

            sReturn = ""
            SeasonStandingsTableExists = True
            Try
                sSQL = "SELECT Count(*) FROM Season_Standings "
                db.ExecScalarSQL(sSQL, sReturn)
            Catch
                SeasonStandingsTableExists = False
            End Try

        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name _
                      & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Selecting the column by name fails when it is absent, which marks the Seasons table as
    ''' needing Season_Evaluation.
    ''' </summary>
    Private Function IsLatestSeasonsTableVer() As Boolean
        Dim sSQL As String
        Dim sReturn As String

        Try

            sReturn = ""
            IsLatestSeasonsTableVer = True
            Try
                sSQL = "SELECT Season_Evaluation FROM Seasons "
                db.ExecScalarSQL(sSQL, sReturn)

            Catch
                IsLatestSeasonsTableVer = False
            End Try

        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name _
                      & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Same column probe as IsLatestSeasonsTableVer, for Player_Evaluation on Season_Players.
    ''' </summary>
    Private Function IsLatestSeasonPlayersTableVer() As Boolean
        Dim sSQL As String
        Dim sReturn As String

        Try

            sReturn = ""
            IsLatestSeasonPlayersTableVer = True
            Try
                sSQL = "SELECT Player_Evaluation FROM Season_Players "
                db.ExecScalarSQL(sSQL, sReturn)

            Catch
                IsLatestSeasonPlayersTableVer = False
            End Try

        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name _
                      & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the statement ran without an exception, and EnsureLatestDb ignores
    ''' the result.
    ''' </summary>
    Private Function CreateSeasonStandingsTable() As Boolean
        Dim sSQL As String
        Dim iRecordsAffected As Integer

        Try
            ' In Jet DDL, COUNTER is the auto-numbering type and serves as the single-column key;
            ' Season_ID is a plain integer with no foreign-key constraint declared here.
            sSQL = "CREATE TABLE Season_Standings " &
                  "(Team_Standings_ID COUNTER, " &
                  "Season_ID INTEGER NOT NULL, " &
                  "Team_Name TEXT(255) NOT NULL, " &
                  "Won INTEGER, " &
                  "Lost INTEGER, " &
                  "Tied INTEGER, " &
                  "Points INTEGER, " &
                  "Goals_For INTEGER, " &
                  "Goals_Against INTEGER, " &
                  "Team_Comments Memo, " &
                  "PRIMARY KEY (Team_Standings_ID))"
            db.ExecSQL(sSQL, iRecordsAffected)

            Return True
        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name _
                                & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    Private Function AlterSeasonsTable() As Boolean
        Dim sSQL As String
        Dim iRecordsAffected As Integer

        Try
            ' MEMO gives an unbounded text column, and rows that already exist get Null in it.
            sSQL = "ALTER TABLE Seasons ADD COLUMN Season_Evaluation MEMO"
            db.ExecSQL(sSQL, iRecordsAffected)

            Return True
        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name _
                                & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    Private Function AlterSeasonPlayersTable() As Boolean
        Dim sSQL As String
        Dim iRecordsAffected As Integer

        Try
            sSQL = "ALTER TABLE Season_Players ADD COLUMN Player_Evaluation MEMO"
            db.ExecSQL(sSQL, iRecordsAffected)

            Return True
        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name _
                                & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Same existence probe as SeasonStandingsTableExists, for Unavailable_Players.
    ''' </summary>
    Private Function UnavailablePlayersTableExists() As Boolean
        Dim sSQL As String
        Dim sReturn As String

        Try

            sReturn = ""
            UnavailablePlayersTableExists = True
            Try
                sSQL = "SELECT Count(*) FROM Unavailable_Players "
                db.ExecScalarSQL(sSQL, sReturn)

            Catch
                UnavailablePlayersTableExists = False
            End Try

        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name _
                              & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

    Private Function CreateUnavailablePlayersTable() As Boolean
        Dim sSQL As String
        Dim iRecordsAffected As Integer

        Try
            ' The composite key lets each player be listed once per game; the database rejects a
            ' duplicate pair of Game_ID and Player_ID.
            sSQL = "CREATE TABLE Unavailable_Players " &
                  "(Game_ID INTEGER NOT NULL, " &
                  "Player_ID INTEGER NOT NULL, " &
                  "PRIMARY KEY (Game_ID, Player_ID))"
            db.ExecSQL(sSQL, iRecordsAffected)

            Return True
        Catch ex As Exception
            Throw New Exception(Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name _
                                & "." & Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Function

#End Region

End Class
