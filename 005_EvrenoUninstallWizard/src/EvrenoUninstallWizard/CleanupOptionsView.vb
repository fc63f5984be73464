' Wizard page where the user picks what to clean up. The choices are written into the
' CleanupSettings object passed to the constructor, and the cleanup page later reads them from its
' own settings object. Validate blocks moving on until at least one of the two checkboxes is
' ticked. Save then copies the choices into the settings and always calls the base Save. Back,
' Next and Finish are enabled from the navigator's neighbouring view names, so the page needs no
' navigation state of its own.
Imports Pelvera.EVRENO
Imports Pelvera.Windows.Application.UI
Imports Pelvera.Windows.Application.Logging

Namespace EvrenoUninstallWizard
Friend Class CleanupOptionsView
   Inherits FormView
   Implements IWizardViewTransition

   ''' <summary>
   ''' Held by reference and changed in place by Save, so other holders of the same instance see the
   ''' new values.
   ''' </summary>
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

#Region " IWizardViewTransition Members "

   Public ReadOnly Property SupportsCancel() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
      Get
         Return True
      End Get
   End Property

   Public ReadOnly Property SupportsFinish() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
      Get
         ' Finish is offered only when no view follows this one, that is, when this is the last
         ' page.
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
         Return False
      End Get
   End Property

#End Region

#Region " Validate Method "

   Public Overrides Function Validate() As Boolean

      ' Uses non-short-circuit Or, so both checkboxes are read. When neither is ticked, the user
      ' gets a message and navigation stops.
      If Me.CleanupOption.Checked = True Or Me.UninstallOption.Checked = True Then
         Return True
      Else
         MessageBox.Show("Select atleast one cleanup option to proceed", "EVRENO Uninstall Wizard", MessageBoxButtons.OK, MessageBoxIcon.Information)
         Return False
      End If

   End Function

#End Region

#Region " Save "

   Public Overrides Sub Save()

      Try
         ' get all the options from the controls and put them into the object
         Me.m_CleanupSettings.CleanupScheduleTasks = Me.CleanupOption.Checked
         ' Stored profiles are never flagged and uninstall is always flagged, whatever is ticked.
         ' Only CleanupOption drives the scheduled-task and worker-file flags; UninstallOption's
         ' state is not read here.
         Me.m_CleanupSettings.CleanupStoredProfiles = False
         Me.m_CleanupSettings.CleanupWorkerFiles = Me.CleanupOption.Checked
         Me.m_CleanupSettings.UninstallProduct = True
      Catch ex As Exception
         ' A failure part-way through is only logged, so the settings can be left partly updated.
         ErrorLog.ActiveErrorLogWriter.WriteToLog("CleanupOptionsView", "Save", ex.Message)
      Finally
         ' The base Save runs even if copying the options threw.
         MyBase.Save()
      End Try

   End Sub

#End Region

   ''' <summary>
   ''' Only UninstallOption is wired here, so ticking CleanupOption alone does not set IsDirty.
   ''' </summary>
   Private Sub OnControlValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UninstallOption.CheckedChanged

      Me.IsDirty = True

   End Sub
End Class
End Namespace
