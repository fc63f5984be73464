Imports EvrenoReporting
Imports EvrenoReporting.ReportDatabaseUtilities
Imports EvrenoReporting.EvrenoConstants

''' <summary>
''' Holds the connection settings and selected objects, prepares the report database, and hands
''' the actual permission collection to MelteRio.PermissionsLoad.
''' </summary>
Public Class PermissionsLoad
#Region "Local Variables"

    Private Const CLASS_NAME As String = "Permissions Load"
    Private m_strConnectAsUserName As String
    Private m_strConnectAsPassword As String
    Private m_strDomain As String
    Private m_strDCName As String
    Private m_strDatabaseName As String
    Private m_strPowerSearchReportID As String
    Private m_blnIsTableFilled As Boolean
    Private m_arrObjects() As String
    Private m_strAppPath As String
    Private m_strAppInstallFolderPath As String

#End Region

#Region "Properties"

    ''' <summary>
    ''' AppInstallFolderPath Property(EVRENO 6.0)
    ''' Returns the application install path on local disk.
    ''' </summary>
    Public Property AppInstallFolderPath() As String
        Get
            Return m_strAppInstallFolderPath
        End Get
        Set(ByVal value As String)
            m_strAppInstallFolderPath = value
        End Set
    End Property

    ''' <summary>
    ''' AppPath Property(EVRENO 6.0)
    ''' Returns the app folder path.
    ''' </summary>
    Public Property AppPath() As String
        Get
            Return m_strAppPath
        End Get
        Set(ByVal value As String)
            m_strAppPath = value
            'To access app path from libraries
            EvrenoConstants.gstrAppPath = value
        End Set
    End Property

    ''' <summary>
    ''' DCName Property (EVRENO 5.0)
    ''' Returns/Sets DC Name.
    ''' </summary>
    Public Property DCName() As String
        Get
            Return m_strDCName
        End Get
        Set(ByVal value As String)
            m_strDCName = value
        End Set
    End Property

    ''' <summary>
    ''' DomainName Property (EVRENO 5.0)
    ''' Returns/Sets Domain Name.
    ''' </summary>
    Public Property DomainName() As String
        Get
            Return m_strDomain
        End Get
        Set(ByVal value As String)
            m_strDomain = value
        End Set
    End Property

    ''' <summary>
    ''' ConnectAsUserName Property (EVRENO 5.0)
    ''' Returns/Sets the UserName property.
    ''' </summary>
    Public Property ConnectAsUserName() As String
        Get
            Return m_strConnectAsUserName
        End Get
        Set(ByVal value As String)
            m_strConnectAsUserName = value
        End Set
    End Property

    ''' <summary>
    ''' ConnectAsPassword Property (EVRENO 5.0)
    ''' Returns/Sets the Password property.
    ''' </summary>
    Public Property ConnectAsPassword() As String
        Get
            Return m_strConnectAsPassword
        End Get
        Set(ByVal value As String)
            m_strConnectAsPassword = value
        End Set
    End Property

    ''' <summary>
    ''' PowerSearchReportID Property (EVRENO 6.0)
    ''' Returns/Sets the Power Search Report ID.
    ''' </summary>
    Public Property PowerSearchReportID() As String
        Get
            Return m_strPowerSearchReportID
        End Get
        Set(ByVal value As String)
            m_strPowerSearchReportID = value
        End Set
    End Property

    ''' <summary>
    ''' ObjectsIncluded Property (EVRENO 8.0)
    ''' Returns/Sets the objects retrieved by Power Search Report.
    ''' </summary>
    Public Property ObjectsIncluded() As String()
        Get
            ' The stored array itself is returned, not a copy, so changes made by the caller
            ' are seen here and by the data component.
            Return m_arrObjects
        End Get
        Set(ByVal value As String())
            m_arrObjects = value
        End Set
    End Property
#End Region

#Region "Methods"

    ''' <summary>
    ''' CheckDBForPermissionLoad Method (EVRENO 5.0)
    ''' Checks whether database is suitable for doing Permissions Load.
    ''' </summary>
    Public Function CheckDBForPermissionLoad(ByVal strDBName As String) As Boolean
        Dim objConn As Object

        objConn = Nothing

        Try
            'Create mdb if doesnot exists
            If CreateMDB(strDBName) = False Then Exit Function

            If OpenConnection(objConn, strDBName) = True Then
                Call CreateDefaultTables(objConn)
                'Create required tables.
                Call CreatePermissionLoadTables(objConn)

                CheckDBForPermissionLoad = True
            End If

        Catch exp As Exception
            WriteToLog(Err.Number, exp.Message, CLASS_NAME, "CheckDBForPermissionLoad")
            CheckDBForPermissionLoad = False
        Finally
            ' Runs on success and on error, so the connection opened above is never left open
            ' by this method.
            If objConn IsNot Nothing Then CloseConnection(objConn)
        End Try
    End Function

    ''' <summary>
    ''' Collect Method (EVRENO 5.0)
    ''' Perform basic checks and calls the main collect function at EVRENO_DataCOM60
    ''' </summary>
    Public Function Collect(ByRef strSelectedPermissionType As String, _
                        ByRef strCollectionStatus As String, _
                        ByRef strReportID As String, _
                        ByVal strDatabaseName As String, _
                        ByRef lngWndHandle As Integer, _
                        ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean, Optional ByRef BckWorker As System.ComponentModel.BackgroundWorker = Nothing) As Boolean

        Dim blnIsTableFilled As Boolean
        Dim blnRepExists As Boolean
        Dim blnIsLoadDone As Boolean = False
        Dim objPermissionsLoad As Object
        Dim strTmpCollectionStatus As String

        Try
            'DATABASE NAME NEED NOT CHECK THE ENCRYPTED PWD SO THAT ONLY NEED THE CURRENT PATH
            m_strDatabaseName = CurrentPath(strDatabaseName)

            ' This returns True whenever the database opened and the permission tables were
            ' created, so the cached-report shortcut below runs only when that setup returned
            ' False.
            blnIsTableFilled = CheckDBForPermissionLoad(m_strDatabaseName)

            blnRepExists = CheckReportExists(strSelectedPermissionType, m_strDatabaseName)

            'If table is empty then only Permissions.arc file is considered for loading data into table. If table contains data then perm load each time as per customer request
            'Rep load for same report type and done earlier
            If Not blnIsTableFilled Then
                strTmpCollectionStatus = GetReportStatus(strReportID, m_strDatabaseName, m_strDomain, m_strDCName)

                ' The collection is skipped and True is returned only when the stored status
                ' is exactly "Done" and the matching table has rows. Otherwise it falls
                ' through to a full collect.
                If strTmpCollectionStatus = "Done" And blnRepExists Then
                    Collect = True
                    Exit Function
                End If
            End If

            ' Late binding: the property names and the Collect signature are only checked at
            ' run time, so a mismatch surfaces as an exception logged below.
            objPermissionsLoad = New MelteRio.PermissionsLoad

            'set properties
            objPermissionsLoad.DomainName = DomainName
            objPermissionsLoad.DCName = DCName
            objPermissionsLoad.ConnectAsUserName = ConnectAsUserName
            objPermissionsLoad.ConnectAsPassword = ConnectAsPassword
            objPermissionsLoad.ObjectsIncluded = ObjectsIncluded 'To hold obects stored in PowerSearchReport table
            objPermissionsLoad.AppPath = CurrentPath()
            objPermissionsLoad.AppInstallFolderPath = CurrentPath()

            ' The data component takes the database name before the report ID, unlike this
            ' method. strCollectionStatus and lngWndHandle are passed on ByRef, so the caller
            ' sees any status the component writes.
            blnIsLoadDone = objPermissionsLoad.Collect(strSelectedPermissionType, strCollectionStatus, m_strDatabaseName, strReportID, lngWndHandle, blnRefreshData, IsScheduleMode, BckWorker)

            ' Releases the late-bound component once its result has been read.
            objPermissionsLoad = Nothing

            Collect = blnIsLoadDone

        Catch exp As Exception
            WriteToLog(Err.Number, exp.Message, CLASS_NAME, "Collect")
            Collect = False
        End Try

    End Function

#Region "Table Creation Routines"

    ''' <summary>
    ''' CreatePermissionLoadTables Method (EVRENO 5.0)
    ''' Creates required temp tables for Groups Load
    ''' </summary>
    Private Sub CreatePermissionLoadTables(ByRef objConn As Object)
        If objConn Is Nothing Then Return
        ' No tables are created and no error is raised.
        If objConn.State = EvrenoConstants.ConnectionState.adStateClosed Then Return

        'Create added objects
        objConn.execute("Create Table [tblExtended-Rights] ([Permission Name] Text(255), [Permission Type] Text(255),[ValidAccesses] Integer, [Object GUID] Text(255),[Applies To] Text(255), [Created] Date, [Modified] Date)", , ExecuteOptions.adExecuteNoRecords)
        objConn.execute("Create Table [tblAdvanced] ([Permission Name] Text(255), [Permission Type] Text(255), [Object GUID] Text(255),[Applies To] Text(255), [Created] Date, [Modified] Date)", , ExecuteOptions.adExecuteNoRecords)
        objConn.execute("Create Table [tblBasicPermissions] ([Permission Name] Text(255), [Permission Type] Text(255),[ValidAccesses] Integer,[Object GUID] Text(255),[Applies To] Text(255), [Created] Date, [Modified] Date)", , ExecuteOptions.adExecuteNoRecords)
    End Sub

#End Region

#End Region

    Private Function CheckReportExists(ByRef strSelectedPermissionType As String, ByRef strDatabaseName As String) As Boolean
        Dim objConn As Object
        Dim objRS As Object
        Dim blnClose As Boolean

        Try
            ' Only these three exact type strings are checked. Any other value returns False
            ' without opening a connection.
            Select Case strSelectedPermissionType
                Case "Extended-Rights"
                    OpenConnection(objConn, strDatabaseName)
                    ' A nonzero State means the connection is open. If objConn is Nothing,
                    ' this late-bound call throws, and the Catch leaves the result False.
                    If objConn.State Then
                        OpenRecordSet(objRS, "Select * from [tblExtended-Rights]", objConn, CursorType.adOpenForwardOnly, RecordsetLockType.adLockReadOnly, CursorLocation.adUseServer)

                        ' Any single row counts as an existing report, whatever its domain or
                        ' report ID.
                        If Not objRS.EOF Then
                            blnClose = True
                            Call CloseRecordset(objRS, blnClose)
                            Call CloseConnection(objConn)

                            CheckReportExists = True
                            Exit Function
                        End If
                    End If
                Case "General Permissions"
                    OpenConnection(objConn, strDatabaseName)
                    If objConn.State Then
                        OpenRecordSet(objRS, "Select * from [tblBasicPermissions]", objConn, CursorType.adOpenForwardOnly, RecordsetLockType.adLockReadOnly, CursorLocation.adUseServer)

                        If Not objRS.EOF Then
                            blnClose = True
                            Call CloseRecordset(objRS, blnClose)
                            Call CloseConnection(objConn)

                            CheckReportExists = True
                            Exit Function
                        End If
                    End If
                Case "Special(Advanced) Permissions"
                    OpenConnection(objConn, strDatabaseName)
                    If objConn.State Then
                        OpenRecordSet(objRS, "Select * from [tblAdvanced]", objConn, CursorType.adOpenForwardOnly, RecordsetLockType.adLockReadOnly, CursorLocation.adUseServer)

                        If Not objRS.EOF Then
                            blnClose = True
                            Call CloseRecordset(objRS, blnClose)
                            Call CloseConnection(objConn)

                            CheckReportExists = True
                            Exit Function
                        End If
                    End If
            End Select

            CheckReportExists = False
        Catch exp As Exception
            WriteToLog(Err.Number, exp.Message, CLASS_NAME, "IsTableFilled")
        Finally
            ' Finally also runs after the Exit Function calls above, so on the found path
            ' CloseRecordset and CloseConnection run a second time and must accept an already
            ' closed or Nothing object.
            blnClose = True
            Call CloseRecordset(objRS, blnClose)
            Call CloseConnection(objConn)
        End Try
    End Function

End Class
