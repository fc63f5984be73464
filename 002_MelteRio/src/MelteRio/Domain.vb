' Collects domain-level directory reports. Callers set the connection and path properties, then
' call CollectData or CollectPermissionsReportData. Each of those stores the request in fields,
' builds a domain-qualified user name, and shows a ReportProgressController with this object as
' its data collector. PrepareReport reads those shared fields and, for three report IDs, first
' makes sure tblADEnum holds objects of the requested classes for the target host. It then
' dispatches on the report ID or the permissions sub-type, closes the dialog, and records a
' collection status. Because PrepareReport depends on fields and on the controller that the
' Collect methods set, one of them must run first.
#Region " Option Statements "

Option Explicit On

#End Region

#Region " Imports "

Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Management
Imports System.DirectoryServices
Imports ActiveDirectory

#End Region

Namespace MelteRio
<ProgId("Domain_NET.Domain")> _
Partial Public Class Domain

#Region " Constants Declaration "

    Private Const DomainLabel As String = "Domain"
    ''' <summary>
    ''' Passed as the source name to DirectoryUtilities.WriteToLog when the lookup helpers below
    ''' trap an error.
    ''' </summary>
    Private Const DomainCaption As String = "Domain"


    'report types
    Private Const PermissionsReportType As Short = 4

    ' FSMO Roles
    Private Const RidMasterRoleName As String = "RIDMasterFSMO"
    Private Const PdcEmulatorRoleName As String = "PDCEmulatorFSMO"
    Private Const InfrastructureMasterRoleName As String = "InfrastructureMasterFSMO"
    Private Const SchemaMasterRoleName As String = "SchemaMasterFSMO"
    Private Const DomainNamingMasterRoleName As String = "DomainNamingMasterFSMO"
    Private Const PartitionsContainerName As String = "PartitionsContainer"

#End Region

#Region " Class Level Variables "

    'local copies
    Private _appPath As String
    ''' <summary>
    ''' May hold a bare account name or one already prefixed with a domain and a backslash; the
    ''' Collect methods treat these two forms differently.
    ''' </summary>
    Private _connectAsUser As String
    Private _domainName As String
    Private _password As String
    Private _hostName As String
    Private _errorLogFile As String
    Private _classNames As Object
    Private ClassName As String
    Private _reportName As String
    Private _adEnumerationDbName As String
    Private _reportDbName As String
    Private _domainNameDnsFormat As String
    Private _windowHandle As Integer
    ''' <summary>
    ''' Built by the Collect methods. With _domainName "CORP" and _connectAsUser "admin" it becomes
    ''' "CORP\admin". With _connectAsUser "CORP\admin" it is copied unchanged. It is left as it was
    ''' if either value is blank.
    ''' </summary>
    Private _qualifiedUserName As String
    ''' <summary>
    ''' Reset to False at the start of every collection. PrepareReport counts the run as complete
    ''' only while this is still False.
    ''' </summary>
    Private EndOfRecords As Boolean
    Private _collectionComplete As Boolean
    Private _permissionsReportType As Short
    Private _scanOption As Short
    Private _containerDnList As Object
    Private _includeChildContainers As Object
    Private _containerEnumLevel As Object
    ''' <summary>
    ''' Database name handed to the status and header routines at the end of PrepareReport. It is
    ''' the report DB for ordinary reports and the error-status DB for permissions reports.
    ''' </summary>
    Private _errorSource As String
    ''' <summary>
    ''' PrepareReport and the enumeration methods call this controller without a Nothing check, so
    ''' it must be assigned before they run.
    ''' </summary>
    Private WithEvents objProcessingDlg As ReportProgressController

#Region " Domain Report Names "

    ''' <summary>
    ''' Values matched against _reportName in PrepareReport. Only General, Trusts and
    ''' DomainControllers require tblADEnum to be populated before collecting.
    ''' </summary>
    Private Const GeneralReportId As String = "DomainReport1"
    Private Const ManagedByReportId As String = "DomainReport2"
    Private Const ObjectReportId As String = "DomainReport3"
    Private Const SecurityReportId As String = "DomainReport4"
    Private Const AuditingReportId As String = "DomainReport5"
    Private Const GroupPolicyReportId As String = "DomainReport6"
    Private Const DelegatedPermissionsReportId As String = "DomainReport7"
    Private Const TrustsReportId As String = "DomainReport8"
    Private Const DomainControllersReportId As String = "DomainReport9"

#End Region

    ''' <summary>
    ''' Compared with PermissionsReportType (4). It chooses between dispatching on the report ID and
    ''' dispatching on _permissionsReportType.
    ''' </summary>
    Private _reportType As Short
    Private _tableName As String
    ''' <summary>
    ''' Used for enumeration, for the sessions of the standard security, auditing and delegation
    ''' reports, and for the collection status. _hostName is used only for sessions in permissions
    ''' reports.
    ''' </summary>
    Private _targetHostName As String
    ''' <summary>
    ''' May arrive as "prefix-customId". RunQuickReportEnumeration overwrites it with the prefix
    ''' alone.
    ''' </summary>
    Private _quickReportId As String
    Private _isFromQuickReport As Boolean
    Private _appInstallFolderPath As String

#End Region

#Region " Write-only Properties "
    Public WriteOnly Property TargetHostName() As String
        Set(ByVal Value As String)
            _targetHostName = Value
        End Set
    End Property

    Public WriteOnly Property ProcessingDialogObject() As Object
        Set(ByVal Value As Object)
            ' CType raises InvalidCastException for any object that is not a
            ' ReportProgressController. Assigning Nothing leaves the field empty, and CollectData
            ' then creates its own controller.
            objProcessingDlg = CType(Value, ReportProgressController)
        End Set
    End Property

#End Region

#Region " Read-write Properties "

    Public Property AppInstallFolderPath() As String

        Get
            Return Me._appInstallFolderPath
        End Get

        Set(ByVal Value As String)
            Me._appInstallFolderPath = Value
        End Set

    End Property

    Public Property AppPath() As String
        Get
            Return _appPath
        End Get
        Set(ByVal strValue As String)
            _appPath = strValue
            ' Also writes the shared DirectoryConstants.gstrAppPath, so every reader of that
            ' global sees the new path.
            DirectoryConstants.gstrAppPath = strValue
        End Set
    End Property

    Public WriteOnly Property ErrorLogFile() As String
        Set(ByVal Value As String)
            _errorLogFile = Value
        End Set
    End Property

    Public WriteOnly Property HostName() As String
        Set(ByVal strValue As String)
            _hostName = strValue
        End Set
    End Property

    Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal strValue As String)
            _password = strValue
        End Set
    End Property

    Public WriteOnly Property DomainName() As String
        Set(ByVal strValue As String)
            _domainName = strValue
        End Set
    End Property

    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal strValue As String)
            _connectAsUser = strValue
        End Set
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Returns True and fills strADsPath with the stored ADsPath of the first tblADEnum row
    ''' matching the host and class name. Otherwise it returns False with strADsPath empty,
    ''' including when the connection, the query or any step raises an error.
    ''' </summary>
    Private Function TryGetObjectAdsPath(ByVal strADEnumDB As String, ByVal strHostName As String, ByVal strClassName As String, ByRef strADsPath As String) As Boolean

        On Error GoTo LOCAL_ERROR_HANDLER

        Dim blnADsPathFound As Boolean
        Dim strSQL As String
        Dim adoConn As Object
        Dim rsADEnum As Object

        adoConn = Nothing
        rsADEnum = Nothing

        blnADsPathFound = False

        strADsPath = String.Empty

        If DirectoryUtilities.OpenConnection(adoConn, strADEnumDB) Then

            ' Both values go through DirectoryUtilities.Quotes before being joined into the SQL
            ' text.
            strSQL = "SELECT [ADsPath] FROM [tblADEnum] WHERE [HostName] = " & DirectoryUtilities.Quotes(strHostName) & " And [ClassName] = " & DirectoryUtilities.Quotes(strClassName)

            ' The cursor is forward-only and read-only, and only the current row is read. If
            ' several rows match, the first one returned is used.
            If DirectoryUtilities.OpenRecordSet(rsADEnum, strSQL, adoConn, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly, DirectoryConstants.CursorLocation.adUseServer) Then

                If Not rsADEnum.EOF Then
                    strADsPath = CType(rsADEnum("ADspath").Value, String)
                    blnADsPathFound = True
                End If

            End If

        End If

CLEAN_UP:
        ' Reached on both the success path and the error path, so the recordset and connection are
        ' closed either way.
        Call DirectoryUtilities.CloseRecordset(rsADEnum, True)
        Call DirectoryUtilities.CloseConnection(adoConn)
        TryGetObjectAdsPath = blnADsPathFound
        Exit Function

LOCAL_ERROR_HANDLER:
        ' Logged under the name "GetObjectADsPath". Resume then continues at CLEAN_UP, which
        ' returns False.
        Call DirectoryUtilities.WriteToLog(Err.Number, Err.Description, DomainCaption, "GetObjectADsPath")
        blnADsPathFound = False
        Resume CLEAN_UP

    End Function

    ''' <summary>
    ''' Opens the object at strADsPath and walks its children. It returns True with the NETBIOS name
    ''' of the first child whose systemFlags has bit value 2 set and whose dnsRoot matches
    ''' strDNSRootValue. If no child matches or any error occurs, it returns False with an empty
    ''' name.
    ''' </summary>
    Private Function FindNetbiosDomainName(ByVal strADsPath As String, ByVal strHostName As String, ByVal strClassName As String, ByVal strDNSRootValue As String, ByRef strNetbiosDomainName As String, ByRef adoRemoteADS As Object) As Boolean

        On Error GoTo LOCAL_ERROR_HANDLER

        Dim ADsPrntObj As Object
        Dim ADsChildObj As Object
        Dim blnNetbiosValueFound As Boolean
        Dim strDNSRoot As String
        Dim lngSystemFlags As Integer

        blnNetbiosValueFound = False
        strNetbiosDomainName = String.Empty

        ' adoRemoteADS is passed through by reference, so any change ADsOpenObject makes to it
        ' reaches the caller.
        If DirectoryUtilities.ADsOpenObject(strADsPath, strHostName, strClassName, ADsPrntObj, adoRemoteADS) Then

            For Each ADsChildObj In ADsPrntObj
                ' Loads the three attributes into the property cache in one call before the Get
                ' calls below read them.
                ADsChildObj.GetInfoEx(New Object() {"dnsRoot", "nETBIOSName", "systemFlags"}, 0)
                lngSystemFlags = ADsChildObj.Get("systemFlags")
                If (lngSystemFlags And 2) = 2 Then
                    strDNSRoot = String.Empty
                    strDNSRoot = Trim(CType(ADsChildObj.Get("dnsRoot"), String))
                    ' The match ignores case, and only the child's value is trimmed. A child
                    ' dnsRoot of " Corp.Example.com " matches "corp.example.com", but a caller
                    ' value with spaces around it does not match.
                    If LCase(strDNSRootValue) = LCase(strDNSRoot) Then
                        strNetbiosDomainName = CType(ADsChildObj.Get("nETBIOSName"), String)
                        blnNetbiosValueFound = True
                        Exit For
                    End If
                End If
            Next ADsChildObj

        End If

CLEAN_UP:
        ADsPrntObj = Nothing
        ADsChildObj = Nothing
        FindNetbiosDomainName = blnNetbiosValueFound
        Exit Function

LOCAL_ERROR_HANDLER:
        Call DirectoryUtilities.WriteToLog(Err.Number, Err.Description, DomainCaption, "GetNetbiosDomainName")
        blnNetbiosValueFound = False
        Resume CLEAN_UP

    End Function

#Region " CollectData() Method "

    ''' <summary>
    ''' Records the report request in fields, qualifies the user name, and shows the progress dialog
    ''' with this object as its data collector. It reuses a controller or dialog that is already
    ''' assigned and creates only what is missing.
    ''' </summary>
    Public Sub CollectData(ByRef strReportID As String, ByRef iReportType As Short, ByRef varClassName As Object, ByRef strADEnumerationDBName As String, ByRef strReportDBName As String, ByRef strReportTableName As String, ByRef lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean)

        ' With Resume Next, a failing statement is skipped and the rest of the method still runs,
        ' so a failed step here does not stop the dialog from being shown.
        On Error Resume Next

        Dim objProcDlg As ProgressDialog

        _classNames = varClassName

        If Not IsNothing(varClassName) Then
            ' Only the first class name is kept in ClassName. The full list stays in _classNames
            ' for RunDirectoryEnumeration.
            ClassName = varClassName(0)
        End If

        _reportName = strReportID
        _adEnumerationDbName = strADEnumerationDBName
        _reportDbName = strReportDBName
        _windowHandle = lngWndHandle
        EndOfRecords = False

        _collectionComplete = False

        _errorSource = _reportDbName

        _reportType = iReportType
        _tableName = strReportTableName


        ' Both the user and the domain must be non-blank for _qualifiedUserName to be rebuilt.
        ' Otherwise it keeps whatever value a previous run left in it.
        If (Len(Trim(_connectAsUser)) <> 0) And (Len(Trim(_domainName)) <> 0) Then

            If (Not _connectAsUser.Contains("\")) Then
                _qualifiedUserName = _domainName & "\" & _connectAsUser
            Else
                _qualifiedUserName = _connectAsUser
            End If

        End If

        If (objProcessingDlg Is Nothing) Then
            objProcessingDlg = New ReportProgressController()
        End If

        If (objProcessingDlg.ProgressDialog Is Nothing) Then
            objProcDlg = New ProgressDialog
            objProcessingDlg.ProgressDialog = objProcDlg
        End If

        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowCancelButton(True)
        ' The Cancel button is made visible but starts disabled. PrepareReport also disables it
        ' when it begins.
        objProcessingDlg.CancelButtonEnabled = False
        objProcessingDlg.ShowDialog(IsScheduleMode)

CLEAN_UP:
        objProcDlg = Nothing
        Exit Sub

LOCAL_ERROR_HANDLER:
        MsgBox(Err.Description, , "DataCOM CollecData - Error")
        Resume CLEAN_UP

    End Sub

#End Region

#Region " CollectPermissionsReportData() Method "

    ''' <summary>
    ''' Permissions-report counterpart of CollectData. It also stores the permissions sub-type, scan
    ''' option and container settings, and it takes the error-status database as _errorSource.
    ''' </summary>
    Public Sub CollectPermissionsReportData(ByVal strReportID As String, ByVal iReportType As Short, ByVal iPermissionsReportType As Short, ByRef varClassName As Object, ByVal strADEnumerationDBName As String, ByVal strReportDBName As String, ByVal strReportTableName As String, ByVal strReportErrorStatusInfoDbName As Object, ByVal iScanOption As Short, ByVal varContainerDNList As Object, ByVal varIncludeChildContainers As Object, ByVal varContainerEnumLevel As Object, ByVal lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean)

        On Error Resume Next

        Dim objProcDlg As ProgressDialog

        _classNames = varClassName

        ' ClassName is taken from varClassName(0) only when an array was passed. A single
        ' non-array value leaves ClassName unchanged.
        If (IsArray(varClassName)) Then
            If (Not IsNothing(varClassName)) Then
                ClassName = varClassName(0)
            End If
        End If

        _reportName = strReportID
        _adEnumerationDbName = strADEnumerationDBName
        _reportDbName = strReportDBName
        _windowHandle = lngWndHandle
        EndOfRecords = False

        _collectionComplete = False

        _errorSource = strReportErrorStatusInfoDbName

        _scanOption = iScanOption
        _reportType = iReportType
        _permissionsReportType = iPermissionsReportType
        _tableName = strReportTableName

        If (Len(Trim(_connectAsUser)) <> 0) And (Len(Trim(_domainName)) <> 0) Then

            If (Not _connectAsUser.Contains("\")) Then
                _qualifiedUserName = _domainName & "\" & _connectAsUser
            Else
                _qualifiedUserName = _connectAsUser
            End If

        End If

        _containerDnList = varContainerDNList
        _includeChildContainers = varIncludeChildContainers
        _containerEnumLevel = varContainerEnumLevel

        If (Len(Trim(_connectAsUser)) <> 0) And (Len(Trim(_domainName)) <> 0) Then

            If (Not _connectAsUser.Contains("\")) Then
                _qualifiedUserName = _domainName & "\" & _connectAsUser
            Else
                _qualifiedUserName = _connectAsUser
            End If

        End If

        ' A new controller and dialog are always created here, replacing any controller set
        ' through ProcessingDialogObject or an earlier run.
        objProcessingDlg = New ReportProgressController

        objProcDlg = New ProgressDialog
        objProcessingDlg.ProgressDialog = objProcDlg

        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.CancelButtonEnabled = False
        objProcessingDlg.ShowDialog(IsScheduleMode)

CLEAN_UP:
        Exit Sub

LOCAL_ERROR_HANDLER:
        MsgBox(Err.Description, , "DataCOM CollecData - Error")
        Resume CLEAN_UP

    End Sub

#End Region

    Public Property IsFromQuickReport() As Boolean
        Get
            Return _isFromQuickReport
        End Get
        Set(ByVal value As Boolean)
            _isFromQuickReport = value
        End Set
    End Property

    Public Property QuickReportID() As String
        Get
            Return _quickReportId
        End Get
        Set(ByVal value As String)
            _quickReportId = value
        End Set
    End Property

#Region "PrepareReport() Method"

    ''' <summary>
    ''' Runs the collection stored by the Collect methods. It first prepares tblADEnum where needed,
    ''' then collects only if that step succeeded. The dialog is then closed, and the status is
    ''' recorded whether or not data was collected.
    ''' </summary>
    Public Sub PrepareReport()
        Dim blnAllowContinue As Boolean
        Dim blnSessionEstablished As Boolean
        Dim strReportName As String

        objProcessingDlg.EnableCancelButton(False)  'Disable cancel button
        objProcessingDlg.SetReportDescription("Preparing to collect report...")

        ' blnAllowContinue is set on every branch. For the three enumeration-based reports it
        ' holds the result of the enumeration, and for all other reports it is True.
        If (_reportType <> PermissionsReportType) Then

            If (Not _isFromQuickReport) Then
                If ((_reportName = TrustsReportId) Or (_reportName = DomainControllersReportId) Or (_reportName = GeneralReportId)) Then
                    blnAllowContinue = RunDirectoryEnumeration()
                Else
                    blnAllowContinue = True
                End If
            Else
                ' Quick reports fill tblADEnum through their own query path instead of the full
                ' directory enumeration.
                If ((_reportName = TrustsReportId) Or (_reportName = DomainControllersReportId) Or (_reportName = GeneralReportId)) Then
                    blnAllowContinue = RunQuickReportEnumeration()
                Else
                    blnAllowContinue = True
                End If
            End If

        ElseIf (_reportType = PermissionsReportType) Then
            blnAllowContinue = True
        End If

        If (blnAllowContinue = True) Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            If (_reportType <> PermissionsReportType) Then

                'Get the report name
                strReportName = GetReportName(_reportName)

                'Collect data based on the report ID
                Select Case _reportName
                    Case GeneralReportId
                        GetDomainGeneralProp(_adEnumerationDbName, _reportDbName, _qualifiedUserName)
                    Case ManagedByReportId
                        GetDomainManagedBy(_adEnumerationDbName, _reportDbName, _qualifiedUserName)
                    Case ObjectReportId
                        LoadDomainProperties(_adEnumerationDbName, _reportDbName, _qualifiedUserName)
                    Case SecurityReportId
                        ' The session uses the user with the domain prefixed, unless it already
                        ' holds one. It is removed only if it was established.
                        If (Not IsNothing(_connectAsUser)) Then
                            blnSessionEstablished = DirectoryUtilities.EstablishSession(_targetHostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password))
                        End If
                        CollectAccessRights(_adEnumerationDbName, _reportDbName, _qualifiedUserName)
                        If (Not IsNothing(_connectAsUser)) Then
                            If (blnSessionEstablished) Then
                                DirectoryUtilities.RemoveSession(_targetHostName)
                            End If
                        End If
                    Case AuditingReportId
                        If (Not IsNothing(_connectAsUser)) Then
                            blnSessionEstablished = DirectoryUtilities.EstablishSession(_targetHostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password))
                        End If
                        CollectAuditEntries(_adEnumerationDbName, _reportDbName, _qualifiedUserName)
                        If (Not IsNothing(_connectAsUser)) Then
                            If (blnSessionEstablished) Then
                                DirectoryUtilities.RemoveSession(_targetHostName)
                            End If
                        End If
                    Case GroupPolicyReportId
                        CollectGpoLinks(_adEnumerationDbName, _reportDbName, _qualifiedUserName)
                    Case DelegatedPermissionsReportId
                        If (Not IsNothing(_connectAsUser)) Then
                            blnSessionEstablished = DirectoryUtilities.EstablishSession(_targetHostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password))
                        End If
                        CollectDelegatedTasks(_adEnumerationDbName, _reportDbName, _qualifiedUserName)
                        If (Not IsNothing(_connectAsUser)) Then
                            If (blnSessionEstablished) Then
                                DirectoryUtilities.RemoveSession(_targetHostName)
                            End If
                        End If
                    Case TrustsReportId
                        CollectTrustInformation(_adEnumerationDbName, _reportDbName, _qualifiedUserName)
                    Case DomainControllersReportId
                        CollectDomainControllerReport(_adEnumerationDbName, _reportDbName, _qualifiedUserName)
                End Select

            Else

                ' Sub-type 1 collects access rights and sub-type 2 collects audit entries. Any
                ' other value collects nothing, but the status and header are still saved.
                Select Case _permissionsReportType

                    Case 1

                        If (Not IsNothing(_connectAsUser)) Then
                            ' Permissions reports open their session against _hostName rather than
                            ' _targetHostName. RemoveSession below uses the same host.
                            blnSessionEstablished = DirectoryUtilities.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password))
                        End If
                        CollectAccessRights(_adEnumerationDbName, _reportDbName, _qualifiedUserName)
                        If (Not IsNothing(_connectAsUser)) Then
                            If (blnSessionEstablished) Then
                                DirectoryUtilities.RemoveSession(_hostName)
                            End If
                        End If

                    Case 2

                        If (Not IsNothing(_connectAsUser)) Then
                            blnSessionEstablished = DirectoryUtilities.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password))
                        End If
                        CollectAuditEntries(_adEnumerationDbName, _reportDbName, _qualifiedUserName)

                        If (Not IsNothing(_connectAsUser)) Then
                            If (blnSessionEstablished) Then
                                DirectoryUtilities.RemoveSession(_hostName)
                            End If
                        End If


                End Select

            End If

        End If


        ' The dialog is closed before the status is written, whether or not collection ran.
        objProcessingDlg.CloseDialog()

        ' A run whose enumeration failed still counts as complete here, because only EndOfRecords
        ' decides the status.
        If (EndOfRecords = False) Then
            _collectionComplete = True
        End If

        Dim strStatus As String = "D"

        If (_collectionComplete = False) Then
            strStatus = "C"
        End If

        ' Writes "D" when _collectionComplete is True and "C" otherwise.
        Call DirectoryUtilities.SetReportCollectionStatus(_domainName, _targetHostName, _reportName, strReportName, _errorSource, strStatus)

        If (_reportType = PermissionsReportType) Then
            ' Only permissions reports also store header information, keyed by the same
            ' error-source database and host.
            DirectoryUtilities.SavePermissionsReportHeaderInfo(_errorSource, _domainName, _targetHostName, _reportName, _reportDbName)
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

    End Sub
#End Region

#Region " RunDirectoryEnumeration() "
    ''' <summary>
    ''' Checks each requested class in tblADEnum for the target host and enumerates any class with
    ''' no rows. It returns False as soon as a class still has no rows after enumerating, or if any
    ''' error occurs. It returns True when _classNames is Nothing.
    ''' </summary>
    Private Function RunDirectoryEnumeration() As Boolean

        On Error GoTo LOCAL_ERROR_HANDLER

        Dim iCount As Short
        Dim lngRecordCount As Integer
        Dim lngHiddenwndHandle As Integer
        Dim blnIsSuccess As Boolean

        blnIsSuccess = True

        'Get the handle of the hidden window
        lngHiddenwndHandle = objProcessingDlg.GetHiddenTextBoxHWND

        Dim objADEnum_COM

        If (Not IsNothing(_classNames)) Then
            ' _classNames is indexed late-bound from 0 to its upper bound, so it must be a
            ' zero-based array.
            For iCount = 0 To UBound(_classNames)

                lngRecordCount = DirectoryUtilities.GetRecordCount("tblADEnum", _adEnumerationDbName, "[HostName] = " & DirectoryUtilities.Quotes(_targetHostName) & " and " & "[ClassName] = " & DirectoryUtilities.Quotes(_classNames(iCount)))

                ' Rows already present for this host and class are reused, so repeated reports
                ' skip the enumeration.
                If (lngRecordCount = 0) Then
                    objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")
                    ' A new enumerator object is created for each class that needs it and is
                    ' released right after use.
                    objADEnum_COM = CreateObject("EVRENO60Support.ADInfo")
                    objADEnum_COM.ErrorLogFileName = _errorLogFile
                    objADEnum_COM.EnumObjects(Me._targetHostName, Me._qualifiedUserName, Me._password, Me._adEnumerationDbName, Me._reportName, Me._classNames(iCount), "LDAP://" & Me._targetHostName & "/RootDSE", lngHiddenwndHandle)
                    objADEnum_COM = Nothing
                End If

                If (lngRecordCount = 0) Then

                    lngRecordCount = DirectoryUtilities.GetRecordCount("tblADEnum", _adEnumerationDbName, "[HostName] = " & DirectoryUtilities.Quotes(_targetHostName) & " and " & "[ClassName] = " & DirectoryUtilities.Quotes(_classNames(iCount)))

                    ' A class that still has no rows after enumerating ends the loop, and classes
                    ' after it are not checked.
                    If (lngRecordCount = 0) Then
                        blnIsSuccess = False
                        Exit For
                    End If

                End If

            Next iCount
        End If


        objProcessingDlg.SetReportItemDescription(String.Empty)

CLEAN_UP:
        RunDirectoryEnumeration = blnIsSuccess
        objADEnum_COM = Nothing
        Exit Function

LOCAL_ERROR_HANDLER:
        blnIsSuccess = False
        Resume CLEAN_UP

    End Function
#End Region

#Region " RunQuickReportEnumeration() "
    ''' <summary>
    ''' For a "QCustom" id, it loads the saved query for the custom ID and enumerates each of its
    ''' attributes into tblADEnum. It returns True only if tblADEnum then has rows for the host and
    ''' ClassName. Any other id enumerates nothing, so it succeeds only if rows already exist.
    ''' </summary>
    Private Function RunQuickReportEnumeration() As Boolean

        Dim blnSuccess As Boolean
        Dim strFilter As String
        Dim strAttributes As String
        Dim strBaseDN As String
        Dim strCustomID As String
        Dim arrAttributeName() As String
        Dim arrIsSelected() As String
        Dim arrTemp() As String
        Dim i As Integer
        Dim iNonSelect As String
        Try
            strFilter = ""
            strAttributes = String.Empty
            strBaseDN = String.Empty
            iNonSelect = String.Empty
            strCustomID = String.Empty

            objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")

            ' For "QCustom-12", _quickReportId becomes "QCustom" and strCustomID becomes "12".
            ' Text after a second dash is dropped.
            If (_quickReportId.Contains("-")) Then
                arrTemp = _quickReportId.Split("-"c)
                _quickReportId = arrTemp(0)
                strCustomID = arrTemp(1)

            End If
            If (_quickReportId = "QCustom") Then
                Call DirectoryUtilities.GetCustomQueryDetailsFromDB(strCustomID, _reportName, strBaseDN, arrAttributeName, arrIsSelected, _appInstallFolderPath)
                strFilter = strBaseDN
                If Not arrAttributeName Is Nothing Then
                    For i = 0 To arrAttributeName.Length - 1
                        ' Selected attributes use 1 and the rest use 2. When cast to SearchScope
                        ' these are OneLevel and Subtree respectively.
                        If arrIsSelected(i) = True Then
                            iNonSelect = 1
                        Else
                            iNonSelect = 2
                        End If
                        ' These classes are filled by the full directory enumeration, which runs
                        ' once per attribute and whose result is ignored here. The count below
                        ' decides success.
                        If ((Me.ClassName = "NTDSServer") OrElse (Me.ClassName = "PartitionsContainer")) Then
                            Call RunDirectoryEnumeration()
                        ElseIf Me.ClassName = "TrustedDomain" Then
                            Call RunDirectoryEnumeration()

                        Else

                            DirectoryUtilities.EnumerateDirectoryStructure(arrAttributeName(i), _targetHostName, _domainName, _connectAsUser, _password, Me.ClassName, strBaseDN, CType(iNonSelect, DirectoryServices.SearchScope), _adEnumerationDbName, _quickReportId)
                        End If

                    Next
                End If

            End If
            ' Success is judged only by the row count for ClassName, not by the result of the
            ' enumeration calls above.
            Dim lngRecCount As Long = DirectoryUtilities.GetRecordCount("tblADEnum", _adEnumerationDbName, "[HostName] = " & DirectoryUtilities.Quotes(_targetHostName) & " and " & "[ClassName] = " & DirectoryUtilities.Quotes(Me.ClassName))
            If lngRecCount = 0 Then    ' if no objects enum, dnt proceed
                blnSuccess = False
                Exit Try
            End If

            blnSuccess = True

        Catch ex As Exception
            ' Any exception, including one from the custom-query lookup or the enumeration, makes
            ' the method return False.
            blnSuccess = False
        End Try

        Return blnSuccess
    End Function
#End Region

#End Region
End Class

End Namespace
