' Hosts a dialog that builds or edits a saved report filter: the user names it, chooses output
' fields and composes condition lines joined by AND or OR, adding or removing brackets from a
' toolbar. The caller fills the public gAdvFilterInfo settings object before showing the form. The
' first activation hands those settings to a SavedFilterManager and loads the field lists and, in
' edit mode, the stored fields and conditions. Each change to the conditions goes through
' ManageControls to keep the buttons in step with the list. On OK the lines are checked by
' IsValidFilter and saved through the manager, and the outcome goes back through
' gAdvFilterInfo.FilterName and IsDirty.
Option Strict Off
Option Explicit On
Imports MelteRio
Imports EVRENOManager60.Support.Common
Imports Microsoft.VisualBasic.Compatibility.VB6.Support
Namespace Reporting
Friend Class FilterEditorForm
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Shown in lblBanner when the form loads.
    ''' </summary>
    Private Const BannerText As String = "Specify a name for the filter. Click Select Fields button to select the fields you want to appear in the report. To filter by field values, you may select a field, and then an operator and a value from the corresponding drop-down lists, and then click Add to filter to add the filter condition."
    ''' <summary>
    ''' Settings object shared with the caller and with FieldListForm. Activation reads the report,
    ''' table, mode and filter type from it, and the form writes back FilterName, SelectedFieldsList
    ''' and IsDirty, where IsDirty True tells the caller that a filter was saved or fields were
    ''' picked.
    ''' </summary>
    Public gAdvFilterInfo As ReportSettings
    ''' <summary>
    ''' Created on first activation and released when the form closes; every load and save goes
    ''' through it, so the handlers that use it depend on activation having run.
    ''' </summary>
    Private mFilterClass As SavedFilterManager
    ''' <summary>
    ''' Guards Form_Activate so its setup runs once per load, even though Activated fires each time
    ''' the form regains focus.
    ''' </summary>
    Private mLoaded As Boolean
    ''' <summary>
    ''' Set whenever conditions or selected fields change; cmdOK uses it to decide whether to warn
    ''' before overwriting a built-in filter.
    ''' </summary>
    Private mObjectIsDirty As Boolean
    ''' <summary>
    ''' Set only by the constructor overload; in edit mode it makes the stored fields load with the
    ''' report table name as an extra argument.
    ''' </summary>
    Private mTableChanging As Boolean

	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

    Private Sub FilterEditorForm_AutoValidateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.AutoValidateChanged

    End Sub
	
    ''' <summary>
    ''' Handles both the AND/Add and OR buttons and appends one condition line built from the field,
    ''' operator and value combos. Every line after the first starts with a four-character joiner,
    ''' "AND " or the padded "OR  ", so the toolbar and validation code can find the condition text
    ''' at character 5.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click, cmdOR.Click
        Dim intIndex As Short
        ' The sender's TabIndex picks the joiner: 9 is treated as the AND button, and any other
        ' value gets OR.
        intIndex = CShort(eventSender.TabIndex)
        ' Item data -1 marks an entry that is not a field, so nothing is added.
        If GetItemData(cboField, cboField.SelectedIndex) = -1 Then
            MsgBox("Select a field.", MsgBoxStyle.Exclamation, "EVRENO")
            Exit Sub
        End If

        Dim bValid As Boolean
        bValid = True

        If intIndex = 9 Then cmdAdd.Text = "&AND to Filter"

        cmdOR.Enabled = True

        Dim strFilterCriteria As String
        strFilterCriteria = String.Empty
        If ConditionsList.Items.Count <> 0 Then
            ' Example: with one line already listed, choosing field Qty, operator > and value 5
            ' and clicking OR gives "OR  Qty > 5".
            strFilterCriteria = CStr(IIf(intIndex = 9, "AND ", "OR  "))
        End If
        strFilterCriteria = strFilterCriteria & cboField.Text & Space(1) & cboOperator.Text & Space(1)
        ' Operators containing Null take no value, so the line ends after the operator and a
        ' trailing space, e.g. "AND Name Is Null ".
        If InStr(cboOperator.Text, "Null") = 0 Then
            Dim lItemData As Integer
            lItemData = GetItemData(cboField, cboField.SelectedIndex)

            ' The field's item data decides how the value is written: 202 and 203 are quoted, 7
            ' must parse as a date and is wrapped in # signs, 3, 4 and 5 must be numeric and go in
            ' as typed, and any other code is appended unchecked.
            Select Case lItemData
                Case 202, 203
                    strFilterCriteria = strFilterCriteria & ReportFunctions.Quotes(ValueCombo.Text)
                Case 7
                    If Not String.IsNullOrEmpty(Trim(ValueCombo.Text)) Then
                        bValid = IsDate(Trim(ValueCombo.Text))
                        If bValid Then
                            strFilterCriteria = strFilterCriteria & "#" & ValueCombo.Text & "#"
                        Else
                            MsgBox("Select a valid date.", MsgBoxStyle.Exclamation, "EVRENO")
                        End If
                    Else
                        bValid = False
                        MsgBox("Select a valid date.", MsgBoxStyle.Exclamation, "EVRENO")
                    End If
                Case 3, 4, 5
                    If Not String.IsNullOrEmpty(Trim(ValueCombo.Text)) Then
                        bValid = IsNumeric(Trim(ValueCombo.Text))
                        If bValid Then
                            strFilterCriteria = strFilterCriteria & ValueCombo.Text
                        Else
                            MsgBox("Specify a valid value.", MsgBoxStyle.Exclamation, "EVRENO")
                        End If
                    Else
                        bValid = False
                        MsgBox("Specify a valid value.", MsgBoxStyle.Exclamation, "EVRENO")
                    End If
                Case Else
                    strFilterCriteria = strFilterCriteria & ValueCombo.Text
            End Select
        End If

        ' An invalid date or number leaves both the list and the dirty flag unchanged; the message
        ' has already been shown.
        If bValid Then
            ConditionsList.Items.Add(strFilterCriteria)
            ' Selecting the new line makes it the target of the bracket toolbar buttons.
            ConditionsList.SelectedIndex = ConditionsList.Items.Count - 1

            Call ManageControls()
            mObjectIsDirty = True
        End If
        Call ManageControls()
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Clearing IsDirty tells the caller that nothing was saved.
        gAdvFilterInfo.IsDirty = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' The form closes only when the bracket and joiner check passes and SaveFilter returns True;
    ''' otherwise it stays open for correction.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim strFilterName As String
        If IsValidFilter() Then
            strFilterName = Trim(txtFilterName.Text)

            ' When an application-defined filter is edited and changed but keeps its name
            ' (compared without regard to case), the user is asked to confirm; answering No
            ' returns to the form so another name can be entered.
            If gAdvFilterInfo.Mode = SavedFilterManager.FilterEditMode.SavedFilterModeEdit Then
                If gAdvFilterInfo.FilterType = SavedFilterManager.FilterCategory.FilterTypeAppDefinedObjectReportFilter Then
                    If mObjectIsDirty Then
                        If LCase(gAdvFilterInfo.FilterName) = LCase(Trim(txtFilterName.Text)) Then
                            If MsgBox("You are about to modify a built-in filter. This operation cannot be undone. However, you can save a copy of this filter by specifying a different name." & vbNewLine & vbNewLine & "If you want to overwrite click Yes." & vbNewLine & "If you want to save this filter to a different name click No.", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "EVRENO") = MsgBoxResult.No Then Exit Sub
                        End If
                    End If
                End If
                ' The manager is given the name the filter was opened with, while SaveFilter below
                ' receives the name now in the text box.
                mFilterClass.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyFilterName, gAdvFilterInfo.FilterName)
            End If

            If mFilterClass.SaveFilter(strFilterName, ConditionsList, cboSelectedFields, gAdvFilterInfo.FilterType) Then
                mFilterClass.GetSQLQueryOfFilter(strFilterName, gAdvFilterInfo.ReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, gAdvFilterInfo.ReportType, gAdvFilterInfo.DefaultSQLQuery, False)
                gAdvFilterInfo.FilterName = strFilterName
                ' The caller reads IsDirty True together with the new FilterName as a successful
                ' save.
                gAdvFilterInfo.IsDirty = True
                Me.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Does the one-time setup on the first activation, after Me.Refresh repaints the form, and
    ''' shows the wait cursor while the fields load.
    ''' </summary>
    Private Sub Form_Activate(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' Any failure shows the error text and skips the rest of the setup; mLoaded is already
        ' True, so later activations do not retry it.
        On Error GoTo LocalError

        If mLoaded Then Exit Sub
        mLoaded = True
        Me.Refresh()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' All report settings are passed to the manager before any of its loading calls below.
        mFilterClass = New SavedFilterManager
        mFilterClass.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, CurrentPath(""))
        mFilterClass.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyReportDatabaseName, gAdvFilterInfo.ReportDatabaseName)
        mFilterClass.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyReportTableName, gAdvFilterInfo.ReportTableName)
        mFilterClass.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyEditMode, gAdvFilterInfo.Mode)
        mFilterClass.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyReportID, gAdvFilterInfo.ReportID)
        mFilterClass.SetInfo(SavedFilterManager.FilterProperty.FilterPropertySQLWhereClause, gAdvFilterInfo.SQLWhereClause)
        mFilterClass.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyDefaultSQLQuery, gAdvFilterInfo.DefaultSQLQuery)
        mFilterClass.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyFilterType, gAdvFilterInfo.FilterType)
        mFilterClass.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyReportType, gAdvFilterInfo.ReportType)

        ' A new filter offers the full field list in both the condition field combo and the
        ' selected-fields combo. An edited filter loads its stored selected fields and condition
        ' lines instead.
        If gAdvFilterInfo.Mode = SavedFilterManager.FilterEditMode.SavedFilterModeNew Then
            mFilterClass.LoadFieldsToCombo(cboField, gAdvFilterInfo.CommaSeparatedFieldsList)
            mFilterClass.LoadFieldsToCombo(cboSelectedFields, gAdvFilterInfo.CommaSeparatedFieldsList)
        ElseIf gAdvFilterInfo.Mode = SavedFilterManager.FilterEditMode.SavedFilterModeEdit Then
            mFilterClass.LoadFieldsToCombo(cboField, gAdvFilterInfo.CommaSeparatedFieldsList)

            If Not mTableChanging Then
                mFilterClass.LoadFieldsOfFilterToCombo(gAdvFilterInfo.FilterName, gAdvFilterInfo.ReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, gAdvFilterInfo.ReportType, cboSelectedFields)
            Else
                mFilterClass.LoadFieldsOfFilterToCombo(gAdvFilterInfo.FilterName, gAdvFilterInfo.ReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, gAdvFilterInfo.ReportType, cboSelectedFields, gAdvFilterInfo.ReportTableName)
            End If
            mFilterClass.LoadFilterConditions(gAdvFilterInfo.FilterName, gAdvFilterInfo.ReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, gAdvFilterInfo.ReportType, ConditionsList)

            Call ManageControls()

            If ConditionsList.Items.Count > 0 Then
                cmdOR.Enabled = True
            End If

        End If
        ' Selecting the first field fires cboField_SelectedIndexChanged, which fills the operator
        ' and value combos.
        If cboField.Items.Count > 0 Then cboField.SelectedIndex = 0
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
ExitHere:
        Exit Sub
LocalError:
        MsgBox(Err.Description, MsgBoxStyle.Exclamation, "EVRENO")
        Resume ExitHere
    End Sub

    ''' <summary>
    ''' Prepares only the display; loading from the manager waits for Form_Activate, and mLoaded is
    ''' reset here so that setup runs once after each load.
    ''' </summary>
    Private Sub Form_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        mObjectIsDirty = False
        Dim p As Bitmap
        ' The form icon comes from the main form's image list entry "filter".
        p = CType(My.Forms.MainForm.img16by16.Images.Item("filter"), Bitmap)
        Me.Icon = ReportFunctions.IconFromBitmap(p)
        lblBanner.Text = BannerText
        mLoaded = False
        If gAdvFilterInfo.Mode = SavedFilterManager.FilterEditMode.SavedFilterModeEdit Then
            txtFilterName.Text = gAdvFilterInfo.FilterName
        End If
    End Sub
    ''' <summary>
    ''' Passes the current selected fields to FieldListForm through gAdvFilterInfo. The
    ''' selected-fields combo is reloaded only if that dialog sets IsDirty.
    ''' </summary>
    Private Sub cmdSelectFields_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSelectFields.Click
        On Error GoTo LocalError
        Dim i As Short
        Dim strFields(cboField.Items.Count - 1)

        For i = 0 To cboSelectedFields.Items.Count - 1
            strFields(i) = cboSelectedFields.Items(i).ToString
        Next

        gAdvFilterInfo.SelectedFieldsList = strFields

        ' IsDirty is cleared first, so a True value after ShowDialog can only come from
        ' FieldListForm.
        gAdvFilterInfo.IsDirty = False

        My.Forms.FieldListForm.gAdvFilterInfo = gAdvFilterInfo
        My.Forms.FieldListForm.ShowDialog()

        Me.Refresh()

        If gAdvFilterInfo.IsDirty Then
            LoadFieldsToCombo(cboSelectedFields, gAdvFilterInfo.SelectedFieldsList)
            mObjectIsDirty = True
        End If

        If Not IsNothing(strFields) Then
            Erase strFields
        End If

        Exit Sub

LocalError:
        ' Errors are written to the log rather than shown to the user.
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmFilter", "cmdSelectFields_Click", "")
    End Sub

    ''' <summary>
    ''' Turns an array of field names into a bracketed comma list for the manager, e.g.
    ''' {"Name","Qty"} becomes "[Name],[Qty]", then selects the first item.
    ''' </summary>
    Private Sub LoadFieldsToCombo(ByRef oCombo, ByRef o)
        'PURPOSE :to load combo box with the values.
        'PARAMETER ocombo :takes the combo box
        'PARAMETER o :takes array of ocombo values

        Dim iRowLimit As Short
        Dim sFields As String = String.Empty

        For iRowLimit = 0 To CShort(UBound(o))
            sFields += "[" & o(iRowLimit) & "],"
        Next iRowLimit

        ' Removes the trailing comma left by the loop.
        If Len(sFields) > 0 Then sFields = Strings.Left(sFields, Len(sFields) - 1)

        mFilterClass.LoadFieldsToCombo(oCombo, sFields)

        If oCombo.Items.Count > 0 Then oCombo.SelectedItem = oCombo.Items.Item(0)
    End Sub



    ''' <summary>
    ''' Item data -1 means no usable field, so the operator and value lists are emptied. Otherwise
    ''' operators are loaded for the field's item data, and values are loaded only when
    ''' gAdvFilterInfo.LoadFieldValues is set.
    ''' </summary>
    Private Sub cboField_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboField.SelectedIndexChanged
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        If Not GetItemData(cboField, cboField.SelectedIndex) = -1 Then

            If gAdvFilterInfo.LoadFieldValues Then mFilterClass.LoadFieldValuesToCombo(ValueCombo, CShort(GetItemData(cboField, cboField.SelectedIndex)), cboField.Text)

            mFilterClass.LoadFilterOperatorsToCombo(cboOperator, CShort(GetItemData(cboField, cboField.SelectedIndex)))
        Else
            cboOperator.Items.Clear()
            ValueCombo.Items.Clear()
        End If

        System.Windows.Forms.Cursor.Current = Cursors.Default

        ' Defaults the operator so cmdAdd has one to write.
        If cboOperator.Items.Count > 0 Then cboOperator.SelectedIndex = 0

    End Sub
    ''' <summary>
    ''' A close reason of None clears IsDirty for the caller; Cancel is written back unchanged, so
    ''' this handler never stops the form closing.
    ''' </summary>
    Private Sub Form_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        If UnloadMode = System.Windows.Forms.CloseReason.None Then   'The form is unloading due to a call to the Close method or Exit Sub in code.
            gAdvFilterInfo.IsDirty = False
        End If
        eventArgs.Cancel = Cancel
    End Sub
    Private Sub Form_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Form_Activate creates a new manager after the next load.
        mFilterClass = Nothing

    End Sub

    ''' <summary>
    ''' Clicking a line re-evaluates which bracket removal buttons apply to it.
    ''' </summary>
    Private Sub ConditionsList_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ConditionsList.Click
        Call ManageControls()
    End Sub

    Private Sub Toolbar_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles open.Click, closeFilter.Click, delopen.Click, delclose.Click, delete.Click, clear.Click
        Dim Button As System.Windows.Forms.ToolStripItem = eventSender

        Dim lSelectedLine As Short
        lSelectedLine = CShort(ConditionsList.SelectedIndex)
        If lSelectedLine = -1 Then lSelectedLine = 0

        Dim sSelectedCondition As String
        sSelectedCondition = GetItemString(ConditionsList, lSelectedLine)

        Select Case Button.Name
            Case "open"
                If lSelectedLine = 0 Then
                    sSelectedCondition = "(" & sSelectedCondition
                Else
                    sSelectedCondition = Strings.Left(sSelectedCondition, 4) & "(" & Mid(sSelectedCondition, 5)
                End If
                SetItemString(ConditionsList, lSelectedLine, sSelectedCondition)
            Case "closeFilter"
                SetItemString(ConditionsList, lSelectedLine, sSelectedCondition & ")")
            Case "delopen"
                If lSelectedLine = 0 Then
                    If Strings.Left(sSelectedCondition, 1) = "(" Then
                        sSelectedCondition = Mid(sSelectedCondition, 2)
                    End If
                Else
                    If Mid(sSelectedCondition, 5, 1) = "(" Then
                        sSelectedCondition = Strings.Left(sSelectedCondition, 4) & Mid(sSelectedCondition, 6)
                    End If
                End If
                SetItemString(ConditionsList, lSelectedLine, sSelectedCondition)
            ' Removes one trailing ")" if there is one.
            Case "delclose"
                If Strings.Right(sSelectedCondition, 1) = ")" Then
                    SetItemString(ConditionsList, lSelectedLine, Strings.Left(sSelectedCondition, Len(sSelectedCondition) - 1))
                End If
            Case "delete"
                If ConditionsList.Items.Count > 0 And ConditionsList.SelectedIndex >= 0 Then
                    ConditionsList.Items.RemoveAt(ConditionsList.SelectedIndex)
                End If
            Case "clear"
                ConditionsList.Items.Clear()
                ConditionsList.Refresh()
        End Select

        Call ManageControls()
        ' The form is marked dirty after every toolbar action, even when the text did not change.
        mObjectIsDirty = True
    End Sub

    ''' <summary>
    ''' Brings the buttons in line with the list. The first button reads Add while the list is
    ''' empty, because the first line carries no joiner, and AND after that; OR is enabled only once
    ''' a line exists.
    ''' </summary>
    Private Sub ManageControls()
        Dim lCurrentLine As Short
        Dim sCurrentCriteria As String
        lCurrentLine = CShort(ConditionsList.SelectedIndex)
        If ConditionsList.Items.Count > 0 Then
            cmdAdd.Text = "&AND to Filter"
            cmdOR.Enabled = True
        Else
            cmdOR.Enabled = False
            cmdAdd.Text = "&Add to Filter"
        End If

        tbrFilter.Items("clear").Enabled = IIf(ConditionsList.Items.Count > 0, True, False)
        tbrFilter.Items("delete").Enabled = IIf(ConditionsList.Items.Count > 0, True, False)
        tbrFilter.Items("open").Enabled = IIf(ConditionsList.Items.Count > 0, True, False)
        tbrFilter.Items("closeFilter").Enabled = IIf(ConditionsList.Items.Count > 0, True, False)

        If ConditionsList.Items.Count = 0 Then
            tbrFilter.Items("delclose").Enabled = False
            tbrFilter.Items("delopen").Enabled = False
        Else
            ' With no selection the first line is examined, which is the line the toolbar handler
            ' would edit.
            sCurrentCriteria = IIf(lCurrentLine = -1, GetItemString(ConditionsList, 0), GetItemString(ConditionsList, lCurrentLine))
            If lCurrentLine <= 0 Then
                tbrFilter.Items("delopen").Enabled = IIf(Strings.Left(sCurrentCriteria, 1) = "(", True, False)
            Else    'lCurrentLine > 0
                tbrFilter.Items("delopen").Enabled = IIf(Mid(sCurrentCriteria, 5, 1) = "(", True, False)
            End If
            tbrFilter.Items("delclose").Enabled = IIf(Strings.Right(sCurrentCriteria, 1) = ")", True, False)
        End If
    End Sub

    ''' <summary>
    ''' Counts only the brackets that lead a condition (after its joiner) or close it, and compares
    ''' the totals, not their order. An empty list passes. A condition whose text, after the joiner
    ''' and leading brackets, starts with an AND or OR joiner fails the check, and scanning stops at the first
    ''' such line.
    ''' </summary>
    Public Function IsValidFilter() As Boolean
        ' Worked example: lines "(Name = 'A'" and "OR  Qty > 5)" count one opening and one closing
        ' bracket, so the filter is valid. A line "AND AND Qty > 5" still begins with "AND " once
        ' its joiner is skipped, so it fails.
        Dim bOrANDFound As Boolean, lCntOpenBrackets As Short, lCntCloseBrackets As Short
        Dim i As Short, sCriteria As String
        For i = 0 To ConditionsList.Items.Count - 1
            If bOrANDFound = False Then 'stop checking once an AND/OR was found in a previous step

                sCriteria = GetItemString(ConditionsList, i)

                If i <> 0 Then sCriteria = Mid(sCriteria, 5)

                Do While Strings.Left(sCriteria, 1) = "("
                    lCntOpenBrackets += 1
                    sCriteria = Mid(sCriteria, 2)
                Loop

                If Strings.Left(sCriteria, 4) = "AND " Then
                    bOrANDFound = True
                ElseIf Strings.Left(sCriteria, 3) = "OR " Then
                    bOrANDFound = True
                End If

                Do While Strings.Right(sCriteria, 1) = ")"
                    lCntCloseBrackets += 1
                    sCriteria = Strings.Left(sCriteria, Len(sCriteria) - 1)
                Loop

            End If
        Next

        ' A bracket mismatch is reported first when both faults are present.
        If lCntOpenBrackets <> lCntCloseBrackets Then
            MsgBox("Missing brackets in filter expression", MsgBoxStyle.Exclamation, "EVRENO")
            IsValidFilter = False
        ElseIf bOrANDFound Then
            MsgBox("The filter expression is invalid.", MsgBoxStyle.Exclamation, "EVRENO")
            IsValidFilter = False
        Else
            IsValidFilter = True
        End If
    End Function

    Private Sub txtFilterName_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtFilterName.KeyPress
        'The "|" character is not allowed in a filter name.
        Dim KeyAscii As Integer = AscW(eventArgs.KeyChar)
        ' Setting KeyChar to character 0 and marking the event handled suppresses the typed
        ' character.
        If KeyAscii = 124 Then KeyAscii = 0
        eventArgs.KeyChar = ChrW(KeyAscii)
        If KeyAscii = 0 Then eventArgs.Handled = True
    End Sub


    ''' <summary>
    ''' The ByRef flag is only read; when it is True, edit mode loads the stored selected fields
    ''' with the report table name.
    ''' </summary>
    Public Sub New(ByRef blnIsTableChanging As Boolean)
        ' This call is required by the Windows Form Designer.
        MyBase.New()
        InitializeComponent()
        If blnIsTableChanging = True Then
            mTableChanging = True
        End If
    End Sub
End Class
End Namespace
