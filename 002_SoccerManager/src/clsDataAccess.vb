' Runs SQL against an Access database through OleDb, with all instances sharing one Shared
' connection that each method opens on demand using the instance's connection string. ExecSQL
' either runs a non-query or fills a DataSet, ExecScalarSQL returns a single value as text, and
' ExecSQL_DR returns an open reader. Every failure is rethrown as "Class.Method->message", with
' the original exception kept as InnerException. CloseConnection discards the shared connection
' for every instance, and the next call reopens it.
Imports System.Data.OleDb
Imports System.Reflection

Public Class clsDataAccess

    ''' <summary>
    ''' Because this is Shared, the connection string is applied only while the connection is not
    ''' open, so a new ConnString takes effect only after CloseConnection.
    ''' </summary>
    Private Shared cn As OleDbConnection = Nothing

    Public Sub New()
        Try
            Dim util As New clsUtilityLib
            ' The Jet 4.0 provider opens SoccerLineups.mdb from the folder that ImageStore
            ' returns.
            sConnString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & util.ImageStore() & "\SoccerLineups.mdb;"

            ' open the connection to the database
            If cn Is Nothing Then cn = New OleDbConnection
            If cn.State <> ConnectionState.Open Then
                cn.ConnectionString = sConnString
                cn.Open()
            End If

        Catch ex As Exception
            ' Inside a constructor GetCurrentMethod.Name is ".ctor", so the message reads
            ' "clsDataAccess..ctor->...".
            Throw New Exception(MethodBase.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodBase.GetCurrentMethod.Name & "->" & _
                    ex.Message, ex)
        End Try
    End Sub

    Public Sub New(ByVal ConnString As String)
        Try
            ' This only stores the string; the connection opens on the first query.
            sConnString = ConnString

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodBase.GetCurrentMethod.Name & "->" & _
                    ex.Message, ex)
        End Try
    End Sub

    Public Sub ExecSQL(ByVal sSQL_Cmd As String, _
                      Optional ByRef iReturnVal As Integer = 0, _
                      Optional ByRef dsResults As DataSet = Nothing)

        Try
            ' open the connection to the database
            If cn Is Nothing Then cn = New OleDbConnection
            If cn.State <> ConnectionState.Open Then
                cn.ConnectionString = sConnString
                cn.Open()
            End If

            Dim cm As New OleDbCommand(sSQL_Cmd, cn)
            cm.Connection = cn

            'use non-query/execute stmt for Delete, Insert, or Update command
            If dsResults Is Nothing Then
                ' With no DataSet passed, iReturnVal receives the rows affected, for example 3 for
                ' an UPDATE that touches three rows.
                iReturnVal = cm.ExecuteNonQuery()

                'use Select statement, with a query statment, that will return values
                'that will be copied into the dataset
            Else
                ' A DataSet passed by the caller only selects this branch and is replaced by a
                ' fresh one; Fill returns the count of rows added.
                dsResults = New DataSet
                Dim da As OleDbDataAdapter = New OleDbDataAdapter()

                da.SelectCommand = cm
                iReturnVal = da.Fill(dsResults)
            End If


        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodBase.GetCurrentMethod.Name & "->" & _
                    ex.Message, ex)
        End Try

    End Sub
    Public Sub ExecScalarSQL(ByVal sSQL_Cmd As String, _
               ByRef sRetVal As String)

        Try
            ' open the connection to the database
            If cn Is Nothing Then cn = New OleDbConnection
            If cn.State <> ConnectionState.Open Then
                cn.ConnectionString = sConnString
                cn.Open()
            End If

            Dim cm As New OleDbCommand(sSQL_Cmd, cn)

            ' ExecuteScalar gives the first column of the first row, or Nothing when no rows
            ' return; Nothing.ToString throws, and the inner catch turns that into "".
            Dim myval As Object = cm.ExecuteScalar
            Try
                sRetVal = myval.ToString
            Catch ex As Exception
                'null reference
                sRetVal = ""
            End Try

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodBase.GetCurrentMethod.Name & "->" & _
                    ex.Message, ex)
        End Try

    End Sub

    Public Function ExecSQL_DR(ByVal sSql_Cmd As String) As OleDbDataReader
        Try
            ' open the connection to the database
            If cn Is Nothing Then cn = New OleDbConnection
            If cn.State <> ConnectionState.Open Then
                cn.ConnectionString = sConnString
                cn.Open()
            End If

            Dim cm As New OleDbCommand(sSql_Cmd, cn)
            cm.Connection = cn

            Dim dr As OleDbDataReader

            ' The reader stays bound to the shared connection, and the caller must close it.
            dr = cm.ExecuteReader

            Return dr

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod.DeclaringType.Name & "." & _
                    MethodBase.GetCurrentMethod.Name & "->" & _
                    ex.Message, ex)
        End Try

    End Function

    Public Sub CloseConnection()

        'close the connection
        Try
            If cn IsNot Nothing Then
                cn.Close()
                ' Setting this to Nothing makes the next call build a new connection object.
                cn = Nothing
            End If
        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod.DeclaringType.Name & "." & _
                                  MethodBase.GetCurrentMethod.Name & "->" & _
                                  ex.Message, ex)
        End Try

    End Sub

    Public Property ConnString() As String
        Get
            Try
                Return sConnString
            Catch ex As Exception
                Throw New Exception("ConnString.Get -> " & ex.Message, ex)
            End Try
        End Get
        Set(ByVal value As String)
            Try
                sConnString = value
            Catch ex As Exception
                Throw New Exception("ConnString.Set -> " & ex.Message, ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' This is empty until a constructor or ConnString sets it, and it is read each time the
    ''' connection must be opened.
    ''' </summary>
    Private sConnString As String = ""
End Class
