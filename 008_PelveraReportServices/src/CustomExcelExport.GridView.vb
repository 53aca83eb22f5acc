' Builds Excel workbooks with the Open XML SDK by streaming rows through an OpenXmlWriter into
' worksheet parts. One path copies a CSV file line by line into the worksheet parts already in a
' workbook, moving to the next part after a fixed row count. Another path appends DataGridView
' contents to the class-level writer, and shared flags keep the product line, report headers and
' column headers to one copy across calls. Sheets are added by InsertWorksheet, which appends an
' empty sheet with the next free id, or during grid export by InsertNewSheetAndUpdateSheetsIndex
' once the row limit set by GetRowsPerSheetInfo is reached. Errors are logged through WriteToLog
' and not rethrown.
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Partial Public Class CustomExcelExport

    ''' <summary>
    ''' Opens the file at docName for writing, adds an empty worksheet part and registers it in the
    ''' workbook's Sheets list so it appears as a tab. Any failure, including a missing file, is
    ''' logged and swallowed.
    ''' </summary>
    Public Sub InsertWorksheet(docName As String)
        Try
            ' Open the document for editing.
            Using spreadSheet As SpreadsheetDocument = SpreadsheetDocument.Open(docName, True)
                'Add a new worksheet part to the workbook.
                Dim newSheetPart As WorksheetPart = spreadSheet.WorkbookPart.AddNewPart(Of WorksheetPart)()
                ' The part needs a Worksheet root holding SheetData before the workbook refers to
                ' it, and saving writes that skeleton into the package.
                newSheetPart.Worksheet = New Worksheet(New SheetData())
                newSheetPart.Worksheet.Save()

                Dim sheets As Sheets = spreadSheet.WorkbookPart.Workbook.GetFirstChild(Of Sheets)()
                ' The relationship id links the Sheet entry to the part just added, so it must
                ' come from this same workbook part.
                Dim relationshipId As String = spreadSheet.WorkbookPart.GetIdOfPart(newSheetPart)

                ' Get a unique ID for the new sheet.
                Dim sheetId As UInteger = 1
                ' Sheet ids must be unique, so the new id is one above the highest id present, not
                ' the sheet count. With ids 1 and 3 the new sheet gets 4, and an empty list keeps
                ' id 1.
                If sheets.Elements(Of Sheet)().Count() > 0 Then
                    sheetId = sheets.Elements(Of Sheet) _
                        (). _
                        Select(Function(s) s.SheetId.Value). _
                        Max + 1
                End If

                ' The visible name follows the id, so id 4 gives "Sheet4".
                Dim sheetName As String = "Sheet" & sheetId

                ' Append the new worksheet and associate it with the workbook.
                Dim sheet As New Sheet()
                sheet.Id = relationshipId
                sheet.SheetId = sheetId
                sheet.Name = sheetName
                sheets.Append(sheet)
                ' Saving the workbook persists the appended Sheet entry; without it the part
                ' exists but no tab points to it.
                spreadSheet.WorkbookPart.Workbook.Save()
            End Using
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InsertWorksheet")
        End Try
    End Sub

    ''' <summary>
    ''' Streams the CSV file that sits beside InputFileName into that workbook's existing worksheet
    ''' parts, filling them in order and writing each field as a string cell. RowLimiter counts rows
    ''' in the current part and sheetCounter indexes the part being filled.
    ''' </summary>
    Public Sub ExportContentsToExcelUsingCSV()
        Dim RowLimiter As Long = 0
        Dim sheetCounter As Long = 0
        Try
            'Open the Excel Export File that was generated using the Grid Rows
            Using doc As SpreadsheetDocument = SpreadsheetDocument.Open(InputFileName, True)
                Dim workbookPart As WorkbookPart = doc.WorkbookPart
                Dim workSheetParts As New List(Of WorksheetPart)
                ' Copying the parts into a list lets them be taken by position as each one fills.
                workSheetParts = workbookPart.WorksheetParts.Select(Function(a) a).ToList
                Dim worksheetPartItem As WorksheetPart
                If workSheetParts.Count > 0 Then
                    worksheetPartItem = workSheetParts.Item(sheetCounter)
                End If

                ' The writer replaces the part's content, so whatever the sheet held before is
                ' overwritten by the CSV rows.
                Dim ExcelReportwriter As OpenXmlWriter = OpenXmlWriter.Create(worksheetPartItem)
                ExcelReportwriter.WriteStartElement(New Worksheet())
                ExcelReportwriter.WriteStartElement(New SheetData())
                ' The lines come from the report's CSV export, named as the workbook with a CSV
                ' extension.
                Using CSVData As StreamReader = New StreamReader(Path.ChangeExtension(InputFileName, "CSV"))
                    ' Each line opens a Row element that is closed at the end of the loop body,
                    ' after the sheet-limit check.
                    While Not CSVData.EndOfStream
                        Dim CSVline As String()
                        ' we need the array to create cells...so instead of String.Join(),  we are using Select Function. 
                        Dim row As New Row()
                        ExcelReportwriter.WriteStartElement(row)
                        ' Empty fields are kept, so a line such as "a,,b" gives three cells and
                        ' later values stay in their own columns.
                        CSVline = CSVData.ReadLine().Split(New Char() {","c}, StringSplitOptions.None)
                        For Each CSVValue As String In CSVline.Select(Function(a) a)
                            Dim cell As New Cell()
                            ' Every value is stored as literal text, so numbers in the CSV show up
                            ' as text in Excel.
                            cell.DataType = CellValues.String
                            Dim cellValue As New CellValue()
                            cellValue.Text = CSVValue
                            cell.Append(cellValue)
                            ExcelReportwriter.WriteElement(cell)
                        Next
                        ' Once RowLimiter reaches 1,000,000 rows in the current part, writing
                        ' moves on to the next part.
                        RowLimiter = RowLimiter + 1
                        'Row limit per excel sheet.  if record count exceeds...then we need to write content to next sheet.
                        If RowLimiter >= 1000000 Then
                            Dim x = workbookPart.GetIdOfPart(worksheetPartItem)
                            sheetCounter = sheetCounter + 1
                            RowLimiter = 0
                            If sheetCounter > 0 Then
                                If workSheetParts.Count > sheetCounter Then
                                    RowLimiter = 0
                                    worksheetPartItem = workSheetParts.Item(sheetCounter)
                                    ' The current writer is finished and closed before a new
                                    ' writer is created on the next part, because each writer is
                                    ' bound to one part.
                                    ExcelReportwriter.WriteEndElement()
                                    ExcelReportwriter.WriteEndElement()
                                    ExcelReportwriter.Close()
                                    ExcelReportwriter = OpenXmlWriter.Create(worksheetPartItem)
                                    ExcelReportwriter.WriteStartElement(New Worksheet())
                                    ExcelReportwriter.WriteStartElement(New SheetData())
                                    ' The loop body's closing WriteEndElement closes this Row,
                                    ' which keeps start and end elements balanced.
                                    ExcelReportwriter.WriteStartElement(New Row())
                                Else
                                    WriteToLog(Err.Number, "Exiting since there are no more sheets to fill data", MODULE_NAME, "ExportContentsToExcelUsingCSV")
                                    ExcelReportwriter.WriteEndElement()
                                    ExcelReportwriter.WriteEndElement()
                                    ExcelReportwriter.WriteEndElement()
                                    ExcelReportwriter.Close()
                                    Exit Sub
                                End If
                            End If
                        End If
                        ExcelReportwriter.WriteEndElement()
                    End While
                End Using
                ' Closes SheetData and Worksheet of the last part being filled before the writer
                ' is closed.
                ExcelReportwriter.WriteEndElement()
                ExcelReportwriter.WriteEndElement()
                ExcelReportwriter.Close()
            End Using
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ExportContentsToExcelUsingCSV")
        End Try
    End Sub

    ''' <summary>
    ''' Sets RowsPerPage to the Excel grid limit of 1,048,576 rows for "XLS" or "XLSX". Any other
    ''' value leaves RowsPerPage as it was.
    ''' </summary>
    Public Sub GetRowsPerSheetInfo(ByRef XLSFormat As String)
        Try
            Select Case XLSFormat
                Case "XLS", "XLSX"
                    RowsPerPage = 1048576
            End Select
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetRowsPerSheetInfo")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the rows of grd to the class-level ExcelReportwriter, which must already be
    ''' positioned inside an open SheetData. It can be called repeatedly for successive grids: the
    ''' flags keep the preamble and column headers to one copy, while AddedRowIndex, StartIndex and
    ''' EvalCounter carry over between calls.
    ''' </summary>
    Public Sub AppendDataFromGridView(grd As DataGridView)
        Dim sb As New StringBuilder
        Try
            If IsProductInfoWritten = False Then
                IsProductInfoWritten = True
                'Output product information.
                Dim rowProdInfo As New Row()
                ExcelReportwriter.WriteStartElement(rowProdInfo)

                Dim cellProduct As New Cell()
                cellProduct.DataType = CellValues.String
                Dim cellProductValue As New CellValue()
                ' The single cell holds the product name, " v", the version, " , " and the current
                ' date and time.
                cellProductValue.Text = Productname & " v" & productVersion & " , " & Date.Now
                cellProduct.Append(cellProductValue)
                ExcelReportwriter.WriteElement(cellProduct)
                ExcelReportwriter.WriteEndElement()

                'output empty row
                Dim rowEmpty As New Row()
                ' An empty row separates the product line from the report headers.
                ExcelReportwriter.WriteStartElement(rowEmpty)
                ExcelReportwriter.WriteEndElement()
                rowProdInfo = Nothing
                cellProductValue = Nothing
                cellProduct = Nothing
                rowEmpty = Nothing
            End If


            If IsHeaderWritten = False Then
                IsHeaderWritten = True
                Dim HeaderValue As String = String.Empty
                Dim rowHead As New Row()
                ' Each ReportHeaders entry becomes its own one-cell row reading "Key: Value", and
                ' one empty row follows the last entry.
                For Each HeaderKey As String In ReportHeaders.Keys
                    Dim cellValue As New CellValue
                    Dim rowHeaderInfo As New Row()
                    Dim cellHeader As New Cell
                    ExcelReportwriter.WriteStartElement(rowHeaderInfo)
                    ReportHeaders.TryGetValue(HeaderKey, HeaderValue)
                    cellHeader.DataType = CellValues.String
                    cellValue.Text = HeaderKey & ": " & HeaderValue
                    cellHeader.Append(cellValue)
                    ExcelReportwriter.WriteElement(cellHeader)
                    ExcelReportwriter.WriteEndElement()    'MAIN row
                    cellValue = Nothing
                    rowHeaderInfo = Nothing
                    cellHeader = Nothing
                Next
                ExcelReportwriter.WriteStartElement(rowHead)
                ExcelReportwriter.WriteEndElement()
                rowHead = Nothing
            End If

            'Output column headers
            If IsReportInitialized = False Then
                ' IsReportInitialized is cleared again on sheet rollover, so each new sheet
                ' repeats the column headers.
                IsReportInitialized = True
                Dim rowInfo As New Row()
                ExcelReportwriter.WriteStartElement(rowInfo)
                ' The grid gets one header cell per column in column order, matching the data
                ' cells written below.
                For Each col As DataGridViewColumn In grd.Columns
                    Dim cellColHead As New Cell
                    cellColHead.DataType = CellValues.String
                    Dim cellColHeadValue As New CellValue
                    cellColHeadValue.Text = col.HeaderText.ToString
                    cellColHead.Append(cellColHeadValue)
                    ExcelReportwriter.WriteElement(cellColHead)
                    cellColHead = Nothing
                    cellColHeadValue = Nothing

                Next
                rowInfo = Nothing
                ExcelReportwriter.WriteEndElement()
            End If

            For Each row As DataGridViewRow In grd.Rows
                ' Once the evaluation limit is hit, EvalLimiter stays set, so this call and any
                ' later call write no further rows.
                If Not EvalLimiter Then
                    Dim rowObj As New Row()
                    ExcelReportwriter.WriteStartElement(rowObj)
                    For i As Integer = 0 To grd.Columns.Count - 1
                        If DataAvailable = False Then
                            DataAvailable = True
                        End If
                        Dim cell As New Cell()
                        cell.DataType = CellValues.String
                        Dim cellValue As New CellValue()
                        ' Null and DBNull values become empty cells, so every row keeps one cell
                        ' per column and later values stay aligned.
                        If row.Cells.Item(i).Value Is Nothing OrElse IsDBNull(row.Cells.Item(i).Value) Then
                            sb.Length = 0
                            sb.Append("")
                        Else
                            sb.Append(row.Cells.Item(i).Value.ToString)
                        End If
                        cellValue.Text = sb.ToString
                        cell.Append(cellValue)
                        ExcelReportwriter.WriteElement(cell)
                        ' The builder is cleared after each cell so that values from one cell
                        ' don't carry into the next.
                        sb.Length = 0
                        cell = Nothing
                        cellValue = Nothing
                    Next
                    rowObj = Nothing
                    ' AddedRowIndex counts data rows on the current sheet across calls; product,
                    ' header and column-header rows are not counted.
                    AddedRowIndex += 1

                    'Max possible row count in an excel sheet.  if record count exceeds...then we need to write content to next sheet.
                    If AddedRowIndex >= RowsPerPage Then
                        ' With RowsPerPage at 1,048,576, the 1,048,576th data row on a sheet moves
                        ' StartIndex to the next sheet position.
                        StartIndex += 1
                        AddedRowIndex = 0
                        If StartIndex > 0 Then
                            ' Rollover goes on only while Items.Count exceeds StartIndex;
                            ' otherwise the export logs and exits.
                            If Items.Count > StartIndex Then
                                AddedRowIndex = 0
                                IsReportInitialized = False
                                ' Closes the open Row and SheetData and then the writer before
                                ' InsertNewSheetAndUpdateSheetsIndex is called. This method then
                                ' writes through ExcelReportwriter again as if it points at a
                                ' fresh sheet.
                                ExcelReportwriter.WriteEndElement()
                                ExcelReportwriter.WriteEndElement()
                                ExcelReportwriter.Close()
                                InsertNewSheetAndUpdateSheetsIndex()
                                If IsReportInitialized = False Then
                                    IsReportInitialized = True
                                    'Output column headers
                                    Dim rowInfo As New Row()
                                    ExcelReportwriter.WriteStartElement(rowInfo)
                                    For Each col As DataGridViewColumn In grd.Columns
                                        Dim cellColHead As New Cell
                                        cellColHead.DataType = CellValues.String
                                        Dim cellColHeadValue As New CellValue
                                        cellColHeadValue.Text = col.HeaderText.ToString
                                        cellColHead.Append(cellColHeadValue)
                                        ExcelReportwriter.WriteElement(cellColHead)
                                        cellColHead = Nothing
                                        cellColHeadValue = Nothing

                                    Next
                                    ExcelReportwriter.WriteEndElement()
                                    rowInfo = Nothing
                                End If
                                ' This Row is started so that the end element after this block has
                                ' an open Row to close.
                                ExcelReportwriter.WriteStartElement(New Row())
                            Else
                                WriteToLog(Err.Number, "Exiting since there are no more sheets to fill data", MODULE_NAME, "AppendDataFromGridView")
                                Exit Sub
                            End If
                        End If
                    End If
                    ExcelReportwriter.WriteEndElement()
                    ' Each written row counts towards EVAL_RECORD_COUNT. With a limit of 100, the
                    ' 100th row sets EvalLimiter and ends the loop.
                    If IsEval Then  'common check for both Evaluation and (NFR or Consulting with License string in INI for record count limiter) 
                        EvalCounter = EvalCounter + 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit For
                        End If
                    ElseIf LicenseType = "NFR License" Or LicenseType = "Consulting License" Then
                        ' For these license types a count of -1 means no limit, so rows are not
                        ' counted.
                        If EVAL_RECORD_COUNT <> -1 Then  'Only diff is in the INI. Add RecordCount with a value to controll the NFR member
                            EvalCounter = EvalCounter + 1
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                Exit For
                            End If
                        End If
                    End If
                End If
                ' The builder is reset for every grid row, including rows skipped by EvalLimiter.
                sb.Length = 0
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AppendDataFromGridView")
        End Try
    End Sub

End Class
