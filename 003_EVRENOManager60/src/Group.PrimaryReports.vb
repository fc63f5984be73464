Imports System.IO
Imports System.Windows.Forms
Imports EVRENOManager60.Support.Common
Imports EvrenoReporting

Partial Public Class Group
    
#Region " Apply Report Parameters "
    '************************************************************************************
    'Procedure Name : ApplyReportParameters 
    'Purpose        : Fill the report parameter info of the given report item

    'Inputs         : ReportName -> Report name
    '                 ReportID -> Report ID
    '                 TableName -> Table name
    '                 ReportItem -> Report item
    'Outputs        : ReportItem
    'Returns        : None
    'Date           : 7th March 2012
    '************************************************************************************
    Private Sub ApplyReportParameters(ByVal ReportName As String,
                                      ByVal ReportID As String,
                                      ByVal TableName As String,
                                      ByRef ReportItem As Object)
        ' A ReportID matching no case still gets filled, with an empty SourceDBName, ReportType 0
        ' and IsParameterized False.
        Dim strSourceDBPath As String = ""
        Dim bParameterized As Boolean
        ' This is never set True, so SetGridSortOrder is always False.
        Dim bSetGridSortOrder As Boolean
        ' This stays 0 for items that are not parameterized. It is 1 for domain-scoped items and 2
        ' for group-scoped ones.
        Dim nReportItemParameterType As Short
        Dim strParameterName As Object = Nothing
        Dim strParameterType As Object = Nothing
        Dim nReportType As Short

        ' With ReportItem Nothing no member is touched. Members are bound late, so a ReportItem
        ' object without one of these members fails at run time.
        If ReportItem IsNot Nothing Then
            Select Case ReportID
                Case "GroupInsightReportItem1"
                    strSourceDBPath = Path.Combine(_appPath, "EVRENOEnum.ark")
                    nReportType = 1 'DB Based
                    bParameterized = False
                Case "GroupInsightReportItem2", "GroupInsightReportItem3", "GroupInsightReportItem14"
                    strSourceDBPath = GetDbName()
                    nReportType = 2 ' Object Based
                    bSetGridSortOrder = False
                    bParameterized = True
                    nReportItemParameterType = 1 ' Domain
                Case "GroupInsightReportItem5", "GroupInsightReportItem6", "GroupInsightReportItem8"
                    strSourceDBPath = GetDbName()
                    nReportType = 2 ' Object Based
                    bParameterized = True
                    nReportItemParameterType = 2 ' Group
                Case "GroupInsightReportItem4", "GroupInsightReportItem7", "GroupInsightReportItem9", "GroupInsightReportItem10", "GroupInsightReportItem11", "GroupInsightReportItem12", "GroupInsightReportItem13"
                    strSourceDBPath = GetDbName()
                    nReportType = 2
                    bParameterized = False
            End Select

            'Get the parameter name appropriate for the given item
            TryGetReportParameters(ReportID, strParameterName, strParameterType)

            'Fill the data values
            ReportItem.ReportID = ReportID
            ReportItem.ReportName = ReportName
            ReportItem.SourceDBName = strSourceDBPath
            ' A Nothing PrimaryReportID is skipped by the prerequisite check in
            ' CollectPrimaryReportForInsightReportItems.
            ReportItem.PrimaryReportID = Nothing
            ReportItem.ReportType = nReportType
            ReportItem.SetGridSortOrder = bSetGridSortOrder
            ReportItem.IsParameterized = bParameterized
            ReportItem.ReportItemParameterType = nReportItemParameterType
            ReportItem.ParameterName = strParameterName
            ReportItem.ParameterType = strParameterType

        End If

    End Sub

#End Region

#Region " Run Insight Report Tasks "
    '************************************************************************************
    'Procedure Name : RunInsightReportTasks
    'Purpose        : Runs the insight report tasks requested by the report flag

    'Inputs         : eReportFlag -> Report flag
    '                 DomainName -> Domain name
    '                 HostName -> Host name
    'Outputs        : None
    'Returns        : None
    'Date           : 7th March 2012
    '************************************************************************************
    Private Sub RunInsightReportTasks(ByRef objReportItems As Object, _
                                     ByVal eReportFlag As Short, _
                                     ByVal DomainName As String, _
                                     ByVal HostName As String)
        'Get Table Name
        Dim strTableName() As String = GetTableName(ReportIdByTabName("Insight Summary"))
        Dim strSourceDatabaseName As String


        'Get the source database name
        strSourceDatabaseName = GetDbName()

        ' eReportFlag is a bit set, and the steps always run in this fixed order whatever bits are
        ' set. For example, 5 (1 + 4) loads the items and then the parameter info; 127 runs every
        ' step.
        If (eReportFlag And 1) = 1 Then
            'Load the report items
            LoadInsightReportItems(objReportItems, strTableName(0))
        End If

        ' This step and steps 4, 8, 16 and 64 do not use the table name. Bits 1 and 32 need
        ' GetTableName to return at least one element.
        If (eReportFlag And 2) = 2 Then
            'Check if the data for given domain has been already written. If its not written, then store it.
            If Not ReportDatabaseUtilities.HasData("SELECT [Report ID] from [tblInsightParameters] WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(DomainName), strSourceDatabaseName) Then
                StoreReportParameters(DomainName, objReportItems, strSourceDatabaseName)
            End If
        End If

        If (eReportFlag And 4) = 4 Then
            LoadReportParameterInfo(objReportItems, strSourceDatabaseName, DomainName)
        End If

        If (eReportFlag And 8) = 8 Then
            ProcessReportItems(objReportItems, DomainName, HostName)
        End If

        If (eReportFlag And 16) = 16 Then
            SetSourceSqlQueries(objReportItems, DomainName, HostName, LogSourceName)
        End If

        If (eReportFlag And 32) = 32 Then
            SetDisplaySqlQueries(objReportItems, DomainName, HostName, strTableName(0))
        End If

        If (eReportFlag And 64) = 64 Then
            SetDetailDisplaySqlQueries(objReportItems, DomainName, HostName)
        End If

        If Not IsNothing(strTableName) Then
            strTableName = Nothing
        End If

    End Sub

#End Region

#Region " CollectPrimaryReportForInsightReportItems "

    '**********************************************************************************************************
    ' Procedure Name			:	CollectPrimaryReportForInsightReportItems
    ' Purpose					:	This function will check if Primary insight reports are collected or not. 
    ' Inputs					:	strFullReportName : full report name 
    '                               DomainName : give domain name 
    '                               iCollectDataIfUncollected : ask user before collecting leaf node ( -1,0)   
    '                               bRecollect :  given report should be recollected. 
    '                               Summarize : summarize the collected data
    ' Outputs					:	None.
    ' Date						:	4th July 2012
    '**********************************************************************************************************
    Private Function CollectPrimaryReportForInsightReportItems(ByRef objReportItems As Object,
                                                               ByRef strFullReportName As String,
                                                               ByRef DomainName As String,
                                                               ByRef iCollectDataIfUncollected As Integer,
                                                               ByRef bRecollect As Boolean,
                                                               ByVal Summarize As Boolean) As Boolean
        ' Any runtime error, including a non-array objReportItems or PrimaryReportID reaching UBound, is logged
        ' and ends the scan early. The result then still reports whether anything was collected
        ' before the error.
        On Error GoTo ErrHndlr
        Dim nCollectedCount As Short
        Dim iUserResp As DialogResult
        Dim bIsCollected As Boolean
        Dim bCanCollect As Boolean
        Dim sServerName As String
        Dim sShortReportName As String
        Dim bUserRespRecd As Boolean
        Dim sCollectStatus As String = ""
        Dim sPrimaryReportID As Object
        Dim i As Short
        Dim asReportIDArray As Object = Nothing
        Dim j As Short
        Dim sReportID As String

        If Not IsNothing(objReportItems) Then
            sServerName = GetDbName()
            ' Keeps the text after the last directory separator of the database path, so "C:\Data\Rep.mdb"
            ' gives "Rep.mdb". With no separator InStrRev returns 0 and the whole path is kept.
            sShortReportName = Mid(sServerName, InStrRev(sServerName, IO.Path.DirectorySeparatorChar) + 1)
            nCollectedCount = 0
            bUserRespRecd = False
            For i = 0 To UBound(objReportItems)
                ' An item with prerequisites must hold an array of report IDs here, since its
                ' bounds are walked below.
                sPrimaryReportID = objReportItems(i).PrimaryReportID

                'Check the dependent report(s) of the current item
                If Not IsNothing(sPrimaryReportID) Then
                    For j = 0 To UBound(sPrimaryReportID)
                        bIsCollected = False
                        sReportID = CStr(sPrimaryReportID(j))

                        'To address issues with case sensitivity Feb2005
                        sCollectStatus = ReportDatabaseUtilities.GetReportStatus(sReportID, sServerName, strFullReportName, DomainName)
                        ' Report IDs already seen in this call are tracked across all items. A
                        ' prerequisite shared by several items is checked for collection only the
                        ' first time; later hits just record its status.
                        If Not IsNothing(asReportIDArray) Then
                            If ReportDatabaseUtilities.IsReportIDPresentInArray(sReportID, asReportIDArray) Then
                                'The report ID is already in the list
                                bCanCollect = False
                            Else
                                ReportDatabaseUtilities.AddReportIDToArray(sReportID, asReportIDArray)
                                bCanCollect = True
                            End If
                        Else
                            ReportDatabaseUtilities.AddReportIDToArray(sReportID, asReportIDArray)
                            bCanCollect = True
                        End If
                        'To address issues with case sensitivity Feb2005 - Ends


                        If bCanCollect Then
                            Select Case sCollectStatus
                                Case "Not collected"

                                    ' A nonzero value such as -1 means the collection must be
                                    ' confirmed. Zero collects without asking.
                                    If iCollectDataIfUncollected Then
                                        ' Only one prompt is shown per call. Once bUserRespRecd is
                                        ' set, the same answer is reused for every later
                                        ' prerequisite of every item.
                                        If Not bUserRespRecd Then
                                            ' Object-based built-in reports never prompt.
                                            ' Uncollected data is collected for them only when
                                            ' bRecollect is set, and bUserRespRecd stays False so
                                            ' the check repeats.
                                            If ReportType = ReportTypeEnum.ReportTypeObjectBasedBuiltinReport Then
                                                If Not bRecollect Then
                                                    iUserResp = DialogResult.No
                                                Else
                                                    bUserRespRecd = True
                                                    iUserResp = DialogResult.Yes
                                                End If
                                            Else
                                                'Ask if user wants to start collection 
                                                bUserRespRecd = True
                                                iUserResp = MessageBox.Show("Data for some of the Insight report(s) has not been collected yet. Data Collection will now start. This may take several minutes to complete depending on number of objects in the directory. " & vbCrLf & vbCrLf & "Do you wish to proceed?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                            End If
                                        End If
                                    Else
                                        iUserResp = DialogResult.Yes
                                    End If

                                    If iUserResp = DialogResult.Yes Then
                                        bIsCollected = Collect(sCollectStatus, sReportID, 1, sShortReportName, iCollectDataIfUncollected, False, Summarize, Nothing, False)
                                    Else
                                        ' Exit For leaves only this item's prerequisite loop. It
                                        ' skips SetPrimaryReportCollectionStatus for this and the
                                        ' item's remaining prerequisites. The outer loop still
                                        ' goes on to the next item.
                                        Exit For
                                    End If

                                Case "Canceled"
                                    If iCollectDataIfUncollected Then
                                        If Not bUserRespRecd Then
                                            bUserRespRecd = True
                                            iUserResp = MessageBox.Show("Data for some of the Insight report(s) has not been collected yet. Data Collection will now start. This may take several minutes to complete depending on number of objects in the directory. " & vbCrLf & vbCrLf & "Do you wish to proceed?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                        End If
                                    Else
                                        iUserResp = DialogResult.Yes
                                    End If

                                    If iUserResp = DialogResult.Yes Then
                                        bIsCollected = Collect(sCollectStatus, sReportID, 1, sShortReportName, iCollectDataIfUncollected, True, Summarize, Nothing, False)
                                    Else
                                        Exit For
                                    End If

                                ' Reports already done are collected again only when bRecollect is
                                ' set. Otherwise the answer is No and this item's loop ends; without
                                ' confirmation Collect is called and keeps the stored data.
                                Case "Done"
                                    If iCollectDataIfUncollected Then
                                        If Not bUserRespRecd Then
                                            If bRecollect Then
                                                bUserRespRecd = True
                                                If ReportType = ReportTypeEnum.ReportTypeObjectBasedBuiltinReport Then
                                                    iUserResp = DialogResult.Yes
                                                Else
                                                    iUserResp = MessageBox.Show("Data for some of the Insight report(s) has not been collected yet. Data Collection will now start. This may take several minutes to complete depending on number of objects in the directory. " & vbCrLf & vbCrLf & "Do you wish to proceed?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                                End If
                                            Else
                                                iUserResp = DialogResult.No
                                            End If
                                        End If
                                    Else
                                        iUserResp = DialogResult.Yes
                                    End If

                                    If iUserResp = DialogResult.Yes Then
                                        bIsCollected = Collect(sCollectStatus, sReportID, 1, sShortReportName, iCollectDataIfUncollected, bRecollect, Summarize, Nothing, False)
                                    Else
                                        Exit For
                                    End If
                            End Select
                        End If

                        ' The status is recorded for duplicates too, using the status just read
                        ' for this report ID.
                        objReportItems(i).SetPrimaryReportCollectionStatus(j, sCollectStatus)
                        If bIsCollected Then
                            nCollectedCount = nCollectedCount + 1
                        End If

                        ' If the status still reads Canceled after the collection step, the scan
                        ' of this item stops.
                        If sCollectStatus = "Canceled" Then
                            Exit For
                        End If
                    Next
                End If

                ' A Canceled status also stops the whole scan, so later items are neither checked
                ' nor collected.
                If sCollectStatus = "Canceled" Then
                    Exit For
                End If
            Next

        End If

ExitFunct:
        ' The result is True only if at least one prerequisite was collected in this call. It is
        ' False when objReportItems is Nothing, nothing needed collecting, or the user declined.
        If nCollectedCount > 0 Then
            CollectPrimaryReportForInsightReportItems = True
        Else
            CollectPrimaryReportForInsightReportItems = False
        End If
        Exit Function
ErrHndlr:
        ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, LogSourceName, _
                   "CollectPrimaryReportForInsightReportItems")
        ' Resume clears the error before returning, so callers see only the Boolean result.
        Resume ExitFunct
    End Function
#End Region

End Class
