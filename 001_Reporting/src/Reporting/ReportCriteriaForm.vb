' Edits the parameters of one built-in report in a modal dialog that runs in one of two modes,
' chosen by BuiltinReporttype. In object mode it shows a date-range, count or container-selection
' input, loads stored values through ReportFunctions from a report file, and on OK writes them
' back and rebuilds the item's ParameterInfo summary text. In security mode it fills list views
' for output fields, account filters and scan containers from a BuiltinSecurityReportSelInfo item
' and a ContainerInfoCache, and on OK copies the user's choices back into that item. The caller
' must set the mode and the matching item objects before showing the form, because Load reads them
' at once. Afterwards the caller reads IsDirty to learn whether Cancel closed the dialog.
Namespace Reporting
''' <summary>
''' The field and container list views key each row by the lower-cased field name or distinguished
''' name while showing the original text, and duplicate checks and lookups go through those keys, so
''' new code that adds such rows should key them the same way.
''' </summary>
Friend Class ReportCriteriaForm
	Inherits System.Windows.Forms.Form

#Region "Private constant Variables defination"
    ''' <summary>
    ''' Passed as the source name to every StartupHelpers.WriteToLog call in this form.
    ''' </summary>
    Private Const cstrFormName As String = "frmBREditOptions"
    ''' <summary>
    ''' Indent put in front of each line of the container-selection message below, so the excluded
    ''' object kinds show as an indented list under the heading line.
    ''' </summary>
    Private Const cstrSeparator As String = "      "
    ''' <summary>
    ''' Shown by cmdBRSecurityBrowseForContainer_Click when IsValidContainerForScanningContainer
    ''' finds that none of the report's object classes can be scanned per container; the handler
    ''' then switches back to the domain-wide scan option.
    ''' </summary>
    Private Const cstrContainerSelectionNotApplicable As String = "Container selection does not apply to the following:" & vbCrLf & _
        cstrSeparator & "Domain" & vbCrLf & _
        cstrSeparator & "Sites" & vbCrLf & _
        cstrSeparator & "Group Policy Objects" & vbCrLf & _
        cstrSeparator & "WMI Filters" & vbCrLf & _
        cstrSeparator & "Password Settings Objects" & vbCrLf & _
        cstrSeparator & "Foreign Security Principals"
#End Region

#Region "Private Variables defination"
    ''' <summary>
    ''' Late-bound report item for object mode: ReportName, ParameterInfo, ParameterName,
    ''' ParameterType, ReportItemParameterType, ReportID and IsParameterized are resolved at run
    ''' time, so an object lacking any of them fails only when the form first touches that member.
    ''' </summary>
    Private m_objReportInfoObject As Object
	Private m_enuWizardEditMode As EVRENOManager60.Support.Common.WizardEditModeEnum
	Private m_strDomainName As String
	Private m_strHostName As String
	''' <summary>
	''' The credentials and DC host come either from the connection manager during Load or from the
	''' connect dialogs; GetDefaultNamingContext and ShowContainerPicker both receive them.
	''' </summary>
	Private m_strUserName As String = ""
	Private m_strUserPassword As String = ""
	''' <summary>
	''' Filled by GetDefaultNamingContext; the browse handlers treat a blank value as not yet
	''' resolved and retry the lookup before opening the container picker, so clearing it forces a
	''' fresh lookup.
	''' </summary>
	Private m_strDNSDomainName As String
	Private m_strObjectClassName As String
	Private m_strTargetServerName As String
	Private m_strConnectionObjectID As String
	Private m_enuBuiltinReporttype As ReportConstants.BuiltinReportType
	''' <summary>
	''' Container cache for security mode; the container list view mirrors it, new containers go
	''' into the cache first and reach the list only if the cache accepts them, and OK saves the
	''' cache's collection rather than the list rows.
	''' </summary>
	Private m_objCMOBject As ContainerInfoCache
	Private m_objBuiltinSecurityReportItem As EVRENOManager60.BuiltinSecurityReportSelInfo
	''' <summary>
	''' Set False by Load and True only by cmdCancel_Click, so IsDirty tells whether the dialog was
	''' cancelled rather than whether anything was changed.
	''' </summary>
	Private m_objIsDirty As Boolean
#End Region

#Region "Public Property to get/set Report Info Object"
    Public ReadOnly Property IsDirty() As Object
        Get
            IsDirty = m_objIsDirty
        End Get
    End Property

    Public Property WizardMode() As EVRENOManager60.Support.Common.WizardEditModeEnum
        Get
            WizardMode = m_enuWizardEditMode
        End Get
        Set(ByVal Value As EVRENOManager60.Support.Common.WizardEditModeEnum)
            m_enuWizardEditMode = Value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Object-mode report item; it must be set before Load when BuiltinReporttype is the object
    ''' type, and on OK its ParameterInfo is overwritten with the new summary text.
    ''' </summary>
    Public Property BuiltinReportItemObject() As Object
        Get
            Return m_objReportInfoObject
        End Get
        Set(ByVal value As Object)
            m_objReportInfoObject = value
        End Set
    End Property

	Public Property ADObjectClassName() As Object

		Get
			ADObjectClassName = m_strObjectClassName
		End Get

		Set(ByVal Value As Object)
			m_strObjectClassName = Value
		End Set
	End Property

	Public Property TargetServerName() As String

		Get
			TargetServerName = m_strTargetServerName
		End Get

		Set(ByVal Value As String)
			m_strTargetServerName = Value
		End Set
	End Property

	Public Property ConnectionObjectID() As String

		Get
			ConnectionObjectID = m_strConnectionObjectID
		End Get

		Set(ByVal Value As String)
			m_strConnectionObjectID = Value
		End Set
	End Property

	Public Property BuiltinReporttype() As ReportConstants.BuiltinReportType

		Get
			BuiltinReporttype = m_enuBuiltinReporttype
		End Get

		Set(ByVal Value As ReportConstants.BuiltinReportType)
			m_enuBuiltinReporttype = Value
		End Set
	End Property

	''' <summary>
	''' Adding a container from the browse button calls this cache directly, while Load, OK, remove
	''' and edit skip their cache work when it is Nothing.
	''' </summary>
	Public Property ContainerManagerObject() As ContainerInfoCache

		Get
			ContainerManagerObject = m_objCMOBject
		End Get

        Set(ByVal Value As ContainerInfoCache)
			m_objCMOBject = Value
		End Set
	End Property

	''' <summary>
	''' Security-mode item; Load reads its defaults and saved choices, and cmdOK_Click writes the
	''' accounts, fields, scan option, containers, host and domain back into this same object before
	''' assigning it here again.
	''' </summary>
	Public Property BuiltinSecurityReportItemObject() As EVRENOManager60.BuiltinSecurityReportSelInfo

		Get
			BuiltinSecurityReportItemObject = m_objBuiltinSecurityReportItem
		End Get

		Set(ByVal Value As EVRENOManager60.BuiltinSecurityReportSelInfo)
			m_objBuiltinSecurityReportItem = Value
		End Set
    End Property

    ''' <summary>
    ''' Picks the panel by report type, sizes the form to that panel, fills the controls from the
    ''' item objects and finally sets the OK button's state.
    ''' </summary>
    Private Sub ReportCriteriaForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim objConnectionStore As ReportPropertyStore = Nothing
        Dim strTemp As String = String.Empty
        Dim objStringCollection As Object = Nothing

        BuiltinObjectPanel.Visible = False
        BuiltinSecurityPanel.Visible = False
        m_objIsDirty = False
        ' Object mode: only the parameter panel is shown and the title reads "Criteria Settings".
        If (m_enuBuiltinReporttype = ReportConstants.BuiltinReportType.BuiltinReportTypeObject) Then

            Me.Text = "Criteria Settings"

            Me.BuiltinObjectPanel.Visible = True
            Me.txtReportName.Text = m_objReportInfoObject.ReportName
            ' Appending the saved ParameterInfo shows the current settings beside the name; for
            ' example a report named "X" with ParameterInfo "(N = 5)" shows "X (N = 5)".
            If Not String.IsNullOrEmpty(m_objReportInfoObject.ParameterInfo) Then
                Me.txtReportName.Text = Me.txtReportName.Text & " " & m_objReportInfoObject.ParameterInfo

            End If
            ResizeFormtoParameterBuiltinReports()
            ' All three parameter frames are hidden first, so only the one matching the item's
            ' parameter type becomes visible; an unlisted type leaves none of them shown.
            Me.fraCountParam.Visible = False
            Me.fraDateRangeParam.Visible = False
            Me.ContainerSelectionBox.Visible = False

            Select Case m_objReportInfoObject.ReportItemParameterType
                Case ReportConstants.ParamType.ParamTypeDateRangePeriod
                    Me.fraDateRangeParam.Visible = True
                    LoadBuiltinParameters(ReportConstants.ParamType.ParamTypeDateRangePeriod, m_objReportInfoObject.ParameterName)
                Case ReportConstants.ParamType.ParamTypeNumericSingleValued
                    Me.fraCountParam.Visible = True
                    LoadBuiltinParameters(ReportConstants.ParamType.ParamTypeNumericSingleValued, m_objReportInfoObject.ParameterName)

                ' Container selection also needs a DC connection for browsing, so the stored
                ' connection is looked up by ConnectionObjectID to restore domain, DC, user and
                ' password, and GetDefaultNamingContext then fills m_strDNSDomainName; with no ID
                ' or no stored connection these fields stay empty and browsing asks the user to
                ' pick a DC.
                Case ReportConstants.ParamType.ParamTypeStringContainerSelection
                    Me.ContainerSelectionBox.Visible = True
                    LoadBuiltinParameters(ReportConstants.ParamType.ParamTypeStringContainerSelection, m_objReportInfoObject.ParameterName)

                    'DC
                    Me.txtContainerServerName.Text = TargetServerName
                    'get host name, domain name, user name and password from the connection object

                    If Not String.IsNullOrEmpty(ConnectionObjectID) Then
                        strTemp = ConnectionObjectID
                        If (ReportConstants.gobjConnectionMGR.GetConnectionObject(strTemp, objConnectionStore)) Then
                            m_strDomainName = objConnectionStore.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)
                            m_strHostName = objConnectionStore.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
                            m_strUserName = objConnectionStore.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
                            m_strUserPassword = objConnectionStore.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword)
                            ReportFunctions.GetDefaultNamingContext(m_strHostName, m_strUserName, m_strUserPassword, m_strDNSDomainName, objStringCollection)
                            objConnectionStore = Nothing
                        End If
                    End If

            End Select
        Else
            ' Security mode: only the security panel is shown and the title reads "Parameter
            ' Settings".
            Me.Text = "Parameter Settings"
            Me.BuiltinSecurityPanel.Visible = True
            Me.txtReportName.Text = Me.m_objBuiltinSecurityReportItem.ReportName
            ResizeFormtoSecurityBuiltinReports()

            ' Order matters here: the list views get their columns and options before
            ' LoadSelectedFields adds rows, and ChangeDefaultOptions runs last because it finds
            ' the field rows by key in order to tick them.
            LoadContainerSelectionOptions(lvwSelectedFields)
            LoadAccountSelectionOptions()
            LoadContainerSelectionList()
            LoadSelectedFields()

            ChangeDefaultOptions()

        End If
        ' Runs in both modes so the OK button starts enabled or disabled to match the loaded
        ' values.
        DataEntryValidate()
        End Sub

    ''' <summary>
    ''' Prepares the selected-fields list as one header-less column with check boxes, where a ticked
    ''' row means the field goes into the report; a Nothing list view is ignored.
    ''' </summary>
    Private Sub LoadContainerSelectionOptions(ByRef lvwFields As System.Windows.Forms.ListView)
        If lvwFields IsNot Nothing Then

            'Clear the list.
            lvwFields.Items.Clear()
            'Set the view to report.
            lvwFields.View = System.Windows.Forms.View.Details
            'Select the entire row when an item is clicked.
            lvwFields.FullRowSelect = True
            ' Disable label editing.
            lvwFields.LabelEdit = False
            ' Keep hidden items selected and visible.
            lvwFields.HideSelection = False
            ' Allow just one selected item at a time.
            lvwFields.MultiSelect = False

            'Add column headers.
            lvwFields.Columns.Add("")
            lvwFields.Columns(0).Width = lvwFields.Width - 20
            lvwFields.HeaderStyle = ColumnHeaderStyle.None
            lvwFields.CheckBoxes = True
        End If

    End Sub



    ''' <summary>
    ''' Account filter list with one column; each row's text is the operator plus the account name
    ''' as built by cmdAddAccount_Click.
    ''' </summary>
    Private Sub LoadAccountSelectionOptions()
        'Delete the current items.
        lvwAccountList.Items.Clear()
        lvwAccountList.Columns.Clear()

        ' Set to detail view.
        lvwAccountList.View = View.Details
        ' Disable label editing.
        lvwAccountList.LabelEdit = False
        ' Keep hidden items selected and visible.
        lvwAccountList.HideSelection = False
        'Select entire row when clicked.
        lvwAccountList.FullRowSelect = True
        'Allow only one row at atime to be selected.
        lvwAccountList.MultiSelect = False
        'Add columns headers
        lvwAccountList.Columns.Add("", "Account Name", 450)

    End Sub

    ''' <summary>
    ''' Container list: the first column shows the distinguished name, the second the
    ''' include-sub-containers flag as the text "True" or "False", which the list-filling methods
    ''' keep in sub-item 1.
    ''' </summary>
    Private Sub LoadContainerSelectionList()
        'Delete the current items.
        lvwContainerList.Items.Clear()
        lvwContainerList.Columns.Clear()

        ' Set to detail view.
        lvwContainerList.View = View.Details
        ' Disable label editing.
        lvwContainerList.LabelEdit = False
        ' Keep hidden items selected and visible.
        lvwContainerList.HideSelection = False
        'Select entire row when clicked.
        lvwContainerList.FullRowSelect = True
        'Allow only one row at atime to be selected.
        lvwContainerList.MultiSelect = False
        'Add columns headers
        lvwContainerList.Columns.Add("", "Container Path", 340)
        ' Both column lists are cleared first, so calling this again does not add duplicate
        ' columns.
        lvwContainerList.Columns.Add("", "Include sub-containers", 120)
    End Sub

    ''' <summary>
    ''' Ticks each field saved in FieldName; rows are found by the lower-cased field name, the key
    ''' LoadSelectedFields gave them, so this must run after that method, and blank entries are
    ''' skipped.
    ''' </summary>
    Private Sub ChangeDefaultOptions()

        If Not Me.m_objBuiltinSecurityReportItem.FieldName Is Nothing Then
            Dim intArrayList As Integer
            Dim objListItem As System.Windows.Forms.ListViewItem

            For intArrayList = 0 To UBound(Me.m_objBuiltinSecurityReportItem.FieldName)
                If Not String.IsNullOrEmpty(Me.m_objBuiltinSecurityReportItem.FieldName(intArrayList)) Then
                    objListItem = Nothing

                    ' Items.Find matches rows whose Name equals the key, and the first match
                    ' returned is the one ticked.
                    objListItem = lvwSelectedFields.Items.Find(Me.m_objBuiltinSecurityReportItem.FieldName(intArrayList).ToLower, True)(0)
                    objListItem.Checked = True
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills the security panel from the item: field rows from DefaultFieldNames, account rows from
    ''' AccountName, container rows from the cache, then the scan option, host and domain, button
    ''' states, focus and the operator list.
    ''' </summary>
    Private Sub LoadSelectedFields()
        Dim intArrayList As Integer
        Dim objAddedToListItem As System.Windows.Forms.ListViewItem

        If Not Me.m_objBuiltinSecurityReportItem.DefaultFieldNames Is Nothing Then

            For intArrayList = 0 To UBound(Me.m_objBuiltinSecurityReportItem.DefaultFieldNames)

                If Not String.IsNullOrEmpty(Me.m_objBuiltinSecurityReportItem.DefaultFieldNames(intArrayList)) Then
                    objAddedToListItem = Nothing
                    ' Each field row is keyed by its lower-cased name with the original text
                    ' shown, so "Object Name" gets the key "object name", which cmdOK_Click looks
                    ' up for its mandatory check.
                    objAddedToListItem = Me.lvwSelectedFields.Items.Add(CStr(Me.m_objBuiltinSecurityReportItem.DefaultFieldNames(intArrayList).ToLower), CStr(Me.m_objBuiltinSecurityReportItem.DefaultFieldNames(intArrayList)), String.Empty)
                End If
            Next
        End If

        If Not Me.m_objBuiltinSecurityReportItem.AccountName Is Nothing Then
            For intArrayList = 0 To UBound(Me.m_objBuiltinSecurityReportItem.AccountName)
                If Not String.IsNullOrEmpty(Me.m_objBuiltinSecurityReportItem.AccountName(intArrayList)) Then

                    ' Saved accounts are added with their text only; that text already holds the
                    ' operator prefix written by cmdAddAccount_Click.
                    Me.lvwAccountList.Items.Add(Me.m_objBuiltinSecurityReportItem.AccountName(intArrayList))
                End If
            Next
        End If
        ' The domain-wide scan is the default; a saved DomainScanOption of 1 selects container
        ' scanning, and any value other than 0 or 1 leaves the default.
        Me.optScanOption0.Checked = True

        ' With no cache set the collection stays Nothing, and LoadContainerListFromCollection then
        ' just clears the list.
        Dim colContainerInfoList As Collection
        If Not (Me.m_objCMOBject Is Nothing) Then

            colContainerInfoList = Me.m_objCMOBject.GetContainerInfoCollection

        End If

        Me.LoadContainerListFromCollection(colContainerInfoList)
        If Me.m_objBuiltinSecurityReportItem.DomainScanOption = 0 Or Me.m_objBuiltinSecurityReportItem.DomainScanOption = 1 Then
            If Me.m_objBuiltinSecurityReportItem.DomainScanOption = 0 Then
                Me.optScanOption0.Checked = True
            ElseIf Me.m_objBuiltinSecurityReportItem.DomainScanOption = 1 Then
                Me.optScanOption1.Checked = True
            End If
        End If

        ' Host and domain are kept in the fields as well as shown, because the browse and OK
        ' handlers read the fields, not the text boxes.
        m_strHostName = Me.m_objBuiltinSecurityReportItem.HostName
        m_strDomainName = Me.m_objBuiltinSecurityReportItem.DomainName
        Me.txtServerName.Text = m_strHostName
        Me.txtDomainName.Text = m_strDomainName


        If Me.lvwContainerList.Items.Count > 0 Then
            Me.cmdRemoveContainer.Enabled = True
            Me.cmdEditContainerOptions.Enabled = True
        Else
            Me.cmdRemoveContainer.Enabled = False
            Me.cmdEditContainerOptions.Enabled = False
        End If

        ' The container controls follow the scan option; ChangeContainerControlState also works
        ' out Remove and Edit again, overriding the lines above when the domain-wide option is
        ' selected.
        If optScanOption1.Checked Then
            ChangeContainerControlState(True)
        Else
            ChangeContainerControlState(False)
        End If

        ' Focus points to the next step: with a DC already known, browsing for containers;
        ' otherwise connecting to a server first.
        If Not String.IsNullOrEmpty(m_strHostName) Then
            If Me.cmdBRSecurityBrowseForContainer.Enabled Then
                Me.cmdBRSecurityBrowseForContainer.Focus()
            End If
        ElseIf Me.cmdConnecttoServer.Enabled Then
            Me.cmdConnecttoServer.Focus()
        End If

        ' The operator list is filled last, leaving "=" selected.
        cboOperatorSetInitialValue()
    End Sub

    ''' <summary>
    ''' Rebuilds the container rows from a 1-based Collection of ContainerInfo objects; on error it
    ''' logs, and any rows already added stay in the list.
    ''' </summary>
    Private Sub LoadContainerListFromCollection(ByRef colContainerInfoList As Collection)

        Dim intCount As Short
        Dim objContainerInfo As EVRENOManager60.Support.ContainerInfo
        Try
            Dim objIncldeSubContainersItem As System.Windows.Forms.ListViewItem

            Me.lvwContainerList.Items.Clear()
            'Add the container distinguished name to the list view
            If Not colContainerInfoList Is Nothing Then

                For intCount = 1 To colContainerInfoList.Count
                    objContainerInfo = colContainerInfoList.Item(intCount)

                    ' Items.Add(key, text, imageKey) creates a row holding only sub-item 0, so new
                    ' rows take the Insert branch; the Count check keeps the code from adding a
                    ' second flag column to a row that already has one.
                    objIncldeSubContainersItem = lvwContainerList.Items.Add(LCase(objContainerInfo.DistinguishedName), objContainerInfo.DistinguishedName, "")
                    If objContainerInfo.IncludeSubContainers = True Then

                        If objIncldeSubContainersItem.SubItems.Count > 1 Then
                            objIncldeSubContainersItem.SubItems(1).Text = "True"
                        Else
                            objIncldeSubContainersItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "True"))
                        End If
                    Else
                        If objIncldeSubContainersItem.SubItems.Count > 1 Then
                            objIncldeSubContainersItem.SubItems(1).Text = "False"
                        Else
                            objIncldeSubContainersItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "False"))
                        End If
                    End If
                Next

            End If
        Catch ex As System.Exception

            StartupHelpers.WriteToLog(Err.Number, Err.Description, cstrFormName, "LoadContainerListFromCollection", "")

        Finally
            objContainerInfo = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Operator choices for account filters, with "=" selected by default; cmdAddAccount_Click
    ''' compares the combo text with "=" and "&lt;&gt;" literally, so renaming these items changes
    ''' how account names are checked.
    ''' </summary>
    Private Sub cboOperatorSetInitialValue()
        cboOperator.Items.Clear()
        cboOperator.Items.Add("=")
        cboOperator.Items.Add("<>")
        cboOperator.Items.Add("starts with")
        cboOperator.Items.Add("does not start with")
        cboOperator.Items.Add("ends with")
        cboOperator.Items.Add("does not end with")
        cboOperator.Items.Add("contains")
        cboOperator.Items.Add("does not contain")
        cboOperator.SelectedIndex = 0
    End Sub


    ''' <summary>
    ''' For each named parameter, reads the stored value for the item's ReportID from the report
    ''' file found by CurrentPath and puts it into the matching control; a parameter with no stored
    ''' value leaves the control at its default, and any error is logged with number 0 and stops the
    ''' remaining parameters.
    ''' </summary>
    Public Sub LoadBuiltinParameters(ByVal iReportType As ReportConstants.ParamType, ByVal objParameterNames As Object)

        Dim i As Short
        Dim intValueFromDB As Short
        Dim dtmFromDate As System.DateTime
        Dim strValueFromDB As Object
        Dim strReportName As String

        Try
            strValueFromDB = Nothing
            If Not IsNothing(objParameterNames) Then

                If iReportType = ReportConstants.ParamType.ParamTypeDateRangePeriod Then
                    For i = 0 To UBound(objParameterNames)

                        ' Parameter names are matched exactly against the literals below, so a
                        ' name spelt differently is skipped.
                        Select Case objParameterNames(i)

                            Case "From"
                                strReportName = "ARKADBRRpt.ark"
                                Call ReportFunctions.GetBRItemParamValueFromDB(EVRENOManager60.Support.Common.CurrentPath(strReportName), m_objReportInfoObject.ReportID, "From", intValueFromDB, strValueFromDB)
                                If Not IsNothing(strValueFromDB) Then
                                    ' Stored dates are ANSI date strings, turned back into dates
                                    ' by the helper that matches ConvertDateToANSIDateString used
                                    ' on save; the Tag keeps the loaded value.
                                    dtmFromDate = ReportFunctions.ConvertANSIDateStringToDate(strValueFromDB, False)
                                    FromDatePicker.Value = dtmFromDate
                                    Me.FromDatePicker.Tag = dtmFromDate
                                End If

                            Case "To"
                                strReportName = "ARKADBRRpt.ark"
                                Call ReportFunctions.GetBRItemParamValueFromDB(EVRENOManager60.Support.Common.CurrentPath(strReportName), m_objReportInfoObject.ReportID, "To", intValueFromDB, strValueFromDB)
                                If Not IsNothing(strValueFromDB) Then
                                    dtmFromDate = ReportFunctions.ConvertANSIDateStringToDate(strValueFromDB, False)
                                    ToDatePicker.Value = dtmFromDate
                                    ToDatePicker.Tag = dtmFromDate
                                End If
                        End Select
                    Next
                ElseIf iReportType = ReportConstants.ParamType.ParamTypeNumericSingleValued Then

                    ' Only the first parameter name is checked in the numeric case.
                    If (objParameterNames(0) = "N") Then
                        strReportName = "ARKADBRRpt.ark"
                        Call ReportFunctions.GetBRItemParamValueFromDB(EVRENOManager60.Support.Common.CurrentPath(strReportName), m_objReportInfoObject.ReportID, "N", i, strValueFromDB)
                        If Not IsNothing(strValueFromDB) Then
                            ' CDec is needed because NumericUpDown.Value is Decimal; a stored
                            ' value outside the control's Minimum and Maximum makes the setter
                            ' throw, and the Catch below logs it.
                            CountValueUpDown.Value = CDec(strValueFromDB)
                            CountValueUpDown.Tag = strValueFromDB
                        End If
                    End If

                ElseIf iReportType = ReportConstants.ParamType.ParamTypeStringContainerSelection Then
                    For i = 0 To UBound(objParameterNames)
                        Select Case objParameterNames(i)
                            Case "Container Name"
                                strReportName = "ARKADBRRpt.ark"
                                Call ReportFunctions.GetBRItemParamValueFromDB(EVRENOManager60.Support.Common.CurrentPath(strReportName), m_objReportInfoObject.ReportID, "Container Name", intValueFromDB, strValueFromDB)
                                If Not IsNothing(strValueFromDB) Then
                                    Me.txtContainerName.Text = strValueFromDB
                                End If

                            Case "Includesubcontainers"
                                strReportName = "ARKADBRRpt.ark"

                                Call ReportFunctions.GetBRItemParamValueFromDB(EVRENOManager60.Support.Common.CurrentPath(strReportName), m_objReportInfoObject.ReportID, "Includesubcontainers", intValueFromDB, strValueFromDB)
                                If Not IsNothing(strValueFromDB) Then

                                    ' The flag is stored as the text "True" or "False", the same
                                    ' text SaveContainerSelectionParameterValue writes; any other
                                    ' value unticks the box.
                                    If strValueFromDB = "True" Then
                                        Me.IncludeSubContainersCheck.Checked = True
                                    Else

                                        Me.IncludeSubContainersCheck.Checked = False
                                    End If
                                End If
                        End Select
                    Next i
                End If
            End If
        Catch ex As System.Exception
            StartupHelpers.WriteToLog(0, ex.Message, cstrFormName, "LoadBuiltinParameters", "")
        End Try

    End Sub


    ''' <summary>
    ''' Lets the user pick a domain controller for object-mode container selection, then registers
    ''' the connection and stores domain, DC and credentials for later browsing.
    ''' </summary>
    Private Sub cmdConnecttocontainerDC_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdConnecttocontainerDC.Click
        Dim blnRetVal As Boolean
        Dim objConnectionStore As ReportPropertyStore
        Dim objDomainInfo As DomainSelectionInfo
        Dim strDomainName As String = ""
        Dim strServerName As String = ""
        Dim strHostName As String = ""
        Dim strConnectionObjectID As String = ""

        objConnectionStore = Nothing
        Dim objStringCollection As Object = Nothing
        objDomainInfo = New DomainSelectionInfo

        If Not objDomainInfo Is Nothing Then

            objDomainInfo.ActionToPerform = DomainSelectionInfo.DomainSelectionAction.ActionTypeGetNETBIOSNameAndValidateDC
            objDomainInfo.ResetActionType = False
            objDomainInfo.MonikerType = ReportConstants.MonikerType2.MonikerTypeGC

            ' The connection dialog reads DomainSelectionObject and reports back through that same
            ' instance, so the results are read from objDomainInfo after ShowDialog returns.
            My.Forms.frmConnectionManager.DomainSelectionObject = objDomainInfo

            My.Forms.frmConnectionManager.ShowDialog()

            ' Setting the My.Forms default instance to Nothing disposes it, so the next use builds
            ' a fresh dialog instead of reusing a closed one.
            My.Forms.frmConnectionManager = Nothing

            blnRetVal = True
            If Not objDomainInfo.IsDialogCanceled Then
                If objDomainInfo.IsDomainSelectionValid Then
                    ' Nothing is changed when the dialog is cancelled or the selection is invalid.
                    Me.txtContainerServerName.Text = objDomainInfo.DCName
                    If blnRetVal Then

                        ReportConstants.gobjConnectionMGR.RemoveConnection(strConnectionObjectID)
                        ReportFunctions.InitializeConnectionObjectForCustomReport(objDomainInfo)

                        m_strDomainName = objDomainInfo.DomainName
                        m_strHostName = objDomainInfo.DCName
                        m_strUserName = objDomainInfo.UserName
                        m_strUserPassword = objDomainInfo.AuthInfo
                        ' Resolves the naming context into m_strDNSDomainName, which
                        ' cmdBrowseContainer_Click needs before it can open the picker.
                        ReportFunctions.GetDefaultNamingContext(m_strHostName, m_strUserName, m_strUserPassword, m_strDNSDomainName, objStringCollection)

                    End If
                End If
            End If
        End If
        objDomainInfo = Nothing

    End Sub


    ''' <summary>
    ''' Object mode: browses the directory through the connected DC and puts the chosen container's
    ''' distinguished name into the container text box.
    ''' </summary>
    Private Sub cmdBrowseContainer_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdBrowseContainer.Click
        Dim objSelectedObject As Object
        Dim strContainerObjectClass As String
        Dim strContainerDN As String
        Dim objStringCollection As Object = Nothing
        Dim strErrorMessage As String

        Try

            ' The picker fills this COM object, created by its ProgID, with the selected object's
            ' DistinguishedName and ObjectClass.
            objSelectedObject = CreateObject("VSSADOBJSEL.ContainerSelectionInfo")

            ' Both the DC host and the domain must be known; otherwise the user is told to pick a
            ' domain controller first.
            If Not String.IsNullOrEmpty(Trim(m_strHostName)) And Not String.IsNullOrEmpty(Trim(m_strDomainName)) Then
                If (String.IsNullOrEmpty(Trim(m_strDNSDomainName))) Then
                    ' If the naming-context lookup fails, the first message in objStringCollection
                    ' is shown and the connect dialog opens so the user can choose another DC; if
                    ' that succeeds, m_strDNSDomainName is set and the picker still opens within
                    ' the same click.
                    If ReportFunctions.GetDefaultNamingContext(m_strHostName, m_strUserName, m_strUserPassword, m_strDNSDomainName, objStringCollection) = False Then

                        If Not IsNothing(objStringCollection) Then
                            strErrorMessage = "The following error occurred connecting to " & ReportFunctions.Quotes(m_strHostName) & ":" & vbCrLf

                            MsgBox(strErrorMessage & objStringCollection(1), MsgBoxStyle.Exclamation, "EVRENO")
                            objStringCollection = Nothing

                        End If
                        cmdConnecttocontainerDC_Click(cmdConnecttocontainerDC, New System.EventArgs())
                    End If
                End If
                If Not String.IsNullOrEmpty(Trim(m_strDNSDomainName)) Then
                    ' The form's window handle is passed to the picker, and on success the
                    ' selected distinguished name replaces the container text.
                    If ReportFunctions.ShowContainerPicker(m_strDNSDomainName, m_strUserName, m_strUserPassword, Me.Handle.ToInt32, m_strDomainName, "", objSelectedObject) Then
                        strContainerDN = objSelectedObject.DistinguishedName
                        strContainerObjectClass = objSelectedObject.ObjectClass
                        txtContainerName.Text = String.Empty
                        txtContainerName.Text = strContainerDN
                    End If
                End If

            Else

                MsgBox(("Click Select to specify a domain controller to browse for containers in a domain."), MsgBoxStyle.Exclamation, "EVRENO")
            End If

            ' Validation runs again so OK becomes enabled once both the server and the container
            ' text are filled.
            DataEntryValidate()
            objSelectedObject = Nothing

        Catch ex As System.Exception
            StartupHelpers.WriteToLog(Err.Number, ex.Message, cstrFormName, "cmdBrowseContainer_Click", "")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the OK button from the current entries; in object mode only container selection has
    ''' required inputs.
    ''' </summary>
    Private Sub DataEntryValidate()
        Dim blnIsValid As Boolean
        Dim objObjectType As System.Object

        blnIsValid = False

        If (Me.m_enuBuiltinReporttype = ReportConstants.BuiltinReportType.BuiltinReportTypeObject) Then


            objObjectType = m_objReportInfoObject.ReportItemParameterType
            If objObjectType = ReportConstants.ParamType.ParamTypeDateRangePeriod Then
                blnIsValid = True
            ElseIf objObjectType = ReportConstants.ParamType.ParamTypeNumericSingleValued Then
                blnIsValid = True
            ElseIf objObjectType = ReportConstants.ParamType.ParamTypeStringContainerSelection Then
                ' Trim makes text of only spaces count as empty, so OK stays disabled until both
                ' the DC name and the container name hold real text.
                If ((Len(Trim(txtContainerServerName.Text)) <> 0) And (Len(Trim(txtContainerName.Text)) <> 0)) Then
                    blnIsValid = True
                Else
                    blnIsValid = False

                End If
            End If
        Else


            ' Security mode has no required inputs here; its mandatory-field checks are in
            ' cmdOK_Click.
            blnIsValid = True
        End If
        cmdOK.Enabled = blnIsValid

    End Sub

    ''' <summary>
    ''' Saves the dialog's choices into the item object for the current mode and closes the form; in
    ''' security mode a missing mandatory field keeps the dialog open.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim objContainerInfoList As Collection
        Dim objItem As System.Windows.Forms.ListViewItem
        Dim strField As String
        Dim strValue As String

        If (m_enuBuiltinReporttype = ReportConstants.BuiltinReportType.BuiltinReportTypeObject) Then
            ' Items that are not parameterized close without anything being saved.
            If m_objReportInfoObject.IsParameterized Then
                If m_objReportInfoObject.ReportItemParameterType = ReportConstants.ParamType.ParamTypeDateRangePeriod Then

                    ' The dates are turned into text by VB string concatenation, so the summary
                    ' follows the current culture's date format.
                    m_objReportInfoObject.ParameterInfo = "(From" & Space(1) & Me.FromDatePicker.Value.Date & Space(1) & "To" & Space(1) & Me.ToDatePicker.Value.Date & Space(1) & ")"
                ElseIf m_objReportInfoObject.ReportItemParameterType = ReportConstants.ParamType.ParamTypeNumericSingleValued Then

                    ' For example, a count of 5 gives "(N = 5)", which Load appends to the report
                    ' name the next time the dialog opens.
                    m_objReportInfoObject.ParameterInfo = "(N" & " = " & Me.CountValueUpDown.Value & ")"
                ElseIf m_objReportInfoObject.ReportItemParameterType = ReportConstants.ParamType.ParamTypeStringContainerSelection Then
                    m_objReportInfoObject.ParameterInfo = "(" & "Container Name" & " = " & ReportFunctions.Quotes(txtContainerName.Text) & ")"
                End If
                ' The values are written through SaveBuiltinReportParameterInfo, keyed by the
                ' object class name and the item's ReportID.
                SaveBuiltinReportParameterInfo(m_strObjectClassName, m_objReportInfoObject)
            End If
        Else

            objItem = Nothing
            ' Mid removes the brackets: "[Object Name]" is 13 characters, so taking 11 characters
            ' from position 2 gives "Object Name"; the next line gives "Object Type" the same way.
            strField = Mid("[Object Name]", 2, Len("[Object Name]") - 2)
            strValue = Mid("[Object Type]", 2, Len("[Object Type]") - 2)

            ' The lookup is lower-cased because field rows are keyed that way; if the row is
            ' absent the check is skipped, and if it exists but is unticked the dialog stays open.
            objItem = lvwSelectedFields.Items.Item(strField.ToLower)
            If Not IsNothing(objItem) Then
                If Not objItem.Checked Then
                    MsgBox(ReportFunctions.Quotes(strField) + " is a mandatory field. Please select " + ReportFunctions.Quotes(strField) + " field from available fields.", MsgBoxStyle.Exclamation, "EVRENO")
                    Exit Sub
                End If
            End If
            objItem = lvwSelectedFields.Items.Item(strValue.ToLower)
            If Not IsNothing(objItem) Then
                If Not objItem.Checked Then

                    MsgBox(ReportFunctions.Quotes(strValue) + " is a mandatory field. Please select " + ReportFunctions.Quotes(strValue) + " field from available fields.", MsgBoxStyle.Exclamation, "EVRENO")
                    Exit Sub
                End If
            End If

            ' Passing a property ByRef makes VB copy the result back into the item's AccountName
            ' property after the call; the same happens for FieldName below.
            Me.GetBRSecurrityReportAccountList(Me.lvwAccountList, Me.m_objBuiltinSecurityReportItem.AccountName)

            Me.GetBRSecurityReportFieldDetails(Me.lvwSelectedFields, Me.m_objBuiltinSecurityReportItem.FieldName)

            ' Container scanning with no containers listed is turned back into a domain-wide scan
            ' before the option is saved.
            If optScanOption1.Checked And lvwContainerList.Items.Count = 0 Then
                optScanOption0.Checked = True
            End If

            If optScanOption1.Checked Then
                Me.m_objBuiltinSecurityReportItem.DomainScanOption = 1
                If Not (Me.m_objCMOBject Is Nothing) Then
                    ' Containers are saved from the cache's collection; the list view only mirrors
                    ' it.
                    objContainerInfoList = Me.m_objCMOBject.GetContainerInfoCollection()
                End If
                Me.SaveBRSecurityReportContainerList(objContainerInfoList)

            Else
                Me.m_objBuiltinSecurityReportItem.DomainScanOption = 0

            End If

            Me.m_objBuiltinSecurityReportItem.DomainName = m_strDomainName
            Me.m_objBuiltinSecurityReportItem.HostName = m_strHostName

            Me.BuiltinSecurityReportItemObject = Me.m_objBuiltinSecurityReportItem

        End If
        ' Reached in both modes after saving; IsDirty stays False on this path.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Turns the 1-based container collection into three parallel 0-based arrays on the security
    ''' item: distinguished names, search levels and 1/0 sub-container flags. For example, two
    ''' containers where only the first includes sub-containers give levels SubTree then Base and
    ''' flags 1 then 0.
    ''' </summary>
    Public Function SaveBRSecurityReportContainerList(ByRef colContainerInfoList As Collection) As Boolean
        Dim intCount As Integer
        Dim arrDN As Object = Nothing
        Dim objContainerInfo As EVRENOManager60.Support.ContainerInfo
        Dim arrContainerLevel As Object = Nothing
        Dim arrIncludeSubContainer As Object = Nothing
        Try
            If Not colContainerInfoList Is Nothing Then
                ' With an empty collection the arrays stay Nothing, the loop does not run, the
                ' item's three arrays are set to Nothing, and the result is True; a Nothing
                ' collection changes nothing and returns False.
                If colContainerInfoList.Count > 0 Then
                    ReDim arrDN(colContainerInfoList.Count - 1)
                    ReDim arrContainerLevel(colContainerInfoList.Count - 1)
                    ReDim arrIncludeSubContainer(colContainerInfoList.Count - 1)
                End If

                For intCount = 1 To colContainerInfoList.Count
                    objContainerInfo = colContainerInfoList.Item(intCount)
                    arrDN(intCount - 1) = objContainerInfo.DistinguishedName
                    If (objContainerInfo.IncludeSubContainers = True) Then
                        arrContainerLevel(intCount - 1) = ReportConstants.ContainerLevel.ContainerLevelSubTree
                        arrIncludeSubContainer(intCount - 1) = 1
                    Else
                        arrContainerLevel(intCount - 1) = ReportConstants.ContainerLevel.ContainerLevelBase
                        arrIncludeSubContainer(intCount - 1) = 0
                    End If

                Next
                Me.m_objBuiltinSecurityReportItem.ContainerDN = arrDN
                Me.m_objBuiltinSecurityReportItem.ContainerLevel = arrContainerLevel
                Me.m_objBuiltinSecurityReportItem.IncludeSubContainers = arrIncludeSubContainer
                SaveBRSecurityReportContainerList = True
            End If
        Catch ex As System.Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, cstrFormName, "SaveBRSecurityReportContainerList ", "")
            SaveBRSecurityReportContainerList = False
        End Try

    End Function


    ''' <summary>
    ''' Pressing Enter in the account text box adds the typed account, as if Add had been clicked.
    ''' </summary>
    Private Sub txtAccountName_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtAccountName.KeyPress
        Dim KeyAscii As Integer = AscW(eventArgs.KeyChar)
        If KeyAscii = System.Windows.Forms.Keys.Return Then
            cmdAddAccount_Click(cmdAddAccount, New System.EventArgs())
        End If
        ' The key character is written back unchanged, and the key is marked handled only when its
        ' code is 0.
        eventArgs.KeyChar = ChrW(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected account filter and moves the selection to a neighbouring row so
    ''' repeated clicks keep removing.
    ''' </summary>
    Private Sub cmdRemoveAccount_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemoveAccount.Click
        Dim intCount As Short
        'check if any items present in converted list
        If lvwAccountList.Items.Count > 0 Then
            'check if any items are selected in converted list.             
            If lvwAccountList.SelectedItems.Count > 0 Then
                intCount = lvwAccountList.SelectedItems.Item(0).Index
                'to remove the selected item 
                lvwAccountList.Items.RemoveAt(intCount)
            End If

            If lvwAccountList.Items.Count > 0 Then
                ' For example, with three rows and the last one (index 2) removed, two rows
                ' remain, 2 is past the last index 1, so index 1 is selected; with nothing
                ' selected, intCount stays 0 and the first row is selected.
                If intCount <= lvwAccountList.Items.Count - 1 Then
                    'if the selected item index is less than list count - 1 then select the next item in the list
                    lvwAccountList.Items.Item(intCount).Selected = True
                    lvwAccountList.SelectedItems.Item(0).EnsureVisible()
                ElseIf intCount > 0 Then
                    'otherwise select the previous item in the list
                    lvwAccountList.Items.Item(intCount - 1).Selected = True
                    lvwAccountList.SelectedItems.Item(0).EnsureVisible()
                End If
            End If
        End If
        'if list has items then enable remove button
        If lvwAccountList.Items.Count > 0 Then
            cmdRemoveAccount.Enabled = True
        Else
            'if list has no items then disable remove button
            cmdRemoveAccount.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Adds the typed account name as a filter row prefixed with the chosen operator, after
    ''' checking it and rejecting duplicates, then resets selection and focus.
    ''' </summary>
    Private Sub cmdAddAccount_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddAccount.Click

        Dim blnValidAccountName As Boolean
        Dim strAccountname As String
        Dim strAccountDetails As String

        strAccountname = Trim(txtAccountName.Text)
        If Not String.IsNullOrEmpty(strAccountname) Then

            ' Only the exact-match operators need a well-formed name from IsValidAccountName; the
            ' pattern operators accept any non-blank text, and blank text leaves
            ' blnValidAccountName False.
            If cboOperator.Text = "=" Or cboOperator.Text = "<>" Then
                blnValidAccountName = ReportFunctions.IsValidAccountName(strAccountname)
            Else
                blnValidAccountName = True
            End If
        End If
        If blnValidAccountName Then
            ' Duplicates are found by the lower-cased name as key, so the same name entered again
            ' with another operator or another case counts as already present.
            If Me.ListItemPresent(Me.lvwAccountList, strAccountname) = False Then
                strAccountDetails = cboOperator.Text + Space(1) + ReportFunctions.Quotes(strAccountname)
                ' The row is keyed by the lower-cased name, and its text is the operator, a space
                ' and the name passed through ReportFunctions.Quotes; that text is what
                ' GetBRSecurrityReportAccountList saves.
                lvwAccountList.Items.Add(LCase(strAccountname), strAccountDetails, "")

                Me.txtAccountName.Text = String.Empty
            Else
                strAccountDetails = cboOperator.Text + Space(1) + strAccountname
                MsgBox(ReportFunctions.Quotes(strAccountDetails) & " already exists in the list.", MsgBoxStyle.Exclamation, "EVRENO")

            End If
        Else


            ' The message matches the rule used above: exact-match operators ask for a valid name,
            ' the others only for a non-blank one.
            If cboOperator.Text = "=" Or cboOperator.Text = "<>" Then
                MsgBox("Specify a valid account name in Domain\Account format.", MsgBoxStyle.Exclamation, "EVRENO")

            Else
                MsgBox("Specify an account name.", MsgBoxStyle.Exclamation, "EVRENO")

            End If
        End If

        ' After every attempt, whether it added a row or not, the first row is selected and Remove
        ' is enabled when any rows exist.
        If lvwAccountList.Items.Count > 0 Then
            'if list has items then enable remove button and select the first item
            cmdRemoveAccount.Enabled = True
            lvwAccountList.Items.Item(0).Selected = True

        Else
            'if list has no items then disable remove button
            cmdRemoveAccount.Enabled = False

        End If

        If Me.txtAccountName.Enabled Then
            txtAccountName.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Copies each account row's text, including its operator prefix, into a new 0-based array and
    ''' assigns it to the ByRef target; an empty list leaves the target unchanged, and an error is
    ''' logged and returns False.
    ''' </summary>
    Private Function GetBRSecurrityReportAccountList(ByRef lvwAccountNameList As System.Windows.Forms.ListView, ByRef objAccountNameCollection As Object) As Boolean

        Dim intCountPresent As Integer
        Dim objAccountNames As Object = Nothing

        Try
            If lvwAccountNameList.Items.Count > 0 Then
                ReDim objAccountNames(lvwAccountNameList.Items.Count - 1)
            End If
            For intCountPresent = 0 To lvwAccountNameList.Items.Count - 1
                objAccountNames(intCountPresent) = lvwAccountNameList.Items(intCountPresent).Text
            Next

            If lvwAccountNameList.Items.Count > 0 Then
                objAccountNameCollection = objAccountNames
            End If
            GetBRSecurrityReportAccountList = True
        Catch ex As System.Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, cstrFormName, "GetBRSecurrityReportAccountList", "")
            GetBRSecurrityReportAccountList = False
        End Try
    End Function

    ''' <summary>
    ''' Collects the text of each ticked field in the list's current order, so the order set with
    ''' the move buttons is the order saved; the array is sized from CheckedItems.Count before
    ''' filling.
    ''' </summary>
    Private Function GetBRSecurityReportFieldDetails(ByRef lvwFields As System.Windows.Forms.ListView, ByRef objFieldNames As Object) As Boolean
        Dim intSelectedItemCount As Short
        Dim intsCountOfSelectedItems As Integer
        Dim strSelectedItems() As String = Nothing
        Dim varSearchdata As String = String.Empty

        intsCountOfSelectedItems = 0
        Try
            If lvwFields.Items.Count > 0 Then
                ReDim strSelectedItems(lvwFields.CheckedItems.Count - 1)
            End If
            'Collect the checked fields
            For intSelectedItemCount = 0 To lvwFields.Items.Count - 1
                If lvwFields.Items.Item(intSelectedItemCount).Checked Then

                    strSelectedItems(intsCountOfSelectedItems) = lvwFields.Items.Item(intSelectedItemCount).Text
                    intsCountOfSelectedItems = intsCountOfSelectedItems + 1
                End If
            Next
            ' The target is replaced only when the list has rows at all, even if none of them are
            ' ticked.
            If lvwFields.Items.Count > 0 Then
                objFieldNames = strSelectedItems
            End If
            GetBRSecurityReportFieldDetails = True
        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, cstrFormName, "GetBRSecurityReportFieldDetails", "")
            GetBRSecurityReportFieldDetails = False
        End Try
    End Function

    ''' <summary>
    ''' Sends the save to the helper for the item's parameter type, passing the report file from
    ''' CurrentPath, the item's ReportID as report name, and the item's ParameterName and
    ''' ParameterType arrays.
    ''' </summary>
    Private Function SaveBuiltinReportParameterInfo(ByVal strObjectClassName As String, ByVal objBReportItemObject As Object) As Boolean

        Dim blnRetVal As Boolean
        Dim objParameterValue As Object = Nothing
        Dim objParameter As Object
        Dim objParameterType As Object
        Dim objCurrentParameterValue As Object = Nothing
        objParameter = Nothing
        objParameterType = Nothing
        Dim strReportName As String

        Try
            ' The wait cursor covers the save and is set back to default once the chosen helper
            ' returns.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            objParameter = objBReportItemObject.ParameterName
            objParameterType = objBReportItemObject.ParameterType
            strReportName = objBReportItemObject.ReportID

            Select Case objBReportItemObject.ReportItemParameterType
                Case ReportConstants.ParamType.ParamTypeDateRangePeriod
                    Call SaveDateRangeParameterValue(EVRENOManager60.Support.Common.CurrentPath("ARKADBRRpt.ark"), strReportName, strObjectClassName, objParameter, objParameterType)
                Case ReportConstants.ParamType.ParamTypeNumericSingleValued
                    Call SaveNumericParameterValue(EVRENOManager60.Support.Common.CurrentPath("ARKADBRRpt.ark"), strReportName, strObjectClassName, objParameter, objParameterType)
                Case ReportConstants.ParamType.ParamTypeStringContainerSelection
                    Call SaveContainerSelectionParameterValue(EVRENOManager60.Support.Common.CurrentPath("ARKADBRRpt.ark"), strReportName, strObjectClassName, objParameter, objParameterType)
            End Select

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Catch ex As System.Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, cstrFormName, "SaveBuiltinReportParameterInfo", "")
            blnRetVal = False
        Finally
            If Not IsNothing(objParameter) Then objParameter = Nothing
            If Not IsNothing(objParameterType) Then objParameterType = Nothing
        End Try

    End Function

    ''' <summary>
    ''' For each parameter name, computes the value from the matching date picker and stores it with
    ''' the entry at the same index in the ParameterType array; "From" is saved from the picker's
    ''' date part and "To" from its full value.
    ''' </summary>
    Private Sub SaveDateRangeParameterValue(ByRef strReportFile As String, ByRef strReportName As String, ByRef strObjectClassName As String, ByRef objParameterName As Object, ByRef objParameterValue As Object)
        Dim i As Short
        Dim strValue As Object = Nothing

        If Not IsNothing(objParameterName) And Not IsNothing(objParameterValue) Then

            For i = 0 To UBound(objParameterName)
                If objParameterName(i) = "From" Then
                    strValue = ReportFunctions.ConvertDateToANSIDateString(Me.FromDatePicker.Value.Date, False)
                ElseIf objParameterName(i) = "To" Then
                    strValue = ReportFunctions.ConvertDateToANSIDateString(Me.ToDatePicker.Value, False)
                End If

                ReportFunctions.StoreBRItemParamValueInDB(strReportFile, strReportName, strObjectClassName, objParameterName(i), objParameterValue(i), strValue)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Stores the count for the "N" parameter; Convert.ToInt32 turns the Decimal into an Int32,
    ''' rounding a fractional value to the nearest whole number, with halves going to the even one.
    ''' </summary>
    Private Sub SaveNumericParameterValue(ByRef strReportFile As String, ByRef strReportName As String, ByRef strObjectClassName As String, ByRef objParameterName As Object, ByRef objParameterValue As Object)
        Dim i As Short
        Dim strValue As Object = Nothing

        If Not IsNothing(objParameterName) And Not IsNothing(objParameterValue) Then

            For i = 0 To UBound(objParameterName)
                If objParameterName(i) = "N" Then
                    strValue = System.Convert.ToInt32(CountValueUpDown.Value)
                End If
                ReportFunctions.StoreBRItemParamValueInDB(strReportFile, strReportName, strObjectClassName, objParameterName(i), objParameterValue(i), strValue)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Stores the container distinguished name and the sub-container flag as the text "True" or
    ''' "False", the format LoadBuiltinParameters reads back.
    ''' </summary>
    Private Sub SaveContainerSelectionParameterValue(ByRef strReportFile As String, ByRef strReportName As String, ByRef strObjectClassName As String, ByRef objParameterName As Object, ByRef objParameterValue As Object)
        Dim i As Short
        Dim strValue As Object = Nothing

        If Not IsNothing(objParameterName) And Not IsNothing(objParameterValue) Then

            For i = 0 To UBound(objParameterName)
                If objParameterName(i) = "Container Name" Then
                    strValue = txtContainerName.Text
                ElseIf objParameterName(i) = "Includesubcontainers" Then
                    If (IncludeSubContainersCheck.Checked) Then
                        strValue = "True"
                    Else
                        strValue = "False"
                    End If
                End If
                ReportFunctions.StoreBRItemParamValueInDB(strReportFile, strReportName, strObjectClassName, objParameterName(i), objParameterValue(i), strValue)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Sizes the form to the object panel with fixed margins: for a panel at top 8 with height 300
    ''' and a 23-pixel OK button, the height becomes 8 + 300 + 23 + 33 = 364.
    ''' </summary>
    Private Sub ResizeFormtoParameterBuiltinReports()

        Me.Width = Me.BuiltinObjectPanel.Width + 10
        Me.Height = Me.BuiltinObjectPanel.Top + Me.BuiltinObjectPanel.Height + Me.cmdOK.Height + 33
    End Sub

    ''' <summary>
    ''' Same sizing rule as ResizeFormtoParameterBuiltinReports, applied to the security panel.
    ''' </summary>
    Private Sub ResizeFormtoSecurityBuiltinReports()

        Me.Width = Me.BuiltinSecurityPanel.Width + 10
        Me.Height = Me.BuiltinSecurityPanel.Top + Me.BuiltinSecurityPanel.Height + Me.cmdOK.Height + 33
    End Sub

    ''' <summary>
    ''' Security-mode connect: lets the user pick a domain controller, registers the connection,
    ''' stores domain, DC and credentials, shows them, and resolves the naming context for browsing;
    ''' it is also called when that lookup fails during browsing.
    ''' </summary>
    Private Sub cmdConnecttoServer_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdConnecttoServer.Click
        Dim blnRetVal As Boolean
        Dim objConnectionStore As ReportPropertyStore
        Dim objDomainInfo As DomainSelectionInfo
        Dim strConnectionObjectID As String = ""
        Dim objStringCollection As Object = Nothing
        objConnectionStore = Nothing

        Try
            objDomainInfo = New DomainSelectionInfo

            If Not objDomainInfo Is Nothing Then

                objDomainInfo.ActionToPerform = DomainSelectionInfo.DomainSelectionAction.ActionTypeGetNETBIOSNameAndValidateDC
                objDomainInfo.ResetActionType = False
                objDomainInfo.MonikerType = ReportConstants.MonikerType2.MonikerTypeGC

                My.Forms.frmConnectionManager.DomainSelectionObject = objDomainInfo

                My.Forms.frmConnectionManager.ShowDialog()

                My.Forms.frmConnectionManager = Nothing

                ' Only a valid, non-cancelled selection changes the stored connection details.
                blnRetVal = False
                If Not objDomainInfo.IsDialogCanceled Then
                    If objDomainInfo.IsDomainSelectionValid Then
                        Me.txtServerName.Text = objDomainInfo.DCName
                        ReportConstants.gobjConnectionMGR.RemoveConnection(strConnectionObjectID)
                        ReportFunctions.InitializeConnectionObjectForCustomReport(objDomainInfo)

                        m_strDomainName = objDomainInfo.DomainName
                        m_strHostName = objDomainInfo.DCName
                        m_strUserName = objDomainInfo.UserName
                        m_strUserPassword = objDomainInfo.AuthInfo

                        Me.txtServerName.Text = m_strHostName
                        Me.txtDomainName.Text = m_strDomainName
                        ReportFunctions.GetDefaultNamingContext(m_strHostName, m_strUserName, m_strUserPassword, m_strDNSDomainName, objStringCollection)
                    End If
                End If
            End If

        Catch ex As System.ExecutionEngineException
        Finally
            My.Forms.DomainSelectionForm = Nothing
            objDomainInfo = Nothing
            If Not IsNothing(objStringCollection) Then
                objStringCollection = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Security mode: adds a container picked from the directory to the cache and the list, after
    ''' checking that the report's object classes allow container scanning and that a DC connection
    ''' exists.
    ''' </summary>
    Private Sub cmdBRSecurityBrowseForContainer_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdBRSecurityBrowseForContainer.Click
        Dim intValidationResult As Short
        On Error GoTo ErrTrap
        Dim objContainerInfo As EVRENOManager60.Support.ContainerInfo
        Dim objSelectedObject As Object
        Dim strSelectedObjectClass As String
        Dim strSelectedContainer As String
        Dim objStringCollection As Object = Nothing
        Dim strErrorMessage As String

        Const msgTitleContainerSelection = "EVRENO"

        objSelectedObject = CreateObject("VSSADOBJSEL.ContainerSelectionInfo")

        ' This check runs before any connection work, so an unsuitable report never opens the
        ' picker and is switched back to domain-wide scanning.
        If Not IsValidContainerForScanningContainer(intValidationResult) Then

            MsgBox(cstrContainerSelectionNotApplicable & vbCrLf & vbCrLf & _
               "Select any other object.", MsgBoxStyle.Exclamation, msgTitleContainerSelection)

            Me.optScanOption0.Checked = True
            Exit Sub
        End If

        If Not String.IsNullOrEmpty(Trim(m_strHostName)) And Not String.IsNullOrEmpty(Trim(m_strDomainName)) Then
            If (String.IsNullOrEmpty(Trim(m_strDNSDomainName))) Then
                ' If the naming-context lookup fails, the first error message is shown and the
                ' connect dialog opens; the picker still runs in the same click if that dialog
                ' resolves the name.
                If ReportFunctions.GetDefaultNamingContext(m_strHostName, m_strUserName, m_strUserPassword, m_strDNSDomainName, objStringCollection) = False Then

                    If Not IsNothing(objStringCollection) Then
                        strErrorMessage = "The following error occurred connecting to " & ReportFunctions.Quotes(m_strHostName) & ":" & vbCrLf

                        MsgBox(strErrorMessage & objStringCollection(1), MsgBoxStyle.Exclamation, "EVRENO")
                        objStringCollection = Nothing

                    End If

                    cmdConnecttoServer_Click(cmdConnecttoServer, New System.EventArgs())
                End If
            End If

            If Not String.IsNullOrEmpty(Trim(m_strDNSDomainName)) Then

                If ReportFunctions.ShowContainerPicker(m_strDNSDomainName, m_strUserName, m_strUserPassword, Me.Handle.ToInt32, m_strDomainName, "", objSelectedObject) Then
                    strSelectedContainer = objSelectedObject.DistinguishedName
                    strSelectedObjectClass = objSelectedObject.ObjectClass
                    ' Duplicates are found by the lower-cased distinguished name, the key the
                    ' container rows carry.
                    If Not ListItemPresent(Me.lvwContainerList, strSelectedContainer) Then
                        objContainerInfo = New EVRENOManager60.Support.ContainerInfo()
                        objContainerInfo.DistinguishedName = strSelectedContainer
                        objContainerInfo.DomainName = m_strDomainName
                        ' New containers include sub-containers by default; the user can change
                        ' that with the Edit button.
                        objContainerInfo.IncludeSubContainers = True

                        ' The cache takes the container first, and the row is added only when the
                        ' cache accepts it, so the list never shows a container the cache lacks.
                        If m_objCMOBject.AddContainerInfo(objContainerInfo) Then
                            AddContainerInfoToList(objContainerInfo)
                        End If
                    Else
                        MsgBox(("The selected container is already present in the list."), MsgBoxStyle.Exclamation, msgTitleContainerSelection)
                    End If
                End If
            End If
        Else
            MsgBox(("Click Select to specify a domain controller to browse for containers in a domain."), MsgBoxStyle.Exclamation, msgTitleContainerSelection)
        End If


        ' The buttons are updated and the first row selected after every path except the
        ' unsuitable-report exit above.
        If Me.lvwContainerList.Items.Count > 0 Then
            Me.cmdRemoveContainer.Enabled = True
            Me.cmdEditContainerOptions.Enabled = True
            Me.lvwContainerList.Items.Item(0).Selected = True
        Else
            Me.cmdRemoveContainer.Enabled = False
            Me.cmdEditContainerOptions.Enabled = False
        End If
        Exit Sub
' Errors anywhere in the handler are logged and end the click without updating the buttons.
ErrTrap:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, cstrFormName, "cmdBrowseContainer_Click", "")

    End Sub


    ''' <summary>
    ''' Tells whether the list holds a row keyed by the lower-cased name; Items.Item with an unknown
    ''' key returns Nothing, a blank name returns False, and On Error Resume Next makes any error
    ''' also yield False.
    ''' </summary>
    Public Function ListItemPresent(ByRef objListView As System.Windows.Forms.ListView, ByVal strItemName As String) As Boolean
        On Error Resume Next
        Dim objListItem As System.Windows.Forms.ListViewItem

        If Not String.IsNullOrEmpty(strItemName) Then
            Err.Clear()
            objListItem = objListView.Items.Item(LCase(strItemName))
            If Not IsNothing(objListItem) Then
                ListItemPresent = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Appends one container row with its sub-container flag as "True" or "False" text, keyed by
    ''' the lower-cased distinguished name.
    ''' </summary>
    Private Sub AddContainerInfoToList(ByRef objContainerInfo As EVRENOManager60.Support.ContainerInfo)
        On Error GoTo ErrTrap
        Dim objUserDNListItem As System.Windows.Forms.ListViewItem
        Dim intTmpHandle As IntPtr

        intTmpHandle = lvwContainerList.Handle
        ' Window painting is held until CleanUp, where passing 0 releases it; the error path also
        ' resumes at CleanUp, so the lock is released either way.
        ReportConstants.LockWindowUpdate(intTmpHandle.ToInt32)
        objUserDNListItem = lvwContainerList.Items.Add(LCase(objContainerInfo.DistinguishedName), objContainerInfo.DistinguishedName, "")

        If objContainerInfo.IncludeSubContainers = True Then

            objUserDNListItem.SubItems.Add("True")
        Else
            objUserDNListItem.SubItems.Add("False")
        End If

CleanUp:
        ReportConstants.LockWindowUpdate(0)
        Exit Sub
ErrTrap:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, cstrFormName, "AddContainerInfo", "")
        Resume CleanUp
    End Sub


    ''' <summary>
    ''' Returns True when at least one of the report's object class names is one of the five listed
    ''' lower-case names. The ByRef result adds 1 if any listed name appears and 2 if any other name
    ''' appears: {"user", "domain"} gives 3 and True, while {"domain"} gives 2 and False. The names
    ''' must already be lower case to match.
    ''' </summary>
    Private Function IsValidContainerForScanningContainer(ByRef intValidationResult As Short) As Boolean
        Dim blnAllNonDomainSelected As Boolean
        Dim intCountOrganizationalUnits As Short
        Dim intTmpIndex As Short
        Dim intCountOtherContainers As Short

        blnAllNonDomainSelected = False
        intCountOrganizationalUnits = 0
        intCountOtherContainers = 0
        For intTmpIndex = 0 To UBound(m_objBuiltinSecurityReportItem.ADObjectName)


            Select Case m_objBuiltinSecurityReportItem.ADObjectName(intTmpIndex)

                Case LCase("OrganizationalUnit"), LCase("ComputerAccount"), LCase("User"), LCase("Group"), LCase("Contact")
                    intCountOrganizationalUnits = 1
                    blnAllNonDomainSelected = True
                Case Else
                    intCountOtherContainers = 2
            End Select
        Next intTmpIndex
        intValidationResult = intCountOrganizationalUnits + intCountOtherContainers
        IsValidContainerForScanningContainer = blnAllNonDomainSelected
    End Function

    ''' <summary>
    ''' Removes the selected container from the cache by its row key and from the list, then selects
    ''' the next row, or the previous one when the last row was removed.
    ''' </summary>
    Private Sub cmdRemoveContainer_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdRemoveContainer.Click

        Dim intSelectedIndex As Short

        'check if list has any items
        If Me.lvwContainerList.Items.Count > 0 Then
            'Check if any item selected in the list
            If Me.lvwContainerList.SelectedItems.Count > 0 Then

                If m_objCMOBject IsNot Nothing Then
                    m_objCMOBject.RemoveContainerInfo(Me.lvwContainerList.SelectedItems(0).Name)
                End If
                intSelectedIndex = Me.lvwContainerList.SelectedItems(0).Index
                'to remove the selected item 
                Me.lvwContainerList.Items.RemoveAt(intSelectedIndex)

                ' For example, removing index 1 of three rows leaves two, so index 1, the former
                ' third row, is selected.
                If intSelectedIndex <= Me.lvwContainerList.Items.Count - 1 Then
                    'if the selected item index is less than list count - 1 then select the next item in the list
                    Me.lvwContainerList.Items.Item(intSelectedIndex).Selected = True
                    Me.lvwContainerList.SelectedItems.Item(0).EnsureVisible()
                ElseIf intSelectedIndex > 0 Then
                    'otherwise select the previous item in the list
                    Me.lvwContainerList.Items.Item(intSelectedIndex - 1).Selected = True
                    Me.lvwContainerList.SelectedItems.Item(0).EnsureVisible()
                End If
            End If
        End If

        ' Remove and Edit stay enabled only while rows remain.
        If Me.lvwContainerList.Items.Count > 0 Then
            Me.cmdRemoveContainer.Enabled = True
            Me.cmdEditContainerOptions.Enabled = True
        Else
            'if list has no items then disable remove and edit buttons
            Me.cmdRemoveContainer.Enabled = False
            Me.cmdEditContainerOptions.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Opens the container options dialog for the selected row's cache object and then refreshes
    ''' that row from the object; nothing happens without a selection, a cache or a cache entry for
    ''' the key.
    ''' </summary>
    Private Sub cmdEditContainerOptions_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditContainerOptions.Click

        Dim objContainerInfo As EVRENOManager60.Support.ContainerInfo = Nothing

        Try
            Dim strContainerDN As String

            If lvwContainerList.Items.Count > 0 Then

                If lvwContainerList.SelectedItems.Count > 0 Then

                    strContainerDN = lvwContainerList.SelectedItems.Item(0).Name
                    If Not m_objCMOBject Is Nothing Then
                        If m_objCMOBject.GetContainerInfoObject(strContainerDN, objContainerInfo) Then
                            My.Forms.ContainerOptionsForm.ContainerInfoObject = objContainerInfo
                            My.Forms.ContainerOptionsForm.ShowDialog()
                            ' Setting the default instance to Nothing disposes the dialog, so the
                            ' next edit builds a fresh one.
                            My.Forms.ContainerOptionsForm = Nothing
                            UpdateContainerSettings(objContainerInfo)
                        End If
                    End If
                End If
            End If


        Catch ex As System.Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, cstrFormName, "cmdEditContainerOptions_Click", "")
        Finally
            objContainerInfo = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Finds the row by the lower-cased distinguished name and writes the object's sub-container
    ''' flag into column 1 as "True" or "False", adding that column if the row lacks it; painting is
    ''' locked meanwhile and released in Finally.
    ''' </summary>
    Private Sub UpdateContainerSettings(ByRef objContainerInfo As EVRENOManager60.Support.ContainerInfo)

        Try
            Dim objNewnessItem As System.Windows.Forms.ListViewItem

            ReportConstants.LockWindowUpdate(Me.lvwContainerList.Handle.ToInt32)
            objNewnessItem = Me.lvwContainerList.Items.Item(LCase(objContainerInfo.DistinguishedName))
            If Not objNewnessItem Is Nothing Then

                If objContainerInfo.IncludeSubContainers = True Then

                    If objNewnessItem.SubItems.Count > 1 Then
                        objNewnessItem.SubItems(1).Text = "True"
                    Else
                        objNewnessItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "True"))
                    End If
                Else
                    If objNewnessItem.SubItems.Count > 1 Then
                        objNewnessItem.SubItems(1).Text = "False"
                    Else
                        objNewnessItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "False"))
                    End If
                End If

            End If

        Catch ex As System.Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, cstrFormName, "UpdateContainerSettings", "")
        Finally
            ReportConstants.LockWindowUpdate(0)
        End Try

    End Sub

    ''' <summary>
    ''' Shared by both scan options; the event for the option being cleared is ignored, and the
    ''' newly checked option enables the container controls only when its TabIndex is 15, otherwise
    ''' disabling them, so changing the tab order changes this behaviour.
    ''' </summary>
    Private Sub optScanOption_Value_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optScanOption0.CheckedChanged, optScanOption1.CheckedChanged
        Dim blnState As Boolean
        Dim intTabIndex As Short
        If eventSender.Checked Then
            intTabIndex = eventSender.TabIndex
            If intTabIndex = 15 Then
                blnState = True
            End If
            ChangeContainerControlState(blnState)
        End If
    End Sub

    ''' <summary>
    ''' Turns the container controls on or off together and greys the list background when it is
    ''' disabled.
    ''' </summary>
    Private Sub ChangeContainerControlState(ByRef blnState As Boolean)


        Me.cmdBRSecurityBrowseForContainer.Enabled = blnState

        Me.lvwContainerList.Enabled = blnState
        ' Edit and Remove need both the enabled state and at least one row to act on.
        Me.cmdEditContainerOptions.Enabled = (blnState And Me.lvwContainerList.Items.Count > 0)
        Me.cmdRemoveContainer.Enabled = (blnState And Me.lvwContainerList.Items.Count > 0)
        If Me.lvwContainerList.Enabled = True Then

            Me.lvwContainerList.BackColor = System.Drawing.SystemColors.Window

        Else
            Me.lvwContainerList.BackColor = System.Drawing.SystemColors.Control
        End If

    End Sub

    ''' <summary>
    ''' Moves the selected field one place down through ReportFunctions.MoveField; the new order is
    ''' the order GetBRSecurityReportFieldDetails saves.
    ''' </summary>
    Private Sub cmdMoveFieldDown_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdMoveFieldDown.Click

        'check if items are there in selected list
        If Me.lvwSelectedFields.Items.Count > 0 Then
            'if selected then increase it's index        
            If Me.lvwSelectedFields.SelectedItems.Count > 0 Then

                ReportFunctions.MoveField(Me.lvwSelectedFields, ReportConstants.FieldMoveDirection.MoveFieldDown, CShort(Me.lvwSelectedFields.SelectedItems.Item(0).Index), False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the selected field one place up, by the same route as the down button.
    ''' </summary>
    Private Sub cmdMoveFieldUp_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdMoveFieldUp.Click

        If Me.lvwSelectedFields.Items.Count > 0 Then
            If Me.lvwSelectedFields.SelectedItems.Count > 0 Then
                ReportFunctions.MoveField(Me.lvwSelectedFields, ReportConstants.FieldMoveDirection.MoveFieldUP, CShort(Me.lvwSelectedFields.SelectedItems.Item(0).Index), False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets the flag that IsDirty reports, marking a cancel, and closes without saving anything to
    ''' the item objects.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        m_objIsDirty = True
        Me.Close()
    End Sub


End Class
End Namespace
