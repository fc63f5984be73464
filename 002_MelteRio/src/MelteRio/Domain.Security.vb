' Builds a domain permissions report by reading the security descriptor of a domain's root object
' over LDAP and appending one row per access entry to a table in a Jet (Access) database through
' late-bound ADO objects. CollectAccessRights first binds to RootDSE on the target host and reads
' defaultNamingContext from it. It then binds to that naming context and reads the owner and
' discretionary ACL. For each ACL entry it expands the entry into aceArray, then drains that list
' into recordset rows. Report type, host and domain names, password and table name come from class
' fields shared with the rest of Domain.
Option Strict Off
Option Explicit On
Namespace MelteRio
Partial Public Class Domain
#Region "Variable Declaration"
#End Region

#Region "Collect Domain Properties"
    ''' <summary>
    ''' Failures are recorded through AdHelper logging or error info rather than raised, because
    ''' every statement runs under On Error Resume Next. The three string parameters are ByRef but
    ''' are only read here.
    ''' </summary>
    Private Sub CollectAccessRights(ByRef EnumDatabaseFile As String, ByRef DatabaseFile As String, ByRef UserName As String)

		Dim pACL As Object
		pACL = Nothing

        Dim ObjDomain As Object

        Dim ObjIADs As Object
		ObjIADs = Nothing

		Dim ObjIADsSecurityDescriptor As Object
		ObjIADsSecurityDescriptor = Nothing

        Dim objPermission As Object

		Dim strQuery As String

        Dim Path, sName As String
        Dim Domain As String
		Dim ObjectName As String

		Dim ObjIADsPath As Object
		ObjIADsPath = Nothing

		' From here on, a failing call does not stop the method. Err is cleared before each step
		' whose outcome is checked, so Err.Number reflects only that step.
		On Error Resume Next

		'Reference to recordset object.
		Dim ObjRs As Object
		Dim objConn As Object
		'Create a reference to an "ActiveX Data Object Connection"
		objConn = CreateObject("ADODB.Connection")

        ' aceArray is a work queue filled by DescribeAce and emptied row by row below.
        ' dicPrivilege is shared between the create/delete check and every DescribeAce call.
        Dim aceArray As New List(Of AceEntry)()
        Dim dicPrivilege As New Dictionary(Of String, AceCache)()
        Dim IsDACLPresent As Boolean


		objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
		objProcessingDlg.EnableCancelButton(True)

		objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & DatabaseFile)

		'Checking whether database connection is open.
		If objConn.state Then

            'Create a reference to an "ActiveX Data Object Recordset"
            ObjRs = CreateObject("ADODB.Recordset")

            ' The condition 1=2 matches no rows, so this opens an empty recordset with the table's
            ' columns, used only for appending. The ADO arguments 2 and 3 request a dynamic cursor
            ' with optimistic locking, which AddNew and Update need.
            strQuery = "Select * from " & _tableName & " where 1=2"

            ObjRs.Open(strQuery, objConn, 2, 3)

			'Checking whether recordset is open.
			If ObjRs.state Then

				'Bind to LDAP service provider and obtain reference to RootDSE object.
				ObjDomain = GetObject("LDAP:")

                Path = "LDAP://" & _targetHostName & "/RootDSE"

                ' Window messages are pumped only when input is pending, so the processing dialog
                ' stays responsive during slow directory binds.
                If AdsConstants.GetInputState() <> 0 Then
                    System.Windows.Forms.Application.DoEvents()
                End If

                Err.Clear()

                If AdHelper.ADsOpenObject(Path, UserName, _password, ObjIADs, ObjIADsPath) Then
                    Path = Replace(Path, "RootDSE", "")

                    Path = Path & ObjIADs.Get("defaultNamingContext")

                    If AdsConstants.GetInputState() <> 0 Then
                        System.Windows.Forms.Application.DoEvents()
                    End If

                    Err.Clear()

                    If AdHelper.ADsOpenObject(Path, UserName, _password, ObjIADs, ObjIADsPath) Then

                        If AdsConstants.GetInputState() <> 0 Then
                            System.Windows.Forms.Application.DoEvents()
                        End If

                        Err.Clear()

                        ' Loads both attributes into the property cache. Its error is cleared
                        ' because only the Get of ntSecurityDescriptor below decides whether the
                        ' object is processed.
                        ObjIADs.GetInfoEx(New Object() {"ntSecurityDescriptor", "canonicalName"}, 0)
                        Err.Clear()

                        ObjIADsSecurityDescriptor = ObjIADs.Get("ntSecurityDescriptor")

                        ' The error is logged when the security descriptor cannot be read.
                        If Err.Number = 0 Then
                            Err.Clear()

                            ObjectName = String.Empty

                            ObjectName = ObjIADs.Get("canonicalName")

                            sName = ObjIADsSecurityDescriptor.Owner

                            'Getting objects DACL
                            pACL = ObjIADsSecurityDescriptor.DiscretionaryAcl

                            'Checking if required account has create/delete/list/privilege in Domain object's ACL.
                            IsDACLPresent = AdHelper.IsCreateOrDeleteRightPresentInACL(pACL, dicPrivilege)

                            For Each objPermission In pACL
                                DescribeAce(objPermission, aceArray, dicPrivilege)

                                Domain = String.Empty
                                ' Recomputed on each pass, but it always yields the same trimmed
                                ' dc value of the bound object.
                                Domain = Trim(ObjIADs.Get("dc"))

                                ' Writes every entry DescribeAce produced for this ACE; removing
                                ' index 0 after each write ends the loop when the list is empty,
                                ' even if the row failed.
                                Do While aceArray.Count > 0
                                    'Handling the case when an error is encountered in Addnew method
                                    Err.Clear()

                                    ObjRs.AddNew()

                                    ObjRs("Object Name") = Domain
                                    ObjRs("Fully qualified domain name of object") = ObjectName

                                    ' Report type 4 fills the Object Type column; every other type
                                    ' fills TargetHostName instead.
                                    If _reportType = 4 Then
                                        ObjRs("Object Type") = "Domain"
                                    End If

                                    ObjRs("DomainName") = _domainName
                                    ObjRs("HostName") = _hostName

                                    If _reportType <> 4 Then
                                        ObjRs("TargetHostName") = _targetHostName
                                    End If

                                    ObjRs("Owner") = sName

                                    ObjRs("Name") = aceArray(0).AccountName

                                    ObjRs("Type") = aceArray(0).ACEType

                                    ObjRs("Permissions") = aceArray(0).Permission
                                    ObjRs("Inherited") = aceArray(0).InheritedAce
                                    ObjRs("Apply To") = aceArray(0).ObjectNameToWhichACEApplies

                                    ObjRs.Update()

                                    ' A failed AddNew or Update is logged, and the pending row is
                                    ' cancelled so it cannot block the next AddNew.
                                    If Err.Number <> 0 Then
                                        AdHelper.WriteToLog(Err.Number, Err.Description, "Domain", GetReportName(_reportName))
                                        ObjRs.CancelUpdate()
                                    End If

                                    Err.Clear()
                                    aceArray.RemoveAt(0)
                                Loop
                            Next
                        Else
                            AdHelper.WriteToLog(Err.Number, Err.Description, "Domain", GetReportName(_reportName))
                        End If
                    Else
                        ' ObjIADsPath is filled by ADsOpenObject on failure; its two elements are
                        ' passed as the error details for the naming-context bind.
                        AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " & Path, ObjIADsPath(0), ObjIADsPath(1), "Domain", GetReportName(_reportName))

                        If Not IsNothing(ObjIADsPath) Then
                            'Destroy the array which holds path and error description for binding to default naming context.
                            ObjIADsPath = Nothing
                        End If
                    End If
                Else
                    ' Same reporting as the inner branch, but for the failed RootDSE bind, with
                    ' Path still pointing at RootDSE.
                    AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " & Path, ObjIADsPath(0), ObjIADsPath(1), "Domain", GetReportName(_reportName))

                    If Not IsNothing(ObjIADsPath) Then
                        'Destroy the array which holds path and error description for binding to default naming context.
                        ObjIADsPath = Nothing
                    End If
                End If

                ObjRs.Close()
            End If

            objConn.Close()
        End If

		'Performing clean-up activity
        dicPrivilege.Clear()

        ' Second close attempt during cleanup so the connection does not stay open whichever
        ' branch above was taken.
        If objConn.state Then
            objConn.Close()
        End If

        If ObjRs.state Then
            ObjRs.Close()
        End If

        If Not IsNothing(ObjIADsPath) Then
            'Destroy the array which holds path and error description for binding to default naming context.
            ObjIADsPath = Nothing
        End If

        aceArray = Nothing
		ObjDomain = Nothing
        ObjIADs = Nothing
        objConn = Nothing
        ObjRs = Nothing

	End Sub
#End Region

End Class
End Namespace
