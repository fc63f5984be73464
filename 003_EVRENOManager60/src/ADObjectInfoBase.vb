' Locates and prepares the application's MDB database files, and answers lookups about Active
' Directory object lists, built-in filters and built-in security reports. GetDbName maps a
' resource key to a file under the folder set through AppPath. CheckDB creates that file with its
' tables when it is absent, then passes every existing file through the schema-upgrade helpers.
' Each helper opens its own connection through OpenConnection and probes columns with
' TableFieldExists. The lookup members return fixed string arrays whose entries often pack a
' display name and an ID as "name;ID", and the IDs one member returns are the keys another member
' accepts, so their spellings must stay in step. AppPath must be set before any database member is
' called.
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports EvrenoReporting.ReportDatabaseUtilities
Imports EvrenoReporting.EvrenoConstants

<System.Runtime.InteropServices.ProgId("ADObjectInfoBase_NET.ADObjectInfoBase")> _
Public Class ADObjectInfoBase

    ''' <summary>
    ''' Folder that GetDbName combines with each database file name, set only through AppPath. While
    ''' it is Nothing, Path.Combine throws, and CheckDB turns that into a False result.
    ''' </summary>
    Private m_DBFilePath As String
    Private strResourceName As String
    Private m_InstallFolderPath As String

    Public Property AppInstallFolderPath() As String
        Get
            AppInstallFolderPath = m_InstallFolderPath
        End Get
        Set(ByVal value As String)
            m_InstallFolderPath = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the path also copies it into the module-level gstrAppPath, so this instance and any
    ''' code reading that global share one data folder. Set it before calling GetDbName or CheckDB.
    ''' </summary>
    Public Property AppPath() As String
        Get
            AppPath = m_DBFilePath
        End Get
        Set(ByVal Value As String)
            m_DBFilePath = Value
            gstrAppPath = Value
        End Set
    End Property

    Public Property ResourceName() As String
        Get
            Return strResourceName
        End Get
        Set(ByVal value As String)
            strResourceName = value
        End Set
    End Property

    ''' <summary>
    ''' Maps a resource key to the full path of its database file under m_DBFilePath. For example,
    ''' with AppPath set to a folder F, "ADEnum" yields F followed by its own .ark file name. Any
    ''' key not listed returns an empty string rather than raising an error.
    ''' </summary>
    Public Function GetDbName(ByVal strResource As String) As String
        Select Case strResource
            ' Both keys resolve to the same file, so the DomainList and ServerList tables live
            ' together and are created and upgraded together.
            Case "DomainList", "ServerList"
                GetDbName = System.IO.Path.Combine(m_DBFilePath, "EVRENOMain.lst")
            Case "ADEnum"
                GetDbName = System.IO.Path.Combine(m_DBFilePath, "EVRENOEnum.ark")
            Case "Settings"
                GetDbName = System.IO.Path.Combine(m_DBFilePath, "EVRENOSettings.src")
            Case "TempScheduleInfo"
                GetDbName = System.IO.Path.Combine(m_DBFilePath, "EVRENOTmpScheduleInfo.ark")
            Case "CustomReports"
                GetDbName = System.IO.Path.Combine(m_DBFilePath, "EVRENOCustom.src")
            Case "CustomQuery"
                GetDbName = System.IO.Path.Combine(m_DBFilePath, "EVRENOCustomQuery.src")
            Case "PermissionsReports"
                GetDbName = System.IO.Path.Combine(m_DBFilePath, "EVRENOPermissionsRpt.src")
            Case "BuiltinReports"
                GetDbName = System.IO.Path.Combine(m_DBFilePath, "ARKADBRRpt.ark")
            Case Else
                GetDbName = ""
        End Select

    End Function

    ''' <summary>
    ''' Ensures the database file for a resource key exists and carries the current schema. A
    ''' missing file is created and given every table for its resource. Any file that exists
    ''' afterwards, new or old, then goes through CheckAndAlterTableSchema and
    ''' CheckAndCreateNewTables, and Settings files also get the default-value back-fills. The
    ''' result is True only when this call created and opened the file and no error followed; for a
    ''' file that already existed it stays False even when the upgrade steps complete.
    ''' </summary>
    Public Function CheckDB(ByVal strResource As String) As Boolean

        Dim blnReturn As Boolean
        Dim strFileName As String
        Dim cnMain As Object
        Dim blnHostInputOptionColExists As Boolean = True
        Dim blnExportOrPrintColExists As Boolean = True
        Dim blnTaskTypeColExists As Boolean = True

        ' Any runtime error raised directly in this method jumps to HandleErr, which forces a
        ' False result and resumes at ErrLbl, so the connection opened here is still closed.
        On Error GoTo HandleErr

        CheckDB = True

        cnMain = Nothing
        strFileName = GetDbName(strResource)
        CheckDB = False
        blnReturn = False

        ' Dir returns an empty string when no file matches. Passing Hidden, System and ReadOnly
        ' makes a file with any of those attributes count as present too, so such a file is
        ' upgraded rather than recreated.
        If Len(Trim(Dir(strFileName, FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.ReadOnly))) = 0 Then
            ' If the empty database cannot be created, the function leaves at once with False and
            ' no upgrade step runs.
            If Not CreateMDB(strFileName) Then
                Exit Function
            End If
            ' The connection opened here stays open through the upgrade steps below and is closed
            ' only at ErrLbl. Each upgrade helper opens its own separate connection to the same
            ' file.
            If OpenConnection(cnMain, strFileName) Then
                blnReturn = True
                ' Each branch creates the full table set for one resource. Column widths already
                ' match the sizes the upgrade helpers widen older files to, and the columns those
                ' helpers add to the tables defined here are already present.
                Select Case strResource
                    ' The temporary schedule file repeats, column for column, the Settings
                    ' definitions of the scheduled-host, scheduled-report, export and built-in
                    ' report tables, but has no tblScheduleMain.
                    Case "TempScheduleInfo"
                        ' adExecuteNoRecords tells ADO that the statement returns no rows, so no
                        ' recordset object is built for any of these DDL statements.
                        cnMain.execute("Create table [tblScheduledHosts] ([Task Name] Text(100), [Domain Name] Text(55), [Host Name] Text(255), [Host Input Option] Integer,[User Name] text(225))", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create table [tblScheduledReports] ([Task Name] Text(100), [Report ID] Text(55), [Report Type] Integer, [Object Name] Text(35), [Report Title] Text(255))", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create table [tblExportSettings] ([Task Name] Text(100), [Export] YesNo, [Export Path] Text(255), [Export Format] Text(6), [Print] YesNo, [Printer] Text(255), [Create time stamp folder] Text(6), [E-mail] YesNo, [E-mail Format] Text(6), [To Address] Text(255), [From Address] Text(255), [Mail Subject] Text(255), [Mail Body Text] Memo, [SMTP Server] Text(255), [Is Zip Format] YesNo, [IsLandscape Mode] YesNo, [Page Left Margin] Number, [Page Top Margin] Number, [Page Bottom Margin] Number, [Page Right Margin] Number, [Page Raw Kind] Number, [Page Height] Number, [Page Width] Number, [Paper Source Name] Number)", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create table [tblBuiltinReportSettings] ([Task Name] Text(100),[Object Name] Text(35), [Report Index] Integer, [Report ID] Text(55),[Parameter Name] Text(25), [Parameter Type] Integer, [Parameter Value] Text(100))", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create table [tblBuiltinReportFields] ([Task Name] Text(100),[Object Name] Text(35), [Report ID] Text(55),[Fields Value] Memo)", , ExecuteOptions.adExecuteNoRecords)
                    ' Unlike the DomainList copy, this tblError carries a ReportName column, so
                    ' the two error tables have different layouts.
                    Case "ADEnum"
                        cnMain.execute("Create table [tblADEnum] ([HostName] Text(255), [DistinguishedName] Memo, [Name] Text(255), [ADsPath] Memo, [ClassName] Text(50), [Enumerator ID] Long)", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create table [tblADGroupEnum] ([HostName] Text(255), [DistinguishedName] Memo, [Name] Text(255), PrimaryGroupToken Long, [ADsPath] Memo, [ClassName] Text(50))", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create table [tblStatus] ([HostName] Text(255), [ClassName] Text(50), [ReportStatus] Text(2))", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create Table [tblError]  ([Src] Text(255), [TargetHost] Text(255), ReportName Text(100), ErrorNumber Long, ErrorItemName Memo, ErrorMessage Memo)", , ExecuteOptions.adExecuteNoRecords)
                    ' Settings holds the schedule tables plus the custom-view and custom-query
                    ' tables. Its tblBuiltinReportSettings and tblBuiltinReportFields carry a Task
                    ' Name column that the BuiltinReports copies lack.
                    Case "Settings"
                        cnMain.execute("Create Table [tblScheduleMain]  ([Task Name] Text(100), [Report Type] Integer)", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create table [tblScheduledHosts] ([Task Name] Text(100), [Domain Name] Text(55), [Host Name] Text(255), [Host Input Option] Integer,[User Name] text(225))", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create table [tblScheduledReports] ([Task Name] Text(100), [Report ID] Text(55), [Report Type] Integer, [Object Name] Text(35), [Report Title] Text(255))", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create table [tblExportSettings] ([Task Name] Text(100), [Export] YesNo, [Export Path] Text(255), [Export Format] Text(6), [Print] YesNo, [Printer] Text(255), [Create time stamp folder] Text(6), [E-mail] YesNo, [E-mail Format] Text(6), [To Address] Text(255), [From Address] Text(255), [Mail Subject] Text(255), [Mail Body Text] Memo, [SMTP Server] Text(255), [Is Zip Format] YesNo, [IsLandscape Mode] YesNo, [Page Left Margin] Number, [Page Top Margin] Number, [Page Bottom Margin] Number, [Page Right Margin] Number, [Page Raw Kind] Number, [Page Height] Number, [Page Width] Number, [Paper Source Name] Number)", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create table [tblReportFilterCriteria] ([Task Name] Text(100), [Report ID] Text(55), [Report Type] Integer, [Filter Criteria Name] Text(200))", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create table [tblBuiltinReportSettings] ([Task Name] Text(100),[Object Name] Text(35), [Report Index] Integer, [Report ID] Text(55),[Parameter Name] Text(25), [Parameter Type] Integer, [Parameter Value] Text(100))", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create table [tblBuiltinReportFields] ([Task Name] Text(100),[Object Name] Text(35), [Report ID] Text(55),[Fields Value] Memo)", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create Table [tblBRSecurityRptDetails]  ([Task Name] Text(100), [Report Name] Text(250), [Report ID] Text(55), [Report Template ID] Integer, [Object Name] Text(255), [Field Names] Memo,  [Host Name] Text(255), [Domain Name] Text(32), [Scan Option] Integer)", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create Table [tblBRSecurityRptADContainerList]  ([Task Name] Text(100), [Report Name] Text(250), [Report ID] Text(55), [Report Template ID] Integer, [Domain Name] Text(32), [Domain DNS Name] Text(255), [Container DN] Memo, [Container Level] Integer, [Include subContainers] Integer)", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create Table [tblBRSecurityRptADUserList] ([Task Name] Text(100), [Report Name] Text(250), [Report ID] Text(55), [Report Template ID] Integer, [Account Name] Text(255), [Account Sid] Text(255))", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create Table [tblCustomView] ([ReportID] Text(100), [ReportType] Integer, [Fields] Memo)", , ExecuteOptions.adExecuteNoRecords)

                        cnMain.execute("Create Table [tblCustomQueryMain]  ([Custom Query Name] Text(250), [Description] Text(255), [Object Name] Text(35), [Custom Query Type] Integer, [Version] Text(10), [Obsolete] YesNo)", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create Table [tblCustomQueryFieldsList]  ([Custom Query Name] Text(250), [Object Name] Text(35),[Object Display Name] Text(35),[LDAP Query] Text(250), [Fields-list] Memo,[User Query] Text(225),[Domain Name] Text(35),[Host Name] Text(35),[Scope] Memo,[One level] text(250),[Description] text(250))", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create Table [tblCustomQueryDetails]  ([Custom Query Name] Text(250) , [Object Name] Text(35), [Tab Name] Text(255), [Tab ID] Text(255), [Tab Table Name] Text(100), [Field Name] Text(100), [Sno] Integer)", , ExecuteOptions.adExecuteNoRecords)
                        ' A PowerSearch instance, used through the start-up table interface,
                        ' creates its own tables on this same open connection, so those tables are
                        ' part of every new Settings file.
                        Dim pcobjPowerSearch As EVRENOManager60.Support.Common.IStartUpTableCreator = New PowerSearch
                        pcobjPowerSearch.CreateStartUpTables(cnMain)
                        pcobjPowerSearch = Nothing

                    Case "DomainList", "ServerList"
                        cnMain.execute("Create table [tblConnDomainMaster] ([Domain Name] Text(25), [DC Name] Text(255), [DC User Name] Text(50), [Connect Option] Text(2))", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create table [tblDCList] ([Domain Name] Text(25), [DC Name] Text(35), [DC Type] Text(5))", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create Table [tblDomains] ([Domain Name] Text(25))", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create Table [tblError]  ([Src] Text(255), [TargetHost] Text(255), ErrorNumber Long, ErrorItemName Memo, ErrorMessage Memo)", , ExecuteOptions.adExecuteNoRecords)
                    Case "CustomReports"
                        cnMain.execute("Create Table [tblCustomReportMain]  ([Custom Report Name] Text(250), [Description] Text(255), [Object Name] Text(35), [Custom Report Type] Integer, [Version] Text(10), [Obsolete] YesNo)", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create Table [tblCustomReportFieldsList]  ([Custom Report Name] Text(250), [Object Name] Text(35), [Fields-list] Memo)", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create Table [tblCustomReportDetails]  ([Custom Report Name] Text(250), [Object Name] Text(35), [Tab Name] Text(255), [Tab ID] Text(255), [Tab Table Name] Text(100), [Field Name] Text(100), [Sno] Integer)", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create Table [tblCustomReportDynamicAttributesInfo]  ([Custom Report Name] Text(250), [Object Name] Text(35), [Attribute LDAP Name] Text(255),[Attribute Common Name] Text (255),[IsInGlobalCatalog] YesNo,[IsSingleValued] YesNo,[Syntax] Integer,[Priority] Text(10))", , ExecuteOptions.adExecuteNoRecords)
                    Case "PermissionsReports"
                        cnMain.execute("Create Table [tblPermissionRptMain]  ([Report Name] Text(250), [Report Template ID] Integer, [Description] Text(255), [Version] Text(10), [Obsolete] YesNo)", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create Table [tblPermissionRptFieldList]  ([Report Name] Text(250), [Report Template ID] Integer, [Field List] Memo)", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create Table [tblPermissionRptFieldDetails]  ([Report Name] Text(250), [Report Template ID] Integer, [Field Name] Text(100), [Sno] Integer)", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create Table [tblPermissionRptObjectList]  ([Report Name] Text(250), [Report Template ID] Integer, [Object Name] Text(35))", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create Table [tblPermissionRptDomainScanOption]  ([Report Name] Text(250), [Report Template ID] Integer, [Host Name] Text(255), [Domain Name] Text(32), [Domain DNS Name] Text(255), [Scan Option] Integer)", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create Table [tblPermissionRptADContainerList]  ([Report Name] Text(250), [Report Template ID] Integer, [Domain Name] Text(32), [Domain DNS Name] Text(255), [Container DN] Memo, [Container Level] Integer, [Include subContainers] Integer)", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create Table [tblPermissionRptADUserList] ([Report Name] Text(250), [Report Template ID] Integer, [Account Name] Text(255), [Account Sid] Text(255))", , ExecuteOptions.adExecuteNoRecords)
                    ' Here the built-in report tables are keyed only by Object Name and Report ID,
                    ' with no Task Name column.
                    Case "BuiltinReports"
                        cnMain.execute("Create Table [tblBuiltinReportSettings]  ([Object Name] Text(25), [Report ID] Text(55), [Parameter Name] Text(25), [Parameter Type] Integer, [Parameter Value] Text(100))", , ExecuteOptions.adExecuteNoRecords)
                        cnMain.execute("Create Table [tblBuiltinReportFields]  ([Object Name] Text(250), [Report ID] Text(55), [Fields Value] Memo)", , ExecuteOptions.adExecuteNoRecords)

                End Select
            End If
        End If

        ' Runs whether or not the file was just created. A new file goes through the same upgrade
        ' path, where the guarded steps find their columns and tables already present.
        If Len(Trim(Dir(strFileName, FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.ReadOnly))) <> 0 Then
            ' The three column probes must run before CheckAndCreateNewTables adds these columns.
            ' Remembering which columns were missing is how the back-fill below knows to set
            ' defaults only on files that lacked them.
            If strResource = "Settings" Then
                If Not (TableFieldExists(strFileName, "tblScheduledHosts", "[Host Input Option]")) Then
                    blnHostInputOptionColExists = False
                End If

                If Not (TableFieldExists(strFileName, "tblExportSettings", "[Create time stamp folder]")) Then
                    blnExportOrPrintColExists = False
                End If

                If Not (TableFieldExists(strFileName, "tblScheduleMain", "[Report Type]")) Then
                    blnTaskTypeColExists = False
                End If
            End If

            ' Widening and column additions come first, then missing tables and columns are
            ' created. Each helper logs its own errors and returns normally, so a failure inside
            ' one does not stop the next.
            CheckAndAlterTableSchema(strFileName, strResource)
            CheckAndCreateNewTables(strFileName, strResource)


            If strResource = "Settings" Then
                AlterScheduleTableSchema(strFileName)

                ' Rows of tblScheduledHosts in an older file get the selected-DC input option,
                ' because the column was only just added by CheckAndCreateNewTables.
                If Not (blnHostInputOptionColExists) Then
                    UpdateDefaultHostInputOptionForAllScheduledTasks(strFileName, "[tblScheduledHosts]", "[Host Input Option]", DomainControllerOption.DCNameInputOptionSelectedDC)
                End If

                ' The value is passed already quoted because the column is text, and
                ' UpdateTableWithDefaultFieldValue inserts it verbatim.
                If Not (blnExportOrPrintColExists) Then
                    UpdateTableWithDefaultFieldValue(strFileName, "[tblExportSettings]", "[Create time stamp folder]", Quotes("Yes"))
                End If

                ' Only the tblScheduleMain probe gates both updates. tblScheduledReports is
                ' therefore also set to the object-report type whenever tblScheduleMain lacked the
                ' column.
                If Not (blnTaskTypeColExists) Then
                    UpdateTableWithDefaultFieldValue(strFileName, "[tblScheduleMain]", "[Report Type]", EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport)
                    UpdateTableWithDefaultFieldValue(strFileName, "[tblScheduledReports]", "[Report Type]", EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport)
                End If

            End If

        End If

' Reached on normal completion and from HandleErr. It closes the creation connection whenever one
' was opened.
ErrLbl:

        If Not cnMain Is Nothing Then
            CloseConnection(cnMain)
        End If

        ' blnReturn is True only if the creation path opened its connection and no error was
        ' raised after that.
        CheckDB = blnReturn

        Exit Function

' Errors inside the helpers are handled there. Only errors raised directly in this method, such as
' from Path.Combine or a CREATE TABLE statement, land here.
HandleErr:
        blnReturn = False
        Resume ErrLbl

    End Function


    ''' <summary>
    ''' Upgrades column sizes and adds columns to older DomainList/ServerList and Settings files;
    ''' other resources are left untouched. Every step is guarded by TableExists or
    ''' TableFieldExists. Running it again on an upgraded file therefore only repeats the ALTER
    ''' COLUMN statements, which set the same sizes again.
    ''' </summary>
    Private Sub CheckAndAlterTableSchema(ByVal strFName As String, ByVal strRes As String)

        ' The first error is logged and the rest of the upgrade is skipped, but the connection is
        ' still closed at ErrLbl.
        On Error GoTo HandleErr
        Dim cnM As Object = Nothing

        ' A blank path, as GetDbName gives for an unlisted key, ends the method without opening
        ' anything.
        If Len(Trim(strFName)) = 0 Then
            Exit Sub
        End If

        If OpenConnection(cnM, strFName) Then

            ' The TableExists and TableFieldExists probes below open their own connections to the
            ' file while cnM stays open.
            If strRes = "DomainList" Or strRes = "ServerList" Then
                If Support.Common.TableExists(strFName, "tblError") Then
                    ' These widen the columns to 255 characters. They run on every check, not only
                    ' when the stored width is smaller.
                    cnM.execute("ALTER TABLE [tblError] ALTER COLUMN [Src] Text(255)")
                    cnM.execute("ALTER TABLE [tblError] ALTER COLUMN [TargetHost] Text(255)")
                End If

                If Support.Common.TableExists(strFName, "tblConnDomainMaster") Then
                    cnM.execute("ALTER TABLE [tblConnDomainMaster] ALTER COLUMN [DC Name] Text(255)")
                End If

            ElseIf strRes = "Settings" Then

                If Support.Common.TableExists(strFName, "tblScheduledHosts") Then
                    cnM.execute("ALTER TABLE [tblScheduledHosts] ALTER COLUMN [Host Name] Text(255)")

                    If Not (TableFieldExists(strFName, "tblScheduledHosts", "[User Name]")) Then
                        cnM.execute("ALTER TABLE [tblScheduledHosts] ADD [User Name] Text(255)")
                        ' After User Name is added, existing rows get the quoted default. The
                        ' helper counts rows by Task Name first and updates only when that count
                        ' is non-zero.
                        FillAlteredTableFieldsWithDefaultValues(cnM, String.Empty, "Task Name", "User Name", "tblScheduledHosts")
                    End If

                End If

                If Support.Common.TableExists(strFName, "tblScheduledReports") Then
                    cnM.execute("ALTER TABLE [tblScheduledReports] ALTER COLUMN [Report Title] Text(255)")
                End If

                ' E-mail stands in for the whole mail and page-setup group. If it is absent, all
                ' seventeen columns are added in one statement; if it exists, none of the others
                ' is checked individually.
                If Support.Common.TableExists(strFName, "tblExportSettings") Then
                    If Not (TableFieldExists(strFName, "tblExportSettings", "[E-mail]")) Then
                        cnM.execute("ALTER TABLE [tblExportSettings] ADD [E-mail] YesNo, [E-mail Format] Text(6), [To Address] Text(255), [From Address] Text(255), [Mail Subject] Text(255), [Mail Body Text] Memo, [SMTP Server] Text(255), [Is Zip Format] YesNo, [IsLandscape Mode] YesNo, [Page Left Margin] Number, [Page Top Margin] Number, [Page Bottom Margin] Number, [Page Right Margin] Number, [Page Raw Kind] Number, [Page Height] Number, [Page Width] Number, [Paper Source Name] Number")
                    End If
                End If

                If Support.Common.TableExists(strFName, "tblPowerSearchMain") Then

                    If Not (TableFieldExists(strFName, "tblPowerSearchMain", "[AccountSelectionType]")) Then
                        cnM.execute("ALTER TABLE [tblPowerSearchMain] ADD [AccountSelectionType] Integer")
                        ' AccountSelectionType is derived from the older IsIncludeAllAccounts
                        ' flag: True becomes 1 and False becomes 2. Rows where the flag is Null
                        ' match neither UPDATE and keep a Null value.
                        cnM.execute("UPDATE [tblPowerSearchMain] SET [AccountSelectionType] = 1 WHERE [IsIncludeAllAccounts] = True")
                        cnM.execute("UPDATE [tblPowerSearchMain] SET [AccountSelectionType] = 2 WHERE [IsIncludeAllAccounts] = False")
                    End If

                    If Not (TableFieldExists(strFName, "tblPowerSearchMain", "[IsIncludeGroupMemberShip]")) Then
                        cnM.execute("ALTER TABLE [tblPowerSearchMain] ADD [IsIncludeGroupMemberShip] YesNo")
                    End If

                    ' Each of these added columns gets one value on every existing row:
                    ' IsExcludeBSP False, AccountsStatusFilters 0, Duration 30 and Denomination 5.
                    If Not (TableFieldExists(strFName, "tblPowerSearchMain", "[IsExcludeBSP]")) Then
                        cnM.execute("ALTER TABLE [tblPowerSearchMain] ADD [IsExcludeBSP] YesNo")
                        cnM.execute("UPDATE [tblPowerSearchMain] SET [IsExcludeBSP] = False")
                    End If

                    If Not (TableFieldExists(strFName, "tblPowerSearchMain", "[AccountsStatusFilters]")) Then
                        cnM.execute("ALTER TABLE [tblPowerSearchMain] ADD [AccountsStatusFilters] Integer")
                        cnM.execute("UPDATE [tblPowerSearchMain] SET [AccountsStatusFilters] = 0")
                    End If

                    If Not (TableFieldExists(strFName, "tblPowerSearchMain", "[Duration]")) Then
                        cnM.execute("ALTER TABLE [tblPowerSearchMain] ADD [Duration] Integer")
                        cnM.execute("UPDATE [tblPowerSearchMain] SET [Duration] = 30")
                    End If

                    If Not (TableFieldExists(strFName, "tblPowerSearchMain", "[Denomination]")) Then
                        cnM.execute("ALTER TABLE [tblPowerSearchMain] ADD [Denomination] Integer")
                        cnM.execute("UPDATE [tblPowerSearchMain] SET [Denomination] = 5")
                    End If

                End If

            End If

            CloseConnection(cnM)

        End If

ErrLbl:

        If Not cnM Is Nothing Then
            CloseConnection(cnM)
        End If

        Exit Sub

' Logs the error number and text with the class and method name, then resumes at ErrLbl so cleanup
' still runs.
HandleErr:
        WriteToLog(Err.Number, Err.Description, "ADObjectInfoBase", "CheckAndAlterTableSchema")
        Resume ErrLbl

    End Sub

    ''' <summary>
    ''' Sets one column to a quoted default on every row of a table, for use right after the column
    ''' is added. It counts non-Null values of strPrimaryExpression and skips the UPDATE when that
    ''' count is zero. When the connection is Nothing and a file name is given, it opens a
    ''' connection and loops back to do the work. Because the connection is ByRef, a connection
    ''' opened here is handed back to the caller and is not closed in this method. Errors are
    ''' logged, not raised.
    ''' </summary>
    Private Sub FillAlteredTableFieldsWithDefaultValues(ByRef pobjConnection As Object,
                                                    ByVal strDefaultValue As String,
                                                    ByVal strPrimaryExpression As String,
                                                    ByVal strExpressionToBeFilled As String,
                                                    ByVal strTableName As String,
                                                    Optional ByVal strFileName As String = Nothing)

        Const PROCNAME As String = "FillAlteredTableFieldsWithDefaultValues"
        Dim iRowCount As Integer
        Dim pobjADORs As Object = Nothing

        Try
            ' The loop runs at most twice: once to open a connection that was Nothing, then once
            ' to count and update. Every other path reaches Exit Do.
            Do
                If Not pobjConnection Is Nothing Then
                    ' Worked example: a table with 3 rows whose Task Name is filled gives iCount
                    ' 3, so the UPDATE below sets the column on all 3 rows. If every Task Name
                    ' were Null, COUNT would give 0 and nothing would be updated.
                    If OpenRecordSet(pobjADORs, "Select COUNT([" & strPrimaryExpression & "]) as [iCount] from " & strTableName, pobjConnection, CursorType.adOpenDynamic, RecordsetLockType.adLockPessimistic, CursorLocation.adUseServer) Then
                        ' If the recordset cannot be opened, iRowCount keeps its initial 0 and the
                        ' update is skipped.
                        iRowCount = pobjADORs("iCount").Value
                        CloseRecordset(pobjADORs, True)
                    End If

                    If iRowCount <> 0 Then
                        ' There is no WHERE clause, so every row, including any with a Null key,
                        ' receives the default.
                        pobjConnection.execute("UPDATE [" & strTableName & "] SET [" & strExpressionToBeFilled & "]=" & Quotes(strDefaultValue))
                    End If
                Else
                    If Not strFileName Is Nothing Then
                        If OpenConnection(pobjConnection, strFileName) Then
                            If Not pobjConnection Is Nothing Then
                                ' Jumps back to the top of the loop, where the newly opened
                                ' connection is no longer Nothing, so the count and update run.
                                GoTo NextIteration
                            End If
                        End If
                    End If
                End If
                Exit Do

NextIteration:
            Loop

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "AdObjectInfoBase", PROCNAME)
        Finally
            ' Runs on every exit, so the count recordset is released even when the query or the
            ' update throws.
            CloseRecordset(pobjADORs, True)
        End Try
    End Sub

    ''' <summary>
    ''' Creates tables and adds columns that older DomainList/ServerList, Settings and CustomReports
    ''' files lack. CheckDB runs it after CheckAndAlterTableSchema, so tables created here are
    ''' already at their final widths.
    ''' </summary>
    Private Sub CheckAndCreateNewTables(ByVal strFilename As String, ByVal strResource As String)

        On Error GoTo HandleErr
        Dim cnDB As Object = Nothing

        If Len(Trim(strFilename)) = 0 Then
            Exit Sub
        End If

        If OpenConnection(cnDB, strFilename) Then

            Select Case strResource
                Case "DomainList", "ServerList"
                    If Not Support.Common.TableExists(strFilename, "tblDomains") Then
                        cnDB.execute("Create Table [tblDomains] ([Domain Name] Text(25))", , ExecuteOptions.adExecuteNoRecords)
                    End If

                    If Not Support.Common.TableExists(strFilename, "tblError") Then
                        cnDB.execute("Create Table [tblError]  (Src Text(255), [TargetHost] Text(255), ErrorNumber Long, ErrorItemName Memo, ErrorMessage Memo)", , ExecuteOptions.adExecuteNoRecords)
                    End If

                    ' If tblError was just created above, TargetHost already exists and this ALTER
                    ' is skipped. The probe catches files whose tblError has no such column.
                    If Not TableFieldExists(strFilename, "tblError", "TargetHost") Then
                        cnDB.execute("alter table tblError Add [TargetHost] Text(255)", , ExecuteOptions.adExecuteNoRecords)
                    End If

                Case "Settings"
                    ' These four columns are added without values. CheckDB back-fills them after
                    ' this method returns, using column probes it took before this method ran.
                    If Not TableFieldExists(strFilename, "tblScheduledHosts", "[Host Input Option]") Then
                        cnDB.execute("ALTER TABLE [tblScheduledHosts] ADD [Host Input Option] Integer", , ExecuteOptions.adExecuteNoRecords)
                    End If

                    If Not TableFieldExists(strFilename, "tblExportSettings", "[Create time stamp folder]") Then
                        cnDB.execute("ALTER TABLE [tblExportSettings] ADD [Create time stamp folder] TEXT(6)", , ExecuteOptions.adExecuteNoRecords)
                    End If

                    If Not TableFieldExists(strFilename, "tblScheduleMain", "[Report Type]") Then
                        cnDB.execute("ALTER TABLE [tblScheduleMain] ADD [Report Type] Integer", , ExecuteOptions.adExecuteNoRecords)
                    End If

                    If Not TableFieldExists(strFilename, "tblScheduledReports", "[Report Type]") Then
                        cnDB.execute("ALTER TABLE [tblScheduledReports] ADD [Report Type] Integer", , ExecuteOptions.adExecuteNoRecords)
                    End If

                    ' The remaining Settings tables are created only when absent, with the same
                    ' column definitions CheckDB uses for a new Settings file.
                    If Not Support.Common.TableExists(strFilename, "tblReportFilterCriteria") Then
                        cnDB.execute("Create table [tblReportFilterCriteria] ([Task Name] Text(100), [Report ID] Text(55), [Report Type] Integer, [Filter Criteria Name] Text(200))", , ExecuteOptions.adExecuteNoRecords)
                    End If

                    If Not Support.Common.TableExists(strFilename, "tblBuiltinReportFields") Then
                        cnDB.execute("Create table [tblBuiltinReportFields] ([Task Name] Text(100),[Object Name] Text(35), [Report ID] Text(55),[Fields Value] Memo)", , ExecuteOptions.adExecuteNoRecords)
                    End If

                    If Not Support.Common.TableExists(strFilename, "tblBRSecurityRptDetails") Then
                        cnDB.execute("Create Table [tblBrSecurityRptDetails]  ([Task Name] Text(100), [Report Name] Text(250), [Report ID] Text(55), [Report Template ID] Integer, [Object Name] Text(255), [Field Names] Memo,  [Host Name] Text(255), [Domain Name] Text(32), [Scan Option] Integer)", , ExecuteOptions.adExecuteNoRecords)
                    End If

                    If Not Support.Common.TableExists(strFilename, "tblBrSecurityRptADContainerList") Then
                        cnDB.execute("Create Table [tblBRSecurityRptADContainerList]  ([Task Name] Text(100), [Report Name] Text(250), [Report ID] Text(55), [Report Template ID] Integer, [Domain Name] Text(32), [Domain DNS Name] Text(255), [Container DN] Memo, [Container Level] Integer, [Include subContainers] Integer)", , ExecuteOptions.adExecuteNoRecords)
                    End If

                    If Not Support.Common.TableExists(strFilename, "tblBrSecurityRptADUserList") Then
                        cnDB.execute("Create Table [tblBRSecurityRptADUserList] ([Task Name] Text(100), [Report Name] Text(250), [Report ID] Text(55), [Report Template ID] Integer, [Account Name] Text(255), [Account Sid] Text(255))", , ExecuteOptions.adExecuteNoRecords)
                    End If

                    If Not Support.Common.TableExists(strFilename, "tblCustomView") Then
                        cnDB.execute("Create Table [tblCustomView] ([ReportID] Text(100), [ReportType] Integer, [Fields] Memo)", , ExecuteOptions.adExecuteNoRecords)
                    End If

                    If Not Support.Common.TableExists(strFilename, "tblCustomQueryMain") Then
                        cnDB.execute("Create Table [tblCustomQueryMain]  ([Custom Query Name] Text(250), [Description] Text(255), [Object Name] Text(35), [Custom Query Type] Integer, [Version] Text(10), [Obsolete] YesNo)", , ExecuteOptions.adExecuteNoRecords)
                    End If

                    If Not Support.Common.TableExists(strFilename, "tblCustomQueryFieldsList") Then
                        cnDB.execute("Create Table [tblCustomQueryFieldsList]  ([Custom Query Name] Text(250), [Object Name] Text(35),[Object Display Name] Text(35),[LDAP Query] Text(250), [Fields-list] Memo,[User Query] Text(225),[Domain Name] Text(35),[Host Name] Text(35),[Scope] Memo,[One level] text(250),[Description] text(250))", , ExecuteOptions.adExecuteNoRecords)
                    End If

                    If Not Support.Common.TableExists(strFilename, "tblCustomQueryDetails") Then
                        cnDB.execute("Create Table [tblCustomQueryDetails]  ([Custom Query Name] Text(250),[Object Name] Text(35), [Tab Name] Text(255), [Tab ID] Text(255), [Tab Table Name] Text(100), [Field Name] Text(100), [Sno] Integer)", , ExecuteOptions.adExecuteNoRecords)
                    End If

                Case "CustomReports"
                    If Not Support.Common.TableExists(strFilename, "tblCustomReportDynamicAttributesInfo") Then
                        cnDB.execute("Create Table [tblCustomReportDynamicAttributesInfo]  ([Custom Report Name] Text(250), [Object Name] Text(35), [Attribute LDAP Name] Text(255),[Attribute Common Name] Text (255),[IsInGlobalCatalog] YesNo,[IsSingleValued] YesNo,[Syntax] Integer,[Priority] Text(10))", , ExecuteOptions.adExecuteNoRecords)
                    End If

            End Select

            CloseConnection(cnDB)

        End If

ErrLbl:

        If Not cnDB Is Nothing Then
            CloseConnection(cnDB)
        End If

        Exit Sub

' Logs the error and resumes at ErrLbl, so the connection is closed and any remaining creations in
' the branch are skipped.
HandleErr:
        WriteToLog(Err.Number, Err.Description, "ADObjectInfoBase", "CheckAndCreateNewTables")
        Resume ErrLbl

    End Sub

    ''' <summary>
    ''' Opens a connection to the file, creates an ADODB recordset and releases both. Any error is
    ''' resumed at ErrLbl without logging, so a call never raises.
    ''' </summary>
    Private Sub AlterScheduleTableSchema(ByVal strFilename As String)

        On Error GoTo HandleErr

        Dim cnDB As Object
        Dim rsDB As Object


        cnDB = Nothing
        rsDB = Nothing

        If OpenConnection(cnDB, strFilename) Then
            rsDB = CreateObject("ADODB.Recordset")
            CloseConnection(cnDB)
        End If

ErrLbl:
        If Not (rsDB Is Nothing) Then
            If (rsDB.State) Then
                rsDB.Close()
            End If
            rsDB = Nothing
        End If

        If Not cnDB Is Nothing Then
            CloseConnection(cnDB)
        End If
        Exit Sub

HandleErr:
        Resume ErrLbl

    End Sub

    ''' <summary>
    ''' Sets one column to the same value on every row of a table. Table and column names are
    ''' inserted as given, so callers pass them already bracketed. The value is concatenated
    ''' unquoted, which suits numeric columns: the enum passed from CheckDB becomes its numeric
    ''' value in the statement.
    ''' </summary>
    Private Sub UpdateDefaultHostInputOptionForAllScheduledTasks(ByVal strFName As String, ByVal strTName As String, ByVal strColName As String, ByVal strColValue As Object)

        On Error GoTo HandleErr
        Dim cnObj As Object = Nothing

        If OpenConnection(cnObj, strFName) Then

            If Not ISEmpty(Trim(strTName)) Then
                If Not ISEmpty(Trim(strColName)) Then
                    cnObj.execute("UPDATE " & strTName & " SET " & strColName & " = " & strColValue)
                End If
            End If

            CloseConnection(cnObj)
        End If

ErrLbl:

        If Not cnObj Is Nothing Then
            CloseConnection(cnObj)
        End If

        Exit Sub

' Logs the error and resumes at ErrLbl so the connection is closed. The caller never sees the
' failure.
HandleErr:
        WriteToLog(Err.Number, Err.Description, "ADObjectInfoBase", "UpdateDefaultHostInputOptionForAllScheduledTasks")
        Resume ErrLbl
    End Sub

    ''' <summary>
    ''' Works like UpdateDefaultHostInputOptionForAllScheduledTasks but accepts an optional WHERE
    ''' condition. The value is inserted verbatim, so text values must arrive already quoted
    ''' (CheckDB passes Quotes("Yes")), while enum values become numbers.
    ''' </summary>
    Private Sub UpdateTableWithDefaultFieldValue(ByVal strFName As String, ByVal strTName As String, ByVal strColName As String, ByVal strColValue As Object, Optional ByVal strCondition As String = "")

        'Function Created to Update Records With Default Fields Values

        On Error GoTo HandleErr
        Dim cnObj As Object = Nothing
        Dim strUpdateQuery As String
        If OpenConnection(cnObj, strFName) Then

            If Not ISEmpty(Trim(strTName)) Then
                If Not ISEmpty(Trim(strColName)) Then
                    If ISEmpty(Trim(strCondition)) Then
                        ' Example: table [tblScheduleMain], column [Report Type] and the
                        ' object-report enum produce UPDATE [tblScheduleMain] SET [Report Type] =
                        ' followed by that enum's number, applied to every row.
                        strUpdateQuery = "UPDATE " & strTName & " SET " & strColName & " = " & strColValue
                    Else
                        ' The condition text is appended unchanged, so only rows it matches are
                        ' updated.
                        strUpdateQuery = "UPDATE " & strTName & " SET " & strColName & " = " & strColValue & " WHERE " & strCondition
                    End If
                    cnObj.execute(strUpdateQuery, , ExecuteOptions.adExecuteNoRecords)
                End If
            End If

            CloseConnection(cnObj)
        End If

ErrLbl:

        If Not cnObj Is Nothing Then
            CloseConnection(cnObj)
        End If

        Exit Sub

HandleErr:
        WriteToLog(Err.Number, Err.Description, "ADObjectInfoBase", "UpdateTableWithDefaultFieldValue")
        Resume ErrLbl
    End Sub


    ''' <summary>
    ''' Returns one fixed list of Active Directory object type names chosen by ListOption. Option 0
    ''' is the full list of 13 names; 2 drops RSoP (12 names); 4 also drops Starter GPOs (11); 8
    ''' also drops Group Policy Objects (10). Options 1, 3, 5, 6 and 7 are smaller selections, and
    ''' only 7 includes Security. Any other value leaves arrTemp unassigned when it reaches
    ''' CopyArray.
    ''' </summary>
    Public Function GetActiveDirectoryObjectNames(Optional ByVal ListOption As Short = 0) As String()
        Dim arrTemp() As String

        Select Case ListOption
            Case 0
                ' ReDim takes the upper bound, so ReDim arrTemp(12) holds 13 names at indices 0 to
                ' 12.
                ReDim arrTemp(12)
                arrTemp(0) = "Domain"
                arrTemp(1) = "Sites"
                arrTemp(2) = "Organizational Units"
                arrTemp(3) = "Computer Accounts"
                arrTemp(4) = "Users"
                arrTemp(5) = "Groups"
                arrTemp(6) = "Contacts"
                arrTemp(7) = "Foreign Security Principals"
                arrTemp(8) = "RSoP"
                arrTemp(9) = "Group Policy Objects"
                arrTemp(10) = "Starter GPOs"
                arrTemp(11) = "WMI Filters"
                arrTemp(12) = "Password Settings Objects"
            Case 1
                ReDim arrTemp(3)
                arrTemp(0) = "Organizational Units"
                arrTemp(1) = "Computer Accounts"
                arrTemp(2) = "Users"
                arrTemp(3) = "Groups"
            Case 2
                ReDim arrTemp(11)
                arrTemp(0) = "Domain"
                arrTemp(1) = "Sites"
                arrTemp(2) = "Organizational Units"
                arrTemp(3) = "Computer Accounts"
                arrTemp(4) = "Users"
                arrTemp(5) = "Groups"
                arrTemp(6) = "Contacts"
                arrTemp(7) = "Foreign Security Principals"
                arrTemp(8) = "Group Policy Objects"
                arrTemp(9) = "Starter GPOs"
                arrTemp(10) = "WMI Filters"
                arrTemp(11) = "Password Settings Objects"
            Case 8
                ReDim arrTemp(9)
                arrTemp(0) = "Domain"
                arrTemp(1) = "Sites"
                arrTemp(2) = "Organizational Units"
                arrTemp(3) = "Computer Accounts"
                arrTemp(4) = "Users"
                arrTemp(5) = "Groups"
                arrTemp(6) = "Contacts"
                arrTemp(7) = "Foreign Security Principals"
                arrTemp(8) = "WMI Filters"
                arrTemp(9) = "Password Settings Objects"
            Case 4
                ReDim arrTemp(10)
                arrTemp(0) = "Domain"
                arrTemp(1) = "Sites"
                arrTemp(2) = "Organizational Units"
                arrTemp(3) = "Computer Accounts"
                arrTemp(4) = "Users"
                arrTemp(5) = "Groups"
                arrTemp(6) = "Contacts"
                arrTemp(7) = "Foreign Security Principals"
                arrTemp(8) = "Group Policy Objects"
                arrTemp(9) = "WMI Filters"
                arrTemp(10) = "Password Settings Objects"
            ' Order differs between lists: option 3 puts Groups before Users, and option 5 places
            ' Sites last. Callers that index by position must use the matching option.
            Case 3
                ReDim arrTemp(5)
                arrTemp(0) = "Domain"
                arrTemp(1) = "Sites"
                arrTemp(2) = "Groups"
                arrTemp(3) = "Users"
                arrTemp(4) = "Contacts"
                arrTemp(5) = "Group Policy Objects"
            Case 5
                ReDim arrTemp(6)
                arrTemp(0) = "Domain"
                arrTemp(1) = "Organizational Units"
                arrTemp(2) = "Computer Accounts"
                arrTemp(3) = "Users"
                arrTemp(4) = "Groups"
                arrTemp(5) = "Group Policy Objects"
                arrTemp(6) = "Sites"

            Case 6
                ReDim arrTemp(3)
                arrTemp(0) = "Domain"
                arrTemp(1) = "Organizational Units"
                arrTemp(2) = "Computer Accounts"
                arrTemp(3) = "Groups"
            Case 7
                ReDim arrTemp(4)
                arrTemp(0) = "Users"
                arrTemp(1) = "Computer Accounts"
                arrTemp(2) = "Groups"
                arrTemp(3) = "Contacts"
                arrTemp(4) = "Security"

        End Select

        ' arrTemp is a local built afresh on each call, so no list is shared between calls.
        GetActiveDirectoryObjectNames = CopyArray(arrTemp)

    End Function

    ''' <summary>
    ''' Only the name "site", in any letter case since LCase is applied, reports sub-objects. This
    ''' matches the one name GetSubObjects has a list for.
    ''' </summary>
    Public Function HasSubObjects(ByRef vObjectName As Object) As Boolean

        HasSubObjects = False
        Select Case LCase(vObjectName)
            Case "site"
                HasSubObjects = True
        End Select

    End Function

    ''' <summary>
    ''' For "site" in any letter case, returns eight site-related child object names. For any other
    ''' name, arrTemp is never assigned before CopyArray; HasSubObjects tells which names have a
    ''' list.
    ''' </summary>
    Public Function GetSubObjects(ByRef vObjectName As Object) As String()

        Dim arrTemp() As String

        Select Case LCase(vObjectName)
            Case "site"
                ReDim arrTemp(7)
                arrTemp(0) = "Servers"
                arrTemp(1) = "NTDS Site Settings"
                arrTemp(2) = "NTDS Server Settings"
                arrTemp(3) = "Licensing Site Settings"
                arrTemp(4) = "Site Links"
                arrTemp(5) = "Site Link Bridges"
                arrTemp(6) = "Connections"
                arrTemp(7) = "Inter-Site Transports"

        End Select

        GetSubObjects = CopyArray(arrTemp)

    End Function

    Public Function GetAllSummaryReportNames() As String()
        ' Upper bound 2 gives three summary report names.
        Dim arrTmp(2) As String
        arrTmp(0) = "Object Summary"
        arrTmp(1) = "Security Summary"
        arrTmp(2) = "Delegated Permissions Summary"
        GetAllSummaryReportNames = CopyArray(arrTmp)
    End Function


    ''' <summary>
    ''' Finds, for a built-in filter ID, every report object class that supports it, and returns
    ''' entries of the form "objectname;tablename". It instantiates each class named by
    ''' GetReportObjectClassNames and asks GetReportIDForBuiltinFilter whether the filter applies.
    ''' When it does, it takes the first table name that GetTableName gives for the object name that
    ''' call produced. When no class matches, arrObjectNames stays Nothing when it reaches
    ''' CopyArray.
    ''' </summary>
    Public Function GetReportIDAndTableNameForBuiltinFilter(ByVal strFilterID As String) As String()

        Dim strSearchObjectName As String = ""
        Dim objTemp As Object
        Dim arrReportName() As String
        Dim arrTableName() As String
        Dim arrObjectNames() As String = Nothing

        Dim iRetIndex As Short = 0
        Dim i As Short
        arrReportName = CopyArray(GetReportObjectClassNames)
        For i = 0 To UBound(arrReportName)
            ' Each case label must match a name from GetReportObjectClassNames exactly. A name
            ' without a case would leave objTemp as Nothing, since it is reset at the end of every
            ' pass, and the late-bound call below would raise to the caller; this function has no
            ' error handler.
            Select Case arrReportName(i)
                Case "organizationalUnit"
                    objTemp = New OrganizationalUnit
                Case "ComputerAccount"
                    objTemp = New ComputerAccount
                Case "Domain"
                    objTemp = New Domain
                Case "Site"
                    objTemp = New Site
                Case "User"
                    objTemp = New User

                Case "Group"
                    objTemp = New Group(False)

                Case "Contact"
                    objTemp = New Contact

                Case "RSoPReport"
                    objTemp = New RSoPReport

            End Select
            ' Late-bound call. strSearchObjectName is read after it returns, so its value after
            ' the call is what names the object in the result.
            If objTemp.GetReportIDForBuiltinFilter(strFilterID, strSearchObjectName) Then
                arrTableName = objTemp.GetTableName(strSearchObjectName)
                ' ReDim Preserve grows the result by one slot per match and keeps earlier entries,
                ' so iRetIndex ends as the number of matches.
                ReDim Preserve arrObjectNames(iRetIndex)
                ' Example: a match with object name N whose table list is T1, T2 adds "N;T1". Only
                ' the first table is kept.
                arrObjectNames(iRetIndex) = strSearchObjectName & ";" & arrTableName(0)
                iRetIndex = iRetIndex + 1
            End If
            objTemp = Nothing
        Next
        GetReportIDAndTableNameForBuiltinFilter = CopyArray(arrObjectNames)
        If Not IsNothing(arrReportName) Then
            arrReportName = Nothing
        End If
        objTemp = Nothing
    End Function

    ''' <summary>
    ''' Class names in the order GetReportIDAndTableNameForBuiltinFilter probes them, which is also
    ''' the order of its result entries.
    ''' </summary>
    Private Function GetReportObjectClassNames() As String()
        Dim arrTemp(7) As String
        arrTemp(0) = "organizationalUnit"
        arrTemp(1) = "ComputerAccount"
        arrTemp(2) = "Domain"
        arrTemp(3) = "Site"
        arrTemp(4) = "User"
        arrTemp(5) = "Group"
        arrTemp(6) = "Contact"
        arrTemp(7) = "RSoPReport"
        GetReportObjectClassNames = CopyArray(arrTemp)
    End Function

    ''' <summary>
    ''' Each entry is "display name;filter ID", and upper bound 21 gives 22 entries. The 22 IDs are
    ''' exactly the keys accepted by GetFilterFieldsForReport and
    ''' GetFilterConditionsForBuiltinFilter. An ID added or renamed here must change in both of
    ''' those as well, with the same spelling; AccountNevexExpires is matched as written.
    ''' </summary>
    Public Function GetListofBuiltinFilters() As String()

        Dim arrFillerNames(21) As String

        arrFillerNames(0) = "Full Control (Built-in);SecurityFullControl"
        arrFillerNames(1) = "Success Audits (Built-in);AuditSuccess"
        arrFillerNames(2) = "Failure Audits (Built-in);AuditFailure"
        arrFillerNames(3) = "Change password at next logon (Built-in);ChangePWD"
        arrFillerNames(4) = "Cannot change password (Built-in);CantChangePWD"
        arrFillerNames(5) = "Password never expires (Built-in);PWDNeverExpires"
        arrFillerNames(6) = "Disabled Accounts (Built-in);DisabledAccounts"
        arrFillerNames(7) = "Locked out accounts (Built-in);LockedAccounts"
        arrFillerNames(8) = "Account never expires (Built-in);AccountNevexExpires"
        arrFillerNames(9) = "Manage User Accounts (Built-in);ManageUsersInOU"
        arrFillerNames(10) = "Join Computer to Domain (Built-in);JoinComputer"
        arrFillerNames(11) = "Manage GP Links (Built-in);ManageGPLinks"
        arrFillerNames(12) = "Groups with no members (Built-in);NoMembers"
        arrFillerNames(13) = "Computers trusted for delegation (Built-in);CompTrustedForDelegation"
        arrFillerNames(14) = "Disabled computer accounts (Built-in);DisabledComputers"
        arrFillerNames(15) = "Domain Controllers (Built-in);DCComputers"
        arrFillerNames(16) = "Workstations and Servers (Built-in);MemberComputers"
        arrFillerNames(17) = "Windows NT computers (Built-in);NTComputers"
        arrFillerNames(18) = "Windows 2000 Server computers (Built-in);2000ServerComputers"
        arrFillerNames(19) = "Windows Server 2003 computers (Built-in);2003ServerComputers"
        arrFillerNames(20) = "Windows 2000 Professional computers (Built-in);2000ProfComputers"
        arrFillerNames(21) = "Windows XP Professional computers (Built-in);XPComputers"

        GetListofBuiltinFilters = CopyArray(arrFillerNames)
    End Function

    ''' <summary>
    ''' Returns the field list a report object gives for strReportID when strFilterID is one of the
    ''' 22 built-in filters, and an empty string otherwise. The class is chosen from the text before
    ''' "Report" in the ID: "UserReport3" gives iPos 5 and prefix "User", hence a User instance. An
    ''' ID without "Report" gives iPos 0, so Mid gets length -1 and throws. That error, a prefix
    ''' naming no class, or an unknown filter all end with the empty string.
    ''' </summary>
    Public Function GetFilterFieldsForReport(ByVal strReportID As String, ByVal strFilterID As String) As String

        ' Because the handler points at the exit label, any failure returns strRetVal as it stood,
        ' which is normally the empty string.
        On Error GoTo ErrLbl
        Dim strRetVal As String
        Dim iPos As Short
        Dim objCNT As Object = Nothing
        Dim strTemp As String = Nothing
        strRetVal = ""

        iPos = InStr(strReportID, "Report")

        strTemp = Mid(strReportID, 1, iPos - 1)

        ' Matching is on the lower-cased prefix, so "userReport1" and "UserReport1" choose the
        ' same class.
        Select Case LCase(strTemp)
            Case "computeraccount"
                objCNT = New ComputerAccount
            Case "contact"
                objCNT = New Contact
            Case "domain"
                objCNT = New Domain
            Case "group"
                objCNT = New Group(False)
            Case "organizationalunit"
                objCNT = New OrganizationalUnit
            Case "rsopreport"
                objCNT = New RSoPReport
            Case "site"
                objCNT = New Site
            Case "user"
                objCNT = New User
        End Select

        Select Case strFilterID
            Case "SecurityFullControl", "AuditSuccess", "AuditFailure", "ManageUsersInOU", "JoinComputer", "ManageGPLinks", "NoMembers", "CompTrustedForDelegation", "DisabledComputers", "NTComputers", "2000ServerComputers", _
                 "2003ServerComputers", "2000ProfComputers", "XPComputers", "DCComputers", "MemberComputers", "ChangePWD", "CantChangePWD", "PWDNeverExpires", "DisabledAccounts", "LockedAccounts", "AccountNevexExpires"

                ' Late-bound call, indexed by the full report ID rather than the prefix. If no
                ' class was created above, objCNT is Nothing, this raises, and the result is the
                ' empty string.
                strRetVal = objCNT.Fields(strReportID)

        End Select

ErrLbl:

        GetFilterFieldsForReport = strRetVal

        objCNT = Nothing

    End Function

    ''' <summary>
    ''' Returns SQL condition fragments for a built-in filter ID, each comparing a report column
    ''' with a value wrapped by Quotes. Most filters give one fragment. SecurityFullControl gives
    ''' two, and the second already starts with AND, so joining the elements in order yields one
    ''' condition. An unknown ID leaves the array Nothing when it reaches CopyArray.
    ''' </summary>
    Public Function GetFilterConditionsForBuiltinFilter(ByVal strBuiltinFilterID As String) As String()

        Dim strFilterCondition() As String = Nothing

        Select Case strBuiltinFilterID
            Case "SecurityFullControl"
                ' Upper bound 1 gives two fragments, the Full Control permission test and the
                ' Allow type test.
                ReDim strFilterCondition(1)
                strFilterCondition(0) = "[Permissions] = " & Quotes("Full Control")
                strFilterCondition(1) = "AND [Type] = " & Quotes("Allow")
            Case "AuditSuccess"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[Type] = " & Quotes("Success")
            Case "AuditFailure"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[Type] = " & Quotes("Fail")
            Case "ChangePWD"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[User must change password at next logon] = " & Quotes("True")

            Case "CantChangePWD"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[User cannot change password] = " & Quotes("True")

            Case "PWDNeverExpires"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[Password never expires] = " & Quotes("True")

            Case "DisabledAccounts"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[Account is disabled] = " & Quotes("True")

            Case "LockedAccounts"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[Account is locked out] = " & Quotes("True")

            Case "AccountNevexExpires"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[Account expires] = " & Quotes("False")

            Case "ManageUsersInOU"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[Delegated Task] = " & Quotes("Create, delete, and manage user accounts")

            Case "JoinComputer"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[Delegated Task] = " & Quotes("Join a computer to the domain")

            Case "ManageGPLinks"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[Delegated Task] = " & Quotes("Manage Group Policy links")

            Case "NoMembers"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[Members] = " & Quotes(Nothing)

            Case "CompTrustedForDelegation"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[Trust computer for delegation] = " & Quotes("Yes")

            Case "DisabledComputers"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[Account is disabled] = " & Quotes("True")

            Case "NTComputers"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[Operating System] = " & Quotes("Windows NT")

            Case "2000ServerComputers"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[Operating System] = " & Quotes("Windows 2000 Server")

            Case "2003ServerComputers"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[Operating System] = " & Quotes("Windows Server 2003")

            Case "2000ProfComputers"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[Operating System] = " & Quotes("Windows 2000 Professional")

            Case "XPComputers"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[Operating System] = " & Quotes("Windows XP Professional")

            Case "DCComputers"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[Role] = " & Quotes("Domain Controller")

            Case "MemberComputers"
                ReDim strFilterCondition(0)
                strFilterCondition(0) = "[Role] = " & Quotes("Workstation or Server")

        End Select


        GetFilterConditionsForBuiltinFilter = CopyArray(strFilterCondition)
    End Function

    ''' <summary>
    ''' Tests whether a column exists by opening a zero-row query (WHERE 1=2) that names it, so no
    ''' data is read. The result starts True and becomes False only when the open fails with the one
    ''' error number tested in HandleErr. An empty file name, a connection that fails to open, or
    ''' any other error all report True, and callers then skip adding the column.
    ''' </summary>
    Private Function TableFieldExists(ByVal strFileName As String, ByVal strTable As String, ByVal strField As String) As Boolean

        On Error GoTo HandleErr

        Dim cnObj As Object = Nothing
        Dim rsTbl As Object = Nothing

        TableFieldExists = True

        If Len(strFileName) = 0 Then
            Exit Function
        End If

        ' rsTbl is created before OpenConnection, so cleanup at ErrLbl finds it whether or not the
        ' connection opened.
        rsTbl = CreateObject("ADODB.Recordset")

        If OpenConnection(cnObj, strFileName) Then
            ' strField is inserted as given, so callers pass it bracketed ("[Host Input Option]")
            ' or bare ("TargetHost"). Names containing spaces need the brackets.
            rsTbl.Open("Select " & strField & " from " & strTable & " WHERE 1=2", cnObj, CursorType.adOpenForwardOnly, RecordsetLockType.adLockReadOnly)
            CloseConnection(cnObj)
        End If

' Reached after success or from HandleErr. It closes the connection, and closes the recordset if
' its State shows it open.
ErrLbl:

        If Not cnObj Is Nothing Then
            CloseConnection(cnObj)
        End If

        If Not (rsTbl Is Nothing) Then
            If (rsTbl.State) Then
                rsTbl.Close()
            End If

            rsTbl = Nothing
        End If

        Exit Function

HandleErr:

        ' Only this error number counts as a missing column. Every other error leaves the True
        ' default.
        If Err.Number = -2147217904 Then
            TableFieldExists = False
        End If

        Resume ErrLbl
    End Function

    ''' <summary>
    ''' Default property, so an instance indexed with a category string, as in obj("Security
    ''' Reports"), returns this list. Each of the two known categories yields four "title;report ID"
    ''' entries, and any other category returns Nothing. The IDs are the keys that
    ''' GetBuiltinSecurityReportDescription accepts.
    ''' </summary>
    Default Public ReadOnly Property GetBuiltinSecurityReportNames(ByVal strSecurityReportCategory As String) As String()
        Get
            Dim arrTmpReportNames() As String = Nothing

            Select Case strSecurityReportCategory

                Case "Security Reports"
                    ReDim arrTmpReportNames(3)

                    arrTmpReportNames(0) = "List of Users/Groups having Full control security permissions on AD objects;BRSecurityReport1"
                    arrTmpReportNames(1) = "List of Users/Groups having Deny type permissions on AD objects;BRSecurityReport2"
                    arrTmpReportNames(2) = "List of Users/Groups having Inherited permissions on AD objects;BRSecurityReport3"
                    arrTmpReportNames(3) = "List of Users/Groups having Non-Inherited permissions on AD Objects;BRSecurityReport4"


                Case "Auditing Reports"
                    ReDim arrTmpReportNames(3)

                    arrTmpReportNames(0) = "List of Users/Groups having Full control Auditing permissions on AD objects;BRAuditingReport1"
                    arrTmpReportNames(1) = "List of Users/Groups having Fail type auditing permissions on AD objects;BRAuditingReport2"
                    arrTmpReportNames(2) = "List of Users/Groups having Inherited auditing permissions on AD objects;BRAuditingReport3"
                    arrTmpReportNames(3) = "List of Users/Groups having Non-Inherited auditing permissions on AD objects;BRAuditingReport4"

                Case Else
                    arrTmpReportNames = Nothing

            End Select


            GetBuiltinSecurityReportNames = arrTmpReportNames

        End Get

    End Property

    ''' <summary>
    ''' Returns the description for one of the eight report IDs listed by
    ''' GetBuiltinSecurityReportNames. An unknown ID leaves strDescription unassigned, so the result
    ''' is Nothing rather than an empty string.
    ''' </summary>
    Public ReadOnly Property GetBuiltinSecurityReportDescription(ByVal strReportID As String) As String
        Get

            Dim strDescription As String

            Select Case strReportID

                Case "BRSecurityReport1"
                    strDescription = "Displays the list of Users/Groups having Full control security permissions on AD objects."

                Case "BRSecurityReport2"
                    strDescription = "Displays the list of Users/Groups having Deny type permissions on AD objects."

                Case "BRSecurityReport3"
                    strDescription = "Displays the list of Users/Groups having Inherited permissions on AD objects."

                Case "BRSecurityReport4"
                    strDescription = "Displays the list of Users/Groups having Non-Inherited permissions on AD Objects."

                Case "BRAuditingReport1"
                    strDescription = "Displays the list of Users/Groups having Full control Auditing permissions on AD objects."

                Case "BRAuditingReport2"
                    strDescription = "Displays the list of Users/Groups having Fail type auditing permissions on AD objects."

                Case "BRAuditingReport3"
                    strDescription = "Displays the list of Users/Groups having Inherited auditing permissions on AD objects."

                Case "BRAuditingReport4"
                    strDescription = "Displays the list of Users/Groups having Non-Inherited auditing permissions on AD objects."

            End Select

            GetBuiltinSecurityReportDescription = strDescription

        End Get

    End Property

End Class
