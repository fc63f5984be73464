' Implements a wizard page where the user picks a domain through the connection manager dialog;
' the chosen controller, domain, credentials and controller input option are held in private
' fields and copied into the shared search settings on Save. When the settings are in edit mode,
' or hold a previous connection, loading first fills those fields from the settings. Validate then
' only checks that the domain text box is not empty.
#Region "Imports"
Imports System.ComponentModel
Imports Pelvera.Windows.Application.UI
Imports EVRENOManager60
Imports EVRENOManager60.Security
Imports EVRENOManager60.Directory
Imports Reporting
#End Region


Namespace EVRENO
Public Class DomainSelection
    Implements Pelvera.Windows.Application.UI.IWizardViewTransition

#Region "Declarations"
    ''' <summary>
    ''' Passed as the source name to each log entry that Save writes.
    ''' </summary>
    Dim ClassName As String = "EVRENO.Domainselection"
    ''' <summary>
    ''' Shared with the other wizard views: OnLoad reads from it and Save writes back to it.
    ''' </summary>
    Dim SearchSettings As EVRENOManager60.Support.PowerSearchSettings
    Dim strDomainControllerUserName As String
    Dim strDomainControllerUserpassword As String
    Dim DomainController As String
    Dim DomainName As String
    Dim DCInput As DomainSelectionInfo.DcNameInputOption
#End Region


#Region "Inherited Methods"

#Region "Load"
    ''' <summary>
    ''' The settings are stored before InitializeComponent runs, and the button handler is wired by
    ''' hand after the designer has created SelectButton.
    ''' </summary>
    Friend Sub New(ByVal currSearchsettings As EVRENOManager60.Support.PowerSearchSettings, ByVal ViewName As String)
        MyBase.New(ViewName)

        SearchSettings = currSearchsettings

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        AddHandler SelectButton.Click, AddressOf SelectButton_Click

    End Sub

    ''' <summary>
    ''' Returns whether the view supports the back operation.
    ''' </summary>
    Public ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
        Get
            ' Back is offered only when the navigator has a previous view name.
            Return Not (Navigator.PreviousViewName = String.Empty)
        End Get
    End Property

    ''' <summary>
    ''' Returns whether the view supports the cancel operation.
    ''' </summary>
    Public ReadOnly Property SupportsCancel() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Returns whether the view supports the finish operation.
    ''' </summary>
    Public ReadOnly Property SupportsFinish() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
        Get
            ' Finish and Next are exclusive: Finish shows only on the last view, when there is no
            ' next view name.
            Return (Navigator.NextViewName = String.Empty)
        End Get
    End Property

    ''' <summary>
    ''' Returns whether the view supports the next operation.
    ''' </summary>
    Public ReadOnly Property SupportsNext() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
        Get
            Return Not (Navigator.NextViewName = String.Empty)
        End Get
    End Property

    ''' <summary>
    ''' Returns whether the view should validate when the back button is clicked.
    ''' </summary>
    Public ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
        Get
            Return False
        End Get
    End Property

#End Region

#Region "Onload"
    ''' <summary>
    ''' In edit mode the domain cannot be picked again, so the button is disabled and the stored
    ''' domain is shown.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        If SearchSettings.IsEditMode Then
            SelectButton.Enabled = False
            DomainTextBox.Text = SearchSettings.strDomainName
        End If

        ' If both flags are set, the fields are loaded from the settings twice, with the same
        ' result.
        If SearchSettings.IsPreviousConnectionPresent Then
            EditPopulationDestination()
        End If
        If SearchSettings.IsEditMode Then
            EditPopulationDestination()
        End If
        MyBase.OnLoad(e)
    End Sub
#End Region

#Region "OnSave"
    ''' <summary>
    ''' Any error while copying is written to the log and not rethrown, so the wizard keeps running.
    ''' </summary>
    Public Overrides Sub Save()
        Try
            SavePopulationDestination()
        Catch ex As Exception
            StartupHelpers.WriteToLog(ClassName, "SAVE", ex.Message, 0, "", "")
        End Try
    End Sub
#End Region

#Region "Validate"
    ''' <summary>
    ''' With an empty text box the message is shown and the function falls through, returning the
    ''' default False.
    ''' </summary>
    Public Overrides Function Validate() As Boolean
        If (Not String.IsNullOrEmpty(DomainTextBox.Text)) Then
            Return MyBase.Validate
        Else
            MessageBox.Show("Select a domain.", "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Function
#End Region

#End Region

#Region "User Defined Methods"

#Region "Save Population Destination"
    ''' <summary>
    ''' Copies whatever the fields hold; if neither the load path nor a selection filled them,
    ''' Nothing is written.
    ''' </summary>
    Private Sub SavePopulationDestination()
        SearchSettings.strDCName = DomainController
        SearchSettings.strDomainName = DomainName
        SearchSettings.strUserName = strDomainControllerUserName
        SearchSettings.strPassWord = strDomainControllerUserpassword
        SearchSettings.DCInputOption = DCInput
    End Sub

#End Region

#Region "Select Domain"
    ' Lets the user pick the domain controller to search from the connection settings; the
    ' domain is validated and its NetBIOS name read before it is taken.
    Private Sub SelectButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim objDomainSelectionInfo As New DomainSelectionInfo
        Dim frmConnection As New frmConnectionManager

        ' Asks the dialog to validate the controller and read the domain's NetBIOS name, not just
        ' to return a name.
        objDomainSelectionInfo.ActionToPerform = DomainSelectionInfo.DomainSelectionAction.ActionTypeGetNETBIOSNameAndValidateDC
        objDomainSelectionInfo.ResetActionType = False
        frmConnection.DomainSelectionObject = objDomainSelectionInfo
        ' Removes these three tree nodes, looked up by key, before the dialog is shown, so they
        ' can't be opened from this page.
        frmConnection.TvwADReportConfiguration.Nodes.Remove(frmConnection.TvwADReportConfiguration.Nodes("AzureADReport"))
        frmConnection.TvwADReportConfiguration.Nodes.Remove(frmConnection.TvwADReportConfiguration.Nodes("EMailSettings"))
        frmConnection.TvwADReportConfiguration.Nodes.Remove(frmConnection.TvwADReportConfiguration.Nodes("ProfileManager"))
        frmConnection.ShowDialog()
        ' A form shown with ShowDialog is not disposed on close, so it is disposed here; the
        ' results stay readable from the separate selection object.
        frmConnection.Dispose()
        ' The selection is taken only when the dialog was not cancelled and the selection was
        ' reported valid; otherwise the earlier values and text box are left as they were.
        If Not objDomainSelectionInfo.IsDialogCanceled And objDomainSelectionInfo.IsDomainSelectionValid Then
            DomainController = objDomainSelectionInfo.DCName
            DomainName = objDomainSelectionInfo.DomainName
            strDomainControllerUserName = objDomainSelectionInfo.UserName
            strDomainControllerUserpassword = objDomainSelectionInfo.AuthInfo
            DCInput = objDomainSelectionInfo.DCInputOption
            DomainTextBox.Text = DomainName
        End If
    End Sub
#End Region

#Region "Edit Population Destination"
    ''' <summary>
    ''' Mirrors SavePopulationDestination in the other direction and also shows the domain in the
    ''' text box.
    ''' </summary>
    Private Sub EditPopulationDestination()

        strDomainControllerUserName = SearchSettings.strUserName
        strDomainControllerUserpassword = SearchSettings.strPassWord
        DomainController = SearchSettings.strDCName
        DomainName = SearchSettings.strDomainName
        DomainTextBox.Text = DomainName
        DCInput = SearchSettings.DCInputOption

    End Sub
#End Region


#End Region


End Class
End Namespace
