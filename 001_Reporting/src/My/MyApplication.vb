' Configures the Windows Forms application model and prepares the environment before the main form
' appears. The constructor sets single-instance mode, visual styles, saving of settings on exit,
' and shutdown when the main form closes, and OnCreateMainForm supplies that form. The Startup
' handler rotates the error log, checks required DLLs and a license component, and shows the
' splash form around the eval and environment checks. Unhandled exceptions are written to the same
' log through StartupHelpers and shown to the user.
Namespace My
Partial Friend Class MyApplication

    Public Sub New()
        MyBase.New(Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
        Me.IsSingleInstance = True
        Me.EnableVisualStyles = True
        Me.SaveMySettingsOnExit = True
        Me.ShutdownStyle = Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
    End Sub

    Protected Overrides Sub OnCreateMainForm()
        Me.MainForm = My.Forms.MainForm
    End Sub

    Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
        ' Any failing statement below is skipped and execution continues, so a missing folder, a
        ' locked log file or a failing helper call does not stop startup by itself.
        On Error Resume Next

        Dim oTempReadFile As LicenseComponentHost.LicenseComponent
        Dim strAppPath As String
        Dim fiLogFile As IO.FileInfo

        strAppPath = EVRENOManager60.Support.Common.CurrentPath("")

        If Not IO.Directory.Exists(strAppPath) Then IO.Directory.CreateDirectory(strAppPath)
        If Not IO.File.Exists(IO.Path.Combine(strAppPath, "EVRENOErrorLog.Log")) Then
            Reporting.StartupHelpers.InitializeErrorLog(IO.Path.Combine(strAppPath, "EVRENOErrorLog.Log"))
        Else
            fiLogFile = New IO.FileInfo(IO.Path.Combine(strAppPath, "EVRENOErrorLog.Log"))
            ' The log rotates once it reaches 512 * 1024 = 524288 bytes. The old backup is deleted
            ' first because File.Move throws if the target already exists, and then a fresh log is
            ' initialised.
            If fiLogFile.Length >= 512 * 1024 Then
                If IO.File.Exists(IO.Path.Combine(strAppPath, "EVRENO Backup ErrorLog.Log")) Then
                    IO.File.Delete(IO.Path.Combine(strAppPath, "EVRENO Backup ErrorLog.Log"))
                End If
                IO.File.Move(IO.Path.Combine(strAppPath, "EVRENOErrorLog.Log"), IO.Path.Combine(strAppPath, "EVRENO Backup ErrorLog.Log"))
                Reporting.StartupHelpers.InitializeErrorLog(IO.Path.Combine(strAppPath, "EVRENOErrorLog.Log"))
            End If
        End If

        If Not Reporting.StartupHelpers.CheckRequiredDLLs() Then Exit Sub

        ' Clearing first makes Err.Number reflect only the component construction on the next
        ' line, not earlier skipped errors.
        Err.Clear()
        oTempReadFile = New LicenseComponentHost.LicenseComponent
        If Err.Number > 0 Or oTempReadFile Is Nothing Then
            MessageBox.Show("Unable to find one or more associated files.", "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
        End If
        oTempReadFile = Nothing

        My.Forms.frmSplash.Show()
        My.Forms.frmSplash.Height = 0
        My.Forms.frmSplash.Width = 0

        ' The flag is reset to False before CheckEval runs, so any change to it during startup
        ' comes from that call.
        Reporting.ReportConstants.gblnIsEvalVersion = False

        Reporting.StartupHelpers.CheckEval(False)

        My.Forms.frmSplash.Close()
        My.Forms.frmSplash.Show()

        Reporting.StartupHelpers.CheckMDACComponents()
        Reporting.StartupHelpers.InitializeADEnv()
        EVRENOManager60.Support.Common.SetAttributesListForAccountsSearch()

        My.Forms.frmSplash.SetDescription("Launching application...")
    End Sub

    Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
        Dim oErr As Exception
        Try
            oErr = e.Exception
            ' If writing the log or showing the message box throws, the Catch logs that second
            ' exception's message instead.
            Reporting.StartupHelpers.WriteToLog("ApplicationEvents", "UnhandledException", oErr.Message, 0, "", "")
            MessageBox.Show("Unhandled exception" & vbCrLf & oErr.Message & vbCrLf & oErr.StackTrace, "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            Reporting.StartupHelpers.WriteToLog("ApplicationEvents", "UnhandledException", ex.Message, 0, "", "")
        End Try
    End Sub
End Class
End Namespace
