Imports System.DirectoryServices

Namespace Global.Pelvera.Utilities

    ''' <summary>Domains of the forest and their domain controllers, asked of the directory (LDAP).</summary>
    Public Class Network

        ''' <summary>DNS names of the forest's domains. Returns 0, or the error's HRESULT.</summary>
        Public Function GetDomains(ByRef domains() As String) As Integer
            Try
                Dim rootDse As New DirectoryEntry("LDAP://RootDSE")
                ' Reads the configuration naming context from the rootDSE and binds the Partitions
                ' container under it, where the search below looks for crossRef objects.
                Dim partitions As New DirectoryEntry("LDAP://CN=Partitions," & CStr(rootDse.Properties("configurationNamingContext").Value))
                ' The matching rule is a bitwise AND, so only crossRefs whose systemFlags have the
                ' bit of value 2 set are kept, and their dnsRoot values are returned.
                domains = Search(partitions, "(&(objectClass=crossRef)(systemFlags:1.2.840.113556.1.4.803:=2))", "dnsRoot")
                Return 0
            Catch ex As Exception
                ' When any step throws, domains is never assigned, so the caller's array keeps
                ' whatever it held before the call.
                Return ex.HResult
            End Try
        End Function

        ''' <summary>DNS host names of the domain's controllers. Returns 0, or the error's HRESULT.</summary>
        Public Function GetDomainControllersInDomain(ByVal domain As String, ByRef domainControllers() As String) As Integer
            Try
                ' The search starts at the root of the named domain and keeps only computers whose
                ' userAccountControl has the bit of value 8192 set.
                domainControllers = Search(New DirectoryEntry("LDAP://" & domain), "(&(objectCategory=computer)(userAccountControl:1.2.840.113556.1.4.803:=8192))", "dNSHostName")
                Return 0
            Catch ex As Exception
                Return ex.HResult
            End Try
        End Function

        Private Shared Function Search(ByVal root As DirectoryEntry, ByVal filter As String, ByVal propertyName As String) As String()
            Dim values As New List(Of String)
            Using searcher As New DirectorySearcher(root, filter, New String() {propertyName})
                For Each result As SearchResult In searcher.FindAll()
                    ' An entry without the attribute is skipped, and a multi-valued one yields
                    ' only its first value, so the array can hold fewer names than the search
                    ' found.
                    If result.Properties(propertyName).Count > 0 Then values.Add(CStr(result.Properties(propertyName)(0)))
                Next
            End Using
            Return values.ToArray()
        End Function
    End Class

End Namespace
