' Drives the email, recipient, connection and date-range parts of the export wizard form, and
' stores built-in report parameters in a settings table. The email controls are shown or enabled
' as a group. The extra email settings dialog copies values into and back out of the shared
' _exportSettings object and the To box. Connecting opens a connection manager dialog; when the
' chosen domain details differ from the stored connection, it replaces that connection in
' _reportSelection, which must first be set through ReportSelectionInfoObject. Recipients come
' from a background search whose events are marshalled to the UI thread, and
' ListofusersforPermissionreport keeps the select-all box and the row checkboxes in step.
Option Strict Off
Option Explicit On

Namespace Reporting
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Keeps one settings row per report ID and parameter name. It deletes any existing row for
    ''' that pair, then inserts a fresh row with all five columns. Errors are logged and not
    ''' rethrown, so the caller is never told that a save failed.
    ''' </summary>
    Private Sub StoreBuiltinReportParamValue(ByVal strServerName As String, ByVal strDBName As String, ByVal strReportID As String, ByVal strObjectname As String, _
                                             ByVal ParameterName As Object, ByVal ParameterType As Object, ByVal ParameterValue As Object)
        Dim objDBConn As Object = Nothing
        Dim objRS As Object = Nothing

        Try
            ' The delete runs before the connection below is opened, so it happens even if the
            ' insert later fails. In that case the parameter is left with no row at all.
            ReportFunctions.Zap("[tblBuiltinReportSettings]", strDBName, "[Report ID] = " & ReportFunctions.Quotes(strReportID) & " AND [Parameter Name] = " & ReportFunctions.Quotes(ParameterName))

            If ReportFunctions.OpenConnection(objDBConn, strDBName) = True Then
                ' The WHERE 1=2 filter returns no rows. It gives an empty, updatable recordset
                ' with the table's column layout, so AddNew can append one row without reading
                ' existing data.
                If ReportFunctions.OpenRecordSet(objRS, "SELECT * FROM [tblBuiltinReportSettings] WHERE 1=2", objDBConn, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) = True Then
                    objRS.AddNew()
                    objRS("Report ID") = strReportID
                    objRS("Object Name") = strObjectname
                    objRS("Parameter Name") = ParameterName
                    objRS("Parameter Type") = ParameterType
                    objRS("Parameter Value") = ParameterValue
                    objRS.Update()
                    ReportFunctions.CloseRecordset(objRS, True)
                End If
                ReportFunctions.CloseConnection(objDBConn)
            End If
        Catch ex As Exception
            ' Err.Number is read from the VB error object that the caught exception sets, so the
            ' log gets a numeric code next to the message.
            StartupHelpers.WriteToLog(Err.Number, ex.Message, "frmPowerExport", "StoreBuiltinReportItemParamValueInDB", "")

        Finally
            ' Runs on both success and failure, so a connection or recordset opened before an
            ' exception is still closed.
            If objRS IsNot Nothing Then ReportFunctions.CloseRecordset(objRS, True)
            If objDBConn IsNot Nothing Then ReportFunctions.CloseConnection(objDBConn)
            objDBConn = Nothing
            objRS = Nothing

        End Try
    End Sub

    Private Sub OnNoOpEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Enables or disables every email-related control together from the email checkbox. Only the
    ''' checked state counts as on, so an indeterminate state disables them.
    ''' </summary>
    Private Sub UpdateEmailControlsEnabled(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkEmail.CheckedChanged
        Dim boolNotifyOption As Boolean = (chkEmail.CheckState = System.Windows.Forms.CheckState.Checked)
        lblToAddress.Enabled = boolNotifyOption
        lblFileFormat.Enabled = boolNotifyOption
        NotesRichTextBox.Enabled = boolNotifyOption
        cboFileFormats.Enabled = boolNotifyOption
        CheckNameButton.Enabled = boolNotifyOption
        cmdAdditionalEmailSettings.Enabled = boolNotifyOption
        OptionCheckBox.Enabled = boolNotifyOption
        ' IIf returns Object under late binding, so the result is cast back to Color. The Control
        ' colour gives the disabled combo and To box the usual grey look.
        cboFileFormats.BackColor = CType(IIf(boolNotifyOption, System.Drawing.SystemColors.Window, System.Drawing.SystemColors.Control), System.Drawing.Color)
        ' Copies the combo's colour so the To box always matches it in both states.
        NotesRichTextBox.BackColor = cboFileFormats.BackColor
    End Sub

    ''' <summary>
    ''' Lets the menu item run the same name check as the Check Names button, with fresh empty event
    ''' arguments.
    ''' </summary>
    Private Sub OnSettingsRequested(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles checkNamesMenuItem.Click
        CheckNames(eventSender, New System.EventArgs())
    End Sub

    ' Resolves the names typed in the To box against the directory; the box keeps the resolved
    ' names, and names that cannot be resolved stay marked.
    Private Sub CheckNames(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CheckNameButton.Click
        ' Builds a directory helper with a log file path under the current folder. GetDisplayNames
        ' works directly on the rich text box, both reading its text and changing it.
        Dim objDirectory As New Pelvera.DirectoryServices.ActiveDirectory("ARK for Active Directory", "EVRENO", EVRENOManager60.Support.Common.CurrentPath("EVRENOErrorLog.Log"))
        objDirectory.GetDisplayNames(NotesRichTextBox)
    End Sub

    ''' <summary>
    ''' Runs on every text change but only acts when the box is empty. It resets the insertion font
    ''' and colour to regular window text, so typing into an emptied box does not inherit formatting
    ''' left from the earlier text.
    ''' </summary>
    Private Sub ResetEmailSelectionFormat(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles NotesRichTextBox.TextChanged

        If NotesRichTextBox.Text.Length = 0 Then
            NotesRichTextBox.SelectionFont = New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont, System.Drawing.FontStyle.Regular)
            NotesRichTextBox.SelectionColor = System.Drawing.SystemColors.WindowText
        End If
    End Sub

    ''' <summary>
    ''' Seeds the modal settings dialog from _exportSettings, but takes the To address from the
    ''' visible To box rather than the stored value. The box may hold edits that are not yet saved.
    ''' </summary>
    Private Sub EditAdditionalEmailSettings(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdditionalEmailSettings.Click
        With _exportSettings
            Dim dlgEmailSettings As New EVRENO.frmAdditionalEMailSettings
            dlgEmailSettings.SMTPServerName = .SMTPServerName
            dlgEmailSettings.FromAddress = .EMailFromAddress
            dlgEmailSettings.ToAddress = NotesRichTextBox.Text
            dlgEmailSettings.EmailSubject = .EMailSubjectText
            dlgEmailSettings.EmailBodyText = .EMailBodyText

            ' The SMTP alert is shown only when IsOpeningEmailSettings is set and no SMTP server
            ' is stored yet. Opening the dialog again after a server is saved gives no alert.
            If IsOpeningEmailSettings = True AndAlso String.IsNullOrEmpty(.SMTPServerName) = True Then
                dlgEmailSettings.SMTPServerAlert = True

            End If

            dlgEmailSettings.ShowDialog(Me)

            ' Values are written back only on OK. Cancel leaves _exportSettings and the To box
            ' unchanged.
            If dlgEmailSettings.DialogResult = System.Windows.Forms.DialogResult.OK Then
                .SMTPServerName = dlgEmailSettings.SMTPServerName
                .EMailFromAddress = dlgEmailSettings.FromAddress
                .EMailToAddress = dlgEmailSettings.ToAddress
                .EMailSubjectText = dlgEmailSettings.EmailSubject
                .EMailBodyText = dlgEmailSettings.EmailBodyText

                ' Sends the saved To address back into the To box, so the box and
                ' _exportSettings.EMailToAddress agree after OK.
                NotesRichTextBox.Text = .EMailToAddress

            End If

            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
            ' once its values have been read.
            dlgEmailSettings.Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Changes the help button's style on hover: Popup while the pointer is over it, Flat again on
    ''' leave.
    ''' </summary>
    Private Sub OnFieldEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpButton.MouseEnter
        HelpButton.FlatStyle = FlatStyle.Popup
    End Sub

    Private Sub OnFieldLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpButton.MouseLeave
        HelpButton.FlatStyle = FlatStyle.Flat
        ' Leaving the help button hides any tooltip it opened.
        ToolTip1.RemoveAll()
    End Sub

    Private Sub ShowExportFolderTip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        ' The tip is anchored to the time-stamped folder checkbox rather than to the help button,
        ' so it appears beside the option it explains.
        ShowToolTip("To avoid overwrite existing files, if any, in the specified export path, By default, all " & vbCrLf & "reports will be exported to a time-stamped sub-folder of the form 'yyyy-mm-dd hh.mm.ss' " & vbCrLf & "under the task name folder which will be created in specified export path.  To export to" & vbCrLf & " the specified folder, clear 'Export to time-stamped sub-folder' option.", chkExportToTimeStampFolder, "Export to time-stamped folder", ToolTipIcon.Info)
    End Sub
    ''' <summary>
    ''' Every tooltip goes through the one shared ToolTip1 with fixed styling. Show with a duration
    ''' of 10000 keeps the text up for ten seconds unless RemoveAll clears it first.
    ''' </summary>
    Private Sub ShowToolTip(ByVal msg As String, ByRef WindowObj As IWin32Window, Optional ByVal title As String = "", Optional ByRef Icon As ToolTipIcon = ToolTipIcon.None)
        With ToolTip1
            .ToolTipTitle = title
            .ToolTipIcon = Icon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show(msg, WindowObj, 10000)
        End With
    End Sub

    ''' <summary>
    ''' A click on the form's empty area closes any open tooltip. MyBase is called first so normal
    ''' mouse-down handling still runs.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        ToolTip1.RemoveAll()
    End Sub
    Private Sub OnMouseDownHideTip(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotesRichTextBox.MouseDown
        ToolTip1.RemoveAll()
    End Sub
    ''' <summary>
    ''' Validation or any edit of the To box closes an open tooltip. This handler shares TextChanged
    ''' with ResetEmailSelectionFormat.
    ''' </summary>
    Private Sub OnCheckStateHideTip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NotesRichTextBox.Validated, NotesRichTextBox.TextChanged
        ToolTip1.RemoveAll()
    End Sub

    Private Sub OnTextChangedHideTip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkExport.Click
        ToolTip1.RemoveAll()
    End Sub

    ''' <summary>
    ''' Must be set before the connect button or ReadConnectionProperties is used. Both read
    ''' _reportSelection without checking it for Nothing first.
    ''' </summary>
    Public WriteOnly Property ReportSelectionInfoObject() As ReportSelectionInfo
        Set(ByVal value As ReportSelectionInfo)
            _reportSelection = value
        End Set
    End Property

    ''' <summary>
    ''' Opens the connection manager dialog and applies the result. Azure reports record only the
    ''' tenant and user. Domain reports compare the new domain selection with the stored connection
    ''' and replace it when anything differs.
    ''' </summary>
    Private Sub LoadConnectionAndPrompt(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConnecttoServer.Click
        Dim bConDetailsModified As Boolean
        Dim boolIsADdialoginitialized As Boolean
        Dim currentConnectOption As ConnectionManager.ConnectionOption
        Dim currentDCNameInputOption As DomainSelectionInfo.DcNameInputOption
        Dim strcurrentdomainname As String = String.Empty
        Dim strcurrentdcname As String = String.Empty
        Dim strcurrentconnectionid As String = String.Empty
        Dim pobjConnectionSetting As ReportPropertyStore = Nothing

        ' Captures the stored connection's domain, DC, user and options before the dialog opens,
        ' so they can be compared with what the user picks. Without a connection ID these stay
        ' empty or zero, and any valid selection then counts as a change.
        If String.IsNullOrEmpty(_reportSelection.ConnectionObjectID) = False Then
            strcurrentconnectionid = _reportSelection.ConnectionObjectID

            If ReportConstants.gobjConnectionMGR.GetConnectionObject(strcurrentconnectionid, pobjConnectionSetting) = True Then

                strcurrentdomainname = pobjConnectionSetting.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)
                strcurrentdcname = pobjConnectionSetting.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
                _connectedUserName = pobjConnectionSetting.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
                ' These enums are stored as text in the property store. With Option Strict Off,
                ' CType converts the text to the enum's numeric value.
                currentConnectOption = CType(pobjConnectionSetting.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption), ConnectionManager.ConnectionOption)
                currentDCNameInputOption = CType(pobjConnectionSetting.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCNameInputOption), DomainSelectionInfo.DcNameInputOption)
                pobjConnectionSetting = Nothing
            End If
        End If

        Dim objDomainSelectionDlg As New DomainSelectionInfo
        Dim frmConnectionManagerObject As New frmConnectionManager

        If objDomainSelectionDlg IsNot Nothing Then
            ' The Azure path uses its own connection manager. All tree nodes except the Azure one
            ' are removed, so the user can only manage tenants there.
            If CBool(gTaskSettings.IsAzureReport) = True Then
                Dim objfrmDomainURLSelection As New DomainSelectionInfo
                Dim frmConnectionManagerObjectForAzureAD As New frmConnectionManager
                frmConnectionManagerObjectForAzureAD.lblDescription.Text = String.Empty
                frmConnectionManagerObjectForAzureAD.lblDescription.Text = "Use this Configuration Settings to manage Azure AD through EVRENO. Click Add to add a new Azure AD Tenant. Select an Azure AD Tenant in the list to Edit/Delete connection and connect to Azure AD."
                frmConnectionManagerObjectForAzureAD.DomainSelectionObject = objfrmDomainURLSelection
                frmConnectionManagerObjectForAzureAD.TvwADReportConfiguration.Nodes.Remove(frmConnectionManagerObjectForAzureAD.TvwADReportConfiguration.Nodes.Item("ADReport"))
                frmConnectionManagerObjectForAzureAD.TvwADReportConfiguration.Nodes.Remove(frmConnectionManagerObjectForAzureAD.TvwADReportConfiguration.Nodes.Item("EMailSettings"))
                frmConnectionManagerObjectForAzureAD.TvwADReportConfiguration.Nodes.Remove(frmConnectionManagerObjectForAzureAD.TvwADReportConfiguration.Nodes.Item("ProfileManager"))
                frmConnectionManagerObjectForAzureAD.SelectedNode = "AzureADReport"
                frmConnectionManagerObjectForAzureAD.TvwADReportConfiguration.Select()
                frmConnectionManagerObjectForAzureAD.ShowDialog()
                ' An empty connected user means the dialog was closed without connecting. The
                ' method exits and leaves the server name and _azureSelection untouched.
                If String.IsNullOrEmpty(frmConnectionManagerObjectForAzureAD.AzureConnectedUser) = True Then
                    frmConnectionManagerObjectForAzureAD.Dispose()
                    Exit Sub
                End If
                txtServerName.Text = frmConnectionManagerObjectForAzureAD.AzureConnectedUser
                _azureSelection.TenantName = frmConnectionManagerObjectForAzureAD.AzureConnectedTenant
                _azureSelection.UserName = frmConnectionManagerObjectForAzureAD.AzureConnectedUser
                frmConnectionManagerObjectForAzureAD.Dispose()
                boolIsADdialoginitialized = True
                cmdNext.Enabled = True
            Else
                ' The domain path asks the dialog to resolve the NetBIOS name and validate the DC.
                ' It preselects the current connection and the DC row that matches the server box.
                objDomainSelectionDlg.ActionToPerform = DomainSelectionInfo.DomainSelectionAction.ActionTypeGetNETBIOSNameAndValidateDC
                objDomainSelectionDlg.ResetActionType = False
                frmConnectionManagerObject.DomainSelectionObject = objDomainSelectionDlg
                If String.IsNullOrEmpty(_reportSelection.ConnectionObjectID) = False Then
                    objDomainSelectionDlg.ConnectionObjectID = _reportSelection.ConnectionObjectID
                    frmConnectionManagerObject.AutoSelect = True
                    frmConnectionManagerObject.ConnectionID = _reportSelection.ConnectionObjectID
                End If
                frmConnectionManagerObject.SelectDCrowInGrid = txtServerName.Text
                frmConnectionManagerObject.TvwADReportConfiguration.Nodes.Remove(frmConnectionManagerObject.TvwADReportConfiguration.Nodes.Item("AzureADReport"))
                frmConnectionManagerObject.TvwADReportConfiguration.Nodes.Remove(frmConnectionManagerObject.TvwADReportConfiguration.Nodes.Item("EMailSettings"))
                frmConnectionManagerObject.TvwADReportConfiguration.Nodes.Remove(frmConnectionManagerObject.TvwADReportConfiguration.Nodes.Item("ProfileManager"))
                frmConnectionManagerObject.ShowDialog()
                ' Clears the My.Forms default instance, so a later use of the default form gets a
                ' new one.
                My.Forms.frmConnectionManager = Nothing
                frmConnectionManagerObject.Dispose()
                bConDetailsModified = False
                ' cmdNext is enabled whenever the dialog was not cancelled, even if the selection
                ' turns out to be invalid.
                If objDomainSelectionDlg.IsDialogCanceled = False Then
                    cmdNext.Enabled = True
                    If objDomainSelectionDlg.IsDomainSelectionValid = True Then
                        cmdNext.Enabled = True
                        boolIsADdialoginitialized = True
                        txtServerName.Text = objDomainSelectionDlg.DCName
                        If _reportSelection IsNot Nothing Then
                            If _reportSelection.DomainSelectionInfoObject IsNot Nothing Then
                                _reportSelection.DomainSelectionInfoObject = Nothing
                            End If
                            _reportSelection.DomainSelectionInfoObject = objDomainSelectionDlg
                            ' Checks stop at the first difference. Names are compared
                            ' case-insensitively, so DC01 and dc01 count as the same DC. The two
                            ' options are compared as enum values.
                            If (LCase(strcurrentdomainname) <> LCase(objDomainSelectionDlg.DomainName)) Then
                                bConDetailsModified = True
                            ElseIf (LCase(strcurrentdcname) <> LCase(objDomainSelectionDlg.DCName)) Then
                                bConDetailsModified = True
                            ElseIf (LCase(_connectedUserName) <> LCase(objDomainSelectionDlg.UserName)) Then
                                bConDetailsModified = True
                            ElseIf (currentConnectOption <> objDomainSelectionDlg.ConnectionOption) Then
                                bConDetailsModified = True
                            ElseIf (currentDCNameInputOption <> objDomainSelectionDlg.DCInputOption) Then
                                bConDetailsModified = True
                            End If
                        End If
                        ' A changed selection drops the old connection from the global manager and
                        ' creates a new one. The new ID and DC name are then stored in
                        ' _reportSelection. When nothing changed, the old ID is kept even though
                        ' the new selection object was stored.
                        If bConDetailsModified = True Then
                            ReportConstants.gobjConnectionMGR.RemoveConnection(strcurrentconnectionid)
                            ReportFunctions.InitializeConnectionObjectForCustomReport(objDomainSelectionDlg)
                            _reportSelection.ConnectionObjectID = objDomainSelectionDlg.ConnectionObjectID
                            _reportSelection.TargetServerName = objDomainSelectionDlg.DCName
                            boolIsADdialoginitialized = True

                        End If
                    End If
                End If
            End If
        End If
        objDomainSelectionDlg = Nothing
    End Sub


    ''' <summary>
    ''' Fills the ByRef outputs from the connection that _reportSelection points to. If there is no
    ''' ID, or the lookup fails, the outputs keep whatever values the caller passed in.
    ''' </summary>
    Private Sub ReadConnectionProperties(ByRef DomainName As String, ByRef DCName As String, ByRef DnsDCName As String, ByRef DCNameSelMethod As String, ByRef ConUserName As String, ByRef DCNameInput As String, ByRef UserPassword As String)

        Dim strConnectionID As String = _reportSelection.ConnectionObjectID
        Dim pobjConnectionSetting As ReportPropertyStore = Nothing

        If String.IsNullOrEmpty(strConnectionID) = False Then
            ' DCNameSelMethod is first used to hold the connection ID for the lookup. It is then
            ' overwritten with the connect option. If the lookup fails, it is left holding the
            ' connection ID.
            DCNameSelMethod = strConnectionID
            If ReportConstants.gobjConnectionMGR.GetConnectionObject(DCNameSelMethod, pobjConnectionSetting) = True Then

                DomainName = pobjConnectionSetting.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)
                DCName = pobjConnectionSetting.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)

                ConUserName = pobjConnectionSetting.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
                DCNameSelMethod = pobjConnectionSetting.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption)
                DCNameInput = pobjConnectionSetting.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCNameInputOption)
                DnsDCName = pobjConnectionSetting.GetInfo(ConnectionManager.ConnectionProperty.ConMgrPropertyDNSDCName)
                UserPassword = pobjConnectionSetting.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword)
                pobjConnectionSetting = Nothing
            End If
        End If
    End Sub


    ''' <summary>
    ''' Shows or hides the whole email section, including the email checkbox itself. Enabling is
    ''' handled separately, by UpdateEmailControlsEnabled.
    ''' </summary>
    Private Sub SetEmailControlsVisible(ByVal ReportType As Boolean)
        chkEmail.Visible = ReportType
        lblToAddress.Visible = ReportType
        NotesRichTextBox.Visible = ReportType
        CheckNameButton.Visible = ReportType
        cmdAdditionalEmailSettings.Visible = ReportType
        lblFileFormat.Visible = ReportType
        cboFileFormats.Visible = ReportType
        OptionCheckBox.Visible = ReportType

    End Sub

    ''' <summary>
    ''' Plain get and set over _connectionObjectId. It is separate from
    ''' _reportSelection.ConnectionObjectID, which the connect flow uses.
    ''' </summary>
    Public Property CurrentConnectionObjectID() As String
        Get
            Return _connectionObjectId
        End Get
        Set(ByVal value As String)
            _connectionObjectId = value
        End Set
    End Property


    Private Sub ConfirmClose(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Confirmation is asked only after the first step or once changes are made. A close with
        ' DialogResult OK never asks, so a finished wizard closes at once.
        If CurrentStep > 1 Or _isDirty = True Then
            If DialogResult <> System.Windows.Forms.DialogResult.OK Then
                ' DefaultButton2 makes No the default, so pressing Enter keeps the wizard open.
                ' Answering No cancels the close.
                If MsgBox("Are you sure you want to close the Power Export Wizard?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "EVRENO") = MsgBoxResult.No Then
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets cell colours and then highlights matches for the login text. An empty or whitespace
    ''' search still clears earlier highlights before it returns.
    ''' </summary>
    Private Sub InitializeReportGrid(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles findButton.Click
        RecipientsGrid.Focus()
        Dim UserSearch As ReportSearcher
        Dim grdReports As System.Windows.Forms.DataGridView = RecipientsGrid
        grdReports.DefaultCellStyle.BackColor = ReportConstants.CELL_DEFAULT_BACK_COLOR
        ReportFunctions.ClearGridDefaultBackColor(grdReports, ReportConstants.CELL_DEFAULT_BACK_COLOR)
        Dim UserToFind As String
        Dim i As Integer
        If Len(Trim(LoginTextBox.Text)) = 0 Then
            Exit Sub
        End If
        ' The search runs only when the grid has rows. It is given the trimmed login text.
        If grdReports.RowCount >= 1 Then

            UserToFind = Trim(LoginTextBox.Text)
            UserSearch = New ReportSearcher
            UserSearch.FindDataInReport(grdReports, UserToFind)
            UserSearch = Nothing
        End If

        ' Resets the checkbox column's colour after the search, so only the name columns stay
        ' highlighted.
        For i = 0 To RecipientsGrid.Rows.Count - 1
            grdReports.Rows(i).Cells(0).Style.BackColor = ReportConstants.CELL_DEFAULT_BACK_COLOR
        Next

    End Sub

    ''' <summary>
    ''' Toggles the row's checkbox by hand on a content click, then counts checked rows to keep the
    ''' select-all box in step. A Nothing cell value converts to False under late binding.
    ''' </summary>
    Private Sub OnReportCellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles RecipientsGrid.CellContentClick
        Dim intSelectedIndex As Integer = 0
        If e.ColumnIndex = 0 Then
            Dim ischecked As Boolean = RecipientsGrid.Rows(e.RowIndex).Cells(0).Value
            If ischecked = True Then
                RecipientsGrid.Rows(e.RowIndex).Cells(0).Value = False
            Else
                RecipientsGrid.Rows(e.RowIndex).Cells(0).Value = True
            End If

            Dim x As Integer
            For x = 0 To RecipientsGrid.Rows.Count - 1
                If RecipientsGrid.Rows(x).Cells(0).Value = True Then
                    intSelectedIndex = intSelectedIndex + 1
                End If
            Next
        End If
        ' The select-all handler is detached while the checkbox is set here. Otherwise its
        ' CheckedChanged would overwrite every row's box with the new state.
        RemoveHandler EnableScheduleCheckBox.CheckedChanged, AddressOf SelectAllUsersChanged
        ' A row click while select-all is checked clears select-all. Select-all is checked again
        ' only when the count equals the row count. For example, 4 rows with all 4 checked gives a
        ' match; clicks outside column 0 leave the count at 0.
        If EnableScheduleCheckBox.Checked = True Then
            EnableScheduleCheckBox.Checked = False
        ElseIf RecipientsGrid.Rows.Count = intSelectedIndex Then
            EnableScheduleCheckBox.Checked = True
        End If
        AddHandler EnableScheduleCheckBox.CheckedChanged, AddressOf SelectAllUsersChanged
    End Sub

    ''' <summary>
    ''' Sets every row's checkbox to the select-all state. Any programmatic change to
    ''' EnableScheduleCheckBox.Checked, such as in RefreshSearchResults, also lands here unless the
    ''' handler is detached first.
    ''' </summary>
    Private Sub SelectAllUsersChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableScheduleCheckBox.CheckedChanged
        If EnableScheduleCheckBox.Checked = True Then
            Dim i As Integer
            If RecipientsGrid.Rows.Count > 0 Then
                For i = 0 To RecipientsGrid.Rows.Count - 1
                    RecipientsGrid.Rows(i).Cells(0).Value = True
                Next
            End If
        ElseIf EnableScheduleCheckBox.Checked = False Then
            Dim i As Integer
            For i = 0 To RecipientsGrid.Rows.Count - 1
                RecipientsGrid.Rows(i).Cells(0).Value = False
            Next
        End If
    End Sub

    ' Lists the mailbox users of the connected tenant in the recipients grid. The search runs on a
    ' worker thread; AddUserRow adds each user and RefreshSearchResults ends the wait.
    Private Sub DisplayDialog()
        Dim objSearchThread As System.Threading.Thread

        ' Clears the grid and locks the controls while the search runs. RefreshSearchResults
        ' unlocks them when SearchCompleted fires.
        RecipientsGrid.Rows.Clear()
        RecipientsGrid.Enabled = False
        EnableScheduleCheckBox.Enabled = False
        PowerProgress.Visible = True
        CountLabel.Visible = True
        cmdNext.Enabled = False
        bkgSearch.User = ReportFunctions.AzureUserName
        ' Any mode other than Create is treated as editing an existing task.
        bkgSearch.IsEdit = (gTaskSettings.Mode <> "Create")
        bkgSearch.ISThreadStoped = False
        objSearchThread = New System.Threading.Thread(AddressOf bkgSearch.StartSearch)
        ' A background thread does not keep the process alive, so closing the app does not wait
        ' for the search to finish.
        objSearchThread.IsBackground = True
        objSearchThread.Start()
    End Sub

    ''' <summary>
    ''' SearchCompleted is raised on the worker thread. Invoke runs the refresh on the UI thread and
    ''' blocks the worker until it finishes.
    ''' </summary>
    Private Sub ScheduleUiRefresh() Handles bkgSearch.SearchCompleted
        Dim myInvoker As New RefreshDelegate(AddressOf RefreshSearchResults)
        Me.Invoke(myInvoker)
    End Sub

    ''' <summary>
    ''' Unlocks the grid and navigation and marks the search thread as stopped. Select-all is
    ''' checked only if the preselected list has as many entries as the grid has rows.
    ''' </summary>
    Private Sub RefreshSearchResults()
        PowerProgress.Visible = False
        CountLabel.Visible = False
        RecipientsGrid.Refresh()
        RecipientsGrid.Enabled = True
        bkgSearch.ISThreadStoped = True
        EnableScheduleCheckBox.Enabled = True
        cmdNext.Enabled = True
        If RecipientsGrid IsNot Nothing Then
            If ListofusersforPermissionreport Is Nothing Then
                ' If this changes Checked from True to False, SelectAllUsersChanged runs and
                ' clears every row's box, including preselected ones.
                EnableScheduleCheckBox.Checked = False
            ElseIf RecipientsGrid.Rows.Count = ListofusersforPermissionreport.Count Then
                EnableScheduleCheckBox.Checked = True
            Else
                EnableScheduleCheckBox.Checked = False
            End If

        Else
            EnableScheduleCheckBox.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Called on the worker thread for each result. Column 0 of the row is the display name and
    ''' column 1 the account name. Each row is added to the grid on the UI thread through Invoke.
    ''' </summary>
    Private Sub AddUserRow(ByVal LDAPUser As DataRow, ByVal useraddedinGroup As Boolean) Handles bkgSearch.ResultFound
        If LDAPUser IsNot Nothing Then
            ' Rows flagged as group members start checked only when their account name is already
            ' in ListofusersforPermissionreport. Other rows start checked only when select-all is
            ' on.
            If useraddedinGroup = True Then
                Dim myInvokerA As New AddUserDelegate(AddressOf AddUserToGrid)
                If ListofusersforPermissionreport IsNot Nothing AndAlso ListofusersforPermissionreport.Contains(LDAPUser(1)) = True Then
                    Me.Invoke(myInvokerA, True, LDAPUser(0), LDAPUser(1), useraddedinGroup)
                Else
                    Me.Invoke(myInvokerA, False, LDAPUser(0), LDAPUser(1), useraddedinGroup)
                End If
            Else
                Dim myInvokerB As New AddUserDelegate(AddressOf AddUserToGrid)
                If EnableScheduleCheckBox.Checked = True Then
                    Me.Invoke(myInvokerB, True, LDAPUser(0), LDAPUser(1), useraddedinGroup)
                Else
                    Me.Invoke(myInvokerB, False, LDAPUser(0), LDAPUser(1), useraddedinGroup)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selected rows that did not come from a group are appended to ListofusersforPermissionreport,
    ''' and the list is created on first use. Group rows are never appended, because their state was
    ''' decided from that list.
    ''' </summary>
    Private Sub AddUserToGrid(ByVal IsSelected As Boolean, ByVal DisplayName As String, ByVal sAMAccountName As String, ByVal userAddFromgroup As Boolean)

        If userAddFromgroup = True Then
        Else
            If IsSelected = True Then
                If ListofusersforPermissionreport Is Nothing Then
                    ListofusersforPermissionreport = New System.Collections.Generic.List(Of String)
                    ListofusersforPermissionreport.Add(sAMAccountName.ToString)
                Else
                    ListofusersforPermissionreport.Add(sAMAccountName.ToString)
                End If
            End If
        End If
        ' Cell order must match the grid's columns: checkbox, display name, account name. Other
        ' handlers read column 0 as the check state.
        RecipientsGrid.Rows.Add(IsSelected, DisplayName, sAMAccountName)


    End Sub


    ''' <summary>
    ''' Sets the date pickers from the chosen range. Only On and Between leave a picker editable.
    ''' Any unrecognised item disables both pickers and keeps their current values.
    ''' </summary>
    Private Sub OnDateRangeSelected(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FrequencyComboBox.SelectedIndexChanged
        Try
            If FrequencyComboBox.SelectedItem = "On" Then
                ' On is a single day, so the end date is copied from the start date and locked. A
                ' later change to the start picker does not update it here.
                EndDatePicker.Value = StartDatePicker.Value
                StartDatePicker.Enabled = True
                EndDatePicker.Enabled = False
            ElseIf FrequencyComboBox.SelectedItem = "Between" Then
                StartDatePicker.Enabled = True
                EndDatePicker.Enabled = True
            ElseIf FrequencyComboBox.SelectedItem = "Today" Then
                StartDatePicker.Value = Today
                EndDatePicker.Value = Today
                StartDatePicker.Enabled = False
                EndDatePicker.Enabled = False
            ElseIf FrequencyComboBox.SelectedItem = "Yesterday" Then
                StartDatePicker.Value = Today.AddDays(-1)
                EndDatePicker.Value = Today.AddDays(-1)
                StartDatePicker.Enabled = False
                EndDatePicker.Enabled = False
            ElseIf FrequencyComboBox.SelectedItem = "Last 7 Days" Then
                ' Goes back seven days from today. For example, today the 10th gives the 3rd
                ' through the 10th.
                StartDatePicker.Value = Today.AddDays(-7)
                EndDatePicker.Value = Today
                StartDatePicker.Enabled = False
                EndDatePicker.Enabled = False
            ElseIf FrequencyComboBox.SelectedItem = "This Week" Then
                Dim DayOfWeek As DayOfWeek = DayOfWeek.Sunday
                Dim date1 As Date = Date.Today
                Dim date2 As Date = Date.Today

                ' Walks back to the most recent Sunday, which is today if today is Sunday. For
                ' example, Wednesday the 10th gives Sunday the 7th.
                While date1.DayOfWeek <> DayOfWeek

                    date1 = date1.AddDays(-1)
                End While
                StartDatePicker.Value = date1
                EndDatePicker.Value = Today
                StartDatePicker.Enabled = False
                EndDatePicker.Enabled = False
            ElseIf FrequencyComboBox.SelectedItem = "Last Week" Then
                Dim DayOfWeek As DayOfWeek = DayOfWeek.Sunday
                Dim date1 As Date = Date.Today
                Dim date2 As Date = Date.Today

                While date1.DayOfWeek <> DayOfWeek

                    date1 = date1.AddDays(-1)
                End While
                ' Uses this week's Sunday to find the full week before it. With Sunday the 7th,
                ' the range is Sunday the 31st or so of the week before through Saturday the 6th.
                StartDatePicker.Value = date1.AddDays(-7)
                EndDatePicker.Value = date1.AddDays(-1)
                StartDatePicker.Enabled = False
                EndDatePicker.Enabled = False
            ElseIf FrequencyComboBox.SelectedItem = "This Month" Then

                ' Starts on the 1st of the current month and ends today.
                Dim MonthStart As New Date(Date.Now.Year, Date.Now.Month, 1)
                Dim MonthEnd As Date = Date.Today

                StartDatePicker.Value = MonthStart
                EndDatePicker.Value = Today
                StartDatePicker.Enabled = False
                EndDatePicker.Enabled = False
            ElseIf FrequencyComboBox.SelectedItem = "Last Month" Then

                Dim MonthStart As New Date(Date.Now.Year, Date.Now.Month, 1)
                Dim MonthEnd As Date
                ' AddMonths(-1) also crosses the year, so January gives December of the year
                ' before. DaysInMonth gives the last day, such as 28 or 29 for February.
                MonthStart = MonthStart.AddMonths(-1)
                MonthEnd = New Date(MonthStart.Year, MonthStart.Month, Date.DaysInMonth(MonthStart.Year, MonthStart.Month))
                StartDatePicker.Value = MonthStart
                EndDatePicker.Value = MonthEnd
                StartDatePicker.Enabled = False
                EndDatePicker.Enabled = False
            Else
                StartDatePicker.Enabled = False
                EndDatePicker.Enabled = False
            End If
        Catch ex As Exception
            ' Failures, such as a value outside a picker's Min and Max range, are logged and not
            ' shown. The pickers keep whatever values were already set.
            StartupHelpers.WriteToLog("frmPowerExport", "Day_Selection", ex.Message, 0, "", "")
        End Try
    End Sub

End Class
End Namespace
