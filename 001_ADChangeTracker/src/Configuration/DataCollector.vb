Namespace Configuration
    ''' <summary>
    ''' Find in a report grid: FindDataInReport shows FindProgressDialog through a ProgressReporter,
    ''' whose "SearchGrid" callback marks every cell holding the text (case-insensitive) with
    ''' CELL_HIGHLIGHT_BACK_COLOR and selects the first such cell.
    ''' </summary>
    Friend Class DataCollector
        Private _grid As DataGridView
        Private _text As String
        Private _reporter As ProgressReporter

        ''' <summary>
        ''' The grid and text are kept in fields for SearchGrid, which the ProgressReporter calls by
        ''' name while its dialog is shown, so renaming SearchGrid breaks the CallBackProcedureName
        ''' string.
        ''' </summary>
        Public Sub FindDataInReport(ByVal grid As DataGridView, ByVal text As String)
            _grid = grid
            _text = text
            _reporter = New ProgressReporter()
            _reporter.ProgressDialog = New FindProgressDialog()
            _reporter.DataCollectorObject = Me
            _reporter.CallBackProcedureName = "SearchGrid"
            _reporter.DialogCaption = "Find"
            _reporter.ShowDialog()
        End Sub

        Public Sub SearchGrid()
            Dim first As DataGridViewCell = Nothing
            ' The found count only decides whether the not-found message appears; first holds the
            ' first visible match, which becomes the current cell.
            Dim found As Integer = 0
            _reporter.SetReportDescription("Searching for '" & _text & "'...")
            For Each row As DataGridViewRow In _grid.Rows
                For Each cell As DataGridViewCell In row.Cells
                    ' This is a case-insensitive substring test. Empty search text matches every
                    ' cell that has a value, since IndexOf of an empty string returns 0. Cells
                    ' with no value are skipped.
                    If cell.Value IsNot Nothing AndAlso cell.Value.ToString().IndexOf(_text, StringComparison.OrdinalIgnoreCase) >= 0 Then
                        cell.Style.BackColor = SharedDefinitions.CELL_HIGHLIGHT_BACK_COLOR
                        found += 1
                        If first Is Nothing AndAlso cell.Visible Then first = cell
                    End If
                Next
            Next
            If first IsNot Nothing Then _grid.CurrentCell = first
            ' Highlights set above stay on the cells, because nothing here resets earlier
            ' BackColor values.
            _reporter.CloseDialog()
            If found = 0 Then MessageBox.Show("'" & _text & "' was not found.", "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub
    End Class
End Namespace
