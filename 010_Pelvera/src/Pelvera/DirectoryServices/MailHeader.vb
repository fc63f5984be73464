' Holds a single mail header's name and value as public string fields.
Namespace Pelvera.DirectoryServices
Public Class MailHeader
    Public Header_Name, Header_Value As String
    Public Sub New(ByVal HeaderName As String, ByVal HeaderValue As String)
        ' Stores both strings unchanged, without checks.
        Header_Name = HeaderName : Header_Value = HeaderValue
    End Sub

End Class

End Namespace
