Imports EVRENOManager60.Support.Common

Namespace Reporting
''' <summary>
''' The Object Reports window ("frmADReports"): the domain and its AD object types on the left, the
''' reports of the selected object type as tabs, and the report data in the grid. The data is
''' collected and loaded by ReportFunctions.ADFormNodeClicked.
''' </summary>
Partial Friend Class ADReportsForm

    'Filters of this window; a new window of the same report gets a copy of them.
    Private mcolFilterItems As New Collection

#Region "Properties"

    Public Overrides ReadOnly Property WindowType() As Short = ReportConstants.ReportWindowKind.StandardReportWindow

    Protected Overrides ReadOnly Property ReportKindName() As String = "Object Reports"

    Protected Overrides ReadOnly Property TreeviewReportType() As ReportConstants.TreeviewReportType = ReportConstants.TreeviewReportType.TreeviewReportTypeADObjectReports

    Public Property UserName() As String

    Public Property PassWord() As String

    ' Set for a new window of an open report: the tree node and the report tab to select on load.
    Public Property AutoSelect() As Boolean

    Public Property AutoSelectTreeNodeKey() As String

    Public Property AutoSelectReportID() As String

#End Region

#Region "Report"

    ' A new window of an open report selects the same node; else the action pane's node is selected.
    Protected Overrides Function GetStartNodeKey() As String
        If AutoSelect And Not String.IsNullOrEmpty(AutoSelectTreeNodeKey) Then Return AutoSelectTreeNodeKey
        Return ActionPaneNodeKey
    End Function

    Protected Overrides Sub AddReportTabs(ByVal objNode As TreeNode)
        Dim objPages() As TabPage

        ReportFunctions.AddTabsForADObject(Me, objNode, tabReportTabs1)
        If AutoSelect And Not String.IsNullOrEmpty(AutoSelectReportID) Then
            objPages = tabReportTabs1.TabPages.Cast(Of TabPage)().Where(Function(p) String.Compare(p.Name, AutoSelectReportID, True) = 0).ToArray()
            If objPages.Length > 0 Then tabReportTabs1.SelectedTab = objPages(0)
            AutoSelect = False
        End If
    End Sub

    Protected Overrides Sub LoadReport(ByVal blnRefreshData As Boolean)
        Call SetCustomized(False)
        ReportFunctions.ADFormNodeClicked(CurrentReportID, ReportProgIDClassName, Me, blnRefreshData, True)
        Call SetCustomized(CStr(Me.Tag).Contains("C"))
    End Sub

    ' The column choice offers every field of the report, as the AD object's report class lists them.
    Protected Overrides Sub SetCustomizeFields(ByVal objCustomInfo As EVRENO.CustomSelectionInfo)
        Dim objReportClass As Object

        objReportClass = ReportFunctions.CreateAppropriteClassObject(ReportProgIDClassName)
        objReportClass.AppPath = CurrentPath("")
        objReportClass.AppInstallFolderPath = CurrentPath("")
        objCustomInfo.DefaultFieldList = objReportClass.GetAllFields(CurrentReportID, ReportConstants.ReportWindowKind.StandardReportWindow)
        objCustomInfo.ReportID = CurrentReportID
    End Sub

    ' Lays the description frame over the grid's area.
    Public Sub ResizeADReportWindow()
        FraDescription.Bounds = grdReportData.Bounds
        lblDescription.Width = FraDescription.Width
    End Sub

    Public Function GetSelectedTreeNodeKey() As String
        If tvwEnterprise.SelectedNode Is Nothing Then Return String.Empty
        Return tvwEnterprise.SelectedNode.Name
    End Function

#End Region

#Region "Filter items"

    Public Sub AddFilterItemToFilterList(ByRef objFilterItem As ReportFilter)
        If Not objFilterItem Is Nothing Then mcolFilterItems.Add(objFilterItem)
    End Sub

    ''' <summary>
    ''' Starts an enumeration of the filter items: lngAvailableCount is set to their number, and
    ''' False means there is none to read.
    ''' </summary>
    Public Function OpenFilterEnum(ByRef lngAvailableCount As Short) As Boolean
        lngAvailableCount = mcolFilterItems.Count
        Return lngAvailableCount > 0
    End Function

    ''' <summary>
    ''' Returns the next filter item and counts lngAvailableCount down; once every item was read it
    ''' sets lngAvailableCount to -1 and returns Nothing.
    ''' </summary>
    Public Function GetNextFilterItem(ByRef lngAvailableCount As Short) As ReportFilter
        If lngAvailableCount <= 0 Then
            lngAvailableCount = -1
            Return Nothing
        End If
        GetNextFilterItem = mcolFilterItems.Item(mcolFilterItems.Count - lngAvailableCount + 1)
        lngAvailableCount = lngAvailableCount - 1
    End Function

#End Region

End Class
End Namespace
