' Sets up the Insight report items for a computer account and gathers the primary reports they
' depend on. SetReportProperties gives each item its source database, report type and parameter
' flags from its report ID. BuildReportQuery makes the property-row query for the sixteen Insight
' items. ApplyReportOptions runs a chosen subset of setup steps over the whole item collection.
' CollectPrimaryReports walks every item's primary report IDs, looks up each status in the
' database named by GetDbName and may start collection, asking the user first when a window handle
' is given. SetPrimaryReportInfo fills a child item's primary report IDs, full names and statuses,
' which CollectPrimaryReports later reads.
Imports System.Windows.Forms
Imports EvrenoReporting

Partial Public Class ComputerAccount

    ''' <summary>
    ''' The where clause is added only when the Select Case produced SQL. For an ID outside the
    ''' sixteen Insight items, strSQL keeps its initial value, and when
    ''' ReportDatabaseUtilities.ISEmpty treats that as empty the function returns an empty query.
    ''' </summary>
    Private Function BuildReportQuery(ByVal ReportID As String, ByVal DomainName As String, ByVal HostName As String, ByVal TableName As String) As String
        Dim strQuery As String
        Dim strWhereClause As String
        Dim strOrderClause As String
        Dim strSQL As String

        strOrderClause = ""
        strSQL = ""
        strQuery = ""

        Select Case ReportID
            Case "ComputerAccountInsightReportItem1", "ComputerAccountInsightReportItem2", _
                 "ComputerAccountInsightReportItem3", "ComputerAccountInsightReportItem4", "ComputerAccountInsightReportItem5", _
                 "ComputerAccountInsightReportItem6", "ComputerAccountInsightReportItem7", "ComputerAccountInsightReportItem8", "ComputerAccountInsightReportItem9", "ComputerAccountInsightReportItem10", _
                 "ComputerAccountInsightReportItem11", "ComputerAccountInsightReportItem12", "ComputerAccountInsightReportItem13", "ComputerAccountInsightReportItem14", "ComputerAccountInsightReportItem15", _
                 "ComputerAccountInsightReportItem16"
                ' All sixteen items read the same two columns from the same table, so the rows
                ' differ only by the [Report ID] value in the where clause.
                strSQL = "Select [Property Name], [Property ValueText] from " & TableName
        End Select

        If ReportDatabaseUtilities.ISEmpty(strSQL) = False Then
            ' Domain, host and report ID go through Quotes, but TableName is joined into the SQL
            ' as given. For ID "ComputerAccountInsightReportItem3", the query is the select from
            ' TableName, a space, the three-part where clause, a space and then the order clause,
            ' which is always empty here.
            strWhereClause = "where [DomainName] = " & ReportDatabaseUtilities.Quotes(DomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(HostName) & " and [Report ID] = " & ReportDatabaseUtilities.Quotes(ReportID)
            strQuery = strSQL & Strings.Space(1) & strWhereClause & Strings.Space(1) & strOrderClause
        End If

        BuildReportQuery = strQuery
    End Function

    ''' <summary>
    ''' theItem is late-bound, so the properties set in the With block must exist on whatever object
    ''' is passed. If theItem is Nothing the sub does nothing.
    ''' </summary>
    Private Sub SetReportProperties(ByVal ReportName As String, ByVal ReportID As String, ByVal TableName As String, ByRef theItem As Object)
        Dim objParamValue As Object
        Dim objParamPrompt As Object
        Dim strSourceDBName As String
        Dim intReportType As Short
        Dim blnSetGridSortOrder As Boolean
        Dim blnIsParameterized As Boolean
        Dim intReportItemParamType As Short

        strSourceDBName = ""
        objParamValue = Nothing
        objParamPrompt = Nothing

        ' An ID matched by no Case keeps the defaults: an empty source name, report type 0, both
        ' flags False and parameter type 0.
        If Not theItem Is Nothing Then
            Select Case ReportID
                Case "ComputerAccountInsightReportItem1"
                    ' Item 1 reads from EVRENOEnum.ark under _appPath2. Every other item uses the
                    ' database from GetDbName.
                    strSourceDBName = System.IO.Path.Combine(_appPath2, "EVRENOEnum.ark")
                    intReportType = 1
                    blnIsParameterized = False
                ' These three IDs are the only parameterized items, and the only ones that set
                ' SetGridSortOrder and ReportItemParameterType. For the other IDs those two stay
                ' False and 0.
                Case "ComputerAccountInsightReportItem2", "ComputerAccountInsightReportItem3", "ComputerAccountInsightReportItem13"
                    strSourceDBName = GetDbName()
                    intReportType = 2
                    blnSetGridSortOrder = False
                    blnIsParameterized = True
                    intReportItemParamType = 1
                Case "ComputerAccountInsightReportItem4", "ComputerAccountInsightReportItem5", "ComputerAccountInsightReportItem6", "ComputerAccountInsightReportItem7", "ComputerAccountInsightReportItem8", _
                     "ComputerAccountInsightReportItem9", "ComputerAccountInsightReportItem10", "ComputerAccountInsightReportItem11", "ComputerAccountInsightReportItem12", "ComputerAccountInsightReportItem14", _
                     "ComputerAccountInsightReportItem15", "ComputerAccountInsightReportItem16"
                    strSourceDBName = GetDbName()
                    intReportType = 2
                    blnIsParameterized = False
            End Select

            ' Runs for every ID, matched or not, after the Select Case. Its two ByRef outputs
            ' become ParameterName and ParameterType, in that order.
            RequiresDateParameters(ReportID, objParamValue, objParamPrompt)

            With theItem
                .ReportID = ReportID
                .ReportName = ReportName
                .SourceDBName = strSourceDBName
                ' PrimaryReportID is reset here. CollectPrimaryReports skips any item whose
                ' PrimaryReportID is still Nothing, so these IDs must be set later, for example by
                ' SetPrimaryReportInfo.
                .PrimaryReportID = Nothing
                .ReportType = intReportType
                .SetGridSortOrder = blnSetGridSortOrder
                .IsParameterized = blnIsParameterized
                .ReportItemParameterType = intReportItemParamType
                .ParameterName = objParamValue
                .ParameterType = objParamPrompt
            End With
        End If
    End Sub

    'with SQL query for Insight report item
    Private Sub ApplyReportOptions(ByRef objReportItems As Object, ByVal ReportFlags As Short, ByVal DomainName As String, ByVal HostName As String)
        ' ReportFlags is a bit mask, and each set bit runs one step in fixed order. For example, 33
        ' loads the report items (1) and sets display queries (32). Bits 1 and 32 read
        ' strTableNames(0), so GetTableName must return at least one name for them.
        Dim strTableNames() As String
        ' The table list is fetched on every call, even when no flag that reads it is set.
        Dim strEnumDBName As String

        'Table name
        strTableNames = GetTableName(ReportIdByTabName("Insight Summary"))

        ' This one database name serves bits 2 and 4. Bits 8, 16 and 64 get only the domain and
        ' host.
        strEnumDBName = GetDbName()

        'Params for Computer Account Insight 
        If (ReportFlags And 1) = 1 Then
            LoadInsightReportItems(objReportItems, strTableNames(0))
        End If

        ' Parameter values are filled only when tblInsightParameters has no row for the domain.
        ' Once rows exist, later calls with bit 2 leave them as they are.
        If (ReportFlags And 2) = 2 Then
            If Not ReportDatabaseUtilities.HasData("SELECT [Report ID] from [tblInsightParameters] WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(DomainName), strEnumDBName) Then
                FillReportParameterValues(DomainName, objReportItems, strEnumDBName)
            End If
        End If

        If (ReportFlags And 4) = 4 Then
            ApplyDateParameterInfo(objReportItems, strEnumDBName, DomainName)
        End If

        If (ReportFlags And 8) = 8 Then
            UpdateReportSources(objReportItems, DomainName, HostName)
        End If

        If (ReportFlags And 16) = 16 Then
            ' Bit 16 also passes this class's ClassName, which the other steps don't get.
            SetSourceSqlQueries(objReportItems, DomainName, HostName, ClassName)
        End If

        If (ReportFlags And 32) = 32 Then
            SetReportDisplaySqlQueries(objReportItems, DomainName, HostName, strTableNames(0))
        End If

        If (ReportFlags And 64) = 64 Then
            SetDetailReportDisplaySqlQueries(objReportItems, DomainName, HostName)
        End If

        If Not IsNothing(strTableNames) Then
            strTableNames = Nothing
        End If
    End Sub

    'set the primary report collection status for the insight report items for a computer
    Private Function CollectPrimaryReports(ByRef objReportItems As Object, ByRef strDomainName As String, ByRef strHostName As String, ByRef lngWndHandle As Integer, ByRef blnRefreshData As Boolean, ByVal blnIsScheduleMode As Boolean) As Boolean
        ' Returns True only if at least one Collect call returned True. Report IDs already
        ' collected, declined, or skipped as duplicates don't count.
        Dim blnIsPrimaryReportCollectionRequired As Boolean
        Dim blnItemCollectionStatus As Boolean
        Dim intInsightReportIndex As Short
        Dim intPrimaryReportsCount As Short
        Dim intPrimaryReportsIndex As Short
        Dim strReportID As String
        Dim strEnumDBName As String
        Dim strDBFileName As String
        Dim strReportCollectionStatus As String
        Dim objPrimaryReportIDs As Object
        ' Starts as Nothing and collects every primary ID seen during this call. A primary report
        ' shared by several items is checked for collection only the first time; later occurrences
        ' just record its status.
        Dim objSummaryReportIDs As Object
        Dim intMbResponse As DialogResult

        ' Makes sure the prompt appears at most once per call. After the first answer,
        ' intMbResponse keeps that answer for every later report that needs collection.
        Dim bLogContinueDataCollection As Boolean

        ' Any runtime error is logged, and the function then returns based on the reports counted
        ' before the error.
        On Error GoTo PROC_ERR
        strDBFileName = ""

        If Not IsNothing(objReportItems) Then
            strEnumDBName = GetDbName()
            ' Takes the file name after the last directory separator, e.g. "C:\Data\Site.db" gives
            ' "Site.db". With no separator the whole string is kept.
            strDBFileName = Strings.Mid(strEnumDBName, InStrRev(strEnumDBName, IO.Path.DirectorySeparatorChar) + 1)

            intPrimaryReportsCount = 0
            bLogContinueDataCollection = False

            ' objReportItems must be an array, because UBound fails on anything else and control
            ' goes to PROC_ERR.
            For intInsightReportIndex = 0 To UBound(objReportItems)
                objPrimaryReportIDs = objReportItems(intInsightReportIndex).PrimaryReportID
                If Not IsNothing(objPrimaryReportIDs) Then
                    For intPrimaryReportsIndex = 0 To UBound(objPrimaryReportIDs)
                        blnItemCollectionStatus = False
                        strReportID = CStr(objPrimaryReportIDs(intPrimaryReportsIndex))

                        strReportCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, strEnumDBName, strDomainName, strHostName)

                        If Not IsNothing(objSummaryReportIDs) Then
                            If ReportDatabaseUtilities.IsReportIDPresentInArray(strReportID, objSummaryReportIDs) Then
                                blnIsPrimaryReportCollectionRequired = False
                            Else
                                Call ReportDatabaseUtilities.AddReportIDToArray(strReportID, objSummaryReportIDs)
                                blnIsPrimaryReportCollectionRequired = True
                            End If
                        Else
                            Call ReportDatabaseUtilities.AddReportIDToArray(strReportID, objSummaryReportIDs)
                            blnIsPrimaryReportCollectionRequired = True    'Primary report ID is not found. So need to collect this.
                        End If

                        If blnIsPrimaryReportCollectionRequired = True Then
                            'Report info is not available in the ADInfo
                            If strReportCollectionStatus = "Not collected" Then
                                ' When lngWndHandle is 0, collection runs without asking.
                                If lngWndHandle <> 0 Then
                                    If bLogContinueDataCollection = False Then
                                        ' Object-based built-in reports never show a dialog. They
                                        ' go ahead only when blnRefreshData is True; otherwise the
                                        ' answer is No and bLogContinueDataCollection stays False,
                                        ' so the next item is judged again.
                                        If ReportType = Support.Common.ReportTypeEnum.ReportTypeObjectBasedBuiltinReport Then
                                            If blnRefreshData = False Then
                                                intMbResponse = DialogResult.No
                                            Else
                                                bLogContinueDataCollection = True
                                                intMbResponse = DialogResult.Yes
                                            End If
                                        Else
                                            bLogContinueDataCollection = True
                                            intMbResponse = MessageBox.Show("Data for some of the Insight report(s) has not been collected yet. Data Collection will now start. This may take several minutes to complete depending on number of objects in the directory. " & vbNewLine & vbNewLine & "Do you wish to proceed?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                        End If

                                    End If
                                Else
                                    intMbResponse = DialogResult.Yes
                                End If
                                If intMbResponse = DialogResult.Yes Then
                                    blnItemCollectionStatus = Collect(strReportCollectionStatus, strReportID, 1, strDBFileName, lngWndHandle, False, blnIsScheduleMode, Nothing, False)
                                Else
                                    ' Exit For leaves only the inner loop over this item's primary
                                    ' reports. The outer loop moves on to the next item unless the
                                    ' status is "Canceled".
                                    Exit For
                                End If
                                'Report collection is canceled by the user in EVRENO
                            ElseIf strReportCollectionStatus = "Canceled" Then
                                If lngWndHandle <> 0 Then
                                    If bLogContinueDataCollection = False Then
                                        bLogContinueDataCollection = True
                                        intMbResponse = MessageBox.Show("Data for some of the Insight report(s) has not been collected yet. Data Collection will now start. This may take several minutes to complete depending on number of objects in the directory. " & vbNewLine & vbNewLine & "Do you wish to proceed?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                    End If
                                Else
                                    intMbResponse = DialogResult.Yes
                                End If
                                If intMbResponse = DialogResult.Yes Then
                                    ' The sixth Collect argument depends on the status: True after
                                    ' a cancel, False for reports not yet collected, and
                                    ' blnRefreshData for "Done".
                                    blnItemCollectionStatus = Collect(strReportCollectionStatus, strReportID, 1, strDBFileName, lngWndHandle, True, blnIsScheduleMode, Nothing, False)
                                Else
                                    Exit For
                                End If
                            ElseIf strReportCollectionStatus = "Done" Then
                                If lngWndHandle <> 0 Then
                                    If bLogContinueDataCollection = False Then
                                        ' Reports already marked "Done" are collected again only
                                        ' when a refresh is requested. Without refresh the answer
                                        ' is No and the remaining primary reports of this item are
                                        ' skipped.
                                        If blnRefreshData = True Then
                                            bLogContinueDataCollection = True
                                            If ReportType = Support.Common.ReportTypeEnum.ReportTypeObjectBasedBuiltinReport Then
                                                intMbResponse = DialogResult.Yes
                                            Else
                                                intMbResponse = MessageBox.Show("Data for some of the Insight report(s) has not been collected yet. Data Collection will now start. This may take several minutes to complete depending on number of objects in the directory. " & vbNewLine & vbNewLine & "Do you wish to proceed?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                            End If
                                        Else
                                            intMbResponse = DialogResult.No
                                        End If
                                    End If
                                Else
                                    intMbResponse = DialogResult.Yes
                                End If
                                If intMbResponse = DialogResult.Yes Then
                                    blnItemCollectionStatus = Collect(strReportCollectionStatus, strReportID, 1, strDBFileName, lngWndHandle, blnRefreshData, blnIsScheduleMode, Nothing, False)
                                Else
                                    Exit For
                                End If
                            End If
                        End If

                        ' Records the status at the same index as the primary ID. This is skipped
                        ' for a report whose loop ended through an Exit For above.
                        objReportItems(intInsightReportIndex).SetPrimaryReportCollectionStatus(intPrimaryReportsIndex, strReportCollectionStatus)

                        If blnItemCollectionStatus = True Then
                            intPrimaryReportsCount = intPrimaryReportsCount + 1
                        End If

                        If strReportCollectionStatus = "Canceled" Then Exit For
                    Next
                End If

                ' strReportCollectionStatus keeps its value across items, so an item with no
                ' primary IDs is tested against the last status from an earlier item.
                If strReportCollectionStatus = "Canceled" Then Exit For
            Next

        End If

PROC_EXIT:
        ' Also reached after an error, so the result reflects only the collections finished before
        ' the failure.
        If intPrimaryReportsCount > 0 Then
            CollectPrimaryReports = True
        Else
            CollectPrimaryReports = False
        End If

        Exit Function

PROC_ERR:
        ' The log entry names the procedure "CollectPrimaryReportForInsightReportItems", not
        ' CollectPrimaryReports.
        Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, ClassName, "CollectPrimaryReportForInsightReportItems")
        Resume PROC_EXIT

    End Function

    'Set the primary report detail info for a insight report item
    Private Sub SetPrimaryReportInfo(ByRef strReportID As String, ByRef strDomainName As String, ByRef strHostName As String, ByRef strEnumDBName As String, ByRef objChildReportItem As Object)
        Dim objTabNames As Object
        Dim objPrimaryReportID As Object
        Dim strPrimaryReportFullName As Object
        Dim strCollectionStatus As Object

        objTabNames = Nothing
        objPrimaryReportID = Nothing
        strPrimaryReportFullName = Nothing
        strCollectionStatus = Nothing

        ' The child item is changed only when SetInsightItemCategory returns True. Otherwise its
        ' primary report properties keep their earlier values.
        If SetInsightItemCategory(strReportID, objTabNames) Then
            ' Each step feeds the next: the tab names give the primary IDs, and those IDs drive
            ' both the full names and the statuses, so the order of these calls must be kept.
            CopyIndexedValues(objTabNames, objPrimaryReportID)
            objChildReportItem.PrimaryReportID = objPrimaryReportID

            CopyTransformedValues(objPrimaryReportID, strPrimaryReportFullName)
            objChildReportItem.PrimaryReportFullName = strPrimaryReportFullName

            ' Statuses are looked up per domain and host in the given database, the same source
            ' that CollectPrimaryReports reads through GetReportStatus.
            FillReportStatuses(objPrimaryReportID, strEnumDBName, strDomainName, strHostName, strCollectionStatus)
            objChildReportItem.PrimaryReportCollectionStatus = strCollectionStatus
        End If
    End Sub
End Class
