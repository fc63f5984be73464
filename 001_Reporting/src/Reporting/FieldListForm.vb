' Lets the user pick and order report fields held in a ReportSettings object through a checked
' list box. On first activation the list is filled from the settings' full field list, and the
' previously chosen fields are moved to the top in their stored order and checked. The user can
' check, clear all, select all and move items up or down, and moves keep each item's check state.
' OK demands at least one check, plus Object Name and Object Type when listed, then copies the
' checked texts back and marks the settings dirty; Cancel marks them clean.
Namespace Reporting
Friend Class FieldListForm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Set on first activation so the list is filled once, although Activated fires each time the
	''' form regains focus; Load resets it.
	''' </summary>
	Dim ListLoadedFlag As Boolean

    Private strListCaptionCSV As String = ""
    Private ictr As Short

    ''' <summary>
    ''' Must be assigned before the form is shown, since activation reads its field lists and OK or
    ''' Cancel write back into it.
    ''' </summary>
    Public gAdvFilterInfo As ReportSettings

#Region " Utility Functions "
	''' <summary>
	''' Adds every element, the first included, in array order and selects the top item; the first
	''' element is also kept in strListCaptionCSV.
	''' </summary>
	Private Sub LoadFieldList(ByRef listctrl As Object, ByRef arrayField As Object)

		Dim ictr As Short

		strListCaptionCSV = arrayField(0)
		For ictr = LBound(arrayField) To UBound(arrayField)
			listctrl.Items.Add(arrayField(ictr))
		Next 
		If listctrl.Items.Count > 0 Then listctrl.SelectedIndex = 0

	End Sub

	''' <summary>
	''' For each stored name, scans for an item whose text wrapped in square brackets matches it
	''' ignoring case, so stored "[object name]" matches item "Object Name". The match moves to
	''' position ictr - 1 and is checked: element 1 lands at the top, element 2 below it, and so on.
	''' </summary>
	Private Sub CheckSelectedFields(ByRef listctrl As Object, ByRef arrayField As Object)

		Dim ictr As Short
		Dim jctr As Short
		Dim itemlabel As Object

		For ictr = 0 To UBound(arrayField)
			For jctr = 0 To listctrl.Items.Count - 1
				If LCase(arrayField(ictr)) = LCase("[" & listctrl.Items.Item(jctr).ToString & "]") Then
					itemlabel = listctrl.Items.Item(jctr)
                    lstFields.Items.RemoveAt(jctr)
                    lstFields.Items.Insert(ictr - 1, itemlabel)
                    listctrl.SetItemChecked(ictr - 1, True)
				End If
			Next jctr
		Next ictr

		' The caller wraps the argument in parentheses, so this ByRef parameter holds only a copy
		' and the settings' own list is not cleared.
		If Not IsNothing(arrayField) Then arrayField = Nothing

	End Sub

	Private Sub CmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		' Tells the caller the stored selection was not changed.
		gAdvFilterInfo.IsDirty = False
		Me.Close()
	End Sub

	Private Sub CmdClearAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdClearAll.Click
        ReportFunctions.SetSelected(lstFields, False)
    End Sub

    Private Sub CmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOk.Click

        Dim itemIdx As Short
        Dim strItemToCheck As String
        Dim strDisplayData As String

        ' This guard also keeps StoreCheckedFields from building an array with upper bound -1.
        If lstFields.CheckedItems.Count = 0 Then
            MsgBox("Select at least one field.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "EVRENO")
            Exit Sub
        End If

        ' Strips the brackets: the length 13 minus 2 gives 11 characters from position 2, "Object
        ' Name", matching the list text.
        strItemToCheck = Mid("[Object Name]", 2, Len("[Object Name]") - 2)
        ' Relies on itemIdx as filled by the helper; a mandatory field absent from the list is not
        ' enforced.
        If ReportFunctions.IsItemPresentInList(lstFields, strItemToCheck, itemIdx) = True Then
            If itemIdx >= 0 Then
                If lstFields.GetItemChecked(itemIdx) = False Then
                    strDisplayData = ReportFunctions.Quotes(lstFields.Items.Item(itemIdx)) & " field is mandatory and cannot be removed."
                    MsgBox(strDisplayData, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "EVRENO")
                    Exit Sub
                End If
            End If
        End If

        strItemToCheck = Mid("[Object Type]", 2, Len("[Object Type]") - 2)
        If ReportFunctions.IsItemPresentInList(lstFields, strItemToCheck, itemIdx) = True Then
            If itemIdx >= 0 Then
                If lstFields.GetItemChecked(itemIdx) = False Then
                    strDisplayData = ReportFunctions.Quotes(lstFields.Items.Item(itemIdx)) & " field is mandatory and cannot be removed."
                    MsgBox(strDisplayData, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "EVRENO")
                    Exit Sub
                End If
            End If
        End If

        StoreCheckedFields(lstFields, gAdvFilterInfo)

        ' Set only after storing, so a dirty flag always comes with a non-empty selection.
        gAdvFilterInfo.IsDirty = True

        Me.Close()

    End Sub

    ''' <summary>
    ''' Sizes the array to the checked count and fills it with checked texts in current list order,
    ''' so the user's ordering becomes the stored order.
    ''' </summary>
    Private Sub StoreCheckedFields(ByRef objListControl As Object, ByRef objAdvFilter As ReportSettings)

        Dim iLoopCounter As Short
        Dim ii As Short = 0
        Dim CheckDeselectArr(objListControl.CheckedItems.Count - 1) As Object

        For iLoopCounter = 0 To objListControl.Items.Count - 1 Step 1
            If objListControl.GetItemChecked(iLoopCounter) Then
                CheckDeselectArr(ii) = objListControl.Items.Item(iLoopCounter).ToString()
                ii = ii + 1
            End If
        Next

        objAdvFilter.SelectedFieldsList = CheckDeselectArr
    End Sub

    Private Sub CmdSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSelectAll.Click
        ReportFunctions.SetSelected(lstFields, True)
    End Sub

    ''' <summary>
    ''' Filling happens here rather than in Load, after the caller has set gAdvFilterInfo.
    ''' </summary>
    Private Sub frmFieldsToSelect_Activated(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Activated
        If ListLoadedFlag Then
        Else
            ListLoadedFlag = True

            LoadFieldList(lstFields, (gAdvFilterInfo.FieldsList))
            ' Must follow LoadFieldList, because it reorders and checks items already in the list.
            CheckSelectedFields(lstFields, (gAdvFilterInfo.SelectedFieldsList))
        End If

    End Sub

    ''' <summary>
    ''' Clears any items so activation starts from an empty list.
    ''' </summary>
    Private Sub frmFieldsToSelect_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        ListLoadedFlag = False
        lstFields.CheckOnClick = True
        lstFields.Items.Clear()
    End Sub

    Private Sub lstFields_ItemCheck(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ItemCheckEventArgs) Handles lstFields.ItemCheck
        If eventArgs.NewValue = System.Windows.Forms.CheckState.Unchecked Then
        End If
    End Sub

    Private Sub cmdMoveFieldUp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMoveFieldUp.Click
        ' Both move buttons do nothing without a selection.
        If lstFields.Items.Count > 0 Then
            If lstFields.SelectedIndex <> -1 Then
                MoveListItem(lstFields, ReportConstants.FieldMoveDirection.MoveFieldUP, lstFields.SelectedIndex)
            End If
        End If
    End Sub

    Private Sub cmdMoveFieldDown_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMoveFieldDown.Click
        If lstFields.Items.Count > 0 Then
            If lstFields.SelectedIndex <> -1 Then
                MoveListItem(lstFields, ReportConstants.FieldMoveDirection.MoveFieldDown, lstFields.SelectedIndex)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Moves the item at NewIndex by one place; moving up from the top or down from the bottom does
    ''' nothing. For example, moving index 3 up removes it and reinserts it at 2.
    ''' </summary>
    Private Sub MoveListItem(ByRef lstFields As System.Windows.Forms.CheckedListBox, ByVal action As ReportConstants.FieldMoveDirection, ByVal NewIndex As Integer)

        If Not lstFields Is Nothing And NewIndex >= 0 Then
            If action = ReportConstants.FieldMoveDirection.MoveFieldUP Then
                If NewIndex <> 0 Then
                    ' Copy the selected item to a temporary variable.
                    Dim PrevServiceIndex As Integer = NewIndex - 1
                    Dim formatfield As String = lstFields.SelectedItem.ToString()
                    ' Removing an item drops its check state, so it is saved here and restored
                    ' after reinsertion.
                    Dim str1 As Boolean = lstFields.GetItemChecked(NewIndex)

                    ' Remove the item from the listbox.
                    lstFields.Items.RemoveAt(NewIndex)

                    ' Insert into the listbox in the new location.
                    lstFields.Items.Insert(PrevServiceIndex, formatfield)

                    ' Select the moved item.
                    lstFields.SelectedItem = lstFields.Items(PrevServiceIndex)


                    lstFields.SetItemChecked(PrevServiceIndex, str1)

                End If
            ElseIf action = ReportConstants.FieldMoveDirection.MoveFieldDown Then
                If NewIndex < lstFields.Items.Count - 1 Then
                    Dim PostServceIndex As Integer = NewIndex + 1
                    Dim formatfield As String = lstFields.SelectedItem.ToString()
                    ' Same as the upward move: the check state is saved before removal, and the
                    ' item returns at NewIndex + 1.
                    Dim str1 As Boolean = lstFields.GetItemChecked(NewIndex)

                    ' Remove the item from the listbox.
                    lstFields.Items.RemoveAt(NewIndex)

                    ' Insert into the listbox in the new location.
                    lstFields.Items.Insert(PostServceIndex, formatfield)

                    ' Select the moved item.
                    lstFields.SelectedItem = lstFields.Items(PostServceIndex)

                    lstFields.SetItemChecked(PostServceIndex, str1)

                End If
            End If

        End If
    End Sub
#End Region
End Class
End Namespace
