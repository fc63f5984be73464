' Small stateless helpers for report code: appending timestamped error lines to a log file,
' quoting text as a SQL string literal, converting between Date values and a compact digit string,
' finding an item in a list control, and testing for blank text. WriteToLogFile calls ISEmpty to
' skip logging when no path is given. The two date functions are inverses over the same digit
' layout.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Namespace Database
Module ReportHelpers

	Public Sub WriteToLogFile(ByVal strLogFilePathName As String, ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String, ByVal strModuleName As String, ByVal strFunctionName As String)
		Dim intLogFile As Short
		
		' A failure while opening or writing jumps to the handler, which resumes at cleanup, so a
		' logging error is not passed back to the caller.
		On Error GoTo ErrHandler
		
		If Not ISEmpty(strLogFilePathName) Then
			intLogFile = FreeFile()
			
			FileOpen(intLogFile, strLogFilePathName, OpenMode.Append)
			
			' Print adds no line break, so the date, the time and the PrintLine text form a single
			' entry: date, time, three spaces, Module-Function, tab, error number, tab, message.
			Print(intLogFile, VB6.Format(Month(Now), "0#") & "-" & VB6.Format(DateAndTime.Day(Now), "0#") & "-" & VB6.Format(Year(Now), "####"))
			Print(intLogFile, " " & VB6.Format(Hour(Now), "0#") & ":" & VB6.Format(Minute(Now), "0#") & ":" & VB6.Format(Second(Now), "0#"))
			PrintLine(intLogFile, Space(3) & strModuleName & "-" & strFunctionName & vbTab & lngErrorNumber & vbTab & strErrorMessage)
		End If
		
ErrCleanup: 
		' intLogFile stays 0 when the path is blank, so the close only runs after a file number
		' has been taken.
		If intLogFile <> 0 Then FileClose(intLogFile)
		Exit Sub
		
ErrHandler: 
		Resume ErrCleanup
	End Sub
	
	Public Function Quotes(ByVal varData As Object) As String
		' Embedded single quotes are doubled to make a SQL literal, so it's becomes 'it''s'.
		Quotes = "'" & Replace(varData, "'", "''") & "'"
	End Function
	
	Public Function ConvertANSIDateStringToDate(ByVal strANSIDate As String, Optional ByVal blnIncludeTimeInfo As Boolean = True) As Date
		Dim dtConvDate As Date
		' Each field is added as an offset from this base, so blank input returns the base
		' unchanged.
		dtConvDate = #1/1/1601#
		
		If VB.Len(Trim(strANSIDate)) > 0 Then
			' The layout is four year digits, then two each for month and day, then optionally two
			' each for hour, minute and second. A year field of 1700 adds 99 years, month 03 adds
			' 2 months, and day 15 adds 14 days.
			dtConvDate = DateAdd(Microsoft.VisualBasic.DateInterval.Year, CDbl(Mid(strANSIDate, 1, 4)) - 1601, dtConvDate)
			dtConvDate = DateAdd(Microsoft.VisualBasic.DateInterval.Month, CDbl(Mid(strANSIDate, 5, 2)) - 1, dtConvDate)
			dtConvDate = DateAdd(Microsoft.VisualBasic.DateInterval.Day, CDbl(Mid(strANSIDate, 7, 2)) - 1, dtConvDate)
			
			' When this is false, any time digits are ignored and the result is midnight.
			If blnIncludeTimeInfo Then
				dtConvDate = DateAdd(Microsoft.VisualBasic.DateInterval.Hour, CDbl(Mid(strANSIDate, 9, 2)), dtConvDate)
				dtConvDate = DateAdd(Microsoft.VisualBasic.DateInterval.Minute, CDbl(Mid(strANSIDate, 11, 2)), dtConvDate)
				dtConvDate = DateAdd(Microsoft.VisualBasic.DateInterval.Second, CDbl(Mid(strANSIDate, 13, 2)), dtConvDate)
			End If
		End If
		ConvertANSIDateStringToDate = dtConvDate
	End Function
	
	Public Function ConvertDateToANSIDateString(ByVal dtDateValue As Date, Optional ByVal blnIncludeTimeInfo As Boolean = True) As String
		Dim shrYear As Short
		Dim shrMonth As Short
		Dim shrDay As Short
		Dim shrHours As Short
		Dim shrMinutes As Short
		Dim shrSeconds As Short
		
		Dim strANSIDate As String
		
		shrYear = Year(dtDateValue)
		shrMonth = Month(dtDateValue)
		shrDay = Microsoft.VisualBasic.DateAndTime.Day(dtDateValue)
		If blnIncludeTimeInfo Then
			shrHours = Hour(dtDateValue)
			shrMinutes = Minute(dtDateValue)
			shrSeconds = Microsoft.VisualBasic.DateAndTime.Second(dtDateValue)
		End If
		
		' The output uses the layout that ConvertANSIDateStringToDate reads: 8 characters for the
		' date alone and 14 with time, with single-digit parts zero-padded, so hour 7 is written
		' as 07.
		strANSIDate = VB6.Format(shrYear, "####") & VB6.Format(shrMonth, "0#") & VB6.Format(shrDay, "0#")
		
		If blnIncludeTimeInfo Then
			strANSIDate = strANSIDate & VB6.Format(shrHours, "0#") & VB6.Format(shrMinutes, "0#") & VB6.Format(shrSeconds, "0#")
		End If
		
		ConvertDateToANSIDateString = strANSIDate
		
	End Function
	
	Public Function IsItemPresentInList(ByRef SourceControl As Object, ByVal strItem As String, ByRef iPositionOfItemInList As Short) As Boolean
		Dim iCount As Short
		Dim blnIsItemPresent As Boolean
		
		' This stays -1 when nothing matches; on a match it holds the index of the first match.
		iPositionOfItemInList = - 1
		
		blnIsItemPresent = False
		
		If SourceControl.ListCount > 0 Then
			For iCount = 0 To SourceControl.ListCount - 1
				' The comparison ignores case through UCase. The control is late-bound and only
				' needs ListCount and List members.
				If UCase(SourceControl.List(iCount)) = UCase(strItem) Then
					blnIsItemPresent = True
					iPositionOfItemInList = iCount
					Exit For
				End If
			Next 
		End If
		
		IsItemPresentInList = blnIsItemPresent
		
	End Function
	
	Public Function ISEmpty(ByVal strName As String) As Boolean
		' Text made only of whitespace counts as empty.
		If VB.Trim(strName) = "" Then
			ISEmpty = True
		Else
			ISEmpty = False
		End If
	End Function
End Module
End Namespace
