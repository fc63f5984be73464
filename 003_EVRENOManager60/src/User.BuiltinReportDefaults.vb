Imports System.DirectoryServices


Partial Public Class User
    Inherits BaseClasses.SchemaAttributeManager
#Region "Error handle"
#End Region
#Region "Properties retrieval"
#Region "Report"

    Private Sub StoreDefaultParamsForBRItem(ByRef objBRItem As Object)
        '++
        'StoreDefaultParamsForBRItem
        'For the report parameters, the default values are given. But if no values are given
        'in ark file after parameter escaping, the report will become invalid. so the user has to
        'choose the parameters again. In order to avoid this we shall store the default values
        'in the appropriate database column. The columns are
        'ParameterValue-stores default values
        'ParameterValueDisplay - stores user specified values. If this column has null values
        'then the the default values will be used to escape parameters.
        '++
        Dim lngIndex As Integer
        Dim strDate As Date
        Dim strTo As Date
        Dim strFrom As Date
        Dim udtOffsetDateType As EvrenoReporting.EvrenoConstants.DateInterval
        Dim sngOffsetNumeric As Double
        ' This value is not reset inside the loop. A parameter name that matches none of the cases
        ' below is stored with the value left from the previous pass. For BRUserReportItem18, that
        ' means the short 1 is stored under each such name.
        Dim varParamValueString As Object = Nothing
        Dim strContainerName As String = String.Empty
        Dim strIncludeSubContainers As String = String.Empty
        Dim strReportID As String
        Dim objADInfoBase As ADObjectInfoBase
        Try
            If Not objBRItem Is Nothing Then
                If objBRItem.IsParameterized Then
                    Dim vntParamArray As Object
                    Dim vntParamType As Object
                    Dim intReportItemParamType As Integer
                    vntParamArray = objBRItem.ParameterName
                    vntParamType = objBRItem.ParameterType
                    intReportItemParamType = objBRItem.ReportItemParameterType
                    strReportID = objBRItem.ReportID
                    If (Not vntParamArray Is Nothing) And (Not vntParamType Is Nothing) Then
                        Select Case intReportItemParamType
                            Case 1
                                Select Case strReportID
                                    ' Offset of -7 in the default time stamp offset type.
                                    Case "BRUserReportItem1", "BRUserReportItem2", "BRUserReportItem3", "BRUserReportItem19", "BRUserReportItem20"
                                        udtOffsetDateType = EvrenoReporting.EvrenoConstants.DEFAULT_TIME_STAMP_DATE_OFFSET_TYPE
                                        sngOffsetNumeric = -7
                                        strFrom = Now
                                        strTo = Now
                                    ' Offset of +1 month.
                                    Case "BRUserReportItem7", "BRUserReportItem11"
                                        udtOffsetDateType = EvrenoReporting.EvrenoConstants.DateInterval.DateIntervalMonth
                                        sngOffsetNumeric = 1
                                        strFrom = Now
                                        strTo = Now
                                End Select
                            Case 2
                                Select Case strReportID
                                    Case "BRUserReportItem18"
                                        ' Parameter type 2 stores the short value 1.
                                        varParamValueString = CShort(1)
                                End Select
                            Case 3
                                Select Case strReportID
                                    ' Parameter type 3 stores an empty container name and includes
                                    ' subcontainers.
                                    Case "BRUserReportItem27"
                                        strContainerName = ""
                                        strIncludeSubContainers = "True"
                                End Select
                        End Select
                        ' ParameterName and ParameterType are parallel arrays read with the same
                        ' index. ParameterType needs at least as many entries as ParameterName.
                        For lngIndex = 0 To UBound(vntParamArray)
                            Select Case vntParamArray(lngIndex)
                                Case "From"
                                    ' Both dates are computed from strFrom. A negative offset
                                    ' moves back from it to give From, and To stays at strTo. A
                                    ' positive offset keeps From at strFrom and moves forward from
                                    ' it to give To. So items 1, 2, 3, 19 and 20 cover the last
                                    ' seven offset units up to now, and items 7 and 11 cover now
                                    ' to one month ahead.
                                    If sngOffsetNumeric < 0 Then
                                        EvrenoReporting.ReportDatabaseUtilities.GetCalculatedDate(udtOffsetDateType, sngOffsetNumeric, strFrom, strDate)
                                    Else
                                        strDate = strFrom
                                    End If
                                    ' Dates are stored as ANSI date strings, not as Date values.
                                    varParamValueString = EvrenoReporting.ReportDatabaseUtilities.ConvertDateToANSIDateString(strDate)
                                Case "To"
                                    If sngOffsetNumeric < 0 Then
                                        strDate = strTo
                                    Else
                                        EvrenoReporting.ReportDatabaseUtilities.GetCalculatedDate(udtOffsetDateType, sngOffsetNumeric, strFrom, strDate)
                                    End If
                                    varParamValueString = EvrenoReporting.ReportDatabaseUtilities.ConvertDateToANSIDateString(strDate)
                                Case "Container Name"
                                    varParamValueString = strContainerName
                                Case "Includesubcontainers"
                                    varParamValueString = strIncludeSubContainers
                            End Select
                            objADInfoBase = New ADObjectInfoBase
                            objADInfoBase.AppPath = AppPath
                            objADInfoBase.AppInstallFolderPath = AppInstallFolderPath
                            ' This runs before every parameter write, not once per report item.
                            objADInfoBase.CheckDB("BuiltinReports")
                            objADInfoBase = Nothing
                            EvrenoReporting.ReportDatabaseUtilities.StoreBuiltinReportItemParamValueInDB(GetEnumFilePath("ARKADBRRpt.ark"), strReportID, LogSourceName, vntParamArray(lngIndex), vntParamType(lngIndex), varParamValueString)
                        Next
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any failure ends the loop, so the parameters after the failing one are not stored.
            EvrenoReporting.ReportDatabaseUtilities.WriteToLog(0, ex.Message, LogSourceName, "StoreDefaultParamsForBRItemObject")
        End Try
    End Sub

    Private Sub InitPrimaryReportInfoForBRItem(ByRef objBRItem As Object)
        '++
        'InitPrimaryReportInfoForBRItem
        'In this the primary report of the report item and its full name are identified
        '++
        Dim varntBuiltnReportName As Object = Nothing
        Dim varntArkADBRRptPrimaryReportID As Object = Nothing
        Dim varntArkADBRRptPrimaryReportFullName As Object = Nothing
        Try
            ' PrimaryReportID and PrimaryReportFullName are set only when the ID maps to a primary
            ' report. Otherwise they keep their current values.
            If GetPrimaryReportNameForBRItem(objBRItem.ReportID, varntBuiltnReportName) Then

                TranslateItems(varntBuiltnReportName, varntArkADBRRptPrimaryReportID)
                objBRItem.PrimaryReportID = varntArkADBRRptPrimaryReportID

                ' Full names are derived from the translated IDs, so this must follow
                ' TranslateItems.
                ConvertArrayValues(varntArkADBRRptPrimaryReportID, varntArkADBRRptPrimaryReportFullName)
                objBRItem.PrimaryReportFullName = varntArkADBRRptPrimaryReportFullName

            End If
        Catch ex As Exception
            EvrenoReporting.ReportDatabaseUtilities.WriteToLog(0, ex.Message, LogSourceName, "InitPrimaryReportInfoForBRItemObject")
        Finally
            varntBuiltnReportName = Nothing
            varntArkADBRRptPrimaryReportID = Nothing
            varntArkADBRRptPrimaryReportFullName = Nothing
        End Try

    End Sub

    Private Function GetPrimaryReportNameForBRItem(ByVal strReportID As String, ByRef varntBuiltnReportName As Object) As Boolean
        Dim blnInitResult As Boolean = True
        ' Clearing the argument first means the caller never sees an array from an earlier call.
        If Not IsNothing(varntBuiltnReportName) Then varntBuiltnReportName = Nothing
        Try
            Select Case strReportID
                Case "BRUserReportItem1", "BRUserReportItem2"
                    ReDim varntBuiltnReportName(0)
                    varntBuiltnReportName(0) = "Object"
                Case "BRUserReportItem4", "BRUserReportItem5", "BRUserReportItem6", "BRUserReportItem8" _
                 , "BRUserReportItem9", "BRUserReportItem10", "BRUserReportItem12", "BRUserReportItem13" _
                 , "BRUserReportItem14", "BRUserReportItem15", "BRUserReportItem16", "BRUserReportItem17" _
                 , "BRUserReportItem25", "BRUserReportItem26"
                    ReDim varntBuiltnReportName(0)
                    varntBuiltnReportName(0) = "Account"
                Case "BRUserReportItem18"
                    ReDim varntBuiltnReportName(0)
                    varntBuiltnReportName(0) = "Member Of"
                Case "BRUserReportItem19"
                    ReDim varntBuiltnReportName(0)
                    varntBuiltnReportName(0) = "Additional Account Info"
                Case "BRUserReportItem7", "BRUserReportItem20", "BRUserReportItem24" _
                 , "BRUserReportItem28"
                    ReDim varntBuiltnReportName(0)
                    varntBuiltnReportName(0) = "Additional Account Info"
                Case "BRUserReportItem11"
                    ReDim varntBuiltnReportName(0)
                    varntBuiltnReportName(0) = "Account"
                Case "BRUserReportItem3"
                    ReDim varntBuiltnReportName(0)
                    varntBuiltnReportName(0) = "Deleted Objects"
                Case "BRUserReportItem21"
                    ReDim varntBuiltnReportName(0)
                    varntBuiltnReportName(0) = "Profile"
                Case "BRUserReportItem22"
                    ReDim varntBuiltnReportName(0)
                    varntBuiltnReportName(0) = "Dial-in"
                Case "BRUserReportItem23"
                    ReDim varntBuiltnReportName(0)
                    varntBuiltnReportName(0) = "Member Of"
                Case "BRUserReportItem27"
                    ReDim varntBuiltnReportName(0)
                    varntBuiltnReportName(0) = "General"
                Case Else
                    blnInitResult = False
            End Select
            ' An unlisted ID returns False and leaves the argument Nothing. An exception also
            ' returns False, because the function result is never assigned.
            GetPrimaryReportNameForBRItem = blnInitResult
        Catch ex As Exception
            EvrenoReporting.ReportDatabaseUtilities.WriteToLog(0, ex.Message, LogSourceName, "GetPrimaryReportNameForBRItem")
        End Try
    End Function

    Private Sub StoreDefaultFieldsForBRItem(ByRef objBRItem As Object)
        '++
        'StoreDefaultFieldsForBRItem
        'Storing the default fields. Deafult fields are not visible to the user. It is system defined concept.
        'For every reportitem a set of default fields are defined based on the objects to which it belongs.
        'For example for BuiltinReportItem of user object, the properties like membership and other information can
        'be obtained only by having the logonname, firstname, middlename as the field seletcted. So these three
        'properties are the default fields for user object. Here like in the reportitem we are retrieving the entire
        'fields becuase the fields are not visible to the user and we dont have to assign shortname to them.

        Dim lngCnt01, lngCnt02, lngSize01 As Integer
        Dim strDefaultReportValues As String
        Dim ListOfDefaultFields, ListOfAllFields, ListOfTableNames As Object
        Dim strReportID As String
        ListOfDefaultFields = Nothing
        ListOfTableNames = Nothing
        strDefaultReportValues = String.Empty

        Try
            'In the arkdefault file for each table a set of default fields are defined 
            FillAllFields(objBRItem.PrimaryReportID, ListOfDefaultFields)
            ' PrimaryReportID must already be set by InitPrimaryReportInfoForBRItem. If it is
            ' Nothing, FillAllFields logs the error and leaves the list Nothing. The UBound
            ' below then throws, the error is logged, and no default fields are stored.
            objBRItem.DefaultFields = ListOfDefaultFields
            'According to spec there should not be a provision for the user to add default fields.
            'This is kept to centralize the adition of fields which should be in the database.
            objBRItem.DefaultSelectFields = GetReportItemColumns(objBRItem.ReportID)

            'Identify the tablename which holds both the fields..
            FillTableNames(objBRItem.PrimaryReportID, ListOfTableNames)

            ' Holds one table name per primary report ID, in the same order.
            objBRItem.PrimaryReportTableName = ListOfTableNames

            strReportID = objBRItem.ReportID

            For lngCnt01 = 0 To UBound(ListOfDefaultFields)
                ListOfAllFields = (ListOfDefaultFields(lngCnt01))

                ' A primary report whose field lookup gave Nothing adds nothing to the string.
                If Not IsNothing(ListOfAllFields) Then
                    lngSize01 = UBound(ListOfAllFields)

                    For lngCnt02 = 0 To lngSize01
                        ' A comma goes only between fields of the same list, not between lists.
                        ' For example, lists ("LogonName","FirstName") and ("MiddleName") give
                        ' "[LogonName],[FirstName][MiddleName]".
                        strDefaultReportValues = strDefaultReportValues & "[" & ListOfAllFields(lngCnt02) & "]"
                        If lngCnt02 < lngSize01 Then strDefaultReportValues = strDefaultReportValues & ","
                    Next
                End If
            Next

            ' Store the values in the database
            EvrenoReporting.ReportDatabaseUtilities.StoreBRItemDefaultFieldsInDB(GetEnumFilePath("ARKADBRRpt.ark"), strReportID, LogSourceName, strDefaultReportValues)
        Catch ex As Exception
            EvrenoReporting.ReportDatabaseUtilities.WriteToLog(0, ex.Message, LogSourceName, "StoreDefaultFieldsForBRItemObject")
        Finally
            ListOfDefaultFields = Nothing
        End Try

    End Sub

    Private Sub FillTableNames(ByVal varPrimaryReportID As Object, ByRef varTableNames As Object)
        '++
        'FillTableNames
        'Identify the tablename which holds both the fields.. First ellement in the ListofAllFields array is table name
        '++
        Dim lngCnt As Integer

        'Pass ListOfFields Array back to calling procedure...
        If Not EvrenoReporting.ReportDatabaseUtilities.ISEmpty(varTableNames) Then varTableNames = Nothing

        Try
            ' Errors below are logged, and varTableNames can be left partly filled or holding Nothing
            ' entries.
            ReDim varTableNames(0 To UBound(varPrimaryReportID))

            For lngCnt = 0 To UBound(varPrimaryReportID)
                ' Only the first element returned by GetTableName is kept as the table name.
                varTableNames(lngCnt) = GetTableName(varPrimaryReportID(lngCnt))(0)
            Next
        Catch ex As Exception
            EvrenoReporting.ReportDatabaseUtilities.WriteToLog(0, ex.Message, LogSourceName, "FillTableNames")
        End Try
    End Sub


    Private Sub FillAllFields(ByVal varPrimaryReportID As Object, ByRef varDefaultFields As Object)
        '++
        'FillAllFields
        'This is to get the set of default fields defined in the arkdefault.inifor the primary report of current report
        '++
        Dim lngCnt2 As Integer

        'Pass ListOfFields Array back to calling procedure...
        If Not EvrenoReporting.ReportDatabaseUtilities.ISEmpty(varDefaultFields) Then varDefaultFields = Nothing

        Try
            ' Errors below are logged. The caller then sees varDefaultFields as Nothing or only partly filled.
            ReDim varDefaultFields(0 To UBound(varPrimaryReportID))
            For lngCnt2 = 0 To UBound(varPrimaryReportID)
                varDefaultFields(lngCnt2) = GetAllFields(varPrimaryReportID(lngCnt2), -1)
            Next

        Catch ex As Exception
            EvrenoReporting.ReportDatabaseUtilities.WriteToLog(0, ex.Message, LogSourceName, "FillAllFields")
        End Try
    End Sub

#End Region

#End Region

    Public Function IsParameterisedBRItem(ByVal strReportID As String) As Boolean
        '++
        'IsParameterisedBRItem
        'This function is needed because the report item dialog is to be displayed based on the fact whether the
        'reportitem is parameterised or not.
        '++
        Dim blnResult As Boolean
        Try
            ' IDs not listed here return False, the Boolean default.
            Select Case strReportID
                Case "BRUserReportItem1", "BRUserReportItem2", "BRUserReportItem3", "BRUserReportItem19" _
                     , "BRUserReportItem20", "BRUserReportItem7", "BRUserReportItem11" _
                     , "BRUserReportItem27"
                    ' BRUserReportItem27 is parameterised and is also the only container selection
                    ' item.
                    blnResult = True
                Case "BRUserReportItem18"
                    blnResult = True
                Case "BRUserReportItem4", "BRUserReportItem5", "BRUserReportItem6", "BRUserReportItem8", "BRUserReportItem9" _
                     , "BRUserReportItem10", "BRUserReportItem12", "BRUserReportItem13", "BRUserReportItem14" _
                     , "BRUserReportItem15", "BRUserReportItem16", "BRUserReportItem17", "BRUserReportItem21" _
                     , "BRUserReportItem22", "BRUserReportItem23", "BRUserReportItem24", "BRUserReportItem25" _
                     , "BRUserReportItem26", "BRUserReportItem28"
                    blnResult = False
            End Select
            IsParameterisedBRItem = blnResult
        Catch ex As Exception
            EvrenoReporting.ReportDatabaseUtilities.WriteToLog(0, ex.Message, LogSourceName, "IsParameterisedBRItem")
        End Try

    End Function

    Public Function IsContainerSelectionBRItem(ByVal strReportID As String) As Boolean
        '++
        'IsContainerSelectionBRItem
        'This function is needed because we need to know a reportitem needs container to be selected or not.
        '++
        Dim blnResult As Boolean
        Try
            Select Case strReportID
                ' Only BRUserReportItem27 needs a container to be chosen. Every other ID returns
                ' False.
                Case "BRUserReportItem27"
                    blnResult = True
                Case Else
                    blnResult = False
            End Select
            IsContainerSelectionBRItem = blnResult
        Catch ex As Exception
            EvrenoReporting.ReportDatabaseUtilities.WriteToLog(0, ex.Message, LogSourceName, "IsContainerSelectionBRItem")
        End Try
    End Function

End Class
