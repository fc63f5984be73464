Option Explicit On

Imports EVRENOManager60.Support.Common
Imports EvrenoReporting

<System.Runtime.InteropServices.ProgId("Site_NET.Site")>
Partial Public Class Site
   'Description: This function collects data for the reports and stores it in the database.
   'Parameters: *IN strReportID (name of the report)
   '            *IN strDatabaseName (name of the database where the data has to be stored)
   '            *IN lngWndHandle (window handle if executed in GUI else 0)
   '            *IN blnRefreshData (True to delete the collected data and collect it again)
   '            *OUT strCollectionStatus (status of the data collection)
   'Return:     *True    - If data collection is successful.
   '            *False   - If fails to collect data.
   'Precondition: none
   Public Function Collect(ByRef strCollectionStatus As String, strReportID As String, iReportType As Short, strDatabaseName As String, lngWndHandle As Integer, blnRefreshData As Boolean, IsScheduleMode As Boolean) As Boolean
      On Error GoTo PROC_ERR
      ' Only the first database name is kept for GetDbName; the file checks and queries below
      ' always use the argument passed in.
      If ISEmpty(mstrRptDBName) Then
         Call SetReportDBName(strDatabaseName)
      End If
      ' The report type is fixed by the first call; later iReportType values still go straight to
      ' RefreshData and CollectData.
      If mobjReportType = ReportTypeEnum.ReportTypeUnknown Then
         ReportType = iReportType
      End If
      ' Creates the file and tables on first use; if that fails, Collect returns False and the
      ' status is left untouched.
      If Not CheckDB(GetFilePath(strDatabaseName)) Then
         Exit Function
      End If
            Dim blnCollect As Boolean, blnAutoRefreshDataForBRReport As Boolean
            blnAutoRefreshDataForBRReport = False
            blnCollect = False
            Collect = False
            Dim dlgAnswer As DialogResult
            Dim objReport1 As MelteRio.Site
            Dim strReportName As String, varTblNames() As String

            strReportName = GetFilterClassName(strReportID)

            varTblNames = GetTableName(strReportID)
            'Following part will check the Report collection is done or not. Will
            'collect the data only if not collected else provide user a choice to refresh
            'If the data is already collected.
            strCollectionStatus = GetReportStatus(strReportID, GetFilePath(strDatabaseName), mstrDomainName, mstrHostName)

            If Not blnRefreshData Then
                If strCollectionStatus = "Canceled" Then
                    ' A window handle of 0 means no window, so a canceled run is left as is and
                    ' False is returned without asking.
                    If lngWndHandle <> 0 Then
                        dlgAnswer = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        If dlgAnswer = DialogResult.No Then
                            Exit Function
                        Else
                            blnAutoRefreshDataForBRReport = True
                        End If
                    Else
                        Exit Function
                    End If
                End If
            End If

            ' Stored rows, the status row and enumeration entries are deleted first, so collection
            ' starts from empty tables for this host.
            If blnRefreshData Or blnAutoRefreshDataForBRReport Then
                RefreshData(strReportID, iReportType, GetFilePath(strDatabaseName), mstrDomainName, mstrHostName, strClassNAME)
            Else
                ' Without a refresh, a run that already finished or failed is not repeated, and
                ' False is returned.
                If strCollectionStatus = "Done" Then
                    Exit Function
                ElseIf strCollectionStatus = "Error" Then
                    Exit Function
                End If
            End If
            If strCollectionStatus <> "Done" Or blnRefreshData Then
                ' Removes earlier error rows for this report logged under the host, the local
                ' computer name or the domain, so tblError holds only this run's errors.
                ReportDatabaseUtilities.Zap("tblError", GetFilePath(strDatabaseName), "([Src]=" & Quotes(mstrHostName) & " or [Src] = " & Quotes(Environ("COMPUTERNAME")) & " or [Src] = " & Quotes(mstrDomainName) & ") and [ReportName] =" & Quotes(strReportID))
                'Code to collect the Data
                objReport1 = New MelteRio.Site
                objReport1.ErrorLogFile = GetFilePath("EVRENOErrorLog.Log")
                objReport1.HostName = mstrHostName
                objReport1.TargetHostName = mstrTargetHostName
                objReport1.DomainName = mstrDomainName
                objReport1.ConnectAsUser = mstrConnectAsUser
                objReport1.ConnectAsPassword = mstrConnectAsPassword
                objReport1.AppPath = mstrAppPath
                objReport1.IsFromQuickReport = mblnIsFromQuickReport
                objReport1.QuickReportID = mstrQuickReportID
                objReport1.AppInstallFolderPath = mstrAppInstallDirPath

                ' Only the first table name is passed; GetTableName always returns exactly one
                ' entry.
                objReport1.CollectData(strReportID, iReportType, strReportName, GetFilePath("EVRENOEnum.ark"), GetFilePath(strDatabaseName), varTblNames(0), lngWndHandle, blnRefreshData, IsScheduleMode)
                ' The status is read again so the caller gets the result of this run.
                strCollectionStatus = GetReportStatus(strReportID, GetFilePath(strDatabaseName), mstrDomainName, mstrHostName)
                blnCollect = True
            End If
PROC_EXIT:
            ' True means collection ran without raising an error, not that the status is "Done";
            ' callers check strCollectionStatus for that.
            Collect = blnCollect
            objReport1 = Nothing
            If Not IsNothing(varTblNames) Then
                varTblNames = Nothing
            End If
            Exit Function
PROC_ERR:
            ' The error is logged and False is returned; strCollectionStatus keeps the last value
            ' read.
            Call WriteToLog(Err.Number, Err.Description, strClassNAME, "Collect")
            blnCollect = False
            Resume PROC_EXIT
   End Function

   'Description: This function creates the database and tables if they do not exist.
   'Parameters: *IN strDBName (Name of the database)
   'Return:     *True    - If creation of database is successful.
   '            *False   - If fails to create database.
   'Precondition: none
   Public Function CheckDB(ByVal strDBName As String) As Boolean
      On Error GoTo PROC_ERR

        Dim blnCheckDB As Boolean
        Dim objADODBConn As Object
        objADODBConn = Nothing
        CheckDB = True

        ' Passing the ReadOnly, Hidden and System flags lets Dir also find files with those
        ' attributes; any existing file counts as ready, and its tables are not checked.
        If Len(Trim(Dir(strDBName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System))) <> 0 Then
            Exit Function
        End If

        blnCheckDB = False
        CheckDB = False
        If Not CreateMDB(strDBName) Then
            Exit Function
        End If
        If OpenConnection(objADODBConn, strDBName) Then
            ' Every table starts with the key columns DomainName, HostName and TargetHostName; the
            ' remaining columns must match the names in GetFieldsForReports, because Fields
            ' brackets those names straight into SQL.
            objADODBConn.execute("Create table [tblSiteGeneral] ([DomainName] Text(25), [Domain Name] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Description] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            objADODBConn.execute("Create table [tblSiteLocation] ([DomainName] Text(25), [Domain Name] Text(25), [HostName] Text(255), [TargetHostName] Text(255),  [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Location] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            objADODBConn.execute("Create table [tblSiteObject] ([DomainName] Text(25), [Domain Name] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Object class] Text(100), [Created] Date, [Modified] Date, [Original USN] Text(100), [Current USN] Text(100))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            objADODBConn.execute("Create table [tblSiteSecurity] ([DomainName] Text(25), [Domain Name] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Owner] Text(255), [Name] Text(255), [Type] Text(25), [Permissions] Text(255), [Inherited] Text(6), [Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            objADODBConn.execute("Create table [tblSiteAuditing] ([DomainName] Text(25), [Domain Name] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Owner] Text(255), [Name] Text(255), [Type] Text(25), [Permissions] Text(255), [Inherited] Text(6), [Apply To] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            objADODBConn.execute("Create table [tblSiteGroupPolicy] ([DomainName] Text(25), [Domain Name] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Block Policy Inheritance] Text(6), [Group Policy Object Links] Text(255), [No Override] Text(6), [Disabled] Text(6))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            objADODBConn.execute("Create table [tblSiteDelegatedPerm] ([DomainName] Text(25), [Domain Name] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Owner] Text(255), [Name] Text(255), [Delegated Task] Text(120))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            CreateDefaultTables(objADODBConn)
            blnCheckDB = True
        End If
PROC_EXIT:
        ' The connection is closed on both the success and the error path.
        If Not (objADODBConn Is Nothing) Then
            CloseConnection(objADODBConn)
        End If
        CheckDB = blnCheckDB

        Exit Function
PROC_ERR:
        ' Errors are not logged here; the caller only sees False.
        blnCheckDB = False
        Resume PROC_EXIT

    End Function

    Public Function GetDbName() As String
        Dim DBName As String = ""

        ' The name is looked up from the host and report type on the first call and cached after
        ' that. For example, with AppPath "C:\App" and a name "X.ark", this returns
        ' "C:\App\X.ark".
        If ISEmpty(Trim(mstrRptDBName)) Then
            Call GetReportDatabaseName(mstrHostName, ReportType, strClassNAME, String.Empty, DBName)
            mstrRptDBName = DBName
        End If

        GetDbName = System.IO.Path.Combine(mstrAppPath, mstrRptDBName)
    End Function

    Public Function GetReportIDForBuiltinFilter(strFilterID As String, ByRef strReportIDForFilter As String) As Boolean
        strReportIDForFilter = String.Empty
        GetReportIDForBuiltinFilter = True

        ' Both audit filters map to the auditing tab. An unknown filter returns False with an
        ' empty ID.
        Select Case strFilterID
            Case "SecurityFullControl"
                strReportIDForFilter = "SiteReport4"
            Case "AuditSuccess", "AuditFailure"
                strReportIDForFilter = "SiteReport5"
            Case "ManageGPLinks"
                strReportIDForFilter = "SiteReport7"
            Case Else
                GetReportIDForBuiltinFilter = False
        End Select
    End Function

    'Description: This function is used to form the full path for the
    '             database using application path and databasename
    'Parameters: *IN strDatabaseName (name of the database)
    'Return:     full path of the database
    'Precondition: none
    Private Function GetFilePath(ByRef strDatabaseName As String) As String
        Dim strAppPath As String = AppPath
        ' A backslash is added only when one is missing, so "C:\App" and "C:\App\" with
        ' "EVRENOSite.ark" both give "C:\App\EVRENOSite.ark". An empty AppPath gives
        ' "\EVRENOSite.ark".
        GetFilePath = (strAppPath & IIf(Right$(strAppPath, 1) <> "\", "\", "") & strDatabaseName)
    End Function
    'Description: Reset mstrRptDBName from the passed database file name.
    'Parameters: strDBName
    'Return:     None
    Private Sub SetReportDBName(ByRef strDBName As String)
        mstrRptDBName = strDBName
    End Sub

    Public Sub New()
        mstrRptDBName = String.Empty
        ' Starting as unknown lets the first Collect call set the report type.
        ReportType = ReportTypeEnum.ReportTypeUnknown
    End Sub
End Class
