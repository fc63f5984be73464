' A form that runs a caller-supplied collection routine on a BackgroundWorker and shows its
' progress. On first activation it starts the worker. DoWork uses reflection to call the method
' named by gProcessingInfo.CallBackProcedureName on gProcessingInfo.DataCollectorObject, passing
' the worker so the routine can report progress and check for cancellation. ProgressChanged reads
' members of each reported UserState to update the labels, the Cancel button and the progress bar.
' Completion or an error closes the form, and Cancel raises OnCancelClicked, requests cancellation
' and closes.
Namespace ActiveDirectory
    Friend Class ProgressDialog2
        Inherits System.Windows.Forms.Form
#Region "Members"
        ''' <summary>
        ''' Passed to WriteToLog so log entries name their source.
        ''' </summary>
        Private strModuleName As String = "frmprogressDialog1"
        Private blnLoaded As Boolean
        Private blnRunning As Boolean
        Private blnCancelled As Boolean
        Private blnIncludeProgressBar As Boolean
        Private gPercentInfo As String
        ''' <summary>
        ''' Read on the worker thread, so it has to be assigned before the form is activated.
        ''' </summary>
        Public gProcessingInfo As SimpleReportProgressController
#End Region
#Region "Delegates"
        'Define the Events for callback communication       
        Public Delegate Sub CancelClickedHandler()
        ''' <summary>
        ''' Raised by the Cancel click before the worker is asked to stop.
        ''' </summary>
        Public Event OnCancelClicked As CancelClickedHandler
#End Region

#Region "Methods"
        Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub
        Private Sub ProgressDialog2_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
            ' Activated fires each time the form regains focus, so this guard starts the worker
            ' only once per Load.
            If blnLoaded Then Exit Sub
            blnLoaded = True
            ' Refresh and DoEvents paint the form before the background work begins.
            Me.Refresh()
            Me.Cursor = Windows.Forms.Cursors.Default
            System.Windows.Forms.Application.DoEvents()
            ' Cancel stays disabled until a progress report's UserState sets
            ' IsCancelButtonEnabled.
            cmdCancel.Enabled = False
            ' RunWorkerAsync throws InvalidOperationException if the worker is already busy.
            If Me.BackgroundWorker1.IsBusy <> True Then
                ' Start the asynchronous operation.
                BackgroundWorker1.RunWorkerAsync()
                blnRunning = True
            End If
        End Sub
        Private Sub ProgressDialog2_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
            blnLoaded = False
        End Sub
        Public Property IncludeProgressBar() As Boolean
            Get
                Return blnIncludeProgressBar
            End Get
            Set(ByVal value As Boolean)
                ' True shows the bar, while False only clears the flag and leaves visibility
                ' unchanged.
                If value Then
                    Me.ProgressBarControl.Visible = value
                End If

                blnIncludeProgressBar = value
            End Set
        End Property
        ''' <summary>
        ''' CInt throws OverflowException above Int32.MaxValue. With Step 1, each PerformStep adds
        ''' one unit, so an OverAllCount of 40 fills the bar after 40 reports.
        ''' </summary>
        Public Sub InitializeProgressBar(ByVal maxCount As Long)
            ProgressBarControl.Style = ProgressBarStyle.Continuous
            ProgressBarControl.Maximum = CInt(maxCount)
            ProgressBarControl.Step = 1
        End Sub
#End Region

#Region "backgroud worker"

        Private Sub BackgroundWorker1_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackgroundWorker1.Disposed
            Me.Close()
        End Sub

        Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
            Try
                ' Do some time-consuming work on this thread.
                Dim worker As System.ComponentModel.BackgroundWorker
                worker = CType(sender, System.ComponentModel.BackgroundWorker)

                ' ReportProgress would throw InvalidOperationException without
                ' WorkerReportsProgress.
                worker.WorkerSupportsCancellation = True
                worker.WorkerReportsProgress = True

                Dim strMethodName As String = gProcessingInfo.CallBackProcedureName
                Dim objType As System.Type = gProcessingInfo.DataCollectorObject.GetType()
                ' GetMethod finds a public method by name. If there is none, Invoke fails and the
                ' exception is logged and rethrown.
                Dim Method As System.Reflection.MethodInfo = objType.GetMethod(gProcessingInfo.CallBackProcedureName)
                Dim args(0) As Object
                ' The callback receives the worker as its single argument.
                args(0) = worker
                Method.Invoke(gProcessingInfo.DataCollectorObject, args)

                ' Setting e.Cancel makes RunWorkerCompleted see Cancelled.
                If worker.CancellationPending Then
                    e.Cancel = True
                End If
            Catch ex As Exception
                ' Every exception is logged here and passed on, so RunWorkerCompleted receives it
                ' in e.Error.
                DirectoryUtilities.WriteToLog(0, ex.Message, strModuleName, " backgroundWorker1_DoWork")
                Throw
            End Try

        End Sub

        Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
            Try

                'write and check the user state.

                If e.UserState.IsCancelButtonEnabled Then
                    Me.cmdCancel.Enabled = True
                End If
                ' For example, 25 gives "(25% Completed)".
                gPercentInfo = "(" & e.ProgressPercentage & "% Completed)"
                OverAllProcessDescription.Text = e.UserState.OverAllProcessInfo & " " & gPercentInfo
                lblCurrentProcessDescription.Text = e.UserState.CurrentProcessInfo
                If e.UserState.OverAllCount > 0 And IncludeProgressBar Then
                    ' The range is set only while Maximum is 0, so later changes to OverAllCount
                    ' are ignored.
                    If ProgressBarControl.Maximum = 0 Then
                        'intialize progrss bar
                        InitializeProgressBar(e.UserState.OverAllCount)
                    End If
                    ' Each report advances one step, whatever its ProgressPercentage.
                    ProgressBarControl.PerformStep()
                End If

            Catch ex As Exception
                DirectoryUtilities.WriteToLog(Err.Number, ex.Message, strModuleName, "BackgroundWorker1_ProgressChanged")
            End Try

        End Sub

        Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
            ' No action is needed, because the Cancel click has already closed the form.
            If (e.Cancelled = True) Then
            ElseIf (e.Error IsNot Nothing) Then
                ' e.Error holds the exception rethrown from DoWork.
                Dim msg As String = String.Format("An error occurred: {0}", e.Error.Message)
                MessageBox.Show(msg)

                Me.Close()
            Else
                ' Finally, handle the case where the operation succeeded.
                Me.Close()
            End If
        End Sub

#End Region

        Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
            RaiseEvent OnCancelClicked()
            ' CancelAsync only sets CancellationPending, and the callback has to poll it. Closing
            ' the form does not stop the worker.
            BackgroundWorker1.CancelAsync()

            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Sub

        ''' <summary>
        ''' Touches a control, so it must be called on the UI thread.
        ''' </summary>
        Public Function CancelButtonEnabled(ByVal blnCancelEnabled As Boolean) As Object
            If blnCancelEnabled Then
                cmdCancel.Enabled = True
            Else
                cmdCancel.Enabled = False
            End If

        End Function

    End Class
End Namespace
