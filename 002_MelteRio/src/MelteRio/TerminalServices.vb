' Searches an Active Directory domain for user accounts and writes one database row per user,
' holding its name, GUID, SID and canonical path, plus its Terminal Services settings when the
' user object exposes that interface. CollectData opens a marquee status dialog and hands it this
' object and the name of GetTerminalServicesReports. That method reports progress through the same
' dialog, so CollectData must create it first, and the write-only properties must be set before
' the run. A cancel click sets a flag that the user loop checks. A run that reaches the end of the
' loop records status D when it finishes or C when cancelled, and any exception records E.
Imports EVRENOManager60
Imports MelteRio.ActiveDirectory


Namespace MelteRio
Public Class TerminalServices

    ''' <summary>
    ''' Passed as the source class name to every WriteToLog and SetErrorInfo call here.
    ''' </summary>
    Private Const THIS_CLASS = "EVRENODataCOM.TerminalServices"
    Private strHostName As String
    Private strDomainName As String
    Private mstrUserName As String
    Private mstrPassword As String
    Private mstrDatabasePath As String
    Private mstrTableName As String
    Private mstrReportName As String
    Private mstrUniqueID As String
    ''' <summary>
    ''' WithEvents lets objStatusUpdater_OnCancelClicked attach through Handles. It stays Nothing
    ''' until CollectData runs.
    ''' </summary>
    Private WithEvents objStatusUpdater As Support.StatusUpdater = Nothing
    ''' <summary>
    ''' Set only by the cancel handler and never reset here, so once it is set every later loop on
    ''' this instance stops at once.
    ''' </summary>
    Private mClosingDlg As Boolean
    ''' <summary>
    ''' Once set, the missing-interface message is not logged again, so it is written at most once
    ''' per instance.
    ''' </summary>
    Private pblnCancelled As Boolean = False
    ''' <summary>
    ''' Must equal the name of GetTerminalServicesReports, because this string is what CollectData
    ''' gives the dialog.
    ''' </summary>
    Private mstrCallBackProcedureName As String = "GetTerminalServicesReports"

    Public WriteOnly Property AppPath() As String
        Set(ByVal value As String)
            ' Writes a shared variable, not an instance field, so every instance sees the value.
            gstrAppPath = value
        End Set
    End Property

    Public WriteOnly Property DatabasePath() As String
        Set(ByVal value As String)
            mstrDatabasePath = value
        End Set
    End Property

    Public WriteOnly Property TableName() As String
        Set(ByVal value As String)
            mstrTableName = value
        End Set
    End Property

    Public WriteOnly Property ReportName() As String
        Set(ByVal value As String)
            mstrReportName = value
        End Set
    End Property

    Public WriteOnly Property UniqueID() As String
        Set(ByVal value As String)
            mstrUniqueID = value
        End Set
    End Property

    ''' <summary>
    ''' The same credentials serve the naming-context lookup, the domain bind and each per-user
    ''' bind.
    ''' </summary>
    Public Sub New(ByVal HostName As String, ByVal DomainName As String, ByVal UserName As String, ByVal Password As String)
        strHostName = HostName
        strDomainName = DomainName
        mstrUserName = UserName
        mstrPassword = Password
    End Sub

    Public Sub CollectData(ByVal IsScheduleMode As Boolean)
        objStatusUpdater = New Support.StatusUpdater
        Dim objStatusUpdaterInfo As New Support.StatusUpdaterInfo
        objStatusUpdaterInfo.DataCollectorObject = Me
        objStatusUpdaterInfo.CallBackProcedureName = mstrCallBackProcedureName
        objStatusUpdaterInfo.StatusUpdaterType = Support.Common.StatusUpdaterTypeEnum.ShowMarqueeOnly
        objStatusUpdaterInfo.IsCancelButtonNeeded = True
        ' In schedule mode the dialog is told to run synchronously.
        objStatusUpdaterInfo.ISSynchronousMode = IsScheduleMode
        objStatusUpdater.StatusUpdaterInfo = objStatusUpdaterInfo
        objStatusUpdater.ShowDialog()
    End Sub

    Public Sub GetTerminalServicesReports()
        Dim objUserEntry As System.DirectoryServices.DirectoryEntry
        Dim objRecordset As Object
        Dim objConnection As Object
        Dim strDomainContainer As String
        Dim strCanonicalName As String
        Dim strTerminalUserName As String
        Dim strUserSIDString As String
        Dim strUserGUIDString As String = Nothing
        Dim varErrorInfo As Object
        Dim objUserSearchResultCollection As System.DirectoryServices.SearchResultCollection
        Dim intTotalCount, intCurrentCount As Integer
        Dim bytUserGUID As Byte()
        Dim TSUSER As TSUSEREXLib.IADsTSUserEx
        Dim objUser As System.DirectoryServices.SearchResult
        Dim objADsUser As Object = Nothing
        Dim varBindError As Object = Nothing

        ' This header text is repeated in every progress update, with the percentage added later.
        Dim msg As String = String.Format("Collecting Terminal Services Reports for '{0}'.", strDomainName.ToUpper)
        ' This call sits outside the Try, so running without CollectData throws here on a Nothing
        ' objStatusUpdater, and no status is recorded.
        objStatusUpdater.ReportProgress(msg, "Please wait ...", 0)
        ' Cancel stays disabled while the directory search runs and is enabled only once results
        ' exist.
        objStatusUpdater.EnableCancelButton(False)

        objUserEntry = Nothing
        objConnection = Nothing
        objRecordset = Nothing

        Try
            strDomainContainer = String.Empty
            varErrorInfo = Nothing

            ' On success strDomainContainer holds the container to bind to. On failure
            ' varErrorInfo may hold a two-element error whose parts go to SetErrorInfo.
            If GetDefaultNamingContext(strHostName, mstrUserName, mstrPassword, strDomainContainer, varErrorInfo) Then
                If OpenDirectoryEntryObject(strDomainContainer, mstrUserName, mstrPassword, System.DirectoryServices.AuthenticationTypes.Secure, objUserEntry) Then
                    objStatusUpdater.ReportProgress(msg, "Enumerating directory structure ...", 0)

                    ' The filter selects objects that are both person-category and user-class,
                    ' across the whole subtree, and fetches only the five listed attributes.
                    objUserSearchResultCollection = SearchTheDirectory(objUserEntry, "(&(objectCategory=person)(objectClass=user))", 1000, TimeSpan.FromMinutes(2), New String() {"name", "objectSID", "objectGUID", "canonicalName", "distinguishedName"}, Nothing, System.DirectoryServices.SearchScope.Subtree, False)


                    objUserEntry.Dispose()
                    ' Clearing the reference keeps the Finally block from disposing the entry a
                    ' second time.
                    objUserEntry = Nothing

                    Using objUserSearchResultCollection
                        ' Using accepts Nothing, so this check still guards the loop when the
                        ' search returns no collection.
                        If Not objUserSearchResultCollection Is Nothing Then
                            intTotalCount = objUserSearchResultCollection.Count

                            objStatusUpdater.EnableCancelButton(True)

                            If OpenConnection(objConnection, mstrDatabasePath) Then
                                ' Where 1=2 opens the table with its columns but no rows, ready
                                ' for AddNew. Doubling ']' keeps a name like Users]X valid as
                                ' [Users]]X].
                                If OpenRecordSet(objRecordset, String.Format("Select * From [{0}] Where 1=2", Replace(mstrTableName, "]", "]]")), objConnection, AdsConstants.CursorType.adOpenDynamic, AdsConstants.LockType.adLockPessimistic, AdsConstants.CursorLocation.adUseServer) Then
                                    intCurrentCount = 0
                                    For Each objUser In objUserSearchResultCollection
                                        ' Checked before each user, so a cancel stops at the next
                                        ' record, and rows already added stay in the table.
                                        If mClosingDlg = True Then
                                            Exit For
                                        End If
                                        intCurrentCount = intCurrentCount + 1
                                        ' Index 0 assumes every result carries name. A missing value
                                        ' throws, and the outer Catch marks the whole run "E".
                                        strTerminalUserName = CStr(CType(objUser.Properties("name")(0), Object))
                                        ' The user's ADSI object, which is NativeObject on Windows, gives
                                        ' objectSID and objectGUID as bytes, as the object reports read them.
                                        ' A failed bind throws, as NativeObject does.
                                        If Not ADsOpenObject(objUser.Path, mstrUserName, mstrPassword, objADsUser, varBindError) Then Throw New System.Runtime.InteropServices.COMException(CStr(varBindError(1)), CInt(varBindError(0)))
                                        GetStringSID(objADsUser.Get("objectSID"), strUserSIDString)

                                        bytUserGUID = objADsUser.Get("objectGUID")


                                        GetStringGUID(bytUserGUID, strUserGUIDString)
                                        ' canonicalName is preferred. When it is absent, the
                                        ' distinguished name is stored in the same column.
                                        If objUser.Properties.Contains("canonicalName") Then
                                            strCanonicalName = objUser.Properties("canonicalName")(0)
                                        Else
                                            strCanonicalName = objUser.Properties("distinguishedName")(0)
                                        End If


                                        'Update the status through progress bar.
                                        objStatusUpdater.ReportProgress(String.Format("{0} ({1} % completed.)", msg, Percentage(intTotalCount, intCurrentCount)), "Processing: " & strTerminalUserName, 0)
                                        ' TryCast yields Nothing when the bound object lacks the
                                        ' Terminal Services interface, and
                                        ' StoreTerminalUserDetails then writes the row without
                                        ' those columns.
                                        TSUSER = TryCast(objADsUser, TSUSEREXLib.IADsTSUserEx)
                                        StoreTerminalUserDetails(TSUSER, objRecordset, strTerminalUserName, strUserGUIDString, strUserSIDString, strCanonicalName)
                                        ' objADsUser is replaced by the next ADsOpenObject call,
                                        ' so only the cast reference is cleared here.
                                        TSUSER = Nothing
                                    Next objUser

                                    CloseRecordset(objRecordset, True)
                                    CloseConnection(objConnection)
                                    If mClosingDlg = False Then
                                        ' D is recorded only when the loop ran to the end without
                                        ' a cancel.
                                        SetReportCollectionStatus(strDomainName, strHostName, mstrUniqueID, mstrReportName, mstrDatabasePath, "D")
                                    Else
                                        SetReportCollectionStatus(strDomainName, strHostName, mstrUniqueID, mstrReportName, mstrDatabasePath, "C")
                                    End If
                                End If
                            End If
                        End If
                    End Using
                End If
            Else
                ' When the lookup fails without error details, nothing is logged and no status is
                ' written.
                If Not varErrorInfo Is Nothing Then
                    'write this information into error log file
                    WriteToLog(Err.Number, "Error occured while retreiving DefaultNamingContext", THIS_CLASS, "GetTerminalServicesReports")
                    SetErrorInfo(mstrDatabasePath, strHostName, strHostName, mstrUniqueID, "Error occured while retreiving DefaultNamingContext", varErrorInfo(0), varErrorInfo(1), THIS_CLASS, "GetTerminalServicesReports")
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, THIS_CLASS, "GetTerminalServicesReports")
            ' Any exception, including a single bad user record, marks the whole run E.
            SetReportCollectionStatus(strDomainName, strHostName, mstrUniqueID, mstrReportName, mstrDatabasePath, "E")
            SetErrorInfo(mstrDatabasePath, strHostName, strHostName, mstrUniqueID, "Error occured.", Err.Number, ex.Message, THIS_CLASS, "GetTerminalServicesReports")
        Finally
            If Not objUserEntry Is Nothing Then objUserEntry.Dispose()

            CloseRecordset(objRecordset, True)
            CloseConnection(objConnection)
            ' Runs on every path, so the dialog closes even after an error or cancel.
            If Not (objStatusUpdater Is Nothing) Then objStatusUpdater.CloseDialog()
        End Try

    End Sub

    ''' <summary>
    ''' Adds one row per call. Identity columns are always filled, and Terminal Services columns
    ''' only when TSUSER is not Nothing.
    ''' </summary>
    Private Sub StoreTerminalUserDetails(ByVal TSUSER As TSUSEREXLib.IADsTSUserEx, _
                                         ByVal objRecordset As Object, _
                                         ByVal strUserNme As String, _
                                         ByVal strGUID As String, _
                                         ByVal strSID As String, _
                                         ByVal strFullyQualifiedDomainName As String)
        Try
            objRecordset.Addnew()
            objRecordset("DomainName") = strDomainName
            objRecordset("HostName") = strHostName
            objRecordset("Object Name") = strUserNme
            objRecordset("Object GUID") = strGUID
            objRecordset("Object SID") = strSID
            objRecordset("Fully qualified domain name of object") = strFullyQualifiedDomainName

            ' Errors reading Terminal Services values are swallowed here, so Update below still
            ' saves the row with whatever columns were already set.
            Try
                If Not TSUSER Is Nothing Then
                    With TSUSER
                        objRecordset("Terminal Services Profile Path") = .TerminalServicesProfilePath
                        objRecordset("Terminal Services Home Directory") = .TerminalServicesHomeDirectory
                        objRecordset("Terminal Services Home Drive") = .TerminalServicesHomeDrive
                        objRecordset("Allow Logon") = .AllowLogon
                        objRecordset("Enable Remote Control") = .EnableRemoteControl
                        objRecordset("Max Disconnection Time") = .MaxDisconnectionTime
                        objRecordset("Max Connection Time") = .MaxConnectionTime
                        objRecordset("Max Idle Time") = .MaxIdleTime
                        objRecordset("Broken Connection Action") = .BrokenConnectionAction
                        objRecordset("Reconnection Action") = .ReconnectionAction
                        objRecordset("Terminal Services Initial Program") = .TerminalServicesInitialProgram
                        objRecordset("Terminal Services Work Directory") = .TerminalServicesWorkDirectory
                        objRecordset("Connect Client Drives At Logon") = .ConnectClientDrivesAtLogon
                        objRecordset("Connect Client Printers At Logon") = .ConnectClientPrintersAtLogon
                        objRecordset("Default To Main Printer") = .DefaultToMainPrinter
                    End With
                Else
                    If pblnCancelled = False Then
                        ' Write entry in log file
                        WriteToLog(0, "Object Not Created - RSAT configuration failed.", THIS_CLASS, "StoreTerminalUserDetails")
                        pblnCancelled = True
                    End If
                End If
            Catch ex As Exception
                '  BLANK EXCEPTION CATCH
            End Try

            ' Failures in AddNew or Update are only logged, so the caller's loop goes on with the
            ' next user.
            objRecordset.Update()

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, THIS_CLASS, "StoreTerminalUserDetails")
        End Try
    End Sub

    Private Sub objStatusUpdater_OnCancelClicked() Handles objStatusUpdater.OnCancelClicked
        ' Only raises the flag; the loop in GetTerminalServicesReports does the stopping.
        mClosingDlg = True
    End Sub

End Class
End Namespace
