' Gathers Active Directory password-settings object data and turns large interval values into
' readable text for a report run that a processing dialog can cancel. LoadPasswordSettings reads
' window handles from the processing dialog and hands them, with the class's connection and report
' fields, to a late-bound reporting object that does the actual collection. FormatDuration
' converts a signed count of 100-nanosecond units into a days, hours, minutes and seconds string.
' RequestStop records a cancel raised by the dialog in a shared flag. Failures in both helpers are
' written to the log through AdHelper instead of being thrown.
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports EVRENOManager60


Namespace MelteRio
Partial Public Class ForeignSecurityPrincipal

#Region "***Variables***"

#End Region

#Region "***Methods***"

    ''' <summary>
    ''' Uses the instance fields for host, domain, credentials, report name, class name and report
    ''' database rather than its own arguments, so those fields must be set before it runs.
    ''' </summary>
    Private Sub LoadPasswordSettings(ByVal strReportDBName As String, ByVal strUserName As String)
        On Error GoTo Err_Handler

        Dim lngCancelButtonHWND As Integer
        Dim lngCancelHWND As Integer
        ' The dialog must already exist, because the cancel dialog, cancel button and both
        ' indicator handles all come from objProcessingDlg.
        lngCancelHWND = objProcessingDlg.GetCancelDialogHWND()

        lngCancelButtonHWND = objProcessingDlg.GetCancelButtonHWND()

        Dim lngReportItemIndicatorHWND As Integer
        Dim lngReportNameIndicatorHWND As Integer
        lngReportNameIndicatorHWND = objProcessingDlg.GetReportNameIndicatorHWND()

        lngReportItemIndicatorHWND = objProcessingDlg.GetReportItemIndicatorHWND()

        Dim objADReporting As Object
        ' Late binding means member names and argument order are checked only at run time, so a
        ' mismatch with the support component surfaces as an error handled below.
        objADReporting = CreateObject("EVRENO60Support.ADInfo")
        objADReporting.ErrorLogFileName = _errorLogFile
        objADReporting.GetADPasswordSettingsObjectInfo(_hostName, _
                                                       _domainName, _
                                                       _connectAsUser, _
                                                       _password, _
                                                       _reportName, _
                                                       _className, _
                                                       _reportDbName, _
                                                       lngCancelHWND, _
                                                       lngReportNameIndicatorHWND, _
                                                       lngReportItemIndicatorHWND, _
                                                       lngCancelButtonHWND)


ExitPoint:
        objADReporting = Nothing
        Exit Sub

' Logs the error and resumes at ExitPoint so the reporting object reference is still released.
Err_Handler:
        AdHelper.WriteToLog(Err.Number, Err.Description, "ForeignSecurityPrincipal", _
                             "GetPSODeletedObjects")
        Resume ExitPoint

    End Sub

    ''' <summary>
    ''' Returns True only when text was built; on the infinite marker or an error it returns False
    ''' and leaves the output empty.
    ''' </summary>
    Private Function FormatDuration(ByVal strDuration As Double, ByRef strDateInDurationFormat As String) As Boolean
        On Error GoTo Err_Handler

        FormatDuration = False
        strDateInDurationFormat = String.Empty
        Dim dblDaysAndTime As Double
        ' Scales 100-nanosecond units to seconds, and Abs makes negative inputs format the same as
        ' positive ones, so 36610000000 or -36610000000 gives 3661 seconds.
        dblDaysAndTime = System.Math.Abs(strDuration * 0.0000001)
        Dim dblDays As Double
        dblDays = Int(dblDaysAndTime / (24 * 60 * 60))
        If dblDays = 10675199 Then  'Equivalent to infinite duration time.
            Exit Function
        Else
            ' Each step removes the whole units already counted, so 3661 seconds yields 0 days, 1
            ' hour, 1 minute and 1 second.
            dblDaysAndTime = System.Math.Abs(dblDaysAndTime - 24 * 60 * 60 * dblDays)
            Dim dblHours As Double
            dblHours = Int(dblDaysAndTime / (60 * 60))
            dblDaysAndTime = System.Math.Abs(dblDaysAndTime - 60 * 60 * dblHours)
            Dim dblMinutes As Double
            dblMinutes = Int(dblDaysAndTime / 60)
            dblDaysAndTime = System.Math.Abs(dblDaysAndTime - 60 * dblMinutes)
            Dim dblSeconds As Double
            dblSeconds = Int(dblDaysAndTime)

            strDateInDurationFormat = dblDays & " Day(s), " & dblHours & " Hour(s), " & dblMinutes & " Minute(s), " & dblSeconds & " Second(s)"
            FormatDuration = True
        End If

ExitPoint:
        Exit Function

' Both outputs are reset before any work starts, so a failure part way through still leaves an
' empty string.
Err_Handler:
        AdHelper.WriteToLog(Err.Number, Err.Description, "ForeignSecurityPrincipal", _
                              "GetDateInDurationFormat")
        FormatDuration = False
        GoTo ExitPoint

    End Function

    ''' <summary>
    ''' Runs when the dialog raises its cancel event and only sets the flag.
    ''' </summary>
    Private Sub RequestStop() Handles objProcessingDlg.onReportCollectionCanceled
        _cancelRequested = True
    End Sub

#End Region
End Class
End Namespace
