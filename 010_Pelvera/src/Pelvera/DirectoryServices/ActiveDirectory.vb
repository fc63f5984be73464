' Resolves typed recipient names against Active Directory mail recipients and shows the pickers
' that let a user browse or confirm them. GetDisplayNames splits a RichTextBox on semicolons and
' styles each entry. Through ShowCheckNameDialog, which relies on SearchNames, it swaps the entry
' for a chosen directory name, or removes it when the user asks. The e-mail and display-name
' lookups build LDAP filters with the same recipient clause. They escape user text with
' EscapeLdapFilterValue and open connections through DirectoryServicesHelper, using its shared
' server name, product names and log file name. The constructor sets those shared values, so it
' must run before any lookup or dialog.
Option Strict On
Imports System.Collections.ObjectModel
Imports System.DirectoryServices
Imports App.AddressCheck

Namespace Pelvera.DirectoryServices
''' <summary>
''' Errors are never thrown to callers: each public member catches them, logs through
''' DirectoryServicesHelper.WriteToLogFile, and returns False, an empty string or nothing.
''' </summary>
Public Class ActiveDirectory

    ''' <summary>
    ''' Class name passed to every log entry this class writes.
    ''' </summary>
    Const gStrClassName As String = " Pelvera.DirectoryServices.ActiveDirectory"

    ''' <summary>
    ''' Returns "True" or "False" as a string, set by the last non-blank entry the second loop
    ''' handles. A skipped blank entry leaves the previous value, and an exception leaves whatever
    ''' value was set before it.
    ''' </summary>
    Public Function GetDisplayNames(ByRef AddressTextBox As RichTextBox) As String

        Dim tempName As String = String.Empty
        Dim ISDeleteThisList As Boolean
        Dim NamesSeperatedByColon() As String
        Dim i As Integer
        Dim ExchangeObj As ActiveDirectory
        Dim isSuccess As Boolean
        Dim lastPostion As Integer = 0
        Try
            ' An empty box skips all work and returns "False".
            If Not String.IsNullOrEmpty(AddressTextBox.Text) Then
                NamesSeperatedByColon = AddressTextBox.Text.Split(CChar(";"))
                ' A second instance is built from the current shared values, so its constructor
                ' writes the same values back into DirectoryServicesHelper.
                ExchangeObj = New ActiveDirectory(DirectoryServicesHelper.gProductLongName, DirectoryServicesHelper.gProductShortName, DirectoryServicesHelper.gErrorLogFileName)
                lastPostion = 0
                ' First pass marks every entry that fails the address check in red underline
                ' before any dialog opens, so the user sees all unresolved names at once.
                For i = 0 To NamesSeperatedByColon.Length - 1
                    If Not String.IsNullOrEmpty(NamesSeperatedByColon(i)) AndAlso Not IsValidMailSettingsGiven(NamesSeperatedByColon(i)) Then
                        Dim NameFont As New Font(Control.DefaultFont, FontStyle.Underline)
                        ' Searching from lastPostion, just past the previous match, makes repeated
                        ' text such as "ann;ann" mark the second occurrence on the second round
                        ' instead of the first one again.
                        AddressTextBox.Select(AddressTextBox.Text.IndexOf(NamesSeperatedByColon(i), lastPostion), NamesSeperatedByColon(i).Length)
                        lastPostion = AddressTextBox.SelectionStart + AddressTextBox.SelectionLength
                        AddressTextBox.SelectionColor = Color.Red
                        AddressTextBox.SelectionFont = NameFont
                    End If
                Next
                lastPostion = 0
                ' Second pass resolves entries one at a time; lastPostion is reset because the
                ' text will now change as entries are replaced.
                For i = 0 To NamesSeperatedByColon.Length - 1
                    tempName = String.Empty
                    ISDeleteThisList = False
                    ' Blank or whitespace-only pieces, such as the one after a trailing semicolon,
                    ' are skipped and leave isSuccess untouched.
                    If String.IsNullOrEmpty(NamesSeperatedByColon(i).Trim()) Then Continue For
                    ' Only entries that fail the address check reach the directory search and
                    ' dialog; the name is trimmed first so leading spaces do not spoil the prefix
                    ' match.
                    If Not IsValidMailSettingsGiven(NamesSeperatedByColon(i)) Then
                        ExchangeObj.ShowCheckNameDialog(NamesSeperatedByColon(i).Trim(), tempName, ISDeleteThisList)
                    Else
                        ' A syntactically valid address is kept as typed, untrimmed, and still
                        ' goes through the replace-and-restyle path below, which clears the red
                        ' marking from the first pass.
                        tempName = NamesSeperatedByColon(i)
                        isSuccess = True
                    End If
                    ' ISDeleteThisList is passed ByRef and is cleared before each entry, so
                    ' the value left by one dialog does not apply to the entries that follow.
                    If ISDeleteThisList Then
                        ' Removal searches the whole text from the start, not from lastPostion,
                        ' and deletes only the entry text; the separating semicolons stay in the
                        ' box.
                        AddressTextBox.Select(AddressTextBox.Text.IndexOf(NamesSeperatedByColon(i)), NamesSeperatedByColon(i).Length)
                        lastPostion = AddressTextBox.SelectionStart
                        AddressTextBox.SelectedText = String.Empty
                    Else
                        If Not String.IsNullOrEmpty(tempName) Then
                            Dim NameFont As New Font(Control.DefaultFont, FontStyle.Underline)
                            ' When the dialog was cancelled or returned no name, tempName is empty
                            ' and this branch is skipped, so the entry stays red and isSuccess
                            ' becomes False.
                            AddressTextBox.Select(AddressTextBox.Text.IndexOf(NamesSeperatedByColon(i), lastPostion), NamesSeperatedByColon(i).Length)
                            lastPostion = AddressTextBox.SelectionStart + tempName.Length
                            AddressTextBox.SelectedText = tempName
                            ' Assigning SelectedText collapses the selection, so the new text is
                            ' selected again (7 - 7 = 0, length 7) to give it normal colour and
                            ' underline.
                            AddressTextBox.SelectionStart = lastPostion - tempName.Length
                            AddressTextBox.SelectionLength = tempName.Length
                            AddressTextBox.SelectionColor = SystemColors.WindowText
                            AddressTextBox.SelectionFont = NameFont
                            ' The caret moves to the end and the font is reset to regular below,
                            ' so text the user types next is not underlined.
                            AddressTextBox.SelectionStart = AddressTextBox.Text.Length

                            NameFont = New Font(Control.DefaultFont, FontStyle.Regular)
                            AddressTextBox.SelectionFont = NameFont
                            isSuccess = True
                        Else
                            isSuccess = False
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile(gStrClassName, "ZipFilesAndFolders", ex.Message, DirectoryServicesHelper.gErrorLogFileName, 0)
        Finally
            ' Setting the result in Finally means an exception still returns the isSuccess value
            ' reached so far.
            GetDisplayNames = CStr(isSuccess)
        End Try
    End Function

    ''' <summary>
    ''' Looks up ToAddressName and asks the user to choose when the match is ambiguous. Returns True
    ''' only when the dialog was shown; a single match fills DisplayName silently but returns False.
    ''' DisplayName and ISDeleteThisList are in/out: their incoming values seed the dialog.
    ''' </summary>
    Public Function ShowCheckNameDialog(ByVal ToAddressName As String, ByRef DisplayName As String, ByRef ISDeleteThisList As Boolean) As Boolean
        Dim isSuccess As Boolean = False
        Dim searchResult As SearchResult
        Dim objSearchDA As SearchResultCollection
        Dim ObjDiaplayNames As CheckNamesDialog
        Try
            If String.IsNullOrEmpty(ToAddressName) Then
                Exit Function
            End If
            objSearchDA = Nothing
            If SearchNames(objSearchDA, ToAddressName, DirectoryServicesHelper.gErrorLogFileName) Then
                ' Zero or several matches both need the user. With zero, the dialog gets an empty
                ' collection, so the user can still edit or delete the entry.
                If (objSearchDA.Count = 0) Or (objSearchDA.Count > 1) Then
                    ObjDiaplayNames = New CheckNamesDialog
                    ObjDiaplayNames.UserDisplayName = DisplayName
                    ObjDiaplayNames.ISDeleteThisList = ISDeleteThisList
                    ObjDiaplayNames.SearchResultCollection = objSearchDA
                    ObjDiaplayNames.ToAddressName = ToAddressName
                    ObjDiaplayNames.ShowDialog()
                    ' On Cancel the caller's DisplayName and ISDeleteThisList are left as passed
                    ' in; GetDisplayNames clears both, so a cancel leaves the entry unchanged.
                    If ObjDiaplayNames.DialogResult <> Windows.Forms.DialogResult.Cancel Then
                        DisplayName = ObjDiaplayNames.UserDisplayName
                        ISDeleteThisList = ObjDiaplayNames.ISDeleteThisList
                    End If
                    isSuccess = True
                ElseIf objSearchDA.Count = 1 Then
                    ' Exactly one match: its cn value becomes the display name, without asking the
                    ' user.
                    For Each searchResult In objSearchDA
                        DisplayName = CStr(searchResult.Properties("cn")(0))
                        Exit For
                    Next
                End If
            Else
                DisplayName = String.Empty
            End If
        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile(gStrClassName, "ShowCheckNameDialog", ex.Message, DirectoryServicesHelper.gErrorLogFileName, 0)
        Finally
            ' Both the dialog and the search result collection, which holds directory resources,
            ' are released here whichever branch ran.
            ShowCheckNameDialog = isSuccess
            If ObjDiaplayNames IsNot Nothing Then ObjDiaplayNames.Dispose()
            ObjDiaplayNames = Nothing
            If objSearchDA IsNot Nothing Then objSearchDA.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs a subtree search for recipients whose cn or mail begins with searchString and hands the
    ''' live collection back to the caller, who must dispose it. Returns False when the connection
    ''' or searcher cannot be opened, or on any error.
    ''' </summary>
    Private Function SearchNames(ByRef searchResultsDA As SearchResultCollection, ByVal searchString As String, ByVal ErrorLogFile As String) As Boolean
        Dim strADPath As String = String.Empty
        Dim strADSearchFilter As String = String.Empty
        Dim strFilter As String = String.Empty
        Dim isSearchSuccess As Boolean = False
        Dim directoryEntry As DirectoryEntry = Nothing
        Dim directorySearcher As DirectorySearcher = Nothing
        Try
            ' Matches three kinds of recipient: users with a mailbox (homeMDB or
            ' msExchHomeServerName set), users with mailnickname but no mailbox, and groups with
            ' mailnickname. The result is then ANDed with a prefix test, for example searchString
            ' "Ann" adds "(|(cn=Ann*)(mail=Ann*))".
            strFilter = "(&(|(&(objectCategory=person)(objectClass=user)(|(homeMDB=*)(msExchHomeServerName=*)))" +
"(&(mailnickname=*)(|(&(objectCategory=person)(objectClass=user)(!(homeMDB=*))" +
"(!(msExchHomeServerName=*)))))(&(mailnickname=*)(|(&(objectCategory=group)(!(homeMDB=*))(!(msExchHomeServerName=*))))))" +
"(|(cn=" + EscapeLdapFilterValue(searchString) + "*)(mail=" + EscapeLdapFilterValue(searchString) + "*)))"

            strADPath = DirectoryServicesHelper.GetDefalutNamingContext(DirectoryServicesHelper.gServerName)
            ' Binds to the default naming context of the shared server with empty credentials and
            ' Secure authentication, so the current Windows account is used.
            If DirectoryServicesHelper.OpenDirectoryEntryObject(strADPath, String.Empty, String.Empty, AuthenticationTypes.Secure, directoryEntry) = True Then
                Dim reportLibraryArray() As String = {"cn", "mail"}
                If DirectoryServicesHelper.OpenDirectorySearcher(directoryEntry, System.DirectoryServices.SearchScope.Subtree, reportLibraryArray, _
                strFilter, directorySearcher) = True Then
                    ' Only cn and mail are requested, the two attributes callers read.
                    searchResultsDA = directorySearcher.FindAll()
                    isSearchSuccess = True
                End If
                directorySearcher.Dispose()
            End If
            directoryEntry.Close()
        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile(gStrClassName, "SearchNames", ex.Message, ErrorLogFile, 0)
            isSearchSuccess = False
        Finally
            If directorySearcher IsNot Nothing Then directorySearcher.Dispose()
            If directoryEntry IsNot Nothing Then directoryEntry.Close()
            directorySearcher = Nothing
            directoryEntry = Nothing
            SearchNames = isSearchSuccess
        End Try
    End Function

    ''' <summary>
    ''' Opens the recipient picker seeded with the caller's current selection. The collection is
    ''' replaced only when the user presses OK; any other close, or an error, returns False and
    ''' leaves it as passed.
    ''' </summary>
    Public Function ShowBrowseForReceipientsDialog(ByVal strServerNameWithPortNo As String,
                                                   ByVal strOrganizationName As String, ByVal strRecipientObjectClassName As String,
                                                   ByVal strUserName As String, ByVal strPassword As String, ByVal lngHandle As Long,
                                                   ByRef objRecipientSelectionInfo As Collection(Of RecipientSelectionInfo)) As Boolean

        Dim SelectRecipients As RecipientPickerDialog
        Dim GetAddress As Boolean
        Try

            SelectRecipients = New RecipientPickerDialog(strServerNameWithPortNo, strOrganizationName, strRecipientObjectClassName, strUserName, strPassword, lngHandle)
            SelectRecipients.RecipientObjectsInfo = objRecipientSelectionInfo
            SelectRecipients.ShowDialog()
            ' The result is read from the DialogResult property after ShowDialog returns.
            If SelectRecipients.DialogResult = DialogResult.OK Then
                objRecipientSelectionInfo = SelectRecipients.RecipientObjectsInfo
                GetAddress = True
            Else
                GetAddress = False
            End If
            SelectRecipients.Dispose()
        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile(gStrClassName, "ShowBrowseForReceipientsDialog", ex.Message, DirectoryServicesHelper.gErrorLogFileName, 0)
            GetAddress = False
        Finally

        End Try

        Return GetAddress
    End Function

    ''' <summary>
    ''' Same flow as the overload above, but it also passes the specification text, the dialog title
    ''' and description, and an optional ADsPath with its filter to the picker.
    ''' </summary>
    Public Function ShowBrowseForReceipientsDialog(ByVal strServerNameWithPortNo As String,
                                                  ByVal strOrganizationName As String, ByVal strRecipientObjectClassName As String,
                                                  ByVal strUserName As String, ByVal strPassword As String, ByVal lngHandle As Long,
                                                  ByRef strSpecification As String,
                                                  ByRef strPickerDialogText As String, ByRef strPickerDialogDesc As String,
                                                  ByRef objRecipientSelectionInfo As Collection(Of RecipientSelectionInfo), Optional ByVal strAdspath As String = Nothing, Optional ByVal strAdsPathFilter As String = Nothing) As Boolean
        Dim SelectRecipients As RecipientPickerDialog
        Dim GetAddress As Boolean

        Try

            ' These ByRef strings are only passed to the picker constructor; this method never
            ' assigns them.
            SelectRecipients = New RecipientPickerDialog(strServerNameWithPortNo, strOrganizationName, strRecipientObjectClassName, strUserName, strPassword,
                                                    strSpecification, strPickerDialogText, strPickerDialogDesc, lngHandle, strAdspath, strAdsPathFilter)
            SelectRecipients.RecipientObjectsInfo = objRecipientSelectionInfo
            SelectRecipients.ShowDialog()
            If SelectRecipients.DialogResult = DialogResult.OK Then
                objRecipientSelectionInfo = SelectRecipients.RecipientObjectsInfo
                GetAddress = True
            Else
                GetAddress = False
            End If
            SelectRecipients.Dispose()
        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile(gStrClassName, "ShowBrowseForReceipientsDialog", ex.Message, DirectoryServicesHelper.gErrorLogFileName, 0)
            GetAddress = False
        Finally

        End Try

        Return GetAddress
    End Function

    ''' <summary>
    ''' Writes the product names and the log file name into shared fields of
    ''' DirectoryServicesHelper, so every instance and every later log call uses the values of the
    ''' most recent construction.
    ''' </summary>
    Public Sub New(ByVal ProductLongName As String, ByVal ProductShortName As String, ByVal ErrorLogFileName As String)
        DirectoryServicesHelper.gProductLongName = ProductLongName
        DirectoryServicesHelper.gProductShortName = ProductShortName
        DirectoryServicesHelper.gErrorLogFileName = ErrorLogFileName
    End Sub

    ''' <summary>
    ''' Single-name wrapper around the array overload. It returns the mail value of the first result
    ''' that overload reports, or False with ADObjectEmailAddress untouched when nothing matched.
    ''' </summary>
    Public Function GetEMailAddressForADObjects(ByVal ADObjectDisplayName As String, ByRef ADObjectEmailAddress As String) As Boolean
        Dim isSuccess As Boolean = False
        Try
            Dim ADObjectEmailAddresses() As String
            Dim ADObjectDisplayNames() As String
            ReDim ADObjectDisplayNames(0)
            ' ReDim to -1 creates an empty array rather than Nothing; the overload replaces it
            ' with a sized array when results exist.
            ReDim ADObjectEmailAddresses(-1)
            ADObjectDisplayNames(0) = ADObjectDisplayName
            If GetEMailAddressForADObjects(ADObjectDisplayNames, ADObjectEmailAddresses) Then
                ADObjectDisplayName = ADObjectDisplayNames(0)
                ADObjectEmailAddress = ADObjectEmailAddresses(0)
                isSuccess = True
            End If
        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile(gStrClassName, "SearchNames", ex.Message, DirectoryServicesHelper.gErrorLogFileName, 0)
            isSuccess = False
        End Try
        Return isSuccess
    End Function

    ''' <summary>
    ''' Looks up exact cn matches for every name and fills ListofADObjectEmailAddress with each
    ''' result's mail value, in the order the directory returns them. The output can therefore
    ''' differ in order and count from the input, since names may be missing or shared. Returns True
    ''' only when at least one result was found.
    ''' </summary>
    Public Function GetEMailAddressForADObjects(ByVal ListofADObjectDisplayName() As String, ByRef ListofADObjectEmailAddress() As String) As Boolean
        Dim strADPath As String = String.Empty
        Dim strFilter As String = String.Empty
        Dim strADSearchFilter As String = String.Empty
        Dim isSuccess As Boolean = False
        Dim i As Integer
        Dim CommandText As String
        Dim directoryEntry As DirectoryEntry = Nothing
        Dim directorySearcher As DirectorySearcher = Nothing
        Dim searchResult As SearchResult
        Dim objSearchDA As SearchResultCollection = Nothing
        Try

            ' Example: {"Ann Lee", "Bob"} gives "(|(cn=Ann Lee)(cn=Bob))"; unlike SearchNames
            ' there is no trailing *, so only whole cn values match.
            If ListofADObjectDisplayName.Length > 0 Then
                For i = 0 To ListofADObjectDisplayName.GetUpperBound(0)
                    strADSearchFilter = strADSearchFilter + "(cn=" & EscapeLdapFilterValue(ListofADObjectDisplayName(i)) & ")"
                Next
                strADSearchFilter = "(|" & strADSearchFilter + ")"
            End If
            ' An empty input array leaves strADSearchFilter empty, and the else branch then
            ' searches for every recipient of the three kinds with no name restriction.
            If Not String.IsNullOrEmpty(strADSearchFilter) Then
                CommandText = "(&(|(&(objectCategory=person)(objectClass=user)(|(homeMDB=*)(msExchHomeServerName=*)))" +
                    "(&(mailnickname=*)(|(&(objectCategory=person)(objectClass=user)(!(homeMDB=*))" +
                    "(!(msExchHomeServerName=*)))))(&(mailnickname=*)(|(&(objectCategory=group)(!(homeMDB=*))(!(msExchHomeServerName=*))))))" +
                    strADSearchFilter + ")"
            Else
                ' Same recipient clause as the branch above, without the outer AND and name
                ' filter.
                CommandText = "(|(&(objectCategory=person)(objectClass=user)(|(homeMDB=*)(msExchHomeServerName=*)))" +
    "(&(mailnickname=*)(|(&(objectCategory=person)(objectClass=user)(!(homeMDB=*))" +
    "(!(msExchHomeServerName=*)))))(&(mailnickname=*)(|(&(objectCategory=group)(!(homeMDB=*))(!(msExchHomeServerName=*))))))"

            End If
            strADPath = DirectoryServicesHelper.GetDefalutNamingContext(DirectoryServicesHelper.gServerName)
            If DirectoryServicesHelper.OpenDirectoryEntryObject(strADPath, String.Empty, String.Empty, AuthenticationTypes.Secure, directoryEntry) = True Then
                Dim reportLibraryArray() As String = {"cn", "mail"}
                If DirectoryServicesHelper.OpenDirectorySearcher(directoryEntry, System.DirectoryServices.SearchScope.Subtree, reportLibraryArray, CommandText, directorySearcher) = True Then
                    objSearchDA = directorySearcher.FindAll()
                    If objSearchDA.Count > 0 Then
                        ' Sized from the result count, so with two results indexes 0 and 1 are
                        ' filled in result order.
                        ReDim ListofADObjectEmailAddress(objSearchDA.Count - 1)
                        i = 0

                        For Each searchResult In objSearchDA
                            Dim strEMailAddress As String
                            strEMailAddress = searchResult.Properties("mail")(0).ToString
                            ListofADObjectEmailAddress(i) = strEMailAddress
                            strEMailAddress = String.Empty
                            i += 1
                        Next
                        isSuccess = True
                    Else
                        ' With no results the caller gets Nothing, not an empty array, and the
                        ' method returns False.
                        ListofADObjectEmailAddress = Nothing
                    End If
                End If
                directorySearcher.Dispose()
            End If
            directoryEntry.Close()
        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile(gStrClassName, "SearchNames", ex.Message, DirectoryServicesHelper.gErrorLogFileName, 0)
            isSuccess = False
        Finally
            If objSearchDA IsNot Nothing Then objSearchDA.Dispose()
            If directorySearcher IsNot Nothing Then directorySearcher.Dispose()
            If directoryEntry IsNot Nothing Then directoryEntry.Close()
            directorySearcher = Nothing
            directoryEntry = Nothing
            objSearchDA = Nothing
            GetEMailAddressForADObjects = isSuccess
        End Try
    End Function

    ''' <summary>
    ''' Checks that the text looks like an e-mail address: after trimming, exactly one "@" that is
    ''' not first or last, no "..", no leading or trailing ".", a dot in the domain, no "-" at the
    ''' domain start, and no "." just before the "@". Null or empty returns False.
    ''' </summary>
    Private Function IsValidMailSettingsGiven(ByVal strBodyHtmlImageFolder As String) As Boolean
        Dim isValid As Boolean = False
        Dim strSplitValues() As String = {}

        Try
            If Not String.IsNullOrEmpty(strBodyHtmlImageFolder) Then
                strBodyHtmlImageFolder = strBodyHtmlImageFolder.Trim
                If strBodyHtmlImageFolder.Contains("@") = False Then
                    Exit Function
                End If
                If strBodyHtmlImageFolder.StartsWith(".") Then
                    Exit Function
                End If
                If strBodyHtmlImageFolder.EndsWith(".") Then
                    Exit Function
                End If
                If strBodyHtmlImageFolder.Contains("..") Then
                    Exit Function
                End If
                If strBodyHtmlImageFolder.StartsWith("@") Then
                    Exit Function
                End If
                If strBodyHtmlImageFolder.EndsWith("@") Then
                    Exit Function
                End If

                strSplitValues = strBodyHtmlImageFolder.Split(CChar("@"))
                If strSplitValues.GetUpperBound(0) > 1 Then
                    Exit Function
                End If

                ' "a@bcom" fails here because the domain part has no dot.
                If strSplitValues(1).Contains(".") = False Then
                    Exit Function
                End If
                If strSplitValues(1).StartsWith("-") Then
                    Exit Function
                End If
                If strSplitValues(0).EndsWith(".") Then
                    Exit Function
                End If
                isValid = True
            End If
        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile(gStrClassName, "IsValidMailSettingsGiven", ex.Message, DirectoryServicesHelper.gErrorLogFileName, 0)
            isValid = False
        Finally
            IsValidMailSettingsGiven = isValid
        End Try
    End Function

    ''' <summary>
    ''' Returns the cn of the first recipient whose mail equals EmailAddress exactly, or an empty
    ''' string when the address is empty, nothing matched or the search failed.
    ''' </summary>
    Public Function GetDisplayNameofEmailAddress(ByVal EmailAddress As String) As String
        Dim strADPath As String = String.Empty
        Dim strADSearchFilter As String = String.Empty
        Dim CommandText As String = String.Empty
        Dim directoryEntry As DirectoryEntry = Nothing
        Dim directorySearcher As DirectorySearcher = Nothing
        Dim searchResult As SearchResult = Nothing
        Dim objSearchDA As SearchResultCollection = Nothing
        Dim isSuccess As Boolean = False
        Dim DisplayName As String = ""

        Try
            If String.IsNullOrEmpty(EmailAddress) Then
                Return ""
            End If
            strADSearchFilter = "(|(mail=" + EscapeLdapFilterValue(EmailAddress) + "))"
            CommandText = "(&(|(&(objectCategory=person)(objectClass=user)(|(homeMDB=*)(msExchHomeServerName=*)))" +
                    "(&(mailnickname=*)(|(&(objectCategory=person)(objectClass=user)(!(homeMDB=*))" +
                    "(!(msExchHomeServerName=*)))))(&(mailnickname=*)(|(&(objectCategory=group)(!(homeMDB=*))(!(msExchHomeServerName=*))))))" +
                    strADSearchFilter + ")"
            strADPath = DirectoryServicesHelper.GetDefalutNamingContext(DirectoryServicesHelper.gServerName)
            If DirectoryServicesHelper.OpenDirectoryEntryObject(strADPath, String.Empty, String.Empty, AuthenticationTypes.Secure, directoryEntry) = True Then
                Dim reportLibraryArray() As String = {"cn", "mail"}
                If DirectoryServicesHelper.OpenDirectorySearcher(directoryEntry, System.DirectoryServices.SearchScope.Subtree, reportLibraryArray, CommandText, directorySearcher) = True Then
                    objSearchDA = directorySearcher.FindAll()
                    ' When several recipients share the address, the first returned by the
                    ' directory wins.
                    If objSearchDA.Count > 0 Then
                        searchResult = objSearchDA.Item(0)
                        DisplayName = searchResult.Properties("cn")(0).ToString
                        isSuccess = True
                    End If
                End If
                directorySearcher.Dispose()
            End If
            directoryEntry.Close()
        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile(gStrClassName, "SearchNames", ex.Message, DirectoryServicesHelper.gErrorLogFileName, 0)
            isSuccess = False
        Finally
            If objSearchDA IsNot Nothing Then objSearchDA.Dispose()
            If directorySearcher IsNot Nothing Then directorySearcher.Dispose()
            If directoryEntry IsNot Nothing Then directoryEntry.Close()
            directorySearcher = Nothing
            directoryEntry = Nothing
            objSearchDA = Nothing
        End Try
        Return DisplayName
    End Function

    ''' <summary>
    ''' Overload for a To box only; the CC and BCC boxes are passed as Nothing to the full version.
    ''' </summary>
    Public Sub ShowAddressBookDialog(ByRef ToAddressBox As RichTextBox, ByRef Parent As Object)
        ShowAddressBookDialog(ToAddressBox, Nothing, Nothing, Parent)
    End Sub

    ''' <summary>
    ''' Overload for To and CC boxes; the BCC box is passed as Nothing.
    ''' </summary>
    Public Sub ShowAddressBookDialog(ByRef ToAddressBox As RichTextBox, ByRef CCAddressBox As RichTextBox, ByRef Parent As Object)
        ShowAddressBookDialog(ToAddressBox, CCAddressBox, Nothing, Parent)
    End Sub

    ''' <summary>
    ''' Gives the address-book dialog the recipient boxes to fill and shows it modally. Boxes passed
    ''' as Nothing are handed through unchanged.
    ''' </summary>
    Public Sub ShowAddressBookDialog(ByRef ToAddressBox As RichTextBox, ByRef CCAddressBox As RichTextBox, _
    ByRef BCCAddressBox As RichTextBox, ByRef Parent As Object)
        Dim ObjFindNames As FindNamesDialog
        Try
            ObjFindNames = New FindNamesDialog
            ObjFindNames.ToRecipientBox = ToAddressBox
            ObjFindNames.CcRecipientBox = CCAddressBox
            ObjFindNames.BccRecipientBox = BCCAddressBox
            ' Parent must be an IWin32Window such as a Form. Any other object makes CType throw,
            ' which is logged, and no dialog appears.
            If Parent IsNot Nothing Then
                ObjFindNames.ShowDialog(CType(Parent, IWin32Window))
            Else
                ObjFindNames.ShowDialog()
            End If

            ObjFindNames.Dispose()
            ObjFindNames = Nothing
        Catch ex As Exception
            DirectoryServicesHelper.WriteToLogFile(gStrClassName, "ShowAddressBookDialog", ex.Message, DirectoryServicesHelper.gErrorLogFileName, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Escapes the characters that have meaning inside an LDAP filter value, so user text cannot
    ''' add wildcards or change the filter's grouping. Null or empty input is returned as is.
    ''' </summary>
    Private Shared Function EscapeLdapFilterValue(ByVal value As String) As String
        If String.IsNullOrEmpty(value) Then Return value
        ' The backslash must be replaced first: doing it after "*" would turn the "\2a" just
        ' produced into "\5c2a". Example: "a\b*" becomes "a\5cb\2a".
        Return value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")
    End Function

End Class
End Namespace
