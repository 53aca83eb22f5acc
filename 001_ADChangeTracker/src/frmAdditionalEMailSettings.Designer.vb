<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAdditionalEMailSettings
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAdditionalEMailSettings))
        Me.DescriptionSeparator = New System.Windows.Forms.GroupBox()
        Me.BannerSeperatorGroupBox = New System.Windows.Forms.GroupBox()
        Me.BannerDescriptionLabel = New System.Windows.Forms.Label()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.BannerPictureBox = New System.Windows.Forms.PictureBox()
        Me.ToAddressBox = New System.Windows.Forms.RichTextBox()
        Me.FromAddressBox = New System.Windows.Forms.TextBox()
        Me.EmailSubjectBox = New System.Windows.Forms.TextBox()
        Me.EmailBodyBox = New System.Windows.Forms.RichTextBox()
        Me.ValidationToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToLabel = New System.Windows.Forms.Label()
        Me.SubjectLabel = New System.Windows.Forms.Label()
        Me.FromLabel = New System.Windows.Forms.Label()
        Me.OkButtonContainer = New System.Windows.Forms.TableLayoutPanel()
        Me.IconImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.FooterSeparator = New System.Windows.Forms.GroupBox()
        Me.DescriptionPanel = New System.Windows.Forms.Panel()
        CType(Me.BannerPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OkButtonContainer.SuspendLayout()
        Me.DescriptionPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'DescriptionSeparator
        '
        Me.DescriptionSeparator.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DescriptionSeparator.Location = New System.Drawing.Point(0, 48)
        Me.DescriptionSeparator.Name = "Sep1"
        Me.DescriptionSeparator.Size = New System.Drawing.Size(347, 4)
        Me.DescriptionSeparator.TabIndex = 102
        Me.DescriptionSeparator.TabStop = False
        '
        'BannerSeperatorGroupBox
        '
        Me.BannerSeperatorGroupBox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BannerSeperatorGroupBox.Location = New System.Drawing.Point(0, 52)
        Me.BannerSeperatorGroupBox.Name = "BannerSeperatorGroupBox"
        Me.BannerSeperatorGroupBox.Size = New System.Drawing.Size(347, 2)
        Me.BannerSeperatorGroupBox.TabIndex = 2
        Me.BannerSeperatorGroupBox.TabStop = False
        '
        'BannerDescriptionLabel
        '
        Me.BannerDescriptionLabel.BackColor = System.Drawing.Color.Transparent
        Me.BannerDescriptionLabel.Location = New System.Drawing.Point(48, 4)
        Me.BannerDescriptionLabel.Name = "BannerDescriptionLabel"
        Me.BannerDescriptionLabel.Size = New System.Drawing.Size(296, 41)
        Me.BannerDescriptionLabel.TabIndex = 1
        Me.BannerDescriptionLabel.Text = "You can customize the SMTP server, From && To address, Subject and body of the e-" & _
            "mail message."
        '
        'OkButton
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OkButton.Location = New System.Drawing.Point(3, 3)
        Me.OkButton.Name = "OKButton"
        Me.OkButton.Size = New System.Drawing.Size(67, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "OK"
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(76, 3)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(67, 23)
        Me.CloseButton.TabIndex = 1
        Me.CloseButton.Text = "Cancel"
        '
        'BannerPictureBox
        '
        Me.BannerPictureBox.BackColor = System.Drawing.Color.Transparent
        Me.BannerPictureBox.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.BannerPictureBox.Location = New System.Drawing.Point(10, 8)
        Me.BannerPictureBox.Name = "PictureBox1"
        Me.BannerPictureBox.Size = New System.Drawing.Size(32, 32)
        Me.BannerPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.BannerPictureBox.TabIndex = 103
        Me.BannerPictureBox.TabStop = False
        '
        'ToAddressBox
        '
        Me.ToAddressBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToAddressBox.Location = New System.Drawing.Point(82, 89)
        Me.ToAddressBox.Name = "txtToAddress"
        Me.ToAddressBox.Size = New System.Drawing.Size(252, 22)
        Me.ToAddressBox.TabIndex = 48
        Me.ToAddressBox.Text = ""
        '
        'FromAddressBox
        '
        Me.FromAddressBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FromAddressBox.Location = New System.Drawing.Point(82, 60)
        Me.FromAddressBox.Name = "txtFromAddress"
        Me.FromAddressBox.Size = New System.Drawing.Size(252, 21)
        Me.FromAddressBox.TabIndex = 46
        '
        'EmailSubjectBox
        '
        Me.EmailSubjectBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EmailSubjectBox.Location = New System.Drawing.Point(82, 122)
        Me.EmailSubjectBox.Name = "txtEmailSubject"
        Me.EmailSubjectBox.Size = New System.Drawing.Size(252, 21)
        Me.EmailSubjectBox.TabIndex = 50
        '
        'EmailBodyBox
        '
        Me.EmailBodyBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EmailBodyBox.Location = New System.Drawing.Point(10, 149)
        Me.EmailBodyBox.Name = "txtEmailBodyText"
        Me.EmailBodyBox.Size = New System.Drawing.Size(325, 144)
        Me.EmailBodyBox.TabIndex = 51
        Me.EmailBodyBox.Text = ""
        '
        'ToLabel
        '
        Me.ToLabel.AutoSize = True
        Me.ToLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToLabel.Location = New System.Drawing.Point(50, 92)
        Me.ToLabel.Name = "ToLabel"
        Me.ToLabel.Size = New System.Drawing.Size(26, 13)
        Me.ToLabel.TabIndex = 47
        Me.ToLabel.Text = " &To:"
        Me.ToLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SubjectLabel
        '
        Me.SubjectLabel.AutoSize = True
        Me.SubjectLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SubjectLabel.Location = New System.Drawing.Point(29, 125)
        Me.SubjectLabel.Name = "SubjectLabel"
        Me.SubjectLabel.Size = New System.Drawing.Size(47, 13)
        Me.SubjectLabel.TabIndex = 49
        Me.SubjectLabel.Text = "S&ubject:"
        '
        'FromLabel
        '
        Me.FromLabel.AutoSize = True
        Me.FromLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FromLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.FromLabel.Location = New System.Drawing.Point(29, 63)
        Me.FromLabel.Name = "FromLabel"
        Me.FromLabel.Size = New System.Drawing.Size(47, 13)
        Me.FromLabel.TabIndex = 45
        Me.FromLabel.Text = "    &From:"
        Me.FromLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'OkButtonContainer
        '
        Me.OkButtonContainer.ColumnCount = 2
        Me.OkButtonContainer.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.OkButtonContainer.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.OkButtonContainer.Controls.Add(Me.OkButton, 0, 0)
        Me.OkButtonContainer.Controls.Add(Me.CloseButton, 1, 0)
        Me.OkButtonContainer.Location = New System.Drawing.Point(189, 308)
        Me.OkButtonContainer.Name = "OkButtonContainer"
        Me.OkButtonContainer.RowCount = 1
        Me.OkButtonContainer.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.OkButtonContainer.Size = New System.Drawing.Size(146, 29)
        Me.OkButtonContainer.TabIndex = 40
        '
        'IconImageList
        '
        Me.IconImageList.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.IconImageList.Images.SetKeyName(0, "user")
        Me.IconImageList.Images.SetKeyName(1, "group")
        Me.IconImageList.Images.SetKeyName(2, "contact")
        '
        'FooterSeparator
        '
        Me.FooterSeparator.Location = New System.Drawing.Point(-4, 298)
        Me.FooterSeparator.Name = "Sep2"
        Me.FooterSeparator.Size = New System.Drawing.Size(351, 4)
        Me.FooterSeparator.TabIndex = 42
        Me.FooterSeparator.TabStop = False
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.BackColor = System.Drawing.Color.White
        Me.DescriptionPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.DescriptionPanel.Controls.Add(Me.BannerPictureBox)
        Me.DescriptionPanel.Controls.Add(Me.DescriptionSeparator)
        Me.DescriptionPanel.Controls.Add(Me.BannerSeperatorGroupBox)
        Me.DescriptionPanel.Controls.Add(Me.BannerDescriptionLabel)
        Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionPanel.Name = "DescriptionPanel"
        Me.DescriptionPanel.Size = New System.Drawing.Size(347, 54)
        Me.DescriptionPanel.TabIndex = 41
        '
        'frmAdditionalEMailSettings
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(347, 341)
        Me.Controls.Add(Me.ToAddressBox)
        Me.Controls.Add(Me.FromAddressBox)
        Me.Controls.Add(Me.EmailSubjectBox)
        Me.Controls.Add(Me.EmailBodyBox)
        Me.Controls.Add(Me.ToLabel)
        Me.Controls.Add(Me.SubjectLabel)
        Me.Controls.Add(Me.FromLabel)
        Me.Controls.Add(Me.OkButtonContainer)
        Me.Controls.Add(Me.FooterSeparator)
        Me.Controls.Add(Me.DescriptionPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAdditionalEMailSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Additional E-mail Settings"
        CType(Me.BannerPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OkButtonContainer.ResumeLayout(False)
        Me.DescriptionPanel.ResumeLayout(False)
        Me.DescriptionPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DescriptionSeparator As System.Windows.Forms.GroupBox
    Private WithEvents BannerSeperatorGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents BannerDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents BannerPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents ToAddressBox As System.Windows.Forms.RichTextBox
    Friend WithEvents FromAddressBox As System.Windows.Forms.TextBox
    Friend WithEvents EmailSubjectBox As System.Windows.Forms.TextBox
    Friend WithEvents EmailBodyBox As System.Windows.Forms.RichTextBox
    Friend WithEvents ValidationToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ToLabel As System.Windows.Forms.Label
    Friend WithEvents SubjectLabel As System.Windows.Forms.Label
    Friend WithEvents FromLabel As System.Windows.Forms.Label
    Friend WithEvents OkButtonContainer As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents IconImageList As System.Windows.Forms.ImageList
    Friend WithEvents FooterSeparator As System.Windows.Forms.GroupBox
    Private WithEvents DescriptionPanel As System.Windows.Forms.Panel
End Class
