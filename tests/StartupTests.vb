Imports System.IO
Imports System.Threading
Imports Xunit

''' <summary>
''' The main program's start: its start-up steps, its licence check, and its main window joined to
''' the jobs. The window is made behind the licence check: it is not loaded, so its licence check
''' does not run.
''' </summary>
<Collection("MainProgram")>
Public Class StartupTests

    ''' <summary>Runs the code on a thread of its own, and fails when it hangs on a dialog.</summary>
    Private Shared Sub RunOnUiThread(ByVal code As Action)
        Dim failure As Exception = Nothing
        Dim worker As New Thread(Sub()
                                     Try
                                         code()
                                     Catch ex As Exception
                                         failure = ex
                                     End Try
                                 End Sub)
        worker.SetApartmentState(ApartmentState.STA)
        worker.IsBackground = True
        worker.Start()
        Assert.True(worker.Join(TimeSpan.FromMinutes(3)), "The code hung, most likely on a dialog.")
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    <Fact>
    Public Sub StartUpStepsLeaveTheErrorLogAndTheFixedDatabases()
        RunOnUiThread(Sub()
                          Dim strAppPath As String = EVRENOManager60.Support.Common.CurrentPath("")
                          Directory.CreateDirectory(strAppPath)
                          Reporting.StartupHelpers.InitializeErrorLog(Path.Combine(strAppPath, "EVRENOErrorLog.Log"))
                          Assert.Contains("ARK for Active Directory (EVRENO) v9.0", File.ReadAllText(Path.Combine(strAppPath, "EVRENOErrorLog.Log")))

                          ' Every component that the program creates through CreateObject is found.
                          Assert.True(Reporting.StartupHelpers.CheckRequiredDLLs())

                          Reporting.StartupHelpers.CheckMDACComponents()
                          Assert.False(File.Exists(Path.Combine(strAppPath, "test.ark")))

                          Reporting.StartupHelpers.InitializeADEnv()
                          For Each strName As String In New String() {"EVRENOMain.lst", "EVRENOEnum.ark", "EVRENOSettings.src", "EVRENOTmpScheduleInfo.ark", "EVRENOCustom.src", "EVRENOPermissionsRpt.src", "SavedFilters.src"}
                              Assert.True(File.Exists(Path.Combine(strAppPath, strName)), strName & " is missing")
                          Next
                          Assert.True(EVRENOManager60.Support.Common.TableExists(Path.Combine(strAppPath, "EVRENOSettings.src"), "tblScheduleMain"))
                          Assert.True(EVRENOManager60.Support.Common.TableExists(Path.Combine(strAppPath, "EVRENOEnum.ark"), "tblADEnum"))
                          Assert.True(Directory.Exists(Path.Combine(strAppPath, "Export")))
                          Assert.NotNull(Reporting.ReportConstants.gobjConnectionMGR)
                      End Sub)
    End Sub

    <Fact>
    Public Sub LicenceCheckFindsNoLicenceAndNoEvaluationTimeLeft()
        Assert.False(Reporting.StartupHelpers.CheckEval(False))
        Assert.True(Reporting.ReportConstants.gblnEvalExpired)
        Assert.True(Reporting.ReportConstants.gblnIsEvalVersion)
        Assert.Equal(Reporting.ReportConstants.FennodexEvalType.FennodexEvalTypeExpired, Reporting.ReportConstants.gFennodexEvalType)
        Assert.True(String.IsNullOrEmpty(Reporting.ReportConstants.gstrLicenseType))
    End Sub

    <Fact>
    Public Sub AboutScreenSaysThatNoLicenceWasFound()
        RunOnUiThread(Sub()
                          Reporting.StartupHelpers.CheckEval(False)
                          Using dlg As New Reporting.AboutDialog
                              dlg.Show()
                              Assert.StartsWith("Unable to retrieve license information", dlg.txtLicenseInfo.Text)
                          End Using
                      End Sub)
    End Sub
    ''' <summary>The Click handlers of a menu item, read from its event list.</summary>
    Private Shared Function ClickHandlers(ByVal item As ToolStripItem) As [Delegate]()
        Dim keyField = GetType(ToolStripItem).GetField("ClickEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        If keyField Is Nothing Then keyField = GetType(ToolStripItem).GetField("EventClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim events = CType(GetType(System.ComponentModel.Component).GetProperty("Events", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(item), System.ComponentModel.EventHandlerList)
        Dim handler As [Delegate] = events(keyField.GetValue(Nothing))
        If handler Is Nothing Then Return New [Delegate]() {}
        Return handler.GetInvocationList()
    End Function

    ''' <summary>The menu items of a menu that start something, with those of its submenus.</summary>
    Private Shared Function LeafItems(ByVal menu As ToolStripDropDownItem) As List(Of ToolStripMenuItem)
        Dim items As New List(Of ToolStripMenuItem)
        For Each item As ToolStripItem In menu.DropDownItems
            Dim menuItem = TryCast(item, ToolStripMenuItem)
            If menuItem Is Nothing Then Continue For
            If menuItem.HasDropDownItems Then
                items.AddRange(LeafItems(menuItem))
            Else
                items.Add(menuItem)
            End If
        Next
        Return items
    End Function

    ''' <summary>
    ''' Clicks the item and gives back the names of the forms that it opened (a message box by its
    ''' caption). A watcher closes each new form, so that a dialog returns to the handler as if the
    ''' user had closed it.
    ''' </summary>
    Private Shared Function FormsOpenedBy(ByVal item As ToolStripItem) As List(Of String)
        Dim opened As New List(Of String)
        Dim known As New List(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim watching As Boolean = True
        Dim watcher As New Thread(Sub()
                                      While watching
                                          Thread.Sleep(300)
                                          For Each frm As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                              If Not known.Contains(frm) AndAlso frm.IsHandleCreated Then
                                                  known.Add(frm)
                                                  opened.Add(If(frm.Name = "", frm.Text, frm.Name))
                                                  frm.BeginInvoke(New MethodInvoker(AddressOf frm.Close))
                                              End If
                                          Next
                                      End While
                                  End Sub)
        watcher.IsBackground = True
        watcher.Start()
        item.PerformClick()
        Application.DoEvents()
        watching = False
        watcher.Join()
        Return opened
    End Function

    <Fact>
    Public Sub EachMenuItemOfTheMainWindowReachesItsJob()
        ' The form that each job opens first, by its Name. The wizards that lock window updates
        ' (forest, permissions, custom, built-in security, saved search and Power Export) are not
        ' clicked: under the test host their LockWindowUpdate call fails, and the error loop of
        ' their ToggleFrames never ends. The items that are not listed act on the active report
        ' window, or on the main window itself.
        Dim expected As New Dictionary(Of String, String)
        For Each strItem As String In New String() {"mnuFileNewReport", "mnuFileNewInsightReport", "mnuCustomLDAPToolStripMenuItem", "mnuFileNewQuickReports", "mnuTerminalServicesReports", "mnuFileAccounts", "OptionsToolStripMenuItem", "objectreports", "insightreports", "CustomLDAPToolStripMenuItem", "ToolStripMenuItem1", "AccountSearchToolStripMenuItem", "NewTerminalServicesReports", "PowerSearchAccounts", "CustomLDAPQueries"}
            expected.Add(strItem, "frmConnectionManager")
        Next
        For Each strItem As String In New String() {"mnuBuiltinObjectReportsToolStripMenuItem", "BuiltinObjectReportsToolStripMenuItem", "BuiltinObjectReports"}
            expected.Add(strItem, "frmViewBuiltinObjectReport")
        Next
        For Each strItem As String In New String() {"mnuFileNewPowersearch", "NewSearchToolStripMenuItem", "ToolStripMenuItem3"}
            expected.Add(strItem, "frmPowerSearch")
        Next
        For Each strItem As String In New String() {"mnuCompareReports", "NewCompareReports"}
            expected.Add(strItem, "frmCompareRptSelection")
        Next
        For Each strItem As String In New String() {"mnuPowerExportScheduledTasks", "ScheduledTasks"}
            expected.Add(strItem, "frmSchedule")
        Next
        For Each strItem As String In New String() {"mnuFileNewConnectionMGR"}
            expected.Add(strItem, "frmDomainSelection")
        Next
        RunOnUiThread(Sub()
                          Reporting.StartupHelpers.InitializeADEnv()
                          Using frmMain As New Reporting.MainForm
                              Dim menus = New ToolStripDropDownItem() {frmMain.mnuFile, frmMain.mnuView, frmMain.ToolsMenuItem, frmMain.newreport, frmMain.powerexport, frmMain.Powersearch, frmMain.builtinreport, frmMain.customreportsmanagerbig}
                              Dim reached As New List(Of String)
                              For Each menu As ToolStripDropDownItem In menus
                                  For Each item As ToolStripMenuItem In LeafItems(menu)
                                      Dim handlers = ClickHandlers(item)
                                      Assert.True(handlers.Length = 1, item.Name & " has " & handlers.Length & " Click handlers")
                                      Assert.Equal(GetType(Reporting.MainForm), handlers(0).Method.DeclaringType)
                                      If expected.ContainsKey(item.Name) Then
                                          Assert.Contains(expected(item.Name), FormsOpenedBy(item))
                                          reached.Add(item.Name)
                                      End If
                                  Next
                              Next
                              Assert.Equal(expected.Count, reached.Count)
                          End Using
                      End Sub)
    End Sub

End Class
