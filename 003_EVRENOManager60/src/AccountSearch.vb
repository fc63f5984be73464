' Runs an account search for a report and keeps its results in a report database. Collect decides
' whether to reuse existing results, collect into a new table, or clear a table and fill it again.
' It then passes the connection settings, table name, account type and filters to
' MelteRio.AccountSearch.CollectData and reads the stored status back. CheckDBForAccountsLoad
' creates a new numbered table whose columns depend on the selected account type. The field arrays
' give the same columns without brackets through the default property. The table name in
' strSearchTableName is shared by Collect, CheckDBForAccountsLoad and DefaultQuery, and
' SelectedAccount, ReportID and ReportName must be set before Collect.
Imports MelteRio
Imports EVRENOManager60.Support

Public Class AccountSearch
#Region "Declaration for Class variables"
    ''' <summary>
    ''' Shared by all instances and never reset, so each call to GetNewID in the process gives a
    ''' higher number and a new table name.
    ''' </summary>
    Private Shared iD As Integer = 0
    Dim strSearchTableName As String
    Dim strDCName, strDomainName, strUserName, strPassword As String
    Dim StrModuleName As String = "evrenoManager.AccountSearch"
    Dim sAppPath, sAppInstallFolderPath, sReportID, sReportName As String
    Dim g_SelectedAccount As EVRENOManager60.Support.Common.AccountType
    Dim g_SearchFilterList As List(Of String())
    ''' <summary>
    ''' Each array lists the columns that GetTableFields creates for one account type, in the same
    ''' order and with the same bracketed names. Keep both places in step when a column is added or
    ''' renamed.
    ''' </summary>
    Dim arrComputerFields() As String = {"[Object Name]", "[Account Name]", "[Display Name]", "[Description]", _
                                "[Object GUID]", "[Object SID]", "[Distinguished Name]", "[Last Bad Logon]", _
                                "[Last Password Set Time]", "[Account Lockout Time]", "[Account Expiration Date]", _
                                "[Bad Logon Count]", "[Enabled]", "[User Principal Name]"}
    Dim arrUserFields() As String = {"[Object Name]", "[Account Name]", "[Display Name]", "[Description]", _
                                "[Object GUID]", "[Object SID]", "[Distinguished Name]", "[Last Bad Logon]", _
                                "[Last Password Set Time]", "[Account Lockout Time]", "[Account Expiration Date]", _
                                "[Bad Logon Count]", "[Enabled]", "[User Principal Name]", "[Email Address]", _
                                "[Employee Id]", "[Surname]", "[Middle Name]", "[First Name]", "[Telephone Number]", _
                                "[Password Never Expires]", "[Password Not Required]", "[Home Directory]", _
                                "[Home Drive]", "[Script Path]", "[Delegation Permitted]", _
                                "[Allow Reversible Password Encryption]", "[Smartcard Logon Required]"}
    Dim arrGroupFields() As String = {"[Object Name]", "[Account Name]", "[Display Name]", "[Description]", _
                                "[Object GUID]", "[Object SID]", "[Distinguished Name]", "[Group Scope]", _
                                "[Is Security Group]"}
#End Region

#Region "Class Constructors"
    Public Sub New()
        'EMPTY
    End Sub

    ''' <summary>
    ''' These values are only stored here and handed on to MelteRio.AccountSearch in Collect. With
    ''' the parameterless constructor they stay Nothing.
    ''' </summary>
    Public Sub New(ByVal DCName As String, ByVal DomainName As String, ByVal UserName As String, ByVal Password As String)
        strDCName = DCName
        strDomainName = DomainName
        strUserName = UserName
        strPassword = Password
    End Sub
#End Region

#Region "Public Properties"
    Public Property AppInstallFolderPath() As String
        Get
            AppInstallFolderPath = sAppInstallFolderPath
        End Get
        Set(ByVal value As String)
            sAppInstallFolderPath = value
        End Set
    End Property

    Public Property AppPath() As String
        Get
            AppPath = sAppPath
        End Get
        Set(ByVal value As String)
            sAppPath = value
            ' Setting the path also writes the global gstrAppPath in EvrenoReporting, so other
            ' code that reads that value sees the change.
            EvrenoReporting.EvrenoConstants.gstrAppPath = value
        End Set
    End Property

    ''' <summary>
    ''' The path is looked up by ReportName, but only when ReportID is set. Otherwise the property
    ''' returns Nothing, and Collect and CheckDBForAccountsLoad then receive no database path.
    ''' </summary>
    Private ReadOnly Property CurrentPath() As String
        Get
            If Not (ReportID Is Nothing) Then
                CurrentPath = EvrenoReporting.ReportDatabaseUtilities.CurrentPath(ReportName)
            End If
        End Get
    End Property

    Public Property ReportID() As String
        Get
            ReportID = sReportID
        End Get
        Set(ByVal value As String)
            sReportID = value
        End Set
    End Property

    Public Property ReportName() As String
        Get
            ReportName = sReportName
        End Get
        Set(ByVal value As String)
            sReportName = value
        End Set
    End Property

    Public Property SelectedAccount() As Common.AccountType
        Get
            SelectedAccount = g_SelectedAccount
        End Get
        Set(ByVal value As Common.AccountType)
            g_SelectedAccount = value
        End Set
    End Property

    Public Property SearchFilterList() As List(Of String())
        Get
            SearchFilterList = g_SearchFilterList
        End Get
        Set(ByVal value As List(Of String()))
            g_SearchFilterList = value
        End Set
    End Property

    ''' <summary>
    ''' This default property is indexed by account type and returns a new array of names without
    ''' brackets. For example, "[Object Name]" becomes "Object Name". Any other account type returns
    ''' Nothing.
    ''' </summary>
    Default ReadOnly Property GetAllFields(ByVal selAccount As EVRENOManager60.Support.Common.AccountType) As String()
        Get
            Select Case selAccount
                Case Common.AccountType.Computer : GetAllFields = GetFields(arrComputerFields)
                Case Common.AccountType.User : GetAllFields = GetFields(arrUserFields)
                Case Common.AccountType.Group : GetAllFields = GetFields(arrGroupFields)
                Case Else
                    GetAllFields = Nothing
            End Select
        End Get
    End Property

    ''' <summary>
    ''' strSearchTableName is set only by CheckDBForAccountsLoad or a refresh. Before that the query
    ''' ends with no table name.
    ''' </summary>
    Public ReadOnly Property DefaultQuery() As String
        Get
            DefaultQuery = "Select * from " + strSearchTableName
        End Get
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Returns True only when CollectData was reached and finished without an exception.
    ''' strReportStatus and strTableName are ByRef outputs, and lngWndHandle is passed on to
    ''' CollectData.
    ''' </summary>
    Public Function Collect(ByRef strReportStatus As String, ByRef strTableName As String, ByRef lngWndHandle As Integer, _
                            ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean, _
                            Optional ByVal blnDefaultRefresh As Boolean = False) As Boolean
        Dim dlgResult As DialogResult
        Dim objAccount As MelteRio.AccountSearch
        Try
            If Not blnRefreshData Then
                ' With blnDefaultRefresh the empty branch creates no table and checks the status
                ' of the current strSearchTableName. Otherwise, if CheckDBForAccountsLoad creates
                ' a new table, control jumps to RefreshData. blnRefreshData is still False there,
                ' so nothing is cleared and the new table is filled.
                If blnDefaultRefresh Then
                ElseIf CheckDBForAccountsLoad(CurrentPath) Then
                    GoTo RefreshData
                End If

                strReportStatus = EvrenoReporting.ReportDatabaseUtilities.GetReportStatusForPowerSearch(strSearchTableName, CurrentPath, strDomainName, strDCName)
                ' "Done" exits at once and Collect returns False, because the jump skips the
                ' assignment. "Canceled" asks the user: No exits the same way, and Yes turns the
                ' run into a refresh. Any other status goes on to collect without clearing
                ' anything.
                If strReportStatus = "Done" Then
                    GoTo OnErrExit
                ElseIf strReportStatus = "Canceled" Then
                    dlgResult = MessageBox.Show("The previous data collection was canceled." + vbNewLine + _
                                "Do you want to refresh data?", "EVRENO", _
                                 MessageBoxButtons.YesNo, MessageBoxIcon.Information)
                    If dlgResult = DialogResult.No Then
                        GoTo OnErrExit
                    Else
                        blnRefreshData = True
                    End If
                End If
            End If

RefreshData:
            If blnRefreshData Then
                ' A refresh uses the caller's table name. It then empties that table together with
                ' tblStatus and tblError, so old rows and old status entries do not mix with the
                ' new run.
                strSearchTableName = strTableName
                'Clear the tables from the database for the refresh option
                EvrenoReporting.ReportDatabaseUtilities.Zap(strSearchTableName, CurrentPath, "")
                EvrenoReporting.ReportDatabaseUtilities.Zap("tblStatus", CurrentPath, "")
                EvrenoReporting.ReportDatabaseUtilities.Zap("tblError", CurrentPath, "")
            End If

            'Pass parameters to the business component to retrieve the accounts
            objAccount = New MelteRio.AccountSearch(strDCName, strDomainName, strUserName, strPassword)
            objAccount.AppPath = AppPath
            objAccount.AppInstallFolderPath = AppInstallFolderPath
            objAccount.ReportTableName = strSearchTableName
            objAccount.ReportID = sReportID
            objAccount.DataBasePath = CurrentPath
            ' The caller gets back the table that was actually used. For example, after a new
            ' table is created this is tblAccountSearch3 rather than the name that was passed in.
            strTableName = strSearchTableName
            objAccount.SelectedAccount = SelectedAccount
            objAccount.SearchFilterList = SearchFilterList
            objAccount.CollectData(strReportStatus, lngWndHandle, blnRefreshData, IsScheduleMode)
            ' After CollectData the status is read again from the status table, so the caller gets
            ' the stored value in place of the value CollectData left in strReportStatus.
            strReportStatus = EvrenoReporting.ReportDatabaseUtilities.GetReportStatusForPowerSearch(strSearchTableName, CurrentPath, strDomainName, strDCName)
            Collect = True
        Catch ex As Exception
            ' The exception is logged and not thrown again, so the caller sees only a False
            ' result.
            EvrenoReporting.ReportDatabaseUtilities.WriteToLog(Err.Number, ex.Message, StrModuleName, "Collect")
        End Try
' The early exits jump here and skip the line that sets Collect to True.
OnErrExit:
    End Function

    ''' <summary>
    ''' Each call that opens the connection first moves strSearchTableName to a new numbered name
    ''' and then creates that table. This means it never writes into an older table. It returns
    ''' False when the connection cannot be opened or any step throws, and the connection is closed
    ''' in Finally in every case.
    ''' </summary>
    Public Function CheckDBForAccountsLoad(ByVal strDBName As String) As Boolean
        Dim objConn As Object = Nothing
        Dim blnException As Boolean
        Dim strSql As String = Nothing

        Try
            ' The result of CreateMDB is kept. When it is True, the default tables are added after
            ' the search table has been created.
            blnException = EvrenoReporting.ReportDatabaseUtilities.CreateMDB(strDBName)

            If EvrenoReporting.ReportDatabaseUtilities.OpenConnection(objConn, strDBName) Then
                GetNewID()
                ' The column list follows SelectedAccount at the time of the call. Changing the
                ' account type later does not change a table that already exists.
                strSql = "Create table [" & strSearchTableName & "] " & GetTableFields(SelectedAccount)
                objConn.execute(strSql, , EvrenoReporting.EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

                If blnException Then
                    EvrenoReporting.ReportDatabaseUtilities.CreateDefaultTablesForPowerSearch(objConn)
                End If
                CheckDBForAccountsLoad = True
            End If
        Catch ex As Exception
            CheckDBForAccountsLoad = False
            EvrenoReporting.ReportDatabaseUtilities.WriteToLog(Err.Number, ex.Message, StrModuleName, "CheckDBForAccountsLoad")
        Finally
            If Not objConn Is Nothing Then
                EvrenoReporting.ReportDatabaseUtilities.CloseConnection(objConn)
            End If
        End Try
    End Function
#End Region

#Region "Private Methods"
    Private Sub GetNewID()
        iD = iD + 1
        ' For example, the first call in a process gives tblAccountSearch1 and the second gives
        ' tblAccountSearch2.
        strSearchTableName = "tblAccountSearch" & iD.ToString
    End Sub

    Private Function GetTableFields(ByVal Account As EVRENOManager60.Support.Common.AccountType) As String
        Dim strQuery As String = String.Empty

        ' Values of zero or below, and values not listed in the Select Case, leave strQuery as an
        ' empty string.
        If Account > 0 Then
            Select Case Account
                Case Common.AccountType.Computer
                    ' Counts and flags are stored as Text(25) rather than as numeric or Boolean
                    ' columns, and Description and Distinguished Name are Memo fields.
                    strQuery = "([Object Name] Text(255), [Account Name] Text(255), [Display Name] Text(255), " & _
                                " [Description] Memo, [Object GUID] Text(255), [Object SID] Text(255), " & _
                                "[Distinguished Name] Memo, [Last Bad Logon] Date, [Last Password Set Time] Date, " & _
                                "[Account Lockout Time] Date, [Account Expiration Date] Date, " & _
                                "[Bad Logon Count] Text(25), [Enabled] Text(25), [User Principal Name] Text(255))"
                Case Common.AccountType.User
                    strQuery = "([Object Name] Text(255), [Account Name] Text(255), [Display Name] Text(255), " & _
                                " [Description] Memo, [Object GUID] Text(255), [Object SID] Text(255), " & _
                                "[Distinguished Name] Memo, [Last Bad Logon] Date, [Last Password Set Time] Date, " & _
                                "[Account Lockout Time] Date, [Account Expiration Date] Date, " & _
                                "[Bad Logon Count] Text(25), [Enabled] Text(25), [User Principal Name] Text(255), " & _
                                "[Email Address] Text(255), [Employee Id] Text(32), [Surname] Text(64), " & _
                                "[Middle Name] Text(64), [First Name] Text(64), [Telephone Number] Text(64), " & _
                                "[Password Never Expires] Text(25), [Password Not Required] Text(25), " & _
                                "[Home Directory] Text(255), [Home Drive] Text(255), [Script Path] Text(255), " & _
                                "[Delegation Permitted] Text(25), [Allow Reversible Password Encryption] Text(25), " & _
                                "[Smartcard Logon Required] Text(25))"
                Case Common.AccountType.Group
                    strQuery = "([Object Name] Text(255), [Account Name] Text(255), [Display Name] Text(255), " & _
                                " [Description] Memo, [Object GUID] Text(255), [Object SID] Text(255), " & _
                                "[Distinguished Name] Memo, [Group Scope] Text(25), [Is Security Group] Text(25))"
            End Select
        End If
        GetTableFields = strQuery
    End Function

    Private Function GetFields(ByVal arr() As String) As String()
        ' Using arr.Length - 1 as the upper bound gives an array of the same length. An empty
        ' input gives an empty array with upper bound -1, and the loop then does not run.
        Dim strFields(arr.Length - 1) As String
        Dim strTemp As String = Nothing

        For i As Integer = 0 To strFields.Length - 1
            strTemp = RemoveBraces(arr(i))
            strFields(i) = strTemp
        Next
        GetFields = strFields
    End Function

    Private Function RemoveBraces(ByVal strBraceName As String) As String
        ' The first and last characters are dropped without checking that they are brackets. For
        ' "[Enabled]", the first call gives "Enabled]" and the second gives "Enabled". The input
        ' needs at least two characters, because shorter strings make Remove throw.
        strBraceName = strBraceName.Remove(0, 1)
        strBraceName = strBraceName.Remove(strBraceName.Length - 1, 1)
        RemoveBraces = strBraceName
    End Function
#End Region

End Class
