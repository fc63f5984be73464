' Carries one scheduled task's settings: name, start and end dates and times, repetition,
' recurrence pattern, run-as account and extra parameters. The constructor calls Reset_Renamed, so
' a new instance and a reset one hold identical defaults, and one instance can be reused by
' calling Reset_Renamed between tasks. Dates and times are kept as strings and several values as
' Object, so no format or type is checked here.
Namespace Reporting
    Friend Class TaskSchedule

        Private _taskName As String
        ''' <summary>
        ''' Declared Object, so any value can be stored; it is the only field the reset sets to
        ''' Nothing.
        ''' </summary>
        Private _selectedMonths As Object
        Private _startDate As String
        ''' <summary>
        ''' Nothing links this flag to _endDate, so _endDate may still hold text while this is
        ''' False.
        ''' </summary>
        Private _endDateSelected As Boolean
        Private _endDate As String
        Private _repeatTask As Boolean
        ''' <summary>
        ''' Object fields like this one are reset to a boxed Integer 0, not Nothing, so they are
        ''' never empty after a reset.
        ''' </summary>
        Private _repeatCount As Object
        Private _repeatDuration As Object
        Private _repeatFlag As Integer
        Private _password As String
        Private _runAs As String
        Private _startTime As String
        Private _scheduleType As Integer
        Private _interval As Object
        Private _maxIntervalValue As Object
        Private _runWeek As Integer
        Private _weekDays As Integer
        ''' <summary>
        ''' Plain flag; the reset clears it to False.
        ''' </summary>
        Private _isReCreated As Boolean
        Private _taskParameters As String


        Public Property TaskName() As String
            Get
                Return _taskName
            End Get
            Set(ByVal Value As String)
                _taskName = Value
            End Set
        End Property

        Public Property SelectedMonths() As Object
            Get
                Return _selectedMonths
            End Get
            Set(ByVal Value As Object)
                _selectedMonths = Value
            End Set
        End Property

        Public Property StartDate() As String
            Get
                Return _startDate
            End Get
            Set(ByVal Value As String)
                _startDate = Value
            End Set
        End Property

        Public Property EndDateSelected() As Boolean
            Get
                Return _endDateSelected
            End Get
            Set(ByVal Value As Boolean)
                _endDateSelected = Value
            End Set
        End Property

        Public Property EndDate() As String
            Get
                Return _endDate
            End Get
            Set(ByVal Value As String)
                _endDate = Value
            End Set
        End Property

        Public Property RepeatTask() As Boolean
            Get
                Return _repeatTask
            End Get
            Set(ByVal Value As Boolean)
                _repeatTask = Value
            End Set
        End Property

        Public Property RepeatCount() As Object
            Get
                Return _repeatCount
            End Get
            Set(ByVal Value As Object)
                _repeatCount = Value
            End Set
        End Property

        Public Property RepeatDuration() As Object
            Get
                Return _repeatDuration
            End Get
            Set(ByVal Value As Object)
                _repeatDuration = Value
            End Set
        End Property

        Public Property RepeatFlag() As Integer
            Get
                Return _repeatFlag
            End Get
            Set(ByVal Value As Integer)
                _repeatFlag = Value
            End Set
        End Property

        ''' <summary>
        ''' The password and RunAs account are kept as strings and returned exactly as assigned.
        ''' </summary>
        Public Property Password() As String
            Get
                Return _password
            End Get
            Set(ByVal Value As String)
                _password = Value
            End Set
        End Property

        Public Property RunAs() As String
            Get
                Return _runAs
            End Get
            Set(ByVal Value As String)
                _runAs = Value
            End Set
        End Property

        Public Property StartTime() As String
            Get
                Return _startTime
            End Get
            Set(ByVal Value As String)
                _startTime = Value
            End Set
        End Property

        ''' <summary>
        ''' Stored and returned as given; this class attaches no meaning to particular numbers, and
        ''' the reset sets it to 0.
        ''' </summary>
        Public Property ScheduleType() As Integer
            Get
                Return _scheduleType
            End Get
            Set(ByVal Value As Integer)
                _scheduleType = Value
            End Set
        End Property

        Public Property Interval() As Object
            Get
                Return _interval
            End Get
            Set(ByVal Value As Object)
                _interval = Value
            End Set
        End Property

        Public Property MaxIntervalValue() As Object
            Get
                Return _maxIntervalValue
            End Get
            Set(ByVal Value As Object)
                _maxIntervalValue = Value
            End Set
        End Property

        Public Property RunWeek() As Integer
            Get
                Return _runWeek
            End Get
            Set(ByVal Value As Integer)
                _runWeek = Value
            End Set
        End Property

        Public Property WeekDays() As Integer
            Get
                Return _weekDays
            End Get
            Set(ByVal Value As Integer)
                _weekDays = Value
            End Set
        End Property

        Public Property IsReCreated() As Boolean
            Get
                Return _isReCreated
            End Get
            Set(ByVal Value As Boolean)
                _isReCreated = Value
            End Set
        End Property

        ''' <summary>
        ''' Free-form text the reset clears to an empty string rather than Nothing.
        ''' </summary>
        Public Property TaskParameters() As String
            Get
                Return _taskParameters
            End Get
            Set(ByVal Value As String)
                _taskParameters = Value
            End Set
        End Property

        ''' <summary>
        ''' Restores every field to its default: empty strings for text, False for flags, 0 for the
        ''' Integer and most Object fields, and Nothing for _selectedMonths. A field added without a
        ''' line here would keep the previous task's value when an instance is reused.
        ''' </summary>
        Public Sub Reset_Renamed()
            'Initialize all the properties of Schedule Class
            _taskName = ""
            _startDate = ""
            _endDateSelected = False
            _endDate = ""
            _repeatTask = False
            _repeatFlag = 0
            _password = ""
            _runAs = ""
            _startTime = ""
            _scheduleType = 0
            ' Stores a boxed Integer 0, so after a reset a DirectCast of this value to another
            ' numeric type such as Long fails.
            _interval = 0
            _maxIntervalValue = 0
            ' Only Object field reset to Nothing instead of 0, so readers must allow for no month
            ' selection.
            _selectedMonths = Nothing
            _repeatCount = 0
            _repeatDuration = 0
            _runWeek = 0
            _weekDays = 0
            _isReCreated = False
            _taskParameters = ""
        End Sub

        ''' <summary>
        ''' Delegating to Reset_Renamed keeps the constructor and reset defaults in one place.
        ''' </summary>
        Public Sub New()
            'Initializes a new instance of the TaskSchedule class.
            Reset_Renamed()
        End Sub

    End Class

End Namespace
