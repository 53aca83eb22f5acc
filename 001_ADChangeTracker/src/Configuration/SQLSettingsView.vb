' Wizard page that collects a SQL server name and an authentication mode, proves them by opening a
' connection to the master database, and writes them into the ReporterSettings object it shares
' with its caller. OnLoad fills the controls only once per settings object, first from the saved
' profiles and then from the stored XML settings. Validate checks the inputs in order, then tests
' the connection, then calls Save. Save tests the connection again before it copies the values and
' sets the validated flag. The radio buttons turn the credential controls on and off.
Imports System.Data.SqlClient
Imports System.Net
Imports Pelvera.ADChangeTracker.Common.Utilities
Imports Pelvera.ADChangeTracker.Common.ProfileManagerBase
Imports Pelvera.ADChangeTracker.Common.Logger
Imports Pelvera.Windows.Application.UI
Imports ADChangeTracker.Configuration.ReporterSettings
Namespace Configuration
Friend Class SqlSettingsView
	Inherits FormView
	Implements IWizardViewTransition

	#Region "Declaration"
	Private Const View_Name As String = "SQLSettingsView"
	''' <summary>
	''' Shared with the code that built this view: OnLoad reads and sets its load flag, and Save
	''' writes the SQL values into it.
	''' </summary>
	Public _ConfigurationSettings As ReporterSettings
	#End Region

	#Region "Methods"
	Public Sub New(ByVal ViewName As String, ByVal settings As ReporterSettings)
		MyBase.New(ViewName)
		InitializeComponent()
		_ConfigurationSettings = settings
	End Sub

	''' <summary>
	''' Back, Cancel and Finish are offered, but no Next transition is offered from this page.
	''' </summary>
	Public ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
		Get
			Return True
		End Get
	End Property

	Public ReadOnly Property SupportsCancel() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
		Get
			Return True
		End Get
	End Property

	Public ReadOnly Property SupportsFinish() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
		Get
			Return True
		End Get
	End Property

	Public ReadOnly Property SupportsNext() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
		Get
			Return False
		End Get
	End Property

	Public ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
		Get

		End Get
	End Property

	Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
		Dim authenticationMode As SQLServerAuthenticationModeEnum
		Dim serverName As String = ""
		Dim username As String = ""
		Dim password As String = ""
		Description = "Enter a SQL server running SQL Server 2008 / 2005 (Enterprise / Standard / Express) edition and the user credential having sufficient privileges to connect, create and delete database."
		Title = "SQL Server Settings"
		NoteLabel.Text = "Note: ADChangeTracker will create a database named ADChangeTracker-<Current_Computer_Name> (" & Quotes(SQLDBName) & ") in the given SQL server."
		' The flag is on the shared settings, so coming back to this page keeps the user's edits
		' instead of reloading profiles and XML values over them.
		If _ConfigurationSettings.blnSQLSettingsLoaded = False Then
			_ConfigurationSettings.blnSQLSettingsLoaded = True
			UserNameComboBox.Items.Clear()
			UserNameComboBox.Items.AddRange(GetProfiles)
			If UserNameComboBox.Items.Count > 0 Then
				' Setting SelectedItem raises SelectedIndexChanged, so the first profile's stored
				' password is also placed in the password box.
				UserNameComboBox.SelectedItem = UserNameComboBox.Items(0)
			End If
			' Stored XML values override that profile default, but the user name and password are
			' applied only when the stored mode is SQL authentication.
			If GetSQLServerSettingsFromXML(serverName, authenticationMode, username, password) Then
				ServerNameTextBox.Text = serverName
				If authenticationMode = SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL Then
					SqlAuthenticationRadio.Checked = True
					Me.UserNameComboBox.Text = username
					PasswordValue.Text = password
				Else
					WindowsAuthenticationRadio.Checked = True
				End If
			End If
		End If
		MyBase.OnLoad(e)
	End Sub

	''' <summary>
	''' Both radios route here, and the credential controls stay enabled only while Windows
	''' authentication is unchecked.
	''' </summary>
	Private Sub AuthModeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WindowsAuthenticationRadio.CheckedChanged, SqlAuthenticationRadio.CheckedChanged
		If WindowsAuthenticationRadio.Checked Then
			SetUp_UIItemsStatus(False)
		Else
			SetUp_UIItemsStatus(True)
		End If
	End Sub

	Private Sub SetUp_UIItemsStatus(ByVal status As Boolean)
		UserNameLabelView.Enabled = status
		PasswordInputLabel.Enabled = status
		UserNameComboBox.Enabled = status
		PasswordValue.Enabled = status
	End Sub

	Private Sub cboUserName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserNameComboBox.SelectedIndexChanged
		Dim CredObj As NetworkCredential

		If UserNameComboBox.SelectedItem IsNot Nothing Then
			' Looks up the credential stored under the trimmed profile name. An empty stored
			' password clears the box, so the previous profile's password is not left behind.
			CredObj = GetNetworkCredential(Trim(UserNameComboBox.SelectedItem))
			If Not String.IsNullOrEmpty(CredObj.Password) Then
				PasswordValue.Text = CredObj.Password
			Else
				PasswordValue.Text = ""
			End If
		End If
	End Sub

	''' <summary>
	''' Checks stop at the first failure. For example, SQL authentication with user "sa" and a blank
	''' password shows the password tooltip and makes no connection attempt. A live connection test
	''' runs only after all field checks pass.
	''' </summary>
	Public Overrides Function Validate() As Boolean
		If Trim(ServerNameTextBox.Text) = "" Then
			ShowTooltip("Enter SQL server name.", ServerNameTextBox, "Invalid", ToolTipIcon.Warning)
			Return False

		ElseIf (SqlAuthenticationRadio.Checked = True) Then
			If Trim(UserNameComboBox.Text) = "" Then
				ShowTooltip("For SQL authentication, user name should not be empty.", UserNameComboBox, "Invalid", ToolTipIcon.Warning)
				Return False
			ElseIf (PasswordValue.Text.Trim() = "") Then
				ShowTooltip("For SQL authentication, password should not be empty.", PasswordValue, "Invalid", ToolTipIcon.Warning)
				Return False
			End If
		End If

		If Not String.IsNullOrEmpty(ServerNameTextBox.Text) Then
			If IsValidSQLServer() = False Then
				Return False
			End If
		End If

		Save()
		Return True
	End Function

	''' <summary>
	''' The connection is tested again here, and settings change only if it opens. On failure the
	''' old settings stay, but the base Save still runs.
	''' </summary>
	Public Overrides Sub Save()
		If Not String.IsNullOrEmpty(ServerNameTextBox.Text) Then
			Me.Cursor = Cursors.WaitCursor
			If IsValidSQLServer() Then
				With _ConfigurationSettings
					.SQLServerName = ServerNameTextBox.Text
					' IIf evaluates both branches and returns Object, which is converted back to
					' the enum on assignment.
					.AuthenticationMode = IIf(WindowsAuthenticationRadio.Checked, SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeWindows, SQLServerAuthenticationModeEnum.SQLServerAuthenticationModeSQL)
					If Not WindowsAuthenticationRadio.Checked Then
						.SQLUserName = Trim(UserNameComboBox.Text)
						.SQLPassword = PasswordValue.Text
					Else
						' Windows authentication clears any earlier SQL credentials from the
						' settings.
						.SQLUserName = ""
						.SQLPassword = ""
					End If
				End With

				_ConfigurationSettings.m_blnIsSQLServerValidated = True
			End If
			Me.Cursor = Cursors.Default
		End If
		MyBase.Save()
	End Sub

	''' <summary>
	''' Shows a balloon tip anchored to the offending control for 10000 ms, which is ten seconds.
	''' </summary>
	Private Sub ShowTooltip(ByVal Message As String, ByRef pi_objControl As System.Windows.Forms.IWin32Window, Optional ByVal pi_strTitle As String = "", Optional ByRef pi_IconType As ToolTipIcon = ToolTipIcon.None)
		With HelpToolTip
			.ToolTipTitle = pi_strTitle
			.ToolTipIcon = pi_IconType
			.ShowAlways = False
			.IsBalloon = True
			.BackColor = Color.AliceBlue
			.Show(Message, pi_objControl, 10000)
		End With
	End Sub

	''' <summary>
	''' Returns True only if a connection to master opens with the selected mode. Any exception is
	''' logged and shown in a message box, and the function returns False. The Finally block always
	''' restores the cursor and hides the progress status through mdiADCTracker.
	''' </summary>
	Private Function IsValidSQLServer() As Boolean
		Dim ValidSQLServer As Boolean = False
		Dim Connection As SqlClient.SqlConnection = Nothing

		Try
			Cursor = Cursors.WaitCursor
			mdiADCTracker.ShowProgressStatus(True)
			mdiADCTracker.ProgressStatusText = "Validating SQL Server..."
			Refresh()
			If SqlAuthenticationRadio.Checked Then
				' The builder quotes each value itself, so a password that contains ';' cannot
				' split the connection string.
				Dim builder As New SqlConnectionStringBuilder()
				builder.DataSource = ServerNameTextBox.Text.Trim
				builder.InitialCatalog = "master"
				builder.MultipleActiveResultSets = True
				builder.UserID = UserNameComboBox.Text.Trim
				builder.Password = PasswordValue.Text.Trim
				Connection = New SqlClient.SqlConnection(builder.ConnectionString)
				Connection.Open()
				ValidSQLServer = True
			ElseIf WindowsAuthenticationRadio.Checked Then
				' Integrated Security connects as the identity of the running process, so no user
				' name or password is sent.
				Connection = New SqlClient.SqlConnection("Data Source=" & ServerNameTextBox.Text.Trim & ";Initial catalog=master;MultipleActiveResultSets= TRUE;Integrated Security=True")
				Connection.Open()
				ValidSQLServer = True
			End If
			Connection.Close()

		Catch ex As Exception
			WriteToLog(View_Name, "IsValidSQLServer", ex.Message, 0, "")
			MessageBox.Show(Me, "The following error occurred while connecting to " & Quotes(ServerNameTextBox.Text.Trim) & ":" & vbCrLf & ex.Message, "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
			ValidSQLServer = False
		Finally
			Cursor = Cursors.Default
			mdiADCTracker.ShowProgressStatus(False)
		End Try

		Return ValidSQLServer
	End Function


	Private Sub SQLServerValue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ServerNameTextBox.TextChanged
		' Only edits to the server name set IsDirty; changes to the mode and credentials do not
		' set it here.
		IsDirty = True
	End Sub
	#End Region
End Class
End Namespace
