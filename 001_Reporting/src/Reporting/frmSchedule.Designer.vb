Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSchedule
    Inherits System.Windows.Forms.Form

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
        Me.lblDescription = New System.Windows.Forms.Label
        Me.lvwTasks = New System.Windows.Forms.ListView
        Me.fraButtons = New System.Windows.Forms.Panel
        Me.cmdEdit = New System.Windows.Forms.Button
        Me.cmdDelete = New System.Windows.Forms.Button
        Me.cmdRefresh = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.fraButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDescription
        '
        Me.lblDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Padding = New System.Windows.Forms.Padding(4)
        Me.lblDescription.Size = New System.Drawing.Size(464, 36)
        Me.lblDescription.TabIndex = 0
        Me.lblDescription.Text = "Select a scheduled task to change or delete it."
        '
        'lvwTasks
        '
        Me.lvwTasks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwTasks.FullRowSelect = True
        Me.lvwTasks.HideSelection = False
        Me.lvwTasks.MultiSelect = False
        Me.lvwTasks.Name = "lvwTasks"
        Me.lvwTasks.TabIndex = 1
        Me.lvwTasks.View = System.Windows.Forms.View.Details
        '
        'fraButtons
        '
        Me.fraButtons.Controls.Add(Me.cmdEdit)
        Me.fraButtons.Controls.Add(Me.cmdDelete)
        Me.fraButtons.Controls.Add(Me.cmdRefresh)
        Me.fraButtons.Controls.Add(Me.cmdClose)
        Me.fraButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.fraButtons.Name = "fraButtons"
        Me.fraButtons.Size = New System.Drawing.Size(464, 40)
        Me.fraButtons.TabIndex = 2
        '
        'cmdEdit
        '
        Me.cmdEdit.Location = New System.Drawing.Point(104, 8)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(84, 23)
        Me.cmdEdit.TabIndex = 0
        Me.cmdEdit.Text = "&Edit..."
        Me.cmdEdit.UseVisualStyleBackColor = True
        '
        'cmdDelete
        '
        Me.cmdDelete.Location = New System.Drawing.Point(194, 8)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(84, 23)
        Me.cmdDelete.TabIndex = 1
        Me.cmdDelete.Text = "&Delete"
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Location = New System.Drawing.Point(284, 8)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(84, 23)
        Me.cmdRefresh.TabIndex = 2
        Me.cmdRefresh.Text = "&Refresh"
        Me.cmdRefresh.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(374, 8)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(84, 23)
        Me.cmdClose.TabIndex = 3
        Me.cmdClose.Text = "&Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'frmSchedule
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(464, 320)
        Me.Controls.Add(Me.lvwTasks)
        Me.Controls.Add(Me.fraButtons)
        Me.Controls.Add(Me.lblDescription)
        Me.MinimizeBox = False
        Me.Name = "frmSchedule"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Power Export Scheduled Tasks"
        Me.fraButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lvwTasks As System.Windows.Forms.ListView
    Friend WithEvents fraButtons As System.Windows.Forms.Panel
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdRefresh As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
End Class
End Namespace
