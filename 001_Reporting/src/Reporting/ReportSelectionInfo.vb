' Carries the choices from a report selection step: report ID, custom report name, target server,
' connection object ID, the chosen directory object's display and class names, a
' DomainSelectionInfo object and whether the dialog was canceled. The properties only store and
' return their fields. The constructor gives the display name, class name and custom report name
' String.Empty, sets the cancel flag to False and leaves the domain object as Nothing.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Namespace Reporting
Friend Class ReportSelectionInfo
    Private mvarDomainSelectionCancel As Boolean ' Variable used in Is Dialog Canceled property

    Private mvarCustomReportName As String
    Private mvarTargetServerName As String
    Private mvarConnectionObjectID As String
    Private mvarDomainSelectionInfoObject As DomainSelectionInfo
    Private mvarADObjectDisplayName As String
    Private mvarADObjectClassName As String
    Private mvarReportID As String

    Public Property ReportID() As String
        Get
            ReportID = mvarReportID
        End Get
        Set(ByVal Value As String)
            mvarReportID = Value
        End Set
    End Property

    Public Property DomainSelectionInfoObject() As DomainSelectionInfo
        Get
            DomainSelectionInfoObject = mvarDomainSelectionInfoObject
        End Get
        Set(ByVal Value As DomainSelectionInfo)
            mvarDomainSelectionInfoObject = Value
        End Set
    End Property

    Public Property CustomReportName() As String
        Get
            CustomReportName = mvarCustomReportName
        End Get
        Set(ByVal Value As String)
            mvarCustomReportName = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads False on a new instance and changes only when a caller sets it.
    ''' </summary>
    Public Property IsDialogCanceled() As Boolean
        Get
            IsDialogCanceled = mvarDomainSelectionCancel
        End Get
        Set(ByVal Value As Boolean)
            mvarDomainSelectionCancel = Value
        End Set
    End Property

    Public Property ADObjectDisplayName() As String
        Get
            ADObjectDisplayName = mvarADObjectDisplayName
        End Get
        Set(ByVal Value As String)
            mvarADObjectDisplayName = Value
        End Set
    End Property

    Public Property ADObjectClassName() As String
        Get
            ADObjectClassName = mvarADObjectClassName
        End Get
        Set(ByVal Value As String)
            mvarADObjectClassName = Value
        End Set
    End Property

    Public Property TargetServerName() As String
        Get
            TargetServerName = mvarTargetServerName
        End Get
        Set(ByVal Value As String)
            mvarTargetServerName = Value
        End Set
    End Property

    Public Property ConnectionObjectID() As String
        Get
            ConnectionObjectID = mvarConnectionObjectID
        End Get
        Set(ByVal Value As String)
            mvarConnectionObjectID = Value
        End Set
    End Property

    ''' <summary>
    ''' ReportID, TargetServerName and ConnectionObjectID are not set here, so they read Nothing
    ''' until assigned, unlike the three string properties given String.Empty below.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.mvarDomainSelectionCancel = False
        mvarCustomReportName = String.Empty
        mvarADObjectDisplayName = String.Empty
        ' Goes through the property setter, which only assigns mvarADObjectClassName, so the
        ' effect is the same as setting that field directly.
        ADObjectClassName = String.Empty
        mvarDomainSelectionInfoObject = Nothing
    End Sub
End Class
End Namespace
