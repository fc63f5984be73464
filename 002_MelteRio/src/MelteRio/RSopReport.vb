' Collects Resultant Set of Policy data from a host's WMI "root\RSOP\Computer" namespace and
' appends each effective setting as a row to a report table in an ADO database. CollectData stores
' the report parameters and rejects hosts whose OS version probe returns 400 or 500. Otherwise it
' builds the ReportProgressController, which PrepareReport and every collector then use without a
' null check, so CollectData must run before them. PrepareReport picks one collector from the
' report ID; each collector opens its own WMI connection through ConnectServer, opens an empty
' recordset on mstrReportTableName and turns WMI instances into display rows. A cancel event from
' the dialog sets mblnStopCollection, which every loop polls, and PrepareReport finally writes a
' completion status.
Option Strict Off
Option Explicit On

Imports ActiveDirectory

Namespace MelteRio
<System.Runtime.InteropServices.ProgId("RSopReport_NET.RSopReport")> Public Class RSopReport

    ''' <summary>
    ''' Passed as the module name to WriteToLog and SetErrorInfo, so every log or error entry from
    ''' this class carries the same source label.
    ''' </summary>
    Const MODULE_NAME As String = "RSoP"
    ''' <summary>
    ''' Backing field for AppPath; the property setter also copies the value into the shared
    ''' DirectoryConstants.gstrAppPath.
    ''' </summary>
    Private mstrAppPath As String
    ''' <summary>
    ''' Built in CollectData only when both the connect-as user and the domain are non-blank, for
    ''' example user "svc1" and domain "corp" give "CN=svc1, DC=corp"; it is then handed to the
    ''' collector chosen in PrepareReport.
    ''' </summary>
    Private mstrADDomainUserName As String
    ''' <summary>
    ''' The host whose RSoP namespace is queried. It is also written into both the HostName and
    ''' "Object Name" columns of every row, and it keys session handling and status writes.
    ''' </summary>
    Private mstrHostName As String
    Private mstrConnectAsPassword As String
    ''' <summary>
    ''' Used three ways: qualified with the user name for WMI and session logons, written to the
    ''' DomainName column of every row, and shown in the progress text.
    ''' </summary>
    Private mstrDomainName As String
    ''' <summary>
    ''' When this is Nothing, CollectData skips the session step. An empty string still counts as
    ''' set, because IsNothing only tests for a null reference.
    ''' </summary>
    Private mstrConnectAsUser As String
    ''' <summary>
    ''' Drives both the collector choice in PrepareReport and the label from GetLastReportType.
    ''' Collectors that need several key tables append suffixes such as "-pwdpolicy1" before passing
    ''' it to GetRSoPPoliciesTitle.
    ''' </summary>
    Private mstrReportID As String
    Private mstrADEnumerationDBName As String
    ''' <summary>
    ''' The database every collector opens for writing rows. SetReportCollectionStatus and
    ''' SetErrorInfo also target it.
    ''' </summary>
    Private mstrOUReportDBName As String
    Private mstrTargetHostName As String
    ''' <summary>
    ''' A zero handle means no window to own a message box, so CollectData writes to the log
    ''' instead. The value is also passed to GetOSVersion.
    ''' </summary>
    Private mlngWndHandle As Integer
    Private mstrErrorLogFile As String
    ''' <summary>
    ''' Cleared at the start of each CollectData call and set by CancelOperation. Every enumeration
    ''' loop checks it before handling the next item, so a cancel takes effect between rows, not in
    ''' the middle of one.
    ''' </summary>
    Private mblnStopCollection As Boolean
    ''' <summary>
    ''' Set only by PrepareReport, after the collector returns, when no cancel was requested. It
    ''' decides whether the final status code is "D" or "C".
    ''' </summary>
    Private mblnIsCollected As Boolean
    ''' <summary>
    ''' Declared WithEvents so that CancelOperation can handle the dialog's cancel event.
    ''' CollectData creates it, and every collector calls it directly for progress text and the
    ''' cancel button.
    ''' </summary>
    Private WithEvents objProcessingDlg As ReportProgressController
    Private mshtReportType As Short
    ''' <summary>
    ''' The table every collector appends to. Each collector writes its own column set (for example
    ''' "Policy"/"Setting" or "Service Name"/"Startup Mode"), so the table supplied must match the
    ''' report ID.
    ''' </summary>
    Private mstrReportTableName As String
    Private mstrRSoPTarget As String

    ''' <summary>
    ''' Stores into mstrRSoPTarget. All connections and row values in this class use mstrHostName,
    ''' which the HostName property sets.
    ''' </summary>
    Public WriteOnly Property TargetHostName() As String
        Set(ByVal Value As String)
            mstrRSoPTarget = Value
        End Set
    End Property

    ''' <summary>
    ''' Reading returns the stored value. Writing also updates DirectoryConstants.gstrAppPath, so
    ''' code that reads that shared setting sees the new path.
    ''' </summary>
    Public Property AppPath() As String
        Get
            AppPath = mstrAppPath
        End Get
        Set(ByVal Value As String)
            mstrAppPath = Value
            DirectoryConstants.gstrAppPath = Value
        End Set
    End Property

    Public WriteOnly Property ErrorLogFile() As String
        Set(ByVal Value As String)
            mstrErrorLogFile = Value
        End Set
    End Property

    Public WriteOnly Property HostName() As String
        Set(ByVal Value As String)
            mstrHostName = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed trimmed to EstablishSession, but unchanged to ConnectServer for each WMI logon.
    ''' </summary>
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

    ''' <summary>
    ''' Combined with DomainName through QualifiedUserName for both the session and the WMI logons.
    ''' </summary>
    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal Value As String)
            mstrConnectAsUser = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies the arguments into fields and resets the run flags. If a user is set, it opens a
    ''' temporary session, probes the host's OS version, and removes the session again. It then
    ''' either records an "E" status and stops, or builds and shows the progress dialog through
    ''' which the actual collection is driven.
    ''' </summary>
    Public Function CollectData(ByVal strReportID As String, ByVal iReportType As Short, ByVal strADEnumerationDBName As String, ByVal strOUReportDBName As String, ByVal strReportTableName As String, ByVal lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean) As String

        ' Every failing statement is skipped and execution continues. For example, a failed
        ' GetOSVersion leaves iOSVersion at 0, which is neither 400 nor 500, so the dialog is
        ' still shown.
        On Error Resume Next

        Dim rsReportData As Object
        Dim blnSetRSoPConnection As Boolean
        Dim iOSVersion As Integer

        mstrReportID = strReportID
        mstrADEnumerationDBName = strADEnumerationDBName
        mstrOUReportDBName = strOUReportDBName
        mlngWndHandle = lngWndHandle
        ' Both flags are reset here so that a cancel or success from an earlier run on the same
        ' instance cannot make this run stop early or report the wrong status.
        mblnStopCollection = False
        mblnIsCollected = False
        mshtReportType = iReportType
        mstrReportTableName = strReportTableName

        '////for target computer related
        If Not Len(Trim(mstrConnectAsUser)) = 0 And Not Len(Trim(mstrDomainName)) = 0 Then
            ' Only built when both names contain non-space characters; with either blank, the
            ' field keeps whatever value an earlier call left in it.
            mstrADDomainUserName = "CN=" & mstrConnectAsUser & ", " & "DC=" & mstrDomainName
        End If

        ' The session is opened with the domain-qualified, trimmed user name and the trimmed
        ' password. blnSetRSoPConnection records whether it succeeded, so the teardown below only
        ' removes a session this call created.
        If Not IsNothing(mstrConnectAsUser) Then
            blnSetRSoPConnection = DirectoryUtilities.EstablishSession(mstrHostName, Trim(DirectoryUtilities.QualifiedUserName(mstrDomainName, mstrConnectAsUser)), Trim(mstrConnectAsPassword))
        End If

        ' The OS probe runs between EstablishSession and RemoveSession, so it can use the
        ' session's credentials when one was opened.
        iOSVersion = DirectoryUtilities.GetOSVersion(mstrHostName, mlngWndHandle)

        ' Nested checks ensure RemoveSession runs only for a user that was set and only when
        ' EstablishSession reported success.
        If Not IsNothing(mstrConnectAsUser) Then
            If blnSetRSoPConnection Then
                DirectoryUtilities.RemoveSession(mstrHostName)
            End If
        End If

        ' The code treats versions 400 and 500 as unsupported, as its messages state. No dialog is
        ' created in that case, so PrepareReport must not be called afterwards.
        If iOSVersion = 400 Or iOSVersion = 500 Then
            ' With a window handle, the user sees a warning; without one, as in unattended runs,
            ' the same condition is only written to the log with code 0.
            If mlngWndHandle <> 0 Then
                MsgBox("RSoP reports can be generated for Domain Controllers running Windows Server 2003 and later.", MsgBoxStyle.Exclamation, "EVRENO")
            Else
                DirectoryUtilities.WriteToLog(0, "RSoP reports can be generated only for computers running Windows Server 2003 and later.", MODULE_NAME, "CollectData")
            End If
            ' Records status "E" and passes the report ID for both the report-ID and the
            ' last-report-type arguments, since no report label is computed on this path.
            DirectoryUtilities.SetReportCollectionStatus(mstrDomainName, mstrHostName, mstrReportID, mstrReportID, mstrOUReportDBName, "E")
            Exit Function
        End If

        ' The controller gets the dialog form and a reference back to this object through
        ' DataCollectorObject. The cancel button is shown but disabled until a collector calls
        ' EnableCancelButton(True).
        objProcessingDlg = New ReportProgressController
        Dim FrmDlg As New ProgressDialog
        objProcessingDlg.ProgressDialog = FrmDlg
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.CancelButtonEnabled = False
        ' IsScheduleMode is handed to the controller, which decides how the dialog is displayed.
        objProcessingDlg.ShowDialog(IsScheduleMode)

Cleanup:
        rsReportData = Nothing
        Exit Function

ErrorHandler:

        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "DataCOM CollecData - Error")
        Resume Cleanup

    End Function

    ''' <summary>
    ''' Runs one collection against objProcessingDlg, which CollectData created. It disables cancel
    ''' during setup and probes the WMI connection. It then runs the collector for the current
    ''' report ID, closes the dialog, and writes the final status. An unknown ID runs no collector
    ''' but still writes a status.
    ''' </summary>
    Public Sub PrepareReport()

        Dim objWMILocator As Object
        Dim strLastReportType As String
        Dim strCompleteStatus As String

        objProcessingDlg.EnableCancelButton(False)
        objProcessingDlg.SetReportDescription("Preparing to collect...")
        ' The default cursor is shown while collecting, and the wait cursor is restored at the end
        ' of this method.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        '////set last report type befoe collecting/////
        strLastReportType = GetLastReportType(mstrReportID)
        '////get WMI object connected to RSoP DB
        Call ConnectServer(mstrHostName, "root\RSOP\Computer", DirectoryUtilities.QualifiedUserName(mstrDomainName, mstrConnectAsUser), mstrConnectAsPassword, objWMILocator)

        ' Only the locator object is tested here, not ConnectServer's Boolean result. The probe
        ' connection is then dropped, because each collector opens its own connection again.
        If Not IsNothing(objWMILocator) Then
            ' Each report ID from 1 to 13 maps to exactly one collector, and all collectors
            ' receive the same three arguments.
            Select Case mstrReportID
                Case "RsopReportReport1"
                    GetRSoPPasswordPolicy(mstrADEnumerationDBName, mstrOUReportDBName, mstrADDomainUserName)
                Case "RsopReportReport2"
                    GetRSoPAccountLockoutPolicy(mstrADEnumerationDBName, mstrOUReportDBName, mstrADDomainUserName)
                Case "RsopReportReport3"
                    GetRSoPKerberosPolicy(mstrADEnumerationDBName, mstrOUReportDBName, mstrADDomainUserName)
                Case "RsopReportReport4"
                    GetRSoPAuditPolicy(mstrADEnumerationDBName, mstrOUReportDBName, mstrADDomainUserName)
                Case "RsopReportReport5"
                    GetRSoPUserRightsAssignmentPolicy(mstrADEnumerationDBName, mstrOUReportDBName, mstrADDomainUserName)
                Case "RsopReportReport6"
                    GetRSoPEventLogPolicy(mstrADEnumerationDBName, mstrOUReportDBName, mstrADDomainUserName)
                Case "RsopReportReport7"
                    GetRSoPRestrictedGroupsPolicy(mstrADEnumerationDBName, mstrOUReportDBName, mstrADDomainUserName)
                Case "RsopReportReport8"
                    GetRSoPSystemServicesPolicy(mstrADEnumerationDBName, mstrOUReportDBName, mstrADDomainUserName)
                Case "RsopReportReport9"
                    GetRSoPRegistryPolicy(mstrADEnumerationDBName, mstrOUReportDBName, mstrADDomainUserName)
                Case "RsopReportReport10"
                    GetRSoPFilePolicy(mstrADEnumerationDBName, mstrOUReportDBName, mstrADDomainUserName)
                Case "RsopReportReport11"
                    GetRSoPIPSecurityPolicy(mstrADEnumerationDBName, mstrOUReportDBName, mstrADDomainUserName)
                Case "RsopReportReport12"
                    GetRSoPGroupPolicyObjects(mstrADEnumerationDBName, mstrOUReportDBName, mstrADDomainUserName)
                Case "RsopReportReport13"
                    GetRSoPGroupPolicyObjectLinks(mstrADEnumerationDBName, mstrOUReportDBName, mstrADDomainUserName)
            End Select
        End If

        ' The dialog closes before the status write, whether the collector finished, was
        ' cancelled, or never ran because the probe connection failed.
        objProcessingDlg.CloseDialog()

        ' For example, a cancel sets mblnStopCollection to True, so mblnIsCollected stays False
        ' and the status becomes "C". A run without a cancel gets "D", even if the connection
        ' failed and no rows were written.
        If Not mblnStopCollection Then
            mblnIsCollected = True
        End If

        strCompleteStatus = "D"
        If Not mblnIsCollected Then
            strCompleteStatus = "C"
        End If

        ' The label from GetLastReportType goes in as the last report type. For an ID outside the
        ' thirteen known ones, that label is Nothing.
        Call DirectoryUtilities.SetReportCollectionStatus(mstrDomainName, mstrHostName, mstrReportID, strLastReportType, mstrOUReportDBName, strCompleteStatus)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

    End Sub

    ''' <summary>
    ''' Maps the thirteen plain report IDs to their display labels, which are used in progress text,
    ''' log entries and the status record. There is no Case Else, so any other string, including
    ''' suffixed forms such as "RsopReportReport1-pwdpolicy1", returns Nothing.
    ''' </summary>
    Private Function GetLastReportType(ByRef strReportID As String) As String

        Select Case strReportID
            Case "RsopReportReport1"
                GetLastReportType = "RSoPReport-Password"
            Case "RsopReportReport2"
                GetLastReportType = "RSoPReport-Account Lockout"
            Case "RsopReportReport3"
                GetLastReportType = "RSoPReport-Kerberos"
            Case "RsopReportReport4"
                GetLastReportType = "RSoPReport-Audit"
            Case "RsopReportReport5"
                GetLastReportType = "RSoPReport-User Rights Assignment"
            Case "RsopReportReport6"
                GetLastReportType = "RSoPReport-EventLog"
            Case "RsopReportReport7"
                GetLastReportType = "RSoPReport-Restricted Groups"
            Case "RsopReportReport8"
                GetLastReportType = "RSoPReport-System Services"
            Case "RsopReportReport9"
                GetLastReportType = "RSoPReport-Registry"
            Case "RsopReportReport10"
                GetLastReportType = "RSoPReport-File System"
            Case "RsopReportReport11"
                GetLastReportType = "RSoPReport-IP Security"
            Case "RsopReportReport12"
                GetLastReportType = "RSoPReport-RSoP GPOs"
            Case "RsopReportReport13"
                GetLastReportType = "RSoPReport-RSoP GPLinks"
        End Select

    End Function

    ''' <summary>
    ''' Builds a path under the "ProgramData" value from the install state, reading that value
    ''' twice. A backslash is added only when the value lacks one. For example, "C:\Data" with
    ''' "a.txt" gives "C:\Data\a.txt", and "C:\Data\" gives the same result.
    ''' </summary>
    Public Function CurrentPath(ByRef strFileName As String) As String

        CurrentPath = DirectoryUtilities.RetrieveDataFromInstallState("ProgramData") & IIf(Right(DirectoryUtilities.RetrieveDataFromInstallState("ProgramData"), 1) <> "\", "\", "") & strFileName

    End Function

    ''' <summary>
    ''' Runs the query held in strWMIRSoPClassName (a full "Select * from ..." statement from
    ''' GetRSoPPoliciesTitle). It looks at instances with precedence 1, reads the identifier
    ''' property chosen by strRSoPKeyType, and compares it case-insensitively with strRSoPKeyName.
    ''' The first match is returned, and the setting text and source GPO name go back through the
    ''' ByRef arguments. Optional arguments default to the literal "Nothing", which marks an output
    ''' the caller did not request.
    ''' </summary>
    Private Function GetRSopKeySettings(ByRef objWMILocator As Object, ByRef strWMIRSoPClassName As String, ByRef strRSoPKeyName As String, ByVal strRSoPKeyType As String, Optional ByRef strRSoPKeySettingsName As String = "Nothing", Optional ByRef strSourceGPOName As String = "Nothing") As Object

        ' Instances that lack a property raise errors that are skipped here; the explicit resets
        ' before each read make a failed read fall back to 0 or an empty string.
        On Error Resume Next

        Dim objWMIRSoPObjectCollection As Object
        Dim objWMIRSoPObject As Object
        Dim objRSoPValueName As String
        Dim strGPOID As String
        Dim TmpPrecedence As Short
        Dim TmpRSoPElement As Object

        TmpRSoPElement = Nothing

        ' Refreshes the progress text and enables cancel on every call, which happens once for
        ' each key the caller looks up.
        objProcessingDlg.SetReportDescription("Collecting '" & GetLastReportType(mstrReportID) & "' report for '" & mstrDomainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        If Not IsNothing(objWMILocator) Then
            ' Outputs the caller supplied are blanked, so a value left over from the previous key
            ' cannot leak into this one. An output still holding the "Nothing" marker keeps it, so
            ' later checks know it was not requested.
            If strRSoPKeySettingsName <> "Nothing" Then
                strRSoPKeySettingsName = String.Empty
            End If
            If strSourceGPOName <> "Nothing" Then
                strSourceGPOName = String.Empty
            End If

            objWMIRSoPObjectCollection = objWMILocator.ExecQuery(strWMIRSoPClassName)

            ' GetInputState is tested first, so DoEvents runs only when input is pending. A cancel
            ' click can therefore be handled without pumping messages on every instance.
            For Each objWMIRSoPObject In objWMIRSoPObjectCollection
                If DirectoryConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                If mblnStopCollection Then Exit For

                Err.Clear()
                TmpPrecedence = 0
                ' Precedence is reset to 0 before the read. An instance whose precedence cannot be
                ' read or converted counts as 0 and is skipped, since only the winning value,
                ' precedence 1, is reported.
                TmpPrecedence = CShort(objWMIRSoPObject.precedence)

                If (TmpPrecedence = 1) Then

                    Err.Clear()
                    objRSoPValueName = String.Empty
                    ' Cleared for each precedence-1 candidate, so the name computed below always
                    ' belongs to the instance being examined.
                    strSourceGPOName = String.Empty

                    ' The key type is lowercased first, so a caller passing "UserRight" still
                    ' selects the UserRight property. Any type not listed leaves the value empty,
                    ' and nothing can match.
                    Select Case LCase(strRSoPKeyType)
                        Case "keyname"
                            objRSoPValueName = objWMIRSoPObject.keyname
                        Case "category"
                            objRSoPValueName = objWMIRSoPObject.category
                        Case "userright"
                            objRSoPValueName = objWMIRSoPObject.UserRight
                        Case "groupname"
                            objRSoPValueName = objWMIRSoPObject.GroupName
                        Case "service"
                            objRSoPValueName = objWMIRSoPObject.Service
                    End Select

                    Err.Clear()

                    strGPOID = String.Empty
                    ' Reset before the read, so an instance without a GPOID gives an empty ID and
                    ' the "Unknown GPO name" branch below.
                    strGPOID = objWMIRSoPObject.GPOID

                    If strSourceGPOName <> "Nothing" Then
                        ' The name is resolved through GetSourceGPOName, which runs its own
                        ' RSOP_GPO query each time.
                        If Not DirectoryUtilities.ISEmpty(strGPOID) Then
                            strSourceGPOName = GetSourceGPOName(objWMILocator, strGPOID)
                        Else
                            strSourceGPOName = "Unknown GPO name"
                        End If
                    End If

                    ' Both the wanted key and the instance's value must be non-empty. Both sides
                    ' are lowercased, so "minimumpasswordage" matches "MinimumPasswordAge".
                    If Not DirectoryUtilities.ISEmpty(strRSoPKeyName) Then
                        If Not DirectoryUtilities.ISEmpty(objRSoPValueName) Then
                            If LCase(objRSoPValueName) = LCase(strRSoPKeyName) Then
                                If strRSoPKeySettingsName <> "Nothing" Then
                                    Err.Clear()
                                    strRSoPKeySettingsName = String.Empty
                                    ' The setting is converted to a string. Boolean settings
                                    ' become "True" or "False" and are turned into Enabled or
                                    ' Disabled below; numbers such as "42" pass through unchanged.
                                    strRSoPKeySettingsName = objWMIRSoPObject.Setting

                                    'Enabled, Disabled
                                    If strRSoPKeySettingsName = "True" Then
                                        ' Only the exact strings "True" and "False" are mapped, so
                                        ' any other text is returned as it stands.
                                        strRSoPKeySettingsName = "Enabled"
                                    ElseIf strRSoPKeySettingsName = "False" Then
                                        strRSoPKeySettingsName = "Disabled"
                                    End If
                                End If

                                ' The matching instance is kept so callers that need extra
                                ' properties, such as Success, Failure or AccountList, can read
                                ' them. The loop stops at the first match, so later duplicates are
                                ' ignored.
                                TmpRSoPElement = objWMIRSoPObject

                                Exit For

                            End If
                        End If
                    End If

                End If
            Next

            ' With no match, the name computed for the last non-matching precedence-1 instance
            ' would otherwise be returned, so it is cleared here unless the output was never
            ' requested.
            If TmpRSoPElement Is Nothing AndAlso strSourceGPOName <> "Nothing" Then
                strSourceGPOName = String.Empty
            End If

        End If

        ' Both paths give callers Nothing when no instance matched, since TmpRSoPElement stays
        ' Nothing and an unassigned function result is also Nothing.
        If Not objWMIRSoPObject Is Nothing Then
            GetRSopKeySettings = TmpRSoPElement
        End If

        Exit Function

ErrorHandler:

        MsgBox(Err.Description, vbOKOnly, "GetRSoPKeySettings - Error")
        MsgBox("strRSoPKeyName =" & strRSoPKeyName, vbOKOnly, "GetRSoPKeySettings")
        MsgBox("strWMIRSoPClassName =" & strWMIRSoPClassName, vbOKOnly, "GetRSoPKeySettings")

    End Function


    ''' <summary>
    ''' Fills two parallel arrays from a suffixed report ID: WMI key names and the display titles
    ''' written to the "Policy" column. Both arrays are ReDim'd to the same upper bound, and callers
    ''' index both with one counter, so pairs must stay aligned. An unmatched ID leaves the arrays
    ''' untouched, which is why callers reset them to Nothing between passes.
    ''' </summary>
    Private Sub GetRSoPPoliciesTitle(ByVal strReportID As String, ByVal strWMIRSoPClassName As String, ByRef strRSoPKeyName() As String, ByRef strRSoPKeySettingsName() As String, ByRef strSQL As String)


        Select Case strReportID
            ' Numeric password settings; the caller pairs this case with
            ' RSOP_SecuritySettingNumeric.
            Case "RsopReportReport1-pwdpolicy1"
                ReDim strRSoPKeyName(3)
                strRSoPKeyName(0) = "MinimumPasswordAge"
                strRSoPKeyName(1) = "PasswordHistorySize"
                strRSoPKeyName(2) = "MaximumPasswordAge"
                strRSoPKeyName(3) = "MinimumPasswordLength"

                ReDim strRSoPKeySettingsName(3)
                strRSoPKeySettingsName(0) = "Minimum password age (days)"
                strRSoPKeySettingsName(1) = "Enforce password history (passwords remembered)"
                strRSoPKeySettingsName(2) = "Maximum password age (days)"
                strRSoPKeySettingsName(3) = "Minimum password length (characters)"

            ' Boolean password settings; the caller pairs this case with
            ' RSOP_SecuritySettingBoolean, so their values come back as Enabled or Disabled.
            Case "RsopReportReport1-pwdpolicy2"

                ReDim strRSoPKeyName(1)
                strRSoPKeyName(0) = "PasswordComplexity"
                strRSoPKeyName(1) = "ClearTextPassword"

                ReDim strRSoPKeySettingsName(1)
                strRSoPKeySettingsName(0) = "Password must meet complexity requirements"
                strRSoPKeySettingsName(1) = "Store passwords using reversible encryption"

            ' Selected by the unsuffixed ID, because the account lockout collector makes a single
            ' pass over numeric settings.
            Case "RsopReportReport2"
                ReDim strRSoPKeyName(2)
                strRSoPKeyName(0) = "LockoutDuration"
                strRSoPKeyName(1) = "LockoutBadCount"
                strRSoPKeyName(2) = "ResetLockoutCount"

                ReDim strRSoPKeySettingsName(2)
                strRSoPKeySettingsName(0) = "Account lockout duration (minutes)"
                strRSoPKeySettingsName(1) = "Account lockout threshold (invalid logon attempts)"
                strRSoPKeySettingsName(2) = "Reset account lockout counter after (minutes)"

            ' The two Kerberos cases follow the password layout, with numeric keys here and the
            ' one boolean key in the next case.
            Case "RsopReportReport3-kerberpspolicy1"

                ReDim strRSoPKeyName(3)
                strRSoPKeyName(0) = "MaxServiceAge"
                strRSoPKeyName(1) = "MaxTicketAge"
                strRSoPKeyName(2) = "MaxClockSkew"
                strRSoPKeyName(3) = "MaxRenewAge"

                ReDim strRSoPKeySettingsName(3)
                strRSoPKeySettingsName(0) = "Maximum lifetime for service ticket (minutes)"
                strRSoPKeySettingsName(1) = "Maximum lifetime for user ticket (hours)"
                strRSoPKeySettingsName(2) = "Maximum tolerance for computer clock synchronization"
                strRSoPKeySettingsName(3) = "Maximum lifetime for user ticket renewal (days)"

            Case "RsopReportReport3-kerberpspolicy2"
                ReDim strRSoPKeyName(0)
                strRSoPKeyName(0) = "TicketValidateClient"

                ReDim strRSoPKeySettingsName(0)
                strRSoPKeySettingsName(0) = "Enforce user logon restrictions"

            ' Audit keys are matched against the instance's category property rather than keyname,
            ' and the collector reads Success and Failure from the matched instance.
            Case "RsopReportReport4"

                ReDim strRSoPKeyName(8)
                strRSoPKeyName(0) = "AuditPolicyChange"
                strRSoPKeyName(1) = "AuditProcessTracking"
                strRSoPKeyName(2) = "AuditSystemEvents"
                strRSoPKeyName(3) = "AuditLogonEvents"
                strRSoPKeyName(4) = "AuditDSAccess"
                strRSoPKeyName(5) = "AuditAccountLogon"
                strRSoPKeyName(6) = "AuditObjectAccess"
                strRSoPKeyName(7) = "AuditAccountManage"
                strRSoPKeyName(8) = "AuditPrivilegeUse"

                ReDim strRSoPKeySettingsName(8)
                strRSoPKeySettingsName(0) = "Audit policy change"
                strRSoPKeySettingsName(1) = "Audit process tracking"
                strRSoPKeySettingsName(2) = "Audit system events"
                strRSoPKeySettingsName(3) = "Audit logon events"
                strRSoPKeySettingsName(4) = "Audit directory service access"
                strRSoPKeySettingsName(5) = "Audit account logon events"
                strRSoPKeySettingsName(6) = "Audit object access"
                strRSoPKeySettingsName(7) = "Audit account management"
                strRSoPKeySettingsName(8) = "Audit privilege use"

            ' Thirty-nine user rights, indices 0 to 38. A row is written for a right only if a
            ' matching precedence-1 instance exists.
            Case "RsopReportReport5"

                ReDim strRSoPKeyName(38)
                strRSoPKeyName(0) = "SeNetworkLogonRight"
                strRSoPKeyName(1) = "SeTcbPrivilege"
                strRSoPKeyName(2) = "SeMachineAccountPrivilege"
                strRSoPKeyName(3) = "SeIncreaseQuotaPrivilege"
                strRSoPKeyName(4) = "SeInteractiveLogonRight"
                strRSoPKeyName(5) = "SeRemoteInteractiveLogonRight"
                strRSoPKeyName(6) = "SeBackupPrivilege"
                strRSoPKeyName(7) = "SeChangeNotifyPrivilege"
                strRSoPKeyName(8) = "SeSystemtimePrivilege"
                strRSoPKeyName(9) = "SeCreatePagefilePrivilege"
                strRSoPKeyName(10) = "SeCreateTokenPrivilege"
                strRSoPKeyName(11) = "SeCreateGlobalPrivilege"
                strRSoPKeyName(12) = "SeCreatePermanentPrivilege"
                strRSoPKeyName(13) = "SeDebugPrivilege"
                strRSoPKeyName(14) = "SeDenyNetworkLogonRight"
                strRSoPKeyName(15) = "SeDenyBatchLogonRight"
                strRSoPKeyName(16) = "SeDenyServiceLogonRight"
                strRSoPKeyName(17) = "SeDenyInteractiveLogonRight"
                strRSoPKeyName(18) = "SeDenyRemoteInteractiveLogonRight"
                strRSoPKeyName(19) = "SeEnableDelegationPrivilege"
                strRSoPKeyName(20) = "SeRemoteShutdownPrivilege"
                strRSoPKeyName(21) = "SeAuditPrivilege"
                strRSoPKeyName(22) = "SeImpersonatePrivilege"
                strRSoPKeyName(23) = "SeIncreaseBasePriorityPrivilege"
                strRSoPKeyName(24) = "SeLoadDriverPrivilege"
                strRSoPKeyName(25) = "SeLockMemoryPrivilege"
                strRSoPKeyName(26) = "SeBatchLogonRight"
                strRSoPKeyName(27) = "SeServiceLogonRight"
                strRSoPKeyName(28) = "SeSecurityPrivilege"
                strRSoPKeyName(29) = "SeSystemEnvironmentPrivilege"
                strRSoPKeyName(30) = "SeManageVolumePrivilege"
                strRSoPKeyName(31) = "SeProfileSingleProcessPrivilege"
                strRSoPKeyName(32) = "SeSystemProfilePrivilege"
                strRSoPKeyName(33) = "SeUndockPrivilege"
                strRSoPKeyName(34) = "SeAssignPrimaryTokenPrivilege"
                strRSoPKeyName(35) = "SeRestorePrivilege"
                strRSoPKeyName(36) = "SeShutdownPrivilege"
                strRSoPKeyName(37) = "SeSyncAgentPrivilege"
                strRSoPKeyName(38) = "SeTakeOwnershipPrivilege"

                ReDim strRSoPKeySettingsName(38)
                strRSoPKeySettingsName(0) = "Access this computer from the network"
                strRSoPKeySettingsName(1) = "Act as part of the operating system"
                strRSoPKeySettingsName(2) = "Add workstations to domain"
                strRSoPKeySettingsName(3) = "Adjust memory quotas for a process"
                strRSoPKeySettingsName(4) = "Allow log on locally"
                strRSoPKeySettingsName(5) = "Allow log on through Terminal Services"
                strRSoPKeySettingsName(6) = "Back up files and directories"
                strRSoPKeySettingsName(7) = "Bypass traverse checking"
                strRSoPKeySettingsName(8) = "Change the system time"
                strRSoPKeySettingsName(9) = "Create a pagefile"
                strRSoPKeySettingsName(10) = "Create a token object"
                strRSoPKeySettingsName(11) = "Create global objects"
                strRSoPKeySettingsName(12) = "Create permanent shared objects"
                strRSoPKeySettingsName(13) = "Debug programs"
                strRSoPKeySettingsName(14) = "Deny access to this computer from the network"
                strRSoPKeySettingsName(15) = "Deny log on as a batch job"
                strRSoPKeySettingsName(16) = "Deny log on as a service"
                strRSoPKeySettingsName(17) = "Deny log on locally"
                strRSoPKeySettingsName(18) = "Deny log on through Terminal Services"
                strRSoPKeySettingsName(19) = "Enable computer and user accounts to be trusted for delegation"
                strRSoPKeySettingsName(20) = "Force shutdown from a remote system"
                strRSoPKeySettingsName(21) = "Generate security audits"
                strRSoPKeySettingsName(22) = "Impersonate a client after authentication"
                strRSoPKeySettingsName(23) = "Increase scheduling priority"
                strRSoPKeySettingsName(24) = "Load and unload device drivers"
                strRSoPKeySettingsName(25) = "Lock pages in memory"
                strRSoPKeySettingsName(26) = "Log on as a batch job"
                strRSoPKeySettingsName(27) = "Log on as a service"
                strRSoPKeySettingsName(28) = "Manage auditing and security log"
                strRSoPKeySettingsName(29) = "Modify firmware environment values"
                strRSoPKeySettingsName(30) = "Perform volume maintenance tasks"
                strRSoPKeySettingsName(31) = "Profile single process"
                strRSoPKeySettingsName(32) = "Profile system performance"
                strRSoPKeySettingsName(33) = "Remove computer from docking station"
                strRSoPKeySettingsName(34) = "Replace a process level token"
                strRSoPKeySettingsName(35) = "Restore files and directories"
                strRSoPKeySettingsName(36) = "Shut down the system"
                strRSoPKeySettingsName(37) = "Synchronize directory service data"
                strRSoPKeySettingsName(38) = "Take ownership of files or other objects"

            ' These titles are prefixes. SetEventLogPolicySettings appends the log name, and for
            ' index 0 also " size (kilobytes)", for example "Maximum " + "Security log" + " size
            ' (kilobytes)".
            Case "RsopReportReport6-eventlogpolicy2"
                ReDim strRSoPKeyName(1)
                strRSoPKeyName(0) = "MaximumLogSize"
                strRSoPKeyName(1) = "RetentionDays"

                ReDim strRSoPKeySettingsName(1)
                strRSoPKeySettingsName(0) = "Maximum "
                strRSoPKeySettingsName(1) = "Retain "

            ' The prefix is completed with the log name, for example "Prevent local guests group
            ' from accessing " + "System log".
            Case "RsopReportReport6-eventlogpolicy1"

                ReDim strRSoPKeyName(0)
                strRSoPKeyName(0) = "RestrictGuestAccess"

                ReDim strRSoPKeySettingsName(0)
                strRSoPKeySettingsName(0) = "Prevent local guests group from accessing "

        End Select

        ' The output receives the full query, not just the class name, so the callers'
        ' strWMIRSoPClassName variable then holds a statement such as "Select * from
        ' RSOP_AuditPolicy".
        strSQL = "Select * from " & strWMIRSoPClassName

    End Sub

    ''' <summary>
    ''' Writes password policy rows in two passes: numeric settings, then boolean ones. Both go
    ''' through SetPasswordPolicySettings into the same table. Its first parameter receives the OU
    ''' report database name, so rows land in the same database the other collectors use.
    ''' </summary>
    Private Sub GetRSoPPasswordPolicy(ByRef strADEnumerationDBName As String, ByRef strOUReportDBName As String, ByRef strADDomainUserName As String)

        On Error Resume Next

        Dim objWMILocator As Object
        Dim RSoPKeyName() As String
        Dim RSoPKeySettingsName() As String
        Dim strWMIRSoPClassName As String

        objProcessingDlg.SetReportDescription("Collecting '" & GetLastReportType(mstrReportID) & "' report for '" & mstrDomainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        '////get WMI object connected to RSoP DB
        If ConnectServer(mstrHostName, "root\RSOP\Computer", DirectoryUtilities.QualifiedUserName(mstrDomainName, mstrConnectAsUser), mstrConnectAsPassword, objWMILocator) Then
            ' ConnectServer can return True while leaving the locator unset, so both are checked
            ' before any query.
            If Not IsNothing(objWMILocator) Then

                ' First pass uses the "-pwdpolicy1" key set against numeric security settings.
                GetRSoPPoliciesTitle(mstrReportID & "-pwdpolicy1", "RSOP_SecuritySettingNumeric", RSoPKeyName, RSoPKeySettingsName, strWMIRSoPClassName)
                SetPasswordPolicySettings(strOUReportDBName, objWMILocator, strWMIRSoPClassName, RSoPKeyName, RSoPKeySettingsName)

                ' The query string and both arrays are cleared so the second GetRSoPPoliciesTitle
                ' call fills them from scratch rather than leaving numeric keys behind.
                strWMIRSoPClassName = String.Empty

                If Not IsNothing(RSoPKeyName) Then
                    RSoPKeyName = Nothing
                End If
                If Not IsNothing(RSoPKeySettingsName) Then
                    RSoPKeySettingsName = Nothing
                End If

                ' Second pass uses the "-pwdpolicy2" key set against boolean security settings,
                ' whose values become Enabled or Disabled.
                GetRSoPPoliciesTitle(mstrReportID & "-pwdpolicy2", "RSOP_SecuritySettingBoolean", RSoPKeyName, RSoPKeySettingsName, strWMIRSoPClassName)
                SetPasswordPolicySettings(strOUReportDBName, objWMILocator, strWMIRSoPClassName, RSoPKeyName, RSoPKeySettingsName)

                strWMIRSoPClassName = String.Empty

                If Not IsNothing(RSoPKeyName) Then
                    RSoPKeyName = Nothing
                End If
                If Not IsNothing(RSoPKeySettingsName) Then
                    RSoPKeySettingsName = Nothing
                End If

            End If
        End If

        '////
        If Not IsNothing(RSoPKeyName) Then
            ' Final reset of the arrays on every path out of the connection block.
            RSoPKeyName = Nothing
        End If
        If Not IsNothing(RSoPKeySettingsName) Then
            RSoPKeySettingsName = Nothing
        End If

Cleanup:

        Exit Sub

ErrorHandler:

        MsgBox(Err.Description, vbOKOnly, "GetRSoPPasswordPolicy - Error")

        Resume Next

    End Sub

    '///////////////////////// - ACCOUNT LOCKOUT POLICY
    Private Sub GetRSoPAccountLockoutPolicy(ByRef strADEnumerationDBName As String, ByRef strOUReportDBName As String, ByRef strADDomainUserName As String)

        ' Collects account lockout settings in one pass. Unlike the password and Kerberos
        ' collectors, it writes rows itself instead of using a Set...Settings helper. Its loop
        ' body matches SetPasswordPolicySettings: look up each key, substitute defaults, append
        ' one row.
        On Error Resume Next

        Dim objWMILocator As Object
        Dim rsReportData As Object
        Dim rsPolicy As Object
        Dim TmpPolicySettings As String
        Dim RSoPKeySettingsName() As String
        Dim RSoPKeyName() As String
        Dim TmpRSoPSourceGPO As String
        Dim strSQL As String
        Dim strWMIRSoPClassName As String

        objProcessingDlg.SetReportDescription("Collecting '" & GetLastReportType(mstrReportID) & "' report for '" & mstrDomainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        '////get WMI object connected to RSoP DB
        If ConnectServer(mstrHostName, "root\RSOP\Computer", DirectoryUtilities.QualifiedUserName(mstrDomainName, mstrConnectAsUser), mstrConnectAsPassword, objWMILocator) Then
            If Not IsNothing(objWMILocator) Then

                ' Uses the unsuffixed report ID, which selects the three lockout keys.
                GetRSoPPoliciesTitle(mstrReportID, "RSOP_SecuritySettingNumeric", RSoPKeyName, RSoPKeySettingsName, strWMIRSoPClassName)

                If DirectoryUtilities.OpenConnection(rsReportData, strOUReportDBName) Then
                    ' The "where 1=2" condition matches no rows, so the recordset only supplies
                    ' the table's columns for AddNew and never loads existing data.
                    strSQL = "Select * from " & mstrReportTableName & " where 1=2"
                    If DirectoryUtilities.OpenRecordSet(rsPolicy, strSQL, rsReportData, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                        ' One iteration per key, so at most three rows are written, one for each
                        ' lockout setting.
                        For CounterRecords As Short = 0 To UBound(RSoPKeyName)
                            If DirectoryConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                            If mblnStopCollection Then Exit For

                            ' The two temporaries are filled through ByRef arguments. Because they
                            ' are passed rather than omitted, GetRSopKeySettings clears them
                            ' before each lookup.
                            Call GetRSopKeySettings(objWMILocator, strWMIRSoPClassName, RSoPKeyName(CounterRecords), "keyname", TmpPolicySettings, TmpRSoPSourceGPO)

                            objProcessingDlg.SetReportItemDescription("Processing: " & RSoPKeySettingsName(CounterRecords))
                            Err.Clear()
                            ' A key that found no match comes back empty and is written as "Not
                            ' Defined" in both the setting and source columns.
                            If DirectoryUtilities.ISEmpty(TmpPolicySettings) Then TmpPolicySettings = "Not Defined"
                            If DirectoryUtilities.ISEmpty(TmpRSoPSourceGPO) Then TmpRSoPSourceGPO = "Not Defined"

                            ' A setting of "-1" is stored as 0, which becomes the string "0" under
                            ' Option Strict Off.
                            If TmpPolicySettings = "-1" Then
                                TmpPolicySettings = 0
                            End If

                            Err.Clear()

                            ' A new row gets the domain, the host (in two columns), the policy
                            ' title, the setting and the source GPO, then Update commits it.
                            rsPolicy.AddNew()
                            rsPolicy("DomainName") = mstrDomainName
                            rsPolicy("HostName") = mstrHostName
                            rsPolicy("Object Name") = mstrHostName
                            rsPolicy("Policy") = RSoPKeySettingsName(CounterRecords)
                            rsPolicy("Setting") = TmpPolicySettings
                            rsPolicy("Source GPO") = TmpRSoPSourceGPO

                            rsPolicy.Update()
                            ' If Update raised an error, the error is logged under the report
                            ' label and CancelUpdate discards the pending row, so the next AddNew
                            ' starts clean.
                            If Err.Number Then
                                DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetLastReportType(mstrReportID))
                                rsPolicy.CancelUpdate()
                            End If

                            Err.Clear()

                        Next

                        ' Inner close on the normal path, right after the loop and while the
                        ' connection is still open.
                        Call DirectoryUtilities.CloseRecordset(rsPolicy, True)

                    End If

                    Call DirectoryUtilities.CloseConnection(rsReportData)

                End If

            End If
        End If

        ' Second close attempt for any reference still set, covering paths where the inner closes
        ' were skipped.
        If Not rsReportData Is Nothing Then
            Call DirectoryUtilities.CloseConnection(rsReportData)
        End If

        If Not rsPolicy Is Nothing Then
            Call DirectoryUtilities.CloseRecordset(rsPolicy, True)
        End If

        If Not IsNothing(RSoPKeyName) Then
            RSoPKeyName = Nothing
        End If
        If Not IsNothing(RSoPKeySettingsName) Then
            RSoPKeySettingsName = Nothing
        End If

Cleanup:

        Exit Sub

ErrorHandler:

        MsgBox(Err.Description, vbOKOnly, "GetRSoPAccountLockoutPolicy - Error")

        Resume Next

    End Sub

    ''' <summary>
    ''' Kerberos counterpart of the password collector: two passes, numeric keys and then the one
    ''' boolean key, each through SetKerberosPolicySettings into the report database.
    ''' </summary>
    Private Sub GetRSoPKerberosPolicy(ByRef strADEnumerationDBName As String, ByRef strOUReportDBName As String, ByRef strADDomainUserName As String)

        On Error Resume Next

        Dim objWMILocator As Object
        Dim RSoPKeyName() As String
        Dim RSoPKeySettingsName() As String
        Dim strWMIRSoPClassName As String

        objProcessingDlg.SetReportDescription("Collecting '" & GetLastReportType(mstrReportID) & "' report for '" & mstrDomainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        '////get WMI object connected to RSoP DB
        If ConnectServer(mstrHostName, "root\RSOP\Computer", DirectoryUtilities.QualifiedUserName(mstrDomainName, mstrConnectAsUser), mstrConnectAsPassword, objWMILocator) Then
            If Not IsNothing(objWMILocator) Then

                ' The first pass reads the four numeric Kerberos lifetimes and the clock
                ' tolerance.
                GetRSoPPoliciesTitle(mstrReportID & "-kerberpspolicy1", "RSOP_SecuritySettingNumeric", RSoPKeyName, RSoPKeySettingsName, strWMIRSoPClassName)

                SetKerberosPolicySettings(strOUReportDBName, objWMILocator, strWMIRSoPClassName, RSoPKeyName, RSoPKeySettingsName)

                strWMIRSoPClassName = String.Empty

                ' The reset between passes ensures the second GetRSoPPoliciesTitle call defines
                ' exactly one key.
                If Not IsNothing(RSoPKeyName) Then
                    RSoPKeyName = Nothing
                End If
                If Not IsNothing(RSoPKeySettingsName) Then
                    RSoPKeySettingsName = Nothing
                End If

                GetRSoPPoliciesTitle(mstrReportID & "-kerberpspolicy2", "RSOP_SecuritySettingBoolean", RSoPKeyName, RSoPKeySettingsName, strWMIRSoPClassName)

                SetKerberosPolicySettings(strOUReportDBName, objWMILocator, strWMIRSoPClassName, RSoPKeyName, RSoPKeySettingsName)

                strWMIRSoPClassName = String.Empty

                If Not IsNothing(RSoPKeyName) Then
                    RSoPKeyName = Nothing
                End If
                If Not IsNothing(RSoPKeySettingsName) Then
                    RSoPKeySettingsName = Nothing
                End If

            End If
        End If

        '////
        If Not IsNothing(RSoPKeyName) Then
            RSoPKeyName = Nothing
        End If
        If Not IsNothing(RSoPKeySettingsName) Then
            RSoPKeySettingsName = Nothing
        End If

Cleanup:

        Exit Sub

ErrorHandler:

        MsgBox(Err.Description, vbOKOnly, "GetRSoPKerberosPolicy - Error")
        Resume Next

    End Sub

    ''' <summary>
    ''' Writes one row per audit category with separate "Log Success" and "Log Failure" columns.
    ''' Both values are read from the instance returned by GetRSopKeySettings, matched on its
    ''' category property.
    ''' </summary>
    Private Sub GetRSoPAuditPolicy(ByRef strADEnumerationDBName As String, ByRef strOUReportDBName As String, ByRef strADDomainUserName As String)

        On Error Resume Next

        Dim objWMILocator As Object
        Dim rsReportData As Object
        Dim TmpRSoPElement As Object
        Dim rsPolicy As Object
        Dim strFailure As String
        Dim RSoPKeySettingsName() As String
        Dim RSoPKeyName() As String
        Dim TmpRSoPSourceGPO As String
        Dim strSuccess As String
        Dim strSQL As String
        Dim strWMIRSoPClassName As String

        objProcessingDlg.SetReportDescription("Collecting '" & GetLastReportType(mstrReportID) & "' report for '" & mstrDomainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        '////get WMI object connected to RSoP DB
        If ConnectServer(mstrHostName, "root\RSOP\Computer", DirectoryUtilities.QualifiedUserName(mstrDomainName, mstrConnectAsUser), mstrConnectAsPassword, objWMILocator) Then
            If Not IsNothing(objWMILocator) Then

                GetRSoPPoliciesTitle(mstrReportID, "RSOP_AuditPolicy", RSoPKeyName, RSoPKeySettingsName, strWMIRSoPClassName)

                If DirectoryUtilities.OpenConnection(rsReportData, strOUReportDBName) Then
                    strSQL = "Select * from " & mstrReportTableName & " where 1=2"
                    If DirectoryUtilities.OpenRecordSet(rsPolicy, strSQL, rsReportData, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                        For CounterRecords As Short = 0 To UBound(RSoPKeyName)
                            If DirectoryConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                            If mblnStopCollection Then Exit For

                            ' The settings output is omitted, so it keeps the "Nothing" marker and
                            ' no Setting property is read. Only the returned instance and the
                            ' source GPO name are used.
                            TmpRSoPElement = GetRSopKeySettings(objWMILocator, strWMIRSoPClassName, RSoPKeyName(CounterRecords), "category", , TmpRSoPSourceGPO)

                            objProcessingDlg.SetReportItemDescription("Processing: " & RSoPKeySettingsName(CounterRecords))

                            Err.Clear()
                            strFailure = String.Empty
                            ' Both values are read only when a matching instance exists. Otherwise
                            ' they stay empty and become "Not Defined" below.
                            If Not TmpRSoPElement Is Nothing Then
                                strFailure = TmpRSoPElement.Failure
                            End If

                            Err.Clear()
                            strSuccess = String.Empty
                            If Not TmpRSoPElement Is Nothing Then
                                strSuccess = TmpRSoPElement.Success
                            End If

                            ' Released before the next category, so a failed lookup cannot expose
                            ' the previous category's instance.
                            TmpRSoPElement = Nothing

                            ' For example, "True" becomes Enabled, "False" becomes Disabled, and
                            ' an empty value becomes Not Defined.
                            If DirectoryUtilities.ISEmpty(strFailure) Then
                                strFailure = "Not Defined"
                            ElseIf CBool(strFailure) Then
                                strFailure = "Enabled"
                            ElseIf Not CBool(strFailure) Then
                                strFailure = "Disabled"
                            End If

                            If DirectoryUtilities.ISEmpty(strSuccess) Then
                                strSuccess = "Not Defined"
                            ElseIf CBool(strSuccess) Then
                                strSuccess = "Enabled"
                            ElseIf Not CBool(strSuccess) Then
                                strSuccess = "Disabled"
                            End If

                            ' This report uses "Not Available" for a missing source GPO, where the
                            ' other reports use "Not Defined".
                            If DirectoryUtilities.ISEmpty(TmpRSoPSourceGPO) Then TmpRSoPSourceGPO = "Not Available"

                            Err.Clear()

                            rsPolicy.AddNew()
                            rsPolicy("DomainName") = mstrDomainName
                            rsPolicy("HostName") = mstrHostName
                            rsPolicy("Object Name") = mstrHostName
                            rsPolicy("Policy") = RSoPKeySettingsName(CounterRecords)
                            rsPolicy("Log Success") = strSuccess
                            rsPolicy("Log Failure") = strFailure
                            rsPolicy("Source GPO") = TmpRSoPSourceGPO

                            rsPolicy.Update()
                            If Err.Number Then
                                DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetLastReportType(mstrReportID))
                                rsPolicy.CancelUpdate()
                            End If

                        Next

                        Call DirectoryUtilities.CloseRecordset(rsPolicy, True)

                    End If

                    Call DirectoryUtilities.CloseConnection(rsReportData)

                End If

            End If
        End If

        If Not rsReportData Is Nothing Then
            Call DirectoryUtilities.CloseConnection(rsReportData)
        End If

        If Not rsPolicy Is Nothing Then
            Call DirectoryUtilities.CloseRecordset(rsPolicy, True)
        End If

        If Not IsNothing(RSoPKeyName) Then
            RSoPKeyName = Nothing
        End If
        If Not IsNothing(RSoPKeySettingsName) Then
            RSoPKeySettingsName = Nothing
        End If

Cleanup:

        Exit Sub

ErrorHandler:

        MsgBox(Err.Description, vbOKOnly, "GetRSoPAuditPolicy - Error")
        Resume Next

    End Sub

    ''' <summary>
    ''' Writes user rights rows: one row per account in the matched instance's AccountList, or a
    ''' single "Not Defined" row when that list is DBNull. Rights with no precedence-1 match get no
    ''' row.
    ''' </summary>
    Private Sub GetRSoPUserRightsAssignmentPolicy(ByRef strADEnumerationDBName As String, ByRef strOUReportDBName As String, ByRef strADDomainUserName As String)

        On Error Resume Next

        Dim objWMILocator As Object
        Dim rsReportData As Object
        Dim TmpRSoPElement As Object
        Dim rsPolicy As Object
        Dim RSoPKeySettingsName() As String
        Dim RSoPKeyName() As String
        Dim TmpRSoPSourceGPO As String
        Dim strSQL As String
        Dim strWMIRSoPClassName As String
        Dim objAccountList As Object
        Dim strSplittedSetting As Object

        objProcessingDlg.SetReportDescription("Collecting '" & GetLastReportType(mstrReportID) & "' report for '" & mstrDomainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        '////get WMI object connected to RSoP DB
        If ConnectServer(mstrHostName, "root\RSOP\Computer", DirectoryUtilities.QualifiedUserName(mstrDomainName, mstrConnectAsUser), mstrConnectAsPassword, objWMILocator) Then
            If Not IsNothing(objWMILocator) Then

                GetRSoPPoliciesTitle(mstrReportID, "RSOP_UserPrivilegeRight", RSoPKeyName, RSoPKeySettingsName, strWMIRSoPClassName)

                If DirectoryUtilities.OpenConnection(rsReportData, strOUReportDBName) Then
                    strSQL = "Select * from " & mstrReportTableName & " where 1=2"
                    If DirectoryUtilities.OpenRecordSet(rsPolicy, strSQL, rsReportData, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                        For CounterRecords As Short = 0 To UBound(RSoPKeyName)
                            If DirectoryConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                            If mblnStopCollection Then Exit For

                            ' The key type "UserRight" is lowercased inside GetRSopKeySettings, so
                            ' it selects the UserRight property.
                            TmpRSoPElement = GetRSopKeySettings(objWMILocator, strWMIRSoPClassName, RSoPKeyName(CounterRecords), _
                            "UserRight", , TmpRSoPSourceGPO)

                            objProcessingDlg.SetReportItemDescription("Processing: " & RSoPKeySettingsName(CounterRecords))

                            Err.Clear()

                            ' The GPO fallback is applied before the rows are built, so every
                            ' account row of one right shares the same source label.
                            If DirectoryUtilities.ISEmpty(TmpRSoPSourceGPO) Then TmpRSoPSourceGPO = "Not Defined"

                            If Not TmpRSoPElement Is Nothing Then
                                objAccountList = TmpRSoPElement.AccountList

                                If Not IsDBNull(objAccountList) Then
                                    ' Each element of the AccountList array becomes its own row,
                                    ' so a right granted to three accounts produces three rows
                                    ' with the same policy title.
                                    For Each strSplittedSetting In objAccountList
                                        Err.Clear()

                                        rsPolicy.AddNew()
                                        rsPolicy("DomainName") = mstrDomainName
                                        rsPolicy("HostName") = mstrHostName
                                        rsPolicy("Object Name") = mstrHostName
                                        rsPolicy("Policy") = RSoPKeySettingsName(CounterRecords)
                                        rsPolicy("Setting") = strSplittedSetting
                                        rsPolicy("Source GPO") = TmpRSoPSourceGPO

                                        rsPolicy.Update()
                                        If Err.Number Then
                                            DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetLastReportType(mstrReportID))
                                            rsPolicy.CancelUpdate()
                                        End If
                                    Next
                                Else
                                    Err.Clear()

                                    rsPolicy.AddNew()
                                    rsPolicy("DomainName") = mstrDomainName
                                    rsPolicy("HostName") = mstrHostName
                                    rsPolicy("Object Name") = mstrHostName
                                    rsPolicy("Policy") = RSoPKeySettingsName(CounterRecords)
                                    rsPolicy("Setting") = "Not Defined"
                                    rsPolicy("Source GPO") = TmpRSoPSourceGPO

                                    rsPolicy.Update()
                                    If Err.Number Then
                                        DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetLastReportType(mstrReportID))
                                        rsPolicy.CancelUpdate()
                                    End If
                                End If
                            End If

                            ' Released after each right so the next iteration starts without an
                            ' instance.
                            TmpRSoPElement = Nothing
                        Next

                        Call DirectoryUtilities.CloseRecordset(rsPolicy, True)

                    End If

                    Call DirectoryUtilities.CloseConnection(rsReportData)

                End If

            End If
        End If

        If Not rsReportData Is Nothing Then
            Call DirectoryUtilities.CloseConnection(rsReportData)
        End If

        If Not rsPolicy Is Nothing Then
            Call DirectoryUtilities.CloseRecordset(rsPolicy, True)
        End If

        If Not IsNothing(RSoPKeyName) Then
            RSoPKeyName = Nothing
        End If
        If Not IsNothing(RSoPKeySettingsName) Then
            RSoPKeySettingsName = Nothing
        End If

Cleanup:

        Exit Sub

ErrorHandler:

        MsgBox(Err.Description, vbOKOnly, "GetRSoPUserRightsAssignmentPolicy - Error")
        Resume Next

    End Sub

    ''' <summary>
    ''' Collects event log settings in two passes, boolean and then numeric classes.
    ''' SetEventLogPolicySettings walks every instance of each class instead of looking keys up one
    ''' by one, and builds titles from the key name and log type.
    ''' </summary>
    Private Sub GetRSoPEventLogPolicy(ByRef strADEnumerationDBName As String, ByRef strOUReportDBName As String, ByRef strADDomainUserName As String)

        On Error Resume Next

        Dim objWMILocator As Object
        Dim RSoPKeyName() As String
        Dim RSoPKeySettingsName() As String
        Dim strWMIRSoPClassName As String

        objProcessingDlg.SetReportDescription("Collecting '" & GetLastReportType(mstrReportID) & "' report for '" & mstrDomainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        '////get WMI object connected to RSoP DB
        If ConnectServer(mstrHostName, "root\RSOP\Computer", DirectoryUtilities.QualifiedUserName(mstrDomainName, mstrConnectAsUser), mstrConnectAsPassword, objWMILocator) Then
            If Not IsNothing(objWMILocator) Then

                ' The suffixed ID is also passed to SetEventLogPolicySettings, which compares it
                ' to tell the single-key boolean title scheme from the two-key numeric one.
                GetRSoPPoliciesTitle(mstrReportID & "-eventlogpolicy1", "RSOP_SecurityEventLogSettingBoolean", RSoPKeyName, RSoPKeySettingsName, strWMIRSoPClassName)

                SetEventLogPolicySettings(strOUReportDBName, mstrReportID & "-eventlogpolicy1", objWMILocator, strWMIRSoPClassName, RSoPKeyName, RSoPKeySettingsName)

                If Not IsNothing(RSoPKeyName) Then
                    RSoPKeyName = Nothing
                End If
                If Not IsNothing(RSoPKeySettingsName) Then
                    RSoPKeySettingsName = Nothing
                End If

                ' The numeric pass covers the log size and retention keys.
                GetRSoPPoliciesTitle(mstrReportID & "-eventlogpolicy2", "RSOP_SecurityEventLogSettingNumeric", RSoPKeyName, RSoPKeySettingsName, strWMIRSoPClassName)

                SetEventLogPolicySettings(strOUReportDBName, mstrReportID & "-eventlogpolicy2", objWMILocator, strWMIRSoPClassName, RSoPKeyName, RSoPKeySettingsName)

                If Not IsNothing(RSoPKeyName) Then
                    RSoPKeyName = Nothing
                End If
                If Not IsNothing(RSoPKeySettingsName) Then
                    RSoPKeySettingsName = Nothing
                End If

            End If
        End If

        '////
        If Not IsNothing(RSoPKeyName) Then
            RSoPKeyName = Nothing
        End If
        If Not IsNothing(RSoPKeySettingsName) Then
            RSoPKeySettingsName = Nothing
        End If

Cleanup:

        Exit Sub

ErrorHandler:

        MsgBox(Err.Description, vbOKOnly, "GetRSoPEventLogPolicy - Error")
        Resume Next

    End Sub

    ''' <summary>
    ''' Queries RSOP_RestrictedGroup directly and, for each precedence-1 group, writes one row per
    ''' member, or a single "No Member" row when the group has no member collection.
    ''' </summary>
    Private Sub GetRSoPRestrictedGroupsPolicy(ByRef strADEnumerationDBName As String, ByRef strOUReportDBName As String, ByRef strADDomainUserName As String)

        On Error Resume Next

        Dim objWMILocator As Object
        Dim objWMIRSoPObjectCollection As Object
        Dim objWMIRSoPObject As Object

        Dim rsReportData As Object
        Dim rsPolicy As Object

        Dim intPrecedence As Short

        Dim TmpGroupName As String
        Dim TmpMemberCollectionrs As Object
        Dim TmpMember As Object

        objProcessingDlg.SetReportDescription("Collecting '" & GetLastReportType(mstrReportID) & "' report for '" & mstrDomainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        '////get WMI object connected to RSoP DB
        If ConnectServer(mstrHostName, "root\RSOP\Computer", DirectoryUtilities.QualifiedUserName(mstrDomainName, mstrConnectAsUser), mstrConnectAsPassword, objWMILocator) Then
            If Not IsNothing(objWMILocator) Then
                If DirectoryUtilities.OpenConnection(rsReportData, strOUReportDBName) Then
                    Dim strSQL As String
                    strSQL = "Select * from " & mstrReportTableName & " where 1=2"
                    If DirectoryUtilities.OpenRecordSet(rsPolicy, strSQL, rsReportData, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                        objWMIRSoPObjectCollection = objWMILocator.ExecQuery("Select * from RSOP_RestrictedGroup")
                        For Each objWMIRSoPObject In objWMIRSoPObjectCollection
                            If DirectoryConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                            If mblnStopCollection Then Exit For

                            Err.Clear()
                            intPrecedence = 0
                            ' Reset to 0 first, so an instance whose precedence cannot be read is
                            ' skipped.
                            intPrecedence = objWMIRSoPObject.precedence

                            If intPrecedence = 1 Then
                                Err.Clear()
                                TmpGroupName = String.Empty
                                TmpGroupName = objWMIRSoPObject.GroupName

                                ' A missing group name is still reported, labelled "Unknown Name".
                                If DirectoryUtilities.ISEmpty(TmpGroupName) Then TmpGroupName = "Unknown Name"

                                objProcessingDlg.SetReportItemDescription("Processing: " & TmpGroupName)

                                Err.Clear()

                                Dim strGPOID As String
                                Dim strSourceGPOName As String
                                strGPOID = String.Empty
                                strSourceGPOName = String.Empty

                                strGPOID = objWMIRSoPObject.GPOID

                                ' An empty GPOID gives "Unknown GPO name", while a GPOID whose
                                ' lookup returns nothing becomes "Not Defined" below.
                                If Not DirectoryUtilities.ISEmpty(strGPOID) Then
                                    strSourceGPOName = GetSourceGPOName(objWMILocator, strGPOID)
                                Else
                                    strSourceGPOName = "Unknown GPO name"
                                End If

                                ' If this read fails, the variable keeps the Nothing set at the
                                ' end of the previous iteration, so the group falls into the "No
                                ' Member" branch.
                                TmpMemberCollectionrs = objWMIRSoPObject.Members
                                If DirectoryUtilities.ISEmpty(strSourceGPOName) Then strSourceGPOName = "Not Defined"

                                If Not IsNothing(TmpMemberCollectionrs) Then
                                    Err.Clear()

                                    For Each TmpMember In TmpMemberCollectionrs

                                        rsPolicy.AddNew()
                                        rsPolicy("DomainName") = mstrDomainName
                                        rsPolicy("HostName") = mstrHostName
                                        rsPolicy("Object Name") = mstrHostName
                                        rsPolicy("Group Name") = TmpGroupName
                                        ' A null element inside a member collection is written as
                                        ' "No Members", while a group without a collection gets
                                        ' "No Member".
                                        If Not IsNothing(TmpMember) Then
                                            rsPolicy("Members") = TmpMember
                                        Else
                                            rsPolicy("Members") = "No Members"
                                        End If

                                        rsPolicy("Source GPO") = strSourceGPOName

                                        rsPolicy.Update()
                                        If Err.Number Then
                                            DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetLastReportType(mstrReportID))
                                            rsPolicy.CancelUpdate()
                                        End If
                                    Next
                                Else
                                    Err.Clear()

                                    rsPolicy.AddNew()
                                    rsPolicy("DomainName") = mstrDomainName
                                    rsPolicy("HostName") = mstrHostName
                                    rsPolicy("Object Name") = mstrHostName
                                    rsPolicy("Group Name") = TmpGroupName
                                    rsPolicy("Members") = "No Member"
                                    rsPolicy("Source GPO") = strSourceGPOName

                                    rsPolicy.Update()
                                    If Err.Number Then
                                        DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetLastReportType(mstrReportID))
                                        rsPolicy.CancelUpdate()
                                    End If
                                End If
                            End If
                            ' Cleared at the end of every instance so a failed Members read on the
                            ' next group cannot reuse this group's members.
                            TmpMember = Nothing
                            TmpMemberCollectionrs = Nothing

                        Next

                        Call DirectoryUtilities.CloseRecordset(rsPolicy, True)

                    End If

                    Call DirectoryUtilities.CloseConnection(rsReportData)

                End If

            End If
        End If

        If Not rsReportData Is Nothing Then
            Call DirectoryUtilities.CloseConnection(rsReportData)
        End If

        If Not rsPolicy Is Nothing Then
            Call DirectoryUtilities.CloseRecordset(rsPolicy, True)
        End If

Cleanup:

        Exit Sub

ErrorHandler:

        MsgBox(Err.Description, vbOKOnly, "GetRSoPRestrictedGroupsPolicy - Error")
        Resume Next

    End Sub

    ''' <summary>
    ''' Collects system service rows from RSOP_SystemService. A second WMI connection to the
    ''' locator's default namespace translates each service name into its Win32_Service display
    ''' name. Startup modes 2, 3 and 4 become Automatic, Manual and Disabled.
    ''' </summary>
    Private Sub GetRSoPSystemServicesPolicy(ByRef strADEnumerationDBName As String, ByRef strOUReportDBName As String, ByRef strADDomainUserName As String)

        On Error Resume Next

        Dim objWMILocator As Object
        Dim objWMILocatorWin32 As Object
        Dim objWMIRSoPObjectCollection As Object
        Dim objWMIRSoPObject As Object

        Dim objWin32Service As Object

        Dim rsReportData As Object
        Dim rsPolicy As Object

        Dim intPrecedence As Short
        Dim intStartupMode As Short

        Dim strGPOID As String
        Dim strSQL As String
        Dim TmpServiceName As String
        Dim TmpServiceDisplayName As String
        Dim strSourceGPOName As String

        Dim TmpReportPolicyStartupMode As String

        objProcessingDlg.SetReportDescription("Collecting '" & GetLastReportType(mstrReportID) & "' report for '" & mstrDomainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        '////get WMI object connected to RSoP DB
        If ConnectServer(mstrHostName, "root\RSOP\Computer", DirectoryUtilities.QualifiedUserName(mstrDomainName, mstrConnectAsUser), mstrConnectAsPassword, objWMILocator) Then
            ' The empty namespace string means the locator's default namespace. The result is not
            ' checked; if this connection fails, the Get call below errors, the error is skipped,
            ' and the display name stays empty.
            ConnectServer(mstrHostName, "", DirectoryUtilities.QualifiedUserName(mstrDomainName, mstrConnectAsUser), mstrConnectAsPassword, objWMILocatorWin32)

            If Not IsNothing(objWMILocator) Then
                If DirectoryUtilities.OpenConnection(rsReportData, strOUReportDBName) Then
                    strSQL = "Select * from " & mstrReportTableName & " where 1=2"
                    If DirectoryUtilities.OpenRecordSet(rsPolicy, strSQL, rsReportData, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                        objWMIRSoPObjectCollection = objWMILocator.ExecQuery("Select * from RSOP_SystemService")
                        For Each objWMIRSoPObject In objWMIRSoPObjectCollection
                            If DirectoryConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                            If mblnStopCollection Then Exit For

                            Err.Clear()
                            intPrecedence = 0
                            ' Reset to 0 first, so an instance whose precedence cannot be read is
                            ' skipped.
                            intPrecedence = objWMIRSoPObject.precedence

                            If intPrecedence = 1 Then
                                Err.Clear()
                                TmpServiceName = String.Empty
                                TmpServiceDisplayName = String.Empty
                                TmpServiceName = objWMIRSoPObject.Service
                                If Not DirectoryUtilities.ISEmpty(TmpServiceName) Then
                                    objWin32Service = Nothing
                                    ' Fetches the service by key path, for example "svc1" gives
                                    ' Win32_Service.Name='svc1'. objWin32Service is cleared first
                                    ' so a failed Get cannot reuse the previous service.
                                    objWin32Service = objWMILocatorWin32.Get("Win32_Service.Name='" & TmpServiceName & "'")
                                    If Not objWin32Service Is Nothing Then
                                        TmpServiceDisplayName = objWin32Service.DisplayName
                                    End If
                                End If

                                objProcessingDlg.SetReportItemDescription("Processing: " & TmpServiceDisplayName)

                                Err.Clear()
                                strGPOID = String.Empty
                                strSourceGPOName = String.Empty

                                strGPOID = objWMIRSoPObject.GPOID

                                If Not DirectoryUtilities.ISEmpty(strGPOID) Then
                                    strSourceGPOName = GetSourceGPOName(objWMILocator, strGPOID)
                                Else
                                    strSourceGPOName = "Unknown GPO name"
                                End If

                                '////
                                Err.Clear()
                                intStartupMode = 0
                                TmpReportPolicyStartupMode = String.Empty

                                intStartupMode = objWMIRSoPObject.StartupMode

                                ' Any other value, including the 0 left by a failed read, produces
                                ' no text and becomes "Not Defined" below.
                                If intStartupMode = 2 Then
                                    TmpReportPolicyStartupMode = "Automatic"
                                ElseIf intStartupMode = 3 Then
                                    TmpReportPolicyStartupMode = "Manual"
                                ElseIf intStartupMode = 4 Then
                                    TmpReportPolicyStartupMode = "Disabled"
                                End If

                                If DirectoryUtilities.ISEmpty(TmpReportPolicyStartupMode) Then TmpReportPolicyStartupMode = "Not Defined"
                                If DirectoryUtilities.ISEmpty(strSourceGPOName) Then strSourceGPOName = "Not Defined"

                                Err.Clear()

                                rsPolicy.AddNew()
                                rsPolicy("DomainName") = mstrDomainName
                                rsPolicy("HostName") = mstrHostName
                                rsPolicy("Object Name") = mstrHostName
                                ' The display name is stored, not the RSoP service name, so a
                                ' failed lookup writes an empty service name.
                                rsPolicy("Service Name") = TmpServiceDisplayName
                                rsPolicy("Startup Mode") = TmpReportPolicyStartupMode
                                rsPolicy("Source GPO") = strSourceGPOName

                                rsPolicy.Update()
                                If Err.Number Then
                                    DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetLastReportType(mstrReportID))
                                    rsPolicy.CancelUpdate()
                                End If
                            End If
                        Next

                    End If

                    Call DirectoryUtilities.CloseConnection(rsReportData)

                End If

            End If
        End If

        If Not rsReportData Is Nothing Then
            Call DirectoryUtilities.CloseConnection(rsReportData)
        End If

        ' In this method the recordset is closed only here, after the connection block.
        If Not rsPolicy Is Nothing Then
            Call DirectoryUtilities.CloseRecordset(rsPolicy, True)
        End If

Cleanup:

        Exit Sub

ErrorHandler:

        MsgBox(Err.Description, vbOKOnly, "GetRSoPSystemServicesPolicy - Error")
        Resume Next

    End Sub

    ''' <summary>
    ''' Writes one row per precedence-1 RSOP_RegistryKey instance, with its path, mode text and
    ''' source GPO name.
    ''' </summary>
    Private Sub GetRSoPRegistryPolicy(ByRef strADEnumerationDBName As String, ByRef strOUReportDBName As String, ByRef strADDomainUserName As String)

        On Error Resume Next

        Dim objWMILocator As Object
        Dim objWMIRSoPObjectCollection As Object
        Dim objWMIRSoPObject As Object

        Dim rsReportData As Object
        Dim rsPolicy As Object

        Dim intPrecedence As Short
        Dim intPolicyMode As Short

        Dim TmpGroupName As String
        Dim TmpSourceGPOName As String
        Dim strGPOID As String

        Dim TmpPolicyMode As String

        objProcessingDlg.SetReportDescription("Collecting '" & GetLastReportType(mstrReportID) & "' report for '" & mstrDomainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        '////get WMI object connected to RSoP DB
        If ConnectServer(mstrHostName, "root\RSOP\Computer", DirectoryUtilities.QualifiedUserName(mstrDomainName, mstrConnectAsUser), mstrConnectAsPassword, objWMILocator) Then
            If Not IsNothing(objWMILocator) Then
                If DirectoryUtilities.OpenConnection(rsReportData, strOUReportDBName) Then
                    Dim strSQL As String
                    strSQL = "Select * from " & mstrReportTableName & " where 1=2"
                    If DirectoryUtilities.OpenRecordSet(rsPolicy, strSQL, rsReportData, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                        objWMIRSoPObjectCollection = objWMILocator.ExecQuery("Select * from RSOP_RegistryKey")
                        For Each objWMIRSoPObject In objWMIRSoPObjectCollection
                            If DirectoryConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                            If mblnStopCollection Then Exit For

                            Err.Clear()
                            intPrecedence = 0
                            ' Reset to 0 first, so an instance whose precedence cannot be read is
                            ' skipped.
                            intPrecedence = objWMIRSoPObject.precedence

                            If intPrecedence = 1 Then
                                '////path
                                Err.Clear()
                                TmpGroupName = String.Empty
                                ' The registry path is kept in a variable named TmpGroupName; it
                                ' is written to the "Object Path" column, with "Unknown Path" when
                                ' missing.
                                TmpGroupName = objWMIRSoPObject.Path

                                If DirectoryUtilities.ISEmpty(TmpGroupName) Then TmpGroupName = "Unknown Path"

                                objProcessingDlg.SetReportItemDescription("Processing: " & TmpGroupName)

                                Err.Clear()
                                strGPOID = String.Empty
                                TmpSourceGPOName = String.Empty
                                strGPOID = objWMIRSoPObject.GPOID

                                If Not DirectoryUtilities.ISEmpty(strGPOID) Then
                                    TmpSourceGPOName = GetSourceGPOName(objWMILocator, strGPOID)
                                Else
                                    TmpSourceGPOName = "Unknown GPO name"
                                End If

                                ' The mode is reset to 0 before the read, so a failed read maps to
                                ' "Inherit" rather than "Not Defined". Only values outside 0 to 2
                                ' reach the Not Defined fallback.
                                intPolicyMode = 0
                                TmpPolicyMode = String.Empty
                                intPolicyMode = objWMIRSoPObject.Mode

                                If intPolicyMode = 0 Then
                                    TmpPolicyMode = "Inherit"
                                ElseIf intPolicyMode = 1 Then
                                    TmpPolicyMode = "Ignore"
                                ElseIf intPolicyMode = 2 Then
                                    TmpPolicyMode = "Overwrite"
                                End If

                                If DirectoryUtilities.ISEmpty(TmpPolicyMode) Then TmpPolicyMode = "Not Defined"
                                If DirectoryUtilities.ISEmpty(TmpSourceGPOName) Then TmpSourceGPOName = "Not Defined"

                                Err.Clear()

                                rsPolicy.AddNew()
                                rsPolicy("DomainName") = mstrDomainName
                                rsPolicy("HostName") = mstrHostName
                                rsPolicy("Object Name") = mstrHostName
                                rsPolicy("Object Path") = TmpGroupName
                                rsPolicy("Mode") = TmpPolicyMode
                                rsPolicy("Source GPO") = TmpSourceGPOName

                                rsPolicy.Update()
                                If Err.Number Then
                                    DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetLastReportType(mstrReportID))
                                    rsPolicy.CancelUpdate()
                                End If
                            End If
                        Next

                        Call DirectoryUtilities.CloseRecordset(rsPolicy, True)

                    End If

                    Call DirectoryUtilities.CloseConnection(rsReportData)

                End If

            End If
        End If

        If Not rsReportData Is Nothing Then
            Call DirectoryUtilities.CloseConnection(rsReportData)
        End If

        If Not rsPolicy Is Nothing Then
            Call DirectoryUtilities.CloseRecordset(rsPolicy, True)
        End If

Cleanup:

        Exit Sub

ErrorHandler:

        MsgBox(Err.Description, vbOKOnly, "GetRSoPRegistryPolicy - Error")
        Resume Next

    End Sub

    ''' <summary>
    ''' Same flow as the registry collector, run over RSOP_File instances: path, mode text and
    ''' source GPO per precedence-1 entry.
    ''' </summary>
    Private Sub GetRSoPFilePolicy(ByRef strADEnumerationDBName As String, ByRef strOUReportDBName As String, ByRef strADDomainUserName As String)

        On Error Resume Next

        Dim objWMILocator As Object
        Dim objWMIRSoPObjectCollection As Object
        Dim objWMIRSoPObject As Object

        Dim rsReportData As Object
        Dim rsPolicy As Object

        Dim intPrecedence As Short
        Dim intPolicyMode As Short

        Dim TmpGroupName As String
        Dim TmpSourceGPOName As String
        Dim strGPOID As String

        Dim TmpPolicyMode As String

        objProcessingDlg.SetReportDescription("Collecting '" & GetLastReportType(mstrReportID) & "' report for '" & mstrDomainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        '////get WMI object connected to RSoP DB
        If ConnectServer(mstrHostName, "root\RSOP\Computer", DirectoryUtilities.QualifiedUserName(mstrDomainName, mstrConnectAsUser), mstrConnectAsPassword, objWMILocator) Then
            If Not IsNothing(objWMILocator) Then
                If DirectoryUtilities.OpenConnection(rsReportData, strOUReportDBName) Then
                    Dim strSQL As String
                    strSQL = "Select * from " & mstrReportTableName & " where 1=2"
                    If DirectoryUtilities.OpenRecordSet(rsPolicy, strSQL, rsReportData, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                        objWMIRSoPObjectCollection = objWMILocator.ExecQuery("Select * from RSOP_File")
                        For Each objWMIRSoPObject In objWMIRSoPObjectCollection
                            If DirectoryConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                            If mblnStopCollection Then Exit For

                            Err.Clear()
                            intPrecedence = 0

                            ' Reset to 0 first, so an instance whose precedence cannot be read is
                            ' skipped.
                            intPrecedence = objWMIRSoPObject.precedence

                            If intPrecedence = 1 Then
                                '////path
                                Err.Clear()
                                TmpGroupName = String.Empty
                                TmpGroupName = objWMIRSoPObject.Path

                                If DirectoryUtilities.ISEmpty(TmpGroupName) Then TmpGroupName = "Unknown Path"

                                objProcessingDlg.SetReportItemDescription("Processing: " & TmpGroupName)

                                Err.Clear()
                                strGPOID = String.Empty
                                TmpSourceGPOName = String.Empty
                                strGPOID = objWMIRSoPObject.GPOID

                                If Not DirectoryUtilities.ISEmpty(strGPOID) Then
                                    TmpSourceGPOName = GetSourceGPOName(objWMILocator, strGPOID)
                                Else
                                    TmpSourceGPOName = "Unknown GPO name"
                                End If

                                intPolicyMode = 0
                                TmpPolicyMode = String.Empty
                                ' As in the registry report, values 0, 1 and 2 become Inherit,
                                ' Ignore and Overwrite, and a failed read counts as 0.
                                intPolicyMode = objWMIRSoPObject.Mode

                                If intPolicyMode = 0 Then
                                    TmpPolicyMode = "Inherit"
                                ElseIf intPolicyMode = 1 Then
                                    TmpPolicyMode = "Ignore"
                                ElseIf intPolicyMode = 2 Then
                                    TmpPolicyMode = "Overwrite"
                                End If

                                If DirectoryUtilities.ISEmpty(TmpPolicyMode) Then TmpPolicyMode = "Not Defined"
                                If DirectoryUtilities.ISEmpty(TmpSourceGPOName) Then TmpSourceGPOName = "Not Defined"

                                Err.Clear()

                                rsPolicy.AddNew()
                                rsPolicy("DomainName") = mstrDomainName
                                rsPolicy("HostName") = mstrHostName
                                rsPolicy("Object Name") = mstrHostName
                                rsPolicy("Object Path") = TmpGroupName
                                rsPolicy("Mode") = TmpPolicyMode
                                rsPolicy("Source GPO") = TmpSourceGPOName

                                rsPolicy.Update()
                                If Err.Number Then
                                    DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetLastReportType(mstrReportID))
                                    rsPolicy.CancelUpdate()
                                End If
                            End If
                        Next

                        Call DirectoryUtilities.CloseRecordset(rsPolicy, True)

                    End If

                    Call DirectoryUtilities.CloseConnection(rsReportData)

                End If

            End If
        End If

        If Not rsReportData Is Nothing Then
            Call DirectoryUtilities.CloseConnection(rsReportData)
        End If

        If Not rsPolicy Is Nothing Then
            Call DirectoryUtilities.CloseRecordset(rsPolicy, True)
        End If

Cleanup:

        Exit Sub

ErrorHandler:

        MsgBox(Err.Description, vbOKOnly, "GetRSoPFilePolicy - Error")
        Resume Next

    End Sub

    ''' <summary>
    ''' Lists IP security policy settings from RSOP_IPSECPolicySetting. Unlike most collectors it
    ''' keeps instances of every precedence, skipping only those whose ipsecName is DBNull. It
    ''' writes the precedence value as its own column.
    ''' </summary>
    Private Sub GetRSoPIPSecurityPolicy(ByRef strADEnumerationDBName As String, ByRef strOUReportDBName As String, ByRef strADDomainUserName As String)

        On Error Resume Next

        Dim objWMILocator As Object
        Dim objWMIRSoPObjectCollection As Object
        Dim objWMIRSoPObject As Object

        Dim rsReportData As Object
        Dim rsPolicy As Object

        Dim intPrecedence As Short

        Dim TmpGroupName As String
        Dim TmpSourceGPOName As String
        Dim strGPOID As String
        Dim strDescription As String

        objProcessingDlg.SetReportDescription("Collecting '" & GetLastReportType(mstrReportID) & "' report for '" & mstrDomainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        '////get WMI object connected to RSoP DB
        If ConnectServer(mstrHostName, "root\RSOP\Computer", DirectoryUtilities.QualifiedUserName(mstrDomainName, mstrConnectAsUser), mstrConnectAsPassword, objWMILocator) Then
            If Not IsNothing(objWMILocator) Then
                If DirectoryUtilities.OpenConnection(rsReportData, strOUReportDBName) Then
                    Dim strSQL As String
                    strSQL = "Select * from " & mstrReportTableName & " where 1=2"
                    If DirectoryUtilities.OpenRecordSet(rsPolicy, strSQL, rsReportData, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                        objWMIRSoPObjectCollection = objWMILocator.ExecQuery("Select * from RSOP_IPSECPolicySetting")
                        For Each objWMIRSoPObject In objWMIRSoPObjectCollection
                            If DirectoryConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                            If mblnStopCollection Then Exit For

                            ' The DBNull test takes the place of the precedence filter used
                            ' elsewhere, and the inner checks repeat it for each property read.
                            If Not IsDBNull(objWMIRSoPObject.ipsecName) Then
                                Err.Clear()
                                TmpGroupName = String.Empty
                                TmpGroupName = objWMIRSoPObject.ipsecName

                                objProcessingDlg.SetReportItemDescription("Processing: " & TmpGroupName)

                                If Not IsDBNull(objWMIRSoPObject.ipsecName) Then
                                    Err.Clear()
                                    strDescription = String.Empty
                                    ' A missing description is written as "Not Defined".
                                    strDescription = objWMIRSoPObject.Description
                                    If DirectoryUtilities.ISEmpty(strDescription) Then strDescription = "Not Defined"
                                End If

                                If Not IsDBNull(objWMIRSoPObject.ipsecName) Then
                                    Err.Clear()
                                    intPrecedence = 0
                                    ' Reset to 0 before the read, so a failed read stores 0 in the
                                    ' Precedence column.
                                    intPrecedence = objWMIRSoPObject.precedence
                                End If

                                Err.Clear()
                                strGPOID = String.Empty
                                TmpSourceGPOName = String.Empty

                                strGPOID = objWMIRSoPObject.GPOID

                                If Not DirectoryUtilities.ISEmpty(strGPOID) Then
                                    TmpSourceGPOName = GetSourceGPOName(objWMILocator, strGPOID)
                                Else
                                    TmpSourceGPOName = "Unknown GPO name"
                                End If

                                If DirectoryUtilities.ISEmpty(TmpSourceGPOName) Then TmpSourceGPOName = "Not Defined"

                                Err.Clear()

                                rsPolicy.AddNew()
                                rsPolicy("DomainName") = mstrDomainName
                                rsPolicy("HostName") = mstrHostName
                                rsPolicy("Object Name") = mstrHostName
                                rsPolicy("Policy Name") = TmpGroupName
                                rsPolicy("Description") = strDescription
                                rsPolicy("Source GPO") = TmpSourceGPOName
                                ' Stored as a number, so the report can show the precedence order
                                ' among several IP security policies.
                                rsPolicy("Precedence") = intPrecedence

                                rsPolicy.Update()
                                If Err.Number Then
                                    DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetLastReportType(mstrReportID))
                                    rsPolicy.CancelUpdate()
                                End If
                            End If
                        Next

                        Call DirectoryUtilities.CloseRecordset(rsPolicy, True)

                    End If

                    Call DirectoryUtilities.CloseConnection(rsReportData)

                End If

            End If
        End If

        If Not rsReportData Is Nothing Then
            Call DirectoryUtilities.CloseConnection(rsReportData)
        End If

        If Not rsPolicy Is Nothing Then
            Call DirectoryUtilities.CloseRecordset(rsPolicy, True)
        End If

Cleanup:

        Exit Sub

ErrorHandler:

        MsgBox(Err.Description, vbOKOnly, "GetRSoPIPSecurityPolicy - Error")
        Resume Next

    End Sub

    ''' <summary>
    ''' Writes one row per RSOP_GPO instance that has a non-empty Name. It carries identifiers,
    ''' flags, path, WMI filter and version. Each property is read after its own Err.Clear, so one
    ''' unreadable property does not affect the others.
    ''' </summary>
    Private Sub GetRSoPGroupPolicyObjects(ByRef strADEnumerationDBName As String, ByRef strOUReportDBName As String, ByRef strADDomainUserName As String)

        On Error Resume Next

        Dim objWMILocator As Object
        Dim objWMIRSoPObjectCollection As Object
        Dim objWMIRSoPObject As Object

        Dim rsReportData As Object
        Dim rsPolicy As Object

        Dim strGPOName As String
        Dim strGUIDName As String
        Dim strID As String
        Dim strAccessDenied As String
        Dim strEnabled As String
        Dim strFileSystemPath As String
        Dim strFilterAllowed As String
        Dim strFilterId As String
        Dim strVersion As String

        objProcessingDlg.SetReportDescription("Collecting '" & GetLastReportType(mstrReportID) & "' report for '" & mstrDomainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        '////get WMI object connected to RSoP DB
        If ConnectServer(mstrHostName, "root\RSOP\Computer", DirectoryUtilities.QualifiedUserName(mstrDomainName, mstrConnectAsUser), mstrConnectAsPassword, objWMILocator) Then
            If Not IsNothing(objWMILocator) Then
                If DirectoryUtilities.OpenConnection(rsReportData, strOUReportDBName) Then
                    Dim strSQL As String
                    strSQL = "Select * from " & mstrReportTableName & " where 1=2"
                    If DirectoryUtilities.OpenRecordSet(rsPolicy, strSQL, rsReportData, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                        objWMIRSoPObjectCollection = objWMILocator.ExecQuery("Select * from RSOP_GPO")
                        For Each objWMIRSoPObject In objWMIRSoPObjectCollection
                            If DirectoryConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                            If mblnStopCollection Then Exit For

                            Err.Clear()
                            strGPOName = String.Empty
                            ' GPOs without a readable name are skipped entirely.
                            strGPOName = objWMIRSoPObject.Name

                            If Not DirectoryUtilities.ISEmpty(strGPOName) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & strGPOName)

                                Err.Clear()

                                Err.Clear()
                                strGUIDName = String.Empty
                                strGUIDName = objWMIRSoPObject.GUIDName
                                If DirectoryUtilities.ISEmpty(strGUIDName) Then strGUIDName = "Not Defined"

                                Err.Clear()
                                strID = String.Empty
                                strID = objWMIRSoPObject.ID
                                If DirectoryUtilities.ISEmpty(strID) Then strID = "Not Defined"

                                Err.Clear()
                                strAccessDenied = String.Empty
                                strAccessDenied = objWMIRSoPObject.AccessDenied

                                ' Boolean GPO flags are shown as Yes or No; for example "True"
                                ' becomes Yes and an empty value becomes Not Defined.
                                If DirectoryUtilities.ISEmpty(strAccessDenied) Then
                                    strAccessDenied = "Not Defined"
                                ElseIf strAccessDenied = "True" Then
                                    strAccessDenied = "Yes"
                                ElseIf strAccessDenied = "False" Then
                                    strAccessDenied = "No"
                                End If

                                Err.Clear()
                                strEnabled = String.Empty
                                strEnabled = objWMIRSoPObject.Enabled
                                If DirectoryUtilities.ISEmpty(strEnabled) Then
                                    strEnabled = "Not Defined"
                                ElseIf strEnabled = "True" Then
                                    strEnabled = "Yes"
                                ElseIf strEnabled = "False" Then
                                    strEnabled = "No"
                                End If

                                Err.Clear()
                                strFileSystemPath = String.Empty
                                strFileSystemPath = objWMIRSoPObject.FileSystemPath
                                If DirectoryUtilities.ISEmpty(strFileSystemPath) Then strFileSystemPath = "Not Defined"

                                Err.Clear()
                                strFilterAllowed = String.Empty
                                strFilterAllowed = objWMIRSoPObject.FilterAllowed
                                If DirectoryUtilities.ISEmpty(strFilterAllowed) Then
                                    strFilterAllowed = "Not Defined"
                                ElseIf strFilterAllowed = "True" Then
                                    strFilterAllowed = "Yes"
                                ElseIf strFilterAllowed = "False" Then
                                    strFilterAllowed = "No"
                                End If

                                Err.Clear()
                                strFilterId = String.Empty
                                strFilterId = objWMIRSoPObject.FilterId
                                If DirectoryUtilities.ISEmpty(strFilterId) Then
                                    strFilterId = "Not Defined"
                                Else
                                    ' Strips the filter class prefix and all double quotes, for
                                    ' example MSFT_SomFilter.ID="x" becomes x.
                                    strFilterId = Replace(strFilterId, "MSFT_SomFilter.ID=", "")
                                    strFilterId = Replace(strFilterId, Chr(34), "")
                                End If

                                Err.Clear()
                                strVersion = String.Empty
                                strVersion = objWMIRSoPObject.Version
                                If DirectoryUtilities.ISEmpty(strVersion) Then strVersion = "Not Defined"

                                Err.Clear()

                                rsPolicy.AddNew()
                                rsPolicy("DomainName") = mstrDomainName
                                rsPolicy("HostName") = mstrHostName
                                rsPolicy("Object Name") = mstrHostName
                                rsPolicy("GPO Name") = strGPOName
                                rsPolicy("GUID Name") = strGUIDName
                                rsPolicy("ID") = strID
                                rsPolicy("Access Denied") = strAccessDenied
                                rsPolicy("Enabled") = strEnabled
                                rsPolicy("File System Path") = strFileSystemPath
                                rsPolicy("Filter Allowed") = strFilterAllowed
                                rsPolicy("WMI Filter ID") = strFilterId
                                rsPolicy("Version") = strVersion

                                rsPolicy.Update()
                                If Err.Number Then
                                    DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetLastReportType(mstrReportID))
                                    rsPolicy.CancelUpdate()
                                End If
                            End If
                        Next

                        Call DirectoryUtilities.CloseRecordset(rsPolicy, True)

                    End If

                    Call DirectoryUtilities.CloseConnection(rsReportData)

                End If

            End If
        End If

        If Not rsReportData Is Nothing Then
            Call DirectoryUtilities.CloseConnection(rsReportData)
        End If

        If Not rsPolicy Is Nothing Then
            Call DirectoryUtilities.CloseRecordset(rsPolicy, True)
        End If

Cleanup:

        Exit Sub

ErrorHandler:

        MsgBox(Err.Description, vbOKOnly, "GetRSoPGroupPolicyObjects - Error")
        Resume Next

    End Sub

    ''' <summary>
    ''' Writes one row per RSOP_GPLink instance. The GPO reference is turned into an ID and resolved
    ''' to a GPO name, and links whose name cannot be resolved are skipped. Order values and the
    ''' Yes/No flags are written alongside.
    ''' </summary>
    Private Sub GetRSoPGroupPolicyObjectLinks(ByRef strADEnumerationDBName As String, ByRef strOUReportDBName As String, ByRef strADDomainUserName As String)

        On Error Resume Next

        Dim objWMILocator As Object
        Dim objWMIRSoPObjectCollection As Object
        Dim objWMIRSoPObject As Object

        Dim rsReportData As Object
        Dim rsPolicy As Object

        Dim intAppliedOrder As Short
        Dim strEnabled As String
        Dim intLinkOrder As Short
        Dim strNoOverride As String
        Dim intSOMOrder As Short
        Dim strCurrentDecode As String
        Dim strGPO As String
        Dim strOUDistinguishedName As String

        objProcessingDlg.SetReportDescription("Collecting '" & GetLastReportType(mstrReportID) & "' report for '" & mstrDomainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        '////get WMI object connected to RSoP DB
        If ConnectServer(mstrHostName, "root\RSOP\Computer", DirectoryUtilities.QualifiedUserName(mstrDomainName, mstrConnectAsUser), mstrConnectAsPassword, objWMILocator) Then
            If Not IsNothing(objWMILocator) Then
                If DirectoryUtilities.OpenConnection(rsReportData, strOUReportDBName) Then
                    Dim strSQL As String
                    strSQL = "Select * from " & mstrReportTableName & " where 1=2"
                    If DirectoryUtilities.OpenRecordSet(rsPolicy, strSQL, rsReportData, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                        objWMIRSoPObjectCollection = objWMILocator.ExecQuery("Select * from RSOP_GPLink")
                        For Each objWMIRSoPObject In objWMIRSoPObjectCollection
                            If DirectoryConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                            If mblnStopCollection Then Exit For

                            Err.Clear()
                            strGPO = String.Empty
                            strGPO = objWMIRSoPObject.GPO

                            Err.Clear()
                            intAppliedOrder = 0
                            ' The three order values are reset to 0 before their reads, so a
                            ' missing order is stored as 0 rather than left blank.
                            intAppliedOrder = objWMIRSoPObject.AppliedOrder

                            Err.Clear()
                            strEnabled = String.Empty
                            strEnabled = objWMIRSoPObject.Enabled

                            Err.Clear()
                            intLinkOrder = 0
                            intLinkOrder = objWMIRSoPObject.LinkOrder

                            Err.Clear()
                            strNoOverride = String.Empty
                            strNoOverride = objWMIRSoPObject.NoOverride

                            Err.Clear()
                            intSOMOrder = 0
                            intSOMOrder = objWMIRSoPObject.SOMOrder

                            strCurrentDecode = String.Empty
                            strOUDistinguishedName = String.Empty
                            ' Extracts the GPO ID from the reference string, for example
                            ' RSOP_GPO.id="abc" becomes abc, which GetSourceGPOName then compares
                            ' case-insensitively.
                            strCurrentDecode = Replace(strGPO, "RSOP_GPO.id=", "")
                            strCurrentDecode = Replace(strCurrentDecode, Chr(34), "")

                            If Not DirectoryUtilities.ISEmpty(strCurrentDecode) Then
                                strOUDistinguishedName = GetSourceGPOName(objWMILocator, strCurrentDecode)
                            Else
                                strOUDistinguishedName = ""
                            End If


                            ' Only links whose GPO resolved to a name produce a row and a progress
                            ' message.
                            If Not DirectoryUtilities.ISEmpty(strOUDistinguishedName) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & strOUDistinguishedName)

                                Err.Clear()
                                ' CBool accepts the strings "True" and "False", so the flags
                                ' become Yes or No, and an empty flag becomes Not Defined.
                                If DirectoryUtilities.ISEmpty(strEnabled) Then
                                    strEnabled = "Not Defined"
                                ElseIf CBool(strEnabled) Then
                                    strEnabled = "Yes"
                                ElseIf Not CBool(strEnabled) Then
                                    strEnabled = "No"
                                End If

                                If DirectoryUtilities.ISEmpty(strNoOverride) Then
                                    strNoOverride = "Not Defined"
                                ElseIf CBool(strNoOverride) Then
                                    strNoOverride = "Yes"
                                ElseIf Not CBool(strNoOverride) Then
                                    strNoOverride = "No"
                                End If

                                Err.Clear()

                                rsPolicy.AddNew()
                                rsPolicy("DomainName") = mstrDomainName
                                rsPolicy("HostName") = mstrHostName
                                rsPolicy("Object Name") = mstrHostName
                                ' The "GPO Name" column gets the resolved GPO name held in
                                ' strOUDistinguishedName.
                                rsPolicy("GPO Name") = strOUDistinguishedName
                                rsPolicy("Applied Order") = intAppliedOrder
                                rsPolicy("Enabled") = strEnabled
                                rsPolicy("Link Order") = intLinkOrder
                                rsPolicy("No Override") = strNoOverride
                                rsPolicy("SOM Order") = intSOMOrder

                                rsPolicy.Update()
                                If Err.Number Then
                                    DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetLastReportType(mstrReportID))
                                    rsPolicy.CancelUpdate()
                                End If
                            End If
                        Next

                        Call DirectoryUtilities.CloseRecordset(rsPolicy, True)

                    End If

                    Call DirectoryUtilities.CloseConnection(rsReportData)

                End If

            End If
        End If

        If Not rsReportData Is Nothing Then
            Call DirectoryUtilities.CloseConnection(rsReportData)
        End If

        If Not rsPolicy Is Nothing Then
            Call DirectoryUtilities.CloseRecordset(rsPolicy, True)
        End If

Cleanup:

        Exit Sub

ErrorHandler:

        MsgBox(Err.Description, vbOKOnly, "GetRSoPGroupPolicyObjectLinks - Error")
        Resume Next
    End Sub

    ''' <summary>
    ''' Writes one row per key in the given arrays, using GetRSopKeySettings for each setting and
    ''' source GPO. It opens and closes its own connection and recordset on every call, so each
    ''' password pass uses its own connection.
    ''' </summary>
    Private Sub SetPasswordPolicySettings(ByRef strADEnumerationDBName As String, ByRef objWMILocator As Object, ByRef strWMIRSoPClassName As String, ByRef strRSoPKeyName() As String, ByRef strRSoPKeySettingsName() As String)

        Dim CounterRecords As Short
        Dim Policysrc As Object
        Dim rsSource As Object
        Dim TmpPolicySettings As String
        Dim TmpRSoPSourceGPO As String
        Dim strsql As String

        objProcessingDlg.SetReportDescription("Collecting '" & GetLastReportType(mstrReportID) & "' report for '" & mstrDomainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        ' This method has no On Error statement, so a runtime error leaves it and is absorbed by
        ' the caller's On Error Resume Next, which continues with the caller's next statement.
        If DirectoryUtilities.OpenConnection(Policysrc, strADEnumerationDBName) Then

            strsql = "Select * from " & mstrReportTableName & " where 1=2"

            If DirectoryUtilities.OpenRecordSet(rsSource, strsql, Policysrc, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                For CounterRecords = 0 To UBound(strRSoPKeyName)

                    If DirectoryConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                    If mblnStopCollection Then Exit For

                    ' Both temporaries are passed, so GetRSopKeySettings clears them before each
                    ' key and a missing key returns empty values.
                    Call GetRSopKeySettings(objWMILocator, strWMIRSoPClassName, strRSoPKeyName(CounterRecords), "keyname", TmpPolicySettings, TmpRSoPSourceGPO)

                    objProcessingDlg.SetReportItemDescription("Processing: " & strRSoPKeySettingsName(CounterRecords))

                    Err.Clear()
                    If DirectoryUtilities.ISEmpty(TmpPolicySettings) Then TmpPolicySettings = "Not Defined"
                    If DirectoryUtilities.ISEmpty(TmpRSoPSourceGPO) Then TmpRSoPSourceGPO = "Not Defined"

                    ' A setting of "-1" is written as 0, which becomes the string "0".
                    If TmpPolicySettings = "-1" Then
                        TmpPolicySettings = 0
                    End If

                    Err.Clear()

                    rsSource.AddNew()
                    rsSource("DomainName") = mstrDomainName
                    rsSource("HostName") = mstrHostName
                    rsSource("Object Name") = mstrHostName
                    rsSource("Policy") = strRSoPKeySettingsName(CounterRecords)
                    rsSource("Setting") = TmpPolicySettings
                    rsSource("Source GPO") = TmpRSoPSourceGPO

                    rsSource.Update()
                    ' If Update raised an error, the error is logged and the pending row is
                    ' discarded so the next key can add its own row.
                    If Err.Number Then
                        DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetLastReportType(mstrReportID))
                        rsSource.CancelUpdate()
                    End If

                Next

                Call DirectoryUtilities.CloseRecordset(rsSource, True)

            End If

            Call DirectoryUtilities.CloseConnection(Policysrc)

        End If

        ' Repeated closes run for any reference still set after the inner block.
        If Not Policysrc Is Nothing Then Call DirectoryUtilities.CloseConnection(Policysrc)
        If Not rsSource Is Nothing Then Call DirectoryUtilities.CloseRecordset(rsSource, True)

    End Sub

    ''' <summary>
    ''' Kerberos version of SetPasswordPolicySettings, with identical lookups, defaults and row
    ''' layout. It writes to the database named by its first parameter, which the Kerberos collector
    ''' fills with the OU report database.
    ''' </summary>
    Private Sub SetKerberosPolicySettings(ByRef strADEnumerationDBName As String, ByRef objWMILocator As Object, ByRef strWMIRSoPClassName As String, ByRef strRSoPKeyName() As String, ByRef strRSoPKeySettingsName() As String)

        Dim CounterRecords As Short
        Dim Policysrc As Object
        Dim TmpRSoPElement As Object
        Dim rsSource As Object
        Dim TmpPolicySettings As String
        Dim TmpRSoPSourceGPO As String
        Dim strsql As String

        objProcessingDlg.SetReportDescription("Collecting '" & GetLastReportType(mstrReportID) & "' report for '" & mstrDomainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        If DirectoryUtilities.OpenConnection(Policysrc, strADEnumerationDBName) Then

            strsql = "Select * from " & mstrReportTableName & " where 1=2"

            If DirectoryUtilities.OpenRecordSet(rsSource, strsql, Policysrc, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                For CounterRecords = 0 To UBound(strRSoPKeyName)

                    If DirectoryConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                    If mblnStopCollection Then Exit For

                    ' Each Kerberos key is matched on keyname against the query from
                    ' GetRSoPPoliciesTitle.
                    Call GetRSopKeySettings(objWMILocator, strWMIRSoPClassName, strRSoPKeyName(CounterRecords), "keyname", TmpPolicySettings, TmpRSoPSourceGPO)

                    objProcessingDlg.SetReportItemDescription("Processing: " & strRSoPKeySettingsName(CounterRecords))

                    Err.Clear()
                    TmpRSoPElement = Nothing
                    If DirectoryUtilities.ISEmpty(TmpRSoPSourceGPO) Then TmpRSoPSourceGPO = "Not Defined"
                    If DirectoryUtilities.ISEmpty(TmpPolicySettings) Then TmpPolicySettings = "Not Defined"

                    ' The same "-1" to 0 substitution as in the other settings writers.
                    If TmpPolicySettings = "-1" Then
                        TmpPolicySettings = 0
                    End If

                    Err.Clear()

                    rsSource.AddNew()
                    rsSource("DomainName") = mstrDomainName
                    rsSource("HostName") = mstrHostName
                    rsSource("Object Name") = mstrHostName
                    rsSource("Policy") = strRSoPKeySettingsName(CounterRecords)
                    rsSource("Setting") = TmpPolicySettings
                    rsSource("Source GPO") = TmpRSoPSourceGPO

                    rsSource.Update()
                    If Err.Number Then
                        DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetLastReportType(mstrReportID))
                        rsSource.CancelUpdate()
                    End If

                Next

                Call DirectoryUtilities.CloseRecordset(rsSource, True)

            End If

            Call DirectoryUtilities.CloseConnection(Policysrc)

        End If

        If Not Policysrc Is Nothing Then Call DirectoryUtilities.CloseConnection(Policysrc)
        If Not rsSource Is Nothing Then Call DirectoryUtilities.CloseRecordset(rsSource, True)

    End Sub

    ''' <summary>
    ''' Walks every instance from the given query. For each precedence-1 one, it resolves the source
    ''' GPO and maps Type to a log name. It builds the policy title from the key name and the title
    ''' arrays, then writes one row. strReportID says whether the single-key boolean scheme or the
    ''' two-key numeric scheme applies.
    ''' </summary>
    Private Sub SetEventLogPolicySettings(ByRef strADEnumerationDBName As String, ByVal strReportID As String, ByRef objWMILocator As Object, ByRef strWMIRSoPClassName As String, ByRef strRSoPKeyName() As String, ByRef strRSoPKeySettingsName() As String)

        Dim objWMIRSoPObjectCollection As Object
        Dim intCounter As Short
        Dim intPrecedence As Short
        Dim intLogType As Short
        Dim Policysrc As Object
        Dim objWMIRSoPObject As Object
        Dim rsSource As Object
        Dim strTitle As String
        Dim strGPOID As String
        Dim strKeyName As String
        Dim strsql As String
        Dim strSetting As String
        Dim strSourceGPOName As String
        Dim strLogName As String

        objProcessingDlg.SetReportDescription("Collecting '" & GetLastReportType(mstrReportID) & "' report for '" & mstrDomainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        If DirectoryUtilities.OpenConnection(Policysrc, strADEnumerationDBName) Then

            strsql = "Select * from " & mstrReportTableName & " where 1=2"

            ' AndAlso means the query only runs when the recordset opened and a WMI service object
            ' exists.
            If DirectoryUtilities.OpenRecordSet(rsSource, strsql, Policysrc, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) AndAlso Not objWMILocator Is Nothing Then

                objWMIRSoPObjectCollection = objWMILocator.ExecQuery(strWMIRSoPClassName)

                For Each objWMIRSoPObject In objWMIRSoPObjectCollection
                    If DirectoryConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                    If mblnStopCollection Then Exit For

                    Err.Clear()
                    intPrecedence = 0
                    ' Reset to 0 first, so an instance whose precedence cannot be read is skipped.
                    intPrecedence = objWMIRSoPObject.precedence

                    If intPrecedence = 1 Then
                        Err.Clear()
                        strGPOID = String.Empty
                        strSourceGPOName = String.Empty
                        strGPOID = objWMIRSoPObject.GPOID

                        If Not DirectoryUtilities.ISEmpty(strGPOID) Then
                            strSourceGPOName = GetSourceGPOName(objWMILocator, strGPOID)
                        Else
                            strSourceGPOName = "Unknown GPO name"
                        End If

                        Err.Clear()
                        strKeyName = String.Empty
                        strKeyName = objWMIRSoPObject.keyname

                        Err.Clear()
                        intLogType = 0
                        intLogType = objWMIRSoPObject.Type

                        ' Type 0, 1 and 2 become System log, Security log and Application log, and
                        ' that text is appended to the title prefix.
                        If intLogType = 0 Then
                            strLogName = "System log"
                        ElseIf intLogType = 1 Then
                            strLogName = "Security log"
                        ElseIf intLogType = 2 Then
                            strLogName = "Application log"
                        End If

                        Err.Clear()
                        strSetting = String.Empty
                        strSetting = objWMIRSoPObject.Setting

                        ' Boolean settings become Enabled or Disabled, while numeric ones such as
                        ' sizes or day counts are written as they stand.
                        If DirectoryUtilities.ISEmpty(strSetting) Then
                            strSetting = "Not Defined"
                        ElseIf strSetting = "True" Then
                            strSetting = "Enabled"
                        ElseIf strSetting = "False" Then
                            strSetting = "Disabled"
                        End If

                        ' For example, in the numeric pass the key "RetentionDays" with Type 2
                        ' gives "Retain Application log". In the boolean pass,
                        ' "RestrictGuestAccess" with Type 0 gives "Prevent local guests group from
                        ' accessing System log". The loop ends once a title is set.
                        If Not DirectoryUtilities.ISEmpty(strKeyName) Then
                            strTitle = ""
                            For intCounter = 0 To UBound(strRSoPKeyName)
                                If strReportID = mstrReportID & "-eventlogpolicy1" Then
                                    If strKeyName = strRSoPKeyName(0) Then
                                        strTitle = strRSoPKeySettingsName(0) & strLogName
                                    End If
                                ElseIf strKeyName = strRSoPKeyName(0) Then
                                    strTitle = strRSoPKeySettingsName(0) & strLogName & " size (kilobytes)"
                                ElseIf strKeyName = strRSoPKeyName(1) Then
                                    strTitle = strRSoPKeySettingsName(1) & strLogName
                                End If

                                If strTitle <> "" Then Exit For
                            Next
                        End If

                        objProcessingDlg.SetReportItemDescription("Processing: " & strTitle)

                        Err.Clear()
                        If DirectoryUtilities.ISEmpty(strSourceGPOName) Then strSourceGPOName = "Not Defined"

                        Err.Clear()

                        rsSource.AddNew()
                        rsSource("DomainName") = mstrDomainName
                        rsSource("HostName") = mstrHostName
                        rsSource("Object Name") = mstrHostName
                        rsSource("Policy") = strTitle
                        rsSource("Setting") = strSetting
                        rsSource("Source GPO") = strSourceGPOName

                        rsSource.Update()
                        If Err.Number Then
                            DirectoryUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, GetLastReportType(mstrReportID))
                            rsSource.CancelUpdate()
                        End If
                    End If
                Next

            End If

        End If

        ' Connection and recordset are closed once here, after the loop, on every path.
        If Not Policysrc Is Nothing Then Call DirectoryUtilities.CloseConnection(Policysrc)
        If Not rsSource Is Nothing Then Call DirectoryUtilities.CloseRecordset(rsSource, True)

    End Sub

#Region " FORM METHODS "

    ''' <summary>
    ''' Resolves a GPO ID to its Name by running a fresh "Select * from RSOP_GPO" and scanning for a
    ''' case-insensitive ID match. Every call queries again, so a report with many rows runs one GPO
    ''' query per row. An ID that is never matched returns the unassigned string, which callers test
    ''' with ISEmpty.
    ''' </summary>
    Private Function GetSourceGPOName(ByRef objWMILocator As Object, ByRef strGPOID As String) As Object

        On Error Resume Next

        Dim objWMIRSoPObject As Object

        Dim strGPOOName As String

        For Each objWMIRSoPObject In objWMILocator.ExecQuery("Select * from RSOP_GPO")

            ' Both IDs are lowercased, so an ID that differs only in letter case still matches.
            If LCase(objWMIRSoPObject.ID) = LCase(strGPOID) Then
                strGPOOName = objWMIRSoPObject.Name
                Exit For
            End If
        Next

        GetSourceGPOName = strGPOOName

        Exit Function

ErrorHandler:

        MsgBox(Err.Description, vbOKOnly, "GetSourceGPOName - Error")

        GetSourceGPOName = Nothing

        Exit Function

    End Function

    ''' <summary>
    ''' Creates an SWbemLocator and connects to the namespace on ComputerName with the given
    ''' credentials, returning the service object through objWMILocator. One error code triggers a
    ''' retry without a computer name or credentials, which SWbemLocator treats as the local
    ''' computer. Any remaining error is recorded through SetErrorInfo, and the function returns
    ''' False.
    ''' </summary>
    Private Function ConnectServer(ByVal ComputerName As String, ByVal strNamespace As String, ByVal strUserName As String, ByVal strPassword As String, ByRef objWMILocator As Object) As Boolean

        On Error Resume Next

        Dim blnIsServerConnected As Boolean
        Dim objLocator As Object

        ' The result starts as True and only turns False when a connect attempt leaves an error,
        ' so a missing locator object also yields True.
        ConnectServer = True
        blnIsServerConnected = True
        objLocator = CreateObject("WbemScripting.SWbemLocator") 'Create a locator

        If Not objLocator Is Nothing Then
            '////trying to connect server///
            Err.Clear()
            objWMILocator = objLocator.ConnectServer(ComputerName, strNamespace, strUserName, strPassword)

            ' Only this one error code triggers the fallback connection. Err is cleared first, so
            ' the check below sees only the retry's outcome.
            If Err.Number = -2147217308 Then
                Err.Clear()
                objWMILocator = objLocator.ConnectServer(, strNamespace, Nothing, Nothing)
            End If

            ' The error is stored in the report database under the step label "Bind to: WMI
            ' Namespace", with the current report's label as the source.
            If Err.Number Then
                DirectoryUtilities.SetErrorInfo(mstrOUReportDBName, mstrHostName, mstrHostName, mstrReportID, "Bind to: WMI Namespace", Err.Number, Err.Description, MODULE_NAME, GetLastReportType(mstrReportID))
                blnIsServerConnected = False
            End If

            If Not objWMILocator Is Nothing Then
                ' The impersonation level is set on whichever service object was returned, before
                ' any caller runs a query on it.
                objWMILocator.Security_.ImpersonationLevel = 3
            End If
        End If

        ConnectServer = blnIsServerConnected

    End Function

    ''' <summary>
    ''' Handles the dialog's cancel event. Loops check the flag only before their next item, so the
    ''' current row finishes, and PrepareReport then writes status "C".
    ''' </summary>
    Private Sub CancelOperation() Handles objProcessingDlg.onReportCollectionCanceled
        mblnStopCollection = True
    End Sub

#End Region

End Class
End Namespace
