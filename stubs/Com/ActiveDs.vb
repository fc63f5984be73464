' Stand-in for the ActiveDs COM interop types (activeds.tlb), which are Windows only.
' It holds only the members that the program calls.
Namespace ActiveDs
    Public Interface IADsLargeInteger
        Property HighPart() As Integer
        Property LowPart() As Integer
    End Interface

    Public Interface IADsDNWithString
        Property StringValue() As String
        Property DNString() As String
    End Interface

    Public Interface IADsDNWithBinary
        Property BinaryValue() As Object
        Property DNString() As String
    End Interface
End Namespace
