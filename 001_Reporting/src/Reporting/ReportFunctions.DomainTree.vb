' Fills a Windows Forms tree view with domain nodes read from the tblDCList table of a local list
' database, then with child nodes for summary reports, directory object categories and each
' category's quick reports, and fills a tab control with the tabs of a selected object. The
' child-adding routines look the domain node up again with Nodes.Find by its Name, so that Name
' must already be a key in the tree; PopulateDomainNodes decides what that Name is. Report and tab
' entries arrive as strings split at the first semicolon. Failures are logged through
' StartupHelpers.WriteToLog.
Namespace Reporting
Partial Module ReportFunctions

#Region "Functions And Sub Procedures"
    'function to add child nodes to domain node
    Private Sub AddSummaryReportsAsChildNodesToDomainNode(ByRef objTreeView As Object, ByRef objDomainNode As TreeNode)

        ' Any failure jumps to ErrorHandler, which logs and resumes at CleanUp. This includes a
        ' failed Find, which leaves an empty array so index (0) raises, and a report list that is
        ' not an array, which makes UBound raise. Nodes added before the failure stay in the tree.
        On Error GoTo ErrorHandler
        Dim i As Short
        Dim objADObjectInfoBase As Object
        Dim objReportNode As TreeNode
        Dim myReportNames As Object
        If Not objDomainNode Is Nothing Then
            objADObjectInfoBase = New EVRENOManager60.ADObjectInfoBase
            myReportNames = Nothing
            myReportNames = objADObjectInfoBase.GetAllSummaryReportNames()
            For i = 0 To UBound(myReportNames)
                ' The key is the lowercased "report|domain", so the same report stays unique under
                ' each domain. For example, report "Disk Usage" under domain "CORP" gets key "disk
                ' usage|corp" and text "Disk Usage".
                objReportNode = objTreeView.Nodes.Find(objDomainNode.Name, True)(0).Nodes.Add(LCase(myReportNames(i) & "|" & objDomainNode.Name), myReportNames(i), "report", "report")
            Next i
        End If
' CleanUp is reached on both the normal and the error path.
CleanUp:

        objADObjectInfoBase = Nothing
        myReportNames = Nothing
        Exit Sub
ErrorHandler:
        Call StartupHelpers.WriteToLog(Err.Number(), Err.Description(), "mFunctions", "AddSummaryReportsAsChildNodesToDomainNode", "")
        Resume CleanUp

    End Sub

    'function to add objects as child nodes to domain node
    Private Sub AddADObjectsAsChildNodeToDomainNodeForQuickReports(ByRef objTreeView As Object, ByRef objDomainNode As TreeNode)

        Dim s As Short
        Dim t As Short
        Dim intPos As Short
        Dim objADObject As Object
        Dim objADObjectInfoBase As Object
        Dim objNode As TreeNode
        Dim strClassName As String
        Dim strReportKey As String
        Dim strReportName As String
        Dim strADObjectNames1() As String
        Dim strADObjectNames As Object
        Try
            Dim strTabNameForClassName As String

            If Not objDomainNode Is Nothing Then
                objADObjectInfoBase = New EVRENOManager60.ADObjectInfoBase
                strADObjectNames = Nothing
                strADObjectNames = objADObjectInfoBase.GetActiveDirectoryObjectNames(ReportConstants.ReportListFilter.ListForObjectQuickReports)

                ' When no object names come back, nothing is added under the domain.
                If Not IsNothing(strADObjectNames) Then
                    For s = 0 To UBound(strADObjectNames)
                        strClassName = GetProgIDClassNameForTab(strADObjectNames(s))

                        strTabNameForClassName = strADObjectNames(s)
                        ' The comparison is case-sensitive, so only exactly "Security" gets the
                        ' image key "security reports". Every other category uses its own
                        ' lowercased name as image key.
                        If String.Compare(strTabNameForClassName, "Security", False) = 0 Then
                            strTabNameForClassName = "security reports"
                        End If
                        objNode = objTreeView.Nodes.Find(objDomainNode.Name, True)(0).Nodes.Add(LCase(strADObjectNames(s) & "|" & objDomainNode.Name), strADObjectNames(s), LCase(strTabNameForClassName), LCase(strTabNameForClassName))
                        objADObject = CreateAppropriteClassObject(strClassName)
                        ' The runtime type name picks the overload. Only a computer account object
                        ' is given the HostName, DomainName, UserName and Password values.
                        If objADObject.ToString() = "EVRENOManager60.ComputerAccount" Then
                            strADObjectNames1 = objADObject.GetQuickReportNames(HostName, DomainName, UserName, Password)
                        Else
                            strADObjectNames1 = objADObject.GetQuickReportNames()
                        End If

                        ' If the report list is Nothing, UBound raises. The Catch then logs it and
                        ' skips all remaining categories.
                        For t = 0 To UBound(strADObjectNames1)
                            If Not String.IsNullOrEmpty(strADObjectNames1(t)) Then
                                ' InStr is 1-based and returns 0 when there is no ";". Mid with
                                ' length -1 then raises into the Catch. For "Locked
                                ' Accounts;lockedaccounts", intPos is 16, giving name "Locked
                                ' Accounts" and key "lockedaccounts".
                                intPos = InStr(strADObjectNames1(t), ";")
                                strReportName = Mid(strADObjectNames1(t), 1, intPos - 1)
                                strReportKey = Mid(strADObjectNames1(t), intPos + 1)
                                ' Report nodes keep the key exactly as returned, not lowercased,
                                ' and the text is trimmed.
                                objTreeView.Nodes.Find(objNode.Name, True)(0).Nodes.Add(strReportKey, Trim(strReportName), "report", "report")
                            End If
                        Next

                        objADObject = Nothing

                        If Not IsNothing(strADObjectNames1) Then
                            strADObjectNames1 = Nothing
                        End If
                    Next s
                End If
            End If
        Catch ex As Exception
            ' Logs the error and ends the method, keeping the category and report nodes already
            ' added.
            Call StartupHelpers.WriteToLog(Err.Number(), Err.Description(), "mFunctions", "AddADObjectsAsChildNodeToDomainNodeForQuickReports", "")
        Finally
            objADObjectInfoBase = Nothing
            strADObjectNames = Nothing
        End Try
    End Sub

    'function to append the right click hint to the node text
    Private Sub AddRightClickHint(ByRef objTreeView As Object, ByRef objNode As TreeNode)
        ' No check for an existing hint, so calling this twice appends the hint twice.
        objNode.Text = objNode.Text & " <Right click for new >"
    End Sub

    Public Sub AddTabsForADObject(ByRef objFrm As ADReportsForm, ByRef objADObjectTreeNode As System.Windows.Forms.TreeNode, ByRef objTabControl As System.Windows.Forms.TabControl)
        'purpose of function is to add tabs for selected ad object to treeview
        'inputs:
        'objADObjectTreeNode - specifies the selected treeview node
        'objFrm - specifies form as object
        Dim i As Short
        Dim intPos As Short
        Dim strTabItem As Object
        Dim strClassName As String
        Dim strTabName As String
        Dim strProgID As String
        Dim strTabs() As String
        On Error GoTo ErrorHandler
        ' This sits after On Error, so a control with no form still goes to CleanUp. CleanUp
        ' releases the lock with LockWindowUpdate(0) on every path.
        Dim hwndNotify As IntPtr = objTabControl.FindForm.Handle
        ReportConstants.LockWindowUpdate(CInt(hwndNotify.ToInt32))
        ' Existing tabs are cleared first. Nodes with image key "computers" or "net" therefore end
        ' with no tabs.
        objTabControl.TabPages.Clear()
        If objADObjectTreeNode.ImageKey <> "computers" And objADObjectTreeNode.ImageKey <> "net" Then
            strProgID = objADObjectTreeNode.Text
            strClassName = GetProgIDClassNameForTab(strProgID)
            strTabItem = CreateAppropriteClassObject(strClassName)
            ' Each entry is "key;tab text". TabPages.Add(key, text) uses the part before ";" as
            ' the page key and the part after as the caption. An entry without ";" raises in Mid
            ' and ends the loop.
            strTabs = strTabItem.GetTabNames(ReportConstants.ReportListFilter.ListAll)
            For i = LBound(strTabs) To UBound(strTabs)
                intPos = InStr(strTabs(i), ";")
                strProgID = Mid(strTabs(i), 1, intPos - 1)
                strTabName = Mid(strTabs(i), intPos + 1)
                objTabControl.TabPages.Add(strTabName, strProgID)
            Next
        End If
CleanUp:

        ReportConstants.LockWindowUpdate(0)
        strTabs = Nothing
        strTabItem = Nothing
        Exit Sub
ErrorHandler:
        Call StartupHelpers.WriteToLog(Err.Number(), Err.Description(), "mFunctions", "AddTabsForADObject", "")
        Resume CleanUp

    End Sub
    'function to remove current child nodes of domainnode
    Private Sub ClearChildNodes(ByRef objTreeView As Object, ByRef objDomainNode As TreeNode)

        ' Redraw is locked on the tree's parent while children are removed one by one, then
        ' unlocked.
        ReportConstants.LockWindowUpdate(objTreeView.Parent.Handle.ToInt32())
        ' GetNodeCount(False) counts only direct children. Removing index 0 until the count is
        ' zero empties the node.
        While objDomainNode.GetNodeCount(False) > 0
            objDomainNode.Nodes.RemoveAt(0)
        End While
        objDomainNode.Collapse()
        ReportConstants.LockWindowUpdate(0)

    End Sub
    'function to list the stored domains in the treeview
    Private Function PopulateDomainNodes(ByRef objTreeviewLeftPane As System.Windows.Forms.TreeView, ByRef blnauthenticateOnChange As Boolean, ByRef blnAddUnderEnterprise As Boolean, ByRef strImageKey As String, ByRef blnInsertTableSelected As Boolean) As Boolean
        'purpose : procedure is to list all the domains that are chosen while installing
        Dim objADNode As System.Windows.Forms.TreeNode
        Dim conConnectionDB As Object = Nothing
        Dim rstRecordSetDB As Object = Nothing
        ' The return value is set here and becomes False if an error occurs.
        PopulateDomainNodes = True
        On Error GoTo ErrorHandler

        ' When the caller asks for it, Zap is run on tblDCList in the same database before the
        ' domains are read.
        If blnInsertTableSelected Then
            Call Zap("tblDCList", EVRENOManager60.Support.Common.CurrentPath("EVRENOMain.lst"), "")
        End If
        conConnectionDB = CreateObject("ADODB.Connection")
        rstRecordSetDB = CreateObject("ADODB.Recordset")

        If OpenConnection(conConnectionDB, EVRENOManager60.Support.Common.CurrentPath("EVRENOMain.lst")) Then
            ' Reads each distinct domain name once, with a forward-only, read-only cursor.
            If OpenRecordSet(rstRecordSetDB, "Select distinct([Domain Name]) from tblDCList", conConnectionDB, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                Do While Not rstRecordSetDB.EOF
                    If blnAddUnderEnterprise Then
                        ' Domains go under the node keyed "enterprise domain". Each node is keyed
                        ' by its lowercased name and uses strImageKey.
                        objADNode = objTreeviewLeftPane.Nodes.Find("enterprise domain", True)(0).Nodes.Add(LCase(rstRecordSetDB("Domain Name").Value), rstRecordSetDB("Domain Name").Value, strImageKey)
                    Else
                        objADNode = objTreeviewLeftPane.Nodes.Add(LCase(rstRecordSetDB("Domain Name").Value), rstRecordSetDB("Domain Name").Value, strImageKey)
                        ' At root level, each domain node is followed by a root node with empty
                        ' text.
                        objTreeviewLeftPane.Nodes.Add("")
                    End If

                    If blnauthenticateOnChange = False Then
                        ' The placeholder child gives the domain node an expand box before any
                        ' computers are loaded.
                        objTreeviewLeftPane.Nodes.Find(objADNode.Name, True)(0).Nodes.Add("", "Searching computers...", "torch")
                        If objTreeviewLeftPane.FindForm.Name = "frmChooseComputers" Then
                            ' On frmChooseComputers the Name becomes "D" plus the text, for
                            ' example "DCORP". The child routines then find the node by that Name.
                            objADNode.Name = "D" & objADNode.Text
                        End If
                    Else
                        ' The Name is replaced by the original-case text, no longer the lowercased
                        ' key.
                        objADNode.Name = objADNode.Text
                    End If
                    rstRecordSetDB.MoveNext()
                Loop
                ' The recordset is closed only when it opened, and the connection only when it
                ' opened.
                CloseRecordset(rstRecordSetDB, True)
            End If
            CloseConnection(conConnectionDB)
        End If

        Exit Function
ErrorHandler:
        ' The error is logged, no further domains are added, and the function returns False.
        Call StartupHelpers.WriteToLog(Err.Number(), Err.Description(), "mFunctions", "PopulateDomainNodes", "")
        PopulateDomainNodes = False

    End Function
    'function to check whether the query returns any rows
    Public Function HasData(ByRef strQuery As String, ByRef strDbFullName As String) As Boolean
        Dim conConnectionDB As Object
        Dim rstRecordSetDB As Object
        Dim flag As Boolean
        Dim blnTemp As Boolean
        conConnectionDB = Nothing
        rstRecordSetDB = Nothing
        ' When the connection does not open, HasData keeps its default of False.
        If OpenConnection(conConnectionDB, strDbFullName) Then
            flag = OpenRecordSet(rstRecordSetDB, strQuery, conConnectionDB, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True)
            If flag = True Then
                ' True exactly when the query returns at least one row.
                HasData = Not rstRecordSetDB.EOF
                blnTemp = True
                CloseRecordset(rstRecordSetDB, blnTemp)
            End If
            CloseConnection(conConnectionDB)
        End If
        ' These checks also run after the normal path. Because the variables are not cleared after
        ' closing, the close routines are called again on any object that was created.
        flag = Not (conConnectionDB Is Nothing)
        If flag = True Then
            CloseConnection(conConnectionDB)
        End If
        flag = Not (rstRecordSetDB Is Nothing)
        If flag = True Then
            blnTemp = True
            CloseRecordset(rstRecordSetDB, blnTemp)
        End If
    End Function
#End Region

End Module
End Namespace
