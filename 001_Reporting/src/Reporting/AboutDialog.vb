' Shows the About dialog with product, folder and license details, and lets the user close it,
' view the license agreement, activate, or open the purchase page. Load fills the labels and
' folders, sets the close button's caption and weight from DialogButtonStyle, then calls
' DoLicInfoUpdate. DoLicInfoUpdate rebuilds the rich text box from global license fields, writing
' each run through AppendBoldText or AppendPlainText, which always add at the end of the box. The
' Activate button calls CheckEval(True) and then reruns DoLicInfoUpdate, so the box shows the
' license state after that call.
Option Strict Off
Option Explicit On


Imports EVRENOManager60.Support.Common

Namespace Reporting
Friend Class AboutDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The ampersand marks the following letter as the button's access key.
    ''' </summary>
    Const strDialogButtonClose As String = "&Close"
    Const strDialogButtonStart As String = "&Start"

    ''' <summary>
    ''' Read only during Load; if it is never set, or holds a value other than the two checked
    ''' there, the button keeps its designer caption and font.
    ''' </summary>
    Dim enmDialogButtonStyle As DialogButton

    ''' <summary>
    ''' Must be set before the form is shown, because Load is the only place that reads the stored
    ''' value.
    ''' </summary>
    Public WriteOnly Property DialogButtonStyle() As DialogButton
        Set(ByVal Value As DialogButton)
            enmDialogButtonStyle = Value
        End Set
    End Property

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub cmdLicAgreement_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLicAgreement.Click
        ' Modal, so this handler returns only after the license form is closed.
        My.Forms.LicenseForm.ShowDialog()
    End Sub

    Private Sub cmdLicActivate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdActivate.Click

        ' Resets any busy cursor before activation starts.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        ' The refresh that follows rereads the global license fields, so the box and Purchase
        ' button match the state left by this call.
        CheckEval(True)

        'Update the license information textbox
        DoLicInfoUpdate()

    End Sub

    ''' <summary>
    ''' The page comes from the button's Tag, which Load sets and which the licensed branches of
    ''' DoLicInfoUpdate may replace.
    ''' </summary>
    Private Sub cmdPurchase_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPurchase.Click

        'Launch the purchase web page
        System.Diagnostics.Process.Start(cmdPurchase.Tag)

    End Sub

    ''' <summary>
    ''' Runs once per form instance, so every value shown here is computed only when the dialog
    ''' opens.
    ''' </summary>
    Private Sub frmAbout_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Icon = My.Forms.MainForm.Icon

        ' Set the RichTextBox background to the form's background
        txtLicenseInfo.BackColor = Me.BackColor

        Me.Text = "About EVRENO"

        cmdPurchase.Tag = "http://www.pelvera.example"

        ' Dir returns an empty string when no matching file exists, so the agreement button is
        ' enabled only if License.txt is present.
        cmdLicAgreement.Enabled = Len(Dir(ProgramFilePath("License.txt", True), FileAttribute.Normal)) > 0

        ' Chr(13) & Chr(10) is a carriage return and line feed, putting the version on a second
        ' line.
        lblProductName.Text = "ARK for Active Directory (EVRENO)" & Chr(13) & Chr(10) & "Version: 9.0"
        lblCopyright.Text = "Copyright (c) 2006 - 2017 Pelvera Software Systems Private Limited. All Rights Reserved."
        lblCopyright.Text = "Copyright (c) 2006 - 2017 Pelvera Software Systems Private Limited. All Rights Reserved." & Chr(13) & Chr(10) & "Email: support@pelvera.example   Web: www.pelvera.example"
        txtProgramFolder.Text = ProgramFilePath("", True)
        txtApplicationFolder.Text = RetrieveDataFromInstallState("ProgramData")


        'Check the flag and display accordingly
        If enmDialogButtonStyle = DialogButton.DialogButtonClose Then
            cmdClose.Text = strDialogButtonClose
            ' Close is shown in normal weight and Start in bold.
            cmdClose.Font = Compatibility.VB6.FontChangeBold(cmdClose.Font, False)
        ElseIf enmDialogButtonStyle = DialogButton.DialogButtonStart Then
            cmdClose.Text = strDialogButtonStart
            cmdClose.Font = Compatibility.VB6.FontChangeBold(cmdClose.Font, True)
        End If

        'Clear the text box
        txtLicenseInfo.Clear()

        ' Runs after the Clear above, so the text starts from an empty box.
        DoLicInfoUpdate()

    End Sub

    ''' <summary>
    ''' Branch order decides the result: an empty license type wins over everything, and the expired
    ''' check comes before the type checks, so expiry overrides any license type. If no branch
    ''' matches, the box stays empty and the Purchase button keeps its earlier caption and Tag.
    ''' </summary>
    Private Sub DoLicInfoUpdate()

        Dim strMsg As String

        txtLicenseInfo.Text = String.Empty

        If String.IsNullOrEmpty(gstrLicenseType) Then
            strMsg = "Unable to retrieve license information from the license files." & Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
                        "Please uninstall and reinstall the application or contact technical support at support@pelvera.example with the product name and version for more information."
            AppendPlainText(txtLicenseInfo, strMsg)

        ElseIf gFennodexEvalType = FennodexEvalType.FennodexEvalTypeExpired _
            Or gblnEvalExpired Then

            ' Written as a red bold heading, with the advice that follows in plain text.
            strMsg = "Your " & gstrLicenseDisplayName & " has expired." & Chr(13) & Chr(10) & Chr(13) & Chr(10)

            AppendBoldText(txtLicenseInfo, strMsg, System.Drawing.Color.Red)

            strMsg = "Please purchase the product to continue using the software by clicking the 'Purchase' button. " _
                        & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "Click 'Activate' button to activate the product if you have the valid license."
            AppendPlainText(txtLicenseInfo, strMsg)

            ' Only the caption changes here, so the Tag keeps the page set in Load.
            cmdPurchase.Text = "&Purchase..."

        ElseIf gFennodexEvalType = FennodexEvalType.FennodexEvalTypeCorporate _
            Or gFennodexEvalType = FennodexEvalType.FennodexEvalTypeFull Then     'Corporate or Full multi-user based license
            'Display the License status

            strMsg = "License Type: " & gstrLicenseDisplayName & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "This product is licensed to: " & gstrCustomerName & Chr(13) & Chr(10) & Chr(13) & Chr(10) & gstrLicenseDescription
            AppendPlainText(txtLicenseInfo, strMsg)

            cmdPurchase.Text = "&Upgrade..."

            cmdPurchase.Tag = "http://www.pelvera.example"

        ElseIf gFennodexEvalType = FennodexEvalType.FennodexEvalTypeFullFeature Then     'NFR (Not for Resale) or any other Full feature licensed product

            ' These five bold runs build one line, for example "You are on day 12 of your 30 day
            ' evaluation period.", with the two numbers in red.
            strMsg = "You are on day" & Space(1)
            AppendBoldText(txtLicenseInfo, strMsg, System.Drawing.Color.Black)

            strMsg = Compatibility.VB6.Format(giNthEvalDay, "###")
            AppendBoldText(txtLicenseInfo, strMsg, System.Drawing.Color.Red)

            strMsg = Space(1) + "of your" + Space(1)
            AppendBoldText(txtLicenseInfo, strMsg, System.Drawing.Color.Black)

            strMsg = Compatibility.VB6.Format(giMaxEvalDays, "###")
            AppendBoldText(txtLicenseInfo, strMsg, System.Drawing.Color.Red)

            strMsg = Space(1) + "day evaluation period."
            AppendBoldText(txtLicenseInfo, strMsg, System.Drawing.Color.Black)

            ' The leading line breaks place the license details below the bold day line.
            strMsg = Chr(13) & Chr(10) & Chr(13) & Chr(10) & "License Type: " & gstrLicenseDisplayName & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "This NFR version is licensed to: " _
                        & gstrCustomerName & Chr(13) & Chr(10) & Chr(13) & Chr(10) & gstrLicenseDescription
            AppendPlainText(txtLicenseInfo, strMsg)

            cmdPurchase.Text = "&Purchase..."

            cmdPurchase.Tag = "http://www.pelvera.example"

        ElseIf gFennodexEvalType = FennodexEvalType.FennodexEvalTypeEval Then     'Eval based license

            ' Builds the same bold day line as the branch above.
            strMsg = "You are on day" & Space(1)
            AppendBoldText(txtLicenseInfo, strMsg, System.Drawing.Color.Black)

            strMsg = Compatibility.VB6.Format(giNthEvalDay, "###")
            AppendBoldText(txtLicenseInfo, strMsg, System.Drawing.Color.Red)

            strMsg = Space(1) + "of your" + Space(1)
            AppendBoldText(txtLicenseInfo, strMsg, System.Drawing.Color.Black)

            strMsg = Compatibility.VB6.Format(giMaxEvalDays, "###")
            AppendBoldText(txtLicenseInfo, strMsg, System.Drawing.Color.Red)

            strMsg = Space(1) + "day evaluation period."
            AppendBoldText(txtLicenseInfo, strMsg, System.Drawing.Color.Black)

            ' This sentence is placed after the license description on the next line.
            strMsg = "This evaluation version generates reports for a single domain only."

            strMsg = Chr(13) & Chr(10) & Chr(13) & Chr(10) & "License Type: " & gstrLicenseDisplayName & Chr(13) & Chr(10) & Chr(13) & Chr(10) & gstrLicenseDescription & Space(1) & strMsg
            AppendPlainText(txtLicenseInfo, strMsg)

            cmdPurchase.Text = "&Purchase..."

            cmdPurchase.Tag = "http://www.pelvera.example"

        End If

        'Ensure that the starting-position of the cursor is at the first line
        txtLicenseInfo.SelectionStart = 0

        ' Checked again on every refresh, including the one after activation.
        cmdLicAgreement.Enabled = Len(Dir(ProgramFilePath("License.txt", True), FileAttribute.Normal)) > 0

    End Sub

    ''' <summary>
    ''' Obj is late bound, which works only because Option Strict is Off; a missing member fails at
    ''' run time, not at compile time.
    ''' </summary>
    Private Sub SetSelectionColor(ByRef Obj As Object, ByRef strColor As System.Drawing.Color)
        'UPGRADE_WARNING: Couldn't resolve default property of object Obj. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        Obj.SelectionColor = strColor
    End Sub

    ''' <summary>
    ''' Appends text in bold and the given color, then restores normal weight and the control text
    ''' color so later appends don't inherit them. For example, with "You are on day " (15
    ''' characters) in the box, the caret goes to 15, "12" is inserted in red bold, and the caret
    ''' ends at 17.
    ''' </summary>
    Private Sub AppendBoldText(ByRef Obj As Object, ByVal strText As System.String, ByRef strColor As System.Drawing.Color)

        ' Moving the caret to the end, with nothing selected, makes the later SelectedText
        ' assignment append text instead of replacing any.
        Obj.SelectionStart = Len(Obj.Text)

        ' Color and font are set before the text is inserted, so the new run takes them.
        Obj.SelectionColor = strColor
        Obj.SelectionFont = Compatibility.VB6.FontChangeBold(Obj.SelectionFont, True)

        Obj.SelectedText = strText

        ' Moving past the inserted run keeps the reset below from restyling it.
        Obj.SelectionStart = Len(Obj.Text)
        'UPGRADE_WARNING: Couldn't resolve default property of object Obj.SelectionFont. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        Obj.SelectionFont = Compatibility.VB6.FontChangeBold(Obj.SelectionFont, False)

        ' Resets the color at the caret, so the next appended run starts in the default color.
        SetSelectionColor(Obj, System.Drawing.SystemColors.ControlText)

    End Sub

    ''' <summary>
    ''' Sets normal weight and the default color first, then inserts at the end, so plain text stays
    ''' plain even after a bold run.
    ''' </summary>
    Private Sub AppendPlainText(ByRef Obj As Object, ByVal strText As System.String)
        'UPGRADE_WARNING: Couldn't resolve default property of object Obj.SelectionFont. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'

        Obj.SelectionFont = Compatibility.VB6.FontChangeBold(Obj.SelectionFont, False)

        Obj.SelectionColor = System.Drawing.SystemColors.ControlText
        Obj.SelectionStart = Len(Obj.Text)
        Obj.SelectedText = strText
        ' Leaves the caret at the end for the next append.
        Obj.SelectionStart = Len(Obj.Text)

    End Sub

End Class
End Namespace
