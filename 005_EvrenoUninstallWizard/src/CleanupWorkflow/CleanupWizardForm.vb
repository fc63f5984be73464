Imports Pelvera.Windows.Application.UI
Imports Pelvera.EVRENO

Namespace CleanupWorkflow
''' <summary>
''' The uninstall wizard's window and start. It shows the pages of CleanupNavigator with Back,
''' Next, Finish and Cancel, starts the cleanup when its page is reached, and ends with exit code
''' 0 when the product is to be uninstalled, 1 when the user cancelled.
''' </summary>
Friend Class CleanupWizardForm
   Inherits Form
   Implements ICleanupCompletion

   Friend WithEvents Navigator As CleanupNavigator
   ''' <summary>
   ''' Created with the form, handed to the navigator in New, and read by Main after the window
   ''' closes.
   ''' </summary>
   Private m_CleanupSettings As New CleanupSettings
   ''' <summary>
   ''' Keeps the cleanup from starting more than once if the process page is activated again.
   ''' </summary>
   Private m_CleanupStarted As Boolean
   Private TitleLabel As New Label
   Private DescriptionLabel As New Label
   Private ContainerPanel As New Panel
   Friend WithEvents BackButton As New Button
   Friend WithEvents NextButton As New Button
   Friend WithEvents FinishButton As New Button
   Friend WithEvents WizardCancelButton As New Button

   ''' <summary>
   ''' The return value is the process exit code that the installer reads.
   ''' </summary>
   <STAThread()> _
   Public Shared Function Main() As Integer
      ' Errors go to the data folder until the cleanup removes it.
      Pelvera.Windows.Application.Logging.ErrorLog.ActiveErrorLogWriter.ErrorLogPath = EVRENOManager60.Support.Common.RetrieveDataFromConfiguration()
      Application.EnableVisualStyles()
      Dim wizard As New CleanupWizardForm
      Application.Run(wizard)
      ' With Finish and UninstallProduct False, the result is 1, the same as cancelling.
      If wizard.DialogResult = DialogResult.OK And wizard.m_CleanupSettings.UninstallProduct Then
         Return 0
      End If
      Return 1
   End Function

   Public Sub New()
      Me.Text = "EVRENO Uninstall Wizard"
      Me.FormBorderStyle = FormBorderStyle.FixedDialog
      Me.MaximizeBox = False
      Me.StartPosition = FormStartPosition.CenterScreen
      Me.ClientSize = New Size(600, 365)
      TitleLabel.SetBounds(9, 8, 582, 20)
      TitleLabel.Font = New Font(Me.Font, FontStyle.Bold)
      DescriptionLabel.SetBounds(9, 30, 582, 32)
      ContainerPanel.SetBounds(9, 70, 582, 247)
      BackButton.SetBounds(273, 330, 75, 25)
      BackButton.Text = "< &Back"
      NextButton.SetBounds(354, 330, 75, 25)
      NextButton.Text = "&Next >"
      FinishButton.SetBounds(435, 330, 75, 25)
      FinishButton.Text = "&Finish"
      WizardCancelButton.SetBounds(516, 330, 75, 25)
      WizardCancelButton.Text = "Cancel"
      Me.Controls.AddRange(New Control() {TitleLabel, DescriptionLabel, ContainerPanel, BackButton, NextButton, FinishButton, WizardCancelButton})
      ' The navigator is created after the controls are added, so ContainerPanel already exists.
      ' The form passes itself as the completion callback.
      Navigator = New CleanupNavigator(ContainerPanel, m_CleanupSettings, Me)
   End Sub

   Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
      ' Navigation starts before the base OnLoad, so the first page is in place when the form is
      ' first shown.
      Navigator.StartNavigation()
      MyBase.OnLoad(e)
   End Sub

   Private Sub OnViewActivated(ByVal sender As Object, ByVal e As ViewActivatedEventArgs) Handles Navigator.ViewActivated
      TitleLabel.Text = e.View.Title
      DescriptionLabel.Text = e.BannerDescription
      ' Every page must implement IWizardViewTransition, or this CType throws
      ' InvalidCastException.
      Dim transitions As IWizardViewTransition = CType(e.View, IWizardViewTransition)
      BackButton.Enabled = transitions.SupportsBack
      NextButton.Enabled = transitions.SupportsNext
      FinishButton.Enabled = transitions.SupportsFinish
      WizardCancelButton.Enabled = transitions.SupportsCancel
      ' The cleanup starts once its page is on screen.
      If TypeOf e.View Is EvrenoUninstallWizard.CleanupProcessView And Not m_CleanupStarted Then
         m_CleanupStarted = True
         ' BeginInvoke posts Start to the message queue. It runs after this handler returns and
         ' the buttons are updated.
         Me.BeginInvoke(New MethodInvoker(AddressOf CType(e.View, EvrenoUninstallWizard.CleanupProcessView).Start))
      End If
   End Sub

   Private Sub OnBackButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles BackButton.Click
      Navigator.Navigate("back")
   End Sub

   Private Sub OnNextButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles NextButton.Click
      Navigator.Navigate("next")
   End Sub

   Private Sub OnFinishButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles FinishButton.Click
      ' The form closes only when the navigator accepts the finish step.
      If Navigator.Navigate("finish") Then
         Me.DialogResult = DialogResult.OK
         Me.Close()
      End If
   End Sub

   Private Sub OnCancelButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles WizardCancelButton.Click
      ' Cancel always makes Main return 1, whatever the settings hold.
      Me.DialogResult = DialogResult.Cancel
      Me.Close()
   End Sub

   ''' <summary>Called on the cleanup's thread when it ends; the page now allows Finish.</summary>
   Public Sub Finish() Implements ICleanupCompletion.Finish
      Navigator.SendInvalidateRequest(Navigator.CurrentView)
   End Sub

End Class
End Namespace
