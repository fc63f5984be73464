' Status codes. A variable that is never assigned holds 0, which is Success.
Namespace Pelvera.DirectoryServices
Public Enum EMailStaus
    Failure = 1
    Success = 0
    None = -1
    OK = 2
    Cancel = 3
End Enum
End Namespace
