' Lets the user choose whether a power search is saved, and under what name and description, then
' writes those choices onto the PowerSearchSettings object handed to the constructor. OnLoad sets
' up the controls for edit mode, create mode or neither. Activate renders a summary of the
' settings into the rich text box. Validate checks the name and then calls Save. Save reads the
' controls through SetSearchParam and copies the results onto the settings object, and it runs
' again whenever the page is left.
Imports EVRENOManager60
Imports EVRENOManager60.Support
Imports EVRENOManager60.Support.Common
Imports Reporting

Namespace EVRENO
Public Class SaveSearch
    Inherits Pelvera.Windows.Application.UI.FormView
    Implements Pelvera.Windows.Application.UI.IWizardViewTransition
    Implements IPowerSearchWizardEdit

    ''' <summary>
    ''' Settings shared with the rest of the wizard: read by FillView and Activate, written by Save.
    ''' </summary>
    Private mSearchInput As PowerSearchSettings
    Private mSearchName As String = String.Empty
    Private mSearchDescription As String = String.Empty
    Private mIsSave As Boolean
    Friend Sub New(ByVal powerInput As PowerSearchSettings, ByVal viewName As String)
        MyBase.New(viewName)
        mSearchInput = powerInput
        ' This call is required by the Pelvera Form Designer.
        InitializeComponent()

    End Sub

#Region "Wizard Implementations"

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
            ' Back is offered only when the navigator reports a non-empty previous view name.
            Return Navigator.PreviousViewName <> String.Empty
        End Get
    End Property

    Public ReadOnly Property SupportsNext() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
        Get
            Return Navigator.NextViewName <> String.Empty
        End Get
    End Property

    Public ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
        Get
            Return False
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' Edit mode loads the stored name and description. Create mode forces saving on and locks
        ' the check box. Any other mode starts with the name and description boxes disabled.
        If mSearchInput.IsEditMode Then
            FillView()
        ElseIf mSearchInput.WizardMode = EVRENOManager60.Support.Common.WizardEditModeEnum.ModeCreate Then
            SaveCheckBox.Checked = True
            SaveCheckBox.Enabled = False
        Else
            FillSaveViewControls(False)
        End If

        ' The base load runs only after the controls are in their starting state.
        MyBase.OnLoad(e)
    End Sub

    Public Overrides Sub Activate()

        ' Cleared first so each activation rebuilds the summary from an empty box.
        rtxtSummary.Clear()
        ReportFunctions.InitializeRichTextBoxForPowerSearch(mSearchInput, rtxtSummary, Nothing, ReportConstants.PermissionsDisplayMode.ShowAll)
        MyBase.Activate()

    End Sub

    Public Overrides Function Validate() As Boolean

        If Not ValidateView() Then
            ' This fails only when saving is ticked and the trimmed name is empty.
            MsgBox("Enter search name.", MsgBoxStyle.Information, "EVRENO")
            Return False
        End If

        'Save the property values into the search settings object
        Save()
        ' Save runs before the base validation, so the settings already hold the page's values.
        Return MyBase.Validate()
    End Function

    Public Overrides Sub Save()
        ' The fields are refreshed from the controls first; without this the settings would
        ' receive whatever the last call left behind.
        SetSearchParam()
        mSearchInput.IsSave = mIsSave
        mSearchInput.SearchName = mSearchName
        mSearchInput.SearchDescription = mSearchDescription

        MyBase.Save()
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        MyBase.OnLeave(e)
        ' Leaving the page by any route writes the values. Running Save again after Validate is
        ' harmless because it re-reads the same controls.
        Save()
    End Sub

#End Region
#Region "Private Routines"


    ''' <summary>
    ''' Set Search Params
    ''' </summary>
    Private Sub SetSearchParam()
        ' Saving follows the check box state. With the box unticked the search is marked unsaved
        ' and given a placeholder name.
        If SaveCheckBox.Checked Then
            mIsSave = True
            ' Trimmed, so "  Q3  " is stored as "Q3".
            mSearchName = SearchNameBox.Text.Trim
            mSearchDescription = DescriptionBox.Text.Trim
        Else
            mIsSave = False
            mSearchName = "New search(unsaved)"
            mSearchDescription = String.Empty
        End If
    End Sub

    Private Sub SaveCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveCheckBox.CheckedChanged
        If SaveCheckBox.Checked Then
            ' Unticking only disables the boxes and leaves their text, but SetSearchParam ignores
            ' that text while the box is unticked.
            FillSaveViewControls(True)
        Else
            FillSaveViewControls(False)
        End If
    End Sub

    ''' <summary>
    ''' Fill Save view controls
    ''' </summary>
    Private Sub FillSaveViewControls(ByRef enable As Boolean)
        SearchNameBox.Enabled = enable
        DescriptionBox.Enabled = enable
    End Sub

    Private Function ValidateView() As Boolean
        If SaveCheckBox.Checked Then
            ' A name of only spaces trims to length 0 and fails here.
            Return (SearchNameBox.Text.Trim.Length) > 0
        End If
        Return True
    End Function

    Private Sub rtxtSummary_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rtxtSummary.TextChanged
    End Sub
#End Region

#Region "IPowerSearchWizardEdit Members"

    Public Sub FillView() Implements EVRENOManager60.Support.Common.IPowerSearchWizardEdit.FillView
        ' Ticking the box raises CheckedChanged if its state changes, which enables the boxes. The
        ' name is then made read-only, so an existing search keeps its name while its description
        ' stays editable.
        SaveCheckBox.Checked = True
        SearchNameBox.Text = mSearchInput.SearchName
        DescriptionBox.Text = mSearchInput.SearchDescription
        SearchNameBox.ReadOnly = True
    End Sub

#End Region

End Class
End Namespace
