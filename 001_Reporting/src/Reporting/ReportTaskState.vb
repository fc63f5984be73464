Namespace Reporting
    ''' <summary>
    ''' Schedule Tasks
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class ReportTaskState

        ''' <summary>
        ''' Holds a reference to the Task Name in the task scheduler
        ''' </summary>
        ''' <remarks></remarks>
        Private _taskName As String

        ''' <summary>
        ''' Holds the mode for the current task being processed
        ''' </summary>
        ''' <remarks></remarks>
        Private _mode As String

        ''' <summary>
        ''' Holds the status flag for the current task being processed
        ''' </summary>
        ''' <remarks></remarks>
        Private _isDirty As Boolean

        ''' <summary>
        ''' Holds the flag to determine whether there is an error with the current task
        ''' </summary>
        ''' <remarks></remarks>
        Private _taskError As Boolean

        ''' <summary>
        ''' Clears every field except IsAzureReport, which keeps its last value. New calls this, and
        ''' calling it again lets one instance be reused for another task.
        ''' </summary>
        Public Sub Initialize()
            'Initialize State
            _taskError = False
            _taskName = String.Empty
            _mode = String.Empty
            _isDirty = False
            ' The cleared report type is -1 cast to ReportTypeEnum, not 0, so code that compares
            ' ReportType with the enum's members should allow for it.
            _reportType = -1
        End Sub

        ''' <summary>
        ''' Holds a reference to the report type
        ''' </summary>
        ''' <remarks></remarks>
        Private _reportType As EVRENOManager60.Support.Common.ReportTypeEnum
        ''' <summary>
        ''' Gets or Sets the report type
        ''' </summary>
        ''' <value>Value indicating report type.</value>
        ''' <returns>Value indicating report type.</returns>
        Public Property ReportType() As EVRENOManager60.Support.Common.ReportTypeEnum
            Get
                Return _reportType
            End Get
            Set(ByVal value As EVRENOManager60.Support.Common.ReportTypeEnum)
                _reportType = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or Sets the Task Name
        ''' </summary>
        ''' <value>The name of the task.</value>
        ''' <returns>The name of the task.</returns>
        Public Property TaskName() As String
            Get
                Return _taskName
            End Get
            Set(ByVal value As String)
                _taskName = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or Sets the Mode
        ''' </summary>
        ''' <value>The mode of the report.</value>
        ''' <returns>The mode of the report.</returns>
        Public Property Mode() As String
            Get
                Return _mode
            End Get
            Set(ByVal value As String)
                _mode = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or Sets the Status
        ''' </summary>
        ''' <value>If the report is dirty or not.</value>
        ''' <returns>If the report is dirty or not.</returns>
        Public Property IsDirty() As Boolean
            Get
                ' IsDirty and TaskError are plain flags that only Initialize clears. Nothing in
                ' this class sets them.
                Return _isDirty
            End Get
            Set(ByVal value As Boolean)
                _isDirty = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or Sets if Task error has come or not
        ''' </summary>
        ''' <value>If the report task has an error or not.</value>
        ''' <returns>If the report task has an error or not.</returns>
        Public Property TaskError() As Boolean
            Get
                Return _taskError
            End Get
            Set(ByVal value As Boolean)
                _taskError = value
            End Set
        End Property

        ''' <summary>
        ''' This holds a String, not a Boolean, and defaults to Nothing. Initialize does not reset
        ''' it.
        ''' </summary>
        Private _isAzureReport As String = Nothing

        Public Property IsAzureReport() As String
            Get
                Return _isAzureReport
            End Get
            Set(ByVal Value As String)
                _isAzureReport = Value
            End Set
        End Property

        ''' <summary>
        ''' Calls Initialize, so TaskName and Mode start as empty strings rather than Nothing.
        ''' </summary>
        Public Sub New()
            Initialize()
        End Sub
    End Class

End Namespace
