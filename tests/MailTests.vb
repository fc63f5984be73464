Imports Xunit
Imports Reporting

''' <summary>
''' E-mail of the active report (mnuFileEmail), as EmailActiveReport has the report window mail it
''' after the licence check: the E-mail window's recipient picker and a format that the renderer
''' refuses.
''' </summary>
<Collection("DataFolder")>
Public Class MailTests

    ''' <summary>
    ''' Opens the AD Summary window's Organizational Units report on the test domain and e-mails
    ''' it; onTick acts on the open windows while the E-mail window waits on the user, and
    ''' afterwards, if given, acts on the report window once E-mail has returned to it.
    ''' </summary>
    Friend Shared Sub EmailTheReport(ByVal onTick As Action(Of Form), Optional ByVal afterwards As Action(Of EVRENO.frmADSummary) = Nothing)
        MoreReportJobsTests.StartBehindLicenceCheck()
        WhileEmailWindowWaits(onTick, Sub()
                                          Using objForm As EVRENO.frmADSummary = ToolJobsTests.ShowADSummaryOfTheLastConnection()
                                              objForm.ObjectTree.SelectedNode = objForm.ObjectTree.Nodes(0).Nodes("organizationalunit")
                                              Application.DoEvents()
                                              objForm.ExportOrEmailCurrentReport("email")
                                              If afterwards IsNot Nothing Then afterwards(objForm)
                                          End Using
                                      End Sub)
    End Sub

    ''' <summary>
    ''' Fills the E-mail window as the user does: the recipient, the mail stand-in on this machine as
    ''' the SMTP server, the sender and the subject.
    ''' </summary>
    Friend Shared Sub FillEmailWindow(ByVal objOpen As Form, ByVal strTo As String, ByVal strSubject As String)
        objOpen.Controls.Find("txtToAddress", True)(0).Text = strTo
        objOpen.Controls.Find("txtSMTPServerName", True)(0).Text = "127.0.0.1"
        objOpen.Controls.Find("txtFromAddress", True)(0).Text = "admin@corp.test"
        objOpen.Controls.Find("txtEmailSubject", True)(0).Text = strSubject
    End Sub

    ''' <summary>Runs run while onTick acts, every 200 ms, on each open window that the user sees.</summary>
    Private Shared Sub WhileEmailWindowWaits(ByVal onTick As Action(Of Form), ByVal run As Action)
        Using objTimer As New Timer With {.Interval = 200}
            AddHandler objTimer.Tick, Sub()
                                          For Each objOpen As Form In Application.OpenForms.Cast(Of Form).ToList()
                                              ' The E-mail window is acted on once Activated has filled its fields (the subject
                                              ' and the format among them); until then the window manager may activate it later.
                                              If objOpen.Name = "E_MailWindow" AndAlso objOpen.Controls.Find("txtEmailSubject", True)(0).Text = "" Then Continue For
                                              If objOpen.Visible Then onTick(objOpen)
                                          Next
                                      End Sub
            objTimer.Start()
            run()
        End Using
    End Sub

    ''' <summary>
    ''' The E-mail window's To button opens the address book on the report's domain: its lists of
    ''' users, groups and contacts hold the test domain's, and To adds each chosen one to the To box.
    ''' The two chosen there and a name typed and resolved by Check Names receive the report.
    ''' </summary>
    <Fact>
    Public Sub AddressBookListsTheDomainAndItsChosenReceiveTheReport()
        Dim dicLists As New Dictionary(Of String, List(Of String))
        Dim strTo As String = Nothing
        Dim strSubject As String = "OU summary " & Guid.NewGuid().ToString("N")
        Dim intStep As Integer = 0
        EmailTheReport(Sub(objOpen)
                           If objOpen.Name = "E_MailWindow" AndAlso intStep = 0 Then
                               intStep = 1
                               objOpen.BeginInvoke(New Action(AddressOf CType(objOpen.Controls.Find("cmdAddressBook", True)(0), Button).PerformClick))
                           ElseIf objOpen.Name = "FindNamesDialog" AndAlso intStep = 1 Then
                               intStep = 2
                               Dim cboFind As ComboBox = CType(objOpen.Controls.Find("cboFindNamesin", True)(0), ComboBox)
                               Dim lvwFound As ListView = CType(objOpen.Controls.Find("lvwRecipients", True)(0), ListView)
                               For Each strList As String In New String() {"All Groups", "All Contacts", "All Users"}
                                   cboFind.SelectedItem = strList
                                   CType(objOpen.Controls.Find("cmdFind", True)(0), Button).PerformClick()
                                   dicLists(strList) = lvwFound.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToList()
                               Next
                               For Each strName As String In New String() {"Alice Archer", "Bob Baker"}
                                   lvwFound.SelectedItems.Clear()
                                   lvwFound.Items.Cast(Of ListViewItem).First(Function(i) i.Text = strName).Selected = True
                                   CType(objOpen.Controls.Find("cmdTo", True)(0), Button).PerformClick()
                               Next
                               objOpen.Close()
                           ElseIf objOpen.Name = "E_MailWindow" AndAlso intStep = 2 Then
                               intStep = 3
                               Dim txtTo As Control = objOpen.Controls.Find("txtToAddress", True)(0)
                               txtTo.Text &= "; Car"
                               CType(objOpen.Controls.Find("ToolStrip1", True)(0), ToolStrip).Items(0).PerformClick()
                               strTo = txtTo.Text
                               objOpen.Controls.Find("txtSMTPServerName", True)(0).Text = "127.0.0.1"
                               objOpen.Controls.Find("txtFromAddress", True)(0).Text = "admin@corp.test"
                               objOpen.Controls.Find("txtEmailSubject", True)(0).Text = strSubject
                               CType(objOpen.Controls.Find("cmdSend", True)(0), Button).PerformClick()
                               ' Where Send fails, the E-mail window stays open.
                               objOpen.Close()
                           End If
                       End Sub)
        Assert.Equal(New String() {"Alice Archer", "Bob Baker", "Carol Chen"}, dicLists("All Users").OrderBy(Function(s) s).ToArray())
        Assert.Equal(New String() {"Sales Team"}, dicLists("All Groups").ToArray())
        Assert.Equal(New String() {"Paula Partner", "Victor Vendor"}, dicLists("All Contacts").OrderBy(Function(s) s).ToArray())
        Assert.Equal("Alice Archer;Bob Baker;Carol Chen", strTo)
        Dim message As String = IO.Directory.GetFiles(Environment.GetEnvironmentVariable("EVR_SMTP_MAIL")).Select(AddressOf IO.File.ReadAllText).Single(Function(text) text.Contains(strSubject))
        Assert.Contains("To: alice@corp.test, bob@corp.test, carol@corp.test", message)
        Assert.Contains("attachment; filename=", message)
    End Sub

    ''' <summary>A report that the E-mail window sends is reported to its caller as sent.</summary>
    <Fact>
    Public Sub SentReportIsReportedAsSent()
        Dim strStore As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".mdb")
        Dim strSubject As String = "Mail list " & Guid.NewGuid().ToString("N")
        Dim blnSent As Boolean
        Dim intStep As Integer = 0
        MoreReportJobsTests.StartBehindLicenceCheck()
        Assert.True(ReportFunctions.CreateMDB(strStore))
        Dim objConnection As Object = CreateObject("ADODB.Connection")
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strStore)
        objConnection.Execute("CREATE TABLE [tblMail] ([Name] Text(50))")
        objConnection.Execute("INSERT INTO [tblMail] ([Name]) VALUES ('Alice Archer')")
        objConnection.Close()
        WhileEmailWindowWaits(Sub(objOpen)
                                  If objOpen.Name <> "E_MailWindow" OrElse intStep <> 0 Then Exit Sub
                                  intStep = 1
                                  FillEmailWindow(objOpen, "alice@corp.test", strSubject)
                                  CType(objOpen.Controls.Find("cmdSend", True)(0), Button).PerformClick()
                                  objOpen.Close()
                              End Sub,
                              Sub() blnSent = ReportFunctions.ShowNewEmailDialog("Mail list", "corp.test(DC01)", "SELECT * FROM [tblMail]", strStore, True))
        IO.File.Delete(strStore)
        Assert.Contains(IO.Directory.GetFiles(Environment.GetEnvironmentVariable("EVR_SMTP_MAIL")).Select(AddressOf IO.File.ReadAllText), Function(text) text.Contains(strSubject))
        Assert.True(blnSent)
    End Sub

    ''' <summary>
    ''' A To box that ends with the separator, as typed or left by the address book, still sends
    ''' the report.
    ''' </summary>
    <Fact>
    Public Sub ToBoxEndingWithTheSeparatorSendsTheReport()
        Dim strSubject As String = "OU summary " & Guid.NewGuid().ToString("N")
        Dim intStep As Integer = 0
        EmailTheReport(Sub(objOpen)
                           If objOpen.Name = "E_MailWindow" AndAlso intStep = 0 Then
                               intStep = 1
                               FillEmailWindow(objOpen, "alice@corp.test;", strSubject)
                               CType(objOpen.Controls.Find("cmdSend", True)(0), Button).PerformClick()
                               objOpen.Close()
                           ElseIf objOpen.GetType().Name = "MessageBoxForm" Then
                               objOpen.Close()
                           End If
                       End Sub)
        Dim message As String = IO.Directory.GetFiles(Environment.GetEnvironmentVariable("EVR_SMTP_MAIL")).Select(AddressOf IO.File.ReadAllText).Single(Function(text) text.Contains(strSubject))
        Assert.Contains("To: alice@corp.test", message)
    End Sub

    ''' <summary>
    ''' A format that the renderer refuses (PDF): Send ends in the program's message that the
    ''' attachment is missing, the E-mail window stays for another try, and once it is closed the
    ''' report window can e-mail again.
    ''' </summary>
    <Fact>
    Public Sub RefusedFormatEndsInTheProgramsMessage()
        Dim strMessage As String = Nothing
        Dim intStep As Integer = 0
        EmailTheReport(Sub(objOpen)
                           If objOpen.Name = "E_MailWindow" AndAlso intStep = 0 Then
                               intStep = 1
                               objOpen.Controls.Find("txtToAddress", True)(0).Text = "alice@corp.test"
                               objOpen.Controls.Find("txtSMTPServerName", True)(0).Text = "127.0.0.1"
                               objOpen.Controls.Find("txtFromAddress", True)(0).Text = "admin@corp.test"
                               CType(objOpen.Controls.Find("cboExportFormat", True)(0), ComboBox).SelectedItem = "PDF"
                               objOpen.BeginInvoke(New Action(AddressOf CType(objOpen.Controls.Find("cmdSend", True)(0), Button).PerformClick))
                           ElseIf objOpen.GetType().Name = "MessageBoxForm" AndAlso intStep = 1 Then
                               intStep = 2
                               strMessage = objOpen.Text & ": " & MoreReportJobsTests.MessageText(objOpen)
                               objOpen.Close()
                           ElseIf objOpen.Name = "E_MailWindow" AndAlso (intStep = 2 OrElse intStep = 4) Then
                               intStep += 1
                               objOpen.Close()
                           End If
                       End Sub,
                       Sub(objReport)
                           ' Back in the report window, the user can open the E-mail window again.
                           Assert.Equal(3, intStep)
                           intStep = 4
                           objReport.ExportOrEmailCurrentReport("email")
                           Assert.Equal(5, intStep)
                       End Sub)
        Assert.StartsWith("E-mail: Could not find file", strMessage)
        Assert.EndsWith("Organizational Units - General Summary.PDF""", strMessage)
    End Sub
End Class
