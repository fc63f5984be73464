' Declares an empty class that is registered for COM under the SiteLink_NET.SiteLink ProgId.
Imports System
<System.Runtime.InteropServices.ProgId("SiteLink_NET.SiteLink")> _
Public Class SiteLink

End Class
