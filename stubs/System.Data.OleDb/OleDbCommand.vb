' Stands in for the Jet 4.0 OLE DB provider (System.Data.OleDb) for tests on Linux, handing on to SQLite.
' This file: the command. Each command text is one Jet statement; it is turned into SQLite SQL
' (JetTranslator) and run on the connection's SQLite database. A query's rows are read at once and handed
' out with the types Jet's provider gives (OleDbDataReader).
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Data.Common
Imports Microsoft.Data.Sqlite

Namespace System.Data.OleDb

    Public NotInheritable Class OleDbCommand
        Inherits DbCommand

        Private _commandText As String = ""
        Private _connection As OleDbConnection
        Private ReadOnly _parameters As New OleDbParameterCollection()
        Private _timeout As Integer = 30
        Private _commandType As CommandType = CommandType.Text

        ''' <summary>
        ''' This is the only constructor here; the real class also has a parameterless one, one
        ''' taking just the text and one taking a transaction as well.
        ''' </summary>
        Public Sub New(cmdText As String, connection As OleDbConnection)
            CommandText = cmdText
            _connection = connection
        End Sub

        Public Overrides Property CommandText As String
            Get
                Return _commandText
            End Get
            Set(value As String)
                _commandText = If(value, "")
            End Set
        End Property

        Public Overrides Property CommandTimeout As Integer
            Get
                Return _timeout
            End Get
            Set(value As Integer)
                ' Any value is kept here, a negative one included, and it is never used when the
                ' command runs; the real setter throws ArgumentException for a negative value.
                _timeout = value
            End Set
        End Property

        Public Overrides Property CommandType As CommandType
            Get
                Return _commandType
            End Get
            Set(value As CommandType)
                ' The real command also accepts StoredProcedure and TableDirect.
                If value <> CommandType.Text Then Throw New NotSupportedException("Only CommandType.Text is done by this stand-in.")
                _commandType = value
            End Set
        End Property

        Public Overrides Property DesignTimeVisible As Boolean

        Public Overrides Property UpdatedRowSource As UpdateRowSource = UpdateRowSource.Both

        Public Shadows Property Connection As OleDbConnection
            Get
                Return _connection
            End Get
            Set(value As OleDbConnection)
                _connection = value
            End Set
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return _connection
            End Get
            Set(value As DbConnection)
                _connection = DirectCast(value, OleDbConnection)
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return _parameters
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return _parameters
            End Get
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                ' This always gives Nothing, and setting a transaction throws; the real command
                ' takes an OleDbTransaction begun on its connection.
                Return Nothing
            End Get
            Set(value As DbTransaction)
                If value IsNot Nothing Then Throw New NotSupportedException("Transactions are not done by this stand-in.")
            End Set
        End Property

        Public Overrides Sub Cancel()
        End Sub

        Public Overrides Sub Prepare()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New OleDbParameter()
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Return Run(False).RecordsAffected
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Dim r = Run(True)
            If r.Rows.Count = 0 OrElse r.FieldCount = 0 Then Return Nothing
            Return r.Rows(0)(0)
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Shadows Function ExecuteReader(behavior As CommandBehavior) As OleDbDataReader
            Dim r = Run(True)
            ' Only the CloseConnection flag is looked at; SchemaOnly, KeyInfo, SingleRow and the
            ' other flags are ignored and every row is read, unlike the real provider, which
            ' honours them.
            Return New OleDbDataReader(r, If((behavior And CommandBehavior.CloseConnection) <> 0, _connection, Nothing))
        End Function

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Return ExecuteReader(behavior)
        End Function

        ' ------------------------------------------------------------------ running

        Private Function Run(wantRows As Boolean) As JetResult
            If _connection Is Nothing Then
                Throw New InvalidOperationException("ExecuteReader: Connection property has not been initialized.")
            End If
            If _connection.State <> ConnectionState.Open Then
                Throw New InvalidOperationException("ExecuteReader requires an open and available Connection. The connection's current state is closed.")
            End If
            Dim cn = _connection.Inner
            Dim tr = New JetTranslator(AddressOf _connection.AllColumnNames).Translate(_commandText)
            If tr.ParamCount > _parameters.Count Then
                Throw JetErrors.Make("No value given for one or more required parameters.", JetErrors.DB_E_PARAMNOTOPTIONAL)
            End If

            Dim result As JetResult = Nothing
            Dim affected = 0
            Dim current As String = ""
            Try
                For Each stmt In tr.Statements
                    current = stmt
                    Using cmd = cn.CreateCommand()
                        cmd.CommandText = stmt
                        For i = 1 To tr.ParamCount
                            cmd.Parameters.AddWithValue("@p" & i.ToString(JetValues.Inv), ToSqliteValue(_parameters(i - 1).Value))
                        Next
                        If tr.IsQuery AndAlso wantRows Then
                            Using r = cmd.ExecuteReader()
                                result = JetResult.Read(r)
                            End Using
                        ElseIf tr.IsQuery Then
                            Using r = cmd.ExecuteReader()
                                While r.Read()
                                End While
                            End Using
                            affected = -1
                        Else
                            Dim n = cmd.ExecuteNonQuery()
                            affected += If(tr.IsDdl, 0, Math.Max(n, 0))
                        End If
                    End Using
                Next
                If tr.IsDdl Then
                    _connection.SchemaChanged()
                    For Each t In tr.TriggerTables
                        _connection.RebuildTriggers(t)
                    Next
                End If
            Catch ex As SqliteException
                If tr.IsDdl Then _connection.SchemaChanged()
                Throw JetErrors.FromSqlite(ex, current)
            End Try
            If result Is Nothing Then result = JetResult.Empty(affected)
            Return result
        End Function

        ''' <summary>A parameter value as SQLite keeps it: Boolean as -1/0, Date as stored text.</summary>
        Private Shared Function ToSqliteValue(v As Object) As Object
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
            If TypeOf v Is Boolean Then Return If(DirectCast(v, Boolean), -1L, 0L)
            If TypeOf v Is DateTime Then Return JetValues.DateToStore(DirectCast(v, DateTime))
            If TypeOf v Is DateTimeOffset Then Return JetValues.DateToStore(DirectCast(v, DateTimeOffset).DateTime)
            If TypeOf v Is Decimal Then Return CDbl(DirectCast(v, Decimal))
            If TypeOf v Is Single Then Return CDbl(DirectCast(v, Single))
            If TypeOf v Is Char Then Return v.ToString()
            If TypeOf v Is Guid Then Return DirectCast(v, Guid).ToString("B").ToUpperInvariant()
            If TypeOf v Is [Enum] Then Return Convert.ToInt64(v, JetValues.Inv)
            Return v
        End Function

    End Class

End Namespace
