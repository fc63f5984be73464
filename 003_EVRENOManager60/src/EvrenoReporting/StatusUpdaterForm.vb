' Shows a status window while a data collector object runs a method named in StatusUpdaterInfo,
' which is called by reflection. On the first Activated event the collector method runs either on
' the UI thread, in synchronous mode, or on a new thread. The collector reports back through
' TotalCallBackFromCollector, UpdateStatus, SetCancelEnabled and CompleteProcess. Each of these
' marshals to the UI thread with Invoke when it is called from another thread. StatusUpdaterInfo
' must be set before the form is shown.
Imports EVRENOManager60
Imports System.Threading

Namespace Global.EvrenoReporting
Friend Class StatusUpdaterForm
    Inherits System.Windows.Forms.Form
    Private ClassName As String = "frmstatusUpdater"
    ''' <summary>
    ''' Set by the caller before showing the form; OnLoad and Activated read it, and Activated
    ''' dereferences it directly.
    ''' </summary>
    Public StatusUpdaterInfo As EVRENOManager60.Support.StatusUpdaterInfo
    ''' <summary>
    ''' Activated fires every time the window regains focus, so this flag makes the collector method
    ''' start only once.
    ''' </summary>
    Private IsCallBackFired As Boolean
    Public Event OnCancelClicked As CancelClickedHandler
    Public Event OnProgressCompleted As ProgressCompletedHandler
    Private Recordcount As Integer = 0

    Public Delegate Sub CancelClickedHandler()
    Public Delegate Sub ProgressCompletedHandler()


#Region "Overloaded methods"

    Public Sub New()
        MyBase.New()
        ' Required for Windows Form Designer support
        InitializeComponent()
    End Sub

#End Region

#Region "Form Time events"

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        ' The layout object configures this form from StatusUpdaterInfo before the base OnLoad
        ' raises Load.
        Dim objstatusUpdater As New StatusDialogs.StatusDialogLayout(Me.StatusUpdaterInfo)
        objstatusUpdater.InitializeStatusUpdater(Me)
        MyBase.OnLoad(e)
    End Sub

    Friend Sub frmstatusUpdater_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If IsCallBackFired Then Return
        IsCallBackFired = True
        ' Paints the window before the work starts, because in synchronous mode the UI thread is
        ' then busy inside the collector call.
        Me.Refresh()
        Me.Cursor = System.Windows.Forms.Cursors.Default
        If Me.StatusUpdaterInfo.ISSynchronousMode Then
            Application.DoEvents()
            CallDataCollectorMethod()
        Else
            ' A foreground thread, so the process stays alive until the collector returns; its
            ' callbacks arrive off the UI thread and take the Invoke paths below.
            Dim requestThread As Thread = New Thread(AddressOf CallDataCollectorMethod)
            requestThread.Start()
        End If

    End Sub

#End Region

#Region "Accept Progress Call Back from Data Collector objects"
    ''' <summary>
    ''' <para>Total count delegate used as call back from data collector
    ''' </para>
    ''' </summary>
    ''' <param name="TotalCount"></param>
    ''' <remarks></remarks>
    Friend Sub TotalCallBackFromCollector(ByVal TotalCount As Integer)
        ' Invoke is synchronous, so the collector thread waits until the UI update has finished.
        If Me.InvokeRequired Then
            Dim objDel As New EVRENOManager60.Support.Common.TotalCount(AddressOf _TotalCallBackFromCollector)
            Me.Invoke(objDel, New Object() {TotalCount})
        Else
            _TotalCallBackFromCollector(TotalCount)
        End If

    End Sub

    Private Sub _TotalCallBackFromCollector(ByVal TotalCount As Integer)

        ' Only the percentage style uses counts; for other updater types the total is ignored.
        If Me.StatusUpdaterInfo.StatusUpdaterType = EVRENOManager60.Support.Common.StatusUpdaterTypeEnum.ShowProgressBarWithPercentage Then
            Me.Recordcount = TotalCount
            InitializeProgressBar(TotalCount)
        End If
    End Sub

    ''' <summary>
    ''' <para>On process status update delegate used as call back from data collector</para>
    ''' </summary>
    ''' <param name="MainMessage"></param>
    ''' <param name="AdditonalMessage"></param>
    ''' <remarks></remarks>
    Friend Sub UpdateStatus(ByVal MainMessage As String, ByVal AdditonalMessage As String, ByVal CurrentCount As Integer)
        If Me.InvokeRequired Then
            Dim objDel As New EVRENOManager60.Support.Common.OnProcessStatusUpdate(AddressOf _OnProcessStatusCallBackFromCollector)
            Me.Invoke(objDel, New Object() {MainMessage, AdditonalMessage, CurrentCount})
        Else
            _OnProcessStatusCallBackFromCollector(MainMessage, AdditonalMessage, CurrentCount)
        End If

    End Sub

    Private Sub _OnProcessStatusCallBackFromCollector(ByVal MainMessage As String, ByVal AdditonalMessage As String, ByVal CurrentCount As Integer)


        Dim strAdditionalMessage As String = String.Empty
        Dim strCurrentConnectedDc As String = String.Empty
        _lblDescription.Text = MainMessage
        _lblCurrentProgress.Text = AdditonalMessage

        If Me.StatusUpdaterInfo.StatusUpdaterType = EVRENOManager60.Support.Common.StatusUpdaterTypeEnum.ShowProgressBarWithPercentage Then
            ' CurrentCount only acts as a flag: each call with a positive count advances the bar
            ' by one Step. For example, with a total of 100, 100 such calls fill it, and the first
            ' one switches the bar from Marquee to Continuous.
            If CurrentCount > 0 Then
                _pgBar.Style = ProgressBarStyle.Continuous
                _pgBar.PerformStep()
            End If
        End If

    End Sub


    ''' <summary>
    ''' <para>On enable cancel button intimates the status udpater form so that it can enable or disable the cancel  button</para>
    ''' </summary>
    ''' <param name="Enable"></param>
    ''' <remarks></remarks>
    Friend Sub SetCancelEnabled(ByVal Enable As Boolean)
        If Me.InvokeRequired Then
            Dim objDel As New EVRENOManager60.Support.Common.OnEnableCancelButton(AddressOf _OnEnableCancelButtonCallBackFromCollector)
            Me.Invoke(objDel, New Object() {Enable})
        Else
            _OnEnableCancelButtonCallBackFromCollector(Enable)
        End If

    End Sub

    Private Sub _OnEnableCancelButtonCallBackFromCollector(ByVal Enable As Boolean)
        ' Only touches the button when it is a direct child of the form.
        If Me.Controls.Contains(cmdCancel) Then
            cmdCancel.Enabled = Enable
        End If

    End Sub

    ''' <summary>
    ''' <para>This method will be invoked once the data collector is completed 
    ''' <para>Close the status updater</para>
    ''' </para>
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub CompleteProcess()
        If Me.InvokeRequired Then
            Dim objCallBackDel As New EVRENOManager60.Support.Common.OnProcessCompleted(AddressOf _ProcessCompletedCallBackFromCollector)
            Me.Invoke(objCallBackDel)
        Else
            _ProcessCompletedCallBackFromCollector()
        End If

    End Sub

    ''' <summary>
    ''' Closing ends the dialog once the collector reports completion; a failure to close is logged
    ''' and not rethrown.
    ''' </summary>
    Private Sub _ProcessCompletedCallBackFromCollector()
        Try
            Me.Close()
        Catch ex As Exception
            Support.Common.WriteToLog("frmstatusUpdater", "ProcessCompleted", ex.Message, Err.Number)
        End Try
    End Sub

#End Region

#Region "Data Collector API call back methods"
    Private Sub CallDataCollectorMethod()
        Dim objType As Type
        Dim objMethodCallBack As System.Reflection.MethodInfo

        'Get the Data collector Callback Procedure 
        objType = Me.StatusUpdaterInfo.DataCollectorObject.GetType()
        Try
            ' GetMethod finds only a public method with this exact name. If none exists, the
            ' Invoke below throws on Nothing, and an overloaded name throws an ambiguity error;
            ' both are caught here.
            objMethodCallBack = objType.GetMethod(StatusUpdaterInfo.CallBackProcedureName)
            objMethodCallBack.Invoke(Me.StatusUpdaterInfo.DataCollectorObject, StatusUpdaterInfo.ArgParams)
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(Err.Number, ex.Message, "frmstatusUpdater", "CallDataCollectorMethod")
            ' Closes the dialog after a failure so it does not stay open, and skips the close when
            ' the form is already disposed.
            If Not Me.IsDisposed Then
                CompleteProcess()
            End If
        End Try

    End Sub
#End Region

#Region "Component events"

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Cancel only raises the event; stopping the collector is left to the event's subscribers.
        RaiseEvent OnCancelClicked()
    End Sub

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Starts as Marquee until the first positive count arrives; Step 1 means each update moves one
    ''' unit toward MaxCount.
    ''' </summary>
    Private Sub InitializeProgressBar(ByVal MaxCount As Integer)
        _pgBar.Maximum = MaxCount
        _pgBar.Step = 1
        _pgBar.Minimum = 0
        _pgBar.Style = ProgressBarStyle.Marquee
    End Sub


    ''' <summary>
    ''' In synchronous mode the UI thread is busy inside the collector, so pumping messages here
    ''' lets label changes repaint and lets a Cancel click be processed.
    ''' </summary>
    Private Sub frmstatusUpdater_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click, cmdCancel.EnabledChanged, _lblCurrentProgress.TextChanged, _lblDescription.TextChanged
        If Not StatusUpdaterInfo Is Nothing Then
            If StatusUpdaterInfo.ISSynchronousMode Then
                Application.DoEvents()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the object has no public method with that name.
    ''' </summary>
    Private Function GetMethodCallback(ByVal collectorObject As Object, ByVal collectorProcName As String) As System.Reflection.MethodInfo
        Dim objType As Type
        Dim objMethod As System.Reflection.MethodInfo
        objType = collectorObject.GetType()
        objMethod = objType.GetMethod(collectorProcName)
        Return objMethod
    End Function

#End Region

End Class
End Namespace
