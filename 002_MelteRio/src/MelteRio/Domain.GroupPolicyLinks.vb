' Collects the Group Policy links on the domain root object from Active Directory and appends them
' as rows to a report table in a Jet database through ADO. The method opens the report database
' and an empty, updatable recordset on the table. It then binds to the target host's RootDSE to
' learn the default naming context, binds to that domain object, and reads dc, canonicalName,
' gplink and gPOptions. Each gplink entry becomes one row with the linked GPO's display name and
' its enforce and disable flags; if gplink is empty, a single row with empty link columns is
' written. Bind and GPO lookup failures go to SetErrorInfo, and failed row writes go to
' WriteToLog.
Namespace MelteRio
Partial Public Class Domain

 Private Sub CollectGpoLinks(ByRef strEnumDBName As String, ByRef strReportDBName As String, ByRef strUserName As String)
  'DomainGPOLinks_
  'Columns	
  '  DomainName,Hostname,TargetHostname,Object Name, Fully qualified domain name of object,Block Policy Inheritance,No Override,Disabled, Group Policy Object Links
  On Error Resume Next

  Dim objErr As Object
  Dim k As Short
  Dim objRootDSE As Object
  Dim objConn As Object
  Dim objRS As Object
  Dim strReturn As String
  Dim strQuery As String
  Dim strDC As String
  Dim strFQDN As String
  Dim objGpLink As Object
  Dim arGpLinks As Object = Nothing
  Dim lOptions As Short
  Dim strBlockPolicyInheritance As String
  Dim varArrResult As Object
  Dim strGPOADsPath As String
  Dim strGPOName As String
  Dim strGPODisplayName As String
  Dim arDomainGroupPolicy As Object
  Dim strEnforce As String 'No Override
  Dim strLinkEnabled As String 'Disabled

  varArrResult = Nothing
  objConn = Nothing
  objRS = Nothing

  objConn = CreateObject("ADODB.Connection")

  objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
  objProcessingDlg.EnableCancelButton(True)


  objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strReportDBName)
  If objConn.state Then
   objRS = CreateObject("ADODB.Recordset")
   ' The 1=2 filter returns no rows, so the recordset only serves AddNew; 2 and 3 are the ADO
   ' dynamic cursor and optimistic lock values.
   strQuery = "Select * from " & _tableName & " where 1=2"
   objRS.Open(strQuery, objConn, 2, 3)
   If objRS.state Then
    objRootDSE = GetObject("LDAP:")
    strReturn = "LDAP://" & _targetHostName & "/RootDSE"
    ' Pumps pending window messages while input is waiting, so the processing dialog and its
    ' cancel button stay responsive between blocking LDAP binds.
    If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
    Err.Clear()
    ' On success objErr holds the bound object; on failure varArrResult carries the error details
    ' that the matching Else branch passes to SetErrorInfo.
    If ActiveDirectory.AdHelper.ADsOpenObject(strReturn, strUserName, _password, objErr, varArrResult) Then
     strReturn = Replace(strReturn, "RootDSE", "")
     strReturn = strReturn & objErr.Get("defaultNamingContext")
     If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
     Err.Clear()
     If ActiveDirectory.AdHelper.ADsOpenObject(strReturn, strUserName, _password, objErr, varArrResult) Then
      If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
      Err.Clear()
      ' Loads only these three attributes into the property cache before the Get calls below read
      ' them.
      objErr.GetInfoEx(New Object() {"dc", "canonicalName", "gplink"}, CType(0, Int32))

      Err.Clear()
      ' Each value is reset before its Get, so a read that fails and is skipped leaves an empty
      ' value instead of a stale one.
      strDC = String.Empty
      strDC = objErr.Get("dc")
      Err.Clear()
      strFQDN = String.Empty
      strFQDN = objErr.Get("canonicalName")
      Err.Clear()
      objGpLink = Nothing
      objGpLink = objErr.Get("gplink")
      If Not IsNothing(objGpLink) Then
       arGpLinks = Split(objGpLink, "]")
      End If
      lOptions = 0
      strBlockPolicyInheritance = String.Empty
      ' A gPOptions value of 1 marks inheritance as blocked; every other value, including a failed
      ' read, gives "False".
      lOptions = objErr.gPOptions
      If lOptions = 1 Then
       strBlockPolicyInheritance = "True"
      Else
       strBlockPolicyInheritance = "False"
      End If
      If IsNothing(objGpLink) Then
       Err.Clear()
       objRS.AddNew()
       objRS("DomainName") = _domainName
       objRS("HostName") = _hostName
       objRS("TargetHostName") = _targetHostName
       objRS("Object Name") = strDC
       objRS("Fully qualified domain name of object") = strFQDN
       ' With no links on the object, the three link columns are written empty.
       objRS("No Override") = Nothing
       objRS("Disabled") = Nothing
       objRS("Group Policy Object Links") = Nothing
       objRS("Block Policy Inheritance") = strBlockPolicyInheritance
       objRS.Update()
       If Err.Number Then
        ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Domain", GetReportName(_reportName))
        objRS.CancelUpdate()
       End If
       Err.Clear()

      Else
       ' With two links the array has three elements (0..2), so k runs 2 then 1 and reads elements
       ' 1 and 0. The trailing empty element is never read, and links are handled last to first.
       For k = UBound(arGpLinks) To LBound(arGpLinks) + 1 Step -1
        strEnforce = String.Empty
        strLinkEnabled = String.Empty
        arDomainGroupPolicy = Split(arGpLinks(k - 1), ";")
        strGPOName = Mid(arDomainGroupPolicy(0), 9)
        strGPOADsPath = "LDAP://" & _targetHostName & "/" & Mid(arDomainGroupPolicy(0), 9)
        If ActiveDirectory.AdHelper.GetGPOName(strGPOADsPath, strGPOName, strUserName, _password, strGPODisplayName, varArrResult) Then
         ' The second field is the link option: 1 means disabled and 2 means enforced, so 3 is
         ' both. Any other value leaves both flags empty.
         Select Case arDomainGroupPolicy(1)
          Case 0
           strEnforce = "False" 'its no enforced
           strLinkEnabled = "False" 'its enabled
          Case 1
           strEnforce = "False" 'its no enforced
           strLinkEnabled = "True"  'its disabled
          Case 2
           strEnforce = "True" 'its enforced
           strLinkEnabled = "False" 'its enabled
          Case 3
           strEnforce = "True" 'its enforced
           strLinkEnabled = "True"  'its disabled
         End Select
         Err.Clear()
         objRS.AddNew()
         objRS("DomainName") = _domainName
         objRS("HostName") = _hostName
         objRS("TargetHostName") = _targetHostName
         objRS("Object Name") = strDC
         objRS("Fully qualified domain name of object") = strFQDN
         objRS("Block Policy Inheritance") = strBlockPolicyInheritance
         objRS("Group Policy Object Links") = strGPODisplayName
         objRS("No Override") = strEnforce
         objRS("Disabled") = strLinkEnabled
         ' When the write fails, the error is logged and CancelUpdate discards the pending new
         ' row, so the next AddNew starts clean.
         objRS.Update()
         If Err.Number Then
          ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Domain", GetReportName(_reportName))
          objRS.CancelUpdate()
         End If
         Err.Clear()
         Erase arDomainGroupPolicy
        Else  'if GetGPOName Corrupt GPOObject
         ' A link whose GPO cannot be resolved is reported and produces no row, and the loop goes
         ' on to the next link.
         ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " & strReturn, varArrResult(0), varArrResult(1), "Domain", GetReportName(_reportName))
         If Not IsNothing(varArrResult) Then
          varArrResult = Nothing
         End If
        End If

       Next
      End If
     Else
      ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " & strReturn, varArrResult(0), varArrResult(1), "Domain", GetReportName(_reportName))
      If Not IsNothing(varArrResult) Then
       varArrResult = Nothing
      End If
     End If
    Else
     ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " & strReturn, varArrResult(0), varArrResult(1), "Domain", GetReportName(_reportName))
     If Not IsNothing(varArrResult) Then
      varArrResult = Nothing
     End If
    End If
    objRS.Close()
   End If
   objConn.Close()
  End If
  ' These repeat checks only act on objects that are still open.
  If objConn.state Then objConn.Close()
  If objRS.state Then objRS.Close()
  If Not IsNothing(varArrResult) Then
   varArrResult = Nothing
  End If
  objRootDSE = Nothing
  objErr = Nothing
  objConn = Nothing
  objRS = Nothing
  Exit Sub
loc_Exit:

  MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetDomainGroupPolicyProp - Error")
  Resume Next
 End Sub
End Class
End Namespace
