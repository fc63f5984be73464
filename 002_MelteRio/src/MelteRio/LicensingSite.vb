' Empty class exposed under a COM ProgId.
Namespace MelteRio
<System.Runtime.InteropServices.ProgId("LicensingSite_NET.LicensingSite")>
Public Class LicensingSite

    ''' <summary>
    ''' Creating the class by ProgId through COM needs this public parameterless constructor.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
End Namespace
