' Holds the settings for one comparison run: a SQL-support flag, source and target file paths, and
' a header list, each behind a plain get/set property with no checks.
Namespace ReportComparison
Friend Class ConversionSettings
    Private _IsSQlSupported As Boolean
    Private _SourceFilePath As String
    Private _TargetFilePath As String
    Private _AllHeaderList As List(Of String)

    Public Sub New()
        ' Assigning through the property here means AllHeaderList starts as an empty list, not
        ' Nothing, so callers can add headers at once.
        AllHeaderList = New List(Of String)()
    End Sub

    Public Property IsSQlSupported() As Boolean
        Get
            Return _IsSQlSupported
        End Get
        Set(value As Boolean)
            _IsSQlSupported = value
        End Set
    End Property


    Public Property SourceFilePath() As String
        Get
            Return _SourceFilePath
        End Get
        Set(value As String)
            _SourceFilePath = value
        End Set
    End Property


    Public Property TargetFilePath() As String
        Get
            Return _TargetFilePath
        End Get
        Set(value As String)
            _TargetFilePath = value
        End Set
    End Property


    Public Property AllHeaderList() As List(Of String)
        Get
            Return _AllHeaderList
        End Get
        Set(value As List(Of String))
            ' Any list is accepted, Nothing included, and the reference is kept as given.
            _AllHeaderList = value
        End Set
    End Property
End Class
End Namespace
