' Collects WMI filter report data from a directory domain and writes it into database tables,
' driven by a progress dialog controller. A caller sets credentials and hosts through the
' properties, then calls CollectData or CollectPermissionsReportData, which store the request in
' member fields and show the controller's dialog with this object attached as its data collector.
' PrepareReport then uses those fields. It first makes sure the enumeration table tblADEnum holds
' WMI filter rows for the scan host and class, then dispatches to one collector per report. Each
' collector walks those rows, binds to each filter and writes rows into the report table. The
' security and auditing collectors turn each ACE into named permission entries through
' ProcessACEsForWMIFilters. A cancel event from the controller sets a stop flag that every
' collector loop checks, and that flag decides the final status written for the report.
Imports System.Windows.Forms
Imports ActiveDirectory
Imports ActiveDirectory.AdHelper
Imports ActiveDirectory.AdsConstants

Namespace MelteRio
''' <summary>
''' Exposed to COM under a fixed ProgID. Every request overwrites the same member fields, so two
''' requests on one instance share and replace that state rather than keeping separate copies.
''' </summary>
<System.Runtime.InteropServices.ProgId("WMIFilter_NET.WMIFilter")> Public Class WMIFilter
    ''' <summary>
    ''' Passed to every WriteToLog, SetErrorInfo and EnumerateWMIFilterObjects error record as the
    ''' source class, so log entries from this class can be told apart from other collectors.
    ''' </summary>
    Private Const STR_CLASS_NAME As String = "WMIFilter"
    ''' <summary>
    ''' Error source label given to GetErrorMessage, which turns a raw error number into the message
    ''' stored with the report, and to GetGpmDomainObject when the domain is bound.
    ''' </summary>
    Private Const STR_WMI_FILTER_ERR_SRC As String = "WMI Filter"
    Private Const STR_GPMC_REQUIRED_FOR_WMIFILTER As String = "WMI Filter creation failed." & _
                                                        "WMI Filter reports require GPMC to be installed in the local computer where EVRENO is running."

#Region "Member declarations"
    ''' <summary>
    ''' Report IDs compared with m_strReportName. PrepareReport picks both the enumeration path and
    ''' the collector from them, and GetReportName maps each one to its display title.
    ''' </summary>
    Private Const strWMIFilterReport1 As String = "WMIFilterReport1"        'WMI filters-general
    Private Const strWMIFilterReport2 As String = "WMIFilterReport2"        'WMI filters-queries
    Private Const strWMIFilterReport3 As String = "WMIFilterReport3"        'WMI filters-Security
    Private Const strWMIFilterReport4 As String = "WMIFilterReport4"        'WMI filters-Auditing
    ''' <summary>
    ''' Report 5 is the only normal report that skips tblADEnum preparation in PrepareReport; its
    ''' collector hands the whole job to a COM helper.
    ''' </summary>
    Private Const strWMIFilterReport5 As String = "WMIFilterReport5"        'WMI Filters-Deleted objects

    Private m_strAppPath As String                      'Application path

    ''' <summary>
    ''' User and domain are combined into m_strConnectAsUsr only when both are non-blank. Whether
    ''' m_strUserName is Nothing also decides whether PrepareReport opens a session to the host
    ''' before the security and auditing collectors run.
    ''' </summary>
    Private m_strUserName As String
    Private m_strDomainName As String
    ''' <summary>
    ''' Passed unchanged to every LDAP bind, host session and COM helper call in this class.
    ''' </summary>
    Private m_strPassword As String
    ''' <summary>
    ''' Filled by GetDnsDomainName in PrepareReport and then used to get the GPM domain object. It
    ''' stays unset on the security, auditing, deleted-objects and permissions paths, which never
    ''' run that step.
    ''' </summary>
    Private m_strDomainDNSName As String
    ''' <summary>
    ''' Host written to the HostName column of report rows and to error records, and the host used
    ''' for EstablishSession and RemoveSession. It is separate from m_strScanSource, which is the
    ''' host actually queried and the HostName key in tblADEnum.
    ''' </summary>
    Private m_strHostName As String
    ''' <summary>
    ''' Log file name handed to the COM helper objects created by ProgID in this class.
    ''' </summary>
    Private m_strErrorLogFile As String
    ''' <summary>
    ''' Database that SetErrorInfo, SetReportCollectionStatus and SavePermissionsReportHeaderInfo
    ''' write to. CollectData points it at the report database, while CollectPermissionsReportData
    ''' points it at a separately named database.
    ''' </summary>
    Private m_strErrorFile As String
    Private m_varADsObj As Object
    ''' <summary>
    ''' Directory class name used as the ClassName key in tblADEnum. Together with the scan host, it
    ''' scopes every count, query and insert on that table.
    ''' </summary>
    Private m_strClassName As String
    ''' <summary>
    ''' Database that holds tblADEnum, the table of enumerated filter rows that every collector
    ''' loops over.
    ''' </summary>
    Private m_strADEnumDB As String
    Private m_strReportDB As String
    Private m_lngWndHandle As Int32
    Private m_strConnectAsUsr As String
    ''' <summary>
    ''' Set by cancel() when the controller raises its cancel event. Every collector loop tests it
    ''' before each row, and PrepareReport reads it to choose the final status.
    ''' </summary>
    Private m_bBoolCollStop As Boolean
    ''' <summary>
    ''' Becomes True only when PrepareReport finishes without the stop flag set. Both entry methods
    ''' reset it to False.
    ''' </summary>
    Private m_bBoolCollComplete As Boolean
    ''' <summary>
    ''' GPM domain object from GetGpmDomainObject. The General and Queries collectors call
    ''' GetWMIFilter on it, and PrepareReport releases it at the end, so it lives for one request
    ''' only.
    ''' </summary>
    Private m_objADs As Object
    Private m_iScanOption As Short
    ''' <summary>
    ''' The value 4 selects the permissions-report path throughout this class. Any other value is
    ''' treated as a normal WMI filter report.
    ''' </summary>
    Private m_iReportType As Short
    ''' <summary>
    ''' Read only when m_iReportType is 4. The value 1 collects DACL entries, 2 collects SACL
    ''' entries, and any other value collects nothing.
    ''' </summary>
    Private m_iPermissionsReportType As Short
    Private m_varContainerDNList As Object
    Private m_varIncludeChildContainers As Object
    Private m_varContainerEnumLevel As Object
    Private m_strReportName As String
    ''' <summary>
    ''' Declared WithEvents, so the cancel handler is attached to whatever controller the field
    ''' holds. This applies whether the controller came from ProcessingDialogObject or was created
    ''' by one of the Collect methods.
    ''' </summary>
    Private WithEvents objProcessingDlg As ReportProgressController
    ''' <summary>
    ''' Host queried over LDAP and stored in the HostName column of tblADEnum. It is set through
    ''' TargetHostName, not HostName.
    ''' </summary>
    Private m_strScanSource As String
    ''' <summary>
    ''' Table the collectors open with an always-false WHERE, which gives an empty updatable
    ''' recordset used only for inserts.
    ''' </summary>
    Private m_strReportTableName As String
    ''' <summary>
    ''' Quick report mode changes only the enumeration step in PrepareReport. The ID may carry a
    ''' custom query ID after a hyphen.
    ''' </summary>
    Private m_bIsFromQuickReport As Boolean
    Private m_strQuickReportID As String
    ''' <summary>
    ''' Handed to GetCustomQueryDetailsFromDB when a custom quick report is loaded.
    ''' </summary>
    Private m_strAppInstallFolderPath As String
#End Region

#Region "Properties"
    ''' <summary>
    ''' Read by PrepareReport only on the GPM search path. The security, auditing and
    ''' deleted-objects reports never consult it.
    ''' </summary>
    Public Property IsFromQuickReport() As Boolean
        Get
            IsFromQuickReport = m_bIsFromQuickReport
        End Get
        Set(ByVal Value As Boolean)
            m_bIsFromQuickReport = Value
        End Set
    End Property

    ''' <summary>
    ''' GetWMIFilterInfoQuick may overwrite this value with the part before a hyphen. Reading it
    ''' back after a collection can therefore return the shortened ID.
    ''' </summary>
    Public Property QuickReportID() As String
        Get
            QuickReportID = m_strQuickReportID
        End Get
        Set(ByVal Value As String)
            m_strQuickReportID = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets m_strScanSource, the host that is queried. The host recorded in report rows is set
    ''' separately through HostName.
    ''' </summary>
    Public WriteOnly Property TargetHostName() As String
        Set(ByVal Value As String)
            m_strScanSource = Value
        End Set
    End Property

    ''' <summary>
    ''' The value is assigned to the typed WithEvents field. CollectData reuses a controller set
    ''' here, while CollectPermissionsReportData always replaces it.
    ''' </summary>
    Public WriteOnly Property ProcessingDialogObject() As Object
        Set(ByVal Value As Object)
            objProcessingDlg = Value
        End Set
    End Property

    Public Property AppInstallFolderPath() As String 'Set by Report Builder
        Get
            AppInstallFolderPath = m_strAppInstallFolderPath
        End Get
        Set(ByVal Value As String)
            m_strAppInstallFolderPath = Value
        End Set
    End Property

    Public Property AppPath() As String
        Get
            AppPath = m_strAppPath
        End Get
        Set(ByVal Value As String)
            m_strAppPath = Value
            ' Also updates the shared global gstrAppPath, so any code reading that global sees the
            ' last value set by any instance.
            gstrAppPath = Value
        End Set
    End Property

    Public WriteOnly Property ErrorLogFile() As String
        Set(ByVal Value As String)
            m_strErrorLogFile = Value
        End Set
    End Property

    Public WriteOnly Property HostName() As String
        Set(ByVal Value As String)
            m_strHostName = Value
        End Set
    End Property

    Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal Value As String)
            m_strPassword = Value
        End Set
    End Property

    Public WriteOnly Property DomainName() As String
        Set(ByVal Value As String)
            m_strDomainName = Value
        End Set
    End Property

    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal Value As String)
            m_strUserName = Value
        End Set
    End Property
#End Region

#Region "Public methods"
    'Collects complete data for the specified report
    Public Sub CollectData(ByRef strReportID As String, ByRef iReportType As Int16, _
                        ByRef varClassName As Object, ByRef strADEnumerationDBName As String, _
                        ByRef strReportDBName As String, ByRef strReportTableName As String, _
                        ByRef lngWndHandle As Int32, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean)

        ' With Resume Next in effect, a failing statement is skipped and the following statements
        ' still run, including showing the dialog.
        On Error Resume Next
        Dim objDialog As Object

        ' The class-name argument is kept twice: as given, and converted to a string for use as
        ' the tblADEnum key.
        m_varADsObj = varClassName
        m_strClassName = varClassName
        m_strReportName = strReportID
        m_strADEnumDB = strADEnumerationDBName
        m_strReportDB = strReportDBName
        m_lngWndHandle = lngWndHandle
        m_bBoolCollStop = False
        m_bBoolCollComplete = False
        ' Normal reports record errors and status in the report database itself.
        m_strErrorFile = m_strReportDB
        m_iReportType = iReportType
        m_strReportTableName = strReportTableName


        If (Len(Trim(m_strUserName)) = 0) = False And (Len(Trim(m_strDomainName)) = 0) = False Then
            If Not m_strUserName.Contains("\") Then
                m_strConnectAsUsr = m_strDomainName + "\" + m_strUserName
            Else
                m_strConnectAsUsr = m_strUserName
            End If
        End If

        ' A controller assigned earlier through ProcessingDialogObject is reused; otherwise a new
        ' one is created. A fresh ProgressDialog is attached in both cases.
        If objProcessingDlg Is Nothing Then objProcessingDlg = New ReportProgressController
        objProcessingDlg.ProgressDialog = New ProgressDialog
        ' The controller receives this instance as its data collector. PrepareReport dereferences
        ' objProcessingDlg, so it depends on the field having been set here first.
        objProcessingDlg.DataCollectorObject = Me

        objProcessingDlg.ShowCancelButton(True)
        ' The cancel button is shown but disabled. PrepareReport keeps it disabled during
        ' preparation, and each collector enables it only when its row loop is about to start.
        objProcessingDlg.CancelButtonEnabled = False
        ' IsScheduleMode is passed straight to the controller's ShowDialog.
        objProcessingDlg.ShowDialog(IsScheduleMode)

Exit_Sub:
        objDialog = Nothing
        Exit Sub
Err_Handler:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "DataCOM CollecData - Error")
        Resume Exit_Sub
    End Sub

    ''' <summary>
    ''' Entry point for permissions reports. It does the same setup as CollectData, but also stores
    ''' the permissions sub-type, scan option and container settings, takes a separate error
    ''' database, and always builds a new controller.
    ''' </summary>
    Public Sub CollectPermissionsReportData(ByVal strReportID As String, ByVal iReportType As Short, ByVal iPermissionsReportType As Short, _
                        ByRef varClassName As Object, ByVal strADEnumerationDBName As String, ByVal strReportDBName As String, ByVal strReportTableName As String, _
                        ByVal strReportErrorStatusInfoDbName As Object, _
                        ByVal iScanOption As Int16, ByVal varContainerDNList As Object, ByVal varIncludeChildContainers As Object, _
                        ByVal varContainerEnumLevel As Object, _
                        ByVal lngWndHandle As Int32, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean)

        On Error Resume Next

        m_varADsObj = varClassName
        m_strClassName = varClassName
        m_strReportName = strReportID
        m_strADEnumDB = strADEnumerationDBName
        m_strReportDB = strReportDBName
        m_lngWndHandle = lngWndHandle
        m_bBoolCollStop = False
        m_bBoolCollComplete = False
        ' Errors and status for permissions reports go to this separately named database rather
        ' than to the report database.
        m_strErrorFile = strReportErrorStatusInfoDbName
        m_iScanOption = iScanOption
        m_iReportType = iReportType
        m_iPermissionsReportType = iPermissionsReportType
        m_strReportTableName = strReportTableName

        ' QualifiedUserName builds the connect-as name from the two parts. The same computation is
        ' repeated below with the same inputs, so it yields the same value.
        If (Len(Trim(m_strUserName)) = 0) = False And (Len(Trim(m_strDomainName)) = 0) = False Then
            m_strConnectAsUsr = DirectoryUtilities.QualifiedUserName(m_strDomainName, m_strUserName)
        End If

        m_varContainerDNList = varContainerDNList
        m_varIncludeChildContainers = varIncludeChildContainers
        m_varContainerEnumLevel = varContainerEnumLevel

        If (Len(Trim(m_strUserName)) = 0) = False And (Len(Trim(m_strDomainName)) = 0) = False Then
            m_strConnectAsUsr = DirectoryUtilities.QualifiedUserName(m_strDomainName, m_strUserName)
        End If


        ' Unlike CollectData, this replaces any controller set earlier through
        ' ProcessingDialogObject.
        objProcessingDlg = New ReportProgressController
        objProcessingDlg.ProgressDialog = New ProgressDialog
        objProcessingDlg.DataCollectorObject = Me

        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.CancelButtonEnabled = False
        objProcessingDlg.ShowDialog(IsScheduleMode)

Exit_Sub:
        Exit Sub
Err_Handler:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "DataCOM CollecData - Error")
        Resume Exit_Sub
    End Sub

    ''' <summary>
    ''' Runs one collection. It prepares the enumeration rows, dispatches to the collector for the
    ''' report or permissions sub-type, then closes the dialog and records status. It needs
    ''' objProcessingDlg, m_strReportName and the database fields set by one of the Collect methods.
    ''' </summary>
    Public Sub PrepareReport()
        Dim blnIsOK As Boolean
        Dim varSearchCriteria As Object
        Dim varExceptions As Object = Nothing
        Dim lngRecordcount As Integer
        Dim varCursorChange As Object
        Dim strReportName As String
        Dim blnEstablishSession As Boolean
        Dim blnConnection As Boolean
        Dim strReportStatus As String

        ' Cancel stays disabled while enumeration runs. Collectors enable it again when their loop
        ' starts, so cancel is offered only while rows are processed.
        objProcessingDlg.EnableCancelButton(False)
        objProcessingDlg.SetReportDescription("Preparing to collect report...")
        strReportName = GetReportName(m_strReportName)

        ' Normal reports take one of two paths. Security, auditing and deleted objects avoid the
        ' GPM bind; every other report ID binds a GPM domain object, because its collector later
        ' calls GetWMIFilter on m_objADs.
        If m_iReportType <> 4 Then      'Not Permissions Report

            Try
                If m_strReportName = strWMIFilterReport3 _
                    Or m_strReportName = strWMIFilterReport4 Or m_strReportName = strWMIFilterReport5 Then

                    ' Security and auditing read filters directly from enumerator-ID 1 rows over
                    ' LDAP, so only that enumeration is needed. The deleted-objects collector does
                    ' its own enumeration, so the session flag is simply set.
                    If m_strReportName <> strWMIFilterReport5 Then
                        blnEstablishSession = GetWMIFilterListNoSrchCriteria()
                    Else
                        blnEstablishSession = True
                    End If

                Else


                    objProcessingDlg.SetReportItemDescription("Connecting to domain...")
                    ' Resolves the DNS name of the scan host's domain into m_strDomainDNSName.
                    ' Failures come back in varExceptions as a two-element array holding the error
                    ' number and the message.
                    blnEstablishSession = GetDnsDomainName(m_strScanSource, m_strConnectAsUsr, m_strPassword, m_strDomainDNSName, varExceptions)
                    If blnEstablishSession Then
                        ' Binds the GPM domain object into m_objADs. The same object later serves
                        ' both the WMI filter search and GetWMIFilter.
                        blnEstablishSession = GetGpmDomainObject(m_strDomainDNSName, m_strScanSource, 0, STR_WMI_FILTER_ERR_SRC, m_objADs, varExceptions)
                        If blnEstablishSession Then

                            ' The search-and-store step runs only when tblADEnum holds no rows at
                            ' all for this host and class, whatever their enumerator ID. Rows left
                            ' from an earlier run make it skip the step.
                            lngRecordcount = GetRecordCount("tblADEnum", m_strADEnumDB, "[HostName] = " & Quotes(m_strScanSource) & " AND [ClassName] = " & Quotes(m_strClassName))
                            If lngRecordcount = 0 Then
                                Cursor.Current = Cursors.Default
                                objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")
                                'Setup search criteria for WMI filters
                                blnIsOK = PrepareSearchCriteria(m_strReportName, varSearchCriteria, varExceptions, vbNullString, vbNullString, vbNullString)
                                If blnIsOK Then
                                    ' Searches WMI filters through the GPM domain. The resulting
                                    ' COM collection is returned in varCursorChange.
                                    blnEstablishSession = EnumerateWMIFilterObjects(m_strDomainDNSName, m_strScanSource, m_strClassName, m_objADs, varSearchCriteria, varCursorChange, varExceptions, GpoSearchObjectType.SearchObjectTypeWMIFilters)
                                    ' An exception is recorded in the error database under the
                                    ' 'WMI Filter list' label even when the search itself returned
                                    ' True.
                                    If Not IsNothing(varExceptions) Then
                                        SetErrorInfo(m_strErrorFile, m_strHostName, m_strScanSource, m_strReportName, "WMI Filter list", _
                                                varExceptions(0), varExceptions(1), STR_CLASS_NAME, GetReportName(m_strReportName))
                                    End If
                                    If blnEstablishSession Then

                                        ' Stores each found filter as an enumerator-ID 2 row.
                                        ' GetWMIFilterPathFromDatabase can later match those rows
                                        ' by display name to recover the GPM path.
                                        StoreWmiFilterListInDatabase(m_strScanSource, m_strClassName, m_strADEnumDB, varCursorChange)
                                        varCursorChange = Nothing

                                        If m_bIsFromQuickReport Then
                                            ' Quick report QUReport003 needs no further
                                            ' enumeration, so the flag is set directly. Other
                                            ' quick reports go through GetWMIFilterInfoQuick,
                                            ' which can run a stored custom query.
                                            If m_strQuickReportID <> "QUReport003" Then
                                                'Initiate data collection
                                                blnEstablishSession = GetWMIFilterInfoQuick()
                                            Else
                                                blnEstablishSession = True
                                            End If
                                        Else
                                            ' Non-quick reports make sure enumerator-ID 1 rows
                                            ' exist, because those are the rows the report
                                            ' collectors loop over.
                                            blnEstablishSession = GetWMIFilterListNoSrchCriteria()
                                        End If
                                    ElseIf Not IsNothing(varExceptions) Then
                                        ' A failed search is only logged here. blnEstablishSession
                                        ' is False, so no collector runs, although status is still
                                        ' written below.
                                        WriteToLog(varExceptions(0), varExceptions(1), STR_CLASS_NAME, "PrepareReport")
                                        varExceptions = Nothing
                                    End If
                                End If
                            Else
                                ' Reached when tblADEnum already has rows. Enumeration is skipped
                                ' and blnEstablishSession stays True from the domain bind, so the
                                ' collector runs over the existing rows. An exception still held
                                ' is recorded under the 'Bind to domain' label.
                                If Not IsNothing(varExceptions) Then
                                    SetErrorInfo(m_strErrorFile, m_strHostName, m_strScanSource, m_strReportName, "Bind to domain: " & m_strDomainDNSName, _
                                            varExceptions(0), varExceptions(1), STR_CLASS_NAME, GetReportName(m_strReportName))
                                End If
                            End If
                        ElseIf Not IsNothing(varExceptions) Then
                            ' The domain bind failed. The error is recorded with the DNS-name
                            ' label and no collector runs.
                            SetErrorInfo(m_strErrorFile, m_strHostName, m_strScanSource, m_strReportName, "Domain DNS name", _
                                    varExceptions(0), varExceptions(1), STR_CLASS_NAME, GetReportName(m_strReportName))
                        End If
                    End If
                End If
            Catch ex As Exception
                ' An exception anywhere in preparation is logged, and blnEstablishSession keeps
                ' whatever value it had when the exception was thrown. Collection can therefore
                ' still run if an earlier step had set the flag to True.
                WriteToLog(Err.Number, _
                            ex.Message, STR_CLASS_NAME, "PrepareReport-GPO list")
            End Try

        ElseIf m_iReportType = 4 Then   'Permissions Report
            ' Permissions reports need only enumerator-ID 1 rows. No GPM domain is bound on this
            ' path, so m_objADs stays unset.
            blnEstablishSession = GetWMIFilterListNoSrchCriteria()
        End If

        ' Collectors run only when preparation succeeded. Either way, the dialog is closed and a
        ' status is written below.
        If blnEstablishSession Then
            Cursor.Current = Cursors.Default
            If m_iReportType <> 4 Then
                Select Case m_strReportName
                    Case strWMIFilterReport1        ' "WMIFilterReport1"
                        'Collect WMI filter properties and save data to db
                        Call GetWMIFilterGeneralProperties(m_strADEnumDB, m_strReportDB, m_strConnectAsUsr)

                    Case strWMIFilterReport2        ' "WMIFilterReport2"
                        'Get WMI filter properties and queries and save data to db
                        GetWMIFilterQueries(m_strADEnumDB, m_strReportDB, m_strConnectAsUsr)

                    Case strWMIFilterReport3
                        ' A session to m_strHostName is opened whenever the user name is not
                        ' Nothing, even if it is an empty string. It is removed afterwards only if
                        ' it was actually opened.
                        If Not IsNothing(m_strUserName) Then
                            blnConnection = EstablishSession(m_strHostName, Trim(DirectoryUtilities.QualifiedUserName(m_strDomainName, m_strUserName)), Trim(m_strPassword))
                        End If
                        ' Writes DACL-derived permission rows for every enumerated filter.
                        GetWMIFilterSecurity(m_strADEnumDB, m_strReportDB, m_strConnectAsUsr)
                        If Not IsNothing(m_strUserName) Then
                            If blnConnection Then RemoveSession(m_strHostName)
                        End If

                    Case strWMIFilterReport4
                        If Not IsNothing(m_strUserName) Then
                            blnConnection = EstablishSession(m_strHostName, Trim(DirectoryUtilities.QualifiedUserName(m_strDomainName, m_strUserName)), Trim(m_strPassword))
                        End If
                        ' Writes SACL-derived audit rows through the auditing collector.
                        GetWMIFilterAuditing(m_strADEnumDB, m_strReportDB, m_strConnectAsUsr)
                        If Not IsNothing(m_strUserName) Then
                            If blnConnection Then RemoveSession(m_strHostName)
                        End If

                    Case strWMIFilterReport5
                        ' Delegates the whole report to the COM helper, which writes into the
                        ' report database itself.
                        Call GetWMIFilterDeletedObjects(m_strReportDB, m_strConnectAsUsr)

                End Select
            Else
                Select Case m_iPermissionsReportType
                    ' Sub-type 1 writes DACL rows through the same collector as the Security
                    ' report, with the column choices used for report type 4.
                    Case 1      'GPOs with WMI filters
                        If Not IsNothing(m_strUserName) Then
                            blnConnection = EstablishSession(m_strHostName, Trim(DirectoryUtilities.QualifiedUserName(m_strDomainName, m_strUserName)), Trim(m_strPassword))
                        End If
                        GetWMIFilterSecurity(m_strADEnumDB, m_strReportDB, m_strConnectAsUsr)
                        If Not IsNothing(m_strUserName) Then
                            If blnConnection Then RemoveSession(m_strHostName)
                        End If

                    ' Sub-type 2 writes SACL rows through the auditing collector.
                    Case 2      'WMI filters
                        If Not IsNothing(m_strUserName) Then
                            blnConnection = EstablishSession(m_strHostName, Trim(DirectoryUtilities.QualifiedUserName(m_strDomainName, m_strUserName)), Trim(m_strPassword))
                        End If
                        GetWMIFilterAuditing(m_strADEnumDB, m_strReportDB, m_strConnectAsUsr)
                        If Not IsNothing(m_strUserName) Then
                            If blnConnection Then RemoveSession(m_strHostName)
                        End If
                End Select
            End If
        End If

        'Release collection and object variable
        varSearchCriteria = Nothing
        If Not IsNothing(varExceptions) Then varExceptions = Nothing
        varCursorChange = Nothing
        ' Drops the GPM domain object, so the next request has to bind again.
        m_objADs = Nothing
        ' The dialog closes before status is written, whether or not any collector ran.
        objProcessingDlg.CloseDialog()

        ' If cancel fired during a loop, the stop flag is True, completion stays False and the
        ' status is C. Otherwise completion becomes True and the status is D. A failed preparation
        ' without a cancel therefore still gives D.
        If Not m_bBoolCollStop Then m_bBoolCollComplete = True

        strReportStatus = "D"
        If Not m_bBoolCollComplete Then strReportStatus = "C"

        ' Writes the status to the error database, keyed by domain, scan host and report ID,
        ' together with the display title computed at the start.
        SetReportCollectionStatus(m_strDomainName, m_strScanSource, m_strReportName, strReportName, m_strErrorFile, strReportStatus)

        If m_iReportType = 4 Then 'Permissions report
            ' Header information is saved only for permissions reports, and only after the status
            ' has been written.
            SavePermissionsReportHeaderInfo(m_strErrorFile, m_strDomainName, m_strScanSource, m_strReportName, m_strReportDB)
        End If
        ' The default cursor is restored for the caller.
        Cursor.Current = Cursors.Default

    End Sub

#End Region

#Region "Private functions"
    ''' <summary>
    ''' Makes sure tblADEnum holds enumerator-ID 1 rows for the scan host and class, running the COM
    ''' enumerator once if none exist. It returns True when such rows exist afterwards and False
    ''' otherwise.
    ''' </summary>
    Private Function GetWMIFilterListNoSrchCriteria() As Boolean
        On Error GoTo Err_Handler
        Dim blnRetVal As Boolean
        Dim lngHiddenTextBoxHwnd As Integer
        Dim lngtotalobjects As Integer
        Dim objADInfo As Object

        blnRetVal = True
        ' The handle of the dialog's hidden text box is passed on to the COM enumerator.
        lngHiddenTextBoxHwnd = objProcessingDlg.GetHiddenTextBoxHWND()

        'Find WMI filter path from database and bind to WMI filter object
        lngtotalobjects = GetRecordCount("tblADEnum", m_strADEnumDB, "[HostName] = " & Quotes(m_strScanSource) _
                            & " AND [ClassName] = " & Quotes(m_strClassName) _
                            & " AND [Enumerator ID] = " & 1)

        If lngtotalobjects = 0 Then
            objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")

            ' Created by ProgID at run time. The enumeration starts from the scan host's RootDSE
            ' with the connect-as credentials and writes its rows straight into m_strADEnumDB.
            objADInfo = CreateObject("EVRENO60Support.ADInfo")

            objADInfo.ErrorLogFileName = m_strErrorLogFile

            objADInfo.EnumObjects(m_strScanSource, m_strConnectAsUsr, m_strPassword, m_strADEnumDB, m_strReportName, m_strClassName, "LDAP://" & m_strScanSource & "/RootDSE", lngHiddenTextBoxHwnd)
            objADInfo = Nothing
        End If

        ' Counts again after the COM enumeration. For example, 0 rows before and 12 after returns
        ' True, while 0 after takes the early exit and returns the default False.
        If lngtotalobjects = 0 Then
            'Find WMI filter path from database and bind to WMI filter object
            lngtotalobjects = GetRecordCount("tblADEnum", m_strADEnumDB, "[HostName] = " & Quotes(m_strScanSource) _
                                & " AND [ClassName] = " & Quotes(m_strClassName) _
                                & " AND [Enumerator ID] = " & 1)
            If lngtotalobjects = 0 Then
                blnRetVal = False
                Exit Function
            End If
        End If

        ' The item text is cleared only on the success path; the early exit leaves the enumeration
        ' message showing.
        objProcessingDlg.SetReportItemDescription(String.Empty)
        GetWMIFilterListNoSrchCriteria = blnRetVal
        objADInfo = Nothing

        Exit Function
' On any error the function returns False, because its return value is assigned only on the normal
' path.
Err_Handler:
        blnRetVal = False
    End Function

    ''' <summary>
    ''' Enumeration for quick reports. For a custom query, each configured container is searched
    ''' with that query and the results are added to tblADEnum. It returns True only if tblADEnum
    ''' then holds any row for the scan host and class. Other quick report IDs do no enumeration and
    ''' depend on rows already present.
    ''' </summary>
    Private Function GetWMIFilterInfoQuick() As Boolean
        Dim strFilter As String
        Dim lngRecordcount As Long
        Dim strTemp As String
        Dim strSearchScope As String
        Dim strQuery As String
        Dim strCustomQueryID As String
        Dim strQuickReportParts() As String
        Dim intIndex As Integer
        Dim strContainers() As String = Nothing
        Dim strIncludeSubContainers() As String = Nothing

        Try
            strFilter = ""
            strTemp = String.Empty
            strQuery = String.Empty
            strSearchScope = String.Empty
            strCustomQueryID = String.Empty
            objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")
            ' For example, QCustom-7 leaves QCustom in the field and 7 as the custom query ID.
            ' Only the first two parts after splitting are used.
            If m_strQuickReportID.Contains("-") Then
                strQuickReportParts = m_strQuickReportID.Split(New Char() {"-"c})
                m_strQuickReportID = strQuickReportParts(0)
                strCustomQueryID = strQuickReportParts(1)
            End If

            If m_strQuickReportID = "QCustom" Then
                GetCustomQueryDetailsFromDB(strCustomQueryID, m_strReportName, strQuery, strContainers, strIncludeSubContainers, m_strAppInstallFolderPath)
                strFilter = strQuery
                If Not strContainers Is Nothing Then
                    For intIndex = 0 To strContainers.Length - 1
                        ' CBool of each stored flag chooses the scope: True gives 1 and False
                        ' gives 2, which is then cast to SearchScope. The flag array must be at
                        ' least as long as the container array.
                        If CBool(strIncludeSubContainers(intIndex)) Then
                            strSearchScope = CStr(1)
                        Else
                            strSearchScope = CStr(2)
                        End If
                        ' Each container is searched through m_strHostName using the plain user
                        ' name rather than the qualified one. Results go into m_strADEnumDB,
                        ' tagged with the quick report ID.
                        EnumerateDirectoryStructure(strContainers(intIndex), m_strHostName, m_strDomainName, m_strUserName, m_strPassword, m_strClassName, strQuery, CType(CInt(strSearchScope), System.DirectoryServices.SearchScope), m_strADEnumDB, m_strQuickReportID)
                    Next
                End If
            End If

            ' Counts rows of any enumerator ID. When the count is zero, Exit Try leaves the False
            ' already assigned.
            lngRecordcount = GetRecordCount("tblADEnum", m_strADEnumDB, "[HostName] = " & Quotes(m_strScanSource) & " and [ClassName] = " & Quotes(m_strClassName))
            If lngRecordcount = 0 Then
                GetWMIFilterInfoQuick = False
                Exit Try
            End If
            GetWMIFilterInfoQuick = True
        Catch ex As Exception
            GetWMIFilterInfoQuick = False
        End Try
    End Function

    ''' <summary>
    ''' Runs a GPM search for either WMI filters or GPOs, depending on the object type passed in.
    ''' The COM collection comes back in objCollection, and any error is reported in varExceptions.
    ''' </summary>
    Private Function EnumerateWMIFilterObjects(ByVal strDomainDNSName As String, ByVal strHostName As String, _
                            ByVal strClassName As String, ByRef objGPMDomain As Object, ByRef varSearchCriteria As Object, _
                            ByRef objCollection As Object, ByRef varExceptions As Object, _
                            ByVal enumSearchObjectType As GpoSearchObjectType) As Boolean
        On Error GoTo Err_Handler
        Dim blnRetVal As Boolean
        Dim lngErrNumber As Integer
        Dim strErrDescription As String

        objCollection = Nothing
        ' A Nothing domain gives False. A domain with Nothing criteria, or a search type other
        ' than the two handled, gives True with a Nothing collection, which
        ' StoreWmiFilterListInDatabase then ignores.
        If Not objGPMDomain Is Nothing Then
            blnRetVal = True
            If Not varSearchCriteria Is Nothing Then
                If enumSearchObjectType = GpoSearchObjectType.SearchObjectTypeWMIFilters Then
                    objCollection = objGPMDomain.SearchWMIFilters(varSearchCriteria)
                    blnRetVal = True
                ElseIf enumSearchObjectType = GpoSearchObjectType.SearchObjectTypeGPOs Then
                    objCollection = objGPMDomain.SearchGPOs(varSearchCriteria)
                    blnRetVal = True
                End If
            End If
        End If

Exit_Function:
        EnumerateWMIFilterObjects = blnRetVal
        Exit Function
' Logs the raw error, replaces its description with GetErrorMessage's text, and returns both as a
' two-element array. Every caller reads that array as varExceptions(0) and varExceptions(1).
Err_Handler:
        lngErrNumber = Err.Number
        strErrDescription = Err.Description
        WriteToLog(lngErrNumber, strErrDescription, STR_CLASS_NAME, "EnumerateWMIFilterObjects")
        strErrDescription = GetErrorMessage(lngErrNumber, STR_WMI_FILTER_ERR_SRC)
        varExceptions = New Object(1) {}
        varExceptions(0) = lngErrNumber
        varExceptions(1) = strErrDescription
        blnRetVal = False
        Resume Exit_Function
    End Function

    ''' <summary>
    ''' Appends one tblADEnum row for each item of the GPM collection, keyed by host and class with
    ''' enumerator ID 2. Each item's Path goes into DistinguishedName and its name into Name.
    ''' </summary>
    Private Sub StoreWmiFilterListInDatabase(ByVal strHostName As String, ByVal strClassName As String, _
                            ByVal strADsDB As String, ByRef objCollection As Object)
        On Error GoTo Err_Handler
        Dim objConnection As Object = Nothing
        Dim objWMIFilter As Object
        Dim objRecordset As Object = Nothing

        If Not objCollection Is Nothing Then
            If OpenConnection(objConnection, strADsDB) Then
                ' WHERE 1=2 matches no rows, which gives an empty updatable recordset used only
                ' for AddNew.
                If OpenRecordSet(objRecordset, "SELECT * FROM [tblADEnum] WHERE 1=2", objConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic, CursorLocation.adUseServer) Then
                    ' Late-bound For Each over the COM collection. Each item must expose Path and
                    ' name members.
                    For Each objWMIFilter In objCollection
                        objRecordset.AddNew()
                        objRecordset("HostName") = strHostName
                        objRecordset("DistinguishedName") = objWMIFilter.Path
                        objRecordset("Name") = objWMIFilter.name
                        objRecordset("ClassName") = strClassName
                        ' Enumerator ID 2 keeps these rows apart from the ID 1 rows that the
                        ' collectors loop over.
                        objRecordset("Enumerator Id") = CShort(2)
                        objRecordset.Update()
                    Next
                End If
            End If
        End If

' Reached both on success and through the error handler, so the connection and recordset are
' closed either way. A failure partway through keeps the rows already updated.
Exit_Sub:
        CloseConnection(objConnection)
        CloseRecordset(objRecordset, True)
        Exit Sub
Err_Handler:
        WriteToLog(Err.Number, Err.Description, STR_CLASS_NAME, "StoreWmiFilterListInDatabase")
        Resume Exit_Sub
    End Sub

    ''' <summary>
    ''' Maps a report ID to its display title, used in progress text, error records and status.
    ''' </summary>
    Public Function GetReportName(ByRef strReportID As String) As String
        Select Case strReportID
            Case strWMIFilterReport1
                GetReportName = "WMI Filters-General"
            Case strWMIFilterReport2
                GetReportName = "WMI Filters-Queries"
            Case strWMIFilterReport3
                GetReportName = "WMI Filters-Security"
            Case strWMIFilterReport4
                GetReportName = "WMI Filters-Auditing"
            Case strWMIFilterReport5
                GetReportName = "WMI Filters-Deleted Objects"
            ' Permissions report IDs map to group titles. For example, BRSecurityReport2 gives
            ' 'WMIFilter-Security Reports', and an unlisted ID X gives 'WMI Filters-X'.
            Case "BRSecurityReport1", "BRSecurityReport2", "BRSecurityReport3", "BRSecurityReport4"
                GetReportName = "WMIFilter-Security Reports"
            Case "BRAuditingReport1", "BRAuditingReport2", "BRAuditingReport3", "BRAuditingReport4"
                GetReportName = "WMIFilter-Auditing Reports"
            Case Else
                GetReportName = "WMI Filters-" & strReportID
        End Select

    End Function

    ''' <summary>
    ''' Finds a filter's path in tblADEnum by display name. It returns the DistinguishedName of the
    ''' first matching row with True, or an empty string with False when nothing matches or an error
    ''' occurs. Rows of enumerator ID 1 or 2 can both match, and with duplicate names the cursor's
    ''' first row wins.
    ''' </summary>
    Private Function GetWMIFilterPathFromDatabase(ByVal strADsDB As String, ByVal strFilterName As String, _
                            ByVal strHostName As String, ByVal strClassName As String, _
                                    ByRef strFilterPath As String) As Boolean
        On Error GoTo Err_Handler

        Dim varConnection As Object = Nothing
        Dim objCursor As Object = Nothing
        Dim blnRetVal As Boolean

        blnRetVal = False
        ' Cleared first, so a False result never carries a stale path back to the caller.
        strFilterPath = String.Empty
        If OpenConnection(varConnection, strADsDB) Then
            If OpenRecordSet(objCursor, _
                                "SELECT [DistinguishedName] FROM [tblADEnum]" _
                                & " WHERE [HostName] = " & Quotes(strHostName) _
                                & " AND [ClassName] = " & Quotes(strClassName) _
                                & " AND [Name] = " & Quotes(strFilterName), _
                                varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseServer) Then
                If Not objCursor.EOF Then
                    strFilterPath = objCursor("DistinguishedName").Value
                    blnRetVal = True
                End If
            End If
        End If

Exit_Function:
        Call CloseRecordset(objCursor, True)
        Call CloseConnection(varConnection)
        GetWMIFilterPathFromDatabase = blnRetVal
        Exit Function
Err_Handler:
        WriteToLog(Err.Number, Err.Description, STR_CLASS_NAME, "GetWMIFilterPathFromDatabase")
        blnRetVal = False
        Resume Exit_Function
    End Function

    ''' <summary>
    ''' Writes the General report. For each enumerator-ID 1 row, it reads attributes over LDAP,
    ''' binds the GPM filter for its description, finds the GPOs using that filter and writes one
    ''' row per GPO. A filter with no GPOs gets one row with empty GPO columns, and a filter used by
    ''' three GPOs gets three rows that repeat the filter's columns.
    ''' </summary>
    Private Sub GetWMIFilterGeneralProperties(ByRef strADsDB As String, ByRef strReportDB As String, ByRef strConnectAsUser As String)
        ' Resume Next is relied on throughout. Each read is preceded by Err.Clear so that
        ' Err.Number afterwards reflects only that read, and a failed Get leaves the variable
        ' unchanged.
        On Error Resume Next
        Dim intBias As Integer
        Dim intDayLightBias As Integer
        Dim lngEnumOpts As Integer
        Dim strGPOFilter As String
        Dim objResultPropValueCollection As Object = Nothing       'PropertyValueCollection
        Dim objAdoconnection As Object
        Dim objAd As Object = Nothing
        Dim varCursorChange As Object = Nothing
        Dim objADsWMIFilter As Object
        Dim strFilterPath As String
        Dim strADsPath As String
        Dim strSQL As String
        Dim objWMIFilter As Object
        Dim varSearchCriteria As Object
        Dim objCollection As Object
        Dim objLinkedGpo As Object
        Dim strLinkedGpoName As String
        Dim strGPOPath As String
        Dim strGPOCanonicalPath As String
        Dim varExceptions As Object

        objAdoconnection = Nothing
        ' One-element arrays that describe a single search condition. They are reused for every
        ' filter.
        Dim varSearchProperty(0) As Object
        Dim varSearchOperator(0) As Object
        Dim varSearchString(0) As Object
        varExceptions = Nothing

        ' A time-zone failure is recorded against the local computer name and collection
        ' continues; dates are then adjusted with whatever bias values came back.
        If Not GetTimeZoneInformation(intBias, intDayLightBias, varExceptions) Then
            SetErrorInfo(m_strErrorFile, Environ("COMPUTERNAME"), Environ("COMPUTERNAME"), m_strReportName, "Time Zone information", _
                    varExceptions(0), varExceptions(1), STR_CLASS_NAME, GetReportName(m_strReportName))
            If Not IsNothing(varExceptions) Then varExceptions = Nothing
        End If

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(m_strReportName) & "' report for '" & m_strDomainName & "'")
        ' Cancel becomes available now that the row loop is about to start.
        objProcessingDlg.EnableCancelButton(True)
        'Open a recordset for the Report Table
        If OpenConnection(objAdoconnection, strReportDB) Then
            strSQL = "SELECT * FROM " & m_strReportTableName & " WHERE 1=2"
            If OpenRecordSet(objResultPropValueCollection, strSQL, objAdoconnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic, CursorLocation.adUseServer) Then 'create table
                If OpenConnection(objAd, strADsDB) Then          'start insert query run
                    ' Only enumerator-ID 1 rows for this host and class are visited; ID 2 rows
                    ' from the GPM search are never looped over.
                    If OpenRecordSet(varCursorChange, "SELECT * FROM [tblADEnum] WHERE [HostName] = " & Quotes(m_strScanSource) & " And [ClassName] = " & Quotes(m_strClassName) & " AND [Enumerator ID] = " & 1, objAd, CursorType.adOpenForwardOnly, LockType.adLockOptimistic, CursorLocation.adUseServer) Then
                        'Loop till all the WMI filters are read from the Active Directory and
                        'report data has been stored in a database
                        Do While Not m_bBoolCollStop And Not varCursorChange.EOF
                            ' DoEvents runs only when input is waiting. That lets the controller's
                            ' cancel event set m_bBoolCollStop between rows without pumping
                            ' messages on every iteration.
                            If GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                            strADsPath = varCursorChange!AdsPath.Value
                            Err.Clear()
                            ' Binds the row's LDAP path with the connect-as credentials. A failed
                            ' bind goes to the Else branch, which records the error and may end
                            ' the loop.
                            If ADsOpenObject(strADsPath, strConnectAsUser, m_strPassword, objADsWMIFilter, varExceptions) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & varCursorChange!Name.Value)
                                Err.Clear()
                                ' Loads these attributes into the ADSI property cache in one
                                ' request. canonicalName is a constructed attribute and is
                                ' available only when requested this way.
                                objADsWMIFilter.GetInfoEx(New Object() {"canonicalName", "msWMI-ID", "msWMI-Name", "msWMI-Author", "whenCreated", "whenChanged"}, 0)
                                Err.Clear()
                                Dim strFilterName As String = String.Empty
                                strFilterName = Trim(objADsWMIFilter.Get("msWMI-Name"))
                                'Update the progress indicator
                                objProcessingDlg.SetReportItemDescription("Processing: " & strFilterName)
                                Err.Clear()
                                Dim strFilterNamespace As String = String.Empty
                                strFilterNamespace = objADsWMIFilter.Get("canonicalName")
                                ' When canonicalName cannot be read, the distinguished name stored
                                ' in tblADEnum is reported in its place.
                                If Err.Number <> 0 Then
                                    strFilterNamespace = varCursorChange!distinguishedName.Value
                                End If

                                Err.Clear()
                                Dim strFilterID As String = String.Empty
                                strFilterID = Trim(objADsWMIFilter.Get("msWMI-ID"))
                                Err.Clear()
                                Dim strCreator As String = String.Empty
                                strCreator = Trim(objADsWMIFilter.Get("msWMI-Author"))
                                Err.Clear()
                                ' #1/1/1601# marks 'not read'. If Get fails under Resume Next, the
                                ' value stays at the marker, no bias is applied and the Created
                                ' column is left unset.
                                Dim dtCreationDate As Date = #1/1/1601#
                                dtCreationDate = objADsWMIFilter.Get("whenCreated")
                                If dtCreationDate <> #1/1/1601# Then
                                    ' Both biases are added as minutes. For example, with a bias
                                    ' of 300 and a daylight bias of -60, a value of 10:00 becomes
                                    ' 14:00.
                                    dtCreationDate = DateAdd(DateInterval.Minute, intBias, dtCreationDate)
                                    dtCreationDate = DateAdd(DateInterval.Minute, intDayLightBias, dtCreationDate)
                                End If

                                Err.Clear()
                                Dim dtModifiedDate As Date = #1/1/1601#
                                dtModifiedDate = objADsWMIFilter.Get("whenChanged")
                                If dtModifiedDate <> #1/1/1601# Then
                                    dtModifiedDate = DateAdd(DateInterval.Minute, intBias, dtModifiedDate)
                                    dtModifiedDate = DateAdd(DateInterval.Minute, intDayLightBias, dtModifiedDate)
                                End If

                                'Bind to WMIFilter object
                                Err.Clear()
                                objCollection = Nothing
                                objWMIFilter = Nothing
                                varSearchCriteria = Nothing
                                ' The filter is looked up again by display name to get the path
                                ' that GetWMIFilter expects. If no row matches, this filter
                                ' produces no report row.
                                If GetWMIFilterPathFromDatabase(strADsDB, strFilterName, m_strScanSource, m_strClassName, strFilterPath) Then
                                    Err.Clear()
                                    'Bind to WMIFilter object
                                    objWMIFilter = m_objADs.GetWMIFilter(strFilterPath)
                                    ' A bind error is logged raw and then recorded with the
                                    ' translated message. objWMIFilter stays Nothing, so this
                                    ' filter writes no row.
                                    If Err.Number <> 0 Then
                                        lngEnumOpts = Err.Number
                                        strGPOFilter = Err.Description
                                        WriteToLog(lngEnumOpts, strGPOFilter, STR_CLASS_NAME, "GetWMIFilterGeneralProperties-WMIFilterBind")
                                        strGPOFilter = GetErrorMessage(lngEnumOpts, STR_WMI_FILTER_ERR_SRC)
                                        SetErrorInfo(m_strErrorFile, m_strHostName, m_strScanSource, m_strReportName, "Bind to WMI Filter: " & strFilterName, lngEnumOpts, strGPOFilter, STR_CLASS_NAME, GetReportName(m_strReportName))
                                    End If
                                    If Not objWMIFilter Is Nothing Then
                                        Dim strWMIFilterDN As String = String.Empty
                                        ' The GPM filter's Description fills the Description
                                        ' column of every row written for this filter.
                                        strWMIFilterDN = Trim(objWMIFilter.Description)

                                        'Prepare search criteria based on WMI filter
                                        varSearchProperty(0) = SearchProperty.GPMSearchPropGPOWMIFilter
                                        varSearchOperator(0) = SearchOperator.GPMSearchOperatorEquals
                                        ' The single condition is 'GPO WMI filter equals this
                                        ' filter object'.
                                        varSearchString(0) = objWMIFilter

                                        If PrepareSearchCriteria(m_strReportName, varSearchCriteria, varExceptions, _
                                            varSearchProperty, varSearchOperator, varSearchString) Then
                                            ' The same helper used for the WMI filter search is
                                            ' called here with the GPO type, so it searches GPOs
                                            ' instead.
                                            If EnumerateWMIFilterObjects(m_strDomainDNSName, m_strScanSource, m_strClassName, m_objADs, varSearchCriteria, objCollection, varExceptions, GpoSearchObjectType.SearchObjectTypeGPOs) Then
                                                If GetInputState() <> 0 Then Call System.Windows.Forms.Application.DoEvents()
                                                ' The count decides between one row per linked GPO
                                                ' and a single row with empty GPO columns.
                                                If objCollection.Count <> 0 Then
                                                    For Each objLinkedGpo In objCollection
                                                        strLinkedGpoName = String.Empty
                                                        strLinkedGpoName = objLinkedGpo.DisplayName

                                                        'retrieve GPO canonical path
                                                        strGPOPath = String.Empty
                                                        strGPOCanonicalPath = String.Empty
                                                        strGPOPath = objLinkedGpo.Path
                                                        ' A failure to get the canonical path is logged, and
                                                        ' the row is still written with an empty 'Linked GPO
                                                        ' FQDN'.
                                                        GetCanonicalName(strGPOPath, m_strScanSource, strConnectAsUser, m_strPassword, strGPOCanonicalPath, varExceptions)
                                                        If Not IsNothing(varExceptions) Then
                                                            WriteToLog( _
                                                                varExceptions(0), _
                                                                varExceptions(1), _
                                                                STR_CLASS_NAME, _
                                                                "GetWMIFilterGeneralProperties-CanonicalName")
                                                            varExceptions = Nothing
                                                        End If

                                                        ' Clearing here means the check after Update catches
                                                        ' only errors from filling or saving this row.
                                                        Err.Clear()
                                                        'save info in report table
                                                        objResultPropValueCollection.AddNew()
                                                        objResultPropValueCollection("DomainName") = m_strDomainName
                                                        objResultPropValueCollection("HostName") = m_strHostName
                                                        objResultPropValueCollection("TargetHostName") = m_strScanSource
                                                        objResultPropValueCollection("Domain Name") = m_strDomainName
                                                        objResultPropValueCollection("Object Name") = strFilterName
                                                        objResultPropValueCollection("Unique ID") = strFilterID
                                                        objResultPropValueCollection("Fully qualified domain name of object") = strFilterNamespace
                                                        objResultPropValueCollection("Author") = strCreator
                                                        objResultPropValueCollection("Description") = strWMIFilterDN
                                                        ' Created and Modified stay unset when the marker
                                                        ' value shows they were not read.
                                                        If dtCreationDate <> #1/1/1601# Then objResultPropValueCollection("Created") = dtCreationDate
                                                        If dtModifiedDate <> #1/1/1601# Then objResultPropValueCollection("Modified") = dtModifiedDate
                                                        objResultPropValueCollection("Linked GPO") = strLinkedGpoName
                                                        objResultPropValueCollection("Linked GPO FQDN") = strGPOCanonicalPath

                                                        objResultPropValueCollection.Update()
                                                        If Err.Number <> 0 Then
                                                            WriteToLog(Err.Number, Err.Description, _
                                                                STR_CLASS_NAME, GetReportName(m_strReportName))
                                                            ' CancelUpdate drops the pending row so the next
                                                            ' AddNew starts clean; the failed row is not saved.
                                                            objResultPropValueCollection.CancelUpdate()
                                                        End If

                                                    Next
                                                Else
                                                    strLinkedGpoName = String.Empty
                                                    strGPOPath = String.Empty
                                                    Err.Clear()
                                                    objResultPropValueCollection.AddNew()
                                                    objResultPropValueCollection("DomainName") = m_strDomainName
                                                    objResultPropValueCollection("HostName") = m_strHostName
                                                    objResultPropValueCollection("TargetHostName") = m_strScanSource
                                                    objResultPropValueCollection("Domain Name") = m_strDomainName
                                                    objResultPropValueCollection("Object Name") = strFilterName
                                                    objResultPropValueCollection("Unique ID") = strFilterID
                                                    objResultPropValueCollection("Fully qualified domain name of object") = strFilterNamespace
                                                    objResultPropValueCollection("Author") = strCreator
                                                    objResultPropValueCollection("Description") = strWMIFilterDN
                                                    If dtCreationDate <> #1/1/1601# Then objResultPropValueCollection("Created") = dtCreationDate
                                                    If dtModifiedDate <> #1/1/1601# Then objResultPropValueCollection("Modified") = dtModifiedDate
                                                    objResultPropValueCollection("Linked GPO") = strLinkedGpoName
                                                    ' With no linked GPO, this column receives the empty
                                                    ' strGPOPath.
                                                    objResultPropValueCollection("Linked GPO FQDN") = strGPOPath

                                                    objResultPropValueCollection.Update()
                                                    If Err.Number <> 0 Then
                                                        WriteToLog(Err.Number, Err.Description, _
                                                            STR_CLASS_NAME, GetReportName(m_strReportName))
                                                        objResultPropValueCollection.CancelUpdate()
                                                    End If

                                                End If

                                            ElseIf Not IsNothing(varExceptions) Then
                                                ' A failed GPO search is logged and recorded against
                                                ' this filter's name, and the loop then moves on to
                                                ' the next row.
                                                lngEnumOpts = varExceptions(0)
                                                strGPOFilter = varExceptions(1)
                                                WriteToLog(lngEnumOpts, strGPOFilter, STR_CLASS_NAME, "GetWMIFilterGeneralProperties")
                                                strGPOFilter = GetErrorMessage(lngEnumOpts, STR_WMI_FILTER_ERR_SRC)
                                                SetErrorInfo(m_strErrorFile, m_strHostName, _
                                                    m_strScanSource, m_strReportName, "Linked GPOs for WMI Filter: " & strFilterName, _
                                                    lngEnumOpts, strGPOFilter, STR_CLASS_NAME, GetReportName(m_strReportName))
                                                varExceptions = Nothing
                                            End If
                                        ElseIf Not IsNothing(varExceptions) Then
                                            WriteToLog(varExceptions(0), varExceptions(1), STR_CLASS_NAME, "GetWMIFilterGeneralProperties-searchCriteria")
                                            varExceptions = Nothing
                                        End If
                                    End If
                                End If
                            Else
                                'Set error info 
                                SetErrorInfo(m_strErrorFile, m_strHostName, _
                                    m_strScanSource, m_strReportName, "Bind to: " & strADsPath, _
                                             varExceptions(0), varExceptions(1), STR_CLASS_NAME, GetReportName(m_strReportName))
                                ' A critical error code ends the whole loop. Other bind errors are
                                ' recorded, and the next row is tried.
                                If IsCriticalErrorCode(varExceptions(0)) Then Exit Do
                                If Not IsNothing(varExceptions) Then varExceptions = Nothing
                            End If
                            ' MoveNext runs for every row, whether or not the bind worked, so a
                            ' failing filter is never retried in a loop.
                            varCursorChange.MoveNext()
                        Loop
                    End If
                End If
            End If
        End If

' Runs after the loop ends, whether it ran out of rows, was cancelled or hit a critical error. It
' closes both recordsets and both connections.
Exit_Sub:
        Call CloseRecordset(objResultPropValueCollection, True)
        Call CloseRecordset(varCursorChange, True)
        Call CloseConnection(objAdoconnection)
        Call CloseConnection(objAd)
        objCollection = Nothing
        objWMIFilter = Nothing
        varSearchCriteria = Nothing
        objLinkedGpo = Nothing
        objADsWMIFilter = Nothing
        If Not IsNothing(varExceptions) Then varExceptions = Nothing

        Exit Sub
Err_Handler:
        WriteToLog(Err.Number, Err.Description, _
            STR_CLASS_NAME, "GetWMIFilterGeneralProperties")
        Resume Exit_Sub

    End Sub

    ''' <summary>
    ''' Writes the Queries report. For each enumerator-ID 1 row, it reads name, ID and canonical
    ''' name over LDAP, binds the GPM filter by path and writes one row per entry in its query list.
    ''' A filter with no usable queries, or whose path is not found, writes no row.
    ''' </summary>
    Private Sub GetWMIFilterQueries(ByRef strADsDB As String, ByRef strReportDB As String, ByRef strConnectAsUser As String)
        On Error Resume Next
        Dim lngEnumOpts As Integer
        Dim strGPOFilter As String
        Dim objAd As Object = Nothing
        Dim objAdoconnection As Object
        Dim objWMIFilter As Object
        Dim varCursorChange As Object = Nothing
        objAdoconnection = Nothing
        Dim objResultPropValueCollection As Object = Nothing       'PropertyValueCollection
        Dim objADsWMIFilter As Object
        Dim strFilterPath As String
        Dim strADsPath As String
        Dim strSQL As String
        Dim varQueryArray As Object
        Dim varExceptions As Object = Nothing

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(m_strReportName) & "' report for '" & m_strDomainName & "'")
        objProcessingDlg.EnableCancelButton(True)
        'Open a recordset for the Report Table
        If OpenConnection(objAdoconnection, strReportDB) Then
            strSQL = "SELECT * FROM " & m_strReportTableName & " WHERE 1=2"
            If OpenRecordSet(objResultPropValueCollection, strSQL, objAdoconnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic, CursorLocation.adUseServer) Then 'create table
                If OpenConnection(objAd, strADsDB) Then          'start insert query run
                    If OpenRecordSet(varCursorChange, "SELECT * FROM [tblADEnum] WHERE [HostName] = " & Quotes(m_strScanSource) & " And [ClassName] = " & Quotes(m_strClassName) & " AND [Enumerator ID] = " & 1, objAd, CursorType.adOpenForwardOnly, LockType.adLockOptimistic, CursorLocation.adUseServer) Then
                        'Loop till all the WMI filters are read from the Active Directory and
                        'report data has been stored in a database
                        Do While Not m_bBoolCollStop And Not varCursorChange.EOF
                            If GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                            strADsPath = varCursorChange!AdsPath.Value
                            Err.Clear()
                            If ADsOpenObject(strADsPath, strConnectAsUser, m_strPassword, objADsWMIFilter, varExceptions) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & varCursorChange!Name.Value)
                                Err.Clear()
                                objADsWMIFilter.GetInfoEx(New Object() {"canonicalName", "msWMI-ID", "msWMI-Name"}, 0)
                                Err.Clear()
                                Dim strFilterName As String = String.Empty
                                strFilterName = Trim(objADsWMIFilter.Get("msWMI-Name"))
                                'Update the progress indicator
                                objProcessingDlg.SetReportItemDescription("Processing: " & strFilterName)
                                Err.Clear()
                                Dim strFilterNamespace As String = String.Empty
                                strFilterNamespace = objADsWMIFilter.Get("canonicalName")
                                If Err.Number <> 0 Then
                                    strFilterNamespace = varCursorChange!distinguishedName.Value
                                End If
                                Err.Clear()
                                Dim strFilterID As String = String.Empty
                                strFilterID = Trim(objADsWMIFilter.Get("msWMI-ID"))
                                Err.Clear()
                                objWMIFilter = Nothing
                                ' The GPM path is found by display name, as in the General report.
                                ' A name with no matching row skips the filter.
                                If GetWMIFilterPathFromDatabase(strADsDB, strFilterName, m_strScanSource, m_strClassName, strFilterPath) Then
                                    Err.Clear()
                                    'Bind to WMIfilter object
                                    objWMIFilter = m_objADs.GetWMIFilter(strFilterPath)
                                    If Err.Number <> 0 Then
                                        lngEnumOpts = Err.Number
                                        strGPOFilter = Err.Description
                                        WriteToLog(lngEnumOpts, strGPOFilter, STR_CLASS_NAME, "GetWMIFilterGeneralProperties-WMIFilterBind")
                                        strGPOFilter = GetErrorMessage(lngEnumOpts, STR_WMI_FILTER_ERR_SRC)
                                        SetErrorInfo(m_strErrorFile, m_strHostName, m_strScanSource, m_strReportName, "Bind to WMI Filter: " & strFilterName, lngEnumOpts, strGPOFilter, STR_CLASS_NAME, GetReportName(m_strReportName))
                                    End If
                                    If GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                                    If Not objWMIFilter Is Nothing Then
                                        Err.Clear()
                                        ' Cleared first, so a failed GetQueryList cannot leave the
                                        ' previous filter's array to be written again.
                                        If Not IsNothing(varQueryArray) Then varQueryArray = Nothing
                                        ' Query list errors are only logged. The array then stays
                                        ' empty and the filter adds no rows.
                                        varQueryArray = objWMIFilter.GetQueryList()
                                        If Err.Number <> 0 Then
                                            lngEnumOpts = Err.Number
                                            strGPOFilter = GetErrorMessage(lngEnumOpts, STR_WMI_FILTER_ERR_SRC)
                                            WriteToLog(lngEnumOpts, strGPOFilter, STR_CLASS_NAME, "GetWMIFilterGeneralProperties-WMIFilterQueryList")
                                        End If

                                        If Not IsNothing(varQueryArray) Then
                                            For i As Integer = 0 To UBound(varQueryArray)
                                                ' Each entry is split at its first semicolon. For
                                                ' root\CIMv2;SELECT * FROM Win32_Process, InStr
                                                ' gives 11, Mid(s,1,10) is the namespace and
                                                ' Mid(s,12) is the query. Entries without a
                                                ' semicolon are skipped.
                                                Dim intLen As Integer = InStr(varQueryArray(i), ";")
                                                If intLen > 0 Then
                                                    Dim strNamespace As String = String.Empty
                                                    strNamespace = Mid(varQueryArray(i), 1, intLen - 1)
                                                    Dim strQuery As String = String.Empty
                                                    strQuery = Mid(varQueryArray(i), intLen + 1)
                                                    Err.Clear()

                                                    'save info in report table
                                                    objResultPropValueCollection.AddNew()
                                                    objResultPropValueCollection("DomainName") = m_strDomainName
                                                    objResultPropValueCollection("HostName") = m_strHostName
                                                    objResultPropValueCollection("TargetHostName") = m_strScanSource
                                                    objResultPropValueCollection("Domain Name") = m_strDomainName
                                                    objResultPropValueCollection("Object Name") = strFilterName
                                                    objResultPropValueCollection("Unique ID") = strFilterID
                                                    objResultPropValueCollection("Fully qualified domain name of object") = strFilterNamespace
                                                    objResultPropValueCollection("Namespace") = strNamespace
                                                    objResultPropValueCollection("Query") = strQuery


                                                    objResultPropValueCollection.Update()
                                                    If Err.Number <> 0 Then
                                                        WriteToLog(Err.Number, Err.Description, _
                                                            STR_CLASS_NAME, GetReportName(m_strReportName))
                                                        objResultPropValueCollection.CancelUpdate()
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            Else
                                ' A failed bind is recorded with its path. The critical-error
                                ' check below decides whether the loop stops.
                                SetErrorInfo(m_strErrorFile, m_strHostName, m_strScanSource, m_strReportName, "Bind to: " & strADsPath, _
                                                varExceptions(0), varExceptions(1), STR_CLASS_NAME, GetReportName(m_strReportName))
                                If IsCriticalErrorCode(varExceptions(0)) Then Exit Do
                                If Not IsNothing(varExceptions) Then varExceptions = Nothing
                            End If
                            varCursorChange.MoveNext()
                        Loop
                    End If
                End If
            End If
        End If

Exit_Sub:
        Call CloseRecordset(objResultPropValueCollection, True)
        Call CloseRecordset(varCursorChange, True)
        Call CloseConnection(objAdoconnection)
        Call CloseConnection(objAd)
        objWMIFilter = Nothing
        objADsWMIFilter = Nothing
        If Not IsNothing(varExceptions) Then varExceptions = Nothing

        Exit Sub
Err_Handler:
        WriteToLog(Err.Number, Err.Description, _
                    STR_CLASS_NAME, "GetWMIFilterQueries")
        Resume Exit_Sub

    End Sub

    ''' <summary>
    ''' Writes the Security report and permissions sub-type 1. For each enumerator-ID 1 row, it
    ''' reads the object's security descriptor over LDAP and writes one row for each permission
    ''' entry derived from the DACL. Every row repeats the filter's name, canonical name and owner.
    ''' </summary>
    Private Sub GetWMIFilterSecurity(ByRef strADsDB As String, ByRef strReportDB As String, ByRef strConnectAsUser As String)
        On Error Resume Next
        Dim objACE As Object
        Dim objACEs As Object
        Dim objSecurityDescriptor As Object
        Dim blnFilterCreateOrDeleteChildRight As Boolean
        ' Per-trustee data shared by IsCreateOrDeleteRightPresentInACL and
        ' ProcessACEsForWMIFilters. It lives for the whole run and is cleared only at the end, so
        ' entries from earlier filters remain in it.
        Dim dic As Dictionary(Of String, UserRightsEntry)
        ' Filled by ProcessACEsForWMIFilters for one ACE, then emptied into report rows before the
        ' next ACE is processed.
        Dim listSecurityInfoToLog As List(Of AccessControlEntry)
        Dim objAd As Object = Nothing
        Dim objAdoconnection As Object
        Dim objWMIFilter As Object
        Dim varCursorChange As Object = Nothing
        objAdoconnection = Nothing
        Dim objResultPropValueCollection As Object = Nothing       'PropertyValueCollection
        Dim objADsWMIFilter As Object
        Dim strADsPath As String
        Dim strSQL As String
        Dim varExceptions As Object = Nothing

        listSecurityInfoToLog = New List(Of AccessControlEntry)
        dic = New Dictionary(Of String, UserRightsEntry)

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(m_strReportName) & "' report for '" & m_strDomainName & "'")
        objProcessingDlg.EnableCancelButton(True)
        'Open a recordset for the Report Table
        If OpenConnection(objAdoconnection, strReportDB) Then
            strSQL = "SELECT * FROM " & m_strReportTableName & " WHERE 1=2"
            If OpenRecordSet(objResultPropValueCollection, strSQL, objAdoconnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic, CursorLocation.adUseServer) Then 'create table
                If OpenConnection(objAd, strADsDB) Then          'start insert query run
                    If OpenRecordSet(varCursorChange, "SELECT * FROM [tblADEnum] WHERE [HostName] = " & Quotes(m_strScanSource) & " And [ClassName] = " & Quotes(m_strClassName) & " AND [Enumerator ID] = " & 1, objAd, CursorType.adOpenForwardOnly, LockType.adLockOptimistic, CursorLocation.adUseServer) Then
                        'Loop till all the WMI filters are read from the Active Directory and
                        'report data has been stored in a database
                        Do While Not m_bBoolCollStop And Not varCursorChange.EOF
                            If GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                            strADsPath = varCursorChange!AdsPath.Value
                            Err.Clear()
                            If ADsOpenObject(strADsPath, strConnectAsUser, m_strPassword, objADsWMIFilter, varExceptions) Then
                                If GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                                ' ntSecurityDescriptor is requested together with the other
                                ' attributes, so one request fills the cache for all the reads
                                ' below.
                                objADsWMIFilter.GetInfoEx(New Object() {"canonicalName", "msWMI-ID", "msWMI-Name", "ntSecurityDescriptor"}, 0)
                                Err.Clear()
                                Dim strFilterName As String = String.Empty
                                strFilterName = Trim(objADsWMIFilter.Get("msWMI-Name"))
                                'Update the progress indicator
                                objProcessingDlg.SetReportItemDescription("Processing: " & strFilterName)
                                Err.Clear()
                                objSecurityDescriptor = objADsWMIFilter.Get("ntSecurityDescriptor")
                                ' If the descriptor cannot be read, this filter writes no rows and
                                ' no error is recorded for it.
                                If Err.Number = 0 Then
                                    Err.Clear()
                                    Dim strFilterNamespace As String = String.Empty
                                    strFilterNamespace = objADsWMIFilter.Get("canonicalName")
                                    If Err.Number <> 0 Then
                                        strFilterNamespace = varCursorChange!distinguishedName.Value
                                    End If
                                    Err.Clear()
                                    Dim strFilterID As String = String.Empty
                                    strFilterID = Trim(objADsWMIFilter.Get("msWMI-ID"))
                                    Dim strOwner As String = String.Empty
                                    strOwner = objSecurityDescriptor.Owner
                                    objACEs = objSecurityDescriptor.DiscretionaryAcl
                                    ' Runs before the ACE walk because it receives the same
                                    ' dictionary that ProcessACEsForWMIFilters reads trustee
                                    ' entries from.
                                    blnFilterCreateOrDeleteChildRight = IsCreateOrDeleteRightPresentInACL(objACEs, dic)
                                    ' One ACE can produce several entries. The inner loop writes
                                    ' them one at a time until the list is empty.
                                    For Each objACE In objACEs
                                        Call ProcessACEsForWMIFilters(objACE, listSecurityInfoToLog, dic)
                                        While listSecurityInfoToLog.Count > 0
                                            Err.Clear()
                                            objResultPropValueCollection.AddNew()
                                            objResultPropValueCollection("DomainName") = m_strDomainName
                                            objResultPropValueCollection("HostName") = m_strHostName
                                            ' Permissions-report tables (type 4) omit these three
                                            ' columns and take an Object Type column instead, so
                                            ' the columns set must match the table for the report
                                            ' type.
                                            If m_iReportType <> 4 Then
                                                objResultPropValueCollection("TargetHostName") = m_strScanSource
                                                objResultPropValueCollection("Domain Name") = m_strDomainName
                                                objResultPropValueCollection("Unique ID") = strFilterID
                                            End If
                                            objResultPropValueCollection("Object Name") = strFilterName
                                            objResultPropValueCollection("Fully qualified domain name of object") = strFilterNamespace
                                            If m_iReportType = 4 Then
                                                objResultPropValueCollection("Object Type") = "WMI Filter"
                                            End If
                                            objResultPropValueCollection("Owner") = strOwner
                                            objResultPropValueCollection("Name") = listSecurityInfoToLog(0).AccountName
                                            objResultPropValueCollection("Type") = listSecurityInfoToLog(0).ACEType
                                            objResultPropValueCollection("Permissions") = listSecurityInfoToLog(0).Permission
                                            objResultPropValueCollection("Inherited") = listSecurityInfoToLog(0).InheritedAce
                                            objResultPropValueCollection("Apply To") = listSecurityInfoToLog(0).ObjectNameToWhichACEApplies

                                            objResultPropValueCollection.Update()
                                            If Err.Number <> 0 Then
                                                WriteToLog(Err.Number, Err.Description, _
                                                    STR_CLASS_NAME, GetReportName(m_strReportName))
                                                objResultPropValueCollection.CancelUpdate()
                                            End If
                                            ' Removing the head after each write ends the While
                                            ' once every entry has been handled, even when an
                                            ' Update failed.
                                            listSecurityInfoToLog.RemoveAt(0)
                                        End While
                                    Next

                                End If
                            Else
                                'Set error info 
                                SetErrorInfo(m_strErrorFile, m_strHostName, _
                                    m_strScanSource, m_strReportName, "Bind to: " & strADsPath, _
                                             varExceptions(0), varExceptions(1), STR_CLASS_NAME, GetReportName(m_strReportName))
                                If IsCriticalErrorCode(varExceptions(0)) Then Exit Do
                                If Not IsNothing(varExceptions) Then varExceptions = Nothing
                            End If
                            varCursorChange.MoveNext()
                        Loop
                    End If
                End If
            End If
        End If

Exit_Sub:
        Call CloseRecordset(objResultPropValueCollection, True)
        Call CloseRecordset(varCursorChange, True)
        Call CloseConnection(objAdoconnection)
        Call CloseConnection(objAd)
        objWMIFilter = Nothing
        objADsWMIFilter = Nothing
        If Not IsNothing(varExceptions) Then varExceptions = Nothing
        dic.Clear()

        Exit Sub
Err_Handler:
        WriteToLog(Err.Number, Err.Description, _
        STR_CLASS_NAME, "GetWMIFilterSecurity")
        Resume Exit_Sub

    End Sub

    ''' <summary>
    ''' Same structure as the security collector, but it reads the SACL, so the entries are typed
    ''' All, Success or Fail rather than Allow or Deny.
    ''' </summary>
    Private Sub GetWMIFilterAuditing(ByRef strADsDB As String, ByRef strReportDB As String, ByRef strConnectAsUser As String)
        On Error Resume Next
        Dim objACE As Object
        Dim objACEs As Object
        Dim objSecurityDescriptor As Object
        Dim blnFilterCreateOrDeleteChildRight As Boolean
        Dim dic As Dictionary(Of String, UserRightsEntry)
        Dim listSecurityInfoToLog As List(Of AccessControlEntry)
        Dim objAd As Object = Nothing
        Dim objAdoconnection As Object
        Dim objWMIFilter As Object
        Dim varCursorChange As Object = Nothing
        objAdoconnection = Nothing
        Dim objResultPropValueCollection As Object = Nothing       'PropertyValueCollection
        Dim objADsWMIFilter As Object
        Dim strADsPath As String
        Dim strSQL As String
        Dim varExceptions As Object = Nothing

        listSecurityInfoToLog = New List(Of AccessControlEntry)
        dic = New Dictionary(Of String, UserRightsEntry)

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(m_strReportName) & "' report for '" & m_strDomainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        'Open a recordset for the Report Table
        If OpenConnection(objAdoconnection, strReportDB) Then
            strSQL = "SELECT * FROM " & m_strReportTableName & " WHERE 1=2"
            If OpenRecordSet(objResultPropValueCollection, strSQL, objAdoconnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic, CursorLocation.adUseServer) Then 'create table
                If OpenConnection(objAd, strADsDB) Then          'start insert query run
                    If OpenRecordSet(varCursorChange, "SELECT * FROM [tblADEnum] WHERE [HostName] = " & Quotes(m_strScanSource) & " And [ClassName] = " & Quotes(m_strClassName) & " AND [Enumerator ID] = " & 1, objAd, CursorType.adOpenForwardOnly, LockType.adLockOptimistic, CursorLocation.adUseServer) Then
                        'Loop till all the WMI filters are read from the Active Directory and
                        'report data has been stored in a database
                        Do While Not m_bBoolCollStop And Not varCursorChange.EOF
                            If GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                            strADsPath = varCursorChange!AdsPath.Value
                            Err.Clear()
                            If ADsOpenObject(strADsPath, strConnectAsUser, m_strPassword, objADsWMIFilter, varExceptions) Then
                                If GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                                Err.Clear()
                                ' The security mask option is set before GetInfoEx, so the
                                ' descriptor loaded below uses that mask. The SACL is then read
                                ' from that descriptor.
                                objADsWMIFilter.SetOption(AdsOption.ADS_OPTION_SECURITY_MASK, CType(15, SecurityInformation))
                                Err.Clear()
                                objADsWMIFilter.GetInfoEx(New Object() {"canonicalName", "msWMI-ID", "msWMI-Name", "ntSecurityDescriptor"}, 0)

                                Err.Clear()
                                Dim strFilterName As String = String.Empty
                                strFilterName = Trim(objADsWMIFilter.Get("msWMI-Name"))
                                'Update the progress indicator
                                objProcessingDlg.SetReportItemDescription("Processing: " & strFilterName)
                                Err.Clear()
                                objSecurityDescriptor = objADsWMIFilter.Get("ntSecurityDescriptor")
                                If Err.Number = 0 Then
                                    Err.Clear()
                                    Dim strFilterNamespace As String = String.Empty
                                    strFilterNamespace = objADsWMIFilter.Get("canonicalName")
                                    If Err.Number <> 0 Then
                                        strFilterNamespace = varCursorChange!distinguishedName.Value
                                    End If
                                    Err.Clear()
                                    Dim strFilterID As String = String.Empty
                                    strFilterID = Trim(objADsWMIFilter.Get("msWMI-ID"))

                                    Dim strOwner As String = String.Empty
                                    strOwner = objSecurityDescriptor.Owner
                                    ' SystemAcl replaces the DiscretionaryAcl used by the security
                                    ' collector; everything else in the row building is the same.
                                    objACEs = objSecurityDescriptor.SystemAcl
                                    blnFilterCreateOrDeleteChildRight = IsCreateOrDeleteRightPresentInACL(objACEs, dic)
                                    For Each objACE In objACEs
                                        Call ProcessACEsForWMIFilters(objACE, listSecurityInfoToLog, dic)
                                        While listSecurityInfoToLog.Count > 0
                                            Err.Clear()
                                            objResultPropValueCollection.AddNew()
                                            objResultPropValueCollection("DomainName") = m_strDomainName
                                            objResultPropValueCollection("HostName") = m_strHostName
                                            If m_iReportType <> 4 Then
                                                objResultPropValueCollection("TargetHostName") = m_strScanSource
                                                objResultPropValueCollection("Domain Name") = m_strDomainName
                                                objResultPropValueCollection("Unique ID") = strFilterID
                                            End If
                                            objResultPropValueCollection("Object Name") = strFilterName
                                            objResultPropValueCollection("Fully qualified domain name of object") = strFilterNamespace
                                            If m_iReportType = 4 Then
                                                objResultPropValueCollection("Object Type") = "WMI Filter"
                                            End If

                                            objResultPropValueCollection("Owner") = strOwner
                                            objResultPropValueCollection("Name") = listSecurityInfoToLog(0).AccountName
                                            objResultPropValueCollection("Type") = listSecurityInfoToLog(0).ACEType
                                            objResultPropValueCollection("Permissions") = listSecurityInfoToLog(0).Permission
                                            objResultPropValueCollection("Inherited") = listSecurityInfoToLog(0).InheritedAce
                                            objResultPropValueCollection("Apply To") = listSecurityInfoToLog(0).ObjectNameToWhichACEApplies

                                            objResultPropValueCollection.Update()
                                            If Err.Number <> 0 Then
                                                WriteToLog(Err.Number, Err.Description, _
                                                    STR_CLASS_NAME, GetReportName(m_strReportName))
                                                objResultPropValueCollection.CancelUpdate()
                                            End If
                                            listSecurityInfoToLog.RemoveAt(0)
                                        End While
                                    Next

                                End If
                            Else
                                ' A failed bind is recorded with its path. A critical error code
                                ' ends the loop, and any other error moves on to the next row.
                                SetErrorInfo(m_strErrorFile, m_strHostName, _
                                    m_strScanSource, m_strReportName, "Bind to: " & strADsPath, _
                                             varExceptions(0), varExceptions(1), STR_CLASS_NAME, GetReportName(m_strReportName))
                                If IsCriticalErrorCode(varExceptions(0)) Then Exit Do
                                If Not IsNothing(varExceptions) Then varExceptions = Nothing
                            End If
                            varCursorChange.MoveNext()
                        Loop
                    End If
                End If
            End If
        End If

Exit_Sub:
        Call CloseRecordset(objResultPropValueCollection, True)
        Call CloseRecordset(varCursorChange, True)
        Call CloseConnection(objAdoconnection)
        Call CloseConnection(objAd)
        objWMIFilter = Nothing
        objADsWMIFilter = Nothing
        If Not IsNothing(varExceptions) Then varExceptions = Nothing
        dic.Clear()

        Exit Sub
Err_Handler:
        WriteToLog(Err.Number, Err.Description, _
                STR_CLASS_NAME, "GetWMIFilterAuditing")
        Resume Exit_Sub

    End Sub


    ''' <summary>
    ''' Produces the deleted-objects report entirely through a COM helper created by ProgID, which
    ''' writes its own rows.
    ''' </summary>
    Private Sub GetWMIFilterDeletedObjects(ByVal strReportDB As String, ByVal strConnectAsUser As String)
        On Error GoTo Err_Handler
        Dim lngCancelDlgHwnd As Int32
        Dim lngReportNameHwnd As Int32
        Dim lngReportItemHwnd As Int32
        Dim lngCanButnHwnd As Int32
        Dim objADInfo As Object

        ' The helper receives the handles of the cancel dialog, its cancel button and the
        ' report-name and item indicators. It also gets the plain user and domain rather than the
        ' qualified name, and m_strReportDB.
        lngCancelDlgHwnd = objProcessingDlg.GetCancelDialogHWND()
        lngCanButnHwnd = objProcessingDlg.GetCancelButtonHWND()
        lngReportNameHwnd = objProcessingDlg.GetReportNameIndicatorHWND()
        lngReportItemHwnd = objProcessingDlg.GetReportItemIndicatorHWND()

        objADInfo = CreateObject("EVRENO60Support.ADInfo")
        objADInfo.ErrorLogFileName = m_strErrorLogFile
        objADInfo.GetADWMIFilterInfo(m_strHostName, m_strDomainName, m_strUserName, m_strPassword, m_strReportName, m_strClassName, m_strReportDB, lngCancelDlgHwnd, lngReportNameHwnd, lngReportItemHwnd, lngCanButnHwnd)

' Errors from the helper are logged and the sub returns normally, so PrepareReport still writes a
' status afterwards.
Exit_Sub:
        objADInfo = Nothing
        Exit Sub
Err_Handler:
        WriteToLog(Err.Number, Err.Description, _
                    STR_CLASS_NAME, "GetWMIFilterDeletedObjects")
        Resume Exit_Sub
    End Sub

    ''' <summary>
    ''' Turns one ACE into zero or more named permission entries appended through
    ''' AddSecurityInfoToCollection. The choice depends on the ACE type, access mask, object type
    ''' and the trustee's entry in the shared dictionary. Results go only into the list the caller
    ''' passes in.
    ''' </summary>
    Private Function ProcessACEsForWMIFilters(ByRef objACE As Object, _
            ByRef listToKeepRecordsOfSeciurityInfoObjects As List(Of AccessControlEntry), _
            ByRef dicToCheckExisteceOfSeciurityInfoObjects As Dictionary(Of String, UserRightsEntry)) As Object
        ' Resume Next is relied on: a dictionary miss below shows up as Err.Number and chooses the
        ' branch for unknown trustees.
        On Error Resume Next
        Dim blnSaveWriteRecord As Boolean
        Dim blnSaveCreateDeleteRecord As Boolean
        Dim sngTotalAccessMask As Short

        ' These totals grow only when a right is reported from an ACE with no object type. Later a
        ' nonzero total tells that some read or write right was reported.
        Dim lngTotalWriteAccessMaskAgg As Integer = 0   'Total aggregated accessmask for all write permissions
        Dim lngTotalCreateDeleteAccessMaskAgg As Integer = 0       'Total aggregated accessmask for all create/delete permissions

        Dim targetDic As UserRightsEntry
        Dim strPermissionNameToLog As String
        Dim strTrusteeName, strAceType As String

        'Get ACE type
        If objACE.ACEType = AceType.ADS_ACETYPE_ACCESS_ALLOWED Then
            strAceType = "Allow"
        ElseIf objACE.ACEType = AceType.ADS_ACETYPE_ACCESS_DENIED Then
            strAceType = "Deny"
        ElseIf objACE.ACEType = AceType.ADS_ACETYPE_ACCESS_ALLOWED_OBJECT Then
            strAceType = "Allow"
        ElseIf objACE.ACEType = AceType.ADS_ACETYPE_ACCESS_DENIED_OBJECT Then
            strAceType = "Deny"
        ElseIf objACE.ACEType = AceType.ADS_ACETYPE_SYSTEM_AUDIT Or _
             objACE.ACEType = AceType.ADS_ACETYPE_SYSTEM_AUDIT_OBJECT Then
            ' When all bits of 192 are set, the entry is All. Otherwise the success or failed flag
            ' chooses Success or Fail, so an ACE with only the success flag gives Success.
            If (objACE.AceFlags And CType(192, AceFlags)) = CType(192, AceFlags) Then
                strAceType = "All"
            ElseIf (objACE.AceFlags And AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS) = AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Then
                strAceType = "Success"
            ElseIf (objACE.AceFlags And AceFlags.ADS_ACEFLAG_FAILED_ACCESS) = AceFlags.ADS_ACEFLAG_FAILED_ACCESS Then
                strAceType = "Fail"
            Else
                strAceType = "Unknown"
            End If
        End If

        Dim strInheritedFrom As String

        'Get account name and inheritance information
        GetACEInformation(objACE, strTrusteeName, strInheritedFrom)


        ' A mask of exactly 983551 with an empty object type produces one Full Control entry, and
        ' none of the other checks run.
        If objACE.AccessMask = 983551 AndAlso String.IsNullOrEmpty(objACE.ObjectType) Then
            strPermissionNameToLog = "Full Control"
            AddSecurityInfoToCollection( _
                strAceType, _
                strPermissionNameToLog, _
                objACE.Trustee, _
                strTrusteeName, _
                strInheritedFrom, _
                listToKeepRecordsOfSeciurityInfoObjects)
        ElseIf objACE.AccessMask <> 0 Then
            'ACE is not 0
            If ((objACE.AccessMask And &H80000000) = &H80000000) Then
                'Test for read permission
                blnSaveWriteRecord = True
                ' Setting the aggregate to -1 makes it nonzero, and blnSaveWriteRecord then skips
                ' the individual read rights below.
                lngTotalWriteAccessMaskAgg = -1

                strPermissionNameToLog = "Read"
                AddSecurityInfoToCollection( _
                    strAceType, _
                    strPermissionNameToLog, _
                    objACE.Trustee, _
                    strTrusteeName, _
                    strInheritedFrom, _
                    listToKeepRecordsOfSeciurityInfoObjects)
            End If

            If ((objACE.AccessMask And &H40000000) = &H40000000) Then
                'Test for write permission
                blnSaveCreateDeleteRecord = True
                ' As with Read, this makes the other aggregate nonzero, and
                ' blnSaveCreateDeleteRecord then skips the individual write rights below.
                lngTotalCreateDeleteAccessMaskAgg = -1

                strPermissionNameToLog = "Write"
                AddSecurityInfoToCollection( _
                    strAceType, _
                    strPermissionNameToLog, _
                    objACE.Trustee, _
                    strTrusteeName, _
                    strInheritedFrom, _
                    listToKeepRecordsOfSeciurityInfoObjects)
            End If

            ' Skipped when the &H80000000 bit was already reported as Read; otherwise each
            ' read-type right gets its own entry.
            If blnSaveWriteRecord = False Then

                ' And of the mask with the right gives a number, and any nonzero result counts as
                ' True.
                If objACE.AccessMask And AccessRights.ADS_RIGHT_ACTRL_DS_LIST Then
                    ' IsNothing tests only for Nothing. An empty-string object type does not count
                    ' as Nothing here, unlike the String.IsNullOrEmpty test used for Full Control.
                    If IsNothing(objACE.ObjectType) Then
                        'Store List Content permission only if 
                        'extented right access is not set to the object
                        lngTotalWriteAccessMaskAgg = lngTotalWriteAccessMaskAgg + 4
                        strPermissionNameToLog = "List Contents"
                        AddSecurityInfoToCollection( _
                            strAceType, _
                            strPermissionNameToLog, _
                            objACE.Trustee, _
                            strTrusteeName, _
                            strInheritedFrom, _
                            listToKeepRecordsOfSeciurityInfoObjects)
                    End If
                End If

                If objACE.AccessMask And AccessRights.ADS_RIGHT_DS_READ_PROP Then
                    If IsNothing(objACE.ObjectType) Then
                        'Store List All permission only if 
                        'extented right access is not set to the object
                        lngTotalWriteAccessMaskAgg = lngTotalWriteAccessMaskAgg + 16
                        strPermissionNameToLog = "Read All Properties"
                        AddSecurityInfoToCollection( _
                            strAceType, _
                            strPermissionNameToLog, _
                            objACE.Trustee, _
                            strTrusteeName, _
                            strInheritedFrom, _
                            listToKeepRecordsOfSeciurityInfoObjects)

                    ElseIf Not IsNothing(objACE.InheritedObjectType) Then
                        'This flag when set on a container like OU
                        'indicates that the permissions are applicable 
                        'only to contained user objects
                        strPermissionNameToLog = "Read Property"
                        AddSecurityInfoToCollection( _
                            strAceType, _
                            strPermissionNameToLog, _
                            objACE.Trustee, _
                            strTrusteeName, _
                            strInheritedFrom, _
                            listToKeepRecordsOfSeciurityInfoObjects)
                    End If
                End If

                If objACE.AccessMask And AccessRights.ADS_RIGHT_READ_CONTROL Then
                    If IsNothing(objACE.ObjectType) Then
                        'Store Read permissions permission only if 
                        'extented right access is not set to the object
                        lngTotalWriteAccessMaskAgg = lngTotalWriteAccessMaskAgg + 131072
                        strPermissionNameToLog = "Read Permissions"
                        AddSecurityInfoToCollection( _
                            strAceType, _
                            strPermissionNameToLog, _
                            objACE.Trustee, _
                            strTrusteeName, _
                            strInheritedFrom, _
                            listToKeepRecordsOfSeciurityInfoObjects)
                    End If
                End If

            End If

            ' Skipped when the &H40000000 bit was already reported as Write.
            If blnSaveCreateDeleteRecord = False Then

                If objACE.AccessMask And AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                    If IsNothing(objACE.ObjectType) Then
                        'Store Write All permission if extented right access is set to the AD object
                        lngTotalCreateDeleteAccessMaskAgg = lngTotalCreateDeleteAccessMaskAgg + 32
                        strPermissionNameToLog = "Write All Properties"
                        AddSecurityInfoToCollection( _
                            strAceType, _
                            strPermissionNameToLog, _
                            objACE.Trustee, _
                            strTrusteeName, _
                            strInheritedFrom, _
                            listToKeepRecordsOfSeciurityInfoObjects)
                    ElseIf Not IsNothing(objACE.InheritedObjectType) Then
                        'This flag when set on a container like OU
                        'indicates that the permissions are applicable 
                        'only to contained user objects
                        strPermissionNameToLog = "Write Property"
                        AddSecurityInfoToCollection( _
                            strAceType, _
                            strPermissionNameToLog, _
                            objACE.Trustee, _
                            strTrusteeName, _
                            strInheritedFrom, _
                            listToKeepRecordsOfSeciurityInfoObjects)
                    End If
                End If

                ' Reported only for an ACE without an object type. It also raises the
                ' create/delete aggregate, which the extended-rights branch checks later.
                If objACE.AccessMask And AccessRights.ADS_RIGHT_DS_SELF Then
                    If IsNothing(objACE.ObjectType) Then
                        lngTotalCreateDeleteAccessMaskAgg = lngTotalCreateDeleteAccessMaskAgg + 8
                        strPermissionNameToLog = "All Validated Writes"
                        AddSecurityInfoToCollection(strAceType, strPermissionNameToLog, objACE.Trustee, strTrusteeName, strInheritedFrom, listToKeepRecordsOfSeciurityInfoObjects)
                    End If
                End If
            End If

            'Test remaining ACEs to see if they are equal to special permission set ExtendedRight, CreateChild or DeleteChild
            Err.Clear()
            ' Indexing a Dictionary with a missing key raises KeyNotFoundException. Under Resume
            ' Next that becomes a nonzero Err.Number, which selects the first branch for a trustee
            ' the dictionary does not hold.
            targetDic = dicToCheckExisteceOfSeciurityInfoObjects(objACE.Trustee)
            If Err.Number <> 0 Then
                ' Only the create-child (1) and delete-child (2) bits of the mask decide the
                ' child-object entries, whatever other bits it holds. For example, a mask of
                ' 131093 gives 1 and adds Create All Child Objects. 2 adds Delete All Child
                ' Objects and 3 adds both.
                sngTotalAccessMask = objACE.AccessMask And (AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                If sngTotalAccessMask <> 0 Then
                    'Check for extended rights
                    If IsNothing(objACE.ObjectType) Then
                        If sngTotalAccessMask = 1 Then
                            strPermissionNameToLog = "Create All Child Objects"
                            AddSecurityInfoToCollection( _
                                     strAceType, _
                                     strPermissionNameToLog, _
                                     objACE.Trustee, _
                                     strTrusteeName, _
                                     strInheritedFrom, _
                                     listToKeepRecordsOfSeciurityInfoObjects)
                        ElseIf sngTotalAccessMask = 2 Then
                            strPermissionNameToLog = "Delete All Child Objects"
                            AddSecurityInfoToCollection( _
                                      strAceType, _
                                      strPermissionNameToLog, _
                                      objACE.Trustee, _
                                      strTrusteeName, _
                                      strInheritedFrom, _
                                      listToKeepRecordsOfSeciurityInfoObjects)
                        ElseIf sngTotalAccessMask = 3 Then
                            strPermissionNameToLog = "Create All Child Objects"
                            AddSecurityInfoToCollection( _
                                       strAceType, _
                                       strPermissionNameToLog, _
                                       objACE.Trustee, _
                                       strTrusteeName, _
                                       strInheritedFrom, _
                                       listToKeepRecordsOfSeciurityInfoObjects)
                            strPermissionNameToLog = "Delete All Child Objects"
                            AddSecurityInfoToCollection( _
                                       strAceType, _
                                       strPermissionNameToLog, _
                                       objACE.Trustee, _
                                       strTrusteeName, _
                                       strInheritedFrom, _
                                       listToKeepRecordsOfSeciurityInfoObjects)

                        End If
                    End If
                End If     'If SngTotalAccessMask <> 0 Then
                ' Cleared so the error from the missing key does not carry into the checks that
                ' follow.
                Err.Clear()
            ElseIf Err.Number = 0 And targetDic.ExtendedRightCount = 1 Then
                'In this block, the processing is done for the permission set containing an extended right
                If IsNothing(objACE.ObjectType) Then
                    ' This trustee has exactly one extended right and the ACE has no object type.
                    ' Child rights are tested bit by bit here, so other bits in the mask do not
                    ' stop them from being reported.
                    If (objACE.AccessMask And AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                        strPermissionNameToLog = "Create All Child Objects"
                        AddSecurityInfoToCollection( _
                                    strAceType, _
                                    strPermissionNameToLog, _
                                    objACE.Trustee, _
                                    strTrusteeName, _
                                    strInheritedFrom, _
                                    listToKeepRecordsOfSeciurityInfoObjects)
                    End If

                    If (objACE.AccessMask And AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                        strPermissionNameToLog = "Delete All Child Objects"
                        AddSecurityInfoToCollection( _
                                   strAceType, _
                                   strPermissionNameToLog, _
                                   objACE.Trustee, _
                                   strTrusteeName, _
                                   strInheritedFrom, _
                                   listToKeepRecordsOfSeciurityInfoObjects)
                    End If
                Else
                    ' When the ACE has an object type, the only entries this trustee can get here
                    ' are the msWMI-Rule ones.
                    Err.Clear()
                    AddSecurityInfoForReadOrWriteGuid(strAceType, objACE, strTrusteeName, strInheritedFrom, listToKeepRecordsOfSeciurityInfoObjects)
                End If
            ElseIf Err.Number = 0 And targetDic.ExtendedRightCount = 0 Then
                ' A known trustee with no extended rights uses the same child-bit rule as an
                ' unknown trustee. Unlike that branch, this one does not require the ACE to lack
                ' an object type.
                sngTotalAccessMask = objACE.AccessMask And (AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                If sngTotalAccessMask <> 0 Then
                    If sngTotalAccessMask = 1 Then
                        strPermissionNameToLog = "Create All Child Objects"
                        AddSecurityInfoToCollection( _
                                 strAceType, _
                                 strPermissionNameToLog, _
                                 objACE.Trustee, _
                                 strTrusteeName, _
                                 strInheritedFrom, _
                                 listToKeepRecordsOfSeciurityInfoObjects)
                    ElseIf sngTotalAccessMask = 2 Then
                        strPermissionNameToLog = "Delete All Child Objects"
                        AddSecurityInfoToCollection( _
                                  strAceType, _
                                  strPermissionNameToLog, _
                                  objACE.Trustee, _
                                  strTrusteeName, _
                                  strInheritedFrom, _
                                  listToKeepRecordsOfSeciurityInfoObjects)
                    ElseIf sngTotalAccessMask = 3 Then
                        strPermissionNameToLog = "Create All Child Objects"
                        AddSecurityInfoToCollection( _
                                   strAceType, _
                                   strPermissionNameToLog, _
                                   objACE.Trustee, _
                                   strTrusteeName, _
                                   strInheritedFrom, _
                                   listToKeepRecordsOfSeciurityInfoObjects)
                        strPermissionNameToLog = "Delete All Child Objects"
                        AddSecurityInfoToCollection( _
                                   strAceType, _
                                   strPermissionNameToLog, _
                                   objACE.Trustee, _
                                   strTrusteeName, _
                                   strInheritedFrom, _
                                   listToKeepRecordsOfSeciurityInfoObjects)

                    End If
                End If     'If SngTotalAccessMask <> 0 Then
            ElseIf Err.Number = 0 And targetDic.ExtendedRightCount > 1 Then
                ' With more than one extended right for the trustee, an ACE without an object type
                ' is matched on its whole mask: the create-child right, the delete-child right, or
                ' 3 map to Create, Delete or both. Any other mask falls to the child-bit rule only
                ' if some right above was already reported.
                Err.Clear()
                If IsNothing(objACE.ObjectType) Then
                    If objACE.AccessMask = AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                        strPermissionNameToLog = "Create All Child Objects"
                        AddSecurityInfoToCollection( _
                                      strAceType, _
                                      strPermissionNameToLog, _
                                      objACE.Trustee, _
                                      strTrusteeName, _
                                      strInheritedFrom, _
                                      listToKeepRecordsOfSeciurityInfoObjects)
                    ElseIf objACE.AccessMask = AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                        strPermissionNameToLog = "Delete All Child Objects"
                        AddSecurityInfoToCollection( _
                                      strAceType, _
                                      strPermissionNameToLog, _
                                      objACE.Trustee, _
                                      strTrusteeName, _
                                      strInheritedFrom, _
                                      listToKeepRecordsOfSeciurityInfoObjects)
                    ElseIf objACE.AccessMask = CType(3, AccessRights) Then
                        strPermissionNameToLog = "Create All Child Objects"
                        AddSecurityInfoToCollection( _
                                   strAceType, _
                                   strPermissionNameToLog, _
                                   objACE.Trustee, _
                                   strTrusteeName, _
                                   strInheritedFrom, _
                                   listToKeepRecordsOfSeciurityInfoObjects)
                        strPermissionNameToLog = "Delete All Child Objects"
                        AddSecurityInfoToCollection( _
                                   strAceType, _
                                   strPermissionNameToLog, _
                                   objACE.Trustee, _
                                   strTrusteeName, _
                                   strInheritedFrom, _
                                   listToKeepRecordsOfSeciurityInfoObjects)
                    ElseIf Not lngTotalWriteAccessMaskAgg = 0 Or Not lngTotalCreateDeleteAccessMaskAgg = 0 Then
                        ' For example, take a trustee with two extended rights and a mask of 17
                        ' with no object type: read-property (16) plus create-child (1). Read All
                        ' Properties raised the aggregate to 16, the mask is not 1, 2 or 3, and 17
                        ' And 3 = 1 adds Create All Child Objects.
                        sngTotalAccessMask = objACE.AccessMask And (AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                        If sngTotalAccessMask <> 0 Then
                            If sngTotalAccessMask = 1 Then
                                strPermissionNameToLog = "Create All Child Objects"
                                AddSecurityInfoToCollection( _
                                         strAceType, _
                                         strPermissionNameToLog, _
                                         objACE.Trustee, _
                                         strTrusteeName, _
                                         strInheritedFrom, _
                                         listToKeepRecordsOfSeciurityInfoObjects)
                            ElseIf sngTotalAccessMask = 2 Then
                                strPermissionNameToLog = "Delete All Child Objects"
                                AddSecurityInfoToCollection( _
                                          strAceType, _
                                          strPermissionNameToLog, _
                                          objACE.Trustee, _
                                          strTrusteeName, _
                                          strInheritedFrom, _
                                          listToKeepRecordsOfSeciurityInfoObjects)
                            ElseIf sngTotalAccessMask = 3 Then
                                strPermissionNameToLog = "Create All Child Objects"
                                AddSecurityInfoToCollection( _
                                           strAceType, _
                                           strPermissionNameToLog, _
                                           objACE.Trustee, _
                                           strTrusteeName, _
                                           strInheritedFrom, _
                                           listToKeepRecordsOfSeciurityInfoObjects)
                                strPermissionNameToLog = "Delete All Child Objects"
                                AddSecurityInfoToCollection( _
                                           strAceType, _
                                           strPermissionNameToLog, _
                                           objACE.Trustee, _
                                           strTrusteeName, _
                                           strInheritedFrom, _
                                           listToKeepRecordsOfSeciurityInfoObjects)

                            End If

                        End If
                    End If
                End If
                Err.Clear()
                ' Runs for every ACE of a trustee with more than one extended right, with or
                ' without an object type, after the mask checks above.
                Call AddSecurityInfoForReadOrWriteGuid(strAceType, objACE, strTrusteeName, strInheritedFrom, listToKeepRecordsOfSeciurityInfoObjects)
            End If

            ' Owner, permission and subtree rights are checked for every nonzero mask, whichever
            ' branch ran above. A Full Control ACE never reaches these checks.
            If (objACE.AccessMask And AccessRights.ADS_RIGHT_WRITE_OWNER) = AccessRights.ADS_RIGHT_WRITE_OWNER Then
                strPermissionNameToLog = "Modify Owner"
                AddSecurityInfoToCollection( _
                        strAceType, _
                        strPermissionNameToLog, _
                        objACE.Trustee, _
                        strTrusteeName, _
                        strInheritedFrom, _
                        listToKeepRecordsOfSeciurityInfoObjects)
            End If

            'Check for change permissions permission
            If ((objACE.AccessMask And AccessRights.ADS_RIGHT_WRITE_DAC) = AccessRights.ADS_RIGHT_WRITE_DAC) Then
                strPermissionNameToLog = "Modify Permissions"
                AddSecurityInfoToCollection( _
                         strAceType, _
                         strPermissionNameToLog, _
                         objACE.Trustee, _
                         strTrusteeName, _
                         strInheritedFrom, _
                         listToKeepRecordsOfSeciurityInfoObjects)
            End If

            ' Delete Subtree is the last check, so for any ACE it is the last entry added to the
            ' list.
            If ((objACE.AccessMask And AccessRights.ADS_RIGHT_DS_DELETE_TREE) = AccessRights.ADS_RIGHT_DS_DELETE_TREE) Then
                strPermissionNameToLog = "Delete Subtree"
                AddSecurityInfoToCollection( _
                         strAceType, _
                         strPermissionNameToLog, _
                         objACE.Trustee, _
                         strTrusteeName, _
                         strInheritedFrom, _
                         listToKeepRecordsOfSeciurityInfoObjects)

            End If
        End If

    End Function

    ''' <summary>
    ''' Adds msWMI-Rule create and delete entries when the ACE's object type equals one fixed GUID
    ''' string. The comparison is exact, so the object type must be in the same upper-case braced
    ''' form.
    ''' </summary>
    Private Sub AddSecurityInfoForReadOrWriteGuid(ByRef strAceType As String, _
                ByRef objACE As Object, ByRef strTrusteeName As String, _
                ByRef strInheritedFrom As String, _
                ByRef listToKeepRecordsOfSeciurityInfoObjects As List(Of AccessControlEntry))
        If objACE.ObjectType = UCase("{3C7E6F83-DD0E-481B-A0C2-74CD96EF2A66}") Then
            ' The two bits are tested separately, so a mask holding both gives one create entry
            ' and one delete entry.
            If (objACE.AccessMask And AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                Dim strPermissionNameToLog As String = "Create msWMI-Rule Object"
                AddSecurityInfoToCollection( _
                            strAceType, _
                            strPermissionNameToLog, _
                            objACE.Trustee, _
                            strTrusteeName, _
                            strInheritedFrom, _
                            listToKeepRecordsOfSeciurityInfoObjects)
            End If
            If (objACE.AccessMask And AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                Dim strPermissionNameToLog As String = "Delete msWMI-Rule Object"
                AddSecurityInfoToCollection( _
                            strAceType, _
                            strPermissionNameToLog, _
                            objACE.Trustee, _
                            strTrusteeName, _
                            strInheritedFrom, _
                            listToKeepRecordsOfSeciurityInfoObjects)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the controller's cancel event. Because the field is WithEvents, the handler follows
    ''' whichever controller the field currently holds.
    ''' </summary>
    Private Sub cancel() Handles objProcessingDlg.onReportCollectionCanceled
        m_bBoolCollStop = True
    End Sub

#End Region

End Class
End Namespace
