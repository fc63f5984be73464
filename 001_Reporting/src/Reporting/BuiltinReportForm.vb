' Declares the designer half of the built-in report form: its child controls, its per-report state
' fields, and disposal that releases the designer component container before the base form. A
' shared, lock-guarded list of weak references tracks objects across every instance of the form,
' and drops collected entries only when the list fills, so it grows with its live contents rather
' than with every addition.
Imports EVRENOManager60
Imports EVRENOManager60.Support.Common

Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class BuiltinReportForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure MyBase.Dispose still runs if disposing the component
        ' container throws.
        Try
            ' Managed components are released only on an explicit Dispose call (disposing True).
            ' On the finalizer path they are left alone, and a form whose container was never
            ' created skips this step.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents lblServerName As System.Windows.Forms.Label
    Friend WithEvents lblReportName As System.Windows.Forms.Label
    Friend WithEvents sep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents sep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblQuickFilter As System.Windows.Forms.Label
    Friend WithEvents lblSavedFilters As System.Windows.Forms.Label
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FindData As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbrFindValue As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents tbrFindLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents fraAdvancedFilter As System.Windows.Forms.Panel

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
    'The report's table name (ReportTableName)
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
    ''' One list is shared by all instances, so AddWeakReference locks it. Because it holds
    ''' WeakReferences, listed objects can still be garbage collected.
    ''' </summary>
    Private Shared _weakReferences As New List(Of WeakReference)

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Shared Sub AddWeakReference(ByVal value As Object)
        SyncLock _weakReferences
            ' Compaction runs only when the list is full, just before Add would have to grow its
            ' backing array.
            If _weakReferences.Count = _weakReferences.Capacity Then
                Dim index As Integer = 0
                ' Live entries slide forward in their original order, and index counts them.
                ' Example: with capacity 4 and live entries at positions 1 and 3, they move to 0
                ' and 1, leaving index at 2.
                For i As Integer = 0 To _weakReferences.Count - 1
                    Dim reference As WeakReference = _weakReferences(i)
                    If reference.IsAlive Then
                        If i <> index Then
                            _weakReferences(index) = _weakReferences(i)
                        End If
                        index += 1
                    End If
                Next
                ' Cuts off the dead tail. If every entry is alive, index equals Count, so nothing
                ' is removed and the capacity line below changes nothing.
                _weakReferences.RemoveRange(index, _weakReferences.Count - index)
                _weakReferences.Capacity = _weakReferences.Count
            End If
            ' Compaction leaves the list full again, so this Add makes the list grow its capacity.
            ' In the example it doubles from 2 to 4 and now holds three entries.
            _weakReferences.Add(New WeakReference(value))
        End SyncLock
    End Sub
End Class
End Namespace
