' Stand-in for classic ADO's ADODB.Command and its Parameters (Windows COM), reached through
' CreateObject. It runs its text on the connection's SQLite database (see JetEngine.vb), with "?"
' placeholders bound by position. Only the members the program calls.
Imports System.Runtime.InteropServices

Namespace ADODB
    <ProgId("ADODB.Command")>
    Public Class Command
        Private m_Connection As Connection
        Private ReadOnly m_Parameters As New Parameters()
        Private ReadOnly m_Properties As New Properties()

        Public Property CommandText As String = ""

        Public Property ActiveConnection As Object
            Get
                Return m_Connection
            End Get
            Set(ByVal value As Object)
                If TypeOf value Is String Then
                    m_Connection = New Connection()
                    m_Connection.Open(CStr(value))
                Else
                    m_Connection = CType(value, Connection)
                End If
            End Set
        End Property

        Public ReadOnly Property Properties As Properties
            Get
                Return m_Properties
            End Get
        End Property

        Public ReadOnly Property Parameters As Parameters
            Get
                Return m_Parameters
            End Get
        End Property

        Public Function CreateParameter(Optional ByVal Name As String = "", Optional ByVal Type As Integer = 0, Optional ByVal Direction As Integer = 1, Optional ByVal Size As Integer = 0, Optional ByVal Value As Object = Nothing) As Parameter
            ' Only Value is kept, and Name, Type, Direction and Size are dropped. ADO's Parameter
            ' carries all of them, so an output parameter or a typed value does not behave here as
            ' it would there.
            Return New Parameter() With {.Value = Value}
        End Function

        Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Parameters As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
            If m_Connection Is Nothing Then Throw New COMException("The connection cannot be used to perform this operation. It is either closed or invalid in this context.", Ado.JetEngine.adErrInvalidConnection)
            Dim lstValues As New List(Of Object)
            If TypeOf Parameters Is Array Then
                lstValues.AddRange(CType(Parameters, Object()))
            Else
                lstValues.AddRange(m_Parameters.Values)
            End If
            Return m_Connection.Execute(CommandText, lstValues, RecordsAffected, Options, m_Properties)
        End Function
    End Class

    Public Class Parameters
        Private ReadOnly m_List As New List(Of Parameter)

        Public Sub Append(ByVal Parameter As Parameter)
            m_List.Add(Parameter)
        End Sub

        Friend Function Values() As List(Of Object)
            Return m_List.Select(Function(p) p.Value).ToList()
        End Function
    End Class

    Public Class Parameter
        Public Property Value As Object
    End Class
End Namespace
