Imports EVRENOManager60.Support.Common

Namespace Reporting
''' <summary>
''' The Insight Reports window ("frmInsightReports"): the domain and its AD object types on the
''' left, and the insight summary of the selected object type in the grid, one row per insight item.
''' The items are collected and shown by ReportFunctions.InsightReportFormNodeClicked.
''' </summary>
Partial Friend Class InsightReportForm

    'The insight items of the selected AD object, filled by the report class's Collect.
    Private mvarInsightReportItemObjects As Object

#Region "Properties"

    Public Overrides ReadOnly Property WindowType() As Short = ReportConstants.ReportWindowKind.InsightReportWindow

    Protected Overrides ReadOnly Property ReportKindName() As String = "Insight Reports"

    Protected Overrides ReadOnly Property TreeviewReportType() As ReportConstants.TreeviewReportType = ReportConstants.TreeviewReportType.TreeviewReportTypeInsightReports

    Public Property UserNameValue() As String

    Public Property PasswordValue() As String

    ' The splitter beside the tree, under the name that ReportFunctions.SetInsightReportsFormWidth reads.
    Friend ReadOnly Property ejg() As System.Windows.Forms.Splitter
        Get
            Return Splitter1
        End Get
    End Property

#End Region

#Region "Report"

    ''' <summary>
    ''' Domain nodes carry no report. An AD object node gets one tab, "Insight Summary", keyed by
    ''' the insight report ID (for example "UserInsightReport") that the object's report class
    ''' gives as "Caption;ReportId".
    ''' </summary>
    Protected Overrides Sub AddReportTabs(ByVal objNode As TreeNode)
        Dim objReportClass As Object
        Dim strInsightReportName As String

        tabReportTabs1.TabPages.Clear()
        mvarInsightReportItemObjects = Nothing
        If objNode.ImageKey <> "computers" And objNode.ImageKey <> "net" Then
            objReportClass = ReportFunctions.CreateAppropriteClassObject(ReportProgIDClassName)
            strInsightReportName = CStr(objReportClass.GetInsightReportName)
            tabReportTabs1.TabPages.Add(Mid(strInsightReportName, InStr(strInsightReportName, ";") + 1), Mid(strInsightReportName, 1, InStr(strInsightReportName, ";") - 1))
            objReportClass = Nothing
        End If
    End Sub

    Protected Overrides Sub LoadReport(ByVal blnRefreshData As Boolean)
        ' 7 = collect the items, show them in the grid and update the toolbars.
        ReportFunctions.InsightReportFormNodeClicked(CurrentReportID, ReportProgIDClassName, Me, blnRefreshData, mvarInsightReportItemObjects, 7)
        fraInsightItemDetail.Visible = grdReportData.RowCount >= 1
    End Sub

    ' The insight item of the selected grid row, or Nothing.
    Private Function GetInsightItemSelectedInGrid() As Object
        Dim i As Integer
        If grdReportData.CurrentRow Is Nothing Or IsNothing(mvarInsightReportItemObjects) Then Return Nothing
        For i = 0 To UBound(mvarInsightReportItemObjects)
            If mvarInsightReportItemObjects(i).GridRowNumber = grdReportData.CurrentRow.Index Then
                Return mvarInsightReportItemObjects(i)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Shows the objects counted by the insight item of the selected row in the report viewer.
    ''' </summary>
    Public Sub ShowDetailsForInsightItemSelectedInGrid()
        Dim objInsightItem As Object = GetInsightItemSelectedInGrid()
        If objInsightItem Is Nothing Then Exit Sub
        If String.IsNullOrEmpty(objInsightItem.DetailReportDisplaySQLQuery) Then Exit Sub
        ReportFunctions.ShowExportViewer(objInsightItem.DetailReportDisplaySQLQuery, ReportConstants.ExportOrViewAction.ShowReportViewWindow, ReportDBName, objInsightItem.ReportName, CurrentDomainName & "(" & CurrentHostName & ")", "", False)
    End Sub

    ''' <summary>
    ''' Opens the parameters of the insight item of the selected row; the report is collected again
    ''' when they change.
    ''' </summary>
    Public Sub ShowOptionsForInsightItemSelectedInGrid()
        Dim objInsightItem As Object = GetInsightItemSelectedInGrid()
        Dim frmOptions As ReportOptionsForm
        If objInsightItem Is Nothing Then Exit Sub
        If Not objInsightItem.IsParameterized Then Exit Sub
        frmOptions = New ReportOptionsForm
        frmOptions.CurrentDomainName = CurrentDomainName
        frmOptions.ReportParametersDatabaseName = ReportDBName
        frmOptions.PutInsightReportObject = objInsightItem
        AddHandler frmOptions.OnParameterChanged, AddressOf OnInsightItemParameterChanged
        frmOptions.ShowDialog(MainForm)
        RemoveHandler frmOptions.OnParameterChanged, AddressOf OnInsightItemParameterChanged
        frmOptions.Dispose()
    End Sub

    Private Sub OnInsightItemParameterChanged()
        Call CollectData(True)
    End Sub

    Private Sub grdReportData_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdReportData.SelectionChanged
        Dim objInsightItem As Object = GetInsightItemSelectedInGrid()
        If objInsightItem Is Nothing Then
            txtInsightItem.Text = String.Empty
            cmdOptions.Enabled = False
            cmdInsightItemDetail.Enabled = False
        Else
            txtInsightItem.Text = objInsightItem.ReportName
            cmdOptions.Enabled = objInsightItem.IsParameterized
            cmdInsightItemDetail.Enabled = Not String.IsNullOrEmpty(objInsightItem.DetailReportDisplaySQLQuery)
        End If
    End Sub

    Private Sub cmdInsightItemDetail_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdInsightItemDetail.Click
        Call ShowDetailsForInsightItemSelectedInGrid()
    End Sub

    Private Sub cmdOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOptions.Click
        Call ShowOptionsForInsightItemSelectedInGrid()
    End Sub

#End Region

End Class
End Namespace
