' Holds the options for one audit log report as a plain settings object: event names, user
' addresses, a date range with a range-type label, a report name, an all-users flag and a save
' flag, with no validation and no logic linking them.
Namespace EVRENO
Public Class AuditLogReports
    Private _saveReport As Boolean = False
    ''' <summary>
    ''' Starts as an empty list, so the getter returns a usable list until a caller assigns Nothing;
    ''' the setter stores the caller's list reference, so later changes to that list show up here.
    ''' </summary>
    Private _SelectedEvents As List(Of String) = New List(Of String)
    ''' <summary>
    ''' New DateTime() is DateTime.MinValue, and nothing here checks that FromDate comes before
    ''' ToDate.
    ''' </summary>
    Private _FromDate As DateTime = New DateTime()
    Private _ToDate As DateTime = New DateTime()
    Private _DayRangeFilterType As String = Nothing
    Private _ReportName As String = Nothing
    Private _SelectedUsers As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Kept separate from SelectedUsers; setting one never clears or changes the other.
    ''' </summary>
    Private _AllUsers As Boolean = False

    Property ReportName() As String
        Get
            Return _ReportName
        End Get
        Set(ByVal value As String)
            _ReportName = value
        End Set
    End Property
    Property DayRangeFilterType() As String
        Get
            Return _DayRangeFilterType
        End Get
        Set(ByVal value As String)
            _DayRangeFilterType = value
        End Set
    End Property
    Property saveReport() As Boolean
        Get
            Return _saveReport
        End Get
        Set(ByVal value As Boolean)
            _saveReport = value
        End Set
    End Property

    Property SelectedEvents() As List(Of String)
        Get
            Return _SelectedEvents
        End Get
        Set(ByVal value As List(Of String))
            _SelectedEvents = value
        End Set
    End Property

    Property FromDate() As DateTime
        Get
            Return _FromDate
        End Get
        Set(ByVal value As DateTime)
            _FromDate = value
        End Set
    End Property
    Property ToDate() As DateTime
        Get
            Return _ToDate
        End Get
        Set(ByVal value As DateTime)
            _ToDate = value
        End Set
    End Property

    Property SelectedUsers() As List(Of String)
        Get
            Return _SelectedUsers
        End Get
        Set(ByVal value As List(Of String))
            _SelectedUsers = value
        End Set
    End Property

    Property AllUsers() As Boolean
        Get
            Return _AllUsers
        End Get
        Set(ByVal value As Boolean)
            _AllUsers = value
        End Set
    End Property

End Class
End Namespace
