' Lets the user build a report filter as a list of condition strings and hands the finished list
' to an RptFilterCriteria object. Initialize and RptFilterCriteriaObject must both be set before
' the form is shown: the first Activated event reads the stored field names, data-type codes and
' disposition to fill the field list and any existing conditions. Picking a field loads the
' operators that suit its data-type code, and picking an operator switches the value input between
' a text box, a null/not-null list and a number-plus-unit panel. The Add and OR buttons append a
' condition through SelectFields, while the toolstrip and keyboard handlers add or remove
' parentheses and delete rows. On OK, IsValidFilter checks that parentheses balance and that no
' operator is misplaced; a new criteria then gets a unique name before its state is passed back.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports EvreVik

Namespace Database
Partial Friend Class ReportCriteriaForm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Frees the unmanaged icon handle that Bitmap.GetHicon creates in the Load handler.
    ''' </summary>
    Private Declare Function DestroyIcon Lib "user32" (ByVal hIcon As IntPtr) As Boolean

    ' ReportCriteriaForm

    ' Purpose: this form creates a new report filter criteria/ edits an existing report filter
    '                       criteria in tblReportFilterCriteria according to the specified criteria expression
    '                       while a report is being built


    Private Const gstrSOURCE As String = "ReportFilterCriteria"
    Private Const gstrCAPTION_REPORT_CRITERIA As String = "Report Criteria"

    ''' <summary>
    ''' Placeholder shown as the first field entry. Its item data is the -1 sentinel, so choosing it
    ''' means no field is selected.
    ''' </summary>
    Private Const gstrSELECT_FIELD_STRING As String = "--Select--"
    ''' <summary>
    ''' Item data value that marks "no field selected"; it is also the value tested before loading
    ''' operators.
    ''' </summary>
    Private Const gshtITEMDATA_NO_VALID_FIELD As Short = -1

    Private Const gstrINSTRUCTION_TEXT As String = "To filter by field values, you may select a field " & _
                "and an operator from the corresponding drop-down lists, and then specify a value. " & _
                "Click Add to filter to add the filter condition."

    ''' <summary>
    ''' Prefix for the name of a new criteria; the OK handler appends "-criteria-" and a numeric
    ''' suffix to it.
    ''' </summary>
    Private mstrReportDisplayName As String
    ''' <summary>
    ''' Variant array of field names, indexed in parallel with mvarAvailableFields; both come from
    ''' Initialize.
    ''' </summary>
    Private mvarAvailableFieldNames As Object
    ''' <summary>
    ''' Variant array of data-type codes, one per field name: 0 is text, 2 is numeric, 3 is date and
    ''' 4 is boolean, as the branches below use them.
    ''' </summary>
    Private mvarAvailableFields As Object
    ''' <summary>
    ''' Makes the load work in the Activated handler run only once, because later activations, such
    ''' as one after a message box closes, would reload the lists.
    ''' </summary>
    Private mblnFormActivated As Boolean
    ''' <summary>
    ''' Set by every add, delete or parenthesis edit and passed to SetFilterCriteriaState so the
    ''' criteria object knows whether the list changed.
    ''' </summary>
    Private mblnFilterConditionsModified As Boolean
    Private mblnInitialized As Boolean
    Private mstrErrorLogFileName As String
    Private mstrFilterCriteriaName As String
    Private mshtPreviouslySelectedFieldDataType As Short
    Private mstrAppPath As String
    Private mobjReportFilterCriteria As RptFilterCriteria
    Private mobjCreationDisposition As RptFilterCriteria.ReportFilterCriteriaCreationDispositionEnum
    ''' <summary>
    ''' Condition strings supplied through Initialize and loaded only when the disposition is
    ''' create-new-from-array.
    ''' </summary>
    Private mvarExistingCriteriaValueListArray As Object
    ''' <summary>
    ''' True while the value is entered through the null list or the timespan panel instead of
    ''' txtValue; SelectFields reads it in the date branch.
    ''' </summary>
    Private mblnValueVariesByDataType As Boolean = False
    ''' <summary>
    ''' Despite its name, this is True when the last key pressed in the timespan box must be
    ''' rejected. KeyDown sets it and KeyPress acts on it.
    ''' </summary>
    Private mblnIsValueNumeric As Boolean = False

    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Read by the OK handler to decide whether a new unique name is needed, and by the Activated
    ''' handler to choose where existing conditions come from.
    ''' </summary>
    Public Property creationDisposition() As RptFilterCriteria.ReportFilterCriteriaCreationDispositionEnum
        Get
            creationDisposition = mobjCreationDisposition
        End Get
        Set(ByVal RHS As RptFilterCriteria.ReportFilterCriteriaCreationDispositionEnum)
            mobjCreationDisposition = RHS
        End Set
    End Property

    ''' <summary>
    ''' Must be assigned before OK, Cancel or validation runs, because those paths dereference the
    ''' object without a check.
    ''' </summary>
    Public WriteOnly Property RptFilterCriteriaObject() As RptFilterCriteria
        Set(ByVal RHS As RptFilterCriteria)
            mobjReportFilterCriteria = RHS
        End Set
    End Property

    Public Property ErrorLogFileName() As String
        Get

            ErrorLogFileName = mstrErrorLogFileName

        End Get

        Set(ByVal RHS As String)

            mstrErrorLogFileName = RHS

        End Set
    End Property

    Public Property AppPath() As String
        Get

            AppPath = mstrAppPath
        End Get
        Set(ByVal Value As String)

            mstrAppPath = Value

        End Set
    End Property

    ''' <summary>
    ''' Tab index 6 is treated as the AND/Add button by SelectFields, so passing the button's own
    ''' tab index selects the joining word.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click

        Call SelectFields(cmdAdd.TabIndex)

    End Sub

    ''' <summary>
    ''' Marks the criteria object clean and reports Cancel so the caller can tell the dialog was
    ''' dismissed without changes.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        ' if form is canceled no need to set the filters in the selected field

        mobjReportFilterCriteria.IsDirty = False
        mobjReportFilterCriteria.DialogResult = RptFilterCriteria.ReportFilterCriteriaDialogResultEnum.rfcDialogResultCancel
        Me.Close()

    End Sub

    ''' <summary>
    ''' Only a filter that validates is saved. For a new criteria, a free name is looked up first;
    ''' if that lookup fails, mstrFilterCriteriaName keeps the value given to Initialize, and an
    ''' empty name leaves the form open.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        If IsValidFilter() Then

            If mobjCreationDisposition = RptFilterCriteria.ReportFilterCriteriaCreationDispositionEnum.rfcDispositionCreateNew Then

                Dim strNewCriteriaName As String = mstrReportDisplayName & "-criteria-"

                If GetUniqueFilterCriteriaName(strNewCriteriaName) Then

                    mstrFilterCriteriaName = strNewCriteriaName

                End If

            End If

            If Not ReportHelpers.ISEmpty(mstrFilterCriteriaName) Then

                mobjReportFilterCriteria.IsDirty = False
                mobjReportFilterCriteria.DialogResult = RptFilterCriteria.ReportFilterCriteriaDialogResultEnum.rfcDialogResultOK

                ' Hands the name, the modified flag and the list box itself to the criteria
                ' object, which reads the conditions from it.
                mobjReportFilterCriteria.SetFilterCriteriaState(mstrFilterCriteriaName, mblnFilterConditionsModified, lstConditions)

                Me.Close()

            End If

        End If

        ' Runs whether or not the form closed, so a rejected filter does not leave the wait cursor
        ' showing.
        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    Private Sub cmdOR_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdOR.Click

        Call SelectFields(cmdOR.TabIndex)

    End Sub

    ''' <summary>
    ''' Del removes the selected condition and Ctrl+Del clears the whole list, both by reusing the
    ''' toolstrip click handler.
    ''' </summary>
    Private Sub lstConditions_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles lstConditions.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' Integer-dividing KeyData by &H10000 moves the modifier bits down: Shift gives 1, Ctrl
        ' gives 2 and Alt gives 4. The value 2 therefore matches Ctrl alone, and Ctrl+Shift (3) is
        ' treated as a plain Delete.
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        On Error GoTo KeyDown_Err

        Select Case KeyCode

            Case System.Windows.Forms.Keys.Delete
                If Shift = 2 Then
                    'Ctrl + Delete - clear all items from the listbox
                    Call open_Click(tbrFilter.Items("clear"), New System.EventArgs())
                Else
                    ' just Delete - remove selected condition
                    Call open_Click(tbrFilter.Items("delete"), New System.EventArgs())
                End If

        End Select

' Any error simply ends the handler without reporting it.
KeyDown_Err:
    End Sub

    ''' <summary>
    ''' Shared handler for the six toolstrip items, dispatched by the item's Name. Every condition
    ''' after the first starts with a 4-character joiner ("AND " or "OR  "), so its opening
    ''' parenthesis goes at character 5: "AND [Age] = 16" becomes "AND ([Age] = 16".
    ''' </summary>
    Private Sub open_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles delopen.Click, closefilter.Click, delclose.Click, delete.Click, clear.Click, OpenButton.Click

        Dim Button As System.Windows.Forms.ToolStripItem
        Dim ButtonIndex As Short
        Dim ConditionString As String

        Button = eventSender

        ' With no row selected, the parenthesis actions apply to the first condition.
        ButtonIndex = lstConditions.SelectedIndex
        If ButtonIndex = -1 Then
            ButtonIndex = 0
        End If

        ConditionString = GetItemString(lstConditions, ButtonIndex)

        Select Case Button.Name

            ' insert the "(" immediately after "AND" "OR" for all
            ' but the first condition, where it is the first character

            Case "open"
                If ButtonIndex = 0 Then
                    ConditionString = "(" & ConditionString
                Else
                    ' Keeps the 4-character joiner and inserts "(" before the rest, as in the
                    ' worked example above.
                    ConditionString = VB.Left(ConditionString, 4) & "(" & VB.Mid(ConditionString, 5)
                End If

                SetItemString(lstConditions, ButtonIndex, ConditionString)

            Case "closefilter"
                ' append the ")" at the end of the condition
                SetItemString(lstConditions, ButtonIndex, ConditionString & ")")

            Case "delopen"
                ' remove the "(" from after "AND" "OR" for all
                ' but the first condition, where it is the first character

                If ButtonIndex = 0 Then
                    If VB.Left(ConditionString, 1) = "(" Then
                        ConditionString = VB.Mid(ConditionString, 2)
                    End If
                Else
                    ' Removes the parenthesis only if it sits exactly at character 5, the position
                    ' "open" puts it in.
                    If VB.Mid(ConditionString, 5, 1) = "(" Then
                        ConditionString = VB.Left(ConditionString, 4) & VB.Mid(ConditionString, 6)
                    End If
                End If

                SetItemString(lstConditions, ButtonIndex, ConditionString)

            Case "delclose"
                ' remove the ")" from the end of the condition
                ' it could have a ")" in a value but that is fine
                If VB.Right(ConditionString, 1) = ")" Then

                    ' Removes only one trailing ")" per click; nested closings need repeated
                    ' clicks.
                    SetItemString(lstConditions, ButtonIndex, VB.Left(ConditionString, Len(ConditionString) - 1))

                End If

            ' Unlike the parenthesis cases, this uses the real selection, so nothing is removed
            ' when no row is selected.
            Case "delete"
                ' remove condition from the listbox
                If lstConditions.Items.Count > 0 And lstConditions.SelectedIndex >= 0 Then
                    lstConditions.Items.RemoveAt(lstConditions.SelectedIndex)
                End If

            Case "clear"
                ' clear all items from the listbox
                lstConditions.Items.Clear()

                lstConditions.Refresh()

        End Select


        ' update button status
        UpdateToolstrip()

        ' filter condition list has been modified
        mblnFilterConditionsModified = True

    End Sub

    ''' <summary>
    ''' Keys typed on the list act as shortcuts: "9" adds "(", "0" adds ")", "(" removes "(" and ")"
    ''' removes ")", each applied to the selected condition through open_Click.
    ''' </summary>
    Private Sub lstConditions_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles lstConditions.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

        On Error GoTo KeyPress_Err

        ' trap keystroke and react accordingly
        Select Case Chr(KeyAscii)
            Case "9"
                Call open_Click(tbrFilter.Items("open"), New System.EventArgs())
            Case "0"
                Call open_Click(tbrFilter.Items("closefilter"), New System.EventArgs())
            Case "("
                Call open_Click(tbrFilter.Items("delopen"), New System.EventArgs())
            Case ")"
                Call open_Click(tbrFilter.Items("delclose"), New System.EventArgs())
        End Select

KeyPress_Err:
        ' The character is written back unchanged. It is marked handled only when its code is 0,
        ' so the shortcut keys still reach the list box.
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then eventArgs.Handled = True

    End Sub

    Private Sub lstConditions_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs)
        ' Integer-dividing the button flags by &H100000 maps Left to 1 and Right to 2; Shift uses
        ' the same scaling as the KeyDown handler.
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)

        If tbrFilter.Items("delete").Enabled = True Then
            ' The tooltip names the last condition in the list, not the selected one.
            tbrFilter.Items("delete").ToolTipText = "Delete : " & GetItemString(lstConditions, lstConditions.Items.Count - 1)
        Else
            tbrFilter.Items("delete").ToolTipText = "Delete Condition       [Keyboard : Del]"
        End If

    End Sub

    ''' <summary>
    ''' The sentinel entry clears the operator list and the value box instead of loading operators.
    ''' </summary>
    Private Sub cboField_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboField.SelectedIndexChanged

        If GetItemData(cboField, cboField.SelectedIndex) <> gshtITEMDATA_NO_VALID_FIELD Then
            Call LoadOperators(GetItemData(cboField, cboField.SelectedIndex))
        Else
            ' clear the operators list
            cboOperator.Items.Clear()
            ' clear the value area with ""
            txtValue.Text = vbNullString
        End If

    End Sub

    ''' <summary>
    ''' Builds one condition string from the field, operator and value controls and appends it to
    ''' the list. Tab index 6 (the Add/AND button) gives the prefix "AND ", and any other value
    ''' gives "OR  ", padded to the same 4 characters. Example: field [Age], operator "&gt;" and
    ''' value 16 on a non-empty list gives "AND [Age] &gt; 16". A value that fails validation shows
    ''' a message and adds nothing.
    ''' </summary>
    Private Sub SelectFields(ByRef shtButtonTabIndex As Short)

        Dim blnIsValidValue As Boolean
        Dim strCondition As String
        Dim intValueLength As Integer

        ' first check if any field have been selected
        If GetItemData(cboField, cboField.SelectedIndex) = gshtITEMDATA_NO_VALID_FIELD Then

            MsgBox("Select a field.", MsgBoxStyle.Exclamation, gstrCAPTION_REPORT_CRITERIA)

        Else
            ' set return status flag
            blnIsValidValue = True

            ' change button text when AND appears
            If shtButtonTabIndex = 6 Then cmdAdd.Text = "&AND to Filter"
            ' OR becomes usable as soon as an add is attempted; SetItemText turns it back off if
            ' validation fails and the list is still empty.
            cmdOR.Enabled = True

            ' build string
            strCondition = vbNullString

            If lstConditions.Items.Count <> 0 Then

                ' prepend a boolean operator if more than one condition
                strCondition = IIf(shtButtonTabIndex = 6, "AND ", "OR  ")
            End If

            ' each condition has the form
            ' [field] + " " + operator + " "

            strCondition = strCondition & cboField.Text & Space(1) & cboOperator.Text & Space(1)

            ' Operators whose text contains "Null" take no value, so the condition ends after the
            ' operator.
            If InStr(cboOperator.Text, "Null") = 0 Then
                ' don't need a value if Null operator

                Select Case GetItemData(cboField, cboField.SelectedIndex)
                    ' change value type according to column type
                    Case 0
                        ' text - add quotes

                        strCondition = strCondition & ReportHelpers.Quotes(txtValue.Text)

                    ' Boolean values are quoted the same way as text.
                    Case 4
                        strCondition = strCondition & ReportHelpers.Quotes(txtValue.Text)

                    ' Date fields take one of three forms: a literal date typed in txtValue and
                    ' wrapped in "#" marks, a null/not-null choice for "is", or a count and unit
                    ' for "within"/"before", such as "#3 week(s)#".
                    Case 3
                        If Not mblnValueVariesByDataType Then
                            ' if value not entered to specify a value based on date/time type,
                            ' validate entry

                            If Not ReportHelpers.ISEmpty(Trim(txtValue.Text)) Then
                                blnIsValidValue = IsDate(Trim(txtValue.Text))

                                If blnIsValidValue Then
                                    strCondition = strCondition & "#" & txtValue.Text & "#"
                                Else
                                    SetItemText()

                                    MsgBox("Specify a valid date.", MsgBoxStyle.Exclamation, gstrCAPTION_REPORT_CRITERIA)
                                End If
                            Else
                                blnIsValidValue = False

                                SetItemText()
                                MsgBox("Specify a valid date.", MsgBoxStyle.Exclamation, gstrCAPTION_REPORT_CRITERIA)

                            End If
                        ElseIf String.Equals(cboOperator.Text, "is") Then
                            strCondition = strCondition & "#" & NullComboBox.SelectedItem & "#"
                            blnIsValidValue = True
                        ElseIf String.Equals(cboOperator.Text, "within") OrElse String.Equals(cboOperator.Text, "before") Then
                            ' check to see if value is a number -- if the timelength value is entered,
                            ' and time unit has been selected

                            ' check to see if the numeric value entered designated the timelength of the filter.
                            If (Not String.IsNullOrEmpty(TimeSpanValueTextBox.Text)) And TimeSpanDurationComboBox.SelectedIndex <> -1 Then

                                Try
                                    ' The conversion only checks that the text is a whole number;
                                    ' the trimmed text, not the converted value, goes into the
                                    ' condition.
                                    intValueLength = CInt(TimeSpanValueTextBox.Text)

                                    strCondition = strCondition & "#" & TimeSpanValueTextBox.Text.Trim & Space(1) & TimeSpanDurationComboBox.SelectedItem & "#"

                                Catch invalidCastMessage As InvalidCastException

                                    blnIsValidValue = False

                                    SetItemText()

                                    MsgBox("Enter a valid number.", MsgBoxStyle.Exclamation, gstrCAPTION_REPORT_CRITERIA)
                                End Try
                            Else
                                blnIsValidValue = False
                                SetItemText()
                                MsgBox("Specify a valid timespan.", MsgBoxStyle.Exclamation, gstrCAPTION_REPORT_CRITERIA)

                            End If

                        End If

                    ' Numbers are appended as typed, without quotes, after IsNumeric accepts the
                    ' trimmed text; blank input is rejected.
                    Case 2
                        ' numeric - don't add quotes 
                        If Not ReportHelpers.ISEmpty(Trim(txtValue.Text)) Then
                            blnIsValidValue = IsNumeric(Trim(txtValue.Text))
                            If blnIsValidValue Then
                                'if text is numeric build the criteria
                                strCondition = strCondition & txtValue.Text
                            Else
                                SetItemText()
                                MsgBox("Specify a valid value.", MsgBoxStyle.Exclamation, gstrCAPTION_REPORT_CRITERIA)
                            End If
                        Else
                            blnIsValidValue = False
                            SetItemText()
                            MsgBox("Specify a valid value.", MsgBoxStyle.Exclamation, gstrCAPTION_REPORT_CRITERIA)
                        End If

                    ' Codes other than 0, 2, 3 and 4 append the raw text unquoted and unchecked.
                    Case Else
                        strCondition = strCondition & txtValue.Text

                End Select
            Else
                'if value null no further modfication required

            End If

            If blnIsValidValue Then

                ' add to filter condition
                lstConditions.Items.Add(strCondition)

                ' select item just added to conditionals list
                lstConditions.SelectedIndex = lstConditions.Items.Count - 1

                ' update button status
                UpdateToolstrip()

                ' clear value textbox
                txtValue.Text = ""

                ' filter condition list has been modified
                mblnFilterConditionsModified = True

            End If
        End If

    End Sub

    ''' <summary>
    ''' After a failed add on an empty list, restores the "Add" caption and disables OR, undoing the
    ''' change SelectFields made before validating.
    ''' </summary>
    Private Sub SetItemText()

        If lstConditions.Items.Count = 0 Then

            cmdAdd.Text = "&Add to Filter"
            cmdOR.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Syncs the button captions and toolstrip items with the list. The remove-parenthesis items
    ''' are enabled only when the examined condition actually has one where open_Click would look:
    ''' character 1 of the first row, character 5 of later rows, or the last character.
    ''' </summary>
    Private Sub UpdateToolstrip()

        Dim shtSelectedConditionIndex As Short = lstConditions.SelectedIndex
        Dim strTextString As String

        If lstConditions.Items.Count > 0 Then
            cmdAdd.Text = "&AND to Filter"
            cmdOR.Enabled = True
        Else
            cmdOR.Enabled = False
            cmdAdd.Text = "&Add to Filter"
        End If

        tbrFilter.Items("clear").Enabled = lstConditions.Items.Count > 0
        tbrFilter.Items("delete").Enabled = lstConditions.Items.Count > 0
        tbrFilter.Items("open").Enabled = lstConditions.Items.Count > 0
        tbrFilter.Items("closefilter").Enabled = lstConditions.Items.Count > 0

        If lstConditions.Items.Count = 0 Then
            tbrFilter.Items("delclose").Enabled = False
            tbrFilter.Items("delopen").Enabled = False

        Else
            ' With no selection, the first row is examined, matching the default open_Click uses.
            strTextString = If(shtSelectedConditionIndex = -1, GetItemString(lstConditions, 0), GetItemString(lstConditions, shtSelectedConditionIndex))

            If shtSelectedConditionIndex <= 0 Then
                tbrFilter.Items("delopen").Enabled = VB.Left(strTextString, 1) = "("
            Else
                tbrFilter.Items("delopen").Enabled = VB.Mid(strTextString, 5, 1) = "("
            End If

            tbrFilter.Items("delclose").Enabled = VB.Right(strTextString, 1) = ")"

        End If

    End Sub

    ''' <summary>
    ''' Scans every condition and totals the leading "(" and trailing ")" across all rows. The
    ''' totals only need to be equal, so "([A] = 1" followed by "AND [B] = 2)" passes. A row whose
    ''' text, after its 4-character joiner and leading parentheses are removed, begins with AND or
    ''' OR is rejected. On success the list is pushed into the criteria object, and an error raised
    ''' there becomes a False result.
    ''' </summary>
    Private Function IsValidFilter() As Boolean

        Dim shtListIndex As Short
        Dim blnComplete As Boolean
        Dim blnOperatorRequired As Boolean
        Dim shtOpenParentheses As Short
        Dim shtClosedParentheses As Short
        Dim strTextEntry As String
        Dim blnValid As Boolean


        On Error GoTo IsValidFilter_Error

        ' if first condition, no operator

        For shtListIndex = 0 To lstConditions.Items.Count - 1

            ' no operator required for the first condition
            If Not blnComplete Then

                ' each condition: AND [field] + " " + operator + " " + value (e.g. AND [Age] = 16)

                strTextEntry = GetItemString(lstConditions, shtListIndex)

                ' the prepended operator is not relevant in the absence of other conditions
                If shtListIndex <> 0 Then
                    ' Later rows drop their 4-character joiner before parentheses are counted, so
                    ' the first counted character is the inserted "(".
                    strTextEntry = Mid(strTextEntry, 5)
                End If

                ' now check for open parentheses
                Do While VB.Left(strTextEntry, 1) = "("
                    shtOpenParentheses = shtOpenParentheses + 1

                    ' remove paren and check again
                    strTextEntry = Mid(strTextEntry, 2)
                Loop

                ' an operator directly after the parentheses is not allowed
                If VB.Left(strTextEntry, 3) = "AND" Then
                    blnOperatorRequired = True
                ElseIf VB.Left(strTextEntry, 2) = "OR" Then
                    ' OR
                    blnOperatorRequired = True
                End If

                'remove any closing parentheses
                Do While VB.Right(strTextEntry, 1) = ")"
                    shtClosedParentheses = shtClosedParentheses + 1

                    ' remove paren and check again
                    strTextEntry = VB.Left(strTextEntry, Len(strTextEntry) - 1)
                Loop

            End If

        Next shtListIndex

        ' Resets the wait cursor set by the OK handler before any message box appears.
        System.Windows.Forms.Cursor.Current = Cursors.Default

        ' make sure expression valid
        If shtOpenParentheses <> shtClosedParentheses Then

            ' number of open and closed parentheses not the same
            MsgBox("Missing brackets in filter expression", MsgBoxStyle.Exclamation, gstrCAPTION_REPORT_CRITERIA)
            blnValid = False
        ElseIf blnOperatorRequired Then

            ' misplaced boolean operator
            MsgBox("The filter criteria is invalid.", MsgBoxStyle.Exclamation, gstrCAPTION_REPORT_CRITERIA)
            blnValid = False
        Else
            blnValid = True

        End If

        ' Called only when the structure is valid; errors it raises jump to the handler below.
        If blnValid Then Call mobjReportFilterCriteria.SetFieldListFromListBox(lstConditions)


IsValidFilter_End:

        IsValidFilter = blnValid

        Exit Function

IsValidFilter_Error:

        System.Windows.Forms.Cursor.Current = Cursors.Default

        ' there was an error returned from the Filter object
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDescription As String = Err.Description

        If Not ReportHelpers.ISEmpty(mstrErrorLogFileName) Then

            Call ReportHelpers.WriteToLogFile(mstrErrorLogFileName, lngErrorNumber, strErrorDescription, gstrSOURCE, "IsValidFilter")

        End If

        ' Only this one error number has its description shown to the user; every error is logged
        ' when a log file name is set.
        If lngErrorNumber = -2147221296 Then

            MsgBox(strErrorDescription, MsgBoxStyle.Exclamation, gstrCAPTION_REPORT_CRITERIA)

        End If

        blnValid = False

        ' Returns False through the common exit point.
        Resume IsValidFilter_End

    End Function

    Private Sub ReportCriteriaForm_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated

        ' turn off Form_Activate flag
        ' some code - such as the file load code -
        ' displays a messagebox, which triggers
        ' an additional Activate event.

        ' To avoid an infinite loop, turn off flag
        ' loading flag.

        ' at this point, the form is loaded

        On Error GoTo Form_Activate_Error

        ' Guards against re-entry, because each message box shown during loading activates the
        ' form again.
        If mblnFormActivated Then Exit Sub

        mblnFormActivated = True
        Refresh()
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' initialize parameters

        LoadFields(mvarAvailableFieldNames, mvarAvailableFields)

        ' set to create filter from an array
        If mobjCreationDisposition = RptFilterCriteria.ReportFilterCriteriaCreationDispositionEnum.rfcDispositionCreateNewFromArray Then

            ' Create-from-array loads the strings supplied to Initialize. Edit-existing asks the
            ' criteria object to fill the list by name. Any other disposition starts with an empty
            ' list.
            If Not IsNothing(mvarExistingCriteriaValueListArray) Then

                Call LoadFilterConditionsFromArray(mvarExistingCriteriaValueListArray)
            End If

        ElseIf mobjCreationDisposition = RptFilterCriteria.ReportFilterCriteriaCreationDispositionEnum.rfcDispositionEditExisting Then

            Call mobjReportFilterCriteria.LoadFilterConditionsToListBox(mstrFilterCriteriaName, lstConditions)


        End If

        ' Sets the captions and toolstrip state for whatever conditions were loaded.
        UpdateToolstrip()


        If lstConditions.Items.Count > 0 Then
            cmdOR.Enabled = True
        End If

        System.Windows.Forms.Cursor.Current = Cursors.Default

Form_Activate_End:

        Exit Sub

Form_Activate_Error:

        If Not ReportHelpers.ISEmpty(mstrErrorLogFileName) Then

            Call ReportHelpers.WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, gstrSOURCE, "Form_Activate")

        End If

        Resume Form_Activate_End

    End Sub

    Private Sub ReportCriteriaForm_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' at this point, both the form and the controls
        ' are loaded and initialized

        ' set descriptive text
        Text = gstrCAPTION_REPORT_CRITERIA
        lblBanner.Text = gstrINSTRUCTION_TEXT

        txtValue.Text = vbNullString
        ' Seven digits at most keeps any typed count within Integer range for the CInt check in
        ' SelectFields.
        TimeSpanValueTextBox.MaxLength = 7
        ' set icon
        Dim pBitmap As System.Drawing.Bitmap

        ' The handle from GetHicon must be released by the caller. The icon built from it is
        ' cloned first, so the form keeps its own copy after DestroyIcon frees the handle.
        pBitmap = ImgToolbar.Images("filter")
        Dim hIcon As IntPtr = pBitmap.GetHicon
        Icon = CType(System.Drawing.Icon.FromHandle(hIcon).Clone, System.Drawing.Icon)
        DestroyIcon(hIcon)

        ' Starts with only the plain value text box visible.
        ResetVisibility()

    End Sub

    ''' <summary>
    ''' Only stores the arguments; nothing is loaded until the form's first activation, so this must
    ''' be called before the form is shown. varFieldNameList and varFieldDataTypeList must be
    ''' parallel arrays, and varReportFilterCriteria holds condition strings in the list's own
    ''' format.
    ''' </summary>
    Public Function Initialize(ByVal strFilterCriteriaName As String, _
                                     ByVal creationDispositionVal As RptFilterCriteria.ReportFilterCriteriaCreationDispositionEnum, _
                                     ByVal strReportDisplayName As String, _
                                     ByVal varFieldNameList As Object, _
                                     ByVal varFieldDataTypeList As Object, _
                                     ByVal strErrorLogFilePathName As String, _
                                     ByVal strAppPath As String, _
                                     ByVal varReportFilterCriteria As Object) As Boolean


        Dim blnReturnValue As Boolean
        On Error GoTo Initialize_Error
        mstrAppPath = strAppPath
        mobjCreationDisposition = creationDispositionVal
        mstrFilterCriteriaName = strFilterCriteriaName
        mstrReportDisplayName = strReportDisplayName
        mstrErrorLogFileName = strErrorLogFilePathName

        'assign variables
        mvarAvailableFieldNames = varFieldNameList
        mvarAvailableFields = varFieldDataTypeList
        mvarExistingCriteriaValueListArray = varReportFilterCriteria
        ' set return value
        blnReturnValue = True

        ' initialization is complete
        mblnInitialized = True

Initialize_End:

        Initialize = blnReturnValue

        Exit Function

Initialize_Error:

        blnReturnValue = False

        Resume Initialize_End

    End Function

    ''' <summary>
    ''' Fills the field list with each name wrapped in brackets, with its data-type code stored as
    ''' item data, after the "--Select--" sentinel. Nothing changes if either array is Nothing. An
    ''' error, such as a type array shorter than the name array, is logged and the list keeps the
    ''' fields added so far.
    ''' </summary>
    Private Sub LoadFields(ByRef varFieldNames As Object, _
                                         ByRef varFieldDataTypes As Object)

        Dim shtFieldIndex As Short
        Dim shtAddedFieldIndex As Short

        On Error GoTo LoadFields_Err

        If Not IsNothing(varFieldNames) And Not IsNothing(varFieldDataTypes) Then
            cboField.Items.Clear()
            cboField.Items.Add(New VB6.ListBoxItem(gstrSELECT_FIELD_STRING, -1))

            For shtFieldIndex = 0 To UBound(varFieldNames)
                shtAddedFieldIndex = cboField.Items.Add("[" & varFieldNames(shtFieldIndex) & "]")
                SetItemData(cboField, shtAddedFieldIndex, varFieldDataTypes(shtFieldIndex))
            Next shtFieldIndex
        End If

LoadFields_End:

        ' Selecting the sentinel fires the field-change handler, which clears the operator list.
        If cboField.Items.Count > 0 Then cboField.SelectedIndex = 0

        Exit Sub

LoadFields_Err:

        If Not ReportHelpers.ISEmpty(mstrErrorLogFileName) Then

            Call ReportHelpers.WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, gstrSOURCE, "LoadFields")

        End If

        Resume LoadFields_End

    End Sub

    ''' <summary>
    ''' Fills the operator list for a data-type code. Numeric and date fields get comparison
    ''' operators, except [Created] and [Modified], which get only "&gt;=" and "&lt;=". [Last Logon]
    ''' also gets "before", "within" and "is", which switch the value input.
    ''' </summary>
    Private Sub LoadOperators(ByRef shtFieldDataType As Short)

        ' first clear the previously loaded operators
        On Error GoTo LoadOperators_Err

        If shtFieldDataType <> gshtITEMDATA_NO_VALID_FIELD Then

            cboOperator.Items.Clear()

            Select Case shtFieldDataType
                Case 0
                    ' text

                    cboOperator.Items.Add("=")
                    cboOperator.Items.Add("<>")
                    cboOperator.Items.Add("starts with")
                    cboOperator.Items.Add("does not start with")
                    cboOperator.Items.Add("ends with")
                    cboOperator.Items.Add("does not end with")
                    cboOperator.Items.Add("contains")
                    cboOperator.Items.Add("does not contain")

                Case 4
                    ' boolean
                    cboOperator.Items.Add("=")
                    cboOperator.Items.Add("<>")

                Case 2, 3
                    ' number or date

                    If String.Equals(cboField.SelectedItem.ToString(), "[Created]") OrElse String.Equals(cboField.SelectedItem.ToString(), "[Modified]") Then
                        cboOperator.Items.Add(">=")
                        cboOperator.Items.Add("<=")
                    Else
                        cboOperator.Items.Add("=")
                        cboOperator.Items.Add("<>")
                        cboOperator.Items.Add(">")
                        cboOperator.Items.Add(">=")
                        cboOperator.Items.Add("<")
                        cboOperator.Items.Add("<=")
                        If String.Equals(cboField.SelectedItem.ToString(), "[Last Logon]") Then
                            cboOperator.Items.Add("before")
                            cboOperator.Items.Add("within")
                            cboOperator.Items.Add("is")
                        End If
                    End If

                Case Else
                    cboOperator.Items.Add("=")
                    cboOperator.Items.Add("<>")
            End Select

        End If

LoadOperators_End:

        ' Selecting the first operator fires the operator-change handler, so the value controls
        ' always match the current operator.
        If cboOperator.Items.Count > 0 Then cboOperator.SelectedIndex = 0

        Exit Sub

LoadOperators_Err:

        If Not ReportHelpers.ISEmpty(mstrErrorLogFileName) Then

            Call ReportHelpers.WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, gstrSOURCE, "LoadOperators")

        End If

        Resume LoadOperators_End


    End Sub

    ''' <summary>
    ''' Tries strCriteriaName with suffix 1, 2, 3 and so on until no row in tblReportFilterCriteria
    ''' has that name. For example, "Sales-criteria-" becomes "Sales-criteria-1", or
    ''' "Sales-criteria-2" if 1 is taken. If the connection or a lookup does not open, it returns
    ''' False and leaves the name as it was.
    ''' </summary>
    Private Function GetUniqueFilterCriteriaName(ByRef strCriteriaName As String) As Boolean

        ' function assigns a unique criteria name for a
        ' new filter being created (thus being the "Create New"
        ' disposition

        ' I am not using the timestamp for a unique name because that uses '-'
        ' characters that nest currently nested in a filter sent as a parameter.
        ' so I could not guarantee uniqueness.

        Dim strUniqueCriteriaName As String
        Dim intCriteriaSuffix As Integer
        Dim blnFilterNameExists As Boolean
        Dim modDataAdapterCn As Object

        Dim rsExistingCriteriaNameExists As Object
        Dim objDatabaseHelper As New DatabaseHelper

        On Error GoTo GetUniqueFilterCriteriaName_Err

        objDatabaseHelper.AppPath = AppPath
        objDatabaseHelper.ErrorLogFileName = ErrorLogFileName

        ' The lookup runs against a data file in the application folder that GetApplicationFolder
        ' resolves. If the connection does not open, the loop is skipped and the result stays
        ' False.
        If objDatabaseHelper.OpenConnection(modDataAdapterCn, GetApplicationFolder("EVRENORptFiltCrt.dat")) Then
            intCriteriaSuffix = 1
            blnFilterNameExists = True

            Do While blnFilterNameExists

                ' append the suffix to the Filter name
                strUniqueCriteriaName = strCriteriaName & CStr(intCriteriaSuffix)

                If objDatabaseHelper.OpenRecordSet(rsExistingCriteriaNameExists, "SELECT [Filter Criteria Name] FROM [tblReportFilterCriteria] " & _
                                                                                                    "WHERE [Filter Criteria Name] = " & _
                                                                                                    ReportHelpers.Quotes(strUniqueCriteriaName), modDataAdapterCn, ReportConstants.CursorType.adOpenForwardOnly, _
                                                                                                    ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer) Then

                    If rsExistingCriteriaNameExists.EOF Then

                        ' doesn't exist, this is the new name
                        strCriteriaName = strUniqueCriteriaName
                        blnFilterNameExists = False
                        GetUniqueFilterCriteriaName = True
                    Else

                        intCriteriaSuffix = intCriteriaSuffix + 1

                    End If

                    objDatabaseHelper.CloseRecordset(rsExistingCriteriaNameExists, False)

                Else

                    ' A failed lookup stops the loop without setting a result, so the function
                    ' returns False and the name is unchanged.
                    blnFilterNameExists = False

                End If

            Loop

        End If

GetUniqueFilterCriteriaName_End:

        ' Runs on every exit, including after an error, so the recordset and connection are always
        ' closed.
        objDatabaseHelper.CloseRecordset(rsExistingCriteriaNameExists, True)
        objDatabaseHelper.CloseConnection(modDataAdapterCn)
        objDatabaseHelper = Nothing

        Exit Function

GetUniqueFilterCriteriaName_Err:

        If Not ReportHelpers.ISEmpty(mstrErrorLogFileName) Then

            Call ReportHelpers.WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, gstrSOURCE, "GetUniqueFilterCriteriaName")

        End If

        ' After an error the ByRef name is cleared, unlike the plain lookup-failure path.
        strCriteriaName = vbNullString
        GetUniqueFilterCriteriaName = False

        Resume GetUniqueFilterCriteriaName_End

    End Function

    ''' <summary>
    ''' Replaces the list with the given strings, skipping blank entries. The strings are added as
    ''' they are, so later rows must already carry the 4-character joiner that the parenthesis and
    ''' validation code expects.
    ''' </summary>
    Private Sub LoadFilterConditionsFromArray(ByRef varFilterConditionList As Object)

        'if filter stored previously

        On Error GoTo LoadFilterConditionsFromArray_Err

        ' add each condition if it is parsed

        lstConditions.Items.Clear()

        If Not IsNothing(varFilterConditionList) Then

            Dim Count As Integer

            For Count = 0 To UBound(varFilterConditionList)
                If Not ReportHelpers.ISEmpty(Trim(CStr(varFilterConditionList(Count)))) Then
                    lstConditions.Items.Add(varFilterConditionList(Count))
                End If
            Next Count

        End If

LoadFilterConditionsFromArray_End:

        Exit Sub

LoadFilterConditionsFromArray_Err:

        If Not ReportHelpers.ISEmpty(mstrErrorLogFileName) Then

            Call ReportHelpers.WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, gstrSOURCE, "LoadFilterConditions")

        End If

        Resume LoadFilterConditionsFromArray_End

    End Sub

    ''' <summary>
    ''' Joins the folder and the file name with exactly one backslash: "C:\App" and "C:\App\" both
    ''' give "C:\App\x.dat". A blank AppPath falls back to the executable's folder.
    ''' </summary>
    Private Function GetApplicationFolder(ByRef strFileName As String) As String

        Dim strAppPath As String

        strAppPath = AppPath

        If ReportHelpers.ISEmpty(Trim(strAppPath)) Then

            GetApplicationFolder = My.Application.Info.DirectoryPath & IIf(VB.Right(My.Application.Info.DirectoryPath, 1) <> "\", "\", "") & strFileName

        Else
            GetApplicationFolder = strAppPath & IIf(VB.Right(strAppPath, 1) <> "\", "\", "") & strFileName

        End If

    End Function

    ''' <summary>
    ''' Chooses the value input for the operator. (True, False) is used for "within"/"before" and
    ''' shows the timespan panel where txtValue sits, with units from days to years. (True, True) is
    ''' used for "is" and shows the null/not-null list. The first flag also sets
    ''' mblnValueVariesByDataType, which tells SelectFields not to read txtValue for dates.
    ''' </summary>
    Private Sub ShowValue(ByVal blnValueVariesByTimeOrOperator As Boolean, ByVal blnValueVariesWithSpan As Boolean)

        ' code to determine whether to show the timespan entry text box or the 
        ' text entry textbox that is used when entering values for anything other
        ' than timespans and dates.

        txtValue.Visible = Not blnValueVariesByTimeOrOperator
        mblnValueVariesByDataType = blnValueVariesByTimeOrOperator

        NullComboBox.Visible = blnValueVariesWithSpan
        TimeSpanPanel.Visible = Not blnValueVariesWithSpan
        lblHiddenTimeUnits.Visible = Not blnValueVariesWithSpan

        If blnValueVariesWithSpan Then

            If blnValueVariesByTimeOrOperator Then

                With NullComboBox
                    .Items.Clear()
                    .Items.Add("null")
                    .Items.Add("not null")

                    .Location = txtValue.Location
                    ' Defaults to "null" so a value is always selected when SelectFields reads it.
                    .SelectedItem = .Items(0)
                End With
            End If
        Else
            If blnValueVariesByTimeOrOperator Then
                TimeSpanPanel.Location = txtValue.Location

                With TimeSpanDurationComboBox
                    .Items.Clear()
                    .Items.Add("day(s)")
                    .Items.Add("week(s)")
                    .Items.Add("month(s)")
                    .Items.Add("year(s)")
                    ' Defaults to days, so SelectFields' check that a unit is selected passes
                    ' unless the selection is cleared.
                    .SelectedItem = .Items(0)
                End With
            End If
        End If


    End Sub

    Private Sub SetNullAndTimeSpanAsHidden(ByVal blnIsVisible As Boolean)

        NullComboBox.Visible = blnIsVisible

        If blnIsVisible Then
            With NullComboBox
                .Items.Clear()
                .Items.Add("null")
                .Items.Add("not null")

                .Location = txtValue.Location
                .SelectedItem = .Items(0)
            End With
        End If

        TimeSpanPanel.Visible = Not blnIsVisible
        txtValue.Visible = Not blnIsVisible
        lblHiddenTimeUnits.Visible = Not blnIsVisible
        mblnValueVariesByDataType = blnIsVisible
    End Sub

    ''' <summary>
    ''' Restores the default plain-text value entry and clears the flag, so SelectFields validates
    ''' dates from txtValue again.
    ''' </summary>
    Private Sub ResetVisibility()
        mblnValueVariesByDataType = False
        TimeSpanPanel.Visible = False
        NullComboBox.Visible = False
        lblHiddenTimeUnits.Visible = False
        txtValue.Visible = True
        LblValues.Visible = True

    End Sub


    Private Sub cboOperator_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboOperator.SelectedIndexChanged

        Dim OpHandler As Object
        OpHandler = cboOperator.SelectedItem

        ' the values need to be set via a combo box so
        ' that user gets a list of the values they can select.

        Select Case OpHandler

            ' These operators take a count and a unit instead of a date.
            Case "within", "before"

                ShowValue(True, False)

            Case "is"

                ShowValue(True, True)

            Case Else
                ResetVisibility()

        End Select


    End Sub

    ''' <summary>
    ''' Flags for rejection any key that is not a top-row digit (48-57), a keypad digit (96-105) or
    ''' Backspace. Holding Shift alone also flags the key, since Shift with a top-row digit gives a
    ''' symbol.
    ''' </summary>
    Private Sub TimeSpanValueTextBox_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles TimeSpanValueTextBox.KeyDown

        mblnIsValueNumeric = False

        ' flag any key that is not a digit or backspace
        If (eventArgs.KeyCode < 48 OrElse eventArgs.KeyCode > 57) Then
            If (eventArgs.KeyCode < 96 OrElse eventArgs.KeyCode > 105) Then
                If eventArgs.KeyCode <> System.Windows.Forms.Keys.Back Then
                    mblnIsValueNumeric = True
                End If
            End If
        End If

        If (System.Windows.Forms.Control.ModifierKeys = System.Windows.Forms.Keys.Shift) Then
            mblnIsValueNumeric = True
        End If

    End Sub

    Private Sub TimeSpanValueTextBox_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles TimeSpanValueTextBox.KeyPress

        ' Discards flagged keys and a "0" typed into an empty box, so a count cannot start with
        ' zero.
        If mblnIsValueNumeric OrElse (TimeSpanValueTextBox.TextLength = 0 And CStr(eventArgs.KeyChar) = "0") Then
            eventArgs.Handled = True
        End If
    End Sub

End Class
End Namespace
