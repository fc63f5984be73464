' Shows the report grid's context menu when the user right-clicks the grid or releases the
' Applications key, routing both through one dispatcher that acts by source control. Mouse clicks
' pass the click point, while the key path passes none, so that menu opens at the grid's top-left
' corner (0, 0).
Imports System.Windows.Forms
Imports EVRENOManager60.Support.Common

Imports vb = Microsoft.VisualBasic

Namespace EVRENO
Partial Class frmQuickReports
    Inherits System.Windows.Forms.Form

    '==================================================
    'Display the context sensitive menu
    '==================================================
    Private Sub ShowContextMenu(ByRef eSourceControl As enumSourceControl, Optional ByRef oTreeNode As TreeNode = Nothing, Optional ByRef iX As Single = 0, Optional ByRef iY As Single = 0)
        ' Tree view requests return here without showing any menu.
        Select Case eSourceControl
            Case enumSourceControl.SourceControlTreeView
                    Exit Sub
            Case enumSourceControl.SourceControlGrid
                    grdReportData.Focus()
                    ' The point is relative to the grid, and CInt rounds each Single to even, so
                    ' 12.5 becomes 12. The grid must already have a ContextMenuStrip assigned.
                    grdReportData.ContextMenuStrip.Show(grdReportData, New System.Drawing.Point(CInt(iX), CInt(iY)))

        End Select
    End Sub

    '==================================================
    'Get mouse right click or 'Application Key' or keystrokes
    'to display context sensitive menu
    '==================================================
    Private Sub HandleContextKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdReportData.KeyUp
        ' This is wired to KeyUp, so the menu opens when the key is released.
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Apps
                ShowContextMenu(enumSourceControl.SourceControlGrid)
        End Select
    End Sub

    Private Sub HandleContextMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grdReportData.MouseDown
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            ' e.X and e.Y are already in the grid's client coordinates, which is what the Show
            ' call expects.
            ShowContextMenu(enumSourceControl.SourceControlGrid, iX:=e.X, iY:=e.Y)
        End If
    End Sub


End Class
End Namespace
