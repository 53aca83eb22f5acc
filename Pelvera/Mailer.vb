Imports System.Net.Mail
Imports System.Drawing

Namespace Global.Pelvera.DirectoryServices

    ''' <summary>
    ''' ShowEmailDialog returns MailNotSent on Cancel. Send returns the other two values, and a
    ''' failed attachment returns MailDeliveryFailed.
    ''' </summary>
    Public Enum EMailStaus
        MailNotSent = 0
        MailDeliveredSuccessfully = 1
        MailDeliveryFailed = 2
    End Enum

    ''' <summary>
    ''' Sends report mail through the SMTP server the caller names ("host" or "host:port"),
    ''' with the report attached in the chosen format (exported through the report viewer's
    ''' exporters), interactively through a mail dialog or in schedule mode.
    ''' </summary>
    Public Class Mailer

        ''' <summary>
        ''' reportName serves as the dialog title, the default subject and the attachment's file
        ''' name; the short constructor leaves it empty.
        ''' </summary>
        Private ReadOnly productName, productShortName, productVersion, reportName, exportFolder, errorLogPath As String
        Private ReadOnly isEvalVersion As Boolean
        Private ReadOnly evalRecordLimit As Integer
        ''' <summary>
        ''' Replayed onto each new report viewer in CreateAttachment, so a header added once applies
        ''' to every later attachment.
        ''' </summary>
        Private ReadOnly headers As New List(Of KeyValuePair(Of String, String))

        ''' <summary>
        ''' Either "host" or "host:port". It is read only when Send runs, so edits made in the
        ''' dialog take effect.
        ''' </summary>
        Public Property SMTPServerName As String
        Public Property FromAddress As String

        Public Sub New(ByVal productName As String, ByVal productShortName As String, ByVal productVersion As String, ByVal reportName As String,
                       ByVal exportFolder As String, ByVal errorLogPath As String, ByVal isEvalVersion As Boolean, ByVal evalRecordLimit As Integer,
                       ByVal smtpServerName As String, ByVal fromAddress As String)
            Me.productName = productName : Me.productShortName = productShortName : Me.productVersion = productVersion
            Me.reportName = reportName : Me.exportFolder = exportFolder : Me.errorLogPath = errorLogPath
            Me.isEvalVersion = isEvalVersion : Me.evalRecordLimit = evalRecordLimit
            Me.SMTPServerName = smtpServerName : Me.FromAddress = fromAddress
        End Sub

        ''' <summary>
        ''' For mail without a report: empty report name and export folder, not an evaluation copy,
        ''' and a record limit of 0.
        ''' </summary>
        Public Sub New(ByVal productName As String, ByVal productShortName As String, ByVal productVersion As String,
                       ByVal smtpServerName As String, ByVal sender As String, ByVal errorLogPath As String)
            Me.New(productName, productShortName, productVersion, String.Empty, String.Empty, errorLogPath, False, 0, smtpServerName, sender)
        End Sub

        Public Sub AddReportHeader(ByVal headerName As String, ByVal headerValue As String)
            headers.Add(New KeyValuePair(Of String, String)(headerName, headerValue))
        End Sub

        Public Function SendMailInScheduleMode(ByVal recipients As String, ByVal subject As String, ByVal body As String, Optional ByRef deliveryStatus As String = "") As EMailStaus
            ' Passes Nothing as the attachment, so Send adds none.
            Return Send(recipients, subject, body, Nothing, deliveryStatus)
        End Function

        Public Function SendMailInScheduleMode(ByVal reportData As DataTable, ByVal recipients As String, ByVal subject As String, ByVal body As String,
                                               ByVal attachmentFormat As String, ByVal isZipNeeded As Boolean, Optional ByRef deliveryStatus As String = "") As EMailStaus
            Dim attachment As String = Nothing
            Try
                ' If export or zipping fails, the send is not tried; the exception's message
                ' becomes deliveryStatus.
                attachment = CreateAttachment(reportData, attachmentFormat, isZipNeeded)
            Catch ex As Exception
                deliveryStatus = ex.Message
                Log("SendMailInScheduleMode", ex.Message)
                Return EMailStaus.MailDeliveryFailed
            End Try
            Return Send(recipients, subject, body, attachment, deliveryStatus)
        End Function

        ''' <summary>Shows the mail dialog for the report; sends when the user presses Send.</summary>
        Public Function ShowEmailDialog(ByVal reportData As DataTable) As EMailStaus
            Using dlg As New Form With {.Text = "E-mail " & reportName, .Size = New Size(460, 360), .StartPosition = FormStartPosition.CenterParent, .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False, .MaximizeBox = False}
                Dim labels() As String = {"SMTP server:", "From:", "To:", "Subject:", "Format:"}
                ' Four boxes, indexes 0 to 3: SMTP server, From, To and Subject. The fifth label
                ' row holds the format list instead.
                Dim boxes(3) As TextBox
                Dim format As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(90, 128), .Width = 120}
                format.Items.AddRange(New Object() {"HTML", "CSV", "XLS"})
                format.SelectedIndex = 0
                For i As Integer = 0 To labels.Length - 1
                    dlg.Controls.Add(New Label With {.Text = labels(i), .Location = New Point(10, 12 + i * 29), .AutoSize = True})
                    If i < 4 Then
                        boxes(i) = New TextBox With {.Location = New Point(90, 10 + i * 29), .Width = 345}
                        dlg.Controls.Add(boxes(i))
                    End If
                Next
                ' To starts empty, and Subject defaults to the report name.
                boxes(0).Text = SMTPServerName : boxes(1).Text = FromAddress : boxes(3).Text = reportName
                Dim body As New TextBox With {.Multiline = True, .Location = New Point(10, 160), .Size = New Size(425, 120)}
                Dim send As New Button With {.Text = "Send", .Location = New Point(280, 290), .DialogResult = DialogResult.OK}
                Dim cancel As New Button With {.Text = "Cancel", .Location = New Point(360, 290), .DialogResult = DialogResult.Cancel}
                dlg.Controls.AddRange(New Control() {format, body, send, cancel})
                dlg.AcceptButton = send : dlg.CancelButton = cancel
                If dlg.ShowDialog() <> DialogResult.OK Then Return EMailStaus.MailNotSent
                ' The entered server and sender stay on the instance, so later sends use them too.
                SMTPServerName = boxes(0).Text.Trim() : FromAddress = boxes(1).Text.Trim()
                Dim status As String = ""
                ' Attachments from the dialog are never zipped.
                Dim result As EMailStaus = SendMailInScheduleMode(reportData, boxes(2).Text, boxes(3).Text, body.Text, CStr(format.SelectedItem), False, status)
                ' The status is shown on success and on failure alike.
                MessageBox.Show(status, dlg.Text)
                Return result
            End Using
        End Function

        Private Function CreateAttachment(ByVal reportData As DataTable, ByVal attachmentFormat As String, ByVal isZipNeeded As Boolean) As String
            ' Falls back to the temp folder when no export folder was given.
            Dim folder As String = If(String.IsNullOrEmpty(exportFolder), Path.GetTempPath(), exportFolder)
            ' Characters unfit for a file name become "-", so "Users: A/B" turns into "Users-
            ' A-B".
            Dim name As String = reportName.Replace(":", "-").Replace("/", "-").Replace("=", "-").Replace("\", "-")
            Dim viewer As New Global.Pelvera.ReportViewer.Manager.Main(productName, productVersion, productShortName, folder, errorLogPath, isEvalVersion, String.Empty, evalRecordLimit, False, False, True, False)
            For Each h As KeyValuePair(Of String, String) In headers
                viewer.AddReportHeader(h.Key, h.Value)
            Next
            viewer.CreateReportUsingDataTable(reportData)
            ' A failed export becomes an IOException, which SendMailInScheduleMode reports as
            ' MailDeliveryFailed.
            If Not viewer.Export(folder, name, attachmentFormat, True, "") Then Throw New IOException("The report could not be exported as " & attachmentFormat & ".")
            ' The exported file's path is rebuilt from the format: XLS is read back as .XLSX, and
            ' others use the upper-cased format, so "csv" gives "Report.CSV".
            Dim file As String = Path.Combine(folder, name & "." & If(attachmentFormat.ToUpper() = "XLS", "XLSX", attachmentFormat.ToUpper()))
            If isZipNeeded Then
                Dim zip As String = Path.ChangeExtension(file, ".zip")
                ' An old zip is deleted first, because ZipArchiveMode.Create fails on an existing
                ' file.
                If IO.File.Exists(zip) Then IO.File.Delete(zip)
                Using archive As IO.Compression.ZipArchive = IO.Compression.ZipFile.Open(zip, IO.Compression.ZipArchiveMode.Create)
                    ' The entry carries only the file name, and the exported file stays on disk
                    ' beside the zip.
                    IO.Compression.ZipFileExtensions.CreateEntryFromFile(archive, file, Path.GetFileName(file))
                End Using
                file = zip
            End If
            Return file
        End Function

        Private Function Send(ByVal recipients As String, ByVal subject As String, ByVal body As String, ByVal attachment As String, ByRef deliveryStatus As String) As EMailStaus
            Try
                ' "smtp:587" gives host "smtp" and port 587; without a colon, port 25 is used. A
                ' port that is not a number throws in CInt and is reported as a failure.
                Dim server() As String = SMTPServerName.Split(":"c)
                Using message As New MailMessage()
                    message.From = New MailAddress(FromAddress)
                    ' Recipients are separated by ";" or ",", and empty entries are dropped. An
                    ' empty list leaves To empty, and SmtpClient then refuses to send.
                    For Each recipient As String In recipients.Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                        message.To.Add(recipient.Trim())
                    Next
                    message.Subject = subject
                    message.Body = body
                    If attachment IsNot Nothing Then message.Attachments.Add(New Attachment(attachment))
                    Using client As New SmtpClient(server(0), If(server.Length > 1, CInt(server(1)), 25))
                        client.Send(message)
                    End Using
                End Using
                ' The recipients are repeated exactly as the caller passed them.
                deliveryStatus = "Mail delivered successfully to " & recipients & "."
                Return EMailStaus.MailDeliveredSuccessfully
            Catch ex As Exception
                deliveryStatus = "Mail delivery failed: " & ex.Message
                Log("Send", ex.Message)
                Return EMailStaus.MailDeliveryFailed
            End Try
        End Function

        Private Sub Log(ByVal functionName As String, ByVal message As String)
            ' Writes through a new ErrorLog on errorLogPath, not through the shared writer.
            Call New Global.Pelvera.Windows.Application.Logging.ErrorLog(errorLogPath).WriteToLog("Pelvera.DirectoryServices.Mailer", functionName, message)
        End Sub

    End Class

End Namespace
