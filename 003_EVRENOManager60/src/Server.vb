Imports System.Data.SqlTypes.SqlDateTime
Imports System.Net.IPAddress
Imports System.Net.Mail
Imports System.Net.Mime
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.runtime.serialization

#Region " Server Class "
''' <summary>
''' COM clients create this class by this ProgId, so changing it breaks them.
''' </summary>
<ProgId("Server_NET.Server")> _
Public Class Server

    ''' <summary>
    ''' COM creation requires a public parameterless constructor.
    ''' </summary>
    Public Sub New()
    End Sub

End Class

#End Region
