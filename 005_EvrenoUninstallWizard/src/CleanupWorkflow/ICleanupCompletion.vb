' Declares the callback that CleanupProcessView.DoCleanup calls once its background cleanup has
' ended.
Namespace CleanupWorkflow

Friend Interface ICleanupCompletion
   Sub Finish()
End Interface

End Namespace
