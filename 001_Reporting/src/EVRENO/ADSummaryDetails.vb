' Builds an MDI child window that reports a summary of Active Directory objects: either every
' object matching an LDAP filter, or, when a member type is set, each matching group's members,
' including objects that belong to the group through their primary group. CollectData checks the
' stored connection, asks for credentials if the connection test fails, builds a DataTable whose
' columns depend on the mode, and starts a progress process. The start handler for that process
' runs CollectADSummary, which fills the table from directory searches. The filled table is then
' copied into a per-domain-controller database file by CopyDataTableToDB and bound to the grid.
' The query left in sReportQuery is what export and e-mail later run against that file. Callers
' must set the connection, host, domain, report name and path properties before the form loads and
' before CollectData runs, because both read them directly.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Imports System.Data
Imports System.DirectoryServices
Imports System.Security.Principal
Imports EVRENOManager60.Support
Imports EVRENOManager60
Imports Reporting
Imports App.Hosting

Namespace EVRENO
#Region "Class ADSummaryDetails"
Public Class ADSummaryDetails
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Module name passed to the log calls so that log entries point back to this form.
    ''' </summary>
    Private Const strModuleName As String = "ADSummaryDetails"

    ''' <summary>
    ''' Guards the Activated handler. Load resets it to False and the first activation sets it to
    ''' True, so the forced resize runs only once after loading.
    ''' </summary>
    Private blnIsActivating As Boolean
    ''' <summary>
    ''' True only while InitializeComponent runs. It lets the Resize handler skip layout while the
    ''' designer code is still creating and placing the controls.
    ''' </summary>
    Private InitializingComponent As Boolean
    ''' <summary>
    ''' Cancellation handshake flag. The collection loops clear it, call CancelProcess, and stop
    ''' only if the ProcessCancel handler has set it back to True in the meantime.
    ''' </summary>
    Private blnProcessStop As Boolean

#Region "Declarations"


#Region "Controls"
    ''' <summary>
    ''' Progress display for collection. Its ProcessStart event is where CollectADSummary actually
    ''' runs, and its ProcessCancel event feeds blnProcessStop.
    ''' </summary>
    Private WithEvents ProcessStatus As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(True)
#End Region

#Region "Variables"

    ''' <summary>
    ''' LDAP filter used by both directory searches in CollectADSummary.
    ''' </summary>
    Private sLDAPFilterString As String
    ''' <summary>
    ''' Container searched one level deep when no member type is set. It is also used in the
    ''' description line and in the group-enumeration progress text.
    ''' </summary>
    Private sADSPath As String
    ''' <summary>
    ''' Used only for the description line built in Load, where it takes priority over sADSPath.
    ''' </summary>
    Private sCanonicalPath As String
    ''' <summary>
    ''' Empty for the plain object summary. Otherwise it holds the object class whose group members
    ''' are reported, or "All" for every class. It also selects the six- or eight-column table
    ''' layout.
    ''' </summary>
    Private sGroupMemberType As String
    Private sCurrentConnectionObjectID As String
    Private sCurrentHostName As String
    Private sCurrentDomainName As String
    Private sCurrentReportName As String
    Private sCurrentReportDescription As String

    ''' <summary>
    ''' Credentials passed to every directory bind. Both are empty for the current-user connect
    ''' option; otherwise the user name has any "DOMAIN\" prefix removed.
    ''' </summary>
    Private sAUUserName As String
    Private sAUUserPassword As String
    ''' <summary>
    ''' Cache file name built from the domain controller name. The full path goes to sDBFilePath and
    ''' the bracketed table name to sDBTableName.
    ''' </summary>
    Private sDBFile As String
    Private sDBTableName As String
    Private sDBFilePath As String

    ''' <summary>
    ''' Query run by export and e-mail. CollectData resets it to a plain SELECT, and
    ''' ExportOrEmailCurrentReport may append a single ORDER BY to it.
    ''' </summary>
    Private sReportQuery As String

    ''' <summary>
    ''' Shared between CollectData, CollectADSummary and ExpandADsGroupPrimaryGroup, which add rows
    ''' to it during a run. A new table is created on every CollectData.
    ''' </summary>
    Private objTable As DataTable
#End Region

#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()
        ' Set around InitializeComponent so that Resize events raised while the designer code runs
        ' do not reposition half-built controls.
        InitializingComponent = True
        InitializeComponent()
        InitializingComponent = False
        ' The form opens as a child of the main MDI form, and the main form is shown so the child
        ' has a visible parent.
        MdiParent = My.Forms.MainForm
        My.Forms.MainForm.Show()
    End Sub
#End Region

#Region "Properties"

    Public Property LDAPFilterString() As String
        Get
            LDAPFilterString = sLDAPFilterString
        End Get
        Set(ByVal Value As String)
            sLDAPFilterString = Value
        End Set
    End Property

    Public Property ADSPath() As String
        Get
            ADSPath = sADSPath
        End Get
        Set(ByVal Value As String)
            sADSPath = Value
        End Set
    End Property

    Public Property CanonicalPath() As String
        Get
            CanonicalPath = sCanonicalPath
        End Get
        Set(ByVal Value As String)
            sCanonicalPath = Value
        End Set
    End Property

    Public Property GroupMemberType() As String
        Get
            GroupMemberType = sGroupMemberType
        End Get
        Set(ByVal Value As String)
            sGroupMemberType = Value
        End Set
    End Property

    Public Property CurrentConnectionObjectID() As String
        Get
            CurrentConnectionObjectID = sCurrentConnectionObjectID
        End Get
        Set(ByVal Value As String)
            sCurrentConnectionObjectID = Value
        End Set
    End Property


    Public Property CurrentHostName() As String
        Get
            CurrentHostName = sCurrentHostName
        End Get
        Set(ByVal Value As String)
            sCurrentHostName = Value
        End Set
    End Property


    Public Property CurrentDomainName() As String
        Get
            CurrentDomainName = sCurrentDomainName
        End Get
        Set(ByVal Value As String)
            sCurrentDomainName = Value
        End Set
    End Property


    Public Property CurrentReportName() As String
        Get
            CurrentReportName = sCurrentReportName
        End Get
        Set(ByVal Value As String)
            ' Null or empty values are ignored, so the previous report name is kept; with no
            ' earlier name the field stays Nothing.
            If Not String.IsNullOrEmpty(Value) Then
                sCurrentReportName = Value
            End If
        End Set
    End Property

    Public ReadOnly Property WindowType() As Short
        Get
            WindowType = 6
        End Get
    End Property


    ''' <summary>
    ''' Constant values. This window never reports a domain node as selected and always reports a
    ''' report node, which InvalidateMDIToolBar uses to enable refresh, export and paste.
    ''' </summary>
    Public ReadOnly Property IsDomainSelected() As Boolean
        Get
            IsDomainSelected = False
        End Get
    End Property

    Public ReadOnly Property IsReportNodeSelected() As Boolean
        Get
            IsReportNodeSelected = True
        End Get
    End Property

    Public Property CurrentReportDescription() As String
        Get
            CurrentReportDescription = sCurrentReportDescription
        End Get
        Set(ByVal Value As String)
            sCurrentReportDescription = Value
        End Set
    End Property
#End Region

#Region "Form Events"

#Region "Form Activate"
    Private Sub ADSummaryDetails_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated

        ' Load sets the flag to False and nothing else clears it, so only the first activation
        ' after loading gets here.
        If blnIsActivating = False Then
            blnIsActivating = True

            Me.Refresh()

            ' Runs the layout once the form is visible, because resizes raised during
            ' initialization were skipped.
            ADSummaryDetails_Resize(Me, New System.EventArgs())

        End If

    End Sub
#End Region

#Region "ToolStrip1 Item Click"
    ''' <summary>
    ''' Buttons are told apart by the Name of the clicked ToolStripItem. A name that matches no case
    ''' below only refreshes the form.
    ''' </summary>
    Private Sub ToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles export.Click, preview.Click, refreshdata.Click, email.Click
        Dim strActionName As String
        Dim btnButtonClick As ToolStripItem
        btnButtonClick = CType(sender, ToolStripItem)

        Me.Refresh()
        strActionName = btnButtonClick.Name
        Select Case strActionName
            Case "refreshdata"
                ' Collects again from the directory and rebuilds both the cache table and the
                ' grid.
                CollectData(True)

            Case "export"
                ' Passes the lower-case name "export"; the comparison inside ignores case, so it
                ' matches "Export".
                ExportOrEmailCurrentReport(btnButtonClick.Name)

            Case "email"
                ExportOrEmailCurrentReport(btnButtonClick.Name)
        End Select

    End Sub
#End Region

#Region "Export and Mail Data"
    ''' <summary>
    ''' Prepares the cache query and hands it either to the export viewer or to the e-mail dialog,
    ''' together with the cache file path, report name, domain and host. Before CollectData has
    ''' built a query, only a log entry is written.
    ''' </summary>
    Public Sub ExportOrEmailCurrentReport(ByVal strAction As String)
        Dim strSortColumn As String

        Me.Refresh()
        strSortColumn = ""
        If Not String.IsNullOrEmpty(sReportQuery) Then
            ' Once an ORDER BY has been appended it stays in sReportQuery until CollectData
            ' rebuilds the query, so later exports keep the first sort.
            If sReportQuery.Contains("ORDER BY") = False AndAlso sReportQuery.Contains("order by") = False Then

                ' The sort column is the cache column matching the grid's current sort header
                ' text. With no sort the query orders by "Object Name".
                If (Not IsNothing(grdReportData.SortedColumn)) Then
                    strSortColumn = grdReportData.SortedColumn.HeaderText.Trim
                    ' Grid headers come from the DataTable column names, and two of them differ
                    ' from the cache columns. For example, sorting by "Objecft GUID" gives "SELECT
                    ' * FROM [tblDomainSummaryDetails] ORDER BY [Object GUID]".
                    If strSortColumn = "Objecft GUID" Then strSortColumn = "Object GUID"
                    If strSortColumn = "Fully Qualified Domain Name" Then strSortColumn = "Fully qualified domain name of object"
                    sReportQuery = sReportQuery & Space(1) & "ORDER BY [" & strSortColumn & "]"
                Else
                    sReportQuery = sReportQuery & Space(1) & "ORDER BY [" & "Object Name" & "]"
                End If
            End If
        End If

        If Not String.IsNullOrEmpty(sReportQuery) Then
            ' String.Compare with True ignores case. The e-mail branch also passes the grid's row
            ' count and the report name box text.
            If String.Compare(strAction, "Export", True) = 0 Then
                ' Export
                ReportFunctions.ShowExportViewer(sReportQuery, ReportConstants.ExportOrViewAction.ShowExportDialog, sDBFilePath, sCurrentReportName, sCurrentDomainName & "(" & sCurrentHostName & ")", txtObjectName.Text, False)

            ElseIf String.Compare(strAction, "email", True) = 0 Then
                ' Email
                ReportFunctions.ShowNewEmailDialog(ReportNameBox.Text, sCurrentDomainName & "(" & sCurrentHostName & ")", sReportQuery, sDBFilePath, True, False, grdReportData.Rows.Count)
            End If

        Else
            StartupHelpers.WriteToLog(strModuleName, "ExportOrEmailCurrentReport", "Unable to Export/E-mail Report. ExportQuery is empty for RS", 0, "", "")
        End If
    End Sub
#End Region

#Region "Clear Collection"
    ''' <summary>
    ''' Empties a VB Collection by removing index 1 again and again, since Collection indexes start
    ''' at 1. It then clears the caller's variable through ByRef. A Nothing argument returns at
    ''' once.
    ''' </summary>
    Private Sub ClearCollection(ByRef colItems As Collection)
        If colItems Is Nothing Then Exit Sub

        Do While colItems.Count > 0
            colItems.Remove(1)
        Loop
        colItems = Nothing
    End Sub
#End Region

#Region "Form UnLoad"
    ''' <summary>
    ''' Undoes Load's increment of the shared open-window count. When the count reaches zero,
    ''' InvalidateMDIToolBar disables the main menu items. Errors are logged and swallowed so
    ''' closing always finishes.
    ''' </summary>
    Private Sub ADSummaryDetails_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            Cursor.Current = Cursors.WaitCursor
            ' Status text shown on the main form's status bar during cleanup and cleared once it
            ' is done.
            My.Forms.MainForm.sbrMain.Items("msg").Text = "Performing cleanup..."
            ReportConstants.giActiveWindowsCount = ReportConstants.giActiveWindowsCount - 1
            Me.InvalidateMDIToolBar(False)

            My.Forms.MainForm.sbrMain.Items("msg").Text = String.Empty

            Cursor.Current = Cursors.Default
        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmQuickReports", "FormClosed", "")
        End Try
    End Sub

#End Region

#Region "Form Load"
    Private Sub ADSummaryDetails_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        blnIsActivating = False

        ' Fixed starting size. The grid and description frame are laid out later by the Resize
        ' handler.
        Me.Size = New System.Drawing.Size(750, 365)
        ' The grid shares the main form's context menu; ShowPopupMenu adjusts that menu's items
        ' before showing it.
        grdReportData.ContextMenuStrip = My.Forms.MainForm.mnuContextMenuGrid

        ' Shared count of open report windows, paired with the decrement in FormClosed and read by
        ' InvalidateMDIToolBar.
        ReportConstants.giActiveWindowsCount = ReportConstants.giActiveWindowsCount + 1

        ReportFunctions.SetToolBarButtonsImage(tbrReport, My.Forms.MainForm.img16by16)
        ReportNameBox.Text = CurrentReportName
        txtServerName.Text = CurrentHostName


        ' Description priority is canonical path, then ADS path, then domain. For example,
        ' description "Users" with canonical path "DomainA/Sales" shows "Users in
        ' 'DomainA/Sales'".
        If Not String.IsNullOrEmpty(sCanonicalPath) Then
            txtObjectName.Text = CurrentReportDescription & " in '" & sCanonicalPath & "'"
        ElseIf Not String.IsNullOrEmpty(sADSPath) Then
            txtObjectName.Text = CurrentReportDescription & " in '" & sADSPath & "'"
        Else
            txtObjectName.Text = CurrentReportDescription & " in '" & sCurrentDomainName & "' domain"
        End If
    End Sub
#End Region

#Region "Form Resize"
    Private Sub ADSummaryDetails_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize

        ' Skips layout while InitializeComponent is running, because the tab and grid sizes are
        ' not final yet.
        If InitializingComponent = True Then Exit Sub

        With grdReportData

            ' The grid sits 5 px inside the tab's top-left corner and is 7 px smaller each way.
            ' For example, a tab 600 wide gives a grid 593 wide.
            .Left = tabReportTabs.Left + 5
            .Top = tabReportTabs.Top + 5
            .Width = tabReportTabs.Width - 7
            .Height = tabReportTabs.Height - 7

            ' The row count decides where the description frame goes: over the tab's display area
            ' behind the grid, or exactly over the grid, where ShowHideReportData shows "[No Data
            ' Available]".
            If .RowCount > 0 Then
                'to display the tabrectangle inside description fram when data present.
                FraDescription.Top = tabReportTabs.Top + tabReportTabs.DisplayRectangle.Top
                FraDescription.Height = tabReportTabs.DisplayRectangle.Height
                FraDescription.Left = tabReportTabs.DisplayRectangle.Left
                FraDescription.Width = tabReportTabs.DisplayRectangle.Width
                lblDescription.Width = tabReportTabs.DisplayRectangle.Width
                .BringToFront()
            Else
                'to display the fraDescription as same of grid when there is no data.
                FraDescription.Top = grdReportData.Top
                FraDescription.Height = grdReportData.Height
                FraDescription.Left = grdReportData.Left
                FraDescription.Width = grdReportData.Width
                lblDescription.Width = grdReportData.Width
            End If
        End With

    End Sub
#End Region

#End Region

#Region "Form Functions"

#Region "Collect Data"

    Public ReadOnly Property ReportType() As Short
        Get
            ReportType = Common.ReportTypeEnum.ReportTypeObjectBasedADSummary
        End Get
    End Property

    ''' <summary>
    ''' Runs one collection. It checks the connection and reads its properties, picks the cache file
    ''' and table, fills objTable through the progress process, writes the table to the cache, binds
    ''' it to the grid and finally updates both toolbars. blnRefresh is not read.
    ''' </summary>
    Public Sub CollectData(Optional ByVal blnRefresh As Boolean = True)
        Dim objCon As ReportPropertyStore
        Dim bRes As Boolean
        Dim strMessage As String
        Dim sConnectionObjID As String
        Dim sDCName As String
        Dim sDomainName As String
        Dim sDNSDomainName As String
        Dim objConnection As ReportInfo

        Try
            objCon = Nothing
            strMessage = ""
            objConnection = Nothing

            Me.InvalidateMDIToolBar(False)

            Me.InvalidateToolBar(False)

            Cursor.Current = Cursors.WaitCursor

            sDomainName = CurrentDomainName
            sConnectionObjID = CurrentConnectionObjectID

            Me.lblDescription.Text = String.Empty

            FraDescription.BringToFront()
            FraDescription.Refresh()
            ' Both a domain name and a connection id are required. Without them nothing is
            ' collected, but the toolbars are still refreshed below.
            If Not String.IsNullOrEmpty(sDomainName) And Not String.IsNullOrEmpty(sConnectionObjID) Then
                If ReportConstants.gobjConnectionMGR.GetConnectionObject(sConnectionObjID, objCon) = True Then

                    ' Only a connection marked as not connected is tested. A failed test opens
                    ' ConnectAsForm on this same connection object. LoginCanceled, cleared just
                    ' before, then tells whether the user gave up, in which case the method
                    ' returns early.
                    If objCon.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionStatus) = ConnectionManager.ConnectionStatus.ConMGRConnectionStatusNotConnected Then
                        bRes = ReportFunctions.TestConnection(objCon)
                        If bRes = False Then
                            objCon.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled, False)
                            My.Forms.ConnectAsForm.gUserContextInfoEx = objCon
                            My.Forms.ConnectAsForm.ShowDialog()
                            ' Setting the My.Forms instance to Nothing disposes it, so the next
                            ' access creates a fresh dialog.
                            My.Forms.ConnectAsForm = Nothing
                            Me.Refresh()
                            If objCon.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled) = True Then
                                Me.InvalidateMDIToolBar(False)
                                Me.InvalidateToolBar(False)
                                Cursor.Current = Cursors.Default
                                Exit Sub
                            Else
                                bRes = True
                            End If
                        End If
                    End If

                    ' The DC name decides the cache file name. When the DNS domain name is empty,
                    ' it is looked up with GetDNSNameEx and stored back on the connection so later
                    ' runs reuse it.
                    sDCName = objCon.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
                    sDomainName = objCon.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)
                    sDNSDomainName = objCon.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName)
                    If String.IsNullOrEmpty(sDNSDomainName) Then
                        sDNSDomainName = ReportFunctions.GetDNSNameEx(objCon, False)
                        If Not String.IsNullOrEmpty(sDNSDomainName) Then
                            objCon.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, sDNSDomainName)
                        End If
                    End If

                    ' With the current-user option, empty credentials are passed to the directory
                    ' calls instead of stored ones.
                    If objCon.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption) = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser Then
                        sAUUserName = ""
                        sAUUserPassword = ""
                    Else
                        sAUUserName = objCon.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
                        sAUUserName = Mid(sAUUserName, InStr(sAUUserName, "\") + 1)

                        sAUUserPassword = objCon.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword)
                    End If

                    'Delete all columns before populating dataset
                    'Gets rid of the error columns after a relationship change
                    grdReportData.DataSource = Nothing
                    grdReportData.Columns.Clear()

                    ' One cache file per domain controller: DC "dc01" gives
                    ' "dc01-evreno-SummaryDetails.ark".
                    sDBFile = sDCName & "-evreno-SummaryDetails.ark"

                    ' CheckDB succeeds if the file exists or was just created with its tables.
                    ' Only then is sDBFilePath updated; otherwise it keeps the path from an
                    ' earlier run.
                    If CheckDB(Common.CurrentPath(sDBFile)) Then
                        sDBFilePath = Common.CurrentPath(sDBFile)
                    End If


                    ' The report name picks the cache table. Names not listed in GetTableName give
                    ' Nothing.
                    sDBTableName = GetTableName(sCurrentReportName)
                    objTable = New DataTable

                    ' The column layout depends on sGroupMemberType and must exist before any rows
                    ' are added, since rows are added by position.
                    CreateADReportDBTable(objTable)

                    ' The process name must match the case in ProcessStatus_ProcessStart, because
                    ' that handler is where CollectADSummary fills objTable.
                    ProcessStatus.StartProcess(Me, "Collect AD Summary Details", Nothing)
                    Me.lblDescription.Text = "Generating report..."
                    FraDescription.Visible = True
                    FraDescription.BringToFront()
                    FraDescription.Refresh()

                    If objTable IsNot Nothing Then
                        ' The cache is written after collection. The query is then reset to a
                        ' plain SELECT, which drops any ORDER BY added by an earlier export.
                        Call CopyDataTableToDB(sDBFilePath, sDBTableName, objTable)
                        sReportQuery = "SELECT * FROM " & sDBTableName
                        grdReportData.DataSource = objTable     ' Points to data bound control
                        If grdReportData.RowCount > 0 Then
                            ' The last column fills the remaining grid width. This is only done
                            ' when there are rows.
                            grdReportData.Columns(grdReportData.ColumnCount - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                        End If
                        objTable.Dispose()
                    End If


                    FraDescription.Visible = False
                    ' Shows either the grid or the "[No Data Available]" message, depending on the
                    ' bound row count.
                    ShowHideReportData()
                End If
            End If
            Me.InvalidateMDIToolBar(False)
            Me.InvalidateToolBar(False)
            objCon = Nothing
            Cursor.Current = Cursors.Default
            Exit Sub

        Catch ex As Exception
            ' Exceptions are logged with their message and the method exits.
            StartupHelpers.WriteToLog(Err.Number, ex.Message, strModuleName, "Collect Data", "")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Searches the directory and adds one row per object, or one row per group member, to
    ''' objTable. Because of On Error Resume Next, a failing statement is skipped and the single
    ''' Return is still reached, so the result is always True. Failures show up as empty values or
    ''' missing rows rather than as exceptions.
    ''' </summary>
    Private Function CollectADSummary() As Boolean
        On Error Resume Next

        Dim dtModifiedDate As Date
        Dim dtCreatedDate As Date
        Dim objRootDSE As DirectoryEntry = Nothing
        Dim objDirSearcher As DirectorySearcher = Nothing

        Dim strRootDSEPath As String
        Dim strObjectName As String
        Dim strNameContext As String = String.Empty

        Dim objSearchScope As System.DirectoryServices.SearchScope
        Dim dirResults As SearchResultCollection
        Dim intSearchResultLoopOuter As Integer
        Dim lngTotalSearchResultOuter As System.Int64

        Dim strCanonicalName As String
        Dim strObjectGUID As String
        Dim strObjectSID As String

        strRootDSEPath = sADSPath
        objSearchScope = DirectoryServices.SearchScope.Subtree

        ' In member mode sADSPath is ignored and the search starts at the domain root. A plain
        ' summary with no path does the same.
        If Not String.IsNullOrEmpty(sGroupMemberType) Then
            strRootDSEPath = ""
        End If
        If String.IsNullOrEmpty(strRootDSEPath) Then

            strRootDSEPath = "LDAP://" & sCurrentHostName & "/rootDSE"
            If Common.OpenDirectoryEntryObject(strRootDSEPath, Me.sAUUserName, Me.sAUUserPassword, AuthenticationTypes.Secure, objRootDSE) = True Then
                strNameContext = objRootDSE.Properties("defaultNamingContext").Item(0).ToString
                If String.IsNullOrEmpty(strNameContext) = False Then
                    strRootDSEPath = "LDAP://" & sCurrentHostName & "/" & strNameContext
                    objRootDSE.Close()
                    objRootDSE.Dispose()
                End If
            End If
            objSearchScope = DirectoryServices.SearchScope.Subtree
        Else
            ' An explicit container path is bound on the same host and searched one level down, so
            ' only its direct children are listed.
            strRootDSEPath = "LDAP://" & sCurrentHostName & "/" & strRootDSEPath
            ' Select only one level for non-domain container object
            objSearchScope = DirectoryServices.SearchScope.OneLevel
        End If

        Dim guidID As Guid
        Dim arrInfo() As Object
        Dim arrByte() As Byte

        Dim sidValue() As Byte
        Dim ObjInfoArr() As Object
        Dim objObject As Object
        Dim sid As SecurityIdentifier
        Dim sMemberDN As String
        Dim objallObj As Object
        Dim sMemberName As String = ""
        Dim sMemberClass As String = ""
        Dim sMemberCN As String = ""
        Dim nCounter As Long = 1
        Dim nTotalCount As Long
        Dim nTimeBiasInMinutes As Long
        Dim nDaylightBiasInMinutes As Long

        ' Binds the chosen search root with the same credentials. If the bind fails, no rows are
        ' added.
        If Common.OpenDirectoryEntryObject(strRootDSEPath, Me.sAUUserName, Me.sAUUserPassword, AuthenticationTypes.Secure, objRootDSE) = True Then

            ' Get All Members
            If String.IsNullOrEmpty(sGroupMemberType) Then
                ' Query all the objects matching the filter within the current domain in search scope
                ' Set the search options
                If Common.OpenDirectorySearcher(objRootDSE, objSearchScope, New String() {"distinguishedName", "canonicalname", "name", "cn", "ADsPath", "ObjectGUID", "ObjectSID", "whenCreated", "whenChanged"}, Me.sLDAPFilterString, objDirSearcher) = True Then

                    dirResults = objDirSearcher.FindAll
                    lngTotalSearchResultOuter = dirResults.Count
                    ' Time zone biases are fetched once per run, and only when there are results
                    ' to convert.
                    If lngTotalSearchResultOuter > 0 Then
                        ' AD Timezone Info
                        RetriveTimeZoneInfo(nTimeBiasInMinutes, nDaylightBiasInMinutes)

                        ' Display summary of objects found in search
                        For intSearchResultLoopOuter = 0 To lngTotalSearchResultOuter - 1
                            ' CancelProcess may raise ProcessCancel, whose handler sets
                            ' blnProcessStop. If the flag is still False afterwards, the loop
                            ' carries on with the next result.
                            If ProcessStatus.IsCancelRequested Then
                                ' Ask user if (s)he wants to cancel
                                Me.blnProcessStop = False
                                ProcessStatus.CancelProcess()
                                If Me.blnProcessStop Then
                                    Exit For
                                End If
                            End If
                            Err.Clear()
                            strObjectName = String.Empty
                            ' If cn is missing, the error is caught by Resume Next and recorded in
                            ' Err, and the name falls back to the name attribute.
                            strObjectName = CStr(dirResults(intSearchResultLoopOuter).Properties.Item("cn")(0))
                            If Err.Number <> 0 Then
                                strObjectName = CStr(dirResults(intSearchResultLoopOuter).Properties.Item("name")(0))
                            End If

                            ' Percent done counts the current result. For example, the 3rd of 4
                            ' results shows 75.
                            ProcessStatus.OnProcessStatusUpdate("Processing: " & strObjectName, ((intSearchResultLoopOuter + 1) / lngTotalSearchResultOuter) * 100)

                            strCanonicalName = String.Empty
                            ' Uses the canonical name when present, otherwise the distinguished
                            ' name.
                            If dirResults(intSearchResultLoopOuter).Properties.Contains("canonicalname") Then
                                strCanonicalName = CStr(dirResults(intSearchResultLoopOuter).Properties.Item("canonicalname")(0))
                            Else
                                strCanonicalName = CStr(dirResults(intSearchResultLoopOuter).Properties.Item("distinguishedName")(0))
                            End If

                            strObjectGUID = String.Empty
                            If dirResults(intSearchResultLoopOuter).Properties.Contains("ObjectGUID") Then
                                ' The GUID value is copied into a 16-element Object array and then
                                ' into a Byte array so that Guid can be built from its bytes.
                                ReDim arrByte(15)
                                ReDim arrInfo(15)
                                dirResults(intSearchResultLoopOuter).Properties.Item("ObjectGUID")(0).CopyTo(arrInfo, 0)
                                arrInfo.CopyTo(arrByte, 0)
                                guidID = New Guid(arrByte)
                                ' When the attribute comes back as a string, the GUID is parsed
                                ' from that string instead.
                                If TypeOf dirResults(intSearchResultLoopOuter).Properties.Item("ObjectGUID")(0) Is String Then guidID = New Guid(CStr(dirResults(intSearchResultLoopOuter).Properties.Item("ObjectGUID")(0)))
                                strObjectGUID = guidID.ToString
                            End If

                            strObjectSID = String.Empty
                            If dirResults(intSearchResultLoopOuter).Properties.Contains("ObjectSID") Then
                                objObject = dirResults(intSearchResultLoopOuter).Properties.Item("ObjectSID")(0)
                                ' The SID bytes are copied into a 28-element buffer and parsed
                                ' from offset 0. A string-form value replaces that result.
                                ReDim sidValue(27)
                                ReDim ObjInfoArr(27)
                                dirResults(intSearchResultLoopOuter).Properties.Item("ObjectSID")(0).CopyTo(ObjInfoArr, 0)
                                ObjInfoArr.CopyTo(sidValue, 0)
                                sid = New SecurityIdentifier(sidValue, 0)
                                If TypeOf objObject Is String Then sid = New SecurityIdentifier(CStr(objObject))
                                strObjectSID = sid.ToString
                            End If

                            ' 1601-01-01 marks a missing date. It is never shifted and becomes an
                            ' empty cell when the row is added.
                            dtCreatedDate = #1/1/1601#
                            If dirResults(intSearchResultLoopOuter).Properties.Contains("whenCreated") Then
                                dtCreatedDate = CDate(dirResults(intSearchResultLoopOuter).Properties.Item("whenCreated")(0))
                                ' A string-form value is parsed from its first 14 characters as
                                ' yyyyMMddHHmmss in the invariant culture, which drops any
                                ' fraction or zone suffix.
                                If TypeOf dirResults(intSearchResultLoopOuter).Properties.Item("whenCreated")(0) Is String Then dtCreatedDate = Date.ParseExact(CStr(dirResults(intSearchResultLoopOuter).Properties.Item("whenCreated")(0)).Substring(0, 14), "yyyyMMddHHmmss", Globalization.CultureInfo.InvariantCulture)
                                If dtCreatedDate <> #1/1/1601# Then
                                    ' Example with Bias 330 and DaylightBias 0: a whenCreated of
                                    ' 10:00 becomes 15:30. The daylight bias is only added for
                                    ' dates in daylight time. The
                                    ' 1601-01-01 sentinel is left unshifted so it can still be
                                    ' recognised as "no date".
                                    dtCreatedDate = DateAdd(DateInterval.Minute, nTimeBiasInMinutes, dtCreatedDate)
                                    ' The daylight check uses this machine's time zone on the
                                    ' already shifted value.
                                    If TimeZone.CurrentTimeZone.IsDaylightSavingTime(dtCreatedDate) Then dtCreatedDate = DateAdd(DateInterval.Minute, nDaylightBiasInMinutes, dtCreatedDate)
                                End If
                            End If

                            ' whenChanged follows the same sentinel, parsing and bias rules as
                            ' whenCreated.
                            dtModifiedDate = #1/1/1601#
                            If dirResults(intSearchResultLoopOuter).Properties.Contains("whenChanged") Then
                                dtModifiedDate = CDate(dirResults(intSearchResultLoopOuter).Properties.Item("whenChanged")(0))
                                If TypeOf dirResults(intSearchResultLoopOuter).Properties.Item("whenChanged")(0) Is String Then dtModifiedDate = Date.ParseExact(CStr(dirResults(intSearchResultLoopOuter).Properties.Item("whenChanged")(0)).Substring(0, 14), "yyyyMMddHHmmss", Globalization.CultureInfo.InvariantCulture)
                                If dtModifiedDate <> #1/1/1601# Then
                                    dtModifiedDate = DateAdd(DateInterval.Minute, nTimeBiasInMinutes, dtModifiedDate)
                                    If TimeZone.CurrentTimeZone.IsDaylightSavingTime(dtModifiedDate) Then dtModifiedDate = DateAdd(DateInterval.Minute, nDaylightBiasInMinutes, dtModifiedDate)
                                End If
                            End If

                            ' The six values follow the order of the table's columns. IIf turns
                            ' the sentinel date into Nothing, so the cell gets the column's
                            ' default instead.
                            objTable.Rows.Add(strObjectName, strCanonicalName, strObjectGUID, strObjectSID, IIf(dtCreatedDate <> #1/1/1601#, dtCreatedDate, Nothing), IIf(dtModifiedDate <> #1/1/1601#, dtModifiedDate, Nothing))
                        Next intSearchResultLoopOuter
                    End If
                    ' Frees the search results and the searcher before the root entry is disposed
                    ' below.
                    dirResults.Dispose()
                    objDirSearcher.Dispose()
                End If
                ' Group Members
            Else
                ' Member mode: each group matching the filter is expanded into one row per member.
                Call ProcessStatus.OnProcessStatusUpdate("Enumerating '" & sADSPath & "' members")
                ' This search also loads member and primaryGroupToken, which the member expansion
                ' needs.
                If Common.OpenDirectorySearcher(objRootDSE, objSearchScope, New String() {"name", "cn", "distinguishedName", "canonicalname", "member", "primaryGroupToken", "ObjectGUID", "ObjectSID", "whenCreated", "whenChanged"}, sLDAPFilterString, objDirSearcher) = True Then
                    ' Loads primaryGroupToken into the property cache of the root entry before
                    ' searching.
                    objRootDSE.RefreshCache(New String() {"primaryGroupToken"})
                    dirResults = objDirSearcher.FindAll

                    lngTotalSearchResultOuter = dirResults.Count

                    If lngTotalSearchResultOuter > 0 Then

                        RetriveTimeZoneInfo(nTimeBiasInMinutes, nDaylightBiasInMinutes)

                        ' Display summary of objects found in search
                        For intSearchResultLoopOuter = 0 To lngTotalSearchResultOuter - 1
                            If ProcessStatus.IsCancelRequested Then
                                ' Ask user if (s)he wants to cancel
                                Me.blnProcessStop = False
                                ProcessStatus.CancelProcess()
                                If Me.blnProcessStop Then
                                    Exit For
                                End If
                            End If

                            Err.Clear()
                            strObjectName = String.Empty
                            ' Uses ToString instead of CStr, but has the same fallback from cn to
                            ' name as the plain summary.
                            strObjectName = dirResults(intSearchResultLoopOuter).Properties.Item("cn")(0).ToString
                            If Err.Number <> 0 Then
                                strObjectName = dirResults(intSearchResultLoopOuter).Properties.Item("name")(0).ToString
                            End If

                            strCanonicalName = String.Empty
                            If dirResults(intSearchResultLoopOuter).Properties.Contains("canonicalname") Then
                                strCanonicalName = dirResults(intSearchResultLoopOuter).Properties.Item("canonicalname")(0).ToString
                            Else
                                strCanonicalName = dirResults(intSearchResultLoopOuter).Properties.Item("distinguishedName")(0).ToString
                            End If

                            strObjectGUID = String.Empty
                            If dirResults(intSearchResultLoopOuter).Properties.Contains("ObjectGUID") Then
                                ReDim arrByte(15)
                                ReDim arrInfo(15)

                                dirResults(intSearchResultLoopOuter).Properties.Item("ObjectGUID")(0).CopyTo(arrInfo, 0)
                                arrInfo.CopyTo(arrByte, 0)

                                guidID = New Guid(arrByte)
                                If TypeOf dirResults(intSearchResultLoopOuter).Properties.Item("ObjectGUID")(0) Is String Then guidID = New Guid(CStr(dirResults(intSearchResultLoopOuter).Properties.Item("ObjectGUID")(0)))
                                strObjectGUID = guidID.ToString
                            End If

                            strObjectSID = String.Empty
                            If dirResults(intSearchResultLoopOuter).Properties.Contains("ObjectSID") Then
                                objObject = dirResults(intSearchResultLoopOuter).Properties.Item("ObjectSID")(0)
                                ReDim sidValue(27)
                                ReDim ObjInfoArr(27)

                                dirResults(intSearchResultLoopOuter).Properties.Item("ObjectSID")(0).CopyTo(ObjInfoArr, 0)
                                ObjInfoArr.CopyTo(sidValue, 0)
                                sid = New SecurityIdentifier(sidValue, 0)
                                If TypeOf objObject Is String Then sid = New SecurityIdentifier(CStr(objObject))
                                strObjectSID = sid.ToString
                            End If

                            dtCreatedDate = #1/1/1601#
                            If dirResults(intSearchResultLoopOuter).Properties.Contains("whenCreated") Then
                                dtCreatedDate = CDate(dirResults(intSearchResultLoopOuter).Properties.Item("whenCreated")(0))
                                If TypeOf dirResults(intSearchResultLoopOuter).Properties.Item("whenCreated")(0) Is String Then dtCreatedDate = Date.ParseExact(CStr(dirResults(intSearchResultLoopOuter).Properties.Item("whenCreated")(0)).Substring(0, 14), "yyyyMMddHHmmss", Globalization.CultureInfo.InvariantCulture)
                                If dtCreatedDate <> #1/1/1601# Then
                                    dtCreatedDate = DateAdd(DateInterval.Minute, nTimeBiasInMinutes, dtCreatedDate)
                                    If TimeZone.CurrentTimeZone.IsDaylightSavingTime(dtCreatedDate) Then dtCreatedDate = DateAdd(DateInterval.Minute, nDaylightBiasInMinutes, dtCreatedDate)
                                End If
                            End If

                            dtModifiedDate = #1/1/1601#
                            If dirResults(intSearchResultLoopOuter).Properties.Contains("whenChanged") Then
                                dtModifiedDate = CDate(dirResults(intSearchResultLoopOuter).Properties.Item("whenChanged")(0))
                                If TypeOf dirResults(intSearchResultLoopOuter).Properties.Item("whenChanged")(0) Is String Then dtModifiedDate = Date.ParseExact(CStr(dirResults(intSearchResultLoopOuter).Properties.Item("whenChanged")(0)).Substring(0, 14), "yyyyMMddHHmmss", Globalization.CultureInfo.InvariantCulture)
                                If dtModifiedDate <> #1/1/1601# Then
                                    dtModifiedDate = DateAdd(DateInterval.Minute, nTimeBiasInMinutes, dtModifiedDate)
                                    If TimeZone.CurrentTimeZone.IsDaylightSavingTime(dtModifiedDate) Then dtModifiedDate = DateAdd(DateInterval.Minute, nDaylightBiasInMinutes, dtModifiedDate)
                                End If
                            End If

                            ' Direct members come from the member attribute. Groups without that
                            ' attribute skip straight to the primary-group expansion.
                            If dirResults(intSearchResultLoopOuter).Properties.Contains("member") Then
                                sMemberClass = ""
                                sMemberName = ""
                                sMemberCN = ""
                                nCounter = 1

                                ' Progress restarts for each group. The counter is shown before it
                                ' is incremented, so the first of 8 members shows 12.5.
                                nTotalCount = dirResults(intSearchResultLoopOuter).Properties.Item("member").Count
                                For Each sMemberDN In dirResults(intSearchResultLoopOuter).Properties.Item("member")
                                    ' Each member DN is bound on the current host to read its
                                    ' Class. GetInfoEx then loads the name attributes that the Get
                                    ' calls below read.
                                    If ReportFunctions.ADsOpenObjectEx("LDAP://" & sCurrentHostName & "/" & sMemberDN, Me.sAUUserName, Me.sAUUserPassword, objallObj) = True Then
                                        sMemberClass = objallObj.Class
                                        objallObj.GetInfoEx(New Object() {"cn", "name", "canonicalName", "distinguishedname"}, 0)
                                        Err.Clear()
                                        sMemberCN = ""
                                        sMemberCN = objallObj.Get("cn")

                                        If Err.Number <> 0 Then
                                            sMemberCN = objallObj.Get("name")
                                        End If
                                        ProcessStatus.OnProcessStatusUpdate("Processing: " & sMemberCN, (nCounter / nTotalCount) * 100)
                                        nCounter = nCounter + 1
                                        Err.Clear()
                                        sMemberName = ""
                                        sMemberName = objallObj.Get("canonicalname")
                                        If Err.Number <> 0 Then
                                            sMemberName = objallObj.Get("distinguishedname")
                                        End If
                                        ' Class matching ignores case. A member type of "All"
                                        ' accepts every class.
                                        If String.Compare(sMemberClass, sGroupMemberType, True) = 0 Then
                                            ' Eight values: the group's six columns repeated on
                                            ' every member row, then the member's CN and its
                                            ' canonical name or DN.
                                            objTable.Rows.Add(strObjectName, strCanonicalName, strObjectGUID, strObjectSID, _
                                                                 IIf(dtCreatedDate <> #1/1/1601#, dtCreatedDate, Nothing), _
                                                                 IIf(dtModifiedDate <> #1/1/1601#, dtModifiedDate, Nothing), _
                                                                 sMemberCN, sMemberName)

                                        Else
                                            If String.Compare(sGroupMemberType, "All", True) = 0 Then
                                                objTable.Rows.Add(strObjectName, strCanonicalName, strObjectGUID, strObjectSID, _
                                                                 IIf(dtCreatedDate <> #1/1/1601#, dtCreatedDate, Nothing), _
                                                                 IIf(dtModifiedDate <> #1/1/1601#, dtModifiedDate, Nothing), _
                                                                 sMemberCN, sMemberName)
                                            End If
                                        End If
                                        objallObj.Dispose()
                                    End If
                                Next
                                ' Called in both branches, so every group also gets the members
                                ' that belong to it through their primary group rather than
                                ' through member. The token is converted with CInt.
                                ExpandADsGroupPrimaryGroup(objRootDSE, CInt(dirResults(intSearchResultLoopOuter).Properties("primaryGroupToken")(0).ToString), strObjectName, strCanonicalName, strObjectGUID, strObjectSID, dtCreatedDate, dtModifiedDate)
                            Else
                                ExpandADsGroupPrimaryGroup(objRootDSE, CInt(dirResults(intSearchResultLoopOuter).Properties("primaryGroupToken")(0).ToString), strObjectName, strCanonicalName, strObjectGUID, strObjectSID, dtCreatedDate, dtModifiedDate)
                            End If

                        Next intSearchResultLoopOuter
                    End If
                    dirResults.Dispose()
                    objDirSearcher.Dispose()
                End If
            End If
            objRootDSE.Dispose()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Searches below objGroup for objects whose primaryGroupID equals nPrimGroup. Each match whose
    ''' class passes the member-type filter becomes a row repeating the group's six columns. Like
    ''' its caller, it runs under On Error Resume Next.
    ''' </summary>
    Private Sub ExpandADsGroupPrimaryGroup(ByRef objGroup As DirectoryEntry, ByVal nPrimGroup As Integer, ByVal sObjName As String, ByVal strCanonicalName As String, ByVal strObjectGUID As String, ByVal strObjectSID As String, ByVal dtCreatedDate As Date, ByVal dtModifiedDate As Date)
        On Error Resume Next

        Dim objDirSearcher As DirectorySearcher

        Dim sLDAPFilter As String
        Dim objallObj As Object
        Dim nCounter As Long = 1
        Dim nTotalCount As Long
        Dim sPGroupClass As String
        Dim sPGroupName As String
        Dim sPGroupCanonicalName As String

        ' For example, token 1234 gives the filter "(primaryGroupID=1234)". The default
        ' DirectorySearcher scope, subtree, is used.
        sLDAPFilter = "(primaryGroupID=" & nPrimGroup & ")"
        Dim objPrimaryGroupResults As System.DirectoryServices.SearchResultCollection
        Dim objPrimaryGroupResult As System.DirectoryServices.SearchResult

        ' Query all the objects matching the filter within the current domain in search scope
        objDirSearcher = New System.DirectoryServices.DirectorySearcher(objGroup)

        ' Set the search options
        With objDirSearcher
            With .PropertiesToLoad
                .AddRange(New String() {"cn", "name", "AdsPath", "canonicalname", "distinguishedname"})
            End With
            ' A non-zero PageSize turns on paged results, so more objects than a single server
            ' page can be returned.
            .PageSize = 1000
            .Filter = sLDAPFilter
        End With

        objPrimaryGroupResults = objDirSearcher.FindAll
        ' The counter starts at 0 and is incremented before use, so the first update shows 1 of
        ' the total.
        nCounter = 0
        nTotalCount = objPrimaryGroupResults.Count
        For Each objPrimaryGroupResult In objPrimaryGroupResults
            ' Display summary of objects found in search
            nCounter = nCounter + 1
            ' Each result is bound through its AdsPath only to read the object's class.
            If ReportFunctions.ADsOpenObjectEx(objPrimaryGroupResult.Properties("AdsPath")(0).ToString, Me.sAUUserName, Me.sAUUserPassword, objallObj) = True Then
                sPGroupClass = objallObj.Class
                Err.Clear()
                sPGroupName = ""
                sPGroupName = objPrimaryGroupResult.Properties.Item("cn")(0)
                If Err.Number <> 0 Then
                    sPGroupName = objPrimaryGroupResult.Properties.Item("name")(0)
                End If
                ProcessStatus.OnProcessStatusUpdate("Processing: " & sPGroupName, (nCounter / nTotalCount) * 100)
                Err.Clear()
                sPGroupCanonicalName = ""
                sPGroupCanonicalName = objPrimaryGroupResult.Properties("canonicalname")(0)
                If Err.Number <> 0 Then
                    sPGroupCanonicalName = objPrimaryGroupResult.Properties("distinguishedname")(0)
                End If

                ' Same rules as for direct members: a case-insensitive class match, or "All".
                If String.Compare(sPGroupClass, sGroupMemberType, True) = 0 Then
                    objTable.Rows.Add(sObjName, strCanonicalName, strObjectGUID, strObjectSID, _
                                      IIf(dtCreatedDate <> #1/1/1601#, dtCreatedDate, Nothing), _
                                      IIf(dtModifiedDate <> #1/1/1601#, dtModifiedDate, Nothing), _
                                      sPGroupName, sPGroupCanonicalName)
                Else
                    If String.Compare(sGroupMemberType, "All", True) = 0 Then
                        objTable.Rows.Add(sObjName, strCanonicalName, strObjectGUID, strObjectSID, _
                                          IIf(dtCreatedDate <> #1/1/1601#, dtCreatedDate, Nothing), _
                                          IIf(dtModifiedDate <> #1/1/1601#, dtModifiedDate, Nothing), _
                                          sPGroupName, sPGroupCanonicalName)
                    End If
                End If

                objallObj.Dispose()
            End If
        Next
        objPrimaryGroupResults.Dispose()
        objDirSearcher.Dispose()
        objPrimaryGroupResults = Nothing
    End Sub

#End Region

#Region "Create DB"
    ''' <summary>
    ''' The column order matters because CopyDataTableToDB copies by position. These column names
    ''' also become the grid headers that ExportOrEmailCurrentReport maps to cache columns.
    ''' </summary>
    Private Sub CreateADReportDBTable(ByRef dt As DataTable)
        dt.Columns.Clear()

        If String.IsNullOrEmpty(sGroupMemberType) Then
            dt.Columns.Add("Object Name", System.Type.GetType("System.String"))
            dt.Columns.Add("Fully Qualified Domain Name", System.Type.GetType("System.String"))
            dt.Columns.Add("Objecft GUID", System.Type.GetType("System.String"))
            dt.Columns.Add("Object SID", System.Type.GetType("System.String"))
            dt.Columns.Add("Created", System.Type.GetType("System.DateTime"))
            dt.Columns.Add("Modified", System.Type.GetType("System.DateTime"))
        Else
            dt.Columns.Add("Object Name", System.Type.GetType("System.String"))
            dt.Columns.Add("Fully Qualified Domain Name", System.Type.GetType("System.String"))
            dt.Columns.Add("Objecft GUID", System.Type.GetType("System.String"))
            dt.Columns.Add("Object SID", System.Type.GetType("System.String"))
            dt.Columns.Add("Created", System.Type.GetType("System.DateTime"))
            dt.Columns.Add("Modified", System.Type.GetType("System.DateTime"))
            dt.Columns.Add("Member Name", System.Type.GetType("System.String"))
            dt.Columns.Add("Member FQDN", System.Type.GetType("System.String"))
        End If
    End Sub

    ''' <summary>
    ''' Returns True if the file already exists, without checking its tables. If the file is
    ''' missing, it creates it with all five report tables and returns True only when that fully
    ''' succeeds.
    ''' </summary>
    Public Function CheckDB(ByVal strDBName As String) As Boolean
        Dim blnResult As Boolean
        Dim objConn As Object = Nothing

        Try
            blnResult = True
            ' Dir with these attribute flags also finds read-only, hidden and system files. An
            ' empty result means the file is not there.
            If Len(Trim(Dir(strDBName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System))) = 0 Then
                blnResult = False
                If ReportFunctions.CreateMDB(strDBName) Then
                    If ReportFunctions.OpenConnection(objConn, strDBName) Then
                        ' Every table has the same six columns; only the group-members table adds
                        ' Member Name and Member FQDN, matching the eight-column DataTable layout.
                        objConn.execute("Create table [tblDomainSummaryDetails] ([Object Name] Text(255), [Fully qualified domain name of object] Text(255),[Object GUID] Text(255), [Object SID] Text(255), [Created] Date, [Modified] Date )", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                        objConn.execute("Create table [tblOUSummaryDetails] ([Object Name] Text(255), [Fully qualified domain name of object] Text(255),[Object GUID] Text(255), [Object SID] Text(255), [Created] Date, [Modified] Date )", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                        objConn.execute("Create table [tblGroupSummaryDetails] ([Object Name] Text(255), [Fully qualified domain name of object] Text(255),[Object GUID] Text(255), [Object SID] Text(255), [Created] Date, [Modified] Date )", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                        objConn.execute("Create table [tblComputerSummaryDetails] ([Object Name] Text(255), [Fully qualified domain name of object] Text(255),[Object GUID] Text(255), [Object SID] Text(255), [Created] Date, [Modified] Date )", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                        objConn.execute("Create table [tblGroupMembersSummaryDetails] ([Object Name] Text(255), [Fully qualified domain name of object] Text(255),[Object GUID] Text(255), [Object SID] Text(255), [Created] Date, [Modified] Date, [Member Name] Text(255), [Member FQDN] Text(255))", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                        blnResult = True
                    End If
                End If
            End If
        Catch ex As Exception
            blnResult = False
        Finally
            If Not objConn Is Nothing Then
                ReportFunctions.CloseConnection(objConn)
            End If
            ' The connection is closed whenever it was opened, and the result is set on every
            ' path, including after an exception.
            CheckDB = blnResult
        End Try
    End Function

    ''' <summary>
    ''' Matches the report name exactly. With no Option Compare, the comparison is binary and
    ''' case-sensitive. Any other name leaves the result as Nothing.
    ''' </summary>
    Public Function GetTableName(ByVal strReportName As Object) As String
        Select Case strReportName
            Case "Domain - General Summary"
                GetTableName = "[tblDomainSummaryDetails]"
            Case "Computer Accounts - General Summary"
                GetTableName = "[tblComputerSummaryDetails]"
            Case "Organizational Units - General Summary"
                GetTableName = "[tblOUSummaryDetails]"
            Case "Groups - General Summary"
                GetTableName = "[tblGroupSummaryDetails]"
            Case "Groups - Members Summary"
                GetTableName = "[tblGroupMembersSummaryDetails]"
        End Select
    End Function

    ''' <summary>
    ''' Clears and refills the cache table from dTable. No return value is assigned, so it returns
    ''' Nothing. Errors are logged and the connection and recordset are still closed.
    ''' </summary>
    Public Function CopyDataTableToDB(ByVal strDBName As String, ByVal strTableName As String, ByVal dTable As DataTable) As Object
        Dim intRow As Integer
        Dim objConn As Object = Nothing
        Dim rsData As Object = Nothing
        Dim strSQL As String = ""
        intRow = 0

        Try
            If ReportFunctions.OpenConnection(objConn, strDBName) Then
                ' The table is passed to ReportFunctions.Zap before any insert, so the rows below
                ' are the table's whole new content.
                ReportFunctions.Zap(strTableName, strDBName, "")
                rsData = CreateObject("ADODB.Recordset")
                ' The condition 1=2 matches no rows. This opens an empty recordset that only
                ' serves to add new rows.
                strSQL = "Select * from " & strTableName & " where 1=2"
                ' In ADO constants, 0 is a forward-only cursor and 2 is pessimistic locking.
                rsData.Open(strSQL, objConn, 0, 2)
                If rsData.State Then
                    If Not dTable Is Nothing AndAlso dTable.Rows.Count > 0 Then
                        For intRow = 0 To dTable.Rows.Count - 1
                            ' Eight columns means the group-members layout; any other count writes
                            ' only the first six values.
                            If dTable.Columns.Count = 8 Then
                                rsData.AddNew()
                                rsData("Object Name") = dTable.Rows(intRow).ItemArray(0)
                                rsData("Fully qualified domain name of object") = dTable.Rows(intRow).ItemArray(1)
                                rsData("Object GUID") = dTable.Rows(intRow).ItemArray(2)
                                rsData("Object SID") = dTable.Rows(intRow).ItemArray(3)
                                rsData("Created") = dTable.Rows(intRow).ItemArray(4)
                                rsData("Modified") = dTable.Rows(intRow).ItemArray(5)
                                rsData("Member Name") = dTable.Rows(intRow).ItemArray(6)
                                rsData("Member FQDN") = dTable.Rows(intRow).ItemArray(7)
                                rsData.Update()
                            Else
                                rsData.AddNew()
                                rsData("Object Name") = dTable.Rows(intRow).ItemArray(0)
                                rsData("Fully qualified domain name of object") = dTable.Rows(intRow).ItemArray(1)
                                rsData("Object GUID") = dTable.Rows(intRow).ItemArray(2)
                                rsData("Object SID") = dTable.Rows(intRow).ItemArray(3)
                                rsData("Created") = dTable.Rows(intRow).ItemArray(4)
                                rsData("Modified") = dTable.Rows(intRow).ItemArray(5)
                                rsData.Update()
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog(strModuleName, "CopyDataTableContentstoMDB", ex.Message, 0, "", "")
        Finally
            ' A non-zero State means the recordset is still open and must be closed before the
            ' connection.
            If rsData IsNot Nothing AndAlso rsData.state Then
                rsData.Close()
            End If
            If Not objConn Is Nothing Then
                ReportFunctions.CloseConnection(objConn)
            End If
            strSQL = ""
        End Try
    End Function
#End Region

#End Region

#Region "ToolbarButtonEnableProperty"
    ''' <summary>
    ''' Enables the window's own toolbar from the grid's row count, or disables everything when
    ''' asked. The find box background follows its enabled state.
    ''' </summary>
    Public Sub InvalidateToolBar(Optional ByRef blnDisableAllButtons As Boolean = False)
        Dim blnSelectedNode As Boolean
        If blnDisableAllButtons Then
            Me.refreshdata.Enabled = False
            Me.preview.Enabled = False
            Me.export.Enabled = False
            Me.email.Enabled = False
            Me.FindValueBox.Enabled = False
            Me.FindButtonItem.Enabled = False
            Me.FindLabelItem.Enabled = False
        Else
            blnSelectedNode = True
            ' RowCount is never negative, so refresh stays enabled whenever the buttons are not
            ' all being disabled.
            Me.refreshdata.Enabled = (grdReportData.RowCount >= 0) And blnSelectedNode
            Me.preview.Enabled = (grdReportData.RowCount >= 1) And blnSelectedNode
            ' Export and e-mail follow preview, so all three need at least one row.
            Me.export.Enabled = (preview.Enabled)
            Me.email.Enabled = (export.Enabled)
            Me.FindValueBox.Enabled = (grdReportData.RowCount >= 1) And blnSelectedNode
            Me.FindButtonItem.Enabled = (grdReportData.RowCount >= 1) And blnSelectedNode
            Me.FindLabelItem.Enabled = (grdReportData.RowCount >= 1) And blnSelectedNode
        End If

        ' A disabled find box gets the control background color so that it looks inactive.
        If FindValueBox.Enabled = True Then
            FindValueBox.BackColor = System.Drawing.SystemColors.Window
        Else
            FindValueBox.BackColor = System.Drawing.SystemColors.Control
        End If
    End Sub

    ''' <summary>
    ''' Updates the main form's menu for this window. Errors are skipped because of On Error Resume
    ''' Next.
    ''' </summary>
    Public Sub InvalidateMDIToolBar(ByRef blnDisableAllButtons As Boolean)
        On Error Resume Next

        Dim blnSelectedNode As Boolean
        Dim blnCanRefresh As Boolean
        Dim blnHasRows As Boolean

        With My.Forms.MainForm
            ' With no report windows open, or when asked, all six items are turned off.
            If ReportConstants.giActiveWindowsCount = 0 Or blnDisableAllButtons Then
                .mnuFileConnectAs.Enabled = False
                .mnuFileNewWindow.Enabled = False
                .mnuViewRefreshData.Enabled = False
                .ExitMenuItem.Enabled = False
                .mnuFileExport.Enabled = False
                .PasteMenuItem.Enabled = False
            Else
                blnCanRefresh = grdReportData.RowCount >= 0
                blnHasRows = grdReportData.RowCount >= 1
                ' New window, connect-as and exit are always disabled while this window drives the
                ' menu.
                .mnuFileNewWindow.Enabled = False
                blnSelectedNode = IsReportNodeSelected
                .mnuFileConnectAs.Enabled = False
                .ExitMenuItem.Enabled = False
                .mnuViewRefreshData.Enabled = blnCanRefresh And blnSelectedNode
                .mnuFileExport.Enabled = blnHasRows And blnSelectedNode
                .PasteMenuItem.Enabled = blnHasRows And blnSelectedNode
            End If
        End With
    End Sub

#End Region

#Region "Show Hide Report Data"
    ''' <summary>
    ''' Shows the grid when it has rows. Otherwise it shows the description frame with "[No Data
    ''' Available]" in exactly the grid's place and hides the grid.
    ''' </summary>
    Private Sub ShowHideReportData()

        ' Redraw is frozen while controls are moved and released with 0 at the end. Any new exit
        ' path in between must also release it.
        Call ReportConstants.LockWindowUpdate(Me.Handle.ToInt32)

        lblDescription.Text = Nothing

        ' Fixed offset of the message inside the frame.
        lblDescription.Top = 21
        If grdReportData.RowCount > 0 Then
            grdReportData.Visible = True
            grdReportData.BringToFront()
        Else
            lblDescription.Text = "[No Data Available]"
            FraDescription.Visible = True
            FraDescription.Top = grdReportData.Top
            FraDescription.Height = grdReportData.Height
            FraDescription.Left = grdReportData.Left
            FraDescription.Width = grdReportData.Width
            grdReportData.Visible = False
            FraDescription.BringToFront()
        End If

        Call ReportConstants.LockWindowUpdate(0)

    End Sub
#End Region


#Region "Cancel Process"
    ''' <summary>
    ''' Completes the cancellation handshake: the collection loops see True and leave.
    ''' </summary>
    Private Sub ProcessStatus_ProcessCancel(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessCancelEventArgs) Handles ProcessStatus.ProcessCancel
        Me.blnProcessStop = True
    End Sub
#End Region

#Region "ProcessStart"
    Private Sub ProcessStatus_ProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles ProcessStatus.ProcessStart
        Select Case e.ProcessName
            Case "Collect AD Summary Details"
                ' The progress setup is queued through BeginInvoke on the form's thread, and
                ' CollectADSummary then runs inside this handler.
                Me.BeginInvoke(New MethodInvoker(AddressOf ProcessStatusStart))
                CollectADSummary()
        End Select
    End Sub

    ''' <summary>
    ''' Turns on cancelling and a determinate progress bar, and shows which report and domain are
    ''' being collected.
    ''' </summary>
    Private Sub ProcessStatusStart()
        ProcessStatus.CanCancel = True
        ProcessStatus.MarqueeStyle = False
        ProcessStatus.ShowProgressBar = True
        ProcessStatus.OnProcessStatusUpdate("Collecting '" & sCurrentReportName & "' report for '" & sCurrentDomainName & "'")
    End Sub
#End Region

#Region "Retrive Timezone Info"
    ''' <summary>
    ''' Reads Bias and DaylightBias from WMI Win32_TimeZone on the local machine, because the scope
    ''' has no server name. No result value is assigned, so it returns False.
    ''' </summary>
    Private Function RetriveTimeZoneInfo(ByRef nTimeBiasInMinutes As Long, ByRef nDayLightBiasInMinutes As Long) As Boolean

        Dim blnResult As Boolean = False

        Dim objManagement As New Management.ManagementObject()
        Dim objQuery As New Management.SelectQuery("Select * from Win32_TimeZone")
        Dim objScope As New Management.ManagementScope("root\cimv2")
        Dim objSearcher As New Management.ManagementObjectSearcher(objScope, objQuery)
        ' Connect runs before the Try, so a failure here is not logged by this function. In
        ' CollectADSummary the error is skipped and the biases stay 0.
        objScope.Connect()

        Dim strProcessorInfo As New List(Of String)
        Dim objADTable As New DataTable

        Try
            ' Run query
            For Each objManagement In objSearcher.Get
                ' If several instances come back, the last one wins. With none, the caller's
                ' values stay unchanged.
                nTimeBiasInMinutes = CLng(objManagement("Bias"))
                nDayLightBiasInMinutes = CLng(objManagement("DaylightBias"))
            Next
        Catch ex As Exception
            StartupHelpers.WriteToLog(strModuleName, "RetriveTimeZoneInfo", ex.Message, 0, "", "")
        Finally
            objManagement.Dispose()
            objSearcher.Dispose()
            objADTable.Dispose()
        End Try

    End Function
#End Region

#Region "Resize Selected Tab"
    ''' <summary>
    ''' Keeps the grid and description frame fitted whenever the tab control changes size.
    ''' </summary>
    Private Sub tabReportTabs_Resize(sender As Object, e As System.EventArgs) Handles tabReportTabs.Resize
        Call ADSummaryDetails_Resize(Me, New System.EventArgs())
    End Sub

#End Region

#Region "Grid Events"
    ''' <summary>
    ''' Applied to the first six columns, which hold the group values repeated on every member row.
    ''' </summary>
    Private Sub grdReportData_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles grdReportData.CellPainting
        ReportFunctions.MergeSelectedRow(grdReportData, 0, e)
        ReportFunctions.MergeSelectedRow(grdReportData, 1, e)
        ReportFunctions.MergeSelectedRow(grdReportData, 2, e)
        ReportFunctions.MergeSelectedRow(grdReportData, 3, e)
        ReportFunctions.MergeSelectedRow(grdReportData, 4, e)
        ReportFunctions.MergeSelectedRow(grdReportData, 5, e)
    End Sub

    Private Sub ShowPopupMenu(ByRef SourceControl As Common.enumSourceControl, Optional ByRef objNode As System.Windows.Forms.TreeNode = Nothing, Optional ByRef X As Single = 0, Optional ByRef Y As Single = 0)
        Dim ptMenu As System.Drawing.Point

        ' Only the grid shows a menu; tree view requests are ignored.
        If SourceControl = Common.enumSourceControl.SourceControlTreeView Then Exit Sub

        If SourceControl = Common.enumSourceControl.SourceControlGrid Then
            My.Forms.MainForm.PopupGridInsightDetailsItem.Visible = False
            My.Forms.MainForm.PopupGridSeparator2.Visible = False
            My.Forms.MainForm.PopupGridInsightOptionsItem.Visible = False
            My.Forms.MainForm.PopupGridNewWindowItem.Visible = False
            My.Forms.MainForm.PopupGridSeparator1.Visible = False
            My.Forms.MainForm.PopupGridRefreshItem.Enabled = True
            My.Forms.MainForm.ViewSeparator.Visible = False
            My.Forms.MainForm.ToolsMenuItem2.Visible = False
            grdReportData.Focus()
            ' The coordinates are relative to the grid. The Apps key passes 0,0, so the menu opens
            ' at the grid's top-left corner.
            ptMenu = New System.Drawing.Point(CInt(X), CInt(Y))
            grdReportData.ContextMenuStrip.Show(grdReportData, ptMenu)
        End If
    End Sub

    Private Sub grdReportData_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdReportData.KeyUp
        ' The Apps (context menu) key opens the same menu as a right-click.
        If e.KeyCode = Keys.Apps Then
            Me.ShowPopupMenu(Common.enumSourceControl.SourceControlGrid, Nothing, 0, 0)
        End If
    End Sub

    Private Sub grdReportData_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grdReportData.MouseDown
        If e.Button = MouseButtons.Right Then
            Me.ShowPopupMenu(Common.enumSourceControl.SourceControlGrid, Nothing, e.X, e.Y)
        End If
    End Sub
#End Region

#Region "Find Data"
    ''' <summary>
    ''' Searches the grid for the trimmed text with ReportSearcher. Whitespace-only text or an empty
    ''' grid does nothing.
    ''' </summary>
    Private Sub FindButtonItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FindButtonItem.Click
        grdReportData.Focus()
        Dim objSearcher As ReportSearcher
        Dim grdData As DataGridView = grdReportData
        ' Cell colors are reset to the default before every search, including ones that end up
        ' doing nothing.
        grdData.DefaultCellStyle.BackColor = ReportConstants.CELL_DEFAULT_BACK_COLOR
        ReportFunctions.ClearGridDefaultBackColor(grdData, ReportConstants.CELL_DEFAULT_BACK_COLOR)
        Dim strFindText As String

        If Len(Trim(FindValueBox.Text)) <> 0 Then
            If grdData.RowCount >= 1 Then
                strFindText = Trim(FindValueBox.Text)
                objSearcher = New ReportSearcher
                objSearcher.FindDataInReport(grdData, strFindText)
                objSearcher = Nothing
            End If
        End If
    End Sub

    Private Sub FindValueBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FindValueBox.KeyPress
        Dim KeyAscii As Integer = AscW(e.KeyChar)
        ' Enter runs the search, then puts focus back in the box for the next query.
        If KeyAscii = 13 Then
            grdReportData.Focus()
            FindButtonItem_Click(FindButtonItem, New System.EventArgs())
            FindValueBox.Focus()
        End If
        e.KeyChar = ChrW(KeyAscii)
        ' A NUL character is marked as handled so that the text box ignores it.
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
#End Region

End Class
#End Region
End Namespace
