' Describes the group reports of a reporting tool and drives the collection of their data. Tab
' names map to report IDs, and each ID yields its column list, source table, SQL query and display
' name. The host name, domain name and quick report ID set on the instance shape the queries and
' feed the collector. Collect checks the stored status for a report and, on a refresh or a
' re-collect, deletes the old rows. It then hands the work to a MelteRio.Group collector and reads
' the status back. Two private flags make sure the enumeration cache is cleared at most once
' during an insight run.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports EvrenoReporting

<System.Runtime.InteropServices.ProgId("Group_NET.Group")>
Partial Public Class Group

#Region "Variable Declaration"

    ''' <summary>
    ''' These report IDs are the keys that every lookup in this class switches on. They are also
    ''' written as [ReportID] in the status table. An ID that none of the lookups knows gives empty
    ''' columns, an empty FROM clause and an empty query.
    ''' </summary>
    Private Const GeneralReportId As String = "GroupReport1"
    Private Const MembersReportId As String = "GroupReport2"
    Private Const MemberOfReportId As String = "GroupReport3"
    Private Const ManagedByReportId As String = "GroupReport4"
    Private Const ObjectReportId As String = "GroupReport5"
    Private Const SecurityReportId As String = "GroupReport6"
    Private Const AuditingReportId As String = "GroupReport7"
    Private Const DeletedObjectsReportId As String = "GroupReport8"
    Private Const InsightReportId As String = "GroupInsightReport"
    ''' <summary>
    ''' This one value serves as the class name passed to the collector, as the filter class, as the
    ''' [ClassName] of the enumeration cache and as the source in the error log.
    ''' </summary>
    Private Const LogSourceName As String = "Group"
    Private Const GroupsLabel As String = "groups"
    Private Const TimeoutSeconds As Short = 30
    Private Const RetryCount As Short = 5
    Private Const FirstIndex As Short = 1
    Private Const GroupArkFileName As String = "EVRENOGroup.ark"

    Private _appPath As String
    ''' <summary>
    ''' The connection settings arrive through the write-only properties below, and Collect copies
    ''' them into each new collector. _hostName and _domainName also scope every SELECT and every
    ''' row deletion.
    ''' </summary>
    Private _connectAsUser As String
    Private _domainName As String
    Private _connectAsPassword As String
    Private _hostName As String
    Private _databaseName As String
    ''' <summary>
    ''' Collect takes this from the iReportType of the first call, while it still equals
    ''' ReportTypeUnknown. Later calls leave it unchanged.
    ''' </summary>
    Private _reportType As EVRENOManager60.Support.Common.ReportTypeEnum
    Private _isRefreshPending As Boolean

    Private Const GroupClassLabel As String = "Group"
    ''' <summary>
    ''' These flags are managed only by Collect. InsightCollecting is True while the primary reports
    ''' of an insight run are being gathered. InsightCollectionCompleted records that the
    ''' enumeration cache has already been cleared during that run.
    ''' </summary>
    Private _insightCollecting As Boolean
    Private _insightCompleted As Boolean
    Private _targetHostName As String
    Private _appInstallFolderPath As String

#End Region

#Region "Property Declaration"

    Property AppInstallFolderPath() As String
        Get
            Return _appInstallFolderPath
        End Get
        Set(ByVal value As String)
            _appInstallFolderPath = value
        End Set
    End Property

    Property TargetHostName() As String
        Get
            Return _targetHostName
        End Get
        Set(ByVal value As String)
            _targetHostName = value
        End Set
    End Property

    Private _isFromQuickReport As Boolean
    Property IsFromQuickReport() As Boolean
        Get
            Return _isFromQuickReport
        End Get
        Set(ByVal value As Boolean)
            _isFromQuickReport = value
        End Set
    End Property

    ''' <summary>
    ''' When this equals "QGReport017", GetAllFields, GetFromClause and GetTableName each switch the
    ''' Members report to its security-group variant, so all three stay consistent.
    ''' </summary>
    Private _quickReportId As String
    Property QuickReportID() As String
        Get
            Return _quickReportId
        End Get
        Set(ByVal value As String)
            _quickReportId = value
        End Set
    End Property

    Private _isCollectionPending As Boolean

    Property AppPath() As String
        Get
            Return _appPath
        End Get
        Set(ByVal Value As String)
            ' Also sets the shared EvrenoConstants.gstrAppPath, so every reader of that value sees
            ' the path last set on any instance.
            _appPath = Value
            EvrenoConstants.gstrAppPath = Value
        End Set
    End Property

    ''' <summary>
    ''' This value is the [HostName] filter in every query and deletion, and it is also passed to
    ''' the collector.
    ''' </summary>
    WriteOnly Property HostName() As String
        Set(ByVal Value As String)
            _hostName = Value
        End Set
    End Property
    WriteOnly Property ConnectAsPassword() As String
        Set(ByVal Value As String)
            _connectAsPassword = Value
        End Set
    End Property
    WriteOnly Property DomainName() As String
        Set(ByVal Value As String)
            _domainName = Value
        End Set
    End Property
    WriteOnly Property ConnectAsUser() As String
        Set(ByVal Value As String)
            _connectAsUser = Value
        End Set
    End Property

    ''' <summary>
    ''' Keeps only the text after the first "-" and maps it to a report ID. For example,
    ''' "Groups-Member Of" becomes "Member Of", which gives "GroupReport3". A name it does not
    ''' recognise gives an empty string.
    ''' </summary>
    Private ReadOnly Property ReportIdByTabName(ByVal strTabName As String) As String
        Get
            Dim strKey As String = String.Empty
            Dim strValue As String = Trim(strTabName)

            If (InStr(strValue, "-") <> 0) Then
                strValue = Mid(strValue, InStr(strValue, "-") + 1)
            End If

            Select Case strValue
                Case "General"
                    strKey = GeneralReportId
                Case "Members"
                    strKey = MembersReportId
                Case "Member Of"
                    strKey = MemberOfReportId
                Case "Managed By"
                    strKey = ManagedByReportId
                Case "Object"
                    strKey = ObjectReportId
                Case "Security"
                    strKey = SecurityReportId
                Case "Auditing"
                    strKey = AuditingReportId
                Case "Deleted Objects"
                    strKey = DeletedObjectsReportId
                Case "Insight Summary"
                    strKey = InsightReportId
            End Select
            Return strKey
        End Get
    End Property

    ''' <summary>
    ''' Each entry has the form "TabName;ReportId", for example "General;GroupReport1". ListSummary
    ''' and ListInsightPropertyNames give eight tabs, including Deleted Objects. ListPropertyNames
    ''' gives the seven tabs without it.
    ''' </summary>
    ReadOnly Property GetTabNames(Optional ByVal ListOption As Short = TabListOption.ListSummary) As String()
        Get
            Dim strReportNames() As String = Nothing
            Dim intCnt As Int16
            Dim strReportName As String

            Select Case ListOption
                Case TabListOption.ListSummary, TabListOption.ListInsightPropertyNames
                    ReDim strReportNames(7)
                    strReportNames(0) = "General"
                    strReportNames(1) = "Members"
                    strReportNames(2) = "Member Of"
                    strReportNames(3) = "Managed By"
                    strReportNames(4) = "Object"
                    strReportNames(5) = "Security"
                    strReportNames(6) = "Auditing"
                    strReportNames(7) = "Deleted Objects"
                Case TabListOption.ListPropertyNames
                    ReDim strReportNames(6)
                    strReportNames(0) = "General"
                    strReportNames(1) = "Members"
                    strReportNames(2) = "Member Of"
                    strReportNames(3) = "Managed By"
                    strReportNames(4) = "Object"
                    strReportNames(5) = "Security"
                    strReportNames(6) = "Auditing"
            End Select

            For intCnt = 0 To UBound(strReportNames)
                strReportName = ReportIdByTabName(Trim(strReportNames(intCnt)))
                strReportNames(intCnt) = String.Concat(strReportNames(intCnt), ";", strReportName)
            Next intCnt
            ' VB6.CopyArray returns a new array, so callers do not hold this local array.
            Return CType(VB6.CopyArray(strReportNames), String())
        End Get
    End Property

    ''' <summary>
    ''' Returns "Group" whatever report ID is passed in.
    ''' </summary>
    ReadOnly Property GetPermissionsReportFilterClassName(ByVal strReportID As String) As String
        Get
            Dim strClassName As String

            strClassName = LogSourceName

            Return strClassName
        End Get
    End Property

    ''' <summary>
    ''' Returns an Object array of column names for a report ID. The first columns identify the
    ''' group, and the rest are specific to the report. The insight ID and unknown IDs fall to Case
    ''' Else.
    ''' </summary>
    ReadOnly Property GetAllFields(ByVal strReportID As String, Optional ByVal iReportType As Short = EVRENOManager60.Support.Common.ReportTypeEnum.RealTime) As Object
        Get
            Select Case strReportID
                Case GeneralReportId
                    Return New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Group Name (pre-Windows 2000)", "Description", "E-mail", "Group Scope", "Group Type", "Notes"}
                Case MembersReportId
                    ' String.Compare with ignoreCase False makes this match case-sensitive.
                    ' "QGReport017" selects 16 columns in a different order; otherwise the result
                    ' has 13 columns.
                    If (String.Compare(_quickReportId, "QGReport017", False) = 0) Then
                        Return New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Members", "Member Type", "Is Direct Member", "Membership Group", "Membership Group Hierarchy",
                    "Member FQDN", "Member GUID", "Member SID", "Member logon name", "Member name (pre-Windows 2000)", "Member Initials", "Sub-group members"}
                    Else
                        Return New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Member GUID", "Member SID", "Member FQDN", "Member Type",
                    "Member logon name", "Member logon name (pre-Windows 2000)", "Member Initials", "Members", "Sub-group members"}
                    End If
                Case MemberOfReportId
                    Return New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Member Of", "Membership Group GUID", "Membership Group SID", "Membership Group FQDN"}
                Case ManagedByReportId
                    Return New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Managed By"}
                Case ObjectReportId
                    Return New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Object class", "Created", "Modified", "Original USN", "Current USN"}
                Case SecurityReportId
                    Return New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Owner", "Name", "Type", "Permissions", "Inherited", "Apply To"}
                Case AuditingReportId
                    Return New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Owner", "Name", "Type", "Permissions", "Inherited", "Apply To"}
                Case DeletedObjectsReportId
                    Return New Object() {"Object Name", "Object GUID", "Object SID", "Created", "Deleted", "Last known parent"}
                Case Else
                    ' The result here is a string, not an array, so Fields sees no array and
                    ' returns an empty list.
                    Return ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Wraps each column in brackets and joins them with commas. For example, {"Owner","Name"}
    ''' becomes "[Owner],[Name]". The Members columns follow the _quickReportId field, which
    ''' GetAllFields reads directly.
    ''' </summary>
    ReadOnly Property Fields(ByVal strReportID As String, Optional ByVal strQuickReportID As String = "") As String
        Get
            Dim strFields As String
            Dim aFields As Object
            Dim iCnt As Short
            Dim iUBound As Short

            strFields = ""
            aFields = GetAllFields(strReportID)

            If Not IsNothing(aFields) AndAlso IsArray(aFields) Then
                iUBound = UBound(aFields)
                For iCnt = 0 To iUBound
                    strFields = strFields & "[" & aFields(iCnt) & "]"
                    If iCnt < UBound(aFields) Then
                        strFields = strFields & ","
                    End If
                Next
            End If
            Fields = strFields
        End Get
    End Property


#End Region

#Region " Private Functions "


    ''' <summary>
    ''' Builds " From &lt;table&gt; where [HostName] = ..." for the report. For an ID with no case
    ''' here, such as the insight ID, the result is empty, and Query then returns an empty string.
    ''' </summary>
    Private ReadOnly Property GetFromClause(ByVal strReportID As String, Optional ByVal iReportType As Short = EVRENOManager60.Support.Common.ReportTypeEnum.RealTime) As String
        Get

            Dim strCondition As String = ""

            Select Case strReportID
                Case GeneralReportId
                    strCondition = " From tblGroupGeneral where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
                Case MembersReportId
                    If (String.Compare(_quickReportId, "QGReport017", False) = 0) Then
                        strCondition = " From tblSecurityGroupMembers where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
                    Else
                        strCondition = " From tblGroupMembers where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
                    End If
                Case MemberOfReportId
                    strCondition = " From tblGroupMemberOf where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
                Case ManagedByReportId
                    strCondition = " From tblGroupManagedBy where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
                Case ObjectReportId
                    strCondition = " From tblGroupObject where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
                Case SecurityReportId
                    strCondition = " From tblGroupSecurity where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
                Case AuditingReportId
                    strCondition = " From tblGroupAuditing where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
                Case DeletedObjectsReportId
                    strCondition = " From [tblGroupDeletedObjects] where [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
            End Select


            ' The domain filter is added only when the clause is non-empty and the report type is
            ' not Insight. Insight queries therefore span every domain collected for the host.
            If Not ReportDatabaseUtilities.ISEmpty(strCondition) Then
                If iReportType <> EVRENOManager60.Support.Common.ReportTypeEnum.Insight Then
                    strCondition = strCondition & " AND [DomainName] = " & ReportDatabaseUtilities.Quotes(_domainName)
                End If
            End If
            GetFromClause = strCondition

        End Get
    End Property

    ''' <summary>
    ''' Only the Security, Auditing and Members reports are sorted. Every other report gets an empty
    ''' suffix.
    ''' </summary>
    Private ReadOnly Property GetOrderByClause(ByVal strReportID As String) As String

        Get
            GetOrderByClause = String.Empty
            Select Case strReportID
                Case SecurityReportId, AuditingReportId
                    GetOrderByClause = " ORDER BY [OBJECT NAME], [NAME]"
                Case MembersReportId
                    GetOrderByClause = " ORDER BY [OBJECT NAME]"
            End Select
        End Get

    End Property

    ''' <summary>
    ''' Joins the column list, the FROM clause and the sort order. For example, the Managed By
    ''' report gives "Select [Object Name],...,[Managed By] From tblGroupManagedBy where [HostName]
    ''' = ... AND [DomainName] = ...".
    ''' </summary>
    Public ReadOnly Property Query(ByVal strReportID As String, Optional ByVal iReportType As Short = EVRENOManager60.Support.Common.ReportTypeEnum.RealTime) As String

        Get
            Dim strQuery As String = String.Empty

            Dim strFieldNames As String
            Dim strConditions As String
            Dim strOrderby As String
            If _isFromQuickReport = True Then
                strFieldNames = Fields(strReportID, _quickReportId)
            Else
                strFieldNames = Fields(strReportID)
            End If

            strConditions = GetFromClause(strReportID, iReportType)
            strOrderby = GetOrderByClause(strReportID)
            ' A query is produced only when both the column list and the FROM clause are
            ' non-empty; otherwise the result is an empty string.
            If Not ReportDatabaseUtilities.ISEmpty(strFieldNames) And Not ReportDatabaseUtilities.ISEmpty(strConditions) Then
                strQuery = "Select " & strFieldNames & strConditions & strOrderby
            End If
            Query = strQuery
        End Get
    End Property

    ''' <summary>
    ''' Builds the same text as Query, but with no ORDER BY and no check for empty parts.
    ''' </summary>
    ReadOnly Property DefaultQuery(ByVal strReportID As String, Optional ByVal iReportType As Short = EVRENOManager60.Support.Common.ReportTypeEnum.RealTime) As String
        Get
            Dim strQuery As String = String.Empty

            strQuery = "Select " & Fields(strReportID) & GetFromClause(strReportID, iReportType)
            DefaultQuery = strQuery
        End Get
    End Property


    ''' <summary>
    ''' Returns a one-element array naming the table that Collect clears and fills. The insight ID
    ''' maps to tblGroupInsight here, although GetFromClause has no case for it. An unknown ID
    ''' leaves the element Nothing.
    ''' </summary>
    ReadOnly Property GetTableName(ByVal strReportID As String) As String()
        Get
            Dim strTableNames(0) As String

            Select Case strReportID
                Case GeneralReportId
                    strTableNames(0) = "tblGroupGeneral"
                Case MembersReportId
                    If (String.Compare(_quickReportId, "QGReport017", False) = 0) Then
                        strTableNames(0) = "tblSecurityGroupMembers"
                    Else
                        strTableNames(0) = "tblGroupMembers"
                    End If

                Case MemberOfReportId
                    strTableNames(0) = "tblGroupMemberOf"
                Case ManagedByReportId
                    strTableNames(0) = "tblGroupManagedBy"
                Case ObjectReportId
                    strTableNames(0) = "tblGroupObject"
                Case SecurityReportId
                    strTableNames(0) = "tblGroupSecurity"
                Case AuditingReportId
                    strTableNames(0) = "tblGroupAuditing"
                Case DeletedObjectsReportId
                    strTableNames(0) = "tblGroupDeletedObjects"
                Case InsightReportId
                    strTableNames(0) = "tblGroupInsight"

            End Select

            Return CType(VB6.CopyArray(strTableNames), String())
        End Get
    End Property

    ''' <summary>
    ''' Returns "Insight Summary;GroupInsightReport", which is the same "TabName;ReportId" form used
    ''' by GetTabNames.
    ''' </summary>
    ReadOnly Property GetInsightReportName() As String
        Get
            Dim strReportID, strReportName As String

            strReportID = "Insight Summary"
            strReportName = ReportIdByTabName(strReportID)
            strReportID = String.Concat(strReportID, ";", strReportName)
            GetInsightReportName = strReportID

        End Get
    End Property

    Private Property InsightCollecting() As Boolean
        Get
            Return _insightCollecting
        End Get
        Set(ByVal value As Boolean)
            _insightCollecting = value
        End Set
    End Property

    Private Property InsightCollectionCompleted() As Boolean
        Get
            Return _insightCompleted
        End Get
        Set(ByVal value As Boolean)
            _insightCompleted = value
        End Set
    End Property

    Private Property ReportType() As EVRENOManager60.Support.Common.ReportTypeEnum
        Get
            Return _reportType
        End Get
        Set(ByVal value As EVRENOManager60.Support.Common.ReportTypeEnum)
            _reportType = value
        End Set
    End Property

    Private Property RefreshPending() As Boolean
        Get
            Return _isRefreshPending
        End Get
        Set(ByVal value As Boolean)
            _isRefreshPending = value
        End Set
    End Property

    ''' <summary>
    ''' A one-element array, always {"Group"}, whatever report is asked for.
    ''' </summary>
    ReadOnly Property GetFilterClassName(ByVal strReportID As String) As String()
        Get
            Dim strClassName(0) As String

            strClassName(0) = LogSourceName

            GetFilterClassName = CType(VB6.CopyArray(strClassName), String())
        End Get
    End Property

    ''' <summary>
    ''' The display name is "Groups-" plus the tab name, so passing it to ReportIdByTabName gives
    ''' back the same report ID. An unknown ID is kept as it is after the prefix.
    ''' </summary>
    Private Function GetReportDisplayName(ByRef strReportID As String) As String
        Select Case strReportID
            Case GeneralReportId
                GetReportDisplayName = "Groups-General"
            Case MembersReportId
                GetReportDisplayName = "Groups-Members"
            Case MemberOfReportId
                GetReportDisplayName = "Groups-Member Of"
            Case ManagedByReportId
                GetReportDisplayName = "Groups-Managed By"
            Case ObjectReportId
                GetReportDisplayName = "Groups-Object"
            Case SecurityReportId
                GetReportDisplayName = "Groups-Security"
            Case AuditingReportId
                GetReportDisplayName = "Groups-Auditing"
            Case DeletedObjectsReportId
                GetReportDisplayName = "Groups-Deleted Objects"
            Case InsightReportId
                GetReportDisplayName = "Group-Insight"
            Case Else
                GetReportDisplayName = "Groups-" & strReportID
        End Select
    End Function

#End Region

    ''' <summary>
    ''' Returns True only when a collection pass ran without an error. strCollectionStatus is
    ''' refreshed from the status table, so a caller can tell "Done" apart from a cancellation or a
    ''' failure. The function returns False without collecting when the database check fails, when
    ''' the status is already Done or Error and no refresh was asked for, or when a canceled run is
    ''' not confirmed.
    ''' </summary>
    Public Function Collect(ByRef strCollectionStatus As String, ByRef strReportID As String, ByVal iReportType As Short, ByVal strDatabaseName As String, ByRef lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean, Optional ByRef varInsightReportItemObjects As Object = Nothing, Optional ByRef blnIsAnyInsightItemPrimaryReportDataCollected As Boolean = False) As Boolean

        Dim blnReCollectEnum As Boolean
        Dim blnCanReCollect As Boolean
        Dim blnCollected As Boolean
        Dim intAns As DialogResult
        Dim autoQMgr As MelteRio.Group
        Dim strTableNames() As String

        On Error GoTo error_handler

        If ReportDatabaseUtilities.ISEmpty(_databaseName) Then
            SetLastPath(strDatabaseName)
        End If

        ' Only the first call fixes ReportType, and a later iReportType does not change it.
        If _reportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeUnknown Then
            ReportType = iReportType
        End If

        ' If the database check fails, the function leaves early with its default result of False.
        If Not CheckDB(BuildAppFilePath(strDatabaseName)) Then
            Exit Function
        End If

        blnReCollectEnum = False
        blnCollected = False
        Collect = False

        Dim iCnt As Short
        Dim iInsightReportType As Short
        ' The status is read before any change, so the decisions below reflect the previous run of
        ' this report on this host and domain.
        strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, BuildAppFilePath(strDatabaseName), _domainName, _hostName)
        If Not blnRefreshData Then

            If strReportID <> InsightReportId Then

                ' A canceled earlier run is collected again only after the user confirms. A zero
                ' window handle means no prompt can be shown, so in that case the function returns
                ' without collecting.
                If strCollectionStatus = "Canceled" Then
                    If lngWndHandle <> 0 Then
                        intAns = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        If intAns = DialogResult.No Then
                            Exit Function
                        Else
                            blnReCollectEnum = True
                        End If
                    Else
                        Exit Function
                    End If
                End If
            Else
                ' Without a refresh, an insight report is always rebuilt, and its status is
                ' treated as not collected.
                blnReCollectEnum = True
                strCollectionStatus = "Not collected"
            End If
        End If
        strTableNames = GetTableName(strReportID)
        If (blnRefreshData = True Or blnReCollectEnum = True) Then

            For iCnt = 0 To UBound(strTableNames)
                ' Deletes only the rows of this domain and host, which leaves data for other
                ' targets in the same table untouched.
                ReportDatabaseUtilities.Zap(strTableNames(iCnt), BuildAppFilePath(strDatabaseName), "[DomainName] = " & ReportDatabaseUtilities.Quotes(_domainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName))
            Next

            ' Removing the status row for this report makes the new run start from no recorded
            ' status.
            ReportDatabaseUtilities.Zap("tblStatus", BuildAppFilePath(strDatabaseName), "[DomainName]=" & ReportDatabaseUtilities.Quotes(_domainName) & " And [HostName]=" & ReportDatabaseUtilities.Quotes(_hostName) & " And [ReportID]=" & ReportDatabaseUtilities.Quotes(strReportID))

            ' The enumeration cache in EVRENOEnum.ark for class "Group" is cleared at most once per
            ' insight run. While InsightCollecting is True, the first refresh of a primary report
            ' clears it and sets InsightCollectionCompleted, so later refreshes on this instance
            ' keep the cache. Insight and Deleted Objects refreshes never clear it.
            If (strReportID <> InsightReportId And strReportID <> DeletedObjectsReportId) Then
                If InsightCollecting = True Then
                    If InsightCollectionCompleted = False Then
                        blnCanReCollect = True
                    Else
                        blnCanReCollect = False
                    End If

                Else
                    blnCanReCollect = True
                End If

                If blnCanReCollect = True Then
                    ReportDatabaseUtilities.Zap("tblADEnum", BuildAppFilePath("EVRENOEnum.ark"), "[HostName] =" & ReportDatabaseUtilities.Quotes(_hostName) & "and [ClassName] = " & ReportDatabaseUtilities.Quotes(LogSourceName))

                    If InsightCollecting = True Then
                        InsightCollectionCompleted = True
                    End If

                End If

            End If

        Else
            ' Without a refresh or a re-collect, existing Done or Error results are kept as they
            ' are, and the function returns False.
            If strCollectionStatus = "Done" Then Exit Function
            If strCollectionStatus = "Error" Then Exit Function
        End If

        ''Check if the collection status is done previously but need to re-collect the data
        If (strCollectionStatus <> "Done") Or blnRefreshData Then
            ' Clears this report's earlier errors from both files. In the report database, an
            ' error counts as earlier whether its source is the host, the local computer name from
            ' COMPUTERNAME, or the domain.
            ReportDatabaseUtilities.Zap("tblError", BuildAppFilePath("EVRENOEnum.ark"), "[Src]=" & ReportDatabaseUtilities.Quotes(_hostName) & " and [ReportName] =" & ReportDatabaseUtilities.Quotes(strReportID))
            ReportDatabaseUtilities.Zap("tblError", BuildAppFilePath(strDatabaseName), "([Src]=" & ReportDatabaseUtilities.Quotes(_hostName) & " or [Src] = " & ReportDatabaseUtilities.Quotes(Environ("COMPUTERNAME")) & " or [Src] = " & ReportDatabaseUtilities.Quotes(_domainName) & ") and [ReportName] =" & ReportDatabaseUtilities.Quotes(strReportID))

            ' A new collector is created for each run. It receives the connection context and the
            ' quick-report settings of this instance, along with a log file under the application
            ' path.
            autoQMgr = New MelteRio.Group
            autoQMgr.ErrorLogFile = BuildAppFilePath("EVRENOErrorLog.Log")
            autoQMgr.HostName = _hostName
            autoQMgr.TargetHostName = _targetHostName
            autoQMgr.DomainName = _domainName
            autoQMgr.ConnectAsUser = _connectAsUser
            autoQMgr.ConnectAsPassword = _connectAsPassword
            autoQMgr.AppPath = _appPath
            autoQMgr.IsFromQuickReport = _isFromQuickReport
            autoQMgr.QuickReportID = _quickReportId
            autoQMgr.AppInstallFolderPath = _appInstallFolderPath
            If strReportID = InsightReportId Then
                If IsNothing(varInsightReportItemObjects) Then
                    ' Chooses one insight task type when no item objects are supplied and another
                    ' when they are.
                    iInsightReportType = 127
                Else
                    iInsightReportType = 84
                End If
                RunInsightReportTasks(varInsightReportItemObjects, iInsightReportType, _domainName, _hostName)
                ' While the primary reports behind the insight items are collected,
                ' InsightCollecting stays True. Any Collect call made on this instance in that
                ' time clears the enumeration cache at most once. Both flags are reset afterwards.
                InsightCollecting = True
                InsightCollectionCompleted = False
                blnIsAnyInsightItemPrimaryReportDataCollected = CollectPrimaryReportForInsightReportItems(varInsightReportItemObjects, _domainName, _hostName, lngWndHandle, blnRefreshData, IsScheduleMode)
                autoQMgr.PutInsightReportItemObjects(varInsightReportItemObjects)
                InsightCollecting = False
                InsightCollectionCompleted = False
            End If

            ' Only the Member Of report passes the enumeration file path as the last argument;
            ' every other report passes an empty string.
            If strReportID <> MemberOfReportId Then
                autoQMgr.CollectData(strReportID, iReportType, LogSourceName, BuildAppFilePath("EVRENOEnum.ark"), BuildAppFilePath(strDatabaseName), strTableNames(0), lngWndHandle, CBool(blnRefreshData), IsScheduleMode, "")
            Else
                autoQMgr.CollectData(strReportID, iReportType, LogSourceName, BuildAppFilePath("EVRENOEnum.ark"), BuildAppFilePath(strDatabaseName), strTableNames(0), lngWndHandle, CBool(blnRefreshData), IsScheduleMode, BuildAppFilePath("EVRENOEnum.ark"))
            End If
            ' Reading the status again lets the caller see the outcome the collector recorded, not
            ' the state before the run.
            strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, BuildAppFilePath(strDatabaseName), _domainName, _hostName)

            blnCollected = True

        End If

exit_collect:
        ' This is the shared exit for both success and errors: it returns the result and releases
        ' the collector and the table-name array.
        Collect = blnCollected
        autoQMgr = Nothing
        If Not IsNothing(strTableNames) Then
            Erase strTableNames
        End If
        Exit Function

error_handler:
        ' Any runtime error in the steps above is logged under the "Group" source and makes the
        ' function return False.
        Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, LogSourceName, "Collect")
        blnCollected = False
        ' After a failed insight run both flags are reset, so that the next run clears the
        ' enumeration cache again.
        If strReportID = InsightReportId Then
            InsightCollecting = False
            InsightCollectionCompleted = False
        End If
        Resume exit_collect

    End Function


End Class
