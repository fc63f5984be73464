Imports System.DirectoryServices
Imports EVRENOManager60.Support

Namespace ActiveDirectory

    ''' <summary>Checking the various account conditions for computer object</summary>
    ''' <remarks></remarks>
    Friend Class AccountStatusChecker
        Implements System.IDisposable, DirectoryConstants.IAccountStatus

        ''' <summary>
        ''' Class-level note. This wraps one directory object and answers whether it is expired,
        ''' disabled or inactive. Failures while reading attributes are collected in an error bag
        ''' instead of being thrown.
        ''' </summary>
        Private Const strModuleName As String = "EVRENODataCom-ADObjectStatus"

        Private _objectAdsPath As String
        Private _objectUserName As String
        Private _objectPassword As String
        Private _strObjectSID As String
        Private _strcurrentDCName As String
        ''' <summary>
        ''' Opened in the constructor. GetAccountStatus disposes it once a status is computed, and
        ''' Dispose disposes it again if it is still referenced.
        ''' </summary>
        Private _ObjectDirectoryEntry As System.DirectoryServices.DirectoryEntry
        ''' <summary>
        ''' Set only when the entry opens. If OpenDirectoryEntryObject returns False, this stays
        ''' False and _strADObjectClass stays Nothing, so GetAccountStatus reports AccessDenied
        ''' rather than UnKnown.
        ''' </summary>
        Private _blnGetADObjectFailed As Boolean = False
        Private _strADObjectClass As String
        Private _blnUseLookUp As Boolean = False
        ''' <summary>
        ''' Created on the first recorded error. Nothing means no error, which is what
        ''' IsExceptionOccured tests.
        ''' </summary>
        Private _objectStatusErrorBag As Dictionary(Of String, String)
        ''' <summary>
        ''' If never set, this is DateTime.MinValue. No date is earlier than that, so only a 1601
        ''' lastLogon counts as inactive.
        ''' </summary>
        Private _InactiveThresholdDate As DateTime
        Private disposedValue As Boolean

        ''' <summary>
        ''' Read by IsAccountInActive as the list of domain controllers to query for lastLogon. It
        ''' is never assigned inside this class.
        ''' </summary>
        Public _arrDCList() As String

        ''' <summary>Constructor helps to Bind the user object or Computer object</summary>
        ''' <param name="AdsPath">acceptssthe AdsPath of the object</param>
        ''' <param name="UserName">acceptss username to bind</param>
        ''' <param name="Password">acceptss password</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal AdsPath As String, ByVal UserName As String, ByVal Password As String, ByVal UseLookUp As Boolean, Optional ByVal SID As String = Nothing, Optional ByVal DCName As String = Nothing)
            ' An empty string is rejected the same way as Nothing. The failure is logged before
            ' the exception is thrown.
            If Not String.IsNullOrEmpty(AdsPath) Then
                _objectAdsPath = AdsPath
                _objectUserName = UserName
                _objectPassword = Password
                _blnUseLookUp = UseLookUp
                ' SID and DC name are kept only in lookup mode, where IsAccountUnknown resolves
                ' the account by SID instead of binding the entry.
                If UseLookUp = True Then
                    _strObjectSID = SID
                    _strcurrentDCName = DCName
                End If
                ' Binds with Secure authentication. If the bind fails, no further state is set.
                If DirectoryUtilities.OpenDirectoryEntryObject(AdsPath, UserName, Password, System.DirectoryServices.AuthenticationTypes.Secure, _ObjectDirectoryEntry) = True Then
                    ' Must run after the fields above are assigned, because IsAccountUnknown reads
                    ' _blnUseLookUp and _strObjectSID.
                    _blnGetADObjectFailed = IsAccountUnknown()
                    If _blnGetADObjectFailed = False Then _strADObjectClass = _ObjectDirectoryEntry.SchemaClassName
                End If
            Else
                DirectoryUtilities.WriteToLog(0, "AdsPath should not be null", strModuleName, "New")
                Throw New System.ArgumentNullException("AdsPath should not be null")
            End If
        End Sub

        ''' <summary>
        ''' Turns a status mask into text. UnKnown and AccessDenied are matched by equality, so they
        ''' stand alone. Otherwise there is one entry per set flag, in the order Expired, Disabled,
        ''' Inactive, joined by ConvertToCSV. Example: an Inactive-only mask with a never-used
        ''' account gives "Inactive(Last Logon= Never)".
        ''' </summary>
        Friend Function BuildStatusText(ByVal lngMaskedAccountStatus As Integer, ByVal InactiveLastLogOn As Date) As String
            Dim colAccountStatus As New System.Collections.Generic.List(Of String)
            'accumulated string
            Dim strAccountStatus As String
            Dim LastlogonString As String
            Dim strLastlogon As String
            Try
                'if accountstatus is unknown
                If lngMaskedAccountStatus = Common.AccountsStatus.UnKnown Then
                    'set to Unknown
                    colAccountStatus.Add(Common.AccountsStatus.UnKnown.ToString)
                ElseIf lngMaskedAccountStatus = Common.AccountsStatus.AccessDenied Then
                    'set to AccessDenied
                    colAccountStatus.Add(Common.AccountsStatus.AccessDenied.ToString)
                Else
                    ' Account is expired.
                    If ((lngMaskedAccountStatus And Common.AccountsStatus.Expired) = Common.AccountsStatus.Expired) Then
                        colAccountStatus.Add(Common.AccountsStatus.Expired.ToString)
                    End If
                    ' Account is disabled.
                    If ((lngMaskedAccountStatus And Common.AccountsStatus.Disabled) = Common.AccountsStatus.Disabled) Then
                        colAccountStatus.Add(Common.AccountsStatus.Disabled.ToString)
                    End If
                    ' Account is inactive.
                    If ((lngMaskedAccountStatus And Common.AccountsStatus.Inactive) = Common.AccountsStatus.Inactive) Then
                        ' FromFileTime(0) is the value IsAccountInActive passes back for an
                        ' account that never logged on. It is shown as "Never" rather than as a
                        ' date.
                        If InactiveLastLogOn = DateTime.FromFileTime(0) Then
                            LastlogonString = "Never"
                        Else
                            LastlogonString = InactiveLastLogOn.ToString
                        End If
                        strLastlogon = "(" & "Last Logon=" & Space(1) & LastlogonString & ")"
                        Dim strInactive As String = Common.AccountsStatus.Inactive.ToString & strLastlogon
                        colAccountStatus.Add(strInactive)
                    End If
                End If
                ' A mask of 0, or an exception, yields String.Empty.
                If colAccountStatus.Count > 0 Then
                    strAccountStatus = EVRENOManager60.Support.DataUtilities.ConvertToCSV(colAccountStatus, False)
                    Return strAccountStatus
                End If
            Catch ex As Exception
                'Write this exception to log file
                DirectoryUtilities.WriteToLog(Err.Number, ex.Message, strModuleName, "ParseAccountMasks")
            End Try
            strAccountStatus = String.Empty
            Return strAccountStatus
        End Function

        ''' <summary></summary>
        ''' <param name="LastLogon"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetAccountStatus(Optional ByRef LastLogon As DateTime = Nothing) As Integer Implements DirectoryConstants.IAccountStatus.GetAccountStatus
            ' Starts at 0. Each flag is added at most once, so += gives the same result as Or,
            ' provided the flags are distinct bits.
            Dim lngMaskedAccountStatus As Integer
            Try
                If _blnGetADObjectFailed = False Then
                    If String.Compare(_strADObjectClass, "user", True) = 0 OrElse _
                                String.Compare(_strADObjectClass, "computer", True) = 0 Then
                        Dim blnIsAccountExpired As EVRENOManager60.Support.Common.Triad
                        Dim isAccountDisabled As EVRENOManager60.Support.Common.Triad
                        Dim isAtiveLastLogon As EVRENOManager60.Support.Common.Triad
                        ' All three checks run against the entry before it is disposed below.
                        ' Moving the disposal earlier would make them read a released entry.
                        blnIsAccountExpired = IsAccountExpired()
                        isAccountDisabled = Me.IsAccountDisabled()
                        isAtiveLastLogon = IsAccountInActive(LastLogon)
                        If blnIsAccountExpired = Common.Triad.Yes Then
                            lngMaskedAccountStatus += Common.AccountsStatus.Expired
                        End If
                        If isAccountDisabled = Common.Triad.Yes Then
                            lngMaskedAccountStatus += Common.AccountsStatus.Disabled
                        End If
                        If isAtiveLastLogon = Common.Triad.Yes Then
                            lngMaskedAccountStatus += Common.AccountsStatus.Inactive
                        End If
                        ' When this holds, any flags added above are replaced by AccessDenied.
                        If (blnIsAccountExpired And isAccountDisabled And isAtiveLastLogon) = Common.Triad.Undetermined Then
                            lngMaskedAccountStatus = Common.AccountsStatus.AccessDenied
                        End If
                    Else
                        'If we do not get valid schema 
                        lngMaskedAccountStatus = Common.AccountsStatus.AccessDenied
                    End If
                Else
                    'If we do not have valid AD object
                    lngMaskedAccountStatus = Common.AccountsStatus.UnKnown
                End If
                ' The entry is released here, and the string overload goes through this method
                ' too. Either overload therefore ends the entry's use.
                If Not _ObjectDirectoryEntry Is Nothing Then
                    _ObjectDirectoryEntry.Dispose()
                End If
                Return lngMaskedAccountStatus
            Catch ex As Exception
                DirectoryUtilities.WriteToLog(Err.Number, ex.Message, strModuleName, "GetAccountStatus-Actual method")
                ' Nothing in an Integer function returns 0, which BuildStatusText renders as an
                ' empty string.
                Return Nothing
            End Try
        End Function

        ''' <summary></summary>
        ''' <param name="MaskedAccountStatus"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetAccountStatus(ByVal IsConvertToString As Boolean, Optional ByRef MaskedAccountStatus As Integer = 0) As String Implements DirectoryConstants.IAccountStatus.GetAccountStatus

            Dim strADAccountStatus As String
            Dim LastLoginDate As DateTime

            Try
                ' LastLoginDate is filled only when the account is inactive. BuildStatusText reads
                ' it only under the Inactive flag.
                Dim lngMaskedAccountStatus As Integer = GetAccountStatus(LastLoginDate)
                ' Handed back ByRef so callers get both the mask and its text from one directory
                ' query.
                MaskedAccountStatus = lngMaskedAccountStatus
                strADAccountStatus = BuildStatusText(lngMaskedAccountStatus, LastLoginDate)
                Return strADAccountStatus
            Catch ex As Exception
                'Write this exception to log file
                DirectoryUtilities.WriteToLog(Err.Number, ex.Message, strModuleName, "GetAccountStatus")
            End Try

            strADAccountStatus = String.Empty
            Return strADAccountStatus
        End Function

        ''' <summary>Checks whether the account is disabled or not</summary>
        ''' <returns>Triad enumeration value</returns>
        Public Function IsAccountDisabled() As EVRENOManager60.Support.Common.Triad Implements DirectoryConstants.IAccountStatus.IsAccountDisabled
            Try
                Dim ADObjectUserControlFlagsProp As Object = Nothing
                Dim ADObjectUserControlFlags As Integer
                Dim ErrorDescription As String
                'If Getting _userControlAccountFlags from _blnGetADObjectFailed
                'Then throw Evreno error "Access Demied" instead of throwing unsupported interface or other property specific messages

                If MelteRio.DirectoryServiceUtilities.GetPropertyResultsForDirectoryEntry(_ObjectDirectoryEntry, _
                        New String() {"userAccountControl"}, ADObjectUserControlFlagsProp, False) = True Then
                    ' A successful fetch with no value is treated as the binding identity lacking
                    ' read access. It is recorded under "userAccountControl" and yields
                    ' Indeterminate.
                    If Not ADObjectUserControlFlagsProp Is Nothing Then

                        ADObjectUserControlFlags = CInt(ADObjectUserControlFlagsProp)

                        ' Bit 2 of userAccountControl is the account-disabled flag.
                        If (ADObjectUserControlFlags And 2) = 2 Then
                            ' UserControl Is Disabled
                            Return Common.Triad.Yes
                        Else
                            ' UserControl Is enabled
                            Return Common.Triad.No
                        End If
                    Else
                        ' Names the binding user, falling back to the current session identity
                        ' when no explicit user name was given.
                        ErrorDescription = "Access Denied for the account " & DirectoryUtilities.Quotes(IIf(String.IsNullOrEmpty(_objectUserName), My.User.Name, _objectUserName)) & " on the account " & _ObjectDirectoryEntry.Properties("cn").Value
                        FillErrorBag("userAccountControl", ErrorDescription)
                        DirectoryUtilities.WriteToLog(Err.Number, "userAccountControl - " & ErrorDescription, strModuleName, "IsAccountDisabled")
                        Return Common.Triad.Undetermined
                    End If
                End If
            Catch ex As Exception
                DirectoryUtilities.WriteToLog(Err.Number, ex.Message, strModuleName, "IsAccountDisabled")
                Return Common.Triad.Undetermined
            End Try

        End Function

        ''' <summary>Checks whether the account is expired or not</summary>
        ''' <returns>Triad enumeration value</returns>
        Public Function IsAccountExpired() As EVRENOManager60.Support.Common.Triad Implements DirectoryConstants.IAccountStatus.IsAccountExpired
            Try
                Dim ADAccountExpiryProp As Object = Nothing
                Dim ADAccountexpiry As Long
                Dim ADTodayDate As Long
                Dim AccountExpiryDate As DateTime
                Dim tADAccountExpiryProp As System.Type
                Dim ErrorDescription As String

                If MelteRio.DirectoryServiceUtilities.GetPropertyResultsForDirectoryEntry(_ObjectDirectoryEntry, _
                        New String() {"accountExpires"}, ADAccountExpiryProp, False) = True Then

                    If Not ADAccountExpiryProp Is Nothing Then
                        'for user object accountExpires type should be integer,which can be parsed to Datetime 
                        'in computer object accountExpires type should be integer 
                        'if we are getting accountExpires,Cint or CDate will convert the returning value.
                        ADAccountExpiryProp = ActiveDirectoryObjectParser.Parse(ADAccountExpiryProp, System.DirectoryServices.ActiveDirectory.ActiveDirectorySyntax.Int64, True, Nothing)
                        If Not ADAccountExpiryProp Is Nothing Then
                            tADAccountExpiryProp = ADAccountExpiryProp.GetType
                            Select Case tADAccountExpiryProp
                                'incase of computer the value is long
                                Case GetType(Long)
                                    ' Long.MaxValue in accountExpires means the account never
                                    ' expires.
                                    If ADAccountExpiryProp = Long.MaxValue Then
                                        'means account never expires.
                                        Return Common.Triad.No
                                        'Else account is expired.
                                    End If
                                Case GetType(DateTime)
                                    'in time date format represents account is expired or not
                                    'if account is  never expired then date value is empty or NULL 
                                    'this value may be any thing like 1}/1/1601,as Date is vartype and so its set to min value which is 1/1/01
                                    'if date is empty then below condition returns true
                                    AccountExpiryDate = CDate(ADAccountExpiryProp)
                                    ' Both years are read as "no expiry set". 1601 is the FILETIME
                                    ' zero point.
                                    If (AccountExpiryDate.Year = 1970 Or AccountExpiryDate.Year = 1601) Then
                                        'if account expires property is set Not to expire
                                        Return Common.Triad.No
                                    Else
                                        ' Comparing yyyyMMdd as integers ignores the time of day.
                                        ' An account expiring later today still counts as not
                                        ' expired.
                                        ADTodayDate = CLng(Date.Now.ToString("yyyyMMdd"))
                                        ADAccountexpiry = CLng(AccountExpiryDate.ToString("yyyyMMdd"))
                                        'if account is expired 
                                        If ADAccountexpiry < ADTodayDate Then
                                            Return Common.Triad.Yes
                                        Else
                                            Return Common.Triad.No
                                        End If
                                    End If
                            End Select
                        End If
                    Else
                        ' Same access-denied handling as in IsAccountDisabled, keyed
                        ' "accountExpires".
                        ErrorDescription = "Access Denied for the account " & DirectoryUtilities.Quotes(IIf(String.IsNullOrEmpty(_objectUserName), My.User.Name, _objectUserName)) & " on the account " & _ObjectDirectoryEntry.Properties("cn").Value
                        FillErrorBag("accountExpires", ErrorDescription)
                        DirectoryUtilities.WriteToLog(Err.Number, "accountExpires - " & ErrorDescription, strModuleName, "IsAccountExpired")
                        Return Common.Triad.Undetermined
                    End If
                End If
            Catch ex As Exception
                DirectoryUtilities.WriteToLog(Err.Number, ex.Message, strModuleName, "IsAccountExpired")
                Return Common.Triad.Undetermined
            End Try

        End Function

        ''' <summary>Checks whether the account is inactive or not</summary>
        ''' <returns>Triad enumeration value</returns>
        ''' <remarks> 
        ''' This property is based on object's last logon date.
        ''' If object's last logon date is earlier than the inactive threshold date.
        ''' For accounts created recently and an account never logged on
        ''' value of lastlogon propertyFromFileTime(0) is returned. ( 1/1/1601)
        ''' </remarks>
        Public Function IsAccountInActive(Optional ByRef LastLogon As DateTime = Nothing) As EVRENOManager60.Support.Common.Triad Implements DirectoryConstants.IAccountStatus.IsAccountInActive
            Dim tADAccountExpiryProp As DateTime
            Dim obj As Object = Nothing
            Try
                'get latest last logon date from all dcs.

                If MelteRio.DirectoryServiceUtilities.GetLatestDateFromDCsForLargeIntegerType(_arrDCList, "lastLogon", _ObjectDirectoryEntry.Properties("distinguishedName").Value, _objectUserName, _objectPassword, obj) = True Then
                    tADAccountExpiryProp = CDate(obj)
                    ' A 1601 year means never logged on. The comparison is strict, so a logon
                    ' exactly at the threshold counts as active.
                    Dim LstlogonFromList As Boolean
                    'if lastlogon equals 1/1/1601 or Lastlogon is earlier than inactivity threshold date.
                    LstlogonFromList = tADAccountExpiryProp.Year = 1601 OrElse tADAccountExpiryProp < InactiveThresholdDate

                    If LstlogonFromList Then
                        ' Written only on the inactive path. Otherwise the caller's LastLogon is
                        ' left unchanged.
                        LastLogon = CDate(obj)
                        Return Common.Triad.Yes
                    Else
                        'if lastlogon later than inactivity threshold date.
                        Return Common.Triad.No
                    End If

                End If
            Catch aNullEx As ArgumentNullException
                ' These two exceptions are recorded in the error bag without being logged, unlike
                ' the general catch below.
                FillErrorBag("LastLogon", aNullEx.Message)
                Return Common.Triad.Undetermined
            Catch aUnAuthEx As UnauthorizedAccessException
                FillErrorBag("LastLogon", aUnAuthEx.Message)
                Return Common.Triad.Undetermined
            Catch ex As Exception
                'Write this exception to log file
                DirectoryUtilities.WriteToLog(Err.Number, ex.Message, strModuleName, "IsAccountInActive")
                FillErrorBag("LastLogon", ex.Message)
                Return Common.Triad.Undetermined
            End Try
        End Function

        Public Property InactiveThresholdDate() As DateTime Implements DirectoryConstants.IAccountStatus.InactiveThresholdDate
            Get
                Return _InactiveThresholdDate
            End Get
            Set(ByVal value As DateTime)
                _InactiveThresholdDate = value
            End Set
        End Property

        ''' <summary>
        ''' The first argument is the key (an attribute name). A repeat error for the same key is
        ''' appended. Example: "A" then "B" gives "A. B".
        ''' </summary>
        Private Sub FillErrorBag(ByVal ErrorDescription As String, ByVal ErrorInfo As String) Implements DirectoryConstants.IAccountStatus.FillErrorBag
            Try
                If _objectStatusErrorBag Is Nothing Then _objectStatusErrorBag = New Dictionary(Of String, String)
                If Not _objectStatusErrorBag.ContainsKey(ErrorDescription) Then
                    _objectStatusErrorBag.Add(ErrorDescription, ErrorInfo)
                Else
                    _objectStatusErrorBag(ErrorDescription) &= ". " & ErrorInfo
                End If
            Catch ex As Exception
                DirectoryUtilities.WriteToLog(Err.Number, ex.Message, strModuleName, "FillErrorBag")
            End Try
        End Sub

        ''' <summary>
        ''' True once any error is recorded, until Dispose clears the bag.
        ''' </summary>
        Public ReadOnly Property IsExceptionOccured() As Boolean Implements DirectoryConstants.IAccountStatus.IsExceptionOccured
            Get
                Return Not (_objectStatusErrorBag Is Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Returns the live dictionary itself, so changes by the caller affect this object.
        ''' </summary>
        Public Function GetErrorDetails() As Dictionary(Of String, String) Implements DirectoryConstants.IAccountStatus.GetErrorDetails
            If IsExceptionOccured = True Then
                Return _objectStatusErrorBag
            Else
                Return Nothing
            End If
        End Function

        Public Function IsAccountUnknown() As Boolean Implements DirectoryConstants.IAccountStatus.IsAccountUnknown
            Try
                'check for valid adsobject
                'if adsobject null then get ads object from ADS Path.
                If _blnUseLookUp = True Then
                    Dim AccountName As String = String.Empty
                    'if not get AD Object From AD Path method gives user name from SID
                    If DirectoryUtilities.ConvertSIDToAccountName(New System.Security.Principal.SecurityIdentifier(_strObjectSID), _strcurrentDCName, AccountName) Then
                        Return False
                    Else
                        Return True
                    End If
                End If
                ' RefreshCache forces the actual bind (Mono has no NativeObject). A
                ' DirectoryServicesCOMException here means the object cannot be resolved.
                _ObjectDirectoryEntry.RefreshCache()

                Return False
            Catch ex As System.DirectoryServices.DirectoryServicesCOMException
                Return True
            Catch ex As Exception
                DirectoryUtilities.WriteToLog(Err.Number, ex.Message, strModuleName, "IsAccountUnknown")
                Return True
            End Try
        End Function

        ''' <summary>
        ''' Reflects only the constructor's result, not later checks.
        ''' </summary>
        Public ReadOnly Property IsUnknown() As Boolean Implements DirectoryConstants.IAccountStatus.IsUnknown
            Get
                Return _blnGetADObjectFailed
            End Get
        End Property

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            Try
                If Not Me.disposedValue Then
                    If disposing Then
                        If Not _ObjectDirectoryEntry Is Nothing Then
                            _ObjectDirectoryEntry.Dispose()
                        End If
                    End If

                    ' Cleared even when disposing is False.
                    _ObjectDirectoryEntry = Nothing
                    Me.disposedValue = True
                    ' Dropping the bag makes IsExceptionOccured report False afterwards.
                    _objectStatusErrorBag = Nothing
                End If
            Catch ex As Exception
                DirectoryUtilities.WriteToLog(Err.Number, ex.Message, strModuleName, "Dispose")
            End Try
        End Sub

#Region " IDisposable Support "
        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
                Dispose(True)
                GC.SuppressFinalize(Me)
            Catch ex As Exception
                DirectoryUtilities.WriteToLog(Err.Number, ex.Message, strModuleName, "Dispose - Implements IDisposable.Dispose")
            End Try
        End Sub
#End Region

    End Class

End Namespace
