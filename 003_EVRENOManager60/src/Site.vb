' Holds the per-instance state shared by the Site partial class: host, domain, credentials, paths,
' report database name and type, and quick-report settings that Collect passes to the collector.
Option Explicit On

Partial Public Class Site
    'Name of the Report
    Private Const strClassNAME = "Site"
    'Name of the Database
    Private Const strDBName = "EVRENOSite.ark"

    Private mstrHostName As String
    Private mstrDomainName As String
    Private mstrConnectAsUser As String
    Private mstrConnectAsPassword As String
    Private mstrAppPath As String
    Private mstrRptDBName As String
    Private mobjReportType As EVRENOManager60.Support.Common.ReportTypeEnum
    Private Const LOG_FILE_NAME As String = "Site"

    Private mstrTargetHostName As String
    Private mstrAppInstallDirPath As String
    Private mblnIsFromQuickReport As Boolean
    Private mstrQuickReportID As String

End Class
