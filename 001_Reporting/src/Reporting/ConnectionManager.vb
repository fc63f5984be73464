' Keeps connection records (ReportPropertyStore objects) in a VB Collection keyed by the
' lowercased connection ID, so every add, lookup, update and remove lowercases its ID first.
' AddConnection inserts a record only when its ID is absent, then UpdateLastConnection files a
' copy of it under a fixed last-connection key; from the first successful add on, the collection
' holds that extra entry as well. GetInfo checks the ID and HasConnections, then routes the
' request to one private getter per property, and each getter returns a typed default when the ID
' is not found. Presence is tested by calling Collection.Item under On Error Resume Next and
' reading Err.Number, so Err.Clear must come before each probe.
Option Strict Off
Option Explicit On

Namespace Reporting
Friend Class ConnectionManager
    ''' <summary>
    ''' Key for the copy of the most recently added connection; it is lowercased before use and
    ''' shares the key space with ordinary connection IDs.
    ''' </summary>
    Private Const mCONNECTIONLASTCONNECTIONNAME As String = "@__EVRENO_LAST_CONNECTION__@"

    ''' <summary>
    ''' Created in New; its keys are lowercased connection IDs plus the last-connection key, and its
    ''' items are ReportPropertyStore records.
    ''' </summary>
    Private mConnections As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Empty until the first successful AddConnection, then the lowercased last-connection key.
    ''' </summary>
    Private mLastConnectionID As String

#Region "Connection Options"

    'This Enumaration Specifies the Connection Options
    Public Enum ConnectionOption
        ''' <summary>
        ''' Unknown (-1) is what GetConnectOption returns when the ID is not found; CurrentUser is 0
        ''' and SpecifiedUser is 1.
        ''' </summary>
        ConMGRConnectionOptionUnknown = -1
        ConMGRConnectionOptionCurrentUser
        ConMGRConnectionOptionSpecifiedUser
    End Enum

    'This Enumaration Specifies ConnectionStatus
    Public Enum ConnectionStatus
        ''' <summary>
        ''' Unknown (-1) is what GetConnectionStatus returns when the ID is not found; NotConnected
        ''' is 0 and Connected is 1.
        ''' </summary>
        ConMGRConnectionStatusUnknown = -1
        ConMGRConnectionStatusNotConnected
        ConMGRConnectionStatusConnected
    End Enum
    'This enumeration Defines Connection Object Property Names
    Public Enum ConnectionProperty
        ''' <summary>
        ''' Each member names one property of a record; CopyConnection transfers all eleven, while
        ''' GetInfo answers only nine and returns Nothing for ConnectionID and DCNameInputOption.
        ''' </summary>
        ConMGRPropertyDomainName
        ConMGRPropertyDNSDomainName
        ConMGRPropertyDCName
        ConMgrPropertyDNSDCName
        ConMGRPropertyUserName
        ConMGRPropertyPassword
        ConMGRPropertyConnectOption
        ConMGRPropertyConnectionStatus
        ConMGRPropertyLoginCanceled
        ConMGRPropertyConnectionID
        ConMGRPropertyDCNameInputOption
    End Enum
#End Region

#Region "Public Interface"
    ''' <summary>
    ''' Rewrites the ByRef ID in place to a lowercased ID that is not yet a key. The input comes
    ''' back only lowercased when the collection is empty or the ID is free; otherwise the suffixes
    ''' -1, -2 and so on are tried until Item fails. Example: with keys dc01 and dc01-1 present,
    ''' DC01 becomes dc01-2.
    ''' </summary>
    Public Sub GetUniqueConnectionID(ByRef strCurrentIDValue As String)
        On Error Resume Next
        strCurrentIDValue = LCase(strCurrentIDValue)

        Dim i As Short
        Dim flag As Boolean
        Dim strTempName As String

        ' With no entries any ID is unique, so the lowercased value stands.
        If HasConnections() = False Then
            Return
        End If

        Err.Clear()

        ' Item raises an error for an absent key; under On Error Resume Next that error is the
        ' signal that the ID is free.
        Dim objTempConnect As ReportPropertyStore = mConnections.Item(strCurrentIDValue)

        If Err.Number <> 0 Then
            Return
        End If

        flag = True
        strTempName = strCurrentIDValue
        i = 1

        ' Each pass builds from strTempName rather than the last candidate, so suffixes replace
        ' each other instead of stacking (dc01-2, not dc01-1-2).
        Do While (flag)

            strCurrentIDValue = String.Concat(strTempName, "-", CStr(i))
            ' A successful Item call does not reset Err, so it is cleared here to keep an older
            ' error from ending the loop early.
            Err.Clear()
            objTempConnect = mConnections.Item(strCurrentIDValue)
            If Err.Number <> 0 Then
                flag = False
            End If
            i = i + 1
        Loop

    End Sub

#End Region

#Region "IConnectionManager Implements"
    ''' <summary>
    ''' Stores the record under its own lowercased ConnectionID property and returns True only when
    ''' that key was absent. A duplicate, a Nothing record or a missing collection returns False and
    ''' leaves the collection unchanged.
    ''' </summary>
    Public Function AddConnection(ByRef objConnectAsInfo As ReportPropertyStore) As Boolean
        On Error Resume Next
        Dim strConnectionID As String
        Dim objConTempConnect As ReportPropertyStore

        AddConnection = False
        If objConnectAsInfo Is Nothing Then Return AddConnection
        If mConnections Is Nothing Then Return AddConnection

        strConnectionID = LCase(objConnectAsInfo.GetInfo(ConnectionProperty.ConMGRPropertyConnectionID))

        Err.Clear()
        'Check for Non-Empty ID and see if it already exist
        objConTempConnect = mConnections.Item(strConnectionID)

        ' An error from the probe means the key is free; a successful lookup means a duplicate, so
        ' nothing is added.
        If Err.Number <> 0 Then
            mConnections.Add(objConnectAsInfo, strConnectionID)
            ' Runs after the Add so that the last-connection copy matches the record just stored;
            ' it also replaces any earlier last-connection entry.
            UpdateLastConnection(objConnectAsInfo)
            AddConnection = True
        End If
        Err.Clear()
    End Function

    ''' <summary>
    ''' Removes by lowercased key; returns False for a blank ID, an empty collection, or a key that
    ''' Remove cannot find. Passing the last-connection key removes that entry too.
    ''' </summary>
    Public Function RemoveConnection(ByVal strConnectionID As String) As Boolean
        On Error Resume Next
        RemoveConnection = False

        If Len(Trim(strConnectionID)) = 0 Then Return RemoveConnection
        If HasConnections() = False Then Return RemoveConnection

        Err.Clear()

        mConnections.Remove(LCase(strConnectionID))

        If Err.Number = 0 Then
            RemoveConnection = True
        End If

        Err.Clear()
    End Function

    ''' <summary>
    ''' Replaces the entry under the lowercased ID with objConnectAsInfo, but only if the key
    ''' already exists; otherwise it returns False and adds nothing. The new record's own
    ''' ConnectionID property is neither checked nor changed.
    ''' </summary>
    Public Function UpdateConnectionInfo(ByVal strConnectionID As String, ByRef objConnectAsInfo As ReportPropertyStore) As Boolean

        On Error Resume Next
        Dim objTempConnect As ReportPropertyStore

        UpdateConnectionInfo = False

        If Len(Trim(strConnectionID)) = 0 Then Return UpdateConnectionInfo
        If HasConnections() = False Then Return UpdateConnectionInfo

        Err.Clear()

        objTempConnect = mConnections.Item(LCase(strConnectionID))

        If Err.Number = 0 Then
            ' Collection items cannot be reassigned by key, so replacement is a Remove followed by
            ' an Add under the same key; Add appends, so the entry moves to the end of the
            ' collection order.
            mConnections.Remove(LCase(strConnectionID))
            mConnections.Add(objConnectAsInfo, LCase(strConnectionID))
            UpdateConnectionInfo = True
        End If
        Err.Clear()

    End Function

    ''' <summary>
    ''' Starts with an empty collection and an empty last-connection ID.
    ''' </summary>
    Public Sub New()
        If mConnections Is Nothing Then mConnections = New Microsoft.VisualBasic.Collection
        mLastConnectionID = String.Empty
    End Sub

    ''' <summary>
    ''' The private getters share one pattern: look up the lowercased ID, return one property on
    ''' success and a default otherwise. They do not check that mConnections exists; within this
    ''' class only GetInfo calls them, after its HasConnections check.
    ''' </summary>
    Private Function GetDCName(ByVal strConnectionID As String) As Object
        On Error Resume Next
        Dim objConTempConnect As ReportPropertyStore
        Dim strDCName As Object

        strDCName = Nothing

        Err.Clear()

        objConTempConnect = mConnections.Item(LCase(strConnectionID))
        If Err.Number = 0 Then
            strDCName = objConTempConnect.GetInfo(ConnectionProperty.ConMGRPropertyDCName)
        End If
        Err.Clear()

        Return strDCName
    End Function

    ''' <summary>
    ''' Returns Nothing when the ID is not a key.
    ''' </summary>
    Private Function GetDomainName(ByVal strConnectionID As String) As Object
        On Error Resume Next
        Dim objConTempConnect As ReportPropertyStore

        Dim strDomainName As Object

        strDomainName = Nothing

        Err.Clear()

        objConTempConnect = mConnections.Item(LCase(strConnectionID))
        If Err.Number = 0 Then
            strDomainName = objConTempConnect.GetInfo(ConnectionProperty.ConMGRPropertyDomainName)
        End If
        Err.Clear()
        Return strDomainName
    End Function

#Region "GetInfo"

    Private Function GetDNSDCName(ByRef strConnectionID As String) As Object
        On Error Resume Next
        Dim objConTempConnect As ReportPropertyStore
        Dim strDNSDCName As Object

        strDNSDCName = Nothing

        Err.Clear()

        objConTempConnect = mConnections.Item(LCase(strConnectionID))
        If Err.Number = 0 Then
            strDNSDCName = objConTempConnect.GetInfo(ConnectionProperty.ConMgrPropertyDNSDCName)
        End If
        Err.Clear()
        Return strDNSDCName
    End Function

    Private Function GetDNSDomainName(ByRef strConnectionID As String) As Object
        On Error Resume Next
        Dim objConTempConnect As ReportPropertyStore
        Dim strDNSDomainName As Object

        strDNSDomainName = Nothing

        Err.Clear()

        objConTempConnect = mConnections.Item(LCase(strConnectionID))
        If Err.Number = 0 Then
            strDNSDomainName = objConTempConnect.GetInfo(ConnectionProperty.ConMGRPropertyDNSDomainName)
        End If
        Err.Clear()
        Return strDNSDomainName
    End Function

    ''' <summary>
    ''' Falls back to ConnectionStatus Unknown (-1) rather than Nothing, so the result can still be
    ''' compared against the enum.
    ''' </summary>
    Private Function GetConnectionStatus(ByRef strConnectionID As String) As Object
        On Error Resume Next
        Dim objConTempConnect As ReportPropertyStore
        Dim objConnectionStatus As Object

        objConnectionStatus = ConnectionStatus.ConMGRConnectionStatusUnknown

        Err.Clear()

        objConTempConnect = mConnections.Item(LCase(strConnectionID))
        If Err.Number = 0 Then
            objConnectionStatus = objConTempConnect.GetInfo(ConnectionProperty.ConMGRPropertyConnectionStatus)
        End If

        Err.Clear()
        Return objConnectionStatus

    End Function

    ''' <summary>
    ''' Falls back to ConnectionOption Unknown (-1) when the ID is not found.
    ''' </summary>
    Private Function GetConnectOption(ByRef strConnectionID As String) As Object
        On Error Resume Next
        Dim objConTempConnect As ReportPropertyStore
        Dim objConnectOption As Object

        objConnectOption = ConnectionOption.ConMGRConnectionOptionUnknown

        Err.Clear()

        objConTempConnect = mConnections.Item(LCase(strConnectionID))
        If Err.Number = 0 Then
            objConnectOption = objConTempConnect.GetInfo(ConnectionProperty.ConMGRPropertyConnectOption)
        End If
        Err.Clear()
        Return objConnectOption
    End Function

    ''' <summary>
    ''' Falls back to False, so a missing connection reads as not cancelled.
    ''' </summary>
    Private Function GetLoginCanceled(ByRef strConnectionID As String) As Object
        On Error Resume Next
        Dim objConTempConnect As ReportPropertyStore
        Dim objLoginCanceled As Object

        objLoginCanceled = False

        Err.Clear()

        objConTempConnect = mConnections.Item(LCase(strConnectionID))
        If Err.Number = 0 Then
            objLoginCanceled = objConTempConnect.GetInfo(ConnectionProperty.ConMGRPropertyLoginCanceled)
        End If

        Err.Clear()

        Return objLoginCanceled
    End Function

    ''' <summary>
    ''' Returns the password value as held in the record, or Nothing when the ID is not found.
    ''' </summary>
    Private Function GetPassword(ByRef strConnectionID As String) As Object
        On Error Resume Next
        Dim objConTempConnect As ReportPropertyStore
        Dim objPassword As Object

        objPassword = Nothing

        Err.Clear()

        objConTempConnect = mConnections.Item(LCase(strConnectionID))

        If Err.Number = 0 Then
            objPassword = objConTempConnect.GetInfo(ConnectionProperty.ConMGRPropertyPassword)
        End If
        Err.Clear()
        Return objPassword
    End Function

    Private Function GetUserName(ByRef strConnectionID As String) As Object
        On Error Resume Next
        Dim objConTempConnect As ReportPropertyStore
        Dim objUserName As Object

        objUserName = Nothing

        Err.Clear()

        objConTempConnect = mConnections.Item(LCase(strConnectionID))

        If Err.Number = 0 Then
            objUserName = objConTempConnect.GetInfo(ConnectionProperty.ConMGRPropertyUserName)
        End If
        Err.Clear()

        Return objUserName
    End Function

    ''' <summary>
    ''' Returns one property of the connection with the given ID. It returns Nothing for a blank ID,
    ''' an empty collection, or a property with no getter. This method has no error trap of its own;
    ''' each getter traps its own lookup failure. Example: asking for ConMGRPropertyConnectOption
    ''' with an unknown ID returns ConMGRConnectionOptionUnknown.
    ''' </summary>
    Public Function GetInfo(ByRef PropertyName As ConnectionProperty, ByRef strConnectionID As String) As Object

        Dim objReturn As Object
        If Len(Trim(strConnectionID)) = 0 Then
            ' Exit Function leaves the return value at its default, Nothing.
            Exit Function
        End If
        If HasConnections() = False Then
            Exit Function
        End If

        Select Case PropertyName
            Case ConnectionProperty.ConMGRPropertyDomainName
                objReturn = GetDomainName(strConnectionID)

            Case ConnectionProperty.ConMGRPropertyDCName
                objReturn = GetDCName(strConnectionID)

            Case ConnectionProperty.ConMGRPropertyUserName
                objReturn = GetUserName(strConnectionID)

            Case ConnectionProperty.ConMGRPropertyPassword
                objReturn = GetPassword(strConnectionID)

            Case ConnectionProperty.ConMGRPropertyConnectOption
                objReturn = GetConnectOption(strConnectionID)

            Case ConnectionProperty.ConMGRPropertyConnectionStatus
                objReturn = GetConnectionStatus(strConnectionID)

            Case ConnectionProperty.ConMGRPropertyLoginCanceled
                objReturn = GetLoginCanceled(strConnectionID)

            Case ConnectionProperty.ConMGRPropertyDNSDomainName
                objReturn = GetDNSDomainName(strConnectionID)

            Case ConnectionProperty.ConMgrPropertyDNSDCName
                objReturn = GetDNSDCName(strConnectionID)

            ' ConnectionID and DCNameInputOption land here, so they can only be read from the
            ' record obtained through GetConnectionObject or CloneConnection.
            Case Else
                objReturn = Nothing
        End Select
        Return objReturn

    End Function

#End Region

    ''' <summary>
    ''' True only when the collection exists and holds at least one entry; the last-connection copy
    ''' counts as an entry.
    ''' </summary>
    Private Function HasConnections() As Boolean
        HasConnections = False
        If mConnections Is Nothing Then
            Exit Function
        Else
            If mConnections.Count = 0 Then
                Exit Function
            Else
                HasConnections = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Hands back the stored record itself rather than a new store, so SetInfo calls on it change
    ''' the entry the manager holds. The output is set to Nothing first, so a False result never
    ''' leaves an earlier reference in place.
    ''' </summary>
    Public Function GetConnectionObject(ByRef strConnectionID As String, ByRef ReferenceToConnectionObject As ReportPropertyStore) As Boolean
        On Error Resume Next
        Dim objConTempConnect As ReportPropertyStore

        ReferenceToConnectionObject = Nothing

        GetConnectionObject = False

        If Len(Trim(strConnectionID)) = 0 Then Return GetConnectionObject
        If HasConnections() = False Then Return GetConnectionObject

        Err.Clear()
        objConTempConnect = mConnections.Item(LCase(strConnectionID))

        If Err.Number = 0 Then
            ReferenceToConnectionObject = objConTempConnect
            GetConnectionObject = True
        End If
        Err.Clear()
        Return GetConnectionObject
    End Function

    ''' <summary>
    ''' Builds a separate ReportPropertyStore holding every property of the stored record, including
    ''' its ConnectionID, so the clone carries the original's ID. The early Return Nothing exits
    ''' yield False, because Nothing converts to the Boolean default.
    ''' </summary>
    Public Function CloneConnection(ByVal strConnectionID As Object, ByRef objClonedConnection As ReportPropertyStore) As Boolean
        On Error Resume Next
        Dim objConTempConnect As ReportPropertyStore

        CloneConnection = False
        objClonedConnection = Nothing

        If Len(Trim(CStr(strConnectionID))) = 0 Then Return Nothing
        If HasConnections() = False Then Return Nothing

        Err.Clear()

        objConTempConnect = mConnections.Item(LCase(strConnectionID))

        If Err.Number = 0 Then
            CopyConnection(objClonedConnection, objConTempConnect)
            CloneConnection = True
        End If
        Return CloneConnection

    End Function

    ''' <summary>
    ''' Allocates NewConnect only when OldConnect exists; otherwise NewConnect is left as passed in,
    ''' which is why callers set it to Nothing first. Each value passes through a typed local, so
    ''' with Option Strict Off it is converted implicitly, for example the status to
    ''' ConnectionStatus and LoginCanceled to Boolean.
    ''' </summary>
    Private Sub CopyConnection(ByRef NewConnect As ReportPropertyStore, ByRef OldConnect As ReportPropertyStore)
        If OldConnect IsNot Nothing Then
            NewConnect = New ReportPropertyStore

            Dim strConnectionID As String
            Dim intStatus As ConnectionStatus
            Dim intOption As ConnectionOption
            Dim strDC As String
            Dim intDCInputOption As DomainSelectionInfo.DcNameInputOption
            Dim strDNSDCName As String
            Dim strDNSDomain As String
            Dim strDomainName As String
            Dim blnLoginCanceled As Boolean
            Dim strPassword As String
            Dim strUserName As String

            'Retrieve Connection Properties from Old Connection
            strConnectionID = OldConnect.GetInfo(ConnectionProperty.ConMGRPropertyConnectionID)
            intStatus = OldConnect.GetInfo(ConnectionProperty.ConMGRPropertyConnectionStatus)
            intOption = OldConnect.GetInfo(ConnectionProperty.ConMGRPropertyConnectOption)
            strDC = OldConnect.GetInfo(ConnectionProperty.ConMGRPropertyDCName)
            intDCInputOption = OldConnect.GetInfo(ConnectionProperty.ConMGRPropertyDCNameInputOption)
            strDNSDCName = OldConnect.GetInfo(ConnectionProperty.ConMgrPropertyDNSDCName)
            strDNSDomain = OldConnect.GetInfo(ConnectionProperty.ConMGRPropertyDNSDomainName)
            strDomainName = OldConnect.GetInfo(ConnectionProperty.ConMGRPropertyDomainName)
            blnLoginCanceled = OldConnect.GetInfo(ConnectionProperty.ConMGRPropertyLoginCanceled)
            strPassword = OldConnect.GetInfo(ConnectionProperty.ConMGRPropertyPassword)
            strUserName = OldConnect.GetInfo(ConnectionProperty.ConMGRPropertyUserName)

            'Set Connection Properties to New Connection
            NewConnect.SetInfo(ConnectionProperty.ConMGRPropertyConnectionID, strConnectionID)
            NewConnect.SetInfo(ConnectionProperty.ConMGRPropertyConnectionStatus, intStatus)
            NewConnect.SetInfo(ConnectionProperty.ConMGRPropertyConnectOption, intOption)
            NewConnect.SetInfo(ConnectionProperty.ConMGRPropertyDCName, strDC)
            NewConnect.SetInfo(ConnectionProperty.ConMGRPropertyDCNameInputOption, intDCInputOption)
            NewConnect.SetInfo(ConnectionProperty.ConMgrPropertyDNSDCName, strDNSDCName)
            NewConnect.SetInfo(ConnectionProperty.ConMGRPropertyDNSDomainName, strDNSDomain)
            NewConnect.SetInfo(ConnectionProperty.ConMGRPropertyDomainName, strDomainName)
            NewConnect.SetInfo(ConnectionProperty.ConMGRPropertyLoginCanceled, blnLoginCanceled)
            NewConnect.SetInfo(ConnectionProperty.ConMGRPropertyPassword, strPassword)
            NewConnect.SetInfo(ConnectionProperty.ConMGRPropertyUserName, strUserName)
        End If
    End Sub

    Private Sub SetLastConnectionID(ByVal strVal As String)
        mLastConnectionID = strVal
    End Sub

    ''' <summary>
    ''' Empty until the first successful AddConnection; afterwards it is always the lowercased
    ''' last-connection key, which GetInfo and GetConnectionObject accept like any other ID.
    ''' </summary>
    Public Function GetLastConnectionID() As String
        Return mLastConnectionID
    End Function

    ''' <summary>
    ''' Files a copy of the just-added record under the fixed last-connection key, with the copy's
    ''' ConnectionID rewritten to that key. The old copy is removed first because Collection.Add
    ''' raises an error on a duplicate key, so at most one such entry exists. Nothing is stored when
    ''' the argument is Nothing.
    ''' </summary>
    Private Sub UpdateLastConnection(ByRef objConnectAsInfo As ReportPropertyStore)
        Dim objLastConnection As ReportPropertyStore = Nothing

        CopyConnection(objLastConnection, objConnectAsInfo)

        If Not objLastConnection Is Nothing Then
            Dim strNewID As String
            strNewID = LCase(mCONNECTIONLASTCONNECTIONNAME)

            SetLastConnectionID(strNewID)
            ' Only the copy's ID changes; the record stored under its real ID keeps its own.
            objLastConnection.SetInfo(ConnectionProperty.ConMGRPropertyConnectionID, strNewID)

            ' On the first call no previous copy exists, and RemoveConnection just returns False.
            RemoveConnection(strNewID)

            Err.Clear()
            mConnections.Add(objLastConnection, strNewID)
        End If
        objLastConnection = Nothing
    End Sub

#End Region

End Class
End Namespace
