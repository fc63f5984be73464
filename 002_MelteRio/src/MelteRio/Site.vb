' Collects the data for one site directory report run. The caller first sets the connection
' properties (host names, domain, user, password, paths) and then calls CollectData or
' CollectPermissionsReportData. Either call stores the request in fields, builds a
' domain-qualified bind name, and shows a progress dialog through a ReportProgressController that
' gets this object as its data collector. PrepareReport reads those same fields and that
' controller. It makes sure the enumeration table has a record for the target host and class, then
' dispatches on the report id or permissions report type to a collector, wrapping some collectors
' in a session. It then closes the dialog and records the completion status.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ActiveDirectory

Namespace MelteRio
<ProgId("Site_NET.Site")>
Partial Public Class Site

    Private Const DefaultSiteName As String = "Site"
    Private Const ComponentSiteName As String = "Site"

    'Local variable(s) to hold property values
    Private _appPathValue As String
    Private _userNameInput As String
    Private _domainName As String
    Private _password As String
    Private _hostName As String
    Private _errorLogPath As String

    Private _className As String

    ''' <summary>
    ''' Holds the untyped class argument, while _className holds the same value converted to String
    ''' for the enumeration-table filters.
    ''' </summary>
    Private _classNameObject As Object
    Private _reportName As String
    Private _adEnumDbName As String
    Private _reportDbName As String
    Private _windowHandle As Integer
    ''' <summary>
    ''' Name passed to every collector. It is set only when both user and domain are non-blank, and
    ''' the collect calls never reset it, so a blank user on a later call keeps the earlier value.
    ''' </summary>
    Private _bindUserName As String
    ''' <summary>
    ''' Both flags are reset by each collect call. PrepareReport marks the run completed when no
    ''' cancel was requested, and the status becomes "D" when completed and "C" otherwise.
    ''' </summary>
    Private _cancelRequested As Boolean
    Private _completed As Boolean
    ''' <summary>
    ''' Read only when _objectType is 4: value 1 runs the permissions collector and value 2 runs the
    ''' audit collector.
    ''' </summary>
    Private _permissionsReportType As Short
    Private _scanOption As Short

    ''' <summary>
    ''' The container arguments are kept untyped and are set only by CollectPermissionsReportData.
    ''' </summary>
    Private _containerDnList As Object
    Private _includeChildContainers As Object
    Private _containerEnumLevel As Object
    ''' <summary>
    ''' CollectData sets this to the report database name, and CollectPermissionsReportData sets it
    ''' to the separate error/status database argument. PrepareReport passes it to the status and
    ''' header writers.
    ''' </summary>
    Private _errorSource As String
    ''' <summary>
    ''' Declared WithEvents so handlers in this class can bind to the controller's events.
    ''' CollectData reuses a controller that is already assigned, while CollectPermissionsReportData
    ''' always replaces it.
    ''' </summary>
    Private WithEvents objProcessingDlg As ReportProgressController
    ''' <summary>
    ''' A value of 4 selects the permissions branch in PrepareReport; a value of 7 in quick-report
    ''' mode triggers the custom query enumeration.
    ''' </summary>
    Private _objectType As Short
    Private _tableName As String
    ''' <summary>
    ''' Used in the enumeration-table filters, the LDAP RootDSE path and the sessions for
    ''' SiteReport4, 5 and 7. The permissions branch and the custom query enumeration use _hostName
    ''' instead.
    ''' </summary>
    Private _targetHost As String
    ''' <summary>
    ''' May arrive as "&lt;queryid&gt;-&lt;definitionname&gt;"; EnumerateCustomQuery overwrites it
    ''' with the part before the first dash.
    ''' </summary>
    Private _quickReportId As String
    Private _fromQuickReport As Boolean
    Private _installFolder As String

    Public Sub New()
    End Sub

    ''' <summary>
    ''' When True, PrepareReport uses the custom query enumeration path instead of
    ''' EnsureDirectoryEnumerated.
    ''' </summary>
    Public Property IsFromQuickReport() As Boolean
        Get
            Return _fromQuickReport
        End Get
        Set(ByVal value As Boolean)
            _fromQuickReport = value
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

    Public WriteOnly Property TargetHostName() As String
        Set(ByVal Value As String)
            _targetHost = Value
        End Set
    End Property

    ''' <summary>
    ''' Lets the caller supply its own controller. With Option Strict Off, the Object is converted
    ''' at run time, so a value of any other type raises a cast error here.
    ''' </summary>
    Public WriteOnly Property ProcessingDialogObject() As Object
        Set(ByVal Value As Object)
            objProcessingDlg = Value
        End Set
    End Property

    Public Property AppInstallFolderPath() As String
        Get
            Return _installFolder
        End Get
        Set(ByVal value As String)
            _installFolder = value
        End Set
    End Property

    Public Property AppPath() As String
        Get
            AppPath = _appPathValue
        End Get
        Set(ByVal Value As String)
            _appPathValue = Value
            ' Also publishes the path through DirectoryConstants so code outside this class reads
            ' the same value.
            DirectoryConstants.gstrAppPath = Value
        End Set
    End Property

    Public WriteOnly Property ErrorLogFile() As String
        Set(ByVal Value As String)
            _errorLogPath = Value
        End Set
    End Property

    Public WriteOnly Property HostName() As String
        Set(ByVal Value As String)
            _hostName = Value
        End Set
    End Property

    ''' <summary>
    ''' The password is kept as entered. It is trimmed when passed to EstablishSession but passed as
    ''' is to EnumObjects and EnumerateDirectoryStructure.
    ''' </summary>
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
            _userNameInput = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores one report request in the fields and shows the progress dialog. The ByRef arguments
    ''' are only read, never written back.
    ''' </summary>
    Public Sub CollectData(ByRef strReportID As String, ByRef iReportType As Short, ByRef varClassName As Object, ByRef strADEnumerationDBName As String, ByRef strReportDBName As String, ByRef strReportTableName As String, ByRef lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean)
        ' A failing statement jumps to ErrorHandler, which reports the error and exits.
        On Error GoTo ErrorHandler

        _classNameObject = varClassName
        ' With Option Strict Off, this converts the Object to String at run time; a value that
        ' cannot convert raises an error, which is handled by ErrorHandler.
        _className = varClassName
        _reportName = strReportID
        _adEnumDbName = strADEnumerationDBName
        _reportDbName = strReportDBName
        _windowHandle = lngWndHandle
        _cancelRequested = False
        _completed = False
        _errorSource = _reportDbName 'Class does not register its own Status/Error info
        _objectType = iReportType

        'Set the report table name
        _tableName = strReportTableName

        If Len(Trim(_userNameInput)) <> 0 And Len(Trim(_domainName)) <> 0 Then
            'If a UserName was entered that contains a "\" (i.e., domain\username) then don't qualify it
            'with the domain name.
            If _userNameInput.Contains("\") = False Then
                _bindUserName = _domainName & "\" & _userNameInput
            Else
                _bindUserName = _userNameInput
            End If
        End If

        ' Reuses a controller and progress dialog supplied by the caller, and creates only the
        ' missing pieces.
        If objProcessingDlg Is Nothing Then
            objProcessingDlg = New ReportProgressController
        End If

        Dim objDialogRef As Object
        If objProcessingDlg.ProgressDialog Is Nothing Then
            Dim objProgressDlg As New ProgressDialog
            objProcessingDlg.ProgressDialog = objProgressDlg
        End If

        'Show Processing Dialog
        objProcessingDlg.DataCollectorObject = Me
        ' The cancel button is shown but starts disabled; PrepareReport also disables it at its
        ' start.
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.CancelButtonEnabled = False
        objProcessingDlg.ShowDialog(IsScheduleMode)

ExitHere:
        objDialogRef = Nothing

        Exit Sub

ErrorHandler:
        ' In schedule mode the error is logged with the class and method names instead of showing
        ' a message box. Resume ExitHere then clears the error, so the caller never sees an
        ' exception.
        If IsScheduleMode Then DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "Site", "CollectData") Else MsgBox(Err.Description, , "DataCOM CollecData - Error")
        Resume ExitHere

    End Sub

    ''' <summary>
    ''' Permissions variant of CollectData. Besides the common fields, it stores the permissions
    ''' report type, scan option and container arguments, and it takes its error source from a
    ''' dedicated argument.
    ''' </summary>
    Public Sub CollectPermissionsReportData(ByVal strReportID As String, ByVal iReportType As Short, ByVal iPermissionsReportType As Short, ByRef varClassName As Object, ByVal strADEnumerationDBName As String, ByVal strReportDBName As String, ByVal strReportTableName As String, ByVal strReportErrorStatusInfoDbName As Object, ByVal iScanOption As Short, ByVal varContainerDNList As Object, ByVal varIncludeChildContainers As Object, ByVal varContainerEnumLevel As Object, ByVal lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean)
        On Error GoTo ErrorHandler

        'COMCOMPATIBLE - ordering of collectdata parameters/var changed to ensure compatibility with 5.x data coms.
        _className = varClassName
        _reportName = strReportID
        _adEnumDbName = strADEnumerationDBName
        _reportDbName = strReportDBName
        _windowHandle = lngWndHandle
        _cancelRequested = False
        _completed = False
        ' This Object argument is converted to String at run time under Option Strict Off.
        _errorSource = strReportErrorStatusInfoDbName
        _scanOption = iScanOption

        _objectType = iReportType
        _permissionsReportType = iPermissionsReportType
        'Set the report table name
        _tableName = strReportTableName

        If Len(Trim(_userNameInput)) <> 0 And Len(Trim(_domainName)) <> 0 Then
            'If a UserName was entered that contains a "\" (i.e., domain\username) then don't qualify it
            'with the domain name.
            If _userNameInput.Contains("\") = False Then
                _bindUserName = _domainName & "\" & _userNameInput
            Else
                _bindUserName = _userNameInput
            End If
        End If

        _containerDnList = varContainerDNList
        _includeChildContainers = varIncludeChildContainers
        _containerEnumLevel = varContainerEnumLevel
        'Convert the user's name into NTDomain\UserName
        If Len(Trim(_userNameInput)) <> 0 And Len(Trim(_domainName)) <> 0 AndAlso _userNameInput.Contains("\") = False Then
            _bindUserName = _domainName & "\" & _userNameInput
        End If

        'Show Processing Dialog
        objProcessingDlg = New ReportProgressController
        Dim objProgressDlg As New ProgressDialog
        objProcessingDlg.ProgressDialog = objProgressDlg
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.CancelButtonEnabled = False
        objProcessingDlg.ShowDialog(IsScheduleMode)

ExitHere:
        Exit Sub

ErrorHandler:
        If IsScheduleMode Then DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "Site", "CollectPermissionsReportData") Else MsgBox(Err.Description, , "DataCOM CollecData - Error")
        Resume ExitHere

    End Sub

    ''' <summary>
    ''' Needs objProcessingDlg to be set, either by a collect call or by ProcessingDialogObject. It
    ''' enumerates if needed, runs the selected collector, then closes the dialog and writes the
    ''' collection status.
    ''' </summary>
    Public Sub PrepareReport()
        Dim blnRetValue As Boolean
        Dim blnDoImpersonation As Boolean
        Dim strReportName As String
        Dim strCompletionStatus As String
        objProcessingDlg.EnableCancelButton(False)
        objProcessingDlg.SetReportDescription("Preparing to collect report...")

        ' In quick-report mode, only object type 7 enumerates, and "QUReport003" is treated as
        ' ready without enumerating. Any other type leaves blnRetValue False, so no collector
        ' runs, but the status is still written.
        If _fromQuickReport Then
            If _objectType = 7 Then
                If _quickReportId <> "QUReport003" Then
                    blnRetValue = EnumerateCustomQuery()
                Else
                    blnRetValue = True
                End If
            End If
        Else
            blnRetValue = EnsureDirectoryEnumerated()
        End If

        ' When enumeration fails, every collector is skipped, but the dialog is still closed and a
        ' status record is still written below.
        If blnRetValue = True Then

            ' The default cursor is restored while collectors run, and set again once the status
            ' is written.
            Cursor.Current = Cursors.Default

            ' Non-permissions runs dispatch on the report id, and an id outside SiteReport1 to
            ' SiteReport7 runs no collector.
            If _objectType <> 4 Then
                strReportName = GetReportName(_reportName)

                Select Case _reportName
                    Case "SiteReport1"
                        CollectSiteObjects(_adEnumDbName, _reportDbName, _bindUserName)
                    Case "SiteReport2"
                        CollectSiteLocations(_adEnumDbName, _reportDbName, _bindUserName)
                    Case "SiteReport3"
                        CollectObjects(_adEnumDbName, _reportDbName, _bindUserName)
                    Case "SiteReport4"
                        ' A session is attempted whenever a user name was set, even an empty one.
                        ' The Finally block removes the session only if it was established, so a
                        ' collector exception still leaves no session behind.
                        If IsNothing(_userNameInput) = False Then
                            blnDoImpersonation = DirectoryUtilities.EstablishSession(_targetHost, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _userNameInput)), Trim(_password))
                        End If
                        Try
                            CollectPermissions(_adEnumDbName, _reportDbName, _bindUserName)
                        Finally
                            If IsNothing(_userNameInput) = False Then
                                If blnDoImpersonation = True Then
                                    DirectoryUtilities.RemoveSession(_targetHost)
                                End If
                            End If
                        End Try
                    Case "SiteReport5"
                        If IsNothing(_userNameInput) = False Then
                            blnDoImpersonation = DirectoryUtilities.EstablishSession(_targetHost, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _userNameInput)), Trim(_password))
                        End If
                        Try
                            CollectAuditReport(_adEnumDbName, _reportDbName, _bindUserName)
                        Finally
                            If IsNothing(_userNameInput) = False Then
                                If blnDoImpersonation = True Then
                                    DirectoryUtilities.RemoveSession(_targetHost)
                                End If
                            End If
                        End Try
                    Case "SiteReport6"
                        CollectGpoLinks(_adEnumDbName, _reportDbName, _bindUserName)
                    Case "SiteReport7"
                        If IsNothing(_userNameInput) = False Then
                            blnDoImpersonation = DirectoryUtilities.EstablishSession(_targetHost, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _userNameInput)), Trim(_password))
                        End If
                        Try
                            ExportSiteSecurity(_adEnumDbName, _reportDbName, _bindUserName)
                        Finally
                            If IsNothing(_userNameInput) = False Then
                                If blnDoImpersonation = True Then
                                    DirectoryUtilities.RemoveSession(_targetHost)
                                End If
                            End If
                        End Try
                End Select

            Else
                ' Permissions runs open their sessions against _hostName rather than _targetHost.
                ' A type other than 1 or 2 runs no collector.
                Select Case _permissionsReportType
                    Case 1
                        If IsNothing(_userNameInput) = False Then
                            blnDoImpersonation = DirectoryUtilities.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _userNameInput)), Trim(_password))
                        End If
                        Try
                            CollectPermissions(_adEnumDbName, _reportDbName, _bindUserName)
                        Finally
                            If IsNothing(_userNameInput) = False Then
                                If blnDoImpersonation = True Then
                                    DirectoryUtilities.RemoveSession(_hostName)
                                End If
                            End If
                        End Try
                    Case 2
                        If IsNothing(_userNameInput) = False Then
                            blnDoImpersonation = DirectoryUtilities.EstablishSession(_hostName, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _userNameInput)), Trim(_password))
                        End If
                        Try
                            CollectAuditReport(_adEnumDbName, _reportDbName, _bindUserName)
                        Finally
                            If IsNothing(_userNameInput) = False Then
                                If blnDoImpersonation = True Then
                                    DirectoryUtilities.RemoveSession(_hostName)
                                End If
                            End If
                        End Try
                End Select
            End If 'REPORT BLOCK
        End If

        ' The dialog is closed before the status is written, so status writing happens with the
        ' dialog already closed.
        objProcessingDlg.CloseDialog()
        'If the user did not cancel, the collection ran to completion.
        If _cancelRequested = False Then
            _completed = True
        End If

        'Set Status!
        strCompletionStatus = IIf(_completed = False, "C", "D")
        'Only one status record is kept per report instance. A report may have
        'several report definitions, but each report has only one report instance.
        Call DirectoryUtilities.SetReportCollectionStatus(_domainName, _targetHost, _reportName, strReportName, _errorSource, strCompletionStatus)

        If _objectType = 4 Then

            ' The header record is written only for permissions runs, keyed by the same error
            ' source, domain, host and report id as the status record.
            DirectoryUtilities.SavePermissionsReportHeaderInfo(_errorSource, _domainName, _targetHost, _reportName, _reportDbName)
        End If

        Cursor.Current = Cursors.Default


    End Sub

    ''' <summary>
    ''' Returns True when tblADEnum has a record for the target host and class. If no record exists,
    ''' it runs a late-bound enumeration object against the host's RootDSE and checks again. Any
    ''' runtime error jumps to DoEnumerationsErr, and the function then returns its default value,
    ''' False.
    ''' </summary>
    Private Function EnsureDirectoryEnumerated() As Boolean
        On Error GoTo DoEnumerationsErr

        Dim lngCount As Integer
        Dim strTable As String
        Dim lngHWND As Integer
        Dim blnResult As Boolean

        Dim objADInfo As Object

        blnResult = True
        ' The hidden text box handle from the progress dialog is handed to the enumeration object
        ' along with the other arguments.
        lngHWND = objProcessingDlg.GetHiddenTextBoxHWND()

        'See if we already have an enumeration record.
        strTable = "tblADEnum"
        ' The filter matches on both host and class, so enumerating one class for a host does not
        ' satisfy a request for another class.
        lngCount = DirectoryUtilities.GetRecordCount(strTable, _adEnumDbName, "[HostName] = " & DirectoryUtilities.Quotes(_targetHost) & " and [ClassName] = " & DirectoryUtilities.Quotes(_className))

        If lngCount = 0 Then
            objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")
            'Enumerate the Directory
            objADInfo = CreateObject("EVRENO60Support.ADInfo")
            objADInfo.ErrorLogFileName = _errorLogPath
            'COMCOMPATIBLE
            objADInfo.EnumObjects(_targetHost, _bindUserName, _password, _adEnumDbName, _reportName, _className, "LDAP://" & _targetHost & "/RootDSE", lngHWND)

            objADInfo = Nothing

        End If

        'If no class exist, try to enumerate it.
        If lngCount = 0 Then
            'See if it exists now.
            strTable = "tblADEnum"
            ' The count is re-read because the enumeration object writes its results to the
            ' database rather than returning them.
            lngCount = DirectoryUtilities.GetRecordCount(strTable, _adEnumDbName, "[HostName] = " & DirectoryUtilities.Quotes(_targetHost) & " and [ClassName] = " & DirectoryUtilities.Quotes(_className))

            If lngCount = 0 Then
                blnResult = False
                ' Leaving here skips clearing the dialog's item description, so the "Enumerating"
                ' text stays visible.
                Exit Function
            End If

        End If

        objProcessingDlg.SetReportItemDescription(String.Empty)
        EnsureDirectoryEnumerated = blnResult
        objADInfo = Nothing
        Exit Function

DoEnumerationsErr:

        blnResult = False

    End Function

    ''' <summary>
    ''' Runs the custom query enumeration for quick reports. It then judges success by the same
    ''' tblADEnum host and class check as EnsureDirectoryEnumerated, even though the enumeration
    ''' itself is given _hostName. Any exception makes it return False.
    ''' </summary>
    Private Function EnumerateCustomQuery() As Boolean
        Try
            Dim strOBjRecTableName As String
            strOBjRecTableName = ""
            Dim lngCount As Long
            Dim strCompResultTblName As String
            strCompResultTblName = String.Empty
            Dim strAttributeClassName As String
            strAttributeClassName = String.Empty
            Dim svopt As String
            svopt = String.Empty
            Dim strQueryDefnName As String
            Dim strAttrib() As String
            Dim strValue() As String

            objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")

            'When run from the report generator, the quick report id is of type <queryid>-<definitionname>
            'hence we have to split it to get the query definition name.
            If _quickReportId.Contains("-") = True Then
                ' Split breaks on every dash but only the first two parts are kept. For example,
                ' "QCustom-A-B" gives id "QCustom" and definition "A".
                Dim arrReportIDAndDefnName() As String = _quickReportId.Split("-"c)
                _quickReportId = arrReportIDAndDefnName(0)
                strQueryDefnName = arrReportIDAndDefnName(1)
            End If

            ' Only the "QCustom" id enumerates; any other id goes straight to the record check.
            If _quickReportId = "QCustom" Then
                Call DirectoryUtilities.GetCustomQueryDetailsFromDB(strQueryDefnName, _reportName, strAttributeClassName, strAttrib, strValue, _installFolder)
                strOBjRecTableName = strAttributeClassName
                If strAttrib IsNot Nothing Then
                    For i As Integer = 0 To strAttrib.Length - 1
                        'COMCOMP we need to set svopt to 2, i.e., entire subtree (scheme changed).
                        If CBool(strValue(i)) Then
                            svopt = 1
                        Else
                            svopt = 2
                        End If

                        ' The attribute and value arrays are read in step, so strValue must have
                        ' at least as many entries as strAttrib.
                        DirectoryUtilities.EnumerateDirectoryStructure(strAttrib(i), _hostName, _domainName, _userNameInput, _password, _className, strAttributeClassName, svopt, _adEnumDbName, _quickReportId)

                    Next
                End If

            End If

            'See if we have an enumeration record.
            lngCount = DirectoryUtilities.GetRecordCount("tblADEnum", _adEnumDbName, "[HostName] = " & DirectoryUtilities.Quotes(_targetHost) & " and [ClassName] = " & DirectoryUtilities.Quotes(_className))

            If lngCount = 0 Then
                Return False
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Maps a report id to the display name used in the status record. The four BRSecurity and four
    ''' BRAuditing ids share one name each, and any other id gets a "Site-" prefix; for example,
    ''' "Custom9" becomes "Site-Custom9".
    ''' </summary>
    Public Function GetReportName(ByRef strReportID As String) As String

        Select Case strReportID
            Case "SiteReport1"
                GetReportName = "Sites-General"
            Case "SiteReport2"
                GetReportName = "Sites-Location"
            Case "SiteReport3"
                GetReportName = "Site-Object"
            Case "SiteReport4"
                GetReportName = "Site-Security"
            Case "SiteReport5"
                GetReportName = "Site-Auditing"
            Case "SiteReport6"
                GetReportName = "Site-Group Policy"
            Case "SiteReport7"
                GetReportName = "Site-Delegated Permissions"
            Case "BRSecurityReport1", "BRSecurityReport2", "BRSecurityReport3", "BRSecurityReport4"
                GetReportName = "Site-Security Reports"
            Case "BRAuditingReport1", "BRAuditingReport2", "BRAuditingReport3", "BRAuditingReport4"
                GetReportName = "Site-Auditing Reports"
            Case Else
                GetReportName = "Site-" & strReportID
        End Select

    End Function


End Class
End Namespace
