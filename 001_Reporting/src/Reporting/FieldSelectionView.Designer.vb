Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FieldSelectionView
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FieldSelectionView))
        Me.AvailableFieldsTree = New System.Windows.Forms.TreeView()
        Me.AvailableFieldsLabel = New System.Windows.Forms.Label()
        Me.SelectedFieldsLabel = New System.Windows.Forms.Label()
        Me.AddFieldButton = New System.Windows.Forms.Button()
        Me.RemoveFieldsButton = New System.Windows.Forms.Button()
        Me.lvwSelectedFields = New System.Windows.Forms.ListView()
        Me.FieldColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.FieldToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdMoveFieldDown = New System.Windows.Forms.Button()
        Me.cmdMoveFieldUp = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'AvailableFieldsTree
        '
        Me.AvailableFieldsTree.HideSelection = False
        Me.AvailableFieldsTree.Location = New System.Drawing.Point(6, 36)
        Me.AvailableFieldsTree.Name = "tvwAvailableFields"
        Me.AvailableFieldsTree.Size = New System.Drawing.Size(181, 203)
        Me.AvailableFieldsTree.TabIndex = 1
        '
        'AvailableFieldsLabel
        '
        Me.AvailableFieldsLabel.AutoSize = True
        Me.AvailableFieldsLabel.Location = New System.Drawing.Point(5, 16)
        Me.AvailableFieldsLabel.Name = "Label1"
        Me.AvailableFieldsLabel.Size = New System.Drawing.Size(80, 13)
        Me.AvailableFieldsLabel.TabIndex = 2
        Me.AvailableFieldsLabel.Text = "Available Fields"
        '
        'SelectedFieldsLabel
        '
        Me.SelectedFieldsLabel.AutoSize = True
        Me.SelectedFieldsLabel.Location = New System.Drawing.Point(238, 16)
        Me.SelectedFieldsLabel.Name = "Label2"
        Me.SelectedFieldsLabel.Size = New System.Drawing.Size(78, 13)
        Me.SelectedFieldsLabel.TabIndex = 4
        Me.SelectedFieldsLabel.Text = "Selected Fields"
        '
        'AddFieldButton
        '
        Me.AddFieldButton.Location = New System.Drawing.Point(196, 89)
        Me.AddFieldButton.Name = "cmdAddField"
        Me.AddFieldButton.Size = New System.Drawing.Size(36, 24)
        Me.AddFieldButton.TabIndex = 5
        Me.AddFieldButton.Text = ">>"
        Me.AddFieldButton.UseVisualStyleBackColor = True
        '
        'RemoveFieldsButton
        '
        Me.RemoveFieldsButton.Location = New System.Drawing.Point(196, 133)
        Me.RemoveFieldsButton.Name = "cmdRemoveFields"
        Me.RemoveFieldsButton.Size = New System.Drawing.Size(36, 24)
        Me.RemoveFieldsButton.TabIndex = 6
        Me.RemoveFieldsButton.Text = "<<"
        Me.RemoveFieldsButton.UseVisualStyleBackColor = True
        '
        'lvwSelectedFields
        '
        Me.lvwSelectedFields.BackColor = System.Drawing.SystemColors.Window
        Me.lvwSelectedFields.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.FieldColumnHeader})
        Me.lvwSelectedFields.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSelectedFields.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwSelectedFields.FullRowSelect = True
        Me.lvwSelectedFields.LabelEdit = True
        Me.lvwSelectedFields.Location = New System.Drawing.Point(241, 36)
        Me.lvwSelectedFields.Name = "lvwSelectedFields"
        Me.lvwSelectedFields.Size = New System.Drawing.Size(181, 203)
        Me.lvwSelectedFields.TabIndex = 9
        Me.lvwSelectedFields.UseCompatibleStateImageBehavior = False
        Me.lvwSelectedFields.View = System.Windows.Forms.View.Details
        '
        'FieldColumnHeader
        '
        Me.FieldColumnHeader.Width = 177
        '
        'cmdMoveFieldDown
        '
        Me.cmdMoveFieldDown.BackColor = System.Drawing.SystemColors.Control
        Me.cmdMoveFieldDown.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdMoveFieldDown.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMoveFieldDown.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdMoveFieldDown.Image = CType(resources.GetObject("cmdMoveFieldDown.Image"), System.Drawing.Image)
        Me.cmdMoveFieldDown.Location = New System.Drawing.Point(429, 133)
        Me.cmdMoveFieldDown.Name = "cmdMoveFieldDown"
        Me.cmdMoveFieldDown.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdMoveFieldDown.Size = New System.Drawing.Size(30, 27)
        Me.cmdMoveFieldDown.TabIndex = 12
        Me.cmdMoveFieldDown.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdMoveFieldDown.UseVisualStyleBackColor = False
        '
        'cmdMoveFieldUp
        '
        Me.cmdMoveFieldUp.BackColor = System.Drawing.SystemColors.Control
        Me.cmdMoveFieldUp.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdMoveFieldUp.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMoveFieldUp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdMoveFieldUp.Image = CType(resources.GetObject("cmdMoveFieldUp.Image"), System.Drawing.Image)
        Me.cmdMoveFieldUp.Location = New System.Drawing.Point(429, 89)
        Me.cmdMoveFieldUp.Name = "cmdMoveFieldUp"
        Me.cmdMoveFieldUp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdMoveFieldUp.Size = New System.Drawing.Size(30, 27)
        Me.cmdMoveFieldUp.TabIndex = 11
        Me.cmdMoveFieldUp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdMoveFieldUp.UseVisualStyleBackColor = False
        '
        'FieldSelectionView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cmdMoveFieldDown)
        Me.Controls.Add(Me.cmdMoveFieldUp)
        Me.Controls.Add(Me.lvwSelectedFields)
        Me.Controls.Add(Me.RemoveFieldsButton)
        Me.Controls.Add(Me.AddFieldButton)
        Me.Controls.Add(Me.SelectedFieldsLabel)
        Me.Controls.Add(Me.AvailableFieldsLabel)
        Me.Controls.Add(Me.AvailableFieldsTree)
        Me.Description = "Select the desired fields from the list of Available Fields. You can order the sel" & _
    "ected fields using the arrow buttons."
        Me.Name = "FieldSelections"
        Me.Size = New System.Drawing.Size(465, 247)
        Me.Title = "Field Selection"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents AvailableFieldsTree As System.Windows.Forms.TreeView
    Friend WithEvents AvailableFieldsLabel As System.Windows.Forms.Label
    Friend WithEvents SelectedFieldsLabel As System.Windows.Forms.Label
    Friend WithEvents AddFieldButton As System.Windows.Forms.Button
    Friend WithEvents RemoveFieldsButton As System.Windows.Forms.Button
    Public WithEvents lvwSelectedFields As System.Windows.Forms.ListView
    Friend WithEvents FieldColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents FieldToolTip As System.Windows.Forms.ToolTip
    Public WithEvents cmdMoveFieldDown As System.Windows.Forms.Button
    Public WithEvents cmdMoveFieldUp As System.Windows.Forms.Button

End Class
End Namespace
