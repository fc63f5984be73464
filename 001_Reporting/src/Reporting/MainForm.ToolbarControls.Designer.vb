Namespace Reporting
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents ReportsMenuItem As ToolStripMenuItem
    Public WithEvents insightreports As ToolStripMenuItem
    Friend WithEvents DaosMenuItem As ToolStripMenuItem
    Friend WithEvents ViewMenuItem As ToolStripMenuItem
    Friend WithEvents ExportMenuItem2 As ToolStripMenuItem
    Friend WithEvents PrintMenuItem2 As ToolStripMenuItem
    Friend WithEvents PreviewMenuItem As ToolStripMenuItem
    Friend WithEvents FileSeparator As ToolStripSeparator
    Friend WithEvents SaveMenuItem2 As ToolStripMenuItem
    Friend WithEvents OpenMenuItem2 As ToolStripMenuItem
    Friend WithEvents CloseMenuItem As ToolStripMenuItem
    Friend WithEvents CloseSeparator As ToolStripSeparator
    Public WithEvents Quickreport As ToolStripButton
    Public WithEvents ToolbarSeparatorTwo As ToolStripSeparator
    Public WithEvents builtinreport As ToolStripDropDownButton
    Friend WithEvents RefreshMenuItem2 As ToolStripMenuItem
    Friend WithEvents FilterMenuItem As ToolStripMenuItem
    Public WithEvents ToolbarSeparatorThree As ToolStripSeparator
    Public WithEvents customreportsmanagerbig As ToolStripDropDownButton
    Friend WithEvents ScheduleMenuItem As ToolStripMenuItem
    Friend WithEvents EmailMenuItem As ToolStripMenuItem
    Public WithEvents ToolbarSeparatorFour As ToolStripSeparator
    Public WithEvents Powersearch As ToolStripDropDownButton
    Public WithEvents ToolStripMenuItem3 As ToolStripMenuItem
    Friend WithEvents HelpMenuItem As ToolStripMenuItem
    Friend WithEvents HelpSeparator As ToolStripSeparator
    Friend WithEvents AboutMenuItem2 As ToolStripMenuItem
    Public WithEvents TerminalService As ToolStripButton
    Friend WithEvents TerminalSeparator As ToolStripSeparator
    Friend WithEvents ToolsSeparator As ToolStripSeparator
    Friend WithEvents ExitButton As ToolStripButton
    Public WithEvents AzurefraStandardAction As System.Windows.Forms.Panel
    Public WithEvents AzureTvwActionStandard As TreeView
    Friend WithEvents ActionButton2 As System.Windows.Forms.Button
    Friend WithEvents ActionPictureBox As System.Windows.Forms.PictureBox
    Private WithEvents mnuActionPane As ToolStripMenuItem
    Private WithEvents TempPanelToAvoidFlicker As System.Windows.Forms.Panel
    Friend WithEvents ColorPickerDialog As ColorDialog
    Friend WithEvents ReportWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents ShowGridMenuItem As ToolStripMenuItem
    Friend WithEvents ZoomMenuItem As ToolStripMenuItem
    Friend WithEvents PageSetupMenuItem As ToolStripMenuItem
    Friend WithEvents PrintSetupMenuItem As ToolStripMenuItem
    Friend WithEvents PrintPreviewMenuItem As ToolStripMenuItem
    Friend WithEvents WindowMenuItem As ToolStripMenuItem
    Friend WithEvents LayoutMenuItem As ToolStripMenuItem
    Friend WithEvents ExportPdfMenuItem As ToolStripMenuItem
    Friend WithEvents ExportExcelMenuItem As ToolStripMenuItem
    Friend WithEvents ImportMenuItem2 As ToolStripMenuItem
    Friend WithEvents ReportOptionsMenuItem As ToolStripMenuItem
    Friend WithEvents UserMenuItem As ToolStripMenuItem
    Friend WithEvents LogMenuItem As ToolStripMenuItem
    Friend WithEvents DebugMenuItem As ToolStripMenuItem
    Friend WithEvents StatusMenuItem As ToolStripMenuItem
    Friend WithEvents HistoryMenuItem As ToolStripMenuItem
    Friend WithEvents FavoritesMenuItem As ToolStripMenuItem
    Friend WithEvents NotificationsMenuItem As ToolStripMenuItem
    Friend WithEvents ConfigMenuItem As ToolStripMenuItem
    Friend WithEvents ThemeMenuItem As ToolStripMenuItem
End Class
End Namespace
