' Shared helpers for a Windows Forms reporting UI: connection settings kept in public fields
' behind pass-through properties, Access database access through late-bound ADO objects, and
' routines that fill a TreeView with domain nodes. Database callers open a connection with
' OpenConnection, work on it, then release it with CloseConnection, which also clears the caller's
' variable. The tree routines share one busy cycle: wait cursor, window updates locked,
' gblnProcessing set and form disabled, then all restored in reverse once the nodes are built.
' Domain nodes are recognised by the image key "computers" and get child nodes according to the
' report type passed in.
Imports Microsoft.VisualBasic.Compatibility

Namespace Reporting
Partial Module ReportFunctions
    Const ModuleName As String = "mFunctions"
    #Region "API"
    Private Declare Auto Function LookupAccountName Lib "advapi32.dll" Alias "LookupAccountName" (ByVal lpSystemName As String, ByVal lpAccountName As String, ByVal Sid As IntPtr, ByRef cbSid As Integer, ByVal ReferencedDomainName As String, ByRef cchReferencedDomainName As Integer, ByRef peUse As Integer) As Boolean
    Public Declare Auto Function ConvertSidToStringSid Lib "advapi32.dll" (ByVal pSID As IntPtr, ByRef ptrSid As IntPtr) As Boolean
    ''' <summary>
    ''' DestroyIcon frees the native handle that Bitmap.GetHicon allocates; IconFromBitmap calls it
    ''' once the handle has been cloned.
    ''' </summary>
    Private Declare Function DestroyIcon Lib "user32" (ByVal hIcon As IntPtr) As Boolean
    #End Region

    ''' <summary>
    ''' A window icon made from a bitmap. The icon handle that GetHicon creates is copied into the
    ''' icon and then destroyed, so no handle is left behind each time a window loads.
    ''' </summary>
    Public Function IconFromBitmap(ByVal objBitmap As System.Drawing.Bitmap) As System.Drawing.Icon
        Dim hIcon As IntPtr = objBitmap.GetHicon
        ' Icon.FromHandle wraps the handle without owning it, so the Clone must be taken before
        ' DestroyIcon runs; the clone stays valid after the handle is freed.
        IconFromBitmap = CType(System.Drawing.Icon.FromHandle(hIcon).Clone, System.Drawing.Icon)
        DestroyIcon(hIcon)
    End Function

#Region "Shared Variables"

    ''' <summary>
    ''' The backing fields are Public and start as Nothing, so code may read or write them directly
    ''' and the property wrappers below return the same values.
    ''' </summary>
    Public HostValue As String = Nothing
    Public UserValue As String = Nothing
    Public PasswordValue As String = Nothing
    Public domainValue As String = Nothing
    Public AzureUserValue As String = Nothing
    Public AzureTenantValue As String = Nothing
#End Region

    Public gProductLongName As String = "ARK for Active Directory"
    Public gProductShortName As String = "EVRENO"

#Region "Public properties"
    ''' <summary>
    ''' Each property below only passes its field through, with no validation or trimming.
    ''' </summary>
    Public Property AzureUserName() As String
        Get
            Return AzureUserValue
        End Get
        Set(ByVal value As String)
            AzureUserValue = value
        End Set
    End Property
    Public Property AzureTenantName() As String
        Get
            Return AzureTenantValue
        End Get
        Set(ByVal value As String)
            AzureTenantValue = value
        End Set
    End Property
    Public Property HostName() As String
        Get
            Return HostValue
        End Get
        Set(ByVal value As String)
            HostValue = value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return UserValue
        End Get
        Set(ByVal Value As String)
            UserValue = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return PasswordValue
        End Get
        Set(ByVal Value As String)
            PasswordValue = Value
        End Set
    End Property

    Public Property DomainName() As String
        Get
            Return domainValue
        End Get
        Set(ByVal Value As String)
            domainValue = Value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' This function deletes records from a table of the Access database
    ''' </summary>
    ''' <param name="strTableName">Database table from which records need to be deleted</param>
    ''' <param name="strDBName">Database to connect to</param>
    ''' <returns>1) true if successful </returns>
    ''' <remarks>None</remarks>
    Public Function Zap(ByVal strTableName As String, ByVal strDBName As String, Optional ByVal strCondition As String = "") As Boolean
        ' Any runtime error in the body jumps to ErrorHandler, which returns False, logs the error
        ' and releases the connection.
        On Error GoTo ErrorHandler
        Dim objConnection As Object = Nothing
        ' When the connection cannot be opened, control reaches Exit Function and the result keeps
        ' its default of False.
        If OpenConnection(objConnection, strDBName) Then
            ' Zap("tblError", db, "Id=3") runs "Delete from tblError Where Id=3"; with an empty
            ' condition no Where clause is added and every row in the table is deleted.
            objConnection.Execute("Delete from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""), , AsyncExecuteOptions.adExecuteNoRecords)
            CloseConnection(objConnection)
            Return True
        End If
        Exit Function

ErrorHandler:
        ' objConnection can still be Nothing here, which CloseConnection handles by returning at
        ' once.
        Zap = False
        WriteToLog(Err.Number, Err.Description, ModuleName, "Zap", "")
        CloseConnection(objConnection)
    End Function
    ''' <summary>
    ''' This function open database for a particular table
    ''' </summary>
    ''' <param name="objConnection">Database connection object</param>
    ''' <param name="strDatabaseName">Database name</param>
    ''' <returns>1) true if successful</returns>
    ''' <remarks>None</remarks>
    Public Function OpenConnection(ByRef objConnection As Object, ByVal strDatabaseName As String) As Boolean
        ' An existing connection object passed in is reused; only a Nothing reference gets a new
        ' late-bound ADODB.Connection.
        Try
            OpenConnection = False
            If objConnection Is Nothing Then
                objConnection = CreateObject("ADODB.Connection")
            End If
            If Not objConnection Is Nothing Then
                With objConnection
                    ' The provider is set before Open, so strDatabaseName is opened as a Jet
                    ' database path rather than a full connection string.
                    .Provider = "Microsoft.Jet.OLEDB.4.0"
                    .Open(strDatabaseName)
                End With
                OpenConnection = True
            End If
        Catch ex As Exception
            ' On failure a created but unopened connection stays in the caller's variable, so
            ' callers still pass it to CloseConnection.
            OpenConnection = False
            WriteToLog(Err.Number, Err.Description, ModuleName, "OpenConnection", "")
        End Try
    End Function
    Public Sub CloseConnection(ByRef objConnection As Object)

        On Error GoTo ErrorHandler
        If objConnection Is Nothing Then Exit Sub

        ' State 1 means open; a closed connection skips Close but is still released below.
        If objConnection.State = 1 Then
            objConnection.Close()
        End If

        ' Because the parameter is ByRef, the caller's variable becomes Nothing, so later Is
        ' Nothing checks treat it as released.
        objConnection = Nothing
        Exit Sub

ErrorHandler:
        WriteToLog(Err.Number, Err.Description, ModuleName, "CloseConnection", "")
        ' Resume Next means a failing Close is logged and the reference is still cleared.
        Resume Next
    End Sub

    ''' <summary>
    ''' Only fills strErrorMsg and shows nothing itself; the value is left unchanged if either open
    ''' fails or tblError has no rows.
    ''' </summary>
    Public Sub ShowErrorMessage(ByVal strAction As String, ByVal strDBName As String, ByRef strErrorMsg As String)

        Dim objRecordset As Object = Nothing, objConnection As Object = Nothing

        If OpenConnection(objConnection, strDBName) Then
            If OpenRecordSet(objRecordset, "Select * from tblError", objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseServer, True) Then
                If Not objRecordset.EOF Then
                    ' Only the first row is read: an action of "Save failed" gives "Save failed",
                    ' a line break, then that row's ErrorMessage text.
                    strErrorMsg = strAction & vbCrLf & objRecordset("ErrorMessage").Value
                End If
                CloseRecordset(objRecordset, True)
            End If
            CloseConnection(objConnection)
        End If

        ' These checks release objects still set when an earlier step failed, for example a
        ' connection that was created but could not be opened.
        If Not objRecordset Is Nothing Then CloseRecordset(objRecordset, True)
        If Not objConnection Is Nothing Then CloseConnection(objConnection)
    End Sub
#Region "Fill objTreeview Subroutines"
    ''' <summary>
    ''' Builds the tree for a single domain whose DNS name is already known, unlike
    ''' FillTreeWithADDomains, which looks it up for each node.
    ''' </summary>
    Public Sub AddDomainToTree(ByRef objTreeview As System.Windows.Forms.TreeView, ByVal strDomainName As String, ByVal strDNSDomainName As String, Optional ByRef blnWithRoot As Boolean = True, Optional ByRef strSelPict As String = "computers", Optional ByRef TreeviewReportType As TreeviewReportType = TreeviewReportType.TreeviewReportTypeADObjectReports)
        Dim objDomainNode As System.Windows.Forms.TreeNode
        Dim objRootNode As System.Windows.Forms.TreeNode = Nothing
        ' Every busy-state step here is undone at the end of the sub, in reverse order.
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        objTreeview.Refresh()
        LockWindowUpdate(objTreeview.FindForm.Handle.ToInt32)
        gblnProcessing = True
        objTreeview.FindForm.Enabled = False
        objTreeview.Nodes.Clear()

        ' Node image keys such as "net", "computers" and the lowercase object names are looked up
        ' in this shared image list.
        objTreeview.ImageList = My.Forms.MainForm.img16by16
        If blnWithRoot Then
            objRootNode = objTreeview.Nodes.Add("enterprise domain", "Enterprise Domains", "net")
            objRootNode.ForeColor = System.Drawing.SystemColors.Highlight
            objRootNode.NodeFont = VB6.FontChangeBold(objRootNode.NodeFont, True)

            ' The tree was just cleared, so the first match for the root key is the root added
            ' above; the domain node gets the lowercase domain name as its key.
            objDomainNode = objTreeview.Nodes.Find("enterprise domain", True)(0).Nodes.Add(LCase(strDomainName), strDomainName, strSelPict, strSelPict)
        Else
            objDomainNode = objTreeview.Nodes.Add(strDomainName, strDomainName, strSelPict, strSelPict)
        End If

        Dim objComputer As System.Windows.Forms.TreeNode = Nothing

        ' With a root the domain node is the root's first child; without one the top node has no
        ' children yet and is itself the domain node.
        If objTreeview.Nodes.Count > 0 Then
            If Not objTreeview.Nodes(0).FirstNode Is Nothing Then
                objComputer = objTreeview.Nodes.Item(0).FirstNode
            Else
                objComputer = objTreeview.Nodes.Item(0)
            End If
        End If

        Do While Not objComputer Is Nothing
            ' Only nodes showing "computers" get children, so a different strSelPict leaves the
            ' domain node empty.
            If objComputer.ImageKey = "computers" Then
                If Not String.IsNullOrEmpty(strDNSDomainName) Then
                    ' The DNS name "ad.local" and text "AD" give "ad.local (AD)"; child lookup
                    ' uses the node's Name, so rewriting Text does not affect it.
                    objComputer.Text = strDNSDomainName & " (" & objComputer.Text & ")"
                End If
                ' Custom quick reports get only a hint node, and a report type not listed here
                ' leaves the domain node without children.
                If TreeviewReportType = TreeviewReportType.TreeviewReportTypeADObjectReports Then
                    AddADObjectsAsChildNodesToDomainNode(objTreeview, objComputer)
                ElseIf TreeviewReportType = TreeviewReportType.TreeviewReportTypeADSummaryReports Then
                    AddSummaryReportsAsChildNodesToDomainNode(objTreeview, objComputer)
                ElseIf TreeviewReportType = TreeviewReportType.TreeviewReportTypeInsightReports Then
                    AddADObjectsAsChildNodeToDomainNodeForInsightReports(objTreeview, objComputer)
                ElseIf TreeviewReportType = TreeviewReportType.TreeviewReportTypeQuickReports Then
                    AddADObjectsAsChildNodeToDomainNodeForQuickReports(objTreeview, objComputer)
                ElseIf TreeviewReportType = TreeviewReportType.TreeviewReportTypeCustomQuickReports Then
                    AddRightClickHint(objTreeview, objComputer)
                End If
            End If
            objComputer = objComputer.NextNode
        Loop

        ' Without a root no node is selected.
        If blnWithRoot Then
            objTreeview.SelectedNode = objDomainNode
        End If

        objTreeview.FindForm.Enabled = True
        gblnProcessing = False
        LockWindowUpdate(0)
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Public Sub FillTreeWithADDomains(ByRef objTreeview As System.Windows.Forms.TreeView, ByRef blnOnlyDomains As Boolean, Optional ByRef blnWithRoot As Boolean = True, Optional ByRef strRootNodeText As String = "", Optional ByRef strSelPict As String = "computers", Optional ByRef blnForced As Boolean = False, Optional ByRef TreeviewReportType As TreeviewReportType = TreeviewReportType.TreeviewReportTypeADObjectReports)
        Dim objRootNode As System.Windows.Forms.TreeNode = Nothing
        Dim objComputer As System.Windows.Forms.TreeNode = Nothing

        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        objTreeview.Refresh()
        LockWindowUpdate(objTreeview.FindForm.Handle.ToInt32)
        gblnProcessing = True
        objTreeview.FindForm.Enabled = False
        objTreeview.Nodes.Clear()

        objTreeview.ImageList = My.Forms.MainForm.img16by16
        If blnWithRoot Then
            ' Unlike AddDomainToTree, this root has an empty key and is reached through
            ' objRootNode rather than by Find.
            objRootNode = objTreeview.Nodes.Add("", "Enterprise Domains", "net")
            objRootNode.ForeColor = System.Drawing.SystemColors.Highlight
            objRootNode.NodeFont = VB6.FontChangeBold(objRootNode.NodeFont, True)
        End If

        ' The walk below expects PopulateDomainNodes to have added the domain nodes under the
        ' root, or at top level when there is no root.
        PopulateDomainNodes(objTreeview, blnOnlyDomains, blnWithRoot, strSelPict, blnForced)

        objComputer = Nothing
        ' With a root the root's children are walked. Without a root the top-level nodes are walked.
        If blnWithRoot Then
            objComputer = objRootNode.FirstNode
        ElseIf objTreeview.Nodes.Count > 0 Then
            objComputer = objTreeview.Nodes.Item(0)
        End If

        Do While Not objComputer Is Nothing
            If objComputer.ImageKey = "computers" Then
                ' The DNS name is fetched with the original node text, before the text is
                ' rewritten; the extra parentheses pass a copy, so the call cannot change the node
                ' text.
                Dim strDNSDomainName As String = gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, (objComputer.Text))
                If Not String.IsNullOrEmpty(strDNSDomainName) Then
                    objComputer.Text = strDNSDomainName & " (" & objComputer.Text & ")"
                End If
                ' Only object and summary report types add children here; other types leave domain
                ' nodes empty.
                If TreeviewReportType = TreeviewReportType.TreeviewReportTypeADObjectReports Then
                    AddADObjectsAsChildNodesToDomainNode(objTreeview, objComputer)
                ElseIf TreeviewReportType = TreeviewReportType.TreeviewReportTypeADSummaryReports Then
                    AddSummaryReportsAsChildNodesToDomainNode(objTreeview, objComputer)
                End If
            End If
            objComputer = objComputer.NextNode
        Loop

        If blnWithRoot Then
            objRootNode.Expand()
            objTreeview.SelectedNode = objRootNode
        End If

        objTreeview.FindForm.Enabled = True
        gblnProcessing = False
        LockWindowUpdate(0)
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' The tree is typed Object, so the Nodes and Find calls are late bound.
    ''' </summary>
    Private Sub AddADObjectsAsChildNodesToDomainNode(ByRef _objTreeview As Object, ByRef _objComputerNode As System.Windows.Forms.TreeNode)
        On Error GoTo ErrorHandler
        If _objComputerNode Is Nothing Then Exit Sub

        Dim i As Short
        Dim objADObjectInfoBase As Object = New EVRENOManager60.ADObjectInfoBase
        Dim objNode As System.Windows.Forms.TreeNode
        Dim arrObjectNames As Object = Nothing

        ' ListAll requests the full list of object names; Nothing leaves the domain node without
        ' children.
        arrObjectNames = objADObjectInfoBase.GetActiveDirectoryObjectNames(ReportListFilter.ListAll)
        If Not IsNothing(arrObjectNames) Then
            For i = 0 To UBound(arrObjectNames)

                ' The name "Users" under a node named "corp" gets key "users|corp", the text
                ' "Users" and image key "users"; if Find has no match, indexing (0) raises an
                ' error that goes to the handler.
                objNode = _objTreeview.Nodes.Find(_objComputerNode.Name, True)(0).Nodes.Add(LCase(arrObjectNames(CShort(i)) & Chr(124) & _objComputerNode.Name), arrObjectNames(CShort(i)), LCase(arrObjectNames(CShort(i))), LCase(arrObjectNames(CShort(i))))

            Next
        End If
' Errors resume here after logging, so nodes added before the failure stay in the tree.
CleanUp:
        objADObjectInfoBase = Nothing
        arrObjectNames = Nothing
        Exit Sub
ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "mFunctions", "AddADObjectsAsChildNodesToDomainNode", "")
        Resume CleanUp
    End Sub
    ''' <summary>
    ''' Same steps as AddADObjectsAsChildNodesToDomainNode, but with the insight-report filter; keys
    ''' use the same name|domain form.
    ''' </summary>
    Private Sub AddADObjectsAsChildNodeToDomainNodeForInsightReports(ByRef _objTreeview As Object, ByRef _objComputerNode As System.Windows.Forms.TreeNode)
        On Error GoTo ErrorHandler
        If _objComputerNode Is Nothing Then Exit Sub

        Dim i As Short
        Dim objADObjectInfoBase As Object = New EVRENOManager60.ADObjectInfoBase
        Dim objNode As System.Windows.Forms.TreeNode
        Dim arrObjectNames As Object = Nothing

        arrObjectNames = objADObjectInfoBase.GetActiveDirectoryObjectNames(ReportListFilter.ListForInsightReports)
        If Not IsNothing(arrObjectNames) Then
            For i = 0 To UBound(arrObjectNames)

                objNode = _objTreeview.Nodes.Find(_objComputerNode.Name, True)(0).Nodes.Add(LCase(arrObjectNames(CShort(i)) & Chr(124) & _objComputerNode.Name), arrObjectNames(CShort(i)), LCase(arrObjectNames(CShort(i))), LCase(arrObjectNames(CShort(i))))

            Next
        End If
CleanUp:
        objADObjectInfoBase = Nothing
        arrObjectNames = Nothing
        Exit Sub
' Like the other handlers, it logs and resumes at CleanUp, so the tree keeps whatever children
' were added before the error.
ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "mFunctions", "AddADObjectsAsChildNodeToDomainNodeForInsightReports", "")
        Resume CleanUp
    End Sub
#End Region


End Module
End Namespace
