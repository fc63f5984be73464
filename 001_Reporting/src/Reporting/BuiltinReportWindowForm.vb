Namespace Reporting
''' <summary>
''' Selects a built-in object report: the AD object types with their built-in reports in a tree,
''' and the domain controller to run it against. The choice is written back into the
''' BuiltinReportSelInfo object; the caller then opens the report in a BuiltinReportForm.
''' </summary>
Friend Class BuiltinReportWindowForm

    Private Const mcnsMODULE_NAME As String = "frmViewBuiltinObjectReport"

    Private mobjReportSelectionInfo As EVRENO.BuiltinReportSelInfo
    Private mstrActionPaneNodeKey As String
    ' Set only when the user picks another domain controller.
    Private mobjDomainSelectionInfo As DomainSelectionInfo

    ''' <summary>
    ''' The key of the action pane node; the built-in report with that key is selected on load.
    ''' </summary>
    Public WriteOnly Property ActionPaneNodeKey() As String
        Set(ByVal Value As String)
            mstrActionPaneNodeKey = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the form is shown; it carries the connection in and the choice out.
    ''' </summary>
    Public WriteOnly Property ReportSelectionInfoObject() As EVRENO.BuiltinReportSelInfo
        Set(ByVal Value As EVRENO.BuiltinReportSelInfo)
            mobjReportSelectionInfo = Value
        End Set
    End Property

    Private Sub BuiltinReportWindowForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objNodes() As TreeNode

        ' The flag starts as True so that closing the window in any way except a successful OK
        ' reports a cancel to the caller, and only cmdOK_Click sets it to False.
        mobjReportSelectionInfo.IsDialogCanceled = True
        ' Clearing it on each load means OK passes Nothing as the domain selection unless the user
        ' picks a controller through cmdConnect during this showing.
        mobjDomainSelectionInfo = Nothing
        tvwReports.ImageList = MainForm.img16by16
        txtServerName.Text = mobjReportSelectionInfo.TargetServerName
        Call LoadBuiltinObjectReports()
        If Not String.IsNullOrEmpty(mstrActionPaneNodeKey) Then
            ' Searching all children reaches the report nodes, whose keys are report IDs;
            ' selecting a match raises AfterSelect, and the call below still sets the OK state
            ' when nothing matches.
            objNodes = tvwReports.Nodes.Find(mstrActionPaneNodeKey, True)
            If objNodes.Length > 0 Then tvwReports.SelectedNode = objNodes(0)
        End If
        Call ToggleOKButton()
    End Sub

    ''' <summary>
    ''' One node per AD object type, with its built-in reports ("name;report ID") as children
    ''' keyed by report ID.
    ''' </summary>
    Private Sub LoadBuiltinObjectReports()
        Dim objADObjectInfoBase As Object
        Dim objReportClass As Object
        Dim arrObjectNames As Object
        Dim arrReportNames() As String
        Dim objObjectNode As TreeNode
        Dim strClassName As String
        Dim i, j As Integer

        Try
            tvwReports.Nodes.Clear()
            objADObjectInfoBase = New EVRENOManager60.ADObjectInfoBase
            arrObjectNames = objADObjectInfoBase.GetActiveDirectoryObjectNames(ReportConstants.ReportListFilter.ListForObjectBasedBuiltinReports)
            ' With no object names the tree stays empty, so OK can never be enabled.
            If IsNothing(arrObjectNames) Then Exit Sub
            For i = 0 To UBound(arrObjectNames)
                strClassName = ReportFunctions.GetProgIDClassNameForTab(CStr(arrObjectNames(i)))
                objReportClass = ReportFunctions.CreateAppropriteClassObject(strClassName)
                ' An object type whose report class cannot be created gets no node at all.
                If Not objReportClass Is Nothing Then
                    ' The node key is the class name and both image keys are the lowercased
                    ' display name, so the image list needs an entry under that lowercase name.
                    objObjectNode = tvwReports.Nodes.Add(strClassName, CStr(arrObjectNames(i)), LCase(CStr(arrObjectNames(i))), LCase(CStr(arrObjectNames(i))))
                    objObjectNode.Tag = strClassName
                    arrReportNames = objReportClass.GetBuiltinReportNames
                    For j = 0 To UBound(arrReportNames)
                        ' Each entry is split at its first semicolon: for "All Users;R1" InStr
                        ' gives 10, so the child key is "R1" and its text is "All Users". An entry
                        ' with no semicolon gives a length of -1, Mid throws, and the Catch ends
                        ' loading of every remaining type.
                        objObjectNode.Nodes.Add(Mid(arrReportNames(j), InStr(arrReportNames(j), ";") + 1), Mid(arrReportNames(j), 1, InStr(arrReportNames(j), ";") - 1), "report", "report")
                    Next
                End If
                objReportClass = Nothing
            Next
        Catch ex As Exception
            StartupHelpers.WriteToLog(mcnsMODULE_NAME, "LoadBuiltinObjectReports", ex.Message, 0, "", "")
        End Try
    End Sub

    Private Sub ToggleOKButton()
        ' Only a child node, which is a report rather than an object type, together with a
        ' non-empty server name enables OK.
        cmdOK.Enabled = (Not tvwReports.SelectedNode Is Nothing) AndAlso (Not tvwReports.SelectedNode.Parent Is Nothing) _
                        AndAlso Not String.IsNullOrEmpty(txtServerName.Text)
    End Sub

    Private Sub tvwReports_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwReports.AfterSelect
        Call ToggleOKButton()
    End Sub

    Private Sub tvwReports_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwReports.NodeMouseDoubleClick
        ' A double-click opens the report only under the same rule as the OK button, so
        ' double-clicking an object type node does nothing.
        If cmdOK.Enabled Then cmdOK.PerformClick()
    End Sub

    ''' <summary>
    ''' Lets the user pick another domain controller from the connection settings.
    ''' </summary>
    Private Sub cmdConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdConnect.Click
        Dim objDomainSelectionInfo As New DomainSelectionInfo
        Dim frmConnection As New frmConnectionManager

        objDomainSelectionInfo.MonikerType = ReportConstants.MonikerType2.MonikerTypeLDAP
        frmConnection.DomainSelectionObject = objDomainSelectionInfo
        ' The three nodes are looked up by key and removed from this dialog instance only, before
        ' it is shown.
        frmConnection.TvwADReportConfiguration.Nodes.Remove(frmConnection.TvwADReportConfiguration.Nodes("AzureADReport"))
        frmConnection.TvwADReportConfiguration.Nodes.Remove(frmConnection.TvwADReportConfiguration.Nodes("EMailSettings"))
        frmConnection.TvwADReportConfiguration.Nodes.Remove(frmConnection.TvwADReportConfiguration.Nodes("ProfileManager"))
        frmConnection.ShowDialog()
        frmConnection.Dispose()
        ' Both tests are evaluated because And does not short-circuit; the server changes only for
        ' a confirmed and valid selection.
        If objDomainSelectionInfo.IsDialogCanceled = False And objDomainSelectionInfo.IsDomainSelectionValid Then
            mobjDomainSelectionInfo = objDomainSelectionInfo
            txtServerName.Text = objDomainSelectionInfo.DCName
        End If
        Call ToggleOKButton()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim objBuiltinReport As Object
        Dim objBRItemObject As Object = Nothing
        ' OK is enabled only when the selected node has a parent, and the double-click goes
        ' through the same check, so Parent is set here.
        Dim objObjectNode As TreeNode = tvwReports.SelectedNode.Parent

        Try
            objBuiltinReport = New EVRENOManager60.BuiltinReport
            objBuiltinReport.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
            objBuiltinReport.AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")
            ' The item object comes back through the last argument; the parent's Tag supplies the
            ' class name and the selected node's Name supplies the report ID.
            objBuiltinReport.GetBuiltinReportItemObject(CStr(objObjectNode.Tag), tvwReports.SelectedNode.Name, objBRItemObject)
            If objBRItemObject Is Nothing Then
                MsgBox("Unable to open the selected built-in report.", MsgBoxStyle.Exclamation, "EVRENO")
                Exit Sub
            End If
            With mobjReportSelectionInfo
                .BuiltReportItemObject = objBRItemObject
                .ADObjectDisplayName = objObjectNode.Text
                .ADObjectClassName = CStr(objObjectNode.Tag)
                .TargetServerName = txtServerName.Text
                ' This stays Nothing when the user kept the server passed in.
                .DomainSelectionInfoObject = mobjDomainSelectionInfo
                .IsDialogCanceled = False
            End With
            ' Close runs only after IsDialogCanceled is set to False, so the caller sees the
            ' choice once the dialog returns.
            Me.Close()
        Catch ex As Exception
            ' After an exception the window stays open and IsDialogCanceled keeps its True value.
            StartupHelpers.WriteToLog(mcnsMODULE_NAME, "cmdOK_Click", ex.Message, 0, "", "")
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' The flag is set again here, although load already set it, so an explicit Cancel always
        ' reports a cancel.
        mobjReportSelectionInfo.IsDialogCanceled = True
        Me.Close()
    End Sub
End Class
End Namespace
