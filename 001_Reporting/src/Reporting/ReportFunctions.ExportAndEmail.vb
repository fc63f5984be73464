' Builds the account search summary in a rich text box and passes reports built from one or more
' database files to an external export dialog or e-mail dialog. The export and e-mail methods
' prepare their input the same way. They replace ':', '/' and '=' in the report name with '-', and
' take the allowed unit count from the global units setting. Compare reports also pass a colour
' map keyed by change type. The e-mail methods read the SMTP server and sender from the settings
' XML before the dialog opens, and write them back only after a successful send that changed
' either one.
Imports EVRENOManager60.Support

Namespace Reporting
Partial Friend Module ReportFunctions

    ''' <summary>
    ''' Initializes the rich text box for account search.
    ''' </summary>
    ''' <param name="FinalSettings">AccountSearchSettings object.</param>
    ''' <param name="rtxtSummary">RichTextbox object.</param>
    ''' <param name="strSearchDescription">Search description.</param>
    ''' <remarks>This procedure is to initialize rich text box in the account search</remarks>
    Public Sub InitializeRichTextBoxForAccountSearch(ByVal FinalSettings As EVRENO.AccountSearchSettings, ByRef rtxtSummary As RichTextBox, Optional ByRef strSearchDescription As String = Nothing)
        ' Any exception shows its message in a box and ends the method, so the summary keeps
        ' whatever text was already appended before the failure.
        Try
            Dim strFilterName As String = Nothing
            Dim intCnt As Integer = 0

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            With rtxtSummary
                ' Each label comes from AppendBoldLabel, which is given this same box. Its return
                ' value is joined with the setting value and appended as one line, followed by a
                ' blank line.
                .AppendText(Space(1) & AppendBoldLabel("Domain name: ", rtxtSummary) & FinalSettings.strDomainName & vbCrLf)
                .AppendText(vbCrLf)
                .AppendText(Space(1) & AppendBoldLabel("Domain controller name: ", rtxtSummary) & FinalSettings.strDCName & vbCrLf)
                .AppendText(vbCrLf)
                ' A null or empty user name falls back to My.User.Name, the account the process
                ' runs under.
                If Not String.IsNullOrEmpty(FinalSettings.strUserName) Then
                    .AppendText(Space(1) & AppendBoldLabel("User name: ", rtxtSummary) & FinalSettings.strUserName & vbCrLf)
                Else
                    .AppendText(Space(1) & AppendBoldLabel("User name: ", rtxtSummary) & My.User.Name & vbCrLf)
                End If
                .AppendText(vbCrLf)
                .AppendText(Space(1) & AppendBoldLabel("Object to search: ", rtxtSummary) & FinalSettings.SelectedAccount.ToString & vbCrLf)
                .AppendText(vbCrLf)
                .AppendText(Space(1) & AppendBoldLabel("Applied Filter(s): ", rtxtSummary) & vbCrLf & vbCrLf)
                If FinalSettings.CurrentFilterList.Count > 0 Then
                    ' Each filter is a string array read at indexes 0 to 2, so an array with fewer
                    ' than three elements throws and ends up in the Catch. A Nothing third element
                    ' compares equal to String.Empty in VB, so it is treated as missing. For
                    ' example, {"Name", "is not empty", ""} prints " Name is not empty".
                    For Each item() As String In FinalSettings.CurrentFilterList
                        If item(2) = String.Empty Then
                            .AppendText(Space(1) & item(0) & Space(1) & item(1) & vbCrLf & vbCrLf)
                        Else
                            .AppendText(Space(1) & item(0) & Space(1) & item(1) & Space(1) & item(2) & vbCrLf & vbCrLf)
                        End If
                    Next
                Else
                    ' Unlike the filter lines, this text has no leading space and no trailing line
                    ' breaks.
                    .AppendText("Filter not applied.")
                End If
                ' Puts the caret back at the start of the text.
                .SelectionStart = 0
            End With
            System.Windows.Forms.Cursor.Current = Cursors.Default
            FinalSettings = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
            FinalSettings = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Exports a report from a database file through the report viewer's export dialog. Returns
    ''' True only when the interactive report object was created and the export finished. Any
    ''' exception is logged and gives False. Compare reports are exported with change-type
    ''' highlighting of the query's rows.
    ''' </summary>
    Public Function ShowExportViewer(ByVal strQuery As String, ByVal iReportViewerShowType As ReportConstants.ExportOrViewAction, ByVal MDBFileName As String, ByVal strReportName As String, ByVal strReportSource As String, Optional ByVal strReportDescription As String = "", Optional ByVal IsCompareRprt As Boolean = False) As Boolean
        ' These are declared outside the Try so the Finally block can clear them whether or not
        ' the export succeeded.
        Dim xMain As Pelvera.ReportServices.Main = Nothing
        Dim ReportHeaderList As Dictionary(Of String, String) = Nothing
        Dim ReportInteractive As Object = Nothing
        Dim IsReportShown As Boolean = False
        Dim ComapareOptions As Dictionary(Of String, String) = Nothing
        Try
            Dim lngMaxAllowedUnits As Long
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ReportHeaderList = New Dictionary(Of String, String)
            ' For example, "Users: a/b=c" becomes "Users- a-b-c".
            strReportName = strReportName.Replace(":", "-")
            strReportName = strReportName.Replace("/", "-")
            strReportName = strReportName.Replace("=", "-")
            With ReportHeaderList
                ' The two keys are fixed, so Add cannot hit a duplicate. "Description" is added
                ' only when one was supplied.
                .Add("Report Name", strReportName)
                .Add("Source", strReportSource)
            End With
            If Not String.IsNullOrEmpty(strReportDescription) Then
                ReportHeaderList.Add("Description", strReportDescription)
            End If
            If IsCompareRprt Then
                ' The colour map is built only for compare reports. Its keys are matched against
                ' the values of the "Change Type" column when it is passed on below.
                ComapareOptions = New Dictionary(Of String, String)
                With ComapareOptions
                    .Add("Added", "Green")
                    .Add("Deleted", "Red")
                    .Add("Modified", "Blue")
                End With
            End If

            ' "Unlimited" is matched without regard to case and becomes -1. Any other value goes
            ' through CLng, which throws on non-numeric text; the Catch logs that and returns
            ' False.
            If String.Equals(ReportConstants.gstrTotalNumberOfUnits, "Unlimited", StringComparison.InvariantCultureIgnoreCase) Then
                lngMaxAllowedUnits = -1
            Else
                lngMaxAllowedUnits = CLng(ReportConstants.gstrTotalNumberOfUnits)
            End If

            ' Only the ShowExportDialog action does any work. Every other action returns False
            ' without logging.
            If iReportViewerShowType = ReportConstants.ExportOrViewAction.ShowExportDialog Then
                ' ReportInteractive is Nothing before this call and is tested right after it. If
                ' it is still Nothing, nothing is exported and the result stays False. The
                ' timestamp uses the invariant culture, so its format does not depend on the
                ' user's regional settings.
                xMain = New Pelvera.ReportServices.Main("ARK for Active Directory", "EVRENO", "9.0", Common.CurrentPath(""), Common.CurrentPath("EVRENOErrorLog.Log"), ReportConstants.gblnIsEvalVersion, strReportName, Date.Now.ToString(System.Globalization.CultureInfo.InvariantCulture), ReportInteractive, ReportHeaderList, lngMaxAllowedUnits, "HTML", False, 0, ReportConstants.gstrLicenseType)
                If Not ReportInteractive Is Nothing Then
                    If IsCompareRprt Then
                        ' Rows are coloured by the "Change Type" column: Added green, Deleted
                        ' red, Modified blue.
                        xMain.ExportReportsInteractivewithMDB(ReportInteractive, MDBFileName, strQuery, True, ComapareOptions, "Change Type")
                    Else
                        xMain.ExportReportsInteractivewithMDB(ReportInteractive, MDBFileName, strQuery, False)
                    End If
                    ' The export is ended once, after the query rows have been passed, and only
                    ' then is the result set to True.
                    xMain.EndCustomExportprocess(ReportInteractive)
                    IsReportShown = True
                End If
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog("mFunctions", "ShowExportViewer", ex.Message, 0, "", "")
            IsReportShown = False
        Finally
            ' Clears the references in every path, including after an exception.
            If Not xMain Is Nothing Then xMain = Nothing
            If Not ReportInteractive Is Nothing Then ReportInteractive = Nothing
            If Not ComapareOptions Is Nothing Then ComapareOptions = Nothing
        End Try
        Return IsReportShown
    End Function
    ''' <summary>
    ''' Works like ShowExportViewer but takes several database files and has no compare option.
    ''' MDBFileName is late-bound and iterated with For Each as strings, so it must be an enumerable
    ''' of strings. Each file is exported with the same query, then the export is ended once. An
    ''' empty collection still ends the export and returns True.
    ''' </summary>
    Public Function ShowExportViewerEx(ByVal strQuery As String, ByVal iReportViewerShowType As ReportConstants.ExportOrViewAction, ByVal MDBFileName As Object, ByVal strReportName As String, ByVal strReportSource As String, Optional ByVal strReportDescription As String = "") As Boolean
        Dim xMain As Pelvera.ReportServices.Main = Nothing
        Dim ReportHeaderList As Dictionary(Of String, String) = Nothing
        Dim ReportInteractive As Object = Nothing
        Dim IsReportShown As Boolean = False
        Try
            Dim lngMaxAllowedUnits As Long
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ReportHeaderList = New Dictionary(Of String, String)
            strReportName = strReportName.Replace(":", "-")
            strReportName = strReportName.Replace("/", "-")
            strReportName = strReportName.Replace("=", "-")
            With ReportHeaderList
                .Add("Report Name", strReportName)
                .Add("Source", strReportSource)
            End With
            If Not String.IsNullOrEmpty(strReportDescription) Then
                ReportHeaderList.Add("Description", strReportDescription)
            End If
            If String.Equals(ReportConstants.gstrTotalNumberOfUnits, "Unlimited", StringComparison.InvariantCultureIgnoreCase) Then
                lngMaxAllowedUnits = -1
            Else
                lngMaxAllowedUnits = CLng(ReportConstants.gstrTotalNumberOfUnits)
            End If

            If iReportViewerShowType = ReportConstants.ExportOrViewAction.ShowExportDialog Then
                xMain = New Pelvera.ReportServices.Main("ARK for Active Directory", "EVRENO", "9.0", Common.CurrentPath(""), Common.CurrentPath("EVRENOErrorLog.Log"), ReportConstants.gblnIsEvalVersion, strReportName, Date.Now.ToString(System.Globalization.CultureInfo.InvariantCulture), ReportInteractive, ReportHeaderList, lngMaxAllowedUnits, "HTML", False, 0, ReportConstants.gstrLicenseType)
                If Not ReportInteractive Is Nothing Then
                    For Each FileName As String In MDBFileName
                        xMain.ExportReportsInteractivewithMDB(ReportInteractive, FileName, strQuery, False)
                    Next
                    xMain.EndCustomExportprocess(ReportInteractive)
                    IsReportShown = True
                End If
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog("mFunctions", "ShowExportViewer", ex.Message, 0, "", "")
            IsReportShown = False
        Finally
            If Not xMain Is Nothing Then xMain = Nothing
            If Not ReportInteractive Is Nothing Then ReportInteractive = Nothing
        End Try
        Return IsReportShown
    End Function

    ''' <summary>
    ''' Shows the e-mail dialog for a report built from one database file. If the send succeeds with
    ''' a different server or sender, those are saved as the new defaults. When IsInteractiveMode is
    ''' False, nothing is shown or sent. Returns True only when the report was sent.
    ''' </summary>
    Public Function ShowNewEmailDialog(ByVal ReportName As String, ByVal ServerName As String, ByRef strExportQuery As String, ByVal strMDBFileName As String, ByVal IsInteractiveMode As Boolean, Optional ByVal IsCompareReport As Boolean = False, Optional ByVal ValueCount As Long = 0) As Boolean
        Dim xMailer As Pelvera.DirectoryServices.Mailer = Nothing
        Dim SmtpServeNme As String = ""
        Dim SenderAddress As String = ""
        Dim ComapareOptions As Dictionary(Of String, String) = Nothing
        Dim CCList As New List(Of String)
        Try
            ' The sender falls back to the common name of the Windows user only when the settings
            ' were read and gave no sender. If the read fails, the server and sender both stay
            ' empty and go to the mailer as they are.
            If GetSMTPServerSettingsFromXML(Common.ApplicationSettingsPath("ServerSettings.XML"), SmtpServeNme, SenderAddress) Then
                If String.IsNullOrEmpty(SenderAddress) Then
                    SenderAddress = GetCommonNameForAccount(Environment.UserName)
                End If
            End If
            Dim lngMaxAllowedUnits As Long
            If IsCompareReport Then
                ComapareOptions = New Dictionary(Of String, String)
                With ComapareOptions
                    .Add("Added", "Green")
                    .Add("Deleted", "Red")
                    .Add("Modified", "Blue")
                End With
            End If
            ' Unlike the export methods, "Unlimited" here becomes the caller's ValueCount, which
            ' defaults to 0, rather than -1.
            If String.Equals(ReportConstants.gstrTotalNumberOfUnits, "Unlimited", StringComparison.InvariantCultureIgnoreCase) Then
                lngMaxAllowedUnits = ValueCount
            Else
                lngMaxAllowedUnits = CLng(ReportConstants.gstrTotalNumberOfUnits)
            End If
            ' When not interactive, nothing is shown or sent, and the function returns its default
            ' value of False.
            If IsInteractiveMode Then
                ReportName = ReportName.Replace(":", "-")
                ReportName = ReportName.Replace("/", "-")
                ReportName = ReportName.Replace("=", "-")
                ' CInt throws an OverflowException for a limit outside the Integer range. The
                ' Catch logs it and the function returns False.
                xMailer = New Pelvera.DirectoryServices.Mailer("ARK for Active Directory", "EVRENO", "9.0", ReportName, System.IO.Path.Combine(Common.CurrentPath(""), "Export"), Common.CurrentPath("EVRENOErrorLog.Log"), ReportConstants.gblnIsEvalVersion, CInt(lngMaxAllowedUnits), SmtpServeNme, SenderAddress)
                xMailer.AddReportHeader("Report Name", ReportName)
                xMailer.AddReportHeader("Source", ServerName)
                ' For example, a source of "corp.local(dc01)" gives "dc01".
                xMailer.DirectoryServerName = SourceHost(ServerName)
                Dim EmailStatus As Pelvera.DirectoryServices.EMailStaus
                If IsCompareReport Then
                    ' The compare call passes the colour map and the "Change Type" column. The
                    ' plain call instead passes an empty string and the empty CCList in its later
                    ' optional arguments.
                    EmailStatus = xMailer.ShowEmailDialogForMDB(strExportQuery, strMDBFileName, True, ComapareOptions, "Change Type", , , , , , , , , ReportConstants.gstrLicenseType)
                Else
                    EmailStatus = xMailer.ShowEmailDialogForMDB(strExportQuery, strMDBFileName, False, , , , , , , , , String.Empty, CCList, ReportConstants.gstrLicenseType)
                End If
                ' A status that is neither Failure nor Success is not logged and is not counted as
                ' sent.
                If EmailStatus = Pelvera.DirectoryServices.EMailStaus.Failure Then
                    StartupHelpers.WriteToLog("mFunctions", "SendEMailReport", "Error occured while sending mail" & IIf(String.IsNullOrEmpty(SenderAddress), ".", " to " & SenderAddress & "."), 0, "", "")
                ElseIf EmailStatus = Pelvera.DirectoryServices.EMailStaus.Success Then
                    ShowNewEmailDialog = True
                    ' The comparison ignores case, so a server or sender that differs only in
                    ' letter case, such as "smtp.corp" against "SMTP.CORP", does not trigger a
                    ' rewrite of the settings file.
                    If String.Compare(xMailer.SMTPServerName, SmtpServeNme, True, System.Globalization.CultureInfo.InvariantCulture) <> 0 OrElse String.Compare(xMailer.FromAddress, SenderAddress, True, System.Globalization.CultureInfo.InvariantCulture) <> 0 Then
                        WriteSMTPServerSettingstoXML(Common.ApplicationSettingsPath("ServerSettings.XML"), xMailer.SMTPServerName, xMailer.FromAddress)

                    End If
                End If
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog("mFunctions", "ShowNewEmailDialog", ex.Message, 0, "", "")
        Finally
            If Not xMailer Is Nothing Then xMailer = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Works like ShowNewEmailDialog but takes a list of database files and has no compare option.
    ''' It applies the same rules for the unit limit, the interactive check and saving the settings
    ''' after a successful send.
    ''' </summary>
    Public Function ShowNewEmailDialogEx(ByVal ReportName As String, ByVal ServerName As String, ByRef strExportQuery As String, ByVal MDBFileList As List(Of String), ByVal IsInteractiveMode As Boolean, Optional ByVal ValueCount As Long = 0) As Boolean
        Dim xMailer As Pelvera.DirectoryServices.Mailer = Nothing
        Dim SmtpServeNme As String = ""
        Dim SenderAddress As String = ""
        Dim CCList As New List(Of String)
        Try
            ' The same settings lookup and sender fallback as in ShowNewEmailDialog.
            If GetSMTPServerSettingsFromXML(Common.ApplicationSettingsPath("ServerSettings.XML"), SmtpServeNme, SenderAddress) Then
                If String.IsNullOrEmpty(SenderAddress) Then
                    SenderAddress = GetCommonNameForAccount(Environment.UserName)
                End If
            End If
            Dim lngMaxAllowedUnits As Long
            If String.Equals(ReportConstants.gstrTotalNumberOfUnits, "Unlimited", StringComparison.InvariantCultureIgnoreCase) Then
                lngMaxAllowedUnits = ValueCount
            Else
                lngMaxAllowedUnits = CLng(ReportConstants.gstrTotalNumberOfUnits)
            End If
            If IsInteractiveMode Then
                ReportName = ReportName.Replace(":", "-")
                ReportName = ReportName.Replace("/", "-")
                ReportName = ReportName.Replace("=", "-")
                xMailer = New Pelvera.DirectoryServices.Mailer("ARK for Active Directory", "EVRENO", "9.0", ReportName, System.IO.Path.Combine(Common.CurrentPath(""), "Export"), Common.CurrentPath("EVRENOErrorLog.Log"), ReportConstants.gblnIsEvalVersion, CInt(lngMaxAllowedUnits), SmtpServeNme, SenderAddress)
                xMailer.AddReportHeader("Report Name", ReportName)
                xMailer.AddReportHeader("Source", ServerName)
                xMailer.DirectoryServerName = SourceHost(ServerName)
                Dim EmailStatus As Pelvera.DirectoryServices.EMailStaus
                ' The whole file list goes to the dialog in one call, together with the empty CC
                ' list.
                EmailStatus = xMailer.ShowEmailDialogForMDB(strExportQuery, MDBFileList, False, , , , , , , , , String.Empty, CCList, ReportConstants.gstrLicenseType)
                If EmailStatus = Pelvera.DirectoryServices.EMailStaus.Failure Then
                    StartupHelpers.WriteToLog("mFunctions", "SendEMailReport", "Error occured while sending mail" & IIf(String.IsNullOrEmpty(SenderAddress), ".", " to " & SenderAddress & "."), 0, "", "")
                ElseIf EmailStatus = Pelvera.DirectoryServices.EMailStaus.Success Then
                    ' Setting the function name as a variable makes True the return value. Every
                    ' other path keeps the default of False.
                    ShowNewEmailDialogEx = True
                    If String.Compare(xMailer.SMTPServerName, SmtpServeNme, True, System.Globalization.CultureInfo.InvariantCulture) <> 0 OrElse String.Compare(xMailer.FromAddress, SenderAddress, True, System.Globalization.CultureInfo.InvariantCulture) <> 0 Then
                        WriteSMTPServerSettingstoXML(Common.ApplicationSettingsPath("ServerSettings.XML"), xMailer.SMTPServerName, xMailer.FromAddress)
                    End If
                End If
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog("mFunctions", "ShowNewEmailDialog", ex.Message, 0, "", "")
        Finally
            If Not xMailer Is Nothing Then xMailer = Nothing
        End Try
    End Function


    ''' <summary>
    ''' The report's server, which the E-mail window's address book searches: the host of
    ''' "Domain(host)". A source without a domain before its parenthesis gives none, which leaves it
    ''' serverless.
    ''' </summary>
    Private Function SourceHost(ByVal ServerName As String) As String
        ' InStr is 1-based, so a "(" at position 1 (no domain) or no "(" at all (0) gives an empty
        ' host, and so does a Nothing source. Otherwise the text after the last "(" is taken and
        ' all trailing ")" are trimmed. For example, "corp.local(dc01)" has its "(" at 11, so Mid
        ' from 12 gives "dc01)", which becomes "dc01". "a(b)(c)" gives "c".
        Return If(InStr(ServerName, "(") > 1, Mid(ServerName, InStrRev(ServerName, "(") + 1).TrimEnd(")"c), "")
    End Function
End Module
End Namespace
