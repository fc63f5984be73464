' Collects the report rows for password settings objects and formats durations for them.
' CollectLinks reads the directory rows recorded for the current host and class and binds to each
' object. It reads the object's name, canonical name, precedence and the list of objects it
' applies to, and binds to each of those linked objects. It then writes one report row per linked
' object, or a single row with blank link fields when the list can't be read.
' LoadPasswordSettingsInfo hands the same job to an external COM component, passing it the
' processing dialog's window handles. StopProcessing sets the shared _stopRequested flag, and
' CollectLinks checks it before each row.
Namespace MelteRio
Partial Public Class PasswordSettingsObject

    Private Sub CollectLinks(ByRef enumConnectionString As String, ByRef reportConnectionString As String, ByRef userName As String)
        ' With Resume Next, every failing statement is skipped silently. Each read below is
        ' preceded by Err.Clear so that the later Err.Number tests see only the failure of that
        ' one read.
        On Error Resume Next

        Dim index As Integer
        Dim precedence As Integer

        Dim enumConnection As Object = Nothing
        Dim reportConnection As Object
        Dim enumRecordset As Object = Nothing
        Dim reportRecordset As Object
        Dim psoObject As Object
        Dim linkedObject As Object
        Dim appliesTo As Object
        Dim adsPath As String
        Dim objectFqdn As String
        Dim linkedObjectName As String
        Dim linkedPath As String
        Dim linkedObjectFqdn As String
        Dim linkedObjectType As String
        Dim objectName As String
        Dim sql As String
        Dim ldapPrefix As String

        Dim errorInfo As Object = Nothing

        reportConnection = Nothing
        reportRecordset = Nothing

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        ' The nesting means nothing is written unless both connections and both recordsets open.
        ' The close calls after the nest run in every case, including when the loop is left
        ' through Exit Do.
        If ActiveDirectory.AdHelper.OpenConnection(reportConnection, reportConnectionString) Then
            ' The condition 1=2 matches no rows, so this opens an empty recordset with the table's
            ' columns. It exists only so that AddNew and Update can append rows.
            sql = "SELECT * FROM " & _tableName & " WHERE 1=2"
            If ActiveDirectory.AdHelper.OpenRecordSet(reportRecordset, sql, reportConnection, ActiveDirectory.AdsConstants.CursorType.adOpenForwardOnly, ActiveDirectory.AdsConstants.LockType.adLockOptimistic, ActiveDirectory.AdsConstants.CursorLocation.adUseServer) Then
                If ActiveDirectory.AdHelper.OpenConnection(enumConnection, enumConnectionString) Then
                    If ActiveDirectory.AdHelper.OpenRecordSet(enumRecordset, "SELECT * FROM [tblADEnum] WHERE [HostName] = " & ActiveDirectory.AdHelper.Quotes(_hostName) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), enumConnection, ActiveDirectory.AdsConstants.CursorType.adOpenForwardOnly, ActiveDirectory.AdsConstants.LockType.adLockReadOnly, ActiveDirectory.AdsConstants.CursorLocation.adUseServer) Then
                        Do While (Not _stopRequested) And (Not enumRecordset.EOF())
                            ' Pumping messages here keeps the dialog responsive, so its cancel
                            ' event can set _stopRequested, which the loop tests before the next
                            ' row.
                            If ActiveDirectory.AdsConstants.GetInputState() Then System.Windows.Forms.Application.DoEvents()
                            adsPath = enumRecordset("adspath").Value
                            Call Err.Clear()
                            If ActiveDirectory.AdHelper.ADsOpenObject(adsPath, userName, _password, psoObject, errorInfo) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & enumRecordset("Name").Value)

                                Call Err.Clear()
                                Call psoObject.GetInfoEx(New Object() {"cn", "canonicalName", "msDS-PasswordSettingsPrecedence", "msds-PSOAppliesTo"}, 0)

                                Call Err.Clear()
                                objectName = String.Empty

                                ' objectName is emptied first so that a failed Get leaves it blank
                                ' rather than holding the previous object's name. If the trimmed
                                ' cn is still empty, the object's name property is used instead.
                                objectName = Trim(psoObject.Get("cn"))
                                If ActiveDirectory.AdHelper.ISEmpty(objectName) Then
                                    Call Err.Clear()
                                    objectName = psoObject.name
                                End If

                                Call Err.Clear()
                                objectFqdn = String.Empty

                                objectFqdn = psoObject.Get("canonicalName")
                                ' If canonicalName can't be read, the distinguishedName column of
                                ' the enumeration row is used instead.
                                If Err.Number Then objectFqdn = enumRecordset("distinguishedName").Value

                                Call Err.Clear()
                                ' Reset to 0 so that a missing precedence attribute is reported as
                                ' 0, not as the value carried over from the previous object.
                                precedence = 0
                                precedence = psoObject.Get("msDS-PasswordSettingsPrecedence")

                                Call Err.Clear()
                                ' appliesTo is cleared before GetEx, so a failed read can't reuse
                                ' the previous object's list. A nonzero Err.Number after GetEx
                                ' sends the object to the single-row branch.
                                If IsNothing(appliesTo) = False Then appliesTo = Nothing
                                appliesTo = psoObject.GetEx("msds-PSOAppliesTo")

                                If Err.Number = 0 Then

                                    For index = 0 To UBound(appliesTo, 1)
                                        Call Err.Clear()
                                        linkedObjectName = String.Empty
                                        linkedPath = String.Empty

                                        ldapPrefix = "LDAP://" & _targetHostName & "/"

                                        linkedPath = ldapPrefix & appliesTo(index)
                                        If ActiveDirectory.AdHelper.ADsOpenObject(linkedPath, userName, _password, linkedObject, errorInfo) Then

                                            Call linkedObject.GetInfoEx(New Object() {"Name", "canonicalName"}, 0)

                                            Call Err.Clear()
                                            linkedObjectName = String.Empty
                                            linkedObjectName = Trim(linkedObject.Get("Name"))
                                            If ActiveDirectory.AdHelper.ISEmpty(linkedObjectName) Then
                                                Call Err.Clear()
                                                linkedObjectName = linkedObject.name
                                            End If

                                            Call Err.Clear()
                                            linkedObjectType = String.Empty
                                            linkedObjectType = linkedObject.Class

                                            Call Err.Clear()
                                            linkedObjectFqdn = String.Empty
                                            linkedObjectFqdn = linkedObject.Get("canonicalName")
                                            ' The fallback reads distinguishedName from the linked
                                            ' object itself, unlike the enumeration-row fallback
                                            ' used for the settings object.
                                            If Err.Number Then linkedObjectFqdn = linkedObject.Get("distinguishedName")

                                            ' Clearing here means earlier read failures, which
                                            ' left fields blank, don't count. Only an error from
                                            ' the field assignments or Update triggers the log and
                                            ' CancelUpdate below.
                                            Call Err.Clear()
                                            reportRecordset.AddNew()
                                            reportRecordset("DomainName") = _domainName
                                            reportRecordset("HostName") = _hostName
                                            reportRecordset("Object Name") = objectName
                                            reportRecordset("Fully qualified domain name of object") = objectFqdn

                                            reportRecordset("Precedence") = precedence

                                            reportRecordset("Linked Object") = linkedObjectName
                                            reportRecordset("Linked Object Type") = linkedObjectType
                                            reportRecordset("Linked Object FQDN") = linkedObjectFqdn

                                            reportRecordset.Update()

                                            If Err.Number Then
                                                Call ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "PasswordSettingsObject", GetReportTitle(_reportName))
                                                ' CancelUpdate discards the pending new row so that
                                                ' a half-filled record is not left in edit mode when
                                                ' the next AddNew runs.
                                                reportRecordset.CancelUpdate()
                                            End If

                                        Else

                                            ' A failed bind of a linked object is recorded through
                                            ' SetErrorInfo, using the first two elements of
                                            ' errorInfo returned by ADsOpenObject.
                                            Call ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & linkedPath, errorInfo(0), errorInfo(1), "PasswordSettingsObject", GetReportTitle(_reportName))

                                            If ActiveDirectory.AdHelper.IsCriticalErrorCode(errorInfo(0)) Then
                                                ' Exit Do leaves both the For and the outer Do loop,
                                                ' so a critical code stops the whole collection.
                                                ' Rows already updated stay in the report.
                                                Exit Do
                                            Else
                                                ' For a non-critical error, errorInfo is released
                                                ' and processing continues with the next linked
                                                ' object.
                                                If IsNothing(errorInfo) = False Then errorInfo = Nothing
                                            End If
                                        End If
                                    Next index
                                Else
                                    ' This branch runs when the applies-to list can't be read. The
                                    ' object still gets one row, with its link columns left empty.
                                    linkedObjectName = String.Empty
                                    linkedObjectType = String.Empty
                                    linkedObjectFqdn = String.Empty

                                    Call Err.Clear()
                                    reportRecordset.AddNew()
                                    reportRecordset("DomainName") = _domainName
                                    reportRecordset("HostName") = _hostName
                                    reportRecordset("Object Name") = objectName
                                    reportRecordset("Fully qualified domain name of object") = objectFqdn

                                    reportRecordset("Precedence") = CStr(precedence)

                                    reportRecordset("Linked Object") = linkedObjectName
                                    reportRecordset("Linked Object Type") = linkedObjectType
                                    reportRecordset("Linked Object FQDN") = linkedObjectFqdn

                                    reportRecordset.Update()

                                    If Err.Number Then
                                        Call ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "PasswordSettingsObject", GetReportTitle(_reportName))
                                        reportRecordset.CancelUpdate()
                                    End If
                                End If

                            Else

                                ' This handles a failed bind of the settings object itself. It
                                ' follows the same critical-versus-continue rule as a failed
                                ' linked-object bind.
                                Call ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & adsPath, errorInfo(0), errorInfo(1), "PasswordSettingsObject", GetReportTitle(_reportName))

                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(errorInfo(0)) Then
                                    Exit Do
                                Else
                                    If IsNothing(errorInfo) = False Then errorInfo = Nothing
                                End If
                            End If

                            ' MoveNext runs after both successful and failed binds, so one bad
                            ' object doesn't stall the loop.
                            enumRecordset.MoveNext()
                        Loop
                    End If
                End If
            End If
        End If

        ActiveDirectory.AdHelper.CloseRecordset(enumRecordset, True)
        ActiveDirectory.AdHelper.CloseRecordset(reportRecordset, True)

        ActiveDirectory.AdHelper.CloseConnection(enumConnection)
        ActiveDirectory.AdHelper.CloseConnection(reportConnection)

        ' errorInfo is released here as well, since a critical Exit Do skips the release inside
        ' the loop.
        If IsNothing(errorInfo) = False Then errorInfo = Nothing

        psoObject = Nothing
        linkedObject = Nothing
    End Sub

    ''' <summary>
    ''' The two connection-string parameters aren't used here. Instead, the COM object receives the
    ''' host, domain, credentials, report name, class and report database name, plus the dialog's
    ''' window handles.
    ''' </summary>
    Private Sub LoadPasswordSettingsInfo(ByVal enumConnectionString As String, ByVal reportConnectionString As String)
        On Error GoTo ErrorHandler

        Dim cancelButtonHwnd As Integer
        Dim cancelDialogHwnd As Integer
        Dim reportNameHwnd As Integer
        Dim reportItemHwnd As Integer

        ' The handles let the external component update the report name and item indicators and
        ' watch the cancel button of the same processing dialog.
        cancelDialogHwnd = objProcessingDlg.GetCancelDialogHWND()
        cancelButtonHwnd = objProcessingDlg.GetCancelButtonHWND()
        reportNameHwnd = objProcessingDlg.GetReportNameIndicatorHWND()
        reportItemHwnd = objProcessingDlg.GetReportItemIndicatorHWND()

        ' The component is created by ProgID at runtime. If creation or the call fails, the
        ' handler logs the error and control resumes at ClearAndExit, which releases the object.
        Dim objADInfo As Object = CreateObject("EVRENO60Support.ADInfo")
        objADInfo.ErrorLogFileName = _errorLogFile

        Call objADInfo.GetADPasswordSettingsObjectInfo(_hostName, _domainName, _connectAsUser, _password, _reportName, _className, _reportDbName, cancelDialogHwnd, reportNameHwnd, reportItemHwnd, cancelButtonHwnd)

ClearAndExit:

        objADInfo = Nothing

        Exit Sub

ErrorHandler:

        Call ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "PasswordSettingsObject", "GetPSODeletedObjects")
        Resume ClearAndExit

    End Sub

    ''' <summary>
    ''' Returns True and fills result only on success. On an error or the excluded day count, result
    ''' stays empty and the return is False.
    ''' </summary>
    Private Function FormatDuration(ByVal interval As Double, ByRef result As String) As Boolean
        On Error GoTo ErrorHandler

        Dim remainingSeconds As Double
        Dim days As Double
        Dim hours As Double
        Dim minutes As Double
        Dim seconds As Double

        FormatDuration = False
        result = String.Empty

        ' The interval is scaled by 1e-7 and made positive, and is then treated as seconds. For
        ' example, -36,610,000,000 gives 3661 seconds, which formats as 0 Day(s), 1 Hour(s), 1
        ' Minute(s), 1 Second(s).
        remainingSeconds = Math.Abs(interval * 0.0000001)
        days = Int(remainingSeconds / 86400)
        ' A whole-day count of exactly 10675199 is not formatted. The function returns False with
        ' an empty result.
        If days <> 10675199 Then
            remainingSeconds = Math.Abs(remainingSeconds - (86400 * days))
            hours = Int(remainingSeconds / 3600)
            remainingSeconds = Math.Abs(remainingSeconds - (3600 * hours))
            minutes = Int(remainingSeconds / 60)
            remainingSeconds = Math.Abs(remainingSeconds - (60 * minutes))
            ' Int truncates, so fractional seconds are dropped rather than rounded.
            seconds = Int(remainingSeconds)
            result = days & " Day(s), " & hours & " Hour(s), " & minutes & " Minute(s), " & seconds & " Second(s)"
            FormatDuration = True
        End If

ClearAndExit:
        Exit Function

ErrorHandler:
        Call ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "PasswordSettingsObject", "GetDateInDurationFormat")
        FormatDuration = False
        GoTo ClearAndExit
    End Function
    ''' <summary>
    ''' Only sets the flag; the loop in CollectLinks checks it before each enumerated
    ''' row.
    ''' </summary>
    Private Sub StopProcessing() Handles objProcessingDlg.onReportCollectionCanceled
        _stopRequested = True
    End Sub
End Class
End Namespace
