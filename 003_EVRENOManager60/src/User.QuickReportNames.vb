' Supplies the fixed list of quick user reports as a string array, where each entry is a caption
' and a report ID joined by ';'.
Imports System.DirectoryServices
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Public Class User
    Inherits EVRENOManager60.BaseClasses.SchemaAttributeManager


#Region " GetQuickReportNames "

    ' ** To return the Array for all User Filters For each Type Of User Repotrs
    Public ReadOnly Property GetQuickReportNames() As String()
        Get
            ' Twenty-four slots, indices 0 through 23, because ReDim takes an upper bound rather
            ' than a count. Each ID number is its index plus one, so index 6 holds QUReport007.
            Dim strarrTypes() As String = Nothing
            ReDim strarrTypes(23)
            ' The text after ';' is the report ID and the text before it is the caption.
            strarrTypes(0) = "Disabled User Accounts;QUReport001"
            strarrTypes(1) = "Active User Accounts;QUReport002"
            strarrTypes(2) = "Deleted Users;QUReport003"
            strarrTypes(3) = "Users whose password never expire;QUReport004"
            strarrTypes(4) = "Users required to change password at next logon;QUReport005"
            ' Slot 5 holds an empty string with no caption or ID, so the sequence skips
            ' QUReport006. Splitting this slot on ';' yields a single empty part.
            strarrTypes(5) = ""
            strarrTypes(6) = "User accounts that expired;QUReport007"
            strarrTypes(7) = "User accounts that never expire;QUReport008"
            strarrTypes(8) = "Users whose password is stored using reversible encryption;QUReport009"
            strarrTypes(9) = "User accounts that are required to use smart card for interactive logon;QUReport010"
            strarrTypes(10) = "User accounts that are trusted for delegation;QUReport011"
            strarrTypes(11) = "User accounts that are sensitive and cannot be delegated;QUReport012"
            strarrTypes(12) = "User accounts that use DES encryption types for keys;QUReport013"
            strarrTypes(13) = "User accounts that do not require Kerberos pre-authentication for logging on;QUReport014"
            strarrTypes(14) = "Users who are in Member of Administrators Group;QUReport015"
            strarrTypes(15) = "Users who are in Member of Domain Admins;QUReport016"
            strarrTypes(16) = "Users who are in Member of Enterprise Admins;QUReport017"
            strarrTypes(17) = "List of users having Manager;QUReport018"
            strarrTypes(18) = "Users without Managers;QUReport019"
            strarrTypes(19) = "List of Manager based Users;QUReport020"
            strarrTypes(20) = "Dial-in Allowed Users;QUReport021"
            strarrTypes(21) = "Dial-in Denied Users;QUReport022"
            strarrTypes(22) = "Users with logon script;QUReport023"
            strarrTypes(23) = "Users without logon script;QUReport024"
            ' The array is built anew on each read, so every caller gets its own array.
            Return strarrTypes
        End Get
    End Property

#End Region

End Class
