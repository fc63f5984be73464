Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace EVRENO
Partial Class frmQuickReports
    Inherits System.Windows.Forms.Form

    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Public WithEvents grdReportData As System.Windows.Forms.DataGridView
    Public WithEvents tabReportTabs1 As System.Windows.Forms.TabControl
    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Public WithEvents email As System.Windows.Forms.ToolStripButton
    Friend WithEvents AdvancedFilterGroup As System.Windows.Forms.GroupBox
    Public WithEvents Refreshdata As System.Windows.Forms.ToolStripButton
    Friend WithEvents RefreshSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Preview As System.Windows.Forms.ToolStripButton
    Friend WithEvents PreviewSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Export As System.Windows.Forms.ToolStripButton
    Friend WithEvents ReportToolStrip As System.Windows.Forms.ToolStrip
    Public WithEvents fraFilter As System.Windows.Forms.Panel
    Friend WithEvents AdvancedFilterLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Public WithEvents tbrAdvFilter As System.Windows.Forms.ToolStrip
    Public WithEvents newfilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents NewFilterSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents editfilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents EditFilterSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents deletefilter As System.Windows.Forms.ToolStripButton
    Public WithEvents cmdClearQuickFilter As System.Windows.Forms.Button
    Public WithEvents cmdApplyAdvFilter As System.Windows.Forms.Button
    Public WithEvents cmdApplyQuickFilter As System.Windows.Forms.Button
    Public WithEvents txtValue As System.Windows.Forms.TextBox
    Public WithEvents cboOperator As System.Windows.Forms.ComboBox
    Public WithEvents cboField As System.Windows.Forms.ComboBox
    Public WithEvents cboAdvancedFilters As System.Windows.Forms.ComboBox
    Public WithEvents lblSavedFilters As System.Windows.Forms.Label
    Public WithEvents lblQuickFilter As System.Windows.Forms.Label
    Friend WithEvents FilterLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Public WithEvents lblReportTimeStamp As System.Windows.Forms.Label
    Public WithEvents lblReportStatus As System.Windows.Forms.Label
    Public WithEvents lblReportFilterStatus As System.Windows.Forms.Label
    Friend WithEvents HintToolTip As System.Windows.Forms.ToolTip
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Public WithEvents fraDescriptionPanel As System.Windows.Forms.Panel
    Public WithEvents customize As System.Windows.Forms.ToolStripButton
    Friend WithEvents OptionsButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents QuickFilterTextBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents FilterCountLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ExportSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents GridContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ShowDetailsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowHeadersMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ResetLayoutMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ResetSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExpandAllMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SplitPanel As System.Windows.Forms.Panel
    Friend WithEvents TreeSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TreeToolbarSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TreeGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents TreeSplitter As System.Windows.Forms.Splitter
    Public WithEvents tvwEnterprise As System.Windows.Forms.TreeView

    Public Property CurrentConnectionObjectID() As String
        Get
            Return ConnectionId
        End Get
        Set(ByVal value As String)
            ConnectionId = value
        End Set
    End Property

    Public Property CurrentHostName() As String
        Get
            Return DirectoryServer
        End Get
        Set(ByVal value As String)
            DirectoryServer = value
        End Set
    End Property

    Public Property CurrentDomainName() As String
        Get
            Return DefaultDomain
        End Get
        Set(ByVal value As String)
            DefaultDomain = value
        End Set
    End Property

    Public Property UserNameValue() As String
        Get
            Return _userName
        End Get
        Set(ByVal value As String)
            _userName = value
        End Set
    End Property

    Public Property PasswordValue() As String
        Get
            Return _password
        End Get
        Set(ByVal value As String)
            _password = value
        End Set
    End Property

    Public Property CurrentFilterName() As String
        Get
            Dim filterName As String = String.Empty
            If cboAdvancedFilters.Items.Count > 0 Then
                If VB6.Support.GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
                    filterName = cboAdvancedFilters.Text
                End If
            End If
            Return filterName
        End Get
        Set(ByVal value As String)
            cboAdvancedFilters.Text = value
        End Set
    End Property

    Public ReadOnly Property GetSelectedDomainName() As String
        Get
            Dim domainName As String
            Dim nodeDomain As String = ""
            domainName = String.Empty
            If tvwEnterprise.SelectedNode IsNot Nothing Then
                If Not (tvwEnterprise.SelectedNode.ImageKey = "computers" OrElse tvwEnterprise.SelectedNode.ImageKey = "net" OrElse tvwEnterprise.SelectedNode.ImageKey = "folder" OrElse tvwEnterprise.SelectedNode.ImageKey = "dsquery" OrElse tvwEnterprise.SelectedNode.GetNodeCount(True) <> 0) Then
                    nodeDomain = tvwEnterprise.SelectedNode.Parent.Parent.Name
                ElseIf tvwEnterprise.SelectedNode.ImageKey = "computers" Then
                    nodeDomain = tvwEnterprise.SelectedNode.Parent.Name
                ElseIf tvwEnterprise.SelectedNode.ImageKey = "dsquery" Then
                    nodeDomain = tvwEnterprise.SelectedNode.Parent.Tag.ToString()
                End If
            End If
            domainName = nodeDomain
            Return domainName
        End Get
    End Property

    Public ReadOnly Property CurrentReportID() As String
        Get
            If tvwEnterprise.SelectedNode IsNot Nothing Then
                Return tvwEnterprise.SelectedNode.Name
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property IsReportNodeSelected() As Boolean
        Get
            Dim isSelected As Boolean = False
            If tvwEnterprise.SelectedNode IsNot Nothing Then
                If Not (tvwEnterprise.SelectedNode.ImageKey = "computers" OrElse tvwEnterprise.SelectedNode.ImageKey = "net" OrElse tvwEnterprise.SelectedNode.ImageKey = "folder" OrElse tvwEnterprise.SelectedNode.GetNodeCount(True) <> 0) Then
                    isSelected = True
                End If
            End If
            Return isSelected
        End Get
    End Property
End Class
End Namespace
