' Grid styling, report-object creation, list-view field ordering and saved report parameters for
' the reporting screens. StyleLastRowCells formats the last row of a grid, and the color-reset
' routines walk every cell of a grid to reset colors. CreateAppropriteClassObject turns a trimmed
' class name into a new report object. MoveField shifts a field up or down by removing it and
' reinserting it through AddFieldToListView. StoreBRItemParamValueInDB writes one parameter row to
' the report-settings database through the shared connection and recordset helpers.
Imports EVRENOManager60.Support.Common
Imports EVRENOManager60.EvrenoSecurity
Imports System.Text.RegularExpressions
Imports EVRENOManager60

Namespace Reporting
Partial Module ReportFunctions

    ''' <summary>
    ''' Styles the first three columns of the last row, so the grid needs at least three columns and
    ''' one row. Each cell is reached by setting CurrentCell, so the selection is left on column 2
    ''' of the last row. Column 0 is always left-aligned in the window text color. Columns 1 and 2
    ''' are blue and take the given alignment. Column 2 is always underlined, while column 1 is
    ''' underlined only when isUnderline is set. The row height changes only when rowHeight is above
    ''' zero.
    ''' </summary>
    Private Sub StyleLastRowCells(ByRef grid As DataGridView, ByRef alignment As DataGridViewContentAlignment, ByRef isBold As Boolean, ByRef cellBackColor As Color, ByRef rowHeight As Short, Optional ByRef isUnderline As Boolean = False)

        If Not grid Is Nothing Then


            grid.CurrentCell = grid.Item(0, grid.RowCount - 1)
            grid.CurrentCell.Style.ForeColor = SystemColors.WindowText
            grid.CurrentCell.Style.Font = New Font(Control.DefaultFont, IIf(isBold, FontStyle.Bold, FontStyle.Regular))
            grid.CurrentCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

            grid.CurrentCell = grid.Item(1, grid.RowCount - 1)
            grid.CurrentCell.Style.Font = New Font(Control.DefaultFont, IIf(isBold, FontStyle.Bold, FontStyle.Regular))
            grid.CurrentCell.Style.Font = New Font(Control.DefaultFont, If(isBold, FontStyle.Bold, FontStyle.Regular) Or If(isUnderline, FontStyle.Underline, FontStyle.Regular))
            grid.CurrentCell.Style.ForeColor = Color.Blue
            grid.CurrentCell.Style.Alignment = alignment

            grid.CurrentCell = grid.Item(2, grid.RowCount - 1)
            grid.CurrentCell.Style.Font = New Font(Control.DefaultFont, IIf(isBold, FontStyle.Bold, FontStyle.Regular))
            grid.CurrentCell.Style.Font = New Font(Control.DefaultFont, If(isBold, FontStyle.Bold, FontStyle.Regular) Or FontStyle.Underline)
            grid.CurrentCell.Style.ForeColor = Color.Blue
            grid.CurrentCell.Style.Alignment = alignment


            If rowHeight > 0 Then
                grid.Rows(grid.RowCount - 1).Height = CInt(rowHeight)


            End If

        End If
    End Sub

    Public Function CreateAppropriteClassObject(ByRef strReportIDClassName As String) As Object


        ' Surrounding spaces are trimmed first, so "  User " still builds a User. A name of only
        ' spaces trims to an empty string and falls into the QuickReports branch.
        Dim strTemp As String = Trim(strReportIDClassName)

        If strTemp = "OrganizationalUnit" Then
            Return New EVRENOManager60.OrganizationalUnit

        ElseIf strTemp = "ComputerAccount" Then
            Return New EVRENOManager60.ComputerAccount

        ElseIf strTemp = "Domain" Then
            Return New EVRENOManager60.Domain

        ElseIf strTemp = "Site" Then
            Return New EVRENOManager60.Site

        ElseIf strTemp = "User" Then
            Return New EVRENOManager60.User

        ElseIf strTemp = "Security" Then
            ' "Security" and "Group" build the same class and differ only in the Boolean passed to
            ' its constructor.
            Return New EVRENOManager60.Group(True)

        ElseIf strTemp = "Group" Then
            Return New EVRENOManager60.Group(False)

        ElseIf strTemp = "Contact" Then
            Return New EVRENOManager60.Contact


        ElseIf strTemp = "RSoPReport" Then
            Return New EVRENOManager60.RSoPReport


        ElseIf strTemp = "GroupPolicyObject" Then
            Return New EVRENOManager60.GroupPolicyObject

        ElseIf strTemp = "WMIFilter" Then
            Return New EVRENOManager60.WMIFilter

        ElseIf strTemp = "PasswordSettingsObject" Then
            Return New EVRENOManager60.PasswordSettingsObject


        ElseIf strTemp = "StarterGPO" Then
            Return New EVRENOManager60.StarterGPO

        ElseIf strTemp = "ForeignSecurityPrincipal" Then
            Return New EVRENOManager60.ForeignSecurityPrincipal


        ElseIf strTemp = "Server" Then
            Return New EVRENOManager60.Server

        ElseIf strTemp = "NTDSSite" Then
            Return New EVRENOManager60.NTDSSite
        ElseIf strTemp = "NTDSServer" Then
            Return New EVRENOManager60.NTDSServer

        ElseIf strTemp = "LicensingSite" Then
            Return New EVRENOManager60.LicensingSite

        ElseIf strTemp = "SiteLink" Then
            Return New EVRENOManager60.SiteLink
        ElseIf strTemp = "SiteLinkBridge" Then
            Return New EVRENOManager60.SiteLinkBridge
        ElseIf strTemp = "Connection" Then
            Return New EVRENOManager60.Connection
        ElseIf strTemp = "IntersiteTransport" Then
            Return New EVRENOManager60.IntersiteTransport

        ElseIf strTemp = "" Then
            Return New EVRENOManager60.QuickReports
        Else
            Return Nothing
        End If


    End Function

    ''' <summary>
    ''' DefaultColor is typed Object and is converted when it is assigned to the Color-typed
    ''' BackColor. Every cell of every row gets its own style value, overriding any row or column
    ''' default back color.
    ''' </summary>
    Public Sub ClearGridDefaultBackColor(ByRef SourceGrid As DataGridView, ByVal DefaultColor As Object)

        Dim iRow, iCol As Integer

        For iRow = 0 To SourceGrid.RowCount - 1

            For iCol = 0 To SourceGrid.ColumnCount - 1

                SourceGrid.Rows(iRow).Cells(iCol).Style.BackColor = DefaultColor

            Next

        Next

    End Sub

    ''' <summary>
    ''' Same walk as ClearGridDefaultBackColor, but it sets the fore color of every cell.
    ''' </summary>
    Public Sub ClearGridDefaultForeColor(ByRef SourceGrid As DataGridView, ByVal DefaultColor As Object)

        Dim iRow, iCol As Integer

        For iRow = 0 To SourceGrid.RowCount - 1

            For iCol = 0 To SourceGrid.ColumnCount - 1

                SourceGrid.Rows(iRow).Cells(iCol).Style.ForeColor = DefaultColor

            Next

        Next

    End Sub

    ''' <summary>
    ''' Does nothing unless IsCompareReport is True. Only cells whose back color is named Yellow are
    ''' touched, and the row's status text in column 0 decides what they become.
    ''' </summary>
    Public Sub ClearGridDefaultBackColor(ByRef SourceGrid As DataGridView, ByVal DefaultColor As Object, ByVal IsCompareReport As Boolean)

        Dim iRow, iCol As Integer
        Dim ModifiedProperty As String = ""
        Dim ReportType As String = ""

        For iRow = 0 To SourceGrid.RowCount - 1

            For iCol = 0 To SourceGrid.ColumnCount - 1
                If IsCompareReport Then

                    ' Color.Name returns "Yellow" only for the named color. A color built from the
                    ' same ARGB values reports a hex name instead and is skipped.
                    If SourceGrid.Rows(iRow).Cells(iCol).Style.BackColor.Name = "Yellow" Then
                        ' "Added" and "Deleted" rows fall back to the row's own default back color
                        ' rather than to DefaultColor.
                        If SourceGrid.Rows(iRow).Cells(0).Value.ToString = "Added" Then

                            SourceGrid.Rows(iRow).Cells(iCol).Style.BackColor = SourceGrid.Rows(iRow).DefaultCellStyle.BackColor

                        ElseIf SourceGrid.Rows(iRow).Cells(0).Value.ToString = "Deleted" Then

                            SourceGrid.Rows(iRow).Cells(iCol).Style.BackColor = SourceGrid.Rows(iRow).DefaultCellStyle.BackColor

                        ElseIf SourceGrid.Rows(iRow).Cells(0).Value.ToString Like "Modified*" Then

                            SourceGrid.Rows(iRow).Cells(iCol).Style.BackColor = DefaultColor

                        End If

                    End If

                End If
            Next

        Next

    End Sub


    ''' <summary>
    ''' Moves one item a single step by removing it and reinserting it. Only the item's Name, its
    ''' Text and, when IsTagRestore is True, its Tag survive the move. iCurrentFieldIndex is not
    ''' updated, so the caller must track the new position itself. Moving up at index 0 or down at
    ''' the last index does nothing.
    ''' </summary>
    Public Sub MoveField(ByRef objFieldsListView As ListView, ByRef MoveOperation As ReportConstants.FieldMoveDirection, ByRef iCurrentFieldIndex As Short, Optional ByVal IsTagRestore As Boolean = False)

        Dim iNewFieldIndex As Short
        Dim FieldName As String
        Dim FieldText As String
        Dim objPreviousTAg As Object = Nothing

        If (Not objFieldsListView Is Nothing) And (iCurrentFieldIndex >= 0) Then

            If MoveOperation = ReportConstants.FieldMoveDirection.MoveFieldUP Then

                If Not (iCurrentFieldIndex = 0) Then

                    ' Moving up from index 3 removes the item, which shifts the items after it
                    ' down, and then reinserts at index 2, ahead of the old neighbour.
                    iNewFieldIndex = iCurrentFieldIndex - 1

                    FieldText = objFieldsListView.Items(iCurrentFieldIndex).Text
                    FieldName = objFieldsListView.Items(iCurrentFieldIndex).Name

                    If IsTagRestore = True Then

                        ' The Tag is read before RemoveAt, because the reinserted item is a new
                        ' ListViewItem.
                        objPreviousTAg = objFieldsListView.Items(iCurrentFieldIndex).Tag

                    End If

                    'Add new Field to the proper index
                    objFieldsListView.Items.RemoveAt(iCurrentFieldIndex)
                    AddFieldToListView(objFieldsListView, FieldName, FieldText, iNewFieldIndex)

                    If IsTagRestore = True Then

                        objFieldsListView.Items(iNewFieldIndex).Tag = objPreviousTAg

                    End If


                    ' AddFieldToListView has already selected the new item. Here the first
                    ' selected item is also scrolled into view.
                    objFieldsListView.Items(iNewFieldIndex).Selected = True
                    objFieldsListView.SelectedItems(0).EnsureVisible()

                End If

            ElseIf MoveOperation = ReportConstants.FieldMoveDirection.MoveFieldDown Then


                ' The bound uses the count before removal, so the last item cannot move further
                ' down.
                If iCurrentFieldIndex < objFieldsListView.Items.Count - 1 Then

                    ' Moving down from index 3 removes the item, so the old index-4 item slides to
                    ' 3. Inserting at 4 then places the moved item just after it.
                    iNewFieldIndex = iCurrentFieldIndex + 1

                    FieldText = objFieldsListView.Items(iCurrentFieldIndex).Text
                    FieldName = objFieldsListView.Items(iCurrentFieldIndex).Name

                    If IsTagRestore = True Then

                        objPreviousTAg = objFieldsListView.Items(iCurrentFieldIndex).Tag

                    End If

                    'Add new Field to the proper index
                    objFieldsListView.Items.RemoveAt(iCurrentFieldIndex)
                    AddFieldToListView(objFieldsListView, FieldName, FieldText, iNewFieldIndex)

                    If IsTagRestore = True Then

                        objFieldsListView.Items(iNewFieldIndex).Tag = objPreviousTAg

                    End If

                    objFieldsListView.Items(iNewFieldIndex).Selected = True
                    objFieldsListView.SelectedItems(0).EnsureVisible()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Inserts an item with the given key and text and an empty image key at iFieldIndex, then
    ''' selects it. strTagPropertyValue becomes the Tag only when it is non-empty. Any error, such
    ''' as an out-of-range index, is logged under "mfunctions" and the item is not added.
    ''' </summary>
    Public Sub AddFieldToListView(ByRef objTreeView As ListView, ByVal strListItemKey As String, ByVal strListItemText As String, ByVal iFieldIndex As Short, Optional ByVal strTabName As String = "", Optional ByVal strTagPropertyValue As String = "")
        On Error GoTo ErrorHandler

        Dim objNode As ListViewItem
        objNode = objTreeView.Items.Insert(iFieldIndex, strListItemKey, strListItemText, "")

        If String.IsNullOrEmpty(strTagPropertyValue) = False Then

            objNode.Tag = strTagPropertyValue

        End If

        objNode.Selected = True

        Exit Sub
ErrorHandler:
        Call WriteToLog(Err.Number, Err.Description, "mfunctions", "AddFieldToListView", "")


    End Sub

    Public Sub StoreBRItemParamValueInDB(ByVal strDatabaseName As String, ByVal strBRReportItemID As String, ByVal strObjectClassName As String, ByRef strParameterName As Object, ByRef iParameterType As Object, ByRef varParameterValue As Object)

        Dim oConn As Object = Nothing, oRs As Object = Nothing

        Try


            ' The delete and the insert below both key on the same report ID and parameter name,
            ' so each pair ends with a single stored row.
            ' If the connection cannot be opened, nothing is written and nothing is logged.
            If OpenConnection(oConn, CurrentPath("ARKADBRRpt.ark")) Then

                ' The WHERE 1=2 filter returns no rows, so the recordset supplies only the table's
                ' columns for AddNew.
                If OpenRecordSet(oRs, "SELECT * FROM [tblBuiltinReportSettings] WHERE 1=2", oConn, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) Then

                    ' Zap runs while the empty recordset is already open, and before the new row
                    ' is added.
                    Call Zap("tblBuiltinReportSettings", CurrentPath("ARKADBRRpt.ark"), "[Report ID] = " & Quotes(strBRReportItemID) & " AND [Parameter Name] = " & Quotes(strParameterName))

                    oRs.AddNew()

                    oRs("Object Name") = strObjectClassName
                    oRs("Report ID") = strBRReportItemID
                    oRs("Parameter Name") = strParameterName
                    ' The type and value are stored exactly as passed in, with no conversion here.
                    oRs("Parameter Type") = iParameterType
                    oRs("Parameter Value") = varParameterValue


                    oRs.Update()

                    ' The recordset is closed before the connection it was opened on.
                    CloseRecordset(oRs, True)

                End If

                CloseConnection(oConn)

            End If

        Catch ex As Exception

            ' Exceptions are logged with error number 0, and the method returns normally to the
            ' caller.
            WriteToLog(0, ex.Message, "mFunctions", "StoreBRItemParamValueInDB", "")

        Finally

            ' Both references are dropped in every case, whether the write succeeded, was skipped
            ' or failed.
            oRs = Nothing
            oConn = Nothing

        End Try

    End Sub



End Module
End Namespace
