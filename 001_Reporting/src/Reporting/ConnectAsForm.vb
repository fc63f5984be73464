' Collects alternate domain credentials and writes them into the shared ReportPropertyStore held
' in gUserContextInfoEx. On the first Activated event it fills the domain label, the DC combo and
' the user name from that store. OK first checks the user name, then tries an LDAP bind with the
' typed account. Only if the bind succeeds does it write the DC, account, password, connect option
' and connected status back, add a DNS domain name if the store lacks one, and close with
' DialogResult.OK. Cancel, or a user close without OK, sets the store's login-canceled flag
' instead.
Option Strict Off
Option Explicit On
Imports EVRENOManager60.Support

Namespace Reporting
Friend Class ConnectAsForm
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Read on activation and written on OK or cancel; Form_Activate and cmdSave_Click use it
	''' without a null check, so the caller must assign it before the form is shown.
	''' </summary>
	Public gUserContextInfoEx As ReportPropertyStore
	''' <summary>
	''' True only while Form_Activate fills the controls; Form_QueryUnload refuses any close during
	''' that span.
	''' </summary>
	Private mbLoading As Boolean
	''' <summary>
	''' Cleared in Form_Load and set on the first activation, so later activations, such as
	''' returning from a message box, don't reload the store and overwrite what the user typed.
	''' </summary>
	Private mbFormLoaded As Boolean
	
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        If Not gUserContextInfoEx Is Nothing Then
            gUserContextInfoEx.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled, True)
        End If
        Me.Close()
    End Sub
	
    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        Dim sDomainName As String
        Dim sPassword As String
        Dim sDCName As String
        Dim sUserName As String
        Dim sCurUserName As String
        Dim sTemp As String
        Dim sDNSDomainName As String
        Dim bRetVal As Boolean

        If Not ReportFunctions.IsValidInput(txtUserName.Text) Then
            MsgBox("Enter a valid user name in Domain\User format.", MsgBoxStyle.Exclamation, "EVRENO")
            Exit Sub
        End If

        ' The domain always comes from the store; any domain the user typed before the backslash
        ' is discarded for the bind.
        sDomainName = CType(gUserContextInfoEx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName), String)
		sTemp = String.Empty
		' Keeps the text after the first backslash: "SALES\jdoe" gives InStr 6, so Mid from 7
		' returns "jdoe"; with no backslash InStr is 0 and Mid from 1 keeps the whole name.
		sUserName = Mid(Trim(txtUserName.Text), InStr(Trim(txtUserName.Text), "\") + 1)
        sTemp = sDomainName + "\" + sUserName
        sPassword = txtPassword.Text
        sDCName = cboDCName.Text

        sCurUserName = String.Empty
        ' The logged-on Windows account, built from the same DOMAIN\USER shape as sTemp so the two
        ' can be compared.
        sCurUserName = Environ("USERDOMAIN") & "\" & Environ("USERNAME")

        ' The comparison ignores case; when the rebuilt account is the current logon, the account
        ' is passed to the bind as empty.
        If String.Compare(sTemp, sCurUserName, True) = 0 Then
            sTemp = String.Empty
        End If
        ' The bind uses the store's domain, the chosen DC and the LDAP moniker; on False the
        ' dialog stays open for a retry and nothing is written to the store.
        bRetVal = ReportFunctions.ADsOpenObject(sDomainName, sDCName, sTemp, sPassword, ReportConstants.MonikerType2.MonikerTypeLDAP, True, False, Nothing)
        If Not bRetVal Then
            Exit Sub
        End If
        Cursor.Current = Cursors.WaitCursor

        If Not gUserContextInfoEx Is Nothing Then
            ' Runs only after a successful bind, so the store never records credentials that
            ' failed to bind.
            SetPasswordContext(sDomainName, sDCName, Common.CurrentPath("EVRENOMain.lst"))
            ' The DNS name is looked up only when the store has none, and it is stored only if the
            ' lookup returned something.
            If IsNothing(gUserContextInfoEx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName)) Then
                sDNSDomainName = ReportFunctions.GetDNSNameEx(gUserContextInfoEx, False)
                If Not IsNothing(sDNSDomainName) Then
                    gUserContextInfoEx.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, sDNSDomainName)
                End If
            End If
        End If
        Cursor.Current = Cursors.Default
        ' DialogResult must be OK before Close, so that Form_QueryUnload does not set the canceled
        ' flag.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
	End Sub
	
    Private Sub Form_Activate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
		
		If mbFormLoaded Then Exit Sub
        ' Set before any control is filled, so a close request arriving mid-load is refused.
        mbLoading = True

        mbFormLoaded = True

        Cursor.Current = Cursors.WaitCursor

        ' Shows the DNS name with the NetBIOS name in parentheses, or the NetBIOS name alone; see
        ' GetConnectDomainName.
        txtDomainName.Text = GetConnectDomainName(gUserContextInfoEx)
        ' Replaces the logged-on default that Form_Load put in the box with the user name from the
        ' store.
        txtUserName.Text = CType(gUserContextInfoEx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName), String)
		

		Me.Refresh()
		' Refresh paints the form first, then window updates are frozen while the combo is filled;
		' LockWindowUpdate(0) below releases the freeze.
		ReportConstants.LockWindowUpdate(Me.Handle.ToInt32)
		
        If Not gUserContextInfoEx Is Nothing Then
            SetConnectionDetails(gUserContextInfoEx, Common.CurrentPath("EVRENOMain.lst"))
        End If

        ' The user name is already filled, so the focus goes to the password box when it accepts
        ' input.
        If txtPassword.Enabled Then txtPassword.Focus()
        
        mbLoading = False
        
		ReportConstants.LockWindowUpdate(0)

		Cursor.Current = Cursors.Default
		
	End Sub
	
    Private Sub Form_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        mbLoading = False
        mbFormLoaded = False
		' The dialog icon is built from the "password" image in the main form's 16x16 image list.
		Dim bm As Bitmap = MainForm.img16by16.Images("password")
		Me.Icon = ReportFunctions.IconFromBitmap(bm)
		' A default only; Form_Activate replaces it with the store's user name.
		txtUserName.Text = Environ("USERDOMAIN") & "\" & Environ("USERNAME")
    End Sub
	
    Private Sub Form_QueryUnload(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		' The flag is copied, possibly raised, and written back at the end, so a false value never
		' clears a cancel set elsewhere.
		Dim Cancel As Boolean = eventArgs.Cancel
		Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        If mbLoading Then Cancel = True
        If Not mbLoading Then
            ' A close by the user (the window's close button) other than after a successful OK
            ' marks the login as canceled. Other close reasons leave the flag as it is.
            If UnloadMode = System.Windows.Forms.CloseReason.UserClosing AndAlso Me.DialogResult <> System.Windows.Forms.DialogResult.OK Then
                gUserContextInfoEx.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled, True)
            End If
        End If
        eventArgs.Cancel = Cancel
	End Sub
	
    ''' <summary>
    ''' Only the value 1 enables the user name and password boxes; any other value disables them and
    ''' paints them in the Control colour.
    ''' </summary>
    Private Sub ModifyControls(ByRef bEnableUserDomain As Short)

        txtUserName.Enabled = (bEnableUserDomain = 1)
        txtPassword.Enabled = (bEnableUserDomain = 1)

        lblUserName.Enabled = (bEnableUserDomain = 1)
        lblPassword.Enabled = (bEnableUserDomain = 1)

        ' IIf evaluates both colours and returns an OLE value, which FromOle turns back into a
        ' Color.
        txtUserName.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(bEnableUserDomain = 1, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))
        txtPassword.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(bEnableUserDomain = 1, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))

    End Sub
	
    ''' <summary>
    ''' Enables or disables every input and the Save button together, with Window or Control
    ''' background colours to match.
    ''' </summary>
    Private Sub ModifyOtherServerControls(ByRef bEnable As Boolean)

        txtDomainName.Enabled = bEnable
        txtDomainName.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(bEnable, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))

        cboDCName.Enabled = bEnable
        cboDCName.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(bEnable, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))

        txtUserName.Enabled = bEnable
        txtUserName.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(bEnable, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))

        txtPassword.Enabled = bEnable
        txtPassword.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(bEnable, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))

        lblDomainName.Enabled = bEnable
        lblDCName.Enabled = bEnable
        lblUserName.Enabled = bEnable
        lblPassword.Enabled = bEnable
        cmdSave.Enabled = bEnable

    End Sub

    Private Sub SetConnectionDetails(ByRef poUserContextInfoEx As ReportPropertyStore, ByRef psLogPath As String)
        Dim sTemp As String
        Dim sDCName As String
        Dim sDNSDomainName As String
        Dim iConnectOption As ConnectionManager.ConnectionOption

        sTemp = poUserContextInfoEx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)
        sDCName = poUserContextInfoEx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
        sDNSDomainName = poUserContextInfoEx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName)
        ' The combo ends up with a single entry, the store's DC name, rather than an enumerated
        ' list.
        cboDCName.Items.Clear()
        cboDCName.Items.Add(sDCName)
        ' Selecting the entry makes cboDCName.Text hold the DC name that cmdSave_Click passes to
        ' the bind.
        If Not cboDCName.Items.Count = 0 Then cboDCName.SelectedIndex = 0
        iConnectOption = CType(poUserContextInfoEx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption), ConnectionManager.ConnectionOption)
        txtUserName.Text = CType(poUserContextInfoEx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName), String)


    End Sub
	
    ''' <summary>
    ''' Returns True only when at least one DC entry was added; it then selects the first entry.
    ''' Otherwise the function keeps its default of False.
    ''' </summary>
    Private Function GetAllDCInDomain(ByRef cboPDC As ComboBox, ByVal sDomainName As String, ByVal sServiceFilePath As String) As Boolean
        Dim sDCName As String
        Dim lCount As Long
        Dim sTempDCName As String
        Dim cnn As Object
        Dim rst As Object

        cnn = Nothing
        rst = Nothing
        sTempDCName = ""
        cboPDC.Items.Clear()

        MainForm.sbrMain.Items("msg").Text = "Enumerating domain controllers in " + ReportFunctions.Quotes(sDomainName) & "..."
        ' Both tables are zapped before the enumeration runs, so the tblError count afterwards
        ' reflects only this run and decides which branch is taken.
        ReportFunctions.Zap("tblDCList", sServiceFilePath, "[Domain Name] = " + ReportFunctions.Quotes(sDomainName))
        ReportFunctions.Zap("tblError", sServiceFilePath, "")
        ReportFunctions.GetAllDomainControllersInDomain(sDomainName)
        lCount = ReportFunctions.GetRecordCount("tblError", sServiceFilePath, "")
        MainForm.sbrMain.Items("msg").Text = String.Empty

        If lCount = 0 Then

            ' When the store has a DNS domain name, entries are built as FQDNs: DC "DC01" in
            ' "corp.local" becomes "dc01.corp.local (DC01)". Without one, the bare DC names are
            ' listed.
            sDCName = CType(gUserContextInfoEx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName), String)

            If ReportFunctions.OpenConnection(cnn, sServiceFilePath) Then
                ' The rows are read once with a forward-only, read-only cursor, filtered to the
                ' requested domain.
                If ReportFunctions.OpenRecordSet(rst, "Select * from [tblDCList] where [Domain Name] = " + ReportFunctions.Quotes(sDomainName), cnn, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                    While Not rst.EOF

                        If Not IsNothing(sDCName) Then
                            sTempDCName = LCase(rst.Fields("DC Name").Value) & "." & sDCName & Space(1) & "(" & rst.Fields("DC Name").Value & ")"
                        Else
                            sTempDCName = rst.Fields("DC Name").Value
                        End If
                        cboPDC.Items.Add(sTempDCName)
                        rst.MoveNext()

                    End While

                    ReportFunctions.CloseRecordset(rst, True)
                End If
                ReportFunctions.CloseConnection(cnn)
            End If
        Else
            ReportFunctions.ShowErrorMessage("The following error occurred enumerating domain controllers in " + ReportFunctions.Quotes(sDomainName) + " domain :", Common.CurrentPath("EVRENOMain.lst"), sTempDCName)
            MessageBox.Show(Me, sTempDCName, "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        End If

        If (cboPDC.Items.Count > 0) Then
            GetAllDCInDomain = True
            cboPDC.SelectedIndex = 0
        End If

    End Function

    ''' <summary>
    ''' Connect option 1 and the Connected status are stored together with the DC, account and
    ''' password as typed.
    ''' </summary>
    Private Sub SetPasswordContext(ByRef psDomainName As String, ByRef psDCName As String, ByRef psLogPath As String)
        Dim sUserName As String
        Dim varTempinfo As Object
        Dim iConnectOption As Short

        varTempinfo = Nothing

        iConnectOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionSpecifiedUser
        ' The trimmed text is stored as typed, including any domain prefix, whereas the bind used
        ' the store's domain with only the part after the backslash.
        sUserName = Trim(txtUserName.Text)

        If Not gUserContextInfoEx Is Nothing Then
            gUserContextInfoEx.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, psDCName)
            gUserContextInfoEx.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName, sUserName)
            ' The password is stored untrimmed, exactly as it was used for the bind.
            gUserContextInfoEx.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword, txtPassword.Text)
            gUserContextInfoEx.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption, iConnectOption)
            gUserContextInfoEx.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionStatus, ConnectionManager.ConnectionStatus.ConMGRConnectionStatusConnected)
        End If

    End Sub

    Private Sub txtPassword_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPassword.Enter
        ' Selects the whole text when the box is entered, so typing replaces it.
        txtPassword.SelectionStart = 0
        txtPassword.SelectionLength = Len(txtPassword.Text)
    End Sub
	
    Private Sub txtUserName_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtUserName.Enter
        txtUserName.SelectionStart = 0
        txtUserName.SelectionLength = Len(txtUserName.Text)
    End Sub

	''' <summary>
	''' With DNS "corp.local" and domain "CORP" it returns "corp.local (CORP)"; with a blank or
	''' Nothing DNS name, Trim yields an empty string and it returns "CORP".
	''' </summary>
	Private Function GetConnectDomainName(ByRef poUserContextInfoEx As ReportPropertyStore) As String
		Dim sDNSDomainName As String
		Dim sDomainName As String
		GetConnectDomainName = String.Empty
        sDomainName = poUserContextInfoEx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)
        sDNSDomainName = poUserContextInfoEx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName)


		If Len(Trim(sDNSDomainName)) = 0 Then
			sDNSDomainName = sDomainName
		Else
			sDNSDomainName = sDNSDomainName & Space(1) & "(" & sDomainName & ")"
		End If
		GetConnectDomainName = sDNSDomainName

	End Function

End Class
End Namespace
