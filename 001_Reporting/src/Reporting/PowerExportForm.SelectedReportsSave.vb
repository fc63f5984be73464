' Writes the reports checked in a tree view into the tblScheduledReports table and replaces every
' row the table held before. The method opens a connection to a database file under the current
' path and deletes all rows. It then opens an empty recordset on the same table and adds one row
' for each checked leaf, looking only at top-level nodes and their direct children. Each row's
' title depends on the report type; for new-user reports it also carries parameter text cached in
' _parameterCache.
Option Strict Off
Option Explicit On
Namespace Reporting
Partial Friend Class PowerExportForm
	Inherits System.Windows.Forms.Form


	''' <summary>
	''' reportTree is late-bound under Option Strict Off, so Nodes, GetNodeCount and checked are
	''' resolved at run time; grandchild nodes are never examined.
	''' </summary>
	Private Sub SaveSelectedReportsToDb(ByVal taskName As String, ByVal reportType As EVRENOManager60.Support.Common.ReportTypeEnum, ByRef reportTree As Object)
		Dim connection As Object, recordset As Object
		Dim reportParams As Object
		Dim i4 As Short, j As Short
		Dim i1 As Short
		Dim sObjectName, sReportTitle, sDependentFieldName As String

		Try
			connection = Nothing : recordset = Nothing
			sReportTitle = String.Empty : sObjectName = String.Empty : sDependentFieldName = String.Empty

			If ReportFunctions.OpenConnection(connection, EVRENOManager60.Support.Common.CurrentPath("EVRENOTmpScheduleInfo.ark")) = True Then

				' Deleting first means the saved list is replaced rather than merged with the rows
				' from any earlier call.
				connection.Execute("Delete from tblScheduledReports", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)

				' The filter 1=2 matches no rows, so the recordset starts empty and serves only to
				' append rows through AddNew and Update.
				If ReportFunctions.OpenRecordSet(recordset, "Select * from tblScheduledReports where 1=2", connection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) = True Then
					For j = 0 To reportTree.Nodes.Count - 1
						' A childless, checked top-level node is saved as a report itself; every
						' other top-level node, checked or not, goes to the Else branch, which
						' scans its children.
						If reportTree.Nodes(j).GetNodeCount(False) = 0 And reportTree.Nodes(j).checked = True Then
							sObjectName = reportTree.Nodes(j).Name
							' For report types not named in these branches, sReportTitle keeps the
							' value from the previous row, or stays empty for the first row.
							If reportType = EVRENOManager60.Support.Common.ReportTypeEnum.LicenseSummaryReport Or reportType = EVRENOManager60.Support.Common.ReportTypeEnum.ExchangeServerReports Or reportType = EVRENOManager60.Support.Common.ReportTypeEnum.ExchangeStoreSummary Or reportType = EVRENOManager60.Support.Common.ReportTypeEnum.OfficeCommunicatorReports Or reportType = EVRENOManager60.Support.Common.ReportTypeEnum.ExchangeUnifiedMessagingReports Then
								sReportTitle = reportTree.Nodes(j).Text
							ElseIf reportType = EVRENOManager60.Support.Common.ReportTypeEnum.NewUserReport Then
								reportParams = _parameterCache.Item(reportTree.Nodes(j).Name)
								If Not reportParams Is Nothing Then
									' The cached parameter text follows the node text after one
									' space.
									sReportTitle = reportTree.Nodes(j).Text & Space(1) & reportParams.ParameterInfo
								Else
									sReportTitle = reportTree.Nodes(j).Text
								End If
								reportParams = Nothing
							ElseIf reportType = EVRENOManager60.Support.Common.ReportTypeEnum.SharePointReport Then
								sReportTitle = reportTree.Nodes(j).Text
							End If

							recordset.AddNew()
							recordset("Task Name") = taskName
							If reportType <> EVRENOManager60.Support.Common.ReportTypeEnum.NewUserReport Then
								recordset("Report ID") = reportTree.Nodes(j).Name
							Else
								sDependentFieldName = reportTree.Nodes(j).Name
								' A new-user node name holds the object name and the report id,
								' split at the first semicolon; "Users;42" gives Object Name
								' "Users" and Report ID "42".
								i1 = InStr(sDependentFieldName, ";")
								sObjectName = Mid(sDependentFieldName, 1, i1 - 1)
								sDependentFieldName = Mid(sDependentFieldName, i1 + 1)
								recordset("Report ID") = sDependentFieldName
							End If
							recordset("Object Name") = sObjectName
							recordset("Report Title") = sReportTitle
							recordset("Report Type") = reportType
							recordset.Update()

						Else
							For i4 = 0 To reportTree.Nodes(j).GetNodeCount(False) - 1
								If reportTree.Nodes(j).Nodes(i4).GetNodeCount(False) = 0 And reportTree.Nodes(j).Nodes(i4).checked = True Then
									' A child row takes its parent's name as the object name, and
									' the title joins parent and child text with a dash; parent
									' "Servers" and child "Disk" give "Servers-Disk".
									sObjectName = reportTree.Nodes(j).Nodes(i4).Parent.Name
									Select Case reportType
										Case EVRENOManager60.Support.Common.ReportTypeEnum.LicenseSummaryReport, EVRENOManager60.Support.Common.ReportTypeEnum.ExchangeServerReports, EVRENOManager60.Support.Common.ReportTypeEnum.ExchangeStoreSummary, EVRENOManager60.Support.Common.ReportTypeEnum.OfficeCommunicatorReports, EVRENOManager60.Support.Common.ReportTypeEnum.ExchangeUnifiedMessagingReports
											sReportTitle = reportTree.Nodes(j).Nodes(i4).Parent.Text & "-" & reportTree.Nodes(j).Nodes(i4).Text
										Case EVRENOManager60.Support.Common.ReportTypeEnum.NewUserReport
											reportParams = _parameterCache.Item(reportTree.Nodes(j).Nodes(i4).Name)
											If Not reportParams Is Nothing Then
												sReportTitle = reportTree.Nodes(j).Nodes(i4).Parent.Text & "-" & reportTree.Nodes(j).Nodes(i4).Text & Space(1) & reportParams.ParameterInfo
											Else
												sReportTitle = reportTree.Nodes(j).Nodes(i4).Parent.Text & "-" & reportTree.Nodes(j).Nodes(i4).Text
											End If
											reportParams = Nothing
										Case EVRENOManager60.Support.Common.ReportTypeEnum.SharePointReport
											' Only SharePoint children leave out the parent prefix
											' in the title.
											sReportTitle = reportTree.Nodes(j).Nodes(i4).Text
										Case Else
											sReportTitle = reportTree.Nodes(j).Nodes(i4).Parent.Text & "-" & reportTree.Nodes(j).Nodes(i4).Text
									End Select

									recordset.AddNew()
									recordset("Task Name") = taskName
									' Child rows store their own name as Report ID; the semicolon
									' split is not applied here, even for new-user reports.
									recordset("Report ID") = reportTree.Nodes(j).Nodes(i4).Name
									recordset("Object Name") = sObjectName
									recordset("Report Title") = sReportTitle
									recordset("Report Type") = reportType
									recordset.Update()
								End If
							Next i4
						End If
					Next
					' The recordset is closed before its connection.
					ReportFunctions.CloseRecordset(recordset, True)
				End If

				ReportFunctions.CloseConnection(connection)

			End If

		Catch ex As Exception
			' Inside Catch, the Err object reflects the caught exception, so its number and
			' description are logged with fixed form and routine labels.
			StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "SaveSelectedReportsInDB", "")
			If Not recordset Is Nothing Then ReportFunctions.CloseRecordset(recordset, True)
			If Not connection Is Nothing Then ReportFunctions.CloseConnection(connection)
		End Try
	End Sub

End Class
End Namespace
