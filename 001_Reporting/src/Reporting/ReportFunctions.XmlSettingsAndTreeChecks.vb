' Saves and reloads settings tables as XML files, checks e-mail recipient lists, and keeps
' checkboxes in tree views consistent while collecting the permissions they stand for.
' SetReportHeader defines the column layout by settings name, and the writers and readers here
' call it before filling or loading a table. Start-up settings live in a single-row table:
' InitializeAppStartUpTable creates or loads it, WriteApplicationStartUpSettingsValueToTable edits
' row 0, WriteApplicationStartUpSettingsToXML saves it, and ApplicationSettingsValue reads the
' shared ReportConstants.gdtStartUpTable. GetAndValidateEmailAddress relies on IsValidMailAddress,
' cmnTreeViewCheck on AreAllNodesChecked, and getTreeViewCheckedItems on AddCheckedPermissions.
' Nearly every member catches its own exceptions, logs them through StartupHelpers.WriteToLog and
' returns a fallback value instead of rethrowing.
Imports System.Data
Imports System.Windows.Forms
Imports System.DirectoryServices
Imports System.IO
Imports System.Data.OleDb
Imports System.Xml
Imports System.Linq
Imports MelteRio
Imports EVRENOManager60

Imports System.Text.RegularExpressions
Namespace Reporting

    Partial Module ReportFunctions
        ''' <summary>
        ''' Copies the four columns defined for "AzureConnectionMGR Settings" from each row of the
        ''' caller's table into a fresh table and writes it to XMLFilePath. The source table must
        ''' have columns with exactly these names. A missing one throws before WriteXml runs, so the
        ''' failure is only logged and no file is written. A Nothing source still writes a table
        ''' with no rows.
        ''' </summary>
        Public Sub WriteAzureConnectionMGRSettingsToXML(ByVal XMLFilePath As String, ByVal dtConnectionMGR As DataTable)
            Dim tblConnectionMGR As DataTable = New DataTable("tblAzureConnectionMGRSettings")
            Dim dtConnectionMGRTempTable As DataTable = New DataTable("tblAzureConnectionMGRTempTable")
            Dim rowConnectionMGRTable As DataRow
            Try
                SetReportHeader("AzureConnectionMGR Settings", tblConnectionMGR)
                ' Only the reference is taken here, so rows are read straight from the caller's
                ' table and are not copied first.
                dtConnectionMGRTempTable = dtConnectionMGR
                Dim intRowNum As Integer
                If Not IsNothing(dtConnectionMGRTempTable) Then
                    For intRowNum = 0 To dtConnectionMGRTempTable.Rows.Count - 1
                        rowConnectionMGRTable = tblConnectionMGR.NewRow()
                        rowConnectionMGRTable("Tenant Name") = dtConnectionMGRTempTable.Rows(intRowNum)("Tenant Name")
                        rowConnectionMGRTable("User Name") = dtConnectionMGRTempTable.Rows(intRowNum)("User Name")
                        rowConnectionMGRTable("Description") = dtConnectionMGRTempTable.Rows(intRowNum)("Description")
                        rowConnectionMGRTable("Connection Status") = dtConnectionMGRTempTable.Rows(intRowNum)("Connection Status")
                        tblConnectionMGR.Rows.Add(rowConnectionMGRTable)
                    Next
                End If
                tblConnectionMGR.WriteXml(XMLFilePath)
            Catch ex As Exception
                StartupHelpers.WriteToLog("mFunctions", "WriteConnectionMGRSettingsToXML", ex.Message, 0L, "", "")
            Finally
                tblConnectionMGR = Nothing
                tblConnectionMGR = Nothing
                rowConnectionMGRTable = Nothing
            End Try
        End Sub

#Region "SMTPServer Settings"

        ''' <summary>
        ''' Replaces the SMTP settings in the XML file with a single row and keeps any other tables
        ''' already stored in the same file, because the whole DataSet is read and written back. It
        ''' returns True only when the write completes. SMTPServerName and FromAddress are read but
        ''' never assigned, despite being ByRef.
        ''' </summary>
        Public Function WriteSMTPServerSettingstoXML(ByVal XMLFilePath As String, ByRef SMTPServerName As String, _
                                                     ByRef FromAddress As String) As Boolean
            WriteSMTPServerSettingstoXML = False
            Dim objRow As DataRow = Nothing
            Dim ds As New DataSet()
            Dim tblSMTPServerSettings As New DataTable("tblSMTPServerSettings")
            Try

                ' An empty path falls back to ServerSettings.XML in the application settings
                ' folder.
                If String.IsNullOrEmpty(XMLFilePath) Then
                    XMLFilePath = Support.Common.ApplicationSettingsPath("ServerSettings.XML")
                End If
                SetReportHeader("SMTP Server Settings", tblSMTPServerSettings)
                If File.Exists(XMLFilePath) Then
                    ds.ReadXml(XMLFilePath)
                    If ds.Tables.Contains("tblSMTPServerSettings") Then
                        ' When the file already holds the table, the loaded table replaces the
                        ' freshly built one, so its columns come from the file rather than from
                        ' SetReportHeader.
                        tblSMTPServerSettings = ds.Tables("tblSMTPServerSettings")
                    Else
                        ds.Tables.Add(tblSMTPServerSettings)
                    End If
                Else
                    ds.Tables.Add(tblSMTPServerSettings)
                End If
                ' Clearing the existing rows before adding one leaves exactly one row. For
                ' example, two stored rows become the single new row.
                If Not (tblSMTPServerSettings Is Nothing OrElse tblSMTPServerSettings.Rows.Count <= 0) Then
                    tblSMTPServerSettings.Rows.Clear()
                End If
                objRow = tblSMTPServerSettings.NewRow()
                objRow("SMTP Server Name") = SMTPServerName
                objRow("From Address") = FromAddress
                tblSMTPServerSettings.Rows.Add(objRow)
                objRow = Nothing
                ds.AcceptChanges()
                ds.WriteXml(XMLFilePath)
                WriteSMTPServerSettingstoXML = True
            Catch ex As Exception
                StartupHelpers.WriteToLog("mFunctions", "WriteSQLServerSettingstoXML", ex.Message, 0L, "", "")
                WriteSMTPServerSettingstoXML = False
            End Try
        End Function

#End Region

        ''' <summary>
        ''' Writes the start-up table only when it has at least one row and returns True in that
        ''' case. For a Nothing or empty table, and after a logged failure, the function ends
        ''' without a Return and yields False.
        ''' </summary>
        Public Function WriteApplicationStartUpSettingsToXML(ByVal XMLFilePath As String, ByVal dtStartUpTable As DataTable) As Boolean
            Try
                If Not dtStartUpTable Is Nothing Then
                    If dtStartUpTable.Rows.Count > 0 Then
                        dtStartUpTable.WriteXml(XMLFilePath)
                        Return True
                    End If
                End If
            Catch ex As Exception
                StartupHelpers.WriteToLog("mFunctions", "WriteApplicationStartUpSettingsToXML", ex.Message, 0L, "", "")
                WriteApplicationStartUpSettingsToXML = False
            End Try
        End Function

        ''' <summary>
        ''' Reads a flag from row 0 of the shared start-up table. Any failure, such as no table, no
        ''' row, an unknown column or a value CBool cannot convert (DBNull, for example), is logged
        ''' and treated as True, so an unreadable setting counts as switched on.
        ''' </summary>
        Public ReadOnly Property ApplicationSettingsValue(ByVal strName As String) As Boolean
            Get
                Try
                    Return CBool(ReportConstants.gdtStartUpTable.Rows(0)(strName))
                Catch ex As Exception
                    StartupHelpers.WriteToLog("mFunctions", "ApplicationSettingsValue", ex.Message, 0L, "", "")
                    Return True
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Acts only when dt is Nothing, so a table that is already loaded is never rebuilt. The
        ''' table is first filled from StartupSettings.XML. If that load reports failure, the six
        ''' known flags are created with a single default row.
        ''' </summary>
        Public Sub InitializeAppStartUpTable(ByRef dt As DataTable)
            Dim rowStartUp As DataRow = Nothing
            If dt Is Nothing Then
                dt = New DataTable("tblStartUpSettings", "tblStartUpSettings")
                ' A successful load leaves the file's columns and rows as they are and skips the
                ' defaults below.
                If Support.Common.GetDataFromXML(Support.Common.ApplicationSettingsPath("StartupSettings.XML"), dt, "tblStartUpSettings") Then
                    Exit Sub
                End If
                ' Columns added by name alone are String columns, so the defaults are stored as
                ' the text "True". CBool in ApplicationSettingsValue converts that text back to
                ' True.
                With dt.Columns
                    .Add("ShowTips")
                    .Add("ShowEditionsInfo")
                    .Add("ShowActionPane")
                    .Add("AutoHideMode")
                    .Add("ActionPaneAlertMSG")
                    .Add("SaveCustomViewSettings")
                End With
                rowStartUp = dt.NewRow()
                rowStartUp("ShowTips") = True
                rowStartUp("ShowEditionsInfo") = True
                rowStartUp("ShowActionPane") = True
                rowStartUp("AutoHideMode") = True
                rowStartUp("ActionPaneAlertMSG") = True
                rowStartUp("SaveCustomViewSettings") = True
                dt.Rows.Add(rowStartUp)
                rowStartUp = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Changes one flag in row 0 in memory only; saving is left to
        ''' WriteApplicationStartUpSettingsToXML. A Nothing table is ignored without logging, while
        ''' a missing row or column is logged.
        ''' </summary>
        Public Sub WriteApplicationStartUpSettingsValueToTable(ByVal strIndexName As String, ByVal blnValue As Boolean, ByRef dtStartUpTable As DataTable)
            Try
                If Not dtStartUpTable Is Nothing Then dtStartUpTable.Rows(0)(strIndexName) = blnValue
            Catch ex As Exception
                StartupHelpers.WriteToLog("mFunctions", "WriteApplicationStartUpSettingsValueToTable", ex.Message, 0L, "", "")
            End Try
        End Sub

        ''' <summary>
        ''' Defines the String columns for a named settings layout. Existing columns are cleared
        ''' first, so calling it again on the same table resets the layout instead of adding
        ''' duplicates. An unrecognised name sets the caller's variable to Nothing through ByRef, so
        ''' callers using other names must expect that.
        ''' </summary>
        Public Sub SetReportHeader(ByVal SettingsName As String, ByRef SettingsDataTable As DataTable)
            Try
                If SettingsDataTable Is Nothing Then
                    StartupHelpers.WriteToLog("mFunctions", "SetReportHeader", "DataTable is Nothing", 0L, "", "")
                    Exit Sub
                End If
                SettingsDataTable.Columns.Clear()
                Select Case SettingsName
                    Case "SMTP Server Settings"
                        SettingsDataTable.Columns.Add("SMTP Server Name", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("From Address", Type.GetType("System.String"))
                    Case "Custom Queries Settings"
                        SettingsDataTable.Columns.Add("HostName", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("DomainName", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("Name", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("Description", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("DN", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("LDAPQUERY", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("ONELEVEL", Type.GetType("System.String"))
                    Case "ConnectionMGR Settings"
                        SettingsDataTable.Columns.Add("Server Name", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("Domain Name", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("User Name", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("Password", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("Connection Status", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("Options", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("ConnectAs", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("SavedProfile", Type.GetType("System.String"))
                    Case "AzureConnectionMGR Settings"
                        SettingsDataTable.Columns.Add("Tenant Name", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("User Name", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("Description", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("Connection Status", Type.GetType("System.String"))
                    Case "AzureConnectionSettings"
                        SettingsDataTable.Columns.Add("Task Name", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("Tenant Name", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("User Name", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("Report TableName", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("Report Name", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("Report Text", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("Parent TableName", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("Parent Name", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("Parent Text", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("IsCustomReport", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("User Permission", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("From Date", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("To Date", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("Day Selection", Type.GetType("System.String"))
                    Case "AuditLog Settings"
                        SettingsDataTable.Columns.Add("Report Name", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("User FilterName", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("DateRange FilterName", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("Selected Events", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("Selected Users", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("From Date", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("To Date", Type.GetType("System.String"))
                        SettingsDataTable.Columns.Add("Save Report", Type.GetType("System.String"))
                    Case Else
                        SettingsDataTable = Nothing
                End Select
            Catch ex As Exception
                StartupHelpers.WriteToLog("mFunctions", "SetReportHeader", ex.Message, 0L, "", "")
            End Try
        End Sub

        ''' <summary>
        ''' Turns a semicolon-separated list of recipients into validated addresses joined by ";".
        ''' Entries containing "@" are used as typed. Other entries are looked up as directory
        ''' object names through ActiveDirectory.GetEMailAddressForADObjects. It returns True only
        ''' if the box is not blank and every entry gives a valid address. On an exception the
        ''' result is cleared and the current blnResult is returned from Finally.
        ''' </summary>
        Public Function GetAndValidateEmailAddress(ByVal ToTextBox As RichTextBox, ByRef strToAddress As String) As Boolean
            Dim blnResult As Boolean = False
            Dim intIndex As Integer
            Dim objActiveDirectory As Pelvera.DirectoryServices.ActiveDirectory
            Dim arrAddresses As String() = New String() {}
            Try
                If Not String.IsNullOrEmpty(ToTextBox.Text.Trim()) Then
                    arrAddresses = ToTextBox.Text.Split(New Char() {";"c})
                    For intIndex = 0 To arrAddresses.GetUpperBound(0)
                        If Not String.IsNullOrEmpty(arrAddresses(intIndex)) Then
                            If arrAddresses(intIndex).Contains("@") Then
                                strToAddress = arrAddresses(intIndex).Trim()
                            Else
                                objActiveDirectory = New Pelvera.DirectoryServices.ActiveDirectory("ARK for Active Directory", "EVRENO", Support.Common.CurrentPath("EVRENOErrorLog.Log"))
                                objActiveDirectory.GetEMailAddressForADObjects(arrAddresses(intIndex).Trim(), strToAddress)
                            End If
                            ' strToAddress serves as the working value for each entry here and is
                            ' rebuilt from scratch after the loop.
                            arrAddresses(intIndex) = strToAddress
                        Else
                            arrAddresses(intIndex) = String.Empty
                        End If
                        ' Any entry that fails the pattern is blanked, so a single bad recipient
                        ' makes the whole check fail below.
                        If Not IsValidMailAddress(arrAddresses(intIndex)) Then
                            arrAddresses(intIndex) = String.Empty
                        End If
                    Next
                    blnResult = True
                Else
                    blnResult = False
                End If
                strToAddress = ""
                For intIndex = 0 To arrAddresses.GetUpperBound(0)
                    If String.IsNullOrEmpty(arrAddresses(intIndex)) Then
                        blnResult = False
                    ElseIf intIndex = 0 Then
                        strToAddress = strToAddress & arrAddresses(intIndex)
                    Else
                        strToAddress = strToAddress & ";" & arrAddresses(intIndex)
                    End If
                Next
            Catch ex As Exception
                StartupHelpers.WriteToLog("mFunctions", "GetFromAddress", ex.Message, 0L, "", "")
                strToAddress = ""
            Finally
                GetAndValidateEmailAddress = blnResult
            End Try
        End Function

        ''' <summary>
        ''' Returns the summary tabs for a directory object class, each written as a
        ''' "General;DomainSummary" pair with ";" between its two parts. Group is the only class
        ''' with two tabs. An unlisted class returns Nothing.
        ''' </summary>
        Public Function GetADSummaryReportTabNames(ByVal strClassName As String) As String()
            Try
                Select Case strClassName
                    Case "Domain"
                        Return New String() {"General;DomainSummary"}
                    Case "ComputerAccount"
                        Return New String() {"General;ComputerSummary"}
                    Case "OrganizationalUnit"
                        Return New String() {"General;OUSummary"}
                    Case "Group"
                        Return New String() {"General;GroupGeneralSummary", "Members;GroupMembersSummary"}
                End Select
                Return Nothing
            Catch ex As Exception
                StartupHelpers.WriteToLog("mFunctions", "GetTabNames", ex.Message, 0L, "", "")
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Loads the stored custom queries from CustomQuerySettings.XML in the application settings
        ''' folder. The path variable starts empty, so that default path is the only one used. It
        ''' returns Nothing when the file is absent, when it holds no tblCustomQuery table, when
        ''' that table has no rows, or after a logged error.
        ''' </summary>
        Public Function GetAllCustomQueriesFromXML() As DataTable
            Dim dtResult As DataTable
            Dim ds As New DataSet()
            Dim tblCustomQuery As New DataTable("tblCustomQuery")
            Dim strXMLFilePath As String = ""
            dtResult = Nothing
            Try
                If String.IsNullOrEmpty(strXMLFilePath) Then
                    strXMLFilePath = Support.Common.ApplicationSettingsPath("CustomQuerySettings.XML")
                End If
                ' The layout set here applies only until ReadXml succeeds. The table taken from
                ' the file then replaces this instance, and its columns come from the file.
                SetReportHeader("Custom Queries Settings", tblCustomQuery)
                If File.Exists(strXMLFilePath) Then
                    ds.ReadXml(strXMLFilePath)
                    tblCustomQuery = ds.Tables("tblCustomQuery")
                    If Not (tblCustomQuery Is Nothing OrElse tblCustomQuery.Rows.Count <= 0) Then
                        dtResult = tblCustomQuery
                    End If
                End If
            Catch ex As Exception
                StartupHelpers.WriteToLog("mFunctions", "GetAllCustomQueriesFromXML", ex.Message, 0L, "", "")
                dtResult = Nothing
            Finally
                ' Disposal is guarded by tblCustomQuery, so when the file holds no such table the
                ' DataSet is not disposed here either.
                If Not tblCustomQuery Is Nothing Then
                    tblCustomQuery.Dispose()
                    ds.Dispose()
                End If
            End Try
            Return dtResult
        End Function

        ''' <summary>
        ''' Matches a single address: either a quoted local part or one that starts and ends with a
        ''' letter or digit and never has two dots in a row, then "@", then a bracketed
        ''' dotted-number literal or dot-separated labels ending in 2 to 6 letters. An empty string
        ''' does not match. A Nothing argument makes Regex.IsMatch throw, which is logged and gives
        ''' False.
        ''' </summary>
        Public Function IsValidMailAddress(ByVal EmailAddress As String) As Boolean
            Dim blnValid As Boolean = False
            Try
                Dim strPattern As String = "^(?("")("".+?""@)|(([0-9a-zA-Z]((\.(?!\.))|[-!#\$%&'\*\+/=\?\^`\{\}\|~\w])*)(?<=[0-9a-zA-Z])@))(?(\[)(\[(\d{1,3}\.){3}\d{1,3}\])|(([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,6}))$"
                blnValid = Regex.IsMatch(EmailAddress, strPattern)
            Catch ex As Exception
                StartupHelpers.WriteToLog("mFunctions", "IsValidMailSettingsGiven", ex.Message, 0L, "", "")
                blnValid = False
            End Try
            Return blnValid
        End Function

        ''' <summary>
        ''' Keeps parent and child checkboxes in step when a node changes. A parent's new state is
        ''' pushed down to all of its direct children. A leaf's change is reflected upward to its
        ''' immediate parent only, and the treeviewObj argument is not used.
        ''' </summary>
        Public Sub cmnTreeViewCheck(ByRef treeviewObj As Object, ByVal eCheck As TreeViewEventArgs)
            Dim intCheckCount, intCheckIndex, intUncheckCount, intUncheckIndex As Integer
            Try
                If eCheck.Node.Nodes.Count <> 0 Then
                    If eCheck.Node.Checked Then
                        intCheckCount = eCheck.Node.Nodes.Count
                        For intCheckIndex = 0 To intCheckCount - 1
                            eCheck.Node.Nodes(intCheckIndex).Checked = True
                        Next
                    ElseIf Not eCheck.Node.Checked Then
                        intUncheckCount = eCheck.Node.Nodes.Count
                        For intUncheckIndex = 0 To intUncheckCount - 1
                            eCheck.Node.Nodes(intUncheckIndex).Checked = False
                        Next
                    End If
                Else
                    ' A leaf is expected to have a parent. For a root node without children,
                    ' Parent is Nothing, and the resulting exception is only logged.
                    If Not eCheck.Node.Checked Then eCheck.Node.Parent.Checked = False
                    If eCheck.Node.Checked Then
                        ' The parent is checked only when every sibling, the changed node
                        ' included, is now checked. For example, 3 of 3 checked children check the
                        ' parent, while 2 of 3 leave it as it is.
                        If AreAllNodesChecked(eCheck.Node, eCheck.Node.Parent.Nodes) Then eCheck.Node.Parent.Checked = True
                    End If
                End If
            Catch ex As Exception
                StartupHelpers.WriteToLog("mFunctions", "cmnTreeViewCheck", ex.Message, 0L, "", "")
            End Try
        End Sub

        ''' <summary>
        ''' Returns True when every node in the collection is checked, and also for an empty
        ''' collection. The treNode argument is overwritten by the loop variable, so its passed
        ''' value does not matter. After a logged exception the function ends without a Return and
        ''' yields False.
        ''' </summary>
        Public Function AreAllNodesChecked(ByVal treNode As TreeNode, ByVal treNodeCollection As TreeNodeCollection) As Boolean
            Try
                For Each treNode In treNodeCollection
                    If Not treNode.Checked Then
                        Return False
                    End If
                Next
                Return True
            Catch ex As Exception
                StartupHelpers.WriteToLog("mFunctions", "valTreeNOde", ex.Message, 0L, "", "")
            End Try
        End Function

        ''' <summary>
        ''' Fails only when both boxes are Unchecked. An Indeterminate state on either box counts as
        ''' a choice.
        ''' </summary>
        Public Function validateAceType(ByRef chkAllow As CheckBox, ByRef chkDeny As CheckBox) As Boolean
            If chkAllow.CheckState = CheckState.Unchecked And chkDeny.CheckState = CheckState.Unchecked Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Reports whether any node is checked, but it looks only at root nodes and their direct
        ''' children. A checked node at the third level or deeper is not seen. An empty tree gives
        ''' False.
        ''' </summary>
        Public Function validateTreeViewCheck(ByRef enumTreeView As TreeView) As Boolean
            Dim colNodes As TreeNodeCollection
            Dim objNode, objChildNode As TreeNode
            Try
                If Not enumTreeView.Nodes.Count = 0 Then
                    colNodes = enumTreeView.Nodes
                    For Each objNode In colNodes
                        If objNode.Checked Then
                            Return True
                        End If
                        If Not objNode.Nodes.Count = 0 Then
                            For Each objChildNode In objNode.Nodes
                                If objChildNode.Checked Then
                                    Return True
                                End If
                            Next
                        End If
                    Next
                End If
                Return False
            Catch ex As Exception
                StartupHelpers.WriteToLog("mFunctions", "validateTreeViewCheck", ex.Message, 0L, "", "")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Groups checked permission nodes into categories. When the first root has children, each
        ''' root with children becomes one category named by its Text, and the scan stops at the
        ''' first root without children. When the first root is itself a leaf, all root nodes form a
        ''' single category named by strPermissionType. An empty tree gives an empty list, and an
        ''' exception gives Nothing.
        ''' </summary>
        Public Function getTreeViewCheckedItems(ByRef enumTreeView As TreeView, Optional ByRef strPermissionType As String = Nothing) As List(Of Support.CategorizedPermissionClass)
            Dim blnHasChildren As Boolean
            Dim lstCheckedItems As New List(Of Support.CategorizedPermissionClass)
            blnHasChildren = False
            Dim colNodes As TreeNodeCollection
            Dim objNode As TreeNode
            Try
                If Not enumTreeView.Nodes.Count = 0 Then
                    colNodes = enumTreeView.Nodes
                    ' For Each reads the root collection once, so reassigning colNodes inside the
                    ' loop does not change which nodes are visited. The reassignment only decides
                    ' what the flat case below receives.
                    For Each objNode In colNodes
                        If Not objNode.Nodes.Count = 0 Then
                            blnHasChildren = True
                            colNodes = objNode.Nodes
                            AddCheckedPermissions(lstCheckedItems, colNodes, objNode.Text)
                        Else
                            Exit For
                        End If
                    Next
                    ' In this case colNodes is still the root collection, because the first root
                    ' was a leaf and the loop exited before any reassignment.
                    If Not blnHasChildren Then AddCheckedPermissions(lstCheckedItems, colNodes, strPermissionType)
                End If
                Return lstCheckedItems
            Catch ex As Exception
                StartupHelpers.WriteToLog("mFunctions", "getTreeViewCheckedItems", ex.Message, 0L, "", "")
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Adds at most one category to lstPermissions, and only if at least one node in colNodes
        ''' is checked. Each checked node's Tag must hold a PermissonAssemblerInfo. Any other Tag
        ''' throws on the cast, which is logged, and then nothing is added for the whole collection
        ''' because the add comes after the loop.
        ''' </summary>
        Private Sub AddCheckedPermissions(ByRef lstPermissions As List(Of Support.CategorizedPermissionClass), ByRef colNodes As TreeNodeCollection, ByRef strPermissionType As String)
            Dim blnChecked As Boolean
            Dim dicPermissions As Dictionary(Of String, Support.PermissonInfo)
            Dim objCategorized As Support.CategorizedPermissionClass = Nothing
            dicPermissions = Nothing
            Dim objAssembler As Support.PermissonAssemblerInfo = Nothing
            Dim objPermission As Support.PermissonInfo = Nothing
            blnChecked = False
            dicPermissions = New Dictionary(Of String, Support.PermissonInfo)()
            Dim objNode As TreeNode
            Try
                For Each objNode In colNodes
                    ' A new category object is created for every node, but only the instance from
                    ' the last pass is filled and added after the loop.
                    objCategorized = New Support.CategorizedPermissionClass()
                    If objNode.Checked Then
                        blnChecked = True
                        objAssembler = New Support.PermissonAssemblerInfo()
                        objAssembler = CType(objNode.Tag, Support.PermissonAssemblerInfo)
                        objPermission = New Support.PermissonInfo()
                        objPermission.Permissions.Add(objAssembler.Permission)
                        objPermission.PermissionActivity = CInt(objAssembler.Permissionactivity)
                        objPermission.AppliesTo = objAssembler.AppliesTo
                        objPermission.ValidAccesses = objAssembler.ValidAccesses
                        If Not objAssembler.GUID Is Nothing Then
                            ' Checked nodes that share a GUID merge into one entry. For example,
                            ' two nodes with GUID G and permissions "Read" and "Write" give one
                            ' entry whose Permissions list holds both and whose PermissionActivity
                            ' is set to 100.
                            If Not dicPermissions.ContainsKey(objAssembler.GUID) Then
                                dicPermissions.Add(objAssembler.GUID, objPermission)
                            Else
                                dicPermissions(objAssembler.GUID).PermissionActivity = 100
                                dicPermissions(objAssembler.GUID).Permissions.Add(objAssembler.Permission)
                            End If
                        Else
                            ' Without a GUID the Permission text is the key. A second checked node
                            ' with the same Permission is skipped, so the first entry is kept.
                            If Not dicPermissions.ContainsKey(objAssembler.Permission) Then dicPermissions.Add(objAssembler.Permission, objPermission)
                        End If
                    End If
                Next
                If blnChecked Then
                    objCategorized.colPermissionDetails = dicPermissions
                    objCategorized.PermissionType = strPermissionType
                    lstPermissions.Add(objCategorized)
                End If
                objCategorized = Nothing
                dicPermissions = Nothing
                objPermission = Nothing
                objAssembler = Nothing
            Catch ex As Exception
                StartupHelpers.WriteToLog("mFunctions", "GetCheckedPermissions", ex.Message, 0L, "", "")
            End Try
        End Sub
    End Module

End Namespace
