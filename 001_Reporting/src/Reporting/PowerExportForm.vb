' Declares the controls, text constants and state fields of a Windows Forms window whose messages
' and captions describe picking reports, a domain and domain controller, report parameters and
' criteria, export and e-mail delivery, and a schedule. Option Strict Off allows late binding and
' implicit narrowing conversions anywhere in the class, while Option Explicit On still requires
' every variable to be declared. Field initializers create the mailbox searcher, the Azure
' selection object and a tree view; then the constructor calls InitializeComponent. Dispose
' releases the component container only when called with Disposing True, and always passes the
' call on to the base form.
Option Strict Off
Option Explicit On

Imports EVRENOManager60
Imports System.Net.Mail
Imports EVRENO.Shared
Imports System.Management.Automation
Imports System.Management.Automation.Runspaces
Imports System.Threading.Tasks.Task

Namespace Reporting
    <Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Partial Friend Class PowerExportForm
        Inherits System.Windows.Forms.Form

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer
        ''' <summary>
        ''' Public WithEvents fields can be reached from outside the form, and methods can handle
        ''' their events with Handles clauses. Each stays Nothing until InitializeComponent assigns
        ''' it.
        ''' </summary>
        Public WithEvents txtSchedule As System.Windows.Forms.TextBox
        Public WithEvents lblReportType As System.Windows.Forms.Label
        Public WithEvents Label1 As System.Windows.Forms.Label
        Public WithEvents lblCaption As System.Windows.Forms.Label
        Public WithEvents Label17 As System.Windows.Forms.Label
        Public WithEvents Label14 As System.Windows.Forms.Label
        Public WithEvents Label10 As System.Windows.Forms.Label
        Public WithEvents lblTaskName As System.Windows.Forms.Label
        Public WithEvents lblRunAs As System.Windows.Forms.Label
        Public WithEvents fraSummary As System.Windows.Forms.Panel
        Public WithEvents Frame1 As System.Windows.Forms.GroupBox
        Public WithEvents cmdAdvanced As System.Windows.Forms.Button
        Public WithEvents TxtTaskName As System.Windows.Forms.TextBox
        Public WithEvents optGenReport0 As System.Windows.Forms.RadioButton
        Public WithEvents optGenReport1 As System.Windows.Forms.RadioButton
        Public WithEvents cmdSetpassword As System.Windows.Forms.Button
        ''' <summary>
        ''' Friend fields can be reached only from inside this assembly. WithEvents keeps their
        ''' Handles-based handlers attached when the field is assigned.
        ''' </summary>
        Friend WithEvents folderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
        Friend WithEvents xlsxRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents htmlRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents startTimePicker As System.Windows.Forms.DateTimePicker
        Friend WithEvents summaryColumnOne As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents summaryColumnTwo As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents editCriteriaButton As System.Windows.Forms.Button
        Friend WithEvents brParamTextBox As System.Windows.Forms.TextBox
        Friend WithEvents brParamTree As System.Windows.Forms.TreeView
        Friend WithEvents selectAllCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents adObjectsTree As System.Windows.Forms.TreeView
        Friend WithEvents editOptionalParamsButton As System.Windows.Forms.Button
        Friend WithEvents Label2 As System.Windows.Forms.Label
        Friend WithEvents pageSetupDialog As System.Windows.Forms.PageSetupDialog
        Friend WithEvents compressCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents toAddressBox As System.Windows.Forms.RichTextBox
        Friend WithEvents mainMenuStrip As System.Windows.Forms.MenuStrip
        Friend WithEvents toolsMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents checkNamesMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents timestampHelpButton As System.Windows.Forms.Button
        Friend WithEvents runAsTextBox As System.Windows.Forms.TextBox
        Friend WithEvents lblEvalMsg As System.Windows.Forms.Label
        Friend WithEvents csvRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents mailboxSelectionPanel As System.Windows.Forms.Panel
        Friend WithEvents findButton As System.Windows.Forms.Button
        Friend WithEvents searchValueTextBox As System.Windows.Forms.TextBox
        Friend WithEvents findLabel As System.Windows.Forms.Label
        Friend WithEvents userSelectionGrid As System.Windows.Forms.DataGridView
        Friend WithEvents itemsCheckColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
        Friend WithEvents userNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents mailAddressColumn As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents daySelectionPanel As System.Windows.Forms.Panel
        Friend WithEvents daySelectionCombo As System.Windows.Forms.ComboBox
        Friend WithEvents Label8 As System.Windows.Forms.Label
        Friend WithEvents selectAllValCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents toLabel As System.Windows.Forms.Label
        Friend WithEvents fromLabel As System.Windows.Forms.Label
        Friend WithEvents toDatePicker As System.Windows.Forms.DateTimePicker
        Friend WithEvents fromDatePicker As System.Windows.Forms.DateTimePicker
        Friend WithEvents informationPictureBox As System.Windows.Forms.PictureBox
        Friend WithEvents loadingLabel As System.Windows.Forms.Label
        ''' <summary>
        ''' Created by its initializer, so it exists before the constructor body runs. Because it is
        ''' WithEvents, assigning a new instance detaches Handles-based handlers from the old one
        ''' and attaches them to the new one.
        ''' </summary>
        Private WithEvents bkgSearch As New MailboxSearcher

        'Form Name
        Private Const FormNameText As String = "frmPowerExport"
        'Generic Constant Declarations
        Private Const MaskedPasswordText As String = "********"      'Masked Password

        ''' <summary>
        ''' The two domain texts are 29 characters long, made of 7 equals signs, 15 letters and
        ''' spaces, and 7 equals signs. The two controller texts are 28 characters long, made of 1
        ''' equals sign, 26 characters and 1 equals sign.
        ''' </summary>
        Private Const NO_DOMAIN_SELECTED As String = "=======SELECT A DOMAIN======="
        Private Const NO_DC_SELECTED As String = "=SELECT A DOMAIN CONTROLLER="
        Private Const NoDomainControllerText As String = "=NO DOMAIN CONTROLLER FOUND="
        Private Const NO_DOMAIN_FOUND As String = "=======NO DOMAIN FOUND======="
        Private Const MSG_NO_DOMAIN_SELECTED As String = "NO DOMAIN SELECTED FOR EVALUATION"             'Response message
        Private Const MSG_SELECT_A_DOMAIN As String = "Select a domain for evaluating EVRENO from the drop-down." 'Response message
        Private Const MSG_EVAL_DESCRIPTION As String = "You will be able to generate reports in the evaluation period for the selected domain only."
        ''' <summary>
        ''' Each caption starts with a colon and a space, so appending it to a base title gives the
        ''' base title, then ": ", then the page name.
        ''' </summary>
        Private Const ReportSelectionTitle As String = ": Report Selection"                           'Window caption
        Private Const DomainControllerTitle As String = ": Domain Controller Selection"               'Window caption
        Private Const FRAME_DELIVERY_OPTIONS As String = ": Delivery Options"                         'Window caption
        Private Const FRAME_SCHEDULE_INFO As String = ": Schedule Settings"                           'Window caption
        Private Const FRAME_SUMMARY As String = ": Summary"                                           'Window caption
        Private Const FRAME_SPECIFY_REPORT_SETTINGS As String = ": Specify Report parameters"         'Window caption
        Private Const FRAME_SPECIFY_REPORT_SETTINGS_OPTIONAL As String = ": Specify Report parameters (Optional)"
        Private Const MSG_SELECT_REPORT_TYPE As String = "Select the desired report(s) using the checkboxes given below." 'Header Message
        Private Const MSG_SELECT_REPORT_TYPE_ACTION As String = "Select the desired report to proceed." 'Action Message
        Private Const DomainControllerDescription As String = "Specify a domain controller or select a domain, and then select a domain controller for which you would like to generate the report(s)." 'Header Message
        Private Const MSG_SPECIFY_DELIVERY_OPTIONS As String = "Specify Export and/or E-mail settings. These settings will apply to all the selected report(s)." 'Header Message
        Private Const MSG_SPECIFY_SCHEDULE_INFO As String = "Enter a unique task name and specify its schedule settings." 'Header Message
        Private Const FinishDescription As String = "Click Finish to save the task details."
        Private Const CriteriaDescription As String = "You may specify a criteria for each of the following reports to filter data. Click Next to keep the curent criteria as described under Criteria Description or Click Edit Criteria to modify it."
        Private Const MSG_SPECIFY_ADOBJECTS_PARAMETERS As String = "Select the objects for which you would like to view permissions. You may also specify the optional parameters for the selected reports by Clicking Edit Optional parameters."
        ''' <summary>
        ''' A Public Const in a class is implicitly Shared, so other code can read these names
        ''' through the class name without an instance.
        ''' </summary>
        Public Const PARAMETER_NAME_FROM As String = "From"
        Public Const PARAMETER_NAME_TO As String = "To"
        ''' <summary>
        ''' Has no initializer, so it is Nothing until code assigns it. Because it is Public, code
        ''' outside the class can replace it.
        ''' </summary>
        Public gTaskSettings As ReportTaskState

        ''' <summary>
        ''' These fields start at the default value for their type: Nothing for reference types and
        ''' strings, and False for Booleans.
        ''' </summary>
        Private ProfileCredentials As TaskSchedule
        Private ValidateTaskName As Boolean
        Private DeliveryRequired As Boolean
        Private _printerName As String
        Private CurrentDomainName As String

        'To Track the Report Category
        Private Const c_TotalReportCategories As Short = 6

        ''' <summary>
        ''' Also a Short constant.
        ''' </summary>
        Private Const MaxRecordsInGrid As Short = 3
        Private _exportSettings As ReportExportSettings
        Private _keyboardInputIgnored As Boolean
        Private bIsReportReqActive As Boolean
        ''' <summary>
        ''' Short fields start at 0 and range from -32768 to 32767. Under Option Strict Off,
        ''' assigning a larger Integer to one compiles but throws an OverflowException at run time.
        ''' </summary>
        Private TotalSteps As Short
        Private CurrentStep As Short
        Private _checkedNodeCount As Short
        Private bSWStartTask As Boolean
        Private bSWReportSel As Boolean
        Private bSwReportReq As Boolean
        Private bScheduleOpt As Boolean
        Private _isDirty As Boolean
        Private bSpecifyReportSett As Boolean
        Private bSpecifyReportSett_Optional As Boolean
        Private bGenSubNode As Boolean
        Private bFlgChkParameter As Boolean
        Private DomainName As String
        Private DomainControllerName As String
        Private ProfileIndex As Short
        Private _connectedUserName As String
        Private IsOpeningEmailSettings As Boolean
        Private _selectedDomainName As String
        Private bReturnFocus As Boolean
        Private sLastUserName As String
        'Holds the selection in ReportSelection Page
        Private mainSelection As Microsoft.VisualBasic.Collection
        ''' <summary>
        ''' Like mainSelection, this collection is Nothing until something creates it.
        ''' </summary>
        Private _parameterCache As Microsoft.VisualBasic.Collection
        Private _optionsChanged As Boolean
        Private _criteriaChanged As Boolean
        Private _scheduleChanged As Boolean
        Private _exportChanged As Boolean
        Private _emailChanged As Boolean
        Private _isActivated As Boolean
        Private _isProcessing As Boolean
        Private _azureMode As Boolean
        Private _reportsLoaded As Boolean
        Private _exportSettingsLoaded As Boolean
        Private _adObjectsLoaded As Boolean
        Private _parametersTreeLoaded As Boolean
        Private _exportFormat As String
        'Option Form's object
        Private WithEvents objfrmOptions As ReportOptionsForm
        Private _reportDbName As String
        Private bAdvancedDone As Boolean
        Private lReportCount As Short
        Private _objectNameFilled As Boolean
        ''' <summary>
        ''' An enum-typed field starts as the enum value whose underlying number is zero.
        ''' </summary>
        Private ReportObjectKind As ReportConstants.BuiltinReportType
        Private bStepContSwitchContinue As Boolean
        Private _reportInfo As EVRENOManager60.BuiltinSecurityReportSelInfo
        Private _containerManager As ContainerInfoCache
        Private bToggleCheck As Boolean
        Private _reportSelection As ReportSelectionInfo
        Private _connectionObjectId As String
        ''' <summary>
        ''' Set to Nothing explicitly, which is also the default for a List field.
        ''' </summary>
        Public ListofusersforPermissionreport As List(Of String) = Nothing
        ''' <summary>
        ''' Created with New, so unlike most reference fields here it is never Nothing after
        ''' construction unless code reassigns it.
        ''' </summary>
        Private _azureSelection As New EVRENO.AzureReportSelectionInfo

        ''' <summary>
        ''' Built by the field initializer, before the constructor body calls InitializeComponent.
        ''' It is a separate instance from the two designer trees declared above.
        ''' </summary>
        Public ReportTreeview As New TreeView

        ''' <summary>
        ''' These explicit Nothing initializers match the default that string fields would get
        ''' anyway.
        ''' </summary>
        Private _reportTableName As String = Nothing
        Private _reportParentTableName As String = Nothing
        Private _azureTenantName As String = Nothing
        Private _azureSelectedReportParentName As String = Nothing
        Private _azureSelectedReport As String = Nothing
        Private _azureSelectedReportTableName As String = Nothing

        ''' <summary>
        ''' The array has no size here, so the field is Nothing until an array is assigned. Indexing
        ''' it before then throws.
        ''' </summary>
        Private _reportGridViews() As DataGridView

        ''' <summary>
        ''' In Visual Basic, the instance field initializers run right after MyBase.New. So
        ''' bkgSearch, _azureSelection and ReportTreeview already exist when InitializeComponent is
        ''' called, while the designer control fields are still Nothing.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
            MyBase.New()
            'This call is required by the Windows Form Designer.
            InitializeComponent()
        End Sub

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
            ' Disposing is True for an explicit Dispose call and False for the finalizer path.
            ' Managed components are released only in the first case.
            If Disposing Then
                ' The container may never have been created, so the Nothing check avoids a
                ' NullReferenceException.
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
            ' Runs whatever the value of Disposing, so the base form always frees its own window
            ' resources.
            MyBase.Dispose(Disposing)
        End Sub

    End Class
End Namespace
