' Runs a case-insensitive wildcard search over every cell of a DataGridView, highlighting matching
' cells and reporting how many were found. FindDataInReport prepares the search text and the
' target grid in shared fields, then shows a progress dialog through a ReportProgressController
' that is given this object and the name SearchGrid. SearchGrid walks the grid row by row and
' tests each cell with IsPatternMatch. A cancel event from the controller clears the continue
' flag, which stops the walk, and FindDataInReport then shows the count.
Option Explicit On
Imports System.Runtime.InteropServices
Namespace Reporting
Friend Class ReportSearcher

    Private Const SEARCH_PROCEDURE_NAME As String = "SearchGrid"
    ''' <summary>
    ''' Counts matching cells, not rows; SearchGrid resets it to 0 and FindDataInReport reads it for
    ''' the final message.
    ''' </summary>
    Private mlngFindItemFound As Integer
    ''' <summary>
    ''' Row index of the first match, or -1 when nothing matched; used to scroll that row into view.
    ''' </summary>
    Private mlngFirstFoundRow As Integer
    Private mObjDG As DataGridView
    Private mstrFindWhat As String
    Private mstrUserEntry As String
    ''' <summary>
    ''' Cleared by the cancel handler and tested at the head of both loops in SearchGrid, so a
    ''' cancel takes effect after the current cell.
    ''' </summary>
    Private mblnContinueSearch As Boolean
    Private WithEvents objProgressDlg As ReportProgressController

    Public Sub FindDataInReport(ByRef objDataGrid As DataGridView, ByRef strFindWhat As String)
        ' Method to find & show data entered by user in the passed object.
        ' Used in all Reports.
        Dim strFindWhat_Renamed As String
        Dim strMessage As String

        ' A Nothing grid, blank or all-space text, or a grid with no rows ends the call with no
        ' dialog and no message.
        If (objDataGrid Is Nothing) Then Exit Sub
        If (Len(Trim(strFindWhat)) = 0) Then Exit Sub
        If (objDataGrid.RowCount = 0) Then Exit Sub

        ' Save for passing to the search routine
        mstrUserEntry = strFindWhat
        strFindWhat_Renamed = strFindWhat
        ' Text with no '*' becomes '*text*' so it matches anywhere in a cell; text that already
        ' has a '*' is used as typed, so 'ab*' only matches cells that start with 'ab'.
        If InStr(strFindWhat, "*") = 0 Then
            strFindWhat_Renamed = "*" & strFindWhat_Renamed & "*"
        End If

        ' Convert to lwr case string
        mstrFindWhat = LCase(strFindWhat_Renamed)

        ' Set grid to search
        mObjDG = objDataGrid

        ' SearchGrid reads objProgressDlg, so it can only work while this controller is set,
        ' between this line and the reset to Nothing below.
        objProgressDlg = New ReportProgressController()
        objProgressDlg.ProgressDialog = My.Forms.frmFindProgressDialog
        objProgressDlg.CallBackProcedureName = "SearchGrid"
        objProgressDlg.DialogWidth = 228
        objProgressDlg.DialogHeight = 118
        objProgressDlg.CancelButtonEnabled = True
        objProgressDlg.DataCollectorObject = Me
        objProgressDlg.ShowDialog()
        objProgressDlg.DataCollectorObject = Nothing
        objProgressDlg = Nothing

        strMessage = mlngFindItemFound & " occurrence(s) of " & Chr(34) & mstrUserEntry & Chr(34) & " found."

        If mlngFindItemFound > 1 Then
            strMessage = strMessage & Space(1) & "Scroll down to view other occurrence(s), if any."
        End If

        MsgBox(strMessage, MsgBoxStyle.Information, "Find")
    End Sub

    Public Sub SearchGrid()
        ' With this in force, a failing statement is skipped and the loops carry on instead of
        ' raising the error to the caller.
        On Error Resume Next
        objProgressDlg.SetReportDescription("Searching the report...")
        mblnContinueSearch = True
        Dim intColumn As Integer
        Dim intRow As Integer = 0
        mlngFindItemFound = 0
        mlngFirstFoundRow = -1
        Do While intRow < mObjDG.RowCount And mblnContinueSearch
            ' Events are pumped only when input is waiting, which lets the dialog's Cancel button
            ' be handled without calling DoEvents for every cell.
            If ReportConstants.GetInputState() <> 0 Then
                Application.DoEvents()
            End If
            intColumn = 0
            Dim strCellValue As String = Nothing
            Do While intColumn < mObjDG.ColumnCount And mblnContinueSearch
                strCellValue = LCase(Convert.ToString(mObjDG.Rows(intRow).Cells(intColumn).Value))
                If ReportConstants.GetInputState() <> 0 Then
                    Application.DoEvents()
                End If
                If IsPatternMatch(strCellValue, mstrFindWhat) Then
                    ' Highlighting is only ever added here, so cells marked by an earlier search
                    ' keep their colour.
                    mObjDG.Rows(intRow).Cells(intColumn).Style.BackColor = ReportConstants.CELL_HIGHLIGHT_BACK_COLOR
                    mlngFindItemFound = mlngFindItemFound + 1
                    If mlngFirstFoundRow = -1 Then
                        mlngFirstFoundRow = intRow
                    End If
                End If
                intColumn = intColumn + 1
            Loop
            intRow = intRow + 1
        Loop
        objProgressDlg.CloseDialog()
        If mlngFirstFoundRow <> -1 Then
            ' Scrolls the grid so the first row with a match is shown, using its first cell.
            mObjDG.FirstDisplayedCell = mObjDG.Rows(mlngFirstFoundRow).Cells(0)
        End If
    End Sub

    ''' <summary>
    ''' '*' stands for any run of characters: each '*' becomes '+*+', any '+' at either end is
    ''' trimmed, and the pattern is split on '+', so '*abc*' gives parts '*', 'abc', '*'. Each
    ''' literal part gets its InStr position in arrPositions, while '*' parts keep the marker '*'.
    ''' </summary>
    Private Function IsPatternMatch(ByVal strText As String, ByVal strPattern As String) As Boolean
        strPattern = Replace(strPattern, "*", "+*+")
        Dim blnMatch As Boolean
        Dim intIndex As Short
        Dim intInnerIndex As Short
        Dim arrParts As Object
        Dim arrPositions As Object

        If Left(strPattern, 1) = "+" Then strPattern = Mid(strPattern, 2)
        If Right(strPattern, 1) = "+" Then strPattern = Left(strPattern, Len(strPattern) - 1)
        arrParts = Split(strPattern, "+")
        ReDim arrPositions(UBound(arrParts))

        For intIndex = 0 To UBound(arrParts)
            arrPositions(intIndex) = "*"
        Next

        For intIndex = 0 To UBound(arrParts)
            If arrParts(intIndex) <> "*" And Not IsNothing(arrParts(intIndex)) Then
                arrPositions(intIndex) = InStr(strText, arrParts(intIndex))
                ' A literal first part must be a prefix: with 'ab*', 'abz' keeps position 1 but
                ' 'zab' is set to -1.
                If intIndex = 0 Then
                    If Left(strText, Len(arrParts(intIndex))) <> arrParts(intIndex) Then
                        arrPositions(intIndex) = -1
                    End If
                End If
                If arrPositions(intIndex) <> 0 Then
                    ' A literal last part must be a suffix: with '*ab', 'xab' keeps position 2 but
                    ' 'abx' is set to -1.
                    If intIndex = UBound(arrParts) Then
                        If arrPositions(UBound(arrPositions)).ToString() <> "*" Then
                            If Right(strText, Len(arrParts(intIndex))) <> arrParts(intIndex) Then
                                arrPositions(intIndex) = -1
                            End If
                        End If
                    End If
                End If
            End If
        Next

        blnMatch = True
        ' Two literal parts that end up with the same position make the result False.
        For intIndex = 0 To UBound(arrPositions)
            For intInnerIndex = 0 To UBound(arrPositions)
                If CStr(arrPositions(intInnerIndex)) <> "*" Then
                    If intInnerIndex <> intIndex Then
                        If CStr(arrPositions(intIndex)) = CStr(arrPositions(intInnerIndex)) Then
                            blnMatch = False
                            Exit For
                        End If
                    End If
                End If
            Next
        Next

        If blnMatch Then
            ' A literal part that was not found (0) or failed the prefix or suffix test (-1) makes
            ' the result False.
            For intIndex = 0 To UBound(arrPositions)
                If CStr(arrPositions(intIndex)) <> "*" Then
                    If arrPositions(intIndex) <= 0 Then
                        blnMatch = False
                        Exit For
                    End If
                End If
            Next
        End If

        Return blnMatch
    End Function

    Private Sub objProgressDlg_onReportCollectionCanceled() Handles objProgressDlg.onReportCollectionCanceled
        mblnContinueSearch = False
    End Sub
End Class
End Namespace
