Imports EVRENOManager60.Support

Namespace EVRENO
Public Class Rightsselection
    Inherits Pelvera.Windows.Application.UI.FormView
    Implements Pelvera.Windows.Application.UI.IWizardViewTransition, EVRENOManager60.Support.Common.IPowerSearchWizardEdit
    Private moduleName As String = "Right Selection" 'Modulename declartion
    Private pCategorizedPermissionList As List(Of EVRENOManager60.Support.CategorizedPermissionClass) = Nothing 'ACE list declaration for categorized permission 
    Private pAceTypeList As List(Of String) = Nothing 'ACE type list declaration
    Private dirPath As String 'reportconfig.xml file path storing variable
    Private Domain As String = String.Empty 'domain name variable
    Private UserName As String 'usernamevariable
    Private passWord As String ' password variable
    Private vstrDCName As String = String.Empty 'DC server variable
    Private prevdomainName As String = Nothing 'Previous domain name storing variable
    Private vstrDbName As String 'Datbase name variable
    Private pblnExact As Boolean 'ContainsMatch declaration
    Private pblnShowSpecific As Boolean 'specificMatch declaration
    Private pblnDelegationSelected As Boolean 'Delegation selection boolean
    Private pblnDeniedDelegationSelected As Boolean 'Common tasks selection boolean
    Private WithEvents objfrmPowerSearch As New Reporting.PowerSearchForm
    Private blnReadFinished As Boolean
    Private poWizardInit As EVRENOManager60.Support.PowerSearchSettings
    Private pobjDataTable As DataTable
    Private pobjStatusUpdater As EVRENOManager60.Support.StatusUpdater


    Friend Sub New(ByVal poWizardMode As EVRENOManager60.Support.PowerSearchSettings, ByVal description As String)
        MyBase.New(description)
        ' The settings object is stored, not copied, so Onsaveview writes straight into the object
        ' the wizard holds.
        poWizardInit = poWizardMode
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public ReadOnly Property SupportsBack As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
        Get
            'Case to make backbutton enabled when the previous view exists
            If Navigator.PreviousViewName <> String.Empty Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property SupportsCancel As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsFinish As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
        Get
            ' Finish is offered only on the last page of the wizard.
            If Navigator.NextViewName = String.Empty Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property SupportsNext As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
        Get
            'Enabling next button when the next view exists
            If Navigator.NextViewName <> String.Empty Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property ValidateOnBack As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
        Get
            ' Going back skips Validate, so an incomplete selection does not block the Back
            ' button.
            Return False
        End Get
    End Property
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Try
            Dim objAces(1) As CheckBox 'a template for decorate checkbox ace
            ' Trees and panels are reset in both modes before edit-mode values are restored or the
            ' Allow default is applied.
            initView(poWizardInit.IsEditMode) 'Emptys the values or settings according to the modes
            If poWizardInit.IsEditMode Then
                FillView() 'Fill the view and render the controls in the editmode
            Else
                objAces(0) = AllowCheckBox
                objAces(1) = DenyCheckBox
                Reporting.ReportFunctions.MakeDefaultCheckonCheckBoxes(objAces) 'Makes default allow check
            End If
        Catch ex As Exception
            'Catchs error and writes to log
            Reporting.StartupHelpers.WriteToLog(moduleName, "onload", ex.Message, 0, "", "")
        Finally
            ' The base OnLoad runs in Finally, so the Load event is raised even when setting up
            ' the view fails.
            MyBase.OnLoad(e)
        End Try
    End Sub
    Public Overrides Sub Save()
        Try
            ' Exceptions are logged and swallowed. If one occurs, the settings may be only partly
            ' updated.
            Onsaveview() 'Saving the data in the view
        Catch e As Exception
            Reporting.StartupHelpers.WriteToLog(moduleName, "SAVE", e.Message, 0, "", "")
        End Try
    End Sub
    Public Overrides Sub Activate()
        ' In edit mode FillView has already restored the saved choices, and reloading from
        ' settings here would undo any edits made on this page.
        If Not poWizardInit.IsEditMode Then
            Me.Refresh() 'Refresh the Form to show the initial permissions
            ' FillSettings must run before LoadSettings. vstrDCName still holds the DC from the
            ' last activation, and FillSettings compares it with the DC now in the settings.
            ' Calling them the other way round would never detect a DC change.
            FillSettings(poWizardInit)
            LoadSettings()
        End If
        MyBase.Activate()
    End Sub

    ''' <summary>
    '''  Overriden validate method to validate the treeview  
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Validate() As Boolean
        ' ACE selection is checked before the node check, so when both are missing the user sees
        ' the ACE message first.
        Dim blnCheckNodeSelected As Boolean
        Dim tempTreeView As TreeView = getproperTreeView()
        blnCheckNodeSelected = Reporting.ReportFunctions.validateTreeViewCheck(tempTreeView) ' Validateing treeview for atleast one node checked
        Dim blnAceSelected As Boolean = Reporting.ReportFunctions.validateAceType(AllowCheckBox, DenyCheckBox) ' validating for atleast one ace selected
        ' Common Tasks is not in this list. It falls through to the Else branch, which checks only
        ' the tree because its ACE type is fixed to Allow.
        If SpecialRadioButton.Checked Or ExtendedRadioButton.Checked Or AdvancedRadioButton.Checked Or BasicRadioButton.Checked Then 'executes when any one of the permission is selected
            'and both check node selected and ace selection validation pased the run basevalidation in screenview class
            If blnCheckNodeSelected And blnAceSelected Then
                ' The base validation result becomes this function's result only when both checks
                ' pass.
                Validate = MyBase.Validate()
            ElseIf Not blnAceSelected Then 'Promot for  atleast one ace selected if coming condition
                MessageBox.Show(("Select atleast one ACE type."), "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            ElseIf Not blnCheckNodeSelected Then 'Promot for atleast one permission selected if coming condition
                MessageBox.Show(("Select atleast one permission in the selected permissions category."), "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If
        Else
            'if permission category is not selected then validate when  tree has check node and pass the validation
            If blnCheckNodeSelected Then
                Validate = MyBase.Validate()
            Else
                MessageBox.Show(("Select atleast one permission in the selected permissions category."), "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

        End If
    End Function
    ''' <summary>
    ''' To Fetch the treeview(set of permissions) for validation and the treeview nodes to get saved
    ''' </summary>
    ''' <returns>
    ''' The treeview of the selected permission category
    ''' </returns>
    ''' <remarks></remarks>
    Private Function getproperTreeView() As TreeView
        ' With no category checked, the function ends without a Return and gives Nothing.
        If SpecialRadioButton.Checked Then
            Return treGeneralPermissions
        ElseIf ExtendedRadioButton.Checked Then
            Return ExtendedTree
        ElseIf AdvancedRadioButton.Checked Then
            Return AdvancedTree
        ElseIf CommonTasksRadioButton.Checked Then
            Return CommonTasksTree
        ElseIf BasicRadioButton.Checked Then
            Return treBasicPermissions
        Else
            'Do Nothing 
        End If
    End Function
    ''' <summary>
    ''' To Save the permission and general settings of the view
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Onsaveview()
        ' Declaration of permission assialment type
        Dim shortPermissionAssialmentType As Short
        Dim tempTreeView As TreeView
        Dim strTempTag As String
        'check    ACE type
        If ExplicitRadioButton.Checked Then
            ' ACE inheritance filter codes: explicit is 0, inherited is -1, both is 1. If none of
            ' the three is checked the value keeps its default of 0, the same as explicit. The
            ' designer starts with Both checked.
            shortPermissionAssialmentType = 0
        ElseIf InheritedRadioButton.Checked Then
            shortPermissionAssialmentType = -1
        ElseIf BothRadioButton.Checked Then
            shortPermissionAssialmentType = 1
        End If
        ' Exact match is on only for Special and Common Tasks, and only when the check box is
        ' ticked. Every other category always saves True.
        poWizardInit.IsExactMatchForPermissions = getExactForPermissions ' get the equality of permission selection 
        If CommonTasksRadioButton.Checked Then
            pblnDeniedDelegationSelected = True
        Else
            pblnDeniedDelegationSelected = False
        End If
        ' Specific-only follows the check box for General, Special and Extended-Rights. Advanced
        ' and Common Tasks always save True, even though Common Tasks clears and disables the box.
        poWizardInit.ShowSpecific = GetSpecificPermissions
        ' The domain comparison has to run before strDomainName is overwritten further down, or it
        ' would always compare the domain with itself. The comparison is case-sensitive, so a
        ' change only in letter case counts as a domain change.
        If Not (Domain Is Nothing) Then 'Compares the domain name to find whether the domain got changed
            If String.Compare(poWizardInit.strDomainName, Domain) = 0 Then
                poWizardInit.IsDomainChanged = False
            Else
                poWizardInit.IsDomainChanged = True
            End If
        End If
        ' True only when Common Tasks is the selected category.
        poWizardInit.IsDelegationTasksSelected = pblnDeniedDelegationSelected
        tempTreeView = getproperTreeView
        ' The tag is read before getTreeViewCheckedItems and written back after it, so the tree
        ' keeps its category label whatever that call does with Tag. If no category radio button
        ' is checked, getproperTreeView returns Nothing and this line throws; Save then logs the
        ' error.
        strTempTag = tempTreeView.Tag
        'Assign the Selected permissions to the global list
        pCategorizedPermissionList = Reporting.ReportFunctions.getTreeViewCheckedItems(tempTreeView, strTempTag)
        tempTreeView.Tag = strTempTag
        ' In Common Tasks mode the ACE group is hidden, so the Allow and Deny boxes are ignored
        ' and the list is always just "Allow".
        If Not pblnDeniedDelegationSelected Then
            pAceTypeList = Reporting.ReportFunctions.GetCheckedObjects(AllowCheckBox, DenyCheckBox, Nothing, Nothing, Nothing, Nothing)
        Else  'Assign the Selected acetype to the global list
            pAceTypeList = New System.Collections.Generic.List(Of String)(New String() {"Allow"})
        End If
        'Assign the Selected permission type to the global list
        poWizardInit.SelectedPermissionType = getSearchOf()
        ' The Short code from above is stored as this setting's PermissionAssignmentType.
        poWizardInit.PermissionAssignmentType = shortPermissionAssialmentType
        poWizardInit.SelectedPermissionsInfo = pCategorizedPermissionList
        poWizardInit.SelectedAceTypeInfo = pAceTypeList
        LoadSettings()
        poWizardInit.strDCName = vstrDCName
        ' The connection values are written back from the fields that LoadSettings or FillView
        ' filled.
        poWizardInit.strDomainName = Domain
        poWizardInit.strUserName = UserName
        poWizardInit.strPassWord = passWord
    End Sub
    ''' <summary>
    ''' To set the search of type selected 
    ''' </summary>
    ''' <returns>Permission type selected</returns>
    ''' <remarks></remarks>
    Private Function getSearchOf() As String
        ' The returned strings must match the cases in RenderEdittimeAceSettings and
        ' PermissionDescription, so a saved search can select its category again. With no category
        ' checked it returns Nothing.
        If SpecialRadioButton.Checked Then
            Return "Special Permissions"
        ElseIf ExtendedRadioButton.Checked Then
            Return "Extended-Rights"
        ElseIf AdvancedRadioButton.Checked Then
            Return "Special(Advanced) Permissions"
        ElseIf CommonTasksRadioButton.Checked Then
            Return "Common Tasks"
        ElseIf BasicRadioButton.Checked Then
            Return "General Permissions"
        Else
        End If
    End Function
    ''' <summary>
    ''' To Load the permissions from the mdb for the selected DC
    ''' </summary>
    ''' <param name="strDomainName">Domain name passed to the collection</param>
    ''' <param name="strUserName">User name passed to the collection</param>
    ''' <param name="strPassword">Password passed to the collection</param>
    ''' <param name="phWindow">Handle of the present form</param>
    ''' <param name="blnExact">Exact match state</param>
    ''' <param name="blnShowSpecific">Specific match state</param>
    ''' <param name="blnDelegationSelected">Delegation selection state</param>
    ''' <remarks></remarks>
    Private Sub LoadMdbDatatoTreeViw(ByRef strDomainName As String, ByRef strUserName As String, ByVal strPassword As String, ByRef phWindow As Integer, ByVal blnExact As Boolean, ByVal blnShowSpecific As Boolean, ByVal blnDelegationSelected As Boolean)
        ' Load all assigned permission values from mdbs
        Dim task As Object
        ' task is typed Object, so these members are bound at run time. A misspelled member fails
        ' only when this code runs.
        task = New EVRENOManager60.PermissionsLoad
        With task
            .ConnectAsUserName = UserName
            .ConnectAsPassword = passWord
            .DCName = vstrDCName
            .DomainName = Domain
            .ObjectsIncluded = Reporting.ReportConstants.gArrObjectsIncluded
            .AppPath = EVRENOManager60.Support.Common.CurrentPath("")
            .AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")
            .Collect(strDomainName, strUserName, strPassword, phWindow, blnExact, blnShowSpecific, blnDelegationSelected)
        End With
        task = Nothing
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Reset the current view according to the editmode
    ''' </summary>
    ''' <param name="IsEditMode">Current mode</param>
    ''' <remarks></remarks>
    Private Sub initView(ByVal IsEditMode As Boolean)
        ' Each category panel is moved onto PermissionsPanel's bounds. The designer gives them
        ' small sizes elsewhere.
        ResetControlLocation()
        ResetScreenControls(IsEditMode)
    End Sub
    ''' <summary>
    ''' To  Set the Domain DCname UserName and Passord from the general page 
    ''' </summary>
    ''' <param name="poSettingswizardinit">Powersearchobject</param>
    ''' <remarks></remarks>
    Private Sub FillSettings(ByVal poSettingswizardinit As EVRENOManager60.Support.PowerSearchSettings)
        ' An empty vstrDCName means the page has not loaded settings yet, so there is nothing to
        ' compare against. The DC name comparison ignores case.
        If Not String.IsNullOrEmpty(vstrDCName) Then
            If String.Compare(vstrDCName, poSettingswizardinit.strDCName, True) = 0 Then
                ' Passing False does nothing. The trees are kept because the DC has not changed.
                uncheckallnodes(False)
            Else
                uncheckallnodes(True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' To resize the pannel down size tree view
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetControlLocation()
        'Permission pannel based association for treeview with out checkboxes inside the  heading check box for specific permission selection 
        ' decorate size against pannel design 
        GeneralPanel.Location = PermissionsPanel.Location
        GeneralPanel.Size = PermissionsPanel.Size
        ExtendedPanel.Location = PermissionsPanel.Location
        ExtendedPanel.Size = PermissionsPanel.Size
        AdvancedPanel.Location = PermissionsPanel.Location
        AdvancedPanel.Size = PermissionsPanel.Size
        CommonTasksPanel.Location = PermissionsPanel.Location
        CommonTasksPanel.Size = PermissionsPanel.Size
        BasicPanel.Location = PermissionsPanel.Location
        BasicPanel.Size = PermissionsPanel.Size
    End Sub
    ''' <summary>
    ''' To set the properties of each control in this view
    ''' </summary>
    ''' <param name="IsEditMode">Edit mode or view mode</param>
    ''' <remarks></remarks>
    Private Sub ResetScreenControls(ByVal IsEditMode As Boolean)
        'Decorating based on the pannel to meet initialpermission model
        BasicPanel.BringToFront()
        ' All category panels share one position, so the visible one is decided only by z-order.
        GeneralPanel.SendToBack()
        ExtendedPanel.SendToBack()
        AdvancedPanel.SendToBack()
        CommonTasksPanel.SendToBack()
        ' The trees are cleared before SetCategorizedPermissions appends its fixed nodes. Without
        ' this, a repeated load would list each category twice. An empty Basic tree also makes the
        ' Basic handler reload it.
        treBasicPermissions.Nodes.Clear()
        treGeneralPermissions.Nodes.Clear()
        ExtendedTree.Nodes.Clear()
        AdvancedTree.Nodes.Clear()
        ExtendedTree.Nodes.Clear()
        SetCategorizedPermissions()
        SetCommonTasks()
        ' Settings must be loaded before Basic is selected, so its handler reads permissions for
        ' the settings' DC and database.
        LoadSettings()
        ' In edit mode no category is forced here. FillView selects the saved one instead.
        If Not IsEditMode Then
            BasicRadioButton.Checked = True
        End If
        TaskDetailsLink.Visible = False
    End Sub
    ''' <summary>
    ''' To set the action for dc, domain, username and password values for the selected dc
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadSettings()
        UserName = poWizardInit.strUserName 'Sets Username value 
        passWord = poWizardInit.strPassWord 'Sets password passed in the plugin
        'call from plugin dll and sets the dc from general page
        vstrDCName = poWizardInit.strDCName
        Domain = poWizardInit.strDomainName 'sets the  domain from the plugin
        ' Without a DC name the database name is not looked up, and vstrDbName keeps whatever it
        ' held before.
        If Not String.IsNullOrEmpty(vstrDCName) Then
            'sets the databasename for the selected dc based on the dc
            Reporting.ReportFunctions.GetReportDatabaseName(vstrDCName, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypePowerSearch, "schema", String.Empty, vstrDbName)
        End If
    End Sub
    Private Sub rbExtended_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExtendedRadioButton.CheckedChanged
        'This function activates all Extended permission selected while all textbox represents the initial constants
        Dim value As Boolean
        Dim strDbName As String
        Dim objValues(1) As String
        Dim strPermissionType As String
        Dim frmHandle As Integer
        ' The box is checked while Extended-Rights is active and then disabled. The saved exact
        ' match for this category is always True.
        ExactMatchCheckBox.Checked = ExtendedRadioButton.Checked
        If ExtendedRadioButton.Checked Then
            'Show the initial constant permission behaviour
            DescriptionTextBox.Text = CStr(Me.PermissionDescription("Extended-Rights"))
            ExactMatchCheckBox.Enabled = False 'disable the showexact check applicable for general search
            AceTypeGroupBox.Visible = True
            ShowSpecificCheckBox.Enabled = True
            ' The tree loads only the first time Extended-Rights is shown after a clear. On
            ' failure it stays empty, so the next selection tries again.
            If ExtendedTree.Nodes.Count = 0 Then
                'Get the permission hierarchy and permissions from the mdb and dispaly in the treeview for the selected permission type
                strPermissionType = "Extended-Rights"
                frmHandle = Me.Handle
                value = Reporting.ReportFunctions.LoadAppropriatePermissions(vstrDCName, Domain, UserName, passWord, strPermissionType, strDbName, EVRENOManager60.Support.Common.CurrentPath(vstrDbName), frmHandle, False, False, False)
                'Nodes load condition to load the nodes in the treeview present in the desplay
                If value = True Then
                    Reporting.ReportFunctions.TreeviewPermissionsLoad(ExtendedTree, EVRENOManager60.Support.Common.CurrentPath(vstrDbName))
                Else
                    MessageBox.Show("An error occured while loading Extended-Rights Permissions", "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    'Log the error if treenode dont load properly
                    Reporting.StartupHelpers.WriteToLog(moduleName, "rbExtended_CheckedChanged", "An error occured while loading Advanced Permissions", 0, "", "")
                End If

            End If
            'Bring the pannels to appear according
            ExtendedPanel.BringToFront()
            AdvancedPanel.SendToBack()
            GeneralPanel.SendToBack()
            CommonTasksPanel.SendToBack()
        End If

    End Sub

    Private Sub rbGeneral_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpecialRadioButton.CheckedChanged
        'This function activates all General permission selected while all textbox represents the initial constants
        ShowSpecificCheckBox.Enabled = True
        ExactMatchCheckBox.Enabled = True

        AceTypeGroupBox.Visible = True
        GeneralPanel.BringToFront()
        ExtendedPanel.SendToBack()
        'Show the initial constant permission behaviour
        DescriptionTextBox.Text = CStr(Me.PermissionDescription("Special Permissions"))
    End Sub
    ''' <summary>
    ''' To clear the loaded permission trees when the DC got changed and show the general permissions again
    ''' </summary>
    ''' <param name="blnCheck">Whether the DC got changed</param>
    ''' <remarks></remarks>
    Private Sub uncheckallnodes(ByRef blnCheck As Boolean)
        If blnCheck Then
            ' Only the trees loaded from the database are cleared. Special and Common Tasks come
            ' from fixed lists in this class, so they stay valid when the DC changes. An empty
            ' tree is what makes its radio handler load it again.
            AdvancedTree.Nodes.Clear()
            ExtendedTree.Nodes.Clear()
            treBasicPermissions.Nodes.Clear()
            'Refresh and show the current general permissions
            If AdvancedRadioButton.Checked Or ExtendedRadioButton.Checked Or BasicRadioButton.Checked Then
                LoadSettings()
                BasicRadioButton.Checked = True
                ' If Basic was already checked, setting Checked does not raise CheckedChanged, so
                ' the handler is called directly after LoadSettings has picked up the new DC and
                ' database name.
                rbBasic_CheckedChanged(Me, New System.EventArgs)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Set en tabname for general permission tab and add the subentitled nodes
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetCategorizedPermissions()
        AddCategories("Full Control", treGeneralPermissions, "Special Permissions")
        AddCategories("Read All Properties", treGeneralPermissions, "Special Permissions")
        AddCategories("Write all Properties", treGeneralPermissions, "Special Permissions")
        AddCategories("Read Permissions", treGeneralPermissions, "Special Permissions")
        AddCategories("Modify Permissions", treGeneralPermissions, "Special Permissions")
        AddCategories("Modify Owner", treGeneralPermissions, "Special Permissions")
        AddCategories("All Validated Writes", treGeneralPermissions, "Special Permissions")
        AddCategories("All Extended Rights", treGeneralPermissions, "Special Permissions")
        AddCategories("List Contents", treGeneralPermissions, "Special Permissions")
        AddCategories("Delete", treGeneralPermissions, "Special Permissions")
        AddCategories("Delete SubTree", treGeneralPermissions, "Special Permissions")
        AddCategories("Create All Child Objects", treGeneralPermissions, "Special Permissions")
        AddCategories("Delete All Child Objects", treGeneralPermissions, "Special Permissions")
    End Sub

    ''' <summary>
    ''' Loading the common tasks and the permissions assigned for them to
    ''' the treeview
    ''' </summary> 
    ''' <remarks>
    ''' </remarks>
    Private Sub SetCommonTasks()
        Dim dctCommonTasks As New Dictionary(Of String, List(Of String))
        Dim pobjTable As DataTable
        ' These node texts are the keys that getContainsPermission looks up for the task details
        ' dialog.
        AddCategories("Create, delete, and manage user accounts", CommonTasksTree, "Common Tasks", , dctCommonTasks)
        AddCategories("Reset user passwords and force password change at next logon", CommonTasksTree, "Common Tasks", , dctCommonTasks)
        AddCategories("Reset user passwords on user accounts (For Windows Server 2000 only)", CommonTasksTree, "Common Tasks", , dctCommonTasks)
        AddCategories("Create, delete and manage groups", CommonTasksTree, "Common Tasks", , dctCommonTasks)
        AddCategories("Read all user information", CommonTasksTree, "Common Tasks", , dctCommonTasks)
        AddCategories("Modify the membership of a group", CommonTasksTree, "Common Tasks", , dctCommonTasks)
        AddCategories("Join a computer to the domain", CommonTasksTree, "Common Tasks", , dctCommonTasks)
        AddCategories("Manage Group Policy links", CommonTasksTree, "Common Tasks", , dctCommonTasks)
        AddCategories("Generate Resultant Set of Policy (Planning)", CommonTasksTree, "Common Tasks", , dctCommonTasks)
        AddCategories("Generate Resultant Set of Policy (Logging)", CommonTasksTree, "Common Tasks", , dctCommonTasks)
        AddCategories("Create, delete, and manage inetOrgPerson accounts", CommonTasksTree, "Common Tasks", , dctCommonTasks)
        AddCategories("Reset inetOrgPerson passwords and force password change at next logon", CommonTasksTree, "Common Tasks", , dctCommonTasks)
        AddCategories("Read all inetOrgPerson information", CommonTasksTree, "Common Tasks", , dctCommonTasks)
        AddCategories("Create, delete, and manage WMI filters (For Windows Server 2008 and its successive versions only)", CommonTasksTree, "Common Tasks", , dctCommonTasks)
        Try
            If dctCommonTasks.Count > 0 Then
                pobjTable = EVRENOManager60.Support.mIDictionaryExtensions.ToDatatable(dctCommonTasks, "tblCommonDesc", New String() {"Task name", "Respective Permissions"})
            End If
        Catch ex As Exception
            If Not pobjTable Is Nothing Then
                pobjTable.Dispose()
            End If
        End Try
    End Sub
    Private Sub SetBasicPermissions()
        AddCategories("Full Control", treBasicPermissions, "General Permissions")
        AddCategories("Read", treBasicPermissions, "General Permissions")
        AddCategories("Write", treBasicPermissions, "General Permissions")
        AddCategories("Create All Child Objects", treBasicPermissions, "General Permissions")
        AddCategories("Delete All Child Objects", treBasicPermissions, "General Permissions")
    End Sub
    Private Sub rbAdvanced_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdvancedRadioButton.CheckedChanged
        'This function activates all  permission selected while all textbox represents the initial constants
        ExactMatchCheckBox.Checked = AdvancedRadioButton.Checked
        ' Both boxes are ticked and locked while Advanced is active, and both are cleared when
        ' another category is chosen.
        ShowSpecificCheckBox.Checked = AdvancedRadioButton.Checked
        If AdvancedRadioButton.Checked Then
            'Show the initial constant permission behaviour
            DescriptionTextBox.Text = CStr(Me.PermissionDescription("Special(Advanced) Permissions"))
            ExactMatchCheckBox.Enabled = False
            ShowSpecificCheckBox.Enabled = False
            If AdvancedTree.Nodes.Count = 0 Then
                'Get the permission hierarchy and permissions from the mdb and dispaly in the treeview for the selected permission type
                If Reporting.ReportFunctions.LoadAdvancedPermissions(vstrDCName, Domain, UserName, passWord, EVRENOManager60.Support.Common.CurrentPath(vstrDbName), CInt(Me.Handle), True) Then
                    ' If LoadAdvancedPermissions fails, nothing is shown or logged and the tree
                    ' stays empty until the next selection.
                    Dim selectedtreeview As TreeView
                    selectedtreeview = AdvancedTree
                    Reporting.ReportFunctions.TreeviewPermissionsLoad(selectedtreeview, EVRENOManager60.Support.Common.CurrentPath(vstrDbName))
                    AdvancedTree = selectedtreeview
                End If
            End If
            'Bring the pannels to appear according
            AdvancedPanel.BringToFront()
            ExtendedPanel.SendToBack()
            GeneralPanel.SendToBack()
            CommonTasksPanel.SendToBack()
            AceTypeGroupBox.Visible = True
            AceTypeGroupBox.Visible = True
        End If
    End Sub
    Private Sub rbCommontasks_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommonTasksRadioButton.CheckedChanged
        'This function activates all Common tasks permission selected while all textbox represents the initial constants
        If CommonTasksRadioButton.Checked Then
            'Show the initial constant permission behaviour
            DescriptionTextBox.Text = CStr(Me.PermissionDescription("Common Tasks"))
            ' Common Tasks allows exact match but not specific-only, so that box is cleared as
            ' well as disabled.
            ExactMatchCheckBox.Enabled = True
            ShowSpecificCheckBox.Enabled = False
            ShowSpecificCheckBox.Checked = False
            CommonTasksPanel.BringToFront()
            AdvancedPanel.SendToBack()
            ExtendedPanel.SendToBack()
            GeneralPanel.SendToBack()
            ' The ACE group is hidden because Onsaveview saves only "Allow" for this category.
            AceTypeGroupBox.Visible = False
        End If
        ' This runs outside the If, so the details link disappears as soon as Common Tasks is
        ' unchecked.
        TaskDetailsLink.Visible = CommonTasksRadioButton.Checked
    End Sub

    Private Sub treAdvanced_AfterCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles AdvancedTree.AfterCheck
        'Invokes automatic checking down and checking up of parent node function
        If e.Action <> TreeViewAction.Unknown Then
            ' An action of Unknown means the check was set in code, for example by
            ' cmnTreeViewCheck or by FillView. Skipping those calls stops the parent/child
            ' propagation from calling itself again.
            Dim objAdvancedTree As Object
            objAdvancedTree = AdvancedTree
            Reporting.ReportFunctions.cmnTreeViewCheck(objAdvancedTree, e)
            AdvancedTree = objAdvancedTree
        End If

    End Sub
    Private Function getExactForPermissions() As Boolean
        'Returns the permission match state
        If (SpecialRadioButton.Checked Or CommonTasksRadioButton.Checked) Then
            If ExactMatchCheckBox.Checked Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function
    Private Function GetSpecificPermissions() As Boolean
        'Returns the permission match specific or all state
        If (BasicRadioButton.Checked Or SpecialRadioButton.Checked Or ExtendedRadioButton.Checked) Then
            If ShowSpecificCheckBox.Checked Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function

    Public Sub FillView() Implements EVRENOManager60.Support.Common.IPowerSearchWizardEdit.FillView
        Dim AceTypeList As List(Of String) = Nothing
        Dim PermissionAssignmentType As EVRENOManager60.Support.Common.PermissionAssignmentEnum
        Dim PermissionType As String = String.Empty
        Dim bBasedomain As Boolean
        Dim displaytreeview As TreeView = Nothing
        Dim SelectedPermissionList As List(Of EVRENOManager60.Support.CategorizedPermissionClass) = Nothing
        Dim displaytreenodes As TreeNodeCollection = Nothing
        Try
            If poWizardInit.IsEditMode Then
                'Set the edit settings from the plugin
                vstrDCName = poWizardInit.strDCName
                Me.Domain = poWizardInit.strDomainName
                prevdomainName = Domain
                Me.UserName = poWizardInit.strUserName
                Me.passWord = poWizardInit.strPassWord
                SelectedPermissionList = poWizardInit.SelectedPermissionsInfo
                bBasedomain = poWizardInit.ShowSpecific
                ExactMatchCheckBox.Checked = poWizardInit.IsExactMatchForPermissions
                ShowSpecificCheckBox.Checked = poWizardInit.ShowSpecific
                ' If the saved ACE list is Nothing, ForEach throws. The Catch logs it, and nothing
                ' after that point is restored.
                AceTypeList = poWizardInit.SelectedAceTypeInfo
                ' The enum's name, not its number, is matched against the Existing, Inherited and
                ' Both names in RenderEdittimeAceSettings. A name with no match leaves the
                ' designer default, Both.
                PermissionAssignmentType = poWizardInit.PermissionAssignmentType
                PermissionType = poWizardInit.SelectedPermissionType
                'Checks the saved ACE types
                AceTypeList.ForEach(AddressOf RenderEdittimeAceSettings)
                'Selects the saved permission assignment type
                RenderEdittimeAceSettings(PermissionAssignmentType.ToString)
                'Sets the Database name to display the permissions for edit time
                Reporting.ReportFunctions.GetReportDatabaseName(vstrDCName, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypePowerSearch, "schema", String.Empty, vstrDbName)
                ' The category is selected last because its CheckedChanged handler loads the tree
                ' from vstrDbName, which must already point at the saved DC's database.
                RenderEdittimeAceSettings(PermissionType)
                displaytreeview = getproperTreeView()
                Cursor.Current = Cursors.WaitCursor
                'Check the saved selection  when the permission is showing it's initial condition
                If String.Compare(PermissionType, "Special(Advanced) Permissions", True) <> 0 Then
                    displaytreenodes = displaytreeview.Nodes
                    ' Every category except Advanced keeps its whole selection in the first list
                    ' entry. An empty saved list throws here and is only logged.
                    CheckPermissions(displaytreenodes, SelectedPermissionList(0))
                    displaytreenodes = Nothing
                Else
                    'if saved as advanced permission Checks the saved permission 
                    Dim prevTxt As String = String.Empty
                    ' The loop index is a Short, so more than 32767 top-level nodes would overflow
                    ' it.
                    For i As Short = 0 To displaytreeview.Nodes.Count - 1
                        Dim checkNode As Boolean = False
                        prevTxt = displaytreeview.Nodes.Item(i).Text
                        prevTxt = prevTxt.Trim
                        For Each objPermisions As EVRENOManager60.Support.CategorizedPermissionClass In SelectedPermissionList
                            ' Top-level node text is trimmed and matched to PermissionType with
                            ' case-sensitive comparison. Only the first matching entry is used.
                            If String.Compare(objPermisions.PermissionType, prevTxt) = 0 Then
                                displaytreenodes = displaytreeview.Nodes.Item(i).Nodes
                                CheckPermissions(displaytreenodes, objPermisions, checkNode)
                                displaytreenodes = Nothing
                                Exit For
                            End If
                        Next
                        ' A parent is checked only when every one of its child nodes matched.
                        ' Parents with no saved entry are unchecked.
                        displaytreeview.Nodes.Item(i).Checked = checkNode
                    Next
                End If
                Cursor.Current = Cursors.Default
            End If
        Catch ex As Exception
            Reporting.StartupHelpers.WriteToLog(moduleName, "Fillview", ex.Message, 0, "", "")
        Finally
            AceTypeList = Nothing
            SelectedPermissionList = Nothing
            displaytreenodes = Nothing
        End Try
    End Sub

    Private Sub RenderEdittimeAceSettings(ByVal newtext As String)
        Select Case newtext
            Case "Allow"
                AllowCheckBox.Checked = True
            Case "Deny"
                DenyCheckBox.Checked = True
            Case EVRENOManager60.Support.Common.PermissionAssignmentEnum.Explicit.ToString
                ExplicitRadioButton.Checked = True
            Case EVRENOManager60.Support.Common.PermissionAssignmentEnum.Inherited.ToString
                InheritedRadioButton.Checked = True
            Case EVRENOManager60.Support.Common.PermissionAssignmentEnum.Both.ToString
                BothRadioButton.Checked = True
            Case "Special Permissions"
                SpecialRadioButton.Checked = True
            Case "Special(Advanced) Permissions"
                AdvancedRadioButton.Checked = True
            Case "Extended-Rights"
                ExtendedRadioButton.Checked = True
            Case "Common Tasks"
                CommonTasksRadioButton.Checked = True
            Case "General Permissions"
                BasicRadioButton.Checked = True
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' Uncheck all the treeview nodes in the treeview specified
    ''' </summary>
    ''' <param name="objtreenodes">Treeview node collection</param>
    ''' <remarks></remarks>
    Private Sub UncheckPermissions(ByRef objtreenodes As Object)
        Dim intIterator As Short
        For intIterator = 0 To objtreenodes.Length - 1
            objtreenodes(intIterator).Checked = False
        Next
    End Sub
    ''' <summary>
    ''' Checks the permissions in the treeview specified
    ''' </summary>
    ''' <param name="objtreenodes">Treeview Node collection</param>
    ''' <param name="selectedpermission">permissions Selected</param>
    ''' <param name="blnCheckNode">Checkstate of the node to be set as</param>
    ''' <remarks></remarks>
    Private Sub CheckPermissions(ByRef objtreenodes As TreeNodeCollection, ByRef selectedpermission As EVRENOManager60.Support.CategorizedPermissionClass, Optional ByRef blnCheckNode As Boolean = False)
        Dim objTreeNode As System.Windows.Forms.TreeNode
        Dim objPermissonAssemblerInfo As EVRENOManager60.Support.PermissonAssemblerInfo = Nothing
        Dim intIterator As Integer = 0
        Dim intTotalNoNodes As Integer = objtreenodes.Count
        If intTotalNoNodes > 0 Then
            For Each objTreeNode In objtreenodes
                ' Matching stops at the first node that has children, so only the leading leaf
                ' nodes are tested. After an early stop the match count stays below the total and
                ' blnCheckNode is not set.
                If objTreeNode.Nodes.Count > 0 Then Exit For
                ' Each node's Tag must be a PermissonAssemblerInfo. Any other type makes the cast
                ' throw, and a Nothing tag fails on the GUID access.
                objPermissonAssemblerInfo = CType(objTreeNode.Tag, EVRENOManager60.Support.PermissonAssemblerInfo)
                If selectedpermission.colPermissionDetails.ContainsKey(objPermissonAssemblerInfo.GUID) Then
                    If selectedpermission.colPermissionDetails.Item(objPermissonAssemblerInfo.GUID).Permissions.Contains(objPermissonAssemblerInfo.Permission) Then
                        intIterator = intIterator + 1
                        objTreeNode.Checked = True
                    End If
                End If
            Next
            ' The flag is set only when every node at this level matched. For example, 4 of 4 sets
            ' it and 3 of 4 leaves it unchanged. An empty collection never touches it.
            If intIterator = intTotalNoNodes Then
                blnCheckNode = True
            End If
        End If
    End Sub
    Private Sub AddCategories(ByRef strCategory As String, ByRef objTree As TreeView, ByRef strPermissionType As String, Optional ByVal strAppliesTo As String = Nothing, Optional ByRef blnDelegation As Dictionary(Of String, List(Of String)) = Nothing)

        'Adding the nodes to the treeview and assigning the respective nodes of the permissions and their parents
        Dim objPermissonAssemblerInfo As EVRENOManager60.Support.PermissonAssemblerInfo = Nothing
        objPermissonAssemblerInfo = New EVRENOManager60.Support.PermissonAssemblerInfo
        objTree.Nodes.Add(strCategory)
        ' This is the index of the node just added, at the end of the collection.
        Dim sintindex As Short = objTree.Nodes.Count - 1
        'Assigning the data to nodes which is case sensitive if no changes reflexes
        objPermissonAssemblerInfo.GUID = strCategory
        ' GUID and Permission are both set to the category text, so CheckPermissions can find a
        ' saved entry keyed by that text whose permissions contain the same text.
        objPermissonAssemblerInfo.Permissionactivity = CStr(101)
        objPermissonAssemblerInfo.PermissionType = strPermissionType
        objPermissonAssemblerInfo.AppliesTo = String.Empty
        objPermissonAssemblerInfo.Permission = strCategory

        objTree.Nodes.Item(sintindex).Tag = objPermissonAssemblerInfo
        objPermissonAssemblerInfo = Nothing
    End Sub
    ''' <summary>
    ''' The case labels must match the task names added in SetCommonTasks exactly. An unmatched name
    ''' gives an empty list.
    ''' </summary>
    Private Function getContainsPermission(ByVal strCommontask As String) As List(Of String)
        Dim lstPermission As New List(Of String)
        Select Case strCommontask
            Case "Create, delete, and manage user accounts"
                lstPermission.AddRange(New String() {"Create user objects", "Delete user objects", "Full control (Apply To:user objects)"})
            Case "Create, delete and manage groups"
                lstPermission.AddRange(New String() {"Create group objects", "Delete group objects", "Full control (Apply To:group objects)"})
            Case "Create, delete, and manage inetOrgPerson accounts"
                lstPermission.AddRange(New String() {"Create inetOrgPerson objects", "Delete inetOrgPerson objects", "Full control (Apply To:inetOrgPerson objects)"})
            Case "Read all user information"
                lstPermission.Add("Read all properties (Apply To:user objects)")
            Case "Read all inetOrgPerson information"
                lstPermission.Add("Read all properties (Apply To:inetOrgPerson objects)")
            Case "Reset user passwords on user accounts (For Windows Server 2000 only)"
                lstPermission.Add("Reset password (Apply To:user objects)")
            Case "Reset inetOrgPerson passwords and force password change at next logon"
                lstPermission.AddRange(New String() {"Read pwdLastSet (Apply To:inetOrgPerson)", "Write pwdLastSet (Apply To:inetOrgPerson)", "Reset password (Apply To:inetOrgPerson)"})
            Case "Reset user passwords and force password change at next logon"
                lstPermission.AddRange(New String() {"Read pwdLastSet (Apply To:user)", "Write pwdLastSet (Apply To:user)", "Reset password (Apply To:user)"})
            Case "Manage Group Policy links"
                lstPermission.AddRange(New String() {"Read gPLink", "Write gPLink", "Read gPOptions", "Write gPOptions"})
            Case "Modify the membership of a group"
                lstPermission.AddRange(New String() {"Read member (Apply To:group)", "Write member (Apply To:group)"})
            Case "Join a computer to the domain"
                lstPermission.Add("Create computer objects")
            Case "Generate Resultant Set of Policy (Logging)"
                lstPermission.Add("Generate Resultant Set of Policy (Logging)")
            Case "Generate Resultant Set of Policy (Planning)"
                lstPermission.Add("Generate Resultant Set of Policy (Planning)")
            Case "Create, delete, and manage WMI filters (For Windows Server 2008 and its successive versions only)"
                lstPermission.AddRange(New String() {"Create msWMI-Som objects", "Delete msWMI-Som objects", "Full control (Apply To:msWMI-Som objects)"})
        End Select
        Return lstPermission
    End Function

    ''' <summary>
    ''' This returns Nothing for an unknown type, and CStr turns that into an empty description.
    ''' </summary>
    Private ReadOnly Property PermissionDescription(ByVal strPermissionType As String) As Object
        Get
            Select Case strPermissionType
                Case "Special Permissions"
                    Return "Search the Basic set of permissions that control a broad range of detailed permissions on objects."
                Case "Special(Advanced) Permissions"
                    Return "Search Detailed permissions that provide granular access/restrictions on objects."
                Case "Extended-Rights"
                    Return "Search Extended Rights."
                Case "Common Tasks"
                    Return "Search for permissions that get assigned automatically when delegating common tasks using the ‘Delegation of Control Wizard’. For example, you may search for permissions that are automatically set for the delegated task ‘Create, delete and manage user accounts’. "
                Case "General Permissions"
                    Return "Search for common permissions that is listed in the security tab when it gets opened."
            End Select
        End Get
    End Property

    Private Sub rbBasic_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BasicRadioButton.CheckedChanged
        'This function activates all Basic permission selected while all textbox represents the initial constants
        Dim strDbName As String = String.Empty
        Dim strPermissionType As String
        Dim frmHandle As Integer
        Dim value As Boolean
        ' This follows the radio state, so leaving Basic clears exact match. While Basic is
        ' selected the box is disabled, and the saved exact match is always True.
        ExactMatchCheckBox.Checked = BasicRadioButton.Checked

        If BasicRadioButton.Checked Then
            'Show the initial constant permission behaviour
            DescriptionTextBox.Text = CStr(Me.PermissionDescription("General Permissions"))
            ExactMatchCheckBox.Enabled = False
            ShowSpecificCheckBox.Enabled = True
            ' An empty tree means "not loaded yet". uncheckallnodes and ResetScreenControls clear
            ' the tree to force a reload from the current DC.
            If treBasicPermissions.Nodes.Count = 0 Then
                ' The five fixed nodes are added before the database load. So even if the load
                ' fails, Nodes.Count is above zero and the tree is not loaded again on later
                ' selections.
                SetBasicPermissions()
                'Get the permission hierarchy and permissions from the mdb and dispaly in the treeview for the selected permission type
                strPermissionType = "General Permissions"
                frmHandle = Me.Handle
                value = Reporting.ReportFunctions.LoadAppropriatePermissions(vstrDCName, Domain, UserName, passWord, strPermissionType, strDbName, EVRENOManager60.Support.Common.CurrentPath(vstrDbName), frmHandle, True, False, False)
                'Nodes load condition to load the nodes in the treeview present in the desplay
                If value = True Then
                    Reporting.ReportFunctions.TreeviewPermissionsLoad(treBasicPermissions, EVRENOManager60.Support.Common.CurrentPath(vstrDbName))
                End If
            End If
        End If

        ' This block sits outside the If, so it runs when Basic is unchecked as well as when it is
        ' checked.
        BasicPanel.BringToFront()
        ExtendedPanel.SendToBack()
        GeneralPanel.SendToBack()
        CommonTasksPanel.SendToBack()
        GeneralPanel.SendToBack()
        AceTypeGroupBox.Visible = True
    End Sub

    Private Sub lnkTaskDetails_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles TaskDetailsLink.LinkClicked
        Dim pobjFrmTaskdetails As New Reporting.ErrorMessageForm
        Dim mDictionary As Dictionary(Of String, List(Of String))
        Dim pobjTable As DataTable = Nothing
        Dim pNode As TreeNode
        Try
            If CommonTasksTree.Nodes.Count > 0 Then
                mDictionary = New Dictionary(Of String, List(Of String))
                For Each pNode In CommonTasksTree.Nodes
                    ' Add throws on a duplicate node text. The error is logged and the dialog is
                    ' not shown.
                    mDictionary.Add(pNode.Text, getContainsPermission(pNode.Text))
                Next
                If Not mDictionary Is Nothing Then
                    pobjTable = EVRENOManager60.Support.mIDictionaryExtensions.ToDatatable(mDictionary, "", New String() {"Task name", "Permissions"})
                End If
                With pobjFrmTaskdetails
                    .IsForDisplay = True
                    .DisplayText = "Common task's relevant permissions"
                    .DisplayTable = pobjTable
                    .ShowDialog()
                End With
            End If

        Catch ex As Exception
            Reporting.StartupHelpers.WriteToLog(moduleName, "lnkTaskDetails_LinkClicked", ex.Message, 0, "", "")
        Finally
            ' The Finally block disposes the dialog and table even when building them fails.
            If Not pobjFrmTaskdetails Is Nothing Then pobjFrmTaskdetails.Dispose()
            If Not pobjTable Is Nothing Then pobjTable.Dispose()
        End Try

    End Sub

End Class
End Namespace
