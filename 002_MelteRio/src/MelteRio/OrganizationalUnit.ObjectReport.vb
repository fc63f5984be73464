' Exports organizational units to a report table. For each tblADEnum row that matches the current
' host and class, it binds to the directory object at that row's adspath and reads its canonical
' name, class, creation and change times and update sequence numbers. It then appends one row to
' the report table in the target Jet database. It relies on instance state set elsewhere in the
' partial class (host, class, domain, table name, password, cancel flag) and on the shared
' progress dialog. All steps run under On Error Resume Next, so each read is followed by an Err
' check or Err.Clear, and failed binds or updates are logged while the loop moves on.
#Region "Option Statements"
Option Strict Off
Option Explicit On
#End Region

Namespace MelteRio
#Region "Partial Class - OrganizationalUnit"

    Partial Public Class OrganizationalUnit

#Region "Class Level Variables"

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Binds to each organizational unit listed in tblADEnum for this host and class, and
        ''' appends one report row per bound object to _tableName in strDBPathName. strUserName is passed
        ''' to the bind along with _password.
        ''' </summary>
        Private Sub ExportDirectoryObjects(ByRef strDatabase As String, ByRef strDBPathName As String, ByRef strUserName As String)
            'Purpose:   This procedure will gather all of the OU objects
            '           by binding to 'tblADEnum' table.
            '
            'Input: strDatabase - Database that contains 'tblADEnum' table.
            '       strDBPathName - Database Path/Name, which will be processed.

            On Error Resume Next

            Dim ldblDifference2 As Double
            Dim ldblDifference As Double
            Dim ldtmDTChanged As Date
            Dim ldtmDTCreated As Date
            ' The USN values come back as large-integer objects whose HighPart and LowPart are
            ' combined into a Double further down.
            Dim lobjUSNChanged As Object
            Dim lobjUSNCreated As Object
            Dim lintDaylightBias As Integer
            Dim lintUSNCreatedHigh As Integer
            Dim lintUSNCreatedLow As Integer
            Dim lintBias As Integer
            Dim objSourceConnection As Object = Nothing
            Dim objTargetConnection As Object = Nothing
            Dim lobjADsPath As Object = Nothing
            Dim lobjPropertyValue As Object = Nothing
            Dim lobjReportInfo1 As Object = Nothing
            Dim lstrADsPath As String
            Dim lstrOU As String
            Dim lstrObjectClass As String
            Dim lstrObjectName As String
            Dim lstrSQL As String
            Dim lobjError As Object = Nothing

            'Open connection to Source Database via ADO
            objSourceConnection = CreateObject("ADODB.Connection")
            objTargetConnection = CreateObject("ADODB.Connection")

            ' The time zone offsets read here are applied to every creation and change date below.
            Call objProcessingDlg.SetReportItemDescription("Retrieving Time Zone information from '" + Environ("COMPUTERNAME") + "'...")
            ' A failure is logged but does not stop the export; dates are then shifted by whatever
            ' bias values the call left behind.
            If Not ActiveDirectory.AdHelper.GetTimeZoneInformation(lintBias, lintDaylightBias, lobjError) Then
                'Write to [ErrorLog] database Table
                Call ActiveDirectory.AdHelper.SetErrorInfo(_componentName, Environ("COMPUTERNAME"), Environ("COMPUTERNAME"), _reportName, "Time Zone information", lobjError(0), lobjError(1), "OrganizationalUnit", GetReportTitle(_reportName))

                ' The error info is cleared so it is not reported again by a later check in this
                ' routine.
                If Not IsNothing(lobjError) Then
                    lobjError = Nothing
                End If
            End If

            Call objProcessingDlg.SetReportDescription("Collecting '" + GetReportTitle(_reportName) + "' report for '" + _domainName + "'")

            ' Enabling Cancel lets the user set the cancel flag, which the loop below checks
            ' before each tblADEnum row.
            Call objProcessingDlg.EnableCancelButton(True)

            Call objTargetConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " + strDBPathName)
            ' A non-zero state means the connection opened; if it did not, nothing is read or
            ' written and only the cleanup at the end runs.
            If objTargetConnection.state Then

                'Open recordset, which will store the information
                'on *Results* tab to the current database.
                lobjReportInfo1 = CreateObject("ADODB.Recordset")

                ' The 1=2 filter returns no rows, so the recordset carries only the table's
                ' columns and is used purely to append new rows with AddNew.
                lstrSQL = "Select * from " + _tableName + " where 1=2"
                'adOpenForwardOnly, adLockPessimistic
                Call lobjReportInfo1.Open(lstrSQL, objTargetConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)

                If lobjReportInfo1.state Then

                    'Open connection to the Source database
                    Call objSourceConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " + strDatabase)

                    If objSourceConnection.state Then

                        'Open recordset, which contains information about
                        '*current* report.
                        lobjPropertyValue = CreateObject("ADODB.Recordset")
                        'adOpenForwardOnly, adLockReadOnly
                        Call lobjPropertyValue.Open("Select * from " + "tblADEnum" + " where [HostName] = " + ActiveDirectory.AdHelper.Quotes(_hostName) + " And [ClassName] = " + ActiveDirectory.AdHelper.Quotes(_className), objSourceConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)

                        ' tblADEnum is read forward-only and read-only, one row per unit to bind.
                        If lobjPropertyValue.state Then

                            ' The loop ends at the last matching row, on cancel, or on a critical
                            ' bind error.
                            Do While Not _isCancelled And Not lobjPropertyValue.EOF

                                'Check if user pressed *Cancel* button
                                If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then
                                    ' DoEvents runs only when input is pending, so the Cancel
                                    ' click gets handled without yielding on every row.
                                    Call System.Windows.Forms.Application.DoEvents()
                                End If

                                'ADsPath will be used to bind to OU object,
                                'which is stored in Active Directory.
                                lstrADsPath = lobjPropertyValue("adspath").Value

                                'Bind to the OU object in Active Directory.
                                'If successfull we can start to gather some
                                'objects properties.
                                If ActiveDirectory.AdHelper.ADsOpenObject(lstrADsPath, strUserName, _password, lobjADsPath, lobjError) Then

                                    ' The display name is taken from the tblADEnum row, not from
                                    ' the bound object.
                                    Call objProcessingDlg.SetReportItemDescription("Processing: " & lobjPropertyValue("Name").Value)

                                    'Change the scope, so that properties can be read
                                    Call lobjADsPath.GetInfoEx(New Object() {"ou", "canonicalName", "Class", "whenCreated", "whenChanged", "uSNCreated", "uSNChanged"}, 0)
                                    ' GetInfoEx may fail for an object missing some attributes;
                                    ' clearing here keeps that error from being mistaken for a
                                    ' failed read below.
                                    Err.Clear()

                                    'Get information about object name
                                    lstrObjectName = lobjPropertyValue("Name").Value
                                    Err.Clear()

                                    'Get information about fully qualified domain name (FQDN)
                                    lstrOU = String.Empty

                                    'Try using CanonicalName first
                                    lstrOU = lobjADsPath.Get("canonicalName")

                                    ' If canonicalName could not be read, the distinguishedName
                                    ' stored in tblADEnum is used instead, so the column is still
                                    ' filled.
                                    If Err.Number <> 0 Then
                                        'Read again, this time pick distinguishedName
                                        lstrOU = lobjPropertyValue("distinguishedName").Value
                                    End If
                                    Err.Clear()

                                    'Get information about object class
                                    lstrObjectClass = String.Empty
                                    ' If the Class read fails, the empty string set just above
                                    ' stays in place.
                                    lstrObjectClass = lobjADsPath.Class
                                    Err.Clear()

                                    '-- Read creation date
                                    ldtmDTCreated = #1/1/1601#
                                    ' #1/1/1601# is a sentinel: if Get fails under Resume Next,
                                    ' the sentinel stays and the Created column is left empty.
                                    ldtmDTCreated = lobjADsPath.Get("whenCreated")
                                    If ldtmDTCreated <> #1/1/1601# Then
                                        'Convert dates to local dates
                                        ldtmDTCreated = DateAdd(DateInterval.Minute, lintBias, ldtmDTCreated)
                                        ' Both offsets are added in minutes; for example, 15:00
                                        ' with a bias of -300 and a daylight bias of 0 becomes
                                        ' 10:00.
                                        ldtmDTCreated = DateAdd(DateInterval.Minute, lintDaylightBias, ldtmDTCreated)
                                    End If
                                    Err.Clear()

                                    '-- Read modified date
                                    ldtmDTChanged = #1/1/1601#
                                    ldtmDTChanged = lobjADsPath.Get("whenChanged")
                                    If ldtmDTChanged <> #1/1/1601# Then
                                        'Convert dates to local dates
                                        ldtmDTChanged = DateAdd(DateInterval.Minute, lintBias, ldtmDTChanged)
                                        ldtmDTChanged = DateAdd(DateInterval.Minute, lintDaylightBias, ldtmDTChanged)
                                    End If
                                    Err.Clear()

                                    '-- Read Original USN
                                    ldblDifference = -1
                                    lobjUSNCreated = lobjADsPath.Get("uSNCreated")

                                    ' The sentinel -1 stays when the read fails, and then the
                                    ' Original USN column is left unset.
                                    If Err.Number = 0 Then
                                        lintUSNCreatedHigh = lobjUSNCreated.HighPart
                                        lintUSNCreatedLow = lobjUSNCreated.LowPart
                                        ' LowPart is a signed 32-bit value, so an unsigned low
                                        ' half of 2^31 or more reads as negative; adding one to
                                        ' the high part compensates. For example, HighPart 0 and
                                        ' LowPart -1 become 1 * 4294967296 + (-1) = 4294967295.
                                        If lintUSNCreatedLow < 0 Then lintUSNCreatedHigh = lintUSNCreatedHigh + 1

                                        ' The high half is scaled by 2^32 and added to the low
                                        ' half, giving the 64-bit USN as a Double.
                                        ldblDifference = Math.Abs(CDbl(lintUSNCreatedHigh) * CDbl(4294967296.0#) + CDbl(lintUSNCreatedLow))
                                    End If
                                    Err.Clear()

                                    '-- Read Current USN
                                    ldblDifference2 = -1
                                    ' The current USN is read through the property rather than
                                    ' Get; the same high/low variables are reused for it, so the
                                    ' original USN must already be stored in ldblDifference.
                                    lobjUSNChanged = lobjADsPath.uSNChanged
                                    If Err.Number = 0 Then
                                        lintUSNCreatedHigh = lobjUSNChanged.HighPart
                                        lintUSNCreatedLow = lobjUSNChanged.LowPart
                                        If lintUSNCreatedLow < 0 Then lintUSNCreatedHigh = lintUSNCreatedHigh + 1

                                        ldblDifference2 = Math.Abs(CDbl(lintUSNCreatedHigh) * CDbl(4294967296.0#) + CDbl(lintUSNCreatedLow))
                                    End If
                                    Err.Clear()

                                    'Save information on *Report Info* tab to the current database.
                                    Call lobjReportInfo1.AddNew()
                                    ' Optional columns below are written only when their value was
                                    ' actually read, so unread values stay empty rather than
                                    ' holding sentinels.
                                    lobjReportInfo1("DomainName") = _domainName
                                    lobjReportInfo1("HostName") = _hostName
                                    lobjReportInfo1("Object Name") = lstrObjectName
                                    lobjReportInfo1("Fully qualified domain name of object") = lstrOU
                                    lobjReportInfo1("Object class") = lstrObjectClass
                                    If ldtmDTCreated <> #1/1/1601# Then lobjReportInfo1("Created") = ldtmDTCreated
                                    If ldtmDTChanged <> #1/1/1601# Then lobjReportInfo1("Modified") = ldtmDTChanged
                                    If ldblDifference <> -1 Then lobjReportInfo1("Original USN") = ldblDifference
                                    If ldblDifference2 <> -1 Then lobjReportInfo1("Current USN") = ldblDifference2
                                    Call lobjReportInfo1.Update()

                                    ' If any assignment or Update failed, the error is logged and
                                    ' CancelUpdate drops the pending row so the next AddNew starts
                                    ' fresh.
                                    If Err.Number <> 0 Then
                                        Call ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "OrganizationalUnit", GetReportTitle(_reportName))
                                        Call lobjReportInfo1.CancelUpdate()
                                    End If
                                    Err.Clear()
                                Else
                                    'Write to [ErrorLog] database Table
                                    Call ActiveDirectory.AdHelper.SetErrorInfo(_componentName, _hostName, _hostName, _reportName, "Bind to: " + lstrADsPath, lobjError(0), lobjError(1), "OrganizationalUnit", GetReportTitle(_reportName))

                                    ' Only error codes judged critical stop the whole export; any
                                    ' other failed bind skips just that row.
                                    If ActiveDirectory.AdHelper.IsCriticalErrorCode(lobjError(0)) Then Exit Do
                                    If Not IsNothing(lobjError) Then
                                        lobjError = Nothing
                                    End If
                                End If

                                ' MoveNext runs after both the success and failure branches, so a
                                ' failed bind never repeats the same row.
                                Call lobjPropertyValue.MoveNext()
                            Loop
                        End If

                    End If

                    ' Closing here releases the report recordset once the source side is done,
                    ' whether or not the source opened.
                    Call lobjReportInfo1.Close()

                    If lobjPropertyValue.state Then
                        Call lobjPropertyValue.Close()
                    End If
                End If

                ' The target connection is closed only on the path where it was opened; the source
                ' connection is closed only if open.
                Call objTargetConnection.Close()

                If objSourceConnection.state Then
                    Call objSourceConnection.Close()
                End If
            End If

            ' This second cleanup closes anything still open on any exit path; calls on objects
            ' that were never created raise errors that Resume Next passes over.
            If objSourceConnection.state Then
                Call objSourceConnection.Close()
            End If
            If lobjPropertyValue.state Then
                Call lobjPropertyValue.Close()
            End If
            If objTargetConnection.state Then
                Call objTargetConnection.Close()
            End If
            If lobjReportInfo1.state Then
                Call lobjReportInfo1.Close()
            End If
            If Not IsNothing(lobjError) Then
                lobjError = Nothing
            End If

            ' Releasing the COM references lets the ADO and directory objects be freed once this
            ' routine returns.
            lobjADsPath = Nothing
            objSourceConnection = Nothing
            lobjPropertyValue = Nothing
            objTargetConnection = Nothing
            lobjReportInfo1 = Nothing

            Exit Sub

            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetOUObjectProp - Error")
            Resume Next
        End Sub

#End Region

    End Class

#End Region
End Namespace
