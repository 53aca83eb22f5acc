Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

' One class: 008 keeps its evaluation counter in a shared module, so these run one after another.
Public Class ReportServicesTests
    Implements IDisposable
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own GUID-named temp
    ''' directory and exports from different tests never share files.
    ''' </summary>
    Private ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "rs-tests-" & Guid.NewGuid().ToString("N"))).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete removes every export and the err.log written during the test.
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>
    ''' Rows are named row1 to rowN with the same value, for example Table(2) gives ("row1","v") and
    ''' ("row2","v"). The "row" prefix is what CsvRows and the sheet checks filter on.
    ''' </summary>
    Private Shared Function Table(rows As Integer, Optional value As String = "v") As DataTable
        Dim t As New DataTable()
        t.Columns.Add("Name") : t.Columns.Add("Value")
        For i = 1 To rows : t.Rows.Add("row" & i, value) : Next
        Return t
    End Function

    ' Runs the scheduled export the way the report viewer joins it: ScheduleExporter, the rows, the end.
    Private Function ScheduledExport(format As String, isEval As Boolean, evalCount As Integer, data As DataTable) As String
        ' The calls on fmt are late-bound and run on the object the ScheduleExporter constructor
        ' assigns through this argument. If the constructor left it Nothing, the next line would
        ' fail.
        Dim fmt As Object = Nothing
        Dim exporter As New ScheduleExporter("Product", "P", "1.0", dir, Path.Combine(dir, "err.log"), isEval, "Report", "now", format, fmt, New Dictionary(Of String, String) From {{"Source", "test"}}, evalCount, data.Columns.Count)
        fmt.AppendDataFromDataTable(data)
        exporter.EndCustomExportprocess(fmt)
        ' The output name is the report name plus the format, except that "XLS" is written as
        ' .XLSX: "CSV" gives Report.CSV and "XLS" gives Report.XLSX.
        Return Path.Combine(dir, "Report." & If(format = "XLS", "XLSX", format))
    End Function

    Private Shared Function CsvRows(file As String) As List(Of String())
        Dim rows As New List(Of String())
        ' With quoted fields enabled, commas and doubled quotes inside a quoted value come back as
        ' one field.
        Using p As New FileIO.TextFieldParser(file) With {.HasFieldsEnclosedInQuotes = True, .Delimiters = {","}}
            While Not p.EndOfData : rows.Add(p.ReadFields()) : End While
        End Using
        ' Only data rows are kept, so lines the export writes around them, such as the header, do
        ' not count.
        Return rows.Where(Function(r) r(0).StartsWith("row")).ToList()
    End Function

    ''' <summary>
    ''' Both runs use a five-row table and a cap of 3. With isEval True the CSV holds 3 data rows.
    ''' With isEval False it holds all 5, so the cap applies only to evaluation runs.
    ''' </summary>
    <Fact> Sub EvaluationExportStopsAtTheRecordCap()
        Assert.Equal(3, CsvRows(ScheduledExport("CSV", True, 3, Table(5))).Count)
        Assert.Equal(5, CsvRows(ScheduledExport("CSV", False, 3, Table(5))).Count)
    End Sub

    <Fact> Sub CsvQuotesFieldsWithCommasAndQuotes()
        ' The first value holds a comma and embedded quotes, and the second a CR LF. The expected
        ' result "a ""b"" c" means the line break must come back as one space inside a single
        ' field.
        Dim data = Table(1, "CN=Smith, ""Bob""")
        data.Rows.Add("row2", "a ""b""" & vbCrLf & "c")
        Dim rows = CsvRows(ScheduledExport("CSV", False, 10, data))
        Assert.Equal({"CN=Smith, ""Bob""", "a ""b"" c"}, rows.Select(Function(r) r(1)))
    End Sub

    <Fact> Sub ExcelRowsRollOverToNewSheets()
        Dim fmt As Object = Nothing
        Dim exporter As New ScheduleExporter("Product", "P", "1.0", dir, Path.Combine(dir, "err.log"), False, "Report", "now", "XLSX", fmt, New Dictionary(Of String, String), 10, 2)
        ' RowsPerPage is non-public, so reflection sets it to 3L (a Long). Seven rows must then
        ' split into sheets of 3, 3 and 1.
        GetType(CustomExcelExport).GetProperty("RowsPerPage", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(fmt, 3L)
        fmt.AppendDataFromDataTable(Table(7))
        exporter.EndCustomExportprocess(fmt)
        Using doc = SpreadsheetDocument.Open(Path.Combine(dir, "Report.XLSX"), False)
            Dim wb = doc.WorkbookPart
            ' For each sheet in workbook order, its worksheet part is resolved and each row's cell
            ' texts are concatenated into one string.
            Dim sheets = wb.Workbook.Descendants(Of Sheet)().Select(Function(s) CType(wb.GetPartById(s.Id), WorksheetPart).Worksheet.Descendants(Of Row)().Select(Function(r) r.InnerText).ToList()).ToList()
            Assert.Equal({3, 3, 1}, sheets.Select(Function(s) s.Where(Function(r) r.StartsWith("row")).Count()).Take(3))
            ' Each of the first three sheets must repeat the header, whose cells concatenate to
            ' "NameValue".
            Assert.All(sheets.Take(3), Sub(s) Assert.Contains("NameValue", s))
            Assert.Empty(New DocumentFormat.OpenXml.Validation.OpenXmlValidator().Validate(doc))
            ' Every rolled-over sheet must also carry a Columns element, not only the first.
            Assert.All(wb.Workbook.Descendants(Of Sheet)().Take(3), Sub(s) Assert.NotNull(CType(wb.GetPartById(s.Id), WorksheetPart).Worksheet.GetFirstChild(Of Columns)()))
        End Using
    End Sub

    <Fact> Sub CsvExportBesideTheWorkbookBecomesItsRows()
        ' The workbook is created empty at the input name, then ExportContentsToExcelUsingCSV
        ' reads Report.CSV, which has the same base name in the same directory.
        Dim fmt As New CustomExcelExport With {.InputFileName = Path.Combine(dir, "Report.XLSX")}
        fmt.CreateSpreadsheetWorkbook(fmt.InputFileName)
        File.WriteAllText(Path.Combine(dir, "Report.CSV"), "a,,b" & vbLf & "c,d" & vbLf)
        fmt.ExportContentsToExcelUsingCSV()
        Using doc = SpreadsheetDocument.Open(fmt.InputFileName, False)
            ' Cells are joined with "|", so the empty middle field of "a,,b" must survive as an
            ' empty cell: "a||b", not "a|b".
            Assert.Equal({"a||b", "c|d"}, doc.WorkbookPart.WorksheetParts.First().Worksheet.Descendants(Of Row)().Select(Function(r) String.Join("|", r.Elements(Of Cell)().Select(Function(c) c.InnerText))))
        End Using
    End Sub

    <Fact> Sub InteractiveSqlExportReadsTheServerItIsGiven()
        Dim export As New InteractiveExportProcess With {.objExportSettingsInfo = New ExportSettingsInfo With {.ExportFormat = "CSV", .ReportName = "Report", .ApplicationDirectoryPath = dir, .ReportHeadervalues = New Dictionary(Of String, String)}}
        ' A reachable SQL Server is required, and SECURITY_SQL_SERVER overrides the default
        ' address. The one-row query must become the only data row of Report.CSV.
        export.ExportInteractiveSQL("SELECT 'row1' AS Name, 'v' AS Value", "master", If(Environment.GetEnvironmentVariable("SECURITY_SQL_SERVER"), "127.0.0.1,14330"), AuthenticationMode.SQLAuthentication, "sa", "Security#1")
        Assert.Equal({"row1", "v"}, CsvRows(Path.Combine(dir, "Report.CSV")).Single())
    End Sub

    <Fact> Sub HtmlGridExportGoesOnPastACellWithNoValue()
        ' With no placeholder new row, the grid holds exactly two rows. row1's Value is Nothing,
        ' and the test passes only if row2 and the closing tag are still written after it.
        Dim grid As New System.Windows.Forms.DataGridView With {.AllowUserToAddRows = False}
        grid.Columns.Add("Name", "Name") : grid.Columns.Add("Value", "Value")
        grid.Rows.Add("row1", Nothing) : grid.Rows.Add("row2", "v")
        Dim fmt As Object = Nothing
        Dim exporter As New ScheduleExporter("Product", "P", "1.0", dir, Path.Combine(dir, "err.log"), False, "Report", "now", "HTML", fmt, New Dictionary(Of String, String), 10, 2)
        fmt.AppendDataFromGridView(grid)
        exporter.EndCustomExportprocess(fmt)
        Dim html = File.ReadAllText(Path.Combine(dir, "Report.HTML"))
        Assert.Contains("row2", html)
        Assert.Contains("</Html>", html)
    End Sub

    <Fact> Sub ViewerExportWritesCsvHtmlAndXlsx()
        Dim viewer As New Pelvera.ReportViewer.Manager.Main("Product", "1.0", "P", dir, Path.Combine(dir, "err.log"), False, "", 100, False, False, True, False)
        viewer.AddReportHeader("Report Name", "Changes")
        viewer.SetExportPageSetupSettings(True, 8.5D, 11D, "", 0.25D, 0.25D, 0.25D, 0.25D)
        Assert.True(viewer.CreateReportUsingDataTable(Table(2, "changed")))
        Assert.True(viewer.LoadReportViewer())
        For Each format In {"CSV", "HTML", "XLS"}
            Assert.True(viewer.Export(dir, "Changes", format, True, ""), format)
        Next
        ' The CSV fields are quoted. The "XLS" request is opened as Changes.XLSX, where
        ' "row2changed" is the Name and Value cells concatenated.
        Assert.Contains("""row2"",""changed""", File.ReadAllText(Path.Combine(dir, "Changes.CSV")))
        Assert.Contains("row2", File.ReadAllText(Path.Combine(dir, "Changes.HTML")))
        Using doc = SpreadsheetDocument.Open(Path.Combine(dir, "Changes.XLSX"), False)
            Assert.Contains(doc.WorkbookPart.WorksheetParts.SelectMany(Function(p) p.Worksheet.Descendants(Of Row)()), Function(r) r.InnerText = "row2changed")
        End Using
    End Sub
End Class
