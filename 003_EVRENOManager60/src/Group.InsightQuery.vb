Option Strict Off
Option Explicit On

Imports System.DirectoryServices

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports EVRENOManager60.Constants
Imports EVRENOManager60.modGlobal
Imports EvrenoReporting
Imports EvrenoReporting.ReportDatabaseUtilities

Partial Public Class Group

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'the code under this comment is more related to reports
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Private Function BuildReportQuery(ByVal sInsightReportItemName As String, ByVal sDomainName As String, ByVal sHostName As String, ByRef vPrimaryReportIDs As Object) As String
		Dim sGetGroupInsightReportItemSQL As String = ""
		
		Dim sWhere As String = ""
		Dim sJoin As String = ""
		Dim sOrderBy As String = ""
		Dim sResult As String = ""
		Dim sGetFields As String = ""
		Dim sGetTableName() As String = Nothing
		
		'required by case 5 and 6
		Dim lParamValue As Object = Nothing
		Dim iParamDataType As Short
		Dim sWhereDateRangeCondition As String
		Dim sTableAlias As String
		
		' Each case indexes sGetTableName directly. The primary report IDs must therefore resolve to as
		' many tables as the case reads.
		If Not IsNothing(vPrimaryReportIDs) Then
			CollectTableNames(vPrimaryReportIDs, sGetTableName)
		End If

		Select Case sInsightReportItemName
			Case "GroupInsightReportItem2" 'Groups created between *FromDate* to *ToDate* (Sorted by creation date)
				sGetFields = Fields(vPrimaryReportIDs(0))

				sGetGroupInsightReportItemSQL = "SELECT " & sGetFields & " FROM " & sGetTableName(0)
				' The date condition is optional. When it comes back empty, every row for the
				' domain and host is listed.
				sWhereDateRangeCondition = ReportDatabaseUtilities.GetSQLDateRangeCondition(GetDbName(), sInsightReportItemName, sDomainName, "[Created]")
				sWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(sDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
				If Not ReportDatabaseUtilities.ISEmpty(sWhereDateRangeCondition) Then sWhere = sWhere & " AND (" & sWhereDateRangeCondition & ")"
				sOrderBy = "ORDER BY [Created] DESC"
			Case "GroupInsightReportItem3" 'Groups modified between *FromDate* TO *ToDate* (Sorted by modification date)
				sGetFields = Fields(vPrimaryReportIDs(0))

				sGetGroupInsightReportItemSQL = "SELECT " & sGetFields & " FROM " & sGetTableName(0)
				sWhereDateRangeCondition = ReportDatabaseUtilities.GetSQLDateRangeCondition(GetDbName(), sInsightReportItemName, sDomainName, "[Modified]")
				sWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(sDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
				If Not ReportDatabaseUtilities.ISEmpty(sWhereDateRangeCondition) Then sWhere = sWhere & " AND (" & sWhereDateRangeCondition & ")"
				sOrderBy = "ORDER BY [Modified] DESC"
			Case "GroupInsightReportItem4" 'Groups with no members
				sGetFields = Fields(vPrimaryReportIDs(1))

				sGetGroupInsightReportItemSQL = "SELECT " & sGetFields & " FROM " & sGetTableName(1)

				' An empty string and NULL both mean "no members", so both are tested. Rows are
				' taken from table 1, matched by distinguished name against table 0.
				sWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(sDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(sHostName) & " AND [Fully qualified domain name of object] IN (SELECT [Fully qualified domain name of object] FROM " & sGetTableName(0) & " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(sDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(sHostName) & " AND ([Members] = '' OR [Members] Is NULL))"
			Case "GroupInsightReportItem5" 'Groups with more than *Number* members
				sTableAlias = "T1"
				sGetFields = Fields(vPrimaryReportIDs(0))

				' "N" is the parameter name set up in TryGetReportParameters. When no stored value
				' exists, the default on the next line applies.
				ReportDatabaseUtilities.GetInsightReportItemParamValueFromDB(GetDbName(), sInsightReportItemName, sDomainName, "N", iParamDataType, lParamValue)
				If IsNothing(lParamValue) Then lParamValue = 30S

				' Both tables expose [Fully qualified domain name of object], so the fields are
				' qualified with the table name to avoid ambiguity.
				sGetFields = ReportDatabaseUtilities.GetFieldsWithTableAliasName(sGetFields, sGetTableName(0))
				' Adds the derived count from alias T1 as the column at position 4.
				sGetFields = ReportDatabaseUtilities.InsertFieldAt("Number of members", sTableAlias, 4, sGetFields)
				' The trailing comma makes an implicit join. sWhere starts with the derived table
				' T1 and must follow this text directly.
				sGetGroupInsightReportItemSQL = "SELECT " & sGetFields & " FROM " & sGetTableName(0) & ","
				' T1 counts non-empty member rows per group. COUNT skips NULLs, and "<> ''" also
				' drops NULLs. With N = 30, a group needs 31 or more member rows. Groups with no
				' member rows never reach T1.
				sWhere = " (SELECT [Fully qualified domain name of object], COUNT([Members]) AS [Number of members] FROM " & sGetTableName(0) & " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(sDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName) & " AND [Members] <> ''" & " Group By [Fully qualified domain name of object]" & " HAVING COUNT([Members]) > " & Val(lParamValue) & ")" & sTableAlias & " WHERE " & sGetTableName(0) & ".[Fully qualified domain name of object]" & " = " & sTableAlias & ".[Fully qualified domain name of object]" & " AND " & sGetTableName(0) & ".[DomainName] = " & ReportDatabaseUtilities.Quotes(sDomainName) & " AND " & sGetTableName(0) & ".[HostName] = " & ReportDatabaseUtilities.Quotes(sHostName)
			Case "GroupInsightReportItem6" 'Groups with less than *Number* members
				sTableAlias = "T1"
				sGetFields = Fields(vPrimaryReportIDs(0))

				ReportDatabaseUtilities.GetInsightReportItemParamValueFromDB(GetDbName(), sInsightReportItemName, sDomainName, "N", iParamDataType, lParamValue)
				If IsNothing(lParamValue) Then lParamValue = 5S

				sGetFields = ReportDatabaseUtilities.GetFieldsWithTableAliasName(sGetFields, sGetTableName(0))
				sGetFields = ReportDatabaseUtilities.InsertFieldAt("Number of members", sTableAlias, 4, sGetFields)
				sGetGroupInsightReportItemSQL = "SELECT " & sGetFields & " FROM " & sGetTableName(0) & ","
				' Same shape as report 5 with "<". With the default 5, groups with 1 to 4 member
				' rows are kept. Groups with none appear only in report 4.
				sWhere = " (SELECT [Fully qualified domain name of object], COUNT([Members]) AS [Number of members] FROM " & sGetTableName(0) & " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(sDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName) & " AND [Members] <> ''" & " Group By [Fully qualified domain name of object]" & " HAVING COUNT([Members]) < " & Val(lParamValue) & ")" & sTableAlias & " WHERE " & sGetTableName(0) & ".[Fully qualified domain name of object]" & " = " & sTableAlias & ".[Fully qualified domain name of object]" & " AND " & sGetTableName(0) & ".[DomainName] = " & ReportDatabaseUtilities.Quotes(sDomainName) & " AND " & sGetTableName(0) & ".[HostName] = " & ReportDatabaseUtilities.Quotes(sHostName)
			Case "GroupInsightReportItem7" 'Empty groups (groups without members and not members of other groups)
				sGetFields = Fields(vPrimaryReportIDs(1))

				sGetGroupInsightReportItemSQL = "SELECT " & sGetFields & " FROM " & sGetTableName(1)

				' Here the test is on [Member Of], not [Members]. This lists groups that belong to
				' no other group.
				sWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(sDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(sHostName) & " AND [Fully qualified domain name of object] IN (SELECT [Fully qualified domain name of object] FROM " & sGetTableName(0) & " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(sDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(sHostName) & " AND ([Member Of] = '' OR [Member Of] IS NULL))"
			Case "GroupInsightReportItem8" 'Groups which are member of more than *Number* groups
				sTableAlias = "T1"
				sGetFields = Fields(vPrimaryReportIDs(0))

				GetInsightReportItemParamValueFromDB(GetDbName(), sInsightReportItemName, sDomainName, "N", iParamDataType, lParamValue)
				If IsNothing(lParamValue) Then lParamValue = 1S

				sGetFields = ReportDatabaseUtilities.GetFieldsWithTableAliasName(sGetFields, sGetTableName(0))
				sGetFields = ReportDatabaseUtilities.InsertFieldAt("Number of groups", sTableAlias, 4, sGetFields)
				sGetGroupInsightReportItemSQL = "SELECT " & sGetFields & " FROM " & sGetTableName(0) & ","
				' No empty-string filter here. COUNT([Member Of]) skips only NULLs, so empty
				' strings are counted. With the default 1, a group needs 2 or more rows.
				sWhere = " (SELECT [Fully qualified domain name of object], COUNT([Member Of]) AS [Number of groups] FROM " & sGetTableName(0) & " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(sDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(sHostName) & " GROUP BY [Fully qualified domain name of object]" & " HAVING COUNT([Member Of]) > " & Val(lParamValue) & ")" & sTableAlias & " WHERE " & sGetTableName(0) & ".[Fully qualified domain name of object]" & " = " & sTableAlias & ".[Fully qualified domain name of object]" & " AND " & sGetTableName(0) & ".[DomainName] = " & ReportDatabaseUtilities.Quotes(sDomainName) & " AND " & sGetTableName(0) & ".[HostName] = " & ReportDatabaseUtilities.Quotes(sHostName)

			Case "GroupInsightReportItem9" 'Groups with type *Type* (Universal)
				sGetFields = Fields(vPrimaryReportIDs(0))

				sGetGroupInsightReportItemSQL = "SELECT " & sGetFields & " FROM " & sGetTableName(0)

				sWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(sDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(sHostName) & " AND [Group Scope] = 'Universal'"
				sOrderBy = "ORDER BY [Object Name]"
			Case "GroupInsightReportItem10" 'Groups with type *Type* (Global)
				sGetFields = Fields(vPrimaryReportIDs(0))

				sGetGroupInsightReportItemSQL = "SELECT " & sGetFields & " FROM " & sGetTableName(0)

				sWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(sDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(sHostName) & " AND [Group Scope] = 'Global'"
				sOrderBy = "ORDER BY [Object Name]"
			Case "GroupInsightReportItem11" 'Groups with type *Type* (Domain local)

				sGetFields = Fields(vPrimaryReportIDs(0))

				sGetGroupInsightReportItemSQL = "SELECT " & sGetFields & " FROM " & sGetTableName(0)

				sWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(sDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(sHostName) & " AND [Group Scope] = 'Domain local'"
				sOrderBy = "ORDER BY [Object Name]"
			Case "GroupInsightReportItem12" 'Groups with type *Type* (Distribution Group)

				sGetFields = Fields(vPrimaryReportIDs(0))

				sGetGroupInsightReportItemSQL = "SELECT " & sGetFields & " FROM " & sGetTableName(0)

				sWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(sDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(sHostName) & " AND [Group Type] = 'Distribution Group'"
				sOrderBy = "ORDER BY [Object Name]"
			Case "GroupInsightReportItem13" 'Groups with type *Type* (Security Group)

				sGetFields = Fields(vPrimaryReportIDs(0))

				sGetGroupInsightReportItemSQL = "SELECT " & sGetFields & " FROM " & sGetTableName(0)

				sWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(sDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(sHostName) & " AND [Group Type] = 'Security Group'"
				sOrderBy = "ORDER BY [Object Name]"
			Case "GroupInsightReportItem14" 'Groups deleted between *FromDate* to *ToDate*
				sGetFields = Fields(vPrimaryReportIDs(0))

				sGetGroupInsightReportItemSQL = "SELECT " & sGetFields & " FROM " & sGetTableName(0)
				sWhereDateRangeCondition = ReportDatabaseUtilities.GetSQLDateRangeCondition(GetDbName(), sInsightReportItemName, sDomainName, "[Deleted]")
				sWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(sDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(_hostName)
				If Not ReportDatabaseUtilities.ISEmpty(sWhereDateRangeCondition) Then sWhere = sWhere & " AND (" & sWhereDateRangeCondition & ")"
				sOrderBy = "ORDER BY [Deleted] DESC"
		End Select

		' sJoin is never set, so its surrounding spaces add only whitespace to the statement.
		If Not ReportDatabaseUtilities.ISEmpty(sGetGroupInsightReportItemSQL) Then
			sResult = sGetGroupInsightReportItemSQL & Space(1) & sWhere & Space(1) & sJoin & Space(1) & sOrderBy
		End If

		BuildReportQuery = sResult
	End Function
	
	''' <summary>
	''' Produces one report ID per tab name, with the same bounds. When vTabNames is
	''' Nothing, the output is left as Nothing.
	''' </summary>
	Private Sub MapArrayValues(ByRef vTabNames As Object, ByRef vReportIDs As Object)
		Dim i As Short

		If Not IsNothing(vReportIDs) Then vReportIDs = Nothing

		If IsNothing(vTabNames) = False Then
			ReDim vReportIDs(UBound(vTabNames))

			For i = 0 To UBound(vTabNames)
				vReportIDs(i) = ReportIdByTabName(vTabNames(i))
			Next 
		End If
	End Sub
	
	''' <summary>
	''' Each output entry receives the report display name for the matching input entry, with the
	''' same bounds as vReportIDs.
	''' </summary>
	Private Sub ConvertStringArray(ByRef vReportIDs As Object, ByRef vReportDisplayNames As Object)
		Dim i As Short

		If Not IsNothing(vReportDisplayNames) Then vReportDisplayNames = Nothing

		If IsNothing(vReportIDs) = False Then
			ReDim vReportDisplayNames(UBound(vReportIDs))

			For i = 0 To UBound(vReportIDs)
				vReportDisplayNames(i) = GetReportDisplayName(CStr(vReportIDs(i)))
			Next 
		End If
	End Sub
	
	''' <summary>
	''' Looks up one status per report ID for the given database, domain and host. The output keeps
	''' the same bounds as vReportIDs.
	''' </summary>
	Private Sub FillReportStatuses(ByRef vReportIDs As Object, ByRef sDBName As String, ByRef sDomainName As String, ByRef sHostName As String, ByRef vReportStatuses As Object)
		Dim i As Short

		If Not IsNothing(vReportStatuses) Then vReportStatuses = Nothing

		If IsNothing(vReportIDs) = False Then
			ReDim vReportStatuses(UBound(vReportIDs))

			For i = 0 To UBound(vReportIDs)
				vReportStatuses(i) = ReportDatabaseUtilities.GetReportStatus(CStr(vReportIDs(i)), sDBName, sDomainName, sHostName)
			Next 
		End If
	End Sub
	
	''' <summary>
	''' Builds a compact list of table names. Report IDs that resolve to no table are skipped.
	''' Output index j can therefore trail input index i, and the list stays Nothing when none
	''' resolve.
	''' </summary>
	Private Sub CollectTableNames(ByRef vReportIDs As Object, ByRef asGetTableNames() As String)
		Dim i As Short
		Dim sGetTableName() As String
		Dim j As Short

		If Not IsNothing(asGetTableNames) Then asGetTableNames = Nothing

		If IsNothing(vReportIDs) = False Then
			' j starts at -1 so the first hit grows the array to a single element.
			j = -1
			For i = 0 To UBound(vReportIDs)
				sGetTableName = GetTableName(vReportIDs(i))

				If Not IsNothing(sGetTableName) Then
					j = j + 1
					ReDim Preserve asGetTableNames(j)

					' Only the first name of each lookup is kept.
					asGetTableNames(j) = sGetTableName(0)

					sGetTableName = Nothing
				End If
			Next 
		End If
	End Sub
	
	''' <summary>
	''' Creates one InsightReportItem per report name and fills its parameters.
	''' </summary>
	Private Sub LoadInsightReportItems(ByRef vReportItems As Object, ByVal sTableName As String)
		Dim oGroupInsightReportItemNames() As String = VB6.CopyArray(GetInsightReportItemNames())
		Dim i As Short
		Dim iIndex As Short
		Dim sInsightReportItemName As String
		Dim sInsightReportItemID As String

		ReDim vReportItems(UBound(oGroupInsightReportItemNames))

		For i = 0 To UBound(oGroupInsightReportItemNames)
			vReportItems(i) = New InsightReportItem

			' Entries have the form "name;ID". An entry without ";" gives 0 here, and
			' Mid with length -1 throws.
			iIndex = InStr(oGroupInsightReportItemNames(i), ";")
			sInsightReportItemName = Mid(oGroupInsightReportItemNames(i), 1, iIndex - 1)
			' Everything after the first ";" is the ID, even if it contains further
			' semicolons.
			sInsightReportItemID = Mid(oGroupInsightReportItemNames(i), iIndex + 1)

			ApplyReportParameters(sInsightReportItemName, sInsightReportItemID, sTableName, vReportItems(i))
		Next
	End Sub
	
	''' <summary>
	''' Returns False for reports that take no parameters (4, 7 and 9 to 13). In that case both
	''' output arguments are left untouched.
	''' </summary>
	Private Function TryGetReportParameters(ByVal sGroupInsightReportItemName As String, ByRef vParamNames As Object, ByRef vParamDataTypes As Object) As Boolean
		Dim bRes As Boolean = True

		Select Case sGroupInsightReportItemName
			Case "GroupInsightReportItem2" 'Groups created between *FromDate* to *ToDate* (Sorted by creation date)
				' Reports 2, 3 and 14 take a From/To date pair. The date condition in
				' BuildReportQuery is read for these reports.
				ReDim vParamNames(1)
				vParamNames(0) = "From"
				vParamNames(1) = "To"

				ReDim vParamDataTypes(1)
				vParamDataTypes(0) = EvrenoConstants.ParameterType.ParameterTypeDate
				vParamDataTypes(1) = EvrenoConstants.ParameterType.ParameterTypeDate
			Case "GroupInsightReportItem3" 'Groups modified between *FromDate* TO *ToDate* (Sorted by modification date)
				ReDim vParamNames(1)
				vParamNames(0) = "From"
				vParamNames(1) = "To"

				ReDim vParamDataTypes(1)
				vParamDataTypes(0) = EvrenoConstants.ParameterType.ParameterTypeDate
				vParamDataTypes(1) = EvrenoConstants.ParameterType.ParameterTypeDate
			Case "GroupInsightReportItem5" 'Groups with more than *Number* members (Sorted by the number of members)
				ReDim vParamNames(0)
				' The name must stay "N", because BuildReportQuery reads the stored value under
				' this name.
				vParamNames(0) = "N"

				ReDim vParamDataTypes(0)
				vParamDataTypes(0) = EvrenoConstants.ParameterType.ParameterTypeNumeric
			Case "GroupInsightReportItem6" 'Groups with less than *Number* members (Sorted by the number of members)
				ReDim vParamNames(0)
				vParamNames(0) = "N"

				ReDim vParamDataTypes(0)
				vParamDataTypes(0) = EvrenoConstants.ParameterType.ParameterTypeNumeric
			Case "GroupInsightReportItem8" 'Groups which are member of more than *Number* groups
				ReDim vParamNames(0)
				vParamNames(0) = "N"

				ReDim vParamDataTypes(0)
				vParamDataTypes(0) = EvrenoConstants.ParameterType.ParameterTypeNumeric
			Case "GroupInsightReportItem14" 'Groups deleted between *FromDate* to *ToDate*
				ReDim vParamNames(1)
				vParamNames(0) = "From"
				vParamNames(1) = "To"

				ReDim vParamDataTypes(1)
				vParamDataTypes(0) = EvrenoConstants.ParameterType.ParameterTypeDate
				vParamDataTypes(1) = EvrenoConstants.ParameterType.ParameterTypeDate
			Case Else
				bRes = False
		End Select

		TryGetReportParameters = bRes
	End Function
	
End Class
