Namespace ObjectSelectionUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ObjectSelectionView
    Inherits Pelvera.Windows.Application.UI.FormView

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    Public WithEvents tvwADObjects As System.Windows.Forms.TreeView

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ObjectSelectionView))
        Me.FileSystemBrowser = New System.Windows.Forms.FolderBrowserDialog()
        Me.ContainersToolStrip = New System.Windows.Forms.ToolStrip()
        Me.BrowseContainerButtonProperty = New System.Windows.Forms.ToolStripButton()
        Me.RemoveContainerButtonProperty = New System.Windows.Forms.ToolStripButton()
        Me.ContainersGridProperty = New System.Windows.Forms.DataGridView()
        Me.SearchRootLabelProperty = New System.Windows.Forms.Label()
        Me.DescriptionTextBoxProperty = New System.Windows.Forms.TextBox()
        Me.txtReportName = New System.Windows.Forms.TextBox()
        Me.DescriptionLabelProperty = New System.Windows.Forms.Label()
        Me.ReportNameLabelProperty = New System.Windows.Forms.Label()
        Me.ToolTipHelper = New System.Windows.Forms.ToolTip(Me.components)
        Me.ContainersToolStrip.SuspendLayout()
        CType(Me.ContainersGridProperty, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ContainersToolStrip
        '
        Me.ContainersToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.ContainersToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ContainersToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BrowseContainerButtonProperty, Me.RemoveContainerButtonProperty})
        Me.ContainersToolStrip.Location = New System.Drawing.Point(312, 97)
        Me.ContainersToolStrip.Name = "tbrContainers"
        Me.ContainersToolStrip.Size = New System.Drawing.Size(143, 25)
        Me.ContainersToolStrip.TabIndex = 13
        Me.ContainersToolStrip.Text = "ToolStrip1"
        '
        'BrowseContainerButtonProperty
        '
        Me.BrowseContainerButtonProperty.Image = CType(resources.GetObject("cmdBrowseContainer.Image"), System.Drawing.Image)
        Me.BrowseContainerButtonProperty.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BrowseContainerButtonProperty.Name = "cmdBrowseContainer"
        Me.BrowseContainerButtonProperty.Size = New System.Drawing.Size(74, 22)
        Me.BrowseContainerButtonProperty.Text = "&Browse..."
        '
        'RemoveContainerButtonProperty
        '
        Me.RemoveContainerButtonProperty.Image = CType(resources.GetObject("cmdRemoveContainer.Image"), System.Drawing.Image)
        Me.RemoveContainerButtonProperty.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RemoveContainerButtonProperty.Name = "cmdRemoveContainer"
        Me.RemoveContainerButtonProperty.Size = New System.Drawing.Size(66, 22)
        Me.RemoveContainerButtonProperty.Text = "&Remove"
        '
        'ContainersGridProperty
        '
        Me.ContainersGridProperty.AllowUserToAddRows = False
        Me.ContainersGridProperty.AllowUserToDeleteRows = False
        Me.ContainersGridProperty.AllowUserToOrderColumns = True
        Me.ContainersGridProperty.AllowUserToResizeRows = False
        Me.ContainersGridProperty.BackgroundColor = System.Drawing.SystemColors.Window
        Me.ContainersGridProperty.ColumnHeadersHeight = 21
        Me.ContainersGridProperty.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.ContainersGridProperty.Location = New System.Drawing.Point(8, 125)
        Me.ContainersGridProperty.MultiSelect = False
        Me.ContainersGridProperty.Name = "grdContainersList"
        Me.ContainersGridProperty.RowHeadersVisible = False
        Me.ContainersGridProperty.RowTemplate.Height = 19
        Me.ContainersGridProperty.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ContainersGridProperty.Size = New System.Drawing.Size(449, 117)
        Me.ContainersGridProperty.TabIndex = 12
        '
        'SearchRootLabelProperty
        '
        Me.SearchRootLabelProperty.AutoSize = True
        Me.SearchRootLabelProperty.Location = New System.Drawing.Point(5, 104)
        Me.SearchRootLabelProperty.Name = "lblSearchRoot"
        Me.SearchRootLabelProperty.Size = New System.Drawing.Size(70, 13)
        Me.SearchRootLabelProperty.TabIndex = 11
        Me.SearchRootLabelProperty.Text = "Search Root:"
        '
        'DescriptionTextBoxProperty
        '
        Me.DescriptionTextBoxProperty.Location = New System.Drawing.Point(9, 65)
        Me.DescriptionTextBoxProperty.MaxLength = 1024
        Me.DescriptionTextBoxProperty.Name = "txtDescription"
        Me.DescriptionTextBoxProperty.Size = New System.Drawing.Size(449, 21)
        Me.DescriptionTextBoxProperty.TabIndex = 10
        '
        'txtReportName
        '
        Me.txtReportName.Location = New System.Drawing.Point(9, 17)
        Me.txtReportName.MaxLength = 30
        Me.txtReportName.Name = "txtReportName"
        Me.txtReportName.Size = New System.Drawing.Size(449, 21)
        Me.txtReportName.TabIndex = 8
        '
        'DescriptionLabelProperty
        '
        Me.DescriptionLabelProperty.AutoSize = True
        Me.DescriptionLabelProperty.Location = New System.Drawing.Point(7, 49)
        Me.DescriptionLabelProperty.Name = "lblDescription"
        Me.DescriptionLabelProperty.Size = New System.Drawing.Size(64, 13)
        Me.DescriptionLabelProperty.TabIndex = 9
        Me.DescriptionLabelProperty.Text = "&Description:"
        '
        'ReportNameLabelProperty
        '
        Me.ReportNameLabelProperty.AutoSize = True
        Me.ReportNameLabelProperty.Location = New System.Drawing.Point(8, 1)
        Me.ReportNameLabelProperty.Name = "lblReportName"
        Me.ReportNameLabelProperty.Size = New System.Drawing.Size(74, 13)
        Me.ReportNameLabelProperty.TabIndex = 7
        Me.ReportNameLabelProperty.Text = "&Report Name:"
        '
        'ObjectSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ContainersToolStrip)
        Me.Controls.Add(Me.ContainersGridProperty)
        Me.Controls.Add(Me.SearchRootLabelProperty)
        Me.Controls.Add(Me.DescriptionTextBoxProperty)
        Me.Controls.Add(Me.txtReportName)
        Me.Controls.Add(Me.DescriptionLabelProperty)
        Me.Controls.Add(Me.ReportNameLabelProperty)
        Me.Description = "Enter a name, description and select scope for custom LDAP query report."
        Me.Name = "ObjectSelection"
        Me.Padding = New System.Windows.Forms.Padding(6)
        Me.Size = New System.Drawing.Size(465, 247)
        Me.Title = "Report Name && Scope"
        Me.ContainersToolStrip.ResumeLayout(False)
        Me.ContainersToolStrip.PerformLayout()
        CType(Me.ContainersGridProperty, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FileSystemBrowser As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ContainersToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents BrowseContainerButtonProperty As System.Windows.Forms.ToolStripButton
    Friend WithEvents RemoveContainerButtonProperty As System.Windows.Forms.ToolStripButton
    Friend WithEvents ContainersGridProperty As System.Windows.Forms.DataGridView
    Friend WithEvents SearchRootLabelProperty As System.Windows.Forms.Label
    Friend WithEvents DescriptionTextBoxProperty As System.Windows.Forms.TextBox
    Public WithEvents txtReportName As System.Windows.Forms.TextBox
    Friend WithEvents DescriptionLabelProperty As System.Windows.Forms.Label
    Friend WithEvents ReportNameLabelProperty As System.Windows.Forms.Label
    Friend WithEvents ToolTipHelper As System.Windows.Forms.ToolTip

End Class
End Namespace
