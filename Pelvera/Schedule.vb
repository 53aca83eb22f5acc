Namespace Global.Pelvera.Windows.Application.Schedule

    ''' <summary>
    ''' Questions about the product's scheduled tasks, asked of the scheduler COM component the
    ''' product associates by ProgID and schedule handle.
    ''' </summary>
    Public Class ScheduleTaskSettings
        Private Shared _progId As String
        Private Shared _scheduleHandle As String

        ''' <summary>The program the product's own tasks run; compared by IsTaskExists when asked.</summary>
        Public Shared Property ScheduleTaskRunnerAbsolutePath As String

        Public Shared Sub AssociateProductScheduleHandle(ByVal progId As String, ByVal scheduleHandle As String)
            _progId = progId
            _scheduleHandle = scheduleHandle
        End Sub

        ''' <summary>True when the task exists; with matchRunner also only when it runs ScheduleTaskRunnerAbsolutePath.</summary>
        Public Shared Function IsTaskExists(ByVal taskName As String, ByVal matchRunner As Boolean) As Boolean
            Dim job As Object = FindJob(taskName)
            If job Is Nothing Then Return False
            If Not matchRunner Then Return True
            Return String.Equals(CStr(job.ApplicationName), ScheduleTaskRunnerAbsolutePath, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Shared Function IsTaskRunning(ByVal taskName As String) As Boolean
            Dim job As Object = FindJob(taskName)
            Return job IsNot Nothing AndAlso String.Equals(CStr(job.Status), "Running", StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>The scheduler's Job(name), or Nothing when it has no such task.</summary>
        Private Shared Function FindJob(ByVal taskName As String) As Object
            Dim scheduler As Object = CreateObject(_progId)
            scheduler.ScheduleHandle = _scheduleHandle
            Try
                Return scheduler.Job(taskName)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class

End Namespace
