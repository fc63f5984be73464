' Builds the SQL and metadata for the seven site reports, keyed "SiteReport1" to "SiteReport7",
' and holds the settings that Collect hands to the collector. Query joins three pieces: Fields (a
' bracketed column list from GetAllFields and GetFieldsForReports), From (the table plus a
' HostName filter, and a DomainName filter except for report type 3) and OrderBy. HostName and
' DomainName must be set before From or RefreshData is used, because both quote mstrHostName and
' mstrDomainName into their conditions. GetTableName and GetFieldsForReports must keep each
' report's table and column names in step with the CREATE TABLE statements in CheckDB.
Option Explicit On

Imports EVRENOManager60.Support.Common
Imports EvrenoReporting
Imports Microsoft.VisualBasic.Compatibility


Partial Public Class Site

    'Parameters: *IN strReportID (Report id)
    'Returns:   *Name of the Class Name.
    Default Public ReadOnly Property GetFilterClassName(ByVal strReportID As String) As String
        Get
            ' The report ID is ignored and the class name constant is always returned; Collect
            ' passes this value to CollectData as the report name.
            GetFilterClassName = strClassNAME
        End Get
    End Property
    Public Property AppInstallFolderPath() As String
        Get
            AppInstallFolderPath = mstrAppInstallDirPath
        End Get
        Set(ByVal Value As String)
            mstrAppInstallDirPath = Value
        End Set
    End Property

    Public Property TargetHostName() As String
        Get
            TargetHostName = mstrTargetHostName
        End Get
        Set(ByVal Value As String)
            mstrTargetHostName = Value
        End Set
    End Property

    Public Property IsFromQuickReport() As Boolean
        Get
            IsFromQuickReport = mblnIsFromQuickReport
        End Get
        Set(ByVal Value As Boolean)
            mblnIsFromQuickReport = Value
        End Set
    End Property

    Public Property QuickReportID() As String
        Get
            QuickReportID = mstrQuickReportID
        End Get
        Set(ByVal Value As String)
            mstrQuickReportID = Value
        End Set
    End Property

    Public Property AppPath() As String
        'You must resest the application path everytime since
        'the class will retain old value if created in the same
        'session of Aradmin
        Get
            AppPath = mstrAppPath
        End Get
        Set(ByVal Value As String)
            mstrAppPath = Value
            ' Also sets the shared EvrenoConstants.gstrAppPath, which affects every other reader of
            ' that value in the process.
            EvrenoConstants.gstrAppPath = Value
        End Set
    End Property

    ''' <summary>
    ''' There is no getter; From quotes this value into every WHERE clause, and Collect passes it to
    ''' the collector and to the status lookups.
    ''' </summary>
    Public WriteOnly Property HostName() As String
        Set(ByVal value As String)
            mstrHostName = value
        End Set
    End Property
    ''' <summary>
    ''' The value is stored as given and passed unchanged to the collector object in Collect.
    ''' </summary>
    Public WriteOnly Property ConnectAsPassword() As String
        Set(ByVal value As String)
            mstrConnectAsPassword = value
        End Set
    End Property
    Public WriteOnly Property DomainName() As String
        Set(ByVal value As String)
            mstrDomainName = value
        End Set
    End Property
    Public WriteOnly Property ConnectAsUser() As String
        Set(ByVal value As String)
            mstrConnectAsUser = value
        End Set
    End Property

    'This function will add the column for the given report
    'Parameters: *IN strReportID (report id)
    'Returns:   *structure of array
    Public ReadOnly Property GetTabNames(Optional ByVal ListOption As Short = 0) As String()
        Get
            Dim varTabArray() As String = Nothing
            ' Only options 0, 2 and 3 fill the list; any other value leaves varTabArray as Nothing
            ' when it reaches CopyArray.
            Select Case ListOption
                Case 0, 2, 3

                    ReDim varTabArray(6)

                    ' Each entry is a leading space, the tab caption, a semicolon and the report
                    ' ID, for example " Location;SiteReport2"; the ID part must match the cases in
                    ' From, GetTableName and GetFieldsForReports.
                    varTabArray(0) = " General;SiteReport1"
                    varTabArray(1) = " Location;SiteReport2"
                    varTabArray(2) = " Object;SiteReport3"
                    varTabArray(3) = " Security;SiteReport4"
                    varTabArray(4) = " Auditing;SiteReport5"
                    varTabArray(5) = " Group Policy;SiteReport6"
                    varTabArray(6) = " Delegated Permissions;SiteReport7"
            End Select
            GetTabNames = CType(VB6.CopyArray(varTabArray), String())
        End Get
    End Property

    Public ReadOnly Property GetPermissionsReportFilterClassName(ByVal strReportID As String) As String

        Get
            GetPermissionsReportFilterClassName = strClassNAME
        End Get
    End Property

    ''' <summary>
    ''' Collect assigns this only while it still holds ReportTypeUnknown, the constructor's value,
    ''' so the first report type passed to Collect stays in force; GetDbName also reads it.
    ''' </summary>
    Private Property ReportType() As ReportTypeEnum
        Get
            ReportType = mobjReportType
        End Get
        Set(ByVal Value As ReportTypeEnum)
            mobjReportType = Value
        End Set
    End Property

#Region "Query Functions"
    Public ReadOnly Property GetAllFields(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As Object
        'This will return all the columns for the given report.
        Get
            Dim strCond As Object
            Dim varArray As Object
            Dim arrcnt As Short

            ' An unknown report ID makes GetFieldsForReports return Nothing, so both branches then
            ' return Nothing.
            GetAllFields = Nothing

            varArray = GetFieldsForReports(strReportID)

            If iReportType <> 3 Then
                GetAllFields = varArray
            Else
                If Not IsNothing(varArray) Then
                    ' The upper bound is one higher than the source, leaving slot 0 for the domain
                    ' column, which comes before the report's own columns.
                    ReDim strCond(UBound(varArray) + 1)
                    ' Mid removes the brackets: "[Domain Name]" has 13 characters, so 11
                    ' characters taken from position 2 give "Domain Name". For SiteReport2 with
                    ' type 3, the result is {"Domain Name", "Object Name", "Fully qualified domain
                    ' name of object", "Location"}.
                    strCond(0) = Mid("[Domain Name]", 2, Len("[Domain Name]") - 2)
                    For arrcnt = 0 To UBound(varArray)
                        strCond(arrcnt + 1) = varArray(arrcnt)
                    Next
                    GetAllFields = strCond
                End If
            End If

        End Get
    End Property
    Public ReadOnly Property Fields(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As String
        Get
            Dim strCnt As Short
            Dim AllFields As Object = Nothing

            Dim strFieldsToSelect As String
            strFieldsToSelect = ""
            AllFields = GetAllFields(strReportID, iReportType)
            If Not IsNothing(AllFields) Then
                ' Each name is wrapped in brackets and a comma goes between names, so SiteReport1
                ' gives "[Object Name],[Fully qualified domain name of object],[Description]"; an
                ' unknown ID gives an empty string.
                For strCnt = 0 To UBound(AllFields)
                    'included [] for field name since it can have a space in the name
                    strFieldsToSelect = strFieldsToSelect & "[" & AllFields(strCnt) & "]"
                    If strCnt < UBound(AllFields) Then
                        strFieldsToSelect = strFieldsToSelect & ","
                    End If
                Next
            End If
            Fields = strFieldsToSelect
        End Get
    End Property

    'Description: This function form the FROM part of the query
    'Parameters: *IN strReportID (Report ID)
    '            *IN iReportType (Report type)
    'Return:     Query
    'Precondition: none
    Public ReadOnly Property From(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As String
        Get
            From = ""
            ' Each clause starts with a space so that it can be appended straight after the field
            ' list. For SiteReport2 with host H and domain D, the result is " From tblSiteLocation
            ' where [HostName] = " followed by H quoted by Quotes, then " AND [DomainName] = "
            ' followed by D quoted.
            Select Case strReportID
                Case "SiteReport1"
                    From = " From tblSiteGeneral where [HostName] = " & Quotes(mstrHostName)
                Case "SiteReport2"
                    From = " From tblSiteLocation where [HostName] = " & Quotes(mstrHostName)
                Case "SiteReport3"
                    From = " From tblSiteObject where [HostName] = " & Quotes(mstrHostName)
                Case "SiteReport4"
                    From = " From tblSiteSecurity where [HostName] = " & Quotes(mstrHostName)
                Case "SiteReport5"
                    From = " From tblSiteAuditing where [HostName] = " & Quotes(mstrHostName)
                Case "SiteReport6"
                    From = " From tblSiteGroupPolicy where [HostName] = " & Quotes(mstrHostName)
                Case "SiteReport7"
                    From = " From tblSiteDelegatedPerm where [HostName] = " & Quotes(mstrHostName)
            End Select
            If Not ISEmpty(From) Then
                ' Type 3 drops the domain filter, which matches GetAllFields adding a Domain Name
                ' column for that type so that rows from several domains can be told apart.
                If iReportType <> 3 Then
                    From = From & " AND [DomainName] = " & Quotes(mstrDomainName)
                End If
            End If
        End Get
    End Property

    'Description: This function form the ORDER BY part of the query
    'Parameters: *IN strReportID (Report ID)
    '            *IN iReportType (Report type)
    'Return:     Query
    'Precondition: none
    Public ReadOnly Property OrderBy(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As String
        Get
            Dim strOrderBy As String = ""
            OrderBy = String.Empty
            Dim strTempStr As String = String.Empty

            ' For type 3 the domain name is put first in the sort, in line with the leading column
            ' that GetAllFields adds.
            If (iReportType = 3) Then
                strOrderBy = "[Domain Name], "
            End If

            Select Case strReportID
                ' Only the security, auditing and delegated-permission reports get an ORDER BY;
                ' for the other reports the result stays empty even for type 3, because strOrderBy
                ' is used only together with strTempStr.
                Case "SiteReport4", "SiteReport5", "SiteReport7"
                    strTempStr = "[OBJECT NAME], [NAME]"
            End Select

            If Not ISEmpty(strTempStr) Then
                OrderBy = " ORDER BY " & strOrderBy & strTempStr
            End If
        End Get
    End Property

    'Description: This is the function for the query property
    'Parameters: *IN strReportID (Report ID)
    '            *IN iReportType (Report type)
    'Return:     Query
    'Precondition: none

    Public ReadOnly Property Query(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As String
        Get
            Dim strQuery As String
            Query = String.Empty
            strQuery = Fields(strReportID, iReportType)
            Dim strTblName As String
            strTblName = From(strReportID, iReportType)
            Dim strOrderBy As String
            strOrderBy = OrderBy(strReportID, iReportType)
            ' The query is built only when both the field list and the FROM clause are non-empty,
            ' so an unknown report ID returns an empty string.
            If Not ISEmpty(strQuery) And Not ISEmpty(strTblName) Then
                Query = ("Select " & strQuery & strTblName & strOrderBy)

            End If
        End Get
    End Property

    Public ReadOnly Property DefaultQuery(ByVal strReportID As String, Optional ByVal iReportType As Short = -1) As String
        Get
            DefaultQuery = String.Empty
            ' This adds no ORDER BY and does no emptiness check, so an unknown report ID gives
            ' just "Select ".
            DefaultQuery = "Select " & Fields(strReportID, iReportType) & From(strReportID, iReportType)
        End Get
    End Property

    Public ReadOnly Property GetTableName(ByVal strReportID As String) As String()
        Get
            Dim strTblName() As String
            ' The result always has exactly one element, and an unknown ID leaves it Nothing.
            ' Collect reads element 0 as the target table, and GetPrimaryReportTableNames also
            ' takes element 0.
            ReDim strTblName(0)
            Select Case strReportID
                Case "SiteReport1"
                    strTblName(0) = "tblSiteGeneral"
                Case "SiteReport2"
                    strTblName(0) = "tblSiteLocation"
                Case "SiteReport3"
                    strTblName(0) = "tblSiteObject"
                Case "SiteReport4"
                    strTblName(0) = "tblSiteSecurity"
                Case "SiteReport5"
                    strTblName(0) = "tblSiteAuditing"
                Case "SiteReport6"
                    strTblName(0) = "tblSiteGroupPolicy"
                Case "SiteReport7"
                    strTblName(0) = "tblSiteDelegatedPerm"
            End Select
            GetTableName = CType(VB6.CopyArray(strTblName), String())
        End Get
    End Property

    Public Function RefreshData(ByRef strReportID As String, ByRef iReportType As Short, ByRef strDatabaseName As String, ByRef strTargetDomain As String, ByRef strTargetHost As String, ByRef varFilterClassName As Object) As Boolean
        'Deletes the collected data and the status for the given ReportID
        On Error GoTo PROC_ERR

        Dim i As Short
        Dim strDomainCondition As String
        Dim strTblName() As String = Nothing

        ' If either the report ID or the database name is empty, nothing is deleted and the
        ' function returns its default of False.
        If Not ISEmpty(strReportID) And Not ISEmpty(strDatabaseName) Then

            strTblName = GetTableName(strReportID)

            ' For SiteReport2 with host H and domain D, rows in tblSiteLocation matching both H
            ' and D are removed; for type 3 only the host is matched.
            strDomainCondition = "[HostName] = " & Quotes(strTargetHost)
            If (iReportType <> 3) Then
                strDomainCondition = strDomainCondition & " AND [DomainName] = " & Quotes(strTargetDomain)
            End If

            ' GetTableName returns one element, so this loop runs once.
            For i = 0 To UBound(strTblName)
                ReportDatabaseUtilities.Zap(strTblName(i), strDatabaseName, strDomainCondition)
            Next

            ' The status row is always matched on domain, host and report ID, whatever the report
            ' type, so that GetReportStatus no longer finds the earlier result.
            ReportDatabaseUtilities.Zap("tblStatus", strDatabaseName, "[DomainName]=" & Quotes(strTargetDomain) & " And [HostName]=" & Quotes(strTargetHost) & " And [ReportID]=" & Quotes(strReportID))
            ' Entries in EVRENOEnum.ark for this host and class name are removed too; Collect
            ' passes strClassNAME as varFilterClassName.
            ReportDatabaseUtilities.Zap("tblADEnum", GetFilePath("EVRENOEnum.ark"), "[HostName] =" & Quotes(strTargetHost) & " and [ClassName] = " & Quotes(varFilterClassName))
            RefreshData = True
        End If

PROC_EXIT:
        If Not IsNothing(strTblName) Then
            strTblName = Nothing
        End If
        Exit Function
PROC_ERR:
        ' Any error is logged and the function returns False; PROC_EXIT still clears the table
        ' array.
        Call WriteToLog(Err.Number, Err.Description, strClassNAME, "RefreshData")
        RefreshData = False
        Resume PROC_EXIT
    End Function
#End Region

#Region "Utility Functions"


  'Description: Gets the field names with description for a particular report id.
  'Parameters: *IN strReportID (Report id)
  'Return:     Array of Fields descriptions for the report
  Private Function GetFieldsForReports(ByVal strReportID As String) As Object
    'Most important function to be updated every time for every report
    GetFieldsForReports = Nothing
    ' The order of each list sets the SELECT column order, and every name must exist as a column
    ' of the report's table in CheckDB; the built-in report's default select fields repeat the
    ' SiteReport2 list.
    Select Case strReportID
      Case "SiteReport1"

        GetFieldsForReports = New Object() {"Object Name", "Fully qualified domain name of object", "Description"}

      Case "SiteReport2"

        GetFieldsForReports = New Object() {"Object Name", "Fully qualified domain name of object", "Location"}

      Case "SiteReport3"

        GetFieldsForReports = New Object() {"Object Name", "Fully qualified domain name of object", "Object class", "Created", "Modified", "Original USN", "Current USN"}

      Case "SiteReport4"

        GetFieldsForReports = New Object() {"Object Name", "Fully qualified domain name of object", "Owner", "Name", "Type", "Permissions", "Inherited", "Apply To"}

      Case "SiteReport5"

        GetFieldsForReports = New Object() {"Object Name", "Fully qualified domain name of object", "Owner", "Name", "Type", "Permissions", "Inherited", "Apply To"}

      Case "SiteReport6"

        GetFieldsForReports = New Object() {"Object Name", "Fully qualified domain name of object", "Block Policy Inheritance", "Group Policy Object Links", "No Override", "Disabled"}

      Case "SiteReport7"

        GetFieldsForReports = New Object() {"Object Name", "Fully qualified domain name of object", "Name", "Delegated Task"}
    End Select
  End Function

    'Description: Gets the primary report name.
    'Parameters: *IN strReportID (Report ID)
    'Return:     Primary report name
    Private Function GetPrimaryReportFullName(ByRef strReportID As String) As String
        Dim strFullName As String

        ' SiteReport1 and SiteReport2 use the prefix "Sites-" and the others use "Site-";
        ' GetPrimaryReportNameForBRItem strips everything up to the first hyphen, so for example
        ' "Sites-Location" maps back to "Location" and then to SiteReport2.
        Select Case strReportID
            Case "SiteReport1"
                strFullName = "Sites-General"
            Case "SiteReport2"
                strFullName = "Sites-Location"
            Case "SiteReport3"
                strFullName = "Site-Object"
            Case "SiteReport4"
                strFullName = "Site-Security"
            Case "SiteReport5"
                strFullName = "Site-Auditing"
            Case "SiteReport6"
                strFullName = "Site-Group Policy"
            Case "SiteReport7"
                strFullName = "Site-Delegated Permissions"
            Case Else
                ' An unknown ID still produces a name, for example "Site-" followed by the ID
                ' itself, rather than an empty string.
                strFullName = "Site-" & strReportID
        End Select
        GetPrimaryReportFullName = strFullName

    End Function


#End Region


End Class
