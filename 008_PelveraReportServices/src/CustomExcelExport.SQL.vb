' Streams the records of a SQL Server data reader into an Open XML worksheet through the shared
' ExcelReportwriter, writing one Row element per record and one string cell per requested column.
' Class-level flags make sure three blocks are written only while they are still unset: a product
' line, the report header lines and the column heading row. Because of this, repeated calls keep
' appending to the same sheet. Each record is scanned once to choose its cell style, then scanned
' again to write its cells, with leading values that repeat the previous row left blank. When a
' sheet reaches RowsPerPage, the writer is closed, a new sheet is inserted and writing continues
' there under fresh headings.
Imports System
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Drawing
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports System.Data.SqlClient


Imports System.Data.SQLite


Partial Public Class CustomExcelExport

    ''' <summary>
    ''' Headers names the reader columns to export, in output order, and each name must exist in the
    ''' reader or the lookup throws. Highlighting applies only when IsHighlightNeeded is True. The
    ''' two dictionaries map a match value to a color name, and the three lists feed the item,
    ''' permission and account checks. Any exception is logged and swallowed, so the caller gets no
    ''' failure signal.
    ''' </summary>
    Public Sub AppendDatareaderforSQL(ByVal dataReader As SqlDataReader, ByVal Headers As List(Of String), Optional ByVal IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional Columnkey As String = "", Optional ByVal ItemstoHiglight As List(Of String) = Nothing, Optional PermissionstoHighlight As List(Of String) = Nothing, Optional AccounttoHighlight As List(Of String) = Nothing, Optional ByVal ItemstoHighlightwithBackColor As Dictionary(Of String, String) = Nothing)
        Try
            ' Holds the last row index reported to the progress status, so that a report is made
            ' only when AddedRowIndex changes.
            Dim RowCount As Int64 = 1
            Dim UniqueColumnData As New StringBuilder
            Dim IsHighlight As Boolean = False
            Dim IsHighlightUser As Boolean = False
            Dim Ishighlightpermission As Boolean = False
            Dim IsHighlightaccount As Boolean = False
            Dim CommentstoHighlight As String = String.Empty
            Dim ColorHighlights As New List(Of String)
            ' This is read only when IsColorExists is set, and every match that sets that flag
            ' also assigns this value, so the initial value never decides a style.
            Dim ColorRange As String = "red"
            Dim IsColorExists As Boolean = False
            Dim IsValueExists As Boolean = False
            ' This counter is not reset per row, so the count of "Modified" matches runs across
            ' every record in this call.
            Dim ModifiedCount As Integer = 0
            Dim Iscontains As Boolean = False
            Dim IsSameMatchFound As Boolean = False
            Dim BackColors As New List(Of String)
            ' The product and version line, stamped with the current time, is followed by an empty
            ' spacer row.
            If IsProductInfoWritten = False Then
                IsProductInfoWritten = True
                Dim Productinforowelement = New DocumentFormat.OpenXml.Spreadsheet.Row()
                ExcelReportwriter.WriteStartElement(Productinforowelement)
                Dim ProductinfoCell = New DocumentFormat.OpenXml.Spreadsheet.Cell()
                ProductinfoCell.DataType = CellValues.String
                ProductinfoCell.StyleIndex = 14
                Dim ProductinfoCellValue = New CellValue()
                ProductinfoCellValue.Text = Productname + " v" & productVersion & " , " & Date.Now
                ProductinfoCell.Append(ProductinfoCellValue)
                ExcelReportwriter.WriteElement(ProductinfoCell)
                ExcelReportwriter.WriteEndElement()
                Dim Productblankinforowelement = New DocumentFormat.OpenXml.Spreadsheet.Row()
                ExcelReportwriter.WriteStartElement(Productblankinforowelement)
                ExcelReportwriter.WriteEndElement()
                Productinforowelement = Nothing
                ProductinfoCell = Nothing
                ProductinfoCellValue = Nothing
                Productblankinforowelement = Nothing

            End If
            If IsHeaderWritten = False Then

                IsHeaderWritten = True

                Dim HeaderDetail As String = String.Empty
                Dim Headerrowelement = New DocumentFormat.OpenXml.Spreadsheet.Row()
                ' Each ReportHeaders entry becomes its own single-cell row of the form "key:
                ' value". The empty row written after the loop separates these lines from the
                ' column headings.
                For Each Headerkey In ReportHeaders.Keys

                    Dim Headercell = New DocumentFormat.OpenXml.Spreadsheet.Cell()

                    Dim Headerrow = New DocumentFormat.OpenXml.Spreadsheet.Row()
                    Dim HeaderCellValue = New CellValue()

                    Headercell.StyleIndex = 14
                    ExcelReportwriter.WriteStartElement(Headerrow)

                    ReportHeaders.TryGetValue(Headerkey, HeaderDetail)

                    Headercell.DataType = CellValues.String

                    HeaderCellValue.Text = Headerkey + ": " + HeaderDetail
                    Headercell.Append(HeaderCellValue)
                    ExcelReportwriter.WriteElement(Headercell)
                    ExcelReportwriter.WriteEndElement()
                    HeaderCellValue = Nothing
                    Headerrow = Nothing
                    Headercell = Nothing
                Next

                ExcelReportwriter.WriteStartElement(Headerrowelement)
                ExcelReportwriter.WriteEndElement()
                Headerrowelement = Nothing

            End If


            If IsReportInitialized = False Then
                IsReportInitialized = True
                ' The second argument is True only in list-based highlighting mode, which is the
                ' same condition that later adds the trailing comment cell to each highlighted
                ' row.
                WriteHeadingRow(Headers, IsHighlightNeeded AndAlso ItemstoHighlightwithColor Is Nothing AndAlso ItemstoHighlightwithBackColor Is Nothing)
            End If

            ' The dictionary keys are copied once into lists, and the per-cell loops then iterate
            ' these lists.
            If IsHighlightNeeded = True And Not IsNothing(ItemstoHighlightwithColor) Then
                For Each strtype As String In ItemstoHighlightwithColor.Keys

                    ColorHighlights.Add(strtype)
                Next
            End If
            If IsHighlightNeeded = True And Not IsNothing(ItemstoHighlightwithBackColor) Then
                For Each strtype As String In ItemstoHighlightwithBackColor.Keys

                    BackColors.Add(strtype)
                Next
            End If
            While dataReader.Read()
                Dim ColumnIndex As Integer
                Dim row = New DocumentFormat.OpenXml.Spreadsheet.Row()
                ExcelReportwriter.WriteStartElement(row)
                ' These flags are reset once for each row, so a match in any column is kept.
                IsHighlight = False
                IsColorExists = False
                IsValueExists = False
                ' This first pass decides the styling for the whole row before any cell is
                ' written, because every cell of a row gets the same style.
                For Each Header In Headers

                    If IsHighlightNeeded = True AndAlso Not IsNothing(ItemstoHighlightwithColor) Then
                        For Each Value As String In ColorHighlights
                            ' Within one column, the first matching value wins. A later column
                            ' that also matches overwrites ColorRange, so the last matching column
                            ' decides the row's color.
                            If IsListContaningValue(dataReader(Header).ToString, Value, Header, Columnkey, Iscontains) Then
                                IsColorExists = True
                                If String.Equals("Modified", Value, StringComparison.InvariantCultureIgnoreCase) Then

                                    ModifiedCount += 1
                                    ' Worked example: the 1st and 2nd "Modified" matches use the
                                    ' mapped color, the 3rd and 4th use "Black", and the 4th
                                    ' resets the count to 0, so the 5th match uses the mapped
                                    ' color again.
                                    If ModifiedCount = 3 Then
                                        ColorRange = "Black"
                                    ElseIf ModifiedCount = 4 Then
                                        ColorRange = "Black"
                                        ModifiedCount = 0

                                    Else
                                        ColorRange = ItemstoHighlightwithColor.Item(Value)
                                    End If
                                Else
                                    ColorRange = ItemstoHighlightwithColor.Item(Value)
                                End If

                                Exit For
                            End If
                        Next

                    End If

                    ' Because Or is used rather than OrElse, all three checks always run. The
                    ' flags passed in are not reset per row. Exit For ends this row's scan, so the
                    ' back-color and color checks for the remaining columns are skipped.
                    If IsHighlightNeeded = True AndAlso (IsListContaningItem(dataReader(Header).ToString, ItemstoHiglight, Header, IsHighlightUser) Or IsListContaningPermissioons(dataReader(Header).ToString, PermissionstoHighlight, Header, Ishighlightpermission) Or IsListContaningselectedAccounts(dataReader(Header).ToString, AccounttoHighlight, Header, IsHighlightaccount)) Then

                        IsHighlight = True
                        Exit For
                    End If
                    If IsHighlightNeeded = True AndAlso Not IsNothing(ItemstoHighlightwithBackColor) Then
                        For Each Value As String In BackColors
                            If IsValueContainingInListForBackColor(dataReader(Header).ToString, Value, Header, Columnkey, Iscontains) Then

                                Dim BackColor As String = ItemstoHighlightwithBackColor.Item(Value)
                                IsValueExists = True
                                Exit For
                            End If
                        Next

                    End If

                Next
                ColumnIndex = 0
                IsSameMatchFound = False
                ' This second pass writes the cells, using the flags that the first pass left set.
                For Each Header In Headers
                    ' This holds only on the first column of a row whose index differs from the
                    ' last one reported, so the status text changes at most once per row.
                    If RowCount <> AddedRowIndex Then
                        RowCount = AddedRowIndex
                        ExportProgStatus.taskStatus = String.Format("Written records {0}", AddedRowIndex.ToString)
                    End If
                    ' Cancellation is checked before each cell, and a cancel jumps out of both
                    ' loops to the end of this call.
                    If ExportProgStatus.isTaskCancel Then
                        GoTo FORLOOPEXIT
                    End If

                    Dim datacell = New DocumentFormat.OpenXml.Spreadsheet.Cell()
                    datacell.DataType = CellValues.String
                    Dim datacellValue = New CellValue()

                    UniqueColumnData.Append(dataReader(Header).ToString)
                    ' Later assignments win, so the back-color style 15 overrides the color style,
                    ' and the color style overrides the list highlight style 1. A "Black" color
                    ' maps to style 0.
                    If IsHighlight = True Then
                        datacell.StyleIndex = 1
                    End If
                    If IsColorExists = True Then
                        If ColorRange = "Red" Then
                            datacell.StyleIndex = 1
                        ElseIf ColorRange = "Green" Then
                            datacell.StyleIndex = 7
                        ElseIf ColorRange = "Blue" Then
                            datacell.StyleIndex = 8
                        ElseIf ColorRange = "Black" Then
                            datacell.StyleIndex = 0

                        End If
                    End If
                    If IsValueExists = True Then
                        datacell.StyleIndex = 15
                    End If


                    ' ColumnCells keeps the previous row's value for each header. It is full only
                    ' after the first row has been written, and until then every value is written
                    ' in full.
                    If ColumnCells.Count = Headers.Count Then
                        If IsSameMatchFound = False Then
                            ' While the leading columns match the previous row case-insensitively,
                            ' their cells are left empty, and from the first column that differs,
                            ' all remaining columns are written. For example, with a previous row
                            ' A,X,1 and a current row a,Y,1, the cells written are "", "Y", "1".
                            If String.Equals(ColumnCells.Values(ColumnIndex), UniqueColumnData.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                                datacellValue.Text = ""
                                datacell.Append(datacellValue)
                                ExcelReportwriter.WriteElement(datacell)
                            Else
                                datacellValue.Text = UniqueColumnData.ToString
                                datacell.Append(datacellValue)
                                ExcelReportwriter.WriteElement(datacell)
                                IsSameMatchFound = True
                            End If
                        Else
                            datacellValue.Text = UniqueColumnData.ToString
                            datacell.Append(datacellValue)
                            ExcelReportwriter.WriteElement(datacell)
                        End If
                        ' The stored value for this header is replaced with the current row's raw
                        ' value so the next row compares against it.
                        If ColumnCells.Keys(ColumnIndex) = Header Then
                            ColumnCells.Remove(Header)
                            ColumnCells.Add(Header, dataReader(Header).ToString)
                        End If
                    Else
                        ' On the first row every value is written in full and recorded. A
                        ' duplicate header name would make Add throw, which ends the export
                        ' through the Catch.
                        datacellValue.Text = UniqueColumnData.ToString
                        datacell.Append(datacellValue)
                        ExcelReportwriter.WriteElement(datacell)
                        ColumnCells.Add(Header, dataReader(Header).ToString)
                    End If

                    ColumnIndex += 1
                    UniqueColumnData.Length = 0

                    datacell = Nothing
                    datacellValue = Nothing
                Next
                ' In list-based mode, a highlighted row gets one extra trailing cell with the text
                ' built from the three match flags.
                If IsHighlight = True AndAlso ItemstoHighlightwithColor Is Nothing AndAlso ItemstoHighlightwithBackColor Is Nothing Then
                    CommentstoHighlight = GetHighlightcomments(IsHighlightUser, Ishighlightpermission, IsHighlightaccount)
                    If Not String.IsNullOrEmpty(CommentstoHighlight) Then
                        Dim highlightcell = New DocumentFormat.OpenXml.Spreadsheet.Cell()
                        highlightcell.DataType = CellValues.String


                        Dim commentsCellValue = New CellValue()
                        commentsCellValue.Text = CommentstoHighlight
                        highlightcell.Append(commentsCellValue)
                        highlightcell.StyleIndex = 1
                        ExcelReportwriter.WriteElement(highlightcell)
                    End If
                End If
                row = Nothing

                ' AddedRowIndex counts the data rows written to the current sheet and is reset to
                ' 0 when a new sheet starts.
                AddedRowIndex = AddedRowIndex + 1


                ' When a sheet is full, StartIndex advances. Writing continues only while Items
                ' has more entries than the new StartIndex.
                If AddedRowIndex >= RowsPerPage Then
                    Dim relationshipId = workbookPart.GetIdOfPart(worksheetPartItem)

                    StartIndex += 1
                    AddedRowIndex = 0
                    If StartIndex > 0 AndAlso Items.Count > StartIndex Then
                        AddedRowIndex = 0
                        IsReportInitialized = False
                        ' These two calls close the open row and its enclosing element before the
                        ' writer is closed. IsReportInitialized was cleared above, so the heading
                        ' row is written again on the new sheet.
                        ExcelReportwriter.WriteEndElement()
                        ExcelReportwriter.WriteEndElement()
                        ExcelReportwriter.Close()
                        InsertNewSheetAndUpdateSheetsIndex()

                        If IsReportInitialized = False Then
                            IsReportInitialized = True
                            ' Headings on continuation sheets are the first sheet's.
                            WriteHeadingRow(Headers, IsHighlightNeeded AndAlso ItemstoHighlightwithColor Is Nothing AndAlso ItemstoHighlightwithBackColor Is Nothing)
                        End If
                        ' This opens a row on the new sheet so that the WriteEndElement below has
                        ' a matching element to close.
                        ExcelReportwriter.WriteStartElement(New DocumentFormat.OpenXml.Spreadsheet.Row)

                    Else
                        ' With no further sheet to fill, the method logs and returns without
                        ' reading the remaining records.
                        WriteToLog(Err.Number, "Exiting since there are no more sheets to fill data", MODULE_NAME, NameOf(AppendDatareaderforSQL))
                        Exit Sub

                    End If

                End If

                ExcelReportwriter.WriteEndElement()


                ' EvalCounter counts written rows and is not reset here. Reaching
                ' EVAL_RECORD_COUNT sets EvalLimiter and stops the export.
                If IsEval Then
                    EvalCounter += 1
                    If EvalCounter >= EVAL_RECORD_COUNT Then
                        EvalLimiter = True
                        GoTo FORLOOPEXIT
                    End If
                Else
                    If LicenseType = "NFR License" Or LicenseType = "Consulting License" Then
                        ' For these two license types, a count of -1 turns the row limit off,
                        ' while the IsEval path has no such check.
                        If EVAL_RECORD_COUNT <> -1 Then
                            EvalCounter += 1
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                GoTo FORLOOPEXIT
                            End If
                        End If
                    End If

                End If
                UniqueColumnData.Length = 0
            End While
FORLOOPEXIT:

        Catch ex As Exception
            ' Err.Number and Err.Description come from the Visual Basic Err object, which is set
            ' when the exception is caught. The error is only logged, and whatever rows were
            ' already written stay in the sheet.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, NameOf(AppendDatareaderforSQL))
        End Try
    End Sub


End Class
