Option Explicit On

Imports EVRENOManager60.EVRENOBuiltinReportData
Imports EvrenoReporting

Partial Public Class Site

  ' This method will return all the builtin report names & report identifier
  Public ReadOnly Property GetBuiltinReportNames() As String()

    Get
      Dim arrBuiltinReportNames() As String = Nothing
      ReDim arrBuiltinReportNames(0)

      ' The format is "Title;ID". This ID must match the cases in GetReportDescription,
      ' GetReportName, InitInsightReportItem, InitPrimaryReportIDForBuiltinReportItem,
      ' GetBRItemDefaultSelectFields and GetBuiltinReportSQLQuery.
      arrBuiltinReportNames(0) = "List of all the Sites in a Forest;BRSiteReportItem1"

      GetBuiltinReportNames = arrBuiltinReportNames
    End Get
  End Property

  'Description: This function gets the builtin report related descriptions
  'Arguments:   *IN strReportID (Report ID for the current request)
  'Purpose:     Gets the builtin report related descriptions by passing the ReportID, 
  '             to be displayed in the Datalist. 
  Public ReadOnly Property GetReportDescription(ByVal strReportID As String) As String
    Get
      GetReportDescription = String.Empty
      ' An unknown ID gives an empty description.
      Select Case strReportID
        Case "BRSiteReportItem1"
          GetReportDescription = "Displays the list of all the Sites in a forest."
      End Select
    End Get
  End Property

  ' This method will initialize the builtin report item object with respective details/values/attributes
  Public Sub GetBRItemObjectForSelectedBRReport(ByVal strReportID As String, ByRef objBRItemObject As Object)
    ' Order matters here. The object must be created first, and PrimaryReportID must be set by
    ' InitPrimaryReportInfoForBRItemObject before StoreBRItemDefaultFields reads it. Errors are
    ' logged and swallowed, so the caller may get a partly filled object or Nothing.
    Try
      ' Initialise builtin report Obejct for given reportID
      InitializeBuiltinReportObject(strReportID, objBRItemObject)
      'Set default parameter for builtin reports
      StoreDefaultParamsForBRItemObject(objBRItemObject)
      'Check the Parameter Datatype if it is parameterised
      SetBuiltinReportItemParameterDataTypeInfo(objBRItemObject)
      'Get PrimaryReportInfo & StoreInBRItemObject
      InitPrimaryReportInfoForBRItemObject(objBRItemObject)
      'get & stores the details of the columns selected for particular builtin report
      StoreBRItemDefaultFields(objBRItemObject)
    Catch ex As Exception
      WriteToLog(0, ex.Message, strClassNAME, "GetBRItemObjectForSelectedBRReport")
    End Try
  End Sub

  ' This method will initialize the builtin report item object with respective details/values/attributes
  Private Sub InitializeBuiltinReportObject(ByVal strReportID As String, ByRef objBRItemObject As Object)
    Try
      Dim strReportName As String
      ' Get the report name using the builtin reportId
      strReportName = GetReportName(strReportID)

      ' This replaces whatever the caller passed in; because the parameter is ByRef, the new
      ' object reaches the caller.
      objBRItemObject = New BuiltinReportItem
      ' Initialise builtin report Obejct for given reportID
      InitInsightReportItem(strReportName, strReportID, objBRItemObject)
    Catch ex As Exception
      WriteToLog(0, ex.Message, strClassNAME, "InitializeBuiltinReportObject")
    End Try
  End Sub

  ' Gets the builtin report name for the builtin reportId
  Private ReadOnly Property GetReportName(ByVal strReportID As String) As String
    Get
      ' An unknown ID returns Nothing.
      Select Case strReportID
        Case "BRSiteReportItem1"
          GetReportName = "List of all the Sites in a Forest"
      End Select
    End Get
  End Property

  'Description: This function initializes the report information object (structure) for the report
  'Arguments:   *IN strReportName (Report name)
  '             *IN strReportID (Report ID for the current request)
  '             *IN/OUT objReportItmRecord (Report item record which holds the user selection of the report)
  'Purpose:     It intializes the report information object (structure) for the report,
  '             by clearing all the variables. It also stores the information such as 
  '             ReportID, ReportName, ReportType, Primary ReportID if any.
  Private Sub InitInsightReportItem(ByVal strReportName As String, ByVal strReportID As String, ByRef objReportItmRecord As Object)

    Dim varParameterNames As Object
    Dim varParameterTypes As Object
    Dim blnParameterised As Boolean
    Dim blnContainerSelectionAllowed As Boolean
    Dim iReportType As Integer
    Dim iParameterDataType As Integer
    Try

      varParameterNames = Nothing
      varParameterTypes = Nothing

      ' Assign the BRItem values based required by Info Architect methods
      If Not objReportItmRecord Is Nothing Then
        Select Case strReportID
          Case "BRSiteReportItem1"
            blnParameterised = False
            blnContainerSelectionAllowed = False
            ' An unknown ID leaves the type at 0 and both flags False.
            iReportType = 2
        End Select

        GetBuiltinReportItemParameterInfo(strReportID, varParameterNames, varParameterTypes)

        objReportItmRecord.ReportID = strReportID
        objReportItmRecord.ReportName = strReportName

        objReportItmRecord.PrimaryReportID = String.Empty
        objReportItmRecord.ReportType = iReportType
        objReportItmRecord.IsParameterized = blnParameterised
        objReportItmRecord.ReportItemParameterType = iParameterDataType
        objReportItmRecord.IsContainerSelectionBRItem = blnContainerSelectionAllowed
        objReportItmRecord.ParameterName = varParameterNames
        objReportItmRecord.ParameterType = varParameterTypes
      End If

    Catch ex As Exception
      WriteToLog(0, ex.Message, strClassNAME, "InitInsightReportItem")
    End Try
  End Sub

  ' This method will if possible get the builtin report item parameter names 
  ' and parameter types [Container, OU, User name ..etc]
  Private Sub GetBuiltinReportItemParameterInfo(ByVal strReportID As String, ByRef varBRItemParameterNames As Object, ByRef varBRItemparameterTypes As Object)
    Try

      ' Both parameter arrays always end up Nothing; the built-in report here takes no parameters.
      If Not ISEmpty(strReportID) Then
        varBRItemParameterNames = Nothing
        varBRItemparameterTypes = Nothing

      End If
    Catch ex As Exception
      WriteToLog(0, ex.Message, strClassNAME, "GetBuiltinReportItemParameterInfo")
    End Try
  End Sub

  'Description: Loads the default parameters for the builtin report item.
  'Parameters: *IN/OUT objBuiltReportColsInfo(BuiltinReportItem object)
  'Return:     None
  Private Sub StoreDefaultParamsForBRItemObject(ByRef objBuiltReportColsInfo As Object)
    Dim strBuiltinReportID As String = String.Empty
    Try
      If Not objBuiltReportColsInfo Is Nothing Then
        If CBool(objBuiltReportColsInfo.IsParameterized) Then

        End If
      End If
    Catch ex As Exception
      WriteToLog(0, ex.Message, strClassNAME, "StoreDefaultParamsForBRItemObject")
    End Try
  End Sub

  ' This method will initialise the Primary report information for 
  ' BrItem object, which is required by the InfoArchitect tool.
  Private Sub InitPrimaryReportInfoForBRItemObject(ByRef objBuiltinReportItem As Object)
    Dim varArrReportID As Object = Nothing
    Dim varArrReportName As Object = Nothing
    Dim varArrFullQualString As Object = Nothing
    Try

      ' The lookup goes in three steps. The built-in ID gives short names ("Location"), those give
      ' report IDs ("SiteReport2"), and those give full names ("Sites-Location"). PrimaryReportID
      ' ends up holding the report IDs.
      If InitPrimaryReportIDForBuiltinReportItem(CStr(objBuiltinReportItem.ReportID), varArrReportName) Then
        SetPrimaryReportIDListForBuiltinReportItemObj(varArrReportName, varArrReportID)
        objBuiltinReportItem.PrimaryReportID = varArrReportID
        MapPrimaryReportIDListWithReportNamesOfBuiltinReports(varArrReportID, varArrFullQualString)
        objBuiltinReportItem.PrimaryReportFullName = varArrFullQualString
      End If
    Catch ex As Exception
      WriteToLog(0, ex.Message, strClassNAME, "InitPrimaryReportInfoForBRItemObject")
    Finally
      varArrReportID = Nothing
      varArrReportName = Nothing
      varArrFullQualString = Nothing

    End Try
  End Sub


    'Description: This function will assign the IDs of the Primary report(s) (such as SiteReport2)
    '             to be used for this builtin report to the Array passed in.
    'Parameters: *IN varPrimaryReportName (Array of variant Primary report names)
    '            *IN/OUT varPrimaryReportID (Array of variant Primary report ID)
    Private Sub SetPrimaryReportIDListForBuiltinReportItemObj(ByRef varPrimaryReportName As Object, _
                                                                    ByRef varPrimaryReportID As Object)

        ' The output is reset first, so when the input is Nothing the output stays Nothing.
        If Not IsNothing(varPrimaryReportID) Then
            varPrimaryReportID = Nothing
        End If

        If Not IsNothing(varPrimaryReportName) Then

            ReDim varPrimaryReportID(UBound(varPrimaryReportName))
            Dim count As Short
            Dim strPrimaryReportName As String
            Dim strPrimaryReportID As String
            For count = 0 To UBound(varPrimaryReportName)
                strPrimaryReportName = CStr(varPrimaryReportName(count))
                ' For example, "Location" becomes "SiteReport2"; an unmatched name becomes an
                ' empty string.
                strPrimaryReportID = GetPrimaryReportNameForBRItem(CStr(varPrimaryReportName(count)))
                varPrimaryReportID(count) = strPrimaryReportID
            Next

        End If

    End Sub

    'Description: This function will come up with the names of the Primary report(s) (such as Sites-Location)
    '             to be used for this builtin report.
    'Parameters: *IN varPrimaryReportID (Array of variant Primary report ID)
    '            *IN/OUT varPrimaryReportFullName (Array of variant Primary Report Names)
    Private Sub MapPrimaryReportIDListWithReportNamesOfBuiltinReports(ByRef varPrimaryReportID As Object, _
                                                                            ByRef varPrimaryReportFullName As Object)

        If Not IsNothing(varPrimaryReportFullName) Then
            varPrimaryReportFullName = Nothing
        End If

        If Not IsNothing(varPrimaryReportID) Then

            ReDim varPrimaryReportFullName(UBound(varPrimaryReportID))
            Dim count As Short
            Dim strPrimaryReportFullName As String
            Dim strPrimaryReportID As String
            For count = 0 To UBound(varPrimaryReportID)
                strPrimaryReportID = CStr(varPrimaryReportID(count))
                ' For example, "SiteReport2" becomes "Sites-Location".
                strPrimaryReportFullName = GetPrimaryReportFullName(strPrimaryReportID)
                varPrimaryReportFullName(count) = strPrimaryReportFullName
            Next

        End If

    End Sub

    'Description: Gets the primary report ID for the given report name (such as Sites-Location).
    'Parameters: *IN strPrimaryReportName (Report name)
    'Return:     Primary report ID
    Private ReadOnly Property GetPrimaryReportNameForBRItem(ByVal strPrimaryReportName As String) As String
        Get
            GetPrimaryReportNameForBRItem = String.Empty
            Dim strName As String = Trim(strPrimaryReportName)
            ' Only the text after the first hyphen is matched, so "Sites-Location",
            ' "Site-Location" and "Location" all give "SiteReport2". Anything unmatched returns an
            ' empty string.
            If InStr(strName, "-") <> 0 Then
                strName = Mid(strName, InStr(strName, "-") + 1)
            End If
            Select Case strName
                Case "General"
                    GetPrimaryReportNameForBRItem = "SiteReport1"
                Case "Location"
                    GetPrimaryReportNameForBRItem = "SiteReport2"
                Case "Object"
                    GetPrimaryReportNameForBRItem = "SiteReport3"
                Case "Security"
                    GetPrimaryReportNameForBRItem = "SiteReport4"
                Case "Auditing"
                    GetPrimaryReportNameForBRItem = "SiteReport5"
                Case "Group Policy"
                    GetPrimaryReportNameForBRItem = "SiteReport6"
                Case "Delegated Permissions"
                    GetPrimaryReportNameForBRItem = "SiteReport7"
            End Select
        End Get
    End Property

    'Description: This function will fill in the primary report(s) used by the builtin report.
    'Parameters: *IN strReportID (builtin report ID)
    '            *IN/OUT varPrimaryReportName (array of variant primary report names)
    'Return:     True or False depending on success or failure.
    Private Function InitPrimaryReportIDForBuiltinReportItem(ByVal strReportID As String, _
                                                                ByRef varPrimaryReportName As Object) As Boolean
        Dim blnRetVal As Boolean = True

        If Not IsNothing(varPrimaryReportName) Then
            varPrimaryReportName = Nothing
        End If

        Try
            Select Case strReportID
                Case "BRSiteReportItem1"
                    ' The Location tab is the only primary report behind this built-in report.
                    ReDim varPrimaryReportName(0)
                    varPrimaryReportName(0) = "Location"
                Case Else
                    blnRetVal = False
            End Select
            ' If an exception is thrown, this assignment is skipped and the function returns
            ' False.
            InitPrimaryReportIDForBuiltinReportItem = blnRetVal
        Catch ex As Exception
            WriteToLog(0, ex.Message, strClassNAME, "GetPrimaryReportNameForBRItem")
        End Try

    End Function

  ' This method gets & stores the details of the columns selected for particular builtin report
  Private Sub StoreBRItemDefaultFields(ByRef objBRItemObject As Object)
    Dim intFieldCnt As Integer, intReportCnt As Integer, intUBound As Integer
    Dim varDefaultFields As Object = Nothing
    Dim varTableNames As Object = Nothing
    Dim strFields As String = String.Empty
    Try
      Dim strReportID As String
      Dim varFields As Object

      ' This reads the PrimaryReportID set earlier. DefaultFields holds one field array per
      ' primary report.
      GetPrimaryReportDefaultFields(objBRItemObject.PrimaryReportID, varDefaultFields)
      objBRItemObject.DefaultFields = varDefaultFields
      objBRItemObject.DefaultSelectFields = GetBRItemDefaultSelectFields(objBRItemObject.ReportID)
      GetPrimaryReportTableNames(objBRItemObject.PrimaryReportID, varTableNames)
      objBRItemObject.PrimaryReportTableName = varTableNames

      strReportID = CStr(objBRItemObject.ReportID)
      ' With the single primary report SiteReport2, this builds "[Object Name],[Fully qualified
      ' domain name of object],[Location]".
      For intReportCnt = 0 To UBound(varDefaultFields)
        varFields = varDefaultFields(intReportCnt)
        If Not IsNothing(varFields) Then
          intUBound = UBound(varFields)
          For intFieldCnt = 0 To intUBound
            strFields = strFields & "[" & varFields(intFieldCnt) & "]"
            If intFieldCnt < intUBound Then
              strFields = strFields & ","
            End If
          Next
        End If
      Next
      ' The field list is stored in ARKADBRRpt.ark, keyed by report ID and class name.
      StoreBRItemDefaultFieldsInDB(GetFilePath("ARKADBRRpt.ark"), strReportID, strClassNAME, strFields)
    Catch ex As Exception
      WriteToLog(0, ex.Message, strClassNAME, "StoreDefaultFieldsForBRItemObject")
    Finally
      varDefaultFields = Nothing
    End Try
  End Sub

  ' This method gets the table names of the primary reports
  Private Sub GetPrimaryReportTableNames(ByVal varPrimaryReportID As Object, ByRef varTableNames As Object)
    If Not ISEmpty(CStr(varTableNames)) Then
      varTableNames = Nothing
    End If
    Dim intCnt As Integer
    Try
      ReDim varTableNames(UBound(varPrimaryReportID))
      For intCnt = 0 To UBound(varPrimaryReportID)
        ' Only the first table of each primary report is used, for example SiteReport2 gives
        ' tblSiteLocation. Exceptions are logged, which can leave the array partly filled.
        varTableNames(intCnt) = GetTableName(CStr(varPrimaryReportID(intCnt)))(0)
      Next
    Catch ex As Exception
      WriteToLog(0, ex.Message, strClassNAME, "GetPrimaryReportTableNames")
    End Try
  End Sub

  ' This method gets the default fields of the primary reports
  Private Sub GetPrimaryReportDefaultFields(ByVal varPrimaryReportID As Object, ByRef varDefaultFields As Object)
    If Not ISEmpty(CStr(varDefaultFields)) Then
      varDefaultFields = Nothing
    End If
    Dim intCnt As Integer
    Try
      ReDim varDefaultFields(UBound(varPrimaryReportID))
      For intCnt = 0 To UBound(varPrimaryReportID)
        ' The default report type -1 is used, so no Domain Name column is added in front.
        varDefaultFields(intCnt) = GetAllFields(CStr(varPrimaryReportID(intCnt)))
      Next
    Catch ex As Exception
      WriteToLog(0, ex.Message, strClassNAME, "GetPrimaryReportDefaultFields")
    End Try
  End Sub

  Public Function IsParameterisedBRItem(ByVal strReportID As String) As Boolean
    Dim blnParameterised As Boolean
    Try
      Select Case strReportID
        Case "BRSiteReportItem1"
          ' An unknown ID also returns False.
          blnParameterised = False
      End Select
      IsParameterisedBRItem = blnParameterised
    Catch ex As Exception
      WriteToLog(0, ex.Message, strClassNAME, "IsParameterisedBRItem")
    End Try
  End Function

  Public Function IsContainerSelectionBRItem(ByVal strReportID As String) As Boolean
    Try
      ' Returns False for every report ID.
      Dim blnContainerSelectionAllowed As Boolean = False
      IsContainerSelectionBRItem = blnContainerSelectionAllowed
    Catch ex As Exception
      WriteToLog(0, ex.Message, strClassNAME, "IsContainerSelectionBRItem")
    End Try
  End Function

  'Description: This function checks the parameter information of the builtin report item.
  '             It must be overridden everytime the builtin has Parameter information associated with it.
  Private Sub SetBuiltinReportItemParameterDataTypeInfo(ByRef objBuiltReportColsInfo As BuiltinReportItem)
    If Not IsNothing(objBuiltReportColsInfo) Then
      If objBuiltReportColsInfo.IsParameterized Then
      End If
    End If
  End Sub

  ' Gets the default columns to select for the builtin report
  Private ReadOnly Property GetBRItemDefaultSelectFields(ByVal varReportID As Object) As Object
    Get
      Select Case varReportID
        Case "BRSiteReportItem1"
          ' These are the SiteReport2 columns; an unknown ID returns Nothing.
          GetBRItemDefaultSelectFields = New Object() {"Object Name", "Fully qualified domain name of object", "Location"}
      End Select
    End Get
  End Property

  'Description: This function gets the SQL query for the builtin report
  'Parameters: *IN strDomain, *IN strHost (Domain and Host for which the Sql Query has to be created)
  '            *IN strBRParametersDBName (database holding the builtin report parameters)
  '            *IN/OUT objBRItemObject (builtin report item object)
  'Return:     *Consolidated Built in Reports SQL query
  'Precondition: One of the Report should be collected.
  Public Function GetBuiltinReportSQLQuery(ByVal strDomain As String, ByVal strHost As String, ByVal strBRParametersDBName As String,
                                                ByRef objBRItemObject As Object) As String
    Dim strFullQualString As String = ""
    Dim strWhereClause As String = ""
    Dim strQualString As String = ""
    Dim strBuiltinReportQuery As String = ""
    Dim strSingleReportSQLQuery As String = ""
    Dim strSelectClause As String = ""

    Dim varFullReportName As Object
    Dim varPrimaryReportID As Object
    Dim strReportID As String

    ' Element 0 of PrimaryReportTableName is tblSiteLocation for the only built-in report.
    varFullReportName = objBRItemObject.PrimaryReportTableName
    varPrimaryReportID = objBRItemObject.PrimaryReportID
    strReportID = objBRItemObject.ReportID

    Select Case strReportID

      ' Sites Report related BR
      Case "BRSiteReportItem1"
        '####################################################################################
        ' Collect the Builtin Report report information 
        ' Get the list of fields to SELECT, table names, Filter condition etc
        '#################################################################################

        GetConsolidatedFieldsForBuiltinReport(strReportID, strBRParametersDBName, strSelectClause)
        strFullQualString = "SELECT " & strSelectClause & " FROM " & varFullReportName(0)

        ' Setup where clause for Domain and host
        strWhereClause = "WHERE [DomainName] = " & Quotes(strDomain) &
                " AND [HostName] = " & Quotes(strHost)

    End Select
    ' An unknown ID returns an empty string. Otherwise the result is "SELECT ... FROM
    ' tblSiteLocation WHERE [DomainName] = ... AND [HostName] = ...", followed by trailing spaces
    ' from the two empty parts.
    If Not ISEmpty(strFullQualString) Then
      strSingleReportSQLQuery = strFullQualString & Space(1) & strWhereClause & Space(1) & _
                                          strQualString & Space(1) & strBuiltinReportQuery
    End If

    GetBuiltinReportSQLQuery = strSingleReportSQLQuery
  End Function


End Class
