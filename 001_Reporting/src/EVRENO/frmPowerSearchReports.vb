Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports App.Hosting
Imports Reporting

Namespace EVRENO
''' <summary>
''' Shares state with the rest of the program through ReportConstants globals (connection manager,
''' report info manager, open window count) and through controls of My.Forms.MainForm such as
''' sbrMain, img16by16, ImgFilter and the grid context menu, so MainForm must exist whenever this
''' form is created, loaded or closed.
''' </summary>
Public Class frmPowerSearchReports

#Region "Module Level Variables"
    ''' <summary>
    ''' Used as the log source name by OnActivated and OpenCustomizeDialog; the other handlers pass
    ''' their own literal names to WriteToLog.
    ''' </summary>
    Private MODULE_NAME As String = "frmPowerSearchReports"
    ''' <summary>
    ''' Credentials kept only to be handed to the EVRENOManager60.PowerSearch constructor in
    ''' CollectData together with DCName and DomainName.
    ''' </summary>
    Private m_strUserName As String
    Private m_strPassWord As String
    Private m_strDomainName As String
    Private m_strDCName As String
    ''' <summary>
    ''' Identifies this window's entry in ReportConstants.gobjConnectionMGR; OnLoad reads the DNS
    ''' domain name property with it, saved-filter checks pass it along, and FormClosed removes the
    ''' connection by it.
    ''' </summary>
    Private m_strCurrentConnectionID As String
    Private m_blnIsPreviousConnectionConnect As Boolean
    Private m_blnIsPreviousConnectionPresent As Boolean
    ''' <summary>
    ''' False from OnLoad until the first OnActivated, so the cursor reset and forced repaint in
    ''' OnActivated happen once per window.
    ''' </summary>
    Private m_blnIsReportsLoaded As Boolean
    ''' <summary>
    ''' The permission list, ACE type list and SearchInfo below are handed unchanged to the
    ''' PowerSearch object in CollectData; this form never alters their contents.
    ''' </summary>
    Private m_arlSelectedPermissionsInfo As List(Of EVRENOManager60.Support.CategorizedPermissionClass)
    Private m_alSelectedAceTypeInfo As List(Of String)
    Private m_objFilter As Dictionary(Of String, String)
    ''' <summary>
    ''' Filled by PowerSearch.Collect in CollectData; afterwards it is the table every grid query
    ''' reads and also the key under which gobjReportInfoMGR holds the run's status and error
    ''' counts.
    ''' </summary>
    Private m_strReportTableName As String
    ''' <summary>
    ''' Full path of the report database, derived in CollectData from the report name; the grid
    ''' fill, filter validation, export and the new/edit filter checks all read it.
    ''' </summary>
    Private m_strReportDataBasePath As String
    Private m_strReportName As String
    Private m_objSearchInfoItems As EVRENOManager60.Support.SearchInfo
    Private m_dicPermissions As Dictionary(Of String, EVRENOManager60.Support.PermissonAssemblerInfo)
    Private m_strCurrentReportTitle As String
    Private m_blnIsSave As Boolean = False
    Private m_strSearchName As String = String.Empty
    Private m_strSearchDescription As String = String.Empty
    ''' <summary>
    ''' Last settings object given to WizardSettings; SearchSettingsButton_Click passes it on to
    ''' frmSearchSettings.
    ''' </summary>
    Private m_objPowerSearchSettings As EVRENOManager60.Support.PowerSearchSettings

    Private m_strReportFieldNames As String = "Select [Object Name], [Object Type], [Permission Type], [Name], [Permissions], [Type], " & _
                                               "[Inherited], [Apply To] from "
    Private m_strPrevRptTable As String = String.Empty
    Private m_strDefaultFieldListForSearch As String = "[Object Name], [Object Type], [Permission Type], [Name], [Permissions], [Type], [Inherited], " & _
                                               "[Apply To]"

    ''' <summary>
    ''' Holds the WHERE part of the query now on screen, such as " where(&lt;criteria&gt;)" from the
    ''' quick filter or the text from "where" onward of a saved filter; OpenCustomizeDialog appends
    ''' it so a column change keeps the filter, and deleting a saved filter empties it.
    ''' </summary>
    Private m_strCurrentFilterClause As String = String.Empty
    Private m_strLastFilterClause As String = String.Empty
    Private m_strPermissionType As String = String.Empty
    ''' <summary>
    ''' Created in OnLoad and released in FormClosed; CollectData sets its database and table before
    ''' it fills the field and operator combos and builds quick filter criteria.
    ''' </summary>
    Private m_objReportDataSource As ReportDataSource
    ''' <summary>
    ''' Bracketed, comma-separated list of the grid's current column headers, built by
    ''' GetReportFieldNames; the quick filter SELECT uses it so filtering keeps the visible columns.
    ''' </summary>
    Private m_strFieldNames As String
    ''' <summary>
    ''' Holds ReportFilter objects keyed by the lowercased report ID, remembering per report either
    ''' a saved filter name or a quick filter field, operator and value so CollectData can re-apply
    ''' them.
    ''' </summary>
    Private m_colReportInfoItems As Collection 'Collection of report information objects
    Private m_enumReportType As EVRENOManager60.Support.Common.ReportTypeEnum = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypePowerSearch
    ''' <summary>
    ''' Set by OpenCustomizeDialog from the dialog's result; while True, cmdApplyAdvFilter_Click
    ''' replaces the saved filter's SELECT list with m_strNewSelectedFields instead of the stored
    ''' custom view.
    ''' </summary>
    Private m_blnIsCustomized As Boolean
    Private m_strNewSelectedFields As String

    '********************** SET-GET values from the SearchSettingsForm *********************************************
    Private m_blnIsExactMatchForPermissions As Boolean
    ''' <summary>
    ''' These fields and m_blnIsExactMatchForPermissions are filled only by the WizardSettings
    ''' setter; delegation, exact match, SID, show specific and group membership also form the
    ''' suffix in GetCurrentReportID, so changing them moves the window onto different saved filters
    ''' and custom views.
    ''' </summary>
    Private m_blnIncludeSID As Boolean
    Private m_blnIsDelegationTasksSelected As Boolean
    Private m_enumAccountSelectionType As EVRENOManager60.Support.Common.AccountsSelectionEnum
    Private m_intSelectedAccountStatusFilter As Integer
    Private m_blnIncludeGroupMemberShip As Boolean
    ''' <summary>
    ''' Carries the settings' ExcludeBuiltinSecurityPrincipals value unchanged and hands it back to
    ''' PowerSearch.ExcludeBuiltinSecurityPrincipals in CollectData.
    ''' </summary>
    Private m_blnIncludeBuiltInContainers As Boolean
    Private m_intInactiveDuration As Integer
    Private m_enumInactiveDenomination As EVRENOManager60.Support.Common.DurationEnum
    Private m_blnShowSpecific As Boolean
    Private m_dicAccountsInfo As Dictionary(Of String, EVRENOManager60.Support.ContainerInfo) ' Dictionary having of accounts to be searched.
    Private m_shtPermissionAssignmentType As Short
    ''' <summary>
    ''' Backing field of CurrentReportName; shown in ReportNameBox on load and used as the report
    ''' title for export, e-mail and the settings dialog.
    ''' </summary>
    Private m_ReportName As String = String.Empty
    ''' <summary>
    ''' Despite the name, holds the full SQL of the last grid load; ExportOrEmailCurrentReport may
    ''' append an ORDER BY to it and passes it to the export and e-mail dialogs.
    ''' </summary>
    Private m_strExportReportTableName As String = String.Empty
#End Region

#Region "Class Initialization And Termination"
    ''' <summary>
    ''' The window always opens as an MDI child of the application's main form.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.MdiParent = My.Forms.MainForm

    End Sub
#End Region

#Region "Properties - Tab Types"
    ''' <summary>
    ''' An empty or Nothing value is replaced by "New search(unsaved)", so the name box, export
    ''' title and settings dialog never receive a blank name.
    ''' </summary>
    Public Property CurrentReportName() As String
        Get
            Return m_ReportName

        End Get
        Set(ByVal value As String)
            If String.IsNullOrEmpty(value) Then value = "New search(unsaved)"

            m_ReportName = value

        End Set
    End Property

    'Path of the report database
    Private Property ReportDataBasePath() As String
        Get
            Return m_strReportDataBasePath
        End Get
        Set(ByVal value As String)
            m_strReportDataBasePath = value

        End Set
    End Property
#End Region

#Region "Properties"
    ''' <summary>
    ''' The setter copies each option out of the settings object into the private fields that
    ''' CollectData, GetCurrentReportID and the field-list calls use, so it must be set before
    ''' CollectData; the value must not be Nothing because its members are read at once.
    ''' </summary>
    Public Property WizardSettings() As EVRENOManager60.Support.PowerSearchSettings
        Get
            WizardSettings = m_objPowerSearchSettings
        End Get
        Set(ByVal Value As EVRENOManager60.Support.PowerSearchSettings)
            m_objPowerSearchSettings = Value

            m_blnIsExactMatchForPermissions = m_objPowerSearchSettings.IsExactMatchForPermissions

            m_blnShowSpecific = m_objPowerSearchSettings.ShowSpecific

            m_dicAccountsInfo = m_objPowerSearchSettings.AccountsInfo

            m_shtPermissionAssignmentType = m_objPowerSearchSettings.PermissionAssignmentType
            m_strPermissionType = m_objPowerSearchSettings.SelectedPermissionType
            m_blnIncludeSID = m_objPowerSearchSettings.IncludeSID
            m_blnIsDelegationTasksSelected = m_objPowerSearchSettings.IsDelegationTasksSelected
            ' Reading through the WizardSettings getter returns m_objPowerSearchSettings, which
            ' was assigned above, so these lines read the same object as the lines before them.
            m_enumAccountSelectionType = WizardSettings.AccountSelectionType
            m_blnIncludeGroupMemberShip = WizardSettings.IncludeGroupMemberShip
            m_intSelectedAccountStatusFilter = CType(WizardSettings.AccountsStatusFilters, Integer)
            m_blnIncludeBuiltInContainers = WizardSettings.ExcludeBuiltinSecurityPrincipals
            m_intInactiveDuration = WizardSettings.InactiveDuration
            m_enumInactiveDenomination = WizardSettings.InactiveDenomination
        End Set
    End Property
    ''' <summary>
    ''' Together with PassWord, DCName and DomainName, passed straight into the PowerSearch
    ''' constructor when data is collected.
    ''' </summary>
    Public Property UserName() As String
        Get
            UserName = m_strUserName
        End Get
        Set(ByVal Value As String)
            m_strUserName = Value
        End Set
    End Property
    Public Property PassWord() As String
        Get
            PassWord = m_strPassWord
        End Get
        Set(ByVal Value As String)
            m_strPassWord = Value
        End Set
    End Property
    ''' <summary>
    ''' Must be set before the form loads, since OnLoad queries the connection manager with it and
    ''' FormClosed removes that connection.
    ''' </summary>
    Public Property CurrentConnectionID() As String
        Get
            CurrentConnectionID = m_strCurrentConnectionID
        End Get
        Set(ByVal Value As String)
            m_strCurrentConnectionID = Value
        End Set
    End Property
    ''' <summary>
    ''' Also used in the window caption set by OnLoad and in the "Domain(DC)" title given to export
    ''' and e-mail.
    ''' </summary>
    Public Property DomainName() As String
        Get
            DomainName = m_strDomainName
        End Get
        Set(ByVal Value As String)
            m_strDomainName = Value
        End Set
    End Property
    Public Property DCName() As String
        Get
            DCName = m_strDCName
        End Get
        Set(ByVal Value As String)
            m_strDCName = Value
        End Set
    End Property
    Public Property SelectedPermissionsInfo() As List(Of EVRENOManager60.Support.CategorizedPermissionClass)
        Get
            SelectedPermissionsInfo = m_arlSelectedPermissionsInfo
        End Get
        Set(ByVal Value As List(Of EVRENOManager60.Support.CategorizedPermissionClass))
            m_arlSelectedPermissionsInfo = Value
        End Set
    End Property
    Public Property SelectedAceTypeInfo() As List(Of String)
        Get
            SelectedAceTypeInfo = m_alSelectedAceTypeInfo
        End Get
        Set(ByVal Value As List(Of String))
            m_alSelectedAceTypeInfo = Value
        End Set
    End Property
    Public Property SearchInfoItems() As EVRENOManager60.Support.SearchInfo
        Get
            SearchInfoItems = m_objSearchInfoItems
        End Get
        Set(ByVal Value As EVRENOManager60.Support.SearchInfo)
            m_objSearchInfoItems = Value
        End Set
    End Property
    Public Property ObjectFilter() As Dictionary(Of String, String)
        Get
            ObjectFilter = m_objFilter
        End Get
        Set(ByVal Value As Dictionary(Of String, String))
            m_objFilter = Value
        End Set
    End Property
    Public Property PermissionInfo() As Dictionary(Of String, EVRENOManager60.Support.PermissonAssemblerInfo)
        Get
            PermissionInfo = m_dicPermissions
        End Get
        Set(ByVal Value As Dictionary(Of String, EVRENOManager60.Support.PermissonAssemblerInfo))
            m_dicPermissions = Value
        End Set
    End Property
    Public Property SearchName() As String
        Get
            SearchName = m_strSearchName
        End Get
        Set(ByVal Value As String)
            m_strSearchName = Value
        End Set
    End Property
    ''' <summary>
    ''' Passed to frmSearchSettings as its Description when the settings button is clicked.
    ''' </summary>
    Public Property SearchDescription() As String
        Get
            SearchDescription = m_strSearchDescription
        End Get
        Set(ByVal Value As String)
            m_strSearchDescription = Value
        End Set
    End Property
    Public Property IsSave() As Boolean
        Get
            IsSave = m_blnIsSave
        End Get
        Set(ByVal Value As Boolean)
            m_blnIsSave = Value
        End Set
    End Property

    Public Property IsPreviousConnectionConnect() As Boolean
        Get
            IsPreviousConnectionConnect = m_blnIsPreviousConnectionConnect
        End Get
        Set(ByVal value As Boolean)
            m_blnIsPreviousConnectionConnect = value
        End Set
    End Property
    Public Property IsPreviousConnectionPresent() As Boolean
        Get
            IsPreviousConnectionPresent = m_blnIsPreviousConnectionPresent
        End Get
        Set(ByVal value As Boolean)
            m_blnIsPreviousConnectionPresent = value
        End Set
    End Property

    'Property Holds the reportID along with search criteria.
    Private ReadOnly Property CurrentReportIDWithSearchCriteria() As String
        Get
            ' Recomputed on every read, so it reflects the flags set by the latest WizardSettings
            ' assignment.
            Return GetCurrentReportID()
        End Get
    End Property
#End Region

#Region "Events"
    ''' <summary>
    ''' On the first activation after load, restores the default cursor, marks the reports as loaded
    ''' and forces a repaint with pending messages processed so the window draws fully; later
    ''' activations skip the block.
    ''' </summary>
    Protected Overrides Sub OnActivated(ByVal e As EventArgs)
        MyBase.OnActivated(e)
        Try
            If m_blnIsReportsLoaded = False Then
                Cursor.Current = Cursors.Default
                m_blnIsReportsLoaded = True
                Me.Refresh()
                Application.DoEvents()

            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog(MODULE_NAME, "onActivated", ex.Message, 0, "", "")
        End Try
    End Sub

#Region "Form Load Methods"
    ''' <summary>
    ''' Releases this window's share of global state: drops the data source, removes its connection,
    ''' empties the remembered filters and decrements the open window count before refreshing the
    ''' main menus.
    ''' </summary>
    Private Sub frmPowerSearchReports_FormClosed(ByVal Sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            m_objReportDataSource = Nothing

            Cursor.Current = Cursors.WaitCursor
            My.Forms.MainForm.sbrMain.Items.Item("msg").Text = "Performing cleanup..."

            'REMOVE CONNECTION OBJECTS FROM MEMORY
            ReportConstants.gobjConnectionMGR.RemoveConnection(Me.CurrentConnectionID)

            'Clean up memory taken by the Report Info collection
            Call CleanupReportInfoCollection(m_colReportInfoItems)
            'Deduct
            ReportConstants.giActiveWindowsCount = ReportConstants.giActiveWindowsCount - 1
            ' Runs after the decrement so that, when this was the last open report window, the
            ' count is zero and the main menu items are disabled.
            Call Me.InvalidateMDIToolBar(False)

            'Clear sbrStatusBar messages
            My.Forms.MainForm.sbrMain.Items.Item("msg").Text = String.Empty
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmPowerSearchReports", "FormClosed", "")
        End Try
    End Sub
    ''' <summary>
    ''' Sets up icons, toolbar images and status labels, starts with an empty hidden grid and
    ''' disabled filter controls, and counts the window as open; data is not collected here but in
    ''' CollectData.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)

        MyBase.OnLoad(e)

        Dim Reportpicture As Bitmap 'Graphic for report window imagelist
        Dim strProviderPropertyValue As String
        m_blnIsReportsLoaded = False
        ' Fixed starting size of the child window, in pixels.
        Me.Size = New Size(750, 365)
        Reportpicture = CType(My.Forms.MainForm.img16by16.Images.Item("reportwindow"), Bitmap)
        Me.Icon = ReportFunctions.IconFromBitmap(Reportpicture)
        grdReportData.ContextMenuStrip = My.Forms.MainForm.mnuContextMenuGrid

        ReportNameBox.Text = CurrentReportName
        Me.Text = "Power Search" & " - " & m_strDomainName

        ' Balanced by the decrement in FormClosed; InvalidateMDIToolBar treats a count of zero as
        ' no open report windows.
        ReportConstants.giActiveWindowsCount = ReportConstants.giActiveWindowsCount + 1

        'Set toolbar images
        ReportToolStrip.ImageList = My.Forms.MainForm.img16by16

        Me.Refreshdata.ImageKey = "Refreshdata"
        Me.Export.ImageKey = "export"
        Me.Preview.ImageKey = "preview"
        Me.Email.ImageKey = "email"


        'Use Image List to display corresponding images to each Toolbar.
        tbrAdvFilter.ImageList = My.Forms.MainForm.ImgFilter

        Me.newfilter.ImageKey = "newfilter"
        Me.editfilter.ImageKey = "editfilter"
        Me.deletefilter.ImageKey = "deletefilter"
        'Do not make the grid visible at first
        grdReportData.Visible = False

        'Clear the label fields
        lblReportTimeStamp.Text = String.Empty
        lblReportStatus.Text = String.Empty
        lblReportFilterStatus.Text = String.Empty

        lblReportStatus.Cursor = Cursors.Default

        'Set the sbrStatusBar label dimensions
        lblReportFilterStatus.Height = VB6.TwipsToPixelsY(225)
        lblReportStatus.Height = VB6.TwipsToPixelsY(225)
        lblReportTimeStamp.Height = VB6.TwipsToPixelsY(225)
        ' The three status labels share one OLE system colour value so they read as one status
        ' strip.
        lblReportTimeStamp.BackColor = ColorTranslator.FromOle(&H80000018)
        lblReportStatus.BackColor = ColorTranslator.FromOle(&H80000018)
        lblReportFilterStatus.BackColor = ColorTranslator.FromOle(&H80000018)
        lblReportStatus.Cursor = Cursors.Default

        'Set a ImageList object to the Toolbar 
        Call ReportFunctions.SetToolBarButtonsImage(tbrAdvFilter, My.Forms.MainForm.ImgFilter)

        'TAKE CARE OF THE GRID 
        'MAKE SURE THAT THE GRID DOESN'T HAVE ANY COLUMNS AND RECORDS ASSIGNED 
        'TO IT DURING RUN-TIME
        grdReportData.Columns.Clear()
        ' Columns are cleared at design-time state so FillDGridEx builds them from the query
        ' later.
        grdReportData.ColumnCount = 0
        'Set Tool tip for txtvalue
        Me.ToolTipHelper.SetToolTip(txtValue, "Example 1: *Servers Example 2: AD?User*")

        ' With no rows yet, passing True still leaves every quick filter control disabled, and the
        ' advanced filter controls follow because DisableAdvFilterControls reads cboField.Enabled.
        Call DisableQuickFilterControls(True)

        Call DisableAdvFilterControls(True)
        Me.InvalidateToolBar(False)


        ' Must exist before CollectData, which sets its database and table and loads the combos
        ' through it.
        m_objReportDataSource = New ReportDataSource

        If m_colReportInfoItems Is Nothing Then m_colReportInfoItems = New Collection

        strProviderPropertyValue = ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, m_strCurrentConnectionID)
        ' Standard licences hide the E-mail button; InvalidateToolBar separately enables it only
        ' under the Advanced licence.
        If StartupHelpers.gLicenseTypeValue = EVRENOManager60.Support.Common.LicenseTypeEnum.LicenseTypeStandard Then
            Me.Email.Visible = False
        Else
            Me.Email.Visible = True
        End If

    End Sub
#End Region

#Region "Show Grid"
    ''' <summary>
    ''' Chooses between the grid and the "[No Data Available]" panel: with at least one row the grid
    ''' and filter frame are brought forward, with none the description panel is sized over the
    ''' grid's area and shown instead; the report information strip is shown in both cases.
    ''' </summary>
    Private Sub ShowGrid()
        'SHOW THE GRID (TAKE CARE OF THE LOCKWINDOWUPDATE FOR ALL THIS)
        ReportConstants.LockWindowUpdate(Me.Handle.ToInt32)
        lblDescription.Text = ""
        lblDescription.Top = 21

        'UPDATE THE GRID WITH DATA ONLY IF IT HAS ANY ROWS , ELSE CENTER THE 
        'DESCRIPTION LABEL AND SHOW THAT ALONE


        If Not (Me.grdReportData.RowCount < 1) Then
            ' Bringing fraFilter forward after the grid keeps the filter frame above it when they
            ' overlap.
            Me.grdReportData.Visible = True
            Me.grdReportData.BringToFront()
            Me.fraFilter.BringToFront()
            'Show the report information panel
            Me.ReportInfoLayout.Visible = True
            Me.ReportInfoLayout.BringToFront()

        Else
            ' Copies the grid's bounds so the message occupies exactly the space the grid would
            ' use.
            lblDescription.Text = "[No Data Available]"
            Me.fraDescriptionPanel.Top = Me.grdReportData.Top
            Me.fraDescriptionPanel.Height = Me.grdReportData.Height
            Me.fraDescriptionPanel.Left = Me.grdReportData.Left
            Me.fraDescriptionPanel.Width = Me.grdReportData.Width
            'Show the report information panel
            Me.ReportInfoLayout.Visible = True
            Me.ReportInfoLayout.BringToFront()

            grdReportData.Visible = False
            Me.fraDescriptionPanel.BringToFront()

        End If

        ' Passing 0 lifts the redraw lock taken at the start so the window repaints once with the
        ' final layout.
        ReportConstants.LockWindowUpdate(0)
    End Sub
#End Region

#Region "Collect Data"


    ''' <summary>
    ''' Runs the search and rebuilds the whole view: resets filters if the advanced panel is hidden,
    ''' disables controls, collects into the report database, fills the grid with the default or
    ''' customised query, reloads both filter combos, re-enables controls, validates any remembered
    ''' filter and lets SetCaptions re-apply it. blnRefreshData and blnDefaultRefresh go straight to
    ''' PowerSearch.Collect; the Refresh button and filter deletion call it with True and False.
    ''' </summary>
    Public Function CollectData(Optional ByRef blnRefreshData As Boolean = False, Optional ByVal blnDefaultRefresh As Boolean = False) As Boolean
        Cursor.Current = Cursors.Default

        Dim blnIsSavedFilterApplicable As Boolean
        Dim blnIsFilterValid As Boolean
        Dim blnIsport As Boolean
        Dim blnIsReportNameFound As Boolean
        Dim shtFieldSelectedIndex As Short
        Dim shtOperatorSelectedIndex As Short
        Dim lngErrorCount As Long
        Dim objPowerSearch As EVRENOManager60.PowerSearch
        Dim objReportInfo As ReportFilter = Nothing
        Dim ltmErrorItem As ReportInfo
        Dim strReportTitle As String
        Dim strCustomViewList As String
        Dim strDefaultQuery As String
        Dim strQuickFilterCondition As String
        Dim strReportID As String
        Dim strReportName As String
        Dim Selectedfilter As String = ""
        strQuickFilterCondition = ""
        ltmErrorItem = Nothing
        strCustomViewList = String.Empty
        Dim strCustomizedFields As String = String.Empty

        'If the Advanced Filter panel is not used, then remove the previously executed filters
        If Not AdvancedFilterPanel.Visible Then Call CleanupReportInfoCollection(m_colReportInfoItems)
        ' When AdvancedFilterPanel is hidden the line above empties the remembered filters and
        ' sets the field to Nothing, so a new empty collection is made here; when the panel is
        ' visible the remembered ReportFilter entries survive and are re-applied later through
        ' SetCaptions.
        If m_colReportInfoItems Is Nothing Then m_colReportInfoItems = New Collection

        'INVALIDATE THE MDI TOOLBAR SO THAT ALL ITS BUTTONS ARE IN A
        'STATE OF [DISTURBANCE]
        Call Me.InvalidateMDIToolBar(True)
        ' The menus, customise caption, report toolbar and both filter sections are all put into
        ' their disabled state while the search runs; the matching enabling calls come after the
        ' grid is filled.
        Call Me.SetCustomized(False)
        Call Me.InvalidateToolBar(True)

        Call DisableQuickFilterControls(False)

        Call DisableAdvFilterControls(False)

        ' The strReportName passed here is then used both for the report database path and as the
        ' PowerSearch report name.
        blnIsReportNameFound = ReportFunctions.GetReportNameForPowerSearch(strReportName, DCName)

        'Clear the Description Label and Show the DescriptionPanel.
        Me.lblDescription.Text = String.Empty
        Me.fraDescriptionPanel.Visible = True
        Me.fraDescriptionPanel.BringToFront()
        Me.fraDescriptionPanel.Refresh()
        ReportDataBasePath = EVRENOManager60.Support.Common.CurrentPath(strReportName)
        ' Every search option is copied onto a fresh PowerSearch object; the base ReportID
        ' "psearch" matches the prefix GetCurrentReportID adds its flag suffixes to.
        objPowerSearch = New EVRENOManager60.PowerSearch(DCName, DomainName, UserName, PassWord)
        objPowerSearch.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
        objPowerSearch.AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")
        objPowerSearch.ReportName = strReportName
        objPowerSearch.SelectedAceType = SelectedAceTypeInfo
        objPowerSearch.SelectedPermissions = SelectedPermissionsInfo
        objPowerSearch.SearchInfo = SearchInfoItems
        objPowerSearch.ReportID = "psearch"
        objPowerSearch.AccountSelectionType = m_enumAccountSelectionType
        objPowerSearch.AccountsFilter = m_intSelectedAccountStatusFilter
        objPowerSearch.IncludeGroupMembership = m_blnIncludeGroupMemberShip
        ' Receives the value held in m_blnIncludeBuiltInContainers, which the WizardSettings
        ' setter took from ExcludeBuiltinSecurityPrincipals.
        objPowerSearch.ExcludeBuiltinSecurityPrincipals = m_blnIncludeBuiltInContainers
        objPowerSearch.InactiveAccountDuration = m_intInactiveDuration
        objPowerSearch.InactiveAccountDenomination = m_enumInactiveDenomination

        objPowerSearch.AccountsInfo = m_dicAccountsInfo
        objPowerSearch.PermissionAssignment = m_shtPermissionAssignmentType
        objPowerSearch.IsExactMatchForPermissions = m_blnIsExactMatchForPermissions
        'Purpose : For the report to collect all selected objects instead of uptill ObjectLevel. 
        objPowerSearch.ShowSpecific = m_blnShowSpecific
        'PermissionType as selected in the Search Settings
        objPowerSearch.PermissionType = m_strPermissionType
        'IncludeSID as selected in the Advanced Options.
        objPowerSearch.IncludeSID = m_blnIncludeSID
        ' Collects into the report database; strReportTitle and m_strReportTableName are read
        ' afterwards as the title and table of this run, and the window handle is passed along as
        ' an integer.
        objPowerSearch.Collect(strReportTitle, m_strReportTableName, CInt(Me.Handle), blnRefreshData, False, blnDefaultRefresh)
        ' The default SELECT for the chosen permission type; it is kept for the grid fill and may
        ' have its field list swapped for a custom view below.
        strDefaultQuery = objPowerSearch.DefaultQuery(m_strPermissionType)
        objPowerSearch = Nothing

        'FIND OUT HOW MANY RECORDS HAVE FALLEN INTO THE ERROR TABLE DURING A POWER SEARCH
        lngErrorCount = ReportFunctions.GetReportCollectionErrorRecordCount("tblError", EVRENOManager60.Support.Common.CurrentPath(m_strReportDataBasePath), m_strDCName, m_strDomainName, m_strReportTableName)

        ' Records the run's status under the table name, passing the error count for both error
        ' counters, so SetCaptions and lblReportStatus_Click can later find it with
        ' m_strReportTableName.
        Call ReportFunctions.UpdateReportInfoObject(DCName, DomainName, m_strReportTableName, _
                                                   EVRENOManager60.Support.Common.CurrentPath(m_strReportDataBasePath), strReportTitle, _
                                                   CInt(lngErrorCount), CInt(lngErrorCount), m_strReportTableName, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypePowerSearch, Nothing)

        'Check the Error Tables if any errors have taken place during the power search for many items
        If lngErrorCount <> 0 Then
            ' The error dialog opens right after collection only when the error table holds rows
            ' for this run.
            If ReportConstants.gobjReportInfoMGR.GetReportInfoObject(m_strReportTableName, ltmErrorItem) Then Call ReportFunctions.ShowErrorDialog(ltmErrorItem)
        End If

        ' A stored custom view replaces only the SELECT list: everything from "from" onward in the
        ' default query is kept. For example a default "Select a, b from T" with a custom list
        ' "[x],[y]" becomes "Select distinct [x],[y] from T". Tag "C" records the customised state
        ' for SetCustomized.
        If ReportFunctions.ISCustomized(GetCurrentReportID(), EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypePowerSearch) Then
            Me.Tag = "C"
            strCustomizedFields = Mid(strDefaultQuery, InStr(strDefaultQuery, "from"))
            If ReportFunctions.GetCustomViewSelectedFields(GetCurrentReportID(), EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypePowerSearch, strCustomViewList) Then
                strDefaultQuery = "Select distinct " & strCustomViewList & Space(1) & strCustomizedFields
            End If
        Else
            Me.Tag = String.Empty
        End If

        'TAKE CARE OF THE GRID
        Call ReportFunctions.FillDGridEx(grdReportData, strDefaultQuery, ReportDataBasePath, "PowerSearch", DataGridViewColumnSortMode.Automatic, False)

        ' Export and e-mail will use exactly the query that filled the grid.
        m_strExportReportTableName = ""
        m_strExportReportTableName = strDefaultQuery

        Call ShowGrid()
        grdReportData.Visible = True

        ' The combos are cleared before LoadSavedFilters so stale fields from an earlier run do
        ' not remain if the new grid has no rows.
        cboField.Items.Clear()
        cboOperator.Items.Clear()
        txtValue.Text = String.Empty
        Call Me.LoadSavedFilters(cboAdvancedFilters)
        txtValue.Text = String.Empty
        blnIsport = True


        'Load the Quick Filter Fields and Operators
        m_objReportDataSource.ReportDatabaseName = ReportDataBasePath
        ' Quick filter fields come from the grid's actual column headers, so they match whatever
        ' column set the query produced; with no rows the field combo stays empty and the quick
        ' filter stays disabled.
        m_objReportDataSource.ReportTableName = m_strReportTableName
        If Me.grdReportData.RowCount > 0 Then
            m_strFieldNames = Me.GetReportFieldNames(grdReportData)
            m_objReportDataSource.LoadFieldsToCombo(cboField, m_strFieldNames)
            m_objReportDataSource.LoadFilterOperatorsToCombo(cboOperator, 130)

            'Set the Captions when the Report is loaded with default settings
            Me.SetCustomized(Me.Tag.Contains("C"))

        End If

        ' Re-enabling must follow the combo loads, because both routines decide from the item
        ' counts and the grid row count.
        Call DisableQuickFilterControls(True)
        Call DisableAdvFilterControls(True)
        Call Me.InvalidateMDIToolBar(False)
        Call Me.InvalidateToolBar(False)

        Me.fraFilter.Visible = True
        Me.fraFilter.BringToFront()
        ' Selecting the first field also fires cboField_SelectedIndexChanged, which reloads the
        ' operators for that field's type.
        If Me.cboField.Items.Count > 0 Then Me.cboField.SelectedIndex = 0

        blnIsSavedFilterApplicable = False
        strReportID = GetCurrentReportID()

        ' Checks any remembered filter before it is re-applied: an invalid saved filter name or a
        ' quick filter whose field or operator is no longer in the combos is cleared from the
        ' record, so RestoreReportFilters will not try it again.
        If FindReportInfoObject(m_colReportInfoItems, strReportID, objReportInfo) Then
            Selectedfilter = objReportInfo.SavedFilterName
            If Not String.IsNullOrEmpty(Selectedfilter) Then
                ' Reads the report ID with the search criteria, the same key the saved filters
                ' were stored under.
                blnIsFilterValid = ReportFunctions.IsSavedFilterValid(Selectedfilter, m_enumReportType, ReportDataBasePath, m_strReportTableName, DomainName, CurrentConnectionID, CurrentReportIDWithSearchCriteria)
                If Not blnIsFilterValid Then
                    ' An error occurred while applying the filter. The filter may have been created for a different report. 
                    ' Remove the filter from report information object.
                    objReportInfo.SavedFilterName = String.Empty
                End If
            Else
                'Checking the saved Quick Filter condition
                strQuickFilterCondition = objReportInfo.QuickFilterCondition
                If Not String.IsNullOrEmpty(strQuickFilterCondition) Then
                    ReportFunctions.IsItemPresentInList(cboField, objReportInfo.QuickFilterFieldName, shtFieldSelectedIndex)
                    ReportFunctions.IsItemPresentInList(cboOperator, objReportInfo.QuickFilterOperator, shtOperatorSelectedIndex)
                    ' Both lookups must find their item (index zero or above) for the quick filter
                    ' to count as applicable.
                    If shtFieldSelectedIndex >= 0 And shtOperatorSelectedIndex >= 0 Then
                        blnIsSavedFilterApplicable = True
                    End If
                    If Not blnIsSavedFilterApplicable Then
                        ' An error occurred while applying the filter. The filter may have been created for a different 
                        ' report. Remove the quick filter from report information object.
                        objReportInfo.QuickFilterCondition = String.Empty
                        objReportInfo.QuickFilterFieldName = String.Empty
                        objReportInfo.QuickFilterOperator = String.Empty
                    End If
                End If
            End If
        End If

        ' SetCaptions runs RestoreReportFilters, so any remembered filter that passed the checks
        ' above is applied here; passing True lets the status label show as an underlined link
        ' when errors exist.
        Call SetCaptions(m_strReportTableName, blnIsport, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypePowerSearch)
        'CHANGE CURSOR BACK TO DEFAULT
        Cursor.Current = Cursors.Default
        ' The warnings come last, after the grid, captions and cursor are final, and only for a
        ' filter that failed validation above.
        If Not String.IsNullOrEmpty(Selectedfilter) Then
            If Not blnIsFilterValid Then
                MsgBox("An error occurred while applying the filter " & ReportFunctions.Quotes(Selectedfilter) & ". The filter is invalid and has not been applied. This is likely to happen if the fields in the filter do not match with the report.", MsgBoxStyle.Exclamation, "EVRENO")
            End If
        ElseIf Not String.IsNullOrEmpty(strQuickFilterCondition) And Not blnIsSavedFilterApplicable Then
            MsgBox("An error occurred while applying the filter condition specified by using Quick Filter. The filter condition is invalid and has not been applied. This is likely to happen if the fields in the filter condition do not match with the report.", MsgBoxStyle.Exclamation, "EVRENO")
        End If


    End Function

    ''' <summary>
    ''' Removes items from position 1 until empty (Collection is 1-based) and then sets the caller's
    ''' variable to Nothing through ByRef, so callers must create a new Collection before using it
    ''' again.
    ''' </summary>
    Private Sub CleanupReportInfoCollection(ByRef colReportInfoItems As Collection)

        If colReportInfoItems Is Nothing Then Exit Sub

        Do While colReportInfoItems.Count > 0
            colReportInfoItems.Remove(1)
        Loop
        colReportInfoItems = Nothing

    End Sub
    ''' <summary>
    ''' Looks up a ReportFilter by the lowercased identifier; a missing key raises an error that On
    ''' Error Resume Next turns into Err.Number being nonzero, which leaves the result False. A
    ''' blank identifier or an empty or Nothing collection returns False without a lookup.
    ''' </summary>
    Private Function FindReportInfoObject(ByRef colReportInfoItems As Collection, ByRef strReportIdentifier As String, _
                                          ByRef oclsReportInfoItem As ReportFilter) As Boolean
        On Error Resume Next
        oclsReportInfoItem = Nothing

        FindReportInfoObject = False

        If Len(Trim(strReportIdentifier)) = 0 Then Exit Function

        If IsCollectionPopulated(colReportInfoItems) = False Then Exit Function

        Err.Clear()

        ' The key is lowercased the same way AddReportInfoObject stores it.
        Dim objItem As ReportFilter = CType(colReportInfoItems.Item(LCase(strReportIdentifier)), ReportFilter)

        If Err.Number = 0 Then
            'Item is found
            oclsReportInfoItem = objItem
            FindReportInfoObject = True
        End If

        Err.Clear()

    End Function
    ''' <summary>
    ''' False for both Nothing and an empty collection, so callers can index it only when this
    ''' returns True.
    ''' </summary>
    Private Function IsCollectionPopulated(ByRef colItems As Collection) As Boolean
        If colItems Is Nothing Then Exit Function
        If colItems.Count = 0 Then Exit Function
        IsCollectionPopulated = True
    End Function
    ''' <summary>
    ''' Re-applies a remembered filter for Power Search reports only: a saved filter name takes
    ''' precedence and is applied by setting the combo text and running cmdApplyAdvFilter_Click;
    ''' otherwise a quick filter is put back into its controls and applied, but only when the field
    ''' combo has items. With no record the status reads "Filter: Not Applied".
    ''' </summary>
    Private Sub RestoreReportFilters(ByRef colReportInfoItems As Collection, ByVal strReportID As String, ByVal eReportType As EVRENOManager60.Support.Common.ReportTypeEnum)
        Dim objReportInfo As ReportFilter = Nothing
        Dim strFilter As String = String.Empty
        Dim strQuickFilterCondition As String
        Dim strSavedFilterName As String

        If eReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypePowerSearch Then
            If FindReportInfoObject(colReportInfoItems, strReportID, objReportInfo) Then
                strSavedFilterName = objReportInfo.SavedFilterName
                Call UpdateReportFilterStatus(objReportInfo)
                If Not String.IsNullOrEmpty(strSavedFilterName) Then
                    cboAdvancedFilters.Text = strSavedFilterName
                    cmdApplyAdvFilter_Click(cmdApplyAdvFilter, New System.EventArgs())
                Else
                    strQuickFilterCondition = objReportInfo.QuickFilterCondition
                    If Not String.IsNullOrEmpty(strQuickFilterCondition) Then
                        If Not (cboField.Items.Count = 0) Then
                            cboField.Text = objReportInfo.QuickFilterFieldName
                            cboOperator.Text = objReportInfo.QuickFilterOperator
                            txtValue.Text = objReportInfo.QuickFilterCondition
                            cmdApplyQuickFilter_Click(cmdApplyQuickFilter, New System.EventArgs())
                        End If
                    End If
                End If
            Else
                lblReportFilterStatus.Text = "Filter: Not Applied"
            End If
        End If
    End Sub
    ''' <summary>
    ''' Looks up the run's ReportInfo by strReportID (CollectData passes the table name) and writes
    ''' the timestamp and status; errors turn the status into a blue hand-cursor link, underlined
    ''' when blnUnderline is True. Filters are restored only when the ReportInfo is found.
    ''' </summary>
    Public Sub SetCaptions(ByVal strReportID As String, ByVal blnUnderline As Boolean, ByVal shtReportType As Short)
        Dim objReportInfo As ReportInfo = Nothing
        Dim strStatus As String

        If ReportConstants.gobjReportInfoMGR.GetReportInfoObject(strReportID, objReportInfo) Then

            lblReportTimeStamp.Text = "Generated on: " & objReportInfo.ReportGeneratedTimeStamp

            strStatus = objReportInfo.ReportCollectionStatus


            ' Either counter being nonzero marks the run as completed with errors, replacing the
            ' stored status text.
            If objReportInfo.ADEnumerationErrorsCount <> 0 Or objReportInfo.ReportErrorsCount <> 0 Then
                lblReportStatus.Font = VB6.FontChangeUnderline(lblReportStatus.Font, blnUnderline)
                lblReportStatus.ForeColor = System.Drawing.Color.Blue
                lblReportStatus.Cursor = Cursors.Hand
                strStatus = "Completed with errors"
            Else
                lblReportStatus.Font = VB6.FontChangeUnderline(lblReportStatus.Font, False)
                lblReportStatus.ForeColor = System.Drawing.SystemColors.WindowText
                lblReportStatus.Cursor = Cursors.Default
            End If

            lblReportStatus.Text = "Status: " & strStatus

            ' The filter lookup uses the report ID with search flags, unlike the ReportInfo lookup
            ' above, which uses the table name.
            Call RestoreReportFilters(m_colReportInfoItems, GetCurrentReportID(), CType(shtReportType, EVRENOManager60.Support.Common.ReportTypeEnum))

        End If

    End Sub
    ''' <summary>
    ''' Maps the status "Done" to "Success" and shows any other status as given, stamps the current
    ''' time and marks the filter as not applied.
    ''' </summary>
    Private Sub SetGridCaption(ByRef strAppliedStatus As String)
        If strAppliedStatus = "Done" Then
            lblReportStatus.Text = "Status: Success"
        Else
            lblReportStatus.Text = "Status: " & strAppliedStatus
        End If

        lblReportTimeStamp.Text = "Generated on: " & Now.ToString
        lblReportFilterStatus.Text = "Filter: Not Applied"
    End Sub
#End Region

#Region "Show Shortcut Menu"
    'MOSTLY AUDITOR WILL END UP USING THIS AFTER ANY OPERATION REQUIRING VISUAL
    'FEEDBACK GETS COMPLETED
    Private Sub ShowShortcutMenu(ByRef eSource As EVRENOManager60.Support.Common.enumSourceControl, Optional ByRef nodSource As System.Windows.Forms.TreeNode = Nothing, Optional ByRef x As Single = 0, Optional ByRef y As Single = 0)

        'THIS SCENARIO OCCURS IF THE SHORTCUT MENU GETS CALLED FROM A 
        'KEYSTROKE AND NOT THROUGH A MOUSECLICK
        If eSource = EVRENOManager60.Support.Common.enumSourceControl.SourceControlTreeView Then Exit Sub

        ' Only grid sources show a menu: the main form's shared grid menu has its insight,
        ' new-window and separator items hidden and Refresh enabled before it opens at x, y
        ' relative to the grid; a keyboard call passes 0, 0, so the menu opens at the grid's
        ' top-left corner.
        If eSource = EVRENOManager60.Support.Common.enumSourceControl.SourceControlGrid Then

            My.Forms.MainForm.PopupGridInsightDetailsItem.Visible = False
            My.Forms.MainForm.PopupGridSeparator2.Visible = False

            My.Forms.MainForm.PopupGridInsightOptionsItem.Visible = False
            My.Forms.MainForm.PopupGridNewWindowItem.Visible = False

            My.Forms.MainForm.PopupGridSeparator1.Visible = False

            My.Forms.MainForm.PopupGridRefreshItem.Enabled = True
            My.Forms.MainForm.ViewSeparator.Visible = True
            My.Forms.MainForm.ToolsMenuItem2.Visible = True

            grdReportData.Focus() 'Move focus

            grdReportData.ContextMenuStrip.Show(grdReportData, New System.Drawing.Point(CInt(x), CInt(y)))

        End If

    End Sub
#End Region

#Region "Power Search Settings"
    ''' <summary>
    ''' Shows the settings dialog modally with the current settings, name and description, then
    ''' disposes it and clears the My.Forms default instance so the next access creates a fresh
    ''' form.
    ''' </summary>
    Private Sub SearchSettingsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchSettingsButton.Click
        My.Forms.frmSearchSettings.PowerSearchSettings = m_objPowerSearchSettings
        My.Forms.frmSearchSettings.ReportName = CurrentReportName
        My.Forms.frmSearchSettings.Description = SearchDescription
        My.Forms.frmSearchSettings.ShowDialog()
        My.Forms.frmSearchSettings.Dispose()
        My.Forms.frmSearchSettings = Nothing
    End Sub

#End Region

#Region "function applies quick filter combo option while user clicks apply button"

    ''' <summary>
    ''' Validates the field, operator and, for date fields, the value; resets the advanced combo to
    ''' its first entry; builds the criteria through m_objReportDataSource; records the quick filter
    ''' on this report's ReportFilter; and reloads the grid with the visible columns and the new
    ''' WHERE clause. Running it with an empty value stores an empty condition, which shows the
    ''' status as not applied.
    ''' </summary>
    Private Sub cmdApplyQuickFilter_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdApplyQuickFilter.Click
        'Objective: To filter the grid on the field name and filter condition given in the quick filter

        Dim objReportInfo As ReportFilter = Nothing

        grdReportData.Focus()

        Dim strFilter As String
        Dim strReportID As String
        Dim strDomainName As String
        Dim strSQLQuery As String

        If cboField.Items.Count > 0 Then
            'Check if the field is selected in the quick filter combo box
            If VB6.GetItemData(cboField, cboField.SelectedIndex) = -1 Then
                ' Item data -1 marks a combo entry that is not a real field.
                MsgBox("Select a field.", MsgBoxStyle.Exclamation, "EVRENO")
                Exit Sub
            End If
            If cboOperator.Items.Count = 0 Or VB6.GetItemData(cboOperator, cboOperator.SelectedIndex) = -1 Then
                MsgBox("Select an operator.", MsgBoxStyle.Exclamation, "EVRENO")
                Exit Sub
            End If

            'Check if the value field in the Quick Filter contains any data
            If Not (Len(Trim(txtValue.Text)) = 0) Then
                ' Item data 7 is the field type this code checks as a date, so a non-empty value
                ' must parse with IsDate before filtering.
                If VB6.GetItemData(cboField, cboField.SelectedIndex) = 7 Then
                    If Not IsDate(Trim(txtValue.Text)) Then
                        MsgBox("The specified date is invalid.", MsgBoxStyle.Exclamation, "EVRENO")
                        Exit Sub
                    End If
                End If
            End If

            If cboAdvancedFilters.Items.Count > 0 Then

                ' Index 0 is the "--No Filter Applied--" entry added by LoadSavedFilters, so a
                ' quick filter replaces any selected saved filter.
                cboAdvancedFilters.SelectedIndex = 0

            End If

            ' Item data 0 takes the other branch, which passes the field combo itself to
            ' GetFilterCriteria and clears the stored filter clause first.
            If Not VB6.GetItemData(cboField, cboField.SelectedIndex) = 0 Then

                strFilter = m_objReportDataSource.GetFilterCriteria(cboField.Text, CShort(VB6.GetItemData(cboField, cboField.SelectedIndex)), cboOperator.Text, Trim(txtValue.Text), Nothing)

            Else
                strFilter = m_objReportDataSource.GetFilterCriteria(cboField.Text, CShort(VB6.GetItemData(cboField, cboField.SelectedIndex)), cboOperator.Text, Trim(txtValue.Text), _
                                                     cboField)


                m_strCurrentFilterClause = String.Empty


            End If

            ' The record key includes the search flags, so quick filters are remembered per flag
            ' combination.
            strDomainName = DomainName
            strReportID = CurrentReportIDWithSearchCriteria

            'Check if the Reportinfo object exists for the current report.
            If FindReportInfoObject(m_colReportInfoItems, strReportID, objReportInfo) Then
                'Empty any Saved Filter Name associated with the Report Info object
                objReportInfo.SavedFilterName = String.Empty

                'Initialize the Quick Filter Criteria with the values from the Controls
                objReportInfo.QuickFilterFieldName = cboField.Text
                objReportInfo.QuickFilterOperator = cboOperator.Text
                objReportInfo.QuickFilterCondition = Trim(txtValue.Text)
            Else
                ' If there is no valid instance of Reportinfo object then create a new 
                ' Report Info Object and add it to the collection
                If Not String.IsNullOrEmpty(Trim(txtValue.Text)) Then
                    ' A new record is only created when there is a value; an existing record is
                    ' overwritten even with an empty value, which clears its quick filter.
                    objReportInfo = New ReportFilter

                    objReportInfo.ReportIdentifier = strReportID

                    'Initialize the Quick Filter Criteria with the values from the Controls
                    objReportInfo.QuickFilterFieldName = cboField.Text
                    objReportInfo.QuickFilterOperator = cboOperator.Text
                    objReportInfo.QuickFilterCondition = Trim(txtValue.Text)

                    Call AddReportInfoObject(m_colReportInfoItems, objReportInfo)
                End If


            End If


            If Not objReportInfo Is Nothing Then
                Call UpdateReportFilterStatus(objReportInfo)
            End If

            ' With m_strFieldNames "[Object Name],[Name]", table T and criteria C this gives
            ' "Select distinct [Object Name],[Name] from T where(C)", and m_strCurrentFilterClause
            ' becomes " where(C)".
            strSQLQuery = "Select distinct " & m_strFieldNames & " from " & m_strReportTableName
            If Len(strFilter) > 0 Then
                strSQLQuery = strSQLQuery & " where" & "(" & strFilter & ")"
                m_strCurrentFilterClause = " where" & "(" & strFilter & ")"
            End If

            'TAKE CARE OF THE GRID
            Call ReportFunctions.SetGridPropertiesForTabType(EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypePowerSearch, grdReportData)
            ' The grid properties are set for the Power Search layout before the fill, as in the
            ' other reload paths.
            Call ReportFunctions.FillDGridEx(grdReportData, strSQLQuery, ReportDataBasePath, "PowerSearch", DataGridViewColumnSortMode.Automatic, False)
            m_strExportReportTableName = ""
            m_strExportReportTableName = strSQLQuery

            'SHOW THE GRID

            Call ShowGrid()

            Call Me.InvalidateMDIToolBar(False)

            Call Me.InvalidateToolBar(False)


            ' Keeps the last query that filled the grid.
            Me.m_strPrevRptTable = strSQLQuery


        End If

        objReportInfo = Nothing


        'Set Focus to the Apply Button

        Me.cmdApplyQuickFilter.Focus()

    End Sub
#End Region

#Region "function that filters the records in the grid based on the advanced filter selected in the combo"

    ''' <summary>
    ''' For a saved filter (item data 0), asks SavedFilterManager for the full query, test-runs it,
    ''' then fills the grid, keeps any customised column list and records the filter name on this
    ''' report's ReportFilter; for the "--No Filter Applied--" entry it clears the remembered name
    ''' and re-collects through the Refresh button.
    ''' </summary>
    Private Sub cmdApplyAdvFilter_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdApplyAdvFilter.Click

        'Objective : Based on the selected advanced filter , the records get filtered and are displayed in the grid

        'local declaration
        Dim ApplyAdvancedFilter As Boolean
        Dim objConnection As Object
        Dim objReportInfo As ReportFilter
        Dim objRecordset As Object
        Dim objSavedFilterMgr As SavedFilterManager
        Dim strCustomViewList As String
        Dim strFilter As String
        Dim varTempQuery As String
        Dim strQuery As String = String.Empty
        objReportInfo = Nothing
        objConnection = Nothing
        objRecordset = Nothing
        Dim strReportID As String
        Dim strDCName As String
        Dim strDomainName As String
        Dim strCustomizedFields As String
        Dim strAdvanceFilterWhereClause As String

        ' An empty combo means no saved filters were loaded, and the click does nothing.
        If cboAdvancedFilters.Items.Count > 0 Then

            'THE REPORTID HOLDS THE ID FOR THIS REPORT - SINCE ALL ADVANCED FILTERS
            ' ARE SAVED IN THE CACHE WITH THIS REPORTID AS THE BASIS - IT IS CRITICAL
            ' TO CONSTRUCT IT CORRECTLY
            strReportID = CurrentReportIDWithSearchCriteria

            'The code inside the IF condition below applies the selected saved filter
            If VB6.GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then

                ' The manager needs the application path, the report table and a WHERE clause
                ' restricting rows to this domain and domain controller before it can build the
                ' filter's query.
                objSavedFilterMgr = New SavedFilterManager

                Call objSavedFilterMgr.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, EVRENOManager60.Support.Common.CurrentPath(""))
                Call objSavedFilterMgr.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyReportTableName, m_strReportTableName)

                strDomainName = DomainName
                strDCName = DCName
                ' For domain D and controller H this is " where [DomainName]=" plus D wrapped by
                ' ReportFunctions.Quotes, then " And [HostName]=" plus H wrapped the same way.
                strAdvanceFilterWhereClause = " where [DomainName]=" & ReportFunctions.Quotes(strDomainName) & " And [HostName]=" & ReportFunctions.Quotes(strDCName)

                Call objSavedFilterMgr.SetInfo(SavedFilterManager.FilterProperty.FilterPropertySQLWhereClause, strAdvanceFilterWhereClause)

                If objSavedFilterMgr.GetSQLQueryOfFilter(cboAdvancedFilters.Text, CurrentReportIDWithSearchCriteria, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, m_enumReportType, strQuery, True) = True Then
                    ' Keeps everything from the first "where" onward so OpenCustomizeDialog can
                    ' re-append the filter after a column change.
                    m_strCurrentFilterClause = Mid(strQuery, InStr(strQuery, "where"))
                    ' Appending a false condition lets the query be test-opened against the report
                    ' database without reading rows; if the connection or recordset cannot open,
                    ' ApplyAdvancedFilter stays False and the warning below is shown instead of
                    ' filling the grid.
                    varTempQuery = strQuery & " AND 1=2"

                    ' Check for Database connection and recordset variables instantiation
                    If ReportFunctions.OpenConnection(objConnection, ReportDataBasePath) = True Then
                        If ReportFunctions.OpenRecordSet(objRecordset, varTempQuery, objConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, False) = True Then
                            ApplyAdvancedFilter = True
                        Else
                            ApplyAdvancedFilter = False
                        End If
                        Call ReportFunctions.CloseRecordset(objRecordset, True)
                        Call ReportFunctions.CloseConnection(objConnection)
                    End If

                    ' Resetting the quick filter controls to their first items with an empty value
                    ' shows that the saved filter, not a quick filter, is active.
                    If ApplyAdvancedFilter = True Then
                        If cboField.Items.Count > 0 Then
                            'Select the first item by default
                            cboField.SelectedIndex = 0
                        End If

                        If cboOperator.Items.Count > 0 Then
                            'Select the first item by default
                            cboOperator.SelectedIndex = 0
                        End If

                        txtValue.Text = String.Empty

                        Call ReportFunctions.SetGridPropertiesForTabType(EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypePowerSearch, grdReportData)

                        ' A column set chosen in this session wins; otherwise the stored custom
                        ' view for this report ID is used, and the SELECT list is swapped while
                        ' keeping everything from "from" onward.
                        If m_blnIsCustomized Then  'Preserve the customized setting
                            Me.Tag = "C"
                            strCustomizedFields = Mid(strQuery, InStr(strQuery, "from"))
                            If Not String.IsNullOrEmpty(m_strNewSelectedFields) Then
                                strQuery = "Select distinct " & m_strNewSelectedFields & Space(1) & strCustomizedFields
                            End If

                        Else

                            If ReportFunctions.ISCustomized(CurrentReportIDWithSearchCriteria, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypePowerSearch) Then
                                Me.Tag = "C"
                                strCustomizedFields = Mid(strQuery, InStr(strQuery, "from"))
                                If ReportFunctions.GetCustomViewSelectedFields(CurrentReportIDWithSearchCriteria, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypePowerSearch, strCustomViewList) Then
                                    strQuery = "Select distinct " & strCustomViewList & Space(1) & strCustomizedFields
                                End If
                            Else
                                Me.Tag = String.Empty
                            End If
                        End If

                        ' Same order as the other reload paths: fill, record the export query,
                        ' show the grid, then refresh menus, customise caption and toolbar.
                        Call ReportFunctions.FillDGridEx(grdReportData, strQuery, ReportDataBasePath, "Powersearch", DataGridViewColumnSortMode.Automatic, False)
                        m_strExportReportTableName = ""
                        m_strExportReportTableName = strQuery
                        'SHOW THE GRID
                        Call ShowGrid()
                        'MANAGE THE MDI TOOLBAR AND THE REPORT TOOLBAR
                        Call Me.InvalidateMDIToolBar(False)
                        Call Me.SetCustomized(Me.Tag.Contains("C"))
                        Call Me.InvalidateToolBar(False)
                        strFilter = cboAdvancedFilters.Text

                        ' Setting the saved filter name and clearing the quick condition makes the
                        ' saved filter the one RestoreReportFilters re-applies after the next
                        ' collection.
                        If FindReportInfoObject(m_colReportInfoItems, strReportID, objReportInfo) Then
                            objReportInfo.SavedFilterName = strFilter
                            objReportInfo.QuickFilterCondition = String.Empty
                        Else
                            objReportInfo = New ReportFilter
                            objReportInfo.ReportIdentifier = strReportID
                            objReportInfo.SavedFilterName = strFilter
                            Call AddReportInfoObject(m_colReportInfoItems, objReportInfo)
                        End If
                        m_strPrevRptTable = strQuery
                    Else
                        MsgBox("An error occurred while applying the filter " & ReportFunctions.Quotes(cboAdvancedFilters.Text) & ". The filter is invalid and has not been applied. This is likely to happen if the fields in the filter do not match with the report.", MsgBoxStyle.Exclamation, "EVRENO")
                    End If

                End If

            Else
                ' The "--No Filter Applied--" entry: the remembered name is cleared and the report
                ' is re-collected and redisplayed without a filter.
                strFilter = String.Empty 'For the empty filter the filter string is set to blank
                If FindReportInfoObject(m_colReportInfoItems, strReportID, objReportInfo) Then

                    objReportInfo.SavedFilterName = strFilter

                End If
                ' Goes through the Refresh button handler, which calls CollectData(True, False).
                Call ReportToolbarButton_Click(Refreshdata, New System.EventArgs())

            End If

            ' The status strip is updated from whichever record was found or created above.
            If Not objReportInfo Is Nothing Then

                Call UpdateReportFilterStatus(objReportInfo)
                objReportInfo = Nothing

            End If

        End If


    End Sub
#End Region

#Region "Operations On the Advanced Filter Combo,Delete,Edit,New"

    ''' <summary>
    ''' Shared handler for the new, edit and delete filter buttons: the first Select decides whether
    ''' the action may proceed, a ReportSettings object describing this report and its field lists
    ''' is then built, and the second Select opens FilterEditorForm or deletes through
    ''' SavedFilterManager, reapplying or re-collecting afterwards.
    ''' </summary>
    Private Sub AdvancedFilterOption(ByVal sender As Object, ByVal e As System.EventArgs) Handles deletefilter.Click, editfilter.Click, newfilter.Click

        'Objective: Based on the sender button - This function opens dialogs that lets the user create new filter,
        'edit and delete the filter
        Dim blnFlag As Boolean
        Dim eventSender As System.Windows.Forms.ToolStripItem = CType(sender, System.Windows.Forms.ToolStripItem)
        Dim strSavedFilterType As SavedFilterManager.FilterCategory
        Dim objPowerSearch As EVRENOManager60.PowerSearch
        Dim arrFilterparam As ReportSettings = Nothing
        Dim frmAdvFilterForm As FilterEditorForm
        Dim objReportInfo As ReportFilter
        Dim savedfilterInfo As SavedFilterManager
        Dim strFilterDesc As String = ""
        Dim strDomainName As String
        Dim strDCName As String
        Dim strSQLQuery As String
        Dim strReportID As String = ""
        objReportInfo = Nothing
        Dim strReportFilterName As String = ""
        strDCName = ""
        strDomainName = ""
        strSQLQuery = ""
        frmAdvFilterForm = Nothing
        Dim strParams() As String = Nothing
        blnFlag = False
        Dim varFieldList As Object

        'Check if the report database is available and a filter is selected
        Select Case eventSender.Name
            ' Deleting needs only a saved filter (item data 0) selected.
            Case "deletefilter"
                If cboAdvancedFilters.Items.Count > 0 Then
                    If VB6.GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then blnFlag = True
                End If
            ' Editing also needs the report database file to exist on disk and the filter to still
            ' be valid for this report's table.
            Case "editfilter"
                If cboAdvancedFilters.Items.Count > 0 Then
                    If VB6.GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
                        If Not Len(Trim(ReportDataBasePath)) = 0 Then
                            If Not Len(Dir(ReportDataBasePath, FileAttribute.Normal Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.ReadOnly)) = 0 Then
                                If ReportFunctions.IsSavedFilterValid(cboAdvancedFilters.Text, m_enumReportType, ReportDataBasePath, m_strReportTableName, DomainName, CurrentConnectionID, CurrentReportIDWithSearchCriteria) Then
                                    blnFlag = True
                                Else
                                    MsgBox("The filter " & ReportFunctions.Quotes(cboAdvancedFilters.Text) & " is no longer valid for this report. The filter cannot be edited. Delete this filter and create a new filter.", MsgBoxStyle.Exclamation, "EVRENO")
                                End If
                            End If
                        End If
                    End If
                End If
            ' A new filter needs only the report database file to exist.
            Case "newfilter"
                If Not Len(Trim(ReportDataBasePath)) = 0 Then
                    If Not Len(Dir(ReportDataBasePath, FileAttribute.Normal Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.ReadOnly)) = 0 Then blnFlag = True
                End If
        End Select

        'UPDATE THE STATUS TO SHOW THAT WE ARE COLLECTING NOW
        Cursor.Current = Cursors.WaitCursor

        ' The field lists come from PowerSearch using the same flags as the search, so the editor
        ' offers the fields this report can contain.
        If blnFlag Then
            'Copy all the variables to the filter parameters
            arrFilterparam = New ReportSettings

            strDomainName = DomainName
            strDCName = DCName
            arrFilterparam.DomainName = strDomainName
            arrFilterparam.HostName = strDCName
            arrFilterparam.ReportID = CurrentReportIDWithSearchCriteria
            arrFilterparam.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypePowerSearch

            objPowerSearch = New EVRENOManager60.PowerSearch
            objPowerSearch.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
            objPowerSearch.AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")

            arrFilterparam.ReportDatabaseName = ReportDataBasePath
            arrFilterparam.ReportID = CurrentReportIDWithSearchCriteria
            arrFilterparam.CommaSeparatedFieldsList = objPowerSearch.CommaSeperatedFields(m_strPermissionType, m_blnIsDelegationTasksSelected, m_blnIsExactMatchForPermissions, m_blnIncludeSID, m_blnShowSpecific, m_blnIncludeGroupMemberShip)
            arrFilterparam.ReportTableName = m_strReportTableName
            varFieldList = objPowerSearch.GetAllFields(m_strPermissionType, m_blnIsDelegationTasksSelected, m_blnIsExactMatchForPermissions, m_blnIncludeSID, False, m_blnShowSpecific, m_blnIncludeGroupMemberShip)
            arrFilterparam.FieldsList = varFieldList
            objPowerSearch = Nothing
        End If

        Select Case eventSender.Name
            Case "newfilter"
                'Proceed if the report database is present
                If blnFlag Then
                    'New filter is set
                    arrFilterparam.Mode = SavedFilterManager.FilterEditMode.SavedFilterModeNew
                    ' New filters are always saved as user-defined, the only type the delete
                    ' action will remove.
                    arrFilterparam.FilterType = SavedFilterManager.FilterCategory.FilterTypeUserDefinedObjectReportFilter
                    Cursor.Current = Cursors.Default
                    If Not IsNothing(arrFilterparam.FieldsList) Then
                        'Pass the control to the filter dialog to continue with the 
                        'addition of the advanced filter.
                        frmAdvFilterForm = New FilterEditorForm()

                        frmAdvFilterForm.gAdvFilterInfo = arrFilterparam
                        frmAdvFilterForm.ShowDialog()
                        'Populate the default filter (apply the filter immediately)
                        If arrFilterparam.IsDirty = True Then
                            ' A filter saved under the volatile name is not reloaded into or
                            ' selected in the combo, but the apply handler below still runs with
                            ' the combo's current selection.
                            If LCase(arrFilterparam.FilterName) <> LCase("__@EVRENOVolatileFilter@__") Then
                                'This function under the hood clears the contents of the filters combo and fills it with the list of filters that are stored in the cache.
                                Call Me.LoadSavedFilters(cboAdvancedFilters)
                                cboAdvancedFilters.Text = arrFilterparam.FilterName

                            End If
                            ' Applies the newly saved filter at once, then refreshes the advanced
                            ' controls' enabled state.
                            cmdApplyAdvFilter_Click(cmdApplyAdvFilter, New System.EventArgs())

                            Call DisableAdvFilterControls(True)
                        End If
                    End If
                End If
            Case "editfilter"
                'Proceed if the report database is present
                If blnFlag Then
                    If cboAdvancedFilters.Items.Count > 0 Then
                        If VB6.GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then

                            arrFilterparam.FilterName = cboAdvancedFilters.Text
                            arrFilterparam.Mode = SavedFilterManager.FilterEditMode.SavedFilterModeEdit

                            savedfilterInfo = New SavedFilterManager
                            Call savedfilterInfo.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, EVRENOManager60.Support.Common.CurrentPath(""))

                            'Calling the GetSavedFilterType function to get the type of the filter
                            Call savedfilterInfo.GetSavedFilterType(cboAdvancedFilters.Text, arrFilterparam.ReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypePowerSearch, strSavedFilterType)

                            'OPEN THE SAVED FILTER FOR EDITING
                            If Not strSavedFilterType = SavedFilterManager.FilterCategory.FilterTypeUnknown Then
                                ' The editor receives the filter's stored category; an unknown
                                ' category means the filter could not be found and the editor is
                                ' not opened.
                                arrFilterparam.FilterType = strSavedFilterType

                                savedfilterInfo = Nothing
                                Cursor.Current = Cursors.Default
                                ' Constructed with True for the edit mode, unlike the new-filter
                                ' path.
                                frmAdvFilterForm = New FilterEditorForm(True)
                                frmAdvFilterForm.gAdvFilterInfo = arrFilterparam

                                frmAdvFilterForm.ShowDialog()

                                If arrFilterparam.IsDirty = True Then

                                    ' The combo is reloaded only when the filter was renamed, so
                                    ' the new name can be selected before it is reapplied.
                                    If LCase(cboAdvancedFilters.Text) <> LCase(arrFilterparam.FilterName) Then
                                        'This function under the hood clears the contents of the filters combo and fills it with the list of filters that are stored in the cache.
                                        Call Me.LoadSavedFilters(cboAdvancedFilters)
                                        Me.cboAdvancedFilters.Text = arrFilterparam.FilterName

                                    End If

                                    cmdApplyAdvFilter_Click(cmdApplyAdvFilter, New System.EventArgs())

                                End If

                            Else
                                MsgBox("Unable to find the filter " & ReportFunctions.Quotes(cboAdvancedFilters.Text) & ".", MsgBoxStyle.Exclamation, "EVRENO")

                            End If

                        Else
                            MsgBox("Select a filter to edit.", MsgBoxStyle.Exclamation, "EVRENO")

                        End If
                    End If
                End If

            Case "deletefilter"
                Cursor.Current = Cursors.Default
                ' Only saved filters (item data 0) can be deleted; the "--No Filter Applied--"
                ' entry gives a prompt instead.
                If VB6.GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
                    savedfilterInfo = New SavedFilterManager
                    Call savedfilterInfo.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, EVRENOManager60.Support.Common.CurrentPath(""))
                    Call savedfilterInfo.GetSavedFilterType(cboAdvancedFilters.Text, arrFilterparam.ReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypePowerSearch, strSavedFilterType)


                    ' Only user-defined filters are deleted, after confirmation; built-in filters
                    ' and filters that cannot be found produce messages.
                    If strSavedFilterType = SavedFilterManager.FilterCategory.FilterTypeUserDefinedObjectReportFilter Then
                        If MsgBox("Do you want to delete the filter " & ReportFunctions.Quotes(cboAdvancedFilters.Text) & "?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            Call savedfilterInfo.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, EVRENOManager60.Support.Common.CurrentPath(""))


                            ' After a successful delete the combo is reloaded and the stored
                            ' filter clause dropped, so a later column change does not re-append
                            ' the deleted filter.
                            If savedfilterInfo.DeleteFilter(cboAdvancedFilters.Text, CurrentReportIDWithSearchCriteria, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, m_enumReportType) = True Then
                                ' Reload the saved filter list.
                                Call Me.LoadSavedFilters(cboAdvancedFilters)
                                m_strCurrentFilterClause = String.Empty
                            End If
                            strReportID = GetCurrentReportID()
                            If FindReportInfoObject(m_colReportInfoItems, strReportID, objReportInfo) Then
                                objReportInfo.SavedFilterName = String.Empty
                                Call UpdateReportFilterStatus(objReportInfo)
                            End If
                            Call DisableAdvFilterControls(True)


                            ' Re-collects so the grid shows the report without the deleted filter.
                            Call Me.CollectData(True, False)
                        End If
                    ElseIf (strSavedFilterType = SavedFilterManager.FilterCategory.FilterTypeAppDefinedObjectReportFilter) Then
                        MsgBox(ReportFunctions.Quotes(cboAdvancedFilters.Text) & " is a built-in filter. A built-in filter cannot be deleted.", MsgBoxStyle.Information, "EVRENO")
                    ElseIf (strSavedFilterType = SavedFilterManager.FilterCategory.FilterTypeUnknown) Then
                        MsgBox("Unable to find the filter " & ReportFunctions.Quotes(cboAdvancedFilters.Text) & ".", MsgBoxStyle.Exclamation, "EVRENO")

                    End If
                Else
                    MsgBox("Select a filter to delete.", MsgBoxStyle.Exclamation, "EVRENO")

                End If

                savedfilterInfo = Nothing

        End Select


        'RESET THE CURSOR AND RELEASE THE FILTER OBJECTS
        Cursor.Current = Cursors.Default
        arrFilterparam = Nothing
        objPowerSearch = Nothing

    End Sub

#End Region

#Region "combo box on click event - default effect for cboField quick filter option where value is selected in operator combo"

    ''' <summary>
    ''' Each field's item data is its type code, and the operator list is reloaded for that type
    ''' with its first operator selected.
    ''' </summary>
    Private Sub cboField_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboField.SelectedIndexChanged

        'LOAD THE OPERATORS RELEVANT TO EACH DATATYPE WHEN AN ITEM IS SELECTED
        'FROM THE FIELDS COMBO
        If cboField.SelectedIndex >= 0 Then
            m_objReportDataSource.LoadFilterOperatorsToCombo(cboOperator, CShort(VB6.GetItemData(cboField, cboField.SelectedIndex)))
            'Select the first item by default
            If cboOperator.Items.Count > 0 Then cboOperator.SelectedIndex = 0
        End If

    End Sub
#End Region

#Region "Function that displays the error dialog when collection errors exist"

    ''' <summary>
    ''' The underline set by SetCaptions marks the status as a link; only then is the run's
    ''' ReportInfo looked up by table name and the error dialog shown when it holds errors.
    ''' </summary>
    Private Sub lblReportStatus_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblReportStatus.Click

        'Objective: DISPLAY THE ERROR DIALOG IF THE LABEL IS CLICKED
        Dim objReportInfo As ReportInfo = Nothing
        Dim strReportId As String
        strReportId = m_strReportTableName

        If lblReportStatus.Font.Underline = True Then
            If ReportConstants.gobjReportInfoMGR.GetReportInfoObject(strReportId, objReportInfo) Then
                If objReportInfo.ADEnumerationErrorsCount <> 0 Or objReportInfo.ReportErrorsCount <> 0 Then
                    ReportFunctions.ShowErrorDialog(objReportInfo)
                Else
                End If
            End If
        End If

    End Sub

#End Region

#Region "function for clearing quick filter textbox"

    ''' <summary>
    ''' Does nothing when the value box is already blank; otherwise the value is emptied and the
    ''' quick filter reapplied, which stores an empty condition and shows the status as not applied.
    ''' </summary>
    Private Sub cmdClearQuickFilter_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdClearQuickFilter.Click

        'Objective: USER CAN CLEAR THE FILTER SPECIFIED IN THE DEFAULT FILTER AND THE GRID GETS LOADED WITH ALL THE RECORDS
        If Not (Len(Trim(Me.txtValue.Text)) = 0) Then
            Me.txtValue.Text = String.Empty
            'Invoke the Apply Quick Filter button
            cmdApplyQuickFilter_Click(cmdApplyQuickFilter, New System.EventArgs())

        End If

    End Sub
#End Region

#Region "Functions that handles the quick and Advanced filter sections on the whole "
    ''' <summary>
    ''' Passing True enables the quick filter controls only when the grid has rows and the field
    ''' combo has items; passing False disables them all. Disabled inputs get the Control background
    ''' and enabled ones the Window background.
    ''' </summary>
    Private Sub DisableQuickFilterControls(Optional ByVal blnEnableDisableFlag As Boolean = True)


        Dim blnIsPopulated As Boolean

        ' The integer row count is read as a Boolean here, so any nonzero count counts as
        ' populated.
        If grdReportData.RowCount Then
            blnIsPopulated = True
        Else
            blnIsPopulated = False
        End If

        blnIsPopulated = (blnIsPopulated And blnEnableDisableFlag)

        cboField.Enabled = Not (cboField.Items.Count = 0) And blnIsPopulated
        cboOperator.Enabled = Not (cboField.Items.Count = 0) And blnIsPopulated
        txtValue.Enabled = Not (cboField.Items.Count = 0) And blnIsPopulated
        cmdApplyQuickFilter.Enabled = Not (cboField.Items.Count = 0) And blnIsPopulated
        cmdClearQuickFilter.Enabled = Not (cboField.Items.Count = 0) And blnIsPopulated

        'Change the Background Color of the DropDown List and Textbox based on their status
        cboField.BackColor = ColorTranslator.FromOle(CInt(IIf(cboField.Enabled, ColorTranslator.ToOle(SystemColors.Window), ColorTranslator.ToOle(SystemColors.Control))))
        cboOperator.BackColor = ColorTranslator.FromOle(CInt(IIf(cboOperator.Enabled, ColorTranslator.ToOle(SystemColors.Window), ColorTranslator.ToOle(SystemColors.Control))))
        txtValue.BackColor = ColorTranslator.FromOle(CInt(IIf(txtValue.Enabled, ColorTranslator.ToOle(SystemColors.Window), ColorTranslator.ToOle(SystemColors.Control))))
    End Sub

    ''' <summary>
    ''' Must run after DisableQuickFilterControls, because every advanced control also requires
    ''' cboField.Enabled; edit, delete and apply additionally need at least one entry in the saved
    ''' filter combo.
    ''' </summary>
    Private Sub DisableAdvFilterControls(Optional ByVal blnEnableDisableFlag As Boolean = True)

        ' Starts disabled so an empty filter combo stays disabled without reaching the check
        ' below.
        Me.cboAdvancedFilters.Enabled = False
        Me.tbrAdvFilter.Items.Item("newfilter").Enabled = False


        'IF ANY FILTER IS AVAILABLE
        If cboAdvancedFilters.Items.Count > 0 Then

            cboAdvancedFilters.Enabled = blnEnableDisableFlag And cboField.Enabled
        End If


        If cboAdvancedFilters.Enabled Then cboAdvancedFilters.BackColor = SystemColors.Window Else cboAdvancedFilters.BackColor = SystemColors.Control

        tbrAdvFilter.Items.Item("newfilter").Enabled = blnEnableDisableFlag And cboField.Enabled
        tbrAdvFilter.Items.Item("editfilter").Enabled = Not (cboAdvancedFilters.Items.Count = 0) And blnEnableDisableFlag And cboField.Enabled
        tbrAdvFilter.Items.Item("deletefilter").Enabled = Not (cboAdvancedFilters.Items.Count = 0) And blnEnableDisableFlag And cboField.Enabled
        cmdApplyAdvFilter.Enabled = Not (cboAdvancedFilters.Items.Count = 0) And blnEnableDisableFlag And cboField.Enabled

    End Sub
#End Region

#Region "Field names for filters "

    ''' <summary>
    ''' Builds a bracketed list from the grid's column headers: headers "Object Name" and "Name"
    ''' give "[Object Name],[Name]", and a grid with no columns gives an empty string. The parameter
    ''' is typed Object, so the member calls are late-bound.
    ''' </summary>
    Private Function GetReportFieldNames(ByRef grdReportData As Object) As String

        Dim k As Short
        Dim sFieldNameList As String = String.Empty

        'CREATE A LIST OF FIELD NAMES
        If grdReportData.ColumnCount > 0 Then
            sFieldNameList = sFieldNameList & "[" & grdReportData.Columns(0).HeaderText & "]"
            For k = 1 To grdReportData.columnCount - 1
                sFieldNameList = sFieldNameList & "," & "[" & grdReportData.Columns(k).HeaderText & "]"
            Next k
        End If
        GetReportFieldNames = sFieldNameList

    End Function

    ''' <summary>
    ''' Adds the record under its lowercased ReportIdentifier only when that key is not yet present,
    ''' returning True; a duplicate key, a Nothing collection or a Nothing record leaves the
    ''' collection unchanged and returns False.
    ''' </summary>
    Private Function AddReportInfoObject(ByRef colReportInfoItems As Collection, ByRef objReportInfo As ReportFilter) As Boolean
        On Error Resume Next
        AddReportInfoObject = False

        If colReportInfoItems Is Nothing Then Exit Function

        If objReportInfo Is Nothing Then Exit Function

        Dim objExisting As ReportFilter
        Dim strKey As String = LCase(objReportInfo.ReportIdentifier)

        Err.Clear()

        ' The lookup succeeding means the key exists; the raised error when it is missing is what
        ' allows the add.
        objExisting = CType(colReportInfoItems.Item(strKey), ReportFilter)

        If Err.Number <> 0 Then
            'Item is not found, hence add it
            Err.Clear()
            colReportInfoItems.Add(objReportInfo, strKey)
            AddReportInfoObject = True
        End If

    End Function
#End Region

#Region "MDI toolbar and menu items"

    ''' <summary>
    ''' With no open report windows, or when asked to disable all, the connect, new window, refresh,
    ''' exit, export and paste items are turned off; otherwise new window and connect stay off,
    ''' refresh and exit are enabled, and export and paste need at least one grid row.
    ''' </summary>
    Public Sub InvalidateMDIToolBar(ByRef blnDisableAllButtons As Boolean)

        On Error Resume Next
        Dim blnCan As Boolean
        Dim blnCanExport As Boolean

        With My.Forms.MainForm
            'THESE ARE THE MAIN MENU BUTTONS THAT ARE NOT RELATED TO OBJECTS 
            'IMPORTED FROM ACTIVE DIRECTORY
            If ReportConstants.giActiveWindowsCount = 0 Or blnDisableAllButtons Then
                'NO OPEN SUBWINDOWS

                .mnuFileConnectAs.Enabled = False
                .mnuFileNewWindow.Enabled = False

                .mnuViewRefreshData.Enabled = False
                .ExitMenuItem.Enabled = False
                .mnuFileExport.Enabled = False

                .PasteMenuItem.Enabled = False
            Else
                ' A row count is never negative, so blnCan is True whenever this branch runs.
                blnCan = (Me.grdReportData.RowCount >= 0)
                blnCanExport = (Me.grdReportData.RowCount >= 1)


                .mnuFileNewWindow.Enabled = False
                .mnuFileConnectAs.Enabled = False
                .ExitMenuItem.Enabled = blnCan

                .mnuViewRefreshData.Enabled = blnCan
                .mnuFileExport.Enabled = blnCanExport

                .PasteMenuItem.Enabled = blnCanExport
            End If
        End With

    End Sub

#End Region

#Region "Report toolbar: Refresh, Print, E-mail, Export"

    ''' <summary>
    ''' True disables every report toolbar button and the find controls; otherwise Refresh is
    ''' enabled and customise, preview, export, find and, under the Advanced licence, e-mail need at
    ''' least one grid row.
    ''' </summary>
    Public Sub InvalidateToolBar(Optional ByRef blnDisableAllButtons As Boolean = False)

        If blnDisableAllButtons Then

            Me.Refreshdata.Enabled = False
            Me.customize.Enabled = False
            Me.Preview.Enabled = False
            Me.Export.Enabled = False
            Me.Email.Enabled = False

            Me.FindValueBox.Enabled = False
            Me.FindDataButton.Enabled = False
            Me.FindLabel.Enabled = False

        Else

            Dim blnCan As Boolean

            blnCan = (Me.grdReportData.RowCount >= 1)

            Me.Refreshdata.Enabled = (Me.grdReportData.RowCount >= 0)
            Me.customize.Enabled = blnCan
            Me.Preview.Enabled = blnCan

            Me.Export.Enabled = blnCan

            ' E-mail also depends on the licence, matching OnLoad, which hides the button under
            ' the Standard licence.
            If StartupHelpers.gLicenseTypeValue = EVRENOManager60.Support.Common.LicenseTypeEnum.LicenseTypeAdvanced Then
                Me.Email.Enabled = blnCan
            Else
                Me.Email.Enabled = False
            End If

            Me.FindValueBox.Enabled = blnCan
            Me.FindDataButton.Enabled = blnCan
            Me.FindLabel.Enabled = blnCan

        End If

        ' The find box background follows its enabled state in both branches.
        If Me.FindValueBox.Enabled Then Me.FindValueBox.BackColor = SystemColors.Window Else Me.FindValueBox.BackColor = SystemColors.Control
    End Sub

#End Region

#Region "Update report filter status in the bottom left corner "
    ''' <summary>
    ''' Shows "Filter: Applied" when the record holds either a saved filter name or a quick filter
    ''' condition.
    ''' </summary>
    Private Sub UpdateReportFilterStatus(ByRef objReportInfo As ReportFilter)

        'Objective: Check if filter is applied else set the message - Filter: NOT APPLIED.
        Dim strFilter As String
        Dim strQuickFilterCondition As String
        strFilter = objReportInfo.SavedFilterName
        strQuickFilterCondition = objReportInfo.QuickFilterCondition

        If Not String.IsNullOrEmpty(strFilter) Or Not String.IsNullOrEmpty(strQuickFilterCondition) Then
            lblReportFilterStatus.Text = "Filter: Applied"
        Else
            lblReportFilterStatus.Text = "Filter: Not Applied"
        End If

    End Sub
#End Region

#Region "Actions on Advanced filter "
    ''' <summary>
    ''' Refills the given combo with the saved filters for the current report ID: a "--No Filter
    ''' Applied--" entry with item data -1 comes first, then each filter name with item data 0,
    ''' which is why the handlers treat item data 0 as a saved filter. If no filters come back the
    ''' combo stays empty, which keeps the advanced filter controls disabled.
    ''' </summary>
    Private Sub LoadSavedFilters(ByRef cboAdvancedFilters As ComboBox)

        Dim i As Short
        Dim shtComboIndex As Short
        Dim savedfiltInf As SavedFilterManager
        Dim arrFilters As Object = Nothing

        Try
            Cursor.Current = Cursors.WaitCursor

            'CLEAR THE ADVANCED REPORT FILTERS COMBO BOX
            cboAdvancedFilters.Items.Clear()

            savedfiltInf = New SavedFilterManager

            'FETCH ALL THE FILTERS DEFINED FOR THIS REPORT FROM INSIDE THE CACHE
            Call savedfiltInf.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, EVRENOManager60.Support.Common.CurrentPath(""))

            If savedfiltInf.GetSavedFilters(CurrentReportIDWithSearchCriteria, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypePowerSearch, arrFilters) Then

                If Not IsNothing(arrFilters) Then

                    'LOAD THEM INTO THE REPORT FILTERS COMBO AND DISPLAY INITIALLY THE FIRST
                    'AVAILABLE FILTER,IF ANY
                    'set the first options as "Apply no filters'.
                    shtComboIndex = cboAdvancedFilters.Items.Add("--No Filter Applied--")
                    VB6.SetItemData(cboAdvancedFilters, 0, -1)

                    'LOOP THROUGH AND FILL THE COMBO
                    For i = 0 To CShort(UBound(arrFilters))

                        ' The upper bound is converted to Short, so the loop assumes the returned
                        ' array has fewer entries than Short can count.
                        cboAdvancedFilters.Items.Add(New VB6.ListBoxItem(CStr(arrFilters(i)), 0))

                    Next i
                End If
            End If
            ' Selecting index 0 shows "--No Filter Applied--" after each reload.
            If cboAdvancedFilters.Items.Count > 0 Then cboAdvancedFilters.SelectedItem = cboAdvancedFilters.Items.Item(0)

        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmADReports", "LoadSavedFilters", "")
        Finally
            savedfiltInf = Nothing
            If Not IsNothing(arrFilters) Then arrFilters = Nothing
            Cursor.Current = Cursors.Default
        End Try

    End Sub
#End Region

#Region "Report toolbar buttons"
    ''' <summary>
    ''' Dispatches by the clicked item's name: Refresh re-collects with CollectData(True, False),
    ''' Export and E-mail share ExportOrEmailCurrentReport, and customise opens the column dialog.
    ''' </summary>
    Private Sub ReportToolbarButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Export.Click, Preview.Click, Email.Click, Refreshdata.Click, customize.Click
        Dim objButton As System.Windows.Forms.ToolStripItem = CType(sender, System.Windows.Forms.ToolStripItem)
        Me.Refresh()

        Select Case objButton.Name
            Case "Refreshdata"
                Call Me.CollectData(True, False)
            Case "Export"
                ExportOrEmailCurrentReport(objButton.Name)
            Case "Email"
                ExportOrEmailCurrentReport(objButton.Name)
            Case "customize"
                OpenCustomizeDialog()
        End Select
    End Sub
#End Region

#Region "Customization"

    ''' <summary>
    ''' Checked with normal text and "(Applied)" when the column set is customised; unchecked with
    ''' red text otherwise.
    ''' </summary>
    Public Sub SetCustomized(ByRef ABFilteredFlag As Boolean)

        If ABFilteredFlag Then
            customize.Checked = True
            Me.customize.Text = "Add/Remove columns (Applied)"
            customize.ForeColor = System.Drawing.SystemColors.WindowText

        Else
            customize.Checked = False
            Me.customize.Text = "Add/Remove columns"

            customize.ForeColor = System.Drawing.Color.Red
        End If

    End Sub
#End Region

#Region "Find values in the grid"

    ''' <summary>
    ''' Resets every cell's background before searching, so clicking with an empty box only clears
    ''' earlier highlights; a non-empty trimmed value is searched only when the grid has rows.
    ''' </summary>
    Private Sub FindDataButton_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles FindDataButton.Click

        Dim objFindData As ReportSearcher
        Dim strSearchData As String

        grdReportData.Focus()

        Dim grdData As DataGridView = grdReportData
        grdData.DefaultCellStyle.BackColor = ReportConstants.CELL_DEFAULT_BACK_COLOR
        Call ReportFunctions.ClearGridDefaultBackColor(grdData, ReportConstants.CELL_DEFAULT_BACK_COLOR)

        'Check if the textbox has any data
        If Len(Trim(FindValueBox.Text)) = 0 Then Exit Sub

        If grdData.RowCount >= 1 Then
            strSearchData = Trim(FindValueBox.Text)
            objFindData = New ReportSearcher
            objFindData.FindDataInReport(grdData, strSearchData)
            objFindData = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Enter runs the find with focus moved to the grid, then returns focus to the box so the user
    ''' can keep typing.
    ''' </summary>
    Private Sub FindValueBox_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles FindValueBox.KeyPress
        Dim KeyAscii As Integer = AscW(eventArgs.KeyChar)
        If KeyAscii = System.Windows.Forms.Keys.Enter Then
            'SEND A CLICK MESSAGE TO FIND THE VALUE
            grdReportData.Focus()
            FindDataButton_Click(FindDataButton, New System.EventArgs())
            FindValueBox.Focus()
        End If

        eventArgs.KeyChar = ChrW(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

#End Region

#Region "Export or E-mail"
    ''' <summary>
    ''' Adds a sort before exporting or e-mailing: the grid's sorted column, or [Account Name] when
    ''' nothing is sorted. The check for an existing "ORDER BY" stops a second export from adding
    ''' another, because the appended text is kept in the field.
    ''' </summary>
    Public Sub ExportOrEmailCurrentReport(ByVal strAction As String)
        Me.Refresh()
        Dim strOrdrByField As String = ""

        ' Add the sort order to the Export query.
        If Not (String.IsNullOrEmpty(m_strExportReportTableName)) Then
            ' Check for Order By clause in the export query.
            If (Not (m_strExportReportTableName.Contains("ORDER BY"))) Then
                ' For a grid sorted on "Name", "Select ... from T" becomes "Select ... from T
                ' ORDER BY [Name]".
                If (Not (IsNothing(grdReportData.SortedColumn))) Then
                    strOrdrByField = grdReportData.SortedColumn.HeaderText.Trim()
                    m_strExportReportTableName = m_strExportReportTableName & Space(1) & "ORDER BY" & " [" & strOrdrByField & "]"
                Else
                    m_strExportReportTableName = m_strExportReportTableName & Space(1) & "ORDER BY" & " [Account Name]"
                End If
            End If
        End If

        ' With no recorded query nothing is shown and the failure is only logged.
        If Not (String.IsNullOrEmpty(m_strExportReportTableName)) Then
            If (String.Compare(strAction, "Export", True) = 0) Then

                ReportFunctions.ShowExportViewer(m_strExportReportTableName, ReportConstants.ExportOrViewAction.ShowExportDialog, ReportDataBasePath, CurrentReportName, DomainName & "(" & DCName & ")", "", False)
            ElseIf (String.Compare(strAction, "email", True) = 0) Then
                ReportFunctions.ShowNewEmailDialog(CurrentReportName, DomainName & "(" & DCName & ")", m_strExportReportTableName, ReportDataBasePath, True, False, grdReportData.Rows.Count)
            End If
        Else

            StartupHelpers.WriteToLog(Err.Number, "Unable to Export/E-mail Report. ExportQuery is empty for RS", "frmPowerSearchReports", "ExportOrEmailCurrentReport", "")

        End If

    End Sub

#End Region


#Region "Event Associated with custom Option"

    ''' <summary>
    ''' Offers every field this search can produce, preselecting the grid's current columns; when
    ''' the dialog reports a change, it rebuilds the SELECT from the chosen list plus the active
    ''' filter clause, reloads the grid and quick filter fields, restores the quick filter
    ''' selections and records the customised state for later saved filter applications.
    ''' </summary>
    Public Sub OpenCustomizeDialog()

        Dim objPowerSearch As EVRENOManager60.PowerSearch
        Dim lNewGrpSelectedFieldsInfo As CustomSelectionInfo
        Dim lFormFieldPickFromList As frmCustomView
        Dim strReportQuery As String = String.Empty 'variable holding custom query
        Dim strSelectedFields As String
        Dim strQuery As String 'variable to execute the resultant query
        Dim strModifiedField As String = String.Empty
        strQuery = String.Empty
        strSelectedFields = String.Empty

        Try
            Dim varFieldList As Object
            Dim varSelectedFieldList As Object
            Dim selFieldcombItemTxt As String
            Dim selFieldOperatorItemTxt As String
            Dim selFieldValueTxt As String
            Dim enumTabType As EVRENOManager60.Support.Common.ReportTypeEnum

            objPowerSearch = New EVRENOManager60.PowerSearch
            objPowerSearch.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
            objPowerSearch.AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")

            ' Uses the same flags as the search so the dialog lists the fields this report can
            ' contain.
            varFieldList = objPowerSearch.GetAllFields(m_strPermissionType, m_blnIsDelegationTasksSelected, m_blnIsExactMatchForPermissions, m_blnIncludeSID, False, m_blnShowSpecific, m_blnIncludeGroupMemberShip)
            objPowerSearch = Nothing

            lNewGrpSelectedFieldsInfo = New CustomSelectionInfo
            lNewGrpSelectedFieldsInfo.DefaultFieldList = varFieldList

            ' Headers are stripped of brackets and split on commas, so "[Object Name],[Name]"
            ' becomes "Object Name" and "Name"; with no columns every field is preselected.
            strSelectedFields = Me.GetReportFieldNames(grdReportData)
            If Not String.IsNullOrEmpty(strSelectedFields) Then
                strSelectedFields = strSelectedFields.Replace("[", String.Empty)
                strSelectedFields = strSelectedFields.Replace("]", String.Empty)
                varSelectedFieldList = strSelectedFields.Split(CChar(","))
                lNewGrpSelectedFieldsInfo.SelectedFieldList = varSelectedFieldList
            Else
                lNewGrpSelectedFieldsInfo.SelectedFieldList = varFieldList
            End If

            lNewGrpSelectedFieldsInfo.IsDirty = False
            lNewGrpSelectedFieldsInfo.ReportID = GetCurrentReportID()
            lNewGrpSelectedFieldsInfo.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypePowerSearch

            lFormFieldPickFromList = New frmCustomView

            lFormFieldPickFromList.CustomViewSelectionInfo = lNewGrpSelectedFieldsInfo
            Call lFormFieldPickFromList.ShowDialog(My.Forms.MainForm)

            'UPDATE THE REPORTVIEW IF THE COLUMN ORDER IS CHANGED OR THE COLUMNS
            'HAVE BEEN ADDED OR DELETED
            If (lNewGrpSelectedFieldsInfo.IsDirty = True) Then

                ' The dialog returns its choice as a comma-separated list that becomes the new
                ' SELECT list of a distinct query on the report table.
                If Not String.IsNullOrEmpty(lNewGrpSelectedFieldsInfo.CommaSeperatedSelectedFieldList) Then
                    strQuery = "Select distinct " & lNewGrpSelectedFieldsInfo.CommaSeperatedSelectedFieldList & " from " & m_strReportTableName
                End If
                'TAKE CARE OF POSSIBLE REPORT FILTER
                If Not String.IsNullOrEmpty(m_strCurrentFilterClause) Then
                    ' Appending the stored clause keeps the quick or saved filter that was active
                    ' before the column change.
                    strQuery = strQuery & " " & m_strCurrentFilterClause 'Check the Filter clause
                End If

                enumTabType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypePowerSearch
                Call ReportFunctions.SetGridPropertiesForTabType(enumTabType, grdReportData)

                'ACTUALLY READ FROM THE REPORT FILE AND REPOPULATE
                'TAKE CARE OF THE GRID
                Call ReportFunctions.FillDGridEx(grdReportData, strQuery, ReportDataBasePath, "PowerSearch", DataGridViewColumnSortMode.Automatic, False)

                ' Captured before the combos are cleared so the quick filter selections can be put
                ' back after the reload. A combo with no selected item gives an empty string.
                selFieldcombItemTxt = If(cboField.SelectedIndex >= 0, cboField.Items.Item(cboField.SelectedIndex).ToString, String.Empty)
                selFieldOperatorItemTxt = If(cboOperator.SelectedIndex >= 0, cboOperator.Items.Item(cboOperator.SelectedIndex).ToString, String.Empty)
                selFieldValueTxt = txtValue.Text

                cboField.Items.Clear()
                cboOperator.Items.Clear()
                txtValue.Text = String.Empty

                ' The field combo is rebuilt from the new columns only when rows came back;
                ' otherwise it stays empty and the quick filter is disabled.
                If grdReportData.RowCount > 0 Then
                    'Load the Fields Combo
                    m_strFieldNames = Me.GetReportFieldNames(grdReportData)
                    m_objReportDataSource.LoadFieldsToCombo(cboField, m_strFieldNames)

                End If

                Call DisableQuickFilterControls(True)

                Call DisableAdvFilterControls(True)

                If cboField.Items.Count > 0 AndAlso Not String.IsNullOrEmpty(selFieldcombItemTxt) Then
                    cboField.Text = selFieldcombItemTxt
                    cboOperator.Text = selFieldOperatorItemTxt
                    txtValue.Text = selFieldValueTxt
                End If

                'SHOW THE GRID
                Call ShowGrid()

                'MANAGE THE TOOLBAR AND THE REPORT TOOLBAR
                Call Me.InvalidateMDIToolBar(False)

                If lNewGrpSelectedFieldsInfo.IsCustomized = True Then
                    Me.Tag = "C"
                Else
                    Me.Tag = String.Empty
                End If

                ' Stored so cmdApplyAdvFilter_Click can keep this column set when a saved filter
                ' is applied later.
                m_blnIsCustomized = lNewGrpSelectedFieldsInfo.IsCustomized
                m_strNewSelectedFields = lNewGrpSelectedFieldsInfo.CommaSeperatedSelectedFieldList

                Call Me.SetCustomized(Me.Tag.Contains("C"))

                Call Me.InvalidateToolBar(False)

                m_strExportReportTableName = ""
                m_strExportReportTableName = strQuery


            End If

        Catch ex As Exception
            StartupHelpers.WriteToLog(MODULE_NAME, "OpenCustomizeDialog", ex.Message, 0, "", "")
        Finally
            lNewGrpSelectedFieldsInfo = Nothing
            objPowerSearch = Nothing


        End Try

    End Sub

#End Region

#Region "Report identifier"
    ''' <summary>
    ''' Builds "psearch" plus a suffix for each set flag in fixed order: delegation "-Dele", exact
    ''' match "-Exa", SID "-Sid", show specific "-spe", group membership "-gro". With delegation and
    ''' SID set the result is "psearch-Dele-Sid", stored in the filter collection as
    ''' "psearch-dele-sid".
    ''' </summary>
    Private Function GetCurrentReportID() As String
        Dim strSuffix As String = String.Empty

        If m_blnIsDelegationTasksSelected Then strSuffix = strSuffix & "-Dele"
        If m_blnIsExactMatchForPermissions Then strSuffix = strSuffix & "-Exa"
        If m_blnIncludeSID Then strSuffix = strSuffix & "-Sid"
        If m_blnShowSpecific Then strSuffix = strSuffix & "-spe"
        If m_blnIncludeGroupMemberShip Then strSuffix = strSuffix & "-gro"

        strSuffix = strSuffix.Trim()
        strSuffix = "psearch" & strSuffix
        GetCurrentReportID = strSuffix
        strSuffix = Nothing
    End Function
#End Region

#Region "Grid events"

    ''' <summary>
    ''' On every cell paint, ReportFunctions.MergeSelectedRow is called once per column index.
    ''' </summary>
    Private Sub grdReportData_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles grdReportData.CellPainting
        Dim intColumn As Integer
        For intColumn = 0 To grdReportData.ColumnCount
            ReportFunctions.MergeSelectedRow(grdReportData, intColumn, e)
        Next intColumn
    End Sub

    ''' <summary>
    ''' The context-menu key opens the grid menu at the grid's top-left corner.
    ''' </summary>
    Private Sub grdReportData_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles grdReportData.KeyUp
        If eventArgs.KeyCode = System.Windows.Forms.Keys.Apps Then
            ShowShortcutMenu(EVRENOManager60.Support.Common.enumSourceControl.SourceControlGrid, Nothing, 0, 0)

        End If
    End Sub

    ''' <summary>
    ''' A right click opens the grid menu at the click point in grid coordinates.
    ''' </summary>
    Private Sub grdReportData_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles grdReportData.MouseDown

        'WHEN A ROW IS CLICKED ON WITH THE RIGHT MOUSE BUTTON THEN
        'BRING UP THE SHORTCUT MENU COMMANDS
        If eventArgs.Button = System.Windows.Forms.MouseButtons.Right Then
            ShowShortcutMenu(EVRENOManager60.Support.Common.enumSourceControl.SourceControlGrid, Nothing, eventArgs.X, eventArgs.Y)

        End If

    End Sub
#End Region

#End Region

End Class
End Namespace
