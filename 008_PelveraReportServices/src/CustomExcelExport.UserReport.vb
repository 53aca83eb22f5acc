Imports System.Text
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Partial Public Class CustomExcelExport

#Region "Web Methods  Provided for User Report Design/data/design/data"
    ''' <summary>
    ''' The Client has to call this method , if the design is different from data , for large amount of data  
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AppendUserReportDataFromDataTable(ByVal grd As DataTable, ByVal UserReport As String, Optional ByVal ParentExpanderName As String = Nothing, Optional ByVal ChildExpanderName As String = Nothing, Optional ByVal ParentColumnName As String = Nothing, Optional ByVal ChildColumnName As String = Nothing)
        Dim myStr As New StringBuilder
        Dim intResult As Integer = 0
        Dim ParentExpander As Integer = 0
        Dim ChildExpander As Integer = 0
        Dim ParentColumn As Integer = 0
        Dim ChildColumn As Integer = 0
        Try
            'Note These Expander Settings are as close to the OLAP Excel Report
            ' When we build a new kind of export engine then we would have to revisit the design
            'Yet to capture with the Indentation mess that happens with FilledCanvases
            'On the sheet level we have to ensure of the connection between Expander and  the FillCanvas is maintained here also.

            Dim intColIndex As Integer = 0
            ' The method is called repeatedly to append data, so the product line is written
            ' once per workbook and guarded by this flag.
            If Not IsProductInfoWritten Then
                IsProductInfoWritten = True
                Dim prodRow As New Row()
                ExcelReportwriter.WriteStartElement(prodRow)
                Dim prodCell As New Cell With {
                    .DataType = CellValues.String
                }
                Dim prodCellDataVal As New CellValue
                ' DateTime.Now is formatted with the current culture.
                prodCellDataVal.Text = Productname & " v" & productVersion & " , " & DateTime.Now
                prodCell.Append(prodCellDataVal)
                ExcelReportwriter.WriteElement(prodCell)
                ExcelReportwriter.WriteEndElement()

                Dim DateRow As New Row()
                ExcelReportwriter.WriteStartElement(DateRow)
                ' An empty row separates the product line from the report headers.
                ExcelReportwriter.WriteEndElement()
            End If
            If Not IsHeaderWritten Then
                IsHeaderWritten = True
                'this is to hold the new row for filling up DataGridView Columns as Header in Excel 
                For Each item In ReportHeaders.Keys
                    Dim HeaderRow As New Row()
                    ExcelReportwriter.WriteStartElement(HeaderRow)
                    Dim HeaderValue As String = String.Empty
                    ' The key comes from the same dictionary, so TryGetValue always finds it.
                    ReportHeaders.TryGetValue(item, HeaderValue)
                    Dim HeadercellCommonvaluepart As String = item + ": " + HeaderValue
                    Dim HeaderExcelCell As New Cell With {
                        .DataType = CellValues.String
                    }
                    Dim HeaderExcelCellValue As New CellValue
                    HeaderExcelCellValue.Text = HeadercellCommonvaluepart
                    HeaderExcelCell.Append(HeaderExcelCellValue)
                    ExcelReportwriter.WriteElement(HeaderExcelCell)
                    ExcelReportwriter.WriteEndElement()
                Next

                Dim DheaterRow As New Row()
                ExcelReportwriter.WriteStartElement(DheaterRow)
                ' An empty row separates the report headers from the column header row.
                ExcelReportwriter.WriteEndElement()
            End If
            ' The column header row is written once per sheet, and the flag is reset when a
            ' new sheet starts.
            If Not IsReportInitialized Then
                'Later , later capture the Printing attributes.. here we could use this to setup the rowswise exports 
                IsReportInitialized = True
                'this is to hold the new row for filling up DataGridView Columns as Header in Excel 
                Dim myRowStr As New StringBuilder
                Dim HeaderRow As New Row()
                ExcelReportwriter.WriteStartElement(HeaderRow)
                For Each col As DataColumn In grd.Columns
                    Dim HeaderExcelCell As New Cell With {
                        .DataType = CellValues.String
                    }
                    Dim HeaderExcelCellValue As New CellValue
                    'Test Hard coding the value , so that columns shift to the next
                    HeaderExcelCellValue.Text = ""
                    HeaderExcelCell.Append(HeaderExcelCellValue)
                    ExcelReportwriter.WriteElement(HeaderExcelCell)
                Next
                ExcelReportwriter.WriteEndElement()
            End If

            'Then we reach the Data Population loop
            intResult = 0

            'it should be called only if it is Expander Component
            If ParentExpanderName IsNot Nothing Or Not String.IsNullOrEmpty(ParentExpanderName) Then
                ' IndexOf returns -1 for a name that is not a column of grd, and dr.Item(-1)
                ' then throws. The name must be a column of the table.
                ParentExpander = grd.Columns.IndexOf(ParentExpanderName)
            End If

            If ChildExpanderName IsNot Nothing Or Not String.IsNullOrEmpty(ChildExpanderName) Then
                ChildExpander = grd.Columns.IndexOf(ChildExpanderName)
            End If

            If ParentColumnName IsNot Nothing Or Not String.IsNullOrEmpty(ParentColumnName) Then
                If Not String.IsNullOrEmpty(ChildColumnName) Then
                    ' With both column names, the parent marker is read from column 2 and the
                    ' child marker from column 1. ParentColumn is also the first column
                    ' written in data rows, so columns 0 and 1 are left out.
                    ParentColumn = 2
                    ChildColumn = 1
                Else
                    ' With only a parent column name, the marker is read from column 1 and
                    ' column 0 is left out of data rows.
                    ParentColumn = 1
                    ChildColumn = 0
                End If
            End If

            Dim ColumnCount As Integer = 0
            If ChildExpanderName Is Nothing Or String.IsNullOrEmpty(ChildExpanderName) Then
                ' Expander rows span Columns.Count - ColumnCount + 1 cells. With 10 columns
                ' and no child expander, the loop runs 0 to 8, giving 9 cells, the same as
                ' data columns 1 to 9 when ParentColumn is 1. With a child expander it gives 8
                ' cells, matching columns 2 to 9.
                ColumnCount = 2
            Else
                ColumnCount = 3
            End If

            For Each dr As DataRow In grd.Rows
                ' EvalLimiter is not local to this method. Once the cap is reached, rows in
                ' this call and in later calls are skipped.
                If Not EvalLimiter Then
                    Dim IsExpRow As Boolean = False
                    Dim ExcelRow As New Row()
                    Dim ExcelCell As Cell
                    ExcelReportwriter.WriteStartElement(ExcelRow)
                    'Then Add it to the ExcelSheet
                    'Then reach this routine and start populating the sheet
                    intResult += 1
                    ' With no parent expander name, each row logs this message and no expander
                    ' rows are written.
                    If String.IsNullOrEmpty(ParentExpanderName) Then
                        WriteToLog(Err.Number.ToString(), "The parent Expander Name is Empty", MODULE_NAME, "AppendUserReportDataFromDatatable")
                    ElseIf ChildExpanderName Is Nothing Or String.IsNullOrEmpty(ChildExpanderName) Then

                        ' The comparison ignores case. ParentColumnName must be set whenever
                        ' ParentExpanderName is.
                        If dr.Item(ParentColumn).ToString.ToLower = ParentColumnName.ToLower Then
                            For intColIndex = 0 To grd.Columns.Count - ColumnCount
                                ExcelCell = New Cell With {
                                    .DataType = CellValues.String
                                }
                                Dim ExcelCellValue As New CellValue
                                If intColIndex = 0 Then
                                    myStr.Append(dr.Item(ParentExpander).ToString())
                                    ExcelCell.StyleIndex = 15UI
                                Else
                                    myStr.Append("")
                                    ExcelCell.StyleIndex = 15UI
                                End If
                                ExcelCellValue.Text = myStr.ToString
                                ExcelCell.Append(ExcelCellValue)

                                ExcelReportwriter.WriteElement(ExcelCell)
                                ' The builder is shared by all cells and must be cleared after
                                ' each one.
                                myStr.Length = 0
                                ExcelCell = Nothing
                                ExcelCellValue = Nothing
                            Next
                            ' Ends the expander row and opens a fresh Row for the data cells,
                            ' so exactly one Row is open when the data loop starts. That Row
                            ' is closed by the WriteEndElement after the sheet region.
                            ExcelReportwriter.WriteEndElement()
                            'This is also to ensure that for every new set of data after the Parent Expander is set the Indentation happens
                            Dim ChildrowBeforeExp As New Row()
                            ExcelReportwriter.WriteStartElement(ChildrowBeforeExp)
                        End If
                    Else
                        If dr.Item(ParentColumn).ToString.ToLower = ParentColumnName.ToLower Then
                            ' And binds tighter than Or, so this reads as child match Or
                            ' (parent match And first row of this call). The first row of
                            ' every call therefore always gets a parent expander row, even
                            ' without a child match.
                            If dr.Item(ChildColumn).ToString.ToLower = ChildColumnName.ToLower Or dr.Item(ParentColumn).ToString.ToLower = ParentColumnName.ToLower And intResult = 1 Then
                                For intColIndex = 0 To grd.Columns.Count - ColumnCount
                                    ExcelCell = New Cell With {
                                        .DataType = CellValues.String
                                    }
                                    Dim ExcelCellValue As New CellValue
                                    If intColIndex = 0 Then
                                        myStr.Append(dr.Item(ParentExpander).ToString())
                                        ExcelCell.StyleIndex = 15UI
                                    Else
                                        myStr.Append("")
                                        ExcelCell.StyleIndex = 15UI
                                    End If
                                    ExcelCellValue.Text = myStr.ToString
                                    ExcelCell.Append(ExcelCellValue)

                                    ExcelReportwriter.WriteElement(ExcelCell)
                                    myStr.Length = 0
                                    ExcelCell = Nothing
                                    ExcelCellValue = Nothing
                                Next
                                ExcelReportwriter.WriteEndElement()
                                'This is also to ensure that for every new set of data after the Parent Expander is set the Indentation happens
                                Dim ChildrowBeforeExp As New Row()
                                ExcelReportwriter.WriteStartElement(ChildrowBeforeExp)
                            End If

                            ' Unless UserReport is "TRUE" in any case, every parent-matching
                            ' row also gets a child expander row styled 16.
                            If Not UserReport.ToUpper() = "TRUE" Then
                                For intColIndex = 0 To grd.Columns.Count - ColumnCount
                                    ExcelCell = New Cell With {
                                        .DataType = CellValues.String
                                    }
                                    Dim ExcelCellValue As New CellValue
                                    If intColIndex = 0 Then
                                        myStr.Append(dr.Item(ChildExpander).ToString())
                                        ExcelCell.StyleIndex = 16UI
                                    Else
                                        myStr.Append("")
                                        ExcelCell.StyleIndex = 16UI
                                    End If
                                    ExcelCellValue.Text = myStr.ToString
                                    ExcelCell.Append(ExcelCellValue)
                                    ExcelReportwriter.WriteElement(ExcelCell)
                                    myStr.Length = 0
                                    ExcelCell = Nothing
                                    ExcelCellValue = Nothing
                                Next

                                ExcelReportwriter.WriteEndElement()
                                'This is also to ensure that for every new set of data after the Child Expander is set the Indentation happens
                                Dim ChildrowBeforeExp As New Row()
                                ExcelReportwriter.WriteStartElement(ChildrowBeforeExp)
                            End If
                        End If
                    End If

                    For intColIndex = 0 To grd.Columns.Count - 1
                        ' Records that at least one data cell was written.
                        If Not DataAvailable Then DataAvailable = True
                        ExcelCell = New Cell With {
                            .DataType = CellValues.String
                        }
                        Dim ExcelCellValue As New CellValue
                        ' Columns below ParentColumn are not written. When no parent column
                        ' name is given, ParentColumn stays 0 and every column is written.
                        If intColIndex >= ParentColumn Then
                            If IsDBNull(dr.Item(intColIndex).ToString()) Then
                                myStr.Length = 0
                                myStr.Append("")
                            Else
                                ' A Nothing ParentColumnName matches no cell. Once a cell
                                ' matches the parent name, it and all later cells in the row
                                ' get style 17. Earlier cells keep the default style.
                                If ParentColumnName IsNot Nothing AndAlso dr.Item(intColIndex).ToString.ToLower = ParentColumnName.ToLower Then
                                    myStr.Append(dr.Item(intColIndex).ToString()) 'Parent Columns
                                    ExcelCell.StyleIndex = 17UI
                                    IsExpRow = True
                                ElseIf (IsExpRow) Then
                                    myStr.Append(dr.Item(intColIndex).ToString()) 'Child Columns
                                    ExcelCell.StyleIndex = 17UI
                                Else
                                    myStr.Append(dr.Item(intColIndex).ToString()) 'Children of Expanders
                                End If
                                ExcelCellValue.Text = myStr.ToString
                                ExcelCell.Append(ExcelCellValue)
                                ExcelReportwriter.WriteElement(ExcelCell)
                                myStr.Length = 0
                            End If
                        End If
                    Next

#Region "Spawning  New Worksheet"


                    ' Counts rows per sheet. For example, with RowsPerPage 1000 the 1000th
                    ' data row is written before the switch to the next sheet.
                    AddedRowIndex += 1
                    'half way through write excel objects before opening a new sheet
                    'this will open up next shett and start inserting data
                    If AddedRowIndex >= RowsPerPage Then
                        Dim relationshipId As String = workbookPart.GetIdOfPart(worksheetPartItem)
                        StartIndex += 1
                        AddedRowIndex = 0
                        ' Only rolls over when Items holds a worksheet part at the new
                        ' StartIndex. Otherwise the method returns, and the remaining rows of
                        ' grd are not written.
                        If StartIndex > 0 AndAlso Items.Count > StartIndex Then
                            AddedRowIndex = 0
                            ' Resetting this flag makes the block below write the column names
                            ' as the first row of every later sheet. On the first sheet the
                            ' header row has empty cells.
                            IsReportInitialized = False
                            ' The open elements are Worksheet, SheetData and the current Row.
                            ' These two calls close the Row and the SheetData before the
                            ' writer is closed.
                            ExcelReportwriter.WriteEndElement()
                            ExcelReportwriter.WriteEndElement()
                            ExcelReportwriter.Close()
                            InsertNewSheetAndUpdateSheetsIndex()

                            ' this will add header items to the next Worksheet.
                            ' if the report wasn't previously initialized before

                            If Not IsReportInitialized Then
                                'Later , later capture the Printing attributes.. here we could use this to setup the rowswise exports 
                                IsReportInitialized = True
                                'this is to hold the new row for filling up DataGridView Columns as Header in Excel 

                                Dim HeaderRow As New Row()
                                ExcelReportwriter.WriteStartElement(HeaderRow)
                                For Each dc As DataColumn In grd.Columns
                                    If dc.Ordinal < ParentColumn Then Continue For
                                    Dim HeaderExcelCell As New Cell With {
                                        .DataType = CellValues.String
                                    }
                                    Dim HeaderExcelCellValue As New CellValue
                                    HeaderExcelCellValue.Text = dc.ColumnName.ToString()
                                    HeaderExcelCell.Append(HeaderExcelCellValue)
                                    ExcelReportwriter.WriteElement(HeaderExcelCell)
                                Next
                                ExcelReportwriter.WriteEndElement()
                            End If
                            ' Opens an empty Row on the new sheet so the row-closing
                            ' WriteEndElement after this region still has a Row to close.
                            ExcelReportwriter.WriteStartElement(New Row())
                        Else
                            'this will mark the end of the function
                            WriteToLog(Err.Number.ToString(), "Exiting since there are no more sheets to fill data", MODULE_NAME, "AppendUserReportDatafromDataTable")
                            ExcelReportwriter.WriteEndElement()
                            Return
                        End If
                    End If
#End Region


                    ExcelReportwriter.WriteEndElement()

                    'check for Evaluation library here
                    If IsEval Then
                        EvalCounter += 1
                        ' With a cap of 100, exactly 100 rows are written. The 100th row is
                        ' already closed before the loop exits.
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit For
                        End If
                    ElseIf LicenseType = "NFR License" Or LicenseType = "Consulting License" Then
                        ' A count of -1 means no cap for these licence types.
                        If EVAL_RECORD_COUNT <> -1 Then
                            EvalCounter += 1
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                Exit For
                            End If
                        End If
                    End If

                    ' Clears the builder in case a row ended without clearing it.
                    myStr.Length = 0
                End If
            Next

        Catch ex As Exception
            ' Exceptions are logged and not rethrown, so the writer may be left inside an open
            ' element.
            WriteToLog(Err.Number.ToString(), Err.Description, MODULE_NAME, "AppendUserReportDataFromDataTable")
        End Try
    End Sub
#End Region

End Class
