' Holds progress text, cancel-button state and a Long count as plain public fields.
Namespace MelteRio

Public Class ProcessDetailInfo

    Public CurrentProcessInfo As String
    Public OverAllProcessInfo As String
    Public IsCancelButtonEnabled As Boolean
    Public OverAllCount As Long

End Class

End Namespace
