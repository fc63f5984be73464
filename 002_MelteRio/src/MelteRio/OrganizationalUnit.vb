' Collects data for organizational-unit reports and permissions reports from a directory host,
' showing progress in a dialog. A caller first sets the connection properties, then calls
' CollectData or CollectPermissionsReportData. Those methods copy their arguments into the private
' fields, build the qualified user name and show a ReportProgressController with this object as
' its data collector. PrepareReport needs the controller those methods create. It makes sure the
' directory has been enumerated into the enumeration database, either by class or by an LDAP
' query, runs the export chosen by the report name or permissions type, then closes the dialog and
' records a collection status. The steps share their state through the private fields rather than
' through parameters.
Imports System.DirectoryServices
Imports ActiveDirectory
Imports ActiveDirectory.AdHelper

Namespace MelteRio
<System.Runtime.InteropServices.ProgId("OrganizationalUnit_NET.OrganizationalUnit")> _
Partial Public Class OrganizationalUnit

    Private Const ProgramId = "OrganizationalUnit"
    Private Const DisplayName = "Organizational Unit"

    Private _appPath As String
    Private _connectAsUser As String
    Private _domainName As String
    Private _password As String
    Private _hostName As String
    Private _errorLogFile As String
    ''' <summary>
    ''' Class names passed by the caller. Element 0 also becomes _className, and it is the only
    ''' class whose empty enumeration makes EnumerateDirectoryObjects fail.
    ''' </summary>
    Private _classNames As Object
    Private _className As String
    Private _reportName As String
    Private _adEnumerationDbName As String
    ''' <summary>
    ''' Database used for group enumeration (table tblADGroupEnum); only CollectData sets it, from
    ''' its optional argument.
    ''' </summary>
    Private _adObjectEnumerationDbName As String
    Private _reportDbName As String
    ''' <summary>
    ''' Kept from the callers' lngWndHandle; the enumeration in this file passes the progress
    ''' dialog's hidden text box handle instead.
    ''' </summary>
    Private _windowHandle As Int32
    ''' <summary>
    ''' Domain-qualified account built by the collect methods, e.g. domain CORP and user admin give
    ''' CORP\admin; it is left unchanged when the user or the domain is blank.
    ''' </summary>
    Private _userName As String
    ''' <summary>
    ''' Reset to False by both collect methods; PrepareReport reads it at the end to set
    ''' _isReportCollected and the status letter.
    ''' </summary>
    Private _isCancelled As Boolean
    Private _isReportCollected As Boolean
    Private _insightReportItemObjects As Object
    ''' <summary>
    ''' Read only when _objectType is 4: 1 runs the permissions exports, 2 the auditing and ACL
    ''' exports, and any other value exports nothing.
    ''' </summary>
    Private _permissionsReportType As Int16
    ''' <summary>
    ''' 0 scans all nodes and needs an enumeration first; 1 scans only the selected containers.
    ''' </summary>
    Private _scanOption As Int16
    ''' <summary>
    ''' These three container arguments are only checked for Nothing in this file, before a
    ''' selected-container scan.
    ''' </summary>
    Private _containerDnList As Object
    Private _includeChildContainers As Object
    Private _containerEnumLevel As Object
    ''' <summary>
    ''' Passed to SetReportCollectionStatus and, for permissions reports, to
    ''' SavePermissionsReportHeaderInfo; CollectData fills it with the report database name,
    ''' CollectPermissionsReportData with its error-status argument.
    ''' </summary>
    Private _componentName As String
    ''' <summary>
    ''' Created anew by each collect method; PrepareReport and both enumeration helpers call into
    ''' it, so they need a collect method to have run first.
    ''' </summary>
    Private WithEvents objProcessingDlg As ReportProgressController
    ''' <summary>
    ''' Report type from the caller; the value 4 selects the permissions path throughout
    ''' PrepareReport.
    ''' </summary>
    Private _objectType As Int16
    Private _tableName As String
    ''' <summary>
    ''' Used in place of _hostName when counting rows after a query-based enumeration.
    ''' </summary>
    Private _targetHostName As String
    ''' <summary>
    ''' Chooses query-based enumeration in PrepareReport; _quickReportId then names the query and
    ''' may carry a custom query name after a dash.
    ''' </summary>
    Private _fromQuickReport As Boolean
    Private _quickReportId As String
    Private _appInstallFolder As String

    Public WriteOnly Property TargetHostName As String
        Set(value As String)
            _targetHostName = value
        End Set
    End Property

    Public Property AppInstallFolderPath As String
        Get
            Return _appInstallFolder
        End Get
        Set(value As String)
            _appInstallFolder = value
        End Set
    End Property

    ''' <summary>
    ''' Besides the field, the setter writes the shared DirectoryConstants.gstrAppPath, so the last
    ''' value set is what code reading that global sees.
    ''' </summary>
    Public Property AppPath() As String
        Set(ByVal value As String)
            _appPath = value

            DirectoryConstants.gstrAppPath = value
        End Set
        Get
            Return _appPath
        End Get
    End Property
    Public WriteOnly Property ErrorLogFile() As String
        Set(ByVal value As String)
            _errorLogFile = value
        End Set
    End Property
    Public WriteOnly Property HostName() As String
        Set(ByVal value As String)
            _hostName = value
        End Set
    End Property
    Public WriteOnly Property ConnectAsPassword As String
        Set(ByVal value As String)
            _password = value
        End Set
    End Property
    Public WriteOnly Property DomainName As String
        Set(ByVal value As String)
            _domainName = value
        End Set
    End Property
    Public WriteOnly Property ConnectAsUser As String
        Set(ByVal value As String)
            _connectAsUser = value
        End Set

    End Property

    ''' <summary>
    ''' Stores the array in gDpim, not in _insightReportItemObjects.
    ''' </summary>
    Public Function PutInsightReportItemObjects(ByVal varArrayofObjects) As Object
        gDpim = varArrayofObjects
    End Function

    ''' <summary>
    ''' Stores one report run's settings in the fields, then shows the progress dialog with this
    ''' object as its data collector; blnRefreshData is not read here.
    ''' </summary>
    Public Function CollectData( _
                                ByVal strReportID As String, _
                                 ByVal iReportType As Int16, _
                                ByRef varClassName As Object, _
                                ByVal strADEnumerationDBName As String, _
                                ByVal strOUReportDBName As String, _
                                ByVal strReportTableName As String, _
                                ByVal lngWndHandle As Int32, _
                                ByVal blnRefreshData As Boolean, _
                                ByVal IsScheduleMode As Boolean, _
                                Optional ByRef strADObjectEnumerationDBName As String = "") As String

        ' With Resume Next each failing statement is skipped; e.g. an empty varClassName leaves
        ' _className at its previous value while the later assignments still run.
        On Error Resume Next

        _classNames = varClassName
        _className = varClassName(0)
        _reportName = strReportID
        _adEnumerationDbName = strADEnumerationDBName
        _adObjectEnumerationDbName = strADObjectEnumerationDBName
        _reportDbName = strOUReportDBName
        _windowHandle = lngWndHandle
        _isCancelled = False
        _isReportCollected = False
        _componentName = _reportDbName
        _objectType = iReportType
        _tableName = strReportTableName


        If Not Len(Trim(_connectAsUser)) = 0 And Not Len(Trim(_domainName)) = 0 Then
            If Not _connectAsUser.Contains("\") Then
                _userName = _domainName & "\" & _connectAsUser
            Else
                _userName = _connectAsUser
            End If
        End If

        'Create the ProcessingDlg object        
        objProcessingDlg = New ReportProgressController
        ' The dialog is attached to the controller before ShowDialog, and IsScheduleMode is passed
        ' straight to it.
        Dim objProgress As New ProgressDialog
        objProcessingDlg.ProgressDialog = objProgress
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowCancelButton(True)
        ' The cancel button is shown but starts disabled; PrepareReport disables it again before
        ' its work.
        objProcessingDlg.CancelButtonEnabled = False
        'Show the processingdlg for the specified enum type 
        objProcessingDlg.ShowDialog(IsScheduleMode)
HandleErrorConditions:
        objProgress = Nothing

        Exit Function

ErrorHandler:

        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "DataCOM CollecData - Error")
        Resume HandleErrorConditions

    End Function


    ''' <summary>
    ''' Same flow as CollectData, with the extra permissions settings: report type, scan option and
    ''' the three container arguments that PrepareReport checks.
    ''' </summary>
    Public Sub CollectPermissionsReportData( _
                                ByVal strReportID As String, _
                                 ByVal iReportType As Int16, _
                                 ByVal iPermissionsReportType As Int16, _
                                ByRef varClassName As Object, _
                                ByVal strADEnumerationDBName As String, _
                                ByVal strReportDBName As String, _
                                ByVal strReportTableName As String, _
                                ByVal strReportErrorStatusInfoDbName As Object, _
                                ByVal iScanOption As Int16, _
                                ByVal varContainerDNList As Object, _
                                ByVal varIncludeChildContainers As Object, _
                                ByVal varContainerEnumLevel As Object, _
                                ByVal lngWndHandle As Int32, _
                                ByVal blnRefreshData As Boolean, _
                                ByVal IsScheduleMode As Boolean)


        ' As in CollectData, a failing statement is skipped and the rest still run.
        On Error Resume Next

        _classNames = varClassName
        _className = varClassName(0)
        _reportName = strReportID
        _adEnumerationDbName = strADEnumerationDBName
        _reportDbName = strReportDBName
        _windowHandle = lngWndHandle
        _isCancelled = False
        _isReportCollected = False
        _objectType = iReportType
        _permissionsReportType = iPermissionsReportType
        _tableName = strReportTableName
        _containerDnList = varContainerDNList
        _includeChildContainers = varIncludeChildContainers
        _containerEnumLevel = varContainerEnumLevel
        ' Unlike CollectData, the error-status database argument, not the report database, becomes
        ' _componentName.
        _componentName = strReportErrorStatusInfoDbName
        _scanOption = iScanOption

        ' As in CollectData, a user name that already contains a backslash is kept as given.
        If Not Len(Trim(_connectAsUser)) = 0 And Not Len(Trim(_domainName)) = 0 Then
            _userName = DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)
        End If

        'Create the ProcessingDlg object        
        objProcessingDlg = New ReportProgressController
        Dim objProgress As New ProgressDialog
        objProcessingDlg.ProgressDialog = objProgress
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.CancelButtonEnabled = False


        'Show the processingdlg for the specified enum type 
        objProcessingDlg.ShowDialog(IsScheduleMode)
HandleErrorConditions:
        Exit Sub

ErrorHandler:

        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "DataCOM CollecData - Error")
        Resume HandleErrorConditions

    End Sub


    ''' <summary>
    ''' Runs the collected report in three stages: ensure an enumeration exists, run the export for
    ''' the report, then close the dialog and save the collection status. It reads the fields set by
    ''' a collect method and uses objProcessingDlg throughout.
    ''' </summary>
    Public Sub PrepareReport()
        Dim blnRetVal As Boolean
        Dim strCurrentTime As String

        On Error GoTo ErrorHandler

        objProcessingDlg.EnableCancelButton(False)
        objProcessingDlg.SetReportDescription("Preparing to collect report...")

        ' Permissions reports enumerate only for an all-nodes scan; a selected-container scan goes
        ' straight to export.
        If _objectType = 4 Then
            If _scanOption = 0 Then
                blnRetVal = EnumerateDirectoryObjects()
            Else
                blnRetVal = True
            End If
        Else
            ' Ordinary reports enumerate by class, quick reports by their LDAP query; the insight
            ' report and report 9 skip both.
            If Not _fromQuickReport Then
                ' The insight report and report 9 read only _reportDbName, so they need no
                ' directory enumeration.
                If Not (_reportName = "organizationalUnitInsightReport") And Not (_reportName = "organizationalUnitReport9") Then
                    blnRetVal = EnumerateDirectoryObjects()
                Else
                    blnRetVal = True
                End If
            Else
                If Not _reportName = "organizationalUnitInsightReport" And Not _reportName = "organizationalUnitReport9" Then
                    blnRetVal = EnumerateDirectoryByQuery()
                Else
                    blnRetVal = True
                End If
            End If
        End If

        ' When enumeration fails no export runs, but the dialog is still closed and a status
        ' written below.
        If blnRetVal = True Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            ' ************************** Starting the processing of the report *******************************

            If Not (_objectType = 4) Then
                ' strCurrentTime is assigned only on this path; for permissions reports it is
                ' still Nothing when the status is written.
                strCurrentTime = GetReportTitle(_reportName)

                Select Case _reportName
                    Case "organizationalUnitReport1"
                        ExportOuGeneralProperties(_adEnumerationDbName, _reportDbName, _userName)
                    Case "organizationalUnitReport2"
                        ExportManagedByInfo(_adEnumerationDbName, _reportDbName, _userName)
                    Case "organizationalUnitReport3"
                        ExportDirectoryObjects(_adEnumerationDbName, _reportDbName, _userName)
                    Case "organizationalUnitReport4"

                        ' Reports 4, 5 and 7 open a session to _hostName with the qualified user
                        ' and trimmed password around the export. They remove it only if
                        ' EstablishSession returned True. The test is for Nothing, so an empty
                        ' user name still attempts a session.
                        Dim functionReturnValue As Boolean = False
                        If Not IsNothing(_connectAsUser) Then
                            Dim ConnectAsUser As String
                            ConnectAsUser = DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)
                            functionReturnValue = EstablishSession(_hostName, Trim(ConnectAsUser), Trim(_password))
                        End If

                        ExportPermissions(_adEnumerationDbName, _reportDbName, _userName)

                        If Not IsNothing(_connectAsUser) Then
                            If functionReturnValue = True Then
                                RemoveSession(_hostName)
                            End If
                        End If
                    Case "organizationalUnitReport5"

                        Dim functionReturnValue As Boolean = False
                        If Not IsNothing(_connectAsUser) Then
                            Dim ConnectAsUser As String
                            ConnectAsUser = DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)
                            functionReturnValue = EstablishSession(_hostName, Trim(ConnectAsUser), Trim(_password))
                        End If

                        ExportAclReport(_adEnumerationDbName, _reportDbName, _userName)

                        If Not IsNothing(_connectAsUser) Then
                            If functionReturnValue = True Then
                                RemoveSession(_hostName)
                            End If
                        End If
                    Case "organizationalUnitReport6"
                        ExportGroupPolicyLinks(_adEnumerationDbName, _reportDbName, _userName)
                    Case "organizationalUnitReport7"
                        Dim functionReturnValue As Boolean = False
                        If Not IsNothing(_connectAsUser) Then
                            Dim ConnectAsUser As String
                            ConnectAsUser = DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)
                            functionReturnValue = EstablishSession(_hostName, Trim(ConnectAsUser), Trim(_password))
                        End If

                        ExportDelegations(_adEnumerationDbName, _reportDbName, _userName)

                        If Not IsNothing(_connectAsUser) Then
                            If functionReturnValue = True Then
                                RemoveSession(_hostName)
                            End If
                        End If
                    Case "organizationalUnitReport8"
                        SaveMembers(_adEnumerationDbName, _reportDbName, _userName)
                    Case "organizationalUnitReport9"
                        LoadOrganizationalUnitInfo(_reportDbName, _userName)
                    Case "organizationalUnitInsightReport"
                        CollectInsightData(_reportDbName, _userName)

                End Select

            Else

                ' Each permissions type wraps its export in the same session handling as reports
                ' 4, 5 and 7.
                Select Case _permissionsReportType

                    Case 1

                        Dim functionReturnValue As Boolean = False
                        If Not IsNothing(_connectAsUser) Then
                            Dim ConnectAsUser As String
                            ConnectAsUser = DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)
                            functionReturnValue = EstablishSession(_hostName, Trim(ConnectAsUser), Trim(_password))
                        End If

                        ' Scan option 1 needs all three container arguments; if any is Nothing the
                        ' problem is only logged and the session is still removed. Scan options
                        ' other than 0 and 1 export nothing.
                        If _scanOption = 1 Then       '' Selected containers

                            If Not IsNothing(_containerDnList) And Not IsNothing(_containerEnumLevel) And Not IsNothing(_includeChildContainers) Then
                                CollectOuPermissions(_adEnumerationDbName, _reportDbName, _userName)
                            Else
                                DirectoryUtilities.WriteToLog(-1, "Invalid container list was passed.", "OrganizationalUnit", "PrepareReport")
                            End If

                        ElseIf _scanOption = 0 Then   ''All Nodes 

                            ExportPermissions(_adEnumerationDbName, _reportDbName, _userName)

                        End If

                        If Not IsNothing(_connectAsUser) Then
                            If functionReturnValue = True Then
                                RemoveSession(_hostName)
                            End If
                        End If
                    ' Mirrors case 1, with ReportOuAuditing for selected containers and
                    ' ExportAclReport for all nodes.
                    Case 2

                        Dim functionReturnValue As Boolean = False
                        If Not IsNothing(_connectAsUser) Then
                            Dim ConnectAsUser As String
                            ConnectAsUser = DirectoryUtilities.QualifiedUserName(_domainName, _connectAsUser)
                            functionReturnValue = EstablishSession(_hostName, Trim(ConnectAsUser), Trim(_password))
                        End If
                        If _scanOption = 1 Then       '' Selected containers   

                            If Not IsNothing(_containerDnList) And Not IsNothing(_containerEnumLevel) And Not IsNothing(_includeChildContainers) Then
                                ReportOuAuditing(_adEnumerationDbName, _reportDbName, _userName)
                            Else
                                DirectoryUtilities.WriteToLog(-1, "Invalid container list was passed.", "OrganizationalUnit", "PrepareReport")
                            End If

                        ElseIf _scanOption = 0 Then   ''  All Nodes 

                            ExportAclReport(_adEnumerationDbName, _reportDbName, _userName)

                        End If
                        If Not IsNothing(_connectAsUser) Then
                            If functionReturnValue = True Then
                                RemoveSession(_hostName)
                            End If
                        End If
                End Select

            End If
        End If

        ' ************************* Report processing done ************************************************
HandleErrorConditions:
        ' Reached both after normal processing and through Resume from ErrorHandler. Error
        ' handling is off from here, so a failure while closing or saving status goes to the
        ' caller.
        On Error GoTo 0

        objProcessingDlg.CloseDialog()


        ' The status is D unless _isCancelled was set, so an enumeration failure or a handled
        ' error still records D; only a cancel records C.
        If Not _isCancelled Then
            _isReportCollected = True
        End If

        Dim strReportCollectionStatus As String = "D"
        If _isReportCollected = False Then strReportCollectionStatus = "C"

        DirectoryUtilities.SetReportCollectionStatus(_domainName, _hostName, _reportName, _
                                 strCurrentTime, _componentName, strReportCollectionStatus)

        ' Permissions reports also save header info for the report database.
        If _objectType = 4 Then
            DirectoryUtilities.SavePermissionsReportHeaderInfo(_componentName, _domainName, _hostName, _reportName, _
                _reportDbName)
        End If

        ' The method returns with the wait cursor showing.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Exit Sub

ErrorHandler:

        ' Logs the error and resumes at the cleanup, so the dialog still closes and a status is
        ' written.
        DirectoryUtilities.WriteToLog(-1, Err.Description, "OrganizationalUnit", "PrepareReport")
        Resume HandleErrorConditions

    End Sub


    'This function, checks whather the required AD is enumerated or not. 
    Private Function EnumerateDirectoryObjects() As Boolean
        ' Makes sure each class in _classNames has enumeration rows for _hostName, enumerating any
        ' class that has none. It returns True when _classNames is Nothing. On error the function
        ' value is never assigned, so the result defaults to False.
        On Error GoTo ErrorHandler

        Dim blnRetVal As Boolean = True
        Dim strADEnumerationTableName As String
        Dim strADEnumerationPath As String
        Dim xCount As Int32
        Dim lngWndHandle As Int32
        Dim lngRecCount As Int32
        Dim i As Int16
        Dim oADInfo As Object

        ' The progress dialog's hidden text box handle is what the enumeration object receives.
        lngWndHandle = objProcessingDlg.GetHiddenTextBoxHWND

        If Not IsNothing(_classNames) Then
            'Loop through the classarray
            xCount = UBound(_classNames)

            For i = 0 To xCount
                'Check whether the enumeration done for this class 
                If LCase(_classNames(i)) <> "group" Then
                    strADEnumerationTableName = "tblADEnum"
                    strADEnumerationPath = _adEnumerationDbName
                Else
                    strADEnumerationTableName = "tblADGroupEnum"
                    strADEnumerationPath = _adObjectEnumerationDbName
                End If

                ' Rows are matched on both host and class, so one database can hold several hosts.
                lngRecCount = GetRecordCount(strADEnumerationTableName, strADEnumerationPath, "[HostName] = " + Quotes(_hostName) + " and [ClassName] = " + Quotes(_classNames(i)))

                If lngRecCount = 0 Then

                    objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")

                    'Create the ADInfo object
                    oADInfo = CreateObject("EVRENO60Support.ADInfo")
                    oADInfo.ErrorLogFileName = _errorLogFile
                    If LCase(_classNames(i)) <> "group" Then
                        oADInfo.EnumObjects(_hostName, _userName, _password, strADEnumerationPath, _reportName, _classNames(i), "LDAP://" & _hostName & "/RootDSE", lngWndHandle)
                    Else
                        oADInfo.EnumGroupObjects(_hostName, _userName, _password, strADEnumerationPath, _reportName, _classNames(i), "LDAP://" & _hostName & "/RootDSE", lngWndHandle)
                    End If

                    'Destroy the object
                    oADInfo = Nothing
                End If

                ' Rows are counted again after enumeration. Only class 0 coming back empty stops
                ' the loop with False; e.g. for organizationalUnit and group, an empty group table
                ' still returns True.
                If lngRecCount = 0 Then
                    lngRecCount = GetRecordCount(strADEnumerationTableName, strADEnumerationPath, "[HostName] = " + Quotes(_hostName) + " and [ClassName] = " + Quotes(_classNames(i)))

                    If lngRecCount = 0 Then
                        If i = 0 Then
                            blnRetVal = False
                            Exit For
                        End If
                    End If
                End If

            Next i
        End If

        objProcessingDlg.SetReportItemDescription(String.Empty)
        EnumerateDirectoryObjects = blnRetVal
        oADInfo = Nothing

        Exit Function
ErrorHandler:

        blnRetVal = False

    End Function


    Private Function EnumerateDirectoryByQuery() As Boolean
        ' Enumerates the directory for a quick report, using either a saved custom query or a
        ' fixed filter for the report id. It returns True only if tblADEnum then holds rows for
        ' _targetHostName and _className. Any exception gives False.
        Dim blnRetVal As Boolean
        Dim lngRecCount As Int64
        Dim strCustomQueryName As String
        Dim astrArray() As String
        Dim astrProperties() As String
        Dim astrScopes() As String
        Dim strFilterString As String
        Dim strLDAPFilter As String
        Dim strScope As String

        Try
            strFilterString = ""
            strLDAPFilter = String.Empty
            strScope = String.Empty
            strCustomQueryName = String.Empty

            objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")

            ' An id such as QCustom-MyQuery becomes QCustom plus the query name MyQuery; with
            ' QCustom-a-b only a is kept. The field itself is overwritten, so the suffix is gone
            ' on any later call.
            If _quickReportId.Contains("-") Then
                astrArray = _quickReportId.Split("-"c)

                _quickReportId = astrArray(0)
                strCustomQueryName = astrArray(1)
            End If

            If _quickReportId = "QCustom" Then
                ' The lines after this call read strLDAPFilter, astrProperties and astrScopes for
                ' the custom query.
                GetCustomQueryDetailsFromDB(strCustomQueryName, _reportName, _
                    strLDAPFilter, astrProperties, _
                    astrScopes, _appInstallFolder)
                strFilterString = strLDAPFilter
                If Not astrProperties Is Nothing Then
                    ' Each property is enumerated with the same filter. Its scope flag, taken at
                    ' the same index in astrScopes, gives scope 1 when true and 2 when false, so
                    ' astrScopes must be at least as long as astrProperties.
                    For iCount As Int32 = 0 To astrProperties.Length - 1
                        If astrScopes(iCount) Then
                            strScope = 1
                        Else
                            strScope = 2
                        End If
                        EnumerateDirectoryStructure(astrProperties(iCount), _hostName, _domainName, _connectAsUser, _
                            _password, _className, strLDAPFilter, strScope, _adEnumerationDbName, _quickReportId)
                    Next
                End If
            Else
                strFilterString = GetLDAPFilterString(_quickReportId)
                ' The standard path first clears earlier tblADEnum rows for this class, then
                ' searches the whole subtree; the custom path does not clear rows.
                DeleteTableRows("tblADEnum", CurrentPath(_adEnumerationDbName), "[ClassName]=" + Quotes(_className))
                EnumerateDirectoryStructure("", _hostName, _domainName, _connectAsUser, _
                                                   _password, _className, strFilterString, SearchScope.Subtree, _adEnumerationDbName, _quickReportId)
            End If

            ' The count filters on _targetHostName, set through TargetHostName, not on _hostName.
            lngRecCount = GetRecordCount("tblADEnum", _adEnumerationDbName, "[HostName] = " + Quotes(_targetHostName) + " and [ClassName] = " + Quotes(_className))
            If lngRecCount = 0 Then
                blnRetVal = False
                GoTo ExitHere
            Else
                blnRetVal = True
            End If
        Catch ex As Exception
            ' Any exception, including one from enumeration or a scope value that does not convert
            ' to Boolean, makes the result False.
            blnRetVal = False
        End Try

ExitHere:
        EnumerateDirectoryByQuery = blnRetVal
    End Function


    ''' <summary>
    ''' Both known quick report ids map to the same organizational-unit category filter; any other
    ''' id gives an empty filter. The ByRef argument is not changed.
    ''' </summary>
    Public Function GetLDAPFilterString(ByRef strReportID As String) As String
        If strReportID = "QOUReport001" Then
            GetLDAPFilterString = "(Objectcategory=OrganizationalUnit)"

        ElseIf strReportID = "QOUReport002" Then
            GetLDAPFilterString = "(Objectcategory=OrganizationalUnit)"
        Else
            GetLDAPFilterString = ""
        End If
    End Function

End Class
End Namespace
