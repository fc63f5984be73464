Option Explicit On
Imports EVRENOManager60.Support
Imports MelteRio.Schema
Imports System.Text
Imports EvrenoReporting

''' <summary>
''' Collects directory data for object-based custom reports. It merges the per-tab tables into one
''' table named after the report and builds SELECT queries filtered to the current domain and host.
''' Connection values set through the write-only properties are handed to each collector.
''' </summary>
<System.Runtime.InteropServices.ProgId("CustomReport_NET.CustomReport")> _
Public Class CustomReport

#Region "Private Variables"
    Dim cstrAppPath As String
    Dim cstrHostName As String
    Dim cstrTargetHostName As String
    Dim cstrDomainName As String
    Dim cstrUserName As String
    Dim cstrPassword As String
    Dim ConnectAsString As String
    Private Const cstrClassName As String = "CustomReport"
    Private cstrAppInstallFolderPath As String
    Dim cstrDBPath As String
    ''' <summary>
    ''' Table in the custom database that lists a report's dynamic attributes. A report counts as
    ''' dynamic when this table has rows for it.
    ''' </summary>
    Private strDynamicInfoTableName As String = "tblCustomReportDynamicAttributesInfo"

    ''' <summary>
    ''' Table holding the collected dynamic attribute values. It is joined into the merged report.
    ''' </summary>
    Private strDynamicReportTableName As String = "tblDynamic"

    Dim mblnISDynamicReport As Boolean = False
#End Region

    ''' <summary>
    ''' Property that sets/returns application installation path 
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property AppInstallFolderPath() As String
        Get
            Return cstrAppInstallFolderPath
        End Get
        Set(ByVal Value As String)
            cstrAppInstallFolderPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Property that sets/return target host name
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property TargetHostName() As String
        Get
            Return cstrTargetHostName
        End Get
        Set(ByVal Value As String)
            cstrTargetHostName = Value
        End Set
    End Property

    ''' <summary>
    ''' Property that sets/returns application install path
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property AppPath() As String
        Get
            Return cstrAppPath
        End Get
        Set(ByVal Value As String)
            cstrAppPath = Value
            ' Also sets the shared EvrenoConstants.gstrAppPath, so other code reading that value
            ' sees this path.
            EvrenoConstants.gstrAppPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Property that sets Host Name
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property HostName() As String
        Set(ByVal Value As String)
            cstrHostName = Value
        End Set
    End Property

    ''' <summary>
    ''' Property that sets User Password
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal Value As String)
            cstrPassword = Value
        End Set
    End Property

    ''' <summary>
    ''' Property that sets domain name
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property DomainName() As String
        Set(ByVal Value As String)
            cstrDomainName = Value
        End Set
    End Property

    ''' <summary>
    ''' Property that sets User Name
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal Value As String)
            cstrUserName = Value
        End Set
    End Property

    ''' <summary>
    ''' Function used to retrieve query on the basis of report ID 
    ''' </summary>
    ''' <param name="strReportID">the report id</param>
    ''' <value></value>
    ''' <returns>Query for the specified report as string</returns>
    ''' <remarks>
    ''' Private Docs. 16 Aug 2012 - Defaultquery Property
    ''' Parameters            : strReportID - ReportID 
    ''' Local Variables Used  : strDefaultQuery - Holds Query for the specified 
    '''                         report.
    '''                         strAllFields - Holds the Fields of the specified
    '''                         report.
    '''                         strCondition - Holds the FROM statement for the
    '''                         specified report.
    ''' Purpose               : This Property gets the Default Query for a 
    '''                         Particular report
    ''' Return                : strDefaultQuery 
    ''' </remarks>
    Default Public ReadOnly Property DefaultQuery(ByVal strReportID As String) As String
        Get
            ' Default property: obj(id) returns this query. It applies no filter criteria. It is
            ' empty when either the field list or the FROM statement is empty.
            Dim strDefaultQuery As String = String.Empty
            Dim strAllFields As String = Me.Fields(strReportID)
            Dim strCondition As String = Me.SQLFromStatementOfCustomReport(strReportID)
            If Not ReportDatabaseUtilities.ISEmpty(strAllFields) And Not ReportDatabaseUtilities.ISEmpty(strCondition) Then
                strDefaultQuery = "Select " & strAllFields & strCondition
            End If
            Return strDefaultQuery
        End Get
    End Property

    ''' <summary>
    ''' Function used to get default query
    ''' </summary>
    ''' <param name="strReportID">the report id</param>
    ''' <value></value>
    ''' <returns>Query for the specified report as string</returns>
    ''' <remarks>
    ''' Private Docs. 16 Aug 2012 - Query Property
    ''' Parameters            : strReportID - ReportID 
    ''' Local Variables Used  : Q - Loop variable
    '''                         strQuery - Holds Query to be created
    '''                         strDBName - Holds database name
    '''                         objElement - Holds report criteria
    '''                         objErrorInfo - Holds the error details of the
    '''                         report criteria
    '''                         objAllFields - Holds all the fields of the 
    '''                         specified report
    '''                         strTempCriteria - Holds any temporary report
    '''                         conditions
    '''                         strReportCriteria - Holds report criteria of
    '''                         specified report
    '''                         strFields - Holds fields of the specified report
    '''                         strCondition - Holds FROM statement of the specified 
    '''                         report
    ''' Purpose               : This Property gets the Default Query for a particular 
    '''                         report
    ''' Return                : strQuery
    ''' </remarks>
    Public ReadOnly Property Query(ByVal strReportID As String) As String
        Get
            On Error GoTo gerror
            Dim Q As Integer
            Dim strQuery As String, strDbName As String
            Dim objElement As Object = Nothing, objAllFields As Object, objErrorInfo As Object = Nothing
            Dim strTempCriteria As String = ""
            Dim strReportCriteria As String = ""
            Query = String.Empty
            Dim strFields As String = Me.Fields(strReportID)
            Dim strCondition As String = Me.SQLFromStatementOfCustomReport(strReportID)
            ' The criteria come back as an array of condition fragments. They are joined with
            ' single spaces, which leaves a trailing space.
            Call GetReportFilterCriteria(GetDMManagementDBName("EVRENOSettings.src"), strReportID, _
                                    2, _
                                    EvrenoConstants.FilterOutputFormat.FilterConditionOutputFormatArray, _
                                    objElement)

            If Not IsNothing(objElement) Then
                For Q = 0 To UBound(objElement, 1)
                    strReportCriteria = strReportCriteria & objElement(Q) & Space(1)
                Next
            End If

            objAllFields = Me.GetAllFields(strReportID)
            ' A criteria validation failure is only recorded in the report database. The query
            ' below is still built with the same criteria appended.
            If Not ReportDatabaseUtilities.IsValidReportCriteria(objElement, objAllFields, objErrorInfo, GetDMManagementDBName(String.Empty), GetAnalysisDBName("EVRENOErrorLog.Log")) Then
                If Not IsNothing(objErrorInfo) Then
                    strDbName = GetDbName(strReportID)
                    If Not ReportDatabaseUtilities.ISEmpty(strDbName) Then
                        Call ReportDatabaseUtilities.SetErrorInfo(strDbName, Me.cstrHostName, cstrTargetHostName, _
                                    strReportID, "Apply report criteria", objErrorInfo(0), objErrorInfo(1), _
                                    cstrClassName, "Query")
                    End If
                End If
            End If
' This is also reached after an error through Resume. The query is then built from whatever fields
' and criteria were gathered before the failure.
gexit:
            If Not String.IsNullOrEmpty(strFields) And Not String.IsNullOrEmpty(strCondition) Then
                strQuery = "SELECT " & strFields & strCondition
                If Not IsNothing(objElement) Then
                    ' The criteria are joined with AND because the FROM statement already opens a
                    ' WHERE clause for domain and host. Example: "SELECT [A],[B] From [R] where
                    ' [DomainName] = Quotes(d) and [HostName] = Quotes(h) AND <criteria> ".
                    strQuery = strQuery & " AND " & strReportCriteria
                End If
                strQuery = strQuery & strTempCriteria
                Query = strQuery
            End If
            If Not IsNothing(objErrorInfo) Then
                objErrorInfo = Nothing
            End If
            If Not IsNothing(objAllFields) Then
                objAllFields = Nothing
            End If
            If Not IsNothing(objElement) Then
                objElement = Nothing
            End If
            Exit Property
gerror:
            Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, cstrClassName, "Query")
            Resume gexit
        End Get
    End Property

    ''' <summary>
    ''' Property used to get the SQL FROM statement of the custom report
    ''' </summary>
    ''' <param name="strTableName">The Table name</param>
    ''' <returns>sql statement</returns>
    ''' <remarks></remarks>
    Private ReadOnly Property SQLFromStatementOfCustomReport(ByVal strTableName As String) As String
        Get
            ' The table name is the report ID. The leading space lets this text follow the field
            ' list directly.
            SQLFromStatementOfCustomReport = " From [" & strTableName & "] where [DomainName] = " & ReportDatabaseUtilities.Quotes(cstrDomainName) & " and [HostName] = " & ReportDatabaseUtilities.Quotes(cstrHostName)
        End Get
    End Property

    ''' <summary>
    ''' Function used to get columnname
    ''' </summary>
    ''' <param name="strReportID">The Report ID</param>
    ''' <value></value>
    ''' <returns>columnname</returns>
    ''' <remarks>
    ''' Private Docs. 16 Aug 2012 - Fields Property
    ''' Parameters            : strReportID - ReportID 
    ''' Local Variables Used  : strFields - Holds Fields
    '''                         strAllFields - Holds Columns 
    '''                         intUBound1 - Holds the upper bound of the columns
    '''                         intCount - Loop variable
    ''' Purpose               : This Property gets the Fields [ColumnName] for a 
    '''                         particular report
    ''' Return                : strFields
    ''' </remarks>
    Public ReadOnly Property Fields(ByVal strReportID As String) As String
        Get
            On Error GoTo gerror
            Dim strFields As String = ""
            Dim strAllFields As Object
            Dim intUBound1 As Short
            Dim intCount As Short
            strAllFields = GetAllFields(strReportID)
            strFields = String.Empty
            If Not IsNothing(strAllFields) Then
                intUBound1 = UBound(strAllFields, 1)

                ' The loop counter is a Short, so at most 32767 fields can be listed. Example: A
                ' and B give "[A],[B]". After an error, the fields built so far are returned.
                For intCount = 0 To intUBound1
                    strFields = strFields & "[" & strAllFields(intCount) & "]"
                    If intCount < intUBound1 Then
                        strFields = strFields & ","
                    End If
                Next intCount

            End If
gexit:
            Fields = strFields
            Exit Property
gerror:
            Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, cstrClassName, "Fields")
            Resume gexit

        End Get
    End Property

    ''' <summary>
    ''' Property used to get fields list
    ''' </summary>
    ''' <param name="strReportID">the report id</param>
    ''' <value></value>
    ''' <returns>fieldslist as object</returns>
    ''' <remarks>
    ''' Private Docs. 16 Aug 2012 - Getallfields Property
    ''' Parameters            : strReportID - ReportID 
    ''' Local Variables Used  : objAllFields - Holds Fields
    '''                         strDBPath - Holds Database Path
    '''                         strSQL  - Holds SQL Statement
    '''                         objConn - Holds Connection Object
    '''                         objRec - Holds Recordset Object
    '''                         strAllFields - Holds all the available Fields
    '''                         strTempName - Holds Fields
    '''                         strTemp - Holds Fields Name
    ''' Purpose               : This Property gets the Fields for a particular 
    '''                         report 
    ''' Return                : objAllFields
    ''' </remarks>
    Public ReadOnly Property GetAllFields(ByVal strReportID As String) As Object
        Get
            On Error GoTo gerror
            Dim strDBPath As String
            Dim strSQL As String
            Dim objConn As Object = Nothing, objRec As Object = Nothing
            Dim strAllFields As String = Nothing
            Dim strTempName As String, strTemp As String
            Dim objAllFields As Object = Nothing
            Dim lstCommonNames As List(Of String)
            Dim strCSV As String
            strDBPath = GetDMManagementDBName("EVRENOCustom.src")
            If Not ReportDatabaseUtilities.ISEmpty(strDBPath) Then
                ' Sorting by Sno keeps the columns in their defined order.
                strSQL = "SELECT [Field Name] FROM tblCustomReportDetails WHERE [Custom Report Name] = " & ReportDatabaseUtilities.Quotes(strReportID) & Space(1) & _
                        "ORDER BY [Sno]"
                If ReportDatabaseUtilities.OpenConnection(objConn, strDBPath) Then
                    If ReportDatabaseUtilities.OpenRecordSet(objRec, strSQL, objConn, _
                                             EvrenoConstants.CursorType.adOpenForwardOnly, _
                                             EvrenoConstants.RecordsetLockType.adLockReadOnly, _
                                             EvrenoConstants.CursorLocation.adUseClient) Then
                        ' Mid strips the brackets: "[DomainName]" has length 12, so Mid from
                        ' position 2 for 10 characters gives "DomainName". The domain and host
                        ' columns are left out of the field list because the FROM statement
                        ' already fixes them to the current domain and host.
                        strTemp = Mid("[DomainName]", 2, Len("[DomainName]") - 2)
                        strTempName = Mid("[HostName]", 2, Len("[HostName]") - 2)
                        Do While Not objRec.EOF
                            If objRec("Field Name").Value <> strTemp And _
                                objRec("Field Name").Value <> strTempName Then
                                If ReportDatabaseUtilities.ISEmpty(strAllFields) Then
                                    strAllFields = objRec("Field Name").Value
                                Else
                                    strAllFields = strAllFields & "," & objRec("Field Name").Value
                                End If
                            End If
                            objRec.MoveNext()
                        Loop
                        Call ReportDatabaseUtilities.CloseRecordset(objRec, True)
                    End If
                    Call ReportDatabaseUtilities.CloseConnection(objConn)
                End If
                ' The dynamic attribute names follow the static fields, in the order the attribute
                ' info returns them.
                If IsDynamicAttributeTabePresent(strReportID, strDynamicInfoTableName) Then
                    lstCommonNames = AttributeInfo.CommonNamesFromCustomDBForReportName(GetDMManagementDBName("EVRENOCustom.src"), strDynamicInfoTableName, strReportID)

                    If lstCommonNames IsNot Nothing Then
                        strCSV = DataUtilities.ConvertToCSV(lstCommonNames, False)
                        If Not String.IsNullOrEmpty(strCSV) Then
                            strAllFields = strAllFields & "," & strCSV
                        End If
                    End If
                End If
                If Not String.IsNullOrEmpty(strAllFields) Then
                    ' Split gives a zero-based string array. When no field is found, Nothing is
                    ' returned, and Fields and Query return empty strings.
                    objAllFields = Split(strAllFields, ",")
                End If
            End If
' Closes anything still open when an error jumped here.
gexit:
            If objRec IsNot Nothing Then
                Call ReportDatabaseUtilities.CloseRecordset(objRec, True)
            End If
            If objConn IsNot Nothing Then
                Call ReportDatabaseUtilities.CloseConnection(objConn)
            End If
            GetAllFields = objAllFields
            Exit Property
gerror:
            Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, cstrClassName, "GetAllFields")
            Resume gexit
        End Get
    End Property

    ''' <summary>
    ''' Property that sets/returns the connect-as string
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Private Property ConnectAs() As String
        Get
            Return ConnectAsString
        End Get
        Set(ByVal Value As String)
            ConnectAsString = Value
        End Set
    End Property

    ''' <summary>
    ''' Function used to get Customreport condition
    ''' </summary>
    ''' <param name="strReportID">the report id</param>
    ''' <value></value>
    ''' <returns>condition as string</returns>
    ''' <remarks>
    ''' Private Docs. 16 Aug 2012 - Customreportcondition Property
    ''' Parameters            : strReportID - ReportID 
    ''' Local Variables Used  : intCount - Loop Variable
    '''                         objElement  - Holds report criteria 
    '''                         strCondition - Holds the condition
    ''' Purpose               : This Property gets the Condition for a particular 
    '''                         report
    ''' Return                : strCondition 
    ''' </remarks>
    Public ReadOnly Property GetReportCondition(ByVal strReportID As String) As String
        Get
            On Error GoTo gerror
            Dim intCount As Integer
            Dim strCondition As String
            Dim objElement As Object = Nothing

            strCondition = ""
            GetReportCondition = String.Empty
            ' Uses the same criteria source and joining as Query, but without validation.
            Call GetReportFilterCriteria(GetDMManagementDBName("EVRENOSettings.src"), strReportID, _
            2, _
            EvrenoConstants.FilterOutputFormat.FilterConditionOutputFormatArray, _
            objElement)
            If Not IsNothing(objElement) Then
                For intCount = 0 To UBound(objElement, 1)
                    strCondition = strCondition & objElement(intCount) & Space(1)
                Next
            End If
gexit:
            GetReportCondition = strCondition
            If Not IsNothing(objElement) Then
                objElement = Nothing
            End If
            Exit Property
gerror:
            ' The log records this as "CustomReportCondition".
            Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, cstrClassName, "CustomReportCondition")
            Resume gexit
        End Get
    End Property

    ''' <summary>
    ''' Function used to collect the data of the custom report
    ''' </summary>
    ''' <param name="strCollectionStatus">the collection status</param>
    ''' <param name="strReportID">the report id</param>
    ''' <param name="iReportType">the report type</param>
    ''' <param name="strDatabaseName">the database name</param>
    ''' <param name="lngWndHandle">the window handle</param>
    ''' <param name="blnRefreshData">whether the data should be refreshed</param>
    ''' <param name="IsScheduleMode">whether the report runs in schedule mode</param>
    ''' <returns>true if data is collected otherwise false</returns>
    ''' <remarks></remarks>
    Public Function Collect(ByRef strCollectionStatus As String, ByVal strReportID As String, ByVal iReportType As Short, _
                            ByVal strDatabaseName As String, ByVal lngWndHandle As Integer, _
                            ByVal blnRefreshData As Boolean, ByVal IsScheduleMode As Boolean) As Boolean
        Dim blnIsPolicyObject As Boolean
        Dim objCollector As Object = Nothing
        Dim objAttributes As Object = Nothing
        On Error GoTo gerror
        Dim objDynamicInfo As Object
        Dim blnCollected As Boolean, blnIsDynamicReport As Boolean, blnCriticalError As Boolean, blnRefreshAfterCancel As Boolean
        Dim intIndex As Short
        Dim dlgResult As System.Windows.Forms.DialogResult
        Dim strObjectName As String = ""
        Dim strPrimaryReportIDs() As String = Nothing
        Dim strReportStatus As String
        Dim objStatusUpdater As StatusUpdater
        Dim objStatusInfo As StatusUpdaterInfo
        Dim strUniqueID As String, strTempDBName As String
        Dim objValueCollector As DynamicPropertyValueCollector
        Dim strEnumDBPath As String, strObjectClassLDAPName As String
        Dim objEnumConn As Object, objEnumRec As Object
        objDynamicInfo = Nothing
        strCollectionStatus = "Not collected"
        If Not ReportDatabaseUtilities.ISEmpty(strDatabaseName) Then
            SetDatabaseName(strDatabaseName)
        End If
        blnRefreshAfterCancel = False
        blnCollected = False
        blnCriticalError = False
        Collect = False
        ' Dir is given the read-only, hidden, system and archive flags so that files with those
        ' attributes are also found. A non-empty result means the analysis database exists.
        If Len(Dir(GetAnalysisDBName(strDatabaseName), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Archive)) <> 0 Then
            ' A row for this domain and host with status "C" means the last collection was
            ' canceled. Any other data means "Done". A missing database or empty tblStatus leaves
            ' "Not collected".
            If ReportDatabaseUtilities.GetRecordCount("tblStatus", GetAnalysisDBName(strDatabaseName), "") <> 0 Then
                If ReportDatabaseUtilities.HasData("SELECT [ReportStatus] FROM tblStatus WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(cstrDomainName) & _
                                                   " AND [HostName] = " & ReportDatabaseUtilities.Quotes(cstrHostName) & _
                                                   " AND [ReportStatus] = " & ReportDatabaseUtilities.Quotes("C"), GetAnalysisDBName(strDatabaseName)) Then
                    strCollectionStatus = "Canceled"
                Else
                    strCollectionStatus = "Done"
                End If
            End If
        End If
        ' When the last run was canceled and no refresh was asked for, an interactive caller
        ' (non-zero window handle) is asked whether to refresh. Answering No, or running with no
        ' window, returns False without collecting.
        If Not blnRefreshData Then
            If strCollectionStatus = "Canceled" Then
                If lngWndHandle <> 0 Then
                    dlgResult = System.Windows.Forms.MessageBox.Show("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data?", "EVRENO", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
                    If dlgResult = System.Windows.Forms.DialogResult.No Then
                        Exit Function
                    End If
                    blnRefreshAfterCancel = True
                Else
                    Exit Function
                End If
            End If
        End If
        ' A refresh deletes the whole analysis database, so collection starts with no earlier
        ' tables or status rows.
        If blnRefreshData Or blnRefreshAfterCancel Then
            If Len(Dir(GetAnalysisDBName(strDatabaseName), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Archive)) <> 0 Then
                ReportDatabaseUtilities.DeleteFile(GetAnalysisDBName(strDatabaseName))
            End If
        End If
        ' After a canceled run the user agreed to refresh, the status is still "Canceled", so this
        ' branch runs.
        If Not (strCollectionStatus = "Done") Or blnRefreshData Then
            GetObjectNameOfCustomReport(strReportID, strObjectName)
            If Not ReportDatabaseUtilities.ISEmpty(strObjectName) Then
                ' The object name is compared case-insensitively. An unrecognised name leaves the
                ' collector as Nothing, and nothing is collected.
                Select Case LCase(strObjectName)
                    Case LCase("Domain")
                        objCollector = New Domain()
                    Case LCase("OrganizationalUnit")
                        objCollector = New OrganizationalUnit()
                    Case LCase("ComputerAccount")
                        objCollector = New ComputerAccount()
                    Case LCase("Site")
                        objCollector = New Site()
                    Case LCase("User")
                        objCollector = New User()
                    Case LCase("Group")
                        objCollector = New Group(False)
                    Case LCase("Contact")
                        objCollector = New Contact()
                    Case LCase("GroupPolicyObject")
                        ' For policy objects, data-collection errors in the report database also
                        ' count as critical. This adds error number 429 to the check.
                        blnIsPolicyObject = True
                        objCollector = New GroupPolicyObject()
                    Case LCase("WMIFilter")
                        blnIsPolicyObject = True
                        objCollector = New WMIFilter()
                    Case LCase("PasswordSettingsObject")
                        objCollector = New PasswordSettingsObject()
                    Case LCase("StarterGPO")
                        objCollector = New StarterGPO()
                    Case LCase("ForeignSecurityPrincipal")
                        objCollector = New ForeignSecurityPrincipal()
                End Select
                If objCollector IsNot Nothing Then
                    objCollector.HostName = cstrHostName
                    objCollector.TargetHostName = cstrTargetHostName
                    objCollector.DomainName = cstrDomainName
                    objCollector.ConnectAsUser = cstrUserName
                    objCollector.ConnectAsPassword = cstrPassword
                    objCollector.AppPath = cstrAppPath
                    If objCollector.CheckDB(GetAnalysisDBName(strDatabaseName)) Then
                        If GetPrimaryReportIDsForCustomReport(strReportID, strPrimaryReportIDs) Then
                            ' Primary reports (tabs) are collected one after another. The loop
                            ' stops at the first critical error, failed collection or canceled
                            ' status. As a result, the return value of Collect reflects only the
                            ' last tab attempted.
                            For intIndex = LBound(strPrimaryReportIDs, 1) To UBound(strPrimaryReportIDs, 1)
                                strReportStatus = ReportDatabaseUtilities.GetReportStatus(strPrimaryReportIDs(intIndex), GetAnalysisDBName(strDatabaseName), cstrDomainName, cstrHostName)
                                blnCollected = objCollector.Collect(strReportStatus, strPrimaryReportIDs(intIndex), Common.ReportTypeEnum.ReportTypeObjectReport, _
                                                                    strDatabaseName, lngWndHandle, blnRefreshData, IsScheduleMode)
                                blnCriticalError = HasCriticalErrorOccurred(strPrimaryReportIDs(intIndex))
                                If blnIsPolicyObject And Not blnCriticalError Then
                                    blnCriticalError = HasCriticalDataCollectionErrorOccurred(strDatabaseName, strPrimaryReportIDs(intIndex))
                                End If
                                If blnCriticalError Or Not blnCollected Or strReportStatus = "Canceled" Then
                                    Exit For
                                End If
                            Next
                            ' Dynamic attributes are collected only when the attribute info table
                            ' lists rows for this report. Otherwise objDynamicInfo stays Nothing,
                            ' and consolidation uses the static tables only.
                            If IsDynamicAttributeTabePresent(strReportID, strDynamicInfoTableName) Then
                                blnIsDynamicReport = True
                                strUniqueID = "dynamicReport"
                                strTempDBName = String.Empty
                                If AttributeInfo.RetrieveAttributeDataFromDataBase(GetDMManagementDBName("EVRENOCustom.src"), strDynamicInfoTableName, objAttributes, strReportID) Then
                                    ReportDatabaseUtilities.GetReportDatabaseName(cstrHostName, Common.ReportTypeEnum.ReportTypeObjectBasedCustomReport, strObjectName, strObjectName & "Temp", strTempDBName)
                                    ' Any temporary database left from an earlier run is removed
                                    ' first, so the attribute tables are created in a new file.
                                    If System.IO.File.Exists(GetAnalysisDBName(strTempDBName)) Then
                                        Kill(GetAnalysisDBName(strTempDBName))
                                    End If
                                    If CreateSeperateDBWithAttributeTables(objAttributes, GetAnalysisDBName(strTempDBName)) Then
                                        objValueCollector = New DynamicPropertyValueCollector(objAttributes)
                                        With objValueCollector
                                            strObjectClassLDAPName = Common.GetLDAPDisplayNameForEVRENOObjectDisplayName(strObjectName)
                                            strEnumDBPath = String.Empty
                                            ' Domain objects use their own enumeration database
                                            ' with a tblADEnum table. It is created only when the
                                            ' file is missing. All other object classes share
                                            ' EVRENOEnum.ark.
                                            If String.Compare(strObjectClassLDAPName, "domainDNS", True) = 0 Then
                                                strEnumDBPath = GetAnalysisDBName("Tempdomain" & "EVRENOEnum.ark")
                                                If Not System.IO.File.Exists(strEnumDBPath) Then
                                                    If ReportDatabaseUtilities.CreateMDB(strEnumDBPath) Then
                                                        objEnumConn = Nothing
                                                        objEnumRec = Nothing
                                                        If ReportDatabaseUtilities.OpenConnection(objEnumConn, strEnumDBPath) Then
                                                            objEnumConn.execute("Create table [tblADEnum] ([HostName] Text(255), [Name] Text(255), [ADsPath] Memo, [ClassName] Text(50))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                                                            ReportDatabaseUtilities.CloseConnection(objEnumConn)
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                strEnumDBPath = GetAnalysisDBName("EVRENOEnum.ark")
                                            End If
                                            .DCName = cstrHostName
                                            .DomainName = cstrDomainName
                                            .UserName = cstrUserName
                                            .PassWord = cstrPassword
                                            .ReportName = strReportID
                                            .UniqueID = strUniqueID
                                            .DataBasePath = GetAnalysisDBName(strDatabaseName)
                                            .EnumDBPath = strEnumDBPath
                                            .TemporaryDBPath = GetAnalysisDBName(strTempDBName)
                                            .TableAttributeInfo = strDynamicInfoTableName
                                            .ReportTableName = strDynamicReportTableName
                                            .ObjectClassLDAPName = strObjectClassLDAPName
                                            .CollectData(IsScheduleMode)
                                            ' The query parts are built from the same attribute
                                            ' collection used for collection. The join column is
                                            ' always the fully qualified object name.
                                            objDynamicInfo = GetAppendingQueryStatements(objAttributes, strDynamicReportTableName, "Fully qualified domain name of object")
                                        End With
                                    End If
                                End If
                            End If
                            ' Consolidation does not run here directly. The status updater calls
                            ' ConsolidateDataAndCreateCustomReportTable by the name set below and
                            ' passes ArgParams in order. The name and the order (report ID,
                            ' dynamic info, updater) must keep matching that method's signature.
                            ' In schedule mode the updater runs synchronously.
                            objStatusUpdater = New StatusUpdater()
                            objStatusInfo = New StatusUpdaterInfo()
                            objStatusInfo.DataCollectorObject = Me
                            objStatusInfo.CallBackProcedureName = "ConsolidateDataAndCreateCustomReportTable"
                            objStatusInfo.StatusUpdaterType = Common.StatusUpdaterTypeEnum.ShowProgressBarWithPercentage
                            objStatusInfo.IsCancelButtonNeeded = False
                            objStatusInfo.ISSynchronousMode = IsScheduleMode
                            objStatusInfo.ArgParams = New Object() {strReportID, objDynamicInfo, objStatusUpdater}
                            objStatusUpdater.StatusUpdaterInfo = objStatusInfo
                            objStatusUpdater.ShowDialog()
                            ' The status is read again after consolidation, using the same rule as
                            ' before collection.
                            If ReportDatabaseUtilities.GetRecordCount("tblStatus", GetAnalysisDBName(strDatabaseName), "") <> 0 Then
                                If ReportDatabaseUtilities.HasData("SELECT [ReportStatus] FROM tblStatus WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(cstrDomainName) & _
                                                                   " AND [HostName] = " & ReportDatabaseUtilities.Quotes(cstrHostName) & _
                                                                   " AND [ReportStatus] = " & ReportDatabaseUtilities.Quotes("C"), GetAnalysisDBName(strDatabaseName)) Then
                                    strCollectionStatus = "Canceled"
                                Else
                                    strCollectionStatus = "Done"
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
gexit:
        ' The result reflects data collection only. The outcome of consolidation does not change
        ' it. Any error sets it to False.
        Collect = blnCollected
        objCollector = Nothing
        If Not IsNothing(strPrimaryReportIDs) Then
            strPrimaryReportIDs = Nothing
        End If
        Exit Function
gerror:
        Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, cstrClassName, "Collect")
        blnCollected = False
        Resume gexit
    End Function

    ''' <summary>
    ''' Marks the report as a dynamic report
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetDynamicReport()
        ' Set only here.
        mblnISDynamicReport = True
    End Sub

    ''' <summary>
    ''' Function used to get the object name of the custom report
    ''' </summary>
    ''' <param name="strReportID">the report id</param>
    ''' <param name="strObjectName">the object name</param>
    ''' <returns>true if the object name is found otherwise false</returns>
    ''' <remarks></remarks>
    Private Function GetObjectNameOfCustomReport(ByVal strReportID As String, ByRef strObjectName As String) As Boolean
        On Error GoTo gerror
        Dim blnRetVal As Boolean
        Dim objConn As Object = Nothing
        Dim objRec As Object = Nothing
        blnRetVal = False
        strObjectName = String.Empty
        ' An empty report ID returns False without opening the database.
        If Not ReportDatabaseUtilities.ISEmpty(strReportID) Then
            If ReportDatabaseUtilities.OpenConnection(objConn, GetDMManagementDBName("EVRENOCustom.src")) Then
                ' Only non-obsolete definitions are read. The first matching row wins.
                If ReportDatabaseUtilities.OpenRecordSet(objRec, "SELECT [Object Name] FROM tblCustomReportMain WHERE [Custom Report Name] = " & ReportDatabaseUtilities.Quotes(strReportID) & " AND [Obsolete] = 0", objConn, _
                                                         EvrenoConstants.CursorType.adOpenForwardOnly, _
                                                         EvrenoConstants.RecordsetLockType.adLockReadOnly, _
                                                         EvrenoConstants.CursorLocation.adUseServer) Then
                    If Not objRec.EOF Then
                        strObjectName = objRec("Object Name").Value
                        blnRetVal = True
                    End If
                    Call ReportDatabaseUtilities.CloseRecordset(objRec, True)
                End If
                Call ReportDatabaseUtilities.CloseConnection(objConn)
            End If
        End If
gexit:
        GetObjectNameOfCustomReport = blnRetVal
        If objRec IsNot Nothing Then
            Call ReportDatabaseUtilities.CloseRecordset(objRec, True)
        End If
        If objConn IsNot Nothing Then
            Call ReportDatabaseUtilities.CloseConnection(objConn)
        End If
        Exit Function
gerror:
        Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, cstrClassName, "GetObjectNameOfCustomReport")
        blnRetVal = False
        Resume gexit
    End Function

    ''' <summary>
    ''' Function used to get the primary report ids of the custom report
    ''' </summary>
    ''' <param name="strReportID">the report id</param>
    ''' <param name="strReportIDs">the primary report ids</param>
    ''' <returns>true if primary report ids are found otherwise false</returns>
    ''' <remarks></remarks>
    Public Function GetPrimaryReportIDsForCustomReport(ByVal strReportID As String, ByRef strReportIDs() As String) As Boolean
        On Error GoTo gerror
        Dim blnRetVal As Boolean
        Dim intIndex As Short
        Dim objConn As Object
        Dim objRec As Object = Nothing
        objConn = Nothing
        ' The output array is cleared first so that IDs from an earlier call never survive a
        ' failure. No ORDER BY is used, so the collection order depends on the database.
        If Not IsNothing(strReportIDs) Then
            strReportIDs = Nothing
        End If
        blnRetVal = False
        If ReportDatabaseUtilities.OpenConnection(objConn, GetDMManagementDBName("EVRENOCustom.src")) Then
            If ReportDatabaseUtilities.OpenRecordSet(objRec, "SELECT DISTINCT([Tab ID]) FROM tblCustomReportDetails WHERE [Custom Report Name] = " & ReportDatabaseUtilities.Quotes(strReportID), objConn, _
                                                     EvrenoConstants.CursorType.adOpenForwardOnly, _
                                                     EvrenoConstants.RecordsetLockType.adLockReadOnly, _
                                                     EvrenoConstants.CursorLocation.adUseClient) Then
                If Not objRec.EOF Then
                    ' RecordCount is used to size the array. It is reliable here because the
                    ' recordset uses a client-side cursor; a forward-only server cursor can report
                    ' -1, which would make this ReDim fail.
                    ReDim strReportIDs(objRec.RecordCount - 1)
                    intIndex = -1
                    Do While Not objRec.EOF
                        intIndex = intIndex + 1
                        strReportIDs(intIndex) = objRec("Tab ID").Value
                        objRec.MoveNext()
                    Loop
                    If intIndex >= 0 Then
                        blnRetVal = True
                    End If
                End If
                Call ReportDatabaseUtilities.CloseRecordset(objRec, True)
            End If
            Call ReportDatabaseUtilities.CloseConnection(objConn)
        End If
gexit:
        GetPrimaryReportIDsForCustomReport = blnRetVal
        If objRec IsNot Nothing Then
            Call ReportDatabaseUtilities.CloseRecordset(objRec, True)
        End If
        If objConn IsNot Nothing Then
            Call ReportDatabaseUtilities.CloseConnection(objConn)
        End If
        Exit Function
gerror:
        Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, cstrClassName, "GetPrimaryReportIDsForCustomReport")
        blnRetVal = False
        Resume gexit
    End Function

    ''' <summary>
    ''' Function used to consolidate the collected data and create the custom report table
    ''' </summary>
    ''' <param name="strReportID">the report id</param>
    ''' <param name="objDynamicInfo">the dynamic attribute query parts</param>
    ''' <param name="objUpdater">the status updater</param>
    ''' <returns>true if the table is created otherwise false</returns>
    ''' <remarks></remarks>
    Public Function ConsolidateDataAndCreateCustomReportTable(ByVal strReportID As String, Optional ByVal objDynamicInfo As Object = Nothing, _
                                                              Optional ByVal objUpdater As StatusUpdater = Nothing) As Boolean
        Dim blnRetVal As Boolean
        Dim strDBName As String
        On Error GoTo gerror
        Dim intIndex As Short
        Dim strFields As String = Nothing
        Dim strObjectName As String, strTableName As String
        Dim strFieldNames() As String, strFieldValues() As String
        Dim strTables() As String = Nothing
        strTableName = Nothing
        Dim strSQL As String
        Dim strFromTables As String = ""
        Dim strWhereClause As String
        strFieldNames = Nothing
        strObjectName = ""
        If objUpdater IsNot Nothing Then
            objUpdater.ReportProgress("Preparing to display reports...", "Please wait ...", 0)
        End If
        GetObjectNameOfCustomReport(strReportID, strObjectName)
        ' StarterGPO tables are joined on domain and host only. All other object types also join
        ' on the fully qualified object name.
        If String.Compare(strObjectName, "StarterGPO", True) = 0 Then
            Array.Resize(strFieldNames, 2)
            strFieldNames(0) = "[DomainName]"
            strFieldNames(1) = "[HostName]"
        Else
            Array.Resize(strFieldNames, 3)
            strFieldNames(0) = "[DomainName]"
            strFieldNames(1) = "[HostName]"
            strFieldNames(2) = "[Fully qualified domain name of object]"
        End If
        ' The values array always has three entries, even when only two field names are used.
        ' BuildWhereCondition loops over the names, so an extra value is ignored.
        ReDim strFieldValues(2)
        strFieldValues(0) = cstrDomainName
        strFieldValues(1) = cstrHostName
        strFieldValues(2) = String.Empty
        ' The field list is stored ready-made and used verbatim in the SELECT. Without it, no
        ' table is created and the result is False.
        If GetConsolidatedFieldsForCustomReport(strReportID, strFields) Then
            If objDynamicInfo IsNot Nothing AndAlso objDynamicInfo.DynamicField IsNot Nothing Then
                ' The dynamic attribute columns are appended after the stored field list,
                ' separated by a comma and a space.
                strFields = String.Concat(strFields, ",", Space(1), objDynamicInfo.DynamicField)
            End If
            If GetPrimaryReportTablesOfCustomReport(strReportID, strTables) Then
                strWhereClause = BuildWhereCondition(strTables, strFieldNames, strFieldValues, If(objDynamicInfo Is Nothing, Nothing, objDynamicInfo.DynamicWhere))
                If Not ReportDatabaseUtilities.ISEmpty(strWhereClause) Then
                    strTableName = strReportID
                    ' The merged rows go into a new table named after the report ID. DefaultQuery
                    ' and Query later read from that same table. Example with tables T1 and T2:
                    ' SELECT DISTINCT <fields> INTO [R] FROM T1, T2 WHERE T1.[DomainName] =
                    ' Quotes(d) AND T1.[HostName] = Quotes(h) AND T1.[DomainName] =
                    ' T2.[DomainName] AND ...
                    strSQL = "SELECT DISTINCT " & strFields & Space(1) & "INTO" & Space(1) & "[" & strTableName & "]" & Space(1) & "FROM"
                    For intIndex = LBound(strTables, 1) To UBound(strTables, 1)
                        If intIndex < UBound(strTables, 1) Then
                            strFromTables = strFromTables & strTables(intIndex) & ", "
                        Else
                            strFromTables = strFromTables & strTables(intIndex)
                        End If
                    Next
                    ' The dynamic table is added to the FROM list. Its join condition comes from
                    ' BuildWhereCondition.
                    If objDynamicInfo IsNot Nothing AndAlso objDynamicInfo.DynamicTable IsNot Nothing Then
                        strFromTables = String.Concat(strFromTables, ",", objDynamicInfo.DynamicTable)
                    End If
                    strSQL = strSQL & Space(1) & strFromTables & Space(1) & strWhereClause
                    ' The target database name is derived from the host and report ID, not from
                    ' the database name passed to Collect.
                    If ReportDatabaseUtilities.GetReportDatabaseName(cstrHostName, Common.ReportTypeEnum.ReportTypeObjectBasedCustomReport, String.Empty, strReportID, strDBName) Then
                        blnRetVal = ReportDatabaseUtilities.ExecuteSQLCommand(GetAnalysisDBName(strDBName), strSQL, True)
                    End If
                End If
            End If
        End If
gexit:
        ConsolidateDataAndCreateCustomReportTable = blnRetVal
        If Not IsNothing(strFieldNames) Then
            Array.Clear(strFieldNames, 0, strFieldNames.Length)
        End If
        If Not IsNothing(strFieldValues) Then
            Array.Clear(strFieldValues, 0, strFieldValues.Length)
        End If
        If Not IsNothing(strTables) Then
            strTables = Nothing
        End If
        ' The dialog is always closed, including after an error, so that ShowDialog in Collect
        ' returns.
        If objUpdater IsNot Nothing Then
            objUpdater.CloseDialog()
        End If
        Exit Function
gerror:
        Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, cstrClassName, "ConsolidateDataAndCreateCustomReportTable")
        blnRetVal = False
        Resume gexit
    End Function

    ''' <summary>
    ''' Function used to get the consolidated fields list of the custom report
    ''' </summary>
    ''' <param name="strReportID">the report id</param>
    ''' <param name="strFields">the fields list</param>
    ''' <returns>true if the fields list is found otherwise false</returns>
    ''' <remarks></remarks>
    Private Function GetConsolidatedFieldsForCustomReport(ByVal strReportID As String, ByRef strFields As String) As Boolean
        On Error GoTo gerror
        Dim blnRetVal As Boolean
        Dim objConn As Object = Nothing
        Dim objRec As Object = Nothing
        blnRetVal = False
        strFields = String.Empty
        If ReportDatabaseUtilities.OpenConnection(objConn, GetDMManagementDBName("EVRENOCustom.src")) Then
            If ReportDatabaseUtilities.OpenRecordSet(objRec, "SELECT [Fields-list] FROM tblCustomReportFieldsList WHERE [Custom Report Name] = " & ReportDatabaseUtilities.Quotes(strReportID), objConn, _
                                                     EvrenoConstants.CursorType.adOpenForwardOnly, _
                                                     EvrenoConstants.RecordsetLockType.adLockReadOnly, _
                                                     EvrenoConstants.CursorLocation.adUseServer) Then
                ' Only the first row is used.
                If Not objRec.EOF Then
                    strFields = objRec("Fields-list").Value
                    blnRetVal = True
                End If
                Call ReportDatabaseUtilities.CloseRecordset(objRec, True)
            End If
            Call ReportDatabaseUtilities.CloseConnection(objConn)
        End If
gexit:
        GetConsolidatedFieldsForCustomReport = blnRetVal
        If objRec IsNot Nothing Then
            Call ReportDatabaseUtilities.CloseRecordset(objRec, True)
        End If
        If objConn IsNot Nothing Then
            Call ReportDatabaseUtilities.CloseConnection(objConn)
        End If
        Exit Function
gerror:
        Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, cstrClassName, "GetConsolidatedFieldsForCustomReport")
        blnRetVal = False
        Resume gexit
    End Function

    ''' <summary>
    ''' Function used to get the primary report tables of the custom report
    ''' </summary>
    ''' <param name="strReportID">the report id</param>
    ''' <param name="strTables">the table names</param>
    ''' <returns>true if tables are found otherwise false</returns>
    ''' <remarks></remarks>
    Private Function GetPrimaryReportTablesOfCustomReport(ByVal strReportID As String, ByRef strTables() As String) As Boolean
        On Error GoTo gerror
        Dim blnRetVal As Boolean
        Dim intIndex As Short
        Dim objConn As Object = Nothing
        Dim objRec As Object = Nothing
        blnRetVal = False
        If Not IsNothing(strTables) Then
            strTables = Nothing
        End If
        If ReportDatabaseUtilities.OpenConnection(objConn, GetDMManagementDBName("EVRENOCustom.src")) Then
            ' Table names are used unbracketed in FROM and WHERE. Stored names must therefore
            ' already be valid SQL identifiers. The first row becomes the anchor table that every
            ' other table joins to.
            If ReportDatabaseUtilities.OpenRecordSet(objRec, "SELECT DISTINCT([Tab Table Name]) FROM tblCustomReportDetails WHERE [Custom Report Name] = " & ReportDatabaseUtilities.Quotes(strReportID), objConn, _
                                                     EvrenoConstants.CursorType.adOpenForwardOnly, _
                                                     EvrenoConstants.RecordsetLockType.adLockReadOnly, _
                                                     EvrenoConstants.CursorLocation.adUseClient) Then
                If Not objRec.EOF Then
                    ' The array is sized from RecordCount. This depends on the client-side cursor
                    ' opened above, as in GetPrimaryReportIDsForCustomReport.
                    ReDim strTables(objRec.RecordCount - 1)
                    intIndex = -1
                    Do While Not objRec.EOF
                        intIndex = intIndex + 1
                        strTables(intIndex) = objRec("Tab Table Name").Value
                        objRec.MoveNext()
                    Loop
                    blnRetVal = True
                End If
                Call ReportDatabaseUtilities.CloseRecordset(objRec, True)
            End If
            Call ReportDatabaseUtilities.CloseConnection(objConn)
        End If
gexit:
        GetPrimaryReportTablesOfCustomReport = blnRetVal
        If objRec IsNot Nothing Then
            Call ReportDatabaseUtilities.CloseRecordset(objRec, True)
        End If
        If objConn IsNot Nothing Then
            Call ReportDatabaseUtilities.CloseConnection(objConn)
        End If
        Exit Function
gerror:
        Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, cstrClassName, "GetPrimaryReportTablesOfCustomReport")
        blnRetVal = False
        Resume gexit
    End Function

    ''' <summary>
    ''' Function used to build the WHERE clause that joins the report tables
    ''' </summary>
    ''' <param name="strTables">the table names</param>
    ''' <param name="strFieldNames">the field names</param>
    ''' <param name="strFieldValues">the field values</param>
    ''' <param name="strDynamicWhere">the dynamic attribute join column</param>
    ''' <returns>the WHERE clause</returns>
    ''' <remarks></remarks>
    Private Function BuildWhereCondition(ByRef strTables() As String, ByRef strFieldNames() As String, ByRef strFieldValues() As String, _
                                         Optional ByVal strDynamicWhere As String = Nothing) As String
        Dim strRetVal As String
        Dim intField As Short, intTable As Short
        Dim strWhere As String = ""
        strRetVal = String.Empty
        ' If any array is Nothing, the result is an empty string. The caller then skips building
        ' the table.
        If Not IsNothing(strTables) And Not IsNothing(strFieldNames) And Not IsNothing(strFieldValues) Then
            ' The first key field is always filtered, even when its value is blank. Later fields
            ' are filtered only when their value is non-blank, so the empty third value adds no
            ' constant filter on the object name.
            For intField = 0 To UBound(strFieldNames, 1)
                If intField = 0 Then
                    strWhere = "WHERE " & strTables(0) & "." & strFieldNames(intField) & " = " & ReportDatabaseUtilities.Quotes(strFieldValues(intField))
                ElseIf Not ReportDatabaseUtilities.ISEmpty(Trim(strFieldValues(intField))) Then
                    strWhere = strWhere & " AND " & strTables(0) & "." & strFieldNames(intField) & " = " & ReportDatabaseUtilities.Quotes(strFieldValues(intField))
                End If
            Next
            ' Every further table is joined to the first table on each key field name. With three
            ' tables and three fields, this adds six equality terms.
            If UBound(strTables, 1) > 0 Then
                For intTable = 1 To UBound(strTables, 1)
                    For intField = 0 To UBound(strFieldNames, 1)
                        strWhere = strWhere & " AND " & strTables(0) & "." & strFieldNames(intField) & " = " & strTables(intTable) & "." & strFieldNames(intField)
                    Next
                Next
            End If
            ' When dynamic attributes are present, the dynamic table is joined to the first report
            ' table on the fully qualified object name.
            If strDynamicWhere IsNot Nothing Then
                strWhere = strWhere & Space(1) & "AND" & Space(1) & strTables(0) & "." & DataUtilities.GetBoundedWord("Fully qualified domain name of object", Nothing) & _
                           Space(1) & "=" & Space(1) & strDynamicWhere
            End If
            strRetVal = strWhere
        End If
        Return strRetVal
    End Function

    ''' <summary>
    ''' Sets the database name of the report
    ''' </summary>
    ''' <param name="strDatabaseName">the database name</param>
    ''' <remarks></remarks>
    Private Sub SetDatabaseName(ByRef strDatabaseName As String)
        cstrDBPath = strDatabaseName
    End Sub

    ''' <summary>
    ''' Function used to get the database name
    ''' </summary>
    ''' <returns>database name</returns>
    ''' <remarks>
    ''' Private Docs. 16 Aug 2012 - GetdbName 
    ''' Purpose               : This Method gets the Database Name
    ''' Return                : strTempDBName 
    ''' </remarks>
    Public Function GetDbName(ByVal strReportID As Object) As String
        Dim strTempDBName As String
        Dim strActualDBName As String = ""
        ' The database name is looked up and stored in cstrDBPath only while cstrDBPath is blank.
        If ReportDatabaseUtilities.ISEmpty(Trim(cstrDBPath)) AndAlso ReportDatabaseUtilities.GetReportDatabaseName(cstrHostName, Common.ReportTypeEnum.ReportTypeObjectBasedCustomReport, String.Empty, strReportID, strActualDBName) Then
            cstrDBPath = strActualDBName
        End If
        If Not ReportDatabaseUtilities.ISEmpty(Trim(cstrDBPath)) Then
            strTempDBName = GetAnalysisDBName(cstrDBPath)
        End If
        Return strTempDBName
    End Function

#Region "Private Methods"
    ''' <summary>
    ''' Function used to get application path
    ''' </summary>
    ''' <param name="gstrAppPath">the file name </param>
    ''' <returns>application path as string</returns>
    ''' <remarks></remarks>
    Private Function GetAnalysisDBName(ByRef gstrAppPath As String) As String
        Dim strAppPath As String
        Dim strTempPath As String
        strTempPath = Me.AppPath
        ' Joins AppPath and the file name with exactly one backslash. "C:\Data" and "C:\Data\"
        ' both give "C:\Data\x.mdb" for "x.mdb".
        strAppPath = strTempPath & IIf(Not Right(strTempPath, 1) = "\", "\", "") & gstrAppPath
        GetAnalysisDBName = strAppPath
    End Function
    ''' <summary>
    ''' Function used to get application path
    ''' </summary>
    ''' <param name="strDMDBName">the file name </param>
    ''' <returns>application path as string</returns>
    ''' <remarks></remarks>
    Private Function GetDMManagementDBName(ByRef strDMDBName As String) As String
        Dim strAppPath As String
        Dim strTempPath As String
        strTempPath = Me.AppInstallFolderPath
        ' The same join, using the install folder. An empty name yields the folder itself with a
        ' trailing backslash.
        strAppPath = strTempPath & IIf(Not Right(strTempPath, 1) = "\", "\", "") & strDMDBName
        GetDMManagementDBName = strAppPath
    End Function

    ''' <summary>
    ''' function used to scan the strreportid of type objectbasedcustomreports
    ''' </summary>
    ''' <param name="strPrimaryReportID">the primary reportid </param>
    ''' <returns>yes if error level critical otherwise no</returns>
    ''' <remarks></remarks>
    Public Function HasCriticalErrorOccurred(ByRef strPrimaryReportID As String) As Boolean
        ' To avoid error in report while structure is changed at ADAM.

        Dim strQuery As String
        Dim blnHasCriticalError As Boolean = False
        If (Not ReportDatabaseUtilities.ISEmpty(strPrimaryReportID)) Then
            strQuery = "SELECT [ReportName] FROM [tblError] WHERE [ReportName] = " & _
                    ReportDatabaseUtilities.Quotes(strPrimaryReportID) & " AND ( [ErrorNumber] = -2147016646 OR [ErrorNumber] = -2147016689 OR [ErrorNumber] = -2147016672)"

            ' Only the shared EVRENOEnum.ark is checked, for three specific error numbers recorded
            ' against this primary report.
            blnHasCriticalError = ReportDatabaseUtilities.HasData(strQuery, GetAnalysisDBName("EVRENOEnum.ark"))
        End If
        Return blnHasCriticalError
    End Function

    ''' <summary>
    ''' function used to scan the strreportid object based Custom report for the user who running the report should have sufficient privileges to view the report data
    ''' </summary>
    ''' <param name="strDatabasePathName">the database pathname</param>
    ''' <param name="strPrimaryReportID">the primary reportid</param>
    ''' <returns>yes if error level critical otherwise no</returns>
    ''' <remarks></remarks>
    Public Function HasCriticalDataCollectionErrorOccurred(ByRef strDatabasePathName As String, ByRef strPrimaryReportID As String) As Boolean
        'If the data collection failed for following reportname, then there will not be any tables creation for this report in database
        ' For Recovering reports tabs from deleted tab record, its is necessary to skip throwing an exception saying that there is no table for this reportname.
        ' The users who run the report should have sufficient permissions to view the data inside the report.

        Dim strQuery As String
        Dim blnHasDataCollectionCriticalError As Boolean = False
        If (Not ReportDatabaseUtilities.ISEmpty(strPrimaryReportID)) Then
            strQuery = "SELECT [ReportName] FROM [tblError] WHERE [ReportName] = " & _
                    ReportDatabaseUtilities.Quotes(strPrimaryReportID) & " AND ( [ErrorNumber] = -2147016646 OR [ErrorNumber] = -2147016689 OR [ErrorNumber] = -2147016672 OR [ErrorNumber] = 429)"
            ' This is the same check as HasCriticalErrorOccurred, plus error 429, run against the
            ' given analysis database.
            blnHasDataCollectionCriticalError = ReportDatabaseUtilities.HasData(strQuery, GetAnalysisDBName(strDatabasePathName))
        End If
        Return blnHasDataCollectionCriticalError
    End Function


    ''' <summary>
    ''' Function used to get report criteria
    ''' </summary>
    ''' <param name="strSettingsFile"> the settings file path</param>
    ''' <param name="ReportId">the report id</param>
    ''' <param name="intObjectFilterType">the object filtertype</param>
    ''' <param name="fcFilterConditionFormat">the filtercondition format</param>
    ''' <param name="objCriteria">the criteria value</param>
    ''' <returns>true if criteria is available otherwise false</returns>
    ''' <remarks></remarks>
    Private Function GetReportFilterCriteria(ByVal strSettingsFile As String, ByVal ReportId As String, _
                        ByVal intObjectFilterType As Short, _
                        ByVal fcFilterConditionFormat As EvrenoConstants.FilterOutputFormat, _
                        ByRef objCriteria As Object) As Boolean
        Dim parReturnValue As Boolean
        Dim strReportCriteria As String
        On Error GoTo gError

        GetReportFilterCriteria = False
        ' Cleared first so that callers see Nothing when the report has no criteria.
        objCriteria = Nothing
        If ReportDatabaseUtilities.GetReportCriteriaInfo(strSettingsFile, String.Empty, ReportId, _
                                     intObjectFilterType, strReportCriteria) Then


            ' Returns False when the report has no stored criteria, or when an error occurs before
            ' parsing.
            parReturnValue = ReportDatabaseUtilities.GetReportFilterCriteria(strReportCriteria, _
                                                    fcFilterConditionFormat, _
                                                    20, objCriteria, _
                                                    GetDMManagementDBName(String.Empty), GetAnalysisDBName("EVRENOErrorLog.Log"))

        End If
gExit:
        GetReportFilterCriteria = parReturnValue
        Exit Function
gError:
        Call ReportDatabaseUtilities.WriteToLog(Err.Number, Err.Description, _
                                    cstrClassName, " GetReportCriteria")
        ' The log uses the name " GetReportCriteria", with a leading space, not this function's
        ' name.
        Resume gExit
    End Function

    ''' <summary>
    ''' Function used to displaytable is exist in customdb
    ''' </summary>
    ''' <param name="strReportID">the report id</param>
    ''' <param name="strTableName"> the table name </param>
    ''' <returns>True if table is exist otherwise false</returns>
    ''' <remarks></remarks>
    Private Function IsDynamicAttributeTabePresent(ByVal strReportID As String, ByVal strTableName As String) As Boolean
        Dim RetVal As Boolean

        Dim strSQL As String
        Dim intRecordCount As Integer

        Try
            Dim strConditionArray(0) As String
            ' Only the condition is passed, without WHERE; GetRecordCount receives it as its
            ' filter. Any exception counts as "not dynamic".
            strConditionArray(0) = "[Custom Report Name]" & "=" & ReportDatabaseUtilities.Quotes(strReportID)
            strSQL = String.Concat(strConditionArray)
            intRecordCount = ReportDatabaseUtilities.GetRecordCount(strTableName, GetDMManagementDBName("EVRENOCustom.src"), strSQL)
            RetVal = (intRecordCount > 0)
        Catch ex As Exception
            RetVal = False
        End Try

        Return RetVal
    End Function
    ''' <summary>
    ''' Function used to create attribute table and insert these values into customdb
    ''' </summary>
    ''' <param name="xdictDefaultInfo">Collected values from the DB</param>
    ''' <param name="strDestDBPath">Temporary Working DB path</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateSeperateDBWithAttributeTables(ByVal xdictDefaultInfo As Dictionary(Of String, AttributeInfo), ByVal strDestDBPath As String) As Boolean
        Dim blnRetVal As Boolean
        Dim objConnection As Object
        Dim stQuery As String = String.Empty
        Dim stFieldType As String
        Dim stTableName As String
        Dim stSQL As String
        objConnection = Nothing
        Try
            If ReportDatabaseUtilities.CreateMDB(strDestDBPath) AndAlso ReportDatabaseUtilities.OpenConnection(objConnection, strDestDBPath) Then
                ' Each attribute gets its own table, "tbl" plus its common name. The table holds
                ' the four key columns and one value column. If one CREATE fails, the result is
                ' False, and tables already created stay in the file.
                For Each objPair As KeyValuePair(Of String, AttributeInfo) In xdictDefaultInfo
                    stTableName = "tbl" & objPair.Value.CommonName
                    Dim ReportFieldType As Common.ReportFieldTypeEnum = AttributeInfo.GetDataBaseFieldType(objPair.Value.Syntax, True)
                    stFieldType = SwitchfieldType(ReportFieldType)
                    stSQL = "Create Table [" & stTableName & "] " & _
                            " ([HostName] Text(255)," & _
                            "[DomainName] Text(255)," & _
                            "[Object Name] Text(255)," & _
                            "[Fully qualified domain name of object] Text(255)," & Space(1) & _
                            "[" & objPair.Value.CommonName & "]" & Space(1) & stFieldType & ")"
                    objConnection.Execute(stSQL, , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                Next
                blnRetVal = True
            End If
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(Err.Number, ex.Message, cstrClassName, "CreateSeperateDBWithAttributeTables")
            blnRetVal = False
        Finally
            Call ReportDatabaseUtilities.CloseConnection(objConnection)
        End Try
        Return blnRetVal
    End Function

    ''' <summary>
    ''' Function used to switchfieldtype
    ''' </summary>
    ''' <param name="ReportFieldType">The ReportFieldType</param>
    ''' <returns>fiedltype as string</returns>
    ''' <remarks></remarks>
    Private Function SwitchfieldType(ByVal ReportFieldType As Common.ReportFieldTypeEnum) As String
        Dim stText As String
        ' Maps report field types to Jet column types. Any type not listed is stored as memo.
        Select Case ReportFieldType
            Case Common.ReportFieldTypeEnum.FieldTypeBoolean
                stText = "YesNo"
            Case Common.ReportFieldTypeEnum.FieldTypeDate
                stText = "DateTime"
            Case Common.ReportFieldTypeEnum.FieldTypeMemo
                stText = "Memo"
            Case Common.ReportFieldTypeEnum.FieldTypeNumeric
                stText = "Integer"
            Case Common.ReportFieldTypeEnum.FieldTypeText
                stText = "Text(255)"
            Case Else
                stText = "memo"
        End Select

        Return stText
    End Function

    ''' <summary>
    ''' Function used to build the query parts of the dynamic attributes
    ''' </summary>
    ''' <param name="obj">the attribute collection</param>
    ''' <param name="strTableName">the tablename</param>
    ''' <param name="strAttributeName"> the attributename</param>
    ''' <returns>the fields, the table and the join column</returns>
    ''' <remarks></remarks>
    Private Function GetAppendingQueryStatements(ByVal obj As Object, ByVal strTableName As String, _
                                                ByVal strAttributeName As String) As Object

        ' Builds three parts: the list of dynamic columns, the table name, and the qualified join
        ' column. Example for attributes a and b in tblDynamic: "tblDynamic.GetBoundedWord(a)
        ' ,tblDynamic.GetBoundedWord(b) ". Comparing count with obj.Count keeps a trailing comma
        ' off the last column.
        Dim objstr As New System.Text.StringBuilder()
        Dim count As Integer

        Try
            Dim CommonName As String
            Dim ObjEntry As KeyValuePair(Of String, AttributeInfo)
            If obj IsNot Nothing Then
                For Each ObjEntry In obj
                    CommonName = ObjEntry.Value.CommonName
                    count = count + 1
                    With objstr
                        .Append(strTableName)
                        .Append(".")
                        .Append(DataUtilities.GetBoundedWord(CommonName, Nothing))
                        .Append(Space(1))
                        If count < obj.Count Then
                            .Append(",")
                        End If
                    End With
                Next
                Dim strDynattname As String = strTableName & "." & DataUtilities.GetBoundedWord(strAttributeName, Nothing)
                Return New Triple(Of String, String, String)(objstr.ToString, strTableName, strDynattname)
            Else
                ' With no attributes, or on an error, all three parts are Nothing. Callers test
                ' the parts for Nothing before using them.
                Return New Triple(Of Object, Object, Object)(Nothing, Nothing, Nothing)
            End If
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(Err.Number, ex.Message, cstrClassName, "GetAppendingQueryStatements")
            Return New Triple(Of Object, Object, Object)(Nothing, Nothing, Nothing)
        End Try

    End Function

#End Region

End Class
