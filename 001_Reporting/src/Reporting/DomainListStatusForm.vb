' Shows a small status window that carries out one domain-related job when it first becomes
' active, then closes itself. Before the form is shown, the caller hands it a DomainSelectionInfo
' through the write-only property. The Activated handler reads ActionToPerform and dispatches to
' one of these jobs: collecting the domain list, enumerating domain controllers, validating a DC
' (optionally after resolving its NetBIOS names), or registering a connection context. Results go
' back through that same object (DomainName, Account, IsDomainSelectionValid, ConnectionObjectID)
' and through rows in the tblError and tblDCList tables of the EVRENOMain.lst store.
' SetDescription updates the status label between steps so progress stays visible while blocking
' calls run on the UI thread.
Option Strict Off
Option Explicit On
Namespace Reporting
Friend Class DomainListStatusForm

    ''' <summary>
    ''' The Load handler applies SWIDTH and SHEIGHT crosswise, so the form ends up 328 wide and 53
    ''' high.
    ''' </summary>
    Private Const SWIDTH As Short = 53
    Private Const SHEIGHT As Short = 328

    ''' <summary>
    ''' Must be set before the form is shown, because the Activated handler reads ActionToPerform
    ''' from it right away. The form keeps this reference, so the caller sees every result written
    ''' into the object.
    ''' </summary>
    Public WriteOnly Property DomainSelectionObject() As Object
        Set(ByVal Value As Object)
            madtDomainSelectionParameters = CType(Value, DomainSelectionInfo)
        End Set
    End Property

    '******************************************************************************************************
    'Following variables/functions are related to Domain Selection Options
    '******************************************************************************************************

    Private madtDomainSelectionParameters As DomainSelectionInfo

    Private Const mcstrCollectingDomainListText As String = "Collecting domain list. Please wait..."
    Private Const mcstrGetConnectionInfoText As String = "Collecting connection info. Please wait..."
    Private Const mcstrEnumeratingDCsText As String = "Enumerating domain controllers. Please wait..."

    ''' <summary>
    ''' Guards against repeated work, because Activated fires again whenever the form regains focus,
    ''' for example after one of its own message boxes is dismissed.
    ''' </summary>
    Private mblnIsFormActivated As Boolean

    ''' <summary>
    ''' Runs the requested action at most once per load, then closes the form. Each branch reports
    ''' failures through message boxes or tblError, and reports success through fields of
    ''' madtDomainSelectionParameters.
    ''' </summary>
    Private Sub frmDomainListStatus_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated

        Dim strDomainName As String
        Dim strComputerName As String
        Dim strNetBIOSComputerName As String
        Dim strNetBIOSDomainName As String
        Dim strErrorMessage As String
        Dim enmActionToPerform As DomainSelectionInfo.DomainSelectionAction
        strNetBIOSComputerName = ""
        strNetBIOSDomainName = ""
        strErrorMessage = ""
        With Me
            enmActionToPerform = madtDomainSelectionParameters.ActionToPerform
            ' The guard comes after ActionToPerform is read but before any work, so later
            ' activations only re-read the action and exit.
            If mblnIsFormActivated Then Exit Sub
            mblnIsFormActivated = True
            ' Paints the form before the blocking work starts, so the window is not blank while it
            ' waits.
            .Refresh()

            If enmActionToPerform = DomainSelectionInfo.DomainSelectionAction.ActionTypeCollectDomainList Then
                CollectDomainList()

            ElseIf enmActionToPerform = DomainSelectionInfo.DomainSelectionAction.ActionTypeCollectDCList Then
                strDomainName = madtDomainSelectionParameters.DomainName
                CollectDCList(strDomainName)

                'Following case may happen while ValidateDomainController functionality executed
            ElseIf enmActionToPerform = DomainSelectionInfo.DomainSelectionAction.ActionTypeValidateDC Then
                'Set IsDomainSelectionValid flag to False
                madtDomainSelectionParameters.IsDomainSelectionValid = False
                ValidateDomain()

                'Following case may happen while ValidateAndConnMGRDomainController functionality executed
            ElseIf enmActionToPerform = DomainSelectionInfo.DomainSelectionAction.ActionTypeValidateAndInitConnMGRForDC Then

                'Set IsDomainSelectionValid flag to False
                madtDomainSelectionParameters.IsDomainSelectionValid = False
                ValidateDomain()

                ' Connection info is registered only for a DC that passed validation; otherwise
                ' ConnectionObjectID is left untouched.
                If madtDomainSelectionParameters.IsDomainSelectionValid Then
                    SetDefaultConnMgrUserContextForDomain()
                End If

                'Following case may happen while ValidateAndConnMGRDomainController functionality executed
            ElseIf enmActionToPerform = DomainSelectionInfo.DomainSelectionAction.ActionTypeGetNETBIOSNameAndValidateDC Or _
                madtDomainSelectionParameters.ActionToPerform = DomainSelectionInfo.DomainSelectionAction.ActionTypeGetNETBIOSNameValidateAndInitConnMGRForDC Then

                'Following code of line should always be executed just before obtaining netbios nam.
                'Displaying Please Wait message
                SetDescription("Contacting " & madtDomainSelectionParameters.DCName & ". Please wait...")
                ' Cleared before the NetBIOS lookup so that each early exit below, whether a
                ' failed lookup or a blank domain name, leaves the selection marked invalid.
                madtDomainSelectionParameters.IsDomainSelectionValid = False

                'Get the domain and computer name
                If ReportFunctions.GetNETBIOSComputerNameAndDomainName(EVRENOManager60.Support.Common.CurrentPath("EVRENOMain.lst"), madtDomainSelectionParameters.DCName, madtDomainSelectionParameters.UserName, madtDomainSelectionParameters.AuthInfo, strNetBIOSComputerName, strNetBIOSDomainName) Then

                    'Check if computer is a part of domain
                    If String.IsNullOrEmpty(Trim(strNetBIOSDomainName)) Then
                        ' The status window is hidden before the message box so it does not stay
                        ' on screen behind it; the form still closes at the end of the handler.
                        Me.Hide()
                        Me.Refresh()
                        MsgBox("Unable to retrieve the domain name to which the computer belongs.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "EVRENO")
                    Else

                        'Update DomainName in dataset
                        madtDomainSelectionParameters.DomainName = strNetBIOSDomainName

                        'Getting account info
                        strComputerName = madtDomainSelectionParameters.UserName
                        ' For a specified-user connection, Account is overwritten with the
                        ' UserName value. strNetBIOSDomainName is already known to be non-blank in
                        ' this branch, so the inner test always passes.
                        If madtDomainSelectionParameters.ConnectionOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionSpecifiedUser Then
                            If Not String.IsNullOrEmpty(strNetBIOSDomainName) Then
                                strDomainName = strComputerName
                                madtDomainSelectionParameters.Account = strDomainName
                            End If
                        End If
                        ' ValidateDomain reads DomainName from the shared object, so it must run
                        ' after the NetBIOS domain name is stored above.
                        ValidateDomain()
                        ' Only the combined action continues to connection registration; the plain
                        ' lookup-and-validate action stops after validation.
                        If madtDomainSelectionParameters.ActionToPerform = DomainSelectionInfo.DomainSelectionAction.ActionTypeGetNETBIOSNameValidateAndInitConnMGRForDC Then
                            If madtDomainSelectionParameters.IsDomainSelectionValid Then
                                SetDefaultConnMgrUserContextForDomain()
                            End If
                        End If

                    End If
                Else
                    ' The lookup failed. ShowErrorMessage is handed strErrorMessage, whose text is
                    ' then shown over MainForm, and tblError is emptied so the next operation
                    ' starts without stale rows.
                    ShowErrorMessage("The following error occurred connecting to " & madtDomainSelectionParameters.DCName & ":", EVRENOManager60.Support.Common.CurrentPath("EVRENOMain.lst"), strErrorMessage)
                    System.Windows.Forms.MessageBox.Show(My.Forms.MainForm, strErrorMessage, "EVRENO", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                    Zap("tblError", EVRENOManager60.Support.Common.CurrentPath("EVRENOMain.lst"), "")
                End If

            End If
            ' Closing ends the status display; the caller reads the outcome from the shared
            ' DomainSelectionInfo.
            Call Me.Close()
        End With
    End Sub

    ''' <summary>
    ''' Resets the run-once flag so a freshly loaded instance performs its action on its first
    ''' activation.
    ''' </summary>
    Private Sub frmDomainListStatus_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        mblnIsFormActivated = False
        'Set the original width and height of the form
        Me.Width = SHEIGHT
        Me.Height = SWIDTH
    End Sub

    'Sub is used to printout description wehn collecting domain list or domain controllers
    Public Sub SetDescription(ByRef strDescription As String)
        With Me
            .lblStatus.Text = strDescription
            .Refresh()
            System.Windows.Forms.Application.DoEvents()
        End With
    End Sub

    'Collecting domain list
    Private Sub CollectDomainList()
        ' tblError serves as the error channel: it is cleared, GetAllDomains runs, and any rows
        ' left afterwards count as failures. A count of 0 means success and nothing is shown; any
        ' other count shows the error text and clears the table again.
        Dim lngRecordCount As Long
        Dim strErrorMessage As String
        strErrorMessage = ""

        SetDescription(mcstrCollectingDomainListText)
        Zap("tblError", EVRENOManager60.Support.Common.CurrentPath("EVRENOMain.lst"), "")

        Call GetAllDomains()

        lngRecordCount = GetRecordCount("tblError", EVRENOManager60.Support.Common.CurrentPath("EVRENOMain.lst"), "")
        If lngRecordCount <> 0 Then
            ShowErrorMessage("The following error occurred collecting the domain list:", EVRENOManager60.Support.Common.CurrentPath("EVRENOMain.lst"), strErrorMessage)
            System.Windows.Forms.MessageBox.Show(My.Forms.MainForm, strErrorMessage, "EVRENO", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1)
            Zap("tblError", EVRENOManager60.Support.Common.CurrentPath("EVRENOMain.lst"), "")
        End If
    End Sub

    ''' <summary>
    ''' Follows the same tblError pattern as CollectDomainList. Only this domain's rows are deleted
    ''' from tblDCList before re-enumerating, so cached controllers for other domains stay. For
    ''' example, refreshing SALES removes rows whose [Domain Name] matches SALES and keeps rows for
    ''' HR.
    ''' </summary>
    Private Sub CollectDCList(ByVal strDomainName As String)

        Dim lngRecordCount As Long
        Dim strErrorMessage As String
        strErrorMessage = ""

        SetDescription(mcstrEnumeratingDCsText)
        Zap("tblDCList", EVRENOManager60.Support.Common.CurrentPath("EVRENOMain.lst"), "[Domain Name] = " & Quotes(strDomainName))
        Zap("tblError", EVRENOManager60.Support.Common.CurrentPath("EVRENOMain.lst"), "")

        GetAllDomainControllersInDomain(strDomainName)

        lngRecordCount = GetRecordCount("tblError", EVRENOManager60.Support.Common.CurrentPath("EVRENOMain.lst"), "")
        If lngRecordCount <> 0 Then
            ShowErrorMessage("The following error occurred enumerating domain controllers in " & Quotes(strDomainName) & " domain:", EVRENOManager60.Support.Common.CurrentPath("EVRENOMain.lst"), strErrorMessage)
            System.Windows.Forms.MessageBox.Show(My.Forms.MainForm, strErrorMessage, "EVRENO", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1)
            Zap("tblError", EVRENOManager60.Support.Common.CurrentPath("EVRENOMain.lst"), "")
        End If

    End Sub


    ''' <summary>
    ''' Checks that the chosen DC can be opened with the stored account, credentials and moniker
    ''' type, then enforces any domain lock. IsDomainSelectionValid ends True only when the open
    ''' succeeds and one of three holds: CanChangeDomain is True, SelectedDomainName or
    ''' SelectedHostName is blank, or the domains match ignoring case ("Corp" against "CORP"
    ''' passes). Any runtime error jumps to ErrHandler.
    ''' </summary>
    Private Sub ValidateDomain()
        On Error GoTo ErrHandler

        Dim enmMonitorType As ReportConstants.MonikerType2
        Dim strDCName As String, strDomainName As String, strAccount As String
        Dim strAuthInfo As String, strErrorMessage As String
        strErrorMessage = ""

        Dim objDirectoryObject As Object
        objDirectoryObject = Nothing
        With madtDomainSelectionParameters
            If Not madtDomainSelectionParameters Is Nothing Then
                .IsDomainSelectionValid = False

                'Retrieve DCname, DomainName and monikertype from dataset
                strDCName = madtDomainSelectionParameters.DCName
                strDomainName = madtDomainSelectionParameters.DomainName
                strAccount = madtDomainSelectionParameters.Account
                strAuthInfo = madtDomainSelectionParameters.AuthInfo
                enmMonitorType = madtDomainSelectionParameters.MonikerType


                SetDescription("Contacting and validating DC " & Quotes(strDCName) & ". Please wait...")
                'Retrieving info from the DC for the selected domain
                If Not ADsOpenObject(strDomainName, strDCName, strAccount, strAuthInfo, enmMonitorType, False, True, objDirectoryObject) Then
                    If Not IsNothing(objDirectoryObject) Then
                        ' Only LDAP and GC failures are reported to the user; for any other
                        ' moniker type, the only sign of failure is the flag staying False.
                        If enmMonitorType = ReportConstants.MonikerType2.MonikerTypeLDAP Then
                            MsgBox("The following error occurred connecting to " & Quotes(strDCName) & ":" & vbNewLine & objDirectoryObject(1), MsgBoxStyle.Exclamation, "EVRENO")
                        ElseIf enmMonitorType = ReportConstants.MonikerType2.MonikerTypeGC Then
                            strErrorMessage = "The following error occurred connecting to " & Quotes(strDCName) & ":" & vbNewLine & objDirectoryObject(1)
                            If objDirectoryObject(0) = 429 Then 'This DC does not hold the GC 
                                strErrorMessage = strErrorMessage + vbNewLine + vbNewLine + "Please specify a domain controller that holds the Global Catalog."
                            End If
                            MsgBox(strErrorMessage, MsgBoxStyle.Exclamation, "EVRENO")
                        End If
                        objDirectoryObject = Nothing

                    End If
                Else
                    ' The domain lock applies only when CanChangeDomain is False and both a
                    ' selected domain and a selected host are recorded.
                    If madtDomainSelectionParameters.CanChangeDomain = False Then
                        If Not String.IsNullOrEmpty(Trim(madtDomainSelectionParameters.SelectedDomainName)) And Not String.IsNullOrEmpty(Trim(madtDomainSelectionParameters.SelectedHostName)) Then
                            Dim strSelectedDomainName As String = madtDomainSelectionParameters.SelectedDomainName

                            If LCase(strDomainName) <> LCase(strSelectedDomainName) Then
                                ' AlertType chooses only the wording of the rejection; every
                                ' branch leaves the selection invalid. The form is hidden first so
                                ' the message is not covered.
                                Me.Hide()
                                Me.Refresh()
                                If madtDomainSelectionParameters.AlertType = DomainSelectionInfo.AlertKind.AlertTypeContainerSelectionDomainImmutable Then
                                    System.Windows.Forms.MessageBox.Show(My.Forms.MainForm, "In order to browse for containers you can select a domain controller from " & Quotes(strSelectedDomainName) & " domain only because specific containers in the domain had already been selected." & Chr(13) + Chr(10) & "To select a domain controller from a different domain remove the containers selected.", "EVRENO", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                                ElseIf madtDomainSelectionParameters.AlertType = DomainSelectionInfo.AlertKind.AlertTypeReportTargetDomainImmutable Then
                                    System.Windows.Forms.MessageBox.Show(My.Forms.MainForm, "The report can be generated against " & Quotes(strSelectedDomainName) & " domain only.", "EVRENO", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                                ElseIf madtDomainSelectionParameters.AlertType = DomainSelectionInfo.AlertKind.AlertTypeReportInUseDomainImmutable Then
                                    System.Windows.Forms.MessageBox.Show(My.Forms.MainForm, "You can select a domain controller from " & Quotes(strSelectedDomainName) & " domain only because the report is currently in use. " & Chr(13) + Chr(10) & "Please close the report window and try again.", "EVRENO", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                                Else
                                    System.Windows.Forms.MessageBox.Show(My.Forms.MainForm, "For generating the report, you can select a domain controller from " & Quotes(strSelectedDomainName) & " domain only.", "EVRENO", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                                End If
                            Else
                                madtDomainSelectionParameters.IsDomainSelectionValid = True
                            End If
                        Else
                            madtDomainSelectionParameters.IsDomainSelectionValid = True
                        End If
                    Else
                        madtDomainSelectionParameters.IsDomainSelectionValid = True
                    End If

                End If
            End If
        End With

        Exit Sub

ErrHandler:
        ' The error is logged without any message to the user, and IsDomainSelectionValid keeps
        ' the False set at the start.
        WriteToLog(Err.Number, Err.Description, "frmDomainListStatus", "ValidateDomain", "")
    End Sub

    ''' <summary>
    ''' Records the default user context for the domain in the EVRENOMain.lst store. It then
    ''' registers the domain, DC, user, credentials and connection options with the shared
    ''' ReportConstants.gobjConnectionMGR, and keeps the returned identifier in ConnectionObjectID
    ''' for later use.
    ''' </summary>
    Private Sub SetDefaultConnMgrUserContextForDomain()
        Dim strConnectionObjectID As String
        strConnectionObjectID = String.Empty

        If Not madtDomainSelectionParameters Is Nothing Then
            Call SetDescription(mcstrGetConnectionInfoText)
            'Update UserContext's information table with user credentials
            Call SetDefConnMgrUserContextForDomain(madtDomainSelectionParameters.DomainName, EVRENOManager60.Support.Common.CurrentPath("EVRENOMain.lst"))
            strConnectionObjectID = AddUserContextInfoOfDomainToConnMGR(ReportConstants.gobjConnectionMGR, madtDomainSelectionParameters.DomainName, madtDomainSelectionParameters.DCName, madtDomainSelectionParameters.UserName, madtDomainSelectionParameters.AuthInfo, madtDomainSelectionParameters.ConnectionOption, madtDomainSelectionParameters.DCInputOption)
        End If

        madtDomainSelectionParameters.ConnectionObjectID = strConnectionObjectID
    End Sub
End Class
End Namespace
