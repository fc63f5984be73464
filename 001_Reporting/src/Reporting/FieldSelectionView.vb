' Builds a wizard step in which the user moves report fields from a tree of available fields,
' grouped by tab under the chosen object, into an ordered list of selected fields.
' LoadAvailableFields fills the tree and stores each tab's full field array in tabInfoCollection
' under the lowercased key "object-tab". Adding a field moves its node into the list and records
' an ObjectSelectionInfo in selectedFieldsCollection under its lowercased name. Removing a field
' puts the node back near its original place, using the tab's array to find that place. Validate
' snapshots the list into varColTwos, Save copies the state into the shared ReportSettings2
' controller, and in edit mode the saved query's fields are replayed through the same add handler.
Imports EVRENOManager60.Support.Common

Namespace Reporting
Friend Class FieldSelectionView
    Implements Pelvera.Windows.Application.UI.IWizardViewTransition

#Region "Variables Section"
    ' Variables
    Private Const THIS_FILE_NAME As String = "FieldSelection"

    ''' <summary>
    ''' Zero-based Object array holding the texts of the selected list items, in list order. It is
    ''' rebuilt from lvwSelectedFields by SetSelectedFieldList and GetSelectedFieldList, and it is
    ''' Nothing when the list is empty.
    ''' </summary>
    Private varColTwos As Object = Nothing
    ''' <summary>
    ''' Receives FieldList and FieldDataTypeList only when Validate succeeds in preparing data types
    ''' for the current selection.
    ''' </summary>
    Private reportDef As ReportDefinition = New ReportDefinition()
    Private strLoadedObjectName As String
    ''' <summary>
    ''' Holds one TableSelectionInfo per tab, keyed by LCase(object &amp; "-" &amp; tab). Add and
    ''' remove use it to find a tab's TabID, TableName and complete ordered Fields array.
    ''' </summary>
    Private tabInfoCollection As Collection
    ''' <summary>
    ''' Holds one ObjectSelectionInfo per selected field, keyed by the lowercased field name. This
    ''' is the same string as the tree node key and as the list item Name, which is how removal
    ''' finds an entry again.
    ''' </summary>
    Private selectedFieldsCollection As Collection
    Private objectDisplayName As String
    ''' <summary>
    ''' Class name returned by GetProgIDClassNameForTab for the controller's object. It is the
    ''' object part of every tabInfoCollection key, and the add handler falls back to "QuickReports"
    ''' when it is empty.
    ''' </summary>
    Private strADObjectName As String

    Dim blnSysStart As Boolean
    Dim fieldList() As String
    Private _wizMode As WizardEditModeEnum
    Private varCustomQueryName As String = String.Empty

#End Region

    ''' <summary>
    ''' Controller shared with the other wizard steps. This view reads the object, edit mode and
    ''' query name from it, and Save writes the selection back to it.
    ''' </summary>
    Private dc As ReportSettings2

    Friend Sub New(ByVal stepName As String, ByVal controller As ReportSettings2)
        MyBase.New(stepName)
        dc = controller
        ' InitializeComponent must run before InitializeListView because lvwSelectedFields is
        ' created there.
        Me.InitializeComponent()
        Call InitializeListView(lvwSelectedFields, "Selected Fields")
    End Sub

    Public ReadOnly Property SupportsCancel() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsFinish() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
        Get
            ' Back is offered only when the navigator reports a previous view name.
            Return (Navigator.PreviousViewName <> String.Empty)
        End Get
    End Property

    Public ReadOnly Property SupportsNext() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
        Get
            ' Next is offered only when the navigator reports a next view name.
            Return (Navigator.NextViewName <> String.Empty)
        End Get
    End Property

    Public ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
        Get
            ' Returning False lets the user go back without passing Validate, so an incomplete
            ' selection does not block backward navigation.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Looks up a list item by its key, which is the lowercased field name, rather than by its
    ''' display text. Any lookup error is swallowed, so the result is simply False.
    ''' </summary>
    Private Function FieldExistsInList(ByRef lvwList As Object, ByVal strFieldName As String) As Boolean
        On Error Resume Next
        Dim blnFound As Boolean, ItmX As System.Windows.Forms.ListViewItem

        blnFound = False
        Err.Clear()
        ' The string indexer of a ListView item collection matches item Names; AddFieldToListView
        ' is given the tree node Name, which is the lowercased field text.
        ItmX = lvwList.Items.Item(LCase(strFieldName))
        If (Not (IsNothing(ItmX))) Then
            blnFound = True
        End If
        FieldExistsInList = blnFound
        Err.Clear()
    End Function

    ''' <summary>
    ''' Passes only when at least one field is selected and the list contains the key "object name".
    ''' It refreshes varColTwos from the list before checking.
    ''' </summary>
    Public Overrides Function Validate() As Boolean
        Dim ret As Boolean
        Dim fieldDataTypelist As Object = Nothing
        Try
            If Me.lvwSelectedFields.Items.Count <> 0 Then
                ' Snapshots the current list order into varColTwos so that reportDef and a later
                ' Save see what is on screen now.
                GetSelectedFieldList(Me.varColTwos)
                If Not FieldExistsInList(Me.lvwSelectedFields, "Object Name") Then
                    MsgBox(ReportFunctions.Quotes("Object Name") & " is a mandatory field. Please select " & ReportFunctions.Quotes("Object Name") & " field from any of the reports you selected.", MsgBoxStyle.Exclamation, "EVRENO")
                    If AvailableFieldsTree.Enabled = True Then AvailableFieldsTree.Focus()
                    ' ret is still False at this point, so a missing mandatory field fails
                    ' validation after the message box.
                    Return ret
                End If
                If Not IsNothing(Me.varColTwos) Then
                    ' reportDef is updated only when data types could be prepared; otherwise it
                    ' keeps the previous values while Validate still returns True.
                    If ReportFunctions.PrepareFieldDataTypeList(Me.varColTwos, fieldDataTypelist, Nothing) Then
                        reportDef.FieldDataTypeList = fieldDataTypelist
                        reportDef.FieldList = Me.varColTwos
                    End If
                End If
                ret = True
            Else
                ' No fields selected
                Me.ShowBalloonTip("Select atleast one field name", Me.AvailableFieldsTree, "EVRENO", System.Windows.Forms.ToolTipIcon.Warning)
                Me.ShowBalloonTip("Select atleast one field name", Me.AvailableFieldsTree, "EVRENO", System.Windows.Forms.ToolTipIcon.Warning)
                ret = False
            End If
        Catch ex As System.Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, THIS_FILE_NAME, "Validate", "")
            ' On an unexpected exception the result falls back to the base class's validation
            ' after the error is logged.
            ret = MyBase.Validate()
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Pushes the object name, display name, field collection, field-name array and the list
    ''' control itself into the controller, so later steps read the selection from dc.
    ''' </summary>
    Public Overrides Sub Save()
        Try
            dc.ObjectName = Me.strADObjectName
            dc.ObjectDisplayName = Me.objectDisplayName
            dc.SelectedFieldList = Me.selectedFieldsCollection
            dc.SelectedFields = Me.varColTwos
            dc.lvwSelectedFields = Me.lvwSelectedFields
        Catch ex As System.Exception
            Pelvera.Windows.Application.Logging.ErrorLog.ActiveErrorLogWriter.WriteToLog(THIS_FILE_NAME, "Save", ex.Message)
        Finally
            ' Runs even if copying to dc threw, so the step is always marked dirty and the base
            ' save always happens.
            IsDirty = True
            MyBase.Save()
        End Try
    End Sub

    Public Overrides Sub Activate()
        MyBase.Activate()
        ' Reloads only when the controller reports that a different object was chosen, which
        ' discards the previous selection. Otherwise re-entering the step keeps the user's picks.
        If dc.IsSelectedObjectChanged Then
            Me.lvwSelectedFields.Items.Clear()
            LoadAvailableFields()
        End If
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' First load of the tree; later reloads come only from Activate.
        LoadAvailableFields()
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
        MyBase.OnLeave(e)
        ' Leaving the control saves, so the controller is updated even when the user moves away
        ' without Next or Finish.
        Save()
    End Sub

    ''' <summary>
    ''' Records a field as selected and returns True when a new entry was created. It returns False
    ''' when the collection is Nothing, when the object or tab name is blank, or when the key
    ''' already exists for the same tab (compared without regard to case).
    ''' </summary>
    Private Function AddFieldToCollection(ByRef colFields As Collection, ByVal strFieldName As String, ByVal strObjectName As String, ByVal strTabName As String, ByVal strTabID As String, ByVal strTableName As String) As Boolean
        On Error Resume Next
        Dim blnFieldAdded As Boolean, objField As ObjectSelectionInfo, strKey As String
        blnFieldAdded = False
        If (Not (colFields Is Nothing)) Then
            If (Not String.IsNullOrEmpty(Trim(strObjectName)) And Not String.IsNullOrEmpty(Trim(strTabName))) Then
                strKey = LCase(strFieldName)
                Err.Clear()
                ' Under On Error Resume Next, a missing key shows up as a non-zero Err.Number
                ' instead of an exception; that is the signal to create a new entry.
                objField = colFields.Item(strKey)
                If (Not Err.Number = 0) Then
                    objField = New ObjectSelectionInfo()
                    'initialise new customfield object
                    objField.FieldName = strFieldName
                    objField.ADObjectName = strObjectName
                    objField.TabName = strTabName
                    objField.TabID = strTabID
                    objField.TableName = strTableName
                    'store customfield object to collection
                    colFields.Add(objField, strKey)
                    blnFieldAdded = True
                    Err.Clear()
                Else
                    'if field already exists in the collection
                    'then check if previous instance relates to this tab
                    'if so, then don't add it again
                    'but if not, then add it since we need to add
                    'multiple instances as we have multiple query paths
                    'to show fields from related tabs on multiple tabs
                    If (LCase(objField.TabName) <> LCase(strTabName)) Then
                        objField = New ObjectSelectionInfo()
                        'initialise new customfield object
                        objField.FieldName = strFieldName
                        objField.ADObjectName = strObjectName
                        objField.TabName = strTabName
                        objField.TabID = strTabID
                        objField.TableName = strTableName
                        'store customfield object to collection
                        colFields.Add(objField, strKey)
                        blnFieldAdded = True
                    End If
                End If
            End If
        End If
        objField = Nothing
        AddFieldToCollection = blnFieldAdded
    End Function

    ''' <summary>
    ''' Moves the selected field node from the tree into the selected list. It acts only when the
    ''' selected node has a parent, so clicking a tab node does nothing.
    ''' </summary>
    Private Sub cmdAddField_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddFieldButton.Click
        On Error Resume Next

        If ((Not (Me.AvailableFieldsTree.SelectedNode Is Nothing)) And (Not (Me.AvailableFieldsTree.SelectedNode.Parent Is Nothing))) Then
            'check existing field selected
            Err.Clear()
            'if field already exists in the lvwSelectedFields listview then
            'just notify the user that the field is already present,
            'otherwise add the field
            Dim itmX As System.Windows.Forms.ListViewItem = Me.lvwSelectedFields.Items.Item(LCase(Me.AvailableFieldsTree.SelectedNode.Text))
            If (IsNothing(itmX)) Then
                'lookup database object
                If (String.IsNullOrEmpty(Me.strADObjectName)) Then
                    ' Matches the object name that LoadReportsForADObject stores for the
                    ' object-less "General" tab, so the key "quickreports-general" can be found.
                    Me.strADObjectName = "QuickReports"
                End If
                Dim iSno As Short
                Dim tabInfo As TableSelectionInfo
                Dim strTabID As String
                Dim strCollectionKey As String
                ' The key is built the same way AddTabInfoToCollection builds it. For example,
                ' object "User" and tab "Contact" give "user-contact".
                strCollectionKey = LCase(Me.strADObjectName & "-" & Me.AvailableFieldsTree.SelectedNode.Parent.Text.Trim)
                Err.Clear()
                tabInfo = Me.tabInfoCollection.Item(strCollectionKey)
                If (Err.Number = 0) Then
                    'lookup tab id
                    Dim strTableName As String
                    strTabID = tabInfo.TabID
                    strTableName = tabInfo.TableName
                    'push field to lvwSelectedFields list and store definition in collection
                    If (AddFieldToCollection(Me.selectedFieldsCollection, AvailableFieldsTree.SelectedNode.Text, Me.strADObjectName, Me.AvailableFieldsTree.SelectedNode.Parent.Text, _
                              strTabID, strTableName)) Then
                        'Add to listview and 'load results
                        iSno = Me.AvailableFieldsTree.Nodes.Count
                        ' The list item is keyed by the node Name, which is the lowercased field,
                        ' and is appended at position Items.Count, the end of the list.
                        ReportFunctions.AddFieldToListView(Me.lvwSelectedFields, Me.AvailableFieldsTree.SelectedNode.Name, Me.AvailableFieldsTree.SelectedNode.Text, Me.lvwSelectedFields.Items.Count, "", "")
                        'Select the added item in the lvwSelectedFields
                        Me.lvwSelectedFields.Items.Item(Me.lvwSelectedFields.Items.Count - 1).Selected = True
                        'remove node from treeview
                        Me.AvailableFieldsTree.SelectedNode.Remove()
                    Else
                        StartupHelpers.WriteToLog(0, "Unable to add field: " & Me.AvailableFieldsTree.SelectedNode.Text, "frmNewCustomReportWizard", "cmdAddField_Click", "")
                    End If
                Else
                    StartupHelpers.WriteToLog(Err.Number, Err.Description & ": " & strCollectionKey & " not found in collection.", "frmNewCustomReportWizard", "cmdAddField_Click", "")
                End If
            Else
                MsgBox("The " & ReportFunctions.Quotes(Me.AvailableFieldsTree.SelectedNode.Text) & " field already exists in 'Selected Fields' list.", MsgBoxStyle.Exclamation, "EVRENO")
                If Me.AvailableFieldsTree.Enabled = True Then Me.AvailableFieldsTree.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the selected list field back into its tab in the tree, at a position worked out from
    ''' the tab's full field array, then removes it from the collection and the list and reselects a
    ''' neighbouring list item.
    ''' </summary>
    Private Sub cmdRemoveFields_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RemoveFieldsButton.Click
        On Error Resume Next
        Dim iLoop As Short, iNewNodeIndex As Short, iRemovedFieldListViewPosZBO As Short, iFieldPosition As Short, strFieldName As String, objField As ObjectSelectionInfo, strPreviousFieldName As String, strNextFieldName As String, varFieldsArray As Object, fieldNode As System.Windows.Forms.TreeNode

        strPreviousFieldName = String.Empty
        strNextFieldName = String.Empty

        If (Not (Me.lvwSelectedFields.Items.Count = 0) And Me.lvwSelectedFields.SelectedItems.Count > 0) Then
            'check existing field selected
            strFieldName = LCase(Me.lvwSelectedFields.SelectedItems.Item(0).Text)
            Err.Clear()
            ' The list text lowercased equals the collection key, which yields the tab the field
            ' was added from.
            objField = Me.selectedFieldsCollection.Item(strFieldName)
            If (Err.Number = 0) Then
                Dim strTabName As String
                strTabName = objField.TabName.Trim()
                Err.Clear()
                'check to Open the treenode that is related to selected listview item
                'check to see if the first selected field's parent is the required node
                If Not (LCase(Me.AvailableFieldsTree.SelectedNode.Parent.Name) = "tab-" & LCase(strTabName)) Then
                    'select the selected fields parent node
                    Me.AvailableFieldsTree.SelectedNode = Me.AvailableFieldsTree.Nodes.Find("tab-" & LCase(strTabName), True)(0)
                End If

                ' Gets the field's zero-based position in its tab's array and the names of its
                ' neighbours there. For fields [A,B,C,D] and field C, this gives previous B, next
                ' D and position 2.
                If LookupTabInfoCollectionAndGetAdjacentFields(Me.tabInfoCollection, Me.strADObjectName, strTabName, Me.lvwSelectedFields.SelectedItems(0).Text, strPreviousFieldName, strNextFieldName, iFieldPosition, varFieldsArray) Then
                    'check if treenode position is obtained correctly
                    iNewNodeIndex = 0
                    Err.Clear()
                    If (Not String.IsNullOrEmpty(strPreviousFieldName)) Then
                        ' If the previous field is still in the tree, the removed field goes right
                        ' after it. For tree [A,B,D], B is at index 1, so the insert index becomes
                        ' 1 + 1 = 2, which gives [A,B,C,D].
                        iNewNodeIndex = Me.AvailableFieldsTree.Nodes.Find("tab-" & LCase(strTabName), True)(0).Nodes.Item(LCase(strPreviousFieldName).Trim).Index
                    End If

                    ' Index 0 is treated as "not found yet", so the next-field rule is also tried
                    ' when the previous field sits at index 0.
                    If (iNewNodeIndex = 0) Then
                        If (Not String.IsNullOrEmpty(strNextFieldName)) Then
                            iNewNodeIndex = Me.AvailableFieldsTree.Nodes.Find("tab-" & LCase(strTabName), True)(0).Nodes.Item(LCase(strNextFieldName)).Index
                            If (iNewNodeIndex >= 0) Then
                                ' Subtracting one here cancels the +1 applied at insert time, so
                                ' the field lands just before the next field. For tree [A,D], D at
                                ' index 1 gives 0, and the insert at 1 gives [A,C,D].
                                iNewNodeIndex = iNewNodeIndex - 1
                            End If
                        End If
                    End If

                    If (iNewNodeIndex <= 0) Then
                        'Loop back... treenode not found so far
                        If (iFieldPosition >= 0) Then
                            ' When neither neighbour is in the tree, this scans earlier fields
                            ' from the array backwards and uses the first one still present as the
                            ' anchor.
                            For iLoop = iFieldPosition - 1 To 0 Step -1
                                Err.Clear()
                                fieldNode = Me.AvailableFieldsTree.Nodes.Find("tab-" & LCase(strTabName), True)(0).Nodes.Item(LCase(varFieldsArray(iLoop)).Trim)
                                If (Not fieldNode Is Nothing) Then
                                    iNewNodeIndex = fieldNode.Index
                                    Exit For 'It exists
                                End If
                            Next
                        End If
                    End If

                    'add removed field from listview to treeview
                    Me.AddFieldToTreeView(Me.AvailableFieldsTree, Me.lvwSelectedFields.SelectedItems.Item(0).Name, Me.lvwSelectedFields.SelectedItems.Item(0).Text, (iNewNodeIndex + 1), strTabName)
                    'remove the field region from lvwSelectedFields listivew and its definition from collection
                    iRemovedFieldListViewPosZBO = Me.lvwSelectedFields.SelectedItems.Item(0).Index
                    Me.selectedFieldsCollection.Remove(Me.lvwSelectedFields.SelectedItems.Item(0).Name)
                    Me.lvwSelectedFields.Items.RemoveAt(iRemovedFieldListViewPosZBO)
                    If Me.lvwSelectedFields.Items.Count <> 0 Then
                        'Select appropriate field and ensure that item is visible
                        If Me.lvwSelectedFields.Items.Count >= 1 And (iRemovedFieldListViewPosZBO - 1) >= 0 And iRemovedFieldListViewPosZBO <= Me.lvwSelectedFields.Items.Count Then
                            Me.lvwSelectedFields.Items.Item(iRemovedFieldListViewPosZBO - 1).Selected = True
                            Me.lvwSelectedFields.SelectedItems.Item(0).EnsureVisible()
                        Else
                            Me.lvwSelectedFields.Items.Item(iRemovedFieldListViewPosZBO).Selected = True
                            Me.lvwSelectedFields.SelectedItems.Item(0).EnsureVisible()
                        End If
                    End If
                End If
            End If
        End If
        If Not IsNothing(varFieldsArray) Then varFieldsArray = Nothing
        fieldNode = Nothing
    End Sub

    ''' <summary>
    ''' Finds strFieldName (trimmed, compared without regard to case) in the tab's Fields array and
    ''' reports its neighbours. All outputs are first reset to empty strings and -1, so a False
    ''' result leaves no stale values.
    ''' </summary>
    Public Function LookupTabInfoCollectionAndGetAdjacentFields(ByRef colTabsInfo As Collection, ByVal strADObjectName As String, ByVal strTabName As String, ByVal strFieldName As String, ByRef strPreviousFieldName As String, ByRef strNextFieldName As String, ByRef iZeroBasedFieldPositionInFieldsArray As Short, ByRef varFieldsArray As Object) As Boolean
        On Error Resume Next
        Dim blnFound As Boolean, iIndex As Short, strCollectionKey As String, tabInfo As TableSelectionInfo

        blnFound = False
        strPreviousFieldName = String.Empty
        strNextFieldName = String.Empty
        iZeroBasedFieldPositionInFieldsArray = -1

        If (Not (colTabsInfo Is Nothing) And Not String.IsNullOrEmpty(Trim(strADObjectName)) And Not String.IsNullOrEmpty(Trim(strTabName)) And Not String.IsNullOrEmpty(Trim(strFieldName))) Then
            'lookup tab information collection for tab information
            strCollectionKey = LCase(strADObjectName & "-" & strTabName)
            Err.Clear()
            tabInfo = colTabsInfo.Item(strCollectionKey)
            If (Err.Number = 0) Then
                varFieldsArray = tabInfo.Fields
                If (Not (IsNothing(varFieldsArray))) Then
                    ' While scanning, the position output holds the last non-matching index; at
                    ' the match this is the index just before it, which identifies the previous
                    ' field.
                    For iIndex = 0 To UBound(varFieldsArray)
                        If (LCase(varFieldsArray(iIndex).trim) <> LCase(strFieldName.Trim)) Then
                            iZeroBasedFieldPositionInFieldsArray = iIndex
                        Else
                            blnFound = True
                            Exit For
                        End If
                    Next

                    'Validate index validity.
                    If (blnFound) Then
                        If (iZeroBasedFieldPositionInFieldsArray >= 0) Then
                            ' For the first field the position is still -1, so the previous name
                            ' stays empty.
                            strPreviousFieldName = varFieldsArray(iZeroBasedFieldPositionInFieldsArray)
                        End If
                        ' Only now does the position output become the matching index itself. For
                        ' ["Name","Title","Phone"] and "title" this gives position 1, previous
                        ' "Name" and next "Phone".
                        iZeroBasedFieldPositionInFieldsArray = iIndex

                        iIndex += 1
                        If (iIndex <= UBound(varFieldsArray)) Then
                            strNextFieldName = varFieldsArray(iIndex)
                        End If
                    End If
                End If
            End If
        End If
        LookupTabInfoCollectionAndGetAdjacentFields = blnFound
    End Function

    ''' <summary>
    ''' Inserts a field node under the tab node whose key is "tab-" plus the lowercased parent key,
    ''' then selects it. Any failure, such as a tab that is not found or an out-of-range position,
    ''' is only logged.
    ''' </summary>
    Private Sub AddFieldToTreeView(ByRef tvwTree As Object, ByVal strFieldKey As String, ByVal strFieldText As String, ByVal strInsertPosition As Short, Optional ByVal strParentNodeKey As String = "")
        On Error GoTo ErrorHandler
        Dim newNode As System.Windows.Forms.TreeNode

        newNode = tvwTree.Nodes.Find("tab-" & LCase(strParentNodeKey), True)(0).Nodes.Insert(strInsertPosition, strFieldKey, strFieldText, "field", "field")
        tvwTree.SelectedNode = newNode
        Exit Sub
ErrorHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmNewCustomReportWizard", "AddFieldToTreeView", "")
    End Sub

    Public Property WizardMode() As WizardEditModeEnum
        Get
            Return Me._wizMode
        End Get
        Set(ByVal value As WizardEditModeEnum)
            Me._wizMode = value
        End Set
    End Property

    Public Property CustomQueryName() As String
        Get
            Return Me.varCustomQueryName
        End Get
        Set(ByVal value As String)
            Me.varCustomQueryName = value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the tree and both lookup collections for the object currently held by the
    ''' controller, then restores the saved fields of the custom query when in edit mode.
    ''' </summary>
    Private Sub LoadAvailableFields()
        Dim iLoadCount As Integer = 0, strObjectName As String

        strObjectName = Me.dc.ObjectName
        Me.AvailableFieldsTree.Nodes.Clear()

        Me.strADObjectName = ReportFunctions.GetProgIDClassNameForTab(strObjectName)
        ' ClearCollection sets the passed field to Nothing after emptying it, which is why the two
        ' lines below create fresh collections.
        If (Not (Me.tabInfoCollection Is Nothing)) Then ClearCollection(Me.tabInfoCollection)
        If (Not (Me.selectedFieldsCollection Is Nothing)) Then ClearCollection(Me.selectedFieldsCollection)
        If (Me.tabInfoCollection Is Nothing) Then Me.tabInfoCollection = New Collection
        If (Me.selectedFieldsCollection Is Nothing) Then Me.selectedFieldsCollection = New Collection
        ' Must run after the collections exist, because it writes each tab's field array into
        ' tabInfoCollection.
        LoadReportsForADObject(Me.strADObjectName)

        objectDisplayName = strObjectName
        strLoadedObjectName = Me.strADObjectName
        blnSysStart = True

        iLoadCount = iLoadCount + 1
        ' Takes the list snapshot before any saved fields are replayed, so varColTwos reflects the
        ' list as it stood after the clear done by Activate.
        SetSelectedFieldList(Me.varColTwos)
        Me.WizardMode = Me.dc.IsEditMode
        Me.CustomQueryName = Me.dc.CustomQueryName

        ' Replaying the saved fields needs the tree and tabInfoCollection to be loaded first,
        ' because each row is added through cmdAddField_Click.
        If (Me.dc.IsEditMode) Then LoadCustomReportFields(Me.CustomQueryName, CurrentPath("EVRENOSettings.src"))
    End Sub

    ''' <summary>
    ''' Reads the saved fields of a custom query from tblCustomQueryDetails in Sno order and re-adds
    ''' each one by selecting its tree node and calling the add handler. The selected list therefore
    ''' comes back in the saved order.
    ''' </summary>
    Private Sub LoadCustomReportFields(ByVal strCustomReportName As String, ByVal strConfigurationFilename As String)
        Dim iniConn As Object = Nothing, varRsMain As Object = Nothing, strPrevTabRS As String = "", strFldName As String

        ' First check if params are valid...
        Try

            ' Nothing is loaded when the query name is blank or no configuration file name is
            ' given.
            If (Not (String.IsNullOrEmpty(Trim(strCustomReportName))) And (Not String.IsNullOrEmpty(strConfigurationFilename))) Then
                ' Params are provided so open connection...
                If ReportFunctions.OpenConnection(iniConn, strConfigurationFilename) Then

                    ' Get Custom query details
                    If (ReportFunctions.OpenRecordSet(varRsMain, "SELECT [Custom Query Name], [Tab Name], [Field Name] FROM [tblCustomQueryDetails] WHERE [Custom Query Name] = " & ReportFunctions.Quotes(strCustomReportName) & " ORDER BY [Sno]", iniConn, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True)) Then

                        While Not varRsMain.EOF
                          Try
                            Err.Clear()
                            ' The tab node is looked up only when the tab changes between rows;
                            ' rows are expected to be grouped by tab in Sno order.
                            If (strPrevTabRS <> varRsMain("Tab Name").Value) Then
                                'lookup if required node exists in tree view
                                strPrevTabRS = varRsMain("Tab Name").Value
                                'select tab node... also loads fields
                                Me.AvailableFieldsTree.SelectedNode = Me.AvailableFieldsTree.Nodes.Find("tab-" & LCase(strPrevTabRS), True)(0)
                            End If
                            If (Err.Number = 0) Then
                                strFldName = LCase(varRsMain("Field Name").Value)

                                'select tab item in treeview
                                Err.Clear()
                                ' Selecting the field node is what makes cmdAddField_Click act on
                                ' it, since that handler reads AvailableFieldsTree.SelectedNode.
                                Me.AvailableFieldsTree.SelectedNode = Me.AvailableFieldsTree.Nodes.Item("tab-" & LCase(strPrevTabRS)).Nodes.Item(strFldName)
                                If (Err.Number = 0) Then cmdAddField_Click(AddFieldButton, New System.EventArgs())
                            End If
                          Catch ex As System.Exception
                            StartupHelpers.WriteToLog(Err.Number, Err.Description, "FieldSelection", "LoadCustomReportFields", "")
                          End Try
                            varRsMain.MoveNext()
                        End While
                        ' Close database...
                        ReportFunctions.CloseRecordset(varRsMain, True)
                    End If

                    ' Close configuration settings db
                    ReportFunctions.CloseConnection(iniConn)
                End If

            End If
        Catch ex As System.Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "FieldSelection", "LoadCustomReportFields", "")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the caller's array from the list texts in display order. With items "Object Name"
    ''' and "Title" it yields a two-element array {"Object Name","Title"}, and with no items it
    ''' leaves Nothing.
    ''' </summary>
    Private Sub SetSelectedFieldList(ByRef varColTwos As Object)
        Try
            Dim intCounter As Integer

            'clear array if it already has anything in it
            If (Not (IsNothing(varColTwos))) Then
                varColTwos = Nothing
            End If

            If (Me.lvwSelectedFields.Items.Count > 0) Then
                varColTwos = New Object((Me.lvwSelectedFields.Items.Count) - 1) {}

                For intCounter = 0 To Me.lvwSelectedFields.Items.Count - 1
                    varColTwos(intCounter) = Me.lvwSelectedFields.Items(intCounter).Text
                Next
            End If
        Catch ex As System.Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, THIS_FILE_NAME, "SetSelectedFieldList", "")
        End Try
    End Sub

    ''' <summary>
    ''' Configures the selected-fields list as a single-column, header-less details view. Single
    ''' selection matters because the remove and move handlers act only on SelectedItems(0).
    ''' </summary>
    Private Sub InitializeListView(ByRef lvwList As System.Windows.Forms.ListView, ByVal strLabel As String)
        If (Not (lvwList Is Nothing)) Then
            lvwList.Items.Clear()
            lvwList.View = System.Windows.Forms.View.Details
            lvwList.FullRowSelect = True
            lvwList.LabelEdit = False
            lvwList.HideSelection = False
            lvwList.MultiSelect = False
            lvwList.Columns.Add("Available Fields")
            lvwList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        End If
    End Sub

    ''' <summary>
    ''' Builds one tree tab node per tab of the object and one child per field, and registers each
    ''' tab's field array in tabInfoCollection. A blank object name instead yields a single
    ''' "General" tab.
    ''' </summary>
    Private Sub LoadReportsForADObject(ByVal strObjectName As String)
        On Error GoTo ErrorHandler
        Dim strTableIDs() As String
        Dim intFieldsCount As Short, iPos As Short, iTab As Short
        Dim varObj As Object, objTemp As Object, strTabName As String, strTabID As String

        Dim strTableNames() As String = Nothing
        Dim varCommonArray As Object = Nothing

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If (Not String.IsNullOrEmpty(Trim(strObjectName))) Then
            ' Load System objects using Active Directory class module's functions
            varObj = ReportFunctions.CreateAppropriteClassObject(strObjectName)

            ' Each entry has the form "TabName;TabID" and is split at the first semicolon. For
            ' "Contact;T1", InStr returns 8, the tab name is Mid(1,7) = "Contact" and the tab ID
            ' is "T1".
            strTableIDs = varObj.GetTabNames(ReportConstants.ReportListFilter.ListForObjectBasedCustomReports)
            For iTab = 0 To UBound(strTableIDs)
                iPos = InStr(strTableIDs(iTab), ";")
                strTabName = Mid(strTableIDs(iTab), 1, iPos - 1)
                strTabID = Mid(strTableIDs(iTab), iPos + 1)
                varCommonArray = varObj.GetAllFields(strTabID)
                strTableNames = varObj.GetTableName(strTabID)

                'Create entry in treeview
                Me.AvailableFieldsTree.Nodes.Add("tab-" & LCase(strTabName.Trim), strTabName.Trim, "report", "report")
                For intFieldsCount = 0 To UBound(varCommonArray)
                    ' Field node keys are the lowercased trimmed field text. This key becomes the
                    ' list item Name and the selectedFieldsCollection key when the field is added.
                    Me.AvailableFieldsTree.Nodes.Item("tab-" & LCase(strTabName.Trim)).Nodes.Add(LCase(varCommonArray(intFieldsCount).Trim), varCommonArray(intFieldsCount).Trim, "field", "field")
                Next

                ' store all the field lists in a lookup collection
                AddTabInfoToCollection(Me.tabInfoCollection, varCommonArray, strObjectName, Trim(strTabName), Trim(strTabID), strTableNames(0))
                varCommonArray = Nothing
                strTableNames = Nothing
            Next
        Else
            'Load system related reports
            varObj = ReportFunctions.CreateAppropriteClassObject(strObjectName)
            strTableIDs = varObj.GetAllFields()

            strTabName = "General"
            strTabID = ""
            Me.AvailableFieldsTree.Nodes.Add("tab-" & LCase(strTabName.Trim), strTabName.Trim, "report", "report")
            For iTab = 0 To UBound(strTableIDs)
                Me.AvailableFieldsTree.Nodes.Item("tab-" & LCase(strTabName.Trim)).Nodes.Add(LCase(strTableIDs(iTab).Trim), strTableIDs(iTab).Trim, "field", "field")
            Next

            strTableNames = New String(0) {}
            strTableNames(0) = "tblcustom"
            ' The object name is replaced so the tab is registered under "quickreports-general",
            ' the key the add handler builds when strADObjectName is empty.
            strObjectName = "QuickReports"
            ' Store all the field lists in a lookup collection
            AddTabInfoToCollection(Me.tabInfoCollection, strTableIDs, strObjectName, Trim(strTabName), Trim(strTabID), strTableNames(0))
        End If

        If (Me.AvailableFieldsTree.Nodes.Count > 0) Then Me.AvailableFieldsTree.Nodes.Item(Me.AvailableFieldsTree.Nodes.Count - 1).EnsureVisible()

' Reached both after normal completion and, through Resume, after an error. In both cases locals
' are released, the first tab node is selected and the wait cursor is cleared.
ExitHandler:
        objTemp = Nothing
        varObj = Nothing
        Erase strTableIDs
        If (Not (IsNothing(varCommonArray))) Then varCommonArray = Nothing
        If (Not (IsNothing(strTableNames))) Then strTableNames = Nothing
        If (Me.AvailableFieldsTree.Nodes.Count > 0) Then Me.AvailableFieldsTree.SelectedNode = Me.AvailableFieldsTree.Nodes.Item(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
ErrorHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmNewCustomReportWizard", "LoadReportsForADObject", "")
        Resume ExitHandler
    End Sub

    ''' <summary>
    ''' Registers a tab under LCase(object &amp; "-" &amp; tab) only when that key is absent, so the
    ''' first registration of a tab wins and later calls for the same key change nothing.
    ''' </summary>
    Private Sub AddTabInfoToCollection(ByRef objColl As Collection, ByRef varObjects As Object, ByVal strADObjectName As String, ByVal strTabName As String, ByVal strTabID As String, ByVal strTableName As String)
        On Error Resume Next
        Dim strCollectionKey As String, tabInfo As TableSelectionInfo

        If (Not (objColl Is Nothing)) Then
            If (Not String.IsNullOrEmpty(Trim(strADObjectName)) And Not String.IsNullOrEmpty(Trim(strTabName))) Then
                strCollectionKey = LCase(strADObjectName.Trim & "-" & strTabName.Trim)
                Err.Clear()
                tabInfo = objColl.Item(strCollectionKey)
                If (Err.Number <> 0) Then
                    'initialise new customtab object
                    tabInfo = New TableSelectionInfo
                    tabInfo.ADObjectName = strADObjectName
                    tabInfo.TabName = strTabName
                    tabInfo.TabID = strTabID
                    tabInfo.Fields = varObjects
                    tabInfo.TableName = strTableName
                    'store customtab object to collection
                    objColl.Add(tabInfo, strCollectionKey)
                End If
            End If
        End If
        tabInfo = Nothing
    End Sub

    ''' <summary>
    ''' Same rebuild as SetSelectedFieldList; Validate uses it to refresh varColTwos from the list.
    ''' </summary>
    Private Sub GetSelectedFieldList(ByRef varColTwos As Object)
        Try
            Dim intCounter As Integer

            'clear array if it already has anything in it
            If (Not (IsNothing(varColTwos))) Then
                varColTwos = Nothing
            End If

            If (Me.lvwSelectedFields.Items.Count > 0) Then
                varColTwos = New Object((Me.lvwSelectedFields.Items.Count) - 1) {}

                For intCounter = 0 To Me.lvwSelectedFields.Items.Count - 1
                    varColTwos(intCounter) = Me.lvwSelectedFields.Items(intCounter).Text
                Next
            End If
        Catch ex As System.Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, THIS_FILE_NAME, "GetSelectedFieldList", "")
        End Try
    End Sub

    ''' <summary>
    ''' Removes items from index 1 (Collection is one-based) until the collection is empty, then
    ''' sets the caller's variable to Nothing, so callers must create a new Collection before using
    ''' it again.
    ''' </summary>
    Private Sub ClearCollection(ByRef objColl As Collection)
        If (objColl Is Nothing) Then Exit Sub
        Do While (objColl.Count > 0)
            objColl.Remove(1)
        Loop
        objColl = Nothing
    End Sub

    ''' <summary>
    ''' Reuses the FieldToolTip component to show a titled balloon message anchored to the given
    ''' window.
    ''' </summary>
    Private Sub ShowBalloonTip(ByVal strMsg As String, ByRef oForm As System.Windows.Forms.IWin32Window, Optional ByVal strTitle As String = "", Optional ByRef tipIcon As System.Windows.Forms.ToolTipIcon = System.Windows.Forms.ToolTipIcon.None)
        Dim balloonTip As System.Windows.Forms.ToolTip

        balloonTip = FieldToolTip
        With balloonTip
            .ToolTipTitle = strTitle
            .ToolTipIcon = tipIcon
            .ShowAlways = False
            .IsBalloon = True
            .BackColor = System.Drawing.Color.AliceBlue
            .Show(strMsg, oForm)
        End With
        balloonTip = Nothing
        Return
    End Sub

    Private Sub AvailableFieldsTree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles AvailableFieldsTree.AfterSelect
        ' Clears any validation balloon as soon as the user picks a node in the tree.
        FieldToolTip.RemoveAll()
    End Sub

    Private Sub cmdMoveFieldUp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMoveFieldUp.Click
        If Me.lvwSelectedFields.Items.Count > 0 Then
            If Me.lvwSelectedFields.SelectedItems.Count > 0 Then
                ' Delegates the reorder to ReportFunctions.MoveField using the single selected
                ' index; nothing happens when no item is selected.
                ReportFunctions.MoveField(Me.lvwSelectedFields, ReportConstants.FieldMoveDirection.MoveFieldUP, Me.lvwSelectedFields.SelectedItems.Item(0).Index, False)
            End If
        End If
    End Sub

    Private Sub cmdMoveFieldDown_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMoveFieldDown.Click
        If Me.lvwSelectedFields.Items.Count > 0 Then
            If Me.lvwSelectedFields.SelectedItems.Count > 0 Then
                ' Same as the up button, in the downward direction.
                ReportFunctions.MoveField(Me.lvwSelectedFields, ReportConstants.FieldMoveDirection.MoveFieldDown, Me.lvwSelectedFields.SelectedItems.Item(0).Index, False)
            End If
        End If
    End Sub

    Private Sub AvailableFieldsTree_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AvailableFieldsTree.DoubleClick
        ' Double-clicking a field node adds it, exactly as the add button does.
        cmdAddField_Click(sender, e)
    End Sub

    Private Sub lvwSelectedFields_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwSelectedFields.MouseDoubleClick
        ' Double-clicking a selected field removes it, exactly as the remove button does.
        cmdRemoveFields_Click(sender, e)
    End Sub
End Class
End Namespace
