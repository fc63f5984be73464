' Supports the quick-report window's column customization, quick find, custom query tree
' management and menu state. OpenCustomizeDialog gets the report's full field list and lets the
' user pick columns in a modal dialog. It then rebuilds the SELECT while keeping the old WHERE
' clause, reloads the grid and restores the filter combos. Custom query nodes under the
' "customqueries" tree node are created, renamed and deleted from context-menu handlers, and
' renames and deletes are written to three settings-database tables with parameterized ADO
' commands. InvalidateMDIToolBar sets the main form's menu states from the shared active-window
' count, the grid's row count and the node selection, and is called again after a customized
' reload, after some node clicks and when the form closes.
Imports Reporting
Imports Reporting.ReportFunctions

Namespace EVRENO
Partial Public Class frmQuickReports
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the comma-separated column list from the last accepted customization, copied from the
    ''' dialog result in OpenCustomizeDialog.
    ''' </summary>
    Private CustomizedFieldList As String

    ''' <summary>
    ''' Runs only when a report node is selected, because it reads the selected node's Parent.Text.
    ''' The grid, query strings, filter combos and customized flag change only if the dialog marks
    ''' its selection info as dirty.
    ''' </summary>
    Public Sub OpenCustomizeDialog()
        'Using the current node and the add/remove option button, view/select all applicable fields
        Dim objForm As frmCustomView
        Dim objCustomViewInfo As CustomSelectionInfo
        Dim strOrignialQuery As String = String.Empty
        Dim strOriginalWhereClauseString As String = String.Empty
        Dim strNewQuery As String = String.Empty
        Dim strSelectedFieldList As String = String.Empty

        Dim objADQueryAPI As New EVRENOManager60.QuickReports
        objADQueryAPI.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
        objADQueryAPI.AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")

        'objADQueryAPI.GetAllFields will return all the Fields associated with the selected report

        Dim ReportFieldsArray As Object
        ' A parent whose text contains "<Right click for new query>" marks a custom query, whose
        ' fields are looked up by report ID alone. Other reports also pass the class name derived
        ' from the parent tab text.
        If Not tvwEnterprise.SelectedNode.Parent.Text.Contains("<Right click for new query>") Then
            ReportFieldsArray = objADQueryAPI.GetAllFields(CurrentReportID, GetProgIDClassNameForTab(tvwEnterprise.SelectedNode.Parent.Text))
        Else
            ReportFieldsArray = objADQueryAPI.GetAllFields(CurrentReportID)
        End If

        objADQueryAPI = Nothing


        objCustomViewInfo = New CustomSelectionInfo
        objCustomViewInfo.DefaultFieldList = ReportFieldsArray
        ' The columns the grid already shows become the dialog's preselected fields. For example,
        ' a header string "[Name],[Mail]" becomes "Name,Mail" and then the array {"Name", "Mail"}.
        strSelectedFieldList = BuildColumnHeaderString(grdReportData)
        If Not String.IsNullOrEmpty(strSelectedFieldList) Then
            'Remove "[" ,"]" and "," characters so that the strin can be split into array
            strSelectedFieldList = strSelectedFieldList.Replace("[", String.Empty)
            strSelectedFieldList = strSelectedFieldList.Replace("]", String.Empty)
            Dim char1 As Char() = {","c}
            Dim arraySelFields = strSelectedFieldList.Split(char1)
            objCustomViewInfo.SelectedFieldList = arraySelFields
        Else
            ' With no headers in the grid, every field of the report starts out selected.
            objCustomViewInfo.SelectedFieldList = ReportFieldsArray
        End If
        ' Cleared before the dialog opens, so after it closes a True value means the user changed
        ' the selection.
        objCustomViewInfo.IsDirty = False
        objCustomViewInfo.ReportID = CurrentReportID
        objCustomViewInfo.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedCustomReport
        objForm = New frmCustomView
        objForm.CustomViewSelectionInfo = objCustomViewInfo
        ' Modal: the code below runs only after the dialog closes, and it reads the results from
        ' objCustomViewInfo, which the dialog holds a reference to.
        objForm.ShowDialog(My.Forms.MainForm)
        objForm.Dispose()

        If objCustomViewInfo.IsDirty Then
            strOrignialQuery = ReportViewerSQLQuery
            ' Everything from the first "where" to the end is kept. For example, "Select a,b from
            ' T where x=1" keeps "where x=1", and selecting only c gives "Select c from T where
            ' x=1".
            Dim iWherePosition As Integer = InStr(strOrignialQuery, "where")
            If iWherePosition > 0 Then strOriginalWhereClauseString = Mid(strOrignialQuery, iWherePosition)
            ' When the dialog returns no field list, no SELECT part is built and strNewQuery stays
            ' empty.
            If Not String.IsNullOrEmpty(objCustomViewInfo.CommaSeperatedSelectedFieldList) Then
                strNewQuery = "Select " & objCustomViewInfo.CommaSeperatedSelectedFieldList & " from " & ReportTableName
            End If

            If Not Len(Trim(strOriginalWhereClauseString)) = 0 Then

                ' The kept text starts at the found "where", so it is at least five characters
                ' long and Substring(0, 5) cannot run past its end.
                If strOriginalWhereClauseString.Trim.Substring(0, 5).ToLower() = "where" Then

                    strNewQuery = strNewQuery & Space(1) & strOriginalWhereClauseString
                End If

            End If

            SetGridPropertiesForTabType(0, grdReportData)

            FillDGridEx(grdReportData, strNewQuery, _reportDBName, SelectedTab, DataGridViewColumnSortMode.Automatic, False)

            ' The filter choice is read before the combos are cleared and reloaded, so it can be
            ' put back afterwards. A combo with no selected item gives an empty string.
            Dim strTempFieldText As String = If(cboField.SelectedIndex >= 0, cboField.Items(cboField.SelectedIndex).ToString(), String.Empty)
            Dim strTempOperatorText As String = If(cboOperator.SelectedIndex >= 0, cboOperator.Items(cboOperator.SelectedIndex).ToString(), String.Empty)
            Dim strTempValueText As String = txtValue.Text

            cboField.Items.Clear()
            cboOperator.Items.Clear()
            txtValue.Text = String.Empty

            ' The field combo is refilled only when the new query returned rows, so an empty
            ' result leaves it empty and the old filter is not restored.
            If grdReportData.RowCount > 0 Then
                FieldList = BuildColumnHeaderString(grdReportData)
                FieldLoader.LoadFieldsToCombo(cboField, FieldList)
            End If
            UpdateAdvancedFilterState(Not _showCustomQueriesOnly)
            ' The old filter text is put back only when the rebuilt field combo has entries and a
            ' field had been selected before the reload.
            If cboField.Items.Count > 0 AndAlso Not String.IsNullOrEmpty(strTempFieldText) Then
                cboField.Text = strTempFieldText
                cboOperator.Text = strTempOperatorText
                txtValue.Text = strTempValueText
            End If

            ShowDataOrNoDataMessage()
            InvalidateMDIToolBar(False)


            'If all the fields are included in the customview information, then remove the [C] from
            'Selection info if it is applied for the current node. 
            If objCustomViewInfo.IsCustomized Then
                ' Tag "C" records that a column customization is applied. The next call to
                ' SetCustomized reads it back to update the menu item.
                Me.Tag = "C"
            Else
                Me.Tag = String.Empty
            End If

            IsCustomized = objCustomViewInfo.IsCustomized
            CustomizedFieldList = objCustomViewInfo.CommaSeperatedSelectedFieldList
            SetCustomized(Me.Tag.Contains("C"))

            InvalidateToolBar(False)

            ' Both query properties take the rebuilt SELECT, so a later customization reads this
            ' query, and its WHERE clause, as its starting point.
            ReportSQLQuery = strNewQuery
            ReportViewerSQLQuery = strNewQuery
        End If

    End Sub

    ''' <summary>
    ''' Shows whether a column customization is applied: the menu item is checked and labelled
    ''' "(Applied)" when the flag is True, and unchecked with red text otherwise.
    ''' </summary>
    Public Sub SetCustomized(ByRef ABFilteredFlag As Boolean)
        If ABFilteredFlag Then
            customize.Checked = True
            customize.Text = "Add/Remove columns (Applied)"
            customize.ForeColor = SystemColors.WindowText
        Else
            customize.Checked = False
            customize.Text = "Add/Remove columns"
            customize.ForeColor = Color.Red
        End If
    End Sub

    ''' <summary>
    ''' Each click first resets every cell's background to the default color. With empty search
    ''' text, that only clears earlier highlights; a non-empty text is searched only when the grid
    ''' has at least one row.
    ''' </summary>
    Private Sub HandleFindButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptionsButton.Click
        'Sets focus on the grid and intiate searching
        Dim objFindData As Reporting.ReportSearcher
        grdReportData.Focus()
        Dim grdData As DataGridView = grdReportData
        With grdData
            .DefaultCellStyle.BackColor = ReportConstants.CELL_DEFAULT_BACK_COLOR
            ClearGridDefaultBackColor(grdData, ReportConstants.CELL_DEFAULT_BACK_COLOR)
            If Len(Trim(QuickFilterTextBox.Text)) = 0 Then
                Exit Sub
            Else
                If .RowCount >= 1 Then
                    Dim strFindText As String = Trim(QuickFilterTextBox.Text)
                    objFindData = New Reporting.ReportSearcher
                    objFindData.FindDataInReport(grdData, strFindText)
                    objFindData = Nothing
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Pressing Enter (character code 13) in the quick filter box runs the same search as the
    ''' button, then returns focus to the box so the user can keep typing.
    ''' </summary>
    Private Sub HandleFindKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles QuickFilterTextBox.KeyPress
        Dim ikey As Integer
        ikey = AscW(e.KeyChar)
        If ikey = 13 Then
            grdReportData.Focus()
            HandleFindButtonClick(Me.OptionsButton, New System.EventArgs())
            QuickFilterTextBox.Focus()
        End If
        e.KeyChar = ChrW(ikey)
        If ikey = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the custom query wizard with the directory credentials of this window's connection. A
    ''' connection set to use the current user passes empty user name and password, and a missing
    ''' connection object is only logged, so the wizard then opens with empty domain and
    ''' credentials.
    ''' </summary>
    Private Sub HandleNewQueryClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopyMenuItem.Click, SaveMenuItem.Click
        'If it is called from the EditQuery right menu item on the currently selected custom query node, then
        'the wizard is opened in edit mode for that custom query.


        Dim strDomainName As String = ""
        Dim userName As String = ""
        Dim userPassword As String = ""
        Dim objConnectionobject As Reporting.ReportPropertyStore = Nothing
        '===================================================================
        'Get the connection object by passing the unique connection ID of this window

        If ReportConstants.gobjConnectionMGR.GetConnectionObject(ConnectionId, objConnectionobject) Then

            strDomainName = objConnectionobject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName) 'Fetch DNS Domain Name rather than passing Domain path
            If objConnectionobject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption) = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser Then
                userName = ""
                userPassword = ""
            Else
                userName = objConnectionobject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
                userPassword = objConnectionobject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword)
            End If
        Else
            StartupHelpers.WriteToLog(Err.Number, "GetConnectionObject returned nothing", "mFunctions", "PrepareCustomReport", "")
        End If
        Dim frmCusomQueryWizard As New CustomQueryWizard(DirectoryServer, DefaultDomain, strDomainName, userName, userPassword)
        ' Only a sender named "cmnuEditQuery" opens the wizard in edit mode, on the node last
        ' chosen by a right click.
        If sender.Name = "cmnuEditQuery" Then
            frmCusomQueryWizard.ISEditMode = True
            frmCusomQueryWizard.CurrentNodeName = Trim(SelectedQueryNode.Text)
        End If

        ' A new tree node is added only for a newly created query. An edit leaves the tree as it
        ' is.
        If frmCusomQueryWizard.ShowDialog() = Windows.Forms.DialogResult.OK AndAlso Not frmCusomQueryWizard.ISEditMode Then

            'After the custom query is created successfully, have to create a new node with and add it to 
            'the tree hierarchy.

            If tvwEnterprise.Nodes.Find("customqueries", True) IsNot Nothing Then
                Dim newQueryNode As System.Windows.Forms.TreeNode
                ' The node key is "QCustom-" plus the trimmed query name, the same form that
                ' HandleAfterLabelEdit gives a renamed node. Both image keys are "dsquery", which
                ' the context menu and click handlers use to tell query nodes from the folder.
                newQueryNode = tvwEnterprise.Nodes.Item("customqueries").Nodes.Add("QCustom-" & Trim(frmCusomQueryWizard.CustomQueryName), _
                                                                             Trim(frmCusomQueryWizard.CustomQueryName), _
                                                                             "dsquery", "dsquery")
                newQueryNode.ContextMenuStrip = GridContextMenu
            End If

        End If
        frmCusomQueryWizard.Dispose()


    End Sub

    ''' <summary>
    ''' On Error Resume Next makes any failure while opening help silent. The help topic is loaded
    ''' from the .CHM file in the application's startup folder.
    ''' </summary>
    Private Sub HandleHelpClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExpandAllMenuItem.Click
        On Error Resume Next
        Dim strCHMPath As String

        strCHMPath = StartupHelpers.ProgramFilePath("EVRENO.CHM", True)
        LaunchHelpFile(Me, Application.StartupPath & "\EVRENO.CHM", "EVRENO.chm::/how-do-i/reports/quick/how-to-create-custom-ldap-query-report.html")
    End Sub

    Private Sub HandleDeleteQueryClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowDetailsMenuItem.Click
        ' The tree node is removed only when the database delete returns True. A failed delete
        ' shows the exception message and leaves the node in place.
        If DeleteCustomQueryFromDB(SelectedQueryNode.Text) Then tvwEnterprise.Nodes.Remove(SelectedQueryNode)
    End Sub

    ''' <summary>
    ''' Opens the settings database through the Jet OLE DB provider and deletes every row for the
    ''' query name from the main, fields-list and details tables, in that order. An empty name
    ''' deletes nothing. Any exception is shown in a message box and gives False.
    ''' </summary>
    Public Function DeleteCustomQueryFromDB(ByVal CustomQueryName As String) As Boolean
        '===================================================================
        'Deletes the custom query and its details from the settings database
        '===================================================================

        'Set local variables
        Dim strCustomQueryDBPath As String = String.Empty
        Dim strSQL As String = ""
        Dim oDB As Object
        Dim oRs As Object
        oDB = Nothing
        oRs = Nothing
        DeleteCustomQueryFromDB = False 'default

        Try
            'Delete the Custom Query from DB
            strCustomQueryDBPath = EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src")
            oDB = CreateObject("ADODB.Connection")
            oDB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & strCustomQueryDBPath)


            If oDB.State Then
                If Not String.IsNullOrEmpty(CustomQueryName) Then
                    ' The name is bound to the "?" placeholder as a parameter rather than joined
                    ' into the SQL text, so quotes in a query name do not change the statement.
                    ExecuteCustomQueryCommand(oDB, "Delete * from [tblCustomQueryMain] where [Custom Query Name] = ?", CustomQueryName)
                    ExecuteCustomQueryCommand(oDB, "Delete * from [tblCustomQueryFieldsList] where [Custom Query Name] = ?", CustomQueryName)
                    ExecuteCustomQueryCommand(oDB, "Delete * from [tblCustomQueryDetails] where [Custom Query Name] = ?", CustomQueryName)
                End If
                oDB.Close()
            End If


            DeleteCustomQueryFromDB = True

        Catch ex As Exception
            MsgBox(ex.Message)
            DeleteCustomQueryFromDB = False
        Finally
            ' Releases the connection whether or not an exception occurred; a connection that is
            ' still open is closed first.
            If Not oRs Is Nothing Then
                If oRs.State Then oRs.Close()
                oRs = Nothing
            End If
            If Not oDB Is Nothing Then
                If oDB.State Then oDB.Close()
                oDB = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Each value becomes a positional parameter named p0, p1 and so on, appended in order. ADO
    ''' binds positional parameters to the "?" placeholders left to right, so arrValues must list
    ''' the values in placeholder order.
    ''' </summary>
    Private Sub ExecuteCustomQueryCommand(ByVal oDB As Object, ByVal strSQL As String, ByVal ParamArray arrValues() As Object)
        'Runs a statement against the settings database with its values passed as parameters
        Dim oCmd As Object = CreateObject("ADODB.Command")
        oCmd.ActiveConnection = oDB
        oCmd.CommandText = strSQL
        For iIndex As Integer = 0 To arrValues.Length - 1
            oCmd.Parameters.Append(oCmd.CreateParameter("p" & iIndex, 202, 1, 255, arrValues(iIndex)))
        Next
        oCmd.Execute(, , 128)
    End Sub

    ''' <summary>
    ''' Label editing is switched on only for this rename. HandleAfterLabelEdit switches it off
    ''' again when the edit ends.
    ''' </summary>
    Private Sub HandleRenameQueryClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowHeadersMenuItem.Click
        tvwEnterprise.LabelEdit = True
        SelectedQueryNode.BeginEdit()
    End Sub

    ''' <summary>
    ''' On the folder node, its children are cleared and the custom queries are reloaded into it. On
    ''' a query node, the after-select handler is replayed to run that query again.
    ''' </summary>
    Private Sub HandleNodeActivated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetLayoutMenuItem.Click
        If SelectedQueryNode IsNot Nothing Then
            If SelectedQueryNode.ImageKey = "folder" Then
                SelectedQueryNode.Nodes.Clear()
                AddCustomQueriestoTree(SelectedQueryNode)
            Else
                OnTreeViewAfterSelect(tvwEnterprise, New TreeViewEventArgs(SelectedQueryNode))
            End If
        End If
    End Sub

    ''' <summary>
    ''' The edit is cancelled when the trimmed label is empty or the database rename fails. If the
    ''' user cancels the edit, e.Label is Nothing, and Trim turns that into an empty string.
    ''' </summary>
    Private Sub HandleAfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles tvwEnterprise.AfterLabelEdit
        'Code to update Custom Query name in the DB
        If Not (Not String.IsNullOrEmpty(Trim(e.Label)) AndAlso UpdateCustomQueryNameinXML(Trim(e.Label), e.Node.Text)) Then
            e.CancelEdit = True
        Else
            e.Node.Name = "QCustom-" & Trim(e.Label)
            ' Cancelling even a successful edit keeps the raw typed label from being applied. The
            ' next line sets the trimmed text instead, and the node key follows the "QCustom-"
            ' form that new nodes use.
            e.CancelEdit = True 'Required to prevent the edited-name to be shown up.
            e.Node.Text = Trim(e.Label)
        End If

        tvwEnterprise.LabelEdit = False

    End Sub

    ''' <summary>
    ''' Renames the query in the same three settings tables that DeleteCustomQueryFromDB clears.
    ''' Each UPDATE passes the new name first and the old name second, matching the order of the two
    ''' "?" placeholders. Failures are logged and return False.
    ''' </summary>
    Public Function UpdateCustomQueryNameinXML(ByVal NewCustomQueryName As String, ByVal OLDCustomQueryName As String) As Boolean
        '===================================================================
        'Renames the custom query that is stored in the settings database

        'Set local variables
        Dim strCustomQueryDBPath As String = String.Empty
        Dim strSQL As String = ""
        Dim oDB As Object
        Dim objDataset As New DataSet
        Dim objDataTable As New DataTable("tblCustomQuery")
        Dim NewDataRow As DataRow = Nothing
        oDB = Nothing
        Dim arrAllRows As DataRow() = Nothing
        UpdateCustomQueryNameinXML = False  'default

        Try

            strCustomQueryDBPath = EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src")


            oDB = CreateObject("ADODB.Connection")
            oDB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & strCustomQueryDBPath)
            If oDB.State Then
                If Not String.IsNullOrEmpty(NewCustomQueryName) Then
                    ExecuteCustomQueryCommand(oDB, "UPDATE tblCustomQueryMain SET [Custom Query Name]= ? where [Custom Query Name] = ?", NewCustomQueryName, OLDCustomQueryName)
                    ExecuteCustomQueryCommand(oDB, "UPDATE tblCustomQueryFieldsList SET [Custom Query Name]= ? where [Custom Query Name] = ?", NewCustomQueryName, OLDCustomQueryName)
                    ExecuteCustomQueryCommand(oDB, "UPDATE tblCustomQueryDetails SET [Custom Query Name]= ? where [Custom Query Name] = ?", NewCustomQueryName, OLDCustomQueryName)
                End If
                oDB.Close()
            End If


            UpdateCustomQueryNameinXML = True
            arrAllRows = Nothing
            Return True
        Catch ex As Exception
            StartupHelpers.WriteToLog("frmQuickReports", "UpdateCustomQueryNameinXML", ex.Message, 0, "", "")
            UpdateCustomQueryNameinXML = False

        Finally

            If Not oDB Is Nothing Then
                If oDB.State Then oDB.Close()
                oDB = Nothing
            End If

        End Try
    End Function


    ''' <summary>
    ''' A folder node shows only the new-query item. A query node shows the edit, delete and rename
    ''' items, which are wired to HandleNewQueryClick, HandleDeleteQueryClick and
    ''' HandleRenameQueryClick. Nodes with other image keys leave visibility as it was last set.
    ''' </summary>
    Private Sub HandleContextMenuOpening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles GridContextMenu.Opening
        If SelectedQueryNode.ImageKey = "folder" Then
            CopyMenuItem.Visible = True
            SaveMenuItem.Visible = False
            ShowDetailsMenuItem.Visible = False
            ShowHeadersMenuItem.Visible = False

        ElseIf SelectedQueryNode.ImageKey = "dsquery" Then
            CopyMenuItem.Visible = False
            SaveMenuItem.Visible = True
            ShowDetailsMenuItem.Visible = True
            ShowHeadersMenuItem.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' For every cell being painted, MergeSelectedRow is called once for each column index of the
    ''' grid.
    ''' </summary>
    Private Sub HandleCellPaintingMerge(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles grdReportData.CellPainting

        For iRowIndex As Integer = 0 To grdReportData.ColumnCount - 1
            MergeSelectedRow(grdReportData, iRowIndex, e)
        Next

    End Sub

    ''' <summary>
    ''' A VB Collection is 1-based, so removing item 1 until Count is zero empties it. Because the
    ''' parameter is ByRef, the caller's variable is also set to Nothing.
    ''' </summary>
    Private Sub ClearCollection(ByRef objCollection As Collection)
        If objCollection Is Nothing Then Exit Sub
        Do While objCollection.Count > 0
            objCollection.Remove(1)
        Loop
        objCollection = Nothing
    End Sub

    ''' <summary>
    ''' Removes this window's connection from the shared connection manager and clears the saved
    ''' filters. Errors are logged, not raised.
    ''' </summary>
    Private Sub HandleFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        'Performs necessary cleanup

        Try
            FieldLoader = Nothing
            Cursor.Current = Cursors.WaitCursor
            My.Forms.MainForm.sbrMain.Items("msg").Text = "Performing cleanup..."

            ReportConstants.gobjConnectionMGR.RemoveConnection(CurrentConnectionObjectID)

            ClearCollection(_savedFilters)
            ' The count is decremented before InvalidateMDIToolBar runs, so closing the last
            ' window brings it to zero and disables all of the main form's report menu items.
            ReportConstants.giActiveWindowsCount = ReportConstants.giActiveWindowsCount - 1 'Decrement the active windows count
            InvalidateMDIToolBar(False)
            My.Forms.MainForm.sbrMain.Items("msg").Text = ""
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmQuickReports", "FormClosed", "")
        End Try

    End Sub

    ''' <summary>
    ''' Acts only while the status label is underlined. The report ID joins the DC name and the tab,
    ''' with "-\custom\-" in between for custom queries; for example, DC "dc1" and tab "Users" give
    ''' "dc1-Users" or "dc1-\custom\-Users".
    ''' </summary>
    Private Sub CheckReportStatus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblReportStatus.Click
        Dim objReportInfo As Reporting.ReportInfo = Nothing
        Dim strReportID As String

        Dim strConnectionObjectID As String = GetSelectedDomainName

        If tvwEnterprise.SelectedNode.Parent.Text.Contains("<Right click for new query>") = False Then
            strReportID = ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, ConnectionId) & "-" & SelectedTab
        Else
            strReportID = ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, ConnectionId) & "-" & "\custom\" & "-" & SelectedTab

        End If

        If lblReportStatus.Font.Underline Then
            If ReportConstants.gobjReportInfoMGR.GetReportInfoObject(strReportID, objReportInfo) Then

                ' The error dialog opens if either error count is non-zero. Otherwise the user is
                ' told to click the tab to see the newer data.
                If objReportInfo.ADEnumerationErrorsCount <> 0 Or objReportInfo.ReportErrorsCount <> 0 Then
                    ShowErrorDialog(objReportInfo)
                Else
                    MsgBox("The report status for " & Quotes(SelectedTab) & " has changed since the last run. Please click on the tab to view the latest report data.", MsgBoxStyle.Information, "EVRENO")

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Tree selection is blocked while _isCustomized is set or the node lock is on.
    ''' </summary>
    Private Sub HandleBeforeNodeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvwEnterprise.BeforeSelect
        If _isCustomized Then e.Cancel = True
        If IsNodeLocked Then e.Cancel = True

    End Sub

    ''' <summary>
    ''' On Error Resume Next skips any line that fails, so one missing menu item does not stop the
    ''' others from being set.
    ''' </summary>
    Public Sub InvalidateMDIToolBar(ByRef blnDisableAllButtons As Boolean)
        '===================================================================
        'Purpose: Enables/Disables the toolbar buttons applicable for the mdi form.
        'Inputs:  ByRef Boolean blnDisableAllButtons - If this flag is set to TRUE, then completly disables 
        '                                              the buttons
        Dim blnEnableStatus As Boolean
        Dim blnGridHasValues As Boolean
        Dim blnGridHasRows As Boolean

        On Error Resume Next
        With My.Forms.MainForm
            'set the local boolean variables for debug code readability
            If ReportConstants.giActiveWindowsCount = 0 Or blnDisableAllButtons Then
                'If all child windows have been closed (i.e Querye results window or Active connection deleted) 
                'then disable all buttons since they are not applicable for the Active Directory hierarchy window.

                .mnuFileConnectAs.Enabled = False
                .mnuFileNewWindow.Enabled = False
                .mnuViewRefreshData.Enabled = False
                .ExitMenuItem.Enabled = False
                .mnuFileExport.Enabled = False
                .PasteMenuItem.Enabled = False

            Else
                ' Export and paste need at least one grid row. Refresh and the exit menu item also
                ' need a selected report node.
                blnGridHasValues = (grdReportData.RowCount >= 0)
                blnGridHasRows = (grdReportData.RowCount >= 1)

                .mnuFileNewWindow.Enabled = False
                blnEnableStatus = IsReportNodeSelected

                .mnuFileConnectAs.Enabled = False
                .ExitMenuItem.Enabled = blnGridHasValues And blnEnableStatus
                .mnuViewRefreshData.Enabled = blnGridHasValues And blnEnableStatus
                .mnuFileExport.Enabled = blnGridHasRows And blnEnableStatus
                .PasteMenuItem.Enabled = blnGridHasRows And blnEnableStatus

            End If
        End With
    End Sub

    ''' <summary>
    ''' Clicking the folder or a query node clears the customized flag, which allows selection again
    ''' in HandleBeforeNodeSelect. It also resets all custom query node colors to black.
    ''' </summary>
    Private Sub HandleNodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick
        Dim node As TreeNode
        'Node details must be updated only if the user explicitly clicked a node.
        Me._isCustomized = False
        If e.Node.ImageKey = "folder" OrElse e.Node.ImageKey = "dsquery" Then
            grdReportData.Enabled = True

            For Each nodeGetColor As TreeNode In tvwEnterprise.Nodes("customqueries").Nodes
                nodeGetColor.ForeColor = Color.Black
                Me._isCustomized = False
            Next

            ' A right click records the node for the context-menu handlers and attaches the menu
            ' to the "customqueries" node. Other clicks refresh the main form's menu state and
            ' this form's toolbar.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                SelectedQueryNode = e.Node

                node = tvwEnterprise.Nodes("customqueries")
                node.ContextMenuStrip = GridContextMenu

            ElseIf Not e.Button = Windows.Forms.MouseButtons.Right Then

                InvalidateMDIToolBar(False)
                InvalidateToolBar(False)
            End If
        End If
    End Sub

End Class
End Namespace
