Option Explicit On

Namespace ActiveDirectory
Partial Module AdHelper

    ''' <summary>
    ''' Gives the "Apply To" text and the "Inherited" text (Yes/No) of one ADSI access control
    ''' entry, in the words that the Power Search report uses for the same columns. An entry
    ''' without the inherit flag applies to the object only; one limited to an inherited object
    ''' type applies to the objects of that class.
    ''' </summary>
    Public Sub GetACEInformation(ByRef objAce As Object, ByRef strAppliesTo As String, ByRef strInherited As String)
        Dim lngAceFlags As Integer
        Dim strInheritedObjectType As String = String.Empty

        Try
            lngAceFlags = CInt(objAce.AceFlags)

            If (lngAceFlags And AdsConstants.AceFlags.ADS_ACEFLAG_INHERITED_ACE) = AdsConstants.AceFlags.ADS_ACEFLAG_INHERITED_ACE Then
                strInherited = "Yes"
            Else
                strInherited = "No"
            End If

            If (CInt(objAce.Flags) And AdsConstants.ObjectAceFlags2.ADS_FLAG_INHERITED_OBJECT_TYPE_PRESENT) = AdsConstants.ObjectAceFlags2.ADS_FLAG_INHERITED_OBJECT_TYPE_PRESENT Then
                strInheritedObjectType = UCase(CStr(objAce.InheritedObjectType))
            End If

            If (lngAceFlags And AdsConstants.AceFlags.ADS_ACEFLAG_INHERIT_ACE) = 0 Then
                strAppliesTo = "This object only"
            ElseIf Not ISEmpty(strInheritedObjectType) Then
                Select Case strInheritedObjectType
                    Case AdsConstants.GUID_USER_OBJECT
                        strAppliesTo = "User objects"
                    Case AdsConstants.GUID_GROUP_OBJECT
                        strAppliesTo = "Group objects"
                    Case AdsConstants.GUID_COMPUTER_OBJECT
                        strAppliesTo = "Computer objects"
                    Case AdsConstants.GUID_CONTACT_OBJECT
                        strAppliesTo = "Contact objects"
                    Case AdsConstants.GUID_INETORGPERSON_OBJECT
                        strAppliesTo = "InetOrgPerson objects"
                    Case AdsConstants.GUID_ORGANIZATIONAL_UNIT_OBJECT
                        strAppliesTo = "OrganizationalUnit objects"
                    Case Else
                        strAppliesTo = strInheritedObjectType & " objects"
                End Select
            ElseIf (lngAceFlags And AdsConstants.AceFlags.ADS_ACEFLAG_INHERIT_ONLY_ACE) = AdsConstants.AceFlags.ADS_ACEFLAG_INHERIT_ONLY_ACE Then
                strAppliesTo = "Child objects only"
            Else
                strAppliesTo = "This object and all child objects"
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, DataComTag, "GetACEInformation")
        End Try

    End Sub

End Module
End Namespace
