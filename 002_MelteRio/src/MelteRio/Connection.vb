' Empty class exposed to COM under a ProgId, with a parameterless constructor.
Option Strict Off
Option Explicit On


Namespace MelteRio
    <System.Runtime.InteropServices.ProgId("Connection_NET.Connection")>
    Public Class Connection
        Public Sub New()
        End Sub
    End Class
End Namespace
