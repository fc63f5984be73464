Namespace Pelvera.Windows.Application.UI
    ''' <summary>
    ''' Moves a wizard through its views in the order they were registered, showing one at a time
    ''' in the container panel. A view is created once and kept, so going back shows it as left.
    ''' </summary>
    Public MustInherit Class NavigatorBase

        Protected mstrViewNames As New LinkedList(Of String)
        Private ReadOnly m_ContainerPanel As Global.System.Windows.Forms.Panel
        Private ReadOnly m_Views As New Dictionary(Of String, FormView)
        Private m_CurrentNode As LinkedListNode(Of String)
        Private m_IsWelcomeViewAttached As Boolean

        Public Event ViewActivated(ByVal sender As Object, ByVal e As ViewActivatedEventArgs)

        Public Sub New(ByVal containerPanel As Global.System.Windows.Forms.Panel)
            m_ContainerPanel = containerPanel
        End Sub

        ''' <summary>Registers the views, in the order they are shown.</summary>
        Protected MustOverride Sub Initialize()

        Protected MustOverride Function CreateFormView(ByVal viewName As String) As FormView

        Protected Sub RegisterView(ByVal viewName As String)
            mstrViewNames.AddLast(viewName)
        End Sub

        ''' <summary>True when the first view is a welcome page, which is not counted as a step.</summary>
        Public Property IsWelcomeViewAttached() As Boolean
            Get
                Return m_IsWelcomeViewAttached
            End Get
            Set(ByVal value As Boolean)
                m_IsWelcomeViewAttached = value
            End Set
        End Property

        Public ReadOnly Property CurrentView() As FormView
            Get
                If m_CurrentNode Is Nothing Then Return Nothing
                Return m_Views(m_CurrentNode.Value)
            End Get
        End Property

        Public ReadOnly Property NextViewName() As String
            Get
                If m_CurrentNode Is Nothing OrElse m_CurrentNode.Next Is Nothing Then Return String.Empty
                Return m_CurrentNode.Next.Value
            End Get
        End Property

        Public ReadOnly Property PreviousViewName() As String
            Get
                If m_CurrentNode Is Nothing OrElse m_CurrentNode.Previous Is Nothing Then Return String.Empty
                Return m_CurrentNode.Previous.Value
            End Get
        End Property

        ''' <summary>Registers the views and shows the first one.</summary>
        Public Sub StartNavigation()
            mstrViewNames.Clear()
            m_Views.Clear()
            Initialize()
            ShowView(mstrViewNames.First)
        End Sub

        ''' <summary>
        ''' "next" and "finish" validate and save the current view first; "back" does so only when
        ''' the view asks for it. Returns False when the view refuses.
        ''' </summary>
        Public Function Navigate(ByVal command As String) As Boolean
            Dim view As FormView = Me.CurrentView
            If view Is Nothing Then Return False
            Select Case command.ToLowerInvariant()
                Case "next"
                    If m_CurrentNode.Next Is Nothing OrElse Not view.Validate() Then Return False
                    view.Save()
                    ShowView(m_CurrentNode.Next)
                Case "back"
                    If m_CurrentNode.Previous Is Nothing Then Return False
                    Dim transition As IWizardViewTransition = TryCast(view, IWizardViewTransition)
                    If transition IsNot Nothing AndAlso transition.ValidateOnBack Then
                        If Not view.Validate() Then Return False
                        view.Save()
                    End If
                    ShowView(m_CurrentNode.Previous)
                Case "finish"
                    If Not view.Validate() Then Return False
                    view.Save()
                Case Else
                    Return False
            End Select
            Return True
        End Function

        ''' <summary>A view whose allowed transitions changed asks its host to read them again.</summary>
        Public Sub SendInvalidateRequest(ByVal view As FormView)
            If m_ContainerPanel.InvokeRequired Then
                m_ContainerPanel.Invoke(New Action(Of FormView)(AddressOf SendInvalidateRequest), view)
                Return
            End If
            If view Is Me.CurrentView Then OnViewActivated(view)
        End Sub

        Private Sub ShowView(ByVal node As LinkedListNode(Of String))
            Dim view As FormView = Nothing
            If Not m_Views.TryGetValue(node.Value, view) Then
                view = CreateFormView(node.Value)
                view.Navigator = Me
                view.Dock = Global.System.Windows.Forms.DockStyle.Fill
                m_Views.Add(node.Value, view)
            End If
            m_CurrentNode = node
            m_ContainerPanel.SuspendLayout()
            m_ContainerPanel.Controls.Clear()
            m_ContainerPanel.Controls.Add(view)
            m_ContainerPanel.ResumeLayout()
            view.Activate()
            OnViewActivated(view)
        End Sub

        Private Sub OnViewActivated(ByVal view As FormView)
            Dim index As Integer = 0
            Dim node As LinkedListNode(Of String) = mstrViewNames.First
            While node IsNot m_CurrentNode
                index += 1
                node = node.Next
            End While
            Dim steps As Integer = mstrViewNames.Count
            If m_IsWelcomeViewAttached Then steps -= 1
            RaiseEvent ViewActivated(Me, New ViewActivatedEventArgs(view, index, steps))
        End Sub
    End Class
End Namespace
