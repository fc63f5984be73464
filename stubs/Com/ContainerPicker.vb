' Stand-in for the container-picker COM component (ProgIds VSSADObjSel.ContainerPicker and
' VSSADOBJSEL.ContainerSelectionInfo), an outside Windows component that is not to be had here.
' The picker lists the organizational units and containers under the root path it is given, read
' over LDAP, and fills the selection object with the one the user picks.
' Only the members that the program calls are here.
Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace VSSADObjSel
    ''' <summary>The container that the user picked.</summary>
    <ComVisible(True), ProgId("VSSADOBJSEL.ContainerSelectionInfo")>
    Public Class ContainerSelectionInfo
        Public Property DistinguishedName As String = String.Empty
        Public Property ObjectClass As String = String.Empty
    End Class

    <ComVisible(True), ProgId("VSSADObjSel.ContainerPicker")>
    Public Class ContainerPicker

        ''' <summary>
        ''' Shows the containers below strRootADsPath (LDAP://server/DN) and returns the dialog
        ''' result as a number (1 = OK, 2 = Cancel). On OK the selection object holds the container.
        ''' </summary>
        Public Function ShowContainerPicker(ByVal strRootADsPath As String, ByVal strUserName As String, ByVal strPassword As String, ByVal hwndOwner As Object, ByVal strDialogCaption As String, ByVal strDialogTitle As String, ByRef objContainerSelectionInfo As Object) As Integer
            Dim containers As New List(Of String())
            Using root As New DirectoryEntry(strRootADsPath, NullIfEmpty(strUserName), NullIfEmpty(strPassword))
                Using searcher As New DirectorySearcher(root, "(|(objectClass=organizationalUnit)(objectClass=container))", New String() {"distinguishedName", "objectClass"}, SearchScope.Subtree)
                    For Each result As SearchResult In searcher.FindAll()
                        Dim classes = result.Properties("objectClass")
                        containers.Add(New String() {CStr(result.Properties("distinguishedName")(0)), CStr(classes(classes.Count - 1))})
                    Next
                End Using
            End Using

            Using dialog As New Form, list As New ListBox, okButton As New Button, cancelButton As New Button
                dialog.Text = If(String.IsNullOrEmpty(strDialogTitle), strDialogCaption, strDialogCaption & " - " & strDialogTitle)
                dialog.FormBorderStyle = FormBorderStyle.FixedDialog
                dialog.StartPosition = FormStartPosition.CenterParent
                dialog.ClientSize = New Drawing.Size(460, 330)
                list.SetBounds(10, 10, 440, 270)
                For Each container As String() In containers
                    list.Items.Add(container(0))
                Next
                okButton.Text = "OK"
                okButton.DialogResult = DialogResult.OK
                okButton.SetBounds(290, 292, 75, 26)
                cancelButton.Text = "Cancel"
                cancelButton.DialogResult = DialogResult.Cancel
                cancelButton.SetBounds(375, 292, 75, 26)
                dialog.Controls.AddRange(New Control() {list, okButton, cancelButton})
                dialog.AcceptButton = okButton
                dialog.CancelButton = cancelButton

                If dialog.ShowDialog() = DialogResult.OK AndAlso list.SelectedIndex >= 0 Then
                    objContainerSelectionInfo.DistinguishedName = containers(list.SelectedIndex)(0)
                    objContainerSelectionInfo.ObjectClass = containers(list.SelectedIndex)(1)
                    Return DialogResult.OK
                End If
            End Using
            Return DialogResult.Cancel
        End Function

        Private Shared Function NullIfEmpty(ByVal value As String) As String
            If String.IsNullOrEmpty(value) Then Return Nothing
            Return value
        End Function
    End Class
End Namespace
