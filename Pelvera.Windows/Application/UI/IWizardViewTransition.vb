Namespace Pelvera.Windows.Application.UI
    ''' <summary>Tells a wizard's navigator which buttons a view allows.</summary>
    Public Interface IWizardViewTransition
        ReadOnly Property SupportsBack() As Boolean
        ReadOnly Property SupportsCancel() As Boolean
        ReadOnly Property SupportsFinish() As Boolean
        ReadOnly Property SupportsNext() As Boolean
        ReadOnly Property ValidateOnBack() As Boolean
    End Interface
End Namespace
