' Lets the user pick the domain controller to connect to, either by typing its name or by choosing
' a domain and then a DC from lists read from a local list database, with optional alternate
' credentials. The caller sets DomainSelectionObject and the mode properties before showing the
' form. Load sets defaults, and the first Activated fills the lists and applies any auto-selection
' or preselection. OK copies the choices into the shared selection object and runs
' DomainListStatusForm modally with it, and the form closes only if that object then reports a
' valid selection with a domain name. Cancel and user closing set IsDialogCanceled on the same
' object.
Namespace Reporting
''' <summary>
''' Most handlers read or write selectionObject without a Nothing check, so it must be set before
''' the form is shown. Index 0 of both combos is always a placeholder entry, and real domains or DCs
''' start at index 1.
''' </summary>
Friend Class DomainSelectionForm
    Inherits System.Windows.Forms.Form

#Region "Constants"

    Private Const FORM_SIZE_MAX As Short = 4020
    Private Const FORM_SIZE_MIN As Short = 2520
    ''' <summary>
    ''' Source name passed to StartupHelpers.WriteToLog by every logging call in this form.
    ''' </summary>
    Private Const FROMWHERE As String = "frmDomainSelection"
    ' Default description to be displayed when not re-using the form.
    Private Const DEFAULT_DESCRIPTION As String = _
        "Specify a domain controller or select an Active Directory domain " & _
        "from the drop-down list, and then select a domain controller. " & _
        "Use 'Log on as current user' option to specify alternate credentials " & _
        "to connect to the DC."


    ' Constants for default combo box string entry.
    Private Const SELECT_DOMAIN As String = "------SELECT A DOMAIN------"
    ''' <summary>
    ''' Placeholders put at index 0 of the combos. Enable checks treat index 0 as "nothing chosen",
    ''' and the two NO_..._FOUND texts are also compared literally to disable OK.
    ''' </summary>
    Private Const SELECT_DC As String = "------SELECT A DC------"
    Private Const NO_DOMAIN_SELECTED As String = "------NO DOMAIN FOUND------"
    Private Const NO_DC_SELECTED As String = "------NO DC FOUND------"

    Private Const DEFAULT_DC As Short = -1

#End Region

#Region "Local Variables"

    ' The object that will have the user selection.
    Private selectionObject As DomainSelectionInfo

    ' Set once the form has been activated for the first time.
    Private isActivated As Boolean

    ' Height of the title bar.
    Private titleBarHeight As Integer
    Private titleBarWidth As Integer

    ' Used to determine if the form is invoked to select a domain
    ' to query domain specific properties or to select a Domain controller.
    Private autoSelectValue As Boolean

    ' The ConnectionID which holds the domain or DC to auto select.
    Private connectionIdValue As String

    ' Set when the user confirms a valid selection.
    Private isOkPressed As Boolean

    ''' <summary>
    ''' Copy of ConnectionMGRSelectOption, refreshed in Load and in the option handler. When it is
    ''' False, every bind control is disabled and Load takes credentials from the selection object.
    ''' </summary>
    Private selectOption As Boolean

    ' Used to init form caption and selection description.
    Private isReusability As Boolean = False

    ' Description text used in reusability mode.
    Private descriptionValue As String

    ' Caption used in reusability mode.
    Private titleValue As String

#End Region

#Region "Properties"

    ''' <summary>
    ''' Read only on the first activation. When True, the form preselects from the connection named
    ''' by ConnectionID instead of from the selection object's SelectedDomainName and
    ''' SelectedHostName.
    ''' </summary>
    Public Property AutoSelect() As Boolean
        Get
            AutoSelect = autoSelectValue
        End Get
        Set(ByVal Value As Boolean)
            autoSelectValue = Value
        End Set
    End Property

    ' If in auto select mode, then this will hold the Domain or DC
    ' name.
    Public Property ConnectionID() As String
        Get
            ConnectionID = connectionIdValue
        End Get
        Set(ByVal Value As String)
            connectionIdValue = Value
        End Set
    End Property

    ' Object that will hold the user selection.
    Public WriteOnly Property DomainSelectionObject() As Object
        Set(ByVal Value As Object)
            ' The Object value is converted to DomainSelectionInfo on assignment, so only that
            ' type or Nothing can be stored here.
            selectionObject = Value
        End Set
    End Property

    ' Used to init form caption and selection description.
    Public WriteOnly Property IsReusabilityMode() As Boolean
        Set(ByVal Value As Boolean)
            ' Read only in Load, so this, Title and Description must be set before the form is
            ' shown.
            isReusability = Value
        End Set
    End Property

    ' Used to set the form caption when in FormReusabilityMode
    Public WriteOnly Property Title() As String
        Set(ByVal Value As String)
            titleValue = Value
        End Set
    End Property

    ' Used to set the form description text when in FormReusabilityMode
    Public WriteOnly Property Description() As String
        Set(ByVal Value As String)
            descriptionValue = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Preselects the form from a stored connection. Nothing happens for a blank key or a key the
    ''' connection manager does not return an object for.
    ''' </summary>
    Private Sub AutoSelectDomain(ByVal connectionKey As String)
        Dim connectOption As ConnectionManager.ConnectionOption
        Dim inputOption As DomainSelectionInfo.DcNameInputOption
        Dim bindOption As Short
        Dim connectionObject As ReportPropertyStore = Nothing
        ' get selection
        If Not String.IsNullOrEmpty(Trim(connectionKey)) Then
            Dim dcName As String
            Dim domainName As String
            Dim userName As String
            ' connectionObject is read only after GetConnectionObject reports success for the key.
            If ReportConstants.gobjConnectionMGR.GetConnectionObject(connectionKey, connectionObject) Then
                ' get information
                connectOption = connectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption)
                If connectOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionSpecifiedUser Then userName = connectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
                dcName = connectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
                ' The specified-DC and unknown cases put the stored DC name in the text box. The
                ' selected-DC case selects the domain first, because selecting it loads the DC
                ' list, and only then looks for the DC in that list.
                If (inputOption = DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSpecifiedDC) _
                            OrElse (inputOption = DomainSelectionInfo.DcNameInputOption.DCNameInputOptionUnknown) Then
                    bindOption = DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSpecifiedDC
                    txtSpecifiedDCName.Text = dcName
                ElseIf inputOption = DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSelectedDC Then
                    bindOption = DomainSelectionInfo.DomainSelectionAction.ActionTypeCollectDCList
                    domainName = connectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)
                    If SelectItemInCombo(cboDomain, domainName) Then SelectItemInCombo(cboDomainController, dcName)
                End If
                ' Any bindOption other than DCNameInputOptionSpecifiedDC checks optBindOption2.
                ' The handler is then called directly so the enabled states and the OK button
                ' follow the new choice.
                If bindOption = DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSpecifiedDC Then
                    optBindOption1.Checked = True
                    optBindOption1_CheckedChanged(optBindOption1, New System.EventArgs)
                Else
                    optBindOption2.Checked = True
                    optBindOption1_CheckedChanged(optBindOption1, New System.EventArgs)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Case-insensitive linear search that selects the first matching item. For example, "sales"
    ''' matches an item "SALES" at index 1, sets SelectedIndex to 1 and returns True. Setting
    ''' SelectedIndex raises the combo's SelectedIndexChanged handler. Returns False for a Nothing
    ''' combo, no match, or any error, and errors are logged.
    ''' </summary>
    Private Function SelectItemInCombo(ByRef combo As System.Windows.Forms.ComboBox, ByVal itemText As String) As Boolean
        Dim found As Boolean
        On Error GoTo handler
        ' Short loop index: a list longer than Short.MaxValue overflows here, and the handler
        ' turns that into False.
        Dim nIndex As Short

        If Not combo Is Nothing Then
            found = False
            For nIndex = 0 To combo.Items.Count - 1
                If String.Compare(itemText, CStr(combo.Items(nIndex)), True) = 0 Then
                    combo.SelectedIndex = nIndex
                    found = True
                    Exit For
                End If
            Next
        End If

ExitPoint:
        SelectItemInCombo = found
        Exit Function

handler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, FROMWHERE, "SelectItemInCombo", "")
        found = False
        Resume ExitPoint
    End Function

    Private Sub cboDomain_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDomain.SelectedIndexChanged
        Dim domainChanged As Boolean
        Dim domainSelection As New DomainSelectionInfo

        If cboDomain.Items.Count > 0 Then
            If Not cboDomain.SelectedIndex = -1 Then
                ' Tag holds the last domain text that was handled, so re-selecting the same domain
                ' does not collect and reload its DC list again. An empty Tag compares as an empty
                ' string, so the first real selection counts as a change.
                If cboDomain.Tag <> cboDomain.Text Then
                    cboDomain.Tag = cboDomain.Text
                    domainChanged = True
                End If

                ' Index 0 is the placeholder, so choosing it empties and greys out the DC combo
                ' instead of loading one.
                If cboDomain.SelectedIndex > 0 Then
                    If domainChanged Then
                        ' Refresh the subordinate control contents
                        Cursor.Current = Cursors.WaitCursor
                        domainSelection.DomainName = cboDomain.Text
                        domainSelection.ActionToPerform = DomainSelectionInfo.DomainSelectionAction.ActionTypeCollectDCList
                        ' ShowDialog blocks until the collection request for this domain finishes,
                        ' so LoadDCList reads the list database only after it. The status form is
                        ' dropped afterwards so each request gets a new one.
                        DomainListStatusForm.DomainSelectionObject = domainSelection
                        DomainListStatusForm.ShowDialog()
                        DomainListStatusForm = Nothing
                        domainSelection = Nothing
                        ' Need to populate the subordinate combo box
                        Call LoadDCList(cboDomain.Text)
                        Cursor.Current = Cursors.Default
                    End If
                Else
                    cboDomainController.Items.Clear()
                    cboDomainController.Enabled = False
                    cboDomainController.BackColor = SystemColors.Control
                End If
            End If
        End If

        'Update OK/Cancel button
        ToggleOKCancel()
    End Sub

    Private Sub cboDomainController_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDomainController.SelectedIndexChanged
        'Update OK/Cancel button
        ToggleOKCancel()
    End Sub

    Private Sub chkConnectAs_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkConnectAs.CheckStateChanged
        ToolTip1.RemoveAll()
        ' Checked means log on as current user, so the credential fields are enabled only when the
        ' box is unchecked. Any warning balloon left from a failed OK is cleared first.
        EnableCredentialControls(chkConnectAs.CheckState = CheckState.Unchecked)
    End Sub


    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' isOkPressed stays False, so the FormClosing handler also marks the selection canceled.
        ' The flag is set here as well so it holds even when no selection object was given.
        isOkPressed = False
        If Not selectionObject Is Nothing Then
            ' Reset the property value
            selectionObject.IsDialogCanceled = True
        End If
        Me.Close()
    End Sub

    ' Displays a tooltip associated with a control.
    Private Sub ShowBalloonTip(ByVal message As String, ByRef owner As IWin32Window, Optional ByVal title As String = "", _
                        Optional ByRef icon As ToolTipIcon = ToolTipIcon.None)
        ' Reuses the shared ToolTip1 as a balloon anchored to the control. Balloons stay up until
        ' a handler calls RemoveAll, for example on typing or clicking in the fields.
        With ToolTip1
            .ToolTipTitle = title
            .ToolTipIcon = icon
            .ShowAlways = False
            .IsBalloon = True
            .BackColor = Color.AliceBlue
            .Show(message, owner)
        End With
    End Sub

    ''' <summary>
    ''' Validates the input, copies it into selectionObject, runs DomainListStatusForm with it, and
    ''' closes only if that object then reports a valid selection with a domain name. Any runtime
    ''' error is logged and leaves the form open.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim actionType As Short
        On Error GoTo ErrorHandler ' If error occurs, control will be passed to ErrorHandler.

        Dim domainName As String = String.Empty
        Dim account As String = String.Empty
        Dim password As String = String.Empty
        Dim dcName As String = String.Empty

        'Check for invalid user input.
        If chkConnectAs.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            'Verify if username is in valid domain \ user format or just username.
            'No need to check for the existence of a username.
            If Not ReportFunctions.IsValidInput(UserNameComboBox.Text) Then

                ShowBalloonTip("Enter a valid user name in Domain\User format.", UserNameComboBox, "EVRENO", ToolTipIcon.Warning)
                ShowBalloonTip("Enter a valid user name in Domain\User format.", UserNameComboBox, "EVRENO", ToolTipIcon.Warning)
                ShowBalloonTip("Enter a valid user name in Domain\User format.", UserNameComboBox, "EVRENO", ToolTipIcon.Warning)

                If UserNameComboBox.Enabled Then
                    UserNameComboBox.Focus()
                End If

                Exit Sub
            ElseIf String.IsNullOrEmpty(txtPassword.Text) Then

                ShowBalloonTip("Password field cannot be empty", txtPassword, "EVRENO", ToolTipIcon.Warning)
                ShowBalloonTip("Password field cannot be empty", txtPassword, "EVRENO", ToolTipIcon.Warning)
                ShowBalloonTip("Password field cannot be empty", txtPassword, "EVRENO", ToolTipIcon.Warning)
                txtPassword.Focus()

                Exit Sub
            End If
        End If


        ' A typed DC is sent with an empty domain name. The combo path sends both the chosen
        ' domain and the chosen DC text.
        If optBindOption1.Checked Then
            ' Make sure there is something in the editbox.
            If Len(Trim(txtSpecifiedDCName.Text)) = 0 Then

                ShowBalloonTip("Enter a domain controller name.", txtSpecifiedDCName, "EVRENO", ToolTipIcon.Warning)
                ShowBalloonTip("Enter a domain controller name.", txtSpecifiedDCName, "EVRENO", ToolTipIcon.Warning)
                ShowBalloonTip("Enter a domain controller name.", txtSpecifiedDCName, "EVRENO", ToolTipIcon.Warning)

                If txtSpecifiedDCName.Enabled Then
                    txtSpecifiedDCName.Focus()
                End If

                Exit Sub
            End If
            dcName = Trim(txtSpecifiedDCName.Text)
            domainName = String.Empty
            actionType = 5

            selectionObject.DCInputOption = DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSpecifiedDC
        ElseIf optBindOption2.Checked Then
            domainName = cboDomain.Text
            dcName = cboDomainController.Text
            actionType = DomainSelectionInfo.DomainSelectionAction.ActionTypeCollectDCList
            selectionObject.DCInputOption = DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSelectedDC
        End If

        If chkConnectAs.CheckState = CheckState.Unchecked Then
            selectionObject.UserName = Trim(UserNameComboBox.Text)
            ' An account is built only on the combo path, where a domain is known. The name's part
            ' after its first backslash is joined to that domain: domain "SALES" and user
            ' "ops\admin" give "SALES\admin". With no backslash, InStr returns 0 and Mid starts at
            ' 1, so "admin" gives "SALES\admin".
            If Not String.IsNullOrEmpty(domainName) Then
                account = domainName
                'Note: ProfileManager control handles the domain-username parsing, so no validity check is required here.
                account = account & "\" & Mid(Trim(UserNameComboBox.Text), (InStr(Trim(UserNameComboBox.Text), "\") + 1))
            End If
            ' The password is stored in the selection object and saved exactly as typed.
            password = txtPassword.Text
            selectionObject.ConnectionOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionSpecifiedUser
        Else
            selectionObject.UserName = String.Empty
            selectionObject.ConnectionOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser
        End If

        selectionObject.Account = account
        selectionObject.AuthInfo = password
        selectionObject.DomainName = domainName
        selectionObject.DCName = dcName
        selectionObject.ConnectAs = chkConnectAs.Checked
        selectionObject.SaveAs = SaveCheckBox.Checked
        ' Written before the status dialog runs, regardless of whether the selection later proves
        ' valid.
        selectionObject.ConnectionStatus = "Connected"

        ' The action chosen above replaces the object's action only when ResetActionType is set.
        ' Otherwise the action the caller preset is kept.
        If selectionObject.ResetActionType Then selectionObject.ActionToPerform = actionType

        DomainListStatusForm.DomainSelectionObject = selectionObject
        DomainListStatusForm.ShowDialog()
        ' A new status form for each showing: Mono raises no second Activated for a form that
        ' closed while active, so the one shown again would never run its action.
        DomainListStatusForm = Nothing

        ' Repaints this form after the modal status dialog has covered it.
        Me.Refresh()

        ' If the selection was valid, then close the form
        ' and return the object through the object variable.
        If selectionObject.IsDomainSelectionValid Then
            ' Credentials are saved only after the selection proved valid, using the trimmed user
            ' name and the password stored on selectionObject.
            If SaveCheckBox.Checked Then SaveCredentials(selectionObject.UserName, selectionObject.AuthInfo)
            ' Read back from selectionObject after the dialog. A typed DC left it empty, so OK
            ' closes only if the value was filled in while the dialog ran.
            domainName = selectionObject.DomainName
            ' All DC names come with a domain name except when the DC name is
            ' selected.
            If Not String.IsNullOrEmpty(Trim(domainName)) Then
                isOkPressed = True
                ' Close raises FormClosing with UserClosing, and isOkPressed being True stops that
                ' handler from marking the selection canceled.
                Me.Close()
            Else
                ' The form stays open so the user can pick another DC. If IsDomainSelectionValid
                ' is False, the form also stays open, with no message from this method.
                MsgBox("Unable to determine the domain to which the domain controller belongs.", MsgBoxStyle.Exclamation, "EVRENO")
                Exit Sub
            End If
        End If

        Exit Sub

ErrorHandler:
        ' Logged only, so the dialog stays open after any failure in the steps above.
        StartupHelpers.WriteToLog(Err.Number, Err.Description, FROMWHERE, "cmdOK_Click", "")
    End Sub
    ''' <summary>
    ''' Switches to the combo option, which raises the option handler, and then asks the status form
    ''' to collect the domain list. After that, the combo is rebuilt from the list database.
    ''' </summary>
    Private Sub cmdRefreshDomains_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefreshDomains.Click
        Dim domainSelection As DomainSelectionInfo

        optBindOption2.Checked = True
        ' Refresh the subordinate controls
        Cursor.Current = Cursors.WaitCursor
        domainSelection = New DomainSelectionInfo
        domainSelection.ActionToPerform = DomainSelectionInfo.DomainSelectionAction.ActionTypeCollectDomainList
        DomainListStatusForm.DomainSelectionObject = domainSelection
        DomainListStatusForm.ShowDialog()
        DomainListStatusForm = Nothing
        domainSelection = Nothing
        ' Refresh the combo boxes.
        Call LoadDomainList()
        Cursor.Current = Cursors.Default
    End Sub

    'Toggles between bind options
    Private Sub EnableBindControls(ByVal enable As Boolean)
        ' Used by the option handler in two ways: to turn every bind control back on, and to turn
        ' them all off when ConnectionMGRSelectOption is False.
        cboDomain.Enabled = enable
        cboDomainController.Enabled = enable
        txtSpecifiedDCName.Enabled = enable
        lblSpecifyDCName.Enabled = enable
        cmdRefreshDomains.Enabled = enable
        optBindOption1.Enabled = enable
        optBindOption2.Enabled = enable
        lblSelectDCName.Enabled = enable
        lblSelectDomainName.Enabled = enable
        lblNetBiosNote.Enabled = enable
    End Sub


    ''' <summary>
    ''' Runs on every activation, but only the first one loads the lists and applies the
    ''' preselection. The OK-button checks below run on that first pass only.
    ''' </summary>
    Private Sub frmDomainSelection_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Get the Height of the title bar.
        titleBarHeight = Me.Height - Me.ClientRectangle.Height

        ' Both branches pass optBindOption1 as the sender. The handler's own Checked test
        ' therefore decides whether its enabling work runs, while the ConnectionMGRSelectOption
        ' check at its top always runs.
        If optBindOption1.Checked Then
            optBindOption1_CheckedChanged(optBindOption1, New System.EventArgs)
        Else
            optBindOption1_CheckedChanged(optBindOption1, New System.EventArgs)
        End If

        If isActivated Then
            Exit Sub
        End If

        ' Set before loading, so the option handler's focus changes, which depend on this flag,
        ' apply to the calls that follow.
        isActivated = True
        Me.Refresh()

        Call LoadDomainList()        ' Populate the combo boxes with a domain, DC and credentials
        Call LoadUserNameToCombo()

        ' If the form activation is through an auto select feature (Connection ID)
        ' then set the domain name to the selection or specified DC.
        If AutoSelect Then
            AutoSelectDomain(ConnectionID)
            ' Not invoked from auto select.
        Else
            ' Preselects only when the selection object carries both a domain name and a host
            ' name.
            If Not selectionObject Is Nothing Then
                If Not String.IsNullOrEmpty(selectionObject.SelectedDomainName) And _
                    Not String.IsNullOrEmpty(selectionObject.SelectedHostName) Then
                    Call SelectDomainController(selectionObject.SelectedDomainName, selectionObject.SelectedHostName, selectionObject.DCInputOption, selectionObject.UserName)
                End If
            End If

            If txtSpecifiedDCName.Enabled Then
                txtSpecifiedDCName.Focus()
            End If
            ' With no real domain chosen and no typed DC, OK is disabled. For example, the
            ' placeholder selected and an empty text box give False.
            If (cboDomain.SelectedItem Is Nothing OrElse String.Compare(SELECT_DOMAIN, cboDomain.SelectedItem.ToString) = 0) AndAlso String.IsNullOrEmpty(txtSpecifiedDCName.Text) Then
                cmdOK.Enabled = False
            Else
                cmdOK.Enabled = True
                If String.IsNullOrEmpty(txtSpecifiedDCName.Text) Then
                    If Not cboDomain.SelectedItem Is Nothing And Not cboDomainController.SelectedItem Is Nothing Then
                        cmdOK.Enabled = True
                    Else
                        cmdOK.Enabled = False
                    End If
                Else
                    cmdOK.Enabled = True
                End If
            End If

            ' After LoadDomainList, a non-empty combo always has index 0 selected, so SelectedItem
            ' is set here. A list holding only the "no domain found" entry blocks OK while the
            ' combo option is chosen.
            If cboDomain.Items.Count <> 0 Then
                If String.Compare(cboDomain.SelectedItem.ToString, NO_DOMAIN_SELECTED, False) = 0 Then
                    If optBindOption2.Checked Then
                        cmdOK.Enabled = False
                    End If
                End If
            End If

            If cboDomainController.Items.Count <> 0 Then
                If String.Compare(cboDomainController.SelectedItem.ToString, NO_DC_SELECTED, False) = 0 Then
                    If optBindOption2.Checked Then
                        cmdOK.Enabled = False
                    End If
                End If
            End If
        End If
    End Sub

    ' Loads the cboUserName combo box with the already known profile names.
    Private Sub LoadUserNameToCombo()
        ' The combo lists the stored profile names. Its text becomes the selection object's user
        ' name or, failing that, USERDOMAIN\USERNAME from the environment. With both variables
        ' unset, that text is just "\". Errors, including a missing selection object, are logged
        ' and not raised.
        Try
            UserNameComboBox.Items.Clear()
            Dim arrProfileNameList As System.Array

            arrProfileNameList = EVRENOManager60.Support.ProfileManagerBase.GetProfiles()
            UserNameComboBox.Items.AddRange(EVRENOManager60.Support.ProfileManagerBase.GetProfiles)


            'Check whether there is any credential set in the ProfileManager control.
            If String.IsNullOrEmpty(selectionObject.UserName) Then
                UserNameComboBox.Text = Environ("USERDOMAIN") & "\" & Environ("USERNAME")
            Else
                UserNameComboBox.Text = selectionObject.UserName
            End If

        Catch ex As Exception
            StartupHelpers.WriteToLog(FROMWHERE, "LoadUserNameToCombo", ex.Message, 0, "", "")
        End Try

    End Sub


    Private Sub frmDomainSelection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The icon comes from the main form's 16x16 image list under the key "computers".
        Dim UsrFrmIcon As System.Drawing.Bitmap = MainForm.img16by16.Images("computers")
        Me.Icon = ReportFunctions.IconFromBitmap(UsrFrmIcon)

        ' Initialize 
        isActivated = False

        ' Reset the title button menu resizing parameters.
        titleBarHeight = Me.Height - Me.ClientRectangle.Height

        ' Defaults: do not save credentials, and connect as the current user, which disables the
        ' credential fields below.
        SaveCheckBox.Checked = False
        chkConnectAs.Checked = True

        If isReusability Then
            lblDescription.Text = descriptionValue
            Me.Text = titleValue
        Else
            lblDescription.Text = DEFAULT_DESCRIPTION
            Me.Text = "Select domain"
        End If

        ' The lists start empty and are filled on the first Activated, not here.
        cboDomain.Items.Clear()
        cboDomainController.Items.Clear()
        cboDomainController.Enabled = False
        txtSpecifiedDCName.Text = String.Empty
        UserNameComboBox.Text = String.Empty

        ' Prefills the current Windows account and any password stored for that profile.
        ' FillProfileCredentials may then overwrite both.
        UserNameComboBox.Text = Environ("USERDOMAIN") & "\" & Environ("USERNAME")
        txtPassword.Text = EVRENOManager60.Support.ProfileManagerBase.GetPasswordForProfile(UserNameComboBox.Text)
        chkConnectAs.Checked = True

        ' If the profile manager option is set to connect as specified user return.
        selectOption = ConnectionMGRSelectOption
        If Not selectOption Then
            ' Option to bind to specified domains
            Call FillProfileCredentials()
        End If

        ' The typed-DC option is the default. The credential fields are then enabled from the
        ' final state of chkConnectAs.
        optBindOption1.Checked = True
        EnableCredentialControls(chkConnectAs.CheckState = CheckState.Unchecked)
    End Sub

    Private connectionMgrSelectOptionValue As Boolean
    ''' <summary>
    ''' Read in Load and in the option handler, so it must be set before the form is shown. Its
    ''' default is False, which disables all bind controls and loads credentials from the selection
    ''' object.
    ''' </summary>
    Public Property ConnectionMGRSelectOption() As Boolean
        Get
            ConnectionMGRSelectOption = connectionMgrSelectOptionValue
        End Get
        Set(ByVal Value As Boolean)
            connectionMgrSelectOptionValue = Value
        End Set
    End Property

    'Fills in the selected profile credentials in the controls.
    Private Sub FillProfileCredentials()

        'Checks whether there is any credential set in the ProfileManager control.
        If String.IsNullOrEmpty(selectionObject.UserName) Then
            UserNameComboBox.Text = Environ("USERDOMAIN") & "\" & Environ("USERNAME")
        Else
            UserNameComboBox.Text = selectionObject.UserName
        End If
        txtPassword.Text = selectionObject.AuthInfo
        chkConnectAs.Checked = selectionObject.ConnectAs
        SaveCheckBox.Checked = selectionObject.SaveAs

    End Sub

    ''' <summary>
    ''' Adds a profile only when StoredCredential.Exists reports none for the user name. An existing
    ''' profile is left unchanged and no message is shown.
    ''' </summary>
    Public Sub SaveCredentials(ByVal username As Object, ByVal password As Object)
        Try
            'Validate whether that profile exists already.
            If Not Pelvera.Windows.Management.StoredCredential.Exists(username, 1) Then
                If EVRENOManager60.Support.ProfileManagerBase.AddProfile(username, password) Then
                    ' For a form shown with ShowDialog, assigning DialogResult also ends the
                    ' dialog.
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Else
                    System.Windows.Forms.MessageBox.Show("Unable to add new profile", "New Profile", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, FROMWHERE, "SaveCredentials", "")
        End Try
    End Sub

    ''' <summary>
    ''' Only a user close, which includes Close called from code, marks the selection canceled, and
    ''' not when OK set isOkPressed. Other close reasons leave IsDialogCanceled as it was.
    ''' </summary>
    Private Sub frmDomainSelection_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        If UnloadMode = CloseReason.UserClosing Then
            If Not isOkPressed Then selectionObject.IsDialogCanceled = True
        End If
        ' Writes back the unchanged value, so this handler never blocks closing.
        eventArgs.Cancel = Cancel
    End Sub

    'Fills in the domain names from the local list database.
    Private Sub LoadDomainList()
        Dim itemIndex As Short
        On Error GoTo ErrorHandler

        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        Dim listFile As String = "EVRENOMain.lst"
        Dim EOF As Boolean

        ' Reads tblDomains forward-only and read-only from the list file found through
        ' CurrentPath. A failed open leaves the combo as it was before CleanUp.
        If ReportFunctions.OpenConnection(connection, EVRENOManager60.Support.Common.CurrentPath(listFile)) Then
            'Open a recordset containing domain records
            If ReportFunctions.OpenRecordSet(recordset, "Select * from tblDomains", connection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                ' Clear the domain combobox
                cboDomain.Items.Clear()
                ' The first entry is the "select" placeholder when rows exist, or the "no domain
                ' found" text when the table is empty.
                If Not recordset.EOF Then
                    ' Add default root node for the domain list.
                    cboDomain.Items.Add(SELECT_DOMAIN)
                Else
                    cboDomain.Items.Add(NO_DOMAIN_SELECTED)
                End If
                'Iterate through the recordset and populate the Domain combobox
                While Not recordset.EOF
                    itemIndex = -1
                    'Add the domain name to the domain combo
                    itemIndex = cboDomain.Items.Add(recordset("Domain Name").Value)
                    'Move to next record
                    recordset.MoveNext()
                End While
                EOF = True
                ReportFunctions.CloseRecordset(recordset, EOF)
            End If
            'Close the connection object
            ReportFunctions.CloseConnection(connection)
        End If

' Reached both normally and through Resume CleanUp after any error, so the first item is always
' selected. The recordset and connection are closed here if still held.
CleanUp:
        'Select the first item in the combo
        If cboDomain.Items.Count <> 0 Then cboDomain.SelectedIndex = 0

        ' Close the record set and connection object if not already done.
        If Not recordset Is Nothing Then
            EOF = True
            ReportFunctions.CloseRecordset(recordset, EOF)
        End If

        If Not connection Is Nothing Then
            ReportFunctions.CloseConnection(connection)
        End If
        Exit Sub

ErrorHandler:
        Resume CleanUp
    End Sub

    ''' <summary>
    ''' Same pattern as LoadDomainList, but for tblDCList rows whose Domain Name equals the given
    ''' domain. The name is passed through ReportFunctions.Quotes when the query is built.
    ''' </summary>
    Private Sub LoadDCList(ByVal domainName As String)
        Dim hasDCs As Boolean
        Dim itemIndex As Short
        On Error GoTo ErrorHandler

        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        Dim listFile As String = "EVRENOMain.lst"
        Dim EOF As Boolean

        If ReportFunctions.OpenConnection(connection, EVRENOManager60.Support.Common.CurrentPath(listFile)) Then
            'Open a recordset containing servername records & corresponding domainname
            If ReportFunctions.OpenRecordSet(recordset, "Select * from tblDCList where [Domain Name] = " & ReportFunctions.Quotes(domainName), connection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                'Clear the domain controller combobox
                cboDomainController.Items.Clear()
                ' hasDCs decides whether the DC combo is enabled. For example, a domain with no
                ' rows gives only "no DC found", disabled and shown in the Control colour.
                If Not recordset.EOF Then
                    ' Add default
                    cboDomainController.Items.Add(SELECT_DC)
                    hasDCs = True
                Else
                    ' Add default
                    cboDomainController.Items.Add(NO_DC_SELECTED)
                    hasDCs = False
                End If
                'Iterate through the recordset and populate the cboDomainController combo
                While Not recordset.EOF
                    itemIndex = cboDomainController.Items.Add(recordset("DC Name").Value)
                    recordset.MoveNext()
                End While
                EOF = True
                ReportFunctions.CloseRecordset(recordset, EOF)
            End If
            'Close the connection object
            ReportFunctions.CloseConnection(connection)
        End If

' Also reached after an error. In that case hasDCs keeps whatever it was set to before, which is
' False if no rows were read.
CleanUp:
        If cboDomainController.Items.Count <> 0 Then cboDomainController.SelectedIndex = 0
        'Enable DC combobox
        cboDomainController.Enabled = CBool(cboDomainController.Items.Count <> 0) And hasDCs
        'Set the colour for the DC combo
        cboDomainController.BackColor = ColorTranslator.FromOle(CInt(IIf(cboDomainController.Enabled, ColorTranslator.ToOle(SystemColors.Window), ColorTranslator.ToOle(SystemColors.Control))))
        If Not recordset Is Nothing Then
            EOF = True
            ReportFunctions.CloseRecordset(recordset, EOF)
        End If
        If Not connection Is Nothing Then
            ReportFunctions.CloseConnection(connection)
        End If
        Exit Sub

ErrorHandler:
        Resume CleanUp
    End Sub

    ''' <summary>
    ''' The help image follows the check box state and not the enable argument. Both back colours
    ''' are keyed off txtPassword.Enabled, so they always match each other.
    ''' </summary>
    Private Sub EnableCredentialControls(ByVal enable As Boolean)
        If chkConnectAs.Checked Then
            HelpPictureBox.Image = IconImageList.Images("Disabled")
        Else
            HelpPictureBox.Image = IconImageList.Images("Enabled")
        End If

        txtPassword.Enabled = enable
        UserNameComboBox.Enabled = enable
        SaveCheckBox.Enabled = enable
        lblUserName.Enabled = enable
        lblPassword.Enabled = enable
        HelpPictureBox.Enabled = enable
        txtPassword.BackColor = ColorTranslator.FromOle(CInt(IIf(txtPassword.Enabled, ColorTranslator.ToOle(SystemColors.Window), ColorTranslator.ToOle(SystemColors.Control))))
        UserNameComboBox.BackColor = ColorTranslator.FromOle(CInt(IIf(txtPassword.Enabled, ColorTranslator.ToOle(SystemColors.Window), ColorTranslator.ToOle(SystemColors.Control))))
    End Sub

    ''' <summary>
    ''' Handles both option buttons. Unchecking also raises the event, but only a Checked sender
    ''' does the enabling work below.
    ''' </summary>
    Private Sub optBindOption1_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optBindOption1.CheckedChanged, optBindOption2.CheckedChanged
        ' Controls disabled by an earlier call are turned back on before the state is worked out
        ' again.
        If cmdRefreshDomains.CanSelect = False Then Call EnableBindControls(True)

        selectOption = ConnectionMGRSelectOption
        ' When ConnectionMGRSelectOption is False, all bind controls stay disabled whichever
        ' option is checked.
        If selectOption = False Then
            EnableBindControls(selectOption)
            Exit Sub
        End If

        Dim specifiedEnabled As Boolean
        Dim selectedEnabled As Boolean
        Dim hasDCSelection As Boolean
        If eventSender.Checked Then
            Dim senderTabIndex As Short = eventSender.TabIndex
            On Error Resume Next
            ' A sender with TabIndex 2 is treated as the typed-DC choice, and any other sender as
            ' the domain-and-DC combo choice.
            Select Case senderTabIndex
                Case 2
                    specifiedEnabled = True
                    selectedEnabled = False
                Case Else
                    specifiedEnabled = False
                    selectedEnabled = True
            End Select
            '--- update field based on controls enabled value
            txtSpecifiedDCName.Enabled = specifiedEnabled
            lblSpecifyDCName.Enabled = specifiedEnabled
            '--- update field based on controls enabled value
            lblSelectDCName.Enabled = selectedEnabled
            lblSelectDomainName.Enabled = selectedEnabled
            lblNetBiosNote.Enabled = selectedEnabled
            cboDomain.Enabled = selectedEnabled

            ' The DC combo is enabled only when a real domain (index above 0) is chosen and its
            ' list does not show "no DC found".
            If Not cboDomain.SelectedIndex = -1 Then
                If cboDomain.SelectedIndex > 0 Then
                    If cboDomainController.Items.Count <> 0 Then
                        If cboDomainController.Text <> NO_DC_SELECTED Then
                            hasDCSelection = True
                        End If
                    End If
                End If
            End If
            cboDomainController.Enabled = selectedEnabled And hasDCSelection

            cmdRefreshDomains.Enabled = selectedEnabled
            '--- update field based on controls enabled value
            txtSpecifiedDCName.BackColor = ColorTranslator.FromOle(CInt(IIf(txtSpecifiedDCName.Enabled, ColorTranslator.ToOle(SystemColors.Window), ColorTranslator.ToOle(SystemColors.Control))))
            cboDomain.BackColor = ColorTranslator.FromOle(CInt(IIf(cboDomain.Enabled, ColorTranslator.ToOle(SystemColors.Window), ColorTranslator.ToOle(SystemColors.Control))))
            cboDomainController.BackColor = ColorTranslator.FromOle(CInt(IIf(cboDomainController.Enabled, ColorTranslator.ToOle(SystemColors.Window), ColorTranslator.ToOle(SystemColors.Control))))
            ' Focus moves only after the first activation, to the text box or to the first enabled
            ' combo.
            If isActivated Then
                Select Case senderTabIndex
                    Case 2
                        If txtSpecifiedDCName.Enabled Then txtSpecifiedDCName.Focus()
                    Case Else
                        If cboDomainController.Enabled Then
                            cboDomainController.Focus()
                        ElseIf cboDomain.Enabled Then
                            cboDomain.Focus()
                        End If
                End Select
            End If

            'Update OK/Cancel button
            ToggleOKCancel()
        End If
    End Sub

    Private Sub txtPassword_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.Enter
        ' Selects the whole password on entry, so typing replaces it.
        txtPassword.SelectionStart = 0
        txtPassword.SelectionLength = Len(txtPassword.Text)
    End Sub

    ''' <summary>
    ''' Typed-DC option: OK needs any untrimmed text. Combo option: OK needs a real entry (index
    ''' above 0) in both combos, so the placeholder or "no ... found" at index 0 keeps OK disabled.
    ''' </summary>
    Private Sub ToggleOKCancel()

        Dim enableOK As Boolean

        If optBindOption1.Checked Then
            'Specified DCName
            If Not String.IsNullOrEmpty(txtSpecifiedDCName.Text) Then
                enableOK = True
            End If
        Else
            If (cboDomain.Items.Count <> 0) And (cboDomainController.Items.Count <> 0) Then
                If (cboDomain.SelectedIndex > 0) AndAlso (cboDomainController.SelectedIndex > 0) Then
                    enableOK = True
                End If
            End If
        End If

        Me.cmdOK.Enabled = enableOK
    End Sub

    'Selects the given domain and domain controller in the controls.
    Private Sub SelectDomainController(ByVal domainName As String, ByVal hostName As String, ByVal inputOption As Short, ByVal userName As String)
        Dim bindOption As Short

        If Not String.IsNullOrEmpty(Trim(domainName)) And _
            Not String.IsNullOrEmpty(Trim(hostName)) Then
            inputOption = selectionObject.DCInputOption

            If inputOption = DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSpecifiedDC Or _
                    inputOption = DomainSelectionInfo.DcNameInputOption.DCNameInputOptionUnknown Then
                bindOption = DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSpecifiedDC
                txtSpecifiedDCName.Text = hostName
            ElseIf inputOption = DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSelectedDC Then
                bindOption = DomainSelectionInfo.DomainSelectionAction.ActionTypeCollectDCList
                'Select the corresponding domain name
                If SelectItemInCombo(cboDomain, domainName) Then SelectItemInCombo(cboDomainController, hostName)
            End If

            If bindOption = DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSpecifiedDC Then
                optBindOption1.Checked = True
                optBindOption1_CheckedChanged(optBindOption1, New System.EventArgs)
            Else
                optBindOption2.Checked = True
                ' optBindOption2 is passed as the sender here, so the handler runs its combo
                ' branch.
                optBindOption1_CheckedChanged(optBindOption2, New System.EventArgs)
            End If
        End If
    End Sub

    Private Sub cboUserName_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserNameComboBox.SelectionChangeCommitted
        ' The stored password is looked up by the selected profile name in lower case. Save is
        ' ticked exactly when a stored password was found.
        txtPassword.Text = EVRENOManager60.Support.ProfileManagerBase.GetPasswordForProfile(UserNameComboBox.SelectedItem.ToLower)
        ToolTip1.RemoveAll()

        If String.IsNullOrEmpty(txtPassword.Text) Then
            SaveCheckBox.Checked = False
        Else
            SaveCheckBox.Checked = True
        End If
    End Sub

    Private Sub PicHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpPictureBox.Click

        ' Opens the profile-manager topic in the compiled help file found in the application's
        ' startup folder.
        ReportFunctions.LaunchHelpFile(Me, Application.StartupPath & "\EVRENO.CHM", "EVRENO.chm::/how-do-i/config-settings/profile-manager-settings.htm")
    End Sub
    Private Sub frmDomainSelection_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtSpecifiedDCName.MouseClick
        ToolTip1.RemoveAll()
    End Sub
    Private Sub txtSpecifiedDCName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSpecifiedDCName.TextChanged
        ' Sets OK from the text alone, whichever option is checked. ToggleOKCancel and the option
        ' handler set it again on their next run.
        If Not String.IsNullOrEmpty(txtSpecifiedDCName.Text) Then
            cmdOK.Enabled = True
        Else
            cmdOK.Enabled = False
        End If
        ToolTip1.RemoveAll()
    End Sub
    Private Sub txtPassword_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtPassword.MouseClick
        ToolTip1.RemoveAll()
    End Sub

    Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        ToolTip1.RemoveAll()
    End Sub

    Private Sub PicHelp_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpPictureBox.MouseHover
        ' A 3D border is the hover cue for the clickable help image, and it is removed on leave.
        HelpPictureBox.BorderStyle = BorderStyle.Fixed3D
    End Sub

    Private Sub PicHelp_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpPictureBox.MouseLeave
        HelpPictureBox.BorderStyle = BorderStyle.None
    End Sub

    Private Sub cboUserName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UserNameComboBox.TextChanged
        ToolTip1.RemoveAll()
    End Sub
End Class
End Namespace
