' Caches Support.ContainerInfo objects in a VB Collection keyed by the lowercased
' DistinguishedName, so lookups, adds and removes match regardless of the letter case the caller
' uses. An add keeps the first object stored for a name and ignores later ones with the same name.
' GetContainerInfoCollection exposes the collection itself. Presence is tested by calling Item
' under On Error Resume Next and reading Err.Number.
Option Strict Off
Option Explicit On

Imports EVRENOManager60
Namespace Reporting
Friend Class ContainerInfoCache
    Private mCollection As Microsoft.VisualBasic.Collection
    Private ConstantValueString As Object


    ''' <summary>
    ''' Returns True with the cached object for the name. For a blank name, an empty cache or an
    ''' unknown name, it returns False with Nothing.
    ''' </summary>
    Public Function GetContainerInfoObject(ByVal strContainerDistinguishedName As String, ByRef ReferenceToContainerInfoObject As Support.ContainerInfo) As Boolean
        On Error Resume Next

        ReferenceToContainerInfoObject = Nothing
        GetContainerInfoObject = False

        Dim objContainerInfo As Support.ContainerInfo = Nothing

        If Len(Trim(strContainerDistinguishedName)) = 0 Then Return GetContainerInfoObject
        If mCollection Is Nothing Then Return GetContainerInfoObject
        If mCollection.Count = 0 Then Return GetContainerInfoObject

        Err.Clear()
        objContainerInfo = CType(mCollection.Item(LCase(strContainerDistinguishedName)), Support.ContainerInfo)
        If Err.Number = 0 Then
            ReferenceToContainerInfoObject = objContainerInfo
            GetContainerInfoObject = True
        End If

        Err.Clear()
        Return GetContainerInfoObject

    End Function

    ''' <summary>
    ''' Adds the object under its lowercased DistinguishedName only if that key is absent. It
    ''' returns False for Nothing or an existing key, and the object already cached stays in place.
    ''' </summary>
    Public Function AddContainerInfo(ByRef objContainerInfo As Support.ContainerInfo) As Boolean
        On Error Resume Next

        AddContainerInfo = False

        Dim objContainer As Support.ContainerInfo
        Dim strContainerDN As String

        If objContainerInfo Is Nothing Then Return AddContainerInfo
        If mCollection Is Nothing Then Return AddContainerInfo


        strContainerDN = LCase(objContainerInfo.DistinguishedName)
        Err.Clear()
        objContainer = mCollection.Item(strContainerDN)

        If Err.Number <> 0 Then
            Err.Clear()
            'Container does not exist in collection. so add it into collection
            mCollection.Add(objContainerInfo, strContainerDN)
            Dim strDomainName As String
            strDomainName = objContainerInfo.DomainName
            AddContainerInfo = True
        End If

        Return AddContainerInfo

    End Function

    Public Sub New()
        If mCollection Is Nothing Then mCollection = New Microsoft.VisualBasic.Collection
    End Sub

    ''' <summary>
    ''' Returns the cache's own collection, so changes made through it change the cache; items added
    ''' that way need lowercased names for the get and remove methods to find them.
    ''' </summary>
    Public Function GetContainerInfoCollection() As Microsoft.VisualBasic.Collection
        GetContainerInfoCollection = mCollection
    End Function

    ''' <summary>
    ''' Removes by lowercased name. The name is trimmed only for the blank check, so any surrounding
    ''' spaces stay in the key that is looked up.
    ''' </summary>
    Public Function RemoveContainerInfo(ByVal strContainerDistinguishedName As String) As Boolean
        On Error Resume Next

        RemoveContainerInfo = False

        If mCollection Is Nothing Then Return RemoveContainerInfo
        If mCollection.Count = 0 Then Return RemoveContainerInfo
        If String.IsNullOrEmpty(Trim(strContainerDistinguishedName)) = True Then Return RemoveContainerInfo

        Err.Clear()
        mCollection.Remove(LCase(strContainerDistinguishedName))

        If Err.Number = 0 Then
            RemoveContainerInfo = True
        Else
            RemoveContainerInfo = False
        End If

    End Function

End Class
End Namespace
