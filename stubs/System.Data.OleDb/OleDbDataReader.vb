' Stands in for the Jet 4.0 OLE DB provider (System.Data.OleDb) for tests on Linux, handing on to SQLite.
' This file: the rows of a query, read at once from SQLite and typed as Jet's provider types them:
'   INTEGER/LONG/COUNTER -> Integer, SHORT -> Short, BYTE -> Byte, TEXT(n)/MEMO -> String,
'   DATETIME -> Date, YESNO -> Boolean, DOUBLE -> Double, SINGLE -> Single, CURRENCY/DECIMAL -> Decimal,
'   binary -> Byte(), NULL -> DBNull. An expression without a declared type (COUNT, SUM, MAX, a subquery,
'   a constant) is typed by its values: whole numbers that fit -> Integer, other numbers -> Double,
'   stored dates -> Date, text -> String.
' Unnamed expressions are named Expr1000, Expr1001 ... as Jet names them.
Option Strict On
Option Explicit On

Imports System.Collections
Imports System.Data.Common
Imports Microsoft.Data.Sqlite

Namespace System.Data.OleDb

    Friend NotInheritable Class JetResult
        Public Names As String()
        Public Types As Type()
        Public Rows As New List(Of Object())
        Public RecordsAffected As Integer = -1

        Public ReadOnly Property FieldCount As Integer
            Get
                Return If(Names Is Nothing, 0, Names.Length)
            End Get
        End Property

        Public Shared Function Empty(affected As Integer) As JetResult
            Return New JetResult With {.Names = Array.Empty(Of String)(), .Types = Array.Empty(Of Type)(), .RecordsAffected = affected}
        End Function

        Public Shared Function Read(r As SqliteDataReader) As JetResult
            Dim res As New JetResult
            Dim n = r.FieldCount
            res.Names = New String(n - 1) {}
            res.Types = New Type(n - 1) {}
            Dim decl(n - 1) As String
            Dim exprNo = 1000
            For i = 0 To n - 1
                Dim name = r.GetName(i)
                If IsExpressionName(name) Then
                    name = "Expr" & exprNo.ToString(JetValues.Inv)
                    exprNo += 1
                End If
                res.Names(i) = name
                Try
                    decl(i) = r.GetDataTypeName(i).ToUpperInvariant()
                Catch ex As Exception
                    decl(i) = ""
                End Try
            Next
            Dim raw As New List(Of Object())
            While r.Read()
                Dim vals(n - 1) As Object
                For i = 0 To n - 1
                    vals(i) = If(r.IsDBNull(i), DBNull.Value, r.GetValue(i))
                Next
                raw.Add(vals)
            End While
            res.RecordsAffected = -1

            For i = 0 To n - 1
                res.Types(i) = ColumnType(decl(i), raw, i)
            Next
            For Each vals In raw
                Dim row(n - 1) As Object
                For i = 0 To n - 1
                    row(i) = ConvertValue(vals(i), res.Types(i), res.Names(i))
                Next
                res.Rows.Add(row)
            Next
            Return res
        End Function

        Private Shared Function IsExpressionName(name As String) As Boolean
            If String.IsNullOrEmpty(name) Then Return True
            If Char.IsDigit(name(0)) Then Return True
            If name.Equals("NULL", StringComparison.OrdinalIgnoreCase) Then Return True
            Return name.IndexOfAny("()'+-*/=<>,|""%&".ToCharArray()) >= 0
        End Function

        ''' <summary>The Jet type of a column: from the declared type when SQLite has one, else from the values.</summary>
        Private Shared Function ColumnType(decl As String, raw As List(Of Object()), i As Integer) As Type
            Select Case decl
                Case "SMALLINT" : Return GetType(Short)
                Case "TINYINT" : Return GetType(Byte)
                Case "COUNTER" : Return GetType(Integer)
                Case "YESNO" : Return GetType(Boolean)
                Case "DATETIME" : Return GetType(DateTime)
                Case "VARCHAR", "LONGTEXT" : Return GetType(String)
                Case "DOUBLE" : Return GetType(Double)
                Case "FLOAT4" : Return GetType(Single)
                Case "CURRENCY", "DECIMAL" : Return GetType(Decimal)
                Case "LONGBINARY" : Return GetType(Byte())
                Case "GUID" : Return GetType(Guid)
            End Select
            ' "INTEGER" (declared or not), "REAL", "TEXT", "BLOB" or nothing: look at the values
            Dim anyValue = False, allInt = True, allNum = True, allDate = True, allText = True, allBlob = True
            For Each vals In raw
                Dim v = vals(i)
                If TypeOf v Is DBNull Then Continue For
                anyValue = True
                If TypeOf v Is Long Then
                    Dim l = DirectCast(v, Long)
                    If l < Integer.MinValue OrElse l > Integer.MaxValue Then allInt = False
                    allDate = False : allText = False : allBlob = False
                ElseIf TypeOf v Is Double Then
                    allInt = False : allDate = False : allText = False : allBlob = False
                ElseIf TypeOf v Is String Then
                    allInt = False : allNum = False : allBlob = False
                    If Not JetValues.IsStoredDate(DirectCast(v, String)) Then allDate = False
                Else
                    allInt = False : allNum = False : allDate = False : allText = False
                End If
            Next
            If Not anyValue Then
                Select Case decl
                    Case "INTEGER" : Return GetType(Integer)
                    Case "REAL" : Return GetType(Double)
                    Case Else : Return GetType(String)
                End Select
            End If
            If allInt Then Return GetType(Integer)
            If allNum Then Return GetType(Double)
            If allDate Then Return GetType(DateTime)
            If allBlob Then Return GetType(Byte())
            Return GetType(String)
        End Function

        Private Shared Function ConvertValue(v As Object, t As Type, name As String) As Object
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
            Try
                If t Is GetType(String) Then Return JetValues.ToJetString(v)
                If t Is GetType(Integer) Then
                    If TypeOf v Is Long Then Return CInt(DirectCast(v, Long))
                    Return Convert.ToInt32(v, JetValues.Inv)
                End If
                If t Is GetType(Short) Then Return Convert.ToInt16(v, JetValues.Inv)
                If t Is GetType(Byte) Then Return Convert.ToByte(v, JetValues.Inv)
                If t Is GetType(Double) Then Return Convert.ToDouble(v, JetValues.Inv)
                If t Is GetType(Single) Then Return Convert.ToSingle(v, JetValues.Inv)
                If t Is GetType(Decimal) Then Return Convert.ToDecimal(v, JetValues.Inv)
                If t Is GetType(Boolean) Then
                    Dim n As Object = Nothing
                    If JetValues.TryGetNumber(v, n) Then Return Convert.ToDouble(n, JetValues.Inv) <> 0
                    Return Boolean.Parse(Convert.ToString(v, JetValues.Inv))
                End If
                If t Is GetType(DateTime) Then
                    Dim d As DateTime
                    If JetValues.TryGetDate(v, d) Then Return d
                    Throw New FormatException("not a date: " & Convert.ToString(v, JetValues.Inv))
                End If
                If t Is GetType(Guid) Then
                    If TypeOf v Is Byte() Then Return New Guid(DirectCast(v, Byte()))
                    Return Guid.Parse(Convert.ToString(v, JetValues.Inv))
                End If
                If t Is GetType(Byte()) Then
                    If TypeOf v Is Byte() Then Return v
                    Return Text.Encoding.Unicode.GetBytes(Convert.ToString(v, JetValues.Inv))
                End If
            Catch ex As Exception When Not TypeOf ex Is OleDbException
                Throw JetErrors.Make("Data type mismatch in column '" & name & "': " & ex.Message, JetErrors.E_FAIL, ex)
            End Try
            Return v
        End Function
    End Class

    Public NotInheritable Class OleDbDataReader
        Inherits DbDataReader

        Private ReadOnly _result As JetResult
        Private ReadOnly _closeConnection As OleDbConnection
        Private _row As Integer = -1
        Private _closed As Boolean

        Friend Sub New(result As JetResult, closeConnection As OleDbConnection)
            _result = result
            _closeConnection = closeConnection
        End Sub

        Private Sub CheckOpen()
            If _closed Then Throw New InvalidOperationException("Invalid attempt to call a method when reader is closed.")
        End Sub

        Private ReadOnly Property CurrentRow As Object()
            Get
                CheckOpen()
                If _row < 0 OrElse _row >= _result.Rows.Count Then
                    Throw New InvalidOperationException("No data exists for the row/column.")
                End If
                Return _result.Rows(_row)
            End Get
        End Property

        Public Overrides Function Read() As Boolean
            CheckOpen()
            If _row < _result.Rows.Count Then _row += 1
            Return _row < _result.Rows.Count
        End Function

        Public Overrides Function NextResult() As Boolean
            CheckOpen()
            _row = _result.Rows.Count
            Return False
        End Function

        Public Overrides Sub Close()
            If _closed Then Return
            _closed = True
            If _closeConnection IsNot Nothing Then _closeConnection.Close()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return _closed
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                CheckOpen()
                Return _result.Rows.Count > 0
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                CheckOpen()
                Return _result.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return _result.RecordsAffected
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Function GetName(ordinal As Integer) As String
            CheckOpen()
            CheckOrdinal(ordinal)
            Return _result.Names(ordinal)
        End Function

        Public Overrides Function GetOrdinal(name As String) As Integer
            CheckOpen()
            For i = 0 To _result.FieldCount - 1
                If String.Equals(_result.Names(i), name, StringComparison.Ordinal) Then Return i
            Next
            For i = 0 To _result.FieldCount - 1
                If String.Equals(_result.Names(i), name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Throw New IndexOutOfRangeException(name)
        End Function

        Private Sub CheckOrdinal(ordinal As Integer)
            If ordinal < 0 OrElse ordinal >= _result.FieldCount Then Throw New IndexOutOfRangeException("Index was outside the bounds of the array.")
        End Sub

        ''' <summary>
        ''' A column without a declared type gets its type from the rows that were read. The same
        ''' expression can therefore report Integer for one result and Double or String for another.
        ''' The real provider's column type comes from the command's metadata, not from the data.
        ''' </summary>
        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            CheckOpen()
            CheckOrdinal(ordinal)
            Return _result.Types(ordinal)
        End Function

        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Dim t = GetFieldType(ordinal)
            ' The name here comes only from the .NET type. A DECIMAL column therefore reports
            ' DBTYPE_CY, and a MEMO or binary column reports the same name as a short one. The
            ' real reader names each column's provider type, for example DBTYPE_NUMERIC or
            ' DBTYPE_WLONGVARCHAR.
            Select Case True
                Case t Is GetType(Integer) : Return "DBTYPE_I4"
                Case t Is GetType(Short) : Return "DBTYPE_I2"
                Case t Is GetType(Byte) : Return "DBTYPE_UI1"
                Case t Is GetType(Boolean) : Return "DBTYPE_BOOL"
                Case t Is GetType(DateTime) : Return "DBTYPE_DATE"
                Case t Is GetType(Double) : Return "DBTYPE_R8"
                Case t Is GetType(Single) : Return "DBTYPE_R4"
                Case t Is GetType(Decimal) : Return "DBTYPE_CY"
                Case t Is GetType(Guid) : Return "DBTYPE_GUID"
                Case t Is GetType(Byte()) : Return "DBTYPE_BINARY"
                Case Else : Return "DBTYPE_WVARCHAR"
            End Select
        End Function

        Public Overrides Function GetValue(ordinal As Integer) As Object
            Dim row = CurrentRow
            CheckOrdinal(ordinal)
            Return row(ordinal)
        End Function

        Public Overrides Function GetValues(values As Object()) As Integer
            Dim row = CurrentRow
            Dim n = Math.Min(values.Length, row.Length)
            Array.Copy(row, values, n)
            Return n
        End Function

        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return TypeOf GetValue(ordinal) Is DBNull
        End Function

        ' Typed getters cast strictly, as the OLE DB provider does.
        Private Function Typed(Of T)(ordinal As Integer) As T
            Dim v = GetValue(ordinal)
            If TypeOf v Is DBNull Then Throw New InvalidCastException("Specified cast is not valid.")
            If TypeOf v Is T Then Return DirectCast(v, T)
            Throw New InvalidCastException("Specified cast is not valid.")
        End Function

        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return Typed(Of Boolean)(ordinal)
        End Function

        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return Typed(Of Byte)(ordinal)
        End Function

        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return Typed(Of Short)(ordinal)
        End Function

        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return Typed(Of Integer)(ordinal)
        End Function

        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return Typed(Of Long)(ordinal)
        End Function

        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return Typed(Of Double)(ordinal)
        End Function

        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return Typed(Of Single)(ordinal)
        End Function

        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return Typed(Of Decimal)(ordinal)
        End Function

        Public Overrides Function GetDateTime(ordinal As Integer) As DateTime
            Return Typed(Of DateTime)(ordinal)
        End Function

        Public Overrides Function GetString(ordinal As Integer) As String
            Return Typed(Of String)(ordinal)
        End Function

        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return Typed(Of Guid)(ordinal)
        End Function

        Public Overrides Function GetChar(ordinal As Integer) As Char
            Throw New NotSupportedException("GetChar is not supported.")
        End Function

        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer As Byte(), bufferOffset As Integer, length As Integer) As Long
            Dim b = Typed(Of Byte())(ordinal)
            If buffer Is Nothing Then Return b.Length
            Dim n = CInt(Math.Max(0, Math.Min(length, b.Length - dataOffset)))
            Array.Copy(b, dataOffset, buffer, bufferOffset, n)
            Return n
        End Function

        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer As Char(), bufferOffset As Integer, length As Integer) As Long
            Dim s = Typed(Of String)(ordinal)
            If buffer Is Nothing Then Return s.Length
            Dim n = CInt(Math.Max(0, Math.Min(length, s.Length - dataOffset)))
            s.CopyTo(CInt(dataOffset), buffer, bufferOffset, n)
            Return n
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

        Public Overrides Function GetSchemaTable() As DataTable
            CheckOpen()
            Dim t As New DataTable("SchemaTable")
            t.Columns.Add("ColumnName", GetType(String))
            t.Columns.Add("ColumnOrdinal", GetType(Integer))
            t.Columns.Add("ColumnSize", GetType(Integer))
            t.Columns.Add("NumericPrecision", GetType(Short))
            t.Columns.Add("NumericScale", GetType(Short))
            t.Columns.Add("DataType", GetType(Type))
            t.Columns.Add("ProviderType", GetType(Integer))
            t.Columns.Add("IsLong", GetType(Boolean))
            t.Columns.Add("AllowDBNull", GetType(Boolean))
            t.Columns.Add("IsReadOnly", GetType(Boolean))
            t.Columns.Add("IsRowVersion", GetType(Boolean))
            t.Columns.Add("IsUnique", GetType(Boolean))
            t.Columns.Add("IsKey", GetType(Boolean))
            t.Columns.Add("IsAutoIncrement", GetType(Boolean))
            t.Columns.Add("BaseSchemaName", GetType(String))
            t.Columns.Add("BaseCatalogName", GetType(String))
            t.Columns.Add("BaseTableName", GetType(String))
            t.Columns.Add("BaseColumnName", GetType(String))
            For i = 0 To _result.FieldCount - 1
                ' Every row gets fixed values: size -1, provider type 0, nulls allowed, and false
                ' for long, key, unique and auto-increment, even for a MEMO or COUNTER column. No
                ' base table is given either. The real schema table fills these from the provider
                ' for each column.
                t.Rows.Add(_result.Names(i), i, -1, DBNull.Value, DBNull.Value, _result.Types(i), 0,
                           False, True, False, False, False, False, False, DBNull.Value, DBNull.Value, DBNull.Value, _result.Names(i))
            Next
            Return t
        End Function

    End Class

End Namespace
