' Copies the current report selections into a temporary schedule database and resets the schedule
' controls to their defaults. For each direct child of each top-level FolderTree node, the child's
' stored field values, and its parameter values when _parameterCache has an entry for it, are read
' from ARKADBRRpt.ark. They are written as rows into tblBuiltinReportFields and
' tblBuiltinReportSettings of EVRENOTmpScheduleInfo.ark, tagged with the selected task name. Both
' save routines empty their table before writing, so each call replaces the earlier snapshot
' instead of adding to it. Failures are logged and any open recordset and connection are closed,
' so callers get no error back.
Imports EVRENOManager60.Support

Namespace Reporting
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form
	
#Region "Constants"
	
#End Region

#Region "Save ARKADBRRpt.ark Settings"

    ''' <summary>
    ''' Each row gets the top-level node's Name as "Object Name" and the child's Name as "Report
    ''' ID". Grandchildren are never visited.
    ''' </summary>
    Private Sub SaveFieldSettings(ByVal SelectedSchedule As String)
		
		' The counters are Int16, so a node count above the Int16 range would overflow when the
		' loop bound is converted; the Catch block would then log it and stop the save.
		Dim ParentNodeCounter, ColCounter As Int16
		' Despite its name, this holds the ADO connection that OpenConnection fills by reference;
		' Execute and CloseConnection are called on it.
		Dim oParentNode As Object = Nothing
		Dim sStoreFieldsValue As String = String.Empty
		Dim oRecordset As Object = Nothing
		
		Try
			
			Const DB_FILE_NAME As String = "EVRENOTmpScheduleInfo.ark"
			
			' When the connection cannot be opened the method ends silently: nothing is deleted or
			' written, and nothing is logged.
			Dim bRecordSetOpenedSuccessfully As Boolean = ReportFunctions.OpenConnection(oParentNode, Common.CurrentPath(DB_FILE_NAME))
			If bRecordSetOpenedSuccessfully = True Then
				' Every existing row is removed before the recordset opens, so if OpenRecordSet
				' then fails the table is left empty rather than holding the old snapshot.
				oParentNode.Execute("Delete from tblBuiltinReportFields", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
				' The condition 1=2 never matches, so the recordset opens with no rows; it is used
				' only as a target for AddNew. The optimistic lock allows the new rows to be
				' written.
				bRecordSetOpenedSuccessfully = ReportFunctions.OpenRecordSet(oRecordset, "Select * from tblBuiltinReportFields where 1=2", oParentNode, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True)
				If bRecordSetOpenedSuccessfully = True Then
					' Top-level nodes with no children are skipped by the count check.
					For ParentNodeCounter = 0 To FolderTree.Nodes.Count - 1
						If FolderTree.Nodes.Item(ParentNodeCounter).GetNodeCount(False) <> 0 Then
							For ColCounter = 0 To FolderTree.Nodes.Item(ParentNodeCounter).GetNodeCount(False) - 1
								
								Dim oReportParameter As Object
								Dim sControlName As String = FolderTree.Nodes.Item(ParentNodeCounter).Name
								Dim sCheckedNodeKey As String = FolderTree.Nodes.Item(ParentNodeCounter).Nodes.Item(ColCounter).Name
								oReportParameter = _parameterCache(sCheckedNodeKey)
								' Reset before each lookup in case the lookup leaves the value
								' unassigned.
								sStoreFieldsValue = String.Empty
								ReportFunctions.GetBRItemFieldsValue(Common.CurrentPath("ARKADBRRpt.ark"), sCheckedNodeKey, sControlName, sStoreFieldsValue)
								' Unlike the parameter routine, this test only rejects Nothing: an
								' empty string still passes, so a row is written for it.
								If IsNothing(sStoreFieldsValue) = False Then
									' Each AddNew and Update pair commits one row per child node,
									' linked to the schedule through "Task Name".
									oRecordset.AddNew()
                                    oRecordset.Item("Object Name") = sControlName
                                    oRecordset.Item("Report ID") = sCheckedNodeKey
                                    oRecordset.Item("Task Name") = SelectedSchedule
                                    oRecordset.Item("Fields Value") = sStoreFieldsValue
                                    oRecordset.Update()
                                End If
                            Next
                        End If
                    Next
                    ' The recordset is closed only on the path where it opened; the connection
                    ' below is closed in either case.
                    Call ReportFunctions.CloseRecordset(oRecordset, True)
                End If
                Call ReportFunctions.CloseConnection(oParentNode)
            End If

            ' Finally still runs after Exit Sub. It only drops the references; closing happens
            ' on the success path above or in the Catch block.
            Exit Sub
        Catch excep As Exception
            ' The log labels differ from this method's name; log readers search for them as
            ' written. Cleanup then closes only the objects that were actually created.
            StartupHelpers.WriteToLog(Err.Number, excep.Message, "frmPowerExport", "SaveBrFieldsSettings", "")
            If oRecordset IsNot Nothing Then Call ReportFunctions.CloseRecordset(oRecordset, True)
            If oParentNode IsNot Nothing Then Call ReportFunctions.CloseConnection(oParentNode)
        Finally
            oRecordset = Nothing
            oParentNode = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Writes one tblBuiltinReportSettings row per recognised parameter name whose stored value is
    ''' non-empty, for child nodes that are in _parameterCache and report IsParameterized. Parameter
    ''' types other than the three handled below produce no rows.
    ''' </summary>
    Private Sub SaveParameterSettings(ByVal SelectedSchedule As String, ByVal reportType As EVRENOManager60.Support.Common.ReportTypeEnum)

        Dim paramCount As Integer
        ' Filled by each GetBRItemParamValueFromDB call and written unchanged to "Parameter Type".
        Dim paramType As Short
        Dim parentNodeCounter As Int16
        Dim colCounter As Int16
        Dim oParamTypeEnum As ReportConstants.ParamType
        Dim oReportParameter As Object
        Dim vParamName As Object
        Dim sParamValue As String = String.Empty
        Dim sCheckedNodeKey As String
        Dim sControlName As String
        Dim oConnection As Object = Nothing
        Dim oRecordSet As Object = Nothing

        Try
            Const DbfILeNAme As String = "EVRENOTmpScheduleInfo.ark"

            Dim successFlag As Boolean
            successFlag = ReportFunctions.OpenConnection(oConnection, Common.CurrentPath(DbfILeNAme))
            If successFlag Then
                ' Clears the previous snapshot, just as the field routine does for its own table.
                oConnection.Execute("Delete from tblBuiltinReportSettings", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                ' An always-false filter again gives an empty, writable recordset used only for
                ' AddNew.
                successFlag = ReportFunctions.OpenRecordSet(oRecordSet, "Select * from tblBuiltinReportSettings where 1=2", oConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True)
                If successFlag Then
                    For parentNodeCounter = 0 To FolderTree.Nodes.Count - 1
                        If FolderTree.Nodes.Item(parentNodeCounter).GetNodeCount(False) <> 0 Then
                            For colCounter = 0 To FolderTree.Nodes.Item(parentNodeCounter).GetNodeCount(False) - 1
                                sControlName = FolderTree.Nodes.Item(parentNodeCounter).Name
                                sCheckedNodeKey = FolderTree.Nodes.Item(parentNodeCounter).Nodes.Item(colCounter).Name

                                oReportParameter = _parameterCache(sCheckedNodeKey)
                                If oReportParameter IsNot Nothing Then ' To get only those items which are there in private collection which has all the settings(types of each report fields)
                                    ' successFlag is reused here for IsParameterized. Cleanup does
                                    ' not read it, because the recordset and connection are closed
                                    ' unconditionally after the loops.
                                    successFlag = oReportParameter.IsParameterized
                                    If successFlag Then
                                        oParamTypeEnum = oReportParameter.ReportItemParameterType
                                        ' ParameterName is treated as an array; UBound on
                                        ' dimension 1 gives its last index for the loops below.
                                        vParamName = oReportParameter.ParameterName

                                        ' Each name in the array is matched; only "From" and "To"
                                        ' produce rows. For example, names {"From","To"} with a
                                        ' stored From value and an empty To value give a single
                                        ' "From" row.
                                        If oParamTypeEnum = ReportConstants.ParamType.ParamTypeDateRangePeriod Then ' Date range period
                                            For paramCount = 0 To UBound(vParamName, 1)
                                                Select Case vParamName(paramCount)
                                                    Case PARAMETER_NAME_FROM ' "From" indicates the starting date of the valid date range period.
                                                        ReportFunctions.GetBRItemParamValueFromDB(Common.CurrentPath("ARKADBRRpt.ark"), sCheckedNodeKey, PARAMETER_NAME_FROM, paramType, sParamValue)
                                                        If Not String.IsNullOrEmpty(sParamValue) Then
                                                            oRecordSet.AddNew()
                                                            oRecordSet.Item("Object Name") = sControlName ' frame name
                                                            oRecordSet.Item("Report ID") = sCheckedNodeKey ' node key
                                                            oRecordSet.Item("Task Name") = SelectedSchedule
                                                            ' Every row written by this method uses "Report
                                                            ' Index" 0.
                                                            oRecordSet.Item("Report Index") = 0
                                                            oRecordSet.Item("Parameter Name") = PARAMETER_NAME_FROM ' for range tbpar controls: "From" field.
                                                            oRecordSet.Item("Parameter Type") = paramType
                                                            oRecordSet.Item("Parameter Value") = sParamValue
                                                            oRecordSet.Update()
                                                        End If

                                                    Case PARAMETER_NAME_TO ' "To" indicates the Ending date of the valid date range period.
                                                        ReportFunctions.GetBRItemParamValueFromDB(Common.CurrentPath("ARKADBRRpt.ark"), sCheckedNodeKey, PARAMETER_NAME_TO, paramType, sParamValue)
                                                        If Not String.IsNullOrEmpty(sParamValue) Then
                                                            oRecordSet.AddNew()
                                                            oRecordSet.Item("Object Name") = sControlName ' frame name
                                                            oRecordSet.Item("Report ID") = sCheckedNodeKey ' node key
                                                            oRecordSet.Item("Task Name") = SelectedSchedule
                                                            oRecordSet.Item("Report Index") = 0
                                                            oRecordSet.Item("Parameter Name") = PARAMETER_NAME_TO ' for range tbpar controls: "To" field.
                                                            oRecordSet.Item("Parameter Type") = paramType
                                                            oRecordSet.Item("Parameter Value") = sParamValue
                                                            oRecordSet.Update()
                                                        End If
                                                End Select
                                            Next

                                        ElseIf oParamTypeEnum = ReportConstants.ParamType.ParamTypeNumericSingleValued Then
                                            ' For a numeric single value, only the first name is
                                            ' checked, and it must be exactly "N"; otherwise no
                                            ' row is written for this node.
                                            If vParamName(0) = "N" Then
                                                ReportFunctions.GetBRItemParamValueFromDB(Common.CurrentPath("ARKADBRRpt.ark"), sCheckedNodeKey, "N", paramType, sParamValue)

                                                If Not String.IsNullOrEmpty(sParamValue) Then
                                                    oRecordSet.AddNew()
                                                    oRecordSet.Item("Object Name") = sControlName ' frame name
                                                    oRecordSet.Item("Report ID") = sCheckedNodeKey ' node key
                                                    oRecordSet.Item("Task Name") = SelectedSchedule
                                                    oRecordSet.Item("Report Index") = 0
                                                    oRecordSet.Item("Parameter Name") = "N"
                                                    oRecordSet.Item("Parameter Type") = paramType
                                                    oRecordSet.Item("Parameter Value") = sParamValue
                                                    oRecordSet.Update()
                                                End If
                                            End If

                                        ElseIf oParamTypeEnum = ReportConstants.ParamType.ParamTypeStringContainerSelection Then ' include containers
                                            ' Container selection can give up to two rows per
                                            ' node: the container name and the
                                            ' include-subcontainers setting, each only when its
                                            ' stored value is non-empty.
                                            For paramCount = 0 To UBound(vParamName, 1)
                                                Select Case vParamName(paramCount)
                                                    Case "Container Name"
                                                        ReportFunctions.GetBRItemParamValueFromDB(Common.CurrentPath("ARKADBRRpt.ark"), sCheckedNodeKey, "Container Name", paramType, sParamValue)
                                                        If Not String.IsNullOrEmpty(sParamValue) Then
                                                            oRecordSet.AddNew()
                                                            oRecordSet.Item("Object Name") = sControlName ' frame name
                                                            oRecordSet.Item("Report ID") = sCheckedNodeKey ' node key
                                                            oRecordSet.Item("Task Name") = SelectedSchedule
                                                            oRecordSet.Item("Report Index") = 0
                                                            oRecordSet.Item("Parameter Name") = "Container Name" ' name of control
                                                            oRecordSet.Item("Parameter Type") = paramType
                                                            oRecordSet.Item("Parameter Value") = sParamValue
                                                            oRecordSet.Update()
                                                        End If

                                                    Case "Includesubcontainers"
                                                        ReportFunctions.GetBRItemParamValueFromDB(Common.CurrentPath("ARKADBRRpt.ark"), sCheckedNodeKey, "Includesubcontainers", paramType, sParamValue)
                                                        If Not String.IsNullOrEmpty(sParamValue) Then
                                                            oRecordSet.AddNew()
                                                            oRecordSet.Item("Object Name") = sControlName ' frame name
                                                            oRecordSet.Item("Report ID") = sCheckedNodeKey ' node key
                                                            oRecordSet.Item("Task Name") = SelectedSchedule
                                                            oRecordSet.Item("Report Index") = 0
                                                            oRecordSet.Item("Parameter Name") = "Includesubcontainers" ' name of control
                                                            oRecordSet.Item("Parameter Type") = paramType
                                                            oRecordSet.Item("Parameter Value") = sParamValue
                                                            oRecordSet.Update()
                                                        End If
                                                End Select
                                            Next

                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                    ' Reached only when the recordset opened. The connection is closed on the next
                    ' step whether or not the recordset opened.
                    Call ReportFunctions.CloseRecordset(oRecordSet, True)
                End If
                Call ReportFunctions.CloseConnection(oConnection)
            End If
            Exit Sub

        Catch ex As Exception
            ' The log labels do not match this method's name; they are kept as they are so
            ' existing log entries stay searchable.
            StartupHelpers.WriteToLog(Err.Number, ex.Message, "frmPowerExport", "SaveBRParametersSettingsInDB", "")
            If oRecordSet IsNot Nothing Then Call ReportFunctions.CloseRecordset(oRecordSet, True)
            If oConnection IsNot Nothing Then Call ReportFunctions.CloseConnection(oConnection)
        Finally
            oRecordSet = Nothing
            oConnection = Nothing
            ' Finally also runs after the Exit Sub above, so the references are dropped on every
            ' path.
            oReportParameter = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' GetDefaultSchedule fills objscheduletask by reference, and its Boolean result is returned.
    ''' The form controls are filled whatever that result is.
    ''' </summary>
    Private Function LoadScheduleDefaults(ByRef objscheduletask As TaskSchedule, Optional ByVal oldTaskname As String = "", Optional ByVal newTaskname As String = "") As Boolean
        Dim blnret As Boolean

        blnret = ReportFunctions.GetDefaultSchedule(objscheduletask)
        ' The text box is filled first, and its text, not objscheduletask.RunAs, is then used for
        ' the password lookup.
        UserNameTextBox.Text = objscheduletask.RunAs
        If Not String.IsNullOrEmpty(UserNameTextBox.Text) Then 'If runs as is selected then
            Dim strpwd As String
            ' The password is copied into the task only when the profile lookup returns a
            ' non-empty string; otherwise whatever Password the default schedule set is kept.
            strpwd = ProfileManagerBase.GetPasswordForProfile(UserNameTextBox.Text)
            If Not String.IsNullOrEmpty(strpwd) Then
                objscheduletask.Password = strpwd
            End If
        End If

        ' The run date picker shows the default schedule's start time.
        RunDatePicker.Value = objscheduletask.StartTime
        ' The schedule type list, the day and week counters and the lists further down are reset
        ' to their first entry or to 1.
        cboScheduleTask.SelectedIndex = 0
        'Reset these default values
        UDDay.Value = 1
        WeekUpDown.Value = 1

        ' All weekday boxes are cleared so that chkday0, checked next, starts as the default
        ' weekday selection.
        ClearWeekdayChecks()

        chkday0.CheckState = System.Windows.Forms.CheckState.Checked
        OptDay.Checked = True
        ' The handler is called directly with OptDay as sender. Setting Checked to True on a radio
        ' button that is already checked raises no change event, so without this call the
        ' day-option logic might not run.
        DayOptionChanged(OptDay, New System.EventArgs())

        UDMonthDay.Value = 1
        WeekComboBox.SelectedIndex = 0
        cboday.SelectedIndex = 0
        ' The one-time run picker starts at the current time, and the minute counter below starts
        ' at 10.
        DtpOnce.Value = Now
        UDMin.Value = 10
        Return blnret
    End Function

#End Region

End Class
End Namespace
