' Runs a dialog in which the user chooses and orders report columns. On load it fills a checked
' list from ListofColumns and then checks each name that also appears in CurrentColumn. The up and
' down buttons reorder entries, and the select-all and clear-all buttons check or uncheck every
' entry. OK copies the checked names, in their current list order, into SelectedListofColumns and
' closes the form, but it will not close while nothing is checked. Callers set ListofColumns and
' CurrentColumn before the form loads and read SelectedListofColumns after it closes.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports Reporting
Namespace EVRENO
Public Class frmAzureCustomView
    Private _ListofColumns As New List(Of String)
    Private _SelectedListofColumns As New List(Of String)
    ''' <summary>
    ''' Names to pre-check on load; names not present in the list are ignored.
    ''' </summary>
    Private _CurrentColumn As New List(Of String)
    Public Property CurrentColumn() As List(Of String)
        Get
            Return _CurrentColumn
        End Get
        Set(ByVal value As List(Of String))
            _CurrentColumn = value
        End Set
    End Property
    Public Property ListofColumns() As List(Of String)
        Get
            Return _ListofColumns
        End Get
        Set(ByVal value As List(Of String))
            _ListofColumns = value
        End Set
    End Property
    ''' <summary>
    ''' Keeps its earlier contents whenever GetSelectedColumnNames runs with nothing checked,
    ''' because it is cleared only when at least one item is checked.
    ''' </summary>
    Public Property SelectedListofColumns() As List(Of String)
        Get
            Return _SelectedListofColumns
        End Get
        Set(ByVal value As List(Of String))
            _SelectedListofColumns = value
        End Set
    End Property


    Private Sub frmAzureCustomView_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        LstFields.CheckOnClick = True
        ' Clearing first keeps a repeated load from adding every column a second time.
        LstFields.Items.Clear()
        FillColumnNames()
        CheckSelectedFields()
    End Sub
    ''' <summary>
    ''' Matches each name against each entry's ToString text; Exit For stops at the first hit, so
    ''' when the list holds duplicate names only the first copy is checked.
    ''' </summary>
    Public Sub CheckSelectedFields()
        If CurrentColumn.Count > 0 Then
            For Each item As String In CurrentColumn
                For index As Integer = 0 To LstFields.Items.Count - 1
                    If item = LstFields.Items(index).ToString Then
                        LstFields.SetItemChecked(index, True)
                        Exit For
                    End If
                Next
            Next
        End If
    End Sub
    Private Sub CmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOk.Click
        ' With nothing checked the form stays open and a plain tooltip warns the user for 2000
        ' milliseconds.
        If LstFields.CheckedItems.Count > 0 Then
            GetSelectedColumnNames()
            Me.Close()
        Else
            ToolTip1.IsBalloon = False

            ToolTip1.Show("Select atleast one Column Name", LstFields, 2000)
        End If
    End Sub

    Private Sub cmdMoveFieldUp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMoveFieldUp.Click
        'Call the Move Up function, passing in the ListBox.
        If LstFields.Items.Count > 0 Then
            If LstFields.SelectedIndex <> -1 Then
                MoveListItem(LstFields, ReportConstants.FieldMoveDirection.MoveFieldUP, LstFields.SelectedIndex)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Moves by removing the text and reinserting it at the neighbouring index, which loses the
    ''' check state, so the state is read before removal and reapplied afterwards. For example,
    ''' moving index 2 up reinserts the text at 1, selects it there and restores its check mark;
    ''' moving the top item up or the last item down does nothing.
    ''' </summary>
    Private Sub MoveListItem(ByRef ListBox As CheckedListBox, ByVal Direction As ReportConstants.FieldMoveDirection, ByVal SelIndex As Integer)
        If ListBox IsNot Nothing And SelIndex >= 0 Then
            Dim blnSel As Boolean
            Dim intTo As Integer
            Dim str As String
            If Direction = ReportConstants.FieldMoveDirection.MoveFieldUP Then
                'If Up, make sure not at top of list
                If SelIndex <> 0 Then
                    intTo = SelIndex - 1
                    ' Reads SelectedItem rather than the entry at SelIndex, so SelIndex must be
                    ' the selected index, as both button handlers pass.
                    str = ListBox.SelectedItem.ToString
                    blnSel = ListBox.GetItemChecked(SelIndex)
                    ListBox.Items.RemoveAt(SelIndex)
                    ListBox.Items.Insert(intTo, str)
                    'Reselect the newly placed item
                    ListBox.SelectedItem = ListBox.Items(intTo)
                    ListBox.SetItemChecked(intTo, blnSel)
                End If
            ElseIf Direction = ReportConstants.FieldMoveDirection.MoveFieldDown Then
                'if Down, make sure not at end of list
                If SelIndex < ListBox.Items.Count - 1 Then
                    intTo = SelIndex + 1
                    str = ListBox.SelectedItem.ToString
                    blnSel = ListBox.GetItemChecked(SelIndex)
                    ListBox.Items.RemoveAt(SelIndex)
                    ListBox.Items.Insert(intTo, str)
                    'Reselect the newly placed item
                    ListBox.SelectedItem = ListBox.Items(intTo)
                    ListBox.SetItemChecked(intTo, blnSel)
                End If
            End If
        End If

    End Sub

    Private Sub cmdMoveFieldDown_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMoveFieldDown.Click
        If LstFields.Items.Count > 0 Then
            If LstFields.SelectedIndex <> -1 Then
                MoveListItem(LstFields, ReportConstants.FieldMoveDirection.MoveFieldDown, LstFields.SelectedIndex)
            End If
        End If
    End Sub

    Private Sub CmdSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSelectAll.Click
        SetSelected(LstFields, True)
    End Sub
    ''' <summary>
    ''' ListBox is typed as Object, so Items and SetItemChecked are resolved at run time under
    ''' Option Strict Off.
    ''' </summary>
    Public Sub SetSelected(ByRef ListBox As Object, ByRef blnSelect As Boolean)
        'Sub to Select or Deselect All items in list.
        ' ListBox:    List to Alter, must have .SetItemChecked and .Items members
        ' blnSelect:  True to select all, False to select none.
        Cursor.Current = Cursors.WaitCursor
        Dim i As Short
        For i = 0 To ListBox.items.count - 1
            ListBox.SetItemChecked(i, blnSelect)
        Next i
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub CmdClearAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdClearAll.Click
        SetSelected(LstFields, False)
    End Sub
    Private Sub FillColumnNames()

        'FillColumns in ListBox
        If ListofColumns IsNot Nothing Then
            If ListofColumns.Count > 0 Then
                For counter As Integer = 0 To ListofColumns.Count - 1
                    LstFields.Items.Add(ListofColumns(counter))
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' CheckedItems follows list order, so the up and down moves decide the order of the result;
    ''' each item is converted with CStr because it is typed as Object.
    ''' </summary>
    Public Sub GetSelectedColumnNames()
        If LstFields.CheckedItems.Count > 0 Then
            _SelectedListofColumns.Clear()
            For Each item In LstFields.CheckedItems
                Dim stValue As String = CStr(item)
                _SelectedListofColumns.Add(stValue)
            Next
        End If
    End Sub
End Class
End Namespace
