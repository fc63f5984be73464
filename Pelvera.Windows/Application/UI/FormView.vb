Namespace Pelvera.Windows.Application.UI
    ''' <summary>
    ''' One page of a wizard. The navigator creates it, sets Navigator, shows it in its panel and
    ''' calls Activate, Validate and Save as the user moves on.
    ''' </summary>
    Public Class FormView
        Inherits Global.System.Windows.Forms.UserControl

        Private ReadOnly m_ViewName As String
        Private m_Navigator As NavigatorBase
        Private m_IsDirty As Boolean
        Private m_Title As String = String.Empty
        Private m_Description As String = String.Empty
        Protected FormViewError As Global.System.Windows.Forms.ErrorProvider

        Public Sub New(ByVal viewName As String)
            MyBase.New()
            m_ViewName = viewName
            FormViewError = New Global.System.Windows.Forms.ErrorProvider()
            FormViewError.ContainerControl = Me
        End Sub

        Public ReadOnly Property ViewName() As String
            Get
                Return m_ViewName
            End Get
        End Property

        Public Property Navigator() As NavigatorBase
            Get
                Return m_Navigator
            End Get
            Friend Set(ByVal value As NavigatorBase)
                m_Navigator = value
            End Set
        End Property

        Public Property IsDirty() As Boolean
            Get
                Return m_IsDirty
            End Get
            Set(ByVal value As Boolean)
                m_IsDirty = value
            End Set
        End Property

        Public Property Title() As String
            Get
                Return m_Title
            End Get
            Set(ByVal value As String)
                m_Title = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return m_Description
            End Get
            Set(ByVal value As String)
                m_Description = value
            End Set
        End Property

        ''' <summary>Called each time the navigator shows the view; derived views load their settings here.</summary>
        Public Overridable Sub Activate()
        End Sub

        ''' <summary>True when the view's input may be saved: every control passes its own Validating handlers.</summary>
        Public Overridable Overloads Function Validate() As Boolean
            Return Me.ValidateChildren()
        End Function

        ''' <summary>The derived view copies its input into its settings first; the view is then clean.</summary>
        Public Overridable Sub Save()
            m_IsDirty = False
        End Sub
    End Class
End Namespace
