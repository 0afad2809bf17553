' Stands in for the Jet 4.0 OLE DB provider (System.Data.OleDb) for tests on Linux, handing on to SQLite.
' This file: Jet's expression-service functions and operators, registered as SQLite functions named jet_*.
' The SQL rewriting (JetTranslator) turns Format(..), Now, a + b ... into calls of these.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports Microsoft.Data.Sqlite

Namespace System.Data.OleDb

    Friend Module JetFunctions

        ''' <summary>Jet function name (upper case) to the SQLite function that does it.</summary>
        Public ReadOnly FunctionMap As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"FORMAT", "jet_format"}, {"NOW", "jet_now"}, {"IIF", "jet_iif"}}

        Private Function Arg(a As Object(), i As Integer) As Object
            If a Is Nothing OrElse i >= a.Length Then Return DBNull.Value
            Return If(a(i), DBNull.Value)
        End Function

        Private Function IsNull(v As Object) As Boolean
            Return v Is Nothing OrElse TypeOf v Is DBNull
        End Function

        Private Function Mismatch() As Exception
            Return New InvalidOperationException("Data type mismatch in criteria expression.")
        End Function

        Private Sub Reg(cn As SqliteConnection, name As String, f As Func(Of Object(), Object), deterministic As Boolean)
            cn.CreateFunction(Of Object)(name, f, deterministic)
        End Sub

        Public Sub Register(cn As SqliteConnection)
            ' operators
            Reg(cn, "jet_add", AddressOf JetAdd, True)
            Reg(cn, "jet_concat", Function(a) JetConcat(Arg(a, 0), Arg(a, 1)), True)
            Reg(cn, "jet_cmpval", AddressOf JetCmpVal, True)
            Reg(cn, "jet_iif", Function(a) JetIif(a), True)
            ' what the schema triggers use to keep DATETIME and YESNO columns in Jet's form
            Reg(cn, "jet_datenorm", AddressOf JetDateNorm, True)
            Reg(cn, "jet_yesno", AddressOf JetYesNo, True)

            ' dates
            Reg(cn, "jet_now", Function(a) JetValues.DateToStore(TruncSeconds(DateTime.Now)), False)
            Reg(cn, "jet_format", Function(a) JetValues.VbFormat(Arg(a, 0), If(IsNull(Arg(a, 1)), "", JetValues.ToJetString(Arg(a, 1)))), True)
        End Sub

        Private Function TruncSeconds(d As DateTime) As DateTime
            Return New DateTime(d.Year, d.Month, d.Day, d.Hour, d.Minute, d.Second, d.Kind)
        End Function

        ''' <summary>Jet's "+": numbers add, texts join, a date plus a number moves by days, Null gives Null.</summary>
        Public Function JetAdd(a As Object()) As Object
            Dim x = Arg(a, 0), y = Arg(a, 1)
            If IsNull(x) OrElse IsNull(y) Then Return DBNull.Value
            Dim xs = TypeOf x Is String, ys = TypeOf y Is String
            If xs AndAlso ys Then Return DirectCast(x, String) & DirectCast(y, String)
            If xs OrElse ys Then
                Dim s = DirectCast(If(xs, x, y), String)
                Dim other = If(xs, y, x)
                If JetValues.IsStoredDate(s) AndAlso JetValues.IsNumber(other) Then
                    Dim d As DateTime
                    JetValues.TryParseDate(s, d)
                    Return JetValues.DateToStore(d.AddDays(Convert.ToDouble(other, JetValues.Inv)))
                End If
                Dim n As Object = Nothing
                If Not JetValues.TryGetNumber(s, n) Then Throw Mismatch()
                If xs Then x = n Else y = n
            End If
            If TypeOf x Is Long AndAlso TypeOf y Is Long Then
                Try
                    Return checked_add(DirectCast(x, Long), DirectCast(y, Long))
                Catch ex As OverflowException
                    Return CDbl(DirectCast(x, Long)) + CDbl(DirectCast(y, Long))
                End Try
            End If
            If TypeOf x Is Byte() OrElse TypeOf y Is Byte() Then Throw Mismatch()
            Return Convert.ToDouble(x, JetValues.Inv) + Convert.ToDouble(y, JetValues.Inv)
        End Function

        Private Function checked_add(a As Long, b As Long) As Object
            Return a + b ' VB integer arithmetic is checked: overflow throws
        End Function

        ''' <summary>Jet's "&amp;": Null counts as empty text, both Null gives Null.</summary>
        Public Function JetConcat(x As Object, y As Object) As Object
            If IsNull(x) AndAlso IsNull(y) Then Return DBNull.Value
            Return JetValues.ToJetString(x) & JetValues.ToJetString(y)
        End Function

        ''' <summary>Jet compares text with a number as numbers: Format(Game_Date,'yyyy') = 2026.</summary>
        Public Function JetCmpVal(a As Object()) As Object
            Dim v = Arg(a, 0)
            If TypeOf v Is String Then
                Dim n As Object = Nothing
                If JetValues.TryGetNumber(v, n) Then Return n
            End If
            Return v
        End Function

        Private Function JetIif(a As Object()) As Object
            Dim c = Arg(a, 0)
            Dim truth As Boolean
            If IsNull(c) Then
                truth = False
            Else
                Dim n As Object = Nothing
                If JetValues.TryGetNumber(c, n) Then
                    truth = Convert.ToDouble(n, JetValues.Inv) <> 0
                ElseIf TypeOf c Is String Then
                    Dim s = DirectCast(c, String).Trim()
                    If s.Equals("True", StringComparison.OrdinalIgnoreCase) Then
                        truth = True
                    ElseIf s.Equals("False", StringComparison.OrdinalIgnoreCase) Then
                        truth = False
                    Else
                        Throw Mismatch()
                    End If
                Else
                    Throw Mismatch()
                End If
            End If
            Return If(truth, Arg(a, 1), Arg(a, 2))
        End Function

        ''' <summary>A value written to a DATETIME column, as stored text; text that is no date is an error.</summary>
        Public Function JetDateNorm(a As Object()) As Object
            Dim v = Arg(a, 0)
            If IsNull(v) Then Return DBNull.Value
            Dim d As DateTime
            If Not JetValues.TryGetDate(v, d) Then Throw Mismatch()
            Return JetValues.DateToStore(d)
        End Function

        ''' <summary>A value written to a YESNO column: -1 for true, 0 for false (Null too, as Jet keeps no Null there).</summary>
        Public Function JetYesNo(a As Object()) As Object
            Dim v = Arg(a, 0)
            If IsNull(v) Then Return 0L
            If TypeOf v Is String Then
                Dim s = DirectCast(v, String).Trim()
                Select Case s.ToLowerInvariant()
                    Case "true", "yes", "on" : Return -1L
                    Case "false", "no", "off" : Return 0L
                End Select
            End If
            Dim n As Object = Nothing
            If Not JetValues.TryGetNumber(v, n) Then Throw Mismatch()
            Return If(Convert.ToDouble(n, JetValues.Inv) <> 0, -1L, 0L)
        End Function

    End Module

End Namespace
