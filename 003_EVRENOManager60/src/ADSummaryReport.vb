' Prepares an Access report database for Active Directory summary reports, runs one collection
' into it, and builds the SELECT statement used to read a report back. Callers set the host,
' domain, credentials and app path through the properties before calling Collect, which passes
' them to the MelteRio collector and uses domain and host to scope every delete and query. Collect
' first calls CheckDB to create the file and its five summary tables when missing. It then reads
' the report's status row, clears old rows when a refresh is needed, and runs the collector
' against the table chosen by the default property GetTableName. Query combines Fields (from
' GetAllFields) with SQLFrom and SQLWhere, all keyed by the same report IDs as the constants.
Imports System.Windows.Forms
Imports EvrenoReporting
Imports EVRENOManager60.Support.Common

Public Class ADSummaryReport

#Region "Constants"
    ''' <summary>
    ''' Report IDs recognised by GetAllFields and SQLFrom; GetTableName matches the two group IDs as
    ''' literal strings, so renaming one here does not change which table it picks.
    ''' </summary>
    Private Const SUM_Domain As String = "DomainSummary"
    Private Const SUM_OU As String = "OUSummary"
    Private Const SUM_Computer As String = "ComputerSummary"
    Private Const SUM_Group As String = "GroupGeneralSummary"
    Private Const SUM_GroupMember As String = "GroupMembersSummary"
#End Region

#Region " Variables "
    ''' <summary>
    ''' Connection settings supplied through the write-only properties; Collect copies them into the
    ''' collector and uses domain and host to scope status lookups, deletes and queries.
    ''' </summary>
    Private mstrHostName As String
    Private mstrDomain As String
    Private mstrUser As String
    Private mstrPassword As String
    Private mstrAppPath As String
    Private mstrAppInstallFolderPath As String
    Private mReportType As ReportTypeEnum
#End Region

#Region " Properties "
    Public Property AppInstallFolderPath() As String
        Get
            Return mstrAppInstallFolderPath
        End Get
        Set(ByVal strAppInstallFolderPath As String)
            mstrAppInstallFolderPath = strAppInstallFolderPath
        End Set
    End Property

    Public Property AppPath() As String
        Get
            Return mstrAppPath
        End Get
        Set(ByVal strAppPath As String)
            mstrAppPath = strAppPath
            ' This also sets the shared EvrenoConstants.gstrAppPath, so the change affects
            ' everything that reads that value.
            EvrenoConstants.gstrAppPath = strAppPath
        End Set
    End Property

    Public WriteOnly Property HostName() As String
        Set(ByVal strHostName As String)
            mstrHostName = strHostName
        End Set
    End Property

    Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal strPassword As String)
            mstrPassword = strPassword
        End Set
    End Property

    Public WriteOnly Property DomainName() As String
        Set(ByVal strDomain As String)
            mstrDomain = strDomain
        End Set
    End Property

    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal strUser As String)
            mstrUser = strUser
        End Set
    End Property

    ''' <summary>
    ''' Set by Collect to the object-based AD summary type; only readable inside this class.
    ''' </summary>
    Private Property ReportType() As ReportTypeEnum
        Get
            Return mReportType
        End Get
        Set(ByVal value As ReportTypeEnum)
            mReportType = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Holds the database name from the first Collect call; later calls leave it unchanged because
    ''' Collect only sets it while it is empty.
    ''' </summary>
    Private strFullyQualifiedDatabaseName As String

    Private Sub SetFullyQualifiedDatabaseName(ByRef strFullyQualifiedDomainName As String)
        strFullyQualifiedDatabaseName = strFullyQualifiedDomainName
    End Sub

    ''' <summary>
    ''' Returns True when the file already exists, without checking its tables; otherwise it creates
    ''' the file, the five summary tables and the default tables, and returns True only if all of
    ''' that ran without an exception.
    ''' </summary>
    Public Function CheckDB(ByVal strDBName As String) As Boolean
        Dim blnDatabaseReady As Boolean
        Dim adoDBConn As Object = Nothing

        Try
            blnDatabaseReady = True

            ' Dir with these attribute flags returns an empty string when no matching file exists,
            ' which is treated as a missing database.
            If Len(Trim(Dir(strDBName, FileAttribute.Hidden Or FileAttribute.ReadOnly Or FileAttribute.System))) = 0 Then
                blnDatabaseReady = False
                ' If creation fails the function exits, but the Finally block still runs and
                ' returns False because the flag was just cleared.
                If Not ReportDatabaseUtilities.CreateMDB(strDBName) Then Exit Function

                ' If the connection cannot be opened the flag stays False and no tables are
                ' created.
                If ReportDatabaseUtilities.OpenConnection(adoDBConn, strDBName) Then

                    ' Each summary table starts with DomainName and HostName so several domains
                    ' and hosts can share one file; the remaining columns match the names
                    ' GetAllFields lists for the matching report ID.
                    adoDBConn.execute("Create table [" & "tblDomainSummary" &
                                      "] ([DomainName] Text(25), [HostName] Text(255),[Description] Text(255), [Value] Number)",
                                      , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                    adoDBConn.execute("Create table [" & "tblOUSummary" &
                                      "] ([DomainName] Text(25), [HostName] Text(255),[Object Name] Text(255), [Fully qualified domain name of object] Text(255), [Distinguished Name] Text(255), [Total number of members] Number, [Number of User members] Number, [Number of Group members] Number, [Number of OU members] Number, [Number of Computer members] Number, [Number of Contact members] Number)",
                                      , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                    adoDBConn.execute("Create table [" & "tblGroupGeneralSummary" &
                                      "] ([DomainName] Text(25), [HostName] Text(255),[Description] Text(255), [Value] Number)",
                                      , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                    adoDBConn.execute("Create table [" & "tblGroupMembersSummary" &
                                      "] ([DomainName] Text(25), [HostName] Text(255),[Object Name] Text(255), [Fully qualified domain name of object] Text(255),  [Distinguished Name] Text(255), [Total number of members] Number, [Number of User members] Number, [Number of Group members] Number, [Number of Computer members] Number, [Number of Contact members] Number)",
                                      , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                    adoDBConn.execute("Create table [" & "tblComputerSummary" &
                                      "] ([DomainName] Text(25), [HostName] Text(255),[Description] Text(255), [Value] Number)",
                                      , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

                    ' Adds the tables common to every report database before the database is
                    ' marked ready.
                    ReportDatabaseUtilities.CreateDefaultTables(adoDBConn)
                    blnDatabaseReady = True
                End If
            End If

        Catch ex As Exception
            ' Any failure while creating or opening makes CheckDB return False; the connection is
            ' still closed in Finally.
            blnDatabaseReady = False
        Finally
            If Not adoDBConn Is Nothing Then ReportDatabaseUtilities.CloseConnection(adoDBConn)
            CheckDB = blnDatabaseReady
        End Try

    End Function 'CheckDB

    ''' <summary>
    ''' Returns True only when the collector was started, not when it succeeded; the status after
    ''' the run comes back through strCollectionStatus. Returns False without collecting when the
    ''' database cannot be prepared, when data is already Done or Error and no refresh was asked, or
    ''' when a canceled run is not redone.
    ''' </summary>
    Public Function Collect(ByRef strCollectionStatus As String, _
                            ByRef strObjectClassName As String, _
                            ByRef strReportID As String, _
                            ByVal strDatabaseName As String, _
                            ByRef lngWndHandle As Integer, _
                            ByVal blnRefreshData As Boolean, _
                            ByVal IsScheduleMode As Boolean) As Boolean

        On Error GoTo ErrorHandler
        ' Only the first call records the database name; a later call with another name does not
        ' replace it.
        If String.IsNullOrEmpty(strFullyQualifiedDatabaseName) Then
            SetFullyQualifiedDatabaseName(strDatabaseName)
        End If

        ReportType = ReportTypeEnum.ReportTypeObjectBasedADSummary

        ' Leaving here returns False, the function's default value.
        If Not CheckDB(ReportDatabaseUtilities.CurrentPath(strDatabaseName)) Then Exit Function

        Dim blnWasNotCompleted As Boolean
        Dim obj As MelteRio.ADSummaryReport
        Dim strCollectedData() As String
        Dim lngIndex As Short

        Dim blnCollectionStarted As Boolean

        blnWasNotCompleted = False
        blnCollectionStarted = False

        ' Reads the status row for this report, domain and host; the value decides below whether
        ' to skip, redo or clear.
        strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, ReportDatabaseUtilities.CurrentPath(strDatabaseName), mstrDomain, mstrHostName)

        '@@@ Notes previous collection was canceled
        If blnRefreshData = False Then
            ' A canceled run is only redone after user consent: with a window handle the user is
            ' asked, and with a zero handle the call returns without collecting.
            If strCollectionStatus = "Canceled" Then
                If lngWndHandle <> 0 Then
                    Dim lngResult As DialogResult
                    lngResult = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data?",
                                                "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If lngResult = DialogResult.No Then
                        Exit Function
                    End If
                    ' Answering Yes makes the code below clear the partial rows just as a refresh
                    ' would.
                    blnWasNotCompleted = True
                Else
                    Exit Function
                End If
            End If
        End If

        ' Calls the default property GetTableName; the array always has exactly one element, which
        ' stays unset for an unknown class name or group report ID.
        strCollectedData = Me(strObjectClassName, strReportID)

        If blnRefreshData = True Or blnWasNotCompleted = True Then
            For lngIndex = 0 To UBound(strCollectedData)
                ' Deletes only this domain and host's rows from the report table, leaving data for
                ' other targets in the same file.
                Call ReportDatabaseUtilities.Zap(strCollectedData(lngIndex),
                          ReportDatabaseUtilities.CurrentPath(strDatabaseName),
                          "[DomainName] = " & ReportDatabaseUtilities.Quotes(mstrDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHostName))
            Next ' lngIndex
            ' Removes this report's status row so the new run does not start from a Canceled or
            ' Done status.
            Call ReportDatabaseUtilities.Zap("tblStatus", ReportDatabaseUtilities.CurrentPath(strDatabaseName),
                              "[DomainName]=" & ReportDatabaseUtilities.Quotes(mstrDomain) & " And [HostName]=" & ReportDatabaseUtilities.Quotes(mstrHostName) & " And [ReportID]=" & ReportDatabaseUtilities.Quotes(strReportID))
        Else
            '@@@ Notes DATA already collected

            If strCollectionStatus = "Done" Then Exit Function

            '@@@ Notes  Last collection ended with error -
            ' nothing was collected

            If strCollectionStatus = "Error" Then Exit Function
        End If

        '@@@ Notes --------------------------------------

        If strCollectionStatus <> "Done" Or blnRefreshData = True Then
            ' Clears earlier error rows for this report whose source is the target host, this
            ' computer (from the COMPUTERNAME variable) or the domain.
            Call ReportDatabaseUtilities.Zap("tblError", ReportDatabaseUtilities.CurrentPath(strDatabaseName), "([Src]=" & ReportDatabaseUtilities.Quotes(mstrHostName) & " or [Src] = " & ReportDatabaseUtilities.Quotes(Environ("COMPUTERNAME")) & " or [Src] = " & ReportDatabaseUtilities.Quotes(mstrDomain) & ") and [ReportName] =" & ReportDatabaseUtilities.Quotes(strReportID))

            '@@@ Notes Start real collection
            obj = New MelteRio.ADSummaryReport
            obj.ErrorLogFile = ReportDatabaseUtilities.CurrentPath("EVRENOErrorLog.Log")

            obj.HostName = mstrHostName
            obj.DomainName = mstrDomain
            obj.ConnectAsUser = mstrUser
            obj.ConnectAsPassword = mstrPassword
            obj.AppPath = mstrAppPath

            ' The collector writes into the single table from GetTableName and receives the window
            ' handle, refresh flag and schedule mode unchanged.
            Call obj.CollectData(strReportID, strObjectClassName, ReportDatabaseUtilities.CurrentPath(strDatabaseName), strCollectedData(0), lngWndHandle, blnRefreshData, IsScheduleMode)

            ' Status is read again so the caller sees the outcome of this run through the ByRef
            ' argument.
            strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, ReportDatabaseUtilities.CurrentPath(strDatabaseName), mstrDomain, mstrHostName)
            blnCollectionStarted = True
        End If

SafeOut:
        ' The error handler also resumes here, so a failure returns False.
        Collect = blnCollectionStarted
        obj = Nothing
        If Not IsNothing(strCollectedData) Then
            strCollectedData = Nothing
        End If

        Exit Function

ErrorHandler:
        ' Logs the error number and text, tagged with the Collect procedure name, before
        ' returning.
        Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, "User", "Collect")
        blnCollectionStarted = False
        Resume SafeOut
    End Function

    ''' <summary>
    ''' Default property, so Me(className, reportID) in Collect calls it. Maps an object class to
    ''' its table; for Group the report ID picks between the general and member tables, e.g.
    ''' ("Group", "GroupMembersSummary") gives {"tblGroupMembersSummary"}. Unmatched input leaves
    ''' the single element unset.
    ''' </summary>
    Default Public ReadOnly Property GetTableName(ByVal strObjectClassName As String, ByVal strReportID As String) As String()
        Get
            Dim strCollectedData(0) As String
            Select Case strObjectClassName
                Case "Domain"
                    strCollectedData(0) = "tblDomainSummary"
                Case "OrganizationalUnit"
                    strCollectedData(0) = "tblOUSummary"
                Case "Group"
                    Select Case strReportID
                        Case "GroupGeneralSummary"
                            strCollectedData(0) = "tblGroupGeneralSummary"
                        Case "GroupMembersSummary"
                            strCollectedData(0) = "tblGroupMembersSummary"
                    End Select
                Case "ComputerAccount"
                    strCollectedData(0) = "tblComputerSummary"
            End Select

            ' Returns a copy of the local array through the VB6 compatibility helper.
            GetTableName = CType(Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(strCollectedData), System.String())
        End Get
    End Property

    ''' <summary>
    ''' Builds the full SELECT for a report, or an empty string when the report ID has no field list
    ''' or FROM clause. For DomainSummary it yields Select [Description],[Value] From
    ''' tblDomainSummary where [DomainName] = ... and [HostName] = ..., with the quoted domain and
    ''' host.
    ''' </summary>
    ReadOnly Property Query(ByVal strReportID As String) As String
        Get
            Dim strSQL As String = String.Empty

            Dim strFields As String
            Dim sstrFrom As String
            Dim sstrWhere As String

            strFields = Fields(strReportID)
            sstrFrom = SQLFrom(strReportID)
            sstrWhere = SQLWhere(strReportID)

            If Not ReportDatabaseUtilities.ISEmpty(strFields) And Not ReportDatabaseUtilities.ISEmpty(sstrFrom) Then
                ' No spaces are added between the parts: SQLFrom supplies its own leading space
                ' and SQLWhere is empty.
                strSQL = "Select " & strFields & sstrFrom & sstrWhere
            End If

            Query = strSQL
        End Get
    End Property

    ''' <summary>
    ''' Column names for each report ID, in table order and without DomainName and HostName. An
    ''' unknown ID returns an empty string instead of an array, which Fields treats as no columns.
    ''' </summary>
    Public ReadOnly Property GetAllFields(ByVal strReportID As String) As Object
        Get
            Select Case strReportID
                Case SUM_Domain : GetAllFields = New Object(1) {"Description", "Value"}
                Case SUM_OU : GetAllFields = New Object(8) {"Object Name", "Fully qualified domain name of object", "Distinguished Name", "Total number of members", "Number of User members", "Number of Group members", "Number of OU members", "Number of Computer members", "Number of Contact members"}
                Case SUM_Group : GetAllFields = New Object(1) {"Description", "Value"}
                Case SUM_GroupMember : GetAllFields = New Object(7) {"Object Name", "Fully qualified domain name of object", "Distinguished Name", "Total number of members", "Number of User members", "Number of Group members", "Number of Computer members", "Number of Contact members"}
                Case SUM_Computer : GetAllFields = New Object(1) {"Description", "Value"}
                Case Else : GetAllFields = ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Joins the columns as bracketed names separated by commas, e.g. [Description],[Value];
    ''' non-array input gives an empty string.
    ''' </summary>
    ReadOnly Property Fields(ByVal strReportID As String) As String
        Get
            Dim strFieldList As String
            Dim stCnt As Short
            Dim endCnt As Short
            Dim arrFields As Object

            strFieldList = ""

            arrFields = GetAllFields(strReportID)

            If IsArray(arrFields) Then
                endCnt = UBound(arrFields)

                For stCnt = 0 To endCnt
                    strFieldList = strFieldList & "[" & arrFields(stCnt) & "]"
                    ' The comma goes only between names, so the list never ends with one.
                    If stCnt < UBound(arrFields) Then
                        strFieldList = strFieldList & ","
                    End If
                Next
            End If

            Fields = strFieldList
        End Get
    End Property 'Fields

    ''' <summary>
    ''' Picks the table for the report ID and filters it to the current domain and host; the leading
    ''' space lets Query append it directly after the field list. Unknown IDs give an empty string,
    ''' which makes Query return empty.
    ''' </summary>
    Private ReadOnly Property SQLFrom(ByVal strReportID As String) As String
        Get
            Dim strFromSTR As String

            Select Case strReportID
                Case SUM_Domain : strFromSTR = " From tblDomainSummary where [DomainName] = " & ReportDatabaseUtilities.Quotes(mstrDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHostName)
                Case SUM_OU : strFromSTR = " From tblOUSummary where [DomainName] = " & ReportDatabaseUtilities.Quotes(mstrDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHostName)
                Case SUM_Group : strFromSTR = " From tblGroupGeneralSummary where [DomainName] = " & ReportDatabaseUtilities.Quotes(mstrDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHostName)
                Case SUM_GroupMember : strFromSTR = " From tblGroupMembersSummary where [DomainName] = " & ReportDatabaseUtilities.Quotes(mstrDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHostName)
                Case SUM_Computer : strFromSTR = " From tblComputerSummary where [DomainName] = " & ReportDatabaseUtilities.Quotes(mstrDomain) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(mstrHostName)
                Case Else : strFromSTR = ""
            End Select

            SQLFrom = strFromSTR
        End Get
    End Property

    ''' <summary>
    ''' Always returns an empty string; the domain and host filter already sits in SQLFrom.
    ''' </summary>
    Private ReadOnly Property SQLWhere(ByVal strReportID As String) As String
        Get
            Dim strWhereCond As String = String.Empty

            Return strWhereCond
        End Get
    End Property

End Class 'ADSummaryReport
