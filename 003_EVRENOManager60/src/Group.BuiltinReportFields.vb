' Builds and stores the default field setup for built-in group report items, and describes their
' saved parameters. StoreDefaultFieldsForBRItem drives the flow. FillAllFields and FillTableNames
' walk the item's primary report IDs in order and fill arrays whose indexes match those IDs, and
' GetColumnHeaders supplies the fixed caption list for the item's own report ID. The collected
' fields are then flattened into a bracketed string and written to the report database file.
' IsParameterisedBRItem and IsContainerSelectionBRItem classify report IDs by fixed lists, and
' ApplyParameterInfo reads an item's saved parameter values back from the same database file to
' build a readable summary.
Imports MelteRio
Imports EvrenoReporting

Partial Public Class Group

    ''' <summary>
    ''' objParam is late bound. It must expose PrimaryReportID (an array of IDs) and ReportID, plus
    ''' settable DefaultFields, DefaultSelectFields and PrimaryReportTableName. Any error is logged
    ''' under the name StoreDefaultFieldsForBRItemObject rather than thrown, so the caller gets no
    ''' sign that nothing was stored.
    ''' </summary>
    Private Sub StoreDefaultFieldsForBRItem(ByRef objParam As Object)
        Dim i As Integer
        Dim k As Integer
        Dim intArraySizeUBound As Integer
        Dim objDefaultfields As Object = Nothing
        Dim objTableNames As Object = Nothing
        ' Accumulates the flattened field list across all entries; it starts empty so the first
        ' field gets no leading separator.
        Dim strAllfields As String = String.Empty
        Dim strReportID As String

        Try
            'Fetch the array of all the fields.
            FillAllFields(objParam.PrimaryReportID, objDefaultfields)
            'Set the Default fields Property
            objParam.DefaultFields = objDefaultfields
            'Set the column headers of the report.
            objParam.DefaultSelectFields = GetColumnHeaders(objParam.ReportID)

            'Fetch the table names.
            FillTableNames(objParam.PrimaryReportID, objTableNames)
            ' Each slot holds one table name for the primary report ID at the same index.
            objParam.PrimaryReportTableName = objTableNames

            ' Captured here so the store call below is keyed by the item's own report ID, not by
            ' any primary report ID.
            strReportID = objParam.ReportID

            ' If FillAllFields or FillTableNames fails, the error reaches the Catch below, which
            ' logs it, and the store call is skipped.
            For k = 0 To UBound(objDefaultfields)
                ' An entry can be Nothing, so each entry is checked before use.
                Dim objAllfieldsForParamIndex As Object = objDefaultfields(k)

                'AllFields
                If Not IsNothing(objAllfieldsForParamIndex) Then
                    'Get Array Upper limit
                    intArraySizeUBound = UBound(objAllfieldsForParamIndex)

                    'Add all fields to the list containing all the information (fields) required to create this item.
                    For i = 0 To intArraySizeUBound

                        ' Each field is wrapped in square brackets, so an entry {"Name","Type"}
                        ' becomes "[Name],[Type]" once the comma step below has run.
                        strAllfields = strAllfields & "[" & objAllfieldsForParamIndex(i) & "]"

                        ' The comma goes only between fields of the same entry and never after the
                        ' entry's last field.
                        If i < intArraySizeUBound Then
                            strAllfields = strAllfields & ","
                        End If

                    Next i
                End If 'Allfields

            Next k

            'Code to store all fields info in the database.
            ReportDatabaseUtilities.StoreBRItemDefaultFieldsInDB(BuildAppFilePath("ARKADBRRpt.ark"), strReportID, LogSourceName, strAllfields)

        Catch ex As Exception
            ' The log names the failing step, and the error goes no further than this handler.
            ReportDatabaseUtilities.WriteToLog(LogLevels.lvlError, ex.Message(), LogSourceName, "StoreDefaultFieldsForBRItemObject")
        Finally
            ' Only the local reference is cleared; the array stays reachable through
            ' objParam.DefaultFields, which was set above.
            objDefaultfields = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Fills objTableNames with one table name per primary report ID. Exceptions are rethrown
    ''' unchanged, so the handler in StoreDefaultFieldsForBRItem logs them.
    ''' </summary>
    Private Sub FillTableNames(ByVal objPrimaryReportIDs As Object, ByRef objTableNames As Object)
        ' A prior value that is not empty is dropped; the ReDim below replaces the variable in
        ' either case.
        If Not ReportDatabaseUtilities.ISEmpty(CStr(objTableNames)) Then
            objTableNames = Nothing
        End If

        Dim i As Integer
        Try
            ' The result is sized to the same upper bound as the ID array, so each name lines up
            ' with its ID.
            ReDim objTableNames(UBound(objPrimaryReportIDs))

            For i = 0 To UBound(objPrimaryReportIDs)
                ' Only the first element of GetTableName's result is kept for each ID.
                objTableNames(i) = GetTableName(CStr(objPrimaryReportIDs(i)))(0)
            Next i
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same pattern as FillTableNames, but each slot receives the whole field array
    ''' that GetAllFields returns for that ID, called with -1 as its second argument.
    ''' </summary>
    Private Sub FillAllFields(ByVal objPrimaryReportIDs As Object, ByRef objDefaultFields As Object)
        If Not ReportDatabaseUtilities.ISEmpty(CStr(objDefaultFields)) Then
            objDefaultFields = Nothing
        End If

        Dim i As Integer
        Try
            ' The output array has one slot per primary report ID, with matching indexes. A
            ' failure partway is passed on to the caller, which stores nothing.
            ReDim objDefaultFields(UBound(objPrimaryReportIDs))

            ' An ID array with upper bound -1 makes this loop run zero times.
            For i = 0 To UBound(objPrimaryReportIDs)
                objDefaultFields(i) = GetAllFields(CStr(objPrimaryReportIDs(i)), -1)
            Next i
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Items 1, 2, 3, 5, 6, 8 and 14 are parameterised, and the other listed items are not. An ID
    ''' in neither list leaves bolRetValue at its default, so the result is False.
    ''' </summary>
    Public Function IsParameterisedBRItem(ByVal strReportID As String) As Boolean
        Dim bolRetValue As Boolean
        Try
            Select Case strReportID
                Case "BRGroupReportItem1", "BRGroupReportItem2", "BRGroupReportItem3", _
                "BRGroupReportItem5", "BRGroupReportItem6", "BRGroupReportItem8", "BRGroupReportItem14"
                    bolRetValue = True
                Case "BRGroupReportItem4", "BRGroupReportItem7", "BRGroupReportItem9", "BRGroupReportItem10", "BRGroupReportItem11", "BRGroupReportItem12", "BRGroupReportItem13", "BRGroupReportItem15", "BRGroupReportItem16"
                    bolRetValue = False
            End Select
            IsParameterisedBRItem = bolRetValue
        Catch ex As Exception
            ' After logging, the function returns False, because its return value is assigned only
            ' after the Select completes.
            ReportDatabaseUtilities.WriteToLog(LogLevels.lvlError, ex.Message(), LogSourceName, "IsParameterisedBRItem")
        End Try
    End Function

    ''' <summary>
    ''' Only BRGroupReportItem14 needs a container selection; every other ID, including unknown
    ''' ones, gives False. Item 14 is also in the parameterised list.
    ''' </summary>
    Public Function IsContainerSelectionBRItem(ByVal strReportID As String) As Boolean
        Dim bolRetValue As Boolean
        Try
            Select Case strReportID
                Case "BRGroupReportItem14"
                    bolRetValue = True
                Case Else
                    bolRetValue = False
            End Select
            IsContainerSelectionBRItem = bolRetValue
        Catch ex As Exception
            ReportDatabaseUtilities.WriteToLog(LogLevels.lvlError, ex.Message(), LogSourceName, "IsContainerSelectionBRItem")
        End Try
    End Function

    ''' <summary>
    ''' Sets ParameterInfo only for items whose IsParameterized is true, and chooses the lookup by
    ''' ReportItemParameterType: 1 reads the From and To dates, 2 reads N, and 3 reads Container
    ''' Name. Any other type, or a missing value, leaves ParameterInfo as it was.
    ''' </summary>
    Private Sub ApplyParameterInfo(ByRef objBRItem As BuiltinReportItem)
        Dim dtTmp As Date
        Dim varParamValue As Object = Nothing
        Dim strReportID As String
        Dim strValue1 As String
        Dim intParamType As Short
        If Not IsNothing(objBRItem) Then
            If objBRItem.IsParameterized Then
                strReportID = objBRItem.ReportID
                Select Case objBRItem.ReportItemParameterType
                    Case 1 'Date
                        'From Date param string
                        ReportDatabaseUtilities.GetBRItemParamValueFromDB(BuildAppFilePath("ARKADBRRpt.ark"), strReportID, "From", intParamType, varParamValue)
                        ' Without a From value, the To value is never read and no info is set.
                        If Not IsNothing(varParamValue) Then
                            dtTmp = ReportDatabaseUtilities.ConvertANSIDateStringToDate(CStr(varParamValue))
                            ' The Date is turned into text by VB's implicit conversion, so its
                            ' shape follows the current culture's date settings.
                            strValue1 = "From" & Space(1) & dtTmp
                            'To date param string
                            ReportDatabaseUtilities.GetBRItemParamValueFromDB(BuildAppFilePath("ARKADBRRpt.ark"), strReportID, "To", intParamType, varParamValue)
                            If Not IsNothing(varParamValue) Then
                                dtTmp = ReportDatabaseUtilities.ConvertANSIDateStringToDate(CStr(varParamValue))
                                ' When the To value is missing, the From part is kept alone,
                                ' giving "(From <date>)".
                                strValue1 = strValue1 & Space(1) & "To" & Space(1) & dtTmp
                            End If
                            'Set the parameter info in the BR item object.
                            If Not ReportDatabaseUtilities.ISEmpty(strValue1) Then
                                objBRItem.ParameterInfo = "(" & strValue1 & ")"
                            End If
                        End If
                    Case 2 'N
                        'Fetch the value for parameter N from the database.
                        ReportDatabaseUtilities.GetBRItemParamValueFromDB(BuildAppFilePath("ARKADBRRpt.ark"), strReportID, "N", intParamType, varParamValue)
                        If Not IsNothing(varParamValue) Then
                            ' A stored value of 5, for example, gives ParameterInfo "(N = 5)".
                            strValue1 = "N = " & varParamValue
                            objBRItem.ParameterInfo = "(" & strValue1 & ")"
                        End If
                    Case 3 'Container Name
                        'Fetch the value for parameter ContainerName from the database.
                        ReportDatabaseUtilities.GetBRItemParamValueFromDB(BuildAppFilePath("ARKADBRRpt.ark"), strReportID, "Container Name", intParamType, varParamValue)
                        If Not IsNothing(varParamValue) Then
                            ' A stored value that is empty is reported as Not Specified; any other
                            ' name is passed through Quotes.
                            If Not ReportDatabaseUtilities.ISEmpty(CStr(varParamValue)) Then
                                strValue1 = "Container Name = " & ReportDatabaseUtilities.Quotes(varParamValue)
                            Else
                                strValue1 = "Container Name = Not Specified"
                            End If
                            objBRItem.ParameterInfo = "(" & strValue1 & ")"
                        End If
                End Select
            End If
        End If
    End Sub

#Region "Helper FUnctions"
    ''' <summary>
    ''' Returns a new array of fixed header captions for the given report ID, or Nothing for an ID
    ''' not listed. Every list opens with Object Name, Object GUID and Object SID, and all but item
    ''' 3 then add the fully qualified domain name. Item 14 has the longest list, with ten captions.
    ''' </summary>
    Private ReadOnly Property GetColumnHeaders(ByVal strReportID As Object) As Object
        Get
            ' strReportID is typed Object, so each Case compares it late bound against the string.
            Select Case strReportID
                'Group Reports
                Case "BRGroupReportItem1"
                    GetColumnHeaders = New Object() {"Object Name", "Object GUID", "Object SID", _
                    "Fully qualified domain name of object", _
                    "Object class", "Created"}
                Case "BRGroupReportItem2"
                    GetColumnHeaders = New Object() {"Object Name", "Object GUID", "Object SID", _
                    "Fully qualified domain name of object", _
                    "Object class", "Modified"}
                Case "BRGroupReportItem3"
                    ' Item 3 has no domain name column; it ends with Created, Deleted and Last
                    ' known parent instead.
                    GetColumnHeaders = New Object() {"Object Name", "Object GUID", "Object SID", _
                    "Created", "Deleted", "Last known parent"}
                Case "BRGroupReportItem4"
                    GetColumnHeaders = New Object() {"Object Name", "Object GUID", "Object SID", _
                    "Fully qualified domain name of object", _
                    "Member FQDN", "Members", "Sub-group members"}
                Case "BRGroupReportItem5"
                    GetColumnHeaders = New Object() {"Object Name", "Object GUID", "Object SID", _
                    "Fully qualified domain name of object", _
                    "Member FQDN", "Members", "Sub-group members"}
                Case "BRGroupReportItem6"
                    GetColumnHeaders = New Object() {"Object Name", "Object GUID", "Object SID", _
                    "Fully qualified domain name of object", _
                    "Member FQDN", "Members", "Sub-group members"}
                Case "BRGroupReportItem7"
                    GetColumnHeaders = New Object() {"Object Name", "Object GUID", "Object SID", _
                    "Fully qualified domain name of object", _
                    "Member Of", "Membership Group FQDN"}
                Case "BRGroupReportItem8"
                    GetColumnHeaders = New Object() {"Object Name", "Object GUID", "Object SID", _
                    "Fully qualified domain name of object", _
                    "Member Of", "Membership Group FQDN"}
                Case "BRGroupReportItem9"
                    GetColumnHeaders = New Object() {"Object Name", "Object GUID", "Object SID", _
                    "Fully qualified domain name of object", _
                    "Group Scope", "Group Type"}
                Case "BRGroupReportItem10"
                    GetColumnHeaders = New Object() {"Object Name", "Object GUID", "Object SID", _
                    "Fully qualified domain name of object", _
                    "Group Scope", "Group Type"}
                Case "BRGroupReportItem11"
                    GetColumnHeaders = New Object() {"Object Name", "Object GUID", "Object SID", _
                    "Fully qualified domain name of object", _
                    "Group Scope", "Group Type"}
                Case "BRGroupReportItem12"
                    GetColumnHeaders = New Object() {"Object Name", "Object GUID", "Object SID", _
                    "Fully qualified domain name of object", _
                    "Group Scope", "Group Type"}
                Case "BRGroupReportItem13"
                    GetColumnHeaders = New Object() {"Object Name", "Object GUID", "Object SID", _
                    "Fully qualified domain name of object", _
                    "Group Scope", "Group Type"}
                Case "BRGroupReportItem14"
                    ' Item 14 is the only list with descriptive group attributes such as
                    ' Description, E-mail and Notes.
                    GetColumnHeaders = New Object() {"Object Name", "Object GUID", "Object SID", _
                    "Fully qualified domain name of object", _
                    "Group Name (pre-Windows 2000)", "Description", "E-mail", "Group Scope", "Group Type", "Notes"}
                Case "BRGroupReportItem15"
                    GetColumnHeaders = New Object() {"Object Name", "Object GUID", "Object SID", _
                    "Fully qualified domain name of object", _
                    "Member FQDN", "Members"}
                Case "BRGroupReportItem16"
                    GetColumnHeaders = New Object() {"Object Name", "Object GUID", "Object SID", _
                    "Fully qualified domain name of object", _
                    "Member FQDN", "Members"}

            End Select
        End Get
    End Property

#End Region 'Helper Functions

End Class
