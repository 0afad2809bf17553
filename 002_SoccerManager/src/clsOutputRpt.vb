Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Text
Imports System.Printing
Imports System.Windows.Xps

''' <summary>
''' Lays out monospaced text lines on landscape FixedDocument pages and keeps a plain-text copy of
''' the same lines. Call BeginReport first, then OutputTitlePg, OutputParagraph or OutputGrid, then
''' EndReport, and print last.
''' </summary>
Public Class clsOutputRpt
    Private myFixedDoc As FixedDocument   ' The document
    Private myFixedPage As FixedPage      ' Each page in the report
    ''' <summary>
    ''' Next free row on the current page, counted from 1. It sets the vertical position of each new
    ''' text block, so it must match what is already placed on the page.
    ''' </summary>
    Private iLineNum As Integer = 1       ' Current line in report
    Private iPageNum As Integer = 0       ' Page number of report
    ''' <summary>
    ''' At 13.6 px per row, row 56 starts at 761.6 px, which still fits inside the 816 px page
    ''' height.
    ''' </summary>
    Private iLinesPerPage As Integer = 55 ' Rows allowed on a report page
    Private myFontFamily As FontFamily    ' Font family, typically 'Courier New'
    Private myTextDoc As StringBuilder    ' Saves the report into this variable as well (Text only)

    '***************************************************************************************
    '* NAME:    New
    '* PURPOSE: Constructor, Initializes document.
    '***************************************************************************************
    Sub New()
        Try
            myTextDoc = New StringBuilder
            ' Courier New is monospaced, so every character takes the same width and spaces line
            ' columns up across rows.
            myFontFamily = New FontFamily("Courier New")
        Catch ex As Exception
            ' Every method wraps errors the same way. The message gets a "Class.Method->" prefix
            ' and the original stays as the inner exception, so nested calls build a readable
            ' chain.
            Throw New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    '*******************************************************************************************
    '* NAME:    BeginReport
    '* PURPOSE: To be called by a report program before outputting any lines.  Creates a new
    '*              document and adds a blank page to the document.
    '*******************************************************************************************
    Sub BeginReport()
        Try
            iPageNum = 0
            myFixedDoc = Nothing
            myTextDoc.Clear()
            If myFixedDoc Is Nothing Then
                myFixedDoc = New FixedDocument() ' Create a new document
                ' This first page belongs to the report but is not attached to the document until
                ' AddPage runs.
                InitializePage()        ' Initialize a page
            End If
        Catch ex As System.Exception
            Throw New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    '*************************************************************************************
    '* NAME:    OutputParagraph
    '* PURPOSE: To handle if an entire paragraph should be kept together on a given page.
    '*              Also handles putting out a header if specified before the paragraph
    '*              lines.
    '*************************************************************************************
    Sub OutputParagraph(ByVal myParagraph As clsRptParagraph)
        Try
            Dim sLine As String = ""
            ' InitializeTextBlock takes the block ByRef and replaces it, so the instance created
            ' here is discarded.
            Dim myTextBlock As New TextBlock    ' Paragraph to be output
            Dim iLine As Int32 = 0              ' Line count
            Dim sPara As New StringBuilder

            ' The block's top comes from iLineNum at this moment, so it must be set up before any
            ' rows are counted.
            InitializeTextBlock(myTextBlock)    ' Set up initial properties of textblock 

            ' See if paragraph needs to start on next page
            If myParagraph.KeepLinesTogether OrElse myParagraph.PageBreakBefore Then
                ' Entire paragraph doesn't fit on this page
                If iLineNum + myParagraph.LineCount > iLinesPerPage OrElse myParagraph.PageBreakBefore Then
                    AddPage()                           ' Move to next page
                    ' AddPage sets iLineNum back to 1, so the block is rebuilt to sit at the top
                    ' of the new page.
                    InitializeTextBlock(myTextBlock)    ' Set up initial properties of new textblock
                End If
            End If

            ' Write Heading 
            If myParagraph.Header <> "" Then
                sPara.Append(myParagraph.Header & vbCrLf)
                ' Output text output as well
                myTextDoc.Append(myParagraph.Header & vbCrLf)
                myTextBlock.Text &= myParagraph.Header & vbCrLf
                ' The header takes one row, but the page limit is only checked after the first
                ' body line.
                iLineNum += 1
            End If

            ' Export each paragraph line to the page
            For Each sLine In myParagraph.ParagraphLines
                ' The counter goes up before the check, so the row that passes 55 stays on this
                ' page and the break happens after it.
                iLineNum += 1                                   ' Up the number of lines
                myTextDoc.Append(sLine & vbCrLf)
                myTextBlock.Text &= sLine & vbCrLf              ' Add line to display
                iLine += 1                                      ' Increment number of lines in report line
                sPara.Append(sLine)
                ' On overflow, the rows gathered so far are attached to the current page before
                ' AddPage replaces myFixedPage. The remaining rows go into a new block at the top
                ' of the next page.
                If iLineNum > iLinesPerPage Then
                    myFixedPage.Children.Add(myTextBlock)      ' Add text block to page
                    ' Set up next page
                    AddPage()                           ' Move to next page
                    InitializeTextBlock(myTextBlock)

                End If
            Next sLine

            ' If the last line just caused a page break, this adds an empty block to the new page.
            myFixedPage.Children.Add(myTextBlock)          ' Add text block to page
            sPara = Nothing
            myTextBlock = Nothing
        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    '*****************************************************************************************************************
    '* NAME:    OutputGrid
    '* PURPOSE: to output a grid to the report.  The receiving method will have to format the grid (such as by
    '*             putting controls in the cells to display)
    '*****************************************************************************************************************
    Sub OutputGrid(ByVal myGrid As Grid)
        Try
            Dim iFontHeightPixels As Integer = 13                   ' Font height of fixedpage
            Dim iLineOffset As Double

            ' 13 + 1.6 gives 14.6 px per row for grids, while text blocks use 13.6. At row 10 the
            ' grid top is 146 px.
            iLineOffset = iFontHeightPixels + 1.6
            ' Line up grid to make it like a textblock
            ' Move to the next page if the grid doesn't fit on this one
            If iLineNum + myGrid.RowDefinitions.Count * 2 > iLinesPerPage Then
                AddPage()
            End If
            FixedPage.SetLeft(myGrid, 7.199999999999999)
            FixedPage.SetTop(myGrid, iLineOffset * iLineNum)
            myFixedPage.Children.Add(myGrid)
            ' Each grid row counts as two text rows. A grid that doesn't fit on the current page
            ' starts on a new page.
            iLineNum += myGrid.RowDefinitions.Count * 2
        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    '*****************************************************************************************************************
    '* NAME:    InitializeTextBlock
    '* PURPOSE: Initialize textblock top position and alignment for a report page
    '*****************************************************************************************************************
    Private Sub InitializeTextBlock(ByRef myTextBlock As TextBlock)
        Try
            Dim iFontHeightPixels As Integer = 12                   ' Font height of fixedpage
            Dim iLineOffset As Double

            ' 12 + 1.6 gives 13.6 px per row, so a block starting on row 5 has its top at 68 px.
            iLineOffset = iFontHeightPixels + 1.6
            myTextBlock = New TextBlock             ' Create new textblock for the page
            ' Set paragraph basic font and size
            myTextBlock.FontFamily = myFontFamily
            myTextBlock.FontSize = 12
            FixedPage.SetLeft(myTextBlock, 7.199999999999999)
            FixedPage.SetTop(myTextBlock, iLineOffset * iLineNum)       ' Set vertical position on page

        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    '***************************************************************************************
    '* NAME:    OutputTitlePg
    '* PURPOSE: Puts a title page on the report doc.  It's the first page and the first
    '*              parameter passed is the title page.  Every subsequent page gets
    '*              a page number
    '***************************************************************************************
    Sub OutputTitlePg(ByVal myTitlePg As clsRptParagraph)
        Try
            OutputParagraph(myTitlePg)
            AddPage()                   ' Attach the title page, count it and go to the second page to start output
        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    '*******************************************************************************
    '* NAME:    InitializePage
    '* PURPOSE: Starts a fresh page for a new report page
    '*******************************************************************************
    Sub InitializePage()
        Try
            myFixedPage = New FixedPage()
            ' The 20 px margin is outside the 7.2 px left offset used by text blocks and grids.
            myFixedPage.Margin = New Thickness(20)
            ' At 96 px per inch, 1056 x 816 px is 11 x 8.5 inches, which is landscape letter.
            myFixedDoc.DocumentPaginator.PageSize = New Size(816 + 240, 816)
            myFixedPage.Width = myFixedDoc.DocumentPaginator.PageSize.Width
            myFixedPage.Height = myFixedDoc.DocumentPaginator.PageSize.Height
            ' Each new page starts counting rows from the top again.
            iLineNum = 1
        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    '*******************************************************************************
    '* NAME:    EndReport
    '* PURPOSE: Called at the end of the report to clean up everything
    '*******************************************************************************
    Sub EndReport()
        Try
            ' Add last page since it hasn't been attached to the document yet
            AddPage()
            ' These two blank lines go to the fresh page that AddPage just made. OutputParagraph
            ' adds another page only if they pass the row limit.
            Dim myParagraph As New clsRptParagraph
            myParagraph.ParagraphLines.Add("")
            myParagraph.ParagraphLines.Add("")
            OutputParagraph(myParagraph)

        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    '***********************************************************************************
    '* NAME:    AddPage
    '* PURPOSE: Adds a page to the document
    '***********************************************************************************
    Sub AddPage()
        Try
            ' Add the page to the document
            Dim pageContent As New PageContent
            ' The page must be attached before InitializePage below replaces myFixedPage, or the
            ' filled page is lost.
            myFixedDoc.Pages.Add(pageContent)
            ' The FixedPage becomes the PageContent's child through IAddChild.
            DirectCast(pageContent, System.Windows.Markup.IAddChild).AddChild(myFixedPage)
            ' After this, iLineNum is 1, so callers must reposition any block they keep using.
            InitializePage()
            iPageNum += 1
        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    '********************************************************************************************
    '* NAME:    ClearRpt
    '* PURPOSE: Clears / resets all report information
    '********************************************************************************************
    Sub ClearRpt()
        Try
            ' After clearing, BeginReport must run before more output, because InitializePage and
            ' AddPage use myFixedDoc.
            If myFixedDoc IsNot Nothing Then
                myFixedDoc = Nothing
            End If
            If myTextDoc IsNot Nothing Then
                myTextDoc = New StringBuilder
            End If
        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    '******************************************************************************************************************************
    '* NAME:    PrintReport
    '* PURPOSE: Offers a printing dialog.  Prints landscape.
    '******************************************************************************************************************************
    Sub PrintReport()
        Try
            Dim myPrint As New PrintDialog
            ' If Report_Document is Nothing, reading DocumentPaginator throws and the error is
            ' wrapped below.
            Dim myDocPaginator As DocumentPaginator = TryCast(Report_Document, System.Windows.Documents.IDocumentPaginatorSource).DocumentPaginator
            ' Orientation is set before the dialog is shown, so the dialog opens in landscape.
            myPrint.PrintTicket.PageOrientation = PageOrientation.Landscape
            ' ShowDialog returns a nullable Boolean. Only an explicit True prints; cancelling or
            ' closing the dialog prints nothing.
            If myPrint.ShowDialog = True Then
                myPrint.PrintDocument(myDocPaginator, "My Printed Report")
            End If
        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    '******************************************************************************************************************************
    '* NAME:    PrintToNamedPrinter
    '* PARAMETERS: string containing path/name of printer to print to
    '* PURPOSE: Prints a report to the printer specified by the path and name passed in.  This method prints landscape.
    '******************************************************************************************************************************
    Sub PrintToNamedPrinter(ByVal sPrinterName As String)
        Dim locPrintServer As LocalPrintServer = Nothing        ' To print locally
        Dim prntServer As PrintServer = Nothing                 ' To print to a network printer
        Dim prntQueue As PrintQueue = Nothing
        Try
            Dim xpsDocWriter As XpsDocumentWriter                   ' To print to the printer
            Dim prntTicket As PrintTicket
            Dim sPrntServer As String = ""

            prntTicket = New PrintTicket
            ' Is there a \\ that indicates the print server
            If InStr(sPrinterName, "\\") > 0 Then
                sPrntServer = Left(sPrinterName, sPrinterName.LastIndexOf("\"))
                prntServer = New PrintServer(sPrntServer)
                prntQueue = prntServer.GetPrintQueue(sPrinterName.Substring(sPrinterName.LastIndexOf("\") + 1))
            Else
                locPrintServer = New LocalPrintServer
                prntQueue = locPrintServer.GetPrintQueue(sPrinterName)
            End If

            ' If no queue was found, the method returns without printing and without raising an
            ' error.
            If prntQueue IsNot Nothing Then
                xpsDocWriter = PrintQueue.CreateXpsDocumentWriter(prntQueue)
                prntTicket.PageOrientation = PageOrientation.Landscape
                ' This writes myFixedDoc directly and shows no dialog. The ticket forces
                ' landscape.
                xpsDocWriter.Write(myFixedDoc.DocumentPaginator, prntTicket)
                xpsDocWriter = Nothing
            End If
        Catch ex As Exception
            Throw New System.Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        Finally
            If prntQueue IsNot Nothing Then prntQueue.Dispose()
            If prntServer IsNot Nothing Then prntServer.Dispose()
            If locPrintServer IsNot Nothing Then locPrintServer.Dispose()
        End Try

    End Sub

    ' Thes are the exposed properties of the class so they can be accessed by the calling program
    Public Property Report_Document() As FixedDocument
        Get
            Return myFixedDoc
        End Get
        Set(ByVal value As FixedDocument)
            myFixedDoc = value
        End Set
    End Property

End Class
