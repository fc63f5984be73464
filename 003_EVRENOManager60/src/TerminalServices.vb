' Drives collection of the Terminal Services report for one host and domain into a report database
' file. The caller builds it with host, domain and credentials, then sets DatabasePath, ReportID,
' ReportName and AppPath. It may call CheckDB to create the database before calling CollectData.
' CollectData reads the report's stored status to decide whether to gather data, and
' CollectViaADSI clears the tables and hands the work to MelteRio.TerminalServices. The
' application path is kept in the shared EvrenoConstants.gstrAppPath, not in an instance field, so
' every instance sees the last value set.
Imports System
Imports EVRENOManager60.Support
Imports EvrenoReporting
Imports System.Windows.Forms
Public Class TerminalServices

#Region "Private Variables & Constants"

    Private Const MODULE_NAME As String = "Arkadmanager.TerminalServices"

    Private m_hostName As String
    Private m_domainName As String
    Private m_userName As String
    Private m_password As String
    Private DBPath As String
    Private m_reportID As String
    Private m_reportName As String

    ''' <summary>
    ''' One table holds this report's rows; DeleteRecordsFromTable, CollectViaADSI and TableName all
    ''' read this name.
    ''' </summary>
    Private m_tableName As String = "tblTerminalServices"
    ''' <summary>
    ''' Field names in the same order as the column list in DefaultQuery. GetAllFields hands out
    ''' this array itself, not a copy, so a caller that changes an element changes it for this
    ''' instance.
    ''' </summary>
    Private ReportFlds() As String = {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", _
                                      "Terminal Services Profile Path", "Terminal Services Home Directory", _
                                      "Terminal Services Home Drive", "Terminal Services Initial Program", _
                                      "Terminal Services Work Directory", "Allow Logon", _
                                      "Broken Connection Action", "Reconnection Action", "Connect Client Drives At Logon", _
                                      "Connect Client Printers At Logon", "Default To Main Printer", _
                                      "Enable Remote Control", "Max Disconnection Time", "Max Connection Time", _
                                      "Max Idle Time"}

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The credentials are only stored here and are passed unchanged to the collector in
    ''' CollectViaADSI.
    ''' </summary>
    Public Sub New(ByVal HostName As String, ByVal DomainName As String, ByVal UserName As String, ByVal Password As String)
        m_hostName = HostName
        m_domainName = DomainName
        m_userName = UserName
        m_password = Password
    End Sub

#End Region

#Region "Public Properties"

    Public WriteOnly Property AppPath() As String
        Set(ByVal Value As String)
            ' Only the shared EvrenoConstants.gstrAppPath is set; CollectViaADSI reads it back when
            ' it starts the collector.
            EvrenoConstants.gstrAppPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before CollectData, because status lookups, table clearing and the collector all
    ''' use this path. CheckDB takes its own path argument instead.
    ''' </summary>
    Public WriteOnly Property DatabasePath() As String
        Set(ByVal Value As String)
            DBPath = Value
        End Set
    End Property

    Public WriteOnly Property ReportID() As String
        Set(ByVal Value As String)
            m_reportID = Value
        End Set
    End Property

    Public WriteOnly Property ReportName() As String
        Set(ByVal Value As String)
            m_reportName = Value
        End Set
    End Property

    Public ReadOnly Property DefaultQuery() As String
        Get
            DefaultQuery = "SELECT [Object Name],[Object GUID],[Object SID],[Fully qualified domain name of object],[Terminal Services Profile Path]," _
                            & "[Terminal Services Home Directory],[Terminal Services Home Drive],[Terminal Services Initial Program]," _
                            & "[Terminal Services Work Directory],[Allow Logon],[Broken Connection Action],[Reconnection Action]," _
                            & "[Connect Client Drives At Logon],[Connect Client Printers At Logon],[Default To Main Printer]," _
                            & "[Enable Remote Control],[Max Disconnection Time],[Max Connection Time],[Max Idle Time] from [tblTerminalServices]"
        End Get
    End Property

    Public ReadOnly Property GetAllFields() As String()
        Get
            GetAllFields = ReportFlds
        End Get
    End Property

    Public ReadOnly Property CommaSeperatedFields() As String
        Get
            ' Builds the string from a new list over ReportFlds, so the field order matches
            ' GetAllFields.
            CommaSeperatedFields = DataUtilities.ConvertToCSV(New System.Collections.Generic.List(Of String)(ReportFlds), True)
        End Get
    End Property

    Public ReadOnly Property TableName() As String
        Get
            TableName = m_tableName
        End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' The DBPath parameter hides the field of the same name, so creating a database here does not
    ''' change the path CollectData uses.
    ''' </summary>
    Public Function CheckDB(ByVal DBPath As String) As Boolean
        Dim adoDrv = Nothing

        Try
            Dim strSQL As String
            Dim retVal As Boolean

            ' Hidden, read-only and system files also count as existing. A non-empty name from Dir
            ' means the file is there, and the method returns False without touching it; True
            ' comes only when the file was created and the table was added.
            If Len(Trim(Dir(DBPath, FileAttribute.Hidden Or FileAttribute.ReadOnly Or FileAttribute.System))) Then
                CheckDB = False
                Exit Function
            Else
                retVal = ReportDatabaseUtilities.CreateMDB(DBPath)
                If retVal = False Then
                    CheckDB = False
                    Exit Function
                End If

                If (ReportDatabaseUtilities.OpenConnection(adoDrv, DBPath)) Then
                    ' The column set matches ReportFlds plus DomainName and HostName; the Allow
                    ' Logon through Max Idle Time columns are numeric.
                    strSQL = "Create table [tblTerminalServices] ([DomainName] Text(25), [HostName] Text(255), [Object Name] Text(255), [Object GUID] Text(255), [Object SID] Text(255), [Fully qualified domain name of object] Memo, [Terminal Services Profile Path] Text(255), [Terminal Services Home Directory] Text(255), [Terminal Services Home Drive] Text(255), [Terminal Services Initial Program] Text(255), [Terminal Services Work Directory] Text(255), [Allow Logon] Number, [Broken Connection Action] Number, [Reconnection Action] Number," & "[Connect Client Drives At Logon] Number, [Connect Client Printers At Logon] Number, [Default To Main Printer] Number, [Enable Remote Control] Number, [Max Disconnection Time] Number, [Max Connection Time] Number, [Max Idle Time] Number)"
                    adoDrv.execute(strSQL, , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                    Call ReportDatabaseUtilities.CreateDefaultTables(adoDrv)
                    ReportDatabaseUtilities.CloseConnection(adoDrv)
                    CheckDB = True
                End If
            End If

            Exit Function

        Catch ex As Exception
            Call ReportDatabaseUtilities.WriteToLog(Err.Number, ex.Message, "Arkadmanager.TerminalServices", "CheckDB")
            Exit Function
        Finally
            Call ReportDatabaseUtilities.CloseConnection(adoDrv)
        End Try
    End Function

    Public Sub CollectData(ByRef CollectionStatus As String, ByVal IsScheduleMode As Boolean, ByVal IsRefresh As Boolean)
        Dim blnCollectData As Boolean
        Dim strReportStatus As String
        Dim DialogResult As DialogResult

        Try
            If IsRefresh Then
                DeleteRecordsFromTable()
                blnCollectData = True
            Else
                ' The status is looked up per report ID, domain and host in the file at DBPath.
                strReportStatus = ReportDatabaseUtilities.GetReportStatus(m_reportID, DBPath, m_domainName, m_hostName)

                Select Case strReportStatus

                    Case "Done"
                        blnCollectData = False
                        '*** If Already Collection, Return to the Caller without Refreshing Data ***

                    Case "Canceled"
                        ' In schedule mode no prompt is shown and data is collected again.
                        If IsScheduleMode Then
                            DialogResult = System.Windows.Forms.DialogResult.Yes
                        Else
                            DialogResult = MessageBox.Show("The previous data collection was canceled." & Chr(13) & Chr(10) & "Do you want to refresh data?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
                        End If

                        ' On No, the caller gets "Canceled" back and nothing is collected or
                        ' deleted.
                        If DialogResult = DialogResult.No Then
                            CollectionStatus = strReportStatus
                            Return
                        Else
                            blnCollectData = True
                        End If

                    ' Any other status, such as "Error" or an empty result, leads to a new
                    ' collection. For example, a stored "Error" sets blnCollectData to True.
                    Case Else
                        blnCollectData = True
                End Select
            End If


            If blnCollectData Then
                CollectViaADSI(IsScheduleMode)
            End If

            ' Not reached when an exception is caught; CollectionStatus is set to "Error" in that
            ' case.
            CollectionStatus = ReportDatabaseUtilities.GetReportStatus(m_reportID, DBPath, m_domainName, m_hostName)

        Catch ex As Exception
            ' Only exceptions raised in this method land here, because CollectViaADSI catches its
            ' own.
            Call ReportDatabaseUtilities.WriteToLog(Err.Number, ex.Message, "Arkadmanager.TerminalServices", "CollectData")
            CollectionStatus = "Error"
        End Try
    End Sub

#End Region

#Region "Private Methods"

    Private Sub DeleteRecordsFromTable()
        ' Each Zap gets an empty condition, so no domain or host filter is passed, unlike the
        ' per-host criteria used elsewhere.
        ReportDatabaseUtilities.Zap(m_tableName, DBPath, "")
        ReportDatabaseUtilities.Zap("tblStatus", DBPath, "")
        ReportDatabaseUtilities.Zap("tblError", DBPath, "")
    End Sub

    Private Sub CollectViaADSI(ByVal IsScheduleMode As Boolean)
        Dim objTerminalServices As MelteRio.TerminalServices

        Try
            ' The tables are cleared before every collection, even when CollectData has just
            ' cleared them because of IsRefresh.
            DeleteRecordsFromTable()

            ' The collector gets the host, domain and credentials given to the constructor, and
            ' then the database path, table, report ID and report name set on this instance.
            objTerminalServices = New MelteRio.TerminalServices(m_hostName, m_domainName, m_userName, m_password)
            With objTerminalServices
                .DatabasePath = DBPath
                .AppPath = EvrenoConstants.gstrAppPath
                .TableName = m_tableName
                .UniqueID = m_reportID
                .ReportName = m_reportName
                .CollectData(IsScheduleMode)
            End With

        Catch ex As Exception
            ' A failure is logged under the name "CollectDataAnew" and is not passed on.
            ' CollectData then reads the status that the collector left in the database.
            Call ReportDatabaseUtilities.WriteToLog(Err.Number, ex.Message, "Arkadmanager.TerminalServices", "CollectDataAnew")
        End Try
    End Sub

#End Region


End Class
