' Shows an Active Directory summary report inside an MDI child window: a tree of AD object kinds
' under one root node, tabs for the selected kind, and a grid of counts. The window connects
' through the shared gobjConnectionMGR. SelectDomainButton_Click picks or rebuilds the connection
' and then reloads the tree. Selecting a node builds its tabs, and selecting a tab calls
' CollectData, which fills the grid and styles every nonzero count as a blue link. Clicking a link
' turns the cell into an LDAP filter and opens an ADSummaryDetails window for it. The grid
' styling, the hand cursor and the click handler share the cached object class and tab name held
' in two fields, so their tables of first-link columns must stay in step.
Imports EVRENOManager60
Imports EVRENOManager60.Support.Common
Imports Reporting

Namespace EVRENO
Public Class frmADSummary

    Private Const mstrModuleName As String = "frmADSummary"

    ''' <summary>
    ''' Set False by Load and True on the first Activated, so the tree is built once, after the
    ''' caller has had the chance to set the connection ID and names.
    ''' </summary>
    Private mblnFormLoaded As Boolean

    ''' <summary>
    ''' Domain and domain-controller names for the current connection; they fill the text boxes on
    ''' load and label the export and e-mail output as "domain(host)".
    ''' </summary>
    Private mstrCurrentDomainName As String
    Private mstrCurrentHostName As String

    ''' <summary>
    ''' DNS domain name read from the connection manager in LoadADObjectsToTree; it appears in the
    ''' root node text and in SummaryLabel, and stays empty when the connection reports none.
    ''' </summary>
    Private mstrDomainName As String

    ''' <summary>
    ''' Key of this window's entry in gobjConnectionMGR; it is replaced when the user picks
    ''' different connection details, and removed from the manager when the form closes.
    ''' </summary>
    Private mstrCurrentConnectionObjectID As String
    ''' <summary>
    ''' Report query used for export and e-mail; it is only read in ExportOrEmailCurrentReport and
    ''' only written through the ReportViewerSQLQuery setter.
    ''' </summary>
    Private mstrSQLQueryToExport As String
    Private mstrCurrentRptDBName As String

    ''' <summary>
    ''' Class name and tab name cached by BindADSummaryDataToGridSettings; CellMouseMove reads them
    ''' to decide the hand cursor, and CellContentClick reads them to build the LDAP filter.
    ''' </summary>
    Private mstrSummaryObjectProgIDClassName As String
    Private mstrSWObjectType As String

#Region " Public  Declarations and Implementation "
    Public Property CurrentConnectionObjectID() As String
        Get
            Return mstrCurrentConnectionObjectID
        End Get
        Set(ByVal Value As String)
            mstrCurrentConnectionObjectID = Value
        End Set
    End Property
    Public Property CurrentHostName() As String
        Get
            Return mstrCurrentHostName
        End Get
        Set(ByVal Value As String)
            mstrCurrentHostName = Value
        End Set
    End Property

    Public Property CurrentDomainName() As String
        Get
            Return mstrCurrentDomainName
        End Get
        Set(ByVal Value As String)
            mstrCurrentDomainName = Value
        End Set
    End Property

    ''' <summary>
    ''' Fixed window-type code reported to the host application; the value is constant for this
    ''' form.
    ''' </summary>
    Public ReadOnly Property WindowType() As Short
        Get
            WindowType = 6
        End Get
    End Property

    Public Property ReportDBName() As String
        Get
            Return mstrCurrentRptDBName
        End Get
        Set(ByVal Value As String)
            mstrCurrentRptDBName = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Runs the one-time setup on first activation: it attaches the main form's shared grid context
    ''' menu, fills the tree from the current connection and sets control states. Later activations
    ''' do nothing.
    ''' </summary>
    Private Sub frmADSummary_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If mblnFormLoaded = False Then
            grdReportData.ContextMenuStrip = MainForm.mnuContextMenuGrid
            mblnFormLoaded = True
            LoadADObjectsToTree(ObjectTree)
            InvalidateControls()
        End If
    End Sub

    ''' <summary>
    ''' Derives every control state from whether a domain controller name is present. With no DC,
    ''' the tree, grid, banner and toolbar are disabled. The grid and banner are also hidden while
    ''' the root node is selected, even though they stay enabled.
    ''' </summary>
    Private Sub InvalidateControls()

        Dim isEnabled As Boolean

        Try

            ' The DC text box is the only test for being connected; it is filled by Load or by a
            ' valid domain selection.
            If String.IsNullOrEmpty(DomainControllerTextBox.Text) Then
                isEnabled = False
            Else
                isEnabled = True
            End If

            DomainLabel.Enabled = isEnabled
            DomainTextBox.Enabled = isEnabled
            ObjectTree.Enabled = isEnabled
            CaptionBannerPanel.Enabled = isEnabled
            grdReportData.Enabled = isEnabled
            ReportToolStrip.Enabled = isEnabled

            ' isEnabled is reused here: from this point it means "show the grid", so the root node
            ' (image key "computers" or "net") clears it without disabling controls already set
            ' above.
            If isEnabled AndAlso ObjectTree.Nodes.Count > 0 Then
                'The root node shows no report
                If Not ObjectTree.SelectedNode Is Nothing AndAlso (ObjectTree.SelectedNode.ImageKey = "computers" OrElse ObjectTree.SelectedNode.ImageKey = "net") Then
                    isEnabled = False
                End If
            End If

            ' The description panel covers the grid whenever there are no rows, for example before
            ' any report has run or after an empty result.
            If grdReportData.RowCount > 0 Then
                ReportDescriptionPanel.Visible = False
            Else
                ReportDescriptionPanel.Visible = True
            End If

            If ReportDescriptionPanel.Visible Then ReportDescriptionPanel.BringToFront()

            grdReportData.Visible = isEnabled
            CaptionBannerPanel.Visible = isEnabled

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Switches between the description panel (True) and the grid with its caption banner (False).
    ''' The help text is set every time, so it is ready whenever the panel appears.
    ''' </summary>
    Private Sub ShowADObjectsAsPerNode(ByVal blnNoIconNodeTrue As Boolean)
        Try
            ReportDescriptionPanel.Visible = blnNoIconNodeTrue
            grdReportData.Visible = Not blnNoIconNodeTrue
            CaptionBannerPanel.Visible = Not blnNoIconNodeTrue
            ReportDescriptionLabel.Text = "There are no items to show in this view. " & vbCrLf & "Select a domain by clicking 'Select...' button and select any of the child objects under the 'AD Summary'."
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Empties a VB Collection one item at a time from index 1, which is its first slot because
    ''' Collection is 1-based. Because objColl is ByRef, the caller's variable is set to Nothing
    ''' afterwards; a Nothing argument returns at once.
    ''' </summary>
    Private Sub ReleaseGridColumnMemory(ByRef objColl As Collection)
        If objColl Is Nothing Then Exit Sub
        Do While objColl.Count > 0
            objColl.Remove(1)
        Loop
        objColl = Nothing
    End Sub

    ''' <summary>
    ''' Undoes Load's setup: it drops this window's connection from the shared manager and
    ''' decrements giActiveWindowsCount. The count must be decremented before InvalidateMDIToolBar,
    ''' which disables the main menu items when it reaches zero.
    ''' </summary>
    Private Sub frmADSummary_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            Cursor.Current = Cursors.WaitCursor

            MainForm.sbrMain.Items.Item("msg").Text = "Performing cleanup..."
            gobjConnectionMGR.RemoveConnection(CurrentConnectionObjectID)

            giActiveWindowsCount = giActiveWindowsCount - 1

            InvalidateMDIToolBar(False)

            MainForm.sbrMain.Items.Item("msg").Text = String.Empty

            Cursor.Current = Cursors.Default
        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmQuickReports", "FormClosed", "")
        End Try
    End Sub

    ''' <summary>
    ''' Resets the one-time flag, sizes the window and sets its icon, and counts it among the active
    ''' windows. The count is paired with the decrement in FormClosed.
    ''' </summary>
    Private Sub frmADSummary_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        mblnFormLoaded = False
        Me.Size = New System.Drawing.Size(750, 365)
        Me.Icon = ReportFunctions.IconFromBitmap(New Bitmap(MainForm.img16by16.Images.Item("adsummary")))
        DomainControllerTextBox.Text = String.Empty
        DomainTextBox.Text = String.Empty

        giActiveWindowsCount = giActiveWindowsCount + 1

        ObjectTree.ImageList = MainForm.img16by16
        ObjectTree.Nodes.Clear()

        ' Both names must be present before either is shown; if only one was set, both boxes stay
        ' empty and InvalidateControls treats the window as unconnected.
        If Not (String.IsNullOrEmpty(mstrCurrentHostName) OrElse String.IsNullOrEmpty(mstrCurrentDomainName)) Then
            DomainControllerTextBox.Text = mstrCurrentHostName
            DomainTextBox.Text = mstrCurrentDomainName
        End If

        ReportToolStrip.ImageList = MainForm.img16by16
        email.ImageKey = "email"
        Refreshdata.ImageKey = "refreshdata"
        Export.ImageKey = "export"
        Preview.ImageKey = "preview"
    End Sub

    ''' <summary>
    ''' Rebuilds the tree: one root keyed "ad summary", whose text adds the DNS domain when known,
    ''' and one child per AD object name from ADObjectInfoBase. Each child is keyed by the
    ''' lowercased class name from GetProgIDClassNameForTab, and its image key is the lowercased
    ''' object name. The root is then selected and the view reset; errors are logged, not raised.
    ''' </summary>
    Private Sub LoadADObjectsToTree(ByRef vwADObjects As TreeView)
        Dim intCounter As Short
        Dim objADObjBase As ADObjectInfoBase

        Try
            Dim strNodeText As String
            Dim arrADObjects() As String

            If Not vwADObjects Is Nothing Then

                vwADObjects.Nodes.Clear()

                ' The DNS domain comes from the connection manager, not from the text boxes, so
                ' the root label follows whatever connection mstrCurrentConnectionObjectID names.
                mstrDomainName = CStr(gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, mstrCurrentConnectionObjectID))
                If Not String.IsNullOrEmpty(mstrDomainName) Then
                    vwADObjects.Nodes.Add("ad summary", "AD Summary (" & mstrDomainName & ")", "computers", "computers")
                Else
                    vwADObjects.Nodes.Add("ad summary", "AD Summary", "computers", "computers")
                End If

                objADObjBase = New ADObjectInfoBase()
                arrADObjects = Nothing
                arrADObjects = objADObjBase.GetActiveDirectoryObjectNames(6)
                If Not arrADObjects Is Nothing Then
                    For intCounter = 0 To arrADObjects.Length - 1
                        ' The tree key is the lowercased class name and the displayed text is the
                        ' raw object name; later code maps the text back to the class with the
                        ' same GetProgIDClassNameForTab call.
                        strNodeText = ReportFunctions.GetProgIDClassNameForTab(arrADObjects(intCounter))
                        ' Image key and selected-image key are the lowercased object name, so the
                        ' 16x16 image list must hold an image under that key; AfterSelect looks up
                        ' the same key for Picture1.
                        vwADObjects.Nodes.Item(0).Nodes.Add(LCase(strNodeText), _
                                                             arrADObjects(intCounter), _
                                                             arrADObjects(intCounter).ToLower, _
                                                             arrADObjects(intCounter).ToLower)
                    Next intCounter
                    System.Array.Clear(arrADObjects, 0, arrADObjects.Length - 1)
                End If

                ' Selecting the root and calling AfterSelect directly applies the root-node state:
                ' description panel shown, tabs cleared, caption and toolbars refreshed.
                If vwADObjects.Nodes.Count >= 1 Then
                    vwADObjects.SelectedNode = ObjectTree.Nodes.Item(0)
                    ObjectTree_AfterSelect(ObjectTree, New TreeViewEventArgs(ObjectTree.Nodes.Item(0)))
                    vwADObjects.Nodes.Item(0).Expand()
                End If

                InvalidateControls()
            End If

        Catch ex As Exception
            StartupHelpers.WriteToLog(mstrModuleName, "LoadADObjectsToTree", ex.Message, 0, "", "")
        Finally
            objADObjBase = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Opens the connection dialog, preset with the current connection, so the user can pick a
    ''' domain and DC. On a valid choice it fills the text boxes. If any detail differs from the old
    ''' connection, it replaces the connection; it then reloads the tree in either case. Cancelling
    ''' only refreshes control states.
    ''' </summary>
    Private Sub SelectDomainButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectDomainButton.Click

        Dim objConnectionDialog As frmConnectionManager
        Dim objCurrentConnectionObject As ReportPropertyStore
        Dim blnConnectionDetailsModified As Boolean

        Dim enumCurrentDomainConnectOption As ConnectionManager.ConnectionOption
        Dim enumCurrentDCNameInputOption As DomainSelectionInfo.DcNameInputOption

        Dim strConnectionObjectID As String
        Dim strCurrentDomainName As String
        Dim strCurrentDCName As String
        Dim strCurrentUserName As String

        Try
            objConnectionDialog = New frmConnectionManager()

            'Initialize Connection properties and set default values
            strCurrentDomainName = String.Empty
            strCurrentDCName = String.Empty
            strCurrentUserName = String.Empty
            strConnectionObjectID = String.Empty
            objCurrentConnectionObject = Nothing

            ' The old connection details are read first so they can be compared with the dialog's
            ' result; with no existing connection they stay empty, and any valid choice then
            ' counts as modified.
            If Not String.IsNullOrEmpty(mstrCurrentConnectionObjectID) Then

                strConnectionObjectID = mstrCurrentConnectionObjectID
                If gobjConnectionMGR.GetConnectionObject(strConnectionObjectID, objCurrentConnectionObject) = True Then
                    strCurrentDomainName = objCurrentConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)
                    strCurrentDCName = objCurrentConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
                    strCurrentUserName = objCurrentConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
                    enumCurrentDomainConnectOption = objCurrentConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption)
                    enumCurrentDCNameInputOption = objCurrentConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCNameInputOption)
                    objCurrentConnectionObject = Nothing
                End If
            End If


            'Initialize the domain controller selection
            Dim objDomainSelection As New DomainSelectionInfo

            If Not objDomainSelection Is Nothing Then
                ' The selection object is shared with the dialog and filled in by it;
                ' ResetActionType False keeps the chosen action in force while the dialog runs.
                objDomainSelection.ActionToPerform = DomainSelectionInfo.DomainSelectionAction.ActionTypeGetNETBIOSNameAndValidateDC
                objDomainSelection.ResetActionType = False
                objConnectionDialog.DomainSelectionObject = objDomainSelection

                ' With an existing connection, the dialog opens with that connection preselected,
                ' and the current DC row is highlighted in its grid.
                If Not String.IsNullOrEmpty(mstrCurrentConnectionObjectID) Then
                    objDomainSelection.ConnectionObjectID = mstrCurrentConnectionObjectID
                    objConnectionDialog.AutoSelect = True
                    objConnectionDialog.ConnectionID = mstrCurrentConnectionObjectID
                End If
                objConnectionDialog.SelectDCrowInGrid = strCurrentDCName

                'Hide the entries that do not apply while selecting the DC for the AD Summary report.
                objConnectionDialog.TvwADReportConfiguration.Nodes.Remove(objConnectionDialog.TvwADReportConfiguration.Nodes.Item("AzureADReport"))
                ' These configuration entries are removed from this dialog instance only; each
                ' Remove looks its node up by key in the dialog's tree.
                objConnectionDialog.TvwADReportConfiguration.Nodes.Remove(objConnectionDialog.TvwADReportConfiguration.Nodes.Item("EMailSettings"))
                objConnectionDialog.TvwADReportConfiguration.Nodes.Remove(objConnectionDialog.TvwADReportConfiguration.Nodes.Item("ProfileManager"))

                ' ShowDialog blocks until the user closes the dialog; objDomainSelection is read
                ' after Dispose, so its results must not depend on the dialog still being alive.
                objConnectionDialog.ShowDialog()
                objConnectionDialog.Dispose()
                objConnectionDialog = Nothing

                blnConnectionDetailsModified = False
                If objDomainSelection.IsDialogCanceled = False Then

                    If objDomainSelection.IsDomainSelectionValid Then
                        DomainControllerTextBox.Text = objDomainSelection.DCName
                        DomainTextBox.Text = objDomainSelection.DomainName

                        ' Names and user are compared case-insensitively, and the two option enums
                        ' exactly; the first difference found marks the connection as modified.
                        If LCase(strCurrentDomainName) <> LCase(objDomainSelection.DomainName) Then
                            blnConnectionDetailsModified = True
                        ElseIf LCase(strCurrentDCName) <> LCase(objDomainSelection.DCName) Then
                            blnConnectionDetailsModified = True
                        ElseIf LCase(strCurrentUserName) <> LCase(objDomainSelection.UserName) Then
                            blnConnectionDetailsModified = True
                        ElseIf enumCurrentDomainConnectOption <> objDomainSelection.ConnectionOption Then
                            blnConnectionDetailsModified = True
                        ElseIf enumCurrentDCNameInputOption <> objDomainSelection.DCInputOption Then
                            blnConnectionDetailsModified = True
                        End If

                        If blnConnectionDetailsModified = True Then

                            ' The old connection is removed before the new one is made.
                            ' InitializeConnectionObjectForCustomReport then sets a fresh
                            ' ConnectionObjectID on the selection object, which becomes this
                            ' window's connection.
                            gobjConnectionMGR.RemoveConnection(strConnectionObjectID)
                            ReportFunctions.InitializeConnectionObjectForCustomReport(objDomainSelection)

                            mstrCurrentConnectionObjectID = objDomainSelection.ConnectionObjectID

                            mstrCurrentHostName = objDomainSelection.DCName
                            mstrCurrentDomainName = objDomainSelection.DomainName
                        End If

                        ' The tree is reloaded even when nothing changed, which also resets the
                        ' selection to the root node.
                        LoadADObjectsToTree(ObjectTree)
                    End If
                Else
                    If objDomainSelection.IsDialogCanceled = True Then
                        objDomainSelection = Nothing
                        InvalidateControls()
                        Exit Sub
                    End If
                End If
            End If

            InvalidateControls()

            ' After the tree reload the root is normally selected, so this test sends the view to
            ' the description panel. The grid is shown only when connected, rows exist and a child
            ' node is selected.
            If DomainControllerTextBox.Text.Length > 0 AndAlso grdReportData.RowCount > 0 AndAlso ObjectTree.SelectedNode.Text.StartsWith("AD Summary") = False Then
                ShowADObjectsAsPerNode(False)
            Else
                If ObjectTree.SelectedNode.Text = "AD Summary" Then
                    ShowADObjectsAsPerNode(True)
                Else
                    ShowADObjectsAsPerNode(True)
                End If
            End If

            objDomainSelection = Nothing


        Catch ex As Exception
            StartupHelpers.WriteToLog(mstrModuleName, "cmdSelectDC_Click", ex.Message, 0, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Reacts to a new tree selection. For a child node it sets the banner text and icon, builds
    ''' the node's tabs and loads data for the first tab. For the root it shows the description
    ''' panel and clears the tabs. In either case it then refreshes the caption and both toolbars.
    ''' </summary>
    Private Sub ObjectTree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ObjectTree.AfterSelect
        Try
            If Not ObjectTree.SelectedNode Is Nothing Then

                If ObjectTree.SelectedNode.ImageKey <> "computers" Then
                    ShowADObjectsAsPerNode(False)

                    If Not String.IsNullOrEmpty(mstrDomainName) Then
                        ' Banner text is the node text plus " Summary", and " - domain" when the
                        ' DNS domain is known; e.g. node "Group" in domain "corp.local" gives
                        ' "Group Summary - corp.local".
                        SummaryLabel.Text = e.Node.Text & " Summary - " & mstrDomainName
                    Else
                        SummaryLabel.Text = e.Node.Text & " Summary"
                    End If

                    Picture1.Image = MainForm.img16by16.Images(e.Node.Text.ToLower)
                    ' Add the related tabs
                    Me.AddTabsForADObject(ObjectTree.SelectedNode, tabReportTabs1)

                    If tabReportTabs1.TabPages.Count <> 0 Then
                        ' If the first tab is already the selected one, assigning it again raises
                        ' no SelectedIndexChanged, so the handler is called directly to load the
                        ' data. Otherwise the assignment raises the event, which loads it.
                        If tabReportTabs1.SelectedTab Is tabReportTabs1.TabPages(0) Then
                            tabReportTabs1.SelectedTab = tabReportTabs1.TabPages(0)
                            tabReportTabs1_SelectedIndexChanged(tabReportTabs1, New System.EventArgs())
                        Else
                            tabReportTabs1.SelectedTab = tabReportTabs1.TabPages(0)
                        End If
                    Else
                        ' A child node with no tabs still gets a report; GetCurrentSummaryTab then
                        ' falls back to a default name for the class.
                        ReleaseCapture()
                        SetCaption()
                        CollectData(False)
                    End If
                Else
                    ShowADObjectsAsPerNode(True)
                    tabReportTabs1.TabPages.Clear()
                End If

                SetCaption()
            End If

            ' Re-evaluated last, after CollectData has disabled both toolbars, so the buttons
            ' reflect the new row count and node.
            InvalidateMDIToolBar(False)
            InvalidateToolBar()

        Catch ex As Exception
            StartupHelpers.WriteToLog(mstrModuleName, "tvwADObjects_AfterSelect", ex.Message, 0, "", "")
        End Try
    End Sub

    Public Property ReportViewerSQLQuery() As String
        Get
            Return mstrSQLQueryToExport
        End Get
        Set(ByVal Value As String)
            mstrSQLQueryToExport = Value
        End Set
    End Property

    ''' <summary>
    ''' Gives "node text - tab text", or just the node text when there are no tabs, and an empty
    ''' string when no node is selected. Reading it selects the first tab if none is selected, which
    ''' can raise SelectedIndexChanged and load data.
    ''' </summary>
    Public ReadOnly Property SelectedTab() As String
        Get
            Dim StrSelectedTabName As String = String.Empty
            If Not ObjectTree.SelectedNode Is Nothing Then
                StrSelectedTabName = Trim(ObjectTree.SelectedNode.Text)
                If tabReportTabs1.TabPages.Count <> 0 Then
                    If tabReportTabs1.SelectedTab Is Nothing Then
                        tabReportTabs1.SelectedTab = tabReportTabs1.TabPages(0)
                    End If
                    StrSelectedTabName = StrSelectedTabName & " - " & tabReportTabs1.SelectedTab.Text
                End If
            End If
            Return StrSelectedTabName
        End Get
    End Property

    ''' <summary>
    ''' Sets the window caption to "node - tab", adding " Summary" for child nodes; e.g. node
    ''' "Group" with tab "Members" gives "Group - Members Summary". On Error Resume Next lets each
    ''' step go ahead when no node is selected.
    ''' </summary>
    Public Sub SetCaption()
        On Error Resume Next
        Dim strAddToCaption As String = ""
        Dim strCaptionChangingText As String
        strCaptionChangingText = Trim(ObjectTree.SelectedNode.Text)
        If Not tabReportTabs1.TabPages.Count = 0 Then
            If tabReportTabs1.SelectedTab Is Nothing Then
                tabReportTabs1.SelectedTab = tabReportTabs1.TabPages(0)
            End If
            strCaptionChangingText = strCaptionChangingText & " - " & tabReportTabs1.SelectedTab.Text
        End If

        Me.Text = strCaptionChangingText
        If Not ObjectTree.SelectedNode Is Nothing Then
            If Not ObjectTree.SelectedNode.ImageKey = "computers" And Not ObjectTree.SelectedNode.ImageKey = "net" Then
                strAddToCaption = "Summary"
            End If
            If Not String.IsNullOrEmpty(strAddToCaption) Then Me.Text = Me.Text & " " & strAddToCaption
        End If
    End Sub

    ''' <summary>
    ''' True only for child nodes: any selected node whose image key is neither "computers" nor
    ''' "net". False when nothing is selected.
    ''' </summary>
    Public ReadOnly Property IsReportNodeSelected() As Boolean
        Get
            Dim blnReportNodeSelected As Boolean = False
            If Not ObjectTree.SelectedNode Is Nothing Then
                If Not ObjectTree.SelectedNode.ImageKey = "computers" And Not ObjectTree.SelectedNode.ImageKey = "net" Then
                    blnReportNodeSelected = True
                End If
            End If

            Return blnReportNodeSelected

        End Get
    End Property

    ''' <summary>
    ''' With blnDisableAllButtons True, all four report buttons are turned off while data loads.
    ''' Otherwise they follow the row count and node type.
    ''' </summary>
    Public Sub InvalidateToolBar(Optional ByRef blnDisableAllButtons As Boolean = False)
        If blnDisableAllButtons = True Then
            Me.Refreshdata.Enabled = False
            Me.Preview.Enabled = False
            Me.Export.Enabled = False
            Me.email.Enabled = False
        Else
            Dim blnIsQuerySelected As Boolean
            blnIsQuerySelected = IsReportNodeSelected

            ' RowCount is never negative, so Refresh depends only on a report node being selected,
            ' while Preview, Export and E-mail also need at least one row.
            Me.Refreshdata.Enabled = grdReportData.RowCount >= 0 And blnIsQuerySelected
            Me.Preview.Enabled = grdReportData.RowCount >= 1 And blnIsQuerySelected
            Me.Export.Enabled = grdReportData.RowCount >= 1 And blnIsQuerySelected
            Me.email.Enabled = grdReportData.RowCount >= 1 And blnIsQuerySelected
        End If
    End Sub

    ''' <summary>
    ''' Clears and rebuilds the tabs for a child node from GetADSummaryReportTabNames. Each entry
    ''' has the form "Caption;Name", split at the first semicolon, e.g.
    ''' "Members;GroupMembersSummary" gives caption "Members" and tab name "GroupMembersSummary".
    ''' Window redrawing is frozen during the rebuild and always unfrozen in Finally.
    ''' </summary>
    Private Sub AddTabsForADObject(ByRef tvwCurrentNode As TreeNode, ByRef tabCurrentTabControl As TabControl)
        Dim i As Short
        Dim j As Short
        Dim strSummaryObjectProgIDClassName, StrDynamicText, StrKeyString, StrCaption As String
        Dim strADSummrayTabs() As String = Nothing

        Try
            LockWindowUpdate(Me.Handle.ToInt32())
            tabCurrentTabControl.TabPages.Clear()

            If tvwCurrentNode.ImageKey <> "computers" Then
                strSummaryObjectProgIDClassName = CStr(tvwCurrentNode.Text)
                StrDynamicText = ReportFunctions.GetProgIDClassNameForTab(strSummaryObjectProgIDClassName)
                strADSummrayTabs = ReportFunctions.GetADSummaryReportTabNames(StrDynamicText)
                If Not strADSummrayTabs Is Nothing Then
                    For i = LBound(strADSummrayTabs, 1) To UBound(strADSummrayTabs, 1)
                        ' InStr is 1-based and returns 0 when no semicolon is present; Mid with
                        ' length -1 then throws, the loop stops and the error is logged, leaving
                        ' the tabs added so far.
                        j = InStr(strADSummrayTabs(i), ";")
                        StrCaption = Mid(strADSummrayTabs(i), 1, j - 1)
                        StrKeyString = Mid(strADSummrayTabs(i), j + 1)
                        ' TabPages.Add(key, text) stores the name part as TabPage.Name;
                        ' GetCurrentSummaryTab returns that name as the report's tab identifier.
                        tabCurrentTabControl.TabPages.Add(StrKeyString, StrCaption)
                    Next i
                    Me.tabReportTabs1.Visible = True
                    ' With tabs, the grid starts 25 px below the tab control's top and is 29 px
                    ' shorter, so its bottom sits 4 px above the tab control's bottom. Without
                    ' tabs the 5 and 9 px offsets leave the same 4 px.
                    grdReportData.Top = tabReportTabs1.Top + 25
                    grdReportData.Height = tabReportTabs1.Height - 29
                Else
                    grdReportData.Top = tabReportTabs1.Top + 5
                    grdReportData.Height = tabReportTabs1.Height - 9
                End If
            End If

        Catch ex As Exception
            StartupHelpers.WriteToLog(mstrModuleName, "AddTabsForADObject", ex.Message, 0, "", "")
        Finally
            LockWindowUpdate(0)
            If Not strADSummrayTabs Is Nothing Then
                System.Array.Clear(strADSummrayTabs, 0, strADSummrayTabs.Length - 1)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Loads data whenever the tab changes, but only if a tab is selected and a child node is
    ''' current; ReleaseCapture first drops any mouse capture held by the window.
    ''' </summary>
    Private Sub tabReportTabs1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabReportTabs1.SelectedIndexChanged
        Try

            ReleaseCapture()
            'A tab must be selected and the node selected on the treeview must not be the root node
            If Not tabReportTabs1.SelectedTab Is Nothing AndAlso ObjectTree.SelectedNode.ImageKey <> "computers" Then
                SetCaption()
                CollectData(False)
            End If

        Catch ex As Exception
            StartupHelpers.WriteToLog(mstrModuleName, "tabReportTabs1_SelectedIndexChanged", ex.Message, 0, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the report for the selected node and tab. It disables both toolbars, shows an empty
    ''' description panel as a placeholder and hides the tabs. It then lets PrepareADSummaryReport
    ''' fill this form and applies link styling before showing the tabs again. The toolbars stay
    ''' disabled here; AfterSelect re-enables them when it is the caller.
    ''' </summary>
    Public Sub CollectData(ByVal blnRefreshData As Boolean)
        Dim strQuerySummaryObjectType As String
        Dim strTabName As String

        Try
            If Not ObjectTree.SelectedNode Is Nothing Then

                InvalidateMDIToolBar(True)
                InvalidateToolBar(True)

                strQuerySummaryObjectType = ReportFunctions.GetProgIDClassNameForTab(ObjectTree.SelectedNode.Text)

                ReportDescriptionLabel.Text = String.Empty
                tabReportTabs1.Visible = False
                ReportDescriptionPanel.Visible = True
                ReportDescriptionPanel.BringToFront()
                ReportDescriptionPanel.Refresh()

                ' The tab name must be read before PrepareADSummaryReport, since it selects which
                ' summary the report builds; blnRefreshData is passed through, True from the
                ' Refresh button.
                strTabName = GetCurrentSummaryTab(strQuerySummaryObjectType)

                ReportFunctions.PrepareADSummaryReport(strTabName, strQuerySummaryObjectType, Me, blnRefreshData, True)

                Me.BindADSummaryDataToGridSettings()

                ReportDescriptionPanel.Visible = False

                tabReportTabs1.Visible = True
            End If

        Catch ex As Exception
            StartupHelpers.WriteToLog(mstrModuleName, "CollectData", ex.Message, 0, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Styles every count cell from the class's first-link column onward: nonzero values turn blue
    ''' and underlined, and zeros gray. It also caches the class and tab names used by the mouse and
    ''' click handlers. The blue fore color is the marker CellContentClick tests before opening
    ''' details.
    ''' </summary>
    Private Sub BindADSummaryDataToGridSettings()
        'Counts other than zero are shown as underlined links that open the details
        Dim udtgrdPosAppliedFromColumn As Long

        Cursor = Cursors.WaitCursor

        Dim objFont As Drawing.Font

        Dim lngRowCount As Integer
        Dim lngColumnCount As Integer

        If Not ObjectTree.SelectedNode Is Nothing Then

            mstrSummaryObjectProgIDClassName = ReportFunctions.GetProgIDClassNameForTab(ObjectTree.SelectedNode.Text)

            mstrSWObjectType = GetCurrentSummaryTab(mstrSummaryObjectProgIDClassName)

            Select Case mstrSummaryObjectProgIDClassName

                Case "Domain"

                    ' First-link columns: Domain 1, OrganizationalUnit 3, Group 1 on the general
                    ' tab and 3 on the members tab, ComputerAccount 1, and 0 for anything else.
                    ' The list must match grdReportData_CellMouseMove and the column cases in
                    ' GetADSummaryLDAPFilter.
                    udtgrdPosAppliedFromColumn = 1

                Case "OrganizationalUnit"

                    udtgrdPosAppliedFromColumn = 3

                Case "Group"

                    If mstrSWObjectType = "GroupGeneralSummary" Then

                        udtgrdPosAppliedFromColumn = 1

                    ElseIf mstrSWObjectType = "GroupMembersSummary" Then

                        udtgrdPosAppliedFromColumn = 3

                    End If

                Case "ComputerAccount"

                    udtgrdPosAppliedFromColumn = 1

                Case Else

            End Select

            'Bind grid with color

            objFont = New Drawing.Font(System.Windows.Forms.Control.DefaultFont, Drawing.FontStyle.Underline)
            ' Styling needs at least one column past the first-link index; e.g. an OU grid with 9
            ' columns styles columns 3 to 8, the same columns GetADSummaryLDAPFilter maps to
            ' filters.
            If grdReportData.ColumnCount > udtgrdPosAppliedFromColumn Then
                For lngRowCount = 0 To grdReportData.RowCount - 1
                    For lngColumnCount = udtgrdPosAppliedFromColumn To grdReportData.ColumnCount - 1
                        grdReportData.Rows(lngRowCount).Cells(lngColumnCount).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                        ' The cell value is compared with the text "0", so only a value that reads
                        ' exactly "0" stays gray; anything else becomes a link.
                        If (grdReportData.Rows(lngRowCount).Cells(lngColumnCount).Value <> "0") Then
                            grdReportData.Rows(lngRowCount).Cells(lngColumnCount).Style.ForeColor = System.Drawing.Color.Blue
                            grdReportData.Rows(lngRowCount).Cells(lngColumnCount).Style.Font = objFont
                        Else
                            grdReportData.Rows(lngRowCount).Cells(lngColumnCount).Style.ForeColor = System.Drawing.Color.Gray
                        End If
                    Next lngColumnCount
                Next lngRowCount

                For lngColumnCount = udtgrdPosAppliedFromColumn To grdReportData.ColumnCount - 1
                    ' Sets the grid-wide header style to centered; column 0, the row label, is
                    ' then auto-sized to its displayed cells.
                    grdReportData.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                Next lngColumnCount
                grdReportData.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
            End If

            objFont = Nothing

        End If

        Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Names the summary to run: the selected tab's Name when there are tabs, else a fixed name per
    ''' class (Domain, OrganizationalUnit, ComputerAccount). Group and any other class give an empty
    ''' string without a tab.
    ''' </summary>
    Private Function GetCurrentSummaryTab(ByVal strSummaryObjectname As String) As String

        Try

            If tabReportTabs1.TabPages.Count > 0 AndAlso tabReportTabs1.SelectedTab IsNot Nothing Then

                Return tabReportTabs1.SelectedTab.Name

            End If

            Select Case strSummaryObjectname

                Case "Domain"

                    Return "DomainSummary"
                Case "OrganizationalUnit"

                    Return "OUSummary"
                Case "ComputerAccount"

                    Return "ComputerSummary"
                Case Else

                    Return ""

            End Select

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Shared handler for the Refresh, Export and E-mail buttons, dispatched on the item's Name;
    ''' Refresh re-runs the report with blnRefreshData True.
    ''' </summary>
    Private Sub ToolBarButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Refreshdata.Click, Export.Click, email.Click
        Dim CurrentButton As ToolStripItem

        ' Invoke the action of the clicked button.
        CurrentButton = CType(sender, ToolStripItem)
        Me.Refresh()

        Select Case CurrentButton.Name
            Case "Refreshdata"
                CollectData(True)
            Case "Export"
                ExportOrEmailCurrentReport(CurrentButton.Name)
            Case "email"
                ExportOrEmailCurrentReport(CurrentButton.Name)
        End Select
    End Sub

    ''' <summary>
    ''' Exports or e-mails the current report from ReportViewerSQLQuery, appending an ORDER BY on
    ''' the grid's sorted column when the query allows it. The report source is labelled
    ''' "domain(host)". An empty query is only logged.
    ''' </summary>
    Public Sub ExportOrEmailCurrentReport(ByVal strAction As String)

        Me.Refresh()
        Dim strQuery As String = String.Empty

        strQuery = ReportViewerSQLQuery
        Dim strSortByField As String = ""

        If Not String.IsNullOrEmpty(strQuery) Then

            ' No sort is added when the query already has "ORDER BY" in all upper or all lower
            ' case, or when it lacks the "[Object Name]" column.
            If strQuery.Contains("ORDER BY") OrElse strQuery.Contains("order by") OrElse Not strQuery.Contains("[Object Name]") Then
                'The query is already sorted or cannot be sorted by a grid column
            Else
                If IsNothing(grdReportData.SortedColumn) = False Then
                    ' A "]" in the header text is doubled so the name stays valid inside the
                    ' brackets; e.g. header "Count]" becomes "ORDER BY [Count]]]".
                    strSortByField = grdReportData.SortedColumn.HeaderText.Trim.Replace("]", "]]")
                    strQuery = strQuery + Space(1) + "ORDER BY [" + strSortByField + "]"
                Else
                    strQuery = strQuery + Space(1)
                End If
            End If
        End If

        If Not String.IsNullOrEmpty(strQuery) Then

            ' The action is matched case-insensitively, so "Export"/"export" and "email"/"EMAIL"
            ' behave the same; any other action does nothing.
            If String.Compare(strAction, "Export", True) = 0 Then
                Call ShowExportViewer(strQuery, ReportConstants.ExportOrViewAction.ShowExportDialog, ReportDBName, Me.Text, Me.mstrCurrentDomainName & "(" & Me.mstrCurrentHostName & ")", "", False)
            ElseIf String.Compare(strAction, "email", True) = 0 Then
                Call ShowNewEmailDialog(Me.Text, Me.mstrCurrentDomainName & "(" & Me.mstrCurrentHostName & ")", strQuery, ReportDBName, True, False, Me.grdReportData.Rows.Count)
            End If

        Else
            StartupHelpers.WriteToLog(mstrModuleName, "ExportOrEmailCurrentReport", "Unable to Export/E-mail Report. ExportQuery is empty for RS", 0, "", "")
        End If

    End Sub

    ''' <summary>
    ''' A header click (row -1) re-applies link styling. A click on a blue cell opens an
    ''' ADSummaryDetails MDI child, passing the connection, the row's paths and the LDAP filter
    ''' built for that cell, and then loads its data. Gray and unstyled cells do nothing.
    ''' </summary>
    Private Sub grdReportData_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdReportData.CellContentClick
        Dim strFilterString As String = ""
        Dim strFilterDescription As String = ""
        Dim strADObjectName As String = ""
        Dim strADSPath As String = ""
        Dim strCanonicalPath As String = ""
        Dim strGroupMemberType As String = ""

        Dim objSummaryDetails As ADSummaryDetails

        If e.RowIndex <= -1 Then
            BindADSummaryDataToGridSettings()
        Else

            If Not ObjectTree.SelectedNode Is Nothing AndAlso grdReportData.Rows(e.RowIndex).Cells(e.ColumnIndex).Style.ForeColor = System.Drawing.Color.Blue Then

                ' The cached class and tab are rebuilt if empty, e.g. when no styling pass has run
                ' yet, so the filter lookup always has a class to work from.
                If String.IsNullOrEmpty(mstrSummaryObjectProgIDClassName) = True OrElse String.IsNullOrEmpty(mstrSWObjectType) = True Then
                    mstrSummaryObjectProgIDClassName = ReportFunctions.GetProgIDClassNameForTab(ObjectTree.SelectedNode.Text)
                    mstrSWObjectType = GetCurrentSummaryTab(mstrSummaryObjectProgIDClassName)
                End If

                If grdReportData.RowCount > 0 AndAlso grdReportData.SelectedCells.Count > 0 Then
                    strFilterString = GetADSummaryLDAPFilter(mstrSummaryObjectProgIDClassName, mstrSWObjectType, e.RowIndex, e.ColumnIndex, strADObjectName, strADSPath, strCanonicalPath, strFilterDescription, strGroupMemberType)

                    objSummaryDetails = New ADSummaryDetails()
                    objSummaryDetails.MdiParent = MainForm
                    objSummaryDetails.CurrentConnectionObjectID = Me.mstrCurrentConnectionObjectID
                    objSummaryDetails.CurrentHostName = mstrCurrentHostName
                    objSummaryDetails.CurrentDomainName = mstrCurrentDomainName
                    objSummaryDetails.CurrentReportName = Me.Text
                    objSummaryDetails.CurrentReportDescription = strFilterDescription
                    objSummaryDetails.ADSPath = strADSPath
                    objSummaryDetails.CanonicalPath = strCanonicalPath
                    objSummaryDetails.GroupMemberType = strGroupMemberType
                    objSummaryDetails.LDAPFilterString = strFilterString
                    ' The details window must be shown before CollectData(True) loads its data;
                    ' the properties above are all set first, because it reads them when
                    ' collecting.
                    objSummaryDetails.Show()
                    objSummaryDetails.CollectData(True)
                End If

            End If

        End If

    End Sub

    Public ReadOnly Property ReportType() As Short
        Get
            ReportType = ReportTypeEnum.ReportTypeObjectBasedADSummary
        End Get
    End Property

    ''' <summary>
    ''' Turns a clicked cell into an LDAP filter and description. The mapping depends on the class:
    ''' Domain, Group-general and ComputerAccount rows are matched by their first-cell label,
    ''' ignoring case; OU and Group-members cells are matched by column. Name, canonical path and
    ''' ADS path come from columns 0, 1 and 2, through the ByRef arguments. An unmatched cell or an
    ''' error gives an empty filter.
    ''' </summary>
    Private Function GetADSummaryLDAPFilter(ByVal strCurrentSummaryObjectClassName As String, _
                                     ByVal strCurrentSummaryObjectTab As String, _
                                     ByVal lngCurrentRowIndex As Long, _
                                     ByVal lngCurrentColumnIndex As Long, _
                                     ByRef strADObjectName As String, _
                                     ByRef strADSPath As String, _
                                     ByRef strCanonicalPath As String, _
                                     ByRef strFilterDescription As String, _
                                     ByRef strGroupMemberType As String) As String

        Dim strFilterString As String = ""
        Dim strCurOS As String = Nothing
        Dim strOperatingSystem As String = Nothing

        Try

            Select Case strCurrentSummaryObjectClassName

                Case "Domain"

                    If String.Compare(grdReportData.Rows(lngCurrentRowIndex).Cells(0).Value, "Total number of Users", True) = 0 Then
                        ' Users need both objectCategory person and objectClass user; contacts
                        ' share the person category, which is why contacts use objectClass contact
                        ' instead.
                        strFilterString = "(&(Objectcategory=person)(objectclass=user))"
                        strFilterDescription = "Total number of Users"
                    ElseIf String.Compare(grdReportData.Rows(lngCurrentRowIndex).Cells(0).Value, "Total number of Groups", True) = 0 Then
                        strFilterString = "(Objectcategory=group)"
                        strFilterDescription = "Total number of Groups"
                    ElseIf String.Compare(grdReportData.Rows(lngCurrentRowIndex).Cells(0).Value, "Total number of Computers", True) = 0 Then
                        strFilterString = "(Objectcategory=Computer)"
                        strFilterDescription = "Total number of Computers"
                    ElseIf String.Compare(grdReportData.Rows(lngCurrentRowIndex).Cells(0).Value, "Total number of Organizational Units", True) = 0 Then
                        strFilterString = "(Objectcategory=OrganizationalUnit)"
                        strFilterDescription = "Total number of Organizational Units"
                    ElseIf String.Compare(grdReportData.Rows(lngCurrentRowIndex).Cells(0).Value, "Total number of Contacts", True) = 0 Then
                        strFilterString = "(&(Objectcategory=person)(objectclass=contact))"
                        strFilterDescription = "Total number of Contacts"

                    ElseIf String.Compare(grdReportData.Rows(lngCurrentRowIndex).Cells(0).Value, "Total number of Foreign Security Principals", True) = 0 Then
                        strFilterString = "(Objectcategory=foreignsecurityprincipal)"
                        strFilterDescription = "Total number of Foreign Security Principals"
                    End If

                Case "OrganizationalUnit"

                    strADObjectName = grdReportData.Rows(lngCurrentRowIndex).Cells(0).Value
                    strADSPath = grdReportData.Rows(lngCurrentRowIndex).Cells(2).Value
                    strCanonicalPath = grdReportData.Rows(lngCurrentRowIndex).Cells(1).Value

                    ' OU columns 3 to 8 each map to one object category; column 3 uses
                    ' objectCategory=* to count every member. The OU itself is passed to the
                    ' details window through strADSPath, not through the filter.
                    If lngCurrentColumnIndex = 3 Then
                        strFilterString = "(Objectcategory=*)"
                        strFilterDescription = "Total number of members"
                    ElseIf lngCurrentColumnIndex = 4 Then
                        strFilterString = "(&(Objectcategory=person)(objectclass=user))"
                        strFilterDescription = "Total number of User members"
                    ElseIf lngCurrentColumnIndex = 5 Then
                        strFilterString = "(Objectcategory=group)"
                        strFilterDescription = "Total number of Group members"
                    ElseIf lngCurrentColumnIndex = 6 Then
                        strFilterString = "(Objectcategory=OrganizationalUnit)"
                        strFilterDescription = "Total number of OU members"
                    ElseIf lngCurrentColumnIndex = 7 Then
                        strFilterString = "(Objectcategory=Computer)"
                        strFilterDescription = "Total number of Computer members"
                    ElseIf lngCurrentColumnIndex = 8 Then
                        strFilterString = "(&(Objectcategory=person)(objectclass=contact))"
                        strFilterDescription = "Total number of Contact members"
                    End If

                Case "Group"

                    If strCurrentSummaryObjectTab = "GroupGeneralSummary" Then

                        If String.Compare(grdReportData.Rows(lngCurrentRowIndex).Cells(0).Value, "Total number of Groups", True) = 0 Then
                            strFilterString = "(objectCategory=group)"
                            strFilterDescription = "Total number of Groups"
                        ElseIf String.Compare(grdReportData.Rows(lngCurrentRowIndex).Cells(0).Value, "Total number of Security Groups", True) = 0 Then
                            ' Uses the standard LDAP bitwise-AND matching rule on groupType; the
                            ' distribution-group filter below is the negation of this
                            ' security-group bit test.
                            strFilterString = "(&(objectCategory=group)(groupType:1.2.840.113556.1.4.803:=2147483648))"
                            strFilterDescription = "Total number of Security Groups"
                        ElseIf String.Compare(grdReportData.Rows(lngCurrentRowIndex).Cells(0).Value, "Total number of Distribution Groups", True) = 0 Then
                            strFilterString = "(&(objectCategory=group)(!(groupType:1.2.840.113556.1.4.803:=2147483648)))"
                            strFilterDescription = "Total number of Distribution Groups"
                        ElseIf String.Compare(grdReportData.Rows(lngCurrentRowIndex).Cells(0).Value, "Total number of Domain local Groups", True) = 0 Then
                            strFilterString = "(&(objectCategory=group)(groupType:1.2.840.113556.1.4.803:=4))"
                            strFilterDescription = "Total number of Domain local Groups"
                        ElseIf String.Compare(grdReportData.Rows(lngCurrentRowIndex).Cells(0).Value, "Total number of Universal Groups", True) = 0 Then
                            strFilterString = "(&(objectCategory=group)(groupType:1.2.840.113556.1.4.803:=8))"
                            strFilterDescription = "Total number of Universal Groups"
                        ElseIf String.Compare(grdReportData.Rows(lngCurrentRowIndex).Cells(0).Value, "Total number of Global Groups", True) = 0 Then
                            strFilterString = "(&(objectCategory=group)(groupType:1.2.840.113556.1.4.803:=2))"
                            strFilterDescription = "Total number of Global Groups"
                        End If

                    ElseIf strCurrentSummaryObjectTab = "GroupMembersSummary" Then
                        strADObjectName = grdReportData.Rows(lngCurrentRowIndex).Cells(0).Value
                        strADSPath = grdReportData.Rows(lngCurrentRowIndex).Cells(2).Value
                        strCanonicalPath = grdReportData.Rows(lngCurrentRowIndex).Cells(1).Value

                        If lngCurrentColumnIndex = 3 Then

                            ' A "*" in the path would act as a wildcard inside the filter, so such
                            ' groups are matched by name only. Otherwise the distinguishedname
                            ' term pins the exact group, e.g. name "Staff" with path
                            ' "CN=Staff,OU=HR,DC=corp" adds
                            ' "(distinguishedname=CN=Staff,OU=HR,DC=corp)".
                            If strADSPath.Contains("*") = True Then
                                strFilterString = "(&(Objectcategory=group)(name=" & Trim(strADObjectName) & "))"
                            Else
                                strFilterString = "(&(Objectcategory=group)(name=" & Trim(strADObjectName) & ")(distinguishedname=" & strADSPath & "))"
                            End If
                            strFilterDescription = "Total number of members"
                            ' In the members tab every column finds the same group; only
                            ' strGroupMemberType ("All", "user", "group", "computer", "contact")
                            ' tells the details window which members to list.
                            strGroupMemberType = "All"
                        ElseIf lngCurrentColumnIndex = 4 Then

                            If strADSPath.Contains("*") = True Then
                                strFilterString = "(&(Objectcategory=group)(name=" & Trim(strADObjectName) & "))"
                            Else
                                strFilterString = "(&(Objectcategory=group)(name=" & Trim(strADObjectName) & ")(distinguishedname=" & strADSPath & "))"
                            End If
                            strFilterDescription = "Total number of User members"
                            strGroupMemberType = "user"
                        ElseIf lngCurrentColumnIndex = 5 Then

                            If strADSPath.Contains("*") = True Then
                                strFilterString = "(&(Objectcategory=group)(name=" & Trim(strADObjectName) & "))"
                            Else
                                strFilterString = "(&(Objectcategory=group)(name=" & Trim(strADObjectName) & ")(distinguishedname=" & strADSPath & "))"
                            End If
                            strFilterDescription = "Total number of Group members"
                            strGroupMemberType = "group"

                        ElseIf lngCurrentColumnIndex = 6 Then

                            If strADSPath.Contains("*") = True Then
                                strFilterString = "(&(Objectcategory=group)(name=" & Trim(strADObjectName) & "))"
                            Else
                                strFilterString = "(&(Objectcategory=group)(name=" & Trim(strADObjectName) & ")(distinguishedname=" & strADSPath & "))"
                            End If
                            strFilterDescription = "Total number of Computer members"
                            strGroupMemberType = "computer"

                        ElseIf lngCurrentColumnIndex = 7 Then

                            If strADSPath.Contains("*") = True Then
                                strFilterString = "(&(Objectcategory=group)(name=" & Trim(strADObjectName) & "))"
                            Else
                                strFilterString = "(&(Objectcategory=group)(name=" & Trim(strADObjectName) & ")(distinguishedname=" & strADSPath & "))"
                            End If
                            strFilterDescription = "Total number of Contact members"
                            strGroupMemberType = "contact"
                        End If
                    End If

                Case "ComputerAccount"

                    If String.Compare(grdReportData.Rows(lngCurrentRowIndex).Cells(0).Value, "Total number of Computers", True) = 0 Then
                        strFilterString = "(objectclass=computer)"
                        strFilterDescription = "Total number of Computers"
                    Else
                        ' Any row other than the total is taken as a per-OS row; its first 34
                        ' characters are dropped. The description prefix "Total number of
                        ' Computers running " is 34 characters long, so a label in that form
                        ' leaves just the OS name. A shorter label makes Remove throw, and the
                        ' empty filter is returned.
                        strOperatingSystem = CStr(grdReportData.Rows(lngCurrentRowIndex).Cells(0).Value)
                        strCurOS = strOperatingSystem.Remove(0, 34)
                        strFilterString = "(&(objectCategory=computer)(operatingSystem=" & strCurOS & "))"
                        strFilterDescription = "Total number of Computers running " & strCurOS
                        strOperatingSystem = Nothing
                        strCurOS = Nothing
                    End If

                Case Else

            End Select

        Catch ex As Exception
            StartupHelpers.WriteToLog(mstrModuleName, "GetADSummaryLDAPFilter", ex.Message, 0, "", "")
            strFilterString = ""
        End Try

        GetADSummaryLDAPFilter = strFilterString
    End Function

    ''' <summary>
    ''' Both leave events reset the cursor so the hand set in CellMouseMove does not stay after the
    ''' pointer leaves a link or the grid.
    ''' </summary>
    Private Sub grdReportData_CellMouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdReportData.CellMouseLeave
        Cursor = Cursors.Default
    End Sub

    Private Sub grdReportData_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdReportData.MouseLeave
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shows the hand cursor over a nonzero cell at or past the first-link column; the column table
    ''' repeats the one in BindADSummaryDataToGridSettings. The cached class name is used here, so
    ''' before the first styling pass it is empty and the first-link column is 0.
    ''' </summary>
    Private Sub grdReportData_CellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grdReportData.CellMouseMove

        'Show the hand cursor over counts that can be clicked
        Cursor = Cursors.Default

        Dim lngGridPosition As Long
        Dim strCurrentSummaryObjectType As String

        If Not ObjectTree.SelectedNode Is Nothing Then
            strCurrentSummaryObjectType = mstrSummaryObjectProgIDClassName


            Select Case strCurrentSummaryObjectType

                Case "Domain"
                    lngGridPosition = 1

                Case "OrganizationalUnit"
                    lngGridPosition = 3

                Case "Group"

                    If mstrSWObjectType = "GroupGeneralSummary" Then
                        lngGridPosition = 1

                    ElseIf mstrSWObjectType = "GroupMembersSummary" Then
                        lngGridPosition = 3

                    End If

                Case "ComputerAccount"

                    lngGridPosition = 1

                Case Else
            End Select

            If (e.RowIndex > -1) AndAlso (e.ColumnIndex >= lngGridPosition) Then

                ' Unlike the styling pass, the cell value is compared with the number 0 here, so
                ' the value is converted for the comparison.
                If grdReportData.Rows(e.RowIndex).Cells(e.ColumnIndex).Value <> 0 Then
                    Cursor = Cursors.Hand
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Clicking a header runs the styling pass again, the same step CellContentClick takes for
    ''' header cells.
    ''' </summary>
    Private Sub grdReportData_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grdReportData.ColumnHeaderMouseClick
        BindADSummaryDataToGridSettings()
    End Sub


    ''' <summary>
    ''' Fills the banner with a white-to-blue gradient that runs four times the panel width, so only
    ''' its first quarter shows; e.g. a 200 px panel has the gradient end at x = 800 and reaches
    ''' only a pale blue at its right edge.
    ''' </summary>
    Private Sub CaptionBannerPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles CaptionBannerPanel.Paint
        With e.Graphics
            .FillRectangle(New System.Drawing.Drawing2D.LinearGradientBrush(New System.Drawing.Point(0, 0), New System.Drawing.Point(CaptionBannerPanel.Width * 4, 0), System.Drawing.Color.White, System.Drawing.Color.Blue), CaptionBannerPanel.ClientRectangle)
        End With
    End Sub

    ''' <summary>
    ''' Sets the main form's menu items for this window. When no windows are active or
    ''' blnDisableAllButtons is True, six items are turned off and the method returns. Otherwise New
    ''' Window, Connect As and Exit stay off, Refresh follows the node, and Export and Paste also
    ''' need at least one row. On Error Resume Next lets one failing item leave the rest unchanged.
    ''' </summary>
    Public Sub InvalidateMDIToolBar(ByRef blnDisableAllButtons As Boolean)
        On Error Resume Next
        With MainForm

            If giActiveWindowsCount = 0 Or blnDisableAllButtons Then
                .mnuFileConnectAs.Enabled = False
                .mnuFileNewWindow.Enabled = False
                .mnuViewRefreshData.Enabled = False
                .ExitMenuItem.Enabled = False
                .mnuFileExport.Enabled = False
                .PasteMenuItem.Enabled = False
                Exit Sub
            End If

            Dim blnIsObjectSelected, blnIsEnableSaveReport, blnIsEnableExport As Boolean
            blnIsEnableSaveReport = Me.grdReportData.RowCount >= 0
            blnIsEnableExport = Me.grdReportData.RowCount >= 1

            .mnuFileNewWindow.Enabled = False

            blnIsObjectSelected = IsReportNodeSelected
            .mnuFileConnectAs.Enabled = False
            .ExitMenuItem.Enabled = False
            .mnuViewRefreshData.Enabled = blnIsEnableSaveReport And blnIsObjectSelected
            .mnuFileExport.Enabled = blnIsEnableExport And blnIsObjectSelected
            .PasteMenuItem.Enabled = blnIsEnableExport And blnIsObjectSelected

        End With
    End Sub

    ''' <summary>
    ''' Shows the main form's shared grid menu after hiding the items that do not apply to this
    ''' report and enabling Refresh. The tree source does nothing. X and Y default to 0, so the
    ''' keyboard path opens the menu at the grid's top-left corner.
    ''' </summary>
    Private Sub ShowContextMenuGrid(ByRef enmSourceControl As enumSourceControl, Optional ByRef objNodeData As TreeNode = Nothing, _
                               Optional ByRef X As Single = 0, Optional ByRef Y As Single = 0)
        If enmSourceControl = enumSourceControl.SourceControlTreeView Then
            'Do Nothing

        ElseIf enmSourceControl = enumSourceControl.SourceControlGrid Then

            MainForm.PopupGridInsightDetailsItem.Visible = False
            MainForm.PopupGridSeparator2.Visible = False
            MainForm.PopupGridInsightOptionsItem.Visible = False
            MainForm.PopupGridNewWindowItem.Visible = False
            MainForm.PopupGridSeparator1.Visible = False
            MainForm.PopupGridRefreshItem.Enabled = True
            MainForm.ViewSeparator.Visible = False
            MainForm.ToolsMenuItem2.Visible = False

            grdReportData.Focus()
            ' The menu is the one attached to the grid in Activated, so this assumes activation
            ' has run; the point is in grid client coordinates, as passed from MouseDown.
            Me.grdReportData.ContextMenuStrip.Show(Me.grdReportData, New System.Drawing.Point(X, Y))
        End If

    End Sub
    Private Sub grdReportData_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdReportData.KeyUp
        ' The Apps (context-menu) key opens the grid menu from the keyboard, with no mouse
        ' position.
        If e.KeyCode = Keys.Apps Then
            ShowContextMenuGrid(enumSourceControl.SourceControlGrid)
        End If
    End Sub

    Private Sub grdReportData_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grdReportData.MouseDown
        ' A right-click opens the menu at the pointer, whose coordinates MouseEventArgs gives
        ' relative to the grid.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ShowContextMenuGrid(enumSourceControl.SourceControlGrid, , e.X, e.Y)
        End If
    End Sub


End Class
End Namespace
