' Drives a multi-step Power Export wizard form. On load it resets its change flags, titles the
' window by report type and loads the task's saved export settings from a local ADO database
' before stepping forward through OnNextClicked. Schedule controls, day check boxes, date pickers
' and the Advanced and Months dialogs all funnel into UpdateSummaryLabel, so the schedule
' description is rebuilt after each change. Export and e-mail settings move between a
' ReportExportSettings object and the controls: ApplyExportSettings writes them into the controls
' and CollectExportSettings reads them back. The chosen file format lives in _exportFormat, which
' is set by the format radio buttons according to their TabIndex.
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports EVRENOManager60
Imports EVRENOManager60.Support.Common
Imports Microsoft.VisualBasic.Compatibility.VB6

Namespace Reporting
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds a fixed five-column, read-only, single-row-select grid. The text of the second
    ''' column's heading is the only part that varies, and it depends on whether the task is an
    ''' Azure report.
    ''' </summary>
    Private Sub InitializeSummaryGrid()
        With grdSummary
            ' Runs before the layout below, so the five columns defined here are applied to the
            ' emptied grid each time this is called.
            ClearDataGridViewContents(grdSummary)

            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            ' Fill column sizing, AllCells row sizing and wrapping work together: the columns
            ' share the grid width, long folder paths or addresses wrap, and rows grow taller to
            ' fit them.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
            .ReadOnly = True
            .DefaultCellStyle.WrapMode = DataGridViewTriState.[True]
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' Setting ColumnCount creates columns indexed 0 to 4, which the header assignments
            ' below rely on.
            .ColumnCount = 5

            .Columns.Item(0).HeaderText = "Report Name"
            If gTaskSettings.IsAzureReport Then
                .Columns.Item(1).HeaderText = "User Name"
            Else
                .Columns.Item(1).HeaderText = "DC Name"
            End If

            .Columns.Item(2).HeaderText = "Export As"
            .Columns.Item(3).HeaderText = "Export Folder"
            .Columns.Item(4).HeaderText = "E-mail"

            ' Sorting is turned off on every column, so rows stay in the order they were added.
            For Each Col As DataGridViewColumn In grdSummary.Columns
                Col.SortMode = DataGridViewColumnSortMode.NotSortable
            Next


        End With
    End Sub

    ''' <summary>
    ''' Each schedule control's change event ends in UpdateSummaryLabel, so the summary text is
    ''' rebuilt from the current control values.
    ''' </summary>
    Private Sub HandleRefreshRequested(sender As Object, e As System.EventArgs) Handles cboday.SelectedIndexChanged
        Call UpdateSummaryLabel()
    End Sub

    Private Sub HandleUpdateRequested(sender As Object, e As System.EventArgs) Handles WeekComboBox.SelectedIndexChanged
        Call UpdateSummaryLabel()
    End Sub

    Private Sub HandleIdleEvent(sender As Object, e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Re-evaluates whether the Next button may be enabled after a dependent control changes.
    ''' </summary>
    Private Sub HandleDependentRefresh(sender As Object, e As System.EventArgs)
        Call UpdateNextButtonState()
    End Sub

    ''' <summary>
    ''' A single checked flag drives every export-related control, so unchecking Export disables the
    ''' path, browse, format and time-stamp folder controls together.
    ''' </summary>
    Private Sub HandleExportCheckChanged(sender As Object, e As System.EventArgs) Handles ChkExport.CheckStateChanged
        Dim Cntrls As Boolean

        Cntrls = ChkExport.CheckState = CheckState.Checked

        lblExportPath.Enabled = Cntrls
        lblExportType.Enabled = Cntrls
        CmdBrowse.Enabled = Cntrls
        txtExportPath.Enabled = Cntrls
        HelpButton.Enabled = Cntrls

        ' IIf evaluates both colour conversions and returns an Object, which FromOle turns back
        ' into a Color. When enabled, the path box gets the window colour; when disabled, it gets
        ' the control colour.
        txtExportPath.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(Cntrls, _
                                                                              System.Drawing.ColorTranslator.ToOle(SystemColors.Window), System.Drawing.ColorTranslator.ToOle(SystemColors.Control)))

        WeeklyOption.Enabled = Cntrls
        MonthlyOption.Enabled = Cntrls
        DailyOption.Enabled = Cntrls

        chkExportToTimeStampFolder.Enabled = Cntrls
    End Sub

    Private Sub HandlePendingEvent(sender As Object, e As System.EventArgs)

    End Sub


    ''' <summary>
    ''' On Error Resume Next ignores any failure from showing the dialog, and the path text is left
    ''' as it was. The path changes only when the user confirms with OK.
    ''' </summary>
    Private Sub BrowseExportFolder(sender As Object, e As System.EventArgs) Handles CmdBrowse.Click
        On Error Resume Next
        If FolderDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtExportPath.Text = FolderDialog.SelectedPath
        End If

    End Sub

    Private Sub HandleSpacerEvent(sender As Object, e As System.EventArgs)


    End Sub


    ''' <summary>
    ''' Shared by all three format radios. sender is used late-bound, so Checked and TabIndex are
    ''' read at run time. Only the radio that becomes checked acts, so the CheckedChanged raised by
    ''' the radio being unchecked does not overwrite the format. For example, a radio with TabIndex
    ''' 21 sets "CSV". A TabIndex outside 20 to 22 leaves _exportFormat unchanged.
    ''' </summary>
    Private Sub SetExportFormatFromRadio(sender As Object, e As System.EventArgs) Handles DailyOption.CheckedChanged, WeeklyOption.CheckedChanged, MonthlyOption.CheckedChanged
        Dim Index As Short

        If sender.Checked Then
            Index = sender.TabIndex
            Select Case Index
                Case 20
                    _exportFormat = "HTML"
                Case 21
                    _exportFormat = "CSV"
                Case 22
                    _exportFormat = "XLSX"
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Copies control state into the caller's settings object. It needs an item selected in
    ''' cboFileFormats, because Items.Item is indexed by SelectedIndex and an index of -1 throws.
    ''' </summary>
    Private Sub CollectExportSettings(ByRef ExportSetting As ReportExportSettings)
        With ExportSetting
            .ExportReport = ChkExport.CheckState = CheckState.Checked
            .ExportPath = txtExportPath.Text
            .ExportFormat = _exportFormat
            .ExportToTimeStampFolder = chkExportToTimeStampFolder.CheckState = CheckState.Checked
            .EmailReport = chkEmail.CheckState = CheckState.Checked
            .EMailAttachFormat = cboFileFormats.Items.Item(cboFileFormats.SelectedIndex)

            .EMailCanCompress = OptionCheckBox.CheckState = CheckState.Checked

            ' When GetAndValidateEmailAddress returns False for the text in NotesRichTextBox, the
            ' recipient is stored as an empty string.
            If Not GetAndValidateEmailAddress(NotesRichTextBox, .EMailToAddress) Then
                .EMailToAddress = ""

            End If
        End With
    End Sub

    ''' <summary>
    ''' Inverse of CollectExportSettings: pushes a settings object into the controls, then makes
    ''' sure the dependent enabled states match.
    ''' </summary>
    Private Sub ApplyExportSettings(ByRef ExportSetting As ReportExportSettings)
        With ExportSetting
            ChkExport.CheckState = IIf(.ExportReport, CheckState.Checked, CheckState.Unchecked)

            chkEmail.CheckState = IIf(.EmailReport, CheckState.Checked, CheckState.Unchecked)
            txtExportPath.Text = ExportSetting.ExportPath

            ' Checking a radio raises CheckedChanged, which runs SetExportFormatFromRadio and sets
            ' _exportFormat from that radio's TabIndex. An unrecognised format leaves the radios
            ' and _exportFormat as they were.
            Select Case ExportSetting.ExportFormat
                Case "HTML"
                    WeeklyOption.Checked = True
                Case "CSV"
                    MonthlyOption.Checked = True
                Case "XLSX"
                    DailyOption.Checked = True

            End Select

            ' CheckStateChanged fires only when the state actually changes. If the box was already
            ' unchecked, no event ran, so the handler is called directly to disable the export
            ' controls.
            If ChkExport.CheckState = CheckState.Unchecked Then
                Call HandleExportCheckChanged(ChkExport, New System.EventArgs())
            End If


            chkExportToTimeStampFolder.CheckState = IIf(ExportSetting.ExportToTimeStampFolder, CheckState.Checked, CheckState.Unchecked)

            NotesRichTextBox.Text = .EMailToAddress
            cboFileFormats.SelectedItem = .EMailAttachFormat

            OptionCheckBox.Checked = .EMailCanCompress

            ' Only in Create mode, and only when the SMTP server or the sender address is empty,
            ' both are filled from ServerSettings.XML. Values that are already present are kept.
            If gTaskSettings.Mode = "Create" Then
                ' Updates email configuration related parameters
                If String.IsNullOrEmpty(.SMTPServerName) OrElse _
                   String.IsNullOrEmpty(.EMailFromAddress) Then
                    GetSMTPServerSettingsFromXML(ApplicationSettingsPath("ServerSettings.XML"), .SMTPServerName, .EMailFromAddress)
                End If

            End If

            ' Same reasoning as for the export box: an e-mail box that was already unchecked
            ' raised no event, so the e-mail controls are disabled explicitly.
            If chkEmail.CheckState = CheckState.Unchecked Then
                UpdateEmailControlsEnabled(chkEmail, New System.EventArgs())
            End If
        End With
    End Sub


    ''' <summary>
    ''' Schedule indexes 0 to 3 each show their own panel, index 6 shows fraScheduleInfo4, and
    ''' indexes 4 and 5 show no panel. The run date and Advanced button are enabled only for 0 to 3.
    ''' With SelectedIndex -1 every panel is hidden and the enabled states are left untouched.
    ''' </summary>
    Private Sub UpdateScheduleInfoPanels(sender As Object, e As System.EventArgs) Handles cboScheduleTask.SelectedIndexChanged
        Try
            fraScheduleInfo0.Visible = (cboScheduleTask.SelectedIndex = 0)
            fraScheduleInfo1.Visible = (cboScheduleTask.SelectedIndex = 1)
            fraScheduleInfo2.Visible = (cboScheduleTask.SelectedIndex = 2)
            fraScheduleInfo3.Visible = (cboScheduleTask.SelectedIndex = 3)
            fraScheduleInfo4.Visible = (cboScheduleTask.SelectedIndex = 6)

            Select Case cboScheduleTask.SelectedIndex
                Case 0, 1, 2, 3
                    RunDatePicker.Enabled = True
                    cmdAdvanced.Enabled = True
                Case 4, 5, 6
                    RunDatePicker.Enabled = False
                    cmdAdvanced.Enabled = False
            End Select

            Call UpdateSummaryLabel()
        Catch ex As Exception
            ' Entering the Catch block fills the Err object, so Err.Number and Err.Description
            ' describe the caught exception.
            WriteToLog(Err.Number, Err.Description, _
                               "frmPowerExport", "cboScheduleTask-SelectedIndexChanged", "")
        End Try


    End Sub

    ''' <summary>
    ''' Any of the seven day check boxes changing rebuilds the schedule summary.
    ''' </summary>
    Private Sub HandleReloadRequested(sender As Object, e As System.EventArgs) Handles chkday1.CheckStateChanged, chkday2.CheckStateChanged, _
                      chkday3.CheckStateChanged, chkday4.CheckStateChanged, _
                      chkday5.CheckStateChanged, chkday6.CheckStateChanged, chkday0.CheckStateChanged

        Call UpdateSummaryLabel()
    End Sub


    ''' <summary>
    ''' Passes ProfileCredentials to the Advanced dialog. Setting the default instance to Nothing
    ''' afterwards disposes it, so the next use creates a fresh form.
    ''' </summary>
    Private Sub OpenAdvancedOptions(sender As Object, e As System.EventArgs) Handles cmdAdvanced.Click

        My.Forms.frmAdvanced.gAdvTaskInfo = ProfileCredentials
        My.Forms.frmAdvanced.ShowDialog()
        My.Forms.frmAdvanced = Nothing


        Call UpdateSummaryLabel()

    End Sub


    ''' <summary>
    ''' Lists checked leaf reports by node Name, walking only two levels: top-level nodes and their
    ''' direct children. A checked node that has children is not added, and grandchildren are never
    ''' visited.
    ''' </summary>
    Private Sub LoadCheckedReports()
        Dim Node As System.Windows.Forms.TreeNode
        Dim ChildNode As System.Windows.Forms.TreeNode
        Dim Instance As Short
        Dim ChildInstance As Short

        cboReports.Items.Clear()

        For Instance = 0 To tvwReports.Nodes.Count - 1
            Node = tvwReports.Nodes.Item(Instance)
            If Node.GetNodeCount(False) = 0 And Node.Checked Then
                cboReports.Items.Add(Node.Name)
            End If

            For ChildInstance = 0 To Node.GetNodeCount(False) - 1
                ChildNode = Node.Nodes.Item(ChildInstance)
                If ChildNode.GetNodeCount(False) = 0 And ChildNode.Checked Then
                    cboReports.Items.Add(ChildNode.Name)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Unlike the Advanced dialog, the default instance is not reset here, so the same month
    ''' selection form is reused on the next click.
    ''' </summary>
    Private Sub OpenMonthSelection(sender As Object, e As System.EventArgs) Handles cmdMonths.Click
        My.Forms.MonthSelectionForm.gTaskMonthsSel = ProfileCredentials
        My.Forms.MonthSelectionForm.ShowDialog()

        Call UpdateSummaryLabel()
    End Sub

    ''' <summary>
    ''' Opens the password dialog seeded with the current password. ProfileCredentials.Password is
    ''' replaced only when the dialog returns OK.
    ''' </summary>
    Private Sub ChangePassword(sender As Object, e As System.EventArgs) Handles cmdSetpassword.Click

        Dim SetPassword As New PasswordForm(PasswordForm.FormMode.FrmPowerExport)
        Dim SetPasswordResult As System.Windows.Forms.DialogResult


        SetPassword.AuthInfo = ProfileCredentials.Password

        With SetPassword

            .StartPosition = FormStartPosition.Manual

            ' Places the dialog under the scheduled-task label. For example, with form Top 100,
            ' label Top 40, label Height 20 and banner Height 60, the dialog Top is 100+40+20+60+5
            ' = 225.
            .Top = Me.Top + lblScheduledTask.Top + lblScheduledTask.Height + fraBanner.Height + 5
            .Left = Me.Left + lblScheduledTask.Left

            SetPasswordResult = .ShowDialog()

        End With

        If SetPasswordResult = Windows.Forms.DialogResult.OK Then
            ProfileCredentials.Password = SetPassword.txtPassword.Text
        End If


    End Sub

    Private Sub HandleStepRefresh(sender As Object, e As System.EventArgs) Handles DtpOnce.ValueChanged
        Call UpdateSummaryLabel()
    End Sub

    ''' <summary>
    ''' Changing the run date also refreshes the summary.
    ''' </summary>
    Private Sub HandleNavigationRefresh(sender As Object, e As System.EventArgs) Handles RunDatePicker.ValueChanged
        Call UpdateSummaryLabel()
    End Sub

    Private Sub LoadPrinterList()

        Try
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, _
            "frmPowerExport", "Loading list of Printers", "")

            Exit Sub
        End Try

    End Sub


    ''' <summary>
    ''' Activated fires every time the form regains focus, so _isActivated limits this check to the
    ''' first activation. Refresh paints the form before the message box appears. A ReportType of -1
    ''' closes the wizard.
    ''' </summary>
    Private Sub ValidateReportTypeOnLoad(sender As Object, e As System.EventArgs) Handles Me.Activated

        If _isActivated Then Exit Sub

        _isActivated = True

        Me.Refresh()

        If gTaskSettings.ReportType = -1 Then
            MsgBox("Invalid report type.", MsgBoxStyle.Exclamation, "EVRENO")
            Me.Close()
            Exit Sub
        End If


    End Sub

    ''' <summary>
    ''' Order matters: flags and title are set first, then the saved settings are loaded, and only
    ''' then is OnNextClicked called to leave step 0. The licence check runs last so the e-mail
    ''' controls' visibility is set after the rest of the setup.
    ''' </summary>
    Private Sub InitializeWizardForm(sender As Object, e As System.EventArgs) Handles MyBase.Load

        TotalSteps = 6
        _isProcessing = False

        Picture1.BackColor = fraBanner.BackColor

        ' The day spinner ranges from 1 to 32767, the largest Short value.
        UDDay.Minimum = 1
        UDDay.Maximum = 32767

        _exportSettings = New ReportExportSettings
        _reportsLoaded = False

        _criteriaChanged = False

        _scheduleChanged = False
        _exportChanged = False
        _emailChanged = False
        _optionsChanged = False
        _isActivated = False

        ValidateTaskName = False
        DeliveryRequired = False
        _azureMode = False


        ' Starting at step 0 makes the label read "Step 0 of 6" until OnNextClicked advances it.
        CurrentStep = 0

        lblInfo.Text = "Step " & CurrentStep & " of " & TotalSteps
        ' Converts lblInfo's right edge to twips, adds 10 twips and converts back, placing
        ' lblAction just right of lblInfo. At 96 DPI, 15 twips make a pixel, so the gap is under
        ' one pixel.
        lblAction.Left = TwipsToPixelsX(PixelsToTwipsX(lblInfo.Left) + PixelsToTwipsX(lblInfo.Width) + 10)

        Call UpdateActionLabel()

        Call UpdateDescriptionLabel()

        cmdBack.Text = "<&Back"
        cmdClose.Text = "Cancel"
        cmdNext.Text = "OK"

        cmdNext.Enabled = False
        cmdBack.Enabled = False

        ' Outside Create mode the task name is fixed: it is shown read-only and is also appended
        ' to the title below.
        If gTaskSettings.Mode <> "Create" Then
            TxtTaskName.ReadOnly = True
            TxtTaskName.Text = gTaskSettings.TaskName
        End If

        If gTaskSettings.IsAzureReport Then

            If gTaskSettings.ReportType = ReportTypeEnum.AzureUserReport Then
                Me.Text = "Power Export - User Reports"
            ElseIf gTaskSettings.ReportType = ReportTypeEnum.AzureGroupReport Then
                Me.Text = "Power Export - Group reports"
            ElseIf gTaskSettings.ReportType = ReportTypeEnum.AzureContactReport Then
                Me.Text = "Power Export - contact reports"
            ElseIf gTaskSettings.ReportType = ReportTypeEnum.AzureDomainReport Then
                Me.Text = "Power Export - Domain reports"
            ElseIf gTaskSettings.ReportType = ReportTypeEnum.AzureRolesReport Then
                Me.Text = "Power Export - Role reports"
            ElseIf gTaskSettings.ReportType = ReportTypeEnum.AzureTenantInfoReport Then
                Me.Text = "Power Export - Tenant reports"
            ElseIf gTaskSettings.ReportType = ReportTypeEnum.AzureAuditLogReport Then
                Me.Text = "Power Export - Audit Log reports"
            End If
        Else
            If gTaskSettings.ReportType = ReportTypeEnum.ReportTypeObjectReport Then
                Me.Text = "Power Export - Object Reports"
            ElseIf gTaskSettings.ReportType = ReportTypeEnum.ReportTypeObjectBasedCustomReport Then
                Me.Text = "Power Export - Custom Reports"
            ElseIf gTaskSettings.ReportType = ReportTypeEnum.ReportTypeObjectBasedForestReport Then
                Me.Text = "Power Export - Forest Reports"
            ElseIf gTaskSettings.ReportType = ReportTypeEnum.ReportTypeObjectBasedPermissionsReport Then
                Me.Text = "Power Export - Permissions Reports"
            ElseIf gTaskSettings.ReportType = ReportTypeEnum.ReportTypeObjectBasedADSummary Then
                Me.Text = "Power Export - AD Summary Reports"
            ElseIf gTaskSettings.ReportType = ReportTypeEnum.ReportTypeObjectQuickReports Then
                Me.Text = "Power Export - Quick Reports"
            ElseIf gTaskSettings.ReportType = ReportTypeEnum.ReportTypeCustomLDAPQueries Then
                Me.Text = "Power Export - Custom LDAP Queries"
            ElseIf gTaskSettings.ReportType = ReportTypeEnum.ReportTypeTerminalServicesReport Then
                ' Terminal Services reports are shown as a flat tree with icons and no check
                ' boxes, and the report-type label gets a fixed position.
                Me.Text = "Power Export - Terminal Services Reports"
                tvwReports.ShowLines = False
                tvwReports.ShowPlusMinus = False
                tvwReports.CheckBoxes = False
                tvwReports.ImageList = My.Forms.MainForm.img16by16
                lblReportType.AutoSize = False
                lblReportType.Location = New System.Drawing.Point(462, 6)
            ElseIf gTaskSettings.ReportType = ReportTypeEnum.ReportTypeObjectBasedBuiltinReport Then
                ' Built-in object reports keep the ordinary checked tree. Other built-in kinds
                ' drop check boxes and use _reportInfo, loaded from the saved task when editing or
                ' filled with defaults when creating, with a new container cache in both cases.
                If ReportObjectKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                    Me.Text = "Power Export - Built-in Object Reports"
                Else
                    tvwReports.CheckBoxes = False
                    _reportInfo = New BuiltinSecurityReportSelInfo

                    If gTaskSettings.Mode <> "Create" Then
                        Call GetReportItemObject(gTaskSettings.TaskName, _reportInfo)
                        _containerManager = New ContainerInfoCache
                        Call InitializeContainerInfoManager()
                    Else
                        Call InitializeItemWithDefaults(_reportInfo)
                        _containerManager = New ContainerInfoCache
                    End If

                    With _reportInfo
                        ' Nine default field names are set on the security report info.
                        .DefaultFieldNames = New Object() {"Name" _
                                                        , "Object Name" _
                                                        , "Object Type" _
                                                        , "Owner" _
                                                        , "Fully qualified domain name of object" _
                                                        , "Type" _
                                                        , "Permissions" _
                                                        , "Inherited" _
                                                        , "Apply To"}
                    End With

                    Me.Text = "Power Export - Built-in Security Reports"
                End If

            End If

        End If

        If gTaskSettings.Mode <> "Create" Then
            Me.Text = Me.Text & " (" & gTaskSettings.TaskName & ")"
        End If

        ' Loads saved settings for the trimmed task name. A blank name leaves the freshly
        ' initialised defaults in place.
        Call LoadExportSettingsFromDb(Trim(TxtTaskName.Text))

        Call OnNextClicked(cmdNext, New System.EventArgs())

        My.Forms.MainForm.sbrMain.Items("msg").Text = ""


        ' Standard licences hide the e-mail controls, and every other licence type shows them.
        If gLicenseTypeValue = LicenseTypeEnum.LicenseTypeStandard Then
            SetEmailControlsVisible(False)
        Else
            SetEmailControlsVisible(True)
        End If


    End Sub

    ''' <summary>
    ''' Resets _exportSettings and then reads the one row for the task from tblExportSettings.
    ''' Numeric flags treat 0 as False and any other value as True, while the time-stamp folder flag
    ''' is True only for the text "Yes".
    ''' </summary>
    Private Sub LoadExportSettingsFromDb(ByRef sTaskName As String)
        On Error GoTo LoadExportSettingsFromDB_Error

        Dim oConnection As Object = Nothing
        Dim oRecordSet As Object = Nothing
        Dim bClosed As Boolean

        _exportSettings.Initialize()

        ' A blank task name returns before any connection object is created, so the exit block is
        ' not reached and the defaults stand.
        If Len(Trim(sTaskName)) = 0 Then Exit Sub
        oConnection = CreateObject("ADODB.Connection")

        If OpenConnection(oConnection, CurrentPath("EVRENOTmpScheduleInfo.ark")) Then
            oRecordSet = CreateObject("ADODB.Recordset")

            If OpenRecordSet(oRecordSet, "SELECT * From tblExportSettings Where [Task Name] = " & Quotes(sTaskName), oConnection, ReportConstants.CursorType.adOpenDynamic, _
                             ReportConstants.LockType.adLockPessimistic, ReportConstants.CursorLocation.adUseServer, True) Then

                ' When no row matches, the initialised defaults are kept.
                If Not oRecordSet.EOF Then


                    With _exportSettings

                        If oRecordSet("Export").Value = 0 Then
                            .ExportReport = False
                        Else
                            .ExportReport = True
                        End If

                        If oRecordSet("Print").Value = 0 Then
                            .PrintReport = False
                        Else
                            .PrintReport = True
                        End If

                        .ExportPath = oRecordSet("Export Path").Value
                        .ExportFormat = oRecordSet("Export Format").Value
                        ' Nvl turns a null printer field into an empty string, whereas the other
                        ' fields are assigned straight from the record.
                        .PrinterName = Nvl(oRecordSet("Printer").Value, "")

                        If oRecordSet("Create time stamp folder").Value = "Yes" Then
                            .ExportToTimeStampFolder = True
                        Else
                            .ExportToTimeStampFolder = False
                        End If

                        '==================
                        'Email Settings
                        '==================
                        If oRecordSet("E-mail").Value = 0 Then
                            .EmailReport = False
                        Else
                            .EmailReport = True
                        End If


                        .EMailAttachFormat = oRecordSet("E-mail Format").Value

                        .EMailToAddress = oRecordSet("To Address").Value
                        .EMailFromAddress = oRecordSet("From Address").Value
                        .EMailSubjectText = oRecordSet("Mail Subject").Value
                        .EMailBodyText = oRecordSet("Mail Body Text").Value

                        .SMTPServerName = oRecordSet("SMTP Server").Value
                        .EMailCanCompress = oRecordSet("Is Zip Format").Value

                    End With

                End If
                bClosed = True

                CloseRecordset(oRecordSet, bClosed)
            End If
        End If


' This block runs on success and after an error, so the recordset and connection are released on
' both paths.
LoadExportSettingsFromDB_Exit:

        If oRecordSet IsNot Nothing Then
            bClosed = True

            CloseRecordset(oRecordSet, bClosed)
        End If
        If oConnection IsNot Nothing Then
            CloseConnection(oConnection)
        End If

        Exit Sub

LoadExportSettingsFromDB_Error:

        WriteToLog(Err.Number, Err.Description, _
       "frmPowerExport", "LoadExportSettingsFromDB", "")

        ' Resuming at the exit label after logging runs the cleanup, and the sub returns without
        ' raising the error to the caller.
        Resume LoadExportSettingsFromDB_Exit

    End Sub

End Class
End Namespace
