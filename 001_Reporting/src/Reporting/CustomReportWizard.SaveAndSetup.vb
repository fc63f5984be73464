' Holds the part of the custom report wizard form that saves a report header row, runs the form's
' load, activate and close events, and keeps the step captions in sync. It also fills the object
' tree, replays a saved report's fields into the selected list, and collects the selected fields
' and their data types. Load resets the shared state flags and sets CurrentStep to 0, then hands
' control to OnNextClick; UpdateActionLabel and UpdateDescription read CurrentStep to pick their
' text. Several handlers route into OnAddFieldClick and OnRemoveFieldClick so that keyboard, mouse
' and replayed selections all go through the same add and remove logic.
#Region "Imports"

Imports EVRENOManager60
Imports EVRENOManager60.Support
Imports EVRENOManager60.Support.Common

#End Region ''Imports


Namespace Reporting

Partial Friend Class CustomReportWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when both the trimmed report name and the trimmed object name are
    ''' non-blank and the new row's Update completes. Any existing row with the same [Custom Report
    ''' Name] is deleted first, so saving under an existing name replaces that report's header row.
    ''' For example, a name of "   " trims to empty and the function returns False without touching
    ''' the database.
    ''' </summary>
    Public Function SaveCustomReport(ByVal strReportName As String, _
                                     ByVal strReportDesc As String, _
                                     ByVal strADObjectName As String, _
                                     ByVal strVersion As String, _
                                     ByVal strDatabaseName As String, _
                                     Optional ByVal ReportType As ReportConstants.CustomReportSource = ReportConstants.CustomReportSource.CustomReportUserDefined _
                                     ) As Boolean

        ' Any runtime error jumps to ErrHere, which logs it, forces the result to False and
        ' resumes at ExitHere so the connection and recordset are still released.
        On Error GoTo ErrHere

        Dim oCon As Object = Nothing
        Dim oRs As Object = Nothing

        ''By default failure
        SaveCustomReport = False

        ' Both tests are evaluated because And does not short-circuit; neither has side effects,
        ' so only the combined result matters.
        If Not String.IsNullOrEmpty(Trim(strReportName)) And Not String.IsNullOrEmpty(Trim(strADObjectName)) Then

            ''Delete the report if it already exists in the database
            ReportFunctions.Zap("[tblCustomReportMain]", _
                                strDatabaseName, _
                                "[Custom Report Name] = " & ReportFunctions.Quotes(strReportName) _
                                )

            If ReportFunctions.OpenConnection(oCon, strDatabaseName) Then

                ' The WHERE 1=2 filter returns no rows but still exposes the table's columns, so
                ' the recordset can be used just to AddNew without reading existing reports.
                If ReportFunctions.OpenRecordSet(oRs, "SELECT * FROM [tblCustomReportMain] WHERE 1=2", oCon, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) Then

                    oRs.AddNew()
                    oRs("Custom Report Name") = strReportName
                    oRs("Description") = strReportDesc
                    oRs("Object Name") = strADObjectName
                    ' ReportType defaults to the user-defined source when the caller omits it.
                    oRs("Custom Report Type") = ReportType
                    oRs("Version") = strVersion
                    oRs("Obsolete") = False
                    oRs.Update()

                    ' The result becomes True only after Update returns; an error raised by Update
                    ' goes to ErrHere and the result stays False.
                    SaveCustomReport = True

                    ReportFunctions.CloseRecordset(oRs, True)

                End If

                ReportFunctions.CloseConnection(oCon)

            End If

        End If

' Reached both after normal flow and after an error, so the Nothing checks let a failure partway
' through still close whatever was opened.
ExitHere:

        If oRs IsNot Nothing Then
            ReportFunctions.CloseRecordset(oRs, True)
        End If

        If oCon IsNot Nothing Then
            ReportFunctions.CloseConnection(oCon)
        End If

        Exit Function

ErrHere:
        SaveCustomReport = False
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "SaveCustomReport", "")
        Resume ExitHere

    End Function

    ''' <summary>
    ''' DefaultButton2 makes No the default answer, so pressing Enter on the prompt keeps the wizard
    ''' open.
    ''' </summary>
    Private Sub ConfirmClose(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click

        If MsgBox("Are you sure you want to close the Custom Reports Wizard?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "EVRENO") = MsgBoxResult.No Then Exit Sub

        Me.Close()

    End Sub

    ''' <summary>
    ''' Refreshes the form only while _isEditMode is False, then sets it True, so later activations
    ''' skip the refresh until something clears the flag again; Load clears it before the first
    ''' activation.
    ''' </summary>
    Private Sub HandleActivated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
        Handles Me.Activated

        If Not _isEditMode Then

            Me.Refresh()

            _isEditMode = True

        End If

    End Sub

    ''' <summary>
    ''' Resets every state flag, configures captions and image lists, loads edit-mode values, and
    ''' finally starts the step sequence through the Next handler.
    ''' </summary>
    Private Sub InitializeWizard(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim oBit As Bitmap
        Dim strObjectName As String = String.Empty

        oBit = Picture1.Image
        Me.Icon = ReportFunctions.IconFromBitmap(oBit)
        Picture1.BackColor = fraBanner.BackColor
        txtCustomReportName.MaxLength = 50
        txtCustomReportDesc.MaxLength = 200
        _connectionSettings = New ReportDefinition()
        _isInitialized = False
        _isDirty = False
        _isEditMode = False
        _fieldsReady = False
        _isBusy = False
        _criteriaPending = False
        _isDynamicLoaded = False
        _criteriaDirty = False
        _criteriaLoaded = False
        _isConnected = False
        _reportFieldsText = String.Empty
        LastStep = 4
        CurrentStep = 0
        ' Strips the surrounding brackets: "[Object Name]" has length 13, so Mid from position 2
        ' for 11 characters yields "Object Name".
        _mandatoryFieldName = Mid("[Object Name]", 2, Len("[Object Name]") - 2)

        cmdNext.Text = "&Next>"
        cmdBack.Text = "<&Back"
        cmdBack.Visible = True
        cmdClose.Text = "C&lose"
        tvwADObjects.ImageList = My.Forms.MainForm.img16by16
        tvwAvailableFields.ImageList = My.Forms.MainForm.img16by16
        tvwAllAttributes.ImageList = My.Forms.MainForm.img16by16
        cmdRemoveField.ImageList = My.Forms.MainForm.img16by16
        _isEditMode = False
        LastStep = 4
        ' CurrentStep is still 0 here, so the label reads "Step 0 of 4", and the two update calls
        ' below match none of their step branches and leave their labels unchanged.
        lblInfo.Text = "Step " & CurrentStep & " of " & LastStep

        'Move the step status to the right a little
        lblAction.Left = lblInfo.Left + lblInfo.Width + 1

        UpdateActionLabel()

        ''Set the description at Step
        UpdateDescription()

        ''Set Form Caption
        Me.Text = "Custom Reports Wizard"

        ' In edit mode the object tree is disabled and the name is read-only, because the name is
        ' the key that SaveCustomReport deletes and reinserts by.
        If _editMode = WizardEditModeEnum.ModeEdit Then

            tvwADObjects.Enabled = False
            txtCustomReportName.ReadOnly = True
            txtCustomReportName.Text = CustomReportName
            txtCustomReportDesc.Text = CustomReportDescription
            Me.Text = Me.Text & " - " & txtCustomReportName.Text

            ' When the lookup succeeds, the name returned through strObjectName becomes the
            ' connection settings' filter criteria name.
            _isDynamicLoaded = ReportFunctions.GetReportCriteriaInfo(String.Empty, Trim(txtCustomReportName.Text), 2, strObjectName)

            If _isDynamicLoaded Then _connectionSettings.FilterCriteriaName = strObjectName

        End If

        _isEditMode = False

        ''Set default attributes for Available Fields list view
        InitAvailableFieldsList(lvwAvailableFields, "Available Fields")

        ''Set default attributes for Selected Fields list view
        InitAvailableFieldsList(lvwSelectedFields, "Selected Fields")

        ' Called directly so the wizard leaves the step-0 state through the same handler the Next
        ' button uses.
        OnNextClick(cmdNext, New EventArgs())

    End Sub

    ''' <summary>
    ''' Sets the help text for steps 1 to 4; any other CurrentStep value leaves the label as it was.
    ''' Steps 1 and 4 differ between create and edit modes, read from the WizardMode property.
    ''' </summary>
    Private Sub UpdateDescription()

        If CurrentStep = 1 Then

            If Me.WizardMode = WizardEditModeEnum.ModeCreate Then

                lblDescription.Text = "Select the object for which you want to create a custom report."

            Else

                lblDescription.Text = "You cannot modify the object associated with the custom" & _
                                      " report during edit operation." & vbNewLine & "Click Next to proceed."

            End If

        ElseIf CurrentStep = 2 Then

            lblDescription.Text = "Select the desired fields from the list of fields. The fields " & _
                                  "that are categorized as tabs in Active Directory are listed " & _
                                  "under 'General'. 'All' category lists all attributes that are" & _
                                  " defined for the corresponding object in Active Directory schema."

        ElseIf CurrentStep = 3 Then

            lblDescription.Text = "You may specify a criteria for the report to filter data. Click Edit Criteria" & _
                                  " to specify a criteria."

        ElseIf CurrentStep = 4 Then

            If Me.WizardMode = WizardEditModeEnum.ModeCreate Then

                lblDescription.Text = SaveReportHint

            Else

                lblDescription.Text = "You cannot modify the custom report name during edit operation." & _
                " However, you can modify the description."

            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes the step title shown just right of lblInfo, which is why the literal titles start
    ''' with a colon; steps outside 1 to 4 leave it unchanged.
    ''' </summary>
    Private Sub UpdateActionLabel()

        If CurrentStep = 1 Then

            lblAction.Text = ": Object Selection"

        ElseIf CurrentStep = 2 Then

            lblAction.Text = ": Field Selection"

        ElseIf CurrentStep = 3 Then

            lblAction.Text = ReportCriteriaTitle

        ElseIf CurrentStep = 4 Then

            lblAction.Text = SaveReportTitle

        End If

    End Sub

    ''' <summary>
    ''' The ByRef parameter shadows the form's tree field of the same name, so the tree passed in is
    ''' the one cleared and filled. Each node's key is the lower-cased class name from
    ''' GetProgIDClassNameForTab, its text is the name as returned, and its image and selected-image
    ''' keys are the lower-cased name. On error the failure is logged and any nodes added before it
    ''' remain.
    ''' </summary>
    Private Sub LoadADObjectsToTree(ByRef tvwADObjects As Windows.Forms.TreeView)

        On Error GoTo ErrHere

        Dim i As Int16
        Dim objADObj As Object
        Dim strObjectName As String
        Dim strObjectNames As Object

        If tvwADObjects IsNot Nothing Then

            tvwADObjects.Nodes.Clear()

            objADObj = New ADObjectInfoBase()
            strObjectNames = Nothing
            strObjectNames = objADObj.GetActiveDirectoryObjectNames(ReportConstants.ReportListFilter.ListForObjectBasedCustomReports)

            ' When no object names come back, the tree is left empty after the Clear above.
            If Not IsNothing(strObjectNames) Then

                For i = 0 To UBound(strObjectNames)

                    strObjectName = ReportFunctions.GetProgIDClassNameForTab(strObjectNames(i))

                    tvwADObjects.Nodes.Add(LCase(strObjectName), strObjectNames(i), LCase(strObjectNames(i)), LCase(strObjectNames(i)))

                Next i

            End If

        End If

ExitHere:
        objADObj = Nothing
        strObjectNames = Nothing

        Exit Sub

ErrHere:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmNewCustomReportWizard", "LoadADObjectsToTree", "")
        Resume ExitHere

    End Sub

    ''' <summary>
    ''' Empties and releases both collections and drops the connection settings when the form
    ''' closes.
    ''' </summary>
    Private Sub OnFormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ClearCollection(_fieldCollections)

        ClearCollection(_attributesInformation)

        _connectionSettings = Nothing

    End Sub

    ''' <summary>
    ''' Removes index 1 until the Collection is empty, since VB Collections are 1-based, then sets
    ''' the caller's variable to Nothing through ByRef. A Nothing collection is skipped.
    ''' </summary>
    Private Sub ClearCollection(ByRef oCol As Collection)

        If oCol Is Nothing Then
            GoTo ExitHere
        End If

        While (oCol.Count > 0)
            oCol.Remove(1)
        End While

        oCol = Nothing

ExitHere:

        Exit Sub

    End Sub

    ''' <summary>
    ''' Forwards to the Add button handler only when the available list has items, so an empty list
    ''' does nothing.
    ''' </summary>
    Private Sub AddFieldIfAvailable(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        If lvwAvailableFields.Items.Count > 0 Then
            OnAddFieldClick(cmdAddField, New EventArgs())
        End If

    End Sub

    ''' <summary>
    ''' A double-click on the selected list removes through the Remove button handler, but only when
    ''' the list has items.
    ''' </summary>
    Private Sub RemoveFieldIfSelected(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvwSelectedFields.DoubleClick

        If lvwSelectedFields.Items.Count > 0 Then
            OnRemoveFieldClick(cmdRemoveField, New EventArgs())
        End If

    End Sub

    ''' <summary>
    ''' The case-insensitive comparison with _reportFieldsText means re-selecting the object already
    ''' chosen leaves _isDirty and the stored names untouched; only a different object updates them.
    ''' </summary>
    Private Sub OnObjectNodeSelected(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwADObjects.AfterSelect

        Dim oTN As TreeNode = eventArgs.Node

        If LCase(_reportFieldsText) <> LCase(oTN.Name) Then
            ''This ensures we run this code, only the first time a node is selected
            _selectedObjectKey = oTN.Name
            _adObjectDisplayName = oTN.Text
            _reportFieldsText = oTN.Name
            _objectClassName = ReportFunctions.GetProgIDClassNameForTab(oTN.Text)
            mstrADObjectClassName = _objectClassName

            _isDirty = True

        End If

    End Sub

    ''' <summary>
    ''' Accepts letters (Keys.A to Keys.Z are 65 to 90, and adding 32 gives lowercase 97 to 122),
    ''' digits 48 to 57, "(", ")", "-", "_", space and backspace. Any other key is replaced with
    ''' Chr(0) and marked handled, so for example a period (46) never reaches the box.
    ''' </summary>
    Private Sub FilterKeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtCustomReportName.KeyPress

        Dim bValidKey As Boolean
        Dim iKeyAscii As Int16 = Asc(eventArgs.KeyChar)

        If (iKeyAscii >= Keys.A And iKeyAscii <= Keys.Z) Then bValidKey = True
        If (iKeyAscii >= Keys.A + 32 And iKeyAscii <= Keys.Z + 32) Then bValidKey = True
        If (iKeyAscii >= Keys.D0 And iKeyAscii <= Keys.D9) Then bValidKey = True

        If (iKeyAscii = 40 Or iKeyAscii = 41 Or iKeyAscii = 45 Or iKeyAscii = 95 Or iKeyAscii = 32 Or iKeyAscii = Keys.Back) Then bValidKey = True

        If Not (bValidKey) Then iKeyAscii = 0

        eventArgs.KeyChar = Chr(iKeyAscii)

        If iKeyAscii = 0 Then eventArgs.Handled = True

    End Sub

    ''' <summary>
    ''' Looks the item up by its lower-cased key; On Error Resume Next turns a failed lookup into
    ''' False rather than an exception.
    ''' </summary>
    Private Function ItemExists(ByRef lvwTheListView As Object, ByVal strSearchKey As String) As Boolean

        On Error Resume Next

        ''RetVal if True searchkey is in the listview collection
        Dim RetVal As Boolean = False
        Dim lvwListItem As ListViewItem

        Err.Clear()
        lvwListItem = lvwTheListView.Items.Item(LCase(strSearchKey))

        If Not IsNothing(lvwListItem) Then RetVal = True

        ItemExists = RetVal

        Err.Clear()

    End Function

    ''' <summary>
    ''' strObjectName is matched against [Custom Report Name] while strReportName is passed to
    ''' OpenConnection, and each saved field is replayed by selecting its tree node and calling the
    ''' Add handler. Rows come back ordered by [Sno], so the selected list is rebuilt in the saved
    ''' order.
    ''' </summary>
    Private Sub LoadReportFields(ByVal strObjectName As String, _
                                 ByVal strReportName As String)

        On Error Resume Next

        Dim rsFields As Object = Nothing
        Dim objConn As Object = Nothing
        Dim strFieldName As String
        Dim strTabName As String = ""

        If Not String.IsNullOrEmpty(Trim(strObjectName)) And _
            Not String.IsNullOrEmpty(strReportName) Then

            ''Get Field Name List
            If ReportFunctions.OpenConnection(objConn, strReportName) Then

                If ReportFunctions.OpenRecordSet(rsFields, _
                                 "SELECT [Custom Report Name], " & _
                                 "[Tab Name], " & _
                                 "[Field Name] " & _
                                 "FROM [tblCustomReportDetails] WHERE " & _
                                 "[Custom Report Name] = " & ReportFunctions.Quotes(strObjectName) & _
                                 " ORDER BY [Sno]", _
                                 objConn, _
                                 ReportConstants.CursorType.adOpenForwardOnly, _
                                 ReportConstants.LockType.adLockReadOnly, _
                                 ReportConstants.CursorLocation.adUseServer, _
                                 True _
                                ) Then

                    ' Err is cleared at the top of each row so one failed lookup does not suppress
                    ' the rows after it.
                    While Not rsFields.EOF
                        Err.Clear()
                        ' The tab node is searched for only when the tab name changes; its key is
                        ' "tab-" plus the lower-cased tab name.
                        If strTabName <> rsFields("Tab Name").Value Then
                            strTabName = rsFields("Tab Name").Value
                            tvwAvailableFields.SelectedNode = tvwAvailableFields.Nodes.Find("tab-" & LCase(strTabName), True)(0)
                        End If
                        ' If the tab lookup failed, this row is skipped; later rows of that tab
                        ' also fail their direct lookup below and are skipped as well.
                        If Err.Number = 0 Then
                            strFieldName = LCase(rsFields("Field Name").Value)
                            Err.Clear()
                            ' Field nodes are keyed by the lower-cased field name under their tab
                            ' node, and only a node that is found gets added.
                            tvwAvailableFields.SelectedNode = tvwAvailableFields.Nodes("tab-" & LCase(strTabName)).Nodes(strFieldName)
                            If Err.Number = 0 Then
                                OnAddFieldClick(cmdAddField, New EventArgs())
                            End If
                        End If
                        rsFields.MoveNext()
                    End While

                    ReportFunctions.CloseRecordset(rsFields, True)

                End If

                ReportFunctions.CloseConnection(objConn)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Fills two parallel arrays sized to the selected list, so index i in both describes item i;
    ''' three selected items give indices 0 to 2. An empty list leaves arrSelectedFields as Nothing
    ''' and arrFieldsDataType unchanged.
    ''' </summary>
    Private Sub GetSelectedFieldList(ByRef arrSelectedFields As Object, _
                                     ByRef arrFieldsDataType As Object _
                                    )

        On Error GoTo ErrHere

        ''Returns a list of attributes selected in the SelectedFields Listview

        If Not IsNothing(arrSelectedFields) Then
            arrSelectedFields = Nothing
        End If

        If lvwSelectedFields.Items.Count > 0 Then
            arrSelectedFields = New Object((lvwSelectedFields.Items.Count - 1)) {}
            arrFieldsDataType = New Object(UBound(arrSelectedFields)) {}
            Dim oAttributeInfo As AttributeInfo
            Dim strDisplayName As String

            For intCounter As Integer = 0 To lvwSelectedFields.Items.Count - 1
                oAttributeInfo = TryCast(lvwSelectedFields.Items(intCounter).Tag, AttributeInfo)
                ' Items whose Tag is not an AttributeInfo fall back to their own text and have no
                ' data type.
                If oAttributeInfo Is Nothing Then
                    arrSelectedFields(intCounter) = lvwSelectedFields.Items(intCounter).Text
                    arrFieldsDataType(intCounter) = Nothing
                Else
                    strDisplayName = AttributeInfo.GetDisplayName(oAttributeInfo)
                    ' The display name is preferred; an empty one falls back to the item text, and
                    ' the data type comes from the attribute's Syntax.
                    arrSelectedFields(intCounter) = _
                        IIf(Not String.IsNullOrEmpty(strDisplayName), strDisplayName, lvwSelectedFields.Items(intCounter).Text)
                    arrFieldsDataType(intCounter) = oAttributeInfo.Syntax
                End If
            Next
        End If

ExitHere:

        Exit Sub

ErrHere:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmNewCustomReportWizard", "GetSelectedFieldList", "")
        Resume ExitHere

    End Sub

    ''' <summary>
    ''' Copies the optional values onto the given ReportDefinition; omitted arguments store Nothing.
    ''' Any error jumps straight to ExitHere without logging, leaving the properties after the
    ''' failing one as they were.
    ''' </summary>
    Private Sub PopulateCriteria(ByRef colAttributeCollection As ReportDefinition, _
                                 Optional ByVal bChangesPendingInCurrentTab As Object = Nothing, _
                                 Optional ByVal arrReportCriteria As Object = Nothing, _
                                 Optional ByVal strSelectedFilterName As Object = Nothing, _
                                 Optional ByVal arrAttributesInfo As Object = Nothing, _
                                 Optional ByVal arrFieldDataTypeInfo As Object = Nothing, _
                                 Optional ByVal objID As Object = Nothing, _
                                 Optional ByVal objRep As Object = Nothing, _
                                 Optional ByVal objReportType As Object = Nothing _
                                 )

        On Error GoTo ExitHere

        If Not colAttributeCollection Is Nothing Then

            colAttributeCollection.IsDirty = bChangesPendingInCurrentTab
            colAttributeCollection.ReportCriteria = arrReportCriteria
            If Not IsNothing(arrReportCriteria) Then arrReportCriteria = Nothing

            colAttributeCollection.FilterCriteriaName = strSelectedFilterName

            colAttributeCollection.FieldList = arrAttributesInfo
            If Not IsNothing(arrAttributesInfo) Then arrAttributesInfo = Nothing

            colAttributeCollection.FieldDataTypeList = arrFieldDataTypeInfo
            If Not IsNothing(arrFieldDataTypeInfo) Then arrFieldDataTypeInfo = Nothing

            colAttributeCollection.ReportID = objID
            colAttributeCollection.ReportDisplayName = objRep
            colAttributeCollection.ReportType = objReportType

        End If

ExitHere:

        Exit Sub

    End Sub

    ''' <summary>
    ''' Writes each element on its own line with a trailing newline after the last; Nothing leaves
    ''' the box blank.
    ''' </summary>
    Private Sub ShowReportCriteria(ByRef arrReportCriteria As Object)

        ''Subroutine to display the report criteria in the
        ''txtReportCriteria textbox.

        Dim iCounter As Int32

        txtReportCriteria.Text = String.Empty

        If Not IsNothing(arrReportCriteria) Then

            For iCounter = 0 To UBound(arrReportCriteria)
                txtReportCriteria.Text = txtReportCriteria.Text & arrReportCriteria(iCounter) & vbNewLine
            Next

        End If

    End Sub

    ''' <summary>
    ''' Shared by both field trees: Add is enabled only for child nodes, while top-level category
    ''' nodes, which have no parent, disable it.
    ''' </summary>
    Private Sub UpdateAddButtonState(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwAvailableFields.AfterSelect, tvwAllAttributes.AfterSelect

        Dim tvwcurrentTreeView As TreeView

        tvwcurrentTreeView = eventSender

        If Not (tvwcurrentTreeView.SelectedNode.Parent Is Nothing) Then
            cmdAddField.Enabled = True
        Else
            cmdAddField.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Applies the same child-only rule as the Add button state, and also guards against no
    ''' selection before adding.
    ''' </summary>
    Private Sub OnTreeDoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tvwAvailableFields.DoubleClick, tvwAllAttributes.DoubleClick

        Dim tvwcurrentTreeView As TreeView

        tvwcurrentTreeView = eventSender

        If Not (tvwcurrentTreeView.SelectedNode Is Nothing) AndAlso _
            Not (tvwcurrentTreeView.SelectedNode.Parent Is Nothing) Then
            OnAddFieldClick(cmdAddField, New EventArgs())
        End If

    End Sub

    ''' <summary>
    ''' A child named with _placeholderNodeKey marks a node whose attributes have not been loaded
    ''' yet, so the first expansion fills it and later expansions skip the fill. Any exception is
    ''' shown in a message box instead of propagating.
    ''' </summary>
    Private Sub HandleTreeNodeSelect(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwAllAttributes.AfterExpand

        Try

            If String.Compare(eventArgs.Node.FirstNode.Name, _placeholderNodeKey) = 0 Then
                FillDcNodeWithAttributes(eventArgs.Node)
            End If

        Catch ex As Exception

            MsgBox(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Runs only on a single right-click and sets four flags according to what was clicked. Empty
    ''' space sets loaded, saving and name-valid True and fields-valid False. A node showing
    ''' _connectedImageKey is selected and sets loaded True, name-valid False, and then saving or
    ''' fields-valid from its connection details. Any other node clears all four.
    ''' </summary>
    Private Sub HandleAttributeMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwAllAttributes.MouseDown

        Dim objConnectionDetails As ConnectionDetails

        Try

            If (eventArgs.Clicks = 1 AndAlso eventArgs.Button = Windows.Forms.MouseButtons.Right) Then

                ''Get the Node at relevant click location
                _lastSelectedNode = tvwAllAttributes.GetNodeAt(eventArgs.X, eventArgs.Y)

                If _lastSelectedNode Is Nothing Then

                    _isAttributesLoaded = True
                    _isFieldsValid = False
                    _isSaving = True
                    _isNameValid = True

                ElseIf (String.Compare(_lastSelectedNode.ImageKey, _connectedImageKey) = 0) Then

                    _isAttributesLoaded = True
                    _isNameValid = False

                    ''Bind the node's connection details to objConnectionDetails
                    objConnectionDetails = _lastSelectedNode.Tag

                    tvwAllAttributes.SelectedNode = _lastSelectedNode
                    ''We must also check whether the current Tabposition
                    ''has an ActiveDirectory profile saved or not.
                    With objConnectionDetails

                        ' Any one of connected, profile saved or ConnectAs is enough to set
                        ' _isSaving True and _isFieldsValid False; only when all three are False
                        ' are the two flags reversed.
                        If .IsConnected _
                            OrElse .IsProfileSaved _
                            OrElse .ConnectAs Then

                            _isSaving = True
                            _isFieldsValid = False

                        Else

                            _isSaving = False
                            _isFieldsValid = True

                        End If

                    End With

                Else

                    _isAttributesLoaded = False
                    _isNameValid = False
                    _isFieldsValid = False
                    _isSaving = False

                End If

            End If

        Catch ex As Exception

            MsgBox(ex.Message)
            Exit Sub

        End Try

    End Sub

End Class
End Namespace
