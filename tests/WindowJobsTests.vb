Imports Xunit
Imports Reporting

''' <summary>
''' The report windows inside the main window: their column choice, and the compare window, each
''' reached as the main window's menus reach them after the licence check, against the AD and Jet
''' stand-ins.
''' </summary>
<Collection("DataFolder")>
Public Class WindowJobsTests
    Private Shared ReadOnly Server As String = Environment.GetEnvironmentVariable("EVR_LDAP_SERVER")

    ''' <summary>The program's main window, My.Forms.mdiEVRENO, shown as the start shows it.</summary>
    Friend Shared Function ShowMainWindow() As MainForm
        Dim objMyForms As Object = GetType(MainForm).Assembly.GetType("My.MyProject").GetProperty("Forms", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Dim frmMain As MainForm = objMyForms.MainForm
        frmMain.Show()
        Return frmMain
    End Function

    ''' <summary>Object Reports, Users › General, as mnuFileNewReport_Click opens it.</summary>
    Private Shared Function ShowUsersReport(ByVal strConnectionID As String) As ADReportsForm
        Dim objForm As New ADReportsForm
        objForm.CurrentDomainName = "corp.test"
        objForm.CurrentHostName = Server
        objForm.CurrentConnectionObjectID = strConnectionID
        objForm.ActionPaneNodeKey = "users|corp.test"
        objForm.Show()
        Application.DoEvents()
        Return objForm
    End Function

    Private Shared Function Columns(ByVal grid As DataGridView) As String()
        Return grid.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText).ToArray()
    End Function

    ''' <summary>
    ''' View › Add/Remove columns on Users › General: the user clears the list, ticks three
    ''' columns, keeps "Save settings" ticked and presses OK. The report shows just those columns,
    ''' and the next window of the report opens with them.
    ''' </summary>
    <Fact>
    Public Sub AddRemoveColumnsAppliesTheTickedColumnsAndKeepsThem()
        Dim strConnectionID As String = MoreReportJobsTests.StartBehindLicenceCheck()
        Dim strChosen() As String = {"Object Name", "First Name", "E-mail"}
        ReportFunctions.Zap("[tblCustomView]", EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"), "[ReportID] = 'UserReport1'")
        Dim frmMain As MainForm = ShowMainWindow()
        Using objForm As ADReportsForm = ShowUsersReport(strConnectionID)
            Assert.True(Columns(objForm.grdReportData).Length > 3)
            Dim objTimer As New Timer With {.Interval = 200}
            AddHandler objTimer.Tick, Sub()
                                          Dim frmView As EVRENO.frmCustomView = Application.OpenForms.OfType(Of EVRENO.frmCustomView)().FirstOrDefault()
                                          If frmView Is Nothing OrElse frmView.LstFields.Items.Count = 0 Then Exit Sub
                                          objTimer.Stop()
                                          frmView.CmdClearAll.PerformClick()
                                          For Each strField As String In strChosen
                                              frmView.LstFields.SetItemChecked(frmView.LstFields.Items.IndexOf(strField), True)
                                          Next
                                          frmView.SaveSettingsCheckBox.Checked = True
                                          frmView.CmdOk.PerformClick()
                                      End Sub
            objTimer.Start()
            frmMain.ExitMenuItem.PerformClick()
            objTimer.Dispose()
            Assert.Equal(strChosen, Columns(objForm.grdReportData))
        End Using
        Using objForm As ADReportsForm = ShowUsersReport(strConnectionID)
            Assert.Equal(strChosen, Columns(objForm.grdReportData))
        End Using
    End Sub

    ''' <summary>
    ''' File › Export of an object report, the save dialog cancelled, and the report window closed:
    ''' the next report window still opens inside the main window, with its rows.
    ''' </summary>
    <Fact>
    Public Sub ReportWindowOpensAfterAnExportAndTheCloseOfItsWindow()
        Dim strConnectionID As String = MoreReportJobsTests.StartBehindLicenceCheck()
        Dim frmMain As MainForm = ShowMainWindow()
        Dim objForm As ADReportsForm = ShowUsersReport(strConnectionID)
        Dim blnAsked As Boolean
        Dim objTimer As New Timer With {.Interval = 200}
        AddHandler objTimer.Tick, Sub()
                                      For Each frmOpen As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                          If frmOpen.Text.StartsWith("Export ") Then
                                              blnAsked = True
                                              frmOpen.Close()
                                          End If
                                      Next
                                  End Sub
        objTimer.Start()
        frmMain.mnuFileExport.PerformClick()
        objTimer.Dispose()
        Assert.True(blnAsked)
        objForm.Close()
        Application.DoEvents()
        Using objNext As ADReportsForm = ShowUsersReport(strConnectionID)
            Assert.Contains(objNext, frmMain.MdiChildren)
            Assert.Equal(5, objNext.grdReportData.RowCount)
        End Using
        Application.DoEvents()
        Assert.True(frmMain.Visible)
    End Sub

End Class
