' A dialog that loads connection settings from a UserContext, lets the user edit the domain
' controller, domain and credentials and pick kinds of directory objects, then tests a bind to the
' controller before accepting. UserInfo must be assigned before the form loads, because loading
' copies its values into the private fields and then into the boxes. On OK the fields are
' refreshed from the boxes and a secure LDAP bind is tried. On success the fields are written back
' to UserInfo together with a pipe-separated category filter, the status is set to connected and
' the form closes. A failed bind or Cancel sets the status to not connected.
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.Security.Principal
Imports EVRENOManager60.EVRENODiscovery
Imports EVRENOManager60.Support
Imports MelteRio.Data
Imports Reporting
Namespace EVRENO
Public Class frmSelectObjects
	Private m_DCName As String
	Private m_DomainName As String

	Private m_UserName As String
	Private m_Password As String

	Private m_ConnectionOption As Int16

	Private m_UserInfo As UserContext

	''' <summary>
	''' Set only when "Built-in-security principals" is checked at OK time; otherwise these keep
	''' whatever value they already had.
	''' </summary>
	Public _AdditionalAdsPath As String
	Public _AdditionalAdsPathFilter As String
	Public Property UserInfo() As UserContext
		Get
			Return m_UserInfo
		End Get
		Set(ByVal value As UserContext)
			m_UserInfo = value
		End Set
	End Property


    ''' <summary>
    ''' Enter is marked handled and then clicks OK, so pressing Enter anywhere on the form submits
    ''' it.
    ''' </summary>
    Private Sub frmSelectObjects_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
        End If

        If e.Handled Then
            btnOK.PerformClick()
        End If
    End Sub

    Private Sub frmSelectObjects_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitControls()
    End Sub


	Private Sub btnSelect_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        SetSelected(Me.ObjectsListBox, True)
	End Sub

	''' <summary>
	''' Sets every item's check state to the same value; the list is late-bound, so it must expose
	''' SetItemChecked.
	''' </summary>
	Sub SetSelected(ByRef ListBox As Object, ByRef blnSelect As Boolean)
        Dim intIndex As Int16 = 0
		For intIndex = 0 To ListBox.items.count - 1
			ListBox.SetItemChecked(intIndex, blnSelect)
		Next
	End Sub

	Private Sub btnDeselect_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        SetSelected(Me.ObjectsListBox, False)
	End Sub

	Private Sub btnCancel_Click_1(ByVal sender As Object, ByVal e As System.EventArgs)
		Me.Close()
	End Sub

    ''' <summary>
    ''' The boxes are cleared before the context is read, so a repeated call never duplicates the
    ''' four list items; three start checked and Computers starts unchecked.
    ''' </summary>
    Private Sub InitControls()
		InitializeObjects()

        GetObjectsFromContext()

		Me.DcNameBox.Text = m_DCName
		Me.DomainNameBox.Text = m_DomainName

		Me.UserNameBox.Text = m_UserName
		Me.PasswordBox.Text = m_Password

		' In current-user mode the logged-on Windows name is shown but not editable; any other
		' option leaves the check box at its designer state.
		If m_ConnectionOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser Then
			Me.UserNameBox.Text = My.User.Name
			Me.chkConnectAs.CheckState = CheckState.Checked
			Me.UserNameBox.Enabled = False
			Me.PasswordBox.Enabled = False
		ElseIf m_ConnectionOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionSpecifiedUser Then
			Me.chkConnectAs.CheckState = CheckState.Unchecked
            Me.UserNameBox.Enabled = True
            Me.PasswordBox.Enabled = True
        End If

        With Me.ObjectsListBox.Items
            .Add("Built-in-security principals", True)
            .Add("Users", True)
            .Add("Groups", True)
            .Add("Computers", False)
        End With
    End Sub

	Private Sub GetObjectsFromContext()
		' Throws if UserInfo was never assigned.
		m_ConnectionOption = m_UserInfo.ConnectionOption
        m_DCName = m_UserInfo.DCName
        m_DomainName = m_UserInfo.DomainName
        m_UserName = m_UserInfo.UserName
        m_Password = m_UserInfo.Password
    End Sub


    Private Sub InitializeObjects()
        DcNameBox.Clear()
        DomainNameBox.Clear()
        PasswordBox.Clear()
        UserNameBox.Clear()

        ObjectsListBox.Items.Clear()
	End Sub

	Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click

		Cursor.Current = Cursors.WaitCursor

		m_DCName = DcNameBox.Text.Trim
		m_DomainName = DomainNameBox.Text.Trim

		Dim objReturnDirEntry As Object
		Dim blnIsValid As Boolean

		' With explicit credentials, an empty user name keeps the name and password loaded from
		' the context; with the check box ticked both are blanked so no stored credentials reach
		' the bind.
		If chkConnectAs.Checked = False Then
			If Not String.IsNullOrEmpty(Me.UserNameBox.Text) Then
				blnIsValid = ReportFunctions.IsValidInput(Me.UserNameBox.Text)
				If blnIsValid = True Then
					m_UserName = Me.UserNameBox.Text.Trim
					m_Password = Me.PasswordBox.Text
				Else
					MessageBox.Show("Enter a valid user name in Domain\User format.")
                    Exit Sub
                End If
            End If
        Else
            m_UserName = String.Empty
            m_Password = String.Empty
        End If

        ' objReturnDirEntry is disposed inside the check, so it is not used afterwards.
        blnIsValid = ValidateCredentialsWithDC(objReturnDirEntry)

        If blnIsValid = True Then
            ' Copies the values back before the status changes, so UserInfo is complete once it
            ' reports connected.
            CopyToContext()
			Me.UserInfo.ConnectStatus = ConnectionManager.ConnectionStatus.ConMGRConnectionStatusConnected
			Me.Close()
		Else
			Me.UserInfo.ConnectStatus = ConnectionManager.ConnectionStatus.ConMGRConnectionStatusNotConnected
		End If

        Cursor.Current = Cursors.Default

    End Sub

    Private Function ValidateCredentialsWithDC(ByRef dirEntry As DirectoryEntry) As Boolean

        Dim nativeObject As Object
        Call Common.OpenDirectoryEntryObject("LDAP://" & m_DCName, m_UserName, m_Password, AuthenticationTypes.Secure, dirEntry)

        Try
            nativeObject = dirEntry.NativeObject
        Catch ex As Exception
            MessageBox.Show(ex.Message, "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ValidateCredentialsWithDC = False
            Exit Function
        Finally
            If dirEntry IsNot Nothing Then dirEntry.Dispose()
        End Try

		ValidateCredentialsWithDC = True
    End Function


    ''' <summary>
    ''' Joins the category name of each checked item in list order, each followed by "|": with Users
    ''' and Groups checked the filter is "user|group|". With nothing checked, CustomFilter is left
    ''' unchanged.
    ''' </summary>
    Private Function ProcessCheckedItems() As Boolean
        Dim intIndex As Int16
        Dim strCustomFilter As String = String.Empty
        If Me.ObjectsListBox.CheckedItems.Count >= 1 Then


            For intIndex = 0 To (Me.ObjectsListBox.CheckedItems.Count - 1)
                strCustomFilter &= GetSchemaCategoryName(Me.ObjectsListBox.CheckedItems(intIndex).ToString) & "|"
            Next
            UserInfo.CustomFilter = strCustomFilter
        End If
    End Function

    ''' <summary>
    ''' Maps display text to a category name; unknown text gives an empty string, which still adds a
    ''' bare "|" to the filter.
    ''' </summary>
    Private Function GetSchemaCategoryName(ByRef checkedItem As String) As String

		Dim configNamingContext As String

		Select Case checkedItem
			Case "Users"
				GetSchemaCategoryName = "user"
			Case "Built-in-security principals"
				' Only this case contacts the server, reading the configuration naming context
				' with the current credentials to build the extra search base under the well-known
				' principals container.
				configNamingContext = ReportFunctions.GetConfigurationNamingContext(m_DCName, m_Password, m_UserName)
				configNamingContext = "CN=WellKnown Security Principals," & configNamingContext
				_AdditionalAdsPath = "LDAP://" & m_DCName & "/" & configNamingContext
				_AdditionalAdsPathFilter = "(objectClass=foreignSecurityPrincipal)"
				GetSchemaCategoryName = "built-in security group"
			Case "Groups"
				GetSchemaCategoryName = "group"
			Case "Computers"
				GetSchemaCategoryName = "computer"
			Case Else
				GetSchemaCategoryName = String.Empty
		End Select

	End Function

	''' <summary>
	''' Runs only after a successful bind, so UserInfo never receives credentials that failed
	''' validation.
	''' </summary>
	Private Sub CopyToContext()
		UserInfo.DCName = m_DCName
		UserInfo.DomainName = m_DomainName
		UserInfo.UserName = m_UserName
		UserInfo.Password = m_Password
		ProcessCheckedItems()

	End Sub

	Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
		Me.UserInfo.ConnectStatus = ConnectionManager.ConnectionStatus.ConMGRConnectionStatusNotConnected
	End Sub
    ''' <summary>
    ''' Example: with one item checked, unchecking it counts 1 from CheckedItems, then the
    ''' Checked-to-Unchecked change subtracts 1, giving 0 and disabling OK before the uncheck is
    ''' applied.
    ''' </summary>
    Private Sub chklstboxObjects_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ObjectsListBox.SelectedIndexChanged, ObjectsListBox.ItemCheck
        Dim intCheckedCount As Integer = ObjectsListBox.CheckedItems.Count
        ' ItemCheck is raised before the new state is applied, so count it here.
        If TypeOf e Is ItemCheckEventArgs Then
            Dim itemArgs As ItemCheckEventArgs = DirectCast(e, ItemCheckEventArgs)
            If itemArgs.CurrentValue = CheckState.Unchecked AndAlso itemArgs.NewValue <> CheckState.Unchecked Then
                intCheckedCount += 1
            ElseIf itemArgs.CurrentValue <> CheckState.Unchecked AndAlso itemArgs.NewValue = CheckState.Unchecked Then
                intCheckedCount -= 1
            End If
        End If
        If intCheckedCount = 0 Then
            btnOK.Enabled = False
        Else
            btnOK.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Ticking the box locks both credential boxes and their labels; unticking unlocks them,
    ''' matching the state InitControls sets from the connection option.
    ''' </summary>
    Private Sub chkConnectAs_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkConnectAs.CheckedChanged
        If chkConnectAs.Checked = True Then
            Me.UserNameBox.Enabled = False
            Me.PasswordBox.Enabled = False
            Me.lblPassword.Enabled = False
            Me.lblUserName.Enabled = False
        Else
            Me.UserNameBox.Enabled = True
            Me.PasswordBox.Enabled = True
            Me.lblPassword.Enabled = True
            Me.lblUserName.Enabled = True
        End If
    End Sub


End Class
End Namespace
