Imports System
Imports EVRENOManager60.Support.Common
Imports EVRENOManager60.Support
Imports EvrenoReporting
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Windows.Forms
''' <summary>
''' The ProgId is the name COM clients use to create this class, so renaming it breaks callers that
''' create the class by that name.
''' </summary>
<System.Runtime.InteropServices.ProgId("StarterGPO_NET.StarterGPO")> _
Public Class StarterGPO

    '*****************************************************************
    '*   Dynamic Data Collection Process, Property & Function Help
    '*****************************************************************
    '   Property  : Fields       (Returns Fields to be collected for the given report)
    '   Property  : GetAllFields (Returns a Collection of Field Names)
    '   Property  : GetTabNames  (Returns the Tab Names for which report will be generated)
    '   Function  : Collect      (Function Which Collect data for a Report)

#Region "Class Constants and Variable Declaration"
    Private Const MODULE_NAME As String = "StarterGPO"
    Private Const REPORT_ID_1 As String = "StarterGPOReport1"                       '* Starter GPO General
    Private Const REPORT_ID_2 As String = "StarterGPOReport2"                       '* Starter GPO Comment
    Private Const REPORT_ID_3 As String = "StarterGPOReport3"                       '* Starter GPO Delegation
    ''' <summary>
    ''' Used as the ClassName when clearing this report's rows in tblADEnum, and passed to
    ''' CollectData as the same class name.
    ''' </summary>
    Private Const ARKADENUM_CLASS = "StarterGPO"                                    '* ARK, XML Class Name

    Private Const REPORT_NAME As String = "Starter GPO"                             '* Report Name

    '* Class level variables
    Private m_strConnectAsUser As String
    Private m_strDomainName As String
    Private m_strConnectAsPassword As String
    Private m_strAppPath As String
    Private m_strDefDBName As String
    Private m_strHostName As String
    Private m_enuReportType As EVRENOManager60.Support.Common.ReportTypeEnum
    Private m_TargetHostName As String
    Private m_AppInstallFolderPath As String

    Public Property AppInstallFolderPath() As String
        Get
            Return m_AppInstallFolderPath
        End Get
        Set(ByVal Value As String)
            m_AppInstallFolderPath = Value
        End Set
    End Property

    Public Property TargetHostName() As String
        Get
            Return m_TargetHostName
        End Get
        Set(ByVal Value As String)
            m_TargetHostName = Value
        End Set
    End Property

    Public Property AppPath() As String
        Get
            Return m_strAppPath
        End Get
        Set(ByVal Value As String)
            m_strAppPath = Value
            ' The path also goes to EvrenoConstants.gstrAppPath, which is reached through the type
            ' name, so the last path set here is the one other code sees.
            EvrenoConstants.gstrAppPath = Value
        End Set
    End Property
    Public WriteOnly Property HostName() As String
        Set(ByVal Value As String)
            m_strHostName = Value
        End Set
    End Property
    Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal Value As String)
            m_strConnectAsPassword = Value
        End Set
    End Property
    Public WriteOnly Property DomainName() As String
        Set(ByVal Value As String)
            m_strDomainName = Value
        End Set
    End Property
    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal Value As String)
            m_strConnectAsUser = Value
        End Set
    End Property

#End Region

#Region "Properties"

    '**
    '* This Property Returns the Report ID for a Given Tab Name
    Private ReadOnly Property GetReportID(ByVal strTabName As String) As String
        Get
            Dim strReportID As String = String.Empty
            ' Only the text after the first hyphen is matched, so "StarterGPO-Comment" and
            ' "Comment" both map to StarterGPOReport2. A tab name that matches no case returns
            ' String.Empty.
            Dim strTab As String = Trim(strTabName)

            If InStr(strTab, "-") <> 0 Then
                strTab = Mid(strTab, InStr(strTab, "-") + 1)
            End If

            Select Case strTab
                Case "General"
                    strReportID = REPORT_ID_1
                Case "Comment"
                    strReportID = REPORT_ID_2
                Case "Delegation"
                    strReportID = REPORT_ID_3
            End Select

            GetReportID = strReportID
        End Get
    End Property

    '**
    '* This Property Returns Tab Names for a Given Report. Making this property will return the SubReport Names
    Public ReadOnly Property GetTabNames(Optional ByVal ListOption As Short = 0) As String()
        Get
            Dim strData() As String = Nothing
            Dim iLoop As Short
            Dim strColFld As String

            ' Callers must pass 0 or 2; any other value leaves strData as Nothing for the loop
            ' below.
            Select Case ListOption
                '* Comma Sepeared Tab-Name For the Related Report.
                '* Comma will automatically provide the rows for Tabs in the CommonReport.FRX
                Case 0
                    ReDim strData(2)
                    strData(0) = "General"
                    strData(1) = "Comment"
                    strData(2) = "Delegation"

                    '* Tab-Names with the Report-Field-Names
                Case 2
                    ReDim strData(2)
                    strData(0) = "General"
                    strData(1) = "Comment"
                    strData(2) = "Delegation"
            End Select

            '* Concatinate Report IDs with Tab Names
            For iLoop = 0 To UBound(strData)
                '* For Eg; [Tab Name];[ReportID]
                strColFld = GetReportID(Trim(strData(iLoop)))
                ' Each entry becomes "Tab;ReportID", e.g. "Comment;StarterGPOReport2".
                strData(iLoop) = strData(iLoop) & ";" & strColFld
            Next

            GetTabNames = CopyArray(strData)
        End Get
    End Property

    ''' <summary>
    ''' The order here fixes the SELECT column order, not the table order: "Version" comes before
    ''' "Author" here but is the last column in CheckDB. Names must match the columns created in
    ''' CheckDB.
    ''' </summary>
    Public ReadOnly Property GetAllFields(ByVal strReportID As String) As Object
        Get
            '* return all fields 
            Select Case strReportID
                Case REPORT_ID_1
                    GetAllFields = New Object() {"Object Name", "Unique ID", "Domain", "Starter GPO type", "Created", "Modified", _
                                                    "Version", "Author", "Product"}

                Case REPORT_ID_2
                    GetAllFields = New Object() {"Object Name", "Unique ID", "Comment"}

                Case REPORT_ID_3
                    GetAllFields = New Object() {"Object Name", "Unique ID", "Name", "Class", "SID", "Type", "Permission", "Inherited", "Apply To"}

                Case Else
                    GetAllFields = ""
            End Select
        End Get
    End Property

    '**
    '* This Property Returns Fields Based on the Report ID
    '* E.g Fields("StarterGPOReport1") Will Return All Fields to Be Populated in the General Tab
    Public ReadOnly Property Fields(ByVal strReportID As String) As String
        Get
            Dim iLoop As Short
            Dim ReportFields As Object
            Dim lngArrayEndValue As Short
            Dim strFields As String = ""

            ReportFields = GetAllFields(strReportID)
            If IsArray(ReportFields) Then
                lngArrayEndValue = UBound(ReportFields) '* Get the Array End Value
                For iLoop = 0 To lngArrayEndValue
                    '* A Field Name Should be With in Square Brackets
                    strFields = strFields & "[" & ReportFields(iLoop) & "]"

                    '* ReportFiels Are Seperated by a Comma ,
                    If iLoop < UBound(ReportFields) Then strFields = strFields & ","
                Next
            End If

            ' For StarterGPOReport2 this gives "[Object Name],[Unique ID],[Comment]".
            Fields = strFields
        End Get
    End Property

    ''' <summary>
    ''' The tables hold rows for many domains and hosts, so every report reads only the rows of the
    ''' current domain and host.
    ''' </summary>
    Private Function GetFrom(strReportID As String) As String
        Select Case strReportID
            Case REPORT_ID_1
                GetFrom = " From tblStarterGPOGeneral where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
            Case REPORT_ID_2
                GetFrom = " From tblStarterGPOComment where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
            Case REPORT_ID_3
                GetFrom = " From tblStarterGPODelegation where [DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName)
            Case Else
                GetFrom = ""
        End Select
    End Function

    Private Function GetOrderBy(strReportID As String) As String
        Dim strOrderBy As String = String.Empty
        Select Case strReportID
            Case REPORT_ID_3
                ' Only the Delegation report is sorted; the other reports keep the table's order.
                strOrderBy = " ORDER BY [OBJECT NAME], [NAME]"
        End Select
        Return strOrderBy
    End Function

    '**
    '* This Property Returns SQL Query For a Report

    Public ReadOnly Property Query(ByVal strReportID As String) As String
        Get
            Dim strSQL As String = String.Empty
            Dim strFields As String = Fields(strReportID)
            Dim strWhere As String = GetFrom(strReportID)
            Dim strOrderBy As String = GetOrderBy(strReportID)
            ' If either part is empty the query stays empty, so no partial SQL is ever returned.
            If Not ReportDatabaseUtilities.ISEmpty(strFields) And Not ReportDatabaseUtilities.ISEmpty(strWhere) Then
                strSQL = "Select " & strFields & strWhere & strOrderBy
            End If
            Query = strSQL
        End Get
    End Property
    '**
    '* This Property Returns a Default SQL Query For a Report
    Public ReadOnly Property DefaultQuery(ByVal strReportID As String) As String
        Get
            Dim strQuery As String = String.Empty

            ' Unlike Query, there is no empty check and no ORDER BY, so Delegation rows come back
            ' unsorted.
            strQuery = "SELECT " & Fields(strReportID) & GetFrom(strReportID)
            DefaultQuery = strQuery
        End Get
    End Property

    '**
    '* This Property return a Table Name Based on the ReportID
    '* E.g. the tblStarterGPOGeneral Table Name will be returned if the ReportID Is StarterGPOReport1
    '* Currently, a Report is Mapped to only One Table
    Public ReadOnly Property GetTableName(ByVal strReportID As String) As String()
        Get
            ' Always one element. For an unknown report ID that element stays Nothing.
            Dim strTableName(0) As String

            Select Case strReportID
                Case REPORT_ID_1
                    strTableName(0) = "tblStarterGPOGeneral"
                Case REPORT_ID_2
                    strTableName(0) = "tblStarterGPOComment"
                Case REPORT_ID_3
                    strTableName(0) = "tblStarterGPODelegation"
            End Select
            GetTableName = CopyArray(strTableName)
        End Get
    End Property

    Private Property ReportType() As EVRENOManager60.Support.Common.ReportTypeEnum
        Get
            ReportType = m_enuReportType
        End Get
        Set(ByVal Value As EVRENOManager60.Support.Common.ReportTypeEnum)
            m_enuReportType = Value
        End Set
    End Property
#End Region

#Region "Functions"
    Private Function GetARKFileName(ByRef strReportID As String) As String
        '* return a ARK file Name. Each Report is One ARK file
        Select Case strReportID
            Case REPORT_ID_1
                GetARKFileName = "StarterGPO-General"
            Case REPORT_ID_2
                GetARKFileName = "StarterGPO-Comment"
            Case REPORT_ID_3
                GetARKFileName = "StarterGPO-Delegation"
            Case Else
                GetARKFileName = "Starter GPOs-" & strReportID
        End Select
    End Function

    '****************************************************************************
    '*   Function Name: Collect
    '*      Parameters: (ByRef strCollectionStatus As String, ByVal strReportID As String, ByVal iReportType As Integer, _
    '*                   ByVal strDatabaseName As String, ByVal lngWndHandle As Long, ByVal blnRefreshData As Boolean)
    '*      Returns: True/False
    '******************************************************************************
    Public Function Collect(ByRef strCollectionStatus As String, _
                                    ByVal strReportID As String, _
                                    ByVal iReportType As Short, _
                                    ByVal strDatabaseName As String, _
                                    ByVal lngWndHandle As Integer, _
                                    ByVal blnRefreshData As Boolean, _
                                    ByVal IsScheduleMode As Boolean) As Boolean
        ' Any runtime error is logged and makes Collect return False.
        On Error GoTo Err_
        Dim Tables() As String
        Dim iLoop As Short
        Dim objStarterGPO As MelteRio.StarterGPO
        Dim IsRefresh As Boolean
        Dim blnStatus As Boolean
        Dim blnResult As Boolean
        Dim DialogResult As DialogResult

        Dim vTmp As Object = Nothing

        'Need to check for Database Name and CollectionReportType before calling Collect Function 
        If ReportDatabaseUtilities.ISEmpty(m_strDefDBName) Then
            ' Only the first database name is kept, and GetDbName uses it. This method itself
            ' keeps using strDatabaseName for every file it touches.
            SetDefaultDBName(strDatabaseName)
        End If

        '*** Used in Collect Data
        If m_enuReportType = ReportTypeEnum.ReportTypeUnknown Then ReportType = iReportType

        ' Creates the database and its tables when the file is missing. If that fails, Collect
        ' returns False before any status is read.
        blnStatus = CheckDB(GetARKFile(strDatabaseName))
        If Not blnStatus Then Exit Function
        IsRefresh = False
        blnResult = False
        Collect = False
        '*** Check the Report Status ***
        strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, GetARKFile(strDatabaseName), m_strDomainName, m_strHostName)
        ' A forced refresh skips the Canceled check. Without a window handle a canceled run is not
        ' retried, and the method returns False.
        If Not blnRefreshData Then
            If strCollectionStatus = "Canceled" Then
                If lngWndHandle <> 0 Then
                    DialogResult = MessageBox.Show("The previous data collection was canceled." & Chr(13) & Chr(10) & "Do you want to refresh data?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If DialogResult = DialogResult.No Then Exit Function
                    IsRefresh = True
                Else
                    Exit Function
                End If
            End If
        End If
        '*** Refresh the Tables 
        '* Get the Table Name Based on the Report ID
        Tables = GetTableName(strReportID)

        '*** Refresh the Tables ***
        If blnRefreshData Or IsRefresh Then
            ' Only rows of this domain and host are deleted, so data collected earlier for other
            ' domains and hosts stays.
            For iLoop = 0 To UBound(Tables)
                '*** Will Refresh The Data in the Reports Table ***
                '*** Will delete only data related to the domain and host where domain & host data are being collected
                '*** Retain data for other Domains and Hosts which was collected earlier
                ReportDatabaseUtilities.Zap(Tables(iLoop), GetARKFile(strDatabaseName), "[DomainName] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & _
                    " and [HostName] = " & ReportDatabaseUtilities.Quotes(m_strHostName))
            Next

            '*** Will Refresh the Flag in the Status Table
            ReportDatabaseUtilities.Zap("tblStatus", GetARKFile(strDatabaseName), "[DomainName]=" & ReportDatabaseUtilities.Quotes(m_strDomainName) & " And [HostName]=" & ReportDatabaseUtilities.Quotes(m_strHostName) & " And [ReportID]=" & ReportDatabaseUtilities.Quotes(strReportID))

            '*** Will refresh the Table in the ADEnum table ***
            If strReportID <> "PasswordSettingsObjectReport5" Then ' except reportid "PasswordSettingsObjectReport5"
                ' Clears this host's rows for this class, whatever their domain.
                ReportDatabaseUtilities.Zap("tblADEnum", GetARKFile("EVRENOEnum.ark"), "[HostName] =" & ReportDatabaseUtilities.Quotes(m_strHostName) & "and [ClassName] = " & ReportDatabaseUtilities.Quotes(ARKADENUM_CLASS))
            End If
        Else
            '*** If Already Successfully Collected, Return to the Caller without Refreshing Data ***
            If strCollectionStatus = "Done" Then Exit Function

            '*** If Already Collection Failed, Return to the Caller without Refreshing Data ***
            If strCollectionStatus = "Error" Then Exit Function
        End If

        ' Without a refresh, reaching here means the status is neither Done nor Error. "Or
        ' blnRefreshData" is still needed because the status was read before tblStatus was
        ' cleared, so a forced refresh of a Done report must still collect.
        If strCollectionStatus <> "Done" Or blnRefreshData Then
            ' Old error rows for this report are removed from both files before collecting.
            ' Otherwise errors from an earlier run would be reported with the new one.
            ReportDatabaseUtilities.Zap("tblError", GetARKFile("EVRENOEnum.ark"), "[Src]=" & ReportDatabaseUtilities.Quotes(m_strHostName) & " and [ReportName] =" & ReportDatabaseUtilities.Quotes(strReportID))
            ReportDatabaseUtilities.Zap("tblError", GetARKFile(strDatabaseName), "([Src]=" & ReportDatabaseUtilities.Quotes(m_strHostName) & " or [Src] = " & ReportDatabaseUtilities.Quotes(Environ("COMPUTERNAME")) & _
                                                                        " or [Src] = " & ReportDatabaseUtilities.Quotes(m_strDomainName) & ") and [ReportName] =" & ReportDatabaseUtilities.Quotes(strReportID))
            ' A new collector is made for each call and gets the current connection settings
            ' below.
            objStarterGPO = New MelteRio.StarterGPO

            '* Populate Various Properties to be Used by the Function With Appropriate Data 
            With objStarterGPO
                .ErrorLogFile = GetARKFile("EVRENOErrorLog.Log")
                .HostName = m_strHostName
                .TargetHostName = m_TargetHostName
                .DomainName = m_strDomainName
                .ConnectAsUser = m_strConnectAsUser
                .ConnectAsPassword = m_strConnectAsPassword
                .AppPath = m_strAppPath
                '*** Provide the Schema for Dynamic SQL ***
                Call .CollectData(strReportID, iReportType, ARKADENUM_CLASS, GetARKFile("EVRENOEnum.ark"), _
                        GetARKFile(strDatabaseName), Tables(0), lngWndHandle, blnRefreshData, IsScheduleMode)
                ' The status is read again so the ByRef argument carries the result of this run,
                ' not the value read before collecting.
                strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, GetARKFile(strDatabaseName), m_strDomainName, m_strHostName)
            End With
            ' True only means collection was attempted; the caller reads strCollectionStatus for
            ' the outcome.
            blnResult = True
        End If

' The normal path and the error path both pass through here, so the return value is always set
' from blnResult.
Exit_:
        Collect = blnResult
        objStarterGPO = Nothing
        If Not IsNothing(vTmp) Then
            vTmp = Nothing
        End If
        If Not IsNothing(Tables) Then
            Tables = Nothing
        End If
        Exit Function
Err_:
        '*** An unexpected error has occurred. Will be handled by the caller ***
        Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Collect")
        blnResult = False
        Resume Exit_
    End Function
    '*********************************************************************************************************
    '* Function Name: CheckDB
    '* Parameters: ByVal strDBName As String
    '*  Purpose: Open the passed Database. If the Database is not present then create the same
    '***********************************************************************************************************
    Public Function CheckDB(ByVal strDBName As String) As Boolean
        ' Any error returns False without logging, e.g. when a table already exists in the file.
        On Error GoTo Err_
        Dim blnResult As Boolean
        Dim m_adoDB = Nothing
        Dim blnRet As Boolean
        CheckDB = True

        ' Hidden, read-only and system files also count as present. An existing file is assumed to
        ' hold the tables and is not checked.
        If Len(Trim(Dir(strDBName, FileAttribute.Hidden Or FileAttribute.ReadOnly Or FileAttribute.System))) Then
            '*** Database Exist ***
            Exit Function
        End If

        '*** Database does not exist so create a new
        blnResult = False
        ' Stays False until the tables are created, so a failed CreateMDB or OpenConnection
        ' returns False.
        CheckDB = False


        '*** Create a Stub MDB ***
        blnRet = ReportDatabaseUtilities.CreateMDB(strDBName)

        If blnRet = False Then
            Exit Function
        End If

        '*** Map the ADO Object to the Database Object ***
        If ReportDatabaseUtilities.OpenConnection(m_adoDB, strDBName) Then
            ' DomainName, HostName and Object Name are Text(255), so each holds up to 255
            ' characters.
            m_adoDB.Execute("Create table [tblStarterGPOGeneral] ([DomainName] Text(255), [HostName] Text(255), [Object Name] Text(255), [Unique ID] String, [Domain] String, [Starter GPO type] String, [Created] Date, [Modified] Date, [Author] String, [Product] String, [Version] String)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            m_adoDB.Execute("Create table [tblStarterGPOComment] ([DomainName] Text(255), [HostName] Text(255), [Object Name] Text(255), [Unique ID] String, [Comment] Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            m_adoDB.Execute("Create table [tblStarterGPODelegation] ([DomainName] Text(255), [HostName] Text(255), [Object Name] Text(255), [Unique ID] String, [Name] String, [SID] String, [Class] String, [Type] String, [Permission] String, [Inherited] String, [Apply To] String)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            '*** Need to zap off any junk data in the Default Table
            Call ReportDatabaseUtilities.CreateDefaultTables(m_adoDB)
            blnResult = True
        End If
        '*********************************************************
Exit_:
        ' The connection is closed on both the success path and the error path.
        If Not m_adoDB Is Nothing Then

            Call ReportDatabaseUtilities.CloseConnection(m_adoDB)

        End If
        If Not blnResult Then ReportDatabaseUtilities.DeleteFile(strDBName)

        CheckDB = blnResult
        Exit Function
Err_:
        blnResult = False
        Resume Exit_
    End Function
    '*********************************************************************************************************
    '* Function Name: GetDbName
    '* Returns: DataBase name
    '*  Purpose: Returns the database name for the report. 
    '***********************************************************************************************************

    Public Function GetDbName() As String
        Dim strHostName As String = ""
        'Check for the database name for the report
        If ReportDatabaseUtilities.ISEmpty(Trim(m_strDefDBName)) Then
            ' The database name comes back in the last argument and is cached, so the lookup runs
            ' only while m_strDefDBName is blank.
            Call ReportDatabaseUtilities.GetReportDatabaseName(m_strHostName, m_enuReportType, MODULE_NAME, _
                                        String.Empty, strHostName)
            m_strDefDBName = strHostName
        End If
        GetDbName = System.IO.Path.Combine(m_strAppPath, m_strDefDBName)
    End Function
    '*********************************************************************************************************
    '* Function Name: GetARKFile
    '* Parameters: ByRef strDBFile As String
    '*  Purpose: Returns database name
    '***********************************************************************************************************
    Private Function GetARKFile(ByRef strDBFile As String) As String
        ' A backslash is added only when AppPath lacks one, e.g. "C:\App" and "x.ark" give
        ' "C:\App\x.ark". An empty AppPath gives "\x.ark".
        GetARKFile = AppPath & IIf(Right(AppPath, 1) = "\", "", "\") & strDBFile
    End Function
    '*********************************************************************************************************
    '* Procedure Name: SetDefaultDBName
    '* Parameters: ByRef strDefault As String
    '*  Purpose: Sets the private database name of the Class 
    '***********************************************************************************************************
    Private Sub SetDefaultDBName(ByRef strDefault As String)
        m_strDefDBName = strDefault
    End Sub
    Public Sub New()
        m_strDefDBName = String.Empty
        ' Starting as Unknown lets the first Collect call take its iReportType.
        ReportType = ReportTypeEnum.ReportTypeUnknown
    End Sub


#End Region

End Class
