' Runs a wizard inside a panel with three views: ObjectSelection, ReportCriteria and
' FieldSelection. It registers their names and builds the matching view on request, passing each
' view the same ReportSettings2 instance so that choices carry from view to view. The names in
' Initialize and CreateFormView must match exactly.
Imports Pelvera.Windows.Application.UI
Imports EVRENOManager60


Namespace WizardUI
Friend Class WizardNavigator
    Inherits NavigatorBase


    Public Sub New(ByVal containerPanel As Panel, ByVal settings As Reporting.ReportSettings2, ByVal wizardClose As Reporting.IFinisher)
        MyBase.New(containerPanel)
        Me.IsWelcomeViewAttached = True
        Me.mSavedQueryWizardSettings = settings

        Me.mPanelClose = wizardClose
    End Sub

#Region " Base Class Overrides "
    Protected Overrides Sub Initialize()
        Me.RegisterView("ObjectSelection")
        Me.RegisterView("ReportCriteria")
        Me.RegisterView("FieldSelection")
    End Sub

    ''' <summary>
    ''' Returns Nothing for any name other than the three registered ones.
    ''' </summary>
    Protected Overrides Function CreateFormView(ByVal viewName As String) As FormView
        Dim v As FormView = Nothing
        Select Case viewName
            Case "ObjectSelection"
                v = New ObjectSelectionUI.ObjectSelectionView(viewName, Me.mSavedQueryWizardSettings)
            Case "ReportCriteria"
                v = New Reporting.ReportCriteriaView(viewName, Me.mSavedQueryWizardSettings)
            Case "FieldSelection"
                v = New Reporting.FieldSelectionView(viewName, Me.mSavedQueryWizardSettings)
        End Select
        Return v
    End Function

#End Region
    Private mSavedQueryWizardSettings As Reporting.ReportSettings2

    Private mPanelClose As Reporting.IFinisher
End Class
End Namespace
