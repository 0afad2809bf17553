' Stands in for the Jet 4.0 OLE DB provider (System.Data.OleDb) for tests on Linux, handing on to SQLite.
' This file: turns one Jet SQL statement into the SQLite statements that do the same.
'   DML: True/False -> -1/0; Now / Now() / Date() and Format(), IIf(), Left() ... -> jet_* functions;
'        a + b -> jet_add(a, b) (joins text, adds numbers); a & b -> jet_concat(a, b); a / b is always
'        floating; Mod -> %; "text" -> 'text'; #date# -> 'yyyy-MM-dd HH:mm:ss'; a SELECT-list alias used in a
'        later item of the same list is replaced by its expression (Jet allows that, SQLite does not);
'        text compared with a number literal is compared as a number (Format(d,'yyyy') = 2026);
'        ? and @name markers -> @p1, @p2 ... in order.
'   DDL: CREATE TABLE / ALTER TABLE / CREATE INDEX / DROP with Jet's types (COUNTER, TEXT(n), MEMO, YESNO,
'        DATETIME, LONG ...) -> SQLite columns whose declared type tells the reader the Jet type.
Option Strict On
Option Explicit On

Imports System.Text

Namespace System.Data.OleDb

    ''' <summary>
    ''' Translate sends CREATE, ALTER and DROP down the DDL path; SELECT, INSERT, UPDATE, DELETE or
    ''' a leading group go down the expression path. That path numbers parameters, substitutes
    ''' SELECT-list aliases, maps Jet words with Process, and rewrites each run between delimiters
    ''' in Restructure. The outcome lands in a JetTranslation holding the SQLite statements, the
    ''' parameter count, the query and DDL flags, and the tables whose helper triggers need
    ''' rebuilding.
    ''' </summary>
    Friend NotInheritable Class JetTranslation
        Public ReadOnly Statements As New List(Of String)
        Public ParamCount As Integer
        Public IsQuery As Boolean
        Public IsDdl As Boolean
        ''' <summary>Tables whose helper triggers must be rebuilt after the statements ran.</summary>
        Public ReadOnly TriggerTables As New List(Of String)
    End Class

    Friend Enum JetType
        Counter
        [Long]
        [Short]
        [Byte]
        Bool
        DateTime
        Text
        Memo
        [Double]
        [Single]
        Currency
        [Decimal]
        Binary
        Guid
    End Enum

    Friend NotInheritable Class JetColumnDef
        Public Name As String
        Public Type As JetType
        Public Size As Integer = 255
        Public Precision As Integer = 18
        Public Scale As Integer = 0
        Public NotNull As Boolean
        Public ColumnPk As Boolean
        Public Unique As Boolean
    End Class

    Friend NotInheritable Class JetTranslator

        Private Shared ReadOnly Keywords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "SELECT", "DISTINCT", "DISTINCTROW", "ALL", "TOP", "PERCENT", "FROM", "WHERE", "AND", "OR", "NOT",
            "XOR", "EQV", "IMP", "AS", "ON", "BY", "ORDER", "GROUP", "HAVING", "IN", "IS", "LIKE", "BETWEEN",
            "UNION", "ASC", "DESC", "SET", "VALUES", "INTO", "INSERT", "UPDATE", "DELETE", "JOIN", "INNER",
            "LEFT", "RIGHT", "OUTER", "CASE", "WHEN", "THEN", "ELSE", "END", "EXISTS", "ESCAPE", "LIMIT",
            "OFFSET", "CROSS", "NATURAL", "USING", "WITH", "PIVOT", "TRANSFORM"}

        Private Shared ReadOnly Comparisons As New HashSet(Of String) From {"=", "<>", "!=", "<", ">", "<=", ">="}

        Private ReadOnly _columnNames As Func(Of HashSet(Of String))

        ''' <param name="columnNames">every column name of every table (for the alias rule)</param>
        Public Sub New(columnNames As Func(Of HashSet(Of String)))
            _columnNames = columnNames
        End Sub

        Public Function Translate(sql As String) As JetTranslation
            If sql Is Nothing OrElse sql.Trim().Length = 0 Then
                Throw JetErrors.Make("Command text was not set for the command object.", JetErrors.E_FAIL)
            End If
            Dim items = SqlText.Parse(sql)
            Dim res As New JetTranslation
            If items.Count = 0 Then Throw InvalidStatement()
            Dim first = items(0)
            If first.IsWord("CREATE") OrElse first.IsWord("ALTER") OrElse first.IsWord("DROP") Then
                res.IsDdl = True
                TranslateDdl(items, res)
                Return res
            End If
            If Not (first.IsWord("SELECT") OrElse first.IsWord("INSERT") OrElse first.IsWord("UPDATE") OrElse
                    first.IsWord("DELETE") OrElse first.Kind = SqlKind.Group) Then
                ' Statements that open with TRANSFORM or a PARAMETERS declaration, both of which
                ' Jet runs, are refused here.
                Throw InvalidStatement()
            End If
            res.IsQuery = first.IsWord("SELECT") OrElse first.Kind = SqlKind.Group
            Dim counter = 0
            NumberParams(items, counter)
            res.ParamCount = counter
            SubstituteAliases(items)
            items = Process(items)
            res.Statements.Add(SqlText.Write(items))
            Return res
        End Function

        Private Shared Function InvalidStatement() As OleDbException
            Return JetErrors.Make("Invalid SQL statement; expected 'DELETE', 'INSERT', 'PROCEDURE', 'SELECT', or 'UPDATE'.")
        End Function

        Private Shared Function FieldSyntax() As OleDbException
            Return JetErrors.Make("Syntax error in field definition.")
        End Function

        ' ------------------------------------------------------------------ parameters

        Private Shared Sub NumberParams(items As List(Of SqlItem), ByRef counter As Integer)
            For Each it In items
                If it.Kind = SqlKind.Param Then
                    counter += 1
                    it.Text = "@p" & counter.ToString(JetValues.Inv)
                ElseIf it.Kind = SqlKind.Group Then
                    NumberParams(it.Children, counter)
                End If
            Next
        End Sub

        ' ------------------------------------------------------------------ SELECT-list aliases

        Private Sub SubstituteAliases(list As List(Of SqlItem))
            For Each it In list
                If it.Kind = SqlKind.Group Then SubstituteAliases(it.Children)
            Next
            For idx = 0 To list.Count - 1
                If list(idx).IsWord("SELECT") Then SubstituteInSelect(list, idx)
            Next
        End Sub

        Private Sub SubstituteInSelect(list As List(Of SqlItem), selIdx As Integer)
            Dim start = selIdx + 1
            While start < list.Count AndAlso (list(start).IsWord("DISTINCT") OrElse list(start).IsWord("DISTINCTROW") OrElse list(start).IsWord("ALL"))
                start += 1
            End While
            If start < list.Count AndAlso list(start).IsWord("TOP") Then
                start += 2
                If start < list.Count AndAlso list(start).IsWord("PERCENT") Then start += 1
            End If
            Dim stopAt = list.Count
            For k = start To list.Count - 1
                Dim it = list(k)
                If it.IsWord("FROM") OrElse it.IsWord("UNION") OrElse it.IsWord("ORDER") OrElse it.IsWord("WHERE") OrElse
                   it.IsWord("GROUP") OrElse it.IsWord("HAVING") OrElse it.IsWord("INTO") Then
                    stopAt = k
                    Exit For
                End If
            Next
            If stopAt <= start Then Return
            Dim selItems = SqlText.SplitCommas(list.GetRange(start, stopAt - start))
            If selItems.Count < 2 Then Return

            Dim aliases As New Dictionary(Of String, List(Of SqlItem))(StringComparer.OrdinalIgnoreCase)
            Dim realColumns As HashSet(Of String) = Nothing
            For Each si In selItems
                Dim n = si.Count
                Dim hasAlias = n >= 3 AndAlso si(n - 2).IsWord("AS") AndAlso si(n - 1).Kind = SqlKind.Word
                Dim exprEnd = If(hasAlias, n - 2, n)
                If aliases.Count > 0 Then ReplaceAliasRefs(si, exprEnd, aliases)
                If hasAlias Then
                    If realColumns Is Nothing Then realColumns = _columnNames()
                    Dim aliasName = si(n - 1).Name
                    If Not realColumns.Contains(aliasName) Then aliases(aliasName) = si.GetRange(0, exprEnd)
                End If
            Next
        End Sub

        Private Shared Sub ReplaceAliasRefs(items As List(Of SqlItem), count As Integer, aliases As Dictionary(Of String, List(Of SqlItem)))
            For k = 0 To count - 1
                Dim it = items(k)
                If it.Kind = SqlKind.Group Then
                    ReplaceAliasRefs(it.Children, it.Children.Count, aliases)
                    Continue For
                End If
                If Not it.IsBareWord Then Continue For
                Dim expr As List(Of SqlItem) = Nothing
                If Not aliases.TryGetValue(it.Text, expr) Then Continue For
                If k + 1 < items.Count AndAlso items(k + 1).Kind = SqlKind.Group Then Continue For ' a function call
                If k > 0 AndAlso items(k - 1).IsWord("AS") Then Continue For
                ' the item itself becomes "(expression)"
                it.Kind = SqlKind.Group
                it.Text = "()"
                it.Children = SqlItem.CloneList(expr)
            Next
        End Sub

        ' ------------------------------------------------------------------ expressions

        Private Function Process(list As List(Of SqlItem)) As List(Of SqlItem)
            Dim mapped = MapTokens(list)
            For Each it In mapped
                If it.Kind = SqlKind.Group Then it.Children = Process(it.Children)
            Next
            Return Restructure(mapped)
        End Function

        Private Shared Function MapTokens(list As List(Of SqlItem)) As List(Of SqlItem)
            Dim res As New List(Of SqlItem)
            For i = 0 To list.Count - 1
                Dim it = list(i)
                Dim nxt = If(i + 1 < list.Count, list(i + 1), Nothing)
                If it.IsBareWord Then
                    Dim u = it.Text.ToUpperInvariant()
                    Dim fname As String = Nothing
                    If u = "TRUE" Then
                        res.Add(New SqlItem(SqlKind.Number, "-1"))
                        Continue For
                    ElseIf u = "FALSE" Then
                        res.Add(New SqlItem(SqlKind.Number, "0"))
                        Continue For
                    ElseIf nxt IsNot Nothing AndAlso nxt.Kind = SqlKind.Group AndAlso JetFunctions.FunctionMap.TryGetValue(u, fname) Then
                        res.Add(New SqlItem(SqlKind.Word, fname))
                        Continue For
                    ElseIf u = "NOW" Then
                        res.Add(New SqlItem(SqlKind.Word, "jet_now"))
                        res.Add(SqlItem.NewGroup(New List(Of SqlItem)))
                        Continue For
                    ElseIf u = "MOD" Then
                        res.Add(New SqlItem(SqlKind.Op, "%"))
                        Continue For
                    End If
                End If
                res.Add(it)
            Next
            Return res
        End Function

        Private Shared Function IsDelimiter(it As SqlItem) As Boolean
            If it.Kind = SqlKind.Op Then Return it.Text = "," OrElse it.Text = ";" OrElse Comparisons.Contains(it.Text)
            If it.IsBareWord Then Return Keywords.Contains(it.Text)
            Return False
        End Function

        Private Shared Function Restructure(list As List(Of SqlItem)) As List(Of SqlItem)
            ' segments: a delimiter (SqlItem) or a run of operand/operator items (List)
            Dim segs As New List(Of Object)
            Dim cur As List(Of SqlItem) = Nothing
            For Each it In list
                If IsDelimiter(it) Then
                    If cur IsNot Nothing Then segs.Add(cur) : cur = Nothing
                    segs.Add(it)
                Else
                    If cur Is Nothing Then cur = New List(Of SqlItem)
                    cur.Add(it)
                End If
            Next
            If cur IsNot Nothing Then segs.Add(cur)

            For j = 0 To segs.Count - 1
                Dim run = TryCast(segs(j), List(Of SqlItem))
                If run IsNot Nothing Then segs(j) = RewriteRun(run)
            Next

            ' text compared with a number literal: compare as numbers, as Jet does
            For j = 1 To segs.Count - 2
                Dim op = TryCast(segs(j), SqlItem)
                If op Is Nothing OrElse op.Kind <> SqlKind.Op OrElse Not Comparisons.Contains(op.Text) Then Continue For
                Dim left = TryCast(segs(j - 1), List(Of SqlItem))
                Dim right = TryCast(segs(j + 1), List(Of SqlItem))
                If left Is Nothing OrElse right Is Nothing Then Continue For
                If IsNumberLiteral(left) AndAlso NeedsCompareWrap(right) Then
                    segs(j + 1) = CallOf("jet_cmpval", right)
                ElseIf IsNumberLiteral(right) AndAlso NeedsCompareWrap(left) Then
                    segs(j - 1) = CallOf("jet_cmpval", left)
                End If
            Next

            Dim res As New List(Of SqlItem)
            For Each s In segs
                Dim run = TryCast(s, List(Of SqlItem))
                If run IsNot Nothing Then res.AddRange(run) Else res.Add(DirectCast(s, SqlItem))
            Next
            Return res
        End Function

        Private Shared Function IsNumberLiteral(run As List(Of SqlItem)) As Boolean
            If run.Count = 1 Then Return run(0).Kind = SqlKind.Number
            Return run.Count = 2 AndAlso (run(0).IsOp("-") OrElse run(0).IsOp("+")) AndAlso run(1).Kind = SqlKind.Number
        End Function

        Private Shared Function NeedsCompareWrap(run As List(Of SqlItem)) As Boolean
            If run.Count = 1 AndAlso run(0).Kind <> SqlKind.Group Then Return False ' a column, literal or parameter
            If IsNumberLiteral(run) Then Return False
            Return True
        End Function

        Private Shared Function CallOf(fn As String, ParamArray args As List(Of SqlItem)()) As List(Of SqlItem)
            Dim inner As New List(Of SqlItem)
            For i = 0 To args.Length - 1
                If i > 0 Then inner.Add(New SqlItem(SqlKind.Op, ","))
                inner.AddRange(args(i))
            Next
            Return New List(Of SqlItem) From {New SqlItem(SqlKind.Word, fn), SqlItem.NewGroup(inner)}
        End Function

        Private Shared Function IsBinaryAt(run As List(Of SqlItem), k As Integer) As Boolean
            Return k > 0 AndAlso run(k - 1).IsOperand
        End Function

        Private Shared Function RewriteRun(run As List(Of SqlItem)) As List(Of SqlItem)
            ' Jet's "/" always divides as floating point
            Dim r As New List(Of SqlItem)
            For k = 0 To run.Count - 1
                If run(k).IsOp("/") AndAlso IsBinaryAt(run, k) Then
                    r.Add(New SqlItem(SqlKind.Op, "*"))
                    r.Add(New SqlItem(SqlKind.Number, "1.0"))
                End If
                r.Add(run(k))
            Next

            ' "&" binds looser than "+"
            Dim parts As New List(Of List(Of SqlItem))
            Dim cur As New List(Of SqlItem)
            For k = 0 To r.Count - 1
                If r(k).IsOp("&") AndAlso IsBinaryAt(r, k) Then
                    parts.Add(cur)
                    cur = New List(Of SqlItem)
                Else
                    cur.Add(r(k))
                End If
            Next
            parts.Add(cur)
            Dim acc = RewriteAdd(parts(0))
            For p = 1 To parts.Count - 1
                acc = CallOf("jet_concat", acc, RewriteAdd(parts(p)))
            Next
            Return acc
        End Function

        Private Shared Function RewriteAdd(r As List(Of SqlItem)) As List(Of SqlItem)
            Dim hasPlus = False
            For k = 0 To r.Count - 1
                If r(k).IsOp("+") AndAlso IsBinaryAt(r, k) Then hasPlus = True
            Next
            If Not hasPlus Then Return r
            Dim terms As New List(Of List(Of SqlItem))
            Dim ops As New List(Of String)
            Dim cur As New List(Of SqlItem)
            For k = 0 To r.Count - 1
                If (r(k).IsOp("+") OrElse r(k).IsOp("-")) AndAlso IsBinaryAt(r, k) Then
                    terms.Add(cur)
                    ops.Add(r(k).Text)
                    cur = New List(Of SqlItem)
                Else
                    cur.Add(r(k))
                End If
            Next
            terms.Add(cur)
            Dim acc = terms(0)
            For t = 1 To terms.Count - 1
                If ops(t - 1) = "+" Then
                    acc = CallOf("jet_add", acc, terms(t))
                Else
                    Dim l As New List(Of SqlItem)
                    If acc.Count = 1 Then l.AddRange(acc) Else l.Add(SqlItem.NewGroup(acc))
                    l.Add(New SqlItem(SqlKind.Op, "-"))
                    l.AddRange(terms(t))
                    acc = l
                End If
            Next
            Return acc
        End Function

        ' ------------------------------------------------------------------ DDL

        Private Sub TranslateDdl(items As List(Of SqlItem), res As JetTranslation)
            Dim first = items(0)
            If first.IsWord("CREATE") Then
                ' Only CREATE TABLE gets through, so CREATE INDEX, which Jet accepts, ends in this
                ' syntax error.
                If items.Count < 2 OrElse Not items(1).IsWord("TABLE") Then Throw JetErrors.Make("Syntax error in CREATE TABLE statement.")
                CreateTable(items, 2, res)
            ElseIf first.IsWord("ALTER") Then
                AlterTable(items, res)
            Else
                ' DROP TABLE t
                If items.Count = 3 AndAlso items(1).IsWord("TABLE") Then
                    res.Statements.Add("DROP TABLE " & SqlText.QuoteName(items(2).Name))
                Else
                    ' DROP INDEX name ON table, which Jet accepts, lands here too, as does every
                    ' DROP form other than DROP TABLE with a single name.
                    Throw JetErrors.Make("Syntax error in DROP TABLE or DROP INDEX.")
                End If
            End If
        End Sub

        Private Shared Function NamesOf(g As SqlItem) As List(Of String)
            If g Is Nothing OrElse g.Kind <> SqlKind.Group Then Throw JetErrors.Make("Syntax error in CONSTRAINT clause.")
            Dim res As New List(Of String)
            For Each part In SqlText.SplitCommas(g.Children)
                If part.Count = 0 OrElse part(0).Kind <> SqlKind.Word Then Throw JetErrors.Make("Syntax error in CONSTRAINT clause.")
                res.Add(part(0).Name)
            Next
            Return res
        End Function

        Private Shared Function JoinNames(names As IEnumerable(Of String)) As String
            Dim sb As New StringBuilder
            For Each n In names
                If sb.Length > 0 Then sb.Append(", ")
                sb.Append(SqlText.QuoteName(n))
            Next
            Return sb.ToString()
        End Function

        Private Sub CreateTable(items As List(Of SqlItem), idx As Integer, res As JetTranslation)
            If idx + 1 >= items.Count OrElse items(idx).Kind <> SqlKind.Word OrElse items(idx + 1).Kind <> SqlKind.Group OrElse idx + 2 <> items.Count Then
                Throw JetErrors.Make("Syntax error in CREATE TABLE statement.")
            End If
            Dim table = items(idx).Name
            Dim cols As New List(Of JetColumnDef)
            Dim tablePk As List(Of String) = Nothing
            Dim uniques As New List(Of List(Of String))
            For Each def In SqlText.SplitCommas(items(idx + 1).Children)
                If def.Count = 0 Then Throw FieldSyntax()
                Dim k = 0
                If def(0).IsWord("CONSTRAINT") Then k = 2
                If k >= def.Count Then Throw JetErrors.Make("Syntax error in CONSTRAINT clause.")
                If def(k).IsWord("PRIMARY") Then
                    If k + 2 >= def.Count OrElse Not def(k + 1).IsWord("KEY") Then Throw JetErrors.Make("Syntax error in CONSTRAINT clause.")
                    tablePk = NamesOf(def(k + 2))
                ElseIf def(k).IsWord("UNIQUE") Then
                    uniques.Add(NamesOf(If(k + 1 < def.Count, def(k + 1), Nothing)))
                ElseIf def(k).IsWord("FOREIGN") OrElse def(k).IsWord("CHECK") Then
                    ' relationships and table checks are not kept
                ElseIf k = 0 Then
                    cols.Add(ParseColumn(def))
                Else
                    Throw JetErrors.Make("Syntax error in CONSTRAINT clause.")
                End If
            Next
            If cols.Count = 0 Then Throw FieldSyntax()

            ' the COUNTER that is the key becomes SQLite's ascending row id
            Dim counterPk As JetColumnDef = Nothing
            For Each c In cols
                If c.Type <> JetType.Counter Then Continue For
                If tablePk IsNot Nothing AndAlso tablePk.Count = 1 AndAlso String.Equals(tablePk(0), c.Name, StringComparison.OrdinalIgnoreCase) Then
                    counterPk = c
                    tablePk = Nothing
                    Exit For
                End If
                If c.ColumnPk Then counterPk = c : Exit For
            Next
            If counterPk Is Nothing AndAlso tablePk Is Nothing AndAlso Not cols.Exists(Function(x) x.ColumnPk) Then
                counterPk = cols.Find(Function(x) x.Type = JetType.Counter)
            End If

            Dim parts As New List(Of String)
            For Each c In cols
                Dim inPk = tablePk IsNot Nothing AndAlso tablePk.Exists(Function(n) String.Equals(n, c.Name, StringComparison.OrdinalIgnoreCase))
                parts.Add(ColumnSql(c, c Is counterPk, inPk, False))
            Next
            If tablePk IsNot Nothing Then parts.Add("PRIMARY KEY (" & JoinNames(tablePk) & ")")
            For Each u In uniques
                parts.Add("UNIQUE (" & JoinNames(u) & ")")
            Next
            res.Statements.Add("CREATE TABLE " & SqlText.QuoteName(table) & " (" & String.Join(", ", parts) & ")")
            res.TriggerTables.Add(table)
        End Sub

        Private Function ParseColumn(def As List(Of SqlItem)) As JetColumnDef
            If def.Count < 2 OrElse def(0).Kind <> SqlKind.Word OrElse def(1).Kind <> SqlKind.Word Then Throw FieldSyntax()
            Dim c As New JetColumnDef With {.Name = def(0).Name}
            Dim typeName = def(1).Text.ToUpperInvariant()
            Dim k = 2
            Dim args As New List(Of Integer)
            If k < def.Count AndAlso def(k).Kind = SqlKind.Group Then
                For Each a In SqlText.SplitCommas(def(k).Children)
                    If a.Count <> 1 OrElse a(0).Kind <> SqlKind.Number Then Throw FieldSyntax()
                    args.Add(CInt(Double.Parse(a(0).Text, JetValues.Inv)))
                Next
                k += 1
            End If
            Select Case typeName
                Case "COUNTER", "AUTOINCREMENT", "IDENTITY" : c.Type = JetType.Counter
                Case "LONG", "INTEGER", "INT", "INTEGER4" : c.Type = JetType.Long
                Case "SHORT", "SMALLINT", "INTEGER2" : c.Type = JetType.Short
                Case "BYTE", "TINYINT", "INTEGER1" : c.Type = JetType.Byte
                Case "BIT", "YESNO", "LOGICAL", "LOGICAL1", "BOOLEAN" : c.Type = JetType.Bool
                Case "DATETIME", "DATE", "TIME", "TIMESTAMP" : c.Type = JetType.DateTime
                Case "MEMO", "LONGTEXT", "LONGCHAR", "NOTE" : c.Type = JetType.Memo
                Case "TEXT", "NTEXT", "CHAR", "CHARACTER", "VARCHAR", "ALPHANUMERIC", "STRING", "NCHAR", "NVARCHAR"
                    If args.Count > 0 Then
                        c.Type = JetType.Text
                        c.Size = args(0)
                        If c.Size < 1 OrElse c.Size > 255 Then Throw JetErrors.Make("Size of field '" & c.Name & "' is too long.")
                    ElseIf typeName = "TEXT" OrElse typeName = "NTEXT" Then
                        c.Type = JetType.Memo ' TEXT without a size is a Memo in Jet 4.0's ANSI-92 mode (OLE DB)
                    Else
                        c.Type = JetType.Text
                    End If
                Case "DOUBLE", "FLOAT", "FLOAT8", "IEEEDOUBLE", "NUMBER" : c.Type = JetType.Double
                Case "SINGLE", "REAL", "FLOAT4", "IEEESINGLE" : c.Type = JetType.Single
                Case "CURRENCY", "MONEY" : c.Type = JetType.Currency
                Case "DECIMAL", "NUMERIC", "DEC"
                    c.Type = JetType.Decimal
                    If args.Count > 0 Then c.Precision = args(0)
                    If args.Count > 1 Then c.Scale = args(1)
                Case "BINARY", "VARBINARY", "LONGBINARY", "OLEOBJECT", "GENERAL", "IMAGE" : c.Type = JetType.Binary
                Case "GUID", "UNIQUEIDENTIFIER" : c.Type = JetType.Guid
                Case Else
                    Throw FieldSyntax()
            End Select

            Dim constraintWords = {"NOT", "NULL", "PRIMARY", "UNIQUE", "CONSTRAINT", "WITH", "REFERENCES", "DEFAULT"}
            While k < def.Count
                Dim w = def(k)
                Dim nxt = If(k + 1 < def.Count, def(k + 1), Nothing)
                If w.IsWord("NOT") AndAlso nxt IsNot Nothing AndAlso nxt.IsWord("NULL") Then
                    c.NotNull = True
                    k += 2
                ElseIf w.IsWord("NULL") Then
                    k += 1
                ElseIf w.IsWord("PRIMARY") AndAlso nxt IsNot Nothing AndAlso nxt.IsWord("KEY") Then
                    c.ColumnPk = True
                    k += 2
                ElseIf w.IsWord("UNIQUE") Then
                    c.Unique = True
                    k += 1
                ElseIf w.IsWord("CONSTRAINT") Then
                    k += 2
                ElseIf w.IsWord("WITH") Then
                    k += 2 ' WITH COMPRESSION / WITH COMP
                ElseIf w.IsWord("REFERENCES") Then
                    k += 1
                    While k < def.Count AndAlso Not Array.Exists(constraintWords, Function(x) def(k).IsWord(x) AndAlso Not def(k).IsWord("REFERENCES"))
                        k += 1
                    End While
                Else
                    ' A DEFAULT clause ends here with a syntax error, whereas Jet 4.0 through OLE
                    ' DB accepts DEFAULT in a column definition.
                    Throw FieldSyntax()
                End If
            End While
            Return c
        End Function

        ''' <summary>One column as SQLite DDL. The declared type names are chosen so that the reader can tell
        ''' the Jet type back (VARCHAR = TEXT(n), LONGTEXT = MEMO, YESNO, DATETIME, SMALLINT ...).</summary>
        Private Shared Function ColumnSql(c As JetColumnDef, isCounterPk As Boolean, inTablePk As Boolean, forAlter As Boolean) As String
            Dim q = SqlText.QuoteName(c.Name)
            Dim sb As New StringBuilder(q)
            Select Case c.Type
                Case JetType.Counter : sb.Append(If(isCounterPk, " INTEGER PRIMARY KEY AUTOINCREMENT", " COUNTER"))
                Case JetType.Long : sb.Append(" INTEGER")
                Case JetType.Short : sb.Append(" SMALLINT")
                Case JetType.Byte : sb.Append(" TINYINT")
                Case JetType.Bool : sb.Append(" YESNO")
                Case JetType.DateTime : sb.Append(" DATETIME")
                Case JetType.Text : sb.Append(" VARCHAR(").Append(c.Size.ToString(JetValues.Inv)).Append(")")
                Case JetType.Memo : sb.Append(" LONGTEXT")
                Case JetType.Double : sb.Append(" DOUBLE")
                Case JetType.Single : sb.Append(" FLOAT4")
                Case JetType.Currency : sb.Append(" CURRENCY")
                Case JetType.Decimal : sb.Append(" DECIMAL(").Append(c.Precision.ToString(JetValues.Inv)).Append(",").Append(c.Scale.ToString(JetValues.Inv)).Append(")")
                Case JetType.Binary : sb.Append(" LONGBINARY")
                Case JetType.Guid : sb.Append(" GUID")
            End Select
            If Not isCounterPk Then
                Dim notNull = c.NotNull OrElse inTablePk OrElse c.ColumnPk
                ' When forAlter is set, NOT NULL, PRIMARY KEY and UNIQUE on the added column are
                ' dropped without any error, while Jet applies them to a column added by ALTER
                ' TABLE.
                If forAlter Then notNull = False ' SQLite cannot add it
                If notNull Then sb.Append(" NOT NULL")
                If c.ColumnPk AndAlso Not forAlter Then sb.Append(" PRIMARY KEY")
                If c.Unique AndAlso Not forAlter Then sb.Append(" UNIQUE")
            End If
            If c.Type = JetType.Text OrElse c.Type = JetType.Memo Then sb.Append(" COLLATE NOCASE")
            If c.Type = JetType.Bool Then
                sb.Append(" DEFAULT 0")
            End If
            Dim typeCheck = SqlText.QuoteName("jet_type_" & c.Name)
            Select Case c.Type
                Case JetType.Long, JetType.Counter
                    If Not isCounterPk Then
                        sb.Append(" CONSTRAINT ").Append(typeCheck).Append(" CHECK (").Append(q).Append(" IS NULL OR (typeof(").Append(q).Append(") = 'integer' AND ").Append(q).Append(" BETWEEN -2147483648 AND 2147483647))")
                    End If
                Case JetType.Short
                    sb.Append(" CONSTRAINT ").Append(typeCheck).Append(" CHECK (").Append(q).Append(" IS NULL OR (typeof(").Append(q).Append(") = 'integer' AND ").Append(q).Append(" BETWEEN -32768 AND 32767))")
                Case JetType.Byte
                    sb.Append(" CONSTRAINT ").Append(typeCheck).Append(" CHECK (").Append(q).Append(" IS NULL OR (typeof(").Append(q).Append(") = 'integer' AND ").Append(q).Append(" BETWEEN 0 AND 255))")
                Case JetType.Double, JetType.Single, JetType.Currency, JetType.Decimal
                    sb.Append(" CONSTRAINT ").Append(typeCheck).Append(" CHECK (").Append(q).Append(" IS NULL OR typeof(").Append(q).Append(") IN ('integer', 'real'))")
                Case JetType.Text
                    sb.Append(" CONSTRAINT ").Append(SqlText.QuoteName("jet_len_" & c.Name)).Append(" CHECK (").Append(q).Append(" IS NULL OR length(").Append(q).Append(") <= ").Append(c.Size.ToString(JetValues.Inv)).Append(")")
            End Select
            Return sb.ToString()
        End Function

        Private Sub AlterTable(items As List(Of SqlItem), res As JetTranslation)
            If items.Count < 5 OrElse Not items(1).IsWord("TABLE") OrElse items(2).Kind <> SqlKind.Word Then
                Throw JetErrors.Make("Syntax error in ALTER TABLE statement.")
            End If
            Dim table = items(2).Name
            Dim qt = SqlText.QuoteName(table)
            Dim action = items(3)
            Dim k = 4
            ' the helper triggers name columns: drop them first, rebuild them after
            res.Statements.Add("DROP TRIGGER IF EXISTS " & SqlText.QuoteName("jet_ins_" & table))
            res.Statements.Add("DROP TRIGGER IF EXISTS " & SqlText.QuoteName("jet_upd_" & table))
            res.TriggerTables.Add(table)
            If action.IsWord("ADD") Then
                If items(k).IsWord("COLUMN") Then k += 1
                If k >= items.Count Then Throw JetErrors.Make("Syntax error in ALTER TABLE statement.")
                For Each def In SqlText.SplitCommas(items.GetRange(k, items.Count - k))
                    res.Statements.Add("ALTER TABLE " & qt & " ADD COLUMN " & ColumnSql(ParseColumn(def), False, False, True))
                Next
            ElseIf action.IsWord("DROP") Then
                If items(k).IsWord("COLUMN") Then k += 1
                If k >= items.Count Then Throw JetErrors.Make("Syntax error in ALTER TABLE statement.")
                For Each part In SqlText.SplitCommas(items.GetRange(k, items.Count - k))
                    If part.Count <> 1 OrElse part(0).Kind <> SqlKind.Word Then Throw JetErrors.Make("Syntax error in ALTER TABLE statement.")
                    res.Statements.Add("ALTER TABLE " & qt & " DROP COLUMN " & SqlText.QuoteName(part(0).Name))
                Next
            Else
                ' ALTER COLUMN and ADD CONSTRAINT, both accepted by Jet, end in this error.
                Throw JetErrors.Make("ALTER TABLE ... " & action.Text & " is not done by this stand-in.")
            End If
        End Sub

    End Class

End Namespace
