' Declares an empty class whose COM ProgId is set by an attribute.
Imports System
Imports System.configuration
Imports Microsoft.VisualBasic

<System.Runtime.InteropServices.ProgId("Connection_NET.Connection")> _
Public Class Connection
    Public Sub New()

    End Sub
End Class
