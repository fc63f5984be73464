' Runs a five-step wizard for built-in security and auditing reports: pick a report from a
' two-level tree, tick directory object classes, pick a domain controller and optional containers,
' add optional account filters, then choose and order the output fields. Next and Back change
' mintCurrentStep and call ToggleFrames, which hides every step frame and shows the one for the
' current step. When the Next caption already reads "&Finish", ToggleFrames instead writes the
' selections into mobjReportSelectionInfo and closes the form. The selection info object and the
' action pane node key come in through the two write-only properties, so they must be set before
' the form loads. The step counter, the domain controller, domain and credential fields, the
' container cache mirrored by lvwContainerList, and the default field array in mcolFieldList are
' shared across the handlers.
Imports Reporting

Namespace EVRENO
Public Class frmViewBuiltinReport

#Region " Private constants and private variables "
    Private Const mstrModuleName As String = "frmViewBuiltinReport"
    ''' <summary>
    ''' Number of wizard steps. Load copies it into mintTotalSteps, and reaching that step is what
    ''' turns the Next caption into "&amp;Finish".
    ''' </summary>
    Private mintNumSteps As Short = 5
    ''' <summary>
    ''' Step titles shown in lblAction by ActionPaneStepsInfo, one for each value of mintCurrentStep
    ''' from 1 to 5.
    ''' </summary>
    Private Const cstrStep1Title As String = ": Report Selection"
    Private Const cstrStep2Title As String = ": Object Selection"
    Private Const cstrStep3Title As String = ": Domain Controller Selection"
    Private Const cstrStep4Title As String = ": Specify User/Group Accounts (Optional)"
    Private Const cstrStep5Title As String = ": Field Selection"
    Private Const cstrStep1Description As String = "This window shows the list of reports, arranged in a hierarchy, that can be generated across domain in a forest. Select any report from the list to proceed."
    Private Const cstrStep2Description As String = "Select the objects for which you would like to view permissions."
    Private Const cstrStep3Description As String = "Click Select to specify a domain controller. Click Next if you would like to scan ENTIRE domain. If you would like to restrict the domain scope and scan SPECIFIC containers, you may use this step to select containers in a domain. Click Browse to browse for containers in the domain."
    Private Const cstrStep4Description As String = "Click Next if you would like to view permissions assigned to ALL Users/Groups on the object. If you would like to view permissions assigned to SPECIFIC Users/Groups, you may use this step to specify User/Group accounts."
    Private Const cstrStep5Description As String = "Select the desired fields for the report. You can order the selected fields using the arrow buttons."
    ''' <summary>
    ''' False from Load until the first Activated event. cmdNext_Click reads ActiveControl only when
    ''' this is True, so the synthetic Next call at the end of Load never inspects the focused
    ''' control.
    ''' </summary>
    Private mblnIsFormActivation As Boolean
    Private mintTotalSteps As Short
    ''' <summary>
    ''' Used only to build the "Step 0 of N" caption during Load.
    ''' </summary>
    Private mintCurrentNode As Short
    Private mblnDCWasSelected As Boolean
    ''' <summary>
    ''' Current wizard step. It starts at the default 0, Load's closing call to cmdNext_Click raises
    ''' it to 1, and Next and Back keep it between 1 and mintTotalSteps.
    ''' </summary>
    Private mintCurrentStep As Short
    Private mblnReportSelectionDone As Boolean
    ''' <summary>
    ''' Guards step 5 so the default field list is fetched and laid out only on the first visit.
    ''' Later visits keep the user's arrangement.
    ''' </summary>
    Private mblnfieldloaded As Boolean
    ''' <summary>
    ''' Holds the Name (key) of the last node selected in the report tree, compared
    ''' case-insensitively in tvwReports_AfterSelect.
    ''' </summary>
    Private mstrReportTitle As String
    Private mblnIsReportTitleChanged As Boolean
    Private mstrSelectedAccountName As String
    Private mstrConnectionObjID As String
    ''' <summary>
    ''' Domain and controller names come either from an existing connection object or from the
    ''' connection manager dialog. Step 3 will not advance while either one is blank after trimming.
    ''' </summary>
    Private mstrSelectedDomainName As String
    Private mstrSelectedDcName As String
    ''' <summary>
    ''' Credentials for directory binds. cmdBrowseContainer_Click reloads them from the connection
    ''' object only while both are still empty.
    ''' </summary>
    Private mstrLocalUserName As String = ""
    Private mstrLocalPassword As String = ""
    ''' <summary>
    ''' Default naming context of the chosen controller. It is fetched on demand when blank and
    ''' passed to the container picker as the browse root.
    ''' </summary>
    Private mstrBaseDN As String
    ''' <summary>
    ''' Set once the step-3 notice about classes that ignore container selection has been shown, so
    ''' Next shows that notice only once.
    ''' </summary>
    Private mblnDCWasTested As Boolean
    ''' <summary>
    ''' Six-space indent placed before each entry of the multi-line message lists below.
    ''' </summary>
    Private Const mstrDptXfldstr As String = "      "
    ''' <summary>
    ''' Lists the object kinds that container selection does not apply to. cmdNext_Click shows it in
    ''' step 3 when non-container classes are ticked together with the container scan option.
    ''' </summary>
    Private Const mstrContainerPickerMsg As String = "Container selection does not apply to the following:" & vbCrLf & mstrDptXfldstr & "Domain" _
                                           & vbCrLf & mstrDptXfldstr & "Sites" & vbCrLf & mstrDptXfldstr & "Group Policy Objects" _
                                           & vbCrLf & mstrDptXfldstr & "WMI Filters" & vbCrLf & mstrDptXfldstr & "Password Settings Objects" _
                                           & vbCrLf & mstrDptXfldstr & "Foreign Security Principals"
    Private mblnADObjectsLoaded As Boolean
    Private mblncheck As Boolean
    Private mblnFieldSelectionChanged As Boolean
    Private mblnDomainControllerChanged As Boolean
    Private mblnObjectSelectionChanged As Boolean
    Private mblnViewResultsAtStepOne As Boolean
    ''' <summary>
    ''' Names of the two fields that cannot be removed. Load fills them by stripping the square
    ''' brackets from fixed literals.
    ''' </summary>
    Private strMandatoryObjFieldName As String
    Private strMandatoryNoFieldName As String
    ''' <summary>
    ''' Zero-based array of default field names from the permissions report. cmdRemoveField_Click
    ''' uses its order to decide where a removed field goes back in the available list.
    ''' </summary>
    Private mcolFieldList As Object = Nothing
    ''' <summary>
    ''' Holds ContainerInfo objects for the chosen containers. lvwContainerList mirrors it row for
    ''' row, keyed by the lowercased distinguished name, so add, edit and remove must update both.
    ''' </summary>
    Private mobjColContainerInfoList As ContainerInfoCache
    ''' <summary>
    ''' Shared in/out object. It supplies the existing connection ID and target server, receives
    ''' every selection on Finish, and is marked canceled by Close. Several handlers dereference it
    ''' without a null check.
    ''' </summary>
    Private mobjReportSelectionInfo As EVRENOManager60.BuiltinSecurityReportSelInfo
    ''' <summary>
    ''' Key of a report node to preselect when the form loads. It is ignored when empty.
    ''' </summary>
    Private mstrActionPaneNodeKey As String
    ''' <summary>
    ''' Recounted in chkSelectAllObjects_CheckedChanged as the number of checked nodes in
    ''' tvwADObjects.
    ''' </summary>
    Private mlngAccountListCount As Integer = 0
#End Region

#Region " Public Property to hold the Window Action Pane's Node Key "
    ''' <summary>
    ''' Must be assigned before the form loads, because only Load reads it to preselect a report.
    ''' </summary>
    Public WriteOnly Property ActionPaneNodeKey() As String
        Set(ByVal Value As String)
            mstrActionPaneNodeKey = Value
        End Set
    End Property
#End Region

#Region " Public Property to hold the Report Selection Info Object "
    ''' <summary>
    ''' Must be assigned before the wizard reaches the connection step, which reads
    ''' ConnectionObjectID from it without checking for Nothing.
    ''' </summary>
    Public WriteOnly Property ReportSelectionInfoObject() As EVRENOManager60.BuiltinSecurityReportSelInfo
        Set(ByVal Value As EVRENOManager60.BuiltinSecurityReportSelInfo)
            mobjReportSelectionInfo = Value
        End Set
    End Property
#End Region

#Region " forms sub procedure "

    '*************************************************************************************************
    ' Procedure	:	Form_Activate
    ' Purpose	:	Set Boolean variable indicating that form is activated for the first time.
    ' Effect	:	None
    ' Date		:	26-Oct-2007
    '*************************************************************************************************
    Private Sub frmViewBuiltinReport_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Marks that the form is now on screen, which allows cmdNext_Click to redirect Next clicks
        ' made while the account box has focus.
        mblnIsFormActivation = True
    End Sub
    ''' <summary>
    ''' Resets wizard state, builds the report tree, prepares the list views and operator combo, and
    ''' optionally preselects a report. It ends by calling cmdNext_Click to move from step 0 to step
    ''' 1.
    ''' </summary>
    Private Sub frmViewBuiltinReport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' ###############################################################################################
        ' #################  START OF CODE to fill in report treeview ##################################
        Me.Text = "Built-in Reports"

        mblnIsFormActivation = False
        mblnDCWasSelected = False
        ' Node image keys such as "report" and the lowercased category names must exist in this
        ' shared image list for the icons to show.
        _tvwReports.ImageList = My.Forms.MainForm.img16by16
        mblnViewResultsAtStepOne = False
        mblnDCWasTested = False
        ' ###############################################################################################
        ' #########    START OF CODE TO COLLECT OBJECTS,DOMAIN CONTROLLERS,OPERATORS ETC.. #############
        mobjColContainerInfoList = New ContainerInfoCache
        mblnADObjectsLoaded = False
        mblnObjectSelectionChanged = False
        mblncheck = False
        mblnfieldloaded = False
        mblnFieldSelectionChanged = False
        mintTotalSteps = mintNumSteps
        mintCurrentNode = 0
        ' Mid from position 2 with length Len-2 drops the first and last characters. For example
        ' "[Object Name]" has length 13, so Mid(…, 2, 11) gives "Object Name".
        strMandatoryObjFieldName = Mid("[Object Name]", 2, Len("[Object Name]") - 2)
        strMandatoryNoFieldName = Mid("[Object Type]", 2, Len("[Object Type]") - 2)
        '######################################################################################################################

        LoadBuiltinSecurityReports(Me._tvwReports, "report")

        _cmdNext.Text = "&Next>"
        _cmdBack.Text = "<&Back"
        _cmdBack.Visible = True
        _cmdClose.Text = "C&lose"
        ' Reads "Step 0 of 5" here. The closing cmdNext_Click call replaces it with step 1.
        lblInfo.Text = "Step " & mintCurrentNode & " of " & mintTotalSteps
        lblAction.Left = lblInfo.Left + lblInfo.Width + 1


        ' With mintCurrentStep still 0, neither method matches a branch, so the labels keep their
        ' designer text until ToggleFrames runs.
        ActionPaneStepsInfo()
        LoadActionPaneStepsInfo()
        LoadOperatorCombo()
        ''##################################################################################################
        ''#############################	END OF CODE TO COLLECT OBJECTS,DOMAIN CONTROLLERS,OPERATORS ETC.##############
        ''##################################################################################################

        Me.Text = "Built-in Security Reports"

        ' Scanning the entire domain is the default. In step 3 this option leaves the container
        ' controls disabled.
        optScanOption0.Checked = True

        ' Both field lists get a single headerless column sized from lvwAvailableFields, so the
        ' two lists line up.
        Call LoadReportFields(lvwAvailableFields)
        Call LoadReportFields(lvwSelectedFields)

        ' The account and container lists are keyed by lowercased text so that ListItemPresent can
        ' detect duplicates.
        Call LoadListviewAccountList()
        Call LoadListviewContainerList()

        ' Preselection runs only when the caller supplied a node key and the tree was filled.
        If Not String.IsNullOrEmpty(mstrActionPaneNodeKey) Then

            If _tvwReports.Nodes.Count > 0 Then
                _tvwReports.CollapseAll()

                ' The key must match an existing node's Name: a report key for a report node, or a
                ' lowercased category name. Indexing the Find result with (0) fails when nothing
                ' matches.
                _tvwReports.SelectedNode = _tvwReports.Nodes.Find(mstrActionPaneNodeKey, True)(0)
                ' Called directly so the details pane, the Next button and mstrReportTitle reflect
                ' the preselected node.
                tvwReports_AfterSelect(_tvwReports, New TreeViewEventArgs(_tvwReports.SelectedNode, TreeViewAction.ByMouse))

                _tvwReports.SelectedNode.Expand()
            End If

        End If

        ' Advances from step 0 to step 1 and shows the report selection frame. The activation flag
        ' is still False, so the focused-control check is skipped.
        cmdNext_Click(_cmdNext, New EventArgs)


    End Sub

#End Region

#Region " Public methods "

    ''' <summary>
    ''' Prepares a one-column list. cmdAddAccount_Click adds one row per filter.
    ''' </summary>
    Private Sub LoadListviewAccountList()
        ' ##################################################################################################
        ' ######			Clear Listview and set Columns						############
        ' ##################################################################################################

        lvwAccountList.Items.Clear()
        lvwAccountList.Columns.Clear()
        lvwAccountList.View = View.Details
        lvwAccountList.LabelEdit = False
        lvwAccountList.HideSelection = False
        lvwAccountList.FullRowSelect = True
        lvwAccountList.MultiSelect = False
        lvwAccountList.Columns.Add("", "Account Name", 450)

    End Sub

    ''' <summary>
    ''' Prepares two columns. The second shows "True" or "False" taken from each container's
    ''' IncludeSubContainers flag.
    ''' </summary>
    Private Sub LoadListviewContainerList()
        ' ##################################################################################################
        ' ######			Clear Listview and set Columns						############
        ' ##################################################################################################

        lvwContainerList.Items.Clear()
        lvwContainerList.Columns.Clear()
        lvwContainerList.View = View.Details
        lvwContainerList.LabelEdit = False
        lvwContainerList.HideSelection = False
        lvwContainerList.FullRowSelect = True
        lvwContainerList.MultiSelect = False
        lvwContainerList.Columns.Add("", "Container Path", 340)
        lvwContainerList.Columns.Add("", "Include sub-containers", 120)

    End Sub

    ''' <summary>
    ''' Resets items and styling, then adds one column whose width follows lvwAvailableFields minus
    ''' 20 pixels.
    ''' </summary>
    Private Sub LoadReportFields(ByRef lvwobject As ListView)

        If Not lvwobject Is Nothing Then

            ' ##################################################################################################
            ' ######			Clear Listview and set Columns						############
            ' ##################################################################################################

            lvwobject.Items.Clear()
            lvwobject.View = View.Details
            lvwobject.FullRowSelect = True
            lvwobject.LabelEdit = False
            lvwobject.HideSelection = False
            lvwobject.MultiSelect = False
            lvwobject.Columns.Add("")
            lvwobject.Columns.Item(0).Width = lvwAvailableFields.Width - 20
            lvwobject.HeaderStyle = ColumnHeaderStyle.None

        End If

    End Sub

    '*************************************************************************************************
    ' Procedure	:	LoadBuiltinSecurityReports
    ' Input parameters: TreeView
    ' Purpose	:	Loads TreeView with reports in a hierarchy
    ' Effect	:	Loads builtin reports
    ' Date		:	26-Oct-2007
    '*************************************************************************************************
    Private Sub LoadBuiltinSecurityReports(ByRef objTreeView As TreeView, ByVal strImageKey As String)

        ' Builds a two-level tree: one root per category, each holding that category's report
        ' entries returned by the directory helper.
        Dim objNode1 As TreeNode
        Dim objNode2 As TreeNode
        Dim shtCounter1 As Short
        Dim shtCounter2 As Short
        Dim shtFirstPipeLocation As Short
        Dim objADProbeSecurity As EVRENOManager60.ADObjectInfoBase
        Dim strArrayParentNodes() As String = New String() {}
        Dim strarrAuditngRptNames() As String = New String() {} ' To collect all auditing report names
        Dim strReportName As String
        Dim strReportDescription As String

        Try
            objTreeView.ImageList = My.Forms.MainForm.img16by16
            objTreeView.Nodes.Clear()
            objADProbeSecurity = New EVRENOManager60.ADObjectInfoBase

            ' The root keys are these texts lowercased. ToggleFrames later tests the parent key
            ' against "security reports" to decide the report type.
            strArrayParentNodes = New String() {"Security Reports", "Auditing Reports"}

            objADProbeSecurity.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
            objADProbeSecurity.AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")
            ' Prepares the built-in reports store before report names are queried from it.
            objADProbeSecurity.CheckDB("BuiltinReports")

            ' Clearing all the nodes.
            objTreeView.Nodes.Clear()
            If Not IsNothing(strArrayParentNodes) Then
                For shtCounter1 = 0 To UBound(strArrayParentNodes)
                    ' The root node's key, text and both image keys all derive from the category
                    ' name. Only the text keeps its original case.
                    objNode1 = objTreeView.Nodes.Add(strArrayParentNodes(shtCounter1).ToLower, strArrayParentNodes(shtCounter1), LCase(strArrayParentNodes(shtCounter1)), LCase(strArrayParentNodes(shtCounter1)))

                    ' Each returned entry has the form "name;key". UBound of an empty array is -1,
                    ' so an empty category adds no children.
                    strarrAuditngRptNames = objADProbeSecurity.GetBuiltinSecurityReportNames(strArrayParentNodes(shtCounter1))
                    For shtCounter2 = 0 To UBound(strarrAuditngRptNames)

                        ' The string is split at the first semicolon. For "Abc;xyz", InStr gives
                        ' 4, the name is Mid(1, 3) = "Abc" and the key is Mid(5) = "xyz". An entry
                        ' without a semicolon gives a length of -1, which makes Mid raise; the
                        ' Catch logs it and the tree stays partly filled.
                        shtFirstPipeLocation = InStr(strarrAuditngRptNames(shtCounter2), ";")
                        strReportName = Mid(strarrAuditngRptNames(shtCounter2), 1, shtFirstPipeLocation - 1)
                        strReportDescription = Mid(strarrAuditngRptNames(shtCounter2), shtFirstPipeLocation + 1)

                        ' The child's key is the text after the semicolon, its text is the trimmed
                        ' report name, and its images use the key passed in ("report" from Load).
                        ' Find returns the root just added as its first match.
                        objNode2 = objTreeView.Nodes.Find(objNode1.Name, True)(0).Nodes.Add(strReportDescription, Trim(strReportName), strImageKey, strImageKey)
                        ' The Tag holds the description shown under "Description:" by
                        ' LoadReportDetailsinRTF.
                        objNode2.Tag = objADProbeSecurity.GetBuiltinSecurityReportDescription(strReportDescription)

                    Next shtCounter2


                    If Not IsNothing(strarrAuditngRptNames) Then
                        strarrAuditngRptNames = Nothing
                    End If
                Next shtCounter1
            End If

            If objTreeView.Nodes.Count > 0 Then
                ' Selecting the first root raises AfterSelect. Since a root is not a "report"
                ' node, Next stays disabled until a report is picked.
                objTreeView.ExpandAll()
                objTreeView.SelectedNode = objTreeView.Nodes(0)
            End If

        Catch exp As Exception
            ' Any failure is only logged, so the caller continues with whatever nodes were added.
            StartupHelpers.WriteToLog(0, exp.Message, mstrModuleName, "LoadBuiltinSecurityReports", "")
        Finally
            objADProbeSecurity = Nothing
            If Not IsNothing(strArrayParentNodes) Then
                strArrayParentNodes = Nothing
            End If
            If Not IsNothing(strarrAuditngRptNames) Then
                strarrAuditngRptNames = Nothing
            End If
        End Try

    End Sub

    '*************************************************************************************************
    ' Procedure	:	tvwReportsAfterSelect
    ' Input parameters	:	Event Sender variable,Event TreeViewEventArgs variable
    ' Purpose	:	Populates Report Details in Rich Text Format box for the selected report
    ' Effect	:	Populates Report Details in Rich Text Format box for the selected report
    ' Date		:	26-Oct-2007
    '*************************************************************************************************
    Private Sub tvwReports_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles _tvwReports.AfterSelect

        ' In step 1 this enables Next only when the selected node carries the "report" image key,
        ' so category nodes cannot be chosen.
        ToggleButtonsNextButton()
        If Not (_tvwReports.SelectedNode Is Nothing) Then
            ' Only report nodes have a category parent and a description Tag. Other nodes get
            ' placeholder text instead.
            If (_tvwReports.SelectedNode.ImageKey = "report") Then
                Call LoadReportDetailsinRTF(_tvwReports.SelectedNode)
            Else
                _rtfReportDetails.Text = String.Empty
                ReportConstants.SetAsNormalText(_rtfReportDetails, "             [No details available]")

            End If

        End If

        ' Records the newly selected node's key and raises the changed flag whenever the key
        ' differs, ignoring case.
        If LCase(mstrReportTitle) <> LCase(e.Node.Name) Then
            mstrReportTitle = e.Node.Name
            mblnIsReportTitleChanged = True
        End If


        ' During Load this still reads step 0. Afterwards it restates the current step.
        lblInfo.Text = "Step " & mintCurrentStep & " of " & mintTotalSteps

    End Sub

    '*************************************************************************************************
    ' Procedure	:	LoadReportDetailsinRTF
    ' Input parameters	:	Node variable of TreeNode Type
    ' Purpose	:	Populates a Rich Text Format box with details of report selected
    ' Effect	:	Populates Report Details in Rich Text Format box for the selected report
    ' Date		:	26-Oct-2007
    '*************************************************************************************************
    Private Sub LoadReportDetailsinRTF(ByVal objNode As TreeNode)

        ' Writes a bold "Object Name:" heading followed by the parent category text, then a bold
        ' "Description:" heading followed by the node's Tag. The node must have a parent, which
        ' holds for report nodes.
        Dim strBuffer As String
        Try

            _rtfReportDetails.Text = ""

            strBuffer = "Object Name: "
            ReportConstants.SetAsBoldText(_rtfReportDetails, strBuffer, SystemColors.WindowText)

            strBuffer = vbCrLf & objNode.Parent.Text & vbCrLf & vbCrLf & vbCrLf
            ReportConstants.SetAsNormalText(_rtfReportDetails, strBuffer)

            strBuffer = "Description:"
            ReportConstants.SetAsBoldText(_rtfReportDetails, strBuffer, SystemColors.WindowText)

            strBuffer = vbCrLf & objNode.Tag
            ReportConstants.SetAsNormalText(_rtfReportDetails, strBuffer)


        Catch exp As Exception
            StartupHelpers.WriteToLog(0, exp.Message, mstrModuleName, "LoadReportDetailsinRTF", "")
        End Try

    End Sub

    ''' <summary>
    ''' Sets the step title for steps 1 to 5. Any other step value leaves the label unchanged.
    ''' </summary>
    Private Sub ActionPaneStepsInfo()

        If mintCurrentStep = 1 Then
            ' Report Selection
            lblAction.Text = cstrStep1Title

        ElseIf mintCurrentStep = 2 Then

            lblAction.Text = cstrStep2Title

        ElseIf mintCurrentStep = 3 Then

            lblAction.Text = cstrStep3Title

        ElseIf mintCurrentStep = 4 Then

            lblAction.Text = cstrStep4Title

        ElseIf mintCurrentStep = 5 Then

            lblAction.Text = cstrStep5Title

        End If

    End Sub

    ''' <summary>
    ''' Sets the explanatory text for the current step. Values outside 1 to 5 leave the label
    ''' unchanged.
    ''' </summary>
    Private Sub LoadActionPaneStepsInfo()

        If mintCurrentStep = 1 Then
            ' Report Selection
            lblDescription.Text = "This window shows the list of reports, arranged in a hierarchy, that can be generated across domain in a forest. Select any report from the list to proceed."

        ElseIf mintCurrentStep = 2 Then

            lblDescription.Text = "Select the objects for which you would like to view permissions."

        ElseIf mintCurrentStep = 3 Then

            lblDescription.Text = "Click Select to specify a domain controller. Click Next if you would like to scan ENTIRE domain. If you would like to restrict the domain scope and scan SPECIFIC containers, you may use this step to select containers in a domain. Click Browse to browse for containers in the domain."

        ElseIf mintCurrentStep = 4 Then

            lblDescription.Text = cstrStep4Description

        ElseIf mintCurrentStep = 5 Then

            lblDescription.Text = "Select the desired fields for the report. You can order the selected fields using the arrow buttons."

        End If

    End Sub

    '*************************************************************************************************
    ' Procedure	:	cmdNextClick
    ' Input parameters	:	Event Sender variable,Event EventArgs variable
    ' Purpose	:	Toggles control to nextset of controls in the next step
    ' Effect	:	Toggles control to next set of controls in next step
    ' Date		:	26-Oct-2007
    '*************************************************************************************************
    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmdNext.Click

        ' Validates the current step, advances mintCurrentStep by at most one, then lets
        ' ToggleFrames redraw. On the last step the counter cannot rise, so a second Next, with
        ' the caption already "&Finish", makes ToggleFrames save and close.
        Dim shtEnhancedObjectSelection As Short
        Dim objSelectedItem As ListViewItem
        Dim objActiveControl As Object


        If mblnIsFormActivation Then

            ' When the account name box has focus, the click is treated as adding the typed
            ' account, and the wizard stays on its step.
            objActiveControl = Me.ActiveControl
            If LCase(objActiveControl.Name) = "txtaccountname" Then
                cmdAddAccount_Click(cmdAddAccount, New EventArgs)
                Exit Sub
            End If
        End If

        ' Step 3 requires a domain controller. When the container scan option is chosen, it also
        ' requires at least one container.
        If mintCurrentStep = 3 Then

            If String.IsNullOrEmpty(Trim(mstrSelectedDcName)) Or String.IsNullOrEmpty(Trim(mstrSelectedDomainName)) Then

                MsgBox("Select a domain controller.", vbExclamation, "EVRENO")
                If cmdConnecttoServer.Enabled Then
                    cmdConnecttoServer.Focus()
                End If

                Exit Sub

            ElseIf optScanOption1.Checked Then

                If lvwContainerList.Items.Count = 0 Then
                    MsgBox("Select a container.", vbExclamation, "EVRENO")
                    If cmdBrowseContainer.Enabled Then
                        cmdBrowseContainer.Focus()
                    End If
                    Exit Sub

                ElseIf Not mblnDCWasTested Then

                    ' The returned flag is 1 when only container-type classes are ticked, 2 when
                    ' only other classes are, and 3 for both. Bit 2 therefore means some ticked
                    ' class ignores container scope, and the user is told once that those classes
                    ' are scanned across the whole domain.
                    Call EnhancedObjectSelection(shtEnhancedObjectSelection)

                    If (shtEnhancedObjectSelection And 2) = 2 Then
                        MsgBox(mstrContainerPickerMsg & vbCrLf & vbCrLf & "Permissions for the aforesaid objects will be collected by using the 'Scan Entire Domain' option.", vbInformation, "EVRENO")
                        mblnDCWasTested = True

                    End If

                End If
            End If

        End If

        ' On the last step the "Object Name" field must be among the selected fields. It is looked
        ' up by its lowercased key, and the indexer returns Nothing when the key is missing.
        If mintCurrentStep = mintTotalSteps Then
            objSelectedItem = Nothing
            objSelectedItem = lvwSelectedFields.Items.Item(LCase(strMandatoryObjFieldName))

            If IsNothing(objSelectedItem) Then
                MsgBox(ReportFunctions.Quotes(strMandatoryObjFieldName) & " is a mandatory field. Please select " & ReportFunctions.Quotes(strMandatoryObjFieldName) & " field from available fields.", vbExclamation, "EVRENO")
                If lvwAvailableFields.Enabled Then
                    lvwAvailableFields.Focus()
                End If

                Exit Sub
            End If
        End If

        If _cmdNext.Text = "OK" Then
            _cmdNext.Text = "&Next>"
            _cmdBack.Visible = True
            _cmdClose.Text = "C&lose"

        End If


        ' Step stays capped at mintTotalSteps, so Next on the last step only reaches ToggleFrames'
        ' finish branch.
        If mintCurrentStep < mintTotalSteps Then
            mintCurrentStep = mintCurrentStep + 1
        End If
        lblInfo.Text = "Step " & mintCurrentStep & " of " & mintTotalSteps
        ' Any step reached through Next has a predecessor. ToggleFrames disables Back again for
        ' step 1.
        _cmdBack.Enabled = True
        ToggleFrames()

    End Sub

    '*************************************************************************************************
    ' Procedure	:	ToggleFrames
    ' Purpose	:	Toggles control to nextset of controls in the next step
    ' Effect	:	Toggles control to next set of controls in next step
    ' Date		:	26-Oct-2007
    '*************************************************************************************************
    Private Sub ToggleFrames()
        ' Hides all step frames, then either saves and closes (when the caption reads "&Finish")
        ' or shows the current step's frame. The exit label sets the Finish caption on the last
        ' step and releases window locking, and the error handler resumes there so the lock is
        ' always released.
        Dim colContainerInfo As Collection
        On Error GoTo GoToToggleFramesError
        Dim shtReportType As ReportConstants.BuiltinSecurityReportType
        Dim blnScanEntireDomain As Short
        Dim objConnectionObject As ReportPropertyStore = Nothing
        Dim strConnectionObjID As String
        Dim strReportID As String
        Dim strReportTitle As String
        Dim hWND As IntPtr = Me.Handle()

        ' Suspends painting while frames are swapped. Every path out calls LockWindowUpdate(0).
        ReportConstants.LockWindowUpdate(hWND.ToInt32())

        ActionPaneStepsInfo()
        LoadActionPaneStepsInfo()
        _fraReportSelection.Visible = False
        fraObjectSelection.Visible = False
        fraContainerSelection.Visible = False
        fraAccountSelection.Visible = False
        fraFieldsSelection.Visible = False
        ' Clears the account name held for the current step.
        mstrSelectedAccountName = String.Empty
        If _cmdNext.Text = "&Finish" Then

            hWND = Me.Handle()
            ReportConstants.LockWindowUpdate(hWND.ToInt32())

            ' Report title and ID are the selected node's text and key. The key is the text that
            ' followed the semicolon in the tree data.
            strReportTitle = _tvwReports.SelectedNode.Text
            strReportID = _tvwReports.SelectedNode.Name
            Cursor.Current = Cursors.WaitCursor


            shtReportType = ReportConstants.BuiltinSecurityReportType.BuiltinSecurityReportTypeUnknown

            ' The report type comes from the parent's key: "security reports" maps to the security
            ' type and any other parent to the auditing type. If the type stays unknown, nothing
            ' is saved, but the form still closes.
            If Not _tvwReports.SelectedNode Is Nothing And Not _tvwReports.SelectedNode.ImageKey = "BRReport" Then

                shtReportType = IIf(_tvwReports.SelectedNode.Parent.Name = "Security Reports".ToLower, ReportConstants.BuiltinSecurityReportType.BuiltinSecurityReportTypeSecurity, ReportConstants.BuiltinSecurityReportType.BuiltinSecurityReportTypeAuditing)

            End If

            If Not shtReportType = ReportConstants.BuiltinSecurityReportType.BuiltinSecurityReportTypeUnknown Then

                If Not (mobjColContainerInfoList Is Nothing) Then
                    ' Snapshot of the container cache for saving. It stays Nothing when no cache
                    ' exists.
                    colContainerInfo = mobjColContainerInfoList.GetContainerInfoCollection()
                End If


                ' The scan option is stored as 1 when the container option is checked and 0
                ' otherwise.
                If optScanOption1.Checked = True Then
                    blnScanEntireDomain = 1

                Else
                    blnScanEntireDomain = 0
                End If

                ' Each save returns True on success, and each later save runs only after the
                ' previous one succeeded. The report name, type and ID are written only when all
                ' five succeed. The container save returns False for a Nothing collection, which
                ' stops the chain there.
                If SaveBRSecurityReportObjectList(tvwADObjects) Then
                    If SaveBRSecurityReportFieldDetails(lvwSelectedFields) Then

                        If SaveBRSecurityReportDomainScanOption(mstrSelectedDomainName, mstrSelectedDcName, blnScanEntireDomain) Then
                            'Saving Domain Selection Criteria

                            If SaveBRSecurityReportContainerList(colContainerInfo) Then
                                'Saving Container Path and Container Level selection criteria

                                If SaveBRSecurityReportAccountList(lvwAccountList) Then

                                    mobjReportSelectionInfo.ReportName = strReportTitle
                                    mobjReportSelectionInfo.ReportType = shtReportType
                                    mobjReportSelectionInfo.ReportID = strReportID

                                End If

                            End If
                        End If

                    End If
                End If

            End If

            ' ##################################################################################################
            ' ######			Save the details and pass them back for report generation	  ############
            ' ##################################################################################################

            Cursor.Current = Cursors.Default

            ReportConstants.LockWindowUpdate(0)
            ' Flag set just before closing on the finish path.
            mblnViewResultsAtStepOne = True
            Me.Close()
            Exit Sub
        End If

        Select Case mintCurrentStep

            Case 1
                'Report Selection
                _cmdBack.Enabled = False

                ' ##################################################################################################
                ' ######			Load the Report Selection Step					############
                ' ##################################################################################################
                ToggleButtonsNextButton()
                _fraReportSelection.Visible = True
                _fraReportSelection.BringToFront()

            Case 2
                ' ##################################################################################################
                ' ######			Load the Object Selection Step					############
                ' ##################################################################################################
                If Not mblnADObjectsLoaded Then
                    LoadADObjects()
                    mblnADObjectsLoaded = True
                End If

                fraObjectSelection.Visible = True
                fraObjectSelection.BringToFront()
                ToggleButtonsNextButton()

            Case 3
                ' ##################################################################################################
                ' ######			Load the Domain Controller Selection Step				  ############
                ' ##################################################################################################

                If Not (mobjReportSelectionInfo Is Nothing) Then


                    ' Prefills the server box from the target server. If a stored connection can
                    ' be fetched, its domain and controller names replace both fields and boxes.
                    txtServerName.Text = mobjReportSelectionInfo.TargetServerName


                    If Not String.IsNullOrEmpty(mobjReportSelectionInfo.ConnectionObjectID) Then
                        strConnectionObjID = mobjReportSelectionInfo.ConnectionObjectID
                        If ReportConstants.gobjConnectionMGR.GetConnectionObject(strConnectionObjID, objConnectionObject) Then

                            mstrSelectedDomainName = objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)

                            mstrSelectedDcName = objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
                            ' Assign text to the textbox.


                            txtServerName.Text = mstrSelectedDcName
                            txtDomainName.Text = mstrSelectedDomainName

                            objConnectionObject = Nothing
                        End If

                    End If


                End If

                ' The same two buttons are re-evaluated below with the scan option taken into
                ' account.
                If lvwContainerList.Items.Count > 0 Then
                    cmdRemoveContainer.Enabled = True
                    cmdEditContainerOptions.Enabled = True
                Else
                    cmdRemoveContainer.Enabled = False
                    cmdEditContainerOptions.Enabled = False
                End If

                ' ##################################################################################################
                ' ######			Load the Domain Selection Step					############
                ' ##################################################################################################

                ToggleButtonsNextButton()

                ' Container controls are usable only while the container scan option is checked.
                If optScanOption1.Checked = True Then
                    ToggleContainerSelectionCommandButtons(True)
                Else
                    ToggleContainerSelectionCommandButtons(False)
                End If


                fraContainerSelection.Visible = True
                fraContainerSelection.BringToFront()
                ' ##################################################################################################
                ' ######			Set the Focus on the first button				############
                ' ##################################################################################################
                If Not String.IsNullOrEmpty(mstrSelectedDcName) Then
                    If cmdBrowseContainer.Enabled Then
                        cmdBrowseContainer.Focus()
                    End If
                Else
                    If cmdConnecttoServer.Enabled Then
                        cmdConnecttoServer.Focus()
                    End If
                End If

            Case 4
                ' ##################################################################################################
                ' ######			Load the Account Selection Step							  ############
                ' ##################################################################################################

                If lvwAccountList.Items.Count > 0 Then
                    cmdRemoveAccount.Enabled = True
                Else
                    cmdRemoveAccount.Enabled = False
                End If

                ToggleButtonsNextButton()
                fraAccountSelection.Visible = True
                fraAccountSelection.BringToFront()
                ' Focus goes to the account box so the user can type a filter at once.
                If txtAccountName.Enabled Then
                    txtAccountName.Focus()
                End If

            Case 5

                ' ##################################################################################################
                ' ######			Load the Field Selection Step							  ############
                ' #######		and show the default fields as Available Fields	  	############

                If Not mblnfieldloaded Then
                    '################################################################################################
                    '######	Set default field list to the permissions report default field list ######
                    '################################################################################################

                    GetDefaultFieldList(mcolFieldList)
                    LoadDefaultFieldList(lvwAvailableFields, mcolFieldList)
                    Call SetDefaultFieldsDefaultPositions()

                    mblnfieldloaded = True

                End If
                ToggleButtonsAddRemoveFields(False)
                ToggleButtonsNextButton()
                ' Marks that the field selection step has been displayed.
                mblncheck = True
                fraFieldsSelection.Visible = True
                fraFieldsSelection.BringToFront()

                If lvwAvailableFields.Enabled Then
                    lvwAvailableFields.Focus()
                End If

        End Select
' Reached both normally and through Resume after an error. Reaching the last step relabels Next as
' "&Finish", which the next Next click acts on.
GoToToggleFramesExit:
        If mintCurrentStep = mintTotalSteps Then

            _cmdNext.Text = "&Finish"
        End If
        Cursor.Current = Cursors.Default
        ReportConstants.LockWindowUpdate(0)
        Exit Sub
GoToToggleFramesError:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmViewCustomReportsWizard", "ToggleFramesError", "")
        Resume GoToToggleFramesExit

    End Sub

    ''' <summary>
    ''' Asks a new permissions report object for its default field list and hands the array back
    ''' through the ByRef argument. On error it only logs, leaving the argument as it was (Nothing
    ''' on the first visit).
    ''' </summary>
    Private Sub GetDefaultFieldList(ByRef colFieldList As Object)
        Dim objPermissionsReport As Object

        Try


            objPermissionsReport = New EVRENOManager60.PermissionsReport

            colFieldList = objPermissionsReport.GetPermissionsReportDefaultFieldList()

        Catch exp As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, mstrModuleName, "GetPermissionsReportDefaultFieldList", "")

        Finally
            objPermissionsReport = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Enables Browse and the container list from the option. Edit and Remove also require at least
    ''' one row. The list background turns grey while disabled.
    ''' </summary>
    Private Sub ToggleContainerSelectionCommandButtons(ByRef blnOption As Boolean)
        cmdBrowseContainer.Enabled = blnOption
        lvwContainerList.Enabled = blnOption
        cmdEditContainerOptions.Enabled = blnOption And lvwContainerList.Items.Count > 0
        cmdRemoveContainer.Enabled = blnOption And lvwContainerList.Items.Count > 0
        If lvwContainerList.Enabled Then
            lvwContainerList.BackColor = SystemColors.Window
        Else
            lvwContainerList.BackColor = SystemColors.Control
        End If
    End Sub

    ''' <summary>
    ''' Adds each field from the zero-based array as an item whose key is the lowercased name. For
    ''' example "Owner" gets the key "owner", which is the form later lookups use. A Nothing array
    ''' adds nothing.
    ''' </summary>
    Private Sub LoadDefaultFieldList(ByRef lvlListView As ListView, ByRef colFieldList As Object)
        Dim intCOunter As Short

        On Error GoTo GoToLoadDefaultFieldListError

        If Not IsNothing(colFieldList) Then

            For intCOunter = 0 To UBound(colFieldList)

                lvlListView.Items.Add(LCase(CStr(colFieldList(intCOunter))), CStr(colFieldList(intCOunter)), "")
            Next
        End If
GoToLoadDefaultFieldListExit:
        Exit Sub
GoToLoadDefaultFieldListError:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmViewBuiltinReport", "LoadDefaultFieldList", "")
        Resume GoToLoadDefaultFieldListExit

    End Sub

    ''' <summary>
    ''' Moves fields into the selected list by simulating Add clicks. First it moves every field
    ''' that sits before "Owner", taking item 0 each time, then every field after "Owner", taking
    ''' item 1 each time. For [P, Q, Owner, R, S], P and Q move first, leaving [Owner, R, S]. The
    ''' second loop's bound is evaluated once as 2, so R and S move, leaving only Owner available.
    ''' </summary>
    Private Sub SetDefaultFieldsDefaultPositions()
        On Error Resume Next
        Dim intcount As Short
        Dim i As Short
        Dim objReportField As ListViewItem
        Dim strTempFieldname As String

        strTempFieldname = Mid("[Owner]", 2, Len("[Owner]") - 2)
        objReportField = lvwAvailableFields.Items.Item(LCase(strTempFieldname))
        ' If "Owner" is missing, the lookup gives Nothing and reading Index fails. Resume Next
        ' leaves intcount at 0, so only the second loop runs, and it moves every field except item
        ' 0.
        intcount = objReportField.Index
        If intcount > 0 Then

            For i = 0 To intcount - 1
                lvwAvailableFields.Items(0).Selected = True
                cmdAddField_Click(cmdAddField, New EventArgs)
            Next i

        End If

        If lvwAvailableFields.Items.Count >= 2 Then

            For i = 1 To lvwAvailableFields.Items.Count - 1
                If lvwAvailableFields.Items.Count >= 1 Then
                    lvwAvailableFields.Items(1).Selected = True
                    cmdAddField_Click(cmdAddField, New EventArgs)
                End If
            Next i
        End If

    End Sub

    ''' <summary>
    ''' Fills the object tree with one top-level node per directory object name. Each node's key is
    ''' the lowercased class name from ReportFunctions.GetClassNameFromObjectName and its text is
    ''' the display name. These keys drive EnhancedObjectSelection and are what gets saved.
    ''' </summary>
    Private Sub LoadADObjects()
        On Error GoTo GoToLoadADObjectsError

        Dim intCounter As Short
        Dim arrobjects As Object
        Dim strNewclass As String

        tvwADObjects.Nodes.Clear()
        Dim objADProbeSecurity As New EVRENOManager60.ADObjectInfoBase

        ' An error here or in the loop, such as a Nothing result reaching UBound, jumps to the
        ' handler, which logs and resumes at the exit label.
        arrobjects = objADProbeSecurity.GetActiveDirectoryObjectNames(4)


        For intCounter = 0 To UBound(arrobjects)

            strNewclass = ReportFunctions.GetClassNameFromObjectName(CStr(arrobjects(intCounter)))


            tvwADObjects.Nodes.Add(LCase(strNewclass), CStr(arrobjects(intCounter)))

        Next intCounter

        ' Object class names are added to the tvwADObjects tree in the form of nodes.

GoToLoadADObjectsExit:
        If Not IsNothing(arrobjects) Then
            arrobjects = Nothing
        End If
        objADProbeSecurity = Nothing

        Exit Sub
GoToLoadADObjectsError:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmViewBuiltinReport", "LoadADObjects", "")
        Resume GoToLoadADObjectsExit

    End Sub

    '*************************************************************************************************
    ' Procedure	:	ToggleButtonsNextButton
    ' Purpose	:	Toggles the Focus Sensitive Buttons for Next button at lower panel
    ' Effect	:	Toggles the Next button
    ' Date		:	26-Oct-2007
    '*************************************************************************************************

    Private Sub ToggleButtonsNextButton()
        ' Sets Next per step. Step 1 needs a report node, step 2 needs at least one ticked object
        ' class, and steps 3 to 5 leave it enabled, with their checks done in cmdNext_Click.
        Dim blnToggleNext As Boolean

        Select Case mintCurrentStep
            Case 1

                ' Report Selection
                blnToggleNext = False
                If _tvwReports.Nodes.Count > 0 Then
                    If Not (_tvwReports.SelectedNode Is Nothing) Then
                        If _tvwReports.SelectedNode.ImageKey = "report" Then
                            blnToggleNext = True
                        End If
                    End If
                End If

                _cmdNext.Enabled = blnToggleNext

            Case 2

                ' Object Selection
                _cmdNext.Enabled = IsNodeSelectedInTree(tvwADObjects)

            Case 3
                ' Domain Selection
                _cmdNext.Enabled = True
            Case 4, 5
                ' Account Selection, Field Selection
                _cmdNext.Enabled = True

        End Select

    End Sub

    ''' <summary>
    ''' Double-clicking the available list acts as the Add button.
    ''' </summary>
    Private Sub lvwAvailableFields_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwAvailableFields.DoubleClick

        If lvwAvailableFields.Items.Count > 0 Then
            Call cmdAddField_Click(cmdAddField, New EventArgs)
        End If

    End Sub

    ''' <summary>
    ''' Double-clicking the selected list acts as the Remove button, mandatory field checks
    ''' included.
    ''' </summary>
    Private Sub lvwSelectedFields_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwSelectedFields.DoubleClick

        If lvwSelectedFields.Items.Count > 0 Then
            Call cmdRemoveField_Click(cmdRemoveField, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Both scan-option buttons share this handler, and only the button that became checked acts.
    ''' The one whose TabIndex is 5 enables the container controls and any other disables them, so
    ''' changing the tab order changes this behaviour.
    ''' </summary>
    Private Sub optScanOption_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optScanOption0.CheckedChanged, optScanOption1.CheckedChanged
        Dim blnToggleContainerSelectionCommandButtons As Boolean


        If sender.Checked Then
            If CType(sender.TabIndex, Short) = 5 Then
                blnToggleContainerSelectionCommandButtons = True
            End If
            Call ToggleContainerSelectionCommandButtons(blnToggleContainerSelectionCommandButtons)
        End If


    End Sub

    ''' <summary>
    ''' Returns True as soon as any top-level node is checked. Child nodes are not examined, and the
    ''' tree is accessed late-bound.
    ''' </summary>
    Public Function IsNodeSelectedInTree(ByRef TreeView As Object) As Boolean

        Dim blnIsNodeSelected As Boolean
        Dim intCounter As Short
        Dim shtNodeCount As Short

        blnIsNodeSelected = False
        shtNodeCount = TreeView.Nodes.Count - 1


        For intCounter = 0 To shtNodeCount

            If TreeView.Nodes(intCounter).checked = True Then
                blnIsNodeSelected = True
                Exit For
            End If
        Next


        Return blnIsNodeSelected
    End Function

    ''' <summary>
    ''' Recounts the checked nodes first. Checking Select All ticks every node. Unchecking it clears
    ''' all nodes only when exactly 11 are checked; otherwise the ticks are left alone, which is the
    ''' path taken when tvwADObjects_AfterCheck clears the box after the user unticks a single node.
    ''' </summary>
    Private Sub chkSelectAllObjects_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSelectAllObjects.CheckedChanged
        Dim objNode As TreeNode
        ' ##################################################################################################
        ' ######			If "Select All" is checked		#################################
        ' ######			check all check boxes in tree view			#################################
        ' ##################################################################################################

        mlngAccountListCount = 0
        For Each objNode In tvwADObjects.Nodes
            If objNode.Checked Then
                mlngAccountListCount = mlngAccountListCount + 1
            End If
        Next
        If chkSelectAllObjects.CheckState = CheckState.Checked Then
            Call SelectedAllObjects(True)
        ElseIf mlngAccountListCount = 11 AndAlso chkSelectAllObjects.CheckState = CheckState.Unchecked Then
            Call SelectedAllObjects(False)
        End If
        Call ToggleButtonsNextButton()
    End Sub

    ''' <summary>
    ''' Sets every top-level node's tick programmatically. The resulting AfterCheck events carry
    ''' TreeViewAction.Unknown, so tvwADObjects_AfterCheck ignores them.
    ''' </summary>
    Private Sub SelectedAllObjects(ByRef blnChecked As Boolean)
        Dim objNode As TreeNode

        For Each objNode In tvwADObjects.Nodes
            objNode.Checked = blnChecked
        Next

    End Sub

    ''' <summary>
    ''' Validates the typed account and adds it as a filter row. An empty name is always rejected.
    ''' The "=" and "&lt;&gt;" operators also require ReportFunctions.IsValidAccountName, and other
    ''' operators accept any non-empty text.
    ''' </summary>
    Private Sub cmdAddAccount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddAccount.Click
        Dim strAccountName As String
        Dim strListItem As String

        strAccountName = Trim(txtAccountName.Text)

        Dim blnValidAccountName As Boolean
        If Not String.IsNullOrEmpty(strAccountName) Then
            If cboOperator.Text = "=" Or cboOperator.Text = "<>" Then
                blnValidAccountName = ReportFunctions.IsValidAccountName(strAccountName)
            Else
                blnValidAccountName = True
            End If

        End If

        If blnValidAccountName Then
            If ListItemPresent(lvwAccountList, strAccountName) = False Then
                ' The row text is the operator, a space, and the name passed through
                ' ReportFunctions.Quotes. This text is exactly what
                ' SaveBRSecurityReportAccountList saves.
                strListItem = cboOperator.Text & Space(1) & ReportFunctions.Quotes(strAccountName)
                lvwAccountList.Items.Add(LCase(strAccountName), strListItem, "")
                txtAccountName.Text = String.Empty
            Else
                strListItem = cboOperator.Text & Space(1) & strAccountName
                MsgBox(ReportFunctions.Quotes(strListItem) & " already exists in the list.", vbExclamation, "EVRENO")
            End If
        Else
            If cboOperator.Text = "=" Or cboOperator.Text = "<>" Then
                MsgBox("Specify a valid account name in Domain\Account format.", vbExclamation, "EVRENO")
            Else
                MsgBox("Specify an account name.", vbExclamation, "EVRENO")
            End If

        End If

        ' Selects the first row after every attempt so Remove has a target.
        If lvwAccountList.Items.Count > 0 Then
            cmdRemoveAccount.Enabled = True
            lvwAccountList.Items(0).Selected = True
        Else
            cmdRemoveAccount.Enabled = False
        End If

        If txtAccountName.Enabled Then
            txtAccountName.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick a container under the chosen controller and adds it to both the cache and
    ''' the list. It refuses when no container-type class is ticked or no controller is set. Errors
    ''' jump to a handler that logs and leaves the routine.
    ''' </summary>
    Private Sub cmdBrowseContainer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBrowseContainer.Click
        Dim shtEnhancedObjectSelectionInt As Short
        On Error GoTo GoToBrowseContainerClickError
        Dim objContainerinfo As EVRENOManager60.Support.ContainerInfo
        Dim objSelectedContainer As Object
        Dim strObjtype As String
        Dim strContainerDN As String
        Dim varErrorInfo As Object = Nothing

        ' Late-bound COM object that ReportFunctions.ShowContainerPicker fills with the picked
        ' container's DN and class.
        objSelectedContainer = CreateObject("VSSADOBJSEL.ContainerSelectionInfo")


        ' False means no ticked class is one of the container types. The scan option is then
        ' switched back to the whole domain, which disables the container controls.
        If EnhancedObjectSelection(shtEnhancedObjectSelectionInt) = False Then

            MsgBox("Container selection does not apply to the following:" & vbCrLf & mstrDptXfldstr & "Domain" & vbCrLf & mstrDptXfldstr & _
                   "Sites" & vbCrLf & mstrDptXfldstr & "Group Policy Objects" & vbCrLf & mstrDptXfldstr & "WMI Filters" _
                   & vbCrLf & mstrDptXfldstr & "Password Settings Objects" & vbCrLf & mstrDptXfldstr & _
                   "Foreign Security Principals" & vbCrLf & vbCrLf & "Select any other object.", vbExclamation, "EVRENO")

            optScanOption0.Checked = True
            Exit Sub

        End If

        If Not String.IsNullOrEmpty(Trim(mstrSelectedDcName)) And Not String.IsNullOrEmpty(Trim(mstrSelectedDomainName)) Then
            ' Credentials are pulled from the stored connection only when none are cached yet. The
            ' password is read here too.
            If String.IsNullOrEmpty(mstrLocalUserName) AndAlso String.IsNullOrEmpty(mstrLocalPassword) Then

                Dim objConnectionObject As ReportPropertyStore = Nothing

                If Not String.IsNullOrEmpty(mobjReportSelectionInfo.ConnectionObjectID) Then

                    Dim varConnectionObjectID As Object = mobjReportSelectionInfo.ConnectionObjectID

                    If ReportConstants.gobjConnectionMGR.GetConnectionObject(varConnectionObjectID, objConnectionObject) Then

                        mstrSelectedDomainName = objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)

                        mstrSelectedDcName = objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
                        mstrLocalUserName = objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
                        mstrLocalPassword = objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword)
                        objConnectionObject = Nothing

                    End If

                End If

            End If

            ' The naming context is fetched once per controller. On failure, the second element of
            ' the error info is shown and the connection dialog reopens, and that dialog queries
            ' the naming context again for the new choice.
            If String.IsNullOrEmpty(Trim(mstrBaseDN)) Then


                If ReportFunctions.GetDefaultNamingContext(mstrSelectedDcName, mstrLocalUserName, mstrLocalPassword, mstrBaseDN, varErrorInfo) = False Then

                    If Not IsNothing(varErrorInfo) Then
                        MsgBox("The following error occurred connecting to " & ReportFunctions.Quotes(mstrSelectedDcName) & ":" & vbCrLf & varErrorInfo(1), vbExclamation, "EVRENO")
                        varErrorInfo = Nothing

                    End If

                    Call cmdConnecttoServer_Click(cmdConnecttoServer, New EventArgs)
                End If
            End If

            If Not String.IsNullOrEmpty(Trim(mstrBaseDN)) Then
                If ReportFunctions.ShowContainerPicker(mstrBaseDN, mstrLocalUserName, mstrLocalPassword, Me.Handle.ToInt32(), mstrSelectedDomainName, "", objSelectedContainer) Then

                    strContainerDN = objSelectedContainer.DistinguishedName
                    strObjtype = objSelectedContainer.ObjectClass

                    ' The list key is the lowercased DN, so the same container cannot be added
                    ' twice. New entries include sub-containers by default.
                    If ListItemPresent(lvwContainerList, strContainerDN) = False Then
                        objContainerinfo = New EVRENOManager60.Support.ContainerInfo
                        objContainerinfo.DistinguishedName = strContainerDN
                        objContainerinfo.DomainName = mstrSelectedDomainName
                        objContainerinfo.IncludeSubContainers = True


                        ' A row is added to the list view only when the cache accepts the object,
                        ' which keeps the two in step.
                        If mobjColContainerInfoList.AddContainerInfo(objContainerinfo) Then
                            AddContainerInfo(objContainerinfo)

                        End If

                    Else
                        MsgBox("The selected container is already present in the list.", vbExclamation, "EVRENO")
                    End If


                End If

            End If
        Else

            MsgBox("Click Select to specify a domain controller to browse for containers in a domain.", vbExclamation, "EVRENO")

        End If

        ' Selects the first row so Edit and Remove have a target.
        If lvwContainerList.Items.Count > 0 Then
            cmdRemoveContainer.Enabled = True
            cmdEditContainerOptions.Enabled = True
            lvwContainerList.Items(0).Selected = True
        Else
            cmdRemoveContainer.Enabled = False
            cmdEditContainerOptions.Enabled = False
        End If

        Exit Sub
GoToBrowseContainerClickError:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmViewBuiltinReport", "cmdBrowseContainer_Click", "")

    End Sub

    ''' <summary>
    ''' Moves the selected available field to the end of the selected list, then selects the
    ''' neighbouring available field. intSelectedListIndex holds the available count taken before
    ''' the removal.
    ''' </summary>
    Private Sub cmdAddField_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddField.Click
        Dim intSelectedListIndex As Short
        Dim intAvailableListIndex As Short

        If lvwAvailableFields.SelectedItems.Count > 0 Then

            intSelectedListIndex = lvwAvailableFields.Items.Count

            ReportFunctions.AddFieldToListView(lvwSelectedFields, Me.lvwAvailableFields.SelectedItems.Item(0).Name, Me.lvwAvailableFields.SelectedItems.Item(0).Text, lvwSelectedFields.Items.Count, "", "")
            ' Selecting the last field added to the selected fields

            lvwSelectedFields.Items.Item(lvwSelectedFields.Items.Count - 1).Selected = True
            intAvailableListIndex = lvwAvailableFields.SelectedItems.Item(0).Index
            lvwAvailableFields.Items.RemoveAt(intAvailableListIndex)

            ' Removing the last item wraps the selection to item 0. With 4 items, removing index 3
            ' (= 4 - 1) selects item 0, while removing index 1 selects the field that moved up
            ' into index 1.
            If intAvailableListIndex = intSelectedListIndex - 1 Then

                If lvwAvailableFields.Items.Count <> 0 Then
                    lvwAvailableFields.Items(0).Selected = True
                    lvwAvailableFields.SelectedItems.Item(0).EnsureVisible()

                End If

            Else

                If intAvailableListIndex <= lvwAvailableFields.Items.Count Then
                    lvwAvailableFields.Items(intAvailableListIndex).Selected = True
                    lvwAvailableFields.SelectedItems.Item(0).EnsureVisible()

                End If

            End If

        End If

        ToggleButtonsAddRemoveFields(False)
        ToggleButtonsNextButton()

        ' Any add marks the field selection as changed.
        mblnFieldSelectionChanged = True


    End Sub

    ''' <summary>
    ''' Steps back at most to step 1. Restoring the Next caption means "&amp;Finish" returns only
    ''' when ToggleFrames lands on the last step again.
    ''' </summary>
    Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmdBack.Click
        If mintCurrentStep > 1 Then
            mintCurrentStep = mintCurrentStep - 1
        End If

        lblInfo.Text = "Step " & mintCurrentStep & " of " & mintTotalSteps

        _cmdNext.Text = "&Next>"
        ToggleButtonsNextButton()
        ToggleFrames()
    End Sub

    ''' <summary>
    ''' Flags the selection info as canceled before closing. The finish path closes without setting
    ''' this flag.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmdClose.Click
        If Not (mobjReportSelectionInfo Is Nothing) Then
            mobjReportSelectionInfo.IsDialogCanceled = True
        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Opens the connection manager to choose or confirm a domain controller, then copies the
    ''' result into the form's fields. A new connection object replaces the old one only when the
    ''' domain, controller, user or connect option differ from the current connection.
    ''' </summary>
    Private Sub cmdConnecttoServer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdConnecttoServer.Click

        Dim shtSelectedDomain As Boolean
        Dim ashtConnectionOption As ConnectionManager.ConnectionOption
        Dim objConnectionObject As ReportPropertyStore
        Dim objDomainSelectionInfo As DomainSelectionInfo
        Dim strConnectionObjID As String
        Dim varBaseDN As Object


        strConnectionObjID = String.Empty
        varBaseDN = Nothing
        objConnectionObject = Nothing
        Try


            ' Captures the current connection's settings for comparison after the dialog. With no
            ' stored connection, the names stay as they were and the option stays at its default
            ' value.
            If Not String.IsNullOrEmpty(mobjReportSelectionInfo.ConnectionObjectID) Then

                strConnectionObjID = mobjReportSelectionInfo.ConnectionObjectID

                If ReportConstants.gobjConnectionMGR.GetConnectionObject(strConnectionObjID, objConnectionObject) Then

                    mstrSelectedDomainName = objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)

                    mstrSelectedDcName = objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
                    mstrLocalUserName = objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
                    ashtConnectionOption = objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption)

                    objConnectionObject = Nothing

                End If

            End If

            ' Configures the selection request for NetBIOS-name lookup with controller validation
            ' over the global catalog moniker, and keeps that action type from being reset.
            objDomainSelectionInfo = New DomainSelectionInfo

            If Not objDomainSelectionInfo Is Nothing Then


                'Set the action to be performed by the called domain selector window
                objDomainSelectionInfo.ActionToPerform = DomainSelectionInfo.DomainSelectionAction.ActionTypeGetNETBIOSNameAndValidateDC


                ' Keep the action type set above
                objDomainSelectionInfo.ResetActionType = False
                ' the type of moniker - AD, WinNT or something else
                objDomainSelectionInfo.MonikerType = ReportConstants.MonikerType2.MonikerTypeGC

                ' Now, specify the created instance of 'Domain Selection Info' class to
                ' the 'Connection Manager' Module's 'Domain Selection Info' property.
                ' This property will inturn specify the 'Domain Selection Info' object 
                ' to the called 'Domain Selector' Module's property w/ the same name
                My.Forms.frmConnectionManager.DomainSelectionObject = objDomainSelectionInfo

                ' Show the Connection Manager Module
                If Not String.IsNullOrEmpty(mobjReportSelectionInfo.ConnectionObjectID) Then
                    ' An existing connection is preselected in the dialog, and its controller row
                    ' is highlighted.
                    objDomainSelectionInfo.ConnectionObjectID = mobjReportSelectionInfo.ConnectionObjectID
                    My.Forms.frmConnectionManager.AutoSelect = True
                    My.Forms.frmConnectionManager.ConnectionID = mobjReportSelectionInfo.ConnectionObjectID

                End If
                My.Forms.frmConnectionManager.SelectDCrowInGrid = mstrSelectedDcName
                My.Forms.frmConnectionManager.ShowDialog()

                ' After the call to the domain selector module, collect its output and store
                ' those values into the module level variables.

                My.Forms.frmConnectionManager = Nothing

                shtSelectedDomain = False

                ' Results are used only when the dialog was not canceled and reports a valid
                ' selection.
                If Not objDomainSelectionInfo.IsDialogCanceled Then
                    If objDomainSelectionInfo.IsDomainSelectionValid Then

                        ' store the 'Output' generated by the Domain Selector Module

                        If Not (mobjReportSelectionInfo.DomainSelectionInfoObject Is Nothing) Then
                            mobjReportSelectionInfo.DomainSelectionInfoObject = Nothing

                        End If

                        mobjReportSelectionInfo.DomainSelectionInfoObject = objDomainSelectionInfo

                        ' Comparisons ignore case, and LCase turns Nothing into an empty string.
                        ' With no prior connection, any non-empty chosen domain counts as a change
                        ' and creates a new connection.
                        If Not (LCase(mstrSelectedDomainName) = LCase(objDomainSelectionInfo.DomainName)) Then

                            shtSelectedDomain = True

                        ElseIf Not (LCase(mstrSelectedDcName) = LCase(objDomainSelectionInfo.DCName)) Then

                            shtSelectedDomain = True

                        ElseIf Not (LCase(mstrLocalUserName) = LCase(objDomainSelectionInfo.UserName)) Then

                            shtSelectedDomain = True

                        ElseIf Not (ashtConnectionOption = objDomainSelectionInfo.ConnectionOption) Then

                            shtSelectedDomain = True

                        End If

                        If shtSelectedDomain Then

                            ' The old connection is removed before a new one is initialised from
                            ' the selection, and the new ID and server are recorded on the
                            ' selection info.
                            ReportConstants.gobjConnectionMGR.RemoveConnection(strConnectionObjID)

                            ReportFunctions.InitializeConnectionObjectForCustomReport(objDomainSelectionInfo)
                            mobjReportSelectionInfo.ConnectionObjectID = objDomainSelectionInfo.ConnectionObjectID
                            mobjReportSelectionInfo.TargetServerName = objDomainSelectionInfo.DCName
                            mblnDCWasSelected = True

                        End If

                        ' Runs for every valid selection, changed or not, so the fields, the text
                        ' boxes and the naming-context query always reflect the dialog's latest
                        ' output.
                        mstrConnectionObjID = objDomainSelectionInfo.ConnectionObjectID

                        mstrSelectedDomainName = objDomainSelectionInfo.DomainName
                        mstrSelectedDcName = objDomainSelectionInfo.DCName
                        mstrLocalUserName = objDomainSelectionInfo.UserName
                        mstrLocalPassword = objDomainSelectionInfo.AuthInfo

                        ReportFunctions.GetDefaultNamingContext(mstrSelectedDcName, mstrLocalUserName, mstrLocalPassword, mstrBaseDN, varBaseDN)
                        txtServerName.Text = mstrSelectedDcName
                        txtDomainName.Text = mstrSelectedDomainName

                    End If
                End If

            End If

            ToggleButtonsNextButton()


        Catch exp As System.ExecutionEngineException
        Finally

            My.Forms.DomainSelectionForm = Nothing
            objDomainSelectionInfo = Nothing
            If Not IsNothing(varBaseDN) Then
                varBaseDN = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Opens the options dialog for the selected container's cached object, looked up by the row's
    ''' key (the lowercased DN), then rewrites that row's sub-container column from the object.
    ''' </summary>
    Private Sub cmdEditContainerOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditContainerOptions.Click
        On Error GoTo GoToEditContainerPropertiesError

        Dim objContainerInfo As EVRENOManager60.Support.ContainerInfo = Nothing
        Dim strContainerDN As String
        If lvwContainerList.Items.Count > 0 Then
            If lvwContainerList.SelectedItems.Count > 0 Then
                strContainerDN = lvwContainerList.SelectedItems(0).Name

                If Not (mobjColContainerInfoList Is Nothing) Then
                    If mobjColContainerInfoList.GetContainerInfoObject(strContainerDN, objContainerInfo) Then
                        My.Forms.ContainerOptionsForm.ContainerInfoObject = objContainerInfo
                        My.Forms.ContainerOptionsForm.ShowDialog()
                        My.Forms.ContainerOptionsForm = Nothing
                        UpdateContainerSettings(objContainerInfo)
                    End If

                End If

            End If
        End If
GoToEditContainerPropertiesExit:
        objContainerInfo = Nothing

        Exit Sub

GoToEditContainerPropertiesError:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmViewBuiltinReport", "cmdEditContainerOptions_Click", "")

        Resume GoToEditContainerPropertiesExit

    End Sub

    ''' <summary>
    ''' Moves the selected field one place down. The change flag is raised even when nothing was
    ''' selected.
    ''' </summary>
    Private Sub cmdMoveFieldDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMoveFieldDown.Click

        If lvwSelectedFields.Items.Count > 0 Then
            If lvwSelectedFields.SelectedItems.Count > 0 Then
                ReportFunctions.MoveField(lvwSelectedFields, ReportConstants.FieldMoveDirection.MoveFieldDown, lvwSelectedFields.SelectedItems(0).Index, False)
            End If
        End If

        mblnFieldSelectionChanged = True

    End Sub

    ''' <summary>
    ''' Moves the selected field one place up. Order in this list is the column order saved on
    ''' Finish.
    ''' </summary>
    Private Sub cmdMoveFieldUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMoveFieldUp.Click

        ' ##################################################################################################
        ' ######			Rearrange the order of the selected fields		############
        ' ##################################################################################################

        If lvwSelectedFields.Items.Count > 0 Then
            If lvwSelectedFields.SelectedItems.Count > 0 Then
                ReportFunctions.MoveField(lvwSelectedFields, ReportConstants.FieldMoveDirection.MoveFieldUP, lvwSelectedFields.SelectedItems(0).Index, False)
            End If
        End If

        mblnFieldSelectionChanged = True


    End Sub

    ''' <summary>
    ''' Removes the selected account and selects its neighbour. With 3 rows, removing index 2 leaves
    ''' 2 rows, so index 1 is selected. Removing index 0 selects the new index 0.
    ''' </summary>
    Private Sub cmdRemoveAccount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveAccount.Click
        Dim shtIndex As Short

        If lvwAccountList.Items.Count > 0 Then

            If lvwAccountList.SelectedItems.Count > 0 Then
                shtIndex = lvwAccountList.SelectedItems(0).Index
                lvwAccountList.Items.RemoveAt(shtIndex)
            End If

            If lvwAccountList.Items.Count > 0 Then
                If shtIndex <= lvwAccountList.Items.Count - 1 Then
                    lvwAccountList.Items(shtIndex).Selected = True
                    lvwAccountList.SelectedItems(0).EnsureVisible()
                ElseIf shtIndex > 0 Then
                    lvwAccountList.Items(shtIndex - 1).Selected = True
                    lvwAccountList.SelectedItems(0).EnsureVisible()
                End If
            End If

        End If
        If lvwAccountList.Items.Count > 0 Then
            cmdRemoveAccount.Enabled = True
        Else
            cmdRemoveAccount.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected container from the cache and the list using the same key, then
    ''' reselects the same way as account removal.
    ''' </summary>
    Private Sub cmdRemoveContainer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRemoveContainer.Click
        Dim shtIndex As Short
        If lvwContainerList.Items.Count > 0 Then
            If lvwContainerList.SelectedItems.Count > 0 Then
                If Not (mobjColContainerInfoList Is Nothing) Then
                    mobjColContainerInfoList.RemoveContainerInfo((lvwContainerList.SelectedItems(0).Name))
                End If
                shtIndex = lvwContainerList.SelectedItems(0).Index
                lvwContainerList.Items.RemoveAt(shtIndex)

                If shtIndex <= lvwContainerList.Items.Count - 1 Then
                    lvwContainerList.Items(shtIndex).Selected = True
                    lvwContainerList.SelectedItems(0).EnsureVisible()
                ElseIf shtIndex > 0 Then
                    lvwContainerList.Items(shtIndex - 1).Selected = True
                    lvwContainerList.SelectedItems(0).EnsureVisible()
                End If
            End If

        End If

        If lvwContainerList.Items.Count > 0 Then
            cmdRemoveContainer.Enabled = True
            cmdEditContainerOptions.Enabled = True
        Else
            cmdRemoveContainer.Enabled = False
            cmdEditContainerOptions.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the selected field to the available list near its default position. The two
    ''' mandatory fields are refused. Resume Next turns failed key lookups, which return Nothing,
    ''' into no-ops, and the Err.Clear calls isolate each lookup.
    ''' </summary>
    Private Sub cmdRemoveField_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveField.Click
        On Error Resume Next
        Dim shtAvailableCounter As Short
        Dim shtSelectedFieldIndex As Short 'index of selected field in selected fields.
        Dim shtAvailableindex As Short 'Index position of selected field in available fields.
        Dim shtAvailableIndexNext As Short
        Dim varAvailableItem As Object
        Dim strNextAvailableField As String
        Dim strPreviousAvailableField As String = String.Empty
        strNextAvailableField = String.Empty

        If Not lvwSelectedFields.Items.Count = 0 And lvwSelectedFields.SelectedItems.Count > 0 Then

            If lvwSelectedFields.SelectedItems.Item(0).Text = strMandatoryObjFieldName Then
                MsgBox(ReportFunctions.Quotes(strMandatoryObjFieldName) & " is a mandatory field and cannot be removed from the report.", vbExclamation, "EVRENO")
                Exit Sub

            End If

            If lvwSelectedFields.SelectedItems.Item(0).Text = strMandatoryNoFieldName Then
                MsgBox(ReportFunctions.Quotes(strMandatoryNoFieldName) & " is a mandatory field and cannot be removed from the report.", vbExclamation, "EVRENO")
                Exit Sub

            End If

            ' Finds the field's neighbours in the default order. A field not present in
            ' mcolFieldList is left where it is.
            If GetAvailableFieldName(mcolFieldList, lvwSelectedFields.SelectedItems.Item(0).Text, strPreviousAvailableField, strNextAvailableField, shtAvailableIndexNext) Then

                shtAvailableindex = 0

                Err.Clear()
                ' Prefers the index of the preceding default field if it is currently available. A
                ' result of 0 is treated the same as not found.
                If Not String.IsNullOrEmpty(strPreviousAvailableField) Then
                    shtAvailableindex = lvwAvailableFields.Items.Item(LCase(strPreviousAvailableField)).Index
                End If

                If shtAvailableindex = 0 Then

                    ' Otherwise it uses the following default field's index minus one, never going
                    ' below 0.
                    If Not String.IsNullOrEmpty(strNextAvailableField) Then
                        shtAvailableindex = lvwAvailableFields.Items.Item(LCase(strNextAvailableField)).Index
                        If shtAvailableindex > 0 Then
                            shtAvailableindex = shtAvailableindex - 1
                        End If

                    End If

                End If

                If shtAvailableindex = 0 Then


                    ' As a last resort it walks the default list backwards from just before the
                    ' field's own position and takes the index of the first field still available.
                    If shtAvailableIndexNext > 0 Then

                        For shtAvailableCounter = shtAvailableIndexNext - 1 To 0 Step -1

                            Err.Clear()
                            varAvailableItem = lvwAvailableFields.Items.Item(LCase(mcolFieldList(shtAvailableCounter)))

                            If Not IsNothing(varAvailableItem) Then
                                shtAvailableindex = varAvailableItem.Index

                                Exit For
                            End If
                        Next shtAvailableCounter
                    End If

                End If

                ReportFunctions.AddFieldToListView(lvwAvailableFields, lvwSelectedFields.SelectedItems.Item(0).Name, lvwSelectedFields.SelectedItems.Item(0).Text, shtAvailableindex, "", "")

                ' After removal, the item before the removed index is selected when that index is
                ' above 0, otherwise the item now at the removed index. Removing index 3 selects
                ' 2, and removing index 1 selects the item that moved into index 1.
                shtSelectedFieldIndex = lvwSelectedFields.SelectedItems.Item(0).Index
                lvwSelectedFields.Items.RemoveAt(shtSelectedFieldIndex) 'manipulating the selected fields
                If Not (lvwSelectedFields.Items.Count = 0) Then

                    If (shtSelectedFieldIndex - 1) > 0 And (shtSelectedFieldIndex - 1) <= lvwSelectedFields.Items.Count Then

                        lvwSelectedFields.Items.Item(shtSelectedFieldIndex - 1).Selected = True
                        lvwSelectedFields.SelectedItems.Item(0).EnsureVisible()

                    Else
                        lvwSelectedFields.Items.Item(shtSelectedFieldIndex).Selected = True
                        lvwSelectedFields.SelectedItems.Item(0).EnsureVisible()

                    End If

                End If

            End If

        End If

        ToggleButtonsAddRemoveFields(False)
        ToggleButtonsNextButton()

        varAvailableItem = Nothing

        mblnFieldSelectionChanged = True


    End Sub

    ''' <summary>
    ''' True disables all four field buttons. False enables Add while fields are available, and
    ''' Remove and Move while fields are selected.
    ''' </summary>
    Private Sub ToggleButtonsAddRemoveFields(Optional ByVal blnOption As Boolean = False)
        If blnOption Then
            cmdAddField.Enabled = False
            cmdRemoveField.Enabled = False
            cmdMoveFieldUp.Enabled = False
            cmdMoveFieldDown.Enabled = False
        Else

            cmdAddField.Enabled = lvwAvailableFields.Items.Count > 0
            cmdRemoveField.Enabled = lvwSelectedFields.Items.Count > 0
            cmdMoveFieldDown.Enabled = lvwSelectedFields.Items.Count > 0
            cmdMoveFieldUp.Enabled = lvwSelectedFields.Items.Count > 0
        End If

    End Sub

    ''' <summary>
    ''' Looks the name up as a lowercased key, matching how every list in this form keys its items.
    ''' An empty name, or a lookup that fails, returns False.
    ''' </summary>
    Public Function ListItemPresent(ByRef objListView As ListView, ByVal strItemName As String) As Boolean

        ' ###################################################################################################
        ' ########	Checks if an item is present in the ListView.			#######
        ' #################################################################################################
        Dim objTempListItem As ListViewItem
        On Error Resume Next
        If Not String.IsNullOrEmpty(strItemName) Then

            Err.Clear()
            objTempListItem = objListView.Items.Item(LCase(strItemName))
            If IsNothing(objTempListItem) = False Then
                ListItemPresent = True
            End If

        End If

    End Function

    ''' <summary>
    ''' Scans the default list for the field, ignoring case. It returns True when found, along with
    ''' the names before and after it and the field's own index (or -1 when absent). Any error
    ''' returns False.
    ''' </summary>
    Private Function GetAvailableFieldName(ByRef colFieldList As Object, ByVal strSelectedFieldName As String, ByRef strPreviousName As String, ByRef strNextName As String, ByRef shtNextIndex As Short) As Boolean

        Dim shtIndex As Short
        Dim blnFieldFound As Boolean
        Dim shtFieldListCounter As Short

        On Error GoTo GoToGetNextItemError


        blnFieldFound = False

        strPreviousName = String.Empty
        strNextName = String.Empty

        shtNextIndex = -1

        If Not IsNothing(colFieldList) And Not String.IsNullOrEmpty(strSelectedFieldName) Then

            For shtFieldListCounter = 0 To UBound(colFieldList)

                If LCase(CStr(colFieldList(shtFieldListCounter))) <> LCase(strSelectedFieldName) Then
                    ' shtIndex trails the match by one, but it starts at 0 and is only accepted
                    ' when above 0. For [A, B, C, D] and "C", the previous name is B and the next
                    ' is D; for "B" or "A", the previous name stays empty.
                    shtIndex = shtFieldListCounter
                Else
                    blnFieldFound = True
                    Exit For
                End If
            Next shtFieldListCounter
        End If

        If blnFieldFound Then

            If shtIndex > 0 Then
                strPreviousName = CStr(colFieldList(shtIndex))
            End If

            ' The reported index is the matched position itself, which the caller uses as the
            ' start for its backward search.
            shtNextIndex = shtFieldListCounter
            shtFieldListCounter = shtFieldListCounter + 1

            If shtFieldListCounter <= UBound(colFieldList) Then
                strNextName = CStr(colFieldList(shtFieldListCounter))
            End If

        End If


        GetAvailableFieldName = blnFieldFound

        Exit Function


GoToGetNextItemError:

    End Function

    ''' <summary>
    ''' Classifies the ticked object classes. The flag adds 1 if any ticked class is one of the five
    ''' container types and 2 if any other class is ticked, giving 0 to 3. The return value is True
    ''' when at least one container type is ticked.
    ''' </summary>
    Private Function EnhancedObjectSelection(ByRef shtScanType As Short) As Boolean
        Dim blnIsContainerScan As Boolean = False
        Dim shtContainerCount As Short = 0
        Dim intNodeCounter As Short
        Dim shtOtherObjectsCount As Short = 0
        Dim strADClass As String

        For intNodeCounter = 0 To tvwADObjects.Nodes.Count - 1
            If tvwADObjects.Nodes.Item(intNodeCounter).Checked Then

                strADClass = tvwADObjects.Nodes.Item(intNodeCounter).Name
                Select Case strADClass

                    ' Node keys are lowercased class names, so these literals are lowercased
                    ' before comparing.
                    Case LCase("OrganizationalUnit"), LCase("ComputerAccount"), LCase("User"), LCase("Group"), LCase("Contact")

                        shtContainerCount = 1
                        blnIsContainerScan = True

                    Case Else
                        shtOtherObjectsCount = 2

                End Select

            End If
        Next

        shtScanType = shtContainerCount + shtOtherObjectsCount

        Return blnIsContainerScan

    End Function

    ''' <summary>
    ''' Finds the row by the lowercased DN and writes "True" or "False" into its second column,
    ''' inserting that sub-item if the row lacks it. List painting is suspended during the update.
    ''' </summary>
    Private Sub UpdateContainerSettings(ByRef objContainerInfo As EVRENOManager60.Support.ContainerInfo)
        On Error GoTo GoToUpdateContainerSettingsError
        Dim objListItem As ListViewItem

        Dim hWND As IntPtr

        hWND = lvwContainerList.Handle()
        ReportConstants.LockWindowUpdate(hWND.ToInt32())

        objListItem = lvwContainerList.Items(LCase(objContainerInfo.DistinguishedName))

        If Not objListItem Is Nothing Then
            If objContainerInfo.IncludeSubContainers Then
                If objListItem.SubItems.Count > 1 Then
                    objListItem.SubItems(1).Text = "True"
                Else
                    objListItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, "True"))
                End If
            Else
                If objListItem.SubItems.Count > 1 Then
                    objListItem.SubItems(1).Text = "False"
                Else
                    objListItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, "False"))
                End If
            End If
        End If

GoToUpdateContainerSettingsExit:
        ReportConstants.LockWindowUpdate(0)
        Exit Sub
GoToUpdateContainerSettingsError:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmViewBuiltinReport", "UpdateContainerSettings", "")
        Resume GoToUpdateContainerSettingsExit

    End Sub

    ''' <summary>
    ''' Adds a row keyed by the lowercased DN, showing the DN and its sub-container flag. This key
    ''' is the one every later lookup and removal uses.
    ''' </summary>
    Private Sub AddContainerInfo(ByRef objContainerInfo As EVRENOManager60.Support.ContainerInfo)
        On Error GoTo GoToAddContainerInfoError
        Dim objListItem As ListViewItem

        Dim hWND As IntPtr

        hWND = lvwContainerList.Handle()
        ReportConstants.LockWindowUpdate(hWND.ToInt32())

        objListItem = lvwContainerList.Items.Add(LCase(objContainerInfo.DistinguishedName), objContainerInfo.DistinguishedName, "")

        If objContainerInfo.IncludeSubContainers Then
            objListItem.SubItems.Add("True")

        Else
            objListItem.SubItems.Add("False")

        End If


GoToAddContainerInfoExit:
        ReportConstants.LockWindowUpdate(0)
        Exit Sub
GoToAddContainerInfoError:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmViewBuiltinReport", "AddContainerInfo", "")
        Resume GoToAddContainerInfoExit

    End Sub

    ''' <summary>
    ''' Reacts only to user ticks. Programmatic changes arrive with TreeViewAction.Unknown and
    ''' return early, which stops SelectedAllObjects from re-entering this logic.
    ''' </summary>
    Private Sub tvwADObjects_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwADObjects.AfterCheck
        Dim objNode As TreeNode
        objNode = e.Node

        If e.Action = TreeViewAction.Unknown Then
            Exit Sub
        End If

        tvwADObjects.SelectedNode = e.Node
        tvwADObjects.Refresh()

        ' Any manual tick clears Select All. Its handler then runs, and unless exactly 11 nodes
        ' are checked, it leaves the ticks alone.
        If chkSelectAllObjects.Checked Then
            chkSelectAllObjects.Checked = False
        End If

        ToggleButtonsNextButton()
        mblnObjectSelectionChanged = True
        mblnDomainControllerChanged = False

    End Sub


    ''' <summary>
    ''' Fills the eight filter operators and selects "=". cmdAddAccount_Click applies account-name
    ''' validation only to "=" and "&lt;&gt;".
    ''' </summary>
    Private Sub LoadOperatorCombo()

        ' ###############################################################################################
        ' ##############	ADD Including Operators for the listview			##########################
        ' ###############################################################################################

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
    ''' Joins the keys of ticked top-level nodes with commas, then splits them back into an array,
    ''' dropping empty entries, and stores it. For nodes a, b, c with only a ticked, the text "a,"
    ''' becomes ["a"]. With nothing ticked, the stored value is left as it was.
    ''' </summary>
    Private Function SaveBRSecurityReportObjectList(ByRef objTreeview As TreeView) As Boolean
        Dim udtADClass() As String = Nothing
        Dim strArrayADClass() As Char = New Char() {","c}
        Dim strClassTypes As String = String.Empty
        Dim intCounter As Short

        Try

            For intCounter = 0 To objTreeview.Nodes.Count - 1

                If objTreeview.Nodes.Item(intCounter).Checked Then

                    strClassTypes = strClassTypes & objTreeview.Nodes.Item(intCounter).Name

                    If Not String.IsNullOrEmpty(strClassTypes) And intCounter < objTreeview.Nodes.Count - 1 Then
                        strClassTypes = strClassTypes & ","
                    End If

                End If

            Next intCounter

            If Not String.IsNullOrEmpty(strClassTypes) Then
                udtADClass = strClassTypes.Split(strArrayADClass, StringSplitOptions.RemoveEmptyEntries)
                mobjReportSelectionInfo.ADObjectName = udtADClass
            End If

            Return True


        Catch exp As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmViewBuiltinReport", "SaveBRSecurityReportObjectList", "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Copies the selected fields' texts in display order, which becomes the report's column order.
    ''' An empty list leaves the stored field names unchanged, although Next already requires
    ''' "Object Name".
    ''' </summary>
    Private Function SaveBRSecurityReportFieldDetails(ByRef objListView As ListView) As Boolean
        Dim intCounter As Short
        Dim strFieldName() As String = Nothing
        Dim strListViewItem As String = String.Empty

        Try

            If objListView.Items.Count > 0 Then
                ReDim strFieldName(objListView.Items.Count - 1)
            End If

            For intCounter = 0 To objListView.Items.Count - 1
                strFieldName(intCounter) = objListView.Items.Item(intCounter).Text

            Next intCounter

            If objListView.Items.Count > 0 Then
                mobjReportSelectionInfo.FieldName = strFieldName
            End If


            Return True

        Catch exp As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmViewBuiltinReport", "SaveBRSecurityReportFieldDetails", "")
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Stores the controller, the domain and the 0/1 scan option on the selection info.
    ''' </summary>
    Private Function SaveBRSecurityReportDomainScanOption(ByVal strDomainName As String, ByVal strDCName As String, ByVal iscanOption As Short) As Boolean
        Try

            mobjReportSelectionInfo.HostName = strDCName
            mobjReportSelectionInfo.DomainName = strDomainName
            mobjReportSelectionInfo.DomainScanOption = iscanOption

            Return True
        Catch exp As Exception

            StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmViewBuiltinReport", "SaveBRSecurityReportDomainScanOption", "")
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Converts the 1-based container collection into three parallel 0-based arrays: DNs, a subtree
    ''' or base level, and a 1/0 include flag. An empty collection stores Nothing in all three and
    ''' returns True, while a Nothing collection returns False.
    ''' </summary>
    Public Function SaveBRSecurityReportContainerList(ByRef colContainerInfoList As Collection) As Boolean
        Dim intCOunter As Integer
        Dim objContainerInfo As EVRENOManager60.Support.ContainerInfo

        Dim varContainerDNList As Object = Nothing
        Dim varContainerLevelList As Object = Nothing
        Dim varIncludeSubContainerList As Object = Nothing

        Try

            If Not (colContainerInfoList Is Nothing) Then

                If colContainerInfoList.Count > 0 Then
                    ReDim varContainerDNList(colContainerInfoList.Count - 1)
                    ReDim varContainerLevelList(colContainerInfoList.Count - 1)
                    ReDim varIncludeSubContainerList(colContainerInfoList.Count - 1)

                End If

                For intCOunter = 1 To colContainerInfoList.Count
                    objContainerInfo = CType(colContainerInfoList.Item(intCOunter), EVRENOManager60.Support.ContainerInfo)
                    varContainerDNList(intCOunter - 1) = objContainerInfo.DistinguishedName

                    If objContainerInfo.IncludeSubContainers Then
                        varContainerLevelList(intCOunter - 1) = ReportConstants.ContainerLevel.ContainerLevelSubTree
                        varIncludeSubContainerList(intCOunter - 1) = 1
                    Else
                        varContainerLevelList(intCOunter - 1) = ReportConstants.ContainerLevel.ContainerLevelBase
                        varIncludeSubContainerList(intCOunter - 1) = 0

                    End If

                Next intCOunter
                mobjReportSelectionInfo.ContainerDN = varContainerDNList
                mobjReportSelectionInfo.ContainerLevel = varContainerLevelList
                mobjReportSelectionInfo.IncludeSubContainers = varIncludeSubContainerList
                Return True
            End If


        Catch exp As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmViewBuiltinReport", "SaveBRSecurityReportContainerList ", "")
            Return False

        End Try

    End Function


    ''' <summary>
    ''' Stores each filter row's full text, operator included, in list order. An empty list returns
    ''' True without touching the stored account names.
    ''' </summary>
    Private Function SaveBRSecurityReportAccountList(ByRef objListView As ListView) As Boolean

        Dim intCounter As Integer
        Dim varAccountNameList As Object = Nothing

        Try


            If objListView.Items.Count > 0 Then
                ReDim varAccountNameList(objListView.Items.Count - 1)
            End If

            For intCounter = 0 To objListView.Items.Count - 1

                varAccountNameList(intCounter) = objListView.Items.Item(intCounter).Text

            Next intCounter

            If objListView.Items.Count > 0 Then
                mobjReportSelectionInfo.AccountName = varAccountNameList
            End If

            Return True


        Catch exp As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmViewBuiltinReport", "SaveBRSecurrityReportAccountList", "")
            Return False
        End Try

    End Function

#End Region

End Class
End Namespace
