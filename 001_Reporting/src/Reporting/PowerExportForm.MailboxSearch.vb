' Keeps the export form's end date in step with its start date when the frequency is "On", and
' shows a help tip for the refresh option. MailboxSearcher loads mailbox rows for one user and
' hands each row to listeners through ResultFound, along with its IsEdit flag. Setting
' ISThreadStoped to True between rows ends the loop early, and SearchCompleted is raised after the
' loop either way.
Imports System.Net.Mail
Imports System.Management
Imports System.Management.Automation
Imports System.Management.Automation.Runspaces


Namespace Reporting
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    Public ToolTip1 As System.Windows.Forms.ToolTip

    Private Delegate Sub AddUserDelegate(ByVal checkboxValue As Boolean, ByVal UserName As String, ByVal ObjectEmailAddress As String, ByVal Edit As Boolean)
    Private Delegate Sub RefreshDelegate()

    Private Sub ApplyDateIfOn(ByVal e As Object, ByVal o As System.EventArgs) Handles StartDatePicker.ValueChanged
        Try
            ' With frequency "On", start and end become the same date; any failure is written to
            ' the log rather than shown.
            If FrequencyComboBox.SelectedItem = "On" Then
                EndDatePicker.Value = StartDatePicker.Value
            End If
        Catch mye As Exception
            StartupHelpers.WriteToLog("frmPowerExport", "DTPFromDate_ValueChanged", mye.Message, 0L, "", "")
        End Try

    End Sub
    Private Sub HandleEmptyEvent(ByVal e As Object, ByVal o As System.EventArgs) Handles EndDatePicker.ValueChanged
    End Sub

    Private Sub ShowRefreshTooltip(ByVal e As Object, ByVal o As System.EventArgs) Handles HelpIcon.Click
        ToolTip1.IsBalloon = False
        ' The tooltip hides itself after 2250 milliseconds.
        ToolTip1.Show("Automatically refresh each time when the schedule report runs.", HelpIcon, 2250)
    End Sub

End Class
Friend Class MailboxSearcher

    Public UserName As String
    Public Edit As Boolean
    ''' <summary>
    ''' StartSearch checks this before each row; once it is True, no further ResultFound events are
    ''' raised.
    ''' </summary>
    Private ThStop As Boolean = False

    Public Property ISThreadStoped() As Boolean
        Get
            Return ThStop
        End Get
        Set(ByVal Value As Boolean)
            ThStop = Value
        End Set
    End Property
    Public Property User() As String
        Get
            Return UserName
        End Get
        Set(ByVal Value As String)
            UserName = Value
        End Set
    End Property
    Public Property IsEdit() As Boolean
        Get
            Return Edit
        End Get
        Set(ByVal Value As Boolean)
            Edit = Value
        End Set
    End Property

    Public Event ResultFound As ResultFoundHandler
    Public Event SearchCompleted As SearchCompletedHandler

    Public Sub StartSearch()
        ' On Error Resume Next lets a failing GetMailbox call fall through with whatever rows the
        ' table holds, so SearchCompleted is still raised.
        On Error Resume Next
        Dim RepOBj As New MelteRio.AzureReportCollection()
        RepOBj.UserName = User
        Dim Role_table As New DataTable()
        RepOBj.GetMailbox(Role_table)
        For Each Role_row As DataRow In Role_table.Rows
            If ThStop = False Then
                RaiseEvent ResultFound(Role_row, IsEdit)
            Else
                Exit For
            End If
        Next Role_row
        RaiseEvent SearchCompleted()
    End Sub

    Public Delegate Sub SearchCompletedHandler()
    Public Delegate Sub ResultFoundHandler(ByVal result As DataRow, ByVal Editval As Boolean)

End Class
End Namespace
