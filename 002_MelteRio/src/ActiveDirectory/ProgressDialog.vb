Namespace ActiveDirectory
Friend Class ProgressDialog
	Inherits MelteRio.frmMySettings
	'ProgressDialog is used to show progress while data is collected.
	'When the form is first shown, the call back procedure of the data
	'collector object is called using CallByName function.
	'When the OverallProcess and the CurrentProcess text boxes change, their
	'strings are placed into appropriate labels in the window.
	Public gProcessingInfo As ReportProgressController
	'Set by the calling object that has public properties CallBackProcedureName, DataCollectorObject, and
	'CancelButtonEnabled
	Private mAlreadyActivated As Boolean
	Public Delegate Sub CancelClickedHandler()
	Public Event OnCancelClicked As CancelClickedHandler
	Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
		Me.txtOverallProcessDescription.Enabled = False
		Me.txtCurrentProcessDescription.Enabled = False
		RaiseEvent OnCancelClicked()
	End Sub
	Private Sub frmProgressDialog_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown

		' Shown fires within Show, so a modeless dialog has collected before Show returns, whether
		' or when the window manager activates it; this flag makes the callback run only once per Load.
		If mAlreadyActivated = True Then
			Exit Sub
		End If
		mAlreadyActivated = True

		' gProcessingInfo must be assigned before the form is shown.
		If gProcessingInfo.CancelButtonEnabled = False Then
			cmdCancel.Enabled = False
		End If
		' Paint the dialog and pump messages before the callback blocks the UI thread.
		Refresh()
		Cursor = Cursors.Default
		System.Windows.Forms.Application.DoEvents()

		Dim ProcName As String = gProcessingInfo.CallBackProcedureName
		' Runs synchronously inside Shown, so the dialog redraws and Cancel can fire only
		' through DoEvents calls made meanwhile.
		Call CallByName(gProcessingInfo.DataCollectorObject, ProcName, Microsoft.VisualBasic.CallType.Method)
		'Calls back to ProcName procedure of the object DataCollectorObject

	End Sub

	Private Sub frmProgressDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' The text boxes stay hidden as inputs; their text appears through the labels.
		txtOverallProcessDescription.Visible = False
		txtCurrentProcessDescription.Visible = False
		txtOverallProcessDescription.Enabled = True
		txtCurrentProcessDescription.Enabled = True
		mAlreadyActivated = False
	End Sub

	Private Sub DoEvents1()

		System.Windows.Forms.Application.DoEvents()

	End Sub

	Private Sub DoEvents2()

		System.Windows.Forms.Application.DoEvents()

	End Sub
	Private Sub txtCurrentProcessDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCurrentProcessDescription.TextChanged
		lblCurrentProcessDescription.Text = txtCurrentProcessDescription.Text
	End Sub

	''' <summary>
	''' Assigning new text here only pumps pending messages.
	''' </summary>
	Private Sub txtHidden_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtHidden.TextChanged
		System.Windows.Forms.Application.DoEvents()
	End Sub

	Private Sub txtOverallProcessDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOverallProcessDescription.TextChanged
		lblOverallProcessDescription.Text = txtOverallProcessDescription.Text
		System.Windows.Forms.Application.DoEvents()
	End Sub

End Class
End Namespace
