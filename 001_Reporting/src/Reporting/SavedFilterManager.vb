Imports Microsoft.VisualBasic.Compatibility

Namespace Reporting
    ''' <summary>
    ''' Create, load, delete and use filters that have been saved with
    ''' the reports.
    ''' </summary>
    Friend Class SavedFilterManager

        ''' <summary>
        ''' Placeholder text put first in every field combobox; it is stored with the item data
        ''' INVALID_LISTBOX_ITEM_INDEX, so InsertFilterColumnNames can skip it by that data when it
        ''' turns the combobox into a saved column list.
        ''' </summary>
        Private Const SELECT_ITEM As String = "--Select--"
        ''' <summary>
        ''' -1 plays two parts here: it is the item data that marks the placeholder entry, and the
        ''' starting value of the added-item index before Items.Add returns the real one.
        ''' LoadFilterOperatorsToCombo also treats a field type of -1 as "nothing selected".
        ''' </summary>
        Private Const INVALID_LISTBOX_ITEM_INDEX As Short = -1
        ''' <summary>
        ''' Used as the caption of every message box this class shows, so all its warnings appear
        ''' under one title.
        ''' </summary>
        Private Const MODULE_NAME As String = "Advanced Filter"
        ''' <summary>
        ''' Only a file name, never a path. GetSavedFilterDBPath puts it after the application path.
        ''' Every connection to it uses the Jet OLE DB provider, and CreateEmptyDatabase makes it
        ''' through an ADOX catalog.
        ''' </summary>
        Private Const SAVED_FILTER_DATABASE_NAME As String = "SavedFilters.src"

        ''' <summary>
        ''' Full path of the report database.
        ''' </summary>
        Private strReportDBName As String
        ''' <summary>
        ''' Name of the report table.
        ''' </summary>
        Private strTableName As String
        ''' <summary>
        ''' Fields of the last recordset loaded into a combobox.
        ''' </summary>
        Private rstFieldNames As Object
        ''' <summary>
        ''' The filter name.
        ''' </summary>
        Private varFilterName As String

        ''' <summary>
        ''' Starts at 0, which is SavedFilterModeNone, until SetInfo sets it. SaveFilter and
        ''' SaveFilterFromArray check for SavedFilterModeNew to decide on the duplicate-name check
        ''' and on whether to write a new properties row. SetInfo writes this field directly, so the
        ''' property setter's refusal of None does not apply on that path.
        ''' </summary>
        Private varMode As FilterEditMode

        ''' <summary>
        ''' When not empty, saves look up and store filters by report ID plus report type. When
        ''' empty, they use the table name instead, and the report type written stays 0.
        ''' </summary>
        Private strReportID As String
        ''' <summary>
        ''' SQL where clause set by the report.
        ''' </summary>
        Private strSQLWhere As String

        ''' <summary>
        ''' Folder that holds the saved filter database. GetSavedFilterDBPath falls back to the
        ''' executable's folder when this is blank, while CheckTableReportDBDetails refuses to go on
        ''' without it.
        ''' </summary>
        Private strAppPath As String

        ''' <summary>
        ''' Backs the FilterPropertyFilterType property. SaveFilter and SaveFilterFromArray declare
        ''' an optional parameter with the same name, which hides this field inside them, so the
        ''' filter type they write comes from their argument, not from here.
        ''' </summary>
        Private FilterTypeValue As FilterCategory

        ''' <summary>
        ''' Starts at -1 to mean "not set". The save methods refuse to run when a report ID is given
        ''' but this is still -1.
        ''' </summary>
        Private lngReportType As EVRENOManager60.Support.Common.ReportTypeEnum = CType(-1, EVRENOManager60.Support.Common.ReportTypeEnum)

        ''' <summary>
        ''' Only stored by SetInfo and handed back by GetInfo; no other member of this class reads
        ''' it.
        ''' </summary>
        Private strDefaultSQLQuery As String

        ''' <summary>
        ''' Writes the selected value straight into the backing field rather than through the
        ''' private properties. A where clause set here is therefore not trimmed, and an edit mode
        ''' of None is not rejected. Each value is converted with CStr or CType, so the caller must
        ''' pass something convertible to the target type.
        ''' </summary>
        Public Sub SetInfo(ByRef PropertyName As FilterProperty, ByRef varPropValue As Object)
            Select Case PropertyName
                Case FilterProperty.FilterPropertyReportDatabaseName
                    strReportDBName = CStr(varPropValue)
                Case FilterProperty.FilterPropertyAppPath
                    strAppPath = CStr(varPropValue)
                Case FilterProperty.FilterPropertyReportTableName
                    strTableName = CStr(varPropValue)
                Case FilterProperty.FilterPropertyEditMode
                    varMode = CType(varPropValue, FilterEditMode)
                Case FilterProperty.FilterPropertyFilterName
                    varFilterName = CStr(varPropValue)
                Case FilterProperty.FilterPropertyReportID
                    strReportID = CStr(varPropValue)
                Case FilterProperty.FilterPropertySQLWhereClause
                    strSQLWhere = CStr(varPropValue)
                Case FilterProperty.FilterPropertyFilterType
                    FilterTypeValue = CType(varPropValue, FilterCategory)
                Case FilterProperty.FilterPropertyReportType
                    lngReportType = CType(varPropValue, EVRENOManager60.Support.Common.ReportTypeEnum)
                Case FilterProperty.FilterPropertyDefaultSQLQuery
                    strDefaultSQLQuery = CStr(varPropValue)
                ' Any selector without a case here, including
                ' FilterPropertySavedFilterDatabaseName (which has only a getter), shows a warning
                ' and leaves every field unchanged.
                Case Else
                    MsgBox("Invalid property name.", MsgBoxStyle.Exclamation, MODULE_NAME)
            End Select
        End Sub

        ''' <summary>
        ''' Reads the value back through the private properties, except the default SQL query, which
        ''' comes straight from its field. The result is boxed as Object, so callers must cast it.
        ''' For the saved filter database name it returns only the constant file name, not the full
        ''' path.
        ''' </summary>
        Public Function GetInfo(ByRef PropertyName As FilterProperty) As Object
            Dim lngRetVal As Object
            ' Stays Nothing when the selector has no case, so a caller gets Nothing after the
            ' warning box.
            lngRetVal = Nothing
            Select Case PropertyName
                Case FilterProperty.FilterPropertyReportDatabaseName
                    lngRetVal = FilterPropertyReportDatabaseName
                Case FilterProperty.FilterPropertyAppPath
                    lngRetVal = FilterPropertyAppPath
                Case FilterProperty.FilterPropertyReportTableName
                    lngRetVal = FilterPropertyReportTableName
                Case FilterProperty.FilterPropertyEditMode
                    lngRetVal = FilterPropertyEditMode
                Case FilterProperty.FilterPropertyFilterName
                    lngRetVal = FilterPropertyFilterName
                Case FilterProperty.FilterPropertyReportID
                    lngRetVal = FilterPropertyReportID
                Case FilterProperty.FilterPropertySavedFilterDatabaseName
                    ' Gives back the bare file name. A caller that needs the full location must
                    ' add the application path itself, the way GetSavedFilterDBPath does.
                    lngRetVal = FilterPropertySavedFilterDatabaseName
                Case FilterProperty.FilterPropertySQLWhereClause
                    lngRetVal = FilterPropertySQLWhereClause
                Case FilterProperty.FilterPropertyFilterType
                    lngRetVal = FilterPropertyFilterType
                Case FilterProperty.FilterPropertyReportType
                    lngRetVal = FilterPropertyReportType
                Case FilterProperty.FilterPropertyDefaultSQLQuery
                    lngRetVal = strDefaultSQLQuery
                Case Else
                    MsgBox("Invalid property name.", MsgBoxStyle.Exclamation, MODULE_NAME)
            End Select
            Return lngRetVal
        End Function

        ''' <summary>
        ''' Get or set the report database.
        ''' </summary>
        Private Property FilterPropertyReportDatabaseName() As String
            Get
                Return strReportDBName
            End Get
            Set(ByVal Value As String)
                strReportDBName = Value
            End Set
        End Property

        ''' <summary>
        ''' Get or set the report table name.
        ''' </summary>
        Private Property FilterPropertyReportTableName() As String
            Get
                Return strTableName
            End Get
            Set(ByVal Value As String)
                strTableName = Value
            End Set
        End Property

        ''' <summary>
        ''' Get the name of the SavedFilter source file.
        ''' </summary>
        Private ReadOnly Property FilterPropertySavedFilterDatabaseName() As String
            Get
                Return SAVED_FILTER_DATABASE_NAME
            End Get
        End Property

        ''' <summary>
        ''' Get or set the filter type.
        ''' </summary>
        Private Property FilterPropertyFilterType() As FilterCategory
            Get
                Return FilterTypeValue
            End Get
            Set(ByVal Value As FilterCategory)
                FilterTypeValue = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the filter name.
        ''' </summary>
        Private Property FilterPropertyFilterName() As String
            Get
                Return varFilterName
            End Get
            Set(ByVal Value As String)
                varFilterName = Value
            End Set
        End Property

        ''' <summary>
        ''' Get or set the edit mode.
        ''' </summary>
        Private Property FilterPropertyEditMode() As FilterEditMode
            Get
                Return varMode
            End Get
            Set(ByVal Value As FilterEditMode)
                ' SavedFilterModeNone is refused here with a warning, leaving the old mode in
                ' place. This check only runs when the property setter is used, not when SetInfo
                ' assigns the field.
                If Value <> FilterEditMode.SavedFilterModeNone Then
                    varMode = Value
                Else
                    MsgBox("Invalid mode value.", MsgBoxStyle.Exclamation, MODULE_NAME)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Get or set the report ID.
        ''' </summary>
        Private Property FilterPropertyReportID() As String
            Get
                Return strReportID
            End Get
            Set(ByVal Value As String)
                strReportID = Value
            End Set
        End Property

        ''' <summary>
        ''' Get or set the ReportTypeEnum value.
        ''' </summary>
        Private Property FilterPropertyReportType() As EVRENOManager60.Support.Common.ReportTypeEnum
            Get
                Return lngReportType
            End Get
            Set(ByVal Value As EVRENOManager60.Support.Common.ReportTypeEnum)
                lngReportType = Value
            End Set
        End Property

        ''' <summary>
        ''' Get or set the SQL where clause of the report.
        ''' </summary>
        Private Property FilterPropertySQLWhereClause() As String
            Get
                Return strSQLWhere
            End Get
            Set(ByVal Value As String)
                ' Trimming happens only when this setter is used. SetInfo stores the raw text,
                ' which is why GetSQLQueryOfFilter trims again before it tests the clause's first
                ' word.
                strSQLWhere = Trim(Value)
            End Set
        End Property

        ''' <summary>
        ''' Get or set the application path.
        ''' </summary>
        Private Property FilterPropertyAppPath() As String
            Get
                Return strAppPath
            End Get
            Set(ByVal Value As String)
                strAppPath = Value
            End Set
        End Property

        ''' <summary>
        ''' Create an empty saved filters database.
        ''' </summary>
        ''' <param name="strDBName">
        ''' Name of the database file.
        ''' </param>
        Public Function CreateSavedFilterDatabase(ByVal strDBName As String) As Boolean
            ' Any runtime error jumps to LocalErrHandler, which sets the result to False and
            ' resumes at the cleanup block, so the connection is closed on both paths.
            On Error GoTo LocalErrHandler

            Dim blnRetVal As Boolean
            Dim objConnection As Object
            objConnection = Nothing

            ' An existing file counts as success. Its tables are not checked, so an older file
            ' without the [Report Type] columns is left for UpgradeSavedFiltersDatabase to handle.
            CreateSavedFilterDatabase = True

            'Check for the saved filters database file.
            If Len(Trim(Dir(strDBName, vbReadOnly Or vbHidden Or vbSystem))) <> 0 Then
                Exit Function
            End If

            ' From this point every early exit reports False, until all three tables have been
            ' created.
            blnRetVal = False
            CreateSavedFilterDatabase = False

            ' ADOX creates the empty Jet file. If it cannot, nothing else is tried and the result
            ' stays False.
            If Not CreateEmptyDatabase(strDBName) Then Exit Function

            ' The connection is late bound through CreateObject, so every ADO member called on it
            ' is resolved at run time.
            objConnection = CreateObject("ADODB.Connection")

            'Open connection to the database.
            objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & strDBName)

            ' State is nonzero only when the connection opened, so a failed open skips table
            ' creation and returns False.
            If objConnection.State Then
                ' All three tables repeat [Filter Name], [Report ID], [Report Type] and [Table
                ' Name]. Every lookup, delete and insert in this class selects rows by that same
                ' set of columns, so they must stay the same across the tables.
                objConnection.Execute(
    "Create Table [tblSavedFilters] " & _
    " ([Filter Name] Text(150), " & _
    "[Report ID] Text(100), " & _
    "[Report Type] Integer, " & _
    "[Table Name] Text(100), " & _
    "[Filter Type] Integer, " & _
    "[Version] Text(10), " & _
    "[Obsolete] YesNo)", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)

                ' [Field] is a Memo column holding one comma separated column list per filter,
                ' which GetSavedFilterFields reads back as a single string.
                objConnection.Execute(
    "Create Table [tblSavedFilterColumnsList] " & _
    " ([Filter Name] Text(150), " & _
    "[Report ID] Text(100), " & _
    "[Report Type] Integer, " & _
    "[Table Name] Text(100), " & _
    "[Field] Memo)", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)

                ' [Sno] gives the order of a filter's conditions. The insert routines number them
                ' from 1, and GetSavedFilterConditions sorts by it.
                objConnection.Execute(
    "Create Table [tblSavedFilterConditions] " & _
    "  ([Filter Name] Text(150), " & _
    "[Report ID] Text(100), " & _
    "[Report Type] Integer, " & _
    "[Table Name] Text(100), " & _
    "[Sno] Integer, " & _
    "[Condition] Memo)", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)

                ' Success is recorded only after all three Create Table statements ran without
                ' raising an error.
                blnRetVal = True
            End If
' Reached both when the method finishes normally and through Resume from the error handler. It
' closes the connection only if it is still open, so it is never closed twice.
ErrHandler:
            'Close an open connection object on the report database.
            If Not (objConnection Is Nothing) Then
                If objConnection.State Then
                    objConnection.Close()
                End If
                objConnection = Nothing
            End If
            ' The function result is set here from blnRetVal, overriding the True or False
            ' assigned earlier in the method.
            CreateSavedFilterDatabase = blnRetVal
            Exit Function

LocalErrHandler:
            blnRetVal = False
            ' Resume clears the error state and continues at the cleanup label, so the open
            ' connection is still released.
            Resume ErrHandler
        End Function

        ''' <summary>
        ''' Save the filter info in the saved filter database based on the edit mode.
        ''' In New mode the filter must not exist already; the filter properties,
        ''' the column list and the conditions are inserted.
        ''' </summary>
        ''' <remarks>Call this procedure when the user clicks the OK
        ''' button in the Save Filter form.</remarks>
        Public Function SaveFilter(ByVal strFilterName As String, ByRef objFilterConditionsListBox As ListBox, ByRef objFieldsListComboBox As ComboBox, Optional ByRef FilterTypeValue As FilterCategory = FilterCategory.FilterTypeUserDefinedObjectReportFilter) As Boolean
            ' Runs in this order: check the table name, check the report type, make sure the
            ' database exists, check the filter name, choose the lookup key, test for duplicates,
            ' write the properties row, then rewrite the column list and the conditions. Errors
            ' raised inside the Insert routines, which have no handlers of their own, land in
            ' LocalErrHandler here.
            On Error GoTo LocalErrHandler

            Dim blnRetVal As Boolean
            ' Holds the value the duplicate checks match against: the report ID when one is set,
            ' otherwise the table name.
            Dim strTableProErty As String
            Dim LookupField As LookupField2
            ' Stays 0 when there is no report ID, so filters keyed by table name are saved with
            ' Report Type 0. ReadSavedFilterNames must therefore be asked for type 0 to list them.
            Dim lngRptType As Short

            blnRetVal = False

            ' Every row in all three tables stores the table name, so nothing can be saved without
            ' one.
            If Len(Trim(strTableName)) = 0 Then
                MsgBox("Table name cannot be empty.", MsgBoxStyle.Exclamation, MODULE_NAME)
                Return blnRetVal
            End If

            ' A report ID is always stored together with its report type, so an unset type (-1)
            ' would leave rows that no report lookup could match.
            If Not String.IsNullOrEmpty(strReportID) Then
                If lngReportType = -1 Then
                    MsgBox("Invalid report type.", MsgBoxStyle.Exclamation, MODULE_NAME)
                    Return blnRetVal
                End If
            End If

            ' The database is created here when the file is missing. This happens before the
            ' filter name is checked, so an empty name can still leave a new empty database
            ' behind.
            If Len(Dir(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), vbReadOnly Or vbHidden Or vbSystem)) = 0 Then
                If Not CreateSavedFilterDatabase(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME)) Then
                    MsgBox("Unable to create filter database. The filter cannot be saved.", MsgBoxStyle.Exclamation, MODULE_NAME)
                    Return blnRetVal
                End If
            End If

            If String.IsNullOrEmpty(strFilterName) Then
                MsgBox("Filter name cannot be empty.", MsgBoxStyle.Exclamation, MODULE_NAME)
                Return blnRetVal
            End If

            ' Example: with strReportID "R1" the lookup is by [Report ID] = "R1" and the report
            ' type. With strReportID "" it is by [Table Name] only, and lngRptType stays 0.
            If Not String.IsNullOrEmpty(strReportID) Then
                strTableProErty = strReportID
                LookupField = LookupField2.SavedFilterLookupFieldReportID
                lngRptType = lngReportType
            Else
                strTableProErty = strTableName
                LookupField = LookupField2.SavedFilterLookupFieldTableName
            End If

            'Stop if the mode is New and the filter is already present.
            If Not String.IsNullOrEmpty(strFilterName) Then
                If FilterPropertyEditMode = FilterEditMode.SavedFilterModeNew Then
                    If SavedFilterCheck(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), strFilterName, strTableProErty, LookupField, CType(lngRptType, EVRENOManager60.Support.Common.ReportTypeEnum)) Then
                        MsgBox("A saved filter called " & _
                        ReportFunctions.Quotes(strFilterName) & " already exists.", MsgBoxStyle.Exclamation, MODULE_NAME)
                        Return blnRetVal
                    End If
                End If
            End If

            ' True is set before any rows are written. From here only a runtime error reaching
            ' LocalErrHandler can turn the result into False.
            blnRetVal = True
            'Changes to the saved filter properties are not permitted in Modify Mode.
            If (FilterPropertyEditMode = FilterEditMode.SavedFilterModeNew) Or LCase(varFilterName) <> LCase(strFilterName) Then

                ' For a rename in Edit mode this is the first check that the new name is free. In
                ' New mode it repeats the earlier check.
                If SavedFilterCheck(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), strFilterName, strTableProErty, LookupField, CType(lngRptType, EVRENOManager60.Support.Common.ReportTypeEnum)) Then
                    MsgBox("A saved filter called " & _
                    ReportFunctions.Quotes(strFilterName) & " already exists.", MsgBoxStyle.Exclamation, MODULE_NAME)
                    Return blnRetVal
                End If

                ' The version text is written exactly as given, and FilterTypeValue here is the
                ' method's own optional argument. No row is deleted first, so the check above is
                ' what keeps two properties rows from having the same name.
                InsertFilterProperties(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), strFilterName, strTableName, "9.0.00", _
                strReportID, CType(lngRptType, EVRENOManager60.Support.Common.ReportTypeEnum), FilterTypeValue, False)
            End If
            ' InsertFilterColumnNames first deletes the earlier column row for this name, type and
            ' table, then writes the combobox fields. An edit therefore replaces the list instead
            ' of adding to it.
            InsertFilterColumnNames(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), strFilterName, strTableName, objFieldsListComboBox, strReportID, CType(lngRptType, EVRENOManager60.Support.Common.ReportTypeEnum))
            ' Conditions are replaced the same way: old rows are deleted, then one row is written
            ' per listbox entry with Sno numbered from 1.
            InsertFilterConditions(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), strFilterName, strTableName, objFilterConditionsListBox, strReportID, CType(lngRptType, EVRENOManager60.Support.Common.ReportTypeEnum))
            Return blnRetVal

' Rows already written before the error stay in the database; nothing is rolled back. The user
' sees the error text and gets False.
LocalErrHandler:
            blnRetVal = False
            MsgBox(Err.Description, MsgBoxStyle.Exclamation, MODULE_NAME)
            Return False
        End Function

        ''' <summary>
        ''' Save a filter whose conditions are given as an array and whose fields
        ''' are given as a comma separated list.
        ''' </summary>
        Public Function SaveFilterFromArray(ByVal strFilterName As String, ByRef varFilterConditions As Object, ByRef varCommaSeparatedFieldsList As Object, Optional ByRef FilterTypeValue As FilterCategory = FilterCategory.FilterTypeUserDefinedObjectReportFilter) As Boolean
            ' Follows the same checks and order as SaveFilter. The differences are that columns
            ' and conditions come from an array and a comma separated value instead of form
            ' controls, and that on a rename in Edit mode it goes straight to
            ' InsertFilterProperties without checking the new name again.
            On Error GoTo LocalErrHandler

            Dim blnRetVal As Boolean
            Dim strTableProErty As String
            Dim LookupField As LookupField2
            ' Stays 0 when no report ID is set, so table-keyed filters are stored with Report Type
            ' 0, just as in SaveFilter.
            Dim lngRptType As Short

            blnRetVal = False

            If Len(Trim(strTableName)) = 0 Then
                MsgBox("Table name cannot be empty.", MsgBoxStyle.Exclamation, MODULE_NAME)
                Return blnRetVal
            End If

            If Not String.IsNullOrEmpty(strReportID) Then
                If lngReportType = -1 Then
                    MsgBox("Invalid report type.", MsgBoxStyle.Exclamation, MODULE_NAME)
                    Return blnRetVal
                End If
            End If

            ' Creates the saved filter database on first use. If that fails, the save stops with a
            ' warning.
            If Len(Dir(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), vbReadOnly Or vbHidden Or vbSystem)) = 0 Then
                If Not CreateSavedFilterDatabase(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME)) Then
                    MsgBox("Unable to create filter database. The filter cannot be saved.", MsgBoxStyle.Exclamation, MODULE_NAME)
                    Return blnRetVal
                End If
            End If

            If String.IsNullOrEmpty(strFilterName) Then
                MsgBox("Filter name cannot be empty.", MsgBoxStyle.Exclamation, MODULE_NAME)
                Return blnRetVal
            End If

            If Not String.IsNullOrEmpty(strReportID) Then
                strTableProErty = strReportID
                LookupField = LookupField2.SavedFilterLookupFieldReportID
                lngRptType = lngReportType
            Else
                strTableProErty = strTableName
                LookupField = LookupField2.SavedFilterLookupFieldTableName
            End If

            'Stop if the mode is New and the filter is already present.
            If Not String.IsNullOrEmpty(strFilterName) Then
                ' Only New mode runs the duplicate check here, against the report ID or the table
                ' name chosen just above.
                If FilterPropertyEditMode = FilterEditMode.SavedFilterModeNew Then
                    If SavedFilterCheck(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), strFilterName, strTableProErty, LookupField, CType(lngRptType, EVRENOManager60.Support.Common.ReportTypeEnum)) Then
                        MsgBox("A saved filter called " & _
                        ReportFunctions.Quotes(strFilterName) & " already exists.", MsgBoxStyle.Exclamation, MODULE_NAME)
                        Return blnRetVal
                    End If
                End If
            End If

            blnRetVal = True
            'Changes to the saved filter properties are not permitted in Modify Mode.
            If (FilterPropertyEditMode = FilterEditMode.SavedFilterModeNew) Or LCase(varFilterName) <> LCase(strFilterName) Then

                InsertFilterProperties(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), strFilterName, strTableName, "9.0.00", _
                strReportID, CType(lngRptType, EVRENOManager60.Support.Common.ReportTypeEnum), FilterTypeValue, False)
            End If
            ' The comma separated list is stored as given. Unlike InsertFilterColumnNames, nothing
            ' is bracketed or filtered out.
            InsertFilterColumnNamesFromArray(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), strFilterName, strTableName, varCommaSeparatedFieldsList, strReportID, CType(lngRptType, EVRENOManager60.Support.Common.ReportTypeEnum))
            ' Array elements are stored as they are, one row each. Unlike InsertFilterConditions,
            ' they are not passed through ParseFilterCondition first.
            InsertFilterConditionsFromArray(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), strFilterName, strTableName, varFilterConditions, strReportID, CType(lngRptType, EVRENOManager60.Support.Common.ReportTypeEnum))
            Return blnRetVal

LocalErrHandler:
            blnRetVal = False
            MsgBox(Err.Description, MsgBoxStyle.Exclamation, MODULE_NAME)
            Return False
        End Function

        ''' <summary>
        ''' Delete a filter from the saved filter database.
        ''' </summary>
        ''' <param name="strFilterName">Name of the filter to be deleted.
        ''' </param>
        ''' <param name="strLookupFieldValue">Value of the LookupField
        ''' parameter.</param>
        ''' <param name="LookupField">SavedFilterLookupFieldTableName or
        ''' SavedFilterLookupFieldReportID.</param>
        Public Function DeleteFilter(ByVal strFilterName As String, _
        ByVal strLookupFieldValue As String, _
        ByVal LookupField As LookupField2, _
        ByVal ReportTypeValue As EVRENOManager60.Support.Common.ReportTypeEnum) As Boolean

            ' Deletes the filter's rows from all three tables in turn over one connection. Errors
            ' show a message and go to the cleanup block, which returns False.
            On Error GoTo LocalErrHandler

            Dim objConnection As Object
            Dim blnRetVal As Boolean
            Dim strSQLQuery As String
            Dim SavedFilters As String
            SavedFilters = ""
            objConnection = Nothing

            blnRetVal = False

            'Validate the filter name.
            If Len(Trim(strFilterName)) = 0 Then
                MsgBox("Filter name cannot be empty.", MsgBoxStyle.Exclamation, MODULE_NAME)
                Return blnRetVal
            End If

            objConnection = CreateObject("ADODB.Connection")

            'Open connection to the database.
            objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME))

            If objConnection.State Then
                ' A table-name lookup adds no report type, while a report-ID lookup adds both ID
                ' and type. Any other LookupField value leaves the extra condition empty, so rows
                ' with that filter name are deleted whatever their table or report.
                If LookupField = LookupField2.SavedFilterLookupFieldTableName Then
                    SavedFilters = " And [Table Name] = " & ReportFunctions.Quotes(strLookupFieldValue)
                ElseIf LookupField = LookupField2.SavedFilterLookupFieldReportID Then
                    SavedFilters = " and [Report ID] = " & ReportFunctions.Quotes(strLookupFieldValue) & " and [Report Type] = " & CInt(ReportTypeValue)
                End If

                ' The three deletes share the same where text. They are not wrapped in a
                ' transaction, so an error after the first one leaves the later tables as they
                ' were.
                strSQLQuery = "Delete * from [tblSavedFilters] where [Filter Name] = " & _
                    ReportFunctions.Quotes(strFilterName)
                strSQLQuery = strSQLQuery & SavedFilters
                objConnection.Execute(strSQLQuery, , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)

                strSQLQuery = "Delete * from [tblSavedFilterConditions] where [Filter Name] = " & _
                    ReportFunctions.Quotes(strFilterName)
                strSQLQuery = strSQLQuery & SavedFilters
                objConnection.Execute(strSQLQuery, , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)

                strSQLQuery = "Delete * from [tblSavedFilterColumnsList] where [Filter Name] = " & _
                    ReportFunctions.Quotes(strFilterName)
                strSQLQuery = strSQLQuery & SavedFilters
                objConnection.Execute(strSQLQuery, , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)

                ' The connection is closed here on success. The cleanup block tests State, so it
                ' does not close it a second time.
                objConnection.Close()
                blnRetVal = True
            End If

ErrHandler:
            DeleteFilter = blnRetVal
            'Close an open connection object.
            If Not (objConnection Is Nothing) Then
                If objConnection.State Then
                    objConnection.Close()
                End If
                objConnection = Nothing
            End If
            Exit Function

' Unlike DeleteFilterForReport, a failure here is shown to the user in a message box instead of
' being logged.
LocalErrHandler:
            MsgBox(Err.Description, MsgBoxStyle.Exclamation, MODULE_NAME)
            blnRetVal = False
            Resume ErrHandler
        End Function

        ''' <summary>
        ''' Delete all the saved filters by report ID.
        ''' </summary>
        Public Function DeleteFilterForReport(ByVal strReportID As String, ByVal ReportTypeValue As EVRENOManager60.Support.Common.ReportTypeEnum) As Boolean

            ' Removes every saved filter of one report, matched by report ID and report type. A
            ' blank report ID returns False without opening the database.
            On Error GoTo LocalErrHandler

            Dim objConnection As Object
            Dim blnRetVal As Boolean
            Dim strSQLQuery As String
            Dim ReportFilter As String
            objConnection = Nothing
            blnRetVal = False

            If Len(Trim(strReportID)) > 0 Then
                objConnection = CreateObject("ADODB.Connection")

                'Open connection to the database.
                objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME))
                If objConnection.State Then

                    ' The report type is always part of the match, so filters with the same ID
                    ' under another type stay.
                    ReportFilter = " and [Report Type] = " & CInt(ReportTypeValue)

                    strSQLQuery = "Delete * from [tblSavedFilters] where [Report ID] = " & _
                        ReportFunctions.Quotes(strReportID)
                    strSQLQuery = strSQLQuery & ReportFilter
                    objConnection.Execute(strSQLQuery, , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)

                    strSQLQuery = "Delete * from [tblSavedFilterConditions] where [Report ID] = " & _
                        ReportFunctions.Quotes(strReportID)
                    strSQLQuery = strSQLQuery & ReportFilter
                    objConnection.Execute(strSQLQuery, , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)

                    strSQLQuery = "Delete * from [tblSavedFilterColumnsList] where [Report ID] = " & _
                        ReportFunctions.Quotes(strReportID)
                    strSQLQuery = strSQLQuery & ReportFilter
                    objConnection.Execute(strSQLQuery, , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)

                    objConnection.Close()
                    blnRetVal = True
                End If
            End If

ErrHandler:
            DeleteFilterForReport = blnRetVal
            'Close an open connection object.
            If Not (objConnection Is Nothing) Then
                If objConnection.State Then
                    objConnection.Close()
                End If
                objConnection = Nothing
            End If
            Exit Function

LocalErrHandler:
            ' Errors are written to the log instead of being shown, so this method can run without
            ' the user seeing anything.
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "SavedFilter", "DeleteFilterForReport", "")
            blnRetVal = False
            Resume ErrHandler
        End Function

        ''' <summary>
        ''' Read the names of the saved filters that are not obsolete into an array.
        ''' </summary>
        Private Function ReadSavedFilterNames(ByRef strDBName As String, _
                                              ByVal strLookupFieldValue As String, _
                                              ByVal LookupField As LookupField2, _
                                              ByVal ReportType As EVRENOManager60.Support.Common.ReportTypeEnum, _
                                              ByRef varListofSavedFilters As Object) As Boolean
            ' Lists the non-obsolete filters for one lookup. It returns True only when at least
            ' one row matched, and the names are left in the ByRef array.
            On Error GoTo LocalErrHandler

            Dim blnIsFound As Boolean
            Dim intLoop As Short
            Dim intReportType As Short
            Dim objADOConnection As Object = Nothing
            Dim objADORecordSet As Object = Nothing
            Dim strSQLQuery As String

            ReadSavedFilterNames = False
            blnIsFound = False

            objADOConnection = CreateObject("ADODB.Connection")
            objADOConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & strDBName)
            If objADOConnection.State Then
                objADORecordSet = CreateObject("ADODB.Recordset")
                ' A client-side cursor makes RecordCount available before the loop, so the array
                ' can be sized once.
                objADORecordSet.CursorLocation = ReportConstants.CursorLocation.adUseClient
                intReportType = CShort(ReportType)
                ' The report type is always part of the query here, even for a table-name lookup.
                ' Filters saved by table name carry Report Type 0, so they are only listed when
                ' the caller asks for type 0.
                strSQLQuery = "Select [Filter Name],[Filter Type] from [tblSavedFilters] where [Obsolete] = False AND [Report Type] = " & CInt(intReportType)
                If LookupField = LookupField2.SavedFilterLookupFieldTableName Then
                    strSQLQuery = strSQLQuery & " And [Table Name] = " & ReportFunctions.Quotes(strLookupFieldValue)
                ElseIf LookupField = LookupField2.SavedFilterLookupFieldReportID Then
                    strSQLQuery = strSQLQuery & " And [Report ID] = " & ReportFunctions.Quotes(strLookupFieldValue)
                End If
                objADORecordSet.Open(strSQLQuery, objADOConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly)
                If objADORecordSet.State Then
                    ' The array is only allocated when rows exist. With no rows, the caller's
                    ' variable is left as it came in, which is why GetSavedFilters sets it to
                    ' Nothing first.
                    If Not objADORecordSet.EOF Then
                        ' The upper bound is RecordCount - 1. Example: three matching filters give
                        ' indices 0 to 2, which the loop fills in query order.
                        ReDim varListofSavedFilters(objADORecordSet.RecordCount - 1)
                        blnIsFound = True
                    End If
                    intLoop = 0
                    Do While Not objADORecordSet.EOF
                        varListofSavedFilters(intLoop) = objADORecordSet("Filter Name").Value
                        intLoop = intLoop + 1
                        objADORecordSet.MoveNext()
                    Loop
                    objADORecordSet.Close()
                End If
                objADOConnection.Close()
            End If

' Reached after success or through Resume. Whatever is still open is closed, and the flag is
' returned.
ErrHandler:
            ReadSavedFilterNames = blnIsFound
            If Not (objADOConnection Is Nothing) Then
                If objADOConnection.State Then
                    objADOConnection.Close()
                End If
                objADOConnection = Nothing
            End If
            If Not (objADORecordSet Is Nothing) Then
                If objADORecordSet.State Then
                    objADORecordSet.Close()
                End If
                objADORecordSet = Nothing
            End If
            Exit Function

LocalErrHandler:
            blnIsFound = False
            Resume ErrHandler
        End Function

        ''' <summary>
        ''' Read the filter type of a saved filter.
        ''' </summary>
        Private Function GetSavedFilterTypeNew(ByVal strFilterName As String, _
                                               ByVal strFilterDBName As String, _
                                               ByVal strLookupFieldValue As String, _
                                               ByVal LookupFieldName As LookupField2, _
                                               ByVal ReportType As EVRENOManager60.Support.Common.ReportTypeEnum, _
                                               ByRef FilterTypeValue As FilterCategory) As Boolean
            ' Reads [Filter Type] from the first row matching the name and lookup. When nothing
            ' matches, FilterTypeValue is left as the caller set it and the result is False.
            On Error GoTo LocalErrHandler

            Dim blnIsFound As Boolean
            Dim intReportType As Short
            Dim objADOConnection As Object = Nothing
            Dim objADORecordSet As Object = Nothing
            Dim strSQLQuery As String

            GetSavedFilterTypeNew = False
            blnIsFound = False

            objADOConnection = CreateObject("ADODB.Connection")
            objADOConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & strFilterDBName)
            If objADOConnection.State Then
                objADORecordSet = CreateObject("ADODB.Recordset")
                objADORecordSet.CursorLocation = ReportConstants.CursorLocation.adUseClient
                intReportType = CShort(ReportType)
                strSQLQuery = "Select [Filter Type] from [tblSavedFilters] where [Filter Name] = " & ReportFunctions.Quotes(strFilterName)
                ' A table-name lookup ignores the report type. A report-ID lookup needs the ID and
                ' the type to both match.
                If LookupFieldName = LookupField2.SavedFilterLookupFieldTableName Then
                    strSQLQuery = strSQLQuery & " And [Table Name] = " & ReportFunctions.Quotes(strLookupFieldValue)
                ElseIf LookupFieldName = LookupField2.SavedFilterLookupFieldReportID Then
                    strSQLQuery = strSQLQuery & " And [Report ID] = " & ReportFunctions.Quotes(strLookupFieldValue) & " AND [Report Type] = " & CInt(ReportType)
                End If
                objADORecordSet.Open(strSQLQuery, objADOConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly)
                If objADORecordSet.State Then
                    If Not objADORecordSet.EOF Then
                        ' The stored integer is cast straight to FilterCategory. A value outside
                        ' the enum's range is kept as that number.
                        FilterTypeValue = CType(objADORecordSet("Filter Type").Value, FilterCategory)
                        blnIsFound = True
                    End If
                    objADORecordSet.Close()
                End If
                objADOConnection.Close()
            End If

ErrHandler:
            GetSavedFilterTypeNew = blnIsFound
            If Not (objADOConnection Is Nothing) Then
                If objADOConnection.State Then
                    objADOConnection.Close()
                End If
                objADOConnection = Nothing
            End If
            If Not (objADORecordSet Is Nothing) Then
                If objADORecordSet.State Then
                    objADORecordSet.Close()
                End If
                objADORecordSet = Nothing
            End If
            Exit Function

LocalErrHandler:
            blnIsFound = False
            Resume ErrHandler
        End Function

        ''' <summary>
        ''' Get the type of a saved filter.
        ''' </summary>
        Public Function GetSavedFilterType(ByVal strFilterName As String, _
                                           ByVal strLookupFieldValue As String, _
                                           ByVal LookupFieldName As LookupField2, _
                                           ByVal ReportType As EVRENOManager60.Support.Common.ReportTypeEnum, _
                                           ByRef FilterTypeValue As FilterCategory) As Boolean
            ' Sets FilterTypeValue to FilterTypeUnknown first, so a caller gets Unknown whenever
            ' the filter is not found or the read fails.
            On Error GoTo LocalErrHandler

            Dim blnIsFound As Boolean

            blnIsFound = False
            FilterTypeValue = FilterCategory.FilterTypeUnknown

            ' The saved filter database path is worked out here from the application path, then
            ' the read is handed to GetSavedFilterTypeNew.
            blnIsFound = GetSavedFilterTypeNew(strFilterName, GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), strLookupFieldValue, LookupFieldName, ReportType, FilterTypeValue)

ErrHandler:
            GetSavedFilterType = blnIsFound
            Exit Function

LocalErrHandler:
            blnIsFound = False
            Resume ErrHandler
        End Function

        ''' <summary>
        ''' Run a query and return the fields of a disconnected copy of the recordset.
        ''' </summary>
        Private Function GetDisconnectedFields(ByVal strDBName As String, ByVal strSQLQuery As String, ByRef objFields As Object) As Boolean
            ' Runs a query and returns the Fields of a copy of the recordset that is no longer
            ' tied to a connection, so the field objects can still be read after the connection is
            ' closed.
            On Error GoTo LocalErrHandler

            Dim blnIsFound As Boolean
            Dim objADOConnection As Object = Nothing
            Dim objADORecordSet As Object = Nothing
            Dim objClonedRecordSet As Object

            blnIsFound = False
            GetDisconnectedFields = False

            objADOConnection = CreateObject("ADODB.Connection")
            objADOConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & strDBName)
            If objADOConnection.State Then
                objADORecordSet = CreateObject("ADODB.Recordset")
                ' Clone and disconnecting both need a client-side cursor. With a server-side
                ' cursor the copy could not be detached from its connection.
                objADORecordSet.CursorLocation = ReportConstants.CursorLocation.adUseClient
                objADORecordSet.Open(strSQLQuery, objADOConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly)
                If objADORecordSet.State Then
                    objClonedRecordSet = CreateObject("ADODB.Recordset")
                    objClonedRecordSet.CursorLocation = ReportConstants.CursorLocation.adUseClient
                    ' Clone returns a recordset of its own, which takes the place of the object
                    ' created two lines above. It is read-only because adLockReadOnly is passed.
                    objClonedRecordSet = objADORecordSet.Clone(ReportConstants.LockType.adLockReadOnly)
                    ' Setting ActiveConnection to Nothing detaches the copy, so closing the
                    ' connection below leaves its data in place.
                    objClonedRecordSet.ActiveConnection = Nothing
                    ' Closing the source recordset does not close an ADO clone, so the copy
                    ' returned through objFields stays usable.
                    objADORecordSet.Close()
                    objFields = objClonedRecordSet.Fields
                    blnIsFound = True
                End If
                objADOConnection.Close()
            End If

ErrHandler:
            If Not (objADOConnection Is Nothing) Then
                If objADOConnection.State Then
                    objADOConnection.Close()
                End If
                objADOConnection = Nothing
            End If
            If Not (objADORecordSet Is Nothing) Then
                If objADORecordSet.State Then
                    objADORecordSet.Close()
                End If
                objADORecordSet = Nothing
            End If
            GetDisconnectedFields = blnIsFound
            Exit Function

LocalErrHandler:
            MsgBox(Err.Description, MsgBoxStyle.Exclamation, MODULE_NAME)
            blnIsFound = False
            Resume ErrHandler
        End Function

        ''' <summary>
        ''' Build the SQL query of a saved filter from its fields, its conditions
        ''' and the where clause of the report.
        ''' </summary>
        Public Function GetSQLQueryOfFilter(ByVal strFilterName As String, _
                                            ByVal strLookupFieldValue As String, _
                                            ByVal LookupField As LookupField2, _
                                            ByVal ReportTypeValue As EVRENOManager60.Support.Common.ReportTypeEnum, _
                                            ByRef strFilterSQLQuery As String, _
                                            Optional ByVal IncludeDistinct As Boolean = False) As Boolean
            ' Has no error handler, so an ADO error raised here reaches the caller. It builds
            ' "Select fields from table", then adds the report's where clause and the saved
            ' conditions joined by And. The FROM part uses the class's table name, not the table
            ' saved with the filter.
            Dim blnIsFound As Boolean
            Dim blnRetVal As Boolean
            Dim intNoOfFields As Short
            Dim strConditions As String
            Dim strFields As String = ""
            strConditions = ""
            Dim strSQLQuery As String = ""

            GetSQLQueryOfFilter = False
            blnRetVal = False
            ' Cleared first, so the caller never gets a query left over from an earlier call when
            ' this one fails.
            strFilterSQLQuery = String.Empty

            If Len(Trim(strTableName)) = 0 Then
                MsgBox("Table name cannot be empty.", MsgBoxStyle.Exclamation, MODULE_NAME)
                Exit Function
            End If

            ' The existence check uses the same lookup rules as SavedFilterCheck. An error inside
            ' that check counts as "found", so the method then goes on to read fields and
            ' conditions.
            blnIsFound = SavedFilterCheck(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), strFilterName, strLookupFieldValue, LookupField, ReportTypeValue)
            If Not blnIsFound Then
                MsgBox("Unable to find the filter " & ReportFunctions.Quotes(strFilterName) & ".", MsgBoxStyle.Exclamation, MODULE_NAME)
                Exit Function
            End If

            ' If the field list cannot be read, strSQLQuery stays empty and the method returns
            ' False at the end.
            If GetSavedFilterFields(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), strFilterName, strLookupFieldValue, LookupField, ReportTypeValue, strFields) Then
                ' Passed as the flags argument of ParseFilterCondition. In this class's
                ' FilterParserFlags terms, 20 is the sum of FCP_FLAG_PATTERN_OPERATOR_FORMAT_SQL
                ' (16) and FCP_FLAG_DATE_VALUE_FORMAT_SQL_COMPATIBLE (4).
                intNoOfFields = 20
                If GetSavedFilterConditions(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), strFilterName, strLookupFieldValue, LookupField, ReportTypeValue, strConditions, ConditionOutputFormat.FilterConditionOutputFormatString, intNoOfFields) Then
                    ' For these six lookup values only, the field list is first passed through
                    ' StartupHelpers.GetFieldsWithTableAliasName with the table name. After that,
                    ' both branches build the same SELECT text.
                    If strLookupFieldValue = "BRUserReportItem18" Or strLookupFieldValue = "BRGroupReportItem8" Or strLookupFieldValue = "BRGroupReportItem6" Or strLookupFieldValue = "BRGroupReportItem5" Or strLookupFieldValue = "BRorganizationalUnitReportItem6" Or strLookupFieldValue = "BRorganizationalUnitReportItem5" Then
                        strFields = StartupHelpers.GetFieldsWithTableAliasName(strFields, strTableName)
                        ' DISTINCT is added only when the caller asks for it; the default is
                        ' False.
                        If IncludeDistinct Then
                            strSQLQuery = "Select distinct " & strFields & " from " & strTableName
                        Else
                            strSQLQuery = "Select " & strFields & " from " & strTableName
                        End If
                    Else
                        If IncludeDistinct Then
                            strSQLQuery = "Select distinct " & strFields & " from " & strTableName
                        Else
                            strSQLQuery = "Select " & strFields & " from " & strTableName
                        End If
                    End If

                    ' The report's where clause is handled in three ways: it already starts with
                    ' "where", it carries "select" at characters 5 to 10, or it is bare text that
                    ' needs " where " put in front. In every case the saved conditions are joined
                    ' with " And ".
                    If Len(Trim(strSQLWhere)) <> 0 Then
                        ' The test trims first and ignores case, so "  WHERE a = 1" is appended as
                        ' it stands, without another where.
                        If LCase(Left(Trim(strSQLWhere), 5)) = "where" Then
                            strSQLQuery = strSQLQuery & Space(1) & strSQLWhere
                            If Len(Trim(strConditions)) > 0 Then strSQLQuery = strSQLQuery & " And " & strConditions
                        ElseIf strSQLWhere.Length >= 10 AndAlso strSQLWhere.Substring(4, 6).ToLower() = "select" Then
                            strSQLQuery = strSQLQuery & Space(1) & strSQLWhere
                            If Len(Trim(strConditions)) > 0 Then strSQLQuery = strSQLQuery & " And " & StartupHelpers.GetSQLConditionsWithTableAliasName(strConditions, strTableName)
                        Else
                            ' Example: where clause "Dept = 'X'" and conditions "(a = 1)" give
                            ' "Select f from T where Dept = 'X' And (a = 1)".
                            strSQLQuery = strSQLQuery & " where " & strSQLWhere
                            If Len(Trim(strConditions)) > 0 Then strSQLQuery = strSQLQuery & " And " & strConditions
                        End If
                    Else
                        ' With no report where clause, the conditions alone make up the where
                        ' part. With no conditions either, the query has no where at all.
                        If Len(Trim(strConditions)) > 0 Then strSQLQuery = strSQLQuery & " where " & strConditions
                    End If
                End If
            End If

            ' Only a non-empty query counts as success. This also covers an empty field list or a
            ' failed conditions read, which leave strSQLQuery as "".
            If Len(Trim(strSQLQuery)) > 0 Then
                strFilterSQLQuery = strSQLQuery
                blnRetVal = True
            End If
            GetSQLQueryOfFilter = blnRetVal
        End Function

        ''' <summary>
        ''' Get the list of fields saved for the specified filter (and table).
        ''' </summary>
        ''' <param name="strSavedFilterDBName">Saved filter database.</param>
        ''' <param name="strFilterName">Name of the filter</param>
        ''' <param name="strLookupFieldValue">Value of the LookupField
        ''' parameter.</param>
        ''' <param name="LookupField">SavedFilterLookupFieldTableName or
        ''' SavedFilterLookupFieldReportID.</param>
        ''' <param name="strFields">Returns the names of the fields,
        ''' separated by commas.</param>
        Private Function GetSavedFilterFields(ByVal strSavedFilterDBName As String, _
         ByVal strFilterName As String, _
         ByVal strLookupFieldValue As String, _
         ByVal LookupField As LookupField2, _
         ByVal ReportType As EVRENOManager60.Support.Common.ReportTypeEnum, _
         ByRef strFields As String) As Boolean
            ' Returns the [Field] text of the first matching column-list row. The result is True
            ' whenever the query ran, even when no row matched, in which case strFields is left
            ' empty.
            On Error GoTo LocalErrHandler
            Dim objADOConnection As Object
            Dim objADORecordSet As Object
            Dim blnRetVal As Boolean

            Dim strSQLQuery As String

            objADOConnection = Nothing
            objADORecordSet = Nothing
            GetSavedFilterFields = False
            blnRetVal = False

            objADOConnection = CreateObject("ADODB.Connection")
            strFields = String.Empty
            ' A blank filter name matches rows whose name is NULL instead of comparing with an
            ' empty string.
            If Len(Trim(strFilterName)) > 0 Then
                strSQLQuery = "Select * from tblSavedFilterColumnsList where [Filter Name] = " & _
                ReportFunctions.Quotes(strFilterName)
            Else
                strSQLQuery = "Select * from tblSavedFilterColumnsList where [Filter Name] is NULL"
            End If

            ' The lookup rules are the same as in the other readers. A table-name lookup ignores
            ' the report type, and a report-ID lookup needs both the ID and the type to match.
            If LookupField = LookupField2.SavedFilterLookupFieldTableName Then
                strSQLQuery = strSQLQuery & _
                 " And [Table Name] = " & _
                 ReportFunctions.Quotes(strLookupFieldValue)
            ElseIf LookupField = LookupField2.SavedFilterLookupFieldReportID Then
                strSQLQuery = strSQLQuery & _
                " and [Report ID] = " & _
                ReportFunctions.Quotes(strLookupFieldValue) & " and [Report Type] = " & CInt(ReportType)
            End If
            objADOConnection = CreateObject("ADODB.Connection")
            objADOConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & strSavedFilterDBName)
            If objADOConnection.State Then
                ' Connection.Execute returns a forward-only recordset, which is enough for reading
                ' one row.
                objADORecordSet = objADOConnection.Execute(strSQLQuery)
                If Not objADORecordSet Is Nothing Then
                    If objADORecordSet.State Then
                        If Not objADORecordSet.EOF Then
                            ' Only the first row is used. Each save deletes the old row before
                            ' writing a new one, so normally there is only one per name, type and
                            ' table.
                            strFields = CStr(objADORecordSet("Field").value)
                        End If
                        blnRetVal = True
                        objADORecordSet.Close()
                        objADORecordSet = Nothing
                    End If
                End If
                objADOConnection.Close()
                objADOConnection = Nothing
            End If
ErrHandler:
            ' Reached from both the normal and the error path. The connection and recordset fields
            ' are set to Nothing on success, so the cleanup below only acts after an error.
            GetSavedFilterFields = blnRetVal
            'Close an open connection object (if any).
            If Not (objADOConnection Is Nothing) Then
                If objADOConnection.State Then
                    objADOConnection.Close()
                End If
                objADOConnection = Nothing
            End If
            'Close an open recordset object (if any).
            If Not (objADORecordSet Is Nothing) Then
                If objADORecordSet.State Then
                    objADORecordSet.Close()
                End If
                objADORecordSet = Nothing
            End If
            Exit Function

LocalErrHandler:
            MsgBox(Err.Description, MsgBoxStyle.Exclamation, MODULE_NAME)
            blnRetVal = False
            Resume ErrHandler
        End Function

        ''' <summary>
        ''' Read the conditions saved for a filter, either as one string or as an array.
        ''' </summary>
        Private Function GetSavedFilterConditions(ByVal strSavedFilterDBName As String, _
                                                  ByVal strFilterName As String, _
                                                  ByVal strLookupFieldValue As String, _
                                                  ByVal LookupField As LookupField2, _
                                                  ByVal ReportType As EVRENOManager60.Support.Common.ReportTypeEnum, _
                                                  ByRef varFilterConditions As Object, _
                                                  ByVal OutputFormat As ConditionOutputFormat, _
                                                  ByVal intFlags As Short) As Boolean
            ' Reads a filter's conditions in [Sno] order and passes each one through
            ' ParseFilterCondition with intFlags. The output is either one parenthesised string or
            ' a zero-based array. A condition that fails to parse is kept as stored.
            On Error GoTo LocalErrHandler

            Dim blnIsFound As Boolean
            Dim intLoop As Short
            Dim objADOConnection As Object = Nothing
            Dim objCriteria As EvreVik.RptFilterCriteria
            Dim objADORecordSet As Object = Nothing
            Dim strCondition As String
            Dim strParsedCondition As String
            Dim strSQLQuery As String
            ' Starts as Nothing. In the string format the & operator treats Nothing as empty text,
            ' so the first condition simply starts the string.
            Dim varConditions As Object = Nothing

            strParsedCondition = ""
            objCriteria = Nothing
            GetSavedFilterConditions = False
            blnIsFound = False

            ' An empty name stops at once with a warning, before any connection is opened.
            If Len(Trim(strFilterName)) = 0 Then
                MsgBox("Filter name cannot be empty.", MsgBoxStyle.Exclamation, MODULE_NAME)
                Exit Function
            End If

            strSQLQuery = "Select * from tblSavedFilterConditions where [Filter Name] = " & ReportFunctions.Quotes(strFilterName)
            If LookupField = LookupField2.SavedFilterLookupFieldTableName Then
                strSQLQuery = strSQLQuery & " And [Table Name] = " & ReportFunctions.Quotes(strLookupFieldValue)
            ElseIf LookupField = LookupField2.SavedFilterLookupFieldReportID Then
                strSQLQuery = strSQLQuery & " and [Report ID] = " & ReportFunctions.Quotes(strLookupFieldValue) & " and [Report Type]  = " & CInt(ReportType)
            End If
            ' Sorting by [Sno] keeps conditions in the order they were saved, and the text form
            ' depends on that order because the pieces are joined as they come.
            strSQLQuery = strSQLQuery & " order by [Sno]"

            objADOConnection = CreateObject("ADODB.Connection")
            objADOConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & strSavedFilterDBName)
            If objADOConnection.State Then
                objADORecordSet = CreateObject("ADODB.Recordset")
                ' A client-side cursor is used so RecordCount is known before the array is sized
                ' in the array format.
                objADORecordSet.CursorLocation = ReportConstants.CursorLocation.adUseClient
                objADORecordSet.Open(strSQLQuery, objADOConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly)
                If Not objADORecordSet Is Nothing Then
                    If objADORecordSet.State Then
                        If OutputFormat = ConditionOutputFormat.FilterConditionOutputFormatString Then
                            varFilterConditions = Nothing
                            Do While Not objADORecordSet.EOF
                                ' Nvl turns a NULL condition into "", which then goes through the
                                ' parser like any other text.
                                strCondition = CStr(ReportFunctions.Nvl(objADORecordSet("condition").Value, ""))
                                objCriteria = New EvreVik.RptFilterCriteria
                                If objCriteria.ParseFilterCondition(strCondition, strParsedCondition, intFlags) Then
                                    ' Pieces are joined with nothing in between. Example: stored
                                    ' rows "a = 1" and " And b = 2" become "a = 1 And b = 2"
                                    ' before the parentheses are added.
                                    varConditions = varConditions & strParsedCondition
                                Else
                                    varConditions = varConditions & strCondition
                                End If
                                objCriteria = Nothing
                                objADORecordSet.MoveNext()
                            Loop
                            ' With no rows the text stays Nothing, its length is 0, and no
                            ' parentheses are added. The caller then gets Nothing.
                            If Len(varConditions) <> 0 Then
                                varConditions = "(" & varConditions & ")"
                            End If
                        ElseIf OutputFormat = ConditionOutputFormat.FilterConditionOutputFormatArray Then
                            If Not IsNothing(varFilterConditions) Then
                                varFilterConditions = Nothing
                            End If
                            intLoop = 0
                            ' With no rows the array is never allocated, so the caller gets
                            ' Nothing. LoadFilterConditions tests for that before calling UBound.
                            If objADORecordSet.RecordCount > 0 Then
                                ReDim varConditions(objADORecordSet.RecordCount - 1)
                                Do While Not objADORecordSet.EOF
                                    strCondition = CStr(ReportFunctions.Nvl(objADORecordSet("condition").Value, ""))
                                    objCriteria = Nothing
                                    objCriteria = New EvreVik.RptFilterCriteria
                                    ' The parsed text is stored when parsing succeeds; otherwise
                                    ' the raw condition is stored.
                                    If objCriteria.ParseFilterCondition(strCondition, strParsedCondition, intFlags) Then
                                        varConditions(intLoop) = strParsedCondition
                                    Else
                                        varConditions(intLoop) = strCondition
                                    End If
                                    objCriteria = Nothing
                                    intLoop = intLoop + 1
                                    objADORecordSet.MoveNext()
                                Loop
                            End If
                        End If
                        objADORecordSet.Close()
                        objADORecordSet = Nothing
                        ' True means the recordset opened, even with zero rows. Callers must still
                        ' check whether varFilterConditions is Nothing.
                        blnIsFound = True
                    End If
                End If
                ' The result is copied to the ByRef argument only when the connection opened.
                ' After an error the argument keeps whatever it held before.
                varFilterConditions = varConditions
                objADOConnection.Close()
                objADOConnection = Nothing
            End If

ErrHandler:
            GetSavedFilterConditions = blnIsFound
            objCriteria = Nothing
            If Not (objADOConnection Is Nothing) Then
                If objADOConnection.State Then
                    objADOConnection.Close()
                End If
                objADOConnection = Nothing
            End If
            If Not (objADORecordSet Is Nothing) Then
                If objADORecordSet.State Then
                    objADORecordSet.Close()
                End If
                objADORecordSet = Nothing
            End If
            Exit Function

LocalErrHandler:
            MsgBox(Err.Description, MsgBoxStyle.Exclamation, MODULE_NAME)
            blnIsFound = False
            Resume ErrHandler
        End Function

        ''' <summary>
        ''' Get the list of filters saved with the specified lookup value.
        ''' </summary>
        Public Function GetSavedFilters(ByVal strLookupFieldValue As String, _
                                        ByVal LookupFieldName As LookupField2, _
                                        ByVal ReportType As EVRENOManager60.Support.Common.ReportTypeEnum, _
                                        ByRef varListofSavedFilters As Object) As Boolean

            ' Thin wrapper that works out the database path and hands the read to
            ' ReadSavedFilterNames. It returns True only when at least one non-obsolete filter
            ' matched.
            On Error GoTo LocalErrHandler

            Dim blnIsFound As Boolean

            blnIsFound = False

            ' The caller's variable is cleared first, so an empty or failed read returns Nothing
            ' rather than a list from an earlier call.
            If Not IsNothing(varListofSavedFilters) Then
                varListofSavedFilters = Nothing
            End If

            blnIsFound = ReadSavedFilterNames(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), strLookupFieldValue, LookupFieldName, ReportType, varListofSavedFilters)

ErrHandler:
            GetSavedFilters = blnIsFound
            Exit Function

LocalErrHandler:
            MsgBox(Err.Description, MsgBoxStyle.Exclamation, MODULE_NAME)

            blnIsFound = False
            Resume ErrHandler
        End Function

        ''' <summary>
        ''' Load the fields of the report table into the combobox.
        ''' </summary>
        ''' <param name="objCombo">ComboBox showing list of fields</param>
        ''' <param name="strCommaSeparatedFieldsList">String with comma separated field names</param>
        ''' <remarks>The first item in the combobox is the "--Select--" entry; the item data
        ''' of each field holds its field type.</remarks>
        Public Function LoadFieldsToCombo(ByRef objCombo As ComboBox, Optional ByRef strCommaSeparatedFieldsList As String = "") As Boolean
            ' Fills the combobox with the report table's columns. The placeholder comes first;
            ' each column follows in brackets with its ADO field Type as item data. The field
            ' collection is also kept in rstFieldNames.
            Dim intLoop As Short
            Dim lngAddingItemIndex As Short
            Dim objADOConnection As Object = Nothing
            Dim objADORecordSet As Object = Nothing
            Dim strSQLQuery As String
            Dim intMaxLoopCount As Short

            LoadFieldsToCombo = False

            ' The app path, database name, table name and the database file must all be present.
            ' Otherwise the method returns False after the check's own warning.
            If Not CheckTableReportDBDetails() Then Exit Function

            If Len(Trim(strCommaSeparatedFieldsList)) = 0 Then
                ' "where 1=2" never matches a row, so only the column layout is fetched, whatever
                ' the table's size.
                strSQLQuery = "Select * from " & strTableName & " where 1=2"
            Else
                ' The optional list is put into the SQL as is, so it must already be a valid
                ' column list for this table.
                strSQLQuery = "Select " & strCommaSeparatedFieldsList & " from " & strTableName & " where 1=2"
            End If

            If ReportFunctions.OpenConnection(objADOConnection, strReportDBName) Then
                If ReportFunctions.OpenRecordSet(objADORecordSet, strSQLQuery, objADOConnection, _
                                           ReportConstants.CursorType.adOpenForwardOnly, _
                                           ReportConstants.LockType.adLockReadOnly, _
                                           ReportConstants.CursorLocation.adUseServer, _
                                           True) Then
                    rstFieldNames = objADORecordSet.fields
                    objCombo.Items.Clear()
                    ' The placeholder carries item data -1, which the column-list save and the
                    ' operator loader both treat as "no field".
                    objCombo.Items.Add(New VB6.ListBoxItem(SELECT_ITEM, INVALID_LISTBOX_ITEM_INDEX))
                    intMaxLoopCount = rstFieldNames.Count - 1
                    For intLoop = 0 To intMaxLoopCount

                        lngAddingItemIndex = INVALID_LISTBOX_ITEM_INDEX
                        ' Items.Add returns the new index, which SetItemData needs. The brackets
                        ' let column names with spaces go into SQL, and InsertFilterColumnNames
                        ' keeps already bracketed names as they are.
                        lngAddingItemIndex = CShort(objCombo.Items.Add("[" & rstFieldNames(intLoop).Name & "]"))
                        ' The ADO field Type code stored here is the iFieldType that
                        ' LoadFilterOperatorsToCombo and LoadFieldValuesToCombo choose operators
                        ' and date handling by.
                        VB6.SetItemData(objCombo, lngAddingItemIndex, rstFieldNames(intLoop).Type)

                    Next intLoop
                    ReportFunctions.CloseRecordset(objADORecordSet, True)
                End If
                ReportFunctions.CloseConnection(objADOConnection)
            End If
            ' True is set once the details check has passed, whether or not the connection and
            ' recordset opened, so a caller cannot tell from the result that the combobox was left
            ' empty.
            LoadFieldsToCombo = True

            If Not (objADORecordSet Is Nothing) Then
                ReportFunctions.CloseConnection(objADORecordSet)
            End If
            If Not (objADOConnection Is Nothing) Then
                ReportFunctions.CloseConnection(objADOConnection)
            End If
        End Function

        ''' <summary>
        ''' Reads the fields saved in tblSavedFilterColumnsList for the filter and
        ''' loads the field names into the combobox.
        ''' The first item in the combobox is the "--Select--" entry; the item data
        ''' of each field holds its field type.
        ''' </summary>
        ''' <param name="strFilterName">Saved filter name</param>
        ''' <param name="strLookupFieldValue">Value of the lookup field</param>
        ''' <param name="LookupField">Lookup field</param>
        ''' <param name="ReportType">Report type</param>
        ''' <param name="objCombo">Combobox that receives the saved field names</param>
        Public Function LoadFieldsOfFilterToCombo(ByRef strFilterName As String, ByRef strLookupFieldValue As String, ByRef LookupField As LookupField2, ByVal ReportType As EVRENOManager60.Support.Common.ReportTypeEnum, ByRef objCombo As ComboBox) As Boolean

            ' Rebuilds the combobox from a saved filter. The table name is read from the filter's
            ' column-list row and the saved field list from the same table, and the report
            ' database is then queried with no rows to get each field's name and type.
            Dim objADOConnection As Object
            Dim objADORecordSet As Object
            Dim blnRetVal As Boolean

            Dim intLoop As Short
            Dim intMaxLoopCount As Short
            Dim lngAddingItemIndex As Short
            Dim strSQLQuery As String
            Dim strFields As String = String.Empty
            ' This local hides the class field of the same name, so the table used here is the one
            ' saved with the filter, not the one set through SetInfo.
            Dim strTableName As String = ""

            objADOConnection = Nothing
            objADORecordSet = Nothing

            LoadFieldsOfFilterToCombo = False
            blnRetVal = False

            ' Cleared first, so after any failure the combobox is empty and has no placeholder
            ' either.
            objCombo.Items.Clear()

            If Len(Trim(strReportDBName)) = 0 Then
                MsgBox("Database name cannot be empty.", MsgBoxStyle.Exclamation, MODULE_NAME)
                Exit Function
            End If

            If GetFiltersTableName(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), strFilterName, strLookupFieldValue, LookupField, ReportType, strTableName) Then
                If GetSavedFilterFields(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), strFilterName, strLookupFieldValue, LookupField, ReportType, strFields) Then
                    ' Example: saved fields "[Name], [Dept]" and table "Users" give "Select
                    ' [Name], [Dept] from Users where 1=2", which returns just those two columns.
                    strSQLQuery = "Select " & strFields & " from " & strTableName & " where 1=2"
                    If ReportFunctions.OpenConnection(objADOConnection, strReportDBName) Then

                        If ReportFunctions.OpenRecordSet(objADORecordSet, strSQLQuery, objADOConnection, _
                                                   ReportConstants.CursorType.adOpenForwardOnly, _
                                                   ReportConstants.LockType.adLockReadOnly, _
                                                   ReportConstants.CursorLocation.adUseServer, _
                                                   True) Then
                            rstFieldNames = objADORecordSet.fields

                            objCombo.Items.Add(New VB6.ListBoxItem(SELECT_ITEM, INVALID_LISTBOX_ITEM_INDEX))
                            intMaxLoopCount = rstFieldNames.Count - 1
                            For intLoop = 0 To intMaxLoopCount

                                lngAddingItemIndex = INVALID_LISTBOX_ITEM_INDEX
                                lngAddingItemIndex = CShort(objCombo.Items.Add("[" & rstFieldNames(intLoop).Name & "]"))
                                VB6.SetItemData(objCombo, lngAddingItemIndex, rstFieldNames(intLoop).Type)

                            Next intLoop
                            ReportFunctions.CloseRecordset(objADORecordSet, True)
                            ' Success is set only after the recordset opened and the combobox was
                            ' filled.
                            blnRetVal = True
                        End If
                        ReportFunctions.CloseConnection(objADORecordSet)
                    End If
                End If
            End If
            LoadFieldsOfFilterToCombo = blnRetVal
            'Close recordset if its present
            If Not (objADORecordSet Is Nothing) Then
                ReportFunctions.CloseConnection(objADORecordSet)
            End If
            'Close and destroy connection object (if open)
            If Not (objADOConnection Is Nothing) Then
                ReportFunctions.CloseConnection(objADOConnection)
            End If
        End Function

        ''' <summary>
        ''' Reads the fields saved in tblSavedFilterColumnsList for the filter and
        ''' loads the field names of the given table into the combobox.
        ''' The first item in the combobox is the "--Select--" entry; the item data
        ''' of each field holds its field type.
        ''' </summary>
        ''' <param name="strFilterName">Saved filter name</param>
        ''' <param name="strLookupFieldValue">Value of the lookup field</param>
        ''' <param name="LookupField">Lookup field</param>
        ''' <param name="ReportType">Report type</param>
        ''' <param name="objCombo">Combobox that receives the saved field names</param>
        ''' <param name="strTableName">Report table name</param>
        Public Function LoadFieldsOfFilterToCombo(ByRef strFilterName As String, ByRef strLookupFieldValue As String, ByRef LookupField As LookupField2, ByVal ReportType As EVRENOManager60.Support.Common.ReportTypeEnum, ByRef objCombo As ComboBox, ByVal strTableName As String) As Boolean

            ' Same as the overload above, except that the caller supplies the table name instead
            ' of it being read from the saved column-list row.
            Dim objADOConnection As Object
            Dim objADORecordSet As Object
            Dim blnRetVal As Boolean

            Dim intLoop As Short
            Dim intMaxLoopCount As Short
            Dim lngAddingItemIndex As Short
            Dim strSQLQuery As String
            Dim strFields As String = String.Empty
            objADOConnection = Nothing
            objADORecordSet = Nothing

            LoadFieldsOfFilterToCombo = False
            blnRetVal = False

            objCombo.Items.Clear()

            If Len(Trim(strReportDBName)) = 0 Then
                MsgBox("Database name cannot be empty.", MsgBoxStyle.Exclamation, MODULE_NAME)
                Exit Function
            End If

            ' The saved field list is looked up with the same lookup rules, but the FROM table is
            ' the strTableName parameter.
            If GetSavedFilterFields(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), strFilterName, strLookupFieldValue, LookupField, ReportType, strFields) Then
                strSQLQuery = "Select " & strFields & " from " & strTableName & " where 1=2"
                If ReportFunctions.OpenConnection(objADOConnection, strReportDBName) Then

                    If ReportFunctions.OpenRecordSet(objADORecordSet, strSQLQuery, objADOConnection, _
                                               ReportConstants.CursorType.adOpenForwardOnly, _
                                               ReportConstants.LockType.adLockReadOnly, _
                                               ReportConstants.CursorLocation.adUseServer, _
                                               True) Then
                        rstFieldNames = objADORecordSet.fields

                        objCombo.Items.Add(New VB6.ListBoxItem(SELECT_ITEM, INVALID_LISTBOX_ITEM_INDEX))
                        intMaxLoopCount = rstFieldNames.Count - 1
                        For intLoop = 0 To intMaxLoopCount

                            lngAddingItemIndex = INVALID_LISTBOX_ITEM_INDEX
                            lngAddingItemIndex = CShort(objCombo.Items.Add("[" & rstFieldNames(intLoop).Name & "]"))
                            VB6.SetItemData(objCombo, lngAddingItemIndex, rstFieldNames(intLoop).Type)

                        Next intLoop
                        ReportFunctions.CloseRecordset(objADORecordSet, True)
                    End If
                    ' Here success is set once the connection opened, even if the recordset did
                    ' not, so True can come back with an empty combobox.
                    blnRetVal = True
                    ReportFunctions.CloseConnection(objADORecordSet)
                End If
            End If
            LoadFieldsOfFilterToCombo = blnRetVal
            'Close recordset if its present
            If Not (objADORecordSet Is Nothing) Then
                ReportFunctions.CloseConnection(objADORecordSet)
            End If
            'Close and destroy connection object (if open)
            If Not (objADOConnection Is Nothing) Then
                ReportFunctions.CloseConnection(objADOConnection)
            End If
        End Function

        ''' <summary>
        ''' Reads the conditions saved in tblSavedFilterConditions for the filter
        ''' and loads them into the listbox.
        ''' </summary>
        ''' <param name="strFilterName">Saved filter name</param>
        ''' <param name="strLookupFieldValue">Value of the lookup field</param>
        ''' <param name="LookupField">Lookup field</param>
        ''' <param name="ReportType">Report type</param>
        ''' <param name="objListBox">Listbox that receives the conditions</param>
        Public Function LoadFilterConditions(ByRef strFilterName As String, ByRef strLookupFieldValue As String, ByRef LookupField As LookupField2, ByVal ReportType As EVRENOManager60.Support.Common.ReportTypeEnum, ByRef objListBox As ListBox) As Boolean

            ' Loads the saved conditions into the listbox one per line, in [Sno] order. The
            ' listbox is cleared first, so it ends up empty when the filter has no conditions.
            Dim blnRetVal As Boolean
            Dim intLoop As Short
            Dim intMaxLoopCount As Short
            Dim varConditions As Object = Nothing
            Dim lngNoOfFields As Short
            blnRetVal = False

            objListBox.Items.Clear()

            ' Flags for ParseFilterCondition. In FilterParserFlags terms, 9 is
            ' FCP_FLAG_SKIP_PATTERN_OPERATOR_TRANSLATION (8) plus FCP_FLAG_DATE_VALUE_FORMAT_DATE
            ' (1).
            lngNoOfFields = 9
            If GetSavedFilterConditions(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), strFilterName, strLookupFieldValue, LookupField, ReportType, varConditions, ConditionOutputFormat.FilterConditionOutputFormatArray, lngNoOfFields) Then
                ' Nothing means the filter has no conditions. UBound on Nothing would raise an
                ' error, so this test has to come first.
                If Not IsNothing(varConditions) Then
                    intMaxLoopCount = CShort(UBound(varConditions))
                    For intLoop = 0 To intMaxLoopCount

                        objListBox.Items.Add(varConditions(intLoop))

                    Next intLoop

                    blnRetVal = True
                End If
            End If

            LoadFilterConditions = blnRetVal

        End Function

        ''' <summary>
        ''' Reads the distinct values of a report table column into the combobox.
        ''' Date values are shown as MM/dd/yyyy, each only once.
        ''' </summary>
        ''' <param name="objCombo">Target combobox</param>
        ''' <param name="iFieldType">Report table column type</param>
        ''' <param name="strFieldName">Report table column name</param>
        Public Function LoadFieldValuesToCombo(ByRef objCombo As ComboBox, ByVal iFieldType As Short, ByRef strFieldName As String) As Boolean
            ' With On Error Resume Next a failing line is skipped and the method goes on. Err is
            ' checked only right after the query runs, so other failures just leave the combobox
            ' partly filled and the result False.
            On Error Resume Next
            Dim objADOConnection As Object
            Dim objADORecordSet As Object
            Dim blnRetVal As Boolean
            Dim strSQLQuery As String
            Dim strLookupValue As String

            objADOConnection = Nothing
            objADORecordSet = Nothing

            blnRetVal = False

            If Not CheckTableReportDBDetails() Then Exit Function

            ' A blank field name returns False before the combobox is cleared, so the values
            ' already in it stay.
            If Len(Trim(strFieldName)) = 0 Then Exit Function
            strLookupValue = String.Empty
            objCombo.Items.Clear()
            objCombo.Text = String.Empty
            ' The field name goes into the SQL unchanged; the callers pass the bracketed names
            ' taken from the field combobox.
            strSQLQuery = "Select Distinct " & strFieldName & " from " & strTableName
            If Len(Trim(strSQLWhere)) <> 0 Then
                ' Unlike GetSQLQueryOfFilter, this tests the clause without trimming it first, so
                ' only text that starts exactly with "where" in any case is appended directly.
                If LCase(Left(strSQLWhere, 5)) = "where" Then
                    ' Everything from the first "ORDER BY" onward is cut off. The search is
                    ' case-sensitive, so an "order by" written in lower case is kept.
                    If strSQLWhere.Contains("ORDER BY") Then
                        strSQLQuery = strSQLQuery & Space(1) & strSQLWhere.Remove(strSQLWhere.IndexOf("ORDER BY"))
                    Else
                        strSQLQuery = strSQLQuery & Space(1) & strSQLWhere
                    End If
                Else
                    If strSQLWhere.Contains("ORDER BY") Then
                        strSQLQuery = strSQLQuery & " where " & strSQLWhere.Remove(strSQLWhere.IndexOf("ORDER BY"))
                    Else
                        strSQLQuery = strSQLQuery & " where " & strSQLWhere
                    End If
                End If
            End If

            objADORecordSet = Nothing
            objADOConnection = CreateObject("ADODB.Connection")
            objADOConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & strReportDBName)
            If objADOConnection.State Then

                ' Clears any earlier error so the test below reflects only the Execute call.
                Err.Clear()
                objADORecordSet = objADOConnection.Execute(strSQLQuery)

                If Err.Number = 0 Then
                    If Not objADORecordSet Is Nothing Then

                        If objADORecordSet.State Then
                            Dim lookupValues As List(Of String)
                            lookupValues = New List(Of String)
                            Dim dateValue As Date
                            Do While Not objADORecordSet.EOF
                                ' NULL values are skipped, so they never show up as blank entries.
                                If Not IsDBNull(objADORecordSet.Fields(0).Value) Then
                                    strLookupValue = CStr(objADORecordSet.Fields(0).Value)
                                    ' 7 = date field
                                    If iFieldType = 7 Then
                                        If Not String.IsNullOrEmpty(strLookupValue) Then
                                            dateValue = CDate(strLookupValue)
                                            strLookupValue = dateValue.ToString("MM/dd/yyyy")
                                            If Not lookupValues.Contains(strLookupValue) Then
                                                objCombo.Items.Add(strLookupValue)
                                            End If
                                            ' The list is used only for the Contains test above,
                                            ' so adding a value more than once does no harm.
                                            lookupValues.Add(strLookupValue)
                                        End If
                                    Else
                                        ' Non-date values are added without any duplicate test,
                                        ' since the SELECT DISTINCT already returns each one once.
                                        objCombo.Items.Add(strLookupValue)
                                    End If
                                End If
                                objADORecordSet.MoveNext()
                            Loop
                            lookupValues = Nothing
                            blnRetVal = True
                            objADORecordSet.Close()
                        End If
                    End If
                Else
                    MsgBox(Err.Description, MsgBoxStyle.Exclamation, MODULE_NAME)
                End If
            End If

            LoadFieldValuesToCombo = blnRetVal
            'Close recordset if its present
            If Not (objADORecordSet Is Nothing) Then
                If objADORecordSet.State Then
                    objADORecordSet.Close()
                End If
                objADORecordSet = Nothing
            End If

            'Close and destroy connection object (if open)
            If Not (objADOConnection Is Nothing) Then
                If objADOConnection.State Then
                    objADOConnection.Close()
                End If
                objADOConnection = Nothing
            End If
        End Function

        ''' <summary>
        ''' Loads the operators that suit the field type into the combobox.
        ''' </summary>
        ''' <param name="objCombo">The combobox into which the operators are read</param>
        ''' <param name="iFieldType">Field type of the selected field</param>
        ''' <remarks>Text fields get the string comparison operators,
        ''' dates and numbers get the relational operators.</remarks>
        Public Function LoadFilterOperatorsToCombo(ByRef objCombo As ComboBox, ByRef iFieldType As Short) As Boolean
            ' Fills the operator combobox for the given field type code. The texts for text fields
            ' are the same ones PrepareFilterCondition turns into LIKE patterns.
            Dim blnRetVal As Boolean
            blnRetVal = False

            'Check for the validity of the report table values
            If iFieldType = -1 Then
                Exit Function
            End If
            If Not CheckTableReportDBDetails() Then Exit Function

            objCombo.Items.Clear()
            objCombo.Text = String.Empty
            Select Case iFieldType
                ' Text field codes get the pattern operators. Every other group gets only
                ' comparison operators, which PrepareFilterCondition passes through its Case Else
                ' branch.
                Case 200, 201, 202, 203
                    ' Text fields
                    objCombo.Items.Add("=")
                    objCombo.Items.Add("<>")
                    objCombo.Items.Add("starts with")
                    objCombo.Items.Add("does not start with")
                    objCombo.Items.Add("ends with")
                    objCombo.Items.Add("does not end with")
                    objCombo.Items.Add("contains")
                    objCombo.Items.Add("does not contain")
                Case 11
                    ' Boolean fields
                    objCombo.Items.Add("=")
                    objCombo.Items.Add("<>")
                Case 7
                    ' Date fields
                    objCombo.Items.Add("=")
                    objCombo.Items.Add("<>")
                    objCombo.Items.Add(">")
                    objCombo.Items.Add(">=")
                    objCombo.Items.Add("<")
                    objCombo.Items.Add("<=")
                Case 3, 4, 5
                    ' Numeric fields
                    objCombo.Items.Add("=")
                    objCombo.Items.Add("<>")
                    objCombo.Items.Add(">")
                    objCombo.Items.Add(">=")
                    objCombo.Items.Add("<")
                    objCombo.Items.Add("<=")
                ' Any type code not listed above falls back to equal and not equal only.
                Case Else
                    objCombo.Items.Add("=")
                    objCombo.Items.Add("<>")
            End Select
            blnRetVal = True

            LoadFilterOperatorsToCombo = blnRetVal

        End Function

        ''' <summary>
        ''' Get the name of the report table saved with the filter.
        ''' </summary>
        ''' <param name="strSavedFilterDBName">Full path of the saved filter
        ''' database.</param>
        ''' <param name="strFilterName">Name of the filter.</param>
        ''' <param name="strLookupFieldValue">Value of the lookup field.</param>
        ''' <param name="LookupField">SavedFilterLookupFieldTableName or
        ''' SavedFilterLookupFieldReportID
        ''' </param>
        ''' <param name="strFilterTableName">Returns the report table name</param>
        Private Function GetFiltersTableName(ByVal strSavedFilterDBName As String, _
                                             ByVal strFilterName As String, _
                                             ByVal strLookupFieldValue As String, _
                                             ByVal LookupField As LookupField2, _
                                             ByVal ReportType As EVRENOManager60.Support.Common.ReportTypeEnum, _
                                             ByRef strFilterTableName As String) As Boolean

            ' Reads [Table Name] from the first matching column-list row. It returns False and an
            ' empty name when no row matches or an error occurs.
            On Error GoTo LocalErrHandler

            Dim objADOConnection As Object
            Dim objADORecordSet As Object

            Dim strSQLQuery As String
            Dim blnIsFound As Boolean

            objADOConnection = Nothing
            objADORecordSet = Nothing

            ' Cleared first, so a caller never works with a table name from an earlier filter.
            strFilterTableName = String.Empty
            GetFiltersTableName = False
            blnIsFound = False

            objADOConnection = CreateObject("ADODB.Connection")
            objADOConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & strSavedFilterDBName)
            If objADOConnection.State Then
                objADORecordSet = CreateObject("ADODB.Recordset")
                strSQLQuery = "Select * from [tblSavedFilterColumnsList] where [Filter Name] = " & _
                ReportFunctions.Quotes(strFilterName)
                If LookupField = LookupField2.SavedFilterLookupFieldTableName Then
                    strSQLQuery = strSQLQuery & _
                    " And [Table Name] = " & _
                    ReportFunctions.Quotes(strLookupFieldValue)
                ElseIf LookupField = LookupField2.SavedFilterLookupFieldReportID Then
                    strSQLQuery = strSQLQuery & _
                    " and [Report ID] = " & _
                    ReportFunctions.Quotes(strLookupFieldValue) & " and [Report Type] = " & CInt(ReportType)
                End If
                objADORecordSet.Open(strSQLQuery, objADOConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly)
                If objADORecordSet.State Then
                    If Not objADORecordSet.EOF Then
                        strFilterTableName = CStr(objADORecordSet("Table Name").Value)
                        blnIsFound = True
                    End If
                    objADORecordSet.Close()
                End If
                objADOConnection.Close()
            End If
ErrHandler:
            GetFiltersTableName = blnIsFound

            If Not (objADORecordSet Is Nothing) Then
                If objADORecordSet.State Then
                    objADORecordSet.Close()
                End If
                objADORecordSet = Nothing
            End If

            If Not (objADOConnection Is Nothing) Then
                If objADOConnection.State Then
                    objADOConnection.Close()
                End If
                objADOConnection = Nothing
            End If
            Exit Function

LocalErrHandler:
            blnIsFound = False
            Resume ErrHandler
        End Function

        ''' <summary>
        ''' Check the app path, the report database and the report table.
        ''' </summary>
        Private Function CheckTableReportDBDetails() As Boolean
            ' Checks in a fixed order and shows a warning only for the first failure: app path,
            ' database name, table name, then whether the database file exists.
            Dim blnRetVal As Boolean = False
            If Len(Trim(strAppPath)) = 0 Then
                MsgBox("App path cannot be empty.", MsgBoxStyle.Exclamation, MODULE_NAME)
            ElseIf Len(Trim(strReportDBName)) = 0 Then
                MsgBox("Database name cannot be empty.", MsgBoxStyle.Exclamation, MODULE_NAME)
            ElseIf Len(Trim(strTableName)) = 0 Then
                MsgBox("Table name cannot be empty.", MsgBoxStyle.Exclamation, MODULE_NAME)
            ElseIf Len(Dir(strReportDBName, vbReadOnly Or vbHidden Or vbSystem)) = 0 Then
                MsgBox("The report database " & strReportDBName & " was not found.", MsgBoxStyle.Exclamation, MODULE_NAME)
            Else
                blnRetVal = True
            End If
            Return blnRetVal
        End Function

        ''' <summary>
        ''' Check whether the saved filter exists in the database and tell the
        ''' user if it does.
        ''' </summary>
        ''' <param name="strSavedFilterName">Name of the filter to be checked
        ''' for.</param>
        ''' <param name="strLookupFieldValue">The value of the field specified
        ''' by the LookupField parameter.</param>
        ''' <param name="LookupField">Field in the saved filter database to lookup
        ''' for the existence of the filter.
        ''' </param>
        Public Function IsFilterExists(ByVal strSavedFilterName As String, _
         ByVal strLookupFieldValue As String, _
         ByVal LookupField As LookupField2, _
         ByVal ReportTypeValue As EVRENOManager60.Support.Common.ReportTypeEnum) As Boolean
            ' Same test as SavedFilterCheck, but also tells the user when the name is taken. A
            ' read error inside ValidateSavedFilter counts as "exists", so the user then sees both
            ' the error and the "already exists" message.
            Dim blnRetVal As Boolean
            blnRetVal = SavedFilterCheck(GetSavedFilterDBPath(SAVED_FILTER_DATABASE_NAME), strSavedFilterName, strLookupFieldValue, LookupField, ReportTypeValue)
            If blnRetVal Then
                MsgBox("A saved filter called " & _
                ReportFunctions.Quotes(strSavedFilterName) & " already exists.", MsgBoxStyle.Exclamation, MODULE_NAME)
            End If
            Return blnRetVal
        End Function

        ''' <summary>
        ''' Check whether the saved filter exists in the database.
        ''' </summary>
        ''' <param name="strSavedFilterDBName">Valid saved filter database
        ''' name.</param>
        ''' <param name="strFilterName">Name of the filter to be checked for.</param>
        ''' <param name="strLookupFieldValue">The value of the field specified
        ''' by the LookupField parameter.</param>
        ''' <param name="LookupField">SavedFilterLookupFieldReportID or
        ''' SavedFilterLookupFieldTableName
        ''' </param>
        Private Function SavedFilterCheck(ByVal strSavedFilterDBName As String, _
                                          ByVal strFilterName As String, _
                                          ByVal strLookupFieldValue As String, _
                                          ByVal LookupField As LookupField2, _
                                          ByVal ReportTypeValue As EVRENOManager60.Support.Common.ReportTypeEnum) As Boolean
            ' Builds a query for the filter name plus the lookup key and lets ValidateSavedFilter
            ' run it. A table-name lookup ignores the report type, while a report-ID lookup needs
            ' the ID and the type to match.
            On Error GoTo LocalErrHandler

            Dim strSQLQuery As String
            Dim strWhere As String = String.Empty

            Dim blnRetVal As Boolean
            SavedFilterCheck = False
            blnRetVal = False

            If LookupField = LookupField2.SavedFilterLookupFieldTableName Then
                strWhere = " and [Table Name] = " & _
                ReportFunctions.Quotes(strLookupFieldValue)
            ElseIf LookupField = LookupField2.SavedFilterLookupFieldReportID Then
                strWhere = " and [Report ID] = " & _
                ReportFunctions.Quotes(strLookupFieldValue) & " and [Report Type] = " & CInt(ReportTypeValue)
            End If
            ' Only tblSavedFilters is queried, so a filter counts as existing only when its
            ' properties row is present, whatever the other two tables hold.
            strSQLQuery = "Select [Filter Name] from tblSavedFilters where [Filter Name] = " & _
            ReportFunctions.Quotes(strFilterName)
            strSQLQuery = strSQLQuery & strWhere

            blnRetVal = ValidateSavedFilter(strSQLQuery, strSavedFilterDBName)
            SavedFilterCheck = blnRetVal
            Exit Function
LocalErrHandler:
            MsgBox(Err.Description, MsgBoxStyle.Exclamation, MODULE_NAME)
            blnRetVal = True
            Exit Function

        End Function

        ''' <summary>
        ''' Insert into tblSavedFilterConditions from an array of conditions.
        ''' </summary>
        ''' <param name="strSavedFilterDBName">Saved filter database</param>
        ''' <param name="strFilterName">Name of the filter</param>
        ''' <param name="strTableName">The name of the table</param>
        ''' <param name="varFilterConditions">Array of conditions</param>
        ''' <param name="strReportID">Report guid</param>
        ''' <param name="lngReportType">Report type of the selected report</param>
        Private Sub InsertFilterConditionsFromArray(ByVal strSavedFilterDBName As String, _
        ByVal strFilterName As String, _
        ByVal strTableName As String, _
        ByRef varFilterConditions As Object, _
        Optional ByVal strReportID As String = "", _
        Optional ByVal lngReportType As EVRENOManager60.Support.Common.ReportTypeEnum = CType(0, EVRENOManager60.Support.Common.ReportTypeEnum))

            ' Replaces a filter's conditions with the array elements, one row each, numbered by
            ' [Sno] from 1. It has no error handler, so errors reach the calling save method.
            Dim objADOConnection As Object
            Dim objADORecordSet As Object
            Dim intLoop As Short
            Dim intMaxLoopCount As Short
            objADOConnection = Nothing
            objADORecordSet = Nothing
            objADOConnection = CreateObject("ADODB.Connection")
            objADOConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & strSavedFilterDBName)
            If objADOConnection.State Then
                If Len(Trim(strFilterName)) > 0 Then
                    ' Old rows are matched by name, report type and table name, not by report ID.
                    objADOConnection.Execute("Delete * from [tblSavedFilterConditions] where [Filter Name] = " & _
                    ReportFunctions.Quotes(strFilterName) & _
                    " and [Report Type] = " & _
                    CInt(lngReportType) & " and [Table Name] = " & _
                    ReportFunctions.Quotes(strTableName), , 128)
                End If
                objADORecordSet = CreateObject("ADODB.Recordset")
                ' "where 1=2" opens an empty updatable recordset that is used only for AddNew. No
                ' existing rows are read.
                objADORecordSet.Open("Select * from [tblSavedFilterConditions] where 1=2", objADOConnection, ReportConstants.CursorType.adOpenDynamic, ReportConstants.LockType.adLockOptimistic)
                If objADORecordSet.State Then
                    ' The array must be zero-based and not Nothing. UBound on Nothing raises an
                    ' error here, after the old conditions have already been deleted.
                    intMaxLoopCount = CShort(UBound(varFilterConditions))
                    For intLoop = 0 To intMaxLoopCount
                        objADORecordSet.AddNew()
                        objADORecordSet("Filter Name") = strFilterName
                        objADORecordSet("Table Name") = strTableName
                        ' [Sno] is the 1-based position. Example: three conditions get 1, 2 and 3,
                        ' which GetSavedFilterConditions sorts by when reading.
                        objADORecordSet("Sno") = intLoop + 1
                        objADORecordSet("Condition") = varFilterConditions(intLoop)
                        ' [Report ID] is left NULL when no ID is given, so such rows can only be
                        ' found by table name.
                        If Len(Trim(strReportID)) > 0 Then
                            objADORecordSet("Report ID") = strReportID
                        End If
                        objADORecordSet("Report Type") = lngReportType
                        objADORecordSet.Update()
                    Next intLoop
                    objADORecordSet.Close()
                End If
                objADOConnection.Close()
            End If
            If Not (objADORecordSet Is Nothing) Then
                If objADORecordSet.State Then
                    objADORecordSet.Close()
                End If
                objADORecordSet = Nothing
            End If
            If Not (objADOConnection Is Nothing) Then
                If objADOConnection.State Then
                    objADOConnection.Close()
                End If
                objADOConnection = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Insert into tblSavedFilterConditions from the conditions listbox.
        ''' </summary>
        ''' <param name="strSavedFilterDBName">Saved filter database</param>
        ''' <param name="strFilterName">Filter name</param>
        ''' <param name="strTableName">Report table name</param>
        ''' <param name="objFilterConditionsListBox">Listbox of conditions</param>
        ''' <param name="strReportID">Report guid</param>
        ''' <param name="lngReportType">Report type</param>
        Private Sub InsertFilterConditions(ByVal strSavedFilterDBName As String, _
        ByVal strFilterName As String, _
        ByVal strTableName As String, _
        ByRef objFilterConditionsListBox As ListBox, _
        Optional ByVal strReportID As String = "", _
        Optional ByVal lngReportType As EVRENOManager60.Support.Common.ReportTypeEnum = CType(0, EVRENOManager60.Support.Common.ReportTypeEnum))
            ' Replaces a filter's conditions with the listbox entries. Each entry is passed
            ' through ParseFilterCondition first, and the parsed text is stored when parsing
            ' succeeds.
            Dim intLoop As Short
            Dim lngFieldType As Short
            Dim objADOConnection As Object
            Dim objCriteria As EvreVik.RptFilterCriteria
            Dim objADORecordSet As Object
            Dim strParsedCondition As String = ""
            Dim strCondition As String
            Dim intMaxLoopCount As Short
            objADOConnection = Nothing
            objADORecordSet = Nothing
            objCriteria = Nothing
            objADOConnection = CreateObject("ADODB.Connection")
            objADOConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & strSavedFilterDBName)
            If objADOConnection.State Then
                If Len(Trim(strFilterName)) > 0 Then
                    ' For report type 9 the old conditions are deleted by name and type only,
                    ' whatever their table. Every other type also needs the table name to match.
                    If Not lngReportType = 9 Then
                        objADOConnection.Execute("Delete * from [tblSavedFilterConditions] where [Filter Name] = " & _
                        ReportFunctions.Quotes(strFilterName) & _
                        " and [Report Type] = " & _
                        CInt(lngReportType) & " and [Table Name] = " & _
                        ReportFunctions.Quotes(strTableName), , 128)
                    Else
                        objADOConnection.Execute("Delete * from [tblSavedFilterConditions] where [Filter Name] = " & _
                        ReportFunctions.Quotes(strFilterName) & _
                        " and [Report Type] = " & _
                        CInt(lngReportType), , 128)
                    End If
                End If

                objADORecordSet = CreateObject("ADODB.Recordset")
                objADORecordSet.Open("Select * from [tblSavedFilterConditions] where 1=2", objADOConnection, ReportConstants.CursorType.adOpenDynamic, ReportConstants.LockType.adLockOptimistic)
                If objADORecordSet.State Then
                    ' An empty listbox gives -1, so the loop does not run. The old conditions have
                    ' then been deleted and no new ones are written.
                    intMaxLoopCount = CShort(objFilterConditionsListBox.Items.Count - 1)
                    For intLoop = 0 To intMaxLoopCount

                        strCondition = VB6.GetItemString(objFilterConditionsListBox, intLoop)
                        ' Flags for ParseFilterCondition. In FilterParserFlags terms, 10 is
                        ' FCP_FLAG_SKIP_PATTERN_OPERATOR_TRANSLATION (8) plus
                        ' FCP_FLAG_DATE_VALUE_FORMAT_ANSI_STRING (2).
                        lngFieldType = 10
                        objCriteria = New EvreVik.RptFilterCriteria
                        If objCriteria.ParseFilterCondition(VB6.GetItemString(objFilterConditionsListBox, intLoop), strParsedCondition, lngFieldType) Then
                            strCondition = strParsedCondition
                        End If
                        objCriteria = Nothing

                        objADORecordSet.AddNew()
                        objADORecordSet("Filter Name") = strFilterName
                        objADORecordSet("Table Name") = strTableName
                        ' [Sno] follows the listbox order from 1, which is the order
                        ' LoadFilterConditions shows them in again.
                        objADORecordSet("Sno") = intLoop + 1
                        objADORecordSet("Condition") = strCondition
                        If Len(Trim(strReportID)) > 0 Then
                            objADORecordSet("Report ID") = strReportID
                        End If
                        objADORecordSet("Report Type") = lngReportType
                        objADORecordSet.Update()

                    Next intLoop
                    objADORecordSet.Close()
                End If
                objADOConnection.Close()
            End If
            objCriteria = Nothing
            If Not (objADORecordSet Is Nothing) Then
                If objADORecordSet.State Then
                    objADORecordSet.Close()
                End If
                objADORecordSet = Nothing
            End If
            If Not (objADOConnection Is Nothing) Then
                If objADOConnection.State Then
                    objADOConnection.Close()
                End If
                objADOConnection = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Insert into tblSavedFilterColumnsList the comma separated list of
        ''' chosen columns.
        ''' </summary>
        ''' <param name="strSavedFilterDBName">Saved filter database</param>
        ''' <param name="strFilterName">Filter name</param>
        ''' <param name="strTableName">Table name</param>
        ''' <param name="varCommaSeparatedFieldsList">Comma separated list</param>
        ''' <param name="strReportID">Report guid</param>
        ''' <param name="lngReportType">Report type</param>
        Private Sub InsertFilterColumnNamesFromArray(ByVal strSavedFilterDBName As String, _
        ByVal strFilterName As String, _
        ByRef strTableName As String, _
        ByRef varCommaSeparatedFieldsList As Object, _
        Optional ByVal strReportID As String = "", _
        Optional ByVal lngReportType As EVRENOManager60.Support.Common.ReportTypeEnum = CType(-1, EVRENOManager60.Support.Common.ReportTypeEnum))

            ' Writes the column list exactly as given, after deleting the filter's old column row
            ' for the same name, type and table.
            Dim objADOConnection As Object
            Dim objADORecordSet As Object
            objADOConnection = Nothing
            objADORecordSet = Nothing
            objADOConnection = CreateObject("ADODB.Connection")
            objADOConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & strSavedFilterDBName)
            If objADOConnection.State Then
                If Len(Trim(strFilterName)) > 0 Then
                    objADOConnection.Execute("Delete * from [tblSavedFilterColumnsList] where [Filter Name] = " & _
                    ReportFunctions.Quotes(strFilterName) & _
                    " and [Report Type] = " & CInt(lngReportType) & " and [Table Name] = " & _
                    ReportFunctions.Quotes(strTableName), , 128)
                End If
                objADORecordSet = CreateObject("ADODB.Recordset")
                objADORecordSet.Open("Select * from tblSavedFilterColumnsList Where 1=2", objADOConnection, ReportConstants.CursorType.adOpenDynamic, ReportConstants.LockType.adLockOptimistic)
                If objADORecordSet.State Then
                    objADORecordSet.AddNew()
                    objADORecordSet("Filter Name") = strFilterName
                    objADORecordSet("Table Name") = strTableName
                    objADORecordSet("Field") = varCommaSeparatedFieldsList
                    If Len(Trim(strReportID)) > 0 Then
                        objADORecordSet("Report ID") = strReportID
                    End If
                    ' The default report type here is -1, while the properties and conditions
                    ' inserts default to 0. Both save methods always pass the type, so these
                    ' defaults do not come into play there.
                    objADORecordSet("Report Type") = lngReportType
                    objADORecordSet.Update()
                    objADORecordSet.Close()
                End If
                objADOConnection.Close()
            End If
            If Not (objADORecordSet Is Nothing) Then
                If objADORecordSet.State Then
                    objADORecordSet.Close()
                End If
                objADORecordSet = Nothing
            End If
            If Not (objADOConnection Is Nothing) Then
                If objADOConnection.State Then
                    objADOConnection.Close()
                End If
                objADOConnection = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Insert into tblSavedFilterColumnsList the fields of the combobox.
        ''' </summary>
        ''' <param name="strSavedFilterDBName">Saved filter database</param>
        ''' <param name="strFilterName">Filter name</param>
        ''' <param name="strTableName">Table name</param>
        ''' <param name="objFilterFieldsList">Combobox of field names</param>
        ''' <param name="strReportID">Report guid</param>
        ''' <param name="lngReportType">Report type</param>
        Private Sub InsertFilterColumnNames(ByVal strSavedFilterDBName As String, _
        ByVal strFilterName As String, _
        ByRef strTableName As String, _
        ByRef objFilterFieldsList As ComboBox, _
        Optional ByVal strReportID As String = "", _
        Optional ByVal lngReportType As EVRENOManager60.Support.Common.ReportTypeEnum = CType(-1, EVRENOManager60.Support.Common.ReportTypeEnum))

            ' Turns the combobox into a bracketed, comma separated list and writes it as the
            ' filter's single column row. The placeholder and any other item with data -1 are left
            ' out.
            Dim strFields As String
            Dim intLoop As Short
            Dim objADOConnection As Object
            Dim objADORecordSet As Object
            objADOConnection = Nothing
            objADORecordSet = Nothing
            strFields = ""
            objADOConnection = CreateObject("ADODB.Connection")
            objADOConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & strSavedFilterDBName)
            If objADOConnection.State Then
                If Len(Trim(strFilterName)) > 0 Then
                    ' Report type 9 deletes the old column row by name and type only, matching the
                    ' condition delete in InsertFilterConditions.
                    If Not lngReportType = 9 Then
                        objADOConnection.Execute("Delete * from [tblSavedFilterColumnsList] where [Filter Name] = " & _
                        ReportFunctions.Quotes(strFilterName) & _
                        " and [Report Type] = " & CInt(lngReportType) & " and [Table Name] = " & _
                        ReportFunctions.Quotes(strTableName), , 128)
                    Else
                        objADOConnection.Execute("Delete * from [tblSavedFilterColumnsList] where [Filter Name] = " & _
                        ReportFunctions.Quotes(strFilterName) & _
                        " and [Report Type] = " & CInt(lngReportType), , 128)
                    End If

                End If
                For intLoop = 0 To objFilterFieldsList.Items.Count - 1
                    ' Item data -1 marks the placeholder entry, so it never goes into the saved
                    ' list.
                    If VB6.GetItemData(objFilterFieldsList, intLoop) <> -1 Then
                        ' Names already in brackets are kept as they are, and any others get
                        ' brackets added. Example: "[Name]" and "Dept" give "[Name], [Dept], "
                        ' before the trailing separator is removed.
                        If Left(VB6.GetItemString(objFilterFieldsList, intLoop), 1) = "[" And _
                        Right(VB6.GetItemString(objFilterFieldsList, intLoop), 1) = "]" Then
                            strFields = strFields & VB6.GetItemString(objFilterFieldsList, intLoop) & ", "
                        Else
                            strFields = strFields & "[" & VB6.GetItemString(objFilterFieldsList, intLoop) & "], "
                        End If
                    End If
                Next intLoop
                ' With no fields nothing is written, so after the delete above the filter has no
                ' column row. GetSavedFilterFields then returns True with an empty list.
                If Len(strFields) > 0 Then
                    ' Cuts off the last ", ", which is two characters.
                    strFields = Left(strFields, Len(strFields) - 2)
                    objADORecordSet = CreateObject("ADODB.Recordset")
                    objADORecordSet.Open("Select * from tblSavedFilterColumnsList Where 1=2", objADOConnection, ReportConstants.CursorType.adOpenDynamic, ReportConstants.LockType.adLockOptimistic)
                    If objADORecordSet.State Then
                        objADORecordSet.AddNew()
                        objADORecordSet("Filter Name") = strFilterName
                        objADORecordSet("Table Name") = strTableName
                        objADORecordSet("Field") = strFields
                        If Len(Trim(strReportID)) > 0 Then
                            objADORecordSet("Report ID") = strReportID
                        End If
                        objADORecordSet("Report Type") = lngReportType
                        objADORecordSet.Update()
                        objADORecordSet.Close()
                    End If
                    objADOConnection.Close()
                End If
            End If
            If Not (objADORecordSet Is Nothing) Then
                If objADORecordSet.State Then
                    objADORecordSet.Close()
                End If
                objADORecordSet = Nothing
            End If
            If Not (objADOConnection Is Nothing) Then
                If objADOConnection.State Then
                    objADOConnection.Close()
                End If
                objADOConnection = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Insert a record into the tblSavedFilters table.
        ''' </summary>
        ''' <param name="strSavedFilterDBName">Saved filters database</param>
        ''' <param name="strFilterName">Filter name</param>
        ''' <param name="strTableName">Table name</param>
        ''' <param name="strVersion">Version string</param>
        ''' <param name="strReportID">Report guid</param>
        ''' <param name="lngReportType">Report type</param>
        ''' <param name="FilterTypeValue">Filter type</param>
        ''' <param name="blnObsolete">Whether the filter is obsolete</param>
        Private Sub InsertFilterProperties(ByVal strSavedFilterDBName As String, _
        ByVal strFilterName As String, _
        ByVal strTableName As String, _
        ByVal strVersion As String, _
        Optional ByVal strReportID As String = "", _
        Optional ByVal lngReportType As EVRENOManager60.Support.Common.ReportTypeEnum = CType(0, EVRENOManager60.Support.Common.ReportTypeEnum), _
        Optional ByVal FilterTypeValue As FilterCategory = FilterCategory.FilterTypeUserDefinedObjectReportFilter, _
        Optional ByVal blnObsolete As Boolean = False)
            ' Adds one properties row without deleting any first. The callers' duplicate checks
            ' are what keep names from being repeated. Try/Finally closes the recordset and
            ' connection even when an error goes on to the caller.
            Dim objADOConnection As Object
            Dim objADORecordSet As Object
            objADOConnection = Nothing
            objADORecordSet = Nothing
            objADOConnection = CreateObject("ADODB.Connection")
            Try
            objADOConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & strSavedFilterDBName)
            If objADOConnection.State Then
                objADORecordSet = CreateObject("ADODB.Recordset")
                objADORecordSet.Open("Select * from tblSavedFilters Where 1=2", objADOConnection, ReportConstants.CursorType.adOpenDynamic, ReportConstants.LockType.adLockOptimistic)
                If objADORecordSet.State Then
                    objADORecordSet.AddNew()
                    objADORecordSet("Filter Name") = strFilterName
                    objADORecordSet("Table Name") = strTableName
                    objADORecordSet("Version") = strVersion
                    objADORecordSet("Filter Type") = FilterTypeValue
                    objADORecordSet("Obsolete") = blnObsolete
                    ' [Report Type] is always written, while [Report ID] is written only when not
                    ' blank. Table-keyed filters therefore get an ID of NULL and the type the
                    ' caller passed.
                    objADORecordSet("Report Type") = lngReportType
                    If Len(Trim(strReportID)) > 0 Then
                        objADORecordSet("Report ID") = strReportID
                    End If
                    objADORecordSet.Update()
                    objADORecordSet.Close()
                End If
                objADOConnection.Close()
            End If
            Finally
            ReportFunctions.CloseRecordset(objADORecordSet, True)

            If Not (objADOConnection Is Nothing) Then
                If objADOConnection.State Then
                    objADOConnection.Close()
                End If
                objADOConnection = Nothing
            End If
            End Try
        End Sub

        ''' <summary>
        ''' Get the path where the saved filters database is stored.
        ''' This is not necessarily the current folder.
        ''' </summary>
        Private Function GetSavedFilterDBPath(ByRef strDBName As String) As String
            ' Adds a backslash only when the path lacks one. Example: app path "App" and
            ' "SavedFilters.src" give "App\SavedFilters.src", while "App\" is not doubled.
            If Len(Trim(strAppPath)) > 0 Then
                Return CStr(strAppPath & IIf(Right(strAppPath, 1) <> "\", "\", "") & strDBName)
            Else
                ' The warning appears on every call made while the app path is blank, and
                ' SaveFilter calls this several times. The path still falls back to the
                ' executable's folder, so callers always get one.
                MsgBox("App path cannot be empty.", MsgBoxStyle.Exclamation, MODULE_NAME)
                Return CStr(My.Application.Info.DirectoryPath & IIf(Right(My.Application.Info.DirectoryPath, 1) <> "\", "\", "") & strDBName)
            End If
        End Function

        ''' <summary>
        ''' Creates an empty database.
        ''' </summary>
        ''' <param name="strDBName">Full path of the new database</param>
        Private Function CreateEmptyDatabase(ByRef strDBName As String) As Boolean

            ' Any error, such as an existing file at that path or a folder that does not exist,
            ' returns False instead of raising.
            On Error GoTo LocalErrHandler

            Dim objCat As Object
            CreateEmptyDatabase = True
            objCat = CreateObject("ADOX.Catalog")
            ' The ADOX Catalog creates a new empty Jet database file at this path. The tables are
            ' added afterwards by CreateSavedFilterDatabase.
            objCat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBName)
            objCat = Nothing
            Exit Function
LocalErrHandler:
            Return (False)
        End Function

        ''' <summary>
        ''' Validates if a saved filter with the specified name exists in
        ''' the saved filter database.
        ''' </summary>
        ''' <param name="strSQLSavedFiltersSelect">SQL Query</param>
        ''' <param name="strDBName">Name of the database</param>
        Private Function ValidateSavedFilter(ByRef strSQLSavedFiltersSelect As String, _
        ByRef strDBName As String) As Boolean
            ' Runs the given SELECT and reports whether it returned any row. On an error it shows
            ' the message and returns True, so callers treat an unreadable database as "filter
            ' exists", which blocks a save.
            On Error GoTo LocalErrHandler
            Dim objSFConnection As Object
            Dim objSFRecordSet As Object
            Dim blnIsExists As Boolean
            objSFConnection = Nothing
            objSFRecordSet = Nothing
            blnIsExists = False
            objSFConnection = CreateObject("ADODB.Connection")
            objSFConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & strDBName)
            If objSFConnection.State Then
                objSFRecordSet = objSFConnection.Execute(strSQLSavedFiltersSelect)
                If Not objSFRecordSet Is Nothing Then
                    If objSFRecordSet.State Then
                        ' Both EOF and BOF are true only for an empty result, so any single row
                        ' means the filter exists.
                        If objSFRecordSet.EOF And objSFRecordSet.Bof Then
                            blnIsExists = False
                        Else
                            blnIsExists = True
                        End If
                        objSFRecordSet.Close()
                    End If
                    objSFRecordSet = Nothing
                End If
                objSFConnection.Close()
            End If

ErrHandler:
            ValidateSavedFilter = blnIsExists

            'Close recordset object(s) if needed.
            If Not (objSFRecordSet Is Nothing) Then
                If objSFRecordSet.State Then
                    objSFRecordSet.Close()
                End If
                objSFRecordSet = Nothing
            End If
            'Close connection object(s) if needed.
            If Not (objSFConnection Is Nothing) Then
                If objSFConnection.State Then
                    objSFConnection.Close()
                End If
                objSFConnection = Nothing
            End If
            Exit Function

LocalErrHandler:
            MsgBox(Err.Description, MsgBoxStyle.Exclamation, MODULE_NAME)
            blnIsExists = True
            Resume ErrHandler
        End Function

        ''' <summary>
        ''' Upgrade the tables in the saved filter database if the report type column is not present.
        ''' </summary>
        Public Function UpgradeSavedFiltersDatabase(ByVal strDBName As String) As Boolean
            ' Upgrades only when tblSavedFilters lacks [Report Type]. It then adds the column
            ' wherever it is missing and sets it to 0 in all three tables. Errors are logged, and
            ' the result is False.
            On Error GoTo LocalErrHandler
            Dim blnRetVal As Boolean
            Dim intValidReportType As Short
            Dim objADOConnection As Object

            objADOConnection = Nothing

            If Len(Trim(strDBName)) = 0 Then
                Exit Function
            End If

            ' Only tblSavedFilters is tested here. If it already has the column, the other two
            ' tables are not checked at all.
            If Not ReportFunctions.FieldExists(strDBName, "tblSavedFilters", "[Report Type]") Then
                blnRetVal = CheckAndAlterTableSchema(strDBName)
                If blnRetVal Then
                    ' 0 is the same type SaveFilter writes for filters keyed by table name, so old
                    ' rows are listed together with those when type 0 is asked for.
                    intValidReportType = 0
                    ReportFunctions.UpdateTableWithDefaultFieldValue(strDBName, "[tblSavedFilters]", "[Report Type]", intValidReportType, "")
                    ReportFunctions.UpdateTableWithDefaultFieldValue(strDBName, "[tblSavedFilterColumnsList]", "[Report Type]", intValidReportType, "")
                    ReportFunctions.UpdateTableWithDefaultFieldValue(strDBName, "[tblSavedFilterConditions]", "[Report Type]", intValidReportType, "")
                End If
            End If

ErrHandler:
            If Not (objADOConnection Is Nothing) Then
                'Close connection
                ReportFunctions.CloseConnection(objADOConnection)
            End If
            UpgradeSavedFiltersDatabase = blnRetVal
            Exit Function

LocalErrHandler:
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "SavedFilter", "UpgradeSavedFiltersDatabase", "")
            blnRetVal = False
            Resume ErrHandler
        End Function

        ''' <summary>
        ''' Add the [Report Type] column to the saved filter tables where it is missing.
        ''' </summary>
        ''' <param name="strDBName">Name of database which has to be checked for the report type column</param>
        Public Function CheckAndAlterTableSchema(ByVal strDBName As String) As Boolean
            ' Each table is checked on its own, so running this again only adds the columns that
            ' are still missing. The result is True once the connection opened and every ALTER
            ' ran.
            On Error GoTo LocalErrHandler
            Dim blnRetVal As Boolean
            Dim objADOConnection As Object

            objADOConnection = Nothing
            If Len(Trim(strDBName)) = 0 Then
                Exit Function
            End If

            If ReportFunctions.OpenConnection(objADOConnection, strDBName) Then
                If Not ReportFunctions.FieldExists(strDBName, "tblSavedFilters", "[Report Type]") Then
                    ' The column is added as Integer to match the type CreateSavedFilterDatabase
                    ' uses, so old and new databases have the same layout.
                    objADOConnection.Execute("ALTER TABLE tblSavedFilters Add [Report Type] Integer", , _
                    ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                End If

                If Not ReportFunctions.FieldExists(strDBName, "tblSavedFilterColumnsList", "[Report Type]") Then
                    objADOConnection.Execute("ALTER TABLE tblSavedFilterColumnsList Add [Report Type] Integer", , _
                    ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                End If

                If Not ReportFunctions.FieldExists(strDBName, "tblSavedFilterConditions", "[Report Type]") Then
                    objADOConnection.Execute("ALTER TABLE tblSavedFilterConditions Add [Report Type] Integer", , _
                    ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                End If
                blnRetVal = True
                ReportFunctions.CloseConnection(objADOConnection)
            End If

ErrHandler:
            If Not (objADOConnection Is Nothing) Then
                ReportFunctions.CloseConnection(objADOConnection)
            End If
            CheckAndAlterTableSchema = blnRetVal
            Exit Function
LocalErrHandler:
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "SavedFilter", "CheckAndAlterTableSchema", "")
            blnRetVal = False
            Resume ErrHandler
        End Function

        ''' <summary>
        ''' Prepares the search condition string based on the field, the operator
        ''' and the search value.
        ''' </summary>
        ''' <param name="strFieldName">Report column name</param>
        ''' <param name="strOperator">Operator to be framed into the condition</param>
        ''' <param name="strSearchCondition">Value to be searched on the field</param>
        Public Function PrepareFilterCondition(ByVal strFieldName As String, ByVal strOperator As String, ByVal strSearchCondition As String) As String
            ' Builds one condition from a field, an operator text and a value. Pattern operators
            ' become LIKE or NOT LIKE with % placed to suit, and any other operator is put between
            ' the field and the quoted value. A blank value returns an empty string.
            Dim strCondition As String

            Dim strTempOperatorValue As String
            PrepareFilterCondition = String.Empty
            'Check if no search value is present then exit the function
            If Len(Trim(strSearchCondition)) = 0 Then Exit Function
            strCondition = strSearchCondition

            'select the string operator
            Select Case strOperator
                ' Here * becomes % and ? becomes _. Example: "Sm*" with "like" gives the pattern
                ' "Sm%".
                Case "like", "not like"
                    'Translate the * and ? wildcards of MS Access to SQL
                    strTempOperatorValue = Replace(strSearchCondition, "*", "%")
                    strTempOperatorValue = Replace(strTempOperatorValue, "?", "_")
                    strCondition = strFieldName & _
                    Space(1) & strOperator & _
                     ReportFunctions.Quotes(strTempOperatorValue)
                ' The text value is followed by % so it matches at the start. Example: "Sm" gives
                ' "Sm%".
                Case "starts with"
                    strTempOperatorValue = strSearchCondition & "%"
                    strCondition = strFieldName & _
                    " like " & _
                    ReportFunctions.Quotes(strTempOperatorValue)
                Case "does not start with"
                    strTempOperatorValue = strSearchCondition & "%"
                    strCondition = strFieldName & _
                    " not like " & _
                    ReportFunctions.Quotes(strTempOperatorValue)
                ' % goes before the value, so only text that ends with it matches.
                Case "ends with"
                    strCondition = strFieldName & _
                    " like " & _
                    ReportFunctions.Quotes("%" & strSearchCondition)
                Case "does not end with"
                    strCondition = strFieldName & _
                    " not like " & _
                    ReportFunctions.Quotes("%" & strSearchCondition)
                ' % on both sides matches the value anywhere in the field.
                Case "contains"
                    strCondition = strFieldName & _
                    " like " & _
                    ReportFunctions.Quotes("%" & strSearchCondition & "%")
                Case "does not contain"
                    strCondition = strFieldName & _
                    " not like " & _
                    ReportFunctions.Quotes("%" & strSearchCondition & "%")
                ' Comparison operators such as "=", "<>", ">" and "<=" from
                ' LoadFilterOperatorsToCombo arrive here, and the value is quoted through
                ' ReportFunctions.Quotes whatever the field type.
                Case Else
                    strCondition = strFieldName & Space(1) & _
                    strOperator & ReportFunctions.Quotes(strSearchCondition)
            End Select
            PrepareFilterCondition = strCondition
        End Function

        ''' <summary>
        ''' Bit values that can be added together. The flag numbers passed to ParseFilterCondition
        ''' in this class (20, 9 and 10) are sums of these values.
        ''' </summary>
        Public Enum FilterParserFlags As Integer
            FCP_FLAG_DATE_VALUE_FORMAT_DATE = 1
            FCP_FLAG_DATE_VALUE_FORMAT_ANSI_STRING = 2
            FCP_FLAG_DATE_VALUE_FORMAT_SQL_COMPATIBLE = 4
            FCP_FLAG_SKIP_PATTERN_OPERATOR_TRANSLATION = 8
            FCP_FLAG_PATTERN_OPERATOR_FORMAT_SQL = 16
        End Enum

        ''' <summary>
        ''' Stored as an integer in the [Filter Type] column. Filters saved without an explicit type
        ''' get FilterTypeUserDefinedObjectReportFilter.
        ''' </summary>
        Public Enum FilterCategory As Integer
            FilterTypeUnknown = 0
            FilterTypeAppDefinedObjectReportFilter = 1
            FilterTypeUserDefinedObjectReportFilter = 2
            FilterTypeAppDefinedCustomReportFilter = 3
            FilterTypeUserDefinedCustomReportFilter = 4
            FilterTypeUserDefinedObjectBasedForestReportFilter = 5
            FilterTypeAppDefinedPermissionsReportFilter = 6
            FilterTypeUserDefinedObjectBasedPermissionsReportFilter = 7
            FilterTypeAppDefinedBuiltInReportFilter = 8
            FilterTypeUserDefinedBuiltInReportFilter = 9
        End Enum

        ''' <summary>
        ''' SavedFilterModeNone is the value before SetInfo sets a mode, and it is the one value the
        ''' property setter rejects.
        ''' </summary>
        Public Enum FilterEditMode As Integer
            SavedFilterModeNone = 0
            SavedFilterModeNew = 1
            SavedFilterModeEdit = 2
        End Enum

        ''' <summary>
        ''' Chooses whether a filter is matched by [Table Name] or by [Report ID] together with
        ''' [Report Type].
        ''' </summary>
        Public Enum LookupField2 As Integer
            SavedFilterLookupFieldTableName = 0
            SavedFilterLookupFieldReportID = 1
        End Enum

        ''' <summary>
        ''' Selectors for SetInfo and GetInfo. FilterPropertySavedFilterDatabaseName is handled only
        ''' by GetInfo; SetInfo rejects it.
        ''' </summary>
        Public Enum FilterProperty As Integer
            FilterPropertyReportDatabaseName = 0
            FilterPropertyAppPath = 1
            FilterPropertyReportTableName = 2
            FilterPropertyFilterName = 3
            FilterPropertyEditMode = 4
            FilterPropertyReportID = 5
            FilterPropertySQLWhereClause = 6
            FilterPropertySavedFilterDatabaseName = 7
            FilterPropertyFilterType = 8
            FilterPropertyReportType = 9
            FilterPropertyDefaultSQLQuery = 10
        End Enum

        Private Enum DateValueFormat As Integer
            DateValueFormatDate = 0
            DateValueFormatANSIString = 1
            DateValueFormatSQL = 2
        End Enum

        ''' <summary>
        ''' Chooses whether GetSavedFilterConditions returns one parenthesised string or a
        ''' zero-based array of conditions.
        ''' </summary>
        Public Enum ConditionOutputFormat As Integer
            FilterConditionOutputFormatString = 0
            FilterConditionOutputFormatArray = 1
        End Enum

    End Class
End Namespace
