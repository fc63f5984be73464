' Sets up Insight report items and collects the data their primary reports depend on.
' ConfigureReportItem fills one late-bound report item with its source database, report type, sort
' and parameter settings, chosen by report ID. ProcessReportFlags runs load, store and
' query-building steps on the item array, choosing them with a bit mask. These steps use the
' database from GetDbName and the first table of the "Insight Summary" report.
' CollectPrimaryReports walks each item's PrimaryReportID list, reads each report's stored status,
' asks the user at most once per call whether to collect, and writes each status back to its item;
' an item left as ConfigureReportItem sets it has no primary reports to walk.
Imports EVRENOManager60.Support.Common
Imports ReportDatabaseUtilities = EvrenoReporting.ReportDatabaseUtilities

Partial Public Class User
    Inherits EVRENOManager60.BaseClasses.SchemaAttributeManager

#Region "Variables"

#End Region

#Region " Private "

    ''' <summary>
    ''' Does nothing when pReportItem is Nothing. The item is late bound, so each property set below
    ''' is resolved at run time and raises an error if the object has no such member.
    ''' </summary>
    Private Sub ConfigureReportItem(ByVal pReportName As String, ByVal pReportID As String, ByVal pTableName As String, ByRef pReportItem As Object)

        Dim vIsReportOrdered As Boolean

        Dim vReportItemParameterType As Short
        Dim vReportItemParameterName As Object = Nothing
        Dim vReportItemParameterDescription As Object = Nothing
        Dim vReportType As Short
        Dim vDBName As String = ""
        Dim vIsParameterized As Boolean

        If Not IsNothing(pReportItem) Then
            ' Sorting is on by default; only the group of IDs 2, 3 and 17 to 21 turns it off.
            vIsReportOrdered = True
            ' An ID not listed here keeps the defaults and is still written to the item: empty
            ' database name, report type 0, not parameterized, parameter type 0.
            Select Case pReportID
                Case "UserInsightReportItem1"
                    ' Item 1 is the only report of type 1 and the only one that reads a file under
                    ' the application base path instead of the main database.
                    vDBName = System.IO.Path.Combine(_appBasePath, "EVRENOEnum.ark")
                    vReportType = 1
                    vIsParameterized = False
                Case "UserInsightReportItem2", _
                     "UserInsightReportItem3", _
                     "UserInsightReportItem17", _
                     "UserInsightReportItem18", _
                     "UserInsightReportItem19", _
                     "UserInsightReportItem20", _
                     "UserInsightReportItem21"
                    vDBName = GetDbName()
                    vReportType = 2
                    vIsReportOrdered = False
                    vIsParameterized = True
                    ' Parameter type 1 covers this whole group; item 16 alone uses type 2.
                    vReportItemParameterType = 1
                Case "UserInsightReportItem4", _
                     "UserInsightReportItem5", _
                     "UserInsightReportItem6", _
                     "UserInsightReportItem7", _
                     "UserInsightReportItem8", _
                     "UserInsightReportItem9", _
                     "UserInsightReportItem10", _
                     "UserInsightReportItem11", _
                     "UserInsightReportItem12", _
                     "UserInsightReportItem13", _
                     "UserInsightReportItem14", _
                     "UserInsightReportItem15"
                    vDBName = GetDbName()
                    vReportType = 2
                    vIsParameterized = False
                Case "UserInsightReportItem16"
                    vDBName = GetDbName()
                    vReportType = 2
                    vIsParameterized = True
                    vReportItemParameterType = 2
            End Select

            ' Runs for every ID, whichever branch was taken; parameter name and description stay
            ' Nothing unless this call sets them.
            TryBuildDateParameters(pReportID, vReportItemParameterName, vReportItemParameterDescription)

            With pReportItem
                .ReportID = pReportID
                .ReportName = pReportName
                .SourceDBName = vDBName
                ' Cleared on every configure, so a freshly configured item gives
                ' CollectPrimaryReports nothing to collect.
                .PrimaryReportID = Nothing
                .ReportType = vReportType
                .SetGridSortOrder = vIsReportOrdered
                .IsParameterized = vIsParameterized
                .ReportItemParameterType = vReportItemParameterType
                .ParameterName = vReportItemParameterName
                .ParameterType = vReportItemParameterDescription
            End With
        End If

    End Sub

    ''' <summary>
    ''' pReportFlags is a bit mask, and each set bit adds one step. The steps always run in this fixed
    ''' order. For example, 6 (2 + 4) stores the parameters and then loads them back, and 5 (1 +
    ''' 4) loads the items and then the parameter info. Bits above 64 are ignored.
    ''' </summary>
    Private Sub ProcessReportFlags(ByRef pReportItems As Object, ByVal pReportFlags As Short, ByVal pDomainName As String, ByVal pHostName As String)

        Dim vTableName() As String
        Dim vDBName As String

        ' Both lookups run even when no flag bit is set; only the first table name is used, by
        ' steps 1 and 32.
        vTableName = GetTableName(ReportIdFromCaption("Insight Summary"))
        vDBName = GetDbName()

        If (pReportFlags And 1) = 1 Then LoadInsightReportItems(pReportItems, vTableName(0))
        If (pReportFlags And 2) = 2 Then
            ' Parameters are stored at most once per domain: if tblInsightParameters already holds
            ' any row for pDomainName, step 2 does nothing.
            If ReportDatabaseUtilities.HasData("SELECT [Report ID] from [tblInsightParameters] WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(pDomainName), vDBName) = False Then
                StoreReportParameters(pDomainName, pReportItems, vDBName)
            End If
        End If
        If (pReportFlags And 4) = 4 Then LoadParameterInfo(pReportItems, vDBName, pDomainName)
        If (pReportFlags And 8) = 8 Then ApplyReportDetails(pReportItems, pDomainName, pHostName)
        ' This step takes the log source name instead of a table name.
        If (pReportFlags And 16) = 16 Then BuildSourceSqlQueries(pReportItems, pDomainName, pHostName, LogSourceName)
        If (pReportFlags And 32) = 32 Then BuildDisplaySqlQueries(pReportItems, pDomainName, pHostName, vTableName(0))
        If (pReportFlags And 64) = 64 Then BuildDetailDisplayQueries(pReportItems, pDomainName, pHostName)

        If Not IsNothing(vTableName) Then Erase vTableName

    End Sub

    ''' <summary>
    ''' Returns True only if at least one Collect call returned True. No items, no primary IDs, only
    ''' duplicates or declines, or an error before any success all give False. Example: R1 not
    ''' collected and collected successfully, plus R2 done and declined, gives True.
    ''' </summary>
    Private Function CollectPrimaryReports(ByRef pReportItems As Object, ByRef pDomainName As String, ByRef pHostName As String _
                                 , ByRef pWndHandle As Integer, ByRef pRefreshData As Boolean _
                                 , ByVal pIsScheduleMode As Boolean) As Boolean

        ' Any error is logged and jumps to ExitHere, so the result counts only the successful
        ' collections made before the error.
        On Error GoTo ErrHandler

        Dim vSubResult As Boolean

        Dim vStatus As String = ""

        Dim vReportID As String
        Dim vDBName As String
        Dim vBaseName As String
        Dim vResult As DialogResult

        Dim vIndex1 As Short
        Dim vIndex2 As Short

        Dim vUBound1 As Short
        Dim vUBound2 As Short

        Dim vCollectPrimaryReport As Boolean = False
        Dim vSuccessFullAttempts As Short = 0
        ' Keeps the dialog to at most one per call; later reports reuse whatever answer is left in
        ' vResult.
        Dim vHasUserSeenDataCollectionMessageForPrimaryReport As Boolean = False

        ' Report IDs already handled in this call, so a primary report shared by several items is
        ' collected only once.
        Dim vAlreadyCollectedList As Object = Nothing

        If Not IsNothing(pReportItems) Then
            vDBName = GetDbName()
            ' File name part of the database path. For example, "C:\Data\x.mdb" gives "x.mdb".
            ' With no directory separator, the whole path is kept.
            vBaseName = Mid(vDBName, InStrRev(vDBName, IO.Path.DirectorySeparatorChar) + 1)

            vUBound1 = UBound(pReportItems)
            For vIndex1 = 0 To vUBound1
                ' Items whose PrimaryReportID is Nothing are skipped.
                Dim vArrReportIDs As Object = pReportItems(vIndex1).PrimaryReportID

                If Not IsNothing(vArrReportIDs) Then
                    vUBound2 = UBound(vArrReportIDs)
                    For vIndex2 = 0 To vUBound2
                        ' Reset for each ID so a skipped or declined report never counts an
                        ' earlier success.
                        vSubResult = False
                        vReportID = vArrReportIDs(vIndex2)

                        ' The status is read before the duplicate check, so a repeated ID still
                        ' has its current status recorded on its item.
                        vStatus = ReportDatabaseUtilities.GetReportStatus(vReportID, vDBName, pDomainName, pHostName)

                        ' While the list is still Nothing, the ID is added and collected just like
                        ' an ID not yet in the list. Example: item A lists R1 and R2, item B lists
                        ' R2; B's R2 is not collected again and does not count as a success.
                        If Not IsNothing(vAlreadyCollectedList) Then
                            If ReportDatabaseUtilities.IsReportIDPresentInArray(vReportID, vAlreadyCollectedList) Then
                                vCollectPrimaryReport = False
                            Else
                                ReportDatabaseUtilities.AddReportIDToArray(vReportID, vAlreadyCollectedList)
                                vCollectPrimaryReport = True
                            End If
                        Else
                            ReportDatabaseUtilities.AddReportIDToArray(vReportID, vAlreadyCollectedList)
                            vCollectPrimaryReport = True
                        End If

                        If vCollectPrimaryReport = True Then
                            If vStatus = "Not collected" Then
                                ' A window handle of 0 collects without asking.
                                If pWndHandle <> 0 Then
                                    If Not vHasUserSeenDataCollectionMessageForPrimaryReport Then
                                        ' For the object-based built-in report type no dialog is
                                        ' shown. Without pRefreshData the answer is No and the
                                        ' seen flag stays unset, so every later not-collected
                                        ' report takes this same path.
                                        If ReportTypeSetting = ReportTypeEnum.ReportTypeObjectBasedBuiltinReport Then
                                            If pRefreshData = False Then
                                                vResult = MsgBoxResult.No
                                            Else
                                                vHasUserSeenDataCollectionMessageForPrimaryReport = True
                                                vResult = MsgBoxResult.Yes
                                            End If
                                        Else
                                            vHasUserSeenDataCollectionMessageForPrimaryReport = True
                                            vResult = MessageBox.Show("Data for some of the Insight report(s) has not been collected yet. Data Collection will now start. This may take several minutes to complete depending on number of objects in the directory. " & vbCrLf & vbCrLf & "Do you wish to proceed?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                        End If
                                    End If
                                Else
                                    vResult = MsgBoxResult.Yes
                                End If

                                If vResult = MsgBoxResult.Yes Then
                                    vSubResult = Collect(vStatus, vReportID, 1, vBaseName, pWndHandle, False, pIsScheduleMode, Nothing, False)
                                Else
                                    ' Declining ends only this item's ID list, and this ID's
                                    ' status is not written to the item. The item loop goes on,
                                    ' since vStatus is not Canceled here.
                                    Exit For
                                End If

                            ElseIf vStatus = "Canceled" Then
                                ' Unlike the not-collected branch, the report type does not
                                ' suppress the dialog here.
                                If pWndHandle <> 0 Then
                                    If Not vHasUserSeenDataCollectionMessageForPrimaryReport Then
                                        vHasUserSeenDataCollectionMessageForPrimaryReport = True
                                        vResult = MessageBox.Show("Data for some of the Insight report(s) has not been collected yet. Data Collection will now start. This may take several minutes to complete depending on number of objects in the directory. " & vbCrLf & vbCrLf & "Do you wish to proceed?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                    End If
                                Else
                                    vResult = MsgBoxResult.Yes
                                End If

                                If vResult = MsgBoxResult.Yes Then
                                    ' Same call as for a not-collected report except that the
                                    ' sixth argument is True.
                                    vSubResult = Collect(vStatus, vReportID, 1, vBaseName, pWndHandle, True, pIsScheduleMode, Nothing, False)
                                Else
                                    ' vStatus is Canceled here, so the check after the inner loop
                                    ' also ends the walk over items.
                                    Exit For
                                End If

                            ElseIf vStatus = "Done" Then
                                ' With a window handle of 0, vResult is not set here. A
                                ' completed report is then recollected only if an earlier
                                ' report in this call left vResult at Yes.
                                If pWndHandle <> 0 Then
                                    If Not vHasUserSeenDataCollectionMessageForPrimaryReport Then
                                        vHasUserSeenDataCollectionMessageForPrimaryReport = True
                                        ' Without pRefreshData a completed report is not
                                        ' recollected. With it, the object-based built-in type
                                        ' recollects without asking and other types ask first.
                                        If pRefreshData Then
                                            If ReportTypeSetting = ReportTypeEnum.ReportTypeObjectBasedBuiltinReport Then
                                                vResult = MsgBoxResult.Yes
                                            Else
                                                vResult = MessageBox.Show("Data for some of the Insight report(s) has not been collected yet. Data Collection will now start. This may take several minutes to complete depending on number of objects in the directory. " & vbCrLf & vbCrLf & "Do you wish to proceed?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                            End If
                                        Else
                                            vResult = MsgBoxResult.No
                                        End If
                                    End If
                                End If

                                If vResult = MsgBoxResult.Yes Then
                                    ' pRefreshData is passed through as the sixth argument.
                                    vSubResult = Collect(vStatus, vReportID, 1, vBaseName, pWndHandle, pRefreshData, pIsScheduleMode, Nothing, False)
                                Else
                                    Exit For
                                End If
                            End If
                        End If

                        ' Uses the position in the item's own ID list, so each recorded status
                        ' lines up with its entry in PrimaryReportID.
                        pReportItems(vIndex1).SetPrimaryReportCollectionStatus(vIndex2, vStatus)
                        If vSubResult Then vSuccessFullAttempts = vSuccessFullAttempts + 1

                        ' A report whose status is still Canceled at this point stops both loops:
                        ' this Exit For ends the ID list and the matching check below ends the
                        ' item loop.
                        If vStatus = "Canceled" Then Exit For
                    Next
                End If

                ' vStatus holds the status read last, from this item or, for an item with no IDs,
                ' from an earlier one.
                If vStatus = "Canceled" Then Exit For
            Next
        End If

ExitHere:
        ' Any single successful collection makes the whole call succeed, even if later reports
        ' were declined or failed.
        If vSuccessFullAttempts > 0 Then
            CollectPrimaryReports = True
        Else
            CollectPrimaryReports = False
        End If
        Exit Function

ErrHandler:
        ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, LogSourceName, "CollectPrimaryReportForInsightReportItems")
        ' Resume clears the error and leaves through ExitHere, so callers get True or False
        ' instead of an exception.
        Resume ExitHere

    End Function

#End Region

End Class
