Namespace Configuration
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class WelcomeView2
        Inherits Pelvera.Windows.Application.UI.FormView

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

        Private WithEvents fraWelcomeImage As System.Windows.Forms.Panel
        Friend WithEvents WelcomePictureBox As System.Windows.Forms.PictureBox
        Private WithEvents BannerSeperatorGroupBox As System.Windows.Forms.GroupBox
        Private WithEvents fraWelcomePanel As System.Windows.Forms.Panel
        Private WithEvents lblWelcomedescription As System.Windows.Forms.Label
        Private WithEvents lblWelcomeTitle As System.Windows.Forms.Label

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WelcomeView2))
            Me.fraWelcomeImage = New System.Windows.Forms.Panel()
            Me.WelcomePictureBox = New System.Windows.Forms.PictureBox()
            Me.BannerSeperatorGroupBox = New System.Windows.Forms.GroupBox()
            Me.fraWelcomePanel = New System.Windows.Forms.Panel()
            Me.lblWelcomedescription = New System.Windows.Forms.Label()
            Me.lblWelcomeTitle = New System.Windows.Forms.Label()
            Me.fraWelcomeImage.SuspendLayout()
            CType(Me.WelcomePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.fraWelcomePanel.SuspendLayout()
            Me.SuspendLayout()
            '
            'fraWelcomeImage
            '
            Me.fraWelcomeImage.BackColor = System.Drawing.Color.Transparent
            Me.fraWelcomeImage.BackgroundImage = CType(resources.GetObject("fraWelcomeImage.BackgroundImage"), System.Drawing.Image)
            Me.fraWelcomeImage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Me.fraWelcomeImage.Controls.Add(Me.WelcomePictureBox)
            Me.fraWelcomeImage.Controls.Add(Me.BannerSeperatorGroupBox)
            Me.fraWelcomeImage.Dock = System.Windows.Forms.DockStyle.Left
            Me.fraWelcomeImage.Location = New System.Drawing.Point(0, 0)
            Me.fraWelcomeImage.Margin = New System.Windows.Forms.Padding(0)
            Me.fraWelcomeImage.Name = "fraWelcomeImage"
            Me.fraWelcomeImage.Size = New System.Drawing.Size(195, 329)
            Me.fraWelcomeImage.TabIndex = 12
            '
            'picWelcome
            '
            Me.WelcomePictureBox.BackColor = System.Drawing.SystemColors.InactiveCaptionText
            Me.WelcomePictureBox.Image = CType(resources.GetObject("picWelcome.Image"), System.Drawing.Image)
            Me.WelcomePictureBox.Location = New System.Drawing.Point(97, 38)
            Me.WelcomePictureBox.Name = "picWelcome"
            Me.WelcomePictureBox.Size = New System.Drawing.Size(69, 51)
            Me.WelcomePictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
            Me.WelcomePictureBox.TabIndex = 14
            Me.WelcomePictureBox.TabStop = False
            '
            'BannerSeperatorGroupBox
            '
            Me.BannerSeperatorGroupBox.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.BannerSeperatorGroupBox.Location = New System.Drawing.Point(0, 327)
            Me.BannerSeperatorGroupBox.Name = "BannerSeperatorGroupBox"
            Me.BannerSeperatorGroupBox.Size = New System.Drawing.Size(195, 2)
            Me.BannerSeperatorGroupBox.TabIndex = 2
            Me.BannerSeperatorGroupBox.TabStop = False
            '
            'fraWelcomePanel
            '
            Me.fraWelcomePanel.Controls.Add(Me.lblWelcomedescription)
            Me.fraWelcomePanel.Controls.Add(Me.lblWelcomeTitle)
            Me.fraWelcomePanel.Dock = System.Windows.Forms.DockStyle.Fill
            Me.fraWelcomePanel.Location = New System.Drawing.Point(195, 0)
            Me.fraWelcomePanel.Margin = New System.Windows.Forms.Padding(0)
            Me.fraWelcomePanel.Name = "fraWelcomePanel"
            Me.fraWelcomePanel.Padding = New System.Windows.Forms.Padding(5)
            Me.fraWelcomePanel.Size = New System.Drawing.Size(448, 329)
            Me.fraWelcomePanel.TabIndex = 13
            '
            'lblWelcomedescription
            '
            Me.lblWelcomedescription.BackColor = System.Drawing.Color.Transparent
            Me.lblWelcomedescription.Location = New System.Drawing.Point(28, 70)
            Me.lblWelcomedescription.Name = "lblWelcomedescription"
            Me.lblWelcomedescription.Size = New System.Drawing.Size(392, 53)
            Me.lblWelcomedescription.TabIndex = 1
            Me.lblWelcomedescription.Text = "This wizard helps you manage the export task settings."
            '
            'lblWelcomeTitle
            '
            Me.lblWelcomeTitle.BackColor = System.Drawing.Color.Transparent
            Me.lblWelcomeTitle.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblWelcomeTitle.Location = New System.Drawing.Point(8, 37)
            Me.lblWelcomeTitle.Name = "lblWelcomeTitle"
            Me.lblWelcomeTitle.Size = New System.Drawing.Size(383, 33)
            Me.lblWelcomeTitle.TabIndex = 0
            Me.lblWelcomeTitle.Text = "Welcome to ADChangeTracker Built-in Reports Wizard"
            '
            'WelComeView
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.fraWelcomePanel)
            Me.Controls.Add(Me.fraWelcomeImage)
            Me.Name = "WelComeView"
            Me.Size = New System.Drawing.Size(643, 329)
            Me.fraWelcomeImage.ResumeLayout(False)
            Me.fraWelcomeImage.PerformLayout()
            CType(Me.WelcomePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
            Me.fraWelcomePanel.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub
    End Class
End Namespace
