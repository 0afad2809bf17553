''' <summary>
''' One block of report text: an optional header line, the body lines, and flags that
''' OutputParagraph uses to decide page breaks.
''' </summary>
Public Class clsRptParagraph
    Private lstLines As List(Of String)     ' Line data for the paragraph (single line if it's a 1 line)
    Private bKeepLinesTogether As Boolean   ' Flag to indicate whether we can put header on previous page and lines on
    '   the page after that or they have to all be on the next page
    Private sHeader As String               ' Single line to print ahead of paragraph lines (this is optional)
    Private bPageBreakBefore As Boolean     ' Flag to indicate a page break is to be inserted before paragraph printed


    '*******************************************************************************************************************************
    '* NAME:    New
    '* PARAMETERS: None
    '* PURPOSE: Constructor, initializes variables
    '*******************************************************************************************************************************
    Sub New()
        Try
            lstLines = New List(Of String)
            bKeepLinesTogether = False
            sHeader = ""
            bPageBreakBefore = False
        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    '*******************************************************************************************************************************
    '* NAME:    Copy
    '* PARAMETERS: Object of thsi type
    '* PURPOSE: Copies this object to the one supplied (the list of strings gets copied line by line)
    '*******************************************************************************************************************************
    Sub Copy(ByVal CopiedItem As clsRptParagraph)
        ' Lines are appended to whatever CopiedItem already holds, not swapped in. PageBreakBefore
        ' is not copied and keeps the target's value.
        Dim sItem As String
        Try
            For Each sItem In lstLines
                CopiedItem.ParagraphLines.Add(sItem)
            Next
            CopiedItem.KeepLinesTogether = bKeepLinesTogether
            CopiedItem.Header = sHeader
        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    '*****************************************************************************************************************************************
    '* NAME:    AddNoDataFoundMsg
    '* PARAMETERS: None
    '* PURPOSE: In the event that no data was found, add a message to the paragraph 
    '*****************************************************************************************************************************************
    Sub AddNoDataFoundMsg()
        Try
            ' This replaces any existing lines, so only the blank line and the message remain. The
            ' header is kept, making LineCount 2, or 3 with a header.
            lstLines = New List(Of String)
            lstLines.Add("")
            lstLines.Add("No data retrieved for selection criteria specified")
        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub


    '**************************************************************************************
    '* NAME:    Properties
    '* PURPOSE: Properties of the clsRptParagraph class
    '**************************************************************************************
    Public Property ParagraphLines() As List(Of String)
        Get
            Return lstLines
        End Get
        Set(ByVal value As List(Of String))
            ' The setter accepts Nothing. LineCount and LineCountNoHeader then count zero lines.
            lstLines = value
        End Set
    End Property

    Public Property KeepLinesTogether() As Boolean
        Get
            Return bKeepLinesTogether
        End Get
        Set(ByVal value As Boolean)
            bKeepLinesTogether = value
        End Set
    End Property

    Public Property Header() As String
        Get
            Return sHeader
        End Get
        Set(ByVal value As String)
            sHeader = value
        End Set
    End Property

    ' Gets the total number of lines represented by this report paragraph (lines in paragraph + 1 for a header line (if 
    '   a header is present)
    Public ReadOnly Property LineCount() As Integer
        Get
            Dim iTemp As Integer = 0

            ' Add up the lines, one for the header and then lines in the paragraph itself
            If sHeader <> "" Then
                iTemp = 1
            End If
            If Not lstLines Is Nothing Then
                iTemp += lstLines.Count
            End If
            Return iTemp
        End Get
    End Property

    ''' <summary>
    ''' Body lines only; the header is never counted here.
    ''' </summary>
    Public ReadOnly Property LineCountNoHeader() As Integer
        Get
            Dim iTemp As Integer = 0

            ' Add up the lines in the paragraph itself
            If Not lstLines Is Nothing Then
                iTemp += lstLines.Count
            End If
            Return iTemp
        End Get
    End Property

    ''' <summary>
    ''' When set, OutputParagraph starts a new page even if the paragraph would fit.
    ''' </summary>
    Public Property PageBreakBefore() As Boolean
        Get
            Return bPageBreakBefore
        End Get
        Set(ByVal value As Boolean)
            bPageBreakBefore = value
        End Set
    End Property
End Class
