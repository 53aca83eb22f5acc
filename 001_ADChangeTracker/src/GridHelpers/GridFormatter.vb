' Prepares WinForms DataGridView controls for read-only display and paints grouped cells so that
' runs of equal values look merged. GetDataGridEnhanced resets the grid through DivUp, which drops
' its data source and columns, and then applies mode-specific sizing, so data must be bound
' afterwards. MergeSelectedRow is called for each cell from a CellPainting handler and compares
' neighbouring rows to choose which borders and text to draw.
Imports ADChangeTracker
Imports Pelvera.ADChangeTracker.Common
Imports ADChangeTracker.Configuration

Namespace Global.GridHelpers
Friend Class GridFormatter

    ''' <summary>
    ''' A Nothing grid is ignored, and a mode that matches no case leaves the grid without a reset.
    ''' </summary>
    Public Shared Sub GetDataGridEnhanced(ByRef GridView As DataGridView, ByVal EnhanceMentType As SharedDefinitions.ColumnSizeMode)

        If GridView Is Nothing Then
            Exit Sub

        End If
        Select Case EnhanceMentType
            Case SharedDefinitions.ColumnSizeMode.DefaultEnhance
                DivUp(GridView)
                GridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                GridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            ' Only the reset runs here, so the grid keeps its current AutoSizeColumnsMode rather
            ' than Fill.
            Case SharedDefinitions.ColumnSizeMode.DefaultEnhanceWithScrollBars
                DivUp(GridView)
            Case SharedDefinitions.ColumnSizeMode.ColumnSizeToBeDefined
                DivUp(GridView)
                GridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                ' Overrides the wrapping that DivUp turns on, keeping each cell to one line.
                GridView.DefaultCellStyle.WrapMode = DataGridViewTriState.False
        End Select
    End Sub

    ''' <summary>
    ''' Leaves the grid with no source and no columns, read-only, with single full-row selection and
    ''' wrapped text, and filling its parent.
    ''' </summary>
    Private Shared Sub DivUp(ByRef TargetGrid As DataGridView)
        With TargetGrid
            .DataSource = Nothing
            .Columns.Clear()
            .ColumnCount = 0
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeColumns = True
            .AllowUserToResizeRows = False
            .MultiSelect = False
            .ReadOnly = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCells
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            .Dock = DockStyle.Fill
            .RowHeadersVisible = False
        End With
    End Sub

    ''' <summary>
    ''' Handles only column ColumnIndex outside the header row. Example with values A, A, B and no
    ''' columns to the left: row 0 draws A without a bottom line, row 1 draws no text but a bottom
    ''' line, and row 2 draws B.
    ''' </summary>
    Public Shared Sub MergeSelectedRow(ByVal DGridView As DataGridView, ByVal ColumnIndex As Integer, ByVal e As DataGridViewCellPaintingEventArgs)
        ' Any runtime error, such as ToString on a Nothing cell value, skips to the next
        ' statement.
        On Error Resume Next
        If e.ColumnIndex = ColumnIndex AndAlso e.RowIndex <> -1 Then
            Using GridBorderBrush As Brush = New SolidBrush(DGridView.GridColor)
                Using backColorBrush As Brush = New SolidBrush(e.CellStyle.BackColor)
                    Using gridLinePen As Pen = New Pen(GridBorderBrush)
                        e.Graphics.FillRectangle(backColorBrush, e.CellBounds)
                        ' A bottom line ends a run when the next row's value differs, and the last
                        ' row gets none from this check.
                        If e.RowIndex < DGridView.Rows.Count - 1 AndAlso DGridView.Rows(e.RowIndex + 1).Cells(ColumnIndex).Value.ToString() <> e.Value.ToString() Then
                            e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)

                        End If
                        If e.ColumnIndex > 0 Then
                            ' A change in any column to the left also ends the run, so runs never
                            ' cross a parent group.
                            For i As Integer = ColumnIndex - 1 To 0 Step -1
                                If e.RowIndex < DGridView.Rows.Count - 1 AndAlso e.ColumnIndex > 0 AndAlso (DGridView.Rows(e.RowIndex + 1).Cells(i).Value.ToString() <> DGridView.Rows(e.RowIndex).Cells(i).Value.ToString()) Then
                                    e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                                    Exit For
                                End If
                            Next i
                        End If
                        e.Graphics.DrawLine(gridLinePen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)
                        If Not e.Value Is Nothing Then
                            ' Text is drawn only on the first row of a run, where the previous
                            ' row's value differs or there is no previous row.
                            If e.RowIndex > 0 AndAlso DGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex).Value.ToString() = e.Value.ToString() Then
                            Else
                                e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, Brushes.Black, e.CellBounds.X + 2, e.CellBounds.Y + 5, StringFormat.GenericDefault)
                            End If
                            If e.ColumnIndex > 0 Then
                                If e.RowIndex <= DGridView.Rows.Count - 1 Then
                                    ' Text is also drawn when a column to the left differs from
                                    ' the previous row, which repeats the value at the start of a
                                    ' new parent group.
                                    For I As Integer = ColumnIndex - 1 To 0 Step -1
                                        If e.RowIndex > 0 AndAlso (DGridView.Rows(e.RowIndex - 1).Cells(I).Value.ToString() = DGridView.Rows(e.RowIndex).Cells(I).Value.ToString()) Then
                                            Continue For
                                        Else
                                            e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, Brushes.Black, e.CellBounds.X + 2, e.CellBounds.Y + 5, StringFormat.GenericDefault)
                                            Exit For
                                        End If
                                    Next I
                                End If
                            End If
                        End If
                        ' Stops the grid's default painting from covering the merged look.
                        e.Handled = True
                    End Using
                End Using
            End Using
        End If
    End Sub

End Class
End Namespace
