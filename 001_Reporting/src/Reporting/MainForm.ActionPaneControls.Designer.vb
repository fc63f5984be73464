Namespace Reporting
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents ActionToolbarButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ActionSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents fraActionPane As System.Windows.Forms.Panel
    Public WithEvents pbDown As System.Windows.Forms.PictureBox
    Public WithEvents UpPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents fraStandardAction As System.Windows.Forms.Panel
    Public WithEvents TvwActionStandard As System.Windows.Forms.TreeView
    Friend WithEvents ActionButton As System.Windows.Forms.Button
    Friend WithEvents CollapsePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents PreviewPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents ThumbnailPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents tmrAction As System.Windows.Forms.Timer
    Friend WithEvents NewMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrintMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents custom As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ExitMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UndoMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RedoMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ImgFilter As System.Windows.Forms.ImageList
    Friend WithEvents HelpMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents pbLogo As System.Windows.Forms.PictureBox
    Friend WithEvents HoverMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HintToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ReportsMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolsMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WindowMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewPowersearchMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SettingsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportCustomReportsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RefreshMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RefreshSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ServerMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LogMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReportTypeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents QuitMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents QuitSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RunButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RunSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents StopButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents StopSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents newreport As System.Windows.Forms.ToolStripDropDownButton
    Public WithEvents objectreports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TreeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ManageMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents forestreports As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents permissionsreports As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents customreportsmanager As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScheduleMenuItem2 As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
