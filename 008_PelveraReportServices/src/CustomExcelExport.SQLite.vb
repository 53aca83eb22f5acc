' Streams records from a SQLite data reader into an OpenXML spreadsheet through the class's
' forward-only writer, closes the finished report, and can build an empty starter workbook. For
' each record, the append routine first scans the values to pick one highlight style for the row,
' then writes every cell, optionally blanking values repeated from the previous row. Before the
' records, it writes a product line, report header rows and a heading row, each guarded by a
' class-level flag. It shares class state across calls and sheets: the writer, the flags, the
' per-sheet row counter, the stored previous-row values and the evaluation counters.
' EndReportProcessing closes the elements still open and the document, so it must follow the last
' append.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Partial Public Class CustomExcelExport

    ''' <summary>
    ''' Append DataReader Filled with the data. DataReader can be
    ''' SqliteData reader.
    ''' </summary>
    ''' <param name="dataReader"></param>
    ''' <param name="Headers"></param>
    ''' <remarks></remarks>
    Public Sub AppendDatareaderforSQLite(dataReader As SQLite.SQLiteDataReader,
                                Headers As List(Of String), Optional ByVal IsHighlightNeeded As Boolean = False,
                                Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing,
                                Optional ByVal Columnkey As String = "",
                                Optional ByVal ItemstoHiglight As List(Of String) = Nothing,
                                Optional ByVal PermissionstoHighlight As List(Of String) = Nothing,
                                Optional ByVal AccounttoHighlight As List(Of String) = Nothing,
                                Optional ByVal ItemstoHighlightwithBackColor As Dictionary(Of String, String) = Nothing,
                                Optional ByVal IncludeGrouping As Boolean = False)
        ' Holds the last row count pushed to the progress status, so the status text is rebuilt
        ' only when AddedRowIndex has moved on.
        Dim counter As Long = 1
        Dim headerText As StringBuilder = New StringBuilder()
        Dim IsMatchingItemfound As Boolean = False
        Dim IsMatchingitemforComment As Boolean = False
        Dim IsMatchingPermissionfound As Boolean = False
        Dim IsMatchingAccountfound As Boolean = False
        Dim MyComment As String = String.Empty
        ' Filled from the keys of the color dictionary once per call, so the per-cell search runs
        ' over a plain list.
        Dim ColumnstoHighlightwithColor As New List(Of String)
        ' Holds the color chosen by the latest color match; it is read when the row's cells are
        ' styled.
        Dim ColumnHighlightColor As String = "red"
        Dim IsMatchingforcolor As Boolean = False
        Dim Groupbychanged As Boolean = False
        ' Counts "Modified" color matches across the rows of this call only, because it starts at
        ' zero on every call.
        Dim Numbers As Integer = 0
        ' Stays False in this method and is passed unchanged to both value-matching helpers.
        Dim Highlightallitems As Boolean = False
        Dim IsMatchingfoundStyleapplied As Boolean = False
        Dim ColumnstoHighlightwithBackColor As New List(Of String)
        Try
            'Write Product information once
            If Not IsProductInfoWritten Then
                IsProductInfoWritten = True
                'Add a new Row object to the Sheet Data
                Dim Row1 As Row = New Row()
                ExcelReportwriter.WriteStartElement(Row1)

                Dim Cell As Cell = New Cell()
                Cell.DataType = CellValues.String
                Cell.StyleIndex = 14
                Dim Celldata As CellValue = New CellValue()
                ' The text joins the product name, " v", the version, " , " and the current local
                ' date and time converted to text.
                Celldata.Text = Productname + " v" + productVersion + " , " + DateTime.Now
                Cell.Append(Celldata)
                'call the writeelement method of the open xml writer. pass the cell defined above
                ExcelReportwriter.WriteElement(Cell)

                ExcelReportwriter.WriteEndElement()
                'Leave Empty Row
                Dim Row As Row = New Row()
                ExcelReportwriter.WriteStartElement(Row)
                ExcelReportwriter.WriteEndElement()
                Cell = Nothing : Celldata = Nothing : Row = Nothing : Row1 = Nothing
            End If

            '*******************Write Report Header**********************
            If Not IsHeaderWritten Then
                IsHeaderWritten = True
                Dim myrowReportHeader As Row = New Row()
                Dim myCellReportHeader As Cell
                Dim CellValueReportHeader As CellValue
                Dim headervaluename As String = String.Empty
                ' Each report header entry gets its own single-cell row, for example key "Server"
                ' with value "S1" gives "Server: S1"; the value is always found because the key
                ' comes from the same dictionary.
                For Each headerkey As String In ReportHeaders.Keys
                    myCellReportHeader = New Cell()
                    CellValueReportHeader = New CellValue()
                    myCellReportHeader.StyleIndex = 14
                    myrowReportHeader = New Row()
                    ExcelReportwriter.WriteStartElement(myrowReportHeader)
                    ReportHeaders.TryGetValue(headerkey, headervaluename)
                    myCellReportHeader.DataType = CellValues.String
                    CellValueReportHeader.Text = headerkey + ": " + headervaluename
                    myCellReportHeader.Append(CellValueReportHeader)
                    ExcelReportwriter.WriteElement(myCellReportHeader)
                    ExcelReportwriter.WriteEndElement()
                    CellValueReportHeader = Nothing : myrowReportHeader = Nothing : myCellReportHeader = Nothing
                Next
                'Leave Empty Row
                Dim RowSapce As Row = New Row()
                ExcelReportwriter.WriteStartElement(RowSapce)
                ExcelReportwriter.WriteEndElement()
                RowSapce = Nothing
            End If
            ' The heading row is written once per sheet, because the flag is cleared again when
            ' the output moves to a new sheet. The second argument is True only when highlighting
            ' uses the item, permission and account lists rather than a color dictionary.
            If Not IsReportInitialized Then
                IsReportInitialized = True
                'Append Highlight comments
                WriteHeadingRow(Headers, IsHighlightNeeded AndAlso ItemstoHighlightwithColor Is Nothing AndAlso ItemstoHighlightwithBackColor Is Nothing)
            End If
            'Check Whether item is to Highlight
            'If yes Change cell color of Specified Column
            If IsHighlightNeeded And Not IsNothing(ItemstoHighlightwithColor) Then
                For Each key As String In ItemstoHighlightwithColor.Keys
                    ColumnstoHighlightwithColor.Add(key)
                Next
            End If
            If IsHighlightNeeded And Not IsNothing(ItemstoHighlightwithBackColor) Then
                For Each key As String In ItemstoHighlightwithBackColor.Keys
                    ColumnstoHighlightwithBackColor.Add(key)
                Next
            End If

            ' Each record takes two passes over Headers: the first chooses one style for the whole
            ' row, the second writes the cells with it.
            While dataReader.Read()
                Dim myRow As Row = New Row()
                ExcelReportwriter.WriteStartElement(myRow)
                For Each header As String In Headers
                    ' The flags are reset for each header, and any flag that is set is followed by
                    ' Exit For, so after this pass at most one of the three is True and it comes
                    ' from the first matching column.
                    IsMatchingItemfound = False
                    IsMatchingforcolor = False
                    IsMatchingfoundStyleapplied = False
                    If IsHighlightNeeded AndAlso Not IsNothing(ItemstoHighlightwithColor) Then
                        ' The first color key, in dictionary key order, that the helper reports as
                        ' matching wins; its dictionary value becomes the row color.
                        Dim matchingitem As String = ColumnstoHighlightwithColor.Where(Function(x) IsListContaningValue(dataReader.Item(header).ToString, x, header, Columnkey, Highlightallitems)).FirstOrDefault
                        If matchingitem IsNot Nothing Then
                            IsMatchingforcolor = True
                            ' For a "Modified" match, the counter cycles through four steps. The
                            ' first and second matches use the dictionary color, the third uses
                            ' Black, and the fourth uses Black and resets the counter to 0, so the
                            ' fifth match behaves like the first.
                            If String.Equals("Modified", matchingitem, StringComparison.InvariantCultureIgnoreCase) Then
                                Numbers = Numbers + 1
                                If Numbers = 3 Then
                                    ColumnHighlightColor = "Black"
                                ElseIf Numbers = 4 Then
                                    ColumnHighlightColor = "Black"
                                    Numbers = 0
                                Else
                                    ColumnHighlightColor = ItemstoHighlightwithColor(matchingitem)
                                End If
                            Else
                                ColumnHighlightColor = ItemstoHighlightwithColor(matchingitem)
                            End If
                            Exit For
                        End If
                    ElseIf IsHighlightNeeded AndAlso (IsListContaningItem(dataReader.Item(header).ToString, ItemstoHiglight, header, IsMatchingitemforComment) _
Or IsListContaningPermissioons(dataReader.Item(header).ToString, PermissionstoHighlight, header, IsMatchingPermissionfound) _
Or IsListContaningselectedAccounts(dataReader.Item(header).ToString, AccounttoHighlight, header, IsMatchingAccountfound)) Then
                        IsMatchingItemfound = True
                        Exit For
                    End If
                    If IsHighlightNeeded AndAlso Not IsNothing(ItemstoHighlightwithBackColor) Then
                        ' A back-color match applies the same style index, 15, whichever
                        ' dictionary key matched.
                        Dim matchingitem As String = ColumnstoHighlightwithBackColor.Where(Function(x) IsValueContainingInListForBackColor(dataReader.Item(header).ToString, x, header, Columnkey, Highlightallitems)).FirstOrDefault
                        If Not matchingitem Is Nothing Then
                            Dim Colr = ItemstoHighlightwithBackColor.Item(matchingitem)
                            IsMatchingfoundStyleapplied = True
                            Exit For
                        End If
                    End If
                Next
                'Populate Rows

                Dim iteratorIndex As Integer = 0
                ' Cleared for each row; once one column differs from the stored previous row,
                ' every later column in that row is written in full.
                Groupbychanged = False

                For Each header As String In Headers
                    If Not counter = AddedRowIndex Then
                        counter = AddedRowIndex
                        ExportProgStatus.taskStatus = String.Format("Written records {0}", AddedRowIndex.ToString)
                    End If
                    ' Cancellation is checked before every cell and leaves the method at once,
                    ' without the steps that follow for the row.
                    If ExportProgStatus.isTaskCancel Then Exit Sub

                    Dim myCell1 As Cell = New Cell()
                    myCell1.DataType = CellValues.String
                    Dim myCellvalue As CellValue = New CellValue()

                    'Append Header and element.
                    headerText.Append(dataReader.Item(header).ToString())

                    If IsMatchingItemfound Then
                        myCell1.StyleIndex = 1
                    End If

                    If IsMatchingforcolor Then
                        ' The color name is compared case-sensitively with four names, for example
                        ' "Green" gives style 7; any other name leaves the cell's style unset.
                        If ColumnHighlightColor = "Red" Then
                            myCell1.StyleIndex = 1
                        ElseIf ColumnHighlightColor = "Green" Then
                            myCell1.StyleIndex = 7
                        ElseIf ColumnHighlightColor = "Blue" Then
                            myCell1.StyleIndex = 8
                        ElseIf ColumnHighlightColor = "Black" Then
                            myCell1.StyleIndex = 0
                        End If
                    End If
                    If IsMatchingfoundStyleapplied Then
                        myCell1.StyleIndex = 15
                    End If

                    ' The first row written after ColumnCells is empty fills it with one value per
                    ' header. ColumnCells is not cleared in this method, so the stored values
                    ' carry over to later calls and sheets.
                    If Not ColumnCells.Count = Headers.Count Then
                        myCellvalue.Text = headerText.ToString()
                        myCell1.Append(myCellvalue)
                        ExcelReportwriter.WriteElement(myCell1)
                        ColumnCells.Add(header, dataReader.Item(header).ToString)
                    Else
                        'Use the Stored Column Cell Data fo Populating the Rows
                        If Groupbychanged = False Then
                            ' With grouping, leading cells that equal the stored previous row are
                            ' written blank until the first difference. For example, after the row
                            ' A, X, 1 the row A, Y, 2 is written as "", Y, 2, and the 2 is written
                            ' because Groupbychanged is already True.
                            If IncludeGrouping = True AndAlso ColumnCells.Keys(iteratorIndex) = header AndAlso ColumnCells(header) = dataReader.Item(header).ToString Then
                                myCellvalue.Text = ""
                                myCell1.Append(myCellvalue)
                                ExcelReportwriter.WriteElement(myCell1)
                            Else
                                myCellvalue.Text = headerText.ToString()
                                myCell1.Append(myCellvalue)
                                ExcelReportwriter.WriteElement(myCell1)
                                Groupbychanged = True
                            End If
                        Else
                            myCellvalue.Text = headerText.ToString()
                            myCell1.Append(myCellvalue)
                            ExcelReportwriter.WriteElement(myCell1)
                        End If

                        ' The stored value for this column is replaced with the current one, so
                        ' the next row is compared with this row.
                        If ColumnCells.Keys(iteratorIndex) = header Then
                            ColumnCells.Remove(header)
                            ColumnCells.Add(header, dataReader.Item(header).ToString)
                        End If
                    End If

                    iteratorIndex = iteratorIndex + 1
                    ' The builder holds only the current cell's text, so it is emptied after each
                    ' cell.
                    headerText.Length = 0
                    myCell1 = Nothing : myCellvalue = Nothing
                Next header

                ' The comment is added as an extra cell after the last header column, only for
                ' list-based matches and only when no back-color dictionary was given.
                If IsMatchingItemfound AndAlso ItemstoHighlightwithBackColor Is Nothing Then
                    MyComment = GetHighlightcomments(IsMatchingitemforComment, IsMatchingPermissionfound, IsMatchingAccountfound)
                    If Not String.IsNullOrEmpty(MyComment) Then
                        Dim myCellcomment As Cell = New Cell()
                        myCellcomment.DataType = CellValues.String
                        Dim myCellValuecomment As CellValue = New CellValue()
                        myCellValuecomment.Text = MyComment
                        myCellcomment.Append(myCellValuecomment)
                        myCellcomment.StyleIndex = 1
                        ExcelReportwriter.WriteElement(myCellcomment)
                    End If
                End If

                myRow = Nothing

                ' AddedRowIndex counts rows on the current sheet; reaching RowsPerPage triggers a
                ' move to the next sheet.
                AddedRowIndex += 1
                'Process the page after every RowsPerPage Rows.
                If AddedRowIndex >= RowsPerPage Then
                    ' Get the relationship ID, based on the position of the table
                    Dim relId As String = workbookPart.GetIdOfPart(worksheetPartItem)

                    'Write the pagecontent and relation info to corresponding worksheet
                    StartIndex += 1
                    AddedRowIndex = 0
                    ' The move happens only while Items has an entry beyond the new StartIndex;
                    ' otherwise the export stops.
                    If StartIndex > 0 AndAlso Items.Count > StartIndex Then
                        AddedRowIndex = 0
                        IsReportInitialized = False
                        '' write the end of sheet data and worksheet elements
                        ExcelReportwriter.WriteEndElement()
                        ExcelReportwriter.WriteEndElement()
                        ExcelReportwriter.Close()

                        'Create WorkSheet
                        InsertNewSheetAndUpdateSheetsIndex()

                        If Not IsReportInitialized Then
                            IsReportInitialized = True
                            ' Titles on later sheets are the first sheet's.
                            WriteHeadingRow(Headers, IsHighlightNeeded AndAlso ItemstoHighlightwithColor Is Nothing AndAlso ItemstoHighlightwithBackColor Is Nothing)
                        End If
                        ' This opens a row so that the end-element call after this block closes an
                        ' element on the new sheet; the result is an empty row right after the
                        ' heading row.
                        ExcelReportwriter.WriteStartElement(New Row())
                    Else
                        'Log the information that Way out of StartIndex
                        WriteToLog(Err.Number, "Exiting since there are no more sheets to fill data", MODULE_NAME, "AppendDatareaderforSQL")
                        ' No sheet is left to receive data, so no further records are read.
                        Exit Sub
                    End If
                End If
                ExcelReportwriter.WriteEndElement()

                ' In evaluation mode, EvalCounter keeps counting across calls, and reaching
                ' EVAL_RECORD_COUNT sets EvalLimiter and stops reading.
                If IsEval Then
                    EvalCounter = EvalCounter + 1
                    If EvalCounter >= EVAL_RECORD_COUNT Then
                        EvalLimiter = True
                        Exit While
                    End If
                Else
                    ' These two license types get the same row cap, unless EVAL_RECORD_COUNT is
                    ' -1, which disables it.
                    If LicenseType = "NFR License" Or LicenseType = "Consulting License" Then
                        If EVAL_RECORD_COUNT <> -1 Then
                            EvalCounter = EvalCounter + 1
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                Exit While
                            End If
                        End If
                    End If
                End If
                headerText.Length = 0
            End While
        Catch ex As Exception
            ' Errors are only logged, so the caller gets no exception and the writer may stop
            ' partway through a row.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AppendDatareaderforSQLite")
        End Try
    End Sub
    ''' <summary>
    ''' Used to end report processing
    ''' </summary>
    ''' <param name="legends"></param>
    ''' <remarks></remarks>
    Public Sub EndReportProcessing(Optional ByVal legends As String = "")
        Dim legenddetails As String = ""
        Dim headerText As StringBuilder = New StringBuilder()
        Try
            ' The legend block is skipped when legends equals the empty string; the default
            ' argument gives exactly that.
            If Not String.Equals(String.Empty, legends, StringComparison.InvariantCultureIgnoreCase) Then
                '*********************Including Comment details*************************
                'Add a new Row
                Dim RowComment As Row = New Row()
                ' A blank row separates the data from the legend row.
                ExcelReportwriter.WriteStartElement(RowComment)
                ExcelReportwriter.WriteEndElement()
                'Following code is responsible for including comment detail
                legenddetails = legends
                ExcelReportwriter.WriteStartElement(New Row())
                'Add a new Cell
                Dim CommentCell As Cell = New Cell()
                CommentCell.DataType = CellValues.String
                'Add a value to the Cell
                Dim CellValuecomment As CellValue = New CellValue()
                headerText.Append(legenddetails.ToString())
                CellValuecomment.Text = headerText.ToString()

                CommentCell.Append(CellValuecomment)
                ExcelReportwriter.WriteElement(CommentCell)
                ExcelReportwriter.WriteEndElement()
            End If

            ' These close the SheetData and Worksheet elements left open by the append routine, so
            ' they must match the elements still open.
            ExcelReportwriter.WriteEndElement()  'Add end of SheetData
            ExcelReportwriter.WriteEndElement() ' Add the End of Worksheet Element

            ' Close the writer
            ExcelReportwriter.Close()
            ' The writer is disposed and the document closed, so this is called once, after the
            ' last append.
            ExcelReportwriter.Dispose()
            myDoc.Close()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EndReportProcessing")
        End Try
    End Sub

    ''' <summary>
    ''' Create Basic Excel Work books
    ''' </summary>
    ''' <param name="filepath"></param>
    ''' <remarks></remarks>
    Public Sub CreateSpreadsheetWorkbook(filepath As String)
        ' Create a spreadsheet document by supplying the filepath.
        ' By default, AutoSave = true, Editable = true, and Type = xlsx.
        Try
            Dim spreadsheetDocument As SpreadsheetDocument = spreadsheetDocument.Create(filepath, SpreadsheetDocumentType.Workbook)

            ' Add a WorkbookPart to the document.
            Dim workbookpart As WorkbookPart = spreadsheetDocument.AddWorkbookPart()
            workbookpart.Workbook = New Workbook()

            ' Add a WorksheetPart to the WorkbookPart.
            Dim worksheetPart As WorksheetPart = workbookpart.AddNewPart(Of WorksheetPart)()
            ' The worksheet starts with an empty SheetData.
            worksheetPart.Worksheet = New Worksheet(New SheetData())

            ' Add Sheets to the Workbook.
            Dim sheets As Sheets = spreadsheetDocument.WorkbookPart.Workbook.AppendChild(New Sheets())

            ' Append a new worksheet and associate it with the workbook.
            Dim sheet As Sheet = New Sheet()
            ' The relationship ID links the sheet entry in the workbook to its worksheet part.
            sheet.Id = spreadsheetDocument.WorkbookPart.GetIdOfPart(worksheetPart)
            sheet.SheetId = 1
            ' With SheetId 1, the name becomes "Sheet1".
            sheet.Name = "Sheet" + sheet.SheetId.ToString
            sheets.Append(sheet)


            ' The workbook is saved before the styles part is added, and the stylesheet is saved
            ' separately.
            workbookpart.Workbook.Save()
            ' Add Part for Customized Stylesheet
            Dim workbookstylespart As WorkbookStylesPart = workbookpart.AddNewPart(Of WorkbookStylesPart)()
            workbookstylespart.Stylesheet = GenerateDefaultWorkbookStylesPart()
            workbookstylespart.Stylesheet.Save()

            ' Close the document.
            spreadsheetDocument.Close()
        Catch ex As Exception
            ' Failures are logged and not rethrown, so the caller cannot tell whether the file was
            ' created.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CreateSpreadsheetWorkbook")
        End Try

    End Sub
End Class
