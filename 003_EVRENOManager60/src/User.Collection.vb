' Collects Active Directory user report data into a per-report Access-style database and maps
' report and filter IDs for the user reports. Collect is the entry point. It first ensures the
' database file exists through CheckDB, which creates every user table when the file is missing.
' It then reads the stored status of the report and decides whether to exit, or to clear old rows
' for this domain and host and collect again. For collection it configures a MelteRio.User object
' with the connection and path fields and calls CollectData. The database name is cached in
' _cachedValue, which both Collect and GetDbName fill only while it is still empty.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports EVRENOManager60.BaseClasses
Imports EVRENOManager60.Support.Common
Imports EvrenoReporting
Partial Public Class User
    Inherits SchemaAttributeManager
    'Local constants
    ''' <summary>
    ''' An unknown ID still gets a title, built as "Users-" followed by the ID itself. For example,
    ''' "UserReport99" becomes "Users-UserReport99".
    ''' </summary>
    Private Function GetReportTitle(ByRef ReportID As String) As String
        ' Cases are tested top to bottom and the first match returns, so the order of the constant
        ' IDs and the literal IDs decides the title if two of them ever hold the same text.
        ' ReportID is ByRef but is only read here.
        Select Case ReportID
            Case Is = GeneralReportId
                Return "Users-" & "General"
            Case Is = "UserReport2"
                Return "Users-" & "Address"
            Case Is = AccountReportId
                Return "Users-" & "Account"
            Case Is = ProfileReportId
                Return "Users-" & "Profile"
            Case Is = "UserReport5"
                Return "Users-" & "Telephones"
            Case Is = "UserReport6"
                Return "Users-" & "Organization"
            Case Is = MemberOfReportId
                Return "Users-" & "Member Of"
            Case Is = ObjectReportId
                Return "Users-" & "Object"
            Case Is = "UserReport9"
                Return "Users-" & "Security"
            Case Is = "UserReport10"
                Return "Users-" & "Auditing"
            Case Is = AdditionalAccountInfoReportId
                Return "Users-" & "Additional Account Info"
            Case Is = "UserReport12"
                Return "Users-" & "Deleted Objects"
            Case Is = InsightReportId
                Return "Users-" & "Insight"
            Case Is = "UserReport13"
                Return "Users-" & "Dial-in"
            Case Is = EffectivePsoReportId
                Return "Users-" & "Effective PSO"
            Case Is = "UserReport15"
                Return "Users-" & "Additional Attributes"
            Case Else
                Return "Users-" & ReportID
        End Select
    End Function
    ''' <summary>
    ''' Returns True only when CollectData was reached, and False on every early exit: a missing
    ''' database that could not be built, a status of Done or Error without refresh, a declined or
    ''' silent cancel, or a runtime error. strCollectionStatus always carries back the latest status
    ''' that was read.
    ''' </summary>
    Public Function Collect(ByRef strCollectionStatus As String, ByRef strReportID As String, ByVal iReportType As Short, _
                            ByVal strDatabaseName As String, ByRef lngWndHandle As Integer, _
                            ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean, _
                            Optional ByRef varInsightReportItemObjects As Object = Nothing, Optional ByRef blnIsAnyInsightItemPrimaryReportDataCollected As Boolean = False) As Boolean
        Dim i As Short
        Dim intClassFlags As Short
        Dim vConn As MelteRio.User
        Dim arrTblName() As String
        Dim blnResult As Boolean
        Dim blnStatus As Boolean
        Dim bolForceCollect2 As Boolean
        On Error GoTo ERR_Collect

        ' The database name is set once per instance, so later calls that pass a different
        ' strDatabaseName still use the first cached name wherever _cachedValue is read.
        If ReportDatabaseUtilities.ISEmpty(_cachedValue) = True Then
            'If DB name generated before, do not need to generate DB name for multiple times
            'avoid creating so many Access files in the Database folder
            SetCachedValue(strDatabaseName)
        End If
        ' Only the first known report type sticks. A later call with a different iReportType does
        ' not change ReportTypeSetting once it is set.
        If _reportType = ReportTypeEnum.ReportTypeUnknown Then
            ReportTypeSetting = iReportType
        End If

        ' CheckDB returns True both for an existing file and for a newly built one whose tables
        ' were all created. If creation fails, the function falls to the final Exit Function and
        ' returns the default False.
        If CheckDB(GetEnumFilePath(strDatabaseName)) Then
            blnStatus = False
            blnResult = False
            Collect = False
            ' Get the current status of REPORT
            strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, GetEnumFilePath(strDatabaseName), _domainName, _hostName)
            ' A canceled earlier run prompts only when a window handle is given. With a handle of
            ' 0 the call silently exits returning False, so no dialog appears when there is no
            ' window. Answering Yes sets blnStatus, which forces the clear-and-collect path just
            ' as a refresh does.
            If blnRefreshData = False Then
                If strReportID <> InsightReportId Then
                    If (strCollectionStatus = "Canceled") Then
                        If lngWndHandle <> 0 Then
                            If MessageBox.Show("The previous data collection was canceled." & vbCrLf & _
                                   "Do you want to refresh data?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                                Exit Function
                            Else
                                blnStatus = True
                            End If
                        Else
                            Exit Function
                        End If
                    End If
                Else
                    'Insight report collection, it doesn't have any Status. SO, assume, data is not collected
                    blnStatus = True
                    ' The status is forced so the Done and Error exits below cannot trigger for
                    ' Insight, and the tblError cleanup condition holds.
                    strCollectionStatus = "Not collected"
                End If
            End If
            ' The first table name is the one passed to CollectData as the target table, so
            ' GetTableName must return at least one entry.
            arrTblName = GetTableName(strReportID)
            ' For quick reports, the status row for this report, domain and host is removed on
            ' every call. The status already read above stays in strCollectionStatus, so the
            ' decisions below still use it.
            If _isFromQuickReport Then
                ReportDatabaseUtilities.Zap("tblStatus", GetEnumFilePath(strDatabaseName), "[DomainName]=" & ReportDatabaseUtilities.Quotes(_domainName) & " And [HostName]=" & ReportDatabaseUtilities.Quotes(_hostName) & " And [ReportID]=" & ReportDatabaseUtilities.Quotes(strReportID))
            End If
            If blnRefreshData = True Or blnStatus = True Then
                ' Only rows for the current domain and host are removed from each report table.
                ' Data collected for other domains or hosts in the same file is kept.
                For i = 0 To UBound(arrTblName)
                    ReportDatabaseUtilities.Zap(arrTblName(i), GetEnumFilePath(strDatabaseName), "[DomainName] = " & ReportDatabaseUtilities.Quotes(_domainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName))
                Next
                ReportDatabaseUtilities.Zap("tblStatus", GetEnumFilePath(strDatabaseName), "[DomainName]=" & ReportDatabaseUtilities.Quotes(_domainName) & " And [HostName]=" & ReportDatabaseUtilities.Quotes(_hostName) & " And [ReportID]=" & ReportDatabaseUtilities.Quotes(strReportID))
                'when refresh data,need to check the corresponding ADEnum data for current class,if it already collected ,delete it
                'so that to collect them again
                'Not to Zap tblAdEnum when collecting UserInsight or UserReport12
                If strReportID <> InsightReportId And strReportID <> "UserReport12" Then
                    ' Truth table: hidden fields shown and system fields shown gives no clearing.
                    ' Every other combination clears the tblADEnum rows. After clearing with
                    ' hidden fields shown, the system fields setting is turned on, so the next
                    ' refresh with the same settings will not clear again.
                    If ShowHiddenFieldsSetting Then
                        If Not (ShowSystemFieldsSetting) Then
                            bolForceCollect2 = True
                        Else
                            bolForceCollect2 = False
                        End If
                    Else
                        bolForceCollect2 = True
                    End If
                    If bolForceCollect2 Then
                        ' The rows live in the shared EVRENOEnum.ark file and are scoped by host
                        ' and LogSourceName, so enumerations cached for other classes or hosts are
                        ' kept.
                        ReportDatabaseUtilities.Zap("tblADEnum", GetEnumFilePath("EVRENOEnum.ark"), "[HostName] =" & ReportDatabaseUtilities.Quotes(_hostName) & "and [ClassName] = " & ReportDatabaseUtilities.Quotes(LogSourceName))
                        If ShowHiddenFieldsSetting Then
                            ShowSystemFieldsSetting = True
                        End If
                    End If
                End If
            Else
                'check report status ,if it done ,then just return ,if status is error ,and not forceRefresh
                'then return
                If (strCollectionStatus = "Done") Then
                    'Return if the report is Done
                    Exit Function
                ElseIf (strCollectionStatus = "Error") Then
                    'Exit if the report is in Error state
                    Exit Function
                End If
            End If
            'If Report is being re-collected after Error, Delete the error from tblError
            If strCollectionStatus <> "Done" Or blnRefreshData = True Then
                ' Old errors for this report are cleared in two places. In the shared enum file
                ' they are matched by host. In the report database they are matched by host, local
                ' computer name or domain. After this, only errors from the coming run remain.
                ReportDatabaseUtilities.Zap("tblError", GetEnumFilePath("EVRENOEnum.ark"), "[Src]=" & ReportDatabaseUtilities.Quotes(_hostName) & " and [ReportName] =" & ReportDatabaseUtilities.Quotes(strReportID))
                ReportDatabaseUtilities.Zap("tblError", GetEnumFilePath(strDatabaseName), "([Src]=" & ReportDatabaseUtilities.Quotes(_hostName) & " or [Src] = " & ReportDatabaseUtilities.Quotes(Environ("COMPUTERNAME")) & " or [Src] = " & ReportDatabaseUtilities.Quotes(_domainName) & ") and [ReportName] =" & ReportDatabaseUtilities.Quotes(strReportID))
                ' Every connection and path field must be copied onto the collector before
                ' CollectData, since the collector gets its target, credentials and file locations
                ' only from these properties.
                vConn = New MelteRio.User
                vConn.ErrorLogFile = GetEnumFilePath("EVRENOErrorLog.Log")
                vConn.HostName = _hostName
                vConn.TargetHostName = _targetHostName
                vConn.DomainName = _domainName
                vConn.ConnectAsUser = _connectAsUser
                vConn.ConnectAsPassword = _connectAsPassword
                vConn.AppPath = _appBasePath
                vConn.IsFromQuickReport = _isFromQuickReport
                vConn.QuickReportID = _quickReportId
                vConn.AppInstallFolderPath = _appInstallFolder
                ' The flag value depends only on whether Insight item objects were supplied: 127
                ' when none were passed and 84 otherwise. ProcessReportFlags receives it together
                ' with the item objects.
                If strReportID = InsightReportId Then
                    If IsNothing(varInsightReportItemObjects) Then
                        intClassFlags = 127
                    Else
                        intClassFlags = 84
                    End If
                    ProcessReportFlags(varInsightReportItemObjects, intClassFlags, _domainName, _hostName)
                    ' Primary reports for Insight are collected with hidden fields on and system
                    ' fields off. Afterwards both settings are set to False, not restored, so
                    ' after an Insight run they are False whatever they were before.
                    ShowHiddenFieldsSetting = True
                    ShowSystemFieldsSetting = False
                    ' The ByRef output tells the caller whether collecting the item objects'
                    ' primary reports produced data. The possibly updated item objects are then
                    ' handed to the collector.
                    blnIsAnyInsightItemPrimaryReportDataCollected = CollectPrimaryReports(varInsightReportItemObjects, _domainName, _hostName, lngWndHandle, blnRefreshData, IsScheduleMode)
                    vConn.PutInsightReportItemObjects(varInsightReportItemObjects)
                    ShowHiddenFieldsSetting = False
                    ShowSystemFieldsSetting = False
                End If
                ' Only the Member Of report passes the enum file path as the last argument. All
                ' other reports pass an empty string.
                If strReportID <> MemberOfReportId Then
                    vConn.CollectData(strReportID, iReportType, LogSourceName, GetEnumFilePath("EVRENOEnum.ark"), _
                                      GetEnumFilePath(strDatabaseName), arrTblName(0), _
                                      lngWndHandle, blnRefreshData, IsScheduleMode, "")
                Else
                    vConn.CollectData(strReportID, iReportType, LogSourceName, GetEnumFilePath("EVRENOEnum.ark"), _
                                      GetEnumFilePath(strDatabaseName), arrTblName(0), _
                                      lngWndHandle, blnRefreshData, IsScheduleMode, GetEnumFilePath("EVRENOEnum.ark"))
                End If
                ' The status is re-read after collection so the caller sees the state CollectData
                ' left in the database.
                strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, GetEnumFilePath(strDatabaseName), _domainName, _hostName)
                blnResult = True
            End If
' Both the normal path and the error handler arrive here, so the return value comes from
' blnResult. It is False after any runtime error, even one raised after CollectData ran.
LeaveFunction:
            Collect = blnResult
            vConn = Nothing
            If Not IsNothing(arrTblName) Then
                Erase arrTblName
            End If
            Exit Function
        End If
        Exit Function

' Errors are logged with number and description under LogSourceName and the "Collect" label.
' Control then resumes at LeaveFunction, so no exception reaches the caller.
ERR_Collect:
        ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, LogSourceName, "Collect")
        blnResult = False
        Resume LeaveFunction
    End Function

    ''' <summary>
    ''' The attribute keeps the JIT from inlining or optimizing this method. Its behaviour is
    ''' unchanged.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Public Function CheckDB(ByVal strDBName As String) As Boolean
        Dim oConn As Object
        Dim blnStatus As Boolean
        On Error GoTo ErrCheckDB

        ' The default True is the result when the file already exists. The creation branch
        ' overwrites it.
        CheckDB = True
        oConn = Nothing

        ' The read-only, hidden and system attributes are included so that a file carrying any of
        ' them still counts as existing. A non-empty name returned by Dir means the file exists,
        ' and the tables are not checked or recreated.
        If Len(Trim(Dir(strDBName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System))) Then
            Exit Function
        Else
            blnStatus = False
            CheckDB = False
            ' If the database file cannot be created, the function returns False and no table is
            ' attempted.
            If ReportDatabaseUtilities.CreateMDB(strDBName) = False Then
                Exit Function
            End If

            ' If the connection does not open, blnStatus stays False and the function reports
            ' failure even though the file now exists.
            If ReportDatabaseUtilities.OpenConnection(oConn, strDBName) Then
                ' Most report tables start with DomainName, HostName and TargetHostName. The Zap
                ' criteria in Collect rely on the DomainName and HostName columns to clear only
                ' the current domain and host.
                oConn.execute("Create table [tblUserGeneral] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Distinguished Name] Memo, [First Name] Text(64), [Initials] Text(6), [Last Name] Text(64), [Display Name] Text(255), [Alias Name] Text(64), [Description] Memo, [Employee ID] Text(32), [Employee Number] Memo, [Office] Text(128), [Telephone Number] Text(64), [Phone Numbers (Others)] Text(64), [E-mail] Text(255), [Web Page] Text(255), [Web Page Address (Others)] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                oConn.execute("Create table [tblUserAddress] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Display Name] Text(255), [Alias Name] Text(64), [Street] Memo, [PO Box] Text(40), [City] Text(128), [State/Province] Text(128), [Zip/Postal Code] Text(40), [Country/Region] Text(128))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                oConn.execute("Create table [tblUserAccount] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Display Name] Text(255), [Alias Name] Text(64), [User logon name] Text(255), [User logon name (pre-Windows 2000)] Text(20), [Logon Hours] Text(128), [Log On To] Text(128), [Account is locked out]  Text(6), [User must change password at next logon]  Text(6), [User cannot change password]  Text(6), [Password never expires]  Text(6), [Store password using reversible encryption]  Text(6), [Account is disabled]  Text(6), [Smart card is required for interactive logon]  Text(6), [Account is trusted for delegation]  Text(6), [Account is sensitive and cannot be delegated]  Text(6), [Use DES encryption types for this account]  Text(6), [Do not require Kerberos preauthentication]  Text(6), [Account expires] Text(6), [Account expiration date] Date)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                oConn.execute("Create table [tblUserProfile] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Display Name] Text(255), [Alias Name] Text(64), [Profile Path] Text(255),[Logon Script] Text(255),[Local Path] Text(255),[Connect to] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                oConn.execute("Create table [tblUserTelephones] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Display Name] Text(255), [Alias Name] Text(64), [Home] Text(64), [Home Phone (Others)] Text(64), [Pager] Text(64), [Pager Number (Others)] Text(64), [Mobile] Text(64), [Mobile Number (Others)] Text(64), [Fax] Text(64),[Fax Number (Others)] Text(64), [IP Phone] Text(64), [IP Phone Number (Others)] Text(64), [Notes] Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                oConn.execute("Create table [tblUserOrganization] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Display Name] Text(255), [Alias Name] Text(64), [Title] Text(255),[Department] Text(255),[Company] Text(255),[Manager] Text(255),[Direct Reports] Text(64))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                oConn.execute("Create table [tblUserMemberOf] ([DomainName] Text(25), [HostName] Text(255),  [TargetHostName] Text(255),[Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Member Of] Text(255), [Membership Group GUID] Text(255), [Membership Group SID] Text(255), [Membership Group FQDN] Text(255), [Primary group name] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                oConn.execute("Create table [tblUserObject] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Object class] Text(100), [Created] Date, [Modified] Date, [Original USN] Text(100), [Current USN] Text(100))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                oConn.execute("Create table [tblUserSecurity] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255),  [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Owner] Text(255), [Name] Text(255), [Type] Text(25), [Permissions] Text(255), [Inherited] Text(6), [Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                oConn.execute("Create table [tblUserAuditing] ([DomainName] Text(25), [HostName] Text(255),  [TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Owner] Text(255), [Name] Text(255), [Type] Text(25), [Permissions] Text(255), [Inherited] Text(6), [Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                oConn.execute("Create table [tblUserAdditionalAcctInfo] ([DomainName] Text(25), [HostName] Text(255),  [TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Last Logon] Date, [Last Logoff] Date, [Password last set date] Date, [Password expiration date] Date, [Last Bad Logon] Date)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                oConn.execute("Create table [tblUserInsight] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Report ID] Text(55), [Report Name] Text(100), [Property Name] Text(255), [Property ValueText] Text(255), [Property ValueDate] Date, [Property ValueNumeric] Integer)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                ' tblDCList and tblInsightParameters do not have the HostName column used by the
                ' per-host clears in Collect.
                oConn.execute("Create table [tblDCList] ([Domain Name] Text(25), [DC Name] Text(35), [DC Type] Text(5))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                oConn.execute("Create table [tblInsightParameters] ([DomainName] Text(25), [Report ID] Text(55), [Parameter Name] Text(25), [Parameter Type] Integer, [Parameter Value] Text(100))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                oConn.execute("Create table [tblUserDeletedObjects] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Created] Date, [Deleted] Date, [Last known parent] Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                oConn.execute("Create table [tblUserDialIn] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Remote Access Permission] Text(80), [Callback Option] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                oConn.execute("Create table [tblUserEffectivePSO] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Resultant PSO] Text(255), [PSO Precedence] Long, [PSO Description] Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                'Create table for storing User - Additional Attributes report
                oConn.execute("Create table [tblAdditionalAttributes] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Text(255), [Employee ID] Text(32), [Employee Number] Text(255), [Employee Type] Text(255), [Department Number] Text(255), [Division] Text(255), [Car License] Text(255), [House Identifier] Text(255), [Room Number] Text(255), [Assistant] Text(255), [Secretary] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                'Create schema collection table
                ReportDatabaseUtilities.CreateSchemaAttributeCollectionTable(oConn)
                'Create all default tables
                ReportDatabaseUtilities.CreateDefaultTables(oConn)
                ' Success is recorded only after every create statement and both helper calls have
                ' run. Any failure jumps to ErrCheckDB and leaves blnStatus False.
                blnStatus = True
            End If
LeaveFunc:
            ' The connection is closed on both the success path and the error path, since
            ' ErrCheckDB resumes here.
            If (Not oConn Is Nothing) Then
                ReportDatabaseUtilities.CloseConnection(oConn)
            End If
            CheckDB = blnStatus
        End If

        Exit Function
ErrCheckDB:
        ' An error during table creation makes CheckDB return False. Collect then treats the
        ' database as unavailable and returns False.
        blnStatus = False
        Resume LeaveFunc
    End Function
    ''' <summary>
    ''' Returns the full path: _appBasePath combined with the cached file name. The name is
    ''' generated at most once per instance.
    ''' </summary>
    Public Function GetDbName() As String
        Dim TmpStr As String
        TmpStr = ""
        ' A name cached by Collect through SetCachedValue is reused here, so both methods point at
        ' the same file. Whitespace alone counts as empty and triggers generation.
        If ReportDatabaseUtilities.ISEmpty(Trim(_cachedValue)) Then
            ' The name is derived from the host, report type and log source, and the result comes
            ' back through TmpStr.
            ReportDatabaseUtilities.GetReportDatabaseName(_hostName, ReportTypeSetting, LogSourceName, String.Empty, TmpStr)
            _cachedValue = TmpStr
        End If
        GetDbName = Path.Combine(_appBasePath, _cachedValue)
    End Function

    ''' <summary>
    ''' Returns True and sets the report ID for known built-in filters. For example, "AuditFailure"
    ''' gives "UserReport10" and True. Any other text, including a different spelling or case,
    ''' returns False with an empty report ID.
    ''' </summary>
    Public Function GetReportIDForBuiltinFilter(ByVal strFilterID As String, ByRef strReportIDForFilter As String) As Boolean
        GetReportIDForBuiltinFilter = True
        strReportIDForFilter = String.Empty
        Select Case strFilterID
            Case "SecurityFullControl"
                strReportIDForFilter = "UserReport9"
            Case "AuditSuccess", "AuditFailure"
                strReportIDForFilter = "UserReport10"
            ' The filter IDs must match these strings exactly, including "AccountNevexExpires" as
            ' written. Every one of these maps to the Account report.
            Case "ChangePWD", "CantChangePWD", "PWDNeverExpires", "DisabledAccounts", "LockedAccounts", "AccountNevexExpires"
                strReportIDForFilter = AccountReportId
            Case Else
                GetReportIDForBuiltinFilter = False
        End Select
    End Function

    End Class
