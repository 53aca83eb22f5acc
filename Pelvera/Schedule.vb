Namespace Global.Pelvera.Windows.Application.Schedule

    ''' <summary>
    ''' Questions about the product's scheduled tasks, asked of the scheduler COM component the
    ''' product associates by ProgID and schedule handle.
    ''' </summary>
    Public Class ScheduleTaskSettings
        Private Shared _progId As String
        Private Shared _scheduleHandle As String

        ''' <summary>The program the product's own tasks run.</summary>
        Public Shared Property ScheduleTaskRunnerAbsolutePath As String

        Public Shared Sub AssociateProductScheduleHandle(ByVal progId As String, ByVal scheduleHandle As String)
            _progId = progId
            _scheduleHandle = scheduleHandle
        End Sub

        Public Shared Function IsTaskExists(ByVal taskName As String, ByVal matchRunner As Boolean) As Boolean
            Return FindJob(taskName) IsNot Nothing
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
