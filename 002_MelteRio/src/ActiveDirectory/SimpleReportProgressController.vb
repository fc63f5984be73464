Option Explicit On
Option Strict On

Namespace ActiveDirectory

    ''' <summary>
    ''' Same flow as ReportProgressController, but for ProgressDialog2. It has no hide method and no
    ''' text-box accessors.
    ''' </summary>
    Friend Class SimpleReportProgressController

        ' Member variables
        Private Const strModuleName As String = "PrepareReport"
        ''' <summary>
        ''' True between ShowDialog and CloseDialog. All updates are ignored otherwise.
        ''' </summary>
        Private mReportProcessingDialog As Boolean
        Public Delegate Sub CancelledReportHandler()
        Public Event onReportCollectionCanceled As CancelledReportHandler
        Private WithEvents objProgressDlg As ProgressDialog2
        Private mIsCancelButtonEnabled As Boolean
        Private mIsCancelButtonVisible As Boolean
        Private mDataCollector As Object

        'to show report Processing Dialog
        Public Sub ShowDialog(ByVal IsScheduleMode As Boolean)
            If objProgressDlg Is Nothing = False Then                    ' If set reference
                If mReportProcessingDialog = False Then
                    mReportProcessingDialog = True                 'Set the processing Dialog flag to true.
                Else
                    ' A repeated ShowDialog replaces the form with a fresh ProgressDialog2.
                    ' WithEvents rewires the cancel handler.
                    objProgressDlg.Close()
                    Dim objTempDialog As New ProgressDialog2
                    objProgressDlg = objTempDialog
                End If
                objProgressDlg.gProcessingInfo = Me
                If IsScheduleMode = True Then
                    objProgressDlg.Show()
                Else
                    ' Modal: blocks until the form closes. Schedule mode returns at once.
                    objProgressDlg.ShowDialog()
                End If
                ' Lets the modeless form paint before the caller continues.
                System.Windows.Forms.Application.DoEvents()
            End If
        End Sub

        'to close report processing dialog
        Public Sub CloseDialog()
            If objProgressDlg Is Nothing = False AndAlso mReportProcessingDialog = True Then
                ' Cleared before Close, so later updates become no-ops.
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
                objProgressDlg = CType(Value, ProgressDialog2)
            End Set
        End Property

        ''Property to get and set the object reference of the data collector class.
        Public Property DataCollectorObject() As Object
            Get
                Return mDataCollector
            End Get
            Set(ByVal value As Object)
                mDataCollector = value
            End Set
        End Property

        Public Property CancelButtonEnabled() As Boolean
            Get
                Return mIsCancelButtonEnabled
            End Get
            Set(ByVal Value As Boolean)
                ' Stores the value only. EnableCancelButton changes the button itself.
                mIsCancelButtonEnabled = Value
            End Set
        End Property

        Public Property CancelButtonVisible() As Boolean
            Get
                Return mIsCancelButtonVisible
            End Get
            Set(ByVal Value As Boolean)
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
            mIsCancelButtonEnabled = True 'set to True for enabling the cancel button by default.
            mIsCancelButtonVisible = True
        End Sub

        Public Sub New()
            InitializeReportVariables()
        End Sub

        Private Sub objProgressDlg_OnCancelClicked() Handles objProgressDlg.OnCancelClicked
            If objProgressDlg Is Nothing = False Then ' If set reference
                ' Raised only while a dialog is referenced.
                RaiseEvent onReportCollectionCanceled()
            End If
        End Sub

        ' Set the description of the Report
        Public Sub SetReportDescription(ByVal strDescription As String)
            If objProgressDlg Is Nothing = False Then ' If set reference
                If mReportProcessingDialog = True Then
                    ' In this dialog the report description goes to lblCurrentProcessDescription.
                    ' Refresh repaints immediately.
                    objProgressDlg.lblCurrentProcessDescription.Text = strDescription
                    objProgressDlg.lblCurrentProcessDescription.Refresh()
                End If
            End If
        End Sub

        ' Set the description for the Record being Processed (current record)
        Public Sub SetReportItemDescription(ByVal strDescription As String)
            If objProgressDlg Is Nothing = False Then ' If set reference
                If mReportProcessingDialog = True Then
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

        ' Get the Handle to the 'Processing Form' to the client application
        Public Function GetCancelDialogHWND() As Integer
            ' Returns 0 when no dialog is showing. Reading Handle creates the window handle if
            ' needed.
            Dim intFormHWnd As Integer = 0
            If objProgressDlg Is Nothing = False Then
                If mReportProcessingDialog = True Then
                    intFormHWnd = objProgressDlg.Handle.ToInt32
                End If
            End If
            Return intFormHWnd
        End Function
    End Class

End Namespace
