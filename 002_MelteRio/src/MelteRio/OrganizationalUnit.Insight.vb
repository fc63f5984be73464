' Copies organizational unit insight counts into the tblOUInsight table, and turns directory
' object class names into display names. CollectInsightData walks the gDpim array and runs each
' entry's source query against that entry's own database. For each result row it appends one
' insight row, tagged with the current domain and host. For seven known report IDs it also writes
' the count back to the entry's CountOfObjects. gDpim must be filled before each call, because the
' method releases it at the end.
Imports EVRENOManager60
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports System.Management
Imports System.Security.Principal
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.DirectoryServices.AccountManagement
Imports MelteRio.ActiveDirectory

Namespace MelteRio
Partial Public Class OrganizationalUnit


    ''' <summary>
    ''' Untyped array of report definitions. Each element supplies SourceSQLQuery, SourceDBName,
    ''' ReportID and ReportName, and receives CountOfObjects; Nothing means there is no work to do.
    ''' </summary>
    Private gDpim
    Private Sub CollectInsightData(ByRef insightDbName As String, ByRef userName As String)


        ' A failing statement is skipped instead of stopping the method, so later steps still run
        ' after an error; only the row loop checks Err.Number.
        On Error Resume Next

        Dim index As Short
        Dim sourceConnection As Object = Nothing
        Dim insightConnection As Object
        Dim sourceRecordset As Object = Nothing
        insightConnection = Nothing
        Dim insightRecordset As Object = Nothing

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        If IsNothing(gDpim) = False Then


            If OpenConnection(insightConnection, insightDbName) = True Then
                ' The 1=2 filter returns no rows, which gives an empty updatable recordset on
                ' tblOUInsight that is used only to append new rows.
                If OpenRecordSet(insightRecordset, "Select * from tblOUInsight where 1=2", insightConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic, CursorLocation.adUseServer) = True Then
                    Dim sqlQuery As String
                    Dim sourceDbName As String
                    Dim reportId As String
                    Dim reportName As String

                    For index = 0 To UBound(gDpim)
                        ' The message queue is pumped only when input is pending, so the dialog
                        ' can handle a cancel click before _isCancelled is tested.
                        If GetInputState() <> 0 Then
                            System.Windows.Forms.Application.DoEvents()
                        End If
                        If Me._isCancelled = True Then
                            Exit For
                        End If

                        sqlQuery = gDpim(index).SourceSQLQuery
                        sourceDbName = gDpim(index).SourceDBName
                        reportId = gDpim(index).ReportID
                        reportName = gDpim(index).ReportName

                        ' An entry that lacks either a query or a source database is skipped and
                        ' writes no row.
                        If (ISEmpty(sqlQuery) = False And ISEmpty(sourceDbName) = False) Then


                            objProcessingDlg.SetReportItemDescription("Collecting:" & reportName)
                            If OpenConnection(sourceConnection, sourceDbName) = True Then
                                If OpenRecordSet(sourceRecordset, sqlQuery, sourceConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseServer) = True Then
                                    Err.Clear()
                                    ' Each source row yields one insight row; for example, a query
                                    ' that returns three rows adds three rows for this report.
                                    Do While Not sourceRecordset.EOF
                                        ' Err is cleared before the loop and after each Update, so
                                        ' a nonzero number here comes from the EOF test or the
                                        ' previous MoveNext, and it stops reading this source.
                                        If Err.Number <> 0 Then Exit Do
                                        insightRecordset.AddNew()

                                        insightRecordset("DomainName") = _domainName
                                        insightRecordset("HostName") = _hostName

                                        insightRecordset("Report ID") = reportId
                                        insightRecordset("Report Name") = reportName


                                        ' A report ID outside this list still gets a row, but only
                                        ' the domain, host and report fields are set.
                                        Select Case reportId 'Report ID

                                            Case "organizationalUnitInsightReportItem1", "organizationalUnitInsightReportItem2", "organizationalUnitInsightReportItem3", "organizationalUnitInsightReportItem4", "organizationalUnitInsightReportItem5", "organizationalUnitInsightReportItem6", "organizationalUnitInsightReportItem7"
                                                insightRecordset("Property Name") = reportName
                                                insightRecordset("Property ValueText") = sourceRecordset.Fields("CountofItems").value
                                                ' With several source rows, the value from the last
                                                ' row is the one left in CountOfObjects.
                                                gDpim(index).CountOfObjects = sourceRecordset.Fields("CountofItems").value


                                        End Select

                                        insightRecordset.Update()
                                        Err.Clear()
                                        sourceRecordset.MoveNext()


                                    Loop
                                    CloseRecordset(sourceRecordset, True)

                                End If
                                CloseConnection(sourceConnection)

                            End If
                        End If

                    Next
                    CloseRecordset(insightRecordset, True)
                End If

                CloseConnection(insightConnection)

            End If
        End If

        ' All four handles are checked again here, and any that is still set is closed, whichever
        ' branch was taken above.
        If IsNothing(insightConnection) = False Then
            CloseConnection(insightConnection)
        End If
        If IsNothing(insightRecordset) = False Then
            CloseRecordset(insightRecordset, True)
        End If
        If IsNothing(sourceConnection) = False Then
            CloseConnection(sourceConnection)
        End If
        If IsNothing(sourceRecordset) = False Then
            CloseRecordset(sourceRecordset, True)
        End If


        ' The definitions are dropped, so a later call finds gDpim Nothing and collects nothing
        ' until the array is filled again.
        If IsNothing(gDpim) = False Then
            gDpim = Nothing
        End If

        Exit Sub
ErrorHandler:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetInsight" & "- Error")


        Resume Next



    End Sub


    ''' <summary>
    ''' LCase makes the comparison case-insensitive, so "PrintQueue" gives "Printer", while an
    ''' unlisted class such as "foo" is returned exactly as passed.
    ''' </summary>
    Private Function GetObjectDisplayName(ByVal objectClass As String) As String

        Dim displayName As String = objectClass


        Select Case LCase(objectClass)


            Case "msexchdynamicdistributionlist"

                displayName = "Query-based Distribution Group"

            Case "volume"

                displayName = "Shared Folder"

            Case "user"

                displayName = "User"

            Case "printqueue"

                displayName = "Printer"

            Case "organizationalunit"

                displayName = "Organizational Unit"

            Case "group"

                displayName = "Group"

            Case "contact"

                displayName = "Contact"

            Case "computer"

                displayName = "Computer"

        End Select

        GetObjectDisplayName = displayName


    End Function
End Class
End Namespace
