' Stands in for the Jet 4.0 OLE DB provider (System.Data.OleDb) for tests on Linux, handing on to SQLite.
' This file: splits Jet SQL text into tokens and a tree of parenthesised groups, and writes it back out.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text

Namespace System.Data.OleDb

    Friend Enum SqlKind
        Word        ' identifier or keyword; may be qualified: a.b, [a].[b], a.*
        Number
        Str         ' a string literal, kept with its single quotes
        Op          ' + - * / \ = < > <= >= <> , ; & % and the like
        Param       ' ? or @name, numbered later
        Group       ' ( ... )
    End Enum

    Friend NotInheritable Class SqlItem
        Public Kind As SqlKind
        Public Text As String
        Public Children As List(Of SqlItem)

        Public Sub New(kind As SqlKind, text As String)
            Me.Kind = kind
            Me.Text = text
        End Sub

        Public Shared Function NewGroup(children As List(Of SqlItem)) As SqlItem
            Dim g As New SqlItem(SqlKind.Group, "()")
            g.Children = children
            Return g
        End Function

        Public Function IsWord(w As String) As Boolean
            Return Kind = SqlKind.Word AndAlso String.Equals(Text, w, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Function IsOp(o As String) As Boolean
            Return Kind = SqlKind.Op AndAlso Text = o
        End Function

        ''' <summary>A plain (unqualified, unbracketed) word.</summary>
        Public ReadOnly Property IsBareWord As Boolean
            Get
                Return Kind = SqlKind.Word AndAlso Text.IndexOf("."c) < 0 AndAlso Not Text.StartsWith("[", StringComparison.Ordinal)
            End Get
        End Property

        ''' <summary>The name without brackets: [My Col] gives My Col.</summary>
        Public ReadOnly Property Name As String
            Get
                If Text.Length >= 2 AndAlso Text.StartsWith("[", StringComparison.Ordinal) AndAlso Text.EndsWith("]", StringComparison.Ordinal) Then
                    Return Text.Substring(1, Text.Length - 2)
                End If
                Return Text
            End Get
        End Property

        Public ReadOnly Property IsOperand As Boolean
            Get
                Return Kind = SqlKind.Word OrElse Kind = SqlKind.Number OrElse Kind = SqlKind.Str OrElse
                       Kind = SqlKind.Param OrElse Kind = SqlKind.Group
            End Get
        End Property

        Public Function Clone() As SqlItem
            Dim c As New SqlItem(Kind, Text)
            If Children IsNot Nothing Then c.Children = CloneList(Children)
            Return c
        End Function

        Public Shared Function CloneList(items As IEnumerable(Of SqlItem)) As List(Of SqlItem)
            Dim l As New List(Of SqlItem)
            For Each i In items
                l.Add(i.Clone())
            Next
            Return l
        End Function

        Public Overrides Function ToString() As String
            If Kind = SqlKind.Group Then Return "(" & SqlText.Write(Children) & ")"
            Return Text
        End Function
    End Class

    Friend Module SqlText

        ''' <summary>Tokens of one statement, grouped by parentheses. Jet takes one statement: a single
        ''' trailing ";" is allowed, anything after it is an error as in Jet.</summary>
        Public Function Parse(sql As String) As List(Of SqlItem)
            Dim flat = Tokenize(sql)
            ' one statement only
            For i = 0 To flat.Count - 1
                If flat(i).IsOp(";") Then
                    If i < flat.Count - 1 Then
                        Throw JetErrors.Make("Characters found after end of SQL statement.")
                    End If
                    flat.RemoveAt(i)
                    Exit For
                End If
            Next
            Dim stack As New Stack(Of List(Of SqlItem))
            Dim cur As New List(Of SqlItem)
            For Each t In flat
                If t.IsOp("(") Then
                    stack.Push(cur)
                    cur = New List(Of SqlItem)
                ElseIf t.IsOp(")") Then
                    If stack.Count = 0 Then Throw JetErrors.Make("Syntax error (missing operator) in query expression: extra ')'.")
                    Dim g = SqlItem.NewGroup(cur)
                    cur = stack.Pop()
                    cur.Add(g)
                Else
                    cur.Add(t)
                End If
            Next
            If stack.Count <> 0 Then Throw JetErrors.Make("Syntax error in query expression: missing ')'.")
            Return cur
        End Function

        Public Function Write(items As IEnumerable(Of SqlItem)) As String
            Dim sb As New StringBuilder
            For Each it In items
                If sb.Length > 0 Then sb.Append(" "c)
                If it.Kind = SqlKind.Group Then
                    sb.Append("(").Append(Write(it.Children)).Append(")")
                Else
                    sb.Append(it.Text)
                End If
            Next
            Return sb.ToString()
        End Function

        Private Function IsIdentStart(c As Char) As Boolean
            Return Char.IsLetter(c) OrElse c = "_"c
        End Function

        Private Function IsIdentChar(c As Char) As Boolean
            Return Char.IsLetterOrDigit(c) OrElse c = "_"c
        End Function

        Public Function Tokenize(sql As String) As List(Of SqlItem)
            Dim res As New List(Of SqlItem)
            Dim n = sql.Length
            Dim i = 0
            While i < n
                Dim c = sql(i)
                If Char.IsWhiteSpace(c) Then
                    i += 1
                    Continue While
                End If

                If c = "'"c OrElse c = """"c Then
                    ' Jet takes both '...' and "..." as text; SQLite wants '...'.
                    Dim q = c
                    Dim sb As New StringBuilder
                    Dim j = i + 1
                    Dim closed = False
                    While j < n
                        If sql(j) = q Then
                            If j + 1 < n AndAlso sql(j + 1) = q Then
                                sb.Append(q)
                                j += 2
                                Continue While
                            End If
                            closed = True
                            Exit While
                        End If
                        sb.Append(sql(j))
                        j += 1
                    End While
                    If Not closed Then Throw JetErrors.Make("Syntax error in string in query expression '" & sql.Substring(i) & "'.")
                    res.Add(New SqlItem(SqlKind.Str, Quote(sb.ToString())))
                    i = j + 1
                    Continue While
                End If

                If c = "#"c Then
                    Dim j = sql.IndexOf("#"c, i + 1)
                    If j < 0 Then Throw JetErrors.Make("Syntax error in date in query expression '" & sql.Substring(i) & "'.")
                    Dim inner = sql.Substring(i + 1, j - i - 1)
                    Dim d As DateTime
                    If Not JetValues.TryParseDate(inner, d) Then
                        Throw JetErrors.Make("Syntax error in date in query expression '#" & inner & "#'.")
                    End If
                    res.Add(New SqlItem(SqlKind.Str, Quote(JetValues.DateToStore(d))))
                    i = j + 1
                    Continue While
                End If

                If c = "?"c Then
                    res.Add(New SqlItem(SqlKind.Param, "?"))
                    i += 1
                    Continue While
                End If

                If c = "@"c AndAlso i + 1 < n AndAlso IsIdentStart(sql(i + 1)) Then
                    Dim j = i + 1
                    While j < n AndAlso IsIdentChar(sql(j))
                        j += 1
                    End While
                    res.Add(New SqlItem(SqlKind.Param, sql.Substring(i, j - i)))
                    i = j
                    Continue While
                End If

                If IsIdentStart(c) OrElse c = "["c Then
                    Dim j = i
                    Do
                        If j < n AndAlso sql(j) = "["c Then
                            Dim k = sql.IndexOf("]"c, j + 1)
                            If k < 0 Then Throw JetErrors.Make("Invalid bracketing of name '" & sql.Substring(j) & "'.")
                            j = k + 1
                        ElseIf j < n AndAlso sql(j) = "*"c Then
                            j += 1
                            Exit Do
                        Else
                            While j < n AndAlso IsIdentChar(sql(j))
                                j += 1
                            End While
                        End If
                        ' a qualified name goes on after a dot
                        If j + 1 < n AndAlso sql(j) = "."c AndAlso (IsIdentStart(sql(j + 1)) OrElse sql(j + 1) = "["c OrElse sql(j + 1) = "*"c) Then
                            j += 1
                        Else
                            Exit Do
                        End If
                    Loop
                    res.Add(New SqlItem(SqlKind.Word, sql.Substring(i, j - i)))
                    i = j
                    Continue While
                End If

                If Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                    Dim j = i
                    While j < n AndAlso Char.IsDigit(sql(j))
                        j += 1
                    End While
                    If j < n AndAlso sql(j) = "."c Then
                        j += 1
                        While j < n AndAlso Char.IsDigit(sql(j))
                            j += 1
                        End While
                    End If
                    If j < n AndAlso (sql(j) = "e"c OrElse sql(j) = "E"c) Then
                        Dim k = j + 1
                        If k < n AndAlso (sql(k) = "+"c OrElse sql(k) = "-"c) Then k += 1
                        If k < n AndAlso Char.IsDigit(sql(k)) Then
                            j = k
                            While j < n AndAlso Char.IsDigit(sql(j))
                                j += 1
                            End While
                        End If
                    End If
                    res.Add(New SqlItem(SqlKind.Number, sql.Substring(i, j - i)))
                    i = j
                    Continue While
                End If

                If i + 1 < n Then
                    Dim two = sql.Substring(i, 2)
                    If two = "<=" OrElse two = ">=" OrElse two = "<>" OrElse two = "!=" Then
                        res.Add(New SqlItem(SqlKind.Op, two))
                        i += 2
                        Continue While
                    End If
                End If

                ' A backslash is kept as an ordinary operator and written out unchanged, while in
                ' Jet it is integer division; neither this tokenizer nor the translator rewrites
                ' it, and SQLite has no such operator.
                If "+-*/\=<>(),;&.".IndexOf(c) >= 0 Then
                    res.Add(New SqlItem(SqlKind.Op, c.ToString()))
                    i += 1
                    Continue While
                End If

                Throw JetErrors.Make("Invalid character in query expression: '" & c & "'.")
            End While
            Return res
        End Function

        Public Function Quote(s As String) As String
            Return "'" & s.Replace("'", "''") & "'"
        End Function

        ''' <summary>A name as an SQLite identifier in double quotes.</summary>
        Public Function QuoteName(s As String) As String
            Return """" & s.Replace("""", """""") & """"
        End Function

        ''' <summary>Splits a list at top-level commas.</summary>
        Public Function SplitCommas(items As List(Of SqlItem)) As List(Of List(Of SqlItem))
            Dim res As New List(Of List(Of SqlItem))
            Dim cur As New List(Of SqlItem)
            For Each it In items
                If it.IsOp(",") Then
                    res.Add(cur)
                    cur = New List(Of SqlItem)
                Else
                    cur.Add(it)
                End If
            Next
            res.Add(cur)
            Return res
        End Function
    End Module

End Namespace
