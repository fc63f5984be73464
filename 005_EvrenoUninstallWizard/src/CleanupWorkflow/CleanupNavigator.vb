Imports Pelvera.Windows.Application.UI
Imports Pelvera.EVRENO

Namespace CleanupWorkflow
''' <summary>
''' The uninstall wizard's pages, in order. All of them share the one CleanupSettings object.
''' </summary>
Friend Class CleanupNavigator
   Inherits NavigatorBase

   ''' <summary>
   ''' This one instance is passed to every page, so the choices made on the options page are seen
   ''' by the process page.
   ''' </summary>
   Private m_CleanupSettings As CleanupSettings
   ''' <summary>
   ''' Only the process page gets the callback.
   ''' </summary>
   Private m_CompletionCallback As ICleanupCompletion

   Public Sub New(ByVal containerPanel As Panel, ByVal settings As CleanupSettings, ByVal completionCallback As ICleanupCompletion)
      MyBase.New(containerPanel)
      Me.IsWelcomeViewAttached = True
      Me.m_CleanupSettings = settings
      Me.m_CompletionCallback = completionCallback
   End Sub

   ''' <summary>
   ''' The names registered here must match the Case labels in CreateFormView.
   ''' </summary>
   Protected Overrides Sub Initialize()
      Me.RegisterView("Welcome")
      Me.RegisterView("CleanupOptions")
      Me.RegisterView("CleanupProcess")
   End Sub

   ''' <summary>
   ''' A page is built from its name. A name with no Case returns Nothing.
   ''' </summary>
   Protected Overrides Function CreateFormView(ByVal viewName As String) As FormView
      Dim v As FormView = Nothing
      Select Case viewName
         Case "Welcome"
            v = New EvrenoUninstallWizard.WelcomeView(viewName, Me.m_CleanupSettings)
         Case "CleanupOptions"
            v = New EvrenoUninstallWizard.CleanupOptionsView(viewName, Me.m_CleanupSettings)
         Case "CleanupProcess"
            v = New EvrenoUninstallWizard.CleanupProcessView(viewName, Me.m_CleanupSettings, Me.m_CompletionCallback)
      End Select
      Return v
   End Function

End Class
End Namespace
