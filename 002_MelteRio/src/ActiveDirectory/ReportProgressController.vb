Option Explicit On
Option Strict On

Imports MelteRio

Namespace ActiveDirectory

    ''' <summary>
    ''' Drives a ProgressDialog assigned through the ProgressDialog property. Every method here does
    ''' nothing until that reference is set.
    ''' </summary>
    Friend Class ReportProgressController

        ' Constants

        ' Member variables
        Private Const strModuleName As String = "PrepareReport"
        ''' <summary>
        ''' Gate for all updates: True between ShowDialog and CloseDialog. Text, button and handle
        ''' calls are ignored while it is False.
        ''' </summary>
        Private mReportProcessingDialog As Boolean
        Public Delegate Sub ReportCancelledHandler()
        Public Event onReportCollectionCanceled As ReportCancelledHandler
        Private WithEvents objProgressDlg As ProgressDialog
        Private mIsCancelButtonEnabled As Boolean
        Private mIsCancelButtonVisible As Boolean
        Private mDataCollector As Object

        'to show report Processing Dialog
        Public Sub ShowDialog(ByVal IsScheduleMode As Boolean)
            If objProgressDlg Is Nothing = False Then                    ' If set reference
                If mReportProcessingDialog = False Then
                    mReportProcessingDialog = True                 'Set the processing Dialog flag to true.
                Else
                    ' A second ShowDialog while one is flagged closes the old form and uses a
                    ' fresh instance. Because objProgressDlg is WithEvents, the cancel handler
                    ' follows the new instance.
                    objProgressDlg.Close()
                    Dim objTempDialog As New ProgressDialog
                    objProgressDlg = objTempDialog
                End If
                ' Back-reference so the dialog can reach this controller.
                objProgressDlg.gProcessingInfo = Me
                If IsScheduleMode = True Then
                    objProgressDlg.Show()
                Else
                    ' Modal: blocks here until the form closes. Schedule mode uses Show, which
                    ' returns once the dialog's Shown handler has run the collection.
                    objProgressDlg.ShowDialog()
                End If
                ' Lets the modeless form paint before the caller continues.
                System.Windows.Forms.Application.DoEvents()
            End If
        End Sub

        'to close report processing dialog
        Public Sub CloseDialog()
            If objProgressDlg Is Nothing = False AndAlso mReportProcessingDialog = True Then
                ' The flag is cleared before Close, so updates made during closing are ignored.
                mReportProcessingDialog = False
                objProgressDlg.Close()
            End If
        End Sub

        Public Property ProgressDialog() As Object

            ' This property procedure allows the caller to store the
            ' progress dialog reference on the Client application.

            Get
                Return objProgressDlg
            End Get
            Set(ByVal Value As Object)
                ' Set Reference to Processing Form
                objProgressDlg = CType(Value, ProgressDialog)
            End Set
        End Property

        ''Property to get and set the object reference of the data collector class.
        Public Property DataCollectorObject() As Object
            Get
                Return mDataCollector
            End Get
            Set(ByVal value As Object)
                ' Grant a Reference for the Param
                mDataCollector = value
            End Set
        End Property

        ''' <summary>
        ''' The setter only stores the value. EnableCancelButton is what changes the button itself.
        ''' </summary>
        Public Property CancelButtonEnabled() As Boolean
            Get
                Return mIsCancelButtonEnabled
            End Get
            Set(ByVal Value As Boolean)
                mIsCancelButtonEnabled = Value
            End Set
        End Property

        Public Property CancelButtonVisible() As Boolean
            Get
                Return mIsCancelButtonVisible
            End Get
            Set(ByVal Value As Boolean)
                ' Grant a Reference for the Param
                mIsCancelButtonVisible = Value
            End Set
        End Property

        Public ReadOnly Property CallBackProcedureName() As String
            Get
                Return strModuleName
            End Get
        End Property

        Private Sub InitializeReportVariables()
            mReportProcessingDialog = False
            ' Defaults: cancel enabled and visible, no dialog shown.
            mIsCancelButtonEnabled = True 'set to True for enabling the cancel button by default.
            mIsCancelButtonVisible = True
        End Sub

        Public Sub New()
            InitializeReportVariables()
        End Sub

        Private Sub objProgressDlg_OnCancelClicked() Handles objProgressDlg.OnCancelClicked
            If objProgressDlg Is Nothing = False Then ' If set reference
                ' Raised only while a dialog is referenced. Subscribers decide how to stop
                ' collection.
                RaiseEvent onReportCollectionCanceled()
            End If
        End Sub

        ' Hide the Processing Dialog if its visible.
        Public Sub HideProcessingDialog(ByVal blnHide As Boolean)
            ' Hide Processing Dialog
            If objProgressDlg Is Nothing = False Then ' If set reference
                If mReportProcessingDialog = True Then
                    If blnHide = True Then
                        objProgressDlg.Hide()
                    End If
                End If
            End If
        End Sub

        ' Set the description of the Report
        Public Sub SetReportDescription(ByVal strDescription As String)
            If objProgressDlg Is Nothing = False Then ' If set reference
                If mReportProcessingDialog = True Then
                    objProgressDlg.lblOverallProcessDescription.Text = strDescription
                    ' Refresh repaints at once, since the UI thread may be busy building the
                    ' report.
                    objProgressDlg.lblOverallProcessDescription.Refresh()
                End If
            End If
        End Sub

        ' Set the description for the Record being Processed (current record)
        Public Sub SetReportItemDescription(ByVal strDescription As String)
            If objProgressDlg Is Nothing = False Then ' If set reference
                If mReportProcessingDialog = True Then
                    objProgressDlg.lblCurrentProcessDescription.Text = strDescription
                    objProgressDlg.lblCurrentProcessDescription.Refresh()
                End If
            End If
        End Sub

        ' Enable/Disable Cancel Button
        Public Sub EnableCancelButton(ByVal blnEnable As Boolean)
            If objProgressDlg Is Nothing = False Then
                If mReportProcessingDialog = True Then
                    mIsCancelButtonEnabled = blnEnable
                    objProgressDlg.cmdCancel.Enabled = blnEnable
                End If
            End If
        End Sub

        ' Show/Hide Cancel Button
        Public Sub ShowCancelButton(ByVal blnShow As Boolean)
            If objProgressDlg Is Nothing = False Then
                If mReportProcessingDialog = True Then
                    mIsCancelButtonVisible = blnShow
                    objProgressDlg.cmdCancel.Visible = blnShow
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reading Handle creates the window handle if needed. Returns 0 when no dialog is showing.
        ''' </summary>
        Public Function GetHiddenTextBoxHWND() As Integer
            Dim intHWnd As Integer = 0
            If objProgressDlg Is Nothing = False Then
                If mReportProcessingDialog = True Then
                    intHWnd = objProgressDlg.txtHidden.Handle.ToInt32
                End If
            End If
            Return intHWnd
        End Function

        ''' <summary>
        ''' Returns Nothing when no dialog is showing.
        ''' </summary>
        Public Function GetReportNameIndicatorTextControl() As System.Windows.Forms.TextBox
            If objProgressDlg Is Nothing = False Then
                If mReportProcessingDialog = True Then
                    Return objProgressDlg.txtOverallProcessDescription
                End If
            End If
            Return Nothing
        End Function

        Public Function GetReportItemIndicatorTextControl() As System.Windows.Forms.TextBox
            If objProgressDlg Is Nothing = False Then
                If mReportProcessingDialog = True Then
                    Return objProgressDlg.txtCurrentProcessDescription
                End If
            End If
            Return Nothing
        End Function

        ' Get the Handle to the 'Processing Form' to the client application
        Public Function GetCancelDialogHWND() As Integer
            Dim intFormHWnd As Integer = 0
            If objProgressDlg Is Nothing = False Then
                If mReportProcessingDialog = True Then
                    intFormHWnd = objProgressDlg.Handle.ToInt32
                End If
            End If
            Return intFormHWnd
        End Function

        ' Get the Handle to the 'Cancel Button Control' to the client application
        Public Function GetCancelButtonHWND() As Integer
            Dim intControlHwnd As Integer = 0
            If objProgressDlg Is Nothing = False Then
                If mReportProcessingDialog = True Then
                    intControlHwnd = objProgressDlg.cmdCancel.Handle.ToInt32
                End If
            End If
            Return intControlHwnd
        End Function

        ' Get the Handle to the 'Report Name Indicator' text box to the client application
        Public Function GetReportNameIndicatorHWND() As Integer
            Dim lngControlHwnd As Integer = 0
            If objProgressDlg Is Nothing = False Then
                If mReportProcessingDialog = True Then
                    lngControlHwnd = objProgressDlg.txtOverallProcessDescription.Handle.ToInt32
                End If
            End If
            Return lngControlHwnd
        End Function

        ' Get the Handle to the 'Report Item Indicator' text box to the client application
        Public Function GetReportItemIndicatorHWND() As Integer
            Dim lngControlHwnd As Integer = 0
            If objProgressDlg Is Nothing = False Then
                If mReportProcessingDialog = True Then
                    lngControlHwnd = objProgressDlg.txtCurrentProcessDescription.Handle.ToInt32
                End If
            End If
            Return lngControlHwnd
        End Function
    End Class

End Namespace
