' Builds SQL queries and runs data collection for computer-account reports, one report per tab
' such as General, Security or Deleted Objects. Each report ID constant links a tab name, a field
' list, a result table and a display name, so GetTabNames, Fields, Query and GetTableName all
' switch on the same IDs. Callers set the domain, host and credential properties first.
' GetFromClause filters every table on that domain and host, and Collect copies the same values
' into a MelteRio.ComputerAccount collector. Collect checks the stored status, clears old rows
' when refreshing, runs the collector and reads the new status back; the insight report first
' collects its primary reports, guarded by two private flags.
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility
Imports EvrenoReporting
Imports EvrenoReporting.ReportDatabaseUtilities

<System.Runtime.InteropServices.ProgId("ComputerAccount_NET.ComputerAccount")> _
Partial Public Class ComputerAccount

#Region "Private variables"

    ''' <summary>
    ''' The report IDs are the keys shared by every Select Case in the class. A new report needs a
    ''' matching case in ReportIdByTabName, GetAllFields, GetFromClause, GetTableName and
    ''' GetReportDisplayName, or it will yield empty queries or a Nothing table name.
    ''' </summary>
    Private Const DefaultReportId As String = "ComputerAccountReport1"
    Private Const MemberOfReportId As String = "ComputerAccountReport2"
    Private Const OperatingSystemReportId As String = "ComputerAccountReport3"
    Private Const LocationReportId As String = "ComputerAccountReport4"
    Private Const ManagedByReportId As String = "ComputerAccountReport5"
    Private Const ObjectReportId As String = "ComputerAccountReport6"
    Private Const SecurityReportId As String = "ComputerAccountReport7"
    Private Const AuditingReportId As String = "ComputerAccountReport8"
    Private Const DeletedObjectsReportId As String = "ComputerAccountReport9"
    Private Const AdditionalAttributesReportId As String = "ComputerAccountReport10"
    Private Const InsightReportId As String = "ComputerAccountInsightReport"
    ''' <summary>
    ''' Class name passed to the collector, used as the ClassName key when clearing tblADEnum, and
    ''' returned for every permissions filter.
    ''' </summary>
    Private Const ClassName As String = "Computer"
    Private Const ComputerDataFileName As String = "EVRENOComputer.ark"


    ''' <summary>
    ''' Backing fields for the write-only connection properties. _domainName and _currentHostName
    ''' appear in every WHERE clause and delete filter, so they must be set before Query or Collect
    ''' is called.
    ''' </summary>
    Private _appPath2 As String
    Private _connectAsUser As String
    Private _domainName As String
    Private _connectAsPassword As String
    Private _currentHostName As String
    Private _isCollectionStarted As Boolean
    Private Const DefaultAccountName As String = "ComputerAccount"

#End Region 'Private variables

#Region "Module level variables"

    ''' <summary>
    ''' Insight state lives only for one Insight Collect call. It is set before the primary reports
    ''' are collected and reset after them, or by the error handler.
    ''' </summary>
    Private _isInsightCollecting As Boolean
    Private _isInsightPrimaryCollected As Boolean
    ''' <summary>
    ''' Passed to the collector separately from _currentHostName, which is the value used as the
    ''' HostName key in the report tables.
    ''' </summary>
    Private _targetHostName As String
    Private _appInstallFolder As String
    Private _isFromQuickReport As Boolean
    Private _quickReportId As String

#End Region 'Module level variables

#Region "Public Properties"

    Public Property AppInstallFolderPath() As String
        Get

            Return _appInstallFolder

        End Get
        Set(ByVal Value As String)

            _appInstallFolder = Value

        End Set
    End Property

    ''' <summary>
    ''' Copied into the collector by Collect. It does not affect the HostName filter used in
    ''' queries.
    ''' </summary>
    Public Property TargetHostName() As String
        Get

            Return _targetHostName

        End Get
        Set(ByVal Value As String)

            _targetHostName = Value

        End Set
    End Property

    Public Property IsFromQuickReport() As Boolean
        Get

            Return _isFromQuickReport

        End Get
        Set(ByVal Value As Boolean)

            _isFromQuickReport = Value

        End Set
    End Property

    Public Property QuickReportID() As String
        Get

            Return _quickReportId

        End Get
        Set(ByVal Value As String)

            _quickReportId = Value

        End Set
    End Property

    Public Property AppPath() As String
        Get

            Return _appPath2

        End Get
        Set(ByVal Value As String)
            _appPath2 = Value
            ' The setter also updates the shared EvrenoConstants.gstrAppPath, which other code
            ' reads.
            EvrenoConstants.gstrAppPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only; the value becomes the [HostName] key for queries, status lookups, deletes and
    ''' error-log cleanup.
    ''' </summary>
    Public WriteOnly Property HostName() As String
        Set(ByVal Value As String)
            _currentHostName = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only; Collect hands the value to the collector and it is never read back out of this
    ''' class.
    ''' </summary>
    Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal Value As String)
            _connectAsPassword = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only; the value becomes the [DomainName] key in every query and delete filter built
    ''' here.
    ''' </summary>
    Public WriteOnly Property DomainName() As String
        Set(ByVal Value As String)
            _domainName = Value
        End Set
    End Property

    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal Value As String)
            _connectAsUser = Value
        End Set
    End Property


#End Region 'Public Properties

#Region "Public Interface"

    ''' <summary>
    ''' Maps a tab name to its report ID and returns an empty string for an unknown name. Text up to
    ''' and including the first hyphen is dropped, so "Computer Accounts-Member Of" becomes "Member
    ''' Of" and maps to ComputerAccountReport2.
    ''' </summary>
    Private ReadOnly Property ReportIdByTabName(ByVal strTabName As String) As String
        Get
            Dim strReportID As String = String.Empty
            Dim strName As String = Trim(strTabName)
            ' Only the first hyphen counts. A name with a second hyphen keeps it and will not
            ' match any case.
            If InStr(strName, "-") <> 0 Then
                strName = Mid(strName, InStr(strName, "-") + 1)
            End If
            Select Case strName
                Case "General"
                    strReportID = DefaultReportId
                Case "Member Of"
                    strReportID = MemberOfReportId
                Case "Operating System"
                    strReportID = OperatingSystemReportId
                Case "Location"
                    strReportID = LocationReportId
                Case "Managed By"
                    strReportID = ManagedByReportId
                Case "Object"
                    strReportID = ObjectReportId
                Case "Security"
                    strReportID = SecurityReportId
                Case "Auditing"
                    strReportID = AuditingReportId
                Case "Deleted Objects"
                    strReportID = DeletedObjectsReportId
                Case "Additional Attributes"
                    strReportID = AdditionalAttributesReportId
                Case "Insight Summary"
                    strReportID = InsightReportId
            End Select
            ReportIdByTabName = strReportID
        End Get
    End Property

    ''' <summary>
    ''' Returns one "TabName;ReportID" string per tab, for example "General;ComputerAccountReport1".
    ''' ListOption 0 gives ten tabs, and 2 gives nine with Deleted Objects left out. Insight Summary
    ''' is never listed here and is supplied by GetInsightReportName instead.
    ''' </summary>
    Public ReadOnly Property GetTabNames(Optional ByVal ListOption As Short = 0) As String()
        Get
            Dim strList() As String = Nothing
            Dim strTabName As String
            Dim iIndex1 As Short
            Select Case ListOption
                Case 0
                    ReDim strList(9)
                    strList(0) = "General"
                    strList(1) = "Member Of"
                    strList(2) = "Operating System"
                    strList(3) = "Location"
                    strList(4) = "Managed By"
                    strList(5) = "Object"
                    strList(6) = "Security"
                    strList(7) = "Auditing"
                    strList(8) = "Deleted Objects"
                    strList(9) = "Additional Attributes"
                Case 2
                    ReDim strList(8)
                    strList(0) = "General"
                    strList(1) = "Member Of"
                    strList(2) = "Operating System"
                    strList(3) = "Location"
                    strList(4) = "Managed By"
                    strList(5) = "Object"
                    strList(6) = "Security"
                    strList(7) = "Auditing"
                    strList(8) = "Additional Attributes"
            End Select

            ' strList stays Nothing for any ListOption other than 0 or 2, so the suffix loop is
            ' skipped.
            If Not strList Is Nothing Then
                For iIndex1 = 0 To UBound(strList)
                    strTabName = ReportIdByTabName(Trim(strList(iIndex1)))
                    strList(iIndex1) = strList(iIndex1) & ";" & strTabName
                Next
            End If

            GetTabNames = CType(VB6.CopyArray(strList), String())
        End Get
    End Property


    ''' <summary>
    ''' The report ID is ignored; every report filters permissions on the "Computer" class.
    ''' </summary>
    Public ReadOnly Property GetPermissionsReportFilterClassName(ByVal strReportID As String) As String
        Get
            GetPermissionsReportFilterClassName = ClassName
        End Get
    End Property


    ''' <summary>
    ''' Returns the report's column names as an Object array, or Nothing for the insight ID and
    ''' unknown IDs. Fields wraps each name in brackets, so these strings must match the column
    ''' names in the report tables.
    ''' </summary>
    Public ReadOnly Property GetAllFields(ByVal strReportID As String)
        Get
            Select Case strReportID
                Case DefaultReportId
                    GetAllFields = New Object() {"Object Name", _
                        "Fully qualified domain name of object", _
                        "Computer name (pre-Windows 2000)", _
                        "DNS name", _
                        "Role", _
                        "Description", _
                        "Trust computer for delegation", _
                        "Account is disabled", _
                        "Last Logon"
                        }
                Case MemberOfReportId
                    GetAllFields = New Object() {"Object Name", _
                       "Fully qualified domain name of object", _
                       "Member of", _
                       "Active Directory Folder", _
                       "Primary group name"
                       }
                Case OperatingSystemReportId
                    GetAllFields = New Object() {"Object Name", _
                     "Fully qualified domain name of object", _
                     "Operating System", _
                     "Version", _
                     "Service Pack"
                     }
                Case LocationReportId
                    GetAllFields = New Object() {"Object Name", _
                    "Fully qualified domain name of object", _
                    "Location"
                    }
                Case ManagedByReportId
                    GetAllFields = New Object() {"Object Name", _
                        "Fully qualified domain name of object", _
                        "Managed By"
                        }
                Case ObjectReportId
                    GetAllFields = New Object() {"Object Name", _
                        "Fully qualified domain name of object", _
                        "Object class", _
                        "Created", _
                        "Modified", _
                        "Original USN", _
                        "Current USN"
                        }
                Case SecurityReportId
                    GetAllFields = New Object() {"Object Name", _
                        "Fully qualified domain name of object", _
                        "Owner", _
                        "Name", _
                        "Type", _
                        "Permissions", _
                        "Inherited", _
                        "Apply To"}
                ' Auditing uses exactly the same columns as Security; only the source table
                ' differs.
                Case AuditingReportId
                    GetAllFields = New Object() {"Object Name", _
                       "Fully qualified domain name of object", _
                       "Owner", _
                       "Name", _
                       "Type", _
                       "Permissions", _
                       "Inherited", _
                       "Apply To"}
                ' Deleted Objects identifies rows by GUID and SID and has no fully qualified
                ' domain name column.
                Case DeletedObjectsReportId
                    GetAllFields = New Object() {"Object Name", _
                        "Object GUID", _
                        "Object SID", _
                        "Created", _
                        "Deleted", _
                        "Last known parent"
                        }
                Case AdditionalAttributesReportId
                    GetAllFields = New Object() {"Object Name", _
                        "Fully qualified domain name of object", _
                        "Account is disabled", _
                        "Last Logon"
                        }
                Case Else
                    GetAllFields = Nothing
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Joins the column names into a bracketed, comma-separated select list. For the Location
    ''' report the result is "[Object Name],[Fully qualified domain name of object],[Location]". If
    ''' GetAllFields returns Nothing, the result is an empty string.
    ''' </summary>
    Public ReadOnly Property Fields(ByVal strReportID As String, Optional ByVal strQuickReportID As String = "") As String
        Get

            Dim iIndex As Short, iMaxIndex As Short
            Dim strFields As String
            Dim astrFields As Object = Nothing
            strFields = ""

            astrFields = GetAllFields(strReportID)

            If Not IsNothing(astrFields) Then
                iMaxIndex = CShort(UBound(astrFields))

                For iIndex = 0 To iMaxIndex
                    strFields = strFields & "[" & astrFields(iIndex) & "]"
                    ' A comma is added after every entry except the last, so the list has no
                    ' trailing separator.
                    If iIndex < UBound(astrFields) Then
                        strFields = strFields & ","
                    End If
                Next
            End If


            Fields = strFields
        End Get
    End Property

    ''' <summary>
    ''' Returns " From &lt;table&gt; where [DomainName] = ... and [HostName] = ..." for the report's
    ''' table, so results cover only the current domain and host. The leading space lets Query
    ''' append it directly after the field list. The insight ID and unknown IDs return an empty
    ''' string.
    ''' </summary>
    Private Function GetFromClause(ByVal strReportID As String) As String
        Select Case strReportID
            Case DefaultReportId
                GetFromClause = " From tblComputerGeneral where [DomainName] = " & ReportDatabaseUtilities.Quotes(_domainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(_currentHostName)
            Case MemberOfReportId
                GetFromClause = " From tblComputerMemberOf where [DomainName] = " & ReportDatabaseUtilities.Quotes(_domainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(_currentHostName)
            Case OperatingSystemReportId
                GetFromClause = " From tblComputerOS where [DomainName] = " & ReportDatabaseUtilities.Quotes(_domainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(_currentHostName)
            Case LocationReportId
                GetFromClause = " From tblComputerLocation where [DomainName] = " & ReportDatabaseUtilities.Quotes(_domainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(_currentHostName)
            Case ManagedByReportId
                GetFromClause = " From tblComputerManagedBy where [DomainName] = " & ReportDatabaseUtilities.Quotes(_domainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(_currentHostName)
            Case ObjectReportId
                GetFromClause = " From tblComputerObject where [DomainName] = " & ReportDatabaseUtilities.Quotes(_domainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(_currentHostName)
            Case SecurityReportId
                GetFromClause = " From tblComputerSecurity where [DomainName] = " & ReportDatabaseUtilities.Quotes(_domainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(_currentHostName)
            Case AuditingReportId
                GetFromClause = " From tblComputerAuditing where [DomainName] = " & ReportDatabaseUtilities.Quotes(_domainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(_currentHostName)
            Case DeletedObjectsReportId
                GetFromClause = " From [tblComputerDeletedObjects] where [DomainName] = " & ReportDatabaseUtilities.Quotes(_domainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(_currentHostName)
            Case AdditionalAttributesReportId
                GetFromClause = " From [tblComputerAdditionaAttributes] where [DomainName] = " & ReportDatabaseUtilities.Quotes(_domainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(_currentHostName)
            Case Else
                GetFromClause = ""
        End Select
    End Function
    ''' <summary>
    ''' Only the Security and Auditing reports are sorted, by object name and then by the name
    ''' column, which keeps each object's permission rows together. Every other report returns an
    ''' empty string, and no ordering is applied.
    ''' </summary>
    Private Function GetOrderByClause(ByVal strReportID As String) As String
        GetOrderByClause = String.Empty
        Select Case strReportID

            Case SecurityReportId, AuditingReportId
                GetOrderByClause = " ORDER BY [OBJECT NAME], [NAME]"
        End Select
    End Function

    ''' <summary>
    ''' Concatenates select list, FROM clause and ORDER BY. If either the field list or the FROM
    ''' clause is empty, the result is an empty string. The insight ID has no fields and no FROM
    ''' clause, so it always yields an empty query.
    ''' </summary>
    Public ReadOnly Property Query(ByVal strReportID As String) As String
        Get
            Dim strQuery As String = String.Empty
            Dim strFields As String
            Dim strFrom As String
            Dim strOrderBy As String
            strFields = Fields(strReportID)
            strFrom = GetFromClause(strReportID)
            strOrderBy = GetOrderByClause(strReportID)
            ' Both parts are checked so that a report without a FROM clause never produces a
            ' partial statement such as "Select [Object Name]".
            If Not ReportDatabaseUtilities.ISEmpty(strFields) And Not ReportDatabaseUtilities.ISEmpty(strFrom) Then
                strQuery = "Select " & strFields & strFrom & strOrderBy
            End If
            Query = strQuery
        End Get
    End Property


    ''' <summary>
    ''' Unlike Query, this adds no ORDER BY and does not check for empty parts. An unknown ID
    ''' therefore gives just "Select ".
    ''' </summary>
    Public ReadOnly Property DefaultQuery(ByVal strReportID As String) As String
        Get
            Dim strQuery As String = String.Empty
            strQuery = "Select " & Fields(strReportID) & GetFromClause(strReportID)
            DefaultQuery = strQuery
        End Get
    End Property

    ''' <summary>
    ''' Returns a one-element array holding the report's result table. Collect deletes rows from
    ''' every element and passes element 0 to the collector. An unknown ID leaves that element
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property GetTableName(ByVal strReportID As String) As String()
        Get
            Dim strTableName(0) As String
            Select Case strReportID
                Case DefaultReportId
                    strTableName(0) = "tblComputerGeneral"
                Case MemberOfReportId
                    strTableName(0) = "tblComputerMemberOf"
                Case OperatingSystemReportId
                    strTableName(0) = "tblComputerOS"
                Case LocationReportId
                    strTableName(0) = "tblComputerLocation"
                Case ManagedByReportId
                    strTableName(0) = "tblComputerManagedBy"
                Case ObjectReportId
                    strTableName(0) = "tblComputerObject"
                Case SecurityReportId
                    strTableName(0) = "tblComputerSecurity"
                Case AuditingReportId
                    strTableName(0) = "tblComputerAuditing"
                Case DeletedObjectsReportId
                    strTableName(0) = "tblComputerDeletedObjects"
                Case AdditionalAttributesReportId
                    strTableName(0) = "tblComputerAdditionaAttributes"
                ' The insight report has a table here even though GetFromClause and GetAllFields
                ' give it none, so Collect can still clear and fill its rows.
                Case InsightReportId
                    strTableName(0) = "tblComputerInsight"
            End Select

            GetTableName = CType(VB6.CopyArray(strTableName), String())
        End Get
    End Property

    ''' <summary>
    ''' Returns "Insight Summary;ComputerAccountInsightReport", in the same "Name;ID" form that
    ''' GetTabNames uses.
    ''' </summary>
    Public ReadOnly Property GetInsightReportName() As String
        Get
            Dim strReportName As String = "Insight Summary"
            Dim strReportID As String = ReportIdByTabName(strReportName)
            strReportName = strReportName & ";" & strReportID
            GetInsightReportName = strReportName
        End Get
    End Property

    ''' <summary>
    ''' True only while Collect is collecting an insight report's primary reports.
    ''' </summary>
    Private Property IsInsightCollecting() As Boolean
        Get
            Return _isInsightCollecting
        End Get
        Set(ByVal Value As Boolean)
            _isInsightCollecting = Value
        End Set
    End Property

    ''' <summary>
    ''' Set after the first primary report clears the tblADEnum cache during an insight run. Later
    ''' primary reports in the same run then keep the cache instead of clearing it again.
    ''' </summary>
    Private Property IsInsightPrimaryCollected() As Boolean
        Get
            Return _isInsightPrimaryCollected
        End Get
        Set(ByVal Value As Boolean)
            _isInsightPrimaryCollected = Value
        End Set
    End Property

    Private Property ReportType() As Support.Common.ReportTypeEnum
        Get
            Return _reportType
        End Get
        Set(ByVal Value As Support.Common.ReportTypeEnum)
            _reportType = Value
        End Set
    End Property

    Private Property IsCollectionStarted() As Boolean
        Get
            Return _isCollectionStarted
        End Get
        Set(ByVal Value As Boolean)
            _isCollectionStarted = Value
        End Set
    End Property

    ''' <summary>
    ''' Prefixes the tab name with "Computer Accounts-". Unknown IDs fall back to the prefix plus
    ''' the raw ID. The insight ID maps to "Computer Accounts-Insight", which ReportIdByTabName does
    ''' not map back, because it expects "Insight Summary".
    ''' </summary>
    Private Function GetReportDisplayName(ByRef strReportID As String) As String
        Select Case strReportID
            Case DefaultReportId
                GetReportDisplayName = "Computer Accounts-General"
            Case MemberOfReportId
                GetReportDisplayName = "Computer Accounts-Member Of"
            Case OperatingSystemReportId
                GetReportDisplayName = "Computer Accounts-Operating System"
            Case LocationReportId
                GetReportDisplayName = "Computer Accounts-Location"
            Case ManagedByReportId
                GetReportDisplayName = "Computer Accounts-Managed By"
            Case ObjectReportId
                GetReportDisplayName = "Computer Accounts-Object"
            Case SecurityReportId
                GetReportDisplayName = "Computer Accounts-Security"
            Case AuditingReportId
                GetReportDisplayName = "Computer Accounts-Auditing"
            Case DeletedObjectsReportId
                GetReportDisplayName = "Computer Accounts-Deleted Objects"
            Case AdditionalAttributesReportId
                GetReportDisplayName = "Computer Accounts-Additional Attributes"
            Case InsightReportId
                GetReportDisplayName = "Computer Accounts-Insight"
            Case Else
                GetReportDisplayName = "Computer Accounts-" & strReportID
        End Select
    End Function

    ''' <summary>
    ''' Returns True only when the collector was run without a raised error. strCollectionStatus
    ''' returns the status stored for this report, domain and host, read again after collection. An
    ''' early exit, such as a failed database check, a status of Done or Error without refresh, or
    ''' the user declining to refresh, returns False.
    ''' </summary>
    Public Function Collect(ByRef strCollectionStatus As String, ByRef strReportID As String, ByVal iReportType As Short, _
                                                                ByVal strDatabaseName As String, ByRef lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean, Optional ByRef varInsightReportItemObjects As Object = Nothing, Optional ByRef blnIsAnyInsightItemPrimaryReportDataCollected As Boolean = False) As Boolean

        Dim dsComputerDetails As MelteRio.ComputerAccount
        Dim iSourceIndex As Short
        Dim astrTableName() As String
        Dim bRefreshStatus As Boolean
        Dim bRefreshedADEnum As Boolean
        Dim bIsSuccess As Boolean

        ' Any runtime error jumps to the handler below, which logs it, clears the insight flags
        ' for insight runs and returns False through PROC_EXIT.
        On Error GoTo ERROR_Renamed

        If ReportDatabaseUtilities.ISEmpty(_appPath) Then
            SetAppPath(strDatabaseName)
        End If

        ' The report type is taken from the first call only. Once it is known, later iReportType
        ' values do not change it.
        If _reportType = Support.Common.ReportTypeEnum.ReportTypeUnknown Then
            ReportType() = iReportType
        End If

        If Not CheckDB(BuildReportPath(strDatabaseName)) Then Exit Function

        bRefreshStatus = False
        bIsSuccess = False
        Collect = False

        strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, BuildReportPath(strDatabaseName), _domainName, _currentHostName)

        ' Without an explicit refresh, a canceled earlier run needs a decision. With a window
        ' handle the user is asked; with a zero handle the call simply returns False.
        If blnRefreshData = False Then

            If strReportID <> InsightReportId Then
                If strCollectionStatus = "Canceled" Then
                    If lngWndHandle <> 0 Then
                        Dim dlgResult As DialogResult
                        dlgResult = MessageBox.Show("The previous data collection was canceled." & vbNewLine & "Do you want to refresh data?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        ' Any answer other than Yes leaves the old data in place and returns
                        ' False.
                        If dlgResult = Windows.Forms.DialogResult.Cancel Or dlgResult = Windows.Forms.DialogResult.No Then
                            Exit Function
                        Else
                            bRefreshStatus = True
                        End If
                    Else
                        Exit Function
                    End If
                End If


            Else
                ' The insight report is always rebuilt. Its status is forced to "Not collected" so
                ' that the later Done check lets collection run.
                bRefreshStatus = True
                strCollectionStatus = "Not collected"
            End If

        End If

        astrTableName = GetTableName(strReportID)

        ' Refreshing deletes this domain and host's rows from the report's tables and its
        ' tblStatus row, so the collector starts from an empty result set.
        If blnRefreshData Or bRefreshStatus Then
            For iSourceIndex = 0 To UBound(astrTableName)
                Zap(astrTableName(iSourceIndex), BuildReportPath(strDatabaseName), "[DomainName] = " & Quotes(_domainName) & " and [HostName] = " & Quotes(_currentHostName))
            Next

            Zap("tblStatus", BuildReportPath(strDatabaseName), "[DomainName]=" & Quotes(_domainName) & " And [HostName]=" & Quotes(_currentHostName) & " And [ReportID]=" & Quotes(strReportID))

            ' Deleted Objects and Insight never clear the shared tblADEnum cache. During an
            ' insight run only the first primary report clears it; outside insight runs every
            ' refresh clears it.
            If strReportID <> InsightReportId And strReportID <> DeletedObjectsReportId Then
                If IsInsightCollecting Then
                    If Not IsInsightPrimaryCollected Then
                        bRefreshedADEnum = True
                    Else
                        bRefreshedADEnum = False
                    End If
                Else
                    bRefreshedADEnum = True
                End If

                If bRefreshedADEnum Then
                    ' The tblADEnum cache lives in EVRENOEnum.ark and is keyed by host and class
                    ' name, not by domain.
                    Zap("tblADEnum", BuildReportPath("EVRENOEnum.ark"), "[HostName] =" & Quotes(_currentHostName) & "and [ClassName] = " & Quotes(ClassName))
                    If IsInsightCollecting Then
                        IsInsightPrimaryCollected = True
                    End If
                End If
            End If
        Else
            ' Without a refresh, a finished or failed report is not collected again and the call
            ' returns False with that status.
            If strCollectionStatus = "Done" Then
                Exit Function
            ElseIf strCollectionStatus = "Error" Then
                Exit Function
            End If
        End If

        ' Collection runs when the stored status is anything but "Done" or a refresh was
        ' requested. A canceled report that the user chose to refresh passes this test because its
        ' status is "Canceled".
        If strCollectionStatus <> "Done" Or blnRefreshData Then
            ' Earlier errors for this report are removed from both databases. In the report
            ' database, rows logged under the target host, this machine's COMPUTERNAME or the
            ' domain name are all cleared.
            Zap("tblError", BuildReportPath("EVRENOEnum.ark"), "[Src]=" & Quotes(_currentHostName) & " and [ReportName] =" & Quotes(strReportID))
            Zap("tblError", BuildReportPath(strDatabaseName), "([Src]=" & Quotes(_currentHostName) & " or [Src] = " & Quotes(VB.Environ("COMPUTERNAME")) & " or [Src] = " & Quotes(_domainName) & ") and [ReportName] =" & Quotes(strReportID))


            ' A new collector is created for each call and given every connection and path setting
            ' held by this object, because it keeps no state shared with this class.
            dsComputerDetails = New MelteRio.ComputerAccount
            dsComputerDetails.ErrorLogFile = BuildReportPath("EVRENOErrorLog.Log")

            dsComputerDetails.HostName = _currentHostName
            dsComputerDetails.TargetHostName = _targetHostName
            dsComputerDetails.DomainName = _domainName
            dsComputerDetails.ConnectAsUser = _connectAsUser
            dsComputerDetails.ConnectAsPassword = _connectAsPassword
            dsComputerDetails.AppPath = _appPath2
            dsComputerDetails.IsFromQuickReport = _isFromQuickReport
            dsComputerDetails.QuickReportID = _quickReportId
            dsComputerDetails.AppInstallFolderPath = _appInstallFolder


            ' For the insight report, the item objects are set up first, their primary reports are
            ' collected, and the objects are then handed to the collector before its own
            ' CollectData call.
            If strReportID = InsightReportId Then
                Dim objectType As Short

                If IsNothing(varInsightReportItemObjects) Then
                    ' With no item objects every step runs. When items are supplied only the
                    ' parameter steps run.
                    objectType = EvrenoConstants.INSIGHT_INIT_ALL
                Else
                    objectType = EvrenoConstants.INSIGHT_INIT_PARAM_INFO
                End If

                ' The insight flags are raised around CollectPrimaryReports so that primary
                ' reports collected during this run clear tblADEnum at most once.
                ApplyReportOptions(varInsightReportItemObjects, objectType, _domainName, _currentHostName)
                IsInsightCollecting = True : IsInsightPrimaryCollected = False
                ' Whether any primary report gathered data is returned to the caller through the
                ' ByRef argument.
                blnIsAnyInsightItemPrimaryReportDataCollected = CollectPrimaryReports(varInsightReportItemObjects, _domainName, _currentHostName, lngWndHandle, blnRefreshData, IsScheduleMode)
                dsComputerDetails.PutInsightReportItemObjects(varInsightReportItemObjects)
                IsInsightCollecting = False : IsInsightPrimaryCollected = False
            End If

            ' Only the Member Of report passes the EVRENOEnum.ark path as the final argument;
            ' every other report passes an empty string.
            If strReportID <> MemberOfReportId Then
                Call dsComputerDetails.CollectData(strReportID, iReportType, ClassName, BuildReportPath("EVRENOEnum.ark"), BuildReportPath(strDatabaseName), astrTableName(0), lngWndHandle, blnRefreshData, IsScheduleMode, "")
            Else
                Call dsComputerDetails.CollectData(strReportID, iReportType, ClassName, BuildReportPath("EVRENOEnum.ark"), BuildReportPath(strDatabaseName), astrTableName(0), lngWndHandle, blnRefreshData, IsScheduleMode, BuildReportPath("EVRENOEnum.ark"))
            End If

            ' The status is read again because the collector records its outcome in tblStatus.
            ' bIsSuccess means only that no error was raised, not that the status is "Done".
            strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, BuildReportPath(strDatabaseName), _domainName, _currentHostName)
            bIsSuccess = True
        End If

' Shared exit for both the normal path and the error handler; the result comes from bIsSuccess and
' the collector reference is released.
PROC_EXIT:
        Collect = bIsSuccess

        dsComputerDetails = Nothing

        If Not IsNothing(astrTableName) Then
            astrTableName = Nothing
        End If

        Exit Function

' Errors are logged with the module and method names. The insight flags are cleared so that a
' failed run does not stop later refreshes from clearing the tblADEnum cache.
ERROR_Renamed:
        WriteToLog(Err.Number, Err.Description, "Computer Account", "Collect")
        If strReportID = InsightReportId Then
            IsInsightCollecting = False : IsInsightPrimaryCollected = False
        End If
        bIsSuccess = False
        Resume PROC_EXIT
    End Function


#End Region 'Public Interface


End Class
