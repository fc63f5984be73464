' Loads a built-in security report task's saved selections from the EVRENOSettings.src database,
' feeds the stored containers to the form's container manager, keeps the schedule up-down controls
' in range, and copies report parameters into ARKADBRRpt.ark. The three Set loaders each open
' their own connection, query one table filtered by [Task Name], fill the ByRef selection object,
' then close the recordset and connection. InitializeContainerInfoManager later reads the
' index-aligned ContainerDN and IncludeSubContainers arrays of the kind SetContainersDetails
' builds, taken from _reportInfo. Loader errors are written to the log and not rethrown, so the
' selection object keeps whatever values it held before the failure.
Imports System
Imports System.IO.Path
Imports System.Management
Imports System.String
Imports System.Data.OleDb
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports Microsoft.VisualBasic
Imports System.Security.Permissions
Imports Reporting.ReportFunctions
Imports Reporting.StartupHelpers
Imports Reporting.ReportConstants.CursorType
Imports Reporting.ReportConstants.LockType
Imports Reporting.ReportConstants.CursorLocation
Imports System.DirectoryServices
Imports EVRENOManager60.Support
Imports EVRENOManager60.Support.Common
Imports Microsoft.Win32
Imports System.Windows.Forms
Namespace Reporting
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form


#Region " Builtin Security Report Selection "

#End Region

#Region "Builtin Security Report Details"

    ''' <summary>
    ''' Copies the task's row from tblBrSecurityRptDetails into the selection object. Each pass of
    ''' the loop overwrites the same fields, so if several rows match, the last row read wins. If no
    ''' row matches, nothing is changed.
    ''' </summary>
    Private Sub SetBuiltinSecurityDetails(ByVal pTaskName As String, _
                                           ByRef pBuiltinSecurityRptSelInfo As EVRENOManager60.BuiltinSecurityReportSelInfo)
        Dim oSourceConnection As Object = Nothing
        Dim oSourceRecordSet As Object = Nothing
        Dim arrObjectName As Object
        Dim arrFieldName As Object
        Dim strMDBFilePath As String
        ' Used with RemoveEmptyEntries below, so stored text such as "a,,b," splits into just
        ' {"a","b"}.
        Dim arrSplitChar(0) As Char
        arrSplitChar(0) = ","
        Try
            strMDBFilePath = "EVRENOSettings.src"
            If OpenConnection(oSourceConnection, CurrentPath(strMDBFilePath)) Then
                ' A forward-only, read-only server cursor is enough because the rows are read once
                ' in order and no row count is needed.
                If OpenRecordSet(oSourceRecordSet, "Select * From tblBrSecurityRptDetails WHERE [Task Name]=" & Quotes(pTaskName), oSourceConnection, adOpenForwardOnly, adLockReadOnly, adUseServer, True) Then
                    While Not oSourceRecordSet.EOF
                        pBuiltinSecurityRptSelInfo.ReportName = oSourceRecordSet("Report Name").Value
                        pBuiltinSecurityRptSelInfo.ReportID = oSourceRecordSet("Report ID").Value
                        pBuiltinSecurityRptSelInfo.ReportType = oSourceRecordSet("Report Template ID").Value
                        ' Object Name and Field Names are kept as comma-separated text. For
                        ' example, "user,group" becomes a two-element array. A DBNull value
                        ' becomes an empty string through ToString, which gives a zero-length
                        ' array.
                        arrObjectName = oSourceRecordSet("Object Name").Value.ToString().Split(arrSplitChar, StringSplitOptions.RemoveEmptyEntries)
                        pBuiltinSecurityRptSelInfo.ADObjectName = arrObjectName
                        arrFieldName = oSourceRecordSet("Field Names").Value.ToString().Split(arrSplitChar, StringSplitOptions.RemoveEmptyEntries)
                        pBuiltinSecurityRptSelInfo.FieldName = arrFieldName
                        pBuiltinSecurityRptSelInfo.HostName = oSourceRecordSet("Host Name").Value
                        pBuiltinSecurityRptSelInfo.DomainName = oSourceRecordSet("Domain Name").Value
                        pBuiltinSecurityRptSelInfo.DomainScanOption = oSourceRecordSet("Scan Option").Value
                        oSourceRecordSet.MoveNext()
                    End While
                    ' Closing sits inside the If, so a recordset is closed only when OpenRecordSet
                    ' reported success.
                    CloseRecordset(oSourceRecordSet, True)
                End If
                CloseConnection(oSourceConnection)
            End If
        Catch MyException As Exception
            ' After logging, both objects are closed here as well, because an exception can skip
            ' the normal close calls inside the Try.
            WriteToLog(Err.Number, MyException.Message, "frmPowerExport", "SetBuiltinSecurityDetails", "")
            CloseRecordset(oSourceRecordSet, True)
            CloseConnection(oSourceConnection)
        Finally
            oSourceConnection = Nothing
            oSourceRecordSet = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Collects the Account Name of every row for the task into one array on AccountName, in the
    ''' order the rows are read.
    ''' </summary>
    Private Sub SetBuiltinSecurityAccount(ByVal pTaskName As String, _
                                           ByRef pBuiltinSecurityRptSelInfo As EVRENOManager60.BuiltinSecurityReportSelInfo)
        Dim oSourceConnection As Object = Nothing
        Dim oSourceRecordSet As Object = Nothing
        Dim iACountIdx As Short
        Dim strMDBFilePath As String
        Try
            strMDBFilePath = "EVRENOSettings.src"
            If OpenConnection(oSourceConnection, CurrentPath(strMDBFilePath)) Then
                ' A client-side cursor is used here, unlike in SetBuiltinSecurityDetails, because
                ' the array below is sized from RecordCount. ADO commonly reports -1 for
                ' RecordCount on a forward-only server cursor.
                If OpenRecordSet(oSourceRecordSet, "Select * From tblBRSecurityRptADUserList WHERE [Task Name]=" & Quotes(pTaskName), oSourceConnection, adOpenForwardOnly, adLockReadOnly, adUseClient, True) Then
                    ' With no matching rows, AccountName is left as it was rather than set to an
                    ' empty array.
                    If Not oSourceRecordSet.EOF Then
                        iACountIdx = 0
                        ' The upper bound is RecordCount - 1, so three rows give indexes 0 to 2,
                        ' and the loop fills every slot exactly once.
                        Dim arrAllAccounts(CInt(oSourceRecordSet.RecordCount - 1)) As Object
                        While Not oSourceRecordSet.EOF
                            arrAllAccounts(iACountIdx) = Nvl(oSourceRecordSet("Account Name").Value, "")
                            ' iACountIdx is a Short, so an index past 32767 overflows and lands in
                            ' the Catch block.
                            iACountIdx = iACountIdx + 1
                            oSourceRecordSet.MoveNext()
                        End While

                        pBuiltinSecurityRptSelInfo.AccountName = arrAllAccounts
                    End If
                    CloseRecordset(oSourceRecordSet, True)
                End If
                CloseConnection(oSourceConnection)
            End If
        Catch MyException As Exception
            WriteToLog(Err.Number, MyException.Message, "frmPowerExport", "SetBuiltinSecurityAccount", "")

        Finally
            oSourceConnection = Nothing
            oSourceRecordSet = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds three parallel arrays from tblBRSecurityRptADContainerList. The same index in each
    ''' array describes the same container row: its DN, its level and its include-subcontainers
    ''' flag.
    ''' </summary>
    Private Sub SetContainersDetails(ByVal pTaskName As String, _
                                       ByRef pBuiltinSecurityRptSelInfo As EVRENOManager60.BuiltinSecurityReportSelInfo)
        Dim oSourceConnection As Object = Nothing
        Dim oSourceRecordSet As Object = Nothing
        Dim iACountIdx As Short
        Dim strMDBFilePath As String
        Try
            strMDBFilePath = "EVRENOSettings.src"
            If OpenConnection(oSourceConnection, CurrentPath(strMDBFilePath)) Then
                If OpenRecordSet(oSourceRecordSet, "Select * From tblBRSecurityRptADContainerList WHERE [Task Name]=" & Quotes(pTaskName), oSourceConnection, adOpenForwardOnly, adLockReadOnly, adUseClient, True) Then
                    If Not oSourceRecordSet.EOF Then
                        iACountIdx = 0
                        ' All three arrays share one upper bound taken from RecordCount, which is
                        ' why the client-side cursor is needed again.
                        Dim arrAllContainerDN(CInt(oSourceRecordSet.RecordCount - 1)) As Object
                        Dim arrAllIncludeSubContainer(CInt(oSourceRecordSet.RecordCount - 1)) As Object
                        Dim arrAllContainerLevel(CInt(oSourceRecordSet.RecordCount - 1)) As Object
                        While Not oSourceRecordSet.EOF
                            arrAllContainerDN(iACountIdx) = oSourceRecordSet("Container DN").value
                            arrAllContainerLevel(iACountIdx) = oSourceRecordSet("Container Level").value
                            arrAllIncludeSubContainer(iACountIdx) = oSourceRecordSet("Include SubContainers").value
                            iACountIdx = iACountIdx + 1
                            oSourceRecordSet.MoveNext()
                        End While

                        ' These arrays are assigned only when at least one row exists. On no rows,
                        ' the previous contents of ContainerDN, ContainerLevel and
                        ' IncludeSubContainers remain.
                        pBuiltinSecurityRptSelInfo.ContainerDN = arrAllContainerDN
                        pBuiltinSecurityRptSelInfo.ContainerLevel = arrAllContainerLevel
                        pBuiltinSecurityRptSelInfo.IncludeSubContainers = arrAllIncludeSubContainer
                    End If
                    CloseRecordset(oSourceRecordSet, True)
                End If
                CloseConnection(oSourceConnection)
            End If
        Catch MyException As Exception
            WriteToLog(Err.Number, MyException.Message, "frmPowerExport", "SetContainersDetails", "")
        Finally
            oSourceConnection = Nothing
            oSourceRecordSet = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Registers one ContainerInfo with _containerManager for each entry of
    ''' _reportInfo.ContainerDN. Every entry gets the single report-wide DomainName. Nothing happens
    ''' when _reportInfo or its ContainerDN array is Nothing.
    ''' </summary>
    Private Sub InitializeContainerInfoManager()
        Dim iACountIdx As Short
        Dim DBCon As Object = Nothing
        Dim oContainerInfo As EVRENOManager60.Support.ContainerInfo
        Dim RS As Object = Nothing
        Dim ContainerDNs As String
        Try
            If Not _reportInfo Is Nothing Then
                If Not _reportInfo.ContainerDN Is Nothing Then
                    ' UBound of ContainerDN drives the loop, so IncludeSubContainers must have at
                    ' least as many entries. SetContainersDetails builds the two arrays together,
                    ' so their lengths match.
                    For iACountIdx = 0 To UBound(_reportInfo.ContainerDN)
                        ' A fresh ContainerInfo is created on each pass, so each entry added to
                        ' the manager is a separate object.
                        oContainerInfo = New EVRENOManager60.Support.ContainerInfo
                        ContainerDNs = _reportInfo.ContainerDN(iACountIdx)
                        oContainerInfo.DistinguishedName = ContainerDNs
                        oContainerInfo.DomainName = _reportInfo.DomainName
                        ' Any nonzero stored flag means include. For example, -1 or 1 gives True,
                        ' and 0 gives False.
                        If CShort(_reportInfo.IncludeSubContainers(iACountIdx)) <> 0 Then
                            oContainerInfo.IncludeSubContainers = True
                        Else
                            oContainerInfo.IncludeSubContainers = False
                        End If
                        _containerManager.AddContainerInfo(oContainerInfo)

                        oContainerInfo = Nothing
                    Next
                End If
            End If
        Catch ex As Exception
            ' This block logs Err.Description rather than the caught exception's message.
            WriteToLog(Err.Number, Err.Description, "frmPowerExport", "InitializeContainerInfoManager", "")
        Finally
            CloseRecordset(RS, True)
            CloseConnection(DBCon)
            oContainerInfo = Nothing
        End Try

    End Sub

#End Region



    ''' <summary>
    ''' On leaving the control, an emptied edit box (Controls(1) of the NumericUpDown) is refilled
    ''' with Minimum. Value is also reset, so the displayed text and Value agree again.
    ''' </summary>
    Private Sub DayUpDownLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDDay.Leave
        If String.IsNullOrEmpty(UDDay.Controls(1).Text) Then
            UDDay.Controls(1).Text = UDDay.Minimum
            UDDay.Value = UDDay.Minimum
        End If
    End Sub


    ''' <summary>
    ''' Despite its name, this handler runs on ValueChanged. A value of 0 or less is set to 1. That
    ''' assignment raises ValueChanged again, and the Else branch on that second call refreshes the
    ''' summary.
    ''' </summary>
    Private Sub DayUpDownValidated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDDay.ValueChanged
        If UDDay.Value <= 0 Then
            UDDay.Value = 1
        Else
            UpdateSummaryLabel()
        End If
    End Sub

    Private Sub MinuteUpDownLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDMin.Leave
        If String.IsNullOrEmpty(UDMin.Controls(1).Text) Then
            UDMin.Controls(1).Text = UDMin.Minimum
            UDMin.Value = UDMin.Minimum
        End If

    End Sub

    ''' <summary>
    ''' Non-positive minutes fall back to 10 rather than to 1. The re-raised ValueChanged then
    ''' updates the summary.
    ''' </summary>
    Private Sub MinuteUpDownValidated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDMin.ValueChanged
        If UDMin.Value <= 0 Then
            UDMin.Value = 10
        Else
            UpdateSummaryLabel()
        End If
    End Sub

    Private Sub MonthDayUpDownLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDMonthDay.Leave
        If String.IsNullOrEmpty(UDMonthDay.Controls(1).Text) Then
            UDMonthDay.Controls(1).Text = UDMonthDay.Minimum
            UDMonthDay.Value = UDMonthDay.Minimum
        End If
    End Sub
    ''' <summary>
    ''' The string "1" is converted implicitly to the control's Decimal Value. In the Else branch, a
    ''' value above Maximum triggers a warning and is clamped before the summary is refreshed.
    ''' </summary>
    Private Sub MonthDayUpDownValidated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDMonthDay.ValueChanged
        If UDMonthDay.Value <= 0 Then
            UDMonthDay.Value = "1"
        Else
            If UDMonthDay.Value > UDMonthDay.Maximum Then
                ' The message text names 31 as the limit, independently of the control's actual
                ' Maximum.
                MsgBox("The day of the month specified is greater than the maximum value allowed. It will be set to the maximum value(31).", _
                       MsgBoxStyle.Exclamation, "EVRENO")
                UDMonthDay.Value = UDMonthDay.Maximum
            End If
            UpdateSummaryLabel()
        End If
    End Sub

    Private Sub WeekUpDownLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WeekUpDown.Leave
        If String.IsNullOrEmpty(WeekUpDown.Controls(1).Text) Then
            WeekUpDown.Controls(1).Text = WeekUpDown.Minimum
            WeekUpDown.Value = WeekUpDown.Minimum
        End If

    End Sub

    ''' <summary>
    ''' Same rule as the day control: non-positive values become 1, and the re-raised event
    ''' refreshes the summary.
    ''' </summary>
    Private Sub WeekUpDownValidated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WeekUpDown.ValueChanged
        If WeekUpDown.Value <= 0 Then
            WeekUpDown.Value = "1"
        Else
            UpdateSummaryLabel()
        End If
    End Sub


    ''' <summary>
    ''' Copies each stored parameter of a parameterized built-in report from EVRENOSettings.src into
    ''' ARKADBRRpt.ark under pTaskName. It also sets ParameterInfo to a short description in
    ''' parentheses.
    ''' </summary>
    Private Sub SetReportParameterInfo(ByRef pIDBuiltinReportSetting As Object, ByVal pTaskName As String)
        Dim BuiltinReportID As String
        Dim ParameterType As Short
        Dim aReportType As Short
        Dim aParameterValue As Object
        Dim dtParamFromValue, dtParamToValue As DateTime
        ' Only parameterized reports are handled. ParameterType 1 is a From/To date pair, 2 is a
        ' single "N" value and 3 is a container name. Any other type leaves ParameterInfo
        ' unchanged.
        If Not IsNothing(pIDBuiltinReportSetting) Then
            If pIDBuiltinReportSetting.IsParameterized Then
                BuiltinReportID = pIDBuiltinReportSetting.ReportID
                ParameterType = pIDBuiltinReportSetting.ReportItemParameterType
                Select Case ParameterType

                    Case 1
                        ' The value is read under gTaskSettings.TaskName but stored under
                        ' pTaskName, so the current task's setting is copied to the target task.
                        ' It is stored even when the load found nothing and the value is Nothing.
                        Call LoadReportParameter(gTaskSettings.TaskName, CurrentPath("EVRENOSettings.src"), BuiltinReportID, PARAMETER_NAME_FROM, aReportType, aParameterValue)
                        Call StoreBuiltinReportParamValue(gTaskSettings.TaskName, CurrentPath("ARKADBRRpt.ark"), BuiltinReportID, pTaskName, PARAMETER_NAME_FROM, aReportType, aParameterValue)

                        If Not IsNothing(aParameterValue) Then

                            ' The stored value is an ANSI-format date string. CStr then formats
                            ' the resulting DateTime with the current culture for display.
                            dtParamFromValue = ConvertANSIDateStringToDate(aParameterValue, False)
                            Dim ParamInfo As String = PARAMETER_NAME_FROM + Space(1) + CStr(dtParamFromValue)

                            'Fetch the "To" param only if the From param exists
                            Call LoadReportParameter(gTaskSettings.TaskName, CurrentPath("EVRENOSettings.src"), BuiltinReportID, PARAMETER_NAME_TO, aReportType, aParameterValue)
                            ' LoadReportParameter resets aParameterValue to Nothing first, so a
                            ' missing To row cannot reuse the From value loaded earlier.
                            Call StoreBuiltinReportParamValue(gTaskSettings.TaskName, CurrentPath("ARKADBRRpt.ark"), BuiltinReportID, pTaskName, PARAMETER_NAME_TO, aReportType, aParameterValue)
                            If Not IsNothing(aParameterValue) Then
                                dtParamToValue = ConvertANSIDateStringToDate(aParameterValue, False)
                                ' The result has the form "(" + FROM + " " + fromDate + " " + TO +
                                ' " " + toDate + ")". The To part is omitted when no To value is
                                ' stored.
                                ParamInfo = ParamInfo + Space(1) + PARAMETER_NAME_TO + Space(1) + CStr(dtParamToValue)
                            End If

                            If Not String.IsNullOrEmpty(ParamInfo) Then
                                pIDBuiltinReportSetting.ParameterInfo() = "(" + ParamInfo + ")"
                            End If

                        End If


                    Case 2
                        Call LoadReportParameter(gTaskSettings.TaskName, CurrentPath("EVRENOSettings.src"), BuiltinReportID, "N", aReportType, aParameterValue)
                        Call StoreBuiltinReportParamValue(gTaskSettings.TaskName, CurrentPath("ARKADBRRpt.ark"), BuiltinReportID, pTaskName, "N", aReportType, aParameterValue)
                        If Not IsNothing(aParameterValue) Then
                            Dim ParamInfo As String
                            ' For example, a stored value of 5 yields ParameterInfo "(N = 5)".
                            ParamInfo = "N" & " = " & aParameterValue

                            pIDBuiltinReportSetting.ParameterInfo() = "(" + ParamInfo + ")"
                        End If


                    Case 3
                        Call LoadReportParameter(gTaskSettings.TaskName, CurrentPath("EVRENOSettings.src"), BuiltinReportID, "Container Name", aReportType, aParameterValue)
                        Call StoreBuiltinReportParamValue(gTaskSettings.TaskName, CurrentPath("ARKADBRRpt.ark"), BuiltinReportID, pTaskName, "Container Name", aReportType, aParameterValue)
                        Dim ParamInfo As String
                        ' Unlike types 1 and 2, type 3 always sets ParameterInfo. A missing or
                        ' empty container name is shown as "Not Specified" instead of being
                        ' skipped.
                        If Not String.IsNullOrEmpty(aParameterValue) Then
                            ParamInfo = "Container Name" + " = " + ReportFunctions.Quotes(aParameterValue)
                        Else
                            ParamInfo = "Container Name" + " = " + "Not Specified"
                        End If

                        pIDBuiltinReportSetting.ParameterInfo() = "(" + ParamInfo + ")"

                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads at most one matching row, the first one returned. If the connection or query fails, or
    ''' no row matches, aParamValue stays Nothing and aParamType keeps the caller's value.
    ''' </summary>
    Private Sub LoadReportParameter(ByVal pTaskName As String, ByVal aSettingDB As String, ByVal pBuiltinReportID As String, ByVal pParamName As String, _
                                ByRef aParamType As Short, ByRef aParamValue As Object)
        'fetches the built-in report setting info based on the ID and Param Name
        aParamValue = Nothing
        Dim objConn As Object = Nothing
        Dim pSetRecordSet As Object = Nothing

        If OpenConnection(objConn, aSettingDB) Then
            If OpenRecordSet(pSetRecordSet, "SELECT [Parameter Type], [Parameter Value] FROM [tblBuiltinReportSettings] WHERE [Task Name] = " & Quotes(pTaskName) _
                                & " AND [Report ID] = " & Quotes(pBuiltinReportID) & " AND [Parameter Name] = " & Quotes(pParamName), objConn, adOpenForwardOnly, adLockOptimistic, adUseServer, True) Then
                ' A matching row sets both ByRef outputs. The caller then passes them straight to
                ' StoreBuiltinReportParamValue.
                If Not pSetRecordSet.EOF Then
                    aParamType = pSetRecordSet("Parameter Type").value
                    aParamValue = pSetRecordSet("Parameter Value").value
                End If
                CloseRecordset(pSetRecordSet, True)
            End If
            CloseConnection(objConn)
        End If

    End Sub


End Class
End Namespace
