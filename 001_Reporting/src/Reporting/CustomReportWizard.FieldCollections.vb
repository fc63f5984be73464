' Builds and saves the field selection for a custom report from two keyed Collections. The tab
' collection is keyed by lowercase "object-tab" and holds a TableSelectionInfo whose Fields array
' lists that tab's fields. The field collection is keyed by lowercase field name alone and holds
' an ObjectSelectionInfo recording the tab, tab ID and table the field was chosen from. Tabs must
' be registered before their available fields can be listed or their neighbours looked up.
' SaveCustomReportDetails then turns the selected ListView items and the field entries into rows
' in the custom report database.
Imports System.ComponentModel
Imports vb = Microsoft.VisualBasic
Imports EVRENOManager60.Support
Imports System.Data.OleDb
Imports System.DirectoryServices
Imports EVRENOManager60
Imports System.Management
Imports System.Management.Automation
Imports System.Collections.ObjectModel
Namespace Reporting
Partial Friend Class CustomReportWizard
    Inherits Form

    Private _fieldsInfo As Collection

    ''' <summary>
    ''' Refills lvwAvailableFields from the tab's registered Fields array, so AddTabInfoToCollection
    ''' must have stored that object/tab pair first. Each field is added with its lowercase name as
    ''' the item key and its original spelling as text. A field is left out only when colFields
    ''' holds it under the same tab, compared ignoring case. Failures of the guards below are only
    ''' written to the log.
    ''' </summary>
    Private Sub LoadAvailableFieldsForTab(ByVal strTabName As String, ByVal strADObjectName As String, ByRef colTabInfo As Collection, ByRef colFields As Collection)
        On Error Resume Next

        Dim iLoopIndex As Int16

        Call lvwAvailableFields.Items.Clear()

        If (Not colTabInfo Is Nothing) Then
            If (Not String.IsNullOrEmpty(Trim(strADObjectName)) And (Not String.IsNullOrEmpty(Trim(strTabName)))) Then


                Dim strKey As String
                Dim objTabInfo As TableSelectionInfo
                Dim varFields As Object
                Dim strFieldNameLCase As String
                Dim objFieldInfo As ObjectSelectionInfo

                ' Same lowercase "object-tab" key that AddTabInfoToCollection stores under. The
                ' parts are trimmed the same way, so padded names find the entry.
                strKey = LCase(strADObjectName.Trim & "-" & strTabName.Trim)

                ' Err is cleared right before the lookup because Collection.Item raises an error
                ' for a missing key, so Err.Number after the call is the only found/not-found
                ' signal.
                Err.Clear()
                objTabInfo = colTabInfo.Item(strKey)
                If (Err.Number = 0) Then
                    varFields = objTabInfo.Fields

                    If (Not IsNothing(varFields)) Then
                        For iLoopIndex = 0 To UBound(varFields)

                            ' With no selections yet, every field is offered and the per-field
                            ' lookup is skipped.
                            If colFields.Count = 0 Then
                                Call lvwAvailableFields.Items.Add(LCase(varFields(iLoopIndex)), varFields(iLoopIndex), "")
                            Else
                                strFieldNameLCase = LCase(varFields(iLoopIndex))

                                Err.Clear()
                                objFieldInfo = colFields.Item(strFieldNameLCase)
                                If (Err.Number <> 0) Then
                                    'add the item in the list view
                                    Call lvwAvailableFields.Items.Add(LCase(varFields(iLoopIndex)), varFields(iLoopIndex), "")
                                Else
                                    ' Selections are keyed by field name alone, so a name chosen
                                    ' on another tab is still listed here. For example,
                                    ' "Description" selected on a General tab still appears when a
                                    ' different tab is loaded.
                                    If (LCase(objFieldInfo.TabName) <> LCase(strTabName)) Then
                                        Call lvwAvailableFields.Items.Add(LCase(varFields(iLoopIndex)), varFields(iLoopIndex), "")
                                    End If
                                End If
                            End If

                        Next
                    Else
                        Call StartupHelpers.WriteToLog(0, "varfields is empty", "frmNewCustomReportWizard", "LoadAvailableFieldsForTab", "")
                    End If
                Else
                    Call StartupHelpers.WriteToLog(Err.Number, Err.Description & " : data - " & strKey, "frmNewCustomReportWizard", "LoadAvailableFieldsForTab", "")
                End If
            Else
                Call StartupHelpers.WriteToLog(0, "either tabname or object name is empty", "frmNewCustomReportWizard", "LoadAvailableFieldsForTab", "")
            End If
        Else
            Call StartupHelpers.WriteToLog(0, "colTabInfo is nothing", "frmNewCustomReportWizard", "LoadAvailableFieldsForTab", "")
        End If

        ' The first item is selected when nothing has focus. If the list ended up empty, Items(0)
        ' fails and On Error Resume Next skips that line.
        Err.Clear()
        If (lvwAvailableFields.FocusedItem Is Nothing) Then
            lvwAvailableFields.Items(0).Selected = True
        End If

        ' SetFieldButtons(False) runs on every path, including when nothing was loaded.
        Call Me.SetFieldButtons(False)

    End Sub


    ''' <summary>
    ''' Registers a tab's field array once per object/tab pair. If the key is already present the
    ''' call does nothing, so later lookups see the first Fields array registered for that pair.
    ''' Names are stored as passed, untrimmed, while the key uses the trimmed lowercase parts; for
    ''' example " User " and "General" give the key "user-general".
    ''' </summary>
    Private Sub AddTabInfoToCollection(ByRef colTabInfo As Collection, ByRef varFields As Object, ByVal strADObjectName As String, ByVal strTabName As String, ByVal strTabID As String, ByVal strTableName As String)

        On Error Resume Next

        Dim objTabInfo As TableSelectionInfo

        If (Not colTabInfo Is Nothing) Then
            If (Not String.IsNullOrEmpty(Trim(strADObjectName)) And (Not String.IsNullOrEmpty(Trim(strTabName)))) Then

                Dim strKey As String

                strKey = LCase(strADObjectName.Trim & "-" & strTabName.Trim)

                Err.Clear()
                objTabInfo = colTabInfo.Item(strKey)
                ' A new entry is created only when the lookup raised an error, that is, when the
                ' key is missing.
                If (Err.Number <> 0) Then
                    objTabInfo = New TableSelectionInfo
                    objTabInfo.ADObjectName = strADObjectName
                    objTabInfo.TabName = strTabName
                    objTabInfo.TabID = strTabID
                    ' Fields is stored as the passed object. The lookup methods index it from 0 to
                    ' UBound, so it is expected to be a zero-based array.
                    objTabInfo.Fields = varFields
                    objTabInfo.TableName = strTableName

                    Call colTabInfo.Add(objTabInfo, strKey)

                End If

            End If
        End If

        objTabInfo = Nothing

        Exit Sub

ErrHandler:
        Call StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmNewCustomReportWizard", "AddTabInfoToCollection", "")
    End Sub

    ''' <summary>
    ''' Records a selected field keyed by its lowercase name only, so at most one entry per name can
    ''' exist, whatever its tab. Returns True when a new entry was added. When an entry with the
    ''' same tab already exists it returns False and leaves that entry unchanged. Only the object
    ''' and tab names are checked for blanks, not the field name.
    ''' </summary>
    Private Function AddFieldInfoToCollection(ByRef colFieldsInfo As Collection, ByVal strFieldName As String, ByVal strADObjectName As String, ByVal strTabName As String, ByVal strTabID As String, ByVal strTableName As String) As Boolean

        On Error Resume Next

        Dim bIsRecordAdded As Boolean = False
        Dim objFieldInfo As ObjectSelectionInfo

        If (Not colFieldsInfo Is Nothing) Then
            If (Not String.IsNullOrEmpty(Trim(strADObjectName)) And (Not String.IsNullOrEmpty(Trim(strTabName)))) Then
                Dim strKey As String

                strKey = LCase(strFieldName)

                Err.Clear()
                objFieldInfo = colFieldsInfo.Item(strKey)
                If (Err.Number <> 0) Then
                    objFieldInfo = New ObjectSelectionInfo
                    objFieldInfo.FieldName = strFieldName
                    objFieldInfo.ADObjectName = strADObjectName
                    objFieldInfo.TabName = strTabName
                    objFieldInfo.TabID = strTabID
                    objFieldInfo.TableName = strTableName
                    Call colFieldsInfo.Add(objFieldInfo, strKey)
                    bIsRecordAdded = True
                    Err.Clear()
                Else
                    ' A different tab builds a new entry and Adds it under the same key.
                    ' Collection.Add raises an error for a key already in use, and the result is
                    ' taken from Err after that call.
                    If (LCase(objFieldInfo.TabName) <> LCase(strTabName)) Then
                        objFieldInfo = New ObjectSelectionInfo
                        objFieldInfo.FieldName = strFieldName
                        objFieldInfo.ADObjectName = strADObjectName
                        objFieldInfo.TabName = strTabName
                        objFieldInfo.TabID = strTabID
                        objFieldInfo.TableName = strTableName
                        Err.Clear()
                        Call colFieldsInfo.Add(objFieldInfo, strKey)
                        bIsRecordAdded = (Err.Number = 0)
                    End If
                End If

            End If
        End If

        objFieldInfo = Nothing

        Return bIsRecordAdded
    End Function

    ''' <summary>
    ''' Finds strFieldName in the tab's Fields array and reports its neighbours through ByRef
    ''' arguments. Example: with Fields {"Name","Mail","Title"}, "MAIL" returns True, previous
    ''' "Name", position 1 and next "Title". For "Name" the previous name stays empty, and for
    ''' "Title" the next name stays empty. varFieldsArray receives the tab's array whenever the tab
    ''' is found, even if the field is not.
    ''' </summary>
    Public Function LookupTabInfoCollectionAndGetAdjacentFields(ByRef colTabsInfo As Collection, ByVal strADObjectName As String, ByVal strTabName As String, ByVal strFieldName As String, ByRef strPreviousFieldName As String, ByRef strNextFieldName As String, ByRef iZeroBasedFieldPositionInFieldsArray As Int16, ByRef varFieldsArray As Object) As Boolean

        On Error Resume Next

        Dim bFieldFound As Boolean = False

        ' Outputs are reset first, so callers see empty names and position -1 whenever the
        ' function returns False.
        strPreviousFieldName = String.Empty
        strNextFieldName = String.Empty
        iZeroBasedFieldPositionInFieldsArray = -1

        Dim iPrevLoopIndex As Int16 = -1

        ' The And operators do not short-circuit, so every condition is evaluated. Trim of a
        ' Nothing string yields an empty string here.
        If (Not colTabsInfo Is Nothing) And _
            (Not String.IsNullOrEmpty(Trim(strADObjectName))) And _
            (Not String.IsNullOrEmpty(Trim(strTabName))) And _
            (Not String.IsNullOrEmpty(Trim(strFieldName))) Then
            Dim iLoopIndex As Int16
            Dim strKey As String
            Dim objTabInfo As TableSelectionInfo

            strKey = LCase(strADObjectName.Trim & "-" & strTabName.Trim)

            Err.Clear()
            objTabInfo = colTabsInfo.Item(strKey)

            If (Err.Number = 0) Then
                varFieldsArray = objTabInfo.Fields

                If (Not IsNothing(varFieldsArray)) Then

                    For iLoopIndex = 0 To UBound(varFieldsArray)
                        If LCase(varFieldsArray(iLoopIndex)) <> LCase(strFieldName) Then
                            ' Because the loop exits at the first match, iPrevLoopIndex ends as
                            ' the index just before it, or -1 when the match is at index 0.
                            iPrevLoopIndex = iLoopIndex
                        Else
                            bFieldFound = True
                            Exit For
                        End If
                    Next

                    If (bFieldFound) Then

                        If Not iPrevLoopIndex < 0 Then
                            strPreviousFieldName = varFieldsArray(iPrevLoopIndex)
                        End If

                        iZeroBasedFieldPositionInFieldsArray = iLoopIndex

                        ' This steps past the match, and the next name is read only if that index
                        ' is still within UBound.
                        iLoopIndex = iLoopIndex + 1

                        If Not (iLoopIndex > UBound(varFieldsArray)) Then
                            strNextFieldName = varFieldsArray(iLoopIndex)
                        End If

                    End If

                End If
            End If

        End If

        Return bFieldFound

    End Function

    ''' <summary>
    ''' Returns True only when the field name is in colFieldsInfo and its stored TabName equals
    ''' strTabName, both compared ignoring case. The same name stored under another tab gives False.
    ''' </summary>
    Public Function IsFieldExistsInCollection(ByRef colFieldsInfo As Collection, ByVal strFieldName As String, ByVal strTabName As String) As Boolean

        On Error Resume Next

        Dim bFieldFound As Boolean = False


        If (Not colFieldsInfo Is Nothing) Then
            If (Not String.IsNullOrEmpty(Trim(strFieldName))) And (Not String.IsNullOrEmpty(Trim(strTabName))) Then

                Dim objFieldInfo As ObjectSelectionInfo

                Err.Clear()
                objFieldInfo = colFieldsInfo.Item(LCase(strFieldName))
                If (Err.Number = 0) Then
                    If (LCase(objFieldInfo.TabName) = (LCase(strTabName))) Then
                        bFieldFound = True
                    End If
                End If
            End If
        End If

        Return bFieldFound

    End Function

    ''' <summary>
    ''' Replaces a report's saved definition in the EVRENOCustom.src database. It writes one
    ''' tblCustomReportDetails row per selected list item and one tblCustomReportFieldsList row
    ''' holding a comma-separated column list. When colDynamicReports is given, it also writes one
    ''' tblCustomReportDynamicAttributesInfo row per attribute. Returns True only when the
    ''' fields-list row, and any dynamic attribute rows, were written.
    ''' </summary>
    Public Function SaveCustomReportDetails(ByVal strReportName As String, ByVal strADObjectName As String, ByRef objSelectedFieldsList As ListView, ByRef colFieldsInfo As Collection, Optional ByVal colDynamicReports As List(Of EVRENOManager60.Support.AttributeInfo) = Nothing) As Boolean

        On Error GoTo ErrHandler

        Dim bIsSaved As Boolean
        Dim i As Int16
        Dim iAttributeIndex As Integer
        Dim objConn As Object = Nothing
        Dim objRS As Object = Nothing

        Dim strFieldName As String
        Dim objFieldInfo As ObjectSelectionInfo

        Dim varFieldsList As String = String.Empty
        Dim strFieldNames As String = String.Empty

        Dim tableName As String = String.Empty

        bIsSaved = False

        If (Not colFieldsInfo Is Nothing) And (Not objSelectedFieldsList Is Nothing) Then
            If (Not String.IsNullOrEmpty(Trim(strReportName))) And (Not String.IsNullOrEmpty(Trim(strADObjectName))) Then

                ' Existing rows for this report name are deleted from all three tables before the
                ' connection opens. A failure after this point therefore leaves the report with no
                ' saved rows rather than its earlier ones.
                Call ReportFunctions.Zap("[tblCustomReportDetails]", Common.CurrentPath("EVRENOCustom.src"), "[Custom Report Name] = " & ReportFunctions.Quotes(strReportName))
                Call ReportFunctions.Zap("[tblCustomReportFieldsList]", Common.CurrentPath("EVRENOCustom.src"), "[Custom Report Name] = " & ReportFunctions.Quotes(strReportName))
                Call ReportFunctions.Zap("[tblCustomReportDynamicAttributesInfo]", Common.CurrentPath("EVRENOCustom.src"), "[Custom Report Name] = " & ReportFunctions.Quotes(strReportName))

                If (ReportFunctions.OpenConnection(objConn, Common.CurrentPath("EVRENOCustom.src"))) Then

                    ' WHERE 1=2 matches no rows, giving an empty updatable recordset used only to
                    ' append new rows.
                    If (ReportFunctions.OpenRecordSet(objRS, "SELECT * FROM [tblCustomReportDetails] WHERE 1=2", objConn, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True)) Then

                        For i = 0 To CShort(objSelectedFieldsList.Items.Count - 1)


                            ' List item text is lowercased to match the keys from
                            ' AddFieldInfoToCollection. Items with no entry are skipped, but Sno
                            ' still uses the list position i, so the numbering can have gaps.
                            strFieldName = LCase(objSelectedFieldsList.Items(i).Text)

                            ' Resume Next covers only the lookup. A found entry restores
                            ' ErrHandler, so errors while writing abort the save.
                            On Error Resume Next
                            Err.Clear()
                            objFieldInfo = colFieldsInfo.Item(strFieldName)
                            If (Err.Number = 0) Then
                                On Error GoTo ErrHandler

                                objRS.AddNew()
                                objRS("Custom Report Name") = strReportName
                                objRS("Object Name") = strADObjectName

                                objRS("Tab Name") = objFieldInfo.TabName
                                objRS("Tab ID") = objFieldInfo.TabID
                                objRS("Tab Table Name") = objFieldInfo.TableName
                                objRS("Field Name") = objFieldInfo.FieldName
                                objRS("Sno") = i
                                objRS.Update()

                                ' The first field written decides the table whose DomainName,
                                ' HostName and, except for Starter GPOs, fully qualified domain
                                ' name columns open the list. Example: fields Name and Mail from
                                ' table T give "T.[DomainName], T.[HostName], T.[Fully qualified
                                ' domain name of object], T.[Name], T.[Mail]".
                                If (String.IsNullOrEmpty(tableName)) Then

                                    tableName = objFieldInfo.TableName
                                    strFieldNames = tableName & ".[DomainName]"
                                    ' IIf puts a comma only before entries after the first.
                                    varFieldsList = varFieldsList & IIf(String.IsNullOrEmpty(varFieldsList), strFieldNames, ", " & strFieldNames)

                                    strFieldNames = tableName & ".[HostName]"
                                    varFieldsList = varFieldsList & IIf(String.IsNullOrEmpty(varFieldsList), strFieldNames, ", " & strFieldNames)

                                    If _adObjectDisplayName <> "Starter GPOs" Then
                                        strFieldNames = tableName & ".[Fully qualified domain name of object]"
                                        varFieldsList = varFieldsList & IIf(String.IsNullOrEmpty(varFieldsList), strFieldNames, ", " & strFieldNames)
                                    End If

                                End If


                                ' The fully qualified domain name field is never appended on its
                                ' own, since the prefix above already holds it. For Starter GPOs
                                ' it is therefore left out entirely.
                                If ("[" & objFieldInfo.FieldName & "]" <> "[Fully qualified domain name of object]") Then
                                    strFieldNames = objFieldInfo.TableName & ".[" & objFieldInfo.FieldName & "]"
                                    varFieldsList = varFieldsList & IIf(String.IsNullOrEmpty(varFieldsList), strFieldNames, ", " & strFieldNames)
                                End If

                            End If

                        Next
                        On Error GoTo ErrHandler

                        Call ReportFunctions.CloseRecordset(objRS, True)

                        ' Assigning to the function name only serves as a flag checked below; the
                        ' value actually returned is bIsSaved.
                        SaveCustomReportDetails = True

                    End If

                    If (SaveCustomReportDetails) Then
                        If (ReportFunctions.OpenRecordSet(objRS, "SELECT * FROM [tblCustomReportFieldsList] WHERE 1=2", objConn, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True)) Then

                            objRS.AddNew()
                            objRS("Custom Report Name") = strReportName
                            objRS("Object Name") = strADObjectName
                            objRS("Fields-list") = varFieldsList
                            objRS.Update()

                            bIsSaved = True

                            Call ReportFunctions.CloseRecordset(objRS, True)

                        End If
                    End If


                    ' The fields-list result is kept so the dynamic attribute block can reset
                    ' bIsSaved and restore it only after all its rows are written.
                    Dim bIsFieldsListSaved As Boolean = bIsSaved
                    If Not colDynamicReports Is Nothing Then
                        bIsSaved = False
                        If (ReportFunctions.OpenRecordSet(objRS, "Select * from [tblCustomReportDynamicAttributesInfo] Where 1=2", objConn, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True)) Then
                            ' An empty list still opens the recordset but writes no rows, and
                            ' still counts as success.
                            For iAttributeIndex = 0 To colDynamicReports.Count - 1
                                objRS.AddNew()
                                objRS("Custom Report Name") = strReportName
                                objRS("Object Name") = strADObjectName
                                objRS("Attribute LDAP Name") = colDynamicReports(iAttributeIndex).LDAPName
                                objRS("Attribute Common Name") = colDynamicReports(iAttributeIndex).CommonName
                                objRS("Priority") = colDynamicReports(iAttributeIndex).Priority
                                objRS("IsInGlobalCatalog") = colDynamicReports(iAttributeIndex).IsInGlobalCatalog
                                objRS("IsSingleValued") = colDynamicReports(iAttributeIndex).IsSingleValued
                                objRS("Syntax") = colDynamicReports(iAttributeIndex).Syntax

                                objRS.Update()

                            Next

                            Call ReportFunctions.CloseRecordset(objRS, True)
                            bIsSaved = bIsFieldsListSaved

                        End If
                    Else
                        ' With no dynamic attributes, the result is whether the fields-list row
                        ' was written.
                        bIsSaved = bIsFieldsListSaved
                    End If
                    Call ReportFunctions.CloseConnection(objConn)

                End If

            End If
        End If

' Final cleanup, reached when execution falls through from the main body, and from ErrHandler
' after an error.
L0:
        If Not objRS Is Nothing Then
            Call ReportFunctions.CloseRecordset(objRS, True)
        End If
        If Not objConn Is Nothing Then
            Call ReportFunctions.CloseConnection(objConn)
        End If

        Return bIsSaved

ErrHandler:
        ' Any error under ErrHandler makes the result False. Resume L0 then runs the cleanup and
        ' returns.
        bIsSaved = False
        Call StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "SaveCustomReportDetails", "")
        Resume L0
    End Function

End Class
End Namespace
