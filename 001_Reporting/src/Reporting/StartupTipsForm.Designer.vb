Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StartupTipsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents txtTips As System.Windows.Forms.RichTextBox
    Public WithEvents chkShowTip As System.Windows.Forms.CheckBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents picTip As System.Windows.Forms.Panel
    Public WithEvents Line2 As System.Windows.Forms.Label
    Public WithEvents Line1 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StartupTipsForm))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdClose = New System.Windows.Forms.Button
        Me.txtTips = New System.Windows.Forms.RichTextBox
        Me.chkShowTip = New System.Windows.Forms.CheckBox
        Me.picTip = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.Line2 = New System.Windows.Forms.Label
        Me.Line1 = New System.Windows.Forms.Label
        Me.LblDescription = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(394, 304)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(83, 24)
        Me.cmdClose.TabIndex = 4
        Me.cmdClose.Text = "&Close"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'txtTips
        '
        Me.txtTips.BackColor = System.Drawing.SystemColors.Info
        Me.txtTips.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtTips.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTips.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTips.Location = New System.Drawing.Point(2, 104)
        Me.txtTips.Name = "txtTips"
        Me.txtTips.ReadOnly = True
        Me.txtTips.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.txtTips.Size = New System.Drawing.Size(475, 194)
        Me.txtTips.TabIndex = 3
        Me.txtTips.Text = ""
        '
        'chkShowTip
        '
        Me.chkShowTip.BackColor = System.Drawing.SystemColors.Control
        Me.chkShowTip.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkShowTip.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkShowTip.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkShowTip.Location = New System.Drawing.Point(5, 304)
        Me.chkShowTip.Name = "chkShowTip"
        Me.chkShowTip.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkShowTip.Size = New System.Drawing.Size(141, 19)
        Me.chkShowTip.TabIndex = 2
        Me.chkShowTip.Text = "&Show tips at startup"
        Me.chkShowTip.UseVisualStyleBackColor = False
        '
        'picTip
        '
        Me.picTip.BackColor = System.Drawing.Color.Transparent
        Me.picTip.BackgroundImage = CType(resources.GetObject("picTip.BackgroundImage"), System.Drawing.Image)
        Me.picTip.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picTip.Cursor = System.Windows.Forms.Cursors.Default
        Me.picTip.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picTip.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picTip.Location = New System.Drawing.Point(3, 1)
        Me.picTip.Name = "picTip"
        Me.picTip.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picTip.Size = New System.Drawing.Size(34, 34)
        Me.picTip.TabIndex = 0
        Me.picTip.TabStop = True
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(43, 1)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(193, 30)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Did you know..."
        '
        'Line2
        '
        Me.Line2.BackColor = System.Drawing.SystemColors.Window
        Me.Line2.Location = New System.Drawing.Point(2, 104)
        Me.Line2.Name = "Line2"
        Me.Line2.Size = New System.Drawing.Size(476, 1)
        Me.Line2.TabIndex = 5
        '
        'Line1
        '
        Me.Line1.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line1.Location = New System.Drawing.Point(2, 100)
        Me.Line1.Name = "Line1"
        Me.Line1.Size = New System.Drawing.Size(476, 1)
        Me.Line1.TabIndex = 6
        '
        'LblDescription
        '
        Me.LblDescription.BackColor = System.Drawing.Color.Transparent
        Me.LblDescription.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblDescription.Location = New System.Drawing.Point(0, 38)
        Me.LblDescription.Name = "lblDescription"
        Me.LblDescription.Size = New System.Drawing.Size(473, 62)
        Me.LblDescription.TabIndex = 7
        Me.LblDescription.Text = resources.GetString("lblDescription.Text")
        '
        'Panel1
        '
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.LblDescription)
        Me.Panel1.Controls.Add(Me.picTip)
        Me.Panel1.Location = New System.Drawing.Point(2, 1)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(476, 96)
        Me.Panel1.TabIndex = 8
        '
        'StartupTipsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(482, 334)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.txtTips)
        Me.Controls.Add(Me.chkShowTip)
        Me.Controls.Add(Me.Line2)
        Me.Controls.Add(Me.Line1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Location = New System.Drawing.Point(3, 19)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTipsWindow"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Startup tips"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LblDescription As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
End Class
End Namespace
