Imports EVRENOManager60.Support.Common

Namespace Reporting
''' <summary>
''' The report properties of the built-in report window, as the callers and the other parts of the
''' class read and set them. Most are kept in the fields of BuiltinReportForm.vb.
''' </summary>
Partial Friend Class BuiltinReportForm

    Private mstrCurrentADObjectClassName As String
    'The DNS name of the report's domain; the caption shows it before the NetBIOS name.
    Private gstrTempSelectedDomainDNSDomainName As String

    Public ReadOnly Property ReportType() As Short
        Get
            Return ReportConstants.ReportWindowKind.BuiltinReport
        End Get
    End Property

    Public ReadOnly Property WindowType() As Short
        Get
            Return ReportConstants.ReportWindowKind.BuiltinReport
        End Get
    End Property

    Public Property HasReportInfoChanged() As Boolean

    Public Property BuiltinReportType() As ReportConstants.BuiltinReportType
        Get
            Return _reportTypeKind
        End Get
        Set(ByVal Value As ReportConstants.BuiltinReportType)
            _reportTypeKind = Value
        End Set
    End Property

    ' The built-in object report item (EVRENOManager60.BuiltinReportItem) of the report.
    Public Property BuiltinReportItemObject() As Object
        Get
            Return _builtinReportItem
        End Get
        Set(ByVal Value As Object)
            _builtinReportItem = Value
        End Set
    End Property

    Public Property BuiltinSecurityReportItemObject() As EVRENOManager60.BuiltinSecurityReportSelInfo
        Get
            Return _securityReportItem
        End Get
        Set(ByVal Value As EVRENOManager60.BuiltinSecurityReportSelInfo)
            _securityReportItem = Value
        End Set
    End Property

    Public Property CurrentHostName() As String
        Get
            Return _hostName
        End Get
        Set(ByVal Value As String)
            _hostName = Value
        End Set
    End Property

    Public Property CurrentDomainName() As String
        Get
            Return _domainName
        End Get
        Set(ByVal Value As String)
            _domainName = Value
        End Set
    End Property

    Public ReadOnly Property CurrentDomainDisplayName() As String
        Get
            Return gstrTempSelectedDomainDNSDomainName
        End Get
    End Property

    ''' <summary>A new value, not empty, is stored and marks the report info as changed.</summary>
    Private Sub SetReportInfo(ByRef strField As String, ByVal strValue As String)
        If Not String.IsNullOrEmpty(strValue) AndAlso strField <> strValue Then
            strField = strValue
            HasReportInfoChanged = True
        End If
    End Sub

    Public Property CurrentConnectionObjectID() As String
        Get
            Return _connectionDomain
        End Get
        Set(ByVal Value As String)
            SetReportInfo(_connectionDomain, Value)
        End Set
    End Property

    Public Property CurrentReportID() As String
        Get
            Return _reportKey
        End Get
        Set(ByVal Value As String)
            SetReportInfo(_reportKey, Value)
        End Set
    End Property

    Public Property CurrentReportName() As String
        Get
            Return _reportCaption
        End Get
        Set(ByVal Value As String)
            SetReportInfo(_reportCaption, Value)
        End Set
    End Property

    Public Property CurrentADObjectDisplayName() As String

    Public Property CurrentADObjectClassName() As String
        Get
            Return mstrCurrentADObjectClassName
        End Get
        Set(ByVal Value As String)
            SetReportInfo(mstrCurrentADObjectClassName, Value)
        End Set
    End Property

    ' The report's database, where the grid, the quick filter and the saved filters read it.
    Public Property ReportDBName() As String
        Get
            Return _builtinFilterPath
        End Get
        Set(ByVal Value As String)
            _builtinFilterPath = Value
        End Set
    End Property

    ' The databases of a built-in security report, one per scanned domain controller.
    Public Property SecurityReportDBName() As Object
        Get
            Return _permissionsData
        End Get
        Set(ByVal Value As Object)
            _permissionsData = Value
        End Set
    End Property

    Public Property ReportTableName() As Object
        Get
            Return _sortExpression
        End Get
        Set(ByVal Value As Object)
            _sortExpression = CStr(Value)
        End Set
    End Property

    Public Property ReportSQLQuery() As String
        Get
            Return _baseQuery
        End Get
        Set(ByVal Value As String)
            _baseQuery = Value
        End Set
    End Property

    Public Property ReportViewerSQLQuery() As String
        Get
            Return _lastReportQuery
        End Get
        Set(ByVal Value As String)
            _lastReportQuery = Value
        End Set
    End Property

    ''' <summary>
    ''' The saved filter selected in the filter list, or an empty string for "--No Filter Applied--"
    ''' (item data -1). Setting it only keeps the name.
    ''' </summary>
    Public Property CurrentFilterName() As String
        Get
            If cboAdvancedFilters.Items.Count > 0 AndAlso cboAdvancedFilters.SelectedIndex >= 0 Then
                If VB6.GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
                    Return cboAdvancedFilters.Text
                End If
            End If
            Return String.Empty
        End Get
        Set(ByVal Value As String)
            _filterName = Value
        End Set
    End Property

    Public WriteOnly Property SetDNSNameforSelectedDomain() As String
        Set(ByVal Value As String)
            gstrTempSelectedDomainDNSDomainName = Value
        End Set
    End Property

    Public ReadOnly Property GetSelectedDomainName() As String
        Get
            Return _domainName
        End Get
    End Property

    ' The window holds one report, which is always selected.
    Public ReadOnly Property IsReportNodeSelected() As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property IsDomainSelected() As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SelectedTab() As String
        Get
            If String.IsNullOrEmpty(Trim(txtObjectName.Text)) Or String.IsNullOrEmpty(Trim(txtReportName.Text)) Then
                Return String.Empty
            End If
            Return CurrentADObjectDisplayName & "-" & CurrentReportName
        End Get
    End Property

    Public ReadOnly Property ReportProgIDClassName() As String
        Get
            Return GetProgIDClassNameForTab(CurrentADObjectDisplayName)
        End Get
    End Property

End Class
End Namespace
