' Declares the controls, fixed help text and state fields of a seven-page wizard form that builds
' or edits a permissions report, along with the constructor and Dispose that the Windows Forms
' designer pattern needs. The constructor runs InitializeComponent to create the controls, and
' Dispose tears down the component container before handing off to the base form. Each wizard page
' has a title constant and a help constant, and three pages also have an edit-mode help variant.
' Option Strict Off allows late-bound calls and implicit narrowing throughout the class, which
' matters for the Object-typed field below.
Option Strict Off
Option Explicit On
Namespace Reporting
	<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class PermissionsReportWizard
		Inherits System.Windows.Forms.Form

		'Required by the Windows Form Designer
		Private _components As System.ComponentModel.IContainer
		Public ToolTip1 As System.Windows.Forms.ToolTip
		''' <summary>
		''' WithEvents lets event handlers in this class bind to these controls with Handles
		''' clauses, and Public exposes them to other code; the ToolTip above is declared without
		''' WithEvents, so no Handles clause can target it.
		''' </summary>
		Public WithEvents cboOperator As System.Windows.Forms.ComboBox
		Public WithEvents cmdRemoveAccount As System.Windows.Forms.Button
		Public WithEvents txtAccountName As System.Windows.Forms.TextBox
		Public WithEvents cmdAddAccount As System.Windows.Forms.Button
		Public WithEvents lvwAccountList As System.Windows.Forms.ListView
		Public WithEvents lblAccount As System.Windows.Forms.Label
		Public WithEvents fraAccountSelection As System.Windows.Forms.Panel
		Public WithEvents txtPermissionsReportName As System.Windows.Forms.TextBox
		Public WithEvents txtPermissionsReportDesc As System.Windows.Forms.TextBox
		Public WithEvents lblPermissionsReportName As System.Windows.Forms.Label
		Public WithEvents lblPermissionsReportDesc As System.Windows.Forms.Label
		Public WithEvents fraSaveReport As System.Windows.Forms.Panel
		Public WithEvents txtReportCriteria As System.Windows.Forms.TextBox
		Public WithEvents cmdEditReportCriteria As System.Windows.Forms.Button
		Public WithEvents lblReportCriteria As System.Windows.Forms.Label
		Public WithEvents fraReportCriteria As System.Windows.Forms.Panel
		Public WithEvents cmdAddField As System.Windows.Forms.Button
		Public WithEvents cmdRemoveField As System.Windows.Forms.Button
		Public WithEvents cmdMoveFieldDown As System.Windows.Forms.Button
		Public WithEvents cmdMoveFieldUp As System.Windows.Forms.Button
		Public WithEvents lvwAvailableFields As System.Windows.Forms.ListView
		Public WithEvents lvwSelectedFields As System.Windows.Forms.ListView
		Public WithEvents Label1 As System.Windows.Forms.Label
		Public WithEvents Label2 As System.Windows.Forms.Label
		Public WithEvents fraFieldsSelection As System.Windows.Forms.Panel
		Public WithEvents txtDomainName As System.Windows.Forms.TextBox
		Public WithEvents cmdBrowseContainer As System.Windows.Forms.Button
		Public WithEvents cmdConnecttoServer As System.Windows.Forms.Button
		Public WithEvents txtServerName As System.Windows.Forms.TextBox
		Public WithEvents cmdEditContainerOptions As System.Windows.Forms.Button
		Public WithEvents cmdRemoveContainer As System.Windows.Forms.Button
		Public WithEvents optScanOption0 As System.Windows.Forms.RadioButton
		Public WithEvents optScanOption1 As System.Windows.Forms.RadioButton
		Public WithEvents lvwContainerList As System.Windows.Forms.ListView
		Public WithEvents Label3 As System.Windows.Forms.Label
		Public WithEvents lblServer As System.Windows.Forms.Label
		Public WithEvents fraContainerSelection As System.Windows.Forms.Panel
		Public WithEvents chkSelectAllObjects As System.Windows.Forms.CheckBox
		Public WithEvents tvwADObjects As System.Windows.Forms.TreeView
		Public WithEvents fraObjectSelection As System.Windows.Forms.Panel
		Public WithEvents tvwReportCategory As System.Windows.Forms.TreeView
		''' <summary>
		''' From here on the controls are Friend, so only code in this assembly can reach them,
		''' unlike the Public controls above.
		''' </summary>
		Friend WithEvents fraReportCategorySelection As System.Windows.Forms.Panel
		Friend WithEvents Picture1 As System.Windows.Forms.PictureBox
		Friend WithEvents lblAction As System.Windows.Forms.Label
		Friend WithEvents lblDescription As System.Windows.Forms.Label
		Friend WithEvents fraBanner As System.Windows.Forms.Panel
		Friend WithEvents cmdClose As System.Windows.Forms.Button
		Friend WithEvents Frame2 As System.Windows.Forms.GroupBox
		Friend WithEvents Frame3 As System.Windows.Forms.GroupBox
		Friend WithEvents img16by16 As System.Windows.Forms.ImageList

		Private Const FormName As String = "frmNewPermissionsReportWizard"

		'Maximum Steps in Wizard
		Private Const PageCount As Short = 7

		'Report Category Selection Specific Constants
		Private Const CategoryStepTitle As String = ": Report Category Selection"
		Private Const CategoryStepHelp As String = "The reports have been categorized based on the type of permissions they report. Select a report category to proceed."
		''' <summary>
		''' The three edit-mode help strings (category, object and save) use vbCrLf to put their
		''' second sentence on its own line, below the first.
		''' </summary>
		Private Const CategoryEditHelp As String = "The report category cannot be changed during edit operation." & vbCrLf & "Click Next to proceed."

		'Object Selection Specific Constants
		Private Const ObjectStepTitle As String = ": Object Selection"
		Private Const ObjectStepHelp As String = "Select the objects for which you would like to view permissions."
		Private Const ObjectEditHelp As String = "You cannot modify the objects associated with the permissions report during edit operation." & vbCrLf & "Click Next to proceed."

		'User/Group Account Selection Specific Constants
		Private Const AccountStepTitle As String = ": Specify User/Group Accounts (Optional)"
		Private Const AccountStepHelp As String = "Click Next if you would like to view permissions assigned to ALL Users/Groups on the object. If you would like to view permissions assigned to SPECIFIC Users/Groups, you may use this step to specify User/Group accounts."

		'Domain Controller Selection Specific Constants
		Private Const DomainStepTitle As String = ": Domain Controller Selection"
		Private Const DomainStepHelp As String = "Click Select to specify a domain controller. Click Next if you would like to scan ENTIRE domain. If you would like to restrict the domain scope and scan SPECIFIC containers, you may use this step to select containers in a domain. Click Browse to browse for containers in the domain."

		'Field Selection Specific Constants
		Private Const FieldStepTitle As String = ": Field Selection"
		Private Const FieldStepHelp As String = "Select the desired fields for the report. You can order the selected fields using the arrow buttons."

		'Report Criteria Specific Constants
		Private Const CriteriaStepTitle As String = ": Report Criteria (Optional)"
		Private Const CriteriaStepHelp As String = "You may specify a criteria for the report to filter data. Click Edit Criteria to specify a criteria."

		'Report Save Specific Constants
		Private Const SaveStepTitle As String = ": Save Report"
		Private Const SaveStepHelp As String = "Enter a name and description for the report."
		Private Const SaveEditHelp As String = "You cannot modify the report name during edit operation. However, you can modify the description."

		''' <summary>
		''' Only the fields with an initializer get a starting value here; the rest take the
		''' language defaults, so the Booleans start False, the two Short step counters start at 0,
		''' and the String, enum-typed and object fields start as Nothing or zero.
		''' </summary>
		Private _initialized As Boolean
		Private _currentStepIndex As Short
		Private _currentStep As Short
		Private _editMode As EVRENOManager60.Support.Common.WizardEditModeEnum
		Private _permissionsReportName As String
		Private _permissionsReportDescription As String
		Private _permissionsReportType As ReportConstants.PermissionsReportType2
		Private _containerInfoManager As ContainerInfoCache
		Private mFormActivated As Boolean
		Private _isDirty As Boolean
		Private _fieldsChanged As Boolean
		Private _criteriaDirty As Boolean
		Private _isAccountSelected As Boolean
		Private _pageNavigator As ReportDefinition
		Private _isDomainSelected As Boolean
		Private _isFieldSelected As Boolean
		Private _isCriteriaSet As Boolean
		Private _isNameValid As Boolean
		Private _isScanAll As Boolean
		Private _isSearching As Boolean
		Private _isPageInitialized As Boolean
		Private _isEditing As Boolean
		Private _mandatoryFieldName As String
		Private _mandatoryFieldTwo As String
		''' <summary>
		''' Because this is typed as Object, Option Strict Off lets any member call on it compile
		''' and bind late at run time instead of failing at compile time.
		''' </summary>
		Private _selectedFieldList As Object = Nothing
		Private _isNavigating As Boolean
		Private _connectionId As String
		Private _domainName As String
		Private _containerPath As String
		''' <summary>
		''' _reportCriteria and _password start as empty strings rather than Nothing, unlike the
		''' other String fields in this block.
		''' </summary>
		Private _reportCriteria As String = ""
		Private _password As String = ""
		Private _namingContext As String
		Private _containerWarningShown As Boolean

		''' <summary>
		''' These six spaces are prefixed to each item of ContainerExclusionMessage, so the six
		''' excluded object types show as an indented list under the heading line, one per
		''' vbCrLf-separated line.
		''' </summary>
		Private Const Indent As String = "      "

		'Container selection does not apply to these object types
		Private Const ContainerExclusionMessage As String = "Container selection does not apply to the following:" & vbCrLf & Indent & "Domain" & vbCrLf & Indent & "Sites" & vbCrLf & Indent & "Group Policy Objects" & vbCrLf & Indent & "WMI Filters" & vbCrLf & Indent & "Password Settings Objects" & vbCrLf & Indent & "Foreign Security Principals"

		Private _pageState As PageState
		Private Class PageState
		End Class

		''' <summary>
		''' DebuggerNonUserCode makes the debugger step over this constructor; every control field
		''' stays Nothing until InitializeComponent assigns it, so that call must run before any
		''' control is touched.
		''' </summary>
		<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
			MyBase.New()
			'This call is required by the Windows Form Designer.
			InitializeComponent()
		End Sub

		'Form overrides dispose to clean up the component list.
		<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
			' Disposing is True when called through the public Dispose and False when called from
			' the finalizer, in which case other managed objects must be left alone.
			If Disposing Then
				' The container is Nothing when the designer created no components that needed
				' one, so it is checked before being disposed.
				If Not _components Is Nothing Then
					_components.Dispose()
				End If
			End If
			' The base call runs whether or not Disposing is True, so the form always releases its
			' window handle and child controls.
			MyBase.Dispose(Disposing)
		End Sub

	End Class
End Namespace
