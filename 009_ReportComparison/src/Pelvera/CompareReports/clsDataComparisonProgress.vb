' Wraps a modal progress form used during report data collection: it forwards the form's cancel
' click as onReportCollectionCanceled and shows the progress text and exception messages the form
' raises, switching to the form's UI thread when needed. The private flag mvarblnShowDialog
' records whether ShowDialog has run, and most members act only when a form is assigned and that
' flag is set. Callers assign ProgressDialog before calling ShowDialog. CloseDialog disposes the
' form and clears the reference, so a new form must be assigned before the dialog can be shown
' again.
Imports System.Windows.Forms
Namespace Pelvera.CompareReports

Public Class clsDataComparisonProgress
    ''' <summary>
    ''' Set by the first ShowDialog and cleared by CloseDialog; while false, SetReportDescription,
    ''' EnableCancelButton, ShowCancelButton and GetCancelDialogHWND do nothing.
    ''' </summary>
    Private mvarblnShowDialog As Boolean = False
    Public Event onReportCollectionCanceled()
    ''' <summary>
    ''' WithEvents lets the Handles clauses below follow whichever form is held here, including the
    ''' replacement ShowDialog creates.
    ''' </summary>
    WithEvents objProgressDlg As ReportComparison.ProgressForm

    Dim mvarblnCancel As Boolean

    Dim mvarblnCancelButtonEnabled As Boolean = True

    Dim mvarblnCancelButtonVisible As Boolean = True

    Dim mvarvntDataCollect As Object

    Dim mvarstrProcessName As String

    Public Property ProcessName() As String
        Get
            Return mvarstrProcessName
        End Get
        Set(ByVal value As String)
            mvarstrProcessName = value
        End Set
    End Property

    Public Property ProgressDialog() As Object
        Get
            ProgressDialog = objProgressDlg
        End Get
        Set(ByVal value As Object)
            ' CType throws InvalidCastException for an object that is not a ProgressForm;
            ' assigning Nothing detaches the event handlers.
            objProgressDlg = CType(value, ReportComparison.ProgressForm)
        End Set
    End Property

    Public Property DataCollectorObject() As Object
        Get
            DataCollectorObject = mvarvntDataCollect
        End Get
        Set(ByVal value As Object)
            mvarvntDataCollect = value
        End Set
    End Property

    Public Property CancelButtonEnabled() As Boolean
        Get
            CancelButtonEnabled = mvarblnCancelButtonEnabled
        End Get
        Set(ByVal value As Boolean)
            mvarblnCancelButtonEnabled = value
        End Set
    End Property

    Public Property CancelButtonVisible() As Boolean
        Get
            CancelButtonVisible = mvarblnCancelButtonVisible
        End Get
        Set(ByVal value As Boolean)
            mvarblnCancelButtonVisible = value
        End Set
    End Property

    Private Sub objProgressDlg_onCancelClicked() Handles objProgressDlg.OnCancelClicked
        If Not objProgressDlg Is Nothing Then
            RaiseEvent onReportCollectionCanceled()
        End If
    End Sub
    Public Sub SetReportDescription(ByVal strDescription As String)
        If Not objProgressDlg Is Nothing Then
            If mvarblnShowDialog Then
                objProgressDlg.ProcessDescriptionLabel.Text = strDescription
                objProgressDlg.ProcessDescriptionLabel.Refresh()
            End If
        End If
    End Sub
    Public Sub EnableCancelButton(ByVal blnEnable As Boolean)
        If Not objProgressDlg Is Nothing Then
            If mvarblnShowDialog Then
                ' Only the stored flag changes here; the form is not touched by this method.
                mvarblnCancelButtonEnabled = blnEnable
            End If
        End If
    End Sub
    Public Sub ShowCancelButton(ByVal blnShow As Boolean)
        If Not objProgressDlg Is Nothing Then
            If mvarblnShowDialog Then
                mvarblnCancelButtonVisible = blnShow
            End If
        End If
    End Sub
    Public Function GetCancelDialogHWND() As Integer
        ' Returns 0 when no form is assigned or the dialog has not been shown.
        GetCancelDialogHWND = 0
        If Not objProgressDlg Is Nothing Then
            If mvarblnShowDialog Then
                GetCancelDialogHWND = objProgressDlg.Handle.ToInt32
            End If
        End If
    End Function
    Public Function GetCancelButtonHWND() As Integer
        GetCancelButtonHWND = 0
        If Not objProgressDlg Is Nothing Then
            If mvarblnShowDialog Then
            End If
        End If
    End Function
    Public Sub ShowDialog()
        If Not objProgressDlg Is Nothing Then
            ' On the first call only the flag is set; a repeat call while the flag is still set
            ' closes and disposes the current form and shows a new one instead.
            If Not mvarblnShowDialog Then
                mvarblnShowDialog = True
            Else
                objProgressDlg.Close()
                objProgressDlg.Dispose()
                objProgressDlg = New ReportComparison.ProgressForm
            End If
            ' Gives the form a reference back to this object before it opens.
            objProgressDlg.gProcessingInfo = Me
            ' ShowDialog is modal, so this call and the DoEvents after it return only once the
            ' form closes.
            objProgressDlg.ShowDialog()
            Application.DoEvents()
        End If
    End Sub
    Public Sub CloseDialog()
        If Not objProgressDlg Is Nothing Then
            If mvarblnShowDialog Then
                mvarblnShowDialog = False
                objProgressDlg.Dispose()
                objProgressDlg = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets SetLabelText be passed to Control.Invoke from another thread.
    ''' </summary>
    Private Delegate Sub SetDialogTextDelegate(ByVal textEntry As String)
    Private Sub SetLabelText(ByVal textEntry As String)
        objProgressDlg.ProcessDescriptionLabel.Text = textEntry
        objProgressDlg.ProcessDescriptionLabel.Refresh()
    End Sub

    Private Sub ShowProgressText(ByVal strMessage As String) Handles objProgressDlg.OnCollectChangeEventHandler1
        ' Messages that are Nothing or empty are ignored, so the label keeps its previous text.
        If Not String.IsNullOrEmpty(strMessage) Then
            Dim setLabelTextDegelateHandler As New SetDialogTextDelegate(AddressOf SetLabelText)
            If objProgressDlg.ProcessDescriptionLabel.InvokeRequired Then
                ' Invoke runs SetLabelText on the form's thread and blocks the calling thread
                ' until the label is updated.
                objProgressDlg.Invoke(setLabelTextDegelateHandler, strMessage)
            Else
                objProgressDlg.ProcessDescriptionLabel.Text = strMessage
                objProgressDlg.ProcessDescriptionLabel.Refresh()
            End If
        End If
    End Sub

    Private Sub ShowException(ByVal exceptionMessage As String) Handles objProgressDlg.OnExceptionOccuredEventHandler1
        If Not String.IsNullOrEmpty(exceptionMessage) Then
            If objProgressDlg.InvokeRequired Then
                ' The lambda is a Function because MessageBox.Show returns a DialogResult; the
                ' raising thread waits until the box is dismissed.
                objProgressDlg.Invoke(Function() System.Windows.Forms.MessageBox.Show(exceptionMessage, ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation))
            Else
                System.Windows.Forms.MessageBox.Show(exceptionMessage, ProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub

End Class
End Namespace
