' Copies per-item results of the group insight report into the tblGroupInsight table of a target
' database. For each configured option it runs that option's query against its own source
' database. It then appends one target row per result row, tagged with domain, host, target host
' and report item. _reportOptionArray must be filled before CollectGroupInsight runs and is
' cleared afterwards.
Option Strict Off
Option Explicit On

Imports ActiveDirectory

Namespace MelteRio
Partial Public Class Group

	''' <summary>
	''' Late-bound array of option objects; each element supplies SourceSQLQuery, SourceDBName,
	''' ReportID and ReportName, read by index from 0 to its upper bound.
	''' </summary>
	Private _reportOptionArray As Object

	''' <summary>
	''' Nothing is written when the option array is Nothing or when the target connection or target
	''' recordset fails to open.
	''' </summary>
	Private Sub CollectGroupInsight(ByRef strDatabaseName As String, ByRef strUserName As String)

		' A failing statement is skipped and execution continues, so one bad item does not stop
		' the remaining items. A failing row is logged.
		On Error Resume Next
		Dim NCounter As Short
		Dim rs_Report As Object
		Dim strReportID As String
		Dim strSource As String
		Dim cnEVRENOTarget As Object
		Dim cnSource As Object
		Dim rsTarget As Object

		cnEVRENOTarget = Nothing
		cnSource = Nothing
		rs_Report = Nothing
		rsTarget = Nothing

		objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
		Call objProcessingDlg.EnableCancelButton(True)

		If Not IsNothing(_reportOptionArray) Then
			If DirectoryUtilities.OpenConnection(cnEVRENOTarget, strDatabaseName) Then
				' The condition 1=2 is never true, so this returns no rows and serves only as an
				' updatable recordset with the table's columns for AddNew.
				If DirectoryUtilities.OpenRecordSet(rsTarget, "Select * from tblGroupInsight where 1=2", _
				 cnEVRENOTarget, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) = True Then
					For NCounter = 0 To UBound(_reportOptionArray, 1)
						' Pumping messages only when input is pending lets a Cancel click set
						' _cancelRequested, which the next line checks before each option.
						If DirectoryConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
						If _cancelRequested = True Then Exit For

						strReportID = CStr(_reportOptionArray(NCounter).SourceSQLQuery)
						strSource = CStr(_reportOptionArray(NCounter).SourceDBName)
						Dim strReportItemID As String = _reportOptionArray(NCounter).ReportID
						Dim strReportItemName As String = _reportOptionArray(NCounter).ReportName
						' Options lacking a query or a source database are skipped without
						' logging.
						If Not DirectoryUtilities.ISEmpty(strReportID) And Not DirectoryUtilities.ISEmpty(strSource) Then

							Call objProcessingDlg.SetReportItemDescription("Collecting:" & strReportItemName)
							If DirectoryUtilities.OpenConnection(cnSource, strSource) Then
								If DirectoryUtilities.OpenRecordSet(rs_Report, strReportID, cnSource, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly, DirectoryConstants.CursorLocation.adUseServer) = True Then
									Err.Clear()
									Do While Not rs_Report.EOF
										' A failing EOF test or MoveNext resumes here; it is logged
										' and ends this item's rows.
										If Err.Number <> 0 Then
											DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "Group", GetReportName(_reportName))
											Exit Do
										End If
										rsTarget.AddNew()
										rsTarget("DomainName") = _domainName
										rsTarget("HostName") = _hostName
										rsTarget("TargetHostName") = _targetHost
										rsTarget("Report ID") = strReportItemID
										rsTarget("Report Name") = strReportItemName
										' Only these fourteen item IDs fill the property columns;
										' any other ID still gets a row with just the common
										' columns.
										Select Case strReportItemID
											Case "GroupInsightReportItem1", "GroupInsightReportItem2", "GroupInsightReportItem3", "GroupInsightReportItem4", _
												 "GroupInsightReportItem5", "GroupInsightReportItem6", "GroupInsightReportItem7", "GroupInsightReportItem8", _
												 "GroupInsightReportItem9", "GroupInsightReportItem10", "GroupInsightReportItem11", "GroupInsightReportItem12", _
												 "GroupInsightReportItem13", "GroupInsightReportItem14"

												rsTarget("Property Name") = strReportItemName
												' The source query must return a column named
												' CountofItems.
												rsTarget("Property ValueText") = rs_Report.Fields("CountofItems").value
										End Select
										rsTarget.Update()
										If Err.Number <> 0 Then
											DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "Group", GetReportName(_reportName))
											' Cancelling the failed row drops the pending insert
											' so the next AddNew starts fresh.
											rsTarget.CancelUpdate()
										End If
										Err.Clear()
										rs_Report.MoveNext()
									Loop
									Call DirectoryUtilities.CloseRecordset(rs_Report, True)
								End If
								Call DirectoryUtilities.CloseConnection(cnSource)
							End If
						End If

					Next NCounter
					Call DirectoryUtilities.CloseRecordset(rsTarget, True)
				End If
				Call DirectoryUtilities.CloseConnection(cnEVRENOTarget)
			End If
		End If

		' These run on every path out of the block above, so anything still not Nothing is closed
		' here.
		If Not cnEVRENOTarget Is Nothing Then
			Call DirectoryUtilities.CloseConnection(cnEVRENOTarget)
		End If
		If Not rsTarget Is Nothing Then
			Call DirectoryUtilities.CloseRecordset(rsTarget, True)
		End If
		If Not cnSource Is Nothing Then
			Call DirectoryUtilities.CloseConnection(cnSource)
		End If
		If Not rs_Report Is Nothing Then
			Call DirectoryUtilities.CloseRecordset(rs_Report, True)
		End If
		' Clearing the options means a repeated call collects nothing until new options are set.
		If Not IsNothing(_reportOptionArray) Then
			_reportOptionArray = Nothing
		End If

		Exit Sub

		MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetGroupInsight- Error")
		Resume Next

	End Sub
End Class
End Namespace
