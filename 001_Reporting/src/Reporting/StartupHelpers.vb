' Startup and support routines for the reporting application. They check that required COM and
' data-access components can be created, prepare local databases, saved filters and folders, load
' Active Directory domain lists, record default connection contexts and save custom query
' definitions. Almost every routine reports failures through WriteToLog, which appends to an error
' log in the application folder and writes a system-information header when that file does not yet
' exist. The startup checks end the process with End when a component fails, so they must run
' before anything depends on those components. InitializeADEnv creates the global connection and
' report-info managers that AddUserContextInfoOfDomainToConnMGR later uses through
' gobjConnectionMGR.
Option Explicit On
Imports System.IO
Imports EVRENOManager60.Support.Common

Namespace Reporting
Module StartupHelpers

#Region "Structure and variable declarations"

    Public gLicenseTypeValue As EVRENOManager60.Support.Common.LicenseTypeEnum
    ''' <summary>
    ''' Holds the empty string, so log lines written by SaveCustomQuery and SaveCustomQueryDetails
    ''' show nothing before the dash where other routines show "mMain".
    ''' </summary>
    Private mstrMODULENAME As String = ""

#End Region

#Region "Functions"

    ''' <summary>
    ''' Shows the about dialog modally and returns False only when the evaluation state in
    ''' gFennodexEvalType equals the expired value. In every other state it returns True.
    ''' </summary>
    Public Function AskForRegister() As Boolean

        AboutDialog.ShowDialog()
        ' Clears the default form instance, so the next use of My.Forms.AboutDialog builds a fresh
        ' dialog instead of reusing the closed one.
        My.Forms.AboutDialog = Nothing

        AskForRegister = Not (gFennodexEvalType = ReportConstants.FennodexEvalType.FennodexEvalTypeExpired)

    End Function

    ''' <summary>
    ''' Builds the saved-filter database in the application folder. Built-in filters are loaded only
    ''' when CreateSavedFilterDatabase reports that it created the database. Errors are logged and
    ''' otherwise swallowed.
    ''' </summary>
    Private Sub CreateSavedFilters()

        Dim objSFM As SavedFilterManager
        Dim objBSFM As BuiltinFilterLoader

        On Error GoTo ErrRoutine

        objSFM = New SavedFilterManager
        With objSFM
            ' The manager must know the application folder before it is asked to create the
            ' database file inside it.
            .SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, EVRENOManager60.Support.Common.CurrentPath(""))
            If .CreateSavedFilterDatabase(EVRENOManager60.Support.Common.CurrentPath("SavedFilters.src")) Then
                ' The manager reference is dropped before the built-in loader runs, so the loader
                ' works on the new database without this object still holding it.
                objSFM = Nothing
                objBSFM = New BuiltinFilterLoader
                objBSFM.CreateBuiltinFilters()
            End If
        End With

CleanExit:
        objSFM = Nothing
        objBSFM = Nothing
        Exit Sub

ErrRoutine:
        WriteToLog(Err.Number, Err.Description, "mMain", "CreateSavedFilters")
        Resume CleanExit

    End Sub

    ''' <summary>
    ''' Brings an existing SavedFilters.src up to date. InitializeADEnv calls it when the file is
    ''' already present and calls CreateSavedFilters when it is not.
    ''' </summary>
    Private Sub UpgradeSavedFilters()

        Dim objSFM As SavedFilterManager

        On Error GoTo ErrRoutine

        objSFM = New SavedFilterManager
        With objSFM
            .SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, EVRENOManager60.Support.Common.CurrentPath(""))
            .UpgradeSavedFiltersDatabase(EVRENOManager60.Support.Common.CurrentPath("SavedFilters.src"))
        End With

CleanExit:
        objSFM = Nothing
        Exit Sub

ErrRoutine:
        WriteToLog(Err.Number, Err.Description, "mMain", "UpgradeSavedFilters")
        Resume CleanExit

    End Sub

    ''' <summary>
    ''' Runs the local environment setup in order: default databases, saved filters, the global
    ''' managers, then the export and settings folders. Under On Error Resume Next a failing step
    ''' does not stop the later ones.
    ''' </summary>
    Public Sub InitializeADEnv()

        On Error Resume Next

        CreateDefaultADDatabases()

        ' Dir with the ReadOnly, Hidden and System attributes also finds files carrying those
        ' attributes, so an empty result means the filter file really is absent.
        If Len(Dir(EVRENOManager60.Support.Common.CurrentPath("SavedFilters.src"), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then
            frmSplash.SetDescription("Creating Built-in Filters...")
            CreateSavedFilters()
        Else
            UpgradeSavedFilters()
        End If

        ' These globals are assigned here and nowhere else in this module, so
        ' AddUserContextInfoOfDomainToConnMGR expects InitializeADEnv to have run first.
        gobjConnectionMGR = New ConnectionManager
        gobjReportInfoMGR = New ReportInfoManager

        'Create export directory if it does not exists
        frmSplash.SetDescription("Creating export directory")
        If Not Directory.Exists(EVRENOManager60.Support.Common.CurrentPath("Export")) Then
            Directory.CreateDirectory(EVRENOManager60.Support.Common.CurrentPath("Export"))
        End If

        frmSplash.SetDescription("Creating Application settings directory")
        If Not Directory.Exists(EVRENOManager60.Support.Common.ApplicationSettingsPath("")) Then
            Directory.CreateDirectory(EVRENOManager60.Support.Common.ApplicationSettingsPath(""))
        End If

    End Sub

    ''' <summary>
    ''' Asks the late-bound ADInfo component to write the domain list into EVRENOMain.lst. With no
    ''' name, or an empty one, the one-argument call is used. Otherwise the name is upper-cased and
    ''' passed as a second argument.
    ''' </summary>
    Public Sub GetDomainList(Optional ByVal strDomainName As String = "")

        Dim obj As Object

        On Error GoTo ErrRoutine

        obj = CreateObject("EVRENO60Support.ADInfo")
        With obj
            .ErrorLogFileName = CurrentPath("EVRENOErrorLog.Log")
            If System.String.IsNullOrEmpty(strDomainName) Then
                .GetADDomainList(CurrentPath("EVRENOMain.lst"))
            Else
                .GetADDomainList(CurrentPath("EVRENOMain.lst"), UCase$(strDomainName))
            End If
        End With

CleanExit:
        obj = Nothing
        Exit Sub

ErrRoutine:
        WriteToLog(Err.Number, Err.Description, "mMain", "GetDomainList")
        Resume CleanExit

    End Sub

    ''' <summary>
    ''' Rebuilds the domain list from scratch. tblDomains in EVRENOMain.lst is cleared before ADInfo
    ''' writes all domains, and the count it returns is logged.
    ''' </summary>
    Public Sub GetAllDomains()

        Dim lngCount As Integer
        Dim obj As Object

        On Error GoTo ErrRoutine

        ' The empty third argument gives Zap no row condition, unlike the other calls in this
        ' module that limit it by custom query name.
        Zap("tblDomains", CurrentPath("EVRENOMain.lst"), "")

        obj = CreateObject("EVRENO60Support.ADInfo")
        With obj
            .ErrorLogFileName = CurrentPath("EVRENOErrorLog.Log")
            lngCount = .GetAllDomains(CurrentPath("EVRENOMain.lst"))
        End With

        ' The count goes in the error-number slot. For 5 domains the log line reads
        ' "mMain-GetAllDomains", tab, "5", tab, "domains found". For 0 domains the number column
        ' is left out, because WriteToLog omits a zero number.
        WriteToLog(lngCount, "domains found", "mMain", "GetAllDomains")

CleanExit:
        obj = Nothing
        Return

ErrRoutine:
        WriteToLog(Err.Number, Err.Description, "mMain", "GetAllDomains")
        Resume CleanExit

    End Sub

    Public Sub SetDefConnMgrUserContextForDomain(ByVal strDomainName As String, ByVal strDBName As String)

        Dim objCon As Object
        Dim objRS As Object
        Dim strLevelVal As String
        Dim strSQL As String
        Dim strCurrentDomainInContext As String

        objCon = Nothing
        objRS = Nothing
        strLevelVal = CStr(0)
        strCurrentDomainInContext = Environ$("userdomain") & "\" & Environ$("username")

        If OpenConnection(objCon, strDBName) Then
            objRS = CreateObject("ADODB.Recordset")
            'Create the sql string
            strSQL = "Select [Domain Name],[DC Name] from tblDCList A where [DC Type] = 'PDC'  " & _
                "and A.[Domain Name] = " & Quotes(strDomainName) & " and not exists " & _
                "(select [Domain Name] from tblConnDomainMaster B  " & _
                "where A.[Domain Name] = B.[Domain Name])"

            ' A forward-only, read-only server cursor is enough because the rows are read once in
            ' order. The NOT EXISTS clause keeps an existing domain from being inserted twice.
            If OpenRecordSet(objRS, strSQL, objCon, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then

                Do While Not objRS.EOF
                    objCon.Execute("Insert into tblConnDomainMaster ([Domain Name],[DC Name],[DC User Name],[Connect Option]) values(" & Quotes(objRS("Domain Name").value) & "," & Quotes(objRS("DC Name").value) & "," & Quotes(strCurrentDomainInContext) & "," & Quotes(strLevelVal) & ")", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                    objRS.MoveNext()
                Loop

                CloseRecordset(objRS, True)

            End If

            CloseConnection(objCon)

        End If

    End Sub

    ''' <summary>
    ''' Does the same as SetDefConnMgrUserContextForDomain but for every PDC domain not yet in
    ''' tblConnDomainMaster. If the caller passes a non-Nothing varDomainsForWhichContextSet, each
    ''' inserted domain name is appended to it, and the list is then wrapped as a parenthesised,
    ''' comma-separated list.
    ''' </summary>
    Public Sub SetDefConnMgrUserContext(ByRef strDBName As String, Optional ByRef varDomainsForWhichContextSet As Object = Nothing)

        Dim bRequiredContexSet As Boolean
        Dim strLevelVal As String
        Dim objEx As Object
        Dim objCon As Object
        Dim objRS As Object
        Dim strCurrentDomainInContext As String
        Dim strSQL As String

        On Error GoTo ErrRoutine

        objEx = Nothing
        objCon = Nothing
        objRS = Nothing

        ' The optional argument switches on list collection only when the caller supplies
        ' something. With Nothing, no names are gathered.
        bRequiredContexSet = Not IsNothing(varDomainsForWhichContextSet)
        strLevelVal = CStr(0)
        strCurrentDomainInContext = Environ$("userdomain") & "\" & Environ$("username")

        objEx = CreateObject("ADODB.Connection")
        If OpenConnection(objEx, strDBName) Then

            objRS = CreateObject("ADODB.Recordset")
            'Create the sql string
            strSQL = "Select [Domain Name],[DC Name] from tblDCList A where [DC Type] = 'PDC' " & _
                " and not exists " & _
                "(select [Domain Name] from tblConnDomainMaster B  " & _
                "where A.[Domain Name] = B.[Domain Name])"

            If OpenRecordSet(objRS, strSQL, objEx, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then

                ' Inserts go through a second connection to the same database while the
                ' forward-only reader stays open on the first.
                objCon = CreateObject("ADODB.Connection")
                If OpenConnection(objCon, strDBName) Then

                    Do While Not objRS.EOF
                        objCon.Execute("Insert into tblConnDomainMaster ([Domain Name],[DC Name],[DC User Name],[Connect Option]) values(" & Quotes(objRS("Domain Name").value) & "," & Quotes(objRS("DC Name").value) & "," & Quotes(strCurrentDomainInContext) & "," & Quotes(strLevelVal) & ")", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                        If bRequiredContexSet Then
                            ' Each name is appended in the form returned by Quotes, followed by a
                            ' comma. Two domains A and B leave Quotes(A) & "," & Quotes(B) & ",".
                            varDomainsForWhichContextSet = varDomainsForWhichContextSet & Quotes(objRS("Domain Name").value) & ","
                        End If
                        objRS.MoveNext()
                    Loop

                    CloseConnection(objCon)

                End If

                CloseRecordset(objRS, True)

            End If

            CloseConnection(objEx)

        End If

        If bRequiredContexSet Then

            ' A non-zero length counts as True. If nothing was appended to an empty argument, the
            ' text stays as it was and no parentheses are added.
            If Len(Trim$(CStr(varDomainsForWhichContextSet))) Then
                ' Drops the trailing comma and adds parentheses, turning Quotes(A),Quotes(B), into
                ' (Quotes(A),Quotes(B)), ready for use in an IN clause.
                varDomainsForWhichContextSet = "(" & Left$(CStr(varDomainsForWhichContextSet), Len(varDomainsForWhichContextSet) - 1) & ")"
            End If

        End If

CleanExit:
        ' Closes any object still referenced here. This covers the error path, where the closes in
        ' the body were skipped.
        If Not objRS Is Nothing Then CloseRecordset(objRS, True)
        If Not objCon Is Nothing Then CloseConnection(objCon)
        If Not objEx Is Nothing Then CloseConnection(objEx)
        Exit Sub

ErrRoutine:
        WriteToLog(Err.Number, Err.Description, "mMain", "SetDefConnMgrUserContext")
        Resume CleanExit

    End Sub

    ''' <summary>
    ''' Makes sure each of the seven default databases exists through the component's CheckDB. The
    ''' process ends if the component cannot be created.
    ''' </summary>
    Public Sub CreateDefaultADDatabases()

        Dim objADObjectInfo As Object

        On Error Resume Next

        Err.Clear()

        frmSplash.SetDescription("Checking databases....")

        objADObjectInfo = New EVRENOManager60.ADObjectInfoBase

        ' Under Resume Next a failed New leaves the variable Nothing, which is how a missing
        ' component is detected here.
        If objADObjectInfo Is Nothing Then
            MsgBox("The dependency file, EVRENOManager60.dll is missing", MsgBoxStyle.Critical, "EVRENO")
            End
        End If

        With objADObjectInfo

            ' Both paths point at the application folder, and they are set before any CheckDB call
            ' needs them.
            .AppPath = CurrentPath("")
            .AppInstallFolderPath = CurrentPath("")

            'Check for the presence of default database sources
            .CheckDB("Settings")
            .CheckDB("DomainList")
            .CheckDB("ADEnum")
            .CheckDB("TempScheduleInfo")
            .CheckDB("CustomReports")
            .CheckDB("EvalSettings")
            .CheckDB("PermissionsReports")

        End With
        objADObjectInfo = Nothing

    End Sub

    ''' <summary>
    ''' Joins the startup folder and a file name. With IncludeBackSlash, a backslash is inserted
    ''' only when the folder does not already end with one, so "folder" and "folder\" both give
    ''' "folder\name". Without it, the two are joined as they stand.
    ''' </summary>
    Function ProgramFilePath(ByRef AStr_FileName As String, Optional ByVal IncludeBackSlash As Boolean = True) As String

        If IncludeBackSlash Then
            ProgramFilePath = Application.StartupPath & IIf(Not Right$(Application.StartupPath, 1) = "\", "\", "") & AStr_FileName
        Else
            ProgramFilePath = Application.StartupPath & AStr_FileName
        End If

    End Function

    ''' <summary>
    ''' Reorders the arguments into the main overload. The Integer error number widens to Long.
    ''' </summary>
    Public Sub WriteToLog(ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String, ByVal strModuleName As String, ByVal strFunctionName As String, Optional ByVal strHostName As String = "")
        WriteToLog(strModuleName, strFunctionName, strErrorMessage, lngErrorNumber, strHostName)
    End Sub

    ''' <summary>
    ''' Appends one line to the error log, by default the error log file in the application folder.
    ''' The line holds the current time, three spaces, "Module-Function", a tab, then the error
    ''' number and a tab only when the number is non-zero, then the message. Any exception is caught
    ''' and dropped, so logging never raises to the caller.
    ''' </summary>
    Public Sub WriteToLog(ByVal strModuleName As String, ByVal strFunctionName As String, ByVal strErrorMessage As String, Optional ByVal ErrorNumber As Long = 0, Optional ByVal strHostName As String = "", Optional ByVal ErrLogFileName As String = "")

        Dim objStreamWriter As StreamWriter
        Dim objEx As Exception

        If String.IsNullOrEmpty(ErrLogFileName) Then
            ErrLogFileName = CurrentPath("EVRENOErrorLog.Log")
        End If

        Try

            'Check for the presence of the Error Log file
            If Not File.Exists(ErrLogFileName) Then
                'Initialize error log (new file)
                InitializeErrorLog(ErrLogFileName)
            End If

            objStreamWriter = File.AppendText(ErrLogFileName)

            If Not String.IsNullOrEmpty(strHostName) Then
                ' A host name, when given, becomes the first tab-separated field of the message.
                strErrorMessage = strHostName & vbTab & strErrorMessage
            End If

            If ErrorNumber = 0 Then
                objStreamWriter.WriteLine((Now.ToString) & Space(3) & strModuleName & "-" & strFunctionName & vbTab & strErrorMessage)
            Else
                objStreamWriter.WriteLine((Now.ToString) & Space(3) & strModuleName & "-" & strFunctionName & vbTab & ErrorNumber & vbTab & strErrorMessage)
            End If
            objStreamWriter.Flush()
            objStreamWriter.Close()

        Catch objEx

            'Just trap the error and exit the routine

        End Try

    End Sub

    ''' <summary>
    ''' Creates or overwrites the log file with a banner and a system-information block. It uses
    ''' GetOperatingSystemProperties when that succeeds and falls back to Environment.OSVersion when
    ''' it does not.
    ''' </summary>
    Public Sub InitializeErrorLog(ByVal ErrorLogFileName As String)

        Dim strOSNane As String
        Dim strSPName As String
        Dim strLang As String
        Dim objErrorLogFile As StreamWriter

        On Error Resume Next

        'Obtain operating system properties
        strOSNane = ""
        strSPName = ""
        strLang = ""

        objErrorLogFile = New StreamWriter(ErrorLogFileName)
        objErrorLogFile.WriteLine(Space(24) & "ARK for Active Directory (EVRENO) v9.0")
        objErrorLogFile.WriteLine("-----------------------------------------------------------------------------------------------------------")
        objErrorLogFile.WriteLine("Copyright (c) 2006 - 2017 Pelvera Software Systems Private Limited. All Rights Reserved.")
        objErrorLogFile.WriteLine("-----------------------------------------------------------------------------------------------------------")

        If GetOperatingSystemProperties(strOSNane, strSPName, strLang) Then
            'System Information
            objErrorLogFile.WriteLine("System Information:")
            objErrorLogFile.WriteLine("Server Name: " & Environment.MachineName)
            objErrorLogFile.WriteLine("OS: " & strOSNane)
            objErrorLogFile.WriteLine("Service Pack: " & strSPName)
            objErrorLogFile.WriteLine("Language: " & strLang)
            objErrorLogFile.WriteLine("-----------------------------------------------------------------------------------------------------------")
        Else
            'Instead of reading from registry, use .net framework APIS
            objErrorLogFile.WriteLine("System Information:")
            objErrorLogFile.WriteLine("Server Name: " & Environment.MachineName)
            objErrorLogFile.WriteLine("OS & Service Pack: " & Environment.OSVersion.ToString())
            objErrorLogFile.WriteLine("-----------------------------------------------------------------------------------------------------------")
        End If

        objErrorLogFile.Close()

    End Sub

    ''' <summary>
    ''' Startup check of the data-access stack. It removes old database and lock files from the
    ''' application folder, then creates an ADOX catalog, a Jet test database, an ADO connection, a
    ''' table and a row in turn. It shows a message and ends the process at the first step that
    ''' fails.
    ''' </summary>
    Public Sub CheckMDACComponents()

        Dim objCat As Object
        Dim objCon As Object

        On Error Resume Next

        ' *.ldb files are Jet lock files. Together with the *.ark and *.mdb deletions below, this
        ' clears every such file in the application folder on each start.
        Kill(EVRENOManager60.Support.Common.CurrentPath("*.ldb"))
        frmSplash.SetDescription("Removing old information")
        frmSplash.Refresh()

        Kill(EVRENOManager60.Support.Common.CurrentPath("*.ldb"))
        Kill(EVRENOManager60.Support.Common.CurrentPath("*.ark"))
        Kill(EVRENOManager60.Support.Common.CurrentPath("*.mdb"))

        'Test MDAC for integrity
        Err.Clear()

        frmSplash.SetDescription("Checking data access components...")

        'Create a Catalog object, this verifies the presence of MSADOX.dll
        objCat = CreateObject("ADOX.Catalog")
        If Err.Number <> 0 Then
            MsgBox("Unable to create MDAC component." & vbCrLf & vbCrLf & Err.Description & vbCrLf & vbCrLf & _
                    "MSADOX.dll is either missing or not registered properly.", MsgBoxStyle.Critical, "EVRENO")
            End
        End If

        Err.Clear()

        'Create a test database
        If Len(Dir(EVRENOManager60.Support.Common.CurrentPath("test.ark"), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) Then Kill(EVRENOManager60.Support.Common.CurrentPath("test.ark"))
        Err.Clear()
        objCat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source =" & EVRENOManager60.Support.Common.CurrentPath("test.ark"))
        If Err.Number <> 0 Then
            MsgBox("Unable to create test database." & vbCrLf & vbCrLf & Err.Description & vbCrLf & vbCrLf & _
            "MSJetOLEDB40.dll is either missing or not registered properly.", MsgBoxStyle.Critical, "EVRENO")
            Kill(EVRENOManager60.Support.Common.CurrentPath("test.ark"))
            objCat = Nothing
            End
        End If

        objCat = Nothing

        Err.Clear()

        'Create a connection object, this verifies msado15
        objCon = CreateObject("ADODB.Connection")

        If Err.Number <> 0 Then
            MsgBox("Unable to create MDAC component." & vbCrLf & vbCrLf & Err.Description & vbCrLf & vbCrLf & _
            "MSADO15.dll is either missing or not registered properly.", MsgBoxStyle.Critical, "EVRENO")
            End
        End If

        ' Lets the splash screen repaint between the slower steps.
        System.Windows.Forms.Application.DoEvents()

        'Try to open a connection
        Err.Clear()

        'Open the connection
        If Not OpenConnection(objCon, EVRENOManager60.Support.Common.CurrentPath("test.ark")) Then
            MsgBox("Unable to open the test database." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Critical)
            CloseConnection(objCon)
            Kill(EVRENOManager60.Support.Common.CurrentPath("test.ark"))
            End
        End If

        System.Windows.Forms.Application.DoEvents()

        'Create a test table
        Err.Clear()
        ' Uses text, integer, logical and memo columns, which exercises several Jet data types in
        ' one statement.
        objCon.Execute("Create table [test table] ([field one] text(12), [field two] integer, [field three] logical, [field four] Memo)")

        If Err.Number <> 0 Then
            MsgBox("Unable to create table." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Critical)
            CloseConnection(objCon)
            Kill(EVRENOManager60.Support.Common.CurrentPath("test.ark"))
            End
        End If

        System.Windows.Forms.Application.DoEvents()

        'Insert a record
        Err.Clear()
        objCon.Execute("insert into [test table] values ('one', 2, true,'Test')")

        If Err.Number <> 0 Then
            MsgBox("Unable to insert data.", MsgBoxStyle.Critical)
            CloseConnection(objCon)
            Kill(EVRENOManager60.Support.Common.CurrentPath("test.ark"))
            End
        End If

        CloseConnection(objCon)
        ' The test database is deleted once every step has passed, so no test file remains after a
        ' successful check.
        Kill(EVRENOManager60.Support.Common.CurrentPath("test.ark"))

        Err.Clear()

    End Sub

    ''' <summary>
    ''' Tries to create six COM ProgIDs and three library types, collecting a line for each failure.
    ''' On any failure it appends the whole message to the error log and shows it, then returns
    ''' False. It returns True only when every check passed.
    ''' </summary>
    Public Function CheckRequiredDLLs() As Boolean

        Dim lngCtr As Short
        Dim objTest As Object
        Dim strDllsMsg As String

        On Error Resume Next

        'Check presence of Req DLLs
        Dim strTagInfo As String = String.Empty
        Dim blReq As Boolean
        blReq = True

        Dim arrControls() As Object
        'Load the array
        ReDim arrControls(5)
        arrControls(0) = "ADODB.Connection"
        arrControls(1) = "ADODB.Recordset"
        arrControls(2) = "ADOX.Catalog"
        arrControls(3) = "EVRENO60Support.ADInfo"
        arrControls(4) = "ARKADSCHEDULEMGR.JobScheduler"
        arrControls(5) = "VSSADObjSel.ContainerPicker"

        strDllsMsg = "Date: " & CDate(Now) & vbCrLf & "The following dll(s)/ocx(s) are not found/not registered properly" & vbCrLf & vbCrLf
        For lngCtr = 0 To UBound(arrControls)
            Err.Clear()
            objTest = CreateObject(arrControls(lngCtr))
            If Err.Number Then

                blReq = False
                Select Case arrControls(lngCtr)
                    Case "ADODB.Connection", "ADODB.Recordset"
                        ' Connection and Recordset share one library, so the InStr test keeps its
                        ' line from being written twice when both fail.
                        If InStr(strDllsMsg, "MSADO15.dll") = 0 Then
                            strDllsMsg = strDllsMsg & "MSADO15.dll" & " - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
                        End If

                    Case "ADOX.Catalog"

                        strDllsMsg = strDllsMsg & "MSADOX.dll" & " - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf

                    Case Else

                        ' The ProgID is cut after its dot. Example: "EVRENO60Support.ADInfo" gives
                        ' "EVRENO60Support." and then "EVRENO60Support.dll".
                        strDllsMsg = strDllsMsg & Left$(arrControls(lngCtr), InStr(arrControls(lngCtr), ".")) & "dll" & " - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf

                End Select

            End If
            objTest = Nothing
        Next lngCtr

        'check for the presence of DLL's indirectly

        'Check for the presence of EVRENOManager60.dll
        objTest = New EVRENOManager60.OrganizationalUnit
        If objTest Is Nothing Then
            strDllsMsg = strDllsMsg & "EVRENOManager60.dll - Automation Error " & vbCrLf
            blReq = False
        Else
            objTest = Nothing
        End If

        'Check for the presence of EvreVik.dll
        objTest = New EvreVik.RptFilterCriteria
        If objTest Is Nothing Then
            strDllsMsg = strDllsMsg & "EvreVik.dll - Automation Error " & vbCrLf
            blReq = False
        Else
            objTest = Nothing
        End If

        'Check for the presence of MelteRio.dll
        objTest = New MelteRio.OrganizationalUnit
        If objTest Is Nothing Then
            strDllsMsg = strDllsMsg & "MelteRio.dll - Automation Error " & vbCrLf
            blReq = False
        Else
            objTest = Nothing
        End If

        If Len(strTagInfo) > 0 Then
            strDllsMsg = strDllsMsg & strTagInfo & vbCrLf
            blReq = False
        End If

        If blReq = False Then
            'Print in Log File
            Dim intFile As Short
            intFile = FreeFile()
            ' Appends with the classic file functions straight to the log file, so this message is
            ' written without WriteToLog's timestamp line or header creation.
            FileOpen(intFile, CurrentPath("EVRENOErrorLog.Log"), OpenMode.Append)
            PrintLine(intFile, strDllsMsg)
            FileClose(intFile)

            MsgBox(strDllsMsg, MsgBoxStyle.OkOnly, "EVRENO - Error")
        End If

        Return blReq

    End Function

    ''' <summary>
    ''' Looks for each listed file in the Windows System32 folder and returns their full paths, one
    ''' per line, for those not found. It returns an empty string when all are present or when no
    ''' Windows folder can be found.
    ''' </summary>
    Public Function CheckRequiredOCXFiles() As String

        Dim lngCounter As Short
        Dim strPath As String
        Dim strFiles As String
        Dim strFileCheck() As Object

        On Error Resume Next

        strPath = ""
        ReDim strFileCheck(0)
        strFileCheck(0) = "MSHFLXGD.OCX"

        CheckRequiredOCXFiles = String.Empty

        strFiles = String.Empty

        'Retrieve Windows Directory
        If GetSysWinDir(strPath) Then
            strPath = strPath & "\System32\"
        Else
            'Try getting the Windows 7 / VISTA Equv. Reg
            If GetEnvVariable("SystemRoot", strPath) Then
                ' A zero-length result already makes GetEnvVariable return False, so this message
                ' shows only when the value is made entirely of spaces.
                If Len(Trim$(strPath)) = 0 Then
                    MsgBox("Unable to retrieve the Windows Directory for checking existence of Windows System files." & vbCrLf & "ARK may not work properly.", MsgBoxStyle.Information, "ARK - Error")
                    Exit Function
                End If
                strPath = strPath & "\System32\"
            Else
                Exit Function
            End If
        End If

        strFiles = String.Empty

        For lngCounter = 0 To UBound(strFileCheck)
            If Len(Dir(CStr(strPath & strFileCheck(lngCounter)), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then
                strFiles = strFiles & strPath & strFileCheck(lngCounter) & vbCrLf
            End If
        Next lngCounter

        If Len(strFiles) > 0 Then CheckRequiredOCXFiles = strFiles

    End Function

    ''' <summary>
    ''' Fills strPath with the Windows directory reported by the Win32 GetSystemWindowsDirectory
    ''' call, using a 255-character buffer. It returns False and an empty path when the call reports
    ''' length 0 or raises an error.
    ''' </summary>
    Public Function GetSysWinDir(ByRef strPath As String) As Boolean

        Dim lngStringSize As Integer
        Dim strString As Compatibility.VB6.FixedLengthString

        On Error GoTo ErrRoutine

        Dim nLenWinDir As Integer

        strString = New Compatibility.VB6.FixedLengthString(255)

        GetSysWinDir = True

        nLenWinDir = GetSystemWindowsDirectory(strString.Value, 255)

        lngStringSize = nLenWinDir

        If lngStringSize > 0 Then
            ' Replace strips the null characters left in the fixed-length buffer.
            strPath = Replace(strString.Value, Chr(0), "")
        Else
            'Set the msg box in case a exception is caught
            strPath = ""
            GetSysWinDir = False
        End If

CleanExit:
        Exit Function

ErrRoutine:
        WriteToLog(Err.Number, Err.Description, "mMain", "GetSysWinDir")
        GetSysWinDir = False
        GoTo CleanExit

    End Function

    ''' <summary>
    ''' Reads an environment variable through the Win32 GetEnvironmentVariable call into a
    ''' 255-character buffer. A return of 0, which happens when the variable is missing, gives False
    ''' and an empty value.
    ''' </summary>
    Private Function GetEnvVariable(ByVal strEnvVariable As Object, ByRef strValue As String) As Boolean

        Dim lngStringSize As Integer
        Dim strString As Compatibility.VB6.FixedLengthString

        On Error GoTo ErrRoutine

        strString = New Compatibility.VB6.FixedLengthString(255)

        GetEnvVariable = True

        strValue = String.Empty

        lngStringSize = GetEnvironmentVariable(CStr(strEnvVariable), strString.Value, 255)

        If lngStringSize > 0 Then
            strValue = Replace(strString.Value, Chr(0), "")
        Else
            'Set the msg box in case a exception is caught
            strValue = ""
            GetEnvVariable = False
        End If

CleanExit:
        Exit Function

ErrRoutine:
        WriteToLog(Err.Number, Err.Description, "mMain", "GetEnvVariable")
        GetEnvVariable = False
        GoTo CleanExit

    End Function
    ''' <summary>
    ''' Registers a connection for one domain controller in the global connection manager and
    ''' returns its connection id. It returns an empty string if AddConnection refuses it, and
    ''' Nothing, with no work done, if objConMGR is Nothing.
    ''' </summary>
    Function AddUserContextInfoOfDomainToConnMGR(ByRef objConMGR As ConnectionManager, ByVal strDomainName As String, ByVal strDCName As String, ByVal strAccount As String, ByVal strAuthInfo As String, ByVal ConnectOptionVal As ConnectionManager.ConnectionOption, ByVal DCNameInputOptionVal As DomainSelectionInfo.DcNameInputOption) As String

        Dim strConnectionID As String
        Dim strFinalConnectionID As String
        Dim ePropertySet As ConnectionManager.ConnectionProperty
        Dim strPropertyValue As Object
        Dim objEx As ReportPropertyStore
        Dim strDNSName As String
        Dim strCurrentDomainInContext As String

        strDNSName = ""

        If objConMGR Is Nothing Then Exit Function

        ' The starting id is "domain-DC", for example "CORP-DC1", before the manager makes it
        ' unique.
        strConnectionID = strDomainName & "-" & strDCName

        'Get a unique connection id
        gobjConnectionMGR.GetUniqueConnectionID(strConnectionID)

        strCurrentDomainInContext = CStr(Environ$("USERDOMAIN") & "\" & Environ$("USERNAME"))

        'Get a connection info object
        objEx = New ReportPropertyStore

        ePropertySet = ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionID
        strPropertyValue = strConnectionID
        objEx.SetInfo(ePropertySet, strPropertyValue)
        ' Each value is read back from strPropertyValue after SetInfo, so any change SetInfo makes
        ' to its argument reaches the local variable used later.
        strConnectionID = CStr(strPropertyValue)

        ePropertySet = ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName
        strPropertyValue = strDomainName
        objEx.SetInfo(ePropertySet, strPropertyValue)
        strDomainName = CStr(strPropertyValue)

        ePropertySet = ConnectionManager.ConnectionProperty.ConMGRPropertyDCName
        strPropertyValue = strDCName
        objEx.SetInfo(ePropertySet, strPropertyValue)
        strDCName = CStr(strPropertyValue)

        ePropertySet = ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption
        strPropertyValue = ConnectOptionVal
        objEx.SetInfo(ePropertySet, strPropertyValue)
        ConnectOptionVal = CType(strPropertyValue, ConnectionManager.ConnectionOption)

        'Check the connect option
        If ConnectOptionVal = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser Then
            'Get the DNS Domain Name
            strDNSName = GetDNSNameEx(objEx, True)
        ElseIf ConnectOptionVal = ConnectionManager.ConnectionOption.ConMGRConnectionOptionSpecifiedUser Then
            'Set Specified user information
            ePropertySet = ConnectionManager.ConnectionProperty.ConMGRPropertyUserName
            ' User name and password are stored only for the specified-user option, before
            ' GetDNSNameEx is called with False.
            strPropertyValue = strAccount
            objEx.SetInfo(ePropertySet, strPropertyValue)
            strAccount = CStr(strPropertyValue)

            ePropertySet = ConnectionManager.ConnectionProperty.ConMGRPropertyPassword
            strPropertyValue = strAuthInfo
            objEx.SetInfo(ePropertySet, strPropertyValue)
            strAuthInfo = CStr(strPropertyValue)

            'Get the DNS Domain Name
            strDNSName = GetDNSNameEx(objEx, False)
        End If

        'Set the status also
        ePropertySet = ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionStatus
        ' The status is set to connected whatever option was chosen.
        strPropertyValue = ConnectionManager.ConnectionStatus.ConMGRConnectionStatusConnected
        objEx.SetInfo(ePropertySet, strPropertyValue)

        'Set the DNS Domain Name
        If Not String.IsNullOrEmpty(strDNSName) Then
            ePropertySet = ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName
            strPropertyValue = strDNSName
            objEx.SetInfo(ePropertySet, strPropertyValue)
            strDNSName = CStr(strPropertyValue)
        End If

        'Set the DCNameInputOption 
        ePropertySet = ConnectionManager.ConnectionProperty.ConMGRPropertyDCNameInputOption
        strPropertyValue = DCNameInputOptionVal
        objEx.SetInfo(ePropertySet, strPropertyValue)
        DCNameInputOptionVal = CType(strPropertyValue, DomainSelectionInfo.DcNameInputOption)

        If gobjConnectionMGR.AddConnection(objEx) Then
            strFinalConnectionID = strConnectionID
        Else
            strFinalConnectionID = String.Empty
        End If

        objEx = Nothing

        AddUserContextInfoOfDomainToConnMGR = strFinalConnectionID

    End Function

    ''' <summary>
    ''' Prefixes each comma-separated field with the alias, after removing brackets from the alias.
    ''' For example, "a, b" with "[T]" splits into "a" and " b", each is trimmed, and the result is
    ''' "T.a, T.b". An empty input or alias returns "".
    ''' </summary>
    Public Function GetFieldsWithTableAliasName(ByVal strSourceFieldsList As String, ByVal strTableAliasName As String) As String

        Dim arrFieldsList() As String
        Dim i, intUB As Short
        Dim strQualifiedFldList As String = ""

        Try

            If Not String.IsNullOrEmpty(strSourceFieldsList) And Not String.IsNullOrEmpty(strTableAliasName) Then

                strTableAliasName = strTableAliasName.Replace("[", String.Empty)
                strTableAliasName = strTableAliasName.Replace("]", String.Empty)

                arrFieldsList = Split(strSourceFieldsList, ",")

                If Not IsNothing(arrFieldsList) Then

                    intUB = CType(UBound(arrFieldsList), Short)

                    For i = 0 To intUB
                        strQualifiedFldList = strQualifiedFldList & strTableAliasName & "." & arrFieldsList(i).Trim()

                        If i < intUB Then strQualifiedFldList = strQualifiedFldList & ", "

                    Next
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "mMain", "GetFieldsWithTableAliasName")
            strQualifiedFldList = String.Empty
        Finally
            If Not IsNothing(arrFieldsList) Then
                arrFieldsList = Nothing
            End If
            GetFieldsWithTableAliasName = strQualifiedFldList
        End Try

    End Function

    ''' <summary>
    ''' Puts the alias before each bracketed name in a condition. Splitting "[Name] = 'x' and [Age]
    ''' &gt; 3" on "[" gives "", "Name] = 'x' and " and "Age] &gt; 3". Pieces containing "]" become
    ''' "T.[" &amp; piece, so the result is "T.[Name] = 'x' and T.[Age] &gt; 3".
    ''' </summary>
    Public Function GetSQLConditionsWithTableAliasName(ByVal strSourceConditionsList As String, ByVal strTableAliasName As String) As String

        Dim arrConditionsList() As String
        Dim i, intUB As Short
        Dim strQualifiedConditionsList As String = String.Empty

        Try

            If Not String.IsNullOrEmpty(strSourceConditionsList) And Not String.IsNullOrEmpty(strTableAliasName) Then

                strTableAliasName = strTableAliasName.Replace("[", String.Empty)
                strTableAliasName = strTableAliasName.Replace("]", String.Empty)

                arrConditionsList = Split(strSourceConditionsList, "[")

                If Not IsNothing(arrConditionsList) Then

                    intUB = CType(UBound(arrConditionsList), Short)

                    For i = 0 To intUB

                        ' A piece without "]", such as the text before the first bracket, is kept
                        ' as it is and gets no alias.
                        If arrConditionsList(i).Contains("]") Then
                            arrConditionsList(i) = strTableAliasName & ".[" & arrConditionsList(i)
                        End If

                        strQualifiedConditionsList = strQualifiedConditionsList & arrConditionsList(i)
                    Next
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "mMain", "GetSQLConditionsWithTableAliasName")
            strQualifiedConditionsList = String.Empty
        Finally
            If Not IsNothing(arrConditionsList) Then
                arrConditionsList = Nothing
            End If
            GetSQLConditionsWithTableAliasName = strQualifiedConditionsList
        End Try

    End Function

    ''' <summary>
    ''' Replaces the main row of a named custom query in the given database. Old rows with that name
    ''' are deleted, then one row is added as a quick-report query with Obsolete set to False. It
    ''' returns True only after the new row is updated, and requires a non-blank name and object
    ''' name.
    ''' </summary>
    Public Function SaveCustomQuery(ByVal strReportName As String, ByVal strReportDesc As String, ByVal strADObjectName As String, ByVal strVersion As String, ByVal strDatabaseName As String) As Boolean

        Dim objCon As Object
        Dim objRS As Object
        Dim strSQL As String

        On Error GoTo ErrRoutine

        SaveCustomQuery = False

        objCon = Nothing
        objRS = Nothing

        strSQL = String.Empty

        If Not String.IsNullOrEmpty(Trim(strReportName)) And Not String.IsNullOrEmpty(Trim(strADObjectName)) Then

            'Clean the existing entries of this query
            Zap("[tblCustomQueryMain]", strDatabaseName, "[Custom Query Name] = " & Quotes(strReportName))

            If OpenConnection(objCon, strDatabaseName) Then

                ' WHERE 1=2 returns no rows, which gives an empty updatable recordset for AddNew
                ' without reading existing data.
                If OpenRecordSet(objRS, "SELECT * FROM [tblCustomQueryMain] WHERE 1=2", objCon, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) Then

                    objRS.AddNew()
                    objRS("Custom Query Name") = strReportName
                    objRS("Description") = strReportDesc
                    objRS("Object Name") = strADObjectName
                    objRS("Custom Query Type") = ReportConstants.ReportListFilter.ListForObjectQuickReports
                    objRS("Version") = strVersion
                    objRS("Obsolete") = False
                    objRS.Update()
                    SaveCustomQuery = True
                    CloseRecordset(objRS, True)
                End If
                CloseConnection(objCon)
            End If
        End If

CleanExit:
        If Not objRS Is Nothing Then CloseRecordset(objRS, True)
        If Not objCon Is Nothing Then CloseConnection(objCon)
        Exit Function

ErrRoutine:
        SaveCustomQuery = False
        WriteToLog(Err.Number, Err.Description, mstrMODULENAME, "SaveCustomReport")
        Resume CleanExit

    End Function

    ''' <summary>
    ''' Replaces any saved details of the same name in EVRENOSettings.src: old detail and field-list
    ''' rows are deleted, then one detail row per matched ListView item and one summary row are
    ''' written. Under On Error Resume Next, ErrRoutine is never entered.
    ''' </summary>
    Public Function SaveCustomQueryDetails(ByVal strReportName As String, ByVal strLDAPQuery As String, ByVal strScope As String, ByVal strOneLevel As String, ByVal strDomainName As String, ByVal strDcName As String, ByVal strManualQuery As String, ByVal strDescription As String, ByVal strADObjectName As String, ByVal strADObjectDisplayName As String, ByRef objSelectedFieldsList As System.Windows.Forms.ListView, ByRef colFieldsInfo As Collection) As Boolean

        Dim blnDetailsSaved As Boolean

        On Error Resume Next

        Dim i As Short
        Dim objCon As Object
        Dim objRS As Object
        Dim objFieldInfo As ObjectSelectionInfo

        Dim strKey As String
        Dim strFldNames As String
        Dim strFldList As String
        Dim strCon As String
        Dim blnResult As Boolean

        objRS = Nothing
        objCon = Nothing

        strFldNames = String.Empty
        strFldList = String.Empty
        strCon = String.Empty

        blnResult = False

        ' Both the ListView and the field collection must be present. Otherwise nothing is deleted
        ' and the result is False.
        If Not colFieldsInfo Is Nothing And Not objSelectedFieldsList Is Nothing Then

            If Not String.IsNullOrEmpty(Trim(strReportName)) And Not String.IsNullOrEmpty(Trim(strADObjectName)) Then

                'Clean the existing entries of this query
                Zap("[tblCustomQueryDetails]", CurrentPath("EVRENOSettings.src"), "[Custom Query Name] = " & Quotes(strReportName))
                Zap("[tblCustomQueryFieldsList]", CurrentPath("EVRENOSettings.src"), "[Custom Query Name] = " & Quotes(strReportName))

                If OpenConnection(objCon, CurrentPath("EVRENOSettings.src")) Then

                    If OpenRecordSet(objRS, "SELECT * FROM [tblCustomQueryDetails] WHERE 1=2", objCon, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) Then

                        For i = 0 To objSelectedFieldsList.Items.Count - 1

                            ' Collection keys are looked up in lower case, so the item text is
                            ' lower-cased to match.
                            strKey = LCase$(objSelectedFieldsList.Items(CInt(i)).Text)

                            Err.Clear()

                            ' Indexing a Collection with an unknown key raises an error.
                            ' Err.Number then skips that item, so unmatched items get no detail
                            ' row and no field in the list.
                            objFieldInfo = CType(colFieldsInfo(strKey), ObjectSelectionInfo)

                            If Err.Number = 0 Then
                                objRS.AddNew()
                                objRS("Custom Query Name") = strReportName
                                objRS("Object Name") = strADObjectName
                                objRS("Tab Name") = objFieldInfo.TabName
                                objRS("Tab ID") = objFieldInfo.TabID
                                objRS("Tab Table Name") = objFieldInfo.TableName
                                objRS("Field Name") = objFieldInfo.FieldName
                                ' Sno is the item's ListView position, so a skipped item leaves a
                                ' gap in the numbering.
                                objRS("Sno") = i
                                objRS.Update()

                                ' The table of the first matched field supplies the DomainName and
                                ' HostName columns. With table T and fields Name then Mail, the
                                ' list becomes "T.[DomainName], T.[HostName], T.[Name], T.[Mail]".
                                If String.IsNullOrEmpty(strCon) Then

                                    strCon = objFieldInfo.TableName
                                    strFldNames = strCon & ".[DomainName]"
                                    ' IIf adds the ", " separator only when the list already has
                                    ' content.
                                    strFldList = strFldList & IIf(String.IsNullOrEmpty(strFldList), strFldNames, ", " & strFldNames)

                                    strFldNames = strCon & ".[HostName]"
                                    strFldList = strFldList & IIf(String.IsNullOrEmpty(strFldList), strFldNames, ", " & strFldNames)

                                End If

                                strFldNames = objFieldInfo.TableName & ".[" & objFieldInfo.FieldName & "]"
                                strFldList = strFldList & IIf(String.IsNullOrEmpty(strFldList), strFldNames, ", " & strFldNames)

                            End If

                        Next

                        CloseRecordset(objRS, True)

                        ' The flag is set even when no item matched, so a summary row is still
                        ' written with an empty field list.
                        blnDetailsSaved = True

                    End If

                    If blnDetailsSaved Then

                        If OpenRecordSet(objRS, "SELECT * FROM [tblCustomQueryFieldsList] WHERE 1=2", objCon, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) Then

                            objRS.AddNew()
                            objRS("Custom Query Name") = strReportName
                            objRS("Object Name") = strADObjectName
                            objRS("Object Display Name") = strADObjectDisplayName
                            objRS("LDAP Query") = strLDAPQuery
                            objRS("Fields-list") = strFldList
                            objRS("User Query") = strManualQuery
                            objRS("Domain Name") = strDomainName
                            objRS("Host Name") = strDcName
                            objRS("Scope") = strScope
                            objRS("One level") = strOneLevel
                            objRS("Description") = strDescription
                            objRS.Update()

                            ' The result is True only after the summary row is written, not when
                            ' only detail rows were saved.
                            blnResult = True

                        End If
                    End If

                    CloseConnection(objCon)

                End If
            End If
        End If

CleanExit:
        If Not objRS Is Nothing Then CloseRecordset(objRS, True)
        If Not objCon Is Nothing Then CloseConnection(objCon)

        SaveCustomQueryDetails = blnResult

        Exit Function

ErrRoutine:
        blnResult = False
        WriteToLog(Err.Number, Err.Description, mstrMODULENAME, "SaveCustomReportDetails")
        Resume CleanExit

    End Function

#End Region

End Module
End Namespace
