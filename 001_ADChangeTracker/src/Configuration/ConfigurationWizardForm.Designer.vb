Namespace Configuration
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfigurationWizardForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConfigurationWizardForm))
        Me.TaskCancelButton = New System.Windows.Forms.Button
        Me.FinishButton = New System.Windows.Forms.Button
        Me.NextButton = New System.Windows.Forms.Button
        Me.NavigationPanel = New System.Windows.Forms.Panel
        Me.BackButton = New System.Windows.Forms.Button
        Me.SepBottom = New System.Windows.Forms.GroupBox
        Me.DescriptionPanel = New System.Windows.Forms.Panel
        Me.SepTop = New System.Windows.Forms.GroupBox
        Me.BannerPictureBox = New System.Windows.Forms.PictureBox
        Me.BannerDescriptionLabel = New System.Windows.Forms.Label
        Me.BannerTitleLabel = New System.Windows.Forms.Label
        Me.ContainerPanel = New System.Windows.Forms.Panel
        Me.NavigationPanel.SuspendLayout()
        Me.DescriptionPanel.SuspendLayout()
        CType(Me.BannerPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TaskCancelButton
        '
        Me.TaskCancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TaskCancelButton.Location = New System.Drawing.Point(535, 11)
        Me.TaskCancelButton.Name = "TaskCancelButton"
        Me.TaskCancelButton.Size = New System.Drawing.Size(75, 23)
        Me.TaskCancelButton.TabIndex = 4
        Me.TaskCancelButton.Text = "&Cancel"
        Me.TaskCancelButton.UseVisualStyleBackColor = True
        '
        'FinishButton
        '
        Me.FinishButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FinishButton.Enabled = False
        Me.FinishButton.Location = New System.Drawing.Point(454, 11)
        Me.FinishButton.Name = "FinishButton"
        Me.FinishButton.Size = New System.Drawing.Size(75, 23)
        Me.FinishButton.TabIndex = 3
        Me.FinishButton.Text = "&Finish"
        Me.FinishButton.UseVisualStyleBackColor = True
        '
        'NextButton
        '
        Me.NextButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NextButton.Location = New System.Drawing.Point(373, 11)
        Me.NextButton.Name = "NextButton"
        Me.NextButton.Size = New System.Drawing.Size(75, 23)
        Me.NextButton.TabIndex = 2
        Me.NextButton.Text = "&Next >"
        Me.NextButton.UseVisualStyleBackColor = True
        '
        'NavigationPanel
        '
        Me.NavigationPanel.Controls.Add(Me.TaskCancelButton)
        Me.NavigationPanel.Controls.Add(Me.FinishButton)
        Me.NavigationPanel.Controls.Add(Me.NextButton)
        Me.NavigationPanel.Controls.Add(Me.BackButton)
        Me.NavigationPanel.Controls.Add(Me.SepBottom)
        Me.NavigationPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.NavigationPanel.Location = New System.Drawing.Point(0, 359)
        Me.NavigationPanel.Name = "NavigationPanel"
        Me.NavigationPanel.Size = New System.Drawing.Size(618, 42)
        Me.NavigationPanel.TabIndex = 5
        '
        'BackButton
        '
        Me.BackButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BackButton.Enabled = False
        Me.BackButton.Location = New System.Drawing.Point(292, 11)
        Me.BackButton.Name = "BackButton"
        Me.BackButton.Size = New System.Drawing.Size(75, 23)
        Me.BackButton.TabIndex = 1
        Me.BackButton.Text = "< &Back"
        Me.BackButton.UseVisualStyleBackColor = True
        '
        'SepBottom
        '
        Me.SepBottom.Dock = System.Windows.Forms.DockStyle.Top
        Me.SepBottom.Location = New System.Drawing.Point(0, 0)
        Me.SepBottom.Name = "SepBottom"
        Me.SepBottom.Size = New System.Drawing.Size(618, 2)
        Me.SepBottom.TabIndex = 0
        Me.SepBottom.TabStop = False
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionPanel.BackgroundImage = CType(resources.GetObject("DescriptionPanel.BackgroundImage"), System.Drawing.Image)
        Me.DescriptionPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.DescriptionPanel.Controls.Add(Me.SepTop)
        Me.DescriptionPanel.Controls.Add(Me.BannerPictureBox)
        Me.DescriptionPanel.Controls.Add(Me.BannerDescriptionLabel)
        Me.DescriptionPanel.Controls.Add(Me.BannerTitleLabel)
        Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionPanel.Name = "DescriptionPanel"
        Me.DescriptionPanel.Size = New System.Drawing.Size(618, 77)
        Me.DescriptionPanel.TabIndex = 12
        '
        'SepTop
        '
        Me.SepTop.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SepTop.Location = New System.Drawing.Point(0, 75)
        Me.SepTop.Name = "SepTop"
        Me.SepTop.Size = New System.Drawing.Size(618, 2)
        Me.SepTop.TabIndex = 18
        Me.SepTop.TabStop = False
        '
        'BannerPictureBox
        '
        Me.BannerPictureBox.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.BannerPictureBox.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.BannerPictureBox.Location = New System.Drawing.Point(541, 18)
        Me.BannerPictureBox.Name = "PictureBox1"
        Me.BannerPictureBox.Size = New System.Drawing.Size(69, 51)
        Me.BannerPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.BannerPictureBox.TabIndex = 17
        Me.BannerPictureBox.TabStop = False
        '
        'BannerDescriptionLabel
        '
        Me.BannerDescriptionLabel.BackColor = System.Drawing.Color.Transparent
        Me.BannerDescriptionLabel.Location = New System.Drawing.Point(25, 25)
        Me.BannerDescriptionLabel.Name = "BannerDescriptionLabel"
        Me.BannerDescriptionLabel.Size = New System.Drawing.Size(510, 48)
        Me.BannerDescriptionLabel.TabIndex = 16
        Me.BannerDescriptionLabel.Text = "This wizard helps you manage the export task settings."
        '
        'BannerTitleLabel
        '
        Me.BannerTitleLabel.AutoSize = True
        Me.BannerTitleLabel.BackColor = System.Drawing.Color.Transparent
        Me.BannerTitleLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BannerTitleLabel.Location = New System.Drawing.Point(10, 6)
        Me.BannerTitleLabel.Name = "BannerTitleLabel"
        Me.BannerTitleLabel.Size = New System.Drawing.Size(343, 16)
        Me.BannerTitleLabel.TabIndex = 15
        Me.BannerTitleLabel.Text = "Welcome to ADChangeTracker configuration Wizard"
        '
        'ContainerPanel
        '
        Me.ContainerPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContainerPanel.Location = New System.Drawing.Point(0, 77)
        Me.ContainerPanel.Name = "ContainerPanel"
        Me.ContainerPanel.Padding = New System.Windows.Forms.Padding(5)
        Me.ContainerPanel.Size = New System.Drawing.Size(618, 282)
        Me.ContainerPanel.TabIndex = 13
        '
        'ConfigurationWizardForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(618, 401)
        Me.Controls.Add(Me.ContainerPanel)
        Me.Controls.Add(Me.DescriptionPanel)
        Me.Controls.Add(Me.NavigationPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfigurationWizard"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmConfigurationWizard"
        Me.NavigationPanel.ResumeLayout(False)
        Me.DescriptionPanel.ResumeLayout(False)
        Me.DescriptionPanel.PerformLayout()
        CType(Me.BannerPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents TaskCancelButton As System.Windows.Forms.Button
    Public WithEvents FinishButton As System.Windows.Forms.Button
    Public WithEvents NextButton As System.Windows.Forms.Button
    Private WithEvents NavigationPanel As System.Windows.Forms.Panel
    Public WithEvents BackButton As System.Windows.Forms.Button
    Private WithEvents SepBottom As System.Windows.Forms.GroupBox
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents BannerPictureBox As System.Windows.Forms.PictureBox
    Private WithEvents BannerDescriptionLabel As System.Windows.Forms.Label
    Private WithEvents BannerTitleLabel As System.Windows.Forms.Label
    Private WithEvents ContainerPanel As System.Windows.Forms.Panel
    Private WithEvents SepTop As System.Windows.Forms.GroupBox
End Class
End Namespace
