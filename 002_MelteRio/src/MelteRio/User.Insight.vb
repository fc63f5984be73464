' Copies per-report results from separate source databases into the tblUserInsight table for one
' domain. Each entry in _reportDefinitions supplies a source database and query; every row that
' query returns becomes one new insight row stamped with the domain, host and target host names
' and the report's id and name. The insight connection and recordset stay open for the whole run,
' while each source connection is opened and closed per definition. The progress dialog is updated
' and _stopRequested is checked between definitions, and errors are trapped with On Error Resume
' Next and written to the log.
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports ARKADMANAGER60
Imports System.Management
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class User
    ''' <summary>
    ''' Late-bound array of report definitions, each read for SourceSQLQuery, SourceDBName, ReportID
    ''' and ReportName; when it is Nothing the collection writes nothing.
    ''' </summary>
    Private _reportDefinitions As Object

    Private Sub CollectUserInsight(ByRef enumDbPath As String, ByRef insightConnectionString As String, ByRef userName As String)
        ' Failing statements fall through to the next line, so the row loop depends on explicit
        ' Err.Number checks instead of exceptions.
        On Error Resume Next
        Dim i As Short
        Dim sourceConnection As Object = Nothing
        Dim insightConnection As Object = Nothing
        Dim sourceRecordset As Object = Nothing
        Dim insightRecordset As Object = Nothing
        Dim sourceDbName, reportId, reportName, sourceQuery As String

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportCategory(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        If Not IsNothing(_reportDefinitions) Then
            If DirectoryUtilities.OpenConnection(insightConnection, insightConnectionString) Then
                ' The condition 1=2 matches no rows, so this opens an empty, updatable recordset
                ' on tblUserInsight that is used only to append records with AddNew.
                If DirectoryUtilities.OpenRecordSet(insightRecordset, "Select * from tblUserInsight where 1=2", insightConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                    ' UBound of dimension 1 is the last index, so three definitions give i = 0, 1,
                    ' 2.
                    For i = 0 To CShort(UBound(_reportDefinitions, 1))
                        ' Messages are pumped only when input is pending, which keeps the dialog
                        ' and its Cancel button responsive without calling DoEvents on every pass.
                        If DirectoryConstants.GetInputState() <> 0 Then
                            Application.DoEvents()
                        End If
                        ' Checked once per definition, so a stop takes effect before the next
                        ' source is opened, not in the middle of copying rows.
                        If _stopRequested Then
                            Exit For
                        End If
                        sourceQuery = _reportDefinitions(i).SourceSQLQuery
                        sourceDbName = _reportDefinitions(i).SourceDBName
                        reportId = _reportDefinitions(i).ReportID
                        reportName = _reportDefinitions(i).ReportName
                        ' A definition missing either its query or its database name is skipped
                        ' without logging.
                        If Not DirectoryUtilities.ISEmpty(sourceQuery) And Not DirectoryUtilities.ISEmpty(sourceDbName) Then
                            objProcessingDlg.SetReportItemDescription("Collecting:" & reportName)
                            If DirectoryUtilities.OpenConnection(sourceConnection, sourceDbName) Then
                                If DirectoryUtilities.OpenRecordSet(sourceRecordset, sourceQuery, sourceConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly, DirectoryConstants.CursorLocation.adUseServer) Then
                                    Err.Clear()
                                    Do While Not sourceRecordset.EOF
                                        ' Because Err is cleared just before MoveNext, a non-zero
                                        ' value here comes from the previous MoveNext; it is
                                        ' logged and the rest of this source's rows are abandoned.
                                        If Err.Number <> 0 Then
                                            DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "User", GetReportCategory(_reportName))
                                            Exit Do
                                        End If
                                        ' Clearing here makes the check after Update reflect only
                                        ' this row's field assignments and Update.
                                        Err.Clear()
                                        insightRecordset.AddNew()
                                        insightRecordset("DomainName") = _domainName
                                        insightRecordset("HostName") = _hostName
                                        insightRecordset("TargetHostName") = _targetHostName
                                        insightRecordset("Report ID") = reportId
                                        insightRecordset("Report Name") = reportName
                                        ' Only the listed ids copy the source's CountofItems
                                        ' value, with the report name as Property Name; any other
                                        ' id still gets a row holding just the five stamp fields.
                                        Select Case reportId
                                            Case "UserInsightReportItem1", "UserInsightReportItem2", "UserInsightReportItem3", "UserInsightReportItem4", "UserInsightReportItem5", "UserInsightReportItem6", "UserInsightReportItem7", "UserInsightReportItem8", "UserInsightReportItem9", "UserInsightReportItem10", "UserInsightReportItem11", "UserInsightReportItem12", "UserInsightReportItem13", "UserInsightReportItem14", "UserInsightReportItem15", "UserInsightReportItem16", "UserInsightReportItem17", "UserInsightReportItem18", "UserInsightReportItem19", "UserInsightReportItem20", "UserInsightReportItem21"
                                                insightRecordset("Property Name") = reportName
                                                insightRecordset("Property ValueText") = sourceRecordset.Fields("CountofItems").value
                                        End Select
                                        insightRecordset.Update()
                                        ' A failed row is logged and CancelUpdate discards the
                                        ' pending record so it does not carry into the next
                                        ' AddNew.
                                        If Err.Number <> 0 Then
                                            DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "User", GetReportCategory(_reportName))
                                            insightRecordset.CancelUpdate()
                                        End If
                                        Err.Clear()
                                        sourceRecordset.MoveNext()
                                    Loop
                                    ' Source handles are closed per definition because the same
                                    ' variables are reused for the next source.
                                    DirectoryUtilities.CloseRecordset(sourceRecordset, True)
                                End If
                                DirectoryUtilities.CloseConnection(sourceConnection)
                            End If
                        End If
                    Next
                    DirectoryUtilities.CloseRecordset(insightRecordset, True)
                End If
                DirectoryUtilities.CloseConnection(insightConnection)
            End If
        End If

        ' These checks run on every path out of the nested Ifs, including a stop or an open that
        ' failed partway, and close any handle variable that is still set.
        If insightConnection IsNot Nothing Then
            DirectoryUtilities.CloseConnection(insightConnection)
        End If
        If insightRecordset IsNot Nothing Then
            DirectoryUtilities.CloseRecordset(insightRecordset, True)
        End If
        If sourceConnection IsNot Nothing Then
            DirectoryUtilities.CloseConnection(sourceConnection)
        End If
        If sourceRecordset IsNot Nothing Then
            DirectoryUtilities.CloseRecordset(sourceRecordset, True)
        End If
        Exit Sub
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetUserInsight- Error")
        Resume Next
    End Sub
End Class
End Namespace
