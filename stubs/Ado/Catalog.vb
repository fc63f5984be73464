' Stand-in for ADOX.Catalog and ADOX.Table (Windows COM), reached through CreateObject. Create
' makes the Jet file as an empty SQLite database at the same path; Tables lists its tables (see
' JetEngine.vb). Only the members the program calls.
Imports System.Runtime.InteropServices

Namespace ADOX
    <ProgId("ADOX.Catalog")>
    Public Class Catalog
        Private m_Connection As ADODB.Connection

        Public Function Create(ByVal ConnectString As String) As Object
            Ado.JetEngine.CreateDatabase(ConnectString)
            m_Connection = New ADODB.Connection()
            m_Connection.Open(ConnectString)
            Return m_Connection
        End Function

        Public Property ActiveConnection As Object
            Get
                Return m_Connection
            End Get
            Set(ByVal value As Object)
                If TypeOf value Is String Then
                    m_Connection = New ADODB.Connection()
                    m_Connection.Open(CStr(value))
                Else
                    m_Connection = CType(value, ADODB.Connection)
                End If
            End Set
        End Property

        Public ReadOnly Property Tables As List(Of Table)
            Get
                Return Ado.JetEngine.TableNames(m_Connection.Database).Select(Function(s) New Table() With {.Name = s}).ToList()
            End Get
        End Property
    End Class

    <ProgId("ADOX.Table")>
    Public Class Table
        Public Property Name As String = ""

        Public ReadOnly Property Type As String
            Get
                Return "TABLE"
            End Get
        End Property
    End Class
End Namespace
