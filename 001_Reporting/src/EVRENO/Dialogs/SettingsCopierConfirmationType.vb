' Choices the copier confirmation dialog reports; LeaveAsIs is its default.
Namespace EVRENO.Dialogs
Public Enum SettingsCopierConfirmationType As Integer
    LeaveAsIs = 0
    CopySettings = 1
    MoveSettings = 2
End Enum
End Namespace
