Namespace Configuration
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class TipsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TipsForm))
        Me.TipText = New System.Windows.Forms.RichTextBox
        Me._picTip = New System.Windows.Forms.Panel
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.OkButton = New System.Windows.Forms.Button
        Me.ShowTipCheckBox = New System.Windows.Forms.CheckBox
        Me.ContentPanel = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.ContentPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'rtxtTip
        '
        Me.TipText.BackColor = System.Drawing.SystemColors.Info
        Me.TipText.Location = New System.Drawing.Point(6, 139)
        Me.TipText.Name = "rtxtTip"
        Me.TipText.ReadOnly = True
        Me.TipText.Size = New System.Drawing.Size(486, 269)
        Me.TipText.TabIndex = 11
        Me.TipText.Text = ""
        '
        'picTip
        '
        Me._picTip.BackColor = System.Drawing.Color.Transparent
        Me._picTip.BackgroundImage = CType(resources.GetObject("picTip.BackgroundImage"), System.Drawing.Image)
        Me._picTip.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me._picTip.Cursor = System.Windows.Forms.Cursors.Default
        Me._picTip.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._picTip.ForeColor = System.Drawing.SystemColors.ControlText
        Me._picTip.Location = New System.Drawing.Point(3, 3)
        Me._picTip.Name = "picTip"
        Me._picTip.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._picTip.Size = New System.Drawing.Size(34, 34)
        Me._picTip.TabIndex = 9
        Me._picTip.TabStop = True
        '
        'lblDescription
        '
        Me.DescriptionLabel.BackColor = System.Drawing.Color.Transparent
        Me.DescriptionLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescriptionLabel.Location = New System.Drawing.Point(3, 40)
        Me.DescriptionLabel.Name = "lblDescription"
        Me.DescriptionLabel.Size = New System.Drawing.Size(490, 92)
        Me.DescriptionLabel.TabIndex = 7
        Me.DescriptionLabel.Text = resources.GetString("lblDescription.Text")
        '
        'btnOk
        '
        Me.OkButton.Location = New System.Drawing.Point(417, 414)
        Me.OkButton.Name = "btnOk"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 13
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'chkShowTip
        '
        Me.ShowTipCheckBox.AutoSize = True
        Me.ShowTipCheckBox.Location = New System.Drawing.Point(3, 414)
        Me.ShowTipCheckBox.Name = "chkShowTip"
        Me.ShowTipCheckBox.Size = New System.Drawing.Size(179, 17)
        Me.ShowTipCheckBox.TabIndex = 12
        Me.ShowTipCheckBox.Text = "&Do not show this message again"
        Me.ShowTipCheckBox.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.ContentPanel.Controls.Add(Me._picTip)
        Me.ContentPanel.Controls.Add(Me.DescriptionLabel)
        Me.ContentPanel.Controls.Add(Me.Label1)
        Me.ContentPanel.Location = New System.Drawing.Point(3, 4)
        Me.ContentPanel.Name = "Panel1"
        Me.ContentPanel.Size = New System.Drawing.Size(496, 137)
        Me.ContentPanel.TabIndex = 14
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(43, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(193, 33)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Did you know..."
        '
        'frmTipsWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(499, 443)
        Me.Controls.Add(Me.TipText)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.ShowTipCheckBox)
        Me.Controls.Add(Me.ContentPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmTipsWindow"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Tips"
        Me.ContentPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TipText As System.Windows.Forms.RichTextBox
    Public WithEvents _picTip As System.Windows.Forms.Panel
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents ShowTipCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Public WithEvents Label1 As System.Windows.Forms.Label
End Class
End Namespace
