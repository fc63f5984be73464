Option Strict Off
Option Explicit On
Imports EVRENOManager60.Support.Common
Imports MelteRio
Imports EvreVik
Imports EvrenoReporting
Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms
Public Class BuiltinSecurityReports

    'local variable(s) to hold property value(s)
    Private Const m_AuditingBRSecurityReport1 As String = "BRSecurityReport1"
    ''' <summary>
    ''' Both report ID constants are matched twice: in GetQueryConditionBasedOnFromClause for
    ''' security reports, and in GroupBy, where either one adds an ordering by object name and
    ''' object type.
    ''' </summary>
    Private Const m_AuditingBRSecurityReport2 As String = "BRSecurityReport2"
    '-------------------------------
    Private Const m_ClassName As String = "BuiltinSecurityReports"
    '-------------------------------

    Private mstrAppPath As String
    ''' <summary>
    ''' The connection settings below are copied onto every collector object that Collect creates.
    ''' Host and domain names also restrict the tblStatus and tblPermissions queries, so they must
    ''' be set before Collect or Query is used.
    ''' </summary>
    Private mstrConnectAsUser As String
    Private mstrDomainName As String
    Private mstrConnectAsPassword As String
    Private mstrHostName As String
    ''' <summary>
    ''' Stays empty until the first Collect call, which stores the report header database name here.
    ''' Only its emptiness is ever tested, so later calls leave it unchanged.
    ''' </summary>
    Private mstrTargetFolderPath As String
    ''' <summary>
    ''' Starts at the enum's unknown value. The first Collect call sets it from its iReportType
    ''' argument, and later calls with a different type do not change it.
    ''' </summary>
    Private m_ReportType As ReportTypeEnum
    Private mbooUseCurrentUser As Boolean
    Private mbooOnlyNewUsers As Boolean
    Private mbooAutomaticRun As Boolean
    Private m_TargetHostName As String
    Private m_AppInstallFolderPath As String
    ''' <summary>
    ''' The selection object supplies the report ID, object type names, scan option, container
    ''' settings, field names and account filters. Collect, Query and GetAllFields dereference it,
    ''' so it must be assigned through BuiltinSecurityReportItemObject first.
    ''' </summary>
    Private moBuiltInSelInfo As BuiltinSecurityReportSelInfo

    Public Property AppInstallFolderPath() As String
        Get
            AppInstallFolderPath = m_AppInstallFolderPath
        End Get
        Set(ByVal Value As String)
            m_AppInstallFolderPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Adds a backslash only when the folder lacks one. For example, both "C:\App" and "C:\App\"
    ''' with "x.mdb" give "C:\App\x.mdb". An empty folder gives "\x.mdb", because Right of an empty
    ''' string is not "\".
    ''' </summary>
    Private Function GetFullPath(ByRef strName As String) As String
        Dim strTemp As String
        Dim strTempAppInstallFolderPath As String

        strTempAppInstallFolderPath = AppInstallFolderPath
        strTemp = strTempAppInstallFolderPath & IIf(Right(strTempAppInstallFolderPath, 1) <> "\", "\", "") & strName
        GetFullPath = strTemp
    End Function

    ''' <summary>
    ''' The report databases, the enumeration database and the error log are kept in the AppPath
    ''' folder, which AppPath stores in gstrAppPath; Common.CurrentPath would name the data folder.
    ''' </summary>
    Private Shared Function CurrentPath(ByVal strFileName As String) As String
        ' Every database and log file name in this class is resolved through this helper, so the
        ' names passed around (header, report and enumeration databases) are bare file names
        ' relative to that folder.
        CurrentPath = ReportDatabaseUtilities.CurrentPath(strFileName)
    End Function


    Public Property TargetHostName() As String
        Get
            TargetHostName = Me.m_TargetHostName
        End Get
        Set(ByVal Value As String)
            Me.m_TargetHostName = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter also writes the shared global. Other code reads that global, and per the note on
    ''' CurrentPath it decides where the databases live, so it should be set before Collect runs.
    ''' </summary>
    Public Property AppPath() As String
        Get
            AppPath = mstrAppPath
        End Get
        Set(ByVal Value As String)
            mstrAppPath = Value
            EvrenoConstants.gstrAppPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only, like the three properties after it. The values are read back only inside this
    ''' class, when filling collector objects and building SQL filters.
    ''' </summary>
    Public WriteOnly Property HostName() As String
        Set(ByVal Value As String)
            mstrHostName = Value
        End Set
    End Property

    Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal Value As String)
            mstrConnectAsPassword = Value
        End Set
    End Property

    Public WriteOnly Property DomainName() As String
        Set(ByVal Value As String)
            mstrDomainName = Value
        End Set
    End Property

    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal Value As String)
            mstrConnectAsUser = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the selection that drives both collection and query building. Nothing here copies it,
    ''' so changes the caller makes to the object later are seen by this class.
    ''' </summary>
    Public Property BuiltinSecurityReportItemObject() As BuiltinSecurityReportSelInfo
        Get
            BuiltinSecurityReportItemObject = moBuiltInSelInfo
        End Get
        Set(ByVal Value As BuiltinSecurityReportSelInfo)
            moBuiltInSelInfo = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when the collection block ran, including the case where it only logged a
    ''' different-domain message. An early exit after a declined or silent cancel check returns
    ''' False. An already "Done" status without blnRefreshData also returns False.
    ''' strCollectionStatus reports "Not collected", "Canceled" or "Done".
    ''' </summary>
    Public Function Collect(ByRef strCollectionStatus As String, ByVal strReportID As String, _
            ByVal iReportType As Short, ByVal strReportHdrDatabaseName As String, _
            ByVal lngWndHandle As Integer, ByVal blnRefreshData As Boolean, _
            ByVal IsScheduleMode As Boolean) As Boolean
        'This function collects security report on the desired selection(s)
        Dim objADObject As Object
        Dim strADEnumeration As String = String.Empty
        Dim strErrDescription As String
        Dim strCreateDBName As String = String.Empty
        Dim arrDBName() As String
        Dim varObjectType As Object
        Dim varContDn As Object
        Dim varIncludeSubContainers As Object
        Dim varADObjectFilter As Object
        Dim varContainerLevel As Object
        Dim iSelectedFieldNames As Object
        Dim varObjectScanOption As Short
        Dim iSelReportType As Short
        Dim blnActivateADEnum As Boolean
        Dim blnFieldListRefreshNeeded As Boolean
        Dim blnActivateReportHdrDB As Boolean
        Dim blnActivateReportDB As Boolean
        Dim blnHasCriticalErrorOccured As Boolean
        Dim blnCheckDataCollectionError As Boolean
        Dim blnBuiltInRetVal As Boolean
        Dim i As Short

        Try
            ' This stays the status when the header database is missing, or exists with an empty
            ' tblStatus.
            strCollectionStatus = "Not collected"
            ' Only the first call records the header database name. Later calls keep it even if a
            ' different name is passed.
            If ISEmpty(mstrTargetFolderPath) = True Then
                SetReportFolderPath(strReportHdrDatabaseName)
            End If

            ' The report type is fixed once per instance, on the first call.
            If m_ReportType = ReportTypeEnum.ReportTypeUnknown Then
                ReportType = iReportType
            End If

            blnFieldListRefreshNeeded = False
            blnBuiltInRetVal = False
            blnHasCriticalErrorOccured = False
            Collect = False

            ' Dir$ is given the hidden, system, read-only and archive attributes so that files
            ' carrying them still count as present. A status row with "C" for this domain and host
            ' means the last run was canceled; any other rows mean it finished.
            If Len(Dir$(CurrentPath(strReportHdrDatabaseName), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Archive)) <> 0 Then
                If GetRecordCount("[tblStatus]", CurrentPath(strReportHdrDatabaseName), "") <> 0 Then
                    'Make a check whether the user canceled the collection in earlier attempt.
                    If HasData("SELECT [ReportStatus] FROM tblStatus WHERE [DomainName] = " & Quotes(mstrDomainName) & " AND [HostName] = " & Quotes(mstrHostName) & " AND [ReportStatus] = " & Quotes("C"), CurrentPath(strReportHdrDatabaseName)) Then
                        strCollectionStatus = "Canceled"
                    Else
                        strCollectionStatus = "Done"
                    End If
                End If
            End If

            ' Without a refresh, a canceled earlier run is handled in one of two ways. With a
            ' window handle, the user is asked; "Yes" forces the same file deletion as a refresh.
            ' With no handle, the function returns False quietly.
            If blnRefreshData = False Then
                If strCollectionStatus = "Canceled" Then

                    If lngWndHandle <> 0 Then
                        Dim response As DialogResult
                        response = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        If response = DialogResult.No Then
                            Exit Function
                        Else
                            blnFieldListRefreshNeeded = True
                        End If
                    Else
                        Exit Function
                    End If

                End If
            End If

            ' Through the default property this is always a one-element array holding
            ' "[tblPermissions]", whatever the report ID.
            arrDBName = Me.GetTableName(strReportID)
            varObjectType = Me.moBuiltInSelInfo.ADObjectName
            ' Despite its name, iSelectedFieldNames receives one report database file name per
            ' object type. Entries after a failed name lookup stay Nothing.
            Call GetReportDatabaseNameList(Me.moBuiltInSelInfo.ReportID, varObjectType, iSelectedFieldNames)
            ' Deleting the per-type report databases, the header database and the enumeration
            ' database makes the block below recreate them all empty. It also removes the old "C"
            ' status row, so the cancel check starts fresh.
            If ((blnRefreshData = True) Or (blnFieldListRefreshNeeded = True)) Then
                If Not IsNothing(iSelectedFieldNames) Then
                    For i = 0 To UBound(iSelectedFieldNames)
                        If ISEmpty(Trim(iSelectedFieldNames(i))) = False Then
                            DeleteFile(CurrentPath(CStr(iSelectedFieldNames(i))))
                        End If
                    Next
                End If
                'Delete the report header database
                Call DeleteFile(CurrentPath(strReportHdrDatabaseName))
                'Delete the ADEnum.ark database
                Call DeleteFile(CurrentPath("EVRENOEnum.ark"))
            End If

            ' Example: with status "Done" and no refresh, the whole block is skipped. The function
            ' then returns False with "Done" left in strCollectionStatus.
            If ((strCollectionStatus <> "Done") Or (blnRefreshData = True)) Then
                iSelReportType = Me.moBuiltInSelInfo.ReportType
                varObjectScanOption = Me.moBuiltInSelInfo.DomainScanOption
                ' Container DN, level and sub-container flag are read only for scan option 1.
                ' Otherwise they stay Nothing and are passed on as Nothing.
                If varObjectScanOption = 1 Then
                    varContDn = Me.moBuiltInSelInfo.ContainerDN
                    varContainerLevel = Me.moBuiltInSelInfo.ContainerLevel
                    varIncludeSubContainers = Me.moBuiltInSelInfo.IncludeSubContainers
                End If
                'Create ADEnum and Reporting Database - To be used for mailing status after this function is completed
                blnActivateReportHdrDB = False
                blnActivateADEnum = False
                ' A scan option of -1 is treated as the report belonging to another domain.
                ' Nothing is collected and only a log entry is written.
                If varObjectScanOption <> -1 Then
                    ' Each selected object type is collected in turn into its own report database.
                    ' All types share one header database and one enumeration database.
                    For i = 0 To UBound(varObjectType)
                        If ISEmpty(Trim(varObjectType(i))) = False Then
                            strADEnumeration = CStr(varObjectType(i))

                            ' Names match case-insensitively. An unrecognised or blank name leaves
                            ' objADObject Nothing, so that type is skipped. Once a group policy or
                            ' WMI filter type sets the data-collection error flag, it stays set
                            ' for all later types in the loop.
                            Select Case LCase(strADEnumeration)
                                Case LCase("Domain")
                                    objADObject = New MelteRio.Domain
                                Case LCase("OrganizationalUnit")
                                    objADObject = New MelteRio.OrganizationalUnit
                                Case LCase("ComputerAccount")
                                    objADObject = New MelteRio.ComputerAccount
                                Case LCase("Site")
                                    objADObject = New MelteRio.Site
                                Case LCase("User")
                                    objADObject = New MelteRio.User
                                Case LCase("Group")
                                    objADObject = New MelteRio.Group
                                Case LCase("Contact")
                                    objADObject = New MelteRio.Contact
                                Case LCase("GroupPolicyObject")
                                    blnCheckDataCollectionError = True
                                    objADObject = New MelteRio.GroupPolicyObject
                                Case LCase("WMIFilter")
                                    blnCheckDataCollectionError = True
                                    objADObject = New MelteRio.WMIFilter
                                Case LCase("PasswordSettingsObject")
                                    objADObject = New MelteRio.PasswordSettingsObject
                                Case LCase("ForeignSecurityPrincipal")
                                    objADObject = New MelteRio.ForeignSecurityPrincipal
                            End Select
                        End If

                        ' Collection for this type goes ahead only when a collector was created
                        ' for it.
                        If Not objADObject Is Nothing Then
                            ' Fills varADObjectFilter from the matching filter class. Its return
                            ' value is ignored, so a missing filter still lets collection continue
                            ' with whatever the variable holds.
                            Call CreateFieldList(strADEnumeration, strReportID, varADObjectFilter)
                            ' The header database is checked only until it is ready once. If
                            ' missing, CheckDB creates it with its tables.
                            If blnActivateReportHdrDB = False Then
                                If Len(Dir$(CurrentPath(strReportHdrDatabaseName), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Archive)) = 0 Then
                                    blnActivateReportHdrDB = CheckDB(CurrentPath(strReportHdrDatabaseName))
                                Else
                                    blnActivateReportHdrDB = True
                                End If

                            End If

                            ' The enumeration database follows the same once-per-call pattern,
                            ' through CreateADEnumerationDatabase.
                            If blnActivateADEnum = False Then
                                If Len(Dir$(CurrentPath("EVRENOEnum.ark"), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Archive)) = 0 Then
                                    blnActivateADEnum = CreateADEnumerationDatabase()
                                Else
                                    blnActivateADEnum = True
                                End If
                            End If

                            'Check whether report database with that name already exists in the folder
                            blnActivateReportDB = False

                            ' The flag is reset before this lookup for each type. A failed name
                            ' lookup, or a failed creation, therefore skips collection for this
                            ' type alone.
                            If GetReportDatabaseName(mstrHostName, ReportTypeEnum.ReportTypeObjectBasedBuiltinReport, CStr(varObjectType(i)), Me.moBuiltInSelInfo.ReportID, strCreateDBName) Then
                                If Len(Dir$(CurrentPath(strCreateDBName), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Archive)) = 0 Then
                                    'Create report database
                                    blnActivateReportDB = CreateADObjectReportDatabase(CurrentPath(strCreateDBName))
                                Else
                                    'Activate report database
                                    blnActivateReportDB = True
                                End If
                            End If

                            ' When any of the three databases is unavailable, the collector is
                            ' simply dropped and the loop moves on.
                            If blnActivateReportHdrDB = True And blnActivateADEnum = True And blnActivateReportDB = True Then
                                'the domain name,host name,targethostname,connectasuser,connectaspassword and AppPath and errorlog file
                                'properties need setting every time a new object is created
                                objADObject.HostName = mstrHostName
                                objADObject.TargetHostName = m_TargetHostName
                                objADObject.DomainName = mstrDomainName
                                objADObject.ConnectAsUser = mstrConnectAsUser
                                objADObject.ConnectAsPassword = mstrConnectAsPassword
                                objADObject.AppPath = mstrAppPath
                                ' The error log goes into the same folder as the databases,
                                ' through CurrentPath.
                                objADObject.ErrorLogFile = CurrentPath("EVRENOErrorLog.Log")
                                ' The call is late-bound, since objADObject is typed Object under
                                ' Option Strict Off. It gets the enumeration database, this type's
                                ' report database, the "[tblPermissions]" table name and the
                                ' header database, all as full paths, along with the scan
                                ' settings.
                                Call objADObject.CollectPermissionsReportData(Me.moBuiltInSelInfo.ReportID, _
                                          iReportType, iSelReportType, varADObjectFilter, _
                                          CurrentPath("EVRENOEnum.ark"), _
                                          CurrentPath(strCreateDBName), _
                                          arrDBName(0), _
                                          CurrentPath(strReportHdrDatabaseName), _
                                          varObjectScanOption, varContDn, varContainerLevel, _
                                          varIncludeSubContainers, lngWndHandle, blnRefreshData, IsScheduleMode)

                                ' After each type, tblError in the enumeration database is checked
                                ' for three listed error numbers. For group policy and WMI filter
                                ' runs, the header database's tblError is also checked for four
                                ' numbers. A hit ends the loop, and the remaining types are not
                                ' collected.
                                blnHasCriticalErrorOccured = HasCriticalErrorOccurred(strReportID)
                                If blnCheckDataCollectionError And Not blnHasCriticalErrorOccured Then
                                    blnHasCriticalErrorOccured = HasCriticalDataCollectionErrorOccurred(strReportHdrDatabaseName, strReportID)
                                End If

                                If blnHasCriticalErrorOccured = True Then
                                    Exit For
                                End If
                            End If
                            ' Releasing the collector here lets the Nothing test at the next
                            ' iteration skip a type whose name matched no case.
                            objADObject = Nothing
                        End If
                    Next i

                    ' The status is recomputed with the same rule as at the start, so a cancel
                    ' recorded during this run is reported as "Canceled".
                    If GetRecordCount("[tblStatus]", CurrentPath(strReportHdrDatabaseName), "") <> 0 Then
                        'Make a check whether the user canceled the collection in earlier attempt.
                        If HasData("SELECT [ReportStatus] FROM tblStatus WHERE [DomainName] = " & Quotes(mstrDomainName) & " AND [HostName] = " & Quotes(mstrHostName) & " AND [ReportStatus] = " & Quotes("C"), CurrentPath(strReportHdrDatabaseName)) Then
                            strCollectionStatus = "Canceled"
                        Else
                            strCollectionStatus = "Done"
                        End If
                    End If
                Else
                    strErrDescription = "The permissions report " & Quotes(strReportID) & _
                            " cannot be generated for " & Quotes(Me.mstrDomainName) & " domain because it is associated with a different domain."
                    WriteToLog(-1, strErrDescription, m_ClassName, "Collect")
                End If
                blnBuiltInRetVal = True
            End If
        Catch ex As Exception
            ' Any exception gives False. strCollectionStatus keeps whatever value it held when the
            ' exception occurred.
            blnBuiltInRetVal = False
        Finally
            ' The result is assigned here so that every path, including Exit Function, returns
            ' blnBuiltInRetVal.
            Collect = blnBuiltInRetVal
            objADObject = Nothing

            If Not IsNothing(varObjectType) Then
                varObjectType = Nothing
            End If

            If Not IsNothing(iSelectedFieldNames) Then
                iSelectedFieldNames = Nothing
            End If

            If Not IsNothing(varContDn) Then
                varContDn = Nothing
            End If

            If Not IsNothing(varContainerLevel) Then
                varContainerLevel = Nothing
            End If

            If Not IsNothing(varIncludeSubContainers) Then
                varIncludeSubContainers = Nothing
            End If

            If Not IsNothing(arrDBName) Then
                arrDBName = Nothing
            End If

            If Not IsNothing(varADObjectFilter) Then
                ' The filter variable is cleared only when it holds an array. A scalar filter
                ' value is left as it is.
                If IsArray(varADObjectFilter) = True Then
                    varADObjectFilter = Nothing
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' Only the emptiness of the stored value is used, as a marker that Collect has run before.
    ''' </summary>
    Private Sub SetReportFolderPath(ByRef strReportHdrDatabaseName As String)
        mstrTargetFolderPath = strReportHdrDatabaseName
    End Sub

    Private Property ReportType() As ReportTypeEnum
        Get
            ReportType = m_ReportType
        End Get
        Set(ByVal vdata As ReportTypeEnum)
            m_ReportType = vdata
        End Set
    End Property


    ''' <summary>
    ''' As the default property, obj(id) returns this single-table array. The report ID argument is
    ''' ignored.
    ''' </summary>
    Default Public ReadOnly Property GetTableName(ByVal strReportID As String) As String()
        Get
            Dim arrSQLStatements(0) As String

            arrSQLStatements(0) = "[tblPermissions]"
            Return CType(VB6.CopyArray(arrSQLStatements), String())
        End Get
    End Property

    ''' <summary>
    ''' Resizes the output to match the type list, then fills it in order. It stops at the first
    ''' type whose name cannot be built and returns False. When varObjectType is Nothing, it returns
    ''' True and leaves the output untouched. Runtime errors are logged and give False.
    ''' </summary>
    Private Function GetReportDatabaseNameList(ByVal strReportID As String, ByRef varObjectType As Object, _
            ByRef varReportDBNameInfo As Object) As Boolean
        'This function generate the special list of report database names
        'based on object types
        Dim i As Short
        Dim strName As String
        Dim strObjectType As String

        On Error GoTo ErrGetDatabaseNameList
        GetReportDatabaseNameList = True

        If Not IsNothing(varObjectType) Then
            ReDim varReportDBNameInfo(UBound(varObjectType))
            For i = 0 To UBound(varObjectType)
                strObjectType = CStr(varObjectType(i))
                strName = String.Empty
                varReportDBNameInfo(i) = Nothing
                If GetReportDatabaseName(mstrHostName, ReportTypeEnum.ReportTypeObjectBasedBuiltinReport, strObjectType, strReportID, strName) = True Then
                    varReportDBNameInfo(i) = strName
                Else
                    GetReportDatabaseNameList = False
                    Exit For
                End If
            Next i
        End If
ExitGetDatabaseNameList:
        Exit Function

ErrGetDatabaseNameList:
        WriteToLog(Err.Number, Err.Description, m_ClassName, "GetReportDatabaseNameList")
        GetReportDatabaseNameList = False
        Resume ExitGetDatabaseNameList
    End Function

    ''' <summary>
    ''' Returns True when a filter class exists for the type and its result is either not an array
    ''' or a non-Nothing array. An unknown type returns False and leaves varADObjectFilter
    ''' unchanged. Errors are logged under the name "GetFilterClassName".
    ''' </summary>
    Private Function CreateFieldList(ByVal strADEnumeration As String, ByVal strReportID As String, _
            ByRef varADObjectFilter As Object) As Boolean
        'This function prepares the complex field name list for filtering and field selection
        'from existing created fields and lookup fields information

        On Error GoTo CreateFieldListErr

        Dim objFltrCrtObj As Object
        Call GetFilterClassObject(strADEnumeration, objFltrCrtObj)
        If Not objFltrCrtObj Is Nothing Then
            varADObjectFilter = objFltrCrtObj.GetPermissionsReportFilterClassName(strReportID)
            If IsArray(varADObjectFilter) Then
                If Not IsNothing(varADObjectFilter) Then CreateFieldList = True
            Else
                CreateFieldList = True
            End If
        End If

        objFltrCrtObj = Nothing
        Exit Function

CreateFieldListErr:
        WriteToLog(Err.Number, Err.Description, m_ClassName, "GetFilterClassName")
        CreateFieldList = False
    End Function

    ''' <summary>
    ''' The accepted names mirror the collector selection in Collect, so each collectable type also
    ''' gets a filter class. Blank or unrecognised names return Nothing. Group is the only class
    ''' built with an argument, False.
    ''' </summary>
    Private Sub GetFilterClassObject(ByVal strADEnumeration As String, ByRef objFilterClassObject As Object)
        'This function is used to set the filter criteria object value based object type
        'Added filter for special internal name "Group"

        objFilterClassObject = Nothing
        If ISEmpty(strADEnumeration) = False Then
            Select Case LCase(strADEnumeration)

                Case LCase("Domain")
                    objFilterClassObject = New EVRENOManager60.Domain

                Case LCase("OrganizationalUnit")
                    objFilterClassObject = New EVRENOManager60.OrganizationalUnit

                Case LCase("ComputerAccount")
                    objFilterClassObject = New EVRENOManager60.ComputerAccount

                Case LCase("Site")
                    objFilterClassObject = New EVRENOManager60.Site

                Case LCase("User")
                    objFilterClassObject = New EVRENOManager60.User

                Case LCase("Group")
                    objFilterClassObject = New EVRENOManager60.Group(False)

                Case LCase("Contact")
                    objFilterClassObject = New EVRENOManager60.Contact

                Case LCase("GroupPolicyObject")
                    objFilterClassObject = New EVRENOManager60.GroupPolicyObject

                Case LCase("WMIFilter")
                    objFilterClassObject = New EVRENOManager60.WMIFilter

                Case LCase("PasswordSettingsObject")
                    objFilterClassObject = New EVRENOManager60.PasswordSettingsObject

                Case LCase("ForeignSecurityPrincipal")
                    objFilterClassObject = New EVRENOManager60.ForeignSecurityPrincipal

            End Select
        End If
    End Sub

    'If the chosen database doesn't exist then the function creates it
    'with the correct table structure
    Public Function CheckDB(ByVal strDBName As String) As Boolean
        Dim DbAccess As Object
        Dim bRetval As Boolean

        Try
            CheckDB = True
            bRetval = True
            ' An existing file returns True without being opened. Only a missing file is created
            ' and given its tables.
            If Len(Trim$(Dir$(strDBName, FileAttribute.Hidden + FileAttribute.ReadOnly + FileAttribute.System))) = 0 Then
                'Can't find DB1, try create it
                bRetval = False
                CheckDB = False

                ' Exit Function inside Try still runs Finally, which sets the result from bRetval,
                ' which is False at this point.
                If CreateMDB(strDBName) = False Then
                    Exit Function
                End If

                'open the database and create an initial table
                If OpenConnection(DbAccess, strDBName) = True Then
                    ' The header database gets tblReportInfo first, then the shared default tables
                    ' through CreateDefaultTables.
                    DbAccess.execute("Create table [tblReportInfo] ([Domain Name] Text(25), [Host Name] Text(255), [Report Name] Text(100), [Report Database Path Name] Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

                    Call CreateDefaultTables(DbAccess)
                    bRetval = True
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, m_ClassName, "CheckDB")
            bRetval = False
        Finally
            ' The connection is closed on every path, including after a failed statement, because
            ' DbAccess is set only by a successful open.
            If Not DbAccess Is Nothing Then
                Call CloseConnection(DbAccess)
            End If

            CheckDB = bRetval
        End Try
    End Function

    Public Function CreateADObjectReportDatabase(ByVal strDBName As String) As Boolean
        'This function creates report based on the object(s)
        Dim DbAccess As Object
        Dim bRetval As Boolean

        Try
            CreateADObjectReportDatabase = True
            bRetval = True

            ' The same create-if-missing pattern as CheckDB, except that exceptions here are not
            ' logged.
            If Len(Trim$(Dir$(strDBName, FileAttribute.Hidden + FileAttribute.ReadOnly + FileAttribute.System))) = 0 Then
                'Can't find DB1, try create it
                bRetval = False
                CreateADObjectReportDatabase = False

                If CreateMDB(strDBName) = False Then
                    Exit Function
                End If

                'open the database and create an initial table
                If OpenConnection(DbAccess, strDBName) = True Then
                    ' The column names must match those used in Query's filters, such as
                    ' [DomainName], [HostName], [Permissions], [Type], [Inherited], [Name] and
                    ' [Object Name]. Renaming one breaks the report queries.
                    DbAccess.execute("Create table [tblPermissions] ([DomainName] Text(25), " & _
                                                                   "[HostName] Text(255), " & _
                                                                   "[TargetHostName] Text(255)," & _
                                                                   "[Object Name] Text(255), " & _
                                                                   "[Object GUID] Text(255), " & _
                                                                   "[Object SID] Text(255), " & _
                                                                   "[Fully qualified domain name of object] Text(255), " & _
                                                                   "[Object Type] Text(155), " & _
                                                                   "[Owner] Text(255), " & _
                                                                   "[Name] Text(255), " & _
                                                                   "[Type] Text(25), " & _
                                                                   "[Permissions] Text(255), " & _
                                                                   "[Inherited] Text(6), " & _
                                                                   "[Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

                    Call CreateDefaultTables(DbAccess)
                    bRetval = True
                End If
            End If
        Catch ex As Exception
            bRetval = False
        Finally
            If Not DbAccess Is Nothing Then
                Call CloseConnection(DbAccess)
            End If

            CreateADObjectReportDatabase = bRetval
        End Try
    End Function

    ''' <summary>
    ''' strDatabasePathName is a bare file name resolved through CurrentPath; Collect passes the
    ''' header database name. An empty report ID returns False without a query. The check looks for
    ''' a tblError row for this report with any of four listed error numbers.
    ''' </summary>
    Public Function HasCriticalDataCollectionErrorOccurred(ByRef strDatabasePathName As String, ByRef strPrimaryReportID As String) As Boolean
        Dim bHasCriticalError As Boolean    'holder for private property value
        Dim strSQLErr As String
        bHasCriticalError = False
        If ISEmpty(strPrimaryReportID) = False Then
            strSQLErr = "SELECT [ReportName] FROM [tblError] WHERE [ReportName] = " & Quotes(strPrimaryReportID) & _
                        " AND ( [ErrorNumber] = -2147016646 OR [ErrorNumber] = -2147016689 OR [ErrorNumber] = -2147016672 OR [ErrorNumber] = 429)"
            bHasCriticalError = HasData(strSQLErr, CurrentPath(strDatabasePathName))
        End If
        HasCriticalDataCollectionErrorOccurred = bHasCriticalError
    End Function

    Private Function CreateADEnumerationDatabase() As Boolean
        'This function creates master ADEnum database
        Dim oEvrenoObject As ADObjectInfoBase
        Dim bRetval As Boolean

        Try
            ' CheckDB is given the key "ADEnum", with both folder properties pointed at the same
            ' database folder, CurrentPath of an empty name.
            oEvrenoObject = New ADObjectInfoBase

            ''The AppInstallFolderPath property is used to find the path of the ARKADENUM.ark
            oEvrenoObject.AppInstallFolderPath = CurrentPath(String.Empty)
            oEvrenoObject.AppPath = CurrentPath(String.Empty)
            ' The result of the base object's CheckDB becomes this function's result. Exceptions
            ' are logged and give False.
            bRetval = oEvrenoObject.CheckDB("ADEnum")
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, m_ClassName, "CreateADEnumerationDatabase")
            bRetval = False
        Finally
            oEvrenoObject = Nothing
            CreateADEnumerationDatabase = bRetval
        End Try
    End Function

    ''' <summary>
    ''' Unlike the data-collection check, this reads tblError in the enumeration database and
    ''' matches only three listed error numbers. An empty report ID returns False.
    ''' </summary>
    Public Function HasCriticalErrorOccurred(ByRef strPrimaryReportID As String) As Boolean
        Dim bHasCriticalError As Boolean    'holder for private property value
        Dim strSQLErr As String
        bHasCriticalError = False
        If ISEmpty(strPrimaryReportID) = False Then
            strSQLErr = "SELECT [ReportName] FROM [tblError] WHERE [ReportName] = " & Quotes(strPrimaryReportID) & _
                        " AND ( [ErrorNumber] = -2147016646 OR [ErrorNumber] = -2147016689 OR [ErrorNumber] = -2147016672)"
            bHasCriticalError = HasData(strSQLErr, CurrentPath("EVRENOEnum.ark"))
        End If
        HasCriticalErrorOccurred = bHasCriticalError
    End Function

    'Prepares the updated report related SQL statement for moving data to reporting database from ADEnum database
    Public ReadOnly Property Query(ByVal strReportID As String) As String
        Get
            ' The query is put together as SELECT, the field list, the FROM and WHERE clause, an
            ' optional account filter in parentheses, and the ordering clause.
            Dim varFieldSortInfo As Object
            Dim strAccountListFilterExp As String, strFields As String, strGroupBy As String, strQuery As String
            Dim strDataFilterCon As String
            Dim strSortBy As String
            Dim varAccountListInfo As Object
            Dim varAccountListFilterInfo As Object = Nothing

            strFields = ""
            strDataFilterCon = ""
            strGroupBy = ""
            strSortBy = ""
            varAccountListInfo = Nothing
            strAccountListFilterExp = String.Empty

            Try
                ' The query is still built in Finally, even when account filter preparation
                ' throws, provided the field list and data condition were obtained.
                Query = String.Empty
                strFields = Me.Fields(strReportID)
                strDataFilterCon = Me.DataFilterCondition(strReportID)
                strGroupBy = Me.GroupBy(strReportID)
                varAccountListInfo = Me.moBuiltInSelInfo.AccountName
                Call PrepareAccountListFilterCondition(varAccountListInfo, strAccountListFilterExp)
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, m_ClassName, "Query")
            Finally
                ' The data condition is never empty, so in practice the query is returned only
                ' when at least one field is selected. Otherwise the result is an empty string.
                If ISEmpty(strFields) = False And ISEmpty(strDataFilterCon) = False Then
                    strQuery = "SELECT " & strFields & strDataFilterCon
                    If Not IsNothing(varFieldSortInfo) Then strQuery = strQuery & " AND " & strSortBy
                    ' The parentheses keep the ORs joining account filters from mixing with the
                    ' ANDs on domain, host and report condition.
                    If ISEmpty(Trim(strAccountListFilterExp)) = False Then strQuery = strQuery & " AND (" & strAccountListFilterExp & ")"
                    ' GroupBy actually returns an ORDER BY clause, or an empty string, so it must
                    ' come last.
                    strQuery = strQuery & strGroupBy
                    Query = strQuery
                End If

                If IsNothing(varAccountListFilterInfo) = False Then
                    varAccountListFilterInfo = Nothing
                End If

                If IsNothing(varFieldSortInfo) = False Then
                    varFieldSortInfo = Nothing
                End If

                If IsNothing(varAccountListInfo) = False Then
                    varAccountListInfo = Nothing
                End If

            End Try
        End Get
    End Property

    'Builds the selected field list of the report query
    Public ReadOnly Property Fields(ByVal strReportID As String) As String
        Get
            ' Each field name is wrapped in brackets and joined with commas. For example, "Owner"
            ' and "Name" become "[Owner],[Name]". A Nothing list gives an empty string. On error,
            ' the text built so far is returned.
            On Error GoTo ErrFields
            Dim varSelFieldList As Object, strSelFieldList As String
            Dim i As Short, iFieldCount As Short
            strSelFieldList = ""
            varSelFieldList = GetAllFields(strReportID)
            strSelFieldList = String.Empty
            If Not IsNothing(varSelFieldList) Then
                iFieldCount = UBound(varSelFieldList)
                For i = 0 To iFieldCount
                    strSelFieldList = strSelFieldList & "[" & varSelFieldList(i) & "]"
                    If (i < iFieldCount) Then
                        strSelFieldList = strSelFieldList & ","
                    End If
                Next i
            End If
ExitFields:
            Fields = strSelFieldList
            Exit Property

ErrFields:
            WriteToLog(Err.Number, Err.Description, m_ClassName, "Fields")
            Resume ExitFields
        End Get
    End Property

    'The routine returns the selected field names of the report
    Public ReadOnly Property GetAllFields(ByVal strReportID As String) As Object
        Get
            ' Returns the selection's field name array. If reading it throws, for example when no
            ' selection is assigned, the error is logged and Nothing is returned.
            Dim varFieldList As Object

            Try
                varFieldList = Nothing
                varFieldList = Me.moBuiltInSelInfo.FieldName
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, m_ClassName, "GetAllFields")
            Finally
                GetAllFields = varFieldList
            End Try
        End Get
    End Property

    Private ReadOnly Property DataFilterCondition(ByVal strReportID As String) As String
        Get
            ' Always filters on the instance's domain and host. A report-specific condition is
            ' appended after one space when there is one.
            Dim strQuery As String
            Dim arrADEnum As String = "[tblPermissions]"
            Dim queryCondStr As String = GetQueryConditionBasedOnFromClause(strReportID)

            If (Not (ISEmpty(queryCondStr))) Then
                strQuery = (" From " & arrADEnum & " where [DomainName] = " & Quotes(mstrDomainName) & " and [HostName] = " & Quotes(mstrHostName) & (Space(1)) & queryCondStr)
            Else
                strQuery = (" From " & arrADEnum & " where [DomainName] = " & Quotes(mstrDomainName) & " and [HostName] = " & Quotes(mstrHostName))
            End If

            Return strQuery
        End Get
    End Property

    ''' <summary>
    ''' Returns an extra AND clause chosen by report ID within the selection's report type.
    ''' Unmatched IDs, or other report types, return an empty string, so every permission row for
    ''' the domain and host is selected.
    ''' </summary>
    Private Function GetQueryConditionBasedOnFromClause(ByVal strReportID As String) As String
        Dim queryConditionStr As String = String.Empty
        'Handling query conditions for Security answer files
        If (Me.moBuiltInSelInfo.ReportType = ReportTypeEnum.ReportTypeSecurityBuiltin) Then

            ' Security reports filter on full control, explicit deny entries, inherited entries
            ' and explicit entries, in that order of IDs.
            Select Case strReportID
                Case m_AuditingBRSecurityReport1 'Objects with full control access
                    queryConditionStr = (" AND [Permissions] = " & "'Full Control'")
                Case m_AuditingBRSecurityReport2 'Objects with explicit deny permissions
                    queryConditionStr = (" AND [Type] = " & "'Deny'")
                Case "BRSecurityReport3"
                    queryConditionStr = (" AND [Inherited] = " & "'Yes'")
                Case "BRSecurityReport4"
                    queryConditionStr = (" AND [Inherited] = " & "'No'")
            End Select

            'Handling query conditions for Auditing answer File
        ElseIf (Me.moBuiltInSelInfo.ReportType = ReportTypeEnum.ReportTypeAuditingBuiltin) Then
            ' The auditing reports repeat that pattern, with 'Fail' taking the place of 'Deny'.
            Select Case strReportID
                Case "BRAuditingReport1"
                    queryConditionStr = (" AND [Permissions] = " & "'Full Control'")
                Case "BRAuditingReport2"
                    queryConditionStr = (" AND [Type] = " & "'Fail'")
                Case "BRAuditingReport3"
                    queryConditionStr = (" AND [Inherited] = " & "'Yes'")
                Case "BRAuditingReport4"
                    queryConditionStr = (" AND [Inherited] = " & "'No'")
            End Select
        End If

        Return queryConditionStr
    End Function

    ''' <summary>
    ''' The object-based ordering applies to the two named security report IDs, whatever the report
    ''' type. Every other ID returns an empty string.
    ''' </summary>
    Private ReadOnly Property GroupBy(ByVal strReportID As String) As String
        Get
            Dim strDataFilterCon As String
            strDataFilterCon = String.Empty
            'Used for ordering the objects of the reports with object based view
            Select Case strReportID
                Case m_AuditingBRSecurityReport1, m_AuditingBRSecurityReport2
                    strDataFilterCon = " ORDER BY [OBJECT NAME], [Object Type]"
            End Select
            Return strDataFilterCon
        End Get
    End Property

    ''' <summary>
    ''' Each entry is split at its first apostrophe. The trimmed text before it is the operator, and
    ''' the text after it, minus the last character, is the value. Example: "starts with 'adm'" has
    ''' the apostrophe at 13, giving the operator "starts with" and Mid from 14 for 17-14=3
    ''' characters, "adm". Entries without an apostrophe are ignored. Valid entries are joined with
    ''' OR.
    ''' </summary>
    Private Function PrepareAccountListFilterCondition(ByRef varAccountListFilterInfo As Object, ByRef strAccountListFilterExp As String) As Boolean
        Dim intDelStartPos As Short
        Dim strFilterAttribute As String
        Dim i As Short
        Dim strFilterValue As String
        Dim strFilterExpression As String
        Dim blnRetVal As Boolean

        Try
            strAccountListFilterExp = String.Empty
            If Not IsNothing(varAccountListFilterInfo) Then
                For i = 0 To UBound(varAccountListFilterInfo)
                    If Not IsNothing(varAccountListFilterInfo(i)) Then
                        intDelStartPos = 0
                        intDelStartPos = InStr(1, varAccountListFilterInfo(i), "'")
                        If intDelStartPos <> 0 Then
                            strFilterAttribute = Trim$(Mid$(varAccountListFilterInfo(i), 1, intDelStartPos - 1))
                            strFilterValue = Trim$(Mid$(varAccountListFilterInfo(i), intDelStartPos + 1, Len(varAccountListFilterInfo(i)) - (intDelStartPos + 1)))
                            strFilterExpression = ReportFilterExpression("[Name]", strFilterAttribute, strFilterValue)

                            If ISEmpty(strFilterExpression) = False Then
                                If ISEmpty(strAccountListFilterExp) = False Then
                                    strAccountListFilterExp = strAccountListFilterExp & (Space(1)) & "OR " & strFilterExpression
                                Else
                                    strAccountListFilterExp = strFilterExpression
                                End If
                            End If
                        End If
                    End If
                Next i
            End If

        Catch ex As Exception
            ' When an exception occurs, the account filter is cleared, so Query leaves it out
            ' entirely rather than using a partial list.
            WriteToLog(Err.Number, Err.Description, m_ClassName, "PrepareAccountListFilterCondition")
            blnRetVal = False
            strAccountListFilterExp = String.Empty
        Finally
            PrepareAccountListFilterCondition = blnRetVal
        End Try
    End Function

    ''' <summary>
    ''' A blank value yields an empty string, so the caller drops that entry. The six worded
    ''' operators map to like or not like with % wildcards placed around the value. Any other
    ''' operator is inserted verbatim: "=" with "x" gives "[Name] =" directly followed by the quoted
    ''' "x", with no space between them.
    ''' </summary>
    Private Function ReportFilterExpression(ByVal StrField As String, ByVal strFilterAttribute As String, _
                                    ByVal strFilterValue As String) As String
        Dim strFilterExpression As String
        Dim strFinalFilterValue As String

        strFilterExpression = String.Empty

        If Len(Trim(strFilterValue)) = 0 Then Return strFilterExpression

        Select Case strFilterAttribute
            Case "starts with"
                ' For example, the value "adm" becomes "adm%", matching names that begin with it.
                strFinalFilterValue = strFilterValue & "%"
                strFilterExpression = StrField & " like " & Quotes(strFinalFilterValue)

            Case "does not start with"
                strFinalFilterValue = strFilterValue & "%"
                strFilterExpression = StrField & " not like " & Quotes(strFinalFilterValue)

            Case "ends with"
                strFilterExpression = StrField & " like " & Quotes("%" & strFilterValue)

            Case "does not end with"
                strFilterExpression = StrField & " not like " & Quotes("%" & strFilterValue)

            Case "contains"
                ' Both contains forms put wildcards on both sides, so the value can match anywhere
                ' in [Name].
                strFilterExpression = StrField & " like " & Quotes("%" & strFilterValue & "%")

            Case "does not contain"
                strFilterExpression = StrField & " not like " & Quotes("%" & strFilterValue & "%")

            Case Else
                strFilterExpression = StrField & (Space(1)) & strFilterAttribute & Quotes(strFilterValue)
        End Select

PrepareFilconExit:
        ReportFilterExpression = strFilterExpression
        Exit Function

PrepareFilconErr:
        WriteToLog(Err.Number, Err.Description, m_ClassName, "PrepareFiltercon")
        strFilterExpression = String.Empty
        Resume PrepareFilconExit
    End Function

End Class
