' Ties the main window's menus, toolbars and report pane to the current licence edition, and
' handles licence and data-folder events. A shared global licence value decides everything:
' ApplyLicenseVisibility shows or hides features from it, and RefreshEditionMenu sets the toggle
' item and the window title. The licence dialog path re-reads the licence, updates the globals,
' and re-applies visibility only when the edition changed. The edition toggle and MDI child
' activation read the same global, so it must be set before those helpers run. A data-folder
' change saves the new path, creates the folders and can copy or move the old folder's contents
' recursively.
Imports System.IO
Imports System.Data.OleDb
Imports EVRENOManager60.Support
Imports EVRENOManager60.ProductConfiguration
Imports EVRENO.Dialogs

Namespace Reporting
Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Enable/Disable menu items and toolbar buttons depending upon licence type
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ApplyLicenseVisibility(ByVal e As EVRENOManager60.Support.Common.LicenseTypeEnum)
        ' Starts true so every edition other than Standard gets the full feature set; only
        ' Standard turns it off.
        Dim blnpowersearchvisibility As Boolean = True


        If (e = Common.LicenseTypeEnum.LicenseTypeStandard) Then

            blnpowersearchvisibility = False
        End If

        ' All items below follow the single flag. Some set only Enabled (NewMenuItem,
        ' OpenMenuItem, ImportMenuItem, SettingsMenuItem, ServerMenuItem), so in Standard they
        ' stay shown but greyed out; others set only Visible and disappear.
        powerexport.Visible = blnpowersearchvisibility
        mnuToolsPowerExport.Visible = blnpowersearchvisibility
        ForestMenuItem.Visible = blnpowersearchvisibility
        ForestMenuItem.Enabled = blnpowersearchvisibility
        TreeMenuItem.Visible = blnpowersearchvisibility
        builtinreport.Visible = blnpowersearchvisibility
        PageSetupMenuItem.Visible = blnpowersearchvisibility


        NewMenuItem.Enabled = blnpowersearchvisibility
        OpenMenuItem.Enabled = blnpowersearchvisibility
        mnuFileNewInsightReport.Visible = blnpowersearchvisibility
        mnuFileNewInsightReport.Enabled = blnpowersearchvisibility

        insightreports.Visible = blnpowersearchvisibility
        mnuFileNewForestReport.Visible = blnpowersearchvisibility
        mnuFileNewForestReport.Enabled = blnpowersearchvisibility

        forestreports.Visible = blnpowersearchvisibility
        LayoutMenuItem.Visible = blnpowersearchvisibility
        mnuFileNewCustomReportsManager.Visible = blnpowersearchvisibility
        mnuFileNewCustomReportsManager.Enabled = blnpowersearchvisibility


        ImportMenuItem.Enabled = blnpowersearchvisibility
        SettingsMenuItem.Enabled = blnpowersearchvisibility

        customreportsmanagerbig.Visible = blnpowersearchvisibility
        customreportsmanager.Visible = blnpowersearchvisibility
        ExportExcelMenuItem.Visible = blnpowersearchvisibility
        CopyMenuItem.Visible = blnpowersearchvisibility
        CopyMenuItem.Enabled = blnpowersearchvisibility
        DaosMenuItem.Visible = blnpowersearchvisibility
        UserMenuItem.Visible = blnpowersearchvisibility
        PasteMenuItem.Visible = blnpowersearchvisibility
        ViewMenuItem2.Visible = blnpowersearchvisibility
        ToolbarSeparatorTwo.Visible = blnpowersearchvisibility
        ToolbarSeparatorThree.Visible = blnpowersearchvisibility
        ToolbarSeparatorFour.Visible = blnpowersearchvisibility

        StopSeparator.Visible = blnpowersearchvisibility
        TerminalSeparator.Visible = blnpowersearchvisibility
        ToolsSeparator.Visible = blnpowersearchvisibility
        Powersearch.Visible = blnpowersearchvisibility
        ExportMenuItem2.Visible = blnpowersearchvisibility
        WindowMenuItem2.Visible = blnpowersearchvisibility
        NewPowersearchMenuItem.Enabled = blnpowersearchvisibility
        ExportMenuItem.Enabled = blnpowersearchvisibility
        ServerMenuItem.Enabled = blnpowersearchvisibility
        LogMenuItem2.Visible = blnpowersearchvisibility
        OpenMenuItem2.Visible = blnpowersearchvisibility

        TerminalService.Visible = blnpowersearchvisibility

        QuitMenuItem.Visible = blnpowersearchvisibility
        CloseMenuItem.Visible = blnpowersearchvisibility
        ExitButton.Visible = blnpowersearchvisibility

        ' These four are touched only when more than one form is open, i.e. at least one besides
        ' this one; otherwise they keep whatever state they already had.
        If System.Windows.Forms.Application.OpenForms.Count > 1 Then
            PasteMenuItem.Enabled = blnpowersearchvisibility
            mnuFileExport.Enabled = blnpowersearchvisibility
            mnuViewRefreshData.Enabled = blnpowersearchvisibility
            ExitMenuItem.Enabled = blnpowersearchvisibility
        End If
        ' Reads the global licence value rather than the parameter; both callers in this file pass
        ' that same global, so the two agree.
        AddTreeNodesToReportPane(StartupHelpers.gLicenseTypeValue)
    End Sub
    Private Sub AddTreeNodesToReportPane(ByVal e As EVRENOManager60.Support.Common.LicenseTypeEnum)

        Dim bIsStandardANdadvanced As Boolean = True
        If (e = Common.LicenseTypeEnum.LicenseTypeStandard) Then

            bIsStandardANdadvanced = False
        End If

        ' Any failure while loading built-in reports is logged and swallowed, so a licence change
        ' never aborts because of the report pane.
        Try
            LoadBuiltinReportsInActionPane()
        Catch ex As System.Exception
            StartupHelpers.WriteToLog(Err().Number, Err().Description, "mdiEVRENO", "ADDTreeNodesinReportPane()")
        End Try

    End Sub
    ''' <summary>
    ''' Runs each time an MDI child becomes active, so a newly opened or refocused report window
    ''' gets its edition-specific controls hidden in Standard and shown otherwise.
    ''' </summary>
    Private Sub UpdateActiveChildMenuVisibility(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.MdiChildActivate
        Dim bIsStandardANdadvanced As Boolean = True
        If (gLicenseTypeValue = Common.LicenseTypeEnum.LicenseTypeStandard) Then
            bIsStandardANdadvanced = False
        End If
        Dim activechldform As String
        If Me.ActiveMdiChild IsNot Nothing Then

            activechldform = Me.ActiveMdiChild.Name
            ' Matching is by the form's Name string, not its type, so renaming one of these forms
            ' means updating the string here too.
            If activechldform = "frmADReports" Then
                CType(ActiveMdiChild, ADReportsForm).email.Visible = bIsStandardANdadvanced
                CType(ActiveMdiChild, ADReportsForm).ToolStripSeparator4.Visible = bIsStandardANdadvanced
                CType(ActiveMdiChild, ADReportsForm).SplitPanel.Visible = bIsStandardANdadvanced
            ElseIf activechldform = "frmQuickReports" Then
                CType(ActiveMdiChild, EVRENO.frmQuickReports).email.Visible = bIsStandardANdadvanced
                CType(ActiveMdiChild, EVRENO.frmQuickReports).TreeToolbarSeparator.Visible = bIsStandardANdadvanced
                CType(ActiveMdiChild, EVRENO.frmQuickReports).SplitPanel.Visible = bIsStandardANdadvanced

            ElseIf activechldform = "frmPermissionsReports" Then
                CType(ActiveMdiChild, PermissionsReportForm).email.Visible = bIsStandardANdadvanced
                CType(ActiveMdiChild, PermissionsReportForm).ToolStripSeparator4.Visible = bIsStandardANdadvanced
                CType(ActiveMdiChild, PermissionsReportForm).SplitPanel.Visible = bIsStandardANdadvanced
            End If

        End If
    End Sub


    ''' <summary>
    ''' Toggle active edition (Standard/Advanced)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshEditionMenu()

        Dim strLicenseType As String = String.Empty

        ' Tag encodes the target of the next click: "2" means clicking switches to Advanced, "1"
        ' to Standard; ToggleEditionClick reads it back.
        If (gLicenseTypeValue = Common.LicenseTypeEnum.LicenseTypeStandard) Then
            strLicenseType = "Standard Edition"
            HoverMenuItem.Text = "Switch to Advanced Edition"
            HoverMenuItem.Tag = "2"
        Else
            strLicenseType = "Advanced Edition"
            HoverMenuItem.Text = "Switch to Standard Edition"
            HoverMenuItem.Tag = "1"
        End If

        HoverMenuItem.Visible = False
        ' Clears any tooltip left from hovering and resets the cursor that OnMainMenuMouseEnter
        ' may have changed to a hand.
        Me.ToolTip1.RemoveAll()

        Me.Cursor = Cursors.Arrow
        ' The evaluation flag is set in ShowAboutScreenFromLicenseComponent; when it is true the
        ' title gets an evaluation suffix.
        If (gblnIsEvalVersion = True) Then
            Me.Text = "ARK for Active Directory (EVRENO) v9.0 (Evaluation Version)"
            HoverMenuItem.Visible = False
        Else
            If gLicenseTypeValue = Common.LicenseTypeEnum.LicenseTypeStandard Then
                Me.Text = "ARK for Active Directory (EVRENO) v9.0"
            Else
                Me.Text = "ARK for Active Directory (EVRENO) v9.0"
            End If

        End If

    End Sub

    'This Section is Called from a Form to display the Shipped Licensed Library's AboutForm.
    Public Sub ShowAboutScreenFromLicenseComponent(ByRef OwnerForm As Object, ByVal ISAtStartUp As Boolean, ByVal Productogo As System.Drawing.Image)
        ' Captured before the dialog so the edition after the licence check can be compared;
        ' windows are closed and visibility re-applied only if it differs.
        Dim oldLicenseType As EVRENOManager60.Support.Common.LicenseTypeEnum = StartupHelpers.gLicenseTypeValue

        Try
            Dim objLic As New LicenseComponentHost.LicenseComponent()
            Dim DateVal As String = Nothing
            Dim dattot As String = Nothing

            ' The component is given paths, product names and the error-log location before
            ' btnLicense_Click shows the licence dialog, which also receives the stored hash and
            ' key globals.
            objLic.SetAppDataPath(Common.CurrentPathofAppData(""))
            objLic.SetProductName("ARK for Active Directory")
            objLic.SetProductShortName("EVRENO")
            objLic.SetProductVersion("9.0")
            objLic.SetErrorLogPath(Common.CurrentPath("EVRENOErrorLog.Log"))

            objLic.btnLicense_Click(OwnerForm, ISAtStartUp, Productogo, StartupHelpers.ProgramFilePath("", True), Common.CurrentPathofAppData(""), Common.CurrentPath(""), "EVRENO" & Space(1) & "9.x", ISAtStartUp, gstrHashValue, _
             gstrPKVUVSICValue, gstrEncryptedTextValue)

            'set license information
            Dim numberOfUnits As Integer
            ' CInt throws if the returned value isn't numeric; the outer Catch then logs it and
            ' none of the globals below are updated.
            numberOfUnits = CInt(objLic.funRetrieveLicenseInfoFromRegistry("EVRENO", "9.0", 1))

            ' Maps the returned code to the evaluation flag: 2, 3, 4 and 5 mark a full licence, 0
            ' leaves the previous flag unchanged, and any other value, such as 1 or 6, marks an
            ' evaluation.
            Select Case numberOfUnits

                Case 0

                Case 2, 4
                    gblnIsEvalVersion = False
                Case 3
                    gblnIsEvalVersion = False
                Case 5
                    gblnIsEvalVersion = False
                Case Else
                    gblnIsEvalVersion = True

            End Select


            ' The same raw code is stored as the evaluation type, so a value outside that
            ' enumeration is kept as its bare number.
            gFennodexEvalType = CType(numberOfUnits, ReportConstants.FennodexEvalType)
            Dim htnewlic As Dictionary(Of String, String)
            htnewlic = objLic.funReturnHT
            ' When several pairs have a non-empty key and value, the last one enumerated wins;
            ' pairs with either part empty are skipped, and an empty dictionary leaves both
            ' strings Nothing.
            If htnewlic.Count > 0 Then
                For Each kvp As KeyValuePair(Of String, String) In htnewlic
                    If (Not String.IsNullOrEmpty(kvp.Key) And Not String.IsNullOrEmpty(kvp.Value)) Then
                        DateVal = kvp.Key
                        dattot = kvp.Value
                    End If
                Next
            End If

            gblnEvalExpired = objLic.funReturnEvalExpiredStatus

            gstrCustomerName = objLic.funReturnCustomerName()
            gstrLicenseType = objLic.funReturnLicenseType()

            Dim VLicName As String
            VLicName = objLic.funReturnLicenseName()

            gstrLicenseDisplayName = objLic.funReturnLicenseDisplayName()
            gstrLicenseDescription = objLic.funReturnLicenseDescription()

            gstrCustomerName = objLic.funReturnCustomerName()
            gstrTotalNumberOfUnits = dattot
            gstrLicenseDisplayName = DateVal

            ' The edition is chosen in order: a licence named "Standard Edition" (any case) gives
            ' Standard; otherwise any type other than evaluation gives Advanced; an evaluation
            ' licence with another name keeps the current edition.
            If (String.Compare(VLicName, "Standard Edition", True) = 0) Then

                StartupHelpers.gLicenseTypeValue = Common.LicenseTypeEnum.LicenseTypeStandard

            ElseIf Not gFennodexEvalType = ReportConstants.FennodexEvalType.FennodexEvalTypeEval Then

                StartupHelpers.gLicenseTypeValue = Common.LicenseTypeEnum.LicenseTypeAdvanced

            End If

            If (oldLicenseType <> StartupHelpers.gLicenseTypeValue) Then
                ' Open report windows were built for the old edition, so the user is warned and
                ' every MDI child is closed before visibility is re-applied.
                If Not (MdiChildren.Length = 0) Then
                    MessageBox.Show("EVRENO will close all report windows in order to activate the fully licensed version.", "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    CloseAllChildForms()
                End If

                ApplyLicenseVisibility(StartupHelpers.gLicenseTypeValue)


                If StartupHelpers.gLicenseTypeValue = Common.LicenseTypeEnum.LicenseTypeStandard Then
                    ' Dropping to Standard removes existing scheduled tasks, as the message shown
                    ' in CleanScheduledTasks states Standard has no scheduled export.
                    CleanScheduledTasks()
                    HoverMenuItem.Text = "Shift to Advanced Edition"
                Else
                    HoverMenuItem.Text = "Shift to Standard Edition"
                End If
            End If

            ' Runs whether or not the edition changed, so the title reflects the evaluation flag
            ' just read.
            RefreshEditionMenu()

            ' Reached only if nothing above threw.
            giNthEvalDay = objLic.funReturnEvalStartDateInfo

        Catch ex As System.Exception
            StartupHelpers.WriteToLog("mdiEVRENO", "ShowAboutScreenFromLicenseComponent", ex.Message)
        End Try

    End Sub

    Private Sub HandleLicenseActivated(ByVal eType As LicenseComponentHost.LicenseComponent.ActivationType, ByVal AllowToShowAboutScreenAfterActivation As Boolean)
        Try
            ' The activation type is reinterpreted as the evaluation-type enumeration by its
            ' numeric value; these three values only write a log entry, and other values do
            ' nothing.
            Select Case CType(eType, ReportConstants.FennodexEvalType)
                Case ReportConstants.FennodexEvalType.FennodexEvalTypeEval, ReportConstants.FennodexEvalType.FennodexEvalTypeFullFeature, ReportConstants.FennodexEvalType.FennodexEvalTypeCorporate
                    WriteToLog("mdiEVRENO", "OnLicenseActivated", "New document limit was set")

            End Select

        Catch ex As System.Exception
            WriteToLog("mdiEVRENO", "OnLicenseActivated", ex.Message)
        End Try
    End Sub

    Private Sub OpenProductUpgradePage(ByVal ProceedToOnlineOrder As Boolean)
        Try
            ' Opens the upgrade web page with the shell's default handler; a failure, such as no
            ' associated browser, is shown in a message box rather than logged.
            Process.Start("http://www.productvendor.example")
        Catch ex As System.Exception
            MessageBox.Show(ex.Message, "OnProductUpgrade", MessageBoxButtons.OK)
        End Try
    End Sub

    Private Sub HandleAppDataFolderChange(ByVal szOldPath As String, ByVal szNewPath As String)
        Dim szSourcePath As String
        Try
            ' The new path is stored in the product configuration and saved to disk before the
            ' folders are created and the working directory is switched.
            ConfigurationManager.ProductConfig.CommonAppDataPath = szNewPath
            ConfigurationManager.Serialize()
            If System.IO.Directory.Exists(Common.CurrentPathofAppData("")) = False Then
                System.IO.Directory.CreateDirectory(Common.CurrentPathofAppData(""))
            End If


            If System.IO.Directory.Exists(Common.CurrentPath("")) = False Then
                System.IO.Directory.CreateDirectory(Common.CurrentPath(""))
            End If
            ' Changes the process-wide current directory, so later relative paths resolve inside
            ' the new folder.
            Environment.CurrentDirectory = Common.CurrentPath("")


            'following code is to check whether the old folder is EVRENO 9.X folder

            Dim newDir As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Common.CurrentPath(""))
            Dim oldDir As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(szOldPath)
            ' The copy or move is offered only when the old folder differs from the new one and
            ' the old path ends with "EVRENO 9.x". For example, changing "C:\Data\EVRENO 9.x" to
            ' "D:\Data\EVRENO 9.x" offers it, but re-selecting the same folder or leaving a folder
            ' with any other name only writes a log entry.
            If Not ((String.Compare(oldDir.FullName, newDir.FullName, StringComparison.InvariantCultureIgnoreCase) = 0) OrElse _
            (szOldPath.EndsWith("EVRENO" & Space(1) & "9.x", StringComparison.InvariantCultureIgnoreCase) = False)) Then
                Dim dlResult As DialogResult

                ' When the running check reports true (also the case when the check itself fails),
                ' only copying is offered, never moving; answering No leaves the old folder
                ' untouched.
                If EnsureApplicationInstanceRunning() Then
                    dlResult = MessageBox.Show("EVRENO is currently running. You will be able to copy all contents that are available upto this instance. Do you wish to proceed?" & _
                    vbCrLf & vbCrLf & "Note: You can manually copy all application settings and data later from the old folder location to the new folder location.", "Copy data", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If (dlResult = System.Windows.Forms.DialogResult.Yes) Then
                        szSourcePath = oldDir.FullName
                        CopyDirectoryRecursively(oldDir, newDir, False)
                    End If
                Else

                    ' Otherwise the user picks copy or move in the confirmation dialog; cancelling
                    ' skips the transfer and re-initialises the environment under a wait cursor.
                    Dim confirmDialog As New SettingsCopierConfirmationDialog()
                    If (confirmDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                        Dim bMoveSettings As Boolean = (confirmDialog.SettingsCopierConfirmationDialogResult = SettingsCopierConfirmationType.MoveSettings)
                        szSourcePath = oldDir.FullName
                        CopyDirectoryRecursively(oldDir, newDir, bMoveSettings)
                    Else
                        ' DoEvents lets the closed dialog repaint away before the possibly slow
                        ' initialisation runs.
                        Application.DoEvents()
                        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                        InitializeADEnv()
                        'Set the cursor to the default style
                        System.Windows.Forms.Cursor.Current = Cursors.Default

                    End If
                End If
            Else
                StartupHelpers.WriteToLog("mdiEVRENO", "OnAppDataFolderChange", "Move or Copy operation not triggered")
            End If
        Catch ex As System.Exception
            ' Any failure, including saving the configuration or creating folders, is reported and
            ' logged; steps already done are not undone.
            MessageBox.Show("The following error has occurred on changing Application Data Folder: " & vbCrLf & vbCrLf & ex.Message, "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            StartupHelpers.WriteToLog("mdiEVRENO", "OnAppDataFolderChange", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies or moves the files of one folder, recurses into each subfolder, and in move mode
    ''' removes the source folder if it is left empty. Items are handled one by one, so a single
    ''' failure is logged and the rest continue.
    ''' </summary>
    Private Sub CopyDirectoryRecursively(ByVal sourceDirectoryInfo As DirectoryInfo, _
        ByVal targetDirectoryInfo As DirectoryInfo, Optional ByVal blnmovefiles As Boolean = False)
        Try
            If blnmovefiles = True Then
                For Each file As FileInfo In sourceDirectoryInfo.GetFiles
                    Try
                        file.MoveTo(Path.Combine(targetDirectoryInfo.FullName, file.Name))
                    Catch ex As System.Exception
                        WriteToLog("mdiEVRENO", "copydirectoryrecursively", "movefiles(" & file.FullName & targetDirectoryInfo.FullName & ") " & ex.Message)
                    End Try

                Next
            Else
                For Each file As FileInfo In sourceDirectoryInfo.GetFiles
                    Try
                        ' CopyTo without overwrite throws if the target file already exists, so
                        ' existing files in the new folder are kept and the clash is only logged.
                        file.CopyTo(Path.Combine(targetDirectoryInfo.FullName, file.Name))
                    Catch ex As System.Exception
                        WriteToLog("mdiEVRENO", "copydirectoryrecursively", "copyfiles(" & file.FullName & targetDirectoryInfo.FullName & ") " & ex.Message)
                    End Try

                Next
            End If
            For Each subdir As DirectoryInfo In sourceDirectoryInfo.GetDirectories
                Try
                    ' CreateSubdirectory returns the existing folder if it is already there, so
                    ' merging into a populated target works; recursion is depth-first.
                    CopyDirectoryRecursively(subdir, targetDirectoryInfo.CreateSubdirectory(subdir.Name), blnmovefiles)
                Catch ex As System.Exception
                    WriteToLog("mdiEVRENO", "copydirectoryrecursively", "recursive(" & subdir.FullName & targetDirectoryInfo.FullName & ") " & ex.Message)
                End Try

            Next
            ' Because subfolders were handled first, emptied ones are already deleted, so a fully
            ' moved tree is removed bottom-up; a folder still holding anything, such as a file
            ' that failed to move, is kept.
            If blnmovefiles = True Then
                Try
                    Dim strsubfilearray() As String
                    ' The first array holds subfolders and the second holds files; the folder is
                    ' deleted only when both are empty.
                    strsubfilearray = System.IO.Directory.GetDirectories(sourceDirectoryInfo.FullName)
                    If strsubfilearray.Length = 0 Then

                        Dim strsubfoldarray() As String
                        strsubfoldarray = System.IO.Directory.GetFiles(sourceDirectoryInfo.FullName)
                        If strsubfoldarray.Length = 0 Then
                            sourceDirectoryInfo.Delete()
                        End If

                    End If

                Catch ex As System.Exception
                    WriteToLog("mdiEVRENO", "copydirectoryrecursively", "delete empty directory(" & sourceDirectoryInfo.FullName & targetDirectoryInfo.FullName & ") " & ex.Message)
                End Try

            End If

        Catch ex As System.Exception
            ' Reached only for failures outside the per-item handlers, such as listing the source
            ' folder's files or subfolders.
            MessageBox.Show("unable to copy existing settings to the new location due to the following error" & vbCrLf _
            & vbCrLf & ex.Message, "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            WriteToLog("mdiEVRENO", "copydirectoryrecursively", ex.Message & sourceDirectoryInfo.FullName & targetDirectoryInfo.FullName)
        End Try

    End Sub

    ''' <summary>
    ''' Determine whether an instance of EVRENO application is already running
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function EnsureApplicationInstanceRunning() As Boolean
        Dim blnApplicationOpened As Boolean = False
        Dim aProcesses As Process() = Nothing

        Try
            ' Looks up processes by that name; any match counts as running, including this process
            ' if it runs under that name.
            aProcesses = Process.GetProcessesByName("ARK for Active Directory")

            If ((aProcesses Is Nothing) = True OrElse aProcesses.Length <= 0) Then
                'do nothing
            Else
                blnApplicationOpened = True
            End If
        Catch ex As System.InvalidOperationException
            ' Both handlers assume an instance is running on error, which makes
            ' HandleAppDataFolderChange fall back to the copy-only prompt.
            blnApplicationOpened = True
            WriteToLog("mdiEVRENO", "EnsureApplicationInstanceRunning", ex.Message)
        Catch ex As System.Exception
            blnApplicationOpened = True
            WriteToLog("mdiEVRENO", "EnsureApplicationInstanceRunning", ex.Message)
        End Try
        Return blnApplicationOpened
    End Function


    Private Sub ToggleEditionClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HoverMenuItem.Click
        Dim elicenseTypeValue As EVRENOManager60.Support.Common.LicenseTypeEnum = gLicenseTypeValue
        ' Switching is refused while any MDI child is open, because those windows were built for
        ' the current edition; the message reuses the item's own text.
        If (Not MdiChildren.Length = 0) Then
            MessageBox.Show("You must close all child windows before you can " & HoverMenuItem.Text & " of EVRENO.", "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Tag "1" (compared case-insensitively) switches to Standard; anything else, including "2"
        ' or an unset Tag, switches to Advanced. The Tag is flipped so the next click goes the
        ' other way.
        If (String.Compare(HoverMenuItem.Tag, "1", True) = 0) Then
            gLicenseTypeValue = Common.LicenseTypeEnum.LicenseTypeStandard
            HoverMenuItem.Text = "Switch to Advanced Edition"
            HoverMenuItem.Tag = "2"
        Else
            gLicenseTypeValue = Common.LicenseTypeEnum.LicenseTypeAdvanced
            HoverMenuItem.Text = "Switch to Standard Edition"
            HoverMenuItem.Tag = "1"
        End If

        ' The title and item are refreshed first, then visibility is applied from the updated
        ' global.
        RefreshEditionMenu()
        ApplyLicenseVisibility(gLicenseTypeValue)
    End Sub


    Private Sub OnMainMenuMouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HoverMenuItem.MouseEnter
        Me.Cursor = Cursors.Hand
        ' The tooltip is attached to the main menu rather than the item itself, and its wording
        ' names the edition opposite to the current one.
        UpdateEditionToolTip()

    End Sub

    Private Sub OnMainMenuMouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HoverMenuItem.MouseLeave

        Me.Cursor = Cursors.Arrow
        ' Removing all tooltips on leave pairs with UpdateEditionToolTip on enter, so no stale
        ' text remains.
        Me.ToolTip1.RemoveAll()
    End Sub


    Private Sub UpdateEditionToolTip()
        With Me.ToolTip1
            .ShowAlways = True
            .IsBalloon = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Change Edition"
            If StartupHelpers.gLicenseTypeValue = Common.LicenseTypeEnum.LicenseTypeAdvanced Then

                .SetToolTip(Me.MainMenu1, "Click here to switch to Standard Edition view.")
            Else
                .SetToolTip(Me.MainMenu1, "Click here to switch to Advanced Edition view.")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Close all the child window of EVRENO
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CloseAllChildForms()
        Try
            Dim k As Integer
            ' The loop runs from the end because closing a form removes it from OpenForms and
            ' would shift the later indexes.
            If Application.OpenForms.Count > 1 Then
                For k = Application.OpenForms.Count - 1 To 0 Step -1
                    ' Only MDI children are closed; this window and any other top-level forms stay
                    ' open.
                    If (Application.OpenForms(k).IsMdiChild = True) Then
                        Application.OpenForms(k).Close()
                    End If

                Next
            End If

        Catch ex As System.Exception
            WriteToLog("mdiEVRENO", "CloseAllChildForm", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Delete the scheduled tasks that are not available in Standard Edition
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CleanScheduledTasks()
        Dim objScheduler As Object
        Dim oledbAdapter As OleDbDataAdapter
        Dim oledbConn As OleDbConnection
        Dim dsResult As DataSet
        Dim strDbPath As String
        Dim strTaskName As String
        Dim drTask As DataRow
        Dim dtTasks As DataTable = Nothing
        drTask = Nothing
        strTaskName = String.Empty
        oledbConn = Nothing
        oledbAdapter = Nothing
        dsResult = Nothing
        ' Task rows live in a settings database file under the installed ProgramData location,
        ' read through OLE DB.
        strDbPath = Common.RetrieveDataFromInstallState("ProgramData") & "\EVRENOSettings.src"
        Try
            If ReportFunctions.OpenOLEDBConnection(oledbConn, strDbPath) Then
                oledbAdapter = New OleDbDataAdapter("Select * From tblScheduleMain", oledbConn)
                dsResult = New DataSet()
                oledbAdapter.Fill(dsResult, "ResultTable")
                ' With no rows, the scheduler isn't created and no message is shown; the
                ' connection is still closed.
                If dsResult.Tables("ResultTable").Rows.Count > 0 Then
                    dtTasks = dsResult.Tables("ResultTable")
                    ' The scheduler COM object is created by its ProgID and used late-bound, so
                    ' its member names are checked only at run time.
                    objScheduler = CreateObject("ARKADSCHEDULEMGR.JobScheduler")
                    objScheduler.ScheduleHandle = "EVRENOScheduleMgrLIB_1286"
                    MessageBox.Show("The Power Export feature (Scheduled Tasks) is not available in Standard Edition. Scheduled tasks created previously will now be deleted.", "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    For Each drTask In dtTasks.Rows
                        Try
                            strTaskName = drTask("Task Name").ToString()
                            ' A task is removed only when it has a name, still exists in the
                            ' system scheduler and isn't running; running tasks stay in both the
                            ' scheduler and the table. Removal from the scheduler comes before
                            ' deleting its database row.
                            If Not String.IsNullOrEmpty(strTaskName) Then
                                If Pelvera.Windows.Application.Schedule.ScheduleTaskSettings.IsTaskExists(strTaskName, False) Then
                                    If Not Pelvera.Windows.Application.Schedule.ScheduleTaskSettings.IsTaskRunning(strTaskName) Then
                                        objScheduler.DeleteTask(strTaskName)
                                        DeleteTaskFromDB(strTaskName)
                                    End If
                                End If
                            End If
                        Catch ex As System.Exception
                            ' A failure on one task is logged and the loop moves on to the next.
                            WriteToLog("TaskCleaner.Startup", "CleanScheduledTasks", ex.Message)
                        End Try
                    Next
                End If
                ReportFunctions.CloseOLEDBConnection(oledbConn)
            End If
        Catch ex As System.Exception
            WriteToLog("mdiEVRENO", "CleanScheduledTasks", ex.Message)
        Finally
            ' Closes the connection here if an exception skipped the normal close above.
            If oledbConn IsNot Nothing AndAlso oledbConn.State <> ConnectionState.Closed Then
                oledbConn.Close()
                oledbConn = Nothing
            End If
            If dtTasks IsNot Nothing Then dtTasks.Dispose()
            dtTasks = Nothing
            dsResult = Nothing
            oledbAdapter = Nothing
        End Try
    End Sub

End Class
End Namespace
