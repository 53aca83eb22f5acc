' Streams the rows of an OLE DB data reader into a spreadsheet worksheet through the shared
' ExcelReportwriter, as part of the CustomExcelExport class. Class-level flags make the first call
' write a product and timestamp row, the ReportHeaders key/value rows and the column heading row,
' so later calls append data rows only. Each record is scanned twice: once to decide the style of
' the whole row, then once to write its cells, blanking leading values that repeat the previous
' row held in ColumnCells. Rows are counted against RowsPerPage to move on to the next worksheet
' part in Items, and against a shared counter to stop at the evaluation record limit.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Wordprocessing
Imports System
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.IO
Imports System.Linq
Imports System.Text
Imports Pelvera.ReportServices.Reports
Imports DocumentFormat.OpenXml.Drawing
Imports W = DocumentFormat.OpenXml.Wordprocessing
Imports D = DocumentFormat.OpenXml.Drawing
Imports Wp = DocumentFormat.OpenXml.Drawing.Wordprocessing
Imports DocumentFormat.OpenXml.Vml
Imports System.Windows.Forms
Imports System.Data.SqlClient
Partial Public Class CustomExcelExport



    ''' <summary>
    ''' Reads dataReader until it ends, the record limit is hit or no sheet is left, and writes one
    ''' row per record with a cell for each name in Headers, read from the reader column of that
    ''' name. The two dictionaries map a match value to a color name, while the three lists drive a
    ''' plain highlight with a trailing comments cell. Rows go straight to the writer, so it must
    ''' already be inside an open SheetData element when this is called.
    ''' </summary>
    Public Sub AppendDatareaderforMDB(ByVal dataReader As OleDb.OleDbDataReader, ByVal Headers As List(Of String), _
                                          Optional ByVal IsHighlightNeeded As Boolean = False, _
                                          Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, _
                                          Optional ByVal Columnkey As String = "", _
                                          Optional ByVal ItemstoHiglight As List(Of String) = Nothing,
                                          Optional ByVal PermissionstoHighlight As List(Of String) = Nothing,
                                          Optional ByVal AccounttoHighlight As List(Of String) = Nothing,
                                          Optional ByVal ItemstoHighlightWithBackColor As Dictionary(Of String, String) = Nothing)

        ' Holds the text of one cell at a time; it is cleared after each cell and again at the end
        ' of each record.
        Dim recordValue As New StringBuilder
        Dim IsGroupHighlightEnabled As Boolean = False
        Dim IsItemHighlightEnabled As Boolean = False
        Dim IsPermissionEnabled As Boolean = False
        Dim IsAccountEnabled As Boolean = False
        Dim Highlightcomments As String = String.Empty
        Dim selectedAccounts As New List(Of String)
        Dim colorString As String = "red"
        Dim IsFontHighlighted As Boolean = False
        ' The same variable is passed to every value and back-color check for the whole call, so
        ' whatever state it holds is shared across rows.
        Dim IsValuehighlightedForFirst As Boolean = False
        ' Counts matches of the value Modified across all rows of this call and starts at zero on
        ' every call.
        Dim RepeatCount As Integer = 0
        ' Becomes True at the first cell that differs from the previous row; after that the rest
        ' of the row is written in full.
        Dim IsRepeating As Boolean = False

        'Newly Added Code
        Dim IsbackColorHighlighted As Boolean = False
        ' Filled with the keys of the font-color dictionary, which are tried in order against each
        ' cell; the first match for a cell decides its color.
        Dim selectedGroup As New List(Of String)

        Try

            '#Region "Appending Product Information(Name,Version and Evaluation Agreement" 'First Row

            If IsProductInfoWritten = False Then
                ' Add a Product Information Row at the beginning and add date and Time Stamp
                IsProductInfoWritten = True

                ' Written once per export, guarded by IsProductInfoWritten, and followed by an
                ' empty spacer row.
                Dim r As New DocumentFormat.OpenXml.Spreadsheet.Row

                'Start of Row
                ExcelReportwriter.WriteStartElement(r)
                'Col 1 - Product Name and Version
                Dim c As New DocumentFormat.OpenXml.Spreadsheet.Cell
                c.DataType = DocumentFormat.OpenXml.Spreadsheet.CellValues.String
                c.StyleIndex = 14
                Dim cv As New DocumentFormat.OpenXml.Spreadsheet.CellValue
                cv.Text = Productname & " v" & productVersion & " , " & DateTime.Now
                c.Append(cv)
                ExcelReportwriter.WriteElement(c)
                ExcelReportwriter.WriteEndElement()

                Dim newrow As New DocumentFormat.OpenXml.Spreadsheet.Row
                ExcelReportwriter.WriteStartElement(newrow)
                ExcelReportwriter.WriteEndElement()
                r = Nothing : c = Nothing : cv = Nothing : newrow = Nothing

            End If 'Product

            '#End Region


            '#Region "Append Deployment Information(Sql Server,SharePoint,etc.." 'Second Iteration

            If IsHeaderWritten = False Then

                IsHeaderWritten = True
                Dim colVal As String = String.Empty
                Dim newrowHeader As New DocumentFormat.OpenXml.Spreadsheet.Row
                Dim c As DocumentFormat.OpenXml.Spreadsheet.Cell

                ' Each ReportHeaders entry becomes its own single-cell row of the form key: value.
                ' An empty row follows the last entry.
                For Each key As String In ReportHeaders.Keys
                    c = New DocumentFormat.OpenXml.Spreadsheet.Cell
                    Dim newrow As New DocumentFormat.OpenXml.Spreadsheet.Row
                    Dim scv As New DocumentFormat.OpenXml.Spreadsheet.CellValue
                    c.StyleIndex = 14
                    ExcelReportwriter.WriteStartElement(newrow)
                    ' The key comes from the same collection being iterated, so the lookup finds
                    ' it.
                    ReportHeaders.TryGetValue(key, colVal)
                    c.DataType = DocumentFormat.OpenXml.Spreadsheet.CellValues.String
                    scv.Text = key + ": " + colVal
                    c.Append(scv)
                    ExcelReportwriter.WriteElement(c)
                    ExcelReportwriter.WriteEndElement()
                    scv = Nothing : newrow = Nothing : c = Nothing
                Next

                'Write a new row to differentiate
                ExcelReportwriter.WriteStartElement(newrowHeader)
                ExcelReportwriter.WriteEndElement()
                newrowHeader = Nothing
            End If 'Headers
            '#End Region


            '#Region "Appending Column Information - Headers" '3rd Iteration

            If Not IsReportInitialized Then

                ' Set back to False on a worksheet rollover, so each new sheet gets its own
                ' heading row.
                IsReportInitialized = True

                'Scenario - New Report is opened to generate. So Append Column Information before appending Row Data

                ' The extra "Highlight Comments" column is added only when highlighting uses the
                ' item, permission or account lists, with neither color dictionary given.
                WriteHeadingRow(Headers, IsHighlightNeeded AndAlso ItemstoHighlightwithColor Is Nothing AndAlso ItemstoHighlightWithBackColor Is Nothing)
            End If
            '#End Region

            '#Region "Appending Row Data" ' 4th Iteration

            If IsHighlightNeeded = True And Not IsNothing(ItemstoHighlightwithColor) Then

                For Each ValueToHighLight As String In ItemstoHighlightwithColor.Keys
                    selectedGroup.Add(ValueToHighLight)
                Next
            End If

            If IsHighlightNeeded = True And Not IsNothing(ItemstoHighlightWithBackColor) Then

                ' The keys of the back-color dictionary are collected here, and each is tested
                ' against every cell of every row.
                For Each ValueToHighLight As String In ItemstoHighlightWithBackColor.Keys
                    selectedAccounts.Add(ValueToHighLight)
                Next
            End If

            '4Th Iteration Started

            While dataReader.Read

                Dim newrow As New DocumentFormat.OpenXml.Spreadsheet.Row
                ExcelReportwriter.WriteStartElement(newrow)

                ' The per-row style flags start over for each record. The group, permission and
                ' account flags declared above are not reset here.
                IsItemHighlightEnabled = False
                IsFontHighlighted = False
                IsbackColorHighlighted = False
                ' First pass over the record: it only decides which style the whole row gets, and
                ' no cell is written yet.
                For Each column As String In Headers

                    'Coloring down the row if a value specified is in the Column Headers Collection
                    If IsHighlightNeeded = True AndAlso Not IsNothing(ItemstoHighlightwithColor) Then

                        For Each ValueToHighLight As String In selectedGroup
                            ' A match in any column sets the font highlight for the whole row. A
                            ' later matching column overrides the color chosen by an earlier one.
                            If IsListContaningValue(dataReader(column).ToString, ValueToHighLight, column, Columnkey, IsValuehighlightedForFirst) Then
                                IsFontHighlighted = True
                                'Add Repeat Change
                                If String.Equals("Modified", ValueToHighLight, StringComparison.InvariantCultureIgnoreCase) Then
                                    ' Matches of Modified cycle in fours. The first two use the
                                    ' dictionary color, the third and fourth use Black, and then
                                    ' the count restarts, so the fifth match is again the
                                    ' dictionary color.
                                    RepeatCount = RepeatCount + 1
                                    If RepeatCount = 3 Then
                                        colorString = "Black"
                                    ElseIf RepeatCount = 4 Then
                                        colorString = "Black"
                                        RepeatCount = 0
                                    Else
                                        colorString = ItemstoHighlightwithColor(ValueToHighLight)
                                    End If
                                Else
                                    colorString = ItemstoHighlightwithColor(ValueToHighLight)
                                End If

                                Exit For
                            End If
                        Next

                    ElseIf IsHighlightNeeded = True AndAlso (IsListContaningItem(dataReader(column).ToString, ItemstoHiglight, column, IsGroupHighlightEnabled) Or IsListContaningPermissioons(dataReader(column).ToString, PermissionstoHighlight, column, IsPermissionEnabled) Or IsListContaningselectedAccounts(dataReader(column).ToString, AccounttoHighlight, column, IsAccountEnabled)) Then
                        ' Reached only when no font-color dictionary is given. Or, unlike OrElse,
                        ' runs all three list checks, so each can update its own flag for the
                        ' comments cell. Exit For then ends the column scan, so columns after the
                        ' first match are not checked for a back color.
                        IsItemHighlightEnabled = True
                        Exit For
                    End If


                    If (IsHighlightNeeded = True AndAlso Not IsNothing(ItemstoHighlightWithBackColor)) Then

                        For Each ValueToHighLight As String In selectedAccounts
                            ' A match in any column gives every cell of the row the back-color
                            ' style.
                            If IsValueContainingInListForBackColor(dataReader(column).ToString(), ValueToHighLight, column, Columnkey, IsValuehighlightedForFirst) Then
                                Dim BackColor As String = ItemstoHighlightWithBackColor(ValueToHighLight)
                                IsbackColorHighlighted = True
                                Exit For
                            End If
                        Next
                    End If

                Next column


                ' Position of the current column, used to line it up with the previous row's value
                ' stored at the same position in ColumnCells.
                Dim ColIndex As Integer = 0
                IsRepeating = False

                For Each Column As String In Headers


                    Dim c As New DocumentFormat.OpenXml.Spreadsheet.Cell
                    c.DataType = DocumentFormat.OpenXml.Spreadsheet.CellValues.String
                    Dim cv As New DocumentFormat.OpenXml.Spreadsheet.CellValue

                    'Check for the value in the recordValue and put List Of Items Here
                    recordValue.Append(dataReader(Column).ToString)
                    ' Later checks take precedence: a font-color style can replace style 1, and
                    ' the back-color style 15 replaces both.
                    If IsItemHighlightEnabled = True Then
                        c.StyleIndex = 1
                    End If

                    If IsFontHighlighted = True Then

                        ' Color names map to style indexes: Red to 1, Green to 7, Blue to 8 and
                        ' Black to 0. Any other name leaves the style already set.
                        If colorString = "Red" Then
                            c.StyleIndex = 1
                        ElseIf colorString = "Green" Then
                            c.StyleIndex = 7
                        ElseIf colorString = "Blue" Then
                            c.StyleIndex = 8
                        ElseIf colorString = "Black" Then
                            c.StyleIndex = 0
                        End If

                    End If
                    'Back Color 
                    If IsbackColorHighlighted = True Then
                        c.StyleIndex = 15
                    End If
                    'Back Color End

                    If ColumnCells.Count = Headers.Count Then
                        ' Once ColumnCells holds a value for every header, leading cells equal to
                        ' the previous row's value at the same position, ignoring case, are
                        ' written empty. For example, a previous row A, X, 1 followed by a current
                        ' row A, Y, 1 gives the cells empty, Y, 1. The third value is kept because
                        ' the comparison stops at the first difference.
                        If IsRepeating = False Then
                            If String.Equals(ColumnCells.Values.ElementAtOrDefault(ColIndex), recordValue.ToString, StringComparison.InvariantCultureIgnoreCase) Then
                                cv.Text = ""
                                c.Append(cv)
                                ExcelReportwriter.WriteElement(c)
                            Else
                                cv.Text = recordValue.ToString
                                c.Append(cv)
                                ExcelReportwriter.WriteElement(c)
                                IsRepeating = True
                            End If
                        Else
                            cv.Text = recordValue.ToString
                            c.Append(cv)
                            ExcelReportwriter.WriteElement(c)
                        End If
                        ' The stored value is replaced only when the key at this position is this
                        ' column, so ColumnCells keeps the values of the last written record.
                        If ColumnCells.Keys.ElementAtOrDefault(ColIndex) = Column Then
                            ColumnCells.Remove(Column)
                            ColumnCells.Add(Column, dataReader(Column).ToString)
                        End If
                    Else
                        ' Until ColumnCells holds every header, as on the first row, each value is
                        ' written in full and recorded for the next row's comparison.
                        cv.Text = recordValue.ToString
                        c.Append(cv)
                        ExcelReportwriter.WriteElement(c)
                        ColumnCells.Add(Column, dataReader(Column).ToString)
                    End If
                    ColIndex = ColIndex + 1
                    ' Clearing the builder keeps each cell's text limited to its own column.
                    recordValue.Length = 0
                    c = Nothing : cv = Nothing
                Next Column


                'add item to highlight if applicable
                If IsItemHighlightEnabled AndAlso ItemstoHighlightWithBackColor Is Nothing Then
                    ' The comments cell goes after the last data cell. It lines up with the extra
                    ' heading column written when neither color dictionary is given.
                    Highlightcomments = GetHighlightcomments(IsGroupHighlightEnabled, IsPermissionEnabled, IsAccountEnabled)
                    If Not String.IsNullOrEmpty(Highlightcomments) Then
                        Dim newcell As New DocumentFormat.OpenXml.Spreadsheet.Cell
                        newcell.DataType = DocumentFormat.OpenXml.Spreadsheet.CellValues.String
                        Dim newcellval As New DocumentFormat.OpenXml.Spreadsheet.CellValue
                        newcellval.Text = Highlightcomments
                        newcell.Append(newcellval)
                        newcell.StyleIndex = 1
                        ExcelReportwriter.WriteElement(newcell)
                    End If
                End If
                newrow = Nothing

                'Incremental Value at the End of every Row Iteration
                'If we dont leave any space for the header,Then We should increment the AddedRowIndex and then check for the condition
                AddedRowIndex = AddedRowIndex + 1

                ' The page is full, so the export moves on to the next worksheet part in Items.
                ' The row just written is closed below, along with SheetData. The new sheet then
                ' gets its own header row.
                If AddedRowIndex >= RowsPerPage Then
                    Dim rId As String = workbookPart.GetIdOfPart(worksheetPartItem)
                    ' AddedRowIndex counts data rows only. With RowsPerPage set to 3, the third
                    ' data row on a sheet triggers the move, and the fourth lands on the next
                    ' sheet.
                    StartIndex = StartIndex + 1
                    AddedRowIndex = 0

                    'Closing Current Worksheet and Appending Data to the Next Worksheet
                    '#Region "Navigate to the Next WorkSheet when the Number of Rows Reaches the Row Per Page Limit"
                    If StartIndex > 0 AndAlso Items.Count > StartIndex Then

                        AddedRowIndex = 0
                        IsReportInitialized = False
                        ' These two calls close the current row and then SheetData before the
                        ' writer for this sheet is closed.
                        ExcelReportwriter.WriteEndElement()
                        ExcelReportwriter.WriteEndElement()
                        ExcelReportwriter.Close()

                        ' Writing continues on ExcelReportwriter right after this call, so it has
                        ' to leave the writer open on the next sheet's data.
                        InsertNewSheetAndUpdateSheetsIndex()


                        '#Region "Appending Column Information - Headers" '3rd Iteration on new worksheet

                        If Not IsReportInitialized Then

                            IsReportInitialized = True

                            'Scenario - New Report is opened to generate. So Append Column Information before appending Row Data

                            WriteHeadingRow(Headers, IsHighlightNeeded AndAlso ItemstoHighlightwithColor Is Nothing AndAlso ItemstoHighlightWithBackColor Is Nothing)
                        End If
                        '#End Region

                        ExcelReportwriter.WriteStartElement(New Row())

                    Else
                        ' With no worksheet part left, the method stops here and any remaining
                        ' records are not read.
                        mGlob.WriteToLog(Err.Number, "Exiting since there are no more sheets to fill data", MODULE_NAME, "AppendDatareaderforMDB")
                        Exit Try
                    End If
                    '#End Region
                End If

                ' Closes the current record's row. After a rollover, it closes the empty row
                ' opened on the new sheet instead, which keeps start and end calls paired.
                ExcelReportwriter.WriteEndElement()


                'Licensing
                '#Region "Licensing -- Checking Limits for Evaluation Agreement Version"
                If IsEval Then
                    ' The counter lives in mGlob, so the limit applies across all calls and sheets
                    ' of the export. With EVAL_RECORD_COUNT at 100 and the counter starting at 0,
                    ' the 100th row is written and closed, and then the loop ends.
                    mGlob.EvalCounter = mGlob.EvalCounter + 1
                    If mGlob.EvalCounter >= mGlob.EVAL_RECORD_COUNT Then
                        EvalLimiter = True
                        Exit While
                    End If
                ElseIf mGlob.LicenseType = "NFR License" Or mGlob.LicenseType = "Consulting License" Then
                    ' A count of -1 means these license types have no record limit. Otherwise they
                    ' are capped the same way as an evaluation.
                    If mGlob.EVAL_RECORD_COUNT <> -1 Then
                        mGlob.EvalCounter = mGlob.EvalCounter + 1
                        If mGlob.EvalCounter >= mGlob.EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit While
                        End If
                    End If
                End If
                '#End Region
                recordValue.Length = 0

            End While
            '#End Region

        Catch ex As Exception

            ' Every exception is logged and passed on to the caller. The writer may be left with
            ' elements still open.
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AppendDataReaderforMDB")
            Throw

        End Try

    End Sub


End Class
