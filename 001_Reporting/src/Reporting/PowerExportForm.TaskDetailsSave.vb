' Builds and saves a report task from this form. It fills a checked tree with directory object
' names, tracks check changes to refresh the Next button, and opens a criteria wizard that edits
' the shared _reportInfo and _containerManager. Checked node keys are joined into comma lists:
' SaveMainDetails stores them, and ShowReportWizard splits them back into an array. Each settings
' save opens a connection to a file under CurrentPath and calls Zap with a [Task Name] filter on
' its table. It then adds rows through an empty recordset, and failures are logged through
' WriteToLog instead of being rethrown.
Namespace Reporting
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

#Region "Declaration"

    ''' <summary>
    ''' Rebuilds the tree from scratch, one top-level node per object name returned by
    ''' GetActiveDirectoryObjectNames. Any runtime error, including UBound on a result that is not
    ''' an array, jumps to EH, is logged and still reaches the cleanup at ExitHere.
    ''' </summary>
    Private Sub LoadAdObjects()

        On Error GoTo EH

        CheckedFolderTree.Nodes.Clear()

        ' Short limits the loop to 32767 entries.
        Dim lnglpCtr As Short
        Dim lpADObjectInfo As New EVRENOManager60.ADObjectInfoBase
        Dim strClass As String
        Dim strDefObjectList As Object = lpADObjectInfo.GetActiveDirectoryObjectNames(4)

        For lnglpCtr = 0 To UBound(strDefObjectList)
            strClass = GetClassNameFromObjectName(strDefObjectList(lnglpCtr))
            ' Nodes.Add(key, text) makes the lowercased class name the node's Name and the object
            ' name its visible text. The save and wizard code read Name, so they see class keys,
            ' not display text.
            CheckedFolderTree.Nodes.Add(LCase(strClass), strDefObjectList(lnglpCtr))
        Next

ExitHere:
        If Not IsNothing(strDefObjectList) Then
            strDefObjectList = Nothing
        End If

        lpADObjectInfo = Nothing

        Exit Sub

EH:
        Call WriteToLog(Err.Number, Err.Description, "frmPowerExport", "LoadADObjects", "")
        ' Resume ExitHere clears the error state and makes sure the references below are released
        ' on both paths.
        Resume ExitHere

    End Sub
#End Region

#Region "Helper functions"

    ''' <summary>
    ''' Runs after any node's check box changes.
    ''' </summary>
    Private Sub OnTreeNodeAction(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles CheckedFolderTree.AfterCheck

        Dim varChildNode As System.Windows.Forms.TreeNode


        varChildNode = e.Node

        ' Programmatic check changes report TreeViewAction.Unknown and are ignored, so only user
        ' clicks move the selection and re-evaluate the Next button.
        If e.Action = TreeViewAction.Unknown Then
            Exit Sub
        End If

        CheckedFolderTree.SelectedNode = e.Node
        CheckedFolderTree.Refresh()

        UpdateNextButtonState()
    End Sub

    ''' <summary>
    ''' Returns the default field list through the ByRef argument. If PermissionsReport throws, the
    ''' error is logged and the argument keeps whatever it held before.
    ''' </summary>
    Private Sub LoadDefaultFieldList(ByRef rstrPROAFieldName As Object)
        Dim objPermissionRpt As Object
        Try
            objPermissionRpt = New EVRENOManager60.PermissionsReport

            rstrPROAFieldName = objPermissionRpt.GetPermissionsReportDefaultFieldList()
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "frmPowerExport", "GetPermissionsReportDefaultFieldList", "")
        Finally
            objPermissionRpt = Nothing
        End Try
    End Sub

#End Region

#Region "Save task details"

    ''' <summary>
    ''' Writes one summary row for the task into tblBrSecurityRptDetails, with the checked object
    ''' keys and the chosen field names flattened into comma-separated strings.
    ''' </summary>
    Private Sub SaveMainDetails(ByVal strTaskName As String, ByVal strReportName As String, ByVal strReportId As String, ByVal intSchedulerReportTemplateID As ReportConstants.BuiltinReportType, ByVal strHostName As String, ByVal strDomainName As String, ByVal strDomainScanOption As String, ByVal arrFieldName As Object)
        Dim lngTemp As Short
        Dim conPermissionExport As Object = Nothing
        Dim rst_tblBrSecurityRptDetails As Object = Nothing
        Dim strObjectName As String = String.Empty
        Dim strFieldName As String = String.Empty
        Try

            ' Every checked, non-empty key gets a comma after it. For example, checked "user" and
            ' "group" give "user,group,", and the trailing comma is cut below.
            For lngTemp = 0 To CheckedFolderTree.Nodes.Count - 1
                If CheckedFolderTree.Nodes(lngTemp).Checked Then
                    strObjectName = strObjectName & CheckedFolderTree.Nodes(lngTemp).Name
                    If Not String.IsNullOrEmpty(strObjectName) Then
                        strObjectName = strObjectName & ","
                    End If
                End If
            Next

            If Not String.IsNullOrEmpty(strObjectName) Then
                strObjectName = strObjectName.Substring(0, strObjectName.Length - 1) 'remove last "," 
            End If

            ' Empty entries are skipped, and a comma is added only when the index is below UBound.
            ' For example, {"A","","B"} gives "A,B".
            If arrFieldName IsNot Nothing Then
                For lngTemp = 0 To UBound(arrFieldName)
                    If Not String.IsNullOrEmpty(arrFieldName(lngTemp)) Then
                        strFieldName = strFieldName & arrFieldName(lngTemp)
                        If Not String.IsNullOrEmpty(strFieldName) And lngTemp < UBound(arrFieldName) Then
                            strFieldName = strFieldName & ","
                        End If
                    End If
                Next
            End If

            ' If the connection cannot be opened, nothing is written and nothing is logged.
            If OpenConnection(conPermissionExport, EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src")) Then
                Call Zap("tblBrSecurityRptDetails", EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"), "[Task Name] = " & Quotes(strTaskName))

                ' WHERE 1=2 matches no rows, so this yields an empty, updatable recordset that
                ' carries the table's columns for AddNew.
                If OpenRecordSet(rst_tblBrSecurityRptDetails, "SELECT * FROM tblBrSecurityRptDetails WHERE 1=2", conPermissionExport, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) Then

                    rst_tblBrSecurityRptDetails.AddNew()
                    rst_tblBrSecurityRptDetails("Task Name") = strTaskName
                    rst_tblBrSecurityRptDetails("Report Name") = strReportName
                    rst_tblBrSecurityRptDetails("Report ID") = strReportId
                    ' The enum is stored as its underlying numeric value.
                    rst_tblBrSecurityRptDetails("Report Template ID") = intSchedulerReportTemplateID
                    rst_tblBrSecurityRptDetails("Host Name") = strHostName
                    rst_tblBrSecurityRptDetails("Domain Name") = strDomainName
                    rst_tblBrSecurityRptDetails("Scan Option") = strDomainScanOption
                    rst_tblBrSecurityRptDetails("Object Name") = strObjectName
                    rst_tblBrSecurityRptDetails("Field Names") = strFieldName

                    rst_tblBrSecurityRptDetails.Update()
                    Call CloseRecordset(rst_tblBrSecurityRptDetails, True)
                End If

                Call CloseConnection(conPermissionExport)
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "frmPowerExport", "SaveBRSecurityMainDetails ", "")
        Finally

            conPermissionExport = Nothing
            rst_tblBrSecurityRptDetails = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the contents of tblScheduledReports in the temporary schedule file with a single
    ''' row for this task. There is no error handling here, so exceptions reach the caller.
    ''' </summary>
    Private Sub SaveScheduledReport(ByVal strTaskName As String, ByVal strReportType As EVRENOManager60.Support.Common.ReportTypeEnum, ByRef strReportName As String, ByRef strReportID As String)
        Dim conSchedule As Object = Nothing
        Dim rst_tblScheduledReports As Object = Nothing

        If OpenConnection(conSchedule, EVRENOManager60.Support.Common.CurrentPath("EVRENOTmpScheduleInfo.ark")) Then

            ' Deletes every row, not just this task's, so the table holds at most the one row
            ' added below.
            conSchedule.Execute("Delete from tblScheduledReports", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)

            If OpenRecordSet(rst_tblScheduledReports, "SELECT * FROM tblScheduledReports WHERE 1=2", conSchedule, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) Then
                rst_tblScheduledReports.AddNew()

                rst_tblScheduledReports("Task Name") = strTaskName
                rst_tblScheduledReports("Report ID") = strReportID
                ' Object Name is always the fixed string "BuiltinSecurityReports" here, whatever
                ' objects are checked in the tree.
                rst_tblScheduledReports("Object Name") = "BuiltinSecurityReports"
                rst_tblScheduledReports("Report Title") = strReportName
                rst_tblScheduledReports("Report Type") = strReportType

                rst_tblScheduledReports.Update()
                Call CloseRecordset(rst_tblScheduledReports, True)
            End If

            Call CloseConnection(conSchedule)
        End If

    End Sub

    ''' <summary>
    ''' Stores one tblBrSecurityRptADUserList row per account name. It returns True when there is no
    ''' list at all or when all rows were added. It returns False when the connection or recordset
    ''' fails to open, or when any row throws.
    ''' </summary>
    Private Function SaveReportAccountList(ByVal strTaskName As String, ByVal strReportName As String, ByVal strReportId As String, ByVal iSchedulerReportTemplateID As Short, ByRef strAccountNameList As Object) As Boolean
        Dim con As Object = Nothing
        Dim rst As Object = Nothing
        Dim lngTemp As Integer
        Try
            ' A Nothing list returns before Zap runs, so rows already stored for this task stay
            ' untouched.
            If strAccountNameList Is Nothing Then
                SaveReportAccountList = True
                Exit Function
            End If

            If OpenConnection(con, EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src")) Then

                Call Zap("tblBrSecurityRptADUserList", EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"), "[Task Name] = " & Quotes(strTaskName))

                If (OpenRecordSet(rst, "SELECT * FROM [tblBrSecurityRptADUserList] WHERE 1=2", con, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True)) Then
                    ' Assumes a zero-based array, so for example three names give indexes 0 to 2
                    ' and three rows.
                    For lngTemp = 0 To UBound(strAccountNameList)
                        rst.AddNew()
                        rst("Task Name") = strTaskName
                        rst("Report Name") = strReportName
                        rst("Report ID") = strReportId
                        rst("Report Template ID") = iSchedulerReportTemplateID
                        rst("Account Name") = strAccountNameList(lngTemp)
                        rst.Update()
                    Next

                    SaveReportAccountList = True
                End If
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "frmPowerExport", "SaveBRSecurityReportAccountList", "")
            SaveReportAccountList = False
        Finally
            ' Cleanup runs on every path, including the early return above and failed opens.
            Call CloseRecordset(rst, True)
            Call CloseConnection(con)
        End Try

    End Function

    ''' <summary>
    ''' Stores the task's container selection, one row per ContainerInfo, in
    ''' tblBrSecurityRptADContainerList.
    ''' </summary>
    Public Function SaveBRSecurityReportContainerList(ByVal strTaskName As String, ByVal strReportName As String, ByVal strReportID As String, ByVal iBuiltinSecurityReportType As Short, ByRef colContainerInfoList As Collection) As Boolean
        Dim con As Object = Nothing
        Dim rst As Object = Nothing
        Dim lngTemp As Integer
        Dim objContainerInfo As EVRENOManager60.Support.ContainerInfo
        Try

            If OpenConnection(con, EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src")) Then

                ' Zap runs before the Nothing check. A Nothing collection therefore still goes
                ' through Zap, adds no rows, and returns False.
                Call Zap("tblBrSecurityRptADContainerList", EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"), "[Task Name] = " & Quotes(strTaskName))

                If colContainerInfoList IsNot Nothing Then

                    If (OpenRecordSet(rst, "SELECT * FROM [tblBrSecurityRptADContainerList] WHERE 1=2", con, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True)) Then

                        ' VB Collection indexes start at 1, so the loop runs 1 to Count.
                        For lngTemp = 1 To colContainerInfoList.Count
                            objContainerInfo = colContainerInfoList(lngTemp)

                            rst.AddNew()
                            rst("Task Name") = strTaskName
                            rst("Report Name") = strReportName
                            rst("Report ID") = strReportID
                            rst("Report Template ID") = iBuiltinSecurityReportType
                            rst("Domain Name") = objContainerInfo.DomainName
                            rst("Container DN") = objContainerInfo.DistinguishedName

                            ' Including subcontainers maps to the subtree level with a flag of 1.
                            ' Otherwise the row gets the base level and a flag of 0.
                            If objContainerInfo.IncludeSubContainers Then
                                rst("Container Level") = ReportConstants.ContainerLevel.ContainerLevelSubTree
                                rst("Include Subcontainers") = 1
                            Else
                                rst("Container Level") = ReportConstants.ContainerLevel.ContainerLevelBase
                                rst("Include Subcontainers") = 0
                            End If

                            rst.Update()
                        Next

                        SaveBRSecurityReportContainerList = True

                    End If
                End If

            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "frmPowerExport", "SaveBRSecurityReportContainerList", "")
            SaveBRSecurityReportContainerList = False
        Finally
            Call CloseRecordset(rst, True)
            Call CloseConnection(con)

        End Try

    End Function
#End Region

#Region "Object Selection"

    ''' <summary>
    ''' Opens ReportCriteriaForm modally, preloaded with the connection, target host, report type,
    ''' checked objects and current container state, then keeps its edits depending on IsDirty.
    ''' </summary>
    Private Sub ShowReportWizard(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles editOptionalParamsButton.Click
        Dim strConnID As String = String.Empty
        Dim strDomainName As String = String.Empty
        Dim strHostName As String = String.Empty
        Dim chrSeparator() As Char = {","c}
        Dim oSelObject As ReportCriteriaForm
        Dim strConnectionID As String

        oSelObject = New ReportCriteriaForm
        strConnectionID = gobjConnectionMGR.GetLastConnectionID()
        ' Fills the domain, host and connection ID through ByRef arguments from the last used
        ' connection.
        Call AddNewConnectionFromConnectionID(strConnectionID, strDomainName, strHostName, strConnID)

        ' Falls back to the last connection ID when no new ID came back.
        If String.IsNullOrEmpty(strConnID) Then
            strConnID = strConnectionID
        End If
        oSelObject.ConnectionObjectID = strConnID
        oSelObject.TargetServerName = strHostName
        oSelObject.BuiltinReporttype = ReportConstants.BuiltinReportType.BuiltinReportTypeSecurity

        Dim ObjectList As Object
        ' RemoveEmptyEntries drops the empty piece left by a trailing comma from
        ' GetCheckedNodeNames.
        ObjectList = GetCheckedNodeNames().Split(chrSeparator, StringSplitOptions.RemoveEmptyEntries)

        ' Reads tvwReports.SelectedNode.Text directly, so a report must already be selected in
        ' tvwReports when the button is clicked.
        _reportInfo.ReportName = tvwReports.SelectedNode.Text
        _reportInfo.ADObjectName = ObjectList
        oSelObject.BuiltinSecurityReportItemObject = _reportInfo
        oSelObject.ContainerManagerObject = _containerManager

        ' Any mode other than "Create" opens the wizard in edit mode.
        oSelObject.WizardMode = IIf(gTaskSettings.Mode = "Create", EVRENOManager60.Support.Common.WizardEditModeEnum.ModeCreate, EVRENOManager60.Support.Common.WizardEditModeEnum.ModeEdit)


        oSelObject.ShowDialog(Me)

        ' The wizard's report item and container manager replace the form's copies only when
        ' IsDirty is False.
        If Not oSelObject.IsDirty Then
            _reportInfo = oSelObject.BuiltinSecurityReportItemObject
            _containerManager = oSelObject.ContainerManagerObject

        End If
        oSelObject.Dispose()
        oSelObject = Nothing


    End Sub


    ''' <summary>
    ''' Joins the Name keys of checked top-level nodes with commas. A comma follows any checked node
    ''' that is not the tree's last node, even when no later node is checked. For example, nodes a,
    ''' b, c with only a checked give "a,".
    ''' </summary>
    Private Function GetCheckedNodeNames() As String
        Dim strObjectList As String
        Dim lnglpCtr As Short

        strObjectList = String.Empty

        For lnglpCtr = 0 To CheckedFolderTree.Nodes.Count - 1
            If CheckedFolderTree.Nodes(lnglpCtr).Checked Then
                strObjectList = strObjectList & CheckedFolderTree.Nodes(lnglpCtr).Name
                If Not String.IsNullOrEmpty(strObjectList) And lnglpCtr < CheckedFolderTree.Nodes.Count - 1 Then
                    strObjectList = strObjectList & ","
                End If
            End If

        Next

        GetCheckedNodeNames = strObjectList
        Exit Function



    End Function

#End Region

    ''' <summary>
    ''' Resets the shared _reportInfo to defaults: the default field list, no account names and scan
    ''' option 0. Passing the FieldName property ByRef makes VB copy the loaded list back into it
    ''' after the call.
    ''' </summary>
    Private Sub InitializeItemWithDefaults(ByRef rBRSecurItem As Object)
        Try

            Call LoadDefaultFieldList(_reportInfo.FieldName)
            _reportInfo.AccountName = Nothing
            _reportInfo.DomainScanOption = 0
        Catch ex As Exception
            Call WriteToLog(Err.Number, ex.Message, "frmPowerExport", "InitializeBRItemObjectWithDefaultSettings", "")

        End Try
    End Sub

    ''' <summary>
    ''' Calls the three Set helpers in this order with the same report name and item. An exception
    ''' in one skips the rest and is logged once.
    ''' </summary>
    Private Sub GetReportItemObject(ByVal strSelReportName As String, ByRef rBRSecurItem As Object)
        Try

            Call SetBuiltinSecurityDetails(strSelReportName, rBRSecurItem)
            Call SetBuiltinSecurityAccount(strSelReportName, rBRSecurItem)
            Call SetContainersDetails(strSelReportName, rBRSecurItem)

        Catch ex As Exception
            Call WriteToLog(Err.Number, ex.Message, "frmPowerExport", "GetBuiltinSecurityReportItemObject", "")
        End Try
    End Sub

End Class
End Namespace
