Imports ActiveDirectory

Namespace MelteRio

<System.Runtime.InteropServices.ProgId("ForestReport_NET.ForestReport")>
Public Class ForestReport

    Private Const REPORT_ID As String = "ForestReport"
    ''' <summary>
    ''' Filters tblADEnum rows by class name, is passed to the enumerator, and is the collection
    ''' type that DefineReportObject maps to MelteRio.Domain.
    ''' </summary>
    Private Const BASE_CLASS As String = "Domain"

    Private mstrAppPath As String
    Private mstrConnectAsID As String
    Private mstrConnectAsPswd As String
    Private mstrDomainName As String
    Private mstrErrLog As String
    Private mstrHostName As String
    ''' <summary>
    ''' Holds the caller's class-name argument. For some Group/User/Contact reports only its element
    ''' 0 is forwarded; otherwise the whole value is forwarded.
    ''' </summary>
    Private mvarReportObject As Object
    Private mstrReportID As String
    Private mstrEnumDBName As String
    Private mstrReportDBName As String
    Private mstrReportName As String
    Private mstrTargetHostName As String
    Private mintWindowHandle As Integer
    ''' <summary>
    ''' Set only by the dialog's cancel handler. It ends the collection loop and makes PrepareReport
    ''' record status "C" instead of "D".
    ''' </summary>
    Private mblnOperationAborted As Boolean
    Private mblnAbortOperation As Boolean
    ''' <summary>
    ''' Declared WithEvents so ProcessingDlgRequestReportCollectionCancel receives the controller's
    ''' cancel event. Each CollectData call replaces the instance.
    ''' </summary>
    Private WithEvents objProcessingDlg As ReportProgressController
    Private mstrNT4DomainName As String
    ''' <summary>
    ''' Filled from the report object's GetReportName. It is used as the title in error records and
    ''' in the final status record.
    ''' </summary>
    Private mstrReportDBTitle As String
    Private mblnReportDataRefresh As Boolean
    Private mstrReportCollectionTypeID As String
    Private mintReportType As Short
    Private mstrReportTableName As String
    Private mblnNoDatabaseUpdate As Boolean

    ''' <summary>
    ''' Despite the ByRef parameters, nothing is written back to the caller; every argument is only
    ''' copied into a field for PrepareReport and CollectForestReportData to read later.
    ''' </summary>
    Public Sub CollectData(ByRef strReportID As String, _
                           ByRef iReportType As Short, _
                           ByRef strADObjectClassName As String, _
                           ByRef varClassName As Object, _
                           ByRef strADEnumerationDBName As String, _
                           ByRef strReportDBName As String, _
                           ByRef strReportTableName As String, _
                           ByRef lngWndHandle As Integer, _
                           ByVal blnRefreshData As Boolean, _
                           ByVal IsScheduleMode As Boolean)


        ' Under Resume Next, a failure in any of the following steps, including creating or
        ' showing the dialog, is passed over without notice.
        On Error Resume Next

        mvarReportObject = varClassName
        mstrReportID = strReportID
        mstrEnumDBName = strADEnumerationDBName
        mstrReportDBName = strReportDBName
        mintWindowHandle = lngWndHandle
        mblnOperationAborted = False
        mblnAbortOperation = False
        mblnReportDataRefresh = blnRefreshData
        mblnNoDatabaseUpdate = IsScheduleMode
        mstrReportCollectionTypeID = strADObjectClassName
        mintReportType = iReportType
        mstrReportTableName = strReportTableName

        ' Both values must be non-blank. Example: ConnectAsUser "jdoe" with DomainName "CORP"
        ' gives "CORP\jdoe", while "CORP\jdoe" is kept as given. If either value is blank, the
        ' field keeps whatever it held before.
        If Len(Trim(mstrConnectAsID)) <> 0 And Len(Trim(mstrDomainName)) <> 0 Then
            If Not mstrConnectAsID.Contains("\") Then
                mstrNT4DomainName = mstrDomainName & "\" & mstrConnectAsID
            Else
                mstrNT4DomainName = mstrConnectAsID
            End If
        End If

        objProcessingDlg = New ReportProgressController

        Dim objCaller As New ProgressDialog()
        objProcessingDlg.ProgressDialog = objCaller
        objProcessingDlg.DataCollectorObject = Me
        ' The cancel button is visible but disabled at first. PrepareReport disables it again, and
        ' CollectForestReportData enables it only once the per-domain loop is about to start.
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.CancelButtonEnabled = False

        objProcessingDlg.ShowDialog(IsScheduleMode)

    End Sub

    ''' <summary>
    ''' Requires CollectData to have run first, because objProcessingDlg is created there.
    ''' TargetHostName must also be set, since every query and LDAP path is built from it.
    ''' </summary>
    Public Sub PrepareReport()

        Dim intCount As Integer
        Dim strMgr As String

        objProcessingDlg.EnableCancelButton(False)

        objProcessingDlg.SetReportDescription("Preparing to collect report...")

        ' Here we enumerate objects before the report collection
        ' procedure will retrieve actual data for the report.

        If EnumObjects() = True Then

            ' Restore normal cursor
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            ' Runs only if tblADEnum holds at least one Domain row for the target host. Otherwise
            ' nothing is collected.
            CollectForestReportData(mstrTargetHostName, mstrReportID, mstrReportCollectionTypeID, mstrEnumDBName, mstrReportDBName, mstrNT4DomainName)

        End If

        ' The dialog is closed before the status is written. The status is "D" whenever the user
        ' did not cancel, including when enumeration found no domains.
        objProcessingDlg.CloseDialog()

        If mblnOperationAborted = True Then
            strMgr = "C"
        Else
            strMgr = "D"
        End If

        ' mstrReportDBTitle is assigned only when CollectForestReportData resolved a report
        ' object. Otherwise it keeps its earlier value, which may be Nothing.
        DirectoryUtilities.SetReportCollectionStatus(mstrDomainName, mstrTargetHostName, mstrReportID, mstrReportDBTitle, mstrReportDBName, strMgr)

        'Restore hour-glass cursor
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

    End Sub

    ''' <summary>
    ''' Returns True when Domain rows for the target host exist in tblADEnum, enumerating the
    ''' directory first if none are cached yet.
    ''' </summary>
    Private Function EnumObjects() As Boolean

        ' On error the handler sets only the local flag. The function name is never assigned on
        ' that path, so the result stays at its default of False.
        On Error GoTo ErrorHandler

        Dim blnReturnValue As Boolean
        Dim blnLock As Boolean

        Dim lngWndHandle As Integer
        Dim lngRecCount As Integer

        Dim objEnumAD As Object
        Dim objLogFile As Object
        Dim objTransactLog As Object

        blnReturnValue = True

        ' The dialog's hidden text box handle is passed to the enumerator.
        lngWndHandle = objProcessingDlg.GetHiddenTextBoxHWND()

        lngRecCount = DirectoryUtilities.GetRecordCount("tblADEnum", mstrEnumDBName, "[HostName] = " & DirectoryUtilities.Quotes(mstrTargetHostName) & " AND [ClassName] = " & DirectoryUtilities.Quotes(BASE_CLASS))

        ' Cached rows are reused as they are: enumeration happens only when the count is zero, and
        ' mblnReportDataRefresh is not consulted here.
        If lngRecCount = 0 Then

            ' Enumerating directory structure
            objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")

            ' Late-bound COM object created by ProgID. The enumeration is rooted at the global
            ' catalog RootDSE of the target host and writes its results into the enumeration
            ' database.
            objEnumAD = CreateObject("EVRENO60Support.ADInfo")
            objEnumAD.ErrorLogFileName = mstrErrLog

            objEnumAD.EnumObjects(mstrTargetHostName, _
                                  mstrNT4DomainName, _
                                  mstrConnectAsPswd, _
                                  mstrEnumDBName, _
                                  mstrReportID, _
                                  BASE_CLASS, _
                                  "GC://" & mstrTargetHostName & "/RootDSE", _
                                  lngWndHandle)

            objEnumAD = Nothing

        End If

        ' The count is re-checked only after a fresh enumeration, to confirm that it actually
        ' produced Domain rows.
        If lngRecCount = 0 Then

            'Verify that there are records in the ADEnum table for the domain
            lngRecCount = DirectoryUtilities.GetRecordCount("tblADEnum", mstrEnumDBName, "[HostName] = " & DirectoryUtilities.Quotes(mstrTargetHostName) & " AND [ClassName] = " & DirectoryUtilities.Quotes(BASE_CLASS))
            If (lngRecCount = 0) Then
                blnReturnValue = False
            End If
        End If

        objProcessingDlg.SetReportItemDescription(String.Empty)

        EnumObjects = blnReturnValue

        objEnumAD = Nothing

        Exit Function

ErrorHandler:

        blnReturnValue = False

    End Function

    ''' <summary>
    ''' Maps the collection type, case-insensitively, to a new report class instance. For example,
    ''' "user" or "User" both give MelteRio.User. An empty or unknown type leaves varClassName as
    ''' Nothing.
    ''' </summary>
    Private Sub DefineReportObject(ByVal strCollectionType As String, ByRef varClassName As Object)

        Dim strReportDescription As String
        Dim iReportType As Integer


        ' init
        varClassName = Nothing

        If DirectoryUtilities.ISEmpty(strCollectionType) = True Then

            Exit Sub

        End If

        strCollectionType = LCase(strCollectionType)

        Select Case strCollectionType
            Case LCase(BASE_CLASS)
                varClassName = New MelteRio.Domain

            Case LCase("OrganizationalUnit")
                varClassName = New MelteRio.OrganizationalUnit

            Case LCase("ComputerAccount")
                varClassName = New MelteRio.ComputerAccount

            Case LCase("Site")
                varClassName = New MelteRio.Site

            Case LCase("User")

                varClassName = New MelteRio.User

            Case LCase("Group")
                varClassName = New MelteRio.Group

            Case LCase("Contact")
                varClassName = New MelteRio.Contact

            Case LCase("GroupPolicyObject")
                varClassName = New MelteRio.GroupPolicyObject

        End Select

    End Sub

    ''' <summary>
    ''' Reads each Domain row of tblADEnum, binds to it over LDAP, and passes qualifying, reachable
    ''' domains to the report object's CollectData. It stops on cancel, on a critical bind error,
    ''' or, for Group Policy reports, on a recorded critical error.
    ''' </summary>
    Private Sub CollectForestReportData(ByRef strTargetName As String, _
                                         ByRef strReportID As String, _
                                         ByRef strReportCollectionType As String, _
                                         ByRef strAsEnumDB As String, _
                                         ByRef strReportDB As String, _
                                         ByRef strNT4DomainName As String)


        ' Every failing statement below is skipped and execution continues with the next one.
        ' Several steps clear a variable first so that a failed read cannot leave over a value
        ' from the previous row.
        On Error Resume Next

        Dim blnError As Boolean
        Dim iRetPingStatus As Integer
        Dim iReportType As Short
        Dim rsADEnum As Object = Nothing
        Dim objRootDSE As Object
        Dim objObject As Object
        Dim objReportObject As Object
        Dim lngErrCode As Integer
        Dim lngWndHandle As Integer
        Dim lngSystemFlags As Integer
        Dim lngADsPathPos As Integer
        Dim blnIsCriticalError As Boolean
        Dim blnIsNTLDAPConnectError As Boolean

        Dim Con1 As Object = Nothing

        Dim strObjectDN As String
        Dim strADsPath As String
        Dim strDomainNetBIOSName As String
        Dim strDomainDNSName As String
        Dim strDomainMode As String
        Dim strRecordStatus As String

        Dim varError As Object = Nothing

        objProcessingDlg.SetReportItemDescription("Working...")
        objProcessingDlg.EnableCancelButton(True)

        ' Either open failing jumps straight to cleanup, so no rows are processed.
        If DirectoryUtilities.OpenConnection(Con1, strAsEnumDB) = False Then

            GoTo CloseADODBConnection

        End If

        ' Uses the same host and Domain filter as EnumObjects. The cursor is forward-only and
        ' read-only because rows are visited once in order.
        If DirectoryUtilities.OpenRecordSet(rsADEnum, "SELECT * FROM [tblADEnum] WHERE [HostName] = " & DirectoryUtilities.Quotes(mstrTargetHostName) & " AND [ClassName] = " & DirectoryUtilities.Quotes(BASE_CLASS), Con1, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly, DirectoryConstants.CursorLocation.adUseServer) = False Then

            GoTo CloseADODBConnection

        End If

        'make sure that the report collection type is valid.

        Call DefineReportObject(strReportCollectionType, objReportObject)

        ' Only Group Policy reports check the critical-error table after each domain and stop
        ' early.
        If LCase(strReportCollectionType) = LCase("GroupPolicyObject") Then
            blnIsNTLDAPConnectError = True
        Else
            blnIsNTLDAPConnectError = False
        End If

        If objReportObject Is Nothing = False Then

            objReportObject.AppPath = AppPath

            objReportObject.ErrorLogFile = mstrErrLog

            objReportObject.ConnectAsUser = mstrConnectAsID

            objReportObject.ConnectAsPassword = mstrConnectAsPswd

            mstrReportDBTitle = objReportObject.GetReportName(strReportID)

            ' Processing pending input through DoEvents lets a cancel click run the event handler,
            ' so the next loop check sees mblnOperationAborted.
            While mblnOperationAborted = False And Not rsADEnum.EOF

                If DirectoryConstants.GetInputState() <> 0 Then
                    System.Windows.Forms.Application.DoEvents()
                End If

                strObjectDN = rsADEnum("distinguishedName").Value

                strADsPath = "LDAP://" & strTargetName & "/" & strObjectDN

                If DirectoryConstants.GetInputState() <> 0 Then
                    System.Windows.Forms.Application.DoEvents()
                End If

                If DirectoryUtilities.ADsOpenObject(strADsPath, strNT4DomainName, mstrConnectAsPswd, objObject, varError) = True Then

                    If DirectoryConstants.GetInputState() <> 0 Then
                        System.Windows.Forms.Application.DoEvents()
                    End If

                    Err.Clear()
                    objObject.GetInfoEx(New Object() {"systemFlags", "nETBIOSName"}, 0)

                    lngSystemFlags = objObject.Get("systemFlags")

                    ' Bit 2 is tested alone. A value of 3 gives 3 And 2 = 2 and passes, while 1
                    ' gives 0 and the row is skipped.
                    If (lngSystemFlags And 2) = 2 Then

                        ' Each name is cleared before its Get. If the read fails under Resume
                        ' Next, the variable is then empty rather than holding the previous
                        ' domain's value.
                        strDomainNetBIOSName = String.Empty
                        strDomainNetBIOSName = objObject.Get("nETBIOSName")

                        strDomainDNSName = String.Empty
                        strDomainDNSName = objObject.Get("dnsRoot")

                        strDomainMode = String.Empty

                        strDomainMode = objObject.Get("msDS-Behavior-Version")

                        ' Both the NetBIOS and DNS names must be present, or the domain is
                        ' skipped.
                        If Not String.IsNullOrEmpty(Trim(strDomainNetBIOSName)) And Not String.IsNullOrEmpty(Trim(strDomainDNSName)) Then

                            If objReportObject Is Nothing = False Then

                                ' blnError is never reset. After one failed ping, later rows are
                                ' not pinged, and iRetPingStatus keeps the value from the last
                                ' ping made.
                                If blnError = False Then
                                    If DirectoryUtilities.IsHostAvailable(strDomainDNSName, iRetPingStatus, varError) = True Then

                                        ' Ping to domain succeeded

                                        ' On rare occasions, LDAP bind to a domain could
                                        ' fail even when the ICMP ping to the domain succeeds.

                                        If iRetPingStatus > 0 Then
                                            ' Icmp ping to domain succeeded, but LDAP bind failed.
                                            ' Log this information for diagnostic purpose.
                                            DirectoryUtilities.WriteToLog(iRetPingStatus, "Ping status code", "ForestReport", "Ping " & strDomainDNSName)
                                            DirectoryUtilities.SetErrorInfo(mstrReportDBName, mstrHostName, mstrTargetHostName, mstrReportID, "Bind to: " & strDomainDNSName, iRetPingStatus, _
                                                         "Unable to bind to domain.", _
                                                         "ForestReport", mstrReportDBTitle)
                                        End If

                                    ElseIf IsNothing(varError) = False Then

                                        ' Ping to domain failed

                                        ' Log Ping error
                                        DirectoryUtilities.WriteToLog(varError(0), varError(1), "ForestReport", "Ping " & strDomainDNSName)
                                        varError = Nothing

                                        blnError = True

                                    End If
                                End If

                                ' Collection runs only for a ping status of zero or below. A
                                ' positive status has already been recorded as a bind failure
                                ' above, and this domain is skipped.
                                If iRetPingStatus <= 0 Then

                                    objReportObject.HostName = strTargetName

                                    objReportObject.TargetHostName = strDomainDNSName

                                    objReportObject.DomainName = strDomainNetBIOSName

                                    objReportObject.ProcessingDialogObject = objProcessingDlg

                                    ' These comparisons are case-sensitive, unlike
                                    ' DefineReportObject. The three listed report IDs also receive
                                    ' the enumeration database name as an extra final argument.
                                    If (strReportCollectionType = "Group" Or strReportCollectionType = "User" Or strReportCollectionType = "Contact") Then
                                        If (strReportID = "GroupReport3" Or strReportID = "UserReport7" Or strReportID = "ContactReport5") Then

                                            objReportObject.CollectData(strReportID, mintReportType, mvarReportObject(0), strAsEnumDB, strReportDB, mstrReportTableName, mintWindowHandle, mblnReportDataRefresh, mblnNoDatabaseUpdate, strAsEnumDB)

                                        Else
                                            objReportObject.CollectData(strReportID, mintReportType, mvarReportObject(0), strAsEnumDB, strReportDB, mstrReportTableName, mintWindowHandle, mblnReportDataRefresh, mblnNoDatabaseUpdate)
                                        End If
                                    Else
                                        objReportObject.CollectData(strReportID, mintReportType, mvarReportObject, strAsEnumDB, strReportDB, mstrReportTableName, mintWindowHandle, mblnReportDataRefresh, mblnNoDatabaseUpdate)
                                    End If

                                    If blnIsNTLDAPConnectError = True Then

                                        blnIsCriticalError = DirectoryUtilities.HasCriticalErrorOccurred(mstrReportDBName, mstrTargetHostName, mstrReportID)
                                        If blnIsCriticalError = True Then
                                            Exit While
                                        End If

                                    End If

                                End If

                            End If

                        End If

                    End If

                Else ' object not bound

                    ' A failed bind is stored as error info with the code and text from varError.
                    ' A code that IsCriticalErrorCode accepts ends the loop.
                    DirectoryUtilities.SetErrorInfo(mstrReportDBName, mstrHostName, mstrTargetHostName, mstrReportID, "Bind to: " & strADsPath, varError(0), _
                                 varError(1), "ForestReport", mstrReportDBTitle)

                    If DirectoryUtilities.IsCriticalErrorCode(varError(0)) = True Then
                        Exit While
                    End If

                End If

                ' Exit While skips this MoveNext, so the recordset is closed at its current row.
                rsADEnum.MoveNext()

            End While

        Else

            DirectoryUtilities.WriteToLog(0, "Invalid class name was passed.", "ForestReport", "CollectForestReportData")

        End If

' Reached after the loop or from either failed open. Each object is released only if it was
' created.
CloseADODBConnection:

        If rsADEnum Is Nothing = False Then
            DirectoryUtilities.CloseRecordset(rsADEnum, True)
        End If

        If Con1 Is Nothing = False Then
            DirectoryUtilities.CloseConnection(Con1)
        End If
        If IsNothing(varError) = False Then
            varError = Nothing
        End If

        ' Free object references
        objObject = Nothing
        objRootDSE = Nothing
        objReportObject = Nothing

    End Sub

    ''' <summary>
    ''' Used in the tblADEnum filters, the global catalog enumeration root, each LDAP path and the
    ''' status record.
    ''' </summary>
    Public WriteOnly Property TargetHostName() As String

        Set(ByVal Value As String)

            mstrTargetHostName = Value

        End Set

    End Property

    ''' <summary>
    ''' Also updates the shared DirectoryConstants.gstrAppPath. CollectForestReportData copies this
    ''' value onto each report object.
    ''' </summary>
    Public Property AppPath() As String
        Get
            '  AppPath
            AppPath = mstrAppPath
        End Get

        Set(ByVal Value As String)

            mstrAppPath = Value
            DirectoryConstants.gstrAppPath = Value

        End Set

    End Property

    ''' <summary>
    ''' Passed to the enumerator and to each report object.
    ''' </summary>
    Public WriteOnly Property ErrorLogFile() As String

        Set(ByVal Value As String)

            ' ErrorLogFile
            mstrErrLog = Value

        End Set

    End Property

    ''' <summary>
    ''' Used only as the host argument of SetErrorInfo calls.
    ''' </summary>
    Public WriteOnly Property HostName() As String

        Set(ByVal Value As String)

            ' HostName
            mstrHostName = Value

        End Set

    End Property

    Public WriteOnly Property ConnectAsPassword() As String

        Set(ByVal Value As String)

            ' ConnectAsPassword
            mstrConnectAsPswd = Value

        End Set

    End Property

    ''' <summary>
    ''' Combined with ConnectAsUser in CollectData, and passed to the final status record.
    ''' </summary>
    Public WriteOnly Property DomainName() As String

        Set(ByVal Value As String)

            ' DomainName
            mstrDomainName = Value

        End Set

    End Property

    Public WriteOnly Property ConnectAsUser() As String

        Set(ByVal Value As String)

            '  ConnectAsUser
            mstrConnectAsID = Value

        End Set

    End Property

    ''' <summary>
    ''' Only records the request; the loop in CollectForestReportData stops at its next check.
    ''' </summary>
    Private Sub ProcessingDlgRequestReportCollectionCancel() Handles objProcessingDlg.onReportCollectionCanceled

        mblnOperationAborted = True

    End Sub

End Class

End Namespace
