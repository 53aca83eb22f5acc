' Holds the settings for one scheduled task: name, run-as account, start and end dates and time,
' schedule type, interval, repeat options, week and month choices, parameters and last known
' status. The class only stores values. Dates and times are kept as strings and several settings
' as Object, so the code that builds or reads the task does the parsing and casting. The
' constructor gives every field a starting value, so no String field starts as Nothing.
Namespace Configuration
Friend Class ScheduledTaskSettings
    Public Property TaskName() As String
        Get
            Return strTaskName
        End Get
        Set(ByVal value As String)
            strTaskName = value
        End Set
    End Property
    ''' <summary>
    ''' Object-typed, so any value can be stored and readers must cast. It starts as Nothing, unlike
    ''' the other Object settings, which start at 0.
    ''' </summary>
    Public Property SelectedMonths() As Object
        Get
            Return arrMonth
        End Get
        Set(ByVal value As Object)
            arrMonth = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as text exactly as given; no date format is checked here.
    ''' </summary>
    Public Property StartDate() As String
        Get
            Return strStartDate
        End Get
        Set(ByVal value As String)
            strStartDate = value
        End Set
    End Property
    ''' <summary>
    ''' Only a flag; EndDate keeps its text whether this is True or False.
    ''' </summary>
    Public Property EndDateSelected() As Boolean
        Get
            Return chkEndDateSelected
        End Get
        Set(ByVal value As Boolean)
            chkEndDateSelected = value
        End Set
    End Property

    Public Property EndDate() As String
        Get
            Return strEndDate
        End Get
        Set(ByVal value As String)
            strEndDate = value
        End Set
    End Property
    ''' <summary>
    ''' RepeatTask, RepeatFlag, RepeatCount and RepeatDuration are independent; setting RepeatTask
    ''' to False does not reset the others.
    ''' </summary>
    Public Property RepeatTask() As Boolean
        Get
            Return chkRepeatTask
        End Get
        Set(ByVal value As Boolean)
            chkRepeatTask = value
        End Set
    End Property

    Public Property RepeatCount() As Object
        Get
            Return arrRepeatCount
        End Get
        Set(ByVal value As Object)
            arrRepeatCount = value
        End Set
    End Property

    Public Property RepeatDuration() As Object
        Get
            Return arrRepeatDuration
        End Get
        Set(ByVal value As Object)
            arrRepeatDuration = value
        End Set
    End Property
    Public Property RepeatFlag() As Integer
        Get
            Return intRepeatFlag
        End Get
        Set(ByVal value As Integer)
            intRepeatFlag = value
        End Set
    End Property
    ''' <summary>
    ''' Held as an ordinary String; this class does no encoding or clearing of it.
    ''' </summary>
    Public Property Password() As String
        Get
            Return strPassword
        End Get
        Set(ByVal value As String)
            strPassword = value
        End Set
    End Property
    Public Property RunAs() As String
        Get
            Return strRunAs
        End Get
        Set(ByVal value As String)
            strRunAs = value
        End Set
    End Property
    Public Property StartTime() As String
        Get
            Return strStartTime
        End Get
        Set(ByVal value As String)
            strStartTime = value
        End Set
    End Property
    ''' <summary>
    ''' An Integer code with no enum shown; it is 0 until assigned.
    ''' </summary>
    Public Property ScheduleType() As Integer
        Get
            Return intScheduleType
        End Get
        Set(ByVal value As Integer)
            intScheduleType = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as the Integer 0 boxed in an Object, as MaxIntervalValue, RepeatCount and
    ''' RepeatDuration also do.
    ''' </summary>
    Public Property Interval() As Object
        Get
            Return arrInterval
        End Get
        Set(ByVal value As Object)
            arrInterval = value
        End Set
    End Property
    Public Property MaxIntervalValue() As Object
        Get
            Return arrMaxIntervalValue
        End Get
        Set(ByVal value As Object)
            arrMaxIntervalValue = value
        End Set
    End Property
    Public Property RunWeek() As Integer
        Get
            Return intRunWeek
        End Get
        Set(ByVal value As Integer)
            intRunWeek = value
        End Set
    End Property

    ''' <summary>
    ''' RunWeek and WeekDays are plain Integers; this class gives no meaning to particular values.
    ''' </summary>
    Public Property WeekDays() As Integer
        Get
            Return intWeekDays
        End Get
        Set(ByVal value As Integer)
            intWeekDays = value
        End Set
    End Property

    ''' <summary>
    ''' Plain flag; nothing in this class sets it apart from the constructor default.
    ''' </summary>
    Public Property IsReCreated() As Boolean
        Get
            Return blnIsReCreated
        End Get
        Set(ByVal value As Boolean)
            blnIsReCreated = value
        End Set
    End Property

    Public Property TaskParameters() As String
        Get
            Return strTaskParameters
        End Get
        Set(ByVal value As String)
            strTaskParameters = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as String.Empty. SharedDefinitions defines status strings such as
    ''' SCHEDULE_TASK_RUNNING, but this class does not limit TaskStatus to them.
    ''' </summary>
    Public Property TaskStatus() As String
        Get
            Return strTaskStatus
        End Get
        Set(ByVal value As String)
            strTaskStatus = value
        End Set
    End Property

    Public Sub New()
        strTaskName = ""
        strStartDate = ""
        chkEndDateSelected = False
        strEndDate = ""
        chkRepeatTask = False
        intRepeatFlag = 0
        strPassword = ""
        strRunAs = ""
        strStartTime = ""
        intScheduleType = 0
        arrInterval = 0
        arrMaxIntervalValue = 0
        arrMonth = Nothing
        arrRepeatCount = 0
        arrRepeatDuration = 0
        intRunWeek = 0
        intWeekDays = 0
        blnIsReCreated = False
        strTaskParameters = ""
        strTaskStatus = String.Empty
    End Sub
    ''' <summary>
    ''' The backing fields follow the constructor; Visual Basic allows this, and the order has no
    ''' effect.
    ''' </summary>
    Private strTaskName As String
    Private arrMonth As Object
    Private strStartDate As String
    Private chkEndDateSelected As Boolean
    Private strEndDate As String
    Private chkRepeatTask As Boolean
    Private arrRepeatCount As Object
    Private arrRepeatDuration As Object
    Private intRepeatFlag As Integer
    Private strPassword As String
    Private strRunAs As String
    Private strStartTime As String
    Private intScheduleType As Integer
    Private arrInterval As Object
    Private arrMaxIntervalValue As Object
    Private intRunWeek As Integer
    Private intWeekDays As Integer
    Private blnIsReCreated As Boolean
    Private strTaskParameters As String
    Private strTaskStatus As String
End Class
End Namespace
