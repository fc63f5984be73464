' Runs a two-step wizard dialog for forest-wide reports. In the first step the user picks a report
' from a category tree, and in the second a Global Catalog domain controller. The choice is
' written into a caller-supplied ReportSelectionInfo. Load builds the tree and then calls
' cmdNext_Click once, which moves from step 0 to step 1. Next and Back change mintCurrentStepNo,
' ToggleFrames shows the matching frame, and on the last step Next is relabelled Finish. On Finish
' the connection is checked if none was picked here, the selected node's details are copied into
' the info object and the form closes.
Option Strict Off
Option Explicit On
Namespace Reporting
Friend Class ForestReportsWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Step count used for the "Step n of m" label. ToggleFrames relabels Next as "&amp;Finish"
    ''' once the current step equals this value.
    ''' </summary>
    Private Const MAXSTEPS As Short = 2
    Private Const STEP1TITLE As String = ": Report Selection"
    Private Const STEP2TITLE As String = ": Domain Controller Selection"
    Private Const STEP1DESC As String = "This window shows the list of reports, arranged in a hierarchy, that can be generated across domains in a forest. Select any report from the list to proceed."
    Private Const STEP2DESC As String = "Select a domain controller that holds the Global Catalog for which you would like to generate the report. Click 'Select' button to specify a domain controller."
    ''' <summary>
    ''' Guards the Activated handler so the pre-selection logic runs only on the first activation
    ''' and not each time the form regains focus.
    ''' </summary>
    Private mblnDialogAlreadyShown As Boolean
    Private mintMaxNoOfSteps As Short
    Private mintCurrentStepNo As Short
    Private mblnOneTimeProfileUsed As Boolean
    ''' <summary>
    ''' Caller-owned result object. It must be assigned before the form loads, because Load,
    ''' cmdConnecttoServer_Click and the Finish path use it without a null check.
    ''' </summary>
    Private mobjReportSelectionInfoObject As ReportSelectionInfo
    ''' <summary>
    ''' Set when the user picks a valid connection through the server selection dialog. On Finish
    ''' this skips the Global Catalog check, since that connection was already validated there.
    ''' </summary>
    Private mblnConnectionObjectCreated As Boolean
    ''' <summary>
    ''' Node key to pre-select on first activation. It is matched against tree node keys anywhere in
    ''' the hierarchy.
    ''' </summary>
    Private mstrReportProgIDToSelected As String

    Public WriteOnly Property ReportSelectionInfoObject() As ReportSelectionInfo
        Set(value As ReportSelectionInfo)
            mobjReportSelectionInfoObject = value
        End Set
    End Property

    Public WriteOnly Property ActionPaneNodeKey As String
        Set(value As String)
            mstrReportProgIDToSelected = value
        End Set
    End Property

    ''' <summary>
    ''' Steps back without going below 1. The Next caption is reset because the last step may have
    ''' turned it into "&amp;Finish", and ToggleFrames checks that caption to decide whether to
    ''' finish.
    ''' </summary>
    Private Sub cmdBack_Click(sender As Object, e As System.EventArgs) Handles cmdBack.Click
        If mintCurrentStepNo > 1 Then
            mintCurrentStepNo = mintCurrentStepNo - 1
        End If
        lblInfo.Text = "Step " & CStr(mintCurrentStepNo) & " of " & CStr(mintMaxNoOfSteps)
        cmdNext.Text = "&Next>"
        EnableDisableMoveNextButton()
        ToggleFrames()

    End Sub

    ''' <summary>
    ''' Flags the result as canceled only when an info object exists. Load has already set the flag
    ''' to True, so closing through the title bar also reports a cancel.
    ''' </summary>
    Private Sub cmdClose_Click(sender As Object, e As System.EventArgs) Handles cmdClose.Click
        If Not mobjReportSelectionInfoObject Is Nothing Then
            mobjReportSelectionInfoObject.IsDialogCanceled = True
        End If

        Me.Close()
    End Sub

    ''' <summary>
    ''' Fills the tree with one top-level node per category returned by
    ''' GetActiveDirectoryObjectNames. Each category node is keyed by its class name and its image
    ''' key is the lowercase category name. Under it goes one child per report, and every child gets
    ''' strProgID as its image key. Load passes "report", which is the image key
    ''' EnableDisableMoveNextButton looks for. So only report nodes, never category nodes, can
    ''' enable Next.
    ''' </summary>
    Private Sub CreateListView(dwFilterBy As ReportConstants.ReportListFilter, ByRef ctlTreeView As System.Windows.Forms.TreeView, ByVal strProgID As String)
        On Error GoTo ErrHandler

        Dim strReportsList() As String = Nothing
        Dim intCount As Short
        Dim oNode As Windows.Forms.TreeNode
        Dim I As Short
        Dim objADObjBase As Object = Nothing
        Dim strProgIDClassName As String
        Dim objADObject As Object
        Dim ReportsTabList() As String = Nothing
        Dim strReportName As String
        Dim strReportID As String
        Dim intIDStartPos As Short

        ' The image list is set before the nodes are added, so their image keys resolve.
        ctlTreeView.ImageList = My.Forms.MainForm.img16by16
        ctlTreeView.Nodes.Clear()
        objADObjBase = New EVRENOManager60.ADObjectInfoBase
        strReportsList = objADObjBase.GetActiveDirectoryObjectNames(dwFilterBy)

        If IsNothing(strReportsList) = False Then
            For intCount = 0 To UBound(strReportsList)
                ' Maps the category display name to the class name used both as the node key and
                ' to create the object that lists its reports.
                strProgIDClassName = ReportFunctions.GetProgIDClassNameForTab(strReportsList(intCount))

                'Add the report category
                oNode = ctlTreeView.Nodes.Add(strProgIDClassName, strReportsList(intCount), LCase(strReportsList(intCount)), LCase(strReportsList(intCount)))

                objADObject = ReportFunctions.CreateAppropriteClassObject(strProgIDClassName)

                ' Each entry is expected as "name;id", split at the first semicolon. For example,
                ' "Group Members;G7" gives the text "Group Members" and the key "G7". An entry
                ' without a semicolon makes InStr return 0, so Mid gets a length of -1 and raises.
                ' The error handler then logs it and stops filling the tree.
                ReportsTabList = objADObject.GetTabNames(dwFilterBy)

                For I = 0 To UBound(ReportsTabList)
                    intIDStartPos = InStr(ReportsTabList(I), ";")
                    strReportName = Mid(ReportsTabList(I), 1, intIDStartPos - 1)
                    strReportID = Mid(ReportsTabList(I), intIDStartPos + 1)

                    'Add each report within the report category
                    ctlTreeView.Nodes.Find(oNode.Name, True)(0).Nodes.Add(strReportID, Trim(strReportName), strProgID, strProgID)
                Next I

                objADObject = Nothing

                If IsNothing(ReportsTabList) = False Then
                    ReportsTabList = Nothing
                End If

            Next intCount
        End If

        ' For the forest report list every category is expanded, so all reports are visible at
        ' once.
        If dwFilterBy = ReportConstants.ReportListFilter.ListForObjectBasedForestReports Then
            For Each oNode In ctlTreeView.Nodes
                oNode.Expand()
            Next
        End If

        ' With fewer than two categories, Nodes(1) raises. The error is logged and the first node
        ' is left unselected.
        ctlTreeView.Nodes(1).Expand()
        ctlTreeView.SelectedNode = ctlTreeView.Nodes(0)

' Common exit for both success and error. It releases the object references and arrays.
ExitThisSub:
        objADObjBase = Nothing

        objADObject = Nothing

        If IsNothing(strReportsList) = False Then
            strReportsList = Nothing
        End If

        If IsNothing(ReportsTabList) = False Then
            ReportsTabList = Nothing
        End If
        Exit Sub

ErrHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "LoadForestReports", "")
        Resume ExitThisSub

    End Sub

    ''' <summary>
    ''' Recomputes whether Next may be pressed for the current step. Step 0 and any other step value
    ''' leave the button as it is.
    ''' </summary>
    Private Sub EnableDisableMoveNextButton()

        Select Case mintCurrentStepNo
            Case 1
                Dim blnEnable As Boolean

                ' In step 1, Next is enabled only when the selected node carries the "report"
                ' image key, so a selected category keeps it disabled.
                If Me.tvwReports.Nodes.Count > 0 Then
                    If Not Me.tvwReports.SelectedNode Is Nothing Then
                        If Me.tvwReports.SelectedNode.ImageKey = "report" Then
                            blnEnable = True
                        End If
                    End If
                End If

                cmdNext.Enabled = blnEnable

            Case 2
                Dim blnEnable As Boolean

                blnEnable = False

                ' In step 2 any non-blank server name enables Next. Whitespace alone does not
                ' count because of the Trim.
                If Not Len(Trim(txtServerName.Text)) = 0 Then
                    blnEnable = True
                End If

                cmdNext.Enabled = blnEnable

        End Select

    End Sub

    ''' <summary>
    ''' Only steps 1 and 2 change the header. At step 0, during Load, the label keeps whatever text
    ''' it already has.
    ''' </summary>
    Private Sub ReportSelectionWizardSetHeaderText()
        If mintCurrentStepNo = 1 Then
            lblAction.Text = STEP1TITLE
        ElseIf mintCurrentStepNo = 2 Then
            lblAction.Text = STEP2TITLE
        End If
    End Sub

    Private Sub ReportSelectionWizardSetHeaderDescriptionText()

        If mintCurrentStepNo = 1 Then
            lblDescription.Text = STEP1DESC
        ElseIf mintCurrentStepNo = 2 Then
            lblDescription.Text = STEP2DESC
        End If

    End Sub

    ''' <summary>
    ''' Collapsing a node makes it the selection. A report selected inside that branch is therefore
    ''' replaced by its category, and Next is re-evaluated, which disables it.
    ''' </summary>
    Private Sub TreeView1_AfterCollapse(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles tvwReports.AfterCollapse
        Dim pNode As TreeNode

        pNode = e.Node
        Me.tvwReports.SelectedNode = pNode
        EnableDisableMoveNextButton()

    End Sub

    Private Sub TreeView1_AfterSelect(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles tvwReports.AfterSelect
        EnableDisableMoveNextButton()
    End Sub

    ''' <summary>
    ''' Shows the frame for the current step, or completes the wizard when Next reads "&amp;Finish".
    ''' Redraw of the form is frozen while frames switch, and LockWindowUpdate(0) releases it on
    ''' every exit path.
    ''' </summary>
    Private Sub ToggleFrames()

        On Error GoTo ErrorHandler

        Dim wLngLWUHDC As Integer
        Dim strGCRootServerName As String
        Dim objConnectionObject As ReportPropertyStore = Nothing
        Dim objADOCmd As Object = Nothing
        Dim strCnxObjID As String
        Dim strUserName As String
        Dim strPassword As String

        wLngLWUHDC = Me.Handle.ToInt32
        ReportConstants.LockWindowUpdate(wLngLWUHDC)

        ReportSelectionWizardSetHeaderText()
        ReportSelectionWizardSetHeaderDescriptionText()

        ' Both frames are hidden first, so exactly the frame for the current step ends up visible.
        Me.fraReportSelection.Visible = False
        Me.fraServerSelection.Visible = False

        If cmdNext.Text = "&Finish" Then
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' Runs only when no connection was chosen in this dialog. In that case an existing
            ' connection from the info object must be confirmed to reach a Global Catalog server
            ' before the report can be generated.
            If Not mblnConnectionObjectCreated Then
                'The actual connection object create by this dialog will be used
                If Not String.IsNullOrEmpty(mobjReportSelectionInfoObject.ConnectionObjectID) Then
                    strCnxObjID = mobjReportSelectionInfoObject.ConnectionObjectID

                    If ReportConstants.gobjConnectionMGR.GetConnectionObject(strCnxObjID, objConnectionObject) Then
                        strGCRootServerName = CStr(objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName))
                        strUserName = CStr(objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName))
                        strPassword = CStr(objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword))

                        ' On failure objADOCmd holds the error details, and element 1 is shown to
                        ' the user. The wizard stays on the server frame, opens the server
                        ' selection dialog right away and returns without closing. The Next
                        ' caption stays "&Finish".
                        If Not ReportFunctions.IsComputerAGlobalCatalogServer(strGCRootServerName, strUserName, strPassword, objADOCmd) Then
                            Me.fraServerSelection.Visible = True
                            Cursor.Current = Cursors.Default

                            ReportConstants.LockWindowUpdate(0)

                            MsgBox("The following error occurred connecting to " & ReportFunctions.Quotes(strGCRootServerName) & vbNewLine & _
                            objADOCmd(1) & vbNewLine & _
                            vbNewLine & _
                            "Please specify a domain controller that holds the Global Catalog.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "EVRENO")

                            cmdConnecttoServer_Click(cmdConnecttoServer, New System.EventArgs())
                            Exit Sub
                        End If

                        objConnectionObject = Nothing
                    End If
                End If
            End If

            wLngLWUHDC = Me.Handle.ToInt32
            ReportConstants.LockWindowUpdate(wLngLWUHDC)

            ' Report fields are copied only when a report node is selected. The parent category
            ' supplies the display name and class name, and the node key becomes the report ID.
            If Not mobjReportSelectionInfoObject Is Nothing Then
                If Not tvwReports.SelectedNode Is Nothing Then
                    If Me.tvwReports.SelectedNode.ImageKey = "report" Then
                        mobjReportSelectionInfoObject.CustomReportName = tvwReports.SelectedNode.Text
                        mobjReportSelectionInfoObject.ADObjectDisplayName = tvwReports.SelectedNode.Parent.Text
                        mobjReportSelectionInfoObject.ADObjectClassName = tvwReports.SelectedNode.Parent.Name
                        mobjReportSelectionInfoObject.TargetServerName = Trim(txtServerName.Text)
                        mobjReportSelectionInfoObject.ReportID = tvwReports.SelectedNode.Name
                    End If
                End If
            End If

            ReportConstants.LockWindowUpdate(0)

            ' Cleared only here, so any other way of closing leaves the result marked as canceled.
            mobjReportSelectionInfoObject.IsDialogCanceled = False
            Cursor.Current = System.Windows.Forms.Cursors.Default

            Me.Close()
            Exit Sub
        Else 'We are moving between the next/back screens
            Select Case mintCurrentStepNo
                Case 1
                    ' Back is disabled on the first screen even though cmdNext_Click has just
                    ' enabled it.
                    cmdBack.Enabled = False 'Disable back button at the first option screen
                    Me.fraReportSelection.Visible = True
                    EnableDisableMoveNextButton()

                Case 2
                    If Not mobjReportSelectionInfoObject Is Nothing Then
                        ' Pre-fills the server name from the info object, which may hold a server
                        ' from an earlier run or from the connection chosen here.
                        txtServerName.Text = mobjReportSelectionInfoObject.TargetServerName
                    End If

                    Me.fraServerSelection.Visible = True

                    If txtServerName.Enabled And txtServerName.Visible Then
                        txtServerName.Focus()
                    End If

                    EnableDisableMoveNextButton()

                Case Else

            End Select
        End If

' Reached after stepping and, through Resume, after a logged error. It relabels Next as Finish on
' the last step, for example at step 2 of 2.
FinishToggle:
        If mintCurrentStepNo = mintMaxNoOfSteps Then
            cmdNext.Text = "&Finish"
        End If

        Cursor.Current = Cursors.Default
        ReportConstants.LockWindowUpdate(0)

        Exit Sub

ErrorHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmViewCustomReportsWizard", "ToggleFramesError", "")
        Resume FinishToggle

    End Sub

    ''' <summary>
    ''' Opens the connection manager dialog in domain-controller validation mode for the Global
    ''' Catalog. The current connection, if any, is pre-selected. Afterwards the code decides
    ''' whether the chosen connection differs from the existing one.
    ''' </summary>
    Private Sub cmdConnecttoServer_Click(sender As Object, e As System.EventArgs) Handles cmdConnecttoServer.Click
        Dim objDomainSelection As DomainSelectionInfo
        Dim strNewServerName As String
        Dim strOldServerName As String
        Dim strOldUserName As String
        Dim eCnxOptionOld As ConnectionManager.ConnectionOption
        Dim blnDetailsChanged As Boolean
        Dim ediDCNameInputOptionOld As DomainSelectionInfo.DcNameInputOption
        Dim objSelDomForm As New frmConnectionManager
        Dim strCnxObjID As String

        strOldServerName = ""
        strNewServerName = ""
        strOldUserName = ""
        strCnxObjID = ""

        Dim objConnectionObject As ReportPropertyStore = Nothing

        ' Captures the existing connection's domain, DC, user and option values, which are
        ' compared with the new choice below. Without a stored connection ID these stay empty or
        ' default, so any valid choice differs.
        If Not String.IsNullOrEmpty(mobjReportSelectionInfoObject.ConnectionObjectID) Then
            strCnxObjID = mobjReportSelectionInfoObject.ConnectionObjectID

            If ReportConstants.gobjConnectionMGR.GetConnectionObject(strCnxObjID, objConnectionObject) Then
                strOldServerName = CStr(objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName))
                strNewServerName = CStr(objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName))
                strOldUserName = CStr(objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName))
                eCnxOptionOld = CType(objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption), ConnectionManager.ConnectionOption)
                ediDCNameInputOptionOld = CType(objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCNameInputOption), DomainSelectionInfo.DcNameInputOption)

                objConnectionObject = Nothing
            End If
        End If

        objDomainSelection = New DomainSelectionInfo()

        If Not objDomainSelection Is Nothing Then
            'Create Domain Selection Object
            objDomainSelection.ActionToPerform = DomainSelectionInfo.DomainSelectionAction.ActionTypeGetNETBIOSNameAndValidateDC
            objDomainSelection.ResetActionType = False
            objDomainSelection.MonikerType = ReportConstants.MonikerType2.MonikerTypeGC

            objSelDomForm.DomainSelectionObject = objDomainSelection

            If Not String.IsNullOrEmpty(mobjReportSelectionInfoObject.ConnectionObjectID) Then
                objDomainSelection.ConnectionObjectID = mobjReportSelectionInfoObject.ConnectionObjectID
                objSelDomForm.AutoSelect = True
                objSelDomForm.ConnectionID = mobjReportSelectionInfoObject.ConnectionObjectID
            End If

            ' Highlights the row of the currently used domain controller in the dialog's grid.
            objSelDomForm.SelectDCrowInGrid = strNewServerName

            ' Removes the configuration pages that do not apply to picking a domain controller.
            ' Each is located by its node key.
            objSelDomForm.TvwADReportConfiguration.Nodes.Remove(objSelDomForm.TvwADReportConfiguration.Nodes("AzureADReport"))
            objSelDomForm.TvwADReportConfiguration.Nodes.Remove(objSelDomForm.TvwADReportConfiguration.Nodes("EMailSettings"))
            objSelDomForm.TvwADReportConfiguration.Nodes.Remove(objSelDomForm.TvwADReportConfiguration.Nodes("ProfileManager"))

            ' The dialog is modal, so its results are read from objDomainSelection only after it
            ' closes.
            objSelDomForm.ShowDialog()
            'Explicitly unload
            objSelDomForm.Dispose()
            objSelDomForm = Nothing

            blnDetailsChanged = False

            If Not objDomainSelection.IsDialogCanceled Then
                'Check if there is any valid selection
                If objDomainSelection.IsDomainSelectionValid Then
                    ' Marked even when nothing changed, so Finish will not re-check the Global
                    ' Catalog for this connection.
                    mblnConnectionObjectCreated = True

                    txtServerName.Text = objDomainSelection.DCName

                    If Not mobjReportSelectionInfoObject Is Nothing Then
                        If Not mobjReportSelectionInfoObject.DomainSelectionInfoObject Is Nothing Then
                            mobjReportSelectionInfoObject.DomainSelectionInfoObject = Nothing
                        End If

                        mobjReportSelectionInfoObject.DomainSelectionInfoObject = objDomainSelection

                        ' Names are compared case-insensitively and option values exactly. The
                        ' first difference found is enough to rebuild the connection.
                        If LCase(strOldServerName) <> LCase(objDomainSelection.DomainName) Then
                            blnDetailsChanged = True
                        ElseIf LCase(strNewServerName) <> LCase(objDomainSelection.DCName) Then
                            blnDetailsChanged = True
                        ElseIf LCase(strOldUserName) <> LCase(objDomainSelection.UserName) Then
                            blnDetailsChanged = True
                        ElseIf eCnxOptionOld <> objDomainSelection.ConnectionOption Then
                            blnDetailsChanged = True
                        ElseIf ediDCNameInputOptionOld <> objDomainSelection.DCInputOption Then
                            blnDetailsChanged = True
                        End If
                    End If

                    If blnDetailsChanged Then
                        ' The old connection is removed by ID before a new connection object is
                        ' created from the selection. Its ID and DC are then stored so Finish and
                        ' later report generation use it.
                        ReportConstants.gobjConnectionMGR.RemoveConnection(strCnxObjID)
                        ReportFunctions.InitializeConnectionObjectForCustomReport(objDomainSelection)
                        mobjReportSelectionInfoObject.ConnectionObjectID = objDomainSelection.ConnectionObjectID
                        mobjReportSelectionInfoObject.TargetServerName = objDomainSelection.DCName
                        'Set this to true so that the new chosen connection object can be used to generate the report.
                        mblnConnectionObjectCreated = True
                    End If
                End If
            End If
        End If

        ' Re-evaluates Next because the server text box may have just been filled.
        EnableDisableMoveNextButton()
        objDomainSelection = Nothing
    End Sub

    ''' <summary>
    ''' Errors here are skipped by Resume Next. For example, Find(...)(0) raises when no node has
    ''' the requested key, and the statements after it still run.
    ''' </summary>
    Private Sub frmViewForestReportsWizard_Activated(sender As Object, e As System.EventArgs) Handles MyBase.Activated
        On Error Resume Next

        If mblnDialogAlreadyShown = False Then
            mblnDialogAlreadyShown = True
            Me.Refresh()

            ' Pre-selects the node chosen in the action pane. The tree is collapsed first so only
            ' that node is expanded.
            If Not String.IsNullOrEmpty(mstrReportProgIDToSelected) Then
                If tvwReports.Nodes.Count > 0 Then
                    'Now change the selection based on action pane
                    tvwReports.CollapseAll() 'Collapse all first
                    tvwReports.SelectedNode = tvwReports.Nodes.Find(mstrReportProgIDToSelected, True)(0)
                    TreeView1_AfterSelect(tvwReports, New System.Windows.Forms.TreeViewEventArgs(tvwReports.SelectedNode, System.Windows.Forms.TreeViewAction.ByMouse))
                    tvwReports.SelectedNode.Expand()
                End If
            End If

            ' A report ID already in the info object is applied after the action pane selection,
            ' so it decides the final selection when both are present.
            If Not mobjReportSelectionInfoObject Is Nothing Then
                Dim strReportID As String
                Dim rptNode As System.Windows.Forms.TreeNode

                strReportID = mobjReportSelectionInfoObject.ReportID

                If Not String.IsNullOrEmpty(Trim(strReportID)) Then
                    ' Find searches all levels of the tree. When no node has the key, rptNode
                    ' stays Nothing and the selection is left unchanged.
                    Dim foundNodes() As System.Windows.Forms.TreeNode = Me.tvwReports.Nodes.Find(strReportID, True)
                    If foundNodes.Length > 0 Then rptNode = foundNodes(0)

                    If Not rptNode Is Nothing Then
                        Me.tvwReports.SelectedNode = rptNode
                        TreeView1_AfterSelect(Me.tvwReports, New System.Windows.Forms.TreeViewEventArgs(rptNode, System.Windows.Forms.TreeViewAction.Unknown))

                        If Not rptNode.Parent Is Nothing Then
                            If Not rptNode.Parent.IsExpanded Then
                                rptNode.Parent.Expand()
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the tree and sets up the captions, then moves to step 1 by calling cmdNext_Click
    ''' directly.
    ''' </summary>
    Private Sub frmViewForestReportsWizard_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        Me.Text = "Forest Reports"

        mblnDialogAlreadyShown = False
        mblnConnectionObjectCreated = False

        mintMaxNoOfSteps = MAXSTEPS

        tvwReports.ImageList = My.Forms.MainForm.img16by16

        ' Report nodes are built with the "report" image key, which the step 1 check for Next
        ' relies on.
        CreateListView(ReportConstants.ReportListFilter.ListForObjectBasedForestReports, Me.tvwReports, "report")

        ' Starts at step 0 so that the cmdNext_Click call below increments it to 1.
        mintCurrentStepNo = 0

        lblInfo.Text = "Step " & CStr(mintCurrentStepNo) & " of " & CStr(mintMaxNoOfSteps)
        ' Places the action label just right of the step label. It converts the step label's left
        ' edge and width to twips, adds 10 twips and converts the sum back to pixels.
        lblAction.Left = Microsoft.VisualBasic.Compatibility.VB6.Support.TwipsToPixelsX(Microsoft.VisualBasic.Compatibility.VB6.Support.PixelsToTwipsX(lblInfo.Left) + Microsoft.VisualBasic.Compatibility.VB6.Support.PixelsToTwipsX(lblInfo.Width) + 10)

        ReportSelectionWizardSetHeaderText()
        ReportSelectionWizardSetHeaderDescriptionText()

        cmdBack.Text = "<&Back"
        cmdClose.Text = "Cancel"
        ' The "OK" caption tells cmdNext_Click that this is the first, internal call. That call
        ' switches the captions to their wizard form.
        cmdNext.Text = "OK"

        'Initially disable the next button
        cmdNext.Enabled = False
        cmdBack.Enabled = False

        'Set this property again in case if this form is called directly.
        mobjReportSelectionInfoObject.IsDialogCanceled = True

        cmdNext_Click(cmdNext, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Advances one step, capped at mintMaxNoOfSteps. On the last step a further press keeps the
    ''' step number and ToggleFrames sees the "&amp;Finish" caption and completes the wizard.
    ''' </summary>
    Private Sub cmdNext_Click(sender As Object, e As System.EventArgs) Handles cmdNext.Click

        If cmdNext.Text = "OK" Then
            cmdNext.Text = "&Next>"
            cmdBack.Visible = True
            cmdClose.Text = "C&lose"
        End If

        If mintCurrentStepNo < mintMaxNoOfSteps Then
            mintCurrentStepNo = mintCurrentStepNo + 1
        End If

        lblInfo.Text = "Step " & CStr(mintCurrentStepNo) & " of " & CStr(mintMaxNoOfSteps)

        ' Back is enabled here, and ToggleFrames disables it again when the wizard is on step 1.
        cmdBack.Enabled = True
        ToggleFrames()
    End Sub
End Class
End Namespace
