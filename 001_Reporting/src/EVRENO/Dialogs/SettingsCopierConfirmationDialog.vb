Namespace EVRENO.Dialogs
''' <summary>
''' The dialog where the CopierConfirmation result type is obtained
''' </summary>
''' <remarks></remarks>
Public Class SettingsCopierConfirmationDialog

    ''' <summary>
    ''' Holds the dialog result
    ''' </summary>
    ''' <remarks></remarks>
    Private _copierConfirmationResult As SettingsCopierConfirmationType = SettingsCopierConfirmationType.LeaveAsIs

    ''' <summary>
    ''' The dialog result from the Copier
    ''' </summary>
    ''' <value>The result from the current dialog.</value>
    ''' <returns>The result from the current dialog.</returns>
    Public ReadOnly Property SettingsCopierConfirmationDialogResult() As SettingsCopierConfirmationType
        Get
            ' This stays LeaveAsIs unless Copy or Move is clicked. Closing the window from the
            ' title bar leaves it so as well.
            Return _copierConfirmationResult
        End Get
    End Property

    ''' <summary>
    ''' The Click event of the Move button
    ''' </summary>
    ''' <param name="sender">The object which invokes this method.</param>
    ''' <param name="e">The object that holds the data.</param>
    Private Sub MoveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveButton.Click
        'Set the dialog results accordingly
        _copierConfirmationResult = SettingsCopierConfirmationType.MoveSettings
        ' OK only tells the caller that a choice was made. Read
        ' SettingsCopierConfirmationDialogResult to tell copy from move.
        Me.DialogResult = DialogResult.OK
        'And close the dialog
        Me.Close()
    End Sub

    ''' <summary>
    ''' The Click event of the Copy button
    ''' </summary>
    ''' <param name="sender">The object which invokes this method.</param>
    ''' <param name="e">The object that holds the data.</param>
    Private Sub CopyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyButton.Click
        'Set the dialog results accordingly
        _copierConfirmationResult = SettingsCopierConfirmationType.CopySettings
        ' Pressing Enter also reaches this handler, because CopyButton is the form's AcceptButton.
        Me.DialogResult = DialogResult.OK
        'And close the dialog
        Me.Close()
    End Sub

    ''' <summary>
    ''' The click event of the Close button on the Copy Dialog
    ''' </summary>
    ''' <param name="sender">The object which invokes this method.</param>
    ''' <param name="e">The object that holds the data.</param>
    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        'Set the DialogResult to cancel and leave now.
        _copierConfirmationResult = SettingsCopierConfirmationType.LeaveAsIs
        ' Pressing Esc also reaches this handler, because CloseButton is the form's CancelButton.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Initializes this instance.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        QueryTypePictureBox.Image = New Icon(SystemIcons.Question, New Size(16, 16)).ToBitmap()
    End Sub


End Class
End Namespace
