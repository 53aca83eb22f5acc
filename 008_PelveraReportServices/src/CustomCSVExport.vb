' Writes a report as CSV text to the file at InputFileName in stages that share one instance's
' state. StartReportProcessing creates or overwrites the file with a title line and the name/value
' pairs gathered by AddReportHeader. Each Append method then reopens the file in append mode,
' writes a column-header row only if no earlier append on the instance has done so, and streams
' rows from a database reader, a DataGridView or a DataTable. EndReportProcessing closes the
' report with a no-data notice and optional legend text. The flags IsReportInitialized,
' DataAvailable and EvalLimiter carry over between these calls, so the order start, appends, end
' is what yields one well-formed file.
Imports System.Text
Imports System.IO

''' <summary>
''' Use one instance per output file. Every public write method opens its own writer on
''' InputFileName and closes it before it returns, so no file handle stays open between calls. No
''' method in this class clears the per-instance flags.
''' </summary>
Public Class CustomCSVExport

    ''' <summary>
    ''' Source label passed as the third argument of every WriteToLog call in this class; the fourth
    ''' argument names the method that failed.
    ''' </summary>
    Dim m As String = "Pelvera.ReportServices - CustomCSVExport"
    Public Property ReportName As String

    Public Property Productname As String

    Public Property ProductVersion As String

    Public Property InputFileName As String

    ''' <summary>
    ''' AddReportHeader stores both keys and values already wrapped in double quotes.
    ''' StartReportProcessing writes them in the order the dictionary enumerates them, one
    ''' name,value pair per line.
    ''' </summary>
    Public Property ReportHeaders As New Dictionary(Of String, String)

    ''' <summary>
    ''' Defaults to True, so a new instance counts every row it writes against EVAL_RECORD_COUNT
    ''' until a caller sets this to False.
    ''' </summary>
    Public Property IsEval As Boolean = True

    ''' <summary>
    ''' Set on the first row that any append method reads or writes. EndReportProcessing writes its
    ''' "No data is available" line only while this is still False, so one populated append is
    ''' enough to suppress that line.
    ''' </summary>
    Private Property DataAvailable As Boolean

    ''' <summary>
    ''' Guards the column-header row. Whichever append method runs first on the instance writes its
    ''' own headers and sets this, and later appends add their rows under those headers without
    ''' writing new ones, even if their columns differ.
    ''' </summary>
    Private Property IsReportInitialized As Boolean

    Private Property IsRecordSetAdded As Boolean

    ''' <summary>
    ''' Shared by every method, but each method assigns a new StreamWriter (append or overwrite) and
    ''' closes it before it returns. A writer from one call is never reused by the next.
    ''' </summary>
    Private Property CSVWriter As StreamWriter

    ''' <summary>
    ''' Becomes True when the row cap is reached. The grid and table appends check it before each
    ''' row and write nothing once it is set. The reader-based appends set it but never read it, so
    ''' they do not stop early because of an earlier call.
    ''' </summary>
    Private Property EvalLimiter As Boolean = False

    ''' <summary>
    ''' Both parts are quoted before they are stored, so StartReportProcessing can write them
    ''' directly. A second header with a name already present makes Dictionary.Add throw; that
    ''' exception is logged and the first value is kept.
    ''' </summary>
    Public Sub AddReportHeader(HeaderName As String, HeaderValue As String)
        Try
            ReportHeaders.Add(DblQuotes(HeaderName), DblQuotes(HeaderValue))
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, m, "AddReportHeader")
        End Try
    End Sub

    ''' <summary>
    ''' Wraps a value in single quotes and doubles each single quote inside it. For example, it's
    ''' becomes 'it''s'.
    ''' </summary>
    Public Function Quotes(data As Object) As String
        Dim ReturnValue As String = "'" & Replace(data.ToString(), "'", "''") & "'"
        Quotes = ReturnValue
    End Function

    ''' <summary>
    ''' Adds surrounding double quotes but leaves quotes inside the value unchanged. Callers in this
    ''' class double embedded quotes before calling this: a value a"b is first turned into a""b and
    ''' then written as "a""b".
    ''' </summary>
    Public Function DblQuotes(data As Object) As String
        Dim ReturnValue As String = Chr(34) & data.ToString() & Chr(34)
        DblQuotes = ReturnValue
    End Function

    ''' <summary>
    ''' Converts a value to text without adding quotes. It is used for the preamble lines, where the
    ''' stored header names and values already carry their quotes from AddReportHeader.
    ''' </summary>
    Public Function HeaderQuotes(data As Object) As String
        Dim ReturnVal As String
        ReturnVal = data.ToString()
        If ReturnVal Is Nothing Then ReturnVal = ""
        HeaderQuotes = ReturnVal
    End Function

    ''' <summary>
    ''' Appends the rows of a SqlDataReader, reading only the columns listed in Headers and looking
    ''' each one up by name. A header the reader lacks makes the lookup throw, and the catch then
    ''' logs the error and closes the file. For each row the method makes two passes over the
    ''' columns: the first decides whether the row is highlighted, the second formats and quotes
    ''' each cell. It then adds an optional comment cell, trims the trailing comma, writes the line
    ''' and checks the row cap.
    ''' </summary>
    Public Sub AppendDatareaderforSQL(dataReader As Data.SqlClient.SqlDataReader, Headers As List(Of String), Optional IsHighlightNeeded As Boolean = False, Optional ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional Columnkey As String = "", Optional ItemstoHiglight As List(Of String) = Nothing, Optional PermissionstoHighlight As List(Of String) = Nothing, Optional AccounttoHighlight As List(Of String) = Nothing, Optional ItemstoHighlightwithBackColor As Dictionary(Of String, String) = Nothing)
        ' iCount starts at 1 and lRowCount at 0 so that they differ on the first column of the
        ' first row. That difference triggers the first progress message.
        Dim iCount As Long = 1
        Dim lRowCount As Long
        Dim line As New StringBuilder
        Dim bRowHighlight As Boolean = False
        Dim bItemHighlighted As Boolean = False
        ' These three flags go to the three highlight checks and then to GetHighlightcomments,
        ' which builds the comment text from them. bwarning also decides between the error marker
        ' and the highlight marker for multi-line cells. They are declared once per call, not once
        ' per row.
        Dim bwarning As Boolean = False
        Dim blockedwarning As Boolean = False
        Dim accesswarning As Boolean = False
        Dim Highlightcomment As String = String.Empty
        Try
            ' True opens the file in append mode, so the rows land after the preamble from
            ' StartReportProcessing and after any earlier appends.
            CSVWriter = New StreamWriter(InputFileName, True)
            With CSVWriter
                ' Only the first append on this instance writes column names. Later calls go
                ' straight to the data rows.
                If Not IsReportInitialized Then
                    IsReportInitialized = True
                    Dim tmp As New StringBuilder
                    For Each FName As String In Headers
                        tmp.Append(DblQuotes(FName)).Append(",")
                    Next

                    ' The extra header column appears only when highlighting is requested and
                    ' ItemstoHiglight is supplied.
                    If IsHighlightNeeded Then
                        If ItemstoHiglight IsNot Nothing Then
                            tmp.Append(DblQuotes("Highlight Comments")).Append(",")
                        End If
                    End If

                    ' Every name was appended with a comma after it, so removing the last
                    ' character leaves exactly one comma between names. For example, "A","B",
                    ' becomes "A","B".
                    If tmp.ToString().EndsWith(",") Then
                        tmp.Remove(tmp.Length - 1, 1)
                    End If

                    CSVWriter.WriteLine(tmp.ToString())
                End If
                ' Read moves forward one row at a time. The loop ends when the reader runs out of
                ' rows, when a cancel is seen or when the row cap is reached.
                Do While dataReader.Read()
                    If Not DataAvailable Then DataAvailable = True

                    ' The row is scanned before any cell is formatted, so the marker can go on the
                    ' first output column even when a later column caused the match. bRowHighlight
                    ' is reset for each column and the loop exits on the first match, so
                    ' afterwards it is True only if some column matched. Because the checks are
                    ' joined with Or rather than OrElse, all three checks run for every column
                    ' tested.
                    For Each cn As String In Headers
                        bRowHighlight = False
                        bItemHighlighted = False
                        If IsHighlightNeeded AndAlso (IsListContaningItem(dataReader(cn).ToString(), ItemstoHiglight, cn, bwarning) Or IsListContaningPermissioons(dataReader(cn).ToString(), PermissionstoHighlight, cn, blockedwarning) Or IsListContaningselectedAccounts(dataReader(cn).ToString(), AccounttoHighlight, cn, accesswarning)) Then
                            bRowHighlight = True
                            Exit For
                        End If
                    Next

                    ' Second pass: builds one CSV line from the row, in the same column order as
                    ' the header row.
                    For Each cn As String In Headers
                        If Headers.Count >= 1 Then
                            Dim strval As String = String.Empty
                            ' Posts progress once per row. On row 0, iCount changes from 1 to 0
                            ' and the message reports 0 records written. The remaining columns of
                            ' that row see equal values and skip the update. After lRowCount is
                            ' increased to 1, the next row posts 1.
                            If iCount <> lRowCount Then
                                iCount = lRowCount
                                ExportProgStatus.taskStatus = [String].Format("Written records {0}", lRowCount.ToString())
                            End If
                            ' The cancel check runs for every column, so a cancel exits mid-row.
                            ' The partly built line is never written, and the rows written so far
                            ' are flushed and closed below.
                            If ExportProgStatus.isTaskCancel Then
                                Exit Do
                            End If

                            ' CR-LF pairs are replaced by a space so that each record stays on one
                            ' CSV line. A lone CR or LF is not matched here and passes through
                            ' unchanged.
                            If dataReader(cn).ToString().Contains(vbCrLf) Then
                                strval = dataReader(cn).ToString().Replace(vbCrLf, " ")

                                If strval.Contains(Chr(34)) Then
                                    ' Splitting on the quote character and rejoining with two
                                    ' quotes doubles the embedded quotes. For example, say "hi"
                                    ' splits into say , hi and an empty piece, and rejoins as say
                                    ' ""hi"". The separator is inserted before a piece only once
                                    ' the rebuilt text is non-empty.
                                    Dim columncontainingquotes() As String = strval.Split(Chr(34))
                                    strval = ""
                                    For Each splitstr As String In columncontainingquotes
                                        If Not String.IsNullOrEmpty(strval) Then
                                            strval += Chr(34) + Chr(34)
                                        End If
                                        strval += splitstr
                                    Next
                                End If

                                ' Only the first output column of a highlighted row gets a marker:
                                ' bItemHighlighted is set after the first marker and reset before
                                ' the next row's scan. When bwarning is set, the cell text is
                                ' replaced by the error marker rather than prefixed with it.
                                If bRowHighlight AndAlso Not bItemHighlighted Then
                                    If Not bwarning Then
                                        strval = "***Highlighted " & strval
                                    Else
                                        strval = "***ERROR "
                                    End If
                                    bItemHighlighted = True
                                End If

                                line.Append(DblQuotes(strval)).Append(",")
                            Else
                                strval = dataReader(cn).ToString()

                                ' Single-line values get the same quote doubling as the multi-line
                                ' branch above.
                                If strval.Contains(Chr(34)) Then
                                    Dim columncontainingquotes() As String = strval.Split(Chr(34))
                                    strval = ""
                                    For Each splitstr As String In columncontainingquotes
                                        If Not String.IsNullOrEmpty(strval) Then
                                            strval += Chr(34) + Chr(34)
                                        End If
                                        strval += splitstr
                                    Next
                                End If
                                ' In the single-line branch the marker is always the SELECTED
                                ' prefix, whatever the value of bwarning.
                                If bRowHighlight AndAlso Not bItemHighlighted Then
                                    strval = "***SELECTED " & strval
                                    bItemHighlighted = True
                                End If
                                line.Append(DblQuotes(strval)).Append(",")
                            End If
                        End If
                    Next
                    ' The comment cell goes after all data cells, matching the Highlight Comments
                    ' header when that header was written. An empty comment adds no cell.
                    If bRowHighlight Then
                        Highlightcomment = GetHighlightcomments(bwarning, blockedwarning, accesswarning)
                        If Not String.IsNullOrEmpty(Highlightcomment) Then
                            line.Append(DblQuotes(Highlightcomment)).Append(",")
                        End If
                    End If
                    ' Removes the comma left after the last cell, so the line has exactly one
                    ' fewer comma than it has cells.
                    If line.ToString().EndsWith(",") Then
                        line.Remove(line.Length - 1, 1)
                    End If
                    .WriteLine(line.ToString())

                    ' Row cap. While IsEval is set, each written row increases EvalCounter, and
                    ' when the counter reaches EVAL_RECORD_COUNT the loop stops after that row.
                    ' For example, with a cap of 50 and EvalCounter at 48, two more rows are
                    ' written and then EvalLimiter is set. EvalCounter is not declared in this
                    ' class, so this method adds to it rather than starting it from zero.
                    If IsEval Then
                        EvalCounter += 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit Do
                        End If
                    ElseIf (LicenseType = "NFR License" Or LicenseType = "Consulting License") AndAlso EVAL_RECORD_COUNT <> -1 Then
                        EvalCounter += 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit Do
                        End If
                    End If

                    ' lRowCount counts fully written rows and feeds the progress message. Setting
                    ' the length to 0 empties the builder for reuse on the next row.
                    lRowCount += 1
                    line.Length = 0
                Loop
            End With
            ' Reached when the reader is exhausted, on cancel or at the cap; closing releases the
            ' file for the next stage.
            CSVWriter.Flush()
            CSVWriter.Close()

        Catch ex As Exception
            ' Errors are logged and not rethrown, so the caller gets no exception. Closing here
            ' frees the file so that later calls can reopen it.
            WriteToLog(Err.Number, Err.Description, m, "AppendDataReaderforSQL")
            If CSVWriter IsNot Nothing Then CSVWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the SqlDataReader variant, applied to a SQLite reader. The header row,
    ''' highlight scan, progress and cancel handling, quote doubling, markers and row cap all behave
    ''' the same way.
    ''' </summary>
    Public Sub AppendDatareaderforSQLite(dataReader As Data.SQLite.SQLiteDataReader, Headers As List(Of String), Optional IsHighlightNeeded As Boolean = False, Optional ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional Columnkey As String = "", Optional ItemstoHiglight As List(Of String) = Nothing, Optional PermissionstoHighlight As List(Of String) = Nothing, Optional AccounttoHighlight As List(Of String) = Nothing, Optional ItemstoHighlightwithBackColor As Dictionary(Of String, String) = Nothing)

        Dim iCount As Long = 1
        Dim lRowCount As Long
        Dim line As New StringBuilder
        Dim bRowHighlight As Boolean = False
        Dim bItemHighlighted As Boolean = False
        Dim bwarning As Boolean = False
        Dim blockedwarning As Boolean = False
        Dim accesswarning As Boolean = False
        Dim Highlightcomment As String = String.Empty
        Try
            ' Opens in append mode, after the preamble and any earlier rows on this instance.
            CSVWriter = New StreamWriter(InputFileName, True)
            With CSVWriter
                If Not IsReportInitialized Then
                    IsReportInitialized = True
                    Dim tmp As New StringBuilder
                    For Each FName As String In Headers
                        tmp.Append(DblQuotes(FName)).Append(",")
                    Next

                    If IsHighlightNeeded Then
                        If ItemstoHiglight IsNot Nothing Then
                            tmp.Append(DblQuotes("Highlight Comments")).Append(",")
                        End If
                    End If

                    If tmp.ToString().EndsWith(",") Then
                        tmp.Remove(tmp.Length - 1, 1)
                    End If

                    CSVWriter.WriteLine(tmp.ToString())
                End If
                ' Each Read fetches the next SQLite row. Every name in Headers must be a column of
                ' the query.
                Do While dataReader.Read()
                    If Not DataAvailable Then DataAvailable = True

                    For Each cn As String In Headers
                        bRowHighlight = False
                        bItemHighlighted = False
                        ' The row is highlighted if any column matches any of the three lists. All
                        ' three checks run for each column tested, and the loop stops at the first
                        ' matching column.
                        If IsHighlightNeeded AndAlso (IsListContaningItem(dataReader(cn).ToString(), ItemstoHiglight, cn, bwarning) Or IsListContaningPermissioons(dataReader(cn).ToString(), PermissionstoHighlight, cn, blockedwarning) Or IsListContaningselectedAccounts(dataReader(cn).ToString(), AccounttoHighlight, cn, accesswarning)) Then
                            bRowHighlight = True
                            Exit For
                        End If
                    Next

                    For Each cn As String In Headers
                        If Headers.Count >= 1 Then
                            ' Progress is posted once per row, on its first column, reporting how
                            ' many rows were already written.
                            If iCount <> lRowCount Then
                                iCount = lRowCount
                                ExportProgStatus.taskStatus = [String].Format("Written records {0}", lRowCount.ToString())
                            End If
                            ' A cancel seen mid-row drops the partial line; the rows already
                            ' written stay in the file.
                            If ExportProgStatus.isTaskCancel Then
                                Exit Do
                            End If
                            Dim strval As String = String.Empty

                            ' Multi-line values are flattened to one line so the CSV record does
                            ' not break across lines.
                            If dataReader(cn).ToString().Contains(vbCrLf) Then
                                strval = dataReader(cn).ToString().Replace(vbCrLf, " ")

                                ' Embedded double quotes are doubled, as CSV requires inside a
                                ' quoted field.
                                If strval.Contains(Chr(34)) Then
                                    Dim columncontainingquotes() As String = strval.Split(Chr(34))
                                    strval = ""
                                    For Each splitstr As String In columncontainingquotes
                                        If Not String.IsNullOrEmpty(strval) Then
                                            strval += Chr(34) + Chr(34)
                                        End If
                                        strval += splitstr
                                    Next
                                End If

                                ' Marks only the first cell of a highlighted row; bwarning swaps
                                ' the prefix for the error marker text.
                                If bRowHighlight AndAlso Not bItemHighlighted Then
                                    If Not bwarning Then
                                        strval = "***Highlighted " & strval
                                    Else
                                        strval = "***ERROR "
                                    End If
                                    bItemHighlighted = True
                                End If

                                line.Append(DblQuotes(strval)).Append(",")
                            Else
                                strval = dataReader(cn).ToString()

                                If strval.Contains(Chr(34)) Then
                                    Dim columncontainingquotes() As String = strval.Split(Chr(34))
                                    strval = ""
                                    For Each splitstr As String In columncontainingquotes
                                        If Not String.IsNullOrEmpty(strval) Then
                                            strval += Chr(34) + Chr(34)
                                        End If
                                        strval += splitstr
                                    Next
                                End If


                                ' Single-line cells always get the SELECTED prefix when they are
                                ' the first cell of a highlighted row.
                                If bRowHighlight AndAlso Not bItemHighlighted Then
                                    strval = "***SELECTED " & strval
                                    bItemHighlighted = True
                                End If
                                line.Append(DblQuotes(strval)).Append(",")
                            End If
                        End If
                    Next
                    ' Adds the comment text built from the three flags as a final cell when it is
                    ' not empty.
                    If bRowHighlight Then
                        Highlightcomment = GetHighlightcomments(bwarning, blockedwarning, accesswarning)
                        If Not String.IsNullOrEmpty(Highlightcomment) Then
                            line.Append(DblQuotes(Highlightcomment)).Append(",")
                        End If
                    End If
                    If line.ToString().EndsWith(",") Then
                        line.Remove(line.Length - 1, 1)
                    End If
                    .WriteLine(line.ToString())

                    ' Applies the same row cap as the SqlDataReader variant; reaching it ends this
                    ' call's loop.
                    If IsEval Then
                        EvalCounter += 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit Do
                        End If
                    ElseIf (LicenseType = "NFR License" Or LicenseType = "Consulting License") AndAlso EVAL_RECORD_COUNT <> -1 Then
                        EvalCounter += 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit Do
                        End If
                    End If

                    ' Advances the written-row count used by the progress message and clears the
                    ' line builder.
                    lRowCount += 1
                    line.Length = 0
                Loop
            End With
            CSVWriter.Flush()
            CSVWriter.Close()
        Catch ex As Exception
            ' Logs the error without rethrowing and releases the file.
            WriteToLog(Err.Number, Err.Description, m, "AppendDatareaderforSQLite")
            If CSVWriter IsNot Nothing Then CSVWriter.Close()
        End Try

    End Sub

    ''' <summary>
    ''' OLE DB variant of the same row export. It posts no progress messages and checks for no
    ''' cancel, so it runs until the reader is exhausted or the row cap is hit. iCount only counts
    ''' the rows written.
    ''' </summary>
    Public Sub AppendDatareaderforMDB(dataReader As System.Data.OleDb.OleDbDataReader, Headers As List(Of String), Optional IsHighlightNeeded As Boolean = False, Optional ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional Columnkey As String = "", Optional ItemstoHiglight As List(Of String) = Nothing, Optional PermissionstoHighlight As List(Of String) = Nothing, Optional AccounttoHighlight As List(Of String) = Nothing, Optional ItemstoHighlightWithBackColor As Dictionary(Of String, String) = Nothing)

        Dim iCount As Long
        Dim line As New StringBuilder
        Dim bRowHighlight As Boolean = False
        Dim bItemHighlighted As Boolean = False
        Dim bwarning As Boolean = False
        Dim blockedwarning As Boolean = False
        Dim accesswarning As Boolean = False
        Dim Highlightcomment As String = String.Empty

        Try
            ' Appends to the file that StartReportProcessing created.
            CSVWriter = New StreamWriter(InputFileName, True)
            With CSVWriter
                If Not IsReportInitialized Then
                    IsReportInitialized = True
                    Dim tmp As New StringBuilder
                    For Each FName As String In Headers
                        tmp.Append(DblQuotes(FName)).Append(",")
                    Next
                    If IsHighlightNeeded Then
                        If ItemstoHiglight IsNot Nothing Then
                            tmp.Append(DblQuotes("Highlight Comments")).Append(",")
                        End If
                    End If
                    If tmp.ToString().EndsWith(",") Then
                        tmp.Remove(tmp.Length - 1, 1)
                    End If
                    CSVWriter.WriteLine(tmp.ToString())
                End If
                ' Rows are read by column name. A name in Headers that the reader lacks throws,
                ' and the error is logged below.
                Do While dataReader.Read()
                    If Not DataAvailable Then DataAvailable = True
                    For Each cn As String In Headers
                        bRowHighlight = False
                        bItemHighlighted = False
                        ' Pre-scan: the row is highlighted if any listed column matches one of the
                        ' three lists.
                        If IsHighlightNeeded AndAlso (IsListContaningItem(dataReader(cn).ToString(), ItemstoHiglight, cn, bwarning) Or IsListContaningPermissioons(dataReader(cn).ToString(), PermissionstoHighlight, cn, blockedwarning) Or IsListContaningselectedAccounts(dataReader(cn).ToString(), AccounttoHighlight, cn, accesswarning)) Then
                            bRowHighlight = True
                            Exit For
                        End If
                    Next
                    For Each cn As String In Headers
                        If Headers.Count >= 1 Then
                            Dim strval As String = String.Empty
                            ' CR-LF pairs become spaces and embedded quotes are doubled before the
                            ' value is wrapped.
                            If dataReader(cn).ToString().Contains(vbCrLf) Then
                                strval = dataReader(cn).ToString().Replace(vbCrLf, " ")
                                If strval.Contains(Chr(34)) Then
                                    Dim columncontainingquotes() As String = strval.Split(Chr(34))
                                    strval = ""
                                    For Each splitstr As String In columncontainingquotes
                                        If Not String.IsNullOrEmpty(strval) Then
                                            strval += Chr(34) + Chr(34)
                                        End If
                                        strval += splitstr
                                    Next
                                End If
                                ' The first cell of a highlighted multi-line row gets either the
                                ' highlight marker or, when bwarning is set, the error marker in
                                ' place of its text.
                                If bRowHighlight AndAlso Not bItemHighlighted Then
                                    If Not bwarning Then
                                        strval = "***Highlighted " & strval
                                    Else
                                        strval = "***ERROR "
                                    End If
                                    bItemHighlighted = True
                                End If
                                line.Append(DblQuotes(strval)).Append(",")
                            Else
                                strval = dataReader(cn).ToString()
                                If strval.Contains(Chr(34)) Then
                                    Dim columncontainingquotes() As String = strval.Split(Chr(34))
                                    strval = ""
                                    For Each splitstr As String In columncontainingquotes
                                        If Not String.IsNullOrEmpty(strval) Then
                                            strval += Chr(34) + Chr(34)
                                        End If
                                        strval += splitstr
                                    Next
                                End If
                                ' The first cell of a highlighted single-line row gets the
                                ' SELECTED prefix.
                                If bRowHighlight AndAlso Not bItemHighlighted Then
                                    strval = "***SELECTED " & strval
                                    bItemHighlighted = True
                                End If
                                line.Append(DblQuotes(strval)).Append(",")
                            End If
                        End If
                    Next
                    ' A non-empty comment becomes one extra trailing cell.
                    If bRowHighlight Then
                        Highlightcomment = GetHighlightcomments(bwarning, blockedwarning, accesswarning)
                        If Not String.IsNullOrEmpty(Highlightcomment) Then
                            line.Append(DblQuotes(Highlightcomment)).Append(",")
                        End If
                    End If
                    If line.ToString().EndsWith(",") Then
                        line.Remove(line.Length - 1, 1)
                    End If
                    .WriteLine(line.ToString())
                    ' Same cap rule: count each written row and stop once EvalCounter reaches
                    ' EVAL_RECORD_COUNT.
                    If IsEval Then
                        EvalCounter += 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit Do
                        End If
                    ElseIf (LicenseType = "NFR License" Or LicenseType = "Consulting License") AndAlso EVAL_RECORD_COUNT <> -1 Then
                        EvalCounter += 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit Do
                        End If
                    End If
                    ' Counts written rows and resets the builder for the next row.
                    iCount += 1
                    line.Length = 0
                Loop
            End With
            CSVWriter.Flush()
            CSVWriter.Close()
        Catch ex As Exception
            ' Logs and swallows the error after releasing the file.
            WriteToLog(Err.Number, Err.Description, m, "AppendDataReaderforMDB")
            If CSVWriter IsNot Nothing Then CSVWriter.Close()
        End Try


    End Sub

    ''' <summary>
    ''' Row export from SQL Server with three additions for comparison reports. First, ColumnName
    ''' marks a cut-off: that header and every header after it are left out of the output, and its
    ''' value in each row drives blank separator lines. Second, when IsCompareACLs is set, a match
    ''' of any ItemstoHighlightwithColor key puts a "*** " prefix on the first cell. Third, a Folder
    ''' Path equal to the previous row's is blanked. The reader must have a Folder Path column,
    ''' because each row reads it.
    ''' </summary>
    Public Sub AppendDatareaderforCompareACLUsingSQL(ByVal dataReader As System.Data.SqlClient.SqlDataReader, ByVal Headers As List(Of String), Optional ByVal IsHighlightNeeded As Boolean = False, _
        Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional Columnkey As String = "", Optional ItemstoHiglight As List(Of String) = Nothing, Optional PermissionstoHighlight As List(Of String) = Nothing, Optional AccounttoHighlight As List(Of String) = Nothing, _
        Optional IsCompareACLs As Boolean = False, Optional ItemstoHighlightwithBackColor As Dictionary(Of String, String) = Nothing, Optional ColumnName As String = "")
        Dim iCount As Long
        Dim line As New StringBuilder
        Dim valFolderPath As String = ""
        Dim bRowHighlight As Boolean = False
        Dim bItemHighlighted As Boolean = False
        Dim bwarning As Boolean = False
        Dim blockedwarning As Boolean = False
        Dim accesswarning As Boolean = False
        Dim Highlightcomment As String = String.Empty
        Dim FontStyleBoolean As Boolean = False
        Dim FontStyleBooleanFullText As Boolean = False
        Dim ItemstoHighlightKeys As New List(Of String)
        Dim isColorSet As Boolean = False
        Dim Showlimiter As String = "No"
        Dim isLimiterSet As Boolean = False
        Try
            CSVWriter = New StreamWriter(InputFileName, True)
            With CSVWriter
                If Not IsReportInitialized Then
                    IsReportInitialized = True
                    Dim tmp As New StringBuilder
                    For Each FName As String In Headers
                        ' The header stops at ColumnName. For example, headers A, B, Flag, C with
                        ' ColumnName set to Flag produce the header row "A","B".
                        If String.Equals(FName, ColumnName, StringComparison.InvariantCultureIgnoreCase) Then
                            Exit For
                        End If
                        tmp.Append(DblQuotes(FName)).Append(",")
                    Next

                    If IsHighlightNeeded Then
                        If ItemstoHiglight IsNot Nothing Then
                            tmp.Append(DblQuotes("Highlight Comments")).Append(",")
                        End If
                    End If

                    If tmp.ToString().EndsWith(",") Then
                        tmp.Remove(tmp.Length - 1, 1)
                    End If

                    CSVWriter.WriteLine(tmp.ToString())
                End If
                ' The keys are copied once, before any rows are read, and only when comparison
                ' highlighting is requested and a dictionary was supplied. Otherwise the list
                ' stays empty and no row gets the "*** " prefix.
                If IsCompareACLs AndAlso IsHighlightNeeded AndAlso Not IsNothing(ItemstoHighlightwithColor) Then
                    For Each it As String In ItemstoHighlightwithColor.Keys
                        ItemstoHighlightKeys.Add(it)
                    Next
                End If
                Do While dataReader.Read()
                    If Not DataAvailable Then DataAvailable = True

                    ' Reset for each row, so blanking of the folder columns depends only on the
                    ' current row's Folder Path.
                    isLimiterSet = False
                    ' Writes a blank line when the ColumnName value equals the expected value,
                    ' then flips the expected value between No and Yes. With values No, No, Yes,
                    ' Yes, No, blank lines go before rows 1, 3 and 5, one at each change of group.
                    For Each item As String In Headers
                        If String.Equals(item, ColumnName, StringComparison.InvariantCultureIgnoreCase) AndAlso String.Equals(dataReader(item).ToString(), Showlimiter, StringComparison.InvariantCultureIgnoreCase) Then
                            CSVWriter.WriteLine()
                            If Showlimiter = "No" Then
                                Showlimiter = "Yes"
                            ElseIf Showlimiter = "Yes" Then
                                Showlimiter = "No"
                            End If
                        End If
                    Next
                    ' Compares every column against every key. Any match sets the row-level flag,
                    ' and FontStyleBoolean is reset so that only the first written cell gets the
                    ' "*** " prefix.
                    If IsCompareACLs Then
                        FontStyleBooleanFullText = False
                        FontStyleBoolean = False
                        For Each it As String In Headers
                            For Each eff As String In ItemstoHighlightKeys
                                If IsListContaningValue(dataReader(it).ToString(), eff, it, Columnkey, isColorSet) Then
                                    FontStyleBooleanFullText = True
                                End If
                            Next
                        Next
                    End If
                    For Each cn As String In Headers
                        bRowHighlight = False
                        bItemHighlighted = False
                        ' The same three-list highlight scan as the plain SQL export, run over all
                        ' headers, including those past ColumnName.
                        If IsHighlightNeeded AndAlso (IsListContaningItem(dataReader(cn).ToString(), ItemstoHiglight, cn, bwarning) Or IsListContaningPermissioons(dataReader(cn).ToString(), PermissionstoHighlight, cn, blockedwarning) Or IsListContaningselectedAccounts(dataReader(cn).ToString(), AccounttoHighlight, cn, accesswarning)) Then
                            bRowHighlight = True
                            Exit For
                        End If
                    Next
                    ' Output cells stop at ColumnName, so each row has the same columns as the
                    ' cut-off header row.
                    For Each cn As String In Headers
                        If String.Equals(cn, ColumnName, StringComparison.InvariantCultureIgnoreCase) Then
                            Exit For
                        End If
                        If Headers.Count >= 1 Then
                            Dim strval As String = String.Empty
                            ' Multi-line values are flattened and have their quotes doubled.
                            If dataReader(cn).ToString().Contains(vbCrLf) Then
                                strval = dataReader(cn).ToString().Replace(vbCrLf, " ")
                                If strval.Contains(Chr(34)) Then
                                    Dim columncontainingquotes() As String = strval.Split(Chr(34))
                                    strval = ""
                                    For Each splitstr As String In columncontainingquotes
                                        If Not String.IsNullOrEmpty(strval) Then
                                            strval += Chr(34) + Chr(34)
                                        End If
                                        strval += splitstr
                                    Next
                                End If
                                If bRowHighlight AndAlso Not bItemHighlighted Then
                                    If Not bwarning Then
                                        strval = "***Highlighted " & strval
                                    Else
                                        strval = "***ERROR "
                                    End If
                                    bItemHighlighted = True
                                End If
                                ' The comparison prefix goes in front of any highlight marker, for
                                ' example "*** ***Highlighted text".
                                If FontStyleBooleanFullText AndAlso Not FontStyleBoolean Then
                                    strval = "*** " & strval
                                    FontStyleBoolean = True
                                End If
                                line.Append(DblQuotes(strval)).Append(",")
                            Else
                                ' Single-line value; quote doubling happens before the folder
                                ' blanking and the markers.
                                strval = dataReader(cn).ToString()
                                If strval.Contains(Chr(34)) Then
                                    Dim columncontainingquotes() As String = strval.Split(Chr(34))
                                    strval = ""
                                    For Each splitstr As String In columncontainingquotes
                                        If Not String.IsNullOrEmpty(strval) Then
                                            strval += Chr(34) + Chr(34)
                                        End If
                                        strval += splitstr
                                    Next
                                End If
                                ' valFolderPath holds the previous row's Folder Path. With Folder
                                ' Path values X, X, Y, the second row's Folder Path is blanked and
                                ' isLimiterSet blanks a Sub-Folders column that comes after it;
                                ' the third row shows Y. A Sub-Folders value equal to the previous
                                ' Folder Path is blanked as well. Multi-line cells skip this
                                ' comparison.
                                If String.Equals(cn, "Folder Path", StringComparison.InvariantCultureIgnoreCase) Or String.Equals(cn, "Sub-Folders", StringComparison.InvariantCultureIgnoreCase) Then
                                    If String.Equals(valFolderPath, strval) Then
                                        strval = ""
                                        isLimiterSet = True
                                    Else
                                        If isLimiterSet Then
                                            strval = ""
                                        End If
                                    End If
                                End If
                                ' The SELECTED prefix is applied after blanking, so a blanked
                                ' first cell of a highlighted row shows only the prefix.
                                If bRowHighlight AndAlso Not bItemHighlighted Then
                                    strval = "***SELECTED " & strval
                                    bItemHighlighted = True
                                End If
                                If FontStyleBooleanFullText AndAlso Not FontStyleBoolean Then
                                    strval = "*** " & strval
                                    FontStyleBoolean = True
                                End If

                                line.Append(DblQuotes(strval)).Append(",")
                            End If
                        End If
                    Next
                    ' The highlight comment is placed after the last kept column, not after the
                    ' columns dropped from ColumnName onward.
                    If bRowHighlight Then
                        Highlightcomment = GetHighlightcomments(bwarning, blockedwarning, accesswarning)
                        If Not String.IsNullOrEmpty(Highlightcomment) Then
                            line.Append(DblQuotes(Highlightcomment)).Append(",")
                        End If
                    End If
                    ' Drops the trailing comma before the line is written.
                    If line.ToString().EndsWith(",") Then
                        line.Remove(line.Length - 1, 1)
                    End If
                    .WriteLine(line.ToString())
                    ' Row cap, as in the other exports. Stopping here skips the Folder Path update
                    ' below, which no later row needs.
                    If IsEval Then
                        EvalCounter += 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit Do
                        End If
                    ElseIf (LicenseType = "NFR License" Or LicenseType = "Consulting License") AndAlso EVAL_RECORD_COUNT <> -1 Then
                        EvalCounter += 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit Do
                        End If
                    End If
                    ' Clears the builder. Folder Path is read only after the line is written, so
                    ' the next row compares against this row's value.
                    iCount += 1
                    line.Length = 0
                    valFolderPath = dataReader("Folder Path").ToString()
                Loop
            End With
            CSVWriter.Flush()
            CSVWriter.Close()
        Catch ex As Exception
            ' Logs, closes the file and does not rethrow.
            WriteToLog(Err.Number, Err.Description, m, "AppendDataReaderforSQL")
            If CSVWriter IsNot Nothing Then CSVWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' OLE DB version of the comparison export. It has the same cut-off at ColumnName, the same
    ''' No/Yes separator lines, the same "*** " key prefix and the same Folder Path blanking. The
    ''' reader must expose a Folder Path column.
    ''' </summary>
    Public Sub AppendDatareaderforCompareACLUsingMDB(ByVal dataReader As System.Data.OleDb.OleDbDataReader, ByVal Headers As List(Of String), Optional ByVal IsHighlightNeeded As Boolean = False, _
      Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional Columnkey As String = "", Optional ItemstoHiglight As List(Of String) = Nothing, Optional PermissionstoHighlight As List(Of String) = Nothing, Optional AccounttoHighlight As List(Of String) = Nothing, _
      Optional IsCompareACLs As Boolean = False, Optional ItemstoHighlightwithBackColor As Dictionary(Of String, String) = Nothing, Optional ColumnName As String = "")
        Dim iCount As Long
        Dim line As New StringBuilder
        Dim valFolderPath As String = ""
        Dim bRowHighlight As Boolean = False
        Dim bItemHighlighted As Boolean = False
        Dim bwarning As Boolean = False
        Dim blockedwarning As Boolean = False
        Dim accesswarning As Boolean = False
        Dim Highlightcomment As String = String.Empty
        Dim FontStyleBoolean As Boolean = False
        Dim FontStyleBooleanFullText As Boolean = False
        Dim ItemstoHighlightKeys As New List(Of String)
        Dim isColorSet As Boolean = False
        Dim Showlimiter As String = "No"
        Dim isLimiterSet As Boolean = False
        Try
            ' Appends after the preamble and any rows already written by this instance.
            CSVWriter = New StreamWriter(InputFileName, True)
            With CSVWriter
                If Not IsReportInitialized Then
                    IsReportInitialized = True
                    Dim tmp As New StringBuilder
                    For Each FName As String In Headers
                        ' Header names are written up to, but not including, ColumnName.
                        If String.Equals(FName, ColumnName, StringComparison.InvariantCultureIgnoreCase) Then
                            Exit For
                        End If
                        tmp.Append(DblQuotes(FName)).Append(",")
                    Next

                    If IsHighlightNeeded Then
                        If ItemstoHiglight IsNot Nothing Then
                            tmp.Append(DblQuotes("Highlight Comments")).Append(",")
                        End If
                    End If

                    If tmp.ToString().EndsWith(",") Then
                        tmp.Remove(tmp.Length - 1, 1)
                    End If

                    CSVWriter.WriteLine(tmp.ToString())
                End If
                ' Builds the key list for the "*** " prefix once per call, and only when all three
                ' conditions hold.
                If IsCompareACLs AndAlso IsHighlightNeeded AndAlso Not IsNothing(ItemstoHighlightwithColor) Then
                    For Each it As String In ItemstoHighlightwithColor.Keys
                        ItemstoHighlightKeys.Add(it)
                    Next
                End If
                Do While dataReader.Read()
                    If Not DataAvailable Then DataAvailable = True

                    isLimiterSet = False
                    ' Each time the ColumnName value matches the expected No or Yes, a blank line
                    ' is written and the expectation flips. This separates runs of one value from
                    ' runs of the other.
                    For Each item As String In Headers
                        If String.Equals(item, ColumnName, StringComparison.InvariantCultureIgnoreCase) AndAlso String.Equals(dataReader(item).ToString(), Showlimiter, StringComparison.InvariantCultureIgnoreCase) Then
                            CSVWriter.WriteLine()
                            If Showlimiter = "No" Then
                                Showlimiter = "Yes"
                            ElseIf Showlimiter = "Yes" Then
                                Showlimiter = "No"
                            End If
                        End If
                    Next
                    ' If any column equals any key, the row-level flag makes the first written
                    ' cell carry the "*** " prefix.
                    If IsCompareACLs Then
                        FontStyleBooleanFullText = False
                        FontStyleBoolean = False
                        For Each it As String In Headers
                            For Each eff As String In ItemstoHighlightKeys
                                If IsListContaningValue(dataReader(it).ToString(), eff, it, Columnkey, isColorSet) Then
                                    FontStyleBooleanFullText = True
                                End If
                            Next
                        Next
                    End If
                    ' Decides row highlighting before any cell is written.
                    For Each cn As String In Headers
                        bRowHighlight = False
                        bItemHighlighted = False
                        If IsHighlightNeeded AndAlso (IsListContaningItem(dataReader(cn).ToString(), ItemstoHiglight, cn, bwarning) Or IsListContaningPermissioons(dataReader(cn).ToString(), PermissionstoHighlight, cn, blockedwarning) Or IsListContaningselectedAccounts(dataReader(cn).ToString(), AccounttoHighlight, cn, accesswarning)) Then
                            bRowHighlight = True
                            Exit For
                        End If
                    Next
                    ' Stops at ColumnName so that the row width matches the header.
                    For Each cn As String In Headers
                        If String.Equals(cn, ColumnName, StringComparison.InvariantCultureIgnoreCase) Then
                            Exit For
                        End If
                        If Headers.Count >= 1 Then
                            Dim strval As String = String.Empty
                            ' Flattens CR-LF pairs and doubles quotes for multi-line cells.
                            If dataReader(cn).ToString().Contains(vbCrLf) Then
                                strval = dataReader(cn).ToString().Replace(vbCrLf, " ")

                                If strval.Contains(Chr(34)) Then
                                    Dim columncontainingquotes() As String = strval.Split(Chr(34))
                                    strval = ""
                                    For Each splitstr As String In columncontainingquotes
                                        If Not String.IsNullOrEmpty(strval) Then
                                            strval += Chr(34) + Chr(34)
                                        End If
                                        strval += splitstr
                                    Next
                                End If
                                If bRowHighlight AndAlso Not bItemHighlighted Then
                                    If Not bwarning Then
                                        strval = "***Highlighted " & strval
                                    Else
                                        strval = "***ERROR "
                                    End If
                                    bItemHighlighted = True
                                End If
                                ' The "*** " prefix is added once per row, ahead of any highlight
                                ' marker.
                                If FontStyleBooleanFullText AndAlso Not FontStyleBoolean Then
                                    strval = "*** " & strval
                                    FontStyleBoolean = True
                                End If
                                line.Append(DblQuotes(strval)).Append(",")
                            Else
                                strval = dataReader(cn).ToString()
                                If strval.Contains(Chr(34)) Then
                                    Dim columncontainingquotes() As String = strval.Split(Chr(34))
                                    strval = ""
                                    For Each splitstr As String In columncontainingquotes
                                        If Not String.IsNullOrEmpty(strval) Then
                                            strval += Chr(34) + Chr(34)
                                        End If
                                        strval += splitstr
                                    Next
                                End If
                                ' Blanks Folder Path when it repeats the previous row's value, and
                                ' blanks Sub-Folders after that. This leaves the folder shown only
                                ' on the first row of a run.
                                If String.Equals(cn, "Folder Path", StringComparison.InvariantCultureIgnoreCase) Or String.Equals(cn, "Sub-Folders", StringComparison.InvariantCultureIgnoreCase) Then
                                    If String.Equals(valFolderPath, strval) Then
                                        strval = ""
                                        isLimiterSet = True
                                    Else
                                        If isLimiterSet Then
                                            strval = ""
                                        End If
                                    End If
                                End If
                                ' The first cell of a highlighted row gets the SELECTED prefix
                                ' after any blanking.
                                If bRowHighlight AndAlso Not bItemHighlighted Then
                                    strval = "***SELECTED " & strval
                                    bItemHighlighted = True
                                End If
                                If FontStyleBooleanFullText AndAlso Not FontStyleBoolean Then
                                    strval = "*** " & strval
                                    FontStyleBoolean = True
                                End If

                                line.Append(DblQuotes(strval)).Append(",")
                            End If
                        End If
                    Next
                    ' The optional comment cell follows the last kept column.
                    If bRowHighlight Then
                        Highlightcomment = GetHighlightcomments(bwarning, blockedwarning, accesswarning)
                        If Not String.IsNullOrEmpty(Highlightcomment) Then
                            line.Append(DblQuotes(Highlightcomment)).Append(",")
                        End If
                    End If
                    If line.ToString().EndsWith(",") Then
                        line.Remove(line.Length - 1, 1)
                    End If
                    .WriteLine(line.ToString())
                    ' Row cap: count each written row and stop once the limit is reached.
                    If IsEval Then
                        EvalCounter += 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit Do
                        End If
                    ElseIf (LicenseType = "NFR License" Or LicenseType = "Consulting License") AndAlso EVAL_RECORD_COUNT <> -1 Then
                        EvalCounter += 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit Do
                        End If
                    End If
                    ' Clears the line for the next row.
                    iCount += 1
                    line.Length = 0
                    ' Remembers this row's Folder Path for the repeat test on the next row.
                    valFolderPath = dataReader("Folder Path").ToString()
                Loop
            End With
            CSVWriter.Flush()
            CSVWriter.Close()
        Catch ex As Exception
            ' Logs the error and releases the file without rethrowing.
            WriteToLog(Err.Number, Err.Description, m, "AppendDataReaderforMDB")
            If CSVWriter IsNot Nothing Then CSVWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Final stage, which appends to the file. If no append on this instance ever saw a row, it
    ''' writes a no-data line. If legend text is given, it writes a blank line followed by that
    ''' text. Errors are logged and not rethrown.
    ''' </summary>
    Public Sub EndReportProcessing(Optional legends As String = "")
        Dim highlightcomments As String = ""
        Try
            CSVWriter = New StreamWriter(InputFileName, True)
            With CSVWriter
                ' DataAvailable stays False only if every append call found no rows, so a report
                ' with data never gets this line.
                If Not DataAvailable Then
                    .WriteLine("No data is available")
                End If
                ' The legend is written as one WriteLine, so any line breaks inside the text come
                ' through unchanged.
                If Not String.Equals(String.Empty, legends, StringComparison.InvariantCultureIgnoreCase) Then
                    .WriteLine("")
                    highlightcomments = legends
                    .WriteLine(highlightcomments)
                End If
            End With
            CSVWriter.Flush()
            CSVWriter.Close()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, m, "EndReportProcessing")
        End Try
    End Sub

    ''' <summary>
    ''' First stage. False overwrites any existing file, so this must run before the appends. It
    ''' writes the product name and version with the current time, a blank line, one line per report
    ''' header and another blank line. It leaves the per-instance flags unchanged, so on an instance
    ''' that has already appended rows, the next append writes no column header.
    ''' </summary>
    Public Sub StartReportProcessing()
        Try
            CSVWriter = New StreamWriter(InputFileName, False)
            With CSVWriter
                ' The time comes from DateTime.Now converted by ToString, so its format follows
                ' the current culture.
                .WriteLine(HeaderQuotes(Productname & " v" & ProductVersion) & "," & HeaderQuotes(DateTime.Now))
                .WriteLine()
                ' Every key comes from the same dictionary, so TryGetValue finds each one. Names
                ' and values keep the quotes that AddReportHeader added.
                For Each hName As String In ReportHeaders.Keys
                    Dim hVal As String = String.Empty
                    ReportHeaders.TryGetValue(hName, hVal)
                    .WriteLine(HeaderQuotes(hName) & "," & HeaderQuotes(hVal))
                Next
                .WriteLine()
            End With
            CSVWriter.Close()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, m, "StartReportProcessing")
        End Try
    End Sub

    ''' <summary>
    ''' Exports what the grid holds: each column's HeaderText as a header, and each row's cells by
    ''' position. Convert.ToString turns empty cells into empty text. Rows are skipped entirely once
    ''' EvalLimiter is set, including a cap reached by an earlier call on this instance.
    ''' </summary>
    Public Sub AppendDataFromGridView(ByRef grd As DataGridView)
        Dim iCount As Long
        Dim line As New StringBuilder

        Try
            CSVWriter = New StreamWriter(InputFileName, True)
            With CSVWriter
                If Not IsReportInitialized Then
                    IsReportInitialized = True
                    Dim tmp As New StringBuilder
                    ' Uses the visible header text rather than the column names, and writes it
                    ' only if no earlier append has written a header row.
                    For Each col As DataGridViewColumn In grd.Columns
                        tmp.Append(DblQuotes(col.HeaderText)).Append(",")
                    Next
                    If tmp.ToString().EndsWith(",") Then
                        tmp.Remove(tmp.Length - 1, 1)
                    End If
                    CSVWriter.WriteLine(tmp.ToString())
                End If

                For Each dr As DataGridViewRow In grd.Rows
                    ' Every row is still visited after the cap is reached, but none is written.
                    If Not EvalLimiter Then
                        If Not DataAvailable Then DataAvailable = True

                        For colCount As Integer = 0 To grd.Columns.Count - 1
                            If grd.Columns.Count >= 1 Then
                                ' Flattens CR-LF pairs, then doubles quotes with Replace. For
                                ' example, a"b becomes a""b and is written as "a""b".
                                If Convert.ToString(dr.Cells(colCount).Value).Contains(vbCrLf) Then
                                    Dim strval As String = String.Empty
                                    strval = Convert.ToString(dr.Cells(colCount).Value).Replace(vbCrLf, " ").Replace(Chr(34), Chr(34) & Chr(34))
                                    line.Append(DblQuotes(strval)).Append(",")
                                Else
                                    line.Append(DblQuotes(Convert.ToString(dr.Cells(colCount).Value).Replace(Chr(34), Chr(34) & Chr(34)))).Append(",")
                                End If
                            End If
                        Next

                        If line.ToString().EndsWith(",") Then
                            line.Remove(line.Length - 1, 1)
                        End If
                        .WriteLine(line.ToString())

                        ' Counts each written row; reaching EVAL_RECORD_COUNT sets EvalLimiter and
                        ' leaves the row loop.
                        If IsEval Then
                            EvalCounter += 1
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                Exit For
                            End If
                        ElseIf (LicenseType = "NFR License" Or LicenseType = "Consulting License") AndAlso EVAL_RECORD_COUNT <> -1 Then
                            EvalCounter += 1
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                Exit For
                            End If
                        End If

                        ' Clears the builder so the next row starts from an empty line.
                        iCount += 1
                        line.Length = 0
                    End If
                Next
            End With
            CSVWriter.Flush()
            CSVWriter.Close()
        Catch ex As Exception
            ' Logs and releases the file; this method does not rethrow.
            WriteToLog(Err.Number, Err.Description, m, "AppendDataFromGridView")
            If CSVWriter IsNot Nothing Then CSVWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' DataTable version of the grid export. It takes headers from ColumnName and values from
    ''' dr(index).ToString(), so DBNull cells come out as empty text. Unlike the other appends, it
    ''' rethrows after logging.
    ''' </summary>
    Public Sub AppendDataFromDatatable(ByRef grd As DataTable)
        Dim iCount As Long
        Dim line As New StringBuilder

        Try
            CSVWriter = New StreamWriter(InputFileName, True)
            With CSVWriter
                If Not IsReportInitialized Then
                    IsReportInitialized = True
                    Dim tmp As New StringBuilder
                    ' Writes column names only if no earlier append on this instance has written a
                    ' header row.
                    For Each col As DataColumn In grd.Columns
                        tmp.Append(DblQuotes(col.ColumnName)).Append(",")
                    Next
                    If tmp.ToString().EndsWith(",") Then
                        tmp.Remove(tmp.Length - 1, 1)
                    End If
                    CSVWriter.WriteLine(tmp.ToString())
                End If

                For Each dr As DataRow In grd.Rows
                    ' Stops writing once any call on this instance has reached the row cap.
                    If Not EvalLimiter Then
                        If Not DataAvailable Then DataAvailable = True

                        For colCount As Integer = 0 To grd.Columns.Count - 1
                            If grd.Columns.Count >= 1 Then
                                ' Flattens CR-LF pairs and doubles embedded quotes before wrapping
                                ' each value.
                                If dr(colCount).ToString().Contains(vbCrLf) Then
                                    Dim strval As String = String.Empty
                                    strval = dr(colCount).ToString().Replace(vbCrLf, " ").Replace(Chr(34), Chr(34) & Chr(34))
                                    line.Append(DblQuotes(strval)).Append(",")
                                Else
                                    line.Append(DblQuotes(dr(colCount).ToString().Replace(Chr(34), Chr(34) & Chr(34)))).Append(",")
                                End If
                            End If
                        Next

                        If line.ToString().EndsWith(",") Then
                            line.Remove(line.Length - 1, 1)
                        End If
                        .WriteLine(line.ToString())

                        ' Same cap rule as the grid export.
                        If IsEval Then
                            EvalCounter += 1
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                Exit For
                            End If
                        ElseIf (LicenseType = "NFR License" Or LicenseType = "Consulting License") AndAlso EVAL_RECORD_COUNT <> -1 Then
                            EvalCounter += 1
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                Exit For
                            End If
                        End If

                        ' Resets the line for the next row.
                        iCount += 1
                        line.Length = 0
                    End If
                Next
            End With
            CSVWriter.Flush()
            CSVWriter.Close()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, m, "AppendDataFromGridView")
            If CSVWriter IsNot Nothing Then CSVWriter.Close()
            ' After logging and closing, the exception is rethrown, so the caller learns that the
            ' export failed.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes table rows grouped under extra "expander" rows. When a row's key column matches
    ''' ParentColumnName, a line holding the value of the ParentExpanderName column is written
    ''' first. In child mode, a line holding the value of the ChildExpanderName column may follow.
    ''' Every data row is written in full from ParentExpanderColumnIndex onward.
    ''' </summary>
    Public Sub AppendUserReportDataFromDatatable(ByRef grd As DataTable, ByRef UserReport As String, Optional ByVal ParentExpanderName As String = Nothing, Optional ByVal ChildExpanderName As String = Nothing, Optional ByVal ParentColumnName As String = Nothing, Optional ByVal ChildColumnName As String = Nothing)
        Dim iCount As Long
        Dim line As New StringBuilder
        Dim rowCount As Integer = 0
        Dim ParentExpanderIndex As Integer = 0
        Dim ChildExpanderIndex As Integer = 0
        Dim ParentExpanderColumnIndex As Integer = 0
        Dim ChildExpanderColumnindex As Integer = 0

        Try
            CSVWriter = New StreamWriter(InputFileName, True)
            With CSVWriter
                If Not IsReportInitialized Then
                    IsReportInitialized = True
                    Dim tmp As New StringBuilder
                    ' The header row is one empty quoted cell per column, so the first line of
                    ' this section carries no column names.
                    For Each col As DataColumn In grd.Columns
                        tmp.Append(DblQuotes("")).Append(",")
                    Next
                    If tmp.ToString().EndsWith(",") Then
                        tmp.Remove(tmp.Length - 1, 1)
                    End If
                    CSVWriter.WriteLine(tmp.ToString())
                End If
                rowCount = 0

                ' DataColumnCollection.IndexOf returns -1 for a name the table lacks. The later
                ' dr(-1) lookup then throws, and the catch logs the error.
                If ParentExpanderName IsNot Nothing Or Not String.IsNullOrEmpty(ParentExpanderName) Then
                    ParentExpanderIndex = grd.Columns.IndexOf(ParentExpanderName)
                End If

                If ChildExpanderName IsNot Nothing Or Not String.IsNullOrEmpty(ChildExpanderName) Then
                    ChildExpanderIndex = grd.Columns.IndexOf(ChildExpanderName)
                End If
                ' The key columns are fixed positions: with a child name, column 2 holds the
                ' parent key and column 1 the child key; otherwise column 1 holds the parent key
                ' and column 0 is the unused child position.
                If ParentColumnName IsNot Nothing Or Not String.IsNullOrEmpty(ParentColumnName) Then
                    If Not String.IsNullOrEmpty(ChildColumnName) Then
                        ParentExpanderColumnIndex = 2
                        ChildExpanderColumnindex = 1
                    Else
                        ParentExpanderColumnIndex = 1
                        ChildExpanderColumnindex = 0
                    End If
                End If
                Dim LastrowIndex As Integer = 0

                ' Sets the width of the expander lines. With 6 columns and no child, the loop runs
                ' 0 to 4, giving 5 cells; with a child it runs 0 to 3, giving 4 cells. Those
                ' widths match the data rows, which skip the first 1 or 2 columns.
                If ChildExpanderName Is Nothing Or String.IsNullOrEmpty(ChildExpanderName) Then
                    LastrowIndex = 2
                Else
                    LastrowIndex = 3
                End If

                For Each dr As DataRow In grd.Rows
                    If Not EvalLimiter Then
                        If Not DataAvailable Then DataAvailable = True
                        rowCount = rowCount + 1
                        ' Without a parent expander name, a log entry is written for every row,
                        ' and each data row is still written below without an expander line.
                        If String.IsNullOrEmpty(ParentExpanderName) Then
                            WriteToLog(Err.Number, "The parent Expander Name is Empty", m, "AppendUserReportDataFromDatatable")
                        ElseIf ChildExpanderName Is Nothing Or String.IsNullOrEmpty(ChildExpanderName) Then
                            ' Parent-only mode. The key is compared case-insensitively through
                            ' ToLower, and on a match an expander line carries the
                            ' ParentExpanderName value in its first cell and empty cells after it.
                            If dr(ParentExpanderColumnIndex).ToString().ToLower() = ParentColumnName.ToLower() Then
                                For colCount As Integer = 0 To grd.Columns.Count - LastrowIndex
                                    If colCount = 0 Then
                                        line.Append(DblQuotes(dr(ParentExpanderIndex).ToString())).Append(",")
                                    Else
                                        line.Append(DblQuotes("")).Append(",")
                                    End If
                                Next
                                If line.ToString().EndsWith(",") Then
                                    line.Remove(line.Length - 1, 1)
                                End If
                                .WriteLine(line.ToString())
                                line.Length = 0
                            End If
                        Else
                            If dr(ParentExpanderColumnIndex).ToString().ToLower() = ParentColumnName.ToLower() Then
                                ' The parent line is written when the child key matches or when
                                ' this is the first row. The repeated parent test always holds
                                ' here, because the outer If already checked it.
                                If dr(ChildExpanderColumnindex).ToString().ToLower() = ChildColumnName.ToLower() Or (dr(ParentExpanderColumnIndex).ToString().ToLower() = ParentColumnName.ToLower() And rowCount = 1) Then
                                    For colCount As Integer = 0 To grd.Columns.Count - LastrowIndex
                                        If colCount = 0 Then
                                            line.Append(DblQuotes(dr(ParentExpanderIndex).ToString())).Append(",")
                                        Else
                                            line.Append(DblQuotes("")).Append(",")
                                        End If
                                    Next
                                    If line.ToString().EndsWith(",") Then
                                        line.Remove(line.Length - 1, 1)
                                    End If
                                    .WriteLine(line.ToString())
                                    line.Length = 0
                                End If
                                ' Any UserReport other than TRUE, in any letter case, also gets a
                                ' child line, which carries the ChildExpanderName value in its
                                ' first cell.
                                If UserReport.ToUpper() <> "TRUE" Then
                                    For colCount As Integer = 0 To grd.Columns.Count - LastrowIndex
                                        If colCount = 0 Then
                                            line.Append(DblQuotes(dr(ChildExpanderIndex).ToString())).Append(",")
                                        Else
                                            line.Append(DblQuotes("")).Append(",")
                                        End If
                                    Next
                                    If line.ToString().EndsWith(",") Then
                                        line.Remove(line.Length - 1, 1)
                                    End If
                                    .WriteLine(line.ToString())
                                    line.Length = 0
                                End If
                            End If
                        End If
                        ' Writes the data row from ParentExpanderColumnIndex onward, dropping the
                        ' leading key columns. Only CR-LF pairs are replaced; embedded quotes go
                        ' to DblQuotes unchanged.
                        For colCount As Integer = 0 To grd.Columns.Count - 1
                            If grd.Columns.Count >= 1 AndAlso colCount >= ParentExpanderColumnIndex Then
                                If dr(colCount).ToString().Contains(vbCrLf) Then
                                    Dim strval As String = String.Empty
                                    strval = dr(colCount).ToString().Replace(vbCrLf, " ")
                                    line.Append(DblQuotes(strval)).Append(",")
                                Else
                                    line.Append(DblQuotes(dr(colCount).ToString())).Append(",")
                                End If
                            End If
                        Next
                        ' The trailing comma is trimmed before the row is written.
                        If line.ToString().EndsWith(",") Then
                            line.Remove(line.Length - 1, 1)
                        End If
                        .WriteLine(line.ToString())
                        ' Applies the same row cap as the other exports; expander lines do not
                        ' count towards it.
                        If IsEval Then
                            EvalCounter += 1
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                Exit For
                            End If
                        ElseIf (LicenseType = "NFR License" Or LicenseType = "Consulting License") AndAlso EVAL_RECORD_COUNT <> -1 Then
                            EvalCounter += 1
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                Exit For
                            End If
                        End If
                        ' Clears the builder before the next row.
                        iCount += 1
                        line.Length = 0
                    End If
                Next
            End With
            CSVWriter.Flush()
            CSVWriter.Close()
        Catch ex As Exception
            ' Logs and releases the file; the exception is not rethrown.
            WriteToLog(Err.Number, Err.Description, m, "AppendUserReportDataFromGridView")
            If CSVWriter IsNot Nothing Then CSVWriter.Close()
        End Try
    End Sub

End Class
