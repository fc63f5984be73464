' Builds the built-in computer-account reports and fills report-item arrays with SQL text and
' parameter captions. A selected report ID goes through GetBRItemObjectForSelectedBRReport, which
' creates a BuiltinReportItem, sets its name, type, parameter flags and matching parameter-name
' and parameter-type arrays, then runs more setup steps on that same object. The fifteen report
' IDs are matched as literal strings in the names list and in several Select Case blocks, so
' adding or renaming a report means editing each of them the same way. The Set*Queries helpers and
' ApplyDateParameterInfo walk a late-bound array of report items and write one computed string
' onto each element. With Option Strict Off, members such as ReportID and SourceSQLQuery can be
' reached through Object by late binding.
Option Strict Off
Option Explicit On

Imports EvrenoReporting

Partial Public Class ComputerAccount
    ''' <summary>
    ''' Set only through SetAppPath. BuildReportPath reads the AppPath property instead of this
    ''' field.
    ''' </summary>
    Private _appPath As String = String.Empty
    Private _reportType As Global.EVRENOManager60.Support.Common.ReportTypeEnum = Global.EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeUnknown

    ''' <summary>
    ''' For each element, passes its ReportID and PrimaryReportID, together with the shared domain,
    ''' host and class name, to BuildInsightItemQuery. The result goes into that element's
    ''' SourceSQLQuery. A Nothing array is skipped without error, and the elements are updated in
    ''' place.
    ''' </summary>
    Private Sub SetSourceSqlQueries(ByRef arrReportItems As Object, ByVal strDomainName As String, ByVal strHostName As Object, ByVal strClassName As String)
        Dim i As Short
        Dim PRReportID As String
        Dim InsightSQL As String
        Dim PRPrimaryReportID As Object
        If Not IsNothing(arrReportItems) Then
            For i = 0 To UBound(arrReportItems)
                PRReportID = arrReportItems(i).ReportID
                PRPrimaryReportID = arrReportItems(i).PrimaryReportID
                ' PrimaryReportID is passed as Object, so it can be empty or Nothing.
                ' InitInsightReportItem sets it to String.Empty on built-in items.
                InsightSQL = BuildInsightItemQuery(PRReportID, strDomainName, strHostName, strClassName, PRPrimaryReportID)
                arrReportItems(i).SourceSQLQuery = InsightSQL
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same pattern as SetSourceSqlQueries. Here the query depends only on the report ID, the
    ''' domain, the host and the table name passed in, not on PrimaryReportID.
    ''' </summary>
    Private Sub SetReportDisplaySqlQueries(ByRef arrReportItems As Object, ByVal strDomainName As String, ByVal strHostName As String, ByVal strTableName As String)
        Dim i As Short
        Dim PRReportID As String
        Dim InsightSQL As String
        If Not IsNothing(arrReportItems) Then
            For i = 0 To UBound(arrReportItems)
                PRReportID = arrReportItems(i).ReportID
                InsightSQL = BuildReportQuery(PRReportID, strDomainName, strHostName, strTableName)
                arrReportItems(i).ReportDisplaySQLQuery = InsightSQL
            Next
        End If
    End Sub

    ''' <summary>
    ''' Unlike SetSourceSqlQueries, this takes no class name and calls BuildInsightQuery. The result
    ''' goes into DetailReportDisplaySQLQuery rather than SourceSQLQuery.
    ''' </summary>
    Private Sub SetDetailReportDisplaySqlQueries(ByRef arrReportItems As Object, ByVal strDomainName As String, ByVal strHostName As String)

        Dim i As Short
        Dim PRReportID As String
        Dim InsightSQL As String
        If Not IsNothing(arrReportItems) Then
            For i = 0 To UBound(arrReportItems)
                PRReportID = arrReportItems(i).ReportID
                Dim PRPrimaryReportID As Object = arrReportItems(i).PrimaryReportID
                InsightSQL = BuildInsightQuery(PRReportID, strDomainName, strHostName, PRPrimaryReportID)
                arrReportItems(i).DetailReportDisplaySQLQuery = InsightSQL
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds the caption shown for date-ranged items and stores it in ParameterInfo. Only items
    ''' with IsParameterized set and ReportItemParameterType 1 are touched. Items 1 to 3 meet this,
    ''' since InitInsightReportItem gives them type 1. The From and To values are read from the
    ''' database by the same names that GetBuiltinReportItemParameterInfo gives those items.
    ''' </summary>
    Private Sub ApplyDateParameterInfo(ByRef arrReportItems As Object, ByVal strDBName As String, ByVal strDomainName As String)
        Dim Exactdate As Date
        Dim i As Short
        Dim ParamValueType As Short
        Dim ParameterType As Short
        Dim reportID As String
        Dim Str_From As String
        ' Declared once outside the loop and reused for both lookups on every item. Each Nothing
        ' check therefore sees whatever the most recent lookup left in it.
        Dim ParamValue As Object = Nothing
        If Not IsNothing(arrReportItems) Then
            For i = 0 To UBound(arrReportItems)
                If arrReportItems(i).IsParameterized Then
                    reportID = arrReportItems(i).ReportID
                    ParameterType = CShort(arrReportItems(i).ReportItemParameterType)
                    If ParameterType = 1 Then 'Date
                        ' The From value is fetched first. If it is Nothing, the item gets no
                        ' caption at all, even when a To value exists.
                        ReportDatabaseUtilities.GetInsightReportItemParamValueFromDB(strDBName, reportID, strDomainName, "From", ParamValueType, ParamValue)
                        If Not IsNothing(ParamValue) Then
                            ' The stored value is an ANSI date string. After conversion, CStr
                            ' formats the date with the current culture's settings, so the caption
                            ' follows the machine's locale.
                            Exactdate = ReportDatabaseUtilities.ConvertANSIDateStringToDate(CStr(ParamValue))
                            Str_From = "From" & Space(1) & CStr(Exactdate)
                            ReportDatabaseUtilities.GetInsightReportItemParamValueFromDB(strDBName, reportID, strDomainName, "To", ParamValueType, ParamValue)
                            If Not IsNothing(ParamValue) Then
                                Exactdate = ReportDatabaseUtilities.ConvertANSIDateStringToDate(CStr(ParamValue))
                                ' With both values present, the caption becomes "(From <from date>
                                ' To <to date>)". With only From present, it becomes "(From <from
                                ' date>)".
                                Str_From = Str_From & Space(1) & "To" & Space(1) & CStr(Exactdate)
                            End If
                            If Not ReportDatabaseUtilities.ISEmpty(Str_From) Then
                                arrReportItems(i).ParameterInfo = "(" & Str_From & ")"
                            End If
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Joins the application path and a report definition file name, adding a backslash only when
    ''' the path does not already end in one. For example, "Reports" plus "a.rpt" gives
    ''' "Reports\a.rpt", and "Reports\" plus "a.rpt" also gives "Reports\a.rpt". An empty AppPath
    ''' yields "\a.rpt", because Right of an empty string is not "\".
    ''' </summary>
    Private Function BuildReportPath(ByRef strReportDefFileName As String) As String
        Dim strFullReportDefFilePath As String
        Dim strAppPath As String = AppPath

        ' IIf evaluates both branches. That is harmless here, since both branches are literals.
        strFullReportDefFilePath = strAppPath & IIf(Right(strAppPath, 1) <> "\", "\", "") & strReportDefFileName

        BuildReportPath = strFullReportDefFilePath

    End Function

    ''' <summary>
    ''' Stores the path in _appPath. Whether the AppPath property that BuildReportPath reads returns
    ''' this field depends on that property's code.
    ''' </summary>
    Private Sub SetAppPath(ByRef strAppPath As String)
        _appPath = strAppPath
    End Sub

    Public Sub New()

        ' Marks the instance as not created from a quick report until a caller changes it.
        Me.IsFromQuickReport = False
    End Sub

    ''' <summary>
    ''' Each entry is "display name;report ID", separated by a semicolon, so callers can split it
    ''' into the two parts. The order is the display order, not the ID order: item 15 sits at index
    ''' 6. Names must match GetBuiltinReportDisplayName for the same ID. A new array is built on
    ''' every read.
    ''' </summary>
    Public ReadOnly Property GetBuiltinReportNames() As String()
        Get
            ' ReportNames(14) allocates indices 0 to 14, which is fifteen slots, one per built-in
            ' report.
            Dim ReportNames(14) As String
            ReportNames(0) = "Recently created Computer Accounts;BRComputerAccountReportItem1"
            ReportNames(1) = "Recently modified Computer Accounts;BRComputerAccountReportItem2"
            ReportNames(2) = "Recently deleted Computer Accounts;BRComputerAccountReportItem3"
            ReportNames(3) = "Disabled Computer Accounts;BRComputerAccountReportItem4"
            ReportNames(4) = "Domain Controllers;BRComputerAccountReportItem5"
            ReportNames(5) = "Workstations and servers;BRComputerAccountReportItem6"
            ReportNames(6) = "List of Computers in an OU;BRComputerAccountReportItem15"
            ReportNames(7) = "Computers trusted for delegation;BRComputerAccountReportItem7"
            ReportNames(8) = "Computers running Windows Server 2008;BRComputerAccountReportItem8"
            ReportNames(9) = "Computers running Windows Vista;BRComputerAccountReportItem9"
            ReportNames(10) = "Computers running Windows Server 2003;BRComputerAccountReportItem10"
            ReportNames(11) = "Computers running Windows XP Professional;BRComputerAccountReportItem11"
            ReportNames(12) = "Computers running Windows 2000 Server;BRComputerAccountReportItem12"
            ReportNames(13) = "Computers running Windows 2000 Professional;BRComputerAccountReportItem13"
            ReportNames(14) = "Computers running Windows NT;BRComputerAccountReportItem14"
            GetBuiltinReportNames = ReportNames
        End Get
    End Property

    ''' <summary>
    ''' Looks up fixed help text by report ID. Any ID not listed, including an empty one, returns
    ''' String.Empty because no case sets the value.
    ''' </summary>
    Public ReadOnly Property GetReportDescription(ByVal strReportID As String) As String
        Get
            Dim strReportDescription As String = String.Empty
            Select Case strReportID
                Case "BRComputerAccountReportItem1"
                    strReportDescription = "Displays the list of computers that were created in a specified time period."
                Case "BRComputerAccountReportItem2"
                    strReportDescription = "Displays the list of computers that were modified in a specified time period."
                Case "BRComputerAccountReportItem3"
                    strReportDescription = "Displays the list of computers that were deleted in a specified time period."
                Case "BRComputerAccountReportItem4"
                    strReportDescription = "Displays the list of disabled computer accounts."
                Case "BRComputerAccountReportItem5"
                    strReportDescription = "Displays the list of domain controllers."
                Case "BRComputerAccountReportItem6"
                    strReportDescription = "Displays the list of both workstations and servers."
                Case "BRComputerAccountReportItem7"
                    strReportDescription = "Displays the list of computer accounts trusted for delegation."
                Case "BRComputerAccountReportItem8"
                    strReportDescription = "Displays the list of computer accounts running Windows Server 2008."
                Case "BRComputerAccountReportItem9"
                    strReportDescription = "Displays the list of computer accounts running Windows Vista."
                Case "BRComputerAccountReportItem10"
                    strReportDescription = "Displays the list of computer accounts running Windows Server 2003."
                Case "BRComputerAccountReportItem11"
                    strReportDescription = "Displays the list of computer accounts running Windows XP Professional."
                Case "BRComputerAccountReportItem12"
                    strReportDescription = "Displays the list of computer accounts running Windows 2000 Server."
                Case "BRComputerAccountReportItem13"
                    strReportDescription = "Displays the list of computer accounts running Windows 2000 Professional."
                Case "BRComputerAccountReportItem14"
                    strReportDescription = "Displays the list of computer accounts running Windows NT."
                Case "BRComputerAccountReportItem15"
                    strReportDescription = "Displays the list of computer accounts in an OU"
            End Select

            GetReportDescription = strReportDescription
        End Get
    End Property

    ''' <summary>
    ''' Runs the setup steps in a fixed order, because every later step works on the object the
    ''' first step creates. Any exception is logged and swallowed. The caller can then receive an
    ''' object that is only partly set up, or whatever object it passed in if creation failed.
    ''' </summary>
    Public Sub GetBRItemObjectForSelectedBRReport(ByVal strReportID As String, ByRef objBRItemObject As Object)
        Try
            ' This step catches and logs its own errors. If it fails, the later steps still run on
            ' whatever objBRItemObject holds.
            InitializeBuiltinReportObject(strReportID, objBRItemObject)
            StoreDefaultParamsForBRItemObject(objBRItemObject)
            SetParameterInfo(objBRItemObject)
            InitPrimaryReportInfoForBRItemObject(objBRItemObject)
            StoreDefaultFieldsForBRItemObject(objBRItemObject)
        Catch Ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, Ex.Message, "ComputerAccount", "GetBRItemObjectForSelectedBRReport")
        End Try

    End Sub

    ''' <summary>
    ''' An unknown ID still produces a BuiltinReportItem, with an empty name from
    ''' GetBuiltinReportDisplayName.
    ''' </summary>
    Private Sub InitializeBuiltinReportObject(ByVal strReportID As String, ByRef objBRItem As Object)

        Dim strReportName As String

        Try
            strReportName = GetBuiltinReportDisplayName(strReportID)

            ' Replaces whatever object the caller passed ByRef, so the caller's variable now
            ' refers to the new item.
            objBRItem = New BuiltinReportItem
            InitInsightReportItem(strReportName, strReportID, objBRItem)
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, ex.Message, "ComputerAccount", "InitializeBuiltinReportObject")
        End Try


    End Sub
    ''' <summary>
    ''' Uses the same text as the first half of each GetBuiltinReportNames entry. Any unlisted ID
    ''' returns String.Empty.
    ''' </summary>
    Private Function GetBuiltinReportDisplayName(ByVal strReportID As String) As String

        Dim strReportName As String

        Select Case strReportID
            Case "BRComputerAccountReportItem1"
                strReportName = "Recently created Computer Accounts"
            Case "BRComputerAccountReportItem2"
                strReportName = "Recently modified Computer Accounts"
            Case "BRComputerAccountReportItem3"
                strReportName = "Recently deleted Computer Accounts"
            Case "BRComputerAccountReportItem4"
                strReportName = "Disabled Computer Accounts"
            Case "BRComputerAccountReportItem5"
                strReportName = "Domain Controllers"
            Case "BRComputerAccountReportItem6"
                strReportName = "Workstations and servers"
            Case "BRComputerAccountReportItem7"
                strReportName = "Computers trusted for delegation"
            Case "BRComputerAccountReportItem8"
                strReportName = "Computers running Windows Server 2008"
            Case "BRComputerAccountReportItem9"
                strReportName = "Computers running Windows Vista"
            Case "BRComputerAccountReportItem10"
                strReportName = "Computers running Windows Server 2003"
            Case "BRComputerAccountReportItem11"
                strReportName = "Computers running Windows XP Professional"
            Case "BRComputerAccountReportItem12"
                strReportName = "Computers running Windows 2000 Server"
            Case "BRComputerAccountReportItem13"
                strReportName = "Computers running Windows 2000 Professional"
            Case "BRComputerAccountReportItem14"
                strReportName = "Computers running Windows NT"
            Case "BRComputerAccountReportItem15"
                strReportName = "List of Computers in an OU"
            Case Else
                strReportName = String.Empty
        End Select

        GetBuiltinReportDisplayName = strReportName

    End Function

    ''' <summary>
    ''' Chooses flags by report ID and writes them, plus the parameter arrays, onto the late-bound
    ''' item. If the ID matches no case, the locals keep their defaults: False for both flags and 0
    ''' for both type codes, and those defaults are written to the item.
    ''' </summary>
    Private Sub InitInsightReportItem(ByVal strReportName As String, ByVal strReportID As String, ByRef objBRItem As Object)
        Dim IsContainerSelectionBRItem As Boolean
        Dim IsReportParameterized As Boolean
        Dim intReportParameterType As Integer
        Dim intReportType As Integer
        Try
            Dim arrReportItemParamNames As Object = Nothing
            Dim arrReportItemParamTypes As Object = Nothing
            ' A Nothing item is skipped quietly, so nothing is assigned and no error is logged.
            If Not objBRItem Is Nothing Then
                Select Case strReportID
                    Case "BRComputerAccountReportItem1", "BRComputerAccountReportItem2", "BRComputerAccountReportItem3"
                        IsReportParameterized = True
                        IsContainerSelectionBRItem = False
                        ' Parameter type 1 is the date type that ApplyDateParameterInfo checks
                        ' for.
                        intReportParameterType = 1
                        intReportType = 2

                    Case "BRComputerAccountReportItem15"
                        IsReportParameterized = True
                        IsContainerSelectionBRItem = True
                        ' Items with this code need the user to select a container.
                        ' GetBuiltinReportItemParameterInfo supplies the container name and
                        ' subcontainer parameters for them.
                        intReportParameterType = 3

                        intReportType = 2
                    Case "BRComputerAccountReportItem4", "BRComputerAccountReportItem5", "BRComputerAccountReportItem6", _
                        "BRComputerAccountReportItem7", "BRComputerAccountReportItem8", "BRComputerAccountReportItem9", _
                        "BRComputerAccountReportItem10", "BRComputerAccountReportItem11", "BRComputerAccountReportItem12", _
                        "BRComputerAccountReportItem13", "BRComputerAccountReportItem14"
                        ' ReportItemParameterType is not set in this case, so it stays 0 for the
                        ' non-parameterized reports.
                        IsReportParameterized = False
                        IsContainerSelectionBRItem = False
                        intReportType = 2
                End Select
                GetBuiltinReportItemParameterInfo(strReportID, arrReportItemParamNames, arrReportItemParamTypes)
                With objBRItem
                    .ReportID = strReportID
                    .ReportName = strReportName
                    ' Built-in items start with no primary report. The query builders that take
                    ' PrimaryReportID receive this empty string.
                    .PrimaryReportID = String.Empty
                    .ReportType = intReportType
                    .IsParameterized = IsReportParameterized
                    .ReportItemParameterType = intReportParameterType
                    .IsContainerSelectionBRItem = IsContainerSelectionBRItem
                    ' ParameterName and ParameterType are parallel arrays matched by index. For
                    ' items 4 to 14, both are Nothing.
                    .ParameterName = arrReportItemParamNames
                    .ParameterType = arrReportItemParamTypes
                End With

            End If
        Catch Ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, Ex.Message, "ComputerAccount", "InitInsightReportItem")
        End Try

    End Sub
    ''' <summary>
    ''' Fills two matching two-element arrays, with names at index 0 and 1 and the type for each at
    ''' the same index. Date reports get From and To. The container report gets the container name
    ''' and the include-subcontainers flag. Any other non-empty ID gets Nothing for both arrays.
    ''' </summary>
    Private Sub GetBuiltinReportItemParameterInfo(ByVal strReportID As String, ByRef arrReportItemParamNames As Object, ByRef arrReportItemParamTypes As Object)

        Try
            ' When the ID is empty, neither ByRef argument is touched, so both keep the values the
            ' caller passed in. InitInsightReportItem passes Nothing.
            If Not ReportDatabaseUtilities.ISEmpty(strReportID) Then
                Select Case strReportID
                    Case "BRComputerAccountReportItem1", "BRComputerAccountReportItem2", "BRComputerAccountReportItem3"
                        ' ReDim on the ByRef Object argument creates a new array and assigns it
                        ' back to the caller's variable.
                        ReDim arrReportItemParamNames(1)
                        arrReportItemParamNames(0) = "From"
                        arrReportItemParamNames(1) = "To"
                        ReDim arrReportItemParamTypes(1)
                        arrReportItemParamTypes(0) = EvrenoConstants.ParameterType.ParameterTypeDate
                        arrReportItemParamTypes(1) = EvrenoConstants.ParameterType.ParameterTypeDate

                    Case "BRComputerAccountReportItem15"
                        ReDim arrReportItemParamNames(1)
                        arrReportItemParamNames(0) = "Container Name"
                        ' Both container parameters share the container-selection type. They are
                        ' told apart only by name and position.
                        arrReportItemParamNames(1) = "Includesubcontainers"
                        ReDim arrReportItemParamTypes(1)
                        arrReportItemParamTypes(0) = EvrenoConstants.ParameterType.ParameterTypeContainerSelection
                        arrReportItemParamTypes(1) = EvrenoConstants.ParameterType.ParameterTypeContainerSelection
                    Case Else
                        arrReportItemParamNames = Nothing
                        arrReportItemParamTypes = Nothing
                End Select
            End If
        Catch Ex As Exception
            ReportDatabaseUtilities.WriteToLog(0, Ex.Message, "ComputerAccount", "GetBuiltinReportItemParameterInfo")
        End Try

    End Sub
End Class
