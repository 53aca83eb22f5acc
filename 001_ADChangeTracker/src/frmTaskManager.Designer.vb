<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTaskManager
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTaskManager))
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.TopPanel = New System.Windows.Forms.Panel()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.IconPictureBox = New System.Windows.Forms.PictureBox()
        Me.HistoryGroupBox = New System.Windows.Forms.GroupBox()
        Me.HistoryTreeView = New System.Windows.Forms.TreeView()
        Me.CleanupButton = New System.Windows.Forms.Button()
        Me.ChangeHistoryLabel = New System.Windows.Forms.Label()
        Me.TopPanel.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(479, 415)
        Me.CloseButton.Name = "Cancel_Button"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 1
        Me.CloseButton.Text = "C&lose"
        '
        'TopPanel
        '
        Me.TopPanel.BackColor = System.Drawing.Color.Transparent
        Me.TopPanel.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.TopPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TopPanel.Controls.Add(Me.DescriptionLabel)
        Me.TopPanel.Controls.Add(Me.IconPictureBox)
        Me.TopPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopPanel.Location = New System.Drawing.Point(0, 0)
        Me.TopPanel.Name = "Panel1"
        Me.TopPanel.Size = New System.Drawing.Size(557, 56)
        Me.TopPanel.TabIndex = 8
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Location = New System.Drawing.Point(64, 6)
        Me.DescriptionLabel.Name = "Label1"
        Me.DescriptionLabel.Size = New System.Drawing.Size(489, 37)
        Me.DescriptionLabel.TabIndex = 2
        Me.DescriptionLabel.Text = "This manager provides the option to clean up the change history instances, their " & _
            "related files in the associated database."
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.IconPictureBox.Location = New System.Drawing.Point(9, 2)
        Me.IconPictureBox.Name = "PictureBox2"
        Me.IconPictureBox.Size = New System.Drawing.Size(48, 48)
        Me.IconPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.IconPictureBox.TabIndex = 6
        Me.IconPictureBox.TabStop = False
        '
        'HistoryGroupBox
        '
        Me.HistoryGroupBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.HistoryGroupBox.Location = New System.Drawing.Point(0, 56)
        Me.HistoryGroupBox.Name = "GroupBox1"
        Me.HistoryGroupBox.Size = New System.Drawing.Size(557, 3)
        Me.HistoryGroupBox.TabIndex = 9
        Me.HistoryGroupBox.TabStop = False
        Me.HistoryGroupBox.Text = "GroupBox1"
        '
        'HistoryTreeView
        '
        Me.HistoryTreeView.HideSelection = False
        Me.HistoryTreeView.Location = New System.Drawing.Point(25, 87)
        Me.HistoryTreeView.Name = "tvwEnterprise"
        Me.HistoryTreeView.Size = New System.Drawing.Size(447, 329)
        Me.HistoryTreeView.TabIndex = 10
        '
        'CleanupButton
        '
        Me.CleanupButton.Location = New System.Drawing.Point(478, 65)
        Me.CleanupButton.Name = "cmdcleanup"
        Me.CleanupButton.Size = New System.Drawing.Size(75, 23)
        Me.CleanupButton.TabIndex = 11
        Me.CleanupButton.Text = "&Cleanup"
        Me.CleanupButton.UseVisualStyleBackColor = True
        '
        'ChangeHistoryLabel
        '
        Me.ChangeHistoryLabel.AutoSize = True
        Me.ChangeHistoryLabel.Location = New System.Drawing.Point(26, 65)
        Me.ChangeHistoryLabel.Name = "lblChangeHistory"
        Me.ChangeHistoryLabel.Size = New System.Drawing.Size(82, 13)
        Me.ChangeHistoryLabel.TabIndex = 12
        Me.ChangeHistoryLabel.Text = "Change History:"
        '
        'frmTaskManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(557, 442)
        Me.Controls.Add(Me.ChangeHistoryLabel)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.CleanupButton)
        Me.Controls.Add(Me.HistoryTreeView)
        Me.Controls.Add(Me.HistoryGroupBox)
        Me.Controls.Add(Me.TopPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTaskManager"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmTaskManager"
        Me.TopPanel.ResumeLayout(False)
        Me.TopPanel.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents TopPanel As System.Windows.Forms.Panel
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents IconPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents HistoryGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents HistoryTreeView As System.Windows.Forms.TreeView
    Friend WithEvents CleanupButton As System.Windows.Forms.Button
    Friend WithEvents ChangeHistoryLabel As System.Windows.Forms.Label

End Class
