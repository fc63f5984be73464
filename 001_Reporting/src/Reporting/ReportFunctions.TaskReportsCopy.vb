Imports EVRENOManager60

Namespace Reporting
Partial Module ReportFunctions

    ''' <summary>
    ''' Copies the tblScheduledHosts rows of one task between two databases named by connection
    ''' strings, and sends nothing back. With MoveTaskDataToTempDatabase and taskName "T1", the
    ''' whole destination table is emptied and only the source rows for T1 are copied. In the other
    ''' direction, only the destination rows for T1 are deleted, and every source row is copied and
    ''' stamped T1, whatever task it came from.
    ''' </summary>
    Private Sub CopyScheduledHosts(ByVal target As ReportConstants.TaskDataMoveTarget, ByVal sourceConnectionString As String, ByVal destinationConnectionString As String, Optional ByVal taskName As String = "")

        Dim destinationConnection As Object
        Dim records As Object

        Dim sourceConnection As Object


        sourceConnection = Nothing
        destinationConnection = Nothing
        records = Nothing
        ' The source is opened first. If either connection fails to open, the sub returns quietly
        ' with nothing deleted or copied.
        If OpenConnection(sourceConnection, sourceConnectionString) Then
            ' Each Try closes only what was opened just before it: the recordset, then the
            ' destination, then the source. Any error still reaches the caller once those are
            ' closed.
            Try
            If OpenConnection(destinationConnection, destinationConnectionString) Then
                Try

                Dim targetTable As String
                Dim selectQuery As String
                Dim tableName As String

                ' Both branches use the same table. The direction decides only how wide the delete
                ' is and whether the select is filtered by task.
                If target = ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase Then
                    tableName = "tblScheduledHosts"
                    targetTable = tableName
                    selectQuery = "Select * from " & tableName & " Where [Task Name] = " & Quotes(taskName)
                    ' The delete runs before the copy, so the destination ends up with the copied
                    ' rows in place of the old ones rather than both.
                    destinationConnection.Execute("Delete from " & targetTable, , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                Else
                    tableName = "tblScheduledHosts"
                    targetTable = tableName
                    selectQuery = "Select * from " & tableName
                    ' Only this task's rows are removed, so rows of other tasks in the destination
                    ' survive. Each source row is then added back under this task's name.
                    destinationConnection.Execute("Delete from " & targetTable & " Where [Task Name] =" & Quotes(taskName), , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                End If


                ' A forward-only, read-only cursor reads each source row once, in order, which is
                ' all the copy loop needs.
                If OpenRecordSet(records, selectQuery, sourceConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                    Try
                    Do While Not records.EOF
                        ' With a task name, it is written into every new row. With no name, the
                        ' Task Name column is left out of the insert.
                        If Not String.IsNullOrEmpty(taskName) Then
                            ' Host Input Option is joined into the SQL without Quotes, so its
                            ' value goes in as a bare literal. The text columns go through Quotes.
                            destinationConnection.Execute("Insert into " & targetTable & " ([Task Name],[Domain Name],[Host Name],[Host Input Option],[User Name]) " _
                                & "values(" & Quotes(taskName) & "," & Quotes(records("Domain Name").value) & "," & Quotes(records("Host Name").value) & "," & records("Host Input Option").value & "," & Quotes(records("User Name").value) & ")")

                        Else
                            destinationConnection.Execute("Insert into " & targetTable & " ([Domain Name],[Host Name],[Host Input Option],[User Name]) " _
                                & "values(" & Quotes(records("Domain Name").value) & "," & Quotes(records("Host Name").value) & "," & records("Host Input Option").value & "," & Quotes(records("User Name").value) & ")")

                        End If

                        ' The loop stops only when MoveNext reaches EOF, so this call must stay
                        ' the last step of each pass.
                        records.MoveNext
                    Loop

                    Finally
                    ' This runs even when an insert throws, so the source recordset is never left
                    ' open by a failed copy.
                    CloseRecordset(records, True)
                    End Try
                End If

                Finally
                CloseConnection(destinationConnection)
                End Try

            End If

            Finally
            CloseConnection(sourceConnection)
            End Try

        End If


        ' The references are cleared only after the Finally blocks have closed the objects behind
        ' them.
        records = Nothing
        sourceConnection = Nothing
        destinationConnection = Nothing

    End Sub

    ''' <summary>
    ''' Follows the same steps as CopyScheduledHosts, but for tblScheduledReports: the delete width
    ''' and select filter depend on the direction, and each copied row is stamped with taskName when
    ''' one is given.
    ''' </summary>
    Private Sub CopyScheduledReports(ByVal target As ReportConstants.TaskDataMoveTarget, ByVal sourceConnectionString As String, ByVal destinationConnectionString As String, Optional ByVal taskName As String = "")

        Dim destinationConnection As Object
        Dim records As Object

        Dim sourceConnection As Object


        sourceConnection = Nothing
        destinationConnection = Nothing
        records = Nothing
        ' If the source cannot be opened, the sub returns without touching the destination.
        If OpenConnection(sourceConnection, sourceConnectionString) Then
            Try
            If OpenConnection(destinationConnection, destinationConnectionString) Then
                Try

                Dim targetTable As String
                Dim selectQuery As String
                Dim tableName As String

                If target = ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase Then
                    tableName = "tblScheduledReports"
                    targetTable = tableName
                    selectQuery = "Select * from " & tableName & " Where [Task Name] = " & Quotes(taskName)
                    ' The whole temporary table is emptied, so it holds only this task's reports
                    ' once the copy is done.
                    destinationConnection.Execute("Delete from " & targetTable, , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                Else
                    tableName = "tblScheduledReports"
                    targetTable = tableName
                    selectQuery = "Select * from " & tableName
                    ' Only this task's reports are deleted from the destination before every
                    ' source row is copied in.
                    destinationConnection.Execute("Delete from " & targetTable & " Where [Task Name] =" & Quotes(taskName), , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                End If

                If OpenRecordSet(records, selectQuery, sourceConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                    Try

                    Do While Not records.EOF

                        If Not String.IsNullOrEmpty(taskName) Then
                            ' Report Type is added without Quotes, so it goes in as written. The
                            ' three text columns before it are quoted.
                            destinationConnection.Execute("Insert into " & targetTable & " ([Task Name],[Report ID],[Object Name],[Report Title], [Report Type]) " _
                                & "values(" & Quotes(taskName) & "," & Quotes(records("Report ID").value) & "," & Quotes(records("Object Name").value) & "," & Quotes(records("Report Title").value) & "," & records("Report Type").value & ")")

                        Else
                            destinationConnection.Execute("Insert into " & targetTable & " ([Report ID],[Object Name],[Report Title], [Report Type]) " _
                                & "values(" & Quotes(records("Report ID").value) & "," & Quotes(records("Object Name").value) & "," & Quotes(records("Report Title").value) & "," & records("Report Type").value & ")")

                        End If

                        ' Advancing here is what lets the loop reach EOF and end.
                        records.MoveNext

                    Loop

                    Finally
                    ' The flag is True, the same value the other copy subs pass straight to
                    ' CloseRecordset.
                    Dim lTrans As Boolean = True
                    CloseRecordset(records, lTrans)
                    End Try

                End If

                Finally
                ' The destination is closed before the source, the reverse of the order they were
                ' opened.
                CloseConnection(destinationConnection)
                End Try

            End If

            Finally
            CloseConnection(sourceConnection)
            End Try

        End If


        records = Nothing
        sourceConnection = Nothing
        destinationConnection = Nothing


    End Sub


    ''' <summary>
    ''' Copies tblBuiltinReportSettings rows with the same delete-then-insert steps as the other
    ''' copy subs. Each row carries an object, report index, report ID and one parameter's name,
    ''' type and value.
    ''' </summary>
    Private Sub CopyBuiltinReportSettings(ByVal target As ReportConstants.TaskDataMoveTarget, ByVal sourceConnectionString As String, ByVal destinationConnectionString As String, Optional ByVal taskName As String = "")

        Dim destinationConnection As Object
        Dim records As Object

        Dim sourceConnection As Object


        sourceConnection = Nothing
        destinationConnection = Nothing
        records = Nothing
        If OpenConnection(sourceConnection, sourceConnectionString) Then
            Try
            If OpenConnection(destinationConnection, destinationConnectionString) Then
                Try


                Dim targetTable As String
                Dim selectQuery As String
                Dim tableName As String

                If target = ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase Then
                    tableName = "tblBuiltinReportSettings"
                    targetTable = tableName
                    selectQuery = "Select * from " & tableName & " Where [Task Name] = " & Quotes(taskName)
                    ' Emptying the whole table first means the temporary database ends with only
                    ' this task's settings.
                    destinationConnection.Execute("Delete from " & targetTable, , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                Else
                    tableName = "tblBuiltinReportSettings"
                    targetTable = tableName
                    selectQuery = "Select * from " & tableName
                    ' Settings of other tasks in the destination are kept. Only rows under this
                    ' task's name are replaced.
                    destinationConnection.Execute("Delete from " & targetTable & " Where [Task Name] =" & Quotes(taskName), , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                End If


                If OpenRecordSet(records, selectQuery, sourceConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                    Try
                    Do While Not records.EOF
                        If Not String.IsNullOrEmpty(taskName) Then
                            ' Report Index is quoted like the text columns, while Parameter Type
                            ' goes in bare. The SQL text depends on the value each column holds.
                            destinationConnection.Execute("Insert into " & targetTable & " ([Task Name],[Object Name],[Report Index],[Report ID],[Parameter Name], [Parameter Type], [Parameter Value] ) " _
                                & "values(" & Quotes(taskName) & "," & Quotes(records("Object Name").value) & "," & Quotes(records("Report Index").value) & "," & Quotes(records("Report ID").value) & "," & Quotes(records("Parameter Name").value) & "," & records("Parameter Type").value & "," & Quotes(records("Parameter Value").value) & ")")

                        Else
                            destinationConnection.Execute("Insert into " & targetTable & " ([Object Name],[Report Index],[Report ID],[Parameter Name], [Parameter Type], [Parameter Value]) " _
                                & "values(" & Quotes(records("Object Name").value) & "," & Quotes(records("Report Index").value) & "," & Quotes(records("Report ID").value) & "," & Quotes(records("Parameter Name").value) & "," & records("Parameter Type").value & "," & Quotes(records("Parameter Value").value) & ")")

                        End If

                        ' Without this step the loop would keep reinserting the same first row.
                        records.MoveNext
                    Loop

                    Finally
                    ' The recordset is closed whether the loop ends normally or an insert throws.
                    CloseRecordset(records, True)
                    End Try
                End If

                Finally
                CloseConnection(destinationConnection)
                End Try

            End If

            Finally
            ' The source connection is closed last, after the destination, whether the copy
            ' succeeded or threw.
            CloseConnection(sourceConnection)
            End Try

        End If


        records = Nothing
        sourceConnection = Nothing
        destinationConnection = Nothing

    End Sub


End Module
End Namespace
