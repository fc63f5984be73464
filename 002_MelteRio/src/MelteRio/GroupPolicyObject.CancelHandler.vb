' Sets _cancelled when the processing dialog reports that report collection was cancelled.
Namespace MelteRio
Partial Public Class GroupPolicyObject

    Private Sub RequestStop() Handles objProcessingDlg.onReportCollectionCanceled
        _cancelled = True
    End Sub

End Class
End Namespace
