' Collects Group Policy links for each scope of management and hands each one to
' ProcessSomGpoLinks. CollectGpoLinks opens the report database into the shared _adoConnection
' field and opens the enumeration database locally. It then processes three kinds of scope in
' order: the one GpoProvider.GetSOM returns for Nothing, then each organizationalUnit row in
' tblADEnum, then, when _enumerationPending is set, each Site row through the GPMC sites
' container. Bind failures are recorded through SetErrorInfo and the loop moves on.
' FindGpoLinkByGpoId separately searches a GPMC object's GetGPOLinks collection for a link whose
' GPOID matches.
Imports System.Windows.Forms
Imports ActiveDirectory
Imports ActiveDirectory.AdHelper
Imports ActiveDirectory.AdsConstants

Namespace MelteRio
Partial Public Class GroupPolicyObject

#Region "Declarations"

#End Region

#Region "GPMC Object - Set"
    ''' <summary>
    ''' Returns True when a link with a matching GPOID is found and puts it in p_objGPOLink. If
    ''' p_objGPMC or its link list is Nothing, it returns the default False and leaves p_objGPOLink
    ''' Nothing. A runtime error is logged and reported through p_varErrInfo, and the result is
    ''' False.
    ''' </summary>
    Private Function FindGpoLinkByGpoId(ByRef p_objGPMC As Object,
                                    ByRef p_strGPOID As String,
                                    ByRef p_objGPOLink As Object,
                                    ByRef p_varErrInfo As Object) As Boolean
          On Error GoTo E_Handler

          ' Reset first so that a caller reading p_objGPOLink after a miss or an error gets
          ' Nothing rather than a stale link.
          p_objGPOLink = Nothing

          'loop through all the gpo links for the domain

          Dim lngErr As Integer
          Dim strErr As String
          Dim objGPMCDomainList As Object
          Dim objGPMCGPOLink As Object


          If p_objGPMC Is Nothing = False Then

              objGPMCDomainList = p_objGPMC.GetGPOLinks()

              If objGPMCDomainList Is Nothing = False Then

                  For Each objGPMCGPOLink In objGPMCDomainList

                      ' Both sides go through LCase, so an ID that differs only in letter case
                      ' still matches.
                      If LCase(objGPMCGPOLink.GPOID) = LCase(p_strGPOID) Then

                          p_objGPOLink = objGPMCGPOLink
                          ' The loop has no Exit For, so when several links match, each overwrites
                          ' the last and the final match is returned.
                          FindGpoLinkByGpoId = True

                      End If

                  Next

              End If

          End If

E_Exit:
          Exit Function

E_Handler:

          lngErr = Err.Number
          Call GetErrorMessage(lngErr, strErr)
          Call WriteToLog(lngErr, strErr, "GroupPolicyObject", "GetGpmGpoLinkByGpoID")
          ' Error info is a two-element array holding the number at index 0 and the message at
          ' index 1, the same shape CollectGpoLinks reads from objErr(0) and objErr(1).
          ReDim p_varErrInfo(1)
          p_varErrInfo(0) = lngErr
          p_varErrInfo(1) = strErr
          FindGpoLinkByGpoId = False
          Resume E_Exit

End Function
#End Region

#Region "cls Methods"
    Private Sub CollectGpoLinks(ByRef p_strEnumDBName As String, _
                                ByRef p_strReportDBName As String, _
                                ByRef p_strUserName As String)

          ' Because of Resume Next, a failing call never stops the routine. Only the GetSOM and
          ' GetSite binds are checked explicitly, each after an Err.Clear.
          On Error Resume Next

          Dim objErr As Object = Nothing
          Dim objRS1 As Object = Nothing
          Dim strForest As String
          Dim objGPMSitesContainer As Object
          Dim objTemp As Object = Nothing
          Dim strSOM As Object
          Dim strDN As String
          Dim strName As String
          Dim lngErr As Integer
          Dim strErr As String

          objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportId) & "' report for '" & _domainName & "'")

          objProcessingDlg.EnableCancelButton(True)

          objProcessingDlg.SetReportItemDescription("Initializing...")

          Dim objConstants As Object
          ' Exits before any connection is opened, so nothing needs closing on this path. A
          ' failure is logged only when error info came back.
          If GetGpmcConstantsObject("Group Policy Object", objConstants, objErr) = False Then
              If IsNothing(objErr) = False Then

                  Call WriteToLog(objErr(0), objErr(1), "GroupPolicyObject", "GetGPOLinks-ConstantsObject")

                  objErr = Nothing

              End If

              Exit Sub

          End If

          ' The report database connection lives in the _adoConnection field. The enumeration
          ' database connection in objTemp is used only for the tblADEnum queries below.
          If OpenConnection(_adoConnection, p_strReportDBName) = True Then

              If OpenConnection(objTemp, p_strEnumDBName) = True Then

                  ' Clearing Err here means the Err.Number test afterwards reflects only the
                  ' GetSOM call, not an earlier ignored error.
                  Err.Clear()

                  ' GetSOM with Nothing yields the scope processed before any organizational unit.
                  strSOM = GpoProvider.GetSOM(Nothing)

                  If Err.Number = 0 Then


                      strName = strSOM.name

                      objProcessingDlg.SetReportItemDescription("Processing: " & strName)

                      Call ProcessSomGpoLinks(strSOM, objConstants, p_strEnumDBName, p_strReportDBName, p_strUserName)

                  Else

                      lngErr = Err.Number
                      strErr = GetErrorMessage(lngErr, "Group Policy Object")
                      Call SetErrorInfo(ErrorContext, _hostName, _targetHost, _reportId, "Bind to:  " & _dnsDomainName, lngErr, strErr, "GroupPolicyObject", GetReportName(_reportId))
                  End If

                  ' Releasing the scope before the loop avoids holding it while the OU rows are
                  ' read.
                  strSOM = Nothing

                  ' Selects only organizationalUnit rows for _targetHost with Enumerator ID 1.
                  ' Each row's DistinguishedName becomes the bind target.
                  If OpenRecordSet(objRS1, "SELECT * FROM [tblADEnum] WHERE [HostName] = " & Quotes(_targetHost) & " And [ClassName] = " & Quotes("organizationalUnit") & " AND [Enumerator ID] = " & 1, objTemp, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseServer) = True Then

                      ' _cancelled is tested before every row, so cancelling takes effect between
                      ' scopes, not in the middle of one.
                      Do While Not _cancelled And Not objRS1.EOF

                          ' DoEvents runs only when GetInputState reports pending input. This
                          ' keeps the dialog and its cancel button responsive without pumping
                          ' messages on every row.
                          If GetInputState() Then

                              Call Application.DoEvents()

                          End If

                          strDN = objRS1("DistinguishedName").Value

                          Err.Clear()

                          strSOM = GpoProvider.GetSOM(strDN)

                          If Err.Number = 0 Then

                              strName = strSOM.name

                              objProcessingDlg.SetReportItemDescription("Processing: " & strName)

                              Call ProcessSomGpoLinks(strSOM, objConstants, p_strEnumDBName, p_strReportDBName, p_strUserName)

                          Else

                              ' A failed bind is recorded with the DN as context. The recordset
                              ' still advances, so one bad OU does not end the loop.
                              lngErr = Err.Number
                              strErr = GetErrorMessage(lngErr, "Group Policy Object")
                              Call SetErrorInfo(ErrorContext, _hostName, _targetHost, _reportId, "Bind to: " & strDN, lngErr, strErr, "GroupPolicyObject", GetReportName(_reportId))
                          End If

                          Call objRS1.MoveNext()

                      Loop

                      Call CloseRecordset(objRS1, True)

                  End If

                  strSOM = Nothing

                  ' Sites are collected only while _enumerationPending is True. The flag is
                  ' cleared at the end regardless of outcome.
                  If _enumerationPending = True Then


                      If GetForestDnsName(_targetHost, p_strUserName, _password, strForest, objErr) = True Then

                          'open the sites container object
                          If GetGpmcSitesContainerObject(strForest, _dnsDomainName, _targetHost, 0, "Group Policy Object", objGPMSitesContainer, objErr) = True Then

                              ' Unlike the OU query, this one filters Site rows by _hostName
                              ' rather than _targetHost.
                              If OpenRecordSet(objRS1, "SELECT * FROM [tblADEnum] WHERE [HostName] = " & Quotes(_hostName) & " And [ClassName] = " & Quotes("Site") & " AND [Enumerator ID] = " & 1, objTemp, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseServer) Then
                                  Do While Not _cancelled And Not objRS1.EOF

                                      If GetInputState() Then

                                          Call Application.DoEvents()

                                      End If

                                      strName = objRS1("Name").Value

                                      Err.Clear()

                                      ' Sites are bound by the Name column through the sites
                                      ' container, not by distinguished name.
                                      strSOM = objGPMSitesContainer.GetSite(strName)

                                      If Err.Number = 0 Then

                                          strName = strSOM.name

                                          objProcessingDlg.SetReportItemDescription("Processing: " & strName)

                                          Call ProcessSomGpoLinks(strSOM, objConstants, p_strEnumDBName, p_strReportDBName, p_strUserName)

                                      Else

                                          lngErr = Err.Number
                                          strErr = GetErrorMessage(lngErr, "Group Policy Object")
                                          Call SetErrorInfo(ErrorContext, _hostName, _targetHost, _reportId, "Bind to: " & strName, lngErr, strErr, "GroupPolicyObject", GetReportName(_reportId))
                                      End If
                                      Call objRS1.MoveNext()

                                  Loop

                                  Call CloseRecordset(objRS1, True)

                              End If

                          Else


                              ' objErr was filled by the helper as number and message, and is
                              ' released after it is recorded.
                              Call SetErrorInfo(ErrorContext, _hostName, _targetHost, _reportId, "Bind to Sites container", objErr(0), objErr(1), "GroupPolicyObject", "GetGPOSOMLinks-SitesContainerObject")

                              objErr = Nothing

                          End If


                      Else


                          Call SetErrorInfo(ErrorContext, _hostName, _targetHost, _reportId, "Forest DNS Name", objErr(0), objErr(1), "GroupPolicyObject", "GetGPOSOMLinks-ForestDnsName")

                          objErr = Nothing

                      End If

                  End If

              End If

          End If

          ' Clearing the flag means a later call skips sites unless something sets
          ' _enumerationPending again.
          _enumerationPending = False

          If _adoConnection Is Nothing = False Then

              Call CloseConnection(_adoConnection)

          End If

          If objTemp Is Nothing = False Then

              Call CloseConnection(objTemp)

          End If

          ' Closes the recordset if one is still held. Any error from closing twice is swallowed
          ' by Resume Next.
          If objRS1 Is Nothing = False Then

              Call CloseRecordset(objRS1, True)

          End If

          ' Drops the remaining COM references so the GPMC and ADO objects can be released.
          strSOM = Nothing
          objConstants = Nothing
          objGPMSitesContainer = Nothing

          If IsNothing(objErr) = False Then objErr = Nothing

End Sub

#End Region

End Class
End Namespace
