' Manages the field lists of a permissions report wizard form and saves the report's settings.
' Fields move between lvwAvailableFields and lvwSelectedFields, and all lookups use lowercased
' keys. The field order can be changed within the selected list. When a field is removed, the code
' works out where it goes back in the available list from its neighbours in _selectedFieldList.
' When a saved report is loaded, its stored fields are replayed through AddFieldToReport in saved
' order. The field order, the checked tree nodes and the domain scan option are saved to the
' EVRENOPermissionsRpt.src database by first zapping the report's old rows and then appending new
' ones.
Namespace Reporting
Partial Friend Class PermissionsReportWizard
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Moves an item by removing it and reinserting it through AddFieldToListView, carrying over
    ''' only its Name and Text. For example, moving up from index 3 removes the item and reinserts
    ''' it at 2, so the item that was at 2 shifts to 3.
    ''' </summary>
    Private Sub MoveSelectedField(ByRef MovingListView As ListView, ByRef Moving As FieldMoveDirection, ByRef SelectionIndex As Short)

        'Purpose : To move a field name from a selected location in the "lvwSelectedFields" listview
        '          to a location above or below the currently selected location

        Dim NewIndex As Short
        Dim OldText As String
        Dim OldName As String

        If MovingListView Is Nothing Then Exit Sub
        ' A negative index means nothing is selected, so the method does nothing.
        If Not SelectionIndex >= 0 Then Exit Sub

        ' Index 0 is already at the top, so an up move there is ignored.
        If Moving = FieldMoveDirection.MoveFieldUP Then ' Moving to a higher position in the list Move selected item up.  NB. If first item in list, CANNOT MOVE UP!
            If Not SelectionIndex = 0 Then
                NewIndex = SelectionIndex - 1
                OldText = MovingListView.Items(SelectionIndex).Text
                OldName = MovingListView.Items(SelectionIndex).Name
                MovingListView.Items.RemoveAt(SelectionIndex)
                AddFieldToListView(MovingListView, OldName, OldText, NewIndex)
                ' Reselecting the reinserted item keeps it as the current selection, so repeated
                ' clicks keep moving the same field.
                MovingListView.Items.Item(NewIndex).Selected = True
                MovingListView.SelectedItems(0).EnsureVisible()
            End If
        ElseIf Moving = FieldMoveDirection.MoveFieldDown Then
            ' With 5 items, index 4 is the last and cannot move down; Count - 1 is the bound.
            If Not SelectionIndex >= MovingListView.Items.Count - 1 Then
                NewIndex = SelectionIndex + 1
                OldText = MovingListView.Items(SelectionIndex).Text
                OldName = MovingListView.Items(SelectionIndex).Name
                MovingListView.Items.RemoveAt(SelectionIndex)
                AddFieldToListView(MovingListView, OldName, OldText, NewIndex)
                MovingListView.Items.Item(NewIndex).Selected = True
                MovingListView.SelectedItems(0).EnsureVisible()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds one item per array element, keyed by the lowercased value and showing the original
    ''' text. Later lookups (RemoveSelectedField, AddFieldsFromDatabase) rely on these lowercase
    ''' keys. A Nothing array adds nothing.
    ''' </summary>
    Private Sub LoadFieldItems(ByRef DefaultListView As ListView, ByRef ArrayList As Object)

        'Purpose: Loads the default field in the list view

        On Error GoTo LoadDefaultFieldListError

        Dim nIndex As Short

        If Not IsNothing(ArrayList) Then
            ' The array is late-bound and read from index 0 to UBound, so a zero-based array is
            ' expected.
            For nIndex = 0 To UBound(ArrayList)
                DefaultListView.Items.Add(LCase(ArrayList(nIndex)), ArrayList(nIndex), "")
            Next
        Else
            Exit Sub
        End If
LoadDefaultFieldListExit:
        Exit Sub

LoadDefaultFieldListError:
        ' Errors are logged under the procedure name "LoadDefaultFieldList", and the items added
        ' before the failure stay in the list.
        WriteToLog(Err.Number, Err.Description, "frmNewPermissionsReportWizard", "LoadDefaultFieldList", "")
        Resume LoadDefaultFieldListExit
    End Sub
    ''' <summary>
    ''' Fills the ByRef argument from a new PermissionsReport object. On an error the argument keeps
    ''' its previous value and the error is logged.
    ''' </summary>
    Private Sub FetchDefaultFieldList(ByRef DefaultFieldList As Object)

        'Purpose : To get the default field list from the permissions report class

        On Error GoTo GetPermissionsReportDefaultFieldListError

        Dim PermissionsReport As Object

        PermissionsReport = New EVRENOManager60.PermissionsReport
        DefaultFieldList = PermissionsReport.GetPermissionsReportDefaultFieldList
' Both the normal path and the error path pass through this label, so the report object is
' released either way.
GetPermissionsReportDefaultFieldListExit:
        PermissionsReport = Nothing
        Exit Sub
GetPermissionsReportDefaultFieldListError:
        WriteToLog(Err.Number, Err.Description, "frmNewPermissionsReportWizard", "GetPermissionsReportDefaultFieldList", "")
        Resume GetPermissionsReportDefaultFieldListExit
    End Sub
    ''' <summary>
    ''' When DisableAll is True, all four field buttons are turned off. Otherwise Add depends on
    ''' whether any fields are available, and Remove, Up and Down depend only on whether the
    ''' selected list has items, not on whether one is highlighted.
    ''' </summary>
    Private Sub SetButtonsEnabled(Optional ByVal DisableAll As Boolean = False)

        'Purpose : To enable\disable wizard buttons

        If DisableAll = True Then
            ' Disable all buttons
            cmdAddField.Enabled = False
            cmdRemoveField.Enabled = False
            cmdMoveFieldUp.Enabled = False
            cmdMoveFieldDown.Enabled = False
        Else
            ' Conditionally enable buttons (those which should be turned off @ start of wizard)
            cmdAddField.Enabled = CBool(lvwAvailableFields.Items.Count > 0)
            cmdRemoveField.Enabled = CBool(lvwSelectedFields.Items.Count > 0)
            cmdMoveFieldDown.Enabled = CBool(lvwSelectedFields.Items.Count > 0)
            cmdMoveFieldUp.Enabled = CBool(lvwSelectedFields.Items.Count > 0)
        End If

    End Sub
    ''' <summary>
    ''' Searches the array case-insensitively for the first match of Value. It returns True on a
    ''' match and fills the output arguments: Key with the element before it, NewKey with the
    ''' element after it, and RepositionIndex with its position. For {"A","B","C"} and "b", it
    ''' returns Key "A", NewKey "C" and RepositionIndex 1.
    ''' </summary>
    Private Function FindFieldNeighbors(ByRef ArrayList As Object, ByVal Value As String, ByRef Key As String, ByRef NewKey As String, ByRef RepositionIndex As Short) As Boolean

        'Purpose : To retrieve the item before and after the selected item

        Dim FirstOccurance As Boolean
        Dim nSearchIndex As Short
        Dim NextIndex As Short

        On Error GoTo GetRepositionDetailsError

        ' The outputs are reset first, so on a miss, a Nothing array or an empty Value the caller
        ' sees empty keys, -1 and False.
        FirstOccurance = False
        Key = String.Empty
        NewKey = String.Empty
        RepositionIndex = -1

        If Not IsNothing(ArrayList) And Not String.IsNullOrEmpty(Value) Then
            For nSearchIndex = 0 To UBound(ArrayList)
                If Not LCase(ArrayList(nSearchIndex)) = LCase(Value) Then
                    ' Every element before the match differs from Value, so when the loop stops,
                    ' NextIndex holds the index just before the match.
                    NextIndex = nSearchIndex
                Else
                    FirstOccurance = True
                    Exit For
                End If
            Next

            If FirstOccurance Then

                ' A match at index 0 has no predecessor, so Key stays empty.
                If nSearchIndex > 0 Then ' not the first item
                    Key = ArrayList(NextIndex)
                End If
                RepositionIndex = nSearchIndex
                nSearchIndex = nSearchIndex + 1
                ' A match at the last index has no successor, so NewKey stays empty.
                If nSearchIndex <= UBound(ArrayList) Then ' Not the last Item
                    NewKey = ArrayList(nSearchIndex)
                End If
            End If
        Else
            Exit Function
        End If

        FindFieldNeighbors = FirstOccurance
        Exit Function
' On an error the function ends here without setting its result, so it returns False.
GetRepositionDetailsError:
    End Function
    ''' <summary>
    ''' Blocks removal of the two mandatory fields, then puts the selected field back into the
    ''' available list at an index derived from its neighbours. Because of On Error Resume Next, a
    ''' lookup whose key is missing returns Nothing, and the failing .Index read is skipped, so the
    ''' index keeps its previous value.
    ''' </summary>
    Private Sub RemoveSelectedField(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemoveField.Click

        'Purpose : To remove an item from the list view

        On Error Resume Next

        Dim nIndex As Short
        Dim RepositionIndex As Short
        Dim RepositionOldIndex As Short
        Dim nCurrentItemIndex As Short
        Dim nReplaceItemIndex As Short
        Dim Item As Object
        Dim NewKey As String
        Dim OldKey As String

        OldKey = String.Empty
        NewKey = String.Empty

        If Not lvwSelectedFields.Items.Count = 0 And lvwSelectedFields.SelectedItems.Count > 0 Then

            If lvwSelectedFields.SelectedItems(0).Text = _mandatoryFieldName Then
                MsgBox(Quotes(_mandatoryFieldName) & " is a mandatory field and cannot be removed from the report.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "EVRENO")
                Exit Sub
            ElseIf lvwSelectedFields.SelectedItems(0).Text = _mandatoryFieldTwo Then
                MsgBox(Quotes(_mandatoryFieldTwo) & " is a mandatory field and cannot be removed from the report.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "EVRENO")
                Exit Sub
            End If

            If FindFieldNeighbors(_selectedFieldList, lvwSelectedFields.SelectedItems(0).Text, OldKey, NewKey, RepositionIndex) Then
                ' The value 0 also means "not found yet", so a neighbour sitting at index 0 lets
                ' the next fallback run.
                RepositionOldIndex = 0

                Err.Clear()

                If Not String.IsNullOrEmpty(OldKey) Then
                    RepositionOldIndex = lvwAvailableFields.Items.Item(LCase(OldKey)).Index
                End If

                ' Second fallback is the following neighbour's position minus one. For example, if
                ' the next field sits at available index 3, the result is 2.
                If RepositionOldIndex = 0 Then
                    If Not String.IsNullOrEmpty(NewKey) Then
                        RepositionOldIndex = lvwAvailableFields.Items.Item(LCase(NewKey)).Index
                        If RepositionOldIndex > 0 Then
                            RepositionOldIndex = RepositionOldIndex - 1
                        End If
                    End If
                End If

                ' Last fallback walks backwards through _selectedFieldList from the field's own
                ' position. It uses the index of the first earlier field that is present in the
                ' available list.
                If RepositionOldIndex = 0 Then
                    If RepositionIndex > 0 Then
                        For nIndex = RepositionIndex - 1 To 0 Step -1
                            Err.Clear()
                            Item = lvwAvailableFields.Items.Item(LCase(_selectedFieldList(nIndex)))
                            If Not IsNothing(Item) Then
                                RepositionOldIndex = Item.Index()
                                Exit For
                            End If
                        Next
                    End If
                End If


                Me.AddFieldToListView(lvwAvailableFields, lvwSelectedFields.SelectedItems(0).Name, lvwSelectedFields.SelectedItems(0).Text, RepositionOldIndex)

                ' The index is read before RemoveAt so that the choice of the next selection can
                ' be based on it.
                nCurrentItemIndex = lvwSelectedFields.SelectedItems(0).Index
                lvwSelectedFields.Items.RemoveAt(nCurrentItemIndex)

                If lvwSelectedFields.Items.Count = 0 Then ' If There are no more fields available in the selected fields, allow the program to continue
                ElseIf nCurrentItemIndex - 1 > 0 And nCurrentItemIndex - 1 <= lvwSelectedFields.Items.Count Then
                    nReplaceItemIndex = nCurrentItemIndex - 1
                    lvwSelectedFields.Items(nReplaceItemIndex).Selected = True
                    lvwSelectedFields.SelectedItems(0).EnsureVisible()
                Else
                    lvwSelectedFields.Items(Math.Min(nCurrentItemIndex, lvwSelectedFields.Items.Count - 1)).Selected = True
                    lvwSelectedFields.SelectedItems(0).EnsureVisible()
                End If

            End If
        End If

        ' This runs even when no item was selected; only the mandatory-field exits skip the button
        ' refresh and the _fieldsChanged flag.
        SetButtonsEnabled(False)
        UpdateNextButtonState()

        Item = Nothing

        _fieldsChanged = True
    End Sub
    ''' <summary>
    ''' Wraps Value in double quotes and doubles any inner quotes, so that My "A" becomes "My
    ''' ""A""". This is used to build the [Report Name] filters.
    ''' </summary>
    Private Function SqlStringLiteral(ByVal Value As String) As String
        Return Chr(34) & Replace(Value, Chr(34), Chr(34) & Chr(34)) & Chr(34)
    End Function
    ''' <summary>
    ''' Restores a saved report by reading its field names in Sno order. For each name, the code
    ''' selects the matching lowercased key in the available list and calls the AddFieldToReport
    ''' handler. This rebuilds the selected list in the order it was saved.
    ''' </summary>
    Private Sub AddFieldsFromDatabase(ByVal strReportName As String, ByVal strDBPath As String)

        'Purpose : Moves the saved report fields from the "lvwAvailableFields" GUI component to the selected fields

        On Error Resume Next

        Dim DBConnection As Object
        Dim Recordset As Object
        Dim Key As String

        DBConnection = Nothing
        Recordset = Nothing
        If OpenConnection(DBConnection, strDBPath) Then
            If OpenRecordSet(Recordset, "SELECT [Field Name] FROM [tblpermissionRptFieldDetails] WHERE [Report Name] = " & SqlStringLiteral(strReportName) & " ORDER BY [Sno]", DBConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                Do While Not Recordset.EOF

                    Key = LCase(Recordset("Field Name").Value)
                    ' A name with no matching item makes Items(Key) return Nothing, so setting
                    ' .Selected raises an error. Err.Number is then non-zero and that field is
                    ' skipped.
                    Err.Clear()
                    lvwAvailableFields.Items(Key).Selected = True

                    If Err.Number = 0 Then
                        Me.AddFieldToReport(cmdAddField, New System.EventArgs())
                    End If

                    Recordset.MoveNext()
                Loop
            End If
        End If

        ' These calls are also reached when opening failed, and any errors they raise are ignored
        ' by On Error Resume Next.
        CloseRecordset(Recordset, True)
        CloseConnection(DBConnection)
    End Sub
    ''' <summary>
    ''' Rebuilds the array from the selected list's Text values in display order.
    ''' </summary>
    Private Sub GetSelectedFieldList(ByRef SelectedList As Object)

        'Purpose : To retrieve a list of currently selected fields from the "lvwSelectedFields" GUI component

        On Error GoTo GetSelectedFieldListError

        Dim nIndex As Integer

        ' Clearing first means an empty selected list returns Nothing instead of a stale array.
        If Not IsNothing(SelectedList) = True Then SelectedList = Nothing
        If lvwSelectedFields.Items.Count > 0 Then
            ReDim SelectedList(lvwSelectedFields.Items.Count - 1)
            For nIndex = 0 To lvwSelectedFields.Items.Count - 1
                SelectedList(nIndex) = lvwSelectedFields.Items(nIndex).Text
            Next nIndex
        Else
            Exit Sub
        End If
GetSelectedFieldListExit:
        Exit Sub
GetSelectedFieldListError:
        WriteToLog(Err.Number, Err.Description, "frmNewPermissionsReportWizard", "GetSelectedFieldList", "")
        Resume GetSelectedFieldListExit
    End Sub
    ''' <summary>
    ''' Replaces the report's object list: it zaps the existing rows for rptName, then appends one
    ''' row for each checked root node of the tree. It returns True only when the append recordset
    ''' opened. It returns False when the connection fails or any step raises an error.
    ''' </summary>
    Private Function SaveReportObjectList(ByVal rptName As String, ByVal rptFrmt As Short, ByRef lvwGroupsObjectList As System.Windows.Forms.TreeView) As Boolean

        'Purpose : To save the permissions report - member object list

        On Error GoTo SavePermissionsReportObjectListError

        Dim DatabaseConnection As Object
        Dim Recordset As Object
        Dim RecordsetFilenamePath As String
        Dim nIndex As Short
        Dim SecondFilenamePath As String

        DatabaseConnection = Nothing
        Recordset = Nothing

        RecordsetFilenamePath = "EVRENOPermissionsRpt.src"
        If OpenConnection(DatabaseConnection, EVRENOManager60.Support.Common.CurrentPath(RecordsetFilenamePath)) Then
            SecondFilenamePath = "EVRENOPermissionsRpt.src"
            Zap("tblPermissionRptObjectList", EVRENOManager60.Support.Common.CurrentPath(SecondFilenamePath), "[Report Name] = " & SqlStringLiteral(rptName))
            ' WHERE 1=2 matches no rows, which gives an empty updatable recordset with the table's
            ' columns, ready for AddNew.
            If OpenRecordSet(Recordset, "SELECT * FROM [tblPermissionRptObjectList] WHERE 1=2", DatabaseConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) Then
                ' TreeView.Nodes holds only top-level nodes, so checked child nodes are not saved.
                For nIndex = 0 To lvwGroupsObjectList.Nodes.Count - 1
                    If lvwGroupsObjectList.Nodes(nIndex).Checked = True Then
                        Recordset.AddNew()
                        Recordset("Report Name") = rptName
                        Recordset("Report Template ID") = rptFrmt
                        Recordset("Object Name") = lvwGroupsObjectList.Nodes(nIndex).Name
                        Recordset.Update()
                    End If
                Next nIndex
                SaveReportObjectList = True
            End If
        End If
' Both the normal path and the error path reach this label, so the recordset and the connection
' are closed either way.
SavePermissionsReportObjectListExit:
        CloseRecordset(Recordset, True)
        CloseConnection(DatabaseConnection)

        Exit Function
SavePermissionsReportObjectListError:
        WriteToLog(Err.Number, Err.Description, "frmNewPermissionsReportWizard", "SavePermissionsReportObjectList", "")
        SaveReportObjectList = False
        Resume SavePermissionsReportObjectListExit
    End Function
    ''' <summary>
    ''' Replaces the report's saved fields with one row per list item. Sno is the item's position
    ''' (the third item gets 2), and AddFieldsFromDatabase orders by Sno to restore the same
    ''' sequence.
    ''' </summary>
    Private Function SaveReportFieldDetails(ByVal rptName As String, ByVal rptFrmt As Short, ByRef LvwFieldNames As ListView) As Boolean

        'Purpose : Saves the permissions report field details

        On Error GoTo SavePermissionsReportFieldDetailsError

        Dim DatabaseConnection As Object
        Dim Recordset As Object
        Dim RecordsetFilePath As String
        Dim nIndex As Short
        Dim SecondFilePath As String

        DatabaseConnection = Nothing
        Recordset = Nothing

        RecordsetFilePath = "EVRENOPermissionsRpt.src"
        If OpenConnection(DatabaseConnection, EVRENOManager60.Support.Common.CurrentPath(RecordsetFilePath)) Then
            SecondFilePath = "EVRENOPermissionsRpt.src"
            Zap("tblPermissionRptFieldDetails", EVRENOManager60.Support.Common.CurrentPath(SecondFilePath), "[Report Name] =" & SqlStringLiteral(rptName))
            ' An empty list view still zaps the old rows and returns True with no new rows
            ' written.
            If OpenRecordSet(Recordset, "SELECT * FROM [tblPermissionRptFieldDetails] WHERE 1=2", DatabaseConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) Then
                For nIndex = 0 To LvwFieldNames.Items.Count - 1
                    Recordset.AddNew()
                    Recordset("Report Name") = rptName
                    Recordset("Report Template ID") = rptFrmt
                    Recordset("Field Name") = LvwFieldNames.Items(nIndex).Text
                    Recordset("Sno") = nIndex
                    Recordset.Update()
                Next nIndex
                SaveReportFieldDetails = True
            End If
        End If
SavePermissionsReportFileDetailsExit:
        CloseRecordset(Recordset, True)
        CloseConnection(DatabaseConnection)
        Exit Function
SavePermissionsReportFieldDetailsError:
        WriteToLog(Err.Number, Err.Description, "frmNewPermissionsReportWizard", "SavePermissionsReportFieldDetailse", "")
        SaveReportFieldDetails = False
        Resume SavePermissionsReportFileDetailsExit
    End Function
    ''' <summary>
    ''' Replaces the report's single domain scan row with the given host, domain and scan option
    ''' after zapping the old one. It returns True once the row is written.
    ''' </summary>
    Private Function SaveReportDomainScanOption(ByVal rptName As String, ByVal rptFrmt As Short, ByVal myDomain As String, ByVal myMachine As String, ByVal mnCheck As Short) As Boolean

        'Purpose : Save the domain scan option

        On Error GoTo SavePermissionsReportDomainScanOptionErr

        Dim DatabaseConnection As Object
        Dim Recordset As Object
        Dim RecordSetFilePath As String

        DatabaseConnection = Nothing
        Recordset = Nothing

        RecordSetFilePath = "EVRENOPermissionsRpt.src"
        If OpenConnection(DatabaseConnection, EVRENOManager60.Support.Common.CurrentPath(RecordSetFilePath)) Then
            RecordSetFilePath = "EVRENOPermissionsRpt.src"
            ' The same database file is used for the connection and for Zap, so the delete and the
            ' insert affect the same table.
            Zap("tblPermissionRptDomainScanOption", EVRENOManager60.Support.Common.CurrentPath(RecordSetFilePath), "[Report Name] = " & SqlStringLiteral(rptName))
            If OpenRecordSet(Recordset, "SELECT * FROM [tblPermissionRptDomainScanOption] WHERE 1=2", DatabaseConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) Then
                Recordset.AddNew()
                Recordset("Report Name") = rptName
                Recordset("Report Template ID") = rptFrmt
                Recordset("Host Name") = myMachine
                Recordset("Domain Name") = myDomain
                Recordset("Scan Option") = mnCheck
                Recordset.Update()
                SaveReportDomainScanOption = True
            End If
        End If
SavePermissionsReportDomainScanOptionExit:
        CloseRecordset(Recordset, True)
        CloseConnection(DatabaseConnection)
        Exit Function
SavePermissionsReportDomainScanOptionErr:
        ' Errors are logged and the result is set to False before cleanup at the exit label.
        WriteToLog(Err.Number, Err.Description, "frmNewPermissionsReportWizard", "SavePermissionsReportDomainScanOptionError", "")
        SaveReportDomainScanOption = False
        Resume SavePermissionsReportDomainScanOptionExit
    End Function
End Class
End Namespace
