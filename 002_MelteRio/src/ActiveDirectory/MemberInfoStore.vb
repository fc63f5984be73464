' Keeps the results of a group-membership scan in two collections: an ordered list of non-group
' members that callers read back one copy at a time, and a keyed table of nested groups whose
' processing state can be set and queried by distinguished name. AddMemberInfo sends each incoming
' account to one collection or the other by its account kind. Reading requires OpenMemberInfoEnum
' first; its handle is then passed back to GetNextMemberInfoItem on every call. Only one
' enumeration exists at a time, because its base value lives in a single field.
Option Strict Off
Option Explicit On

Namespace ActiveDirectory
Friend Class MemberInfoStore
	
	
	''' <summary>
	''' Ordered, unkeyed list of non-group members; it is read by 1-based position during
	''' enumeration.
	''' </summary>
	Private m_MemberInfoCol As Collection
	''' <summary>
	''' Group entries keyed by lowercased distinguished name, so each group is stored at most once;
	''' the state methods work only on this collection.
	''' </summary>
	Private m_MemberLookupCol As Collection
	''' <summary>
	''' Base value of the current enumeration. It is zero when no enumeration is active, and
	''' GetNextMemberInfoItem also sets it back to zero at the end of the list.
	''' </summary>
	Private m_lMemberInfoEnumHandle As Double
	
	''' <summary>
	''' Returns True when an item was stored. A group returns False if a group with the same
	''' distinguished name is already in the lookup table. Several of the group-related parameters,
	''' such as SIDs and GUIDs, are not kept for group entries.
	''' </summary>
	Public Function AddMemberInfo(ByRef strMemberName As String, ByRef strMemberDisplayName As String, ByRef strGroupName As String, ByRef strMemberSid As String, ByRef strMemberGuid As String, ByRef strMemberFqdn As String, ByRef strGroupSid As String, ByRef strGroupGuid As String, ByRef strGroupFqdn As String, ByRef strMemberDistinguishedName As String, ByRef strSubGroupMemberName As String, ByRef StateValue As GroupMemberInfo.AccountState2, ByRef AccountTypeValue As GroupMemberInfo.AccountKind, ByVal strMemberType As String, ByVal strMemberLogonName As String, ByVal strMemberPre2000LogonName As String, ByVal strMemberInitials As String) As Object
		' Errors are swallowed; a failed Add leaves bAdded False when it fails before the
		' assignment.
		On Error Resume Next
		
		Dim bAdded As Boolean
		
		If Not m_MemberInfoCol Is Nothing Then
			' Handle groups seperately:
			If (AccountTypeValue = GroupMemberInfo.AccountKind.acctTypeGroup) Then
				' A group entry keeps only the name, display name, parent group name,
				' distinguished name and state.
				bAdded = AddGroupMemberInfo(strMemberName, strMemberDisplayName, strGroupName, strMemberDistinguishedName, StateValue)
			Else
				Dim oMemberItem As GroupMemberInfo
				oMemberItem = New GroupMemberInfo
				oMemberItem.GroupName = strGroupName
				oMemberItem.GroupSid = strGroupSid
				oMemberItem.GroupGuid = strGroupGuid
				oMemberItem.GroupFqdn = strGroupFqdn
                oMemberItem.AccountName = strMemberName
                oMemberItem.AccountDisplayName = strMemberDisplayName
				oMemberItem.AccountSid = strMemberSid
				oMemberItem.AccountGuid = strMemberGuid
				oMemberItem.AccountFqdn = strMemberFqdn
				oMemberItem.AccountType = strMemberType
				oMemberItem.AccountDistinguishedName = strMemberDistinguishedName
				oMemberItem.AccountLogonName = strMemberLogonName
                oMemberItem.AccountPre2000LogonName = strMemberPre2000LogonName
                oMemberItem.AccountInitials = strMemberInitials
                oMemberItem.AccountState = StateValue
                oMemberItem.SubGroupMember = strSubGroupMemberName
				m_MemberInfoCol.Add(oMemberItem)
				bAdded = True
			End If
		End If
		
		' Clears any error so the caller does not see a stale Err value left by the swallowed
		' error handling.
		Err.Clear()
		
		AddMemberInfo = bAdded
	End Function
	
	Private Function AddGroupMemberInfo(ByRef strMemberName As String, ByRef strMemberDisplayName As String, ByRef strGroupName As String, ByRef strMemberDistinguishedName As String, ByRef StateValue As GroupMemberInfo.AccountState2) As Object
		On Error Resume Next
		
		Dim bAdded As Boolean
		
		If Not m_MemberLookupCol Is Nothing Then
			Dim oMemberItem As GroupMemberInfo
			Dim strKey As String
			' Lowercasing makes the key independent of case, so "CN=Sales" and "cn=sales" count as
			' the same group.
			strKey = LCase(strMemberDistinguishedName)
			
			' Group already in lookup collection ?
			Err.Clear()
			' Reading a missing key raises an error. Err.Number is the only test used here to tell
			' whether the group is already present.
			oMemberItem = CType(m_MemberLookupCol.Item(strKey), GroupMemberInfo)
			If Err.Number <> 0 Then
				oMemberItem = New GroupMemberInfo
				oMemberItem.AccountName = strMemberName
				oMemberItem.AccountDisplayName = strMemberDisplayName
				oMemberItem.GroupName = strGroupName
				oMemberItem.AccountDistinguishedName = strMemberDistinguishedName
				oMemberItem.AccountState = StateValue
				m_MemberLookupCol.Add(oMemberItem, strKey)
				
				
				bAdded = True
			Else
				bAdded = False
			End If
		End If
		
		Err.Clear()
		
		AddGroupMemberInfo = bAdded
	End Function
	
	''' <summary>
	''' Returns True when the group was found. Passing the Closed state removes the entry instead of
	''' storing that state, so a later GetAccountState on it reports Unknown and AddGroupMemberInfo
	''' would accept it again.
	''' </summary>
	Public Function SetAccountState(ByRef strAccountDistinguishedName As String, ByVal StateValue As GroupMemberInfo.AccountState2) As Boolean
		On Error Resume Next
		Dim bFound As Boolean
		bFound = False
		If Not (IsNothing(Trim(strAccountDistinguishedName))) Then
			If Not m_MemberLookupCol Is Nothing Then
				Dim oMemberItem As GroupMemberInfo
				Dim strKey As String
				strKey = LCase(strAccountDistinguishedName)
				Err.Clear()
				oMemberItem = CType(m_MemberLookupCol.Item(strKey), GroupMemberInfo)
				If Err.Number = 0 Then
					If Not StateValue = GroupMemberInfo.AccountState2.acctStateClosed Then
						oMemberItem.AccountState = StateValue
					Else
						' remove from collection of pending accounts
						m_MemberLookupCol.Remove(strAccountDistinguishedName)
					End If
					bFound = True
				End If
			End If
		End If
		
		SetAccountState = bFound
	End Function
	
	''' <summary>
	''' StateValue separates three outcomes: Invalid when no lookup was attempted, Unknown when the
	''' name is not stored, and otherwise the stored state, with a True return.
	''' </summary>
	Public Function GetAccountState(ByRef strAccountDistinguishedName As String, ByRef StateValue As GroupMemberInfo.AccountState2) As Boolean
		On Error Resume Next
		Dim bFound As Boolean
		bFound = False
		StateValue = GroupMemberInfo.AccountState2.acctStateInvalid
		If Not (IsNothing(Trim(strAccountDistinguishedName))) Then
			If Not m_MemberLookupCol Is Nothing Then
				Dim oMemberItem As GroupMemberInfo
				Dim strKey As String
				strKey = LCase(strAccountDistinguishedName)
				Err.Clear()
				oMemberItem = CType(m_MemberLookupCol.Item(strKey), GroupMemberInfo)
				If Err.Number = 0 Then
					StateValue = oMemberItem.AccountState
					bFound = True
				Else
					StateValue = GroupMemberInfo.AccountState2.acctStateUnknown
				End If
			End If
		End If
		
		GetAccountState = bFound
	End Function
	
	''' <summary>
	''' Starts a new enumeration and replaces any base value left from an earlier one. It returns
	''' False with iHandle -1 when there are no members.
	''' </summary>
	Public Function OpenMemberInfoEnum(ByRef iHandle As Double) As Boolean
		iHandle = -1
		
		Dim bEnabled As Boolean
		
		bEnabled = False
		If Not m_MemberInfoCol Is Nothing Then
			If m_MemberInfoCol.Count > 0 Then
				m_lMemberInfoEnumHandle = CreateHandle
				iHandle = m_lMemberInfoEnumHandle
				bEnabled = True
			End If
		End If
		
		OpenMemberInfoEnum = bEnabled
	End Function
	
	''' <summary>
	''' The handle carries the position as an offset from the base. Example: base 50 and three
	''' items; the first call sees 50-50+1=1, returns a copy of item 1 and sets iHandle to 51. After
	''' item 3, iHandle is 53, so the next call computes 4, which is greater than the count of 3.
	''' That call returns Nothing and sets the handle to -1 and the base to 0. Later calls keep
	''' returning Nothing until the enumeration is opened again.
	''' </summary>
	Public Function GetNextMemberInfoItem(ByRef iHandle As Double) As GroupMemberInfo
		Dim oMemberItemClone As GroupMemberInfo
		Dim iOrdinalPos As Double
		
		oMemberItemClone = Nothing
		
		If Not m_MemberInfoCol Is Nothing Then
			If m_MemberInfoCol.Count > 0 Then
				' Check for the validity of the handle.
				If Not iHandle = -1 And m_lMemberInfoEnumHandle > 0 Then
					iOrdinalPos = ExtractOrdinalPosition(iHandle, m_lMemberInfoEnumHandle)
					iOrdinalPos = iOrdinalPos + 1
					
					If iOrdinalPos >= 1 And iOrdinalPos <= m_MemberInfoCol.Count Then
						' Clone the collection item.
						CopyMemberItemObjects(oMemberItemClone, CType(m_MemberInfoCol.Item(iOrdinalPos), GroupMemberInfo))
						
						iHandle = AppendOrdinalPosition(iOrdinalPos, m_lMemberInfoEnumHandle)
					Else
						' Reset the Enumeration Handle of this particular
						' instance of the collection.
						iHandle = -1
						m_lMemberInfoEnumHandle = 0
					End If
				End If
			End If
		End If
		
		GetNextMemberInfoItem = oMemberItemClone
	End Function
	
	''' <summary>
	''' Does nothing when the source is Nothing, so in that case the destination keeps its current
	''' value, which is Nothing when called from GetNextMemberInfoItem.
	''' </summary>
	Private Sub CopyMemberItemObjects(ByRef oDestMemberItem As GroupMemberInfo, ByRef oSrcMemberItem As GroupMemberInfo)
		If Not oSrcMemberItem Is Nothing Then
			oDestMemberItem = New GroupMemberInfo
			oDestMemberItem.GroupName = oSrcMemberItem.GroupName
			oDestMemberItem.GroupFqdn = oSrcMemberItem.GroupFqdn
			oDestMemberItem.GroupGuid = oSrcMemberItem.GroupGuid
			oDestMemberItem.GroupSid = oSrcMemberItem.GroupSid
            oDestMemberItem.AccountDisplayName = oSrcMemberItem.AccountDisplayName
			oDestMemberItem.AccountName = oSrcMemberItem.AccountName
			oDestMemberItem.AccountSid = oSrcMemberItem.AccountSid
			oDestMemberItem.AccountGuid = oSrcMemberItem.AccountGuid
			oDestMemberItem.AccountFqdn = oSrcMemberItem.AccountFqdn
			oDestMemberItem.AccountType = oSrcMemberItem.AccountType
			oDestMemberItem.AccountLogonName = oSrcMemberItem.AccountLogonName
			oDestMemberItem.AccountPre2000LogonName = oSrcMemberItem.AccountPre2000LogonName
			oDestMemberItem.AccountInitials = oSrcMemberItem.AccountInitials
			oDestMemberItem.AccountDistinguishedName = oSrcMemberItem.AccountDistinguishedName
			oDestMemberItem.AccountState = oSrcMemberItem.AccountState
			oDestMemberItem.SubGroupMember = oSrcMemberItem.SubGroupMember
		End If
	End Sub
	
	''' <summary>
	''' The sum is at least 1, because Month is never below 1. This keeps the base above zero, which
	''' GetNextMemberInfoItem requires.
	''' </summary>
	Private Function CreateHandle() As Short
		CreateHandle = Month(Now) + Hour(Now) + Minute(Now) + Second(Now)
	End Function
	
	Private Function AppendOrdinalPosition(ByVal lngOrdinalPosition As Double, ByVal lngGroupHandle As Double) As Double
		AppendOrdinalPosition = lngOrdinalPosition + lngGroupHandle
	End Function
	
	Private Function ExtractOrdinalPosition(ByVal lngOrdinalPosition As Double, ByVal lngGroupHandle As Double) As Double
		ExtractOrdinalPosition = lngOrdinalPosition - lngGroupHandle
	End Function
	
	''' <summary>
	''' Removing index 1 until Count reaches zero empties both collections but keeps them usable. An
	''' active enumeration then ends at its next call, since the count is zero.
	''' </summary>
	Public Sub RemoveAll()
        If Not (m_MemberInfoCol Is Nothing) Then
            While (m_MemberInfoCol.Count > 0)
                m_MemberInfoCol.Remove(1)
            End While
        End If


        If Not (m_MemberLookupCol Is Nothing) Then
            While (m_MemberLookupCol.Count > 0)
                m_MemberLookupCol.Remove(1)
            End While
        End If
    End Sub
	
	''' <summary>
	''' Both collections are created here, so the Nothing checks in the other methods pass for any
	''' constructed instance.
	''' </summary>
	Public Sub New()
		m_MemberInfoCol = New Collection
		m_MemberLookupCol = New Collection
	End Sub
	
End Class
End Namespace
