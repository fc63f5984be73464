Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SaveSearch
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

    'Required by the Windows/Pelvera Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Pelvera Form Designer
    'It can be modified using the Pelvera Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SaveSearch))
        Me.SummaryLabel = New System.Windows.Forms.Label()
        Me.rtxtSummary = New System.Windows.Forms.RichTextBox()
        Me.SaveGroupBox = New System.Windows.Forms.GroupBox()
        Me.DescriptionBox = New System.Windows.Forms.RichTextBox()
        Me.SearchNameBox = New System.Windows.Forms.TextBox()
        Me.NameLabel = New System.Windows.Forms.Label()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.SaveCheckBox = New System.Windows.Forms.CheckBox()
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SaveGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'SummaryLabel
        '
        resources.ApplyResources(Me.SummaryLabel, "Label1")
        Me.SummaryLabel.Name = "Label1"
        '
        'rtxtSummary
        '
        Me.rtxtSummary.BackColor = System.Drawing.SystemColors.Window
        Me.rtxtSummary.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.rtxtSummary, "rtxtSummary")
        Me.rtxtSummary.Name = "rtxtSummary"
        Me.rtxtSummary.ReadOnly = True
        '
        'SaveGroupBox
        '
        Me.SaveGroupBox.Controls.Add(Me.DescriptionBox)
        Me.SaveGroupBox.Controls.Add(Me.SearchNameBox)
        Me.SaveGroupBox.Controls.Add(Me.NameLabel)
        Me.SaveGroupBox.Controls.Add(Me.DescriptionLabel)
        Me.SaveGroupBox.Controls.Add(Me.SaveCheckBox)
        resources.ApplyResources(Me.SaveGroupBox, "gpboxSave")
        Me.SaveGroupBox.Name = "gpboxSave"
        Me.SaveGroupBox.TabStop = False
        '
        'DescriptionBox
        '
        resources.ApplyResources(Me.DescriptionBox, "rtxtDescription")
        Me.DescriptionBox.Name = "rtxtDescription"
        '
        'SearchNameBox
        '
        resources.ApplyResources(Me.SearchNameBox, "txtSearchName")
        Me.SearchNameBox.Name = "txtSearchName"
        '
        'NameLabel
        '
        resources.ApplyResources(Me.NameLabel, "Label3")
        Me.NameLabel.Name = "Label3"
        '
        'DescriptionLabel
        '
        resources.ApplyResources(Me.DescriptionLabel, "Label2")
        Me.DescriptionLabel.Name = "Label2"
        '
        'SaveCheckBox
        '
        resources.ApplyResources(Me.SaveCheckBox, "chkSave")
        Me.SaveCheckBox.Name = "chkSave"
        Me.SaveCheckBox.UseVisualStyleBackColor = True
        '
        'SaveSearch
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SaveGroupBox)
        Me.Controls.Add(Me.rtxtSummary)
        Me.Controls.Add(Me.SummaryLabel)
        Me.Description = "This step shows the list of settings defined in the previous steps. Here, you can a" & _
    "lso enter the search name and optionally search description to save the search."
        Me.Name = "SaveSearch"
        Me.Title = "Summary"
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SaveGroupBox.ResumeLayout(False)
        Me.SaveGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SummaryLabel As System.Windows.Forms.Label
    Private WithEvents rtxtSummary As System.Windows.Forms.RichTextBox
    Friend WithEvents SaveGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents DescriptionBox As System.Windows.Forms.RichTextBox
    Friend WithEvents SearchNameBox As System.Windows.Forms.TextBox
    Friend WithEvents NameLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents SaveCheckBox As System.Windows.Forms.CheckBox
End Class
End Namespace
