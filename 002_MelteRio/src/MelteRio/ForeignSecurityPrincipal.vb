' Collects and exports report data about foreign security principal objects in a directory for one
' reporting host. CollectData and CollectPermissionsReportData copy their arguments into the
' instance fields and build a domain-qualified user name. They then hand this instance to a
' ReportProgressController and show its progress dialog. PrepareReport reads those same fields and
' calls objProcessingDlg, so one of the two collect methods must have run before it. PrepareReport
' makes sure enumeration data is ready, dispatches to an export routine by report id (or, for
' object kind 4, by permissions report type), then closes the dialog and records a collection
' status.
Option Strict Off
Option Explicit On

Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ActiveDirectory

Namespace MelteRio
<ProgId("ForeignSecurityPrincipal_NET.ForeignSecurityPrincipal")>
Partial Public Class ForeignSecurityPrincipal

    '===============================================================================
    '     FILENAME:   foreignsecurityprincipal.CLS
    '  DESCRIPTION:   DataCOM to Collect Attributes of ForeignSecurityPrincipal Class
    '===============================================================================

    Private Const ReportBaseName As String = "ForeignSecurityPrincipal"
    Private Const ReportTitle = "Foreign Security Principals"   'Change the literal according to product name

    'Report Type Strings
    Private Const GeneralReportId As String = "ForeignSecurityPrincipalReport1"
    Private Const MemberOfReportId As String = "ForeignSecurityPrincipalReport2"
    Private Const ObjectReportId As String = "ForeignSecurityPrincipalReport3"
    Private Const SecurityReportId As String = "ForeignSecurityPrincipalReport4"
    Private Const AuditingReportId As String = "ForeignSecurityPrincipalReport5"
    ''' <summary>
    ''' The deleted-objects id also skips the enumeration check in PrepareReport.
    ''' </summary>
    Private Const DeletedObjectsReportId As String = "ForeignSecurityPrincipalReport6"


    Private _appPath As String
    Private _connectAsUser As String
    Private _domainName As String
    Private _password As String
    Private _hostName As String
    Private _errorLogFile As String
    Private _className As String
    Private _reportName As String
    Private _adEnumerationDbName As String
    Private _reportDbName As String
    Private _adObjectEnumerationDbName As String
    Private _wndHandle As Integer
    ''' <summary>
    ''' Domain-qualified account name passed to the export routines. It is assigned only when both
    ''' the connect-as user and the domain are non-blank; otherwise it keeps its previous value.
    ''' </summary>
    Private _userName As String
    ''' <summary>
    ''' Reset to False at the start of each collection and read at the end of PrepareReport to
    ''' choose the stored status.
    ''' </summary>
    Private _cancelRequested As Boolean
    Private _reportIncomplete As Boolean
    ''' <summary>
    ''' Selects the permissions dispatch in PrepareReport: 1 runs the security routines, 2 the
    ''' auditing routines, and any other value exports nothing.
    ''' </summary>
    Private _permissionsReportType As Short
    ''' <summary>
    ''' For permissions runs, 0 depends on the enumerated tblADEnum data, while 1 instead requires
    ''' all three container fields below to be non-Nothing.
    ''' </summary>
    Private _scanOption As Short
    ''' <summary>
    ''' Held as Object and passed on unchanged. PrepareReport only checks that each of the three is
    ''' not Nothing before a container scan.
    ''' </summary>
    Private _containerDnList As Object
    Private _includeChildContainers As Object
    Private _containerEnumLevel As Object
    ''' <summary>
    ''' Database name passed to the status and header writers: the report database when CollectData
    ''' started the run, or the separate error-status database when CollectPermissionsReportData
    ''' did.
    ''' </summary>
    Private _errorSource As String
    Private WithEvents objProcessingDlg As ReportProgressController
    ''' <summary>
    ''' Value 4 sends PrepareReport down the permissions path; every other value uses the report-id
    ''' dispatch.
    ''' </summary>
    Private _objectKind As Short
    Private _tableName As String
    ''' <summary>
    ''' Used only by CollectQueryReportData to verify enumeration results, where
    ''' EnsureDirectoryDataCollected matches on _hostName instead. Quick reports therefore need it
    ''' set.
    ''' </summary>
    Private _targetHostName As String
    Private _quickReportId As String
    Private _isFromQuickReport As Boolean
    Private _appInstallFolderPath As String

    Public Property IsFromQuickReport() As Boolean
        Get
            IsFromQuickReport = _isFromQuickReport
        End Get
        Set(ByVal Value As Boolean)
            _isFromQuickReport = Value
        End Set
    End Property

    Public Property QuickReportID() As String
        Get
            QuickReportID = _quickReportId
        End Get
        Set(ByVal Value As String)
            _quickReportId = Value
        End Set
    End Property

    Public WriteOnly Property TargetHostName() As String
        Set(ByVal Value As String)
            _targetHostName = Value
        End Set
    End Property

    Public Property AppInstallFolderPath() As String
        Get
            AppInstallFolderPath = _appInstallFolderPath
        End Get
        Set(ByVal Value As String)
            _appInstallFolderPath = Value
        End Set
    End Property

    Public Property AppPath() As String
        Get
            AppPath = _appPath
        End Get
        Set(ByVal Value As String)
            _appPath = Value
            ' The path is also copied into DirectoryConstants.gstrAppPath, so code reading that
            ' shared member sees the value last assigned here.
            DirectoryConstants.gstrAppPath = Value
        End Set
    End Property


    Public WriteOnly Property ErrorLogFile() As String
        Set(ByVal Value As String)
            _errorLogFile = Value
        End Set
    End Property

    Public WriteOnly Property HostName() As String
        Set(ByVal Value As String)
            _hostName = Value
        End Set
    End Property

    Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal Value As String)
            _password = Value
        End Set
    End Property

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


    Public Sub CollectData(ByRef strReportID As String, ByRef iReportType As Short, ByRef strClassName As String, ByRef strADEnumerationDBName As String, ByRef strOUReportDBName As String, ByRef strReportTableName As String, ByRef lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean, Optional ByRef strADObjectEnumerationDBName As String = "")

        ' Errors jump to ErrorHandler, which logs in schedule mode or shows a message box
        ' otherwise, then resumes at CleanUp so the call returns normally.
        On Error GoTo ErrorHandler

        _className = strClassName
        _reportName = strReportID
        _adEnumerationDbName = strADEnumerationDBName
        _reportDbName = strOUReportDBName
        _adObjectEnumerationDbName = strADObjectEnumerationDBName
        _wndHandle = lngWndHandle

        _cancelRequested = False
        _reportIncomplete = False


        _errorSource = _reportDbName
        _objectKind = iReportType
        _tableName = strReportTableName

        ' The account is qualified only when both user and domain are non-blank, and a name
        ' already containing a backslash is kept as given. For example, domain EXAMPLE with user
        ' admin gives EXAMPLE\admin. Trim turns Nothing into an empty string, so unset properties
        ' count as blank.
        If Not (Len(Trim(_connectAsUser)) = 0) And Not (Len(Trim(_domainName)) = 0) Then
            If Not _connectAsUser.Contains("\") Then
                Me._userName = _domainName & "\" & _connectAsUser
            Else
                Me._userName = _connectAsUser
            End If
        End If

        ' A new controller is created on each call and kept in objProcessingDlg, which
        ' PrepareReport later uses to update and close the dialog.
        objProcessingDlg = New ReportProgressController

        Dim objProcessingDlgForm As New ProgressDialog
        objProcessingDlg.ProgressDialog = objProcessingDlgForm
        ' Passing Me gives the controller a reference to this instance while the dialog is shown.
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowCancelButton(True)
        ' The cancel button is visible but starts disabled; PrepareReport disables it again while
        ' preparation runs.
        objProcessingDlg.CancelButtonEnabled = False
        ' The schedule-mode flag is forwarded to the controller; the same flag chooses between log
        ' and message box in ErrorHandler.
        objProcessingDlg.ShowDialog(IsScheduleMode)

CleanUp:
        objProcessingDlgForm = Nothing

        Exit Sub

ErrorHandler:
        If IsScheduleMode Then DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "ForeignSecurityPrincipal", "CollectData") Else MsgBox(Err.Description, MsgBoxStyle.OkOnly, "DataCOM CollecData - Error")
        Resume CleanUp

    End Sub

    Public Sub CollectPermissionsReportData(ByVal strReportID As String, ByVal iReportType As Short, ByVal iPermissionsReportType As Short, ByRef varClassName As Object, ByVal strADEnumerationDBName As String, ByVal strReportDBName As String, ByVal strReportTableName As String, ByVal strReportErrorStatusInfoDbName As Object, ByVal iScanOption As Short, ByVal varContainerDNList As Object, ByVal varIncludeChildContainers As Object, ByVal varContainerEnumLevel As Object, ByVal lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean)

        ' Any failing statement is skipped and execution carries on, so the progress dialog is
        ' still shown even if, say, the class name conversion fails. Nothing is reported.
        On Error Resume Next

        ' varClassName arrives as Object and is converted to String implicitly under Option Strict
        ' Off.
        _className = varClassName
        _reportName = strReportID
        _adEnumerationDbName = strADEnumerationDBName
        _reportDbName = strReportDBName


        _wndHandle = lngWndHandle

        _cancelRequested = False
        _reportIncomplete = False

        ' Unlike CollectData, this path gives the status and header writers the error-status
        ' database name rather than the report database.
        _errorSource = strReportErrorStatusInfoDbName

        _scanOption = iScanOption
        _objectKind = iReportType
        _permissionsReportType = iPermissionsReportType
        _tableName = strReportTableName

        If Not (Len(Trim(_connectAsUser)) = 0) And Not (Len(Trim(_domainName)) = 0) Then
            If Not _connectAsUser.Contains("\") Then
                _userName = _domainName & "\" & _connectAsUser
            Else
                _userName = _connectAsUser
            End If
        End If


        ' These three values are only checked for Nothing, and only when _scanOption is 1.
        _containerDnList = varContainerDNList
        _includeChildContainers = varIncludeChildContainers
        _containerEnumLevel = varContainerEnumLevel


        If Not (Len(Trim(_connectAsUser)) = 0) And Not (Len(Trim(_domainName)) = 0) Then
            If Not _connectAsUser.Contains("\") Then '' Means the user is an netbios user
                Me._userName = _domainName & "\" & _connectAsUser
            End If
        End If

        objProcessingDlg = New ReportProgressController
        Dim objProcessingDlgForm As New ProgressDialog
        objProcessingDlg.ProgressDialog = objProcessingDlgForm
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.CancelButtonEnabled = False
        objProcessingDlg.ShowDialog(IsScheduleMode)
        objProcessingDlgForm = Nothing

CleanUp:
        Exit Sub

ErrorHandler:
        Resume CleanUp

    End Sub

    Public Sub PrepareReport()
        Dim blnIsPreparationOK As Boolean
        Dim blnIsSessionExist As Boolean

        ' Cancelling is blocked while enumeration or query collection runs.
        objProcessingDlg.EnableCancelButton(False)
        objProcessingDlg.SetReportDescription("Preparing to collect report...")
        Dim strReportName As String

        ' Quick reports other than QUReport003 gather their query data, and ordinary reports other
        ' than Deleted Objects ensure tblADEnum is filled. Permissions reports (kind 4) ensure it
        ' only for scan option 0. Every skipped case counts as ready.
        If Me._isFromQuickReport = True Then

            If _quickReportId <> "QUReport003" Then
                blnIsPreparationOK = CollectQueryReportData()
            Else
                blnIsPreparationOK = True
            End If

        ElseIf _objectKind <> 4 Then
            If _reportName <> DeletedObjectsReportId Then
                blnIsPreparationOK = EnsureDirectoryDataCollected()
            Else
                blnIsPreparationOK = True
            End If

        ElseIf _objectKind = 4 Then

            ' A container scan (option 1) works from the container list, so only scan option 0
            ' needs the enumeration table.
            If _scanOption = 0 Then
                blnIsPreparationOK = EnsureDirectoryDataCollected()
            Else
                blnIsPreparationOK = True
            End If


        End If


        ' When preparation fails no export runs, but the dialog is still closed and a status is
        ' still recorded below.
        If blnIsPreparationOK Then
            System.Windows.Forms.Cursor.Current = Cursors.Default
            If _objectKind <> 4 Then
                ' strReportName is only assigned on this branch, so for permissions runs or a
                ' failed preparation it reaches SetReportCollectionStatus as Nothing.
                strReportName = GetReportTitle(_reportName)

                Select Case _reportName

                    Case GeneralReportId
                        GetFSPGeneral(_adEnumerationDbName, _reportDbName, _userName)
                    Case MemberOfReportId
                        ExportGroupMemberOf(_adEnumerationDbName, _adObjectEnumerationDbName, _reportDbName, _userName)
                    Case ObjectReportId
                        ExportDirectoryObjects(_adEnumerationDbName, _reportDbName, _userName)

                    Case SecurityReportId
                        ' A session to the host is attempted whenever a connect-as user has been
                        ' assigned, even an empty one. It is removed afterwards only if the
                        ' establish call returned True, so a failed attempt is not followed by a
                        ' removal.
                        If Not IsNothing(_connectAsUser) Then
                            blnIsSessionExist = DirectoryUtilities.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password))
                        End If
                        GetFSPSecurity(_adEnumerationDbName, _reportDbName, _userName)
                        If Not IsNothing(_connectAsUser) Then
                            If blnIsSessionExist Then
                                DirectoryUtilities.RemoveSession(_hostName)
                            End If
                        End If
                    Case AuditingReportId
                        If Not IsNothing(_connectAsUser) Then
                            blnIsSessionExist = DirectoryUtilities.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password))
                        End If
                        WriteAclReport(_adEnumerationDbName, _reportDbName, _userName)
                        If Not IsNothing(_connectAsUser) Then
                            If blnIsSessionExist Then
                                DirectoryUtilities.RemoveSession(_hostName)
                            End If
                        End If
                    Case DeletedObjectsReportId
                        ' The deleted-objects id maps to LoadPasswordSettings with the report
                        ' database and user, without any enumeration check beforehand.
                        LoadPasswordSettings(_reportDbName, _userName)
                End Select
            Else

                ' Type 1 pairs with the security routines and type 2 with the auditing routines.
                ' Each wraps its export in the same session setup and removal as the ordinary
                ' Security and Auditing reports.
                Select Case _permissionsReportType
                    Case 1
                        If Not IsNothing(_connectAsUser) Then
                            blnIsSessionExist = DirectoryUtilities.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password))
                        End If
                        If _scanOption = 1 Then

                            ' If any container setting is Nothing, error -1 is logged under the
                            ' ReportBaseName source and nothing is exported, yet the status is
                            ' still recorded as for a normal run.
                            If Not IsNothing(_containerDnList) And Not IsNothing(_containerEnumLevel) And Not IsNothing(_includeChildContainers) Then
                                CollectPermissions(_adEnumerationDbName, _reportDbName, _userName)
                            Else
                                DirectoryUtilities.WriteToLog(-1, "Invalid container list was passed.", ReportBaseName, "PrepareReport")
                            End If
                        ElseIf _scanOption = 0 Then
                            ' Scan option 0 uses the same routine as the ordinary Security report;
                            ' scan values other than 0 and 1 export nothing.
                            GetFSPSecurity(_adEnumerationDbName, _reportDbName, _userName)
                        End If
                        If Not IsNothing(_connectAsUser) Then
                            If blnIsSessionExist Then
                                DirectoryUtilities.RemoveSession(_hostName)
                            End If
                        End If
                    Case 2
                        If Not IsNothing(_connectAsUser) Then
                            blnIsSessionExist = DirectoryUtilities.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)), Trim(_password))
                        End If
                        If _scanOption = 1 Then


                            If Not IsNothing(_containerDnList) And Not IsNothing(_containerEnumLevel) And Not IsNothing(_includeChildContainers) Then
                                GetFSPAuditingPermissions(_adEnumerationDbName, _reportDbName, _userName)
                            Else
                                DirectoryUtilities.WriteToLog(-1, "Invalid container list was passed.", ReportBaseName, "PrepareReport")
                            End If
                        ElseIf _scanOption = 0 Then
                            ' Scan option 0 uses the same routine as the ordinary Auditing report.
                            WriteAclReport(_adEnumerationDbName, _reportDbName, _userName)
                        End If
                        If Not IsNothing(_connectAsUser) Then
                            If blnIsSessionExist Then
                                DirectoryUtilities.RemoveSession(_hostName)
                            End If
                        End If
                End Select

            End If
        End If


        ' The dialog is closed before the status is written, whatever the outcome of preparation
        ' or export.
        objProcessingDlg.CloseDialog()

        ' The status reader takes "D" as Done and "C" as Canceled, so a run that was not cancelled
        ' sets _reportIncomplete here and stores "D".
        If Not _cancelRequested Then
            _reportIncomplete = True
        End If

        Dim strStatus As String
        strStatus = "D"

        If Not _reportIncomplete Then
            strStatus = "C"

        End If
        ' Runs on every PrepareReport call, using whichever _errorSource the starting collect
        ' method chose.
        DirectoryUtilities.SetReportCollectionStatus(_domainName, _hostName, _reportName, strReportName, _errorSource, strStatus)

        If _objectKind = 4 Then
            ' Header information is saved only for permissions runs.
            DirectoryUtilities.SavePermissionsReportHeaderInfo(_errorSource, _domainName, _hostName, _reportName, _reportDbName)
        End If
        ' The cursor is restored to the default once the work is finished.
        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Returns True when tblADEnum holds rows for this host and class, running a directory
    ''' enumeration first if it holds none. Returns False if rows are still missing afterwards or
    ''' any error occurs.
    ''' </summary>
    Private Function EnsureDirectoryDataCollected() As Boolean

        Dim blnReturnStatus As Boolean
        Dim objADInfo As Object
        Dim iRecordCount As Integer
        Dim strTable As String
        On Error GoTo ErrorHandler

        blnReturnStatus = True
        Dim lngParentHwnd As Integer
        ' Handle of a hidden text box in the progress dialog, passed to the enumerator as its
        ' parent window.
        lngParentHwnd = objProcessingDlg.GetHiddenTextBoxHWND()

        strTable = "tblADEnum"
        ' Matches on [HostName] and [ClassName], each value wrapped by DirectoryUtilities.Quotes,
        ' so rows already enumerated for this host and class are reused without a new scan.
        iRecordCount = DirectoryUtilities.GetRecordCount(strTable, _adEnumerationDbName, "[HostName] = " & DirectoryUtilities.Quotes(_hostName) & " and [ClassName] = " & DirectoryUtilities.Quotes(_className))

        If iRecordCount = 0 Then
            objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")
            ' The enumerator is created late-bound from its ProgID, so its members are resolved at
            ' run time. A creation failure goes to ErrorHandler and returns False.
            objADInfo = CreateObject("EVRENO60Support.ADInfo")
            objADInfo.ErrorLogFileName = _errorLogFile

            objADInfo.EnumObjects(_hostName, _userName, _password, _adEnumerationDbName, _reportName, _className, "LDAP://" + _hostName + "/RootDSE", lngParentHwnd)

            objADInfo = Nothing
        End If

        ' iRecordCount still holds the first count here, so the recount only happens after an
        ' enumeration was attempted.
        If iRecordCount = 0 Then
            strTable = "tblADEnum"
            iRecordCount = DirectoryUtilities.GetRecordCount(strTable, _adEnumerationDbName, "[HostName] = " & DirectoryUtilities.Quotes(_hostName) & " and [ClassName] = " & DirectoryUtilities.Quotes(_className))

            ' Returning early leaves the item description showing the enumeration message, since
            ' it is cleared only on the success path.
            If iRecordCount = 0 Then
                blnReturnStatus = False
                EnsureDirectoryDataCollected = blnReturnStatus
                Exit Function
            End If
        End If
        objProcessingDlg.SetReportItemDescription(String.Empty)

        EnsureDirectoryDataCollected = blnReturnStatus
        objADInfo = Nothing

        Exit Function

ErrorHandler:
        blnReturnStatus = False
        EnsureDirectoryDataCollected = blnReturnStatus

    End Function

    ''' <summary>
    ''' Splits the quick report id and runs each stored custom query for QCustom reports. Returns
    ''' True only if tblADEnum then has rows for TargetHostName and the class; any exception yields
    ''' False.
    ''' </summary>
    Private Function CollectQueryReportData() As Boolean

        Dim objCustomQueryParamArray() As String
        Dim objDefinedQueryArray() As String
        Dim strTempClassName As String
        Dim iRecordCount As Long
        Dim i As Integer

        Try
            Dim strADObjectEnumerationQuery As String = ""
            Dim strTable As String = String.Empty
            Dim stReportType As String = String.Empty
            Dim objScope As String = String.Empty

            objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")

            ' An id like QCustom-user is split into the category QCustom, which replaces
            ' _quickReportId, and the class name user; only the first two parts are used. Because
            ' the field is overwritten, a later call sees just the category and leaves
            ' strTempClassName unset.
            If _quickReportId.Contains("-") Then
                '' Splitting the quick report id into report category and name
                Dim messages1() As String = _quickReportId.Split("-")
                _quickReportId = messages1(0)
                strTempClassName = messages1(1)

            End If
            '''' Code for custom query
            If _quickReportId = "QCustom" Then
                ' The report type, query strings and per-query parameters come back through ByRef
                ' arguments.
                Call DirectoryUtilities.GetCustomQueryDetailsFromDB(strTempClassName, _reportName, stReportType, objDefinedQueryArray, objCustomQueryParamArray, _appInstallFolderPath)
                strADObjectEnumerationQuery = stReportType
                If Not (objDefinedQueryArray Is Nothing) Then
                    ' Each parameter must parse as a Boolean: True limits its query to one level,
                    ' False searches the subtree. A value that fails to parse throws and makes the
                    ' function return False, as does a parameter array shorter than the query
                    ' array.
                    For i = 0 To objDefinedQueryArray.Length - 1
                        '' Sets the scope of enumeration
                        If CBool(objCustomQueryParamArray(i)) Then
                            objScope = SearchScope.OneLevel
                        Else
                            objScope = SearchScope.Subtree
                        End If
                        ' Each defined query is run separately with its own scope, using the
                        ' connect-as credentials and the enumeration database.
                        Call DirectoryUtilities.EnumerateDirectoryStructure(objDefinedQueryArray(i), _hostName, _domainName, _connectAsUser, _password, _className, stReportType, objScope, _adEnumerationDbName, _quickReportId)
                    Next
                End If
            End If
            '''''  Check if enumeration of AD has been successful
            iRecordCount = DirectoryUtilities.GetRecordCount("tblADEnum", _adEnumerationDbName, "[HostName] = " & DirectoryUtilities.Quotes(_targetHostName) & " and [ClassName] = " & DirectoryUtilities.Quotes(_className))

            ' Non-custom quick reports reach this check without enumerating anything here, so they
            ' pass only if matching rows already exist.
            If iRecordCount = 0 Then
                Return False
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Maps a report id to the display title stored with the collection status. BR security and
    ''' auditing ids 1 to 4 share one title per group; for example, BRSecurityReport2 gives
    ''' ForeignSecurityPrincipal-Security Reports. Any other id gets a fixed prefix with the id
    ''' appended after a hyphen.
    ''' </summary>
    Private Function GetReportTitle(ByRef strReportID As String) As String


        Select Case strReportID

            Case GeneralReportId
                GetReportTitle = "ForeignSecurityPrincipal-General"
            Case MemberOfReportId
                GetReportTitle = "ForeignSecurityPrincipal-Member Of"
            Case ObjectReportId
                GetReportTitle = "ForeignSecurityPrincipal-Object"
            Case SecurityReportId
                GetReportTitle = "ForeignSecurityPrincipal-Security"
            Case AuditingReportId
                GetReportTitle = "ForeignSecurityPrincipal-Auditing"
            Case DeletedObjectsReportId
                GetReportTitle = "ForeignSecurityPrincipal-Deleted Objects"

            Case "BRSecurityReport1", "BRSecurityReport2", "BRSecurityReport3", "BRSecurityReport4"
                GetReportTitle = "ForeignSecurityPrincipal-Security Reports"

            Case "BRAuditingReport1", "BRAuditingReport2", "BRAuditingReport3", "BRAuditingReport4"
                GetReportTitle = "ForeignSecurityPrincipal-Auditing Reports"

            Case Else
                GetReportTitle = "Foreign Security Principalss" & "-" & strReportID
        End Select

    End Function

End Class
End Namespace
