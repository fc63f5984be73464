Option Strict Off
Option Explicit On

Imports System.security
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.Compatibility
Imports System
Namespace Reporting
Partial Module ReportFunctions

    Public Sub SetInsightReportsFormWidth(ByRef objFrm As InsightReportForm, ByRef sngWidth As Single)
        On Error Resume Next
        With objFrm
            If .ClientRectangle.Width - sngWidth < 134 Then
                Exit Sub
            End If

            ReportConstants.LockWindowUpdate(My.Forms.MainForm.Handle.ToInt32)

            With .tvwEnterprise
                .Left = 0
                .Top = objFrm.tbrReport.Top + objFrm.tbrReport.Height
                .Height = objFrm.ClientRectangle.Height - .Top
            End With
            objFrm.FraBack.Left = objFrm.tvwEnterprise.Left + objFrm.tvwEnterprise.Width + objFrm.ejg.Width + 2
            If objFrm.ClientRectangle.Width > objFrm.FraBack.Left Then
                objFrm.FraBack.Width = objFrm.ClientRectangle.Width - objFrm.FraBack.Left - 4
            End If

            If objFrm.ClientRectangle.Height > .tabReportTabs1.DisplayRectangle.Top + 7 Then
                .FraBack.Top = .tvwEnterprise.Top
                .FraBack.Height = .ClientRectangle.Height - (.FraBack.Top + 4)

                With .tabReportTabs1
                    .Top = 0
                    .Left = 0
                    .Height = objFrm.FraBack.Height
                    .Width = objFrm.FraBack.Width
                End With

                With .tabReportTabs1
                    'resizing the insight details fraInsightItemDetail
                    objFrm.fraInsightItemDetail.Left = .DisplayRectangle.Left
                    objFrm.fraInsightItemDetail.Top = .Top + .DisplayRectangle.Top
                    objFrm.fraInsightItemDetail.Width = .DisplayRectangle.Width - 4
                    objFrm.cmdInsightItemDetail.Left = objFrm.fraInsightItemDetail.Width - objFrm.cmdInsightItemDetail.Width - 7
                    objFrm.cmdOptions.Left = objFrm.fraInsightItemDetail.Width - objFrm.cmdOptions.Width - 7
                    objFrm.txtInsightItem.Width = objFrm.fraInsightItemDetail.Width - objFrm.txtInsightItem.Left
                    objFrm.lblInsightItem.Width = objFrm.fraInsightItemDetail.Width - objFrm.lblInsightItem.Left
                    objFrm.lblViewDetails.Left = objFrm.fraInsightItemDetail.Width - objFrm.lblViewDetails.Width - 7
                    objFrm.lblViewOptions.Left = objFrm.lblViewDetails.Left - objFrm.lblViewOptions.Width - 7

                End With
                'sizing the GridView
                With .grdReportData
                    .Left = objFrm.tabReportTabs1.DisplayRectangle.Left
                    .Top = objFrm.fraInsightItemDetail.Top + objFrm.fraInsightItemDetail.Height
                    .Width = objFrm.tabReportTabs1.DisplayRectangle.Width - 4
                    .Height = objFrm.FraBack.Height - .Top - 7
                End With
                If objFrm.fraInsightItemDetail.Visible = False Then
                    With objFrm.tabReportTabs1
                        objFrm.FraDescription.Top = .Top + .DisplayRectangle.Top
                        objFrm.FraDescription.Height = .DisplayRectangle.Height
                        objFrm.FraDescription.Left = .DisplayRectangle.Left
                        objFrm.FraDescription.Width = .DisplayRectangle.Width
                        objFrm.lblDescription.Width = .DisplayRectangle.Width
                    End With
                Else

                    objFrm.FraDescription.Top = objFrm.grdReportData.Top
                    objFrm.FraDescription.Height = objFrm.grdReportData.Height
                    objFrm.FraDescription.Left = objFrm.grdReportData.Left
                    objFrm.FraDescription.Width = objFrm.grdReportData.Width
                End If

            End If

            ReportConstants.LockWindowUpdate(0)
        End With
    End Sub

    Public Function IsValidFileName(ByRef strFileName As String) As Boolean

        IsValidFileName = False

        If Len(strFileName) = 0 Then Exit Function

        If InStr(strFileName, "\") <> 0 Then Exit Function

        If InStr(strFileName, "/") <> 0 Then Exit Function

        If InStr(strFileName, ":") <> 0 Then Exit Function

        If InStr(strFileName, "*") <> 0 Then Exit Function

        If InStr(strFileName, "?") <> 0 Then Exit Function

        If InStr(strFileName, """") <> 0 Then Exit Function

        If InStr(strFileName, "<") <> 0 Then Exit Function

        If InStr(strFileName, ">") <> 0 Then Exit Function

        If InStr(strFileName, "|") <> 0 Then Exit Function
        IsValidFileName = True
    End Function
    '********************************************************
    'Description    :It is used to select the Checkbox in the listbox
    'Arguments      :ListBox,blnSelect
    'Return Type    :None
    '********************************************************
    Public Sub SetSelected(ByRef ListBox As Object, ByRef blnSelect As Boolean)
        Dim i As Short
        For i = 0 To ListBox.items.count - 1
            ListBox.SetItemChecked(i, blnSelect)
        Next
    End Sub

    Public Function IgnoreKeyboardInputForNodeSelection(ByRef KeyCode As Short) As Boolean
        If KeyCode = System.Windows.Forms.Keys.Enter Or KeyCode = System.Windows.Forms.Keys.Space Then
            IgnoreKeyboardInputForNodeSelection = False
        Else
            IgnoreKeyboardInputForNodeSelection = True
        End If

    End Function
    Public Function SetChildNodes(ByRef ANode As System.Windows.Forms.TreeNode, ByRef blnCheck As Boolean) As Short
        Dim aChildNode As System.Windows.Forms.TreeNode
        Dim aGrandchildNode As System.Windows.Forms.TreeNode
        Dim aGreatGrandchildNode As System.Windows.Forms.TreeNode
        Dim counter As Short
        aChildNode = ANode.FirstNode
        While Not aChildNode Is Nothing
            If aChildNode.GetNodeCount(False) > 0 Then
                If aChildNode.Checked = True Or aChildNode.Checked = False Then
                    If aChildNode.Checked <> blnCheck Then
                        counter = counter + 1
                    End If
                    aChildNode.Checked = blnCheck
                End If

                aGrandchildNode = aChildNode.FirstNode
                While Not aGrandchildNode Is Nothing
                    If aGrandchildNode.Checked = True Or aGrandchildNode.Checked = False Then
                        If aGrandchildNode.Checked <> blnCheck Then
                            counter = counter + 1
                        End If
                        aGrandchildNode.Checked = blnCheck
                    End If
                    If aGrandchildNode.GetNodeCount(False) > 0 Then
                        aGreatGrandchildNode = aGrandchildNode.FirstNode
                        While Not aGreatGrandchildNode Is Nothing
                            If aGreatGrandchildNode.Checked = True Or aGreatGrandchildNode.Checked = False Then
                                If aGreatGrandchildNode.Checked <> blnCheck Then
                                    counter = counter + 1
                                End If
                                aGreatGrandchildNode.Checked = blnCheck
                            End If
                            aGreatGrandchildNode = aGreatGrandchildNode.NextNode
                        End While
                    Else
                        If aGrandchildNode.Checked = True Or aGrandchildNode.Checked = False Then
                            If aGrandchildNode.Checked <> blnCheck Then
                                counter = counter + 1
                            End If
                            aGrandchildNode.Checked = blnCheck
                        End If
                    End If
                    aGrandchildNode = aGrandchildNode.NextNode
                End While
            Else
                If aChildNode.Checked = True Or aChildNode.Checked = False Then
                    If aChildNode.Checked <> blnCheck Then
                        counter = counter + 1
                    End If
                    aChildNode.Checked = blnCheck
                End If
            End If
            aChildNode = aChildNode.NextNode
        End While
        SetChildNodes = counter
    End Function

    Public Sub SetParentNode(ByRef ANode As System.Windows.Forms.TreeNode)
        Dim aParentNode As System.Windows.Forms.TreeNode

        If (ANode.Parent Is Nothing) Then
            Exit Sub
        End If

        aParentNode = ANode.Parent
        Do While Not aParentNode Is Nothing
            If aParentNode.GetNodeCount(False) = GetChildSelCount(aParentNode) Then
                aParentNode.Checked = True
            Else
                aParentNode.Checked = False
            End If
            aParentNode = aParentNode.Parent
        Loop

    End Sub

    Public Function GetChildSelCount(ByRef ANode As System.Windows.Forms.TreeNode) As Short
        Dim aChildNode As System.Windows.Forms.TreeNode
        Dim counter As Short
        aChildNode = ANode.FirstNode
        Do
            If aChildNode.Checked = True Then
                counter = counter + 1
            End If
            aChildNode = aChildNode.NextNode
        Loop While Not aChildNode Is Nothing
        GetChildSelCount = counter
    End Function
    '***************************************************************************
    '* Description : To map the given caption of the tab to its
    '*               collection key name.
    '*
    '* Arguments : strTabCaption The Tab caption
    '*
    '* Return Type : String
    '*
    '* Member of : Function in a Module
    '*
    '****************************************************************************
    Public Function GetCollectionKeyName(ByRef strTabCaption As String) As String
        Dim strCollectionKeyName As String

        strCollectionKeyName = Trim(strTabCaption)
        Select Case strCollectionKeyName
            Case "Organizational Units"
                GetCollectionKeyName = "organizationalUnit"

            Case "Computer Accounts"
                GetCollectionKeyName = "ComputerAccount"

            Case "Domain"
                GetCollectionKeyName = "Domain"

            Case "Sites"
                GetCollectionKeyName = "Site"

            Case "Servers"
                GetCollectionKeyName = "Server"

            Case "NTDS Site Settings"
                GetCollectionKeyName = "NTDSSite"

            Case "NTDS Server Settings"
                GetCollectionKeyName = "NTDSServer"

            Case "Licensing Site Settings"
                GetCollectionKeyName = "LicensingSite"

            Case "Site Links"
                GetCollectionKeyName = "SiteLink"

            Case "Site Link Bridges"
                GetCollectionKeyName = "SiteLinkBridge"

            Case "Connections"
                GetCollectionKeyName = "Connection"

            Case "Inter-Site Transports"
                GetCollectionKeyName = "IntersiteTransport"

            Case "Users"
                GetCollectionKeyName = "User"

            Case "Groups"
                GetCollectionKeyName = "Group"

            Case "Contacts"
                GetCollectionKeyName = "Contact"

            Case "RSoP Reports"
                GetCollectionKeyName = "RSoPReport"

            Case "Group Policy Objects"
                GetCollectionKeyName = "GroupPolicyObject"

            Case "WMI Filters"
                GetCollectionKeyName = "WMIFilter"
            Case "Password Settings Objects"
                GetCollectionKeyName = "PasswordSettingsObject"
            Case "Starter GPOs"
                GetCollectionKeyName = "StarterGPO"
            Case "Foreign Security Principals"
                GetCollectionKeyName = "ForeignSecurityPrincipal"
            Case Else
                GetCollectionKeyName = ""
        End Select
    End Function

    Public Function GetProgIDClassNameForTab(ByRef strTabCaption As String) As String
        Dim strProgIDClassName As String

        strProgIDClassName = Trim(strTabCaption)
        Select Case strProgIDClassName
            Case "Organizational Units"
                GetProgIDClassNameForTab = "OrganizationalUnit"

            Case "Computer Accounts"
                GetProgIDClassNameForTab = "ComputerAccount"

            Case "Domain"
                GetProgIDClassNameForTab = "Domain"

            Case "Sites"
                GetProgIDClassNameForTab = "Site"

            Case "Users"
                GetProgIDClassNameForTab = "User"

            Case "Groups"
                GetProgIDClassNameForTab = "Group"

            Case "Contacts"
                GetProgIDClassNameForTab = "Contact"

            Case "RSoP"
                GetProgIDClassNameForTab = "RSoPReport"

            Case "Group Policy Objects"
                GetProgIDClassNameForTab = "GroupPolicyObject"

            Case "WMI Filters"
                GetProgIDClassNameForTab = "WMIFilter"
            Case "Password Settings Objects"
                GetProgIDClassNameForTab = "PasswordSettingsObject"
            Case "Starter GPOs"
                GetProgIDClassNameForTab = "StarterGPO"
            Case "Foreign Security Principals"
                GetProgIDClassNameForTab = "ForeignSecurityPrincipal"
            Case "Servers"
                GetProgIDClassNameForTab = "Server"

            Case "NTDS Site Settings"
                GetProgIDClassNameForTab = "NTDSSite"

            Case "NTDS Server Settings"
                GetProgIDClassNameForTab = "NTDSServer"

            Case "Licensing Site Settings"
                GetProgIDClassNameForTab = "LicensingSite"

            Case "Site Links"
                GetProgIDClassNameForTab = "SiteLink"

            Case "Site Link Bridges"
                GetProgIDClassNameForTab = "SiteLinkBridge"

            Case "Connections"
                GetProgIDClassNameForTab = "Connection"

            Case "Inter-Site Transports"
                GetProgIDClassNameForTab = "IntersiteTransport"
            Case "Security"
                GetProgIDClassNameForTab = "Security"
            Case Else
                GetProgIDClassNameForTab = ""
        End Select
    End Function
    '***************************************************************************
    '* Description : checks whether the input given by the property page (password,logon name)
    '*               is supported by the
    '*               Win 2K framework
    '*
    '* Arguments : strInputToCheck
    '*
    '* Return Type : Boolean
    '*
    '* Member of : Function in a Module
    '*
    '****************************************************************************
    Public Function IsValidInput(ByVal strInputToCheck As String) As Boolean
        'Specifies the location of Backslash in the string
        Dim nSearchPos As Short
        IsValidInput = False
        strInputToCheck = Trim(strInputToCheck)

        If Len(strInputToCheck) = 0 Then
            'IsValidInput is False
            Exit Function
        End If

        nSearchPos = InStr(strInputToCheck, "\")
        'If Backslash Occurs at the first position or there is no backslash
        'then the given string is not in ADAM format
        If ((nSearchPos = 0) Or (nSearchPos = 1) Or (nSearchPos = Len(strInputToCheck))) Then
            'IsValidInput is False
            Exit Function

        End If
        'If After first occurrence of backslash if there is another backslash then the string is not in ADAM format
        If InStr(nSearchPos + 1, strInputToCheck, "\") > 0 Then
            'IsValidInput is False
            Exit Function
        End If

        'The input string is in ADAM format
        IsValidInput = True

    End Function
    '***************************************************************************
    '* Description : To get the record count of given table
    '*
    '* Arguments : TableName,Database
    '*
    '* Return Type : long
    '*
    '* Member of : Function in a Module
    '*
    '****************************************************************************
    Public Function GetRecordCount(ByRef strTableName As String, ByRef strDatabase As String, Optional ByVal strCondition As String = "") As Long
        Dim adoresTableInfo As Object 'Connection
        Dim adoRecordset As Object 'Recordset

        On Error GoTo HandleErr

        Dim lngRecordCount As Long
        lngRecordCount = 0

        'Open the connection
        If (OpenConnection(adoresTableInfo, strDatabase) = True) Then

            adoRecordset = adoresTableInfo.Execute(("Select count(*) as Field1 from " & strTableName) _
                             & IIf(Len(strCondition) > 0, " Where " & strCondition, ""))

            If Not adoRecordset Is Nothing Then
                If adoRecordset.State Then
                    If (Not adoRecordset.EOF) Then
                        lngRecordCount = adoRecordset("Field1").Value
                    End If
                    'Close the recordset
                    CloseRecordset(adoRecordset, True)
                End If
            End If
            'Close the connection
            Call CloseConnection(adoresTableInfo)
        End If

ExitFunction:
        Dim recordCount As Long
        recordCount = lngRecordCount

        If Not adoresTableInfo Is Nothing Then
            CloseConnection(adoresTableInfo)
        End If

        If Not adoresTableInfo Is Nothing Then
            CloseRecordset(adoRecordset, True)
        End If

        Return recordCount

HandleErr:

        lngRecordCount = 0
        Resume ExitFunction
    End Function
    '********************************************************************************
    '* Description : To get the records with Source as the member server that is
    '*               being enumerated and report name being the current Report ID
    '*
    '* Arguments : strTableName = Name of the Table in which the records are searched for
    '*             strDatabase = Name of the Database where the Table exists
    '*             strHostName = Name of the Source
    '*             strReportID = Name of the Report
    '*
    '* Return Type : long
    '*
    '* Member of : Function in a Module
    '*
    '********************************************************************************
    Public Function GetADEnumErrorRecordCount(ByRef strTableName As String, ByRef strDatabase As String, ByRef strHostName As String, ByRef strReportID As String) As Long
        Dim lngRecordCount As Long

        lngRecordCount = GetRecordCount(strTableName, strDatabase, "[Src]=" & Quotes(strHostName) & " AND [ReportName] = " & Quotes(strReportID))

        Return lngRecordCount

    End Function
    '*********************************************************************************************
    '* Description : To get the records with Source as the member server that is
    '*               being enumerated and report name being any of the four ADEnum report
    '*               Error(s)
    '*
    '* Arguments : strTableName = Name of the Table in which the records are searched for
    '*             strDatabase = Name of the Database where the Table exists
    '*             strHostName = Name of the Source
    '*             strCurrentReportID = Name of the Report
    '*             Array of Report names
    '*
    '* Return Type : long
    '*
    '* Member of : Function in a Module
    '*
    '*********************************************************************************************
    Public Function GetADEnumErrorRecordCountEx(ByRef strTableName As String, ByRef strDatabase As String, ByRef strHostName As String, ByRef strCurrentReportID As String, ByRef strReportIDs() As String) As Long
        Dim intIndexCtr As Integer
        Dim lngADEnumErrorCount As Integer

        Dim tmpLngCount As Long

        Dim adoResTable As Object
        Dim adoRecordset As Object

        On Error GoTo HandleErr
        If IsNothing(strReportIDs) = False Then
            For intIndexCtr = LBound(strReportIDs) To UBound(strReportIDs)
                tmpLngCount = GetRecordCount(strTableName, strDatabase, "[Src]=" & Quotes(strHostName) & " AND [ReportName] = " & Quotes(strReportIDs(intIndexCtr)))
                lngADEnumErrorCount = lngADEnumErrorCount + tmpLngCount
            Next
            tmpLngCount = GetRecordCount(strTableName, strDatabase, "[Src]=" & Quotes(strHostName) & " AND [ReportName] = " & Quotes(strCurrentReportID))
            lngADEnumErrorCount = lngADEnumErrorCount + tmpLngCount
        End If

ExitFunction:
        GetADEnumErrorRecordCountEx = lngADEnumErrorCount
        Exit Function

HandleErr:
        Call StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "GetADEnumErrorRecordCountEx", "")
        lngADEnumErrorCount = 0
        Resume ExitFunction
    End Function
    '*********************************************************************************************
    '* Description : To get the records with Source as the member server that is
    '*               being enumerated and report name being the current Report ID and domain name
    '*
    '* Arguments : strTableName = Name of the Table in which the records are searched for
    '*             strDatabase = Name of the Database where the Table exists
    '*             strHostName = Name of the Source
    '*             strReportID = Name of the Report
    '*             strDomainName = Name of the Domain
    '*
    '* Return Type : long
    '*
    '* Member of : Function in a Module
    '*
    '*********************************************************************************************
    Public Function GetReportCollectionErrorRecordCount(ByRef strTableName As String, ByRef strDatabase As String, ByRef strHostName As String, ByRef strDomainName As String, ByRef strReportID As String) As Long
        Dim lngRecordCount As Long

        lngRecordCount = GetRecordCount(strTableName, strDatabase, "([Src]=" & Quotes(strHostName) & " OR [Src] = " & Quotes(Environ("COMPUTERNAME")) & " OR [Src] = " & Quotes(strDomainName) & " )" & " AND [ReportName] = " & Quotes(strReportID))
        Return lngRecordCount

    End Function
    '*********************************************************************************************
    '* Description : To get the records with Source as the member server that is
    '*               being enumerated and report name being any of the three Report Collections
    '*               Error(s)
    '*
    '* Arguments : strTableName = Name of the Table in which the records are searched for
    '*             strDatabase = Name of the Database where the Table exists
    '*             strHostName = Name of the Source
    '*             strCurrentReportID = Name of the Report
    '*             strDomainName = Name of the Domain
    '*             Array of Report names
    '*
    '* Return Type : long
    '*
    '* Member of : Function in a Module
    '*
    '*********************************************************************************************
    Public Function GetReportCollectionErrorRecordCountEx(ByRef strTableName As String, ByRef strDatabase As String, ByRef strHostName As String, ByRef strDomainName As String, ByRef strCurrentReportID As String, ByRef strReportIDs() As String) As Long
        Dim intIndexCtr As Integer
        Dim lngReportCollErrCount As Integer
        Dim tmpLngCount As Long

        Dim adoResTable As Object
        Dim adoRecordset As Object

        On Error GoTo HandleErr
        If IsNothing(strReportIDs) = False Then
            For intIndexCtr = LBound(strReportIDs) To UBound(strReportIDs)
                tmpLngCount = GetRecordCount(strTableName, strDatabase, "([Src]=" & Quotes(strHostName) & " OR [Src] = " & Quotes(Environ("COMPUTERNAME")) & " OR [Src] = " & Quotes(strDomainName) & " )" & " AND [ReportName] = " & Quotes(strReportIDs(intIndexCtr)))
                lngReportCollErrCount = lngReportCollErrCount + tmpLngCount
            Next
            tmpLngCount = GetRecordCount(strTableName, strDatabase, "([Src]=" & Quotes(strHostName) & " OR [Src] = " & Quotes(Environ("COMPUTERNAME")) & " OR [Src] = " & Quotes(strDomainName) & " )" & " AND [ReportName] = " & Quotes(strCurrentReportID))
            lngReportCollErrCount = lngReportCollErrCount + tmpLngCount
        End If

ExitFunction:
        GetReportCollectionErrorRecordCountEx = lngReportCollErrCount
        Exit Function

HandleErr:
        Call StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "GetReportCollectionErrorRecordCountEx", "")
        lngReportCollErrCount = 0
        Resume ExitFunction
    End Function

End Module
End Namespace
