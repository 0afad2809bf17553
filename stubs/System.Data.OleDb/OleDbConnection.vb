' Stands in for the Jet 4.0 OLE DB provider (System.Data.OleDb) for tests on Linux, handing on to SQLite.
' On .NET 10 the System.Data facade forwards OleDbConnection & co. to an assembly named System.Data.OleDb;
' this library is that assembly, so code built for .NET Framework against System.Data runs on it unchanged.
' This file: the connection. "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=<path>;" opens the file <path>
' (backslashes read as "/", doubled separators collapsed) as an SQLite database. The file must exist, as
' with Jet; an empty file is an empty database.
Option Strict On
Option Explicit On

Imports System.Data.Common
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Namespace System.Data.OleDb

    Public NotInheritable Class OleDbConnection
        Inherits DbConnection

        Private _connectionString As String = ""
        Private _inner As SqliteConnection
        Private _dataSource As String = ""
        Private _columnNames As HashSet(Of String)

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return _connectionString
            End Get
            Set(value As String)
                If State = ConnectionState.Open Then
                    Throw New InvalidOperationException("Not allowed to change the 'ConnectionString' property. The connection's current state is open.")
                End If
                _connectionString = If(value, "")
                _dataSource = ParseDataSource(_connectionString)
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return _dataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                ' This is a fixed string, given even while the connection is closed; the real
                ' property reads the version from the provider and needs an open connection.
                Return "04.00.0000"
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return If(_inner IsNot Nothing, ConnectionState.Open, ConnectionState.Closed)
            End Get
        End Property

        ''' <summary>Data Source as a path here: "\" becomes "/", doubled separators collapse.</summary>
        Friend Shared Function ParseDataSource(cs As String) As String
            If String.IsNullOrWhiteSpace(cs) Then Return ""
            Dim b As New DbConnectionStringBuilder()
            b.ConnectionString = cs
            Dim v As Object = Nothing
            If Not b.TryGetValue("Data Source", v) Then Return ""
            Dim p = Convert.ToString(v, JetValues.Inv).Trim()
            p = p.Replace("\"c, "/"c)
            p = Regex.Replace(p, "/{2,}", "/")
            Return p
        End Function

        Public Overrides Sub Open()
            If _inner IsNot Nothing Then
                Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
            End If
            If String.IsNullOrEmpty(_connectionString) Then
                Throw New InvalidOperationException("The ConnectionString property has not been initialized.")
            End If
            ' The Provider keyword is never read, so any provider name, or none at all, opens the
            ' file as SQLite; the real class rejects a connection string that has no Provider.
            If _dataSource.Length = 0 Then
                Throw JetErrors.Make("Could not find installable ISAM.", JetErrors.E_FAIL)
            End If
            If Not File.Exists(_dataSource) Then
                Throw JetErrors.Make("Could not find file '" & _dataSource & "'.", JetErrors.E_FAIL)
            End If
            Dim sb As New SqliteConnectionStringBuilder With {
                .DataSource = _dataSource,
                .Mode = SqliteOpenMode.ReadWrite,
                .Pooling = False
            }
            Dim cn As New SqliteConnection(sb.ToString())
            Try
                cn.Open()
                JetFunctions.Register(cn)
                Using cmd = cn.CreateCommand()
                    cmd.CommandText = "PRAGMA trusted_schema = ON"
                    cmd.ExecuteNonQuery()
                End Using
            Catch ex As SqliteException
                cn.Dispose()
                Throw JetErrors.Make("Unrecognized database format '" & _dataSource & "'. (" & ex.Message & ")", JetErrors.E_FAIL, ex)
            End Try
            _inner = cn
            _columnNames = Nothing
            OnStateChange(New StateChangeEventArgs(ConnectionState.Closed, ConnectionState.Open))
        End Sub

        Public Overrides Sub Close()
            If _inner Is Nothing Then Return
            _inner.Dispose()
            _inner = Nothing
            _columnNames = Nothing
            OnStateChange(New StateChangeEventArgs(ConnectionState.Open, ConnectionState.Closed))
        End Sub

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Throw New NotSupportedException("ChangeDatabase is not supported by the Jet provider.")
        End Sub

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            ' Every BeginTransaction call ends here and throws; the real Jet provider gives an
            ' OleDbTransaction.
            Throw New NotSupportedException("Transactions are not done by this stand-in.")
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New OleDbCommand("", Me)
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub

        ' ------------------------------------------------------------------ for the command

        Friend ReadOnly Property Inner As SqliteConnection
            Get
                If _inner Is Nothing Then
                    Throw New InvalidOperationException("ExecuteReader requires an open and available Connection. The connection's current state is closed.")
                End If
                Return _inner
            End Get
        End Property

        ''' <summary>Every column name of every table (cached until the next DDL).</summary>
        Friend Function AllColumnNames() As HashSet(Of String)
            If _columnNames IsNot Nothing Then Return _columnNames
            Dim res As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each t In TableNames()
                For Each c In TableColumns(t)
                    res.Add(c.Key)
                Next
            Next
            _columnNames = res
            Return res
        End Function

        Friend Sub SchemaChanged()
            _columnNames = Nothing
        End Sub

        Private Function TableNames() As List(Of String)
            Dim res As New List(Of String)
            Using cmd = Inner.CreateCommand()
                cmd.CommandText = "SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite_%'"
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        res.Add(r.GetString(0))
                    End While
                End Using
            End Using
            Return res
        End Function

        ''' <summary>(column name, declared type) of a table.</summary>
        Private Function TableColumns(table As String) As List(Of KeyValuePair(Of String, String))
            Dim res As New List(Of KeyValuePair(Of String, String))
            Using cmd = Inner.CreateCommand()
                cmd.CommandText = "SELECT name, type FROM pragma_table_info(" & SqlText.Quote(table) & ")"
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        res.Add(New KeyValuePair(Of String, String)(r.GetString(0), If(r.IsDBNull(1), "", r.GetString(1))))
                    End While
                End Using
            End Using
            Return res
        End Function

        ''' <summary>The triggers that keep DATETIME values as sortable text, YESNO values as -1/0 and give a
        ''' COUNTER that is not the key its next number.</summary>
        Friend Sub RebuildTriggers(table As String)
            Dim qt = SqlText.QuoteName(table)
            Dim ins As New List(Of String)
            Dim upd As New List(Of String)
            Dim updCols As New List(Of String)
            For Each col In TableColumns(table)
                Dim q = SqlText.QuoteName(col.Key)
                Dim t = col.Value.ToUpperInvariant()
                If t = "DATETIME" Then
                    Dim s = "UPDATE " & qt & " SET " & q & " = jet_datenorm(" & q & ") WHERE rowid = NEW.rowid AND " & q & " IS NOT jet_datenorm(" & q & ");"
                    ins.Add(s) : upd.Add(s) : updCols.Add(q)
                ElseIf t = "YESNO" Then
                    Dim s = "UPDATE " & qt & " SET " & q & " = jet_yesno(" & q & ") WHERE rowid = NEW.rowid AND " & q & " IS NOT jet_yesno(" & q & ");"
                    ins.Add(s) : upd.Add(s) : updCols.Add(q)
                ElseIf t = "COUNTER" Then
                    ins.Add("UPDATE " & qt & " SET " & q & " = (SELECT IFNULL(MAX(" & q & "), 0) + 1 FROM " & qt & ") WHERE rowid = NEW.rowid AND " & q & " IS NULL;")
                End If
            Next
            Dim stmts As New List(Of String) From {
                "DROP TRIGGER IF EXISTS " & SqlText.QuoteName("jet_ins_" & table),
                "DROP TRIGGER IF EXISTS " & SqlText.QuoteName("jet_upd_" & table)}
            If ins.Count > 0 Then
                stmts.Add("CREATE TRIGGER " & SqlText.QuoteName("jet_ins_" & table) & " AFTER INSERT ON " & qt & " BEGIN " & String.Join(" ", ins) & " END")
            End If
            If upd.Count > 0 Then
                stmts.Add("CREATE TRIGGER " & SqlText.QuoteName("jet_upd_" & table) & " AFTER UPDATE OF " & String.Join(", ", updCols) & " ON " & qt & " BEGIN " & String.Join(" ", upd) & " END")
            End If
            For Each s In stmts
                Using cmd = Inner.CreateCommand()
                    cmd.CommandText = s
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Sub

    End Class

End Namespace
