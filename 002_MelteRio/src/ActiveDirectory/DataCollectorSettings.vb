' Settings for collecting data from a domain controller, with FSMO role flags.
Namespace ActiveDirectory

    Friend Class DataCollectorSettings
        Public Property DCName() As String = String.Empty
        Public Property FSMORoleFlags() As Integer = 0
    End Class

End Namespace
