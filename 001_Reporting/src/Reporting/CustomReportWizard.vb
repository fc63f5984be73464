' Declares the fields, constants and lifetime methods of a four-step wizard form for building a
' custom report: object selection, field selection, optional report criteria, and saving under a
' name and description. Each step has a panel of controls, a title caption and a hint caption, and
' some steps also have a notice used when the wizard runs in edit mode. The Short counters track
' the wizard's position against PageCount, and the Boolean flags hold connection, loading,
' validation and busy state. The constructor initializes the controls after the field initializers
' run, and Dispose releases the component container before the base form.
#Region "Imports"
Imports EVRENOManager60.Support.Common
#End Region

Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class CustomReportWizard
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents txtReportCriteria As System.Windows.Forms.TextBox
    Public WithEvents cmdEditReportCriteria As System.Windows.Forms.Button
    Public WithEvents lblReportCriteria As System.Windows.Forms.Label
    Public WithEvents fraReportCriteria As System.Windows.Forms.Panel
    Public WithEvents cmdAddField As System.Windows.Forms.Button
    Public WithEvents cmdRemoveField As System.Windows.Forms.Button
    Public WithEvents cmdMoveFieldDown As System.Windows.Forms.Button
    Public WithEvents cmdMoveFieldUp As System.Windows.Forms.Button
    Public WithEvents lvwSelectedFields As System.Windows.Forms.ListView
    Public WithEvents lblObjectName As System.Windows.Forms.Label
    Public WithEvents lblObjectNameCaption As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents fraFieldsSelection As System.Windows.Forms.Panel
    Public WithEvents tvwADObjects As System.Windows.Forms.TreeView
    Public WithEvents fraObjectSelection As System.Windows.Forms.Panel
    Public WithEvents txtCustomReportName As System.Windows.Forms.TextBox
    Public WithEvents txtCustomReportDesc As System.Windows.Forms.TextBox
    Public WithEvents lblCustomReportName As System.Windows.Forms.Label
    Public WithEvents lblCustomReportDesc As System.Windows.Forms.Label
    Public WithEvents fraSaveReport As System.Windows.Forms.Panel
    Public WithEvents Picture1 As System.Windows.Forms.PictureBox
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents lblAction As System.Windows.Forms.Label
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Public WithEvents fraBanner As System.Windows.Forms.Panel
    Public WithEvents cmdNext As System.Windows.Forms.Button
    Public WithEvents cmdBack As System.Windows.Forms.Button
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents Frame3 As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' The tab control holds two pages, tbpgSelected and tbpgAll, which match the 'General' and
    ''' 'All' categories described in FieldSelectionHint.
    ''' </summary>
    Friend WithEvents tbctrlAttributes As System.Windows.Forms.TabControl
    Friend WithEvents tbpgSelected As System.Windows.Forms.TabPage
    Friend WithEvents tbpgAll As System.Windows.Forms.TabPage
    ''' <summary>
    ''' This context menu offers refresh, Connection Manager and connect items, which match the
    ''' right-click actions named in _emptyTreeMessage and _connectErrorText.
    ''' </summary>
    Friend WithEvents CtxtMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tlstpRefresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlstpConnectionManager As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlstpConnect As System.Windows.Forms.ToolStripMenuItem
#End Region

#Region "Constants"

    Private Const FormName As String = "frmNewCustomReportWizard"
    ''' <summary>
    ''' The value 4 equals the number of step title constants below: object, field, criteria and
    ''' save.
    ''' </summary>
    Private Const PageCount As Short = 4

    'title captions
    Private Const ObjectSelectionTitle As String = ": Object Selection"
    ''' <summary>
    ''' Each title starts with ": " so that it reads as a suffix appended to other text rather than
    ''' as a standalone caption.
    ''' </summary>
    Private Const FieldSelectionTitle As String = ": Field Selection"
    ''' <summary>
    ''' Only the criteria step is labelled optional in its title; ReportCriteriaHint likewise
    ''' presents the criteria as something the user may specify.
    ''' </summary>
    Private Const ReportCriteriaTitle As String = ": Report Criteria (Optional)"
    Private Const SaveReportTitle As String = ": Save Report"

    ' description captions after wizard started in normal mode
    Private Const ObjectSelectionHint As String = "Select the object for which you want to create a custom report."

    ' description captions after wizard started in edit mode
    Private Const EditModeObjectNotice As String = "You cannot modify the object associated with the custom report during edit operation." & ControlChars.CrLf & "Click Next to proceed."

    ' description captions after wizard started in normal mode
    Private Const FieldSelectionHint As String = "Select the desired fields from the list of fields. The fields that are categorized as tabs in Active Directory are listed under 'General'. 'All' category lists all attributes that are defined for the corresponding object in Active Directory schema."

    ' description captions after wizard started in normal mode
    Private Const ReportCriteriaHint As String = "You may specify a criteria for the report to filter data. Click Edit Criteria to specify a criteria."

    ' description captions after wizard started in normal mode
    Private Const SaveReportHint As String = "Enter a name and description for the custom report."

    ' description captions after wizard started in edit mode
    Private Const EditModeNameNotice As String = "You cannot modify the custom report name during edit operation. However, you can modify the description."

#End Region

#Region "Member-level Variables"

    Private _isEditMode As Boolean
    ''' <summary>
    ''' LastStep and CurrentStep use the same Short type as PageCount, so they can be compared with
    ''' it directly.
    ''' </summary>
    Private LastStep As Short
    Private CurrentStep As Short
    Private _mandatoryFieldName As String
    Private _isInitialized As Boolean
    Private _fieldsReady As Boolean
    Private _isBusy As Boolean
    Private _fieldCollections As Collection
    Private _attributesInformation As Collection
    Private _customReportName As String
    Private _customReportDescription As String
    Private _adObjectDisplayName As String
    Private _reportCriteria As String
    Private _editMode As WizardEditModeEnum
    Private _isDirty As Boolean
    Private _reportFieldsText As String
    Private _selectedObjectKey As String
    Private _criteriaPending As Boolean
    Private _criteriaDirty As Boolean
    Private _isConnected As Boolean
    Private _connectionSettings As ReportDefinition
    Private _isDynamicLoaded As Boolean
    Private _criteriaLoaded As Boolean
    Private _isPolicyObject As Boolean
    Private _isClosing As Boolean
    Private _pendingValue As String
    Private _attributeCount As Integer
    ''' <summary>
    ''' The limit is typed Object, so it holds a boxed Integer 20, and any arithmetic or comparison
    ''' with it goes through late binding.
    ''' </summary>
    Private _dynamicAttributeLimit As Object = 20
    ''' <summary>
    ''' This initializer runs once, at construction, and calls ToString on the limit, so the message
    ''' reads "Cannot add more than 20 dynamic attributes". If _dynamicAttributeLimit is changed
    ''' later, the message keeps the old number unless it is rebuilt.
    ''' </summary>
    Private _dynamicAttributeLimitMessage As String = "Cannot add more than " & _dynamicAttributeLimit.ToString() & " dynamic attributes"
    Private _emptyTreeMessage As String = "There are no connection entries found in 'Connection Manager'. Right click on the area below 'All' tab to launch 'Connection Manager'"
    Private _activeFieldsTree As System.Windows.Forms.TreeView
    ''' <summary>
    ''' This is the category string for dynamic attributes, which are the attributes the limit and
    ''' message above restrict.
    ''' </summary>
    Private _dynamicCategory As String = "dynamic"
    Private _connectErrorKey As String = "Credentials"
    Private _errorCaption As String = "Error"
    ''' <summary>
    ''' This key is kept next to the connection error key and the connected image key, so nodes and
    ''' images can be looked up by these names rather than by position.
    ''' </summary>
    Private _placeholderNodeKey As String = "Wait"
    Private _connectErrorText As String = "Connect to DC (by right clicking on it) to retrieve attributes."
    Private _errorDetailsHint As String = "Error occurred. Double click here to view details."
    Private _connectedImageKey As String = "greencomputer"
    Private _isAttributesLoaded As Boolean
    Private _isFieldsValid As Boolean
    Private _isNameValid As Boolean
    Private _isSaving As Boolean
    ''' <summary>
    ''' This starts as Nothing, so any code that reads it must allow for no node having been
    ''' selected yet.
    ''' </summary>
    Private _lastSelectedNode As System.Windows.Forms.TreeNode = Nothing

#End Region

    ''' <summary>
    ''' VB runs the field initializers after MyBase.New and before the rest of the body, so every
    ''' string field above is set before InitializeComponent creates the controls.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Disposing is True only for an explicit Dispose call; on the finalizer path the managed
        ' components are not touched.
        If Disposing Then
            ' The container can be Nothing when the form holds no components, so the check avoids
            ' a null dereference.
            If Not _components Is Nothing Then
                _components.Dispose()
            End If
        End If
        ' The base form is disposed on both paths, after this form's own components have been
        ' released.
        MyBase.Dispose(Disposing)
    End Sub

End Class
End Namespace
