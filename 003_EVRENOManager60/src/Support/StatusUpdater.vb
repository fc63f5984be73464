Imports EVRENOManager60.Support
Imports System.Windows.Forms
Imports EvrenoReporting
Namespace Support
Public Class StatusUpdater
    Private _StatusUpdaterInfo As StatusUpdaterInfo

    Private WithEvents objfrmStatusUpdater As New StatusUpdaterForm

    Public Property StatusUpdaterInfo() As StatusUpdaterInfo
        Get
            Return _StatusUpdaterInfo
        End Get
        Set(ByVal value As StatusUpdaterInfo)
            _StatusUpdaterInfo = value
        End Set
    End Property


    ''' <summary>
    ''' Creates a new form on every call and disposes the one it replaces. Because the field is
    ''' WithEvents, the cancel handler moves to the new form. The item count, once set, is passed
    ''' on to the new form; progress calls made before this went to the form being replaced.
    ''' </summary>
    Public Sub ShowDialog()
        If objfrmStatusUpdater IsNot Nothing Then
            objfrmStatusUpdater.Dispose()
        End If
        objfrmStatusUpdater = New StatusUpdaterForm

        objfrmStatusUpdater.StatusUpdaterInfo = _StatusUpdaterInfo
        If _TotalItemsCount > 0 Then objfrmStatusUpdater.TotalCallBackFromCollector(_TotalItemsCount)
        If Me.StatusUpdaterInfo.ISSynchronousMode Then
            objfrmStatusUpdater.Show()
            ' Windows raises Activated, which runs the collector, within Show; Mono raises it later
            ' from the message loop. The form runs the collector once.
            objfrmStatusUpdater.frmstatusUpdater_Activated(objfrmStatusUpdater, EventArgs.Empty)
        Else

            objfrmStatusUpdater.ShowDialog()

        End If

    End Sub

    Public Sub CloseDialog()

        objfrmStatusUpdater.CompleteProcess()

    End Sub

    Public Event OnCancelClicked()

    Public Event OnWorkCompleted()

    Public Sub StatusUpdater_CancelClicked() Handles objfrmStatusUpdater.OnCancelClicked

        RaiseEvent OnCancelClicked()

    End Sub

    Public Sub ReportProgress(ByVal OverAllDescription As String, ByVal CurrentDescription As String, ByVal ProcessedItems As Integer)

        objfrmStatusUpdater.UpdateStatus(OverAllDescription, CurrentDescription, ProcessedItems)

    End Sub

    Private _TotalItemsCount As Integer

    Public Property TotalItemsCount() As Integer
        Get
            Return _TotalItemsCount
        End Get
        Set(ByVal value As Integer)
            ' The count reaches the form that exists at the time of assignment. A later
            ' ShowDialog replaces that form and passes the stored count to the new one.
            _TotalItemsCount = value
            If objfrmStatusUpdater IsNot Nothing Then
                objfrmStatusUpdater.TotalCallBackFromCollector(_TotalItemsCount)
            End If
        End Set
    End Property

    Public Sub EnableCancelButton(ByVal blnEnable As Boolean)
        objfrmStatusUpdater.SetCancelEnabled(blnEnable)
    End Sub

End Class
End Namespace
