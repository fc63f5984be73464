' Shows a checkbox grid of mailboxes and returns the mail addresses the user ticks. A caller sets
' UserName, calls DisplayDialog to fill the grid from the mailbox table of AzureReportCollection,
' and then shows the form. The Load handler can only pre-tick rows that already exist, so the grid
' must be filled first. On OK the ticked addresses replace ListofSelectedUser and the form closes,
' while the header checkbox and per-row clicks keep each other in step.
Imports Reporting

Namespace EVRENO
Public Class AzureFilterCriteria
    Public UserName As String = Nothing
    Dim TblMailbox As New DataTable
    Public isEdit As Boolean = False
    Public ListofEditUser As New List(Of String)
    Public ListofSelectedUser As New List(Of String)


    ''' <summary>
    ''' Ticks the row whose MailAddressColumn matches each address in ListofEditUser (edit mode
    ''' only) and then in ListofSelectedUser; addresses with no matching row are ignored, and Exit
    ''' For stops at the first match, so an address that appears in several rows ticks only the
    ''' first of them.
    ''' </summary>
    Private Sub AzureFilterCriteria_Load(sender As Object, e As EventArgs) Handles Me.Load
        If isEdit = True Then
            If GrdUserSelection IsNot Nothing Then
                If GrdUserSelection.Rows.Count > 0 Then
                    If ListofEditUser.Count > 0 Then
                        For Each User As String In ListofEditUser
                            For i As Integer = 0 To GrdUserSelection.Rows.Count - 1
                                If GrdUserSelection.Rows(i).Cells("MailAddressColumn").Value = User Then
                                    GrdUserSelection.Rows(i).Cells(0).Value = True
                                    Exit For
                                End If
                            Next i
                        Next User
                    End If
                End If
            End If
        End If
        ' Runs whatever isEdit is, and without the null and row-count checks used above.
        If ListofSelectedUser.Count > 0 Then
            For Each User As String In ListofSelectedUser
                For i As Integer = 0 To GrdUserSelection.Rows.Count - 1
                    If GrdUserSelection.Rows(i).Cells("MailAddressColumn").Value = User Then
                        GrdUserSelection.Rows(i).Cells(0).Value = True
                        Exit For
                    End If
                Next i
            Next User
        End If
    End Sub

    Public Sub DisplayDialog()
        Dim objAzureReport As New MelteRio.AzureReportCollection
        objAzureReport.UserName = UserName
        Try
            objAzureReport.GetMailbox(TblMailbox)
            If TblMailbox IsNot Nothing Then
                If TblMailbox.Rows.Count > 0 Then
                    ' Rows equal to the discovery mailbox are deleted, and AcceptChanges removes
                    ' them from Rows, so the loop below counts and indexes only the remaining
                    ' mailboxes.
                    Dim arrRowSelector As DataRow() = TblMailbox.Select("User='Discovery Search Mailbox'")
                    If arrRowSelector IsNot Nothing Then
                        For Each SelectedRow As DataRow In arrRowSelector
                            SelectedRow.Delete()
                        Next SelectedRow
                        TblMailbox.AcceptChanges()
                    End If
                    ' Column 0 of the table is taken as the display name and column 1 as the
                    ' address; Rows(i) lines up with the row just added only when the grid started
                    ' empty.
                    For i As Integer = 0 To TblMailbox.Rows.Count - 1
                        GrdUserSelection.Rows.Add()
                        GrdUserSelection.Rows(i).Cells("UserNameColumn").Value = TblMailbox.Rows(i)(0)
                        GrdUserSelection.Rows(i).Cells("MailAddressColumn").Value = TblMailbox.Rows(i)(1)
                    Next i
                End If
            End If
            GrdUserSelection.Columns(GrdUserSelection.ColumnCount - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        Catch ex As Exception
            ' Any failure is logged, and the grid keeps whatever rows were added before it.
            StartupHelpers.WriteToLog(0, ex.Message, "Azure Filter Report", "Displau", "")
        End Try

    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles BtnOk.Click
        Dim Index = 0
        ' Rebuilt from scratch so rows unticked in this session drop out of the result.
        ListofSelectedUser.Clear()
        For Index = 0 To GrdUserSelection.Rows.Count - 1
            If GrdUserSelection.Rows(Index).Cells(0).Value = True Then
                ListofSelectedUser.Add(GrdUserSelection.Rows(Index).Cells("MailAddressColumn").Value)
            End If
        Next Index
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub GrdUserSelection_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles GrdUserSelection.CellContentClick
        Dim count = 0
        ' Only clicks on the checkbox column of a data row count; the header row has index -1.
        If e.ColumnIndex <> 0 OrElse e.RowIndex < 0 Then Exit Sub
        If e.ColumnIndex = 0 Then
            ' The handler flips the cell value itself, then counts ticked rows after the flip.
            If CBool(GrdUserSelection.Rows(e.RowIndex).Cells(0).Value) = True Then
                GrdUserSelection.Rows(e.RowIndex).Cells(0).Value = False
            Else
                GrdUserSelection.Rows(e.RowIndex).Cells(0).Value = True
            End If
            For Index = 0 To GrdUserSelection.Rows.Count - 1
                If GrdUserSelection.Rows(Index).Cells(0).Value = True Then
                    count = count + 1
                End If
            Next Index
        End If
        ' Detached so that setting ChkSelectAll.Checked here does not run
        ' ChkSelectAll_CheckedChanged and overwrite every row. If the header box was ticked, any
        ' toggle clears it; otherwise it is ticked once every row is, e.g. 3 rows with 2 ticked,
        ' clicking the third gives count 3 = 3.
        RemoveHandler ChkSelectAll.CheckedChanged, AddressOf ChkSelectAll_CheckedChanged
        If ChkSelectAll.Checked = True Then
            ChkSelectAll.Checked = False
        ElseIf GrdUserSelection.Rows.Count = count Then
            ChkSelectAll.Checked = True
        End If
        AddHandler ChkSelectAll.CheckedChanged, AddressOf ChkSelectAll_CheckedChanged
    End Sub


    Private Sub BtnFind_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnFind.Click
        GrdUserSelection.Focus()

        Dim ObjRptFooter As ReportSearcher
        Dim GridView As DataGridView = GrdUserSelection
        With GridView
            .DefaultCellStyle.BackColor = ReportConstants.CELL_DEFAULT_BACK_COLOR
            ReportFunctions.ClearGridDefaultBackColor(GridView, ReportConstants.CELL_DEFAULT_BACK_COLOR)
            Dim strValue As String
            ' A blank search returns after the old colours are cleared, so it only removes earlier
            ' highlighting.
            If Len(Trim(TxtSearchValue.Text)) = 0 Then
                Exit Sub
            End If
            If .RowCount >= 1 Then
                strValue = Trim(TxtSearchValue.Text)
                ObjRptFooter = New ReportSearcher
                ObjRptFooter.FindDataInReport(GridView, strValue)
                ObjRptFooter = Nothing
            End If
            ' Resets the checkbox column's background after the search.
            For i = 0 To GrdUserSelection.Rows.Count - 1
                .Rows(i).Cells(0).Style.BackColor = ReportConstants.CELL_DEFAULT_BACK_COLOR
            Next
        End With
    End Sub
    ''' <summary>
    ''' Sets every row to the header box's state; the ElseIf branch covers every other case, acting
    ''' as Else.
    ''' </summary>
    Private Sub ChkSelectAll_CheckedChanged(sender As Object, e As EventArgs) Handles ChkSelectAll.CheckedChanged
        If ChkSelectAll.Checked = True Then
            For Index = 0 To GrdUserSelection.Rows.Count - 1
                GrdUserSelection.Rows(Index).Cells(0).Value = True
            Next Index
        ElseIf Not ChkSelectAll.Checked = True Then
            For Index = 0 To GrdUserSelection.Rows.Count - 1
                GrdUserSelection.Rows(Index).Cells(0).Value = False
            Next Index
        End If
    End Sub

    ''' <summary>
    ''' Leaves ListofSelectedUser unchanged, so the caller still sees the list it held before.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click
        Me.Close()
    End Sub
End Class
End Namespace
