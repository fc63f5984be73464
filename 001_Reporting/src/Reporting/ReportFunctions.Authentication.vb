Imports System.DirectoryServices
Imports EVRENOManager60.Support

Namespace Reporting
Partial Module ReportFunctions
#Region "Methods for User Password authentication"

#Region "CheckAuthentication"
    'Added on dec 12 2006
    Public Function CheckAuthentication(ByVal strDCName As String, ByVal strDomainName As String, _
                                        ByRef strUserName As Object, ByRef strPassWord As String, _
                                        ByRef DCInputOption As DomainSelectionInfo.DcNameInputOption) As Boolean


        ' The connection manager's saved connections are read as a DataTable whose rows carry
        ' "Server Name", "User Name", "Connection Status" and "Password" columns. Credentials are
        ' resolved in this order: a connected entry for this server and user, then the logged-in
        ' Windows user, then a saved profile with the same name, and finally the interactive
        ' dialog.
        Dim objDsTableConnectionManager As DataTable
        ' This stays Nothing unless the dialog path runs, and it is cleared in Finally.
        Dim DomainSelectionInfo As DomainSelectionInfo = Nothing
        Try
            'Fixed with logged in user connection monitoring, may 2 2008
            objDsTableConnectionManager = My.Forms.MainForm.ConnectionMGRFromXMLtoDataTable
            ' The table can be Nothing when no connection manager settings exist yet. In that case
            ' the scan is skipped and resolution moves on to the user-name and profile checks.
            If objDsTableConnectionManager IsNot Nothing Then
                Dim intLoop As Integer
                For intLoop = 0 To objDsTableConnectionManager.Rows.Count - 1

                    ' Server names are compared without regard to case, so "DC01" matches "dc01".
                    If String.Compare(CStr(objDsTableConnectionManager.Rows(intLoop).Item("Server Name")), strDCName, True) = 0 Then
                        'When Connect as is CURRENT_USER is made in connectionManager then we must take the current loggedin userName
                        If String.Compare(CStr(objDsTableConnectionManager.Rows(intLoop).Item("User Name")), CStr(strUserName), True) = 0 Then
                            ' A match on both server and user is only reused when its status reads
                            ' "Connected". Any other status jumps straight past the loop, so later
                            ' rows are never checked for a connected duplicate.
                            Dim blnAlreadyConnected As Boolean = (String.Compare(CStr(objDsTableConnectionManager.Rows(intLoop).Item("Connection Status")), "Connected", True) = 0)

                            If blnAlreadyConnected Then
                                ' An empty user name is handed back when the saved user is the
                                ' logged-in user. Callers can tell the current account is in use
                                ' rather than explicit credentials.
                                If String.Compare(CStr(strUserName), My.User.Name, True) = 0 Then
                                    strUserName = String.Empty
                                End If
                                strPassWord = CStr(objDsTableConnectionManager.Rows(intLoop).Item("Password"))
                                CheckAuthentication = True 'Since this is already connected
                            Else
                                ' The jump skips the remaining rows and lands on the disposal
                                ' step. The profile lookup still runs afterwards because
                                ' CheckAuthentication is still False.
                                GoTo EndHere
                            End If
                        End If
                    End If
                Next
            End If
EndHere:
            ' The table is released here and set to Nothing so that the Finally block does not
            ' dispose it a second time.
            If objDsTableConnectionManager IsNot Nothing Then
                objDsTableConnectionManager.Dispose()
                objDsTableConnectionManager = Nothing
            End If
            If Not CheckAuthentication Then
                ' strUserName is an Object passed ByRef. This CStr turns whatever the caller
                ' passed into a String before it is compared or handed back.
                If strUserName IsNot Nothing Then
                    strUserName = CStr(strUserName)
                    If String.Compare(CStr(strUserName), My.User.Name, True) = 0 Then
                        'This is to avoid asking for user name when UserName is logged in user
                        strUserName = String.Empty
                        ' The logged-in user needs no stored password. Both values are emptied and
                        ' the result is treated as resolved, but it is still checked against the
                        ' server below.
                        strPassWord = String.Empty
                        CheckAuthentication = True
                    Else
                        ' Saved profiles are matched by name without regard to case. The first
                        ' match supplies the password, and the loop stops there.
                        Dim arrProfiles As Array = ProfileManagerBase.GetProfiles
                        If arrProfiles.Length > 0 Then
                            Dim intLoop As Short
                            ' The loop counter is a Short, so the profile array must hold no more
                            ' than 32768 entries or CShort throws. That throw is caught below, and
                            ' the method returns False.
                            For intLoop = 0 To CShort(arrProfiles.Length - 1)
                                If String.Compare(CStr(arrProfiles(intLoop)), CStr(strUserName), True) = 0 Then
                                    CheckAuthentication = True
                                    strPassWord = ProfileManagerBase.GetPasswordForProfile(CStr(strUserName))
                                    arrProfiles = Nothing
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            End If
            If CheckAuthentication Then
                ' Credentials found without the dialog are always tried against the server. The
                ' method's result is therefore whether the LDAP bind succeeds, and a failed bind
                ' shows a message box by default.
                Return ISServerAccessible(strDCName, CStr(strUserName), strPassWord)
            Else
                ' The dialog path is reached only when nothing earlier resolved credentials. The
                ' domain controller, domain and user name are passed to the dialog so it opens
                ' pre-filled.
                ShowConnectToDomainControllerDialog(strDCName, strDomainName, CStr(strUserName), DCInputOption, DomainSelectionInfo)
                ' If the dialog call itself failed, DomainSelectionInfo can still be Nothing here.
                ' The resulting exception is logged and the method returns False.
                If DomainSelectionInfo.IsDomainSelectionValid Then
                    'Connection to the DC Successful
                    strUserName = DomainSelectionInfo.UserName
                    strPassWord = DomainSelectionInfo.AuthInfo
                    ' Credentials accepted in the dialog are written to the connection manager
                    ' XML. A later call for the same server can then reuse them without prompting.
                    UpdateConnectionInfo(DomainSelectionInfo)
                    CheckAuthentication = True
                Else
                    ' Exit Function returns the current value of CheckAuthentication, which is
                    ' False on this path.
                    Exit Function
                End If
            End If
        Catch ex As Exception
            ' Any failure is logged and reported as not authenticated, whichever step threw.
            WriteToLog("mFunctions", "CheckAuthentication", ex.Message, 0L, "", "")
            CheckAuthentication = False
        Finally
            DomainSelectionInfo = Nothing
            If objDsTableConnectionManager IsNot Nothing Then
                objDsTableConnectionManager.Dispose()
                objDsTableConnectionManager = Nothing
            End If
            ' Testing the m_DomainSelectionForm backing field avoids reading
            ' My.Forms.DomainSelectionForm. Reading that property would create a new default
            ' instance just to dispose it.
            If My.Forms.m_DomainSelectionForm IsNot Nothing Then
                My.Forms.DomainSelectionForm.Dispose()
                My.Forms.DomainSelectionForm = Nothing
            End If
        End Try
    End Function
    'Added on dec 12 2006
    Public Sub ShowConnectToDomainControllerDialog(ByVal strDcName As String, ByVal strDomainName As String, _
                                                   ByVal strUserName As String, ByVal DCInputOption As DomainSelectionInfo.DcNameInputOption, _
                                                   ByRef DomainSelectionInfo As DomainSelectionInfo, _
                                                   Optional ByVal IsSelectServer As Boolean = False)
        ' The form receives this object. The fields the caller reads after the dialog closes, such
        ' as UserName, AuthInfo and IsDomainSelectionValid, are taken from it.
        Dim objSelectionInfo As New DomainSelectionInfo
        Dim strTitle As String = "Connect to domain controller"
        Dim strDescription As String = "Enter user name and password or select 'Log on as current user' to connect to the domain controller and retrieve permissions. You can click 'Store the above credentials in Microsoft Stored user Nameand Password applet' to store the credential for future use."
        Try
            With objSelectionInfo
                ' The moniker type is fixed to LDAP, so the dialog always connects to the domain
                ' controller over LDAP.
                .MonikerType = ReportConstants.MonikerType2.MonikerTypeLDAP
                .SelectedHostName = strDcName
                .SelectedDomainName = strDomainName
                .DCInputOption = DCInputOption
                .UserName = strUserName
            End With
            Dim frm As DomainSelectionForm = My.Forms.DomainSelectionForm
            frm.ConnectionMGRSelectOption = IsSelectServer
            frm.DomainSelectionObject = objSelectionInfo
            ' IsSelectServer defaults to False. In that case the form is not shown in its
            ' connection manager selection mode.
            frm.IsReusabilityMode = True
            frm.Title = strTitle
            frm.Description = strDescription
            ' ShowDialog is modal, so the selection object is complete once this returns.
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
            ' The default instance is cleared so the next use of My.Forms.DomainSelectionForm
            ' creates a fresh form instead of touching the disposed one.
            My.Forms.DomainSelectionForm = Nothing
            ' An empty user name after the dialog is replaced with the logged-in user's name.
            ' CheckAuthentication therefore never stores an empty name from this path.
            If String.IsNullOrEmpty(objSelectionInfo.UserName) Then
                objSelectionInfo.UserName = My.User.Name
            End If
            DomainSelectionInfo = objSelectionInfo
        Catch ex As Exception
            ' On failure the ByRef argument is left unchanged and the error is only logged, so
            ' callers must allow for it still being Nothing.
            WriteToLog("mFunctions", "", ex.Message, 0L, "", "")
        End Try
    End Sub
    Public Function ShowConnectionManagerDialog() As DomainSelectionInfo
        Try
            Dim DomainSelectionInfo As New DomainSelectionInfo
            Dim frm As New frmConnectionManager
            frm.DomainSelectionObject = DomainSelectionInfo
            ' The "AzureADReport", "EMailSettings" and "ProfileManager" nodes are removed by key
            ' before the form is shown. This version of the dialog therefore offers only the
            ' remaining configuration sections.
            frm.TvwADReportConfiguration.Nodes.Remove(frm.TvwADReportConfiguration.Nodes("AzureADReport"))
            frm.TvwADReportConfiguration.Nodes.Remove(frm.TvwADReportConfiguration.Nodes("EMailSettings"))
            frm.TvwADReportConfiguration.Nodes.Remove(frm.TvwADReportConfiguration.Nodes("ProfileManager"))
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
            ' The object returned is the one the form was given. When an exception is caught,
            ' nothing is assigned and the function returns its type's default value.
            Return DomainSelectionInfo
        Catch ex As Exception
            WriteToLog("mFunctions", "ShowConnectionManagerDialog", ex.Message, 0L, "", "")
        End Try
    End Function
    'Updates the connection manager xml
    Public Sub UpdateConnectionInfo(ByRef objDomainSelectionInfo As DomainSelectionInfo)
        Dim objDsTableConnectionManager As New DataTable
        Dim objDrConnectionManager As DataRow
        Dim intLoop As Integer
        Dim blnCasePresent As Boolean
        Dim intIndex As Integer
        Dim strDCNameInputOption As String
        Try
            ' The table is taken from the main form's cached copy of ConnectionMGRSettings.XML,
            ' and that copy is replaced at the end.
            objDsTableConnectionManager = My.Forms.MainForm.ConnectionMGRFromXMLtoDataTable
            intLoop = 0
            ' A table with no columns means no settings exist yet. SetReportHeader builds the
            ' "ConnectionMGR Settings" columns so the row assignments below have named columns to
            ' write to.
            If objDsTableConnectionManager.Columns.Count = 0 Then
                SetReportHeader("ConnectionMGR Settings", objDsTableConnectionManager)
            End If
            ' CStr on the enum yields its numeric value as text, and that number is what the
            ' "Options" column holds.
            strDCNameInputOption = CStr(objDomainSelectionInfo.DCInputOption)
            ' Only the first row whose server name matches, compared without regard to case, is
            ' replaced. Combined with the new row below, this keeps one entry per server when the
            ' file starts that way.
            For intLoop = 0 To objDsTableConnectionManager.Rows.Count - 1
                If String.Compare(CStr(objDsTableConnectionManager.Rows(intLoop).Item("Server Name")), _
                objDomainSelectionInfo.SelectedHostName, True) = 0 Then
                    blnCasePresent = True
                    intIndex = intLoop
                    Exit For
                End If
            Next
            If blnCasePresent Then
                ' DataRow.Delete marks the row as deleted instead of removing it at once.
                ' Rows.Count and the indexes of other rows are therefore unchanged.
                objDsTableConnectionManager.Rows(intIndex).Delete()
            End If
            objDrConnectionManager = objDsTableConnectionManager.NewRow
            ' A missing user name is logged but not rejected. The row is still written with an
            ' empty "User Name".
            If objDomainSelectionInfo.UserName Is Nothing Then
                WriteToLog("mFunctions", "UpdateConnectionInfo", "Upadting connection info username returned nothing", 0L, "", "")

            End If
            objDrConnectionManager.Item("Server Name") = objDomainSelectionInfo.SelectedHostName
            objDrConnectionManager.Item("Domain Name") = objDomainSelectionInfo.SelectedDomainName
            objDrConnectionManager.Item("User Name") = objDomainSelectionInfo.UserName
            objDrConnectionManager.Item("Options") = strDCNameInputOption
            objDrConnectionManager.Item("ConnectAs") = objDomainSelectionInfo.ConnectAs
            objDrConnectionManager.Item("SavedProfile") = objDomainSelectionInfo.SaveAs
            ' The "Password" column receives AuthInfo unchanged, and CheckAuthentication reads it
            ' back as the password for connected entries.
            objDrConnectionManager.Item("Password") = objDomainSelectionInfo.AuthInfo
            objDrConnectionManager.Item("Connection Status") = objDomainSelectionInfo.ConnectionStatus
            objDsTableConnectionManager.Rows.Add(objDrConnectionManager)
            ' After Rows.Add the table holds at least one row, so the file is always rewritten and
            ' the cached copy on MainForm is always replaced.
            If objDsTableConnectionManager.Rows.Count > 0 Then
                WriteConnectionMGRSettingsToXML(Common.ApplicationSettingsPath("ConnectionMGRSettings.XML"), objDsTableConnectionManager)
                My.Forms.MainForm.ConnectionMGRFromXMLtoDataTable = objDsTableConnectionManager
            End If
        Catch ex As Exception
            WriteToLog("mFunctions", "UpdateConnectionInfo", ex.Message, 0L, "", "")
        Finally
            If objDsTableConnectionManager IsNot Nothing Then
                objDsTableConnectionManager.Dispose()
                objDsTableConnectionManager = Nothing
            End If
            objDrConnectionManager = Nothing
        End Try

    End Sub
    'Added on dec 12 2006
    Public Function ISServerAccessible(ByVal strDCName As String, ByVal strUserName As String, ByVal strPassword As String, _
    Optional ByVal blnShowMessageBox As Boolean = True, Optional ByRef iErrorCode As Integer = 0, _
    Optional ByRef StrErrorMessage As String = Nothing) As Boolean
        ' objDirectoryEntry is filled by the ByRef argument of OpenDirectoryEntryObject and is
        ' disposed in Finally whatever the outcome.
        Dim objDirectoryEntry As DirectoryEntry = Nothing
        Dim objTempnativeObject As Object = Nothing
        ' The wait cursor stays up during both binds and is restored in Finally, including on
        ' failure.
        Cursor.Current = Cursors.WaitCursor
        Try
            ' The first bind is to RootDSE on the named controller with Secure authentication. Its
            ' resolved Path is reused for the second bind.
            Common.OpenDirectoryEntryObject("LDAP://" & strDCName & "/RootDSE", strUserName, _
                                             strPassword, AuthenticationTypes.Secure, objDirectoryEntry)

            ' A second bind goes through the late-bound ADSI "LDAP:" namespace with the same
            ' credentials. If either bind rejects them, the Catch block reports False.
            objTempnativeObject = GetObject("LDAP:").OpenDSObject(objDirectoryEntry.Path, strUserName, strPassword, AuthenticationTypes.Secure)
            objDirectoryEntry.Dispose()
            Return True
        Catch ex As Exception
            If blnShowMessageBox Then
                MessageBox.Show(ex.Message, _
                        "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            ' Err.Number is read from the VB error state that the Catch sets, so callers receive a
            ' numeric code alongside the message.
            iErrorCode = Err.Number()
            StrErrorMessage = ex.Message
            Return False
        Finally
            If objDirectoryEntry IsNot Nothing Then
                objDirectoryEntry.Dispose()
                objDirectoryEntry = Nothing
            End If
            Cursor.Current = Cursors.Default
        End Try
    End Function
#End Region
#End Region

    Public Function ListItemPresent(ByRef objListView As ListView, ByVal strItemName As String) As Boolean
        Dim blnItemExists As Boolean
        ' A Nothing list view, an empty list view or an empty name all give False, the Boolean
        ' default.
        If objListView IsNot Nothing Then
            If objListView.Items.Count >= 1 Then
                If Not String.IsNullOrEmpty(strItemName) Then
                    ' ContainsKey matches the item's Name key, not its displayed Text.
                    If objListView.Items.ContainsKey(strItemName) Then
                        blnItemExists = True
                    Else
                        blnItemExists = False
                    End If
                End If
                Return blnItemExists

            End If
        End If
    End Function
    ''' <summary>
    ''' ControlHandle and blnShowForm are passed through unchanged. The permission type is fixed to
    ''' the "Special(Advanced) Permissions" label, which selects the advanced view in
    ''' LoadAppropriatePermissions.
    ''' </summary>
    Public Function LoadAdvancedPermissions(ByVal StrDCName As String, ByVal strDomainName As String, ByVal strUserNaMe As String, ByVal strPassWord As String, ByVal strDBNameWithPath As String, ByVal ControlHandle As Integer, ByVal blnShowForm As Boolean) As Boolean
        Try
            Dim strPermissionTypeFromToolBar As String = "Special(Advanced) Permissions"
            Dim ErrorMessage As String = Nothing
            If LoadAppropriatePermissions(StrDCName, strDomainName, strUserNaMe, strPassWord, strPermissionTypeFromToolBar, ErrorMessage, strDBNameWithPath, ControlHandle, False, blnShowForm, False) Then
                Return True
            Else
                ' When loading reports False, the user sees a message and the failure is logged.
                ' The function then returns its default False.
                MessageBox.Show("An error occurred while loading Advanced Permissions", _
                                 "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Error)
                WriteToLog("mFunctions", "LoadAdvancedPermissions", "An error occurred while loading Advanced Permissions", 0L, "", "")
            End If
        Catch ex As Exception
            WriteToLog("mFunctions", "LoadAdvancedPermissions", ex.Message, 0L, "", "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The items are joined with "," for storage or ", " for display. For example,
    ''' {"OrganizationalUnit", "User"} with IsforDisplay becomes "Organizational unit, User". An
    ''' empty list returns Nothing.
    ''' </summary>
    Public Function CommaSeperatedString(ByRef colData As List(Of String), Optional ByRef IsforDisplay As Boolean = False) As String
        Dim strcomma As String
        Dim strDataInCommaSeperated As String = Nothing
        Dim z As Short
        If IsforDisplay Then
            strcomma = ", "
        Else
            strcomma = ","
        End If
        If colData.Count > 0 Then
            For z = 0 To CShort(colData.Count - 1)
                If IsforDisplay Then
                    ' Passing a List element ByRef copies the rewritten name back into the list.
                    ' The caller's list therefore holds the display names afterwards.
                    ToDisplayClassName(colData(z))
                End If
                ' A separator follows every element except the last, so the result has no trailing
                ' comma.
                If z <> colData.Count - 1 Then
                    strDataInCommaSeperated = strDataInCommaSeperated + colData(z) + strcomma
                Else
                    strDataInCommaSeperated = strDataInCommaSeperated + colData(z)
                End If
            Next
            CommaSeperatedString = strDataInCommaSeperated
            strDataInCommaSeperated = String.Empty
            strcomma = String.Empty
        End If
    End Function
    ''' <summary>
    ''' Only the two class names listed are rewritten, by assigning to the ByRef argument. Other
    ''' names pass through unchanged, and the return value carries no result.
    ''' </summary>
    Private Function ToDisplayClassName(ByRef i As String) As Object
        Select Case i
            Case "OrganizationalUnit"
                i = "Organizational unit"
            Case "DomainController"
                i = "Domain Controller"
        End Select

    End Function
    Public Sub LaunchHelpFile(ByRef ParentObject As Object, ByRef strhelpLocation As String, Optional ByVal strKeyWord As String = "")
        Try
            ' The check looks for EVRENO.CHM in the startup folder. Help.ShowHelp, however, opens
            ' strhelpLocation, which is passed in separately.
            If IO.File.Exists(Application.StartupPath & "/EVRENO.CHM") = True Then
                ' ParentObject must be a Control. Any other object makes CType throw, and the
                ' Catch below shows and logs the error.
                Help.ShowHelp(CType(ParentObject, Control), strhelpLocation, strKeyWord)

            Else
                MessageBox.Show("Unable to show help contents as help document() 'EVRENO.CHM' is not found in '" & Application.StartupPath & "'.", "ARK for Active Directory", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            End If
        Catch ex As Exception
            MessageBox.Show("The following error occurred while  launching help file: " & ControlChars.CrLf & ex.Message, "ARK for Active Directory", MessageBoxButtons.OK, MessageBoxIcon.Error)
            WriteToLog("mFunctions", "LaunchHelpFile", ex.Message, 0L, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' colTables lists the tables that already exist, and the names are matched with case-sensitive
    ''' Contains. A Nothing list creates nothing, and a single connection is opened only when at
    ''' least one of the four tables is missing.
    ''' </summary>
    Public Sub CreateTablesForPowerSearchIfNot(ByVal colTables As List(Of String))
        Dim mblnCreationMain As Boolean = False
        Dim mblnCreationPermi As Boolean = False
        Dim mblnCreationContain As Boolean = False
        Dim mblnCreationAccInfo As Boolean = False
        Dim mblnExecuteNow As Boolean = False
        Dim oCN As Object = Nothing
        Try
            If colTables IsNot Nothing Then
                If Not colTables.Contains("tblPowerSearchMain") Then
                    mblnExecuteNow = True
                    mblnCreationMain = True
                End If
                If Not colTables.Contains("tblPowerSearchPermissions") Then
                    mblnExecuteNow = True
                    mblnCreationPermi = True
                End If
                If Not colTables.Contains("tblPowerSearchContainerInfo") Then
                    mblnExecuteNow = True
                    mblnCreationContain = True
                End If
                If Not colTables.Contains("tblPowerSearchAccountsInfo") Then
                    mblnExecuteNow = True
                    mblnCreationAccInfo = True
                End If
                If mblnExecuteNow Then
                    ' The DDL uses Access/Jet types such as Text(n), Memo, YesNo and DateTime
                    ' against the EVRENOSettings.src database. The execute call is late-bound on
                    ' oCN.
                    If OpenConnection(oCN, Common.CurrentPath("EVRENOSettings.src")) Then
                        If mblnCreationMain Then
                            ' adExecuteNoRecords is passed because CREATE TABLE returns no rows.
                            oCN.execute("Create Table [tblPowerSearchMain]  " & _
                                        "([Power Search Name] Text(255), " & _
                                        "[Description] Memo, " & _
                                        "[DC Name] Text(35)," & _
                                        "[Domain Name] Text(35)," & _
                                        "[DCInputOption] Integer," & _
                                        "[Search Scope] Text(20)," & _
                                        "[Permission Type] Text(100)," & _
                                        "[Objects To search] Text(255)," & _
                                        "[Ace Type] Text(15)," & _
                                        "[Permission Assignment] Integer," & _
                                                    "[IsShowSpecific] YesNo," & _
                                                    "[IsDelegation] YesNo," & _
                                                    "[IsExactPermissions] YesNo," & _
                                                    "[IsIncludeSID] YesNo," & _
                                                    "[IsIncludeAllAccounts] YesNo," & _
                                        "[Fields-list] Memo," & _
                                            "[Created By] Text(255)," & _
                                        "[Version] Text(10)," & _
                                        "[Created] DateTime," & _
                                        "[Status] Text(2))", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                        End If
                        If mblnCreationPermi Then
                            ' Each Power Search table repeats "[Power Search Name] Text(255)".
                            ' That column is the only value shared with tblPowerSearchMain.
                            oCN.execute("Create Table [tblPowerSearchPermissions]  " & _
                                        "([Power Search Name] Text(255), " & _
                                        "[Permissions] Text(125)," & _
                                        "[Object GUID] Text(128)," & _
                                        "[ValidAccesses] Integer," & _
                                        "[Applies To] Text(255)," & _
                                        "[Permission Activity] Integer," & _
                                        "[Permission Type] Text(40)," & _
                                        "[Permission Class] Text(40))", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                        End If
                        If mblnCreationContain Then
                            oCN.execute("Create Table [tblPowerSearchContainerInfo]  " & _
                                        "([Power Search Name] Text(255)," & _
                                        "[ContainerDN] Memo," & _
                                        "[Container Type] Text(255)," & _
                                        "[Include SubContainers] YesNo)", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                        End If
                        If mblnCreationAccInfo Then
                            oCN.execute("Create Table [tblPowerSearchAccountsInfo]  " & _
                                        "([Power Search Name] Text(255), " & _
                                        "[Account Name] Text(255)," & _
                                        "[Account SID] Text(70)," & _
                                        "[Account Type] Text(100)," & _
                                        "[Account DN] Memo )", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                        End If
                    End If
                    ' The connection is closed here on the normal path, and the Finally block
                    ' closes it again on both paths.
                    CloseConnection(oCN)
                End If
            End If
        Catch ex As Exception
            WriteToLog("mFunctions", "CreateTablesForPowerSearchIfNot", ex.Message, 0L, "", "")
        Finally
            CloseConnection(oCN)
        End Try
    End Sub
#Region "Method for tooltip"
    'This method cannot be invoked in the form load function:TooltipControls,TipString tooltip Controls's tooltip string,Tipicon Icon for tooltip
    'Optional parameters:TipCaption Heading for tooltip,Duration time for which tooltip is displayed
    Public Sub ShowBaloonTooltip(ByRef ToolTipControl As System.Windows.Forms.ToolTip, ByVal TipString As String, _
    ByRef Parent As System.Windows.Forms.IWin32Window, Optional ByVal TipCaption As String = "", _
    Optional ByRef Tipicon As ToolTipIcon = ToolTipIcon.None, Optional ByVal Duration As Integer = 0)
        ' The comment above says this must not be called from form load. Otherwise the settings
        ' below, including ShowAlways False and the AliceBlue background, are applied before each
        ' show.
        With ToolTipControl
            .ToolTipTitle = TipCaption
            .ToolTipIcon = Tipicon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            ' A Duration of 0 means no timeout is passed, so the ToolTip's own Show overload
            ' without a duration decides how long the tip stays.
            If Duration = 0 Then
                .Show(TipString, Parent)
            Else
                .Show(TipString, Parent, Duration)
            End If
        End With
    End Sub
#End Region

#Region "List view and duration helpers"
    Public Sub RemoveListViewItemPattern(ByVal lstRemovableItem As ListViewItem, ByRef lvwParent As ListView)
        Dim intSelectedIndex As Integer
        Try
            ' The item before the one being removed is recorded by looking the item up by its Name
            ' key. For example, removing the item at index 3 then selects index 2.
            intSelectedIndex = lvwParent.Items(lstRemovableItem.Name).Index - 1
            lvwParent.Items.Remove(lstRemovableItem)
            If intSelectedIndex > -1 Then
                lvwParent.Items(intSelectedIndex).Selected = True
            ElseIf intSelectedIndex = -1 Then
                If lvwParent.Items.Count > 0 Then
                    lvwParent.Items(intSelectedIndex + 1).Selected = True
                End If
            End If
        Catch ex As Exception
            ' A Nothing item or a Name key not found in the list throws. The error is only logged,
            ' and nothing is selected.
            WriteToLog("mFunctions", "RemoveListViewItemPattern", ex.Message, 0L, "", "")
        End Try
    End Sub
    Public Function GetDurationForString(ByVal strDuration As String) As EVRENOManager60.Support.Common.DurationEnum
        If Not String.IsNullOrEmpty(strDuration) Then
            ' Only the exact lowercase labels "day(s)", "week(s)", "month(s)" and "year(s)" map to
            ' a duration. Any other text, or an empty string, returns the enum's zero value.
            Select Case strDuration
                Case "day(s)"
                    Return EVRENOManager60.Support.Common.DurationEnum.Days
                Case "week(s)"
                    Return EVRENOManager60.Support.Common.DurationEnum.Weeks
                Case "month(s)"
                    Return EVRENOManager60.Support.Common.DurationEnum.Months
                Case "year(s)"
                    Return EVRENOManager60.Support.Common.DurationEnum.Years
            End Select
        End If
    End Function
    Public Function GetStringForDuration(ByVal Duartion As EVRENOManager60.Support.Common.DurationEnum) As String
        ' The zero value returns Nothing. This mirrors GetDurationForString, so the two functions
        ' round-trip the four named durations.
        If Duartion <> 0 Then
            Select Case Duartion
                Case EVRENOManager60.Support.Common.DurationEnum.Days
                    Return "day(s)"
                Case EVRENOManager60.Support.Common.DurationEnum.Weeks
                    Return "week(s)"
                Case EVRENOManager60.Support.Common.DurationEnum.Months
                    Return "month(s)"
                Case EVRENOManager60.Support.Common.DurationEnum.Years
                    Return "year(s)"
            End Select
        End If
    End Function
#End Region

End Module
End Namespace
