Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TreeReportWindowForm
    Inherits ReportWindowForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tvwEnterprise = New System.Windows.Forms.TreeView
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.SuspendLayout()
        '
        'tvwEnterprise
        '
        Me.tvwEnterprise.Dock = System.Windows.Forms.DockStyle.Left
        Me.tvwEnterprise.HideSelection = False
        Me.tvwEnterprise.Location = New System.Drawing.Point(0, 0)
        Me.tvwEnterprise.Name = "tvwEnterprise"
        Me.tvwEnterprise.Size = New System.Drawing.Size(200, 365)
        Me.tvwEnterprise.TabIndex = 0
        '
        'Splitter1
        '
        Me.Splitter1.Location = New System.Drawing.Point(200, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(3, 365)
        Me.Splitter1.TabIndex = 1
        Me.Splitter1.TabStop = False
        '
        'FraBack
        '
        Me.FraBack.Location = New System.Drawing.Point(203, 0)
        Me.FraBack.Size = New System.Drawing.Size(547, 365)
        '
        'TreeReportWindowForm
        '
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.tvwEnterprise)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tvwEnterprise As System.Windows.Forms.TreeView
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
End Class
End Namespace
