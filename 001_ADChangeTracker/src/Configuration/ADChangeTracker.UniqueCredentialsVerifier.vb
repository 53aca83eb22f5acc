Namespace Configuration

    ''' <summary>
    ''' ADChangerTracker's UniqueCredentialsVerifier is to check whether credentials has to be changed within multiple account collectors/alert reporting.
    ''' </summary>
    ''' <remarks>ADChangeTracker.UniqueCredentialsVerifier</remarks>
    Friend Class UniqueCredentialsVerifier
        Implements SharedDefinitions.ICredentialProvider

#Region "Fields"

        ''' <summary>
        ''' Represents the host-name
        ''' </summary>
        Private _HostName As String

        ''' <summary>
        ''' Represents the current user's username.
        ''' </summary>
        Private _CurrentUser As String

        ''' <summary>
        ''' Represents the verifier type(alertsettings or domainsettings).
        ''' </summary>
        Private _CredentialType As SharedDefinitions.SettingsCategory

        ''' <summary>
        ''' Represents the existing Connection Details in the related xml.
        ''' </summary>
        Private _SettingsDetails As IEnumerable(Of Pelvera.ADChangeTracker.Common.Channel.BaseClasses.UIADCConnection)

        ''' <summary>
        ''' Represents the current/first UIADCConnection hostname,username matched object.
        ''' </summary>
        Private _DifferentHostCredentialsDetails As Pelvera.ADChangeTracker.Common.Channel.BaseClasses.UIADCConnection

        ''' <summary>
        ''' Boolean variable to check if there exists different credentials for the same hostname.
        ''' </summary>
        Private _IsDifferentCredentialsAvailable As Boolean

        ''' <summary>
        ''' Represents the customized const string of the class.
        ''' </summary>
        Private Const ClassName As String = "ADChangeTracker.UniqueCredentialsVerifier"

        ''' <summary>
        ''' Represents the alert message originally implemented in the check for Unique Credentials.
        ''' </summary>
        Private Message As String = "Connection already exists for ('{0}') in '{1}'. Click '{2}' to Override the existing credentials with the current credentials or Click '{3}' to use the existing credentials ('{4}')."

#End Region

#Region "Ctor"
        ''' <summary>
        ''' Overriden constructor to initialize the parameters for the class.
        ''' </summary>
        Friend Sub New(ByVal credentialType As SharedDefinitions.SettingsCategory, ByVal hostName As String, ByVal userName As String)
            ' The settings are loaded once, here, so later calls compare against what the files
            ' held when this verifier was built.
            Me._CredentialType = credentialType
            Me._HostName = hostName
            Me._CurrentUser = userName
            Me.InitializeDetails()
        End Sub
#End Region

#Region "Methods"

        ''' <summary>
        ''' Intializes and returns the details of the existing UIADCConnection objects for the class.
        ''' </summary>
        Private Sub InitializeDetails()
            ' An AlertSettings verifier searches the connection manager details and a
            ' DomainSettings verifier searches the email alert settings. Any other category leaves
            ' _SettingsDetails Nothing, and IsDifferentCredentialsProvided then returns False.
            Select Case Me._CredentialType
                Case SharedDefinitions.SettingsCategory.AlertSettings
                    Me._SettingsDetails = Pelvera.ADChangeTracker.Common.Utilities.GetConnectionManagerDetailsFromXML()
                Case SharedDefinitions.SettingsCategory.DomainSettings
                    Me._SettingsDetails = Pelvera.ADChangeTracker.Common.Utilities.GetEmailAlertSettingsFromXML()
            End Select
        End Sub

        ''' <summary>
        ''' Returns boolean to show whether the user wants to override the credentials or not.
        ''' </summary>
        Friend Overloads Function IsDifferentCredentialsProvided() As Boolean Implements SharedDefinitions.ICredentialProvider.IsDifferentCredentialsProvided
            'Logging ('Checking for unique credentials to access the host - Hostname') isn't necessary, as all the log are logged for this check through HostCredentialsNullChecking() method of account collector.
            Try
                If Me._SettingsDetails IsNot Nothing Then
                    ' The first entry for the same host (ignoring case) whose user differs
                    ' (ignoring case) wins. Host "dc01" with user "Admin" does not match current
                    ' "DC01"/"admin".
                    Me._DifferentHostCredentialsDetails = Me._SettingsDetails.FirstOrDefault(Function(Detail) Pelvera.ADChangeTracker.Common.Utilities.IsStringsEqualsIgnoringCase(Detail.HostName, Me._HostName) _
                              AndAlso Not Pelvera.ADChangeTracker.Common.Utilities.IsStringsEqualsIgnoringCase(Detail.UserName, Me._CurrentUser))

                    'If the UniqueCredential with same hostname and different username exists, then the CurrentUser is able to save the current selected credentials, override the existing ones.
                    If Me._DifferentHostCredentialsDetails IsNot Nothing Then
                        ' This flag is only ever set here and never cleared.
                        ' OverrideAffectedCredentials and GetOverrideAlertMessage do nothing until
                        ' this method has found a conflict.
                        Me._IsDifferentCredentialsAvailable = True
                        Return True
                    Else
                        'If the unique user with existing UIADCconnection doesn't exist, the credentials needn't be overrided.
                        Return False
                    End If
                Else
                    Return False
                End If
            Catch ex As Exception
                ' After logging, the function falls through and returns the default False.
                Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(ClassName, "IsUniqueCredentialsProvided", ex.Message, 0L, "")
            End Try
        End Function

        ''' <summary>
        ''' Return existing username and password of the current UniqueCredentialsVerifier if it exists to return; else false.
        ''' </summary>
        Friend Overloads Function ReturnExistingCredentials(ByRef UserName As String, ByRef Password As String) As Boolean Implements SharedDefinitions.ICredentialProvider.ReturnExistingCredentials
            ' When no conflicting entry was found, the ByRef arguments are left untouched and the
            ' function returns the default False.
            If Me._DifferentHostCredentialsDetails IsNot Nothing Then
                'In the case of not overriding the credentials , the existing credentials should be allowed to access to retrieve information from the existing host.
                UserName = Me._DifferentHostCredentialsDetails.UserName
                Password = Me._DifferentHostCredentialsDetails.Password
                Return True
            End If
        End Function

        ''' <summary>
        ''' Overrides the already existing credentials with the new credentials based on the Credentialtype of the CurrentVerifier.
        ''' </summary>
        Friend Overloads Function OverrideAffectedCredentials(ByVal Password As String, ByVal DCInputOPtion As Pelvera.ADChangeTracker.Common.Channel.DomainControllerNameInputOptionEnum) As Boolean Implements SharedDefinitions.ICredentialProvider.OverrideAffectedCredentials
            'If different credentials exist and the credentials are overriden, then the new credentials are updated in both the settingXML's
            'Logging ('Overriding the credentials of the Hostname') isn't necessary , as all the log are logged for this check through HostCredentialsNullChecking() method of account collector.
            If Me._IsDifferentCredentialsAvailable Then
                ' Plain And runs both overrides even if the first fails. The result is True only
                ' when both succeed, so a host missing from the alert settings gives False even
                ' though the domain settings were updated.
                Return OverrideEmailAlertSettingsByCurrentCredentials(Password, DCInputOPtion) And OverrideDomainSettingsByCurrentCredentials(Password, DCInputOPtion)
            End If
        End Function

        ''' <summary>
        ''' Storing the affected credentials of the collector to DomainSettings.XML.
        ''' </summary>
        Private Function OverrideDomainSettingsByCurrentCredentials(ByVal Password As String, ByVal DCInputOPtion As Pelvera.ADChangeTracker.Common.Channel.DomainControllerNameInputOptionEnum) As Boolean
            Dim xDoc As XDocument
            Dim xnameSpace As XNamespace
            Dim xtblList As XName
            Dim xsettings As IEnumerable(Of XElement)
            Dim xdcinputoption As XName
            Dim xDCName As XName
            Dim xusername As XName

            xnameSpace = XNamespace.Get("urn:adc:files:domainsettings")
            xtblList = xnameSpace.GetName("tblDomainList")
            ' The _x0020_ sequences are XML-encoded spaces. Names must match the file's elements
            ' exactly, including case, because XName comparison is case-sensitive.
            xDCName = xnameSpace.GetName("Domain_x0020_COntroller_x0020_Name")
            xdcinputoption = xnameSpace.GetName("DC_x0020_Input_x0020_Option")
            xusername = xnameSpace.GetName("User_x0020_Name")
            xDoc = Nothing
            Dim DomainSettingsXMLPath As String = String.Empty

            Try
                'Saving the settings to domainsettings.xml
                DomainSettingsXMLPath = Pelvera.ADChangeTracker.Common.Product.ApplicationSettingsPath("DomainSettings.XML")
                xDoc = XDocument.Load(DomainSettingsXMLPath)

                ' Every tblDomainList row for the host is updated, not just the first. Only the
                ' first matching child element is read or written.
                xsettings = From setting In xDoc.Descendants(xtblList) _
                                   Where Pelvera.ADChangeTracker.Common.Utilities.IsStringsEqualsIgnoringCase(setting.Elements(xDCName).Value, Me._HostName) _
                                    Select setting

                For Each setting As XElement In xsettings
                    ' The enum's underlying number is stored as text; a value of 1 is written as
                    ' "1".
                    setting.Elements(xdcinputoption).Value = CStr(CInt(DCInputOPtion))
                    setting.Elements(xusername).Value = Me._CurrentUser
                Next
                ' An existing profile is not replaced, so its stored password stays. The alert
                ' settings override runs first and may already have added it.
                If Not String.IsNullOrEmpty(Me._CurrentUser) AndAlso Not Pelvera.ADChangeTracker.Common.ProfileManagerBase.IsProfileExists(Me._CurrentUser) Then
                    'Save the profile of the overridenCredentials in the profiles folder.
                    Pelvera.ADChangeTracker.Common.ProfileManagerBase.AddProfile(Me._CurrentUser, Password)
                End If
                ' The file is written only after all rows are changed. An exception before this
                ' leaves it as it was and returns the default False.
                xDoc.Save(DomainSettingsXMLPath)
                Return True
            Catch ex As Exception
                Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(ClassName, "StoreAffectedCredentialsToDomainSettings", ex.Message, 0L, "")
            End Try
        End Function

        ''' <summary>
        ''' Storing the affected credentials of the collector to AlertSettings.XML.
        ''' </summary>
        Private Function OverrideEmailAlertSettingsByCurrentCredentials(ByVal Password As String, ByVal DCInputOPtion As Pelvera.ADChangeTracker.Common.Channel.DomainControllerNameInputOptionEnum) As Boolean
            Dim ConnectionManagerXMLPath As String = String.Empty
            Dim EmailAlertSettings As List(Of Pelvera.ADChangeTracker.Common.Channel.ListenerMissionSettings)
            Dim ExistingSetting As Pelvera.ADChangeTracker.Common.Channel.ListenerMissionSettings

            Try
                'Saving the settings to alertsettings.xml
                EmailAlertSettings = Pelvera.ADChangeTracker.Common.Utilities.GetEmailAlertSettingsFromXML()

                ' Only the first alert entry for the host is changed. When there is none, nothing
                ' is written and the default False is returned.
                ExistingSetting = EmailAlertSettings.FirstOrDefault(Function(Alert) Pelvera.ADChangeTracker.Common.Utilities.IsStringsEqualsIgnoringCase(Alert.HostName, Me._HostName))

                If ExistingSetting IsNot Nothing Then
                    With ExistingSetting
                        .DCInputOption = DCInputOPtion
                        .UserName = Me._CurrentUser
                    End With

                    'Save The EmailAlertSettings to AlertSettings.XML
                    SettingsXmlWriter.WriteListenerMissionSettingsToXML(EmailAlertSettings)

                    If Not String.IsNullOrEmpty(Me._CurrentUser) AndAlso Not Pelvera.ADChangeTracker.Common.ProfileManagerBase.IsProfileExists(Me._CurrentUser) Then
                        'Save the profile of the overridenCredentials in the profiles folder.
                        Pelvera.ADChangeTracker.Common.ProfileManagerBase.AddProfile(Me._CurrentUser, Password)
                    End If
                    Return True
                End If
            Catch ex As Exception
                Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(ClassName, "StoreAffectedCredentialsToAlertSettings", ex.Message, 0L, "")
            End Try
        End Function

        ''' <summary>
        ''' Return the alert message through the corresponding settings of the verifierType.
        ''' </summary>
        Friend Overloads Function GetOverrideAlertMessage(ByVal OverrideText As String, ByVal UseExistingText As String) As String Implements SharedDefinitions.ICredentialProvider.GetOverrideAlertMessage
            ' _DifferentHostCredentialsDetails is only relied on here because the flag is set only
            ' alongside it.
            If Me._IsDifferentCredentialsAvailable Then
                Dim _TypeText As String = String.Empty
                ' The text names the settings collection that was searched, which is the opposite
                ' of this verifier's own category.
                If Me._CredentialType = SharedDefinitions.SettingsCategory.DomainSettings Then
                    _TypeText = "Alert settings"
                ElseIf Me._CredentialType = SharedDefinitions.SettingsCategory.AlertSettings Then
                    _TypeText = "Domain settings"
                End If
                ' The host is shown upper-cased, e.g. "dc01" becomes "DC01". An empty stored user
                ' name is shown as the currently logged-on user.
                Return String.Format(Message, Me._HostName.ToUpper(), _TypeText, OverrideText, UseExistingText, If(String.IsNullOrEmpty(Me._DifferentHostCredentialsDetails.UserName), Pelvera.ADChangeTracker.Common.Utilities.CurrentlyLoggedOnUserName, Me._DifferentHostCredentialsDetails.UserName))
            Else
                Return String.Empty
            End If
        End Function

#End Region

    End Class

End Namespace
