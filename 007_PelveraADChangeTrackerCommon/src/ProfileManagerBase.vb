Imports System.Net
Imports System.Security
Imports System.Runtime.InteropServices
Imports Pelvera.Windows.Application.Text
Imports Pelvera.Windows.Management


'''<summary>
''' The Profile Manager class is used to store, update, manage, remove and retrieve User Profiles.
''' Profiles can be used to enable a user to execute a specific task using NetworkCredentials(UserName and Password) other 
''' than his own credentials.
''' </summary>
Public Class ProfileManagerBase
    ''' <summary>
    ''' These five values are passed in the same order to AesEncrypt and AesDecrypt. Changing
    ''' any of them means passwords saved earlier will not decrypt with the new values.
    ''' </summary>
    Const ENCRYPT_PASSPHRASE As String = "<PASSPHRASE>"
    Const ENCRYPT_METHOD As String = "<SALT>"
    Const ENCRYPT_PASSWORD_ITERATION_COUNT As Integer = 1000
    Const ENCRYPT_KEY As String = "<16-CHAR-IV-KEY>"
    Const ENCRYPT_KEY_SIZE As Integer = 256

    ''' <summary>
    ''' Marks the credentials written by this class. IsProfileExists and GetProfiles ignore
    ''' store entries whose description differs, compared case-insensitively.
    ''' </summary>
    Private Const PROFILE_DESCRIPTION As String = "Pelvera Stored Profile"

    '''<summary>
    ''' Retrieves a Network Credential from the ProfileStore.
    ''' This credential can be used for establishing connection with the remote device.
    ''' </summary>
    ''' <remarks>
    ''' This method is frequently used by Product Developers when the product needs to make connection with remote device
    ''' using credentials which is saved in ProfileStore.
    ''' </remarks>
    ''' <param name="profileName">A Unique name to represent the Profile.</param>
    ''' <returns>A Network Credential object if the Profile Name specified is found in the ProfileStore else, the user's credentials will be returned.</returns>
    Public Overloads Shared Function GetNetworkCredential(ByRef profileName As String) As ICredentials
        Dim stCredential As StoredCredential = Nothing

        ' This is the default return. A missing profile or any failure while loading or
        ' decrypting gives the caller the current process credentials, not Nothing or an
        ' exception.
        GetNetworkCredential = CredentialCache.DefaultCredentials


        ' IsProfileExists also checks the description, so a Windows credential with the same
        ' name that was not created here is not used.
        If IsProfileExists(profileName) Then
            Try
                Dim StPassword As String

                Dim strUserName As String
                stCredential = New StoredCredential(profileName, StoredCredentialType.Windows)
                stCredential.Load()

                'To get the user's encrypted password from the secure stored credential
                Dim passwordPointer As IntPtr = Marshal.SecureStringToBSTR(stCredential.Password)
                ' The Finally block frees the BSTR even when decryption throws.
                Try
                    'Load SecureString 'stCredential.Password' to unmanaged memory, and read it out as a string
                    StPassword = Marshal.PtrToStringBSTR(passwordPointer)

                    ' The store holds the AES-encrypted text, which must be decrypted before
                    ' it goes into the NetworkCredential.
                    StPassword = Cryptographer.AesDecrypt(StPassword, ENCRYPT_PASSPHRASE, ENCRYPT_METHOD, ENCRYPT_PASSWORD_ITERATION_COUNT, ENCRYPT_KEY, ENCRYPT_KEY_SIZE)
                Finally
                    'To erase it from the unmanaged memory after usage
                    Marshal.FreeBSTR(passwordPointer)
                End Try

                strUserName = stCredential.UserName

                ' Reached only when both the load and the decryption succeed.
                GetNetworkCredential = New NetworkCredential(strUserName, StPassword)
            Catch ex As Exception
                Utilities.WriteToLog("ProfileManagerBase", "GetNetworkCredential", profileName & ": " & ex.Message, 0, "")
            Finally
                If stCredential IsNot Nothing Then
                    stCredential.Dispose()
                    stCredential = Nothing
                End If
            End Try
        End If
    End Function
    '''<summary>
    ''' Verifies whether the specified Profile Name exists in the ProfileStore.
    ''' </summary>
    ''' <remarks>
    ''' This is used while adding a new Profile. If the Profile Name specified for the new profile already exist, it can be asked to enter another name or to update the existing profile.
    ''' </remarks>
    ''' <param name="profileName">A unique name to represent the user profile.</param>
    ''' <returns>True if the specified profile name exist, otherwise False.</returns>
    Public Overloads Shared Function IsProfileExists(ByRef profileName As String) As Boolean
        ' False covers an absent entry, an entry that fails to load and an entry with a
        ' different description.
        Dim profileExists As Boolean = False
        If StoredCredential.Exists(profileName, StoredCredentialType.Windows) Then
            Dim stCredential As StoredCredential = Nothing
            Try
                stCredential = New StoredCredential(profileName, StoredCredentialType.Windows)
                stCredential.Load()
                ' A Windows credential can exist under this name from another source. Only
                ' entries carrying PROFILE_DESCRIPTION count as profiles.
                profileExists = String.Equals(stCredential.Description, PROFILE_DESCRIPTION, StringComparison.InvariantCultureIgnoreCase)

            Catch ex As Exception
                Utilities.WriteToLog("ProfileManagerBase", "IsProfileExists", profileName & ": " & ex.Message, 0, "")
            Finally
                If stCredential IsNot Nothing Then
                    stCredential.Dispose()
                    stCredential = Nothing
                End If

            End Try
        End If
        Return profileExists
    End Function
    '''<summary>
    ''' Retrieves all the Profile names which is stored in the ProfileStore.
    ''' </summary>
    ''' <returns>A strings array contains all the Profile names that are stored in the ProfileStore, if any Profile does not exists an empty String array will be returned.</returns>
    Public Overloads Shared Function GetProfiles() As String()
        Dim profileNamesArray As String()
        Dim profiles As New List(Of String)
        Try
            Using stCredentialCache As New StoredCredentialCache("*")

                For Each stCredential As StoredCredential In stCredentialCache
                    ' Only Windows-type entries with PROFILE_DESCRIPTION are returned, each by
                    ' its TargetName, which is the profile name.
                    If stCredential.Type = StoredCredentialType.Windows And String.Equals(stCredential.Description, PROFILE_DESCRIPTION, StringComparison.InvariantCultureIgnoreCase) Then
                        profiles.Add(stCredential.TargetName)
                    End If
                Next

            End Using
        Catch ex As Exception
            ' On failure, any names collected before the error are still returned. When there
            ' are none, the result is an empty array, never Nothing.
            Utilities.WriteToLog("ProfileManagerBase", "GetProfiles", ex.Message, 0, "")
        End Try


        profiles.TrimExcess()
        profileNamesArray = profiles.ToArray()

        Return profileNamesArray
    End Function

    '''<summary>
    ''' Adds a profile to the ProfileStore
    ''' </summary>
    ''' <param name="userName">It represents the ProfileName.</param>
    ''' <param name="password">It represents the password.</param>
    ''' <returns>Returns True, if the Profile is added, else it returns False.</returns>
    Public Overloads Shared Function AddProfile(ByRef userName As String, ByRef password As String) As Boolean
        Dim securePwd As SecureString = Nothing
        Dim wCredential As StoredCredential = Nothing

        AddProfile = False

        Try
            ' Any Windows credential with this name is deleted, even one not written by this
            ' class, so adding a profile replaces it.
            If StoredCredential.Exists(userName, StoredCredentialType.Windows) Then
                'Delete the existing Profile before rewriting it.
                StoredCredential.Delete(userName, StoredCredentialType.Windows)
            End If

            ' If the delete did not take effect, nothing is written and the method returns
            ' False.
            If Not StoredCredential.Exists(userName, StoredCredentialType.Windows) Then
                securePwd = New SecureString()

                Dim ch As Char
                ' password is ByRef, so after the call the caller's variable holds the
                ' encrypted text, not the plain password.
                password = Cryptographer.AesEncrypt(password, ENCRYPT_PASSPHRASE, ENCRYPT_METHOD, ENCRYPT_PASSWORD_ITERATION_COUNT, ENCRYPT_KEY, ENCRYPT_KEY_SIZE)

                For Each ch In password
                    securePwd.AppendChar(ch)
                Next

                ' userName is both the target name and the stored user name, so
                ' GetNetworkCredential returns it as the NetworkCredential user name.
                wCredential = New StoredCredential(userName, _
                                                   StoredCredentialType.Windows, _
                                                   userName, _
                                                   securePwd, _
                                                   StoredCredentialPersistence.LocalComputer, _
                                                   PROFILE_DESCRIPTION)
                wCredential.Save()
                AddProfile = True
            End If
        Catch ex As Exception
            AddProfile = False
            Utilities.WriteToLog("ProfileManagerBase", "AddProfile", userName & ": " & ex.Message, 0, "")
        Finally
            If wCredential IsNot Nothing Then
                wCredential.Dispose()
                wCredential = Nothing
            End If

            If (Not securePwd Is Nothing) Then
                securePwd.Dispose()
                securePwd = Nothing
            End If
        End Try
    End Function

    '''<summary>
    ''' Updates/Changes the Password of the specified Profile which exists in the ProfileStore.
    ''' </summary>
    ''' <param name="userName">It represents the ProfileName.</param>
    ''' <param name="password">It represents the password.</param>
    ''' <returns>Returns True, if the Profile is updated, else it returns False.</returns>
    Public Overloads Shared Function UpdateProfile(ByRef userName As String, ByRef password As String) As Boolean
        Dim securePwd As SecureString = Nothing
        Dim stCredential As StoredCredential = Nothing

        UpdateProfile = False

        ' Only profiles created by this class can be updated. Any other name returns False
        ' without a log entry.
        If Not IsProfileExists(userName) Then
            Exit Function
        End If

        Try
            stCredential = New StoredCredential(userName, StoredCredentialType.Windows)
            stCredential.Load()
            securePwd = New SecureString()
            Dim ch As Char

            ' As in AddProfile, the caller's ByRef password variable is overwritten with the
            ' encrypted text.
            password = Cryptographer.AesEncrypt(password, ENCRYPT_PASSPHRASE, ENCRYPT_METHOD, ENCRYPT_PASSWORD_ITERATION_COUNT, ENCRYPT_KEY, ENCRYPT_KEY_SIZE)

            For Each ch In password
                securePwd.AppendChar(ch)
            Next

            ' Only the password is replaced on the loaded credential before it is saved.
            stCredential.Password = securePwd

            stCredential.Save()
            UpdateProfile = True
        Catch ex As Exception
            UpdateProfile = False
            Utilities.WriteToLog("ProfileManagerBase", "UpdateProfile", userName & ": " & ex.Message, 0, "")
        Finally
            If stCredential IsNot Nothing Then
                stCredential.Dispose()
                stCredential = Nothing
            End If

            If securePwd IsNot Nothing Then
                securePwd.Dispose()
                securePwd = Nothing
            End If
        End Try
    End Function
End Class
