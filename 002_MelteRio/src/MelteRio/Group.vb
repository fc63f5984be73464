' Gathers Active Directory group report data for a reporting host, driven through a progress
' dialog controller. Callers first set connection and path properties, then call CollectData or
' CollectPermissionsReportData. Both copy their arguments into fields, derive a domain-qualified
' user name, register this object as the controller's data collector and show the dialog.
' PrepareReport then works only from those fields: it runs an enumeration step chosen by report or
' quick report ID, dispatches to the per-report collector, closes the dialog and records a
' completion status. PrepareReport needs objProcessingDlg to be set already, because its first
' statements call it.
Imports System.Runtime.InteropServices
Imports MelteRio
Imports ActiveDirectory

Namespace MelteRio
<ProgId("Group_NET.Group")>
Partial Public Class Group

    Private Const LogSourceName As String = "Group"
    Private Const ComponentName As String = "Group"

    Private _appPath As String
    Private _userName As String
    Private _domainName As String
    Private _password As String
    Private _hostName As String
    Private _errorLogFile As String
    Private _className As String
    Private _reportName As String
    Private _adEnumerationDbName As String
    Private DatabaseFilePath As String
    Private _adObjectEnumerationDbName As String
    Private _windowHandle As Integer
    ''' <summary>
    ''' Domain-qualified account name passed to every collector; it keeps its earlier value when
    ''' either the user or the domain name is blank.
    ''' </summary>
    Private _userName2 As String
    ''' <summary>
    ''' Cleared by both entry points; PrepareReport reads it after closing the dialog to choose
    ''' between status "D" and "C".
    ''' </summary>
    Private _cancelRequested As Boolean
    Private _completedNormally As Boolean
    Private objInsightReportDataObjects As Object
    Private _permissionsReportType As Short
    Private _scanOption As Short
    Private _containerDnList As Object
    Private _includeChildContainers As Object
    Private _accessLevels As Object
    ''' <summary>
    ''' Database name handed to SetReportCollectionStatus and, for permissions reports, to
    ''' SavePermissionsReportHeaderInfo. CollectData sets it to the report database path, while
    ''' CollectPermissionsReportData sets it to the separate error status database argument.
    ''' </summary>
    Private _errorSource As String

    ''' <summary>
    ''' Declared WithEvents so this class can handle the controller's events; it can be injected
    ''' through ProcessingDialogObject or created by the entry points.
    ''' </summary>
    Private WithEvents objProcessingDlg As ReportProgressController

    ''' <summary>
    ''' The value 4 sends PrepareReport down the branch keyed by _permissionsReportType and
    ''' _scanOption; any other value uses the _reportName branch.
    ''' </summary>
    Private _objectType As Short
    Private _tableName As String
    Private _memberCache As MemberInfoStore
    Private _targetHost As String
    Private _isFromQuickReport As Boolean
    ''' <summary>
    ''' Exposed as QuickReportID. It only chooses the enumeration step when _isFromQuickReport is
    ''' True, but its QGReport017 check in the GroupReport2 case applies either way.
    ''' </summary>
    Private _enumerationType As String
    Private _groupDistinguishedNames As List(Of String)
    Private _appInstallFolderPath As String
    Private DomainSid As String
    Private _defaultNamingContext As String

    ''' <summary>
    ''' Host used for EstablishSession and RemoveSession and for the status and header writes in
    ''' PrepareReport.
    ''' </summary>
    Public WriteOnly Property TargetHostName As String
        Set(value As String)
            _targetHost = value
        End Set
    End Property

    Property AppInstallFolderPath As String
        Get
            Return _appInstallFolderPath
        End Get
        Set(value As String)
            _appInstallFolderPath = value
        End Set
    End Property

    Public Property AppPath As String
        Get
            Return _appPath
        End Get
        Set(value As String)
            _appPath = value

            ' Also pushed into the shared DirectoryConstants.gstrAppPath, so setting it affects
            ' every reader of that shared value, not only this instance.
            DirectoryConstants.gstrAppPath = value
        End Set
    End Property

    Public WriteOnly Property ErrorLogFile As String
        Set(value As String)
            _errorLogFile = value
        End Set
    End Property

    Public WriteOnly Property HostName As String
        Set(value As String)
            _hostName = value
        End Set
    End Property

    ''' <summary>
    ''' Used only in PrepareReport, as the password for EstablishSession against _targetHost.
    ''' </summary>
    Public WriteOnly Property ConnectAsPassword As String
        Set(value As String)
            _password = value
        End Set
    End Property

    Public WriteOnly Property DomainName As String
        Set(value As String)
            _domainName = value
        End Set
    End Property

    Public WriteOnly Property ConnectAsUser As String
        Set(value As String)
            _userName = value
        End Set
    End Property

    Public Property IsFromQuickReport As Boolean
        Get
            Return _isFromQuickReport
        End Get
        Set(value As Boolean)
            _isFromQuickReport = value
        End Set
    End Property

    ''' <summary>
    ''' Stored in _enumerationType and compared against IDs such as QGReport015 to pick the
    ''' enumeration step.
    ''' </summary>
    Public Property QuickReportID As String
        Get
            Return _enumerationType
        End Get
        Set(value As String)
            _enumerationType = value
        End Set
    End Property

    ''' <summary>
    ''' Accepts an untyped value that must be a ReportProgressController. CollectData reuses it,
    ''' while CollectPermissionsReportData replaces it.
    ''' </summary>
    Public WriteOnly Property ProcessingDialogObject()
        Set(value)
            objProcessingDlg = value
        End Set
    End Property

    ''' <summary>
    ''' Keeps the passed object in _reportOptionArray.
    ''' </summary>
    Function PutInsightReportItemObjects(objArrayofObjects As Object) As Object
        _reportOptionArray = objArrayofObjects

    End Function

    ''' <summary>
    ''' Entry point for group reports other than permissions reports; its ByRef parameters are only
    ''' read here. The report database path also becomes _errorSource, and
    ''' strADObjectEnumerationDBName feeds only the GroupReport3 membership collection.
    ''' </summary>
    Public Sub CollectData(ByRef strReportID As String, ByRef iReportType As Short, ByRef strClassName As Object, ByRef strADEnumerationDBName As String, ByRef strOUReportDBName As String, ByRef strReportTableName As String, ByRef lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean, Optional ByRef strADObjectEnumerationDBName As String = "")
        On Error Resume Next

        _className = strClassName

        _className = strClassName

        _reportName = strReportID
        _adEnumerationDbName = strADEnumerationDBName
        DatabaseFilePath = strOUReportDBName

        _adObjectEnumerationDbName = strADObjectEnumerationDBName

        _windowHandle = lngWndHandle
        _cancelRequested = False
        _completedNormally = False

        _errorSource = DatabaseFilePath

        _objectType = iReportType
        _tableName = strReportTableName

        ' Both names must be non-blank after trimming, and Len(Trim(Nothing)) is 0, so Nothing
        ' counts as blank. For example, user "svc" with domain "EXAMPLE" gives "EXAMPLE\svc",
        ' while user "EXAMPLE\svc" is kept as given.
        If Len(Trim(_userName)) <> 0 And Len(Trim(_domainName)) <> 0 Then

            If _userName.Contains("\") Then
                _userName2 = (_userName)
            Else
                _userName2 = _domainName + "\" + _userName
            End If

        End If

        ' An injected controller is kept, and a new ProgressDialog is attached only when the
        ' controller has none.
        If objProcessingDlg Is Nothing Then
            objProcessingDlg = New ReportProgressController()
        End If

        Dim objDialog As Object

        If objProcessingDlg.ProgressDialog Is Nothing Then
            Dim objProcessingDialog As New ProgressDialog
            objProcessingDlg.ProgressDialog = objProcessingDialog
        End If

        ' The controller gets this instance as its data collector; the cancel button is shown but
        ' starts disabled.
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.CancelButtonEnabled = False
        ' The schedule mode flag is passed straight through to the controller's ShowDialog.
        objProcessingDlg.ShowDialog(IsScheduleMode)

Exit_Label:
        objDialog = Nothing
        Exit Sub

Err_Label:
        MsgBox(Err.Description, , "DataCOM CollecData - Error")
        Resume Exit_Label

    End Sub

    ''' <summary>
    ''' Entry point for permissions reports. Besides the common fields, it stores the scan option,
    ''' the permissions report type and the three container arguments. PrepareReport only checks
    ''' those container arguments for Nothing before calling CollectGroupPermissions or
    ''' CollectGroupAudit.
    ''' </summary>
    Public Sub CollectPermissionsReportData(strReportID As String, ByVal iReportType As Short, iPermissionsReportType As Short, ByRef varClassName As Object, strADEnumerationDBName As String, strReportDBName As String, strReportTableName As String, strReportErrorStatusInfoDbName As Object, iScanOption As Short, varContainerDNList As Object, varIncludeChildContainers As Object, varContainerEnumLevel As Object, lngWndHandle As Integer, blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean)

        On Error Resume Next

        _className = varClassName
        _reportName = strReportID
        _adEnumerationDbName = strADEnumerationDBName
        DatabaseFilePath = strReportDBName
        _windowHandle = lngWndHandle
        _cancelRequested = False
        _completedNormally = False

        _errorSource = strReportErrorStatusInfoDbName

        _scanOption = iScanOption
        _objectType = iReportType
        _permissionsReportType = iPermissionsReportType

        _tableName = strReportTableName

        If Len(Trim(_userName)) <> 0 And Len(Trim(_domainName)) <> 0 Then

            If _userName.Contains("\") Then
                _userName2 = (_userName)
            Else
                _userName2 = _domainName + "\" + _userName
            End If

        End If

        _containerDnList = varContainerDNList
        _includeChildContainers = varIncludeChildContainers
        _accessLevels = varContainerEnumLevel

        ' This sets _userName2 to domain plus backslash plus user name when the user name has no
        ' backslash, matching the value chosen just above when both names are non-blank.
        If Len(Trim(_userName)) <> 0 And Len(Trim(_domainName)) <> 0 Then

            If Not _userName.Contains("\") Then _userName2 = _domainName + "\" + _userName
        End If

        ' Unlike CollectData, this always creates a new controller and dialog, discarding any
        ' controller set through ProcessingDialogObject.
        objProcessingDlg = New ReportProgressController

        Dim objProcessingDialog As New ProgressDialog

        objProcessingDlg.ProgressDialog = objProcessingDialog
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.CancelButtonEnabled = False

        objProcessingDlg.ShowDialog(IsScheduleMode)

Exit_Label:
        Exit Sub

Err_Label:
        MsgBox(Err.Description, , "DataCOM CollecData - Error")
        Resume Exit_Label

    End Sub

    ''' <summary>
    ''' Runs the collection once the dialog is up. It does an optional enumeration, then per-report
    ''' collection when that succeeds. Closing the dialog, writing the status, writing the
    ''' permissions header and the quick report cleanup run whether or not collection happened.
    ''' </summary>
    Public Sub PrepareReport()

        Dim blnRunSuccess As Boolean
        Dim blnIsConnected As Boolean
        Dim strReportName As String
        Dim iStatus As String

        ' Cancel stays disabled for the rest of this method.
        objProcessingDlg.EnableCancelButton(False)
        objProcessingDlg.SetReportDescription("Preparing to collect report...")


        ' Non-quick reports enumerate directory objects unless the report is GroupInsightReport or
        ' GroupReport8, whose collector calls below are not passed _adEnumerationDbName. For quick
        ' reports, QGReport015 and QGReport016 use EnumerateGroupsToDatabase, QGReport017 reads
        ' the tokenGroups attribute, QGReport007 skips enumeration, and any other ID enumerates by
        ' filter.
        If Me._objectType <> 4 Then

            If _isFromQuickReport = False Then
                If _reportName <> "GroupInsightReport" And _reportName <> "GroupReport8" Then
                    blnRunSuccess = EnumerateDirectoryObjects()
                Else
                    blnRunSuccess = True
                End If


            Else

                If _enumerationType = "QGReport015" OrElse _enumerationType = "QGReport016" Then
                    blnRunSuccess = EnumerateGroupsToDatabase()

                ElseIf _enumerationType = "QGReport017" Then
                    blnRunSuccess = EnumerateSecurityGroupsFromTokenGroupsAttribute()

                ElseIf _enumerationType = "QGReport007" Then
                    blnRunSuccess = True

                Else
                    blnRunSuccess = EnumerateObjectsByFilter()
                End If


            End If


        Else
            ' Permissions reports enumerate only for scan option 0; any other option, including 1
            ' with an explicit container list, goes straight to collection.
            If Me._objectType = 4 Then
                If Me._scanOption = 0 Then
                    blnRunSuccess = EnumerateDirectoryObjects()
                Else

                    blnRunSuccess = True
                End If
            End If
        End If


        ' When enumeration returns False nothing is collected, but the dialog is still closed and
        ' a status is still written.
        If blnRunSuccess = True Then

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            If Me._objectType <> 4 Then


                ' strReportName is set only here, so on the permissions path or after a failed
                ' enumeration it reaches SetReportCollectionStatus unassigned.
                strReportName = GetReportName(_reportName)


                Select Case _reportName
                    Case "GroupReport1"
                        CollectGroupProperties(_adEnumerationDbName, DatabaseFilePath, _userName2)

                    Case "GroupReport2"
                        ' Member collection for GroupReport2 is skipped whenever _enumerationType
                        ' is QGReport017, even when this is not a quick report run.
                        If _enumerationType <> "QGReport017" Then
                            GetGroupMembers(_adEnumerationDbName, DatabaseFilePath, _userName2)
                        End If
                    Case "GroupReport3"
                        CollectGroupMemberships(_adEnumerationDbName, _adObjectEnumerationDbName, DatabaseFilePath, _userName2)
                    Case "GroupReport4"
                        CollectManagedBy(_adEnumerationDbName, DatabaseFilePath, _userName2)

                    Case "GroupReport5"
                        CollectGroupObjects(_adEnumerationDbName, DatabaseFilePath, _userName2)

                    Case "GroupReport6"

                        ' GroupReport6 and GroupReport7 open a session to _targetHost with the
                        ' qualified user and password around the collector. The check is for
                        ' Nothing only, so a blank user name still attempts a session, and
                        ' RemoveSession runs only if EstablishSession returned True.
                        If IsNothing(_userName) <> True Then

                            blnIsConnected = DirectoryUtilities.EstablishSession(_targetHost, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _userName)), _password)

                        End If

                        Call CollectAccessRights(_adEnumerationDbName, DatabaseFilePath, _userName2)

                        If IsNothing(_userName) <> True Then
                            If blnIsConnected = True Then
                                DirectoryUtilities.RemoveSession(_targetHost)
                            End If

                        End If

                    Case "GroupReport7"
                        If IsNothing(_userName) <> True Then

                            blnIsConnected = DirectoryUtilities.EstablishSession(_targetHost, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _userName)), _password)

                        End If

                        Call CollectEnumeratedGroupAuditing(_adEnumerationDbName, DatabaseFilePath, _userName2)

                        If IsNothing(_userName) <> True Then
                            If blnIsConnected = True Then
                                DirectoryUtilities.RemoveSession(_targetHost)
                            End If

                        End If

                    Case "GroupReport8"
                        RetrieveGroupInfo(DatabaseFilePath, _userName2)

                    Case "GroupInsightReport"
                        CollectGroupInsight(DatabaseFilePath, _userName2)

                End Select
            Else
                ' Type 1 leads to CollectGroupPermissions or CollectAccessRights, and type 2 to
                ' CollectGroupAudit or CollectEnumeratedGroupAuditing. Both wrap their work in the
                ' same session pattern as GroupReport6, and any other value collects nothing.
                Select Case _permissionsReportType
                    Case 1
                        If IsNothing(_userName) <> True Then

                            blnIsConnected = DirectoryUtilities.EstablishSession(_targetHost, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _userName)), _password)

                        End If

                        ' Scan option 1 needs all three container arguments; if any is Nothing, a
                        ' line is logged and no data is collected. Scan option 0 works from the
                        ' enumerated objects, and other values collect nothing.
                        If Me._scanOption = 1 Then

                            If IsNothing(_containerDnList) = False And IsNothing(_accessLevels) = False And IsNothing(_includeChildContainers) = False Then
                                Call CollectGroupPermissions(_adEnumerationDbName, DatabaseFilePath, _userName2)
                            Else
                                DirectoryUtilities.WriteToLog(-1, "Invalid container list was passed.", ComponentName, "PrepareReport")
                            End If
                        ElseIf Me._scanOption = 0 Then
                            Call CollectAccessRights(_adEnumerationDbName, DatabaseFilePath, _userName2)
                        End If

                        If IsNothing(_userName) <> True Then
                            If blnIsConnected = True Then
                                DirectoryUtilities.RemoveSession(_targetHost)
                            End If

                        End If

                    Case 2

                        If IsNothing(_userName) <> True Then

                            blnIsConnected = DirectoryUtilities.EstablishSession(_targetHost, Trim(DirectoryUtilities.QualifiedUserName(_domainName, _userName)), _password)

                        End If

                        If Me._scanOption = 1 Then

                            If IsNothing(_containerDnList) = False And IsNothing(_accessLevels) = False And IsNothing(_includeChildContainers) = False Then
                                Call CollectGroupAudit(_adEnumerationDbName, DatabaseFilePath, _userName2)
                            Else
                                DirectoryUtilities.WriteToLog(-1, "Invalid container list was passed.", ComponentName, "PrepareReport")
                            End If
                        ElseIf Me._scanOption = 0 Then
                            Call CollectEnumeratedGroupAuditing(_adEnumerationDbName, DatabaseFilePath, _userName2)
                        End If

                        If IsNothing(_userName) <> True Then
                            If blnIsConnected = True Then
                                DirectoryUtilities.RemoveSession(_targetHost)
                            End If

                        End If
                End Select

            End If


        End If


        objProcessingDlg.CloseDialog()


        ' Status "D" is recorded unless _cancelRequested is True by this point, in which case
        ' _completedNormally stays False and "C" is recorded.
        If _cancelRequested = False Then
            _completedNormally = True

        End If

        iStatus = "D"

        If _completedNormally = False Then
            iStatus = "C"
        End If

        DirectoryUtilities.SetReportCollectionStatus(_domainName, _targetHost, _reportName, strReportName, _errorSource, iStatus)


        ' Only permissions reports get a header entry, written to the same _errorSource database
        ' as the status.
        If Me._objectType = 4 Then
            DirectoryUtilities.SavePermissionsReportHeaderInfo(_errorSource, _domainName, _targetHost, _reportName, DatabaseFilePath)
        End If

        ' Quick report runs delete their tblADEnum rows whose ClassName equals _className from the
        ' enumeration database, so the enumerated rows do not remain after the run.
        If _isFromQuickReport = True Then
            DirectoryUtilities.DeleteTableRows("tblADEnum", DirectoryUtilities.CurrentPath(_adEnumerationDbName), "[ClassName]=" + DirectoryUtilities.Quotes(_className))
        End If


        ' The cursor is restored to the default once the work is finished.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub


End Class
End Namespace
