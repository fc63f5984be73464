Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Linq
Imports System.Windows.Forms
Imports System.IO

Imports Pelvera.Windows.Management
Imports Pelvera.Windows.Application.UI
Imports EVRENOManager60.Support
Imports EVRENOManager60.Support.ProfileManagerBase
Imports EVRENO
Namespace Reporting
Partial Class frmConnectionManager

    ''' <summary>
    ''' Rebuilds AzureConnectionMGREntries from scratch out of the Azure grid, one table row per
    ''' grid row. The add, edit and delete paths call it, and so does FormClosed, so the table that
    ''' is written to XML always matches what the grid shows at that moment.
    ''' </summary>
    Public Sub UpdateAzureConnectionMGREntries()

        Dim tblConnectionMGREntrieTable As New DataTable("ConnectionMGRSettingsTable")
        Dim tblRowConnectionMGREntrie As DataRow
        Dim i As Integer
        i = 0

        Try


            ' The loop below fills items 0 to 3 by position, so the table must have at least four
            ' columns once this call has set it up.
            ReportFunctions.SetReportHeader("AzureConnectionMGR Settings", tblConnectionMGREntrieTable)

            For i = 0 To AzuredgvConnectionManager.RowCount - 1

                tblRowConnectionMGREntrie = tblConnectionMGREntrieTable.NewRow

                ' Cells are copied by index in grid order (0 tenant, 1 user, 2 description, 3
                ' status), the same order InitializeAzureGrid creates and
                ' AzureLoadGridfromConnectionMGREntries reads back.
                tblRowConnectionMGREntrie.Item(0) = AzuredgvConnectionManager.Rows(i).Cells(0).Value
                tblRowConnectionMGREntrie.Item(1) = AzuredgvConnectionManager.Rows(i).Cells(1).Value
                tblRowConnectionMGREntrie.Item(2) = AzuredgvConnectionManager.Rows(i).Cells(2).Value
                tblRowConnectionMGREntrie.Item(3) = AzuredgvConnectionManager.Rows(i).Cells(3).Value
                tblConnectionMGREntrieTable.Rows.Add(tblRowConnectionMGREntrie)

            Next

            ' The property is replaced only after every row has been copied. An exception inside
            ' the loop jumps to the Catch and leaves the previous table in place.
            AzureConnectionMGREntries = tblConnectionMGREntrieTable
            ' With no rows there is nothing to connect to, edit or delete, so those buttons are
            ' turned off. Adding any row turns them back on.
            If AzuredgvConnectionManager.RowCount = 0 Then
                ctrAzureEnableDisableGridConnectionButtons(False)
            Else
                ctrAzureEnableDisableGridConnectionButtons(True)
            End If


        Catch ex As Exception

            ' The exception is only logged, through the legacy Err object, and is not rethrown, so
            ' callers carry on with whatever table was last stored.
            StartupHelpers.WriteToLog(Err.Number, Err.Description, FORM_MODULE_NAME, "UpdateConnectionMGREntries", "")

        End Try


    End Sub

    ''' <summary>
    ''' WizardMode must be set on the shared FrmTenant before the shared handler shows it. The
    ''' original sender, the Add button, is passed through so the handler picks the add branch by
    ''' its Name.
    ''' </summary>
    Private Sub cmdAzureAddServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAzureAddServer.Click

        objClass.WizardMode = "Add"
        cmdAzureServerAddorUpdateorView_Click(sender, New EventArgs())

    End Sub

    ''' <summary>
    ''' Shared handler for the Azure toolbar. It branches on the sender's Name, so sender must be
    ''' one of the Azure ToolStripButtons. The cast sits outside the Try, so any other sender type
    ''' throws to the caller.
    ''' </summary>
    Private Sub cmdAzureServerAddorUpdateorView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim objSender As ToolStripButton
        objSender = CType(sender, ToolStripButton)
        Dim objDomainSelectionInfo As New DomainSelectionInfo
        ' Index of the grid row to write into. It stays -1 to mean "append a new row" unless a
        ' duplicate is found and the user agrees to overwrite it.
        Dim iTypeofAction As Integer = -1
        Dim UserName As String = Nothing
        Dim TenantName As String = Nothing
        Dim Description As String = Nothing
        Try


            Dim objResponse As System.Windows.Forms.DialogResult
            Dim Rowindex As Integer
            Dim strNodeName As String = objSender.Name
            If strNodeName = cmdAzureAddServer.Name OrElse strNodeName = cmdAzureEditServer.Name Then

                If objSender.Name = cmdAzureAddServer.Name Then
                    ' Hands the dialog the lowercase name of every tenant already in the grid. The
                    ' list starts empty on each Add because objClass is replaced with a new
                    ' FrmTenant after the dialog below.
                    If AzuredgvConnectionManager.Rows.Count > 0 Then
                        For i_tempvar As Integer = 0 To AzuredgvConnectionManager.RowCount - 1

                            objClass.ListofTenantName.Add(AzuredgvConnectionManager.Rows(i_tempvar).Cells(0).Value.ToString().ToLowerInvariant())

                        Next

                    End If
                    ' Shown modally, so the code below runs only after the dialog has closed.
                    ' Processstate decides whether the entered values are used at all.
                    objClass.ShowDialog()
                    If objClass.Processstate Then
                        UserName = objClass.UserName
                        TenantName = objClass.TenantName
                        Description = objClass.Description
                        If AzuredgvConnectionManager.RowCount > 0 Then


                            'Validation for Duplicate Entry
                            For i As Integer = 0 To AzuredgvConnectionManager.RowCount - 1

                                ' A row counts as a duplicate only when both the tenant and the
                                ' user match, ignoring case. For example, a new "tenanta"/"USER1"
                                ' matches an existing "TenantA"/"User1", while the same tenant
                                ' with a different user is appended as a new row. If several rows
                                ' match and each prompt is answered Yes, the last match is
                                ' overwritten.
                                If AzuredgvConnectionManager.Rows(i).Cells(0).Value.ToString.ToLower = TenantName.ToLower And AzuredgvConnectionManager.Rows(i).Cells(1).Value.ToString.ToLower() = UserName.ToLower() Then

                                    Dim myCon As DialogResult
                                    myCon = MessageBox.Show("Server already exists. Do you want to update the server information and reconnect?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Information)

                                    If (myCon = DialogResult.Yes) Then
                                        iTypeofAction = i

                                    ElseIf (myCon = DialogResult.No) Then
                                        ' No leaves at once. The grid, the table refresh and the
                                        ' dialog reset below are all skipped.
                                        Exit Sub
                                    End If

                                End If

                            Next
                        End If
                        If iTypeofAction = -1 Then
                            ' Raising RowCount by one appends an empty row, and its index is the
                            ' new count minus one. For example, 3 rows become 4 and the row
                            ' written is index 3.
                            AzuredgvConnectionManager.RowCount = AzuredgvConnectionManager.RowCount + 1
                            iTypeofAction = AzuredgvConnectionManager.RowCount - 1
                        End If
                        With AzuredgvConnectionManager
                            .Rows(iTypeofAction).Cells(0).Value = TenantName.Trim().ToString
                            .Rows(iTypeofAction).Cells(1).Value = UserName.Trim().ToString
                            .Rows(iTypeofAction).Cells(2).Value = Description.Trim().ToString
                            ' Every added or overwritten tenant starts as "Not Connected". Only
                            ' the Azure branch of cmdConnect_Click sets a row to "Connected".
                            .Rows(iTypeofAction).Cells(3).Value = "Not Connected"
                        End With
                    End If
                    UserName = Nothing
                    TenantName = Nothing
                    Description = Nothing
                    ' Disposing and recreating the dialog gives the next Add empty fields and an
                    ' empty ListofTenantName, so tenant names do not pile up between uses.
                    objClass.Dispose()
                    objClass = New FrmTenant


                ElseIf objSender.Name = cmdAzureEditServer.Name Then

                    ' Edit fills the dialog from the first selected row. After the dialog closes,
                    ' the row is overwritten with the dialog's trimmed values whatever the dialog
                    ' returned, and its status goes back to "Not Connected".
                    If AzuredgvConnectionManager.SelectedRows.Count > 0 Then
                        objClass.TenantName = AzuredgvConnectionManager.SelectedRows(0).Cells(0).Value
                        objClass.UserName = AzuredgvConnectionManager.SelectedRows(0).Cells(1).Value
                        objClass.Description = AzuredgvConnectionManager.SelectedRows(0).Cells(2).Value
                        objClass.ShowDialog()
                        With AzuredgvConnectionManager
                            .SelectedRows(0).Cells(0).Value = objClass.TenantName.Trim().ToString
                            .SelectedRows(0).Cells(1).Value = objClass.UserName.Trim().ToString
                            .SelectedRows(0).Cells(2).Value = objClass.Description.Trim().ToString
                            .SelectedRows(0).Cells(3).Value = "Not Connected"
                        End With
                    Else
                        MessageBox.Show("Select an Azure AD from the list.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If


                ' Both the add path and the edit path end here, so the stored table reflects the
                ' change before the form closes.
                UpdateAzureConnectionMGREntries()
            ElseIf strNodeName = cmdAzureDeleteServer.Name Then

                Dim objSelectedRow As DataGridViewRow

                If AzuredgvConnectionManager.SelectedRows.Count > 0 Then
                    objSelectedRow = AzuredgvConnectionManager.SelectedRows(0)
                Else
                    Exit Sub
                End If

                objResponse = MessageBox.Show("Do you want to delete selected tenant from the list?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Information)

                If objResponse = DialogResult.Yes Then

                    ' If the connection manager's last connection was made to the tenant being
                    ' deleted, that connection is dropped as well, so it is not picked up again
                    ' after the row is gone.
                    If ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, ReportConstants.gobjConnectionMGR.GetLastConnectionID()) = objSelectedRow.Cells(0).Value Then
                        ReportConstants.gobjConnectionMGR.RemoveConnection(ReportConstants.gobjConnectionMGR.GetLastConnectionID())
                    End If

                    Rowindex = objSelectedRow.Index
                    AzuredgvConnectionManager.Rows.Remove(objSelectedRow)
                    ' The table is rebuilt right after the removal, and
                    ' ctrAzureEnableDisableGridConnectionButtons inside it disables the buttons if
                    ' this was the last row.
                    UpdateAzureConnectionMGREntries()

                End If

            End If


        Catch ex As Exception

            ' Errors from any branch are logged under the name cmdServerAddorUpdateorView_Click
            ' and swallowed.
            StartupHelpers.WriteToLog(Err.Number, ex.Message, FORM_MODULE_NAME, "cmdServerAddorUpdateorView_Click", "")


        End Try
    End Sub

    ''' <summary>
    ''' Sets the dialog's mode before routing, just as the Add handler does, and keeps the Edit
    ''' button as sender so the edit branch runs.
    ''' </summary>
    Private Sub cmdAzureEditServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAzureEditServer.Click

        objClass.WizardMode = "Edit"
        cmdAzureServerAddorUpdateorView_Click(sender, New EventArgs())

    End Sub

    ''' <summary>
    ''' Delete does not use the dialog, so no WizardMode is set. The sender alone selects the delete
    ''' branch.
    ''' </summary>
    Private Sub cmdAzureDeleteServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAzureDeleteServer.Click

        cmdAzureServerAddorUpdateorView_Click(sender, New EventArgs())

    End Sub

    ''' <summary>
    ''' Forwards any ToolStripButton sender to the shared handler without setting WizardMode, so the
    ''' branch depends only on which button it is.
    ''' </summary>
    Private Sub cmdAzureServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        cmdAzureServerAddorUpdateorView_Click(sender, New EventArgs())

    End Sub

    ''' <summary>
    ''' Starts the "Tenant Settings" process, which runs ValidateCredentails through the
    ''' ProcessStart handler. ValidateCredentails sets process to Nothing when it finishes, so a
    ''' fresh updater is built here when needed. Because the field is WithEvents, assigning the new
    ''' instance hooks its ProcessStart up to the handler automatically.
    ''' </summary>
    Public Sub ConnectWithAzureAD()

        If process Is Nothing Then
            process = New ProcessStatusUpdater(False)
            process.StartProcess(Me, "Tenant Settings", Nothing)
        Else
            process.StartProcess(Me, "Tenant Settings", Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Runs the work for each named process started on process. The UI changes in these cases are
    ''' marshalled with BeginInvoke or Invoke, so they run on the form's thread. Process names not
    ''' listed here do nothing.
    ''' </summary>
    Private Sub ProfileManagerDialog_ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles process.ProcessStart

        Select Case e.ProcessName
            Case "Tenant Settings"

                ' ValidateCredentails already sets AzureTempConnectionStatus itself. This stores
                ' the same result again from its return value.
                Dim ValidateStatus As Boolean = ValidateCredentails()
                If ValidateStatus = True Then
                    AzureTempConnectionStatus = True
                Else
                    AzureTempConnectionStatus = False
                End If

            Case "EVRENO Settings"
                ' The status setup is queued first. The "storing" message and the XML write happen
                ' only when an SMTP server was entered, and the write sends both the server and
                ' the From address to ServerSettings.XML.
                Me.BeginInvoke(New MethodInvoker(AddressOf Process_EVRENOSettings_CModuleName))
                If Not String.IsNullOrEmpty(SMTPValue.Text) Then
                    Me.BeginInvoke(New MethodInvoker(AddressOf Process_EVRENOSettings_CModuleStatusMsg))
                    ReportFunctions.WriteSMTPServerSettingstoXML(Common.ApplicationSettingsPath("ServerSettings.XML"), SMTPValue.Text, FromAddressValue.Text)
                End If

            ' For this process the status display is only switched to marquee with cancel
            ' disabled. No data work is done here.
            Case "Move Data to SQL"
                ProcessStatus.MarqueeStyle = True
                ProcessStatus.CanCancel = False

            Case "Load Profiles"

                ProcessStatus.MarqueeStyle = True
                ' LoadProfilesToDialog queues its own start and end steps. The final 100% message
                ' is queued after them and runs once they are done.
                LoadProfilesToDialog()
                Me.BeginInvoke(New MethodInvoker(AddressOf Process_LoadProfiles_CModuleStatusMsg))
            Case "Remove Profiles"
                RemoveSelectedProfiles()
        End Select

    End Sub

    ''' <summary>
    ''' Tries to connect with AzureTempUserName and AzureTempPassword, which must be set beforehand.
    ''' It shows progress on process and then releases process (sets it to Nothing) whichever way
    ''' the attempt ends. The first Invoke is synchronous and works from any thread, so
    ''' "Connecting..." is shown before the attempt starts.
    ''' </summary>
    Public Function ValidateCredentails() As Boolean
        Dim ValidatieStatus As Boolean = False
        Me.Invoke(New MethodInvoker(AddressOf Process_CModuleStatusMsg))

        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf Process_ShowMarqueeProgress))
        Else
            process.ShowProgressBar = True
            process.MarqueeStyle = True
        End If

        ' Uses the default FrmTenant instance from My.Forms, not the objClass dialog used for
        ' adding and editing tenants.
        If (My.Forms.FrmTenant.ConnectToPowershell(AzureTempUserName, AzureTempPassword)) Then
            If Me.InvokeRequired Then
                ' Invoke waits until the lambda has run on the UI thread, so ValidatieStatus is
                ' already set when the Return below is reached.
                Me.Invoke(New MethodInvoker(Sub()
                                                process.OnProcessStatusUpdate("Successfully connected to '" & AzureTempUserName & "'...")
                                                process.CanCancel = True
                                                ' Once process is Nothing, any further use of it
                                                ' must first create a new one, as ConnectWithAzureAD
                                                ' does.
                                                process = Nothing
                                                AzureTempConnectionStatus = True
                                                ValidatieStatus = True
                                            End Sub))
            Else
                process.OnProcessStatusUpdate("Successfully connected to '" & (AzureTempUserName) & "'...")
                process.CanCancel = True
                process = Nothing
                AzureTempConnectionStatus = True

                ValidatieStatus = True

            End If


        Else
            If Me.InvokeRequired Then
                Me.Invoke(New MethodInvoker(Sub()
                                                process.OnProcessStatusUpdate("Connection failed to establish on '" & AzureTempUserName & "'...")
                                                process.CanCancel = True
                                                process = Nothing
                                                AzureTempConnectionStatus = False
                                                ValidatieStatus = False
                                            End Sub))
            Else
                process.OnProcessStatusUpdate("Connection failed to establish on '" & (AzureTempUserName) & "'...")
                process.CanCancel = True
                process = Nothing
                AzureTempConnectionStatus = False

                ValidatieStatus = False

            End If

        End If
        Return ValidatieStatus
    End Function

    ''' <summary>
    ''' Only called through Invoke from ValidateCredentails, while process still refers to a live
    ''' updater.
    ''' </summary>
    Private Sub Process_CModuleStatusMsg()
        process.OnProcessStatusUpdate("Connecting to '" + AzureTempUserName + "'...")
    End Sub
    Private Sub Process_ShowMarqueeProgress()
        process.ShowProgressBar = True
        process.MarqueeStyle = True
    End Sub

    ''' <summary>
    ''' Stores the index of the row being entered. cmdConnect_Click's Azure branch reads it, and it
    ''' stays 0 until a row is entered.
    ''' </summary>
    Private Sub AzuredgvConnectionManager_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles AzuredgvConnectionManager.RowEnter
        AzureSelectedRow = e.RowIndex
    End Sub

    'Start :  Manage profile and remove profile codes 
    Private Sub LoadProfilesToDialog()

        ' Fills lvwProfiles with one item per stored profile name, adding the matching description
        ' where one exists. Every change to the list is queued with BeginInvoke on the same form,
        ' so the steps run in the order they are posted: the clear and column setup first, then
        ' the items, then EndUpdate in the Finally. This holds even when the method runs off the
        ' UI thread.
        Dim strProfiles() As String 'strProfiles variable used for holding the profile names
        Dim i As Integer 'Loop variable
        Dim m_drDescription As DataRowCollection

        Try

            'Retrieve the stored profiles
            Me.BeginInvoke(New MethodInvoker(AddressOf Process_LoadProfiles_CStartProgress))
            ' The start step is queued before the profiles are read, so it is already queued when
            ' the Finally queues EndUpdate, even if this line throws.
            strProfiles = GetProfiles()

            m_drDescription = GetProfilesDescriptionFromXML()
            'Loop and add values to the item

            For i = 0 To strProfiles.Length - 1
                ' "user" is an image key, which the ListView looks up in its assigned image list.
                Dim tmpItem As New System.Windows.Forms.ListViewItem(strProfiles(i), "user")

                ' A Nothing collection means there is no settings file, no description table, no
                ' rows, or a read error. In all these cases the names are shown without
                ' descriptions.
                If Not m_drDescription Is Nothing Then
                    For j As Integer = 0 To m_drDescription.Count - 1
                        ' The match ignores case, so profile "admin" takes the description stored
                        ' under "Admin". Exit For keeps the first matching row when a name was
                        ' saved more than once.
                        If (String.Compare(strProfiles(i), m_drDescription(j)("Profile Name").ToString, True) = 0) Then
                            tmpItem.SubItems.Add(m_drDescription(j)("Description").ToString)
                            Exit For
                        End If
                    Next
                End If
                ' tmpItem is declared inside the loop, so each queued lambda captures its own item
                ' rather than the last one.
                Me.BeginInvoke(New MethodInvoker(Sub() lvwProfiles.Items.Add(tmpItem)))

            Next
        Catch ex As Exception

            ' After a failure the profiles read so far stay queued for display, and the Finally
            ' still balances the BeginUpdate.
            StartupHelpers.WriteToLog("frmConnectionManager", "ProfileManagerDialog - LoadProfiles", ex.Message, 0, "", "")

        Finally

            Me.BeginInvoke(New MethodInvoker(AddressOf Process_LoadProfiles_CEndProgress))
        End Try

    End Sub

    ''' <summary>
    ''' Resets lvwProfiles to a two-column detail view with multi-select and full-row selection. It
    ''' clears both items and columns first, so loading again does not duplicate columns or entries.
    ''' </summary>
    Private Sub AddDataGridViewColumns()

        Dim newView As ListView = lvwProfiles
        newView.Items.Clear()
        newView.Columns.Clear()

        '' Make a view that shows detailed information.
        newView.View = View.Details

        '' Disallow label editing.
        newView.LabelEdit = False

        '' Select the item and subitems when selection is made.
        newView.HideSelection = False
        newView.FullRowSelect = True
        newView.MultiSelect = True

        ' The second column holds the description sub-item added in LoadProfilesToDialog, or stays
        ' blank when a profile has none.
        newView.Columns.Add("", "Profile Name", 175)
        newView.Columns.Add("", "Description", 100)

        ' Only the local reference is cleared. The ListView itself is not affected.
        newView = Nothing

    End Sub

    ''' <summary>
    ''' Removes the selected profiles in two UI-thread steps queued in order. The first copies
    ''' SelectedItems into an array, because removing items while looping over SelectedItems would
    ''' change that collection. The second deletes each profile's stored generic credential by item
    ''' text, then removes the item and reports progress. A failure on one item is logged and
    ''' marked, and the loop moves on to the next item.
    ''' </summary>
    Private Function RemoveSelectedProfiles() As Boolean

        Dim blnRemoveSucceeded As Boolean = True
        Dim strProfilesToRemove() As ListViewItem = Nothing
        Try
            Dim intProfileCount As Integer
            Dim intRemovedCount As Integer = 0

            Me.BeginInvoke(New MethodInvoker(Sub()
                                                intProfileCount = lvwProfiles.SelectedItems.Count
                                                ProcessStatus.OnProcessStatusUpdate("Removing profiles...", 0)
                                                ' The upper bound is count minus one, so the array
                                                ' holds exactly count items. With nothing selected
                                                ' it is an empty array and the loop does nothing.
                                                strProfilesToRemove = New ListViewItem(intProfileCount - 1) {}
                                                lvwProfiles.SelectedItems.CopyTo(strProfilesToRemove, 0)
                                            End Sub))
            Me.BeginInvoke(New MethodInvoker(Sub()
                                                For Each objListViewItem As ListViewItem In strProfilesToRemove
                                                    Try
                                                        With objListViewItem
                                                            StoredCredential.Delete(.Text, StoredCredentialType.Generic)
                                                            lvwProfiles.Items.Remove(objListViewItem)
                                                            intRemovedCount += 1
                                                            ' Progress is the share removed so far, rounded by
                                                            ' CInt. For example, with 3 selected, the first
                                                            ' removal reports CInt(33.33) = 33 and the third
                                                            ' reports 100.
                                                            ProcessStatus.OnProcessStatusUpdate("Removing profiles...", CInt(intRemovedCount / intProfileCount * 100))
                                                        End With
                                                    Catch exLoop As Exception
                                                        StartupHelpers.WriteToLog("frmConnectionManager", "ProfileManagerDialog -RemoveProfiles loop", exLoop.Message, 0, "", "")
                                                        blnRemoveSucceeded = False
                                                    End Try
                                                Next
                                            End Sub))

        Catch ex As Exception

            StartupHelpers.WriteToLog("frmConnectionManager", "ProfileManagerDialog -Remove", ex.Message, 0, "", "")
            blnRemoveSucceeded = False
        Finally
            ' When the flag is False at this point, the list is reloaded from storage so it shows
            ' what is actually stored.
            Me.BeginInvoke(New MethodInvoker(AddressOf Process_RemoveProfiles_CUpdateProgress))

            If Not blnRemoveSucceeded Then
                LoadProfilesToDialog()
            End If
            strProfilesToRemove = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Empties the profile list, logging and swallowing any error.
    ''' </summary>
    Private Sub RemoveProfileList()
        Try
            lvwProfiles.Items.Clear()
        Catch ex As Exception
            StartupHelpers.WriteToLog("frmConnectionManager", "ProfileManagerDialog - ClearList", ex.Message, 0, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Appends one profile and description row to tblProfileDescription in PROFILE_SETTINGS_FILE,
    ''' creating the table when the file or the table is missing. It returns True only when the
    ''' write succeeds. An existing row with the same name is kept, so LoadProfilesToDialog, which
    ''' takes the first match, keeps showing the older description.
    ''' </summary>
    Public Function SaveProfileDescriptionSettings(ByVal strProfileName As String, ByVal strDescription As String) As Boolean
        Dim IsSuccess As Boolean = False
        Dim oDataSet As New DataSet
        Dim dtDescription As New DataTable("tblProfileDescription")
        Dim drNew As DataRow = Nothing
        Dim strFilePath As String = ""

        Try
            If String.IsNullOrEmpty(strFilePath) Then
                strFilePath = Common.ApplicationSettingsPath(PROFILE_SETTINGS_FILE)
            End If

            dtDescription.Columns.Clear()
            ' This schema is used only when the file has no tblProfileDescription. Otherwise the
            ' table read from the file, with its own columns, replaces it.
            dtDescription.Columns.Add("Profile Name", Type.GetType("System.String"))
            dtDescription.Columns.Add("Description", Type.GetType("System.String"))

            If File.Exists(strFilePath) Then
                oDataSet.ReadXml(strFilePath)
                If oDataSet.Tables.Contains("tblProfileDescription") Then
                    dtDescription = oDataSet.Tables("tblProfileDescription")
                Else
                    oDataSet.Tables.Add(dtDescription)
                End If
            Else
                oDataSet.Tables.Add(dtDescription)
            End If

            drNew = dtDescription.NewRow
            drNew.Item("Profile Name") = strProfileName
            drNew.Item("Description") = strDescription
            dtDescription.Rows.Add(drNew)
            drNew = Nothing

            oDataSet.AcceptChanges()

            ' WriteXml writes every table of the DataSet read from the file, so other tables in
            ' the file are written back along with the new row.
            oDataSet.WriteXml(strFilePath)

            IsSuccess = True

        Catch ex As Exception
            StartupHelpers.WriteToLog("frmConnectionManager", "SaveProfileDescriptionSettings", ex.Message, 0, "", "")
            IsSuccess = False
        Finally
            ' Assigning to the function name sets its return value. Doing it in the Finally covers
            ' both the success path and the logged failure.
            SaveProfileDescriptionSettings = IsSuccess
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows of tblProfileDescription from PROFILE_SETTINGS_FILE. It returns Nothing
    ''' when the file is absent, the table is absent or empty, or reading throws.
    ''' LoadProfilesToDialog relies on that Nothing to skip description matching.
    ''' </summary>
    Private Function GetProfilesDescriptionFromXML() As DataRowCollection

        Dim oDataSet As New DataSet
        Dim dtDescription As New DataTable("tblProfileDescription")
        Dim strFilePath As String = ""
        Dim drDescriptions As DataRowCollection = Nothing

        Try
            If String.IsNullOrEmpty(strFilePath) Then
                strFilePath = Common.ApplicationSettingsPath(PROFILE_SETTINGS_FILE)
            End If

            dtDescription.Columns.Clear()
            dtDescription.Columns.Add("Profile Name", Type.GetType("System.String"))
            dtDescription.Columns.Add("Description", Type.GetType("System.String"))

            If File.Exists(strFilePath) Then
                oDataSet.ReadXml(strFilePath)

                ' The string indexer returns Nothing for a missing table. The check below then
                ' leaves the result as Nothing, and the Finally skips disposal.
                dtDescription = oDataSet.Tables("tblProfileDescription")

                If Not dtDescription Is Nothing AndAlso dtDescription.Rows.Count > 0 Then
                    drDescriptions = dtDescription.Rows
                End If
            End If


        Catch ex As Exception
            StartupHelpers.WriteToLog("frmConnectionManager", "GetProfilesDescriptionFromXML", ex.Message, 0, "", "")

            drDescriptions = Nothing
        Finally
            If Not dtDescription Is Nothing Then
                dtDescription.Dispose()
                oDataSet.Dispose()
            End If
        End Try


        Return drDescriptions

    End Function

    ''' <summary>
    ''' Shows the add-profile dialog. On OK it adds the name and description to the list at once and
    ''' saves the description to the XML file. boolAddFailed starts True and becomes False only in
    ''' the Catch, so "Load Profiles" is restarted only after the add has thrown.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddProfileButton.Click 'add button event 
        Dim frmAdd As New EVRENO.frmUserProfile()
        If frmAdd.ShowDialog(Me) = DialogResult.OK Then
            Dim boolAddFailed As Boolean = True
            Dim listviewItem As ListViewItem
            Try
                listviewItem = lvwProfiles.Items.Add(frmAdd.UserName, "user")
                listviewItem.SubItems.Add(frmAdd.DescriptionBox.Text)
                SaveProfileDescriptionSettings(frmAdd.UserName, frmAdd.DescriptionBox.Text)
                listviewItem = Nothing
            Catch ex As Exception
                MessageBox.Show("Unable to load stored user profiles.", "Add profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
                boolAddFailed = False

            End Try
            ' Repaints before any reload is started, so the list shows the new item or the error
            ' state first.
            Me.Refresh()

            If Not boolAddFailed Then
                process.StartProcess(Me, "Load Profiles", Nothing)
            End If

            Me.Invalidate()
        End If

    End Sub

    ''' <summary>
    ''' Asks for confirmation, then queues Process_MTHREMOVE. That starts "Remove Profiles" on
    ''' process, and the ProcessStart handler then calls RemoveSelectedProfiles.
    ''' </summary>
    Private Sub RemoveProfile(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveProfileButton.Click ' remove button event

        If lvwProfiles.SelectedItems.Count > 0 Then
            Dim myCon As DialogResult
            myCon = MessageBox.Show("Are you sure you want to remove the selected user profile(s)?", "Remove profile", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

            If (myCon = DialogResult.Yes) Then
                Me.BeginInvoke(New MethodInvoker(AddressOf Process_MTHREMOVE))

                Me.Invalidate()
            End If
        Else
            MessageBox.Show("Select a user profile to remove.", "Remove profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub
    ''' <summary>
    ''' This and the helpers below have no parameters so they fit MethodInvoker, and they are run on
    ''' the form's thread through BeginInvoke.
    ''' </summary>
    Private Sub Process_EVRENOSettings_CModuleName()
        ProcessStatus.MarqueeStyle = True
        ProcessStatus.CanCancel = False
    End Sub
    Private Sub Process_EVRENOSettings_CModuleStatusMsg()
        ProcessStatus.OnProcessStatusUpdate("Storing E-mail settings. Please wait...")
    End Sub
    Private Sub Process_LoadProfiles_CModuleStatusMsg()
        ProcessStatus.OnProcessStatusUpdate("Loading profiles...", 100)
    End Sub
    ''' <summary>
    ''' Runs first in a load. It sets the marquee, calls BeginUpdate, and then clears and rebuilds
    ''' the list's columns through AddDataGridViewColumns.
    ''' </summary>
    Private Sub Process_LoadProfiles_CStartProgress()
        ProcessStatus.MarqueeStyle = True
        ProcessStatus.OnProcessStatusUpdate("Loading profiles...", 0)
        lvwProfiles.BeginUpdate()
        AddDataGridViewColumns()

    End Sub
    ''' <summary>
    ''' Closes the BeginUpdate opened by Process_LoadProfiles_CStartProgress. LoadProfilesToDialog
    ''' queues it from its Finally so the two always come in pairs.
    ''' </summary>
    Private Sub Process_LoadProfiles_CEndProgress()
        lvwProfiles.EndUpdate()
        lvwProfiles.Refresh()
        ProcessStatus.OnProcessStatusUpdate("Loading profiles...", 100)
    End Sub
    Private Sub Process_RemoveProfiles_CUpdateProgress()
        ProcessStatus.OnProcessStatusUpdate("Removing profiles...", 100)
    End Sub
    Private Sub Process_MTHREMOVE()
        process.StartProcess(Me, "Remove Profiles", Nothing)

    End Sub

End Class
End Namespace
