' Converts a raw value read from Active Directory into a .NET value chosen by the attribute's
' syntax. Times become dates, SIDs and GUIDs become strings, and other byte arrays become hex
' text. Large integers become dates or numbers, and DN-with-value objects become prefixed strings.
' Parse dispatches on the syntax and uses the two byte-array helpers; cast errors propagate, and
' other failures are logged through ReportDatabaseUtilities and yield Nothing.
Imports EVRENOManager60.ResultTemplate
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports EvrenoReporting

Namespace Support
Public Class ActiveDirectoryObjectParser

    Private Const ERROR_DESCRIPTOR As String = "ActiveDirectoryObjectParser-Suport"

    ''' <summary>
    ''' IsAttributeKnown matters only for Int64 values at the zero and maximum edges, and
    ''' strAttributeLDAPName only for OctetString, where it selects GUID formatting.
    ''' </summary>
    Public Shared Function Parse(ByVal ActiveDirectoryResultObject As Object, ByVal Syntax As ActiveDirectorySyntax, ByVal IsAttributeKnown As Boolean,
                                  Optional ByVal strAttributeLDAPName As String = Nothing) As Object

        Try
            Select Case Syntax

                Case ActiveDirectorySyntax.UtcTime
                    Return ActiveDirectoryResultObject
                Case ActiveDirectorySyntax.GeneralizedTime
                    Return CDate(ActiveDirectoryResultObject).ToLocalTime
                Case ActiveDirectorySyntax.Sid
                    Dim objSid As System.Security.Principal.SecurityIdentifier = GetSIDForByteArray(ActiveDirectoryResultObject)
                    Return objSid.ToString
                Case ActiveDirectorySyntax.OctetString
                    ' The comparison ignores case, and a Nothing name never matches, so its bytes
                    ' fall through to hex text.
                    If System.String.Compare("Object-Guid", strAttributeLDAPName, True) = 0 Then
                        Dim guidString As String = GetGUIDForByteArray(ActiveDirectoryResultObject)
                        Return guidString
                    Else

                        Dim arrBytes() As Byte = ActiveDirectoryResultObject
                        ' BitConverter gives hyphen-separated uppercase hex; for example, bytes 1
                        ' and 171 become "01-AB".
                        Dim strValue As String = BitConverter.ToString(arrBytes)
                        Return strValue
                    End If

                Case ActiveDirectorySyntax.Int64
                    Dim objLI As ActiveDs.IADsLargeInteger
                    objLI = CType(ActiveDirectoryResultObject, ActiveDs.IADsLargeInteger)
                    Dim dblValue As Double
                    Dim dtValue As Date
                    Dim lowPart As Integer, highPart As Integer
                    Try
                        lowPart = objLI.LowPart
                        highPart = objLI.HighPart
                        ' A zero value of a known attribute still goes through FromFileTime and
                        ' yields the file-time epoch in local time, while an unknown attribute
                        ' returns the integer 0.
                        If highPart = 0 And lowPart = 0 Then
                            If IsAttributeKnown Then
                                dblValue = 0
                                GoTo ConvertToDateTime
                            Else
                                Return 0
                            End If
                        End If
                        ' LowPart is a signed 32-bit half, so a negative low part has already lost
                        ' 2^32; adding one to the high part restores it. Example: high 1 and low
                        ' -1 give (1+1)*2^32 - 1 = 8589934591.
                        If highPart < Integer.MaxValue Then
                            If lowPart < 0 Then
                                highPart += 1
                            End If
                        ElseIf highPart = Integer.MaxValue Then
                            If IsAttributeKnown Then
                                Return Long.MaxValue
                            Else
                                Return 0
                            End If
                        End If
                        dblValue = Math.Abs(highPart * CDbl(2 ^ 32) + lowPart)
                        ' Values above 1.2e17 are read as file-time ticks (100-ns units since
                        ' 1601, as FromFileTime defines) and returned as a local Date; smaller
                        ' values are returned as the Double itself.
                        If dblValue > 120000000000000000.0 Then
ConvertToDateTime:
                            dtValue = DateTime.FromFileTime(dblValue)
                            Return dtValue
                        Else
                            Return dblValue
                        End If
                    Catch ex As OverflowException
                        ' An overflow while converting the Double to the Long that FromFileTime
                        ' takes yields Nothing, and nothing is logged.
                        Return Nothing
                    End Try

                Case ActiveDirectorySyntax.SecurityDescriptor
                    Return Nothing
                Case ActiveDirectorySyntax.DNWithString
                    Dim objDNWStr As ActiveDs.IADsDNWithString
                    Dim strDNWithStr As String
                    Dim imaxlength As Short
                    objDNWStr = CType(ActiveDirectoryResultObject, ActiveDs.IADsDNWithString)
                    imaxlength = CType(objDNWStr.StringValue.Length, Int16)
                    ' The format is S:<string length>:<string>:<DN>, so string "abc" with DN
                    ' "CN=x" gives "S:3:abc:CN=x".
                    strDNWithStr = "S:" & imaxlength.ToString & ":" & objDNWStr.StringValue & ":" & objDNWStr.DNString
                    Return strDNWithStr
                Case ActiveDirectorySyntax.DNWithBinary
                    Dim objDNWBin As ActiveDs.IADsDNWithBinary
                    Dim strDNWithBin As String
                    Dim gID As Guid
                    objDNWBin = CType(ActiveDirectoryResultObject, ActiveDs.IADsDNWithBinary)
                    Dim bytGUID As Byte() = TryCast(objDNWBin.BinaryValue, Byte())
                    ' When BinaryValue isn't a byte array, gID keeps its default Guid; a byte
                    ' array that isn't 16 bytes long makes the constructor throw, and the general
                    ' handler logs it.
                    If (bytGUID IsNot Nothing) Then
                        gID = New Guid(bytGUID)
                    End If
                    strDNWithBin = "B:32:" & gID.ToString & ":" & objDNWBin.DNString
                    Return strDNWithBin

                Case Else
                    'For single valued attributes
                    Return CStr(ActiveDirectoryResultObject)
            End Select
        Catch exInvalidCastException As InvalidCastException
            ' Cast failures go back to the caller unlogged; every other exception is logged, and
            ' the function falls through to return Nothing.
            Throw
        Catch exp As Exception
            ReportDatabaseUtilities.WriteToLog(Err.Number, exp.Message, ERROR_DESCRIPTOR, "Parse")
        End Try
        Return Nothing

    End Function


    Public Shared Function GetSIDForByteArray(ByVal btArray() As Byte) As System.Security.Principal.SecurityIdentifier

        Try

            Dim sidObj As New System.Security.Principal.SecurityIdentifier(btArray, 0)
            Return sidObj
        Catch ex As ArgumentException
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try

    End Function


    Public Shared Function GetGUIDForByteArray(ByVal btArray() As Byte) As String
        Try
            ' The Guid constructor needs exactly 16 bytes; any other length raises
            ' ArgumentException, which is logged and becomes an empty string.
            Dim gId As New System.Guid(btArray)
            Return gId.ToString
        Catch ex As ArgumentException
            ReportDatabaseUtilities.WriteToLog(Err.Number, " ArgumentException - " & ex.Message, ERROR_DESCRIPTOR, "GetGUIDForByteArray")
            Return String.Empty
        End Try

    End Function


End Class
End Namespace
