' Runs the export dialog, which collects a destination folder, file name, format and layout and
' writes them back into the ExportSettingsInfo given to the constructor. On load the format list
' is filled and LoadExportDetails prefills the fields from those settings and shrinks the form for
' any sections it hides. Changing the format shows or enables the related controls. OK validates
' the input, can add a time-stamped subfolder, asks before replacing an existing file or Access
' table, then stores the choices and closes with DialogResult OK so the caller can read the same
' settings object.
Option Explicit On 

Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal


Public Class ExportOptions

    ''' <summary>
    ''' Load and OK both read and write this settings object, so it has to be supplied here before
    ''' the form is shown.
    ''' </summary>
    Public Sub New(ByVal exportSettings As ExportSettingsInfo)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        _exporSettingsInfo = exportSettings
    End Sub

    ''' <summary>
    ''' Passed as the source tag to the WriteToLog calls in this class.
    ''' </summary>
    Dim moduleName As String = "Pelvera.ReportServices - frmExportOptions"
    Dim strprocnameStr As String = ""
    Dim strSQL As String = ""
    ''' <summary>
    ''' Only the format-change handler reads this field; cmdOk_Click declares a local of the same
    ''' name that hides it.
    ''' </summary>
    Dim strTableName As String = ""
    Dim strApplicationDirectoryPath As String = ""
    Dim strReportName As String = ""

    Public Property _exporSettingsInfo As ExportSettingsInfo


    Private Sub ExportOptions_Load(ByVal EventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles MyBase.Load

        Try

            cmbFileType.Items.Clear()
            cmbFileType.Items.Add("HTML")
            cmbFileType.Items.Add("CSV")
            cmbFileType.Items.Add("XLSX")

            ' SQL is offered only when the settings allow it, so a saved SQL format without this
            ' flag falls back to the first list item.
            If _exporSettingsInfo.IncludeSQLFormat Then
                cmbFileType.Items.Add("SQL")
            End If

            ' Has to run after the list is filled, because it selects the saved format only if the
            ' list already contains it.
            LoadExportDetails("", "")

        Catch eException As Exception
            WriteToLog(Err.Number.ToString, eException.Message, moduleName, "Load")
        End Try

    End Sub

    Public Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click

        Dim strFileName As String = ""
        Dim strExportFileName As String = ""
        Dim strFileType As String = ""
        Dim strTableName As String = ""
        Dim strPath As String = ""
        Dim iCharPos As Integer
        Dim strInvalidFileName As String = "/\|<>*?:" & Chr(34)
        Dim strInvalidTableName As String = "`![]'." & Chr(34)
        Dim strInvalidTableNameForExcel As String = "/\|<>*?:;" & Chr(34)

        Try
            strFileName = Trim(txtFileName.Text)
            strFileType = cmbFileType.Text
            strPath = Trim(txtPath.Text)
            strTableName = Trim(txtTableName.Text)

            ' Removes at most one trailing backslash so the later joins with "\" don't double it,
            ' e.g. "D:\Out\" becomes "D:\Out".
            If strPath.EndsWith("\") Then
                strPath = Mid(strPath, 1, Len(strPath) - 1)
            End If

            If strPath = "" Then
                MessageBox.Show("Specify a valid export path.", mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtPath.Focus()
                Exit Sub
            End If

            If Not Directory.Exists(strPath) Then
                MessageBox.Show("The given export path does not exist. Select or enter a valid export path.", mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtPath.Focus()
                Exit Sub
            End If

            If strFileName = "" Then
                MessageBox.Show("Specify a valid file name.", mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtFileName.Focus()
                Exit Sub
            End If

            ' The 100-character limit applies to the trimmed name, without folder or extension.
            If Len(strFileName) > 100 Then
                MessageBox.Show("The file name you specified is invalid or too long.", mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtFileName.Focus()
                Exit Sub
            End If

            ' Each forbidden character is tested separately, and a tab anywhere in the name also
            ' fails; the MDB branch checks a list that additionally forbids the semicolon.
            If strFileType <> "MDB" Then
                For iCharPos = 1 To Len(strInvalidFileName)
                    If InStr(strFileName, Mid(strInvalidFileName, iCharPos, 1)) <> 0 OrElse InStr(strFileName, vbTab) > 0 Then
                        MessageBox.Show("File Name cannot contain the following characters: " & vbNewLine & strInvalidFileName, mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtFileName.Focus()
                        Exit Sub
                    End If
                Next
            Else
                For iCharPos = 1 To Len(strInvalidTableNameForExcel)
                    If InStr(strFileName, Mid(strInvalidTableNameForExcel, iCharPos, 1)) <> 0 OrElse InStr(strFileName, vbTab) > 0 Then
                        MessageBox.Show("File Name cannot contain the following characters: " & vbNewLine & strInvalidTableNameForExcel, mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtFileName.Focus()
                        Exit Sub
                    End If
                Next
            End If

            ' The table name is checked only for MDB: it must be present, contain none of the
            ' listed characters or a tab, and be at most 50 characters.
            If strFileType = "MDB" Then

                If strTableName = "" Then
                    MessageBox.Show("Specify a valid table name.", mGlob.Productname, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtTableName.Focus()
                    Exit Sub
                End If

                For iCharPos = 1 To Len(strInvalidTableName)
                    If InStr(strTableName, Mid(strInvalidTableName, iCharPos, 1)) <> 0 OrElse InStr(strTableName, vbTab) > 0 Then
                        MessageBox.Show("Table Name cannot contain the following characters: " & vbNewLine & strInvalidTableName, mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtTableName.Focus()
                        Exit Sub
                    End If
                Next

                If strTableName.Length > 50 Then
                    MessageBox.Show("Table name cannot exceed 50 characters. Specify a different name.", mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtTableName.Focus()
                    Exit Sub

                End If

            End If

            ' Each part is read from DateTime.Now separately and padded to two digits. For 9:05:07
            ' on the 4th day of month 3, the subfolder ends in "-03-04 09.05.07"; the year keeps
            ' all four digits despite the "00" format.
            If chkExporttoTimeStampFolder.Checked Then
                strPath = strPath + "\" + DateTime.Now.Year.ToString("00") + "-" + DateTime.Now.Month.ToString("00") + _
                        "-" + DateTime.Now.Day.ToString("00") + " " + DateTime.Now.Hour.ToString("00") + "." + DateTime.Now.Minute.ToString("00") + "." + DateTime.Now.Second.ToString("00")
                ' For SQL the path still gets the timestamp suffix, but no folder is created.
                If Not String.Equals(strFileType, "SQL", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not Directory.Exists(strPath) Then
                        Directory.CreateDirectory(strPath)
                    End If
                End If
            End If

            strExportFileName = ""

            ' These are written before the overwrite prompts, so a later Exit Sub leaves them
            ' changed while the dialog stays open.
            _exporSettingsInfo.ApplicationDirectoryPath = strPath
            _exporSettingsInfo.ReportName = strFileName
            _exporSettingsInfo.XLSVersion = cmbExcelVersion.Text
            _exporSettingsInfo.ExportFormat = strFileType

            ' The extension is the format text itself, so file "Sales" with type "XLSX" becomes
            ' "<path>\Sales.XLSX".
            strExportFileName = strPath + "\" + strFileName + "." + strFileType

            If File.Exists(strExportFileName) = True Then
                If strFileType = "MDB" Then
                    ' For an existing MDB file only the named table is checked and dropped; the
                    ' file itself is kept.
                    If TableExists(strExportFileName, strTableName) = True Then
                        If MessageBox.Show("A table with the name " & Quotes(strTableName) & " already exists. Do you want to replace it?", mGlob.ProductShortName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                            txtTableName.Focus()
                            Exit Sub
                        End If
                        If Not Me.DropTable(strExportFileName, strTableName) Then
                            txtTableName.Focus()
                            Exit Sub
                        End If
                    End If
                Else

                    If MessageBox.Show("A file with the name " & Quotes(strFileName & "." & strFileType) & " already exists in the given path. Would you like to replace it?", mGlob.ProductShortName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    Else

                        Try
                            Dim fileInfo As FileInfo = New FileInfo(strExportFileName)
                            ' Opening with FileShare.None throws if another process still has the
                            ' file open, and the catch turns that into a message instead of
                            ' letting the export fail later.
                            fileInfo.Open(FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
                        Catch myException As Exception
                            MessageBox.Show("A file with the name " & Quotes(strFileName & "." & strFileType) & " is being used by another process. Close the process and try again.", mGlob.ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End Try

                    End If
                End If
            End If

            Me.Cursor = Cursors.WaitCursor
            ' Setting DialogResult on a modal form ends ShowDialog only after this handler
            ' returns, so IsSingleRow set below is still in place when the caller reads the
            ' settings.
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Cursor = Cursors.Default

            ' The row-data option selects single-row output; the section option, the default when
            ' shown, clears it.
            If rdoRowData.Checked Then
                _exporSettingsInfo.IsSingleRow = True
            Else
                _exporSettingsInfo.IsSingleRow = False
            End If
            Me.Close()

        Catch eException As Exception
            ' Any unexpected error is logged and the form closes with Cancel, so the caller sees
            ' Cancel rather than OK.
            WriteToLog(Err.Number, Err.Description, moduleName, "cmdOk_Click")
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Adds an Allow rule giving the Everyone SID full control. With ContainerInherit,
    ''' ObjectInherit and InheritOnly, the rule applies to subfolders and files below the folder but
    ''' not to the folder itself. The ByRef argument is not changed.
    ''' </summary>
    Sub AddDirectorySecurity(ByRef folderPath As String)

        ' Create a new DirectoryInfo object.
        Dim dInfo As New DirectoryInfo(folderPath)

        ' Get a DirectorySecurity object that represents the 
        ' current security settings.
        Dim dSecurity As DirectorySecurity = dInfo.GetAccessControl()

        ' Add the FileSystemAccessRule to the security settings. 
        dSecurity.AddAccessRule(New FileSystemAccessRule( _
                                New SecurityIdentifier(WellKnownSidType.WorldSid, Nothing), _
                                FileSystemRights.FullControl, _
                                InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, _
                                PropagationFlags.InheritOnly, _
                                AccessControlType.Allow))

        ' Set the new access settings.
        dInfo.SetAccessControl(dSecurity)

    End Sub

    Private Sub cmdBrowse_Click(ByVal EventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles cmdBrowse.Click
        FolderBrowserDialog1.Description = "Select the destination folder to export the data."
        ' The path text changes only when the user confirms a folder.
        If (FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            txtPath.Text = FolderBrowserDialog1.SelectedPath
        End If

        ' Moves focus to OK so Enter confirms after browsing.
        cmdOk.Select()

    End Sub

    Private Sub cmdCancel_Click(ByVal EventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles cmdCancel.Click

        Try
            Me.Close()

        Catch eException As Exception
            WriteToLog(Err.Number.ToString, eException.Message, moduleName, "CmdCancel_Click")

        End Try

    End Sub


    ''' <summary>
    ''' MDB hides the table-name box and restores the stored table name; XLS shows the Excel version
    ''' list and picks its first item, which needs at least one item; any other type hides both and
    ''' clears the table name.
    ''' </summary>
    Private Sub cmbFileType_SelectedIndexChanged(ByVal EventSender As System.Object, ByVal EventArgs As System.EventArgs) Handles cmbFileType.SelectedIndexChanged

        If cmbFileType.Text = "MDB" Then
            lblTableName.Visible = False
            txtTableName.Visible = False
            txtTableName.Text = strTableName
        ElseIf cmbFileType.Text = "XLS" Then
            lblExcelVersion.Visible = True
            cmbExcelVersion.Visible = True
            cmbExcelVersion.Text = cmbExcelVersion.Items(0).ToString
        Else
            lblTableName.Visible = False
            txtTableName.Visible = False
            txtTableName.Text = ""
            lblExcelVersion.Visible = False
            cmbExcelVersion.Visible = False
        End If

        ' SQL locks the path and name boxes and hides the time-stamp option, but OK still
        ' validates them, so they keep their prefilled values.
        If cmbFileType.Text = "SQL" Then
            txtPath.Enabled = False
            cmdBrowse.Enabled = False
            txtFileName.Enabled = False
            chkExporttoTimeStampFolder.Visible = False
        Else
            txtPath.Enabled = True
            cmdBrowse.Enabled = True
            txtFileName.Enabled = True
            chkExporttoTimeStampFolder.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Opens the Access file through Jet OLE DB with late-bound ADO and ADOX, scans the catalog and
    ''' reports whether a table of type "TABLE" has exactly this name. Errors are shown, logged and
    ''' reported as False.
    ''' </summary>
    Private Function TableExists(ByVal strAccessFile As String, ByVal Tablename As String) As Boolean
        Dim bTableFound As Boolean = False
        Dim Cat As Object = Nothing
        Dim Tbl As Object = Nothing
        Dim cnn As Object = Nothing

        Try

            Cat = CreateObject("ADOX.Catalog")
            Tbl = CreateObject("ADOX.Table")
            cnn = CreateObject("ADODB.Connection")

            TableExists = False

            ' An empty path returns the False set just above; the Finally block still runs.
            If Len(strAccessFile) = 0 Then Exit Function

            cnn.Open("Provider=Microsoft.Jet.OLEDB.4.0;" & _
                "Data Source=" & strAccessFile)

            If Not cnn Is Nothing Then
                ' State 1 is ADO's open state, so the catalog is attached only to a live
                ' connection.
                If cnn.state = 1 Then
                    If Not Cat Is Nothing Then
                        Cat.ActiveConnection = cnn
                    End If
                    If Not Tbl Is Nothing Then
                        ' The loop reuses Tbl as its variable and scans the whole catalog without
                        ' stopping at the first match.
                        For Each Tbl In Cat.Tables
                            If Tbl.Type = "TABLE" Then
                                If Tbl.Name = Tablename Then
                                    bTableFound = True
                                End If
                            End If
                        Next
                    End If
                    cnn.close()
                End If

            End If

        Catch myException As Exception
            bTableFound = False
            MessageBox.Show("The following error occurred while examining " & Quotes(strAccessFile) & ": " & vbNewLine & vbNewLine & myException.Message, mGlob.Productname, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            WriteToLog(Err.Number.ToString, "The following error occurred while examining " & Quotes(strAccessFile) & ": " & vbNewLine & vbNewLine & myException.Message, moduleName, "TableExists")
        Finally
            ' Clears the late-bound references and closes the connection if an error left it open.
            If Not Cat Is Nothing Then
                Cat = Nothing
            End If

            If Not cnn Is Nothing Then
                If cnn.state = 1 Then cnn.close()
                cnn = Nothing
            End If

            If Not Tbl Is Nothing Then
                Tbl = Nothing
            End If

        End Try

        TableExists = bTableFound

    End Function

    ''' <summary>
    ''' Returns True only when the DROP TABLE statement runs on an open connection without error;
    ''' failures are shown to the user and give False.
    ''' </summary>
    Private Function DropTable(ByVal strAccessFile As String, ByVal Tablename As String) As Boolean
      
        Dim bDropTbl As Boolean = False
        Dim Cat As Object = Nothing
        Dim cnn As Object = Nothing

        Try

            Cat = CreateObject("ADOX.Table")
            cnn = CreateObject("ADODB.Connection")

            bDropTbl = False

            ' An empty path exits before the function value is assigned, so it returns False.
            If Len(strAccessFile) = 0 Then Exit Function

            cnn.Open("Provider=Microsoft.Jet.OLEDB.4.0;" & _
                "Data Source=" & strAccessFile)

            If Not cnn Is Nothing Then
                If cnn.state = 1 Then
                    ' Closing brackets are doubled inside the bracketed name, e.g. "a]b" becomes
                    ' "[a]]b]", so the name cannot end the identifier early.
                    cnn.execute("Drop table [" & Tablename.Replace("]", "]]") & "]")
                    cnn.close()
                    bDropTbl = True
                End If
            Else
                MessageBox.Show("Unable to open " & Quotes(strAccessFile), mGlob.Productname, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                bDropTbl = False
            End If


        Catch myException As Exception
            MessageBox.Show("The following error occurred while overwriting " & Quotes(Tablename) & ": " & vbNewLine & vbNewLine & myException.Message, mGlob.Productname, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            bDropTbl = False
        Finally
            If Not cnn Is Nothing Then
                If cnn.state = 1 Then cnn.close()
                cnn = Nothing
            End If

            If Not Cat Is Nothing Then
                Cat = Nothing
            End If

        End Try

        DropTable = bDropTbl

    End Function

    ''' <summary>
    ''' Wraps the value in single quotes and doubles any embedded quote, e.g. it's becomes 'it''s'.
    ''' </summary>
    Public Function Quotes(ByVal data As Object) As String
        Dim result As String
        result = Chr(39) & data.ToString.Replace(Chr(39), Chr(39) & Chr(39)) & Chr(39)
        Return result
    End Function
    ''' <summary>
    ''' Prefills the dialog from the settings object and adjusts the form's layout to the options
    ''' those settings enable.
    ''' </summary>
    Public Sub LoadExportDetails(ByVal FileName As String, ByVal ReportName As String)

        Try

            If _exporSettingsInfo.ReportName.ToString() <> "" Then
                strReportName = _exporSettingsInfo.ReportName.ToString
            Else
                strReportName = ""
            End If

            ' The default folder is an "Export" subfolder of the stored directory, unless that
            ' path already ends in "\Export"; e.g. "C:\App" becomes "C:\App\Export".
            If Not (_exporSettingsInfo.ApplicationDirectoryPath).EndsWith("\Export") Then
                strApplicationDirectoryPath = System.IO.Path.Combine(_exporSettingsInfo.ApplicationDirectoryPath, "Export")
            Else
                strApplicationDirectoryPath = _exporSettingsInfo.ApplicationDirectoryPath
            End If

            txtPath.Text = strApplicationDirectoryPath

            If strReportName <> "" Then
                txtFileName.Text = strReportName
            End If

            If Not String.IsNullOrEmpty(_exporSettingsInfo.ExportFormat) Then
                ' A saved format that is not in the list falls back to the first item.
                If cmbFileType.Items.Contains(_exporSettingsInfo.ExportFormat) Then
                    cmbFileType.Text = _exporSettingsInfo.ExportFormat
                Else
                    cmbFileType.Text = cmbFileType.Items(0).ToString
                End If
            Else
                cmbFileType.Text = cmbFileType.Items(0).ToString
            End If

            ' Creates the default folder up front so OK's existence check passes when the user
            ' keeps the suggested path.
            If Not Directory.Exists(txtPath.Text) Then
                Directory.CreateDirectory(txtPath.Text)
            End If

            lblEvalInfo.Visible = False

            ' Evaluation always shows the record limit; NFR and Consulting licenses show it unless
            ' the limit is -1; in the other cases the note is hidden and the form shrinks by its
            ' height plus 5.
            If _exporSettingsInfo.IsEval Then
                txtEvalInfo.Text = "Note: This evaluation version exports only " & _exporSettingsInfo.MaxEvalRecordCount & " records."
            ElseIf _exporSettingsInfo.LicenseType = "NFR License" Or _exporSettingsInfo.LicenseType = "Consulting License" Then
                If _exporSettingsInfo.MaxEvalRecordCount <> -1 Then
                    txtEvalInfo.Text = "Note: This " & _exporSettingsInfo.LicenseType & " version exports only " & _exporSettingsInfo.MaxEvalRecordCount & " records."
                Else
                    txtEvalInfo.Visible = False
                    Me.Height = Me.Height - txtEvalInfo.Height - 5
                End If
            Else
                txtEvalInfo.Visible = False
                Me.Height = Me.Height - txtEvalInfo.Height - 5
            End If

            ' When record format is offered, the section layout is preselected; otherwise the
            ' group is hidden, the form shrinks by its height plus 5, and the controls below are
            ' moved up to close the gap.
            If _exporSettingsInfo.IncludeRecordFormat Then
                grpReportFormat.Visible = True
                rdoRowData.Visible = True
                rdoSection.Visible = True
                rdoSection.Checked = True
            Else
                grpReportFormat.Visible = False
                rdoRowData.Visible = False
                rdoSection.Visible = False
                Me.Height = Me.Height - grpReportFormat.Height - 5

                chkExporttoTimeStampFolder.Location = New System.Drawing.Point(3, 148 - 10)
                grpSep1.Location = New System.Drawing.Point(3, 221 - 67)
                lblEvalInfo.Location = New System.Drawing.Point(8, 164)

            End If

        Catch eException As Exception
            WriteToLog(Err.Number.ToString, eException.Message, moduleName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try

    End Sub

End Class
