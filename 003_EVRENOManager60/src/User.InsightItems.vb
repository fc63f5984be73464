' The partial User class supplies the user-specific parts of the insight reports: display labels
' paired with item IDs, a map from each item ID to the table group its data sits in, and two SQL
' builders. GetInsightReportItemNames returns the "label;ID" strings a caller chooses from.
' PrepareInsightItemParameters turns a chosen ID into a one-element array, and
' BuildInsightReportQuery hands that array to CollectTableNames to get the table it counts from.
' BuildPropertyValueQuery instead takes a table name directly and selects the stored property name
' and value rows for one item. The queries built by hand here filter on HostName plus DomainName,
' or on ClassName for item 1, and quote every value through ReportDatabaseUtilities.Quotes; date
' ranges and the N parameter are read from the report database named by GetDbName.
Imports System.DirectoryServices

Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports MelteRio.ISPLogger
Imports EVRENOManager60.Support
Imports Microsoft.VisualBasic.Compatibility
Imports MelteRio.ISPPrivilege
Imports EvrenoReporting


Partial Public Class User
    Inherits BaseClasses.SchemaAttributeManager

#Region "================================== REPORTS *** =================================="

    ''' <summary>
    ''' Maps a report item name to the one-element array of table groups its query reads. Returns
    ''' False for names not listed, including UserInsightReportItem1, and then objReportNames
    ''' stays Nothing.
    ''' </summary>
    Private Function PrepareInsightItemParameters(ByVal strReportID As String, ByRef objReportNames As Object) As Boolean
        ' Clearing the ByRef argument first means a rejected ID hands back Nothing rather than a
        ' table group left over from an earlier call that reused the same variable.
        If IsNothing(objReportNames) = False Then
            objReportNames = Nothing
        End If

        ' The result defaults to True, and only Case Else changes it, so every ID listed below is
        ' accepted.
        PrepareInsightItemParameters = True
        Select Case strReportID
            Case "UserInsightReportItem2", _
                 "UserInsightReportItem3"
                ' Items 2 and 3 both count from the Object group; BuildInsightReportQuery tells
                ' them apart only by the date column it passes, [Created] or [Modified].
                ReDim objReportNames(0)
                objReportNames(0) = "Object"

            ' Items 4 to 15 are the single-flag account counts; each becomes a "= 'True'" test on
            ' one column of the Account group.
            Case "UserInsightReportItem4", "UserInsightReportItem5", _
            "UserInsightReportItem6", "UserInsightReportItem7", "UserInsightReportItem8", "UserInsightReportItem9", _
            "UserInsightReportItem10", "UserInsightReportItem11", "UserInsightReportItem12", "UserInsightReportItem13", _
            "UserInsightReportItem14", "UserInsightReportItem15"
                ReDim objReportNames(0)
                objReportNames(0) = "Account"
            ' Item 16 needs the Member Of group because its query groups rows per object and
            ' counts the [Member Of] entries of each.
            Case "UserInsightReportItem16"
                ReDim objReportNames(0)
                objReportNames(0) = "Member Of"

            ' Item 17 filters on [Last Logon], which the query expects to find in the Additional
            ' Account Info group.
            Case "UserInsightReportItem17"
                ReDim objReportNames(0)
                objReportNames(0) = "Additional Account Info"
            ' Item 18 uses [Last Logon] and item 21 uses [Password expiration date], so both map
            ' to the same group as item 17.
            Case "UserInsightReportItem18", "UserInsightReportItem21"
                ReDim objReportNames(0)
                objReportNames(0) = "Additional Account Info"
            ' Item 19 goes back to the Account group because its date range is applied to [Account
            ' expiration date].
            Case "UserInsightReportItem19"
                ReDim objReportNames(0)
                objReportNames(0) = "Account"
            ' Item 20 counts rows of the Deleted Objects group by their [Object GUID].
            Case "UserInsightReportItem20"
                ReDim objReportNames(0)
                objReportNames(0) = "Deleted Objects"

            ' Item 1 also ends up here, which is harmless for BuildInsightReportQuery because its
            ' item 1 case reads no table name.
            Case Else
                PrepareInsightItemParameters = False
        End Select
    End Function

    ''' <summary>
    ''' Returns 21 strings, each a label and an item ID joined by ';', so callers split on ';' to
    ''' get the ID. The order is display order, not ID order: index 3 holds item 20 and index 7
    ''' holds item 21. Only the labels depend on ReportTypeSetting, and the IDs in each slot are
    ''' identical in both branches, so code keyed on the ID behaves the same either way.
    ''' </summary>
    Public Function GetInsightReportItemNames() As String()
        ' The bound of 20 gives slots 0 to 20, and both branches fill all 21 of them.
        Dim lInsightReportItemArray(20) As String

        ' Object-based built-in reports show lists of users, so their labels drop the "Number of"
        ' wording used by the count-style reports.
        If ReportTypeSetting <> Support.Common.ReportTypeEnum.ReportTypeObjectBasedBuiltinReport Then
            lInsightReportItemArray(0) = "Total number of Users;UserInsightReportItem1"
            lInsightReportItemArray(1) = "Number of recently created Users;UserInsightReportItem2"
            lInsightReportItemArray(2) = "Number of recently modified Users;UserInsightReportItem3"
            lInsightReportItemArray(3) = "Number of recently deleted Users;UserInsightReportItem20"

            lInsightReportItemArray(4) = "Number of Users required to change password at next logon;UserInsightReportItem4"
            lInsightReportItemArray(5) = "Number of Users who cannot change their password;UserInsightReportItem5"
            lInsightReportItemArray(6) = "Number of Users whose password never expires;UserInsightReportItem6"
            lInsightReportItemArray(7) = "Number of User accounts whose password expires in the time period;UserInsightReportItem21"
            lInsightReportItemArray(8) = "Number of disabled User accounts;UserInsightReportItem7"
            lInsightReportItemArray(9) = "Number of locked out User accounts;UserInsightReportItem8"
            lInsightReportItemArray(10) = "Number of User accounts that expire;UserInsightReportItem9"
            lInsightReportItemArray(11) = "Number of User accounts that expire in the time period;UserInsightReportItem19"
            lInsightReportItemArray(12) = "Number of Users whose password is stored using reversible encryption;UserInsightReportItem10"
            lInsightReportItemArray(13) = "Number of User accounts that are required to use smart card for interactive logon;UserInsightReportItem11"

            lInsightReportItemArray(14) = "Number of User accounts that are trusted for delegation;UserInsightReportItem12"
            lInsightReportItemArray(15) = "Number of User accounts that are sensitive and cannot be delegated;UserInsightReportItem13"
            lInsightReportItemArray(16) = "Number of User accounts that use DES encryption types for keys;UserInsightReportItem14"
            lInsightReportItemArray(17) = "Number of User accounts that do not require Kerberos pre-authentication for logging on;UserInsightReportItem15"

            lInsightReportItemArray(18) = "Number of Users who are member of more than N groups;UserInsightReportItem16"
            lInsightReportItemArray(19) = "Number of Users who have NOT logged on recently;UserInsightReportItem17"
            lInsightReportItemArray(20) = "Number of Users who have logged on recently;UserInsightReportItem18"
        Else
            lInsightReportItemArray(0) = "Total number of Users;UserInsightReportItem1"
            lInsightReportItemArray(1) = "Recently created Users;UserInsightReportItem2"
            lInsightReportItemArray(2) = "Recently modified Users;UserInsightReportItem3"
            lInsightReportItemArray(3) = "Recently deleted Users;UserInsightReportItem20"

            lInsightReportItemArray(4) = "Users required to change password at next logon;UserInsightReportItem4"
            lInsightReportItemArray(5) = "Users who cannot change their password;UserInsightReportItem5"
            lInsightReportItemArray(6) = "Users whose password never expire;UserInsightReportItem6"
            lInsightReportItemArray(7) = "User accounts whose password expire in the time period;UserInsightReportItem21"
            lInsightReportItemArray(8) = "Disabled User accounts;UserInsightReportItem7"
            lInsightReportItemArray(9) = "Locked out User accounts;UserInsightReportItem8"
            lInsightReportItemArray(10) = "User accounts that expire;UserInsightReportItem9"
            lInsightReportItemArray(11) = "User accounts that expire in the time period;UserInsightReportItem19"
            lInsightReportItemArray(12) = "Users whose password is stored using reversible encryption;UserInsightReportItem10"
            lInsightReportItemArray(13) = "User accounts that are required to use smart card for interactive logon;UserInsightReportItem11"
            lInsightReportItemArray(14) = "User accounts that are trusted for delegation;UserInsightReportItem12"
            lInsightReportItemArray(15) = "User accounts that are sensitive and cannot be delegated;UserInsightReportItem13"
            lInsightReportItemArray(16) = "User accounts that use DES encryption types for keys;UserInsightReportItem14"
            lInsightReportItemArray(17) = "User accounts that do not require Kerberos pre-authentication for logging on;UserInsightReportItem15"
            lInsightReportItemArray(18) = "Users who are member of more than N groups;UserInsightReportItem16"
            lInsightReportItemArray(19) = "Users who have NOT logged on recently;UserInsightReportItem17"
            lInsightReportItemArray(20) = "Users who have logged on recently;UserInsightReportItem18"
        End If

        ' VB6.CopyArray is not typed as String(), so CType restores the declared return type.
        GetInsightReportItemNames = CType(VB6.CopyArray(lInsightReportItemArray), String())
    End Function

    ''' <summary>
    ''' Builds a SQL count for one item, or returns "" for an unknown ID because neither strQuery
    ''' nor strfrom is set. Queries come in three shapes: a full query delegated to
    ''' ReportDatabaseUtilities (items 2, 3 and 20), a plain COUNT with a flag test (items 4 to 15),
    ''' and a COUNT over a subquery (items 16 to 21), where strfrom opens a parenthesis that the end
    ''' of strCondition must close.
    ''' </summary>
    Private Function BuildInsightReportQuery(ByVal strReportItemID As String, _
            ByVal strDomainName As String, ByVal strHostName As String, ByVal strClassName As String, ByRef varPrimaryReportIDs As Object) As String

        Dim strQuery As String
        Dim strCondition As String
        Dim strCriteriaValueCondition As String
        Dim strcriteriaValueANDCondition As String
        Dim lCriteriaValue As Short
        Dim strDateRangeCondition As String
        Dim strTableNames() As String

        ' The assembly step at the end keys on strfrom, so it must stay empty for the delegated
        ' cases, whose strQuery would otherwise be overwritten.
        Dim strfrom As String = ""

        strCondition = ""
        strDateRangeCondition = ""
        strCriteriaValueCondition = ""
        strcriteriaValueANDCondition = ""
        Dim key As Object = Nothing

        strQuery = ""

        ' Every case except UserInsightReportItem1 reads strTableNames(0). Callers must therefore
        ' pass the criteria filled by PrepareInsightItemParameters, whose first entry becomes the
        ' table name.
        If IsNothing(varPrimaryReportIDs) = False Then
            CollectTableNames(varPrimaryReportIDs, strTableNames)
        End If

        Select Case strReportItemID
            Case "UserInsightReportItem1"
                strfrom = "SELECT COUNT(*) AS CountofItems FROM [tblADEnum]"
                ' Only this item reads the enumeration table directly and filters on the class
                ' passed in strClassName rather than on DomainName. It needs no table list from
                ' varPrimaryReportIDs.
                strCondition = " WHERE [ClassName] = " & ReportDatabaseUtilities.Quotes(strClassName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName)
            Case "UserInsightReportItem2"
                ' The delegated builder receives the table, domain, host and date column and
                ' returns the whole statement, so strfrom stays empty and this result is returned
                ' as is.
                strQuery = ReportDatabaseUtilities.GetSQLObjectCountQueryForDateRangeInsightReport(GetDbName(), strTableNames(0), strReportItemID, strDomainName, strHostName, "[Created]", "[Fully qualified domain name of object]")
            Case "UserInsightReportItem3"
                strQuery = ReportDatabaseUtilities.GetSQLObjectCountQueryForDateRangeInsightReport(GetDbName(), strTableNames(0), strReportItemID, strDomainName, strHostName, "[Modified]", "[Fully qualified domain name of object]")
            Case "UserInsightReportItem4"
                ' Each flag column is compared with the quoted text 'True', not with a boolean.
                ' The clause starts with "WHERE" and no leading space because the assembly step
                ' inserts Space(1) between the parts.
                strfrom = "SELECT COUNT(*) AS CountOfItems FROM " & strTableNames(0)
                strCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName) & _
                               " AND [user must change password at next logon] = 'True'"
            Case "UserInsightReportItem5"
                strfrom = "SELECT COUNT(*) AS CountOfItems FROM " & strTableNames(0)
                strCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName) & _
                               " AND [user cannot change password] = 'True'"
            Case "UserInsightReportItem6"
                strfrom = "SELECT COUNT(*) AS CountOfItems FROM " & strTableNames(0)
                strCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName) & _
                               " AND [password never expires] = 'True'"
            Case "UserInsightReportItem7"
                strfrom = "SELECT COUNT(*) AS CountOfItems FROM " & strTableNames(0)
                strCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName) & _
                               " AND [account is disabled] = 'True'"
            Case "UserInsightReportItem8"
                strfrom = "SELECT COUNT(*) AS CountOfItems FROM " & strTableNames(0)
                strCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName) & _
                               " AND [account is locked out] = 'True'"
            Case "UserInsightReportItem9"
                strfrom = "SELECT COUNT(*) AS CountOfItems FROM " & strTableNames(0)
                strCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName) & _
                               " AND [account expires] = 'True'"
            Case "UserInsightReportItem10"
                strfrom = "SELECT COUNT(*) AS CountOfItems FROM " & strTableNames(0)
                strCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName) & _
                               " AND [Store password using reversible encryption] = 'True'"
            Case "UserInsightReportItem11"
                strfrom = "SELECT COUNT(*) AS CountOfItems FROM " & strTableNames(0)
                strCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName) & _
                               " AND [Smart card is required for interactive logon] = 'True'"
            Case "UserInsightReportItem12"
                strfrom = "SELECT COUNT(*) AS CountOfItems FROM " & strTableNames(0)
                strCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName) & _
                               " AND [Account is trusted for delegation] = 'True'"
            Case "UserInsightReportItem13"
                strfrom = "SELECT COUNT(*) AS CountOfItems FROM " & strTableNames(0)
                strCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName) & _
                               " AND [Account is sensitive and cannot be delegated] = 'True'"
            Case "UserInsightReportItem14"
                strfrom = "SELECT COUNT(*) AS CountOfItems FROM " & strTableNames(0)
                strCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName) & _
                               " AND [Use DES encryption types for this account] = 'True'"
            Case "UserInsightReportItem15"
                strfrom = "SELECT COUNT(*) AS CountOfItems FROM " & strTableNames(0)
                strCondition = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName) & _
                               " AND [Do not require Kerberos preauthentication] = 'True'"
            Case "UserInsightReportItem16"
                ' Reads the stored "N" parameter for this item and domain into key, which is then
                ' joined unquoted into the HAVING clause. With N stored as 5, a user with six
                ' non-empty [Member Of] rows is counted and one with five is not.
                ReportDatabaseUtilities.GetInsightReportItemParamValueFromDB(GetDbName(), strReportItemID, strDomainName, "N", lCriteriaValue, key)
                ' The inner SELECT yields one row per qualifying object after the GROUP BY below,
                ' so the outer COUNT(*) counts users rather than memberships; the ")" at the end
                ' of the HAVING line closes this subquery.
                strfrom = "SELECT COUNT(*) AS CountOfItems FROM (SELECT [Fully qualified domain name of object] FROM  " & strTableNames(0)
                strCondition = " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & _
                               " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName) & _
                              " AND [Member Of] <> ''" & _
                              " GROUP BY [Fully qualified domain name of object]" & _
                              " HAVING COUNT([Member Of]) > " & key & ")"
            Case "UserInsightReportItem17"
                strfrom = "SELECT COUNT(*) AS CountOfItems FROM (SELECT [Fully qualified domain name of object] FROM  " & strTableNames(0)
                ' The range comes from the settings stored for this item and domain; when none is
                ' stored an empty string returns and no date filter is added.
                strDateRangeCondition = ReportDatabaseUtilities.GetSQLDateRangeCondition(GetDbName(), strReportItemID, strDomainName, "[Last Logon]")
                strCondition = " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & _
                               " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName)
                If ReportDatabaseUtilities.ISEmpty(strDateRangeCondition) = False Then
                    ' NOT inverts the stored range, so users whose [Last Logon] falls outside it
                    ' are counted. The doubled ")" closes both the NOT group and the subquery
                    ' opened in strfrom.
                    strCondition = strCondition & " AND ( NOT (" & strDateRangeCondition & ")))"
                Else
                    ' The single ")" is still needed to close the subquery; without a stored
                    ' range, item 17 counts every matching row for the domain and host.
                    strCondition = strCondition & ")"
                End If
            Case "UserInsightReportItem18"
                ' Unlike item 16, this subquery has no GROUP BY, so the outer count is the number
                ' of matching table rows.
                strfrom = "SELECT COUNT(*) AS CountOfItems FROM (SELECT [Fully qualified domain name of object] FROM  " & strTableNames(0)
                strDateRangeCondition = ReportDatabaseUtilities.GetSQLDateRangeCondition(GetDbName(), strReportItemID, strDomainName, "[Last Logon]")
                strCondition = " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & _
                               " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName)
                If ReportDatabaseUtilities.ISEmpty(strDateRangeCondition) = False Then
                    ' Item 18 applies the same [Last Logon] range without negation, making it the
                    ' complement of item 17 whenever a range is stored.
                    strCondition = strCondition & " AND (" & strDateRangeCondition & "))"
                Else
                    strCondition = strCondition & ")"
                End If
            Case "UserInsightReportItem19"
                strfrom = "SELECT COUNT(*) AS CountOfItems FROM (SELECT [Fully qualified domain name of object] FROM  " & strTableNames(0)
                ' Item 19 applies its stored range to [Account expiration date] and otherwise
                ' builds the same subquery shape as item 18.
                strDateRangeCondition = ReportDatabaseUtilities.GetSQLDateRangeCondition(GetDbName(), strReportItemID, strDomainName, "[Account expiration date]")
                strCondition = " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & _
                               " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName)
                If ReportDatabaseUtilities.ISEmpty(strDateRangeCondition) = False Then
                    strCondition = strCondition & " AND (" & strDateRangeCondition & "))"
                Else
                    strCondition = strCondition & ")"
                End If
            Case "UserInsightReportItem20"
                ' Deleted users are counted by [Object GUID] instead of the [Fully qualified
                ' domain name of object] column used by items 2 and 3.
                strQuery = ReportDatabaseUtilities.GetSQLObjectCountQueryForDateRangeInsightReport(GetDbName(), strTableNames(0), strReportItemID, strDomainName, strHostName, "[Deleted]", "[Object GUID]")
            Case "UserInsightReportItem21"
                strfrom = "SELECT COUNT(*) AS CountOfItems FROM (SELECT [Fully qualified domain name of object] FROM  " & strTableNames(0)
                ' Item 21 applies its stored range to [Password expiration date] and is otherwise
                ' the same as item 19.
                strDateRangeCondition = ReportDatabaseUtilities.GetSQLDateRangeCondition(GetDbName(), strReportItemID, strDomainName, "[Password expiration date]")
                strCondition = " WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & _
                               " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName)
                If ReportDatabaseUtilities.ISEmpty(strDateRangeCondition) = False Then
                    strCondition = strCondition & " AND (" & strDateRangeCondition & "))"
                Else
                    strCondition = strCondition & ")"
                End If
        End Select

        ' Joins the select, the condition and the two criteria strings with single spaces; no case
        ' here sets the criteria strings, so they only add trailing spaces. For item 7 this gives
        ' "SELECT COUNT(*) AS CountOfItems FROM <table> WHERE [DomainName] = ... AND [account is
        ' disabled] = 'True'" followed by spaces.
        If ReportDatabaseUtilities.ISEmpty(strfrom) = False Then strQuery = strfrom & Space(1) & strCondition & Space(1) & _
                                                     strCriteriaValueCondition & Space(1) & strcriteriaValueANDCondition

        BuildInsightReportQuery = strQuery
    End Function

    ''' <summary>
    ''' Builds a select of the [Property Name] and [Property ValueText] rows stored for one item,
    ''' domain and host in the table the caller names. Every ID from 1 to 21 produces the same query
    ''' shape, and any other ID returns "".
    ''' </summary>
    Private Function BuildPropertyValueQuery(ByVal strReportItemID As String, _
        ByVal strDomainName As String, ByVal strHostName As String, ByVal strTableName As String) As String

        Dim strQuery As String
        Dim strWhere As String
        Dim strCondition As String
        Dim strcomingfrom As String
        strcomingfrom = ""
        strCondition = ""
        strQuery = ""


        Select Case strReportItemID
            Case "UserInsightReportItem1", "UserInsightReportItem2", _
            "UserInsightReportItem3", _
            "UserInsightReportItem4", "UserInsightReportItem5", _
            "UserInsightReportItem6", "UserInsightReportItem7", "UserInsightReportItem8", "UserInsightReportItem9", _
            "UserInsightReportItem10", "UserInsightReportItem11", "UserInsightReportItem12", "UserInsightReportItem13", _
            "UserInsightReportItem14", "UserInsightReportItem15", "UserInsightReportItem16", "UserInsightReportItem17", _
            "UserInsightReportItem18", "UserInsightReportItem19", "UserInsightReportItem20", "UserInsightReportItem21"
                ' All listed items share this select; only the [Report ID] filter added below
                ' tells one item's rows from another's.
                strcomingfrom = "SELECT [Property Name], [Property ValueText] FROM " & strTableName

        End Select
        ' An unlisted ID leaves strcomingfrom empty, which skips building the WHERE clause and
        ' returns "".
        If ReportDatabaseUtilities.ISEmpty(strcomingfrom) = False Then
            strWhere = "WHERE [DomainName] = " & ReportDatabaseUtilities.Quotes(strDomainName) & " AND [HostName] = " & ReportDatabaseUtilities.Quotes(strHostName) & _
                        " AND [Report ID] = " & ReportDatabaseUtilities.Quotes(strReportItemID)
            ' strCondition is never set in this method, so the finished query ends with a trailing
            ' space after the WHERE clause.
            strQuery = strcomingfrom & Space(1) & strWhere & Space(1) & strCondition
        End If

        BuildPropertyValueQuery = strQuery
    End Function
#End Region
End Class
