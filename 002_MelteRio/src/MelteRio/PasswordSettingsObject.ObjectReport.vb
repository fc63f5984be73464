' Builds the password settings report by reading the rows that an earlier enumeration stored in
' tblADEnum for this host and class, binding to each listed directory object, and writing one row
' per object into the report table. Time zone offsets are fetched first so that whenCreated and
' whenChanged can be shifted from UTC. Two ADO connections stay open together: one for reading the
' enumeration rows and one for appending report rows. Errors are handled inline under On Error
' Resume Next, with Err cleared before each read so a failed attribute only leaves its sentinel
' value behind. The loop ends when the enumeration rows run out, when a stop is requested, or when
' a bind fails with a critical error code.
Namespace MelteRio
Partial Public Class PasswordSettingsObject

    ''' <summary>
    ''' sEnumDbName names the database that holds tblADEnum, sReportDbName the database that
    ''' receives the rows, and sUserName is paired with _password for each bind.
    ''' </summary>
    Private Sub CollectObjectReport(ByRef sEnumDbName As String, ByRef sReportDbName As String, ByRef sUserName As String)

        On Error Resume Next

        Dim dCreated As Date
        Dim dChanged As Date
        Dim objCreated As Object
        Dim objChanged As Object
        Dim lCurrUSN As Double
        Dim lOrigUSN As Double
        Dim high As Integer
        Dim low As Integer
        Dim rsReport As Object
        Dim rsEnum As Object
        Dim sADsPath As String
        Dim sName As String
        Dim objEntry As Object
        Dim lOffset As Integer
        Dim lDaylightOffset As Integer
        Dim arrTimeZoneInfo As Object
        Dim conEnum As Object
        Dim conReport As Object
        Dim sCanonicalName As String
        Dim sClass As String
        Dim sType As String

        ' The offsets come from the machine running the report, not from the directory server.
        objProcessingDlg.SetReportItemDescription("Retrieving Time Zone information from '" & Environ("COMPUTERNAME") & "'...")

        objEntry = Nothing
        conEnum = Nothing
        conReport = Nothing
        rsReport = Nothing
        rsEnum = Nothing
        objCreated = Nothing
        objChanged = Nothing
        arrTimeZoneInfo = Nothing

        'Get time zone information from the current machine
        If Not (ActiveDirectory.AdHelper.GetTimeZoneInformation(lDaylightOffset, lOffset, arrTimeZoneInfo)) Then

            ' A time zone failure is logged but collection still goes on, so dates are then
            ' shifted by whatever offsets the helper left behind.
            ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, Environ("COMPUTERNAME"), _
                         Environ("COMPUTERNAME"), _reportName, _
                         "Time Zone information", arrTimeZoneInfo(0), arrTimeZoneInfo(1), "PasswordSettingsObject", GetReportTitle(_reportName))

            If Not IsNothing(arrTimeZoneInfo) Then arrTimeZoneInfo = Nothing
        End If

        'Tell user what report we are running
        objProcessingDlg.SetReportDescription("Collecting " & "'" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        If ActiveDirectory.AdHelper.OpenConnection(conReport, sReportDbName) = True Then 'Open ADO connection

            ' The condition 1=2 returns no rows, so the recordset is opened only to supply the
            ' table schema for AddNew.
            sType = "SELECT * FROM " & _tableName & " WHERE 1=2"

            If ActiveDirectory.AdHelper.OpenRecordSet(rsReport, sType, conReport, ActiveDirectory.AdsConstants.CursorType.adOpenForwardOnly, ActiveDirectory.AdsConstants.LockType.adLockOptimistic, ActiveDirectory.AdsConstants.CursorLocation.adUseServer) = True Then

                If ActiveDirectory.AdHelper.OpenConnection(conEnum, sEnumDbName) = True Then 'Open ADO connection

                    'Get all the password settings objects from the table that enumerated them
                    If ActiveDirectory.AdHelper.OpenRecordSet(rsEnum, "SELECT * FROM [tblADEnum] WHERE [HostName] = " & ActiveDirectory.AdHelper.Quotes(_hostName) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), conEnum, ActiveDirectory.AdsConstants.CursorType.adOpenForwardOnly, ActiveDirectory.AdsConstants.LockType.adLockReadOnly, ActiveDirectory.AdsConstants.CursorLocation.adUseServer) = True Then
                        Do While Not _stopRequested And Not rsEnum.EOF

                            ' Pending window messages are pumped only when input is waiting, so
                            ' the processing dialog stays responsive and a cancel can reach the
                            ' loop condition.
                            If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                            sADsPath = rsEnum("adspath").Value

                            Err.Clear()

                            ' arrTimeZoneInfo is reused here to carry error details, and elements
                            ' 0 and 1 are passed to SetErrorInfo when the bind fails.
                            If ActiveDirectory.AdHelper.ADsOpenObject(sADsPath, sUserName, _password, objEntry, arrTimeZoneInfo) Then

                                objProcessingDlg.SetReportItemDescription("Processing: " & rsEnum("Name").Value)

                                Err.Clear()

                                ' All seven attributes are loaded into the ADSI property cache in
                                ' one call, so the Get calls below read from the cache.
                                objEntry.GetInfoEx(New Object() {"cn", "canonicalName", "Class" _
                                    , "whenCreated", "whenChanged", "uSNCreated", _
                                    "uSNChanged"}, 0)

                                Err.Clear()

                                sName = String.Empty
                                ' If Get raises an error, the assignment is skipped and sName
                                ' stays empty, which sends control to the fallback on
                                ' objEntry.name.
                                sName = Trim(objEntry.Get("cn"))

                                If ActiveDirectory.AdHelper.ISEmpty(sName) Then

                                    Err.Clear()

                                    sName = objEntry.name
                                End If

                                Err.Clear()

                                sCanonicalName = String.Empty
                                sCanonicalName = objEntry.Get("canonicalName")

                                ' When canonicalName cannot be read, the distinguished name stored
                                ' in the enumeration row is used instead.
                                If Err.Number <> 0 Then sCanonicalName = rsEnum("distinguishedName").Value

                                Err.Clear()

                                sClass = String.Empty
                                sClass = objEntry.Class

                                Err.Clear()

                                ' The date 1/1/1601 is a sentinel: if Get fails, dCreated keeps
                                ' it, and both the time zone shift and the Created column are
                                ' skipped.
                                dCreated = #1/1/1601#
                                dCreated = objEntry.Get("whenCreated")

                                'Convert date from UTC to time zone

                                If dCreated <> #1/1/1601# Then
                                    'Add daylight savings offset
                                    dCreated = DateAdd(DateInterval.Minute, lDaylightOffset, dCreated)

                                    'Add time zone offset
                                    dCreated = DateAdd(DateInterval.Minute, lOffset, dCreated)
                                End If

                                Err.Clear()

                                dChanged = #1/1/1601#
                                ' Both offsets are in minutes and are added one after the other;
                                ' for example, a daylight offset of 60 and a zone offset of -300
                                ' move the value by -240 minutes in total.
                                dChanged = objEntry.Get("whenChanged")

                                'Convert date from UTC to time zone

                                If dChanged <> #1/1/1601# Then
                                    'Add daylight savings offset
                                    dChanged = DateAdd(DateInterval.Minute, lDaylightOffset, dChanged)

                                    'Add time zone offset
                                    dChanged = DateAdd(DateInterval.Minute, lOffset, dChanged)
                                End If


                                Err.Clear()

                                ' -1 marks an unreadable USN, and that value is later used to
                                ' leave the column unset.
                                lOrigUSN = -1

                                objCreated = objEntry.Get("uSNCreated")

                                If Err.Number = 0 Then
                                    high = objCreated.HighPart
                                    low = objCreated.LowPart

                                    ' LowPart is read as a signed 32-bit value, so a negative low
                                    ' carries one into high. For example, HighPart 0 and LowPart
                                    ' -1 give 1*2^32 - 1 = 4294967295, which is the unsigned value
                                    ' of the low part.
                                    If low < 0 Then high = high + 1
                                    lOrigUSN = System.Math.Abs(high * (2 ^ 32) + low)
                                End If

                                objCreated = Nothing

                                Err.Clear()

                                lCurrUSN = -1

                                objChanged = objEntry.Get("uSNChanged")

                                If Err.Number = 0 Then
                                    high = objChanged.HighPart
                                    low = objChanged.LowPart

                                    If low < 0 Then high = high + 1
                                    lCurrUSN = System.Math.Abs(high * (2 ^ 32) + low)
                                End If

                                objChanged = Nothing

                                ' Any error raised from here through Update is caught by the
                                ' single check after Update.
                                Err.Clear()

                                'Insert Password Settings information into table
                                rsReport.AddNew()
                                rsReport("DomainName") = _domainName
                                rsReport("HostName") = _hostName
                                rsReport("Object Name") = sName
                                rsReport("Fully qualified domain name of object") = sCanonicalName
                                rsReport("Object class") = sClass

                                ' Columns whose values still hold a sentinel are not assigned, so
                                ' the provider's default is kept for them.
                                If dCreated <> #1/1/1601# Then rsReport("Created") = dCreated
                                If dChanged <> #1/1/1601# Then rsReport("Modified") = dChanged
                                If lOrigUSN <> -1 Then rsReport("Original USN") = lOrigUSN
                                If lCurrUSN <> -1 Then rsReport("Current USN") = lCurrUSN

                                rsReport.Update()

                                If Err.Number <> 0 Then
                                    'Log this error to the log file
                                    ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "PasswordSettingsObject", GetReportTitle(_reportName))
                                    ' CancelUpdate discards the partly filled new row so that it
                                    ' is not committed with the next AddNew.
                                    rsReport.CancelUpdate()

                                End If
                            Else
                                'Save connection error
                                ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _
                                    _reportName, "Bind to: " & sADsPath, arrTimeZoneInfo(0), arrTimeZoneInfo(1), _
                                    "PasswordSettingsObject", GetReportTitle(_reportName))

                                ' Non-critical bind errors are skipped and the loop moves on to
                                ' the next enumerated object.
                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(arrTimeZoneInfo(0)) Then Exit Do

                                ' The error array is cleared so the next bind starts without stale
                                ' error details.
                                If Not IsNothing(arrTimeZoneInfo) Then arrTimeZoneInfo = Nothing
                            End If

                            rsEnum.MoveNext()
                        Loop

                    End If

                End If
            End If
        End If

        ' Cleanup runs whichever open step failed, so the close helpers may receive objects that
        ' were never opened and are still Nothing.
        ActiveDirectory.AdHelper.CloseRecordset(rsEnum, True)
        ActiveDirectory.AdHelper.CloseRecordset(rsReport, True)
        ActiveDirectory.AdHelper.CloseConnection(conEnum)
        ActiveDirectory.AdHelper.CloseConnection(conReport)
        If Not IsNothing(arrTimeZoneInfo) Then arrTimeZoneInfo = Nothing
        objEntry = Nothing
        objChanged = Nothing
        objCreated = Nothing

    End Sub

End Class
End Namespace
