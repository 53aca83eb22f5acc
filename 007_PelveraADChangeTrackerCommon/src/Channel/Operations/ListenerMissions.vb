' Moves one host's event ID 4662 rows out of ADCT_Listener_Logs into a caller-named table. A
' SELECT checks for matching rows, an INSERT ... SELECT copies them, and a DELETE removes them
' from the source. All three statements reuse one WHERE clause, so the copied and deleted rows
' match.
Imports System.Data.SqlClient

Namespace Channel.Operations

    Public Class ListenerMissions
        Private Const MODULE_NAME As String = "Channel.ListenerMissions"

        Private Shared ReadOnly Property DBTimeoutWarningLimit() As TimeSpan
            Get
                Return New TimeSpan(0, 1, 0)
            End Get
        End Property

        Private Shared ReadOnly Property DBTimeoutMaxDegradation() As TimeSpan
            Get
                Return New TimeSpan(0, 0, 30)
            End Get
        End Property


        ''' <summary>
        ''' Returns True when nothing matched. After a successful copy it returns the delete's
        ''' result. It returns False when the lookup gives Nothing, the copy fails or an exception
        ''' is logged.
        ''' </summary>
        Public Shared Function MigrateSecurityLogsToEventLogsTable(ByVal HostName As String, ByVal DestinationTableName As String, ByVal SQLCon As SqlConnection, ByVal MaxModifiedDate As Date, ByVal ADChangesCount As Integer, Optional ByVal ADCOriginUpdater As Utilities.OnCollectionChangeEventHandler = Nothing) As Object
            Try

                Dim dt As DataTable = New DataTable
                Dim strQry As String
                Dim strSubQry As String
                strSubQry = String.Format("WHERE ([Host Name]={0} AND [Event ID] = {1})", Utilities.Quotes(HostName), "'4662'")
                strQry = String.Format("SELECT * FROM [{0}] {1}", "ADCT_Listener_Logs", strSubQry)
                dt = Database.OpenDataTableWithQuery(strQry, SQLCon, "MigrateSecurityLogsToEventLogsTable")
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        Dim strReplicateQry As String
                        ' Doubling each closing bracket keeps the name inside its [ ] quoting.
                        strReplicateQry = String.Format("INSERT INTO [{0}] SELECT * FROM [{1}] {2}", If(DestinationTableName Is Nothing, DestinationTableName, DestinationTableName.Replace("]", "]]")), "ADCT_Listener_Logs", strSubQry)
                        If Not Database.ExecuteQuery(strReplicateQry, SQLCon, MODULE_NAME + ".Migrate") Then
                            ' Exit Try skips the log and the delete, so the source rows stay when
                            ' the copy fails.
                            Exit Try
                        End If

                        Utilities.WriteToLog(MODULE_NAME, "Migrate", String.Format("Event ID is collected for the DC {0} is {1}.", Utilities.Quotes(HostName), dt.Rows.Count), 0, "")

                        Dim strDeleteQry As String
                        strDeleteQry = String.Format("DELETE FROM [{0}] {1}", "ADCT_Listener_Logs", strSubQry)
                        Return Database.ExecuteQuery(strDeleteQry, SQLCon, MODULE_NAME + ".Migrate")
                    Else
                        Utilities.WriteToLog(MODULE_NAME, "Migrate", String.Format("No Event ID is collected for the DC {0}.", Utilities.Quotes(HostName)), 0, "")
                        Return True
                    End If

                End If
            Catch ex As Exception
                Utilities.WriteToLog(MODULE_NAME, "Migrate", ex.Message, 0, "")
            End Try
            Return False
        End Function


    End Class


    ''' <summary>
    ''' Holds one error message, set by the one-argument constructor or left Nothing by the empty
    ''' one.
    ''' </summary>
    Public Class StartUpErrorDetail

        Public ErrorDetail As String

        Public Sub New()
        End Sub
        Public Sub New(ByVal ErrorMessage As String)
            ErrorDetail = ErrorMessage
        End Sub
    End Class

End Namespace
