Namespace Configuration
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SearchEventsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SearchEventsForm))
        Me.SaveButton = New System.Windows.Forms.Button
        Me.SavedSearchComboBox = New System.Windows.Forms.ComboBox
        Me.DomainsListView = New System.Windows.Forms.ListView
        Me.lblSelectDomains = New System.Windows.Forms.Label
        Me.ShowOnlyLabel = New System.Windows.Forms.Label
        Me.ToDatePicker = New System.Windows.Forms.DateTimePicker
        Me.lblSpecifyDate = New System.Windows.Forms.Label
        Me.ToLabel = New System.Windows.Forms.Label
        Me.RemoveButton = New System.Windows.Forms.Button
        Me.OptionsGroupBox = New System.Windows.Forms.GroupBox
        Me.HeaderPanel = New System.Windows.Forms.Panel
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.InfoPictureBox = New System.Windows.Forms.PictureBox
        Me.ButtonTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel
        Me.CancelButton = New System.Windows.Forms.Button
        Me.ResetButton = New System.Windows.Forms.Button
        Me.GenerateButton = New System.Windows.Forms.Button
        Me.FromDatePicker = New System.Windows.Forms.DateTimePicker
        Me.EventIdListView = New System.Windows.Forms.ListView
        Me.Label5 = New System.Windows.Forms.Label
        Me.AllDatesRadioButton = New System.Windows.Forms.RadioButton
        Me.DateRangeRadioButton = New System.Windows.Forms.RadioButton
        Me.HeaderPanel.SuspendLayout()
        CType(Me.InfoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ButtonTableLayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'SaveButton
        '
        Me.SaveButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.SaveButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.SaveButton.Image = CType(resources.GetObject("btnSave.Image"), System.Drawing.Image)
        Me.SaveButton.Location = New System.Drawing.Point(360, 57)
        Me.SaveButton.Name = "btnSave"
        Me.SaveButton.Size = New System.Drawing.Size(23, 23)
        Me.SaveButton.TabIndex = 7
        '
        'SavedSearchComboBox
        '
        Me.SavedSearchComboBox.FormattingEnabled = True
        Me.SavedSearchComboBox.Location = New System.Drawing.Point(104, 57)
        Me.SavedSearchComboBox.Name = "cboSavedSearch"
        Me.SavedSearchComboBox.Size = New System.Drawing.Size(250, 21)
        Me.SavedSearchComboBox.TabIndex = 6
        '
        'DomainsListView
        '
        Me.DomainsListView.Location = New System.Drawing.Point(104, 233)
        Me.DomainsListView.Name = "lvwDomains"
        Me.DomainsListView.Size = New System.Drawing.Size(250, 75)
        Me.DomainsListView.TabIndex = 14
        Me.DomainsListView.UseCompatibleStateImageBehavior = False
        Me.DomainsListView.View = System.Windows.Forms.View.List
        '
        'lblSelectDomains
        '
        Me.lblSelectDomains.AutoSize = True
        Me.lblSelectDomains.BackColor = System.Drawing.SystemColors.Control
        Me.lblSelectDomains.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelectDomains.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectDomains.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSelectDomains.Location = New System.Drawing.Point(9, 233)
        Me.lblSelectDomains.Name = "lblSelectDomains"
        Me.lblSelectDomains.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelectDomains.Size = New System.Drawing.Size(54, 13)
        Me.lblSelectDomains.TabIndex = 4
        Me.lblSelectDomains.Text = "Domains: "
        '
        'ShowOnlyLabel
        '
        Me.ShowOnlyLabel.AutoSize = True
        Me.ShowOnlyLabel.Location = New System.Drawing.Point(9, 140)
        Me.ShowOnlyLabel.Name = "lblShowOnly"
        Me.ShowOnlyLabel.Size = New System.Drawing.Size(57, 13)
        Me.ShowOnlyLabel.TabIndex = 3
        Me.ShowOnlyLabel.Text = "Event IDs:"
        '
        'ToDatePicker
        '
        Me.ToDatePicker.CustomFormat = "MM/dd/yyyy"
        Me.ToDatePicker.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.ToDatePicker.Location = New System.Drawing.Point(274, 110)
        Me.ToDatePicker.Name = "dtpToDate"
        Me.ToDatePicker.Size = New System.Drawing.Size(80, 21)
        Me.ToDatePicker.TabIndex = 12
        '
        'lblSpecifyDate
        '
        Me.lblSpecifyDate.BackColor = System.Drawing.SystemColors.Control
        Me.lblSpecifyDate.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSpecifyDate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSpecifyDate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSpecifyDate.Location = New System.Drawing.Point(9, 86)
        Me.lblSpecifyDate.Name = "lblSpecifyDate"
        Me.lblSpecifyDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSpecifyDate.Size = New System.Drawing.Size(79, 15)
        Me.lblSpecifyDate.TabIndex = 2
        Me.lblSpecifyDate.Text = "Date range:"
        '
        'ToLabel
        '
        Me.ToLabel.AutoSize = True
        Me.ToLabel.BackColor = System.Drawing.SystemColors.Control
        Me.ToLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ToLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ToLabel.Location = New System.Drawing.Point(247, 113)
        Me.ToLabel.Name = "lblTo"
        Me.ToLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ToLabel.Size = New System.Drawing.Size(23, 13)
        Me.ToLabel.TabIndex = 64
        Me.ToLabel.Text = "To:"
        '
        'RemoveButton
        '
        Me.RemoveButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.RemoveButton.Image = CType(resources.GetObject("btnRemove.Image"), System.Drawing.Image)
        Me.RemoveButton.Location = New System.Drawing.Point(389, 57)
        Me.RemoveButton.Name = "btnRemove"
        Me.RemoveButton.Size = New System.Drawing.Size(23, 23)
        Me.RemoveButton.TabIndex = 8
        Me.RemoveButton.Text = "   "
        '
        'OptionsGroupBox
        '
        Me.OptionsGroupBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.OptionsGroupBox.Location = New System.Drawing.Point(0, 48)
        Me.OptionsGroupBox.Name = "GroupBox1"
        Me.OptionsGroupBox.Size = New System.Drawing.Size(419, 3)
        Me.OptionsGroupBox.TabIndex = 59
        Me.OptionsGroupBox.TabStop = False
        Me.OptionsGroupBox.Text = "GroupBox1"
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BackColor = System.Drawing.Color.Transparent
        Me.HeaderPanel.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.HeaderPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.HeaderPanel.Controls.Add(Me.DescriptionLabel)
        Me.HeaderPanel.Controls.Add(Me.InfoPictureBox)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "Panel1"
        Me.HeaderPanel.Size = New System.Drawing.Size(419, 48)
        Me.HeaderPanel.TabIndex = 58
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Location = New System.Drawing.Point(64, 6)
        Me.DescriptionLabel.Name = "Label1"
        Me.DescriptionLabel.Size = New System.Drawing.Size(355, 37)
        Me.DescriptionLabel.TabIndex = 2
        Me.DescriptionLabel.Text = "Search for Event ID details by specifying a suitable criteria using date range an" & _
            "d domains."
        '
        'InfoPictureBox
        '
        Me.InfoPictureBox.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.InfoPictureBox.Location = New System.Drawing.Point(9, 2)
        Me.InfoPictureBox.Name = "PictureBox2"
        Me.InfoPictureBox.Size = New System.Drawing.Size(47, 43)
        Me.InfoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.InfoPictureBox.TabIndex = 6
        Me.InfoPictureBox.TabStop = False
        '
        'ButtonTableLayoutPanel
        '
        Me.ButtonTableLayoutPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonTableLayoutPanel.ColumnCount = 3
        Me.ButtonTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ButtonTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ButtonTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ButtonTableLayoutPanel.Controls.Add(Me.CancelButton, 2, 0)
        Me.ButtonTableLayoutPanel.Controls.Add(Me.ResetButton, 0, 0)
        Me.ButtonTableLayoutPanel.Controls.Add(Me.GenerateButton, 1, 0)
        Me.ButtonTableLayoutPanel.Location = New System.Drawing.Point(173, 314)
        Me.ButtonTableLayoutPanel.Name = "TableLayoutPanel1"
        Me.ButtonTableLayoutPanel.RowCount = 1
        Me.ButtonTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ButtonTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.ButtonTableLayoutPanel.Size = New System.Drawing.Size(246, 29)
        Me.ButtonTableLayoutPanel.TabIndex = 81
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(167, 3)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 18
        Me.CancelButton.Text = "&Cancel"
        '
        'ResetButton
        '
        Me.ResetButton.Location = New System.Drawing.Point(3, 3)
        Me.ResetButton.Name = "btnReset"
        Me.ResetButton.Size = New System.Drawing.Size(75, 23)
        Me.ResetButton.TabIndex = 16
        Me.ResetButton.Text = "&Reset"
        Me.ResetButton.UseVisualStyleBackColor = True
        '
        'GenerateButton
        '
        Me.GenerateButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.GenerateButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.GenerateButton.Location = New System.Drawing.Point(85, 3)
        Me.GenerateButton.Name = "btnGenerate"
        Me.GenerateButton.Size = New System.Drawing.Size(75, 23)
        Me.GenerateButton.TabIndex = 17
        Me.GenerateButton.Text = "&Generate"
        '
        'FromDatePicker
        '
        Me.FromDatePicker.CustomFormat = "MM/dd/yyyy"
        Me.FromDatePicker.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FromDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.FromDatePicker.Location = New System.Drawing.Point(161, 110)
        Me.FromDatePicker.Name = "dtpFromDate"
        Me.FromDatePicker.Size = New System.Drawing.Size(80, 21)
        Me.FromDatePicker.TabIndex = 11
        '
        'EventIdListView
        '
        Me.EventIdListView.Location = New System.Drawing.Point(104, 140)
        Me.EventIdListView.Name = "lstEventID"
        Me.EventIdListView.Size = New System.Drawing.Size(250, 85)
        Me.EventIdListView.TabIndex = 13
        Me.EventIdListView.UseCompatibleStateImageBehavior = False
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(9, 57)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(94, 15)
        Me.Label5.TabIndex = 82
        Me.Label5.Text = "Template Name:"
        '
        'AllDatesRadioButton
        '
        Me.AllDatesRadioButton.AutoSize = True
        Me.AllDatesRadioButton.Checked = True
        Me.AllDatesRadioButton.Location = New System.Drawing.Point(104, 86)
        Me.AllDatesRadioButton.Name = "optAllDates"
        Me.AllDatesRadioButton.Size = New System.Drawing.Size(195, 17)
        Me.AllDatesRadioButton.TabIndex = 9
        Me.AllDatesRadioButton.TabStop = True
        Me.AllDatesRadioButton.Text = "All dates in the application database"
        Me.AllDatesRadioButton.UseVisualStyleBackColor = True
        '
        'DateRangeRadioButton
        '
        Me.DateRangeRadioButton.AutoSize = True
        Me.DateRangeRadioButton.Location = New System.Drawing.Point(104, 110)
        Me.DateRangeRadioButton.Name = "optDateRange"
        Me.DateRangeRadioButton.Size = New System.Drawing.Size(51, 17)
        Me.DateRangeRadioButton.TabIndex = 10
        Me.DateRangeRadioButton.Text = "From:"
        Me.DateRangeRadioButton.UseVisualStyleBackColor = True
        '
        'frmSearchEvents
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(419, 349)
        Me.Controls.Add(Me.DateRangeRadioButton)
        Me.Controls.Add(Me.AllDatesRadioButton)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.EventIdListView)
        Me.Controls.Add(Me.ButtonTableLayoutPanel)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.SavedSearchComboBox)
        Me.Controls.Add(Me.DomainsListView)
        Me.Controls.Add(Me.lblSelectDomains)
        Me.Controls.Add(Me.ShowOnlyLabel)
        Me.Controls.Add(Me.ToDatePicker)
        Me.Controls.Add(Me.FromDatePicker)
        Me.Controls.Add(Me.lblSpecifyDate)
        Me.Controls.Add(Me.ToLabel)
        Me.Controls.Add(Me.RemoveButton)
        Me.Controls.Add(Me.OptionsGroupBox)
        Me.Controls.Add(Me.HeaderPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSearchEvents"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Search Events"
        Me.HeaderPanel.ResumeLayout(False)
        Me.HeaderPanel.PerformLayout()
        CType(Me.InfoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ButtonTableLayoutPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents SavedSearchComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents DomainsListView As System.Windows.Forms.ListView
    Public WithEvents lblSelectDomains As System.Windows.Forms.Label
    Friend WithEvents ShowOnlyLabel As System.Windows.Forms.Label
    Friend WithEvents ToDatePicker As System.Windows.Forms.DateTimePicker
    Public WithEvents lblSpecifyDate As System.Windows.Forms.Label
    Public WithEvents ToLabel As System.Windows.Forms.Label
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents OptionsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents InfoPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents ButtonTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GenerateButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents FromDatePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents EventIdListView As System.Windows.Forms.ListView
    Public WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents AllDatesRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents DateRangeRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ResetButton As System.Windows.Forms.Button
End Class
End Namespace
