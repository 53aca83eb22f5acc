Imports ADChangeTracker.Configuration

''' <summary>
''' Results of a Search Events query: the listener's logged events that fit SearchSettingsObject,
''' collected by SearchEventsForm2, with the selected event's description in the fraEventViewer pane.
''' </summary>
Friend Class SearchEventsReportsForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Must be set before Collect, which hands it as is to SearchEventsForm2.
    ''' </summary>
    Public SearchSettingsObject As ReportCriteria
    Private WithEvents ResultGrid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
    Private ReadOnly fraEventViewer As New Panel With {.Name = "fraEventViewer", .Dock = DockStyle.Bottom, .Height = 120}
    Private ReadOnly DetailsText As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both}

    Public Sub New()
        Me.Name = "frmSearchEventsReports"
        Me.Text = "Search Events - Results"
        Me.Size = New Size(800, 500)
        fraEventViewer.Controls.Add(DetailsText)
        ' The Fill grid is added before the bottom panel. Docking lays out the later-added control
        ' first, so the grid takes the space the panel leaves.
        Me.Controls.Add(ResultGrid)
        Me.Controls.Add(fraEventViewer)
    End Sub

    ''' <summary>
    ''' Each call replaces the grid's data with a fresh table, and the row count goes into the
    ''' caption.
    ''' </summary>
    Public Sub Collect()
        Dim result As New DataTable()
        Dim collector As New SearchEventsForm2()
        collector.SearchSettingsObject = SearchSettingsObject
        collector.CollectTable(Me, result, Nothing)
        ResultGrid.DataSource = result
        Me.Text = "Search Events - Results (" & result.Rows.Count & " events)"
    End Sub

    Private Sub ResultGrid_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ResultGrid.SelectionChanged
        ' The pane shows the Description column of the current row. With no row, or no such
        ' column, it is cleared.
        If ResultGrid.CurrentRow IsNot Nothing AndAlso ResultGrid.Columns.Contains("Description") Then
            DetailsText.Text = Convert.ToString(ResultGrid.CurrentRow.Cells("Description").Value)
        Else
            DetailsText.Text = ""
        End If
    End Sub
End Class
