' A dialog that lets the user pick an account type (users, computers or groups) and build a list
' of attribute filters, then writes them into the AccountSearchSettings object the caller
' supplies. The caller sets the connection properties and SearchSettings before showing the form.
' OnLoad copies the connection values into the settings. Picking an account type fills the
' attribute combo from Common.attributesCollection, picking an attribute picks the operators and
' value control, and Add checks the input and appends a row. OK copies every row into the settings
' and sets CloseReason to -1; Cancel sets it to 1.
Imports EVRENOManager60.Support

Namespace Reporting
Friend Class AccountSearchForm
    Inherits System.Windows.Forms.Form

    Private _CurrentConnectionObjectID As String
    Private _isInitialized As Boolean
    Private _CurrentHostName As String
    Private _CurrentDomainName As String
    Private _UserName As String
    Private _Password As String
    ''' <summary>
    ''' Set only when an account-type option becomes checked. OK stays disabled until then, so this
    ''' always holds a chosen type when OK copies it.
    ''' </summary>
    Private _selectedAcctType As EVRENOManager60.Support.Common.AccountType
    ''' <summary>
    ''' Supplied through the write-only SearchSettings property and read from nowhere else. OnLoad,
    ''' OK and Cancel assign into it, so it must be set before the form is shown.
    ''' </summary>
    Private _searchSettings As EVRENO.AccountSearchSettings
    Private _DCInputOption As Short

    Public Property DCInputOPtion() As Short
        Get
            Return _DCInputOption
        End Get
        Set(ByVal value As Short)
            _DCInputOption = value
        End Set
    End Property

    Public Property CurrentConnectionObjectID() As String
        Get
            Return _CurrentConnectionObjectID
        End Get
        Set(ByVal Value As String)
            _CurrentConnectionObjectID = Value
        End Set
    End Property
    Public Property CurrentHostName() As String
        Get
            Return _CurrentHostName
        End Get
        Set(ByVal Value As String)
            _CurrentHostName = Value
        End Set
    End Property
    Public Property CurrentDomainName() As String
        Get
            Return _CurrentDomainName
        End Get
        Set(ByVal Value As String)
            _CurrentDomainName = Value
        End Set
    End Property
    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property
    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property
    Public WriteOnly Property SearchSettings() As EVRENO.AccountSearchSettings
        Set(ByVal value As EVRENO.AccountSearchSettings)
            _searchSettings = value
        End Set
    End Property

    ''' <summary>
    ''' Runs before MyBase.OnLoad raises Load, so the settings already hold the connection values
    ''' when frmAccountSearch_Load runs. Property changes made after loading are not copied again.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        _searchSettings.strUserName = UserName
        _searchSettings.strPassWord = Password
        _searchSettings.strDCName = CurrentHostName
        _searchSettings.strDomainName = CurrentDomainName
        _searchSettings.DCInputOption = DCInputOPtion
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Everything starts disabled until an account type is checked. All value controls are hidden,
    ''' and then only the text box is shown again.
    ''' </summary>
    Private Sub frmAccountSearch_Load(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FiltersGroup.Enabled = False
        AddFilterButton.Enabled = False
        RemoveFilterButton.Enabled = False
        OkButton.Enabled = False
        ToggleFilterSearchControls(False)

        ValueTextBox.Visible = True

        'Populate the filter criteria list view with column headers
        FilterCriteriaList.Columns.Add("Field", 175)
        FilterCriteriaList.Columns.Add("Operator", 100)
        FilterCriteriaList.Columns.Add("Value", 175)

    End Sub

    ''' <summary>
    ''' Drops the form's reference once it has closed. Results must be read from the object the
    ''' caller passed in.
    ''' </summary>
    Private Sub frmAccountSearch_FormClosed(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        _searchSettings = Nothing
    End Sub

    ''' <summary>
    ''' CheckedChanged fires for the option being cleared as well as the one being checked, so the
    ''' lists are cleared twice. Only the checked option refills them. Switching type therefore
    ''' discards every filter already added.
    ''' </summary>
    Private Sub optUsers_CheckedChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles UsersOption.CheckedChanged
        PopulateUserAttributes()

        If UsersOption.Checked Then
            FiltersGroup.Enabled = True
            OkButton.Enabled = True
            _selectedAcctType = EVRENOManager60.Support.Common.AccountType.User
            FillUserAttributesToTheCombobox()
            ' Index 0 is the "--Select--" placeholder. Selecting it raises
            ' cboAttributes_SelectedIndexChanged, which clears the operators and values.
            AttributesComboBox.SelectedIndex = 0
        End If

    End Sub

    Private Sub optComputers_CheckedChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles ComputersOption.CheckedChanged
        PopulateUserAttributes()

        If ComputersOption.Checked Then
            FiltersGroup.Enabled = True
            OkButton.Enabled = True
            _selectedAcctType = EVRENOManager60.Support.Common.AccountType.Computer
            FillComputerAttributesToTheCombobox()
            AttributesComboBox.SelectedIndex = 0
        End If

    End Sub

    Private Sub optGroups_CheckedChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles GroupsOption.CheckedChanged
        PopulateUserAttributes()

        If GroupsOption.Checked Then
            FiltersGroup.Enabled = True
            OkButton.Enabled = True
            _selectedAcctType = EVRENOManager60.Support.Common.AccountType.Group
            FillGroupAttributesToTheCombobox()
            AttributesComboBox.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Entries of Common.attributesCollection are string arrays: (0) is the display name, (1) is a
    ''' type code and (2) is a category code. The combo shows (0) but looks entries up by key, so an
    ''' attribute only gets operators when its key equals its display name.
    ''' </summary>
    Private Sub cboAttributes_SelectedIndexChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles AttributesComboBox.SelectedIndexChanged
        Dim attributeDescription As String()
        Dim str As String
        OperatorsComboBox.Items.Clear()
        ValueComboBox.Items.Clear()
        AttributeDescriptionLabel.Hide()
        DescriptionTitleLabel.Hide()

        If Not AttributesComboBox.SelectedItem Is Nothing Then
            AttributeDescriptionLabel.Text = String.Empty
            str = AttributesComboBox.SelectedItem.ToString
            AddFilterButton.Enabled = True
            If Common.attributesCollection.ContainsKey(str) Then
                ' All three value controls are hidden first, and each case shows only the one it
                ' uses. The hidden ValueTextBox still holds the value, because combo and date
                ' picker choices are copied into it. Add reads only the text box.
                ToggleFilterSearchControls(False)
                attributeDescription = Common.attributesCollection(str)
                ' The string code is compared numerically against the integer cases. For example,
                ' "3" selects the date branch.
                Select Case attributeDescription(1)
                    Case 4 'Boolean type
                        'Values such as accountexpires , passwordnotreqd etc
                        ValueTextBox.Clear()
                        ValueComboBox.Visible = True
                        FillTheOperatorComboForBoolAttributes()
                        ValueComboBox.Items.AddRange(New Object() {("True"), ("False")})
                        DescriptionTitleLabel.Show()
                        AttributeDescriptionLabel.Show()
                        AttributeDescriptionLabel.Text = "Searches for accounts satisfying the " & attributeDescription(0) & " value which is set to True or False."
                    Case 3 'Date Type
                        DateValuePicker.Visible = True
                        DescriptionTitleLabel.Show()
                        AttributeDescriptionLabel.Show()
                        ValueTextBox.Text = DateValuePicker.Value.ToShortDateString
                        FillTheOperatorComboForDateAttributes()
                        ' Only this date attribute offers "is null". The other date attributes get
                        ' the comparison operators alone.
                        If attributeDescription(0).Equals("[Account Expiration Date]") Then
                            OperatorsComboBox.Items.Add("is null")
                        End If
                        AttributeDescriptionLabel.Text = "Searches for accounts satisfying the " & attributeDescription(0) & " value for the specified date with a time offset of 12.00 AM."

                    Case 2 'Integer attributes only, Ex: Account Type, Group type
                        ValueTextBox.Clear()
                        ' Group Scope is stored under the integer code but is chosen from named
                        ' values. It gets a single "=" operator, like the boolean case.
                        If attributeDescription(0).Equals("[Group Scope]") Then
                            ValueComboBox.Visible = True
                            FillTheOperatorComboForBoolAttributes()
                            ValueComboBox.Items.AddRange(New Object() {("Local"), ("Global"), ("Universal")})
                            DescriptionTitleLabel.Show()
                            AttributeDescriptionLabel.Show()
                            AttributeDescriptionLabel.Text = "Searches for groups satisfying the " & attributeDescription(0) & " value which is set to Local or Global or Universal."
                        Else
                            ValueTextBox.Visible = True
                            FillTheOperatorComboForDateAttributes()
                        End If

                    Case 1 'Normal string search attributes
                        ValueTextBox.Visible = True
                        ValueTextBox.Clear()
                        FillTheOperatorComboForNormalSrchAttributes()
                        If attributeDescription(0).Equals("[Object Name]") Or attributeDescription(0).Equals("[Account Name]") Then
                            OperatorsComboBox.Items.Remove("is null")
                            OperatorsComboBox.Items.Remove("not null")
                        End If
                End Select
                ' Every case adds at least one operator, so index 0 exists. Selecting it raises
                ' cboOperators_SelectedIndexChanged.
                OperatorsComboBox.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' With a single operator (the boolean and Group Scope cases), the first value is chosen
    ''' automatically: True or Local. cboValue_SelectedIndexChanged then copies it into the text
    ''' box.
    ''' </summary>
    Private Sub cboOperators_SelectedIndexChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles OperatorsComboBox.SelectedIndexChanged
        If Not OperatorsComboBox.SelectedItem Is Nothing Then
            If OperatorsComboBox.Items.Count = 1 Then
                ValueComboBox.SelectedIndex = 0
            End If
            If OperatorsComboBox.SelectedItem.Equals("is null") Or OperatorsComboBox.SelectedItem.Equals("not null") Then
                ValueTextBox.Clear()
                EnableDateControls(False)
            Else
                ' Only [Account Expiration Date] can have had its text cleared by "is null", so
                ' only it is re-seeded from the picker when a comparison operator is chosen again.
                If AttributesComboBox.SelectedItem.Equals("[Account Expiration Date]") Then
                    ValueTextBox.Text = DateValuePicker.Value.ToShortDateString
                End If
                DateValuePicker.Refresh()
                EnableDateControls(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps the hidden text box in step with the value combo, because Add reads the value from the
    ''' text box.
    ''' </summary>
    Private Sub cboValue_SelectedIndexChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles ValueComboBox.SelectedIndexChanged
        If Not OperatorsComboBox.SelectedItem Is Nothing And Not AttributesComboBox.SelectedItem Is Nothing Then
            ValueTextBox.Text = ValueComboBox.SelectedItem.ToString
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the picker's short date into the text box, but leaves it empty while a null operator
    ''' is selected.
    ''' </summary>
    Private Sub dtAttributesDateValue_ValueChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles DateValuePicker.ValueChanged
        If Not OperatorsComboBox.SelectedItem Is Nothing And Not AttributesComboBox.SelectedItem Is Nothing Then
            If OperatorsComboBox.SelectedItem.Equals("is null") Or OperatorsComboBox.SelectedItem.Equals("not null") Then
                ValueTextBox.Text = String.Empty
            Else
                ValueTextBox.Text = DateValuePicker.Value.ToShortDateString
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any edit dismisses the validation tooltip shown by DisplayToolTipAndPostFocus.
    ''' </summary>
    Private Sub txtAttributesValue_TextChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles ValueTextBox.TextChanged
        InfoToolTip.RemoveAll()
    End Sub

    Private Sub cmdAddFilterToList_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles AddFilterButton.Click

        Dim objList As New ListViewItem
        ' Stays empty for the null operators. That sends the row to the empty-value branch below.
        Dim strAttributeValue As String = String.Empty
        If Not AttributesComboBox.SelectedItem Is Nothing And Not OperatorsComboBox.SelectedItem Is Nothing Then
            'Clears the entered text in value section if is null or not null is selected in the operators combo box 
            If (OperatorsComboBox.SelectedItem.Equals("is null") Or OperatorsComboBox.SelectedItem.Equals("not null")) Then
                ValueTextBox.Clear()
            Else
                strAttributeValue = Trim(ValueTextBox.Text.ToString)
                'Checks if the value is empty. If so shows a message and posts the focus to it
                If String.IsNullOrEmpty(strAttributeValue) Then
                    ValueTextBox.Clear()
                    ValueTextBox.Focus()
                    DisplayToolTipAndPostFocus("Enter a value.", ValueTextBox, "EVRENO", ToolTipIcon.None)
                    Exit Sub
                End If
                If Common.attributesCollection.ContainsKey(AttributesComboBox.SelectedItem.ToString) Then
                    Dim attributeDescription As String() = Common.attributesCollection(AttributesComboBox.SelectedItem.ToString)
                    Select Case attributeDescription(1) 'If the selected field search value is Integer then validate for valid numbers.
                        ' Boolean values come from the fixed True/False list, so they need no
                        ' check.
                        Case 4
                        Case 2 'Accept only numeric values for the attributes which takes intger value.
                            'Checks only for numeric values
                            If attributeDescription(0).Equals("[Group Scope]") Then
                                ' No need to check for valid numeric values since the group scope will be Local or Global
                            Else
                                Try
                                    ' The value must fit an unsigned 32-bit integer. For example,
                                    ' "512" passes, but "-1", "abc" and "4294967296" raise and
                                    ' show the tooltip.
                                    Dim val As UInt32 = Convert.ToUInt32(strAttributeValue)
                                Catch ex As Exception
                                    DisplayToolTipAndPostFocus("Enter a valid numeric value.", ValueTextBox, "EVRENO", ToolTipIcon.None)
                                    Exit Sub
                                End Try
                            End If
                    End Select
                End If
            End If

            'Checks if the same filter/attribute field is is applied for more than one time.Throws error and resets the filter section
            For Each objitem As ListViewItem In FilterCriteriaList.Items
                ' Only one filter is allowed per attribute. The match is on the first column,
                ' which holds the attribute's display name.
                If AttributesComboBox.SelectedItem.Equals(objitem.SubItems(0).Text) Then
                    MsgBox("Filter is already applied for the attribute " & vbCrLf & "''" & AttributesComboBox.SelectedItem.ToString & "''", MsgBoxStyle.Information)
                    ResetFiltersSection()
                    Exit Sub
                End If

            Next
            ' Every row gets exactly three columns. For example, [Account Name], starts with, adm
            ' becomes one row, and a null operator leaves the third column empty.
            objList = FilterCriteriaList.Items.Add(AttributesComboBox.SelectedItem.ToString)
            If Not String.IsNullOrEmpty(strAttributeValue) Then
                objList.SubItems.AddRange(New String() {(OperatorsComboBox.SelectedItem.ToString), (strAttributeValue)})
            Else
                objList.SubItems.AddRange(New String() {(OperatorsComboBox.SelectedItem.ToString), (String.Empty)})
            End If
            objList = Nothing
            ' Returns the attribute combo to the placeholder so the next filter starts fresh.
            ResetFiltersSection()
        End If
    End Sub

    Private Sub cmdRemoveFilterFrmLst_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles RemoveFilterButton.Click
        ' Removes only the first selected row.
        If FilterCriteriaList.SelectedItems.Count > 0 Then
            FilterCriteriaList.SelectedItems.Item(0).Remove()
        End If
    End Sub
    ''' <summary>
    ''' Each row becomes a String() of field, operator and value, kept in list order. With no rows,
    ''' an empty list is stored, not Nothing.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Me.Cursor = Cursors.WaitCursor

        Dim listFilter As New List(Of String())()
        Dim filterAttribute, filterAttributeOperator, filterAttributeValue As String
        For Each item As ListViewItem In FilterCriteriaList.Items
            filterAttribute = item.SubItems(0).Text
            filterAttributeOperator = item.SubItems(1).Text
            filterAttributeValue = item.SubItems(2).Text
            listFilter.Add(New String() {filterAttribute, filterAttributeOperator, filterAttributeValue})
        Next
        _searchSettings.CurrentFilterList = listFilter
        _searchSettings.SelectedAccount = _selectedAcctType
        listFilter = Nothing
        ' -1 marks a confirmed search and 1 marks Cancel. Closing the form any other way sets
        ' neither value.
        _searchSettings.CloseReason = -1
        Me.Cursor = Cursors.Default
        Me.Refresh()
        Me.Close()
    End Sub

    Private Sub cmdCancel1_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        ' Leaves CurrentFilterList and SelectedAccount as they were.
        _searchSettings.CloseReason = 1
        Me.Close()
    End Sub

    Private Sub lsvFilterCriteria_SelectedIndexChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles FilterCriteriaList.SelectedIndexChanged
        ' Remove is enabled only while a row is selected, so cmdRemoveFilterFrmLst_Click normally
        ' has a row to remove.
        If FilterCriteriaList.SelectedItems.Count > 0 Then
            RemoveFilterButton.Enabled = True
        Else
            RemoveFilterButton.Enabled = False
        End If
    End Sub

#Region "Private Methods"

    ''' <summary>
    ''' The fill methods all add the placeholder first, so index 0 is always "--Select--", which
    ''' ResetFiltersSection relies on. Users get the categories GE, U and A. If the collection is
    ''' Nothing, the combo stays empty.
    ''' </summary>
    Private Sub FillUserAttributesToTheCombobox()
        If Not Common.attributesCollection Is Nothing Then
            'Add the default item first
            AttributesComboBox.Items.Add("--Select--")

            For Each item As KeyValuePair(Of String, String()) In Common.attributesCollection
                If item.Value(2).Equals("GE") Or item.Value(2).Equals("U") Or item.Value(2).Equals("A") Then
                    AttributesComboBox.Items.Add(item.Value(0))
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Computers get categories GE and A, so U-only and G-only attributes are left out.
    ''' </summary>
    Private Sub FillComputerAttributesToTheCombobox()
        If Not Common.attributesCollection Is Nothing Then
            'Add the default item first
            AttributesComboBox.Items.Add("--Select--")

            For Each item As KeyValuePair(Of String, String()) In Common.attributesCollection
                If item.Value(2).Equals("GE") Or item.Value(2).Equals("A") Then
                    AttributesComboBox.Items.Add(item.Value(0))
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Groups get categories GE and G. GE is the only category shared by all three account types.
    ''' </summary>
    Private Sub FillGroupAttributesToTheCombobox()
        If Not Common.attributesCollection Is Nothing Then
            'Add the default item first
            AttributesComboBox.Items.Add("--Select--")

            For Each item As KeyValuePair(Of String, String()) In Common.attributesCollection
                If item.Value(2).Equals("GE") Or item.Value(2).Equals("G") Then
                    AttributesComboBox.Items.Add(item.Value(0))
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Text operators for type code 1. The Object Name and Account Name attributes remove the two
    ''' null operators afterwards.
    ''' </summary>
    Private Sub FillTheOperatorComboForNormalSrchAttributes()
        OperatorsComboBox.Items.AddRange(New Object() {("="), ("starts with"), ("ends with"), ("contains"), ("is null"), ("not null")})
    End Sub
    ''' <summary>
    ''' Comparison operators, used for both date and numeric attributes.
    ''' </summary>
    Private Sub FillTheOperatorComboForDateAttributes()
        OperatorsComboBox.Items.AddRange(New Object() {("="), (">"), (">="), ("<"), ("<="), ("<>")})
    End Sub
    ''' <summary>
    ''' A single "=" for the True/False and Group Scope choices. This makes
    ''' cboOperators_SelectedIndexChanged auto-select the first value.
    ''' </summary>
    Private Sub FillTheOperatorComboForBoolAttributes()
        OperatorsComboBox.Items.Add("=")
    End Sub
    ''' <summary>
    ''' The tooltip stays until the value text changes, which calls RemoveAll. Focus moves only when
    ''' the target is ValueTextBox.
    ''' </summary>
    Private Sub DisplayToolTipAndPostFocus(ByVal strMessage As String, ByRef objControl As IWin32Window, Optional ByVal headerText As String = "", Optional ByRef icon As ToolTipIcon = ToolTipIcon.None)
        With InfoToolTip
            .ToolTipTitle = headerText
            .ToolTipIcon = icon
            .ShowAlways = False
            .IsBalloon = False
            .Show(strMessage, objControl)
        End With
        If objControl Is ValueTextBox Then
            ValueTextBox.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Despite its name, this clears the filter rows and all three combos for every account type.
    ''' It is called before any refill.
    ''' </summary>
    Private Sub PopulateUserAttributes()
        FilterCriteriaList.Items.Clear()
        AttributesComboBox.Items.Clear()
        OperatorsComboBox.Items.Clear()
        ValueComboBox.Items.Clear()
    End Sub
    ''' <summary>
    ''' Enables or disables all three value controls, not only the date picker. The null operators
    ''' use it to block value entry.
    ''' </summary>
    Private Sub EnableDateControls(ByVal state As Boolean)
        ValueTextBox.Enabled = state
        DateValuePicker.Enabled = state
        ValueComboBox.Enabled = state
    End Sub
    ''' <summary>
    ''' Shows or hides all three value controls together. The attribute handler then shows the one
    ''' it needs.
    ''' </summary>
    Private Sub ToggleFilterSearchControls(ByVal state As Boolean)
        ValueTextBox.Visible = state
        DateValuePicker.Visible = state
        ValueComboBox.Visible = state
    End Sub


    ''' <summary>
    ''' Setting index 0 raises the attribute handler, which empties the operators and values, and
    ''' then the typed value is cleared.
    ''' </summary>
    Public Sub ResetFiltersSection()
        AttributesComboBox.SelectedIndex = 0
        ValueTextBox.Clear()
    End Sub
#End Region


End Class
End Namespace
