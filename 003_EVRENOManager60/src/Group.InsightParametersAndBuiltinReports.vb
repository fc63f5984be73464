' Manages the stored parameters, cached data and built-in report list for group reports.
' Parameterized report items get default parameter values written to the database in
' StoreReportParameters, and LoadReportParameterInfo reads them back to build a readable summary
' on each item. Arrays of report items are walked to attach primary report IDs, full names,
' collection statuses and SQL query strings, with the primary IDs needed before the query builders
' that use them. RefreshData deletes stored rows for one host, and for one domain unless the
' report type is 3, from the report's tables and its status row. Built-in reports are listed as
' name and ID pairs, and their item objects are built by a fixed sequence of steps.
Imports EVRENOManager60.Support.Common
Imports EvrenoReporting
Imports System.DirectoryServices
Imports System.Runtime.InteropServices

Partial Public Class Group

#Region "Options and Query Methods"

    ' Stores the default parameter values of each parameterized report item in the database
    Private Sub StoreReportParameters(ByVal strDomainName As String, ByRef varReportItemObj As Object, ByVal strDBName As String)
        Dim dtParamDate As Date
        Dim iGroupItemCounter As Short
        Dim iParamCounter As Short
        Dim strItemReportID As String
        Dim varParamNames As Object
        Dim varGroupParamType As Object
        Dim varParamValue As Object = Nothing

        ' A Nothing array stores nothing; otherwise every element from index 0 to the upper bound
        ' of the first dimension is visited, and only items whose IsParameterized is true are
        ' processed.
        If Not IsNothing(varReportItemObj) Then
            For iGroupItemCounter = 0 To UBound(varReportItemObj, 1)
                If varReportItemObj(iGroupItemCounter).IsParameterized Then
                    varParamNames = varReportItemObj(iGroupItemCounter).ParameterName
                    varGroupParamType = varReportItemObj(iGroupItemCounter).ParameterType
                    ' Names and types are read as parallel arrays: the type for a parameter is
                    ' taken from the same index as its name, so both arrays must have at least as
                    ' many elements as there are names.
                    If (Not (IsNothing(varParamNames))) And (Not (IsNothing(varGroupParamType))) Then
                        'Get the ReportID
                        strItemReportID = varReportItemObj(iGroupItemCounter).ReportID
                        For iParamCounter = 0 To UBound(varParamNames, 1)
                            Select Case varParamNames(iParamCounter)
                                Case "From"
                                    ' The From default is computed by GetCalculatedDate as an
                                    ' offset of -7 of the DEFAULT_TIME_STAMP_DATE_OFFSET_TYPE kind
                                    ' from Now, so the default range ends at the current moment.
                                    Call GetCalculatedDate(DEFAULT_TIME_STAMP_DATE_OFFSET_TYPE, -7, Now, dtParamDate)
                                    ' Dates are stored as ANSI date strings;
                                    ' LoadReportParameterInfo turns them back into dates with
                                    ' ConvertANSIDateStringToDate before displaying them.
                                    varParamValue = ConvertDateToANSIDateString(dtParamDate)
                                Case "To"
                                    dtParamDate = Now
                                    varParamValue = ConvertDateToANSIDateString(dtParamDate)
                                Case Else
                                    ' Any parameter other than From or To gets a fixed numeric
                                    ' default chosen by report ID: 30 for item 5, 5 for item 6 and
                                    ' 1 for item 8, all as Short.
                                    Select Case strItemReportID
                                        Case "GroupInsightReportItem5"
                                            varParamValue = 30S
                                        Case "GroupInsightReportItem6"
                                            varParamValue = 5S
                                        Case "GroupInsightReportItem8"
                                            varParamValue = 1S
                                    End Select
                            End Select
                            ' One database write is made per parameter name, passing the item's
                            ' report ID, the name, its type from the parallel array and the value
                            ' chosen above.
                            Call StoreInsightReportItemParamValueInDB(strDBName, strDomainName, strItemReportID, varParamNames(iParamCounter), varGroupParamType(iParamCounter), varParamValue)
                        Next
                    End If
                End If
            Next
        End If
    End Sub

    ' Reads the stored parameter values and sets the parameter information of each report item
    Private Sub LoadReportParameterInfo(ByRef varReportItemObj As Object, ByVal strDBName As String, ByVal strDomainName As String)
        Dim dtParamDate As Date
        Dim iGroupItemCounter As Short
        Dim iParamDataType As Short
        Dim iGroupParamType As Short
        Dim strItemReportID As String
        Dim strTemp2 As String
        ' One variable receives every value read back from the database (the From date, the To
        ' date or N) through the lookup's output parameter.
        Dim intFromToDatePeriod As Object = Nothing

        If Not IsNothing(varReportItemObj) Then
            For iGroupItemCounter = 0 To UBound(varReportItemObj, 1)
                If varReportItemObj(iGroupItemCounter).IsParameterized Then
                    strItemReportID = varReportItemObj(iGroupItemCounter).ReportID
                    iGroupParamType = varReportItemObj(iGroupItemCounter).ReportItemParameterType
                    ' Parameter type 1 means a From/To date range and type 2 means a single N
                    ' value; an item with any other type keeps its existing ParameterInfo.
                    If iGroupParamType = 1 Then
                        Call GetInsightReportItemParamValueFromDB(strDBName, strItemReportID, strDomainName, "From", iParamDataType, intFromToDatePeriod)
                        ' When no From value is found, the To value is not read and ParameterInfo
                        ' is left unchanged.
                        If Not (IsNothing(intFromToDatePeriod)) Then
                            dtParamDate = ConvertANSIDateStringToDate(intFromToDatePeriod)
                            ' The Date is joined to the text by Visual Basic's default
                            ' Date-to-String conversion, so the format follows the current
                            ' culture; the finished text reads like "(From <date> To <date>)".
                            strTemp2 = "From" & Space(1) & dtParamDate
                            'Get the To date from the DB
                            Call GetInsightReportItemParamValueFromDB(strDBName, strItemReportID, strDomainName, "To", iParamDataType, intFromToDatePeriod)
                            If Not (IsNothing(intFromToDatePeriod)) Then
                                dtParamDate = ConvertANSIDateStringToDate(intFromToDatePeriod)
                                ' If the To lookup returns Nothing, the summary holds the From
                                ' part only, as in "(From <date>)".
                                strTemp2 = strTemp2 & Space(1) & "To" & Space(1) & dtParamDate
                            End If
                            If Not ISEmpty(strTemp2) Then
                                varReportItemObj(iGroupItemCounter).ParameterInfo = "(" & strTemp2 & ")"
                            End If
                        End If
                    ElseIf iGroupParamType = 2 Then
                        'Get the N value from DB
                        Call GetInsightReportItemParamValueFromDB(strDBName, strItemReportID, strDomainName, "N", iParamDataType, intFromToDatePeriod)
                        If Not (IsNothing(intFromToDatePeriod)) Then
                            ' A stored N of 30, for example, gives the ParameterInfo "(N = 30)".
                            strTemp2 = "N = " & intFromToDatePeriod
                            varReportItemObj(iGroupItemCounter).ParameterInfo = "(" & strTemp2 & ")"
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ' Sets the primary report details of each report item
    Private Sub ProcessReportItems(ByRef varReportItemObject As Object, ByVal strDomainName As String, ByVal strhostname As String)
        Dim iCount As Short
        Dim strReportID As String
        Dim strSourceDBName As String

        ' Each item supplies its own ReportID and SourceDBName, and the item itself is passed on
        ' so SetPrimaryReportDetails can fill its primary report fields; SetSourceSqlQueries and
        ' SetDetailDisplaySqlQueries later read the PrimaryReportID set here.
        If Not IsNothing(varReportItemObject) Then
            For iCount = 0 To UBound(varReportItemObject, 1)
                strReportID = varReportItemObject(iCount).ReportID
                strSourceDBName = varReportItemObject(iCount).SourceDBName
                Call SetPrimaryReportDetails(strReportID, strDomainName, strhostname, strSourceDBName, varReportItemObject(iCount))
            Next iCount
        End If
    End Sub
#End Region


    '<Summary>
    'RefreshData deletes table records from the database
    '</Summary>
    '<Returns>
    'Boolean
    '</Returns>
    Public Function RefreshData(ByRef strReportID As String, _
                                ByRef iReportType As Short, _
                                ByRef strDatabaseName As String, _
                                ByRef strTargetDomain As String, _
                                ByRef strTargetHost As String, _
                                ByRef varFilterClassName As Object) As Boolean

        ' Any failure in the deletions jumps to PROC_ERR, which logs it and returns False; rows
        ' already deleted by earlier Zap calls stay deleted.
        On Error GoTo PROC_ERR

        Dim strCriteria As String
        Dim iCounter As Short
        Dim arrTableNames() As String

        ' When either the report ID or the database name is empty, nothing is deleted and the
        ' function returns the Boolean default, False.
        If Not (ISEmpty(strReportID)) And Not (ISEmpty(strDatabaseName)) Then

            'Build the criteria to form the delete query in the db
            arrTableNames = GetTableName(strReportID)

            ' Every table is filtered by host; the domain condition is added for every report type
            ' except 3, so for type 3 the rows of that host are deleted across all domains.
            strCriteria = "[HostName] = " & Quotes(strTargetHost)

            If (iReportType <> 3) Then
                strCriteria = strCriteria & " AND [DomainName] = " & Quotes(strTargetDomain)
            End If

            ' GetTableName supplies the tables tied to this report, and each one is cleared with
            ' the same criteria.
            For iCounter = 0 To UBound(arrTableNames, 1)
                Call Zap(arrTableNames(iCounter), strDatabaseName, strCriteria)
            Next
            ' The status row is always matched on domain, host and report ID together, whatever
            ' the report type.
            Call Zap("tblStatus", strDatabaseName, "[DomainName]=" & Quotes(strTargetDomain) & _
                           " AND [HostName]=" & Quotes(strTargetHost) & _
                           " AND [ReportID]=" & Quotes(strReportID))
            ' Only the general group report also clears the cached class enumeration. Those rows
            ' live in EVRENOEnum.ark under the application folder, not in strDatabaseName.
            If strReportID = GeneralReportId Then
                If Not IsNothing(varFilterClassName) Then
                    For iCounter = 0 To UBound(varFilterClassName, 1)
                        Call Zap("tblADEnum", BuildAppFilePath("EVRENOEnum.ark"), "[HostName] =" & Quotes(strTargetHost) & " AND [ClassName] = " & Quotes(varFilterClassName(iCounter)))
                    Next iCounter
                End If
            End If
            ' True is returned only when every deletion has run without raising an error.
            RefreshData = True
        End If

PROC_EXIT:
        Exit Function

PROC_ERR:
        Call WriteToLog(Err.Number, Err.Description, LogSourceName, "RefreshData")
        RefreshData = False
        ' Resume clears the error state and leaves through PROC_EXIT, so the caller sees False
        ' rather than an exception.
        Resume PROC_EXIT

    End Function

#Region "Builtin report changes"

    '<Summary>
    'GetBuiltinReportNames returns the built-in report names with their report IDs
    '</Summary>
    Public ReadOnly Property GetBuiltinReportNames() As String()
        Get
            Dim arrReportNames() As String
            ' Sixteen entries, indices 0 to 15; each joins a display name and its report ID with a
            ' semicolon, and the IDs are the same ones GetReportDescription recognizes.
            ReDim arrReportNames(15)
            arrReportNames(0) = "Recently created Groups;BRGroupReportItem1"
            arrReportNames(1) = "Recently modified Groups;BRGroupReportItem2"
            arrReportNames(2) = "Recently deleted Groups;BRGroupReportItem3"
            arrReportNames(3) = "Groups that have no members;BRGroupReportItem4"
            arrReportNames(4) = "Groups that have more than N members;BRGroupReportItem5"
            arrReportNames(5) = "Groups that have less than N members;BRGroupReportItem6"
            arrReportNames(6) = "Groups that are not a member of any other group;BRGroupReportItem7"
            arrReportNames(7) = "Groups that are a member of more than N groups;BRGroupReportItem8"
            arrReportNames(8) = "Universal groups;BRGroupReportItem9"
            arrReportNames(9) = "Global groups;BRGroupReportItem10"
            arrReportNames(10) = "Domain local groups;BRGroupReportItem11"
            arrReportNames(11) = "Distribution groups;BRGroupReportItem12"
            arrReportNames(12) = "Security groups;BRGroupReportItem13"
            arrReportNames(13) = "List of groups in an OU;BRGroupReportItem14"
            arrReportNames(14) = "Groups with only User accounts;BRGroupReportItem15"
            arrReportNames(15) = "Groups with only Computer accounts;BRGroupReportItem16"
            GetBuiltinReportNames = arrReportNames
        End Get
    End Property

    '<Summary>
    'GetReportDescription returns the description of a built-in report
    '</Summary>
    '<Param Name="strReportID">String</Param>
    Public ReadOnly Property GetReportDescription(ByVal strReportID As String) As String
        Get
            ' A report ID not listed below returns an empty string.
            GetReportDescription = String.Empty
            Select Case strReportID
                Case "BRGroupReportItem1"
                    GetReportDescription = "Displays the list of groups that were created in a specified time period."
                Case "BRGroupReportItem2"
                    GetReportDescription = "Displays the list of groups that were modified in a specified time period."
                Case "BRGroupReportItem3"
                    GetReportDescription = "Displays the list of groups that were deleted in a specified time period."
                Case "BRGroupReportItem4"
                    GetReportDescription = "Displays the list of groups that are empty."
                Case "BRGroupReportItem5"
                    GetReportDescription = "Displays the list of groups that have more than the specified number of members."
                Case "BRGroupReportItem6"
                    GetReportDescription = "Displays the list of groups that have number of members less than the specified number."
                Case "BRGroupReportItem7"
                    GetReportDescription = "Displays the list of groups that are not a member in any group."
                Case "BRGroupReportItem8"
                    GetReportDescription = "Displays the list of groups that are a member in more than the specified number of groups."
                Case "BRGroupReportItem9"
                    GetReportDescription = "Displays the list of universal groups."
                Case "BRGroupReportItem10"
                    GetReportDescription = "Displays the list of global groups."
                Case "BRGroupReportItem11"
                    GetReportDescription = "Displays the list of domain local groups."
                Case "BRGroupReportItem12"
                    GetReportDescription = "Displays the list of distribution groups."
                Case "BRGroupReportItem13"
                    GetReportDescription = "Displays the list of security groups."
                Case "BRGroupReportItem14"
                    GetReportDescription = "Displays the list of groups in an OU."
                Case "BRGroupReportItem15"
                    GetReportDescription = "Displays the list of groups with only User accounts"
                Case "BRGroupReportItem16"
                    GetReportDescription = "Displays the list of groups with only Computer accounts"
            End Select
        End Get
    End Property

    '<Summary>
    'GetBRItemObjectForSelectedBRReport creates and fills the built-in report item object of a report
    '</Summary>
    '<Param Name="strReportID">String</Param>
    '<Param Name="objBRItemObject">Object</Param>
    Public Sub GetBRItemObjectForSelectedBRReport(ByVal strReportID As String, ByRef objBRItemObject As Object)
        Try
            ' The steps run in order on the object that InitializeBuiltinReportItem creates; that
            ' method catches its own exceptions, so if it fails the later steps still run on
            ' whatever objBRItemObject held, and the first exception they raise is logged here and
            ' ends the sequence.
            InitializeBuiltinReportItem(strReportID, objBRItemObject)
            StoreDefaultParamsForBRItemObject(objBRItemObject)
            ApplyParameterInfo(objBRItemObject)
            InitPrimaryReportInfoForBRItemObject(objBRItemObject)
            StoreDefaultFieldsForBRItem(objBRItemObject)
        Catch ex As Exception
            ' Exceptions carry no Err number, so 0 is logged together with the message.
            Call WriteToLog(0, ex.Message, LogSourceName, "GetBRItemObjectForSelectedBRReport")
        End Try
    End Sub

    Private Sub InitializeBuiltinReportItem(ByVal strReportID As String, ByRef objBRItemObject As Object)
        Try
            ' The name handed to InitInsightReportItem is the description text, not the short name
            ' from GetBuiltinReportNames; an unknown ID therefore gives an empty name.
            Dim strReportName As String = GetReportDescription(strReportID)
            ' A new BuiltinReportItem replaces whatever the ByRef argument held, so the caller
            ' receives this fresh object.
            objBRItemObject = New BuiltinReportItem()
            InitInsightReportItem(strReportName, strReportID, objBRItemObject)
        Catch ex As Exception
            Call WriteToLog(0, ex.Message, LogSourceName, "InitializeBuiltinReportObject")
        End Try
    End Sub

    '<Summary>
    'SetPrimaryReportDetails sets the primary report ID, full name and collection status of a report item
    '</Summary>
    '<Param Name="strReportID">String</Param>
    '<Param Name="strDomainName">String</Param>
    '<Param Name="strhostname">String</Param>
    '<Param Name="strSourceDBName">String</Param>
    '<Param Name="varReportItemObject">Object </Param>
    Private Sub SetPrimaryReportDetails(ByRef strReportID As String, ByRef strDomainName As String, ByRef strhostname As String, ByRef strSourceDBName As String, ByRef varReportItemObject As Object)

        ' The output variables start as Nothing, so each helper below receives an unset value to
        ' fill in.
        Dim varTabNames As Object = Nothing
        Dim varPrimaryReportID As Object
        Dim varPrimaryReportFullName As Object
        Dim varCollectionStatus As Object
        varPrimaryReportID = Nothing
        varPrimaryReportFullName = Nothing
        varCollectionStatus = Nothing
        ' The item is changed only when SetInsightItemColumns returns True. The tab names are
        ' mapped to primary report IDs, and those IDs produce both the full names and the
        ' collection statuses read from the source database for this domain and host.
        If SetInsightItemColumns(strReportID, varTabNames) Then
            MapArrayValues(varTabNames, varPrimaryReportID)
            varReportItemObject.PrimaryReportID = varPrimaryReportID
            ConvertStringArray(varPrimaryReportID, varPrimaryReportFullName)
            varReportItemObject.PrimaryReportFullName = varPrimaryReportFullName
            FillReportStatuses(varPrimaryReportID, strSourceDBName, strDomainName, strhostname, varCollectionStatus)
            varReportItemObject.PrimaryReportCollectionStatus = varCollectionStatus
        End If

    End Sub

    '<Summary>
    'SetSourceSqlQueries is used to Form the SQL Query
    '</Summary>

    '<Param Name="varReportItemObject">Object</Param>
    '<Param Name="strDomainName">String</Param>
    '<Param Name="strHostName">Object</Param>
    '<Param Name="strClassName">String</Param>
    Private Sub SetSourceSqlQueries(ByRef varReportItemObject As Object, ByVal strDomainName As String, ByVal strHostName As Object, ByVal strClassName As String)

        Dim strSourceSQLQuery As String
        Dim strReportID As String
        Dim varPrimaryReportID As Object
        Dim iCount As Short
        If Not IsNothing(varReportItemObject) Then
            For iCount = 0 To UBound(varReportItemObject, 1)
                strReportID = varReportItemObject(iCount).ReportID
                varPrimaryReportID = varReportItemObject(iCount).PrimaryReportID
                ' The count query depends on the PrimaryReportID already stored on the item, so
                ' ProcessReportItems must run first; otherwise Nothing is passed in its place.
                strSourceSQLQuery = BuildInsightCountQuery(strReportID, strDomainName, strHostName, strClassName, varPrimaryReportID)
                varReportItemObject(iCount).SourceSQLQuery = strSourceSQLQuery
            Next iCount
        End If
    End Sub

    '<Summary>
    'SetDisplaySqlQueries is used to Form the SQL Query
    '</Summary>

    '<Param Name="varReportItemObject">Object</Param>
    '<Param Name="strDomainName">String</Param>
    '<Param Name="strHostName">String</Param>
    '<Param Name="strTableName">String</Param>
    Private Sub SetDisplaySqlQueries(ByRef varReportItemObject As Object, ByVal strDomainName As String, ByVal strHostName As String, ByVal strTableName As String)
        Dim strReportID As String
        Dim strDisplaySQLQuery As String
        Dim iCount As Short

        If Not IsNothing(varReportItemObject) Then
            For iCount = 0 To UBound(varReportItemObject, 1)
                strReportID = varReportItemObject(iCount).ReportID
                ' Every item receives a query built for the same table name, domain and host; only
                ' the report ID differs from one item to the next.
                strDisplaySQLQuery = BuildInsightPropertyQuery(strReportID, strDomainName, strHostName, strTableName)
                varReportItemObject(iCount).ReportDisplaySQLQuery = strDisplaySQLQuery
            Next iCount
        End If

    End Sub

    '<Summary>
    'SetDetailDisplaySqlQueries is used to Form the SQL Query
    '</Summary>
    '<Param Name="varReportItemObject">Object</Param>
    '<Param Name="strDomainName">String</Param>
    '<Param Name="strhostname">String</Param>
    Private Sub SetDetailDisplaySqlQueries(ByRef varReportItemObject As Object, ByVal strDomainName As String, ByVal strhostname As String)
        Dim iCount As Short
        Dim strReportID As String
        Dim varPrimaryReportID As Object
        Dim strDetailReportSourceSQL As String
        If Not IsNothing(varReportItemObject) Then
            For iCount = 0 To UBound(varReportItemObject, 1)
                strReportID = varReportItemObject(iCount).ReportID
                varPrimaryReportID = varReportItemObject(iCount).PrimaryReportID
                ' Like the count query, the detail query uses the item's PrimaryReportID, so
                ' primary report details must be set on the items first.
                strDetailReportSourceSQL = BuildReportQuery(strReportID, strDomainName, strhostname, varPrimaryReportID)
                varReportItemObject(iCount).DetailReportDisplaySQLQuery = strDetailReportSourceSQL
            Next iCount
        End If
    End Sub

    Private Function BuildAppFilePath(ByRef strSubDirectoryPath As String) As String
        Dim strAppPath As String = AppPath
        ' A backslash is inserted only when AppPath does not already end with one. For example,
        ' "C:\App" and "EVRENOEnum.ark" give "C:\App\EVRENOEnum.ark", and "C:\App\" gives the same
        ' result.
        BuildAppFilePath = strAppPath & IIf(Not (Right(strAppPath, 1) = "\"), "\", "") & strSubDirectoryPath
    End Function


    Private Sub SetLastPath(ByRef r_strDatabaseName As String)
        ' The name is kept in the same field that the constructor resets to an empty string.
        _databaseName = r_strDatabaseName
    End Sub

#End Region

#Region "Constructor"
    Public Sub New(Optional ByVal IsSecurityNodeReport As Boolean = False)
        ' A new instance starts with no database name and an unknown report type, and it is not
        ' marked as coming from a quick report.
        _databaseName = String.Empty
        ReportType = ReportTypeEnum.ReportTypeUnknown
        IsFromQuickReport = False
        ' The optional flag defaults to False, and it alone decides whether a collection starts
        ' out pending.
        _isCollectionPending = IsSecurityNodeReport
    End Sub
#End Region


End Class
