''' <summary>
''' Sends a one-row CSV report through Utilities.SendEmailInNonInteractiveMode and checks what the
''' mail server wrote to disk. The server address and mail folder come from environment variables;
''' the two-argument If falls back only when a variable is unset, not when it is empty. The delivery
''' test gives the mail a GUID subject, so the single .eml holding it is this run's mail. It then
''' checks both recipients of the semicolon-separated list and decodes the base64 body after the
''' attachment's file name to find the report row. The failure test sends to port 1 locally and
''' expects False plus a log line naming sender and recipient.
''' </summary>
Public Class MailTests

    Private Shared ReadOnly Server As String = If(Environment.GetEnvironmentVariable("SECURITY_SMTP_SERVER"), "127.0.0.1:2525")
    Private Shared ReadOnly MailFolder As String = If(Environment.GetEnvironmentVariable("SECURITY_SMTP_MAIL"), "/tmp/security-mail")

    Private Shared Function Report() As DataTable
        Dim table As New DataTable("Changes")
        table.Columns.Add("Object") : table.Columns.Add("Change")
        table.Rows.Add("CN=Jane,OU=Staff,DC=example,DC=test", "Modified")
        Return table
    End Function

    <Fact>
    Public Sub ReportMailIsDeliveredWithTheReportAttached()
        Dim subject As String = "Change report " & Guid.NewGuid().ToString("N")
        Dim status As String = ""
        Assert.True(Utilities.SendEmailInNonInteractiveMode("Changes: OU=Staff", "adct@example.test", "admin@example.test; audit@example.test", subject, "See attached.",
                                                            "CSV", Server, "", False, "localhost", Report(), False, status), status)
        Dim mail As String = Directory.GetFiles(MailFolder, "*.eml").Select(Function(f) File.ReadAllText(f)).Single(Function(m) m.Contains(subject))
        Assert.Contains("admin@example.test", mail)
        Assert.Contains("audit@example.test", mail)
        ' The report goes as "<report name>.csv", with ":" and "=" made "-", and carries the report's rows.
        Dim attachment = Text.RegularExpressions.Regex.Match(mail, "filename=""Changes- OU-Staff\.csv""\r\n\r\n([A-Za-z0-9+/=\r\n]+)", Text.RegularExpressions.RegexOptions.IgnoreCase)
        Assert.True(attachment.Success)
        Assert.Contains("CN=Jane,OU=Staff,DC=example,DC=test", Text.Encoding.UTF8.GetString(Convert.FromBase64String(attachment.Groups(1).Value)))
    End Sub

    <Fact>
    Public Sub FailedDeliveryReturnsFalseAndIsLogged()
        Dim status As String = ""
        Assert.False(Utilities.SendEmailInNonInteractiveMode("Changes", "adct@example.test", "admin@example.test", "Unsent", "", "CSV", "127.0.0.1:1", "", False, "localhost", Report(), False, status))
        Assert.Contains("Error occured while sending mail from adct@example.test to admin@example.test", File.ReadAllText(Product.CurrentPath("ADChangeTrackerErrorLog.Log")))
    End Sub

End Class
