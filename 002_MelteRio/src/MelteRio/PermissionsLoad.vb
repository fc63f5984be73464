' Holds connection settings for an Active Directory permissions load and works out which object
' types (User, Group, Computer, OrganizationalUnit, Contact) a permission can apply to. The types
' come from an extended right's appliesTo GUIDs, from a fixed table of property-set GUIDs, or from
' a schema class's possible superiors. Each builder joins the type names with commas and strips
' the trailing comma, giving False when nothing matched; exceptions are logged under this module's
' name. ExtendedRightAppliesTo feeds GetApplicableObjectTypesForExtendedRights, whose uppercase
' GUID checks depend on it uppercasing every value.
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory

Namespace MelteRio
Partial Public Class PermissionsLoad

#Region "Form Level Variables"

    ''' <summary>
    ''' Passed as the module argument to every WriteToLog call here, so log entries identify this
    ''' source.
    ''' </summary>
    Private Const ModuleName As String = "PermissionsLoad"
    ''' <summary>
    ''' Declared WithEvents so the Handles clause on objProcessingDlg_onReportCollectionCanceled can
    ''' bind to the controller's cancel event.
    ''' </summary>
    Private WithEvents objProcessingDlg As Global.ActiveDirectory.SimpleReportProgressController
    Private m_ReportName As String
    Private m_TotalCount As Integer = 0
    Private m_ProcessedCount As Integer = 0
    Private m_ConnectAsUserName As String
    Private m_DomainName As String
    Private m_ConnectAsPassword As String
    Private m_DCName As String 'DC Name
    Private m_DomainDN As String
    Private m_RootPath As String
    Private m_UseAlternateCredentials As Boolean
    Private m_ObjectsIncluded As String()
    Private m_IsInitialized As Boolean
    Private m_ProcessDetailInfo As ProcessDetailInfo = Nothing
    ''' <summary>
    ''' The condition 1=2 is never true, so this query yields the tblPermissions columns with no
    ''' rows.
    ''' </summary>
    Private m_SelectQuery As String = "Select * from [tblPermissions] where 1=2"
    ''' <summary>
    ''' Only written here by the cancel handler, which sets it to True when the progress controller
    ''' reports cancellation.
    ''' </summary>
    Private m_Cancelled As Boolean = False
    Private m_ObjectList As List(Of String) = Nothing
    Private m_BackgroundWorker As System.ComponentModel.BackgroundWorker
    Private m_AppPath As String
    Private m_AppInstallFolderPath As String
    ''' <summary>
    ''' Stays Nothing until LoadPropertySets runs; it then maps display name to property-set GUID.
    ''' </summary>
    Private m_PropertySets As Dictionary(Of String, String) = Nothing

#End Region


#Region " Public properties "

    Public Property AppInstallFolderPath() As String
        Get
            Return m_AppInstallFolderPath
        End Get
        Set(value As String)
            m_AppInstallFolderPath = value
        End Set
    End Property

    Public Property AppPath() As String
        Get
            Return m_AppPath
        End Get
        Set(value As String)
            m_AppPath = value
            ' Also writes the shared AdsConstants.gstrAppPath, so setting this property changes
            ' the value any other code reads from that global.
            ActiveDirectory.AdsConstants.gstrAppPath = value
        End Set
    End Property

    Public Property DCName() As String
        Get
            Return m_DCName
        End Get
        Set(value As String)
            m_DCName = value
        End Set
    End Property

    Public Property DomainName() As String
        Get
            Return m_DomainName
        End Get
        Set(value As String)
            m_DomainName = value
        End Set
    End Property

    Public Property ConnectAsUserName() As String
        Get
            Return m_ConnectAsUserName
        End Get
        Set(value As String)
            m_ConnectAsUserName = value
        End Set
    End Property

    Public Property ConnectAsPassword() As String
        Get
            Return m_ConnectAsPassword
        End Get
        Set(value As String)
            m_ConnectAsPassword = value
        End Set
    End Property

    Public Property ObjectsIncluded() As String()
        Get
            Return m_ObjectsIncluded
        End Get
        Set(value As String())
            m_ObjectsIncluded = value
        End Set
    End Property


#End Region


#Region " Private Methods "

    ''' <summary>
    ''' Delegates to SearchContainer with the label "General Permissions" and a fixed type code as a
    ''' string, returning its result. An empty or null DN skips the search and yields False, and an
    ''' exception is logged and also yields False.
    ''' </summary>
    Private Function GetBasicPermissions(ByVal strDN As String, ByRef objResult As Object, ByVal strFilter As String) As Boolean
        Try
            If Not String.IsNullOrEmpty(strDN) Then
                Dim blnResult As Boolean
                Dim intPermissionType As Integer = 312
                blnResult = SearchContainer(strDN, objResult, "General Permissions", CStr(intPermissionType), strFilter)
                Return blnResult
            End If
        Catch ex As Exception
            ActiveDirectory.AdHelper.WriteToLog(Err.Number, ex.Message, ModuleName, "GetBasicPermissions")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies every appliesTo value of the search result into lstAppliesTo as uppercase text and
    ''' returns True. When the attribute is absent, lstAppliesTo is left unchanged and the result is
    ''' False.
    ''' </summary>
    Private Function ExtendedRightAppliesTo(ByVal objSearchResult As SearchResult, ByRef lstAppliesTo As List(Of String)) As Boolean
        Dim lstValues As List(Of String) = Nothing
        Try
            Dim i As Short
            If objSearchResult.Properties.Contains("appliesTo") Then
                lstValues = New List(Of String)
                For i = 0 To CShort(objSearchResult.Properties("appliesTo").Count - 1)
                    ' Uppercasing lets the caller match values against the uppercase GUID literals
                    ' with a case-sensitive List.Contains.
                    lstValues.Add(objSearchResult.Properties("appliesTo")(i).ToString().ToUpper())
                Next
                ' The caller's list is replaced only once every value has been read, so an
                ' exception partway through leaves the caller's reference as it was.
                lstAppliesTo = lstValues
                lstValues = Nothing
                Return True
            End If
        Catch ex As Exception
            ActiveDirectory.AdHelper.WriteToLog(Err.Number, ex.Message, ModuleName, "ExtendedRightAppliesTo")
            Return False
        Finally
            lstValues = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks the uppercase appliesTo list for five fixed GUIDs and appends the matching type name
    ''' for each, in the order User, Group, Computer, OrganizationalUnit, Contact. A list with no
    ''' matches, or a null list, gives False and leaves strObjectTypes unchanged.
    ''' </summary>
    Private Function GetApplicableObjectTypesForExtendedRights(ByRef lstAppliesTo As List(Of String), ByRef strObjectTypes As String) As Boolean
        Dim sbTypes As New System.Text.StringBuilder()
        Try
            If lstAppliesTo IsNot Nothing Then
                If lstAppliesTo.Contains("BF967ABA-0DE6-11D0-A285-00AA003049E2") Then
                    sbTypes.Append("User,")
                End If
                If lstAppliesTo.Contains("BF967A9C-0DE6-11D0-A285-00AA003049E2") Then
                    sbTypes.Append("Group,")
                End If
                If lstAppliesTo.Contains("BF967A86-0DE6-11D0-A285-00AA003049E2") Then
                    sbTypes.Append("Computer,")
                End If
                If lstAppliesTo.Contains("BF967AA5-0DE6-11D0-A285-00AA003049E2") Then
                    sbTypes.Append("OrganizationalUnit,")
                End If
                If lstAppliesTo.Contains("5CB41ED0-0E4C-11D0-A286-00AA003049E2") Then
                    sbTypes.Append("Contact,")
                End If
            End If
            If sbTypes.Length > 0 Then
                ' Drops the trailing comma: matches for the User and Computer GUIDs build
                ' "User,Computer," and return "User,Computer".
                sbTypes.Remove(sbTypes.Length - 1, 1)
                strObjectTypes = sbTypes.ToString()
                sbTypes = Nothing
                Return True
            End If
            Return False
        Catch ex As Exception
            ActiveDirectory.AdHelper.WriteToLog(Err.Number, ex.Message, ModuleName, "GetApplicableObjectTypesForExtendedRights")
        Finally
            ' Runs on every path, so the caller's ByRef list is always Nothing after this call,
            ' even after a successful match.
            lstAppliesTo = Nothing
            sbTypes = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a fresh name-to-GUID table of fourteen property sets and replaces m_PropertySets with
    ''' it. Dictionary.Add throws on a repeated key, so every name here must stay unique.
    ''' </summary>
    Private Sub LoadPropertySets()
        Dim dicPropertySets As New Dictionary(Of String, String)
        dicPropertySets.Add("DNS Host Name Attributes", "72E39547-7B18-11D1-ADEF-00C04FD8D5CD")
        dicPropertySets.Add("Other Domain Parameters (for use by SAM)", "B8119FD0-04F6-4762-AB7A-4986C76B3F9A")
        dicPropertySets.Add("Domain Password & Lockout Policies", "C7407360-20BF-11D0-A768-00AA006E0529")
        dicPropertySets.Add("Phone and Mail Options", "E45795B2-9455-11D1-AEBD-0000F80367C1")
        dicPropertySets.Add("General Information", "59BA2F42-79A2-11D0-9020-00C04FC2D3CF")
        dicPropertySets.Add("Group Membership", "BC0AC240-79A9-11D0-9020-00C04FC2D4CF")
        dicPropertySets.Add("Personal Information", "77B5B886-944A-11D1-AEBD-0000F80367C1")
        dicPropertySets.Add("Private Information", "91E647DE-D96F-4B70-9557-D63FF4F3CCD8")
        dicPropertySets.Add("Public Information", "E48D0154-BCF8-11D1-8702-00C04FB96050")
        dicPropertySets.Add("Remote Access Information", "037088F8-0AE1-11D2-B422-00A0C968F939")
        dicPropertySets.Add("Terminal Server License Server", "5805BC62-BDC9-4428-A5E2-856A0F4C185E")
        dicPropertySets.Add("Account Restrictions", "4C164200-20C0-11D0-A768-00AA006E0529")
        dicPropertySets.Add("Logon Information", "5F202010-79A5-11D0-9020-00C04FC2D4CF")
        dicPropertySets.Add("Web Information", "E45795B3-9455-11D1-AEBD-0000F80367C1")
        m_PropertySets = dicPropertySets
        dicPropertySets = Nothing
    End Sub

    ''' <summary>
    ''' Maps a property-set GUID to the comma-separated object types it applies to. The GUIDs match
    ''' the values loaded in LoadPropertySets, compared case-sensitively as uppercase text. A null
    ''' or empty GUID gives Nothing, while an unlisted GUID gives String.Empty.
    ''' </summary>
    Private ReadOnly Property PropertySetAppliesTo(ByVal strGuid As String) As Object
        Get
            Dim objResult As Object
            If Not String.IsNullOrEmpty(strGuid) Then
                Select Case strGuid
                    Case "72E39547-7B18-11D1-ADEF-00C04FD8D5CD"
                        objResult = "Computer"
                    Case "B8119FD0-04F6-4762-AB7A-4986C76B3F9A"
                        objResult = String.Empty
                    Case "C7407360-20BF-11D0-A768-00AA006E0529"
                        objResult = String.Empty
                    Case "E45795B2-9455-11D1-AEBD-0000F80367C1"
                        objResult = "User,Group"
                    ' These six property sets all apply only to User.
                    Case "59BA2F42-79A2-11D0-9020-00C04FC2D3CF", "BC0AC240-79A9-11D0-9020-00C04FC2D4CF", "91E647DE-D96F-4B70-9557-D63FF4F3CCD8", "037088F8-0AE1-11D2-B422-00A0C968F939", "5805BC62-BDC9-4428-A5E2-856A0F4C185E", "5F202010-79A5-11D0-9020-00C04FC2D4CF"
                        objResult = "User"
                    Case "77B5B886-944A-11D1-AEBD-0000F80367C1"
                        objResult = "User,Computer,Contact"
                    Case "E48D0154-BCF8-11D1-8702-00C04FB96050", "4C164200-20C0-11D0-A768-00AA006E0529"
                        objResult = "User,Computer"
                    Case "E45795B3-9455-11D1-AEBD-0000F80367C1"
                        objResult = "User,Contact"
                    ' Any other GUID, like the two domain-policy sets above, gives an empty string
                    ' rather than Nothing, so callers can tell "no types" from "no GUID given".
                    Case Else
                        objResult = String.Empty
                End Select
            Else
                objResult = Nothing
            End If
            Return objResult
        End Get
    End Property

    ''' <summary>
    ''' Collects the names of the class's possible superiors and turns known names into type names.
    ''' A class whose Type is Type88, one with no superiors or one with no matching superior gives
    ''' False and leaves strObjectTypes unchanged. Any exception is logged and also gives False.
    ''' </summary>
    Private Function GetApplicableObjectTypesForSchemaClass(ByVal objSchemaClass As ActiveDirectorySchemaClass, ByRef strObjectTypes As String) As Boolean
        Dim colSuperiors As ActiveDirectorySchemaClassCollection = Nothing
        Dim lstSuperiors As New List(Of String)
        Dim sbTypes As New System.Text.StringBuilder()
        Try
            If objSchemaClass.Type <> SchemaClassType.Type88 Then
                colSuperiors = objSchemaClass.PossibleSuperiors
                If colSuperiors IsNot Nothing Then
                    For Each objSuperior As ActiveDirectorySchemaClass In colSuperiors
                        lstSuperiors.Add(objSuperior.Name)
                    Next
                    colSuperiors = Nothing
                    If lstSuperiors.Count > 0 Then
                        ' A "person" superior adds both Contact and User.
                        If lstSuperiors.Contains("person") Then
                            sbTypes.Append("Contact,")
                            sbTypes.Append("User,")
                        End If
                        ' The Contains check on the text built so far stops "user" from adding
                        ' User a second time after "person" already added it.
                        If lstSuperiors.Contains("user") AndAlso Not sbTypes.ToString().Contains("User") Then
                            sbTypes.Append("User,")
                        End If
                        If lstSuperiors.Contains("computer") Then
                            sbTypes.Append("Computer,")
                        End If
                        If lstSuperiors.Contains("organizationalUnit") Then
                            sbTypes.Append("OrganizationalUnit,")
                        End If
                        ' "container" counts as OrganizationalUnit, but only when
                        ' "organizationalUnit" has not already added it.
                        If lstSuperiors.Contains("container") AndAlso Not sbTypes.ToString().Contains("OrganizationalUnit") Then
                            sbTypes.Append("OrganizationalUnit,")
                        End If
                        lstSuperiors = Nothing
                        If sbTypes.Length <> 0 Then
                            ' Drops the trailing comma: superiors {person, user, container} build
                            ' "Contact,User,OrganizationalUnit," and return
                            ' "Contact,User,OrganizationalUnit".
                            sbTypes.Remove(sbTypes.Length - 1, 1)
                            strObjectTypes = sbTypes.ToString()
                            sbTypes = Nothing
                            Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ActiveDirectory.AdHelper.WriteToLog(Err.Number, ex.Message, ModuleName, "GetApplicableObjectTypesForSchemaClass")
            Return False
        Finally
            lstSuperiors = Nothing
            colSuperiors = Nothing
            sbTypes = Nothing
        End Try
    End Function

#End Region


#Region " Event Handling "

    ''' <summary>
    ''' Sets the cancelled flag when the progress controller raises its cancel event.
    ''' </summary>
    Private Sub objProcessingDlg_onReportCollectionCanceled() Handles objProcessingDlg.onReportCollectionCanceled
        m_Cancelled = True
    End Sub

#End Region

End Class
End Namespace
