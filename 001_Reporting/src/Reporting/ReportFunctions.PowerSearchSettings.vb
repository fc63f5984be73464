' Reads the saved main settings of one power search report from a database and returns them
' through ByRef parameters, and also prunes empty top-level nodes from a TreeView.
' GetMainSettingsForPowerSearch opens a connection and runs a forward-only, read-only query
' against one of two tables. It copies the columns into the caller's variables and then either
' splits two CSV columns into lists or hands them back as raw strings. Its Finally block closes
' the recordset and connection on every exit, including the early exits inside the Try. Failures
' are written to the log and reported as a False result rather than thrown.
Imports System.Data.SqlClient
Imports System.text
Imports EVRENOManager60.Support.Common
Imports System.Windows.Forms
Imports System.Math
Imports System.Data.SqlClient.SqlDataReader
Imports System.IO
Imports EVRENOManager60
Imports System.Management
Imports EVRENOManager60.Support.DataUtilities
Imports Microsoft.VisualBasic.FileIO
Imports EVRENOManager60.Support.UserInterface
Imports EVRENOManager60.Support.DirServices
Imports EVRENOManager60.Support.ReportUtilities
Imports EVRENOManager60.Support.Product
Imports EVRENOManager60.Support
Imports System.Security
Imports System.Runtime.InteropServices
Imports System.Management.Automation
Imports EVRENOManager60.Support.PlugInInfo
Imports VB = Microsoft.VisualBasic
Imports EVRENOManager60.Support.PowerShellHandler
Imports EVRENOManager60.Support.Security
Imports System.Windows.Forms.CheckedListBox

Namespace Reporting
Partial Module ReportFunctions

    ''' <summary>
    ''' Removes only the top-level nodes that have no children and leaves deeper levels untouched,
    ''' so a root holding a single empty child node is kept.
    ''' </summary>
    Private Sub RemoveChildlessNodes(ByRef e As TreeView)
        Try
            If (e.Nodes.Count <> 0) Then

                ' Walks the indexes from last to first so that removing a node does not shift the
                ' positions of nodes still to be visited.
                For nodIndex As Integer = e.Nodes.Count - 1 To 0 Step -1
                    Dim objNode As TreeNode = e.Nodes(nodIndex)
                    If Not objNode Is Nothing Then
                        If (objNode.Nodes.Count = 0) Then
                            e.Nodes.Remove(objNode)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' On an exception the loop stops, so nodes already removed stay removed and the rest
            ' are left as they were.
            WriteToLog("mFunctions", "AfterTreeViewLoadCheck", ex.Message, 0, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' loads main setting parameters for given power search report
    ''' </summary>
    Public Function GetMainSettingsForPowerSearch(ByVal strReportName As String, ByVal strDataBaseName As String, _
        ByRef strDCName As String, ByRef strDomainName As String, ByRef strPermissionType As String, _
        ByRef strSearchScope As String, ByRef iPermissionAssignment As Short, ByRef blnShowSpecific As Boolean, _
        ByRef blnDelegationSearch As Boolean, ByRef blnExactMatchForPermissions As Boolean, ByRef blnIncludeSID As Boolean, _
        ByRef AccountsSelectionType As AccountsSelectionEnum, ByRef AccountsFilters As Integer, ByRef exobjDuration As Object, _
        ByRef ExcludeBSP As Boolean, ByRef IsIncludeGroupMemberShip As Boolean, ByVal blnGetArrayFormat As Boolean, _
         Optional ByRef strAceType As String = "", Optional ByRef strObjectsTosearch As String = "", _
         Optional ByRef ColAceInfo As List(Of String) = Nothing, Optional ByRef colObjectsToSearch As List(Of String) = Nothing, _
         Optional ByVal IsBuiltin As Boolean = False) As Boolean

        ' Becomes True only after every column has been read; if the connection or recordset
        ' cannot be opened, it stays False and the function ends with its default False result.
        Dim flagReturn As Boolean = False
        Dim rsMainSettings As Object = Nothing
        Dim cnMainSettings As Object = Nothing
        Dim strSearchQuery As String = Nothing
        Dim strFieldsToDisplay As String = ""
        Dim strFieldResults As String = String.Empty
        Dim strAceTypeSaved As String = String.Empty
        Try
            Dim blnOpenConnection As Boolean = OpenConnection(cnMainSettings, CurrentPath(strDataBaseName))
            If blnOpenConnection Then
                ' Built-in reports are looked up by BRID in their own table, while user reports
                ' are matched on their name in tblPowerSearchMain.
                If IsBuiltin Then
                    strSearchQuery = "Select * from tblBuiltinPSMain where [BRID] = " & Quotes(strReportName)
                Else
                    strSearchQuery = "Select * from tblPowerSearchMain where [Power Search Name] = " & Quotes(strReportName)
                End If
                Dim blnOpenrecordset As Boolean = OpenRecordSet(rsMainSettings, strSearchQuery, cnMainSettings, _
                    CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseServer, True)
                If blnOpenrecordset Then
                    If Not IsBuiltin Then
                        ' A user report is used only when its Status is exactly "D". Any other
                        ' status returns False at once, and the Finally block still closes the
                        ' recordset and connection.
                        Dim fltstrinfo As String = rsMainSettings("Status").Value
                        If Not fltstrinfo = "D" Then
                            GetMainSettingsForPowerSearch = False
                            Exit Function
                        End If
                        'stores server name for DC Based search and Domain Name for DomainBased Search
                        strDCName = rsMainSettings("DC Name").Value
                        strDomainName = rsMainSettings("Domain Name").Value
                    End If
                    strPermissionType = rsMainSettings("Permission Type").value
                    strFieldResults = rsMainSettings("Objects To search").Value   'Stores the objects to be search i.e. Folders and File
                    strAceTypeSaved = rsMainSettings("Ace Type").Value    'Stores the Ace type for selected permissions
                    iPermissionAssignment = rsMainSettings("Permission Assignment").value
                    blnShowSpecific = rsMainSettings("IsShowSpecific").value
                    blnDelegationSearch = rsMainSettings("IsDelegation").Value
                    blnExactMatchForPermissions = rsMainSettings("IsExactPermissions").value
                    blnIncludeSID = rsMainSettings("IsIncludeSID").value
                    AccountsSelectionType = rsMainSettings("AccountSelectionType").Value
                    AccountsFilters = rsMainSettings("AccountsStatusFilters").value
                    ' Duration and Denomination are read only when a selection other than all
                    ' accounts is saved; otherwise exobjDuration keeps the caller's value. The
                    ' ExpandoObject is filled through late binding, so these members exist only
                    ' when this branch runs.
                    If AccountsSelectionType <> AccountsSelectionEnum.AllAccounts Then
                        exobjDuration = New Dynamic.ExpandoObject
                        exobjDuration.Duration = rsMainSettings("Duration").Value
                        exobjDuration.Denomination = rsMainSettings("Denomination").Value
                    End If
                    ExcludeBSP = rsMainSettings("IsExcludeBSP").Value
                    IsIncludeGroupMemberShip = rsMainSettings("IsIncludeGroupMemberShip").Value
                    strFieldsToDisplay = rsMainSettings("Fields-list").Value
                    strSearchScope = rsMainSettings("Search Scope").Value
                    flagReturn = True
                    CloseRecordset(rsMainSettings, True)
                End If
                CloseConnection(cnMainSettings)
            End If
            If flagReturn Then
                If blnGetArrayFormat Then
                    ' The check is Length > 1, so a one-character value such as "F" is logged as
                    ' empty and ColAceInfo keeps whatever the caller passed, which defaults to
                    ' Nothing.
                    If strAceTypeSaved.Length > 1 Then
                        ColAceInfo = ConvertCSVToList(strAceTypeSaved, Nothing)
                    Else
                        WriteToLog("mFunctions", "GetMainSettings", "Acetype is stored empty in Database", 0, "", "")
                    End If
                    If strFieldResults.Length > 1 Then
                        colObjectsToSearch = ConvertCSVToList(strFieldResults, Nothing)
                    Else
                        WriteToLog("mFunctions", "GetMainSettings", "Objects to search is stored empty in Database", 0, "", "")
                    End If
                    ' True only when both lists are set. A caller that passes non-Nothing lists in
                    ' will also pass this check even if the stored columns were too short to
                    ' parse.
                    GetMainSettingsForPowerSearch = (colObjectsToSearch IsNot Nothing) And (ColAceInfo IsNot Nothing)
                Else
                    ' In string format the CSV text is returned unparsed and the result is True
                    ' whatever the column lengths are.
                    strAceType = strAceTypeSaved
                    strObjectsTosearch = strFieldResults
                    GetMainSettingsForPowerSearch = True
                End If
                Exit Function
            End If
        Catch ex As Exception
            WriteToLog("mFunctions", "GetMainSettingsForPowerSearch", ex.Message, 0, "", "")
            Return False
        Finally
            ' Runs on the success path, the Status early exit and the exception path alike, so the
            ' connection opened at the start is always released.
            CloseRecordset(rsMainSettings, True)
            CloseConnection(cnMainSettings)
            strFieldsToDisplay = String.Empty
            strAceTypeSaved = String.Empty
            strFieldResults = String.Empty
            strSearchQuery = String.Empty
        End Try
    End Function

End Module
End Namespace
