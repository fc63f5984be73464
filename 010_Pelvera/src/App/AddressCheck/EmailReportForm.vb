' Lets the user mail an exported report. The caller fills the write-only properties with the
' report table, title, product strings, export folder and log file, then shows the form. On first
' activation the From, SMTP and Subject boxes are prefilled; when no sender was stored, the From
' box gets the directory common name of the Windows user. Send validates the boxes and turns the
' From and To entries, which may be literal addresses or directory names, into checked addresses.
' It then renders the report into a timestamped subfolder of the export path, mails it (optionally
' zipped) and deletes that subfolder. Balloon tooltips point out empty or invalid fields and are
' cleared when the user clicks or types in those boxes.
Imports System.DirectoryServices

Namespace App.AddressCheck
Partial Class EmailReportForm
    Private Const FormName As String = "E_MailWindow"
    Private reportTable As DataTable
    Private Shared sharedText As String
    ''' <summary>
    ''' Set on the first Activated event so the prefill there runs once, and later activations do
    ''' not overwrite what the user has typed.
    ''' </summary>
    Private ForLoad As Boolean
    Private evalPeriodFlag As Boolean
    Private evalRecords As Integer
    Private logFileName As String
    Private exportLocation As String
    Private reportTitle As String
    Private longProductName As String
    Private shortProductName As String
    Private shortProductVersion As String
    Private SMTP As String
    Private FromAddresss As String
    ''' <summary>
    ''' Handed unchanged to the report renderer in SendButton_Click, together with the table and
    ''' title.
    ''' </summary>
    Private headerValues As Dictionary(Of String, String)

    ''' <summary>
    ''' The write-only properties below are inputs the caller sets before showing the form;
    ''' SendButton_Click and the Activated handler read the fields they fill.
    ''' </summary>
    Public WriteOnly Property ReportDataTable() As DataTable
        Set(ByVal value As DataTable)
            reportTable = value
        End Set
    End Property
    Public WriteOnly Property ReportName() As String
        Set(ByVal value As String)
            reportTitle = value
        End Set
    End Property
    Public WriteOnly Property ProductLongName() As String
        Set(ByVal value As String)
            longProductName = value
        End Set
    End Property
    Public WriteOnly Property ProductShortName() As String
        Set(ByVal value As String)
            shortProductName = value
        End Set
    End Property
    Public WriteOnly Property ProductShortVersion() As String
        Set(ByVal value As String)
            shortProductVersion = value
        End Set
    End Property
    ''' <summary>
    ''' CBool on a String accepts text such as "True", "False" or a number (nonzero gives True) and
    ''' throws InvalidCastException for other text, so the caller must pass one of those forms.
    ''' </summary>
    Public WriteOnly Property IsevalPeriod() As String
        Set(ByVal value As String)
            evalPeriodFlag = CBool(value)
        End Set
    End Property
    Public WriteOnly Property EValRecordCount() As Integer
        Set(ByVal value As Integer)
            evalRecords = value
        End Set
    End Property
    Public WriteOnly Property ExportPath() As String
        Set(ByVal value As String)
            exportLocation = value
        End Set
    End Property
    Public WriteOnly Property ErrorLogFileName() As String
        Set(ByVal value As String)
            logFileName = value
        End Set
    End Property
    ''' <summary>
    ''' Readable, unlike most inputs: a successful send writes the server and resolved sender back
    ''' into SMTP and FromAddresss, so after DialogResult.OK the caller can read what was used.
    ''' </summary>
    Public Property SMTPServerName() As String
        Get
            Return SMTP
        End Get
        Set(ByVal value As String)
            SMTP = value
        End Set
    End Property
    Public Property FromAddress() As String
        Get
            Return FromAddresss
        End Get
        Set(ByVal value As String)
            FromAddresss = value
        End Set
    End Property
    Public WriteOnly Property ReportHeaders As Dictionary(Of String, String)
        Set(value As Dictionary(Of String, String))
            headerValues = value
        End Set
    End Property

#Region "CHECK THE EMAIL ADDRESS FIELDS ARE EMPTY OR NOT"
    ''' <summary>
    ''' Checks the SMTP, From and To boxes in that order for text after trimming. The first empty
    ''' one gets a balloon on that control and False is returned, so only one hint shows at a time.
    ''' Address format is checked later by GetFromAddress and GetToAddress.
    ''' </summary>
    Private Function ValidateEmailFields() As Boolean
        If Trim(SmtpServerTextBox.Text) = "" Then
            ShowTooltip("Enter SMTP server name.", SmtpServerTextBox, shortProductName, ToolTipIcon.Info)
            ShowTooltip("Enter SMTP server name.", SmtpServerTextBox, shortProductName, ToolTipIcon.Info)
            Return False
        ElseIf FromAddressTextBox.Text.Trim = "" Then
            ShowTooltip("Enter a value for From address.", FromAddressTextBox, shortProductName, ToolTipIcon.Info)
            ShowTooltip("Enter a value for From address.", FromAddressTextBox, shortProductName, ToolTipIcon.Info)
            Return False
        ElseIf ToAddressRichTextBox.Text.Trim = "" Then
            ShowTooltip("Enter a value for To address.", ToAddressRichTextBox, shortProductName, ToolTipIcon.Info)
            ShowTooltip("Enter a value for To address.", ToAddressRichTextBox, shortProductName, ToolTipIcon.Info)
            Return False
        End If
        Return True
    End Function
#End Region

    Private Sub SendButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SendButton.Click
        Dim unusedAddresses As String() = New String() {}
        Dim attachmentFormat As String
        Dim mailBody As String
        Dim adObject As Pelvera.DirectoryServices.ActiveDirectory
        Dim attachmentFile As String
        Dim compressAttachment As Boolean
        Dim pending As Boolean = False
        Dim statusText As String = ""
        Dim smtpServer As String = String.Empty
        Dim mailFrom As String = String.Empty
        Dim folderName As String
        Dim mailTo As String = String.Empty
        Dim mailSubject As String = String.Empty
        Dim errorMessage As String = String.Empty
        Dim foundFile As String
        Try
            Dim zipFile As String

            ' verify if email controls are filled 
            If Not ValidateEmailFields() Then
                Exit Sub
            End If

            smtpServer = SmtpServerTextBox.Text.Trim()
            ' Get From address
            If (Not GetFromAddress(FromAddressTextBox, mailFrom)) Then
                mailFrom = String.Empty
            End If
            ' Get TO address
            If (Not GetToAddress(ToAddressRichTextBox, mailTo)) Then
                mailTo = String.Empty
            End If
            ' Subject
            mailSubject = SubjectTextBox.Text.Trim()
            ' Get body text
            mailBody = BodyRichTextBox.Text.Trim()
            ' Get attachment format
            attachmentFormat = ExportFormatComboBox.SelectedItem.ToString()
            ' Compress option
            compressAttachment = ZipCheckBox.Checked

            adObject = New Pelvera.DirectoryServices.ActiveDirectory(longProductName, shortProductName, logFileName)
            ' Sending goes ahead only when GetDisplayNames on the To box returns a value that
            ' converts to True.
            If CBool(adObject.GetDisplayNames(ToAddressRichTextBox)) Then
                If Not String.IsNullOrEmpty(smtpServer) Then
                    If Not String.IsNullOrEmpty(mailFrom) And Not String.IsNullOrEmpty(mailTo) Then
                        ' Generate report and save on disk
                        folderName = (Now.ToString("MM") + "-" + Now.ToString("dd") + "-" + Now.ToString("yyyy") + "-" + Now.ToString("HH") + "-" + Now.ToString("mm") + "-" + Now.ToString("ss"))
                        'Folder name is date and time, e.g. 03-28-2008-21-21-25.

                        reportTitle = reportTitle.Replace(":", "-")
                        ' Together with the line above, these replace colons, slashes and equals
                        ' signs with dashes, because the title becomes the file name and ':' and
                        ' '/' cannot appear in a Windows file name. For example, "Users: A/B"
                        ' becomes "Users- A-B". The result is stored back in reportTitle.
                        reportTitle = reportTitle.Replace("/", "-")
                        reportTitle = reportTitle.Replace("=", "-")
                        reportTitle = reportTitle.Replace("=", "-")
                        ' Renders the report without user interaction into
                        ' exportLocation\folderName. The expected file name is rebuilt from the
                        ' same title and format just below, so the two must stay in step.
                        DirectoryServicesHelper.ShowReportViewerInNonInteractiveMode(reportTable, System.IO.Path.Combine(exportLocation, folderName), attachmentFormat, longProductName, shortProductVersion, shortProductName, logFileName, exportLocation, reportTitle, evalPeriodFlag, evalRecords, headerValues)

                        ' Save path of attachment file
                        attachmentFile = exportLocation & "\" & folderName & "\" & reportTitle & "." & attachmentFormat

                        ' Save path of compressed file
                        zipFile = exportLocation & "\" & folderName & "\" & reportTitle & ".zip"

                        If Not System.IO.Directory.Exists(exportLocation) Then
                            System.IO.Directory.CreateDirectory(exportLocation)
                        End If
                        ' If the renderer wrote the file under another name, the first file with
                        ' the chosen extension anywhere under the timestamp folder is used
                        ' instead, and the zip path follows it. If that folder was never created,
                        ' GetFiles throws DirectoryNotFoundException, which the Catch below logs.
                        If Not System.IO.File.Exists(attachmentFile) Then
                            Dim files As String() = System.IO.Directory.GetFiles(exportLocation + "\" + folderName, "*." + attachmentFormat, System.IO.SearchOption.AllDirectories)
                            For Each foundFile In files
                                attachmentFile = foundFile
                                ' Swaps the extension for "zip": for "C:\exp\f\Report.pdf" with
                                ' format "pdf", the three characters after the last dot are
                                ' removed and "zip" appended, giving "C:\exp\f\Report.zip".
                                zipFile = attachmentFile.Remove(attachmentFile.LastIndexOf(".") + 1, attachmentFormat.Length) + "zip"
                                Exit For
                            Next
                        End If
                        ' Send the E-mail. A format that the renderer refused leaves no file; it goes
                        ' unzipped, so that SendEmail tells the user of the missing attachment instead
                        ' of mailing an empty archive.
                        If DirectoryServicesHelper.SendEmail(mailFrom, mailTo, mailSubject, mailBody, attachmentFormat, smtpServer, attachmentFile, compressAttachment AndAlso System.IO.File.Exists(attachmentFile), zipFile, shortProductName, longProductName, shortProductVersion, logFileName, "", FromAddressTextBox.Text) Then
                            ' The server and sender that actually worked are kept for the caller
                            ' before the dialog closes with OK.
                            SMTP = smtpServer
                            FromAddresss = mailFrom
                            Me.DialogResult = DialogResult.OK
                            Me.Close()
                        Else
                            If Not String.IsNullOrEmpty(errorMessage) Then
                                MessageBox.Show(errorMessage, "E-mail")
                            End If
                        End If
                        ' Runs after both success and failure, so everything in the timestamp
                        ' folder is removed once the send attempt ends; calling Close above does
                        ' not stop the rest of this handler.
                        If System.IO.Directory.Exists(exportLocation + "\" + folderName) Then
                            System.IO.Directory.Delete(exportLocation + "\" + folderName, True)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors anywhere in the send path are only written to the log file; the user gets no
            ' message from here.
            DirectoryServicesHelper.WriteToLogFile("E_MailWindow", "cmdSend_Click()", ex.Message, logFileName, 0)
        Finally
            adObject = Nothing
        End Try
    End Sub
    ' Get the Email id of the sender.
    Private Function GetFromAddress(ByVal txtFromAddress As TextBox, ByRef FromAddress As String) As Boolean
        ' Only one sender is allowed: text with a semicolon is rejected, text with @ is used as
        ' typed, and anything else is looked up in the directory as a name to get its mail
        ' address. The result must pass IsValidMailAddress; if it does not, the user sees a
        ' message box and False is returned with FromAddress empty.
        Dim Success As Boolean = False
        Try
            Dim bxPjZ As Pelvera.DirectoryServices.ActiveDirectory
            If Not String.IsNullOrEmpty(txtFromAddress.Text.Trim()) Then
                If txtFromAddress.Text.Contains(";") Then
                    FromAddress = String.Empty
                ElseIf txtFromAddress.Text.Contains("@") Then
                    FromAddress = txtFromAddress.Text.Trim()
                Else
                    bxPjZ = New Pelvera.DirectoryServices.ActiveDirectory(longProductName, longProductName, logFileName)
                    bxPjZ.GetEMailAddressForADObjects(txtFromAddress.Text.Trim(), FromAddress)
                End If
                If (Not DirectoryServicesHelper.IsValidMailAddress(FromAddress)) Then
                    FromAddress = String.Empty
                End If
                Success = True
                If String.IsNullOrEmpty(FromAddress) Then

                    MessageBox.Show("Enter a valid From address in someone@example.com format.", "E-mail", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Success = False
                End If
            Else

                MessageBox.Show("Enter a value for From address.", "E-mail", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Success = False
            End If
        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile("E_MailWindow", "GetFromAddress", ex.Message, logFileName, 0)
            Success = False
        Finally
            ' Assigning the function name in Finally makes Success the return value on every path,
            ' including after a logged exception.
            GetFromAddress = Success
        End Try
    End Function
    ' Get the Email ids of the recipients.
    Private Function GetToAddress(ByVal txtToAddress As RichTextBox, ByRef ToAddress As String) As Boolean

        Dim Success As Boolean = False
        Dim IntCount As Integer
        Dim bxPjZ As Pelvera.DirectoryServices.ActiveDirectory
        Dim addresses() As String = New String() {}
        Try
            If Not String.IsNullOrEmpty(txtToAddress.Text.Trim) Then
                addresses = txtToAddress.Text.Trim().TrimEnd(";"c).Split(";"c)
                For IntCount = 0 To addresses.GetUpperBound(0)
                    If Not String.IsNullOrEmpty(addresses(IntCount)) Then
                        If addresses(IntCount).Contains("@") Then
                            ToAddress = addresses(IntCount).Trim()
                        Else
                            bxPjZ = New Pelvera.DirectoryServices.ActiveDirectory(longProductName, longProductName, logFileName)
                            bxPjZ.GetEMailAddressForADObjects(addresses(IntCount).Trim(), ToAddress)
                        End If
                        ' ToAddress serves as scratch for the current entry here; it is cleared
                        ' and rebuilt from the array after the loop.
                        addresses(IntCount) = ToAddress
                    Else
                        ' An empty entry, as between two adjacent semicolons, is kept as an empty
                        ' slot so that the loop below flags it.
                        addresses(IntCount) = String.Empty
                    End If
                    If (Not DirectoryServicesHelper.IsValidMailAddress(addresses(IntCount))) Then
                        addresses(IntCount) = String.Empty
                    End If
                Next
                Success = True
            Else

                MessageBox.Show("Enter a value for To address.", "E-mail", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Success = False
            End If
            ToAddress = ""
            ' Any empty slot, whether blank or failing validation, shows the balloon and makes the
            ' result False, but the valid entries are still joined into ToAddress.
            For IntCount = 0 To addresses.GetUpperBound(0)
                If String.IsNullOrEmpty(addresses(IntCount)) Then

                    ShowTooltip("Enter a valid To address in someone@example.com format.", ToAddressRichTextBox, "E-mail", ToolTipIcon.Info)

                    ShowTooltip("Enter a valid To address in someone@example.com format.", ToAddressRichTextBox, "E-mail", ToolTipIcon.Info)
                    Success = False
                Else
                    ' Only slot 0 is added without a leading semicolon.
                    If IntCount = 0 Then
                        ToAddress = ToAddress & addresses(IntCount)
                    Else
                        ToAddress = ToAddress & ";" & addresses(IntCount)
                    End If
                End If
            Next
        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile("E_MailWindow", "GetFromAddress", ex.Message, logFileName, 0)
            ' Success keeps whatever value it had before the exception; only the address string is
            ' cleared.
            ToAddress = ""
        Finally
            GetToAddress = Success
        End Try
    End Function
    Private Sub CheckNameButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckNameButton.Click
        Dim bxPjZ As Pelvera.DirectoryServices.ActiveDirectory
        Try
            ' Builds a fresh directory helper and runs GetDisplayNames on the To box; its result
            ' is ignored here, unlike in SendButton_Click.
            bxPjZ = New Pelvera.DirectoryServices.ActiveDirectory(longProductName, shortProductName, logFileName)
            Call bxPjZ.GetDisplayNames(ToAddressRichTextBox)
        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile("E_MailWindow", "CheckNameButton_Click()", ex.Message, logFileName, 0)
        Finally
            bxPjZ = Nothing
        End Try
    End Sub
    Private Sub EmailReportForm_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Dim Eml As String
        Dim visibleText As String
        If Not ForLoad Then
            Eml = ""
            visibleText = ""
            ForLoad = True

            If Not String.IsNullOrEmpty(FromAddresss) Then
                FromAddressTextBox.Text = FromAddresss
            Else
                ' Without a stored sender, the directory common name of the Windows login is
                ' shown. Because it has no @, GetFromAddress later resolves that name through the
                ' directory.
                FromAddressTextBox.Text = CurrentlyLoggedonUserName(Environment.UserName)
            End If
            SmtpServerTextBox.Text = SMTP

            SubjectTextBox.Text = reportTitle
            ' SendButton_Click reads SelectedItem, so the first format is preselected whenever the
            ' list has entries.
            If ExportFormatComboBox.Items.Count > 0 Then
                ExportFormatComboBox.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads defaultNamingContext from the RootDSE of the report's server, binds to that domain and
    ''' searches for a person/user with the given sAMAccountName. It returns the cn of the last
    ''' match, or "" when nothing is found or an error is logged.
    ''' </summary>
    Private Function CurrentlyLoggedonUserName(ByVal oSAMAccountName As String) As String
        Dim userCommonName As String = String.Empty
        Dim LDAPDomain As String = String.Empty
        Dim DNSDomain As String = String.Empty
        Dim oADEntry As DirectoryEntry = Nothing
        Dim ouUserSearch As DirectorySearcher = Nothing
        Dim ouUserResults As SearchResultCollection = Nothing
        Try
            Dim ouResult As SearchResult
            LDAPDomain = DirectoryServicesHelper.GetDefalutNamingContext(DirectoryServicesHelper.gServerName)
            If Not String.IsNullOrEmpty(LDAPDomain) Then
                If DirectoryServicesHelper.OpenDirectoryEntryObject(LDAPDomain, String.Empty, String.Empty, AuthenticationTypes.Secure, oADEntry) Then
                    ' The account name is escaped before going into the filter, so characters such
                    ' as * or ( are matched literally instead of changing the query.
                    If DirectoryServicesHelper.OpenDirectorySearcher(oADEntry, SearchScope.Subtree, (New String() {"cn", "sAMAccountName"}), "(&(ObjectCategory=person)(objectclass=user)(sAMAccountName=" & EscapeLdapFilterValue(oSAMAccountName) & "))", ouUserSearch) Then
                        ouUserResults = ouUserSearch.FindAll
                        If ouUserResults.Count > 0 Then
                            For Each ouResult In ouUserResults
                                userCommonName = ouResult.Properties("cn").Item(0).ToString
                            Next
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile("E_MailWindow", "CurrentlyLoggedonUserName", ex.Message, logFileName, 0)
            userCommonName = String.Empty
        Finally
            ' Disposed in reverse order of creation. Each object may still be Nothing if an
            ' earlier step returned False or threw.
            If ouUserResults IsNot Nothing Then ouUserResults.Dispose()
            If ouUserSearch IsNot Nothing Then ouUserSearch.Dispose()
            If oADEntry IsNot Nothing Then oADEntry.Dispose()
            CurrentlyLoggedonUserName = userCommonName
        End Try
    End Function
    ''' <summary>
    ''' Replaces backslash, asterisk, parentheses and NUL with a backslash and the character's
    ''' two-digit hex code, e.g. "a*b(c)" becomes "a\2ab\28c\29". Other characters pass through
    ''' unchanged, and null or empty input gives an empty string.
    ''' </summary>
    Private Shared Function EscapeLdapFilterValue(ByVal value As String) As String
        If String.IsNullOrEmpty(value) Then
            Return String.Empty
        End If
        Dim builder As New System.Text.StringBuilder()
        For Each ch As Char In value
            Select Case ch
                Case "\"c
                    builder.Append("\5c")
                Case "*"c
                    builder.Append("\2a")
                Case "("c
                    builder.Append("\28")
                Case ")"c
                    builder.Append("\29")
                Case ChrW(0)
                    builder.Append("\00")
                Case Else
                    builder.Append(ch)
            End Select
        Next
        Return builder.ToString()
    End Function
    Private Sub CheckNamesMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckNamesMenuItem.Click
        ' The menu item shares the Check Names behaviour by calling the button handler directly.
        CheckNameButton_Click(CheckNameButton, New System.EventArgs)
    End Sub
    Private Sub txtToAddress_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToAddressRichTextBox.TextChanged
        ' Once the box is emptied, text typed next starts in the regular default font and window
        ' text colour instead of inheriting earlier formatting.
        If ToAddressRichTextBox.Text.Length = 0 Then
            ToAddressRichTextBox.SelectionFont = New System.Drawing.Font(Control.DefaultFont, FontStyle.Regular)
            ToAddressRichTextBox.SelectionColor = System.Drawing.SystemColors.WindowText
        End If
    End Sub
    Private Sub AddressBookButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddressBookButton.Click
        Dim bxPjZ As Pelvera.DirectoryServices.ActiveDirectory
        ' Passes the To box, and this form as owner, to the directory helper's address book
        ' dialog.
        bxPjZ = New Pelvera.DirectoryServices.ActiveDirectory(longProductName, shortProductName, logFileName)
        bxPjZ.ShowAddressBookDialog(ToAddressRichTextBox, Me)
        bxPjZ = Nothing
    End Sub
    Private Sub ShowTooltip(ByVal message As String, ByRef target As IWin32Window, Optional ByVal tooltipTitle As String = "", Optional ByRef titleIcon As ToolTipIcon = ToolTipIcon.None)
        ' Reuses the single HelpToolTip as a balloon, so each call replaces its title and icon.
        ' With ShowAlways False, the balloon shows only while the form is active.
        With Me.HelpToolTip
            .ToolTipTitle = tooltipTitle
            .ToolTipIcon = titleIcon
            .ShowAlways = False
            .IsBalloon = True
            .BackColor = Color.AliceBlue
            .Show(message, target)
        End With
    End Sub
    Private Sub txtFromAddress_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FromAddressTextBox.MouseDown, ToAddressRichTextBox.MouseDown, SmtpServerTextBox.MouseDown
        ' Clicking in any of the three input boxes dismisses pending hints.
        Me.HelpToolTip.RemoveAll()
    End Sub
    Private Sub txtFromAddress_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FromAddressTextBox.TextChanged, ToAddressRichTextBox.Validated, SmtpServerTextBox.TextChanged
        ' The To box clears hints on Validated rather than on TextChanged, that is, when focus
        ' leaves it and validation succeeds; the From and SMTP boxes clear on every edit.
        Me.HelpToolTip.RemoveAll()
    End Sub
    Private Sub E_MailWindow_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    End Sub
End Class
End Namespace
