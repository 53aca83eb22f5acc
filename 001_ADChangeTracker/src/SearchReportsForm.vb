Imports System.Data.SqlClient
Imports Pelvera.ADChangeTracker.Common
Imports ADChangeTracker.Configuration

''' <summary>
''' Results of a change-history search: the rows of each chosen domain's history table
''' ("&lt;domain&gt;-ADCT_TS_D") that fit SearchSettingsObject, with a details pane
''' (fraEventViewer) for the selected row.
''' </summary>
Friend Class SearchReportsForm
    Inherits System.Windows.Forms.Form

    Public SearchSettingsObject As ReportFilter
    Private WithEvents ResultGrid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
    Private ReadOnly fraEventViewer As New Panel With {.Name = "fraEventViewer", .Dock = DockStyle.Bottom, .Height = 120}
    Private ReadOnly DetailsText As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both}

    Public Sub New()
        Me.Name = "frmSearchReports"
        Me.Text = "Search Change History - Results"
        Me.Size = New Size(800, 500)
        fraEventViewer.Controls.Add(DetailsText)
        Me.Controls.Add(ResultGrid)
        Me.Controls.Add(fraEventViewer)
    End Sub

    Public Sub CollectData()
        Dim result As New DataTable()
        Dim cn As SqlConnection = Nothing
        ' Without criteria, the grid and caption are left untouched.
        If SearchSettingsObject Is Nothing Then Exit Sub
        Me.Cursor = Cursors.WaitCursor
        Try
            ' Each DomainNames entry is 'domain;controller'; for example, 'SALES;DC1' queries the
            ' table 'SALES-ADCT_TS_D'.
            For Each strDomain As String In SearchSettingsObject.DomainNames.Split("|"c)
                Dim domainName As String = strDomain.Split(";"c)(0)
                Dim table As String = domainName & "-ADCT_TS_D"
                ' A domain is skipped silently when its table has no data or its connection fails
                ' to open.
                If Database.HasData(Utilities.SQLDBName, table) AndAlso Database.OpenSQLConnection(Utilities.SQLDBName, cn, "", "") Then
                    Using cmd As New SqlCommand(BuildQuery(table), cn)
                        cmd.Parameters.AddWithValue("@domain", domainName)
                        cmd.Parameters.AddWithValue("@from", SearchSettingsObject.StartDate)
                        ' The upper bound is the day after To and is used with '<', so rows from
                        ' the whole To day are included.
                        cmd.Parameters.AddWithValue("@to", SearchSettingsObject.ToDate.AddDays(1))
                        ' Computed even when ChangeType is 0 (All), where BuildQuery adds no
                        ' condition that uses it. For Modified, a trailing % lets LIKE match any
                        ' Change Type text that starts with that name.
                        cmd.Parameters.AddWithValue("@changeType", CType(SearchSettingsObject.ChangeType, Utilities.ChangeAuditingTypeEnum).ToString & If(SearchSettingsObject.ChangeType = Utilities.ChangeAuditingTypeEnum.Modified, "%", ""))
                        cmd.Parameters.AddWithValue("@class", SearchSettingsObject.ShowOnly)
                        Using da As New SqlDataAdapter(cmd)
                            ' Every domain fills the same table, and the @domain column tells
                            ' their rows apart.
                            da.Fill(result)
                        End Using
                    End Using
                End If
            Next
        Catch ex As Exception
            ' One error stops the remaining domains, but rows already filled are still shown after
            ' the Finally block.
            Utilities.WriteToLog("frmSearchReports", "CollectData", ex.Message, 0, "")
            MessageBox.Show("The following error occurred while searching the change history:" & vbCrLf & ex.Message, "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The connection is closed and the cursor restored whether or not an error occurred.
            Database.CloseSQLCOnnection(cn)
            Me.Cursor = Cursors.Default
        End Try
        ResultGrid.DataSource = result
        Me.Text = "Search Change History - Results (" & result.Rows.Count & " changes)"
    End Sub

    Private Function BuildQuery(ByVal table As String) As String
        ' The table name is bracketed with ']' doubled, so a domain name containing ']' stays one
        ' identifier; the date bounds are half-open.
        Dim sql As String = "SELECT @domain AS [Domain Name],[Object Name],[Object Path],[Object Class],[Change Type],[Property Name],[Old Value],[New Value],[Change made by],[Change made on] FROM [" & table.Replace("]", "]]") & "] WHERE [ReportGenerated Date] >= @from AND [ReportGenerated Date] < @to"
        If SearchSettingsObject.ChangeType > 0 Then sql &= " AND [Change Type] LIKE @changeType"
        If SearchSettingsObject.ShowOnly <> "" Then sql &= " AND [Object Class] = @class"
        ' The field name is bracketed here. An empty result adds no condition.
        Dim filter As String = CommonFunctions.PrepareFilterCondition("[" & SearchSettingsObject.FilterFields & "]", 200, SearchSettingsObject.FilterOperator, SearchSettingsObject.FilterValue)
        If filter <> "" Then sql &= " AND " & filter
        Return sql
    End Function

    Private Sub ResultGrid_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ResultGrid.SelectionChanged
        ' The details pane lists every column as 'Header: value', one per line; with no current
        ' row, the pane is cleared.
        Dim lines As New List(Of String)
        If ResultGrid.CurrentRow IsNot Nothing Then
            For Each cell As DataGridViewCell In ResultGrid.CurrentRow.Cells
                lines.Add(ResultGrid.Columns(cell.ColumnIndex).HeaderText & ": " & Convert.ToString(cell.Value))
            Next
        End If
        DetailsText.Text = String.Join(vbCrLf, lines.ToArray())
    End Sub
End Class
