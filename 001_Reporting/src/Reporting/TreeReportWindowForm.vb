Imports EVRENOManager60.Support.Common

Namespace Reporting
''' <summary>
''' A report window with the domain and its AD object types on the left: the selected AD object
''' gets its report tabs, and the report of the selected tab is loaded into the grid.
''' </summary>
Partial Friend MustInherit Class TreeReportWindowForm

    Private mblnIsLoading As Boolean

    ' The key of the action pane node that opened the window; its AD object is selected on load.
    Public Property ActionPaneNodeKey() As String

    ' The reports that AddDomainToTree builds the tree for.
    Protected MustOverride ReadOnly Property TreeviewReportType() As ReportConstants.TreeviewReportType

    Protected Overrides ReadOnly Property HasDomainTree() As Boolean = True

    ' The report ID is the key of the selected report tab.
    Public ReadOnly Property CurrentReportID() As String
        Get
            If tabReportTabs1.TabPages.Count = 0 OrElse tabReportTabs1.SelectedTab Is Nothing Then Return String.Empty
            Return tabReportTabs1.SelectedTab.Name
        End Get
    End Property

    Public Overrides ReadOnly Property SelectedTab() As String
        Get
            If tabReportTabs1.TabPages.Count = 0 OrElse tabReportTabs1.SelectedTab Is Nothing Then Return String.Empty
            Return tabReportTabs1.SelectedTab.Text
        End Get
    End Property

    Protected Overrides ReadOnly Property IsReportSelected() As Boolean
        Get
            Return Not String.IsNullOrEmpty(CurrentReportID)
        End Get
    End Property

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return tvwEnterprise.SelectedNode.Text & "-" & SelectedTab
        End Get
    End Property

    Public ReadOnly Property ReportProgIDClassName() As String
        Get
            If tvwEnterprise.SelectedNode Is Nothing Then Return String.Empty
            Return ReportFunctions.GetProgIDClassNameForTab(tvwEnterprise.SelectedNode.Text)
        End Get
    End Property

    Private Sub TreeReportWindowForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strNodeKey As String
        Dim objNodes() As TreeNode

        If Not SetUpReportWindow() Then Exit Sub

        mstrDNSDomainName = CStr(ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, CurrentConnectionObjectID))

        mblnIsLoading = True
        ReportFunctions.AddDomainToTree(tvwEnterprise, CurrentDomainName, mstrDNSDomainName, True, "computers", TreeviewReportType)
        tvwEnterprise.ExpandAll()
        mblnIsLoading = False

        strNodeKey = GetStartNodeKey()
        If Not String.IsNullOrEmpty(strNodeKey) Then
            objNodes = tvwEnterprise.Nodes.Find(strNodeKey, True)
            If objNodes.Length > 0 Then tvwEnterprise.SelectedNode = objNodes(0)
        End If

        Call SetCaption()
        Call InvalidateToolBars(False)
    End Sub

    ' The key of the tree node to select on load, or an empty string.
    Protected Overridable Function GetStartNodeKey() As String
        Return ActionPaneNodeKey
    End Function

    Private Sub tvwEnterprise_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterSelect
        If mblnIsLoading Then Exit Sub
        mblnIsLoading = True
        Call AddReportTabs(e.Node)
        mblnIsLoading = False
        Call CollectData(False)
    End Sub

    ' Puts the report tabs of the selected tree node in tabReportTabs1.
    Protected MustOverride Sub AddReportTabs(ByVal objNode As TreeNode)

    Private Sub tabReportTabs1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabReportTabs1.SelectedIndexChanged
        If mblnIsLoading Then Exit Sub
        Call CollectData(False)
    End Sub

    ''' <summary>
    ''' Nothing is collected until an AD object is selected; one without report tabs leaves the
    ''' grid empty.
    ''' </summary>
    Protected Overrides Function IsReadyToCollect() As Boolean
        If tvwEnterprise.SelectedNode Is Nothing Then Return False
        If Not String.IsNullOrEmpty(CurrentReportID) Then Return True
        grdReportData.DataSource = Nothing
        grdReportData.RowCount = 0
        Call SetDataAvailable()
        Call InvalidateToolBars(False)
        Return False
    End Function

    Public Overrides Sub SetCaption()
        Dim strCaption As String = ReportKindName & " - " & CurrentDomainName & " (" & CurrentHostName & ")"
        If Not tvwEnterprise.SelectedNode Is Nothing AndAlso Not String.IsNullOrEmpty(SelectedTab) Then
            strCaption = strCaption & " - " & tvwEnterprise.SelectedNode.Text & "-" & SelectedTab
        End If
        Me.Text = strCaption
    End Sub

End Class
End Namespace
