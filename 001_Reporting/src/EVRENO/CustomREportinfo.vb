' Plain data holders that carry report-selection and connection values between other parts of the
' reporting code. BuiltinReportSelInfo, CompareReportSettings and AzureReportSelectionInfo each
' expose a public property over a private field, with no checks or logic, so a caller sets values
' and another caller reads them back later. ReportPropertyStore hides its fields behind private
' properties and makes them reachable only through GetInfo and SetInfo, keyed by a
' ConnectionManager.ConnectionProperty value. None of these classes raise events, so a holder of
' an instance sees every later assignment only by reading the properties again.
Namespace EVRENO
''' <summary>
''' Carries a built-in report choice and its directory-object context. It has no constructor logic,
''' so all string properties start as Nothing, IsDialogCanceled starts as False, and the object
''' properties start as Nothing until a caller assigns them.
''' </summary>
Public Class BuiltinReportSelInfo


    ''' <summary>
    ''' Declared As Object, so any value is accepted and callers must know and cast the real type
    ''' when they read it back.
    ''' </summary>
    Private m_ReportItemObject As Object
    Public Property BuiltReportItemObject() As Object
        Get
            BuiltReportItemObject = m_ReportItemObject
        End Get
        Set(ByVal Value As Object)
            m_ReportItemObject = Value
        End Set
    End Property
    ''' <summary>
    ''' The field is typed as DomainSelectionInfo but the property below is typed As Object. Each
    ''' set converts the value at runtime, so assigning anything that isn't a DomainSelectionInfo or
    ''' Nothing throws InvalidCastException at the moment of the set, not when the value is later
    ''' read.
    ''' </summary>
    Private m_OUSeledtedInfo As Reporting.DomainSelectionInfo
    Public Property DomainSelectionInfoObject() As Object
        Get
            DomainSelectionInfoObject = m_OUSeledtedInfo
        End Get
        Set(ByVal Value As Object)
            m_OUSeledtedInfo = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to False, so a selection is treated as not canceled unless a caller sets this
    ''' explicitly.
    ''' </summary>
    Private m_IsCancel As Boolean
    Public Property IsDialogCanceled() As Boolean
        Get
            IsDialogCanceled = m_IsCancel
        End Get
        Set(ByVal Value As Boolean)
            m_IsCancel = Value
        End Set
    End Property

    Private m_AdObjDisplaytext As String
    Public Property ADObjectDisplayName() As String
        Get
            ADObjectDisplayName = m_AdObjDisplaytext
        End Get
        Set(ByVal Value As String)
            m_AdObjDisplaytext = Value
        End Set
    End Property

    Private m_objclassname As String
    Public Property ADObjectClassName() As String
        Get
            ADObjectClassName = m_objclassname
        End Get
        Set(ByVal Value As String)
            m_objclassname = Value
        End Set
    End Property
    ''' <summary>
    ''' The field named m_SourceServerName is the store behind TargetServerName; no other member
    ''' reads or writes it.
    ''' </summary>
    Private m_SourceServerName As String
    Public Property TargetServerName() As String
        Get
            TargetServerName = m_SourceServerName
        End Get
        Set(ByVal Value As String)
            m_SourceServerName = Value
        End Set
    End Property
    Private m_ConObjectID As String
    Public Property ConnectionObjectID() As String
        Get
            ConnectionObjectID = m_ConObjectID
        End Get
        Set(ByVal Value As String)
            m_ConObjectID = Value
        End Set
    End Property

End Class
''' <summary>
''' Holds the two file paths and the report database name for a comparison, plus an integer close
''' reason. Every member is a plain get/set.
''' </summary>
Public Class CompareReportSettings


    Private m_BaseFile As String
    Public Property BaseFile() As String
        Get
            BaseFile = m_BaseFile
        End Get
        Set(ByVal Value As String)
            m_BaseFile = Value
        End Set
    End Property
    Private m_compareFile As String
    Public Property CompareFile() As String
        Get
            CompareFile = m_compareFile
        End Get
        Set(ByVal Value As String)
            m_compareFile = Value
        End Set
    End Property
    Private m_ReportDBName As String
    Public Property ReportDBName() As String
        Get
            ReportDBName = m_ReportDBName
        End Get
        Set(ByVal Value As String)
            m_ReportDBName = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts at 0, so a reader sees 0 until a caller assigns a close reason; no member checks the
    ''' range of values.
    ''' </summary>
    Private m_closeReason As Integer
    Public Property CloseReason() As Integer
        Get
            CloseReason = m_closeReason

        End Get
        Set(ByVal Value As Integer)
            m_closeReason = Value
        End Set
    End Property
End Class
End Namespace

Namespace Reporting
''' <summary>
''' A keyed store of connection settings in which the private properties are the only storage.
''' Outside code reads and writes through GetInfo and SetInfo, so adding a setting needs a field, a
''' property and a matching Case in both methods.
''' </summary>
Class ReportPropertyStore
    ''' <summary>
    ''' Every string field starts as String.Empty rather than Nothing, so GetInfo on an unset string
    ''' key returns an empty string.
    ''' </summary>
    Private m_ConnectionName As String = String.Empty
    Private m_ConnectionValue As String = String.Empty
    Private m_ConnectionInstanceName As String = String.Empty
    Private m_UserNameAndDomain As String = String.Empty
    Private m_ConnectionInstanceID As String = String.Empty
    Private m_ConStringValue As String = String.Empty
    Private m_LoginCanceled As Boolean = False
    Private m_ServerName As String = String.Empty
    ''' <summary>
    ''' The default option is the current-user connection and the default status is not connected,
    ''' so a new store describes a connection that hasn't been made.
    ''' </summary>
    Private m_ConnectionOption As ConnectionManager.ConnectionOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser
    Private m_ConnectionStatus As ConnectionManager.ConnectionStatus = ConnectionManager.ConnectionStatus.ConMGRConnectionStatusNotConnected
    ''' <summary>
    ''' The input option starts as unknown until SetInfo stores a value under the DC name input
    ''' option key.
    ''' </summary>
    Private m_NameInputOption As DomainSelectionInfo.DcNameInputOption = DomainSelectionInfo.DcNameInputOption.DCNameInputOptionUnknown
    ''' <summary>
    ''' Private, like all the properties here; it is reachable only through the DC name input option
    ''' key of GetInfo and SetInfo.
    ''' </summary>
    Private Property ConnectionNameInputOption() As DomainSelectionInfo.DcNameInputOption
        Get
            ConnectionNameInputOption = m_NameInputOption
        End Get
        Set(ByVal Value As DomainSelectionInfo.DcNameInputOption)
            m_NameInputOption = Value
        End Set
    End Property
    Private Property LoginCanceled() As Boolean
        Get
            LoginCanceled = m_LoginCanceled
        End Get
        Set(ByVal Value As Boolean)
            m_LoginCanceled = Value
        End Set
    End Property
    Private Property ConnectionName() As String
        Get
            ConnectionName = m_ConnectionName
        End Get
        Set(ByVal Value As String)
            m_ConnectionName = Value
        End Set
    End Property
    Private Property ConnectionInstanceName() As String
        Get
            ConnectionInstanceName = m_ConnectionInstanceName
        End Get
        Set(ByVal Value As String)
            m_ConnectionInstanceName = Value
        End Set
    End Property
    Private Property ConnectionInstanceID() As String
        Get
            ConnectionInstanceID = m_ConnectionInstanceID
        End Get
        Set(ByVal Value As String)
            m_ConnectionInstanceID = Value
        End Set
    End Property
    Private Property ConStringValue() As String
        Get
            ConStringValue = m_ConStringValue
        End Get
        Set(ByVal Value As String)
            m_ConStringValue = Value
        End Set
    End Property
    Private Property ConnectionOption() As ConnectionManager.ConnectionOption
        Get
            ConnectionOption = m_ConnectionOption
        End Get
        Set(ByVal Value As ConnectionManager.ConnectionOption)
            m_ConnectionOption = Value
        End Set
    End Property

    Private Property ConnectionStatus() As ConnectionManager.ConnectionStatus
        Get
            ConnectionStatus = m_ConnectionStatus
        End Get
        Set(ByVal Value As ConnectionManager.ConnectionStatus)
            m_ConnectionStatus = Value
        End Set
    End Property
    Private Property ConnectionValue() As String
        Get
            ConnectionValue = m_ConnectionValue
        End Get
        Set(ByVal Value As String)
            m_ConnectionValue = Value
        End Set
    End Property
    Private Property UserNameAndDomain() As String
        Get
            UserNameAndDomain = m_UserNameAndDomain
        End Get
        Set(ByVal Value As String)
            m_UserNameAndDomain = Value
        End Set
    End Property
    Private Property ServerName() As String
        Get
            ServerName = m_ServerName
        End Get
        Set(ByVal Value As String)
            m_ServerName = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the stored value for one key, boxed as Object, so enum and Boolean values must be
    ''' cast back by the caller. The parameter is ByRef but is only read.
    ''' </summary>
    Public Function GetInfo(ByRef PropertyName As ConnectionManager.ConnectionProperty) As Object

        ' A key with no Case here leaves the return value unset, so GetInfo returns Nothing for it
        ' instead of raising an error.
        Select Case PropertyName
            Case ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName
                GetInfo = ConnectionName
            Case ConnectionManager.ConnectionProperty.ConMgrPropertyDNSDCName
                GetInfo = ConnectionInstanceName
            Case ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionID
                GetInfo = ConnectionInstanceID
            ' The Password key maps to the ConStringValue field, and the DNSDomainName key maps to
            ' ConnectionValue; the key names and field names differ, so follow these Case lines
            ' when tracing a value.
            Case ConnectionManager.ConnectionProperty.ConMGRPropertyPassword
                GetInfo = ConStringValue
            Case ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption
                GetInfo = ConnectionOption
            Case ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionStatus
                GetInfo = ConnectionStatus
            Case ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled
                GetInfo = LoginCanceled
            Case ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName
                GetInfo = ConnectionValue
            Case ConnectionManager.ConnectionProperty.ConMGRPropertyUserName
                GetInfo = UserNameAndDomain
            Case ConnectionManager.ConnectionProperty.ConMGRPropertyDCName
                GetInfo = ServerName
            Case ConnectionManager.ConnectionProperty.ConMGRPropertyDCNameInputOption
                GetInfo = ConnectionNameInputOption
        End Select


    End Function
    ''' <summary>
    ''' Stores one value under a key, using the same key-to-field mapping as GetInfo. A key with no
    ''' Case is ignored silently, so a misspelled or new key loses its value without an error.
    ''' </summary>
    Public Sub SetInfo(ByRef PropertyName As ConnectionManager.ConnectionProperty, ByRef varPropValue As Object)
        Select Case PropertyName
            Case ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName
                ' Each assignment converts the Object value at runtime to the property's type. A
                ' value that can't be converted, such as a non-numeric string for
                ' ConnectionStatus, throws here and leaves the field unchanged.
                ConnectionName = varPropValue
            Case ConnectionManager.ConnectionProperty.ConMgrPropertyDNSDCName
                ConnectionInstanceName = varPropValue
            Case ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionID
                ConnectionInstanceID = varPropValue
            Case ConnectionManager.ConnectionProperty.ConMGRPropertyPassword
                ConStringValue = varPropValue
            Case ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption
                ConnectionOption = varPropValue
            Case ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionStatus
                ConnectionStatus = varPropValue
            Case ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled
                LoginCanceled = varPropValue
            Case ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName
                ConnectionValue = varPropValue
            Case ConnectionManager.ConnectionProperty.ConMGRPropertyUserName
                UserNameAndDomain = varPropValue
            Case ConnectionManager.ConnectionProperty.ConMGRPropertyDCName
                ServerName = varPropValue
            Case ConnectionManager.ConnectionProperty.ConMGRPropertyDCNameInputOption
                ConnectionNameInputOption = varPropValue
        End Select
    End Sub

End Class
End Namespace

Namespace EVRENO
''' <summary>
''' Carries an Azure report selection: tenant, parent and report names, table names, display texts,
''' the user and task, plus a date range. Strings start as Nothing, IsCustomReport as False and
''' RecentDays as 0.
''' </summary>
Public Class AzureReportSelectionInfo

    'Reports Selection Properties

    Private m_tenantname As String = Nothing
    Public Property TenantName() As String
        Get
            TenantName = m_tenantname
        End Get
        Set(ByVal Value As String)
            m_tenantname = Value
        End Set
    End Property
    Private m_parentname As String = Nothing
    Public Property ParentName() As String
        Get
            ParentName = m_parentname
        End Get
        Set(ByVal Value As String)
            m_parentname = Value
        End Set
    End Property
    Private m_selectedReportName As String = Nothing
    Public Property SelectedReportName() As String
        Get
            SelectedReportName = m_selectedReportName
        End Get
        Set(ByVal Value As String)
            m_selectedReportName = Value
        End Set
    End Property
    Private m_ParentTableName As String = Nothing
    Public Property ParentTableName() As String
        Get
            ParentTableName = m_ParentTableName
        End Get
        Set(ByVal Value As String)
            m_ParentTableName = Value
        End Set
    End Property
    Private m_SelectedReportTableName As String = Nothing
    Public Property SelectedReportTableName() As String
        Get
            SelectedReportTableName = m_SelectedReportTableName
        End Get
        Set(ByVal Value As String)
            m_SelectedReportTableName = Value
        End Set
    End Property
    Private m_UserName As String = Nothing
    Public Property UserName() As String
        Get
            UserName = m_UserName
        End Get
        Set(ByVal Value As String)
            m_UserName = Value
        End Set
    End Property
    Private m_SelectedNodeText As String = Nothing
    Public Property SelectedNodeText() As String
        Get
            SelectedNodeText = m_SelectedNodeText
        End Get
        Set(ByVal Value As String)
            m_SelectedNodeText = Value
        End Set
    End Property
    Private m_IsCustomReport As Boolean = False
    Public Property IsCustomReport() As Boolean
        Get
            IsCustomReport = m_IsCustomReport
        End Get
        Set(ByVal Value As Boolean)
            m_IsCustomReport = Value
        End Set
    End Property
    Private m_SelectedReportText As String = Nothing
    Public Property SelectedReportText() As String
        Get
            SelectedReportText = m_SelectedReportText
        End Get
        Set(ByVal Value As String)
            m_SelectedReportText = Value
        End Set
    End Property
    Private m_ParentText As String = Nothing
    Public Property ParentText() As String
        Get
            ParentText = m_ParentText
        End Get
        Set(ByVal Value As String)
            m_ParentText = Value
        End Set
    End Property
    Private m_TaskName As String = Nothing
    Public Property TaskName() As String
        Get
            TaskName = m_TaskName
        End Get
        Set(ByVal Value As String)
            m_TaskName = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigning Nothing to a Date gives Date.MinValue, so an unset FromDate or ToDate reads as
    ''' that minimum value and not as Nothing.
    ''' </summary>
    Private m_FromDate As Date = Nothing
    Public Property FromDate() As Date
        Get
            FromDate = m_FromDate
        End Get
        Set(ByVal Value As Date)
            m_FromDate = Value
        End Set
    End Property
    Private m_ToDate As Date = Nothing
    Public Property ToDate() As Date
        Get
            ToDate = m_ToDate
        End Get
        Set(ByVal Value As Date)
            m_ToDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Zero is also the value a reader sees when no day count was chosen. No member here ties
    ''' RecentDays to FromDate, ToDate or DateRangeType.
    ''' </summary>
    Private m_RecentDays As Integer = 0
    Public Property RecentDays() As Integer
        Get
            RecentDays = m_RecentDays
        End Get
        Set(ByVal Value As Integer)
            m_RecentDays = Value
        End Set
    End Property
    Private m_Permissions As String = Nothing
    Public Property UserPermissions() As String
        Get
            UserPermissions = m_Permissions
        End Get
        Set(ByVal Value As String)
            m_Permissions = Value
        End Set
    End Property
    Private m_DateRangeType As String = Nothing
    Public Property DateRangeType() As String
        Get
            DateRangeType = m_DateRangeType
        End Get
        Set(ByVal Value As String)
            m_DateRangeType = Value
        End Set
    End Property
End Class
End Namespace
