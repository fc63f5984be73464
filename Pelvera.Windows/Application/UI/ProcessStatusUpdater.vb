Imports System.Threading
Imports WinForms = System.Windows.Forms

Namespace Pelvera.Windows.Application.UI
    ''' <summary>
    ''' Carries the processName and arguments given to StartProcess unchanged to the ProcessStart
    ''' handler, which runs on the worker thread.
    ''' </summary>
    Public Class ProcessStartEventArgs
        Inherits EventArgs

        Private ReadOnly m_ProcessName As String
        Private ReadOnly m_Arguments As Object

        Public Sub New(ByVal processName As String, ByVal arguments As Object)
            m_ProcessName = processName
            m_Arguments = arguments
        End Sub

        Public ReadOnly Property ProcessName() As String
            Get
                Return m_ProcessName
            End Get
        End Property

        Public ReadOnly Property Arguments() As Object
            Get
                Return m_Arguments
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Carries no data; CancelProcess raises ProcessCancel with it only when the user answers Yes.
    ''' </summary>
    Public Class ProcessCancelEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' Runs a process behind a modal status window: StartProcess shows the window over its owner
    ''' and raises ProcessStart on a worker thread; the window closes when the handler returns.
    ''' The handler reports through OnProcessStatusUpdate. The window's Cancel button (when
    ''' CanCancel) only sets IsCancelRequested; the process calls CancelProcess to confirm it.
    ''' </summary>
    Public Class ProcessStatusUpdater
        Implements IProcessStatusUpdatable

        ''' <summary>
        ''' Raised on a background worker thread, not the UI thread, so a handler must not touch the
        ''' window's controls; the window closes as soon as the handler returns or throws.
        ''' </summary>
        Public Event ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs)
        Public Event ProcessCancel(ByVal sender As Object, ByVal e As ProcessCancelEventArgs)
        Public Event ProcessStatusUpdate(ByVal sender As Object, ByVal e As ProcessStatusUpdateEventArgs) Implements IProcessStatusUpdatable.ProcessStatusUpdate

        ''' <summary>
        ''' These three flags are read by ApplySettings on the window's thread, and the setters
        ''' below write them from any thread.
        ''' </summary>
        Private m_CanCancel As Boolean
        Private m_ShowProgressBar As Boolean
        Private m_MarqueeStyle As Boolean
        ''' <summary>
        ''' Set by the Cancel button on the UI thread and read by the process through
        ''' IsCancelRequested; StartProcess and CancelProcess both reset it to False.
        ''' </summary>
        Private m_IsCancelRequested As Boolean
        ''' <summary>
        ''' Not Nothing only while StartProcess is inside ShowDialog; Report and UpdateWindow test
        ''' it so that calls made with no window open only store values.
        ''' </summary>
        Private m_Window As WinForms.Form
        Private m_StatusLabel As WinForms.Label
        Private m_ProgressBar As WinForms.ProgressBar
        Private m_CancelButton As WinForms.Button

        Public Sub New(ByVal canCancel As Boolean)
            m_CanCancel = canCancel
        End Sub

        Public Property CanCancel() As Boolean
            Get
                Return m_CanCancel
            End Get
            Set(ByVal value As Boolean)
                m_CanCancel = value
                ' Without a shown window the change waits for the next CreateWindow, which applies
                ' all flags once through ApplySettings.
                UpdateWindow()
            End Set
        End Property

        Public Property ShowProgressBar() As Boolean
            Get
                Return m_ShowProgressBar
            End Get
            Set(ByVal value As Boolean)
                m_ShowProgressBar = value
                UpdateWindow()
            End Set
        End Property

        Public Property MarqueeStyle() As Boolean
            Get
                Return m_MarqueeStyle
            End Get
            Set(ByVal value As Boolean)
                m_MarqueeStyle = value
                UpdateWindow()
            End Set
        End Property

        Public ReadOnly Property IsCancelRequested() As Boolean
            Get
                Return m_IsCancelRequested
            End Get
        End Property

        Public Sub StartProcess(ByVal owner As WinForms.IWin32Window, ByVal processName As String, ByVal arguments As Object)
            m_IsCancelRequested = False
            m_Window = CreateWindow(processName)
            ' The lambdas capture this local, so the worker still closes the right form after
            ' StartProcess sets m_Window back to Nothing.
            Dim window As WinForms.Form = m_Window
            ' The worker starts only from Shown, after the form's handle exists, because the
            ' BeginInvoke calls in Report and in the Finally block need that handle.
            AddHandler window.Shown, Sub()
                                         Dim worker As New Thread(Sub()
                                                                      Try
                                                                          RaiseEvent ProcessStart(Me, New ProcessStartEventArgs(processName, arguments))
                                                                      Finally
                                                                          ' Close must run on the window's thread, so it is
                                                                          ' posted with BeginInvoke; the Finally block closes
                                                                          ' the dialog even when the handler throws.
                                                                          window.BeginInvoke(New WinForms.MethodInvoker(AddressOf window.Close))
                                                                      End Try
                                                                  End Sub)
                                         ' A background thread does not keep the application alive
                                         ' if it exits while the handler still runs.
                                         worker.IsBackground = True
                                         worker.Start()
                                     End Sub
            ' Blocks the caller until the worker posts Close, then frees the form; later reports
            ' find m_Window Nothing and only raise the event.
            window.ShowDialog(owner)
            window.Dispose()
            m_Window = Nothing
        End Sub

        ''' <summary>Asks the user to confirm the cancel request; raises ProcessCancel when confirmed.</summary>
        Public Sub CancelProcess()
            ' The flag is cleared before asking, so a No answer also clears the request, and the
            ' process runs on until the user presses Cancel again.
            m_IsCancelRequested = False
            If WinForms.MessageBox.Show("Do you want to cancel the process?", "Cancel", WinForms.MessageBoxButtons.YesNo, WinForms.MessageBoxIcon.Question) = WinForms.DialogResult.Yes Then
                RaiseEvent ProcessCancel(Me, New ProcessCancelEventArgs())
            End If
        End Sub

        Public Sub OnProcessStatusUpdate(ByVal statusText As String) Implements IProcessStatusUpdatable.OnProcessStatusUpdate
            Report(New ProcessStatusUpdateEventArgs(statusText))
        End Sub

        Public Sub OnProcessStatusUpdate(ByVal statusText As String, ByVal percentageCompleted As Integer) Implements IProcessStatusUpdatable.OnProcessStatusUpdate
            ' Nothing resets this flag, so once a percentage is reported the bar stays visible,
            ' even for later StartProcess calls.
            m_ShowProgressBar = True
            Report(New ProcessStatusUpdateEventArgs(statusText, percentageCompleted))
        End Sub

        Private Sub Report(ByVal e As ProcessStatusUpdateEventArgs)
            ' Listeners hear every report, on the caller's thread, whether or not a window is
            ' open.
            RaiseEvent ProcessStatusUpdate(Me, e)
            Dim window As WinForms.Form = m_Window
            If window Is Nothing OrElse Not window.IsHandleCreated Then Return
            window.BeginInvoke(New WinForms.MethodInvoker(Sub()
                                                              m_StatusLabel.Text = e.StatusText
                                                              ' The value is clamped to the bar's 0–100 range (150
                                                              ' gives 100, -5 gives 0) and is skipped in marquee
                                                              ' style, which shows no position.
                                                              If Not m_MarqueeStyle Then m_ProgressBar.Value = Math.Max(0, Math.Min(100, e.PercentageCompleted))
                                                              ' Re-applied here so the bar becomes visible right
                                                              ' after the first percentage report turns
                                                              ' m_ShowProgressBar on.
                                                              ApplySettings()
                                                          End Sub))
        End Sub

        Private Sub UpdateWindow()
            Dim window As WinForms.Form = m_Window
            If window Is Nothing OrElse Not window.IsHandleCreated Then Return
            window.BeginInvoke(New WinForms.MethodInvoker(AddressOf ApplySettings))
        End Sub

        Private Sub ApplySettings()
            ' Marquee style shows the bar even when ShowProgressBar is False.
            m_ProgressBar.Visible = m_ShowProgressBar OrElse m_MarqueeStyle
            m_ProgressBar.Style = If(m_MarqueeStyle, WinForms.ProgressBarStyle.Marquee, WinForms.ProgressBarStyle.Continuous)
            m_CancelButton.Enabled = m_CanCancel
        End Sub

        ''' <summary>
        ''' Each call builds a new form and replaces the three control fields. ApplySettings runs
        ''' directly here because the form has no handle yet to invoke on.
        ''' </summary>
        Private Function CreateWindow(ByVal processName As String) As WinForms.Form
            Dim window As New WinForms.Form()
            window.Text = processName
            window.FormBorderStyle = WinForms.FormBorderStyle.FixedDialog
            window.ControlBox = False
            window.ShowInTaskbar = False
            window.StartPosition = WinForms.FormStartPosition.CenterParent
            window.ClientSize = New Size(380, 110)
            m_StatusLabel = New WinForms.Label() With {.Location = New Point(12, 12), .Size = New Size(356, 30)}
            m_ProgressBar = New WinForms.ProgressBar() With {.Location = New Point(12, 45), .Size = New Size(356, 18), .MarqueeAnimationSpeed = 30}
            m_CancelButton = New WinForms.Button() With {.Text = "Cancel", .Location = New Point(293, 75)}
            ' Only records the request; nothing here stops the worker, so the process must poll
            ' IsCancelRequested.
            AddHandler m_CancelButton.Click, Sub() m_IsCancelRequested = True
            window.Controls.AddRange(New WinForms.Control() {m_StatusLabel, m_ProgressBar, m_CancelButton})
            ApplySettings()
            Return window
        End Function
    End Class
End Namespace
