' Holds the settings for one report as plain mutable state: identifiers, database and table names,
' field lists, SQL text, filter mode and category, report type and two flags. Every property is a
' direct get/set over its backing field. No value is validated, derived or kept in step with
' another here, so callers fill these settings and read them back. Only the constructor assigns
' anything on its own, giving the two flags and the edit mode their starting values.
Imports EVRENOManager60

Namespace Reporting
Friend Class ReportSettings

    ''' <summary>
    ''' Stored as Object, but it is only written through the String setter of FilterName, so it
    ''' holds a String or Nothing.
    ''' </summary>
    Private m_filterName As Object 'filter name
    Private m_selectedTabName As String 'current selected tab name
    Private m_reportID As String 'Report ID
    Private m_domainName As String 'domain name to which report will apply
    Private m_hostName As String 'host name
    ''' <summary>
    ''' Both field lists are typed Object, so any collection can be stored. The setters keep the
    ''' reference passed in, so the caller and these settings share the same list instance.
    ''' </summary>
    Private m_fieldsList As Object 'columns list
    Private m_selectedFieldsList As Object 'selected fields list
    Private m_mode As SavedFilterManager.FilterEditMode 'filter mode
    Private m_reportDatabaseName As String 'db name
    Private m_reportTableName As String
    Private m_defaultSQLQuery As String 'sql querystring
    Private m_sqlWhereClause As String 'sql where clause
    Private m_commaSeparatedFieldsList As String 'comma separated fields string
    ''' <summary>
    ''' Enum fields that the constructor does not set, such as this one and m_reportType, start at
    ''' the enum's zero value. The strings start as Nothing.
    ''' </summary>
    Private m_filterType As SavedFilterManager.FilterCategory
    Private m_isDirty As Boolean
    Private m_loadFieldValues As Boolean
    Private m_reportType As EVRENOManager60.Support.Common.ReportTypeEnum


    Public Property ReportType() As EVRENOManager60.Support.Common.ReportTypeEnum
        Get
            Return m_reportType
        End Get
        Set(ByVal value As EVRENOManager60.Support.Common.ReportTypeEnum)
            m_reportType = value
        End Set
    End Property

    Public Property FilterType() As SavedFilterManager.FilterCategory
        Get
            Return m_filterType
        End Get
        Set(ByVal value As SavedFilterManager.FilterCategory)
            m_filterType = value
        End Set
    End Property

    Public Property SelectedTabName() As String
        Get
            Return Me.m_selectedTabName
        End Get
        Set(ByVal value As String)
            Me.m_selectedTabName = value
        End Set
    End Property

    Public Property DomainName() As String
        Get
            Return Me.m_domainName
        End Get
        Set(ByVal value As String)
            Me.m_domainName = value
        End Set
    End Property

    Public Property FieldsList() As Object
        Get
            Return Me.m_fieldsList
        End Get
        Set(ByVal value As Object)
            Me.m_fieldsList = value
        End Set
    End Property

    Public Property SelectedFieldsList() As Object
        Get
            Return Me.m_selectedFieldsList
        End Get
        Set(ByVal value As Object)
            Me.m_selectedFieldsList = value
        End Set
    End Property

    Public Property Mode() As SavedFilterManager.FilterEditMode
        Get
            Return Me.m_mode
        End Get
        Set(ByVal value As SavedFilterManager.FilterEditMode)
            Me.m_mode = value
        End Set
    End Property

    Public Property ReportID() As String
        Get
            Return Me.m_reportID
        End Get
        Set(ByVal value As String)
            Me.m_reportID = value
        End Set
    End Property

    Public Property ReportDatabaseName() As String
        Get
            Return Me.m_reportDatabaseName
        End Get
        Set(ByVal value As String)
            Me.m_reportDatabaseName = value
        End Set
    End Property

    Public Property ReportTableName() As String
        Get
            Return Me.m_reportTableName
        End Get
        Set(ByVal value As String)
            Me.m_reportTableName = value
        End Set
    End Property

    Public Property HostName() As String
        Get
            Return Me.m_hostName
        End Get
        Set(ByVal value As String)
            Me.m_hostName = value
        End Set
    End Property


    Public Property DefaultSQLQuery() As String
        Get
            Return Me.m_defaultSQLQuery
        End Get
        Set(ByVal value As String)
            Me.m_defaultSQLQuery = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from DefaultSQLQuery. Nothing here joins the two into one statement, so any
    ''' combining happens in the caller.
    ''' </summary>
    Public Property SQLWhereClause() As String
        Get
            Return Me.m_sqlWhereClause
        End Get
        Set(ByVal value As String)
            Me.m_sqlWhereClause = value
        End Set
    End Property

    ''' <summary>
    ''' No setter in this class raises this flag, so changing other properties leaves it False until
    ''' a caller sets it explicitly.
    ''' </summary>
    Public Property IsDirty() As Boolean
        Get
            Return Me.m_isDirty
        End Get
        Set(ByVal value As Boolean)
            Me.m_isDirty = value
        End Set
    End Property

    Public Property LoadFieldValues() As Boolean
        Get
            Return Me.m_loadFieldValues
        End Get
        Set(ByVal value As Boolean)
            Me.m_loadFieldValues = value
        End Set
    End Property

    Public Property FilterName() As String
        Get
            ' CType of Nothing gives Nothing, so a filter that was never named reads back as
            ' Nothing rather than an empty string.
            Return CType(Me.m_filterName, String)
        End Get
        Set(ByVal value As String)
            Me.m_filterName = value
        End Set
    End Property

    ''' <summary>
    ''' Not derived from FieldsList or SelectedFieldsList. Updating either list does not refresh
    ''' this string, so the caller must keep them consistent.
    ''' </summary>
    Public Property CommaSeparatedFieldsList() As String
        Get
            Return Me.m_commaSeparatedFieldsList
        End Get
        Set(ByVal value As String)
            Me.m_commaSeparatedFieldsList = value
        End Set
    End Property

    ''' <summary>
    ''' New settings start with LoadFieldValues True, IsDirty False and edit mode
    ''' SavedFilterModeNone. Every other member keeps its type default until assigned.
    ''' </summary>
    Public Sub New()

        LoadFieldValues = True
        IsDirty = False
        Me.Mode = SavedFilterManager.FilterEditMode.SavedFilterModeNone
        If Not IsNothing(m_fieldsList) Then
            m_fieldsList = Nothing
        End If
        If Not IsNothing(m_selectedFieldsList) Then
            m_selectedFieldsList = Nothing
        End If
    End Sub


End Class
End Namespace
