' Holds part of the Domain class and a small ActiveDirectory helper type. AddDelegatedTasks reads
' an access entry's CumulativeAccessMaskValue and appends a readable label to that entry's
' DelegatedTasks for each bit pattern it fully contains. RequestStop runs on the processing
' dialog's cancel event and only raises EndOfRecords, so stopping depends on code that reads that
' flag. FSMOFilterArrayIndexEnum names fixed array positions, and AceCache is a plain holder of
' per-user right flags and counters.
Namespace MelteRio

Partial Public Class Domain

    Public Sub New()

    End Sub

#Region "Internal Functions"

    ''' <summary>
    ''' Each test masks with a constant and compares to that same constant, so a label is added only
    ''' when every bit of the constant is set. For example, with 32769 a mask holding only one of
    ''' its bits adds nothing. Tests run in a fixed order, so labels are appended in this order. The
    ''' entry's own collection is changed, so the caller sees the labels on the object it passed in.
    ''' </summary>
    Private Sub AddDelegatedTasks(ByRef poACE As Global.ActiveDirectory.AccountAccessEntry)
        Dim Rights As String

        'account management rights on user objects
        If (poACE.CumulativeAccessMaskValue And 32769) = 32769 Then
            Rights = "Create, delete, and manage user accounts"
            poACE.DelegatedTasks.Add(Rights)
        End If

        'password management
        If (poACE.CumulativeAccessMaskValue And 6) = 6 Then

            Rights = "Reset user passwords and force password change at next logon"
            poACE.DelegatedTasks.Add(Rights)

        ElseIf (poACE.CumulativeAccessMaskValue And 4) = 4 Then

            Rights = "Reset user passwords on user accounts"
            poACE.DelegatedTasks.Add(Rights)
        End If

        'manage all user information
        If (poACE.CumulativeAccessMaskValue And 8) = 8 Then
            Rights = "Read all user information"
            poACE.DelegatedTasks.Add(Rights)
        End If

        'Modify the membership of a group
        If (poACE.CumulativeAccessMaskValue And 32) = 32 Then

            Rights = "Modify the membership of a group"
            poACE.DelegatedTasks.Add(Rights)
        End If

        'Join a computer to the domain
        If (poACE.CumulativeAccessMaskValue And 16384) = 16384 Then

            Rights = "Join a computer to the domain"
            poACE.DelegatedTasks.Add(Rights)
        End If

        'Manage Group Policy links
        If (poACE.CumulativeAccessMaskValue And 192) = 192 Then

            Rights = "Manage Group Policy links"
            poACE.DelegatedTasks.Add(Rights)
        End If

        'Generate Resultant Set of Policy (Planning)
        If (poACE.CumulativeAccessMaskValue And 256) = 256 Then

            Rights = "Generate Resultant Set of Policy (Planning)"
            poACE.DelegatedTasks.Add(Rights)
        End If

        'Generate Resultant Set of Policy (Logging)
        If (poACE.CumulativeAccessMaskValue And 512) = 512 Then

            Rights = "Generate Resultant Set of Policy (Logging)"
            poACE.DelegatedTasks.Add(Rights)
        End If


        'account management rights on inetOrgPerson objects
        If (poACE.CumulativeAccessMaskValue And 132096) = 132096 Then
            Rights = "Create, delete, and manage inetOrgPerson accounts"
            poACE.DelegatedTasks.Add(Rights)
        End If

        'password management on inetOrgPerson objects
        If (poACE.CumulativeAccessMaskValue And 6144) = 6144 Then

            Rights = "Reset inetOrgPerson passwords and force password change at next logon"
            poACE.DelegatedTasks.Add(Rights)

        End If

        'read inetOrgPerson information
        If (poACE.CumulativeAccessMaskValue And 8192) = 8192 Then
            Rights = "Read all inetOrgPerson information"
            poACE.DelegatedTasks.Add(Rights)
        End If

    End Sub


    ''' <summary>
    ''' Runs whenever the processing dialog raises onReportCollectionCanceled. It ends nothing
    ''' directly; it only sets EndOfRecords to True.
    ''' </summary>
    Private Sub RequestStop() Handles objProcessingDlg.onReportCollectionCanceled
        EndOfRecords = True
    End Sub

#End Region

#Region "Public_Enum"

    ''' <summary>
    ''' Values 0 through 4 are explicit, so each member can be used directly as an index into a
    ''' five-slot array.
    ''' </summary>
    Public Enum FSMOFilterArrayIndexEnum
        FSMOFilterArrayIndexRIDMaster = 0
        FSMOFilterArrayIndexPDCEmulator = 1
        FSMOFilterArrayIndexInfrastructureMaster = 2
        FSMOFilterArrayIndexSchemaMaster = 3
        FSMOFilterArrayIndexDomainNamingMaster = 4
    End Enum

#End Region

End Class

End Namespace

Namespace ActiveDirectory

#Region "clsADAccessRule"

''' <summary>
''' Fields start at their defaults (Nothing, False, 0) because the constructor sets nothing. Each
''' property reads and writes its field with no checks, so any value, including negative counts, is
''' kept as given.
''' </summary>
Friend Class AceCache
    Private _userName As String
    Private _extendedRightPresent As Boolean
    Private _readRightPresent As Boolean
    Private _writeRightPresent As Boolean

    Private _extendedRightCount As Integer
    Private _createRightCount As Integer
    Private _deleteRightCount As Integer

    Private _extendedRightPresentInACL As Boolean

    Public Sub New()


    End Sub

    ''' <summary>
    ''' None of the three counters is changed by this class; callers must set them.
    ''' </summary>
    Public Property ExtendedRightCount() As Integer
        Get
            Return _extendedRightCount
        End Get
        Set(ByVal Value As Integer)
            _extendedRightCount = Value
        End Set
    End Property

    Public Property CreateRightCount() As Integer
        Get
            Return _createRightCount
        End Get
        Set(ByVal Value As Integer)
            _createRightCount = Value
        End Set
    End Property

    Public Property DeleteRightCount() As Integer
        Get
            Return _deleteRightCount
        End Get
        Set(ByVal Value As Integer)
            _deleteRightCount = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return _userName
        End Get
        Set(ByVal Value As String)
            _userName = Value
        End Set
    End Property

    Public Property ExtendedRightPresent() As Boolean
        Get
            Return _extendedRightPresent
        End Get
        Set(ByVal Value As Boolean)
            _extendedRightPresent = Value
        End Set
    End Property

    Public Property ReadRightPresent() As Boolean
        Get
            Return _readRightPresent
        End Get
        Set(ByVal Value As Boolean)
            _readRightPresent = Value
        End Set
    End Property

    Public Property WriteRightPresent() As Boolean
        Get
            Return _writeRightPresent
        End Get
        Set(ByVal Value As Boolean)
            _writeRightPresent = Value
        End Set
    End Property

    ''' <summary>
    ''' This flag is separate from ExtendedRightPresent and is stored independently; setting one
    ''' never changes the other.
    ''' </summary>
    Public Property ExtendedRightPresentInACL() As Boolean
        Get
            Return _extendedRightPresentInACL
        End Get
        Set(ByVal Value As Boolean)
            _extendedRightPresentInACL = Value
        End Set
    End Property

End Class

#End Region

End Namespace
