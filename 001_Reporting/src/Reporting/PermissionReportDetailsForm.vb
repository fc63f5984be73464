' Shows the saved details of one permissions report: its objects, its user/group accounts, its
' containers with their include-sub-containers flag, and its domain scan setting. The caller sets
' ReportName before showing the form. Load builds the empty list columns and shows the name. The
' first Activated event then reads each section through ReportFunctions from the path CurrentPath
' gives for EVRENOPermissionsRpt.src, and fills the controls. Each loader logs its own errors and
' returns, so one failed section leaves the others and the form usable.
Imports EVRENOManager60.Support.Common

Namespace Reporting
Friend Class PermissionReportDetailsForm
    Inherits System.Windows.Forms.Form
    Private Const mcModuleFileName As String = "frmPermissionReportDetails"
    Const msLstObjectsTitle As String = "This window shows the list of objects, containers and the list of user/group accounts selected and the domain with which the permissions report is associated."

    Private msReportName As String
    Private msReportDescription As String
    ''' <summary>
    ''' Stays False until the first activation, so the report is read only once even though
    ''' Activated fires each time the form regains focus.
    ''' </summary>
    Private mblnLoad As Boolean
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Refresh paints the form before the reads start. Each loader handles its own errors, so the
    ''' LockWindowUpdate(0) call and the cursor reset below are still reached when a section fails.
    ''' </summary>
    Private Sub frmPermissionsReportDetails_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated

        If Not mblnLoad Then
            mblnLoad = True
            Me.Refresh()

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ReportConstants.LockWindowUpdate(Me.Handle.ToInt32)

            LoadObjectList(Trim(msReportName))

            LoadAccountList(Trim(msReportName))

            LoadContainerList(Trim(msReportName))

            LoadDomainInfo(Trim(msReportName))

            ReportConstants.LockWindowUpdate(0)

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Sets the flag back to False so the next Activated loads the data. Columns are built here so
    ''' the lists are ready before Activated fills them. The text box shows the name untrimmed,
    ''' while the loaders look it up trimmed.
    ''' </summary>
    Private Sub frmPermissionsReportDetails_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        mblnLoad = False

        Me.Text = "Permissions Report Details"

        lblBanner.Text = msLstObjectsTitle

        txtReporName.Text = msReportName
        InitObjectListView()
        InitAccountListView()
        InitContainerListView()
    End Sub

    ''' <summary>
    ''' Like the other two Init methods, this clears items and columns first, so calling it again
    ''' starts from an empty single-select, read-only details view.
    ''' </summary>
    Private Sub InitObjectListView()

        lvwObjectList.Items.Clear()
        lvwObjectList.Columns.Clear()

        lvwObjectList.View = System.Windows.Forms.View.Details
        lvwObjectList.LabelEdit = False
        lvwObjectList.HideSelection = True
        lvwObjectList.FullRowSelect = True
        lvwObjectList.MultiSelect = False

        lvwObjectList.Columns.Add("", "Object Name", 143)
    End Sub

    Private Sub InitAccountListView()

        lvwAccountList.Items.Clear()
        lvwAccountList.Columns.Clear()

        lvwAccountList.View = System.Windows.Forms.View.Details
        lvwAccountList.LabelEdit = False
        lvwAccountList.HideSelection = True
        lvwAccountList.FullRowSelect = True
        lvwAccountList.MultiSelect = False

        lvwAccountList.Columns.Add("", "Account Name", 184)
    End Sub

    Public Sub InitContainerListView()

        lvwContainerList.Items.Clear()
        lvwContainerList.Columns.Clear()

        lvwContainerList.View = System.Windows.Forms.View.Details
        lvwContainerList.LabelEdit = False
        lvwContainerList.HideSelection = True
        lvwContainerList.FullRowSelect = True
        lvwContainerList.MultiSelect = False

        lvwContainerList.Columns.Add("", "Container Path", 250)
        lvwContainerList.Columns.Add("", "Include sub-containers", 123)
    End Sub

    ''' <summary>
    ''' Must be set before the form loads: Load copies it into the name box, and Activated uses it,
    ''' trimmed, as the lookup key for every section.
    ''' </summary>
    Public WriteOnly Property ReportName() As String
        Set(ByVal Value As String)
            msReportName = Value
        End Set
    End Property

    Public WriteOnly Property ReportDescription() As String
        Set(ByVal Value As String)
            msReportDescription = Value
        End Set
    End Property

    ''' <summary>
    ''' The lookup fills sObjectClass through its ByRef argument with a zero-based array of class
    ''' names, and each one is turned into a display name. If the lookup returns False, the list
    ''' stays empty. An error partway through keeps the rows already added.
    ''' </summary>
    Private Sub LoadObjectList(ByVal sReportName As String)

        On Error GoTo LoadObjectList_Error

        ' A Short counter means an upper bound above 32767 overflows when the loop starts. The
        ' handler logs this before any row is added.
        Dim nObjectCounter As Short
        Dim sObjectName As String
        Dim sObjectClass As Object = Nothing
        Dim sSourceFileName As String

        sSourceFileName = "EVRENOPermissionsRpt.src"

        If ReportFunctions.GetPermissionReportObjectList(CurrentPath(sSourceFileName), sReportName, sObjectClass) Then
            For nObjectCounter = 0 To UBound(sObjectClass)

                sObjectName = ReportFunctions.GetObjectNameFromClassName(sObjectClass(nObjectCounter))
                lvwObjectList.Items.Add(sObjectName)
            Next nObjectCounter
        End If

LoadObjectList_Exit:
        ' The exit block runs after success and after Resume from the handler alike, and drops the
        ' array reference either way.
        If Not IsNothing(sObjectClass) Then
            sObjectClass = Nothing
        End If

        Exit Sub

LoadObjectList_Error:
        ' The log records the module constant and the method name, then control returns through
        ' the exit block instead of raising to the caller.
        StartupHelpers.WriteToLog(Err.Number, Err.Description, mcModuleFileName, "LoadObjectList", "")
        Resume LoadObjectList_Exit

    End Sub

    Private Sub LoadAccountList(ByVal sReportName As String)

        On Error GoTo LoadAccountList_Error

        Dim nAccountCounter As Integer
        Dim sAccountList As Object = Nothing

        Dim sSourceFileName As String

        sSourceFileName = "EVRENOPermissionsRpt.src"

        ' The account array holds the display strings directly, so each element becomes one row
        ' with no mapping.
        If ReportFunctions.GetPermissionsReportAccountList(CurrentPath(sSourceFileName), sReportName, sAccountList) Then
            For nAccountCounter = 0 To UBound(sAccountList)
                lvwAccountList.Items.Add(sAccountList(nAccountCounter))
            Next nAccountCounter
        End If

LoadAccountList_Exit:
        If Not IsNothing(sAccountList) Then
            sAccountList = Nothing
        End If

        Exit Sub

LoadAccountList_Error:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, mcModuleFileName, "LoadAccountList", "")
        Resume LoadAccountList_Exit
    End Sub

    Private Sub LoadContainerList(ByVal sReportName As String)

        On Error GoTo LoadContainerList_Error

        Dim nContainerCounter As Integer
        Dim sContainerList As Object = Nothing
        Dim nRecursiveList As Object = Nothing
        Dim oLvwItem As System.Windows.Forms.ListViewItem
        Dim sSourceFileName As String

        sSourceFileName = "EVRENOPermissionsRpt.src"

        ' The two arrays are parallel: flag i belongs to container i. A flag of exactly 1 shows
        ' "True" and any other value shows "False". For example, containers {A, B} with flags {1,
        ' 0} give the rows A/True and B/False.
        If ReportFunctions.GetPermissionsReportContainerList(CurrentPath(sSourceFileName), sReportName, sContainerList, nRecursiveList) Then
            For nContainerCounter = 0 To UBound(sContainerList)
                oLvwItem = lvwContainerList.Items.Add(sContainerList(nContainerCounter))

                If nRecursiveList(nContainerCounter) = 1 Then
                    oLvwItem.SubItems.Add("True")
                Else
                    oLvwItem.SubItems.Add("False")
                End If
            Next nContainerCounter
        End If

LoadContainerList_Exit:
        If Not IsNothing(sContainerList) Then
            sContainerList = Nothing
        End If

        Exit Sub

LoadContainerList_Error:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, mcModuleFileName, "LoadContainerList", "")
        Resume LoadContainerList_Exit

    End Sub

    Private Sub LoadDomainInfo(ByVal sReportName As String)

        On Error GoTo LoadDomainInfo_Error

        Dim sDomainName As String
        Dim sSearchDomainName As String
        Dim nSearchOption As Short
        Dim sSourceFileName As String

        sDomainName = ""
        sSearchDomainName = ""

        ' Cleared first so that a failed lookup, an empty domain name, or an unknown option leaves
        ' the box blank rather than showing stale text.
        txtDomainInfo.Text = String.Empty

        sSourceFileName = "EVRENOPermissionsRpt.src"

        ' Option 0 appends " (Full Scan)" and option 1 appends " (Restricted Scan)", while other
        ' values show nothing. For example, domain D with option 1 shows "D (Restricted Scan)".
        If ReportFunctions.GetPermissionsReportDomainScanOption(CurrentPath(sSourceFileName), sReportName, sDomainName, sSearchDomainName, nSearchOption) Then
            If Not String.IsNullOrEmpty(sDomainName) Then
                If nSearchOption = 0 Then
                    txtDomainInfo.Text = sDomainName & " (Full Scan)"
                ElseIf nSearchOption = 1 Then
                    txtDomainInfo.Text = sDomainName & " (Restricted Scan)"
                End If
            End If
        End If

LoadDomainInfo_Exit:

        Exit Sub

LoadDomainInfo_Error:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, mcModuleFileName, "LoadDomainInfo", "")
        Resume LoadDomainInfo_Exit

    End Sub

End Class
End Namespace
