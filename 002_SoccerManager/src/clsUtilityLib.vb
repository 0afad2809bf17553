Imports System.Data.OleDb
Imports System.Windows.Controls.Primitives

''' <summary>
''' Shared helpers: reading fields from readers and tables with defaults for NULL, making the
''' literals of the Jet SQL the data classes build, the data folder, and small window helpers.
''' </summary>
Public Class clsUtilityLib

    ''' <summary>
    ''' The column as text; NULL gives sDefault. bTrim trims the text.
    ''' </summary>
    Public Function RdrStrField(ByVal rdr As OleDbDataReader, ByVal sCol As String, _
                                Optional ByVal bTrim As Boolean = False, Optional ByVal sDefault As String = Nothing) As String
        Return StrValue(rdr(sCol), bTrim, sDefault)
    End Function

    Public Function RdrIntField(ByVal rdr As OleDbDataReader, ByVal sCol As String, Optional ByVal iDefault As Integer = 0) As Integer
        Return IntValue(rdr(sCol), iDefault)
    End Function

    Public Function RdrDtField(ByVal rdr As OleDbDataReader, ByVal sCol As String) As Nullable(Of Date)
        Return DtValue(rdr(sCol))
    End Function

    Public Function DsStrField(ByVal tbl As DataTable, ByVal iRow As Integer, ByVal sCol As String, _
                               Optional ByVal bTrim As Boolean = False, Optional ByVal sDefault As String = Nothing) As String
        Return StrValue(tbl.Rows(iRow)(sCol), bTrim, sDefault)
    End Function

    Public Function DsIntField(ByVal tbl As DataTable, ByVal iRow As Integer, ByVal sCol As String, Optional ByVal iDefault As Integer = 0) As Integer
        Return IntValue(tbl.Rows(iRow)(sCol), iDefault)
    End Function

    Public Function DsLongField(ByVal tbl As DataTable, ByVal lRow As Long, ByVal sCol As String, Optional ByVal lDefault As Long = 0) As Long
        Dim oValue As Object = tbl.Rows(CInt(lRow))(sCol)
        Return If(IsDBNull(oValue), lDefault, CLng(oValue))
    End Function

    Public Function DsDtField(ByVal tbl As DataTable, ByVal iRow As Integer, ByVal sCol As String) As Nullable(Of Date)
        Return DtValue(tbl.Rows(iRow)(sCol))
    End Function

    Private Function StrValue(ByVal oValue As Object, ByVal bTrim As Boolean, ByVal sDefault As String) As String
        If IsDBNull(oValue) Then Return sDefault
        Return If(bTrim, CStr(oValue).Trim, CStr(oValue))
    End Function

    Private Function IntValue(ByVal oValue As Object, ByVal iDefault As Integer) As Integer
        Return If(IsDBNull(oValue), iDefault, CInt(oValue))
    End Function

    Private Function DtValue(ByVal oValue As Object) As Nullable(Of Date)
        If IsDBNull(oValue) Then Return Nothing
        Return CDate(oValue)
    End Function

    ''' <summary>
    ''' Doubles each apostrophe for a text literal; the caller adds the quotes.
    ''' </summary>
    Public Function AddApostrophe(ByVal sText As String) As String
        If sText Is Nothing Then Return ""
        Return sText.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Quotes a CSV field when it holds a comma, quote or line break, doubling any quotes.
    ''' </summary>
    Public Function CsvField(ByVal sValue As String) As String
        If sValue Is Nothing Then Return ""
        If sValue.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
            Return """" + sValue.Replace("""", """""") + """"
        End If
        Return sValue
    End Function

    ''' <summary>
    ''' NULL for empty text, else the text, quoted when bAddQuotes and with its apostrophes
    ''' doubled when bEscape.
    ''' </summary>
    Public Function StrOrNull(ByVal sText As String, ByVal bAddQuotes As Boolean, ByVal bEscape As Boolean) As String
        If String.IsNullOrEmpty(sText) Then Return "NULL"
        If bEscape Then sText = AddApostrophe(sText)
        Return If(bAddQuotes, "'" & sText & "'", sText)
    End Function

    ''' <summary>
    ''' NULL for "no value" (-1 or any negative number, as the lists and combos use), else the number.
    ''' </summary>
    Public Function NumberOrNull(ByVal iNumber As Integer) As String
        If iNumber < 0 Then Return "NULL"
        Return CStr(iNumber)
    End Function

    Public Function DateOrNull(ByVal dtValue As Nullable(Of Date)) As String
        If Not dtValue.HasValue Then Return "NULL"
        Return "#" & dtValue.Value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & "#"
    End Function

    ''' <summary>
    ''' A Jet date and time literal, #yyyy-MM-dd HH:mm:ss#.
    ''' </summary>
    Public Function DateForWhere(ByVal dtValue As Date) As String
        Return "#" & dtValue.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "#"
    End Function

    ''' <summary>
    ''' yyyy-MM-dd: shown to the user and written inside quotes into date columns, which Jet
    ''' reads the same way in every locale.
    ''' </summary>
    Public Function FormatDate(ByVal dtValue As Date) As String
        Return dtValue.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The literal for a Yes/No column.
    ''' </summary>
    Public Function BoolValue(ByVal bValue As Boolean) As String
        Return If(bValue, "True", "False")
    End Function

    Public Function BoolToString(ByVal iValue As Integer, ByVal sTrue As String, ByVal sFalse As String) As String
        Return If(iValue <> 0, sTrue, sFalse)
    End Function

    ''' <summary>
    ''' "" for no list, else " AND sCol IN (1,2,3) ", to splice into a WHERE clause.
    ''' </summary>
    Public Function InWhereClauseForList(ByVal sCol As String, ByVal lstIDs As List(Of Integer)) As String
        If lstIDs Is Nothing OrElse lstIDs.Count = 0 Then Return ""
        Return " AND " & sCol & " IN (" & String.Join(",", lstIDs) & ") "
    End Function

    ''' <summary>
    ''' The data folder, My Documents\SoccerManager\ (ending in the separator), made when missing.
    ''' It holds the database, the pictures and the key file, and is what a backup saves.
    ''' </summary>
    Public Function ImageStore() As String
        Dim sFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "SoccerManager") & IO.Path.DirectorySeparatorChar
        If Not IO.Directory.Exists(sFolder) Then IO.Directory.CreateDirectory(sFolder)
        Return sFolder
    End Function

    ''' <summary>
    ''' Where practice documents are copied: Docs\PracticeDocs\ under ImageStore.
    ''' </summary>
    Public ReadOnly Property PracticeDocLoc As String
        Get
            Return IO.Path.Combine(ImageStore(), "Docs", "PracticeDocs") & IO.Path.DirectorySeparatorChar
        End Get
    End Property

    Public Function AddTimeToMsg(ByVal sMsg As String) As String
        Return Now.ToLongTimeString & " - " & sMsg
    End Function

    Public Sub ThumbDragStarted(ByVal myThumb As Thumb)
        myThumb.Cursor = Cursors.SizeAll
    End Sub

    Public Sub ThumbDragDelta(ByVal myPopup As Popup, ByVal e As DragDeltaEventArgs)
        myPopup.HorizontalOffset += e.HorizontalChange
        myPopup.VerticalOffset += e.VerticalChange
    End Sub

    Public Sub ThumbDragCompleted(ByVal myThumb As Thumb)
        myThumb.Cursor = Nothing
    End Sub

End Class
