' Streams rows from a SQL data reader into an open OpenXML spreadsheet writer for an ACL
' comparison report. Before the data it writes a one-time product line, the report header lines
' and a column header row. Class-level flags (IsProductInfoWritten, IsHeaderWritten,
' IsReportInitialized) keep that preamble to a single appearance even across repeated calls.
' AddedRowIndex, StartIndex and RowsPerPage spread the output over further sheets through
' InsertNewSheetAndUpdateSheetsIndex. Each data row is styled from two passes over the headers
' that consult mGlob matchers, repeated folder paths are blanked against the previous row, and
' evaluation and some license types cap the total rows through EvalCounter.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports System.IO
Imports System.Text

Partial Public Class CustomExcelExport


    ''' <summary>
    ''' Every entry in Headers must be a column of the reader, since each is read by name, and the
    ''' reader must also expose a "Folder Path" column, read after every row. Columns from
    ''' ColumnName onward are never written as cells; ColumnName only drives the separator rows and
    ''' the back-colour test. On a page break this method ends the current row and one enclosing
    ''' element and then closes ExcelReportwriter, so the writer must be positioned where rows can
    ''' be written.
    ''' </summary>
    Public Sub AppendDatareaderforCompareACLUsingSQL(ByVal dataReader As SqlClient.SqlDataReader,
                                                     ByVal Headers As List(Of String),
                                                    Optional ByVal IsHighlightNeeded As Boolean = False,
                                                    Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing,
                                                    Optional ByVal Columnkey As String = "",
                                                    Optional ByVal ItemstoHiglight As List(Of String) = Nothing,
                                                    Optional ByVal PermissionstoHighlight As List(Of String) = Nothing,
                                                    Optional ByVal AccounttoHighlight As List(Of String) = Nothing,
                                                    Optional ByVal IsCompareACLs As Boolean = False,
                                                    Optional ByVal ItemstoHighlightwithBackColor As Dictionary(Of String, String) = Nothing,
                                                    Optional ByVal ColumnName As String = "")
        ' Reused buffer holding one cell's text; it is cleared after each cell and again after
        ' each row.
        Dim MyStringBuilder As New StringBuilder
        ' Folder Path of the previous row; it is empty before the first row, so the first row's
        ' folder path is printed unless it is itself empty.
        Dim strFolderpath As String = ""

        Dim HighlightCell As Boolean = False

        Dim HighlightRow As Boolean = False
        Dim HighlightRowPermissions As Boolean = False
        Dim IsHighlightRowAccounts As Boolean = False
        Dim strValue As String = String.Empty
        Dim ColorstoHighlight As New List(Of String)
        ' Foreground colour from the colour pass. Only "Blue" affects the style. It carries over
        ' between rows but is read only when a match in the current row sets
        ' TwoAdjacentRowMayNotBeSameValue.
        Dim ColortoHighlight As String = "red"
        Dim TwoAdjacentRowMayNotBeSameValue As Boolean = False
        Dim DidColumnMatch As Boolean = False
        Dim ColorstoBackHighlight As New List(Of String)
        ' Back colour from the last matching Yes or No key. It is not reset per row, so a row with
        ' no back-colour match keeps the previous row's value for the Blue styling below.
        Dim ColortoBackHighlight As String = ""
        ' Set when any header matched a back-colour key in the current row; it is reset at the
        ' start of each row.
        Dim filepath As Boolean = False
        ' Becomes True once the folder cell of the current row is blanked, so a following
        ' Sub-Folders cell is blanked too.
        Dim BackColorIsmatching As Boolean = False
        ' Value of the ColumnName column that triggers the next separator row; it toggles between
        ' "No" and "Yes" after each separator.
        Dim FirstColumnBoleanValue As String = "No"

        Try
            ' Written once per export object: a single styled cell with the product name, version
            ' and current date and time, followed by an empty spacer row.
            If Not IsProductInfoWritten Then
                IsProductInfoWritten = True
                Dim ProductDetailsRow As New Row()
                ExcelReportwriter.WriteStartElement(ProductDetailsRow)
                Dim cell As Cell = New Cell()
                cell.DataType = CellValues.String
                cell.StyleIndex = 14

                Dim ProductCellValue As CellValue = New CellValue()
                ProductCellValue.Text = Me.Productname & " v" & Me.productVersion & " , " & Date.Now
                cell.Append(ProductCellValue)
                ExcelReportwriter.WriteElement(cell)
                ExcelReportwriter.WriteEndElement()
                Dim EmptyRow2 As New Row()
                ExcelReportwriter.WriteStartElement(EmptyRow2)
                ExcelReportwriter.WriteEndElement()
                ProductDetailsRow = Nothing
                cell = Nothing
                ProductCellValue = Nothing
                EmptyRow2 = Nothing
            End If

            ' Each report header pair becomes its own one-cell row reading "key: value", and one
            ' empty row then separates them from the table.
            If Not IsHeaderWritten Then
                IsHeaderWritten = True
                Dim ReporVal As String = String.Empty
                Dim EmptyRow As New Row()
                For Each ReportKey In ReportHeaders.Keys
                    Dim ReportHeaderCell As New Cell()
                    Dim ReportHeaderRow As New Row()
                    Dim ReportHeaderCellValue As New CellValue()
                    ReportHeaderCell.StyleIndex = 14
                    ExcelReportwriter.WriteStartElement(ReportHeaderRow)
                    ReportHeaders.TryGetValue(ReportKey, ReporVal)
                    ReportHeaderCell.DataType = CellValues.String
                    ReportHeaderCellValue.Text = ReportKey & ": " & ReporVal
                    ReportHeaderCell.Append(ReportHeaderCellValue)
                    ExcelReportwriter.WriteElement(ReportHeaderCell)
                    ExcelReportwriter.WriteEndElement()
                    ReportHeaderCellValue = Nothing
                    ReportHeaderRow = Nothing
                    ReportHeaderCell = Nothing
                Next
                ExcelReportwriter.WriteStartElement(EmptyRow)
                ExcelReportwriter.WriteEndElement()
                EmptyRow = Nothing
            End If
            ' Column header row; the flag is cleared again on page breaks so that follow-on sheets
            ' get their own header.
            If Not IsReportInitialized Then
                IsReportInitialized = True
                Dim HeaderRow As New Row()
                ExcelReportwriter.WriteStartElement(HeaderRow)
                For Each item As String In Headers


                    ' Headers at or after ColumnName are kept out of the sheet; with an empty
                    ' ColumnName this stops only at an empty header name.
                    If (String.Equals(item, ColumnName, StringComparison.InvariantCultureIgnoreCase)) Then
                        Exit For
                    End If

                    Dim cell As Cell = New Cell()
                    cell.DataType = CellValues.String
                    Dim HeaderCellValue As CellValue = New CellValue()
                    cell.StyleIndex = 14
                    HeaderCellValue.Text = item
                    cell.Append(HeaderCellValue)
                    ExcelReportwriter.WriteElement(cell)
                    cell = Nothing
                    HeaderCellValue = Nothing
                Next
                ' The comments header is added only for list-based highlighting, that is, when
                ' highlighting is on without a colour dictionary.
                If IsHighlightNeeded And ItemstoHighlightwithColor Is Nothing Then
                    Dim CommentsCell As Cell = New Cell()
                    CommentsCell.DataType = CellValues.String
                    Dim CommenstcellHeader As CellValue = New CellValue()
                    CommenstcellHeader.Text = "Highlight Comments"
                    CommentsCell.Append(CommenstcellHeader)
                    ExcelReportwriter.WriteElement(CommentsCell)
                End If



                HeaderRow = Nothing
                ExcelReportwriter.WriteEndElement()
            End If


            ' Dictionary keys are copied into lists so that the per-row passes can try them in key
            ' order.
            If (IsHighlightNeeded And Not IsNothing(ItemstoHighlightwithColor)) Then
                For Each key In ItemstoHighlightwithColor.Keys
                    ColorstoHighlight.Add(key)
                Next
            End If

            If (IsHighlightNeeded And Not IsNothing(ItemstoHighlightwithBackColor)) Then
                For Each key In ItemstoHighlightwithBackColor.Keys
                    ColorstoBackHighlight.Add(key)
                Next
            End If

            'Write Data from data reader to XML
            While dataReader.Read()


                ' Before a row whose ColumnName value equals the expected value (case-sensitive),
                ' a separator row of empty style 11 cells up to ColumnName is written, and the
                ' expected value then flips. For values No, No, Yes, Yes, No, separators come
                ' before the first, third and fifth rows; if the first row is Yes, no separator
                ' precedes it.
                For Each i In Headers
                    If (String.Equals(i, ColumnName, StringComparison.InvariantCultureIgnoreCase) AndAlso String.Equals(dataReader(i).ToString(), FirstColumnBoleanValue)) Then

                        Dim EmptyRow As New Row()
                        ExcelReportwriter.WriteStartElement(EmptyRow)
                        For Each EmptyItem As String In Headers
                            Dim Celll As Cell = New Cell()
                            Celll.DataType = CellValues.String
                            Dim EmptyCellValue As CellValue = New CellValue()

                            If (String.Equals(EmptyItem, ColumnName, StringComparison.InvariantCultureIgnoreCase)) Then
                                Exit For
                            End If

                            Celll.StyleIndex = 11
                            EmptyCellValue.Text = ""
                            Celll.Append(EmptyCellValue)
                            ExcelReportwriter.WriteElement(Celll)
                            Celll = Nothing
                            EmptyCellValue = Nothing
                        Next
                        EmptyRow = Nothing
                        ExcelReportwriter.WriteEndElement()
                        If (FirstColumnBoleanValue = "No") Then
                            FirstColumnBoleanValue = "Yes"
                        ElseIf (FirstColumnBoleanValue = "Yes") Then
                            FirstColumnBoleanValue = "No"
                        End If
                    End If
                Next i

                ' The data row stays open until after the page-break check, which may end it
                ' first.
                Dim row As New Row()
                ExcelReportwriter.WriteStartElement(row)
                BackColorIsmatching = False
                filepath = False

                ' Back-colour pass: every header is tested against every back-colour key, and a
                ' later match overwrites an earlier one, so the last match in header-then-key
                ' order decides the colour. Only keys equal to Yes or No (ignoring case) set a
                ' colour; any other matching key only sets filepath.
                For Each item In Headers
                    If (IsHighlightNeeded AndAlso Not IsNothing(ItemstoHighlightwithBackColor)) Then
                        For Each colorkey In ColorstoBackHighlight

                            If (mGlob.IsListContaningValueForBackColor(dataReader(item).ToString(), colorkey, item, ColumnName, DidColumnMatch)) Then

                                filepath = True
                                If (String.Equals("Yes", colorkey, StringComparison.InvariantCultureIgnoreCase)) Then

                                    ColortoBackHighlight = ItemstoHighlightwithBackColor(colorkey)
                                ElseIf (String.Equals("No", colorkey, StringComparison.InvariantCultureIgnoreCase)) Then

                                    ColortoBackHighlight = ItemstoHighlightwithBackColor(colorkey)
                                End If
                            End If

                        Next
                    End If
                Next

                ' Foreground pass: the flags are reset at each header, and the loop exits on the
                ' first header that matches. Afterwards they describe that header alone, or stay
                ' False if none matched.
                For Each Item In Headers
                    HighlightCell = False
                    TwoAdjacentRowMayNotBeSameValue = False

                    If (IsHighlightNeeded AndAlso Not IsNothing(ItemstoHighlightwithColor)) Then

                        ' The first matching colour key wins; both branches take the same
                        ' dictionary value.
                        For Each colorkey In ColorstoHighlight

                            If (mGlob.IsListContaningValue(dataReader(Item).ToString(), colorkey, Item, Columnkey, DidColumnMatch)) Then

                                TwoAdjacentRowMayNotBeSameValue = True
                                If (String.Equals("Modified", colorkey, StringComparison.InvariantCultureIgnoreCase)) Then
                                    ColortoHighlight = ItemstoHighlightwithColor(colorkey)
                                Else
                                    ColortoHighlight = ItemstoHighlightwithColor(colorkey)
                                End If
                                Exit For
                            End If
                        Next
                        If TwoAdjacentRowMayNotBeSameValue Then
                            Exit For
                        End If

                    ElseIf (IsHighlightNeeded AndAlso (mGlob.IsListContaningItem(dataReader(Item).ToString(), ItemstoHiglight, Item, HighlightRow) Or mGlob.IsListContaningPermissioons(dataReader(Item).ToString(), PermissionstoHighlight, Item, HighlightRowPermissions) Or mGlob.IsListContaningselectedAccounts(dataReader(Item).ToString(), AccounttoHighlight, Item, IsHighlightRowAccounts))) Then

                        ' List-based checks run only when there is no colour dictionary. The three
                        ' checks are joined with Or, so all of them are evaluated, and any hit
                        ' gives the whole row style 1.
                        HighlightCell = True
                        Exit For
                    End If
                Next

                ' Writes the row's cells up to ColumnName and picks a style index from the two
                ' passes; later assignments override earlier ones.
                For Each item As String In Headers

                    If (String.Equals(item, ColumnName, StringComparison.InvariantCultureIgnoreCase)) Then
                        Exit For
                    End If
                    Dim cell As Cell = New Cell()
                    cell.DataType = CellValues.String
                    Dim cellValue As CellValue = New CellValue()
                    MyStringBuilder.Append(dataReader(item).ToString())
                    If (HighlightCell) Then
                        cell.StyleIndex = 1
                    End If
                    ' A Blue foreground match with a LightGray back colour gives style 9 to the
                    ' folder columns and 10 to the rest; with White it gives 11 and 12. Other back
                    ' colours leave the style as set above.
                    If (TwoAdjacentRowMayNotBeSameValue AndAlso ColortoHighlight = "Blue") Then
                        If (ColortoBackHighlight = "LightGray") Then
                            If (String.Equals(item, "Folder Path") Or String.Equals(item, "Sub-Folders")) Then
                                cell.StyleIndex = 9
                            Else
                                cell.StyleIndex = 10
                            End If
                        ElseIf (ColortoBackHighlight = "White") Then
                            If (String.Equals(item, "Folder Path") Or String.Equals(item, "Sub-Folders")) Then
                                cell.StyleIndex = 11
                            Else
                                cell.StyleIndex = 12
                            End If
                        End If

                    End If
                    ' A back-colour match without any foreground match gives every cell of the row
                    ' style 9 (LightGray) or 11 (White).
                    If (filepath And Not TwoAdjacentRowMayNotBeSameValue) Then
                        If (ColortoBackHighlight = "LightGray") Then
                            cell.StyleIndex = 9
                        ElseIf (ColortoBackHighlight = "White") Then
                            cell.StyleIndex = 11
                        End If

                    End If
                    ' Folder Path is matched case-sensitively here and Sub-Folders ignoring case.
                    ' A cell is blanked when its value equals the previous row's folder path,
                    ' ignoring case; for example, folder paths A, A, B print as A, blank, B.
                    If String.Equals(item, "Folder Path", StringComparison.InvariantCulture) Or String.Equals(item, "Sub-Folders", StringComparison.InvariantCultureIgnoreCase) Then
                        If (String.Equals(strFolderpath, MyStringBuilder.ToString(), StringComparison.InvariantCultureIgnoreCase)) Then
                            cellValue.Text = ""
                            cell.Append(cellValue)
                            ExcelReportwriter.WriteElement(cell)
                            BackColorIsmatching = True
                        Else
                            ' Sub-Folders is also blanked whenever the Folder Path cell earlier in
                            ' the same row was blanked, which relies on Folder Path preceding it
                            ' in Headers.
                            If (BackColorIsmatching) Then
                                cellValue.Text = ""
                                cell.Append(cellValue)
                                ExcelReportwriter.WriteElement(cell)
                            Else
                                cellValue.Text = MyStringBuilder.ToString()
                                cell.Append(cellValue)
                                ExcelReportwriter.WriteElement(cell)
                            End If
                        End If

                    Else

                        cellValue.Text = MyStringBuilder.ToString()
                        cell.Append(cellValue)
                        ExcelReportwriter.WriteElement(cell)
                    End If


                    MyStringBuilder.Length = 0
                    cell = Nothing
                    cellValue = Nothing
                Next

                row = Nothing

                ' Paging: after RowsPerPage rows the sheet is finished, and a new sheet is started
                ' if Items has an entry for the incremented StartIndex.
                AddedRowIndex += 1
                If AddedRowIndex >= RowsPerPage Then
                    Dim WorkSheetId As String = workbookPart.GetIdOfPart(worksheetPartItem)
                    StartIndex += 1
                    AddedRowIndex = 0


                    If StartIndex > 0 AndAlso Items.Count > StartIndex Then
                        AddedRowIndex = 0
                        IsReportInitialized = False
                        ' These two end calls close the open data row and its enclosing element
                        ' before the writer is closed. The writes that follow rely on
                        ' ExcelReportwriter being usable again after
                        ' InsertNewSheetAndUpdateSheetsIndex.
                        ExcelReportwriter.WriteEndElement()
                        ExcelReportwriter.WriteEndElement()
                        ExcelReportwriter.Close()
                        InsertNewSheetAndUpdateSheetsIndex()

                        If Not IsReportInitialized Then
                            IsReportInitialized = True
                            ' On follow-on sheets the header row has no style and, like the
                            ' first sheet, stops at ColumnName.
                            Dim HeaderRow As New Row()
                            ExcelReportwriter.WriteStartElement(HeaderRow)
                            For Each item As String In Headers
                                If (String.Equals(item, ColumnName, StringComparison.InvariantCultureIgnoreCase)) Then
                                    Exit For
                                End If
                                Dim cell As Cell = New Cell()
                                cell.DataType = CellValues.String
                                Dim cellValue As CellValue = New CellValue()
                                cellValue.Text = item
                                cell.Append(cellValue)
                                ExcelReportwriter.WriteElement(cell)
                                cell = Nothing
                                cellValue = Nothing
                            Next
                            ExcelReportwriter.WriteEndElement()
                            HeaderRow = Nothing
                        End If


                        ' Opens an empty row so that the unconditional WriteEndElement after this
                        ' block still has a start element to close.
                        ExcelReportwriter.WriteStartElement(New Row())
                    Else
                        ' When no further sheet is available, the method returns at once and
                        ' leaves the remaining reader rows unread.
                        WriteToLog(Err.Number, "Exiting since there are no more sheets to fill data", MODULE_NAME, "AppendDatareaderforMDB")
                        Exit Sub
                    End If

                End If

                ' Ends either the data row or the empty row opened after a page break.
                ExcelReportwriter.WriteEndElement()
                ' EvalCounter and EvalLimiter are class members, so the cap counts rows across
                ' calls. Reaching EVAL_RECORD_COUNT stops reading once the current row has been
                ' written.
                If Me.IsEval Then
                    EvalCounter = EvalCounter + 1
                    If (EvalCounter >= EVAL_RECORD_COUNT) Then
                        EvalLimiter = True

                        Exit While
                    End If
                Else
                    If LicenseType = "NFR License" Or LicenseType = "Consulting License" Then
                        ' For these license types, an EVAL_RECORD_COUNT of -1 means there is no
                        ' cap.
                        If EVAL_RECORD_COUNT = -1 Then
                        Else
                            EvalCounter = EvalCounter + 1
                            If (EvalCounter >= EVAL_RECORD_COUNT) Then
                                EvalLimiter = True

                                Exit While
                            End If
                        End If

                    End If
                End If


                MyStringBuilder.Length = 0

                ' Stored for the next row's folder blanking; a reader without a Folder Path column
                ' fails here and ends in the handler below.
                strFolderpath = dataReader("Folder Path").ToString()
            End While

        Catch ex As Exception

            ' Any failure is logged and not rethrown, so the caller returns normally with whatever
            ' rows were already written.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AppendDataReaderforSQL")
        End Try

    End Sub


End Class
