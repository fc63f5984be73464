' Builds the pages of a five-step search wizard on top of NavigatorBase. Initialize registers the
' page names in a fixed order. CreateFormView turns one of those names into a page, and each page
' is built with the settings object given to the constructor.
Imports Pelvera.Windows.Application.UI
Imports EVRENOManager60.Support

Namespace EVRENO.Wizards.Navigators
Public Class PowerSearchNavigator : Inherits NavigatorBase

    Private mPowerSearchSettings As PowerSearchSettings

    Public Sub New(ByVal settings As PowerSearchSettings, ByVal containerPanel As Panel)
        MyBase.New(containerPanel)
        mPowerSearchSettings = settings
    End Sub

    ''' <summary>
    ''' Pages are added with AddLast, so the order of these calls is the order of the names in
    ''' mstrViewNames.
    ''' </summary>
    Protected Overrides Sub Initialize()
        mstrViewNames.AddLast("DomainSelection")
        mstrViewNames.AddLast("RightsSelection")
        mstrViewNames.AddLast("ScopeSelection")
        mstrViewNames.AddLast("AccountsSelection")
        mstrViewNames.AddLast("SaveSearch")
    End Sub

    ''' <summary>
    ''' The name must exactly match one of the strings registered in Initialize. Any other name
    ''' matches no Case, so the function returns Nothing.
    ''' </summary>
    Protected Overrides Function CreateFormView(ByVal viewName As String) As FormView
        Dim powerSearchWizardView As FormView = Nothing
        Select Case viewName
            Case "DomainSelection"
                powerSearchWizardView = New DomainSelection(mPowerSearchSettings, viewName)
            Case "RightsSelection"
                powerSearchWizardView = New Rightsselection(mPowerSearchSettings, viewName)
            Case "ScopeSelection"
                powerSearchWizardView = New ScopeSelection(mPowerSearchSettings, viewName)
            Case "AccountsSelection"
                powerSearchWizardView = New AccountsSelection(mPowerSearchSettings, viewName)
            Case "SaveSearch"
                powerSearchWizardView = New SaveSearch(mPowerSearchSettings, viewName)
        End Select
        Return powerSearchWizardView
    End Function
End Class
End Namespace
