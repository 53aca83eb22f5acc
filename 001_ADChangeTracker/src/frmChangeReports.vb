' Shows recorded directory change history for a domain and lets the user browse, filter, search
' and export it. The tree lists domains and their report runs (clock nodes). Selecting a run
' rebuilds the change-type tabs, and the selected tab drives DisplayHistoryReportInGrid. That
' method loads the grid from a query built by GetSQLQuery, or by GetSqlQueryWithEVData when event
' fields are on. Selecting a grid row looks up the matching event-log entry and shows it in the
' event pane. Tree selection sets m_DomainName, and every query depends on it, so the tree must be
' used before the tabs or grid hold anything meaningful.
Option Explicit On
Imports ADChangeTracker.Configuration
Imports ADChangeTracker.Configuration.CommonFunctions
Imports ADChangeTracker.Configuration.SharedDefinitions
Imports Pelvera.ADChangeTracker.Common.Utilities
Imports Pelvera.ADChangeTracker.Common.Database

Public Class frmChangeReports
    ''' <summary>
    ''' Passed as the source name to WriteToLog by most handlers here.
    ''' </summary>
    Private Const strSource As String = "frmChangeReports"
    ''' <summary>
    ''' Filled from the selected tree node and used as the prefix of every table name queried here,
    ''' for example "Domain1-ADCT_TS_D".
    ''' </summary>
    Private m_DomainName As String
    ''' <summary>
    ''' The selected node's Name, used only in report and e-mail subtitles as "domain(guid)".
    ''' </summary>
    Private m_DomainGuid As String
    ''' <summary>
    ''' Chooses between GetSqlQueryWithEVData (true) and GetSQLQuery (false); toggled by
    ''' ShowEventFieldsButton.
    ''' </summary>
    Private blnSHowEventViewerInformation As Boolean = False

    ''' <summary>
    ''' Builds the report title from the selected node and tab. A domain node with text "Domain1"
    ''' and tab " Only Added" gives "Domain1-Only Added". A clock node uses its parent domain's text
    ''' instead. Any other node, or a missing node or tab, gives an empty string.
    ''' </summary>
    Public ReadOnly Property SelectedTab() As String
        Get
            Dim strTabTitle As String = String.Empty
            If Not ReportTree.SelectedNode Is Nothing And Not tabReportTabs1.SelectedTab Is Nothing Then
                If ReportTree.SelectedNode.ImageKey = "domain" Then
                    Return Trim(ReportTree.SelectedNode.Text) & "-" & Trim(tabReportTabs1.SelectedTab.Text)
                End If
                If ReportTree.SelectedNode.ImageKey = "clock" Then
                    Return Trim(ReportTree.SelectedNode.Parent.Text) & "-" & Trim(tabReportTabs1.SelectedTab.Text)
                End If
            End If
            Return strTabTitle
        End Get
    End Property
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' Nothing can be shown until a node is chosen, so the export, preview and e-mail buttons
        ' start disabled. DisplayHistoryReportInGrid enables them once a query returns rows.
        Me.Cursor = Cursors.WaitCursor
        Me.ReportTree.ImageList = mdiADCTracker.img16by16
        ReportTree.Nodes.Clear()
        TreeViewHeaderLabel.Text = "Change History"
        Me.tabReportTabs1.ImageList = mdiADCTracker.ImageList16x16
        ' Counts this window among the open windows in the shared counter.
        giActiveWindowsCount = CShort(giActiveWindowsCount + 1)
        tabReportTabs1.TabPages.Clear()
        AddHistoryInstanceToTreeViewEX(Me.ReportTree, 1, mdiADCTracker.BlnValue)
        Me.Cursor = Cursors.Default
        Export.Enabled = False
        Preview.Enabled = False
        email.Enabled = False
    End Sub
    Private Sub tvwEnterprise_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ReportTree.AfterSelect
        If Not e.Node Is Nothing Then
            ' Folder, no-data and domain nodes have no report of their own. For them the
            ' description panel is shown and the domain fields are cleared. Only other nodes, such
            ' as run (clock) nodes, get tabs and a grid.
            If (ReportTree.SelectedNode.ImageKey = "SchFolder") OrElse (ReportTree.SelectedNode.ImageKey = "nodata") OrElse _
            (ReportTree.SelectedNode.ImageKey = "domain") Then
                fraEventViewer.Visible = True
                ShowDescriptionPanel(False)
                m_DomainName = ""
                m_DomainGuid = ""
            Else
                ShowDescriptionPanel(True)
                m_DomainName = ""
                m_DomainGuid = ""
                If e.Node.ImageKey = "domain" Then
                    m_DomainName = CStr(e.Node.Tag)
                    m_DomainGuid = e.Node.Name
                ElseIf e.Node.ImageKey = "clock" Then
                    m_DomainName = CStr(e.Node.Parent.Tag)
                    m_DomainGuid = e.Node.Parent.Name
                End If
                ' Adding the first tab may raise SelectedIndexChanged, which reads the domain above.
                AddTabstoTreeView()
                ' When the first tab is already selected, assigning it again raises no
                ' SelectedIndexChanged event. The handler is therefore called directly so the grid
                ' still loads for the new node.
                If tabReportTabs1.TabPages.Count <> 0 Then
                    If tabReportTabs1.SelectedTab Is tabReportTabs1.TabPages(0) Then
                        tabReportTabs1.SelectedTab = tabReportTabs1.TabPages(0)
                        tabReportTabs1_SelectedIndexChanged(tabReportTabs1, New System.EventArgs())
                    Else
                        tabReportTabs1.SelectedTab = tabReportTabs1.TabPages(0)
                    End If
                    Call ShowTipsWindow(mdiADCTracker.blnShowTipsWindow)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' After the modal dialog closes, the My.Forms default instance is set to Nothing, so the next
    ''' access creates a fresh tips form.
    ''' </summary>
    Public Sub ShowTipsWindow(ByVal ShowTips As Boolean)
        If ShowTips Then
            My.Forms.TipsForm.ShowDialog()
            My.Forms.TipsForm = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Resets tabs and grid, then shows either the "no items" description or the grid area. The
    ''' grid is shown only for non-placeholder nodes with pBlnShow true. On Error Resume Next makes
    ''' any failing control call silently skip to the next step.
    ''' </summary>
    Private Sub ShowDescriptionPanel(ByRef pBlnShow As Boolean)
        On Error Resume Next
        tabReportTabs1.SelectedIndex = -1
        tabReportTabs1.TabPages.Clear()
        grdReportData.DataSource = Nothing
        grdReportData.RowCount = 0
        If ReportTree.SelectedNode IsNot Nothing Then
            If (ReportTree.SelectedNode.ImageKey = "SchFolder") OrElse _
            (ReportTree.SelectedNode.ImageKey = "nodata") OrElse _
            (ReportTree.SelectedNode.ImageKey = "domain") Then
                fraDescriptionPanel.Visible = True
                fraDescriptionPanel.BringToFront()
                tabReportTabs1.DrawMode = TabDrawMode.OwnerDrawFixed
                lblDescription.Text = ("There are no items to show in this view." & vbCrLf & _
                "Select a domain and select any of the child objects under the selected domain.")
                lblDescription.Width = grdReportData.Width
                EventDetailsPanel.Enabled = False
                ShowModePanel.Enabled = False
                tabReportTabs1.Visible = False
                grdReportData.Visible = False
                EventInfoBox.Text = ("")
            Else
                tabReportTabs1.Visible = True
                grdReportData.Visible = True
                EventInfoBox.Visible = True
                lblDescription.Text = ("")
                If pBlnShow Then
                    fraDescriptionPanel.Visible = False
                    grdReportData.Visible = True
                    EventDetailsPanel.Enabled = True
                    ShowModePanel.Enabled = True
                    tabReportTabs1.DrawMode = TabDrawMode.Normal
                    Me.Refresh()
                Else
                    fraDescriptionPanel.Visible = True
                    ' Pins the event viewer frame 4 pixels above the bottom of the client area and
                    ' 4 pixels right of the right pane's left edge.
                    fraEventViewer.Top = Me.ClientRectangle.Height - fraEventViewer.Height - 4
                    fraEventViewer.Left = RightPane.Left + 4
                    tabReportTabs1.DrawMode = TabDrawMode.OwnerDrawFixed
                    grdReportData.Visible = False
                    EventDetailsPanel.Enabled = False
                    ShowModePanel.Enabled = False
                    Me.Refresh()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The form's window is locked while the tabs are rebuilt, so the four tabs appear at once
    ''' instead of repainting one by one. Finally always releases the lock with 0, even if adding
    ''' tabs throws, so the window never stays frozen.
    ''' </summary>
    Private Sub AddTabstoTreeView()
        Dim temp As IntPtr
        Try
            temp = tabReportTabs1.FindForm.Handle
            LockWindowUpdate(temp.ToInt32)
            With tabReportTabs1
                ' Clearing first stops repeated node selections from stacking duplicate tabs. The
                ' "all" key matches no enum name, so the query builders add no change-type filter
                ' for it.
                .TabPages.Clear()
                ' Tab names act as keys that GetSQLQuery compares, case-insensitively, against the
                ' enum names. The last argument is an image index into ImageList16x16.
                .TabPages.Add("all", Space(1) & "Show All Changes")
                .TabPages.Add(ChangeAuditingTypeEnum.Added.ToString, Space(1) & "Only Added", 0)
                .TabPages.Add(ChangeAuditingTypeEnum.Modified.ToString, Space(1) & "Only Modified", 1)
                .TabPages.Add(ChangeAuditingTypeEnum.Deleted.ToString, Space(1) & "Only Deleted", 2)
            End With
        Catch ex As Exception
            WriteToLog(strSource, "AddTabsToTreeView", ex.Message, 0, "")
        Finally
            LockWindowUpdate(0)
        End Try
    End Sub
    Private Sub tabReportTabs1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabReportTabs1.SelectedIndexChanged
        If Not Me.tabReportTabs1.SelectedTab Is Nothing Then
            Call DisplayHistoryReportInGrid(Me.ReportTree.SelectedNode, tabReportTabs1.SelectedTab)
        End If
    End Sub
    ''' <summary>
    ''' Runs the query for the current node and tab, logs the SQL text, and fills grdReportData
    ''' through FillDGridEx. The toolbar buttons, including Refresh, are enabled only when at least
    ''' one row came back. Errors are logged and leave the grid as FillDGridEx left it.
    ''' </summary>
    Private Sub DisplayHistoryReportInGrid(ByRef pNode As TreeNode, ByRef pTabPage As TabPage)
        Dim strReportDate As String
        Dim strTab As String
        Dim strGridDataFilter As String
        Dim strSQLFinal As String
        Try
            strTab = ("")
            strGridDataFilter = ""
            strSQLFinal = ("")
            strReportDate = ""
            Me.Cursor = Cursors.WaitCursor
            If blnSHowEventViewerInformation Then
                strSQLFinal = GetSqlQueryWithEVData(pNode, pTabPage)
            Else
                strSQLFinal = GetSQLQuery(pNode, pTabPage)
            End If
            WriteToLog(strSource, "COllectData", strSQLFinal, 0, "")
            FillDGridEx(Me.grdReportData, strSQLFinal, SQLDBName, Me)
            If grdReportData.Rows.Count >= 1 Then
                Me.Export.Enabled = True
                Me.Preview.Enabled = True
                Me.email.Enabled = True
                Me.Refreshdata.Enabled = True
            Else
                Me.Export.Enabled = False
                Me.Preview.Enabled = False
                Me.email.Enabled = False
                Me.Refreshdata.Enabled = False
            End If
            grdReportData.Focus()
            Me.Cursor = System.Windows.Forms.Cursors.Default
        Catch ex As Exception
            WriteToLog(strSource, "DisplayHistoryReportInGrid", ex.Message, 0, "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds a plain SELECT on the domain's change table. With GPO mode on, the table is
    ''' "-ADCT_GPOCH_D" and includes a Category column; otherwise it is "-ADCT_TS_D" and includes
    ''' Object Class. Both column lists have nine columns and share positions 0, 1, 4, 7 and 8,
    ''' which grdReportData_SelectionChanged reads by index. It returns an empty string for a null
    ''' node or on any exception.
    ''' </summary>
    Private Function GetSQLQuery(ByRef pNode As TreeNode, ByRef pTabPage As TabPage) As String
        Dim strSQLQuery As String
        Dim strSQLQueryPart1 As String
        Dim strGuidTable As String
        Dim strReportDate As String
        Dim strTab As String
        Try
            strSQLQuery = ("")
            strGuidTable = ("")
            strReportDate = ("")
            strTab = ("")
            strSQLQueryPart1 = ("")
            If Not pNode Is Nothing Then
                If GpoOnlyOption.Checked Then
                    strGuidTable = m_DomainName & "-ADCT_GPOCH_D"
                    strSQLQueryPart1 = "SELECT [Object Name],[Object Path],[Change Type],[Category], [Property Name],[Old Value],[New Value],[Change made by],[Change made on]"
                Else
                    strGuidTable = m_DomainName & "-ADCT_TS_D"
                    strSQLQueryPart1 = "SELECT [Object Name],[Object Path],[Object Class],[Change Type],[Property Name],[Old Value],[New Value],[Change made by],[Change made on]"
                End If
                If pNode.ImageKey = "domain" Then
                    ' no Filter Required
                ElseIf pNode.ImageKey = "clock" Then
                    ' A clock node's text is its run timestamp; rows from that timestamp up to one
                    ' second later belong to the run. The shown text goes to SQL culture-neutrally.
                    Dim strRunTime As String = Quotes(CDate(pNode.Text).ToString("s"))
                    strReportDate = "WHERE [ReportGenerated Date] >=" & strRunTime & " AND [ReportGenerated Date] < DATEADD(second,1," & strRunTime & ")"
                End If
                If Not tabReportTabs1.SelectedTab Is Nothing Then
                    Dim strTabSQL As String = ""
                    strTab = tabReportTabs1.SelectedTab.Name
                    ' Tab names are compared case-insensitively with the invariant culture. Added
                    ' and Deleted match exactly, while Modified uses LIKE 'Modified%' so any
                    ' change type starting with Modified is included.
                    If (String.Compare(strTab, ChangeAuditingTypeEnum.Added.ToString, True, System.Globalization.CultureInfo.InvariantCulture) = 0) Then
                        strTabSQL = "[Change Type] = " & Quotes(ChangeAuditingTypeEnum.Added.ToString)
                    ElseIf (String.Compare(strTab, ChangeAuditingTypeEnum.Modified.ToString, True, System.Globalization.CultureInfo.InvariantCulture) = 0) Then
                        strTabSQL = "[Change Type] LIKE " & Quotes(ChangeAuditingTypeEnum.Modified.ToString & "%")
                    ElseIf (String.Compare(strTab, ChangeAuditingTypeEnum.Deleted.ToString, True, System.Globalization.CultureInfo.InvariantCulture) = 0) Then
                        strTabSQL = "[Change Type] = " & Quotes(ChangeAuditingTypeEnum.Deleted.ToString)
                    End If
                    ' The tab filter opens the WHERE clause when there is no run-time filter, and
                    ' is joined with AND when there is one. So a run node on the Deleted tab gives
                    ' "WHERE [ReportGenerated Date] >= … AND [ReportGenerated Date] < DATEADD(…)
                    ' AND [Change Type] = <quoted Deleted>".
                    If Not String.IsNullOrEmpty(strTabSQL) Then
                        If String.IsNullOrEmpty(strReportDate) Then
                            strReportDate = " WHERE " & strTabSQL
                        Else
                            strReportDate += " AND " & strTabSQL
                        End If
                    End If
                End If
                strSQLQuery = strSQLQueryPart1 & " FROM [" & strGuidTable & "] " & strReportDate
            End If
            GetSQLQuery = strSQLQuery
        Catch ex As Exception
            WriteToLog(strSource, "GetSQLQuery", ex.Message, 0, "")
            GetSQLQuery = ("")
        End Try
    End Function
    ''' <summary>
    ''' One handler serves all four toolbar buttons and dispatches on the item's Name.
    ''' </summary>
    Private Sub tbrReport_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles email.Click, Refreshdata.Click, Preview.Click, Export.Click
        Dim tempButton As ToolStripItem = CType(sender, ToolStripItem)
        Dim strSQLStatement As String = String.Empty
        Dim strGridData As String = String.Empty
        Dim strGridFilter As String = String.Empty
        Dim clsRCEx As New ChangeReportsForm
        Select Case tempButton.Name
            Case "Refreshdata"
                ' Refresh first lets ChangeReportsForm collect missing data for the current
                ' domain, then re-runs the current node and tab query so the grid shows the
                ' result.
                clsRCEx.collectmissingData(Me, grdReportData, m_DomainName)
                Me.DisplayHistoryReportInGrid(ReportTree.SelectedNode, tabReportTabs1.SelectedTab)
            Case "Export", "Preview", "email"
                ExportOrPrintCurrentReport(tempButton.Name)
            Case "customize"

        End Select
        clsRCEx = Nothing
    End Sub
    ''' <summary>
    ''' Copies the grid's rows into a DataTable, then previews, exports or e-mails it, matching
    ''' strAction case-insensitively. The title comes from SelectedTab and the subtitle is
    ''' "domain(guid)". When the copy fails, nothing is shown and only a log entry is written.
    ''' </summary>
    Public Sub ExportOrPrintCurrentReport(ByVal strAction As String)
        Dim ExportDataTable As DataTable = Nothing
        Me.Refresh()
        Dim IsSuccess As Boolean = LoadDataFromGridToDataTable(grdReportData, ExportDataTable)
        If IsSuccess Then
            'if Data Set Has rows then Print or preview the report
            If Not ExportDataTable Is Nothing Then
                If (String.Compare(strAction, "Preview", True) = 0) Then
                    ShowReportViewerByDataTable(ExportDataTable, SharedDefinitions.ReportViewAction.ShowReportViewWindow, Me.SelectedTab, m_DomainName & "(" & m_DomainGuid & ")", "")
                ElseIf (String.Compare(strAction, "Export", True) = 0) Then
                    ShowReportViewerByDataTable(ExportDataTable, SharedDefinitions.ReportViewAction.ShowExportDialog, Me.SelectedTab, m_DomainName & "(" & m_DomainGuid & ")", "")
                ElseIf (String.Compare(strAction, "email", True) = 0) Then
                    ShowEmailDialog(Me.SelectedTab, m_DomainName & "(" & m_DomainGuid & ")", ExportDataTable, True)
                End If
            End If
        Else
            WriteToLog("frmQuickReports", "tbrReport_ButtonClick", "Unable to Export/Print/E-mail. DataSet is Empty for RVM", 0, "")
        End If
    End Sub
    Private Sub txtFind_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles FindValueBox.KeyPress
        Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))
        ' Pressing Enter in the find box runs the same search as the Find button.
        If KeyAscii = 13 Then ToggleSearch_Click(FindDataButton, New System.EventArgs())
        eventArgs.KeyChar = Chr(KeyAscii)
        If (KeyAscii = 0) Then eventArgs.Handled = True
    End Sub
    ''' <summary>
    ''' Resets every cell's background first, so earlier search highlights are cleared even when the
    ''' find text is blank. The search itself runs only for non-blank text on a grid with rows.
    ''' </summary>
    Private Sub ToggleSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FindDataButton.Click
        Dim clsGridSearch As DataCollector
        With grdReportData
            .DefaultCellStyle.BackColor = CELL_DEFAULT_BACK_COLOR
            ClearGridDefaultBackColor(grdReportData, CELL_DEFAULT_BACK_COLOR)

            If FindValueBox.Text.Trim.Length = 0 Then Exit Sub
            If (.RowCount >= 1) Then
                Dim strToFind As String = FindValueBox.Text.Trim
                clsGridSearch = New DataCollector
                clsGridSearch.FindDataInReport(grdReportData, strToFind)
                clsGridSearch = Nothing
            End If
        End With
    End Sub
    ''' <summary>
    ''' Sets each cell's back colour one by one, so the cost grows with rows times columns.
    ''' DefaultColor must hold a Color, or the CType cast throws.
    ''' </summary>
    Public Sub ClearGridDefaultBackColor(ByRef SourceGrid As System.Windows.Forms.DataGridView, ByVal DefaultColor As Object)
        For lRow As Integer = 0 To SourceGrid.RowCount - 1
            For lCol As Integer = 0 To SourceGrid.ColumnCount - 1
                SourceGrid.Rows(lRow).Cells(lCol).Style.BackColor = CType(DefaultColor, System.Drawing.Color)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Reads the first selected row by column position, so the indexes must follow the query column
    ''' order. Index 1 is Object Path, 4 Property Name, 7 Change made by and 8 Change made on. In
    ''' the AdOnly (TS) layout, index 2 is Object Class and index 3 is Change Type. ObjectName
    ''' therefore carries the change type, which LoadEventLogsinGUI compares with "Added". The event
    ''' columns added by GetSqlQueryWithEVData come after index 8, so these positions still hold.
    ''' </summary>
    Private Sub grdReportData_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdReportData.SelectionChanged
        Dim p_BlnShowGpoCollection As Boolean
        Dim PropertyName As String = ""
        Dim ObjectName As String
        Dim strUserName As String
        Dim ObjectClass As String
        Dim ObjectPath As String = ""
        Dim strChangeTime As String = ""
        ObjectClass = ""
        strUserName = ""
        ObjectName = String.Empty
        With Me.grdReportData
            If (.SelectedRows.Count > 0) Then
                ObjectPath = .SelectedRows(0).Cells(1).Value.ToString
                If AdOnlyOption.Checked Then
                    p_BlnShowGpoCollection = True
                    ObjectClass = .SelectedRows(0).Cells(2).Value.ToString
                    ObjectName = .SelectedRows(0).Cells(3).Value.ToString
                    PropertyName = .SelectedRows(0).Cells(4).Value.ToString
                    strChangeTime = GetChangeTimeText(.SelectedRows(0).Cells(8).Value)
                    strUserName = .SelectedRows(0).Cells(7).Value.ToString
                Else
                    p_BlnShowGpoCollection = False
                    ObjectClass = ("")
                    PropertyName = .SelectedRows(0).Cells(4).Value.ToString
                    strChangeTime = GetChangeTimeText(.SelectedRows(0).Cells(8).Value)
                    strUserName = .SelectedRows(0).Cells(7).Value.ToString
                End If
                ClearEVControls()
                LoadEventLogsinGUI(ObjectPath, ObjectClass, ObjectName, PropertyName, strChangeTime, strUserName, p_BlnShowGpoCollection)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Looks up event-log rows in "&lt;domain&gt;-ADCT_LogDumps" whose Change made on falls in the
    ''' same second as the selected change. It shows only the first match. All values go in as
    ''' parameters, and a null argument is sent as an empty string.
    ''' </summary>
    Private Sub LoadEventLogsinGUI(ByVal pObjPath As String, ByVal pObjCls As String, ByVal pObjName As String, ByVal pPropertyName As String, ByVal pChangeMadeOn As String, ByVal pChangeMadeBy As String, ByVal pBlnShowGpoCollection As Boolean)
        Dim drReader As System.Data.SqlClient.SqlDataReader
        Dim sqlcnxn As SqlClient.SqlConnection
        Dim strEVTableN As String
        Dim strEVSQL As String
        Dim f As Font
        Dim strLogToShow As String
        Const scMethodName As String = "LoadEventLogsinGUI"
        Try
            sqlcnxn = Nothing
            strEVTableN = ""
            strEVSQL = ""
            If OpenSQLConnection(SQLDBName, sqlcnxn, scMethodName, "") = True Then
                strEVTableN = m_DomainName & "-ADCT_LogDumps"
                If pBlnShowGpoCollection = True Then
                    ' In AdOnly mode the match also needs the object type to equal the object
                    ' class. For non-Added changes the property name must match, or the event's
                    ' property must be "Name". Added rows skip the property test because their
                    ' events carry no specific property.
                    strEVSQL = "SELECT * FROM [" & strEVTableN & "] WHERE " & _
                    " [Object Path]=@ObjectPath" & _
                    " AND [Object Type]=@ObjectType" & _
                    IIf(String.Equals(pObjName, ChangeAuditingTypeEnum.Added.ToString, StringComparison.InvariantCultureIgnoreCase), String.Empty, " AND ([Property Name]=@PropertyName OR [Property Name]='Name')") & _
                    " AND [Change made by]=@ChangeMadeBy" & _
                    " AND ([Change made on]>=@ChangeMadeOn" & _
                    " AND [Change made on]<DATEADD(second,1,@ChangeMadeOn" & _
                    "))"
                Else
                    strEVSQL = "SELECT * FROM [" & strEVTableN & _
                            "] WHERE  [Object Path]=@ObjectPath" & _
                            " AND [Change made by]=@ChangeMadeBy" & _
                            " AND ([Change made on]>=@ChangeMadeOn" & _
                            " AND [Change made on]<DATEADD(second,1,@ChangeMadeOn" & _
                            "))"
                End If
                Dim evCommand As New SqlClient.SqlCommand(strEVSQL, sqlcnxn)
                evCommand.Parameters.AddWithValue("@ObjectPath", If(pObjPath, String.Empty))
                evCommand.Parameters.AddWithValue("@ObjectType", If(pObjCls, String.Empty))
                evCommand.Parameters.AddWithValue("@PropertyName", If(pPropertyName, String.Empty))
                evCommand.Parameters.AddWithValue("@ChangeMadeBy", If(pChangeMadeBy, String.Empty))
                evCommand.Parameters.AddWithValue("@ChangeMadeOn", If(pChangeMadeOn, String.Empty))
                ' A failing query is only logged. It then counts as no rows, so the pane shows "No
                ' data available" instead of raising an error.
                Try
                    drReader = evCommand.ExecuteReader()
                Catch sqlEx As SqlClient.SqlException
                    WriteToLog(strSource, scMethodName, sqlEx.Message, 0, "")
                    drReader = Nothing
                End Try
                If Not drReader Is Nothing AndAlso drReader.HasRows Then
                    EventDetailsPanel.Enabled = True
                    ' Exit Do at the end means only the first returned row fills the text boxes
                    ' and the summary text.
                    Do While drReader.Read
                        DateTimeBox.Text = drReader("Change made on").ToString
                        SourceBox.Text = drReader("Source").ToString
                        CategoryBox.Text = drReader("Category").ToString
                        TypeBox.Text = drReader("Type").ToString
                        EventIdBox.Text = drReader("Event ID").ToString
                        UserBox.Text = drReader("User").ToString
                        ComputerBox.Text = drReader("Computer").ToString
                        DescriptionBox.Text = drReader("Description").ToString
                        strLogToShow = ""
                        strLogToShow += vbCrLf
                        strLogToShow += "Date & Time: " & drReader("Change made on").ToString & vbCrLf & vbCrLf
                        strLogToShow += "Source: " & drReader("Source").ToString & vbCrLf & vbCrLf
                        strLogToShow += "Category: " & drReader("Category").ToString & vbCrLf & vbCrLf
                        strLogToShow += "Event ID: " & drReader("Event ID").ToString & vbCrLf & vbCrLf
                        strLogToShow += "Type: " & drReader("Type").ToString & vbCrLf & vbCrLf
                        strLogToShow += "User: " & drReader("User").ToString & vbCrLf & vbCrLf
                        strLogToShow += "Computer: " & drReader("Computer").ToString & vbCrLf & vbCrLf
                        strLogToShow += "Description: " & drReader("Description").ToString
                        EventInfoBox.Text = ""
                        EventInfoBox.Text = strLogToShow
                        ' The selection is moved to each label with Find, and the bold font is
                        ' assigned to it.
                        f = New Font(EventInfoBox.Font, FontStyle.Bold)
                        EventInfoBox.SelectionStart = EventInfoBox.Find("Date & Time: ")
                        EventInfoBox.SelectionFont = f
                        EventInfoBox.SelectionStart = EventInfoBox.Find("Source: ")
                        EventInfoBox.SelectionFont = f
                        EventInfoBox.SelectionStart = EventInfoBox.Find("Category: ")
                        EventInfoBox.SelectionFont = f
                        EventInfoBox.SelectionStart = EventInfoBox.Find("Type: ")
                        EventInfoBox.SelectionFont = f
                        EventInfoBox.SelectionStart = EventInfoBox.Find("Event ID: ")
                        EventInfoBox.SelectionFont = f
                        EventInfoBox.SelectionStart = EventInfoBox.Find("User: ")
                        EventInfoBox.SelectionFont = f
                        EventInfoBox.SelectionStart = EventInfoBox.Find("Computer: ")
                        EventInfoBox.SelectionFont = f
                        EventInfoBox.SelectionStart = EventInfoBox.Find("Description: ")
                        EventInfoBox.SelectionFont = f
                        Exit Do
                    Loop
                    drReader.Close()
                    drReader = Nothing
                Else
                    EventInfoBox.Text = ""
                    EventInfoBox.Text = "No data available"
                End If
                CloseSQLCOnnection(sqlcnxn)
            End If
        Catch ex As Exception
            WriteToLog(strSource, scMethodName, ex.Message, 0, "")
        End Try
    End Sub
    ''' <summary>
    ''' A DateTime is cut to whole seconds in the "s" pattern yyyy-MM-ddTHH:mm:ss. A change at
    ''' 10:15:30.750 becomes …T10:15:30, and the queries' window of &gt;= that value and &lt;
    ''' DATEADD(second,1,…) then covers 10:15:30.000 to 10:15:30.999. Other values pass through
    ''' ToString, so a DBNull gives an empty string.
    ''' </summary>
    Friend Shared Function GetChangeTimeText(ByVal pValue As Object) As String
        ' A date value is written in a culture-neutral form, to the second, so SQL Server reads
        ' it the same way under any date settings.
        If TypeOf pValue Is DateTime Then
            Return CType(pValue, DateTime).ToString("s")
        End If
        Return pValue.ToString
    End Function
    Private Sub ClearEVControls()
        ' Errors while blanking the event fields are ignored, so a failure on one box does not
        ' stop the rest from clearing.
        On Error Resume Next
        DateTimeBox.Text = ("")
        SourceBox.Text = ("")
        CategoryBox.Text = ("")
        TypeBox.Text = ("")
        EventIdBox.Text = ("")
        UserBox.Text = ("")
        ComputerBox.Text = ("")
        DescriptionBox.Text = ("")
    End Sub
    ''' <summary>
    ''' The fixed size is set after InitializeComponent, so it overrides the size set by the
    ''' designer.
    ''' </summary>
    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.Size = New System.Drawing.Size(963, 488)
    End Sub
    ''' <summary>
    ''' Hiding the event pane also unchecks the main window's menu item, so the menu and the pane
    ''' stay in step.
    ''' </summary>
    Private Sub EventViewerBanner_ItemClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseEventViewerButton.Click
        fraEventViewer.Visible = False
        mdiADCTracker.EventViewerPaneMenuItem.Checked = False
    End Sub
    ''' <summary>
    ''' Rebuilds the tree for the chosen mode: true for AdOnly, false for GpoOnly. If neither option
    ''' is checked, the tree is left empty.
    ''' </summary>
    Private Sub SelectShowModeOptionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RefreshTreeButton.Click
        Me.Cursor = Cursors.WaitCursor
        ReportTree.Nodes.Clear()
        If Me.AdOnlyOption.Checked Then
            AddHistoryInstanceToTreeViewEX(Me.ReportTree, 1, True)
        ElseIf Me.GpoOnlyOption.Checked Then
            AddHistoryInstanceToTreeViewEX(Me.ReportTree, 1, False)
        End If
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Uses the same run-time and change-type filters as GetSQLQuery, with table alias A. It then
    ''' LEFT OUTER JOINs the log-dump table as B, so changes with no matching event still appear
    ''' with empty event columns. The seven event columns come after the nine change columns.
    ''' </summary>
    Private Function GetSqlQueryWithEVData(ByRef pNode As TreeNode, ByRef pTabPage As TabPage) As String
        Dim strSQLQuery As String
        Dim strSQLQueryPart1 As String
        Dim strGuidTable As String
        Dim strReportDate As String
        Dim strTab As String
        Try
            strSQLQuery = ("")
            strGuidTable = ("")
            strReportDate = ("")
            strTab = ("")
            strSQLQueryPart1 = ("")
            If Not pNode Is Nothing Then
                If GpoOnlyOption.Checked Then
                    strGuidTable = m_DomainName & "-ADCT_GPOCH_D"
                    strSQLQueryPart1 = "SELECT A.[Object Name],A.[Object Path],A.[Change Type],A.[Category], A.[Property Name],A.[Old Value],A.[New Value],A.[Change made by],A.[Change made on]"
                Else
                    strGuidTable = m_DomainName & "-ADCT_TS_D"
                    strSQLQueryPart1 = "SELECT A.[Object Name],A.[Object Path],A.[Object Class],A.[Change Type],A.[Property Name],A.[Old Value],A.[New Value],A.[Change made by],A.[Change made on]"
                End If
                If pNode.ImageKey = "domain" Then
                    ' no Filter Required
                ElseIf pNode.ImageKey = "clock" Then
                    Dim strRunTime As String = Quotes(CDate(pNode.Text).ToString("s"))
                    strReportDate = "WHERE A.[ReportGenerated Date] >=" & strRunTime & " AND A.[ReportGenerated Date] < DATEADD(second,1," & strRunTime & ")"
                End If
                If Not tabReportTabs1.SelectedTab Is Nothing Then
                    Dim strTabSQL As String = ""
                    strTab = tabReportTabs1.SelectedTab.Name
                    If (String.Compare(strTab, ChangeAuditingTypeEnum.Added.ToString, True, System.Globalization.CultureInfo.InvariantCulture) = 0) Then
                        strTabSQL = "A.[Change Type] = " & Quotes(ChangeAuditingTypeEnum.Added.ToString)
                    ElseIf (String.Compare(strTab, ChangeAuditingTypeEnum.Modified.ToString, True, System.Globalization.CultureInfo.InvariantCulture) = 0) Then
                        strTabSQL = "A.[Change Type] LIKE " & Quotes(ChangeAuditingTypeEnum.Modified.ToString & "%")
                    ElseIf (String.Compare(strTab, ChangeAuditingTypeEnum.Deleted.ToString, True, System.Globalization.CultureInfo.InvariantCulture) = 0) Then
                        strTabSQL = "A.[Change Type] = " & Quotes(ChangeAuditingTypeEnum.Deleted.ToString)
                    End If
                    If Not String.IsNullOrEmpty(strTabSQL) Then
                        If String.IsNullOrEmpty(strReportDate) Then
                            strReportDate = " WHERE " & strTabSQL
                        Else
                            strReportDate += " AND " & strTabSQL
                        End If
                    End If
                End If
                Dim strEvSQL As String = ""
                Dim CtsNames As String
                Dim ctsGuid As String
                Dim strLSum As String
                CtsNames = m_DomainName & "-ADCT_LogDumps"
                strLSum = "B.[Source],B.[Category],B.[Type],B.[Event ID],B.[User],B.[Computer],B.[Description]"
                ctsGuid = ""
                If GpoOnlyOption.Checked Then
                    strGuidTable = m_DomainName & "-ADCT_GPOCH_D"
                    strEvSQL = "A.[Object Name],A.[Object Path],A.[Change Type],A.[Category], A.[Property Name],A.[Old Value],A.[New Value],A.[Change made by],A.[Change made on]"
                    ' For GPO changes, an event matches on object path and on a Change made on
                    ' within the same second as the change.
                    strSQLQuery = "SELECT " & strEvSQL & "," & strLSum & " FROM " & _
                    "[" & strGuidTable & "] A LEFT OUTER JOIN [" & CtsNames & "] B ON " & _
                    " B.[Object Path] = A.[Object Path] AND (B.[Change made on]>=A.[Change made on]" & _
                    " AND B.[Change made on]<DATEADD(second,1,A.[Change made on]))" & strReportDate
                Else
                    strGuidTable = m_DomainName & "-ADCT_TS_D"
                    strEvSQL = "A.[Object Name],A.[Object Path],A.[Object Class],A.[Change Type],A.[Property Name],A.[Old Value],A.[New Value],A.[Change made by],A.[Change made on]"

                    ' For TS changes, the join also needs B's object type to equal A's class. A
                    ' Modified row must share B's property name, while any other row needs an
                    ' empty property name. Alternatively, a Name event may pair with a change to a
                    ' property starting with "Distinguished" or "Object Path". DISTINCT removes
                    ' identical rows produced when several events match.
                    strSQLQuery = "SELECT DISTINCT " & strEvSQL & "," & strLSum & " FROM [" & strGuidTable & "] A LEFT OUTER JOIN [" & CtsNames & "] B ON B.[Object Path] = A.[Object Path] AND B.[Object Type]= A.[Object Class] AND (B.[Change made on]>=A.[Change made on] AND B.[Change made on]<DATEADD(second,1,A.[Change made on])) AND ((A.[Property Name] = CASE WHEN A.[Change Type] Like 'Modified%' THEN B.[Property Name] Else '' END)  or (B.[Property Name]='Name' AND (A.[Property Name] like 'Distinguished%' or A.[Property Name] like 'Object Path%')))" & strReportDate
                End If
            End If
            GetSqlQueryWithEVData = strSQLQuery
        Catch ex As Exception
            WriteToLog(strSource, "GetSQLQueryWithEVData", ex.Message, 0, "")
            GetSqlQueryWithEVData = ("")
        End Try
    End Function

    ''' <summary>
    ''' Switches the query builder, updates the button's text and colour, and reloads the grid for
    ''' the current tab so the event columns appear or vanish at once.
    ''' </summary>
    Private Sub ShowEVFieldsButton_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowEventFieldsButton.CheckedChanged
        If Me.ShowEventFieldsButton.Checked Then
            Me.blnSHowEventViewerInformation = True
            Me.ShowEventFieldsButton.Text = "Hide Event Viewer fields"
            Me.ShowEventFieldsButton.Font = New System.Drawing.Font(Me.ShowEventFieldsButton.Font, FontStyle.Bold)
            Me.ShowEventFieldsButton.ForeColor = Color.Black
        Else
            Me.blnSHowEventViewerInformation = False
            Me.ShowEventFieldsButton.Text = "Show Event Viewer fields"
            Me.ShowEventFieldsButton.Font = New System.Drawing.Font(Me.ShowEventFieldsButton.Font, FontStyle.Bold)
            Me.ShowEventFieldsButton.ForeColor = Color.Maroon
        End If
        If Not Me.tabReportTabs1.SelectedTab Is Nothing Then
            DisplayHistoryReportInGrid(Me.ReportTree.SelectedNode, tabReportTabs1.SelectedTab)
        End If
    End Sub
End Class
