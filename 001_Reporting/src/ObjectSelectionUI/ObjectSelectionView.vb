' A wizard page where the user names a custom query, describes it, and picks directory containers
' that bound its scope, each with a flag for including subcontainers. OnLoad copies connection
' details from the shared ReportSettings2 object and, in edit mode, fills the grid from the stored
' query in the settings database. When the grid is empty it holds one placeholder row with the DNS
' name, standing for the domain as a whole. Save flattens the grid into two pipe-delimited strings
' on the settings object, and PopulateselectedProperties splits them the same way when loading.
' The connection and recordset fields are shared by both database methods and are closed in their
' Finally blocks.
Imports Pelvera.Windows.Application.UI
Imports EVRENOManager60
Imports Reporting
Namespace ObjectSelectionUI
Partial Class ObjectSelectionView
    Inherits FormView
    Implements IWizardViewTransition

    ''' <summary>
    ''' Passed to WriteToLog as the module name on every logged failure in this page.
    ''' </summary>
    Const ModuleName As String = "ObjectSelection"

    Dim MainModule As ReportSettings2

    Dim blnEditMode As Boolean

    ''' <summary>
    ''' Filled by the first successful lookup in the browse handler and reused afterwards, so the
    ''' domain controller is queried only once per page instance.
    ''' </summary>
    Private strDefaultNamingContext As String

    Dim strHostName As String

    Dim strDomainName As String

    Dim strUserName As String

    Dim strPassword As String

    Dim strContainerPath As String

    Dim strDNSName As String

    Dim arrScope() As String

    Dim arrOneLevel() As String

    ''' <summary>
    ''' Shared by PopulateselectedProperties and IsCustomQueryAvailable; each of them opens these
    ''' and releases them in its Finally block.
    ''' </summary>
    Dim objConnection As Object = Nothing

    Dim objRecordset As Object = Nothing

    Dim strCustomQueryName As String

    ''' <summary>
    ''' Column 0 holds the container distinguished name, or the DNS-name placeholder, and column 1
    ''' is the include-subcontainers checkbox; for example, a 600-pixel-wide grid gives column 0 a
    ''' width of 600*3/4-25 = 425.
    ''' </summary>
    Private Sub AddColumnstoGridView()
        With ContainersGridProperty
            .Columns.Clear()
            .Columns.Add("ContainerName", "Container Name")
            .Columns.Add(New DataGridViewCheckBoxColumn())
            .Columns(0).ReadOnly = True
            .Columns(0).Width = CInt(.Width * 3 / 4 - 25)
            .Columns(1).HeaderText = "Include Sub Containers"
            .Columns(1).Width = 133
        End With
    End Sub

    Friend Sub New(ByVal ReportName As String, ByVal reportSettings As ReportSettings2)
        MyBase.New(ReportName)
        ' Assigned before InitializeComponent so the settings object is in place before the form
        ' is built; OnLoad reads every connection value from it.
        MainModule = reportSettings
        InitializeComponent()
        AddColumnstoGridView()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        strHostName = MainModule.HostName
        strDomainName = MainModule.DomainName
        strUserName = MainModule.UserName
        strPassword = MainModule.Password
        strDNSName = MainModule.DNSName
        blnEditMode = MainModule.IsEditMode
        strCustomQueryName = MainModule.CustomQueryName

        AddColumnstoGridView()

        ' In edit mode the name box is disabled because the stored name identifies the record
        ' being edited, and Validate skips its duplicate check for the same reason.
        If blnEditMode = True Then
            Me.Text = "Edit Query"
            txtReportName.Enabled = False
            PopulateselectedProperties(strCustomQueryName, Support.Common.CurrentPath("EVRENOSettings.src"))
            DisplaySelectedContainersinGridView()
        Else
            Me.Text = "New Query"
            DisplaySelectedContainersinGridView()
        End If

        MyBase.Validate()
        MyBase.OnLoad(e)
    End Sub

    Public ReadOnly Property SupportsCancel() As Boolean Implements IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsFinish() As Boolean Implements IWizardViewTransition.SupportsFinish
        Get
            ' Finish is offered only on the last page, when the navigator has no next view.
            Return Navigator.NextViewName = String.Empty
        End Get
    End Property

    Public ReadOnly Property SupportsBack() As Boolean Implements IWizardViewTransition.SupportsBack
        Get
            Return (Navigator.PreviousViewName <> String.Empty)
        End Get
    End Property

    Public ReadOnly Property SupportsNext() As Boolean Implements IWizardViewTransition.SupportsNext
        Get
            Return (Navigator.NextViewName <> String.Empty)
        End Get
    End Property


    Public ReadOnly Property ValidateOnBack() As Boolean Implements IWizardViewTransition.ValidateOnBack
        Get
            Return False
        End Get
    End Property
    Structure QueryParameters
        Dim HostName As String
        Dim DomainName As String
        Dim ReportName As String
        Dim Description As String
        Dim DN As String
        Dim LDAPQuery As String
        Dim OneLevel As String
    End Structure

    ''' <summary>
    ''' The checks run in order: duplicate name (new queries only), reserved device name, empty
    ''' name, then a hyphen. The first failure shows its warning and returns False, so only one
    ''' problem is reported at a time.
    ''' </summary>
    Public Overrides Function Validate() As Boolean
        ' IsCustomQueryAvailable returns True when the name already exists, compared
        ' case-insensitively, so a new query may not reuse an existing name even with different
        ' casing.
        If IsCustomQueryAvailable(Trim(txtReportName.Text)) = True And Not (blnEditMode) Then
            ShowToolTip("The name " & txtReportName.Text & " already exists.  Please type a new name and click NEXT", txtReportName, "EVRENO", ToolTipIcon.Warning)
            ShowToolTip("The name " & txtReportName.Text & " already exists.  Please type a new name and click NEXT", txtReportName, "EVRENO", ToolTipIcon.Warning)
            Return False
        Else
            If ReportFunctions.IsWindowsReservedReportName(Trim(txtReportName.Text)) = True Then
                MsgBox("The custom query name cannot be named with con,lpt0,lpt1,lpt2,lpt3,lpt4,lpt5,lpt6,lpt7,lpt8,lpt9." & vbCrLf & "Enter a different custom query name.", MsgBoxStyle.Exclamation, "EVRENO")
                If txtReportName.Enabled Then txtReportName.Focus()
                Return False
            End If
        End If


        If String.IsNullOrEmpty(Trim(txtReportName.Text)) Then
            ShowToolTip("The custom query name cannot be empty", txtReportName, "EVRENO", ToolTipIcon.Warning)
            ShowToolTip("The custom query name cannot be empty", txtReportName, "EVRENO", ToolTipIcon.Warning)
            Return False
        End If


        If txtReportName.Text.Contains("-") Then
            MsgBox("Custom query name containing  '-'  is not allowed.", MsgBoxStyle.Exclamation, "EVRENO")
            If txtReportName.Enabled Then txtReportName.Focus()
            Return False
        End If


        Return True
    End Function

    ''' <summary>
    ''' Every grid row adds one segment to each string, and the placeholder row adds an empty Scope
    ''' segment. The checkbox is stored negated, so a checked box is saved as "False" in OneLevel.
    ''' For example, rows "OU=A" checked and "OU=B" unchecked give Scope "OU=A|OU=B" and OneLevel
    ''' "False|True".
    ''' </summary>
    Public Overrides Sub Save()
        Dim strScope As String = String.Empty
        Dim strOneLevel As String = String.Empty
        Try
            For i As Integer = 0 To ContainersGridProperty.RowCount - 1
                If ContainersGridProperty.Rows(i).Cells(0).Value <> strDNSName Then
                    strScope = strScope & ContainersGridProperty.Rows(i).Cells(0).Value & "|"
                Else
                    strScope = strScope & "|"
                End If

                strOneLevel = strOneLevel & (Not CBool(ContainersGridProperty.Rows(i).Cells(1).Value)).ToString() & "|"
            Next

            ' Strips the trailing pipe that the loop leaves after the last segment. A lone
            ' placeholder row first yields "|", which becomes an empty Scope with OneLevel
            ' "False". Both strings lose exactly one character, so their segment counts stay
            ' equal.
            If String.IsNullOrEmpty(strScope) = False Then
                strScope = strScope.Remove(strScope.Length - 1)
                strOneLevel = strOneLevel.Remove(strOneLevel.Length - 1)
            End If
            With MainModule
                .CustomQueryName = txtReportName.Text
                .CustomQueryDescription = DescriptionTextBoxProperty.Text
                .Scope = strScope
                .OneLevel = strOneLevel
            End With
        Catch ex As Exception
            ' Errors are only logged. The Finally block still calls the base Save, even if the
            ' settings object was not updated.
            StartupHelpers.WriteToLog(Err.Number, Err.Description, ModuleName, "Save", "")
        Finally
            MyBase.Save()
        End Try

    End Sub

    Private Sub cmdBrowseContainer_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BrowseContainerButtonProperty.Click

        Dim objContainerInfo As Object = Nothing
        Dim strObjectClass As String
        Dim strDistinguishedName As String
        Dim objError As Object = Nothing

        Try
            ' Created through COM late binding; ShowContainerPicker fills it and the handler reads
            ' DistinguishedName and ObjectClass from it.
            objContainerInfo = CreateObject("VSSADOBJSEL.ContainerSelectionInfo")
            If (Not String.IsNullOrEmpty(Trim(strHostName))) And _
                (Not String.IsNullOrEmpty(Trim(strDomainName))) Then
                If String.IsNullOrEmpty(Trim(strDefaultNamingContext)) Then
                    ' On failure objError, when set, is indexed at 1 for the message text shown to
                    ' the user. The naming context then stays empty, and the picker step below is
                    ' skipped.
                    If Not ReportFunctions.GetDefaultNamingContext(strHostName, strUserName, strPassword, strDefaultNamingContext, objError) Then
                        If Not (IsNothing(objError)) Then
                            MsgBox("The following error occurred connecting to " & ReportFunctions.Quotes(strHostName) & ":" & vbCrLf & _
                                  objError(1), MsgBoxStyle.Exclamation, "PRODUCT_SHORT_NAME")
                            objError = Nothing
                        End If
                    End If
                End If
                If Not String.IsNullOrEmpty(Trim(strDefaultNamingContext)) Then
                    ' The window handle is passed so the picker can be owned by this form. A True
                    ' result means the user chose a container.
                    If ReportFunctions.ShowContainerPicker(strDefaultNamingContext, strUserName, strPassword, Me.Handle.ToInt32(), strDomainName, "", objContainerInfo) Then
                        strDistinguishedName = objContainerInfo.DistinguishedName
                        strObjectClass = objContainerInfo.ObjectClass
                        ' A real container replaces the placeholder row: the grid is cleared first
                        ' so the domain-wide entry does not sit beside specific containers.
                        If ContainersGridProperty.RowCount > 0 AndAlso _
                            ContainersGridProperty.Rows(0).Cells(0).Value = strDNSName Then
                            ContainersGridProperty.Rows.Clear()
                        End If
                        If Not FindContainerinList(ContainersGridProperty, strDistinguishedName) Then
                            ContainersGridProperty.RowCount += 1
                            ContainersGridProperty.Rows(ContainersGridProperty.RowCount - 1).Cells(0).Value = strDistinguishedName
                            ' Newly picked containers default to including subcontainers, which
                            ' Save stores as OneLevel "False".
                            ContainersGridProperty.Rows(ContainersGridProperty.RowCount - 1).Cells(1).Value = True
                        Else
                            MsgBox("The selected container is already present in the list.", MsgBoxStyle.Exclamation, "PRODUCT_SHORT_NAME")
                        End If
                    End If
                End If
            Else
                MsgBox("Click Select to specify a domain controller to " & _
                                 "browse for containers in a domain.", MsgBoxStyle.Exclamation, "PRODUCT_SHORT_NAME")
            End If

            ' Called after every browse attempt so the grid still holds at least one row and the
            ' Remove button matches its contents.
            DisplaySelectedContainersinGridView()

        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, ModuleName, "cmdBrowseContainer_Click", "")
        Finally
            objContainerInfo = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the invariant that the grid always has at least one row. An empty grid gets the
    ''' DNS-name placeholder, checked. Remove is disabled whenever the first row is the placeholder,
    ''' so that row cannot be removed while it is the only row.
    ''' </summary>
    Private Sub DisplaySelectedContainersinGridView()
        With ContainersGridProperty
            If .RowCount > 0 Then
                RemoveContainerButtonProperty.Enabled = True
            Else
                RemoveContainerButtonProperty.Enabled = False
                ContainersGridProperty.RowCount += 1
                ContainersGridProperty.Rows(ContainersGridProperty.RowCount - 1).Cells(0).Value = strDNSName
                ContainersGridProperty.Rows(ContainersGridProperty.RowCount - 1).Cells(1).Value = True
            End If
            If .Rows(0).Cells(0).Value = strDNSName Then RemoveContainerButtonProperty.Enabled = False
        End With
    End Sub

    ''' <summary>
    ''' Scans column 0 of ContainersGridProperty for an exact match. An empty string, or an
    ''' exception (which is logged), returns False.
    ''' </summary>
    Private Function FindContainerinList(ByRef grdContainersList As DataGridView, ByVal StrTocheck As String) As Boolean
        Dim i As Integer
        Dim FoundIndex As Boolean
        Try
            If Not String.IsNullOrEmpty(StrTocheck) Then
                For i = 0 To ContainersGridProperty.RowCount - 1
                    If ContainersGridProperty.Rows(i).Cells(0).Value = StrTocheck Then
                        FoundIndex = True
                        Exit For
                    End If
                Next
            End If
            Return FoundIndex
        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, ModuleName, "LoadSelectedValues", "")
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the grid from the stored Scope and "One level" strings that Save produced,
    ''' splitting both on the pipe character.
    ''' </summary>
    Private Sub PopulateselectedProperties(ByVal sReportName As String, ByVal strMDBPath As String)
        Dim i As Integer

        Try
            If (Not String.IsNullOrEmpty(Trim(sReportName))) And _
                (Not String.IsNullOrEmpty(strMDBPath)) Then
                If (ReportFunctions.OpenConnection(objConnection, strMDBPath)) Then
                    If ReportFunctions.OpenRecordSet(objRecordset, "SELECT [Custom Query Name], [Scope],[One level],[Description] " & _
                    "FROM [tblCustomQueryFieldsList] WHERE [Custom Query Name] = " & ReportFunctions.Quotes(sReportName), objConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then

                        While Not objRecordset.EOF
                            Err.Clear()
                            txtReportName.Text = objRecordset("Custom Query Name").value
                            DescriptionTextBoxProperty.Text = objRecordset("Description").value
                            ' Split on an empty stored Scope returns one empty segment, which
                            ' becomes the DNS-name placeholder row below. The empty string
                            ' therefore round-trips back to the domain-wide entry.
                            arrScope = objRecordset("Scope").value.Split("|")
                            arrOneLevel = objRecordset("One level").value.Split("|")
                            For i = 0 To arrScope.Length - 1
                                With ContainersGridProperty
                                    .RowCount += 1
                                    If String.IsNullOrEmpty(arrScope(i)) Then
                                        .Rows(.RowCount - 1).Cells(0).Value = strDNSName
                                    Else
                                        .Rows(.RowCount - 1).Cells(0).Value = arrScope(i)
                                    End If
                                    If arrOneLevel.Length <> 0 Then
                                        ' Undoes the negation done in Save: a stored "False"
                                        ' becomes a checked box. Segment i of OneLevel must exist
                                        ' for every Scope segment; otherwise the index fails, and
                                        ' the exception is logged by the Catch.
                                        .Rows(.RowCount - 1).Cells(1).Value = Not CBool(arrOneLevel(i))
                                    End If
                                End With
                            Next
                            objRecordset.MoveNext()
                        End While
                        ReportFunctions.CloseRecordset(objRecordset, True)
                    End If
                    ReportFunctions.CloseConnection(objConnection)
                End If
            End If

        Catch ex As Exception

            StartupHelpers.WriteToLog(Err.Number, Err.Description, ModuleName, "LoadSelectedValues", "")
        Finally
            ' Runs after the normal close above as well, so the recordset and connection are
            ' released on both the success path and the error path.
            ReportFunctions.CloseRecordset(objRecordset, True)
            ReportFunctions.CloseConnection(objConnection)
        End Try
    End Sub

    ''' <summary>
    ''' Shows a balloon tooltip anchored to the target control. The handlers below clear it on the
    ''' next click or text edit, so a warning disappears once the user starts correcting the name.
    ''' </summary>
    Private Sub ShowToolTip(ByVal ToolTipMessage As String, ByRef TargetControl As Windows.Forms.IWin32Window, Optional ByVal ToolTipTitle As String = "", Optional ByRef icon As ToolTipIcon = ToolTipIcon.None)
        With ToolTipHelper
            .ToolTipTitle = ToolTipTitle
            .ToolTipIcon = icon
            .ShowAlways = False
            .IsBalloon = True
            .BackColor = Color.AliceBlue
            .Show(ToolTipMessage, TargetControl)
        End With
    End Sub

    ''' <summary>
    ''' Returns True as soon as any stored query name matches ReportName, ignoring case. A blank
    ''' name returns False without opening the database.
    ''' </summary>
    Private Function IsCustomQueryAvailable(ByVal ReportName As String) As Boolean
        Dim blnAvailable As Boolean = False
        Dim sPath As String = String.Empty

        Try
            sPath = Support.Common.CurrentPath("EVRENOSettings.src")

            If (Not String.IsNullOrEmpty(Trim(ReportName))) Then
                If ReportFunctions.OpenConnection(objConnection, sPath) Then
                    If ReportFunctions.OpenRecordSet(objRecordset, "SELECT [Custom Query Name]" & _
                                    "FROM [tblCustomQueryFieldsList]", objConnection, _
                                    ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                        While Not objRecordset.EOF
                            Err.Clear()
                            ' The early Return still runs the Finally block, which closes and
                            ' releases the recordset and connection.
                            If String.Compare(objRecordset("Custom Query Name").value.ToString, ReportName, True) = 0 Then Return True
                            blnAvailable = False
                            objRecordset.MoveNext()
                        End While
                        ReportFunctions.CloseRecordset(objRecordset, True)
                    End If
                    ReportFunctions.CloseConnection(objConnection)
                End If
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog(ModuleName, "IsCustomQueryAvailable", ex.Message, 0, "", "")
        Finally
            If Not objRecordset Is Nothing Then
                ' State is late-bound and treated as a Boolean, so any nonzero (open) state causes
                ' a Close before the reference is dropped.
                If objRecordset.State Then objRecordset.Close()
                objRecordset = Nothing
            End If
            If Not objConnection Is Nothing Then
                If objConnection.State Then objConnection.Close()
                objConnection = Nothing
            End If
        End Try
        Return blnAvailable
    End Function

    Private Sub cmdRemoveContainer_Click(ByVal sender As Object, _
   ByVal e As System.EventArgs) Handles RemoveContainerButtonProperty.Click
        ' After the current row is removed, DisplaySelectedContainersinGridView restores the
        ' placeholder row if the grid became empty.
        If ContainersGridProperty.CurrentRow IsNot Nothing Then
            ContainersGridProperty.Rows.Remove(ContainersGridProperty.CurrentRow)
        End If
        DisplaySelectedContainersinGridView()
    End Sub
    Private Sub ObjectScope_MouseClick(ByVal sender As Object, _
   ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtReportName.MouseClick
        ' Clicking the name box clears any validation balloon still showing.
        ToolTipHelper.RemoveAll()
    End Sub

    Private Sub txtReportName_TextChanged(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles txtReportName.TextChanged
        ' Editing the name clears any validation balloon, because that warning applied to the
        ' previous text.
        ToolTipHelper.RemoveAll()
    End Sub

    Private Sub ObjectSelection_MouseClick(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        ' Clicking the form background also clears any visible validation balloon.
        ToolTipHelper.RemoveAll()
    End Sub
End Class
End Namespace
