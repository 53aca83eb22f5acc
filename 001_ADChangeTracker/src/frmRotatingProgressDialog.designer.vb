<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRotatingProgressDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRotatingProgressDialog))
        Me.CancelCommand = New System.Windows.Forms.Button()
        Me.StatusPictureBox = New System.Windows.Forms.PictureBox()
        Me.ProcessWorker = New System.ComponentModel.BackgroundWorker()
        Me.OverallDescriptionLabel = New System.Windows.Forms.Label()
        Me.CurrentDescriptionLabel = New System.Windows.Forms.Label()
        CType(Me.StatusPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CancelCommand
        '
        Me.CancelCommand.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelCommand.Cursor = System.Windows.Forms.Cursors.Default
        Me.CancelCommand.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelCommand.Location = New System.Drawing.Point(170, 75)
        Me.CancelCommand.Name = "cmdCancel"
        Me.CancelCommand.Size = New System.Drawing.Size(67, 23)
        Me.CancelCommand.TabIndex = 1
        Me.CancelCommand.Text = "Cancel"
        '
        'StatusPictureBox
        '
        Me.StatusPictureBox.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.StatusPictureBox.Location = New System.Drawing.Point(6, 1)
        Me.StatusPictureBox.Name = "PictureBox1"
        Me.StatusPictureBox.Size = New System.Drawing.Size(48, 48)
        Me.StatusPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.StatusPictureBox.TabIndex = 6
        Me.StatusPictureBox.TabStop = False
        '
        'ProcessWorker
        '
        '
        'OverallDescriptionLabel
        '
        Me.OverallDescriptionLabel.BackColor = System.Drawing.SystemColors.Control
        Me.OverallDescriptionLabel.Location = New System.Drawing.Point(58, 2)
        Me.OverallDescriptionLabel.Name = "lblOverallProcessDescription"
        Me.OverallDescriptionLabel.Size = New System.Drawing.Size(368, 39)
        Me.OverallDescriptionLabel.TabIndex = 8
        '
        'CurrentDescriptionLabel
        '
        Me.CurrentDescriptionLabel.BackColor = System.Drawing.SystemColors.Control
        Me.CurrentDescriptionLabel.Location = New System.Drawing.Point(58, 45)
        Me.CurrentDescriptionLabel.Name = "lblCurrentProcessDescription"
        Me.CurrentDescriptionLabel.Size = New System.Drawing.Size(368, 27)
        Me.CurrentDescriptionLabel.TabIndex = 9
        '
        'frmRotatingProgressDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelCommand
        Me.ClientSize = New System.Drawing.Size(429, 100)
        Me.ControlBox = False
        Me.Controls.Add(Me.CurrentDescriptionLabel)
        Me.Controls.Add(Me.OverallDescriptionLabel)
        Me.Controls.Add(Me.StatusPictureBox)
        Me.Controls.Add(Me.CancelCommand)
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRotatingProgressDialog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.StatusPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CancelCommand As System.Windows.Forms.Button
    Friend WithEvents StatusPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents ProcessWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents OverallDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents CurrentDescriptionLabel As System.Windows.Forms.Label
End Class
