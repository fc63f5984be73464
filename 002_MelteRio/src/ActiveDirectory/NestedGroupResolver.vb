Option Explicit On

Imports System.Runtime.InteropServices
Imports MelteRio
Imports MelteRio.Group
Imports MelteRio.DirectoryServiceUtilities
Imports System.DirectoryServices.AccountManagement
Imports System.DirectoryServices
Namespace ActiveDirectory
''' <summary>
''' get nested group links and equations for particular group
''' </summary>
''' <remarks></remarks>
Friend Class NestedGroupResolver

#Region "private members"

    Private Const THIS_CLASS As String = "Group-NestedGroups"

    Private mcolDirectGroupSIDs As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Every group cn expanded so far; a group already here is skipped, even when reached through
    ''' another parent, which stops circular nesting from recursing forever. Cleared only when a
    ''' recursive descent returns to level 0.
    ''' </summary>
    Private mcolNestingChain As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Text placed between names in an equation; its length is cached in mintEquationLinkerLen for
    ''' trimming.
    ''' </summary>
    Private mstrEquationLinker As String
    Private mintEquationLinkerLen As Short
    ''' <summary>
    ''' Current path from the top-most direct group down to the group being examined;
    ''' FormNestedGroupEquation is given a copy of it.
    ''' </summary>
    Private mcolNestedGroupMembersEquation As List(Of String) = New List(Of String)

    'output
    Public mcolActualDirectGroupSIDs As List(Of String)
    ' Returns a collection of nested group links & equations

    Private mcolNestedGroupsLinksEquations As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))

    ' create nested group links collection
    ' create nested group equations collection

    Private mcolNestedGroupsEquationsCollection As List(Of List(Of String)) = New List(Of List(Of String))

    Private mstrTopMostGroupName As String = String.Empty
    ''' <summary>
    ''' 0 while iterating the caller's direct groups; raised by one for each recursive call.
    ''' </summary>
    Private mintLevel As Integer = 0

#End Region

#Region "properties"

    'Gives SIDs of Only those directgroups for which memberequations are generated. 
    Public Property ActualDirectGroupSIDs As List(Of String)
        Get
            Return mcolActualDirectGroupSIDs
        End Get
        Set
            mcolActualDirectGroupSIDs = Value
        End Set
    End Property

    'GETS linker from +/- to disp
    Public Property EquationLinker As String
        Get
            Return mstrEquationLinker
        End Get
        Set(value As String)
            mstrEquationLinker = value
            ' Set this before resolving. A Nothing value throws here, and a length above
            ' Short.MaxValue overflows CShort.
            mintEquationLinkerLen = CShort(mstrEquationLinker.Length)
        End Set
    End Property

#End Region

#Region "public methods"

    ''' <summary>
    ''' get the nested group links and equations for the sepecified nested linking group 
    ''' </summary>
    ''' <param name="DCname"></param>
    ''' <param name="UserName"></param>
    ''' <param name="PassWord"></param>
    ''' <param name="IndirectGroupMemberSID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNestedGroupsLinksEquations(ByVal DCname As String, ByVal UserName As String, ByVal PassWord As String,
                                                  ByVal IndirectGroupMemberSID As String, ByVal DirectGroupsSIDs As List(Of String)) As Dictionary(Of String, List(Of String))
        Dim colDireAttributesResults As Dictionary(Of String, Object)
        Dim strCn, strGroupType, strMemberOf As String
        Dim i As Integer
        Dim memberName As String
        Dim groupType As Integer
        Dim colMemberOfAttributeValues As Object
        Dim colGroupNames As List(Of String)
        Dim colMemberOfEquationForAGroup As Object
        Dim strMemberOfEquationForAGroup As String
        Dim ctr As Integer
        Dim strTopMostGroupAddedtoColl As String
        Dim tempNestedGroupEquation As String

        Try
            colDireAttributesResults = Nothing

            'MemberOf attributes value
            strMemberOf = "memberOf"
            strCn = "cn"
            strGroupType = "groupType"

            ' The list holds group SIDs: the caller's direct groups at level 0, and in deeper
            ' calls the memberOf SIDs of the parent group.
            For i = 0 To DirectGroupsSIDs.Count - 1

                memberName = String.Empty

                If DirectoryServiceUtilities.ConvertSIDToDesiredProperty(DirectGroupsSIDs(i), DCname,
                                                                         UserName,
                                                                         PassWord, New String() {strMemberOf, strCn, strGroupType}, colDireAttributesResults) Then
                    groupType = CInt(colDireAttributesResults(strGroupType))
                    ' Bit &H80000000 of groupType marks a security group; other groups are
                    ' skipped, and so are the groups above them.
                    If (groupType And &H80000000) = &H80000000 Then
                        memberName = CStr(colDireAttributesResults(strCn))

                        If Not mcolNestingChain.Contains(memberName) Then

                            ' the user added the master group to the nesting chain
                            mcolNestingChain.Add(memberName)

                            ' added to set the top most group
                            If mintLevel = 0 Then
                                mstrTopMostGroupName = memberName
                            End If
                            ' add the group to the current equation
                            mcolNestedGroupMembersEquation.Add(memberName)

                            ' memberOf lists the groups this group belongs to, so the walk moves
                            ' upward towards IndirectGroupMemberSID.
                            colMemberOfAttributeValues = colDireAttributesResults(strMemberOf)
                            'MemberOf attributes value


                            If colMemberOfAttributeValues IsNot Nothing Then
                                colGroupNames = New List(Of String)
                                colMemberOfEquationForAGroup = Nothing
                                strMemberOfEquationForAGroup = String.Empty

                                If colMemberOfAttributeValues.GetType() Is GetType(Object()) Then

                                    For ctr = 0 To colMemberOfAttributeValues.length - 1
                                        'MemberOf attributes value

                                        If DirectoryServiceUtilities.GetOtherPropertiesForDN(DCname,
                                                                                             UserName, PassWord,
                                                                                             CStr(colMemberOfAttributeValues(ctr)),
                                                                                             New String() {"objectSid"}, False,
                                                                                             colMemberOfEquationForAGroup, False) Then
                                            ' colGroupNames collects SIDs, not names, so it can be
                                            ' matched against IndirectGroupMemberSID.
                                            DirectoryUtilities.GetStringSID(colMemberOfEquationForAGroup, strMemberOfEquationForAGroup)

                                            ' created to get the sid of the members in the memberof
                                            colGroupNames.Add(strMemberOfEquationForAGroup)

                                        End If
                                    Next

                                ElseIf colMemberOfAttributeValues.GetType() Is GetType(String) Then
                                    'did this to fetch the group names which are in memberof
                                    If DirectoryServiceUtilities.GetOtherPropertiesForDN(DCname,
                                                                                         UserName, PassWord,
                                                                                         CStr(colMemberOfAttributeValues),
                                                                                         New String() {"objectSid"}, False,
                                                                                         colMemberOfEquationForAGroup, False) Then
                                        DirectoryUtilities.GetStringSID(colMemberOfEquationForAGroup, strMemberOfEquationForAGroup)
                                        colGroupNames.Add(strMemberOfEquationForAGroup)

                                    End If
                                End If

                                'look if the memberof collection contain the IndirectGroup
                                If colGroupNames.Contains(IndirectGroupMemberSID) Then

                                    tempNestedGroupEquation = String.Empty
                                    ' forms nested groups equations only if the colMemeberOf has the same SID as that of IndirectGroupMemberSID.
                                    ' eg 6 groups :Verlies,verlies06,verlies18,verlies22,verlies16,verlies11,verlies20
                                    ' Members = Verlies, verlies06 and  verlies18, verlies18 has no members.
                                    ' so from the memberof attribute of verlies18 verlies22 and 16 will be obtained 
                                    ' but from the memberof of verlies22= 11, 06,20 
                                    ' call the recursive function as long as colMemberof = IndirectGroupMemberSID
                                    ' if the memberof is not the same as IndirectGroupMemberSID then add the previous item into the dictionary and call the recursive procedure to traverse the rest of groups
                                    If DirectoryServiceUtilities.ConvertSIDToDesiredProperty(IndirectGroupMemberSID, DCname, UserName,
                                                                         PassWord, New String() {"cn"}, tempNestedGroupEquation) = False Then
                                        ' Without a readable cn the target still ends the
                                        ' equation, written as this text plus its SID.
                                        tempNestedGroupEquation = "Account Unknown " & IndirectGroupMemberSID
                                    End If
                                    'member should be added first to have it at the end of the equation
                                    mcolNestedGroupMembersEquation.Add(tempNestedGroupEquation)
                                    ' A copy of the list is passed, so the path stays intact and the
                                    ' equation holds the whole current path, ending in the target.
                                    strTopMostGroupAddedtoColl = FormNestedGroupEquation(New List(Of String)(mcolNestedGroupMembersEquation))
                                    mcolNestedGroupMembersEquation.Remove(tempNestedGroupEquation)
                                    mcolNestedGroupMembersEquation.Remove(memberName)
                                    ' One key per top-most direct group; each path found adds one
                                    ' equation to its list.
                                    If mcolNestedGroupsLinksEquations.ContainsKey(mstrTopMostGroupName) = False Then
                                        'creating top most group name as the first key
                                        mcolNestedGroupsLinksEquations.Add(mstrTopMostGroupName, New List(Of String) From {strTopMostGroupAddedtoColl})
                                    Else
                                        'adding and updating the equations collection of every key
                                        mcolNestedGroupsLinksEquations(mstrTopMostGroupName).Add(strTopMostGroupAddedtoColl)
                                    End If
                                Else
                                    ' call the function again
                                    mintLevel += 1
                                    ' The return value is dropped; nested calls report only
                                    ' through the shared dictionary, since the list they get is
                                    ' never mcolActualDirectGroupSIDs.
                                    GetNestedGroupsLinksEquations(DCname, UserName, PassWord, IndirectGroupMemberSID, colGroupNames)
                                    mcolNestedGroupMembersEquation.Remove(memberName)
                                    mintLevel -= 1
                                    ' added the below to remove the cn when the recursive function- call stack exits.
                                    If mintLevel = 0 Then
                                        ' Lets the next direct group revisit groups already seen
                                        ' under the previous one.
                                        mcolNestingChain.Clear()
                                    End If
                                End If
                            Else
                                ' With no memberOf the path is a dead end, so the group leaves the
                                ' current path.
                                mcolNestedGroupMembersEquation.Remove(memberName)
                            End If
                        End If
                    End If
                End If
            Next

            ' this happends when the recursive function is completed
            If mcolActualDirectGroupSIDs Is DirectGroupsSIDs Then

                GetNestedGroupsLinksEquations = mcolNestedGroupsLinksEquations
                Exit Function
            End If

        Catch ex As System.Exception
            ' A failing nested call is caught in that call, so its caller still goes on to restore
            ' mintLevel. This call then returns Nothing.
            DirectoryUtilities.WriteToLog(Err.Number, ex.Message, THIS_CLASS, "GetNestedGroupsLinksEquation")
        End Try

    End Function

#End Region

#Region "private methods"

    'this function traverses through the new nestedgroups equation collection with each time adding mcolNestedMembershipForAGrp into the collection.
    Private Function FormNestedGroupEquation(ByVal colNestedGroups As List(Of String)) As String

        Try
            Dim strEquationForALineItem As String
            If colNestedGroups Is Nothing OrElse colNestedGroups.Count < 1 Then
                Return String.Empty
            End If
            ' Each item goes in front of the text built so far, which reverses the order: [Top,
            ' Mid, Target] with linker "<" gives "Target < Mid < Top < " before trimming. The loop
            ' empties colNestedGroups, so the caller passes a copy.
            While Not colNestedGroups.Count = 0
                strEquationForALineItem = colNestedGroups(0) & Space(1) & mstrEquationLinker & Space(1) & strEquationForALineItem
                colNestedGroups.RemoveAt(0)
            End While
            ' Trim drops the final space and leaves the linker at the end. Cutting
            ' mintEquationLinkerLen characters removes the linker, and a second trim drops the
            ' space before it, so the example ends as "Target < Mid < Top".
            strEquationForALineItem = Trim(strEquationForALineItem)

            If Not String.IsNullOrEmpty(strEquationForALineItem) Then
                strEquationForALineItem = Trim(strEquationForALineItem.Remove(strEquationForALineItem.Length - mintEquationLinkerLen))
            End If
            Return (strEquationForALineItem)
        Catch ex As System.Exception

            ' Errors are logged, and the function then returns Nothing.
            DirectoryUtilities.WriteToLog(Err.Number, ex.Message, THIS_CLASS, "FormNestedGroupEquation")
        End Try

    End Function

#End Region

End Class
End Namespace
