Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports Microsoft.VisualBasic.Compatibility
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization.Formatters.Binary
Imports EvrenoReporting

Partial Public Class Group

#Region "BR Group Report handling code"
    ' Brief description: Return the BR item name for specified BR item ID
    ' Parameters:
    '   szBRItemID          -   The BR item ID for which name to be returned
    ' Return value:
    '   BR Item Name
    Private Function GetBuiltinReportNameFromID(ByVal szBRItemID As String) As String
        Dim szBRItemName As String

        ' Matching is exact and case-sensitive. Any ID not listed here gets an empty name.
        Select Case szBRItemID
            Case "BRGroupReportItem1"
                szBRItemName = "Recently created Groups"
            Case "BRGroupReportItem2"
                szBRItemName = "Recently modified Groups"
            Case "BRGroupReportItem3"
                szBRItemName = "Recently deleted Groups"
            Case "BRGroupReportItem4"
                szBRItemName = "Groups that have no members"
            Case "BRGroupReportItem5"
                szBRItemName = "Groups that have more than N members"
            Case "BRGroupReportItem6"
                szBRItemName = "Groups that have less than N members"
            Case "BRGroupReportItem7"
                szBRItemName = "Groups that are not a member of any other group"
            Case "BRGroupReportItem8"
                szBRItemName = "Groups that are member of more than N groups"
            Case "BRGroupReportItem9"
                szBRItemName = "Universal(groups)"
            Case "BRGroupReportItem10"
                szBRItemName = "Global groups"
            Case "BRGroupReportItem11"
                szBRItemName = "Domain local groups"
            Case "BRGroupReportItem12"
                szBRItemName = "Distribution(groups)"
            Case "BRGroupReportItem13"
                szBRItemName = "Security(groups)"
            Case "BRGroupReportItem14"
                szBRItemName = "Groups in an OU"
            Case "BRGroupReportItem15"
                szBRItemName = "Groups with only User accounts"
            Case "BRGroupReportItem16"
                szBRItemName = "Groups with only Computer accounts"
            Case Else
                szBRItemName = ""
        End Select

        GetBuiltinReportNameFromID = szBRItemName

    End Function

    ' Brief Description: Initialize the BR item info object
    ' Input Parameters:
    '   szBRItemName    -  The report item name
    '   szBRItemID      -  The report item ID for which info object to be initialized
    ' Output Parameters:
    '   objBRItem       - BR Item info object to be filled and returned
    Private Sub InitInsightReportItem(ByVal szBRItemName As String, ByVal szBRItemID As String, ByRef objBRItem As Object)
        Dim bIsParameterized As Boolean
        Dim bIsContainerSelectionBRItem As Boolean
        Dim iReportItemParameterType As Integer
        Dim iReportType As Integer
        Dim objParamNames As Object
        Dim objParamTypes As Object

        Try
            ' These must start as Nothing. GetBuiltinReportItemParameterInfo leaves them untouched
            ' for an empty ID, and they are then stored on the item as Nothing.
            objParamNames = Nothing
            objParamTypes = Nothing

            '***
            '*Find reports for which parameters need to be allowed, fill
            '*the parameter(s) and its type
            If Not (objBRItem Is Nothing) Then
                ' IDs that match no case here keep the defaults: not parameterized,
                ' parameter type 0 and report type 0.
                Select Case szBRItemID
                    Case "BRGroupReportItem1", "BRGroupReportItem2", "BRGroupReportItem3"
                        bIsParameterized = True
                        bIsContainerSelectionBRItem = False
                        ' Parameter type 1 is a date range, 2 is a numeric N and 3 is a container.
                        ' StoreDefaultParamsForBRItemObject chooses default values by this number,
                        ' so an ID's type here must match the parameter names
                        ' GetBuiltinReportItemParameterInfo gives it.
                        iReportItemParameterType = 1
                        iReportType = 2
                    Case "BRGroupReportItem5", "BRGroupReportItem6", "BRGroupReportItem8"
                        bIsParameterized = True
                        bIsContainerSelectionBRItem = False
                        iReportItemParameterType = 2
                        iReportType = 2
                    Case "BRGroupReportItem14"
                        bIsParameterized = True
                        bIsContainerSelectionBRItem = True
                        iReportItemParameterType = 3
                        iReportType = 2
                    Case "BRGroupReportItem4", "BRGroupReportItem7", "BRGroupReportItem9", "BRGroupReportItem10", "BRGroupReportItem11", "BRGroupReportItem12", "BRGroupReportItem13", "BRGroupReportItem15", "BRGroupReportItem16"
                        bIsParameterized = False
                        bIsContainerSelectionBRItem = False
                        iReportType = 2
                    Case Else

                End Select


                ' This runs for every ID, including ones that are not parameterized. For those the
                ' Case Else sets both outputs back to Nothing.
                Call GetBuiltinReportItemParameterInfo(szBRItemID, objParamNames, objParamTypes)

                '***
                '*Fill the BR report Item display info into object
                objBRItem.ReportID = szBRItemID
                objBRItem.ReportName = szBRItemName
                'Since a built-in report never has a primary report, lets store an empty string in it
                objBRItem.PrimaryReportID = String.Empty
                objBRItem.ReportType = iReportType
                objBRItem.IsParameterized = bIsParameterized
                objBRItem.ReportItemParameterType = iReportItemParameterType
                objBRItem.IsContainerSelectionBRItem = bIsContainerSelectionBRItem
                objBRItem.ParameterName = objParamNames 'It can be Nothing
                objBRItem.ParameterType = objParamTypes 'It can be Nothing
            End If
        Catch objExcep As Exception
            ' Errors are logged and not rethrown, so the caller cannot tell a failed fill from a
            ' successful one.
            ReportDatabaseUtilities.WriteToLog(0, objExcep.Message, LogSourceName, "InitInsightReportItem")
        End Try
    End Sub

    ' Brief Description: Returns the parameter name and its parameter type for the 
    '                    specified BR item ID
    ' Input Parameters:
    '   szBRItemID      -  ID of BR item
    ' Output Parameters:
    '   objParamNames   -  Parameter name(s)
    '   objParamTypes   -  Their types
    Private Sub GetBuiltinReportItemParameterInfo(ByVal szBRItemID As String, ByRef objParamNames As Object, ByRef objParamTypes As Object)
        Const THIS_FUNCTION_NAME As String = "GetBuiltinReportItemParameterInfo"
        Try
            ' For an empty ID, both outputs keep whatever the caller passed in.
            If Not (ReportDatabaseUtilities.ISEmpty(szBRItemID)) Then
                Select Case szBRItemID
                    Case "BRGroupReportItem1", "BRGroupReportItem2", "BRGroupReportItem3"
                        'This reports need From/To date
                        ReDim objParamNames(1)
                        objParamNames(0) = "From"
                        objParamNames(1) = "To"
                        ReDim objParamTypes(1)
                        objParamTypes(0) = EvrenoConstants.ParameterType.ParameterTypeDate
                        objParamTypes(1) = EvrenoConstants.ParameterType.ParameterTypeDate

                    Case "BRGroupReportItem5", "BRGroupReportItem6", "BRGroupReportItem8"
                        ReDim objParamNames(0)
                        objParamNames(0) = "N"
                        ReDim objParamTypes(0)
                        objParamTypes(0) = EvrenoConstants.ParameterType.ParameterTypeNumeric

                    Case "BRGroupReportItem14"
                        ' Both container parameters use the container-selection type, including
                        ' the subcontainers flag.
                        ReDim objParamNames(1)
                        objParamNames(0) = "Container Name"
                        objParamNames(1) = "Includesubcontainers"
                        ReDim objParamTypes(1)
                        objParamTypes(0) = EvrenoConstants.ParameterType.ParameterTypeContainerSelection
                        objParamTypes(1) = EvrenoConstants.ParameterType.ParameterTypeContainerSelection

                    Case Else
                        objParamNames = Nothing
                        objParamTypes = Nothing
                End Select


            End If

            Exit Sub
        Catch objExcep As Exception
            ReportDatabaseUtilities.WriteToLog(0, objExcep.Message, LogSourceName, THIS_FUNCTION_NAME)
        End Try
    End Sub

    ' Brief Description: Store the built-in report item params on basis of which report is being generated
    '                    default values in the database. They will be retrieved from database next time
    ' Input Parameters:
    '   objBRItem       -   BR item object
    Private Sub StoreDefaultParamsForBRItemObject(ByRef objBRItem As Object)
        Dim sFromDate As Date
        Dim sToDate As Date
        Dim nDateOffsetType As EvrenoConstants.DateInterval
        Dim nDateConstValue As Double
        Dim objCurrentDate As Date
        Dim iCount As Integer
        Dim objParamValue As Object = Nothing
        Dim objCurrentADObjInfo As EVRENOManager60.ADObjectInfoBase
        Dim szBRItemContainerName As String = String.Empty
        Dim szIncludeSubContainers As String = ""
        Dim objParamNames As Object
        Dim objParamTypes As Object
        Dim szBRItemID As String
        Dim iBRItemParameterType As Integer

        Try

            If Not (objBRItem Is Nothing) Then
                ' Reports that are not parameterized store nothing. Their ParameterName is also
                ' Nothing, which the check below would skip as well.
                If objBRItem.IsParameterized Then
                    objParamNames = objBRItem.ParameterName
                    objParamTypes = objBRItem.ParameterType
                    iBRItemParameterType = objBRItem.ReportItemParameterType
                    szBRItemID = objBRItem.ReportID

                    ' Both checks are always evaluated because And does not short-circuit. Neither
                    ' side can throw here.
                    If (Not (objParamNames Is Nothing) And Not (objParamTypes Is Nothing)) Then
                        'Set default vales for some BR report items
                        Select Case iBRItemParameterType
                            Case 1
                                'Set the Default to & from date
                                Select Case szBRItemID
                                    Case "BRGroupReportItem1", "BRGroupReportItem2", "BRGroupReportItem3"
                                        'These reports need From/To date
                                        nDateOffsetType = EvrenoConstants.DEFAULT_TIME_STAMP_DATE_OFFSET_TYPE
                                        nDateConstValue = -7  'last 7 days
                                        sFromDate = Now ' Today
                                        sToDate = Now ' Today
                                End Select
                            Case 2
                                Select Case szBRItemID
                                    Case "BRGroupReportItem5"
                                        ' Default N for each member-count report, passed as a
                                        ' Short: 30 for more than N members, 5 for fewer than N
                                        ' members, and 1 for member of more than N groups.
                                        objParamValue = CShort(30)
                                    Case "BRGroupReportItem6"
                                        objParamValue = CShort(5)
                                    Case "BRGroupReportItem8"
                                        objParamValue = CShort(1)
                                End Select

                            Case 3
                                Select Case szBRItemID
                                    Case "BRGroupReportItem14"
                                        ' Container reports default to no container chosen, with
                                        ' subcontainers included. The flag is stored as the string
                                        ' "True", not as a Boolean.
                                        szBRItemContainerName = ""
                                        szIncludeSubContainers = "True"
                                End Select
                        End Select

                        ' Names and types are read with the same index, so both arrays must have
                        ' the same length and order. GetBuiltinReportItemParameterInfo builds them
                        ' as pairs.
                        For iCount = 0 To UBound(objParamNames)

                            ' Only the date and container names have a case here. For "N" the
                            ' value set before this loop is stored unchanged, so each numeric
                            ' report's default must be assigned above and must not be cleared
                            ' inside the loop.
                            Select Case objParamNames(iCount)
                                Case "From"
                                    ' With the default offset of -7, From is calculated back from
                                    ' today's date and To is today. Both are stored as ANSI date
                                    ' strings. A non-negative offset reverses this: From is the
                                    ' base date and To is calculated from it.
                                    If (nDateConstValue < 0) Then
                                        ' Calculate the from date relative to the system date
                                        Call ReportDatabaseUtilities.GetCalculatedDate(nDateOffsetType, nDateConstValue, sFromDate, objCurrentDate)
                                    Else
                                        objCurrentDate = sFromDate
                                    End If
                                    objParamValue = ReportDatabaseUtilities.ConvertDateToANSIDateString(objCurrentDate)

                                Case "To"
                                    If (nDateConstValue < 0) Then
                                        objCurrentDate = sToDate
                                    Else
                                        Call ReportDatabaseUtilities.GetCalculatedDate(nDateOffsetType, nDateConstValue, sFromDate, objCurrentDate)
                                    End If
                                    objParamValue = ReportDatabaseUtilities.ConvertDateToANSIDateString(objCurrentDate)

                                Case "Container Name"
                                    objParamValue = szBRItemContainerName

                                Case "Includesubcontainers"
                                    objParamValue = szIncludeSubContainers


                            End Select

                            objCurrentADObjInfo = New ADObjectInfoBase
                            objCurrentADObjInfo.AppPath = AppPath
                            objCurrentADObjInfo.AppInstallFolderPath = AppInstallFolderPath
                            ' The BuiltinReports database is checked again before every write, not
                            ' once per report.
                            objCurrentADObjInfo.CheckDB("BuiltinReports")
                            objCurrentADObjInfo = Nothing

                            ' The file path, report ID and parameter name together identify the
                            ' stored value. Each parameter is written on its own pass through this
                            ' loop.
                            Call ReportDatabaseUtilities.StoreBuiltinReportItemParamValueInDB(BuildAppFilePath("ARKADBRRpt.ark"), szBRItemID, LogSourceName, objParamNames(iCount), objParamTypes(iCount), objParamValue)

                        Next

                    End If
                End If
            End If


            Exit Sub

        Catch objExcep As Exception
            ReportDatabaseUtilities.WriteToLog(0, objExcep.Message, LogSourceName, "StoreDefaultParamsForBRItemObject")
        End Try

    End Sub

    ' Brief Description: Find the Primary report of the BR item object specified 
    '                    and returns the indicate its initialized status
    ' Input Parameters:
    '   objBRItem       - The report item object for which primary report name needs to found out
    ' Output Parameters:
    '   objBRItem       - BR Item object with its PrimaryReportID set to the primary report ID of this object, if any
    Private Sub InitPrimaryReportInfoForBRItemObject(ByRef objBRItem As Object)
        Dim objPrimaryReportNames As Object = Nothing
        Dim objPrimaryReportIDs As Object = Nothing
        Dim objPrimaryReportFullName As Object = Nothing

        Try
            ' A Nothing objBRItem throws here. The exception is logged and the item is left
            ' unchanged.
            If GetPrimaryReportNameForBRItem(objBRItem.ReportID, objPrimaryReportNames) Then
                Call MapArrayValues(objPrimaryReportNames, objPrimaryReportIDs)
                ' This replaces the String.Empty set by InitInsightReportItem. It only happens
                ' when a primary report is found, so an unknown ID keeps the empty value.
                objBRItem.PrimaryReportID = objPrimaryReportIDs

                Call ConvertStringArray(objPrimaryReportIDs, objPrimaryReportFullName)
                objBRItem.PrimaryReportFullName = objPrimaryReportFullName
            End If

            Exit Sub
        Catch objExcep As Exception
            ReportDatabaseUtilities.WriteToLog(0, objExcep.Message, LogSourceName, "InitPrimaryReportInfoForBRItemObject")
        Finally
            objPrimaryReportNames = Nothing
            objPrimaryReportIDs = Nothing
            objPrimaryReportFullName = Nothing
        End Try

    End Sub

    ' Brief Description: Find the Primary report for specified BR item ID and return its report type
    ' Input Parameters:
    '   szBRItemID      - The BR item ID for which primary report type needs to found out
    ' Output Parameters:
    '   objPrimaryReportNames   - Array containing the primary report type name
    Private Function GetPrimaryReportNameForBRItem(ByVal szBRItemID As String, ByRef objPrimaryReportNames As Object) As Boolean
        Dim bPrimaryReportFound As Boolean = True

        ' This clears any earlier array. An ID that matches no case then returns False with
        ' Nothing, not an earlier report's name.
        If Not (IsNothing(objPrimaryReportNames)) Then
            objPrimaryReportNames = Nothing
        End If

        Try
            Select Case szBRItemID
                Case "BRGroupReportItem1", "BRGroupReportItem2"
                    ReDim objPrimaryReportNames(0)
                    objPrimaryReportNames(0) = "Object"
                Case "BRGroupReportItem4"
                    ReDim objPrimaryReportNames(0)
                    objPrimaryReportNames(0) = "Members"
                Case "BRGroupReportItem5", "BRGroupReportItem6", "BRGroupReportItem15", "BRGroupReportItem16"
                    ReDim objPrimaryReportNames(0)
                    objPrimaryReportNames(0) = "Members"
                Case "BRGroupReportItem7"
                    ReDim objPrimaryReportNames(0)
                    objPrimaryReportNames(0) = "Member Of"
                Case "BRGroupReportItem8"
                    ReDim objPrimaryReportNames(0)
                    objPrimaryReportNames(0) = "Member Of"
                Case "BRGroupReportItem9", "BRGroupReportItem10", "BRGroupReportItem11", "BRGroupReportItem12", _
                     "BRGroupReportItem13", "BRGroupReportItem14"
                    ReDim objPrimaryReportNames(0)
                    objPrimaryReportNames(0) = "General"
                ' Deleted-group reports are based on the deleted-objects report, not on the
                ' general object report used by items 1 and 2.
                Case "BRGroupReportItem3"
                    ReDim objPrimaryReportNames(0)

                    objPrimaryReportNames(0) = "Deleted Objects"

                Case Else
                    bPrimaryReportFound = False
            End Select

            ' If an exception is thrown before this line, the function returns its default of
            ' False.
            GetPrimaryReportNameForBRItem = bPrimaryReportFound

        Catch objExcep As Exception
            ReportDatabaseUtilities.WriteToLog(0, objExcep.Message, LogSourceName, "GetPrimaryReportNameForBRItem")
        End Try
    End Function
#End Region


End Class
