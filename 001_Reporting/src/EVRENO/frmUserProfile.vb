Imports Pelvera.Windows.Management
Imports System.Globalization

Namespace EVRENO
Public Class frmUserProfile

    ''' <summary>
    ''' Define the constants for storing the module name
    ''' used in error handling
    ''' </summary>
    ''' <remarks></remarks>
    Private Const strModName As String = "E_MailWindow"
    ''' <summary>
    ''' Get the user name input
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Str_UserName As String
    ''' <summary>
    ''' Get the password input
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Str_Password As String

    ''' <summary>
    ''' Gets the user name entered by end user
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>This function returns username</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property UserName() As String
        Get
            ' Set only after validation passes, and kept even when the add fails or the name
            ' already exists.
            Return Str_UserName
        End Get
    End Property

    ''' <summary>
    ''' Gets the password entered by end user
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>This function returns password</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Password() As String
        Get
            Return Str_Password
        End Get
    End Property

    ''' <summary>
    ''' Add the new profile
    ''' </summary>
    ''' <param name="sender">specifies Object type</param>
    ''' <param name="e">specifies EventArgs type</param>
    ''' <remarks></remarks>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Declaring variable to hold the error object information
        Dim objErr As System.Exception

        ' Calling the function for validating user's Entry
        If UserName_Password_Validation() Then
            '
            'If function returns TRUE, Get UserName and Password, from Respective TextBoxes 
            '
            Str_UserName = UserNameBox.Text.Trim
            ' The password is stored exactly as typed, including leading and trailing spaces.
            Str_Password = PasswordBox.Text
            Try
                ' Only domain-password entries are checked, so a stored credential of another type
                ' with this name does not block the add.
                If Not (StoredCredential.Exists(Str_UserName, StoredCredentialType.DomainPassword)) Then
                    If EVRENOManager60.Support.ProfileManagerBase.AddProfile(Str_UserName, Str_Password) Then
                        ' Setting DialogResult closes the modal dialog; every other path leaves it
                        ' open for correction.
                        Me.DialogResult = Windows.Forms.DialogResult.OK
                    Else
                        MessageBox.Show("Unable to add new profile", "New Profile", _
                                             MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                Else
                    MessageBox.Show(String.Concat("'", Str_UserName, "' already exists"), "New Profile", _
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Catch objErr
                ' Failures are logged and reported to the user; the dialog stays open.
                Reporting.StartupHelpers.WriteToLog(Err.Number, objErr.Message, strModName, "cmdOK_Click", "")
                MessageBox.Show(String.Concat("Unable to add new profile: ", objErr.Message), "New Profile", _
                                     MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' UserName_Password_Validation: TO CHECK WHETHER THE USER HAS TYPED THE ENTRIES  IN THE
    '''     REQUIRED FORMAT.
    ''' </summary>
    ''' <returns>This function returns Boolean value if condition true otherwise false</returns>
    ''' <remarks></remarks>
    Private Function UserName_Password_Validation() As Boolean
        If (Trim(UserNameBox.Text) = "" OrElse UserNameBox.Text.IndexOf("\") = -1) Then
            MessageBox.Show("Enter a valid user name in <DomainName\UserName> format.", "New Profile", _
                             MessageBoxButtons.OK, MessageBoxIcon.Information)
            If UserNameBox.CanFocus Then
                UserNameBox.Focus()
            End If
            Return False
        End If

        ' Both boxes must be blank to reach this message; a single blank box falls through to the
        ' mismatch check below.
        If (PasswordBox.Text.Trim = "" And ConfirmPasswordBox.Text.Trim = "") Then
            MessageBox.Show("Password should not be empty.", "New Profile", _
                             MessageBoxButtons.OK, MessageBoxIcon.Information)
            If PasswordBox.CanFocus Then
                PasswordBox.Focus()
            End If
            Return False
        Else
            ' The texts are compared as typed and case-sensitively, so "Pass1" and "pass1" count as
            ' different.
            If String.Compare(PasswordBox.Text, ConfirmPasswordBox.Text, False, CultureInfo.InvariantCulture) <> 0 Then
                MessageBox.Show("Password and confirm password must be same", "New Profile", _
                         MessageBoxButtons.OK, MessageBoxIcon.Information)
                If PasswordBox.CanFocus Then
                    PasswordBox.Focus()
                End If
                Return False
            End If
        End If

        Return True
    End Function

End Class
End Namespace
