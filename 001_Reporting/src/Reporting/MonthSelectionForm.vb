' Lets the user choose the months for a monthly task, reading and writing the choice as a " |
' "-separated string of upper-cased month names in the SelectedMonths value of a TaskSchedule. The
' caller must assign TaskInfo before the form loads, because Load reads SelectedMonths to tick
' twelve checkboxes, or ticks all of them when the string is blank. OK rebuilds the string from
' the ticked boxes in month order and stores it back, while Cancel closes without touching it. The
' month names come from ReportFunctions.GetMonthNames and are kept in a form field between Load
' and OK.
Option Strict Off
Option Explicit On
Namespace Reporting
Friend Class MonthSelectionForm
	Inherits System.Windows.Forms.Form
	
	
	' Declare Preset Variables
	
	Public gTaskMonthsSel As TaskSchedule
	
	''' <summary>
	''' Filled from GetMonthNames during Load; OK reads entries 0 through 11, one per checkbox, and
	''' clears the field once a selection has been saved.
	''' </summary>
	Dim arysMonthNames As Object
	
	' End of Preset Variables Declaration

    Public WriteOnly Property TaskInfo() As TaskSchedule
        Set(ByVal Value As TaskSchedule)
            ' Must be set before the form is shown, since Load reads SelectedMonths from this
            ' object and sends any resulting error to its log handler.
            gTaskMonthsSel = Value
        End Set
    End Property
	
	''' <summary>
	''' Closing here leaves SelectedMonths exactly as it was when the form loaded.
	''' </summary>
	Private Sub cmdCancel_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdCancel.Click
		
		Me.Close()
		
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdOk.Click
		
		Dim arysTempString As String
		
		' Starting empty lets the length test below detect that no box was ticked.
		arysTempString = ""
		
		' Create the array of the selected months
		
		If chkmonths0.CheckState = System.Windows.Forms.CheckState.Checked Then
			' Each ticked box appends its upper-cased name followed by " | ", so ticking the first
			' and third months with names A and C builds "A | C | ".
			arysTempString = arysTempString & UCase(arysMonthNames(0)) & " | "
		End If
		
		If chkmonths1.CheckState = System.Windows.Forms.CheckState.Checked Then
			arysTempString = arysTempString & UCase(arysMonthNames(1)) & " | "
		End If
		
		If chkmonths2.CheckState = System.Windows.Forms.CheckState.Checked Then
			arysTempString = arysTempString & UCase(arysMonthNames(2)) & " | "
		End If
		
		If chkmonths3.CheckState = System.Windows.Forms.CheckState.Checked Then
			arysTempString = arysTempString & UCase(arysMonthNames(3)) & " | "
		End If
		
		If chkmonths4.CheckState = System.Windows.Forms.CheckState.Checked Then
			arysTempString = arysTempString & UCase(arysMonthNames(4)) & " | "
		End If
		
		If chkmonths5.CheckState = System.Windows.Forms.CheckState.Checked Then
			arysTempString = arysTempString & UCase(arysMonthNames(5)) & " | "
		End If
		
		If chkmonths6.CheckState = System.Windows.Forms.CheckState.Checked Then
			arysTempString = arysTempString & UCase(arysMonthNames(6)) & " | "
		End If
		
		If chkmonths7.CheckState = System.Windows.Forms.CheckState.Checked Then
			arysTempString = arysTempString & UCase(arysMonthNames(7)) & " | "
		End If
		
		If chkmonths8.CheckState = System.Windows.Forms.CheckState.Checked Then
			arysTempString = arysTempString & UCase(arysMonthNames(8)) & " | "
		End If
		
		If chkmonths9.CheckState = System.Windows.Forms.CheckState.Checked Then
			arysTempString = arysTempString & UCase(arysMonthNames(9)) & " | "
		End If
		
		If chkmonths10.CheckState = System.Windows.Forms.CheckState.Checked Then
			arysTempString = arysTempString & UCase(arysMonthNames(10)) & " | "
		End If
		
		If chkmonths11.CheckState = System.Windows.Forms.CheckState.Checked Then
			arysTempString = arysTempString & UCase(arysMonthNames(11)) & " | "
		End If
		
		' With nothing ticked, a warning is shown and the form stays open so the user can correct
		' the choice.
		If Len(arysTempString) = 0 Then
			MsgBox("Invalid monthly task. Ensure one or more months are checked.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "EVRENO")
		Else
			' Dropping the last three characters removes the trailing " | ", so "A | C | " of
			' length 8 becomes "A | C".
			gTaskMonthsSel.SelectedMonths = Strings.Left(arysTempString, Len(arysTempString) - 3)
			
			If Not IsNothing(arysMonthNames) Then
				arysMonthNames = Nothing
			End If
			
			Me.Close()
			
		End If
		
	End Sub
	
	Private Sub frmMonths_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
		
		Dim i As Short
		Dim x As Short
		
		' Any runtime error in the rest of Load jumps to the handler, which logs it and leaves the
		' boxes in whatever state they had reached.
		On Error GoTo LoadSelectError
		
		arysMonthNames = ReportFunctions.GetMonthNames()
		' A blank or whitespace-only value counts as no months chosen yet.
		If Len(Trim(gTaskMonthsSel.SelectedMonths)) > 0 Then
			If Not IsNothing(arysMonthNames) Then
				' Indexes beyond 11 match none of the branches below, so extra names change no
				' box.
				For i = 0 To UBound(arysMonthNames)
					' The stored string was built with UCase, so comparing against the upper-cased
					' name finds it; a result of 0 means the name is absent.
					x = InStr(gTaskMonthsSel.SelectedMonths, UCase(arysMonthNames(i)))
					If x > 0 Then
						If i = 0 Then
							chkmonths0.CheckState = System.Windows.Forms.CheckState.Checked
						ElseIf i = 1 Then 
							chkmonths1.CheckState = System.Windows.Forms.CheckState.Checked
						ElseIf i = 2 Then 
							chkmonths2.CheckState = System.Windows.Forms.CheckState.Checked
						ElseIf i = 3 Then 
							chkmonths3.CheckState = System.Windows.Forms.CheckState.Checked
						ElseIf i = 4 Then 
							chkmonths4.CheckState = System.Windows.Forms.CheckState.Checked
						ElseIf i = 5 Then 
							chkmonths5.CheckState = System.Windows.Forms.CheckState.Checked
						ElseIf i = 6 Then 
							chkmonths6.CheckState = System.Windows.Forms.CheckState.Checked
						ElseIf i = 7 Then 
							chkmonths7.CheckState = System.Windows.Forms.CheckState.Checked
						ElseIf i = 8 Then 
							chkmonths8.CheckState = System.Windows.Forms.CheckState.Checked
						ElseIf i = 9 Then 
							chkmonths9.CheckState = System.Windows.Forms.CheckState.Checked
						ElseIf i = 10 Then 
							chkmonths10.CheckState = System.Windows.Forms.CheckState.Checked
						ElseIf i = 11 Then 
							chkmonths11.CheckState = System.Windows.Forms.CheckState.Checked
						End If
					Else
						' Each absent month is set to Unchecked explicitly, so every box reflects
						' the stored string rather than its earlier state.
						If i = 0 Then
							chkmonths0.CheckState = System.Windows.Forms.CheckState.Unchecked
						ElseIf i = 1 Then 
							chkmonths1.CheckState = System.Windows.Forms.CheckState.Unchecked
						ElseIf i = 2 Then 
							chkmonths2.CheckState = System.Windows.Forms.CheckState.Unchecked
						ElseIf i = 3 Then 
							chkmonths3.CheckState = System.Windows.Forms.CheckState.Unchecked
						ElseIf i = 4 Then 
							chkmonths4.CheckState = System.Windows.Forms.CheckState.Unchecked
						ElseIf i = 5 Then 
							chkmonths5.CheckState = System.Windows.Forms.CheckState.Unchecked
						ElseIf i = 6 Then 
							chkmonths6.CheckState = System.Windows.Forms.CheckState.Unchecked
						ElseIf i = 7 Then 
							chkmonths7.CheckState = System.Windows.Forms.CheckState.Unchecked
						ElseIf i = 8 Then 
							chkmonths8.CheckState = System.Windows.Forms.CheckState.Unchecked
						ElseIf i = 9 Then 
							chkmonths9.CheckState = System.Windows.Forms.CheckState.Unchecked
						ElseIf i = 10 Then 
							chkmonths10.CheckState = System.Windows.Forms.CheckState.Unchecked
						ElseIf i = 11 Then 
							chkmonths11.CheckState = System.Windows.Forms.CheckState.Unchecked
						End If
					End If
				Next i
			End If
		Else
			' Select all of the months  if none have been selected yet
			Call CheckAllMonths()
		End If
ExitLoadSub: 
		
		Exit Sub
		
LoadSelectError: 
		
		' Records the error number and description under the form and routine labels given here.
		StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmMonths", "Form_Load", "")

        ' Resuming clears the error state and leaves through the normal exit.
        Resume ExitLoadSub
	End Sub
	
	''' <summary>
	''' Reached only when no months are stored yet, so a new monthly task starts with all twelve
	''' boxes ticked.
	''' </summary>
	Private Sub CheckAllMonths()
		
		chkmonths0.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths1.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths2.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths3.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths4.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths5.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths6.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths7.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths8.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths9.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths10.CheckState = System.Windows.Forms.CheckState.Checked
		chkmonths11.CheckState = System.Windows.Forms.CheckState.Checked
	End Sub
End Class
End Namespace
