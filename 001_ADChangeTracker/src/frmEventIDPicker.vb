' Lets the user pick event IDs from a details grid and appends them to a caller-supplied
' comma-separated ID list. The constructor stores the table kind and the starting list, and Load
' binds the grid. Clicking a cell enables OK. OK prepends the ID from the third column of each
' selected row and closes the form. The caller then reads the public _FindEventID field, which
' Cancel leaves unchanged.
Imports Pelvera.ADChangeTracker.Manager
Imports Pelvera.ADChangeTracker.Common.Channel
Imports ADChangeTracker.Configuration
Imports GridHelpers

Public Class frmEventIDPicker
    ''' <summary>
    ''' pFindEventID is the existing list that new selections are prepended to.
    ''' </summary>
    Friend Sub New(ByVal pDetailsType As Enumerations.DetailsTableEnum, ByVal pSQLFilter As String, ByVal pFindEventID As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _DetailsTable = pDetailsType
        _SQLFilter = pSQLFilter
        _FindEventID = pFindEventID
    End Sub

    Private Sub frmEventIDPicker_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        InitControls()
    End Sub

    Private Sub InitControls()
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        ' Maps Esc to the Close button, which closes the form without changing _FindEventID.
        Me.CancelButton = Me.CloseButton
        DetailsGrid.DefaultCellStyle.SelectionBackColor = Color.CornflowerBlue
        If (Me.Parent Is Nothing) Then
            ' Suspends redrawing of the grid's container while data and widths are applied, so the
            ' grid does not flicker.
            CommonFunctions.LockWindowUpdate(Me.DetailsGrid.Parent.Handle.ToInt32)

            Me.DetailsGrid.DataSource = FillGridInfo()
            Select Case _DetailsTable
                Case Enumerations.DetailsTableEnum.MainDetailsTable
                    ' Fixed widths for the four leading columns, used only for the main details
                    ' table; other kinds keep default widths.
                    Me.DetailsGrid.Columns(0).Width = 110
                    Me.DetailsGrid.Columns(1).Width = 215
                    Me.DetailsGrid.Columns(2).Width = 60
                    Me.DetailsGrid.Columns(3).Width = 550
            End Select
        End If
        ' Runs even when the form has a parent and nothing was locked, and releases any redraw
        ' lock.
        CommonFunctions.LockWindowUpdate(0)
    End Sub

    Private Function FillGridInfo() As DataTable
        Dim datadisplay As New DisplayDetails(_DetailsTable)
        ' Passes Nothing, so the stored SQL filter does not narrow the rows.
        Return datadisplay.GetDetailsTable(Nothing)
    End Function

    Private Sub DetailsGrid_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles DetailsGrid.CellPainting
        Dim columnCounter As Integer = 0
        ' Merges every column except the last two, so a 5-column grid merges columns 0 to 2.
        For columnCounter = 0 To Me.DetailsGrid.Columns.Count - 3
            GridFormatter.MergeSelectedRow(Me.DetailsGrid, columnCounter, e)
        Next
    End Sub

    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Dim selectedEventID As String = String.Empty
        For Each myRow As DataGridViewRow In Me.DetailsGrid.SelectedRows
            If DetailsGrid.SelectedRows.Count = 1 Then
                selectedEventID = CStr(myRow.Cells(2).Value)
            Else
                selectedEventID = CStr(myRow.Cells(2).Value)
            End If
            ' With a starting list of "4720" and selected IDs 4722 then 4724, the result is
            ' "4724,4722,4720". A starting list that is empty leaves a trailing comma, as in
            ' "4722,".
            _FindEventID = selectedEventID + "," + _FindEventID
        Next
        Me.Close()
    End Sub

    Private Sub DetailsGrid_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DetailsGrid.CellMouseClick
        ' OK stays disabled until a cell is clicked.
        OkButton.Enabled = True
    End Sub

    Private Sub DetailsGrid_CellFormatting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles DetailsGrid.CellFormatting
        ' Keeps the selection colour as the back colour of selected rows as well.
        If DetailsGrid.Rows(e.RowIndex).Selected Then
            e.CellStyle.BackColor = Color.CornflowerBlue
        End If
    End Sub

    Private Sub DetailsGrid_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DetailsGrid.SelectionChanged
        ' These grid settings are reapplied on every selection change.
        With Me.DetailsGrid
            .AllowUserToResizeRows = False
            .AllowUserToAddRows = False
            .MultiSelect = True
            .ReadOnly = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
            .RowHeadersVisible = False
        End With
    End Sub

    Private _DetailsTable As Enumerations.DetailsTableEnum
    Private _SQLFilter As String
    ''' <summary>
    ''' Public so the caller can read the combined list after the dialog closes.
    ''' </summary>
    Public _FindEventID As String
End Class
