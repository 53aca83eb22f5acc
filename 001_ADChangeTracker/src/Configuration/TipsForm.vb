' Fills a rich text box with troubleshooting tips when the form is first activated, then lays a
' link label over the last sentence so it opens a help page through hh.exe. Load clears the text
' and resets the activation flag. Activated runs ShowTips only once after each Load, because
' ShowTips appends rather than replaces. Each tip is inserted at the end through the selection
' with its own font, and that font is disposed with the form. On close, the checkbox state is
' written to the main MDI form's blnShowTipsWindow.
Imports Pelvera.ADChangeTracker.Common

Namespace Configuration
Partial Friend Class TipsForm
    ''' <summary>
    ''' Set on the first activation so that later Activated events, which fire whenever the form
    ''' regains focus, do not append the tips a second time.
    ''' </summary>
    Public blnFormActivated As Boolean
    Public linklabel As LinkLabel

    Private Sub TipsForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        blnFormActivated = False
        Me.Text = "Tips"
        Me.TipText.Text = String.Empty
    End Sub

    Private Sub TipsForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If blnFormActivated Then
            Exit Sub
        End If

        blnFormActivated = True
        Me.Refresh()
        ShowTips()
    End Sub

    Private Sub ShowTips()
        AppendTip("a). Ensure that the ‘Use Security event log in DC to retrieve additional Change data (Who & When)’ checkbox in the Add domain or Edit domain dialog is selected." & vbCrLf & vbCrLf)
        AppendTip("b). Ensure Auditing is enabled in Active Directory for tracking changes to its objects. For more information on How to Configure Active Directory auditing, refer Getting Started -> How to Configure Active Directory auditing section in product help document." & vbCrLf & vbCrLf)
        AppendTip("c). Ensure that there is no Event flooding which may sometimes prevent the ADCT Service application from receiving the subscribed events. For example, ensure that 'Read All Properties' is not selected in object’s Auditing. Selecting this setting will create a flurry of events in DC and will cause Event flooding." & vbCrLf & vbCrLf)
        AppendTip("d). Disable firewall protection to read event logs: Ensure that the target Domain Controller is not protected by Windows firewall to read event logs by remote clients." & vbCrLf & vbCrLf)
        AppendTip("e). Ensure that the 'ADCT Listener Service' is running in the computer where AD Change Tracker application is installed (can be verified using Service Controller dialog)." & vbCrLf & vbCrLf)
        AppendTip("NOTE: Properties that frequently change in AD are not tracked by the application.")

        linklabel = New LinkLabel
        linklabel.Text = "Click here"

        linklabel.AutoSize = True
        ' The label is placed at the screen position of the next character to be written, so it
        ' covers the "Click here" text appended just below.
        linklabel.Location = Me.TipText.GetPositionFromCharIndex(Me.TipText.TextLength)

        Me.TipText.Controls.Add(linklabel)
        Me.TipText.AppendText(linklabel.Text + "   to view the list of properties that are not tracked.")

        ' Moves the caret past all appended text.
        Me.TipText.SelectionStart = Me.TipText.TextLength

        AddHandler linklabel.LinkClicked, AddressOf LinkLabel_LinkClicked
    End Sub

    Private Sub LinkLabel_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Dim oProcess As String = "hh.exe"
        Dim oURL As String = "ADChangeTracker.chm"
        ' Opens one page inside the compiled help file, using hh.exe's file::/page syntax on the
        ' path Product.ProgramFilePath returns for the file name.
        System.Diagnostics.Process.Start(oProcess, Product.ProgramFilePath(oURL) + "::/options/exclude-properties.htm")
    End Sub

    Private Sub AppendTip(ByRef text As String)
        ' Moving the selection to the end and then assigning SelectedText inserts the text there
        ' with SelectionFont applied.
        TipText.SelectionStart = Len(TipText.Text)
        Dim fntBold As Font
        fntBold = New Font(TipText.Font, FontStyle.Regular)
        TipText.SelectionFont = fntBold
        TipText.SelectedText = text
        ' Each call creates a new font, which is released only when the form is disposed.
        AddHandler Me.Disposed, Sub() fntBold.Dispose()
    End Sub

    Private Sub TipsForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' A checked box turns the tips window off: checked sets blnShowTipsWindow to False, and
        ' unchecked sets it to True.
        If Me.ShowTipCheckBox.Checked Then
            My.Forms.mdiADCTracker.blnShowTipsWindow = False
        Else
            My.Forms.mdiADCTracker.blnShowTipsWindow = True
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
End Namespace
