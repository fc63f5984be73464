' Sets up and maintains the insight report items of a user report. Each item is a late-bound
' object carrying ReportID, its parameter arrays and its query fields. TryBuildDateParameters
' defines each item's parameters. StoreReportParameters writes their default values to a database
' by domain, item ID and parameter name, and LoadParameterInfo reads the same "From", "To" and "N"
' entries back into display text. ApplyReportDetails sets each item's PrimaryReportID, which
' BuildSourceSqlQueries and BuildDetailDisplayQueries read, so it has to run before them for the
' queries to include it. RefreshData deletes the stored rows for a report, host and domain so they
' can be collected again.
Imports System.DirectoryServices
Imports System.IO.IsolatedStorage
Imports EVRENOManager60.Support
Imports EVRENOManager60.Support.Common
Imports EVRENOManager60.BaseClasses
Imports EvrenoReporting
Imports EvrenoReporting.ReportDatabaseUtilities


Partial Public Class User
    Inherits SchemaAttributeManager

    ''' <summary>
    ''' Written only by SetCachedValue in this file, and starts out empty.
    ''' </summary>
    Private _cachedValue As String = String.Empty

    ''' -----------------------------------------------------------------------------
    ''' Procedure   : TryBuildDateParameters
    ''' Description : Get insight report parameter definition
    ''' -----------------------------------------------------------------------------
    Private Function TryBuildDateParameters(ByVal ReportID As String,
                                            ByRef ParameterName As Object,
                                            ByRef ParameterType As Object) As Boolean

        ' With NbParameter = 2, ReDim (NbParameter - 1) gives bounds 0 to 1: one slot for "From"
        ' and one for "To".
        Const NbParameter As Short = 2
        ' The result starts as True, and only Case Else turns it to False. For an unlisted ID the
        ' caller's ParameterName and ParameterType are left exactly as they were passed in.
        TryBuildDateParameters = True

        ' Only these eight report IDs get a parameter definition here. Seven use a From/To date
        ' pair, and UserInsightReportItem16 uses one numeric value.
        Select Case ReportID

            Case "UserInsightReportItem2", "UserInsightReportItem3", "UserInsightReportItem17", _
                 "UserInsightReportItem18", "UserInsightReportItem19", "UserInsightReportItem20", _
                 "UserInsightReportItem21"

                ' ReDim without Preserve replaces whatever array the caller passed ByRef, so any
                ' earlier contents are lost.
                ReDim ParameterName(NbParameter - 1)
                ParameterName(0) = "From"
                ParameterName(1) = "To"
                ReDim ParameterType(NbParameter - 1)
                ParameterType(0) = EvrenoConstants.ParameterType.ParameterTypeDate
                ParameterType(1) = EvrenoConstants.ParameterType.ParameterTypeDate

            Case "UserInsightReportItem16"

                ' ReDim (0) makes a one-element array, and "N" is the name that LoadParameterInfo
                ' later looks up for this item.
                ReDim ParameterName(0)
                ParameterName(0) = "N"
                ReDim ParameterType(0)
                ParameterType(0) = EvrenoConstants.ParameterType.ParameterTypeNumeric

            Case Else

                ' ParameterName and ParameterType are not touched here, so the caller must not
                ' rely on them when the result is False.
                TryBuildDateParameters = False
        End Select
    End Function

    ''' -----------------------------------------------------------------------------
    ''' Procedure   : StoreReportParameters
    ''' Description : Initialize parameter
    ''' -----------------------------------------------------------------------------
    Private Sub StoreReportParameters(ByVal strDomainName As String,
                                      ByRef varReportItems As Object,
                                      ByVal strDBName As String)

        Dim strReportItemID As String
        Dim varParamName As Object
        Dim varParamType As Object
        Dim iParamType As Short
        Dim varParamValue As Object = Nothing
        Dim dtStart As Date
        Dim dtEnd As Date
        Dim dtTemp As Date
        ' The interval type and value, the dates and varParamValue are declared once for the whole
        ' loop. An item whose ID matches none of the cases below therefore keeps the values set
        ' for the previous item.
        Dim eDateIntervalType As EvrenoConstants.DateInterval
        Dim nDateIntervalValue As Double

        ' Writes a default value for every parameter of each parameterized item in varReportItems.
        ' Each value is stored in strDBName under the given domain and the
        ' item's ID.
        If Not IsNothing(varReportItems) Then
            For i As Short = 0 To UBound(varReportItems)
                ' Items that are not parameterized are skipped entirely, and nothing is written
                ' for them.
                If varReportItems(i).IsParameterized Then
                    varParamName = varReportItems(i).ParameterName
                    varParamType = varReportItems(i).ParameterType
                    iParamType = varReportItems(i).ReportItemParameterType
                    strReportItemID = varReportItems(i).ReportID
                    ' And does not short-circuit, so both IsNothing checks are always evaluated.
                    ' Both arrays must exist before any value is stored.
                    If Not IsNothing(varParamName) And Not IsNothing(varParamType) Then
                        ' Parameter type 1 is handled as a date range and type 2 as a single
                        ' numeric value. Other types set no defaults in this Select.
                        Select Case iParamType
                            Case 1
                                Select Case strReportItemID
                                    Case "UserInsightReportItem2", "UserInsightReportItem3", "UserInsightReportItem17", _
                                             "UserInsightReportItem18", "UserInsightReportItem20"
                                        ' A negative interval value means the range ends now and
                                        ' starts earlier. Here "From" is seven units of
                                        ' DEFAULT_TIME_STAMP_DATE_OFFSET_TYPE before now, and "To"
                                        ' is now.
                                        eDateIntervalType = EvrenoConstants.DEFAULT_TIME_STAMP_DATE_OFFSET_TYPE
                                        nDateIntervalValue = -7
                                        dtStart = Now
                                        dtEnd = Now
                                    Case "UserInsightReportItem19", "UserInsightReportItem21"
                                        ' A positive value reverses the roles. "From" is now, and
                                        ' "To" is the date GetCalculatedDate derives from now with
                                        ' an interval of one month.
                                        eDateIntervalType = EvrenoConstants.DateInterval.DateIntervalMonth
                                        nDateIntervalValue = 1
                                        dtStart = Now
                                        dtEnd = Now
                                End Select
                            Case 2
                                Select Case strReportItemID
                                    Case "UserInsightReportItem16"
                                        ' The default N is 1, stored as a Short. The interval
                                        ' value is not reset here, so it keeps whatever a previous
                                        ' item in the loop set.
                                        varParamValue = CShort(1)
                                End Select
                        End Select

                        ' Each parameter name is stored in its own database call, paired with the
                        ' type at the same index j. varParamType must therefore have at least as
                        ' many elements as varParamName.
                        For j As Short = 0 To UBound(varParamName)
                            ' Names other than "From" and "To", such as "N", leave varParamValue
                            ' unchanged, so the value set in the type Select above is what gets
                            ' stored.
                            Select Case varParamName(j)
                                Case "From"
                                    ' The offset is applied to "From" only when the interval is
                                    ' negative. In that case "To" takes dtEnd directly, which is
                                    ' the mirror of the positive case below.
                                    If nDateIntervalValue < 0 Then
                                        GetCalculatedDate(eDateIntervalType,
                                                          nDateIntervalValue,
                                                          dtStart,
                                                          dtTemp)
                                    Else
                                        dtTemp = dtStart
                                    End If
                                    ' Dates are stored as ANSI date strings, and LoadParameterInfo
                                    ' converts them back with ConvertANSIDateStringToDate.
                                    varParamValue = ConvertDateToANSIDateString(dtTemp)
                                Case "To"
                                    If nDateIntervalValue < 0 Then
                                        dtTemp = dtEnd
                                    Else
                                        ' For a positive interval, "To" is computed from dtStart
                                        ' rather than dtEnd. Both were set to the same Now value
                                        ' above.
                                        GetCalculatedDate(eDateIntervalType,
                                                          nDateIntervalValue,
                                                          dtStart,
                                                          dtTemp)
                                    End If
                                    varParamValue = ConvertDateToANSIDateString(dtTemp)
                            End Select

                            ' Runs once per parameter name, including names that no case above
                            ' recognised, which then store the last value held in varParamValue.
                            StoreInsightReportItemParamValueInDB(strDBName,
                                                                 strDomainName,
                                                                 strReportItemID,
                                                                 varParamName(j),
                                                                 varParamType(j),
                                                                 varParamValue)
                        Next
                    End If
                End If
            Next
        End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Procedure   : LoadParameterInfo
    ''' Description : Get Parameterised insight report item
    ''' -----------------------------------------------------------------------------
    Private Sub LoadParameterInfo(ByRef varReportItems As Object,
                                  ByVal strDBName As String,
                                  ByVal strDomainName As String)

        Dim strItemID As String
        Dim varParamValue As Object = Nothing
        Dim iParamType As Short
        Dim iValueStatus As Short
        Dim dtValue As Date
        Dim strValue As String

        If Not IsNothing(varReportItems) Then
            ' Each parameterized item gets a ParameterInfo label such as "(From <date> To <date>)"
            ' or "(N = 1)". Items whose stored values are not found keep their previous label.
            For i As Short = 0 To UBound(varReportItems)
                If varReportItems(i).IsParameterized Then
                    strItemID = varReportItems(i).ReportID
                    iParamType = varReportItems(i).ReportItemParameterType
                    ' "To" is only looked up after a "From" value has been found. An item with a
                    ' stored "To" but no "From" gets no label at all.
                    If iParamType = 1 Then
                        ' The value read back is placed in varParamValue, and the next line tests
                        ' it for Nothing.
                        GetInsightReportItemParamValueFromDB(strDBName,
                                                             strItemID,
                                                             strDomainName,
                                                             "From",
                                                             iValueStatus,
                                                             varParamValue)

                        If Not IsNothing(varParamValue) Then
                            ' Concatenating a Date with & converts it to text in the current
                            ' culture's date format, so the label depends on the machine's
                            ' regional settings.
                            dtValue = ConvertANSIDateStringToDate(varParamValue)
                            strValue = "From" & Space(1) & dtValue

                            GetInsightReportItemParamValueFromDB(strDBName,
                                                                 strItemID,
                                                                 strDomainName,
                                                                 "To",
                                                                 iValueStatus,
                                                                 varParamValue)

                            If Not IsNothing(varParamValue) Then
                                dtValue = ConvertANSIDateStringToDate(varParamValue)
                                ' When no "To" value is found, the label keeps only the "From"
                                ' part, for example "(From <date>)".
                                strValue = strValue & _
                                               Space(1) & "To" & Space(1) & dtValue
                            End If

                            If Not ISEmpty(strValue) Then
                                varReportItems(i).ParameterInfo = "(" & strValue & ")"
                            End If
                        End If

                    ElseIf iParamType = 2 Then

                        ' Numeric items read a single value named "N", which matches the name that
                        ' TryBuildDateParameters defines and StoreReportParameters writes.
                        GetInsightReportItemParamValueFromDB(strDBName,
                                                             strItemID,
                                                             strDomainName,
                                                             "N",
                                                             iValueStatus,
                                                             varParamValue)

                        If Not IsNothing(varParamValue) Then
                            ' With the default written by StoreReportParameters, this gives "N =
                            ' 1", and the label becomes "(N = 1)".
                            strValue = "N" & " = " & varParamValue
                            varReportItems(i).ParameterInfo = "(" & strValue & ")"
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    '-----------------------------------------------------------------------------
    '----- Procedure   : ApplyReportDetails
    '----- Description : Set the primary report details of each report item
    '-----------------------------------------------------------------------------
    Private Sub ApplyReportDetails(ByRef objReportItemList As Object,
                                   ByVal strDomainName As String,
                                   ByVal strHostName As String)

        Dim strSelectedItem As String
        Dim strSourceDBName As String

        If Not IsNothing(objReportItemList) Then
            ' Every item in the list is passed to SetPrimaryReportInfo with its own ReportID and
            ' SourceDBName, and the item is updated in place.
            For i As Short = 0 To UBound(objReportItemList)
                strSelectedItem = objReportItemList(i).ReportID
                strSourceDBName = objReportItemList(i).SourceDBName

                SetPrimaryReportInfo(strSelectedItem,
                                     strDomainName,
                                     strHostName,
                                     strSourceDBName,
                                     objReportItemList(i))
            Next
        End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Procedure   : SetPrimaryReportInfo
    ''' Description : Set primary report id, full name and collection status
    ''' -----------------------------------------------------------------------------
    Private Sub SetPrimaryReportInfo(ByRef strReportID As String,
                                     ByRef strDomainName As String,
                                     ByRef strHostName As String,
                                     ByRef strSourceDBName As String,
                                     ByRef objReportItem As Object)

        Dim varReportNames As Object = Nothing
        Dim varPrimaryID As Object = Nothing
        Dim varFullName As Object = Nothing
        Dim varStatus As Object = Nothing

        ' If PrepareInsightItemParameters returns False for a report ID, the item's primary ID,
        ' full name and collection status are all left unchanged.
        If PrepareInsightItemParameters(strReportID, varReportNames) Then
            ' The report names are translated to primary IDs first. Both the full names and the
            ' collection statuses are derived from those IDs, so this step must come first.
            TranslateItems(varReportNames, varPrimaryID)
            objReportItem.PrimaryReportID = varPrimaryID
            ConvertArrayValues(varPrimaryID, varFullName)
            objReportItem.PrimaryReportFullName = varFullName
            ' Collection statuses are looked up in the item's own source database for this domain
            ' and host.
            FillReportStatuses(varPrimaryID,
                               strSourceDBName,
                               strDomainName,
                               strHostName,
                               varStatus)
            ' PrimaryReportID, PrimaryReportFullName and PrimaryReportCollectionStatus are
            ' parallel values, all derived from the same varPrimaryID.
            objReportItem.PrimaryReportCollectionStatus = varStatus
        End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Procedure   : BuildSourceSqlQueries
    ''' Description : Set the source SQL query of each report item
    ''' -----------------------------------------------------------------------------
    Private Sub BuildSourceSqlQueries(ByRef objReportItemList As Object,
                                      ByVal strDomainName As String,
                                      ByVal varHostName As Object,
                                      ByVal strClassName As String)

        Dim strSelectedItem As String
        Dim strSQL As String
        Dim varPrimaryReportID As Object

        If Not IsNothing(objReportItemList) Then
            For i As Short = 0 To UBound(objReportItemList)
                strSelectedItem = objReportItemList(i).ReportID
                ' PrimaryReportID is only filled by ApplyReportDetails, so it must have run first
                ' for the source query to include the primary reports.
                varPrimaryReportID = objReportItemList(i).PrimaryReportID
                ' This uses the overload that takes the class name. The detail query below
                ' uses the one without it.
                strSQL = BuildInsightReportQuery(strSelectedItem,
                                                 strDomainName,
                                                 CStr(varHostName),
                                                 strClassName,
                                                 varPrimaryReportID)

                ' The result is stored per item, leaving ReportDisplaySQLQuery and
                ' DetailReportDisplaySQLQuery untouched.
                objReportItemList(i).SourceSQLQuery = strSQL
            Next
        End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Procedure   : BuildDisplaySqlQueries
    ''' Description : Set the display SQL query of each report item
    ''' -----------------------------------------------------------------------------
    Private Sub BuildDisplaySqlQueries(ByRef objReportItemList As Object,
                                       ByVal strDomainName As String,
                                       ByVal strHostName As String,
                                       ByVal strTableName As String)

        Dim strSelectedItem As String
        Dim strSQL As String

        If Not IsNothing(objReportItemList) Then
            For i As Short = 0 To UBound(objReportItemList)
                strSelectedItem = objReportItemList(i).ReportID
                ' The display query does not use PrimaryReportID, so this can run before or after
                ' ApplyReportDetails.
                strSQL = BuildPropertyValueQuery(strSelectedItem,
                                                 strDomainName,
                                                 strHostName,
                                                 strTableName)

                objReportItemList(i).ReportDisplaySQLQuery = strSQL
            Next
        End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Procedure   : BuildDetailDisplayQueries
    ''' Description : Set the detail display SQL query of each report item
    ''' -----------------------------------------------------------------------------
    Private Sub BuildDetailDisplayQueries(ByRef objReportItemList As Object,
                                          ByVal strDomainName As String,
                                          ByVal strHostName As String)

        Dim strSelectedItem As String
        Dim strSQL As String
        Dim varPrimaryReportID As Object

        If Not IsNothing(objReportItemList) Then
            For i As Short = 0 To UBound(objReportItemList)
                strSelectedItem = objReportItemList(i).ReportID
                ' Like the source query, this one uses PrimaryReportID, so it depends on
                ' ApplyReportDetails having run first.
                varPrimaryReportID = objReportItemList(i).PrimaryReportID
                ' This four-argument overload takes no class name, unlike the source query
                ' above.
                strSQL = BuildInsightReportQuery(strSelectedItem,
                                                 strDomainName,
                                                 strHostName,
                                                 varPrimaryReportID)

                objReportItemList(i).DetailReportDisplaySQLQuery = strSQL
            Next
        End If
    End Sub

    '-----------------------------------------------------------------------------
    '----- Procedure   : GetEnumFilePath
    '----- Description : Get the path of a file in the application folder
    '-----------------------------------------------------------------------------
    Private Function GetEnumFilePath(ByRef strFileName As String) As String

        Dim strSearchBase As String

        ' A separator is added only when AppPath lacks a trailing backslash. "C:\App" and
        ' "C:\App\" both give "C:\App\EVRENOEnum.ark".
        strSearchBase = AppPath & IIf(Right(AppPath, 1) = "\", "", "\") & strFileName
        ' The name is appended as given, so a name that already starts with a backslash produces a
        ' doubled separator.
        GetEnumFilePath = strSearchBase
    End Function

    ''' -----------------------------------------------------------------------------
    ''' Procedure   : SetCachedValue
    ''' Description : Store the given value
    ''' -----------------------------------------------------------------------------
    Private Sub SetCachedValue(ByRef strValue As String)

        ' The parameter is ByRef but is only read here, so the caller's variable is not changed.
        Me._cachedValue = strValue
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Procedure    : constructor
    ''' Description : constructor
    ''' -----------------------------------------------------------------------------
    Public Sub New()

        MyBase.New()

        ' A new instance starts with an unknown report type and marked as not coming from a quick
        ' report, until a caller sets these.
        ReportTypeSetting = ReportTypeEnum.ReportTypeUnknown
        IsFromQuickReport = False
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' Procedure    : RefreshData
    ''' Description : Refresh data
    ''' -----------------------------------------------------------------------------
    Public Function RefreshData(ByRef strReportID As String,
                                    ByRef iReportType As Short,
                                    ByRef strDatabaseName As String,
                                    ByRef strTargetDomain As String,
                                    ByRef strTargetHost As String,
                                    ByRef varFilterClassName As Object) As Boolean

        Dim strWhere As String
        Dim arrTableList() As String = Nothing
        Dim i As Short

        Try
            ' An empty report ID or database name leaves the function without a value set, so it
            ' returns False without logging. The Finally block still runs.
            If ISEmpty(strReportID) Or ISEmpty(strDatabaseName) Then Exit Function

            ' GetTableName supplies every table that holds this report's collected rows. If it
            ' returns Nothing, UBound below throws and the Catch returns False.
            arrTableList = GetTableName(strReportID)
            strWhere = "[HostName] = " & Quotes(strTargetHost)
            ' Report type 3 filters by host only, so its rows are deleted for every domain of that
            ' host. All other types are also restricted to the target domain.
            If iReportType <> 3 Then
                strWhere = strWhere & " AND " & _
                                "[DomainName] = " & Quotes(strTargetDomain)
            End If

            For i = 0 To UBound(arrTableList)
                Zap(arrTableList(i), strDatabaseName, strWhere)
            Next i

            ' The status row is always matched on domain, host and report ID, including for type 3
            ' reports.
            Zap("tblStatus",
                strDatabaseName,
                "[DomainName]=" & Quotes(strTargetDomain) & _
                    " AND [HostName]=" & Quotes(strTargetHost) & _
                        " AND [ReportID]=" & Quotes(strReportID))

            ' Only the general user report also clears the cached enumeration entries. These
            ' are held in the EVRENOEnum.ark file next to the application, one delete per
            ' filter class for this host.
            If strReportID = GeneralReportId Then
                If Not IsNothing(varFilterClassName) Then
                    For i = 0 To UBound(varFilterClassName)
                        ' The enum file path is passed where the other calls pass a database name.
                        ' Each filter class name gives one delete for this host only, with no
                        ' domain condition.
                        Zap("tblADEnum",
                            GetEnumFilePath("EVRENOEnum.ark"),
                            "[HostName] =" & Quotes(strTargetHost) & _
                                " AND [ClassName] = " & _
                                    Quotes(varFilterClassName(i)))
                    Next
                End If
            End If
            ' True is reached only when every delete has completed without throwing. Any exception
            ' jumps to the Catch, so some tables may already be cleared when False is returned.
            RefreshData = True
        Catch ex As Exception
            ' In a VB.NET Catch block, Err is filled from the caught exception, so its number and
            ' description are logged under LogSourceName with the procedure name.
            ReportDatabaseUtilities.WriteToLog(Err.Number,
                        Err.Description,
                        LogSourceName,
                        "RefreshData")
            RefreshData = False
        Finally
            ' This only releases the local array reference and does not affect the returned value.
            If Not IsNothing(arrTableList) Then
                arrTableList = Nothing
            End If
        End Try
    End Function

End Class
