Imports System.Data.OleDb

Namespace Reporting
''' <summary>
''' The Power Export scheduled tasks: lists the tasks of EVRENOSettings.src, opens a task in the
''' Power Export wizard to change it, and deletes a task from the task scheduler and the settings.
''' </summary>
Friend Class frmSchedule

    Private Const mcnsMODULE_NAME As String = "frmSchedule"

    'A copy of the main window's Azure AD action pane tree, set before the dialog is shown.
    Public Azuretreeview As System.Windows.Forms.TreeView

    Private Sub frmSchedule_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lvwTasks.Columns.Clear()
        lvwTasks.Columns.Add("Task Name", 260)
        lvwTasks.Columns.Add("Report Type", 80)
        lvwTasks.Columns.Add("Status", 100)
        Call LoadTasks()
    End Sub

    ''' <summary>
    ''' Fills the list with the rows of tblScheduleMain; the tag of an item is its report type.
    ''' </summary>
    Private Sub LoadTasks()
        Dim oledbConn As OleDbConnection = Nothing
        Dim oledbAdapter As OleDbDataAdapter
        Dim dsResult As DataSet
        Dim objItem As ListViewItem
        Dim strTaskName As String

        lvwTasks.Items.Clear()
        Try
            If ReportFunctions.OpenOLEDBConnection(oledbConn, EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src")) Then
                oledbAdapter = New OleDbDataAdapter("Select * From tblScheduleMain", oledbConn)
                dsResult = New DataSet()
                oledbAdapter.Fill(dsResult, "ResultTable")
                For Each drTask As DataRow In dsResult.Tables("ResultTable").Rows
                    strTaskName = drTask("Task Name").ToString()
                    If Not String.IsNullOrEmpty(strTaskName) Then
                        objItem = lvwTasks.Items.Add(strTaskName, strTaskName, 0)
                        objItem.Tag = CInt(Val(drTask("Report Type").ToString()))
                        objItem.SubItems.Add(objItem.Tag.ToString())
                        If Pelvera.Windows.Application.Schedule.ScheduleTaskSettings.IsTaskRunning(strTaskName) Then
                            objItem.SubItems.Add("Running")
                        Else
                            objItem.SubItems.Add("Ready")
                        End If
                    End If
                Next
                ReportFunctions.CloseOLEDBConnection(oledbConn)
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog(mcnsMODULE_NAME, "LoadTasks", ex.Message, 0, "", "")
        End Try
        Call ToggleButtons()
    End Sub

    Private Sub ToggleButtons()
        cmdEdit.Enabled = lvwTasks.SelectedItems.Count = 1
        cmdDelete.Enabled = lvwTasks.SelectedItems.Count = 1
    End Sub

    Private Sub lvwTasks_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwTasks.SelectedIndexChanged
        Call ToggleButtons()
    End Sub

    Private Sub lvwTasks_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwTasks.DoubleClick
        If cmdEdit.Enabled Then cmdEdit.PerformClick()
    End Sub

    ''' <summary>
    ''' Opens the selected task in the Power Export wizard. Its settings are moved to the temporary
    ''' schedule database first, as for every task the wizard changes.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Dim objTaskSettings As New ReportTaskState
        Dim objItem As ListViewItem = lvwTasks.SelectedItems(0)

        If Pelvera.Windows.Application.Schedule.ScheduleTaskSettings.IsTaskRunning(objItem.Text) Then
            MsgBox("The task " & ReportFunctions.Quotes(objItem.Text) & " is running. Try again when it has finished.", MsgBoxStyle.Exclamation, "EVRENO")
            Exit Sub
        End If
        objTaskSettings.TaskName = objItem.Text
        objTaskSettings.Mode = "Edit"
        objTaskSettings.ReportType = CType(objItem.Tag, EVRENOManager60.Support.Common.ReportTypeEnum)
        objTaskSettings.IsAzureReport = CStr(IsAzureReportType(CInt(objItem.Tag)))
        ReportFunctions.MoveDataForTask(ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase, objTaskSettings)
        MainForm.SetPowerExportSelection()
        My.Forms.PowerExportForm.gTaskSettings = objTaskSettings
        My.Forms.PowerExportForm.ShowDialog()
        My.Forms.PowerExportForm = Nothing
        Call LoadTasks()
    End Sub

    ' The Azure AD report types follow all the others in ReportTypeEnum.
    Private Function IsAzureReportType(ByVal intReportType As Integer) As Boolean
        Return intReportType >= EVRENOManager60.Support.Common.ReportTypeEnum.AzureUserReport
    End Function

    ''' <summary>
    ''' Deletes the selected task from the task scheduler and then its rows from the settings.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim objScheduler As Object
        Dim strTaskName As String = lvwTasks.SelectedItems(0).Text

        If MsgBox("Do you want to delete the task " & ReportFunctions.Quotes(strTaskName) & "?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "EVRENO") <> MsgBoxResult.Yes Then
            Exit Sub
        End If
        Try
            If Pelvera.Windows.Application.Schedule.ScheduleTaskSettings.IsTaskRunning(strTaskName) Then
                MsgBox("The task " & ReportFunctions.Quotes(strTaskName) & " is running. Try again when it has finished.", MsgBoxStyle.Exclamation, "EVRENO")
                Exit Sub
            End If
            If Pelvera.Windows.Application.Schedule.ScheduleTaskSettings.IsTaskExists(strTaskName, False) Then
                objScheduler = CreateObject("ARKADSCHEDULEMGR.JobScheduler")
                objScheduler.ScheduleHandle = "EVRENOScheduleMgrLIB_1286"
                objScheduler.DeleteTask(strTaskName)
                objScheduler = Nothing
            End If
            MainForm.DeleteTaskFromDB(strTaskName)
        Catch ex As Exception
            StartupHelpers.WriteToLog(mcnsMODULE_NAME, "cmdDelete_Click", ex.Message, 0, "", "")
        End Try
        Call LoadTasks()
    End Sub

    Private Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        Call LoadTasks()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
End Namespace
