Namespace Pelvera.Windows.Application.UI
    ''' <summary>Raised by the navigator when a view is shown or asks its host to refresh.</summary>
    Public Class ViewActivatedEventArgs
        Inherits EventArgs

        Private ReadOnly m_View As FormView
        Private ReadOnly m_CurrentStep As Integer
        Private ReadOnly m_MaxStep As Integer

        Public Sub New(ByVal view As FormView, ByVal currentStep As Integer, ByVal maxStep As Integer)
            m_View = view
            m_CurrentStep = currentStep
            m_MaxStep = maxStep
        End Sub

        Public ReadOnly Property View() As FormView
            Get
                Return m_View
            End Get
        End Property

        ''' <summary>Zero-based position of the view.</summary>
        Public ReadOnly Property CurrentStep() As Integer
            Get
                Return m_CurrentStep
            End Get
        End Property

        ''' <summary>Number of steps; a welcome view is not a step.</summary>
        Public ReadOnly Property MaxStep() As Integer
            Get
                Return m_MaxStep
            End Get
        End Property

        Public ReadOnly Property BannerDescription() As String
            Get
                If m_View Is Nothing Then Return String.Empty
                Return m_View.Description
            End Get
        End Property
    End Class
End Namespace
