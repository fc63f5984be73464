' Helpers for the power-export form's scheduling and custom-report views. They turn month-first
' date strings into day-MonthName-year text, map tab captions to class names, and build a readable
' schedule summary in lblSelected from ProfileCredentials plus the schedule controls. They also
' format times of day and fill a tree with the object types that have custom reports.
' LoadAdObjectsToTree gets its names from TryLoadReportObjectNames and maps each one back to a
' display caption, the reverse of GetProgIDClassNameForTab for a subset of its captions. Failures
' are written through StartupHelpers.WriteToLog instead of being raised to the caller.
#Region " Import Namespaces "

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports EVRENOManager60.Support
Imports EVRENOManager60.Security.Cryptography
Imports System
Imports System.DirectoryServices
Imports System.Collections.Generic
Imports EVRENOManager60.DirectoryServices
Imports Pelvera.DirectoryServices
Imports System.Management.Automation
Imports System.Net.Mail
Imports System.Management.Automation.Runspaces

#End Region

#Region " Namespace "
Namespace Reporting
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

#Region " Variables Declaration "

#End Region

#Region " Private Functions "

    ''' <summary>
    ''' This function returns the given date in d-MonthName-yyyy format
    ''' </summary>
    ''' <param name="strDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function NormalizeDate(ByVal strDate As String) As String

        ' Errors do not throw here; they set Err. The code reads Err.Number after the first month
        ' parse to decide whether the string uses slashes or dashes, because Mid with a length of
        ' -1 (no separator found) raises an error.
        On Error Resume Next
        Err.Clear()

        ' ***** Declare Local Variables *****

        Dim intD As Short, intMonth As Short, intYear As Short

        ' The first field is taken as the month (mm/dd/yyyy). For "3/7/2021", InStr returns 2, so
        ' Mid(strDate, 1, 1) gives "3".
        intMonth = Mid(strDate, 1, InStr(strDate, "/") - 1)

        'We are very sure that Jet or SQL Server converts everything to US date format.
        If Err.Number = 0 Then
            ' Each step drops the field just read: "3/7/2021" becomes "7/2021", which yields day
            ' 7, then "2021", which becomes the year.
            strDate = Mid(strDate, InStr(strDate, "/") + 1)
            intD = Mid(strDate, 1, InStr(strDate, "/") - 1)
            strDate = Mid(strDate, InStr(strDate, "/") + 1)
            intYear = strDate
        Else
            ' Err is cleared first so that the check below reports only the dash attempt and not
            ' the earlier slash failure.
            Err.Clear()
            'Continue trying dash separated settings - mm-dd-yyyy
            intMonth = Mid(strDate, 1, InStr(strDate, "-") - 1)
            If Err.Number = 0 Then
                strDate = Mid(strDate, InStr(strDate, "-") + 1)
                intD = Mid(strDate, 1, InStr(strDate, "-") - 1)
                strDate = Mid(strDate, InStr(strDate, "-") + 1)
                intYear = strDate
            End If
        End If

        ' For "3/7/2021" this builds "7-March-2021", with the month name taken from MonthName
        ' under the current culture.
        NormalizeDate = intD & "-" & MonthName(intMonth) & "-" & intYear
    End Function


    ''' <summary>
    ''' This sub routine gets the associated progID for current tab
    ''' </summary>
    ''' <param name="strTabCaption"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetProgIDClassNameForTab(ByRef strTabCaption As String) As String

        ' A caption that matches no case returns an empty string.
        GetProgIDClassNameForTab = String.Empty

        ' The caption is trimmed before matching, so padded tab captions still map.
        Select Case Trim(strTabCaption)
            Case "Organizational Units"
                GetProgIDClassNameForTab = "OrganizationalUnit"

            Case "Computer Accounts"
                GetProgIDClassNameForTab = "ComputerAccount"

            Case "Domain"
                GetProgIDClassNameForTab = "Domain"

            Case "Sites"
                GetProgIDClassNameForTab = "Site"

            Case "Servers"
                GetProgIDClassNameForTab = "Server"

            Case "NTDS Site Settings"
                GetProgIDClassNameForTab = "NTDSSite"

            Case "NTDS Server Settings"
                GetProgIDClassNameForTab = "NTDSServer"

            Case "Licensing Site Settings"
                GetProgIDClassNameForTab = "LicensingSite"

            Case "Site Links"
                GetProgIDClassNameForTab = "SiteLink"

            Case "Site Link Bridges"
                GetProgIDClassNameForTab = "SiteLinkBridge"

            Case "Connections"
                GetProgIDClassNameForTab = "Connection"

            Case "Inter-Site Transports"
                GetProgIDClassNameForTab = "IntersiteTransport"

            Case "Users"
                GetProgIDClassNameForTab = "User"

            Case "Groups"
                GetProgIDClassNameForTab = "Group"

            Case "Contacts"
                GetProgIDClassNameForTab = "Contact"

            Case "RSoP"
                GetProgIDClassNameForTab = "RSoPReport"

            Case "Group Policy Objects"
                GetProgIDClassNameForTab = "GroupPolicyObject"

            Case "WMI Filters"
                GetProgIDClassNameForTab = "WMIFilter"

            Case "Password Settings Objects"
                GetProgIDClassNameForTab = "PasswordSettingsObject"

            Case "Starter GPOs"
                GetProgIDClassNameForTab = "StarterGPO"

            Case "Foreign Security Principals"
                GetProgIDClassNameForTab = "ForeignSecurityPrincipal"

            Case "Security"
                GetProgIDClassNameForTab = "Security"
        End Select
    End Function


    ''' <summary>
    ''' This function sets the selected task details based on selected time, date and AD object type
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateSummaryLabel()

        ' Any exception is logged in the Catch block, and the label keeps whatever text was built
        ' up to that point.
        Try

            ' The summary is built only when a profile is loaded; otherwise the label is left as
            ' it is.
            If ProfileCredentials Is Nothing Then Return

            ' ***** Declare Local Variables *****

            Dim intLoop As Int16, strDays As String


            Dim selectedMonths() As String

            ' ***** Get Reference To Active Control *****

            With ProfileCredentials

                ' ***** Empty Label Text *****

                Me.lblSelected.Text = String.Empty

                ' ***** For time based tasks, we start with the time of the run *****

                If Me.cboScheduleTask.SelectedIndex < 4 Then

                    ' The first four schedule options get a time prefix. Repeat values are in
                    ' minutes: 120 gives "Every 2 hour(s)", and 90 gives "Every 90 minute(s)".
                    If .RepeatTask Then
                        Me.lblSelected.Text = "Every "

                        ' When RepeatCount is 0 no interval is written, so the text reads "Every
                        ' from ...".
                        If .RepeatCount <> 0 Then
                            If .RepeatCount Mod 60 = 0 Then
                                Me.lblSelected.Text = Me.lblSelected.Text & .RepeatCount / 60 & " hour(s)"
                            Else
                                Me.lblSelected.Text = Me.lblSelected.Text & .RepeatCount & " minute(s)"
                            End If
                        End If

                        Me.lblSelected.Text = Me.lblSelected.Text & " from "

                        ' The start time comes from RunDatePicker, not from the profile.
                        Me.lblSelected.Text = Me.lblSelected.Text & Me.FormatTimeOfDay(Me.RunDatePicker.Value)

                        ' The duration uses the same rule as the interval: 30 adds " for 30
                        ' minute(s)" and 180 adds " for 3 hour(s)".
                        If .RepeatDuration <> 0 Then
                            Me.lblSelected.Text = Me.lblSelected.Text & " for "
                            If .RepeatDuration Mod 60 = 0 Then
                                Me.lblSelected.Text = Me.lblSelected.Text & .RepeatDuration / 60 & " hour(s)"
                            Else
                                Me.lblSelected.Text = Me.lblSelected.Text & .RepeatDuration & " minute(s)"
                            End If
                        End If

                    Else
                        Me.lblSelected.Text = "At "

                        Me.lblSelected.Text = Me.lblSelected.Text & Me.FormatTimeOfDay(Me.RunDatePicker.Value)
                    End If
                End If

                ' ***** Generic messages for rest of options *****

                Select Case Me.cboScheduleTask.Text

                    ' ***** Daily Option *****

                    Case "Daily"
                        ' For example, "At 09:30 AM" followed by " every 3 days" when UDDay is 3,
                        ' or " every day" when it is 1 or less.
                        Me.lblSelected.Text = Me.lblSelected.Text & " every "

                        If Me.UDDay.Value <= 1 Then
                            Me.lblSelected.Text = Me.lblSelected.Text & "day"
                        Else
                            Me.lblSelected.Text = Me.lblSelected.Text & Me.UDDay.Value & " days"
                        End If

                        ' ***** Weekly Options *****

                    Case "Weekly"

                        strDays = ""

                        ' Each checked day adds the first three letters of its checkbox caption,
                        ' so "Monday" becomes "Mon".
                        If Me.chkday0.CheckState = CheckState.Checked Then strDays = strDays & VB.Left(Me.chkday0.Text, 3) & ", "
                        If Me.chkday1.CheckState = CheckState.Checked Then strDays = strDays & VB.Left(Me.chkday1.Text, 3) & ", "
                        If Me.chkday2.CheckState = CheckState.Checked Then strDays = strDays & VB.Left(Me.chkday2.Text, 3) & ", "
                        If Me.chkday3.CheckState = CheckState.Checked Then strDays = strDays & VB.Left(Me.chkday3.Text, 3) & ", "
                        If Me.chkday4.CheckState = CheckState.Checked Then strDays = strDays & VB.Left(Me.chkday4.Text, 3) & ", "
                        If Me.chkday5.CheckState = CheckState.Checked Then strDays = strDays & VB.Left(Me.chkday5.Text, 3) & ", "
                        If Me.chkday6.CheckState = CheckState.Checked Then strDays = strDays & VB.Left(Me.chkday6.Text, 3) & ", "

                        ' The trailing ", " is removed. If no day is checked, nothing is added for
                        ' the weekly schedule.
                        If Not String.IsNullOrEmpty(strDays) Then
                            strDays = VB.Left(strDays, Len(strDays) - 2)

                            Me.lblSelected.Text = Me.lblSelected.Text & " every " & strDays & " of every "

                            If Me.WeekUpDown.Value <= 1 Then
                                Me.lblSelected.Text = Me.lblSelected.Text & "week"
                            Else
                                Me.lblSelected.Text = Me.lblSelected.Text & Me.WeekUpDown.Value & " weeks"
                            End If
                        End If

                        ' ***** Monthly Options *****

                    Case "Monthly"

                        Me.lblSelected.Text = Me.lblSelected.Text & " on "

                        ' ***** Day based option *****

                        If Me.OptDay.Checked Then
                            Me.lblSelected.Text = Me.lblSelected.Text & "day " & Me.UDMonthDay.Value

                            ' ***** The, week and day based option *****

                        ElseIf Me.OptThe.Checked Then
                            ' With "First" in WeekComboBox and "Monday" in cboday, this adds "the
                            ' first Mon".
                            Me.lblSelected.Text = lblSelected.Text & "the " & VB.LCase(Me.WeekComboBox.Text) & " " & VB.Left(Me.cboday.Text, 3)
                        End If

                        ' ***** Check For Selected Months *****

                        strDays = "every month"
                        ' SelectedMonths is pipe-separated. Twelve entries (UBound 11) keep the
                        ' text "every month"; any other count lists the months.
                        selectedMonths = VB.Split(.SelectedMonths, "|")

                        If Not UBound(selectedMonths) = 11 Then

                            strDays = String.Empty

                            For intLoop = 0 To UBound(selectedMonths)
                                selectedMonths(intLoop) = Trim(selectedMonths(intLoop))
                                ' Each month is shortened to three letters with the first one
                                ' capitalised, so "january|march" becomes "Jan, Mar".
                                strDays = strDays & UCase(VB.Left(selectedMonths(intLoop), 1)) & LCase(Mid(selectedMonths(intLoop), 2, 2)) & ", "
                            Next intLoop

                            ' The guard stops the trim from running on an empty string.
                            If Not Len(strDays) = 0 Then
                                strDays = VB.Left(strDays, Len(strDays) - 2)
                            End If

                        End If

                        Me.lblSelected.Text = Me.lblSelected.Text & " of " & strDays

                        ' ***** Once Option (Custom Date Selection) *****

                    Case "Once"
                        ' A one-off run shows only its date and returns early, so the start and
                        ' end dates below are skipped.
                        Me.lblSelected.Text = Me.lblSelected.Text & " on " & Me.DtpOnce.Value.Date
                        Exit Sub

                        ' ***** For Rest Of The Options, Preceed Message With Run And Call It A Day *****

                    Case "At System startup"
                        ' These options replace any text built so far and return before the start
                        ' and end dates are added.
                        Me.lblSelected.Text = "Run at system startup"
                        Exit Sub

                    Case "At Logon"
                        Me.lblSelected.Text = "Run at user logon"
                        Exit Sub

                    Case "When idle"
                        Me.lblSelected.Text = "Run When idle"
                        Exit Sub

                End Select

                ' ***** Get Start And End Dates *****

                If Not String.IsNullOrEmpty(.StartDate) Then
                    ' StartDate is parsed with CDate under the current culture. A value that
                    ' cannot be parsed throws, which sends control to the Catch block.
                    Me.lblSelected.Text = Me.lblSelected.Text & ", starting " & FormatDateTime(CDate(.StartDate), DateFormat.GeneralDate)
                End If

                ' The end date appears only when the profile marks an end date as selected and the
                ' value is not empty.
                If .EndDateSelected Then
                    If Not String.IsNullOrEmpty(.EndDate) Then
                        Me.lblSelected.Text = Me.lblSelected.Text & " and ending " & FormatDateTime(CDate(.EndDate), DateFormat.GeneralDate)
                    End If
                End If

            End With

        Catch exp As Exception
            ' Inside a Catch block, Visual Basic fills Err from the caught exception, so the log
            ' gets its number and description.
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "preparelabel", "")
        End Try

    End Sub


    ''' <summary>
    ''' This function formats the given date in hh:mm am/pm format
    ''' </summary>
    ''' <param name="dtmTime"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FormatTimeOfDay(ByVal dtmTime As DateTime) As String

        ' ***** Declare Local Variables *****

        Dim hh As Short, mm As Short, d As String

        ' Hours 0 to 11 are AM and hours 12 to 23 are PM.
        hh = CShort(Hour(dtmTime))
        mm = Minute(dtmTime)
        d = VB.IIf(hh <= 11, " AM", " PM")

        ' Hours 13 to 23 drop by 12, so 14:05 becomes 02 with PM. Hour 12 stays 12 PM, and hour 0
        ' stays 00 AM.
        If hh > 12 Then hh = hh - 12

        ' ***** Prepare And Return String *****

        FormatTimeOfDay = VB6.Format(hh, "0#") & ":" & VB6.Format(mm, "0#") & " " & d

    End Function


    ''' <summary>
    ''' This function retrieves the list of object types which have custom reports
    ''' </summary>
    ''' <param name="strConnectionString"></param>
    ''' <param name="arrDomains"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function TryLoadReportObjectNames(ByVal strConnectionString As String, ByRef arrDomains() As String) As Boolean

        ' Any error jumps to Err_Handler, which logs it, sets the result to False and resumes at
        ' Exit_Here for cleanup.
        On Error GoTo Err_Handler

        ' ***** Declare Local Variables *****

        Dim dbConn As Object
        Dim dbRs As Object
        Dim index As Int16
        Dim bRetVal As Boolean

        ' Both objects start as Nothing so the cleanup at Exit_Here can tell which ones were
        ' opened.
        dbConn = Nothing
        dbRs = Nothing
        bRetVal = False

        ' ***** Open DB Connection *****

        If ReportFunctions.OpenConnection(dbConn, strConnectionString) Then

            ' ***** Get Back The List Of Object Types *****

            If ReportFunctions.OpenRecordSet(dbRs, "SELECT DISTINCT([Object Name]) FROM tblCustomReportMain WHERE [Obsolete] = 0", dbConn, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseClient, True) Then

                ' The client-side cursor makes RecordCount available before reading, which is why
                ' the array can be sized in one ReDim.
                If Not dbRs.EOF Then
                    ReDim arrDomains(dbRs.RecordCount - 1)

                    ' The index starts at -1 and stays negative when no rows are read, so the
                    ' function returns True only when at least one name was loaded.
                    index = -1

                    While Not dbRs.EOF
                        index = index + 1
                        arrDomains(index) = dbRs("Object Name").Value
                        dbRs.MoveNext()
                    End While
                End If

                ' An empty result leaves bRetVal False, even when the query itself succeeded.
                If Not index < 0 Then bRetVal = True

                ReportFunctions.CloseRecordset(dbRs, True)
            End If

            ReportFunctions.CloseConnection(dbConn)
        End If

' Both the normal path and the error path end here. The result is returned and any recordset or
' connection still referenced is closed.
Exit_Here:
        TryLoadReportObjectNames = bRetVal

        If Not dbRs Is Nothing Then ReportFunctions.CloseRecordset(dbRs, True)
        If Not dbConn Is Nothing Then ReportFunctions.CloseConnection(dbConn)

        Exit Function

Err_Handler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "GetADObjectNameForAvailableCustomReports", "")
        bRetVal = False
        Resume Exit_Here

    End Function


    ''' <summary>
    ''' This sub routine loads the object types which hold custom reports
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadAdObjectsToTree(ByRef tvwAD As Object)
        ' Errors are logged and then resume at Exit_Here, so a failure leaves the tree cleared or
        ' only partly filled.
        On Error GoTo Err_Handler

        ' ***** Declare Local Variables *****

        Dim i As Int16
        Dim uarrDomains() As String = Nothing
        Dim strDomain As String
        Dim strType As String

        ' ***** Clear Tree *****

        tvwAD.Nodes.Clear()

        ' ***** Get Back The List Of Object Types (Associated With Custom Reports) *****

        If TryLoadReportObjectNames(EVRENOManager60.Support.Common.CurrentPath("EVRENOCustom.src"), uarrDomains) Then

            ' The array stays Nothing when the query returned no rows.
            If Not IsNothing(uarrDomains) Then
                For i = LBound(uarrDomains) To UBound(uarrDomains)

                    strDomain = uarrDomains(i)
                    strType = String.Empty

                    ' Both sides are lowercased, so "user" and "User" match the same case. Names
                    ' not listed leave strType empty and are skipped below.
                    Select Case LCase(strDomain)
                        Case LCase("Domain")
                            strType = "Domain"

                        Case LCase("OrganizationalUnit")
                            strType = "Organizational Units"

                        Case LCase("ComputerAccount")
                            strType = "Computer Accounts"

                        Case LCase("Site")
                            strType = "Sites"

                        Case LCase("User")
                            strType = "Users"

                        Case LCase("Group")
                            strType = "Groups"

                        Case LCase("Contact")
                            strType = "Contacts"

                        Case LCase("GroupPolicyObject")
                            strType = "Group Policy Objects"

                        Case LCase("WMIFilter")
                            strType = "WMI Filters"

                        Case LCase("PasswordSettingsObject")
                            strType = "Password Settings Objects"

                        Case LCase("StarterGPO")
                            strType = "Starter GPOs"

                        Case LCase("ForeignSecurityPrincipal")
                            strType = "Foreign Security Principals"
                    End Select

                    If Not String.IsNullOrEmpty(strDomain) And Not String.IsNullOrEmpty(strType) Then
                        ' The node key is the lowercased class name and the text is the display
                        ' caption, so "User" becomes a node with key "user" and text "Users".
                        tvwAD.Nodes.Add(LCase(strDomain), strType)
                    End If

                Next i
            End If

        End If

Exit_Here:
        ' The array reference is dropped on both the normal path and the error path.
        If Not IsNothing(uarrDomains) Then
            uarrDomains = Nothing
        End If
        Exit Sub

Err_Handler:
        ' The error is logged and execution resumes at Exit_Here.
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "LoadADObjectsToTreeForCustomReports", "")
        Resume Exit_Here

    End Sub

#End Region

End Class
End Namespace
#End Region
