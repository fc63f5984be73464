' Builds the rows of a schedule summary grid from the checked report nodes of a two-level report
' tree. ExportTreeNodes works out the export folder once from _exportSettings and TxtTaskName,
' then appends one grid row per checked leaf: report name, schedule text, format, folder and
' e-mail recipient. The hidden lblCaption label serves as a sizing scratch area, so each row's
' height follows the tallest value shown in its cells. Only root nodes and their direct children
' are examined.
Namespace Reporting
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Appends rows to scheduleGrid and never clears it, so repeated calls add to rows already
    ''' present; scheduleInfo is copied unchanged into column 1 of every new row.
    ''' </summary>
    Private Sub ExportTreeNodes(ByRef scheduleGrid As Object, ByRef scheduleInfo As String, ByRef reportTree As Object, ByRef reportType As EVRENOManager60.Support.Common.ReportTypeEnum)
        Dim childIndex As Short, nodeIndex As Short, rowHeight As Single, exportFolder As String, reportName As String = String.Empty
        ' With the timestamp-folder option, the trimmed task name becomes a subfolder of
        ' ExportPath, adding a backslash only when missing; e.g. "C:\Reports" and " Weekly " give
        ' "C:\Reports\Weekly".
        If _exportSettings.ExportToTimeStampFolder Then
            If Strings.Right(_exportSettings.ExportPath, 1) <> "\" Then
                exportFolder = _exportSettings.ExportPath & "\" & Trim(TxtTaskName.Text)
            Else
                exportFolder = _exportSettings.ExportPath & Trim(TxtTaskName.Text)
            End If
        Else
            exportFolder = _exportSettings.ExportPath
        End If
        ' A checked root leaf yields one row; any other root node goes to the Else branch, where
        ' only its direct children are tested, so an unchecked root leaf adds nothing and deeper
        ' nodes are never reached.
        For nodeIndex = 0 To reportTree.Nodes.Count - 1
            If reportTree.Nodes(nodeIndex).GetNodeCount(False) = 0 And reportTree.Nodes(nodeIndex).Checked = True Then
                ' Membership reports prefix the parent's text with a dash when a parent exists;
                ' for a root node the Parent check normally fails, so its own text is used.
                If reportType = EVRENOManager60.Support.Common.ReportTypeEnum.GroupMembership Or reportType = EVRENOManager60.Support.Common.ReportTypeEnum.UserMembership Then
                    If Not reportTree.Nodes(nodeIndex).Parent Is Nothing Then
                        reportName = Trim(reportTree.Nodes(nodeIndex).Parent.Text) & "-" & Trim(reportTree.Nodes(nodeIndex).Text)
                    Else
                        reportName = Trim(reportTree.Nodes(nodeIndex).Text)
                    End If
                Else
                    reportName = Trim(reportTree.Nodes(nodeIndex).Text)
                End If
                rowHeight = 0
                ' Raising RowCount by one appends a single empty row, which RowCount - 1 then
                ' addresses for every cell write below.
                scheduleGrid.RowCount = scheduleGrid.RowCount + 1
                ' The label's height is reset to 1 before each width and text are assigned, then
                ' read back; rowHeight keeps the largest reading among the name, folder and e-mail
                ' cells.
                Me.lblCaption.Height = 1
                Me.lblCaption.Width = scheduleGrid.columns(0).Width
                Me.lblCaption.Text = reportName
                rowHeight = IIf(rowHeight < Me.lblCaption.Height, Me.lblCaption.Height, rowHeight)
                scheduleGrid.Rows(scheduleGrid.RowCount - 1).Cells(0).Value = reportName
                scheduleGrid.Rows(scheduleGrid.RowCount - 1).Cells(1).Value = scheduleInfo
                ' For root leaves the format is written whatever the export flag, while columns 3
                ' and 4 are filled only when their option is on and otherwise stay empty.
                scheduleGrid.Rows(scheduleGrid.RowCount - 1).Cells(2).Value = _exportSettings.ExportFormat
                If _exportSettings.ExportReport Then
                    Me.lblCaption.Height = 1
                    Me.lblCaption.Width = scheduleGrid.Columns(3).Width
                    Me.lblCaption.Text = exportFolder
                    rowHeight = IIf(rowHeight < Me.lblCaption.Height, Me.lblCaption.Height, rowHeight)
                    scheduleGrid.Rows(scheduleGrid.RowCount - 1).Cells(3).Value = exportFolder
                End If
                If _exportSettings.EmailReport Then
                    Me.lblCaption.Height = 1
                    Me.lblCaption.Width = scheduleGrid.Columns(4).Width
                    Me.lblCaption.Text = _exportSettings.EMailToAddress
                    rowHeight = IIf(rowHeight < Me.lblCaption.Height, Me.lblCaption.Height, rowHeight)
                    scheduleGrid.Rows(scheduleGrid.RowCount - 1).Cells(4).Value = _exportSettings.EMailToAddress
                End If
                ' Root-leaf rows add 17 to the measured height; e.g. a tallest reading of 40 gives
                ' a row 57 high.
                scheduleGrid.Rows(scheduleGrid.RowCount - 1).Height = rowHeight + 4 + 13
            Else
                For childIndex = 0 To reportTree.Nodes(nodeIndex).GetNodeCount(False) - 1
                    If reportTree.Nodes(nodeIndex).Nodes(childIndex).GetNodeCount(False) = 0 And reportTree.Nodes(nodeIndex).Nodes(childIndex).Checked = True Then
                        ' For child nodes, the health-check and domain-trust reports also use the
                        ' "Parent-Child" name, not just the membership reports.
                        If reportType = EVRENOManager60.Support.Common.ReportTypeEnum.GroupMembership OrElse reportType = EVRENOManager60.Support.Common.ReportTypeEnum.UserMembership OrElse reportType = EVRENOManager60.Support.Common.ReportTypeEnum.AppHealthCheck OrElse reportType = EVRENOManager60.Support.Common.ReportTypeEnum.WebAppHealthCheck OrElse reportType = EVRENOManager60.Support.Common.ReportTypeEnum.InfraHealthCheck OrElse reportType = EVRENOManager60.Support.Common.ReportTypeEnum.DomainTrusts Then
                            If Not reportTree.Nodes(nodeIndex).Nodes(childIndex).Parent Is Nothing Then
                                reportName = Trim(reportTree.Nodes(nodeIndex).Nodes(childIndex).Parent.Text) & "-" & Trim(reportTree.Nodes(nodeIndex).Nodes(childIndex).Text)
                            End If
                        Else
                            reportName = Trim(reportTree.Nodes(nodeIndex).Nodes(childIndex).Text)
                        End If
                        rowHeight = 0
                        scheduleGrid.RowCount = scheduleGrid.RowCount + 1
                        Me.lblCaption.Height = 1
                        Me.lblCaption.Width = scheduleGrid.Columns(0).Width
                        Me.lblCaption.Text = reportName
                        rowHeight = IIf(rowHeight < Me.lblCaption.Height, Me.lblCaption.Height, rowHeight)
                        scheduleGrid.Rows(scheduleGrid.RowCount - 1).Cells(0).Value = reportName
                        scheduleGrid.Rows(scheduleGrid.RowCount - 1).Cells(1).Value = scheduleInfo
                        ' Unlike the root-leaf branch, the format column here is filled only when
                        ' exporting is enabled.
                        If _exportSettings.ExportReport Then
                            scheduleGrid.Rows(scheduleGrid.RowCount - 1).Cells(2).Value = _exportSettings.ExportFormat
                            Me.lblCaption.Height = 1
                            Me.lblCaption.Width = scheduleGrid.Columns(3).Width
                            Me.lblCaption.Text = exportFolder
                            rowHeight = IIf(rowHeight < Me.lblCaption.Height, Me.lblCaption.Height, rowHeight)
                            scheduleGrid.Rows(scheduleGrid.RowCount - 1).Cells(3).Value = exportFolder
                        End If
                        If _exportSettings.EmailReport Then
                            Me.lblCaption.Height = 1
                            Me.lblCaption.Width = scheduleGrid.Columns(4).Width
                            Me.lblCaption.Text = _exportSettings.EMailToAddress
                            rowHeight = IIf(rowHeight < Me.lblCaption.Height, Me.lblCaption.Height, rowHeight)
                            scheduleGrid.Rows(scheduleGrid.RowCount - 1).Cells(4).Value = _exportSettings.EMailToAddress
                        End If
                        ' Child rows add 34 rather than 17, so with the same 40 reading a child
                        ' row is 74 high.
                        scheduleGrid.Rows(scheduleGrid.RowCount - 1).Height = rowHeight + 4 + 30
                    End If
                Next
            End If
        Next
        On Error Resume Next
    End Sub

End Class
End Namespace
