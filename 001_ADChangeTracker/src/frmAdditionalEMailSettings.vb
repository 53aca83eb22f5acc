''' <summary>
''' A modal dialog for editing e-mail alert settings (From, To, subject and body) that the caller
''' supplies through the properties before showing it. Load copies any non-empty values into the
''' text boxes and makes the To box read-only when a To address was given. OK copies the boxes back
''' into the fields, turns the alert flag on, and closes with DialogResult.OK only if a From address
''' is present. Otherwise a balloon tip points at the From box and the form stays open. Cancel
''' closes with DialogResult.Cancel and copies nothing back.
''' </summary>
Public Class frmAdditionalEMailSettings

    Dim _SMTPServerName As String
    Dim _FromAddress As String
    Dim _ToAddress As String
    Dim _EmailSubject As String
    Dim _EmailBodyText As String
    Dim _SMTPServerAlert As Boolean
    ''' <summary>
    ''' Makes the Activated handler validate only on the first activation after Load; Load resets it
    ''' to False.
    ''' </summary>
    Dim isActivated As Boolean

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' The fields are overwritten before validation, so a failed OK followed by Cancel still
        ' leaves the typed values in the properties.
        _EmailBodyText = EmailBodyBox.Text
        _EmailSubject = EmailSubjectBox.Text
        _FromAddress = FromAddressBox.Text
        _ToAddress = ToAddressBox.Text
        ' With the flag forced on here, an empty From address always blocks OK, whatever the
        ' caller passed in.
        _SMTPServerAlert = True
        Dim validated As Boolean = validateEntries()
        If validated = False Then Return
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Public Property SMTPServerAlert() As Boolean
        Get
            Return _SMTPServerAlert
        End Get
        Set(ByVal value As Boolean)
            _SMTPServerAlert = value
        End Set
    End Property

    Public Property SMTPServerName() As String
        Get
            Return _SMTPServerName
        End Get
        Set(ByVal value As String)
            _SMTPServerName = value
        End Set
    End Property

    Public Property FromAddress() As String
        Get
            Return _FromAddress
        End Get
        Set(ByVal value As String)
            _FromAddress = value
        End Set
    End Property

    Public Property ToAddress() As String
        Get
            Return _ToAddress
        End Get
        Set(ByVal value As String)
            _ToAddress = value
        End Set
    End Property

    Public Property EmailSubject() As String
        Get
            Return _EmailSubject
        End Get
        Set(ByVal value As String)
            _EmailSubject = value
        End Set
    End Property

    Public Property EmailBodyText() As String
        Get
            Return _EmailBodyText
        End Get
        Set(ByVal value As String)
            _EmailBodyText = value
        End Set
    End Property
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub AdditionalEMailSettings_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Activated fires every time the form regains focus, so without this guard the balloon
        ' would reappear each time; it shows on first display only if the caller set
        ' SMTPServerAlert and left FromAddress empty.
        If isActivated Then Return
        isActivated = True
        validateEntries()
    End Sub

    Private Function validateEntries() As Boolean
        ' Only null or "" fails the check; an address of spaces passes.
        If _SMTPServerAlert AndAlso String.IsNullOrEmpty(_FromAddress) Then
            ShowToolTipBalloon("Enter a value for From address.", FromAddressBox, "E-mail", ToolTipIcon.Info)
            ShowToolTipBalloon("Enter a value for From address.", FromAddressBox, "E-mail", ToolTipIcon.Info)
            Return False
        End If
        Return True
    End Function

    Private Sub FromAddressBox_MouseDown(ByVal sender As Object, _
           ByVal e As System.Windows.Forms.MouseEventArgs) Handles FromAddressBox.MouseDown
        ' Clicking into the From box dismisses the balloon so it does not cover the field being
        ' fixed.
        ValidationToolTip.RemoveAll()
    End Sub

    Private Sub FromAddressBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FromAddressBox.Validated, FromAddressBox.TextChanged
        ' Editing or leaving the From box also clears the balloon.
        ValidationToolTip.RemoveAll()
    End Sub

    Private Sub frmAdditionalEMailSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        isActivated = False
        fillDetails()
    End Sub

    Private Sub fillDetails()
        ' Empty values leave the designer's text in place instead of blanking the box.
        If Not String.IsNullOrEmpty(_FromAddress) Then
            FromAddressBox.Text = _FromAddress
        End If
        If Not String.IsNullOrEmpty(_ToAddress) Then
            ToAddressBox.Text = _ToAddress
            ' A To address given by the caller cannot be changed here.
            ToAddressBox.ReadOnly = True
        End If
        If Not String.IsNullOrEmpty(_EmailSubject) Then
            EmailSubjectBox.Text = _EmailSubject
        End If
        If Not String.IsNullOrEmpty(_EmailBodyText) Then
            EmailBodyBox.Text = _EmailBodyText
        End If
    End Sub

    Private Sub ShowToolTipBalloon(ByVal message As String, ByRef window As IWin32Window, Optional ByVal title As String = "", Optional ByRef icon As ToolTipIcon = ToolTipIcon.None)
        With ValidationToolTip
            .ToolTipTitle = title
            .ToolTipIcon = icon
            .ShowAlways = False
            .IsBalloon = True
            .BackColor = Color.AliceBlue
            ' The balloon stays for 10000 ms (10 seconds), anchored to the given control.
            .Show(message, window, 10000)
        End With
    End Sub
End Class
