' Copies insight report results into tblComputerInsight: for each entry in m_arrInsightReports it
' runs that entry's SQL query against the entry's source database and appends one row per result
' row, tagged with the current domain, host and report. One connection and one writable recordset
' on the target table stay open for the whole loop, while each entry gets its own source
' connection and read-only recordset that are closed before the next entry. The processing dialog
' shows progress and can cancel between entries. m_arrInsightReports must be filled before the
' call and is set to Nothing at the end, so each list is processed once. Option Strict Off allows
' the late-bound calls on the Object-typed entries, connections and recordsets.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Namespace MelteRio
Partial Public Class ComputerAccount

    ''' <summary>
    ''' Late-bound array of report entries, each read for SourceSQLQuery, SourceDBName, ReportID and
    ''' ReportName; while it is Nothing the method writes no rows.
    ''' </summary>
    Private m_arrInsightReports As Object

    ''' <summary>
    ''' strDBName names the database that holds tblComputerInsight, where every collected row is
    ''' written.
    ''' </summary>
    Private Sub CollectInsight(ByRef strEnumDBName As String, ByRef strDBName As String, ByRef strUserName As String)
        ' Errors do not stop the run; each failing statement is skipped and execution continues,
        ' so one bad report or row does not end the loop. A failing row is logged.
        On Error Resume Next
        ' Declaration
        Dim lCounter As Short
        ' Starting these at Nothing lets the Is Nothing checks at the end skip objects that were
        ' never opened.
        Dim oAccountConn As Object = Nothing
        Dim oConn As Object
        Dim oRS As Object = Nothing
        oConn = Nothing
        Dim oAccountRS As Object = Nothing
        Dim strSourceDBName As String
        Dim strReportID As String
        Dim strReportName As String
        Dim strSourceTableSubQuery As String

        ' Show Description
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")

        ' Enable Cancel Button
        objProcessingDlg.EnableCancelButton(True)

        ' Check if Array is initialized
        If Not (IsNothing(m_arrInsightReports)) Then
            ' Open connection of the SQL Server Database
            If ActiveDirectory.AdHelper.OpenConnection(oConn, strDBName) Then
                ' Open a connection on the specified Table
                If ActiveDirectory.AdHelper.OpenRecordSet(oAccountRS, "Select * from tblComputerInsight where 1=2", oConn, ActiveDirectory.AdsConstants.CursorType.adOpenForwardOnly, ActiveDirectory.AdsConstants.LockType.adLockOptimistic, ActiveDirectory.AdsConstants.CursorLocation.adUseServer) Then
                    ' Start the loop to fill rows for each of them in the temp table
                    For lCounter = 0 To UBound(m_arrInsightReports)
                        ' Check for pending events
                        If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then
                            Application.DoEvents()
                        End If
                        ' Check if User Cancelled
                        If _cancelRequested Then Exit For
                        strSourceTableSubQuery = m_arrInsightReports(lCounter).SourceSQLQuery
                        strSourceDBName = m_arrInsightReports(lCounter).SourceDBName
                        strReportID = m_arrInsightReports(lCounter).ReportID
                        strReportName = m_arrInsightReports(lCounter).ReportName
                        ' Entries with an empty query or source database name are skipped without
                        ' a progress message or connection.
                        If Not ActiveDirectory.AdHelper.ISEmpty(strSourceTableSubQuery) And Not ActiveDirectory.AdHelper.ISEmpty(strSourceDBName) Then
                            objProcessingDlg.SetReportItemDescription("Collecting:" & strReportName)
                            ' Open connection of the SQL Server Database
                            If ActiveDirectory.AdHelper.OpenConnection(oAccountConn, strSourceDBName) Then
                                'Open a recordset 
                                If ActiveDirectory.AdHelper.OpenRecordSet(oRS, strSourceTableSubQuery, oAccountConn, ActiveDirectory.AdsConstants.CursorType.adOpenForwardOnly, ActiveDirectory.AdsConstants.LockType.adLockReadOnly, ActiveDirectory.AdsConstants.CursorLocation.adUseServer) Then
                                    ' Clears any error left from opening, so the check at the top
                                    ' of the loop does not end this report before its first row.
                                    Err.Clear()
                                    ' Add a row for each source record
                                    Do While Not oRS.EOF
                                        ' A failing EOF test or MoveNext resumes here; it is logged
                                        ' and ends this report's rows.
                                        If Err.Number <> 0 Then
                                            ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "ComputerAccount", GetReportTitle(_reportName))
                                            Exit Do
                                        End If
                                        ' The target recordset was opened with the filter 1=2,
                                        ' which matches no rows, so it holds no data and serves
                                        ' only for appending new rows.
                                        oAccountRS.AddNew()
                                        oAccountRS("DomainName") = _domainName
                                        oAccountRS("HostName") = _hostName
                                        oAccountRS("Report ID") = strReportID
                                        oAccountRS("Report Name") = strReportName
                                        ' For example, ReportID
                                        ' "ComputerAccountInsightReportItem3" also fills Property
                                        ' Name with the report name and Property ValueText with
                                        ' the source row's CountofItems; any other ID saves the
                                        ' row with only the four columns above.
                                        Select Case strReportID
                                            Case "ComputerAccountInsightReportItem1", "ComputerAccountInsightReportItem2", _
                                                 "ComputerAccountInsightReportItem3", "ComputerAccountInsightReportItem4", _
                                                 "ComputerAccountInsightReportItem5", "ComputerAccountInsightReportItem6", _
                                                 "ComputerAccountInsightReportItem7", "ComputerAccountInsightReportItem8", _
                                                 "ComputerAccountInsightReportItem9", "ComputerAccountInsightReportItem10", _
                                                 "ComputerAccountInsightReportItem11", "ComputerAccountInsightReportItem12", _
                                                 "ComputerAccountInsightReportItem13", "ComputerAccountInsightReportItem14", _
                                                 "ComputerAccountInsightReportItem15", "ComputerAccountInsightReportItem16"

                                                oAccountRS("Property Name") = strReportName
                                                oAccountRS("Property ValueText") = oRS.Fields("CountofItems").value
                                        End Select
                                        oAccountRS.Update()
                                        ' A failed Update is logged and CancelUpdate discards the
                                        ' pending row, so the next AddNew starts from a clean row.
                                        If Err.Number <> 0 Then
                                            ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "ComputerAccount", GetReportTitle(_reportName))
                                            oAccountRS.CancelUpdate()
                                        End If
                                        ' Clearing here means a failed row drops only that row;
                                        ' otherwise the loop-top error check would end the whole
                                        ' report.
                                        Err.Clear()
                                        oRS.MoveNext()

                                    Loop
                                    ' The source recordset and connection are closed per entry, so
                                    ' oRS and oAccountConn can be reused by the next report.
                                    ActiveDirectory.AdHelper.CloseRecordset(oRS, True)
                                End If
                                ActiveDirectory.AdHelper.CloseConnection(oAccountConn)
                            End If

                        End If
                    Next
                    ' Close the recordset if open
                    ActiveDirectory.AdHelper.CloseRecordset(oAccountRS, True)
                End If
                ' Close the connection object
                ActiveDirectory.AdHelper.CloseConnection(oConn)
            End If
        End If
        ' Any object still assigned is closed again here, covering cases where a skipped statement
        ' left it open; errors these extra closes raise are skipped by Resume Next.
        If Not (oConn Is Nothing) Then
            ActiveDirectory.AdHelper.CloseConnection(oConn)
        End If
        If Not (oAccountRS Is Nothing) Then
            ActiveDirectory.AdHelper.CloseRecordset(oAccountRS, True)
        End If
        If Not (oAccountConn Is Nothing) Then
            ActiveDirectory.AdHelper.CloseConnection(oAccountConn)
        End If
        If Not (oRS Is Nothing) Then
            ActiveDirectory.AdHelper.CloseRecordset(oRS, True)
        End If
        If Not (IsNothing(m_arrInsightReports)) Then
            ' Consuming the list means a later call writes nothing unless the array is filled
            ' again first.
            m_arrInsightReports = Nothing
        End If
        ' Stops the flow from falling into the handler block below.
        Exit Sub
' Shows the error text in a message box, then resumes at the statement after the one that failed.
ErrHandler:
        ' Error handling area.
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetInsight- Error")
        Resume Next
    End Sub
End Class
End Namespace
