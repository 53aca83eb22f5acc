Namespace Configuration
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeliverySelectionView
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DeliverySelectionView))
        Me.cmdPageSetup = New System.Windows.Forms.Button
        Me.chkZip = New System.Windows.Forms.CheckBox
        Me.txtToAddress = New System.Windows.Forms.RichTextBox
        Me.rdbExportTIFF = New System.Windows.Forms.RadioButton
        Me.rdbExportXLS = New System.Windows.Forms.RadioButton
        Me.rdbExportPDF = New System.Windows.Forms.RadioButton
        Me.rdbExportCSV = New System.Windows.Forms.RadioButton
        Me.rdbExportMDB = New System.Windows.Forms.RadioButton
        Me.rdbExportHTML = New System.Windows.Forms.RadioButton
        Me.chkExportToTimeStampFolder = New System.Windows.Forms.CheckBox
        Me.ChkPrint = New System.Windows.Forms.CheckBox
        Me.ChkExport = New System.Windows.Forms.CheckBox
        Me.cboPrinters = New System.Windows.Forms.ComboBox
        Me.txtExportPath = New System.Windows.Forms.TextBox
        Me.CmdBrowse = New System.Windows.Forms.Button
        Me.lblPrinter = New System.Windows.Forms.Label
        Me.lblExportPath = New System.Windows.Forms.Label
        Me.lblExportType = New System.Windows.Forms.Label
        Me.cmdAdditionalEmailSettings = New System.Windows.Forms.Button
        Me.CheckNameButton = New System.Windows.Forms.Button
        Me.cboFileFormats = New System.Windows.Forms.ComboBox
        Me.lblToAddress = New System.Windows.Forms.Label
        Me.lblFileFormat = New System.Windows.Forms.Label
        Me.chkEmail = New System.Windows.Forms.CheckBox
        Me.TimestampHelp = New System.Windows.Forms.Button
        Me.dlgPageSetup = New System.Windows.Forms.PageSetupDialog
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtSMTPServer = New System.Windows.Forms.RichTextBox
        Me.lblSMTPServer = New System.Windows.Forms.Label
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdPageSetup
        '
        Me.cmdPageSetup.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPageSetup.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPageSetup.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPageSetup.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPageSetup.Location = New System.Drawing.Point(399, 0)
        Me.cmdPageSetup.Name = "cmdPageSetup"
        Me.cmdPageSetup.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPageSetup.Size = New System.Drawing.Size(153, 28)
        Me.cmdPageSetup.TabIndex = 77
        Me.cmdPageSetup.Text = "Pa&ge Setup for Print && Export"
        Me.cmdPageSetup.UseVisualStyleBackColor = False
        '
        'chkZip
        '
        Me.chkZip.AutoSize = True
        Me.chkZip.Checked = True
        Me.chkZip.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkZip.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkZip.Location = New System.Drawing.Point(215, 246)
        Me.chkZip.Name = "chkZip"
        Me.chkZip.Size = New System.Drawing.Size(150, 17)
        Me.chkZip.TabIndex = 76
        Me.chkZip.Text = "&Compress the attachment"
        Me.chkZip.UseVisualStyleBackColor = True
        '
        'txtToAddress
        '
        Me.txtToAddress.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtToAddress.Location = New System.Drawing.Point(120, 217)
        Me.txtToAddress.Name = "txtToAddress"
        Me.txtToAddress.Size = New System.Drawing.Size(273, 22)
        Me.txtToAddress.TabIndex = 75
        Me.txtToAddress.Text = ""
        '
        'rdbExportTIFF
        '
        Me.rdbExportTIFF.AutoSize = True
        Me.rdbExportTIFF.Location = New System.Drawing.Point(398, 57)
        Me.rdbExportTIFF.Name = "rdbExportTIFF"
        Me.rdbExportTIFF.Size = New System.Drawing.Size(47, 17)
        Me.rdbExportTIFF.TabIndex = 63
        Me.rdbExportTIFF.Text = "&TIFF"
        Me.rdbExportTIFF.UseVisualStyleBackColor = True
        '
        'rdbExportXLS
        '
        Me.rdbExportXLS.AutoSize = True
        Me.rdbExportXLS.Location = New System.Drawing.Point(347, 57)
        Me.rdbExportXLS.Name = "rdbExportXLS"
        Me.rdbExportXLS.Size = New System.Drawing.Size(45, 17)
        Me.rdbExportXLS.TabIndex = 62
        Me.rdbExportXLS.Text = "&XLS"
        Me.rdbExportXLS.UseVisualStyleBackColor = True
        '
        'rdbExportPDF
        '
        Me.rdbExportPDF.AutoSize = True
        Me.rdbExportPDF.Location = New System.Drawing.Point(293, 57)
        Me.rdbExportPDF.Name = "rdbExportPDF"
        Me.rdbExportPDF.Size = New System.Drawing.Size(46, 17)
        Me.rdbExportPDF.TabIndex = 61
        Me.rdbExportPDF.Text = "&PDF"
        Me.rdbExportPDF.UseVisualStyleBackColor = True
        '
        'rdbExportCSV
        '
        Me.rdbExportCSV.AutoSize = True
        Me.rdbExportCSV.Location = New System.Drawing.Point(243, 57)
        Me.rdbExportCSV.Name = "rdbExportCSV"
        Me.rdbExportCSV.Size = New System.Drawing.Size(46, 17)
        Me.rdbExportCSV.TabIndex = 60
        Me.rdbExportCSV.Text = "&CSV"
        Me.rdbExportCSV.UseVisualStyleBackColor = True
        '
        'rdbExportMDB
        '
        Me.rdbExportMDB.AutoSize = True
        Me.rdbExportMDB.Location = New System.Drawing.Point(188, 57)
        Me.rdbExportMDB.Name = "rdbExportMDB"
        Me.rdbExportMDB.Size = New System.Drawing.Size(49, 17)
        Me.rdbExportMDB.TabIndex = 59
        Me.rdbExportMDB.Text = "&MDB"
        Me.rdbExportMDB.UseVisualStyleBackColor = True
        '
        'rdbExportHTML
        '
        Me.rdbExportHTML.AutoSize = True
        Me.rdbExportHTML.Location = New System.Drawing.Point(128, 57)
        Me.rdbExportHTML.Name = "rdbExportHTML"
        Me.rdbExportHTML.Size = New System.Drawing.Size(55, 17)
        Me.rdbExportHTML.TabIndex = 58
        Me.rdbExportHTML.Text = "&HTML"
        Me.rdbExportHTML.UseVisualStyleBackColor = True
        '
        'chkExportToTimeStampFolder
        '
        Me.chkExportToTimeStampFolder.AutoSize = True
        Me.chkExportToTimeStampFolder.BackColor = System.Drawing.SystemColors.Control
        Me.chkExportToTimeStampFolder.Checked = True
        Me.chkExportToTimeStampFolder.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkExportToTimeStampFolder.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkExportToTimeStampFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkExportToTimeStampFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkExportToTimeStampFolder.Location = New System.Drawing.Point(54, 87)
        Me.chkExportToTimeStampFolder.Name = "chkExportToTimeStampFolder"
        Me.chkExportToTimeStampFolder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkExportToTimeStampFolder.Size = New System.Drawing.Size(191, 17)
        Me.chkExportToTimeStampFolder.TabIndex = 64
        Me.chkExportToTimeStampFolder.Text = "E&xport to time-stamped sub-folder"
        Me.chkExportToTimeStampFolder.UseVisualStyleBackColor = False
        '
        'ChkPrint
        '
        Me.ChkPrint.AutoSize = True
        Me.ChkPrint.BackColor = System.Drawing.SystemColors.Control
        Me.ChkPrint.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkPrint.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkPrint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkPrint.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkPrint.Location = New System.Drawing.Point(12, 115)
        Me.ChkPrint.Name = "ChkPrint"
        Me.ChkPrint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkPrint.Size = New System.Drawing.Size(48, 17)
        Me.ChkPrint.TabIndex = 66
        Me.ChkPrint.Text = "&Print"
        Me.ChkPrint.UseVisualStyleBackColor = False
        '
        'ChkExport
        '
        Me.ChkExport.BackColor = System.Drawing.SystemColors.Control
        Me.ChkExport.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkExport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkExport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkExport.Location = New System.Drawing.Point(12, 6)
        Me.ChkExport.Name = "ChkExport"
        Me.ChkExport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkExport.Size = New System.Drawing.Size(71, 19)
        Me.ChkExport.TabIndex = 53
        Me.ChkExport.Text = "&Export"
        Me.ChkExport.UseVisualStyleBackColor = False
        '
        'cboPrinters
        '
        Me.cboPrinters.BackColor = System.Drawing.SystemColors.Window
        Me.cboPrinters.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboPrinters.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPrinters.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboPrinters.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboPrinters.Items.AddRange(New Object() {"HTML", "XML", "MDB", "CSV"})
        Me.cboPrinters.Location = New System.Drawing.Point(120, 141)
        Me.cboPrinters.Name = "cboPrinters"
        Me.cboPrinters.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboPrinters.Size = New System.Drawing.Size(300, 21)
        Me.cboPrinters.TabIndex = 68
        '
        'txtExportPath
        '
        Me.txtExportPath.AcceptsReturn = True
        Me.txtExportPath.BackColor = System.Drawing.SystemColors.Window
        Me.txtExportPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtExportPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtExportPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtExportPath.Location = New System.Drawing.Point(129, 29)
        Me.txtExportPath.MaxLength = 0
        Me.txtExportPath.Name = "txtExportPath"
        Me.txtExportPath.ReadOnly = True
        Me.txtExportPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtExportPath.Size = New System.Drawing.Size(263, 20)
        Me.txtExportPath.TabIndex = 55
        '
        'CmdBrowse
        '
        Me.CmdBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.CmdBrowse.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdBrowse.Location = New System.Drawing.Point(398, 29)
        Me.CmdBrowse.Name = "CmdBrowse"
        Me.CmdBrowse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdBrowse.Size = New System.Drawing.Size(31, 22)
        Me.CmdBrowse.TabIndex = 56
        Me.CmdBrowse.Text = "..."
        Me.CmdBrowse.UseVisualStyleBackColor = False
        '
        'lblPrinter
        '
        Me.lblPrinter.AutoSize = True
        Me.lblPrinter.BackColor = System.Drawing.SystemColors.Control
        Me.lblPrinter.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPrinter.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrinter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPrinter.Location = New System.Drawing.Point(39, 144)
        Me.lblPrinter.Name = "lblPrinter"
        Me.lblPrinter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPrinter.Size = New System.Drawing.Size(74, 13)
        Me.lblPrinter.TabIndex = 67
        Me.lblPrinter.Text = "Printer Name: "
        '
        'lblExportPath
        '
        Me.lblExportPath.AutoSize = True
        Me.lblExportPath.BackColor = System.Drawing.SystemColors.Control
        Me.lblExportPath.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblExportPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExportPath.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblExportPath.Location = New System.Drawing.Point(54, 29)
        Me.lblExportPath.Name = "lblExportPath"
        Me.lblExportPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblExportPath.Size = New System.Drawing.Size(71, 13)
        Me.lblExportPath.TabIndex = 54
        Me.lblExportPath.Text = "Export Path : "
        Me.lblExportPath.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblExportType
        '
        Me.lblExportType.AutoSize = True
        Me.lblExportType.BackColor = System.Drawing.SystemColors.Control
        Me.lblExportType.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblExportType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExportType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblExportType.Location = New System.Drawing.Point(51, 59)
        Me.lblExportType.Name = "lblExportType"
        Me.lblExportType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblExportType.Size = New System.Drawing.Size(75, 13)
        Me.lblExportType.TabIndex = 57
        Me.lblExportType.Text = "Export Format:"
        Me.lblExportType.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdAdditionalEmailSettings
        '
        Me.cmdAdditionalEmailSettings.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAdditionalEmailSettings.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAdditionalEmailSettings.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAdditionalEmailSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAdditionalEmailSettings.Location = New System.Drawing.Point(399, 241)
        Me.cmdAdditionalEmailSettings.Name = "cmdAdditionalEmailSettings"
        Me.cmdAdditionalEmailSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAdditionalEmailSettings.Size = New System.Drawing.Size(156, 25)
        Me.cmdAdditionalEmailSettings.TabIndex = 72
        Me.cmdAdditionalEmailSettings.Text = "&Message Settings"
        Me.cmdAdditionalEmailSettings.UseVisualStyleBackColor = False
        '
        'CheckNameButton
        '
        Me.CheckNameButton.BackColor = System.Drawing.SystemColors.Control
        Me.CheckNameButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.CheckNameButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckNameButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckNameButton.Image = CType(resources.GetObject("CheckNameButton.Image"), System.Drawing.Image)
        Me.CheckNameButton.Location = New System.Drawing.Point(399, 216)
        Me.CheckNameButton.Name = "CheckNameButton"
        Me.CheckNameButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckNameButton.Size = New System.Drawing.Size(30, 25)
        Me.CheckNameButton.TabIndex = 71
        Me.CheckNameButton.UseVisualStyleBackColor = False
        '
        'cboFileFormats
        '
        Me.cboFileFormats.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboFileFormats.BackColor = System.Drawing.SystemColors.Window
        Me.cboFileFormats.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboFileFormats.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFileFormats.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboFileFormats.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboFileFormats.Items.AddRange(New Object() {"HTML", "XLS", "PDF", "CSV", "MDB", "TIFF"})
        Me.cboFileFormats.Location = New System.Drawing.Point(120, 243)
        Me.cboFileFormats.Name = "cboFileFormats"
        Me.cboFileFormats.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboFileFormats.Size = New System.Drawing.Size(88, 21)
        Me.cboFileFormats.TabIndex = 74
        '
        'lblToAddress
        '
        Me.lblToAddress.AutoSize = True
        Me.lblToAddress.BackColor = System.Drawing.SystemColors.Control
        Me.lblToAddress.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblToAddress.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblToAddress.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblToAddress.Location = New System.Drawing.Point(39, 220)
        Me.lblToAddress.Name = "lblToAddress"
        Me.lblToAddress.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblToAddress.Size = New System.Drawing.Size(67, 13)
        Me.lblToAddress.TabIndex = 70
        Me.lblToAddress.Text = "To Address: "
        '
        'lblFileFormat
        '
        Me.lblFileFormat.AutoSize = True
        Me.lblFileFormat.BackColor = System.Drawing.SystemColors.Control
        Me.lblFileFormat.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFileFormat.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFileFormat.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFileFormat.Location = New System.Drawing.Point(39, 250)
        Me.lblFileFormat.Name = "lblFileFormat"
        Me.lblFileFormat.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFileFormat.Size = New System.Drawing.Size(64, 13)
        Me.lblFileFormat.TabIndex = 73
        Me.lblFileFormat.Text = "File Format: "
        '
        'chkEmail
        '
        Me.chkEmail.AutoSize = True
        Me.chkEmail.BackColor = System.Drawing.SystemColors.Control
        Me.chkEmail.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkEmail.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEmail.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkEmail.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me.chkEmail.Location = New System.Drawing.Point(12, 169)
        Me.chkEmail.Name = "chkEmail"
        Me.chkEmail.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkEmail.Size = New System.Drawing.Size(54, 17)
        Me.chkEmail.TabIndex = 69
        Me.chkEmail.Text = "&E-mail"
        Me.chkEmail.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkEmail.UseVisualStyleBackColor = False
        '
        'TimestampHelp
        '
        Me.TimestampHelp.AutoSize = True
        Me.TimestampHelp.BackColor = System.Drawing.SystemColors.Control
        Me.TimestampHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TimestampHelp.FlatAppearance.BorderSize = 0
        Me.TimestampHelp.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.TimestampHelp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.TimestampHelp.Image = CType(resources.GetObject("TimestampHelp.Image"), System.Drawing.Image)
        Me.TimestampHelp.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.TimestampHelp.Location = New System.Drawing.Point(244, 87)
        Me.TimestampHelp.Name = "TimestampHelp"
        Me.TimestampHelp.Size = New System.Drawing.Size(22, 22)
        Me.TimestampHelp.TabIndex = 65
        Me.TimestampHelp.UseVisualStyleBackColor = False
        '
        'txtSMTPServer
        '
        Me.txtSMTPServer.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSMTPServer.Location = New System.Drawing.Point(120, 189)
        Me.txtSMTPServer.Name = "txtSMTPServer"
        Me.txtSMTPServer.Size = New System.Drawing.Size(273, 22)
        Me.txtSMTPServer.TabIndex = 79
        Me.txtSMTPServer.Text = ""
        '
        'lblSMTPServer
        '
        Me.lblSMTPServer.AutoSize = True
        Me.lblSMTPServer.BackColor = System.Drawing.SystemColors.Control
        Me.lblSMTPServer.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSMTPServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSMTPServer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSMTPServer.Location = New System.Drawing.Point(39, 192)
        Me.lblSMTPServer.Name = "lblSMTPServer"
        Me.lblSMTPServer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSMTPServer.Size = New System.Drawing.Size(80, 13)
        Me.lblSMTPServer.TabIndex = 78
        Me.lblSMTPServer.Text = "&SMTP Server : "
        '
        'DeliverySelectionView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtSMTPServer)
        Me.Controls.Add(Me.lblSMTPServer)
        Me.Controls.Add(Me.cmdPageSetup)
        Me.Controls.Add(Me.chkZip)
        Me.Controls.Add(Me.txtToAddress)
        Me.Controls.Add(Me.rdbExportTIFF)
        Me.Controls.Add(Me.rdbExportXLS)
        Me.Controls.Add(Me.rdbExportPDF)
        Me.Controls.Add(Me.rdbExportCSV)
        Me.Controls.Add(Me.rdbExportMDB)
        Me.Controls.Add(Me.rdbExportHTML)
        Me.Controls.Add(Me.chkExportToTimeStampFolder)
        Me.Controls.Add(Me.ChkPrint)
        Me.Controls.Add(Me.ChkExport)
        Me.Controls.Add(Me.cboPrinters)
        Me.Controls.Add(Me.txtExportPath)
        Me.Controls.Add(Me.CmdBrowse)
        Me.Controls.Add(Me.lblPrinter)
        Me.Controls.Add(Me.lblExportPath)
        Me.Controls.Add(Me.lblExportType)
        Me.Controls.Add(Me.cmdAdditionalEmailSettings)
        Me.Controls.Add(Me.CheckNameButton)
        Me.Controls.Add(Me.cboFileFormats)
        Me.Controls.Add(Me.lblToAddress)
        Me.Controls.Add(Me.lblFileFormat)
        Me.Controls.Add(Me.chkEmail)
        Me.Controls.Add(Me.TimestampHelp)
        Me.Description = "Select suitable delivery option(s) – Export / Print / E-mail change reports. "
        Me.Name = "DeliveryOptionsView"
        Me.Size = New System.Drawing.Size(618, 288)
        Me.Title = "Delivery Options (optional)"
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents cmdPageSetup As System.Windows.Forms.Button
    Friend WithEvents chkZip As System.Windows.Forms.CheckBox
    Friend WithEvents txtToAddress As System.Windows.Forms.RichTextBox
    Friend WithEvents rdbExportTIFF As System.Windows.Forms.RadioButton
    Friend WithEvents rdbExportXLS As System.Windows.Forms.RadioButton
    Friend WithEvents rdbExportPDF As System.Windows.Forms.RadioButton
    Friend WithEvents rdbExportCSV As System.Windows.Forms.RadioButton
    Friend WithEvents rdbExportMDB As System.Windows.Forms.RadioButton
    Friend WithEvents rdbExportHTML As System.Windows.Forms.RadioButton
    Public WithEvents chkExportToTimeStampFolder As System.Windows.Forms.CheckBox
    Public WithEvents ChkPrint As System.Windows.Forms.CheckBox
    Public WithEvents ChkExport As System.Windows.Forms.CheckBox
    Public WithEvents cboPrinters As System.Windows.Forms.ComboBox
    Public WithEvents txtExportPath As System.Windows.Forms.TextBox
    Public WithEvents CmdBrowse As System.Windows.Forms.Button
    Public WithEvents lblPrinter As System.Windows.Forms.Label
    Public WithEvents lblExportPath As System.Windows.Forms.Label
    Public WithEvents lblExportType As System.Windows.Forms.Label
    Public WithEvents cmdAdditionalEmailSettings As System.Windows.Forms.Button
    Public WithEvents CheckNameButton As System.Windows.Forms.Button
    Public WithEvents cboFileFormats As System.Windows.Forms.ComboBox
    Public WithEvents lblToAddress As System.Windows.Forms.Label
    Public WithEvents lblFileFormat As System.Windows.Forms.Label
    Public WithEvents chkEmail As System.Windows.Forms.CheckBox
    Friend WithEvents TimestampHelp As System.Windows.Forms.Button
    Friend WithEvents dlgPageSetup As System.Windows.Forms.PageSetupDialog
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents txtSMTPServer As System.Windows.Forms.RichTextBox
    Public WithEvents lblSMTPServer As System.Windows.Forms.Label

End Class
End Namespace
