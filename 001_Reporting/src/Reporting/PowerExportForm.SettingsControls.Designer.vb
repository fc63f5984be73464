Namespace Reporting
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents FolderDialog As System.Windows.Forms.FolderBrowserDialog
    Public WithEvents WeekUpDown As System.Windows.Forms.NumericUpDown
    Public WithEvents UDMin As System.Windows.Forms.NumericUpDown
    Public WithEvents UDMonthDay As System.Windows.Forms.NumericUpDown
    Public WithEvents UDDay As System.Windows.Forms.NumericUpDown
    Friend WithEvents DailyOption As System.Windows.Forms.RadioButton
    Friend WithEvents WeeklyOption As System.Windows.Forms.RadioButton
    Friend WithEvents RunDatePicker As System.Windows.Forms.DateTimePicker
    Public WithEvents fraBuiltinReportEdit As System.Windows.Forms.Panel
    Public WithEvents DtpOnce As System.Windows.Forms.DateTimePicker
    Public WithEvents grdSummary As System.Windows.Forms.DataGridView
    Friend WithEvents SummaryNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SummaryValueColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ConfirmButton As System.Windows.Forms.Button
    Friend WithEvents PathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FolderTree As System.Windows.Forms.TreeView
    Public WithEvents fraBuiltinSecurityReportEdit As System.Windows.Forms.Panel
    Friend WithEvents EnabledCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents CheckedFolderTree As System.Windows.Forms.TreeView
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents PageSetup As System.Windows.Forms.PageSetupDialog
    Friend WithEvents OptionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents NotesRichTextBox As System.Windows.Forms.RichTextBox
    Public WithEvents cmdAdditionalEmailSettings As System.Windows.Forms.Button
    Public WithEvents CheckNameButton As System.Windows.Forms.Button
    Public WithEvents cboFileFormats As System.Windows.Forms.ComboBox
    Public WithEvents lblToAddress As System.Windows.Forms.Label
    Public WithEvents lblFileFormat As System.Windows.Forms.Label
    Public WithEvents chkEmail As System.Windows.Forms.CheckBox
    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents FileMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend Shadows WithEvents HelpButton As System.Windows.Forms.Button
    Public WithEvents cmdConnecttoServer As System.Windows.Forms.Button
    Public WithEvents txtServerName As System.Windows.Forms.TextBox
    Public WithEvents lblServers As System.Windows.Forms.Label
    Friend WithEvents UserNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents UserLabel As System.Windows.Forms.Label
    Friend WithEvents MonthlyOption As System.Windows.Forms.RadioButton
    Public WithEvents AzureFilter As System.Windows.Forms.Panel
    Friend WithEvents OptionsPanel As System.Windows.Forms.Panel
    Friend WithEvents RefreshButton As System.Windows.Forms.Button
    Friend WithEvents LoginTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents RecipientsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents SelectColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents EmailColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DetailsPanel As System.Windows.Forms.Panel
    Friend WithEvents FrequencyComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents FrequencyLabel As System.Windows.Forms.Label
    Friend WithEvents EnableScheduleCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents PowerProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents TimeLabel As System.Windows.Forms.Label
    Friend WithEvents DateLabel As System.Windows.Forms.Label
    Friend WithEvents EndDatePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents StartDatePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents HelpIcon As System.Windows.Forms.PictureBox
    Friend WithEvents CountLabel As System.Windows.Forms.Label
End Class
End Namespace
