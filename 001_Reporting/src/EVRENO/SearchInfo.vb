' Describes what a search covers: a search type and scope as strings, a list of object names, and
' two separate collections of ContainerInfo selections. Each collection is created with the
' instance, so readers see empty collections until a caller adds to or replaces them.
Imports System
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Namespace EVRENO
Public Class SearchInfo

    Private strSearchType As String
    Public Property SearchType() As String
        Get
            Return strSearchType
        End Get
        Set(ByVal value As String)
            strSearchType = value
        End Set
    End Property

    Private colObjToSearch As List(Of String) = New List(Of String)
    Public Property ObjTOSearch() As List(Of String)
        Get
            Return colObjToSearch
        End Get
        Set(ByVal value As List(Of String))
            colObjToSearch = value
        End Set
    End Property

    ''' <summary>
    ''' Collection(Of T) has no AddRange or Sort, so callers add entries one at a time.
    ''' </summary>
    Private colSelectedObjInfo As New Collection(Of ContainerInfo)
    Public Property SelectedObjInfo() As Collection(Of ContainerInfo)
        Get
            Return colSelectedObjInfo
        End Get
        Set(ByVal value As Collection(Of ContainerInfo))
            colSelectedObjInfo = value
        End Set
    End Property

    Private _SearchScope As String
    Public Property SearchScope() As String
        Get
            Return _SearchScope
        End Get
        Set(ByVal value As String)
            _SearchScope = value
        End Set
    End Property


    ''' <summary>
    ''' Holds ContainerInfo items like SelectedObjInfo, but the two are kept separate and nothing
    ''' here copies between them.
    ''' </summary>
    Private colSelectedContainerInfo As New Collection(Of ContainerInfo)
    Public Property SelectedContainerInfo() As Collection(Of ContainerInfo)
        Get
            Return colSelectedContainerInfo
        End Get
        Set(ByVal value As Collection(Of ContainerInfo))
            colSelectedContainerInfo = value
        End Set
    End Property
End Class
End Namespace
