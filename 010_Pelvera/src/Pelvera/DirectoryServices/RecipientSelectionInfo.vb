' Carries four separate string values (Name, ObjectDN, ObjectType, ObjectSid) through plain get
' and set properties. Nothing is checked or derived, so each value stays Nothing until it is
' assigned.
Imports System.DirectoryServices

Namespace Pelvera.DirectoryServices
Public Class RecipientSelectionInfo
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property
    Private m_Name As String
    ''' <summary>
    ''' Stored exactly as given, with no check of its format.
    ''' </summary>
    Public Property ObjectDN() As String
        Get
            Return m_ObjectDN
        End Get
        Set(value As String)
            m_ObjectDN = value
        End Set
    End Property
    Private m_ObjectDN As String
    Public Property ObjectType() As String
        Get
            Return m_ObjectType
        End Get
        Set(value As String)
            m_ObjectType = value
        End Set
    End Property
    Private m_ObjectType As String
    ''' <summary>
    ''' Kept as a String, so a caller must turn any other form into text before assigning it.
    ''' </summary>
    Public Property ObjectSid() As String
        Get
            Return m_ObjectSid
        End Get
        Set(value As String)
            m_ObjectSid = value
        End Set
    End Property
    Private m_ObjectSid As String

End Class
End Namespace
