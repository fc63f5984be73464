' Hides the form as soon as it starts closing, with a wait cursor during the hide, and then runs
' the normal closing steps.
Namespace MelteRio
Public Class frmMySettings

    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        Cursor.Current = Cursors.WaitCursor
        Me.Hide()
        Cursor.Current = Cursors.Default
        ' The base call raises FormClosing after the hide, so a handler that cancels leaves the
        ' form open but hidden.
        MyBase.OnFormClosing(e)
    End Sub

End Class
End Namespace
