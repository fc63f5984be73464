' Runs a directory search on one root path and then, if one is set, on a second path. It raises
' ResultFound once for each hit and SearchCompleted at the end. Callers set the properties first,
' because doSearch reads the credentials, PropertiesToLoad, PageSize and filters when it builds
' each DirectorySearcher. ISThreadStoped is a flag that another thread can set to end the run
' early. Errors inside a path's search are logged there, so SearchCompleted is still raised.
Imports System.DirectoryServices
Namespace App.AddressCheck

    Friend Class AdSearcher
        ''' <summary>
        ''' Raised synchronously on the searching thread, before the next result is read, so a slow
        ''' handler holds up the search.
        ''' </summary>
        Public Event ResultFound As SearchResultHandler
        Public Event SearchCompleted As SearchCompletedHandler
        Public Delegate Sub SearchResultHandler(ByVal result As SearchResult)
        Public Delegate Sub SearchCompletedHandler()
        Public Property IntegratedAuthentication() As Boolean
            Get
                Return m_IntegratedAuthentication
            End Get
            Set(ByVal value As Boolean)
                m_IntegratedAuthentication = value
            End Set
        End Property
        Private m_IntegratedAuthentication As Boolean
        Public Property UserID() As String
            Get
                Return m_UserID
            End Get
            Set(ByVal value As String)
                m_UserID = value
            End Set
        End Property
        Private m_UserID As String
        Public Property Password() As String
            Get
                Return m_Password
            End Get
            Set(ByVal value As String)
                m_Password = value
            End Set
        End Property
        Private m_Password As String

        Public Property PropertiesToLoad() As String()
            Get
                Return m_PropertiesToLoad
            End Get
            Set(ByVal value As String())
                m_PropertiesToLoad = value
            End Set
        End Property
        Private m_PropertiesToLoad As String()
        Public Property FilterString() As String
            Get
                Return m_FilterString
            End Get
            Set(ByVal value As String)
                m_FilterString = value
            End Set
        End Property
        Private m_FilterString As String
        Public Property PageSize() As Integer
            Get
                Return m_PageSize
            End Get
            Set(ByVal value As Integer)
                m_PageSize = value
            End Set
        End Property
        Private m_PageSize As Integer
        Public Property RootPath() As String
            Get
                Return m_RootPath
            End Get
            Set(ByVal value As String)
                m_RootPath = value
            End Set
        End Property
        Private m_RootPath As String
        ''' <summary>
        ''' Only read by this class, never reset. Once True, later StartSearch calls raise no
        ''' results and skip the second path until a caller sets it back to False.
        ''' </summary>
        Public Property ISThreadStoped() As Boolean
            Get
                Return m_ISThreadStoped
            End Get
            Set(ByVal value As Boolean)
                m_ISThreadStoped = value
            End Set
        End Property
        Private m_ISThreadStoped As Boolean = False
        Public Property AdditionalAdsPath() As String
            Get
                Return m_AdditionalAdsPath
            End Get
            Set(ByVal value As String)
                m_AdditionalAdsPath = value
            End Set
        End Property
        Private m_AdditionalAdsPath As String
        Public Property AdditionalAdsPathFilter() As String
            Get
                Return m_AdditionalAdsPathFilter
            End Get
            Set(ByVal value As String)
                m_AdditionalAdsPathFilter = value
            End Set
        End Property
        Private m_AdditionalAdsPathFilter As String

        Public Sub StartSearch()
            Try
                doSearch(RootPath, FilterString)
                ' The second search runs only when AdditionalAdsPath is non-empty and no stop was
                ' asked for. It uses AdditionalAdsPathFilter in place of FilterString.
                If Not String.IsNullOrEmpty(AdditionalAdsPath) And ISThreadStoped = False Then doSearch(AdditionalAdsPath, AdditionalAdsPathFilter)
                ' Raised even when the stop flag or a failed path cut the run short, so handlers
                ' cannot tell a full run from a partial one.
                RaiseEvent SearchCompleted()
            Catch ex As Exception
                ' The search runs on a thread of its own, so an error is logged rather than thrown
                ' out of the thread.
                DirectoryServicesHelper.WriteToLogFile("AdSearcher", "StartSearch", ex.Message, DirectoryServicesHelper.gErrorLogFileName, 0L)
            End Try
        End Sub
        ''' <summary>
        ''' The parameter shadows the RootPath field, so here m_RootPath is whichever path
        ''' StartSearch passed: RootPath or AdditionalAdsPath.
        ''' </summary>
        Private Sub doSearch(ByVal m_RootPath As String, ByVal aFilter As String)

            ' An error ends this path's search and is logged; StartSearch goes on.
            Dim m_DirectoryEntry As New DirectoryEntry(m_RootPath)
            Dim m_DirSearcher As DirectorySearcher = Nothing
            Dim m_Results As SearchResultCollection = Nothing
            Try


            ' UserID and Password are put on the entry only when IntegratedAuthentication is True.
            ' When it is False, the entry keeps its default credentials.
            If IntegratedAuthentication Then

                m_DirectoryEntry.Username = UserID
                m_DirectoryEntry.Password = Password

            End If
            m_DirSearcher = New DirectorySearcher(m_DirectoryEntry)
            m_DirSearcher.PropertiesToLoad.AddRange(Me.PropertiesToLoad)
            ' With the field's default of 0, paging stays off.
            m_DirSearcher.PageSize = Me.PageSize
            m_DirSearcher.Filter = aFilter
            m_Results = m_DirSearcher.FindAll()
            Dim m_ResultsEnumurator As IEnumerator = m_Results.GetEnumerator()

            Do While (m_ResultsEnumurator.MoveNext())
                Dim result As SearchResult = CType(m_ResultsEnumurator.Current, SearchResult)
                ' The flag is checked before each raise, so a stop takes effect between results.
                ' Disposal still runs after the loop exits.
                If ISThreadStoped = False Then
                    RaiseEvent ResultFound(result)
                Else
                    Exit Do
                End If
            Loop
            ' Runs only when the loop ends without an error. The Finally block disposes the
            ' collection, searcher and entry on every path.
            If TypeOf m_ResultsEnumurator Is IDisposable Then CType(m_ResultsEnumurator, IDisposable).Dispose()
            Catch ex As Exception
                DirectoryServicesHelper.WriteToLogFile("AdSearcher", "doSearch", ex.Message, DirectoryServicesHelper.gErrorLogFileName, 0L)
            Finally
                ' The collection and searcher are checked for Nothing because an exception can
                ' come before they exist.
                If m_Results IsNot Nothing Then m_Results.Dispose()
                If m_DirSearcher IsNot Nothing Then m_DirSearcher.Dispose()
                m_DirectoryEntry.Dispose()
            End Try

        End Sub
    End Class
End Namespace
