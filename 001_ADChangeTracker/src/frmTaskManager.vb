' Lets the user browse stored change-history instances in a tree and permanently delete selected
' ones from the SQL database. On load a shared helper fills the tree. Selecting a node records a
' domain name and an instance name in two fields, and the cleanup path later uses the domain name
' to build table names. Cleanup asks for confirmation, then deletes either the selected leaf or
' every "clock" leaf in its subtree, both from the database and from the tree. Cleanup relies on a
' selection having set the domain field first.
Imports Utils = Pelvera.ADChangeTracker.Common.Utilities
Imports Database = Pelvera.ADChangeTracker.Common.Database
Imports System.Data.SqlClient
Imports ADChangeTracker.Configuration
Public Class frmTaskManager
    Private Const mModuleName As String = "frmTaskManager"
    ''' <summary>
    ''' Set in the AfterSelect handler; cleared to "" for nodes that carry no domain.
    ''' CleanUpHistoryInstance uses it as the prefix of per-domain table names.
    ''' </summary>
    Private sel_domainName As String
    Private sel_instanceName As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub Cancel_Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' The close button dismisses the form with a Cancel result.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' The base call runs first so Load handlers still fire. The image list is assigned before
    ''' nodes are added, so their image keys resolve. A wait cursor shows while the tree fills.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Me.Text = "Change History Manager"
        Me.Cursor = Cursors.WaitCursor
        Me.HistoryTreeView.ImageList = My.Forms.mdiADCTracker.img16by16
        Me.HistoryTreeView.Nodes.Clear()
        CommonFunctions.AddHistoryInstanceToTreeViewEX(Me.HistoryTreeView, 2, False)
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Works out which domain the node belongs to from its image key. "SchFolder" and "domain"
    ''' nodes carry the domain in Tag and the instance in Name. A "clock" node takes both from its
    ''' parent. "nodata" and any other kind clear both fields.
    ''' </summary>
    Private Sub tvwEnterprise_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles HistoryTreeView.AfterSelect
        If e.Node Is Nothing Then
            Exit Sub
        End If

        If Me.HistoryTreeView.SelectedNode.ImageKey = "SchFolder" Then
            sel_domainName = e.Node.Tag
            sel_instanceName = e.Node.Name
        ElseIf Me.HistoryTreeView.SelectedNode.ImageKey = "nodata" Then
            sel_domainName = ""
            sel_instanceName = ""
        Else
            sel_domainName = ""
            sel_instanceName = ""
            If e.Node.ImageKey = "domain" Then
                sel_domainName = e.Node.Tag
                sel_instanceName = e.Node.Name
            ElseIf e.Node.ImageKey = "clock" Then
                sel_domainName = e.Node.Parent.Tag
                sel_instanceName = e.Node.Parent.Name
            End If
        End If
        ' Refreshes the cleanup button after each selection, because the fields and the selected
        ' node kind have just changed.
        EnableOrDisablePurgeButtons()
    End Sub
    ''' <summary>
    ''' Cleanup is enabled only when the tree has nodes and the selected one is not the "nodata"
    ''' placeholder. An empty tree gets a placeholder with image key "nodata", so later calls keep
    ''' the button disabled.
    ''' </summary>
    Private Sub EnableOrDisablePurgeButtons()

        Dim DeleteEnable As Boolean = False
        If Me.HistoryTreeView.Nodes.Count > 0 Then
            If Not Me.HistoryTreeView.SelectedNode Is Nothing Then
                If Me.HistoryTreeView.SelectedNode.ImageKey <> "nodata" Then
                    DeleteEnable = True
                End If
            End If
        Else
            Me.HistoryTreeView.Nodes.Add("hodata", "No history instances available to view", "nodata", "nodata")
        End If
        Me.CleanupButton.Enabled = DeleteEnable

    End Sub


    ''' <summary>
    ''' The warning text depends on whether the node has descendants. The default button is No, so
    ''' pressing Enter does not delete.
    ''' </summary>
    Private Sub cmdcleanup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CleanupButton.Click
        Dim strMessage As String = ""

        If Not Me.HistoryTreeView.SelectedNode Is Nothing Then

            If Me.HistoryTreeView.SelectedNode.GetNodeCount(True) = 0 Then
                strMessage = "This action will permanently delete the selected history instance entry in the associated database."
            Else
                strMessage = "This action will permanently delete the selected history instance entry in the associated database, including its child entries."
            End If
            If MessageBox.Show(strMessage & vbNewLine & vbNewLine & "Are you sure you want to proceed?", "Cleanup", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                Dim selNode As System.Windows.Forms.TreeNode
                selNode = Me.HistoryTreeView.SelectedNode
                If selNode.GetNodeCount(True) = 0 Then
                    ' The double negative means the image key equals "clock". Only clock leaves
                    ' map to a stored instance, and their Text is the generation timestamp.
                    If Not selNode.ImageKey <> "clock" Then
                        CleanUpHistoryInstance(selNode.Text)
                        selNode.Remove()
                    End If
                Else
                    DeleteChildNodes(selNode)
                End If

                ' Removes the selected node, and with it any subtree entries, from the view once
                ' the database work is done.
                selNode.Remove()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Recurses depth-first. Clock leaves are deleted from the database and collected. They are
    ''' removed only after the loop, because removing inside the index loop would shift later
    ''' siblings and skip some. Inner nodes are recursed into but not removed here.
    ''' </summary>
    Private Sub DeleteChildNodes(ByVal treenode As TreeNode)
        Dim SelNodesToBeDeleted As New List(Of Windows.Forms.TreeNode)
        For index As Integer = 0 To treenode.Nodes.Count - 1
            If treenode.Nodes(index).GetNodeCount(True) = 0 Then
                If Not treenode.Nodes(index).ImageKey <> "clock" Then
                    CleanUpHistoryInstance(treenode.Nodes(index).Text)
                    SelNodesToBeDeleted.Add(treenode.Nodes(index))
                End If
            Else
                DeleteChildNodes(treenode.Nodes(index))
            End If
        Next


        For Each selNode As Windows.Forms.TreeNode In SelNodesToBeDeleted
            selNode.Remove()
        Next
        SelNodesToBeDeleted.Clear()

    End Sub
    ''' <summary>
    ''' Reformats the node text with the sortable "s" pattern (yyyy-MM-ddTHH:mm:ss), which drops
    ''' fractions of a second. That is why every delete matches the window from that second up to
    ''' one second later. For example, a stored time of 10:00:05.400 falls between 10:00:05 and
    ''' 10:00:06 and is removed.
    ''' </summary>
    Private Sub CleanUpHistoryInstance(ByVal ReportGeneratedDate As String)
        Try
            ReportGeneratedDate = CDate(ReportGeneratedDate).ToString("s")
            Dim Tablename As String = ""
            Dim strquery As String = ""
            Dim SQLconn As SqlConnection = Nothing
            ' Nothing is deleted when the connection cannot be opened.
            If Database.OpenSQLConnection(Utils.SQLDBName, SQLconn, "", "") = True Then
                '----------------------- Active Directory Directory Services ---------------------------------------------------------

                Tablename = Replace(sel_domainName, "]", "]]") & "-ADCT_TS_D"
                ' A "]" in the domain name is doubled so the bracketed identifier stays valid. The
                ' three per-domain tables are named domain plus a fixed suffix and share the
                ' "[ReportGenerated Date]" column.
                strquery = "DELETE FROM [" & Tablename & "] WHERE [ReportGenerated Date] >=" & Utils.Quotes(ReportGeneratedDate) & " AND [ReportGenerated Date] < " & _
                            "DATEADD(second,1," & Utils.Quotes(ReportGeneratedDate) & ")"
                Database.ExecuteQuery(strquery, SQLconn, "CleanUpHistoryInstance")

                Tablename = Replace(sel_domainName, "]", "]]") & "-ADCT_GPOCH_D"
                strquery = "DELETE FROM [" & Tablename & "] WHERE [ReportGenerated Date] >=" & Utils.Quotes(ReportGeneratedDate) & " AND [ReportGenerated Date] < " & _
                            "DATEADD(second,1," & Utils.Quotes(ReportGeneratedDate) & ")"
                Database.ExecuteQuery(strquery, SQLconn, "CleanUpHistoryInstance")
                strquery = ""
                Tablename = ""
                Tablename = Replace(sel_domainName, "]", "]]") & "-ADCT_LogDumps"
                strquery = "DELETE FROM [" & Tablename & "] WHERE [ReportGenerated Date] >=" & Utils.Quotes(ReportGeneratedDate) & " AND [ReportGenerated Date] < " & _
                            "DATEADD(second,1," & Utils.Quotes(ReportGeneratedDate) & ")"
                Database.ExecuteQuery(strquery, SQLconn, "CleanUpHistoryInstance")
                strquery = ""
                Tablename = ""
                ' The shared ADCT_TS table uses a differently spaced column name. It is filtered
                ' only by time, not by domain.
                Tablename = "ADCT_TS"
                strquery = "DELETE FROM [" & Tablename & "] WHERE [Report Generated Date] >=" & Utils.Quotes(ReportGeneratedDate) & " AND [Report Generated Date] < " & _
                           "DATEADD(second,1," & Utils.Quotes(ReportGeneratedDate) & ")"
                Database.ExecuteQuery(strquery, SQLconn, "CleanUpHistoryInstance")

                Database.CloseSQLCOnnection(SQLconn)
            End If
        Catch ex As Exception
            ' Any failure, including a node text that CDate cannot parse, is only logged. The
            ' caller still removes the node from the tree.
            Utils.WriteToLog(mModuleName, "CleanUpHistoryInstance", ex.Message, 0L, "")
        End Try
    End Sub

End Class
