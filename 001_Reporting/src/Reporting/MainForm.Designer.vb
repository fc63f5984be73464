Namespace Reporting
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (_components Is Nothing) Then
                _components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer
    Public WithEvents ImgToolBar As System.Windows.Forms.ImageList
    Public WithEvents img16by16_org As System.Windows.Forms.ImageList
    Public WithEvents img16by16 As System.Windows.Forms.ImageList

End Class
End Namespace
