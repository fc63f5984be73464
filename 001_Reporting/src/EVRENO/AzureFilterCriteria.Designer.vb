Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AzureFilterCriteria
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
        Me.BtnOk = New System.Windows.Forms.Button()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.PnlMailboxSelection = New System.Windows.Forms.Panel()
        Me.BtnFind = New System.Windows.Forms.Button()
        Me.TxtSearchValue = New System.Windows.Forms.TextBox()
        Me.LblFind = New System.Windows.Forms.Label()
        Me.GrdUserSelection = New System.Windows.Forms.DataGridView()
        Me.TxtboxHeader = New System.Windows.Forms.TextBox()
        Me.ChkSelectAll = New System.Windows.Forms.CheckBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ChkItems = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.UserNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MailAddressColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PnlMailboxSelection.SuspendLayout()
        CType(Me.GrdUserSelection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnOk
        '
        Me.BtnOk.Location = New System.Drawing.Point(377, 364)
        Me.BtnOk.Name = "btnOk"
        Me.BtnOk.Size = New System.Drawing.Size(75, 23)
        Me.BtnOk.TabIndex = 1
        Me.BtnOk.Text = "&OK"
        Me.BtnOk.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        Me.BtnCancel.Location = New System.Drawing.Point(458, 364)
        Me.BtnCancel.Name = "btnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 23)
        Me.BtnCancel.TabIndex = 2
        Me.BtnCancel.Text = "&Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'PnlMailboxSelection
        '
        Me.PnlMailboxSelection.Controls.Add(Me.BtnFind)
        Me.PnlMailboxSelection.Controls.Add(Me.TxtSearchValue)
        Me.PnlMailboxSelection.Controls.Add(Me.LblFind)
        Me.PnlMailboxSelection.Controls.Add(Me.GrdUserSelection)
        Me.PnlMailboxSelection.Location = New System.Drawing.Point(3, 54)
        Me.PnlMailboxSelection.Name = "PnlMailboxSelection"
        Me.PnlMailboxSelection.Size = New System.Drawing.Size(537, 278)
        Me.PnlMailboxSelection.TabIndex = 3
        '
        'BtnFind
        '
        Me.BtnFind.Image = Global.EVRENO.Resources.Spinner
        Me.BtnFind.Location = New System.Drawing.Point(508, 3)
        Me.BtnFind.Name = "BtnFind"
        Me.BtnFind.Size = New System.Drawing.Size(22, 22)
        Me.BtnFind.TabIndex = 3
        Me.BtnFind.UseVisualStyleBackColor = True
        '
        'TxtSearchValue
        '
        Me.TxtSearchValue.Location = New System.Drawing.Point(402, 5)
        Me.TxtSearchValue.Name = "TxtSearchValue"
        Me.TxtSearchValue.Size = New System.Drawing.Size(100, 20)
        Me.TxtSearchValue.TabIndex = 2
        '
        'LblFind
        '
        Me.LblFind.AutoSize = True
        Me.LblFind.Location = New System.Drawing.Point(363, 8)
        Me.LblFind.Name = "LblFind"
        Me.LblFind.Size = New System.Drawing.Size(33, 13)
        Me.LblFind.TabIndex = 1
        Me.LblFind.Text = "Find: "
        '
        'GrdUserSelection
        '
        Me.GrdUserSelection.AllowUserToAddRows = False
        Me.GrdUserSelection.AllowUserToDeleteRows = False
        Me.GrdUserSelection.AllowUserToResizeRows = False
        Me.GrdUserSelection.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GrdUserSelection.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ChkItems, Me.UserNameColumn, Me.MailAddressColumn})
        Me.GrdUserSelection.Location = New System.Drawing.Point(3, 31)
        Me.GrdUserSelection.MultiSelect = False
        Me.GrdUserSelection.Name = "GrdUserSelection"
        Me.GrdUserSelection.ReadOnly = True
        Me.GrdUserSelection.RowHeadersVisible = False
        Me.GrdUserSelection.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.GrdUserSelection.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.GrdUserSelection.Size = New System.Drawing.Size(531, 244)
        Me.GrdUserSelection.TabIndex = 0
        '
        'TxtboxHeader
        '
        Me.TxtboxHeader.BackColor = System.Drawing.SystemColors.Control
        Me.TxtboxHeader.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TxtboxHeader.Location = New System.Drawing.Point(58, 22)
        Me.TxtboxHeader.Name = "TxtboxHeader"
        Me.TxtboxHeader.ReadOnly = True
        Me.TxtboxHeader.Size = New System.Drawing.Size(314, 13)
        Me.TxtboxHeader.TabIndex = 4
        Me.TxtboxHeader.Text = "Select the desired user for which the report has to be generated."
        '
        'ChkSelectAll
        '
        Me.ChkSelectAll.AutoSize = True
        Me.ChkSelectAll.Location = New System.Drawing.Point(13, 338)
        Me.ChkSelectAll.Name = "ChkSelectAll"
        Me.ChkSelectAll.Size = New System.Drawing.Size(70, 17)
        Me.ChkSelectAll.TabIndex = 6
        Me.ChkSelectAll.Text = "Select All"
        Me.ChkSelectAll.UseVisualStyleBackColor = True
        '
        'TextBox2
        '
        Me.TextBox2.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox2.Location = New System.Drawing.Point(12, 8)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.Size = New System.Drawing.Size(83, 13)
        Me.TextBox2.TabIndex = 8
        Me.TextBox2.Text = "Select Users:"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.EVRENO.Resources.user
        Me.PictureBox1.Location = New System.Drawing.Point(491, 2)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(42, 44)
        Me.PictureBox1.TabIndex = 7
        Me.PictureBox1.TabStop = False
        '
        'ChkItems
        '
        Me.ChkItems.Frozen = True
        Me.ChkItems.HeaderText = ""
        Me.ChkItems.Name = "ChkItems"
        Me.ChkItems.ReadOnly = True
        Me.ChkItems.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ChkItems.Width = 25
        '
        'UserNameColumn
        '
        Me.UserNameColumn.HeaderText = "User Name"
        Me.UserNameColumn.Name = "UserNameColumn"
        Me.UserNameColumn.ReadOnly = True
        Me.UserNameColumn.Width = 180
        '
        'MailAddressColumn
        '
        Me.MailAddressColumn.HeaderText = "E-Mail Address"
        Me.MailAddressColumn.Name = "MailAddressColumn"
        Me.MailAddressColumn.ReadOnly = True
        Me.MailAddressColumn.Width = 197
        '
        'AzureFilterCriteria
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(543, 393)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.ChkSelectAll)
        Me.Controls.Add(Me.TxtboxHeader)
        Me.Controls.Add(Me.PnlMailboxSelection)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AzureFilterCriteria"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Azure Filter"
        Me.PnlMailboxSelection.ResumeLayout(False)
        Me.PnlMailboxSelection.PerformLayout()
        CType(Me.GrdUserSelection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnOk As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents PnlMailboxSelection As System.Windows.Forms.Panel
    Friend WithEvents GrdUserSelection As System.Windows.Forms.DataGridView
    Friend WithEvents BtnFind As System.Windows.Forms.Button
    Friend WithEvents TxtSearchValue As System.Windows.Forms.TextBox
    Friend WithEvents LblFind As System.Windows.Forms.Label
    Friend WithEvents TxtboxHeader As System.Windows.Forms.TextBox
    Friend WithEvents ChkSelectAll As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents ChkItems As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents UserNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MailAddressColumn As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
End Namespace
