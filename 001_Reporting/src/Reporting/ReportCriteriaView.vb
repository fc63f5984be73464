' Turns a chosen Active Directory object type, a list of filter conditions and an optional
' hand-written LDAP filter into one LDAP query string, and stores it on the shared ReportSettings2
' model. Choosing an object type fills a dictionary that maps "<object>-<display name>" keys to
' LDAP attribute names. On Save, SetSelObjType parses each condition line, looks up its attribute,
' lets GetOperator rewrite it into a filter term, groups terms by a leading A or O, and wraps the
' result in an objectclass clause. GetLdapStringForSelectedObject then merges that query with the
' manual text, or falls back to a class-only filter. In edit mode, Activate loads the saved
' object, manual query and conditions once; the Edit Criteria button reopens the filter dialog and
' refreshes the list from its result.
Imports Pelvera.Windows.Application.UI
Imports Pelvera.Windows.Application.Logging

Namespace Reporting

    Partial Friend Class ReportCriteriaView
        Inherits FormView
        Implements IWizardViewTransition

#Region "Variable declarations"
        'Report criteria information of this formview
        Dim mReportCriteriaInfo As New ReportDefinition

        '======================================================================================
        'Call the Viewbase base class constructor with the unique key for this formview
        Const ViewKey As String = "ReportCriteria"

        '======================================================================================
        ' Shortcut for the formview title to be used in the code
        Const ViewTitle As String = "Report Criteria"
        Const StrSelect As String = "--Select--"
        ''' <summary>
        ''' Added as item 0 of the object combo, so it is the initial selection. It is also a case
        ''' in GetAvailableObjClassAttObjName and a comparison value in
        ''' GetLdapStringForSelectedObject.
        ''' </summary>
        Const StrSelectObject As String = "====Select Object===="

        ''' <summary>
        ''' Set on the first edit-mode Activate, so later activations of this page skip reloading
        ''' the saved data.
        ''' </summary>
        Dim pblnFormLoaded As Boolean
        Dim mstrFilterCriteriaName As String
        ''' <summary>
        ''' Receives the saved filter conditions as an array in edit mode. It stays Nothing when no
        ''' saved filter name exists.
        ''' </summary>
        Dim mFilterCriteria As Object
        ''The 'ReportType' passed as a parameter to this form
        Dim mintReportType As Integer
        ''' <summary>
        ''' True when the constructor found a saved filter criteria name for the model's
        ''' CustomQueryName.
        ''' </summary>
        Dim mIsFilterDefined As Boolean = False
        Dim mvntAvailAttObjDisplayNameTypeTemp As Object = Nothing

        ''' <summary>
        ''' Read by the Edit Criteria handler. Only ModeCreate and ModeEdit change the dialog
        ''' disposition there.
        ''' </summary>
        Dim _wizardMode As EVRENOManager60.Support.Common.WizardEditModeEnum

        ''' <summary>
        ''' Mirrors the IsDirty flag of the last dialog result. It is also forced to True after
        ''' criteria are loaded in edit mode.
        ''' </summary>
        Dim _isFilterDirty As Boolean

        Dim mstrManualLDAPQuery As String = String.Empty

        Dim mintSelectedfromComboCurrentIndex As Integer = 0

        ''' <summary>
        ''' Keys join the combo text and a display name with "-", for example "Users-First Name",
        ''' and map to LDAP attribute names such as "givenname". It is rebuilt on every selection
        ''' change and read by ReturnAttributeValue.
        ''' </summary>
        Dim mHashtblADObjectType As New Dictionary(Of String, String)

        ''' <summary>
        ''' Built by SetSelObjType through SetLdapStringForSelectedObjects.
        ''' GetLdapStringForSelectedObject then extends or replaces it, and Save copies the final
        ''' value to the model.
        ''' </summary>
        Dim mstrLDAPQuery As String = String.Empty
        ''' <summary>
        ''' Display-name array for the selected object type. Index i lines up with
        ''' mvntAvailableObjectAttObjNames(i).
        ''' </summary>
        Dim mvntAvailAttObjDisplayNameType As Object = Nothing
        Dim mvntAvailableObjectAttObjNames As Object = Nothing
        'Shall be used for loop
        Dim mintAttributeCounter As Short
        ''' <summary>
        ''' Receives the data-type list that PrepareFieldDataTypeList builds for the current display
        ''' names.
        ''' </summary>
        Dim mvntFieldDataTypesTemp As Object = Nothing
        'Object of Model
        Dim mReportCriteriaModel As ReportSettings2

#End Region
        '=============================================================================================================================================
        ' Name       	: New
        ' Purpose   	: Performs form initialisation tasks
        '=============================================================================================================================================

        Friend Sub New(ByVal p_ViewTitle As String, _
               ByVal p_ReportCriteriaModel As ReportSettings2)

            MyBase.New(p_ViewTitle)

            ' Stored before anything else reads it, because the filter lookup below and Activate
            ' both use its CustomQueryName and IsEditMode. Save writes its results back onto this
            ' same object.
            mReportCriteriaModel = p_ReportCriteriaModel

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            mIsFilterDefined = ReportFunctions.GetReportCriteriaInfo(String.Empty, Trim(mReportCriteriaModel.CustomQueryName), 8, mstrFilterCriteriaName)
            '==================================================================
            'Assigning the filter criteria values to the filter object 
            'object stores the information about the filter of the report here whether already defined or not
            If mIsFilterDefined Then
                ' When no saved filter exists, FilterCriteriaName keeps whatever default
                ' ReportDefinition gives it, and edit-mode loading later skips
                ' GetReportFilterCriteria.
                mReportCriteriaInfo.FilterCriteriaName = mstrFilterCriteriaName
            End If

        End Sub
        ''' <summary>
        ''' Runs each time the page is shown. The combo is filled only on the first call. Edit-mode
        ''' loading is also guarded to run once, so values the user changed on this page survive
        ''' navigating away and back.
        ''' </summary>
        Public Overrides Sub Activate()

            MyBase.Activate()

            ' On the first call, setting SelectedIndex to 0 inside this method raises the
            ' selection handler. That handler builds the attribute dictionary and field lists, and
            ' sets IsSelectedObjectChanged to True.
            LoadADObjectsToCombo()
            ' The ByRef argument refills mvntAvailableObjectAttObjNames alongside the display
            ' names, keeping both arrays in step for the current combo text.
            mvntAvailAttObjDisplayNameType = GetAvailableObjClassAttObjName(AvailableObjectsCombo.SelectedItem, mvntAvailableObjectAttObjNames)
            ' Resets the flag the programmatic selection just raised, so only a user-driven change
            ' to the object type is reported to the model.
            Me.mReportCriteriaModel.IsSelectedObjectChanged = False
            'Edit Mode settings
            If mReportCriteriaModel.IsEditMode Then

                'Prepare the form to enable off the edit mode tasks
                'In edit mode only once
                If Not pblnFormLoaded Then

                    ' Set before loading. A later Activate would otherwise reload the saved
                    ' criteria, and AddConditionToList would replace any conditions the user had
                    ' edited since.
                    pblnFormLoaded = True

                    'store the current value of the report criteria name
                    mstrFilterCriteriaName = mReportCriteriaInfo.FilterCriteriaName

                    'We don't want the 'Object Type: Combobox to change when in edit mode
                    'Disable the combobox while edit has been enabled
                    AvailableObjectsCombo.Enabled = False
                    mintReportType = 9

                    'Call the function to the the saved filter criteria for edit mode for selected Reports
                    If Not String.IsNullOrEmpty(mstrFilterCriteriaName) Then
                        ' Fills mFilterCriteria ByRef with the saved conditions in array form.
                        ' These are the lines AddConditionToList shows and SetSelObjType later
                        ' parses.
                        ReportFunctions.GetReportFilterCriteria(mstrFilterCriteriaName, SavedFilterManager.ConditionOutputFormat.FilterConditionOutputFormatArray, CShort(mintReportType), mFilterCriteria)
                    End If

                    'Show the selected fields
                    LoadSelFields()
                    ' LoadSelFields assigns the combo's SelectedItem, which raises the selection
                    ' handler and sets the flag again. Resetting it keeps the edit-mode load from
                    ' counting as a user change.
                    Me.mReportCriteriaModel.IsSelectedObjectChanged = False

                    'Set the report criteria component object to its value
                    SetReportCriteriaObjectInfo(mReportCriteriaInfo, False, mFilterCriteria, mReportCriteriaInfo.FilterCriteriaName, mReportCriteriaInfo.FieldList, mReportCriteriaInfo.FieldDataTypeList, mReportCriteriaInfo.ReportID, mReportCriteriaInfo.ReportDisplayName, mReportCriteriaInfo.ReportType)

                    ' Must follow LoadSelFields. The selection change it triggers clears
                    ' ConditionsListBox, so filling the list first would lose the saved
                    ' conditions.
                    AddConditionToList(mFilterCriteria)
                    ' Marks the loaded criteria as dirty, even though no dialog has run yet on
                    ' this page.
                    _isFilterDirty = True

                End If

            End If

        End Sub
        '=============================================================================================================================================
        ' Name       	: SupportsCancel
        ' Purpose   	: Returns whether cancel is supported from this form
        '=============================================================================================================================================
        Public ReadOnly Property SupportsCancel() As Boolean Implements IWizardViewTransition.SupportsCancel
            Get
                Return True
            End Get
        End Property

        '=============================================================================================================================================
        ' Name       	: SupportsFinish
        ' Purpose   	: States if the this formview can be the final formview in the wizard series and if the 'Finish' button can be enabled
        ' Called From  	: Wizard Form
        '=============================================================================================================================================
        Public ReadOnly Property SupportsFinish() As Boolean Implements IWizardViewTransition.SupportsFinish
            Get
                'If this is the last formview, it should return 'True'
                If Navigator.NextViewName = String.Empty Then
                    Return True
                Else
                    Return False
                End If

            End Get
        End Property

        '=============================================================================================================================================
        ' Name       	: SupportsBack
        ' Purpose   	: Indicates whether the current formview allows users to go back to the previous formview
        ' Called From  	: Wizard Form
        '=============================================================================================================================================
        Public ReadOnly Property SupportsBack() As Boolean Implements IWizardViewTransition.SupportsBack
            Get
                'If this is the starting formview, it should return 'False'
                If Navigator.PreviousViewName = String.Empty Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

#Region "SupportsNext"
        ''' <summary>
        ''' Reads the same NextViewName test as SupportsFinish with the opposite result. For any
        ''' navigator state exactly one of the two is True, so the wizard offers either Next or
        ''' Finish.
        ''' </summary>
        Public ReadOnly Property SupportsNext() As Boolean Implements IWizardViewTransition.SupportsNext
            Get
                'This is not the last formview in the series, so this should return 'True'
                If Navigator.NextViewName = String.Empty Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property
#End Region

        Public ReadOnly Property ValidateOnBack() As Boolean Implements IWizardViewTransition.ValidateOnBack
            Get
                'Data Validation must not be performed wheh the view moves backward
                Return False
            End Get

        End Property


        '=============================================================================================================================================
        ' Name       	: Validate
        ' Purpose   	: Performs the formview validation tasks before moving to the next/previous formview. Returning 'False' prevents the navigation
        ' 				  from occuring.
        ' Called From  	: IWizardViewTransition.Validate() called by the ViewManager during wizard navigation
        '=============================================================================================================================================
        Public Overrides Function Validate() As Boolean
            'No user Validations are required for this formview in Reports

            Return True 'So always return 'True'

        End Function

        '=============================================================================================================================================
        ' Name       	: Save
        ' Purpose   	: Saves the information entered on this formview to the report data object.
        ' Called From  	: Wizard Form
        '=============================================================================================================================================
        Public Overrides Sub Save()
            Dim strSelectedObjName As String
            ' SetSelObjType must run first. It rebuilds mstrLDAPQuery from the current conditions
            ' and object type, and GetLdapStringForSelectedObject only combines with or replaces
            ' that value.
            Try
                'Build the LDAP query of the Selected Object Type from the conditions list
                Call SetSelObjType()

                ' The model receives the display text, such as "Users", not the LDAP class name
                ' that ReturnSelectedObjectLdapQuery would give.
                strSelectedObjName = AvailableObjectsCombo.SelectedItem

                'To get the LDAPString in variables from self-defined query text box & Condition list box 
                mstrLDAPQuery = GetLdapStringForSelectedObject()


                ' Skipped if anything above throws. The error is logged, the model keeps its
                ' previous values, and MyBase.Save in Finally still runs.
                With mReportCriteriaModel
                    .ObjectName = strSelectedObjName
                    'Selected LDAP Query
                    .LDAPQuery = mstrLDAPQuery
                    'Selected Filterd Query
                    .ReportCriteriaInfo = mReportCriteriaInfo
                    'Manual LDAP Query written by end User.
                    .ManualQuerybyUser = ManualQueryTextBox.Text

                End With

            Catch objException As Exception
                ErrorLog.ActiveErrorLogWriter.WriteToLog(ViewKey, "Save", objException.Message)
            Finally
                'We're done with the processing, so raise the save event
                MyBase.Save()
            End Try
        End Sub

        '=============================================================================================================================================
        ' Name       	: LoadSelFields
        ' Purpose   	: Load Selected fields from saved XML file 
        ' Called From  	: Report Criteria View
        '=============================================================================================================================================
        Private Sub LoadSelFields()
            Dim mcnADOConection As Object = Nothing
            Dim objVarTable As Object = Nothing
            Dim strReportName As String = String.Empty
            Dim pstrXMLPath As String = String.Empty

            ' Reads the saved object name and user query for this report from the settings source.
            ' Every opened resource is closed on both the normal and the failure path.
            Try
                strReportName = mReportCriteriaModel.CustomQueryName

                pstrXMLPath = EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src")

                ' Both a non-blank report name and a resolved settings path are needed. Without
                ' them nothing is loaded and the controls keep their current values.
                If Not String.IsNullOrEmpty(Trim(strReportName)) And Not String.IsNullOrEmpty(pstrXMLPath) Then

                    'Opens XML namespace
                    If ReportFunctions.OpenConnection(mcnADOConection, pstrXMLPath) Then

                        ' Sql query fro query record set
                        If ReportFunctions.OpenRecordSet(objVarTable, "SELECT [Object Name], [Object Display Name],[User Query] FROM [tblCustomQueryFieldsList] WHERE [Custom Query Name] = " & ReportFunctions.Quotes(strReportName), mcnADOConection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                            ' Read the data from the recordset and show the fields
                            Do Until objVarTable.EOF
                                Err.Clear()
                                ' Assigning SelectedItem raises the selection handler, which
                                ' clears the manual text box. The saved user query is therefore
                                ' written after the selection. If several rows match the report
                                ' name, the last row's values remain.
                                AvailableObjectsCombo.SelectedItem = objVarTable("Object Display Name").value
                                ManualQueryTextBox.Text = objVarTable("User Query").value
                                objVarTable.MoveNext()

                            Loop

                            ' Only reached when the recordset opened. The connection is closed on
                            ' the next step whether or not the recordset opened.
                            Call ReportFunctions.CloseRecordset(objVarTable, True)

                        End If
                        Call ReportFunctions.CloseConnection(mcnADOConection)

                    End If

                End If

            Catch ex As Exception
                'Err handling code here
                StartupHelpers.WriteToLog(Err.Number, Err.Description, ViewKey, "Load Selected Fields", "")
                ' In the failure path, whichever of the recordset and connection was obtained is
                ' released. The IsNothing checks skip ones never opened.
                If Not IsNothing(objVarTable) Then Call ReportFunctions.CloseRecordset(objVarTable, True)
                If Not IsNothing(mcnADOConection) Then Call ReportFunctions.CloseConnection(mcnADOConection)

            End Try


        End Sub

        '=============================================================================================================================================
        ' Name       	: LoadADObjectsToCombo
        ' Purpose   	: To Load the Objects in combo 
        '=============================================================================================================================================
        Private Sub LoadADObjectsToCombo()
            Dim objADObjectInfo As Object = Nothing
            Dim rstADObjectInfo As Object = Nothing
            Dim intArCount As Short = Nothing
            Dim mstrArrayFieldNameDisplayString As String = String.Empty
            Dim strSelObjProgIDClassname As String = String.Empty

            Try

                ' Guards against adding the object names again each time Activate runs.
                If AvailableObjectsCombo.Items.Count = 0 Then

                    'Adding the objects here
                    objADObjectInfo = New EVRENOManager60.ADObjectInfoBase
                    rstADObjectInfo = Nothing
                    ' The result is treated as an array and walked from 0 to UBound. Nothing means
                    ' no names were returned.
                    rstADObjectInfo = objADObjectInfo.GetActiveDirectoryObjectNames(ReportConstants.ReportListFilter.ListForObjectCustomQuery)

                    If Not IsNothing(rstADObjectInfo) Then

                        ' Added only when names came back, so the placeholder always sits at index
                        ' 0 ahead of the real object types.
                        AvailableObjectsCombo.Items.Add(StrSelectObject)

                        For intArCount = 0 To UBound(rstADObjectInfo)

                            strSelObjProgIDClassname = ReportFunctions.GetProgIDClassNameForTab(CStr(rstADObjectInfo(intArCount)))

                            AvailableObjectsCombo.Items.Add(rstADObjectInfo(intArCount))

                        Next
                    End If
                    ' When no names came back the combo stays empty and no selection event fires.
                    If AvailableObjectsCombo.Items.Count > 0 Then
                        'Select First index value of Available Objects in Combo for ReportCriteria Form
                        AvailableObjectsCombo.SelectedIndex = 0
                    End If
                End If
            Catch objError As Exception
                StartupHelpers.WriteToLog(Err.Number, Err.Description, ViewKey, "LoadADObjectsToCombo()", "")

            Finally

                ' Drops the references whether the load succeeded or failed.
                objADObjectInfo = Nothing

                rstADObjectInfo = Nothing
            End Try

        End Sub

        ''Property for Wizardmode
        Public Property WizardMode() As EVRENOManager60.Support.Common.WizardEditModeEnum
            Get
                ' Set by the code that hosts the view. It must be set before the Edit Criteria
                ' button is used, since the dialog disposition depends on it.
                Return _wizardMode
            End Get
            Set(ByVal value As EVRENOManager60.Support.Common.WizardEditModeEnum)
                _wizardMode = value
            End Set
        End Property

        '================================================================
        'Opens the filter criteria dialog
        '================================================================
        Private Sub cmdEditReportCriteria_Click(ByVal sender As Object, ByVal e As EventArgs) Handles EditCriteriaButton.Click

            'Open the Advanced Filter Criteria Dialog
            Dim blnIsDirty As Boolean
            ' When WizardMode is neither ModeCreate nor ModeEdit and the list is empty, this keeps
            ' its default enum value.
            Dim enmDisposition As ReportConstants.RfcDisposition
            Dim intDialogReturnValue As ReportConstants.RfcDialogResult
            Dim pstrFilterCriteriaName As String
            Dim strselObjectsqlcls As String
            Dim strReportName As String
            Dim pvntFieldDataTypes As Object
            Dim pvntSelectedFields As Object
            Dim objFltrBldrReturn As Object = Nothing
            Dim ObjFilterName As Object = ""
            Dim objFilterCriteria As Object

            Try

                ' The dialog is seeded with the current filter name, field lists and criteria held
                ' in mReportCriteriaInfo.
                pstrFilterCriteriaName = mReportCriteriaInfo.FilterCriteriaName
                pvntSelectedFields = mReportCriteriaInfo.FieldList
                pvntFieldDataTypes = mReportCriteriaInfo.FieldDataTypeList
                objFilterCriteria = mReportCriteriaInfo.ReportCriteria

                If WizardMode = EVRENOManager60.Support.Common.WizardEditModeEnum.ModeCreate Then
                    strselObjectsqlcls = "__@EVRENOVolatileFilter@__"
                End If


                'Show filter criteria(LDAP) dialog
                If ConditionsListBox.Items.Count = 0 Then
                    ' With an empty conditions list, create mode always starts a new filter. Edit
                    ' mode starts a new one only when no saved filter name exists, and otherwise
                    ' builds from the existing criteria array.
                    If WizardMode = EVRENOManager60.Support.Common.WizardEditModeEnum.ModeCreate Then

                        enmDisposition = ReportConstants.RfcDisposition.rfcDispositionCreateNew

                    ElseIf WizardMode = EVRENOManager60.Support.Common.WizardEditModeEnum.ModeEdit Then

                        If String.IsNullOrEmpty(Trim(pstrFilterCriteriaName)) Then

                            enmDisposition = ReportConstants.RfcDisposition.rfcDispositionCreateNew

                        Else

                            enmDisposition = ReportConstants.RfcDisposition.rfcDispositionCreateNewFromArray

                        End If

                    End If
                Else
                    ' Any existing condition lines mean the dialog starts from the current
                    ' criteria array, whatever the mode.
                    enmDisposition = ReportConstants.RfcDisposition.rfcDispositionCreateNewFromArray
                End If


                strReportName = mReportCriteriaModel.CustomQueryName

                ' After an OK result, ObjFilterName is read late-bound as an object with IsDirty,
                ' ReportCriteria and FilterCriteriaName, even though it starts as an empty string.
                intDialogReturnValue = ReportFunctions.ShowFilterCriteriaDialog(enmDisposition, pstrFilterCriteriaName, strReportName, pvntSelectedFields, pvntFieldDataTypes, objFilterCriteria, ObjFilterName)

                If intDialogReturnValue = ReportConstants.RfcDialogResult.rfcDialogResultOK Then

                    'Set the filter criteria component object
                    If ObjFilterName IsNot Nothing Then

                        blnIsDirty = ObjFilterName.IsDirty
                        ' Updated on every OK result, so an unchanged dialog clears the dirty flag
                        ' left by edit-mode loading.
                        _isFilterDirty = blnIsDirty

                        ' Only a dirty result replaces the criteria. An OK with no changes keeps
                        ' both the list and mReportCriteriaInfo as they were.
                        If blnIsDirty Then

                            objFltrBldrReturn = ObjFilterName.ReportCriteria

                            ' The field lists, ID, display name and type are passed back
                            ' unchanged. Only the criteria, the filter name and the dirty flag
                            ' actually change.
                            SetReportCriteriaObjectInfo(mReportCriteriaInfo, blnIsDirty, objFltrBldrReturn, ObjFilterName.FilterCriteriaName, mReportCriteriaInfo.FieldList, mReportCriteriaInfo.FieldDataTypeList, mReportCriteriaInfo.ReportID, mReportCriteriaInfo.ReportDisplayName, mReportCriteriaInfo.ReportType)

                            ' Rebuilds the visible lines from the returned array. SetSelObjType
                            ' reads these lines on Save.
                            AddConditionToList(objFltrBldrReturn)

                        End If

                    End If

                End If

                'Set the variables to nothing, so they can be released
                If Not IsNothing(objFltrBldrReturn) Then
                    objFltrBldrReturn = Nothing
                End If

                If Not IsNothing(objFilterCriteria) Then
                    objFilterCriteria = Nothing
                End If

            Catch objError As Exception
                ' Any failure while choosing the disposition, showing the dialog or applying its
                ' result ends the click here. The criteria and list keep whatever was last
                ' applied.
                StartupHelpers.WriteToLog(Err.Number, Err.Description, ViewKey, "cmdEditReportCriteria_Click", "")

            Finally
                ObjFilterName = Nothing
            End Try
        End Sub

        '=============================================================================================================================================
        ' Name       	: SetReportCriteriaObjectInfo
        ' Purpose   	: Sets the report criteria variables
        ' Called From  	: Report Criteria View
        '=============================================================================================================================================
        Private Sub SetReportCriteriaObjectInfo(ByRef ReportCriteriaInfoForForm As ReportDefinition, _
               Optional ByVal blnIsDirty As Object = Nothing, _
               Optional ByVal FilterCriteria As Object = Nothing, _
               Optional ByVal CriteriaName As Object = Nothing, _
               Optional ByVal fieldlist As Object = Nothing, _
               Optional ByVal datatypelist As Object = Nothing, _
               Optional ByVal ReportID As Object = Nothing, _
               Optional ByVal ReportDisplayName As Object = Nothing, _
               Optional ByVal ReportType As Object = Nothing)

            ' Overwrites every listed property of the passed ReportDefinition, so callers pass
            ' current values for anything they want kept, as both callers do. An omitted
            ' ReportType becomes 0 through CShort. A Nothing target makes the call do nothing.
            Try

                If Not ReportCriteriaInfoForForm Is Nothing Then

                    ReportCriteriaInfoForForm.IsDirty = blnIsDirty

                    ReportCriteriaInfoForForm.ReportCriteria = FilterCriteria
                    If Not IsNothing(FilterCriteria) Then
                        ' FilterCriteria is ByVal, so clearing it only drops this local reference.
                        ' The value already stored in ReportCriteria is unaffected. The same holds
                        ' for fieldlist and datatypelist below.
                        FilterCriteria = Nothing
                    End If

                    ReportCriteriaInfoForForm.FilterCriteriaName = CriteriaName


                    ReportCriteriaInfoForForm.FieldList = fieldlist
                    If Not IsNothing(fieldlist) Then
                        fieldlist = Nothing
                    End If



                    ReportCriteriaInfoForForm.FieldDataTypeList = datatypelist
                    If Not IsNothing(datatypelist) Then
                        datatypelist = Nothing
                    End If
                    ReportCriteriaInfoForForm.ReportID = CStr(ReportID)
                    ReportCriteriaInfoForForm.ReportDisplayName = CStr(ReportDisplayName)
                    ReportCriteriaInfoForForm.ReportType = CShort(ReportType)
                End If

            Catch Ex As Exception
                StartupHelpers.WriteToLog(Err.Number, Err.Description, ViewKey, " SetReportCriteriaObjectInfo", "")

            End Try
        End Sub

        ''' <summary>
        ''' Replaces, rather than appends to, the visible conditions. SetSelObjType later parses
        ''' each line, so an element's text needs an optional A or O prefix, a bracketed display
        ''' name, and an operator followed by its value.
        ''' </summary>
        Private Sub AddConditionToList(ByRef arrFilterConditions As Object)

            ConditionsListBox.Items.Clear()

            ' A Nothing array leaves the list empty. Save then builds a query from the object
            ' class alone.
            If Not IsNothing(arrFilterConditions) Then

                Dim intCounter As Integer

                For intCounter = 0 To UBound(arrFilterConditions)

                    ConditionsListBox.Items.Add(arrFilterConditions(intCounter))

                Next

            End If

        End Sub

        ''' <summary>
        ''' Returns the display names for an object type and, through the ByRef argument, the LDAP
        ''' attribute names in the same order. Index i of one array names index i of the other. An
        ''' unlisted type returns Nothing and leaves the ByRef argument unchanged.
        ''' </summary>
        Private Function GetAvailableObjClassAttObjName(ByVal p_stradObjectinfo As String, ByRef p_vntAvailAttObjDisplayAttObjName As Object) As Object
            Dim vntAvailAttObjDisplayName As Object = Nothing

            Select Case p_stradObjectinfo
                Case "Domain"
                    ' For example, display name "Created" at index 2 pairs with "whenCreated" at
                    ' index 2, which the selection handler stores under the key "Domain-Created".
                    vntAvailAttObjDisplayName = New Object() {"Object Name", "Description", "Created", "Modified", "Managed by", "Original USN", "Current USN"}
                    p_vntAvailAttObjDisplayAttObjName = New Object() {"name", "description", "whenCreated", "whenChanged", "managedby", "uSNCreated", "uSNChanged"}

                Case "Sites"
                    vntAvailAttObjDisplayName = New Object() {"Object Name", "Description", "Location", "Created", "Modified", "Original USN", "Current USN"}

                    p_vntAvailAttObjDisplayAttObjName = New Object() {"name", "description", "location", "whenCreated", "whenChanged", "uSNCreated", "uSNChanged"}
                Case "Organizational Units"
                    vntAvailAttObjDisplayName = New Object() {"Object Name", "Description", "Street", "City", "State/Province", "Zip/PostalCode", "Country/region", "ManagedBy", "Created", "Modified", "Original USN", "Current USN"}
                    p_vntAvailAttObjDisplayAttObjName = New Object() {"name", "description", "streetAddress", "l", "st", "postalcode", "co", "managedBy", "whencreated", "whenChanged", "uSNCreated", "uSNChanged"}

                Case "Computer Accounts"
                    vntAvailAttObjDisplayName = New Object() {"Object Name", "Description", "Computer name (pre-windows 2000)", "DNS Name", "Operating System", "Version", "Service Pack", "Member Of", "Location", "Managed by", "Created", "Modified", "Original USN", "Current USN"}
                    p_vntAvailAttObjDisplayAttObjName = New Object() {"name", "description", "sAMAccountName", "dnshostname", "OperatingSystem", "operatingSystemVersion", "operatingSystemServicePack", "memberOf", "location", "managedBY", "whenCreated", "whenChanged", "uSNCreated", "uSNChanged"}

                Case "Users"
                    vntAvailAttObjDisplayName = New Object() {"Object Name", "Description", "First Name", "Initials", "Last Name", "Display Name", "Employee ID", "Employee Number", "Office", "Telephone Number", "Phone Numbers(others)", "E-mail", "Web page", "web page address(others)", "Street", "PO Box", "city", "State/Province", "Zip/Postal code", "country/Region", "user logon name", "user logon name(pre-windows 2000)", "Profile path", "Logon script", "Local path", "Connect to", "Home", "Home phone", "pager", "pager number(other)", "Mobile", "Mobile Number(other)", "Fax", "Fax Number(other)", "Ip Phone", "Ip Phone number(other)", "Notes", "Title", "Department", "Company", "Manager", "Member Of", "Created", "Modified", "Original USN", "Current USN"}
                    p_vntAvailAttObjDisplayAttObjName = New Object() {"name", "description", "givenname", "initials", "sn", "displayname", "employeeid", "employeenumber", "physicalDeliveryofficename", "telephonenumber", "otherTelephone", "mail", "wwwHomePage", "url", "streetAddress", "PostOfficeBox", "l", "st", "postalcode", "co", "userprincipalName", "sAMAccountName", "profilepath", "scriptpath", "HomeDirectory", "homeDrive", "homephone", "otherHomephone", "pager", "otherpager", "mobile", "othermobile", "facsimileTelephoneNumber", "otherFacsimileTelephoneNumber", "IpPhone", "otherIpPhone", "info", "title", "department", "company", "manager", "memberOf", "whenCreated", "whenChanged", "uSNCreated", "uSNChanged"}

                Case "Groups"
                    vntAvailAttObjDisplayName = New Object() {"Object Name", "Description", "Group Name(pre-windows 2000)", "E-mail", "Group Scope", "Group Type", "Notes", "Memberof", "Managed by", "Created", "Modified", "Original USN", "Current USN"}
                    ' Both "Group Scope" and "Group Type" map to groupType. GetOperator converts
                    ' any groupType value through ConvertGroupTypeValue, so either display name
                    ' yields the same kind of filter term.
                    p_vntAvailAttObjDisplayAttObjName = New Object() {"name", "description", "sAMAccountName", "mail", "groupType", "groupType", "notes", "memberof", "managedBy", "whenCreated", "whenChanged", "uSNCreated", "uSNChanged"}

                Case "Contacts"
                    vntAvailAttObjDisplayName = New Object() {"Object Name", "Description", "First Name", "Initials", "Last Name", "Display Name", "Employee ID", "Employee Number", "Office", "Telephone Number", "Phone Numbers(others)", "E-mail", "Web page", "web page address(others)", "Street", "PO Box", "city", "State/Province", "Zip/Postal code", "country/Region", "user logon name", "user logon name(pre-windows 2000)", "Log on to", "Member Of", "Created", "Modified", "Original USN", "Current USN"}
                    p_vntAvailAttObjDisplayAttObjName = New Object() {"name", "description", "givenname", "initials", "sn", "displayname", "employeeid", "employeenumber", "physicalDeliveryofficename", "telephonenumber", "otherTelephone", "mail", "wwwHomePage", "url", "streetAddress", "PostOfficeBox", "l", "st", "postalcode", "co", "userprincipalName", "sAMAccountName", "userworkstations", "memberOf", "whenCreated", "whenChanged", "uSNCreated", "uSNChanged"}

                Case "Foreign Security Principals"
                    vntAvailAttObjDisplayName = New Object() {"Object Name", "Description", "Member Of", "Created", "Modified", "Original USN", "Current USN"}
                    p_vntAvailAttObjDisplayAttObjName = New Object() {"name", "description", "memberOf", "whenCreated", "whenChanged", "uSNCreated", "uSNChanged"}

                Case "WMI Filters"
                    vntAvailAttObjDisplayName = New Object() {"Object Name", "Description", "Unique Id", "Author", "Created", "Modified"}
                    ' WMI filters use their own msWMI attribute names for name, description, ID
                    ' and author, and offer no USN columns.
                    p_vntAvailAttObjDisplayAttObjName = New Object() {"msWMI-Name", "mswmi-parm1", "msWMI-ID", "mswmi-author", "whenCreated", "whenChanged"}

                Case "Password Settings Objects"
                    vntAvailAttObjDisplayName = New Object() {"Object Name", "Description", "Account Lockout Threshold (Invalid logon attempts)", "Minimum Password Length (characters)", "Password History Length (Passwords remembered)", "Precedence", "Created", "Modified", "Original USN", "Current USN"}
                    p_vntAvailAttObjDisplayAttObjName = New Object() {"name", "description", "msds-LockoutThreshold", "msds-MinimumPasswordLength", "msds-PasswordHistoryLength", "msDS-PasswordSettingsPrecedence", "whenCreated", "whenChanged", "uSNCreated", "uSNChanged"}

                Case StrSelectObject
                    vntAvailAttObjDisplayName = New Object() {"Object Name", "Description", "E-mail", "Created", "Modified"}
                    ' The placeholder still gets a small generic attribute set, so conditions can
                    ' be written before a specific type is chosen.
                    p_vntAvailAttObjDisplayAttObjName = New Object() {"name", "description", "mail", "whenCreated", "whenChanged"}
            End Select
            ' Nothing when the text matches no case. Callers that pass it to UBound then raise an
            ' exception, which they log.
            Return vntAvailAttObjDisplayName
        End Function

        '=============================================================================================================================================
        ' Name       	: CboAvailableObjects_SelectedIndexChanged()
        ' Purpose   	: Clear data for all components if another object is selected in the main Available Objects combo
        ' Called From  	: ReportCriteria
        '=============================================================================================================================================
        Private Sub CboAvailableObjects_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AvailableObjectsCombo.SelectedIndexChanged

            ' Removes any balloon tip shown through HelpToolTip, since it relates to the previous
            ' object type.
            HelpToolTip.RemoveAll()

            mvntAvailAttObjDisplayNameType = Nothing
            mvntAvailableObjectAttObjNames = Nothing
            ConditionsListBox.Items.Clear()
            ManualQueryTextBox.Text = String.Empty
            ' Emptied before refilling because Dictionary.Add throws on a key that already exists.
            mHashtblADObjectType.Clear()
            ' Tells the model the object type changed. Activate resets this after its own
            ' programmatic selections.
            Me.mReportCriteriaModel.IsSelectedObjectChanged = True

            Try

                'Getting the fields of the selected view
                mvntAvailAttObjDisplayNameType = GetAvailableObjClassAttObjName(AvailableObjectsCombo.SelectedItem, mvntAvailableObjectAttObjNames)

                ' Builds one key per display name, e.g. "Users-E-mail" mapping to "mail". For an
                ' unlisted combo text the arrays are Nothing, UBound throws, the Catch logs it,
                ' and the dictionary stays empty.
                For mintAttributeCounter = 0 To UBound(mvntAvailAttObjDisplayNameType)
                    mHashtblADObjectType.Add(AvailableObjectsCombo.SelectedItem & "-" & mvntAvailAttObjDisplayNameType(mintAttributeCounter), CStr(mvntAvailableObjectAttObjNames(mintAttributeCounter)))
                Next
                mvntAvailAttObjDisplayNameTypeTemp = mvntAvailAttObjDisplayNameType

                'loading the attributes
                If Not IsNothing(mvntAvailAttObjDisplayNameTypeTemp) Then

                    ' When data types cannot be prepared, FieldList and FieldDataTypeList keep
                    ' their previous values.
                    If ReportFunctions.PrepareFieldDataTypeList(mvntAvailAttObjDisplayNameTypeTemp, mvntFieldDataTypesTemp, Nothing) Then

                        mReportCriteriaInfo.FieldDataTypeList = mvntFieldDataTypesTemp

                        mReportCriteriaInfo.FieldList = mvntAvailAttObjDisplayNameTypeTemp

                    End If
                End If

            Catch objError As Exception
                StartupHelpers.WriteToLog(Err.Number, Err.Description, ViewKey, "cboAvailableObjects_SelectedIndexChanged", "")

            End Try

        End Sub

        ''' <summary>
        ''' Example with Users selected: lines "[Object Name] starts with 'ab'", "A [Description] =
        ''' 'x'" and "O [E-mail] contains 'q'" give the terms (name=ab*), (description=x) and
        ''' (mail=*q*). The result is (|(&amp;(name=ab*)(description=x))(mail=*q*)), which
        ''' SetLdapStringForSelectedObjects then wraps with the object class.
        ''' </summary>
        Private Sub SetSelObjType()
            '======================================================================================

            'Creates the A(or O) sub query for each line of the filter condition sequentially

            Dim strCriteria As String = String.Empty
            Dim strConditionPart As String = String.Empty
            Dim blnAndCondition As Boolean = False
            Dim blnORCondition As Boolean = False
            Dim mstrAndNotcollection As New List(Of String)
            Dim mstrOrNotcollection As New List(Of String)
            Dim tempString As String = String.Empty
            Dim Separator As String = String.Empty
            Dim strAndFilterCriteria As String = String.Empty
            Dim strANDString As String = String.Empty
            Dim strORString As String = String.Empty
            Dim strOrFilterCriteria As String = String.Empty
            Dim strTempFilterString As String
            Dim index As Integer
            Dim lenStrFilters As Integer

            Try

                ' An empty list leaves every collection empty. SetLdapStringForSelectedObjects
                ' then receives an empty condition string.
                For intRows As Integer = 0 To ConditionsListBox.Items.Count - 1

                    strCriteria = ConditionsListBox.Items(intRows)

                    'It has no nested brackets
                    lenStrFilters = strCriteria.IndexOf("[")
                    ' The display name is taken from the first "[" to the last "]". Everything
                    ' after that last "]" is the operator part.
                    index = strCriteria.LastIndexOf("]")
                    ' For "A [Object Name] = 'x'", the start index is 2 and the end index is 14,
                    ' giving "Object Name".
                    strCriteria = strCriteria.Substring(lenStrFilters + 1, index - 1 - lenStrFilters)

                    ' Maps the display name to its LDAP attribute through the dictionary built for
                    ' the current combo text.
                    strTempFilterString = ReturnAttributeValue(strCriteria)

                    'To get the remaining part
                    strCriteria = ConditionsListBox.Items(intRows)
                    ' For "A [Description] = 'x'" this yields " = 'x'". GetOperator expects a
                    ' leading space before the operator.
                    strConditionPart = strCriteria.Substring(index + 1)

                    ' GetOperator rewrites strTempFilterString ByRef into the filter body, e.g.
                    ' "description=x". Its return value is not used.
                    GetOperator(strConditionPart, strTempFilterString)
                    strTempFilterString = "(" & strTempFilterString & ")"

                    strCriteria = ConditionsListBox.Items(intRows)

                    ' Only the very first character decides the group. A line starting with
                    ' neither A nor O becomes the lead term. If several such lines exist, only the
                    ' last one is kept.
                    If strCriteria.IndexOf("A") = 0 Then
                        blnAndCondition = True
                    Else
                        blnAndCondition = False
                    End If

                    If strCriteria.IndexOf("O") = 0 Then
                        blnORCondition = True
                    Else
                        blnORCondition = False
                    End If

                    If blnAndCondition Then
                        mstrAndNotcollection.Add(strTempFilterString)
                    Else

                        If blnORCondition Then
                            mstrOrNotcollection.Add(strTempFilterString)
                        Else

                            tempString = strTempFilterString

                        End If

                    End If

                Next intRows


                For Each Str As String In mstrAndNotcollection
                    strANDString &= Str
                Next

                ' With no A lines, the lead term stands alone without an (& wrapper.
                If String.IsNullOrEmpty(strANDString) Then
                    strAndFilterCriteria = tempString & strANDString

                Else

                    ' The lead term and every A term are combined with AND, e.g.
                    ' "(&(name=ab*)(description=x))".
                    strAndFilterCriteria = "(&" & tempString & strANDString & ")"

                End If


                For Each Str As String In mstrOrNotcollection
                    strORString &= Str
                Next

                If String.IsNullOrEmpty(strORString) Then
                    strOrFilterCriteria = strAndFilterCriteria & strORString
                Else

                    ' Each O term is ORed against the whole AND group, not against a single
                    ' neighbouring term.
                    strOrFilterCriteria = "(|" & strAndFilterCriteria & strORString & ")"

                End If

                ' Stores the result, with the object-class clause, in mstrLDAPQuery.
                SetLdapStringForSelectedObjects(strOrFilterCriteria)

            Catch ex As Exception
                StartupHelpers.WriteToLog(Err.Number, Err.Description, ViewKey, "LoadADObjectsToCombo()", "")
            End Try


        End Sub

        ''' <summary>
        ''' Looks up the attribute name for a display name under the current combo text. When no key
        ''' matches, TryGetValue sets the result to Nothing, and GetOperator then builds a term with
        ''' no attribute name.
        ''' </summary>
        Private Function ReturnAttributeValue(ByVal strDisplayName As String) As String
            Dim strAttributeName As String = String.Empty

            mHashtblADObjectType.TryGetValue(AvailableObjectsCombo.SelectedItem & "-" & strDisplayName, strAttributeName)

            Return strAttributeName
        End Function

        ''' <summary>
        ''' Splits the text after the bracketed name into an operator and a value, then replaces
        ''' strAttribute with the matching LDAP filter body. The caller adds the outer parentheses.
        ''' The filter text reaches the caller only through ByRef strAttribute.
        ''' </summary>
        Private Function GetOperator(ByVal strCondition As String, ByRef strAttribute As String) As String
            Dim arrOperatorChars As Char()
            Dim intValueStart As Short = 0
            Dim strOperator As String
            Dim strReturn As String = Nothing
            Dim intOperatorStart As Short
            Dim strValue As String
            Dim strUnused As String
            Dim tsOffset As TimeSpan

            ' The operator starts at the first of these characters. The letters s, d, c and e
            ' cover the first letters of the word operators such as "starts with", "does not
            ' contain", "contains" and "ends with".
            arrOperatorChars = New Char() {"s"c, "d"c, "c"c, "e"c, "="c, "<"c, "<"c, ">"c, "<"c, ">"c}
            strUnused = String.Empty
            strValue = String.Empty
            tsOffset = New TimeSpan(530L)

            ' For " contains 'q'" this is index 1, the "c".
            intOperatorStart = CShort(strCondition.IndexOfAny(arrOperatorChars))

            ' A single quote marks a text value and takes precedence over a "#", which marks a
            ' date value.
            If strCondition.Contains("'") Then
                intValueStart = CShort(strCondition.IndexOf("'"))
            ElseIf strCondition.Contains("#") Then
                intValueStart = CShort(strCondition.IndexOf("#"))
            End If

            If strCondition.Contains("'") Then
                strValue = strCondition.Substring(strCondition.IndexOf("'") + 1)
                strValue = strValue.Replace("'", "")
                ' The operator runs from its start to just before the space preceding the quote.
                ' For " >= '5'", start 1 and quote 4 give length 2, so ">=".
                strOperator = strCondition.Substring(intOperatorStart, intValueStart - 1 - intOperatorStart)
            ElseIf strCondition.Contains("#") Then
                strValue = strCondition.Substring(strCondition.IndexOf("#") + 1)
                strValue = strValue.Replace("#", "")
                ' A date between # marks is converted to DateTime using the current culture and
                ' then to UTC. It comes back as 14 digits in yyyyMMddHHmmss form,
                ' and the ".0Z" suffix is added here.
                strValue = FormatLdapDate(CDate(strValue).ToUniversalTime(), tsOffset) & ".0Z"
                strOperator = strCondition.Substring(intOperatorStart, intValueStart - 1 - intOperatorStart)
            Else
                ' Without quote or "#", the operator is the single character at intOperatorStart.
                ' Length - 2 covers the rest of the string when that character sits at index 1, as
                ' in " =5", giving "5".
                strValue = strCondition.Substring(intOperatorStart + 1, strCondition.Length - 2)
                strOperator = strCondition.Substring(intOperatorStart, 1)
            End If

            ' Converted before the operator is chosen, so the = and <> branches below see the
            ' extensible-match form instead of the user's text.
            If String.Equals(strAttribute, "groupType", StringComparison.CurrentCultureIgnoreCase) Then
                ConvertGroupTypeValue(strValue)
            End If

            Select Case strOperator
                Case "="
                    If String.Equals(strAttribute, "groupType", StringComparison.CurrentCultureIgnoreCase) Then
                        If strValue.StartsWith("!") Then
                            ' A converted value starting with "!" negates the whole term. For
                            ' example, "distribution" gives
                            ' "!(groupType:1.2.840.113556.1.4.803:=2147483648)" once the caller
                            ' adds the outer parentheses.
                            strAttribute = "!(" & strAttribute & strValue.Substring(1) & ")"
                        Else
                            strAttribute = strAttribute & strValue
                        End If
                    ElseIf String.Equals(strValue, "w*", StringComparison.InvariantCultureIgnoreCase) Then
                        ' A value of "w*" is expanded into an OR over msDS-Behavior-Version values
                        ' 0 to 6 and no longer mentions strAttribute.
                        strAttribute = "|(msDS-Behavior-Version=0)(msDS-Behavior-Version=1)(msDS-Behavior-Version=2)(msDS-Behavior-Version=3)(msDS-Behavior-Version=4)(msDS-Behavior-Version=5)(msDS-Behavior-Version=6)"
                    Else
                        strAttribute = strAttribute & "=" & strValue
                    End If
                Case "<>"
                    If String.Equals(strAttribute, "groupType", StringComparison.CurrentCultureIgnoreCase) Then
                        If strValue.StartsWith("!") Then
                            ' For <>, the negation flips the other way: a value already starting
                            ' with "!" is used without it, and any other value gains a leading
                            ' "!".
                            strAttribute = strAttribute & strValue.Substring(1)
                        Else
                            strAttribute = "!" & strAttribute & strValue
                        End If
                    ElseIf String.Equals(strValue, "w*", StringComparison.InvariantCultureIgnoreCase) Then
                        strAttribute = "!(|(msDS-Behavior-Version=0)(msDS-Behavior-Version=1)(msDS-Behavior-Version=2)(msDS-Behavior-Version=3)(msDS-Behavior-Version=4)(msDS-Behavior-Version=5)(msDS-Behavior-Version=6))"
                    Else
                        strAttribute = "!" & strAttribute & "=" & strValue
                    End If
                Case ">"
                    ' LDAP filters only define >= and <=, so a strict "greater than" is written as
                    ' >= AND NOT =. For example, "uSNChanged > '100'" gives
                    ' "&(uSNChanged>=100)(!(uSNChanged=100))".
                    strAttribute = "&(" & strAttribute & ">=" & strValue & ")(!(" & strAttribute & "=" & strValue & "))"
                Case "<"
                    ' A strict "less than" uses the same pairing with <=.
                    strAttribute = "&(" & strAttribute & "<=" & strValue & ")(!(" & strAttribute & "=" & strValue & "))"
                Case ">="
                    strAttribute = strAttribute & ">=" & strValue
                Case "<="
                    strAttribute = strAttribute & "<=" & strValue
                Case "starts with"
                    ' Wildcard placement: "starts with" puts * after the value, "ends with" puts
                    ' it before, and "contains" puts it on both sides. The negated forms add a
                    ' leading "!".
                    strAttribute = strAttribute & "=" & strValue & "*"
                Case "ends with"
                    strAttribute = strAttribute & "=*" & strValue
                Case "doesnot starts with"
                    strAttribute = "!" & strAttribute & "=" & strValue & "*"
                Case "doesnot ends with"
                    strAttribute = "!" & strAttribute & "=*" & strValue
                Case "contains"
                    strAttribute = strAttribute & "=*" & strValue & "*"
                Case "does not contain"
                    strAttribute = "!" & strAttribute & "=*" & strValue & "*"
            End Select

            ' Always returns Nothing, because strReturn is never assigned.
            Return strReturn
        End Function

        ''' <summary>
        ''' Wraps the condition string in an AND with an object-class clause. The clause's form
        ''' depends on GetProgIDClassNameForTab's result for the combo text, while the class value
        ''' comes from ReturnSelectedObjectLdapQuery.
        ''' </summary>
        Private Sub SetLdapStringForSelectedObjects(ByVal strFilterConditionString As String)

            Dim strFilterCriteriaLdapQuerystring As String = String.Empty
            Dim dstrObjclsname As String = String.Empty
            Dim strObjectClass As String = String.Empty

            'Get the ADO class of the Selected Object Type
            dstrObjclsname = ReportFunctions.GetProgIDClassNameForTab(AvailableObjectsCombo.SelectedItem)

            strObjectClass = ReturnSelectedObjectLdapQuery(AvailableObjectsCombo.SelectedItem)

            ' Computer objects in Active Directory also carry objectclass user, so the
            ' objectCategory=person term keeps them out of user results.
            If String.Compare(dstrObjclsname, "user", True) = 0 Then

                strFilterCriteriaLdapQuerystring = "(&(objectCategory=person)(objectclass=" & strObjectClass & "))"

            ElseIf String.IsNullOrEmpty(dstrObjclsname) Then
                ' An empty class name matches objects of any class.
                strFilterCriteriaLdapQuerystring = "(objectclass=*)"

            Else

                strFilterCriteriaLdapQuerystring = "(objectclass=" & strObjectClass & ")"
            End If

            ' For Groups with one condition this gives "(&(objectclass=group)(name=ab*))". With no
            ' conditions it gives "(&(objectclass=group))".
            mstrLDAPQuery = "(&" & strFilterCriteriaLdapQuerystring & strFilterConditionString & ")"

        End Sub

        ''' <summary>
        ''' Produces the final query Save stores. Manual text is ANDed with the built query.
        ''' Otherwise the built query is kept when conditions exist, or replaced with a class-only
        ''' filter when they do not.
        ''' </summary>
        Private Function GetLdapStringForSelectedObject() As String
            Dim strManualQuery As String = String.Empty
            Dim strObjectClass As String = String.Empty

            strObjectClass = ReturnSelectedObjectLdapQuery(AvailableObjectsCombo.SelectedItem)

            Try
                ' Manual text is concatenated as typed. It should already be a parenthesised
                ' filter for the (& wrapper to stay valid.
                If Not String.IsNullOrEmpty(ManualQueryTextBox.Text) Then

                    strManualQuery = ManualQueryTextBox.Text

                    If String.IsNullOrEmpty(mstrLDAPQuery) Then
                        ' Used alone when no query was built.
                        mstrLDAPQuery = strManualQuery
                    Else
                        mstrLDAPQuery = "(&" & mstrLDAPQuery & strManualQuery & ")"
                    End If

                ElseIf ConditionsListBox.Items.Count <> 0 Then
                    ' With conditions present, the value built by SetSelObjType during this Save
                    ' is kept unchanged.
                    mstrLDAPQuery = mstrLDAPQuery
                ElseIf String.Compare(strObjectClass, "user", True) = 0 Then
                    ' These branches replace the wrapper SetLdapStringForSelectedObjects produced
                    ' with no conditions, e.g. "(&(objectclass=group))" becomes
                    ' "(objectclass=group)".
                    mstrLDAPQuery = "(&(objectCategory=person)(objectclass=" & strObjectClass & "))"
                ElseIf String.Compare(strObjectClass, StrSelectObject, True) = 0 Then
                    ' ReturnSelectedObjectLdapQuery returns unmatched text unchanged, so the
                    ' placeholder text reaches this comparison and yields a filter for any class.
                    mstrLDAPQuery = "(objectclass=*)"
                ElseIf String.Compare(strObjectClass, "domainDNS", True) = 0 Then
                    ' Selecting Domain with no conditions or manual text matches all the object
                    ' classes listed here, not only domainDNS.
                    mstrLDAPQuery = "(|(objectclass=domainDNS)(objectclass=TrustedDomain)(objectclass=NTDSServer)(objectclass=RIDMasterFSMO)(objectclass=PDCEmulatorFSMO)(objectclass=InfrastructureMasterFSMO)(objectclass=SchemaMasterFSMO)(objectclass=DomainNamingMasterFSMO))"
                Else
                    mstrLDAPQuery = "(objectclass=" & strObjectClass & ")"
                End If

            Catch ex As Exception
                StartupHelpers.WriteToLog(Err.Number, Err.Description, ViewKey, "LoadADObjectsToCombo()", "")
            End Try

            Return mstrLDAPQuery

        End Function


        ''' <summary>
        ''' Maps each combo display name to an LDAP objectClass value. Any other text, including the
        ''' placeholder, is returned as passed.
        ''' </summary>
        Private Function ReturnSelectedObjectLdapQuery(ByVal strObjectName As String) As String

            Select Case strObjectName

                Case "Domain"
                    strObjectName = "domainDNS"
                Case "Sites"
                    strObjectName = "site"
                Case "Organizational Units"
                    strObjectName = "OrganizationalUnit"
                Case "Computer Accounts"
                    strObjectName = "computer"

                Case "Users"
                    strObjectName = "user"

                Case "Groups"
                    strObjectName = "group"

                Case "Contacts"
                    strObjectName = "contact"

                Case "Foreign Security Principals"
                    strObjectName = "ForeignSecurityPrincipal"

                Case "WMI Filters"
                    strObjectName = "msWMI-Som"
                Case "Password Settings Objects"
                    strObjectName = "msds-passwordsettings"

            End Select

            Return strObjectName

        End Function

        ''' <summary>
        ''' Formats the date as 14 digits, yyyyMMddHHmmss, for the generalized-time value
        ''' GetOperator builds. The caller adds the ".0Z" suffix.
        ''' </summary>
        Private Function FormatLdapDate(ByRef dtmValue As DateTime, ByVal tsOffset As TimeSpan) As Object
            ' The offset passed from GetOperator is positive, so the sign is "+".
            Dim strSign As String = CStr(IIf(TimeSpan.Compare(tsOffset, TimeSpan.Zero) = -1, "", "+"))
            ' The formatted date becomes the format string itself. Since it contains no {0}-style
            ' placeholders, the sign and offset arguments are ignored and the digits come back
            ' unchanged.
            Dim strFormatted As String = String.Format(dtmValue.ToString("yyyyMMddHHmmss"), strSign, tsOffset.Hours.ToString("00"), tsOffset.Minutes.ToString("00"))
            Return strFormatted
        End Function

        ''' <summary>
        ''' Lower-cases the value, then takes the first keyword found, in order, so "Universal
        ''' Security" matches "universal". Unmatched text becomes empty, leaving a bare "groupType"
        ''' term.
        ''' </summary>
        Private Sub ConvertGroupTypeValue(ByRef strValue As String)
            strValue = LCase(strValue)
            If strValue.Contains("universal") Then
                ' Each result is an LDAP extensible-match suffix appended directly to the
                ' attribute name, e.g. "groupType:1.2.840.113556.1.4.803:=8".
                strValue = ":1.2.840.113556.1.4.803:=8"
            ElseIf strValue.Contains("global") Then
                strValue = ":1.2.840.113556.1.4.803:=2"
            ElseIf strValue.Contains("local") Then
                strValue = ":1.2.840.113556.1.4.803:=4"
            ElseIf strValue.Contains("distribution") Then
                ' Only this value starts with "!". In GetOperator's = and <> branches that prefix
                ' decides whether the term is negated.
                strValue = "!:1.2.840.113556.1.4.803:=2147483648"
            ElseIf strValue.Contains("security") Then
                strValue = ":1.2.840.113556.1.4.803:=2147483648"
            Else
                strValue = String.Empty
            End If
        End Sub

        ''' <summary>
        ''' Shows strText as a balloon tooltip on objWindow. The selection handler's RemoveAll
        ''' clears any such tip when the object type changes.
        ''' </summary>
        Private Sub ShowBalloonTip(ByVal strText As String, ByRef objWindow As IWin32Window, Optional ByVal strTitle As String = "", Optional ByRef enmIcon As ToolTipIcon = ToolTipIcon.None)
            With HelpToolTip
                .ToolTipTitle = strTitle
                .ToolTipIcon = enmIcon
                .ShowAlways = False
                .IsBalloon = True
                .BackColor = Color.AliceBlue
                .Show(strText, objWindow)
            End With
        End Sub

    End Class

End Namespace
