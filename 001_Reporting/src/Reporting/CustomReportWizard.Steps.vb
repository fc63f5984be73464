' Runs a four-step custom report wizard: ToggleFrames hides every step panel, then shows and,
' where flags say so, loads the one for CurrentStep (object, fields, criteria, save). When the
' Next button reads "&Finish" it instead checks the name and description, saves the report, its
' fields and its filter criteria, raises OnCustomReportSave and closes the form. UpdateNextButton
' and SetFieldButtons enable buttons from what is currently selected. LoadReportsForADObject
' builds the available-fields tree with one "tab-" keyed node per tab, and AddFieldToTreeView
' reinserts fields under those keys. Window redraw stays locked while panels switch and is
' released before each exit.
#Region "Imports"
Imports EVRENOManager60
Imports EVRENOManager60.Support
Imports EVRENOManager60.Support.Common
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
#End Region

Namespace Reporting
Partial Friend Class CustomReportWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Field collection handed to SaveCustomReportDetails; emptied in place or created when step 2
    ''' rebuilds its lists.
    ''' </summary>
    Private _reportFields As Collection
    ''' <summary>
    ''' Object class passed to the save calls, to AddTabInfoToCollection and to the
    ''' OnCustomReportSave event.
    ''' </summary>
    Private _objectClassName As String

    ''' <summary>
    ''' Called on each step change and on Finish; errors are logged and then run the same cleanup as
    ''' a normal exit.
    ''' </summary>
    Private Sub ToggleFrames()
        Dim vFieldNames As Object
        Dim vFieldDataTypes As Object
        Dim vReportCriteria As Object
        Dim sDescription As String
        Dim sReportName As String
        Dim vADTableNames As Object
        Dim asFields As List(Of AttributeInfo)
        Dim sFilterCriteriaName As String
        Dim bSaved As Boolean

        On Error GoTo ErrProcess

        ' Starts as an empty string rather than Nothing, so the IsNothing test in step 3 passes
        ' unless GetSelectedFieldList sets it to Nothing.
        vFieldNames = ""
        vFieldDataTypes = Nothing
        vReportCriteria = Nothing
        vADTableNames = Nothing

        ' Stays False while panels switch and is set back to True only after the field-selection
        ' panel is shown.
        _fieldsReady = False

        ' Redraw is suppressed so hiding and showing panels does not flicker; ErrHandler releases
        ' it on every path through the method.
        ReportConstants.LockWindowUpdate(Me.Handle.ToInt32())

        UpdateActionLabel()
        UpdateDescription()
        ' All step panels are hidden first; the Select Case below makes only the current step's
        ' panel visible.
        fraObjectSelection.Visible = False
        fraReportCriteria.Visible = False
        fraFieldsSelection.Visible = False

        If CurrentStep = LastStep Then
            fraSaveReport.Visible = True
        Else
            fraSaveReport.Visible = False
        End If

        ' Finish is detected by the button caption, which ErrHandler sets on the call that reaches
        ' LastStep, so saving happens on the next call.
        If cmdNext.Text = "&Finish" Then
            sReportName = Trim(txtCustomReportName.Text)
            sDescription = Trim(txtCustomReportDesc.Text)
            ' Redraw is released before any message box or focus change so the user can see them.
            ReportConstants.LockWindowUpdate(0)
            If Len(Trim(txtCustomReportName.Text)) = 0 Then
                MsgBox("Specify a name for the report.", MsgBoxStyle.Exclamation, "EVRENO")
                If txtCustomReportName.Enabled Then txtCustomReportName.Focus()
                Exit Sub
            End If
            If Len(Trim(txtCustomReportDesc.Text)) = 0 Then
                MsgBox("Specify a description for custom report.", MsgBoxStyle.Exclamation, "EVRENO")
                If txtCustomReportDesc.Enabled Then txtCustomReportDesc.Focus()
                Exit Sub
            End If
            ' Duplicate and reserved-name checks apply only when creating, because the name of an
            ' edited report is not changed here.
            If WizardMode = WizardEditModeEnum.ModeCreate Then
                If ReportFunctions.IsCustomReportExists(CurrentPath("EVRENOCustom.src"), sReportName) Then
                    MsgBox("A custom report called " & ReportFunctions.Quotes(sReportName) & " already exists.", MsgBoxStyle.Exclamation, "EVRENO")
                    If txtCustomReportName.Enabled Then txtCustomReportName.Focus()
                    Exit Sub
                ElseIf ReportFunctions.IsReservedReportName(sReportName) Then
                    MsgBox("The specified report name is reserved for EVRENO use. Specify a different name for the custom report.", MsgBoxStyle.Exclamation, _
                           "EVRENO")
                    If txtCustomReportName.Enabled Then txtCustomReportName.Focus()
                    Exit Sub
                ElseIf ReportFunctions.IsWindowsReservedReportName(sReportName) Then
                    MsgBox("The custom report name cannot be named with con,lpt0,lpt1,lpt2,lpt3,lpt4,lpt5,lpt6,lpt7,lpt8,lpt9." & vbCrLf & _
                           "Enter a different report name.", 48, "EVRENO")
                    If txtCustomReportName.Enabled Then txtCustomReportName.Focus()
                    Exit Sub
                End If
            End If
            sFilterCriteriaName = _connectionSettings.FilterCriteriaName
            ' Every occurrence of the volatile-filter token in the filter name is replaced with
            ' the report name, so the criteria are saved under a name tied to this report.
            If InStr(sFilterCriteriaName, "__@EVRENOVolatileFilter@__") > 0 Then
                sFilterCriteriaName = Replace(sFilterCriteriaName, "__@EVRENOVolatileFilter@__", sReportName)
            End If
            ' The report name is used as both the report ID and the display name, and the type is
            ' fixed to object-based custom report before anything is saved.
            PopulateCriteria(_connectionSettings, _connectionSettings.IsDirty, _connectionSettings.ReportCriteria, _
                     sFilterCriteriaName, _connectionSettings.FieldList, _
                     _connectionSettings.FieldDataTypeList, sReportName, sReportName, ReportTypeEnum.ReportTypeObjectBasedCustomReport)
            ReportConstants.LockWindowUpdate(Me.Handle.ToInt32())
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

            asFields = GetSelectedAttributes()
            If WizardMode = WizardEditModeEnum.ModeCreate Then
                ' Each save depends on the previous one: details are saved only if the report
                ' entry was written, and criteria only if both succeeded; bSaved is set only when
                ' the whole chain finishes.
                If Me.SaveCustomReport(sReportName, sDescription, _objectClassName, "9.0.00", CurrentPath("EVRENOCustom.src"), ReportConstants.CustomReportSource.CustomReportUserDefined) Then
                    If Me.SaveCustomReportDetails(sReportName, _objectClassName, lvwSelectedFields, _reportFields, asFields) Then
                        'Save the filters selected
                        If Not String.IsNullOrEmpty(Trim(sFilterCriteriaName)) Then
                            ReportFunctions.SaveReportCriteria(_connectionSettings)
                        End If
                        ' Runs even when no filter name was set, so the report is then recorded
                        ' with an empty filter name.
                        ReportFunctions.SetReportCriteriaInfo(String.Empty, sReportName, 2, sFilterCriteriaName)
                        bSaved = True
                        MsgBox("Custom report created successfully.", MsgBoxStyle.Information, "EVRENO")
                        RaiseEvent OnCustomReportSave(_objectClassName, _adObjectDisplayName, sReportName)
                    End If
                End If
            Else
                ' In edit mode the report entry is not rewritten; only the field details are saved
                ' and the description is updated separately.
                If Me.SaveCustomReportDetails(sReportName, _objectClassName, lvwSelectedFields, _reportFields, asFields) Then
                    ReportFunctions.SetCustomReportDescription(CurrentPath("EVRENOCustom.src"), sReportName, Trim(txtCustomReportDesc.Text))
                    'Save the filters selected
                    If Not String.IsNullOrEmpty(Trim(sFilterCriteriaName)) Then
                        ReportFunctions.SaveReportCriteria(_connectionSettings)
                    End If
                    ' An empty criteria box clears the filter name recorded for the report, even
                    ' if criteria were saved just above.
                    If String.IsNullOrEmpty(txtReportCriteria.Text) Then sFilterCriteriaName = String.Empty
                    ReportFunctions.SetReportCriteriaInfo(String.Empty, sReportName, 2, sFilterCriteriaName)
                    bSaved = True
                    MsgBox(ReportFunctions.Quotes(sReportName) & " has been updated.", MsgBoxStyle.Information, "EVRENO")
                    RaiseEvent OnCustomReportSave(_objectClassName, _adObjectDisplayName, sReportName)
                End If
            End If
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
            ReportConstants.LockWindowUpdate(0)
            ' Any failed save step leaves bSaved False, so the wizard stays open with its inputs
            ' intact.
            If Not bSaved Then
                MsgBox("The custom report could not be saved.", MsgBoxStyle.Exclamation, "EVRENO")
                Exit Sub
            End If
            Me.Close()
            Exit Sub
        End If

        Select Case CurrentStep
            Case 1
                ' The object tree is loaded and a first node selected only once for the life of
                ' the form.
                If Not _isInitialized Then
                    _isInitialized = True
                    LoadADObjectsToTree(tvwADObjects)
                    If Me.WizardMode = WizardEditModeEnum.ModeCreate Then
                        If tvwADObjects.Nodes.Count > 0 Then
                            Me.tvwADObjects.SelectedNode = Me.tvwADObjects.Nodes(0)
                            ' The selection handler is called directly because setting
                            ' SelectedNode in code does not pass through the user's selection
                            ' path.
                            Me.OnObjectNodeSelected(tvwADObjects, New TreeViewEventArgs(tvwADObjects.SelectedNode, TreeViewAction.Unknown))
                        End If
                    Else
                        If tvwADObjects.Nodes.Count > 0 Then
                            If Not String.IsNullOrEmpty(Me.ADObjectClassName) Then
                                ' In edit mode the report's own class node is selected, then the
                                ' tree is disabled so the object cannot be changed; it is enabled
                                ' briefly so the colour change applies.
                                Me.tvwADObjects.SelectedNode = Me.tvwADObjects.Nodes(ADObjectClassName)
                                Me.tvwADObjects.Enabled = True
                                Me.tvwADObjects.HideSelection = True
                                Me.tvwADObjects.SelectedNode.ForeColor = Color.Black
                                Me.tvwADObjects.Enabled = False
                                Me.OnObjectNodeSelected(tvwADObjects, New TreeViewEventArgs(tvwADObjects.SelectedNode, TreeViewAction.Unknown))
                            End If
                        End If
                    End If
                End If
                ' There is no earlier step, so Back is off.
                Me.cmdBack.Enabled = False
                UpdateNextButton()
                fraObjectSelection.Visible = True
                fraObjectSelection.BringToFront()
            Case 2
                ' Field lists are rebuilt only when _isDirty is set, and the flag is cleared, so
                ' coming back to step 2 keeps the user's current selections.
                If _isDirty Then
                    ToggleReviewTab()
                    InitializeAttributeTree()
                    _isDirty = False
                    Me.lblObjectName.Text = _adObjectDisplayName
                    Me.cboReports.Items.Clear()
                    Me.lvwAvailableFields.Items.Clear()
                    Me.lvwSelectedFields.Items.Clear()
                    Me.tvwAvailableFields.Nodes.Clear()
                    ' Existing collections are emptied in place and new ones created only when
                    ' none exist yet.
                    If Not _fieldCollections Is Nothing Then
                        ClearCollection(_fieldCollections)
                    End If
                    If Not _reportFields Is Nothing Then
                        ClearCollection(_reportFields)
                    End If
                    If _fieldCollections Is Nothing Then
                        _fieldCollections = New Collection
                    End If
                    If _reportFields Is Nothing Then
                        _reportFields = New Collection
                    End If
                    ' Tabs and fields for the object are loaded first so that, in edit mode, the
                    ' saved report fields can then be applied over them.
                    LoadReportsForADObject(_adObjectDisplayName)
                    If Me.WizardMode = WizardEditModeEnum.ModeEdit Then
                        LoadReportFields(Me.CustomReportName, CurrentPath("EVRENOCustom.src"))
                        LoadDynamicAttributes(Me.CustomReportName, CurrentPath("EVRENOCustom.src"), _attributeCount)
                    End If
                End If
                SetFieldButtons(False)
                UpdateNextButton()
                _fieldsReady = True
                fraFieldsSelection.Visible = True
                fraFieldsSelection.BringToFront()
                If lvwAvailableFields.Enabled Then lvwAvailableFields.Focus()
            Case 3
                ' Field names and data types are recomputed once per pending change;
                ' _criteriaDirty marks that the criteria need handling again.
                If _criteriaPending Then
                    _criteriaPending = False
                    _criteriaDirty = True
                    Dim dVariant As Object = Nothing
                    'Get the FieldDataTypes
                    GetSelectedFieldList(vFieldNames, dVariant)
                    If Not IsNothing(vFieldNames) Then
                        ' FieldList and FieldDataTypeList are updated together, and only when the
                        ' data-type list could be built.
                        If ReportFunctions.PrepareFieldDataTypeList(vFieldNames, vFieldDataTypes, dVariant) Then
                            _connectionSettings.FieldDataTypeList = vFieldDataTypes
                            _connectionSettings.FieldList = vFieldNames
                        End If
                    End If
                End If
                If WizardMode = WizardEditModeEnum.ModeEdit Then
                    ' Saved criteria of an edited report are loaded only on the first visit to
                    ' step 3, so later visits keep the user's changes.
                    If Not _criteriaLoaded Then
                        _criteriaLoaded = True
                        sFilterCriteriaName = _connectionSettings.FilterCriteriaName
                        If Not String.IsNullOrEmpty(sFilterCriteriaName) Then
                            ReportFunctions.GetReportFilterCriteria(sFilterCriteriaName, SavedFilterManager.ConditionOutputFormat.FilterConditionOutputFormatArray, 9, vReportCriteria)
                            PopulateCriteria(_connectionSettings, False, vReportCriteria, _connectionSettings.FilterCriteriaName, _
                                _connectionSettings.FieldList, _connectionSettings.FieldDataTypeList, _connectionSettings.ReportID, _
                                _connectionSettings.ReportDisplayName, _connectionSettings.ReportType)
                            ShowReportCriteria(vReportCriteria)
                            _criteriaDirty = True
                        End If
                    End If
                End If
                fraReportCriteria.Visible = True
            Case 4
                ' When creating, focus goes to the name; when editing, it goes to the description.
                If Me.WizardMode = WizardEditModeEnum.ModeCreate Then
                    If txtCustomReportName.Enabled Then txtCustomReportName.Focus()
                Else
                    If txtCustomReportDesc.Enabled Then txtCustomReportDesc.Focus()
                End If
                UpdateNextButton()
                fraSaveReport.Visible = True
                fraSaveReport.BringToFront()
        End Select

' Reached both after a normal run and through Resume after an error, so the caption update and
' redraw unlock always happen here.
ErrHandler:
        If CurrentStep = LastStep Then cmdNext.Text = "&Finish"
        'COM Release
        If Not IsNothing(vFieldNames) Then vFieldNames = Nothing
        If Not IsNothing(vFieldDataTypes) Then vFieldDataTypes = Nothing
        If Not IsNothing(vReportCriteria) Then vReportCriteria = Nothing
        If Not IsNothing(vADTableNames) Then vADTableNames = Nothing
        ReportConstants.LockWindowUpdate(0)
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        Exit Sub

ErrProcess:
        ' The error is logged and control resumes at cleanup, so the window is not left locked.
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmNewCustomReportWizard", "ToggleFrames", "")
        Resume ErrHandler
    End Sub

    ''' <summary>
    ''' Step 1 needs a selected object node and step 2 at least one selected field; steps 3 and 4
    ''' always allow Next, and any other step leaves the button unchanged.
    ''' </summary>
    Private Sub UpdateNextButton()
        Dim bButtonEnabled As Boolean
        Dim bHasItems As Boolean

        Select Case CurrentStep
            Case 1
                bHasItems = Not (tvwADObjects.SelectedNode Is Nothing)
                If bHasItems Then cmdNext.Enabled = True Else cmdNext.Enabled = False
            Case 2
                bButtonEnabled = False
                bHasItems = Not (lvwSelectedFields.Items.Count = 0)
                If bHasItems Then bButtonEnabled = True
                cmdNext.Enabled = bButtonEnabled
            Case 3, 4
                cmdNext.Enabled = True
        End Select
    End Sub

    ''' <summary>
    ''' True disables all four field buttons; False enables each one from the current counts, so
    ''' with one selected field Remove, Up and Down become enabled.
    ''' </summary>
    Private Sub SetFieldButtons(Optional ByVal bAction As Boolean = False)
        If bAction = True Then
            cmdAddField.Enabled = False
            cmdRemoveField.Enabled = False
            cmdMoveFieldUp.Enabled = False
            cmdMoveFieldDown.Enabled = False
        Else
            'Enable the control only if there are any fields available/selected
            cmdAddField.Enabled = tvwAvailableFields.Nodes.Count > 0
            cmdRemoveField.Enabled = lvwSelectedFields.Items.Count > 0
            cmdMoveFieldDown.Enabled = lvwSelectedFields.Items.Count > 0
            cmdMoveFieldUp.Enabled = lvwSelectedFields.Items.Count > 0
        End If
    End Sub

    ''' <summary>
    ''' Clears the items and sets a single-selection, full-row details view with one headerless
    ''' column.
    ''' </summary>
    Private Sub InitAvailableFieldsList(ByRef lvwTarget As ListView, ByVal sFieldName As String)
        If Not lvwTarget Is Nothing Then
            lvwTarget.Items.Clear()
            lvwTarget.View = View.Details
            lvwTarget.FullRowSelect = True
            lvwTarget.LabelEdit = False
            lvwTarget.HideSelection = False
            lvwTarget.MultiSelect = False
            lvwTarget.Columns.Add("Available Fields")
            ' The column width comes from lvwAvailableFields, not from lvwTarget: its width in
            ' twips minus 295, converted back to pixels.
            lvwTarget.Columns(0).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwAvailableFields.Width) - 295))
            lvwTarget.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        End If
    End Sub

    ''' <summary>
    ''' Inserts a field at index pos under its tab node, using the attribute name as the key and the
    ''' "field" image, and selects it.
    ''' </summary>
    Private Sub AddFieldToTreeView(ByRef objADFields As Object, ByVal sADAttributeName As String, ByVal sDisplayName As String, ByVal pos As Short, Optional ByVal sTabName As String = "")
        Dim tvwNode As TreeNode

        On Error GoTo ErrHandler

        ' The tab is found by the same lowercase "tab-" key that LoadReportsForADObject creates;
        ' if no such node exists, the indexing fails, the error is logged and nothing is inserted.
        tvwNode = objADFields.Nodes.Find("tab-" & LCase(sTabName), True)(0).Nodes.Insert(pos, sADAttributeName, sDisplayName, "field", "field")
        objADFields.SelectedNode = tvwNode

        Exit Sub

ErrHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmNewCustomReportWizard", "AddFieldToTreeView", "")
    End Sub

    ''' <summary>
    ''' Fills cboReports and tvwAvailableFields for the given object key and records each tab's
    ''' fields in _fieldCollections.
    ''' </summary>
    Private Sub LoadReportsForADObject(ByVal sOptionKey As String)
        Dim iA As Short, iIndex As Short, iCount As Short
        Dim oClass As Object
        Dim vFieldValues As Object
        Dim sProgID As String
        Dim sADTableName As String
        Dim sReportName As String
        Dim vReportList() As String
        Dim vFieldNames() As String
        Dim vFields As Object

        On Error GoTo ErrProcess

        vFieldNames = Nothing
        vFields = Nothing
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Me.cboReports.Items.Clear()

        If Not String.IsNullOrEmpty(Trim(sOptionKey)) Then
            ' The object key selects a class whose object supplies the tab list and the fields of
            ' each tab.
            sProgID = ReportFunctions.GetProgIDClassNameForTab(sOptionKey)
            oClass = ReportFunctions.CreateAppropriteClassObject(sProgID)
            ' Each entry is "ReportName;TableName".
            vReportList = oClass.GetTabNames(ReportConstants.ReportListFilter.ListForObjectBasedCustomReports)
            For iCount = 0 To UBound(vReportList)
                ' For "Users;usertable", iA is 6, giving report "Users" and table "usertable"; an
                ' entry with no semicolon makes Mid raise an error, which skips the remaining
                ' tabs.
                iA = InStr(vReportList(iCount), ";")
                sReportName = Mid(vReportList(iCount), 1, iA - 1)
                sADTableName = Mid(vReportList(iCount), iA + 1)
                vFields = oClass.GetAllFields(sADTableName)
                vFieldNames = oClass.GetTableName(sADTableName)
                Me.cboReports.Items.Add(Trim(sReportName))
                ' Tab keys are "tab-" plus the trimmed, lowercased report name; field keys below
                ' are the trimmed, lowercased field names.
                Me.tvwAvailableFields.Nodes.Add("tab-" & LCase(sReportName.Trim), sReportName.Trim, "report", "report")
                For iIndex = 0 To UBound(vFields)
                    Me.tvwAvailableFields.Nodes("tab-" & LCase(sReportName.Trim)).Nodes.Add(LCase(vFields(iIndex).Trim), vFields(iIndex).Trim, "field", "field")
                Next iIndex
                ' Only the first element returned by GetTableName is stored with the tab's fields.
                AddTabInfoToCollection(_fieldCollections, vFields, _objectClassName, Trim(sReportName), Trim(sADTableName), vFieldNames(0))
                vFields = Nothing
                vFieldNames = Nothing
            Next iCount
        End If
        ' Scrolls so the last added tab is in view.
        If Me.tvwAvailableFields.Nodes.Count > 0 Then
            Me.tvwAvailableFields.Nodes(Me.tvwAvailableFields.Nodes.Count - 1).EnsureVisible()
        End If

' Shared by success and error paths: locals are released, then the first report and the first tree
' node are selected when present.
ErrHandler:  'Release Com object
        vFieldValues = Nothing
        oClass = Nothing
        vReportList = Nothing
        If Not IsNothing(vFields) Then vFields = Nothing
        If Not IsNothing(vFieldNames) Then vFieldNames = Nothing
        If Me.cboReports.Items.Count <> 0 Then
            Me.cboReports.SelectedIndex = 0
        End If

        If Me.tvwAvailableFields.Nodes.Count > 0 Then
            Me.tvwAvailableFields.SelectedNode = Me.tvwAvailableFields.Nodes(0)
        End If
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        Exit Sub

ErrProcess:
        ' The error is logged and control resumes at the cleanup above.
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmNewCustomReportWizard", "LoadReportsForADObject", "")
        Resume ErrHandler
    End Sub
End Class
End Namespace
