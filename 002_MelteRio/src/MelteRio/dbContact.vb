' Fills the tblADEnum table with directory objects for a contact report, maps quick-report IDs to
' LDAP filters, binds to a domain controller and holds per-account access data.
' EnumerateDirectoryTree reads _quickReport, may split an OU GUID off it and runs either one
' subtree search or one search per custom attribute. It reports success only when rows exist for
' the target host and class. DirectoryBinder checks the DC name and then fills a caller-supplied
' reference with a DirectoryEntry or a DirectoryContext. A cancel event from the processing dialog
' sets _isCancelled.
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports EVRENOManager60.Support.Common
Imports ActiveDirectory


Namespace MelteRio
Partial Public Class Contact

#Region "Contact Report Settings"

#End Region

#Region "Cancel Request From Progress Dialog"
#End Region

#Region "Directory Objects Enumeration"
    Private Function EnumerateDirectoryTree() As Boolean
        Try
            Dim strFilter As String = ""
            Dim strOuName As String = String.Empty
            Dim strOuContainer As String = String.Empty
            Dim strType As String = String.Empty
            Dim strOUGUID As String = Nothing

            objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")

            ' An ID such as "QCustom-abc" is split on the hyphen, so _quickReport becomes
            ' "QCustom" and "abc" is kept as the OU GUID for the custom query lookup. Only the
            ' first two parts are used, and _quickReport stays overwritten for later calls.
            If _quickReport.Contains("-") Then
                Dim sp As String() = _quickReport.Split(CChar("-"))
                _quickReport = sp(0)
                strOUGUID = sp(1)
            End If

            ' Custom queries run one enumeration per attribute name read from the database. The
            ' container string takes the argument position that the LDAP filter takes in the
            ' quick-report branch.
            If _quickReport = "QCustom" Then

                Dim strAttributeName As String() = Nothing
                Dim arrIsFlaggedAttributes As String() = Nothing
                Dim i As Integer

                '_____________________________________
                'get the custom query details from tblCustomQueries table in local DB. 
                DirectoryUtilities.GetCustomQueryDetailsFromDB(strOUGUID, _reportName, strOuContainer, strAttributeName,
                                            arrIsFlaggedAttributes, AppInstallFolderPath)
                strFilter = strOuContainer

                '''  set searchscope
                If Not strAttributeName Is Nothing Then
                    For i = 0 To strAttributeName.Length - 1

                        ' The flag picks the search scope: True gives 1 (SearchScope.OneLevel) and
                        ' False gives 2 (SearchScope.Subtree). Both arrays are indexed by i, so
                        ' the flag array must be at least as long as the attribute array.
                        If CBool(arrIsFlaggedAttributes(i)) = True Then
                            strType = CStr(1)
                        Else
                            strType = CStr(2)
                        End If

                        DirectoryUtilities.EnumerateDirectoryStructure(strAttributeName(i), _hostName, _domainName, _connectAsUser,
                                 _password, _className, strOuContainer, CType(CInt(strType), SearchScope), _adEnumerationDbName, _quickReport)
                    Next
                End If
            Else
                strFilter = GetLDAPFilterString(_quickReport)

                ' Before a quick-report run, rows in tblADEnum for this class name are deleted, so
                ' the count below reflects only this run. The custom branch does not clear them.
                DirectoryUtilities.DeleteTableRows("tblADEnum", DirectoryUtilities.CurrentPath(_adEnumerationDbName), "[ClassName]=" + DirectoryUtilities.Quotes(_className))

                DirectoryUtilities.EnumerateDirectoryStructure("", _hostName, _domainName, _connectAsUser, _password, _className,
                    strFilter, SearchScope.Subtree, _adEnumerationDbName, _quickReport)
            End If

            ' The result depends on the stored rows, filtered by _targetHostName and _className,
            ' rather than on any value returned by the enumeration calls. Zero rows gives False.
            If DirectoryUtilities.GetRecordCount("tblADEnum", _adEnumerationDbName, "[HostName] = " + DirectoryUtilities.Quotes(_targetHostName) + " and [ClassName] = " + DirectoryUtilities.Quotes(_className)) = 0 Then
                Return False
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "LDAP Filters"
    ''' <summary>
    ''' Each of the five IDs selects contact objects of category person that have, or lack, a
    ''' manager, directReports or memberOf value. Any other ID, "QCustom" included, gives an empty
    ''' string. The ByRef argument is only read.
    ''' </summary>
    Public Function GetLDAPFilterString(ByRef strReportID As String) As String
        If strReportID = "QCONReport001" Then   'Immediate Reports
            Return "(&(objectclass=contact)(objectcategory=person)(manager=*))"
        ElseIf strReportID = "QCONReport002" Then
            Return "(&(objectclass=contact)(objectcategory=person)(!(manager=*)))"
        ElseIf strReportID = "QCONReport003" Then
            Return "(&(objectclass=contact)(objectcategory=person)(directReports=*))"
        ElseIf strReportID = "QCONReport004" Then
            Return "(&(objectclass=contact)(objectcategory=person)(memberOf=*))"
        ElseIf strReportID = "QCONReport005" Then
            Return "(&(objectclass=contact)(objectcategory=person)(!(memberOf=*)))"
        End If
        Return String.Empty
    End Function
#End Region

#Region "Report Cancelation Events"
    ''' <summary>
    ''' Raised by the processing dialog when collection is cancelled. It only records the request
    ''' for code that checks _isCancelled.
    ''' </summary>
    Private Sub RequestStop() Handles objProcessingDlg.onReportCollectionCanceled
        _isCancelled = True
    End Sub
#End Region

End Class
End Namespace

Namespace DirectoryBinding
''' <summary>
''' The bound object reaches the caller through the ByRef Object parameter, which VB copies into the
''' typed ByRef parameter of the chosen Bind overload and back after the call.
''' </summary>
Friend Class DirectoryBinder
    Implements IDirectoryBinder

#Region "Constructors"
    ''' <summary>
    ''' passing object reference as reference parameter
    ''' </summary>
    Public Sub New(ByVal strDCName As String, ByVal strUserName As String, ByVal strPassWord As String,
                   ByVal strObjectClass As String, BindType As DirectoryBindEnum, ByRef ObjBindingObject As Object)
        ' A null or empty DC name throws before any binding. A BindType outside the two cases
        ' leaves the caller's object unchanged.
        If CheckDCName(strDCName) Then
            Select Case BindType
                Case DirectoryBindEnum.DirectoryServices
                    Bind(strDCName, strUserName, strPassWord, ObjBindingObject)
                Case DirectoryBindEnum.Context
                    Bind(strDCName, strUserName, strPassWord, DirectoryContextType.DirectoryServer, ObjBindingObject)
            End Select
        End If
    End Sub
#End Region

#Region "Methods for ADSBridge Manager classes"
    ''' <summary>
    ''' binding manager method which binds to the corresponding DC using given credential and fills in the manager class's Reference context
    ''' </summary>
    Private Sub Bind(ByVal strDCName As String, ByVal strUserName As String, ByVal strPassWord As String, ByRef ctxType As DirectoryContextType, ByRef objCtx As DirectoryContext) Implements IDirectoryBinder.Bind
        DirectoryUtilities.OpenContext(ctxType, strDCName, strUserName, strPassWord, objCtx)
    End Sub

    ''' <summary>
    ''' binding manager method which binds to the corresponding DC using given credential and fills in the manager class's Reference context
    ''' </summary>
    Private Sub Bind(ByVal strDCName As String, ByVal strUserName As String, ByVal strPassWord As String, ByRef objDentry As DirectoryEntry) Implements IDirectoryBinder.Bind
        Dim strDefaultNC As String = String.Empty
        Dim strErrMsg As Object = Nothing
        ' If the default naming context cannot be read, the method returns without assigning
        ' objDentry, so the caller keeps its previous reference. The error message is discarded.
        If Not DirectoryFunctions.GetDefaultNamingContext(strDCName, strUserName, strPassWord, strDefaultNC, strErrMsg) Then
            Exit Sub
        End If
        ' The entry is opened on the default naming context with secure authentication and the
        ' same credentials used to read it.
        DirectoryUtilities.OpenDirectoryEntryObject(strDefaultNC, strUserName, strPassWord, AuthenticationTypes.Secure, objDentry)
    End Sub

    ''' <summary>
    ''' to check if url is empty or null
    ''' </summary>
    Private Function CheckDCName(ByVal url As String) As Boolean
        ' Returns True or throws, never False.
        If String.IsNullOrEmpty(url) Then
            Throw New ArgumentNullException("DC Name", "DC Name cannot be null")
        End If
        Return True
    End Function

#End Region

End Class
End Namespace

Namespace ActiveDirectory
''' <summary>
''' Adds an account name, SID, ACE type and an integer cumulative access mask to the members
''' inherited from MelteRio.AccountsDetails.
''' </summary>
Friend Class AccountAccessEntry
    Inherits MelteRio.AccountsDetails

#Region "Properties"
    Private _strAccountName As String
    Public Property AccountName() As String
        Get
            Return _strAccountName
        End Get
        Set(value As String)
            _strAccountName = value
        End Set
    End Property
    Private _dblCumulativeAccessMaskValue As Integer

    Public Property CumulativeAccessMaskValue() As Integer
        Get
            Return _dblCumulativeAccessMaskValue
        End Get
        Set(value As Integer)
            _dblCumulativeAccessMaskValue = value
        End Set
    End Property

    Private _strAccountSID As String
    Public Property AccountSID() As String
        Get
            Return _strAccountSID
        End Get
        Set(value As String)
            _strAccountSID = value
        End Set
    End Property

    Private _strACEType As String
    Public Property ACEType() As String
        Get
            Return Me._strACEType
        End Get
        Set(value As String)
            Me._strACEType = value
        End Set
    End Property

    ''' <summary>
    ''' Created empty with each instance, so callers can add task names without a null check.
    ''' </summary>
    Public DelegatedTasks As New List(Of String)
#End Region

End Class
End Namespace
