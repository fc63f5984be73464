' Fills in defaults and display text for the built-in computer account report items, each keyed by
' a report ID string. Option Strict Off lets the report item be passed as Object and have its
' properties read and set late-bound. InitPrimaryReportInfoForBRItemObject must run first: it sets
' PrimaryReportID, and StoreDefaultFieldsForBRItemObject uses that to find fields and table names
' before it saves a bracketed field list to the built-in report file.
' StoreDefaultParamsForBRItemObject saves default parameter values to the same file, and
' SetParameterInfo later reads them back to build the item's caption. Most failures are logged
' rather than raised.
Option Strict Off
Option Explicit On

Imports System.DirectoryServices
Imports System.ComponentModel
Imports MelteRio
Imports EvrenoReporting
Imports EvrenoReporting.ReportDatabaseUtilities

Partial Public Class ComputerAccount

#Region "Built-in Reports Related Functions/Procedures"

	''' <summary>
	''' Works out a default value for each declared parameter of a parameterized item and writes it
	''' to the built-in report file, one call per parameter name. Parameter names and types are
	''' parallel arrays, indexed by the same i.
	''' </summary>
	Private Sub StoreDefaultParamsForBRItemObject(ByRef BRItemObj As Object)
		Dim lngCalculatedRelativeDate As Date
		Dim lngRelativeDateFromValue As Date

		Dim datetoCompareTo As Date
		Dim dblRelativeTimeValue As Double
		Dim tTimeStampDateOffsetType As EvrenoConstants.DateInterval
		Dim ParamTypeValue As Integer
		Dim i As Integer
		Dim varParamName As Object
		Dim varParamType As Object
		Dim varParamValue As Object = Nothing
		Dim strContainerName As String = String.Empty
		Dim strIncludesubcontainers As String = String.Empty
		Dim pBRItemObj As ADObjectInfoBase


		Try

			If Not (BRItemObj Is Nothing) Then
				If BRItemObj.IsParameterized Then
					varParamName = BRItemObj.ParameterName
					varParamType = BRItemObj.ParameterType
					ParamTypeValue = BRItemObj.ReportItemParameterType
					Dim strCurrentReportID As String
					strCurrentReportID = BRItemObj.ReportID
					If Not (varParamName Is Nothing) And Not (varParamType Is Nothing) Then

						' Only report IDs 1–3 (date range) and 15 (container selection) get real
						' defaults here. Any other ID leaves the locals at their initial values.
						Select Case ParamTypeValue
							Case InsightParamType.ParamTypeDateRangePeriod
								Select Case strCurrentReportID
									Case "BRComputerAccountReportItem1", _
										 "BRComputerAccountReportItem2", _
										"BRComputerAccountReportItem3"
										' A negative relative value means "look back": From
										' becomes Now shifted by -7 units of the default offset
										' type, and To becomes Now.
										tTimeStampDateOffsetType = EvrenoConstants.DEFAULT_TIME_STAMP_DATE_OFFSET_TYPE
										dblRelativeTimeValue = -7
										lngRelativeDateFromValue = Now
										datetoCompareTo = Now
								End Select
							Case InsightParamType.ParamTypeNumericSingleValued
							Case InsightParamType.ParamTypeStringContainerSelection
								Select Case strCurrentReportID
									Case "BRComputerAccountReportItem15"
										strContainerName = ""
										strIncludesubcontainers = "True"
								End Select
						End Select
						' Each entry of varParamName is matched by name, so the order of the array
						' does not matter.
						For i = 0 To UBound(varParamName)
							Select Case varParamName(i)
								Case "From"
									' If the offset is negative, From is the shifted date.
									' Otherwise From is the base date as is, and the offset is
									' applied to To instead.
									If dblRelativeTimeValue < 0 Then
										Call GetCalculatedDate(tTimeStampDateOffsetType, dblRelativeTimeValue, lngRelativeDateFromValue, lngCalculatedRelativeDate)
									Else
										lngCalculatedRelativeDate = lngRelativeDateFromValue
									End If
									' Dates are stored as ANSI date strings. SetParameterInfo
									' converts them back with ConvertANSIDateStringToDate.
									varParamValue = ConvertDateToANSIDateString(lngCalculatedRelativeDate)
								Case "To"
									If dblRelativeTimeValue < 0 Then
										lngCalculatedRelativeDate = datetoCompareTo
									Else
										Call GetCalculatedDate(tTimeStampDateOffsetType, dblRelativeTimeValue, lngRelativeDateFromValue, lngCalculatedRelativeDate)
									End If
									varParamValue = ConvertDateToANSIDateString(lngCalculatedRelativeDate)
								Case "Container Name"
									varParamValue = strContainerName
								Case "Includesubcontainers"
									varParamValue = strIncludesubcontainers
							End Select
							' Runs CheckDB("BuiltinReports") on a throwaway ADObjectInfoBase that
							' shares this object's paths, and does so before every store.
							pBRItemObj = New ADObjectInfoBase
							pBRItemObj.AppPath = Me.AppPath
							pBRItemObj.AppInstallFolderPath = Me.AppInstallFolderPath
							pBRItemObj.CheckDB("BuiltinReports")
							pBRItemObj = Nothing
							' The value is stored under the report ID, the class name
							' "ComputerAccount" and the parameter name, which are the same keys
							' SetParameterInfo reads back with.
							Call StoreBuiltinReportItemParamValueInDB(Me.BuildReportPath("ARKADBRRpt.ark"), strCurrentReportID, "ComputerAccount", varParamName(i), varParamType(i), varParamValue)

						Next
					End If
				End If
			End If
		Catch exception As Exception
			' Any failure ends the loop, so parameters after the failing one are not stored; the
			' error is only logged.
			WriteToLog(0, exception.Message, "ComputerAccount", "StoreDefaultParamsForBRItemObject")
		End Try
	End Sub
	''' <summary>
	''' Sets PrimaryReportID and PrimaryReportFullName on the item when its report ID has a known
	''' category. An unknown ID leaves both properties untouched.
	''' </summary>
	Private Sub InitPrimaryReportInfoForBRItemObject(ByRef BRItemObject As Object)
		Dim strPrimaryReportName As Object = Nothing
		Dim strPrimaryReportID As Object = Nothing
		Dim strPrimaryReportFullName As Object = Nothing
		Dim strTableName As Object = Nothing
		Try

			If (GetPrimaryReportNameForBRItem(BRItemObject.ReportID, strPrimaryReportName)) Then
				' The IDs are derived from the category names, and the full names from those IDs,
				' so these two copies must run in this order.
				CopyIndexedValues(strPrimaryReportName, strPrimaryReportID)
				BRItemObject.PrimaryReportID = strPrimaryReportID
				CopyTransformedValues(strPrimaryReportID, strPrimaryReportFullName)
				BRItemObject.PrimaryReportFullName = strPrimaryReportFullName
			End If

		Catch ex As Exception
			WriteToLog(0, ex.Message, "ComputerAccount", "InitPrimaryReportInfoForBRItemObject")
		Finally
			strPrimaryReportName = Nothing
			strPrimaryReportID = Nothing
			strPrimaryReportFullName = Nothing
			strTableName = Nothing
		End Try

	End Sub
	''' <summary>
	''' Maps a report ID to a one-element array holding its primary report category name. Returns
	''' False for an unlisted ID, and then the ByRef output is left as Nothing. If an exception
	''' occurs before the assignment, the function returns its default, False.
	''' </summary>
	Private Function GetPrimaryReportNameForBRItem(ByVal strReportID As String, ByRef strPrimaryReportName As Object) As Boolean
		Dim bRetFlag As Boolean = True

		' Clears whatever the caller passed in, so a stale array is never returned when the lookup
		' fails.
		If Not IsNothing(strPrimaryReportName) Then strPrimaryReportName = Nothing

		Try
			Select Case strReportID
				Case "BRComputerAccountReportItem1", _
					"BRComputerAccountReportItem2"
					strPrimaryReportName = New Object(0) {}
					strPrimaryReportName(0) = "Object"
				Case "BRComputerAccountReportItem8", _
					"BRComputerAccountReportItem9", _
					"BRComputerAccountReportItem10", _
					"BRComputerAccountReportItem11", _
					"BRComputerAccountReportItem12", _
					"BRComputerAccountReportItem13", _
					"BRComputerAccountReportItem14"
					strPrimaryReportName = New Object(0) {}
					strPrimaryReportName(0) = "Operating System"
				Case "BRComputerAccountReportItem3"
					strPrimaryReportName = New Object(0) {}
					strPrimaryReportName(0) = "Deleted Objects"
				Case "BRComputerAccountReportItem4", _
					"BRComputerAccountReportItem5", _
					"BRComputerAccountReportItem6", _
					"BRComputerAccountReportItem15", _
					"BRComputerAccountReportItem7"
					strPrimaryReportName = New Object(0) {}
					strPrimaryReportName(0) = "General"
				Case Else
					bRetFlag = False
			End Select

			GetPrimaryReportNameForBRItem = bRetFlag

		Catch exception As Exception
			WriteToLog(0, exception.Message, "ComputerAccount", "GetPrimaryReportNameForBRItem")
		End Try
	End Function
	''' <summary>
	''' Needs PrimaryReportID to be set already. Stores the default field list, the default select
	''' columns and the primary table names on the item, then saves the fields to the report file as
	''' one string.
	''' </summary>
	Private Sub StoreDefaultFieldsForBRItemObject(ByRef BRItemObject As Object)
		Dim intRootLoop1 As Integer
		Dim intRootLoop2 As Integer
		Dim intRootLoop3 As Integer
		Dim strReportID As String
		Dim strDefaultFields As Object = Nothing
		Dim strTableNames As Object = Nothing
		Dim strFieldName As String = String.Empty
		Try

			' strDefaultFields has one entry per primary report ID, and each entry is itself an
			' array of field names.
			FillAllFields(BRItemObject.PrimaryReportID, strDefaultFields)
			BRItemObject.DefaultFields = strDefaultFields
			BRItemObject.DefaultSelectFields = GetReportColumnHeaders(BRItemObject.ReportID)
			Call FillTableNames(BRItemObject.PrimaryReportID, strTableNames)
			BRItemObject.PrimaryReportTableName = strTableNames
			strReportID = BRItemObject.ReportID
			For intRootLoop3 = LBound(strDefaultFields) To UBound(strDefaultFields)
				Dim strFields As Object = strDefaultFields(intRootLoop3)
				If Not (IsNothing(strFields)) Then
					intRootLoop2 = UBound(strFields)
					For intRootLoop1 = LBound(strFields) To intRootLoop2
						' Each name is wrapped in brackets and separated by commas within a group.
						' For example, fields {"Name", "OS"} give "[Name],[OS]".
						strFieldName = strFieldName & "["

						strFieldName = strFieldName & strFields(intRootLoop1) & "]"

						If (intRootLoop1 < intRootLoop2) Then
							strFieldName = strFieldName & ","
						End If
					Next
				End If
			Next
			Call StoreBRItemDefaultFieldsInDB(Me.BuildReportPath("ARKADBRRpt.ark"), strReportID, "ComputerAccount", strFieldName)

		Catch exception As Exception
			WriteToLog(0, exception.Message, "ComputerAccount", "StoreDefaultFieldsForBRItemObject")
		Finally
			strDefaultFields = Nothing
		End Try
	End Sub
	''' <summary>
	''' Builds an array the same length as the primary report ID array, holding the first table name
	''' for each ID. Errors are swallowed, so the array may be left partly filled.
	''' </summary>
	Private Sub FillTableNames(ByVal strPrimaryReportID As Object, ByRef strTableNames As Object)
		If Not (ISEmpty(strTableNames)) Then strTableNames = Nothing
		Dim intRootLoop1 As Integer

		Try
			strTableNames = New Object(UBound(strPrimaryReportID)) {}

			For intRootLoop1 = 0 To UBound(strPrimaryReportID)
				' GetTableName returns an array, and only its first element is kept.
				strTableNames(intRootLoop1) = Me.GetTableName(strPrimaryReportID(intRootLoop1))(0)
			Next intRootLoop1

		Catch exception As Exception
		End Try
	End Sub
	''' <summary>
	''' Builds an array the same length as the primary report ID array, where each element is the
	''' full field array from GetAllFields for that ID. Errors are swallowed silently.
	''' </summary>
	Private Sub FillAllFields(ByVal strPrimaryReportID As Object, ByRef strDefaultFields As Object)
		If Not (ISEmpty(strDefaultFields)) Then strDefaultFields = Nothing
		Dim intRootLoop1 As Integer

		Try
			strDefaultFields = New Object(UBound(strPrimaryReportID)) {}

			For intRootLoop1 = 0 To UBound(strPrimaryReportID)
				strDefaultFields(intRootLoop1) = Me.GetAllFields(strPrimaryReportID(intRootLoop1))
			Next intRootLoop1
		Catch exception As Exception
		End Try
	End Sub
	''' <summary>
	''' True for IDs 1, 2, 3 and 15. IDs 4–14, and any unlisted ID, fall through to the Boolean
	''' default of False.
	''' </summary>
	Public Function IsParameterisedBRItem(ByVal strReportID As String) As Boolean
		Dim bRetFlag As Boolean
		Try
			Select Case strReportID
				Case "BRComputerAccountReportItem1", _
						"BRComputerAccountReportItem2", _
						"BRComputerAccountReportItem3", _
						"BRComputerAccountReportItem15"
					bRetFlag = True
				Case "BRComputerAccountReportItem4", _
						"BRComputerAccountReportItem5", _
						"BRComputerAccountReportItem6", _
						"BRComputerAccountReportItem7", _
						"BRComputerAccountReportItem8", _
						"BRComputerAccountReportItem9", _
						"BRComputerAccountReportItem10", _
						"BRComputerAccountReportItem11", _
						"BRComputerAccountReportItem12", _
						"BRComputerAccountReportItem13", _
						"BRComputerAccountReportItem14"
					bRetFlag = False
			End Select
			IsParameterisedBRItem = bRetFlag
		Catch exception As Exception
			WriteToLog(0, exception.Message, "ComputerAccount", "IsParameterisedBRItem")
		End Try
	End Function
	''' <summary>
	''' Only report ID 15 takes a container selection. It is the one ID that
	''' StoreDefaultParamsForBRItemObject gives "Container Name" and "Includesubcontainers"
	''' defaults.
	''' </summary>
	Public Function IsContainerSelectionBRItem(ByVal strReportID As String) As Boolean
		Dim bRetFlag As Boolean
		Try
			Select Case strReportID
				Case "BRComputerAccountReportItem15"
					bRetFlag = True
				Case Else
					bRetFlag = False
			End Select
			IsContainerSelectionBRItem = bRetFlag
		Catch exception As Exception
			WriteToLog(0, exception.Message, "ComputerAccount", "IsContainerSelectionBRItem")
		End Try
	End Function
	''' <summary>
	''' Builds the item's ParameterInfo caption from the values saved in the report file. Unlike the
	''' other methods, it has no error handler, so exceptions reach the caller.
	''' </summary>
	Private Sub SetParameterInfo(ByRef BRItemObject As BuiltinReportItem)
		Dim fParamDate As Date
		Dim nParamType As Short
		Dim ReportItemParameterType As Short
		Dim strCurrentReportID As String
		Dim strParamInfo As String
		Dim varParamValue As Object = Nothing

		If Not (IsNothing(BRItemObject)) Then
			If (BRItemObject.IsParameterized) Then
				strCurrentReportID = BRItemObject.ReportID
				ReportItemParameterType = BRItemObject.ReportItemParameterType

				Select Case ReportItemParameterType
					Case InsightParamType.ParamTypeDateRangePeriod
						' To is looked up only when a From value exists. A missing From leaves
						' ParameterInfo unchanged, giving a caption like "(From <date> To
						' <date>)".
						Call GetBRItemParamValueFromDB(BuildReportPath("ARKADBRRpt.ark"), strCurrentReportID, "From", nParamType, varParamValue)

						If Not (IsNothing(varParamValue)) Then
							fParamDate = ConvertANSIDateStringToDate(varParamValue)
							strParamInfo = "From" & Space(1) & fParamDate

							' If To is missing, the caption keeps just the From part.
							Call GetBRItemParamValueFromDB(BuildReportPath("ARKADBRRpt.ark"), strCurrentReportID, "To", nParamType, varParamValue)

							If Not (IsNothing(varParamValue)) Then
								fParamDate = ConvertANSIDateStringToDate(varParamValue)
								strParamInfo = strParamInfo & Space(1) & "To" & Space(1) & fParamDate
							End If

							If Not (ISEmpty(strParamInfo)) Then
								BRItemObject.ParameterInfo = "(" & strParamInfo & ")"
							End If
						End If

					Case InsightParamType.ParamTypeNumericSingleValued
					Case InsightParamType.ParamTypeStringContainerSelection
						' A saved container name is shown in quotes. When no container name is
						' saved, the caption reads "(Container Name = Not Specified)".
						Call GetBRItemParamValueFromDB(BuildReportPath("ARKADBRRpt.ark"), strCurrentReportID, "Container Name", nParamType, varParamValue)
						If Not (ISEmpty(varParamValue)) Then
							strParamInfo = "Container Name" & " = " & Quotes(varParamValue)
						Else
							strParamInfo = "Container Name" & " = " & "Not Specified"
						End If
						BRItemObject.ParameterInfo = "(" & strParamInfo & ")"
				End Select
			End If
		End If
	End Sub

#End Region

End Class
