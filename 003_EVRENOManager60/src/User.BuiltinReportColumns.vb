' Builds the text shown beside built-in user report items. ApplyParameterInfo reads a
' parameterized item's stored parameter values through ReportDatabaseUtilities and writes a
' bracketed summary into the item's ParameterInfo. GetReportItemColumns separately maps a report
' ID to the column headings that report shows. The two methods do not call each other and share no
' state. Option Strict Off is needed because the parameter value is an Object that is late-bound,
' converted and concatenated as text, and the report ID is an Object compared against string
' cases.
Option Strict Off
Option Explicit On

Imports EvrenoReporting

Partial Public Class User


    Inherits BaseClasses.SchemaAttributeManager


    ''' <summary>
    ''' Only sets objBRItem.ParameterInfo and never replaces the item itself. Items that are
    ''' Nothing, not parameterized, or whose ReportItemParameterType is not 1, 2 or 3 are left
    ''' unchanged.
    ''' </summary>
    Private Sub ApplyParameterInfo(ByRef objBRItem As BuiltinReportItem)

        If Not IsNothing(objBRItem) Then

            If objBRItem.IsParameterized = True Then

                Dim strReportID As String

                strReportID = objBRItem.ReportID

                ' Receives each looked-up parameter value. It stays Object because the same
                ' variable carries a date string, an N value and a container name depending on the
                ' parameter type.
                Dim strValue As Object

                strValue = Nothing

                Dim intParamType As Short
                intParamType = 0

                Dim dtDate As Date

                ' Type 1 is a date range. Both ends are read from the file returned by
                ' GetEnumFilePath for "ARKADBRRpt.ark", under the names "From" and "To". The
                ' stored values are ANSI date strings that are converted to Date before display.
                If objBRItem.ReportItemParameterType = 1 Then
                    'Get From date
                    ReportDatabaseUtilities.GetBRItemParamValueFromDB(GetEnumFilePath("ARKADBRRpt.ark"), strReportID, "From", intParamType, strValue)
                    ' Without a From value nothing is written, and the To value is never looked
                    ' up.
                    If Not IsNothing(strValue) Then
                        dtDate = ReportDatabaseUtilities.ConvertANSIDateStringToDate(strValue)

                        Dim strParamInfo As String
                        ' Concatenating a Date converts it with the current culture's date format,
                        ' so the displayed text can differ between machines.
                        strParamInfo = "From" & Space(1) & dtDate

                        'Get to date
                        ReportDatabaseUtilities.GetBRItemParamValueFromDB(GetEnumFilePath("ARKADBRRpt.ark"), strReportID, "To", intParamType, strValue)
                        ' A missing To value still leaves a usable open-ended summary, giving
                        ' "(From <date>)" instead of "(From <date> To <date>)".
                        If Not IsNothing(strValue) Then
                            dtDate = ReportDatabaseUtilities.ConvertANSIDateStringToDate(strValue)
                            strParamInfo = strParamInfo & Space(1) & "To" & Space(1) & dtDate
                        End If

                        If Not ReportDatabaseUtilities.ISEmpty(strParamInfo) Then
                            objBRItem.ParameterInfo = "(" & strParamInfo & ")"
                        End If

                    End If
                ElseIf objBRItem.ReportItemParameterType = 2 Then
                    ' Type 2 is a single count-like parameter stored under the name "N".
                    ReportDatabaseUtilities.GetBRItemParamValueFromDB(GetEnumFilePath("ARKADBRRpt.ark"), strReportID, "N", intParamType, strValue)
                    If Not IsNothing(strValue) Then
                        Dim strParamInfo As String
                        ' The Object value is converted to text by late binding, so a stored 5
                        ' produces "(N = 5)". When nothing is found, ParameterInfo keeps its
                        ' previous value.
                        strParamInfo = "N = " & strValue
                        objBRItem.ParameterInfo = "(" & strParamInfo & ")"
                    End If

                ElseIf objBRItem.ReportItemParameterType = 3 Then
                    ' Type 3 is a container name stored under "Container Name".
                    ReportDatabaseUtilities.GetBRItemParamValueFromDB(GetEnumFilePath("ARKADBRRpt.ark"), strReportID, "Container Name", intParamType, strValue)
                    Dim strParamInfo As String
                    ' Unlike types 1 and 2, a missing or empty value is not skipped: it is shown
                    ' explicitly as "Not Specified", so type 3 items always receive ParameterInfo.
                    If Not ReportDatabaseUtilities.ISEmpty(strValue) Then
                        ' The name is wrapped by ReportDatabaseUtilities.Quotes so that names
                        ' containing spaces read as one value.
                        strParamInfo = "Container Name = " & ReportDatabaseUtilities.Quotes(strValue)
                    Else
                        strParamInfo = "Container Name = Not Specified"
                    End If

                    objBRItem.ParameterInfo = "(" & strParamInfo & ")"
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns a new Object array of column headings for a built-in user report ID. An ID that
    ''' matches no case leaves the return value unassigned, so the function returns Nothing, and
    ''' callers must handle that.
    ''' </summary>
    Private Function GetReportItemColumns(ByVal pvntReportID As Object) As Object

        ' With Option Strict Off, the Object argument is compared against each string case at run
        ' time. A non-string ID is therefore converted for the comparison rather than rejected at
        ' compile time.
        Select Case pvntReportID

            Case "BRUserReportItem1"

                ' Every list starts with Object Name, Object GUID and Object SID. All lists except
                ' item 3 follow these with the fully qualified domain name, and then the report's
                ' own columns.
                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Object class", "Created"}

            Case "BRUserReportItem2"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Object class", "Modified"}

            Case "BRUserReportItem3"

                ' Item 3 drops the domain-name column and instead shows creation, deletion and
                ' last known parent.
                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Created", "Deleted", "Last known parent"}

            Case "BRUserReportItem4"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "User must change password at next logon"}

            Case "BRUserReportItem5"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "User cannot change password"}

            Case "BRUserReportItem6"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Password never expires"}

            Case "BRUserReportItem7"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Password expiration date"}

            Case "BRUserReportItem8"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Account is disabled"}

            Case "BRUserReportItem9"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Account is locked out"}

            Case "BRUserReportItem10"

                ' Items 10 and 11 have identical column lists. So do 8 and 25, 18 and 23, and 19
                ' and 20; a change made to one list of a pair is not applied to its partner.
                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Account expires", "Account expiration date"}

            Case "BRUserReportItem11"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Account expires", "Account expiration date"}

            Case "BRUserReportItem12"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Store password using reversible encryption"}

            Case "BRUserReportItem13"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Smart card is required for interactive logon"}

            Case "BRUserReportItem14"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Account is trusted for delegation"}

            Case "BRUserReportItem15"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Account is sensitive and cannot be delegated"}

            Case "BRUserReportItem16"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Use DES encryption types for this account"}

            Case "BRUserReportItem17"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Do not require Kerberos preauthentication"}

            Case "BRUserReportItem18"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Member Of"}

            Case "BRUserReportItem19"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Last Logon"}

            Case "BRUserReportItem20"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Last Logon"}

            Case "BRUserReportItem21"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Logon Script"}

            Case "BRUserReportItem22"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Remote Access Permission", "Callback Option"}

            Case "BRUserReportItem23"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Member Of"}

            Case "BRUserReportItem24"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Last Bad Logon"}

            Case "BRUserReportItem25"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Account is disabled"}

            Case "BRUserReportItem26"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Log On To"}

            Case "BRUserReportItem27"

                ' Item 27 is the widest list, with 11 columns covering name and employee identity
                ' attributes.
                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "First Name", "Initials", "Last Name", "Display Name", "Description", "Employee ID", "Employee Number"}

            Case "BRUserReportItem28"

                GetReportItemColumns = New Object() {"Object Name", "Object GUID", "Object SID", "Fully qualified domain name of object", "Password last set date"}

        End Select

    End Function


End Class
