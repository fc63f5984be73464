Namespace Reporting
''' <summary>
''' A report window of one report, shown in a single tab.
''' </summary>
Friend MustInherit Class SingleReportWindowForm
    Inherits ReportWindowForm

    Protected mstrCurrentReportName As String

    ' The report name is also the report ID that the report's database and queries are kept under.
    Public Property CurrentReportName() As String
        Get
            Return mstrCurrentReportName
        End Get
        Set(ByVal Value As String)
            mstrCurrentReportName = Value
        End Set
    End Property

    Public Overrides ReadOnly Property SelectedTab() As String
        Get
            Return mstrCurrentReportName
        End Get
    End Property

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return ReportKindName & "-" & SelectedTab
        End Get
    End Property

    Private Sub SingleReportWindowForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not SetUpReportWindow() Then Exit Sub
        tabReportTabs1.TabPages.Add(mstrCurrentReportName, mstrCurrentReportName)
        Call SetCaption()
        Call InvalidateToolBars(False)
    End Sub

    Protected Overrides Function IsReadyToCollect() As Boolean
        Return Not String.IsNullOrEmpty(mstrCurrentReportName)
    End Function

    Protected Overrides Sub LoadReport(ByVal blnRefreshData As Boolean)
        Call SetCustomized(False)
        Call PrepareReport(blnRefreshData)
        Call SetCustomized(CStr(Me.Tag).Contains("C"))
    End Sub

    ' Collects (blnRefreshData) or loads the report through its ReportFunctions.Prepare* routine.
    Protected MustOverride Sub PrepareReport(ByVal blnRefreshData As Boolean)

    Public Overrides Sub SetCaption()
        Me.Text = ReportKindName & " - " & mstrCurrentReportName & " - " & CurrentDomainName & " (" & CurrentHostName & ")"
    End Sub

End Class
End Namespace
