' Stand-in for the COM server ADCTSCHEDULEMGR.JobScheduler (the product's library over the Windows Task Scheduler).
' The tasks are kept in ADCTSCHEDULEMGR/ScheduledTasks.xml under the user's application data; StartTask runs the
' task's program with its parameters and StopTask ends it. Nothing runs the tasks at their scheduled times here.
Imports System.Diagnostics
Imports System.IO

Namespace ADCTSCHEDULEMGR

    Public Class JobScheduler
        Private Shared ReadOnly StoreFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ADCTSCHEDULEMGR", "ScheduledTasks.xml")
        Private _edited As ScheduledJob

        Public Property ScheduleHandle As String

        Private Shared Function LoadStore() As XElement
            If File.Exists(StoreFile) Then Return XElement.Load(StoreFile)
            Return New XElement("Tasks")
        End Function

        Private Shared Function FindTask(ByVal store As XElement, ByVal name As String) As XElement
            Return store.Elements("Task").FirstOrDefault(Function(t) String.Equals(CStr(t.@Name), name, StringComparison.OrdinalIgnoreCase))
        End Function

        Private Shared Sub Store(ByVal task As XElement)
            Dim tasks = LoadStore()
            Dim old = FindTask(tasks, task.@Name)
            If old IsNot Nothing Then old.Remove()
            tasks.Add(New XElement(task))
            Directory.CreateDirectory(Path.GetDirectoryName(StoreFile))
            tasks.Save(StoreFile)
        End Sub

        ''' <summary>The saved task; raises an error when there is none of that name.</summary>
        Public Function Job(ByVal name As String) As ScheduledJob
            Dim task = FindTask(LoadStore(), name)
            If task Is Nothing Then Throw New FileNotFoundException("The task '" & name & "' does not exist.")
            Return New ScheduledJob(task)
        End Function

        Public Sub AddTask(ByVal name As String)
            If FindTask(LoadStore(), name) IsNot Nothing Then Throw New IOException("The task '" & name & "' already exists.")
            _edited = New ScheduledJob(New XElement("Task", New XAttribute("Name", name)))
        End Sub

        ''' <summary>The task that SaveTask writes: the one just added, or the saved one of that name.</summary>
        Public Function EditTask(ByVal name As String) As ScheduledJob
            If _edited Is Nothing OrElse Not String.Equals(_edited.Element.@Name, name, StringComparison.OrdinalIgnoreCase) Then _edited = Job(name)
            Return _edited
        End Function

        Public Sub SaveTask()
            Store(_edited.Element)
        End Sub

        Public Sub DeleteTask(ByVal name As String)
            Dim tasks = LoadStore()
            Dim task = FindTask(tasks, name)
            If task Is Nothing Then Throw New FileNotFoundException("The task '" & name & "' does not exist.")
            task.Remove()
            tasks.Save(StoreFile)
        End Sub

        Public Sub StartTask(ByVal name As String)
            Dim task = Job(name)
            ' Windows paths: backslashes and any case of the file name.
            Dim program = task.ApplicationName.Replace("\"c, Path.DirectorySeparatorChar)
            If Not File.Exists(program) AndAlso Directory.Exists(Path.GetDirectoryName(program)) Then program = If(Directory.GetFiles(Path.GetDirectoryName(program)).FirstOrDefault(Function(f) String.Equals(f, program, StringComparison.OrdinalIgnoreCase)), program)
            Dim p = Process.Start(New ProcessStartInfo(program, task.Parameters) With {.UseShellExecute = False})
            task.Element.SetAttributeValue("ProcessId", p.Id)
            Store(task.Element)
        End Sub

        Public Sub StopTask(ByVal name As String)
            Dim p = Job(name).RunningProcess
            If p IsNot Nothing Then p.Kill()
        End Sub
    End Class

    ''' <summary>One task: its program, account and schedules.</summary>
    Public Class ScheduledJob
        Friend ReadOnly Element As XElement

        Friend Sub New(ByVal task As XElement)
            Element = task
        End Sub

        Public Property Account As String
            Get
                Return CStr(Element.@Account)
            End Get
            Set(ByVal value As String)
                Element.@Account = value
            End Set
        End Property

        ''' <summary>Held for the account but not stored: here the program runs as the current user.</summary>
        Public Property Password As String

        Public Property ApplicationName As String
            Get
                Return CStr(Element.@ApplicationName)
            End Get
            Set(ByVal value As String)
                Element.@ApplicationName = value
            End Set
        End Property

        Public Property Parameters As String
            Get
                Return CStr(Element.@Parameters)
            End Get
            Set(ByVal value As String)
                Element.@Parameters = value
            End Set
        End Property

        Friend ReadOnly Property RunningProcess As Process
            Get
                If Element.@ProcessId Is Nothing Then Return Nothing
                Try
                    Dim p = Process.GetProcessById(CInt(Element.@ProcessId))
                    If Not p.HasExited Then Return p
                Catch ex As ArgumentException
                End Try
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Status As String
            Get
                Return If(RunningProcess Is Nothing, "Ready", "Running")
            End Get
        End Property

        Public Function Schedule(ByVal index As Integer) As ScheduleTrigger
            Dim trigger = Element.Elements("Schedule").FirstOrDefault(Function(s) CInt(s.@Index) = index)
            If trigger Is Nothing Then Throw New ArgumentException("The task has no schedule " & index & ".")
            Return New ScheduleTrigger(trigger)
        End Function

        Public Function EditSchedule(ByVal index As Integer) As ScheduleTrigger
            If Not Element.Elements("Schedule").Any(Function(s) CInt(s.@Index) = index) Then Element.Add(New XElement("Schedule", New XAttribute("Index", index), New XAttribute("ScheduleType", 0)))
            Return Schedule(index)
        End Function

        Public Sub GetTaskIdleTime(ByRef idleMinutes As Object, ByRef deadlineMinutes As Object)
            idleMinutes = CInt(Element.@IdleMinutes)
            deadlineMinutes = CInt(Element.@IdleDeadline)
        End Sub

        Public Sub SetTaskIdleTime(ByVal idleMinutes As Integer, ByVal deadlineMinutes As Integer)
            Element.@IdleMinutes = idleMinutes
            Element.@IdleDeadline = deadlineMinutes
        End Sub
    End Class

    ''' <summary>One schedule of a task. Types: 0 daily, 1 weekly, 2 monthly by date, 3 monthly by week day, 4 once,
    ''' 5 at start-up, 6 at log-on, 7 when idle. Dates (MM/dd/yyyy) and times are kept as given.</summary>
    Public Class ScheduleTrigger
        Private ReadOnly _element As XElement

        Friend Sub New(ByVal schedule As XElement)
            _element = schedule
        End Sub

        Public Property ScheduleType As Integer
            Get
                Return CInt(_element.@ScheduleType)
            End Get
            Set(ByVal value As Integer)
                _element.@ScheduleType = value
            End Set
        End Property

        Public Property StartDate As String
            Get
                Return CStr(_element.@StartDate)
            End Get
            Set(ByVal value As String)
                _element.@StartDate = value
            End Set
        End Property

        Public Property EndDate As String
            Get
                Return CStr(_element.@EndDate)
            End Get
            Set(ByVal value As String)
                _element.@EndDate = value
            End Set
        End Property

        Public Property StartTime As String
            Get
                Return CStr(_element.@StartTime)
            End Get
            Set(ByVal value As String)
                _element.@StartTime = value
            End Set
        End Property

        Private Function Read(ByVal name As String) As Integer
            Return CInt(_element.Attribute(name)?.Value)
        End Function

        Public Sub SetDaysInterval(ByVal days As Integer)
            ScheduleType = 0
            _element.@Interval = days
        End Sub

        Public Sub GetDaysInterval(ByRef days As Object)
            days = Read("Interval")
        End Sub

        Public Sub SetWeekInfo(ByVal weeks As Integer, ByVal weekDays As String)
            ScheduleType = 1
            _element.@Interval = weeks
            _element.@Days = weekDays
        End Sub

        Public Sub GetWeekInfo(ByRef weeks As Object, ByRef weekDays As Object)
            weeks = Read("Interval")
            weekDays = CStr(_element.@Days)
        End Sub

        Public Sub SetMonthlyDateInfo(ByVal monthDay As Integer, ByVal months As String)
            ScheduleType = 2
            _element.@Interval = monthDay
            _element.@Months = months
        End Sub

        Public Sub GetMonthlyDateInfo(ByRef monthDay As Object, ByRef months As Object)
            monthDay = Read("Interval")
            months = CStr(_element.@Months)
        End Sub

        Public Sub SetMonthlyDOWInfo(ByVal weekDay As Integer, ByVal runWeek As Integer, ByVal months As String)
            ScheduleType = 3
            _element.@WeekDay = weekDay
            _element.@RunWeek = runWeek
            _element.@Months = months
        End Sub

        Public Sub GetMonthlyDOWInfo(ByRef runWeek As Object, ByRef weekDay As Object, ByRef months As Object)
            runWeek = Read("RunWeek")
            weekDay = Read("WeekDay")
            months = CStr(_element.@Months)
        End Sub

        ''' <summary>Repeats the task every intervalMinutes for durationMinutes; flag 1 ends a running task at the end.</summary>
        Public Sub SetRepeatTask(ByVal durationMinutes As Integer, ByVal intervalMinutes As Integer, ByVal flag As Integer)
            _element.@RepeatDuration = durationMinutes
            _element.@RepeatInterval = intervalMinutes
            _element.@RepeatFlag = flag
        End Sub

        Public Sub GetRepeatTask(ByRef intervalMinutes As Object, ByRef durationMinutes As Object, ByRef flag As Object)
            intervalMinutes = Read("RepeatInterval")
            durationMinutes = Read("RepeatDuration")
            flag = Read("RepeatFlag")
        End Sub
    End Class

End Namespace
