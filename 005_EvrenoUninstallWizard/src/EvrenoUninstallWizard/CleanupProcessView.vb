' Final wizard page that runs the cleanup on a worker thread and shows its progress. Start
' disables Cancel, Finish and Back, asks the navigator to redraw, and launches DoCleanup on a new
' thread. DoCleanup first deletes the scheduled tasks listed in the scheduler database. Only if
' that step fully succeeded does it remove stored credentials and the configuration and
' ProgramData folders. It then re-enables Finish and calls the completion callback. Status text is
' raised as an event that the view itself handles through updatableObject and marshals onto the UI
' thread. The CleanupSettings flags decide which steps do any work.
Imports Pelvera.EVRENO
Imports System.IO

Imports Pelvera.Windows.Application.Logging
Imports Pelvera.Windows.Application.UI
Imports Pelvera.Windows.Application.Schedule
Imports Pelvera.Windows.Management
Imports EVRENOManager60

Namespace EvrenoUninstallWizard
Friend Class CleanupProcessView
   Inherits FormView
   Implements IWizardViewTransition
   Implements IProcessStatusUpdatable

#Region " Object variables "

   'the required object for performing the cleanup process
   Private m_CleanupSettings As CleanupSettings
   ''' <summary>
   ''' Called from the worker thread in DoCleanup's Finally, not on the UI thread.
   ''' </summary>
   Private m_CompletionCallback As CleanupWorkflow.ICleanupCompletion
   ''' <summary>
   ''' These three flags start true. Start clears all of them, and DoCleanup sets back only
   ''' m_SupportsFinish.
   ''' </summary>
   Private m_SupportsCancel As Boolean = True
   Private m_SupportsFinish As Boolean = True
   Private m_SupportsBack As Boolean = True

#End Region

#Region " Constructor "

   Friend Sub New(ByVal viewName As String, ByVal settings As CleanupSettings, ByVal CleanupProcessViewCallback As CleanupWorkflow.ICleanupCompletion)
      MyBase.New(viewName)
      ' Points the WithEvents field at this view, so UpdateStatus receives the view's own
      ' ProcessStatusUpdate events; without it the label and progress bar would never change.
      updatableObject = Me
      Me.m_CleanupSettings = settings
      Me.m_CompletionCallback = CleanupProcessViewCallback

      ' This call is required by the Windows Form Designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.
   End Sub

#End Region

#Region " IWizardViewTransition Members "

   Public ReadOnly Property SupportsCancel() As Boolean Implements IWizardViewTransition.SupportsCancel
      Get
         Return m_SupportsCancel
      End Get
   End Property

   Public ReadOnly Property SupportsFinish() As Boolean Implements IWizardViewTransition.SupportsFinish
      Get
         Return m_SupportsFinish
      End Get
   End Property

   Public ReadOnly Property SupportsBack() As Boolean Implements IWizardViewTransition.SupportsBack
      Get
         Return m_SupportsBack
      End Get
   End Property

   Public ReadOnly Property SupportsNext() As Boolean Implements IWizardViewTransition.SupportsNext
      Get
         ' No page follows the cleanup, so Next is never offered.
         Return False
      End Get
   End Property

   Public ReadOnly Property ValidateOnBack() As Boolean Implements IWizardViewTransition.ValidateOnBack
      Get
         Return False
      End Get
   End Property

#End Region

#Region " Start "

   Public Sub Start()
      Try

         'make the progress bar visible and start the work
         Me.CleanupProgressBar.Visible = True
         ' Cleared before SendInvalidateRequest so the navigator reads the disabled state when it
         ' redraws.
         m_SupportsCancel = False
         m_SupportsFinish = False
         m_SupportsBack = False
         'Renew state of the wizard
         Me.Navigator.SendInvalidateRequest(Me)

         ' Repaints the now-visible progress bar before the worker thread starts.
         Me.Refresh()

         'start the removal process
         Dim cleanupThread As Threading.Thread
         ' DoCleanup runs off the UI thread and Start returns at once. The Catch below covers only
         ' failures before the thread starts; errors inside DoCleanup are handled there.
         cleanupThread = New System.Threading.Thread(AddressOf Me.DoCleanup)
         cleanupThread.Start()

      Catch ex As Exception
         'Get the inner exception
         Dim strInnerException As String = String.Empty
         ' The inner exception's message is appended after a blank line.
         If ex.InnerException IsNot Nothing Then
            strInnerException = vbCrLf & vbCrLf & ex.InnerException.Message
         End If
         MessageBox.Show(ex.Message & strInnerException, "EVRENO Uninstall Wizard", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End Try

   End Sub

#End Region

   Public Sub DoCleanup()
      Try

         ' Cleanup the scheduled tasks, if needed
         Dim StatusOfScheduleCleanup As Boolean = Me.CleanScheduledTasks()

         ' Cleanup the task entries & profiles if needed
         If StatusOfScheduleCleanup = True Then
            ' Skipped when any scheduled-task deletion failed, so credentials and folders stay in
            ' place in that case.
            Me.CleanTaskEntries()
         End If
      Catch ex As Exception
         ErrorLog.ActiveErrorLogWriter.WriteToLog("CleanupProcessView", "DoCleanup", "Could not complete the cleanup process: " & ex.Message)
      Finally
         ' Set on the worker thread. Back and Cancel stay disabled.
         m_SupportsFinish = True
         ' Runs whether the cleanup succeeded, partly failed or threw.
         Me.m_CompletionCallback.Finish()
      End Try

   End Sub

#Region "Cleaning tasks"

   ''' <summary>
   ''' Returns False when deleting any row's task throws, when the database file exists but cannot
   ''' be opened, or on any other error. A missing database, cleared flags, an empty table, and
   ''' tasks that are missing or running all leave the result True.
   ''' </summary>
   Public Function CleanScheduledTasks() As Boolean
      Dim soleConnectiontask As Data.OleDb.OleDbConnection = Nothing
      Dim AdapterEvent As Data.OleDb.OleDbDataAdapter = Nothing
      Dim DataSetEvent As Data.DataSet = Nothing
      Dim taskTable As DataTable = Nothing

      Dim StatusOfCleanup As Boolean = True
      Dim TaskName As String = String.Empty
      Dim row As DataRow = Nothing
      Dim Obj As Object = Nothing

      ' The database file is looked up inside the configuration folder.
      Dim strSchedulerDB As String = Support.Common.RetrieveDataFromConfiguration() & "\EVRENOSettings.src"

      Try
         If Me.OpenOLEDBConnection(soleConnectiontask, strSchedulerDB) Then
            ' Either flag is enough to trigger task deletion.
            If Me.m_CleanupSettings.CleanupScheduleTasks = True Or Me.m_CleanupSettings.CleanupWorkerFiles = True Then
               Me.OnProcessStatusUpdate("Cleaning up scheduled tasks...")
               AdapterEvent = New Data.OleDb.OleDbDataAdapter("Select * From tblScheduleMain", soleConnectiontask)
               DataSetEvent = New Data.DataSet
               AdapterEvent.Fill(DataSetEvent, "ResultTable")
               If DataSetEvent.Tables("ResultTable").Rows.Count > 0 Then
                  taskTable = DataSetEvent.Tables("ResultTable")
                  ' Late-bound COM object created by ProgID; DeleteTask and ScheduleHandle are
                  ' resolved at run time.
                  Obj = CreateObject("EVRENOScheduleMgr.JobScheduler")
                  Obj.ScheduleHandle = "EVRENOScheduleMgrLIB_1286"

                  For Each row In taskTable.Rows
                     Try
                        TaskName = row.Item("Task Name").ToString
                        ' Rows with an empty name are skipped. Tasks that do not exist or are
                        ' currently running are left alone, and neither case counts as a failure.
                        If Not String.IsNullOrEmpty(TaskName) Then
                           If ScheduleTaskSettings.IsTaskExists(TaskName, False) Then
                              If Not ScheduleTaskSettings.IsTaskRunning(TaskName) Then
                                 Me.OnProcessStatusUpdate(String.Format("Deleting scheduled task '{0}'", TaskName))
                                 Obj.DeleteTask(TaskName)
                              End If
                           End If
                        End If
                     Catch ex As Exception
                        ' Caught per row, so one failing task does not stop the rest, but the
                        ' overall result becomes False.
                        StatusOfCleanup = False
                        ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanScheduledTasks", TaskName, ex.Message)
                     End Try
                  Next
               End If
            End If
         ElseIf File.Exists(strSchedulerDB) Then
            ' A missing database holds no tasks; one that exists but cannot be opened is a failure.
            StatusOfCleanup = False
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanScheduledTasks", "Could not open the scheduler database " & strSchedulerDB)
         End If
      Catch ex As Exception
         StatusOfCleanup = False
         ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanScheduledTasks", ex.Message)
      Finally
         ' In this single-line If, the assignment after the colon also runs only when the
         ' connection was not closed.
         If soleConnectiontask.State <> ConnectionState.Closed Then soleConnectiontask.Close() : soleConnectiontask = Nothing
         ' Only the table is disposed; the dataset and adapter are just released.
         If taskTable IsNot Nothing Then taskTable.Dispose()
         taskTable = Nothing
         DataSetEvent = Nothing
         AdapterEvent = Nothing
      End Try

      Return StatusOfCleanup
   End Function

#End Region

#Region "Cleaning files"
   ''' <summary>
   ''' Does nothing unless CleanupWorkerFiles is set. It removes the domain-password stored credential named
   ''' after each profile, then deletes the configuration folder and the ProgramData folder.
   ''' </summary>
   Public Sub CleanTaskEntries()

      ' Without the worker-file flag, no credentials or folders are touched.
      If Me.m_CleanupSettings.CleanupWorkerFiles = False Then
         Exit Sub
      End If

      Try

         Me.OnProcessStatusUpdate("Deleting Report settings information...")
         ' For each profile name, a domain-password credential stored under that same name is
         ' deleted if present.
         Dim profileList As String() = Support.ProfileManagerBase.GetProfiles()

         For Each profile As String In profileList
            If StoredCredential.Exists(profile, StoredCredentialType.DomainPassword) Then
               StoredCredential.Delete(profile, StoredCredentialType.DomainPassword)
            End If
         Next

         Dim SrcuralkadPath, logPath As String
         SrcuralkadPath = Support.Common.RetrieveDataFromConfiguration()
         logPath = Support.Common.RetrieveDataFromInstallState("ProgramData")
         ' The error log is redirected to the ProgramData path only after the configuration folder
         ' was actually removed.
         Dim IsDeleted As Boolean = Me.DeleteFilesAndFolders(SrcuralkadPath)
         If IsDeleted Then
            ErrorLog.ActiveErrorLogWriter.ErrorLogPath = logPath
         End If

         Me.DeleteFilesAndFolders(logPath)

      Catch ex As Exception
         ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanTaskEntries", ex.Message)
      Finally
         ' Runs even on failure, so the process is left with the Desktop as its current directory
         ' rather than a folder that was just removed. In a home without a Desktop folder the
         ' current directory stays as it was.
         If Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.Desktop)) Then Environment.CurrentDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
      End Try
   End Sub

   ''' <summary>
   ''' Returns True only when the folder existed; otherwise the function ends without a Return and
   ''' yields False. It deletes the top-level files, then each subdirectory with its contents, then
   ''' the now-empty root. Exceptions are not caught here, so they reach the caller. ByRef is not
   ''' used to change the path.
   ''' </summary>
   Function DeleteFilesAndFolders(ByRef strPath As String) As Boolean
      If Directory.Exists(strPath) = True Then
         'FIRST delete files
         Dim strExisting_File As String
         For Each strExisting_File In Directory.GetFiles(strPath, "*.*") ' get all files under root folder
            File.Delete(strExisting_File)
         Next
         'Now delete the folders
         ' Get all directories under subdir folder
         For Each strJunk_subdir In Directory.GetDirectories(strPath, "*", System.IO.SearchOption.AllDirectories)
            ' AllDirectories lists nested folders too. For root\a\b the list is a, a\b; deleting a
            ' removes a\b, so the second entry fails this check and is skipped.
            If Directory.Exists(strJunk_subdir) Then
               For Each X As String In Directory.GetFiles(strJunk_subdir, "*", System.IO.SearchOption.AllDirectories)
                  File.Delete(X)
               Next
               ' The files inside were deleted first; the recursive delete then removes the folder
               ' tree.
               Directory.Delete(strJunk_subdir, True)
            End If
         Next
         If Directory.Exists(strPath) = True Then
            ' Non-recursive, because the root should be empty by this point.
            Directory.Delete(strPath, False)
         End If
         Return True
      End If

   End Function

#End Region

#Region " IProcessStatusUpdatable implementation "

   ''' <summary>
   ''' Set to this view in the constructor, so the view receives its own events.
   ''' </summary>
   Private WithEvents updatableObject As IProcessStatusUpdatable

   ''' <summary>
   ''' Raised on the caller's thread, which is the worker thread during cleanup.
   ''' </summary>
   Public Sub OnProcessStatusUpdate(ByVal statusText As String) Implements IProcessStatusUpdatable.OnProcessStatusUpdate
      'simply pass it on
      RaiseEvent ProcessStatusUpdate(Me, New ProcessStatusUpdateEventArgs(statusText))
   End Sub

   Public Sub OnProcessStatusUpdate(ByVal statusText As String, ByVal percentageCompleted As Integer) Implements IProcessStatusUpdatable.OnProcessStatusUpdate
      RaiseEvent ProcessStatusUpdate(Me, New ProcessStatusUpdateEventArgs(statusText, percentageCompleted))
   End Sub

   Public Event ProcessStatusUpdate(ByVal sender As Object, ByVal e As ProcessStatusUpdateEventArgs) Implements IProcessStatusUpdatable.ProcessStatusUpdate

   Private Sub UpdateStatus(ByVal sender As Object, ByVal e As ProcessStatusUpdateEventArgs) Handles updatableObject.ProcessStatusUpdate
      ' On the worker thread, the handler re-invokes itself on the UI thread through the blocking
      ' Invoke and returns; the controls are updated only on the UI thread.
      If Me.InvokeRequired Then
         Me.Invoke(New Action(Of Object, ProcessStatusUpdateEventArgs)(AddressOf UpdateStatus), sender, e)
         Return
      End If
      Me.CleanupProcessLabel.Text = e.StatusText
      Me.CleanupProcessLabel.Refresh()
      ' Both overloads set the bar from e.PercentageCompleted.
      Me.CleanupProgressBar.Value = e.PercentageCompleted
   End Sub

#End Region

   ''' <summary>
   ''' Opens the file with the Jet 4.0 OLE DB provider. It returns True only if Open succeeded and
   ''' swallows any exception. The ByRef connection is handed back even when Open fails, and the
   ''' caller closes it.
   ''' </summary>
   Public Function OpenOLEDBConnection(ByRef dbConnection As System.Data.OleDb.OleDbConnection, ByVal DataSource As String) As Boolean
      OpenOLEDBConnection = False
      Try
         dbConnection = New System.Data.OleDb.OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & DataSource)
         dbConnection.Open()
         OpenOLEDBConnection = True
      Catch ex As Exception
         OpenOLEDBConnection = False
      End Try
   End Function
End Class
End Namespace
