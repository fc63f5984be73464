' Lets a user search the directory for mail recipients and copy their names into To, Cc and Bcc
' rich text boxes owned by the calling form. The caller hands those boxes in through the
' write-only properties before the dialog loads, because loading reads them to decide which
' buttons are enabled. A Find click picks a base LDAP filter from the combo box, ANDs it with
' prefix matches built from the criteria text boxes, runs a subtree search and fills the list view
' with one row per result. The To, Cc, Bcc and Properties buttons then act on the first selected
' row, whose text is the entry's cn and whose Name key is its mail value.
Imports System.DirectoryServices
Imports App.AddressCheck

Namespace Pelvera.DirectoryServices
Public Class FindNamesDialog
    ''' <summary>
    ''' Class identifier passed as the first argument to every log call in this dialog.
    ''' </summary>
    Const CLS_NAME As String = " Pelvera.DirectoryServices.FindNamesDialog"
    Private txtToField As RichTextBox
    Private txtCcField As RichTextBox
    Private txtBccField As RichTextBox
    ''' <summary>
    ''' The order here is the combo box order, so index 0 is the default scope; cmdFind_Click
    ''' compares the selected item against these exact strings, so a text changed here must be
    ''' changed there too.
    ''' </summary>
    Private cbFindNamesin_SelectedItems As String() = {"All Global Address List", "All Users", "All Groups", "All Contacts"}

    'Input: None
    'Process: Form Load event of the form find names dialog
    'Output: None
    Private Sub FindNamesDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Initial Load                                                          
        Me.InitializeListview()
        ' Load appends these items without clearing the combo box first.
        Me.FindInComboBox.Items.AddRange(cbFindNamesin_SelectedItems)
        If (Me.FindInComboBox.Items.Count > 0) Then
            Me.FindInComboBox.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Must be set before the dialog is shown; nothing here checks it for Nothing before the To
    ''' button writes to it.
    ''' </summary>
    Friend WriteOnly Property ToRecipientBox() As RichTextBox
        Set(ByVal value As RichTextBox)
            Me.txtToField = value
        End Set
    End Property

    ''' <summary>
    ''' Leaving this unset before Load disables the Cc button, because InitializeListview tests this
    ''' field.
    ''' </summary>
    Friend WriteOnly Property CcRecipientBox() As RichTextBox
        Set(ByVal value As RichTextBox)
            Me.txtCcField = value
        End Set
    End Property

    ''' <summary>
    ''' Leaving this unset before Load disables the Bcc button, for the same reason as the Cc box.
    ''' </summary>
    Friend WriteOnly Property BccRecipientBox() As RichTextBox
        Set(ByVal value As RichTextBox)
            Me.txtBccField = value
        End Set
    End Property

    'Input: None
    'Process: Initializing listview control
    'Output: None
    Private Sub InitializeListview()

        'Initalling all the properties of the listview control
        Me.NoEntriesLabel.Visible = False
        ' Both items and columns are cleared so this can run again before every search without
        ' doubling the six columns.
        Me.RecipientsListView.Items.Clear()
        Me.RecipientsListView.Columns.Clear()
        Me.RecipientsListView.View = View.Details
        Me.RecipientsListView.LabelEdit = False
        Me.RecipientsListView.HideSelection = False
        Me.RecipientsListView.FullRowSelect = True
        Me.RecipientsListView.MultiSelect = True
        ' The image keys set in FindRecipients ("user", "group", "contact") are looked up in this
        ' image list.
        Me.RecipientsListView.SmallImageList = Me.RecipientIcons
        ' The column order here must match the order FindRecipients adds subitems: name first,
        ' then phone, alias, office, job title and company.
        Me.RecipientsListView.Columns.Add("", "Name", 75)
        Me.RecipientsListView.Columns.Add("", "Phone", 75)
        Me.RecipientsListView.Columns.Add("", "Alias", 75)
        Me.RecipientsListView.Columns.Add("", "Office", 75)
        Me.RecipientsListView.Columns.Add("", "Job Title", 75)
        Me.RecipientsListView.Columns.Add("", "Company", 75)

        'Enabling the Cc button in the dialog only when there is a Cc field
        If (Me.txtCcField Is Nothing) Then
            ' The Cc and Bcc buttons are re-evaluated on every call, so the enabled state follows
            ' the current fields at both load and each Find.
            Me.CcButton.Enabled = False
        Else
            Me.CcButton.Enabled = True
        End If

        'Enabling the Bcc button in the dialog only when there is a Bcc field
        If (Me.txtBccField Is Nothing) Then
            Me.BccButton.Enabled = False
        Else
            Me.BccButton.Enabled = True
        End If
    End Sub

    'Input: none
    'Process: Event procedure for Finding the objects based on the given criteria
    'Output: none
    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindButton.Click
        Dim strFindObjectstr As String = String.Empty
        Dim strObjectValues As String = ""

        'Initializing listview
        Me.InitializeListview()

        'Find Namesin Based on the criteria 
        'All Global address List
        If (Me.FindInComboBox.Items(Me.FindInComboBox.SelectedIndex) = "All Global Address List") Then
            ' Global list: users with a mailbox (homeMDB or msExchHomeServerName present),
            ' mail-enabled users and groups without a mailbox (mailnickname present), and all
            ' contacts.
            strFindObjectstr = "(|(&(objectCategory=person)(objectClass=user)(|(homeMDB=*)(msExchHomeServerName=*)))(&(mailnickname=*)(|(&(objectCategory=person)(objectClass=user)(!(homeMDB=*))(!(msExchHomeServerName=*)))))(&(mailnickname=*)(|(&(objectCategory=group)(!(homeMDB=*))(!(msExchHomeServerName=*)))))(&(objectCategory=person)(objectClass=contact)))"

            'All Users
        ElseIf (Me.FindInComboBox.Items(Me.FindInComboBox.SelectedIndex) = "All Users") Then
            ' Same two user clauses as the global list, without the group and contact branches.
            strFindObjectstr = "(|(&(objectCategory=person)(objectClass=user)(|(homeMDB=*)(msExchHomeServerName=*)))(&(mailnickname=*)(|(&(objectCategory=person)(objectClass=user)(!(homeMDB=*))(!(msExchHomeServerName=*))))))"

            'All Groups
        ElseIf (Me.FindInComboBox.Items(Me.FindInComboBox.SelectedIndex) = "All Groups") Then
            ' Only groups that have a mail alias and no mailbox attributes.
            strFindObjectstr = "(&(mailnickname=*)(|(&(objectCategory=group)(!(homeMDB=*))(!(msExchHomeServerName=*)))))"

            'All Contacts
        ElseIf (Me.FindInComboBox.Items(Me.FindInComboBox.SelectedIndex) = "All Contacts") Then
            ' Every contact object, whether or not it is mail-enabled.
            strFindObjectstr = "(&(objectCategory=person)(objectClass=contact))"

        End If

        'Getting the criteria values from the user
        strObjectValues = GetAdditionalFilterString()

        If Not String.IsNullOrEmpty(strObjectValues) Then
            ' Extra clauses narrow the scope instead of widening it; with a last name of Smith and
            ' All Contacts the filter becomes
            ' (&(&(objectCategory=person)(objectClass=contact))(sn=Smith*)).
            strFindObjectstr = "(&" + strFindObjectstr + strObjectValues + ")"
        End If

        'Finding the objects in the already fetched directory
        FindRecipients(strFindObjectstr)

        If (Me.RecipientsListView.Items.Count > 0) Then
            ' Selecting the first row lets To, Cc, Bcc and Properties act at once without a click;
            ' with no results the list stays empty and the label shows instead.
            Me.RecipientsListView.Items(0).Selected = True
        End If

    End Sub

    'Input: value typed by the user
    'Process: Escaping the LDAP filter special characters
    'Output: escaped value
    Private Function EscapeFilterValue(ByVal value As String) As String
        ' Backslash is replaced first so the backslashes added by the later escapes are not
        ' escaped again; for example a*(b becomes a\2a\28b, and the text then matches literally
        ' instead of acting as a wildcard or a grouping.
        Return value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")
    End Function

    'Input: none
    'Process: Getting the user Criteria 
    'Output: none
    Private Function GetAdditionalFilterString() As String
        ' Each filled box adds one prefix clause, and the clauses are simply joined so that the
        ' caller's AND combines them; Last Name Smith and City Oslo give (sn=Smith*)(l=Oslo*), and
        ' with all boxes empty the result is empty.
        Dim strObjectValues As String = ""
        Try
            'Getting the properties values from the text box control based on the AD attributes
            'Diaply Name
            If Not String.IsNullOrEmpty(Me.DisplayNameTextBox.Text) Then
                ' The empty test runs on the untrimmed text, so a box with only spaces still adds
                ' a clause such as (displayname=*), which then only requires the attribute to be
                ' present.
                strObjectValues = strObjectValues & "(displayname=" + EscapeFilterValue(Trim(Me.DisplayNameTextBox.Text)) + "*)"
            End If
            'Last Name
            If Not String.IsNullOrEmpty(Me.LastNameTextBox.Text) Then
                strObjectValues = strObjectValues & "(sn=" + EscapeFilterValue(Trim(Me.LastNameTextBox.Text)) + "*)"
            End If
            'Title
            If Not String.IsNullOrEmpty(Me.TitleTextBox.Text) Then
                strObjectValues = strObjectValues & "(title=" + EscapeFilterValue(Trim(Me.TitleTextBox.Text)) + "*)"
            End If
            'Company
            If Not String.IsNullOrEmpty(Me.CompanyTextBox.Text) Then
                strObjectValues = strObjectValues & "(company=" + EscapeFilterValue(Trim(Me.CompanyTextBox.Text)) + "*)"
            End If
            'Office
            If Not String.IsNullOrEmpty(Me.OfficeTextBox.Text) Then
                strObjectValues = strObjectValues & "(physicalDeliveryOfficeName=" + EscapeFilterValue(Trim(Me.OfficeTextBox.Text)) + "*)"
            End If
            'First Name
            If Not String.IsNullOrEmpty(Me.FirstNameTextBox.Text) Then
                strObjectValues = strObjectValues & "(givenname=" + EscapeFilterValue(Trim(Me.FirstNameTextBox.Text)) + "*)"
            End If
            'Alias
            If Not String.IsNullOrEmpty(Me.AliasTextBox.Text) Then
                strObjectValues = strObjectValues & "(mailNickName=" + EscapeFilterValue(Trim(Me.AliasTextBox.Text)) + "*)"
            End If
            'Department
            If Not String.IsNullOrEmpty(Me.DepartmentTextBox.Text) Then
                strObjectValues = strObjectValues & "(department=" + EscapeFilterValue(Trim(Me.DepartmentTextBox.Text)) + "*)"
            End If
            'City
            If Not String.IsNullOrEmpty(Me.CityTextBox.Text) Then
                strObjectValues = strObjectValues & "(l=" + EscapeFilterValue(Trim(Me.CityTextBox.Text)) + "*)"
            End If

        Catch ex As Exception
            ' On any failure the whole set of criteria is dropped and an empty string is returned,
            ' so the search runs on the scope filter alone.
            DirectoryServicesHelper.WriteToLogFile(CLS_NAME, "GetAdditionalFilterString", ex.Message, DirectoryServicesHelper.gErrorLogFileName, 0L)
            Return ""
        End Try

        Return strObjectValues
    End Function

    'Input: strFindObjectstr
    'Process: Getting the directoryentries in the active directory based on the given criteria
    'Output: None
    Private Sub FindRecipients(ByVal strFindObjectstr As String)

        Dim strDomainName As String = String.Empty
        Dim strLdapPath As String = String.Empty
        Dim isError As Boolean = False
        Dim objDirectoryEntry As DirectoryEntry = Nothing
        Dim objSearch As DirectorySearcher = Nothing
        Dim objResults As SearchResultCollection = Nothing
        Try
            ' The search base is the default naming context of the helper's configured server, and
            ' the search covers the whole subtree under it.
            strDomainName = DirectoryServicesHelper.GetDefalutNamingContext(DirectoryServicesHelper.gServerName)
            ' Empty user name and password are passed with Secure authentication, so the bind uses
            ' the current Windows credentials.
            If DirectoryServicesHelper.OpenDirectoryEntryObject(strDomainName, String.Empty, String.Empty, AuthenticationTypes.Secure, objDirectoryEntry) Then
                ' Only these attributes are loaded into each result, so a column can be filled
                ' only from this list; a new column needs its attribute added here as well.
                If DirectoryServicesHelper.OpenDirectorySearcher(objDirectoryEntry, SearchScope.Subtree, New String() {"cn", "mail", "telephoneNumber", "mailNickName", "physicalDeliveryOfficeName", "title", "company"}, strFindObjectstr, objSearch) Then

                    ' FindAll returns the whole result set at once, and the list view is filled
                    ' from it in one pass.
                    objResults = objSearch.FindAll()


                    ' Check weather the find values return any objects, 
                    'if find objects  then add to the listview 
                    'if no object found then show no entries found
                    If objResults.Count > 0 Then

                        Dim imgVariable As String
                        Dim I As Integer

                        Me.NoEntriesLabel.Visible = False

                        Dim objResult As SearchResult
                        For I = 0 To objResults.Count - 1
                            objResult = objResults.Item(I)
                            ' The schema class picks the icon key: user or group by name, and any
                            ' other class, such as contact, gets the contact icon.
                            If objResult.GetDirectoryEntry.SchemaClassName.ToLower = "user" Then
                                imgVariable = "user"
                            ElseIf objResult.GetDirectoryEntry.SchemaClassName.ToLower = "group" Then
                                imgVariable = "group"
                            Else
                                imgVariable = "contact"
                            End If

                            'Adding of all the direcotry entries in the acive directory to the listview
                            Dim strMail As String = ""
                            If (objResult.Properties.Contains("mail")) Then
                                ' Only the first value of multi-valued attributes is shown, here
                                ' and in each column below.
                                strMail = objResult.Properties("mail").Item(0).ToString
                            End If
                            ' The mail value becomes the item's Name key, which
                            ' cmdProperties_Click later passes on as the e-mail address, and cn
                            ' becomes the visible Name cell; entries without mail get an empty
                            ' key.
                            Dim lstItem As ListViewItem = Me.RecipientsListView.Items.Add(strMail, objResult.Properties("cn").Item(0).ToString, imgVariable)
                            'Phone
                            If (objResult.Properties.Contains("telephoneNumber")) Then
                                lstItem.SubItems.Add(objResult.Properties("telephoneNumber").Item(0).ToString)
                            Else
                                ' An empty subitem is still added for a missing attribute so each
                                ' later value stays under its own column.
                                lstItem.SubItems.Add("")
                            End If

                            'Alias
                            If (objResult.Properties.Contains("mailNickName")) Then
                                lstItem.SubItems.Add(objResult.Properties("mailNickName").Item(0).ToString)
                            Else
                                lstItem.SubItems.Add("")
                            End If
                            'Office
                            If (objResult.Properties.Contains("physicalDeliveryOfficeName")) Then
                                lstItem.SubItems.Add(objResult.Properties("physicalDeliveryOfficeName").Item(0).ToString)
                            Else
                                lstItem.SubItems.Add("")
                            End If
                            'Title
                            If (objResult.Properties.Contains("title")) Then
                                lstItem.SubItems.Add(objResult.Properties("title").Item(0).ToString)
                            Else
                                lstItem.SubItems.Add("")
                            End If
                            'Company
                            If (objResult.Properties.Contains("company")) Then
                                lstItem.SubItems.Add(objResult.Properties("company").Item(0).ToString)
                            Else
                                lstItem.SubItems.Add("")
                            End If

                            objResult = Nothing
                        Next
                    ElseIf objResults.Count = 0 Then
                        ' The label is hidden in InitializeListview before each search and shown
                        ' only when the search ran and returned nothing.
                        Me.NoEntriesLabel.Visible = True
                    End If
                End If

                objSearch.Dispose()

            End If
            objDirectoryEntry.Close()
        Catch ex As Exception
            ' Any error in binding, searching or reading a result is only logged; rows added
            ' before the error stay in the list.
            DirectoryServicesHelper.WriteToLogFile(CLS_NAME, "FindRecipients", ex.Message, DirectoryServicesHelper.gErrorLogFileName, 0L)
        Finally
            ' The Finally block releases the result collection, searcher and entry on both the
            ' success path and the error path.
            If objResults IsNot Nothing Then objResults.Dispose()
            If objSearch IsNot Nothing Then objSearch.Dispose()
            If objDirectoryEntry IsNot Nothing Then objDirectoryEntry.Close()
            objSearch = Nothing
            objDirectoryEntry = Nothing
        End Try

    End Sub

    Private Sub AddUserToField(ByVal name As String, ByRef txtObject As System.Windows.Forms.RichTextBox)

        'Input: name and object
        'Process: Adding the specified name object the textbox object 
        'Output: none
        If txtObject.Text.Length > 0 Then
            ' Names are separated by "; ", so adding Ann and then Bob to an empty box gives "Ann;
            ' Bob".
            txtObject.AppendText("; ")
        End If
        Dim ufont As New Font(Control.DefaultFont, FontStyle.Underline)
        ' Putting the caret at the end with SelectedText replacing an empty selection appends the
        ' name rather than overwriting any text.
        txtObject.SelectionStart = txtObject.Text.Length
        txtObject.SelectionColor = SystemColors.WindowText
        ' The inserted name is underlined in the window text color to mark it as a resolved
        ' recipient.
        txtObject.SelectionFont = ufont
        txtObject.SelectedText = name
        ufont = New Font(Control.DefaultFont, FontStyle.Regular)
        txtObject.SelectionStart = txtObject.Text.Length
        ' Resetting the font at the end caret means text typed later in the box is regular rather
        ' than underlined.
        txtObject.SelectionFont = ufont

    End Sub

    Private Sub cmdTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToButton.Click

        'Adding the seledted listview item to the Touser textbox
        If Me.RecipientsListView.SelectedItems.Count > 0 Then
            ' Only the first selected row is added, even though the list allows multiple
            ' selection.
            AddUserToField(Me.RecipientsListView.SelectedItems(0).Text, Me.txtToField)
        End If

    End Sub

    Private Sub cmdCC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CcButton.Click

        'Adding the seledted listview item to the Cc field of the dialog
        If Me.RecipientsListView.SelectedItems.Count > 0 Then
            ' The button is enabled only when a Cc box was supplied, so this handler expects
            ' txtCcField to be set.
            AddUserToField(Me.RecipientsListView.SelectedItems(0).Text, Me.txtCcField)
        End If

    End Sub

    Private Sub cmdBCC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BccButton.Click

        'Adding the seledted listview item to the Bcc field of the dialog
        If Me.RecipientsListView.SelectedItems.Count > 0 Then
            ' The button is enabled only when a Bcc box was supplied, so this handler expects
            ' txtBccField to be set.
            AddUserToField(Me.RecipientsListView.SelectedItems(0).Text, Me.txtBccField)
        End If

    End Sub

    Private Sub cmdProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PropertiesButton.Click

        'Get the properties of the selected listitem or the object
        Try
            If Me.RecipientsListView.SelectedItems.Count > 0 Then
                Dim gpObj As New RecipientPropertiesDialog
                ' The details dialog gets the cn shown in the row and the mail value stored as the
                ' row's Name key; it is shown modally and disposed when it closes.
                gpObj.DisplayName = Me.RecipientsListView.SelectedItems(0).Text
                gpObj.EMail = Me.RecipientsListView.SelectedItems(0).Name
                gpObj.ShowDialog()
                gpObj.Dispose()
                gpObj = Nothing
            End If


        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile(CLS_NAME, "PropertiesButton_Click", ex.Message, DirectoryServicesHelper.gErrorLogFileName, 0L)
        End Try


    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click

        'Close the form dialog when the close button is clicked
        Me.Close()

    End Sub

    Private Sub lvwRecipients_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RecipientsListView.KeyDown
        ' Sets Selected again on the first selected row at each key press, keeping that row
        ' selected.
        If Me.RecipientsListView.SelectedItems.Count > 0 Then
            Me.RecipientsListView.SelectedItems(0).Selected = True
        End If
    End Sub

    Private Sub lvwRecipients_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RecipientsListView.MouseDown
        ' Sets Selected again on the first selected row at each mouse press.
        If Me.RecipientsListView.SelectedItems.Count > 0 Then
            Me.RecipientsListView.SelectedItems(0).Selected = True
        End If
    End Sub

    Private Sub lvwRecipients_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RecipientsListView.MouseUp
        ' On mouse release the focused row, the one last clicked, is selected, so a click on a row
        ' always leaves that row selected.
        If Me.RecipientsListView.FocusedItem IsNot Nothing Then
            Me.RecipientsListView.FocusedItem.Selected = True
        End If
    End Sub
End Class
End Namespace
