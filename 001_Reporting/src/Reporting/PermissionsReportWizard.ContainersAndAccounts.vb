' Saves a permissions report's main record, account list and container list to the permissions
' report data source, and loads them back into the wizard's tree and list controls. Each save
' routine opens its own connection, calls Zap with a [Report Name] condition on its table, then
' adds rows through an empty recordset, closing both objects on every exit path. The list views
' are keyed by the lowercased account name or container DN, and ListItemPresent and
' UpdateContainerSettings rely on that key to find items. Container options are kept in
' ContainerInfo objects and shown as "True"/"False" text in the second list column.
Imports EVRENOManager60.Support


Namespace Reporting
Partial Friend Class PermissionsReportWizard
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Signature for the event raised after a report is saved; the template type is passed ByRef,
    ''' so a handler can change the caller's value.
    ''' </summary>
    Public Delegate Sub ReportSavedEventHandler(strReportName As String, ByRef iPermissionsReportType As Short)

    ''' <summary>
    ''' The values 1 and 2 are distinct bits, so they can be combined with Or and tested with And.
    ''' </summary>
    Private Enum ObjectSelectionTypeFlags
        ObjectSelectionTypeFlagContainerMembers = 1
        ObjectSelectionTypeFlagSystemObjects = 2
    End Enum

    ''' <summary>
    ''' Direction codes for moving a field up or down a field list.
    ''' </summary>
    Private Enum FieldMoveDirection
        MoveFieldUP = 0
        MoveFieldDown = 1
    End Enum


    '
    ' Function to save the container list of a permissions report to database
    '
    Public Function SavePermissionsReportContainerList(strReportName As String, iPermissionsReportType As Short, ByRef colContainerInfoList As Collection) As Boolean

        ' Any runtime error jumps to errHandler, which logs it and resumes at ExitFunction, so the
        ' recordset and connection are still closed and False is returned.
        On Error GoTo errHandler

        Dim fResult As Boolean

        Dim sCount As Integer
        Dim connection As Object = Nothing
        Dim objContainerInfo As ContainerInfo

        Dim rs As Object = Nothing

        Dim bResults As Boolean

        bResults = (OpenConnection(connection, EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src")))

        If bResults = True Then

            ' Zap gets this table, the data source path and a [Report Name] = quoted-name
            ' condition, and it runs before any row for this save is added.
            Call Zap("tblPermissionRptADContainerList", EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src"),
                     "[Report Name] =" & Quotes(strReportName))

            ' When the collection is Nothing, Zap has already run but no rows are written, and the
            ' function returns False.
            If Not colContainerInfoList Is Nothing Then

                ' The condition 1=2 matches no rows, so the recordset carries the table's columns
                ' and is used only for AddNew.
                bResults = (OpenRecordSet(rs, "SELECT * FROM [tblPermissionRptADContainerList] WHERE 1=2", connection,
                      ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True))
                If bResults Then

                    ' VB Collection indexes start at 1, so the loop runs from 1 to Count.
                    For sCount = 1 To colContainerInfoList.Count
                        objContainerInfo = colContainerInfoList.Item(sCount)

                        rs.AddNew()
                        rs("Report Name") = strReportName
                        rs("Report Template ID") = iPermissionsReportType
                        rs("Domain Name") = objContainerInfo.DomainName
                        rs("Container DN") = objContainerInfo.DistinguishedName

                        ' The sub-container flag is stored twice: once as the subtree or base
                        ' container level, and once as 1 or 0 in "Include Subcontainers".
                        ' LoadContainersFromDatabase reads back only the 1/0 column.
                        If objContainerInfo.IncludeSubContainers = True Then
                            rs("Container Level") = ReportConstants.ContainerLevel.ContainerLevelSubTree
                            rs("Include Subcontainers") = 1
                        Else
                            rs("Container Level") = ReportConstants.ContainerLevel.ContainerLevelBase
                            rs("Include Subcontainers") = 0
                        End If

                        rs.Update()

                    Next

                    ' fResult becomes True only after every item has been written. An error
                    ' partway through leaves the rows already written and returns False.
                    fResult = True
                End If

            End If


        End If

        '----------------------------------
ExitFunction:

        ' Both labelled exits reach this point, so cleanup runs after success, after a failed open
        ' and after an error.
        Call CloseRecordset(rs, True)
        Call CloseConnection(connection)

        SavePermissionsReportContainerList = fResult

        Exit Function

errHandler:

        Call WriteToLog(Err.Number, Err.Description, "frmNewPermissionsReportWizard", "SavePermissionsReportContainerList", "")
        fResult = False
        Resume ExitFunction

    End Function
    '
    ' Function to save the account list of a permissions report to database
    '
    Private Function SavePermissionsReportAccountList(strReportName As String, iPermissionsReportType As Short, ByRef lvwAccountList As ListView) As Boolean

        On Error GoTo errHandler

        Dim fResult As Boolean

        Dim sCount As Integer
        Dim connection As Object = Nothing
        Dim rs As Object = Nothing

        Dim bResults As Boolean

        bResults = (OpenConnection(connection, EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src")))

        If bResults = True Then

            ' As with the container list, Zap is called with the report-name condition before any
            ' new account row is added.
            Call Zap("tblPermissionRptADUserList", EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src"),
                     "[Report Name] =" & Quotes(strReportName))


            bResults = (OpenRecordSet(rs, "SELECT * FROM [tblPermissionRptADUserList] WHERE 1=2", connection,
                  ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True))
            If bResults Then

                ' ListView items are zero-based, unlike the Collection used for containers. An
                ' empty list still returns True and leaves no rows.
                For sCount = 0 To lvwAccountList.Items.Count - 1
                    rs.AddNew()
                    rs("Report Name") = strReportName
                    rs("Report Template ID") = iPermissionsReportType
                    rs("Account Name") = lvwAccountList.Items.Item(sCount).Text

                    rs.Update()

                Next

                fResult = True

            End If

        End If

        '----------------------------------
ExitFunction:

        Call CloseRecordset(rs, True)
        Call CloseConnection(connection)

        SavePermissionsReportAccountList = fResult

        Exit Function

errHandler:

        Call WriteToLog(Err.Number, Err.Description, "frmNewPermissionsReportWizard", "SavePermissionsReportAccountList", "")
        fResult = False
        Resume ExitFunction

    End Function
    '
    ' Function to save permissions report to database
    '
    Private Function SavePermissionsReport(strReportName As String, iPermissionsReportType As Short, strReportDescription As String, strReportVersion As String) As Boolean

        On Error GoTo errHandler

        Dim fResult As Boolean
        Dim connection As Object = Nothing
        Dim rs As Object = Nothing

        Dim bResults As Boolean

        bResults = (OpenConnection(connection, EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src")))

        If bResults = True Then

            Call Zap("tblPermissionRptMain", EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src"),
                     "[Report Name] =" & Quotes(strReportName))


            bResults = (OpenRecordSet(rs, "SELECT * FROM [tblPermissionRptMain] WHERE 1=2", connection,
                  ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True))
            If bResults Then

                rs.AddNew()
                rs("Report Name") = strReportName
                rs("Report Template ID") = iPermissionsReportType
                rs("Description") = strReportDescription
                rs("Version") = strReportVersion
                rs("Obsolete") = False
                rs.Update()

                fResult = True

            End If

        End If

        '----------------------------------
ExitFunction:

        Call CloseRecordset(rs, True)
        Call CloseConnection(connection)

        SavePermissionsReport = fResult

        Exit Function

errHandler:

        Call WriteToLog(Err.Number, Err.Description, "frmNewPermissionsReportWizard", "SavePermissionsReport", "")
        fResult = False
        Resume ExitFunction

    End Function
    '
    ' Function to check if an Account is already present in ListView
    '
    Public Function ListItemPresent(ByRef objListView As ListView, strItemName As String) As Boolean

        On Error Resume Next

        Dim objResults As ListViewItem

        If Not String.IsNullOrEmpty(strItemName) Then        ' Nothing in Account Name - always valid so let them add it.

            ' On Error Resume Next would let a failing lookup pass silently. Clearing Err first
            ' keeps an older error from being left in Err.
            Err.Clear()
            objResults = objListView.Items(LCase(strItemName))
            If Not IsNothing(objResults) Then
                ListItemPresent = True
            End If
        End If

    End Function
    '
    ' Procedure to update the text of the Report Criteria textbox.
    '
    Private Sub DisplayReportCriteria(ByRef strCriteriaArray As Object)

        Dim iIndex As Integer

        txtReportCriteria.Text = String.Empty
        If Not IsNothing(strCriteriaArray) Then

            For iIndex = 0 To UBound(strCriteriaArray)
                txtReportCriteria.Text = txtReportCriteria.Text & strCriteriaArray(iIndex) & vbCrLf
            Next iIndex
        End If


    End Sub


    '
    ' Procedure to select all the checked nodes in TreeView.
    '
    Private Sub SelectPermissionsObjects(strADObjectList As String)

        ' Errors are ignored from here to the end of the sub, so a missing node or a failed lookup
        ' does not stop the loop.
        On Error Resume Next

        Dim iIndex As Short
        Dim objTreeNode As TreeNode
        Dim aObjectList() As Object = Nothing
        Dim bResults As Boolean

        If tvwADObjects.Nodes.Count > 0 Then

            bResults = (GetPermissionsReportObjectList(EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src"),
                                                                                            strADObjectList, aObjectList))
            If bResults Then
                For iIndex = 0 To UBound(aObjectList)
                    ' objTreeNode is reset on each pass. When Find returns an empty array,
                    ' indexing (0) raises an error that is skipped, and the variable stays Nothing
                    ' instead of keeping the previous node.
                    objTreeNode = Nothing

                    ' Find with searchAllChildren True matches the node Name at any depth, not
                    ' only among the root nodes.
                    objTreeNode = tvwADObjects.Nodes.Find(aObjectList(iIndex), True)(0)

                    If Not (objTreeNode Is Nothing) Then
                        objTreeNode.Checked = True
                    End If

                    ' Now that it is checked, handle the selection of the node
                    Call ObjectTreeAfterSelect(tvwADObjects, New TreeViewEventArgs(objTreeNode, TreeViewAction.ByMouse))
                Next
            End If
        End If

        If Not IsNothing(aObjectList) Then
            Erase aObjectList
        End If
    End Sub
    '
    ' Procedure to load the Account List from the database.
    '
    Private Sub LoadAccountList(strReportName As String)

        ' Clears the account list and refills it from the stored names. Each item's key is the
        ' lowercased name and its text is the stored name, so the stored case is kept for display.
        Dim sCount As Short
        Dim aUserList As Object = Nothing
        Dim bResponse As Boolean

        lvwAccountList.Items.Clear()

        bResponse = GetPermissionsReportAccountList(EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src"), strReportName, aUserList)
        ' When GetPermissionsReportAccountList returns False, the list is left empty.
        If bResponse = True Then
            For sCount = 0 To UBound(aUserList)
                lvwAccountList.Items.Add(LCase(aUserList(sCount)), aUserList(sCount), "")
            Next
        End If

    End Sub
    '
    ' Procedure to load the Container List from a collection.
    '
    Private Sub LoadContainerListFromCollection(ByRef objContainerInfoList As Collection)

        On Error GoTo errHandler

        Dim sCount As Short
        Dim objResults As ListViewItem
        Dim objContainerInfo As ContainerInfo


        lvwContainerList.Items.Clear()

        If Not objContainerInfoList Is Nothing Then

            For sCount = 1 To objContainerInfoList.Count

                objContainerInfo = objContainerInfoList.Item(sCount)

                objResults = lvwContainerList.Items.Add(LCase(objContainerInfo.DistinguishedName), objContainerInfo.DistinguishedName, "")

                If objContainerInfo.IncludeSubContainers = True Then
                    ' SubItems always holds the item's own text at index 0. A newly added item
                    ' therefore has Count 1, so the Insert branch runs and creates column 2.
                    If objResults.SubItems.Count > 1 Then
                        objResults.SubItems(1).Text = "True"
                    Else
                        objResults.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, "True"))
                    End If
                Else
                    If objResults.SubItems.Count > 1 Then
                        objResults.SubItems(1).Text = "False"
                    Else
                        objResults.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, "False"))
                    End If
                End If
            Next
        End If


        '----------------------------------
ExitSub:

        objContainerInfo = Nothing

        Exit Sub

errHandler:

        Call WriteToLog(Err.Number, Err.Description, "frmNewPermissionsReportWizard", "LoadContainerListFromCollection", "")
        Resume ExitSub

    End Sub

    ''' <summary>
    ''' Sets up a single-column details view. HideSelection False keeps the selected row highlighted
    ''' after focus leaves the list, and MultiSelect False allows one row at a time.
    ''' </summary>
    Private Sub ConfigureAccountListView()

        '
        ' Initialize the lvwAccountList listview properties
        '
        lvwAccountList.Items.Clear()
        lvwAccountList.Columns.Clear()
        lvwAccountList.View = View.Details
        lvwAccountList.LabelEdit = False
        lvwAccountList.HideSelection = False
        lvwAccountList.FullRowSelect = True
        lvwAccountList.MultiSelect = False

        lvwAccountList.Columns.Add("", "Account Name", 450)

    End Sub

    ''' <summary>
    ''' The two columns follow the layout used by AddContainerToList and UpdateContainerSettings: DN
    ''' first, then the "True"/"False" flag.
    ''' </summary>
    Private Sub ConfigureContainerListView()

        '
        ' Initialize the lvwContainerList listview properties
        '
        lvwContainerList.Items.Clear()
        lvwContainerList.Columns.Clear()
        lvwContainerList.View = View.Details
        lvwContainerList.LabelEdit = False
        lvwContainerList.HideSelection = False
        lvwContainerList.FullRowSelect = True
        lvwContainerList.MultiSelect = False

        lvwContainerList.Columns.Add("", "Container Path", 340)
        lvwContainerList.Columns.Add("", "Include sub-containers", 120)

    End Sub


    '
    ' Procedure to add the available fields around the [Owner] item to the report
    '
    Private Sub SelectAndAddFields()

        ' When the owner key is not found, reading Index fails and is skipped, so lItemOwner stays
        ' 0 and no fields above it are added.
        On Error Resume Next

        Dim sListItem As Short
        Dim lItemOwner As Short
        Dim lvwCurrentItem As ListViewItem
        Dim strItemToSearch As String

        ' Mid("[Owner]", 2, 7 - 2) removes the brackets and gives "Owner". The lowercased form is
        ' used as the item key.
        strItemToSearch = Mid("[Owner]", 2, Len("[Owner]") - 2)     ' Dont translate the Owner field.


        lvwCurrentItem = lvwAvailableFields.Items(LCase(strItemToSearch))

        '
        ' Add the items above [Owner]...
        '
        lItemOwner = lvwCurrentItem.Index
        If lItemOwner > 0 Then
            ' The loop selects index 0 on every pass. It adds a different field each time only if
            ' AddFieldToReport removes the selected item from this list.
            For sListItem = 0 To lItemOwner - 1
                lvwAvailableFields.Items.Item(0).Selected = True
                AddFieldToReport(cmdAddField, New EventArgs)
            Next
        End If

        '
        ' Add the items below [Owner]...
        '
        If lvwAvailableFields.Items.Count >= 2 Then
            ' Index 1 is selected each pass, so index 0 is never picked. If Owner has moved to
            ' index 0 and there are 4 items, for example, the loop runs 3 times on the entries
            ' after it.
            For sListItem = 1 To lvwAvailableFields.Items.Count - 1
                If lvwAvailableFields.Items.Count >= 1 Then
                    lvwAvailableFields.Items.Item(1).Selected = True
                    AddFieldToReport(cmdAddField, New EventArgs)
                End If
            Next sListItem
        End If

    End Sub

    '
    ' Procedure to load the container information (tblPermissionRptADContainerList)
    '
    Private Sub LoadContainersFromDatabase(strReportName As String)

        On Error GoTo errHandler

        Dim connection As Object = Nothing
        Dim objContainerInfo As ContainerInfo
        Dim objRecordSet As Object = Nothing
        Dim strBuffer As String
        Dim bResults As Boolean
        bResults = (OpenConnection(connection, EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src")))

        If bResults = True Then

            If OpenRecordSet(objRecordSet, "SELECT * FROM [tblPermissionRptADContainerList] WHERE [Report Name] = " & Quotes(strReportName), connection,
                      ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then

                Do While Not objRecordSet.EOF

                    objContainerInfo = New ContainerInfo

                    strBuffer = objRecordSet("Container DN").Value
                    objContainerInfo.DistinguishedName = strBuffer

                    objContainerInfo.DomainName = objRecordSet("Domain Name").Value

                    ' Any non-zero value in the include column counts as True. "Container Level"
                    ' is not read.
                    If objRecordSet("Include subcontainers").Value <> 0 Then
                        objContainerInfo.IncludeSubContainers = True
                    Else
                        objContainerInfo.IncludeSubContainers = False
                    End If

                    Call _containerInfoManager.AddContainerInfo(objContainerInfo)

                    objContainerInfo = Nothing

                    objRecordSet.MoveNext()
                Loop
            End If
        End If


        '----------------------------------
ExitSub:

        Call CloseRecordset(objRecordSet, True)
        Call CloseConnection(connection)

        objContainerInfo = Nothing

        Exit Sub

errHandler:

        ' The procedure name passed to the log here differs from this sub's name, so log entries
        ' from this sub appear under that other name.
        Call WriteToLog(Err.Number, Err.Description, "frmNewPermissionsReportWizard", "InitializeContainerInfoManager", "")
        Resume ExitSub

    End Sub


    '
    ' Procedure to add a container to the listview container.
    '
    Private Sub AddContainerToList(ByRef objContainerInfo As ContainerInfo)

        On Error GoTo errHandler

        Dim objListItem As ListViewItem

        '
        ' Turn off drawing in the listview
        '
        Call LockWindowUpdate(lvwContainerList.Handle.ToInt32())

        objListItem = lvwContainerList.Items.Add(LCase(objContainerInfo.DistinguishedName), objContainerInfo.DistinguishedName, "")

        If objContainerInfo.IncludeSubContainers = True Then
            ' A new item has only its own text in SubItems, so Add places the flag at index 1.
            objListItem.SubItems.Add("True")
        Else
            objListItem.SubItems.Add("False")
        End If

        '----------------------------------
ExitSub:

        '
        ' Turn drawing back on in the listview
        '
        Call LockWindowUpdate(0)

        Exit Sub

errHandler:

        Call WriteToLog(Err.Number, Err.Description, "frmNewPermissionsReportWizard", "AddContainerInfo", "")
        Resume ExitSub

    End Sub
    '
    ' Procedure to update the container settings information in the listview
    '   Assumption is that the Item already exists
    '
    Private Sub UpdateContainerSettings(ByRef objContainerInfo As ContainerInfo)

        On Error GoTo errHandler

        Dim objListItem As ListViewItem

        Call LockWindowUpdate(lvwContainerList.Handle.ToInt32())

        objListItem = lvwContainerList.Items(LCase(objContainerInfo.DistinguishedName))
        If Not (objListItem Is Nothing) Then            ' item should exist and be found

            If objContainerInfo.IncludeSubContainers = True Then

                ' The sub-item is rewritten if column 2 already exists, or inserted at index 1 if
                ' the row has only its text.
                If objListItem.SubItems.Count > 1 Then
                    objListItem.SubItems(1).Text = "True"
                Else
                    objListItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, "True"))
                End If
            Else
                If objListItem.SubItems.Count > 1 Then
                    objListItem.SubItems(1).Text = "False"
                Else
                    objListItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, "False"))
                End If
            End If
        End If


        '----------------------------------
ExitSub:

        Call LockWindowUpdate(0)

        Exit Sub

errHandler:

        Call WriteToLog(Err.Number, Err.Description, "frmNewPermissionsReportWizard", "UpdateContainerSettings", "")
        Resume ExitSub

    End Sub
    ''' <summary>
    ''' Copies each optional argument into the report definition. Omitted arguments arrive as
    ''' Nothing and are assigned as Nothing.
    ''' </summary>
    Private Sub PopulateReportDefinition(ByRef objReportDefinition As ReportDefinition, Optional ByVal IsDirty As Object = Nothing, Optional ByVal ReportCriteria As Object = Nothing,
                           Optional ByVal FilterCriteria As Object = Nothing, Optional ByVal FieldList As Object = Nothing,
                           Optional ByVal FieldDataTypeList As Object = Nothing, Optional ByVal ReportID As Object = Nothing,
                           Optional ByVal ReportDisplayName As Object = Nothing, Optional ByVal ReportType As Object = Nothing)

        'Populate Class

        On Error GoTo errHandler

        ' A Nothing definition makes the sub return before any assignment.
        If objReportDefinition Is Nothing Then Exit Sub

        objReportDefinition.IsDirty = IsDirty
        objReportDefinition.ReportCriteria = ReportCriteria
        If Not (IsNothing(ReportCriteria)) Then
            ReportCriteria = Nothing
        End If
        objReportDefinition.FilterCriteriaName = FilterCriteria
        objReportDefinition.FieldList = FieldList
        If Not (IsNothing(FieldList)) Then
            FieldList = Nothing
        End If
        objReportDefinition.FieldDataTypeList = FieldDataTypeList
        If Not (IsNothing(FieldDataTypeList)) Then
            FieldDataTypeList = Nothing
        End If

        objReportDefinition.ReportID = ReportID
        objReportDefinition.ReportDisplayName = ReportDisplayName
        objReportDefinition.ReportType = ReportType

' errHandler is also the end of the sub. An error in any assignment skips the rest without
' logging.
errHandler:

    End Sub


    ''' <summary>
    ''' Checks only the root-level nodes in TreeView.Nodes, not their children, and stops at the
    ''' first checked one. It is late-bound because the parameter is typed Object.
    ''' </summary>
    Public Function IsNodeSelectedInTree(ByRef TreeView As Object) As Boolean

        Dim sCount As Short

        IsNodeSelectedInTree = False

        For sCount = 0 To TreeView.Nodes.Count - 1
            If TreeView.Nodes(sCount).checked = True Then
                IsNodeSelectedInTree = True
                Exit For
            End If
        Next

    End Function
    '
    ' Function to determine if at least on object is selected and if anything else is selected
    '
    Private Function CheckSelectedObjectTypes(ByRef sValid As Short) As Boolean

        '
        ' Return sValid = 0 means no object selected in tree
        ' Return sValid = 1 means imported objects are selected
        ' Return sValid = 2 means something not imported is selected.

        Dim sImportValid As Short
        ' sNoneValid becomes 2 once any checked node has an unlisted type. It is added to
        ' sImportValid, so a mix of both kinds produces 3.
        Dim sNoneValid As Short

        Dim lCount As Short
        Dim strTreeNodeType As String

        CheckSelectedObjectTypes = False

        sImportValid = 0
        sNoneValid = 0

        ' Only root-level nodes are examined, and each node's Name is taken as its type.
        For lCount = 0 To tvwADObjects.Nodes.Count - 1
            If tvwADObjects.Nodes(lCount).Checked = True Then

                strTreeNodeType = tvwADObjects.Nodes(lCount).Name

                Select Case strTreeNodeType
                    ' The empty Case branches fall through to the code after End Select, which
                    ' marks the selection as valid. Only Case Else skips that step.
                    Case LCase("OrganizationalUnit"), LCase("ComputerAccount")
                    Case LCase("User")
                    Case LCase("Group")
                    Case LCase("Contact")
                    Case Else
                        sNoneValid = 2
                        GoTo NextObject
                End Select

                sImportValid = 1
                CheckSelectedObjectTypes = True
            End If
NextObject:
        Next

        ' For example, one checked User node and one checked node of another type give 1 + 2 = 3,
        ' and the function returns True.
        sValid = sImportValid + sNoneValid


        Exit Function

    End Function
    '
    ' Procedure to enable/disable the display of container information based on if a value is set in the listview
    '
    Private Sub SetContainerControlsEnabled(ByRef blnValue As Boolean)

        cmdBrowseContainer.Enabled = blnValue
        lvwContainerList.Enabled = blnValue
        cmdEditContainerOptions.Enabled = blnValue And lvwContainerList.Items.Count > 0
        cmdRemoveContainer.Enabled = blnValue And lvwContainerList.Items.Count > 0

        ' The back colour is set to match the enabled state, Window when enabled and Control when
        ' disabled.
        If lvwContainerList.Enabled = True Then
            lvwContainerList.BackColor = SystemColors.Window
        Else
            lvwContainerList.BackColor = SystemColors.Control
        End If

    End Sub

    ''' <summary>
    ''' Fills the operator combo box, with the list position matching each operator's index, and
    ''' preselects "=" at index 0.
    ''' </summary>
    Private Sub PopulateOperatorList()

        cboOperator.Items.Clear()
        cboOperator.Items.Add("=")
        cboOperator.Items.Add("<>")
        cboOperator.Items.Add("starts with")
        cboOperator.Items.Add("does not start with")
        cboOperator.Items.Add("ends with")
        cboOperator.Items.Add("does not end with")
        cboOperator.Items.Add("contains")
        cboOperator.Items.Add("does not contain")
        cboOperator.SelectedIndex = 0

    End Sub

End Class
End Namespace
