''' <summary>
''' Shared helpers for a reporting component: a tab-separated log writer, late-bound ADO routines
''' that open and close connections and recordsets, and predicates that decide whether a report cell
''' should be highlighted. Process-wide settings live in module properties. The log path must be set
''' before anything logs, and the SQL Server name, credentials and authentication mode must be set
''' before OpenDBConnectionEx builds its connection string. The open helpers create the ADODB object
''' when the caller passes Nothing and hand it back ByRef. The close helpers close it only when its
''' State is 1 (open), then clear the caller's reference. Most failures are logged through
''' WriteToLog and reported as a False return rather than thrown.
''' </summary>
Public Module mGlob
    Public Const ERRLOG_PREFIX_NAME As String = "Pelvera.ReportServices - "
    Public Const PRE_EXCEL_2007 As String = "Pre-Excel 2007"
    Public Const POST_EXCEL_2007 As String = "Excel 2007 and above"
    Public Const PRE_EXCEL As String = "PRE"
    Public Const POS_EXCEL As String = "POS"
    Public Const HTML_EXPORT As String = "HTML"
    Public Const CSV_EXPORT As String = "CSV"
    Public Const XLS_EXPORTX As String = "XLSX"
    Public Const XLS_EXPORT As String = "XLS"
    Public Const SQL_EXPORT As String = "SQL"
    ''' <summary>
    ''' The ADO objects here are created late-bound through CreateObject, so these enums supply the
    ''' numeric values that ADO's own cursor, lock and location constants carry.
    ''' </summary>
    Public Enum CursorTypeEnum
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

    Public Enum CursorLocationEnum
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum AuthenticationMode
        WindowsAuthentication = 0
        SQLAuthentication = 1
    End Enum
    ''' <summary>
    ''' Module-level properties act as global state for the whole process; ErrLogFilePath feeds
    ''' WriteToLog, and the server, user, password and CurrentAuthMode values feed
    ''' OpenDBConnectionEx.
    ''' </summary>
    Public Property EVAL_RECORD_COUNT As Long
    Public Property ErrLogFilePath() As String
    Public Property Productname As String
    Public Property ProductShortName As String
    Public Property productVersion As String
    Public Property ReportFormat() As String
    Public Property strSQLDBname() As String
    Public Property strSQLServerName() As String
    Public Property strSQLServerUserPassword() As String
    Public Property strSQLServerUserName() As String
    Public Property CurrentAuthMode() As AuthenticationMode
    Public Property strSqlQuery As String
    Public Property EvalCounter As Long
    Public Property ExcelColumnCount As Integer
    Public Property LicenseType As String

    ''' <summary>
    ''' Passed as the object name when the ADO helpers log, so their log lines share one identifier
    ''' in the 40-character object column.
    ''' </summary>
    Dim MODULE_NAME As String = "Pelvera.ReportServices - mGlob"

    ' purpose : To write the messages to log.
    Public Function WriteToLog(ByVal errorNumber As String, ByVal errorMessage As String, ByVal objectName As String, ByVal functionName As String) As Boolean
        ' Each entry is one line of tab-separated columns: a 20-character timestamp, a
        ' 40-character object name, a 40-character function name, then the error number and
        ' message. LSet pads shorter text with spaces and cuts longer text to the width, which
        ' keeps the columns aligned.
        Try
            WriteToLog = False
            ' AppendText creates the file when it is missing and otherwise appends. If
            ' ErrLogFilePath is unset or unwritable, the call fails before anything is written.
            Using sw As System.IO.StreamWriter = System.IO.File.AppendText(ErrLogFilePath)
                sw.Write(LSet(Format(Now(), "MM/dd/yyyy HH:mm:ss"), 20) & vbTab)
                sw.Write(LSet(objectName, 40) & vbTab)
                sw.Write(LSet(functionName, 40) & vbTab)
                sw.WriteLine(errorNumber & vbTab & errorMessage)
                sw.Close()
                WriteToLog = True
            End Using
        Catch ex As Exception
            WriteToLog = False
            ' A logging failure is rethrown rather than swallowed. When a caller invokes
            ' WriteToLog from inside its own Catch block or error handler, that failure therefore
            ' escapes from the caller.
            Throw New Exception(ex.Message, ex)
        End Try
    End Function

    Public Function OpenRecordsetEx_WithLocation(ByRef objCnSrc As Object, ByRef objRsSrc As Object, ByVal strQuery As String, ByVal Location As CursorLocationEnum) As Boolean
        Dim blnReturnValue As Boolean
        blnReturnValue = False
        Try
            ' CursorLocation is only assigned to a recordset created here; an existing recordset
            ' passed in keeps whatever location it already has.
            If objRsSrc Is Nothing Then
                objRsSrc = CreateObject("ADODB.Recordset")
                objRsSrc.CursorLocation = Location
            End If
            ' A State of 1 means the recordset is open, and it must be closed before Open can be
            ' called on it again with a new query.
            If objRsSrc.state = 1 Then
                objRsSrc.Close()
            End If

            Err.Clear()
            ' The recordset always opens with a keyset cursor and optimistic locking, whatever the
            ' caller's cursor location.
            objRsSrc.open(strQuery, objCnSrc, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            blnReturnValue = True
        Catch ex As Exception
            ' In a Catch block VB fills the Err object from the caught exception, so Err.Number
            ' and Err.Description describe the failed Open or CreateObject.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OpenRecordsetEx_WithLocation")
            blnReturnValue = False
        End Try
        OpenRecordsetEx_WithLocation = blnReturnValue
    End Function

    Public Sub CloseConnection(ByRef objConnection As Object)
        ' With this handler, any failure is logged and execution resumes at the next statement. A
        ' failed Close therefore still reaches the line that clears the reference.
        On Error GoTo PROC_ERR

        If objConnection Is Nothing Then Exit Sub

        If objConnection.State = 1 Then
            objConnection.Close
        End If

        ' The parameter is ByRef, so this clears the caller's own variable, not just a local copy.
        objConnection = Nothing

        Exit Sub
PROC_ERR:
        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CloseConnection")
        Resume Next
    End Sub

    ''' <summary>
    ''' Pass blnSetNothing as False to close the recordset but keep the object, so it can be
    ''' reopened through OpenRecordSet or OpenRecordsetEx_WithLocation.
    ''' </summary>
    Public Sub CloseRecordset(ByRef objRecordset As Object, Optional ByRef blnSetNothing As Boolean = True)
        On Error GoTo PROC_ERR

        If objRecordset Is Nothing Then Exit Sub

        If objRecordset.State = 1 Then
            objRecordset.Close
            ' Runs after the handler has logged a failed Close and resumed here; CancelUpdate is
            ' tried only when Err still holds a nonzero number at this point.
            If Err.Number <> 0 Then
                objRecordset.CancelUpdate
            End If
        End If

        If blnSetNothing = True Then
            objRecordset = Nothing
        End If

        Exit Sub
PROC_ERR:
        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CloseRecordset")
        Resume Next
    End Sub

    '-- To open a record set
    Public Function OpenRecordSet(ByRef objRecordset As Object, ByVal strQuery As String, ByVal objConnection As Object, Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenDynamic, Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockPessimistic, Optional ByVal CurorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer) As Boolean
        On Error GoTo PROC_ERR

        OpenRecordSet = True

        If objRecordset Is Nothing Then
            objRecordset = CreateObject("ADODB.Recordset")
        End If

        If objRecordset Is Nothing Then
            Exit Function
        End If

        With objRecordset
            ' The lock type, cursor type, location and connection are all set before Open, because
            ' ADO applies them when the recordset opens.
            .LockType = LockType
            .CursorType = CursorType
            .CursorLocation = CurorLocation
            .ActiveConnection = objConnection
            .Open(strQuery)
        End With

PROC_EXIT:

        Exit Function

PROC_ERR:
        ' Any failure from CreateObject through Open lands here: the result becomes False, the
        ' error is logged, and control leaves through PROC_EXIT.
        OpenRecordSet = False
        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OpenRecordset")
        Resume PROC_EXIT
    End Function

    'To open a connection
    Public Function OpenConnection(ByRef objConnection As Object, ByVal strDatabaseName As String) As Boolean

        On Error GoTo PROC_ERR

        OpenConnection = False

        If objConnection Is Nothing Then
            objConnection = CreateObject("ADODB.Connection")
        End If

        If objConnection Is Nothing Then
            Exit Function
        End If

        With objConnection
            .Provider = "Microsoft.Jet.OLEDB.4.0"
            .Open(strDatabaseName)
        End With
        ' True is set only after Open returns; a failure jumps to PROC_ERR, which resets the
        ' result to False and logs the error.
        OpenConnection = True
PROC_EXIT:
        Exit Function
PROC_ERR:
        OpenConnection = False
        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OpenConnection")
        Resume PROC_EXIT
    End Function

    Public Function OpenDBConnectionEx(ByRef objCnSrc As Object, ByVal strDestDBId As String) As Boolean
        Dim strConnstring As String
        Dim strSQLServerInstance As String
        strConnstring = String.Empty
        strSQLServerInstance = String.Empty
        Dim blnReturnValue As Boolean
        blnReturnValue = False
        ' The incoming reference is always replaced by a fresh Connection, so an object passed in
        ' is neither reused nor closed here.
        objCnSrc = Nothing
        Try
            objCnSrc = CreateObject("ADODB.Connection")
            ' Windows authentication, for example, with server SRV1 and catalog Reports yields
            ' "Provider=sqloledb;Data Source=SRV1;Initial Catalog=Reports;Integrated
            ' Security=SSPI". SQL authentication swaps the last part for a User ID and Password
            ' taken from the module properties. If CurrentAuthMode is neither value, no connection
            ' string is set and the Open below fails into the Catch, returning False.
            If CurrentAuthMode = AuthenticationMode.SQLAuthentication Then
                objCnSrc.ConnectionString = "Provider=sqloledb" & ";Data Source=" & strSQLServerName & ";" & "Initial Catalog=" & strDestDBId & ";" & _
                "User ID=" & strSQLServerUserName & ";" & "Password=" & strSQLServerUserPassword
            ElseIf CurrentAuthMode = AuthenticationMode.WindowsAuthentication Then
                objCnSrc.ConnectionString = "Provider=sqloledb" & ";Data Source=" & strSQLServerName & ";" & "Initial Catalog=" & strDestDBId & ";" & _
                 "Integrated Security=SSPI"
            End If

            objCnSrc.open()
            blnReturnValue = True
        Catch ex As Exception
            blnReturnValue = False
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OpenDBConnectionEx")
        End Try
        OpenDBConnectionEx = blnReturnValue
    End Function

    Public Sub CloseDBConnectionEx(ByRef objCnSrc As Object)
        On Error GoTo PROC_ERR
        ' Err is cleared before each step so a stale error from earlier code is not mistaken for a
        ' failure here. Resume Next in the handler lets the reference be cleared even when close
        ' fails.
        Err.Clear()
        If Not (objCnSrc Is Nothing) Then
            Err.Clear()
            If objCnSrc.state = 1 Then
                objCnSrc.close()
            End If
            Err.Clear()
            objCnSrc = Nothing
        End If
        Exit Sub
PROC_ERR:
        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CloseDBConnectionEx")
        Resume Next
    End Sub

    Public Sub CloseRecordsetEx(ByRef objRsSrc As Object)
        On Error GoTo PROC_ERR
        ' Mirrors CloseDBConnectionEx for recordsets: close only when State is 1, then clear the
        ' caller's ByRef variable, logging and continuing past any failure.
        Err.Clear()
        If Not (objRsSrc Is Nothing) Then
            Err.Clear()
            If objRsSrc.state = 1 Then
                objRsSrc.close()
            End If
            Err.Clear()
            objRsSrc = Nothing

        End If
        Exit Sub
PROC_ERR:
        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CloseRecordsetEx")
        Resume Next
    End Sub
    ''' <summary>
    ''' Declared without a return type, so the Boolean comes back boxed as Object, and the same
    ''' value is also written to highlightitem. Only the "Folder Path" column (matched
    ''' case-insensitively) is checked; any other column returns False.
    ''' </summary>
    Public Function IsListContaningItem(ByVal Input As String, ByVal ItemsList As List(Of String), columnname As String, ByRef highlightitem As Boolean)
        Dim blnretVal As Boolean = False
        Try
            If String.Equals(columnname, "Folder Path", StringComparison.InvariantCultureIgnoreCase) Then
                If Not IsNothing(ItemsList) Then
                    For Each strItem In ItemsList
                        ' The "Access is denied" entry matches any input containing "is denied".
                        ' Every other entry matches as a case-sensitive substring, so "Access is
                        ' denied (5)" matches but "access IS DENIED" does not.
                        If strItem = "Access is denied" Then
                            If Input.Contains("is denied") Then
                                blnretVal = True
                                Exit For
                            End If
                        Else
                            If Input.Contains(strItem) Then
                                blnretVal = True
                                Exit For
                            End If
                        End If
                    Next

                End If
            End If
        Catch ex As Exception
            ' A Nothing Input throws on Contains, is logged here, and leaves the result False.
            WriteToLog(Err.Number, Err.Description, "CustomHtml export", "IsListContaningItem")
        End Try
        highlightitem = blnretVal
        Return blnretVal
    End Function
    Public Function IsListContaningPermissioons(ByVal Input As String, ByVal ItemsList As List(Of String), Columnname As String, ByRef highlightitem As Boolean)
        Dim blnretVal As Boolean = False
        Try
            ' The Inherited and Security columns share one rule. A "Blocked Inheritance" entry
            ' matches any input containing "No"; any other entry matches as a case-sensitive
            ' substring. The first match ends the scan.
            If String.Equals(Columnname, "Inherited", StringComparison.InvariantCultureIgnoreCase) Or String.Equals(Columnname, "Security", StringComparison.InvariantCultureIgnoreCase) Then
                If Not IsNothing(ItemsList) Then
                    For Each strItem In ItemsList
                        If strItem = "Blocked Inheritance" AndAlso Input.Contains("No") Then

                            blnretVal = True
                            Exit For
                        ElseIf Input.Contains(strItem) Then
                            blnretVal = True
                            Exit For
                        End If

                    Next
                End If

            ElseIf String.Equals(Columnname, "Effective Permissions", StringComparison.InvariantCultureIgnoreCase) Then
                If Not IsNothing(ItemsList) Then

                    For Each strItem In ItemsList
                        If strItem = "Blocked Inheritance" AndAlso Input.Contains("No") Then
                            blnretVal = True
                            Exit For
                        ElseIf Input.Contains(strItem) Then
                            blnretVal = True
                            Exit For
                        ElseIf String.Equals(Input, strItem, StringComparison.InvariantCultureIgnoreCase) Then
                            blnretVal = True
                            Exit For
                        End If
                    Next

                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "CustomHtml export", "IsListContaningItem")
        End Try
        highlightitem = blnretVal
        Return blnretVal
    End Function
    Public Function GetHighlightcomments(ByVal IsErrorhighlighted As Boolean, ByVal IsPermissionsHighlighted As Boolean, ByVal IsAccountHighlighted As Boolean) As String
        Dim Commenttrick As Boolean = True
        Dim Comment As String = Nothing
        Try

            ' Select Case True runs the first Case whose expression evaluates to True, so the
            ' order sets the priority. An error highlight wins over everything else; otherwise the
            ' permission and account flags choose among three messages. With all three flags False
            ' the last case returns an empty string. For example, flags (False, True, False) skip
            ' the first two cases and give "Highlighted because of Permissions".
            Select Case Commenttrick
                Case IsErrorhighlighted
                    Comment = "Highlighted because of Errors"
                Case IsPermissionsHighlighted And IsAccountHighlighted
                    Comment = "Highlighted because of Permissions or Account status"
                Case IsPermissionsHighlighted And Not IsAccountHighlighted
                    Comment = "Highlighted because of Permissions"
                Case Not IsPermissionsHighlighted And IsAccountHighlighted
                    Comment = "Highlighted because of Accounts"
                Case Not IsErrorhighlighted And Not IsPermissionsHighlighted And Not IsAccountHighlighted
                    Comment = ""
            End Select
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "CustomHtml export", "GetHighlightcomments")
        End Try
        Return Comment
    End Function

    ''' <summary>
    ''' Only the "Account Type" column is checked. Each recognised list label stands for a keyword
    ''' that is searched in the input: "Unknown Accounts" maps to "Unknown", "Expired Accounts" to
    ''' "Expired", "Disabled Accounts" to "Disabled", and "Well Known Sid" to "Well". Other list
    ''' entries are ignored. For example, the entry "Disabled Accounts" against the input "User
    ''' (Disabled)" returns True.
    ''' </summary>
    Public Function IsListContaningselectedAccounts(ByVal Input As String, ByVal ItemsList As List(Of String), Columnname As String, ByRef highlightitem As Boolean)
        Dim blnretVal As Boolean = False
        Try
            If String.Equals(Columnname, "Account Type", StringComparison.InvariantCultureIgnoreCase) Then
                If Not IsNothing(ItemsList) Then
                    For Each strItem In ItemsList
                        If String.Equals(strItem, "Unknown Accounts", StringComparison.InvariantCultureIgnoreCase) Then
                            If Input.Contains("Unknown") Then

                                blnretVal = True
                                Exit For
                            End If
                        ElseIf String.Equals(strItem, "Expired Accounts", StringComparison.InvariantCultureIgnoreCase) Then
                            If Input.Contains("Expired") Then

                                blnretVal = True
                                Exit For
                            End If
                        ElseIf String.Equals(strItem, "Disabled Accounts", StringComparison.InvariantCultureIgnoreCase) Then
                            If Input.Contains("Disabled") Then

                                blnretVal = True
                                Exit For
                            End If
                        ElseIf String.Equals(strItem, "Well Known Sid", StringComparison.InvariantCultureIgnoreCase) Then
                            If Input.Contains("Well") Then

                                blnretVal = True
                                Exit For
                            End If

                        End If

                    Next
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "CustomHtml export", "IsListContaningItem")
        End Try
        highlightitem = blnretVal
        Return blnretVal
    End Function
    ''' <summary>
    ''' Compares a single Item, not a list, and only when columnname equals ColumnKey ignoring case.
    ''' For the "Color Type" key with the Item "Yes", a prefix match is enough, so "Yes (3)"
    ''' matches. Every other combination needs the whole Input to equal Item ignoring case.
    ''' </summary>
    Public Function IsListContaningValueForBackColor(ByVal Input As String, ByVal Item As String, ByVal columnname As String, ByVal ColumnKey As String, ByRef highlightitem As Boolean)
        Dim retValue As Boolean = False
        Try

            If String.Equals(columnname, ColumnKey, StringComparison.InvariantCultureIgnoreCase) Then
                If Not IsNothing(Item) Then
                    If String.Equals(Item, "Yes", StringComparison.InvariantCultureIgnoreCase) And (String.Equals(ColumnKey, "Color Type", StringComparison.InvariantCultureIgnoreCase)) Then

                        If Input.StartsWith(Item, StringComparison.InvariantCultureIgnoreCase) Then
                            retValue = True

                        End If
                    Else
                        If String.Equals(Input, Item, StringComparison.InvariantCultureIgnoreCase) Then
                            retValue = True

                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "CustomHtml export", "IsListContaningValueForBackColor")
        End Try
        highlightitem = retValue
        Return retValue
    End Function
    ''' <summary>
    ''' Same shape as IsListContaningValueForBackColor, keyed on "Change Type" and "Modified". An
    ''' input such as "Modified (attributes)" matches by prefix, while other items must equal the
    ''' input ignoring case.
    ''' </summary>
    Public Function IsListContaningValue(ByVal Input As String, ByVal Item As String, ByVal columnname As String, ByVal Columnkey As String, ByRef highlightitem As Boolean)
        Dim retValue As Boolean = False
        Try
            If String.Equals(columnname, Columnkey, StringComparison.InvariantCultureIgnoreCase) Then
                If Not IsNothing(Item) Then
                    If String.Equals(Item, "Modified", StringComparison.InvariantCultureIgnoreCase) And (String.Equals(Columnkey, "Change Type", StringComparison.InvariantCultureIgnoreCase)) Then
                        If Input.StartsWith(Item, StringComparison.InvariantCultureIgnoreCase) Then
                            retValue = True

                        End If
                    Else
                        If String.Equals(Input, Item, StringComparison.InvariantCultureIgnoreCase) Then
                            retValue = True
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "CustomHtml export", "IsListContaningValue")
        End Try
        highlightitem = retValue
        Return retValue
    End Function
    ''' <summary>
    ''' Matches when the column equals Columnkey and Input begins with Item, ignoring case: "Error:
    ''' path" starts with the item "error", so it matches.
    ''' </summary>
    Public Function IsListItemStartsWithValue(ByVal Input As String, ByVal Item As String, ByVal columnname As String, ByVal Columnkey As String, ByRef highlightitem As Boolean)
        Dim retValue As Boolean = False
        Try
            If String.Equals(columnname, Columnkey, StringComparison.InvariantCultureIgnoreCase) Then
                If Not IsNothing(Item) Then
                    If Input.StartsWith(Item, StringComparison.InvariantCultureIgnoreCase) Then
                        retValue = True

                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "CustomHtml export", "IsListItemStartsWithValue")
        End Try
        highlightitem = retValue
        Return retValue
    End Function
    ''' <summary>
    ''' Despite the name, no list is searched: the single Item must equal Input ignoring case.
    ''' String.Equals accepts a Nothing Input and simply returns False rather than throwing.
    ''' </summary>
    Public Function IsValueContainingInListForBackColor(ByVal Input As String, ByVal Item As String, ByVal columnName As String, Columnkey As String, ByRef highlightitem As Boolean)
        Dim blnretVal As Boolean = False
        Try

            If String.Equals(columnName, Columnkey, StringComparison.InvariantCultureIgnoreCase) Then
                If Not IsNothing(Item) Then
                    If String.Equals(Item, Input, StringComparison.InvariantCultureIgnoreCase) Then
                        blnretVal = True

                    End If


                End If
            End If


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "MGlob export", "IsValueContaininginListForBackColor")
        End Try
        ' As in the other predicates, the ByRef flag always mirrors the return value, so callers
        ' can use either one.
        highlightitem = blnretVal
        Return blnretVal
    End Function

End Module
