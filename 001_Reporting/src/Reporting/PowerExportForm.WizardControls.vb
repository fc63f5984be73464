' Declares the controls of a multi-step export form as fields of a partial Form class: five Panels
' for banner, report selection, domain selection, export settings and schedule settings, plus
' Back, Next and Close buttons. Every field here is Public WithEvents, so any part of this partial
' class can attach handlers with Handles clauses, and other code holding the form can reach each
' control. Nothing is created or placed here; each field stays Nothing until it is assigned.
Namespace Reporting
Partial Class PowerExportForm
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    ''' <summary>
    ''' Because the field is WithEvents, assigning a new ComboBox to it moves any Handles-bound
    ''' handlers from the old instance to the new one.
    ''' </summary>
    Public WithEvents cboScheduleTask As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' Seven checkboxes share the chkday prefix with suffixes 0 through 6; chkday0 is declared
    ''' last, and declaration order has no effect on layout or tab order.
    ''' </summary>
    Public WithEvents chkday1 As System.Windows.Forms.CheckBox
    Public WithEvents chkday2 As System.Windows.Forms.CheckBox
    Public WithEvents chkday3 As System.Windows.Forms.CheckBox
    Public WithEvents chkday4 As System.Windows.Forms.CheckBox
    Public WithEvents chkday5 As System.Windows.Forms.CheckBox
    Public WithEvents chkday6 As System.Windows.Forms.CheckBox
    Public WithEvents chkday0 As System.Windows.Forms.CheckBox
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents Label11 As System.Windows.Forms.Label
    ''' <summary>
    ''' The five fraScheduleInfo GroupBoxes are numbered 0 through 4 but declared out of sequence,
    ''' so look them up by name, not by position.
    ''' </summary>
    Public WithEvents fraScheduleInfo1 As System.Windows.Forms.GroupBox
    Public WithEvents Label12 As System.Windows.Forms.Label
    Public WithEvents Label13 As System.Windows.Forms.Label
    Public WithEvents fraScheduleInfo4 As System.Windows.Forms.GroupBox
    Public WithEvents cmdMonths As System.Windows.Forms.Button
    ''' <summary>
    ''' OptDay and OptThe are RadioButtons; they exclude each other only if they end up in the same
    ''' container.
    ''' </summary>
    Public WithEvents OptDay As System.Windows.Forms.RadioButton
    Public WithEvents OptThe As System.Windows.Forms.RadioButton
    Public WithEvents WeekComboBox As System.Windows.Forms.ComboBox
    Public WithEvents cboday As System.Windows.Forms.ComboBox
    Public WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents fraScheduleInfo2 As System.Windows.Forms.GroupBox
    Public WithEvents Label15 As System.Windows.Forms.Label
    Public WithEvents fraScheduleInfo3 As System.Windows.Forms.GroupBox
    Public WithEvents lblEvery As System.Windows.Forms.Label
    Public WithEvents lblDays As System.Windows.Forms.Label
    Public WithEvents fraScheduleInfo0 As System.Windows.Forms.GroupBox
    Public WithEvents lblStartTime As System.Windows.Forms.Label
    Public WithEvents Label9 As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents lblScheduledTask As System.Windows.Forms.Label
    Public WithEvents fraScheduleSettings As System.Windows.Forms.Panel
    Public WithEvents tvwReports As System.Windows.Forms.TreeView
    Public WithEvents fraReportSelection As System.Windows.Forms.Panel
    Public WithEvents cboReports As System.Windows.Forms.ComboBox
    Public WithEvents Frame3 As System.Windows.Forms.GroupBox
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents Picture1 As System.Windows.Forms.PictureBox
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Public WithEvents lblAction As System.Windows.Forms.Label
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents fraBanner As System.Windows.Forms.Panel
    Public WithEvents cmdClose As System.Windows.Forms.Button
    ''' <summary>
    ''' Handlers for cmdBack and cmdNext can bind through Handles because these fields are
    ''' WithEvents.
    ''' </summary>
    Public WithEvents cmdBack As System.Windows.Forms.Button
    Public WithEvents cmdNext As System.Windows.Forms.Button
    ''' <summary>
    ''' Declaring this ImageList does not link it to any TreeView.
    ''' </summary>
    Public WithEvents ImgListTvw As System.Windows.Forms.ImageList
    Public WithEvents chkExportToTimeStampFolder As System.Windows.Forms.CheckBox
    Public WithEvents ChkExport As System.Windows.Forms.CheckBox
    Public WithEvents txtExportPath As System.Windows.Forms.TextBox
    Public WithEvents CmdBrowse As System.Windows.Forms.Button
    Public WithEvents lblExportPath As System.Windows.Forms.Label
    Public WithEvents lblExportType As System.Windows.Forms.Label
    ''' <summary>
    ''' fraExportSettings is one of the five Panels.
    ''' </summary>
    Public WithEvents fraExportSettings As System.Windows.Forms.Panel
    Public WithEvents lblSelEvalDomain As System.Windows.Forms.Label
    Public WithEvents lblNote As System.Windows.Forms.Label
    Public WithEvents lblEvalDesc As System.Windows.Forms.Label
    Public WithEvents fraDomainSelection As System.Windows.Forms.Panel
    Public WithEvents lblSelected As System.Windows.Forms.Label
#End Region
End Class
End Namespace
