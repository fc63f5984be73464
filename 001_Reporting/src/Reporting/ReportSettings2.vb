' Holds the choices shared by the wizard views: selected object and fields, query name, text and
' scope, report definition, and credentials. Each is a plain property over a private field, with
' no validation. WizardNavigator hands the same instance to every view it creates, so a value one
' view sets is what the next view reads.
Namespace Reporting
Friend Class ReportSettings2
    ''' <summary>
    ''' Host, domain, user, password, DNS name, object name, edit mode, selected fields and the list
    ''' view are not set here, so they read Nothing or False until assigned.
    ''' </summary>
    Sub New()
        mSelectedFieldList = New Microsoft.VisualBasic.Collection
        mCustomQueryName = String.Empty
        mCustomQueryDescription = String.Empty
        mQueryScope = String.Empty
        mLDAPQuery = String.Empty
        mOneLevel = String.Empty
        mIsManualQueryByUser = False
        mFieldDataTypeNameList = String.Empty
        mReportCriteriaInfo = Nothing
        msgManualQueryByUser = String.Empty
        mLastAppliedRptCriteriaDisplayName = String.Empty
        mIsSelectedObjectChanged = False
    End Sub
    Private mObjectVarName As String
    Private mSelectedFieldList As Microsoft.VisualBasic.Collection
    Private mCustomQueryName As String
    Private mCustomQueryDescription As String
    Private mQueryScope As String
    Private mOneLevel As String
    Private mLDAPQuery As String
    Private mIsManualQueryByUser As Boolean
    Private mFieldDataTypeNameList As String
    Private mReportCriteriaInfo As ReportDefinition
    Private mIsEditMode As Boolean
    Private msgManualQueryByUser As String
    Private mLastAppliedRptCriteriaDisplayName As String
    Private mSelectedFields As Object
    Private mlvwSelectedFieldListView As System.Windows.Forms.ListView
    Private mIsSelectedObjectChanged As Boolean
    Private mHostName As String
    Private mDomainName As String
    Private mUserName As String
    Private mPassword As String
    Private mCustomServerName As String
    Private mCustomDNSName As String
    ''' <summary>
    ''' Host, domain, user, password and DNS name are stored exactly as given, with no trimming and
    ''' no check against each other.
    ''' </summary>
    Public Property HostName() As String
        Get
            Return mHostName
        End Get
        Set(ByVal Value As String)
            mHostName = Value
        End Set
    End Property

    Public Property DomainName() As String
        Get
            Return mDomainName
        End Get
        Set(ByVal Value As String)
            mDomainName = Value
        End Set
    End Property

    Public Property UserName() As String

        Get
            Return mUserName
        End Get
        Set(ByVal Value As String)
            mUserName = Value
        End Set
    End Property


    Public Property Password() As String
        Get
            Return mPassword
        End Get
        Set(ByVal Value As String)
            mPassword = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mCustomDNSName.
    ''' </summary>
    Public Property DNSName() As String
        Get
            Return mCustomDNSName
        End Get
        Set(ByVal Value As String)
            mCustomDNSName = Value
        End Set
    End Property
    ''' <summary>
    ''' Nothing until assigned; the constructor sets it to Nothing explicitly.
    ''' </summary>
    Public Property ReportCriteriaInfo() As ReportDefinition
        Get
            Return mReportCriteriaInfo
        End Get
        Set(ByVal Value As ReportDefinition)
            mReportCriteriaInfo = Value
        End Set
    End Property
    Public Property IsEditMode() As Boolean
        Get
            Return mIsEditMode
        End Get
        Set(ByVal Value As Boolean)
            mIsEditMode = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by mObjectVarName, which the constructor leaves unset.
    ''' </summary>
    Public Property ObjectName() As String
        Get
            Return mObjectVarName
        End Get
        Set(ByVal Value As String)
            mObjectVarName = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by the last-applied report-criteria display-name field, so this display name and that
    ''' value are one setting.
    ''' </summary>
    Public Property ObjectDisplayName() As String
        Get
            Return mLastAppliedRptCriteriaDisplayName
        End Get
        Set(ByVal Value As String)
            mLastAppliedRptCriteriaDisplayName = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the collection object itself, so adding items through it changes the
    ''' shared settings; the setter replaces the collection outright.
    ''' </summary>
    Public Property SelectedFieldList() As Microsoft.VisualBasic.Collection
        Get
            Return mSelectedFieldList
        End Get
        Set(ByVal Value As Microsoft.VisualBasic.Collection)
            mSelectedFieldList = Value
        End Set
    End Property
    Public Property CustomQueryName() As String
        Get
            Return mCustomQueryName
        End Get
        Set(ByVal Value As String)
            mCustomQueryName = Value
        End Set
    End Property
    Public Property CustomQueryDescription() As String
        Get
            Return mCustomQueryDescription
        End Get
        Set(ByVal Value As String)
            mCustomQueryDescription = Value
        End Set
    End Property
    ''' <summary>
    ''' Accepts any Object but stores it in a String field, so the value is converted when set and
    ''' reads back as a String; setting 2 reads back "2".
    ''' </summary>
    Public Property Scope() As Object
        Get
            Return mQueryScope
        End Get
        Set(ByVal Value As Object)
            mQueryScope = Value
        End Set
    End Property
    Public Property OneLevel() As String
        Get
            Return mOneLevel
        End Get
        Set(ByVal Value As String)
            mOneLevel = Value
        End Set
    End Property
    Public Property LDAPQuery() As String
        Get
            Return mLDAPQuery
        End Get
        Set(ByVal Value As String)
            mLDAPQuery = Value
        End Set
    End Property
    ''' <summary>
    ''' Same Object-to-String conversion as Scope; the field starts as an empty string.
    ''' </summary>
    Public Property ManualQuerybyUser() As Object
        Get
            Return msgManualQueryByUser
        End Get
        Set(ByVal Value As Object)
            msgManualQueryByUser = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike Scope, stored as Object with no conversion, so the getter returns exactly what was
    ''' set.
    ''' </summary>
    Public Property SelectedFields() As Object
        Get
            Return mSelectedFields
        End Get
        Set(ByVal Value As Object)
            mSelectedFields = Value
        End Set
    End Property
    Public Property lvwSelectedFields() As System.Windows.Forms.ListView
        Get
            Return mlvwSelectedFieldListView
        End Get
        Set(ByVal Value As System.Windows.Forms.ListView)
            mlvwSelectedFieldListView = Value
        End Set
    End Property
    ''' <summary>
    ''' Another Object property stored in a String field and converted when set; it starts as an
    ''' empty string.
    ''' </summary>
    Public Property FieldDataTypeList() As Object
        Get
            Return mFieldDataTypeNameList
        End Get
        Set(ByVal Value As Object)
            mFieldDataTypeNameList = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts False in the constructor and changes only through this setter.
    ''' </summary>
    Public Property IsSelectedObjectChanged() As Boolean
        Get
            Return mIsSelectedObjectChanged
        End Get
        Set(ByVal Value As Boolean)
            mIsSelectedObjectChanged = Value
        End Set
    End Property

End Class
End Namespace
