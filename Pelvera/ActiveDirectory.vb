Imports System.DirectoryServices

Namespace Global.Pelvera.DirectoryServices

    ''' <summary>Looks directory objects up by name (LDAP) to find their e-mail addresses.</summary>
    Public Class ActiveDirectory
        Private ReadOnly _logFilePath As String

        Public Sub New(ByVal applicationName As String, ByVal productName As String, ByVal logFilePath As String)
            _logFilePath = logFilePath
        End Sub

        ''' <summary>
        ''' Sets emailAddress to the mail of the user, group or contact whose account name, name or
        ''' display name is objectName; empty when none is found. Failures go to the log file.
        ''' </summary>
        Public Function GetEMailAddressForADObjects(ByVal objectName As String, ByRef emailAddress As String) As Boolean
            emailAddress = String.Empty
            Try
                Dim name As String = EscapeFilterValue(objectName)
                Using searcher As New DirectorySearcher(New DirectoryEntry(), "(&(mail=*)(|(sAMAccountName=" & name & ")(cn=" & name & ")(displayName=" & name & ")))", New String() {"mail"})
                    Dim result As SearchResult = searcher.FindOne()
                    If result Is Nothing Then Return False
                    emailAddress = CStr(result.Properties("mail")(0))
                    Return True
                End Using
            Catch ex As Exception
                Call New Global.Pelvera.Windows.Application.Logging.ErrorLog(_logFilePath).WriteToLog("Pelvera.DirectoryServices.ActiveDirectory", "GetEMailAddressForADObjects", ex.Message)
                Return False
            End Try
        End Function

        Private Shared Function EscapeFilterValue(ByVal value As String) As String
            Return value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(Chr(0), "\00")
        End Function
    End Class

    ''' <summary>The recipients picked for a report's mail.</summary>
    Public Class RecipientSelectionInfo
    End Class

End Namespace
