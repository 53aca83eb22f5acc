' Stand-in for ADSI (activeds.dll), which Mono lacks: VB's GetObject("LDAP:") gives the LDAP provider, whose
' OpenDSObject(path, user, password, flags) binds with credentials, and GetObject("LDAP://host/dn") binds as the
' caller; the object's Get(attribute) reads a value. The module sits in the global namespace, so the unchanged calls
' find it before Microsoft.VisualBasic.Interaction.GetObject, which still serves every other path.
' The binds go through System.DirectoryServices.
Public Module AdsiGetObject
    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        If PathName Is Nothing OrElse Not PathName.StartsWith("LDAP:", StringComparison.OrdinalIgnoreCase) Then Return Interaction.GetObject(PathName, [Class])
        If PathName.Length = 5 Then Return New Adsi.LdapNamespace()
        Return New Adsi.LdapNamespace().OpenDSObject(PathName, Nothing, Nothing, 0)
    End Function
End Module

Namespace Adsi
    Public Class LdapNamespace
        Public Function OpenDSObject(ByVal lpszDNName As String, ByVal lpszUserName As String, ByVal lpszPassword As String, ByVal lnReserved As Integer) As Object
            ' Mono reads the rootDSE at the empty DN and would take "RootDSE" for a DN.
            If lpszDNName.EndsWith("/RootDSE", StringComparison.OrdinalIgnoreCase) Then lpszDNName = lpszDNName.Substring(0, lpszDNName.Length - 7)
            Dim entry As New DirectoryEntry(lpszDNName, lpszUserName, lpszPassword, CType(lnReserved, AuthenticationTypes))
            entry.RefreshCache() ' ADSI binds here; a refused bind throws the directory's error
            Return New AdsObject(entry)
        End Function
    End Class

    Public Class AdsObject
        Private ReadOnly entry As DirectoryEntry
        Friend Sub New(ByVal entry As DirectoryEntry)
            Me.entry = entry
        End Sub
        Public Function [Get](ByVal bstrName As String) As Object
            Dim values As PropertyValueCollection = entry.Properties(bstrName)
            If values.Count = 0 Then Throw New Runtime.InteropServices.COMException("The directory property cannot be found in the cache.", &H8000500D)
            Return values.Value
        End Function
    End Class
End Namespace
