' The code runs a dialog where the user picks report fields in a checked list and sets their
' order, and it exchanges data with its caller through a shared CustomSelectionInfo object, which
' must be set before the form shows because Activated reads it straight away. Load clears the list
' and restores the save-settings checkbox. The first Activated fills the list from
' DefaultFieldList, then moves the previously selected fields to the top, checked. The up and down
' buttons reorder the highlighted field. OK validates the choice, writes the checked fields back,
' saves or deletes the stored view, and sets IsDirty; Cancel clears IsDirty.
Imports EVRENOManager60
Imports Reporting
Namespace EVRENO
Partial Public Class frmCustomView
    ''' <summary>
    ''' This is set at the end of the first Activated and reset in Load, so later activations, such
    ''' as returning from a message box, do not add the fields a second time.
    ''' </summary>
    Private PreventRecursiveActivatedEvent As Boolean
    Private mstrAllField As String = ""
    Private oCustomViewSelectionInfo As CustomSelectionInfo
    Public Property CustomViewSelectionInfo() As CustomSelectionInfo
        Get
            Return oCustomViewSelectionInfo
        End Get
        Set(ByVal Value As CustomSelectionInfo)
            oCustomViewSelectionInfo = Value
        End Set
    End Property
    Private Sub frmCustomView_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        If PreventRecursiveActivatedEvent Then Return


        'Add Default Field to list
        SetDefaultField(LstFields, oCustomViewSelectionInfo.DefaultFieldList)

        'Tick Checkboxes based on last selection
        SetSelectedField(LstFields, oCustomViewSelectionInfo.SelectedFieldList)

        PreventRecursiveActivatedEvent = True
    End Sub
    Private Sub frmCustomView_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        PreventRecursiveActivatedEvent = False
        LstFields.CheckOnClick = True
        LstFields.Items.Clear()
        ' The stored setting is converted implicitly to Boolean when it is assigned to Checked.
        SaveSettingsCheckBox.Checked = ApplicationSettingsValue("SaveCustomViewSettings")
    End Sub
    Private Sub SetDefaultField(ByRef dd As Object, ByRef val As Object)
        Dim sr As Short

        ' This reads index 0 directly, so val must be an array with at least one element.
        mstrAllField = val(0)
        For sr = LBound(val) To UBound(val)
            dd.Items.Add(val(sr))
        Next sr

        If dd.Items.Count > 0 Then
            ' Selecting the first field gives the move buttons a target without the user clicking
            ' first.
            dd.SelectedIndex = 0
        End If

    End Sub
    Private Sub SetSelectedField(ByRef dd As Object, ByRef val As Object)
        Dim s As Short
        Dim objValue As Object
        Dim tmpstrval As Object
        Dim a As Short

        Dim index1 As Short

        index1 = 0

        ' Each saved field found, in saved order, is moved to the next position and checked, so saved fields
        ' lead the list in their saved order and the rest follow unchecked. Names match
        ' case-insensitively.
        For a = index1 To UBound(val)
            ' Example: the list A,B,C,D with saved [C,A]. C is found at 2 and moved to 0, giving
            ' C,A,B,D. A is found at 1 and reinserted at 1. The result is C and A checked, B and D
            ' unchecked. A remove plus an insert keeps the count fixed, so the upper bound stays
            ' valid.
            For s = 0 To dd.Items.Count - 1
                tmpstrval = LCase(val(a))
                If tmpstrval = LCase(dd.Items.Item(s).ToString()) Then
                    objValue = dd.Items.Item(s)
                    LstFields.Items.RemoveAt(s)
                    LstFields.Items.Insert(index1, objValue)
                    dd.SetItemChecked(index1, True)
                    index1 = index1 + 1
                End If
            Next 'for AllFields collections
        Next 'for selected fields
        ' Because val is ByRef and the caller passed SelectedFieldList, this copies Nothing back
        ' into the shared object. OK rebuilds that list from the checkboxes.
        If Not IsNothing(val) Then val = Nothing
    End Sub
    Private Sub CmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        ' IsDirty False tells the caller the selection was left unchanged.
        oCustomViewSelectionInfo.IsDirty = False
        Me.Close()
    End Sub
    Private Sub cmdClearAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdClearAll.Click
        SetSelected(LstFields, False)
    End Sub
    Private Sub cmdSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSelectAll.Click
        SetSelected(LstFields, True)
    End Sub
    Private Sub CmdMoveFieldtUP_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMoveFieldUp.Click
        If LstFields.Items.Count > 0 Then
            If Not LstFields.SelectedIndex = -1 Then
                MoveOrderingField(LstFields, ReportConstants.FieldMoveDirection.MoveFieldUP, LstFields.SelectedIndex)
            End If
        End If
    End Sub
    Private Sub CmdMoveFieldDown_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMoveFieldDown.Click
        If LstFields.Items.Count > 0 Then
            If Not LstFields.SelectedIndex = -1 Then
                MoveOrderingField(LstFields, ReportConstants.FieldMoveDirection.MoveFieldDown, LstFields.SelectedIndex)
            End If
        End If
    End Sub
    Private Sub MoveOrderingField(ByRef oLstOrdering As System.Windows.Forms.CheckedListBox, ByVal Direction As ReportConstants.FieldMoveDirection, ByVal SelectedIndex As Integer)
        ' Each move removes the item and reinserts it one place away. It carries the check state
        ' and selection along, because RemoveAt discards both.
        If oLstOrdering Is Nothing = False And SelectedIndex >= 0 Then
            Dim NewSelectedIndex As Integer
            Dim SelectedFieldValue As String
            Dim itemChecked As Boolean

            If Direction = ReportConstants.FieldMoveDirection.MoveFieldUP Then
                If SelectedIndex <> 0 Then
                    NewSelectedIndex = SelectedIndex - 1
                    ' The item is reinserted as its ToString text, not as the original object.
                    SelectedFieldValue = oLstOrdering.SelectedItem.ToString
                    itemChecked = oLstOrdering.GetItemChecked(SelectedIndex)
                    oLstOrdering.Items.RemoveAt(SelectedIndex)
                    oLstOrdering.Items.Insert(NewSelectedIndex, SelectedFieldValue)
                    ' Reselecting the moved item lets repeated clicks keep moving the same field.
                    oLstOrdering.SelectedItem() = oLstOrdering.Items.Item(NewSelectedIndex)
                    oLstOrdering.SetItemChecked(NewSelectedIndex, itemChecked)
                End If

            ElseIf Direction = ReportConstants.FieldMoveDirection.MoveFieldDown Then
                ' The last item has no position below it, so the move is skipped.
                If SelectedIndex < oLstOrdering.Items.Count - 1 Then
                    NewSelectedIndex = SelectedIndex + 1
                    SelectedFieldValue = oLstOrdering.SelectedItem.ToString
                    itemChecked = oLstOrdering.GetItemChecked(SelectedIndex)
                    oLstOrdering.Items.RemoveAt(SelectedIndex)
                    oLstOrdering.Items.Insert(NewSelectedIndex, SelectedFieldValue)
                    oLstOrdering.SelectedItem() = oLstOrdering.Items.Item(NewSelectedIndex)
                    oLstOrdering.SetItemChecked(NewSelectedIndex, itemChecked)
                End If
            End If
        End If
    End Sub
    Private Sub CmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOk.Click
        Dim s As Integer
        Dim i As Short
        Dim strSelectedCommaSeperatedFieldList As String = String.Empty
        Dim FieldName As String
        Dim UboundArr As Integer
        Dim sr As Object

        ' check if no item selected
        If LstFields.CheckedItems.Count = 0 Then
            ' The same check is made again on every click, so the dialog stays open until a field
            ' is ticked.
            MsgBox("Select at least one field.", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "EVRENO")
            Exit Sub
        End If

        ' This strips the brackets. "[Object Name]" has 13 characters, so Mid from position 2 for
        ' 11 characters gives "Object Name".
        FieldName = Mid("[Object Name]", 2, Len("[Object Name]") - 2)
        If IsItemPresentInList(LstFields, FieldName, i) = True Then
            Dim length As Integer
            For length = 0 To LstFields.Items.Count - 1
                ' When the test above is True, both "Object Name" and "Object Type" must stay
                ' checked wherever they sit in the list. The first one found unchecked cancels OK.
                If LstFields.Items(length) = "Object Name" Or (LstFields.Items(length) = "Object Type") Then
                    If LstFields.GetItemChecked(length) = False Then
                        MsgBox(LstFields.Items(length) & " field is mandatory and cannot be removed.", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "EVRENO")
                        Exit Sub '"Name or "ObjectType" field can not be removed
                    End If
                End If
            Next
        End If
        ' This copies the checked fields, in their on-screen order, into SelectedFieldList.
        Call getselectedItems(LstFields, oCustomViewSelectionInfo)
        If IsNothing(CustomViewSelectionInfo.SelectedFieldList) = False Then
            sr = CustomViewSelectionInfo.SelectedFieldList
            UboundArr = UBound(sr)
            For s = 0 To UboundArr
                ' Example: ["Object Name","Size"] becomes "[Object Name],[Size]". The comma is
                ' left off after the last element.
                strSelectedCommaSeperatedFieldList = strSelectedCommaSeperatedFieldList & "[" & sr(s) & "]"
                If s < UBound(sr) Then
                    strSelectedCommaSeperatedFieldList = strSelectedCommaSeperatedFieldList + ","
                End If
            Next
            CustomViewSelectionInfo.CommaSeperatedSelectedFieldList = strSelectedCommaSeperatedFieldList
        End If

        ' A view is saved only when it is a strict subset of the fields and the checkbox is
        ' ticked. Checking every field, or unticking save, deletes any stored row for this report
        ' instead.
        If LstFields.CheckedItems.Count <> LstFields.Items.Count And SaveSettingsCheckBox.Checked Then
            '* save Customized View Settings
            SaveCustomViewSettingsInDB(Me.CustomViewSelectionInfo.ReportID, Me.CustomViewSelectionInfo.ReportType, strSelectedCommaSeperatedFieldList)
        Else '* Delete saved settings (if any)
            ' The delete filter quotes ReportID but puts ReportType in unquoted.
            Zap("[tblCustomView]", EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"), "[ReportID] = " & Quotes(Me.CustomViewSelectionInfo.ReportID) & " AND [ReportType] =" & Me.CustomViewSelectionInfo.ReportType)
            Me.CustomViewSelectionInfo.IsCustomized = False
        End If
        If LstFields.CheckedItems.Count <> LstFields.Items.Count Then
            ' A subset marks the view customized even when it is not saved, overriding the False
            ' set in the delete branch.
            Me.CustomViewSelectionInfo.IsCustomized = True
        End If
        '* write setting to db
        WriteApplicationStartUpSettingsValueToTable("SaveCustomViewSettings", SaveSettingsCheckBox.Checked, ReportConstants.gdtStartUpTable)

        ' IsDirty True tells the caller to apply the new field list.
        CustomViewSelectionInfo.IsDirty = True
        Me.Close()
    End Sub
    Private Sub getselectedItems(ByRef dd As Object, ByRef oCustomViewSelectionInfo As CustomSelectionInfo) '  ' Object selection information.
        ' The array is sized to the checked count, which OK has already made at least one. It is
        ' filled in list order, so the on-screen ordering becomes the field order.
        Dim strArr As Object = New Object(dd.CheckedItems.Count - 1) {}
        Dim arrindx As Short = 0
        Dim indx As Short
        For indx = 0 To dd.Items.Count - 1
            If dd.GetItemChecked(indx) Then
                strArr(arrindx) = dd.Items.Item(indx).ToString()
                arrindx = CShort(arrindx + 1)
            End If
        Next indx
        oCustomViewSelectionInfo.SelectedFieldList = strArr
    End Sub
End Class
End Namespace
