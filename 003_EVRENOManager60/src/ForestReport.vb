' Exposes report metadata and data collection for a set of directory object classes, handing every
' call to a worker object that CreateObjectOfStructureType picks from the class name passed in.
' Callers first set the path, host, domain and credential properties, since these are copied into
' the worker or collector at each call. The metadata properties each create a new worker, read one
' value from it, and on error log it and return an empty string or Nothing. Collect reads the
' report's stored status from the database file under AppPath and decides whether to skip, refresh
' or collect. It then runs a MelteRio.ForestReport collector and reads the status back.
Option Explicit On
Imports System.Windows.Forms
Imports EvrenoReporting

<System.Runtime.InteropServices.ProgId("ForestReport_NET.ForestReport")> Public Class ForestReport
    Inherits System.Object

    ''' <summary>
    ''' Passed as the module name to every WriteToLog call, so log entries from this class can be
    ''' told apart.
    ''' </summary>
    Const gcModName As String = "ForestReport"
    Dim gstrAppPath As String
    Dim gstrAppUserUID As String
    ''' <summary>
    ''' Domain, host and target host are copied onto the worker in DefaultQuery, From and Query and
    ''' onto the collector in Collect; domain and host also select which status and error rows
    ''' Collect reads and clears.
    ''' </summary>
    Dim mstrDomainName As String
    ''' <summary>
    ''' Write-only, and read only in Collect, where it is handed to the collector together with
    ''' gstrAppUserUID.
    ''' </summary>
    Dim gstrAppUserPassword As String
    Dim mstrHostName As String
    Dim gstrAppUserDomain As String
    Dim mstrTargetHostName As String
    ''' <summary>
    ''' Copied onto the worker in Collect before the database check.
    ''' </summary>
    Dim mstrAppInstallFolderPath As String

    ''' <summary>
    ''' Gets or sets Remote Application Install Folder Path
    ''' </summary>
    Public Property AppInstallFolderPath() As String
        Get
            AppInstallFolderPath = mstrAppInstallFolderPath
        End Get
        Set(ByVal strAppInstallFolderPath As String)
            mstrAppInstallFolderPath = strAppInstallFolderPath
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets Target Host Name
    ''' </summary>
    Public Property TargetHostName() As String
        Get
            TargetHostName = mstrTargetHostName
        End Get
        Set(ByVal strTargetHostName As String)
            mstrTargetHostName = strTargetHostName
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets Remote Application Path
    ''' </summary>
    Public Property AppPath() As String
        Get
            AppPath = gstrAppPath
        End Get
        Set(ByVal strAppPath As String)
            gstrAppPath = strAppPath
            ' The path is also copied into EvrenoConstants.gstrAppPath, so code that reads that
            ' shared value sees the path last set here.
            EvrenoConstants.gstrAppPath = strAppPath
        End Set
    End Property
    ''' <summary>
    ''' Sets User Password
    ''' </summary>
    Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal strConnectAsPassword As String)
            gstrAppUserPassword = strConnectAsPassword
        End Set
    End Property
    ''' <summary>
    ''' Sets Domain Name
    ''' </summary>
    Public WriteOnly Property DomainName() As String
        Set(ByVal strDomainName As String)
            mstrDomainName = strDomainName
        End Set
    End Property
    ''' <summary>
    ''' Sets User Name
    ''' </summary>
    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal strConnectAsUser As String)
            gstrAppUserUID = strConnectAsUser
        End Set
    End Property
    ''' <summary>
    ''' Sets Host Name
    ''' </summary>
    Public WriteOnly Property HostName() As String
        Set(ByVal strHostName As String)
            mstrHostName = strHostName
        End Set
    End Property
    ''' <summary>
    ''' Returns the tab names of the report
    ''' </summary>
    Default Public ReadOnly Property GetTabNames(ByVal ListOption As Short, ByVal strObjectClassName As String) As String()
        Get
            ' Because this is the Default property, indexing an instance with (ListOption,
            ' className) calls it; the worker is late-bound, so a class without GetTabNames raises
            ' an error that is logged here.
            Dim vTabNames As Object
            Dim objCls As Object = Nothing
            On Error GoTo ErrorHandler
            CreateObjectOfStructureType(strObjectClassName, objCls)
            If Not objCls Is Nothing Then
                vTabNames = objCls.GetTabNames(ListOption)
            End If
ExitProcedure:
            ' If the class name is unknown or the call fails, vTabNames is never assigned and the
            ' converted result is Nothing.
            GetTabNames = CType(vTabNames, String())
            objCls = Nothing
            Exit Property
ErrorHandler:
            ' The same pattern runs in every property here: the error is logged, then Resume jumps
            ' to ExitProcedure so the caller gets whatever value was set before the failure.
            Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, gcModName, "GetTabNames")
            Resume ExitProcedure
        End Get
    End Property

    ' property returns the default query
    Public ReadOnly Property DefaultQuery(ByVal strReportID As String, _
   ByVal iReportType As Short, ByVal strObjectClassName As String) As String
        Get
            Dim objCls As Object = Nothing
            Dim strDefaultQuery As String = ""
            On Error GoTo ErrorHandler

            DefaultQuery = String.Empty
            CreateObjectOfStructureType(strObjectClassName, objCls)
            If Not objCls Is Nothing Then
                ' The query text may depend on domain and hosts, so these must be set on the class
                ' before DefaultQuery is read.
                objCls.DomainName = mstrDomainName
                objCls.HostName = mstrHostName
                objCls.TargetHostName = mstrTargetHostName
                strDefaultQuery = objCls.DefaultQuery(strReportID, iReportType)
            End If
ExitProcedure:
            DefaultQuery = strDefaultQuery
            objCls = Nothing
            Exit Property

ErrorHandler:
            Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description _
                         , gcModName, "DefaultQuery")
            Resume ExitProcedure

        End Get
    End Property

    Public ReadOnly Property GetAllFields(ByVal strReportID As String _
   , ByVal iReportType As Short, ByVal strObjectClassName As String) As Object
        Get
            Dim objCls As Object = Nothing
            Dim objColl As Object = Nothing
            On Error GoTo ErrorHandler

            CreateObjectOfStructureType(strObjectClassName, objCls)
            If Not objCls Is Nothing Then
                ' The result is passed through untyped; Fields relies on it being an array it can
                ' index with UBound.
                objColl = objCls.GetAllFields(strReportID, iReportType)
            End If
ExitProcedure:

            GetAllFields = objColl
            objCls = Nothing
            Exit Property

ErrorHandler:
            Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description _
                         , gcModName, "GetAllFields")
            Resume ExitProcedure

        End Get
    End Property

    Public ReadOnly Property Fields(ByVal strReportID As String, ByVal iReportType As Short _
      , ByVal strObjectClassName As String) As String
        Get
            Dim l As Short
            Dim strFields As String = ""
            Dim varColl As Object
            ' A failure inside GetAllFields is logged there and shows up here as Nothing, so this
            ' property returns an empty string rather than raising.
            varColl = GetAllFields(strReportID, iReportType, strObjectClassName)

            If IsNothing(varColl) = False Then
                Dim i As Short
                i = UBound(varColl)

                For l = 0 To i

                    ' Each field is wrapped in brackets and joined with commas, e.g. fields Name
                    ' and Path give "[Name],[Path]", with no comma after the last one.
                    strFields = strFields & "[" & varColl(l) & "]"

                    If l < UBound(varColl) Then strFields = strFields & ","
                Next
            End If
            Fields = strFields
        End Get
    End Property

    ' property for the From clause
    Private ReadOnly Property From(ByVal strTableName As String, ByVal iCollectionType As Short _
      , ByVal strObjectClassName As String) As String
        Get
            Dim objCls As Object = Nothing
            Dim strFrom As String = ""
            On Error GoTo ErrorHandler
            CreateObjectOfStructureType(strObjectClassName, objCls)
            If objCls Is Nothing = False Then
                ' Like DefaultQuery and Query, the worker gets the domain and host context before
                ' it builds the clause; OrderBy and GetTableName skip this step.
                objCls.DomainName = mstrDomainName
                objCls.HostName = mstrHostName
                objCls.TargetHostName = mstrTargetHostName
                strFrom = objCls.From(strTableName, iCollectionType)
            End If

ExitProcedure:
            From = strFrom
            objCls = Nothing
            Exit Property


ErrorHandler:
            Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description _
                         , gcModName, "From")
            Resume ExitProcedure

        End Get
    End Property

    Private ReadOnly Property OrderBy(ByVal strFields As String, ByVal strObjectClassName As String) As String
        Get
            Dim objCls As Object
            Dim strOrderBy As String = ""
            On Error GoTo ErrorHandler
            OrderBy = ""
            objCls = Nothing
            CreateObjectOfStructureType(strObjectClassName, objCls)
            If objCls Is Nothing = False Then

                'call the object class module's OrderBy clause
                strOrderBy = objCls.OrderBy(strFields)
            End If

ExitProcedure:
            OrderBy = strOrderBy
            objCls = Nothing
            Exit Property

ErrorHandler:
            Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description _
                            , gcModName, "OrderBy")
            Resume ExitProcedure
        End Get
    End Property

    ' property to retrieve the query
    Public ReadOnly Property Query(ByVal strReportID As String, _
          ByVal iReportType As Short, ByVal strObjectClassName As String) As String
        Get
            Dim objCls As Object = Nothing
            Dim strQuery As String = ""
            On Error GoTo ErrorHandler
            Query = String.Empty
            CreateObjectOfStructureType(strObjectClassName, objCls)
            If Not objCls Is Nothing Then
                ' Host, target host and domain must be set on the worker before Query is called,
                ' since it reads them.
                objCls.HostName = mstrHostName
                objCls.TargetHostName = mstrTargetHostName
                objCls.DomainName = mstrDomainName
                strQuery = objCls.Query(strReportID, iReportType)
            End If
ExitProcedure:
            objCls = Nothing
            Query = strQuery
            Exit Property

ErrorHandler:
            Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description _
                         , gcModName, "Query")
            Resume ExitProcedure

        End Get
    End Property

    ' property to retrieve the table names of the report
    Public ReadOnly Property GetTableName(ByVal strReportID As String, ByVal strObjectClassName As String) As String()
        Get
            Dim objCls As Object = Nothing
            Dim strTableName As Object = Nothing
            On Error GoTo ErrorHandler

            ' Stays Nothing when the class name is unknown, because strTableName is then never
            ' assigned.
            GetTableName = Nothing
            CreateObjectOfStructureType(strObjectClassName, objCls)
            If Not objCls Is Nothing Then
                strTableName = objCls.GetTableName(strReportID)
            End If
ExitProcedure:
            GetTableName = CType(strTableName, String())
            objCls = Nothing
            Exit Property

ErrorHandler:
            Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description _
                         , gcModName, "GetTableName")
            Resume ExitProcedure
        End Get

    End Property

    ' function to call the collector object's collect method
    ' the function returns boolean true if the control
    ' reaches the dll call section
    Public Function Collect(ByRef strCollectionStatus As String, ByVal strADObjectClassName As String _
      , ByVal strReportID As String, ByVal iReportType As Short, ByVal strDatabaseName As String _
       , ByVal lngWndHandle As Integer, ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean) As Boolean

        Dim objCls As Object = Nothing
        Dim objQueryCollect As MelteRio.ForestReport
        Dim vTableNames() As String

        Dim blnAllCollected As Boolean
        Dim blnModified As Boolean
        Dim blnCollect As Boolean
        Dim dr As System.Windows.Forms.DialogResult
        Dim strQuery As Object
        On Error GoTo ErrorHandler

        ' This value is returned through the ByRef argument if the database file is not found and
        ' the status is never read.
        strCollectionStatus = "Not collected"
        vTableNames = Nothing
        blnCollect = False
        blnAllCollected = False
        blnModified = False

        ' An unknown class leaves objCls Nothing, so strQuery and vTableNames stay Nothing;
        ' indexing vTableNames later raises, and the handler logs the error and returns False.
        CreateObjectOfStructureType(strADObjectClassName, objCls)
        If Not objCls Is Nothing Then
            objCls.AppPath = AppPath
            objCls.AppInstallFolderPath = AppInstallFolderPath
            ' strQuery holds the filter class name for the report, not query text; it is passed on
            ' to RefreshData and CollectData.
            strQuery = objCls.GetFilterClassName(strReportID)
            vTableNames = objCls.GetTableName(strReportID)
            ' If the database check fails, the method returns False with the status still "Not
            ' collected".
            If Not objCls.CheckDB(CreateAppFileName(strDatabaseName)) Then
                objCls = Nothing
                Exit Function
            End If
        End If

        ' Dir with these attributes also matches read-only, hidden, system or archive files, so
        ' the test passes whenever the database file exists.
        If Len(Dir(CreateAppFileName(strDatabaseName), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Archive)) Then
            strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, CreateAppFileName(strDatabaseName), mstrDomainName, mstrHostName)
        End If

        ' A canceled earlier run needs a decision: with a window handle the user is asked, and
        ' without one (no UI) the method returns False without collecting.
        If blnRefreshData = False Then
            If strCollectionStatus = "Canceled" Then
                If lngWndHandle Then
                    dr = MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If dr = DialogResult.No Then
                        objCls = Nothing
                        Exit Function
                    Else
                        ' Answering Yes is handled like an explicit refresh request in the next
                        ' block.
                        blnModified = True
                    End If
                Else
                    Exit Function
                End If
            End If
        End If
        ' A refresh clears the report's previous data through the worker before collecting again.
        If blnRefreshData = True Or blnModified = True Then
            If Not objCls Is Nothing Then

                objCls.RefreshData(strReportID, iReportType, CreateAppFileName(strDatabaseName), mstrDomainName, mstrHostName, strQuery)
            End If
        Else
            ' Without a refresh, a report already marked Done or Error is left as it is and the
            ' method returns False.
            If strCollectionStatus = "Done" Then
                Exit Function
            ElseIf strCollectionStatus = "Error" Then
                Exit Function
            End If
        End If

        If strCollectionStatus <> "Done" Or blnRefreshData = True Then
            If Len(Dir(CreateAppFileName(strDatabaseName), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Archive)) Then
                ' Removes earlier error rows for this report whose source is the host, the local
                ' computer name or the domain, so only the new run's errors remain.
                ReportDatabaseUtilities.Zap("tblError", CreateAppFileName(strDatabaseName), _
                 "([Src]=" & ReportDatabaseUtilities.Quotes(mstrHostName) & " or [Src] = " & ReportDatabaseUtilities.Quotes(Environ("COMPUTERNAME")) _
                 & " or [Src] = " & ReportDatabaseUtilities.Quotes(mstrDomainName) & ") and [ReportName] =" & ReportDatabaseUtilities.Quotes(strReportID))
            End If

            objCls = Nothing
            ' The worker is released first; collection itself goes through a new collector object
            ' that gets all connection settings and file paths built under AppPath.
            objQueryCollect = New MelteRio.ForestReport
            With objQueryCollect
                .ErrorLogFile = CreateAppFileName("EVRENOErrorLog.Log")
                .HostName = mstrHostName
                .TargetHostName = mstrTargetHostName
                .DomainName = mstrDomainName
                .ConnectAsUser = gstrAppUserUID
                .ConnectAsPassword = gstrAppUserPassword
                .AppPath = gstrAppPath
                ' Only the first table name from GetTableName is passed to the collector.
                .CollectData(strReportID, iReportType, strADObjectClassName, strQuery, CreateAppFileName("EVRENOEnum.ark") _
               , CreateAppFileName(strDatabaseName), vTableNames(0), lngWndHandle, blnRefreshData, IsScheduleMode)
            End With
            If Len(Dir(CreateAppFileName(strDatabaseName), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Archive)) Then

                ' Reading the status again lets the caller see the result of this run through
                ' strCollectionStatus.
                strCollectionStatus = ReportDatabaseUtilities.GetReportStatus(strReportID, CreateAppFileName(strDatabaseName), mstrDomainName, mstrHostName)
            End If

            ' True only means the collector was called; the status string tells whether the
            ' collection succeeded.
            blnAllCollected = True
        End If

ExitProcedure:
        Collect = blnAllCollected

        objCls = Nothing
        objQueryCollect = Nothing
        ' strQuery is cleared only when it holds an array; a plain value is left as it is.
        If Not IsNothing((strQuery)) Then
            If IsArray((strQuery)) = True Then
                strQuery = Nothing
            End If
        End If
        If Not IsNothing((vTableNames)) Then
            vTableNames = Nothing
        End If
        Exit Function
ErrorHandler:
        Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description _
                      , gcModName, "Collect")
        ' Any runtime error makes the method return False, even one raised after the collector was
        ' called.
        blnAllCollected = False
        Resume ExitProcedure

    End Function

    ''' <summary>
    ''' Matching ignores case, so "user" and "User" both create a User; an empty or unlisted name
    ''' leaves objCls Nothing, which every caller checks before use.
    ''' </summary>
    Private Sub CreateObjectOfStructureType(ByVal strADObjectClassName As String, ByRef objCls As Object)
        objCls = Nothing


        If ReportDatabaseUtilities.ISEmpty(strADObjectClassName) = False Then
            Select Case LCase(strADObjectClassName)
                Case LCase("Domain")
                    objCls = New Domain
                Case LCase("OrganizationalUnit")
                    objCls = New OrganizationalUnit
                Case LCase("ComputerAccount")
                    objCls = New ComputerAccount
                Case LCase("Site")
                    objCls = New Site
                Case LCase("User")
                    objCls = New User
                Case LCase("Group")
                    ' Only Group takes a constructor argument; False is always passed here.
                    objCls = New Group(False)
                Case LCase("Contact")
                    objCls = New Contact
                Case LCase("GroupPolicyObject")
                    objCls = New GroupPolicyObject
            End Select
        End If

    End Sub

    Private Function CreateAppFileName(ByVal strFileName As String) As String


        Dim strAppFilePath As String
        ' A separator is added only when AppPath lacks a trailing backslash, e.g. "C:\App" and
        ' "C:\App\" both give "C:\App\EVRENOEnum.ark".
        strAppFilePath = AppPath & IIf(Right(AppPath, 1) <> "\", "\", "") & strFileName
        CreateAppFileName = strAppFilePath

    End Function
End Class
