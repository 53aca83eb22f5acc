<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEventIDPicker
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEventIDPicker))
        Me.MainSplitContainer = New System.Windows.Forms.SplitContainer
        Me.HeaderPanel = New System.Windows.Forms.Panel
        Me.HeaderPictureBox = New System.Windows.Forms.PictureBox
        Me.PromptLabel = New System.Windows.Forms.Label
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.DetailsSplitContainer = New System.Windows.Forms.SplitContainer
        Me.DetailsGrid = New System.Windows.Forms.DataGridView
        Me.CloseButton = New System.Windows.Forms.Button
        Me.OkButton = New System.Windows.Forms.Button
        CType(Me.MainSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplitContainer.Panel1.SuspendLayout()
        Me.MainSplitContainer.Panel2.SuspendLayout()
        Me.MainSplitContainer.SuspendLayout()
        Me.HeaderPanel.SuspendLayout()
        CType(Me.HeaderPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DetailsSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DetailsSplitContainer.Panel1.SuspendLayout()
        Me.DetailsSplitContainer.Panel2.SuspendLayout()
        Me.DetailsSplitContainer.SuspendLayout()
        CType(Me.DetailsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainSplitContainer
        '
        Me.MainSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.MainSplitContainer.Name = "SplitContainer1"
        Me.MainSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'MainSplitContainer.Panel1
        '
        Me.MainSplitContainer.Panel1.Controls.Add(Me.HeaderPanel)
        Me.MainSplitContainer.Panel1.Controls.Add(Me.DescriptionLabel)
        '
        'MainSplitContainer.Panel2
        '
        Me.MainSplitContainer.Panel2.Controls.Add(Me.DetailsSplitContainer)
        Me.MainSplitContainer.Size = New System.Drawing.Size(562, 286)
        Me.MainSplitContainer.SplitterDistance = 30
        Me.MainSplitContainer.TabIndex = 0
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BackColor = System.Drawing.Color.Transparent
        Me.HeaderPanel.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.HeaderPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.HeaderPanel.Controls.Add(Me.HeaderPictureBox)
        Me.HeaderPanel.Controls.Add(Me.PromptLabel)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "Panel1"
        Me.HeaderPanel.Size = New System.Drawing.Size(562, 30)
        Me.HeaderPanel.TabIndex = 59
        '
        'HeaderPictureBox
        '
        Me.HeaderPictureBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.HeaderPictureBox.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.HeaderPictureBox.InitialImage = Nothing
        Me.HeaderPictureBox.Location = New System.Drawing.Point(12, 2)
        Me.HeaderPictureBox.Name = "PictureBox1"
        Me.HeaderPictureBox.Size = New System.Drawing.Size(28, 26)
        Me.HeaderPictureBox.TabIndex = 1
        Me.HeaderPictureBox.TabStop = False
        '
        'PromptLabel
        '
        Me.PromptLabel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PromptLabel.AutoSize = True
        Me.PromptLabel.Location = New System.Drawing.Point(46, 8)
        Me.PromptLabel.Name = "Label1"
        Me.PromptLabel.Size = New System.Drawing.Size(207, 13)
        Me.PromptLabel.TabIndex = 0
        Me.PromptLabel.Text = "Select one or more event IDs to configure."
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescriptionLabel.Location = New System.Drawing.Point(3, 6)
        Me.DescriptionLabel.Name = "lblDescription"
        Me.DescriptionLabel.Size = New System.Drawing.Size(51, 15)
        Me.DescriptionLabel.TabIndex = 0
        Me.DescriptionLabel.Text = "Label1"
        '
        'DetailsSplitContainer
        '
        Me.DetailsSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailsSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.DetailsSplitContainer.Name = "SplitContainer2"
        Me.DetailsSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'DetailsSplitContainer.Panel1
        '
        Me.DetailsSplitContainer.Panel1.Controls.Add(Me.DetailsGrid)
        '
        'DetailsSplitContainer.Panel2
        '
        Me.DetailsSplitContainer.Panel2.Controls.Add(Me.CloseButton)
        Me.DetailsSplitContainer.Panel2.Controls.Add(Me.OkButton)
        Me.DetailsSplitContainer.Size = New System.Drawing.Size(562, 252)
        Me.DetailsSplitContainer.SplitterDistance = 222
        Me.DetailsSplitContainer.TabIndex = 0
        '
        'DetailsGrid
        '
        Me.DetailsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DetailsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailsGrid.Location = New System.Drawing.Point(0, 0)
        Me.DetailsGrid.Name = "grdDetails"
        Me.DetailsGrid.Size = New System.Drawing.Size(562, 222)
        Me.DetailsGrid.TabIndex = 0
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.CloseButton.Location = New System.Drawing.Point(484, 0)
        Me.CloseButton.Name = "btnClose"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 2
        Me.CloseButton.Text = "&Close"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.OkButton.Enabled = False
        Me.OkButton.Location = New System.Drawing.Point(403, 0)
        Me.OkButton.Name = "btnOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 1
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'frmEventIDPicker
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(562, 286)
        Me.Controls.Add(Me.MainSplitContainer)
        Me.MaximumSize = New System.Drawing.Size(950, 550)
        Me.Name = "frmEventIDPicker"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Event ID Selector"
        Me.MainSplitContainer.Panel1.ResumeLayout(False)
        Me.MainSplitContainer.Panel1.PerformLayout()
        Me.MainSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.MainSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplitContainer.ResumeLayout(False)
        Me.HeaderPanel.ResumeLayout(False)
        Me.HeaderPanel.PerformLayout()
        CType(Me.HeaderPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DetailsSplitContainer.Panel1.ResumeLayout(False)
        Me.DetailsSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.DetailsSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DetailsSplitContainer.ResumeLayout(False)
        CType(Me.DetailsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents DetailsSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents DetailsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents PromptLabel As System.Windows.Forms.Label
    Friend WithEvents HeaderPictureBox As System.Windows.Forms.PictureBox

End Class
