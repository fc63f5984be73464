' Serves Password Settings Object reports: it maps tab names to report IDs, lists each report's
' columns, and builds SELECT statements that read per-report tables limited to the current domain
' and host. Collect decides from the stored status and the refresh flag whether to skip, clear or
' rerun a report. It makes sure the database file and tables exist, then passes the stored
' connection values to MelteRio.PasswordSettingsObject.CollectData and reads back the new status.
' AppPath, HostName, DomainName and the credentials must be set before Collect, Query or GetDbName
' is called, because every path, WHERE clause and delete reads these fields.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports EVRENOManager60.Support.Common
Imports EvrenoReporting

''' <summary>
''' The ProgId attribute registers this class for COM clients under the name
''' PasswordSettingsObject_NET.PasswordSettingsObject.
''' </summary>
<System.Runtime.InteropServices.ProgId("PasswordSettingsObject_NET.PasswordSettingsObject")> Public Class PasswordSettingsObject

    ''' <summary>
    ''' Prefix for the tab-style IDs built by GetReportID, and the collection name passed to
    ''' GetReportDatabaseName in GetDbName.
    ''' </summary>
    Private Const m_conStrCollectionName As String = "PasswordSettingsObject"

    ''' <summary>
    ''' Each report ID below is matched in TabReportID, GetAllFields, FromWhereClause, GetTableName
    ''' and GetReportID; an ID missing from one of them gets an empty field list, clause or table
    ''' name there.
    ''' </summary>
    Const m_GeneralReportID As String = "PasswordSettingsObjectReport1"
    Const m_LockoutReportID As String = "PasswordSettingsObjectReport3"
    Const m_PSOReportID As String = "PasswordSettingsObjectReport2"
    Const m_LinksReportID As String = "PasswordSettingsReport4"
    Const m_ObjectReportID As String = "PasswordSettingsObjectReport5"
    Const m_SecurityReportID As String = "PasswordSettingsObjectReport6"
    Const m_AuditingReportID As String = "PasswordSettingsObjectReport7"
    Const m_DeletedObjectsReportID As String = "PasswordSettingsObjectReport8"


    'Permission and Audit reports class name should be specified by other classes. This is class name
    'that is to be used by the permission class while collecting Permission informaiton
    Const m_PermReportFilterClassName As String = "PasswordSettingsObject"
    Private Const m_strCollectionCaption As String = "Password Settings Object"

    Private m_strAppPath As String
    Private m_strConnectAsUser As String
    Private m_strDomainName As String
    Private m_strConnectAsPasswd As String
    Private m_strHostName As String
    ''' <summary>
    ''' An empty value means no database name is known yet; Collect stores the first name it gets
    ''' and GetDbName looks one up.
    ''' </summary>
    Private m_strReplDBName As String
    ''' <summary>
    ''' Stays ReportTypeUnknown, as set by the constructor, until the first Collect copies
    ''' iReportType into it.
    ''' </summary>
    Private m_ReportType As ReportTypeEnum

    ''' <summary>
    ''' This value and QuickReportID are only stored here and handed to the collector object in
    ''' Collect.
    ''' </summary>
    Public Property IsFromQuickReport() As Boolean
        Get
            IsFromQuickReport = m_IsFromQuickReport
        End Get
        Set(ByVal Value As Boolean)
            m_IsFromQuickReport = Value
        End Set
    End Property

    Public Property QuickReportID() As String
        Get
            QuickReportID = m_strQuickReportID
        End Get
        Set(ByVal Value As String)
            m_strQuickReportID = Value
        End Set
    End Property

    Private m_IsFromQuickReport As Boolean
    Private m_strQuickReportID As String

    ''' <summary>
    ''' Like TargetHostName below, this value is only stored and forwarded to the collector in
    ''' Collect.
    ''' </summary>
    Public Property AppInstallFolderPath() As String
        Get
            AppInstallFolderPath = m_strAppInstallFolderPath
        End Get
        Set(ByVal Value As String)
            m_strAppInstallFolderPath = Value
        End Set
    End Property

    Public Property TargetHostName() As String
        Get
            TargetHostName = m_strTargetHostName
        End Get
        Set(ByVal Value As String)
            m_strTargetHostName = Value
        End Set
    End Property

    Private m_strAppInstallFolderPath As String

    Private m_strTargetHostName As String

    ''' <summary>
    ''' Setting this also updates the shared EvrenoConstants.gstrAppPath, so other code reading that
    ''' value sees the new path.
    ''' </summary>
    Public Property AppPath() As String
        Get
            AppPath = m_strAppPath
        End Get
        Set(ByVal Value As String)
            m_strAppPath = Value
            EvrenoConstants.gstrAppPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Besides being forwarded to the collector, the host name and the domain name scope every
    ''' WHERE clause and every delete issued in Collect.
    ''' </summary>
    Public WriteOnly Property HostName() As String
        Set(ByVal Value As String)
            m_strHostName = Value
        End Set
    End Property

    Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal Value As String)
            m_strConnectAsPasswd = Value
        End Set
    End Property

    Public WriteOnly Property DomainName() As String
        Set(ByVal Value As String)
            m_strDomainName = Value
        End Set
    End Property

    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal Value As String)
            m_strConnectAsUser = Value
        End Set
    End Property

    ''' <summary>
    ''' Removes everything up to the first hyphen before matching, so "PasswordSettingsObject-Links"
    ''' gives "Links", which maps to m_LinksReportID. A name that matches no case returns an empty
    ''' string.
    ''' </summary>
    Private ReadOnly Property TabReportID(ByVal strTabName As String) As String
        Get
            Dim strReportID As String = String.Empty
            Dim strTab As String

            strTab = Trim(strTabName)
            If InStr(strTab, "-") <> 0 Then
                strTab = Mid(strTab, InStr(strTab, "-") + 1)
            End If

            Select Case strTab
                Case "General"
                    strReportID = m_GeneralReportID
                Case "Lockout Settings"
                    strReportID = m_LockoutReportID
                Case "Password Settings"
                    strReportID = m_PSOReportID
                Case "Links"
                    strReportID = m_LinksReportID
                Case "Object"
                    strReportID = m_ObjectReportID
                Case "Security"
                    strReportID = m_SecurityReportID
                Case "Auditing"
                    strReportID = m_AuditingReportID
                Case "Deleted Objects"
                    strReportID = m_DeletedObjectsReportID
            End Select

            TabReportID = strReportID
        End Get
    End Property

    ''' <summary>
    ''' ALL_TABS gives eight tabs, and PERMISSION_ENTRIES_TABS gives the same list without "Deleted
    ''' Objects". Each entry has the form "name;reportID", for example
    ''' "Links;PasswordSettingsReport4".
    ''' </summary>
    Public ReadOnly Property GetTabNames(Optional ByVal ListOption As Short = Nothing) As String()
        Get
            Dim strTabs() As String = Nothing
            Dim lngCounter As Short

            Select Case ListOption
                Case eGetTabNames.ALL_TABS
                    ReDim strTabs(7)
                    strTabs(0) = "General"
                    strTabs(1) = "Password Settings"
                    strTabs(2) = "Lockout Settings"
                    strTabs(3) = "Links"
                    strTabs(4) = "Object"
                    strTabs(5) = "Security"
                    strTabs(6) = "Auditing"
                    strTabs(7) = "Deleted Objects"

                Case eGetTabNames.PERMISSION_ENTRIES_TABS
                    ReDim strTabs(6)
                    strTabs(0) = "General"
                    strTabs(1) = "Password Settings"
                    strTabs(2) = "Lockout Settings"
                    strTabs(3) = "Links"
                    strTabs(4) = "Object"
                    strTabs(5) = "Security"
                    strTabs(6) = "Auditing"
            End Select

            Dim xReportID As String
            For lngCounter = 0 To UBound(strTabs)
                ' The tab name is passed without a prefix, so TabReportID matches it directly.
                xReportID = TabReportID(Trim(strTabs(lngCounter)))
                strTabs(lngCounter) = strTabs(lngCounter) & ";" & xReportID
            Next

            ' VB6.CopyArray returns a copy, so the caller gets its own array.
            GetTabNames = VB6.CopyArray(strTabs)
        End Get
    End Property

    ''' <summary>
    ''' The same class name is returned for every report ID; the parameter has no effect.
    ''' </summary>
    Public ReadOnly Property GetPermissionsReportFilterClassName(ByVal strReportID As String) As String
        Get
            GetPermissionsReportFilterClassName = m_PermReportFilterClassName
        End Get
    End Property

    ''' <summary>
    ''' Returns an Object array of column names in display order. These names must match the columns
    ''' that CheckDB creates, because Fields puts them in brackets and Query selects them by name.
    ''' An unknown ID returns "", which is not an array, and Fields checks for that with IsArray.
    ''' </summary>
    Public ReadOnly Property GetAllFields(ByVal strReportID As String)
        Get
            Select Case strReportID
                Case m_GeneralReportID
                    Dim aryGeneral(2) As Object
                    aryGeneral(0) = "Object Name"
                    aryGeneral(1) = "Fully qualified domain name of object"
                    aryGeneral(2) = "Description"
                    GetAllFields = aryGeneral

                Case m_LockoutReportID
                    Dim aryLockoutSettings(4) As Object
                    aryLockoutSettings(0) = "Object Name"
                    aryLockoutSettings(1) = "Fully qualified domain name of object"
                    aryLockoutSettings(2) = "Account Lockout Threshold (Invalid logon attempts)"
                    aryLockoutSettings(3) = "Account Lockout Duration"
                    aryLockoutSettings(4) = "Reset Account Lockout counter after"
                    GetAllFields = aryLockoutSettings

                Case m_PSOReportID
                    Dim aryPasswordSettings(7) As Object
                    aryPasswordSettings(0) = "Object Name"
                    aryPasswordSettings(1) = "Fully qualified domain name of object"
                    aryPasswordSettings(2) = "Minimum Password Age"
                    aryPasswordSettings(3) = "Maximum Password Age"
                    aryPasswordSettings(4) = "Minimum Password Length (characters)"
                    aryPasswordSettings(5) = "Password History Length (Passwords remembered)"
                    aryPasswordSettings(6) = "Password Complexity Enabled"
                    aryPasswordSettings(7) = "Password Reversible Encryption Enabled"
                    GetAllFields = aryPasswordSettings

                Case m_LinksReportID
                    Dim aryLinks(5) As Object
                    aryLinks(0) = "Object Name"
                    aryLinks(1) = "Fully qualified domain name of object"
                    aryLinks(2) = "Precedence"
                    aryLinks(3) = "Linked Object"
                    aryLinks(4) = "Linked Object Type"
                    aryLinks(5) = "Linked Object FQDN"
                    GetAllFields = aryLinks

                Case m_ObjectReportID
                    Dim aryObject(6) As Object
                    aryObject(0) = "Object Name"
                    aryObject(1) = "Fully qualified domain name of object"
                    aryObject(2) = "Object class"
                    aryObject(3) = "Created"
                    aryObject(4) = "Modified"
                    aryObject(5) = "Original USN"
                    aryObject(6) = "Current USN"
                    GetAllFields = aryObject


                ' Security and Auditing share this column list, and both tables are created with
                ' the same columns.
                Case m_SecurityReportID
                    Dim arySecuirty(7) As Object
                    arySecuirty(0) = "Object Name"
                    arySecuirty(1) = "Fully qualified domain name of object"
                    arySecuirty(2) = "Owner"
                    arySecuirty(3) = "Name"
                    arySecuirty(4) = "Type"
                    arySecuirty(5) = "Permissions"
                    arySecuirty(6) = "Inherited"
                    arySecuirty(7) = "Apply To"
                    GetAllFields = arySecuirty

                Case m_AuditingReportID
                    Dim aryAuditing(7) As Object
                    aryAuditing(0) = "Object Name"
                    aryAuditing(1) = "Fully qualified domain name of object"
                    aryAuditing(2) = "Owner"
                    aryAuditing(3) = "Name"
                    aryAuditing(4) = "Type"
                    aryAuditing(5) = "Permissions"
                    aryAuditing(6) = "Inherited"
                    aryAuditing(7) = "Apply To"
                    GetAllFields = aryAuditing

                ' This report has no FQDN column; its columns follow the tblPSODeletedObjects
                ' definition in CheckDB.
                Case m_DeletedObjectsReportID
                    Dim aryDeletedObjects(4) As Object
                    aryDeletedObjects(0) = "Object Name"
                    aryDeletedObjects(1) = "Object GUID"
                    aryDeletedObjects(2) = "Created"
                    aryDeletedObjects(3) = "Deleted"
                    aryDeletedObjects(4) = "Last Known Parent"
                    GetAllFields = aryDeletedObjects


                Case Else
                    GetAllFields = ""

            End Select
        End Get
    End Property


    ''' <summary>
    ''' Joins the columns in brackets with commas. For the General report this gives "[Object
    ''' Name],[Fully qualified domain name of object],[Description]". An unknown ID gives "".
    ''' </summary>
    Public ReadOnly Property Fields(ByVal strReportID As String) As String
        Get
            Dim strAllFields As Object
            Dim lngField, lngFields As Short
            Fields = ""

            strAllFields = GetAllFields(strReportID)


            If IsArray(strAllFields) Then

                lngFields = UBound(strAllFields)
                For lngField = 0 To lngFields
                    Fields = Fields & "[" & strAllFields(lngField) & "]"
                    ' The comma goes only between items, so the list has no trailing comma before
                    ' the FROM clause.
                    If lngField < UBound(strAllFields) Then
                        Fields = Fields & ","
                    End If
                Next
            End If
        End Get
    End Property

    ''' <summary>
    ''' Starts with a space because it is appended directly after the field list. Rows are filtered
    ''' by DomainName and HostName, the same pair Collect uses to delete old rows, so results for
    ''' each target stay separate in one file.
    ''' </summary>
    Private ReadOnly Property FromWhereClause(ByVal strReportID As String) As String
        Get
            Select Case strReportID
                Case m_GeneralReportID
                    FromWhereClause = " From [tblPSOGeneral] where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case m_LockoutReportID
                    FromWhereClause = " From [tblPSOLockoutSettings] where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case m_PSOReportID
                    FromWhereClause = " From [tblPSOPasswordSettings] where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case m_LinksReportID
                    FromWhereClause = " From [tblPSOLinks] where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case m_ObjectReportID
                    FromWhereClause = " From [tblPSOObject] where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case m_SecurityReportID
                    FromWhereClause = " From [tblPSOSecurity] where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case m_AuditingReportID
                    FromWhereClause = " From [tblPSOAuditing] where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case m_DeletedObjectsReportID
                    FromWhereClause = " From [tblPSODeletedObjects] where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
                Case Else
                    FromWhereClause = ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Only the Security and Auditing reports are sorted, by object and then by name. For all other
    ''' reports this returns an empty string, so nothing is appended.
    ''' </summary>
    Private ReadOnly Property GetOrderByClauses(ByVal strReportID As String) As String
        Get
            GetOrderByClauses = String.Empty

            Select Case strReportID

                Case m_SecurityReportID, m_AuditingReportID
                    GetOrderByClauses = " ORDER BY [OBJECT NAME],[NAME]"

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Builds "Select &lt;fields&gt; From &lt;table&gt; where ..." and adds the ORDER BY part if
    ''' there is one. It returns an empty string unless both the field list and the FROM clause are
    ''' non-empty, which happens for any ID these methods do not know.
    ''' </summary>
    Public ReadOnly Property Query(ByVal strReportID As String) As String
        Get
            Dim strWhereClause As String
            Dim strFields As String
            Dim strOrderBy As String

            Query = String.Empty

            strFields = Fields(strReportID)
            strWhereClause = FromWhereClause(strReportID)
            strOrderBy = GetOrderByClauses(strReportID)

            If Not ReportDatabaseUtilities.ISEmpty(strFields) And Not ReportDatabaseUtilities.ISEmpty(strWhereClause) Then
                Query = "Select " & strFields & strWhereClause & strOrderBy
            End If
        End Get
    End Property

    ''' <summary>
    ''' Unlike Query, this adds no ORDER BY and does not check for empty parts, so an unknown report
    ''' ID gives just "SELECT ".
    ''' </summary>
    Public ReadOnly Property [DefaultQuery](ByVal strReportID As String) As String
        Get
            [DefaultQuery] = String.Empty
            [DefaultQuery] = "SELECT " & Fields(strReportID) & FromWhereClause(strReportID)
        End Get
    End Property

    ''' <summary>
    ''' Returns a one-element array. For an unknown ID that element is left as Nothing. Collect
    ''' clears every entry in the array and passes element 0 to CollectData as the target table.
    ''' </summary>
    Public ReadOnly Property GetTableName(ByVal strReportID As String) As String()
        Get
            Dim strTables(0) As String
            '```````````````````````````````````````````````````
            ' Returns an Alphanumeric Constant that represents names of
            ' Table storing the desired Information being retrieved by
            ' The report defined by strReportID
            '```````````````````````````````````````````````````
            Select Case strReportID
                Case m_GeneralReportID
                    strTables(0) = "tblPSOGeneral"
                Case m_LockoutReportID
                    strTables(0) = "tblPSOLockoutSettings"
                Case m_PSOReportID
                    strTables(0) = "tblPSOPasswordSettings"
                Case m_LinksReportID
                    strTables(0) = "tblPSOLinks"
                Case m_ObjectReportID
                    strTables(0) = "tblPSOObject"
                Case m_SecurityReportID
                    strTables(0) = "tblPSOSecurity"
                Case m_AuditingReportID
                    strTables(0) = "tblPSOAuditing"
                Case m_DeletedObjectsReportID
                    strTables(0) = "tblPSODeletedobjects"
            End Select
            GetTableName = VB6.CopyArray(strTables)
        End Get
    End Property

    ''' <summary>
    ''' GetDbName reads this value to choose the report database name.
    ''' </summary>
    Private Property ReportType() As ReportTypeEnum
        Get
            ReportType = m_ReportType
        End Get

        Set(ByVal Value As ReportTypeEnum)
            m_ReportType = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds the tab-style name that TabReportID reads back, for example m_LinksReportID gives
    ''' "PasswordSettingsObject-Links". Any other ID gets the prefix "Password Settings Objects-".
    ''' </summary>
    Private Function GetReportID(ByRef strReportID As String) As String
        Select Case strReportID
            Case m_GeneralReportID
                GetReportID = m_conStrCollectionName & "-General"
            Case m_LockoutReportID
                GetReportID = m_conStrCollectionName & "-Lockout Settings"
            Case m_PSOReportID
                GetReportID = m_conStrCollectionName & "-Password Settings"
            Case m_LinksReportID
                GetReportID = m_conStrCollectionName & "-Links"
            Case m_ObjectReportID
                GetReportID = m_conStrCollectionName & "-Object"
            Case m_SecurityReportID
                GetReportID = m_conStrCollectionName & "-Security"
            Case m_AuditingReportID
                GetReportID = m_conStrCollectionName & "-Auditing"
            Case m_DeletedObjectsReportID
                GetReportID = m_conStrCollectionName & "-Deleted Objects"
            Case Else
                GetReportID = "Password Settings Objects-" & strReportID
        End Select
    End Function

    ''' <summary>
    ''' Returns True only when the collector was actually called. Skipped runs, a declined prompt, a
    ''' database failure and any runtime error all return False. strCollectionStatus is passed ByRef
    ''' and receives the status read from tblStatus before collection, and again after it.
    ''' </summary>
    Public Function Collect(ByRef strCollectionStatus As String, ByVal strReportID As String, ByVal iReportType As Short, ByVal strDatabaseName As String, ByVal lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean) As Boolean

        On Error GoTo PROC_ERR

        ' Only the first database name is kept for GetDbName; the paths built inside this method
        ' use strDatabaseName directly.
        If ReportDatabaseUtilities.ISEmpty(m_strReplDBName) Then SetDBName(strDatabaseName)

        ' The report type is set only once; later calls with another iReportType do not change it.
        If m_ReportType = ReportTypeEnum.ReportTypeUnknown Then
            ReportType = iReportType
        End If

        'Check for database exists
        If CheckDB(DBPath(strDatabaseName)) = False Then Exit Function

        Dim blnResult As Boolean
        Dim blnCanceled As Boolean
        Dim rsCommon As Object
        Dim lngTableCounter As Short
        Dim resp As DialogResult
        Dim PSObj As MelteRio.PasswordSettingsObject
        Dim aryTableNames() As String

        blnCanceled = False
        blnResult = False
        ' The status is read before anything is deleted, so the checks below see the result of the
        ' previous run.
        strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, DBPath(strDatabaseName), m_strDomainName, m_strHostName)

        ' Without a refresh, a "Canceled" status shows a prompt only when lngWndHandle is nonzero.
        ' With no window the method exits and returns False. Answering Yes sets blnCanceled, so
        ' the run clears old data just as a refresh does.
        If blnRefreshData = False Then
            If strCollectionStatus = "Canceled" Then
                If lngWndHandle Then
                    resp = MessageBox.Show("The previous data collection was canceled." & vbNewLine & "Do you want to refresh data?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If resp = DialogResult.No Then
                        Collect = False
                        Exit Function
                    Else
                        blnCanceled = True
                    End If
                Else
                    ' Exit Function skips PROC_EXIT, so Collect keeps its default value of False.
                    Exit Function
                End If
            End If
        End If

        aryTableNames = GetTableName(strReportID)

        ' A refresh, or an accepted restart after a cancel, deletes this domain and host's rows
        ' from the report table and the status row for this report. It also deletes this host's
        ' enumeration rows for the class name, except for the deleted-objects report.
        If blnRefreshData = True Or blnCanceled = True Then
            ' Delete tables.
            For lngTableCounter = 0 To UBound(aryTableNames)
                ReportDatabaseUtilities.Zap(CStr(aryTableNames(lngTableCounter)), CStr(DBPath(strDatabaseName)), "[DomainName] = " & ReportDatabaseUtilities.Quotes(CStr(m_strDomainName)) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(CStr(m_strHostName)))
            Next
            'delete the status flag.
            ReportDatabaseUtilities.Zap("tblStatus", DBPath(strDatabaseName), "[DomainName]=" & ReportDatabaseUtilities.Quotes(m_strDomainName) & " And [HostName]=" & ReportDatabaseUtilities.Quotes(m_strHostName) & " And [ReportID]=" & ReportDatabaseUtilities.Quotes(strReportID))

            If strReportID <> m_DeletedObjectsReportID Then
                ' Otherwise the deleted objects collector will have issues when empty
                ReportDatabaseUtilities.Zap("tblADEnum", DBPath("EVRENOEnum.ark"), "[HostName] =" & ReportDatabaseUtilities.Quotes(m_strHostName) & "and [ClassName] = " & ReportDatabaseUtilities.Quotes(m_PermReportFilterClassName))
            End If
        Else
            ' Without a refresh, a "Done" or "Error" status ends the method with False and no
            ' collection. Any other status goes on to collect.
            If strCollectionStatus = "Done" Then
                Exit Function
            ElseIf strCollectionStatus = "Error" Then
                Exit Function
            End If
        End If

        'Delete any existing error associated with this report
        If CStr(strCollectionStatus) <> "Done" Or blnRefreshData = True Then
            ' Old errors for this report are removed from both databases before a new run. In the
            ' report database, errors whose source is the host, the local computer name or the
            ' domain are removed, so only errors from this run remain.
            ReportDatabaseUtilities.Zap("tblError", DBPath("EVRENOEnum.ark"), "[Src]=" & ReportDatabaseUtilities.Quotes(m_strHostName) & " and [ReportName] =" & ReportDatabaseUtilities.Quotes(strReportID))

            ReportDatabaseUtilities.Zap("tblError", DBPath(strDatabaseName), "([Src]=" & ReportDatabaseUtilities.Quotes(m_strHostName) & " or [Src] = " & ReportDatabaseUtilities.Quotes(Environ("COMPUTERNAME")) & " or [Src] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & ") and [ReportName] =" & ReportDatabaseUtilities.Quotes(strReportID))

            ' Every connection and context value must be copied onto the collector before
            ' CollectData is called, because CollectData gets no other way to receive them.
            PSObj = New MelteRio.PasswordSettingsObject
            PSObj.ErrorLogFile = DBPath("EVRENOErrorLog.Log")
            PSObj.HostName = m_strHostName
            PSObj.TargetHostName = m_strTargetHostName
            PSObj.DomainName = m_strDomainName
            PSObj.ConnectAsUser = m_strConnectAsUser
            PSObj.ConnectAsPassword = m_strConnectAsPasswd
            PSObj.AppPath = m_strAppPath
            PSObj.IsFromQuickReport = Me.m_IsFromQuickReport
            PSObj.QuickReportID = Me.m_strQuickReportID
            PSObj.AppInstallFolderPath = Me.m_strAppInstallFolderPath
            ' CollectData gets the report database, the enumeration file and aryTableNames(0) as
            ' the target table. The class name it gets is the same one used when the tblADEnum
            ' rows were cleared above.
            PSObj.CollectData(strReportID, iReportType, m_PermReportFilterClassName, DBPath("EVRENOEnum.ark"), DBPath(strDatabaseName), aryTableNames(0), lngWndHandle, blnRefreshData, IsScheduleMode)
            ' The status is read again so the caller sees what the collector recorded.
            strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, DBPath(strDatabaseName), m_strDomainName, m_strHostName)
            ' True means the collector ran, whatever status it wrote; an exception raised by
            ' CollectData goes to PROC_ERR instead.
            blnResult = True
        End If

PROC_EXIT:
        Collect = blnResult
        PSObj = Nothing
        If Not IsNothing(rsCommon) Then rsCommon = Nothing
        If Not IsNothing(aryTableNames) Then Erase aryTableNames
        Exit Function

PROC_ERR:
        ' Any runtime error returns False; strCollectionStatus keeps the last status that was
        ' read.
        blnResult = False
        Resume PROC_EXIT
    End Function

    ''' <summary>
    ''' If the file already exists, this returns True at once without checking its tables. Otherwise
    ''' it creates the file, opens it, and creates the eight report tables plus the shared default
    ''' tables. It returns True only if every step succeeds.
    ''' </summary>
    Public Function CheckDB(ByVal strDBName As String) As Boolean

        On Error GoTo PROC_ERR

        Dim blnDBExists As Boolean
        Dim blnDBResult As Boolean
        Dim rsCommon As Object

        rsCommon = Nothing
        CheckDB = True

        ' Dir returns an empty string when nothing matches; the attribute flags let hidden,
        ' read-only and system files count as existing.
        If Len(Trim(Dir(strDBName, FileAttribute.Hidden + FileAttribute.ReadOnly + FileAttribute.System))) = 0 Then
            blnDBExists = False
        Else
            'Table may not exists
            CheckDB = True
            Exit Function
        End If
        CheckDB = False
        If blnDBExists = False Then
            ' A failed CreateMDB returns False at once and skips PROC_EXIT, so no delete is
            ' attempted.
            If Not ReportDatabaseUtilities.CreateMDB(strDBName) Then
                Exit Function
            End If
        End If

        blnDBResult = ReportDatabaseUtilities.OpenConnection(rsCommon, strDBName)

        If blnDBResult Then

            ' The column names must match the strings in GetAllFields exactly, and DomainName and
            ' HostName are the columns used by every WHERE clause and delete.
            rsCommon.execute("Create table [tblPSOGeneral] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Description] Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            rsCommon.execute("Create table [tblPSOPasswordSettings] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255),[Minimum Password Age] Text(100),[Maximum Password Age] Text(100),[Minimum Password Length (characters)] Long,[Password History Length (Passwords remembered)] Long,[Password Complexity Enabled] Text(6),[Password Reversible Encryption Enabled] Text(6))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            rsCommon.execute("Create table [tblPSOLockoutSettings] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Account Lockout Threshold (Invalid logon attempts)] Long,[Account Lockout Duration] Text(255),[Reset Account Lockout counter after] Text(255) )", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            rsCommon.execute("Create table [tblPSOLinks] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Precedence] Long, [Linked Object] Text(255), [Linked Object Type] Text(30), [Linked Object FQDN] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            rsCommon.execute("Create table [tblPSOObject] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Object class] Text(100), [Created] Date, [Modified] Date, [Original USN] Text(100), [Current USN] Text(100))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            rsCommon.execute("Create table [tblPSOSecurity] ([DomainName] Text(25), [HostName] Text(255),  [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Owner] Text(255), [Name] Text(255), [Type] Text(25), [Permissions] Text(255), [Inherited] Text(6), [Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            rsCommon.execute("Create table [tblPSOAuditing] ([DomainName] Text(25), [HostName] Text(255),  [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Owner] Text(255), [Name] Text(255), [Type] Text(25), [Permissions] Text(255), [Inherited] Text(6), [Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            rsCommon.execute("Create table [tblPSODeletedObjects] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Created] Date, [Deleted] Date, [Last known parent] Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

            'Create default tables like status, errors and targethosts
            ' Common to all collectors
            ReportDatabaseUtilities.CreateDefaultTables(rsCommon)

            ' This line is reached only when every Execute succeeded; a failed Execute jumps to
            ' PROC_ERR instead.
            CheckDB = True
        End If
PROC_EXIT:
        ' The connection is closed on every path through PROC_EXIT, whether it succeeded or
        ' failed.
        If Not rsCommon Is Nothing Then ReportDatabaseUtilities.CloseConnection(rsCommon)
        ' This also covers OpenConnection returning False: CheckDB was set False before the file
        ' was created, so the new file is deleted.
        If Not CheckDB Then ReportDatabaseUtilities.DeleteFile(strDBName)
        Exit Function


' A database file created before the failure is deleted at PROC_EXIT, so the next call creates
' it again.
PROC_ERR:
        CheckDB = False
        Resume PROC_EXIT

    End Function

    ''' <summary>
    ''' When no name is stored yet, asks GetReportDatabaseName for one based on the host, the report
    ''' type and the collection name, and caches it. The result is the app path combined with that
    ''' name.
    ''' </summary>
    Public Function GetDbName() As String
        Dim strDBName As String = ""
        If ReportDatabaseUtilities.ISEmpty(Trim(m_strReplDBName)) Then
            ReportDatabaseUtilities.GetReportDatabaseName(m_strHostName, ReportType, m_conStrCollectionName, String.Empty, strDBName)
            m_strReplDBName = strDBName
        End If
        GetDbName = IO.Path.Combine(m_strAppPath, m_strReplDBName)
    End Function

    ''' <summary>
    ''' A backslash is added only when AppPath lacks one. For example, "C:\Data" and "EVRENOEnum.ark"
    ''' give "C:\Data\EVRENOEnum.ark".
    ''' </summary>
    Private Function DBPath(ByRef strDB As String) As String

        Dim strAppFolder As String

        strAppFolder = AppPath

        DBPath = strAppFolder & IIf(Right(strAppFolder, 1) <> "\", "\", "") & strDB
    End Function

    Private Sub SetDBName(ByRef strDatabaseName As String)
        m_strReplDBName = strDatabaseName
    End Sub

    ''' <summary>
    ''' The empty database name and ReportTypeUnknown are the "not set yet" values that Collect and
    ''' GetDbName check for.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_strReplDBName = String.Empty
        ReportType = ReportTypeEnum.ReportTypeUnknown
    End Sub
End Class
