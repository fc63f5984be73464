' Builds a formatted, read-only style summary of power-search settings inside a RichTextBox, plus
' small helpers for check boxes, report file names, moving list-view fields and resolving account
' SIDs. InitializeRichTextBoxForPowerSearch walks a PowerSearchSettings object and writes one
' labelled line per setting. Each label goes through AppendBoldLabel, which moves the caret to the
' end and switches the selection font bold then back to regular. The caret position and selection
' font of the box are therefore state shared by both methods, so appends must stay strictly
' sequential. GetAccountSid resolves a name to a string SID through LookupAccountName and
' ConvertSidToStringSid.
#Region "Imports"

Imports EVRENOManager60
Imports EVRENOManager60.Support
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Pelvera.CompareReports
Imports System.Resources.ResourceManager
Imports System.Collections.Generic
Imports System.Text
Imports System.Resources
Imports System.Windows.Forms
Imports System.Drawing

#End Region
Namespace Reporting
Partial Module ReportFunctions

#Region "Functions"

    ''' <summary>
    ''' Appends the summary to whatever the box already holds. In ShowAll mode every setting section
    ''' is written; in any other mode only the permissions block is. Errors are shown in a message
    ''' box rather than rethrown.
    ''' </summary>
    Public Sub InitializeRichTextBoxForPowerSearch(ByVal FinalSettings As PowerSearchSettings, ByRef rtxtSummary As RichTextBox, Optional ByRef strSearchDescription As String = Nothing, Optional ByVal DisplayFor As ReportConstants.PermissionsDisplayMode = ReportConstants.PermissionsDisplayMode.ShowAll)
        Try
            Dim iCount As Integer = 0

            Cursor.Current = Cursors.WaitCursor
            With rtxtSummary
                ' Every section from the search description down to the objects to search depends
                ' on this check; the permissions block after End If is written in all modes.
                If DisplayFor = ReportConstants.PermissionsDisplayMode.ShowAll Then

                    ' The optional parameter only acts as a switch. The text printed comes from
                    ' FinalSettings.SearchDescription, not from strSearchDescription.
                    If strSearchDescription IsNot Nothing Then
                        ' AppendBoldLabel inserts the bold label itself while this argument is
                        ' being built, and it returns Nothing, which concatenates as empty. So the
                        ' label reaches the box first, and AppendText then adds the space and the
                        ' value after it.
                        .AppendText(Microsoft.VisualBasic.Space(1) & AppendBoldLabel("Search description: ", rtxtSummary) & FinalSettings.SearchDescription & vbCrLf)
                        .AppendText(vbCrLf)
                    End If

                    .AppendText(Microsoft.VisualBasic.Space(1) & AppendBoldLabel("Domain name: ", rtxtSummary) & FinalSettings.strDomainName & vbCrLf)
                    .AppendText(vbCrLf)

                    .AppendText(Microsoft.VisualBasic.Space(1) & AppendBoldLabel("Domain controller name: ", rtxtSummary) & FinalSettings.strDCName & vbCrLf)
                    .AppendText(vbCrLf)

                    ' An empty or Nothing user name falls back to the name of the current Windows
                    ' user from My.User.
                    If Not String.IsNullOrEmpty(FinalSettings.strUserName) Then
                        .AppendText(Microsoft.VisualBasic.Space(1) & AppendBoldLabel("User name: ", rtxtSummary) & FinalSettings.strUserName & vbCrLf)
                    Else
                        .AppendText(Microsoft.VisualBasic.Space(1) & AppendBoldLabel("User name: ", rtxtSummary) & My.User.Name & vbCrLf)
                    End If

                    ' This comparison is case-sensitive because ignoreCase is False, unlike the
                    ' "Common Tasks" check further down.
                    If String.Compare(FinalSettings.SelectedPermissionType, "Common Tasks", False) <> 0 Then
                        .AppendText(vbCrLf)
                        .AppendText(Microsoft.VisualBasic.Space(1) & AppendBoldLabel("ACE type: ", rtxtSummary) & Microsoft.VisualBasic.Space(1))
                        ' Joins by position, not by value, so duplicate entries still print. For
                        ' example, A, B, C gives Count - 1 = 2; iCount 0 writes "A, ", 1 writes
                        ' "B, " and 2 writes "C". An empty list leaves the label with nothing
                        ' after it.
                        For Each AceType As String In FinalSettings.SelectedAceTypeInfo
                            If iCount <> FinalSettings.SelectedAceTypeInfo.Count - 1 Then
                                iCount = iCount + 1
                                .AppendText(AceType & ", ")
                            Else
                                .AppendText(AceType)
                            End If
                        Next
                        ' Resets the counter so it starts from zero if the loop is ever reached
                        ' again.
                        iCount = 0
                        .AppendText(vbCrLf)
                    End If
                    .AppendText(vbCrLf)
                    ' IIf returns Object, and both branches are evaluated; the result is
                    ' concatenated as "Yes" or "No".
                    .AppendText(Microsoft.VisualBasic.Space(1) & AppendBoldLabel("Exact match for permissions: ", rtxtSummary) & IIf(FinalSettings.IsExactMatchForPermissions = True, "Yes", "No"))
                    .AppendText(vbCrLf)
                    .AppendText(vbCrLf)

                    .AppendText(Microsoft.VisualBasic.Space(1) & AppendBoldLabel("Include SID: ", rtxtSummary) & IIf(FinalSettings.IncludeSID = True, "Yes", "No"))
                    .AppendText(vbCrLf)
                    .AppendText(vbCrLf)

                    ' Group membership and built-in principal options only apply when accounts are
                    ' narrowed, so they are hidden for AllAccounts.
                    If FinalSettings.AccountSelectionType <> Common.AccountsSelectionEnum.AllAccounts Then
                        .AppendText(Microsoft.VisualBasic.Space(1) & AppendBoldLabel("Include group membership: ", rtxtSummary) & IIf(FinalSettings.IncludeGroupMemberShip = True, "Yes", "No"))
                        .AppendText(vbCrLf)
                        .AppendText(vbCrLf)

                        .AppendText(Microsoft.VisualBasic.Space(1) & AppendBoldLabel("Exclude built-in security principals: ", rtxtSummary) & IIf(FinalSettings.ExcludeBuiltinSecurityPrincipals = True, "Yes", "No"))
                        .AppendText(vbCrLf)
                        .AppendText(vbCrLf)
                    End If
                    ' The Matching Ace line is written only when the permission type is neither
                    ' "Special(Advanced) Permissions" nor "Common Tasks", both compared ignoring
                    ' case.
                    If String.Compare(FinalSettings.SelectedPermissionType, "Special(Advanced) Permissions", True) <> 0 Then
                        If String.Compare(FinalSettings.SelectedPermissionType, "Common Tasks", True) <> 0 Then
                            .AppendText(Microsoft.VisualBasic.Space(1) & AppendBoldLabel("Matching Ace: ", rtxtSummary) & IIf(FinalSettings.ShowSpecific = True, "Yes", "No"))
                            .AppendText(vbCrLf)
                            .AppendText(vbCrLf)
                        End If
                    End If

                    ' The integer value of the enum is turned into display text by
                    ' PowerSearchSettings.EnumToString, keyed by the caption string passed with
                    ' it.
                    .AppendText(Microsoft.VisualBasic.Space(1) & AppendBoldLabel("Accounts selection type:" & Space(1), rtxtSummary) & PowerSearchSettings.EnumToString("Accounts selection type", CInt(FinalSettings.AccountSelectionType)))
                    .AppendText(vbCrLf)
                    .AppendText(vbCrLf)
                    If FinalSettings.AccountSelectionType <> Common.AccountsSelectionEnum.AllAccounts Then
                        .AppendText(Microsoft.VisualBasic.Space(1) & AppendBoldLabel("Accounts filters:" & Space(1), rtxtSummary) & PowerSearchSettings.EnumToString("Accounts filters", CInt(FinalSettings.AccountsStatusFilters)))
                        .AppendText(vbCrLf)
                        .AppendText(vbCrLf)

                        ' For example, a duration of 30 produces "Last logon < 30 " followed by
                        ' whatever the denomination's ToString returns.
                        Dim strInactiveDetails As String = "Last logon < " & FinalSettings.InactiveDuration.ToString & Space(1) & FinalSettings.InactiveDenomination.ToString

                        .AppendText(Microsoft.VisualBasic.Space(1) & AppendBoldLabel("Inactive accounts threshold" & " : " & Space(1), rtxtSummary) & strInactiveDetails)
                        .AppendText(vbCrLf)
                        .AppendText(vbCrLf)
                    End If
                    If FinalSettings.AccountSelectionType = Common.AccountsSelectionEnum.SpecificAccounts Then
                        .AppendText(Microsoft.VisualBasic.Space(1) & AppendBoldLabel("Included account(s):", rtxtSummary) & vbCrLf)
                        ' Only the ObjectName of each dictionary value is shown, indented 30
                        ' spaces; the keys are not printed.
                        For Each objSelectedObject As KeyValuePair(Of String, ContainerInfo) In FinalSettings.AccountsInfo
                            .AppendText(Microsoft.VisualBasic.Space(30) & objSelectedObject.Value.ObjectName & vbCrLf)
                        Next
                        .AppendText(vbCrLf)
                    End If

                    .AppendText(Microsoft.VisualBasic.Space(1) & AppendBoldLabel("Search scope: ", rtxtSummary) & FinalSettings.SearchInfoItems.SearchScope & vbCrLf)
                    .AppendText(vbCrLf)

                    ' String.Compare without an ignoreCase argument is case-sensitive, so the
                    ' container list appears only for that exact scope text.
                    If String.Compare("Selected container", FinalSettings.SearchInfoItems.SearchScope) = 0 Then
                        .AppendText(Microsoft.VisualBasic.Space(1) & AppendBoldLabel("Selected container(s): ", rtxtSummary))
                        .AppendText(vbCrLf)
                        For Each cInfo As ContainerInfo In FinalSettings.SearchInfoItems.SelectedContainerInfo
                            .AppendText(Microsoft.VisualBasic.Space(20) & cInfo.DistinguishedName & vbCrLf)
                        Next
                        .AppendText(vbCrLf)
                    End If
                    If Not FinalSettings.IsDelegationTasksSelected Then
                        .AppendText(Microsoft.VisualBasic.Space(1) & AppendBoldLabel("Objects to search: ", rtxtSummary))

                        ' Copies ObjTOSearch into a new List so CommaSeperatedString receives a
                        ' List(Of String).
                        Dim ObjToSearch As New List(Of String)(FinalSettings.SearchInfoItems.ObjTOSearch)
                        Dim strAddComma As String = CommaSeperatedString(ObjToSearch, True)
                        .AppendText(strAddComma)
                        .AppendText(vbCrLf)
                        .AppendText(vbCrLf)
                        strAddComma = String.Empty
                        ObjToSearch = Nothing
                    End If
                End If
                .AppendText(Microsoft.VisualBasic.Space(1) & AppendBoldLabel("Selected permission(s):", rtxtSummary) & vbCrLf)

                Dim SpacingForPermissions As Integer
                Dim lenSelectedPermission As Integer = FinalSettings.SelectedPermissionsInfo.Count
                Dim index As Integer = 0
                For Each Permission As Object In FinalSettings.SelectedPermissionsInfo

                    index += 1
                    ' In BSP mode each permission group gets a leading blank line and an indent of
                    ' 1; in every other mode values are indented 25 spaces under their type.
                    If DisplayFor = ReportConstants.PermissionsDisplayMode.ShowPermissionsOnlyForBSP Then
                        .AppendText(vbCrLf)
                        SpacingForPermissions = 1
                    Else
                        SpacingForPermissions = 25
                    End If

                    ' Permission is typed as Object, so PermissionType, colPermissionDetails and
                    ' Value.Permissions are resolved by late binding at run time. An item missing
                    ' one of these members throws and ends up in the Catch.
                    .AppendText(Microsoft.VisualBasic.Space(1) & AppendBoldLabel(Permission.PermissionType, rtxtSummary) & vbCrLf)
                    For Each objPermissionInfo As Object In Permission.colPermissionDetails
                        For Each _Permission As String In objPermissionInfo.Value.Permissions
                            .AppendText(Microsoft.VisualBasic.Space(SpacingForPermissions) & _Permission & vbCrLf)
                        Next
                    Next
                    .AppendText(vbCrLf)


                Next
                ' Moves the caret back to the start so the box shows the top of the summary.
                .SelectionStart = 0

            End With
            Cursor.Current = Cursors.Default
            FinalSettings = Nothing
        Catch ex As Exception
            ' Any exception stops the summary part-way; text already appended stays in the box.
            MsgBox(ex.Message)
            FinalSettings = Nothing
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Writes strValue at the end of the box in bold 8.25 pt, then leaves the selection font
    ''' regular 8.25 pt so the next appended text is not bold. It has no Return, so it yields
    ''' Nothing and callers get only the side effect.
    ''' </summary>
    Private Function AppendBoldLabel(ByRef strValue As String, ByRef rtxtSummary As RichTextBox) As Object
        rtxtSummary.SelectionStart = Len(rtxtSummary.Text)
        rtxtSummary.SelectionFont = Compatibility.VB6.Support.FontChangeBold(rtxtSummary.SelectionFont, True)
        rtxtSummary.SelectionFont = Compatibility.VB6.Support.FontChangeSize(rtxtSummary.SelectionFont, 8.25)
        ' Setting SelectedText replaces the empty selection at the end, so the label is inserted
        ' with the bold font just set.
        rtxtSummary.SelectedText = strValue
        ' Re-positions at the new end, because inserting the label moved the text length past the
        ' old caret.
        rtxtSummary.SelectionStart = Len(rtxtSummary.Text)
        rtxtSummary.SelectionFont = Compatibility.VB6.Support.FontChangeBold(rtxtSummary.SelectionFont, False)
        rtxtSummary.SelectionFont = Compatibility.VB6.Support.FontChangeSize(rtxtSummary.SelectionFont, 8.25)
    End Function

    ''' <summary>
    ''' Checks every box in the array and returns True. For Nothing or an empty array it falls
    ''' through and returns the Boolean default, False.
    ''' </summary>
    Public Function MakeDefaultCheckonCheckBoxes(ByRef chkControls() As CheckBox) As Boolean
        If chkControls IsNot Nothing Then
            If chkControls.Length > 0 Then
                For Each chk As CheckBox In chkControls
                    chk.Checked = True
                Next
                Return True
            End If
        End If
    End Function
    Public Function GetReportNameForPowerSearch(ByRef strReportName As String, ByRef strDCName As String) As Boolean

        Try
            ' For example, a DC name of " DC01" becomes "DC01-powersearch.ark" after Trim. A
            ' Nothing name concatenates as empty, giving "-powersearch.ark".
            strReportName = strDCName & "-powersearch.ark"
            strReportName = strReportName.Trim()
            Return True
        Catch exp As Exception
            StartupHelpers.WriteToLog("mFunctions", "GetReportIDForPowerSearch", exp.Message, 0L, "", "")
            Exit Function
        End Try


    End Function
    ''' <summary>
    ''' Up is allowed unless the item is first; down is allowed unless it is last. With 5
    ''' attributes, index 4 cannot move down and index 0 cannot move up. Any other direction returns
    ''' False.
    ''' </summary>
    Private Function CanMoveField(ByRef iMoveType As ReportConstants.FieldMoveDirection, ByRef iIndex As Short, ByRef iCountAttributesList As Integer) As Boolean

        If iMoveType = ReportConstants.FieldMoveDirection.MoveFieldUP Then
            If iIndex <> 0 Then
                Return True
            End If
        ElseIf iMoveType = ReportConstants.FieldMoveDirection.MoveFieldDown Then
            If iIndex <> iCountAttributesList - 1 Then
                Return True
            End If
        End If
    End Function

    'Shifts single listviewitem to up/down
    Private Sub AddFieldToListView2(ByRef lvw As ListView, ByVal strAttrib As String, ByVal strDiaplay As String, ByRef lstColumnValues As List(Of String), ByRef iMoveType As ReportConstants.FieldMoveDirection, ByVal iIndex As Short, Optional ByVal obj As Object = Nothing)
        Try
            Dim lvItem As ListViewItem
            Dim strTemp As String

            ' Inserts a new item one slot above or below iIndex with strAttrib as key and
            ' strDiaplay as text. For example, with iIndex 3 and a move up, the item goes to
            ' position 2 and the old item there shifts to 3. A direction other than up or down
            ' leaves lvItem unset, so the next use throws and is logged.
            If iMoveType = ReportConstants.FieldMoveDirection.MoveFieldUP Then
                lvItem = lvw.Items.Insert(iIndex - 1, strAttrib, strDiaplay, "")
            ElseIf iMoveType = ReportConstants.FieldMoveDirection.MoveFieldDown Then
                lvItem = lvw.Items.Insert(iIndex + 1, strAttrib, strDiaplay, "")
            End If

            If lstColumnValues IsNot Nothing Then
                ' This collection wraps the new item's own SubItems, so each value added becomes
                ' the next column after the item text, in list order.
                Dim lvSubItems As New ListViewItem.ListViewSubItemCollection(lvItem)
                For Each strTemp In lstColumnValues
                    lvSubItems.Add(strTemp)
                Next
            End If
            If obj IsNot Nothing Then
                lvItem.Tag = obj
            End If
            ' Selecting the inserted item keeps the highlight on the field that was moved.
            lvItem.Selected = True
        Catch ex As Exception
            StartupHelpers.WriteToLog("mFunctions", "AddFieldToListView-Overloaded", ex.Message, 0L, "", "")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Returns the account's SID in string form, or an empty string when lookup or conversion fails
    ''' or an exception is caught.
    ''' </summary>
    Public Function GetAccountSid(ByVal username As String, ByVal systemname As String) As String
        Dim cchDomainName As Integer, cbSid As Integer, peUse As Integer
        Dim ptrStringSid As IntPtr, ptrNoSid As IntPtr
        Dim ptrSid As IntPtr
        Dim sbDomainName As StringBuilder
        Dim bResult As Boolean
        Dim strDomainName As String = String.Empty
        sbDomainName = New StringBuilder()
        Dim strSid As String = String.Empty
        Try
            ' This first call passes no SID buffer so that it reports the required SID size in
            ' cbSid and the domain name length in cchDomainName. Its result is ignored because it
            ' is expected to fail.
            bResult = LookupAccountName(systemname, username, ptrNoSid, cbSid, Nothing, cchDomainName, peUse)
            ptrSid = Marshal.AllocHGlobal(cbSid)
            sbDomainName.EnsureCapacity(cchDomainName)
            ' The second call fills the buffer just allocated. An unknown account leaves cbSid at
            ' zero, so this call fails and the result stays empty.
            bResult = LookupAccountName(systemname, username, ptrSid, cbSid, Space(cchDomainName), cchDomainName, peUse)
            If bResult Then
                ' The string SID is copied into managed memory before its native buffer is freed.
                ' That buffer is freed only when conversion succeeded, since otherwise nothing was
                ' allocated for it.
                If ConvertSidToStringSid(ptrSid, ptrStringSid) Then
                    Dim strFirstSid As String = Marshal.PtrToStringAuto(ptrStringSid)
                    strSid = strFirstSid
                    Marshal.FreeHGlobal(ptrStringSid)
                End If
            End If
            Marshal.FreeHGlobal(ptrSid)
            If strSid <> "" Then
                Return strSid
            End If
            ' Repeats the whole size-query, allocate and convert sequence once when the first
            ' attempt produced no SID.
            If strSid = "" Then
                bResult = LookupAccountName(systemname, username, ptrNoSid, cbSid, Nothing, cchDomainName, peUse)
                ptrSid = Marshal.AllocHGlobal(cbSid)
                sbDomainName.EnsureCapacity(cchDomainName)
                bResult = LookupAccountName(systemname, username, ptrSid, cbSid, Space(cchDomainName), cchDomainName, peUse)
                If bResult Then
                    If ConvertSidToStringSid(ptrSid, ptrStringSid) Then
                        Dim strRetrySid As String = Marshal.PtrToStringAuto(ptrStringSid)
                        strSid = strRetrySid
                        Marshal.FreeHGlobal(ptrStringSid)
                    End If
                End If
                Marshal.FreeHGlobal(ptrSid)
            End If
        Catch ex As Exception
            ' Logs the error; the function then returns whatever strSid held, which is empty if no
            ' attempt succeeded.
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "GetAccountSid", "")
        End Try
        Return strSid
    End Function

#End Region

End Module
End Namespace
