Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCompareRptSelection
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCompareRptSelection))
        Me.BaseFileLabel = New System.Windows.Forms.Label
        Me.BaseFileTextBox = New System.Windows.Forms.TextBox
        Me.OpenBaseFileButton = New System.Windows.Forms.Button
        Me.CompareFileLabel = New System.Windows.Forms.Label
        Me.CompareFileTextBox = New System.Windows.Forms.TextBox
        Me.OpenCompareFileButton = New System.Windows.Forms.Button
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'BaseFileLabel
        '
        Me.BaseFileLabel.AutoSize = True
        Me.BaseFileLabel.Location = New System.Drawing.Point(6, 13)
        Me.BaseFileLabel.Name = "lblBaseFile"
        Me.BaseFileLabel.Size = New System.Drawing.Size(69, 13)
        Me.BaseFileLabel.TabIndex = 0
        Me.BaseFileLabel.Text = "&Base Report:"
        '
        'BaseFileTextBox
        '
        Me.BaseFileTextBox.Location = New System.Drawing.Point(100, 10)
        Me.BaseFileTextBox.Name = "txtBaseFile"
        Me.BaseFileTextBox.Size = New System.Drawing.Size(360, 20)
        Me.BaseFileTextBox.TabIndex = 1
        '
        'OpenBaseFileButton
        '
        Me.OpenBaseFileButton.Image = CType(resources.GetObject("btnOpenBaseFile.Image"), System.Drawing.Image)
        Me.OpenBaseFileButton.Location = New System.Drawing.Point(466, 7)
        Me.OpenBaseFileButton.Name = "btnOpenBaseFile"
        Me.OpenBaseFileButton.Size = New System.Drawing.Size(26, 25)
        Me.OpenBaseFileButton.TabIndex = 2
        Me.OpenBaseFileButton.UseVisualStyleBackColor = True
        '
        'CompareFileLabel
        '
        Me.CompareFileLabel.AutoSize = True
        Me.CompareFileLabel.Location = New System.Drawing.Point(6, 53)
        Me.CompareFileLabel.Name = "lblCompareFile"
        Me.CompareFileLabel.Size = New System.Drawing.Size(93, 13)
        Me.CompareFileLabel.TabIndex = 3
        Me.CompareFileLabel.Text = "&Compared Report:"
        '
        'CompareFileTextBox
        '
        Me.CompareFileTextBox.Location = New System.Drawing.Point(100, 50)
        Me.CompareFileTextBox.Name = "txtCompareFile"
        Me.CompareFileTextBox.Size = New System.Drawing.Size(360, 20)
        Me.CompareFileTextBox.TabIndex = 4
        '
        'OpenCompareFileButton
        '
        Me.OpenCompareFileButton.Image = CType(resources.GetObject("btnOpenCompareFile.Image"), System.Drawing.Image)
        Me.OpenCompareFileButton.Location = New System.Drawing.Point(466, 47)
        Me.OpenCompareFileButton.Name = "btnOpenCompareFile"
        Me.OpenCompareFileButton.Size = New System.Drawing.Size(26, 25)
        Me.OpenCompareFileButton.TabIndex = 5
        Me.OpenCompareFileButton.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(100, 78)
        Me.OkButton.Name = "btnOk"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 6
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(181, 78)
        Me.CancelButton.Name = "Cancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 7
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'frmCompareRptSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(498, 107)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.OpenCompareFileButton)
        Me.Controls.Add(Me.CompareFileTextBox)
        Me.Controls.Add(Me.CompareFileLabel)
        Me.Controls.Add(Me.OpenBaseFileButton)
        Me.Controls.Add(Me.BaseFileTextBox)
        Me.Controls.Add(Me.BaseFileLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCompareRptSelection"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Compare Reports"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BaseFileLabel As System.Windows.Forms.Label
    Friend WithEvents BaseFileTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OpenBaseFileButton As System.Windows.Forms.Button
    Friend WithEvents CompareFileLabel As System.Windows.Forms.Label
    Friend WithEvents CompareFileTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OpenCompareFileButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
End Class
End Namespace
