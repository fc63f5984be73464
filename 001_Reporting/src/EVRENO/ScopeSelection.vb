' Drives one wizard page where the user picks which Active Directory object types to search
' permissions for, and whether to search the entire domain or a list of chosen containers. OnLoad
' sets up the container list and a ContainerInfoCache, then either refills the page from saved
' settings (edit mode) or checks default object types. Activate runs on every visit: it clears the
' container list if the domain changed, copies the credentials and shapes the tabs for the
' selected permission type. Validate gates moving on, and Save writes the choices back into the
' shared PowerSearchSettings through StoreFinalSettings. Container rows in the list view and
' entries in the cache are added and removed together, keyed by the row's lowercased distinguished
' name.
Option Strict Off
Option Explicit On

Imports Pelvera.Windows.Application.UI
Imports EVRENOManager60.Support
Imports EVRENOManager60.Support.Common
Imports Reporting

Imports System.Collections.ObjectModel
Namespace EVRENO
''' <summary>
''' The two interfaces let the wizard host ask this page which navigation buttons to show, and let
''' edit mode refill the page through FillView.
''' </summary>
Public Class ScopeSelection
    Inherits FormView
    Implements IWizardViewTransition, IPowerSearchWizardEdit

    'Error variables
    Private strModuleName As String = "ScopeSelection"
    'Variables to hold the credentials
    Dim username As String
    ''' <summary>
    ''' Username and password are copied from the settings on each Activate, then passed to the
    ''' naming-context lookup and to the container picker.
    ''' </summary>
    Dim password As String
    Dim DCName As String
    ''' <summary>
    ''' Holds the domain seen at the previous activation. It is empty on the first activation, so
    ''' the container list is not cleared then.
    ''' </summary>
    Private mstrTempDomainName As String = String.Empty

    Private objSearchContainerList As Generic.List(Of String) = Nothing
    'Global variable that holds the current user profile object
    Private objUserProfile As Object
    ''' <summary>
    ''' True when the permission type is "Common Tasks" (set in SetUpTheWizard). Validate passes it
    ''' on so the object-type check is skipped.
    ''' </summary>
    Private bDelegation As Boolean
    Private strSelectedPermissionType As String
    Private blnscope As Boolean = False
    ''' <summary>
    ''' Result of the default check in OnLoad; SetUpTheWizard only re-applies the defaults when this
    ''' is False.
    ''' </summary>
    Private blnallobj As Boolean = False
    Private strViewName As String
    ''' <summary>
    ''' Keeps the Objects tab after it is removed for "Common Tasks", so it can be put back if the
    ''' user later picks another permission type.
    ''' </summary>
    Private tpscope As TabPage
    Private sObjectClassArray() As String = New String() {"OrganizationalUnit", "Domain", "Container"}
    ''' <summary>
    ''' Page description used for ordinary permission searches; strWizardDes below is used for
    ''' "Common Tasks".
    ''' </summary>
    Dim ScopeDescription As String = "Select the objects in Active Directory for which the permissions have to be searched. " & _
                        "Select the scope of object search, namely, entire domain or a set of containers. " & _
                        "When Entire Domain is selected, selected objects will be searched across the entire domain. " & _
                        "Otherwise, objects will be searched in the selected containers and or its sub-containers."
    Dim strWizardDes As String = "Select the scope of object search, namely, entire domain or a set of containers" & _
                        " When Entire Domain is selected, selected objects will be searched across the entire domain." & _
                        " Otherwise, objects will be searched in the selected containers and or its sub-containers."
    ''' <summary>
    ''' Settings object shared with the other wizard pages: read in OnLoad, Activate and FillView,
    ''' written in StoreFinalSettings.
    ''' </summary>
    Private _PowerSearchSettings As PowerSearchSettings

    ''' <summary>
    ''' The settings reference is stored after InitializeComponent; nothing reads it until OnLoad
    ''' and Activate.
    ''' </summary>
    Friend Sub New(ByVal objPowerSearchSettings As PowerSearchSettings, ByVal strViewName As String)
        MyBase.New(strViewName)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        _PowerSearchSettings = objPowerSearchSettings
    End Sub

#Region "Interface Implementation"

    ''' <summary>
    ''' Back is offered only when the navigator names a previous view. Finish is offered only on the
    ''' last page, and Next whenever a next view exists.
    ''' </summary>
    Public Overloads ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
        Get
            Return Not Navigator.PreviousViewName = String.Empty
        End Get
    End Property

    Public ReadOnly Property SupportsCancel() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsFinish() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
        Get
            Return Navigator.NextViewName = String.Empty
        End Get
    End Property

    Public ReadOnly Property SupportsNext() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
        Get
            Return Not Navigator.NextViewName = String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Going back skips Validate, so the user can leave this page with nothing selected.
    ''' </summary>
    Public ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' If storing the settings throws, the error is only logged; the Finally still calls the base
    ''' Save.
    ''' </summary>
    Public Overrides Sub Save()
        Try
            StoreFinalSettings()
        Catch ex As Exception
            WriteToLog(strModuleName, "SAVE", ex.Message)
        Finally
            MyBase.Save()
        End Try

    End Sub
#End Region


#Region " Activate "
    ''' --------------------------------------------------------------------
    ''' <summary>
    '''     Activates the view
    ''' </summary>
    ''' <remarks>
    '''     This routine shows only default view.
    ''' </remarks>
    ''' --------------------------------------------------------------------
    Public Overrides Sub Activate()
        ' A domain change between visits makes the existing containers meaningless, so both the
        ' cache entries and the rows are dropped.
        If Not String.IsNullOrEmpty(mstrTempDomainName) Then
            If (String.Compare(_PowerSearchSettings.strDomainName, mstrTempDomainName) <> 0) Then
                DeleteContainerInfoObjects()
            End If
        End If
        'Set the credentials
        username = _PowerSearchSettings.strUserName
        password = _PowerSearchSettings.strPassWord
        ' The domain is recorded after the comparison, so the next activation compares against
        ' this one.
        mstrTempDomainName = _PowerSearchSettings.strDomainName
        'Setting global variable now.After the Wizard ends moving Domain name to temp and changing the global variable for next session.
        DCName = _PowerSearchSettings.strDCName
        strSelectedPermissionType = _PowerSearchSettings.SelectedPermissionType

        ' Runs on every activation because the permission type can change on an earlier page
        ' between visits.
        SetUpTheWizard(strSelectedPermissionType)

        MyBase.Activate()
    End Sub
#End Region

#Region "Validate"
    Public Overrides Function Validate() As Boolean
        ' Uses the bDelegation flag that SetUpTheWizard set during the last Activate.
        Return ValidateScopeView(bDelegation)
    End Function
#End Region

#Region "OnLOAd"

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' Columns are built and the cache is created before FillView runs, because FillView adds
        ' rows and cache entries.
        SetUpListViewColumn(ContainerListView)
        objUserProfile = New ContainerInfoCache
        strViewName = ObjectsTab.Name

        If _PowerSearchSettings.IsEditMode Then
            FillView()
        Else
            ' Case-sensitive comparison. Default object types are checked only for new searches
            ' that are not "Common Tasks".
            If String.Compare(_PowerSearchSettings.SelectedPermissionType, "Common Tasks", False) <> 0 Then

                blnallobj = MakeDefaultCheckonCheckBoxes(New CheckBox() {UsersCheckBox, OrganizationalUnitsCheckBox, GroupsCheckBox, DomainControllersCheckBox, ContactsCheckBox, ComputersCheckBox})
            End If
        End If
        MyBase.OnLoad(e)

    End Sub
#End Region

#Region "Wizard Events"
    ''' <summary>
    ''' Choosing the entire domain disables the container controls but keeps the rows.
    ''' StoreFinalSettings ignores them in this mode.
    ''' </summary>
    Private Sub rbAllDomain_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EntireDomain.CheckedChanged
        If EntireDomain.Checked Then
            BrowseButton.Enabled = False
            ActionToolStrip.Enabled = False
            ContainerListView.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Re-enabling the controls turns the toolstrip on unconditionally. The selection handler below
    ''' then turns it off again if no row is selected.
    ''' </summary>
    Private Sub rbAllContainer_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectedContainersOnly.CheckedChanged
        If SelectedContainersOnly.Checked Then
            BrowseButton.Enabled = True
            ActionToolStrip.Enabled = True
            ContainerListView.Enabled = True

            lvwAllContainer_SelectedIndexChanged(sender, e)
        End If
    End Sub
#End Region

#Region " ValidateScopeView "
    ''' --------------------------------------------------------------------
    ''' <summary>
    '''     Validates whether the user has selected atleast one object to 
    '''     search , and atleast one container to search.
    ''' </summary>
    ''' <param name="blnDelegation">
    '''     Flag to indicate whether its delegating or finding permissions
    ''' </param>
    ''' <returns>
    '''     Returns a boolean value specifying whether the user has selected 
    '''     atleast one object to search.
    ''' </returns>
    ''' --------------------------------------------------------------------
    Public Function ValidateScopeView(ByRef blnDelegation As Boolean) As Boolean

        ' For delegation ("Common Tasks") the object-type check is skipped, but the container
        ' check below still applies.
        If blnDelegation = True Then

        Else
            ' The following call validates whether the user has selected atleast one object to search
            If ValidateSelectedObjectTypes(ComputersCheckBox, ContactsCheckBox, GroupsCheckBox, OrganizationalUnitsCheckBox, UsersCheckBox, DomainControllersCheckBox) = False Then
                ' The wording depends on the visible tab, so the message points the user to the
                ' other tab when needed.
                If tbctrlAll.SelectedTab Is ContainerTab Then
                    MessageBox.Show("Select atleast one object from 'Objects to search' tab to search.", "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("Select atleast one object to search.", "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Return False
            End If
        End If

        ' The following check validates whether the user has selected atleast one container to search
        If SelectedContainersOnly.Checked Then
            ' An empty container list is refused only in "Selected containers" mode. Entire domain
            ' passes without any rows.
            If ContainerListView.Items.Count = 0 Then
                If tbctrlAll.SelectedTab Is ContainerTab Then
                    MessageBox.Show("Add atleast one container by using '+' button.", "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("Add atleast one container by using '+' button from 'Containers to search' tab.", "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Return False
            End If
        End If
        Return True

    End Function

#End Region

    Private Sub lvwAllContainer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContainerListView.SelectedIndexChanged

        ' The edit/remove toolstrip needs both a selected row and an enabled list.
        If ContainerListView.SelectedItems.Count > 0 And ContainerListView.Enabled Then
            ActionToolStrip.Enabled = True
        Else
            ActionToolStrip.Enabled = False
        End If

    End Sub


    ''' --------------------------------------------------------------------
    ''' <summary>
    '''     Adds selected container to the user profile
    ''' </summary>
    ''' <param name="p_objContainerInfo"> 
    '''     Object of ContainerInfo
    ''' </param>
    ''' <remarks>Added:24/09/2005</remarks>
    ''' --------------------------------------------------------------------
    Private Sub AddContainerInfo(ByRef p_objContainerInfo As ContainerInfo)
        ' Adds one row, with columns for distinguished name, type and the include-sub-containers
        ' flag. On any error it logs, then jumps to Cleanup so the window lock is always released.
        Dim objListItem As ListViewItem
        On Error GoTo ErrorHandler
        'TO avoid the screen flickering in the list view.
        LockWindowUpdate(ContainerListView.Handle.ToInt32)
        ' The item key is the lowercased DN and the text keeps its original case.
        ' UpdateContainerSettings and the cache calls use this key, so DNs that differ only in
        ' case map to the same row.
        objListItem = ContainerListView.Items.Add(LCase(p_objContainerInfo.DistinguishedName), p_objContainerInfo.DistinguishedName, "")
        objListItem.SubItems.Add(p_objContainerInfo.DomainName)
        ' The third column holds the literal text "True" or "False".
        If p_objContainerInfo.IncludeSubContainers = True Then
            objListItem.SubItems.Add("True")
        Else
            objListItem.SubItems.Add("False")
        End If

Cleanup:
        'To avoid the screen flickering in the list view.
        LockWindowUpdate(0) ' To free the screen so that another application can access it.
        Exit Sub

ErrorHandler:
        WriteToLog(Err.Number, Err.Description, strModuleName, "AddContainerInfo")

        Resume Cleanup
    End Sub

    ''' <summary>
    ''' Removes every listed container from the cache by its row key, then empties the list. If the
    ''' cache does not exist, the rows are still cleared.
    ''' </summary>
    Private Sub DeleteContainerInfoObjects()
        Dim lstListItem As ListViewItem
        If objUserProfile IsNot Nothing Then
            For Each lstListItem In ContainerListView.Items
                objUserProfile.RemoveContainerInfo(lstListItem.Name)
            Next
        End If

        ContainerListView.Items.Clear()
    End Sub

    ''' <summary>
    ''' Opens the container picker and adds the chosen container to both the cache and the list. The
    ''' dummy Browse button also routes here.
    ''' </summary>
    Private Sub cmdAddContainer(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseButton.Click

        Dim strSelectedobjname As String
        Dim strObjectClass As String
        Dim strDomainDN As String
        Dim objContainerInfo As ContainerInfo = Nothing

        Dim objContainerPicker As Object
        Dim objContainerInfoRetrievedObject As Object = Nothing
        Dim objContainerInfoObject As Object
        Dim objresult As System.Windows.Forms.DialogResult

        Try


            ' Does nothing unless "Selected containers" is chosen, since the dummy button can fire
            ' while the container controls are disabled.
            If SelectedContainersOnly.Checked Then
                Cursor = Cursors.WaitCursor
                ' Both picker objects are created late-bound by ProgID, so their members are
                ' resolved only at run time under Option Strict Off.
                objContainerInfoRetrievedObject = CreateObject("VSSADOBJSEL.ContainerSelectionInfo")
                objContainerInfoObject = CreateObject("VSSADObjSel.ContainerPicker")
                ' strDomainDN variable holds the domain DN. it is being passed. 
                ReportFunctions.GetDefaultNamingContext(DCName, username, password, strDomainDN, objContainerPicker)
                objresult = objContainerInfoObject.ShowContainerPicker(strDomainDN, username, password, Me.Handle, mstrTempDomainName, "Select an OU or Container", objContainerInfoRetrievedObject)
                Cursor = Cursors.Default

                ' Any result other than OK leaves the list and cache unchanged.
                If objresult = DialogResult.OK Then
                    strSelectedobjname = objContainerInfoRetrievedObject.DistinguishedName
                    strObjectClass = objContainerInfoRetrievedObject.ObjectClass

                    ' The object class is passed through ConvertFirstLetterToCapital before it is
                    ' stored for the Type column.
                    ConvertFirstLetterToCapital(strObjectClass)
                    ' Use this condition If Checker by Containername First before adding it is present.  
                    If ReportFunctions.ListItemPresent(ContainerListView, strSelectedobjname) = False Then

                        objContainerInfo = New ContainerInfo
                        objContainerInfo.DistinguishedName = strSelectedobjname
                        ' The DomainName field carries the object class here; AddContainerInfo
                        ' shows it in the Type column.
                        objContainerInfo.DomainName = strObjectClass
                        ' New containers include their sub-containers by default; the edit dialog
                        ' can change this.
                        objContainerInfo.IncludeSubContainers = True
                        'Adds the container info
                        If objUserProfile.AddContainerInfo(objContainerInfo) Then
                            'Only if new containerinfo is Added add adds to list.
                            AddContainerInfo(objContainerInfo)
                        End If
                    Else
                        MessageBox.Show("The selected container is already in the list.", "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If

            End If

        Catch ex As Exception
            WriteToLog(strModuleName, "btnaddalll", ex.Message)
        Finally
            ' The wait cursor was set before the COM calls, so resetting it here keeps it from
            ' staying on after an exception.
            Cursor = Cursors.Default
            objContainerInfo = Nothing
            objContainerInfoRetrievedObject = Nothing

        End Try
    End Sub

    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tlstripbtnRemove.Click

        ' Removes the first selected row from the cache and the list, then selects a neighbour.
        ' Example with three rows: removing index 2 leaves two rows, 2 <= 1 fails, so index 1 is
        ' selected. Removing index 0 selects the new index 0, which is the next row moved up.
        If ContainerListView.SelectedItems.Count <> 0 Then
            'Removes the container info
            If Not objUserProfile Is Nothing Then objUserProfile.RemoveContainerInfo(ContainerListView.SelectedItems.Item(0).Name)
            Dim ISourceList As Short

            ISourceList = ContainerListView.SelectedItems.Item(0).Index
            ContainerListView.Items.RemoveAt(ISourceList)

            If ISourceList <= (ContainerListView.Items.Count - 1) Then

                'Focus set on the next item.
                ContainerListView.Items.Item(ISourceList).Selected = True
                ContainerListView.SelectedItems.Item(0).EnsureVisible()

            ElseIf ISourceList > 0 Then

                ContainerListView.Items.Item(ISourceList - 1).Selected = True
                ContainerListView.SelectedItems.Item(0).EnsureVisible()

            End If
        End If

        ' After the last row is removed, no row is selected, so the toolstrip is disabled.
        If ContainerListView.Items.Count = 0 Then ActionToolStrip.Enabled = False

    End Sub

    ''' <summary>
    ''' Builds a ContainerInfo for the selected row, asks the cache for the stored entry, shows the
    ''' options dialog on it, then writes the result back to the row.
    ''' </summary>
    Private Sub cmdEditContainerOptions(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tlstripbtnEdit.Click

        Dim includeSubContainers As Boolean = False

        Dim objContainerInfo As ContainerInfo = Nothing
        Dim strDistinguishedName As String
        Try
            If ContainerListView.Items.Count > 0 Then
                If ContainerListView.SelectedItems.Count > 0 Then

                    ' Seeds includeSubContainers from the row's third column before the cache
                    ' lookup.
                    If String.Compare(ContainerListView.SelectedItems.Item(0).SubItems(2).Name, "True") = 0 Then
                        includeSubContainers = True
                    Else
                        includeSubContainers = False
                    End If
                    strDistinguishedName = ContainerListView.SelectedItems.Item(0).Name

                    objContainerInfo = New ContainerInfo
                    objContainerInfo.DomainName = mstrTempDomainName
                    objContainerInfo.DistinguishedName = strDistinguishedName
                    objContainerInfo.IncludeSubContainers = includeSubContainers

                    If Not objUserProfile Is Nothing Then
                        ' The dialog opens only when the cache has an entry for the row key.
                        ' Otherwise nothing happens.
                        If objUserProfile.GetContainerInfoObject(strDistinguishedName, objContainerInfo) Then
                            ContainerOptionsForm.ContainerInfoObject = objContainerInfo
                            ContainerOptionsForm.ShowDialog()

                            ContainerOptionsForm = Nothing
                            UpdateContainerSettings(objContainerInfo)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strModuleName, "cmdEditContainerOptions_Click")

        Finally
            objContainerInfo = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Finds the row by the lowercased DN (the same key AddContainerInfo used) and rewrites its
    ''' third column as "True" or "False". If the row has too few columns, a new sub-item is
    ''' inserted instead. The window lock is released in Finally.
    ''' </summary>
    Private Sub UpdateContainerSettings(ByRef objContainerInfo As ContainerInfo)
        Dim objListItem As ListViewItem
        Try
            LockWindowUpdate(ContainerListView.Handle.ToInt32)
            objListItem = ContainerListView.Items.Item(LCase(objContainerInfo.DistinguishedName))
            If Not objListItem Is Nothing Then
                If objContainerInfo.IncludeSubContainers Then
                    If objListItem.SubItems.Count > 1 Then
                        objListItem.SubItems(2).Text = "True"
                    Else
                        objListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "True"))
                    End If
                Else
                    If objListItem.SubItems.Count > 1 Then
                        objListItem.SubItems(2).Text = "False"
                    Else
                        objListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "False"))
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, strModuleName, "UpdateContainerSettings")
        Finally
            LockWindowUpdate(0) ' To free the screen so that another application can access it.
        End Try
    End Sub


    ''' <summary>
    ''' Shapes the tabs for the permission type. "Common Tasks" hides the Objects tab; any other
    ''' type restores it in front of the Containers tab.
    ''' </summary>
    Private Sub SetUpTheWizard(ByRef strSelectedPermissionType As String)

        Dim tbpgpermissions As TabPage = Nothing
        ' Case-sensitive comparison, so only the exact text "Common Tasks" selects delegation
        ' mode.
        If String.Compare(strSelectedPermissionType, "Common Tasks") = 0 Then
            'If the selected permission is Common Tasks hides the objects tab
            bDelegation = True

            Me.Description = strWizardDes
            Me.tbctrlAll.Controls.Remove(ObjectsTab)
            tpscope = ObjectsTab


        Else
            bDelegation = False

            Me.Description = ScopeDescription
            ' A single tab means the Objects tab was removed on an earlier visit. The Containers
            ' tab is removed and both are re-added so Objects comes first again.
            If tbctrlAll.TabPages.Count = 1 Then

                tbctrlAll.Controls.Remove(ContainerTab)
                tbpgpermissions = ContainerTab

                tbctrlAll.Controls.Add(tpscope)
                tbctrlAll.Controls.Add(tbpgpermissions)

                ' Defaults are re-applied only if they were not set in OnLoad, for example when
                ' the page first loaded as "Common Tasks".
                If blnallobj = False Then
                    MakeDefaultCheckonCheckBoxes(New CheckBox() {UsersCheckBox, OrganizationalUnitsCheckBox, GroupsCheckBox, DomainControllersCheckBox, ContactsCheckBox, ComputersCheckBox})
                End If
                tbpgpermissions = Nothing
            End If
            tpscope = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Returns False only when all six boxes are Unchecked. An Indeterminate box counts as a
    ''' selection.
    ''' </summary>
    Private Function ValidateSelectedObjectTypes(ByRef p_chkboxAllComputers As Windows.Forms.CheckBox, _
                                               ByRef p_chkboxAllContacts As Windows.Forms.CheckBox, _
                                               ByRef p_chkboxAllGroups As Windows.Forms.CheckBox, _
                                               ByRef p_chkboxAllOUs As Windows.Forms.CheckBox, _
                                               ByRef p_chkboxAllUsers As Windows.Forms.CheckBox, _
                                               ByRef p_chkboxAllDCs As Windows.Forms.CheckBox) As Boolean
        If p_chkboxAllComputers.CheckState = CheckState.Unchecked And p_chkboxAllContacts.CheckState = CheckState.Unchecked And _
        p_chkboxAllGroups.CheckState = CheckState.Unchecked And p_chkboxAllOUs.CheckState = CheckState.Unchecked And _
        p_chkboxAllUsers.CheckState = CheckState.Unchecked And p_chkboxAllDCs.CheckState = CheckState.Unchecked Then

            Return False
        Else

            Return True

        End If

    End Function

#Region " FillView "
    ''' --------------------------------------------------------------------
    ''' <summary>
    '''     Fills the objects and the containers.
    ''' </summary>
    ''' <remarks>     
    ''' </remarks>
    ''' --------------------------------------------------------------------
    Public Sub FillView() Implements IPowerSearchWizardEdit.FillView
        ' Edit-mode refill: checks the stored object types and, for "Selected container" scope,
        ' rebuilds the cache and the list from the stored containers.
        Dim arrObjectsTofind As Generic.List(Of String) = Nothing
        Dim strSearchScope As String = String.Empty
        Dim objSelectedContainerInfo As Collection(Of ContainerInfo) = Nothing

        Dim intLoopIndex As Short

        With _PowerSearchSettings
            arrObjectsTofind = .SearchInfoItems.ObjTOSearch()
            'Objects to find settings
            If arrObjectsTofind.Count > 0 Then
                ' In "Common Tasks" mode the object checkboxes are left alone, since their tab is
                ' hidden.
                If String.Compare(_PowerSearchSettings.SelectedPermissionType, "Common Tasks", False) <> 0 Then
                    arrObjectsTofind.ForEach(AddressOf EnableSearchObject)
                End If
            End If

            'list view items added
            strSearchScope = .SearchInfoItems.SearchScope
            ' Must match exactly the "Selected container" text written by StoreFinalSettings
            ' (case-sensitive). Any other value leaves the entire-domain option as it is.
            If String.Compare(strSearchScope, "Selected container", False) = 0 Then
                SelectedContainersOnly.Checked = True
                objSelectedContainerInfo = .SearchInfoItems.SelectedContainerInfo
                If Not objSelectedContainerInfo Is Nothing Then
                    For intLoopIndex = 0 To objSelectedContainerInfo.Count - 1
                        ' A row is added only when the cache accepts the entry, which keeps the
                        ' list and cache in step.
                        If objUserProfile.AddContainerInfo(objSelectedContainerInfo.Item(intLoopIndex)) Then
                            AddContainerInfo(objSelectedContainerInfo.Item(intLoopIndex))

                        End If
                    Next
                End If
            End If

        End With
    End Sub


    ' Stores the objects to find, the scope and the selected containers in the search settings;
    ' FillView reads them back.
    Private Sub StoreFinalSettings()
        Dim objSelectedContainerInfo As New Collection(Of ContainerInfo)
        Dim objContainerInfo As ContainerInfo = Nothing

        With _PowerSearchSettings.SearchInfoItems
            ' The object list is cleared and rebuilt from the checkbox Tag strings. FillView maps
            ' them back through EnableSearchObject, so the tags must match its Case labels for a
            ' round trip.
            .ObjTOSearch.Clear()
            For Each chkObject As CheckBox In New CheckBox() {ComputersCheckBox, ContactsCheckBox, DomainControllersCheckBox, UsersCheckBox, OrganizationalUnitsCheckBox, GroupsCheckBox}
                If chkObject.Checked Then .ObjTOSearch.Add(CStr(chkObject.Tag))
            Next
            ' Containers are collected only in "Selected containers" mode. Entire domain stores an
            ' empty collection.
            If SelectedContainersOnly.Checked Then
                .SearchScope = "Selected container"
                For Each lstListItem As ListViewItem In ContainerListView.Items
                    ' Rows whose key the cache does not return are left out of the saved settings.
                    If objUserProfile.GetContainerInfoObject(lstListItem.Name, objContainerInfo) Then
                        objSelectedContainerInfo.Add(objContainerInfo)
                    End If
                Next
            Else
                .SearchScope = "Entire domain"
            End If
            .SelectedContainerInfo = objSelectedContainerInfo
        End With
    End Sub

    ''' <summary>
    ''' Maps a stored object-type string to its checkbox; unknown strings are ignored.
    ''' </summary>
    Private Sub EnableSearchObject(ByVal p_strObjectstr As String)
        Select Case p_strObjectstr
            Case "Computer"
                ComputersCheckBox.Checked = True
            Case "Contact"
                ContactsCheckBox.Checked = True
            Case "DomainController"
                DomainControllersCheckBox.Checked = True
            Case "User"
                UsersCheckBox.Checked = True
            Case "OrganizationalUnit"
                OrganizationalUnitsCheckBox.Checked = True
            Case "Group"
                GroupsCheckBox.Checked = True
        End Select
    End Sub
#End Region

#Region " SetUpListViewColumn "
    ''' --------------------------------------------------------------------
    ''' <summary>
    '''     Configures the listview column heading and additional properties.
    ''' </summary>
    ''' <param name="p_lvwListView">
    '''     ListView control to be setup
    ''' </param>
    ''' <remarks>
    ''' </remarks>
    ''' --------------------------------------------------------------------
    Private Sub SetUpListViewColumn(ByRef p_lvwListView As ListView)

        ' Existing rows and columns are cleared first. The three columns are added in the order
        ' that the sub-item indexes 0, 1 and 2 used elsewhere rely on.
        With p_lvwListView
            'remove all columns
            .Items.Clear()
            .Columns.Clear()

            .HeaderStyle = ColumnHeaderStyle.Clickable
            .LabelEdit = False

            .View = View.Details

            .FullRowSelect = True

            .HideSelection = False


            .Columns.Add("Distinguished name", 193)
            .Columns.Add("Type", 170)
            .Columns.Add("Include sub-containers", 185)
        End With

    End Sub
#End Region

    ''' <summary>
    ''' The dummy Browse, Remove and Edit buttons forward to the same handlers as the visible
    ''' controls.
    ''' </summary>
    Private Sub btnDummyBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseDummyButton.Click
        cmdAddContainer(sender, e)
    End Sub

    Private Sub btnDummyRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveDummyButton.Click
        cmdRemove_Click(sender, e)
    End Sub

    Private Sub btnDummyEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditDummyButton.Click
        cmdEditContainerOptions(sender, e)
    End Sub
End Class
End Namespace
