' Declares the main form's controls, components and working state: menu and toolbar items, picture
' boxes, dialogs, a background worker, private status flags, connection-settings tables and public
' selection strings. Control fields are declared WithEvents, so any method in the class with a
' matching Handles clause is attached when the field is assigned and detached if the field is
' later reassigned. No logic lives here, so every field holds its default value (False or Nothing)
' until other code of the partial class assigns it. The shared list of weak references is the only
' state common to all instances of the form.
Imports System.ComponentModel.Design
Imports System.Windows.Forms.ComponentModel.Com2Interop
Imports System.Runtime.InteropServices
Imports System.DirectoryServices
Imports System.Drawing.Printing
Imports Pelvera.Windows.Application.UI
Imports System.Security.Principal
Imports System.Threading
Imports Microsoft.Win32
Imports System.Management
Imports System.Management.Automation
Imports System.Xml.Serialization
Imports Microsoft.VisualBasic.Compatibility.VB6

Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ToolTip1 is Public and, unlike the other components, not declared WithEvents, so no Handles
    ''' clause can bind to its events through this field; any code in the same assembly can still
    ''' read or replace it.
    ''' </summary>
    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' A HelpProvider supplies help for controls registered on it when the user presses F1 over
    ''' them; a control never registered on it gets no help from it.
    ''' </summary>
    Friend WithEvents hlpHelpProvider As System.Windows.Forms.HelpProvider
    ''' <summary>
    ''' The popup entries that follow are their own ToolStripMenuItem and separator instances; a
    ''' ToolStripItem belongs to one owning strip at a time, so they cannot be shared with similarly
    ''' named main-menu items.
    ''' </summary>
    Friend WithEvents mnuPopupGridNewWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuPopupGridViewInsightItemDetails As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupGridViewInsightItemOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupSep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuPopupGridRefreshData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupSep4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuPopupGridPreview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupConnectAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuPopupNewWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileNewBuiltinReport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPowerExportBuiltinReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbAction As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tlpShowActionFrame As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdOpen As System.Windows.Forms.Button
    Friend WithEvents pbHideOFF As System.Windows.Forms.PictureBox
    Friend WithEvents pbAutoHide As System.Windows.Forms.PictureBox
    Friend WithEvents pbHideON As System.Windows.Forms.PictureBox
    Friend WithEvents mnuBuiltinObjectReportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBuiltinSecurityReportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPowerExportBRObjectReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPowerExportBRScurityReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewCustomize As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileNewADSummary As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileEmail As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPowerExportADSummaryReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileNewQuickReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPowerExportQuickReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileNewConnectionMGR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tspMenuItemShiftingEditionTypes As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A second ToolTip component keeps its own delay, duration and display settings, so changing
    ''' them leaves ToolTip1 unaffected.
    ''' </summary>
    Friend WithEvents EditionToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents mnuPopupGridExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupGridEmail As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupSep5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuPopupGridAddorRemoveCol As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFilePowerSearch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileNewPowersearch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileSavePowersearch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCustomReportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCustomLDAPToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPowerExportCustomReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPowerExportCustomLDAPQueries As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFileAccounts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTerminalServicesReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPowerExportTerminalServicesReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCompareReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ADReports As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AzureADReports As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbrSep5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BuiltInReportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BuiltinObjectReportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BuiltinSecurityReportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CustomReportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CustomLDAPToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ADSummaryreports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PowerSearchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewSearchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SavedSearchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AccountSearchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewTerminalServicesReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewCompareReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbrSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BuiltinObjectReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BuiltinSecurityReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CustomReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CustomLDAPQueries As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PowerSearchAccounts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbrSep6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbpSep7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CompareReports As System.Windows.Forms.ToolStripButton
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' ShowDialog blocks until the dialog closes, and the chosen value should be read from its
    ''' Color property only when the call returns DialogResult.OK.
    ''' </summary>
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    ''' <summary>
    ''' BackgroundWorker raises DoWork on a thread-pool thread, so DoWork handlers must not touch
    ''' controls directly; ProgressChanged and RunWorkerCompleted come back on the UI thread when
    ''' the worker was started from it. Calling RunWorkerAsync while IsBusy is True throws
    ''' InvalidOperationException.
    ''' </summary>
    Friend WithEvents worker As System.ComponentModel.BackgroundWorker
    Friend WithEvents ADReportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ObjectReportsWizard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BuiltinReportsWizard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BuiltinObjectReportsWizard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BuiltinSecurityReportsWizard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AzureADReportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ForestReportsWizard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PermissionsReportsWizard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CustomDD As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CustomReportsToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CustomLDAPQuerisToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ADSummaryReportsWizard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TerminalServicesReportsWizard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AzureUsersWizard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AzrueGroupsWizard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AzureContactsWizard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AzureDomainsWizard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AzureRolesWizard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TenantInformationWizard As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A ContextMenuStrip opens only for controls whose ContextMenuStrip property points at it, or
    ''' when code calls Show on it.
    ''' </summary>
    Friend WithEvents PaneMenuGrid As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AuditLogWizard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' A compile-time constant, identical for every instance and unchangeable at run time.
    ''' </summary>
    Private Const _mdiApplicationTag = "mdiEVRENO"
    ''' <summary>
    ''' These flags are instance fields that start at False, so each open MainForm keeps its own
    ''' grid, action-pane, auto-hide and report-running state apart from the others.
    ''' </summary>
    Private _isGridLoaded As Boolean
    Private _isActionPaneVisible As Boolean
    Private _isAutoHideEnabled As Boolean
    Private _isReportRunning As Boolean
    Private _actionPaneActive As Boolean
    ''' <summary>
    ''' Starts as Nothing rather than an empty string; the VB = operator treats Nothing and an empty
    ''' string as equal, but calling a member such as Length on it before assignment throws
    ''' NullReferenceException.
    ''' </summary>
    Private _actionPaneNodeKey As String
    ''' <summary>
    ''' Both settings tables are Nothing until assigned, so code reading their rows must run after
    ''' they are filled or test for Nothing first.
    ''' </summary>
    Private _connectionSettingsTable As DataTable
    Private _azureConnectionSettingsTable As DataTable

    ''' <summary>
    ''' Held as constants so every reference to these labels uses the same text.
    ''' </summary>
    Private Const _passwordLabel = "Password"
    Private Const _connectionStatusLabel = "Connection Status"
    Private _contextNodeText As String
    ''' <summary>
    ''' The class is Friend, so these Public fields are reachable from anywhere in the same assembly
    ''' but not outside it; being plain fields, they raise no notification when changed and stay
    ''' Nothing until set.
    ''' </summary>
    Public SelectedReportNode As String
    Public SelectedReport As String
    Public SelectedReportNodeTableName As String
    Public SelectedReportTableName As String
    Public SelectedReportNameToDisplay As String
    ''' <summary>
    ''' Shared, so one list serves every MainForm instance and outlives any single form.
    ''' WeakReference entries do not keep a closed form from being collected, and an entry whose
    ''' IsAlive is False points to a form already collected. List(Of T) is not synchronized, so
    ''' using it from the worker's DoWork thread alongside the UI thread needs a lock.
    ''' </summary>
    Shared _openWindows As New List(Of WeakReference)

End Class
End Namespace
