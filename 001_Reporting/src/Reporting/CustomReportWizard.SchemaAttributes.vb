Option Explicit On
Imports EVRENOManager60.Support
Imports EVRENOManager60.BaseClasses

Namespace Reporting
Partial Friend Class CustomReportWizard
    Inherits System.Windows.Forms.Form

#Region "Class Level Variables"
#End Region

    Public Delegate Sub CustomReportSaveHandler(ByVal strObjectClassName As String, ByVal strObjectDisplayName As String, ByVal strReportName As String)

    Private Sub OnAllAttributesNodeClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwAllAttributes.NodeMouseDoubleClick
        Try
            Select Case e.Node.Name
                ' Every error node is keyed _errorCaption, whether it reports a connection or an
                ' enumeration failure, so double-clicking any of them lands here.
                Case _errorCaption
                    Dim objReportInfo As ReportInfo = Nothing
                    ' PendingValue holds the report ID set by the most recent
                    ' CollectSchemaAttributes call. The dialog opens only when that report has
                    ' enumeration or report errors.
                    If ReportConstants.gobjReportInfoMGR.GetReportInfoObject(PendingValue, objReportInfo) Then

                        'Check the report objects if there are any
                        'warning/error or retry is set to ON for any of the task
                        If (objReportInfo.ADEnumerationErrorsCount <> 0) Or
                            (objReportInfo.ReportErrorsCount <> 0) Then

                            ShowErrorDialog(objReportInfo)
                        End If

                    End If

            End Select
        Catch ex As Exception
            WriteToLog("frmNewCustomReportWizard", "tvwAllAttributes_NodeMouseDoubleClick", ex.Message, 0, "", "")
        End Try
    End Sub

    ''' <summary>
    '''  Selected fields list view selected index changed event
    ''' </summary>
    ''' <param name="sender">Selected fields list view</param>
    ''' <param name="e">Event Argument</param>
    ''' <remarks></remarks>
    Private Sub OnEditModeLoaded(sender As Object, e As EventArgs) Handles lvwSelectedFields.SelectedIndexChanged
        ' The remove button's look changes only in edit mode.
        If Me.WizardMode = Common.WizardEditModeEnum.ModeEdit Then
            UpdateRemoveButtonImage()
        End If
    End Sub

    Private Sub UpdateRemoveButtonImage()
        Try
            Dim bool As Boolean
            bool = (lvwSelectedFields.SelectedItems IsNot Nothing AndAlso lvwSelectedFields.SelectedItems.Count > 0)
            If bool Then
                ' An item with a Tag shows the cross image with no text. An untagged item shows
                ' the "&<<" text instead. With nothing selected, the button keeps its last look.
                If lvwSelectedFields.SelectedItems(0).Tag IsNot Nothing Then
                    cmdRemoveField.ImageKey = "Cross_Black"
                    cmdRemoveField.Text = String.Empty
                Else
                    cmdRemoveField.Text = "&<<"
                    cmdRemoveField.ImageKey = String.Empty
                End If
            End If

        Catch ex As Exception
            WriteToLog("frmNewCustomReportWizard", "ChangeRemoveButtonPicture()", ex.Message, 0, "", "")
        End Try
    End Sub


    Private Sub OnFormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenu.Opening
        ' The context menu does not open until attributes are loaded. After that, each item's
        ' visibility follows its own flag.
        If _isAttributesLoaded = False Then
            e.Cancel = True
        Else
            ConnectMenuItem.Visible = _isFieldsValid
            ConnectionManagerMenuItem.Visible = _isNameValid
            RefreshMenuItem.Visible = _isSaving
        End If
    End Sub

    Private Sub OnFormLoadInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConnectionManagerMenuItem.Click
        ShowDomainSelectionDialog()
        InitializeAttributeTree()
    End Sub

    Private Sub OnConnectAndExpandDc(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConnectMenuItem.Click
        ' Needs a selected DC node whose Tag is a ConnectionDetails. The dialog may replace that
        ' tag.
        ShowConnectDialogForNode(CType(_lastSelectedNode.Tag, ConnectionDetails), _lastSelectedNode)
        _lastSelectedNode.ExpandAll()
    End Sub

    Private Sub OnReconnectDcClick(sender As Object, e As EventArgs) Handles RefreshMenuItem.Click
        ReconnectSelectedDc()
    End Sub

    Private Sub ReconnectSelectedDc()
        If _lastSelectedNode IsNot Nothing Then
            'Connect as based connection
            Dim objDCInfo As ConnectionDetails = CType(_lastSelectedNode.Tag, ConnectionDetails)
            With objDCInfo
                ' Passes True for blnRefreshData, unlike the expand path, so the schema is
                ' collected again instead of being reused.
                LoadAttributeNodes(_lastSelectedNode, .DCName, .DomainName, .UserName, .PassWord, True)
                _lastSelectedNode.Expand()
            End With
        Else
            ' With no DC selected, the whole tree is rebuilt instead.
            InitializeAttributeTree()
        End If
    End Sub

    ''' <summary>
    ''' This function is used to validate the selected connected name
    ''' </summary>
    ''' <remarks></remarks>    
    Private Sub ShowDomainSelectionDialog()
        Dim frmDomainSelection As New frmConnectionManager
        Dim ctlDomain As New DomainSelectionInfo

        Cursor.Current = Cursors.WaitCursor

        ctlDomain.ActionToPerform = DomainSelectionInfo.DomainSelectionAction.ActionTypeGetNETBIOSNameAndValidateDC
        ctlDomain.ResetActionType = False
        frmDomainSelection.DomainSelectionObject = ctlDomain

        'Code implemented for Remove Azure AD reports nodes for Attribute Setting Wizard
        frmDomainSelection.TvwADReportConfiguration.Nodes.Remove(frmDomainSelection.TvwADReportConfiguration.Nodes("AzureADReport"))
        ' These option nodes are removed before the dialog is shown, so they do not appear in it.
        frmDomainSelection.TvwADReportConfiguration.Nodes.Remove(frmDomainSelection.TvwADReportConfiguration.Nodes("EMailSettings"))
        frmDomainSelection.TvwADReportConfiguration.Nodes.Remove(frmDomainSelection.TvwADReportConfiguration.Nodes("ProfileManager"))

        frmDomainSelection.ShowDialog()
        frmDomainSelection.Dispose()

        frmDomainSelection = Nothing
        ctlDomain = Nothing
    End Sub

    Private Sub InitializeAttributeTree()
        Try
            tvwAllAttributes.Refresh()
            tvwAllAttributes.Nodes.Clear()
            ' The field counter restarts at zero with every rebuild of the tree.
            _attributeCount = 0
            tvwAllAttributes.ContextMenuStrip = ContextMenu
            Dim lstDcs As List(Of ConnectionDetails) = LoadDcsFromConnectionManager()
            ' With no saved connections the tree stays empty, and switching to its tab shows the
            ' empty-tree message.
            If lstDcs IsNot Nothing AndAlso lstDcs.Count > 0 Then
                AddDcNodes(lstDcs)
            End If

        Catch ex As Exception
            WriteToLog("frmNewCustomReportWizard", "InitializeDynamicAttributesTreeView", ex.Message, 0, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Needs a selected node in tvwADObjects. Returns True only when collection and reading the
    ''' cached table both succeed. On a collection failure, the error rows in "tblError" are counted
    ''' into the report info object. Any failure or exception returns False, and ColAttributeList
    ''' may be left unset.
    ''' </summary>
    Public Function CollectSchemaAttributes(ByVal strDcName As String, ByVal strDomainName As String, ByVal strUserName As String,
                                            ByVal strPassWord As String, ByRef ColAttributeList As Dictionary(Of String, AttributeInfo),
                                            Optional blnRefreshData As Boolean = False) As Boolean

        Dim strADObjectLDAPDisplayName As String
        Dim strDataBasePath As String = String.Empty
        Dim strSearchDataTableName As String
        Dim strReportID As String
        Dim intADEnumError As Integer
        Dim objSchemaAttributeMgr As SchemaAttributeManager = Nothing
        Try
            'Let us get the LDAP Display name of the ADObject
            strADObjectLDAPDisplayName = Common.GetLDAPDisplayNameForEVRENOObjectDisplayName(tvwADObjects.SelectedNode.Text)
            'Create an instance of SchemaAttributeManager class
            objSchemaAttributeMgr = New SchemaAttributeManager
            strReportID = objSchemaAttributeMgr.MyReportID(strADObjectLDAPDisplayName)
            ' Stored so the error node's double-click handler can look up this report's error
            ' counts.
            PendingValue = strReportID
            'Let us get the data base path
            strDataBasePath = BuildSchemaCachePath(strDcName)
            'Let us invoke the CollectSchemaAttributes utility function present in SchemaAttributeManager class
            'for the selected ADObject Class
            If objSchemaAttributeMgr.CollectSchemaAttributes(strDcName, strDomainName, strUserName, strPassWord,
                                                             strADObjectLDAPDisplayName, strReportID, Common.CurrentPath(strDataBasePath), blnRefreshData, False) Then
                strSearchDataTableName = objSchemaAttributeMgr.TableName(strADObjectLDAPDisplayName)
                If AttributeInfo.RetrieveAttributeDataFromDataBase(Common.CurrentPath(strDataBasePath), strSearchDataTableName, ColAttributeList, Nothing) Then
                    Return True
                End If
            Else
                'Update the enumeration error
                intADEnumError = GetADEnumErrorRecordCount("tblError", Common.CurrentPath(strDataBasePath),
                                            strDcName, strReportID)

                'Let us update the ReportObject for the ADEnumerationErrorsCount
                UpdateReportInfoObject(strDcName, strDomainName, strReportID, Common.CurrentPath(strDataBasePath),
                                       "Error", 0, intADEnumError, strReportID, Common.ReportTypeEnum.ReportTypeObjectBasedCustomReport, Nothing)

            End If
        Catch ex As Exception
            WriteToLog("frmADReports", " CollectSchemaAttributes", ex.Message, 0, "", "")
        Finally
            objSchemaAttributeMgr = Nothing
        End Try
    End Function

    Private Function BuildSchemaCachePath(ByVal strDcName As String) As String
        ' One cache file per DC name. For example, "DC01" gives "DC01-SchemaAttributes.ark", which
        ' callers resolve through Common.CurrentPath.
        Return strDcName & "-SchemaAttributes." & "ark"
    End Function

    Private Function LoadDcsFromConnectionManager() As List(Of ConnectionDetails)
        Dim lstDCInfo As List(Of ConnectionDetails) = Nothing
        Dim NewDc As ConnectionDetails
        Dim dt As DataTable

        Try
            dt = MainForm.ConnectionMGRFromXMLtoDataTable
            ' Callers must handle Nothing, which is returned here and on any unexpected error.
            If dt Is Nothing Then Return Nothing

            lstDCInfo = New List(Of ConnectionDetails)

            For Each dr As DataRow In dt.Rows
                NewDc = New ConnectionDetails
                ' Assigning a DBNull or wrongly typed column raises InvalidCastException, which
                ' drops only that row. Any other exception ends the loop and the method returns
                ' Nothing.
                Try
                    NewDc.DCName = dr("Server Name")
                    NewDc.DomainName = dr("Domain Name")
                    NewDc.UserName = dr("User Name")
                    NewDc.PassWord = dr("Password")
                    NewDc.IDCInputOption = dr("Options")
                    NewDc.ConnectAs = dr("ConnectAs")
                    ' Any status other than "Connected" counts as not connected.
                    If dr("Connection Status") = "Connected" Then
                        NewDc.IsConnected = True
                    Else
                        NewDc.IsConnected = False
                    End If
                    NewDc.IsProfileSaved = dr("SavedProfile")
                    ' A DC with no stored password also loses its user name.
                    If String.IsNullOrEmpty(NewDc.PassWord) Then

                        NewDc.UserName = String.Empty

                    End If
                    lstDCInfo.Add(NewDc)

                Catch ex As InvalidCastException
                    WriteToLog("frmNewCustomReportWizard", "GetDcsInfoFromConnectionManager", "For DC " & NewDc.DCName & ex.Message, 0, "", "")
                    NewDc = Nothing
                End Try
            Next

            Return lstDCInfo
        Catch ex As Exception
            WriteToLog("frmNewCustomReportWizard", "GetDcsInfoFromConnectionManager", ex.Message, 0, "", "")
            Return Nothing
        End Try

    End Function

    Private Function FindDcInfoByName(ByVal strDC As String) As ConnectionDetails
        Dim lstDcs As List(Of ConnectionDetails)
        Try
            lstDcs = LoadDcsFromConnectionManager()
            If lstDcs IsNot Nothing Then
                For Each tmpDc As ConnectionDetails In lstDcs
                    ' The name match ignores case. The connection list is reloaded on every call,
                    ' and Nothing comes back when no DC matches or the load fails.
                    If String.Compare(tmpDc.DCName, strDC, True) = 0 Then
                        Return tmpDc
                    End If
                Next
            End If

        Catch ex As Exception
            WriteToLog("frmNewCustomReportWizard", "", ex.Message, 0, "", "")
        End Try
    End Function

#Region "Schema Enumeration"

    ''' <summary>
    ''' Name        :   AddDcNodes
    ''' Description :   This method adds the DCs returned by Connection Manager to the TreeView (TvwAllAttributes)
    ''' </summary>
    ''' <param name="lstDCs"></param>
    ''' <remarks>This function creates the Nodes for each Dcs and put a DUMMY node under it
    ''' so that the Expand button will appear </remarks>
    Private Sub AddDcNodes(ByVal lstDCs As List(Of ConnectionDetails))
        For Each objDC As ConnectionDetails In lstDCs
            With tvwAllAttributes
                'NODE REPRESENTING THE DC
                .Nodes.Add(objDC.DCName, objDC.DCName.ToUpper & Space(1) & "(" & objDC.DomainName & ")", _connectedImageKey, _connectedImageKey)

                'To figure out the DC with which we are working
                .Nodes(objDC.DCName).Tag = objDC

                'DUMMY NODE UNDER THE DC
                .Nodes(objDC.DCName).Nodes.Add(_placeholderNodeKey, "Please wait ...", "torch", "torch")

            End With

        Next
        If tvwAllAttributes.Nodes.Count > 0 Then
            tvwAllAttributes.SelectedNode = tvwAllAttributes.Nodes(0)
        End If

    End Sub

    ''' <summary>
    ''' Name        :   FillDcNodeWithAttributes
    ''' Description :   This method 
    '''                1.Recollects the schema attributes and 
    '''                2.populates the node with the attributes
    ''' </summary>
    ''' <param name="treParentNode"></param>
    ''' <remarks>
    '''1.This function checks whether the DC of the parent node has a saved profile, is connected
    '''  or connects as the configured user
    '''2. If so, this function populates the node with the schema attributes
    '''  else it shows the connect dialog for the DC and then collects the schema attributes
    ''' </remarks>
    Private Sub FillDcNodeWithAttributes(ByRef treParentNode As TreeNode)

        Dim objDcInfo As ConnectionDetails

        Try
            objDcInfo = treParentNode.Tag
            ' The connect dialog is skipped when the DC has a saved profile, is connected, or has
            ' ConnectAs set. In that case the stored credentials are used without forcing a
            ' refresh.
            If objDcInfo.IsProfileSaved OrElse objDcInfo.IsConnected OrElse objDcInfo.ConnectAs Then

                LoadAttributeNodes(treParentNode, objDcInfo.DCName, objDcInfo.DomainName, objDcInfo.UserName, objDcInfo.PassWord, False)
            Else
                ShowConnectDialogForNode(objDcInfo, treParentNode)
            End If

        Catch ex As Exception
            WriteToLog("frmNewCustomReportWizard", "FillDcNodeWithAttributes", ex.Message, 0, "", "")
        End Try

    End Sub

    Private Sub ShowConnectDialogForNode(ByVal objDC As ConnectionDetails, ByRef treParentNode As TreeNode)
        Dim objDCInfo As New DomainSelectionInfo
        Try

            With objDC
                ShowConnectToDomainControllerDialog(.DCName, .DomainName, .UserName, .IDCInputOption, objDCInfo, False)
            End With

            If objDCInfo.IsDomainSelectionValid Then
                objDC.UserName = objDCInfo.UserName
                objDC.PassWord = objDCInfo.AuthInfo

                UpdateConnectionInfo(objDCInfo)
                LoadAttributeNodes(treParentNode, objDC.DCName, objDC.DomainName, objDC.UserName, objDC.PassWord)
                ' After UpdateConnectionInfo, the tag is replaced by the entry re-read from the
                ' connection manager. If the DC is no longer listed, the tag is left as it was.
                Dim tmpObj As ConnectionDetails = FindDcInfoByName(objDC.DCName)

                If Not tmpObj Is Nothing Then
                    treParentNode.Tag = tmpObj
                End If

            Else
                ' Only a node that still holds just its placeholder gets the error node. A node
                ' that already lists attributes keeps them.
                If treParentNode.Nodes.Count = 1 Then
                    treParentNode.FirstNode.Remove()
                    treParentNode.Nodes.Add(_connectErrorKey, _connectErrorText, "error", "error")
                End If
            End If

        Catch ex As Exception
            WriteToLog("frmNewCustomReportWizard", "", ex.Message, 0, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Populates the DC node with the schema attributes collected from the DC
    ''' </summary>
    ''' <param name="treParentNode"></param>
    ''' <param name="strDCName"></param>
    ''' <param name="strDomainName"></param>
    ''' <param name="strUserName"></param>
    ''' <param name="strPassword"></param>
    ''' <remarks></remarks>
    Private Sub LoadAttributeNodes(ByRef treParentNode As TreeNode, ByVal strDCName As String, ByVal strDomainName As String,
                                         ByVal strUserName As String, ByVal strPassword As String, _
                                         Optional blnRefreshData As Boolean = False)
        Dim ColAttributeList As Dictionary(Of String, AttributeInfo)
        Dim lngReturnCode As String = Nothing
        Dim strErrMessage As String = Nothing
        Dim objAttributeInfo As DynamicAttributeField
        Dim strNodeText As String

        Try

            ' Reachability is checked first, so an unreachable DC gets an error node instead of a
            ' collection attempt.
            If ISServerAccessible(strDCName, strUserName, strPassword, False, lngReturnCode, strErrMessage) Then

                ColAttributeList = Nothing
                'This call for enumerating the attributes of the ADobject-Schema Collection
                'Populate the node only if the enumeration for the schema attributes succeeds                                 
                If CollectSchemaAttributes(strDCName, strDomainName, strUserName, strPassword, ColAttributeList, blnRefreshData) Then

                    ' Clears the placeholder or any earlier attributes, so the new children start
                    ' at index zero.
                    treParentNode.Nodes.Clear()
                    'Populate the Treenode 
                    For Each tmpkvp As KeyValuePair(Of String, AttributeInfo) In ColAttributeList
                        strNodeText = FormatAttributeLabel(tmpkvp.Value.CommonName, tmpkvp.Value.LDAPName)
                        treParentNode.Nodes.Add(tmpkvp.Key, strNodeText, "field", "field")
                        ' Index is the child's position at load time. The node list was cleared
                        ' just above, so indexes run 0, 1, 2 in dictionary order.
                        ' GetNextInsertionNode compares against this value to put a removed field
                        ' back in its original order.
                        objAttributeInfo = New DynamicAttributeField(treParentNode, treParentNode.Nodes(tmpkvp.Key).Index, tmpkvp.Value)
                        treParentNode.Nodes(tmpkvp.Key).Tag = objAttributeInfo
                    Next
                Else
                    'In case of any type of enumeration error we are deleting the nodes which are already exists
                    treParentNode.Nodes.Clear()
                    ' An enumeration failure replaces any existing attributes with a single error
                    ' node. Double-clicking that node opens the error details.
                    treParentNode.Nodes.Add(_errorCaption, _errorDetailsHint, "error", "error")
                End If

            Else

                treParentNode.Nodes.Clear()
                ' This return code shows the connect error text. Every other failure shows the
                ' message returned by ISServerAccessible.
                If lngReturnCode = -2147023570 Then
                    treParentNode.Nodes.Add(_errorCaption, _connectErrorText, "error", "error")
                Else
                    treParentNode.Nodes.Add(_errorCaption, strErrMessage, "error", "error")
                End If
            End If

        Catch ex As Exception
            WriteToLog("frmNewCustomReportWizard", "", ex.Message, 0, "", "")
        End Try
    End Sub

    ''Common Formatting Function for displaying value in different fields
    Private Function FormatAttributeLabel(ByVal strCommonNameValue As String, ByVal strLDAPNameValue As String) As String
        Return strCommonNameValue & Space(1) & "(" & strLDAPNameValue & ")"
    End Function

#End Region

    ''Function used to add the attributes page in tab control in dynamic report wizard
    Private Sub ToggleReviewTab()
        ' AllTab is shown only for Group Policy objects. The Contains checks keep it from being
        ' added twice or removed when absent.
        If IsGroupPolicyObject Then
            If AttributesTabs.TabPages.Contains(AllTab) = False Then
                AttributesTabs.TabPages.Add(AllTab)
            End If
        Else
            If AttributesTabs.TabPages.Contains(AllTab) Then
                AttributesTabs.TabPages.Remove(AllTab)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Name:   AddSelectedAttribute
    ''' Description :
    ''' 1.This method adds the selected Schema Attribute Object to the TargetListView
    '''   (lvwSelectedFields)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddSelectedAttribute()
        Dim tmpTreenode As TreeNode

        Try
            'Verify that a valid selection is made. That is the item selected must be an attribute and not LDAPFilter / OU categories
            If Not (tvwAllAttributes.SelectedNode Is Nothing) AndAlso String.Compare(tvwAllAttributes.SelectedNode.ImageKey, "field", False) = 0 Then
                'Check to see that maximum attributes limit is not exceeded & display message
                If _attributeCount = _dynamicAttributeLimit Then
                    MessageBox.Show(_dynamicAttributeLimitMessage, "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                tmpTreenode = tvwAllAttributes.SelectedNode
                ' The tree node is removed only when the list accepted the item. A duplicate stays
                ' in the tree and leaves the count unchanged.
                If AddListViewItem(tmpTreenode.Text, tmpTreenode.Name, tmpTreenode.Tag) Then
                    'Add node to the list if NOT duplicated 
                    _attributeCount = _attributeCount + 1
                    tmpTreenode.Remove()
                End If
            End If

            ' Focus goes back only to an enabled tree.
            If Me.tvwAllAttributes.Enabled Then Me.tvwAllAttributes.Focus()

            'Change Add button status
            SetFieldButtons(False)
            'Enable/Disable Next Page button based on selected list values
            UpdateNextButton()

            ' Set on every call, even when no field was added.
            _criteriaPending = True
        Catch ex As Exception
            WriteToLog("frmNewCustomReportWizard", "AddDynamicAttributeToTargetListView", ex.Message, 0, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' The duplicate check by item key always runs. blnDoDuplicateCheck only decides whether the
    ''' new item gets selected; True leaves it unselected. Returns True when the item is added, and
    ''' False for a duplicate or an error.
    ''' </summary>
    Private Function AddListViewItem(ByVal strLvwItemText As String, ByVal strLvwItemKey As String, ByVal objLvwItemTag As Object, Optional ByVal blnDoDuplicateCheck As Boolean = False) As Object

        Dim lvwItem As ListViewItem

        Try
            'Add listviewitem with present text and key
            lvwItem = New ListViewItem(strLvwItemText)
            lvwItem.Name = strLvwItemKey

            lvwItem.Tag = objLvwItemTag


            'If not present then add item
            If Not ListItemPresent(lvwSelectedFields, strLvwItemKey) Then

                With lvwSelectedFields
                    .Items.Add(lvwItem)

                    If Not blnDoDuplicateCheck Then
                        .Items.Item(lvwItem.Name).Selected = True
                    End If
                End With

                Return True
            Else

                'Else show message 
                MsgBox("The " & Quotes(strLvwItemText) & " field already exists in 'Selected Fields' list.", MsgBoxStyle.Exclamation, "EVRENO")
                Return False

            End If

        Catch ex As Exception
            WriteToLog("frmNewCustomReportWizard", "AddDynamicListViewItemWithSameStructure", ex.Message, 0, "", "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Name:   MoveFieldBackToTree
    ''' Description :
    ''' 1.This method removes the Attribute objects in the selected items from the targetlistview
    ''' 2.Inserts the removed items in the Parent Treenode of TvwAllAttributes(TreeView) in the correct
    '''   order
    ''' Procedure used
    ''' 1.GetNextInsertionNode: Get the Next Node(As it is arranged in sorted order in LvwSelectedFields),
    '''   after which the node can be inserted
    ''' </summary>
    ''' <param name="objAttributeField"></param>
    ''' <param name="lstLvwItem"></param>
    ''' 	<remarks>UpdateNextButton and SetFieldButtons procedures
    ''' are called on removal and enable and disable next page button appropriately</remarks>
    Private Sub MoveFieldBackToTree(ByVal objAttributeField As DynamicAttributeField, ByVal lstLvwItem As ListViewItem)

        Dim nodNewNode As TreeNode
        Dim nodCurrentParentNode As TreeNode
        Dim tviAttrinfo As DynamicAttributeField

        Try

            'Show attributes node in tree 
            AttributesTabs.SelectedTab = AllTab

            'Let us get the Parent node of the field
            nodCurrentParentNode = objAttributeField.Parent

            'Get the Attribute Object that needs to be added to the treeview
            tviAttrinfo = DirectCast(lstLvwItem.Tag, DynamicAttributeField)

            'Insert the particular Node 
            '  a. after the previous attribute (just prior to the deleted attribute) present in the Selected Fields list
            '  b. or it is first node to be inserted as a child node of the node
            nodNewNode = GetNextInsertionNode(tviAttrinfo.Index, nodCurrentParentNode)

            ' nodNewNode is the first remaining child whose original index is greater than this
            ' field's. When it is Nothing, no later field is left, so the field is appended at the
            ' end.
            If nodNewNode IsNot Nothing Then
                'Insert at the index of the next node, so the field goes just before the next
                'node index which is greater than the deleted node index in the treenode
                nodCurrentParentNode.Nodes.Insert(nodNewNode.Index, objAttributeField.LDAPName, lstLvwItem.Text, "field", "field")
            Else
                'First node to be inserted in the parent Node as a child Node
                nodCurrentParentNode.Nodes.Add(objAttributeField.LDAPName, lstLvwItem.Text, "field", "field")
            End If

            'Set the Tag Value of newly added node to specific attribute information
            nodCurrentParentNode.Nodes(objAttributeField.LDAPName).Tag = lstLvwItem.Tag

            'Select the newly created node
            tvwAllAttributes.SelectedNode = nodCurrentParentNode.Nodes(objAttributeField.LDAPName)

            'EXPAND PARENT NODE
            nodCurrentParentNode.Expand()

            'Remove the Field from the selected fields list
            RemoveListViewItemPattern(lstLvwItem, lvwSelectedFields)

            'Change Add button status
            SetFieldButtons(False)

            'Enable/Disable Next Page button based on selected list values
            UpdateNextButton()

        Catch ex As Exception

            WriteToLog("frmNewCustomReportWizard", "RemoveAttributeFieldsFromTargetListview", ex.Message, 0, "", "")
        End Try
    End Sub

#Region "Functions Using GetNextInsertionNode"
    ''' <summary>
    ''' Retrieves the first child node whose attribute index is greater than the current index.
    ''' </summary>
    ''' <param name="intCurrentNodeIndex">Indicates the current node index</param>
    ''' <param name="treParentNode">Parent node whose children are searched</param>
    ''' <returns>
    ''' the next node, or Nothing if no node has an index greater than the current index.
    ''' </returns>
    Private Function GetNextInsertionNode(ByVal intCurrentNodeIndex As Integer, ByVal treParentNode As TreeNode) As TreeNode

        Dim tmpNode As TreeNode
        Dim tviIndexedValue As DynamicAttributeField

        Try
            ' Children without a Tag, such as placeholder or error nodes, are skipped. Example:
            ' after fields 1 and 3 were picked, the tree holds fields with indexes 0, 2 and 4.
            ' Removing field 3 returns the node with index 4. Removing a field whose index is
            ' above every remaining one returns Nothing.
            For Each tmpNode In treParentNode.Nodes
                If tmpNode.Tag IsNot Nothing Then
                    tviIndexedValue = DirectCast(tmpNode.Tag, DynamicAttributeField)
                    If tviIndexedValue.Index > intCurrentNodeIndex Then
                        Return tmpNode
                    End If
                End If
            Next
        Catch ex As Exception
            WriteToLog("frmNewCustomReportWizard", "GetNextInsertionNode", ex.Message, 0, "", "")
            Return Nothing
        End Try
    End Function

#End Region

    Private Function GetSelectedAttributes() As List(Of AttributeInfo)

        Dim colSelectedDynamicAttributes As List(Of AttributeInfo)
        Dim blnAttributesPresent As Boolean
        Try
            ' Returns Nothing when the list is empty, when no item carries an AttributeInfo tag,
            ' or on error. DynamicAttributeField tags qualify because that class inherits
            ' AttributeInfo.
            If lvwSelectedFields.Items.Count > 0 Then
                Dim tviAttributeInfo As AttributeInfo
                colSelectedDynamicAttributes = New List(Of AttributeInfo)
                For Each tmplvwitem As ListViewItem In lvwSelectedFields.Items
                    tviAttributeInfo = TryCast(tmplvwitem.Tag, AttributeInfo)
                    If tviAttributeInfo IsNot Nothing Then
                        blnAttributesPresent = True
                        colSelectedDynamicAttributes.Add(tviAttributeInfo)
                    End If
                Next
                If blnAttributesPresent Then
                    Return colSelectedDynamicAttributes
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            WriteToLog("frmNewCustomReportWizard", "GetSelectedDynamicAttributes", ex.Message, 0, "", "")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    '''1.This function retrieves the custom fields data based upon the arguements
    '''2.This function used in edit wizard mode to retrieving the custom added fields data and add to the selected fields list
    ''' </summary>
    ''' <param name="strReportSubType">Indicates the report sub type</param>
    ''' <param name="strTargetPath">Indicates the database path</param>
    ''' <param name="intTotalFields">Integer variable used to hold the count of custom fields added</param>
    Private Sub LoadDynamicAttributes(ByVal strReportSubType As String, ByVal strTargetPath As String, ByRef intTotalFields As Integer)
        Dim strDataTableName As String = "tblCustomReportDynamicAttributesInfo"
        Dim nm As Dictionary(Of String, AttributeInfo) = Nothing
        Try
            If AttributeInfo.RetrieveAttributeDataFromDataBase(strTargetPath, strDataTableName, nm, strReportSubType) Then

                'INITIALIZE THE No. of fields with the current count
                intTotalFields = nm.Count

                For Each kvp As KeyValuePair(Of String, AttributeInfo) In nm
                    ' The label uses the dictionary key as the LDAP name. Passing True keeps
                    ' loaded items unselected.
                    AddListViewItem(FormatAttributeLabel(kvp.Value.CommonName, kvp.Key), kvp.Key, kvp.Value, True)
                Next
            End If
        Catch ex As Exception
            WriteToLog("frmNewCustomReportWizard", "", ex.Message, 0, "", "")
        End Try
    End Sub

    Private Sub OnAttributeNodeSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwAllAttributes.AfterSelect

    End Sub

    Private Sub OnTreeEmptyCheck(sender As Object, e As EventArgs) Handles AttributesTabs.SelectedIndexChanged
        If ActiveFieldsTree Is tvwAllAttributes Then
            ' The message appears only when the all-attributes tree is the active one and has no
            ' nodes.
            If tvwAllAttributes.Nodes.Count = 0 Then

                MessageBox.Show(_emptyTreeMessage, "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Attribute info tied to its place in the tree. Parent and Index record where the node sat
    ''' when loaded, so a removed field can return there. The constructor copies only the six
    ''' properties listed below from the source object.
    ''' </summary>
    Friend NotInheritable Class DynamicAttributeField
        Inherits AttributeInfo

        Public Parent As TreeNode
        Public Index As Integer

        Public Sub New(ByVal treParent As TreeNode, ByVal iIndex As Integer, ByVal colAttributeInfo As AttributeInfo)
            Parent = treParent
            Index = iIndex
            With colAttributeInfo
                LDAPName = .LDAPName
                CommonName = .CommonName
                Priority = .Priority
                IsInGlobalCatalog = .IsInGlobalCatalog
                IsSingleValued = .IsSingleValued
                Syntax = .Syntax
            End With
        End Sub
    End Class

End Class
End Namespace
