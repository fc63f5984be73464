' Displays a readme text file in a read-only box on a form. Loading the form sets the caption,
' then reads the file line by line into the box. The close button closes the form.
Option Strict Off
Option Explicit On
Namespace Reporting
Friend Class ReadMeForm
	Inherits System.Windows.Forms.Form
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub
	
	Private Sub frmReadMe_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		On Error Resume Next
		Me.Text = "ARK for Active Directory (EVRENO) v9.0"
        LoadReadMeFile()
    End Sub
	
	Public Sub LoadReadMeFile()
		Dim strLine As String
		On Error Resume Next
		tbReadMe.ReadOnly = False
		tbReadMe.Text = ""
		Err.Clear()
		' File number 1 is hard-coded. Because of On Error Resume Next, a failed open only sets
		' Err, and its description is shown in the box instead of the file text.
		FileOpen(1, StartupHelpers.ProgramFilePath("readme.txt", True), OpenMode.Input)
		If Err.Number <> 0 Then
			tbReadMe.Text = "The readme file could not be opened: " & Err.Description
			Err.Clear()
		Else
			Do Until EOF(1)
				strLine = LineInput(1)
				' Each line gets CRLF added, so the text ends with a line break.
				tbReadMe.Text = tbReadMe.Text & strLine & vbCrLf
			Loop 
			FileClose(1)
		End If
		tbReadMe.ReadOnly = True
		tbReadMe.BackColor = Me.BackColor
		' Moves the caret to the start with nothing selected.
		tbReadMe.Select(0, 0)
	End Sub
	
End Class
End Namespace
