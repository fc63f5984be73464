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

    ''' <summary>
    ''' Shows the window and handles its messages until the window manager has activated it, as
    ''' the user sees it: a window that fills itself on Activated is then filled.
    ''' </summary>
    Friend Shared Sub ShowActivated(ByVal objForm As Form)
        Dim blnActivated As Boolean = False
        AddHandler objForm.Activated, Sub() blnActivated = True
        objForm.Show()
        Dim dtmEnd As Date = Now.AddSeconds(30)
        While Not blnActivated AndAlso Now < dtmEnd
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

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
    ''' The window of custom LDAP queries, as NewQuickReport opens it, with its domain's folder
    ''' selected: the DNS name that Connect As hands it names the folder.
    ''' </summary>
    <Fact>
    Public Sub CustomQueriesWindowTakesTheDnsNameOnItsDomainFolder()
        Dim strConnectionID As String = MoreReportJobsTests.StartBehindLicenceCheck()
        ShowMainWindow()
        Using objForm As New EVRENO.frmQuickReports
            objForm.CurrentConnectionObjectID = strConnectionID
            objForm.CurrentDomainName = "corp.test"
            objForm.CurrentHostName = Server
            objForm.ShowCustomQueriesOnly = True
            objForm.Show()
            Assert.Equal("folder", objForm.tvwEnterprise.SelectedNode.ImageKey)
            objForm.SetDNSNameforSelectedDomain = "corp.test"
            Assert.StartsWith("corp.test (", objForm.tvwEnterprise.SelectedNode.Text)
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

    ''' <summary>
    ''' Answers the dialogs of an export and of Compare Reports as the user does: the save dialog
    ''' gets the file and its type, the report selection the two reports. Returns the running timer.
    ''' </summary>
    Private Shared Function AnswerDialogs(ByVal strFile As String, Optional ByVal strBase As String = "", Optional ByVal strCompare As String = "") As Timer
        Dim objTimer As New Timer With {.Interval = 200}
        AddHandler objTimer.Tick, Sub()
                                      For Each frmOpen As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToArray()
                                          Dim frmSelection As EVRENO.frmCompareRptSelection = TryCast(frmOpen, EVRENO.frmCompareRptSelection)
                                          If frmSelection IsNot Nothing Then
                                              frmSelection.BaseFileTextBox.Text = strBase
                                              frmSelection.CompareFileTextBox.Text = strCompare
                                              frmSelection.OkButton.PerformClick()
                                          ElseIf frmOpen.Text.StartsWith("Export ") Then
                                              Dim lstBoxes = frmOpen.Controls.OfType(Of ComboBox).Where(Function(c) c.GetType() Is GetType(ComboBox)).ToList()
                                              Dim objType As ComboBox = lstBoxes.First(Function(c) c.Text.Contains("(*."))
                                              objType.SelectedIndex = objType.FindString(IO.Path.GetExtension(strFile).Substring(1).ToUpper())
                                              lstBoxes.First(Function(c) c IsNot objType).Text = strFile
                                              frmOpen.Controls.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
                                          End If
                                      Next
                                  End Sub
        objTimer.Start()
        Return objTimer
    End Function

    ''' <summary>
    ''' Compare Reports on two CSV exports of Users › General (File › Export), taken before and
    ''' after a change of Bob Baker's description in the directory: the comparison shows his row as
    ''' Modified, and the compare window's Export writes the comparison's rows to the HTML file
    ''' named in the save dialog, his row in blue.
    ''' </summary>
    <Fact>
    Public Sub ComparisonOfTwoExportsExportsItsRowsColouredByChangeType()
        Dim strConnectionID As String = MoreReportJobsTests.StartBehindLicenceCheck()
        Dim frmMain As MainForm = ShowMainWindow()
        Dim strFiles() As String = {"before.csv", "after.csv", "changes.html"}.Select(Function(f) IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & "-" & f)).ToArray()
        Dim objBob As New DirectoryServices.DirectoryEntry("LDAP://" & Server & "/CN=Bob Baker,OU=Engineering,DC=corp,DC=test", "CN=Administrator,CN=Users,DC=corp,DC=test", "Passw0rd!", DirectoryServices.AuthenticationTypes.None)
        Dim strDescription As String = CStr(objBob.Properties("description").Value)
        Try
            For intExport As Integer = 0 To 1
                If intExport = 1 Then
                    objBob.Properties("description").Value = strDescription & " (moved)"
                    objBob.CommitChanges()
                End If
                ' The report collected anew (Refresh), then File › Export.
                Using objForm As ADReportsForm = ShowUsersReport(strConnectionID), objTimer As Timer = AnswerDialogs(strFiles(intExport))
                    objForm.CollectData(True)
                    frmMain.mnuFileExport.PerformClick()
                End Using
            Next
            Using objTimer As Timer = AnswerDialogs(strFiles(2), strFiles(0), strFiles(1))
                frmMain.QuitMenuItem.PerformClick()
                Dim frmCompare As EVRENO.frmCompareReports = frmMain.MdiChildren.OfType(Of EVRENO.frmCompareReports)().Single()
                Assert.Contains("Modified [Description]|Bob Baker", frmCompare.grdReportData.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).FormattedValue) & "|" & CStr(r.Cells(1).FormattedValue)))
                frmCompare.Export.PerformClick()
                frmCompare.Close()
            End Using
            Assert.Contains("<font color=Blue>Bob Baker</font>", IO.File.ReadAllText(strFiles(2)))
        Finally
            objBob.Properties("description").Value = strDescription
            objBob.CommitChanges()
            For Each strFile As String In strFiles
                IO.File.Delete(strFile)
            Next
        End Try
    End Sub

    ''' <summary>
    ''' Find in a report: "sales" in a row whose second cell is empty finds one cell, the first;
    ''' the empty cell is neither counted nor highlighted.
    ''' </summary>
    <Fact>
    Public Sub FindInAReportCountsOnlyTheCellsThatMatch()
        Using frmReport As New Form, grid As New DataGridView With {.AllowUserToAddRows = False, .ColumnCount = 2}
            frmReport.Controls.Add(grid)
            frmReport.Show()
            grid.Rows.Add("Sales", Nothing)
            Dim strMessage As String = Nothing
            Using objUser As New Timer With {.Interval = 200}
                AddHandler objUser.Tick,
                    Sub()
                        Dim frmTop As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible)
                        If frmTop Is Nothing OrElse frmTop.GetType().Name <> "MessageBoxForm" Then Return
                        objUser.Stop()
                        strMessage = MoreReportJobsTests.MessageText(frmTop)
                        frmTop.Controls.OfType(Of Button).First().PerformClick()
                    End Sub
                objUser.Start()
                Call New ReportSearcher().FindDataInReport(grid, "sales")
            End Using
            Assert.StartsWith("1 occurrence(s) of ""sales"" found.", strMessage)
            Assert.NotEqual(ReportConstants.CELL_HIGHLIGHT_BACK_COLOR, grid.Rows(0).Cells(1).Style.BackColor)
        End Using
    End Sub

    ''' <summary>
    ''' Add/Remove columns opened with saved columns of which only the last is still offered by
    ''' the report: that column leads the list, ticked, and the report's other columns follow.
    ''' </summary>
    <Fact>
    Public Sub AddRemoveColumnsTicksASavedColumnThatFollowsColumnsNoLongerOffered()
        Dim objInfo As New EVRENO.CustomSelectionInfo
        objInfo.DefaultFieldList = New Object() {"Object Name", "First Name", "E-mail"}
        objInfo.SelectedFieldList = New Object() {"Fax", "Pager", "Office", "E-mail"}
        Using frmView As New EVRENO.frmCustomView
            frmView.CustomViewSelectionInfo = objInfo
            ShowActivated(frmView)
            Assert.Equal(New String() {"E-mail", "Object Name", "First Name"}, frmView.LstFields.Items.Cast(Of Object)().Select(Function(o) o.ToString()).ToArray())
            Assert.Equal(New String() {"E-mail"}, frmView.LstFields.CheckedItems.Cast(Of Object)().Select(Function(o) o.ToString()).ToArray())
        End Using
    End Sub

    ''' <summary>
    ''' The compare window colours the cells of the fields that its "Modified [..]" label names,
    ''' one or several, and no column whose name is only part of a named field.
    ''' </summary>
    <Fact>
    Public Sub ComparisonColoursTheModifiedFieldsItNames()
        Dim objTable As New DataTable
        For Each strColumn As String In {"Change Type", "Title", "Job Title", "Phone"}
            objTable.Columns.Add(strColumn)
        Next
        objTable.Rows.Add("Modified [Job Title]", "a", "b", "c")
        objTable.Rows.Add("Modified [Title], [Phone]", "a", "b", "c")
        Using frmCompare As New EVRENO.frmCompareReports
            frmCompare.grdReportData.DataSource = objTable
            Dim arrPink = frmCompare.grdReportData.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join(",", r.Cells.Cast(Of DataGridViewCell)().Where(Function(c) c.Style.BackColor = Drawing.Color.Pink).Select(Function(c) c.OwningColumn.HeaderText))).ToArray()
            Assert.Equal(New String() {"Job Title", "Title,Phone"}, arrPink)
        End Using
    End Sub

End Class
