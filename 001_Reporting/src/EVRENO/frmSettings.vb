' Drives a settings dialog whose tree view switches between an e-mail panel and a stored-profiles
' panel according to the selected node's Tag. E-mail values are read from and written to
' ServerSettings.XML through Reporting.ReportFunctions. Profiles come from
' ProfileManagerBase.GetProfiles, and their descriptions are kept in a separate XML file keyed by
' profile name. Longer jobs go through ProcessStatus: StartProcess raises ProcessStart, whose
' handler dispatches on the process name, and UI work is queued with BeginInvoke so that queued
' steps run on the form's thread in the order they were posted. Load picks the starting node, and
' the first activation afterwards fills the e-mail fields.
Imports EVRENOManager60.Support
Imports Pelvera.Windows.Application.UI
Imports System.IO
Imports Pelvera.Windows.Management
Namespace EVRENO
Public Class frmSettings
    ''' <summary>
    ''' Parameterless delegate used for every BeginInvoke call in the form, wrapping both method
    ''' references and inline lambdas.
    ''' </summary>
    Private Delegate Sub StartProgress()
    ''' <summary>
    ''' File name only; Common.ApplicationSettingsPath resolves it to the full path of the
    ''' description store shared by SaveProfileDescriptionSettings and
    ''' GetProfilesDescriptionFromXML.
    ''' </summary>
    Private Const ProfileXMLFile As String = "ProfileMGRSettings.xml"
    Private Const Module_Name As String = "frmSettings"
    ''' <summary>
    ''' Raises ProcessStart when StartProcess is called, which the ProcessStart handler below
    ''' dispatches; it also receives progress text and percentages through OnProcessStatusUpdate.
    ''' </summary>
    Private WithEvents ProcessStatus As ProcessStatusUpdater
    ''' <summary>
    ''' Key of the tree node to select on Load; an empty or unmatched key falls back to the first
    ''' root node.
    ''' </summary>
    Private mySelectedNodeKey As String
    ''' <summary>
    ''' Set to False on Load and to True by the first Activated, so the e-mail fields are filled
    ''' from XML once per load and later activations, such as returning from a child dialog, keep
    ''' the user's edits.
    ''' </summary>
    Private IsFormLoading As Boolean
    Private Const Description_Email As String = "Specify the SMTP Server name and Sender (From) e-mail address to send the generated reports to users through e-mail."
    Private Const Des_Choose_Prompt As String = "Select a setting from the list of settings to configure."

#Region " Windows Form Designer generated code "

    Private Const STR_PROFILE_MANAGER_STGS_INFO As String = "EVRENO can store user credential information as user profiles Directory Servers using Windows Stored User Names and Passwords applet. To add a user profile, click Add. To delete a user profile, click Remove."

    Public Sub New()
        MyBase.New()
        ProcessStatus = New ProcessStatusUpdater(False)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' Read only in frmSettings_Load, so it must be set before the form is shown to take effect.
    ''' </summary>
    Public WriteOnly Property SelectedNodeKey() As String
        Set(ByVal value As String)
            mySelectedNodeKey = value
        End Set
    End Property
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Try
            ' When validation fails the dialog stays open with a balloon tip on the offending
            ' field; on success the save is started through the process handler before the dialog
            ' closes with OK.
            If ValidateInputs() Then
                ProcessStatus.StartProcess(Me, "EVRENO Settings", Nothing)
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            ' Any exception here leaves the dialog open and is only logged.
            Reporting.StartupHelpers.WriteToLog(Module_Name, "OK_Button_Click", ex.Message, 0, "", "")
        End Try
    End Sub
    Private Sub ProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles ProcessStatus.ProcessStart
        Try
            ' Names must match the strings passed to StartProcess; an unmatched name does nothing.
            Select Case e.ProcessName
                Case "EVRENO Settings"
                    Me.BeginInvoke(New StartProgress(AddressOf LoadProfilesForMovemntOfControls))
                    ' Settings are written only when an SMTP server is entered; validation
                    ' requires one unless the password node is selected, so in that case an empty
                    ' server skips the write.
                    If Not (String.IsNullOrEmpty(SMTPValue.Text)) Then
                        Me.BeginInvoke(New StartProgress(AddressOf WriteEMAILSETTINGSTXT))
                        ' Stores the SMTP server and From address as a pair in ServerSettings.XML,
                        ' the same file read back by the tree view and Activated handlers.
                        Reporting.ReportFunctions.WriteSMTPServerSettingstoXML(Common.ApplicationSettingsPath("ServerSettings.XML"), SMTPValue.Text, FromAddressValue.Text)
                    End If
                Case "Move Data to SQL"
                    ProcessStatus.MarqueeStyle = True
                    ProcessStatus.CanCancel = False
                ' Fills the list inside LoadProfiles and then queues the final 100 percent status
                ' update.
                Case "Load Profiles"
                    ProcessStatus.MarqueeStyle = True
                    LoadProfiles()
                    Me.BeginInvoke(New StartProgress(AddressOf LoadProfilesForEnd))
                Case "Remove Profiles"
                    ' Started from the Remove button by way of RemoveProfilesForMovemntOfControls.
                    RemoveProfiles()
            End Select
        Catch ex As Exception
            Reporting.StartupHelpers.WriteToLog(Module_Name, "Process start(EVRENO Settings)", ex.Message, 0, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the password node is selected, without checking the e-mail fields;
    ''' otherwise both fields must be non-blank after trimming and the From address must pass
    ''' IsValidMailAddress. For example, an SMTP entry of three spaces trims to empty, shows the
    ''' e-mail panel with a warning on SMTPValue, and returns False.
    ''' </summary>
    Private Function ValidateInputs() As Boolean
        Try
            ' With no selected node this throws; the Catch logs it and the function falls through
            ' to return False, so OK does nothing.
            If Me.SettingsTreeView.SelectedNode.Tag <> "password" Then
                If Trim(SMTPValue.Text) = "" Then
                    ' The e-mail panel is made visible first so the balloon tip points at a
                    ' visible control.
                    EmailSettingsPanel.Visible = True
                    ShowToolTip("Enter SMTP server name.", SMTPValue, "Invalid", ToolTipIcon.Warning)
                    ShowToolTip("Enter SMTP server name.", SMTPValue, "Invalid", ToolTipIcon.Warning)
                    Return False
                ElseIf Trim(FromAddressValue.Text) = "" Then
                    EmailSettingsPanel.Visible = True
                    ShowToolTip("Enter 'From' address.", FromAddressValue, "Invalid", ToolTipIcon.Warning)
                    ShowToolTip("Enter 'From' address.", FromAddressValue, "Invalid", ToolTipIcon.Warning)
                    Return False
                Else
                    EmailSettingsPanel.Visible = True
                    If Not Reporting.ReportFunctions.IsValidMailAddress(FromAddressValue.Text) Then
                        ShowToolTip("Enter a valid From address in someone@example.com format.", FromAddressValue, "Invalid", ToolTipIcon.Warning)
                        ShowToolTip("Enter a valid From address in someone@example.com format.", FromAddressValue, "Invalid", ToolTipIcon.Warning)
                        Return False
                    End If
                End If

            End If
            Return True
        Catch ex As Exception
            Reporting.StartupHelpers.WriteToLog(Module_Name, "ValidateInputs()", ex.Message, 0, "", "")
        End Try
    End Function
    ''' <summary>
    ''' Shows a balloon tip with the given title and icon over the control; the MouseDown and
    ''' TextChanged handlers clear it once the user starts fixing the field.
    ''' </summary>
    Private Sub ShowToolTip(ByVal sMessage As String, ByRef ctlControl As IWin32Window, Optional ByVal Header As String = "", Optional ByRef tIcon As ToolTipIcon = ToolTipIcon.None)
        With ToolTip1
            .ToolTipTitle = Header
            .ToolTipIcon = tIcon
            .ShowAlways = False
            .IsBalloon = True
            .BackColor = Color.AliceBlue
            .Show(sMessage, ctlControl)
        End With
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' Hides both panels and then shows the one for the node's Tag. A node with an empty Tag
    ''' changes nothing, and the sql tag leaves both panels hidden without updating the description.
    ''' </summary>
    Private Sub TreeView2_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles SettingsTreeView.AfterSelect
        Me.SettingsTreeView.SelectedNode = e.Node
        Dim SMTP As String, FROMAddress As String
        If Not String.IsNullOrEmpty(e.Node.Tag) Then
            EmailSettingsPanel.Visible = False : ManagePasswordPanel.Visible = False
            Select Case e.Node.Tag
                Case "sql"

                Case "email"
                    SMTP = "" : FROMAddress = ""
                    DescriptionTitle.Text = e.Node.Text
                    DescriptionLabel.Text = Description_Email
                    EmailSettingsPanel.Visible = True
                    ' If the XML read fails, the text boxes keep whatever they already hold; the
                    ' second output argument fills SMTPValue and the third fills FromAddressValue.
                    If Reporting.ReportFunctions.GetSMTPServerSettingsFromXML(Common.ApplicationSettingsPath("ServerSettings.XML"), SMTP, FROMAddress) Then
                        FromAddressValue.Text = FROMAddress
                        SMTPValue.Text = SMTP
                    End If
                Case "password"
                    DescriptionTitle.Text = e.Node.Text
                    DescriptionLabel.Text = STR_PROFILE_MANAGER_STGS_INFO
                    ManagePasswordPanel.Visible = True
                    Try
                        Me.Refresh()
                        ' Refreshing first paints the newly shown panel before the profile list is
                        ' rebuilt through the Load Profiles process.
                        ProcessStatus.StartProcess(Me, "Load Profiles", Nothing)
                        Me.Invalidate()
                    Catch ex As Exception
                        Reporting.StartupHelpers.WriteToLog(Module_Name, "ProfileManagerDialog - Load Profiles", ex.Message, 0, "", "")
                    End Try
                Case Else
                    DescriptionTitle.Text = "Welcome to EVRENO configuration settings"
                    DescriptionLabel.Text = Des_Choose_Prompt
            End Select
        End If
    End Sub
    Private Sub frmSettings_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Dim mstrDBServer As String, mstrStoredUsername As String, smtp As String
        Dim nstrUserName As String = "", nstrPWD As String = ""
        smtp = "" : mstrStoredUsername = "" : mstrDBServer = ""
        Dim sfilename As String

        ' Guard so the XML is read only on the first activation after Load.
        If Not IsFormLoading Then
            IsFormLoading = True
            sfilename = "ServerSettings.XML"
            ' Whatever the local names suggest, the second argument receives the SMTP server and
            ' the third the From address, matching the order used in the tree view handler.
            If Reporting.ReportFunctions.GetSMTPServerSettingsFromXML(Common.ApplicationSettingsPath(sfilename), mstrStoredUsername, mstrDBServer) Then
                FromAddressValue.Text = mstrDBServer
                SMTPValue.Text = mstrStoredUsername
            End If
        End If
    End Sub

    ''' <summary>
    ''' Setting SelectedNode here raises AfterSelect, so the matching panel is shown, and for the
    ''' password node the profile load is started, while the form is still loading.
    ''' </summary>
    Private Sub frmSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.SettingsTreeView.ExpandAll()
        IsFormLoading = False
        ' Find searches all levels for a node whose Name equals the key; if the key was not set or
        ' matches nothing, the first root node is selected, and an empty tree selects nothing.
        If Not String.IsNullOrEmpty(mySelectedNodeKey) AndAlso Me.SettingsTreeView.Nodes.Find(mySelectedNodeKey, True).Length > 0 Then
            Me.SettingsTreeView.SelectedNode = Me.SettingsTreeView.Nodes.Find(mySelectedNodeKey, True)(0)
        Else
            If Me.SettingsTreeView.Nodes.Count > 0 Then Me.SettingsTreeView.SelectedNode = Me.SettingsTreeView.Nodes(0)
        End If
    End Sub
    ''' <summary>
    ''' Clicking either e-mail field clears any validation balloon, as typing does below.
    ''' </summary>
    Private Sub TextBox8_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SMTPValue.MouseDown, FromAddressValue.MouseDown
        ToolTip1.RemoveAll()
    End Sub

    Private Sub TextBox8_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SMTPValue.TextChanged, FromAddressValue.TextChanged
        ToolTip1.RemoveAll()
    End Sub
    ''' <summary>
    ''' Adds the profile from frmUserProfile to the list directly and saves its description, rather
    ''' than reloading every profile; a reload through Load Profiles happens only when adding the
    ''' list item throws.
    ''' </summary>
    Private Sub CreateNewProfiles(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddProfileButton.Click
        Dim dlgAuthInfo As New frmUserProfile
        If dlgAuthInfo.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim pValueRetr As Boolean = True
            Try
                Dim itmStoredCred As ListViewItem
                itmStoredCred = lvwProfiles.Items.Add(dlgAuthInfo.UserName, "user")
                itmStoredCred.SubItems.Add(dlgAuthInfo.DescriptionBox.Text)
                ' This call logs its own failures and returns False, which does not set
                ' pValueRetr, so a failed description save leaves the item listed without a
                ' reload.
                SaveProfileDescriptionSettings(dlgAuthInfo.UserName, dlgAuthInfo.DescriptionBox.Text)
                itmStoredCred = Nothing
            Catch ex As Exception
                MessageBox.Show("Unable to load stored user profiles.", "Add profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
                pValueRetr = False
            End Try
            Me.Refresh()
            If Not pValueRetr Then ProcessStatus.StartProcess(Me, "Load Profiles", Nothing)
            Me.Invalidate()
        End If
    End Sub
    Private Sub OnRemoveClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveProfileButton.Click
        ' Requires at least one selected row, then asks for confirmation before removing.
        If lvwProfiles.SelectedItems.Count > 0 Then
            If MessageBox.Show("Are you sure you want to remove the selected user profile(s)?", "Remove profile", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                ' Queued with BeginInvoke so the Remove Profiles process starts after this click
                ' handler has returned.
                Me.BeginInvoke(New StartProgress(AddressOf RemoveProfilesForMovemntOfControls))
                Me.Invalidate()
            End If
        Else
            MessageBox.Show("Select a user profile to remove.", "Remove profile", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    ''' <summary>
    ''' Clears the profile list on close; the Finally makes the base OnClosed run even if clearing
    ''' throws.
    ''' </summary>
    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        Try
            ClearList()
        Catch ex As Exception
            Reporting.StartupHelpers.WriteToLog(Module_Name, "OnClosed", ex.Message, 0, "", "")
        Finally
            MyBase.OnClosed(e)
        End Try
    End Sub
    ''' <summary>
    ''' Queues the list reset first, then reads names and descriptions and queues one Add per
    ''' profile, so every Add runs after the Clear in LoadProfilesUI and before the EndUpdate queued
    ''' in Finally.
    ''' </summary>
    Private Sub LoadProfiles()
        Dim strArrProfiles() As String = Nothing, dtProfilesDes As DataRowCollection = Nothing
        Try
            Me.BeginInvoke(New StartProgress(AddressOf LoadProfilesForMovemntOfControls1))
            strArrProfiles = EVRENOManager60.Support.ProfileManagerBase.GetProfiles
            dtProfilesDes = GetProfilesDescriptionFromXML()
            ' If GetProfiles returns Nothing, Length throws and the Catch logs it; the Finally
            ' still queues EndUpdate to balance BeginUpdate.
            For indx As Integer = 0 To strArrProfiles.Length - 1
                Dim itmProfiles As New ListViewItem(strArrProfiles(indx), "user")
                If dtProfilesDes IsNot Nothing Then
                    For jnx As Integer = 0 To dtProfilesDes.Count - 1
                        ' Case-insensitive match where the first row wins: a profile named ADMIN
                        ' picks up the description saved for admin, and a name with no row gets no
                        ' description sub-item.
                        If (String.Compare(strArrProfiles(indx), dtProfilesDes(jnx)("Profile Name").ToString, True) = 0) Then
                            itmProfiles.SubItems.Add(dtProfilesDes(jnx)("Description").ToString)
                            Exit For
                        End If
                    Next jnx
                End If
                ' itmProfiles is declared inside the loop, so each queued lambda captures its own
                ' item instead of the last one.
                Me.BeginInvoke(DirectCast(Sub() lvwProfiles.Items.Add(itmProfiles), frmSettings.StartProgress))
            Next indx
        Catch ex As Exception
            Reporting.StartupHelpers.WriteToLog(Module_Name, "ProfileManagerDialog - LoadProfiles", ex.Message, 0, "", "")
        Finally
            Me.BeginInvoke(New StartProgress(AddressOf RemoveProfilesForEnd))
        End Try
    End Sub
    ''' <summary>
    ''' Resets the list to an empty two-column detail view; called through
    ''' LoadProfilesForMovemntOfControls1 between BeginUpdate and EndUpdate.
    ''' </summary>
    Private Sub LoadProfilesUI()
        Dim lVw As ListView = lvwProfiles
        With lVw
            .Items.Clear()
            .Columns.Clear()
            .View = System.Windows.Forms.View.Details
            .LabelEdit = False
            .HideSelection = False
            .FullRowSelect = True
            .MultiSelect = True
            .SmallImageList = Me.ImageList1
            ' The first column shows each item's text, the profile name, and the second shows its
            ' first sub-item, the description.
            .Columns.Add("", "Profile Name", 175)
            .Columns.Add("", "Description", 100)
        End With
    End Sub
    ''' <summary>
    ''' All list work is queued to the form's thread in two steps that run in order: the first
    ''' copies the current selection and its count, and the second deletes each copied profile's
    ''' stored Windows credential and then its row.
    ''' </summary>
    Private Function RemoveProfiles() As Boolean
        Dim RemoveSUCCESS As Boolean = True
        Dim itmProfileMGR() As ListViewItem = Nothing
        Try
            Dim I As Integer = 0, iCount As Integer
            Me.BeginInvoke(New StartProgress(Sub()
                                                 iCount = Me.lvwProfiles.SelectedItems.Count
                                                 ProcessStatus.OnProcessStatusUpdate("Removing profiles...", 0)
                                                 ReDim itmProfileMGR(iCount - 1)
                                                 ' Copying into an array lets the second step remove
                                                 ' rows from lvwProfiles without changing the
                                                 ' collection it iterates.
                                                 Me.lvwProfiles.SelectedItems.CopyTo(itmProfileMGR, 0)
                                             End Sub))
            Me.BeginInvoke(New StartProgress(Sub()
                                                 For Each itm As ListViewItem In itmProfileMGR
                                                     Try
                                                         Dim listItm As ListViewItem = itm
                                                         StoredCredential.Delete(listItm.Text, StoredCredentialType.Windows)
                                                         Me.lvwProfiles.Items.Remove(listItm)
                                                         I = I + 1
                                                         ' Progress is the share of items handled so far:
                                                         ' with 3 selected, the steps report CInt(33.33) =
                                                         ' 33, CInt(66.67) = 67 and 100.
                                                         ProcessStatus.OnProcessStatusUpdate("Removing profiles...", CInt((I / iCount) * 100))
                                                     Catch ex As Exception
                                                         Reporting.StartupHelpers.WriteToLog(Module_Name, "ProfileManagerDialog -RemoveProfiles loop", ex.Message, 0, "", "")
                                                         ' A failed delete is logged and marks the run as
                                                         ' failed, but the loop goes on to the remaining
                                                         ' items.
                                                         RemoveSUCCESS = False
                                                     End Try
                                                 Next
                                             End Sub))
        Catch ex As Exception
            Reporting.StartupHelpers.WriteToLog(Module_Name, "ProfileManagerDialog -Remove", ex.Message, 0, "", "")
            RemoveSUCCESS = False
        Finally
            Me.BeginInvoke(New StartProgress(AddressOf RemoveProfilesFinally))
            ' When the run is marked as failed, the list is rebuilt from the stored credentials.
            If Not RemoveSUCCESS Then
                LoadProfiles()
            End If
            itmProfileMGR = Nothing
        End Try
    End Function
    Private Sub ClearList()
        Try

            Me.lvwProfiles.Items.Clear()

        Catch ex As Exception
            Reporting.StartupHelpers.WriteToLog(Module_Name, "ProfileManagerDialog - ClearList", ex.Message, 0, "", "")
        End Try

    End Sub
    'Saves Profiles and friendly names; strProfileName is the key
    Public Function SaveProfileDescriptionSettings(ByVal strProfileName As String, ByVal strDescription As String) As Boolean
        ' Appends one row pairing the profile name with its description to tblProfileDescription,
        ' creating the file or table when missing, and rewrites the whole file. It returns True on
        ' success and False after logging any error. Existing rows aren't checked, so saving the
        ' same name twice stores two rows, and LoadProfiles shows the first one.
        Dim bFlag As Boolean = False
        Dim dsConfig As New DataSet, dtProfileDescription As New DataTable("tblProfileDescription"), drNewRow As DataRow = Nothing
        Dim sFileName As String = ""
        Try
            ' sFileName starts empty, so the path is always resolved from ProfileXMLFile.
            If String.IsNullOrEmpty(sFileName) Then sFileName = Common.ApplicationSettingsPath(ProfileXMLFile)
            'create Table Structure
            dtProfileDescription.Columns.Clear()
            dtProfileDescription.Columns.Add("Profile Name", Type.GetType("System.String"))
            dtProfileDescription.Columns.Add("Description", Type.GetType("System.String"))
            If File.Exists(sFileName) Then
                'Load Existing XML in to Dataset
                dsConfig.ReadXml(sFileName)
                ' A file without the table gets the freshly built two-column table added, so the
                ' schema exists before the new row is created.
                If dsConfig.Tables.Contains("tblProfileDescription") Then
                    dtProfileDescription = dsConfig.Tables("tblProfileDescription")
                Else
                    dsConfig.Tables.Add(dtProfileDescription)
                End If
            Else
                dsConfig.Tables.Add(dtProfileDescription)
            End If
            'create new Row
            drNewRow = dtProfileDescription.NewRow()
            drNewRow("Profile Name") = strProfileName
            drNewRow("Description") = strDescription
            'Add new Row
            dtProfileDescription.Rows.Add(drNewRow)
            drNewRow = Nothing
            'accept changes
            dsConfig.AcceptChanges()
            'Write to file
            dsConfig.WriteXml(sFileName)
            bFlag = True
        Catch ex As Exception
            Reporting.StartupHelpers.WriteToLog(Module_Name, "SaveProfileDescriptionSettings", ex.Message, 0, "", "")
            bFlag = False
        Finally
            ' Assigning the function name in Finally sets the returned value on both the success
            ' and the error path.
            SaveProfileDescriptionSettings = bFlag
        End Try
    End Function
    ''' <summary>
    ''' Returns the rows of tblProfileDescription, or Nothing when the file is missing, the table is
    ''' absent or empty, or reading fails; LoadProfiles treats Nothing as no descriptions.
    ''' </summary>
    Private Function GetProfilesDescriptionFromXML() As DataRowCollection
        Dim dsConfig As New DataSet, dtProfilesDescription As New DataTable("tblProfileDescription"), sFileName As String = ""
        Dim drCollection As DataRowCollection = Nothing
        Try
            If String.IsNullOrEmpty(sFileName) Then
                sFileName = Common.ApplicationSettingsPath(ProfileXMLFile)
            End If

            'create Table Structure
            dtProfilesDescription.Columns.Clear()
            dtProfilesDescription.Columns.Add("Profile Name", Type.GetType("System.String"))
            dtProfilesDescription.Columns.Add("Description", Type.GetType("System.String"))

            If File.Exists(sFileName) Then
                'Load Existing XML in to Dataset
                dsConfig.ReadXml(sFileName)
                dtProfilesDescription = dsConfig.Tables("tblProfileDescription")
                If Not dtProfilesDescription Is Nothing AndAlso dtProfilesDescription.Rows.Count > 0 Then
                    drCollection = dtProfilesDescription.Rows
                End If
            End If
        Catch ex As Exception
            Reporting.StartupHelpers.WriteToLog(Module_Name, "GetProfilesDescriptionFromXML", ex.Message, 0, "", "")
            drCollection = Nothing
        Finally
            ' When the file lacks the table, dtProfilesDescription is Nothing here and neither
            ' object is disposed.
            If Not dtProfilesDescription Is Nothing Then
                dtProfilesDescription.Dispose()
                dsConfig.Dispose()
            End If
        End Try
        Return drCollection
    End Function
    ''' <summary>
    ''' Queued by the EVRENO Settings process: shows a marquee bar and turns off cancelling while
    ''' settings are saved.
    ''' </summary>
    Private Sub LoadProfilesForMovemntOfControls()
        ProcessStatus.MarqueeStyle = True
        ProcessStatus.CanCancel = False
    End Sub
    ''' <summary>
    ''' Status text shown while the e-mail settings are written.
    ''' </summary>
    Private Sub WriteEMAILSETTINGSTXT()
        ProcessStatus.OnProcessStatusUpdate("Storing E-mail settings. Please wait...")
    End Sub
    Private Sub LoadProfilesForEnd()
        ProcessStatus.OnProcessStatusUpdate("Loading profiles...", 100)
    End Sub
    Private Sub RemoveProfilesForMovemntOfControls()
        ProcessStatus.StartProcess(Me, "Remove Profiles", Nothing)
    End Sub
    ''' <summary>
    ''' Opens the list update with BeginUpdate and resets the list; RemoveProfilesForEnd, queued
    ''' from the Finally in LoadProfiles, makes the matching EndUpdate call.
    ''' </summary>
    Private Sub LoadProfilesForMovemntOfControls1()
        ProcessStatus.MarqueeStyle = True
        ProcessStatus.OnProcessStatusUpdate("Loading profiles...", 0)
        lvwProfiles.BeginUpdate()
        LoadProfilesUI()
    End Sub
    ''' <summary>
    ''' Ends a LoadProfiles run whatever its name says: closes the BeginUpdate, repaints the list
    ''' and reports 100 percent.
    ''' </summary>
    Private Sub RemoveProfilesForEnd()
        lvwProfiles.EndUpdate()
        lvwProfiles.Refresh()
        ProcessStatus.OnProcessStatusUpdate("Loading profiles...", 100)
    End Sub
    ''' <summary>
    ''' Final 100 percent status for a removal run, queued from the Finally in RemoveProfiles.
    ''' </summary>
    Private Sub RemoveProfilesFinally()
        ProcessStatus.OnProcessStatusUpdate("Removing profiles...", 100)
    End Sub
End Class
End Namespace
