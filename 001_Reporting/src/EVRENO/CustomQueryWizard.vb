' Runs a multi-step wizard form that collects the settings for a custom LDAP query and saves them
' when the user finishes. The constructor puts the connection details into a ReportSettings2
' object, and OnLoad passes that object, the container panel and this form to a WizardNavigator.
' The finish step reads the query, scope, fields and criteria back from the same object. Next and
' Back hand the move to the navigator, and each ViewActivated event refreshes the banner and the
' buttons from the active view. On Finish the criteria definition is renamed and filled in, and
' the query is stored through the Reporting helpers along a new-query path or an edit path.
' ISEditMode and CurrentNodeName are read from this form and from the settings object, so callers
' set them before showing the form.
Namespace EVRENO
Public Class CustomQueryWizard
    Inherits System.Windows.Forms.Form
    Implements Reporting.IFinisher

    ''' <summary>
    ''' Settings object shared across the wizard: the constructor, ISEditMode and CurrentNodeName
    ''' write into it, OnLoad hands it to the navigator, and GetAllSavedSettings reads it at finish;
    ''' it is released in FormClosed.
    ''' </summary>
    Dim objCustomQueryWizard_Vars As New Reporting.ReportSettings2
    Private m_blnIsFirstRun As Boolean = True
    ''' <summary>
    ''' Filled from the settings at finish, then overwritten field by field by
    ''' SetReportCriteriaObjectInfo before it is saved.
    ''' </summary>
    Dim mobjReportCriteriaInfo As Reporting.ReportDefinition ''FilterInfo
    Const MAIN_CAPTION As String = "Custom Query Wizard"
    Const SCOPE_FIELDS_CAPTION As String = ": Object Selection"
    Const FIELD_SELECTION_CAPTION As String = ": Field Selection"

    Const REPORT_CRITERIA_CAPTION As String = ": Report Criteria (Optional)"
    Const SAVE_REPORT_CAPTION As String = ": Save Report"

    Const SCOPE_FIELDS_DESCRIPTION_OBJECT_SELECTION As String = "Select the object for which you want to create a custom report."

    Const SCOPE_FIELDS_DESCRIPTION_EDIT_MODE As String = "You cannot modify the object associated with the custom report during edit operation." + vbCr + vbLf + "Click Next to proceed."

    Const SCOPE_FIELDS_DESCRIPTION_FIELDSELECTION As String = "Select a report from the Report Name drop-down list, and then select the fields from the list of Available Fields. To choose fields from another report, select a report from the Report Name drop-down list. You can order the selected fields using the arrow buttons."

    Const REPORT_CRITERIA_DESCRIPTION As String = "You may specify a criteria for the report to filter data. Click Edit Criteria to specify a criteria."

    Const SAVE_REPORT_DESCRIPTION As String = "Enter a name and description for the custom report."

    Const SAVE_REPORT_EDIT_MODE As String = "You cannot modify the custom report name during edit operation. However, you can modify the description."

    ''' <summary>
    ''' Backing field for CustomQueryName, which GetAllSavedSettings refreshes from the settings
    ''' object at finish.
    ''' </summary>
    Dim mstrCustomQueryName As String
    ''' <summary>
    ''' Filled at finish through GetAllSavedSettings, which receives this field ByRef, and then
    ''' passed to SaveCustomQueryDetails.
    ''' </summary>
    Dim mcolFieldList As Collection
    ''' <summary>
    ''' Kept equal to the settings object's IsEditMode by the ISEditMode setter.
    ''' </summary>
    Dim mblnIsEditMode As Boolean


#Region "Form Designer"
    ''' <summary>
    ''' Assigned only in OnLoad; WithEvents lets OnViewActivated handle ViewActivated on whichever
    ''' instance is assigned.
    ''' </summary>
    Friend WithEvents Navigator As Pelvera.Windows.Application.UI.NavigatorBase

    ''' <summary>
    ''' Raised only after a successful save, in both the new and the edit path, with the object
    ''' class name, display name and report name.
    ''' </summary>
    Public Event OnCustomReportSave(ByVal strObjectClassName As String, ByVal strObjectDisplayName As String, ByVal strReportName As String)

    'This event handler called on Next button click of the form.
    Private Sub OnNextButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles NextButton.Click

        ' The navigator picks the next view from the direction string; button states change in
        ' OnViewActivated, not here.
        Navigator.Navigate("next")

    End Sub

    'This event handler called on Back button click of the form.
    Private Sub OnBackButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles BackButton.Click
        Navigator.Navigate("back")
    End Sub

    ' Override the OnLoad event by specifying the initial view and
    ' transitions to use.
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Try
            ' ISEditMode must already be set by the caller at this point; here it only chooses the
            ' window title.
            If Me.ISEditMode Then
                Me.Text = "Edit Query"
            Else
                Me.Text = "New Query"
            End If
            ' Specify the initial view.
            Navigator = New WizardUI.WizardNavigator(ContainerPanel, objCustomQueryWizard_Vars, Me)

            ' Start the transitions.
            Navigator.StartNavigation()

        Catch ex As Exception

        Finally
            ' Calling the base OnLoad in Finally makes the Load event run even when setting up the
            ' navigator throws.
            MyBase.OnLoad(e)

        End Try
    End Sub
#End Region

#Region "Navigator"


    ''' <summary>
    ''' Runs each time the navigator activates a view, and builds the banner and the button states
    ''' from the event arguments.
    ''' </summary>
    Private Sub OnViewActivated(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ViewActivatedEventArgs) Handles Navigator.ViewActivated
        Dim strStepNum As String = String.Empty
        Dim MyFormView As Pelvera.Windows.Application.UI.FormView

        MyFormView = e.View

        ' Steps in the event arguments are zero-based, and + binds tighter than &, so CurrentStep
        ' 0 with MaxStep 3 gives "Step 1 of 4: ".
        strStepNum = "Step " & e.CurrentStep + 1 & " of " & e.MaxStep + 1 & ": "

        ' Without a view the title keeps its previous text, but the description below is always
        ' replaced.
        If MyFormView IsNot Nothing Then BannerTitleLabel.Text = strStepNum & Space(1) & MyFormView.Title

        BannerDescriptionLabel.Text = e.BannerDescription

        ' With no active view only Cancel stays enabled, so the user can still close the wizard.
        If e.View Is Nothing Then
            BackButton.Enabled = False
            NextButton.Enabled = False
            FinishButton.Enabled = False
            TaskCancelButton.Enabled = True
        Else
            Dim transitions As Pelvera.Windows.Application.UI.IWizardViewTransition
            ' The active view is converted to IWizardViewTransition, and its four Supports flags
            ' drive the four buttons one to one.
            transitions = e.View
            FinishButton.Enabled = transitions.SupportsFinish
            TaskCancelButton.Enabled = transitions.SupportsCancel
            BackButton.Enabled = transitions.SupportsBack
            NextButton.Enabled = transitions.SupportsNext
        End If
    End Sub

    ' Finish - clean up and close wizard.
    Public Sub Finish() Implements Reporting.IFinisher.Finish

    End Sub
#End Region



    ''' <summary>
    ''' Saves the query in three stages: reading every setting out of the shared object, rewriting
    ''' the criteria definition with the final report name, and then writing the query, its details
    ''' and its criteria.
    ''' </summary>
    Private Sub FinishButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FinishButton.Click
        Dim lvwSelectedFields As ListView
        Dim strLDAPFilter As String = String.Empty
        Dim strScope As String = String.Empty
        Dim strOneLevel As String = String.Empty
        Dim strDescription As String = String.Empty
        Dim strObjectDisplayName As String = String.Empty
        Dim ManualQuerybyUser As String = String.Empty
        Dim strReportName As String = String.Empty
        Dim strObjectClassName As String = String.Empty
        Dim blnSaved As Boolean = False

        Try
            ' A False result means the active view refused to finish; nothing is read or saved and
            ' the wizard stays open.
            If Navigator.Navigate("finish") = False Then
                Return
            End If

            ' strObjectClassName is passed ByVal, so it stays empty here and is taken from the
            ' settings object a few lines below.
            Call GetAllSavedSettings(strReportName, strLDAPFilter, strScope, ManualQuerybyUser, strOneLevel, strDescription, strObjectDisplayName, strObjectClassName, _
                                     mcolFieldList, lvwSelectedFields, mobjReportCriteriaInfo)
            ''Update the reportcriteriainfo object with the volatile filter name where the actual volatile filtername  is replced by the filtername created and set to the object with in 
            ''the view.
            Dim stRFilterCriteriaName As String = mobjReportCriteriaInfo.FilterCriteriaName
            ' The views store a criteria name built on this placeholder, because the report name
            ' is not known until the last step. For example, a criteria name of
            ' "__@EVRENOVolatileFilter@__" for a report named "Locked Users" becomes "Locked
            ' Users".
            If InStr(stRFilterCriteriaName, "__@EVRENOVolatileFilter@__") > 0 Then

                stRFilterCriteriaName = Replace(stRFilterCriteriaName, "__@EVRENOVolatileFilter@__", strReportName)

            End If

            ' Rewrites the definition with its own dirty flag, criteria and field lists, the
            ' renamed criteria name, the report name as both ID and display name, and the
            ' ReportTypeObjectBasedCustomReport type.
            Call SetReportCriteriaObjectInfo(mobjReportCriteriaInfo, mobjReportCriteriaInfo.IsDirty, mobjReportCriteriaInfo.ReportCriteria, _
                                              stRFilterCriteriaName, mobjReportCriteriaInfo.FieldList, mobjReportCriteriaInfo.FieldDataTypeList, strReportName, strReportName, _
                                              EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedCustomReport)

            strObjectClassName = objCustomQueryWizard_Vars.ObjectName
            If Me.ISEditMode = False Then
                ' A new query is first registered with its name, description, class and the
                ' settings file path; its details are stored only if that succeeds.
                If Reporting.StartupHelpers.SaveCustomQuery(strReportName, strDescription, strObjectClassName, "9.0.00", EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src")) Then

                    If Reporting.StartupHelpers.SaveCustomQueryDetails(strReportName, strLDAPFilter, strScope, strOneLevel, objCustomQueryWizard_Vars.DomainName, _
                           objCustomQueryWizard_Vars.HostName, ManualQuerybyUser, strDescription, strObjectClassName, strObjectDisplayName, lvwSelectedFields, mcolFieldList) Then

                        ' Criteria are saved only when the name is not blank; Trim makes a name of
                        ' spaces count as blank.
                        If Not String.IsNullOrEmpty(Trim(stRFilterCriteriaName)) Then
                            Call Reporting.ReportFunctions.SaveReportCriteria(mobjReportCriteriaInfo)
                        End If

                        ' The link is stored with the ReportTypeObjectBasedCustomQuery type, while
                        ' the definition itself was stamped ReportTypeObjectBasedCustomReport
                        ' above.
                        Call Reporting.ReportFunctions.SetReportCriteriaInfo(String.Empty, strReportName, CInt(EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedCustomQuery), stRFilterCriteriaName)

                        MsgBox("Custom query created successfully.", MsgBoxStyle.Information, "EVRENO")
                        RaiseEvent OnCustomReportSave(strObjectClassName, strObjectDisplayName, strReportName)
                        blnSaved = True
                    End If

                End If

            Else
                ' The edit path does not call SaveCustomQuery; it rewrites the details and then
                ' updates the description, manual query, scope and one-level setting in the
                ' settings file.
                If Reporting.StartupHelpers.SaveCustomQueryDetails(strReportName, strLDAPFilter, strScope, strOneLevel, objCustomQueryWizard_Vars.DomainName, _
                           objCustomQueryWizard_Vars.HostName, ManualQuerybyUser, strDescription, strObjectClassName, strObjectDisplayName, lvwSelectedFields, mcolFieldList) Then
                    Reporting.ReportFunctions.SetCustomQueryDescription(EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"), strReportName, strDescription, _
                                                     ManualQuerybyUser, strScope, strOneLevel)
                    If Not String.IsNullOrEmpty(Trim(stRFilterCriteriaName)) Then
                        Call Reporting.ReportFunctions.SaveReportCriteria(mobjReportCriteriaInfo)
                    End If
                    ' When the settings object holds no criteria, an empty criteria name is passed
                    ' to SetReportCriteriaInfo.
                    If objCustomQueryWizard_Vars.ReportCriteriaInfo.ReportCriteria Is Nothing Then

                        stRFilterCriteriaName = String.Empty
                    End If
                    Call Reporting.ReportFunctions.SetReportCriteriaInfo(String.Empty, strReportName, CInt(EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedCustomQuery), stRFilterCriteriaName)

                    MsgBox(Reporting.ReportFunctions.Quotes(strReportName) + " has been updated.", MsgBoxStyle.Information, "EVRENO")
                    RaiseEvent OnCustomReportSave(strObjectClassName, strObjectDisplayName, strReportName)
                    blnSaved = True
                End If

            End If
            ' The dialog closes with OK only when the save calls succeeded; otherwise it stays open.
            If blnSaved Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Else
                ' Reached only when a save helper returned False; exceptions skip this message and
                ' go to the log.
                MsgBox("The custom query could not be saved.", MsgBoxStyle.Exclamation, "EVRENO")
            End If

        Catch ex As Exception
            ' Inside a Catch block the Err object reflects the caught exception, so its number and
            ' description are logged.
            Call Reporting.StartupHelpers.WriteToLog(Err.Number, Err.Description, "Custom Query Wizard", "FinishButton_Click", "")
        End Try




    End Sub
    Property CustomQueryName() As String
        Get
            Return mstrCustomQueryName
        End Get
        Set(ByVal value As String)
            mstrCustomQueryName = value
        End Set
    End Property
    ''' <summary>
    ''' Copies each saved setting into the ByRef outputs and also updates CustomQueryName; on an
    ''' exception the outputs not yet reached keep their earlier values.
    ''' </summary>
    Private Sub GetAllSavedSettings(ByRef strReportName As String, ByRef strLDAPFilter As String, ByRef strScope As String, ByRef ManualQuerybyUser As String, ByRef strOneLevel As String, _
                                    ByRef strDescription As String, ByRef strObjectDisplayName As String, ByVal strObjectClassName As String, ByRef mcolFieldList As Collection, ByRef lvwSelectedFields As ListView, ByRef mobjReportCriteria As Reporting.ReportDefinition)

        Try
            CustomQueryName = objCustomQueryWizard_Vars.CustomQueryName
            strReportName = CustomQueryName
            strLDAPFilter = objCustomQueryWizard_Vars.LDAPQuery
            strScope = objCustomQueryWizard_Vars.Scope
            strOneLevel = objCustomQueryWizard_Vars.OneLevel
            strDescription = objCustomQueryWizard_Vars.CustomQueryDescription
            ManualQuerybyUser = objCustomQueryWizard_Vars.ManualQuerybyUser
            strObjectDisplayName = objCustomQueryWizard_Vars.ObjectDisplayName
            lvwSelectedFields = objCustomQueryWizard_Vars.lvwSelectedFields
            mcolFieldList = objCustomQueryWizard_Vars.SelectedFieldList
            mobjReportCriteria = objCustomQueryWizard_Vars.ReportCriteriaInfo

        Catch ex As Exception
            Call Reporting.StartupHelpers.WriteToLog(Err.Number, Err.Description, "Custom Query Wizard", " GetAllSavedSettings", "")

        End Try

    End Sub

    ''' <summary>
    ''' Assigns the positional values to the definition in a fixed order, converting from Object on
    ''' assignment; a Nothing definition is left unchanged, and a failed conversion is logged after
    ''' the earlier properties are already set.
    ''' </summary>
    Private Sub SetReportCriteriaObjectInfo(ByRef mobjReportCriteriaInfo As Reporting.ReportDefinition, Optional ByVal value_1 As Object = Nothing, Optional ByVal value_2 As Object = Nothing, Optional ByVal value_3 As Object = Nothing, _
                                      Optional ByVal value_4 As Object = Nothing, Optional ByVal value_5 As Object = Nothing, Optional ByVal value_6 As Object = Nothing, _
                                      Optional ByVal value_7 As Object = Nothing, Optional ByVal value_8 As Object = Nothing)
        Try
            If Not mobjReportCriteriaInfo Is Nothing Then

                'This is work-around done to resolve the nullable boolean issue where setting this false to null on parameter list is not possible.
                mobjReportCriteriaInfo.IsDirty = value_1
                mobjReportCriteriaInfo.ReportCriteria = value_2
                If Not IsNothing(value_2) Then
                    ' value_2 is ByVal, so clearing it affects only this local; the definition
                    ' keeps the reference assigned above.
                    value_2 = Nothing
                End If
                mobjReportCriteriaInfo.FilterCriteriaName = value_3

                mobjReportCriteriaInfo.FieldList = value_4
                If Not IsNothing(value_4) Then
                    value_4 = Nothing
                End If
                mobjReportCriteriaInfo.FieldDataTypeList = value_5
                If Not IsNothing(value_5) Then
                    value_5 = Nothing
                End If
                ' The finish step passes the report name for both the ID and the display name.
                mobjReportCriteriaInfo.ReportID = value_6
                mobjReportCriteriaInfo.ReportDisplayName = value_7
                mobjReportCriteriaInfo.ReportType = value_8

            End If

        Catch ex As Exception
            Call Reporting.StartupHelpers.WriteToLog(Err.Number, Err.Description, "Custom Query Wizard", "SetReportCriteriaObjectInfo", "")
        End Try
    End Sub
    Private Sub CustomQueryWizard_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Drops the reference to the shared settings after the form has closed.
        objCustomQueryWizard_Vars = Nothing
    End Sub
    Public Sub New(ByVal HostName As String, ByVal DomainName As String, ByVal DomainDNSName As String, ByVal UserName As String, ByVal Password As String)
        ' InitializeComponent runs first so the designer controls exist before anything else uses
        ' them.
        Me.InitializeComponent()
        ' Connection details and credentials go into the settings object that OnLoad later hands
        ' to the navigator.
        With objCustomQueryWizard_Vars
            .HostName = HostName
            .DomainName = DomainName
            .UserName = UserName
            .Password = Password
            .DNSName = DomainDNSName
        End With

        mstrSelectedScope = ""
    End Sub

    Property ISEditMode() As Boolean
        Get
            Return mblnIsEditMode
        End Get
        Set(ByVal blnLoadFromSavedSetting As Boolean)
            ' The flag is mirrored into the settings object, so it travels with the object handed
            ' to the navigator.
            mblnIsEditMode = blnLoadFromSavedSetting
            objCustomQueryWizard_Vars.IsEditMode = blnLoadFromSavedSetting
        End Set


    End Property

    ''Sets the node name while opening the query in edit mode.

    WriteOnly Property CurrentNodeName() As String

        Set(ByVal value As String)
            ' GetAllSavedSettings later reads this value as the report name, so in edit mode it
            ' names the query being updated.
            objCustomQueryWizard_Vars.CustomQueryName = value
        End Set
    End Property


    Dim mstrSelectedScope As String

End Class

End Namespace
