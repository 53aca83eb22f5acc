Imports Pelvera.ADChangeTracker.Common
Imports System.Data.SqlClient
Imports Pelvera.Windows.Application.UI

Namespace Configuration
    ''' <summary>
    ''' Tests the SQL Server settings typed in the configuration form (server, authentication,
    ''' user, password) by opening a connection to master, as SqlSettingsView does. TestConnection
    ''' throws the connection error; ConnectionErrorNotifier shows it.
    ''' </summary>
    Friend Class ConnectionTester
        Public Owner As ConfigurationSettingsForm
        Public IsConnectionOpen As Boolean
        Public Connection As SqlConnection

        Public Sub TestConnection()
            Dim builder As New SqlConnectionStringBuilder()
            builder.DataSource = Owner.NameTextBox.Text.Trim
            builder.InitialCatalog = "master"
            builder.MultipleActiveResultSets = True
            If Owner.SecondaryRadioButton.Checked Then
                builder.IntegratedSecurity = True
            Else
                builder.UserID = Owner.ServerComboBox.Text.Trim
                builder.Password = Owner.PasswordValue.Text
            End If
            Connection = New SqlConnection(builder.ConnectionString)
            Try
                Connection.Open()
                IsConnectionOpen = True
            Finally
                Connection.Close()
            End Try
        End Sub

        Friend Class ConnectionErrorNotifier
            Public Tester As ConnectionTester
            Public [Error] As Exception

            Public Sub ShowError()
                MessageBox.Show(Tester.Owner, "The following error occurred while connecting to " & Utilities.Quotes(Tester.Owner.NameTextBox.Text.Trim) & ":" & vbCrLf & [Error].Message, "ADChangeTracker", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Sub
        End Class
    End Class

    ''' <summary>Tells the progress dialog that the tracker's database is being set up on the new server.</summary>
    Friend Class DatabaseCreationStatus
        Public StatusUpdater As ProcessStatusUpdater

        Public Sub ReportDatabaseCreation()
            StatusUpdater.OnProcessStatusUpdate("Setting up the ADChangeTracker database. Please wait...")
        End Sub
    End Class
End Namespace
