Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmQuickReports
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents RightPane As System.Windows.Forms.Panel
    Friend WithEvents ControlsPanel As System.Windows.Forms.Panel
    Friend WithEvents SepTop As System.Windows.Forms.GroupBox
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbrQuickReports As System.Windows.Forms.ToolStrip
    Friend WithEvents tlpAdvFilter As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents fraReportInfoDisplayPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents FindData As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbrFindValue As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents tbrFindLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CustomQueryContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmnuNewQuery As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuEditQuery As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmnuDeleteQuery As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuRenameQuery As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuRefreshQuery As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmnuHelpQuery As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents fraAdvancedFilter As System.Windows.Forms.Panel
    Friend WithEvents _tbrReport_Button6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolSripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter

    Private Const FormName As String = "frmQuickReports"

    Private DefaultDomain As String
    Private DirectoryServer As String
    Private _loadedReportName As String
    Private _userName As String
    Private _password As String
    Private ConnectionId As String
    Private _reportDBName As String
    Private _reportTableName As String
    Private FieldList As String
    Private FieldLoader As Reporting.ReportDataSource
    Private _reportFolderPath As String
    Private _reportSQLQuery As String
    Private _reportViewerSQLQuery As String
    Private _isInitializing As Boolean
    Private _autoSelect As Boolean
    Private _autoSelectTreeNodeKey As String
    Private IsNodeLocked As Boolean
    Private SelectedQueryNode As System.Windows.Forms.TreeNode
    Private _savedFilters As Collection
    Private IsCustomized As Boolean
    Private _currentReportName As String
    Private _showCustomQueriesOnly As Boolean
End Class
End Namespace
