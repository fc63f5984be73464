' Provides the wizard page that chooses which directory accounts a report covers: all accounts,
' built-in security principals, or a hand-picked list. The page shares one PowerSearchSettings
' object with the wizard. In edit mode OnLoad calls FillView to load saved values from it, Save
' copies the controls back into it through Save_Clicked, and SetCriteria writes the last-logon
' threshold into it as soon as that threshold changes. Activate copies connection credentials from
' it before the browse dialogs use them. The list view holds the picked accounts, with the
' distinguished name as item key and the SID in Tag, which later becomes the saved dictionary key.
Imports EVRENOManager60.Support
Imports Pelvera.Windows.Application.UI
Imports EVRENOManager60.Support.Common
Imports System.ComponentModel
Imports Pelvera.DirectoryServices
Imports EVRENOManager60
Imports System.Collections.ObjectModel
Imports Reporting

Namespace EVRENO
Public Partial Class AccountsSelection
    Inherits FormView
    Implements IWizardViewTransition, EVRENOManager60.Support.Common.IPowerSearchWizardEdit

#Region "Variables"
    Private strFormName As String = "EVRENO.AccountsSelection"
    Private strAllDirectoryEntriesFilter As String = "(&(|(&(objectCategory=person)(objectClass=user))(objectCategory=group)(objectCategory=computer))"
    ''' <summary>
    ''' Settings object shared with the wizard; this page both reads it and writes it, so other
    ''' pages see its changes.
    ''' </summary>
    Private PSSettings As PowerSearchSettings
    ''' <summary>
    ''' Credentials and domain controller copied from PSSettings in Activate; BrowseAccounts_Click
    ''' uses them to connect.
    ''' </summary>
    Private strUserName As String
    Private strPassword As String
    Private strDCName As String
    Private strDomainName As String
    ''' <summary>
    ''' Selection mode loaded from PSSettings in FillView; it decides which radio button is
    ''' restored.
    ''' </summary>
    Private SelectionTypeData As AccountsSelectionEnum
    ''' <summary>
    ''' Selected accounts keyed by the list item Tag; Save_Clicked rebuilds this from the list view
    ''' before handing it to PSSettings.
    ''' </summary>
    Private ObjAccountsInfo As Dictionary(Of String, ContainerInfo)
    ''' <summary>
    ''' Created only in OnLoad when the last-logon link is enabled, so it can be Nothing when
    ''' OnLeave runs.
    ''' </summary>
    Private m_LastlogonToolTip As ToolTip
    Private m_LastlogonToolTipText As String = "Last logon threshold value can be customized here"
#End Region

#Region "New"
    Friend Sub New(ByVal objPSSettings As PowerSearchSettings, ByVal strViewTitle As String)
        MyBase.New(strViewTitle)
        PSSettings = objPSSettings
        InitializeComponent()
    End Sub
#End Region

#Region "IWizardViewTransition"
    Public ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
        Get
            ' Back is offered only when the navigator names a previous view, so the first page of
            ' the wizard has none.
            Return Not (Me.Navigator.PreviousViewName = String.Empty)
        End Get
    End Property

    Public ReadOnly Property SupportsCancel() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsFinish() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
        Get
            ' Finish and Next are exact opposites: Finish appears only when no next view is named.
            Return (Me.Navigator.NextViewName = String.Empty)
        End Get
    End Property

    Public ReadOnly Property SupportsNext() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
        Get
            Return Not (Me.Navigator.NextViewName = String.Empty)
        End Get
    End Property

    Public ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
        Get
            Return False
        End Get
    End Property
#End Region

#Region "Public Methods"
    Public Overrides Sub Activate()
        ' Copied on every activation, not once in the constructor, so credential changes made on
        ' earlier pages are picked up before browsing.
        strUserName = PSSettings.strUserName
        strPassword = PSSettings.strPassWord
        strDCName = PSSettings.strDCName
        strDomainName = PSSettings.strDomainName
        MyBase.Activate()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' Clearing and rebuilding the columns must come before FillView, or restored rows would be
        ' wiped.
        InitializeLVW(lvwAccountsSelection)
        If PSSettings.IsEditMode Then
            FillView()
        End If
        ' Checked after FillView because restoring built-in security principals disables the link
        ' through the radio handler, so no balloon is shown in that mode.
        If LastLogonLink.Enabled Then
            m_LastlogonToolTip = New ToolTip()
            ReportFunctions.ShowBaloonTooltip(m_LastlogonToolTip, m_LastlogonToolTipText, LastLogonLink, "EVRENO", ToolTipIcon.Info, 2500)
        End If
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        Try
            ' The tooltip exists only if OnLoad created it; the Nothing check covers pages loaded
            ' while the link was disabled.
            If Not (m_LastlogonToolTip Is Nothing) Then
                If (m_LastlogonToolTip.Active) Then
                    m_LastlogonToolTip.RemoveAll()
                End If
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, ex.Message, strFormName, "Onleave", "")
        End Try
        MyBase.OnLeave(e)
    End Sub
    Public Overrides Sub Save()
        ' The controls are copied into PSSettings before the base Save runs, so the base class
        ' sees the current selection.
        Save_Clicked()
        MyBase.Save()
    End Sub

    Private Sub ToolTip1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ToolTip1.RemoveAll()
    End Sub
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Adds picked accounts to the list, skipping any whose distinguished name is already listed.
    ''' Each row stores name, DN and type, keeps the SID in Tag and uses the DN as item key. Redraw
    ''' is locked while rows are added, and the first row is selected so the Remove button has a
    ''' target.
    ''' </summary>
    Private Sub AddAccountstoListView(ByRef ObjAccountsInfo As Collection(Of Pelvera.DirectoryServices.RecipientSelectionInfo))
        Dim lvitem As ListViewItem = Nothing
        ReportConstants.LockWindowUpdate(lvwAccountsSelection.Handle.ToInt32)

        If ObjAccountsInfo.Count > 0 Then

            For Each ObjAccount As Pelvera.DirectoryServices.RecipientSelectionInfo In ObjAccountsInfo
                ' Duplicates are judged by DN, so picking the same account twice in two browse
                ' sessions leaves one row.
                If Not ReportFunctions.ListItemPresent(lvwAccountsSelection, ObjAccount.ObjectDN) Then
                    lvitem = lvwAccountsSelection.Items.Add(ObjAccount.ObjectDN, ObjAccount.Name, "")
                    lvitem.SubItems.Add(ObjAccount.ObjectDN)
                    lvitem.SubItems.Add(ObjAccount.ObjectType)
                    ' The SID stored here becomes the dictionary key when ReadAccountsInfo builds
                    ' the saved selection.
                    lvitem.Tag = ObjAccount.ObjectSid
                End If
            Next

            If (lvwAccountsSelection.Items.Count > 0) Then
                lvwAccountsSelection.Items(0).Selected = True
            End If
        End If
        ' Passing 0 releases the redraw lock taken above; an empty input still takes and releases
        ' the lock.
        ReportConstants.LockWindowUpdate(0)
    End Sub
    Private Sub Save_Clicked()
        ' Rebuilt from the list view each save, so rows removed since the last save are dropped
        ' from the settings.
        ObjAccountsInfo = ReadAccountsInfo()
        If (SidCheckBox.Checked = True) Then
            PSSettings.IncludeSID = True
        Else
            PSSettings.IncludeSID = False
        End If
        PSSettings.AccountSelectionType = ReadAccountSelectionType()
        PSSettings.AccountsInfo = ObjAccountsInfo
        PSSettings.IncludeGroupMemberShip = GroupMembershipCheckBox.Checked
        ' The exclude option is written only outside built-in security principal mode; in that
        ' mode the stored value is left as it was.
        If (BspRadio.Checked = False) Then
            PSSettings.ExcludeBuiltinSecurityPrincipals = ExcludeBspCheckBox.Checked
        End If
        ' The status bits are summed as an Integer and cast to the AccountsStatus enum; a value of
        ' 0 means no status filter.
        PSSettings.AccountsStatusFilters = CType(ReadAccountStatusFilters(), EVRENOManager60.Support.Common.AccountsStatus)
    End Sub


    ''' <summary>
    ''' Maps the checked radio button to the selection enum. If none is checked, the variable keeps
    ''' the enum's zero default.
    ''' </summary>
    Private Function ReadAccountSelectionType() As AccountsSelectionEnum
        Dim strSelAccountsType As AccountsSelectionEnum
        If AllAccountsRadio.Checked = True Then
            strSelAccountsType = AccountsSelectionEnum.AllAccounts
        ElseIf BspRadio.Checked = True Then
            strSelAccountsType = AccountsSelectionEnum.BuiltinSecurityPrincipals
        ElseIf SpecificAccountsRadio.Checked = True Then
            strSelAccountsType = AccountsSelectionEnum.SpecificAccounts
        End If
        Return strSelAccountsType
    End Function

    ''' <summary>
    ''' Returns 0 when no status box is checked, because ReadAccountStatusList returns Nothing for
    ''' an empty list rather than an empty one.
    ''' </summary>
    Private Function ReadAccountStatusFilters() As Integer
        Dim AccountStatusList As List(Of CheckBox)
        AccountStatusList = ReadAccountStatusList()
        If (AccountStatusList IsNot Nothing) Then
            Return GetAccountStatusValue(AccountStatusList)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Sums a fixed weight per checked box: Disabled 1, Inactive 2, Expired 4, Unknown 8. For
    ''' example, Disabled plus Unknown gives 1 + 8 = 9. FillAccountsstatusOptionsview tests these
    ''' bits against the AccountsStatus members, so the weights must match those members for a saved
    ''' value to restore the same boxes.
    ''' </summary>
    Private Function GetAccountStatusValue(ByVal AccountStatusList As List(Of CheckBox)) As Integer
        Dim AccountStatusIndex As Integer = 0
        For Each chkAccountStatus As CheckBox In AccountStatusList
            ' Boxes are matched by control name; a checked box in FilterGroup with any other name
            ' adds nothing.
            Select Case chkAccountStatus.Name
                Case DisabledCheckBox.Name
                    AccountStatusIndex = AccountStatusIndex + 1
                Case ExpiredCheckBox.Name
                    AccountStatusIndex = AccountStatusIndex + 4
                Case InactiveCheckBox.Name
                    AccountStatusIndex = AccountStatusIndex + 2
                Case UnknownCheckBox.Name
                    AccountStatusIndex = AccountStatusIndex + 8
            End Select
        Next
        Return AccountStatusIndex
    End Function
    Private Function ReadAccountStatusList() As List(Of CheckBox)
        Dim AccountStatusList As New List(Of CheckBox)
        Dim chkAccountStatus As CheckBox
        ' Only direct children of FilterGroup are scanned, so check boxes nested in inner
        ' containers are not seen.
        For Each ctrl As Control In FilterGroup.Controls
            chkAccountStatus = TryCast(ctrl, CheckBox)
            If (chkAccountStatus IsNot Nothing) Then
                If (chkAccountStatus.Checked) Then
                    AccountStatusList.Add(chkAccountStatus)
                End If
            End If
        Next
        If (AccountStatusList.Count > 0) Then
            Return AccountStatusList
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Turns each list row into a ContainerInfo keyed by the row's Tag (the SID). The name comes
    ''' from the row text, the DN from column two and the domain field from column three. It returns
    ''' Nothing when the list is empty or when an exception is logged.
    ''' </summary>
    Private Function ReadAccountsInfo() As Dictionary(Of String, ContainerInfo)
        Dim strAccountsInfo As Dictionary(Of String, ContainerInfo) = Nothing
        Dim objContainerInfo As ContainerInfo = Nothing
        Try
            ' A nonzero count converts to True, so the dictionary is created only when rows exist.
            If lvwAccountsSelection.Items.Count Then
                strAccountsInfo = New Dictionary(Of String, ContainerInfo)
                For Each lvitem As ListViewItem In lvwAccountsSelection.Items
                    objContainerInfo = New ContainerInfo
                    objContainerInfo.ObjectName = lvitem.Text
                    objContainerInfo.DistinguishedName = lvitem.SubItems(1).Text
                    objContainerInfo.DomainName = lvitem.SubItems(2).Text
                    ' A repeated key keeps the later row, so one shared key does not lose the
                    ' whole selection.
                    strAccountsInfo(CStr(lvitem.Tag)) = objContainerInfo
                    objContainerInfo = Nothing
                Next
                ' Every row adds or replaces one key, so this test fails only if the loop ran on
                ' no rows.
                If strAccountsInfo.Count <= 0 Then
                    strAccountsInfo = Nothing
                End If
            End If
            ReadAccountsInfo = strAccountsInfo
            strAccountsInfo = Nothing
            objContainerInfo = Nothing
        Catch ex As Exception
            StartupHelpers.WriteToLog(strFormName, "AccountsInfo", ex.Message, 0, "", "")
            ReadAccountsInfo = Nothing
        Finally
            strAccountsInfo = Nothing
            objContainerInfo = Nothing
        End Try
    End Function
    ''' <summary>
    ''' A specific-accounts selection needs at least one row before the wizard can move on; the
    ''' other modes need no list.
    ''' </summary>
    Public Overrides Function Validate() As Boolean
        If SpecificAccountsRadio.Checked Then
            If lvwAccountsSelection.Items.Count < 1 Then
                MessageBox.Show("Add atleast one account by using '+' button.", "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If
        End If
        Return MyBase.Validate()
    End Function
    ''' <summary>
    ''' Enables Remove whenever the list has rows, whether or not one is selected; the selection
    ''' handler applies the stricter rule.
    ''' </summary>
    Private Sub ToggleAccountsRemoveButtons()

        If lvwAccountsSelection.Items.Count > 0 Then
            RemoveAccounts.Enabled = True
        Else
            RemoveAccounts.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Restores the page from PSSettings in edit mode. Checking a radio here fires
    ''' RadioButttons_CheckChanged, so the dependent controls are enabled or disabled as they would
    ''' be for a user click.
    ''' </summary>
    Public Sub FillView() Implements EVRENOManager60.Support.Common.IPowerSearchWizardEdit.FillView
        Dim objAccountList As Dictionary(Of String, ContainerInfo)
        Dim AccountsList As ListViewItem
        objAccountList = Nothing
        AccountsList = Nothing

        SelectionTypeData = PSSettings.AccountSelectionType
        objAccountList = PSSettings.AccountsInfo
        SidCheckBox.Checked = PSSettings.IncludeSID
        GroupMembershipCheckBox.Checked = PSSettings.IncludeGroupMemberShip
        ExcludeBspCheckBox.Checked = PSSettings.ExcludeBuiltinSecurityPrincipals

        If SelectionTypeData = EVRENOManager60.Support.Common.AccountsSelectionEnum.SpecificAccounts Then

            SpecificAccountsRadio.Checked = True
            If Not objAccountList Is Nothing Then
                If objAccountList.Count > 0 Then

                    For Each strAccount As KeyValuePair(Of String, ContainerInfo) In objAccountList
                        ' Rows restored here reuse the DN as item key and the saved key as Tag,
                        ' matching what AddAccountstoListView creates, so a later save produces
                        ' the same dictionary.
                        AccountsList = lvwAccountsSelection.Items.Add(strAccount.Value.DistinguishedName, strAccount.Value.ObjectName, "")
                        AccountsList.SubItems.Add(strAccount.Value.DistinguishedName)
                        AccountsList.SubItems.Add(strAccount.Value.DomainName)
                        AccountsList.Tag = strAccount.Key
                    Next

                End If
            End If
        ElseIf SelectionTypeData = EVRENOManager60.Support.Common.AccountsSelectionEnum.AllAccounts Then
            AllAccountsRadio.Checked = True
        ElseIf SelectionTypeData = EVRENOManager60.Support.Common.AccountsSelectionEnum.BuiltinSecurityPrincipals Then
            BspRadio.Checked = True
        End If
        ' The enum is cast back to Integer so each status bit can be tested against the box it
        ' controls.
        FillAccountsstatusOptionsview(CInt(PSSettings.AccountsStatusFilters))
        ' Built-in security principal mode always shows the default 30 days. Other modes restore
        ' the saved threshold only when it is nonzero; otherwise they keep what InitializeLVW set.
        If Not SelectionTypeData = EVRENOManager60.Support.Common.AccountsSelectionEnum.BuiltinSecurityPrincipals Then

            If Not PSSettings.InactiveDuration = 0 Then
                SetCriteria(PSSettings.InactiveDuration, PSSettings.InactiveDenomination)
            End If
        Else
            SetCriteria(30, EVRENOManager60.Support.Common.DurationEnum.Days)
        End If

    End Sub

    ''' <summary>
    ''' Only sets boxes to checked and never clears them; it relies on the boxes starting unchecked.
    ''' A value of 0 leaves every box alone.
    ''' </summary>
    Private Sub FillAccountsstatusOptionsview(ByVal AccountsStatus As Integer)
        If (AccountsStatus) = 0 Then
            Return
        Else
            If (AccountsStatus And EVRENOManager60.Support.Common.AccountsStatus.Disabled) = EVRENOManager60.Support.Common.AccountsStatus.Disabled Then
                DisabledCheckBox.Checked = True
            End If
            If (AccountsStatus And EVRENOManager60.Support.Common.AccountsStatus.Expired) = EVRENOManager60.Support.Common.AccountsStatus.Expired Then
                ExpiredCheckBox.Checked = True
            End If
            If (AccountsStatus And EVRENOManager60.Support.Common.AccountsStatus.Inactive) = EVRENOManager60.Support.Common.AccountsStatus.Inactive Then
                InactiveCheckBox.Checked = True
            End If
            If (AccountsStatus And EVRENOManager60.Support.Common.AccountsStatus.Unknown) = EVRENOManager60.Support.Common.AccountsStatus.Unknown Then
                UnknownCheckBox.Checked = True
            End If
        End If
    End Sub

    Private Sub SelectedAccounts_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwAccountsSelection.SelectedIndexChanged
        ' Remove is usable only while a row is selected.
        If lvwAccountsSelection.SelectedItems.Count > 0 Then
            RemoveAccounts.Enabled = True
        Else
            RemoveAccounts.Enabled = False
        End If
    End Sub

    Private Sub InitializeLVW(ByRef LV As ListView)
        With LV

            .Items.Clear()
            .Columns.Clear()
            .HeaderStyle = ColumnHeaderStyle.Clickable
            .LabelEdit = False
            .View = View.Details
            .FullRowSelect = True
            .HideSelection = False

            .Columns.Add("Account name", 140)
            .Columns.Add("Distinguished name", 300)
            .Columns.Add("Account type", 110)

        End With

        ' New reports get a 30-day default here; edit mode leaves the threshold for FillView to
        ' restore.
        If Not PSSettings.IsEditMode Then
            SetCriteria(30, EVRENOManager60.Support.Common.DurationEnum.Days)
        End If

    End Sub

    ''' <summary>
    ''' The dummy buttons forward to the real handlers only while the real buttons are enabled, so
    ''' they cannot act while the accounts panel is disabled.
    ''' </summary>
    Private Sub CmdBrowseAccForAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseDummyButton.Click
        If BrowseAccounts.Enabled Then
            BrowseAccounts_Click(sender, e)
        End If
    End Sub

    Private Sub CmdRemoveFromAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveDummyButton.Click
        If RemoveAccounts.Enabled Then
            RemoveAccounts_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Opens a connection dialog seeded with the page's credentials, using the current user when no
    ''' user name is set. Only if that dialog leaves the context connected does it read back the
    ''' possibly changed credentials and filter and open the account picker. Accepted picks are
    ''' added to the list.
    ''' </summary>
    Private Sub BrowseAccounts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseAccounts.Click

        Dim boolDialogStatus As Boolean
        Dim ObjAccountsInfo As Collection(Of Pelvera.DirectoryServices.RecipientSelectionInfo)
        Dim frmBrowse As frmSelectObjects = Nothing
        Dim ADObj As Pelvera.DirectoryServices.ActiveDirectory
        Dim UserContextObj As UserContext
        Dim AdditionalAdsPath As String
        Dim AdditionalAdsPathFilter As String
        ' The local strDCName hides the field of the same name, so the field is reached through Me
        ' below.
        Dim strUsrName, strPassW, strDCName, strDName, strfilter As String
        Dim strDescriptionText As String = "Select the desired accounts for which report has to be generated. To select multiple accounts, press CTRL key and select the accounts or block and select the accounts."

        Try
            UserContextObj = New UserContext
            frmBrowse = New frmSelectObjects

            UserContextObj.UserName = strUserName
            UserContextObj.Password = strPassword
            UserContextObj.DomainName = strDomainName
            UserContextObj.DCName = Me.strDCName
            If String.IsNullOrEmpty(strUserName) Then
                UserContextObj.ConnectionOption = Reporting.ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser
            Else
                UserContextObj.ConnectionOption = Reporting.ConnectionManager.ConnectionOption.ConMGRConnectionOptionSpecifiedUser
            End If
            frmBrowse.UserInfo = UserContextObj
            frmBrowse.ShowDialog()

            ' Additional ADs path and filter chosen in the connection dialog are passed unchanged
            ' to the picker.
            AdditionalAdsPath = frmBrowse._AdditionalAdsPath
            AdditionalAdsPathFilter = frmBrowse._AdditionalAdsPathFilter

            ' Cancelling or failing the connection skips the picker entirely; the list and buttons
            ' are left unchanged.
            If UserContextObj.ConnectStatus = Reporting.ConnectionManager.ConnectionStatus.ConMGRConnectionStatusConnected Then
                With UserContextObj
                    strUsrName = .UserName
                    strPassW = .Password
                    strDCName = .DCName
                    strDName = .DomainName
                    strfilter = .CustomFilter
                End With
                UserContextObj = Nothing

                ADObj = New Pelvera.DirectoryServices.ActiveDirectory("ARK for Active Directory", "EVRENO", CurrentPath("EVRENOErrorLog.Log"))
                ObjAccountsInfo = New Collection(Of Pelvera.DirectoryServices.RecipientSelectionInfo)


                boolDialogStatus = ADObj.ShowBrowseForReceipientsDialog(strDCName, _
                                                                        "", _
                                                                        strfilter, _
                                                                        strUsrName, _
                                                                        strPassW, _
                                                                        Me.Handle.ToInt64, _
                                                                        "AD", _
                                                                        "Account Picker", _
                                                                        strDescriptionText, _
                                                                        ObjAccountsInfo, _
                                                                        AdditionalAdsPath, _
                                                                        AdditionalAdsPathFilter)
                ' Lets pending window messages run after the picker closes, before the wait cursor
                ' is shown and rows are added.
                System.Windows.Forms.Application.DoEvents()
                If boolDialogStatus Then
                    Cursor.Current = Cursors.WaitCursor
                    AddAccountstoListView(ObjAccountsInfo)
                    Cursor.Current = Cursors.Default
                End If
                ObjAccountsInfo = Nothing

                ' Refreshed after every connected browse, even a cancelled pick, so Remove
                ' reflects whether rows exist.
                ToggleAccountsRemoveButtons()
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog(strFormName, "BrowseAccounts_Click", ex.Message, 0, "", "")
        Finally
            If Not frmBrowse Is Nothing Then
                frmBrowse.Dispose()
                frmBrowse = Nothing
            End If
            UserContextObj = Nothing
            ObjAccountsInfo = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Removes only the first selected row, then selects the row that took its place or, if the
    ''' last row was removed, the new last row. With 5 rows, removing index 4 leaves 4 rows, 4 &lt;=
    ''' 3 fails, and index 3 is selected. Removing index 1 selects the new index 1.
    ''' </summary>
    Private Sub RemoveAccounts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveAccounts.Click
        Dim objItemIndex As Short

        If lvwAccountsSelection.SelectedItems.Count Then

            objItemIndex = CShort(lvwAccountsSelection.SelectedItems(0).Index)

            lvwAccountsSelection.Items.RemoveAt(objItemIndex)

            If objItemIndex <= lvwAccountsSelection.Items.Count - 1 Then
                lvwAccountsSelection.Items(objItemIndex).Selected = True
                lvwAccountsSelection.SelectedItems(0).EnsureVisible()
            Else
                ' Removing the only row leaves index 0 with no rows, so nothing is selected.
                If objItemIndex > 0 Then
                    lvwAccountsSelection.Items(objItemIndex - 1).Selected = True
                    lvwAccountsSelection.SelectedItems(0).EnsureVisible()
                End If
            End If

        End If

        ToggleAccountsRemoveButtons()

    End Sub


    ''' <summary>
    ''' The Remove button is set here together with the panel, but callers may adjust it again
    ''' afterwards.
    ''' </summary>
    Private Sub ToggleAccountsBrowseControls(ByVal CtrlEnableStatus As Boolean)

        AccountsPanel.Enabled = CtrlEnableStatus

        RemoveAccounts.Enabled = CtrlEnableStatus
        BrowseAccounts.Enabled = CtrlEnableStatus
        AddRemoveStrip.Enabled = CtrlEnableStatus

    End Sub

    ''' <summary>
    ''' CheckedChanged fires for the radio losing its check as well as the one gaining it, so each
    ''' branch reads the radio's own Checked state rather than assuming it was selected.
    ''' </summary>
    Private Sub RadioButttons_CheckChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SpecificAccountsRadio.CheckedChanged, AllAccountsRadio.CheckedChanged, BspRadio.CheckedChanged

        Dim rb As RadioButton
        Try
            rb = CType(sender, RadioButton)

            Select Case rb.Name
                Case SpecificAccountsRadio.Name
                    ToggleAccountsBrowseControls(SpecificAccountsRadio.Checked)
                    ' Resets Remove from the current selection after the panel toggle, so Remove
                    ' is enabled only when a row is selected.
                    SelectedAccounts_SelectedIndexChanged(sender, e)

                Case BspRadio.Name
                    ' Built-in security principals hide the status filters and disable options
                    ' that do not apply. Disabling those check boxes also unchecks them through
                    ' CheckBox_EnabledChanged.
                    FilterGroup.Visible = Not BspRadio.Checked
                    ExcludeBspCheckBox.Enabled = Not BspRadio.Checked
                    GroupMembershipCheckBox.Enabled = Not BspRadio.Checked
                    LastLogonLink.Enabled = Not BspRadio.Checked
                    InactiveLabel.Enabled = Not BspRadio.Checked
            End Select


        Catch ex As InvalidCastException
            StartupHelpers.WriteToLog(strFormName, "RadioButttons_CheckChanged", ex.Message, 0, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Unchecks a box whenever it is disabled, so options hidden by the current mode are saved as
    ''' False. Re-enabling does not restore the earlier check.
    ''' </summary>
    Private Sub CheckBox_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExcludeBspCheckBox.EnabledChanged, GroupMembershipCheckBox.EnabledChanged, UnknownCheckBox.EnabledChanged
        Dim chkbox As CheckBox = CType(sender, CheckBox)
        If Not chkbox.Enabled Then
            chkbox.Checked = False

        End If
    End Sub

    Private Sub lnkLastlogon_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LastLogonLink.LinkClicked
        Dim objfrmLastlogon As New frmLastLogonThresh
        Try
            objfrmLastlogon.StartPosition = FormStartPosition.CenterScreen
            ' The dialog opens with the current threshold; only an OK result replaces it.
            objfrmLastlogon.DurationValue = PSSettings.InactiveDuration
            objfrmLastlogon.DurationDenomination = PSSettings.InactiveDenomination
            objfrmLastlogon.ShowDialog()
            If objfrmLastlogon.DialogResult = DialogResult.OK Then
                SetCriteria(objfrmLastlogon.DurationValue, objfrmLastlogon.DurationDenomination)
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog(strFormName, "lnkLastLogon_LinkClicked", ex.Message, 0, "", "")
        Finally
            If Not objfrmLastlogon Is Nothing Then
                objfrmLastlogon.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the link caption and writes the threshold straight into PSSettings, so it takes
    ''' effect without waiting for Save. For example, 30 and Days gives "Last logon &lt; 30 day(s)".
    ''' </summary>
    Private Sub SetCriteria(ByVal intDurationValue As Integer, ByVal strDurationDenomination As DurationEnum)
        Dim strCriteria As String = "Last logon < " & intDurationValue.ToString() & Space(1) & GetDurationdisplaytext(strDurationDenomination)
        LastLogonLink.Text = strCriteria
        PSSettings.InactiveDuration = intDurationValue
        PSSettings.InactiveDenomination = strDurationDenomination
    End Sub
    ''' <summary>
    ''' Returns Nothing for any enum value not listed; concatenating Nothing in SetCriteria adds
    ''' empty text, leaving just the number and a trailing space.
    ''' </summary>
    Private Function GetDurationdisplaytext(ByVal Duration As EVRENOManager60.Support.Common.DurationEnum) As Object
        Dim DurationText As Object = Nothing
        Select Case Duration
            Case EVRENOManager60.Support.Common.DurationEnum.Days
                DurationText = "day(s)"
            Case EVRENOManager60.Support.Common.DurationEnum.Months
                DurationText = "month(s)"
            Case EVRENOManager60.Support.Common.DurationEnum.Weeks
                DurationText = "week(s)"
            Case EVRENOManager60.Support.Common.DurationEnum.Years
                DurationText = "year(s)"
        End Select
        Return DurationText
    End Function
#End Region
End Class
End Namespace
