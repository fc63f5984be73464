Imports EVRENOManager60.Support
Namespace Support
Public Class StatusUpdaterInfo

    ''' <summary>
    ''' Denotes the OverAllDescription which gives the information of which function is running now.
    ''' </summary>
    Public Property DefaultOverAllDescription As String
        Get
            Return strOverAllDescription
        End Get
        Set(ByVal value As String)
            strOverAllDescription = value
        End Set
    End Property

    Private strOverAllDescription As String

    Private strCurrentDescription As String

    Public Property DefaultCurrentDescription As String
        Get
            Return strCurrentDescription
        End Get
        Set(ByVal value As String)
            strCurrentDescription = value
        End Set
    End Property

    ''' <summary>
    ''' Denotes the object of the class where the callback function is to be executed.
    ''' </summary>
    Public Property DataCollectorObject As Object

    ''' <summary>
    ''' Denotes the callback procedure name. Should be public.
    ''' </summary>
    Public Property CallBackProcedureName As String

    ''' <summary>
    ''' Required to decide whether to use the Percent count method or marquee method.
    ''' </summary>
    Public Property StatusUpdaterType As Common.StatusUpdaterTypeEnum

    ''' <summary>
    ''' When False, the layout shrinks the dialog to 336x103 and disposes the cancel button.
    ''' </summary>
    Public Property IsCancelButtonNeeded As Boolean

    ''' <summary>
    ''' Decides whether the StatusUpdater should be displayed in synchronous or Asynchronous mode. 
    ''' By default it is Asynchronous mode.
    ''' </summary>
    Public Property ISSynchronousMode As Boolean

    Public Property ArgParams As Object()

End Class
End Namespace
