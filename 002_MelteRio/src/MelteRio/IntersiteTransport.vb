' Empty class exposed under a COM ProgId.
Namespace MelteRio
<System.Runtime.InteropServices.ProgId("IntersiteTransport_NET.IntersiteTransport")>
Public Class IntersiteTransport

    ''' <summary>
    ''' Creating the class by ProgId through COM needs this public parameterless constructor.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
End Namespace
