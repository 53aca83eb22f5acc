' Writes a tabular HTML report to the file named by InputFileName in three stages that must run in
' order. StartReportProcessing truncates the file and writes the page head, the styles, a product
' line and a key/value table built from ReportHeaders, and it leaves a header row open. One or
' more Append methods reopen the file in append mode, fill that header row once, and add one table
' row per record from a data reader, a DataGridView or a DataTable. EndReportProcessing closes the
' table and the page. The private flags IsReportInitialized, DataAvailable and EvalLimiter carry
' state between these calls and are only ever set to True, so one instance serves one report.
' Errors are logged through WriteToLog and swallowed, except in AppendDataFromDataTable, which
' rethrows them.
Imports System.Windows.Forms

Public Class CustomHTMLExport

    ''' <summary>
    ''' Used only as the page title by StartReportProcessing, where it is written without escaping,
    ''' so any markup in it reaches the page as is.
    ''' </summary>
    Private _ReportName As String
    Public Property ReportName As String
        Get
            Return _ReportName
        End Get
        Set(ByVal value As String)
            _ReportName = value
        End Set
    End Property
    ''' <summary>
    ''' Written unescaped by StartReportProcessing, together with ProductVersion, as the bold line
    ''' "Productname vProductVersion" at the top of the page.
    ''' </summary>
    Private _Productname As String
    Public Property Productname As String
        Get
            Return _Productname
        End Get
        Set(ByVal value As String)
            _Productname = value
        End Set
    End Property
    Private _ProductVersion As String
    Public Property ProductVersion As String
        Get
            Return _ProductVersion
        End Get
        Set(ByVal value As String)
            _ProductVersion = value
        End Set
    End Property
    ''' <summary>
    ''' Path of the report file. Every method opens a fresh StreamWriter on this path.
    ''' StartReportProcessing overwrites the file and all other methods append to it, so the path
    ''' must stay the same for the life of one report.
    ''' </summary>
    Private _InputFileName As String
    Public Property InputFileName As String
        Get
            Return _InputFileName
        End Get
        Set(ByVal value As String)
            _InputFileName = value
        End Set
    End Property
    ''' <summary>
    ''' Read only by StartReportProcessing, so entries must be added before it runs. Assigning the
    ''' property replaces the dictionary, which drops anything added earlier through
    ''' AddReportHeader. Keys are written raw and values have angle brackets escaped.
    ''' </summary>
    Private _ReportHeaders As New Generic.Dictionary(Of String, String)
    Public Property ReportHeaders As Generic.Dictionary(Of String, String)
        Get
            Return _ReportHeaders
        End Get
        Set(ByVal value As Generic.Dictionary(Of String, String))
            _ReportHeaders = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True, so unless a caller sets IsEval to False, every Append method stops once
    ''' EvalCounter reaches EVAL_RECORD_COUNT, whatever the license type.
    ''' </summary>
    Private _IsEval As Boolean = True
    Public Property IsEval As Boolean
        Get
            Return _IsEval
        End Get
        Set(ByVal value As Boolean)
            _IsEval = value
        End Set
    End Property
    ''' <summary>
    ''' Set to True when any Append method reads its first record and never cleared.
    ''' EndReportProcessing checks it to decide whether to write the "No data is available" notice.
    ''' </summary>
    Private Property DataAvailable As Boolean
    ''' <summary>
    ''' Ensures that only the first Append call writes the column header cells and the closing tag
    ''' of the header row that StartReportProcessing left open. Later calls go straight to the data
    ''' rows.
    ''' </summary>
    Private Property IsReportInitialized As Boolean
    Private Property IsRecordSetAdded As Boolean
    ''' <summary>
    ''' Set once the row cap is hit. AppendDataFromGridView and AppendDataFromDataTable then skip
    ''' every remaining row, including rows in later calls, because nothing resets the flag.
    ''' </summary>
    Private Property EvalLimiter As Boolean = False
    ''' <summary>
    ''' Reassigned by each method and closed before that method returns, so no writer stays open
    ''' between calls.
    ''' </summary>
    Private Property HTMLWriter As System.IO.StreamWriter


    ''' <summary>
    ''' Source label passed to WriteToLog by every Catch block in this class.
    ''' </summary>
    Dim strClass As String = "Pelvera.ReportServices - CustomHTMLExport"
    ''' <summary>
    ''' Only the charset value placed in the page's Meta tag. Each method picks its own StreamWriter
    ''' encoding separately.
    ''' </summary>
    Dim encoding As String =  "UTF-8"
    Dim progsettings As New ExportProgressSettings
    ''' <summary>
    ''' Dictionary.Add throws on a duplicate or Nothing key. The exception is logged and swallowed,
    ''' so the first value stored for a key is the one kept. The header only appears if this is
    ''' called before StartReportProcessing.
    ''' </summary>
    Public Sub AddReportHeader(ByVal HeaderName As String, ByVal HeaderValue As String)
        Try
            ReportHeaders.Add(HeaderName, HeaderValue)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strClass, "AddReportHeader")
        End Try
    End Sub


#Region "CreateComparisonReport"
    ''' <summary>
    ''' Writes each record of a SQL Server reader as one comparison-report row. columnName names a
    ''' marker column: that column and every header after it are left out of both the header row and
    ''' the data rows. The marker column's "Yes"/"No" values trigger black separator rows. Cells are
    ''' coloured from ItemstoHighlightwithColor, ItemstoHighlightwithBackColor or the three item
    ''' lists. The reader must expose a "Folder Path" column, because it is read after every row.
    ''' </summary>
    Public Sub AppendDatareaderforCompareACLUsingSQL(ByVal dataReader As SqlClient.SqlDataReader, ByVal Headers As Generic.List(Of String), Optional IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Generic.Dictionary(Of String, String) = Nothing, Optional Columnkey As String = "", Optional ByVal ItemstoHiglight As Generic.List(Of String) = Nothing, Optional PermissionstoHighlight As Generic.List(Of String) = Nothing, Optional AccounttoHighlight As Generic.List(Of String) = Nothing, Optional IsCompareACLs As Boolean = False, Optional ByVal ItemstoHighlightwithBackColor As Generic.Dictionary(Of String, String) = Nothing, Optional columnName As String = "")
        Dim sb As New System.Text.StringBuilder
        ' Holds the previous row's Folder Path. The Folder Path and Sub-Folders cells of the
        ' current row are compared with it, so a path repeated from the row above can be written
        ' as a blank coloured cell.
        Dim lastFol As String = ""
        Dim IsItemstoHiglight As Boolean = False
        Dim IsPermissionstoHighlight As Boolean = False
        Dim IsAccounttoHighlight As Boolean = False
        Dim count As Long
        Dim ItemColorList As New Generic.List(Of String) 'Added to check the values  contains in the list to highlight
        Dim Highlightcolor As String = ""
        Dim flag As Boolean = False
        Dim falgstrike As Boolean = False
        Dim IsValueFound As Boolean = False
        Dim BackColorList As New Generic.List(Of String) 'Added for FromField and ToField
        Dim BackcolorHighlight As String = ""

        ' The marker value that triggers the next black separator row. It starts at "No" and flips
        ' after each separator, so a separator appears at each switch between "No" and "Yes"
        ' groups.
        Dim ColorCount As String = "No"
        ' Reset at the start of every row. Once one Folder Path or Sub-Folders cell in a row
        ' matches lastFol, later cells of those two columns in the same row are also written
        ' blank.
        Dim EndColor As Boolean = False
        Try


            ' Opened in append mode, so StartReportProcessing must already have written the page
            ' start and the open header row into the file.
            HTMLWriter = New System.IO.StreamWriter(InputFileName, True)
            With HTMLWriter
                ' The empty Then branch is deliberate: header cells go out only on the first
                ' Append call for this instance.
                If IsReportInitialized Then

                Else
                    IsReportInitialized = True
                    ' Header cells stop at columnName. For example, Headers A, B, Marker, C with
                    ' columnName "Marker" produce only A and B. If columnName is "" and no header
                    ' is empty, all headers are written.
                    For Each HeaderName As String In Headers
                        If Headers.Count >= 1 Then
                            If String.Equals(HeaderName, columnName, StringComparison.InvariantCultureIgnoreCase) Then
                                'Get only checkbox values in groupname because only these user and group should be shown groupname with bacolor
                                Exit For
                            Else
                                HTMLWriter.WriteLine("     <Th>" & HeaderName & "</Th>")
                            End If
                        End If
                    Next

                    ' The extra header cell appears only when highlighting is on and no colour
                    ' dictionary is given. The per-row comment cell written after the data cells
                    ' tests the same condition, so each row keeps the same number of cells as the
                    ' header.
                    If IsHighlightNeeded And ItemstoHighlightwithColor Is Nothing Then
                        HTMLWriter.WriteLine("  <Th>Highlight Comments </Th>")
                    End If
                    HTMLWriter.WriteLine("    </Tr>")
                End If
                ' The dictionary keys are copied into a list in the dictionary's enumeration
                ' order. That order matters because the foreground scan takes the first key that
                ' matches.
                If (IsHighlightNeeded And Not (IsNothing(ItemstoHighlightwithColor))) Then
                    For Each key As String In ItemstoHighlightwithColor.Keys
                        ItemColorList.Add(key)

                    Next
                End If
                If (IsHighlightNeeded And Not (IsNothing(ItemstoHighlightwithBackColor))) Then
                    For Each key As String In ItemstoHighlightwithBackColor.Keys
                        BackColorList.Add(key)
                    Next
                End If
                ' Each pass writes an optional separator row, then one data row, then checks the
                ' row cap.
                Do While dataReader.Read()
                    'Eval Checking
                    If Not DataAvailable Then
                        DataAvailable = True
                    End If
                    ' Separator check. For marker values No, No, Yes, Yes, No, separators are
                    ' written before rows 1, 3 and 5. The comparison is case-sensitive, so "no"
                    ' never matches. If the first value is "Yes", no separator appears until a
                    ' "No" arrives.
                    For Each HeaderName As String In Headers
                        If String.Equals(HeaderName, columnName, StringComparison.InvariantCultureIgnoreCase) Then
                            If String.Equals(dataReader(HeaderName).ToString(), ColorCount) Then
                                .WriteLine("    <Tr Class='Tr'>")
                                For Each HeaderPrintName As String In Headers
                                    If String.Equals(HeaderPrintName, columnName, StringComparison.InvariantCultureIgnoreCase) Then
                                        Exit For
                                    Else
                                        ' The separator row has one black cell per header before
                                        ' columnName, matching the width of the data rows.
                                        .WriteLine("     <Td Style=background-color:Black> </Td>")
                                    End If
                                Next
                                .WriteLine("    </Tr>")
                                If ColorCount = "No" Then
                                    ColorCount = "Yes"
                                ElseIf ColorCount = "Yes" Then
                                    ColorCount = "No"
                                End If
                            End If
                            
                        End If
                    Next
                    ' EndColor is cleared here so that the blanking of repeated folder paths never
                    ' carries over from one row to the next.
                    .WriteLine("    <Tr Class='Tr'>")
                    EndColor = False
                    ' Background scan over every header and every key. There is no Exit For, so
                    ' the last match in the row decides the colour. Only the keys "Yes" and "No"
                    ' change the colour. BackcolorHighlight is never reset between rows, so a row
                    ' with no match keeps the previous row's colour, and before any match it is
                    ' "".
                    For Each HeaderName As String In Headers
                        If IsHighlightNeeded AndAlso (Not (IsNothing(ItemstoHighlightwithBackColor))) Then
                            For Each key As String In BackColorList
                                If IsListContaningValueForBackColor(dataReader(HeaderName).ToString(), key, HeaderName, columnName, IsValueFound) Then
                                    If String.Equals("Yes", key, StringComparison.InvariantCultureIgnoreCase) Then
                                        BackcolorHighlight = ItemstoHighlightwithBackColor.Item(key)

                                    ElseIf String.Equals("No", key, StringComparison.InvariantCultureIgnoreCase) Then
                                        BackcolorHighlight = ItemstoHighlightwithBackColor.Item(key)
                                    End If
                                End If
                            Next
                        End If
                    Next

                    ' Foreground scan. The flags are cleared for each header, and the first match
                    ' exits the loop, so they hold for the whole row. If no header matches, they
                    ' end False. The dictionary branch takes the matching key's colour, whether or
                    ' not the key is "Modified".
                    For Each HeaderName As String In Headers
                        flag = False
                        falgstrike = False
                        If IsHighlightNeeded AndAlso Not (IsNothing(ItemstoHighlightwithColor)) Then
                            For Each key As String In ItemColorList
                                If IsListContaningValue(dataReader(HeaderName).ToString(), key, HeaderName, Columnkey, IsValueFound) Then
                                    falgstrike = True
                                    If String.Equals("Modified", key, StringComparison.InvariantCultureIgnoreCase) Then

                                        Highlightcolor = ItemstoHighlightwithColor.Item(key)

                                    Else
                                        Highlightcolor = ItemstoHighlightwithColor.Item(key)
                                    End If
                                    Exit For
                                End If
                            Next
                            If falgstrike Then Exit For

                        ElseIf (IsHighlightNeeded AndAlso (IsListContaningItem(dataReader(HeaderName).ToString(), ItemstoHiglight, HeaderName, IsItemstoHiglight) Or IsListContaningPermissioons(dataReader(HeaderName).ToString(), PermissionstoHighlight, HeaderName, IsPermissionstoHighlight) Or IsListContaningselectedAccounts(dataReader(HeaderName).ToString(), AccounttoHighlight, HeaderName, IsAccounttoHighlight))) Then
                            flag = True
                            Exit For

                        End If
                    Next
                    ' Cells stop at columnName, the same point where the header row stopped, so
                    ' columns line up.
                    For Each HeaderName As String In Headers
                        If String.Equals(HeaderName, columnName, StringComparison.InvariantCultureIgnoreCase) Then
                            Exit For
                        End If
                        If Headers.Count >= 1 Then
                            ' ToString on a DBNull value gives an empty string, so null values
                            ' take the other branch and become &nbsp; there.
                            If IsDBNull(dataReader(HeaderName).ToString()) Then
                                sb.Append(Replace(Replace(Replace("", "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                If sb.ToString = "" Then sb.Append("&nbsp;")
                                .WriteLine("     <Td >" & sb.ToString & "</Td>")
                            Else
                                ' Angle brackets are escaped before CRLF becomes <Br/>, so the
                                ' inserted tags survive. Other characters pass through unchanged.
                                ' An empty value becomes &nbsp; so the cell is never empty.
                                sb.Append(Replace(Replace(Replace(dataReader(HeaderName).ToString(), "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                If sb.ToString = "" Then sb.Append("&nbsp;")
                                ' Precedence for a cell: a list match gives red text, then a
                                ' dictionary match gives the background plus the key's font
                                ' colour, and otherwise the cell gets only the background colour.
                                If flag Then
                                    .WriteLine("     <Td> <font color=red>" & sb.ToString & "</font></Td>")
                                ElseIf falgstrike Then '' for note and description
                                    ' Example: the previous row's Folder Path is "C:\A" and this
                                    ' row's is "C:\A". The Folder Path cell is then written blank
                                    ' on the background colour and EndColor is set, so the
                                    ' Sub-Folders cell later in the same row is also blank even if
                                    ' its own value differs.
                                    If String.Equals(HeaderName, "Folder Path", StringComparison.InvariantCultureIgnoreCase) Or String.Equals(HeaderName, "Sub-Folders", StringComparison.InvariantCultureIgnoreCase) Then
                                        If String.Equals(lastFol, sb.ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                                            .WriteLine("     <Td style=background-color:" & BackcolorHighlight & "> </font></Td>")
                                            EndColor = True
                                        Else
                                            If EndColor Then
                                                .WriteLine("     <Td style=background-color:" & BackcolorHighlight & "> </font></Td>")
                                            Else
                                                .WriteLine("     <Td style=background-color:" & BackcolorHighlight & ">" & sb.ToString & "</font></Td>")

                                            End If
                                        End If

                                    Else
                                        ' For columns other than the two folder columns, both the
                                        ' background colour and the matched key's font colour
                                        ' apply.
                                        .WriteLine("     <Td style=background-color:" & BackcolorHighlight & "> <font color=" & Highlightcolor & ">" & sb.ToString & "</font></Td>")
                                    End If
                                Else
                                    '' for note and description
                                    If String.Equals(HeaderName, "Folder Path", StringComparison.InvariantCultureIgnoreCase) Or String.Equals(HeaderName, "Sub-Folders", StringComparison.InvariantCultureIgnoreCase) Then
                                        If String.Equals(lastFol, sb.ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                                            .WriteLine("     <Td style=background-color:" & BackcolorHighlight & ">" & " </Td>")
                                            EndColor = True

                                        Else
                                            If EndColor Then
                                                .WriteLine("     <Td style=background-color:" & BackcolorHighlight & "> </Td>")
                                            Else
                                                .WriteLine("     <Td style=background-color:" & BackcolorHighlight & ">" & sb.ToString & "</Td>")

                                            End If
                                        End If
                                    Else

                                        ' Without any dictionary match, every cell still carries
                                        ' the current BackcolorHighlight, which may come from an
                                        ' earlier row.
                                        .WriteLine("     <Td style=background-color:" & BackcolorHighlight & ">" & sb.ToString & "</Td>")
                                    End If
                                End If
                            End If
                        End If
                        ' The builder is cleared after every cell so that each cell starts empty
                        ' before its value is escaped into it.
                        sb.Length = 0
                    Next
                    ' Row counterpart of the "Highlight Comments" header cell.
                    ' GetHighlightcomments receives the three flags set by the list checks for
                    ' this row.
                    If IsHighlightNeeded And ItemstoHighlightwithColor Is Nothing Then
                        If flag Then
                            .WriteLine("     <Td> <font color=red>" & GetHighlightcomments(IsItemstoHiglight, IsPermissionstoHighlight, IsAccounttoHighlight) & "</font></Td>")
                        Else
                            .WriteLine("     <Td> </Td>")
                        End If
                    End If
                    .WriteLine("    </Tr>")

                    count = count + 1

                    'If EVAL_RECORD_COUNT is Set and EvalCounter reached record count then exit from the loop and close the writer
                    If IsEval Then
                        EvalCounter = EvalCounter + 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit Do
                        End If
                    Else
                        ' When IsEval is False, the cap applies only to the "NFR License" and
                        ' "Consulting License" types, and an EVAL_RECORD_COUNT of -1 turns it off
                        ' for them.
                        If (LicenseType = "NFR License" Or LicenseType = "Consulting License") AndAlso EVAL_RECORD_COUNT <> -1 Then
                            EvalCounter = EvalCounter + 1
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                Exit Do
                            End If
                        End If
                    End If
                    sb.Length = 0

                    ' Read after the row is written. If the reader has no "Folder Path" column,
                    ' the lookup throws after the first row, the Catch logs it, and the output
                    ' ends there.
                    lastFol = dataReader("Folder Path").ToString()
                Loop

            End With
            ' Flushed and closed on every call, so the file is complete on disk between the calls
            ' of one report.
            HTMLWriter.Flush()
            HTMLWriter.Close()
        Catch ex As Exception
            ' The label logged here differs from the method name, so search the logs for it as
            ' written. The exception is not rethrown, so the caller gets a partial report and no
            ' error.
            WriteToLog(Err.Number, Err.Description, strClass, "AppendDataReaderComparisonforSQL")
            If HTMLWriter IsNot Nothing Then HTMLWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Access (OleDb) counterpart of AppendDatareaderforCompareACLUsingSQL, with the same
    ''' marker-column separators, colour rules, folder-path blanking and row cap. The two methods
    ''' are kept line for line alike, so a change to one usually belongs in the other. The reader
    ''' must also expose a "Folder Path" column.
    ''' </summary>
    Public Sub AppendDatareaderforCompareACLUsingMDB(ByVal dataReader As OleDb.OleDbDataReader, ByVal Headers As Generic.List(Of String), Optional IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Generic.Dictionary(Of String, String) = Nothing, Optional Columnkey As String = "", Optional ByVal ItemstoHiglight As Generic.List(Of String) = Nothing, Optional PermissionstoHighlight As Generic.List(Of String) = Nothing, Optional AccounttoHighlight As Generic.List(Of String) = Nothing, Optional IsCompareACLs As Boolean = False, Optional ByVal ItemstoHighlightwithBackColor As Generic.Dictionary(Of String, String) = Nothing, Optional ColumnName As String = "")
        Dim sb As New System.Text.StringBuilder
        ' Previous row's Folder Path, updated at the bottom of each pass and compared against the
        ' escaped text of the current folder cells.
        Dim lastFol As String = ""

        Dim IsItemstoHiglight As Boolean = False
        Dim IsPermissionstoHighlight As Boolean = False
        Dim IsAccounttoHighlight As Boolean = False
        Dim count As Long
        Dim ItemColorList As New Generic.List(Of String) 'Added to check the values  contains in the list to highlight
        Dim Highlightcolor As String = ""
        Dim flag As Boolean = False
        Dim falgstrike As Boolean = False
        Dim IsValueFound As Boolean = False
        Dim BackColorList As New Generic.List(Of String) ' Added for FromField and ToField
        Dim BackcolorHighlight As String = ""
        ' Expected marker value. It starts at "No" and flips each time a black separator row is
        ' written.
        Dim ColorCount As String = "No"
        Dim EndColor As Boolean = False
        Try

            ' Append mode with the StreamWriter default encoding, the same as the SQL comparison
            ' method.
            HTMLWriter = New System.IO.StreamWriter(InputFileName, True)
            With HTMLWriter
                ' Header cells are written only by the first Append call on this instance.
                If IsReportInitialized Then

                Else
                    IsReportInitialized = True
                    For Each HeaderName As String In Headers
                        If Headers.Count >= 1 Then

                            ' The header row ends at ColumnName, so the marker column and every
                            ' header after it stay hidden.
                            If String.Equals(HeaderName, ColumnName, StringComparison.InvariantCultureIgnoreCase) Then
                                'Get only checkbox values in groupname because only these user and group should be shown groupname with bacolor
                                Exit For
                            Else
                                HTMLWriter.WriteLine("     <Th>" & HeaderName & "</Th>")
                            End If
                        End If
                    Next

                    ' Adds the comments column only when highlighting uses the item lists instead
                    ' of a colour dictionary.
                    If IsHighlightNeeded And ItemstoHighlightwithColor Is Nothing Then
                        HTMLWriter.WriteLine("  <Th>Highlight Comments </Th>")
                    End If
                    HTMLWriter.WriteLine("    </Tr>")
                End If
                ' The key lists keep the dictionary's enumeration order, and the first key that
                ' matches wins in the foreground scan.
                If (IsHighlightNeeded And Not (IsNothing(ItemstoHighlightwithColor))) Then
                    For Each key As String In ItemstoHighlightwithColor.Keys
                        ItemColorList.Add(key)
                    Next
                End If

                If (IsHighlightNeeded And Not (IsNothing(ItemstoHighlightwithBackColor))) Then
                    For Each key As String In ItemstoHighlightwithBackColor.Keys
                        BackColorList.Add(key)
                    Next
                End If

                ' DataAvailable is set on the first record so that EndReportProcessing leaves out
                ' the "No data is available" notice.
                Do While dataReader.Read()
                    'Eval Checking
                    If Not DataAvailable Then
                        DataAvailable = True
                    End If
                    For Each HeaderName As String In Headers
                        If String.Equals(HeaderName, ColumnName, StringComparison.InvariantCultureIgnoreCase) Then
                            ' Case-sensitive match against the expected marker value. A match
                            ' writes a black separator row and flips the expected value between
                            ' "No" and "Yes".
                            If String.Equals(dataReader(HeaderName).ToString(), ColorCount) Then
                                .WriteLine("    <Tr Class='Tr'>")
                                For Each HeaderPrintName As String In Headers
                                    If String.Equals(HeaderPrintName, ColumnName, StringComparison.InvariantCultureIgnoreCase) Then
                                        Exit For
                                    Else
                                        .WriteLine("     <Td Style=background-color:Black> </Td>")
                                    End If
                                Next
                                .WriteLine("    </Tr>")

                                If ColorCount = "No" Then
                                    ColorCount = "Yes"
                                ElseIf ColorCount = "Yes" Then
                                    ColorCount = "No"
                                End If


                            End If
                        End If
                    Next
                    ' A new data row starts here and the folder blanking flag is cleared for it.
                    .WriteLine("    <Tr Class='Tr'>")
                    EndColor = False
                    ' The last matching key across all headers sets the row background. The colour
                    ' is kept from earlier rows when nothing matches.
                    For Each HeaderName As String In Headers
                        If IsHighlightNeeded AndAlso (Not (IsNothing(ItemstoHighlightwithBackColor))) Then
                            For Each key As String In BackColorList
                                If IsListContaningValueForBackColor(dataReader(HeaderName).ToString(), key, HeaderName, ColumnName, IsValueFound) Then
                                    If String.Equals("Yes", key, StringComparison.InvariantCultureIgnoreCase) Then
                                        BackcolorHighlight = ItemstoHighlightwithBackColor.Item(key)

                                    ElseIf String.Equals("No", key, StringComparison.InvariantCultureIgnoreCase) Then
                                        BackcolorHighlight = ItemstoHighlightwithBackColor.Item(key)
                                    End If
                                End If
                            Next
                        End If
                    Next

                    ' Foreground classification for the row. The first header that matches fixes
                    ' the flags for every cell of the row.
                    For Each HeaderName As String In Headers
                        flag = False
                        falgstrike = False
                        If IsHighlightNeeded AndAlso Not (IsNothing(ItemstoHighlightwithColor)) Then
                            For Each key As String In ItemColorList
                                If IsListContaningValue(dataReader(HeaderName).ToString(), key, HeaderName, Columnkey, IsValueFound) Then
                                    falgstrike = True
                                    If String.Equals("Modified", key, StringComparison.InvariantCultureIgnoreCase) Then

                                        Highlightcolor = ItemstoHighlightwithColor.Item(key)

                                    Else
                                        Highlightcolor = ItemstoHighlightwithColor.Item(key)
                                    End If
                                    Exit For
                                End If
                            Next
                            If falgstrike Then Exit For

                        ElseIf (IsHighlightNeeded AndAlso (IsListContaningItem(dataReader(HeaderName).ToString(), ItemstoHiglight, HeaderName, IsItemstoHiglight) Or IsListContaningPermissioons(dataReader(HeaderName).ToString(), PermissionstoHighlight, HeaderName, IsPermissionstoHighlight) Or IsListContaningselectedAccounts(dataReader(HeaderName).ToString(), AccounttoHighlight, HeaderName, IsAccounttoHighlight))) Then
                            flag = True
                            Exit For

                        End If
                    Next
                    ' Cells stop at ColumnName to match the header row.
                    For Each HeaderName As String In Headers
                        If String.Equals(HeaderName, ColumnName, StringComparison.InvariantCultureIgnoreCase) Then
                            Exit For
                        End If
                        If Headers.Count >= 1 Then
                            If IsDBNull(dataReader(HeaderName).ToString()) Then
                                sb.Append(Replace(Replace(Replace("", "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                If sb.ToString = "" Then sb.Append("&nbsp;")
                                .WriteLine("     <Td >" & sb.ToString & "</Td>")
                            Else
                                sb.Append(Replace(Replace(Replace(dataReader(HeaderName).ToString(), "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                If sb.ToString = "" Then sb.Append("&nbsp;")
                                If flag Then
                                    .WriteLine("     <Td> <font color=red>" & sb.ToString & "</font></Td>")
                                ElseIf falgstrike Then '' for note and description
                                    ' Folder Path and Sub-Folders cells that repeat the previous
                                    ' row's path are written blank. Once one is blanked, later
                                    ' folder cells in the same row are blanked as well.
                                    If String.Equals(HeaderName, "Folder Path", StringComparison.InvariantCultureIgnoreCase) Or String.Equals(HeaderName, "Sub-Folders", StringComparison.InvariantCultureIgnoreCase) Then
                                        If String.Equals(lastFol, sb.ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                                            .WriteLine("     <Td style=background-color:" & BackcolorHighlight & "> </font></Td>")
                                            EndColor = True

                                        Else
                                            If EndColor Then
                                                .WriteLine("     <Td style=background-color:" & BackcolorHighlight & ">  </font></Td>")
                                            Else
                                                .WriteLine("     <Td style=background-color:" & BackcolorHighlight & ">" & sb.ToString & "</font></Td>")

                                            End If
                                        End If
                                    Else
                                        '' for note and description
                                        .WriteLine("     <Td style=background-color:" & BackcolorHighlight & "> <font color=" & Highlightcolor & ">" & sb.ToString & "</font></Td>")
                                    End If
                                Else
                                    '' for note and description
                                    If String.Equals(HeaderName, "Folder Path", StringComparison.InvariantCultureIgnoreCase) Or String.Equals(HeaderName, "Sub-Folders", StringComparison.InvariantCultureIgnoreCase) Then
                                        If String.Equals(lastFol, sb.ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                                            .WriteLine("     <Td style=background-color:" & BackcolorHighlight & "> </Td>")
                                            EndColor = True
                                        Else
                                            If EndColor Then
                                                .WriteLine("     <Td style=background-color:" & BackcolorHighlight & "> </Td>")
                                            Else
                                                .WriteLine("     <Td style=background-color:" & BackcolorHighlight & ">" & sb.ToString & "</Td>")
                                            End If
                                        End If
                                    Else
                                        '' for note and description
                                        .WriteLine("     <Td style=background-color:" & BackcolorHighlight & ">" & sb.ToString & "</Td>")
                                    End If
                                End If
                            End If
                        End If
                        sb.Length = 0
                    Next
                    ' The comment cell keeps rows as wide as the header when the "Highlight
                    ' Comments" column exists.
                    If IsHighlightNeeded And ItemstoHighlightwithColor Is Nothing Then
                        If flag Then
                            .WriteLine("     <Td> <font color=red>" & GetHighlightcomments(IsItemstoHiglight, IsPermissionstoHighlight, IsAccounttoHighlight) & "</font></Td>")
                        Else
                            .WriteLine("     <Td> </Td>")
                        End If
                    End If
                    .WriteLine("    </Tr>")
                    count = count + 1

                    'If EVAL_RECORD_COUNT is Set and EvalCounter reached record count then exit from the loop and close the writer
                    If IsEval Then
                        EvalCounter = EvalCounter + 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit Do
                        End If
                    Else
                        If (LicenseType = "NFR License" Or LicenseType = "Consulting License") AndAlso EVAL_RECORD_COUNT <> -1 Then
                            EvalCounter = EvalCounter + 1
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                Exit Do
                            End If
                        End If
                    End If
                    sb.Length = 0
                    ' Needs a "Folder Path" column in the reader. Otherwise the exception ends the
                    ' export after one row and is logged.
                    lastFol = dataReader("Folder Path").ToString()
                Loop
            End With
            HTMLWriter.Flush()
            HTMLWriter.Close()
        Catch ex As Exception
            ' Logged under its own label. The writer is closed and the exception is swallowed.
            WriteToLog(Err.Number, Err.Description, strClass, "AppendDataReaderComparisonforMDB")
            If HTMLWriter IsNot Nothing Then HTMLWriter.Close()
        End Try
    End Sub
#End Region


    '-------------------------------------------------------------------------
    ' Append the records into the HTML text report - MS Access
    '-------------------------------------------------------------------------
    Public Sub AppendDatareaderforMDB(ByVal dataReader As OleDb.OleDbDataReader, ByVal Headers As Generic.List(Of String), Optional IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Generic.Dictionary(Of String, String) = Nothing, Optional Columnkey As String = "", Optional ByVal ItemstoHiglight As Generic.List(Of String) = Nothing, Optional PermissionstoHighlight As Generic.List(Of String) = Nothing, Optional AccounttoHighlight As Generic.List(Of String) = Nothing, Optional ByVal ItemstoHighlightwithBackColor As Generic.Dictionary(Of String, String) = Nothing)
        ' Writes each record of an Access (OleDb) reader as one row with every header shown. Cells
        ' are coloured through one of three mechanisms, in precedence order: the item lists (red
        ' text), ItemstoHighlightwithColor (font colour, with a rotating Black for "Modified"), or
        ' ItemstoHighlightwithBackColor (background). IsHighlightRequired, IsExpressionRequired
        ' and FlagforBackColorHilight hold the decision for the current row.
        Dim IsHighlightRequired As Boolean
        Dim IsExpressionRequired As Boolean

        ' Set only while the header row is being written. The comments cell is therefore added
        ' only during the Append call that writes the header, and later calls leave it out.
        Dim IsHighlightAllColumns As Boolean
        Dim strComments As String = Nothing
        Dim sb As New System.Text.StringBuilder
        Dim ItemstoHiglightcontains As Boolean = False
        Dim PermissionstoHighlightcontains As Boolean = False
        Dim AccounttoHighlightcontains As Boolean = False
        Dim count As Int64


        Dim ItemColorList As New Generic.List(Of String) 'Added to check the values  contains in the list to highlight
        ' Starts as "red" and is only overwritten on a dictionary match, so it keeps the last
        ' colour used, even across rows.
        Dim Highlightcolor As String = "red"

        Dim EndColor As Boolean = False
        ' Counts rows matched by the "Modified" key within this call, so that every third and
        ' fourth such row gets Black.
        Dim findexpressions = 0

        Dim BackColorList As New Generic.List(Of String) 'Added for FromField and ToField
        Dim BackcolorHighlight As String = ""
        Dim FlagforBackColorHilight As Boolean = False
        Try
            ' Append mode with UTF-8 encoding, matching the charset declared in the page head.
            HTMLWriter = New System.IO.StreamWriter(InputFileName, True, System.Text.Encoding.UTF8)
            With HTMLWriter
                If IsReportInitialized Then

                Else
                    IsReportInitialized = True
                    For Each HeaderName As String In Headers
                        If Headers.Count >= 1 Then
                            .WriteLine("     <Th>" & HeaderName & "</Th>")
                        End If

                    Next
                    ' The comments column is added only when highlighting is on and neither colour
                    ' dictionary is given, that is, when the item lists drive the highlighting.
                    If IsHighlightNeeded And ItemstoHighlightwithColor Is Nothing And ItemstoHighlightwithBackColor Is Nothing Then
                        .WriteLine("  <Th>Highlight Comments </Th>")
                        IsHighlightAllColumns = True
                    End If
                    .WriteLine("    </Tr>")
                End If
                If (IsHighlightNeeded And Not (IsNothing(ItemstoHighlightwithColor))) Then
                    For Each key As String In ItemstoHighlightwithColor.Keys
                        ItemColorList.Add(key)

                    Next
                End If
                If (IsHighlightNeeded And Not (IsNothing(ItemstoHighlightwithBackColor))) Then
                    For Each key As String In ItemstoHighlightwithBackColor.Keys
                        BackColorList.Add(key)
                    Next
                End If


                ' Each record becomes one row. The three highlight flags are decided first, then
                ' all cells are written with the same styling.
                Do While dataReader.Read()
                    'Eval Checking
                    If Not DataAvailable Then
                        DataAvailable = True
                    End If
                    .WriteLine("    <Tr Class='Tr'>")

                    ' Per header, the colour dictionary is tried first, and the list checks run
                    ' only when that dictionary is Nothing. The background dictionary is consulted
                    ' only if neither of those matched for this header. The first header that
                    ' matches fixes the flags for the whole row.
                    For Each HeaderName As String In Headers
                        IsExpressionRequired = False
                        IsHighlightRequired = False
                        FlagforBackColorHilight = False
                        If IsHighlightNeeded AndAlso Not (IsNothing(ItemstoHighlightwithColor)) Then
                            For Each key As String In ItemColorList
                                If IsListContaningValue(dataReader(HeaderName).ToString(), key, HeaderName, Columnkey, EndColor) Then
                                    IsHighlightRequired = True
                                    If String.Equals("Modified", key, StringComparison.InvariantCultureIgnoreCase) Then
                                        ' Trace for consecutive rows matching "Modified": row 1
                                        ' gets counter 1 and the dictionary colour, row 2 gets 2
                                        ' and the dictionary colour, row 3 gets 3 and Black, row 4
                                        ' gets 4 and Black with the counter reset to 0, and row 5
                                        ' starts the cycle again. At most one increment happens
                                        ' per row, because the match exits both loops.
                                        findexpressions += 1
                                        If findexpressions = 3 Then
                                            Highlightcolor = "Black"
                                        ElseIf findexpressions = 4 Then
                                            Highlightcolor = "Black"
                                            findexpressions = 0
                                        Else
                                            Highlightcolor = ItemstoHighlightwithColor.Item(key)
                                        End If
                                    Else
                                        Highlightcolor = ItemstoHighlightwithColor.Item(key)
                                    End If
                                    Exit For
                                End If
                            Next
                            If IsHighlightRequired Then Exit For

                        ElseIf (IsHighlightNeeded AndAlso (IsListContaningItem(dataReader(HeaderName).ToString(), ItemstoHiglight, HeaderName, ItemstoHiglightcontains) Or IsListContaningPermissioons(dataReader(HeaderName).ToString(), PermissionstoHighlight, HeaderName, PermissionstoHighlightcontains) Or IsListContaningselectedAccounts(dataReader(HeaderName).ToString(), AccounttoHighlight, HeaderName, AccounttoHighlightcontains))) Then
                            IsExpressionRequired = True
                            Exit For
                        End If

                        If IsHighlightNeeded AndAlso Not (IsNothing(ItemstoHighlightwithBackColor)) Then
                            For Each key As String In BackColorList
                                ' The background lookup uses Columnkey, like the foreground
                                ' lookup. The first matching key sets the background for every
                                ' cell in the row.
                                If IsValueContainingInListForBackColor(dataReader(HeaderName).ToString(), key, HeaderName, Columnkey, EndColor) Then
                                    BackcolorHighlight = ItemstoHighlightwithBackColor.Item(key)
                                    FlagforBackColorHilight = True
                                    Exit For

                                End If
                            Next
                            If FlagforBackColorHilight Then Exit For
                        End If
                    Next
                    ' All cells of a row share one style, chosen with precedence red, then font
                    ' colour, then background, then plain.
                    For Each HeaderName As String In Headers
                        If Headers.Count >= 1 Then
                            If IsDBNull(dataReader(HeaderName).ToString()) Then
                                sb.Append(Replace(Replace(Replace("", "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                If sb.ToString = "" Then sb.Append("&nbsp;")
                                .WriteLine("     <Td >" & sb.ToString & "</Td>")
                            Else
                                sb.Append(Replace(Replace(Replace(dataReader(HeaderName).ToString(), "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                If sb.ToString = "" Then sb.Append("&nbsp;")
                                If IsExpressionRequired Then
                                    .WriteLine("     <Td> <font color=red>" & sb.ToString & "</font></Td>")
                                ElseIf IsHighlightRequired Then
                                    .WriteLine("     <Td> <font color=" & Highlightcolor & ">" & sb.ToString & "</font></Td>")
                                ElseIf FlagforBackColorHilight Then
                                    .WriteLine("     <Td style=background-color:" & BackcolorHighlight & ">" & sb.ToString & "</Td>")
                                Else
                                    .WriteLine("     <Td>" & sb.ToString & "</Td>")
                                End If
                            End If
                        End If
                        sb.Length = 0
                    Next
                    ' When the list comments come back empty, no cell is written for that row, so
                    ' the row is one cell shorter than the header.
                    If IsHighlightAllColumns Then
                        If IsExpressionRequired Then
                            strComments = GetHighlightcomments(ItemstoHiglightcontains, PermissionstoHighlightcontains, AccounttoHighlightcontains)
                            If Not String.IsNullOrEmpty(strComments) Then
                                .WriteLine("     <Td> <font color=red>" & strComments.ToString() & "</font></Td>")
                            End If
                        Else
                            .WriteLine("     <Td> </Td>")
                        End If

                    End If

                    .WriteLine("    </Tr>")
                    ' count has no effect outside this method and restarts at zero on each call.
                    count = count + 1

                    'If EVAL_RECORD_COUNT is Set and EvalCounter reached record count then exit from the loop and close the writer
                    If IsEval Then
                        EvalCounter = EvalCounter + 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit Do
                        End If
                    Else
                        If (LicenseType = "NFR License" Or LicenseType = "Consulting License") AndAlso EVAL_RECORD_COUNT <> -1 Then
                            EvalCounter = EvalCounter + 1
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                Exit Do
                            End If
                        End If
                    End If

                    sb.Length = 0
                Loop
            End With

            ' The writer is flushed and closed so that the next Append or EndReportProcessing call
            ' can reopen the file.
            HTMLWriter.Flush()
            HTMLWriter.Close()
        Catch ex As Exception
            ' The error is logged and not rethrown. Rows written before the failure stay in the
            ' file.
            WriteToLog(Err.Number, Err.Description, strClass, "AppendDataReaderforMDB")
            If HTMLWriter IsNot Nothing Then HTMLWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' SQL Server counterpart of AppendDatareaderforMDB, with the same highlight rules. It also
    ''' reports progress through ExportProgStatus.taskStatus and stops when
    ''' ExportProgStatus.isTaskCancel is set.
    ''' </summary>
    Public Sub AppendDatareaderforSQL(ByVal dataReader As SqlClient.SqlDataReader, ByVal Headers As Generic.List(Of String), Optional IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Generic.Dictionary(Of String, String) = Nothing, Optional Columnkey As String = "", Optional ByVal ItemstoHiglight As Generic.List(Of String) = Nothing, Optional PermissionstoHighlight As Generic.List(Of String) = Nothing, Optional AccounttoHighlight As Generic.List(Of String) = Nothing, Optional ByVal ItemstoHighlightwithBackColor As Generic.Dictionary(Of String, String) = Nothing)
        Dim IsHighlightRequired As Boolean
        Dim IsExpressionRequired As Boolean

        Dim IsHighlightAllColumns As Boolean
        Dim strComments As String = Nothing
        Dim sb As New System.Text.StringBuilder
        Dim ItemstoHiglightcontains As Boolean = False
        Dim PermissionstoHighlightcontains As Boolean = False
        Dim AccounttoHighlightcontains As Boolean = False
        ' Starts at 1 while count starts at 0, so the status is set for 0 written records, skipped
        ' when count is 1, and then set for every count from 2 upward.
        Dim lngCurrentRecord As Long = 1
        Dim Highlightcolor As String = "red"

        Dim EndColor As Boolean = False
        Dim count As Int64
        Dim findexpressions = 0
        Dim BackcolorHighlight As String = ""
        Dim FlagforBackColorHilight As Boolean = False
        Dim BackColorList As New Generic.List(Of String)
        Try
            ' UTF-8 append writer, matching the charset in the page head.
            HTMLWriter = New System.IO.StreamWriter(InputFileName, True, System.Text.Encoding.UTF8)
            Dim ItemColorList As New Generic.List(Of String)
            With HTMLWriter
                If IsReportInitialized Then

                Else
                    IsReportInitialized = True
                    For Each HeaderName As String In Headers
                        If Headers.Count >= 1 Then
                            .WriteLine("     <Th>" & HeaderName & "</Th>")
                        End If
                    Next
                    ' IsHighlightAllColumns is local and set only here, so only the call that
                    ' writes the header row adds comment cells.
                    If IsHighlightNeeded And ItemstoHighlightwithColor Is Nothing And ItemstoHighlightwithBackColor Is Nothing Then
                        .WriteLine("  <Th>Highlight Comments </Th>")
                        IsHighlightAllColumns = True
                    End If
                    .WriteLine("    </Tr>")
                End If
                If (IsHighlightNeeded And Not (IsNothing(ItemstoHighlightwithColor))) Then

                    For Each key As String In ItemstoHighlightwithColor.Keys
                        ItemColorList.Add(key)
                    Next
                End If
                If (IsHighlightNeeded And Not (IsNothing(ItemstoHighlightwithBackColor))) Then

                    For Each key As String In ItemstoHighlightwithBackColor.Keys
                        BackColorList.Add(key)
                    Next
                End If

                Do While dataReader.Read()
                    'Eval Checking
                    If Not DataAvailable Then
                        DataAvailable = True
                    End If
                    .WriteLine("    <Tr Class='Tr'>")

                    ' The first header that matches any rule decides the style of the entire row,
                    ' with the colour dictionary tried before the lists and the lists before the
                    ' background dictionary.
                    For Each HeaderName As String In Headers
                        IsExpressionRequired = False
                        IsHighlightRequired = False
                        FlagforBackColorHilight = False
                        If IsHighlightNeeded AndAlso Not (IsNothing(ItemstoHighlightwithColor)) Then
                            For Each key As String In ItemColorList
                                If IsListContaningValue(dataReader(HeaderName).ToString(), key, HeaderName, Columnkey, EndColor) Then
                                    IsHighlightRequired = True
                                    If String.Equals("Modified", key, StringComparison.InvariantCultureIgnoreCase) Then
                                        ' Every third and fourth "Modified" row is Black. For
                                        ' example, rows matched 1, 2, 3, 4, 5 get the colours c,
                                        ' c, Black, Black, c, where c is the dictionary value.
                                        findexpressions += 1
                                        If findexpressions = 3 Then
                                            Highlightcolor = "Black"
                                        ElseIf findexpressions = 4 Then
                                            Highlightcolor = "Black"
                                            findexpressions = 0
                                        Else
                                            Highlightcolor = ItemstoHighlightwithColor.Item(key)
                                        End If
                                    Else
                                        Highlightcolor = ItemstoHighlightwithColor.Item(key)
                                    End If
                                    Exit For
                                End If
                            Next
                            If IsHighlightRequired Then Exit For

                        ElseIf (IsHighlightNeeded AndAlso (IsListContaningItem(dataReader(HeaderName).ToString(), ItemstoHiglight, HeaderName, ItemstoHiglightcontains) Or IsListContaningPermissioons(dataReader(HeaderName).ToString(), PermissionstoHighlight, HeaderName, PermissionstoHighlightcontains) Or IsListContaningselectedAccounts(dataReader(HeaderName).ToString(), AccounttoHighlight, HeaderName, AccounttoHighlightcontains))) Then
                            IsExpressionRequired = True
                            Exit For
                        End If
                        ' Background rule. It is only reached when the foreground and list checks
                        ' did not match this header.
                        If IsHighlightNeeded AndAlso Not (IsNothing(ItemstoHighlightwithBackColor)) Then
                            For Each key As String In BackColorList
                                If IsValueContainingInListForBackColor(dataReader(HeaderName).ToString(), key, HeaderName, Columnkey, EndColor) Then
                                    BackcolorHighlight = ItemstoHighlightwithBackColor.Item(key)
                                    FlagforBackColorHilight = True
                                    Exit For
                                End If
                            Next
                            If FlagforBackColorHilight Then Exit For
                        End If
                    Next
                    ' The progress and cancel checks run once per cell, not once per row.
                    For Each HeaderName As String In Headers
                        If Headers.Count >= 1 Then
                            ' The status text shows the number of rows finished before the current
                            ' one.
                            If lngCurrentRecord <> count Then
                                lngCurrentRecord = count
                                ExportProgStatus.taskStatus = String.Format("Written records {0}", count.ToString)
                            End If
                            '' Check whether the return value is true, then cancel the export process immediately.
                            If ExportProgStatus.isTaskCancel Then
                                Exit Do
                            End If


                            If IsDBNull(dataReader(HeaderName).ToString()) Then
                                sb.Append(Replace(Replace(Replace("", "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))

                                If sb.ToString = "" Then sb.Append("&nbsp;")
                                .WriteLine("     <Td >" & sb.ToString & "</Td>")
                            Else

                                sb.Append(Replace(Replace(Replace(dataReader(HeaderName).ToString(), "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))

                                If sb.ToString = "" Then sb.Append("&nbsp;")
                                If IsExpressionRequired Then
                                    .WriteLine("     <Td> <font color=red>" & sb.ToString & "</font></Td>")
                                ElseIf IsHighlightRequired Then
                                    .WriteLine("     <Td> <font color=" & Highlightcolor & ">" & sb.ToString & "</font></Td>")
                                ElseIf FlagforBackColorHilight Then
                                    .WriteLine("     <Td style=background-color:" & BackcolorHighlight & ">" & sb.ToString & "</Td>")
                                Else

                                    .WriteLine("     <Td>" & sb.ToString & "</Td>")
                                End If
                            End If
                        End If
                        sb.Length = 0
                    Next
                    ' Present only if the header call added the "Highlight Comments" column. An
                    ' empty comment string writes no cell.
                    If IsHighlightAllColumns Then
                        If IsExpressionRequired Then
                            strComments = GetHighlightcomments(ItemstoHiglightcontains, PermissionstoHighlightcontains, AccounttoHighlightcontains)
                            If Not String.IsNullOrEmpty(strComments) Then
                                .WriteLine("     <Td> <font color=red>" & strComments.ToString() & "</font></Td>")

                            End If
                        Else
                            .WriteLine("     <Td> </Td>")
                        End If
                    End If
                    .WriteLine("    </Tr>")
                    count = count + 1

                    'If EVAL_RECORD_COUNT is Set and EvalCounter reached record count then exit from the loop and close the writer
                    If IsEval Then
                        EvalCounter = EvalCounter + 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit Do
                        End If
                    Else
                        If (LicenseType = "NFR License" Or LicenseType = "Consulting License") AndAlso EVAL_RECORD_COUNT <> -1 Then
                            EvalCounter = EvalCounter + 1
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                Exit Do
                            End If
                        End If
                    End If
                    sb.Length = 0
                Loop
            End With
            ' The file is closed after every batch so the next call can append to it.
            HTMLWriter.Flush()
            HTMLWriter.Close()
        Catch ex As Exception
            ' Logged under "AppendDataReaderforSql". The caller receives no exception.
            WriteToLog(Err.Number, Err.Description, strClass, "AppendDataReaderforSql")
            If HTMLWriter IsNot Nothing Then HTMLWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' SQLite counterpart of AppendDatareaderforSQL, with identical highlighting, progress
    ''' reporting, cancel handling and row cap. Only the reader type and the log label differ.
    ''' </summary>
    Public Sub AppendDatareaderforSQLite(ByVal dataReader As SQLite.SQLiteDataReader, ByVal Headers As Generic.List(Of String), Optional IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Generic.Dictionary(Of String, String) = Nothing, Optional Columnkey As String = "", Optional ByVal ItemstoHiglight As Generic.List(Of String) = Nothing, Optional PermissionstoHighlight As Generic.List(Of String) = Nothing, Optional AccounttoHighlight As Generic.List(Of String) = Nothing, Optional ByVal ItemstoHighlightwithBackColor As Generic.Dictionary(Of String, String) = Nothing)
        Dim IsHighlightRequired As Boolean
        Dim IsExpressionRequired As Boolean

        Dim IsHighlightAllColumns As Boolean
        Dim strComments As String = Nothing
        Dim sb As New System.Text.StringBuilder
        Dim ItemstoHiglightcontains As Boolean = False
        Dim PermissionstoHighlightcontains As Boolean = False
        Dim AccounttoHighlightcontains As Boolean = False
        ' Progress is reported for count 0 and then from 2 onward, because this starts at 1.
        Dim lngCurrentRecord As Long = 1
        Dim Highlightcolor As String = "red"

        Dim EndColor As Boolean = False
        Dim count As Int64
        Dim findexpressions = 0
        Dim BackcolorHighlight As String = ""
        Dim FlagforBackColorHilight As Boolean = False
        Dim BackColorList As New Generic.List(Of String)
        Try
            ' Append mode with UTF-8 encoding. The header cells are written only if no earlier
            ' Append call did so.
            HTMLWriter = New System.IO.StreamWriter(InputFileName, True, System.Text.Encoding.UTF8)
            Dim ItemColorList As New Generic.List(Of String)
            With HTMLWriter
                If IsReportInitialized Then

                Else
                    IsReportInitialized = True
                    For Each HeaderName As String In Headers
                        If Headers.Count >= 1 Then
                            .WriteLine("     <Th>" & HeaderName & "</Th>")
                        End If
                    Next
                    ' The comments column exists only for list-driven highlighting and only in the
                    ' call that writes the header.
                    If IsHighlightNeeded And ItemstoHighlightwithColor Is Nothing And ItemstoHighlightwithBackColor Is Nothing Then
                        .WriteLine("  <Th>Highlight Comments </Th>")
                        IsHighlightAllColumns = True
                    End If
                    .WriteLine("    </Tr>")
                End If
                If (IsHighlightNeeded And Not (IsNothing(ItemstoHighlightwithColor))) Then

                    For Each key As String In ItemstoHighlightwithColor.Keys
                        ItemColorList.Add(key)
                    Next
                End If
                If (IsHighlightNeeded And Not (IsNothing(ItemstoHighlightwithBackColor))) Then

                    For Each key As String In ItemstoHighlightwithBackColor.Keys
                        BackColorList.Add(key)
                    Next
                End If

                Do While dataReader.Read()
                    'Eval Checking
                    If Not DataAvailable Then
                        DataAvailable = True
                    End If
                    .WriteLine("    <Tr Class='Tr'>")

                    ' Row-level style decision. Once any header matches, the loop exits and the
                    ' flags apply to every cell.
                    For Each HeaderName As String In Headers
                        IsExpressionRequired = False
                        IsHighlightRequired = False
                        FlagforBackColorHilight = False
                        If IsHighlightNeeded AndAlso Not (IsNothing(ItemstoHighlightwithColor)) Then
                            For Each key As String In ItemColorList
                                If IsListContaningValue(dataReader(HeaderName).ToString(), key, HeaderName, Columnkey, EndColor) Then
                                    IsHighlightRequired = True
                                    If String.Equals("Modified", key, StringComparison.InvariantCultureIgnoreCase) Then
                                        ' The "Modified" rotation gives Black to the third and
                                        ' fourth matching rows of each group of four.
                                        findexpressions += 1
                                        If findexpressions = 3 Then
                                            Highlightcolor = "Black"
                                        ElseIf findexpressions = 4 Then
                                            Highlightcolor = "Black"
                                            findexpressions = 0
                                        Else
                                            Highlightcolor = ItemstoHighlightwithColor.Item(key)
                                        End If
                                    Else
                                        Highlightcolor = ItemstoHighlightwithColor.Item(key)
                                    End If
                                    Exit For
                                End If
                            Next
                            If IsHighlightRequired Then Exit For

                        ElseIf (IsHighlightNeeded AndAlso (IsListContaningItem(dataReader(HeaderName).ToString(), ItemstoHiglight, HeaderName, ItemstoHiglightcontains) Or IsListContaningPermissioons(dataReader(HeaderName).ToString(), PermissionstoHighlight, HeaderName, PermissionstoHighlightcontains) Or IsListContaningselectedAccounts(dataReader(HeaderName).ToString(), AccounttoHighlight, HeaderName, AccounttoHighlightcontains))) Then
                            IsExpressionRequired = True
                            Exit For
                        End If
                        ' The background dictionary is checked with Columnkey after the foreground
                        ' rules found nothing for this header.
                        If IsHighlightNeeded AndAlso Not (IsNothing(ItemstoHighlightwithBackColor)) Then
                            For Each key As String In BackColorList
                                If IsValueContainingInListForBackColor(dataReader(HeaderName).ToString(), key, HeaderName, Columnkey, EndColor) Then
                                    BackcolorHighlight = ItemstoHighlightwithBackColor.Item(key)
                                    FlagforBackColorHilight = True
                                    Exit For
                                End If
                            Next
                            If FlagforBackColorHilight Then Exit For
                        End If
                    Next
                    ' The cancel check runs per cell and exits the read loop with the current row
                    ' left unclosed.
                    For Each HeaderName As String In Headers
                        If Headers.Count >= 1 Then
                            If lngCurrentRecord <> count Then
                                lngCurrentRecord = count
                                ExportProgStatus.taskStatus = String.Format("Written records {0}", count.ToString)
                            End If
                            '' Check whether the return value is true, then cancel the export process immediately.
                            If ExportProgStatus.isTaskCancel Then
                                Exit Do
                            End If


                            If IsDBNull(dataReader(HeaderName).ToString()) Then
                                sb.Append(Replace(Replace(Replace("", "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))

                                If sb.ToString = "" Then sb.Append("&nbsp;")
                                .WriteLine("     <Td >" & sb.ToString & "</Td>")
                            Else

                                sb.Append(Replace(Replace(Replace((dataReader(HeaderName).ToString()), "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))

                                If sb.ToString = "" Then sb.Append("&nbsp;")
                                If IsExpressionRequired Then
                                    .WriteLine("     <Td> <font color=red>" & sb.ToString & "</font></Td>")
                                ElseIf IsHighlightRequired Then
                                    .WriteLine("     <Td> <font color=" & Highlightcolor & ">" & sb.ToString & "</font></Td>")
                                ElseIf FlagforBackColorHilight Then
                                    .WriteLine("     <Td style=background-color:" & BackcolorHighlight & ">" & sb.ToString & "</Td>")
                                Else

                                    .WriteLine("     <Td>" & sb.ToString & "</Td>")
                                End If
                            End If
                        End If
                        sb.Length = 0
                    Next
                    ' The comment cell mirrors the header cell. An empty comment leaves the row
                    ' one cell short.
                    If IsHighlightAllColumns Then
                        If IsExpressionRequired Then
                            strComments = GetHighlightcomments(ItemstoHiglightcontains, PermissionstoHighlightcontains, AccounttoHighlightcontains)
                            If Not String.IsNullOrEmpty(strComments) Then
                                .WriteLine("     <Td> <font color=red>" & strComments.ToString() & "</font></Td>")

                            End If
                        Else
                            .WriteLine("     <Td> </Td>")
                        End If
                    End If
                    .WriteLine("    </Tr>")
                    count = count + 1

                    'If EVAL_RECORD_COUNT is Set and EvalCounter reached record count then exit from the loop and close the writer
                    If IsEval Then
                        EvalCounter = EvalCounter + 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit Do
                        End If
                    Else
                        If (LicenseType = "NFR License" Or LicenseType = "Consulting License") AndAlso EVAL_RECORD_COUNT <> -1 Then
                            EvalCounter = EvalCounter + 1
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                Exit Do
                            End If
                        End If
                    End If
                    sb.Length = 0
                Loop
            End With
            ' Closing after each call lets later calls reopen the file in append mode.
            HTMLWriter.Flush()
            HTMLWriter.Close()
        Catch ex As Exception
            ' Logged under its own label and not rethrown.
            WriteToLog(Err.Number, Err.Description, strClass, "AppendDatareaderforSQLite")
            If HTMLWriter IsNot Nothing Then HTMLWriter.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Must be the last call for a report. It appends the table close, an optional legend, the "End
    ''' of report" line and the closing body and html tags. legends is written as raw HTML.
    ''' </summary>
    Public Sub EndReportProcessing(Optional legends As String = "")

        Try
            ' Append mode with the default StreamWriter encoding, like the comparison methods.
            HTMLWriter = New System.IO.StreamWriter(InputFileName, True)
            Dim Legendstr As String = ""

            With HTMLWriter
                ' With no rows written by any Append call, the table is closed early and a red
                ' notice follows it. The unconditional closing tag below is written too.
                If Not DataAvailable Then
                    .WriteLine("   </Table>")
                    .WriteLine("   <Br/>")
                    .WriteLine("   <Font Color='Red'>No data is available</Font><Br><Br>")
                End If
                .WriteLine("   </Table>")
                .WriteLine("   <Br/>")
                ' An empty legend is skipped. A Nothing legend does not equal String.Empty here,
                ' so it produces an empty Font element.
                If Not String.Equals(String.Empty, legends, StringComparison.InvariantCultureIgnoreCase) Then
                    Legendstr = legends
                    .WriteLine(" <Br/><Font Style='width:100%;text-align:left'>" & Legendstr & "</Font>")
                End If
                ' Written on every report, after the optional legend.
                .WriteLine("   <Br/><Font style='width:100%;background-color:#ffeee0;text-align:center'>End of report</Font>")
                .WriteLine(" </Body>")
                .WriteLine("</Html>")
            End With
            HTMLWriter.Flush()
            HTMLWriter.Close()
        Catch ex As Exception
            ' The exception is logged only. The Html and Body tags may then never be closed.
            WriteToLog(Err.Number, Err.Description, strClass, "EndReportProcessing")
        End Try
    End Sub
    ''' <summary>
    ''' Must be called first. It truncates the file, writes the page head and styles, a top line
    ''' with the product and the current time, and a nested key/value table from ReportHeaders, and
    ''' it ends by opening the main table and its header row.
    ''' </summary>
    Public Sub StartReportProcessing()
        Dim i As Integer

        Try
            ' append False overwrites any earlier report at the same path.
            HTMLWriter = New System.IO.StreamWriter(InputFileName, False)
            With HTMLWriter
                'Write the top portion of the HTML report
                .WriteLine("<Html>")
                .WriteLine(" <Head>")
                ' Declares the value of the encoding field as the page charset.
                .WriteLine("<Meta charset=" & encoding & "></Meta>")
                .WriteLine("  <Title>" & ReportName & "</Title>")
                .WriteLine(" </Head>")
                ' The rules sit inside HTML comment markers within the Style element.
                .WriteLine("  <Style>")
                .WriteLine("  <!--")
                .WriteLine("  HR     {Height:1Px;Width:100%;}")
                .WriteLine("  Table  {Width:100%;Border-Collapse:Collapse;Border:1px Outset}")
                .WriteLine("  TH     {background-color:#d4d0c8;Border:1Px Outset}")
                .WriteLine("  TR     {Text-Align:Left;Vertical-Align:Top;Font-Size:14;Font-Weight:regular}")
                .WriteLine("  TD     {Border-Right:1Px Solid;;Vertical-Align:Top;Font-Size:16;}")
                .WriteLine("  .TableNone {Width:100%;Border:0Px}")
                .WriteLine("  .TableInfo {Width:0%;Border:0Px}")
                .WriteLine("  .TdNone {Border:0Px}")
                .WriteLine("  .Tr0    {BackGround-Color:#FFFFFF}")
                .WriteLine("  .Tr1    {BackGround-Color:#EEEEEE}")
                .WriteLine("  -->")
                .WriteLine("  </Style>")

                .WriteLine(" <Body>")
                .WriteLine("  <Table Class='TableNone'Border='1'>")
                .WriteLine("    <Tr>")
                ' Product name and version are concatenated with " v", so a blank ProductVersion
                ' leaves a trailing "v".
                .WriteLine("    <Td Class='TdNone'><Font Size='4'><B>" & Productname & " v" & ProductVersion & "</B></Font></Td>")
                ' Date.Now is written in the current culture's default date and time format.
                .WriteLine("    <Td Class='TdNone' Align='Right'>" & Date.Now & "</Td>")
                .WriteLine("    </Tr>")
                .WriteLine("    <Tr><Td Class='TdNone' Colspan='3'><Hr/></Td></Tr>")
                .WriteLine("    <Tr>")
                .WriteLine("    <Td Class='TdNone' ColSpan='3'>")
                .WriteLine("    <Table Border='1' Class='TableInfo'>")
                .WriteLine("    </Tr>")
                ' i counts the headers already written and positions the separators inserted
                ' between groups of headers.
                i = 0

                For Each key As String In ReportHeaders.Keys
                    ' With more than three headers, a rule line and a new nested table start
                    ' before the 6th and 8th entries. For 8 headers the groups are entries 1 to 5,
                    ' 6 to 7, and 8.
                    If ReportHeaders.Keys.Count > 3 AndAlso (i = 5 Or i = 7) Then
                        .WriteLine("  <Table Class='TableNone'>")
                        .WriteLine("   <Tr><Td Class='TdNone' Colspan='2'><Hr/></Td></Tr>")
                        .WriteLine("  </Table>")
                        .WriteLine("    <Tr>")
                        .WriteLine("    <Td Class='TdNone' ColSpan='3'>")
                        .WriteLine("    <Table Border='1' Class='TableInfo'>")
                        .WriteLine("    </Tr>")
                    End If

                    Dim value As String = String.Empty
                    ' value starts as String.Empty, and the key comes from the same dictionary, so
                    ' the lookup succeeds.
                    ReportHeaders.TryGetValue(key, value)
                    .WriteLine("    <Tr>")
                    .WriteLine("    <Td Class='TdNone' VAlign='Top'><B>" & key & ":&nbsp;</B></Td>")
                    ' Only angle brackets are escaped in the value. The key is written raw.
                    .WriteLine("    <Td Class='TdNone'>" & value.Replace("<", "&lt;").Replace(">", "&gt;") & "</Td>")
                    .WriteLine("    </Tr>")
                    i = i + 1
                Next
                .WriteLine("    </Table>")
                .WriteLine("    </Td>")
                .WriteLine("    </Table>")
                .WriteLine("   <Br>")
                ' Opens the main data table and its header row. The first Append call adds the
                ' header cells and closes this row.
                .WriteLine("   <Table>")
                .WriteLine("    <Tr>")
            End With

            ' Close flushes the writer, so the page start is on disk before any Append call
            ' reopens the file.
            HTMLWriter.Close()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strClass, "StartReportProcessing")
        End Try
    End Sub

    ''' <summary>
    ''' Writes every grid row as a table row, using the column header texts as header cells on the
    ''' first Append call. It stops early under the row cap, and it skips all rows once EvalLimiter
    ''' has been set by any earlier call.
    ''' </summary>
    Public Sub AppendDataFromGridView(ByRef objRecords As DataGridView)
        Dim count As Int64
        Dim sb As New System.Text.StringBuilder

        Try
            ' Append mode with the default encoding.
            HTMLWriter = New System.IO.StreamWriter(InputFileName, True)
            With HTMLWriter
                If IsReportInitialized Then

                Else
                    IsReportInitialized = True
                    For Each oColumn As DataGridViewColumn In objRecords.Columns
                        If objRecords.Columns.Count >= 1 Then
                            ' HeaderText is written without escaping.
                            .WriteLine("     <Th>" & oColumn.HeaderText & "</Th>")
                        End If
                    Next
                    .WriteLine("    </Tr>")
                End If
                ' If the grid shows its new-row placeholder, that row is included and its cells
                ' hold Nothing, so it becomes a row of &nbsp; cells.
                For Each oRow As DataGridViewRow In objRecords.Rows
                    'Stops writing to the buffer when eval limitation is reached
                    If Not EvalLimiter Then
                        'Eval Checking
                        If Not DataAvailable Then
                            DataAvailable = True
                        End If

                        .WriteLine("    <Tr Class='Tr'>")
                        For i As Integer = 0 To objRecords.Columns.Count - 1
                            If objRecords.Columns.Count >= 1 Then
                                ' Nothing and DBNull cells both become &nbsp;, which keeps every
                                ' row as wide as the header.
                                If oRow.Cells(i).Value Is Nothing OrElse IsDBNull(oRow.Cells(i).Value) Then
                                    sb.Append(Replace(Replace(Replace("", "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))

                                    If sb.ToString = "" Then sb.Append("&nbsp;")

                                    .WriteLine("     <Td>" & sb.ToString & "</Td>")
                                Else

                                    ' The cell value is converted with ToString and then escaped,
                                    ' and CRLF becomes a line break.
                                    sb.Append(Replace(Replace(Replace(oRow.Cells(i).Value.ToString(), "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))

                                    If sb.ToString = "" Then sb.Append("&nbsp;")

                                    .WriteLine("     <Td>" & sb.ToString & "</Td>")

                                End If
                            End If
                            sb.Length = 0
                        Next
                        .WriteLine("    </Tr>")
                        count = count + 1

                        'If EVAL_RECORD_COUNT is Set and EvalCounter reached record count then exit from the loop and close the writer
                        If IsEval Then
                            EvalCounter = EvalCounter + 1
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                Exit For
                            End If
                        Else
                            If (LicenseType = "NFR License" Or LicenseType = "Consulting License") AndAlso EVAL_RECORD_COUNT <> -1 Then
                                EvalCounter = EvalCounter + 1
                                If EvalCounter >= EVAL_RECORD_COUNT Then
                                    EvalLimiter = True
                                    Exit For
                                End If
                            End If
                        End If
                        sb.Length = 0
                    End If
                Next
            End With
            ' Flushed and closed so that EndReportProcessing can append the page end.
            HTMLWriter.Flush()
            HTMLWriter.Close()
        Catch ex As Exception
            ' The logged label names this method, and the exception is swallowed.
            WriteToLog(Err.Number, Err.Description, strClass, "AppendDataFromGridView")
            If HTMLWriter IsNot Nothing Then HTMLWriter.Close()
        End Try
    End Sub


    ''' <summary>
    ''' DataTable counterpart of AppendDataFromGridView. Header cells come from the column names,
    ''' and the row cap and EvalLimiter behave the same way. Unlike the other Append methods, it
    ''' rethrows after logging.
    ''' </summary>
    Public Sub AppendDataFromDataTable(ByRef objRecords As DataTable)
        Dim count As Int64
        Dim sb As New System.Text.StringBuilder
        Try
            HTMLWriter = New System.IO.StreamWriter(InputFileName, True)
            With HTMLWriter
                If IsReportInitialized Then

                Else
                    IsReportInitialized = True
                    For Each oColumn As DataColumn In objRecords.Columns
                        If objRecords.Columns.Count >= 1 Then
                            ' Column names are written without escaping.
                            .WriteLine("     <Th>" & oColumn.ColumnName & "</Th>")
                        End If
                    Next
                    .WriteLine("    </Tr>")
                End If

                For Each oRow As Data.DataRow In objRecords.Rows
                    'Stops writing to the buffer when eval limitation is reached
                    If Not EvalLimiter Then
                        'Eval Checking
                        If Not DataAvailable Then
                            DataAvailable = True
                        End If

                        .WriteLine("    <Tr Class='Tr'>")

                        For i As Integer = 0 To objRecords.Columns.Count - 1

                            If objRecords.Columns.Count >= 1 Then
                                If IsDBNull(oRow(i).ToString) Then
                                    sb.Append(Replace(Replace(Replace("", "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))

                                    If sb.ToString = "" Then sb.Append("&nbsp;")


                                    .WriteLine("     <Td>" & sb.ToString & "</Td>")
                                Else

                                    ' Escaping replaces the angle brackets first and then turns
                                    ' CRLF into a line break, so the inserted break tags are not
                                    ' escaped.
                                    sb.Append(Replace(Replace(Replace(oRow(i).ToString(), "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))

                                    If sb.ToString = "" Then sb.Append("&nbsp;")

                                    .WriteLine("     <Td>" & sb.ToString & "</Td>")

                                End If
                            End If
                            sb.Length = 0
                        Next
                        .WriteLine("    </Tr>")
                        count = count + 1

                        'If EVAL_RECORD_COUNT is Set and EvalCounter reached record count then exit from the loop and close the writer
                        If IsEval Then
                            EvalCounter = EvalCounter + 1
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                Exit For
                            End If
                        Else
                            If (LicenseType = "NFR License" Or LicenseType = "Consulting License") AndAlso EVAL_RECORD_COUNT <> -1 Then
                                EvalCounter = EvalCounter + 1
                                If EvalCounter >= EVAL_RECORD_COUNT Then
                                    EvalLimiter = True
                                    Exit For
                                End If
                            End If
                        End If
                        sb.Length = 0
                    End If
                Next
            End With

            HTMLWriter.Flush()
            HTMLWriter.Close()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strClass, "AppendDataFromGridView")
            If HTMLWriter IsNot Nothing Then HTMLWriter.Close()
            ' Rethrows after logging and closing the writer, so the caller sees the failure.
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Writes DataTable rows grouped under coloured heading rows. ParentExpanderName and
    ''' ChildExpanderName name the columns whose values label the group headings. ParentColumnName
    ''' and ChildColumnName are compared with the row's group-by cells to decide when a heading
    ''' starts. The leading group-by columns are left out of the data cells. UserReport set to
    ''' "TRUE" (any case) suppresses the child headings.
    ''' </summary>
    Public Sub AppendUserReportDataFromDataTable(ByRef objRecords As DataTable, ByRef UserReport As String, Optional ParentExpanderName As String = Nothing, Optional ChildExpanderName As String = Nothing, Optional ParentColumnName As String = Nothing, Optional ChildColumnName As String = Nothing)
        Dim count As Int64
        Dim sb As New System.Text.StringBuilder
        ' Index of the column whose value labels the parent heading. It stays 0 when
        ' ParentExpanderName is Nothing.
        Dim parentcolnum As Integer = 0
        Dim childcolnum As Integer = 0
        ' Position of the group-by cell compared with ParentColumnName. It is also the first
        ' column written as a data cell.
        Dim columnnumfortext1 As Integer = 0
        Dim columnnumfortext2 As Integer = 0
        Try
            HTMLWriter = New System.IO.StreamWriter(InputFileName, True)
            With HTMLWriter
                If IsReportInitialized Then

                Else
                    ' here we are writing the header 
                    IsReportInitialized = True
                    ' Closes the header row left open by StartReportProcessing without adding
                    ' header cells, so this report has no column titles.
                    .WriteLine("    </Tr >")

                End If
                ' Checking text1(gets parent value)
                Dim ColumnCount As Integer = 0

                ' The test is true whenever the name is not Nothing, including an empty string.
                If ParentExpanderName IsNot Nothing Or Not String.IsNullOrEmpty(ParentExpanderName) Then

                    ' DataColumnCollection.IndexOf returns -1 when no column has that name.
                    parentcolnum = objRecords.Columns.IndexOf(ParentExpanderName)

                End If
                ' Checking text2(gets child value)
                If ChildExpanderName IsNot Nothing Or Not String.IsNullOrEmpty(ChildExpanderName) Then

                    childcolnum = objRecords.Columns.IndexOf(ChildExpanderName)

                End If

                ' Checking the tool , contains group by or not
                If ParentColumnName IsNot Nothing Or Not String.IsNullOrEmpty(ParentColumnName) Then
                    If Not String.IsNullOrEmpty(ChildColumnName) Then
                        columnnumfortext1 = 2
                        columnnumfortext2 = 1
                    Else
                        columnnumfortext1 = 1
                        columnnumfortext2 = 0
                    End If

                End If

                ' A Nothing ParentColumnName matches no cell.
                For Each oRow As Data.DataRow In objRecords.Rows

                    ' Reset for each row. Once a cell equals ParentColumnName, this makes every
                    ' later cell of that row lavender.
                    Dim parentvalue As Boolean = False
                    ' EvalLimiter here only guards the DataAvailable flag and ColumnCount. The row
                    ' below is written either way.
                    If Not EvalLimiter Then
                        'Eval Checking
                        If Not DataAvailable Then

                            DataAvailable = True
                        End If
                        ' Counts the rows seen, so ColumnCount = 1 marks the first row when
                        ' deciding whether to write a heading.
                        ColumnCount = ColumnCount + 1
                    End If
                    ' LoopCount for identifying the Length for handling two group by column
                    Dim LoopCount As Integer = 0
                    ' LoopCount sets the heading width. With 7 columns and a child expander, the
                    ' heading cells run from index 0 to 4, which is 5 cells, matching the 5 data
                    ' cells from column 2 to 6.
                    If ChildExpanderName Is Nothing Or String.IsNullOrEmpty(ChildExpanderName) Then
                        LoopCount = 2
                    Else
                        LoopCount = 3
                    End If
                    ' Without a parent expander name, no headings are written. The row's data
                    ' cells still follow.
                    If String.IsNullOrEmpty(ParentExpanderName) Then
                        ' ParentExpanderName is Empty
                        WriteToLog(Err.Number, "The parent Expander Name is Empty", strClass, "AppendUserReportDataFromDatatable")
                    Else

                        If ChildExpanderName Is Nothing Or String.IsNullOrEmpty(ChildExpanderName) Then
                            ' ParentColumnName must be set here. ToLower on Nothing throws, and
                            ' the Catch then logs the error and ends the export.
                            If oRow(columnnumfortext1).ToString().ToLower() = ParentColumnName.ToLower() Then

                                'This will loop to only length of column is
                                For i As Integer = 0 To objRecords.Columns.Count - LoopCount
                                    ' The first heading cell carries the parent label. The rest
                                    ' are blank cells in the same colour, so the heading spans the
                                    ' row.
                                    If (i = 0) Then
                                        .WriteLine("    <Tr Class='Tr' style='border-top:1px solid' >")
                                        ' HtmlEncode escapes the label fully, unlike the
                                        ' Replace-based escaping used for data cells.
                                        .WriteLine("<Td style='background-color:rgb(200,217,237);white-space:nowrap;font-family:Calibri;'><font size=5><b>" + System.Net.WebUtility.HtmlEncode(oRow(parentcolnum).ToString()) + "</b></font></Td>")
                                    Else

                                        .WriteLine("<Td style=background-color:#C8D9ED;font-family:Calibri;> </font></Td>")
                                    End If

                                Next
                                ' Opens the row that the data cells of this record go into.
                                .WriteLine("    <Tr Class='Tr'>")
                            End If

                        Else
                            If oRow(columnnumfortext1).ToString().ToLower() = ParentColumnName.ToLower() Then
                                ' And binds tighter than Or, and the parent match already holds
                                ' inside this If. A heading is therefore written when the child
                                ' cell equals ChildColumnName or when this is the first row.
                                If oRow(columnnumfortext2).ToString().ToLower = ChildColumnName.ToLower() Or oRow(columnnumfortext1).ToString().ToLower() = ParentColumnName.ToLower() And ColumnCount = 1 = True Then

                                    'This will loop to only length of column is
                                    For i As Integer = 0 To objRecords.Columns.Count - LoopCount
                                        If (i = 0) Then
                                            .WriteLine("    <Tr Class='Tr' style='border-top:1px solid' >")
                                            .WriteLine("<Td style='background-color:rgb(200,217,237);white-space:nowrap;font-family:Calibri;'><font size=5><b>" + System.Net.WebUtility.HtmlEncode(oRow(parentcolnum).ToString()) + "</b></font></Td>")
                                        Else

                                            .WriteLine("<Td style=background-color:#C8D9ED;font-family:Calibri;> </font></Td>")
                                        End If

                                    Next
                                    .WriteLine("    <Tr Class='Tr'>")
                                End If
                                ' A value of "TRUE" in any case leaves out the child heading. Any
                                ' other value writes one for every row whose parent cell matches.
                                If UserReport.ToUpper = "TRUE" Then

                                Else
                                    ' The child heading has the same width as the parent heading,
                                    ' and its first cell carries the HtmlEncoded child expander
                                    ' value.
                                    For i As Integer = 0 To objRecords.Columns.Count - LoopCount
                                        If (i = 0) Then
                                            .WriteLine("    <Td style=background-color:#E1F1FE;white-space:nowrap;font-family:Calibri;><font size=4><b>" + System.Net.WebUtility.HtmlEncode(oRow(childcolnum).ToString()) + "</b></font></Td>")
                                        Else
                                            .WriteLine("    <Td style=background-color:#E1F1FE;font-family:Calibri;> </font></Td>")
                                        End If
                                    Next
                                    .WriteLine("    <Tr Class='Tr'>")
                                End If


                            End If
                        End If


                    End If
                    ' Data cells. Columns below columnnumfortext1 hold group-by values and are
                    ' skipped, so the cell count matches the heading width.
                    For i As Integer = 0 To objRecords.Columns.Count - 1
                        If objRecords.Columns.Count >= 1 Then
                            ' This branch drops the first two columns regardless of the group-by
                            ' layout.
                            If IsDBNull(oRow(i).ToString) Then
                                sb.Append(Replace(Replace(Replace("", "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                If sb.ToString = "" Then sb.Append("&nbsp;")
                                ' This if condition will skip for the first two values because of groupby values

                                If i > 1 Then
                                    If ParentColumnName IsNot Nothing AndAlso oRow(i).ToString().ToLower = ParentColumnName.ToLower() Then

                                        .WriteLine("    <Td style=background-color:Lavender;white-space:nowrap;font-family:Calibri;><font size=3><b>" + sb.ToString() + "</b></font></Td>")
                                        parentvalue = True
                                    ElseIf parentvalue = True Then
                                        .WriteLine("     <Td style=background-color:Lavender;white-space:nowrap;font-family:Calibri;><font size=3><b>" + sb.ToString() + "</b></font></Td>")

                                    Else
                                        If i = columnnumfortext1 Then
                                            .WriteLine("     <Td style=white-space:nowrap;font-family:Calibri;>" & sb.ToString & "</font></Td>")
                                        Else
                                            .WriteLine("     <Td font-family:Calibri;>" & sb.ToString & "</Td>")
                                        End If


                                    End If

                                End If

                            Else
                                ' The same escaping as the other Append methods. An empty value
                                ' becomes &nbsp;.
                                sb.Append(Replace(Replace(Replace(oRow(i).ToString(), "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                If sb.ToString = "" Then sb.Append("&nbsp;")
                                ' If it is not user report we need to skip two columns

                                If columnnumfortext1 <= i Then


                                    ' A cell equal to ParentColumnName (ignoring case) is styled
                                    ' bold on lavender, and parentvalue then gives the same style
                                    ' to every later cell of the row.
                                    If ParentColumnName IsNot Nothing AndAlso oRow(i).ToString().ToLower = ParentColumnName.ToLower() Then
                                        .WriteLine("     <Td style=background-color:Lavender;white-space:nowrap;font-family:Calibri;><font size=3><b>" + sb.ToString() + "</b></font></Td>")
                                        parentvalue = True
                                    ElseIf parentvalue = True Then
                                        .WriteLine("     <Td style=background-color:Lavender;white-space:nowrap;font-family:Calibri;><font size=3><b>" + sb.ToString() + "</b></font></Td>")
                                    Else
                                        ' The group-by value column is kept on one line. Other
                                        ' columns wrap normally.
                                        If i = columnnumfortext1 Then


                                            .WriteLine("     <Td style=white-space:nowrap;font-family:Calibri;>" & sb.ToString & "</font></Td>")
                                        Else
                                            .WriteLine("     <Td font-family:Calibri;>" & sb.ToString & "</Td>")
                                        End If

                                    End If
                                End If
                            End If
                        End If
                        sb.Length = 0
                    Next
                    ' The row count drives nothing in this method. The cap below uses EvalCounter.
                    .WriteLine("    </Tr>")
                    count = count + 1

                    'If EVAL_RECORD_COUNT is Set and EvalCounter reached record count then exit from the loop and close the writer
                    If IsEval Then
                        EvalCounter = EvalCounter + 1
                        If EvalCounter >= EVAL_RECORD_COUNT Then
                            EvalLimiter = True
                            Exit For
                        End If
                    Else

                        If (LicenseType = "NFR License" Or LicenseType = "Consulting License") AndAlso EVAL_RECORD_COUNT <> -1 Then
                            EvalCounter = EvalCounter + 1
                            If EvalCounter >= EVAL_RECORD_COUNT Then
                                EvalLimiter = True
                                Exit For
                            End If
                        End If
                    End If
                    sb.Length = 0
                Next
            End With

            ' Closed so that EndReportProcessing can append the page end to the same file.
            HTMLWriter.Flush()
            HTMLWriter.Close()
        Catch ex As Exception
            ' Logged under "AppendUserReportDataFromGridView" and swallowed. Rows written before
            ' the error remain in the file.
            WriteToLog(Err.Number, Err.Description, strClass, "AppendUserReportDataFromGridView")
            If HTMLWriter IsNot Nothing Then HTMLWriter.Close()
        End Try
    End Sub

End Class
