' Two button handlers drive the directory-services helpers from this form. The first opens a
' recipient-browse dialog against the domain controller and credentials typed into the form. The
' second builds a Mailer from the typed SMTP server and sender, adds two report headers and shows
' the e-mail dialog. After Success, it compares the server and sender the Mailer ended with
' against the values typed in.
Imports Pelvera.DirectoryServices, Pelvera.DirectoryServices.Mailer
Imports App.AddressCheck
Namespace Pelvera.DirectoryServices
Public Class Form1

    Private Sub CheckButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckButton.Click
        Dim collectionOfDO As New ObjectModel.Collection(Of RecipientSelectionInfo)
        Dim dialog As ActiveDirectory
        dialog = New ActiveDirectory("", "", DirectoryServicesHelper.gErrorLogFileName)
        ' collectionOfDO is handed over empty, and this handler does not read it after the dialog
        ' returns.
        dialog.ShowBrowseForReceipientsDialog(DcNameTextBox.Text, "", "built-in security group|user|group|", UserNameTextBox.Text, PasswordTextBox.Text, Me.Handle, "AD", "picker", "", collectionOfDO, _
                                              "LDAP://dc01.corp.example/CN=WellKnown Security Principals,CN=Configuration,DC=corp,DC=example", _
                                              "(objectClass=foreignSecurityPrincipal)")


    End Sub

    Private Sub MailButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MailButton.Click
        Dim fromAddress As String = FromAddressTextBox.Text
        Dim SMTPServerName As String = SmtpTextBox.Text
        ' An empty DataTable is still not Nothing, so ShowEmailDialog opens the form instead of
        ' logging and returning Failure.
        Dim ldata As New DataTable
        Dim objMailer As Mailer = Nothing
        objMailer = New Mailer("Mailer", "Mail", CStr(1), "test", "D:\Demo\Text", "D:\Demo\Text\log.txt", False, 100, SMTPServerName, fromAddress)
        ' Headers are keyed by name, so repeating a name here would be caught and logged inside
        ' AddReportHeader, keeping the first value.
        objMailer.AddReportHeader("Report Name", "test")
        objMailer.AddReportHeader("Source", SMTPServerName)
        Dim output As EMailStaus = objMailer.ShowEmailDialog(ldata)
        ' Cancel matches neither branch, so closing the dialog that way does nothing further.
        If output = EMailStaus.Failure Then
            MsgBox("Failure")
        ElseIf output = EMailStaus.Success Then
            Dim value As Boolean = False
            ' Both comparisons ignore case under the invariant culture, so "Mail1" and "MAIL1"
            ' count as unchanged; value is True only when the user kept both server and sender as
            ' typed.
            If String.Compare(objMailer.SMTPServerName, SMTPServerName, True, System.Globalization.CultureInfo.InvariantCulture) = 0 _
          AndAlso String.Compare(objMailer.FromAddress, fromAddress, True, System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                value = True
            Else
                value = False
            End If
            If value = False Then
            End If

        End If
    End Sub
End Class
End Namespace
