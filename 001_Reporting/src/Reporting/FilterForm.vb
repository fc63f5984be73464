' Runs a dialog where the user builds a row filter from a table's columns, values and operators,
' then returns the filter text through public members. On load the table named by TableName is
' fetched for TenantName and UserName, so those must be set first; its columns fill the column box
' and the table stays in Records for value lookups. Each add or OR click appends one text
' condition to ConditionsList, and toolbar buttons add or remove parentheses. OK parses every
' condition back, rewrites word operators as like patterns, stores the joined text in
' ListofOperations and sets Filter.
Imports vb = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Text
Imports Microsoft.VisualBasic.Compatibility.VB6
Namespace Reporting
Partial Friend Class FilterForm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Holds the finished filter text; it is written through ListofOperations when OK is clicked.
    ''' </summary>
    Public GetOperation As String = Nothing
    Public TenantName As String = Nothing
    Public UserName As String = Nothing
    ''' <summary>
    ''' Becomes True only when OK completes; Cancel sets it to False.
    ''' </summary>
    Public Filter As Boolean = False
    Public TableName As String = Nothing
    ''' <summary>
    ''' Filled on load and read by the column selection handler to list distinct values.
    ''' </summary>
    Dim Records As DataTable = New DataTable
    Public Property ListofOperations() As String
        Get
            Return GetOperation
        End Get
        Set(ByVal value As String)
            GetOperation = value
        End Set
    End Property
    Public AppPath As String = Nothing
#Region "Private Subs"
    Private Sub FilterForm_AutoValidateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.AutoValidateChanged

    End Sub
    ''' <summary>
    ''' Serves both buttons; sender.Name tells them apart and chooses the "AND " or "OR  "
    ''' connector, both four characters wide.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOR.Click, cmdAdd.Click
        Dim Click_Button As String = Nothing
        ' Starts as False. It becomes True once all three boxes are filled, and only the date and
        ' numeric checks below can turn it back to False.
        Dim ValueText As Boolean = Nothing

        If sender.Name IsNot Nothing Then
            Click_Button = CStr(sender.Name)
        End If
        If (cboColumnField.SelectedItem Is Nothing Or cboColumnField.SelectedItem = "") Then
            Me.ToolTip1.Show("Select any Column name form field box.", cboColumnField, 2000)
            Exit Sub
        ElseIf (cboOperatorField.SelectedItem Is Nothing Or cboOperatorField.SelectedItem = "") Then
            Me.ToolTip1.Show("Select any operator name form Operator box.", cboOperatorField, 2000)
            Exit Sub
        ElseIf (ValueBox.Text Is Nothing = True Or ValueBox.Text = "") Then
            Me.ToolTip1.Show("Specify any value name form value box.", ValueBox, 2000)
            Exit Sub
        Else
            ValueText = True
            If Click_Button = "cmdAdd" Then
                cmdAdd.Text = "&AND to Filter"
            End If
            cmdOR.Enabled = True
            Dim strCondition As String = String.Empty
            If ConditionsList.Items.Count <> 0 Then
                ' The first condition gets no connector. Later ones do, which is why parenthesis
                ' handling elsewhere looks at character 5 for every item after the first.
                strCondition = CStr(IIf(Click_Button = "cmdAdd", "AND ", "OR  "))
            End If
            strCondition = strCondition & cboColumnField.Text & Space(1) & cboOperatorField.Text & Space(1)
            ' Operators whose text contains "Null" take no value, so nothing is appended after the
            ' operator.
            If InStr(cboOperatorField.Text, "Null") = 0 Then
                Dim ColumnFieldValue As Int32 = GetItemData(cboColumnField, cboColumnField.SelectedIndex)
                ' The item data of the chosen column picks the formatting. 202 and 203 go through
                ' ReportFunctions.Quotes, 7 must parse as a date, 3, 4 and 5 must be numeric, and
                ' anything else falls to Case Else.
                Select Case ColumnFieldValue
                    Case 202, 203
                        strCondition = strCondition & ReportFunctions.Quotes(ValueBox.Text)
                    Case 7
                        If Not String.IsNullOrEmpty(Trim(ValueBox.Text)) Then
                            ValueText = IsDate(Trim(ValueBox.Text))
                            If ValueText = True Then
                                ' The date is parsed with the current culture and then written in
                                ' invariant form, e.g. "2021-03-05 14:30" becomes #03/05/2021
                                ' 14:30:00#.
                                strCondition = strCondition & "#" & CDate(Trim(ValueBox.Text)).ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#"
                            Else
                                MsgBox("Select a valid date.", MsgBoxStyle.Exclamation, "EVRENO")
                            End If
                        Else
                            ValueText = False
                            MsgBox("Select a valid date.", MsgBoxStyle.Exclamation, "EVRENO")
                        End If
                    Case 3, 4, 5
                        If Not String.IsNullOrEmpty(Trim(ValueBox.Text)) Then
                            ValueText = IsNumeric(Trim(ValueBox.Text))
                            If ValueText = True Then
                                strCondition = strCondition & ValueBox.Text
                            Else
                                MsgBox("Specify a valid value.", MsgBoxStyle.Exclamation, "EVRENO")
                            End If
                        Else
                            ValueText = False
                            MsgBox("Specify a valid value.", MsgBoxStyle.Exclamation, "EVRENO")
                        End If
                    Case Else
                        ' Columns whose name contains "date" get the raw value in hashes without
                        ' validation. Others are single-quoted with embedded quotes doubled, e.g.
                        ' O'Brien becomes 'O''Brien'.
                        If cboColumnField.Text.ToLower.Contains("date") Then
                            strCondition = strCondition & "#" & ValueBox.Text & "#"
                        Else
                            strCondition = strCondition & "'" & ValueBox.Text.Replace("'", "''") & "'"
                        End If
                End Select
            End If
            ' A failed date or numeric check leaves the list unchanged, and the user has already
            ' seen a message box.
            If ValueText = True Then
                Me.ConditionsList.Items.Add(strCondition)
                ' Selecting the new item makes CheckForEnable judge the parenthesis buttons
                ' against it.
                ConditionsList.SelectedIndex = ConditionsList.Items.Count - 1
                CheckForEnable()
            End If
        End If
        CheckForEnable()

    End Sub
    ''' <summary>
    ''' Syncs the button captions and toolbar states with the list. With no selection, item 0 stands
    ''' in for the selected item.
    ''' </summary>
    Private Sub CheckForEnable()
        ' Check for empty ConditionsList
        Dim seleteditem As Int16
        seleteditem = CShort(Me.ConditionsList.SelectedIndex)
        If Me.ConditionsList.Items.Count > 0 Then
            cmdAdd.Text = "&AND to Filter"
            cmdOR.Enabled = True
        Else
            cmdOR.Enabled = False
            cmdAdd.Text = "&Add to Filter"
        End If

        ' Check for other buttons disable and enable
        tbrFilter.Items("clear").Enabled = Me.ConditionsList.Items.Count > 0
        tbrFilter.Items("delete").Enabled = Me.ConditionsList.Items.Count > 0
        tbrFilter.Items("open").Enabled = Me.ConditionsList.Items.Count > 0
        tbrFilter.Items("closeFilter").Enabled = Me.ConditionsList.Items.Count > 0

        ' Check delclose and delopen button disbale 
        If Me.ConditionsList.Items.Count = 0 Then
            tbrFilter.Items("delclose").Enabled = False
            tbrFilter.Items("delopen").Enabled = False
        Else
            Dim SelectedItem As String = If(seleteditem = -1, GetItemString(Me.ConditionsList, 0), GetItemString(Me.ConditionsList, seleteditem))

            ' Item 0 has no connector, so its opening parenthesis is the first character; later
            ' items carry a four-character connector, so it is the fifth.
            If seleteditem <= 0 Then
                tbrFilter.Items("delopen").Enabled = vb.Left(SelectedItem, 1) = "("
            Else
                tbrFilter.Items("delopen").Enabled = Mid(SelectedItem, 5, 1) = "("
            End If

            tbrFilter.Items("delclose").Enabled = vb.Right(SelectedItem, 1) = ")"
        End If

    End Sub
    ''' <summary>
    ''' Columns are listed only when the fetched table has at least one row. Records is still
    ''' replaced, even by an empty table.
    ''' </summary>
    Private Sub AzurefrmFilter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim resultTable As New DataTable
        FillGridfromdataBase(resultTable)
        Me.Records = resultTable
        If resultTable IsNot Nothing Then
            If resultTable.Rows.Count > 0 Then
                For i As Int32 = 0 To resultTable.Columns.Count - 1
                    ' Captions are wrapped in brackets, and the other handlers rely on this.
                    ' Column selection strips the brackets again, and OK parsing finds the column
                    ' between "[" and "]".
                    Me.cboColumnField.Items.Add("[" & resultTable.Columns(i).Caption & "]")
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' The collection fills temptable in place. Any exception is logged and swallowed, so the
    ''' caller keeps whatever table it passed in, here an empty one.
    ''' </summary>
    Public Sub FillGridfromdataBase(ByRef temptable As DataTable)
        Dim AzureRepSetting As MelteRio.AzureReportCollection = New MelteRio.AzureReportCollection()
        Try
            AzureRepSetting.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
            AzureRepSetting.TenantName = Me.TenantName
            AzureRepSetting.UserName = Me.UserName
            AzureRepSetting.GetResultedTable(Me.TableName, temptable)
        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, ex.Message, "Azure Report Display", "Fill Grid From Database", "")
        Finally
            AzureRepSetting = Nothing
        End Try
    End Sub
    Private Sub cboColumnField_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboColumnField.SelectedIndexChanged
        ' Clears the old column's values first, so the value box only offers values from the newly
        ' chosen column.
        ValueBox.Items.Clear()
        ValueBox.Text = Nothing
        If Records IsNot Nothing Then
            Dim itemIndex As Integer
            If Records.Rows.Count > 0 Then
                Dim colheader As String = CStr(Me.cboColumnField.SelectedItem)
                ' Undoes the bracket wrapping added at load, then finds the column by the
                ' remaining text.
                colheader = colheader.TrimStart("["c)
                colheader = colheader.TrimEnd("]"c)
                itemIndex = Records.Columns.IndexOf(Records.Columns.Item(colheader))
                For rowindex As Int32 = 0 To Records.Rows.Count - 1
                    ' DBNull and empty-text values are skipped, and duplicates are dropped by
                    ' Items.Contains, so each distinct value appears once.
                    If vb.IsDBNull(Records.Rows(rowindex).Item(itemIndex)) Then
                        Continue For
                    End If

                    If Records.Rows(rowindex).Item(itemIndex).ToString = "" Then
                        Continue For
                    Else
                        If ValueBox.Items.Contains(Records.Rows(rowindex).Item(itemIndex)) Then Continue For
                        ValueBox.Items.Add(Records.Rows(rowindex).Item(itemIndex))
                    End If
                Next
            End If
        End If

        If cboColumnField.SelectedItem IsNot Nothing Then
            ' Columns whose name contains "date", in any case, get only equality operators; the
            ' text-matching operators are offered only for other columns.
            If cboColumnField.SelectedItem.ToString.ToLower.Contains("date") Then
                cboOperatorField.Items.Clear()
                cboOperatorField.Items.Add("=")
                cboOperatorField.Items.Add("<>")
            Else
                cboOperatorField.Items.Clear()
                cboOperatorField.Items.Add("=")
                cboOperatorField.Items.Add("<>")
                cboOperatorField.Items.Add("starts with")
                cboOperatorField.Items.Add("does not start with")
                cboOperatorField.Items.Add("ends with")
                cboOperatorField.Items.Add("does not end with")
                cboOperatorField.Items.Add("contains")
                cboOperatorField.Items.Add("does not contain")
            End If
        End If
    End Sub
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' OK does nothing but show a tooltip until at least one condition exists.
        If ConditionsList IsNot Nothing Then
            If ConditionsList.Items.Count > 0 Then
            Else
                Me.ToolTip1.Show("Requires any Filter condition to proceed", ConditionsList, 2000)
                Exit Sub
            End If
        Else
            Me.ToolTip1.Show("Requires any Filter condition to proceed", ConditionsList, 2000)
            Exit Sub
        End If
        Dim strOperator As StringBuilder = New StringBuilder()
        Dim filterString As String = Nothing
        Dim oper As String = Nothing
        Dim listItem() As String = Nothing
        Dim columnname As String = Nothing
        Dim value As String = Nothing
        Dim operand As String

        ' Parses each list item back into parts. The column sits between the first "[" and "]".
        ' The value sits between the first and last quote, or between the first pair of hashes. The operator is the text
        ' between "]" and that quote or hash, trimmed of spaces.
        For count As Integer = 0 To ConditionsList.Items.Count - 1
            operand = ConditionsList.Items(count).ToString
            ' Example: "AND [City] starts with 'Lon'" yields column City and value Lon. Splitting
            ' on "]" and then on "'" leaves " starts with ", which trims to the operator.
            listItem = operand.Split("["c)
            listItem = listItem(1).Split("]"c)
            columnname = listItem(0).ToString
            If operand.Contains("'") Then
                listItem = operand.Split("'"c)

            ElseIf operand.Contains("#") Then
                listItem = operand.Split("#"c)

            End If
            value = listItem(1).ToString
            ' Taking the text between the first and last quote keeps doubled inner quotes whole,
            ' e.g. 'O''Brien' gives O''Brien rather than stopping at the first inner quote.
            If operand.Contains("'") AndAlso operand.LastIndexOf("'"c) > operand.IndexOf("'"c) Then value = operand.Substring(operand.IndexOf("'"c) + 1, operand.LastIndexOf("'"c) - operand.IndexOf("'"c) - 1)
            listItem = operand.Split("]"c)

            If operand.Contains("'") Then
                listItem = listItem(1).Split("'"c)
            ElseIf operand.Contains("#") Then
                listItem = listItem(1).Split("#"c)
            End If
            ' For an item with neither quotes nor hashes, such as "[Qty] = 5", this ends up as
            ' "[Qty". It then falls to Case Else, and the item is appended unchanged.
            oper = listItem(0)

            oper = oper.TrimStart(" "c)
            oper = oper.TrimEnd(" "c)


            Select Case oper
                Case "="
                    filterString = "="
                Case "<>"
                    filterString = "<>"
                Case "starts with"
                    filterString = "like '" & value & "%'"
                    ' oper is extended with the quoted value, so the whole "starts with 'Lon'"
                    ' text is replaced by "like 'Lon%'".
                    oper = oper & " '" & value & "'"
                Case "does not start with"
                    filterString = "not like '" & value & "%'"
                    oper = oper & " '" & value & "'"
                Case "ends with"
                    filterString = "like '%"
                    ' Only the operator and the opening quote are replaced here. "[Name] ends with
                    ' 'son'" becomes "[Name] like '%son'", with the value and closing quote left
                    ' in place.
                    oper = oper & " '"
                Case "does not end with"
                    filterString = "not like '%"
                    oper = oper & " '"
                Case "contains"
                    filterString = "like '%" & value & "%'"
                    oper = oper & " '" & value & "'"
                Case "does not contain"
                    filterString = "not like '%" & value & "%'"
                    oper = oper & " '" & value & "'"
                Case Else
                    filterString = oper
            End Select
            ' Replace acts on every occurrence of oper in the item's text. For "=" and "<>" the
            ' text stays as it is.
            operand = operand.Replace(oper, filterString)
            ' Connectors already sit inside the items, so items are joined with a single space and
            ' the result starts with a space.
            strOperator.Append(" " & operand)
            oper = Nothing
            listItem = Nothing
        Next
        filterString = strOperator.ToString()
        ListofOperations = filterString
        Filter = True
        Me.Close()
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Filter = False
        Me.Close()
    End Sub
    ''' <summary>
    ''' Handles all six toolbar buttons. CheckForEnable leaves them disabled on an empty list, so
    ''' item 0 exists whenever one is clicked.
    ''' </summary>
    Private Sub struct(ByVal sender As Object, ByVal e As System.EventArgs) Handles delclose.Click, open.Click, closeFilter.Click, delopen.Click, clear.Click, delete.Click
        Dim selectedTool As ToolStripItem = DirectCast(sender, ToolStripItem)
        Dim selectedIndex As Int16 = CShort(Me.ConditionsList.SelectedIndex)
        Dim selectedItem As String
        ' Without a selection, the parenthesis actions work on the first item.
        If selectedIndex = -1 Then selectedIndex = 0

        selectedItem = GetItemString(Me.ConditionsList, CInt(selectedIndex))


        Select Case selectedTool.Name
            Case "open"
                If selectedIndex = 0 Then
                    selectedItem = "(" & selectedItem
                Else
                    ' Inserts after the four-character connector, e.g. "OR  [A] = 'x'" becomes "OR
                    ' ([A] = 'x'".
                    selectedItem = vb.Left(selectedItem, 4) & "(" & Mid(selectedItem, 5)
                End If
                SetItemString(Me.ConditionsList, CInt(selectedIndex), selectedItem)
            Case "closeFilter"
                SetItemString(Me.ConditionsList, CInt(selectedIndex), selectedItem & ")")
            Case "delopen"
                If selectedIndex = 0 Then
                    If vb.Left(selectedItem, 1) = "(" Then selectedItem = Mid(selectedItem, 2)
                Else
                    ' Removes the parenthesis only if it sits right after the connector, mirroring
                    ' how "open" inserted it.
                    If Mid(selectedItem, 5, 1) = "(" Then selectedItem = vb.Left(selectedItem, 4) & Mid(selectedItem, 6)
                End If
                SetItemString(Me.ConditionsList, CInt(selectedIndex), selectedItem)
            Case "delclose"
                If vb.Right(selectedItem, 1) = ")" Then SetItemString(Me.ConditionsList, CInt(selectedIndex), vb.Left(selectedItem, Len(selectedItem) - 1))
            Case "delete"
                ' Unlike the other actions, delete uses the real selection, so nothing is removed
                ' when no item is selected.
                If Me.ConditionsList.Items.Count > 0 And Me.ConditionsList.SelectedIndex >= 0 Then
                    Me.ConditionsList.Items.RemoveAt(Me.ConditionsList.SelectedIndex)
                End If
            Case "clear"
                Me.ConditionsList.Items.Clear()
                Me.ConditionsList.Refresh()
        End Select
        CheckForEnable()
    End Sub
    ''' <summary>
    ''' Closing adds no work; results stay in Filter and ListofOperations for the code that opened
    ''' the form.
    ''' </summary>
    Private Sub AzurefrmFilter_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
    End Sub
    Private Sub imgToolbar_ImageStream(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
#End Region
End Class
End Namespace
