' Creates the saved built-in filters for object-based built-in reports from definitions returned
' by EVRENOManager60.ADObjectInfoBase. Each definition is a "FilterName;ReportName" string. The
' report name yields a list of "ReportID;TableName" pairs and one set of filter conditions, and
' the same filter is saved once per pair through a single SavedFilterManager. Any error stops the
' run, is logged, and makes the function return False.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace Reporting
Friend Class BuiltinFilterLoader
    Public Function CreateBuiltinFilters() As Boolean
        ' Every error jumps to ErrWarn and the remaining definitions are skipped. Filters already
        ' saved before the error stay saved.
        On Error GoTo ErrWarn
        Dim AllBuiltinFilters() As String
        Dim AllReportsNames() As String
        Dim AllFilters() As String
        Dim ReportID As String
        Dim strAppDefObjectReportFilter As String
        Dim FilterReportName As String
        Dim Spoint As Short
        Dim FilterName As String
        Dim FilterFields As Object
        Dim FilterValues As Object
        Dim FilterReportTableName As String
        Dim NoFilters As Short
        Dim IfNo As Short
        Dim oFilterObj As SavedFilterManager

        AllReportsNames = Nothing
        AllFilters = Nothing
        FilterValues = Nothing
        FilterFields = Nothing

        ' Set to True first, because a run without errors also falls through into ErrWarn, and
        ' only a nonzero Err.Number there changes the result to False.
        CreateBuiltinFilters = True
        ' Declared As Object, so every call on it below is late bound and a wrong method name
        ' fails only at runtime.
        Dim oADobjectinfo As Object = New EVRENOManager60.ADObjectInfoBase
        AllBuiltinFilters = VB6.CopyArray(oADobjectinfo.GetListofBuiltinFilters())
        If IsNothing(AllBuiltinFilters) = False Then
            ' The app path and the new-filter edit mode are set once and reused for every save.
            ' Inside the loops only the report ID, table name and report type are set again.
            oFilterObj = New SavedFilterManager
            oFilterObj.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, EVRENOManager60.Support.Common.CurrentPath(""))
            oFilterObj.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyEditMode, SavedFilterManager.FilterEditMode.SavedFilterModeNew)

            For NoFilters = 0 To UBound(AllBuiltinFilters)
                ' Splits at the first semicolon. For "Stale;Users", Spoint is 6, FilterName is
                ' "Stale" and FilterReportName is "Users". An entry with no semicolon gives Spoint
                ' 0, so Mid gets a length of -1 and throws, which ends the whole run through
                ' ErrWarn.
                Spoint = InStr(AllBuiltinFilters(NoFilters), ";")
                FilterName = Mid(AllBuiltinFilters(NoFilters), 1, Spoint - 1)
                FilterReportName = Mid(AllBuiltinFilters(NoFilters), Spoint + 1)

                ' Both lists are fetched once per definition. If either comes back Nothing, UBound
                ' in the next loop throws and the run ends with False.
                AllReportsNames = oADobjectinfo.GetReportIDAndTableNameForBuiltinFilter(FilterReportName)
                AllFilters = oADobjectinfo.GetFilterConditionsForBuiltinFilter(FilterReportName)
                For IfNo = 0 To UBound(AllReportsNames)
                    Spoint = InStr(AllReportsNames(IfNo), ";")

                    ReportID = Mid(AllReportsNames(IfNo), 1, Spoint - 1)
                    FilterReportTableName = Mid(AllReportsNames(IfNo), Spoint + 1)

                    ' The field list depends on both the report ID and the filter report name, so
                    ' it is fetched again for each pair.
                    strAppDefObjectReportFilter = oADobjectinfo.GetFilterFieldsForReport(ReportID, FilterReportName)

                    oFilterObj.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyReportID, ReportID)
                    oFilterObj.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyReportTableName, FilterReportTableName)
                    oFilterObj.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyReportType, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedBuiltinReport)

                    ' Saves the same FilterName and conditions under each report ID and table
                    ' pair, so one definition can produce several saved filters.
                    oFilterObj.SaveFilterFromArray(FilterName, AllFilters, strAppDefObjectReportFilter, SavedFilterManager.FilterCategory.FilterTypeAppDefinedObjectReportFilter)
                Next

                If Not IsNothing(AllReportsNames) Then
                    AllReportsNames = Nothing
                End If
                If Not IsNothing(AllFilters) Then
                    AllFilters = Nothing
                End If
            Next

        End If

' Reached both after an error and after normal completion, so the cleanup below always runs
' exactly once.
ErrWarn:
        If Err.Number <> 0 Then
            ' The error is logged here and not raised, so callers learn of a failure only through
            ' the False return value.
            WriteToLog(Err.Number, Err.Description, "BuiltinFilter", "CreateBuiltinFilters")
            CreateBuiltinFilters = False
        End If

        ' Releases the arrays and objects on both the success path and the error path.
        If Not IsNothing(AllBuiltinFilters) Then
            AllBuiltinFilters = Nothing
        End If
        If Not IsNothing(AllReportsNames) Then
            AllReportsNames = Nothing
        End If
        If Not IsNothing(AllFilters) Then
            AllFilters = Nothing
        End If
        oADobjectinfo = Nothing
        oFilterObj = Nothing

    End Function
End Class
End Namespace
