' Starts and stops the Audit event listener once its prerequisites are confirmed. StartListening
' creates the Audit object on first use, then runs the SQL connection check, the XML settings
' check and the database check in that order. When a check fails with a message, that message is
' published through ListenerStatusInfo as start-up error details; a successful check clears them
' before listening begins. StopListening works on the same Audit instance, so it has something to
' stop only after StartListening has run.
Imports Pelvera.ADChangeTracker.Common

Public Class ListenerController

#Region "Variables"

    Private Const MODULE_NAME As String = "ListenerService.ListenerController"
    ''' <summary>
    ''' Created on first use by StartListening; StopListening returns False while it is still
    ''' Nothing.
    ''' </summary>
    Private objEventBusiness As Pelvera.ADChangeTracker.Manager.Audit

#End Region

#Region "Methods"

    Friend Sub StartListening()
        If objEventBusiness Is Nothing Then
            objEventBusiness = New Pelvera.ADChangeTracker.Manager.Audit
        End If
        If IsEssentialsAvailableForServiceStarting() Then
            Channel.Operations.ListenerStatusInfo.SetStartUpErrorDetails(String.Empty)
            objEventBusiness.StartListeningForEvents()
        End If
    End Sub

    ''' <summary>
    ''' Returns what StopListeningEvents reports, or False when listening never started or the stop
    ''' throws; every outcome is logged.
    ''' </summary>
    Friend Function StopListening()
        Try
            If objEventBusiness IsNot Nothing Then
                Dim bStopped As Boolean = objEventBusiness.StopListeningEvents
                Utilities.WriteToLog(MODULE_NAME, "StopListening", "Stopped - " & bStopped)
                Return bStopped
            End If
            Return False
        Catch ex As Exception
            Utilities.WriteToLog(MODULE_NAME, "StopListening", ex.Message)
            Return False
        End Try
    End Function

    Private Function IsEssentialsAvailableForServiceStarting() As Boolean
        Try
            If objEventBusiness IsNot Nothing Then
                Dim ErrorMessage As String = String.Empty

                ' AndAlso runs the XML check only after SQL passes, so ErrorMessage holds the
                ' message of whichever check failed first.
                If IsSQLEnvironmentSuited(ErrorMessage) AndAlso IsXMLSettingsEnvironmentSuited(ErrorMessage) Then
                    If objEventBusiness.CheckDB(Pelvera.ADChangeTracker.Common.Utilities.SQLDBName) Then
                        Return True
                    Else
                        ErrorMessage = "Failed to create application database."
                        Channel.Operations.ListenerStatusInfo.SetStartUpErrorDetails(ErrorMessage)
                        Return False
                    End If
                Else
                    ' A check can fail without a message, for instance after an exception that was
                    ' only logged; the existing details are then left untouched.
                    If Not String.IsNullOrEmpty(ErrorMessage) Then
                        Channel.Operations.ListenerStatusInfo.SetStartUpErrorDetails(ErrorMessage)
                    End If
                End If
            End If
        Catch ex As Exception
            Utilities.WriteToLog(MODULE_NAME, "IsEssentialsAvailableForServiceStarting", ex.Message)
        End Try

        Return False
    End Function

    Private Function IsSQLEnvironmentSuited(ByRef ErrorMessage As String) As Boolean
        ' The connection is opened only to prove the server is reachable; the Finally block closes
        ' it on every path.
        Dim cnn As System.Data.SqlClient.SqlConnection = Nothing
        Try
            If Utilities.IsSQLServerSettingsAvailable Then
                Return Common.Database.OpenSQLConnection(Utilities.SQLDBName, cnn, "IsSQLEnvironmentSuited", ErrorMessage)
            Else
                ErrorMessage = "Error occured in fetching SQL server settings."
                Return False
            End If
        Catch ex As Exception
            Utilities.WriteToLog(MODULE_NAME, "IsSQLServerSettingsAvailable", ex.Message)
        Finally
            Database.CloseSQLCOnnection(cnn)
        End Try

        Return False
    End Function

    Private Function IsXMLSettingsEnvironmentSuited(ByRef ErrorMessage As String) As Boolean
        Try
            ' Email alert settings alone are enough; without them, at least one connection manager
            ' must read security event logs, e.g. two managers with only the second flagged still
            ' passes.
            If Utilities.GetEmailAlertSettingsFromXML Is Nothing Then
                Dim lstConnectionManagers As List(Of Channel.ConnectionManagerDetails) = Utilities.GetConnectionManagerDetailsFromXML
                Dim IsSettingAvailable As Boolean = False

                If lstConnectionManagers Is Nothing Then
                    IsSettingAvailable = False
                Else
                    IsSettingAvailable = lstConnectionManagers.FirstOrDefault(Function(dom) dom.IsReadSecurityEventLogs = True) IsNot Nothing
                End If

                If Not IsSettingAvailable Then
                    ErrorMessage = "No alert settings and corresponding domain settings are defined."
                    Utilities.WriteToLog(MODULE_NAME, "IsXMLSettingsEnvironmentSuited", ErrorMessage)
                End If

                Return IsSettingAvailable
            Else
                Return True
            End If
        Catch ex As Exception
            Utilities.WriteToLog(MODULE_NAME, "IsXMLSettingsEnvironmentSuited", ex.Message)
        End Try

        Return False
    End Function

#End Region

End Class
