Imports Pelvera.ADChangeTracker.Common

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProfileManagerDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProfileManagerDialog))
        Me.CloseButton = New System.Windows.Forms.Button
        Me.ProfilesListView = New System.Windows.Forms.ListView
        Me.SeparatorGroupBox = New System.Windows.Forms.GroupBox
        Me.ContainerToolStrip = New System.Windows.Forms.ToolStrip
        Me.AddProfileButton = New System.Windows.Forms.ToolStripButton
        Me.RemoveProfileButton = New System.Windows.Forms.ToolStripButton
        Me.BannerPanel = New System.Windows.Forms.Panel
        Me.BannerLabel = New System.Windows.Forms.Label
        Me.BottomPanel = New System.Windows.Forms.Panel
        Me.UserProfileManagerPanel = New System.Windows.Forms.Panel
        Me.ContainerToolStrip.SuspendLayout()
        Me.BannerPanel.SuspendLayout()
        Me.BottomPanel.SuspendLayout()
        Me.UserProfileManagerPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(386, 3)
        Me.CloseButton.Name = "Cancel_Button"
        Me.CloseButton.Size = New System.Drawing.Size(67, 23)
        Me.CloseButton.TabIndex = 1
        Me.CloseButton.Text = "&Close"
        '
        'ProfilesListView
        '
        Me.ProfilesListView.Location = New System.Drawing.Point(10, 33)
        Me.ProfilesListView.Name = "lvwProfiles"
        Me.ProfilesListView.Size = New System.Drawing.Size(443, 172)
        Me.ProfilesListView.TabIndex = 9
        Me.ProfilesListView.UseCompatibleStateImageBehavior = False
        Me.ProfilesListView.View = System.Windows.Forms.View.Details
        '
        'SeparatorGroupBox
        '
        Me.SeparatorGroupBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.SeparatorGroupBox.Location = New System.Drawing.Point(0, 47)
        Me.SeparatorGroupBox.Name = "GroupBox1"
        Me.SeparatorGroupBox.Size = New System.Drawing.Size(465, 3)
        Me.SeparatorGroupBox.TabIndex = 11
        Me.SeparatorGroupBox.TabStop = False
        Me.SeparatorGroupBox.Text = "fraSep"
        '
        'ContainerToolStrip
        '
        Me.ContainerToolStrip.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ContainerToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.ContainerToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ContainerToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddProfileButton, Me.RemoveProfileButton})
        Me.ContainerToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ContainerToolStrip.Location = New System.Drawing.Point(326, 3)
        Me.ContainerToolStrip.Name = "ContainerToolStrip"
        Me.ContainerToolStrip.Size = New System.Drawing.Size(127, 25)
        Me.ContainerToolStrip.TabIndex = 12
        Me.ContainerToolStrip.Text = "ToolStrip1"
        '
        'AddProfileButton
        '
        Me.AddProfileButton.Image = CType(resources.GetObject("AddProfileButton.Image"), System.Drawing.Image)
        Me.AddProfileButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AddProfileButton.Name = "AddProfileButton"
        Me.AddProfileButton.Size = New System.Drawing.Size(58, 22)
        Me.AddProfileButton.Text = "&Add..."
        '
        'RemoveProfileButton
        '
        Me.RemoveProfileButton.Image = CType(resources.GetObject("RemoveProfileButton.Image"), System.Drawing.Image)
        Me.RemoveProfileButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RemoveProfileButton.Name = "RemoveProfileButton"
        Me.RemoveProfileButton.Size = New System.Drawing.Size(66, 22)
        Me.RemoveProfileButton.Text = "Re&move"
        '
        'BannerPanel
        '
        Me.BannerPanel.BackColor = System.Drawing.Color.Transparent
        Me.BannerPanel.BackgroundImage = CType(resources.GetObject("BannerPanel.BackgroundImage"), System.Drawing.Image)
        Me.BannerPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.BannerPanel.Controls.Add(Me.BannerLabel)
        Me.BannerPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.BannerPanel.Location = New System.Drawing.Point(0, 0)
        Me.BannerPanel.Name = "BannerPanel"
        Me.BannerPanel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.BannerPanel.Size = New System.Drawing.Size(465, 47)
        Me.BannerPanel.TabIndex = 10
        '
        'BannerLabel
        '
        Me.BannerLabel.Location = New System.Drawing.Point(10, 0)
        Me.BannerLabel.Name = "BannerLabel"
        Me.BannerLabel.Size = New System.Drawing.Size(445, 44)
        Me.BannerLabel.TabIndex = 0
        Me.BannerLabel.Text = "ADChangeTracker can store your logon information for Active Directory Domains usi" & _
            "ng Windows Stored User Names and Passwords applet. To add a user profile, click " & _
            "Add."
        Me.BannerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BottomPanel
        '
        Me.BottomPanel.Controls.Add(Me.CloseButton)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(0, 261)
        Me.BottomPanel.Name = "BottomPanel"
        Me.BottomPanel.Size = New System.Drawing.Size(465, 30)
        Me.BottomPanel.TabIndex = 13
        '
        'UserProfileManagerPanel
        '
        Me.UserProfileManagerPanel.Controls.Add(Me.ProfilesListView)
        Me.UserProfileManagerPanel.Controls.Add(Me.ContainerToolStrip)
        Me.UserProfileManagerPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UserProfileManagerPanel.Location = New System.Drawing.Point(0, 50)
        Me.UserProfileManagerPanel.Name = "fraUserProfileManager"
        Me.UserProfileManagerPanel.Size = New System.Drawing.Size(465, 211)
        Me.UserProfileManagerPanel.TabIndex = 14
        '
        'frmProfileManagerDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(465, 291)
        Me.Controls.Add(Me.UserProfileManagerPanel)
        Me.Controls.Add(Me.BottomPanel)
        Me.Controls.Add(Me.SeparatorGroupBox)
        Me.Controls.Add(Me.BannerPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProfileManagerDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "User Profiles"
        Me.ContainerToolStrip.ResumeLayout(False)
        Me.ContainerToolStrip.PerformLayout()
        Me.BannerPanel.ResumeLayout(False)
        Me.BottomPanel.ResumeLayout(False)
        Me.UserProfileManagerPanel.ResumeLayout(False)
        Me.UserProfileManagerPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents ProfilesListView As System.Windows.Forms.ListView
    Friend WithEvents SeparatorGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ContainerToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents AddProfileButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RemoveProfileButton As System.Windows.Forms.ToolStripButton
    Private WithEvents BannerPanel As System.Windows.Forms.Panel
    Private WithEvents BannerLabel As System.Windows.Forms.Label
    Friend WithEvents BottomPanel As System.Windows.Forms.Panel
    Friend WithEvents UserProfileManagerPanel As System.Windows.Forms.Panel
End Class
