' Collects extra account data for the users listed in the enumeration database and writes one row
' per user to tblUserAdditionalAcctInfo in the report database. The flow clears old error rows,
' reads the local time zone and builds a list of usable domain controllers, re-enumerating them if
' the stored list yields none. It then reads the domain password age and loops over users, and for
' each user over every controller. Identity and password fields come from the first controller
' that binds, while logon, logoff and bad-password times keep the latest value seen on any
' controller. Failures are reported through SetErrorInfo, with varTimeZone reused to carry the
' error number and text between calls.
Imports System.Windows.Forms
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class User

    ''' <summary>
    ''' ADEnumDBName is the connection string for the database that holds the enumerated objects,
    ''' ARKADADOConn the one for the report database, and strUserName is paired with the _password
    ''' field for every directory bind. The method also reads shared fields set elsewhere
    ''' (_hostName, _domainName, _reportName, _targetHostName, _className, _objectKind,
    ''' _stopRequested, objProcessingDlg), so these must be filled before it is called.
    ''' </summary>
    Private Sub GetUserAdditionalAcctProp(ByRef ADEnumDBName As String, ByRef ARKADADOConn As String, ByRef strUserName As String)
        ' With this in effect, failures show up only through Err.Number, which is why the code
        ' clears Err before each attribute read and checks it right after.
        On Error Resume Next
        Const cszLDAP As String = "LDAP://"
        Dim blnIsPropertyNotAvailable As Boolean
        Dim blnIsAccntExpProperty As Boolean
        Dim blnAbortEnum As Boolean
        Dim blnIsPasswdNotExpired As Boolean
        Dim blnIsUserDataRead As Boolean
        ' The date variables hold 1/1/1601 as their "no value" marker; it is tested before every
        ' write to the report row.
        Dim dtLastLogon_LastLogon As Date
        Dim dtlastLogon_LastLogoff As Date
        Dim dtPwdExpirationDate As Date
        Dim dtLastLogon_LastBadPasswordAt As Date
        Dim dtTmpDate As Date
        Dim i As Short
        Dim iTimeZoneBias As Integer
        Dim iDaylightBias As Integer
        Dim intACCTDaysToPwdExp As Integer
        Dim intACCTHoursToPwdExp As Integer
        Dim intACCTMinutesToPwdExp As Integer
        Dim intACCTSecondsToPwdExp As Integer
        Dim intUAC As Integer
        Dim varTimeZone As Object
        Dim objLogADOConn As Object
        Dim objReportADOConn As Object
        Dim objADOCmd As Object
        Dim objRSADAccts As Object
        Dim objRSLogADAccts As Object
        Dim objRSTemp As Object
        ' varDCList is filled by the DC-list helpers and indexed together with aDCAvailableList,
        ' one entry per domain controller.
        Dim varDCList() As String
        Dim aDCAvailableList() As Boolean
        Dim strBaseADsPath As String
        Dim strTarget As String
        Dim strUserCIName As String
        Dim strFQDN As String
        Dim strTargetDBQuery As String
        Dim varSID As Byte()
        Dim varGuid As Byte()
        Dim strUserSID As String
        Dim strCurrUserGUID As String
        Dim dtUserLastChangeTime As Date
        Dim cszErrorMessage As String

        objLogADOConn = Nothing
        objRSADAccts = Nothing
        objReportADOConn = Nothing
        objRSLogADAccts = Nothing
        cszErrorMessage = String.Empty
        objProcessingDlg.SetReportItemDescription("Retrieving Time Zone information from '" & Environ("COMPUTERNAME") & "'...")
        ' Removes earlier error rows for this report from the host, the local computer and the
        ' domain, so the error table reflects only the current run.
        DeleteTableRows("tblError", ARKADADOConn, "([Src]=" & Quotes(_hostName) & " or [Src] = " & Quotes(Environ("COMPUTERNAME")) & " or [Src] = " & Quotes(_domainName) & " ) and [ReportName] =" & Quotes(_reportName))
        ' On failure, varTimeZone carries the error number and message in its first two elements,
        ' and they are logged before the method gives up.
        If GetTimeZoneInformation(iTimeZoneBias, iDaylightBias, varTimeZone) = False Then
            SetErrorInfo(_errorSource, Environ("COMPUTERNAME"), Environ("COMPUTERNAME"), _reportName, "Time Zone information", varTimeZone(0), varTimeZone(1), "User", GetReportCategory(_reportName))
            If IsNothing(varTimeZone) = False Then
                varTimeZone = Nothing
            End If
            Exit Sub
        End If
        objProcessingDlg.SetReportItemDescription("Enumerating domain controllers in '" & _domainName & "'...")
        DeleteTableRows("tblError", ARKADADOConn, "([Src]=" & Quotes(_hostName) & " or [Src] = " & Quotes(Environ("COMPUTERNAME")) & " or [Src] = " & Quotes(_domainName) & " ) and [ReportName] =" & Quotes(_reportName))
        ' Clears the stored controller list for this domain so that
        ' GetAllDomainControllersInDomain rebuilds it from scratch.
        DeleteTableRows("tblDCList", ARKADADOConn, "[Domain Name] = " & Quotes(_domainName))
        GetAllDomainControllersInDomain(_domainName, ARKADADOConn, _reportName)
        objProcessingDlg.SetReportItemDescription("Contacting and validating domain controllers...")
        ' i receives how many controllers passed validation. Zero triggers the fallback below,
        ' which clears errors in both databases, drops the old NTDSSERVER rows, re-enumerates and
        ' validates the list again from the enumeration database.
        i = GetValidDCListFromDBForDomain(ARKADADOConn, _domainName, strUserName, _password, varDCList, varTimeZone)
        If i = 0 Then
            DeleteTableRows("tblError", ADEnumDBName, "[Src]=" & Quotes(_hostName) & " AND [ReportName] =" & Quotes(_reportName))
            DeleteTableRows("tblError", ARKADADOConn, "([Src]=" & Quotes(_hostName) & " or [Src] = " & Quotes(Environ("COMPUTERNAME")) & " or [Src] = " & Quotes(_domainName) & " ) and [ReportName] =" & Quotes(_reportName))
            DeleteTableRows("tblADEnum", ADEnumDBName, "[HostName] = " & Quotes(_hostName) & " AND [ClassName] = " & Quotes("NTDSSERVER"))
            If EnumerateDomainControllers() = False Then
                SetErrorInfo(_errorSource, _domainName, _domainName, _reportName, "Domain controllers", 0, "No domain controllers were found.", "User", GetReportCategory(_reportName))
                Exit Sub
            End If
            objProcessingDlg.SetReportItemDescription("Contacting and validating domain controllers...")
            i = GetValidDCListFromDB(ADEnumDBName, _hostName, _reportName, "NTDSSERVER", strUserName, _password, varDCList, varTimeZone)
            If i = 0 Then
                SetErrorInfo(_errorSource, _domainName, _domainName, _reportName, "Domain controllers", 0, "No domain controllers were found.", "User", GetReportCategory(_reportName))
                Exit Sub
            End If
        End If
        'Get the domain password policy details
        If GetDomainPasswordAge(_hostName, strUserName, _password, intACCTDaysToPwdExp, intACCTHoursToPwdExp, intACCTMinutesToPwdExp, intACCTSecondsToPwdExp, varTimeZone) = False Then
            ' A failed policy read is logged but does not stop the report. The four counts then
            ' stay zero, and each password is treated as not expiring.
            SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Domain password policy", varTimeZone(0), varTimeZone(1), "User", GetReportCategory(_reportName))
            If IsNothing(varTimeZone) = False Then
                varTimeZone = Nothing
            End If
        End If
        '######## TIME ########
        If intACCTDaysToPwdExp + intACCTHoursToPwdExp + intACCTMinutesToPwdExp + intACCTSecondsToPwdExp = 0 Then
            ' A zero total means the domain sets no maximum password age, so no expiration date is
            ' computed for any user.
            blnIsPasswdNotExpired = True
        Else
            blnIsPasswdNotExpired = False
        End If

        ' aDCAvailableList gets one flag per controller. True means the controller hit a critical
        ' bind error and is skipped for all later users, despite the name.
        ReDim aDCAvailableList(UBound(varDCList))

        For i = 0 To UBound(aDCAvailableList)
            aDCAvailableList(i) = False
        Next

        strBaseADsPath = cszLDAP & _hostName & "/"
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportCategory(_reportName) & "' report for '" & _domainName & "'")
        ' Cancel sets _stopRequested, which the user loop checks before each record.
        objProcessingDlg.EnableCancelButton(True)

        If OpenConnection(objReportADOConn, ARKADADOConn) = True Then
            ' The 1=2 filter returns no rows; the recordset is opened only so AddNew can append
            ' rows with the table's columns.
            If OpenRecordSet(objRSLogADAccts, "Select * from tblUserAdditionalAcctInfo where 1=2", objReportADOConn, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) = True Then
                If OpenConnection(objLogADOConn, ADEnumDBName) = True Then
                    ' Reads the enumerated objects of the configured class for the target host,
                    ' forward-only, one pass.
                    If OpenRecordSet(objRSADAccts, "Select * from tblADEnum where [HostName] = " & Quotes(_targetHostName) & " And [ClassName] = " & Quotes(_className), objLogADOConn, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly, DirectoryConstants.CursorLocation.adUseServer) = True Then
                        ' Ends on cancel, at the last record, or when every controller has been
                        ' marked unusable.
                        Do While Not _stopRequested And Not objRSADAccts.EOF And Not blnAbortEnum

                            ' Lets the dialog repaint and handle the cancel button only when input
                            ' is pending, avoiding a DoEvents call on every record.
                            If GetInputState() <> 0 Then
                                Application.DoEvents()
                            End If

                            ' Each user starts with all dates at the marker, so values never leak
                            ' from the previous user.
                            dtLastLogon_LastLogon = #1/1/1601#
                            dtlastLogon_LastLogoff = #1/1/1601#
                            dtUserLastChangeTime = #1/1/1601#
                            dtPwdExpirationDate = #1/1/1601#
                            dtLastLogon_LastBadPasswordAt = #1/1/1601#
                            strTarget = objRSADAccts("AdsPath").Value
                            ' For object kind 3 the distinguished name is used and passed through
                            ' GetValidDNSegment per controller; otherwise the path relative to the
                            ' base is used.
                            If _objectKind = 3 Then
                                strTargetDBQuery = objRSADAccts("distinguishedName").Value
                            Else
                                strTargetDBQuery = Replace(strTarget, strBaseADsPath, "")
                            End If
                            Err.Clear()
                            objProcessingDlg.SetReportItemDescription("Processing: " & objRSADAccts("Name").Value)
                            blnIsUserDataRead = False
                            ' Every controller is visited for every user because the logon-related
                            ' times are gathered across all of them.
                            For i = 0 To UBound(varDCList)
                                ' Both flags are reset for each DC. A row is written only when at
                                ' least one DC bound and supplied the user's identity.
                                blnIsPropertyNotAvailable = False
                                blnAbortEnum = False
                                ' Skips controllers already marked after a critical error.
                                If aDCAvailableList(i) = True Then
                                    GoTo NexttDC
                                End If
                                If _objectKind = 3 Then
                                    strTarget = "LDAP://" & varDCList(i) & "/" & GetValidDNSegment(strTargetDBQuery)
                                Else
                                    strTarget = "LDAP://" & varDCList(i) & "/" & strTargetDBQuery
                                End If

                                ' On success objRSTemp holds the bound directory object; on
                                ' failure varTimeZone holds the error number and text.
                                If ADsOpenObject(strTarget, strUserName, _password, objRSTemp, varTimeZone) = True Then
                                    ' Name, GUID, SID, canonical name, password last set and
                                    ' account control are read only from the first DC that binds.
                                    If blnIsUserDataRead = False Then
                                        ' Loads all five attributes into the property cache in one
                                        ' request, so the Get calls below read from the cache.
                                        objRSTemp.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "useraccountcontrol"}, 0) 'To further improve performance
                                        Err.Clear()
                                        strUserCIName = String.Empty
                                        strUserCIName = Trim(objRSTemp.Get("cn"))
                                        ' Falls back to the object's name when cn is empty or
                                        ' could not be read.
                                        If ISEmpty(strUserCIName) = True Then
                                            Err.Clear()
                                            strUserCIName = objRSTemp.name
                                        End If
                                        Err.Clear()
                                        strCurrUserGUID = String.Empty
                                        varGuid = objRSTemp.Get("objectGUID")
                                        ' The binary GUID is converted to text only when the read
                                        ' succeeded; otherwise strCurrUserGUID stays empty.
                                        If Err.Number = 0 Then
                                            GetStringGUID(varGuid, strCurrUserGUID)
                                            If IsNothing(varGuid) = False Then
                                                varGuid = Nothing
                                            End If
                                        End If
                                        Err.Clear()
                                        strUserSID = String.Empty
                                        varSID = objRSTemp.Get("objectSID")
                                        If Err.Number = 0 Then
                                            GetStringSID(varSID, strUserSID)
                                            If IsNothing(varSID) = False Then
                                                varSID = Nothing
                                            End If
                                        End If
                                        Err.Clear()
                                        strFQDN = String.Empty
                                        strFQDN = objRSTemp.Get("canonicalName")
                                        ' If canonicalName is missing, the distinguished name from
                                        ' the enumeration record is reported instead.
                                        If Err.Number <> 0 Then
                                            strFQDN = objRSADAccts("distinguishedName").Value
                                        End If
                                        Err.Clear()
                                        ' If reading PasswordLastChanged fails,
                                        ' dtUserLastChangeTime keeps the 1601 marker, and both
                                        ' password dates are then left out of the row.
                                        dtUserLastChangeTime = objRSTemp.PasswordLastChanged
                                        Err.Clear()
                                        blnIsAccntExpProperty = False
                                        intUAC = objRSTemp.Get("useraccountcontrol")
                                        If Err.Number = 0 Then
                                            'ADS_UF_DONT_EXPIRE_PASSWD
                                            If (intUAC And &H10000) = &H10000 Then
                                                blnIsAccntExpProperty = True
                                            End If
                                        End If
                                        'Set the password expiration date
                                        If blnIsAccntExpProperty = False Then
                                            ' An expiry date needs a known last-change time, a
                                            ' non-zero policy age and no never-expires flag.
                                            ' Example: set 3/1 10:00 with an age of 42 days, 0
                                            ' hours, 0 minutes, 0 seconds gives 4/12 10:00.
                                            If dtUserLastChangeTime <> #1/1/1601# Then
                                                If blnIsPasswdNotExpired = False Then
                                                    dtPwdExpirationDate = dtUserLastChangeTime
                                                    dtPwdExpirationDate = DateAdd(DateInterval.Day, intACCTDaysToPwdExp, dtPwdExpirationDate)
                                                    dtPwdExpirationDate = DateAdd(DateInterval.Hour, intACCTHoursToPwdExp, dtPwdExpirationDate)
                                                    dtPwdExpirationDate = DateAdd(DateInterval.Minute, intACCTMinutesToPwdExp, dtPwdExpirationDate)
                                                    dtPwdExpirationDate = DateAdd(DateInterval.Second, intACCTSecondsToPwdExp, dtPwdExpirationDate)
                                                End If
                                            End If
                                        End If
                                        ' Marks the identity fields as filled. Later controllers
                                        ' only add to the three time values, and a row is written
                                        ' only if this was reached.
                                        blnIsUserDataRead = True
                                    End If
                                    'Lastlogon value
                                    Err.Clear()
                                    ' Times are adjusted with the bias values read at the start,
                                    ' and only a later value than the one held replaces it. The
                                    ' result is the most recent time across all controllers.
                                    If GetDateTimeValueOfProperty(objRSTemp, "lastlogon", iTimeZoneBias, iDaylightBias, dtTmpDate, varTimeZone) = True Then
                                        If dtTmpDate <> #1/1/1601# Then
                                            If dtTmpDate > dtLastLogon_LastLogon Then
                                                dtLastLogon_LastLogon = dtTmpDate
                                            End If
                                        End If
                                    Else
                                        ' Uses the program's own message for the error number when
                                        ' one exists and appends the message from the failing
                                        ' call.
                                        If GetUserDefinedMessageForErrorNumber(varTimeZone(0), cszErrorMessage) = True Then
                                            cszErrorMessage = cszErrorMessage & " or " & varTimeZone(1)
                                        Else
                                            cszErrorMessage = varTimeZone(1)
                                        End If
                                        SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Last Logon attribute for " & strFQDN, varTimeZone(0), cszErrorMessage, "User", GetReportCategory(_reportName))
                                        cszErrorMessage = String.Empty
                                    End If
                                    ' Reset after each read so the next call does not start from
                                    ' the previous error details.
                                    If varTimeZone IsNot Nothing Then
                                        varTimeZone = Nothing
                                    End If
                                    'LastLogoff Value
                                    If GetDateTimeValueOfProperty(objRSTemp, "lastlogoff", iTimeZoneBias, iDaylightBias, dtTmpDate, varTimeZone) = True Then
                                        If dtTmpDate <> #1/1/1601# Then
                                            If dtTmpDate > dtlastLogon_LastLogoff Then
                                                dtlastLogon_LastLogoff = dtTmpDate
                                            End If
                                        End If
                                    End If
                                    If varTimeZone IsNot Nothing Then
                                        varTimeZone = Nothing
                                    End If
                                    'LastBadpasswordAttempt Value
                                    If GetDateTimeValueOfProperty(objRSTemp, "badPasswordTime", iTimeZoneBias, iDaylightBias, dtTmpDate, varTimeZone) = True Then
                                        If dtTmpDate <> #1/1/1601# Then
                                            If dtTmpDate > dtLastLogon_LastBadPasswordAt Then
                                                dtLastLogon_LastBadPasswordAt = dtTmpDate
                                            End If
                                        End If
                                    End If
                                    If varTimeZone IsNot Nothing Then
                                        varTimeZone = Nothing
                                    End If

                                Else
                                    ' The bind failure is logged against the specific controller
                                    ' and target path.
                                    blnIsPropertyNotAvailable = True
                                    SetErrorInfo(_errorSource, _hostName, varDCList(i), _reportName, "Bind to: " & strTarget, varTimeZone(0), varTimeZone(1), "User", GetReportCategory(_reportName))
                                    ' A critical error marks this controller for skipping. If no
                                    ' controller is left, blnAbortEnum stops both this loop and
                                    ' the user loop, after the current user's row is handled.
                                    If IsCriticalErrorCode(varTimeZone(0)) = True Then
                                        aDCAvailableList(i) = True
                                        If IsAnyDCAvailable(aDCAvailableList) = False Then
                                            blnAbortEnum = True
                                            Exit For
                                        End If
                                    End If
                                    If IsNothing(varTimeZone) = False Then
                                        varTimeZone = Nothing
                                    End If
                                End If
NexttDC:
                            Next

                            ' Users that no controller could bind for get no row.
                            If blnIsUserDataRead = True Then

                                Err.Clear()
                                objRSLogADAccts.AddNew()

                                objRSLogADAccts("DomainName") = _domainName
                                objRSLogADAccts("HostName") = _hostName
                                objRSLogADAccts("TargetHostName") = _targetHostName

                                objRSLogADAccts("Object Name") = strUserCIName
                                objRSLogADAccts("Object GUID") = strCurrUserGUID
                                objRSLogADAccts("Object SID") = strUserSID
                                objRSLogADAccts("Fully qualified domain name of object") = strFQDN

                                ' Fields whose value is still the 1601 marker are left unassigned
                                ' in the new row.
                                If Not dtLastLogon_LastLogon = #1/1/1601# Then objRSLogADAccts("Last Logon") = dtLastLogon_LastLogon
                                If Not dtlastLogon_LastLogoff = #1/1/1601# Then objRSLogADAccts("Last Logoff") = dtlastLogon_LastLogoff
                                If Not Year(dtUserLastChangeTime) = "1601" Then objRSLogADAccts("Password last set date") = dtUserLastChangeTime
                                If Not Year(dtPwdExpirationDate) = "1601" Then objRSLogADAccts("Password expiration date") = dtPwdExpirationDate
                                If Not Year(dtLastLogon_LastBadPasswordAt) = "1601" Then objRSLogADAccts("Last Bad Logon") = dtLastLogon_LastBadPasswordAt
                                objRSLogADAccts.Update()
                                ' If the update fails, the error is logged and CancelUpdate
                                ' discards the pending new row so the next AddNew starts clean.
                                If Err.Number <> 0 Then
                                    WriteToLog(Err.Number, Err.Description, "User", GetReportCategory(_reportName))
                                    objRSLogADAccts.CancelUpdate()
                                End If
                                Err.Clear()
                            End If
NextUser:
                            objRSADAccts.MoveNext()
                        Loop
                        ' Objects are closed innermost first, matching the nesting in which they
                        ' were opened.
                        CloseRecordset(objRSADAccts, True)
                    End If
                    CloseConnection(objLogADOConn)
                End If
                CloseRecordset(objRSLogADAccts, True)
            End If
            CloseConnection(objReportADOConn)
        End If
        If IsNothing(varTimeZone) = False Then
            varTimeZone = Nothing
        End If
        ' Closes any connection or recordset whose state still reports it open before the
        ' references are released.
        If objLogADOConn.state Then objLogADOConn.Close()
        If objRSADAccts.state Then objRSADAccts.Close()
        If objReportADOConn.state Then objReportADOConn.Close()
        If objRSLogADAccts.state Then objRSLogADAccts.Close()
        If IsNothing(varGuid) = False Then varGuid = Nothing
        If IsNothing(varSID) = False Then varSID = Nothing
        If IsNothing(varDCList) = False Then varDCList = Nothing
        objRSTemp = Nothing
        objADOCmd = Nothing
        objLogADOConn = Nothing
        objRSADAccts = Nothing
        objReportADOConn = Nothing
        objRSLogADAccts = Nothing
        Exit Sub
errh:
        ' Shows the current error description and continues with the next statement.
        MsgBox(Err.Description, vbOKOnly, "GetUserAdditonalAcctProp - Error")
        Resume Next
    End Sub


End Class
End Namespace
