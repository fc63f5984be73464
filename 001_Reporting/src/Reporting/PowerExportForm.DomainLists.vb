' Fills domain and domain-controller list boxes and exposes form state through properties that
' read and write private fields. FillDomainList builds the domain list from one supplied name.
' LoadDomainsFromDatabase builds it from the tblDomains table. LoadScheduledHosts then selects the
' domain and host saved for a scheduled task, adding them if the lists lack them. Throughout,
' SetItemData marks prompt or placeholder entries with -1 and real entries with 0. The fill
' routines show the wait cursor while they run and select the first entry when they finish.
#Region "Imports"

Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.Compatibility.VB6

#End Region
Namespace Reporting
    Partial Friend Class PowerExportForm
        Inherits System.Windows.Forms.Form
#Region "Fundamentals"

#End Region

#Region "Initializations and Declarations"

        ''' <summary>
        ''' Hands back the ReportTreeview reference itself, so callers work on the form's own
        ''' control.
        ''' </summary>
        Public Property SelectedNodeTreeview() As System.Windows.Forms.TreeView
            Get
                Return ReportTreeview
            End Get
            Set(ByVal Value As System.Windows.Forms.TreeView)
                ReportTreeview = Value
            End Set
        End Property

        ''' <summary>
        ''' This property and the name properties below store and return their values as given,
        ''' without validation.
        ''' </summary>
        Public Property AzureSelectedReport() As String
            Get
                Return _azureSelectedReport
            End Get
            Set(ByVal Value As String)
                _azureSelectedReport = Value
            End Set
        End Property

        Public Property AzureSelectedReportParentName() As String
            Get
                Return _azureSelectedReportParentName
            End Get
            Set(ByVal Value As String)
                _azureSelectedReportParentName = Value
            End Set
        End Property

        Public Property AzureTenantName() As String
            Get
                Return _azureTenantName
            End Get
            Set(ByVal Value As String)
                _azureTenantName = Value
            End Set
        End Property

        Public Property ReportTableName() As String
            Get
                Return _reportTableName
            End Get
            Set(ByVal Value As String)
                _reportTableName = Value
            End Set
        End Property

        Public Property ReportParentTablename() As String
            Get
                Return _reportParentTableName
            End Get
            Set(ByVal Value As String)
                _reportParentTableName = Value
            End Set
        End Property

        ''' <summary>
        ''' Only stores the flag; this property does nothing to the grid itself.
        ''' </summary>
        Public Property ObjectNameFilledInGrid() As Boolean
            Get
                Return _objectNameFilled
            End Get
            Set(ByVal Value As Boolean)
                _objectNameFilled = Value
            End Set
        End Property

#End Region

#Region "Procedures"

        ''' <summary>
        ''' Builds the list without a database. A domain of "CORP" yields the prompt (-1) at index 0
        ''' and "CORP" (0) at index 1. Nothing or "" yields the single entry "NO DOMAIN SELECTED FOR
        ''' EVALUATION" (-1). ListBoxName is late-bound and must offer Items and SelectedItem.
        ''' </summary>
        Private Sub FillDomainList(ByRef ListBoxName As Object, ByVal strDomain As String)
            Dim OpenDB, GetReport As Object
            Dim cnt As Short
            Dim AddStatus As Boolean
            OpenDB = Nothing
            GetReport = Nothing
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ListBoxName.Items.Clear()
            AddStatus = False
            If Not String.IsNullOrEmpty(strDomain) Then
                ListBoxName.Items.Add(New VB6.ListBoxItem("=======SELECT A DOMAIN=======", -1))
                ' Items.Add returns the new index, which SetItemData uses to tag this entry as a
                ' real domain.
                cnt = ListBoxName.items.Add(strDomain)
                SetItemData(ListBoxName, cnt, 0)
                AddStatus = True
            Else
                AddStatus = False
                cnt = ListBoxName.items.Add("NO DOMAIN SELECTED FOR EVALUATION")
                SetItemData(ListBoxName, cnt, -1)
            End If
            ' Both branches add an entry, so index 0 is selected. For a named domain that entry is
            ' the prompt, so the user must still pick the domain.
            If ListBoxName.Items.Count <> 0 Then
                ListBoxName.SelectedItem = ListBoxName.Items.Item(0)
            End If
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Sub

#End Region

#Region "BuiltinCheck"

        ''' <summary>
        ''' Reads and writes ReportObjectKind directly.
        ''' </summary>
        Public Property BuiltinReportType() As ReportConstants.BuiltinReportType
            Get
                Return ReportObjectKind
            End Get
            Set(ByVal Value As ReportConstants.BuiltinReportType)
                ReportObjectKind = Value
            End Set
        End Property

#End Region

#Region "DeviceCheck"
        ''' <summary>
        ''' Reads every domain name from the database file resolved by CurrentPath. The query uses a
        ''' forward-only, read-only cursor. If the connection or the query fails, the list stays
        ''' empty and nothing is selected.
        ''' </summary>
        Private Sub LoadDomainsFromDatabase(ByRef ListBoxName As Object)
            Dim OpenDB, GetReport As Object
            Dim cnt As Short
            Dim AddStatus As Boolean
            OpenDB = Nothing
            GetReport = Nothing
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ListBoxName.Items.Clear()
            AddStatus = False
            If OpenConnection(OpenDB, EVRENOManager60.Support.Common.CurrentPath("EVRENOMain.lst")) = True Then
                If OpenRecordSet(GetReport, "Select [Domain Name] from tblDomains", OpenDB, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) = True Then
                    ' The prompt is added only when at least one row exists. An empty table gives
                    ' only "NO DOMAIN FOUND" (-1), and the loop below then adds nothing.
                    If Not GetReport.EOF Then
                        ListBoxName.Items.Add(New VB6.ListBoxItem("=======SELECT A DOMAIN=======", -1))
                        AddStatus = True
                    Else
                        AddStatus = False
                        cnt = ListBoxName.items.Add("=======NO DOMAIN FOUND=======")
                        SetItemData(ListBoxName, cnt, -1)
                    End If
                    Do While Not GetReport.EOF
                        ' Each domain name becomes its own entry, tagged 0, in table order.
                        cnt = ListBoxName.Items.Add(GetReport("Domain Name").Value)
                        SetItemData(ListBoxName, cnt, 0)
                        GetReport.MoveNext()
                    Loop
                    ' The recordset is closed before its connection. Both closes happen only on
                    ' the paths where each was opened.
                    CloseRecordset(GetReport, True)
                End If
                CloseConnection(OpenDB)
            End If
            If ListBoxName.Items.Count <> 0 Then
                ListBoxName.SelectedItem = ListBoxName.items.Item(0)
            End If
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Sub

        ''' <summary>
        ''' Any OnParameterChanged raised by objfrmOptions sets the flag; it is never cleared here.
        ''' </summary>
        Private Sub MarkOptionsChanged() Handles objfrmOptions.OnParameterChanged
            _optionsChanged = True
        End Sub
#End Region

#Region "Schedule"
        ''' <summary>
        ''' Only the first row matching the task name is read. The lists are not cleared, so they
        ''' should already be filled, for example by LoadDomainsFromDatabase.
        ''' </summary>
        Private Sub LoadScheduledHosts(ByVal strSourceFormName As String, ByRef lstDomainName As Object, ByRef lstDCName As Object)
            Dim OpenTempDB, GetDetails As Object
            Dim strDomainName, strHostName As String
            Dim blnFound As Boolean
            Dim iCnt, idx As Short
            OpenTempDB = Nothing : GetDetails = Nothing
            If OpenConnection(OpenTempDB, EVRENOManager60.Support.Common.CurrentPath("EVRENOTmpScheduleInfo.ark")) = True Then
                If OpenRecordSet(GetDetails, "Select * from tblScheduledHosts where [Task Name] = " & Quotes(strSourceFormName), OpenTempDB, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) = True Then
                    If Not GetDetails.EOF Then
                        strDomainName = GetDetails("Domain Name").Value
                        strHostName = GetDetails("Host Name").Value
                        blnFound = False
                        ' The comparison is case-insensitive, so a saved "corp" selects a listed
                        ' "CORP". The first match wins.
                        For iCnt = 0 To lstDomainName.Items.Count - 1
                            If LCase(strDomainName) = LCase(lstDomainName.Items.Item(iCnt)) Then
                                lstDomainName.SelectedItem = lstDomainName.Items.Item(iCnt)
                                blnFound = True
                                Exit For
                            End If
                        Next
                        ' When no entry matches, a prompt and then the saved domain are appended
                        ' after the existing entries, and the saved domain is selected.
                        If blnFound = False Then
                            lstDomainName.Items.Add(New VB6.ListBoxItem("=======SELECT A DOMAIN=======", -1))
                            idx = lstDomainName.Items.Add(strDomainName)
                            SetItemData(lstDomainName, idx, 0)
                            lstDomainName.SelectedItem = lstDomainName.Items.Item(idx)
                        End If
                        ' The flag is reset so the controller search starts unmatched.
                        blnFound = False
                        For iCnt = 0 To lstDCName.Items.Count - 1
                            If LCase(strHostName) = LCase(lstDCName.Items.Item(iCnt)) Then
                                lstDCName.SelectedItem = lstDCName.Items.Item(iCnt)
                                blnFound = True
                                Exit For
                            End If
                        Next
                        If blnFound = False Then
                            ' This prompt is tagged -1 through SetItemData, not with a ListBoxItem
                            ' as for domains. The host that follows is tagged 0.
                            idx = lstDCName.Items.Add("=SELECT A DOMAIN CONTROLLER=")
                            SetItemData(lstDCName, idx, -1)
                            idx = lstDCName.Items.Add(strHostName)
                            SetItemData(lstDCName, idx, 0)
                            lstDCName.SelectedItem = lstDCName.items.Item(idx)
                        End If
                    End If
                    ' This runs whether or not a row was found.
                    CloseRecordset(GetDetails, True)
                End If
                CloseConnection(OpenTempDB)
            End If
        End Sub
#End Region

    End Class
End Namespace
