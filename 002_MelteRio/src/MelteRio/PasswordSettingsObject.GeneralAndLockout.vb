Imports ActiveDirectory

Namespace MelteRio
Partial Public Class PasswordSettingsObject



    'local variable(s) to hold property value(s)

    ''' <summary>
    ''' Writes one row to _tableName for each tblADEnum row matching _hostName and _className whose
    ''' directory object can be bound. Name, canonical name and description are read per object. A
    ''' failed row is logged and skipped.
    ''' </summary>
    Public Sub GetPSOGeneral(ByRef strADEnumerationDBName As String, ByRef strReportDBName As String, ByRef strAccountName As String)
        'PURPOSE: Generate a report of the password settings objects of a domain from the enumeration database
        'PARAMETERS: strADEnumerationDBName - Name of database that contains the information used to build the report
        '            strReportDBName - Name of Database to store report in
        'RETURNS: Nothing

        On Error Resume Next

        Dim cnnADExport As Object
        Dim cnnReport As Object
        Dim rstADExport As Object
        Dim rstReport As Object
        Dim iuADsObject As Object
        Dim uerErrorRecord As Object


        Dim strADSPath As String
        Dim strGroupName As String
        Dim strDescription As String
        Dim strSQL As String

        Dim strObjectName As String


        ' All handles start as Nothing so the shared cleanup after the loop can run whichever
        ' nested open failed.
        cnnADExport = Nothing
        cnnReport = Nothing
        rstADExport = Nothing
        rstReport = Nothing

        uerErrorRecord = Nothing

        'UPGRADE_WARNING: Couldn't resolve default property of object iuADsObject. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        iuADsObject = Nothing

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        If DirectoryUtilities.OpenConnection(cnnReport, strReportDBName) = True Then

            'NODE:Open Destination Recordset

            strSQL = "SELECT * FROM " & _tableName & " WHERE 1=2;"

            ' An updatable lock type is required for the AddNew and Update calls in the loop.
            If DirectoryUtilities.OpenRecordSet(rstReport, strSQL, cnnReport, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) = True Then

                'NODE:Open Connection to run SQL Select statement

                If DirectoryUtilities.OpenConnection(cnnADExport, strADEnumerationDBName) = True Then

                    'NODE:Open Source Recordset

                    If DirectoryUtilities.OpenRecordSet(rstADExport, "SELECT * FROM [tblADEnum] WHERE [HostName] = " & DirectoryUtilities.Quotes(_hostName) & " And [ClassName] = " & DirectoryUtilities.Quotes(_className) _
                          , cnnADExport, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly, DirectoryConstants.CursorLocation.adUseServer) = True Then


                        ' The stop flag is tested once per row, so a stop takes effect between
                        ' objects, never partway through writing one.
                        Do While (_stopRequested = False) And (Not rstADExport.EOF)

                            ' Messages are pumped only when input is pending, so the Cancel button
                            ' stays responsive without calling DoEvents on every row.
                            If DirectoryConstants.GetInputState() Then
                                System.Windows.Forms.Application.DoEvents()
                            End If

                            'NODE:Open Source PSO active directory object

                            'UPGRADE_WARNING: Couldn't resolve default property of object rstADExport(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            strADSPath = rstADExport("adspath").Value
                            ' Clears any error from reading the row so the bind result is judged
                            ' on its own.
                            Err.Clear()

                            If DirectoryUtilities.ADsOpenObject(strADSPath, strAccountName, _password, iuADsObject, uerErrorRecord) Then

                                '----------------------------------------------------------
                                'UPGRADE_WARNING: Couldn't resolve default property of object rstADExport(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                objProcessingDlg.SetReportItemDescription("Processing: " & rstADExport("Name").Value) 'Update at a valuable sub task
                                '-----------------------------------------------------------

                                '----------------------------------------------------
                                'NODE:Get information and put it in Destination Recordset

                                Err.Clear()

                                'NODE:Set object to retrieved properties
                                iuADsObject.GetInfoEx(New Object() {"cn", "canonicalName", "description"}, 0)

                                Err.Clear()

                                ' Cleared first because under On Error Resume Next a failed Get
                                ' leaves the variable unchanged.
                                strObjectName = String.Empty

                                'NODE:Get Object name
                                strObjectName = Trim(iuADsObject.Get("cn"))

                                ' Falls back to the ADSI Name property when cn is missing or
                                ' blank.
                                If DirectoryUtilities.ISEmpty(strObjectName) Then
                                    'Try for the name
                                    Err.Clear()
                                    'UPGRADE_WARNING: Couldn't resolve default property of object iuADsObject. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                    strObjectName = (iuADsObject.name)
                                End If

                                Err.Clear()

                                strGroupName = String.Empty

                                strGroupName = iuADsObject.Get("canonicalName")
                                ' This check works only because Err was cleared right before the
                                ' Get. When canonicalName cannot be read, the distinguishedName
                                ' from the enumeration row is used.
                                If Err.Number <> 0 Then
                                    'UPGRADE_WARNING: Couldn't resolve default property of object rstADExport(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                    strGroupName = rstADExport("distinguishedName").Value 'Use distinguished name instead
                                End If

                                Err.Clear()

                                strDescription = String.Empty

                                'NODE:Get description
                                strDescription = iuADsObject.Get("description")
                                Err.Clear()

                                '-------------------------------------------
                                'NODE:Put data into dataabase
                                Call rstReport.AddNew()

                                'NODE: Write Data
                                'UPGRADE_WARNING: Couldn't resolve default property of object rstReport(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                rstReport("DomainName") = _domainName
                                'UPGRADE_WARNING: Couldn't resolve default property of object rstReport(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                rstReport("HostName") = _hostName
                                'UPGRADE_WARNING: Couldn't resolve default property of object rstReport(Object name). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                rstReport("Object Name") = strObjectName
                                'UPGRADE_WARNING: Couldn't resolve default property of object rstReport(Fully qualified domain name of object). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                rstReport("Fully qualified domain name of object") = strGroupName

                                'UPGRADE_WARNING: Couldn't resolve default property of object rstReport(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                rstReport("Description") = strDescription

                                Call rstReport.Update()

                                ' Err was last cleared after the description read, so this catches
                                ' a failure in AddNew, any field write or Update. CancelUpdate
                                ' drops the half-built row so the next AddNew starts clean.
                                If Err.Number Then
                                    Call DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "PasswordSettingsObject", GetReportTitle(_reportName))
                                    Call rstReport.CancelUpdate()
                                End If


                            Else
                                'The object to bind to was not found
                                Call DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strADSPath, uerErrorRecord(0), uerErrorRecord(1), "PasswordSettingsObject", GetReportTitle(_reportName))

                                ' A critical bind error ends the whole loop. Any other bind error
                                ' is logged and only this row is skipped. The error record is
                                ' still released in the cleanup after the loop.
                                If DirectoryUtilities.IsCriticalErrorCode(uerErrorRecord(0)) Then Exit Do

                                ' Released so the next bind starts with a fresh error record.
                                If IsNothing(uerErrorRecord) = False Then uerErrorRecord = Nothing

                            End If

                            ' Runs after both a successful and a failed bind, so one bad object
                            ' never stalls the loop.
                            Call rstADExport.MoveNext()

                        Loop

                    End If

                End If

            End If

        End If

        ' Cleanup runs on every path, including when an open failed early. Recordsets are closed
        ' before their connections.
        Call DirectoryUtilities.CloseRecordset(rstADExport, True)
        Call DirectoryUtilities.CloseRecordset(rstReport, True)
        Call DirectoryUtilities.CloseConnection(cnnADExport)
        Call DirectoryUtilities.CloseConnection(cnnReport)


        If IsNothing(uerErrorRecord) = False Then uerErrorRecord = Nothing
        iuADsObject = Nothing

    End Sub

    ''' <summary>
    ''' Same pattern as GetPSOGeneral, but it writes the threshold, lockout duration and observation
    ''' window of each object. The two large-integer attributes are turned into display text through
    ''' FormatDuration.
    ''' </summary>
    Private Sub GetLockoutPolicy(ByRef strADEnumerationDBName As String, ByRef strReportDBName As String, ByRef strAccountName As String)
        'PURPOSE: Generate a report of the lockout settings of each password settings object from the enumeration database
        'PARAMETERS: strADEnumerationDBName - Name of database that contains the information used to build the report
        '            strReportDBName - Name of Database to store report in
        'RETURNS: Nothing

        On Error Resume Next

        Dim cnnADExport As Object
        Dim cnnReport As Object
        Dim rstADExport As Object
        Dim rstReport As Object
        Dim iuADsObject As Object
        Dim uerErrorRecord As Object
        Dim objLockoutDuration As Object
        Dim datDate As Object

        Dim strADSPath As String
        Dim strGroupName As String

        ' Double holds integers exactly up to 2^53, enough for these interval magnitudes.
        Dim dblLockoutDuration As Double
        Dim dblLockoutObservationWindow As Double
        Dim lngHighPart As Integer
        ' Both parts are signed 32-bit, so a low word with its top bit set reads back negative.
        ' The carry step below depends on this.
        Dim lngLowPart As Integer

        Dim strSQL As String

        Dim strObjectName As String

        Dim lngLockoutThreshold As Integer
        Dim strLockoutDuration As String 'This is not a number because it can be 'never' or 'forever (until administartor unlocks)'
        Dim strLockoutObservationWindow As String

        cnnADExport = Nothing
        cnnReport = Nothing
        rstADExport = Nothing
        rstReport = Nothing

        uerErrorRecord = Nothing

        'UPGRADE_WARNING: Couldn't resolve default property of object iuADsObject. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        iuADsObject = Nothing

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        If DirectoryUtilities.OpenConnection(cnnReport, strReportDBName) = True Then

            'NODE:Open Destination Recordset

            strSQL = "SELECT * FROM " & _tableName & " WHERE 1=2;"

            If DirectoryUtilities.OpenRecordSet(rstReport, strSQL, cnnReport, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) = True Then

                'NODE:Open Connection to run SQL Select statement

                If DirectoryUtilities.OpenConnection(cnnADExport, strADEnumerationDBName) = True Then

                    'NODE:Open Source Recordset

                    If DirectoryUtilities.OpenRecordSet(rstADExport, "SELECT * FROM [tblADEnum] WHERE [HostName] = " & DirectoryUtilities.Quotes(_hostName) & " And [ClassName] = " & DirectoryUtilities.Quotes(_className) _
                          , cnnADExport, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly, DirectoryConstants.CursorLocation.adUseServer) = True Then


                        Do While (_stopRequested = False) And (Not rstADExport.EOF)

                            If DirectoryConstants.GetInputState() Then
                                System.Windows.Forms.Application.DoEvents()
                            End If

                            'NODE:Open Source PSO active directory object

                            'UPGRADE_WARNING: Couldn't resolve default property of object rstADExport(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            strADSPath = rstADExport("adspath").Value
                            Err.Clear()

                            If DirectoryUtilities.ADsOpenObject(strADSPath, strAccountName, _password, iuADsObject, uerErrorRecord) Then

                                '----------------------------------------------------------
                                'UPGRADE_WARNING: Couldn't resolve default property of object rstADExport(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                objProcessingDlg.SetReportItemDescription("Processing: " & rstADExport("Name").Value) 'Update at a valuable sub task
                                '-----------------------------------------------------------

                                '----------------------------------------------------
                                'NODE:Get information and put it in Destination Recordset

                                Err.Clear()

                                'NODE:Set object to retrieved properties
                                iuADsObject.GetInfoEx(New Object() {"cn", "canonicalName", "msds-LockoutThreshold", "msds-LockoutDuration", "msds-LockoutObservationWindow"}, 0)

                                Err.Clear()

                                strObjectName = String.Empty

                                'NODE:Get Object name
                                strObjectName = Trim(iuADsObject.Get("cn"))

                                If DirectoryUtilities.ISEmpty(strObjectName) Then
                                    'Try for the name
                                    Err.Clear()
                                    'UPGRADE_WARNING: Couldn't resolve default property of object iuADsObject. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                    strObjectName = (iuADsObject.name)
                                End If

                                Err.Clear()

                                strGroupName = String.Empty

                                strGroupName = iuADsObject.Get("canonicalName")
                                ' Same fallback as in GetPSOGeneral: on a failed Get,
                                ' distinguishedName from the enumeration row is used instead of
                                ' canonicalName.
                                If Err.Number <> 0 Then
                                    'UPGRADE_WARNING: Couldn't resolve default property of object rstADExport(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                    strGroupName = rstADExport("distinguishedName").Value 'Use distinguished name instead
                                End If

                                Err.Clear()


                                ' The reset matters under On Error Resume Next: a failed Get skips
                                ' the assignment, and the previous object's threshold would be
                                ' kept. A missing attribute is written as "0".
                                lngLockoutThreshold = 0
                                lngLockoutThreshold = iuADsObject.Get("msds-LockoutThreshold")

                                Err.Clear()

                                ' Reset before each object so a failed Get leaves this empty
                                ' instead of holding the previous object's text.
                                strLockoutDuration = String.Empty
                                objLockoutDuration = iuADsObject.Get("msds-LockoutDuration")

                                ' Only valid because Err was cleared just before the Get. The
                                ' conversion runs only when this attribute was actually read.
                                If Err.Number = 0 Then
                                    'Yes, some values found 

                                    lngHighPart = objLockoutDuration.HighPart
                                    lngLowPart = objLockoutDuration.LowPart

                                    ' LowPart is a signed 32-bit Integer. Its top bit makes it
                                    ' negative, which subtracts 2^32 too much, so one is carried
                                    ' into HighPart. For example, a stored -18,000,000,000 arrives
                                    ' as HighPart -5 and LowPart -820,130,816. The carry makes
                                    ' HighPart -4, and -4 * 2^32 - 820,130,816 gives back
                                    ' -18,000,000,000.
                                    If lngLowPart < 0 Then lngHighPart = lngHighPart + 1
                                    ' 2 ^ 32 is a Double, so the product is computed in Double and
                                    ' cannot overflow Integer. Abs turns the stored negative
                                    ' interval into a positive magnitude, 18,000,000,000 in the
                                    ' example.
                                    dblLockoutDuration = System.Math.Abs(lngHighPart * (2 ^ 32) + lngLowPart)
                                    ' When FormatDuration reports False, the duration column gets
                                    ' the "Forever" text. The observation window below gets an
                                    ' empty string instead.
                                    If FormatDuration(dblLockoutDuration, strLockoutDuration) = False Then
                                        strLockoutDuration = "Forever (until admin unlocks)"
                                    End If

                                End If
                                ' Released every pass so the next object's read cannot reuse it.
                                objLockoutDuration = Nothing
                                Err.Clear()

                                strLockoutObservationWindow = String.Empty
                                ' Read into an Object because the value is a large-integer object
                                ' with HighPart and LowPart, not a date.
                                datDate = iuADsObject.Get("msds-LockoutObservationWindow")

                                ' Relies on the Err.Clear after the duration block, so a duration
                                ' failure does not hide this read.
                                If Err.Number = 0 Then
                                    'Yes, some values found 

                                    lngHighPart = datDate.HighPart
                                    lngLowPart = datDate.LowPart

                                    ' Same carry as for the lockout duration, because LowPart is
                                    ' signed.
                                    If lngLowPart < 0 Then lngHighPart = lngHighPart + 1
                                    ' The value is computed in Double and made positive with Abs,
                                    ' the same way as the lockout duration.
                                    dblLockoutObservationWindow = System.Math.Abs(lngHighPart * (2 ^ 32) + lngLowPart)
                                    If FormatDuration(dblLockoutObservationWindow, strLockoutObservationWindow) = False Then
                                        ' Unlike the duration, a failed format leaves this column
                                        ' empty.
                                        strLockoutObservationWindow = String.Empty
                                    End If
                                End If
                                datDate = Nothing
                                Err.Clear()

                                'NODE:Put data into destinatation database

                                Call rstReport.AddNew()

                                'NODE: Write Data
                                'UPGRADE_WARNING: Couldn't resolve default property of object rstReport(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                rstReport("DomainName") = _domainName
                                'UPGRADE_WARNING: Couldn't resolve default property of object rstReport(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                rstReport("HostName") = _hostName
                                'UPGRADE_WARNING: Couldn't resolve default property of object rstReport(Object name). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                rstReport("Object Name") = strObjectName
                                'UPGRADE_WARNING: Couldn't resolve default property of object rstReport(Fully qualified domain name of object). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                rstReport("Fully qualified domain name of object") = strGroupName


                                'UPGRADE_WARNING: Couldn't resolve default property of object rstReport(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                rstReport("Account Lockout Threshold (Invalid logon attempts)") = CStr(lngLockoutThreshold)
                                'UPGRADE_WARNING: Couldn't resolve default property of object rstReport(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                rstReport("Account Lockout Duration") = strLockoutDuration
                                'UPGRADE_WARNING: Couldn't resolve default property of object rstReport(Reset Account Lockout counter after). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                rstReport("Reset Account Lockout counter after") = strLockoutObservationWindow
                                Call rstReport.Update()

                                ' Err was last cleared after the observation window read, so any
                                ' failed field write or Update lands here and the pending row is
                                ' discarded.
                                If Err.Number Then
                                    Call DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "PasswordSettingsObject", GetReportTitle(_reportName))
                                    Call rstReport.CancelUpdate()
                                End If

                            Else
                                'The object to bind to was not found
                                Call DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strADSPath, uerErrorRecord(0), uerErrorRecord(1), "PasswordSettingsObject", GetReportTitle(_reportName))

                                If DirectoryUtilities.IsCriticalErrorCode(uerErrorRecord(0)) Then Exit Do

                                If IsNothing(uerErrorRecord) = False Then uerErrorRecord = Nothing

                            End If

                            Call rstADExport.MoveNext()

                        Loop

                    End If

                End If

            End If

        End If

        Call DirectoryUtilities.CloseRecordset(rstADExport, True)
        Call DirectoryUtilities.CloseRecordset(rstReport, True)
        Call DirectoryUtilities.CloseConnection(cnnADExport)
        Call DirectoryUtilities.CloseConnection(cnnReport)

        ' The error record is released here too, because a critical bind error leaves the loop
        ' before it is cleared.
        If IsNothing(uerErrorRecord) = False Then uerErrorRecord = Nothing
        iuADsObject = Nothing
        objLockoutDuration = Nothing
        datDate = Nothing
    End Sub

End Class
End Namespace
