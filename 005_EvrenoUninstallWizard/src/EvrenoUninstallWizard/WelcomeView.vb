' First wizard page, with no input controls and no Validate or Save override. It keeps the
' CleanupSettings reference passed in but does not touch it. Navigation follows the same rules as
' the options page: Cancel is always available, Back needs a previous view, and Next or Finish
' depends on whether a next view name is set.
Imports Pelvera.EVRENO

Imports Pelvera.Windows.Application.UI

Namespace EvrenoUninstallWizard
Friend Class WelcomeView
   Inherits FormView
   Implements IWizardViewTransition

   Private m_CleanupSettings As CleanupSettings

#Region " Constructor "

   Friend Sub New(ByVal viewName As String, ByVal settings As CleanupSettings)
      MyBase.New(viewName)
      Me.m_CleanupSettings = settings

      ' This call is required by the Windows Form Designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.

   End Sub

#End Region

   Public ReadOnly Property SupportsCancel() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
      Get
         Return True
      End Get
   End Property

   Public ReadOnly Property SupportsFinish() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
      Get
         ' Finish appears only if this page is configured as the last view.
         Return (Me.Navigator.NextViewName = String.Empty)
      End Get
   End Property

   Public ReadOnly Property SupportsBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
      Get
         Return (Me.Navigator.PreviousViewName <> String.Empty)
      End Get
   End Property

   Public ReadOnly Property SupportsNext() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
      Get
         Return (Me.Navigator.NextViewName <> String.Empty)
      End Get
   End Property

   Public ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
      Get
         ' Going back never triggers validation.
         Return False
      End Get
   End Property

End Class
End Namespace
