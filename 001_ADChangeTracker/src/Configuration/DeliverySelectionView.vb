' This is a wizard page where the user chooses how a report is delivered: exported to a folder in
' a chosen format, printed on an installed printer, or e-mailed through an SMTP server. On the
' first load for a settings object, it fills that shared ChangeTrackerSettings from the task's
' stored export rows, or from defaults when none exist. It then pushes those values into the
' controls. The check-box handlers turn each delivery section on or off, and the page-setup and
' additional e-mail dialogs write their results straight back into the settings. Validate checks
' only the e-mail section before the wizard moves on, and Save copies the control values back into
' the settings before the base save runs.
Imports Pelvera.ADChangeTracker.Common
Imports Pelvera.Windows.Application.UI
Imports Pelvera.Windows.Application
Imports System.IO

Namespace Configuration
Partial Friend Class DeliverySelectionView
    Inherits FormView
    Implements Pelvera.Windows.Application.UI.IWizardViewTransition

    ''' <summary>
    ''' This is the source name passed to Utilities.WriteToLog by both logging calls in this view.
    ''' </summary>
    Private Const className As String = "DeliveryOptionsView"

    ''' <summary>
    ''' This is the settings object handed to the constructor. Every load, dialog and save in this
    ''' view reads from or writes to it, and OnLoad assumes it is not Nothing.
    ''' </summary>
    Public _CheckForChangesSettings As ChangeTrackerSettings

    Public Sub New(ByVal ViewName As String, ByVal settings As ChangeTrackerSettings)
        MyBase.New(ViewName)
        InitializeComponent()
        ' The field is set only after InitializeComponent. Handlers raised while the designer code
        ' sets initial control states can therefore see it as Nothing, which
        ' OptionType_CheckedChanged checks for.
        _CheckForChangesSettings = settings
        ' This button is wired here rather than by a Handles clause, so its clicks reach
        ' CheckNameButton_Click only once construction has reached this line.
        AddHandler CheckNameButton.Click, AddressOf CheckNameButton_Click
    End Sub

    Public ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsCancel() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
        ' supports the cancel button
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsFinish() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
        ' forcing the view to support the OK button
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsNext() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
        ' I don't support the Next button, it's disabled
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
        Get
            ' Nothing converted to Boolean is False.
            Return Nothing
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' The loaded flag lives on the shared settings, not on the view. Returning to this page,
        ' or building a new view over the same settings, skips the reload, so values the user
        ' already changed are not overwritten by stored ones.
        With _CheckForChangesSettings
            If Not .blnDeliveryOptionsSettingsLoaded Then
                .blnDeliveryOptionsSettingsLoaded = True
                ' The Boolean that CommonFunctions.LoadTaskJob returns for the task name becomes
                ' the settings' edit-mode flag.
                .mblnIsScheduleTaskEditMode = CommonFunctions.LoadTaskJob(.mstrTaskName)
                LoadCheckForChangesSettings()
            End If

        End With
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' The order is: fill the printer list, read the task's stored rows into the settings (or apply
    ''' defaults), sync the printer controls, then push everything into the controls. Under On Error
    ''' Resume Next, a missing column or a value that fails to convert leaves that one setting as it
    ''' was, and the next statement still runs.
    ''' </summary>
    Private Sub LoadCheckForChangesSettings()
        ' to bind previously stored values, if any
        On Error Resume Next
        ' This must come first. SetControlData selects the saved printer only if its name is
        ' already in cboPrinters, so the list has to be filled beforehand.
        LoadPrinters()

        Dim rows() As DataRow = CommonFunctions.GetExportSettingsforTaskFromXML(_CheckForChangesSettings.mstrTaskName)
        If Not rows Is Nothing AndAlso rows.Length > 0 Then
            Dim idx As Integer
            ' Each row writes the same settings fields, so with several rows the values from the
            ' last row are the ones kept.
            For idx = 0 To rows.Length - 1
                With _CheckForChangesSettings
                    ' CBool works on the stored text of a Boolean such as "True" or "False". Any
                    ' other text raises an error and leaves ExportReport unchanged.
                    .ExportReport = CBool(rows(idx).Item("Export").ToString())
                    .ExportFormat = rows(idx).Item("Export Format").ToString()
                    .ExportPath = rows(idx).Item("Export Path").ToString()
                    ' <added v1.8p2c
                    .ExportToTimeStampFolder = CBool(rows(idx).Item("Create Time Stamp Folder").ToString())

                    .PrintReport = CBool(rows(idx).Item("Print").ToString())
                    .PrinterName = rows(idx).Item("Printer").ToString()

                    '  Added 1.8buildp2 for page setup info
                    If Not String.IsNullOrEmpty(Convert.ToString(rows(idx).Item("Page Height"))) Then
                        ' The column values are Objects converted implicitly to the target types.
                        ' A value that cannot convert is passed over by On Error Resume Next.
                        .PagesSetupInfo._isLandscape = rows(idx).Item("IsLandscape Mode")
                        ' The Margins constructor takes left, right, top and bottom in that order,
                        ' in hundredths of an inch.
                        .PagesSetupInfo._margins = _
                            New Printing.Margins(rows(idx).Item("Page Left Margin"),
                                                 rows(idx).Item("Page Right Margin"),
                                                 rows(idx).Item("Page Top Margin"),
                                                 rows(idx).Item("Page Bottom Margin"))

                        ' A non-Nothing _paperSize is the signal cmdPageSetup_Click uses to
                        ' apply the saved page settings to the dialog.
                        .PagesSetupInfo._paperSize = New Printing.PaperSize
                        .PagesSetupInfo._paperSize.RawKind =
                                     rows(idx).Item("Page Raw Kind")
                        .PagesSetupInfo._paperSize.Width =
                                     rows(idx).Item("Page Width")
                        .PagesSetupInfo._paperSize.Height =
                                     rows(idx).Item("Page Height")
                        .PagesSetupInfo._paperSize.Height =
                                     rows(idx).Item("Page Height")

                        .PagesSetupInfo._paperSourceName =
                                     rows(idx).Item("Paper Source Name")

                    End If


                    .EmailReport = CBool(rows(idx).Item("E-mail").ToString())
                    .EMailAttachFormat = rows(idx).Item("E-mail Format").ToString()
                    .EMailToAddress = rows(idx).Item("To Address").ToString()
                    .EmailFromAddress = rows(idx).Item("From Address").ToString()
                    .EMailSubjectText = rows(idx).Item("Mail Subject").ToString()
                    .EMailBodyText = rows(idx).Item("Mail Body Text").ToString()
                    .SMTPServerName = rows(idx).Item("SMTP Server").ToString()
                    ' The Is Zip Format column becomes the compress flag that SetControlData shows
                    ' in chkZip.
                    .EMailCanCompress = CBool(rows(idx).Item("Is Zip Format").ToString())
                End With
            Next
        Else
            ' These defaults apply when the task has no stored rows. The SMTP server, From and To
            ' addresses are not set here, so when they are empty SetControlData falls back to the
            ' shared SMTP settings.
            With _CheckForChangesSettings
                .ExportFormat = "HTML"
                .PrintReport = False
                .ExportPath = Product.CurrentPath("Export")
                .ExportReport = False
                .PrinterName = String.Empty
                .ExportToTimeStampFolder = True
                .EmailReport = False
                .EMailSubjectText = "Report generated by Active Directory Change Tracker"
                .EMailBodyText = "Please find the attached report generated by ADChangeTracker."
                .EMailAttachFormat = "HTML"
                .EMailCanCompress = False
            End With
        End If
        ' This uses ChkPrint as it stands before SetControlData runs. SetControlData then sets
        ' ChkPrint from PrintReport, and either the CheckedChanged event or its explicit call to
        ' ChkPrint_CheckedChanged brings these controls in line again.
        lblPrinter.Enabled = (ChkPrint.CheckState = CheckState.Checked)
        cboPrinters.Enabled = (ChkPrint.CheckState = CheckState.Checked)
        cboPrinters.BackColor = IIf(cboPrinters.Enabled, SystemColors.Window, SystemColors.Control)
        SetControlData()
    End Sub

    ''' <summary>
    ''' It lists every installed printer and selects the first one, which is also the fallback when
    ''' the saved printer name is absent. With no printers, the whole print section is disabled. It
    ''' also selects the first attachment format as a default that SetControlData may replace.
    ''' Errors are logged and not passed on.
    ''' </summary>
    Private Sub LoadPrinters()
        Dim prn As Object
        Try
            cboPrinters.Items.Clear()
            'Fetching the Installed Printers list and assigning it to PrinterDropdown
            For Each prn In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                cboPrinters.Items.Add(prn)
            Next
            'Selecting the Printer Dropdown
            If cboPrinters.Items.Count Then
                cboPrinters.SelectedIndex = 0
            Else
                ChkPrint.Enabled = False
                ChkPrint.BackColor = SystemColors.Control
                cboPrinters.Enabled = False
                cboPrinters.BackColor = SystemColors.Control
                lblPrinter.Enabled = False
            End If

            ' This gives SaveDeliveryOptionSettings a selected index to read even if no stored
            ' format matches an item.
            If cboFileFormats.Items.Count > 0 Then
                cboFileFormats.SelectedIndex = 0
            End If
        Catch ex As Exception
            Utilities.WriteToLog(className, "LoadPrinters", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' It pushes the settings into the controls. Setting a CheckState to the value it already has
    ''' raises no CheckedChanged. For each section whose box ends up unchecked, the matching handler
    ''' is therefore called directly, so that section cannot stay enabled from the designer
    ''' defaults.
    ''' </summary>
    Private Sub SetControlData()
        With _CheckForChangesSettings
            ChkExport.CheckState = IIf(.ExportReport, CheckState.Checked, CheckState.Unchecked)
            ChkPrint.CheckState = IIf(.PrintReport, CheckState.Checked, CheckState.Unchecked)
            chkEmail.CheckState = IIf(.EmailReport, CheckState.Checked, CheckState.Unchecked)

            txtExportPath.Text = .ExportPath
            chkExportToTimeStampFolder.Checked = .ExportToTimeStampFolder
            ' If PrinterName is empty or names a printer that is no longer installed, the first
            ' printer chosen by LoadPrinters stays selected.
            If cboPrinters.Items.Contains(.PrinterName) Then
                cboPrinters.SelectedItem = .PrinterName
            End If

            ' Checking a radio button raises OptionType_CheckedChanged, which writes the format
            ' back from the button's TabIndex. A format outside these six cases changes no button.
            Select Case .ExportFormat
                Case "HTML" : rdbExportHTML.Checked = True
                Case "MDB" : rdbExportMDB.Checked = True
                Case "CSV" : rdbExportCSV.Checked = True
                Case "PDF" : rdbExportPDF.Checked = True
                Case "XLS" : rdbExportXLS.Checked = True
                Case "TIFF" : rdbExportTIFF.Checked = True

            End Select

            If (ChkExport.CheckState = CheckState.Unchecked) Then
                ChkExport_CheckedChanged(ChkExport, EventArgs.Empty)
            End If

            If (ChkPrint.CheckState = CheckState.Unchecked) Then
                ChkPrint_CheckedChanged(ChkPrint, EventArgs.Empty)
            End If

            txtSMTPServer.Text = .SMTPServerName

            txtToAddress.Text = .EMailToAddress
            cboFileFormats.SelectedItem = .EMailAttachFormat
            chkZip.Checked = .EMailCanCompress
            ' Falls back to the shared SMTP settings only when the server or the From address is
            ' missing. This runs after txtSMTPServer has been filled, so an empty server box takes
            ' the shared server.
            If String.IsNullOrEmpty(.SMTPServerName) OrElse
                String.IsNullOrEmpty(.EmailFromAddress) Then
                CommonFunctions.GetSMTPServerSettingsFromXML(.SMTPServerName,
                                                             .EmailFromAddress)
                If String.IsNullOrEmpty(txtSMTPServer.Text) Then txtSMTPServer.Text = .SMTPServerName
            End If

            If (chkEmail.CheckState = CheckState.Unchecked) Then
                chkEmail_CheckedChanged(chkEmail, EventArgs.Empty)
            End If


        End With
    End Sub

    ''' <summary>
    ''' Besides switching the export controls, this handler marks the view dirty. That also happens
    ''' when SetControlData calls it during load.
    ''' </summary>
    Private Sub ChkExport_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChkExport.CheckedChanged
        Dim bExportPathEnabled As Boolean = (ChkExport.CheckState = CheckState.Checked)

        lblExportPath.Enabled = bExportPathEnabled
        lblExportType.Enabled = bExportPathEnabled

        CmdBrowse.Enabled = bExportPathEnabled
        txtExportPath.Enabled = bExportPathEnabled
        txtExportPath.BackColor = IIf(txtExportPath.Enabled, SystemColors.Window, SystemColors.Control)
        rdbExportHTML.Enabled = bExportPathEnabled
        rdbExportMDB.Enabled = bExportPathEnabled
        rdbExportCSV.Enabled = bExportPathEnabled
        rdbExportPDF.Enabled = bExportPathEnabled
        rdbExportXLS.Enabled = bExportPathEnabled
        rdbExportTIFF.Enabled = bExportPathEnabled

        TimestampHelp.Enabled = bExportPathEnabled
        chkExportToTimeStampFolder.Enabled = bExportPathEnabled
        IsDirty = True
    End Sub

    Private Sub chkEmail_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkEmail.CheckedChanged
        ' Whatever its name, this flag drives only the e-mail section's controls.
        Dim bExportPathEnabled As Boolean = (chkEmail.CheckState = CheckState.Checked)

        lblToAddress.Enabled = bExportPathEnabled
        lblFileFormat.Enabled = bExportPathEnabled
        txtToAddress.Enabled = bExportPathEnabled
        cboFileFormats.Enabled = bExportPathEnabled
        CheckNameButton.Enabled = bExportPathEnabled
        cmdAdditionalEmailSettings.Enabled = bExportPathEnabled
        chkZip.Enabled = bExportPathEnabled
        lblSMTPServer.Enabled = bExportPathEnabled
        txtSMTPServer.Enabled = bExportPathEnabled

        cboFileFormats.BackColor = IIf(bExportPathEnabled, SystemColors.Window, SystemColors.Control)
        ' The To box copies the combo's colour so both e-mail inputs always look the same.
        txtToAddress.BackColor = cboFileFormats.BackColor
    End Sub

    Private Sub ChkPrint_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChkPrint.CheckedChanged
        Dim bPrinterSectionEnabled As Boolean = (ChkPrint.CheckState = CheckState.Checked)

        lblPrinter.Enabled = bPrinterSectionEnabled
        cboPrinters.Enabled = bPrinterSectionEnabled
        cboPrinters.BackColor = IIf(bPrinterSectionEnabled, SystemColors.Window, SystemColors.Control)
    End Sub

    Private Sub CmdBrowse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdBrowse.Click
        Try
            Dim objBrowse As New FolderBrowserDialog()
            ' Cancelling the folder dialog leaves the typed export path untouched. The dialog is
            ' disposed either way once ShowDialog returns.
            If objBrowse.ShowDialog() = DialogResult.OK Then
                txtExportPath.Text = objBrowse.SelectedPath
            End If
            objBrowse.Dispose()
        Catch excep As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The button being unchecked also raises CheckedChanged and is ignored, so only the newly
    ''' checked button sets the format. eventSender is an Object, so Checked and TabIndex are
    ''' resolved at run time.
    ''' </summary>
    Private Sub OptionType_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles rdbExportTIFF.CheckedChanged, rdbExportHTML.CheckedChanged, rdbExportCSV.CheckedChanged, rdbExportXLS.CheckedChanged, rdbExportPDF.CheckedChanged, rdbExportMDB.CheckedChanged
        If CBool(eventSender.Checked) = True Then
            Dim Index As Short = eventSender.TabIndex
            If _CheckForChangesSettings Is Nothing Then Return
            With _CheckForChangesSettings
                ' The format depends on the sender's TabIndex, not its name: 58 gives HTML, 59
                ' MDB, 60 CSV, 61 PDF, 62 XLS and 63 TIFF. Any other index falls back to HTML, so
                ' the mapping holds only while the radio buttons keep these tab indexes.
                Select Case Index
                    Case 58
                        .ExportFormat = "HTML"
                    Case 59
                        .ExportFormat = "MDB"
                    Case 60
                        .ExportFormat = "CSV"
                    Case 61
                        .ExportFormat = "PDF"
                    Case 62
                        .ExportFormat = "XLS"
                    Case 63
                        .ExportFormat = "TIFF"
                    Case Else
                        .ExportFormat = "HTML"
                End Select
            End With
        End If
    End Sub

    Private Sub TimestampHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TimestampHelp.Click
        ShowBaloonTip("By default, all reports will be exported to a time-stamped sub-folder of the form" & ControlChars.NewLine &
            "'yyyy-mm-dd hh.mm.ss' under the task name folder created in the specified export path." & ControlChars.NewLine &
            "To export directly to the specified folder, clear 'Export to time-stamped sub-folder' option.",
            chkExportToTimeStampFolder,
            "Export to time-stamped folder",
            ToolTipIcon.Info)
        ShowBaloonTip("By default, all reports will be exported to a time-stamped sub-folder of the form" & ControlChars.NewLine &
            "'yyyy-mm-dd hh.mm.ss' under the task name folder created in the specified export path." & ControlChars.NewLine &
            "To export directly to the specified folder, clear 'Export to time-stamped sub-folder' option.",
            chkExportToTimeStampFolder,
            "Export to time-stamped folder",
            ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Every tip reuses the single ToolTip1, so each call resets its title and icon. The balloon is
    ''' shown for 10000 milliseconds, which is ten seconds. Save clears any tips still showing by
    ''' calling RemoveAll.
    ''' </summary>
    Private Sub ShowBaloonTip(ByVal text As String,
                              ByRef control As Windows.Forms.IWin32Window,
                              Optional ByVal title As String = "",
                              Optional ByRef eIcon As ToolTipIcon = ToolTipIcon.None)

        With ToolTip1
            .ToolTipTitle = title
            .ToolTipIcon = eIcon
            .ShowAlways = False
            .IsBalloon = True
            .BackColor = Color.AliceBlue
            .Show(text, control, 10000)
        End With
    End Sub

    Private Sub cmdAdditionalEmailSettings_Click(ByVal eventSender As System.Object,
                                                 ByVal eventArgs As System.EventArgs) _
                                                    Handles cmdAdditionalEmailSettings.Click

        With _CheckForChangesSettings
            Dim frmAddEmailSettings As New ADChangeTracker.frmAdditionalEMailSettings
            frmAddEmailSettings.SMTPServerName = .SMTPServerName
            frmAddEmailSettings.FromAddress = .EmailFromAddress
            ' The To address comes from the text box rather than the settings, so unsaved typing
            ' is carried into the dialog.
            frmAddEmailSettings.ToAddress = txtToAddress.Text
            frmAddEmailSettings.EmailSubject = .EMailSubjectText
            frmAddEmailSettings.EmailBodyText = .EMailBodyText
            ' blnSMTPServerAlert is set only while Validate opens this dialog. The dialog's alert
            ' therefore appears only on that path, and only when no server is stored.
            If _CheckForChangesSettings.blnSMTPServerAlert AndAlso
                String.IsNullOrEmpty(.SMTPServerName) Then
                frmAddEmailSettings.SMTPServerAlert = True
            End If

            ' The dialog is modal, with this view as its owner. Its DialogResult is read after it
            ' closes and before it is disposed.
            frmAddEmailSettings.ShowDialog(Me)

            ' On Cancel nothing is copied back. On OK the To and server boxes are refreshed on this page.
            If frmAddEmailSettings.DialogResult = DialogResult.OK Then
                .SMTPServerName = frmAddEmailSettings.SMTPServerName
                .EmailFromAddress = frmAddEmailSettings.FromAddress
                .EMailToAddress = frmAddEmailSettings.ToAddress
                .EMailSubjectText = frmAddEmailSettings.EmailSubject
                .EMailBodyText = frmAddEmailSettings.EmailBodyText

                txtToAddress.Text = .EMailToAddress
                txtSMTPServer.Text = .SMTPServerName
            End If
            frmAddEmailSettings.Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Each call builds fresh page and printer settings for the selected printer and re-applies any
    ''' saved page setup. On OK it copies the results back; on Cancel nothing changes. If no printer
    ''' is selected, SelectedItem is Nothing, the ToString call throws, and the error is logged
    ''' without showing the dialog.
    ''' </summary>
    Private Sub cmdPageSetup_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPageSetup.Click

        Dim objResult As Windows.Forms.DialogResult

        Try

            dlgPageSetup.PageSettings = New System.Drawing.Printing.PageSettings()
            dlgPageSetup.PrinterSettings = New System.Drawing.Printing.PrinterSettings()
            dlgPageSetup.PrinterSettings.PrinterName = cboPrinters.SelectedItem.ToString()

            dlgPageSetup.ShowNetwork = False
            dlgPageSetup.AllowPrinter = False

            With _CheckForChangesSettings
                ' A saved paper size is the cue to restore all four stored page values. Without
                ' one, the dialog opens on the printer's defaults.
                If .PagesSetupInfo._paperSize IsNot Nothing Then
                    dlgPageSetup.PageSettings.Margins =
                        .PagesSetupInfo._margins
                    dlgPageSetup.PageSettings.Landscape =
                        .PagesSetupInfo._isLandscape
                    dlgPageSetup.PageSettings.PaperSize =
                        .PagesSetupInfo._paperSize

                    dlgPageSetup.PageSettings.PaperSource.SourceName =
                        .PagesSetupInfo._paperSourceName
                End If
            End With
            objResult = dlgPageSetup.ShowDialog

            If objResult = DialogResult.OK Then
                With _CheckForChangesSettings
                    .PagesSetupInfo._isLandscape = dlgPageSetup.PageSettings.Landscape
                    .PagesSetupInfo._margins = dlgPageSetup.PageSettings.Margins
                    .PagesSetupInfo._paperSize = dlgPageSetup.PageSettings.PaperSize
                    .PagesSetupInfo._paperSourceName = dlgPageSetup.PageSettings.PaperSource.SourceName
                End With
            End If


        Catch exce As Exception
            Utilities.WriteToLog(className, "cmdPageSetup_Click", exce.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Only the e-mail section is checked, in this order: a server is present, a To address is
    ''' present, the To address is valid, then a server and From address exist. If e-mail is off, it
    ''' passes at once. Each failure shows a balloon on the offending box and returns False.
    ''' </summary>
    Public Overrides Function Validate() As Boolean
        If chkEmail.Checked Then
            If String.IsNullOrEmpty(txtSMTPServer.Text) Then
                ShowBaloonTip("SMTP Server name cannot be empty.",
                              txtSMTPServer,
                              "E-mail Feature",
                              ToolTipIcon.Info)
                ShowBaloonTip("SMTP Server name cannot be empty.",
                              txtSMTPServer,
                              "E-mail Feature",
                              ToolTipIcon.Info)
                Return False
            End If

            If String.IsNullOrEmpty(txtToAddress.Text) Then
                ShowBaloonTip("Enter a value for To address.",
                              txtToAddress,
                              "E-mail Feature",
                              ToolTipIcon.Info)
                ShowBaloonTip("Enter a value for To address.",
                              txtToAddress,
                              "E-mail Feature",
                              ToolTipIcon.Info)
                Return False
            End If
            If txtToAddress.Text <> String.Empty Then
                Dim strInvalidAddress As String = ""
                'Get the first invalid address
                If Not CommonFunctions.GetAndValidateEmailAddress(txtToAddress, strInvalidAddress) Then
                    ShowBaloonTip("Enter a valid To address in someone@example.com format.",
                                  txtToAddress,
                                  "E-mail Validateion",
                                  ToolTipIcon.Info)
                    ShowBaloonTip("Enter a valid To address in someone@example.com format.",
                                  txtToAddress,
                                  "E-mail Validation",
                                  ToolTipIcon.Info)
                    Return False
                End If
            End If

            ' Pop up the dialog box to enter the SMTP server and From Address
            If String.IsNullOrEmpty(txtSMTPServer.Text) OrElse
                 String.IsNullOrEmpty(_CheckForChangesSettings.EmailFromAddress) Then
                _CheckForChangesSettings.blnSMTPServerAlert = True
                cmdAdditionalEmailSettings_Click(cmdAdditionalEmailSettings, EventArgs.Empty)
                _CheckForChangesSettings.blnSMTPServerAlert = False
                ' This reads the settings rather than the text boxes. If the dialog was cancelled
                ' they are unchanged, so a still-missing value keeps the page from passing.
                If String.IsNullOrEmpty(_CheckForChangesSettings.SMTPServerName) OrElse
                    String.IsNullOrEmpty(_CheckForChangesSettings.EmailFromAddress) Then

                    Return False
                End If
            End If
        End If

        IsDirty = True
        Return True
    End Function

    ''' <summary>
    ''' Tips are cleared and the controls are copied into the settings before MyBase.Save runs, so
    ''' the base save sees the updated values.
    ''' </summary>
    Public Overrides Sub Save()
        ToolTip1.RemoveAll()
        SaveDeliveryOptionSettings()
        MyBase.Save()
    End Sub

    ''' <summary>
    ''' The export path is saved even when export is off. The time-stamp flag is updated only when
    ''' export is on and otherwise keeps its earlier value. The printer name is kept only when
    ''' printing is on.
    ''' </summary>
    Private Sub SaveDeliveryOptionSettings()
        With _CheckForChangesSettings
            .ExportReport = ChkExport.CheckState = CheckState.Checked
            .ExportPath = txtExportPath.Text
            If (ChkExport.CheckState <> CheckState.Unchecked) Then
                .ExportToTimeStampFolder = chkExportToTimeStampFolder.CheckState = CheckState.Checked
            End If
            .PrintReport = ChkPrint.CheckState = CheckState.Checked
            ' <modified 1.8p2c
            If .PrintReport Then
                ' This reads the item at SelectedIndex. LoadPrinters selects index 0 whenever
                ' printers exist, so there is a selection to read when printing is possible.
                .PrinterName = cboPrinters.Items(cboPrinters.SelectedIndex)
            Else
                .PrinterName = ""
            End If
            .EmailReport = chkEmail.CheckState = CheckState.Checked
            ' The attachment format is saved even when e-mail is off, from the index LoadPrinters
            ' or SetControlData selected.
            .EMailAttachFormat = cboFileFormats.Items(cboFileFormats.SelectedIndex)
            .EMailCanCompress = chkZip.CheckState = CheckState.Checked
            .SMTPServerName = txtSMTPServer.Text.Trim
            ' If the To box holds no valid address, the stored To address is cleared rather than
            ' keeping the raw text.
            If Not CommonFunctions.GetAndValidateEmailAddress(txtToAddress, .EMailToAddress) Then
                .EMailToAddress = String.Empty
            End If
        End With
    End Sub

    ''' <summary>Check Names: resolves the names typed in the To box to e-mail addresses from the directory.</summary>
    Private Sub CheckNameButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim strToAddress As String = ""
        ' On success, the box is rewritten with the text the call produced. On failure, the typed
        ' text stays and a balloon explains the expected format.
        If CommonFunctions.GetAndValidateEmailAddress(txtToAddress, strToAddress) Then
            txtToAddress.Text = strToAddress
        Else
            ShowBaloonTip("Enter a valid To address in someone@example.com format.", txtToAddress, "E-mail Validation", ToolTipIcon.Info)
        End If
    End Sub

End Class
End Namespace
