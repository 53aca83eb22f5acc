' Streams DataTable contents into an Excel workbook through a shared OpenXmlWriter, and manages
' the workbook's worksheets. AppendDataFromDataTable can be called repeatedly. Class-level flags
' make the product line, custom header lines and column header row appear once. AddedRowIndex
' counts data rows so that, when RowsPerPage is reached, the writer is closed and
' InsertNewSheetAndUpdateSheetsIndex reopens the document, adds a sheet and points a new writer at
' the worksheet part chosen by StartIndex. The writer, myDoc, workbookPart, Items and
' worksheetPartItem are shared state that these methods read and replace in turn. The two delete
' methods remove a named sheet together with the defined names that refer to it.
Imports System.Text
Imports System.Security
Imports System.IO
Imports System.Data.SQLite
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports System.Linq

Partial Public Class CustomExcelExport
    '//Logging SrcFileName

    Public Sub AppendDataFromDataTable(ByVal grd As DataTable)

        ' Val is reused for every cell and cleared after each one, so no text carries over from
        ' one cell into the next.
        Dim Val As New StringBuilder

        Try
            '//start
            '////Write product information
            If Not IsProductInfoWritten Then
                ' The flag is set before writing so later calls skip the product line; the sheet
                ' switch does not reset it, so only the first sheet gets this line.
                IsProductInfoWritten = True
                Dim xRow1 As New DocumentFormat.OpenXml.Spreadsheet.Row

                ExcelReportwriter.WriteStartElement(xRow1)

                Dim xCell As New DocumentFormat.OpenXml.Spreadsheet.Cell()
                xCell.DataType = Spreadsheet.CellValues.String
                Dim xcellvalue As New Spreadsheet.CellValue()
                ' Product name, version and the current local date and time go into a single text
                ' cell, followed by an empty row as a spacer.
                xcellvalue.Text = Productname & " v" & productVersion & " , " & DateTime.Now
                xCell.Append(xcellvalue)
                ExcelReportwriter.WriteElement(xCell)
                ExcelReportwriter.WriteEndElement()

                Dim xRow As New DocumentFormat.OpenXml.Spreadsheet.Row
                ExcelReportwriter.WriteStartElement(xRow)
                ExcelReportwriter.WriteEndElement()
            End If

            '////Write custom header informations
            If Not IsHeaderWritten Then
                IsHeaderWritten = True

                ' One row per ReportHeaders entry, each a single cell "key: value", then an empty
                ' spacer row; like the product line this is written once per export.
                For Each key As String In ReportHeaders.Keys
                    Dim xRow As New DocumentFormat.OpenXml.Spreadsheet.Row
                    ExcelReportwriter.WriteStartElement(xRow)
                    Dim value As String = String.Empty
                    ReportHeaders.TryGetValue(key, value)

                    Dim xCell As New DocumentFormat.OpenXml.Spreadsheet.Cell()
                    xCell.DataType = Spreadsheet.CellValues.String
                    Dim xcellvalue As New Spreadsheet.CellValue()
                    xcellvalue.Text = key & ": " & value
                    xCell.Append(xcellvalue)
                    ExcelReportwriter.WriteElement(xCell)
                    ExcelReportwriter.WriteEndElement()
                Next

                Dim xRow1 As New DocumentFormat.OpenXml.Spreadsheet.Row
                ExcelReportwriter.WriteStartElement(xRow1)
                ExcelReportwriter.WriteEndElement()
            End If

            '//Stop

            If Not IsReportInitialized Then
                ' IsReportInitialized marks that the column header row exists on the current
                ' sheet; the page rollover below clears and sets it again so each new sheet gets
                ' its own header row.
                IsReportInitialized = True
                Dim Value As New StringBuilder
                Dim xRow As New DocumentFormat.OpenXml.Spreadsheet.Row
                ExcelReportwriter.WriteStartElement(xRow)

                '//Writing Columns' Header
                For Each xCol As DataColumn In grd.Columns

                    Dim xCell As New DocumentFormat.OpenXml.Spreadsheet.Cell()
                    xCell.DataType = Spreadsheet.CellValues.String
                    Dim xcellvalue As New Spreadsheet.CellValue()
                    ' Header cells hold the DataTable column names in column order, matching the
                    ' order in which data cells are written below.
                    xcellvalue.Text = xCol.ColumnName.ToString
                    xCell.Append(xcellvalue)
                    ExcelReportwriter.WriteElement(xCell)

                Next
                ExcelReportwriter.WriteEndElement()
            End If
            For Each row As DataRow In grd.Rows
                ' Once an evaluation limit has been reached, EvalLimiter makes this call and every
                ' later call skip all remaining rows.
                If Not EvalLimiter Then
                    '// working on each column
                    Dim xRow As New DocumentFormat.OpenXml.Spreadsheet.Row
                    ExcelReportwriter.WriteStartElement(xRow)
                    For i As Integer = 0 To grd.Columns.Count - 1
                        If Not DataAvailable Then DataAvailable = True
                        Dim xCell As New DocumentFormat.OpenXml.Spreadsheet.Cell()
                        ' Every field is written as a string cell holding its ToString text, so
                        ' numbers and dates arrive in Excel as text.
                        xCell.DataType = Spreadsheet.CellValues.String
                        Dim xcellvalue As New Spreadsheet.CellValue()
                        If IsDBNull(row(i).ToString()) Then
                            Val.Length = 0
                            Val.Append("")
                        Else
                            Val.Append(row(i).ToString())
                        End If
                        xcellvalue.Text = Val.ToString
                        xCell.Append(xcellvalue)
                        ExcelReportwriter.WriteElement(xCell)
                        Val.Length = 0
                    Next

                    ' Counts data rows on the current sheet only; header and spacer rows are not
                    ' counted.
                    AddedRowIndex += 1

                    '//if page is full start a new page.
                    If AddedRowIndex >= RowsPerPage Then
                        Dim xId As String = workbookPart.GetIdOfPart(worksheetPartItem)
                        StartIndex += 1
                        AddedRowIndex = 0
                        ' A switch happens only when Items holds a worksheet part at the new
                        ' StartIndex; otherwise the method logs and returns without writing the
                        ' remaining rows.
                        If StartIndex > 0 AndAlso Items.Count > StartIndex Then
                            AddedRowIndex = 0
                            IsReportInitialized = False
                            ' The current data row is still open at this point, so it and
                            ' SheetData are closed before the writer itself is closed for the
                            ' sheet change.
                            ExcelReportwriter.WriteEndElement()    '//Ends the Row
                            ExcelReportwriter.WriteEndElement()    '//Ends the Sheet data
                            ExcelReportwriter.Close()
                            InsertNewSheetAndUpdateSheetsIndex()
                            If Not IsReportInitialized Then
                                IsReportInitialized = True
                                Dim xRow1 As New DocumentFormat.OpenXml.Spreadsheet.Row
                                ExcelReportwriter.WriteStartElement(xRow1)

                                '//Writing Columns' Header

                                For Each xCol As DataColumn In grd.Columns

                                    Dim xCell As New DocumentFormat.OpenXml.Spreadsheet.Cell()
                                    xCell.DataType = Spreadsheet.CellValues.String
                                    Dim xcellvalue As New Spreadsheet.CellValue()
                                    xcellvalue.Text = xCol.ColumnName.ToString
                                    xCell.Append(xcellvalue)
                                    ExcelReportwriter.WriteElement(xCell)

                                Next
                                ExcelReportwriter.WriteEndElement()
                            End If

                            ' Opens an empty row so that the WriteEndElement after this block has
                            ' a row to close, keeping start and end calls paired on the new
                            ' writer.
                            ExcelReportwriter.WriteStartElement(New Spreadsheet.Row)
                        Else
                            WriteToLog(Err.Number, "Exiting since there are no more sheets to fill data", MODULE_NAME, "AppendDatafromDataTable") : Exit Sub
                        End If

                    End If

                    ' Closes the data row just written, or the placeholder row opened after a
                    ' sheet switch.
                    ExcelReportwriter.WriteEndElement()

                    ' Evaluation runs stop after EVAL_RECORD_COUNT rows counted across all calls;
                    ' e.g. with a count of 3, the third row sets EvalLimiter and the method
                    ' returns at once.
                    If IsEval Then
                        EvalCounter += 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit Sub
                        End If
                    ElseIf LicenseType = "NFR License" Or LicenseType = "Consulting License" Then
                        ' NFR and Consulting licenses get the same cap, except that an
                        ' EVAL_RECORD_COUNT of -1 turns it off.
                        If EVAL_RECORD_COUNT <> -1 Then
                            EvalCounter += 1
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                Exit Sub
                            End If
                        End If
                    End If

                    Val.Length = 0
                End If
            Next
        Catch ex As Exception
            ' Exceptions are logged and passed on to the caller. The writer may be
            ' left inside an open element.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AppendDataFromDataTable")
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Removes the sheet with the given name from the open myDoc along with its worksheet part, the
    ''' defined names that refer to it and its calculation chain entries, then saves the workbook; a
    ''' name that matches no sheet leaves the document untouched.
    ''' </summary>
    Private Sub DeleteWorksheet(docName As String, sheetName As String)
        Dim wsPart As WorksheetPart
        Dim relId As String = ""

        Dim workbookPart As WorkbookPart = myDoc.WorkbookPart

        Dim sheet As Sheet = workbookPart.Workbook.Descendants(Of Sheet).Where(Function(name) (CType(name, Sheet).Name = sheetName)).FirstOrDefault

        If sheet IsNot Nothing Then

            '// Use the Id property to determine which Worksheet is to be deleted
            relId = CType(sheet.SheetId, String)

            ' The sheet element's Id is the relationship id that leads to its worksheet part,
            ' whereas relId holds the numeric SheetId that calculation chain cells refer to.
            wsPart = workbookPart.GetPartById(CType(sheet.Id, String))
            sheet.Remove()

            '// Delete the worksheet from the SpreadsheetDocument.
            workbookPart.DeletePart(wsPart)


            '// Check for DefindedNames which contain the sheetName delete those names.

            Dim names As DefinedNames = workbookPart.Workbook.Descendants(Of DefinedNames).FirstOrDefault

            If names IsNot Nothing Then

                For Each nm As DefinedName In names.Elements(Of DefinedName)().ToList()
                    ' Any defined name whose text contains the sheet name followed by "!" is
                    ' removed; ToList copies the elements first so removing them does not disturb
                    ' the loop.
                    If nm.Text.Contains(sheetName & "!") Then
                        nm.Remove()
                    End If
                Next
            End If

            Dim calcChain As CalculationChainPart = workbookPart.CalculationChainPart
            If calcChain IsNot Nothing Then
                ' Calculation chain cells store the numeric sheet id, so they are matched against
                ' relId, not the relationship id.
                Dim values = From chain In calcChain.CalculationChain.Descendants(Of CalculationCell)() Where chain.SheetId = relId
                For Each v In values.ToList()
                    v.Remove()
                Next

                ' A calculation chain left with no cells is deleted as a whole part.
                If calcChain.CalculationChain.Count() = 0 Then
                    workbookPart.DeletePart(calcChain)
                End If
            End If

            '// Save the Workbookto the document file..

            workbookPart.Workbook.Save()
        End If


    End Sub
    ''' <summary>
    ''' Performs the same removal as DeleteWorksheet without the calculation chain step; any
    ''' failure, including a name that matches no sheet (sheet is Nothing when SheetId is read), is
    ''' logged and not rethrown.
    ''' </summary>
    Private Sub DeleteAWorkSheet(ByVal docName As String, ByVal sheetName As String)

        Try
            Dim workbookPart As WorkbookPart = myDoc.WorkbookPart

            '// Gettting the sheet Id from the sheetName.
            Dim sheet As Sheet = workbookPart.Workbook.Descendants(Of Sheet).Where(Function(name) (CType(name, Sheet).Name = sheetName)).FirstOrDefault
            Dim Id As String = sheet.SheetId
            Dim wsPart As WorksheetPart

            '// Deleting the worsheet and removing the part from the work sheet.
            wsPart = workbookPart.GetPartById(CType(sheet.Id, String))
            sheet.Remove()
            workbookPart.DeletePart(wsPart)


            Dim definedNamesCollection As DefinedNames = workbookPart.Workbook.Descendants(Of DefinedNames).FirstOrDefault

            If definedNamesCollection IsNot Nothing Then

                For Each definedName As DefinedName In definedNamesCollection.Elements(Of DefinedName)().ToList()
                    '// All defined names in Excel are absolute

                    If definedName.Text.Contains(sheetName & "!") Then
                        '//removing the definedname from the collectionb
                        definedName.Remove()
                    End If
                Next
            End If

            '//saving the worksheet base
            workbookPart.Workbook.Save()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "DeleteAWorkSheet")
        End Try

    End Sub


    ''' <summary>
    ''' Called on a page rollover after the previous writer is closed. myDoc is closed first so
    ''' InsertNewWorksheets can open the file by InputFileName on its own; the document is then
    ''' reopened and workbookPart, Items and worksheetPartItem are refreshed from it.
    ''' </summary>
    Private Sub InsertNewSheetAndUpdateSheetsIndex()

        Try

            myDoc.Close()

            For val As Integer = 1 To 1
                InsertNewWorksheets(InputFileName)
            Next
            Items = workbookPart.WorksheetParts.Select(Function(i) i).ToList

            myDoc = SpreadsheetDocument.Open(InputFileName, True)
            workbookPart = myDoc.WorkbookPart

            Items = workbookPart.WorksheetParts.Select(Function(i) i).ToList
            If Items.Count > 0 Then
                ' StartIndex selects which worksheet part receives the next rows, counted in the
                ' order of WorksheetParts.
                worksheetPartItem = Items(StartIndex)
            End If
            ' The new writer replaces the closed one and leaves Worksheet and SheetData open, so
            ' the caller writes rows into them and must end both elements later.
            ExcelReportwriter = OpenXmlWriter.Create(worksheetPartItem)
            ExcelReportwriter.WriteStartElement(New Worksheet)
            ' When a column count is set, one Column element spans columns 1 through
            ' ExcelColumnCount at width 25; e.g. a count of 8 gives min 1 and max 8.
            If ExcelColumnCount <> 0 Then
                ExcelReportwriter.WriteStartElement(New Columns())
                Dim attributes As New System.Collections.Generic.List(Of DocumentFormat.OpenXml.OpenXmlAttribute)
                attributes.Add(New OpenXmlAttribute("min", Nothing, "1"))
                attributes.Add(New OpenXmlAttribute("max", Nothing, ExcelColumnCount))
                attributes.Add(New OpenXmlAttribute("width", Nothing, "25"))
                attributes.Add(New OpenXmlAttribute("bestFit", Nothing, "1"))

                ExcelReportwriter.WriteStartElement(New Spreadsheet.Column(), attributes)
                ExcelReportwriter.WriteEndElement()
                ExcelReportwriter.WriteEndElement() 'Columns
            End If

            ExcelReportwriter.WriteStartElement(New SheetData)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InsertNewSheetAndUpdateSheetsIndex")
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Opens the file by name in its own Using block, adds a worksheet with empty SheetData and
    ''' registers it in Sheets; disposing the document writes the changes back to the file. Errors
    ''' are logged under "InsertWorksheet" and not rethrown.
    ''' </summary>
    Public Sub InsertNewWorksheets(docName As String)
        Try
            '// Open the SpreadSheet Document to read the newly added worksheet.
            Using document As SpreadsheetDocument = SpreadsheetDocument.Open(docName, True)
                Dim newWorksheetPart As WorksheetPart = document.WorkbookPart.AddNewPart(Of WorksheetPart)()
                newWorksheetPart.Worksheet = New Worksheet(New SheetData())
                newWorksheetPart.Worksheet.Save()

                Dim sheets As Sheets = document.WorkbookPart.Workbook.GetFirstChild(Of Sheets)()
                Dim relationshipId As String = document.WorkbookPart.GetIdOfPart(newWorksheetPart)

                '//Getting max sheet Id and generate a new sheet
                Dim sheetId As UInteger = 1
                If sheets.Elements(Of Sheet)().Count() > 0 Then
                    ' The new SheetId is one above the highest existing id, or 1 when no sheet
                    ' exists; e.g. ids 1, 2 and 5 give 6 and the name "Sheet6".
                    sheetId = sheets.Elements(Of Sheet)().Select(Function(s) s.SheetId.Value).Max() + 1
                End If

                Dim sheetName As String = "Sheet" & sheetId

                '//Append a new worksheet and associate it with the workbook.
                Dim sheet As New Sheet()
                ' The relationship id ties this Sheet entry to the worksheet part added above.
                sheet.Id = relationshipId
                sheet.SheetId = sheetId
                sheet.Name = sheetName
                sheets.Append(sheet)
                document.WorkbookPart.Workbook.Save()
            End Using
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InsertWorksheet")
        End Try


    End Sub
End Class
