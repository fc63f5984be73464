Imports EVRENOManager60
Imports EVRENOManager60.Support.Common

Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class BuiltinReportForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' When disposing is False the call comes from the finalizer, and managed components
            ' must not be touched then.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base form is disposed even if releasing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents _reportTabs As System.Windows.Forms.TabControl
    Friend WithEvents _infoTab As System.Windows.Forms.TabPage
    Friend WithEvents _dataTab As System.Windows.Forms.TabPage
    Friend WithEvents _objectNameBox As System.Windows.Forms.TextBox
    Friend WithEvents _serverNameBox As System.Windows.Forms.TextBox
    Friend WithEvents _toolTip As System.Windows.Forms.ToolTip
    Friend WithEvents _applyQuickFilterButton As System.Windows.Forms.Button
    Friend WithEvents _applyAdvFilterButton As System.Windows.Forms.Button
    Friend WithEvents _clearQuickFilterButton As System.Windows.Forms.Button
    Friend WithEvents _reportNameBox As System.Windows.Forms.TextBox
    Friend WithEvents _reportInfoPanel As System.Windows.Forms.Panel
    Friend WithEvents _reportTimeStampLabel As System.Windows.Forms.Label
    Friend WithEvents _reportStatusLabel As System.Windows.Forms.Label
    Friend WithEvents _reportFilterStatusLabel As System.Windows.Forms.Label
    Friend WithEvents _objectLabel As System.Windows.Forms.Label
    Friend WithEvents _toolsPanel As System.Windows.Forms.Panel
    Friend WithEvents _serverNameLabel As System.Windows.Forms.Label
    Friend WithEvents _reportNameLabel As System.Windows.Forms.Label
    Friend WithEvents _reportToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents _refreshButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _refreshSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _exportButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _exportSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _previewButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _descriptionLabel As System.Windows.Forms.Label
    Friend WithEvents _separatorTwo As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _descriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents _deleteFilterButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _editFilterButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _advancedFiltersComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _separatorOne As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _filterLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _advFilterToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents _newFilterButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _filterPanel As System.Windows.Forms.Panel
    Friend WithEvents _fieldComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _operatorComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _valueBox As System.Windows.Forms.TextBox
    Friend WithEvents _quickFilterLabel As System.Windows.Forms.Label
    Friend WithEvents _savedFiltersLabel As System.Windows.Forms.Label
    Friend WithEvents _backPanel As System.Windows.Forms.Panel
    Friend WithEvents _reportDataGrid As System.Windows.Forms.DataGridView
    Friend WithEvents _firstColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _secondColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _findButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _findValueBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents _findLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents _findSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _reportSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _customizeButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _emailSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _emailButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _advancedFilterPanel As System.Windows.Forms.Panel

    Private Const _reportFormName As String = "frmBuiltinReport"

    'Holds the type of report that is created and helps in updated operations like view filter and
    'refresh data.
    Private _savedFilters As Collection
    Private _reportData As Object
    'Contains the information needed to create, edit built in report
    Private _securityReportItem As BuiltinSecurityReportSelInfo
    Private _reportTypeKind As ReportConstants.BuiltinReportType
    Private _isReady As Boolean
    Private _lastFilterText As String
    Private _reportKey As String
    Private _serverName As String
    Private _reportCaption As String
    Private _hostName As String
    Private _filterApplied As Boolean
    Private _builtinFilterPath As String
    Private _permissionsData As Object
    'Used in determining whether XML reports are sorted or not
    Private _sortExpression As String
    Private _connectionDomain As String
    Private _domainName As String
    Private _reportStatus As String
    Private _baseQuery As String
    Private _lastReportQuery As String
    Private _filterBuilder As ReportDataSource
    Private _initializing As Boolean
    Private _isActivated As Boolean
    Private _isCustomized As Boolean
    Private _filterName As String

    ''' <summary>
    ''' Shared by all instances. Weak references let objects be collected even while they are listed
    ''' here.
    ''' </summary>
    Private Shared _weakReferences As New List(Of WeakReference)

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Shared Sub AddWeakReference(ByVal value As Object)
        ' The list is shared, so compaction and Add must not interleave across threads.
        SyncLock _weakReferences
            ' Compaction runs only when the list is full, which is exactly when the next Add would
            ' reallocate. Dead entries are therefore swept once per growth rather than on every
            ' call.
            If _weakReferences.Count = _weakReferences.Capacity Then
                Dim index As Integer = 0
                ' Live references slide down to the front and keep their order, while index counts
                ' how many survived. Example: with four slots and the second one dead, the live
                ' entries end up in slots 0 to 2 and index is 3.
                For i As Integer = 0 To _weakReferences.Count - 1
                    Dim reference As WeakReference = _weakReferences(i)
                    If reference.IsAlive Then
                        ' Skips the self-assignment while no dead entry has been passed yet.
                        If i <> index Then
                            _weakReferences(index) = _weakReferences(i)
                        End If
                        index += 1
                    End If
                Next
                ' Drops the tail left behind by compaction, which holds only stale copies or dead
                ' entries.
                _weakReferences.RemoveRange(index, _weakReferences.Count - index)
                ' Capacity is shrunk to the live count, so the following Add grows the buffer from
                ' the surviving size. The list then tracks live objects rather than every object
                ' ever added.
                _weakReferences.Capacity = _weakReferences.Count
            End If
            _weakReferences.Add(New WeakReference(value))
        End SyncLock
    End Sub
End Class
End Namespace
