' Builds a report for one team inside a WPF window: the caller supplies the team through TeamRec
' before the window loads, Loaded creates the helpers and shows the team name, and the Create
' Report click fills the document. The click path starts the report on txtContent's document,
' writes a team paragraph and a grid with one row per season counting won, lost and tied games,
' ends the report, and puts the document back into txtContent. A BackgroundWorker is also wired
' up, with handlers that write test lines, forward progress to a progress bar and report errors.
' Private helpers wrap failures with a "Class.Method->" prefix and rethrow, and the top-level
' handlers show them through notify.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Windows.Documents
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class wndRichTextRpt
    ''' <summary>
    ''' Set only through TeamRec; Loaded treats Nothing here as an error, so the property must be
    ''' assigned before the window loads.
    ''' </summary>
    Private myTeam As clsTeamRec
    Private notify As clsNotify
    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below attach the DoWork, ProgressChanged and
    ''' RunWorkerCompleted handlers.
    ''' </summary>
    Private WithEvents bckgrndGetRptData As New BackgroundWorker
    Private rpt As clsOutputRpt
    Private season As clsSeasons

    Public Delegate Sub BeginRptCallback()
    Public Delegate Sub ReportTeamProgressCallback(ByVal iProgress As Integer)

    Private Sub wndRichTextRpt_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        Try
            notify = New clsNotify
            rpt = New clsOutputRpt
            season = New clsSeasons
            ' The exception is caught below and shown as a notification, so the window still
            ' opens, but without a team header.
            If myTeam Is Nothing Then
                Throw New Exception("Programming Error! Team not passed in to this window.")
            End If
            ' Without this, calling ReportProgress on the worker throws InvalidOperationException
            ' and ProgressChanged never fires.
            bckgrndGetRptData.WorkerReportsProgress = True
            SetTeamHeaderText()
        Catch ex As Exception
            Dim ErrHandle As New clsErrorHandler
            ' Produces text such as "wndRichTextRpt.wndRichTextRpt_Loaded->" followed by the
            ' message, which may already hold prefixes from inner helpers; the logged error's id
            ' is passed to the notification as a string.
            Dim strErr As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + _
        Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message
            notify.ErrorNotification("Problem loading window.", strErr, CStr(ErrHandle.InsertError(strErr)), "Program Error")
        End Try

    End Sub

    Private Sub SetTeamHeaderText()

        Try
            lblTeam.Content = myTeam.Team_Name
        Catch ex As Exception
            ' Wrapping keeps the original exception as InnerException while adding this method's
            ' name, so the chain reads outermost caller first.
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + _
        Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try

    End Sub

    Private Sub cmdCreateRpt_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

        Try
            Dim lstSeasons As New ObjectModel.ObservableCollection(Of clsSeasonRec)
            Dim rptPara As New clsRptParagraph
            Dim dataGrid As New Grid

            ' The cast throws if txtContent holds anything other than a FixedDocument; that error
            ' lands in the catch below.
            rpt.Report_Document = CType(txtContent.Document, FixedDocument)
            ' BeginReport must come before any Output call, and EndReport after the last one,
            ' before the document is read back.
            rpt.BeginReport()

            rptPara.ParagraphLines.Add("Team: " + myTeam.Team_Name)
            rpt.OutputParagraph(rptPara)
            lstSeasons = season.GetSeasonsForTeam(myTeam.Team_ID, Nothing, True)
            dataGrid = GetSeasonsGrid(lstSeasons)
            rpt.OutputGrid(dataGrid)
            rpt.EndReport()
            txtContent.Document = rpt.Report_Document
        Catch ex As Exception
            Dim ErrHandle As New clsErrorHandler
            Dim strErr As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + _
        Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message
            notify.ErrorNotification("Problem creating report.", strErr, CStr(ErrHandle.InsertError(strErr)), "Program Error")
        End Try

    End Sub

    ''' <summary>
    ''' Row 0 is the header; season k in list order goes to row k. A game counts as a win if our
    ''' goals are higher, a loss if theirs are higher, and a tie otherwise, so 2-1, 0-3 and 1-1 give
    ''' 1, 1, 1.
    ''' </summary>
    Private Function GetSeasonsGrid(ByVal lstSeasons As ObjectModel.ObservableCollection(Of clsSeasonRec)) As Grid

        Try
            Dim dataGrid As New Grid
            Dim iRcnt As Integer = 0
            Dim games As New clsGames
            Dim lstGames As New ObjectModel.ObservableCollection(Of clsGameRec)
            Dim gameRec As New clsGameRec
            Dim iWins As Integer = 0, iLosses As Integer = 0, iTies As Integer = 0, iTotWins As Integer = 0
            Dim iTotLosses As Integer = 0
            Dim lstColumnNames As New List(Of String)

            ' Five columns, matching the five values added for the header and for each season row.
            InitializeGrid(dataGrid, 5)
            lstColumnNames.Add("Season")
            lstColumnNames.Add("Won")
            lstColumnNames.Add("Lost")
            lstColumnNames.Add("Tied")
            lstColumnNames.Add("Description")
            AddRowToGrid(dataGrid, lstColumnNames, True, 0)

            For Each seasonRec As clsSeasonRec In lstSeasons
                ' Incremented before use, so the first season lands in row 1, below the header.
                iRcnt += 1
                iWins = 0
                iLosses = 0
                iTies = 0
                iTotWins = 0
                iTotLosses = 0
                ' A fresh list per season keeps one row's values out of the next.
                lstColumnNames = New List(Of String)
                lstColumnNames.Add(seasonRec.Season_Name)
                ' Each season's games are fetched separately, so the counters above are per
                ' season, not running totals.
                lstGames = games.GetGamesForSeason(seasonRec.Season_ID)
                For Each gameRec In lstGames
                    If gameRec.Our_Goals > gameRec.Their_Goals Then
                        iWins += 1
                    ElseIf gameRec.Their_Goals > gameRec.Our_Goals Then
                        iLosses += 1
                    Else
                        iTies += 1

                    End If
                Next
                lstColumnNames.Add(CType(iWins, String))
                lstColumnNames.Add(CType(iLosses, String))
                lstColumnNames.Add(CType(iTies, String))
                lstColumnNames.Add(seasonRec.Season_Description)
                AddRowToGrid(dataGrid, lstColumnNames, False, iRcnt)
            Next

            Return dataGrid
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + _
                                Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try

    End Function

    ''' <summary>
    ''' Adds iNumColumns column definitions of default size to an empty grid and centres the grid in
    ''' its container.
    ''' </summary>
    Private Sub InitializeGrid(ByVal myGrid As Grid, ByVal iNumColumns As Integer)

        Try
            myGrid.HorizontalAlignment = Windows.HorizontalAlignment.Center
            myGrid.VerticalAlignment = Windows.VerticalAlignment.Center
            Dim colDef As Windows.Controls.ColumnDefinition
            For i As Integer = 0 To iNumColumns - 1
                colDef = New Controls.ColumnDefinition
                myGrid.ColumnDefinitions.Add(colDef)
            Next
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + _
                                Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Each call appends one row definition, so iRow must equal the number of earlier calls for the
    ''' cell to line up with its own row; values fill columns 0, 1, 2 and so on in list order.
    ''' </summary>
    Private Sub AddRowToGrid(ByVal myGrid As Grid, ByVal lstColumnVals As List(Of String), ByVal bIsHeaderRow As Boolean, ByVal iRow As Integer)

        Try
            Dim linTextBlock As TextBlock
            Dim rowDef As New RowDefinition
            Dim colDef As System.Windows.Controls.ColumnDefinition
            Dim lineText As String
            Dim iColNum As Integer = 0

            ' Every row is a fixed 20 units high, whatever the font size.
            rowDef.Height = New Windows.GridLength(20)
            myGrid.RowDefinitions.Add(rowDef)
            For Each lineText In lstColumnVals
                colDef = New Windows.Controls.ColumnDefinition
                linTextBlock = New TextBlock
                linTextBlock.FontSize = 14
                If bIsHeaderRow Then
                    linTextBlock.FontWeight = FontWeights.Bold
                End If
                linTextBlock.HorizontalAlignment = Windows.HorizontalAlignment.Left
                linTextBlock.Text = lineText
                ' Width is estimated at 15 units per character, so "Season" gets 90. An empty
                ' value gets width 0, and so does Nothing (a season without a description).
                linTextBlock.Width = Len(lineText) * 15
                Grid.SetRow(linTextBlock, iRow)
                Grid.SetColumn(linTextBlock, iColNum)
                myGrid.Children.Add(linTextBlock)
                iColNum += 1
            Next

        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + _
                               Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Expects e.Argument to be a clsOutputRpt; any other argument makes the CType throw, and the
    ''' error reaches RunWorkerCompleted through e.Error.
    ''' </summary>
    Private Sub bckgrndGetRptData_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bckgrndGetRptData.DoWork

        Dim rptPara As New clsRptParagraph
        Dim rpt As clsOutputRpt = CType(e.Argument, clsOutputRpt)
        Dim iCount As Integer = 0

        ' The loop bounds are inclusive, so this adds 73 lines, numbered 0 through 72.
        For iCount = 0 To 72
            rptPara.ParagraphLines.Add("This is a test " + CStr(iCount))
        Next

        rpt.BeginReport()
        rpt.OutputParagraph(rptPara)
        rpt.EndReport()
        txtContent.Document = rpt.Report_Document

    End Sub

    Private Sub bckgrndGetRptData_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles bckgrndGetRptData.ProgressChanged

        Dim RptCallback As New ReportTeamProgressCallback(AddressOf ReportTeamProgress)
        ' Dispatcher.Invoke runs ReportTeamProgress synchronously on the thread that owns the
        ' progress bar.
        ReportProgress.Dispatcher.Invoke(RptCallback, e.ProgressPercentage)

    End Sub

    Private Sub ReportTeamProgress(ByVal iPercentComplete As Integer)

        ReportProgress.Value = iPercentComplete

    End Sub

    Private Sub bckgrndGetRptData_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bckgrndGetRptData.RunWorkerCompleted

        ' Exceptions from DoWork arrive here instead of being thrown; no error id is logged, so an
        ' empty string is passed.
        If Not e.Error Is Nothing Then
            notify.ErrorNotification("Error Creating the Document", e.Error.Message, "", "Program Error")
        End If

    End Sub
#Region "PUBLIC PROPERTIES"

    ''' <summary>
    ''' Write-only: the window only stores the record, and Loaded needs it to be set already.
    ''' </summary>
    Public WriteOnly Property TeamRec() As clsTeamRec
        Set(value As clsTeamRec)
            myTeam = value
        End Set
    End Property

#End Region

End Class
