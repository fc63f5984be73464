' Configures and runs a permission search over a directory, and creates and fills the builtin
' search definitions kept in EVRENOSettings.src. A caller sets the option properties and then
' calls Collect. Collect either creates a new numbered result table through
' CheckDBForPermissionLoad or checks the stored status of an earlier run, and then copies its
' options onto a MelteRio.PowerSearch, which does the collection. GetRequiredFields builds the
' column list for a run by starting from the default or delegation list and inserting optional
' columns; GetAllFields, CommaSeperatedFields and DefaultQuery read from it, and
' ConstructTableStructure builds a matching table layout. CheckDB and CreateStartUpTables create
' the three builtin tables and fill them from BuiltinPowerSearchReports, where the nested
' BuiltinReportSettings adds each report's settings on top of the defaults from BuiltinReportBase.
Imports EVRENOManager60.Support.Common
Imports EVRENOManager60.Support
Imports EvrenoReporting
''' <summary>
''' Holds the options of one power search. It creates a per-run result table in the report database
''' and hands the collection to MelteRio.PowerSearch. It also seeds the builtin reports into
''' EVRENOSettings.src.
''' </summary>
Public Class PowerSearch
    'Does not have database control - Can accept the source
    Implements Support.Common.IPowerSearchAccountsSelection, Support.Common.IBuiltInPowerSearchMGR, Support.Common.IStartUpTableCreator

#Region "Variable declaration"
    ''' <summary>
    ''' Passed as the source name to every WriteToLog call in this class, so each logged failure
    ''' carries this class name together with the method name given beside it.
    ''' </summary>
    Private Const CLASS_NAME As String = "evrenoManager.PowerSearch"
    ''' <summary>
    ''' Name of the result table for the current run. SetTableName sets it when a new table is
    ''' created, and Collect replaces it with the caller's table name on a refresh. DefaultQuery and
    ''' the status lookups read it, so it stays Nothing until one of those two paths has run.
    ''' </summary>
    Private m_PrivateTableName As String
    ''' <summary>
    ''' Connection details that only the four-argument constructor stores. Collect hands all four
    ''' unchanged to MelteRio.PowerSearch and passes the domain and DC names to the status lookup.
    ''' </summary>
    Private m_DCName As String
    Private m_DomainName As String
    Private m_UserName As String
    Private m_Password As String
    Private m_ReportID As String 'This will be the power search name always
    Private m_ReportName As String 'This will be the power search name always
    ''' <summary>
    ''' Both paths are stored only so that Collect can forward them to the collector; the AppPath
    ''' setter also publishes its value globally.
    ''' </summary>
    Private m_AppInstallFolderPath As String
    Private m_AppPath As String
    ''' <summary>
    ''' Besides being forwarded, the permission type drives m_IsDelegationTask through its setter,
    ''' which decides the column layout of the run.
    ''' </summary>
    Private m_PermissionType As String
    Private m_CheckedObjectClassNames As List(Of String)
    ''' <summary>
    ''' Option objects that are passed through to the collector as they are; no code in this class
    ''' reads their contents.
    ''' </summary>
    Private m_SearchInfo, m_SelectedPermissions, m_SelectedAceType, m_AccountsInfo As Object
    Private m_IsExactMatchForPermissions As Boolean
    ''' <summary>
    ''' Chooses between the default and delegation column sets in ConstructTableStructure and
    ''' DefaultQuery. Only the PermissionType setter writes it, and it only ever writes True, so
    ''' once set the flag stays True for the life of the instance.
    ''' </summary>
    Private m_IsDelegationTask As Boolean
    Private m_IncludeSID As Boolean
    Private m_ShowSpecific As Boolean
    ''' <summary>
    ''' Kept as Int16 to match the Short type of the PermissionAssignment property and the value
    ''' Collect hands on.
    ''' </summary>
    Private m_PermissionAssignment As Int16
    Private m_AccountSelectionType As Common.AccountsSelectionEnum
    Private m_ExcludeBuiltinSecurityPrincipals As Boolean
    ''' <summary>
    ''' The three inactive-account settings are stored through the IPowerSearchAccountsSelection
    ''' members and are only forwarded to the collector.
    ''' </summary>
    Private m_InActiveAccountDenomination As Common.DurationEnum
    Private m_InActiveAccountDuration As Integer
    Private m_AccountStatusFilter As Integer
    ''' <summary>
    ''' Shared by every instance in the process and starting from 0, so successive SetTableName
    ''' calls produce tblPowerSearch1, tblPowerSearch2 and so on, whichever instance makes the call.
    ''' </summary>
    Private Shared _iReportCount As Integer = 0
    ''' <summary>
    ''' Base column list for ordinary permission searches. The names are bracketed so they can go
    ''' straight into SQL, and they match the columns that ConstructTableStructure creates for this
    ''' case. The order here is the output order, and [Account Name], [Account Status] and
    ''' [Permissions] act as the anchors for the insertions made in GetRequiredFields.
    ''' </summary>
    Private DefaultFields() As String = {"[Account Name]", "[Account Status]", "[Object Name]", "[Object Type]", "[Fully qualified domain name of object]", "[Permissions]", "[Type]", "[Inherited]", "[Apply To]"}
    ''' <summary>
    ''' Base column list for delegation (Common Tasks) searches. [Permission Task Name] sits before
    ''' [Permissions], and [Type], [Inherited] and [Apply To] are left out, in line with the
    ''' delegation layout in ConstructTableStructure.
    ''' </summary>
    Private DelegationFields() As String = {"[Account Name]", "[Account Status]", "[Object Name]", "[Object Type]", "[Fully qualified domain name of object]", "[Permission Task Name]", "[Permissions]"}
    Private m_IncludeGroupMemberShip As Boolean
    ''' <summary>
    ''' Names of the three builtin tables in EVRENOSettings.src. CheckDB looks for all three, and
    ''' the other two tables reference the IDs table by BRID, so the IDs table has to be created and
    ''' filled first.
    ''' </summary>
    Private Const builtinPSIDs As String = "tblBuiltinPSIDs"
    Private Const builtinPSMain As String = "tblBuiltinPSMain"
    Private Const builtinPSPermissions As String = "tblBuiltinPSPermissions"

#End Region

#Region "Properties"
    ''' <summary>
    ''' Whether category to be searcched is General Permissions or Special Permissions Search Type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 
    Public Property PermissionType As String
        Get
            Return m_PermissionType
        End Get
        Set(ByVal value As String)
            m_PermissionType = value
            ' String.Compare is case-sensitive here, so only the exact text "Common Tasks" turns
            ' on delegation mode; any other value leaves the flag as it was.
            If String.Compare(m_PermissionType, "Common Tasks") = 0 Then
                m_IsDelegationTask = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Installation folder path
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AppInstallFolderPath As String
        Get
            Return m_AppInstallFolderPath
        End Get
        Set(ByVal value As String)
            m_AppInstallFolderPath = value
        End Set
    End Property

    ''' <summary>
    ''' Where EVRENO is installed
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AppPath As String
        Get
            Return m_AppPath
        End Get
        Set(ByVal value As String)
            m_AppPath = value
            ' Also assigns EvrenoConstants.gstrAppPath, so the last instance to set AppPath decides
            ' that value for all code that reads it.
            EvrenoConstants.gstrAppPath = value
        End Set
    End Property

    ''' <summary>
    ''' Power search name
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ReportID As String
        Get
            Return m_ReportID
        End Get
        Set(ByVal value As String)
            m_ReportID = value
        End Set
    End Property

    ''' <summary>
    ''' Builtin PowerSearch database path
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property builtinPSPath() As String
        Get
            ' A path is returned only when ReportID is set, yet the lookup itself uses ReportName.
            ' When ReportID is Nothing the getter falls through and returns Nothing, and that
            ' Nothing is the database path that Collect and CheckDBForPermissionLoad then receive.
            If ReportID IsNot Nothing Then
                Return ReportDatabaseUtilities.CurrentPath(ReportName)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Power search name
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ReportName As String
        Get
            Return m_ReportName
        End Get
        Set(ByVal value As String)
            m_ReportName = value
        End Set
    End Property

    ''' <summary>
    ''' Ldap names for objects to be searched
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CheckedObjectClassNames As List(Of String)
        Get
            Return m_CheckedObjectClassNames
        End Get
        Set(ByVal value As List(Of String))
            m_CheckedObjectClassNames = value
        End Set
    End Property

    Public Property SearchInfo As Object
        Get
            Return m_SearchInfo
        End Get
        Set(ByVal value As Object)
            m_SearchInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Selected permissions
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SelectedPermissions As Object
        Get
            Return m_SelectedPermissions
        End Get
        Set(ByVal value As Object)
            m_SelectedPermissions = value
        End Set
    End Property


    ''' <summary>
    ''' Selected ace type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SelectedAceType As Object
        Get
            Return m_SelectedAceType
        End Get
        Set(ByVal value As Object)
            m_SelectedAceType = value
        End Set
    End Property
    ''' <summary>
    ''' Permission assigment 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PermissionAssignment As Short
        Get
            Return m_PermissionAssignment
        End Get
        Set(ByVal value As Short)
            m_PermissionAssignment = value
        End Set
    End Property
    ''' <summary>
    ''' Accounts info
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AccountsInfo As Object
        Get
            Return m_AccountsInfo
        End Get
        Set(ByVal value As Object)
            m_AccountsInfo = value
        End Set
    End Property

    ''' <summary>
    ''' EXact match for permission
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsExactMatchForPermissions As Boolean
        Get
            Return m_IsExactMatchForPermissions
        End Get
        Set(ByVal value As Boolean)
            m_IsExactMatchForPermissions = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets Builtin SID
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IncludeSID As Boolean
        Get
            Return m_IncludeSID
        End Get
        Set(ByVal value As Boolean)
            m_IncludeSID = value
        End Set
    End Property
    ''' <summary>
    ''' Specific permission is to be displayed
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ShowSpecific As Boolean
        Get
            Return m_ShowSpecific
        End Get
        Set(ByVal value As Boolean)
            m_ShowSpecific = value
        End Set
    End Property
    ''' <summary>
    ''' Retrieve member group object data
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IncludeGroupMembership As Boolean Implements Support.Common.IPowerSearchAccountsSelection.IncludeGroupMembership
        Get
            Return m_IncludeGroupMemberShip
        End Get
        Set(ByVal value As Boolean)
            m_IncludeGroupMemberShip = value
        End Set
    End Property
    ''' <summary>
    ''' Builtin principal excluded
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ExcludeBuiltinSecurityPrincipals As Boolean Implements Support.Common.IPowerSearchAccountsSelection.ExcludeBuiltinSecurityPrincipals
        Get
            Return m_ExcludeBuiltinSecurityPrincipals
        End Get
        Set(ByVal value As Boolean)
            m_ExcludeBuiltinSecurityPrincipals = value
        End Set
    End Property

    ''' <summary>
    ''' Choosen option for id account
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AccountSelectionType As Common.AccountsSelectionEnum Implements Support.Common.IPowerSearchAccountsSelection.AccountSelectionType
        Get
            Return m_AccountSelectionType
        End Get
        Set(ByVal value As Common.AccountsSelectionEnum)
            m_AccountSelectionType = value
        End Set
    End Property
    ''' <summary>
    ''' Account filter selected
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AccountsFilter As Integer Implements Support.Common.IPowerSearchAccountsSelection.AccountsFilter
        Get
            Return m_AccountStatusFilter
        End Get
        Set(ByVal value As Integer)
            m_AccountStatusFilter = value
        End Set
    End Property
    Public Property InactiveAccountDenomination As Common.DurationEnum Implements Support.Common.IPowerSearchAccountsSelection.InactiveAccountDenomination
        Get
            Return m_InActiveAccountDenomination
        End Get
        Set(ByVal value As Common.DurationEnum)
            m_InActiveAccountDenomination = value
        End Set
    End Property
    Public Property InactiveAccountDuration As Integer Implements Support.Common.IPowerSearchAccountsSelection.InactiveAccountDuration
        Get
            Return m_InActiveAccountDuration
        End Get
        Set(ByVal value As Integer)
            m_InActiveAccountDuration = value
        End Set
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Leaves the DC, domain, user and password fields as Nothing, and they reach
        ' MelteRio.PowerSearch that way if Collect is called on an instance built with this
        ' constructor.
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Constructor for Power Session
    ''' </summary>
    ''' <param name="DCName"></param>
    ''' <param name="DomainName"></param>
    ''' <param name="UserName"></param>
    ''' <param name="Password"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal DCName As String, ByVal DomainName As String, ByVal UserName As String, ByVal Password As String)
        MyBase.New()
        ' Stores the connection details without checking them; the first use of these values is in
        ' Collect.
        m_DCName = DCName
        m_DomainName = DomainName
        m_UserName = UserName
        m_Password = Password
    End Sub
#End Region

#Region "Public functions"
    ''' <summary>
    ''' Returns particular permission or complete list of permissions
    ''' </summary>
    ''' <param name="strPermissionType">Permission Category</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property GetAllFields(ByVal strPermissionType As String, ByVal blnIsDelegation As Boolean, ByVal blnIsExactPermissions As Boolean, ByVal blnIncludeSid As Boolean, _
                                         ByVal blnGetFieldsWithBracket As Boolean, ByVal blnShowSpecific As Boolean, _
                                         ByVal blnGroupMemberShip As Boolean) As String()
        Get
            ' Default property that returns the run's column names as an array, either bracketed
            ' for SQL or bare for display. Each argument goes straight into GetRequiredFields, so
            ' the result does not depend on the instance's own option fields.
            Dim Fields As List(Of String) = Nothing
            Dim lstAllFields() As String = Nothing
            Dim strField As String = Nothing
            Try
                Fields = GetRequiredFields(strPermissionType, blnIsDelegation, blnIsExactPermissions, blnIncludeSid, blnShowSpecific, blnGroupMemberShip)
                ' Sized to the field count; for an empty list this gives ReDim (-1), a zero-length
                ' array.
                ReDim lstAllFields(Fields.Count - 1)
                For i As Int16 = 0 To Fields.Count - 1
                    If blnGetFieldsWithBracket = False Then
                        ' FieldWithoutBrackets takes its argument ByRef, and VB copies a ByRef
                        ' property argument back into the property, so this call also rewrites
                        ' Fields(i) in the list to the unbracketed name.
                        strField = FieldWithoutBrackets(Fields(i))
                    Else
                        strField = Fields(i)
                    End If
                    lstAllFields(i) = strField
                Next
                ' Replaces the array filled in the loop with the list's contents. Because of the
                ' copy-back described above, the list already holds the bare names when brackets
                ' were not requested, so the two arrays hold the same values.
                lstAllFields = Fields.ToArray

            Catch ex As Exception
                ' Failures are logged and not rethrown, and the Finally block still returns
                ' lstAllFields. That is Nothing if GetRequiredFields threw, or a partly filled
                ' array if the loop threw.
                ReportDatabaseUtilities.WriteToLog(Err.Number, ex.Message, CLASS_NAME, "GetAllFields")
            Finally
                ' Assigning the result inside Finally makes the same return path serve both the
                ' success case and the failure case.
                GetAllFields = lstAllFields
                lstAllFields = Nothing
                Fields = Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Comma seperated column names
    ''' </summary>
    ''' <param name="strPermissionType"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CommaSeperatedFields(ByVal strPermissionType As String, ByVal blnIsDelegation As Boolean, ByVal blnIsExactPermissions As Boolean, ByVal blnIncludeSid As Boolean, ByVal blnShowSpecific As Boolean, ByVal blnIncludeGroupMemberShip As Boolean) As String
        Get
            Dim strFields() As String = Nothing
            Dim lstFields As List(Of String) = Nothing
            Dim strCSVColomns As String = Nothing
            lstFields = Nothing
            Try
                ' Always asks for bracketed names, so columns with spaces such as [Fully qualified
                ' domain name of object] stay valid identifiers when this string is used in SQL or
                ' stored as a report's field list.
                strFields = GetAllFields(strPermissionType, blnIsDelegation, blnIsExactPermissions, blnIncludeSid, True, blnShowSpecific, blnIncludeGroupMemberShip)
                lstFields = New List(Of String)(strFields)
                ' For example, ["[Account Name]", "[SID]"] becomes "[Account Name],[SID]". An
                ' empty field list gives Nothing rather than an empty string.
                strCSVColomns = ConvertToCSV(lstFields)
            Catch ex As Exception
                ReportDatabaseUtilities.WriteToLog(Err.Number, ex.Message, CLASS_NAME, "CommaSeperatedFields")
            Finally
                CommaSeperatedFields = strCSVColomns
                strFields = Nothing
                lstFields = Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Powersearch ID
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GetReportID As String
        Get
            Return m_ReportID
        End Get
    End Property
    ''' <summary>
    ''' Default query 
    ''' </summary>
    ''' <param name="strPermissionType">Permission Category</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DefaultQuery(ByVal strPermissionType As String) As String
        Get
            Dim Fields As List(Of String) = Nothing
            Dim strCSVColomns As String = Nothing
            Dim strQuery As String

            ' Unlike GetAllFields and CommaSeperatedFields, this takes every switch from the
            ' instance's own stored options, so the query matches the settings that Collect
            ' forwards to the collector.
            Fields = GetRequiredFields(strPermissionType, m_IsDelegationTask, m_IsExactMatchForPermissions, m_IncludeSID, m_ShowSpecific, IncludeGroupMembership)
            strCSVColomns = ConvertToCSV(Fields)

            ' With the default options and a first table this gives "Select distinct [Account
            ' Name],[Account Status],... from tblPowerSearch1". DISTINCT collapses rows whose
            ' selected columns are identical, including rows that differ only in the unselected
            ' DomainName or HostName columns.
            strQuery = "Select distinct " & strCSVColomns & " from " & m_PrivateTableName
            Fields = Nothing
            strCSVColomns = Nothing
            Return strQuery
        End Get
    End Property

    ''' <summary>
    ''' Makes sure the report database file exists, creates a new numbered result table in it, and,
    ''' for a newly created file only, adds the default power search tables. Returns True only when
    ''' the connection opened and every statement succeeded. If the connection does not open, the
    ''' function ends without assigning a result and so returns False.
    ''' </summary>
    Public Function CheckDBForPermissionLoad(ByVal strDBName As String) As Boolean
        Dim blnIsNewFile As Boolean
        Dim cnDB As Object = Nothing
        Dim strQuery As String = Nothing
        Try
            ' The Boolean from CreateMDB is treated as "the file was just created", and that
            ' decides whether the default tables are added further down.
            blnIsNewFile = ReportDatabaseUtilities.CreateMDB(strDBName)
            If ReportDatabaseUtilities.OpenConnection(cnDB, strDBName) = True Then
                ' Has to run before the CREATE statement is built, because it supplies the table
                ' name. Every call uses up a counter value, even when the CREATE that follows
                ' fails.
                SetTableName()
                strQuery = "Create table [" & m_PrivateTableName & "] " & ConstructTableStructure()
                ' adExecuteNoRecords tells the connection that no recordset is expected from this
                ' DDL statement.
                cnDB.execute(strQuery, , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                If blnIsNewFile = True Then
                    ' Runs only for a new file, on the assumption that an existing file already
                    ' has these tables; it runs after the result table has been created on the
                    ' same open connection.
                    ReportDatabaseUtilities.CreateDefaultTablesForPowerSearch(cnDB)
                End If
                CheckDBForPermissionLoad = True
            End If
        Catch ex As Exception
            CheckDBForPermissionLoad = False
            ReportDatabaseUtilities.WriteToLog(Err.Number, ex.Message, CLASS_NAME, "CheckDBForPermissionLoad")
        Finally
            ' Closes the connection in Finally, so it is released whether the table creation
            ' succeeded or threw.
            If cnDB IsNot Nothing Then
                ReportDatabaseUtilities.CloseConnection(cnDB)
            End If
        End Try
    End Function


    ''' <summary>
    ''' Runs one search. strReportStatus returns the stored status. strTableName is read when
    ''' refreshing and always written back with the table actually used. blnDefaultRefresh skips
    ''' table creation and goes straight to the status check.
    ''' </summary>
    Public Function Collect(ByRef strReportStatus As String, ByRef strTableName As String, ByRef lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean, Optional ByVal blnDefaultRefresh As Boolean = False) As Boolean
        Dim msgResult As DialogResult
        Dim DataColl As MelteRio.PowerSearch
        Try
            ' When no refresh is requested there are three outcomes: jump straight to collection
            ' when a new table was created, stop, or turn this call into a refresh after asking
            ' the user.
            If blnRefreshData = False Then
                If blnDefaultRefresh = True Then
                    'Do Nothing
                Else
                    ' When a fresh table was created there is no earlier run to check, so control
                    ' jumps past the status check. blnRefreshData stays False, so nothing is
                    ' zapped.
                    If CheckDBForPermissionLoad(builtinPSPath) = True Then
                        GoTo CollectData
                    End If
                End If

                ' Reached when blnDefaultRefresh is True or when creating the table failed. It
                ' looks up the status recorded for this table, domain and DC in the report
                ' database.
                strReportStatus = ReportDatabaseUtilities.GetReportStatusForPowerSearch(m_PrivateTableName, builtinPSPath, m_DomainName, m_DCName)
                ' A finished run is not collected again; the caller gets "Done" back through
                ' strReportStatus. Any status other than "Done" or "Canceled" falls through to a
                ' collection without a refresh.
                If strReportStatus = "Done" Then
                    Exit Function
                ElseIf strReportStatus = "Canceled" Then
                    ' Only "Canceled" asks the user. Answering No returns without collecting, and
                    ' answering Yes turns this call into a refresh.
                    msgResult = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
                    If msgResult = Windows.Forms.DialogResult.No Then
                        Exit Function
                    Else
                        blnRefreshData = True
                    End If
                End If

            End If
CollectData:
            If blnRefreshData = True Then
                ' On a refresh the caller's table name replaces the one chosen by SetTableName, so
                ' the caller decides which existing table is reused.
                m_PrivateTableName = strTableName
                ' Runs Zap on the run table and on the shared tblStatus and tblError tables in the
                ' same database before collecting. This happens only on a refresh, never on the
                ' path that has just created a new table.
                ReportDatabaseUtilities.Zap(m_PrivateTableName, builtinPSPath, "")
                ReportDatabaseUtilities.Zap("tblStatus", builtinPSPath, "")
                ReportDatabaseUtilities.Zap("tblError", builtinPSPath, "")
            End If
            ' A new collector is built on every call. The options below must all be copied onto it
            ' before CollectData runs, because the collector receives them only through these
            ' assignments.
            DataColl = New MelteRio.PowerSearch(m_DCName, m_DomainName, m_UserName, m_Password)
            DataColl.AppPath = AppPath
            DataColl.AppInstallFolderPath = AppInstallFolderPath
            DataColl.ReportTableName = m_PrivateTableName
            DataColl.ReportID = m_ReportID
            ' Writes the table name back to the caller before collection starts, so the caller
            ' gets it back even if CollectData later throws.
            strTableName = m_PrivateTableName
            DataColl.SelectedPermissions = Me.SelectedPermissions
            DataColl.SearchInfo = Me.SearchInfo
            DataColl.DataBasePath = builtinPSPath
            DataColl.SelectedAceType = Me.SelectedAceType
            DataColl.AccountsInfo = Me.AccountsInfo
            DataColl.PermissionAssignment = Me.PermissionAssignment
            DataColl.IsExactMatchForPermissions = Me.IsExactMatchForPermissions
            DataColl.PermissionType = Me.PermissionType
            ' Reads the backing field directly; it holds the same value that the ShowSpecific
            ' property returns.
            DataColl.ShowSpecific = Me.m_ShowSpecific
            DataColl.AccountSelectionType = Me.AccountSelectionType
            DataColl.AccountsFilter = Me.AccountsFilter
            DataColl.IncludeGroupMembership = Me.m_IncludeGroupMemberShip
            DataColl.ExcludeBuiltinSecurityPrincipals = Me.ExcludeBuiltinSecurityPrincipals
            DataColl.InactiveAccountDuration = Me.InactiveAccountDuration
            DataColl.InactiveAccountDenomination = Me.InactiveAccountDenomination
            ' The collector receives the status ByRef, but the value is replaced right after this
            ' call by the stored status.
            DataColl.CollectData(strReportStatus, lngWndHandle, blnRefreshData, IsScheduleMode)
            ' Reads the status back from the database, so the caller sees what the collector
            ' recorded rather than the in-memory value.
            strReportStatus = ReportDatabaseUtilities.GetReportStatusForPowerSearch(m_PrivateTableName, builtinPSPath, m_DomainName, m_DCName)

        Catch ex As Exception
            ' Exceptions are logged and not rethrown; strReportStatus and strTableName keep
            ' whatever values they had reached.
            ReportDatabaseUtilities.WriteToLog(Err.Number, ex.Message, CLASS_NAME, "Collect")
        End Try
    End Function


#End Region

#Region "Private functions"
    ''' <summary>
    ''' Generates the next table name
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetTableName()
        ' Increments the shared counter before building the name, so the first table in a process
        ' is tblPowerSearch1, not tblPowerSearch0.
        _iReportCount += 1
        m_PrivateTableName = "tblPowerSearch" & _iReportCount.ToString()
    End Sub
    ''' <summary>
    ''' Construct table structure which has the fields
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ConstructTableStructure() As String
        ' Builds the column list for the result table's CREATE statement. The physical table
        ' always has DomainName, HostName, SID and Account Status columns, and in the
        ' non-delegation case also Obtained From, whether or not the field list later selects
        ' them. For a non-delegation run without exact match and with group membership, [Other
        ' Permissions] and then [Member of] are appended after [Apply To].
        Dim strTableStruct As String
        Dim strDefaultTableStruct As String = Nothing
        If m_IsDelegationTask = False Then
            strTableStruct = "([DomainName] Text (255),[HostName] Text(255),[Object Name] Text(255), [Object Type] Text(255), [Fully qualified domain name of object] Memo, [Account Name] Text(255),[SID] Text(100),[Account Status] Text(100),[Permissions] Text(255),[Obtained From] Text(255),[Type] Text(25), [Inherited] Text(10),[Apply To] Text(255)"
        Else
            strTableStruct = "([DomainName] Text(255), [HostName] Text(255), [Object Name] Text(255), [Object Type] Text(255), [Fully qualified domain name of object] Memo,  [Account Name] Text(255),[SID] Text(100),[Account Status] Text(100),[Permission Task Name] Text(120), [Permissions] Text(255)"
        End If

        ' Mirrors the conditional columns added in GetRequiredFields, so every name a field list
        ' can select exists in the table. The delegation layout gets two extra columns here and
        ' the default layout gets one.
        If m_IsExactMatchForPermissions = False Then
            If m_IsDelegationTask = False Then
                strTableStruct = strTableStruct & " ,[Other Permissions] Text(255)"
            Else
                strTableStruct = strTableStruct & ",[Other Permission Task Name] Text(255),[Other Permissions] Text(255)"
            End If
        End If
        ' Reads the IncludeGroupMembership property, the same value that DefaultQuery passes for
        ' this column.
        If IncludeGroupMembership = True Then
            strTableStruct = strTableStruct & " ,[Member of] Text(255)"
        End If
        ' Closes the parenthesis opened at the start of the structure; the caller places the
        ' result straight after "Create table [name] ".
        strTableStruct = strTableStruct & ")"
        Return strTableStruct
    End Function

    ''' <summary>
    ''' Inserts strField just after the first occurrence of the anchor. If the anchor is missing,
    ''' IndexOf returns -1 and the field goes to position 0. Every anchor used in GetRequiredFields
    ''' exists by the time it is looked up.
    ''' </summary>
    Private Sub InsertAfter(ByRef strListFields As List(Of String), ByVal strInsertAfterThis As String, ByVal strField As String)
        Dim intPermissionIdx As Int16 = strListFields.IndexOf(strInsertAfterThis)
        strListFields.Insert(intPermissionIdx + 1, strField)
    End Sub
    ''' <summary>
    ''' Converts a list into comma separated string
    ''' </summary>
    ''' <param name="lstList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ConvertToCSV(ByVal lstList As List(Of String)) As String
        ' Joins the items with commas, with no spaces and no trailing comma. ["a","b","c"] gives
        ' "a,b,c". An empty list leaves strList as Nothing, so the result is Nothing. The Int16
        ' counters limit the list to 32767 items.
        Dim strResult As String
        Dim i, intTotal As Int16
        Dim strList As String = Nothing
        If lstList.Count > 0 Then
            intTotal = lstList.Count
            For i = 0 To intTotal - 1 Step 1
                If i <> intTotal - 1 Then
                    strList = strList & lstList(i) & ","
                Else
                    strList = strList & lstList(i)
                End If
            Next
        End If
        strResult = strList
        strList = Nothing
        Return strResult
    End Function

    ''' <summary>
    ''' Filter The Fields Based On Criteria
    ''' </summary>
    ''' <param name="strPermissionType"></param>
    ''' <param name="blnIsDelegation"></param>
    ''' <param name="blnIsExactPermissions"></param>
    ''' <param name="blnIncludeSid"></param>
    ''' <param name="blnShowSpecific"></param>
    ''' <returns></returns>
    Private Function GetRequiredFields(ByRef strPermissionType As String, ByVal blnIsDelegation As Boolean, ByVal blnIsExactPermissions As Boolean, ByVal blnIncludeSid As Boolean, ByVal blnShowSpecific As Boolean, ByVal blnGroupMembership As Boolean) As List(Of String)
        ' Builds the column list for one combination of switches by copying a base list and
        ' inserting optional columns after fixed anchors. Example for a non-delegation run with
        ' exact match off, ShowSpecific off, SID on and group membership on: [Account
        ' Name],[SID],[Account Status],[Member of],[Object Name],[Object Type],[Fully qualified
        ' domain name of object],[Permissions],[Obtained From],[Other
        ' Permissions],[Type],[Inherited],[Apply To].
        Dim lstFields As List(Of String) = Nothing

        ' Copies the array into a new list, so the insertions below never change the DefaultFields
        ' or DelegationFields arrays that later calls rely on.
        If blnIsDelegation = False Then
            lstFields = New List(Of String)(DefaultFields)
        Else
            lstFields = New List(Of String)(DelegationFields)
        End If

        If blnIsExactPermissions = False Then
            If blnIsDelegation = True Then
                ' The second insertion is anchored on the first, so this order gives
                ' [Permissions],[Other Permission Task Name],[Other Permissions]; swapping the two
                ' calls would put [Other Permissions] at the front of the list.
                InsertAfter(lstFields, "[Permissions]", "[Other Permission Task Name]")
                InsertAfter(lstFields, "[Other Permission Task Name]", "[Other Permissions]")
            Else
                InsertAfter(lstFields, "[Permissions]", "[Other Permissions]")
            End If
        End If
        If blnShowSpecific = False Then
            ' This insertion also goes right after [Permissions] and runs after the Other columns
            ' were added, so [Obtained From] ends up ahead of them. This happens in both the
            ' default and the delegation case.
            InsertAfter(lstFields, "[Permissions]", "[Obtained From]")
        End If
        If blnIncludeSid = True Then
            ' Anchored on [Account Name], which both base lists start with, so [SID] always
            ' becomes the second column.
            InsertAfter(lstFields, "[Account Name]", "[SID]")
        End If
        If blnGroupMembership = True Then
            ' Anchored on [Account Status]; when SID is also on, the order becomes [Account
            ' Name],[SID],[Account Status],[Member of].
            InsertAfter(lstFields, "[Account Status]", "[Member of]")
        End If


        GetRequiredFields = lstFields
        lstFields = Nothing
        Return GetRequiredFields

    End Function

    ''' <summary>
    ''' Removes the first and last characters without checking what they are: "[SID]" becomes "SID".
    ''' The string needs at least two characters, otherwise Remove throws. Because the parameter is
    ''' ByRef, the caller's variable is rewritten as well.
    ''' </summary>
    Private Function FieldWithoutBrackets(ByRef strField As String) As String
        strField = strField.Remove(0, 1)
        strField = strField.Remove(strField.Length - 1, 1)
        FieldWithoutBrackets = strField
    End Function

#End Region

#Region "BuiltIN Power Search"
    ''' <summary>
    ''' Returns True when all three builtin tables already exist in EVRENOSettings.src. Otherwise it
    ''' opens the file, creates the tables and returns the result of filling them. A table list that
    ''' is Nothing or empty skips everything and returns the default False.
    ''' </summary>
    Function CheckDB() As Boolean Implements Common.IBuiltInPowerSearchMGR.CheckDB
        Dim cnConnection As Object = Nothing
        Dim tables As List(Of String)
        Try
            tables = GetTablesFromDataBase(ReportDatabaseUtilities.CurrentPath("EVRENOSettings.src"))
            If tables IsNot Nothing AndAlso tables.Count > 0 Then
                ' Counts how many table names are among the three builtin names. Because a
                ' database's table names are distinct, a count of 3 means all three are present;
                ' with one or two present, the creation below is attempted.
                Dim blnTablesExists As Boolean = (From strTable In tables Where {builtinPSIDs, builtinPSMain, builtinPSPermissions}.Contains(strTable) Select strTable).Count >= 3
                If blnTablesExists = False Then
                    ' If the settings file cannot be opened, it returns False and no table
                    ' creation is attempted.
                    If ReportDatabaseUtilities.OpenConnection(cnConnection, ReportDatabaseUtilities.CurrentPath("EVRENOSettings.src")) = False Then
                        Return False
                    End If
                    CreateBuiltinTables(cnConnection)
                    Return CreateData(cnConnection)
                Else
                    Return True
                End If
            End If
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(Err.Number, ex.Message, CLASS_NAME, "IBuiltInPowerSearchMGR.CheckDB")
        Finally
            ReportDatabaseUtilities.CloseConnection(cnConnection)
        End Try
    End Function

    ''' <summary>
    ''' Creates Builtin table structure . 
    ''' </summary>
    ''' <param name="cnConnection"></param>
    ''' <remarks>
    ''' 1. tblBuiltinPSIDs - Will be having the key-value pair bind for the report which refenrence in other tables . 
    ''' 2. tblBuiltinPSMain - Will have Report table
    ''' 3. tblBuiltinPSPermissions - Will have the permissions of each report.
    ''' </remarks>
    Private Sub CreateBuiltinTables(ByVal cnConnection As Object)
        Try
            ' BRID is the primary key here, so each report ID can be inserted only once, and the
            ' two tables below can reference it.
            cnConnection.Execute(String.Format("CREATE TABLE [{0}] ([BRID] Text(10) PRIMARY KEY, [BRName] Text(255))", builtinPSIDs), , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            ' The main table's columns are declared in the same order as the positional VALUES
            ' list in CreateData; adding or moving a column here means updating that INSERT to
            ' match.
            cnConnection.Execute(String.Format("CREATE TABLE [{0}] ([BRID] Text(10) REFERENCES {1}(BRID)," & _
                                                        "[Search Scope] Text(20)," & _
                                                        "[Permission Type] Text(100)," & _
                                                        "[Objects To search] Text(255)," & _
                                                        "[Ace Type] Text(15)," & _
                                                        "[Permission Assignment] Integer," & _
                                                        "[IsShowSpecific] YesNo," & _
                                                        "[IsDelegation] YesNo," & _
                                                        "[IsExactPermissions] YesNo," & _
                                                        "[IsIncludeSID] YesNo," & _
                                                        "[IsIncludeGroupMemberShip] YesNo," & _
                                                        "[IsExcludeBSP] YesNo," & _
                                                        "[AccountSelectionType] Integer," & _
                                                        "[AccountsStatusFilters] Integer," & _
                                                        "[Duration] Integer," & _
                                                        "[Denomination] Integer," & _
                                                        "[Fields-list] Memo," & _
                                                        "[Version] Text(10))", builtinPSMain, builtinPSIDs), , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            ' Holds one row per permission string of a report, tied to the report by the BRID
            ' reference.
            cnConnection.Execute(String.Format("CREATE TABLE [{0}] ([BRID] Text(10) REFERENCES {1} (BRID)," & _
                                               "[Permissions] Text(125),[Object GUID] Text(128),[ValidAccesses] Integer,[Applies To] Text(255),[Permission Activity] Integer,[Permission Type] Text(40),[Permission Class] Text(40))", builtinPSPermissions, builtinPSIDs), , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
        Catch ex As Exception
            ' All three statements share one Try block, so if one fails (for example because its
            ' table already exists) the statements after it are not run.
            ReportDatabaseUtilities.WriteToLog(Err.Number, ex.Message, CLASS_NAME, "CreateBuiltinTables-Overloaded")
        End Try
    End Sub

    ''' <summary>
    ''' Fills builtin PowerSearch report query to tables
    ''' </summary>
    ''' <param name="cnConnection"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Initially clears the builtin tables . 
    ''' Then fills the records . 
    ''' </remarks>
    Private Function CreateData(ByVal cnConnection As Object) As Boolean
        Try
            ' The clears address EVRENOSettings.src by path, while the inserts below go through
            ' cnConnection. The connection must therefore be open on that same file for the clears
            ' to affect the rows being rewritten.
            ReportDatabaseUtilities.Zap(builtinPSIDs, ReportDatabaseUtilities.CurrentPath("EVRENOSettings.src"), "")
            ReportDatabaseUtilities.Zap(builtinPSMain, ReportDatabaseUtilities.CurrentPath("EVRENOSettings.src"), "")
            ReportDatabaseUtilities.Zap(builtinPSPermissions, ReportDatabaseUtilities.CurrentPath("EVRENOSettings.src"), "")
            ' The Zap calls above run even when the connection is Nothing; only the inserts depend
            ' on the connection.
            If cnConnection IsNot Nothing Then
                For Each report In Me.BuiltinPowerSearchReports
                    ' The ID row is inserted first because the main and permission rows reference
                    ' its BRID. Values go through Quotes before they are placed into the SQL text.
                    cnConnection.Execute(String.Format("Insert Into [{0}] Values ({1},{2})", builtinPSIDs, ReportDatabaseUtilities.Quotes(report.Key), ReportDatabaseUtilities.Quotes(report.Value)))
                    ' A new settings object is built for each report, so reports share no state
                    ' through this builder.
                    Dim intReportInfo As New BuiltinReportSettings(report.Key)
                    Dim reportInfo As PowerSearchSettings = intReportInfo.GetSettings
                    ' An ID that GetSettings does not recognise leaves just its ID row and
                    ' continues with the next report.
                    If reportInfo Is Nothing Then
                        GoTo NextReport
                    End If
                    With reportInfo
                        ' Stores the bracketed column list this report would use. For BPSID01
                        ' (default layout, exact match on, SID on, ShowSpecific off) it is
                        ' [Account Name],[SID],[Account Status],[Object Name],[Object Type],[Fully
                        ' qualified domain name of object],[Permissions],[Obtained
                        ' From],[Type],[Inherited],[Apply To].
                        Dim fieldsList As String = CommaSeperatedFields(.SearchInfoItems.SearchType, .IsDelegationTasksSelected, .IsExactMatchForPermissions, .IncludeSID, .ShowSpecific, .IncludeGroupMemberShip)
                        ' Positional insert of 18 values in the column order of the main table.
                        ' Booleans and numbers are formatted by String.Format without quotes; text
                        ' values, the joined object classes and ace types, and the version text
                        ' are quoted.
                        cnConnection.Execute(String.Format("Insert Into [{0}] Values ({1},{2},{3},{4},{5},{6},{7},{8},{9},{10},{11},{12},{13},{14},{15},{16},{17},{18})", _
                                                           builtinPSMain, _
                                                           ReportDatabaseUtilities.Quotes(report.Key), _
                                                           ReportDatabaseUtilities.Quotes(.SearchInfoItems.SearchScope), _
                                                           ReportDatabaseUtilities.Quotes(.SearchInfoItems.SearchType), _
                                                           ReportDatabaseUtilities.Quotes(DataUtilities.ConvertToCSV(.SearchInfoItems.ObjTOSearch, False)), _
                                                           ReportDatabaseUtilities.Quotes(DataUtilities.ConvertToCSV(.SelectedAceTypeInfo, False)), _
                                                           .PermissionAssignmentType, _
                                                           .ShowSpecific, _
                                                           .IsDelegationTasksSelected, _
                                                           .IsExactMatchForPermissions, _
                                                           .IncludeSID, _
                                                           .IncludeGroupMemberShip, _
                                                           .ExcludeBuiltinSecurityPrincipals, _
                                                           CInt(.AccountSelectionType), _
                                                           CInt(.AccountsStatusFilters), _
                                                           .InactiveDuration, _
                                                           CInt(.InactiveDenomination), _
                                                           ReportDatabaseUtilities.Quotes(fieldsList), _
                                                           ReportDatabaseUtilities.Quotes("08.5.00")), , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                        'enter the Permission data into db 
                        For Each permission In .SelectedPermissionsInfo
                            ' Writes one row per permission string, per GUID entry, per permission
                            ' category. BPSID03 has one GUID holding two strings, so it gets two
                            ' rows that share the GUID, Applies To "OrganizationalUnit", access 0
                            ' and activity 100.
                            For Each permission_details In permission.colPermissionDetails
                                For Each access In permission_details.Value.Permissions
                                    Dim insertQuery As String = String.Format("Insert Into [{0}] Values ({1},{2},{3},{4},{5},{6},{7},{8})", _
                                                                               builtinPSPermissions, _
                                                                               ReportDatabaseUtilities.Quotes(report.Key), _
                                                                               ReportDatabaseUtilities.Quotes(access), _
                                                                               ReportDatabaseUtilities.Quotes(permission_details.Key), _
                                                                               permission_details.Value.ValidAccesses, _
                                                                               ReportDatabaseUtilities.Quotes(permission_details.Value.AppliesTo), _
                                                                               permission_details.Value.PermissionActivity, _
                                                                               ReportDatabaseUtilities.Quotes(.SearchInfoItems.SearchType), _
                                                                               ReportDatabaseUtilities.Quotes(permission.PermissionType))
                                    ' The SearchType goes into the [Permission Type] column and
                                    ' the category's PermissionType into [Permission Class].
                                    cnConnection.Execute(insertQuery, , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                                Next
                            Next
                        Next

                    End With
NextReport:
                Next
            End If
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(Err.Number, ex.Message, CLASS_NAME, "FillDataToBuiltinTables")
        End Try
    End Function
    ''' <summary>
    ''' Builtin Querries defined in HashTable
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <ReportInfo>
    ''' 1. Can add more reports into this list. Should Maintain The Consistency In Terms Of Report ID
    ''' </ReportInfo>
    Private m_BuiltinPowerSearchReports As Dictionary(Of String, String)
    ''' <summary>
    ''' Built on first read and cached. Each key must have a matching case in
    ''' BuiltinReportSettings.GetSettings, or CreateData stores only its ID row. Adding the same key
    ''' twice would make Dictionary.Add throw.
    ''' </summary>
    Public ReadOnly Property BuiltinPowerSearchReports As Dictionary(Of String, String) Implements Common.IBuiltInPowerSearchMGR.BuiltinPowerSearchReports
        Get
            If m_BuiltinPowerSearchReports Is Nothing Then
                m_BuiltinPowerSearchReports = New Dictionary(Of String, String)
                With m_BuiltinPowerSearchReports
                    .Add("BPSID01", "Members having 'Reset Password' ACEs")
                    .Add("BPSID02", "Members who can delete Organizational Units (Specifically assigned)")
                    .Add("BPSID03", "Members who can delete or create users (Specifically assigned)")
                    .Add("BPSID04", "Members who can delete or create groups (Specifically assigned)")
                    .Add("BPSID05", "Members who have Full control ACEs")
                    .Add("BPSID06", "Members who are authorized to create or delete tasks in the AD environment")
                    .Add("BPSID07", "Members who can alter AD objects")
                    .Add("BPSID08", "Members who have extended rights")
                    .Add("BPSID09", "Search those ACEs that have impact on your AD security & integrity")
                    .Add("BPSID10", "Members who have 'Reset Password' ACE as the delegated task")
                    .Add("BPSID11", "Members who have explicit Allow/Deny non-inherited ACEs on OU objects")
                End With
            End If
            Return m_BuiltinPowerSearchReports
        End Get
    End Property

    ''' <summary>
    ''' Builds new settings on every call, so the caller may change the returned object freely. An
    ''' unknown ID returns Nothing.
    ''' </summary>
    Function GetReportDetails(ByVal ReportID As String) As PowerSearchSettings Implements Common.IBuiltInPowerSearchMGR.GetReportDetails
        Dim intReportInfo As New BuiltinReportSettings(ReportID)
        Return intReportInfo.GetSettings
    End Function

    ''' <summary>
    ''' Creates The Start Up Tables - And Default Record 
    ''' </summary>
    ''' <param name="OleDBConnection"></param>
    ''' <remarks></remarks>
    Public Sub CreateStartUpTables(ByVal OleDBConnection As Object) Implements Common.IStartUpTableCreator.CreateStartUpTables
        Try
            ' A Nothing connection ends the call quietly. Otherwise the four user tables are
            ' created first and then the builtin tables and their data on the same connection.
            If OleDBConnection Is Nothing Then Exit Sub
            'Expect Power Search Name Exists 
            OleDBConnection.execute("Create Table [tblPowerSearchMain]  ([Power Search Name] Text(255), [Description] Memo, [DC Name] Text(35),[Domain Name] Text(35),[DCInputOption] Integer,[Search Scope] Text(20),[Permission Type] Text(100),[Objects To search] Text(255),[Ace Type] Text(15),[Permission Assignment] Integer,[IsShowSpecific] YesNo,[IsDelegation] YesNo,[IsExactPermissions] YesNo,[IsIncludeSID] YesNo,[IsIncludeGroupMemberShip] YesNo,[IsExcludeBSP] YesNo,[AccountSelectionType]Integer,[AccountsStatusFilters] Integer,[Duration] Integer,[Denomination] Integer,[Fields-list] Memo,[Created By] Text(255),[Version] Text(10),[Created] DateTime,[Status] Text(2))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            ' The user permission, container and account tables are joined to tblPowerSearchMain
            ' only through the [Power Search Name] text; no key or reference constraint is
            ' declared.
            OleDBConnection.execute("Create Table [tblPowerSearchPermissions]  ([Power Search Name] Text(255), [Permissions] Text(125),[Object GUID] Text(128),[ValidAccesses] Integer,[Applies To] Text(255),[Permission Activity] Integer,[Permission Type] Text(40),[Permission Class] Text(40))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            OleDBConnection.execute("Create Table [tblPowerSearchContainerInfo]  ([Power Search Name] Text(255),[ContainerDN] Memo,[Container Type] Text(255),[Include SubContainers] YesNo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            OleDBConnection.execute("Create Table [tblPowerSearchAccountsInfo]  ([Power Search Name] Text(255), [Account Name] Text(255),[Account SID] Text(70),[Account Type] Text(100),[Account DN] Memo )", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            ' Uses the same connection that received the user tables, so all seven tables land in
            ' one database. Because one Try covers every statement, a failure in any earlier
            ' CREATE skips this builtin setup.
            CreateBuiltinTables(OleDBConnection)
            CreateData(OleDBConnection)
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(Err.Number, ex.Message, CLASS_NAME, "CreateStartUpTables")
        End Try
    End Sub
#End Region

#Region "Embedded Types"
    ''' <summary>
    ''' Inner class which has the logic for creating the final settings object for a particular builtin report .
    ''' </summary>
    ''' <remarks>
    ''' 1. Based On Report ID proper related query and data generation
    ''' 2. By Using the switch case for handling a specific request.
    ''' 3. enum PermissionGroup - is responsible for maintaining the group of permissions
    ''' 4. function handles the model settings for each permission
    ''' </remarks>
    Private Class BuiltinReportSettings
        Inherits BuiltinReportBase
        ''' <summary>
        ''' The report ID given to the constructor; GetSettings uses it to choose which builtin
        ''' definition to build.
        ''' </summary>
        Private m_BuiltinID As String
        ''' <summary>
        ''' Bit flags that AddRemainingPermissions tests one by one, so groups can be combined with
        ''' Or. For example AlterADObjects Or ADSecurity = 2 Or 8 = 10 selects both of those groups.
        ''' </summary>
        Friend Enum PermissionGroup
            AlterADObjects = 2
            AlterDueToExtended = 4
            ADSecurity = 8
            Remaining = 16
        End Enum
        Public Sub New(ByVal BuiltinID As String)
            m_BuiltinID = BuiltinID
        End Sub
        ''' <summary>
        ''' Returns a newly built settings object for the stored ID, or Nothing for an ID that has
        ''' no case. Each property called here first takes its defaults from BuiltinReportBase and
        ''' then adds its own report settings.
        ''' </summary>
        Friend Function GetSettings() As PowerSearchSettings
            Select Case m_BuiltinID
                Case "BPSID01"
                    Return BPSID01
                Case "BPSID02"
                    Return BPSID02
                Case "BPSID03"
                    Return BPSID03
                Case "BPSID04"
                    Return BPSID04
                Case "BPSID05"
                    Return BPSID05
                Case "BPSID06"
                    Return BPSID06
                Case "BPSID07"
                    Return BPSID07
                Case "BPSID08"
                    Return BPSID08
                Case "BPSID09"
                    Return BPSID09
                Case "BPSID10"
                    Return BPSID10
                Case "BPSID11"
                    Return BPSID11
                Case Else
                    Return Nothing
            End Select
        End Function
#Region "BuiltIn PowerSearch Queries"

        ''' <summary>
        ''' Shared category label for the basic-permission reports; CreateData writes it into
        ''' [Permission Class].
        ''' </summary>
        Const PermissionType_General As String = "Basic permissions"
        ''' <summary>
        ''' The GUID strings are used only as keys in colPermissionDetails, and CreateData writes
        ''' them into the [Object GUID] column.
        ''' </summary>
        Const ObjectGuid_FullControl As String = "00299570-246D-11D0-A768-00AA006E0529"
        Const ObjectGuid_CreateUsers As String = "BF967ABA-0DE6-11D0-A285-00AA003049E2"
        Const ObjectGuid_CreateGroups As String = "BF967A9C-0DE6-11D0-A285-00AA003049E2"
        Const ObjectGuid_CreateChildOUs As String = "BF967AA5-0DE6-11D0-A285-00AA003049E2"
        ''' <summary>
        ''' Hashtable keys shared by Permissions and AddPermissionDetails. key_appiesto holds the
        ''' same text as the "Applies To" literal that those two methods use.
        ''' </summary>
        Const key_permission As String = "Permission"
        Const key_appiesto As String = "Applies To"
        Const key_access As String = "Access"
        Const key_activity As String = "Activity"

        ''' <summary>
        ''' Basic permission . Members having 'Reset Password' ACEs
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property BPSID01() As PowerSearchSettings
            Get
                ' Takes the base defaults (SID on, all accounts, whole domain, SID-bearing
                ' classes) and then adds the Allow ace, exact match and the single Reset Password
                ' entry.
                BPSID01 = MyBase.BPSID01
                With BPSID01
                    .SelectedAceTypeInfo.Add("Allow")
                    .PermissionAssignmentType = 1
                    .ShowSpecific = False
                    .IsExactMatchForPermissions = True
                    .SearchInfoItems.SearchType = "General Permissions"
                    Dim intPermissionInfo As New CategorizedPermissionClass
                    With intPermissionInfo
                        .PermissionType = PermissionType_General
                        ' String.Format("{0},Computer", "User") gives "User,Computer", which
                        ' becomes the entry's Applies To text.
                        AddPermissionDetails(ObjectGuid_FullControl, intPermissionInfo, Permissions(String.Format("{0},Computer", "User"), {"Reset Password"}, 101, 256))
                    End With
                    .SelectedPermissionsInfo.Add(intPermissionInfo)
                End With
            End Get
        End Property
        ''' <summary>
        ''' Members who can delete Organizational Units (Specifically assigned)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property BPSID02() As PowerSearchSettings
            Get
                ' The same pattern as BPSID01, but with ShowSpecific on, so its field list has no
                ' [Obtained From] column.
                BPSID02 = MyBase.BPSID02
                With BPSID02
                    .SelectedAceTypeInfo.Add("Allow")
                    .PermissionAssignmentType = 1
                    .ShowSpecific = True
                    .IsExactMatchForPermissions = True
                    .SearchInfoItems.SearchType = "Special(Advanced) Permissions"
                    ' A single category with one entry keyed by ObjectGuid_CreateChildOUs, holding
                    ' one permission string.
                    Dim OU As New CategorizedPermissionClass
                    OU.PermissionType = "Creation/Deletion-Specific"
                    AddPermissionDetails(ObjectGuid_CreateChildOUs, OU, Permissions("OrganizationalUnit", {"Delete organizationalUnit"}, 4, 0))
                    .SelectedPermissionsInfo.Add(OU)
                End With
            End Get
        End Property
        ''' <summary>
        ''' Members who can delete or create users (Specifically assigned)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property BPSID03() As PowerSearchSettings
            Get
                BPSID03 = MyBase.BPSID03
                With BPSID03
                    .SelectedAceTypeInfo.Add("Allow")
                    .PermissionAssignmentType = 1
                    .ShowSpecific = True
                    .IsExactMatchForPermissions = True
                    .SearchInfoItems.SearchType = "Special(Advanced) Permissions"
                    Dim intPermissionInfo As New CategorizedPermissionClass
                    intPermissionInfo.PermissionType = "Creation/Deletion-Specific"
                    ' Both permission strings go under one GUID key, so they share one Applies To,
                    ' activity and access value, and CreateData writes them as two rows.
                    AddPermissionDetails(ObjectGuid_CreateUsers, intPermissionInfo, Permissions("OrganizationalUnit", {"Create user objects", "Delete user objects"}, 100, 0))
                    .SelectedPermissionsInfo.Add(intPermissionInfo)
                End With
            End Get
        End Property
        ''' <summary>
        ''' Members who can delete or create groups (Specifically assigned)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property BPSID04() As PowerSearchSettings
            Get
                BPSID04 = MyBase.BPSID04
                With BPSID04
                    .SelectedAceTypeInfo.Add("Allow")
                    .PermissionAssignmentType = 1
                    .ShowSpecific = True
                    .IsExactMatchForPermissions = True
                    .SearchInfoItems.SearchType = "Special(Advanced) Permissions"
                    Dim intPermissionInfo As New CategorizedPermissionClass
                    intPermissionInfo.PermissionType = "Creation/Deletion-Specific"
                    AddPermissionDetails(ObjectGuid_CreateGroups, intPermissionInfo, Permissions("OrganizationalUnit", {"Create group objects", "Delete group objects"}, 100, 0))
                    .SelectedPermissionsInfo.Add(intPermissionInfo)
                End With
            End Get
        End Property
        ''' <summary>
        ''' Members who have Full control ACEs
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property BPSID05() As PowerSearchSettings
            Get
                BPSID05 = MyBase.BPSID05
                With BPSID05
                    .SelectedAceTypeInfo.Add("Allow")
                    .PermissionAssignmentType = 1
                    .ShowSpecific = False
                    .IsExactMatchForPermissions = True
                    .SearchInfoItems.SearchType = "General Permissions"
                    Dim intPermissionInfo As New CategorizedPermissionClass
                    intPermissionInfo.PermissionType = PermissionType_General
                    ' The key here is the permission name, not a GUID, and that name is what
                    ' CreateData writes into the [Object GUID] column for this report.
                    AddPermissionDetails("Full Control", intPermissionInfo, Permissions("", {"Full Control"}, 101, 0))
                    .SelectedPermissionsInfo.Add(intPermissionInfo)
                End With
            End Get
        End Property
        ''' <summary>
        ''' Members who are authorized to create or delete tasks in the LDAP directory
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property BPSID06() As PowerSearchSettings
            Get
                BPSID06 = MyBase.BPSID06
                With BPSID06
                    .SelectedAceTypeInfo.Add("Allow")
                    .PermissionAssignmentType = 1
                    .ShowSpecific = False
                    .IsExactMatchForPermissions = True
                    .SearchInfoItems.SearchType = "General Permissions"
                    Dim intPermissionInfo As New CategorizedPermissionClass
                    intPermissionInfo.PermissionType = PermissionType_General
                    ' Two different keys make two separate entries; had they shared a key, the
                    ' second call would only add its string to the first entry.
                    AddPermissionDetails("Create All Child Objects", intPermissionInfo, Permissions("", {"Create All Child Objects"}, 101, 0))
                    AddPermissionDetails("Delete All Child Objects", intPermissionInfo, Permissions("", {"Delete All Child Objects"}, 101, 0))
                    .SelectedPermissionsInfo.Add(intPermissionInfo)
                End With
            End Get
        End Property
        ''' <summary>
        ''' Members who can alter AD objects
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property BPSID07() As PowerSearchSettings
            Get
                BPSID07 = MyBase.BPSID07
                With BPSID07
                    .SelectedAceTypeInfo.Add("Allow")
                    .PermissionAssignmentType = 1
                    .ShowSpecific = False
                    .IsExactMatchForPermissions = False
                    ' The search type stored for this report differs from its category label
                    ' "General Permissions"; CreateData writes the two into separate columns.
                    .SearchInfoItems.SearchType = "Special Permissions"
                    Dim intPermissionInfo As New CategorizedPermissionClass
                    intPermissionInfo.PermissionType = "General Permissions"
                    ' 2 Or 4 = 6 selects the AlterADObjects and AlterDueToExtended groups: Full
                    ' Control, Write all Properties, Modify Permissions, Modify Owner and All
                    ' Extended Rights, five entries in all.
                    AddRemainingPermissions(intPermissionInfo, PermissionGroup.AlterADObjects Or PermissionGroup.AlterDueToExtended)
                    .SelectedPermissionsInfo.Add(intPermissionInfo)
                End With
            End Get
        End Property
        ''' <summary>
        ''' Members who have extended rights
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property BPSID08() As PowerSearchSettings
            Get
                BPSID08 = MyBase.BPSID08
                With BPSID08
                    .SelectedAceTypeInfo.Add("Allow")
                    .PermissionAssignmentType = 1
                    .ShowSpecific = False
                    .IsExactMatchForPermissions = False
                    .SearchInfoItems.SearchType = "Special Permissions"
                    Dim intPermissionInfo As New CategorizedPermissionClass
                    intPermissionInfo.PermissionType = "General Permissions"
                    ' Adds the same single entry that the AlterDueToExtended group would add
                    ' through AddRemainingPermissions.
                    AddPermissionDetails("All Extended Rights", intPermissionInfo, Permissions("", {"All Extended Rights"}, 101, 0))
                    .SelectedPermissionsInfo.Add(intPermissionInfo)
                End With
            End Get
        End Property
        ''' <summary>
        ''' Search those ACEs that have impact on your AD security & integrity
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property BPSID09() As PowerSearchSettings
            Get
                BPSID09 = MyBase.BPSID09
                With BPSID09
                    .SelectedAceTypeInfo.Add("Allow")
                    .PermissionAssignmentType = 1
                    .ShowSpecific = False
                    .IsExactMatchForPermissions = False
                    .SearchInfoItems.SearchType = "Special Permissions"
                    Dim intPermissionInfo As New CategorizedPermissionClass
                    intPermissionInfo.PermissionType = "General Permissions"
                    ' 2 Or 8 = 10 gives the four AlterADObjects entries plus Read Permissions,
                    ' Delete and Delete SubTree, seven entries in all.
                    AddRemainingPermissions(intPermissionInfo, PermissionGroup.AlterADObjects Or PermissionGroup.ADSecurity)
                    .SelectedPermissionsInfo.Add(intPermissionInfo)
                End With
            End Get
        End Property
        ''' <summary>
        ''' Members who have 'Reset Password' ACE as the delegated task
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property BPSID10() As PowerSearchSettings
            Get
                BPSID10 = MyBase.BPSID10
                With BPSID10
                    .SelectedAceTypeInfo.Add("Allow")
                    .PermissionAssignmentType = 1
                    .ShowSpecific = True
                    .IsExactMatchForPermissions = False
                    ' With delegation set by the base and exact match off, the stored field list
                    ' is the delegation set with [SID] after [Account Name] and [Other Permission
                    ' Task Name],[Other Permissions] after [Permissions]; there is no [Obtained
                    ' From] because ShowSpecific is on.
                    .SearchInfoItems.SearchType = "Common Tasks"
                    Dim intPermissionInfo As New CategorizedPermissionClass
                    intPermissionInfo.PermissionType = "Common Tasks"
                    AddPermissionDetails("Reset user passwords and force password change at next logon", intPermissionInfo, Permissions("", {"Reset user passwords and force password change at next logon"}, 101, 0))
                    .SelectedPermissionsInfo.Add(intPermissionInfo)
                End With
            End Get
        End Property
        ''' <summary>
        ''' Members who have explicit Allow/Deny non-inherited ACEs on OU objects
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property BPSID11() As PowerSearchSettings
            Get
                BPSID11 = MyBase.BPSID11
                With BPSID11
                    ' The only builtin report here that takes both Allow and Deny aces and uses
                    ' assignment type 0; every other report uses Allow alone and type 1.
                    .SelectedAceTypeInfo.AddRange({"Allow", "Deny"})
                    .PermissionAssignmentType = 0
                    .ShowSpecific = False
                    .IsExactMatchForPermissions = False
                    .SearchInfoItems.SearchType = "Special Permissions"
                    Dim intPermissionInfo As New CategorizedPermissionClass
                    intPermissionInfo.PermissionType = "General Permissions"
                    ' 2 Or 4 Or 8 Or 16 = 30 sets every group, which adds 4 + 1 + 3 + 5 = 13
                    ' entries.
                    AddRemainingPermissions(intPermissionInfo, PermissionGroup.AlterADObjects Or PermissionGroup.AlterDueToExtended Or PermissionGroup.ADSecurity Or PermissionGroup.Remaining)
                    .SelectedPermissionsInfo.Add(intPermissionInfo)
                End With
            End Get
        End Property
        ''' <summary>
        ''' Fetch Permission List
        ''' </summary>
        ''' <param name="AppliesTo"></param>
        ''' <param name="Permission"></param>
        ''' <param name="Activity"></param>
        ''' <param name="Access"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function Permissions(ByVal AppliesTo As String, ByVal Permission() As String, ByVal Activity As Integer, ByVal Access As Integer) As Hashtable
            ' Wraps one entry's values in a Hashtable under fixed keys; the Permission value stays
            ' a String array for AddPermissionDetails to append.
            Permissions = New Hashtable
            With Permissions
                .Add("Applies To", AppliesTo)
                .Add(key_permission, Permission)
                .Add(key_activity, Activity)
                .Add(key_access, Access)
            End With
        End Function

        ''' <summary>
        ''' Adds or merges an entry keyed by GUID. An existing key only receives the new permission
        ''' strings, and its Applies To, activity and access values stay those of the first entry
        ''' added under that key.
        ''' </summary>
        Private Sub AddPermissionDetails(ByVal GUID As String, ByRef colPermLs As CategorizedPermissionClass, ByVal htPermissions As Hashtable)
            With colPermLs
                If .colPermissionDetails.ContainsKey(GUID) = True Then
                    .colPermissionDetails(GUID).Permissions.AddRange(htPermissions(key_permission))
                Else
                    Dim permission_info As New PermissonInfo
                    With permission_info
                        .AppliesTo = htPermissions("Applies To")
                        .Permissions.AddRange(htPermissions(key_permission))
                        .PermissionActivity = htPermissions(key_activity)
                        .ValidAccesses = htPermissions(key_access)
                    End With
                    .colPermissionDetails.Add(GUID, permission_info)
                End If
            End With
        End Sub

        ''' <summary>
        ''' Tests each PermissionGroup bit separately and adds that group's fixed entries. A flag
        ''' value of 0 adds nothing, and the key names keep entries unique within one call.
        ''' </summary>
        Private Sub AddRemainingPermissions(ByRef objPermission As EVRENOManager60.Support.CategorizedPermissionClass, ByVal RaisingFlag As PermissionGroup)
            If (RaisingFlag And PermissionGroup.AlterADObjects) = PermissionGroup.AlterADObjects Then
                AddPermissionDetails("Full Control", objPermission, Permissions("", {"Full Control"}, 101, 0))
                AddPermissionDetails("Write all Properties", objPermission, Permissions("", {"Write all Properties"}, 101, 0))
                AddPermissionDetails("Modify Permissions", objPermission, Permissions("", {"Modify Permissions"}, 101, 0))
                AddPermissionDetails("Modify Owner", objPermission, Permissions("", {"Modify Owner"}, 101, 0))
            End If
            If (RaisingFlag And PermissionGroup.AlterDueToExtended) = PermissionGroup.AlterDueToExtended Then
                AddPermissionDetails("All Extended Rights", objPermission, Permissions("", {"All Extended Rights"}, 101, 0))
            End If
            If (RaisingFlag And PermissionGroup.ADSecurity) = PermissionGroup.ADSecurity Then
                AddPermissionDetails("Read Permissions", objPermission, Permissions("", {"Read Permissions"}, 101, 0))
                AddPermissionDetails("Delete", objPermission, Permissions("", {"Delete"}, 101, 0))
                AddPermissionDetails("Delete SubTree", objPermission, Permissions("", {"Delete SubTree"}, 101, 0))
            End If
            If (RaisingFlag And PermissionGroup.Remaining) = PermissionGroup.Remaining Then
                AddPermissionDetails("Read All Properties", objPermission, Permissions("", {"Read All Properties"}, 101, 0))
                AddPermissionDetails("All Validated Writes", objPermission, Permissions("", {"All Validated Writes"}, 101, 0))
                AddPermissionDetails("List Contents", objPermission, Permissions("", {"List Contents"}, 101, 0))
                AddPermissionDetails("Create All Child Objects", objPermission, Permissions("", {"Create All Child Objects"}, 101, 0))
                AddPermissionDetails("Delete All Child Objects", objPermission, Permissions("", {"Delete All Child Objects"}, 101, 0))
            End If
        End Sub
#End Region
    End Class
    ''' <summary>
    ''' Abstract Class Holds Common Functionalities For Builtin PowerSearch Reports
    ''' </summary>
    ''' <remarks></remarks>
    Private MustInherit Class BuiltinReportBase
        Inherits BuiltinReportRoot
        ''' <summary>
        ''' Object class lists copied into ObjTOSearch by DefineReportBaseSettings: classesWithSID
        ''' is the default, and classesWithGPO is used for BPSID10.
        ''' </summary>
        Private classesWithSID() As String = {"Computer", "Contact", "Group", "OrganizationalUnit", "User", "DomainController"}
        Private classesWithGPO() As String = {"OrganizationalUnit", "Domain", "Container"}
        ''' <summary>
        ''' Report Base Model Settings 
        ''' </summary>
        ''' <param name="builtinID"></param>
        ''' <param name="builtinPowerSearchSettings"></param>
        ''' <remarks></remarks>
        Private Sub DefineReportBaseSettings(ByVal builtinID As String, ByRef builtinPowerSearchSettings As PowerSearchSettings, ByVal boolIsDelegationStatus As Boolean)
            ' Sets the defaults every builtin report starts from: SID on, group membership and the
            ' built-in principal exclusion off, all accounts with no status filter, an inactive
            ' window of 30 days and the whole domain as scope. Only the delegation flag and the
            ' object classes vary by ID.
            Dim objectClasses() As String
            With builtinPowerSearchSettings
                '1. Basics
                .IsDelegationTasksSelected = boolIsDelegationStatus
                .IncludeSID = True
                .IncludeGroupMemberShip = False
                .ExcludeBuiltinSecurityPrincipals = False

                '2. Accounts Settings
                .AccountSelectionType = AccountsSelectionEnum.AllAccounts
                .AccountsStatusFilters = AccountsStatus.None
                .InactiveDuration = 30
                .InactiveDenomination = DurationEnum.Days

                '3. BuiltinID Specific Settings
                With .SearchInfoItems
                    ' BPSID10 searches the classesWithGPO classes, BPSID11 only
                    ' OrganizationalUnit, and any other ID the SID-bearing classes.
                    Select Case builtinID
                        Case "BPSID10"
                            objectClasses = classesWithGPO
                        Case "BPSID11"
                            objectClasses = {"OrganizationalUnit"}
                        Case Else
                            objectClasses = classesWithSID
                    End Select
                    .ObjTOSearch.AddRange(objectClasses)
                    .SearchScope = "Entire domain"
                End With

            End With
        End Sub

        ''' <summary>
        ''' Each getter builds a new settings object on every read and applies the base defaults;
        ''' only BPSID10 passes True for delegation. The derived class overrides these getters to
        ''' add its report-specific settings.
        ''' </summary>
        Protected Overridable ReadOnly Property BPSID01() As PowerSearchSettings
            Get
                BPSID01 = New PowerSearchSettings
                DefineReportBaseSettings("BPSID01", BPSID01, False)
            End Get
        End Property
        Protected Overridable ReadOnly Property BPSID02() As PowerSearchSettings
            Get
                BPSID02 = New PowerSearchSettings
                DefineReportBaseSettings("BPSID02", BPSID02, False)
            End Get
        End Property
        Protected Overridable ReadOnly Property BPSID03() As PowerSearchSettings
            Get
                BPSID03 = New PowerSearchSettings
                DefineReportBaseSettings("BPSID03", BPSID03, False)
            End Get
        End Property
        Protected Overridable ReadOnly Property BPSID04() As PowerSearchSettings
            Get
                BPSID04 = New PowerSearchSettings
                DefineReportBaseSettings("BPSID04", BPSID04, False)
            End Get
        End Property
        Protected Overridable ReadOnly Property BPSID05() As PowerSearchSettings
            Get
                BPSID05 = New PowerSearchSettings
                DefineReportBaseSettings("BPSID05", BPSID05, False)
            End Get
        End Property
        Protected Overridable ReadOnly Property BPSID06() As PowerSearchSettings
            Get
                BPSID06 = New PowerSearchSettings
                DefineReportBaseSettings("BPSID06", BPSID06, False)
            End Get
        End Property
        Protected Overridable ReadOnly Property BPSID07() As PowerSearchSettings
            Get
                BPSID07 = New PowerSearchSettings
                DefineReportBaseSettings("BPSID07", BPSID07, False)
            End Get
        End Property
        Protected Overridable ReadOnly Property BPSID08() As PowerSearchSettings
            Get
                BPSID08 = New PowerSearchSettings
                DefineReportBaseSettings("BPSID08", BPSID08, False)
            End Get
        End Property
        Protected Overridable ReadOnly Property BPSID09() As PowerSearchSettings
            Get
                BPSID09 = New PowerSearchSettings
                DefineReportBaseSettings("BPSID09", BPSID09, False)
            End Get
        End Property
        Protected Overridable ReadOnly Property BPSID10() As PowerSearchSettings
            Get
                BPSID10 = New PowerSearchSettings
                DefineReportBaseSettings("BPSID10", BPSID10, True)
            End Get
        End Property
        Protected Overridable ReadOnly Property BPSID11() As PowerSearchSettings
            Get
                BPSID11 = New PowerSearchSettings
                DefineReportBaseSettings("BPSID11", BPSID11, False)
            End Get
        End Property

    End Class
    ''' <summary>
    ''' Empty base class that BuiltinReportBase derives from; it adds no members.
    ''' </summary>
    Private MustInherit Class BuiltinReportRoot
    End Class
#End Region

End Class
