<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDisplayTable
Inherits System.Windows.Forms.Form

'Form overrides dispose to clean up the component list.
<System.Diagnostics.DebuggerNonUserCode()> _
Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
    Finally
        MyBase.Dispose(disposing)
    End Try
End Sub

'Required by the Windows Form Designer
Private components As System.ComponentModel.IContainer

'NOTE: The following procedure is required by the Windows Form Designer
'It can be modified using the Windows Form Designer.  
'Do not modify it using the code editor.
<System.Diagnostics.DebuggerStepThrough()> _
Private Sub InitializeComponent()
    Me.DetailsGrid = New System.Windows.Forms.DataGridView
    Me.btnClose = New System.Windows.Forms.Button
    Me.lblDescription = New System.Windows.Forms.Label
    Me.EventsLink = New System.Windows.Forms.LinkLabel
    Me.ContentPanel = New System.Windows.Forms.Panel
    Me.lblSeparator = New System.Windows.Forms.Label
    CType(Me.DetailsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.ContentPanel.SuspendLayout()
    Me.SuspendLayout()
    '
    'DetailsGrid
    '
    Me.DetailsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
    Me.DetailsGrid.Location = New System.Drawing.Point(160, 61)
    Me.DetailsGrid.Name = "grdDetails"
    Me.DetailsGrid.Size = New System.Drawing.Size(188, 59)
    Me.DetailsGrid.TabIndex = 0
    '
    'btnClose
    '
    Me.btnClose.BackColor = System.Drawing.SystemColors.Control
    Me.btnClose.Cursor = System.Windows.Forms.Cursors.Default
    Me.btnClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnClose.ForeColor = System.Drawing.SystemColors.ControlText
    Me.btnClose.Location = New System.Drawing.Point(460, 256)
    Me.btnClose.Name = "btnClose"
    Me.btnClose.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.btnClose.Size = New System.Drawing.Size(75, 23)
    Me.btnClose.TabIndex = 1
    Me.btnClose.Text = "&Close"
    Me.btnClose.UseVisualStyleBackColor = False
    '
    'lblDescription
    '
    Me.lblDescription.AutoSize = True
    Me.lblDescription.BackColor = System.Drawing.SystemColors.Control
    Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblDescription.Location = New System.Drawing.Point(0, 7)
    Me.lblDescription.Name = "lblDescription"
    Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblDescription.Size = New System.Drawing.Size(131, 16)
    Me.lblDescription.TabIndex = 4
    Me.lblDescription.Text = "Enter Description:"
    '
    'EventsLink
    '
    Me.EventsLink.AutoSize = True
    Me.EventsLink.Location = New System.Drawing.Point(7, 259)
    Me.EventsLink.Name = "lnkEventsMicrosoft"
    Me.EventsLink.Size = New System.Drawing.Size(59, 13)
    Me.EventsLink.TabIndex = 5
    Me.EventsLink.TabStop = True
    Me.EventsLink.Text = "LinkLabel1"
    '
    'ContentPanel
    '
    Me.ContentPanel.Controls.Add(Me.DetailsGrid)
    Me.ContentPanel.Location = New System.Drawing.Point(3, 26)
    Me.ContentPanel.Name = "Panel1"
    Me.ContentPanel.Size = New System.Drawing.Size(533, 220)
    Me.ContentPanel.TabIndex = 6
    '
    'lblSeparator
    '
    Me.lblSeparator.BackColor = System.Drawing.SystemColors.Control
    Me.lblSeparator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.lblSeparator.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblSeparator.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
    Me.lblSeparator.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblSeparator.Location = New System.Drawing.Point(2, 249)
    Me.lblSeparator.Name = "lblSeparator"
    Me.lblSeparator.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblSeparator.Size = New System.Drawing.Size(540, 3)
    Me.lblSeparator.TabIndex = 22
    Me.lblSeparator.Text = "Separator"
    '
    'frmDisplayTable
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(540, 282)
    Me.Controls.Add(Me.ContentPanel)
    Me.Controls.Add(Me.EventsLink)
    Me.Controls.Add(Me.lblDescription)
    Me.Controls.Add(Me.lblSeparator)
    Me.Controls.Add(Me.btnClose)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmDisplayTable"
    Me.ShowIcon = False
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "frmDisplayTable"
    CType(Me.DetailsGrid, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ContentPanel.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

End Sub
Public WithEvents btnClose As System.Windows.Forms.Button
Friend WithEvents DetailsGrid As System.Windows.Forms.DataGridView
Public WithEvents lblDescription As System.Windows.Forms.Label
Friend WithEvents EventsLink As System.Windows.Forms.LinkLabel
Friend WithEvents ContentPanel As System.Windows.Forms.Panel
Public WithEvents lblSeparator As System.Windows.Forms.Label
End Class
