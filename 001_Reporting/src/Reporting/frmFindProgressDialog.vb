Namespace Reporting
Friend Class frmFindProgressDialog
    Inherits System.Windows.Forms.Form
    'frmFindProgressDialog shows the progress of a search in a report grid or of loading a report.
    'When the form is first activated, the call back procedure of the data
    'collector object is called using CallByName function.
    Public gProcessingInfo As ReportProgressController
    'Set by ReportProgressController.ShowDialog before the form is shown.
    Private mAlreadyActivated As Boolean
    Public Delegate Sub CancelClickedHandler()
    Public Event OnCancelClicked As CancelClickedHandler

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        RaiseEvent OnCancelClicked()
    End Sub

    Private Sub frmFindProgressDialog_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Dim objDataCollector As Object

        ' Activated fires whenever the form regains focus; this flag makes the callback run only
        ' once per Load.
        If mAlreadyActivated = True Then
            Exit Sub
        End If
        mAlreadyActivated = True

        cmdCancel.Enabled = gProcessingInfo.CancelButtonEnabled
        cmdCancel.Visible = gProcessingInfo.CancelButtonVisible
        lblCurrentProcessDescription.Visible = gProcessingInfo.CurrentProgressLabelVisible
        ' Paint the dialog and pump messages before the callback blocks the UI thread.
        Refresh()
        Cursor = Cursors.Default
        System.Windows.Forms.Application.DoEvents()

        ' A grid search sets DataCollectorObject, a permissions report load the other one.
        If Not (gProcessingInfo.DataCollectorObject Is Nothing) Then
            objDataCollector = gProcessingInfo.DataCollectorObject
        Else
            objDataCollector = gProcessingInfo.DataCollectorObjectForPermissionReports
        End If
        'Calls back to the CallBackProcedureName procedure of the data collector
        Call CallByName(objDataCollector, gProcessingInfo.CallBackProcedureName, Microsoft.VisualBasic.CallType.Method)
    End Sub

    Private Sub frmFindProgressDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblOverallProcessDescription.Text = String.Empty
        lblCurrentProcessDescription.Text = String.Empty
        mAlreadyActivated = False
    End Sub
End Class
End Namespace
