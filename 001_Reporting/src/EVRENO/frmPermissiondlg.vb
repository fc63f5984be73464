Imports VB = Microsoft.VisualBasic
Imports EVRENOManager60.Support
Imports Reporting
Namespace EVRENO
Public Class frmPermissiondlg

    ' Variables to pass values to Permissionmanager dll as a class
    'Permission object by passing the value to DLL externally
    Public mPermissionManager As Object
    Public mstrUserName As String
    Public mstrPassword As String
    Public mstrDcName As String
    Public mstrDomainName As String
    Public mstrSelectedPermission As String
    Public mstrCollectionStatus As String
    Public mstrDatabaseName As String
    Public mstrDescription As String
    Public mstrReportId As String
    Public mblnResult As Boolean
    Private mblnProcessing As Boolean
    Private mblnDisplay As Boolean
    Private mblnBackground As Boolean
    Private mintBackgroundCount As Integer
    Private mstrModuleName As String = "frmpermissiondlg"

    'Property for permission Object. For class initialization
    Public Property objPermissionsManager() As Object
        Get
            Return (mPermissionManager)
        End Get
        Set(ByVal Value As Object)
            mPermissionManager = Value
        End Set
    End Property
    ''' <summary>
    ''' Activated Event of the Form - Starts the background collection once
    ''' </summary>
    ''' <param name="sender">Sender of the Event</param>
    ''' <param name="e">Event Args</param>
    Private Sub frmPermissiondlg_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        ' Activated fires every time the dialog regains focus, so this flag makes sure the
        ' collection is started only once.
        If mblnBackground = True Then
            Exit Sub
        Else
            mblnBackground = True
            mintBackgroundCount = mintBackgroundCount
            Me.Cursor = Cursors.Default
            DescriptionLabel.Refresh()
            Me.Refresh()
            ' Lets the description and cursor paint before the background work begins.
            System.Windows.Forms.Application.DoEvents()
            If Worker.IsBusy <> True Then
                ' Start the asynchronous operation.
                Worker.RunWorkerAsync()
                mblnProcessing = True

            End If
        End If

    End Sub

    ''' <summary>
    ''' Form Closing event
    ''' </summary>
    ''' <param name="sender">Sender of the Event</param>
    ''' <param name="e">Event Args</param>
    Private Sub frmPermissiondlg_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The caller only sees OK when the collection reported success.
        If mblnResult = True Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
        Me.ProgressIndicator.Dispose()
        Me.Worker.Dispose()

    End Sub


    ''' <summary>
    ''' Form load Event
    '''  - To set the controls and caption of the control.
    ''' </summary>
    Private Sub frmPermissiondlg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' mstrDescription has to be assigned before the form is shown.
        Me.DescriptionLabel.Text = mstrDescription

        ' ''Set The caption for the dialog Control
        Call SetYesNoDlgCaption()
        Me.Focus()

    End Sub


    ''' <summary>
    ''' Set the criteria and Property for the object.
    '''Set the parameters and call the permission manager class 
    ''' </summary>
    Private Sub CollectPermission()
        Dim objProperty As Object

        ' Any object set earlier through objPermissionsManager is replaced here.
        objPermissionsManager = New EVRENOManager60.PermissionsLoad

        ' To fill the variables to permission related class
        objPermissionsManager.ConnectAsUserName = mstrUserName
        objPermissionsManager.ConnectAsPassword = mstrPassword
        objPermissionsManager.DCName = mstrDcName
        objPermissionsManager.DomainName = mstrDomainName
        ' gArrObjectsIncluded must already be set when the form loads, because SetYesNoDlgCaption
        ' reads its Length.
        objPermissionsManager.ObjectsIncluded = gArrObjectsIncluded
        objPermissionsManager.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
        objPermissionsManager.AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")

        ' To get the property of the class and fill the variable with the return value
        objProperty = objPermissionsManager.Collect(mstrSelectedPermission, mstrCollectionStatus, mstrReportId, mstrDatabaseName, mintBackgroundCount, False, False, Worker)
        ' Only this line sets the result, which FormClosing turns into DialogResult.OK.
        mblnResult = objProperty
        objPermissionsManager = Nothing

    End Sub
    ''' <summary>
    ''' Works asynchronously
    ''' call the collect() function
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles Worker.DoWork
        Dim objException As Exception ' variable for exception handling
        Dim strSubName As String = "BackgroundWorker1_DoWork"
        Try
            Worker.WorkerSupportsCancellation = False
            ' Must be True before CollectPermission runs, since Worker is passed to Collect;
            ' ReportProgress throws while this is False.
            Worker.WorkerReportsProgress = True
            CollectPermission()
        Catch objException
            ' The exception is logged and rethrown, so mblnResult stays False and e.Error in
            ' RunWorkerCompleted carries it.
            WriteToLog(mstrModuleName, strSubName, objException.Message, 0, "", "")
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Increases the progress of the progress bar
    ''' </summary>
    Private Sub backgroundworker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles Worker.ProgressChanged
        ' The bar spins until the first progress report, then shows steps.
        If ProgressIndicator.Style = ProgressBarStyle.Marquee Then
            Me.ProgressIndicator.Style = ProgressBarStyle.Continuous
        End If
        ProgressIndicator.PerformStep()

    End Sub

    ''' <summary>
    ''' Indicates the finish of the operation
    ''' Checks if there is any error
    ''' </summary>
    Private Sub backgroundworker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Worker.RunWorkerCompleted
        ' First, handle the case where an exception was thrown.
        If (e.Error IsNot Nothing) Then
            MsgBox(e.Error.Message)
        End If
        ' Closes on both success and failure.
        Me.Close()
    End Sub
    ''' <summary>
    ''' Set the caption and property of the progressbar
    ''' </summary>

    Private Sub SetYesNoDlgCaption()

        'Number collected + 1 i.e just to show never  gets filled
        ProgressIndicator.Maximum = gArrObjectsIncluded.Length + 1
        ' With 5 objects Maximum is 6, so 5 steps leave the bar one step short of full.
        ProgressIndicator.Step = 1
        ProgressIndicator.Minimum = 0
        ProgressIndicator.Style = ProgressBarStyle.Marquee

    End Sub
End Class
End Namespace
