Namespace Reporting
''' <summary>
''' The advanced schedule options of a Power Export task: an end date and the repetition of the task
''' (every N minutes or hours, for a duration). The choice is written into gAdvTaskInfo on OK; both
''' repetition values are kept in minutes, as the task summary reads them.
''' </summary>
Friend Class frmAdvanced

    Private Const mcnsMODULE_NAME As String = "frmAdvanced"
    Private Const UNIT_MINUTES As String = "minute(s)"
    Private Const UNIT_HOURS As String = "hour(s)"

    'Set by the Power Export wizard before the dialog is shown.
    Public gAdvTaskInfo As TaskSchedule

    Private Sub frmAdvanced_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cboEveryUnit.Items.Clear()
        cboEveryUnit.Items.AddRange(New Object() {UNIT_MINUTES, UNIT_HOURS})
        cboForUnit.Items.Clear()
        cboForUnit.Items.AddRange(New Object() {UNIT_MINUTES, UNIT_HOURS})

        With gAdvTaskInfo
            chkEndDate.Checked = .EndDateSelected
            If .EndDateSelected AndAlso IsDate(.EndDate) Then
                dtpEndDate.Value = CDate(.EndDate)
            End If
            chkRepeat.Checked = .RepeatTask
            Call ShowMinutes(CInt(Val(CStr(.RepeatCount))), udRepeatEvery, cboEveryUnit)
            Call ShowMinutes(CInt(Val(CStr(.RepeatDuration))), udRepeatFor, cboForUnit)
        End With
        Call EnableControls()
    End Sub

    ' Whole hours are shown in hours, anything else in minutes.
    Private Sub ShowMinutes(ByVal intMinutes As Integer, ByRef udValue As NumericUpDown, ByRef cboUnit As ComboBox)
        If intMinutes > 0 AndAlso intMinutes Mod 60 = 0 Then
            udValue.Value = intMinutes \ 60
            cboUnit.SelectedItem = UNIT_HOURS
        Else
            udValue.Value = Math.Max(intMinutes, CInt(udValue.Minimum))
            cboUnit.SelectedItem = UNIT_MINUTES
        End If
    End Sub

    Private Function GetMinutes(ByVal udValue As NumericUpDown, ByVal cboUnit As ComboBox) As Integer
        If CStr(cboUnit.SelectedItem) = UNIT_HOURS Then
            Return CInt(udValue.Value) * 60
        End If
        Return CInt(udValue.Value)
    End Function

    Private Sub EnableControls()
        dtpEndDate.Enabled = chkEndDate.Checked
        udRepeatEvery.Enabled = chkRepeat.Checked
        cboEveryUnit.Enabled = chkRepeat.Checked
        udRepeatFor.Enabled = chkRepeat.Checked
        cboForUnit.Enabled = chkRepeat.Checked
    End Sub

    Private Sub chkEndDate_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEndDate.CheckedChanged, chkRepeat.CheckedChanged
        Call EnableControls()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim intEvery As Integer = GetMinutes(udRepeatEvery, cboEveryUnit)
        Dim intFor As Integer = GetMinutes(udRepeatFor, cboForUnit)

        With gAdvTaskInfo
            .EndDateSelected = chkEndDate.Checked
            If chkEndDate.Checked Then
                .EndDate = VB6.Format(dtpEndDate.Value, "MM/dd/yyyy")
            Else
                .EndDate = String.Empty
            End If
            .RepeatTask = chkRepeat.Checked
            If chkRepeat.Checked Then
                .RepeatCount = intEvery
                .RepeatDuration = intFor
            Else
                .RepeatCount = 0
                .RepeatDuration = 0
            End If
            .RepeatFlag = 0
        End With
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
End Class
End Namespace
