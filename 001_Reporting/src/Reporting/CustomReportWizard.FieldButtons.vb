' Partial wizard form for building a custom report: it holds the wizard's state, steps between
' pages, edits filter criteria and moves fields between the available-fields trees and the
' lvwSelectedFields list. Adding a field looks up its table info in _fieldCollections, records it
' in _reportFields, appends it to the list and removes its tree node. Removing does the reverse
' and rebuilds the node next to its former neighbours. Every add, remove and move sets
' _criteriaPending, and most refresh the buttons through SetFieldButtons and UpdateNextButton.
' Next checks the mandatory field on step 2 and the criteria on step 3 before advancing, and
' ToggleFrames shows the new step.
Imports EVRENOManager60.Support.Common

Namespace Reporting
Partial Friend Class CustomReportWizard
    Inherits Form

#Region " Controls "
    Public WithEvents tvwAvailableFields As TreeView
    Public WithEvents cboReports As ComboBox
    Public WithEvents lvwAvailableFields As ListView
    Public WithEvents lblReportName As Label
    Friend WithEvents AttributesTabs As TabControl
    Friend WithEvents SelectedTab As TabPage
    Friend WithEvents AllTab As TabPage
    Public WithEvents tvwAllAttributes As TreeView
    Friend Shadows WithEvents ContextMenu As ContextMenuStrip
    Friend WithEvents RefreshMenuItem As ToolStripMenuItem
    Friend WithEvents ConnectionManagerMenuItem As ToolStripMenuItem
    Friend WithEvents ConnectMenuItem As ToolStripMenuItem
#End Region

#Region " Private Variables "
    Private mstrCustomReportDescription As String
    Private mstrADObjectClassName As String
#End Region

#Region " Events "

    Public Event OnCustomReportSave As CustomReportSaveHandler

#End Region

#Region " Public Properties "
    Public Property CustomReportName() As String
        Get
            Return _customReportName
        End Get
        Set(ByVal Value As String)
            _customReportName = Value
        End Set
    End Property

    Public Property CustomReportDescription() As String
        Get
            Return mstrCustomReportDescription
        End Get
        Set(ByVal Value As String)
            mstrCustomReportDescription = Value
        End Set
    End Property

    ''' <summary>
    ''' OnEditReportCriteriaClick reads this to choose the report name and the filter disposition
    ''' passed to the criteria dialog.
    ''' </summary>
    Public Property WizardMode() As WizardEditModeEnum
        Get
            Return _editMode
        End Get
        Set(ByVal Value As WizardEditModeEnum)
            _editMode = Value
        End Set
    End Property

    ''' <summary>
    ''' IsGroupPolicyObject tests this display name.
    ''' </summary>
    Public Property ADObjectDisplayName() As String
        Get
            Return _adObjectDisplayName
        End Get
        Set(ByVal Value As String)
            _adObjectDisplayName = Value
        End Set
    End Property

    Public Property ADObjectClassName() As String
        Get
            Return mstrADObjectClassName
        End Get
        Set(ByVal Value As String)
            mstrADObjectClassName = Value
        End Set
    End Property

#End Region

#Region " Private Properties "
    'GPO, Starter GPO, PasswordSettingsObject and WMI filter is not applicable here.
    Private ReadOnly Property IsGroupPolicyObject() As Boolean
        Get
            ' The result is also stored in _isPolicyObject on every read. Exactly the four names
            ' below give False, and any other value gives True, including Nothing, which matches
            ' none of them.
            Select Case _adObjectDisplayName
                Case "Group Policy Objects", "Starter GPOs", "WMI Filters", "Password Settings Objects"
                    _isPolicyObject = False
                Case Else
                    _isPolicyObject = True
            End Select
            Return _isPolicyObject
        End Get
    End Property

    Private Property PendingValue() As String
        Get
            Return _pendingValue
        End Get
        Set(ByVal Value As String)
            _pendingValue = Value
        End Set
    End Property

    Private Property ActiveFieldsTree() As TreeView
        Get
            ' The getter decides by which tab page holds tvwAvailableFields, so a value assigned
            ' through the setter is replaced on the next read.
            If AttributesTabs.SelectedTab.Controls.Contains(tvwAvailableFields) Then
                _activeFieldsTree = tvwAvailableFields
            Else
                _activeFieldsTree = tvwAllAttributes
            End If
            Return _activeFieldsTree
        End Get
        Set(ByVal Value As TreeView)
            _activeFieldsTree = Value
        End Set
    End Property

#End Region

#Region " Control Events "

    Private Sub OnObjectSelected(ByVal sender As Object, ByVal e As System.EventArgs)
        ' No Handles clause, so this runs only where it is wired up by hand. It reloads the
        ' available fields for the chosen report and the selected AD object node, and does nothing
        ' when no node is selected.
        If (tvwADObjects.SelectedNode Is Nothing) = False Then LoadAvailableFieldsForTab(cboReports.Text, tvwADObjects.SelectedNode.Name, _fieldCollections, _reportFields)
    End Sub

    Private Sub OnAddFieldClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddField.Click
        ' The curated tree and the All Attributes tree need different add paths, and the currently
        ' shown tab decides which one runs.
        If Me.ActiveFieldsTree Is tvwAvailableFields Then
            Call AddSelectedField()
        ElseIf Me.ActiveFieldsTree Is tvwAllAttributes Then
            Call AddSelectedAttribute()
        End If
    End Sub

    Private Sub AddSelectedField()
        ' Under Resume Next a failing statement is skipped, so the lookups below signal "not
        ' found" only through Err.Number after an Err.Clear().
        On Error Resume Next

        Dim lvwListItem As ListViewItem
        Dim lngListItemIndex As Short
        Dim ocls As TableSelectionInfo
        Dim strTableID As String
        Dim strTableName As String
        Dim strListviewKey As String

        ' Only leaf nodes, which have a parent tab node, are fields. Selecting a root tab node
        ' adds nothing, but the buttons are still refreshed below.
        If tvwAvailableFields.SelectedNode Is Nothing = False AndAlso tvwAvailableFields.SelectedNode.Parent Is Nothing = False Then

            Err.Clear()

            ' List items are keyed by lowercase field text, and a key that is absent leaves
            ' lvwListItem as Nothing, meaning the field is not selected yet.
            lvwListItem = lvwSelectedFields.Items.Item(LCase(tvwAvailableFields.SelectedNode.Text))

            If IsNothing(lvwListItem) Then

                'Get the TableInfo properties from the _fieldCollections collection
                strListviewKey = LCase(mstrADObjectClassName & "-" & tvwAvailableFields.SelectedNode.Parent.Text.Trim())

                Err.Clear()

                ocls = _fieldCollections.Item(strListviewKey)

                ' A non-zero Err.Number means the key was missing from _fieldCollections, and that
                ' case is logged below.
                If Err.Number = 0 Then
                    strTableID = ocls.TabID
                    strTableName = ocls.TableName

                    ' The field goes into _reportFields first. The list and the tree change only
                    ' if that succeeds, which keeps all three in step.
                    If AddFieldInfoToCollection(_reportFields, tvwAvailableFields.SelectedNode.Text, mstrADObjectClassName, tvwAvailableFields.SelectedNode.Parent.Text, strTableID, strTableName) = True Then
                        'Add the field to the lvwSelectedFields listview
                        lngListItemIndex = CShort(tvwAvailableFields.Nodes.Count)
                        ReportFunctions.AddFieldToListView(lvwSelectedFields, tvwAvailableFields.SelectedNode.Name, tvwAvailableFields.SelectedNode.Text, lvwSelectedFields.Items.Count, "", "")
                        ' AddFieldToListView is given Items.Count as the index, so the new item is
                        ' last, and this selects it.
                        lvwSelectedFields.Items(lvwSelectedFields.Items.Count - 1).Selected = True

                        'Remove the field from the tvwAvailableFields tree
                        tvwAvailableFields.SelectedNode.Remove()

                    Else
                        Call StartupHelpers.WriteToLog(0, "Unable to add field: " & tvwAvailableFields.SelectedNode.Text, "frmNewCustomReportWizard", "cmdAddField_Click", "")
                    End If
                Else
                    Call StartupHelpers.WriteToLog(Err.Number, Err.Description & ": " & strListviewKey & " not found in collection.", "frmNewCustomReportWizard", "cmdAddField_Click", "")
                End If
            Else
                MsgBox("The " & ReportFunctions.Quotes(tvwAvailableFields.SelectedNode.Text) & " field already exists in 'Selected Fields' list.", MsgBoxStyle.Exclamation, "EVRENO")

                If tvwAvailableFields.Enabled = True Then tvwAvailableFields.Focus()

            End If

        End If

        ' These run whether or not a field was added.
        Call SetFieldButtons(False)
        Call UpdateNextButton()
        _criteriaPending = True
    End Sub

    Private Sub OnBackClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBack.Click
        ' The step never drops below 1; for example Back from step 3 gives step 2 and the label
        ' "Step 2 of " followed by LastStep.
        If CurrentStep > 1 Then CurrentStep = CType(CurrentStep - 1, Short)
        lblInfo.Text = "Step " & CurrentStep & " of " & LastStep
        ' The & makes N the access key.
        cmdNext.Text = "&Next>"

        Call UpdateNextButton()

        Call ToggleFrames()

    End Sub

    ''' <summary>
    ''' Copies the criteria inputs from _connectionSettings, opens the filter dialog, and only on OK
    ''' with changed criteria stores and displays the new criteria. Any error is logged and the
    ''' handler ends through the eH cleanup.
    ''' </summary>
    Private Sub OnEditReportCriteriaClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditReportCriteria.Click
        Dim eFilterOptions As ReportConstants.RfcDisposition
        On Error GoTo eH_Error
        Dim blnIsDirty As Boolean
        Dim eLastDialogResult As ReportConstants.RfcDialogResult
        Dim strFilterCriteriaName As String
        Dim strCustomReportName As String
        Dim objReportCriteria As Object
        Dim objFieldList As Object
        Dim objFieldDataTypeList As Object
        Dim objReportCriteriaCopy As Object
        Dim objReportCrit As Object = ""

        objReportCriteria = Nothing

        strFilterCriteriaName = _connectionSettings.FilterCriteriaName
        objFieldList = _connectionSettings.FieldList
        objFieldDataTypeList = _connectionSettings.FieldDataTypeList
        objReportCriteriaCopy = _connectionSettings.ReportCriteria

        Select Case True
            Case WizardMode = WizardEditModeEnum.ModeCreate
                ' In create mode the report has no saved name yet, so a fixed placeholder name is
                ' passed instead of the text box value.
                strCustomReportName = "__@EVRENOVolatileFilter@__"
            Case Else
                strCustomReportName = Trim$(txtCustomReportName.Text)
        End Select

        ' Empty criteria text in create mode gives CreateNew. In edit mode it gives CreateNew when
        ' no filter criteria name is saved and CreateNewFromArray otherwise. Any non-empty text
        ' gives CreateNewFromArray.
        If String.IsNullOrEmpty(txtReportCriteria.Text) Then
            Select Case WizardMode
                Case WizardEditModeEnum.ModeCreate
                    eFilterOptions = ReportConstants.RfcDisposition.rfcDispositionCreateNew
                Case WizardEditModeEnum.ModeEdit

                    If String.IsNullOrEmpty(Trim$(strFilterCriteriaName)) Then
                        eFilterOptions = ReportConstants.RfcDisposition.rfcDispositionCreateNew
                    Else
                        eFilterOptions = ReportConstants.RfcDisposition.rfcDispositionCreateNewFromArray
                    End If
            End Select
        Else
            eFilterOptions = ReportConstants.RfcDisposition.rfcDispositionCreateNewFromArray
        End If

        eLastDialogResult = ReportFunctions.ShowFilterCriteriaDialog(eFilterOptions, strFilterCriteriaName, strCustomReportName, objFieldList, objFieldDataTypeList, objReportCriteriaCopy, objReportCrit)
        If eLastDialogResult = ReportConstants.RfcDialogResult.rfcDialogResultOK Then
            If Not (objReportCrit Is Nothing) Then
                ' IsDirty and ReportCriteria are read late-bound because objReportCrit is typed
                ' Object.
                blnIsDirty = CBool(objReportCrit.IsDirty)
                ' Stored even when False, and OnNextClick then skips criteria validation on step
                ' 3.
                _criteriaDirty = blnIsDirty
                If blnIsDirty Then
                    objReportCriteria = objReportCrit.ReportCriteria
                    ' The dialog's criteria and filter name are combined with the current field
                    ' lists and report identity from _connectionSettings.
                    Call PopulateCriteria(_connectionSettings, blnIsDirty, objReportCriteria, objReportCrit.FilterCriteriaName _
                        , _connectionSettings.FieldList, _connectionSettings.FieldDataTypeList _
                        , _connectionSettings.ReportID, _connectionSettings.ReportDisplayName _
                        , _connectionSettings.ReportType)
                    Call ShowReportCriteria(objReportCriteria)
                End If
            End If
        End If

' Reached both on normal completion and after an error has been logged.
eH:
        If Not (IsNothing(objReportCriteria)) Then objReportCriteria = Nothing
        If Not (IsNothing(objReportCriteriaCopy)) Then objReportCriteriaCopy = Nothing
        objReportCrit = Nothing
        Exit Sub

eH_Error:
        Call StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmNewCustomReportWizard", "cmdEditReportCriteria_Click", "")
        ' Resume clears the error and jumps to cleanup, so the user sees no message.
        Resume eH

    End Sub

    Private Sub OnMoveFieldDownClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMoveFieldDown.Click
        If lvwSelectedFields.Items.Count > 0 Then
            If lvwSelectedFields.SelectedItems.Count > 0 Then
                ' Only the first selected item is moved.
                Call ReportFunctions.MoveField(lvwSelectedFields, ReportConstants.FieldMoveDirection.MoveFieldDown, lvwSelectedFields.SelectedItems(0).Index, True)
            End If
        End If
        ' Set even when nothing was selected or moved.
        _criteriaPending = True

    End Sub

    Private Sub OnMoveFieldUpClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMoveFieldUp.Click
        If lvwSelectedFields.Items.Count > 0 Then
            If lvwSelectedFields.SelectedItems.Count > 0 Then
                Call ReportFunctions.MoveField(lvwSelectedFields, ReportConstants.FieldMoveDirection.MoveFieldUP, lvwSelectedFields.SelectedItems(0).Index, True)
            End If
        End If
        _criteriaPending = True

    End Sub

    Private Sub OnNextClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        Dim vntErrorDescription As Object = Nothing

        Select Case CurrentStep
            Case Is = 2
                'Ensure that the mandatory field is selected
                If _fieldsReady = True Then
                    ' On step 2, once _fieldsReady is set, the wizard cannot leave the step until
                    ' the mandatory field is in the selected list.
                    If ItemExists(lvwSelectedFields, _mandatoryFieldName) = False Then
                        MsgBox(ReportFunctions.Quotes(_mandatoryFieldName) & " is a mandatory field. Please select " & ReportFunctions.Quotes(_mandatoryFieldName) & " field from any of the reports you selected.", MsgBoxStyle.Exclamation, "EVRENO")
                        If lvwAvailableFields.Enabled = True Then lvwAvailableFields.Focus()
                        Exit Sub
                    End If
                End If
        End Select

        Select Case CurrentStep
            Case Is = 3
                ' Validation runs only for non-blank criteria that changed in the dialog. Both
                ' operands of And are always evaluated.
                If Not (String.IsNullOrEmpty(Trim$(txtReportCriteria.Text)) = True) And _criteriaDirty = True Then
                    If ReportFunctions.IsValidReportCriteria(_connectionSettings.ReportCriteria, _connectionSettings.FieldList, vntErrorDescription) = False Then
                        If IsNothing(vntErrorDescription) = False Then
                            ' Only element 1 of the returned description is shown. If validation
                            ' fails but no description comes back, the code falls through and the
                            ' wizard still advances.
                            MsgBox(vntErrorDescription(1), MsgBoxStyle.Exclamation, "EVRENO")
                            vntErrorDescription = Nothing
                            Exit Sub
                        End If
                    Else
                        ' A successful check clears the flag, so unchanged criteria are not
                        ' validated again.
                        _criteriaDirty = False
                    End If
                End If
        End Select

        ' The step is capped at LastStep, but the label and frames are refreshed either way.
        If CurrentStep < LastStep Then
            CurrentStep = CType(CurrentStep + 1, Short)
        End If

        lblInfo.Text = "Step " & CurrentStep & " of " & LastStep
        cmdBack.Enabled = True
        Call ToggleFrames()
    End Sub

    Private Sub OnRemoveFieldClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveField.Click
        Try

            ' The "Cross_Black" image key selects pattern-item removal. With any other key, the
            ' item's Tag decides how the field is returned.
            If String.Compare(cmdRemoveField.ImageKey, "Cross_Black", False) = 0 Then
                If lvwSelectedFields.SelectedItems Is Nothing = False And lvwSelectedFields.SelectedItems.Count > 0 Then
                    If _attributeCount > 0 Then _attributeCount = _attributeCount - 1
                    ' _attributeCount is decreased here and for dynamic attributes, never below 0.
                    ' It is not decreased for fields that go back to the curated tree.
                    Call ReportFunctions.RemoveListViewItemPattern(lvwSelectedFields.SelectedItems(0), lvwSelectedFields)
                End If
            Else
                Dim lblnValidation As Boolean = lvwSelectedFields.SelectedItems Is Nothing = False AndAlso lvwSelectedFields.SelectedItems.Count > 0
                If lblnValidation Then
                    ' A DynamicAttributeField tag marks an item added from the All Attributes
                    ' tree. Any other tag means a curated field.
                    Dim lvwItem As Object = TryCast(lvwSelectedFields.SelectedItems(0).Tag, DynamicAttributeField)
                    If lvwItem Is Nothing Then
                        Call ReturnSelectedField()
                    Else
                        If _attributeCount > 0 Then _attributeCount = _attributeCount - 1
                        Call MoveFieldBackToTree(CType(lvwItem, DynamicAttributeField), lvwSelectedFields.SelectedItems(0))
                    End If
                End If
            End If
        Catch ex As Exception
            Call StartupHelpers.WriteToLog("frmNewCustomReportWizard", "cmdRemoveField_Click", ex.Message, 0, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Reverses AddSelectedField and puts the node back near its original position within its tab.
    ''' Errors are skipped under Resume Next.
    ''' </summary>
    Private Sub ReturnSelectedField()
        On Error Resume Next

        Dim lngListviewIndex As Short
        Dim lngTreeviewIndex As Short
        Dim intTreeIndexOfNodeAboveCurrentField As Short
        Dim lvwAvailableFieldsTreeNode As TreeNode
        Dim ocls As ObjectSelectionInfo
        Dim strListviewKey As String
        Dim strHigherFieldName As String = String.Empty
        Dim strLowerFieldName As String = String.Empty
        Dim strTabName As String
        Dim objCriteria As Object = Nothing

        If Not (lvwSelectedFields.Items.Count = 0) And lvwSelectedFields.SelectedItems.Count > 0 Then
            ' Switching to the Selected tab makes tvwAvailableFields the visible tree before its
            ' nodes are changed.
            AttributesTabs.SelectedTab = Me.SelectedTab

            strListviewKey = LCase(lvwSelectedFields.SelectedItems(0).Text)

            Err.Clear()
            ' An error from this lookup means the field is not in _reportFields, and the whole
            ' return is skipped.
            ocls = _reportFields.Item(strListviewKey)

            If Err.Number = 0 Then
                strTabName = ocls.TabName.Trim()
                'If the appropriate node of tvwAvailableFields is not selected then select it
                Err.Clear()

                ' Tab nodes are named "tab-" plus the lowercase tab name, so a field on tab
                ' "General" needs the node "tab-general" selected.
                If LCase(tvwAvailableFields.SelectedNode.Parent.Name) <> "tab-" & LCase(strTabName) Then
                    tvwAvailableFields.SelectedNode = tvwAvailableFields.Nodes.Find("tab-" & LCase(strTabName), True)(0)
                End If

                'Remove the field from _reportFields and lvwSelectedFields and add it back to tvwAvailableFields
                If Me.LookupTabInfoCollectionAndGetAdjacentFields(_fieldCollections, Me.mstrADObjectClassName, strTabName, _
                    lvwSelectedFields.SelectedItems(0).Text, strHigherFieldName, strLowerFieldName, intTreeIndexOfNodeAboveCurrentField, _
                    objCriteria) Then

                    lngTreeviewIndex = 0
                    Err.Clear()
                    ' The first choice of insert position is the index of the field just above,
                    ' when that node is still in the tree.
                    If String.IsNullOrEmpty(strHigherFieldName) = False Then
                        lngTreeviewIndex = tvwAvailableFields.Nodes.Find("tab-" & LCase(strTabName), True)(0).Nodes(LCase(strHigherFieldName)).Index
                    End If

                    ' If there is no usable index yet, the field just below is tried. Its index
                    ' minus 1 makes the +1 below land the field directly before it; for example, a
                    ' lower neighbour at 3 gives 2, and the field is inserted at 3.
                    If lngTreeviewIndex = 0 Then
                        If (String.IsNullOrEmpty(strLowerFieldName)) = False Then
                            lngTreeviewIndex = CShort(tvwAvailableFields.Nodes.Find("tab-" & LCase(strTabName), True)(0).Nodes(LCase(strLowerFieldName)).Index)
                            If Not (lngTreeviewIndex < 0) Then
                                lngTreeviewIndex = lngTreeviewIndex - 1
                            End If
                        End If
                    End If

                    ' As a last resort, the defined order is walked backwards from the field above
                    ' until a name is found that is still in the tree. Names whose lookup fails
                    ' are skipped.
                    If Not (lngTreeviewIndex > 0) Then
                        If Not (intTreeIndexOfNodeAboveCurrentField < 0) Then
                            For i As Int16 = intTreeIndexOfNodeAboveCurrentField - 1 To 0 Step -1
                                Err.Clear()
                                lvwAvailableFieldsTreeNode = tvwAvailableFields.Nodes.Find("tab-" & LCase(strTabName), True)(0).Nodes(LCase(objCriteria(i)))
                                If IsNothing(lvwAvailableFieldsTreeNode) = False Then
                                    lngTreeviewIndex = lvwAvailableFieldsTreeNode.Index
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    ' The insert position is one past the chosen index; for example, a field above
                    ' at index 4 puts this field at 5.
                    Call AddFieldToTreeView(Me.tvwAvailableFields, lvwSelectedFields.SelectedItems(0).Name, lvwSelectedFields.SelectedItems(0).Text, CType((lngTreeviewIndex + 1), Short), strTabName)

                    lngListviewIndex = CType(lvwSelectedFields.SelectedItems(0).Index, Short)

                    ' The field is removed from _reportFields by item Name, while the lookup above
                    ' used the lowercase text.
                    _reportFields.Remove(lvwSelectedFields.SelectedItems(0).Name)
                    lvwSelectedFields.Items.RemoveAt(lngListviewIndex)

                    ' The selection moves to the item above the removed one; for example, removing
                    ' index 3 selects index 2. When index 0 is removed, the new first item is
                    ' selected.
                    If lvwSelectedFields.Items.Count <> 0 Then
                        If ((lngListviewIndex - 1) >= 0) And _
                        (lngListviewIndex <= lvwSelectedFields.Items.Count) Then
                            lvwSelectedFields.Items(lngListviewIndex - 1).Selected = True
                            lvwSelectedFields.SelectedItems(0).EnsureVisible()
                        Else
                            lvwSelectedFields.Items(lngListviewIndex).Selected = True
                            lvwSelectedFields.SelectedItems(0).EnsureVisible()
                        End If
                    End If
                End If
            End If
        End If
        ' These steps run even when nothing was returned.
        Call SetFieldButtons(False)
        Call UpdateNextButton()
        If IsNothing(objCriteria) = False Then objCriteria = Nothing
        lvwAvailableFieldsTreeNode = Nothing
        _criteriaPending = True

    End Sub

#End Region

End Class
End Namespace
