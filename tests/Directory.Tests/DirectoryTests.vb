Public Class DirectoryTests
    Private Shared Function Setting(ByVal name As String, ByVal fallback As String) As String
        Dim value As String = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(value), fallback, value)
    End Function
    Private Shared ReadOnly Host As String = Setting("SECURITY_AD_HOST", "localhost")
    Private Shared ReadOnly User As String = Setting("SECURITY_AD_USER", "EXAMPLE\Administrator")
    Private Shared ReadOnly Password As String = Setting("SECURITY_AD_PASSWORD", "Security#1")

    <Fact>
    Public Sub DefaultNamingContextIsReadFromTheDomainController()
        Dim context As String = Nothing
        Assert.True(Utilities.GetDefaultNamingContext(Host, User, Password, context))
        Assert.Equal("LDAP://" & Host & "/DC=example,DC=test", context)
    End Sub

    <Fact>
    Public Sub ADsOpenObjectExBindsTheDomainWithTheRightPassword()
        Dim domain As Object = Nothing
        Assert.True(Utilities.ADsOpenObjectEx("LDAP://" & Host & "/DC=example,DC=test", User, Password, domain))
        Assert.Equal("DC=example,DC=test", domain.Get("distinguishedName"))
    End Sub

    <Fact>
    Public Sub ADsOpenObjectExFailsWithAWrongPassword()
        Dim domain As Object = Nothing
        Assert.False(Utilities.ADsOpenObjectEx("LDAP://" & Host & "/DC=example,DC=test", User, Password & "x", domain))
        Assert.Null(domain)
    End Sub

    <Fact>
    Public Sub NetBiosNamesComeFromTheDomainControllerWithTheRightPassword()
        Dim auditInfo As New Pelvera.ADChangeTracker.Manager.AuditingInfoBase()
        Dim domain As String = "", dc As String = "", message As String = ""
        Assert.True(auditInfo.GetNetBiosName(Host, User, Password, domain, dc, message), message)
        Assert.Equal("EXAMPLE", domain)
        Assert.Equal("DC1", dc)
        Assert.False(auditInfo.GetNetBiosName(Host, User, Password & "x", domain, dc, message))
        Assert.NotEmpty(message)
        ' As in the wizard's "Add domain", the right password after a wrong one on the same DC connects.
        Assert.True(auditInfo.GetNetBiosName(Host, User, Password, domain, dc, message), message)
    End Sub
End Class
