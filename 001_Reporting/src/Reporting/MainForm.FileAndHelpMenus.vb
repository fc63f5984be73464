' Handles the main window's File, View and Help menu commands and its activation and closing
' events. The new-report commands pass a domain-selection object into a modal connection dialog or
' wizard, then copy its connection id, domain, host and credentials onto a new report child window
' and show it. The export, email, customize and refresh commands find the active child window by
' its Name string, cast it to the matching form type and call that form's own method. Global
' licence state decides whether the about screen appears and whether the main window closes
' itself. Closing writes the startup settings table to XML, and after closing any .ark files in
' the current path are deleted.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Pelvera.ReportServices
Imports System.Management
Imports System.Management.Automation
Imports App.Hosting

Namespace Reporting
Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents ToolStripContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ReportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents AzureImageList As System.Windows.Forms.ImageList
    Friend WithEvents WindowMenuItem3 As System.Windows.Forms.ToolStripMenuItem

    Private WithEvents mobjBuiltinReport As EVRENO.frmViewBuiltinReport

    Private _actionPaneShown As Boolean = True
    Private _reportTable As New DataTable
    Public WithEvents Processs As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)
    ''' <summary>
    ''' These delegates are built once when the form is constructed, so each handler has one
    ''' delegate instance bound to this form for its lifetime.
    ''' </summary>
    Private _appDataFolderChangedHandler As New LicenseComponentHost.LicenseComponent.AppDataFolderChangedHandler(AddressOf HandleAppDataFolderChange)
    Private _licenseActivatedHandler As New LicenseComponentHost.LicenseComponent.LicenseActivatedHandler(AddressOf HandleLicenseActivated)
    Private _productUpgradeHandler As New LicenseComponentHost.LicenseComponent.ProductUpgradeHandler(AddressOf OpenProductUpgradePage)
    Private _isDirty As Boolean = False
    Private _auditLogCollapsed As Boolean = False
    Private _isAuditLogReport As Boolean = False
    Private _isSavedReport As Boolean = False
    Public IsCollected As Boolean = False

    ''' <summary>
    ''' The getter and setter share the backing field directly. A DataTable is a reference type, so
    ''' callers and this form work on the same table object.
    ''' </summary>
    Public Property ConnectionMGRFromXMLtoDataTable As DataTable
        Get
            Return _connectionSettingsTable
        End Get
        Set(value As DataTable)
            _connectionSettingsTable = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as the property above, backed by a separate table field.
    ''' </summary>
    Public Property ConnectionAzureMGRFromXMLtoDataTable As DataTable
        Get
            Return _azureConnectionSettingsTable
        End Get
        Set(value As DataTable)
            _azureConnectionSettingsTable = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _isReportRunning under a different name. The getter returns its value by
    ''' assigning to the property name.
    ''' </summary>
    Public Property BuiltinReportWindowState As Boolean
        Get
            BuiltinReportWindowState = _isReportRunning

        End Get
        Set(value As Boolean)
            _isReportRunning = value

        End Set
    End Property

    ''' <summary>
    ''' InitializeComponent has to run before any designer-created control or menu item is used,
    ''' including the WithEvents fields that the handlers below are bound to.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Opens a new insight report window for a domain chosen in the connection dialog. Nothing is
    ''' shown if the dialog is cancelled or the selection is invalid.
    ''' </summary>
    Public Sub mnuFileNewInsightReport_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuFileNewInsightReport.Click
        Dim frmDomainSelectionObjforInsightReport As frmConnectionManager
        Dim DomainSelectionObject As DomainSelectionInfo
        Dim frmInsightReportObj As InsightReportForm

        On Error GoTo ErrorHandler
        frmDomainSelectionObjforInsightReport = New frmConnectionManager
        DomainSelectionObject = New DomainSelectionInfo

        ' The moniker type is set on the shared selection object before ShowDialog, because the
        ' dialog fills in this same object and the code reads it back afterwards.
        DomainSelectionObject.MonikerType = ReportConstants.MonikerType2.MonikerTypeLDAP
        frmDomainSelectionObjforInsightReport.DomainSelectionObject = DomainSelectionObject
        ' Removing these three nodes by key changes only this dialog instance, so its tree shows
        ' only the remaining configuration pages.
        frmDomainSelectionObjforInsightReport.TvwADReportConfiguration.Nodes.Remove(frmDomainSelectionObjforInsightReport.TvwADReportConfiguration.Nodes("AzureADReport"))
        frmDomainSelectionObjforInsightReport.TvwADReportConfiguration.Nodes.Remove(frmDomainSelectionObjforInsightReport.TvwADReportConfiguration.Nodes("EMailSettings"))
        frmDomainSelectionObjforInsightReport.TvwADReportConfiguration.Nodes.Remove(frmDomainSelectionObjforInsightReport.TvwADReportConfiguration.Nodes("ProfileManager"))
        frmDomainSelectionObjforInsightReport.ShowDialog()

        ' Both checks have to pass. A cancelled dialog or an invalid selection falls through to
        ' cleanup without opening a window.
        If DomainSelectionObject.IsDialogCanceled = False Then

            If DomainSelectionObject.IsDomainSelectionValid = True Then

                frmInsightReportObj = New InsightReportForm
                frmInsightReportObj.CurrentConnectionObjectID = DomainSelectionObject.ConnectionObjectID
                frmInsightReportObj.CurrentDomainName = DomainSelectionObject.DomainName
                frmInsightReportObj.CurrentHostName = DomainSelectionObject.DCName
                frmInsightReportObj.PasswordValue = DomainSelectionObject.AuthInfo
                frmInsightReportObj.UserNameValue = DomainSelectionObject.UserName
                ' This command always clears the window's action pane key. The new AD report
                ' command instead passes _actionPaneNodeKey when it is set.
                frmInsightReportObj.ActionPaneNodeKey = String.Empty
                frmInsightReportObj.Show()

            End If
        End If
' Reached both by normal fall-through and by Resume from the error handler, so the cleanup below
' runs on every path. Clearing _actionPaneNodeKey stops a key from carrying over into the next
' command.
ErrorHandlerBreak:

        My.Forms.DomainSelectionForm = Nothing
        DomainSelectionObject = Nothing
        _actionPaneNodeKey = String.Empty

        Exit Sub
ErrorHandler:

        ' Any runtime error in the method is logged, then Resume jumps to the cleanup label, which
        ' also resets the Err state.
        WriteToLog(Err.Number, Err.Description, "mdiEVRENO", "mnuFileNewInsightReport_Click", "")
        Resume ErrorHandlerBreak

    End Sub
    ''' <summary>
    ''' Runs the permissions wizard, checks the values it returned, then shows a permissions report
    ''' window and starts collecting data. Each empty or unknown value is logged and stops the
    ''' window from being shown.
    ''' </summary>
    Public Sub mnuFileNewPermissionsReport_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuFileNewPermissionsReport.Click

        ' Starts as False, the Boolean default. Each failed check below sets it to True, and a
        ' single True is enough to suppress the report window.
        Dim blnCleanupOnError As Boolean
        Dim strPermissionReportType As ReportConstants.PermissionsReportType2
        Dim DomainSelectionObject As DomainSelectionInfo
        Dim frmPermissionsReportObj As PermissionsReportForm
        Dim strConnectionObjectID As String
        Dim strDomainName As String

        On Error GoTo ErrorHandler
        strConnectionObjectID = String.Empty
        strDomainName = String.Empty
        Dim frmPermissionReportsDetailsObj As PermissionsReportOptions

        frmPermissionReportsDetailsObj = New PermissionsReportOptions
        'Displaying form for PermisisionReportDetails
        My.Forms.ViewPermissionsReportsWizard.ReportSelectionInfoObject = frmPermissionReportsDetailsObj
        My.Forms.ViewPermissionsReportsWizard.ShowDialog()
        ' Setting the My.Forms default instance to Nothing disposes it, so the next use of the
        ' wizard starts from a fresh form.
        My.Forms.ViewPermissionsReportsWizard = Nothing

        If frmPermissionReportsDetailsObj.IsDialogCanceled = False Then
            DomainSelectionObject = frmPermissionReportsDetailsObj.DomainSelectionInfoObject
            ' When the wizard returns no selection object, the connection id and domain name stay
            ' empty and the flag stays False, so the window below is still created with empty
            ' values.
            If Not DomainSelectionObject Is Nothing Then
                If DomainSelectionObject.IsDomainSelectionValid = True Then
                    Dim strDomainSid As String
                    strDomainSid = String.Empty

                    strConnectionObjectID = DomainSelectionObject.ConnectionObjectID
                    If String.IsNullOrEmpty(strConnectionObjectID) Then
                        WriteToLog(0, "ConnectionObjectID is empty", "mdiEVRENO", "mnuFileNewPermissionsReport_Click", "")
                        blnCleanupOnError = True
                    End If

                    strDomainName = String.Empty
                    strDomainName = DomainSelectionObject.DomainName
                    If String.IsNullOrEmpty(strDomainName) Then
                        WriteToLog(0, "Domain Name is empty", "mdiEVRENO", "mnuFileNewPermissionsReport_Click", "")
                        blnCleanupOnError = True
                    End If

                End If
            Else
                blnCleanupOnError = False
            End If


            If blnCleanupOnError = False Then
                frmPermissionsReportObj = New PermissionsReportForm

                frmPermissionsReportObj.CurrentConnectionObjectID = strConnectionObjectID
                frmPermissionsReportObj.CurrentDomainName = strDomainName

                ' The same local variable holds the report name and then the target server name.
                ' Each value is assigned to the window before it is checked.
                Dim strReportName As String
                strReportName = String.Empty
                strReportName = frmPermissionReportsDetailsObj.PermissionsReportName
                frmPermissionsReportObj.CurrentReportName = strReportName
                If String.IsNullOrEmpty(strReportName) Then
                    WriteToLog(0, "PermisionsReportName is empty", "mdiEVRENO", "mnuFileNewPermissionsReport_Click", "")
                    blnCleanupOnError = True
                End If

                strReportName = String.Empty
                strReportName = frmPermissionReportsDetailsObj.TargetServerName
                frmPermissionsReportObj.CurrentHostName = strReportName
                If String.IsNullOrEmpty(strReportName) Then
                    WriteToLog(0, "TargetServerName is empty", "mdiEVRENO", "mnuFileNewPermissionsReport_Click", "")
                    blnCleanupOnError = True
                End If

                ' The Unknown value is overwritten at once by the wizard's choice. If the result
                ' is still Unknown, the report type is treated as invalid.
                strPermissionReportType = ReportConstants.PermissionsReportType2.PermissionsReportTypeUnknown
                strPermissionReportType = frmPermissionReportsDetailsObj.PermissionsReportType
                frmPermissionsReportObj.PermissionsReportType = strPermissionReportType

                If strPermissionReportType = ReportConstants.PermissionsReportType2.PermissionsReportTypeUnknown Then
                    WriteToLog(0, "PermissionsReportType is invalid", "mdiEVRENO", "mnuFileNewPermissionsReport_Click", "")
                    blnCleanupOnError = True
                End If
                ' The form object is created and filled even when a check fails, but it is shown
                ' only when every check passed. CollectData(False) runs after Show, so data is
                ' gathered in a window that is already visible.
                If blnCleanupOnError = False Then

                    frmPermissionsReportObj.Show()
                    frmPermissionsReportObj.CollectData(False)
                End If

            End If
        Else
            ' When the wizard is cancelled, the connection named by the selection's
            ' ConnectionObjectID is removed from gobjConnectionMGR.
            DomainSelectionObject = frmPermissionReportsDetailsObj.DomainSelectionInfoObject
            If Not DomainSelectionObject Is Nothing Then
                gobjConnectionMGR.RemoveConnection(DomainSelectionObject.ConnectionObjectID)
            End If
        End If

ErrorHandlerBreak:

        My.Forms.DomainSelectionForm = Nothing
        DomainSelectionObject = Nothing
        frmPermissionReportsDetailsObj = Nothing
        Exit Sub
ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "mdiEVRENO", "mnuFileNewPermissionsReport_Click", "")
        Resume ErrorHandlerBreak


    End Sub

    ''' <summary>
    ''' Opens a second AD report window that repeats the active one's selected tree node, report,
    ''' domain, host, connection and filters.
    ''' </summary>
    Public Sub mnuFileNewWindow_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuFileNewWindow.Click
        Dim frmADReportNew As ADReportsForm
        Dim strSelectedNodeKey As String
        Dim strDomainName As String
        Dim strReportID As String
        Dim strConnectionObjectID As String

        Me.Refresh()
        ' The empty branch makes the command do nothing when no child is active. Only a child
        ' named frmADReports whose window type is StandardReportWindow is duplicated.
        If ActiveMdiChild Is Nothing Then
        ElseIf ActiveMdiChild.Name = "frmADReports" Then
            If DirectCast(ActiveMdiChild, ADReportsForm).WindowType = ReportConstants.ReportWindowKind.StandardReportWindow Then
                strSelectedNodeKey = DirectCast(ActiveMdiChild, ADReportsForm).GetSelectedTreeNodeKey()
                strReportID = DirectCast(ActiveMdiChild, ADReportsForm).CurrentReportID
                strDomainName = DirectCast(ActiveMdiChild, ADReportsForm).GetSelectedDomainName()
                strConnectionObjectID = DirectCast(ActiveMdiChild, ADReportsForm).CurrentConnectionObjectID()
                ' The active window's connection id is passed through GetDomainContextInfo, and
                ' the new window gets that result rather than the raw id.
                strConnectionObjectID = GetDomainContextInfo(strConnectionObjectID)

                frmADReportNew = New ADReportsForm
                ' Filter items are copied and auto-select is set up before Show. With AutoSelect
                ' on, the new window receives the node key and report id to select.
                CopyFilterItems(frmADReportNew, DirectCast(ActiveMdiChild, ADReportsForm))
                frmADReportNew.AutoSelect = True
                frmADReportNew.AutoSelectTreeNodeKey = strSelectedNodeKey
                frmADReportNew.AutoSelectReportID = strReportID
                frmADReportNew.CurrentDomainName = strDomainName
                frmADReportNew.CurrentConnectionObjectID = strConnectionObjectID
                frmADReportNew.CurrentHostName = DirectCast(ActiveMdiChild, ADReportsForm).CurrentHostName
                frmADReportNew.Show()
                ' ResizeADReportWindow is called only after Show, once the window has been
                ' created.
                frmADReportNew.ResizeADReportWindow()
            End If
        End If
    End Sub


    ''' <summary>
    ''' The help file path is built from the application's startup folder, so it does not depend on
    ''' the current directory.
    ''' </summary>
    Public Sub mnuHelpContents_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuHelpContents.Click
        'Display the EVRENO help file
        LaunchHelpFile(Me, System.Windows.Forms.Application.StartupPath & "\EVRENO.CHM", "")
    End Sub

    Public Sub mnuHelpReadMe_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuHelpReadMe.Click

        'Check the existence of the readme file. If available then display it

        If Len(Dir(ProgramFilePath("readme.txt", True), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) Then
            My.Forms.ReadMeForm.ShowDialog()
        End If

    End Sub

    Public Sub mnuHelpTips_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuHelpTips.Click
        My.Forms.StartupTipsForm.ShowDialog()
        ' Clearing the default instance after the modal dialog closes means the next call builds a
        ' new tips form.
        My.Forms.StartupTipsForm = Nothing
    End Sub

    ''' <summary>
    ''' A startup check that runs its body at most once. It shows the about screen for
    ''' evaluation-type licences, closes the main window when the licence is expired or missing, and
    ''' otherwise shows tips if the ShowTips setting is on. On Error Resume Next lets later steps
    ''' run even if an earlier one fails.
    ''' </summary>
    Private Sub CheckLicenseAndShowTips(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next
        If _isActionPaneVisible Then
            Exit Sub
        End If
        If Not _isAutoHideEnabled Then
            Exit Sub
        End If
        ' The flag is set before any dialog is shown, so a second call to this handler exits at
        ' the first check.
        _isActionPaneVisible = True

        ' The about screen is shown in its startup mode (True) for eval, full-feature and expired
        ' types, or whenever gblnEvalExpired is set. Other licence types skip it.
        If gFennodexEvalType = ReportConstants.FennodexEvalType.FennodexEvalTypeEval OrElse gFennodexEvalType = ReportConstants.FennodexEvalType.FennodexEvalTypeFullFeature OrElse gFennodexEvalType = ReportConstants.FennodexEvalType.FennodexEvalTypeExpired OrElse gblnEvalExpired Then
            ShowAboutScreenFromLicenseComponent(Me, True, pbLogo.Image)
        End If

        ' An expired evaluation or an empty gstrLicenseType closes the main window here, which
        ' raises the closing handlers below.
        If gFennodexEvalType = ReportConstants.FennodexEvalType.FennodexEvalTypeExpired OrElse gblnEvalExpired OrElse String.IsNullOrEmpty(gstrLicenseType) Then
            Me.Close()
        Else
            ' Under Option Strict Off, the setting value is converted to Boolean for this test.
            If ApplicationSettingsValue("ShowTips") Then
                mnuHelpTips_Click(mnuHelpTips, New EventArgs())
            End If
            _isGridLoaded = True
        End If
        _isGridLoaded = False
    End Sub

    ''' <summary>
    ''' The placeholder panel is hidden each time the main window is activated.
    ''' </summary>
    Private Sub OnActivatedHideTempPanel(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        TempPanelToAvoidFlicker.Visible = False
    End Sub


    ''' <summary>
    ''' Saves startup settings while the main window closes. The close can be cancelled, but the
    ''' unmanaged audit report is deleted and the settings are written and cleared either way.
    ''' </summary>
    Private Sub OnFormClosingSaveStartup(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Starts from the cancel state already in the event args, so an earlier cancel is kept and
        ' can only be added to here.
        Dim blnCancel As Boolean = e.Cancel
        Dim intCloseReason As System.Windows.Forms.CloseReason = e.CloseReason

        ' While _isGridLoaded is True the close is cancelled, but the steps below still run.
        If _isGridLoaded = True Then
            blnCancel = True
        End If
        'Deleting UnmanagedAudit Report
        DeleteUnmanagedAuditReport()

        'Clear the start up setting table before exiting
        If WriteApplicationStartUpSettingsToXML(EVRENOManager60.Support.Common.ApplicationSettingsPath("StartupSettings.XML"), gdtStartUpTable) = False Then
            WriteToLog("mdiEVRENO", "mdiEVRENO_FormClosing", "Problem in writing startup settings to XML file", 0L, "", "")
        End If
        ' The global table is released after writing, whether or not the write succeeded.
        gdtStartUpTable = Nothing

        ' Cancel is written back only at the end, after the audit report has been deleted and the
        ' settings saved.
        e.Cancel = blnCancel
    End Sub

    ''' <summary>
    ''' After the main window has closed, deletes every .ark file that matches the wildcard in the
    ''' current path.
    ''' </summary>
    Private Sub OnFormClosedDeleteAuditFiles(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        ' Kill raises an error when no file matches the pattern. That case ends up in the Catch
        ' block too, and only a log entry is written.
        Try
            'clean up code
            Kill(EVRENOManager60.Support.Common.CurrentPath("*.ark"))

        Catch objException As Exception

            WriteToLog(Err.Number, Err.Description, "mdiEVRENO", "mdiEVRENO_FormClosed", "")

        End Try

    End Sub

    Public Sub mnuFileConnectAs_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuFileConnectAs.Click
        'Display the change Connection dialog
        Me.Refresh()

        ' The popup item is passed as the sender, so ConnectActiveReportAs behaves as if that
        ' popup item had been clicked.
        ConnectActiveReportAs(PopupGridExtraItem, New EventArgs)

    End Sub

    Public Sub mnuFileExit_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuFileExit.Click
        'Exit the EVRENO UI
        Me.Close()
    End Sub

    ''' <summary>
    ''' Exports the active child report. The child's Name is compared, case-sensitively, with each
    ''' known form name, and the child is cast to that form type. A name not in the list, or no
    ''' active child, does nothing.
    ''' </summary>
    Public Sub mnuFileExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileExport.Click
        Dim strChildFormName As String
        If ActiveMdiChild Is Nothing Then
        Else
            ' Refresh repaints the main window so the menu is cleared from the screen before the
            ' child's export dialog opens.
            Me.Refresh()
            strChildFormName = ActiveMdiChild.Name

            If strChildFormName = "frmADReports" Then
                DirectCast(ActiveMdiChild, ADReportsForm).ExportOrEmailCurrentReport("Export")
            ElseIf strChildFormName = "frmForestReports" Then
                DirectCast(ActiveMdiChild, ForestReportForm).ExportOrEmailCurrentReport("Export")
            ElseIf strChildFormName = "frmCustomReports" Then
                DirectCast(ActiveMdiChild, CustomReportForm).ExportOrEmailCurrentReport("Export")
            ElseIf strChildFormName = "frmPermissionsReports" Then
                DirectCast(ActiveMdiChild, PermissionsReportForm).ExportOrEmailCurrentReport("Export")
            ElseIf strChildFormName = "frmBuiltinReport" Then
                DirectCast(ActiveMdiChild, BuiltinReportForm).ExportOrEmailCurrentReport("Export")
            ElseIf strChildFormName = "frmInsightReports" Then
                DirectCast(ActiveMdiChild, InsightReportForm).ExportOrEmailCurrentReport("Export")
            ElseIf strChildFormName = "frmADSummary" Then
                DirectCast(ActiveMdiChild, EVRENO.frmADSummary).ExportOrEmailCurrentReport("Export")

            ElseIf strChildFormName = "ADSummaryDetails" Then
                DirectCast(ActiveMdiChild, EVRENO.ADSummaryDetails).ExportOrEmailCurrentReport("Export")
            ElseIf strChildFormName = "frmQuickReports" Then
                DirectCast(ActiveMdiChild, EVRENO.frmQuickReports).ExportOrEmailCurrentReport("Export")
            ElseIf strChildFormName = "frmPowerSearchReports" Then
                DirectCast(ActiveMdiChild, EVRENO.frmPowerSearchReports).ExportOrEmailCurrentReport("Export")
            ElseIf strChildFormName = "frmAccountSearchReports" Then
                DirectCast(ActiveMdiChild, EVRENO.frmAccountSearchReports).ExportOrEmailCurrentReport("Export")
            ElseIf strChildFormName = "frmTerminalServicesReports" Then
                DirectCast(ActiveMdiChild, EVRENO.frmTerminalServicesReports).ExportOrEmailCurrentReport("Export")
            ElseIf strChildFormName = "frmCompareReports" Then
                DirectCast(ActiveMdiChild, EVRENO.frmCompareReports).ExportOrEmailCurrentReport("Export")
            End If

        End If

    End Sub
    'Email...
    Private Sub EmailActiveReport(ByVal sender As Object, ByVal e As EventArgs) Handles PasteMenuItem.Click
        Dim strChildFormName As String
        If ActiveMdiChild Is Nothing Then
        Else
            Me.Refresh()
            strChildFormName = ActiveMdiChild.Name
            If strChildFormName = "frmADReports" Then
                DirectCast(ActiveMdiChild, ADReportsForm).ExportOrEmailCurrentReport("email")
            ElseIf strChildFormName = "frmForestReports" Then
                DirectCast(ActiveMdiChild, ForestReportForm).ExportOrEmailCurrentReport("email")
            ElseIf strChildFormName = "frmCustomReports" Then
                DirectCast(ActiveMdiChild, CustomReportForm).ExportOrEmailCurrentReport("email")
            ElseIf strChildFormName = "frmPermissionsReports" Then
                DirectCast(ActiveMdiChild, PermissionsReportForm).ExportOrEmailCurrentReport("email")
            ElseIf strChildFormName = "frmBuiltinReport" Then
                DirectCast(ActiveMdiChild, BuiltinReportForm).ExportOrEmailCurrentReport("email")
            ElseIf strChildFormName = "frmInsightReports" Then
                DirectCast(ActiveMdiChild, InsightReportForm).ExportOrEmailCurrentReport("email")
            ElseIf strChildFormName = "frmADSummary" Then
                DirectCast(ActiveMdiChild, EVRENO.frmADSummary).ExportOrEmailCurrentReport("email")
            ElseIf strChildFormName = "ADSummaryDetails" Then
                DirectCast(ActiveMdiChild, EVRENO.ADSummaryDetails).ExportOrEmailCurrentReport("email")
            ElseIf strChildFormName = "frmQuickReports" Then
                DirectCast(ActiveMdiChild, EVRENO.frmQuickReports).ExportOrEmailCurrentReport("email")
            ElseIf strChildFormName = "frmPowerSearchReports" Then
                DirectCast(ActiveMdiChild, EVRENO.frmPowerSearchReports).ExportOrEmailCurrentReport("email")
            ElseIf strChildFormName = "frmAccountSearchReports" Then
                DirectCast(ActiveMdiChild, EVRENO.frmAccountSearchReports).ExportOrEmailCurrentReport("email")
            ElseIf strChildFormName = "frmTerminalServicesReports" Then
                DirectCast(ActiveMdiChild, EVRENO.frmTerminalServicesReports).ExportOrEmailCurrentReport("email")
            ElseIf strChildFormName = "frmCompareReports" Then
                DirectCast(ActiveMdiChild, EVRENO.frmCompareReports).ExportOrEmailCurrentReport("email")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Opens a new AD reports window for a domain chosen in the connection dialog. It follows the
    ''' same steps as the insight report command, but also passes the user name and password and any
    ''' pending action pane key.
    ''' </summary>
    Public Sub mnuFileNewReport_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuFileNewReport.Click
        'Display UI to create inventory on a domain. and create a new ADReports Window
        Dim objNewADReportsWindow As ADReportsForm
        Dim DomainSelectionObject As DomainSelectionInfo
        Dim frmDomainSelectionObj As frmConnectionManager
        On Error GoTo ErrorHandler
        DomainSelectionObject = New DomainSelectionInfo
        frmDomainSelectionObj = New frmConnectionManager
        frmDomainSelectionObj.TvwADReportConfiguration.Nodes.Remove(frmDomainSelectionObj.TvwADReportConfiguration.Nodes("AzureADReport"))
        frmDomainSelectionObj.TvwADReportConfiguration.Nodes.Remove(frmDomainSelectionObj.TvwADReportConfiguration.Nodes("EMailSettings"))
        frmDomainSelectionObj.TvwADReportConfiguration.Nodes.Remove(frmDomainSelectionObj.TvwADReportConfiguration.Nodes("ProfileManager"))

        'Displaying form for Domain Selection
        DomainSelectionObject.MonikerType = ReportConstants.MonikerType2.MonikerTypeLDAP
        frmDomainSelectionObj.DomainSelectionObject = DomainSelectionObject

        frmDomainSelectionObj.ShowDialog()

        If DomainSelectionObject.IsDialogCanceled = False Then

            If DomainSelectionObject.IsDomainSelectionValid = True Then

                objNewADReportsWindow = New ADReportsForm()

                objNewADReportsWindow.CurrentConnectionObjectID = DomainSelectionObject.ConnectionObjectID

                objNewADReportsWindow.CurrentDomainName = DomainSelectionObject.DomainName
                objNewADReportsWindow.CurrentHostName = DomainSelectionObject.DCName
                objNewADReportsWindow.UserName = DomainSelectionObject.UserName
                objNewADReportsWindow.PassWord = DomainSelectionObject.AuthInfo

                ' _actionPaneNodeKey is shared form state, read here and cleared at the cleanup
                ' label, so a key set elsewhere reaches only the next new window.
                If Not String.IsNullOrEmpty(_actionPaneNodeKey) Then
                    objNewADReportsWindow.ActionPaneNodeKey = _actionPaneNodeKey
                Else
                    objNewADReportsWindow.ActionPaneNodeKey = String.Empty
                End If

                objNewADReportsWindow.Show()

                ' Resizing happens after Show, as in the new-window command.
                objNewADReportsWindow.ResizeADReportWindow()

            End If
        End If
ErrorHandlerBreak:

        My.Forms.DomainSelectionForm = Nothing
        DomainSelectionObject = Nothing
        _actionPaneNodeKey = String.Empty

        Exit Sub

ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "mdiEVRENO", "mnuFileNewReport_Click", "")

        Resume ErrorHandlerBreak

    End Sub
    ''' <summary>
    ''' Opens the customize dialog of the active child. Insight, summary, summary details and
    ''' compare windows are not in this list, so the command does nothing for them.
    ''' </summary>
    Private Sub OpenActiveReportCustomize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ExitMenuItem.Click

        Dim strChildFormName As String
        If ActiveMdiChild Is Nothing Then
        Else
            Me.Refresh()
            strChildFormName = ActiveMdiChild.Name
            If strChildFormName = "frmADReports" Then
                DirectCast(ActiveMdiChild, ADReportsForm).OpenCustomizeDialog()
            ElseIf strChildFormName = "frmForestReports" Then
                DirectCast(ActiveMdiChild, ForestReportForm).OpenCustomizeDialog()
            ElseIf strChildFormName = "frmCustomReports" Then
                DirectCast(ActiveMdiChild, CustomReportForm).OpenCustomizeDialog()
            ElseIf strChildFormName = "frmPermissionsReports" Then
                DirectCast(ActiveMdiChild, PermissionsReportForm).OpenCustomizeDialog()
            ElseIf strChildFormName = "frmBuiltinReport" Then
                DirectCast(ActiveMdiChild, BuiltinReportForm).OpenCustomizeDialog()
            ElseIf strChildFormName = "frmQuickReports" Then
                DirectCast(ActiveMdiChild, EVRENO.frmQuickReports).OpenCustomizeDialog()
            ElseIf strChildFormName = "frmPowerSearchReports" Then
                DirectCast(ActiveMdiChild, EVRENO.frmPowerSearchReports).OpenCustomizeDialog()
            ElseIf strChildFormName = "frmAccountSearchReports" Then
                DirectCast(ActiveMdiChild, EVRENO.frmAccountSearchReports).OpenCustomizeDialog()
            ElseIf strChildFormName = "frmTerminalServicesReports" Then
                DirectCast(ActiveMdiChild, EVRENO.frmTerminalServicesReports).OpenCustomizeDialog()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Re-collects data in the active child by calling CollectData(True). The power search, account
    ''' search and compare forms take a second argument, passed as False.
    ''' </summary>
    Public Sub mnuViewRefreshData_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuViewRefreshData.Click


        Dim strChildFormName As String
        If ActiveMdiChild Is Nothing Then
        Else
            Me.Refresh()
            strChildFormName = ActiveMdiChild.Name

            If strChildFormName = "frmADReports" Then
                DirectCast(ActiveMdiChild, ADReportsForm).CollectData(True)
            ElseIf strChildFormName = "frmForestReports" Then
                DirectCast(ActiveMdiChild, ForestReportForm).CollectData(True)
            ElseIf strChildFormName = "frmCustomReports" Then
                DirectCast(ActiveMdiChild, CustomReportForm).CollectData(True)
            ElseIf strChildFormName = "frmPermissionsReports" Then
                DirectCast(ActiveMdiChild, PermissionsReportForm).CollectData(True)
            ElseIf strChildFormName = "frmBuiltinReport" Then
                DirectCast(ActiveMdiChild, BuiltinReportForm).CollectData(True)
            ElseIf strChildFormName = "frmInsightReports" Then
                DirectCast(ActiveMdiChild, InsightReportForm).CollectData(True)
            ElseIf strChildFormName = "frmADSummary" Then
                DirectCast(ActiveMdiChild, EVRENO.frmADSummary).CollectData(True)
            ElseIf strChildFormName = "ADSummaryDetails" Then
                DirectCast(ActiveMdiChild, EVRENO.ADSummaryDetails).CollectData(True)
            ElseIf strChildFormName = "frmQuickReports" Then
                DirectCast(ActiveMdiChild, EVRENO.frmQuickReports).CollectData(True)
            ElseIf strChildFormName = "frmPowerSearchReports" Then
                DirectCast(ActiveMdiChild, EVRENO.frmPowerSearchReports).CollectData(True, False)
            ElseIf strChildFormName = "frmAccountSearchReports" Then
                DirectCast(ActiveMdiChild, EVRENO.frmAccountSearchReports).CollectData(True, False)
            ElseIf strChildFormName = "frmTerminalServicesReports" Then
                DirectCast(ActiveMdiChild, EVRENO.frmTerminalServicesReports).CollectData(True)
            ElseIf strChildFormName = "frmCompareReports" Then
                DirectCast(ActiveMdiChild, EVRENO.frmCompareReports).CollectData(True, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The window closes unless the evaluation has not expired and a licence type is set. Unlike
    ''' the startup check, gFennodexEvalType is not looked at here.
    ''' </summary>
    Public Sub mnuHelpAbout_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuHelpAbout.Click
        ' The about screen is shown with False here, the opposite of the True used by the startup
        ' check.
        ShowAboutScreenFromLicenseComponent(Me, False, pbLogo.Image)
        If gblnEvalExpired = False AndAlso Not String.IsNullOrEmpty(gstrLicenseType) Then
            'No code required here
        Else
            Me.Close()
        End If
    End Sub


    Public Sub mnuPopupGridNewWindow_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles PopupGridNewWindowItem.Click
        ' Reuses the File menu handler and passes its menu item as the sender, so both entry
        ' points run the same duplication steps.
        mnuFileNewWindow_Click(mnuFileNewWindow, New EventArgs)
    End Sub
End Class
End Namespace
