' Stands in for the Jet 4.0 OLE DB provider (System.Data.OleDb) for tests on Linux, handing on to SQLite.
' This file: the error the provider throws, with Jet's wording for the SQLite errors that have a Jet twin.
Option Strict On
Option Explicit On

Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Namespace System.Data.OleDb

    ''' <summary>
    ''' Turns SQLite failures into this provider's exception: FromSqlite tries its message patterns
    ''' in order, and the first match picks the Jet wording and the HResult that ErrorCode returns.
    ''' Unlike the real OleDbException, it has no Errors collection.
    ''' </summary>
    Public NotInheritable Class OleDbException
        Inherits DbException

        Friend Sub New(message As String, inner As Exception, hr As Integer)
            MyBase.New(message, inner)
            HResult = hr
        End Sub

        Public Overrides ReadOnly Property ErrorCode As Integer
            Get
                Return HResult
            End Get
        End Property
    End Class

    Friend Module JetErrors
        Public Const E_FAIL As Integer = &H80004005
        Public Const DB_E_ERRORSINCOMMAND As Integer = &H80040E14
        Public Const DB_E_PARAMNOTOPTIONAL As Integer = &H80040E10

        Public Function Make(message As String, Optional hr As Integer = DB_E_ERRORSINCOMMAND, Optional inner As Exception = Nothing) As OleDbException
            Return New OleDbException(message, inner, hr)
        End Function

        ''' <summary>An SQLite error told the way Jet tells it.</summary>
        Public Function FromSqlite(ex As SqliteException, sql As String) As OleDbException
            Dim msg = ex.Message
            Dim m As Match

            m = Regex.Match(msg, "no such table: (?:\w+\.)?(\S+?)'?\.?$")
            If m.Success Then
                Return Make("The Microsoft Jet database engine cannot find the input table or query '" & m.Groups(1).Value.TrimEnd("'"c, "."c) &
                            "'.  Make sure it exists and that its name is spelled correctly.", E_FAIL, ex)
            End If
            If msg.Contains("no such column") Then
                ' Jet takes an unknown name for a parameter that got no value.
                Return Make("No value given for one or more required parameters. (" & ExtractDetail(msg) & ")", DB_E_PARAMNOTOPTIONAL, ex)
            End If
            m = Regex.Match(msg, "NOT NULL constraint failed: (\S+?)'?\.?$")
            If m.Success Then
                Return Make("The field '" & m.Groups(1).Value.TrimEnd("'"c, "."c) & "' cannot contain a Null value because the Required property for this field is set to True.  Enter a value in this field.", E_FAIL, ex)
            End If
            If msg.Contains("UNIQUE constraint failed") OrElse msg.Contains("PRIMARY KEY") Then
                Return Make("The changes you requested to the table were not successful because they would create duplicate values in the index, primary key, or relationship.  Change the data in the field or fields that contain duplicate data, remove the index, or redefine the index to permit duplicate entries and try again.", E_FAIL, ex)
            End If
            If msg.Contains("CHECK constraint failed: jet_len_") Then
                Return Make("The field is too small to accept the amount of data you attempted to add.  Try inserting or pasting less data.", E_FAIL, ex)
            End If
            If msg.Contains("CHECK constraint failed: jet_type_") OrElse msg.Contains("Data type mismatch") Then
                Return Make("Data type mismatch in criteria expression.", E_FAIL, ex)
            End If
            If msg.Contains("syntax error") OrElse msg.Contains("incomplete input") Then
                Return Make("Syntax error in query expression. (" & ExtractDetail(msg) & ")", DB_E_ERRORSINCOMMAND, ex)
            End If
            If msg.Contains("already exists") Then
                Return Make("Table or index already exists. (" & ExtractDetail(msg) & ")", E_FAIL, ex)
            End If
            ' A message that matches none of the patterns above keeps its own SQLite text under
            ' E_FAIL, with ExtractDetail removing the "SQLite Error n:" wrapper and quotes.
            Return Make(ExtractDetail(msg), E_FAIL, ex)
        End Function

        Private Function ExtractDetail(msg As String) As String
            Dim m = Regex.Match(msg, "SQLite Error \d+: '(.*)'\.?$", RegexOptions.Singleline)
            If m.Success Then Return m.Groups(1).Value
            Return msg
        End Function
    End Module

End Namespace
