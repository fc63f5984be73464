Namespace Pelvera.Windows.Application.UI
    ''' <summary>Something that reports the progress of a long-running process.</summary>
    Public Interface IProcessStatusUpdatable
        Sub OnProcessStatusUpdate(ByVal statusText As String)
        ''' <summary>
        ''' The percentage is passed through unchecked, since the args class accepts any integer.
        ''' </summary>
        Sub OnProcessStatusUpdate(ByVal statusText As String, ByVal percentageCompleted As Integer)
        ''' <summary>
        ''' Listeners receive the reporter as sender and the text and percentage in the args.
        ''' </summary>
        Event ProcessStatusUpdate(ByVal sender As Object, ByVal e As ProcessStatusUpdateEventArgs)
    End Interface

    ''' <summary>
    ''' This is an immutable payload whose fields are set only in the constructors.
    ''' </summary>
    Public Class ProcessStatusUpdateEventArgs
        Inherits EventArgs

        Private ReadOnly m_StatusText As String
        Private ReadOnly m_PercentageCompleted As Integer

        ''' <summary>
        ''' The text-only form leaves PercentageCompleted at 0, so a receiver cannot tell "no
        ''' percentage given" from 0%.
        ''' </summary>
        Public Sub New(ByVal statusText As String)
            m_StatusText = statusText
        End Sub

        Public Sub New(ByVal statusText As String, ByVal percentageCompleted As Integer)
            m_StatusText = statusText
            m_PercentageCompleted = percentageCompleted
        End Sub

        Public ReadOnly Property StatusText() As String
            Get
                Return m_StatusText
            End Get
        End Property

        Public ReadOnly Property PercentageCompleted() As Integer
            Get
                Return m_PercentageCompleted
            End Get
        End Property
    End Class
End Namespace
