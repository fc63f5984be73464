' Looks up a group's name by its primary group token in a Jet database file through late-bound
' ADO, returning Nothing when no row matches or any step fails.
Namespace ActiveDirectory
Partial Module AdHelper
    Public Function LookupPrimaryGroupName(ByRef strGroupListDBName As String, ByRef lngPrimaryGroupID As Integer) As String
        On Error GoTo PROC_EXIT
        Dim objSafeDBConnection As Object
        Dim objListADGroupEnum As Object

        objSafeDBConnection = CreateObject("ADODB.Connection")
        objListADGroupEnum = Nothing
        objSafeDBConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strGroupListDBName)
        If objSafeDBConnection.state Then
            objListADGroupEnum = CreateObject("ADODB.Recordset")
            ' Cursor type 0 and lock type 1 give a forward-only, read-only recordset, and only the
            ' first matching row's Name is read.
            objListADGroupEnum.Open("Select * from tblADGroupEnum where [PrimaryGroupToken] = " & lngPrimaryGroupID, objSafeDBConnection, 0, 1)
            If objListADGroupEnum.state Then
                If Not objListADGroupEnum.EOF Then
                    LookupPrimaryGroupName = objListADGroupEnum("Name").value
                End If
                objListADGroupEnum.Close()
            End If
            objSafeDBConnection.Close()
        End If
' Both normal completion and any error arrive here, and the state checks close only what is still
' open.
PROC_EXIT:
        If objSafeDBConnection IsNot Nothing AndAlso objSafeDBConnection.state Then
            objSafeDBConnection.Close()
        End If
        If objListADGroupEnum IsNot Nothing AndAlso objListADGroupEnum.state Then
            objListADGroupEnum.Close()
        End If
        objSafeDBConnection = Nothing
        objListADGroupEnum = Nothing
    End Function
End Module
End Namespace
