Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Linq
Imports Pelvera.ReportServices

Namespace Global.Pelvera.ReportViewer.Manager

    ''' <summary>
    ''' Report viewer of the maker: holds a report (headers and a DataTable), shows it in a window,
    ''' exports it through Pelvera.ReportServices (CSV, HTML, XLS/XLSX) and prints it. Exports keep
    ''' the evaluation record cap passed in.
    ''' </summary>
    Public Class Main
        Private Const MODULE_NAME As String = "Pelvera.ReportViewer.Manager - Main"
        ''' <summary>
        ''' Application details fixed at construction and handed unchanged to the viewer window's
        ''' caption and to both exporters.
        ''' </summary>
        Private ReadOnly strAppName, strAppVersion, strAppShortName, strAppDirectory, strLicenseType As String
        ''' <summary>
        ''' blnShowViewer decides whether LoadReportViewer opens a window; blnAllowExport decides
        ''' whether that window gets Export and Print buttons; blnIsEval turns on the printed row
        ''' cap and is passed to both exporters.
        ''' </summary>
        Private ReadOnly blnIsEval, blnShowViewer, blnAllowExport, blnIncludeSqlFormat As Boolean
        ''' <summary>
        ''' Row cap for evaluation use: PrintReport stops at it when blnIsEval is set, and both
        ''' exporters receive it.
        ''' </summary>
        Private ReadOnly lngEvalRecordCount As Long
        ''' <summary>
        ''' Nothing until CreateReportUsingDataTable succeeds; every export and print path reads it.
        ''' </summary>
        Private objTable As DataTable
        ''' <summary>
        ''' Page setup for the viewer window's Print button; a default PageSettings until
        ''' SetExportPageSetupSettings replaces it.
        ''' </summary>
        Private objPageSettings As New PageSettings()
        ''' <summary>
        ''' Header name to value: shown above the grid, printed on the first page and passed to the
        ''' exporters.
        ''' </summary>
        Private ReadOnly Property ReportHeaders As New Dictionary(Of String, String)

        Public Sub New(ByVal applicationName As String, ByVal applicationVersion As String, ByVal applicationShortName As String, ByVal applicationDirectoryPath As String, ByVal errorLogFilePath As String, ByVal isEvalVersion As Boolean, ByVal licenseType As String, ByVal evalRecordCount As Long, ByVal showViewerWindow As Boolean, ByVal showExportDialog As Boolean, ByVal allowExport As Boolean, ByVal includeSqlFormat As Boolean)
            strAppName = applicationName : strAppVersion = applicationVersion : strAppShortName = applicationShortName
            strAppDirectory = applicationDirectoryPath : strLicenseType = licenseType
            ' Kept on mGlob rather than in this instance, so the most recently constructed Main
            ' sets the log path that ShowExportDialog and Export read back.
            mGlob.ErrLogFilePath = errorLogFilePath : mGlob.ProductShortName = applicationShortName
            blnIsEval = isEvalVersion : lngEvalRecordCount = evalRecordCount
            blnShowViewer = showViewerWindow
            blnAllowExport = allowExport : blnIncludeSqlFormat = includeSqlFormat
        End Sub

        Private ReadOnly Property ReportName As String
            Get
                ' Falls back to the short application name when no "Report Name" header was added,
                ' so window captions and exports still get a name.
                Return If(ReportHeaders.ContainsKey("Report Name"), ReportHeaders("Report Name"), strAppShortName)
            End Get
        End Property

        Public Sub AddReportHeader(ByVal headerName As String, ByVal headerValue As String)
            ' Indexer assignment, so adding the same header name twice keeps the last value
            ' instead of throwing.
            ReportHeaders(headerName) = headerValue
        End Sub

        ''' <summary>Page setup (inches) that the viewer window's Print uses.</summary>
        Public Sub SetExportPageSetupSettings(ByVal isPortrait As Boolean, ByVal paperWidth As Decimal, ByVal paperHeight As Decimal, ByVal paperSource As String, ByVal marginLeft As Decimal, ByVal marginRight As Decimal, ByVal marginTop As Decimal, ByVal marginBottom As Decimal)
            ' A new PrinterSettings refers to the default printer, so a paper source is looked up
            ' among that printer's sources; isPortrait is inverted because MakePageSettings takes
            ' a landscape flag.
            objPageSettings = MakePageSettings(New PrinterSettings(), Not isPortrait, paperWidth, paperHeight, paperSource, marginLeft, marginRight, marginTop, marginBottom)
        End Sub

        Public Function CreateReportUsingDataTable(ByVal reportData As DataTable) As Boolean
            ' A Nothing table is refused, and any table loaded earlier stays in place.
            If reportData Is Nothing Then Return False
            ' Only the reference is kept, so later changes to the DataTable show in the grid,
            ' exports and prints.
            objTable = reportData
            Return True
        End Function

        ''' <summary>Shows the viewer window when the report was made for it; True once the report is loaded.</summary>
        Public Function LoadReportViewer() As Boolean
            If objTable Is Nothing Then Return False
            ' The report counts as loaded even when no window is wanted, so callers that only
            ' export or print still get True.
            If Not blnShowViewer Then Return True
            ' A new window on every call; windows opened earlier stay open.
            Dim frmViewer As New Form With {.Text = ReportName & " - " & strAppName, .Size = New Size(900, 600), .StartPosition = FormStartPosition.CenterScreen}
            Dim grdReport As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells, .AllowUserToAddRows = False, .DataSource = objTable}
            ' One "Name: Value" line per header.
            Dim lblHeaders As New Label With {.Dock = DockStyle.Top, .AutoSize = True, .Text = String.Join(vbCrLf, ReportHeaders.Select(Function(h) h.Key & ": " & h.Value))}
            Dim pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
            If blnAllowExport Then
                Dim btnExport As New Button With {.Text = "Export..."}
                Dim btnPrint As New Button With {.Text = "Print"}
                AddHandler btnExport.Click, Sub() ShowExportDialog()
                ' objPageSettings is read when the button is clicked, so a later
                ' SetExportPageSetupSettings still applies; a new PrintDocument per click keeps
                ' PrintReport from adding a second PrintPage handler to one document, and False
                ' keeps the printing status dialog.
                AddHandler btnPrint.Click, Sub() PrintReport(New PrintDocument() With {.DefaultPageSettings = objPageSettings}, False)
                pnlButtons.Controls.AddRange(New Control() {btnExport, btnPrint})
            End If
            ' The Fill grid goes first, at the front of the z-order: WinForms docks from the back,
            ' so the bottom panel and top label take their space before the grid fills what is
            ' left.
            frmViewer.Controls.AddRange(New Control() {grdReport, lblHeaders, pnlButtons})
            ' Show is modeless, so this returns True while the window stays open.
            frmViewer.Show()
            Return True
        End Function

        ''' <summary>The export dialog of Pelvera.ReportServices picks format, folder and name; the report is then written there.</summary>
        Public Function ShowExportDialog() As Boolean
            Try
                ' Passed into the ReportServices constructor and checked afterwards; only a
                ' non-Nothing value there leads to writing.
                Dim objFormat As Object = Nothing
                ' objTable.Columns.Count throws when no table is loaded; the Catch then logs it
                ' and returns False.
                Dim objExport As New Global.Pelvera.ReportServices.Main(strAppName, strAppShortName, strAppVersion, strAppDirectory, mGlob.ErrLogFilePath, blnIsEval, ReportName, Now.ToString(), objFormat, ReportHeaders, lngEvalRecordCount, "HTML", blnIncludeSqlFormat, objTable.Columns.Count, strLicenseType)
                If objFormat Is Nothing Then Return False
                ' Late-bound calls: the rows go into the format object first, then
                ' EndCustomExportprocess completes the export with it.
                objFormat.AppendDataFromDataTable(objTable)
                objExport.EndCustomExportprocess(objFormat)
                Return True
            Catch ex As Exception
                ' Errors are logged, not shown; the caller sees only False.
                WriteToLog(Err.Number.ToString(), ex.Message, MODULE_NAME, "ShowExportDialog")
                Return False
            End Try
        End Function

        ''' <summary>Writes the report to exportPath\reportName.format (XLS gives .XLSX); True when the file is there.</summary>
        Public Function Export(ByVal exportPath As String, ByVal reportName As String, ByVal exportFormat As String, ByVal blnSilent As Boolean, ByVal legends As String) As Boolean
            Try
                ' Upper-cased once: "xls" and "XLS" both become "XLSX", any other format keeps its
                ' upper-cased name, e.g. "csv" gives "CSV". A Nothing format throws here and ends
                ' in the Catch.
                Dim strFormat As String = If(exportFormat.ToUpper() = "XLS", "XLSX", exportFormat.ToUpper())
                ' Creates the folder and any missing parents; an existing folder is left as it is.
                Directory.CreateDirectory(exportPath)
                Dim objFormat As Object = Nothing
                ' objFormat goes through the exporter's constructor and the next line calls it
                ' late-bound; if it is still Nothing there, that call throws and the Catch returns
                ' False.
                Dim objExporter As New ScheduleExporter(strAppName, strAppShortName, strAppVersion, exportPath, mGlob.ErrLogFilePath, blnIsEval, reportName, Now.ToString(), strFormat, objFormat, ReportHeaders, lngEvalRecordCount, objTable.Columns.Count, strLicenseType)
                objFormat.AppendDataFromDataTable(objTable)
                objExporter.EndCustomExportprocess(objFormat, legends)
                ' blnSilent only suppresses this message; errors go to the log in the Catch.
                If Not blnSilent Then MessageBox.Show("Report exported successfully.", strAppShortName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Success is judged by the file being present under the built name, e.g.
                ' exportPath "Out", reportName "Sales" and format "xls" give Out\Sales.XLSX.
                Return File.Exists(Path.Combine(exportPath, reportName & "." & strFormat))
            Catch ex As Exception
                WriteToLog(Err.Number.ToString(), ex.Message, MODULE_NAME, "Export")
                Return False
            End Try
        End Function

        ''' <summary>Prints the report on printerName with the given paper (inches) and margins.</summary>
        Public Function PrintReportData(ByVal printerName As String, ByVal exportPath As String, ByVal reportName As String, ByVal exportFormat As String, ByVal blnSilent As Boolean, ByVal isLandscape As Boolean, ByVal paperWidth As Decimal, ByVal paperHeight As Decimal, ByVal paperSource As String, ByVal marginLeft As Decimal, ByVal marginRight As Decimal, ByVal marginTop As Decimal, ByVal marginBottom As Decimal) As Boolean
            Try
                Dim objDocument As New PrintDocument With {.DocumentName = reportName}
                ' An empty or Nothing name keeps the default printer. The name is set before
                ' MakePageSettings so that the paper sources searched belong to the chosen
                ' printer.
                If Not String.IsNullOrEmpty(printerName) Then objDocument.PrinterSettings.PrinterName = printerName
                ' These margins define e.MarginBounds, the area PrintReport lays its text out in.
                objDocument.DefaultPageSettings = MakePageSettings(objDocument.PrinterSettings, isLandscape, paperWidth, paperHeight, paperSource, marginLeft, marginRight, marginTop, marginBottom)
                Return PrintReport(objDocument, blnSilent)
            Catch ex As Exception
                WriteToLog(Err.Number.ToString(), ex.Message, MODULE_NAME, "PrintReportData")
                Return False
            End Try
        End Function

        Private Shared Function MakePageSettings(ByVal objPrinter As PrinterSettings, ByVal isLandscape As Boolean, ByVal paperWidth As Decimal, ByVal paperHeight As Decimal, ByVal paperSource As String, ByVal marginLeft As Decimal, ByVal marginRight As Decimal, ByVal marginTop As Decimal, ByVal marginBottom As Decimal) As PageSettings
            ' PaperSize and Margins take hundredths of an inch; CInt rounds the Decimal to the
            ' nearest whole number, halves to even: 8.5 by 11 inches gives 850 by 1100, a 0.5
            ' margin gives 50, and 0.125 gives 12.
            Dim objSettings As New PageSettings(objPrinter) With {.Landscape = isLandscape, .PaperSize = New PaperSize("Custom", CInt(paperWidth * 100), CInt(paperHeight * 100)),
                .Margins = New Margins(CInt(marginLeft * 100), CInt(marginRight * 100), CInt(marginTop * 100), CInt(marginBottom * 100))}
            ' An empty source name keeps the printer's default source.
            If Not String.IsNullOrEmpty(paperSource) Then
                ' The loop does not stop at a match, so among equal names the last one wins; with
                ' no match the default source stays.
                For Each objSource As PaperSource In objPrinter.PaperSources
                    If objSource.SourceName = paperSource Then objSettings.PaperSource = objSource
                Next
            End If
            Return objSettings
        End Function

        ''' <summary>Headers, then the column names and rows in equal columns, each cell wrapped whole, page after page; evaluation prints the capped rows only.</summary>
        Private Function PrintReport(ByVal objDocument As PrintDocument, ByVal blnSilent As Boolean) As Boolean
            ' Next row to print. The PrintPage lambda captures it, so it carries over from page to
            ' page within one Print and starts at zero on each call of this method.
            Dim intRow As Integer = 0
            ' Evaluation caps the printed rows, e.g. 250 rows with a cap of 100 prints 100;
            ' Math.Min works in Long, and the result is never above Rows.Count, so CInt fits.
            Dim intRows As Integer = If(blnIsEval, CInt(Math.Min(objTable.Rows.Count, lngEvalRecordCount)), objTable.Rows.Count)
            AddHandler objDocument.PrintPage,
                Sub(sender As Object, e As PrintPageEventArgs)
                    Using objFont As New Font("Arial", 8)
                        ' In points (the margins come in hundredths of an inch): Mono's printer graphics place text in points whatever the page unit.
                        e.Graphics.PageUnit = GraphicsUnit.Point
                        ' MarginBounds is in hundredths of an inch and a point is 1/72 inch, hence
                        ' 0.72: a left margin of 50 becomes 36 points.
                        Dim rctBounds As New RectangleF(e.MarginBounds.Left * 0.72F, e.MarginBounds.Top * 0.72F, e.MarginBounds.Width * 0.72F, e.MarginBounds.Height * 0.72F)
                        ' h is one text line plus 2 points of spacing, the least height any line
                        ' gets.
                        Dim y As Single = rctBounds.Top, h As Single = objFont.GetHeight(e.Graphics) + 2
                        ' A line is as tall as its tallest cell, wrapped in its column.
                        Dim LineHeight = Function(values As IEnumerable(Of String)) values.Select(Function(v) e.Graphics.MeasureString(v, objFont, New SizeF(rctBounds.Width / Math.Max(1, values.Count()), rctBounds.Height)).Height + 2).Concat({h}).Max()
                        ' Draws the values left to right in equal columns, each clipped to height
                        ' lh, then moves y down by lh.
                        Dim DrawLine = Sub(values As IEnumerable(Of String), lh As Single)
                                           Dim x As Single = rctBounds.Left, w As Single = rctBounds.Width / Math.Max(1, values.Count())
                                           For Each strValue As String In values
                                               e.Graphics.DrawString(strValue, objFont, Brushes.Black, New RectangleF(x, y, w, lh))
                                               x += w
                                           Next
                                           y += lh
                                       End Sub
                        ' Headers appear on the first page only, each on its own full-width line,
                        ' followed by a gap of height h.
                        If intRow = 0 Then
                            For Each objHeader In ReportHeaders
                                Dim strHeader As String() = {objHeader.Key & ": " & objHeader.Value}
                                DrawLine(strHeader, LineHeight(strHeader))
                            Next
                            y += h
                        End If
                        ' Column names are drawn on every page, above that page's rows.
                        Dim strColumns As String() = objTable.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray()
                        DrawLine(strColumns, LineHeight(strColumns))
                        ' Each page takes at least one row, so that a row taller than a page still prints (cut at the foot).
                        Dim intFirst As Integer = intRow
                        While intRow < intRows
                            ' ToString turns each cell into text; DBNull gives an empty string.
                            Dim strValues As String() = objTable.Rows(intRow).ItemArray.Select(Function(v) v.ToString()).ToArray()
                            Dim sngHeight As Single = LineHeight(strValues)
                            ' A row that would run past the bottom margin waits for the next page,
                            ' unless it is the first row of this page.
                            If intRow <> intFirst AndAlso y + sngHeight > rctBounds.Bottom Then Exit While
                            DrawLine(strValues, sngHeight)
                            intRow += 1
                        End While
                        ' Asks for another page while rows remain; PrintPage then runs again with
                        ' intRow where this page stopped.
                        e.HasMorePages = intRow < intRows
                    End Using
                End Sub
            Try
                ' StandardPrintController prints without the page-progress dialog; otherwise the
                ' document's default controller is used.
                If blnSilent Then objDocument.PrintController = New StandardPrintController()
                ' Print raises PrintPage page by page before it returns; an exception from the
                ' handler ends up in the Catch below.
                objDocument.Print()
                Return True
            Catch ex As Exception
                WriteToLog(Err.Number.ToString(), ex.Message, MODULE_NAME, "PrintReportData")
                Return False
            End Try
        End Function

    End Class

End Namespace
