' Streams the records of an OLE DB comparison query into an Open XML worksheet through the shared
' ExcelReportwriter, one spreadsheet row per record. Class-level flags write the product line and
' the report header lines only once. The column header row is written once per sheet, so repeated
' calls keep appending to the same sheet. Columns follow the Headers order up to, but not
' including, the header equal to ColumnName; that column is never written and only drives
' grouping. For each record the method may insert a separator row, picks cell styles from the
' highlight checks in mGlob, blanks repeated folder paths, moves to a new sheet after RowsPerPage
' rows and stops at the evaluation record limit.
Imports System.Data.SqlClient
Imports System.Text
Imports System.IO
Imports Pelvera.Services.Data.XML
Imports System.Data.OleDb

Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Partial Public Class CustomExcelExport

    ''' <summary>
    ''' The caller must already have ExcelReportwriter positioned inside sheet data, because rows
    ''' are written to it directly. The method ends without closing the sheet, leaving it open for
    ''' the next call or for the caller. Any exception is logged and ends the call, so the remaining
    ''' records are not written.
    ''' </summary>
    Public Sub AppendDatareaderforCompareACLUsingMDB(dataReader As System.Data.OleDb.OleDbDataReader, Headers As List(Of String), Optional ByVal IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional ByVal Columnkey As String = "", Optional ByVal ItemstoHiglight As List(Of String) = Nothing, Optional ByVal PermissionstoHighlight As List(Of String) = Nothing, Optional ByVal AccounttoHighlight As List(Of String) = Nothing, Optional ByVal IsCompareACLs As Boolean = False, Optional ByVal ItemstoHighlightwithBackColor As Dictionary(Of String, String) = Nothing, Optional ByVal ColumnName As String = "")

        Dim sStringValue As New System.Text.StringBuilder()
        ' Holds the previous record's Folder Path. It is compared, ignoring case, with the current
        ' Folder Path and Sub-Folders values to blank repeated paths.
        Dim oldcolumnValue As String = ""
        Dim ishighlight As Boolean = False
        Dim istartsWithACL As Boolean = False
        Dim isContainingPermissions As Boolean = False
        Dim isContainingAccounts As Boolean = False
        Dim oldcolumnKeyValue As String = String.Empty
        Dim ItemstoHighlightwithColorList As New List(Of String)
        ' HighlightColor and HighlightFillColor are declared once, not per record, so a color
        ' chosen for an earlier record stays in effect until a later match replaces it.
        Dim HighlightColor As String = "red"
        Dim startswithitem As Boolean = False
        Dim startswithColumnkey As Boolean = False
        Dim BackGroundfillList As New List(Of String)
        Dim HighlightFillColor As String = ""
        Dim ishighlightbackground As Boolean = False
        Dim startswithDN As Boolean = False
        ' The ColumnName column must equal this value to trigger a separator row. The value flips
        ' between "No" and "Yes" after each separator.
        Dim ColorHighlight As String = "No"

        Try
            ' The product name, version and current time go in a single styled cell, followed by
            ' an empty row.
            If Not IsProductInfoWritten Then
                IsProductInfoWritten = True
                Dim row = New Row()
                ExcelReportwriter.WriteStartElement(row)

                Dim cell = New Cell()
                cell.DataType = CellValues.String
                cell.StyleIndex = 14UI
                Dim value As New CellValue()
                value.Text = Productname + " v" + productVersion & " , " & System.DateTime.Now
                cell.Append(value)

                ExcelReportwriter.WriteElement(cell)
                ExcelReportwriter.WriteEndElement()

                Dim Blankrow = New Row()
                ExcelReportwriter.WriteStartElement(Blankrow)
                ExcelReportwriter.WriteEndElement()
                row = Nothing
                cell = Nothing
                value = Nothing
                Blankrow = Nothing
            End If

            ' Each ReportHeaders entry becomes its own single-cell row reading "key: value", and
            ' an empty row follows the last one.
            If Not IsHeaderWritten Then
                IsHeaderWritten = True
                Dim Value As String = String.Empty

                Dim row = New Row()

                For Each key In ReportHeaders.Keys
                    Dim meta = New Cell
                    Dim meta_row = New Row
                    Dim meta_value = New CellValue()
                    meta.StyleIndex = 14UI
                    ExcelReportwriter.WriteStartElement(meta_row)
                    ReportHeaders.TryGetValue(key, Value)
                    meta.DataType = CellValues.String
                    meta_value.Text = key & ": " & Value
                    meta.Append(meta_value)
                    ExcelReportwriter.WriteElement(meta)
                    ExcelReportwriter.WriteEndElement()
                    meta_value = Nothing
                    meta_row = Nothing
                    meta = Nothing
                Next

                ExcelReportwriter.WriteStartElement(row)
                ExcelReportwriter.WriteEndElement()
                row = Nothing
            End If

            ' This flag is cleared again when the sheet rolls over, so every sheet gets a header
            ' row. Headers stop at ColumnName; when ColumnName is "", no header normally matches
            ' and all headers are written.
            If Not IsReportInitialized Then
                IsReportInitialized = True
                Dim row = New Row()
                ExcelReportwriter.WriteStartElement(row)
                For Each header In Headers
                    If String.Equals(header, ColumnName, StringComparison.InvariantCultureIgnoreCase) Then
                        Exit For
                    End If
                    Dim cell = New Cell()
                    cell.DataType = CellValues.String
                    Dim value As New CellValue()
                    cell.StyleIndex = 14UI
                    value.Text = header
                    cell.Append(value)
                    ExcelReportwriter.WriteElement(cell)
                    cell = Nothing
                    value = Nothing
                Next
                ' This extra header is added only in the list-based highlight mode, where
                ' highlighting uses the item, permission and account lists instead of a color
                ' dictionary.
                If IsHighlightNeeded And (ItemstoHighlightwithColor Is Nothing) Then
                    Dim Headercell = New Cell()
                    Headercell.DataType = CellValues.String
                    Dim Headercellvalue As New CellValue()
                    Headercellvalue.Text = "Highlight Comments"
                    Headercell.Append(Headercellvalue)
                    ExcelReportwriter.WriteElement(Headercell)
                End If
                row = Nothing
                ExcelReportwriter.WriteEndElement()
            End If

            ' The dictionary keys are copied to plain lists once, so the per-record loops iterate
            ' over a fixed list and index the dictionary only on a match.
            If (IsHighlightNeeded And Not IsNothing(ItemstoHighlightwithColor)) Then
                For Each iteminstance As String In ItemstoHighlightwithColor.Keys
                    ItemstoHighlightwithColorList.Add(iteminstance)
                Next
            End If

            If (IsHighlightNeeded And Not IsNothing(ItemstoHighlightwithBackColor)) Then
                For Each backgroundColorkey As String In ItemstoHighlightwithBackColor.Keys
                    BackGroundfillList.Add(backgroundColorkey)
                Next
            End If

            While dataReader.Read()
                ' A separator row is written whenever the ColumnName value equals the current
                ' marker, and then the marker flips. For example, the values No, No, Yes, Yes, No
                ' produce separators before records 1, 3 and 5, which visually groups runs of
                ' equal values.
                For Each header In Headers
                    If (String.Equals(header, ColumnName, StringComparison.InvariantCultureIgnoreCase) = True) Then
                        If (String.Equals(dataReader(header).ToString(), ColorHighlight)) Then
                            Dim row As New Row()
                            ExcelReportwriter.WriteStartElement(row)
                            For Each HeaderItem In Headers
                                Dim cell = New Cell()
                                cell.DataType = CellValues.String
                                Dim value As New CellValue()
                                If (String.Equals(HeaderItem, ColumnName, StringComparison.InvariantCultureIgnoreCase) = True) Then
                                    Exit For
                                End If
                                ' Separator cells are empty and use style 11, one cell for each
                                ' written column.
                                cell.StyleIndex = 11UI
                                value.Text = ""
                                cell.Append(value)
                                ExcelReportwriter.WriteElement(cell)
                                cell = Nothing
                                value = Nothing
                            Next
                            row = Nothing
                            ExcelReportwriter.WriteEndElement()
                            If ColorHighlight = "No" Then
                                ColorHighlight = "Yes"
                            ElseIf ColorHighlight = "Yes" Then
                                ColorHighlight = "No"
                            End If
                        End If
                    End If
                Next
                ' The data row is opened before the styling checks run. Its end element is written
                ' after the paging block.
                Dim newRow = New Row()
                ExcelReportwriter.WriteStartElement(newRow)
                startswithDN = False
                ishighlightbackground = False
                ' Every header is tested against every background key. A match on the "Yes" or
                ' "No" key takes that key's fill color from the dictionary, and a later match
                ' overrides an earlier one.
                For Each header As String In Headers
                    If (IsHighlightNeeded AndAlso Not IsNothing(ItemstoHighlightwithBackColor)) Then
                        For Each highlight_item As String In BackGroundfillList
                            If CBool(mGlob.IsListContaningValueForBackColor(dataReader(header).ToString(), highlight_item, header, ColumnName, startswithColumnkey)) Then
                                ishighlightbackground = True
                                If (String.Equals("Yes", highlight_item, StringComparison.InvariantCultureIgnoreCase)) Then
                                    HighlightFillColor = ItemstoHighlightwithBackColor(highlight_item)
                                ElseIf (String.Equals("No", highlight_item, StringComparison.InvariantCultureIgnoreCase)) Then
                                    HighlightFillColor = ItemstoHighlightwithBackColor(highlight_item)
                                End If
                            End If
                        Next
                    End If
                Next
                ' The flags are reset at each header, but the loop exits on the first matching
                ' header. Once the loop ends, they therefore show whether any header of the record
                ' matched.
                For Each header As String In Headers
                    istartsWithACL = False
                    startswithitem = False
                    If (IsHighlightNeeded AndAlso Not IsNothing(ItemstoHighlightwithColor)) Then
                        For Each highlight_item As String In ItemstoHighlightwithColorList
                            ' The first matching key wins. Both branches read the same dictionary
                            ' entry, so the key's own color is used.
                            If CBool(mGlob.IsListContaningValue(dataReader(header).ToString(), highlight_item, header, Columnkey, startswithColumnkey)) Then
                                startswithitem = True
                                If (String.Equals("Modified", highlight_item, StringComparison.InvariantCultureIgnoreCase)) Then
                                    HighlightColor = ItemstoHighlightwithColor(highlight_item)
                                Else
                                    HighlightColor = ItemstoHighlightwithColor(highlight_item)
                                End If
                                Exit For
                            End If
                        Next
                        If startswithitem Then
                            Exit For
                        End If
                    ElseIf (IsHighlightNeeded AndAlso (mGlob.IsListContaningItem(dataReader(header).ToString(), ItemstoHiglight, header, ishighlight) Or mGlob.IsListContaningPermissioons(dataReader(header).ToString(), PermissionstoHighlight, header, isContainingPermissions) Or mGlob.IsListContaningselectedAccounts(dataReader(header).ToString(), AccounttoHighlight, header, isContainingAccounts))) Then
                        istartsWithACL = True
                        Exit For
                    End If
                Next
                ' This loop writes cells up to ColumnName, using the same cut-off as the header
                ' row so that the columns line up.
                For Each header As String In Headers
                    If String.Equals(header, ColumnName, StringComparison.InvariantCultureIgnoreCase) Then
                        Exit For
                    End If
                    'Adding to the excel file
                    Dim cell = New Cell()
                    cell.DataType = CellValues.String
                    Dim value As New CellValue()
                    ' sStringValue holds only the current cell's text, because it is cleared at
                    ' the end of each iteration.
                    sStringValue.Append(dataReader(header).ToString())
                    If (istartsWithACL) Then
                        cell.StyleIndex = 1UI
                    End If
                    ' For a blue foreground match, a LightGray fill selects style 9 for Folder
                    ' Path and Sub-Folders and style 10 for other columns. A White fill selects 11
                    ' and 12 in the same way. Any other color keeps style 1 or the default.
                    If (startswithitem AndAlso HighlightColor = "Blue") Then
                        If (HighlightFillColor = "LightGray") Then
                            If (String.Equals(header, "Folder Path") Or String.Equals(header, "Sub-Folders")) Then
                                cell.StyleIndex = 9UI
                            Else
                                cell.StyleIndex = 10UI
                            End If
                        ElseIf (HighlightFillColor = "White") Then
                            If (String.Equals(header, "Folder Path") Or String.Equals(header, "Sub-Folders")) Then
                                cell.StyleIndex = 11UI
                            Else
                                cell.StyleIndex = 12UI
                            End If
                        End If
                    End If
                    ' When only the background matched, every column gets style 9 for LightGray or
                    ' 11 for White, whatever the header.
                    If ishighlightbackground And Not startswithitem Then
                        If (HighlightFillColor = "LightGray") Then
                            cell.StyleIndex = 9UI
                        ElseIf (HighlightFillColor = "White") Then
                            cell.StyleIndex = 11UI
                        End If
                    End If
                    ' The header name Folder Path is matched case-sensitively, while Sub-Folders
                    ' is matched ignoring case. A value equal to the previous record's Folder Path
                    ' is blanked; for example, a previous "C:\Data" and a current "c:\data" both
                    ' give an empty cell.
                    If (String.Equals(header, "Folder Path", StringComparison.InvariantCulture) Or String.Equals(header, "Sub-Folders", StringComparison.InvariantCultureIgnoreCase)) Then
                        If (String.Equals(oldcolumnValue, sStringValue.ToString(), StringComparison.InvariantCultureIgnoreCase)) Then
                            value.Text = ""
                            cell.Append(value)
                            ExcelReportwriter.WriteElement(cell)
                            ' startswithDN is reset per record. Once set, it also blanks later
                            ' path columns in the same row, such as Sub-Folders when it follows
                            ' Folder Path in Headers.
                            startswithDN = True
                        Else
                            If (startswithDN) Then
                                value.Text = ""
                                cell.Append(value)
                                ExcelReportwriter.WriteElement(cell)
                            Else
                                value.Text = sStringValue.ToString()
                                cell.Append(value)
                                ExcelReportwriter.WriteElement(cell)
                            End If
                        End If
                    Else
                        value.Text = sStringValue.ToString()
                        cell.Append(value)
                        ExcelReportwriter.WriteElement(cell)
                    End If
                    sStringValue.Length = 0
                    cell = Nothing
                    value = Nothing
                Next
                newRow = Nothing
                ' This counts rows on the current sheet. With a RowsPerPage of 1000, writing the
                ' 1000th row starts the rollover.
                AddedRowIndex = AddedRowIndex + 1
                If AddedRowIndex >= RowsPerPage Then
                    Dim relID As String = workbookPart.GetIdOfPart(worksheetPartItem)
                    StartIndex += 1
                    AddedRowIndex = 0

                    ' The rollover continues only while Items holds an entry beyond the new
                    ' StartIndex. Otherwise the method logs the condition and returns without
                    ' writing further records.
                    If StartIndex > 0 AndAlso Items.Count > StartIndex Then
                        AddedRowIndex = 0
                        IsReportInitialized = False

                        ' The writer is ended and closed for the current sheet before
                        ' InsertNewSheetAndUpdateSheetsIndex runs. That call must leave
                        ' ExcelReportwriter open on the new sheet, because rows are written right
                        ' after it.
                        ExcelReportwriter.WriteEndElement()
                        ExcelReportwriter.WriteEndElement()
                        ExcelReportwriter.Close()

                        InsertNewSheetAndUpdateSheetsIndex()

                        ' After a rollover, the header row is rewritten at the top of the new
                        ' sheet.
                        If Not IsReportInitialized Then
                            IsReportInitialized = True
                            Dim row = New Row()
                            ExcelReportwriter.WriteStartElement(row)
                            ' This loop writes the headers up to ColumnName, with no style index.
                            For Each header In Headers
                                If String.Equals(header, ColumnName, StringComparison.InvariantCultureIgnoreCase) Then
                                    Exit For
                                End If
                                Dim cell = New Cell()
                                cell.DataType = CellValues.String
                                Dim value As New CellValue()
                                value.Text = header
                                cell.Append(value)
                                ExcelReportwriter.WriteElement(cell)
                                cell = Nothing
                                value = Nothing
                            Next
                            ExcelReportwriter.WriteEndElement()
                            row = Nothing
                        End If
                        ' This opens an empty row so that the row end after this block has a
                        ' matching start on the new sheet.
                        ExcelReportwriter.WriteStartElement(New Row())
                    Else
                        WriteToLog(Err.Number, "Exiting since there are no more sheets to fill data", MODULE_NAME, "AppendDatareaderforMDB")
                        Return
                    End If

                End If
                ExcelReportwriter.WriteEndElement()

                ' Evaluation runs count written records and stop at EVAL_RECORD_COUNT, setting
                ' EvalLimiter so that callers can see the output was cut short. NFR and Consulting
                ' licenses use the same limit unless it is -1, which disables counting.
                If IsEval Then

                    EvalCounter = EvalCounter + 1
                    If EvalCounter >= EVAL_RECORD_COUNT Then
                        EvalLimiter = True
                        Exit While
                    End If
                ElseIf LicenseType = "NFR License" Or LicenseType = "Consulting License" Then
                    If EVAL_RECORD_COUNT <> -1 Then
                        EvalCounter = EvalCounter + 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit While
                        End If
                    End If
                End If
                sStringValue.Length = 0
                ' The reader must expose a "Folder Path" column. If it is missing, an exception is
                ' thrown here, caught below, and output stops after the current row.
                oldcolumnValue = dataReader("Folder Path").ToString()
            End While

        Catch ex As Exception
            ' The error is logged from Err and not rethrown, so the caller sees a normal return
            ' with whatever rows were written before the failure.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AppendDataReaderforMDB")
        End Try

    End Sub

End Class
