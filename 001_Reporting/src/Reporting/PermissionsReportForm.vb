Namespace Reporting
''' <summary>
''' The Permissions Report window ("frmPermissionsReports"): one report, shown in a single tab and loaded into the grid by
''' ReportFunctions.PreparePermissionsReport.
''' </summary>
Partial Friend Class PermissionsReportForm

    Public Overrides ReadOnly Property WindowType() As Short = ReportConstants.ReportWindowKind.PermissionsReportWindow

    Protected Overrides ReadOnly Property ReportKindName() As String = "Permissions Report"

    Public Property PermissionsReportType() As ReportConstants.PermissionsReportType2

    Protected Overrides Sub PrepareReport(ByVal blnRefreshData As Boolean)
        ReportFunctions.PreparePermissionsReport(mstrCurrentReportName, Me, blnRefreshData, True)
    End Sub

End Class
End Namespace
