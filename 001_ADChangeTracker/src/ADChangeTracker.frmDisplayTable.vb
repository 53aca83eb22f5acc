Imports ADChangeTracker.Configuration.SharedDefinitions
Imports GridHelpers.GridFormatter
Imports Pelvera.ADChangeTracker.Common.Channel.BaseClasses
Imports Pelvera.ADChangeTracker.Common.Channel.Enumerations
Imports Pelvera.ADChangeTracker.Manager
Imports Pelvera.ADChangeTracker.Common

Public Class frmDisplayTable

#Region "Variables"

    Private _DetailTableEnum As DetailsTableEnum
    Private _DescriptionText As String

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The fields are only read in Form_Load, so setting them after InitializeComponent is enough
    ''' for the grid to be filled with them.
    ''' </summary>
    Friend Sub New(ByVal TableType As DetailsTableEnum, ByVal DescriptionText As String)

        'Initializations
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me._DetailTableEnum = TableType
        Me._DescriptionText = DescriptionText

    End Sub

    'frmDisplayTable's form_load
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Initialize()

    End Sub
#End Region

#Region "Methods"

    'Procedure to initialize all members.
    Private Sub Initialize()

        Me.Text = "ADChangeTracker"
        Me.lblDescription.Text = Me._DescriptionText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        ' Esc closes the dialog through btnClose.
        Me.CancelButton = btnClose

        ' Grid formatting is applied before the data is bound.
        GetDataGridEnhanced(Me.DetailsGrid, ColumnSizeMode.ColumnSizeToBeDefined)

        'Retrieve the data table to bind to the grid.
        Me.DetailsGrid.DataSource = Me.GetData

        ' The fixed widths apply only to the security description table and need at least four
        ' columns. 105+110+40+260 = 515 fits the 533-wide panel.
        If Me._DetailTableEnum = DetailsTableEnum.SecurityDescription Then
            Me.EventsLink.Enabled = True
            Me.EventsLink.Text = "Click here to visit Microsoft's site about security events."
            Me.DetailsGrid.Columns(0).Width = 105
            Me.DetailsGrid.Columns(1).Width = 110
            Me.DetailsGrid.Columns(2).Width = 40
            Me.DetailsGrid.Columns(3).Width = 260
        Else
            Me.EventsLink.Enabled = False
            Me.EventsLink.Visible = False
        End If

    End Sub

    'Close button's click event:  Close the form
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    'Get the data to be bind to the grid.
    Private Function GetData() As DataTable

        'Create new instance of retrieve data
        Dim details As New DisplayDetails(Me._DetailTableEnum)

        'Get the details table
        Return details.GetDetailsTable(Nothing)

    End Function

    'Event Handler to make cells = those cells which requires merging.
    Private Sub dataGrid_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles DetailsGrid.CellPainting
        ' Merging is re-evaluated for every column on each cell paint.
        Dim I As Integer
        For I = 0 To Me.DetailsGrid.Columns.Count - 1
            MergeSelectedRow(Me.DetailsGrid, I, e)
        Next
    End Sub

    'Event Handler to fire when clicking in the microsoft security event link
    Private Sub lnkEventsMicrosoft_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles EventsLink.LinkClicked

        ' This starts the browser process by name with the security events page.
        System.Diagnostics.Process.Start("IEXPLORE", "http://support.microsoft.com/kb/977519")

    End Sub

#End Region

End Class
