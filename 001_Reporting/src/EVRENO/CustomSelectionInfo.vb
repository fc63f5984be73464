' Holds one report's field-selection settings: the selected and default field lists, a
' comma-separated form of the selection, a dirty flag, the report ID and type, and a customized
' flag. Every property only stores and returns its backing field, with no checks and no link
' between properties, so callers must keep related values in step themselves.
Namespace EVRENO
Public Class CustomSelectionInfo
    ''' <summary>
    ''' Typed Object, so any value, including Nothing, is stored and handed back as is, with no
    ''' check on its shape.
    ''' </summary>
    Private mvarSelectedFieldList As Object
    Private mvarDefaultFieldList As Object
    ''' <summary>
    ''' Not derived from SelectedFieldList: setting the list leaves this string unchanged, and the
    ''' reverse is also true.
    ''' </summary>
    Private mvarCommaSeperatedSelectedFieldList As String
    ''' <summary>
    ''' Nothing in this class sets the flag except its own setter, so it stays False until a caller
    ''' marks the selection changed.
    ''' </summary>
    Private mvarIsDirty As Boolean
    Private mvarReportID As String
    Private mvarReportType As Integer
    Private mvarIsCustomized As Boolean
    Public Property SelectedFieldList() As Object
        Get
            SelectedFieldList = mvarSelectedFieldList
        End Get
        Set(ByVal Value As Object)
            mvarSelectedFieldList = Value
        End Set
    End Property
    Public Property DefaultFieldList() As Object
        Get
            DefaultFieldList = mvarDefaultFieldList
        End Get
        Set(ByVal Value As Object)
            mvarDefaultFieldList = Value
        End Set
    End Property
    Public Property CommaSeperatedSelectedFieldList() As String
        Get
            CommaSeperatedSelectedFieldList = mvarCommaSeperatedSelectedFieldList
        End Get
        Set(ByVal Value As String)
            mvarCommaSeperatedSelectedFieldList = Value
        End Set
    End Property
    Public Property IsDirty() As Boolean
        Get
            IsDirty = mvarIsDirty
        End Get
        Set(ByVal Value As Boolean)
            mvarIsDirty = Value
        End Set
    End Property
    Public Property ReportID() As String
        Get
            ReportID = mvarReportID
        End Get
        Set(ByVal Value As String)
            mvarReportID = Value
        End Set
    End Property
    Public Property ReportType() As Integer
        Get
            ReportType = mvarReportType
        End Get
        Set(ByVal Value As Integer)
            mvarReportType = Value
        End Set
    End Property

    Public Property IsCustomized As Boolean
        Get
            IsCustomized = mvarIsCustomized
        End Get
        Set(value As Boolean)
            mvarIsCustomized = Value
        End Set
    End Property
End Class
End Namespace
