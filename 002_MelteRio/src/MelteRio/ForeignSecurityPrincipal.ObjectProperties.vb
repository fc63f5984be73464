' Reads a source table that lists directory objects for one host and class, binds to each object
' by its ADsPath, reads its name, identity, timestamps and update sequence numbers, and appends
' one row per object to a target table. The local time zone bias is read once before the loop and
' applied to every timestamp. Errors are handled inline: On Error Resume Next is active and
' Err.Clear comes before each step, so a failed attribute read leaves a default or sentinel value
' and the row is still written. A failed bind is reported, and it stops the loop only for critical
' error codes. All recordsets and connections are closed at the end, whatever branch ran.
Option Strict Off
Option Explicit On

Namespace MelteRio
Partial Public Class ForeignSecurityPrincipal

    ''' <summary>
    ''' None of the three ByRef strings is assigned here. The method uses the class fields for host,
    ''' class, domain, table, password and report name, and it uses the shared processing dialog.
    ''' </summary>
    Private Sub ExportDirectoryObjects(ByRef sSourceConnection As String, ByRef sTargetConnection As String, ByRef sUserName As String)
        ' Every failing statement falls through to the next line. Failures are only seen where
        ' Err.Number is checked after a call or a helper returns False.
        On Error Resume Next

        Dim bytObjectGUID() As Byte
        Dim bytObjectSID() As Byte
        Dim nDoubleObjCurrentUSN As Double
        Dim nDoubleObjOriginalUSN As Double
        Dim dtObjWhenCreated As Date
        Dim dtObjWhenChanged As Date
        Dim objCurrentUSN As Object
        Dim objOriginalUSN As Object
        Dim nDaylightBias As Integer
        Dim nHighPart As Integer
        Dim nLowPart As Integer
        Dim nBias As Integer
        Dim objTemp As Object = Nothing
        Dim objConnection As Object
        Dim objCurrent As Object
        Dim objRecordset As Object = Nothing
        Dim objTarget As Object
        Dim sADsPath As String
        Dim sFQDN As String
        Dim sObjectGUID As String
        Dim sObjectClass As String
        Dim sObjectName As String
        Dim sNTFullName As String
        Dim sNTAccountName As String
        Dim sQuery As String
        Dim sNTDomName As String
        Dim sNTObjName As String
        Dim objErrorInfo As Object = Nothing

        objConnection = Nothing
        objTarget = Nothing

        objProcessingDlg.SetReportItemDescription("Retrieving Time Zone information from '" & Environ("COMPUTERNAME") & "'...")

        ' If the time zone lookup fails, the failure is reported and collection continues with
        ' whatever bias values the helper left.
        If Not ActiveDirectory.AdHelper.GetTimeZoneInformation(nBias, nDaylightBias, objErrorInfo) Then
            Call ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, Environ("COMPUTERNAME"), Environ("COMPUTERNAME"), _reportName, "Time Zone information", CInt(objErrorInfo(0)), CStr(objErrorInfo(1)), "ForeignSecurityPrincipal", GetReportTitle(_reportName))
            If Not IsNothing(objErrorInfo) Then
                objErrorInfo = Nothing
            End If
        End If

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        If ActiveDirectory.AdHelper.OpenConnection(objConnection, sTargetConnection) Then
            ' The WHERE 1=2 filter matches no rows. The target recordset is opened empty and
            ' updatable only so that AddNew can append to the table.
            sQuery = "SELECT * FROM " & _tableName & " WHERE 1=2"
            If ActiveDirectory.AdHelper.OpenRecordSet(objTarget, sQuery, objConnection, ActiveDirectory.AdsConstants.CursorType.adOpenForwardOnly, ActiveDirectory.AdsConstants.LockType.adLockOptimistic, ActiveDirectory.AdsConstants.CursorLocation.adUseServer) Then
                If ActiveDirectory.AdHelper.OpenConnection(objTemp, sSourceConnection) Then
                    ' Only enumeration rows whose HostName and ClassName match this instance are
                    ' read. The helper quotes both values for the SQL text.
                    If ActiveDirectory.AdHelper.OpenRecordSet(objRecordset, "SELECT * FROM [tblADEnum] WHERE [HostName] = " & ActiveDirectory.AdHelper.Quotes(_hostName) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), objTemp, ActiveDirectory.AdsConstants.CursorType.adOpenForwardOnly, ActiveDirectory.AdsConstants.LockType.adLockReadOnly, ActiveDirectory.AdsConstants.CursorLocation.adUseServer) Then
                        ' The loop ends on the cancel flag or at end of file. When input is
                        ' pending, DoEvents pumps messages so that the enabled cancel button can
                        ' set the flag during the scan.
                        While Not _cancelRequested And Not objRecordset.EOF
                            If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then
                                System.Windows.Forms.Application.DoEvents()
                            End If

                            sADsPath = objRecordset("adspath").Value

                            Err.Clear()
                            ' Binding uses the given user name and the stored password. On
                            ' failure, objErrorInfo carries an error code at index 0 and a message
                            ' at index 1.
                            If ActiveDirectory.AdHelper.ADsOpenObject(sADsPath, sUserName, _password, objCurrent, objErrorInfo) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & objRecordset("Name").Value)

                                Err.Clear()
                                ' One call loads all listed attributes into the object's property
                                ' cache, so the Get calls below read cached values.
                                objCurrent.GetInfoEx(New Object() {"cn", "canonicalName", "ObjectGUID", "ObjectSID", "Class", "whenCreated", "whenChanged", "uSNCreated", "uSNChanged", "msds-PrincipalName"}, 0)

                                Err.Clear()
                                sObjectName = String.Empty
                                ' If cn is blank or cannot be read, the object's name property is
                                ' used instead.
                                sObjectName = Trim(objCurrent.Get("cn"))
                                If ActiveDirectory.AdHelper.ISEmpty(sObjectName) Then
                                    Err.Clear()
                                    sObjectName = objCurrent.name
                                End If

                                Err.Clear()
                                sObjectGUID = String.Empty
                                bytObjectGUID = objCurrent.Get("objectGUID")
                                ' The GUID string is built only when the Get raised no error.
                                ' Otherwise sObjectGUID stays empty.
                                If (Err.Number = 0) Then
                                    Call ActiveDirectory.AdHelper.GetStringGUID(bytObjectGUID, sObjectGUID)
                                    If (IsNothing(bytObjectGUID) = False) Then
                                        Erase bytObjectGUID
                                    End If
                                End If

                                Err.Clear()
                                sNTDomName = String.Empty
                                sNTObjName = String.Empty
                                sNTFullName = String.Empty

                                bytObjectSID = objCurrent.Get("objectSID")
                                ' When the SID resolves, only the domain part goes into the
                                ' Readable Name column. When it does not resolve,
                                ' msds-PrincipalName is used.
                                If ActiveDirectory.AdHelper.ConvertSIDToAccountName(bytObjectSID, sNTDomName, sNTObjName) Then
                                    sNTFullName = sNTDomName
                                    sNTAccountName = sNTObjName
                                Else
                                    sNTFullName = Trim(objCurrent.Get("msds-PrincipalName"))
                                End If

                                Err.Clear()
                                sFQDN = String.Empty
                                ' The distinguished name from the source row is preferred. The
                                ' canonical name from the object is read only if reading that
                                ' field raised an error.
                                sFQDN = objRecordset("distinguishedName").Value
                                If (Err.Number <> 0) Then
                                    sFQDN = objCurrent.Get("canonicalName")
                                End If

                                Err.Clear()
                                sObjectClass = String.Empty
                                sObjectClass = objCurrent.Class

                                Err.Clear()
                                ' The date 1/1/1601 acts as a sentinel. If the Get fails, the
                                ' value stays at the sentinel, no bias is applied, and the Created
                                ' column is left unset. Both biases are in minutes and added in
                                ' turn: for example, a bias of 300 and a daylight bias of -60 move
                                ' 10:00 to 14:00.
                                dtObjWhenCreated = #1/1/1601#
                                dtObjWhenCreated = objCurrent.Get("whenCreated")
                                If DateTime.Compare(dtObjWhenCreated, #1/1/1601#) <> 0 Then
                                    dtObjWhenCreated = DateAdd(DateInterval.Minute, nBias, dtObjWhenCreated)
                                    dtObjWhenCreated = DateAdd(DateInterval.Minute, nDaylightBias, dtObjWhenCreated)
                                End If

                                Err.Clear()
                                ' Same sentinel and bias rules as whenCreated, and they decide
                                ' whether the Modified column is set.
                                dtObjWhenChanged = #1/1/1601#
                                dtObjWhenChanged = objCurrent.Get("whenChanged")
                                If DateTime.Compare(dtObjWhenChanged, #1/1/1601#) <> 0 Then
                                    dtObjWhenChanged = DateAdd(DateInterval.Minute, nBias, dtObjWhenChanged)
                                    dtObjWhenChanged = DateAdd(DateInterval.Minute, nDaylightBias, dtObjWhenChanged)
                                End If

                                Err.Clear()
                                ' The value -1 marks "not read", and then the Original USN column
                                ' is left unset. LowPart is a signed 32-bit value, so a negative
                                ' low part has already taken 2^32 away from the total. Adding one
                                ' to the high part restores it: high 0 and low -1 gives
                                ' 1*4294967296 - 1 = 4294967295. High 2 and low 5 give 8589934597.
                                nDoubleObjOriginalUSN = -1
                                objOriginalUSN = objCurrent.Get("uSNCreated")
                                If (Err.Number = 0) Then
                                    nHighPart = objOriginalUSN.HighPart
                                    nLowPart = objOriginalUSN.LowPart
                                    If (nLowPart < 0) Then
                                        nHighPart = nHighPart + 1
                                    End If
                                    nDoubleObjOriginalUSN = Math.Abs(nHighPart * 4294967296.0 + nLowPart)
                                End If
                                objOriginalUSN = Nothing

                                Err.Clear()
                                ' Same two-part conversion and -1 sentinel as uSNCreated, here for
                                ' the Current USN column.
                                nDoubleObjCurrentUSN = -1
                                objCurrentUSN = objCurrent.Get("uSNChanged")
                                If (Err.Number = 0) Then
                                    nHighPart = objCurrentUSN.HighPart
                                    nLowPart = objCurrentUSN.LowPart
                                    If (nLowPart < 0) Then
                                        nHighPart = nHighPart + 1
                                    End If
                                    nDoubleObjCurrentUSN = Math.Abs(nHighPart * 4294967296.0 + nLowPart)
                                End If
                                objCurrentUSN = Nothing

                                Err.Clear()
                                ' Err is cleared here, so the check after Update sees only errors
                                ' from AddNew, the field assignments or Update itself. On such an
                                ' error, the error is logged and the pending row is cancelled so
                                ' that it is not left half-filled.
                                objTarget.AddNew()
                                objTarget("DomainName") = _domainName
                                objTarget("HostName") = _hostName
                                objTarget("Object Name") = sObjectName
                                objTarget("Readable Name") = sNTFullName
                                objTarget("Object GUID") = sObjectGUID
                                objTarget("Fully qualified domain name of object") = sFQDN
                                objTarget("Object class") = sObjectClass
                                ' Dates and USNs still at their sentinels are skipped, so those
                                ' columns keep whatever the table gives a new row.
                                If DateTime.Compare(dtObjWhenCreated, #1/1/1601#) <> 0 Then objTarget("Created") = dtObjWhenCreated
                                If DateTime.Compare(dtObjWhenChanged, #1/1/1601#) <> 0 Then objTarget("Modified") = dtObjWhenChanged
                                If nDoubleObjOriginalUSN <> -1 Then objTarget("Original USN") = nDoubleObjOriginalUSN
                                If nDoubleObjCurrentUSN <> -1 Then objTarget("Current USN") = nDoubleObjCurrentUSN
                                Call objTarget.Update()

                                If (Err.Number <> 0) Then
                                    Call ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "ForeignSecurityPrincipal", GetReportTitle(_reportName))
                                    Call objTarget.CancelUpdate()
                                End If

                            Else
                                ' A bind failure is reported with the ADsPath. A critical error
                                ' code ends the whole scan, while any other code clears the error
                                ' info and moves to the next row.
                                Call ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & sADsPath, CInt(objErrorInfo(0)), CStr(objErrorInfo(1)), "ForeignSecurityPrincipal", GetReportTitle(_reportName))

                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(CInt(objErrorInfo(0))) Then
                                    Exit While
                                Else
                                    If Not IsNothing(objErrorInfo) Then
                                        objErrorInfo = Nothing
                                    End If
                                End If
                            End If

                            ' MoveNext runs after both successful and failed binds, so one bad
                            ' object does not repeat.
                            Call objRecordset.MoveNext()
                        End While
                    End If
                End If
            End If
        End If

        ' Each recordset is closed before the connection it was opened on. These calls run even
        ' when an earlier open failed and left the variable as Nothing.
        Call ActiveDirectory.AdHelper.CloseRecordset(objRecordset, True)
        Call ActiveDirectory.AdHelper.CloseRecordset(objTarget, True)
        Call ActiveDirectory.AdHelper.CloseConnection(objTemp)
        Call ActiveDirectory.AdHelper.CloseConnection(objConnection)

        If Not IsNothing(objErrorInfo) Then
            objErrorInfo = Nothing
        End If

        objCurrent = Nothing
        objCurrentUSN = Nothing
        objOriginalUSN = Nothing
    End Sub
End Class
End Namespace
