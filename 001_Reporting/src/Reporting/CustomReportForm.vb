Namespace Reporting
''' <summary>
''' The Custom Report window ("frmCustomReports"): one report, shown in a single tab and loaded into the grid by
''' ReportFunctions.PrepareCustomReport.
''' </summary>
Partial Friend Class CustomReportForm

    Public Overrides ReadOnly Property WindowType() As Short = ReportConstants.ReportWindowKind.CustomReportWindow

    Protected Overrides ReadOnly Property ReportKindName() As String = "Custom Report"

    Public Property CurrentADObjectDisplayName() As String

    Public Property CurrentADObjectClassName() As String

    ' The condition of the custom report, as PrepareCustomReport reads it from its definition.
    Public Property CustomReportCondtion() As String

    Protected Overrides Sub PrepareReport(ByVal blnRefreshData As Boolean)
        ReportFunctions.PrepareCustomReport(mstrCurrentReportName, Me, blnRefreshData, True)
    End Sub

End Class
End Namespace
