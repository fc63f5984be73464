' Saves and loads one shared Configuration object, which holds a single CommonAppDataPath string,
' as XML in ARKADCONFIGMANAGER.xml under the folder returned by
' Support.Common.CurrentPathofAppData. Deserialize first replaces ProductConfig with a fresh
' instance and then fills it from the file if the file exists. Serialize writes the current
' ProductConfig back to that file. Both swallow every exception, so callers get no sign that a
' read or write failed.
Imports System.IO
Imports System.Xml.Serialization

Public Class ProductConfiguration
    ''' <summary>
    ''' The XmlElement name fixes the tag in the file, so renaming the field alone keeps old files
    ''' readable only if this attribute stays.
    ''' </summary>
    <Serializable(), XmlRoot()> Public Class Configuration
        <XmlElement("CommonAppDataPath")> Public CommonAppDataPath As String
    End Class

    Public NotInheritable Class ConfigurationManager
        ''' <summary>
        ''' Shared state for the whole process; Deserialize replaces this instance rather than
        ''' updating it, so any reference held elsewhere goes stale after a reload.
        ''' </summary>
        Public Shared ProductConfig As New Configuration

        Private Sub New()
            'prevents any from initializing this class
        End Sub
        Public Shared Sub Serialize()
            Dim objStream As FileStream
            Dim objFormatter As XmlSerializer
            Dim FileName As String = String.Empty
            Try
                If Not ProductConfig Is Nothing Then
                    ' An existing file is opened with Truncate so the new XML fully replaces the
                    ' old content, and a missing one is made with CreateNew.
                    FileName = Path.Combine(Support.Common.CurrentPathofAppData(), "ARKADCONFIGMANAGER.xml")
                    'create file
                    objStream = New FileStream(FileName, If(IO.File.Exists(FileName), FileMode.Truncate, FileMode.CreateNew))
                    Using objStream
                        objFormatter = New XmlSerializer(GetType(Configuration))
                        objFormatter.Serialize(objStream, ProductConfig)
                        objStream.Close()
                    End Using
                End If
            Catch ex As Exception
                'Do not  throw exeption
            End Try
        End Sub
        Public Shared Sub Deserialize()
            Dim objStream As FileStream
            Dim SOAPformatter As XmlSerializer
            Dim FileName As String = String.Empty
            Try
                ' Reset before reading, so a missing or unreadable file leaves ProductConfig as a
                ' new instance with CommonAppDataPath Nothing rather than keeping earlier values.
                ProductConfig = New Configuration
                FileName = Path.Combine(Support.Common.CurrentPathofAppData(), "ARKADCONFIGMANAGER.xml")
                If (IO.File.Exists(FileName)) Then
                    'open file
                    objStream = New FileStream(FileName, FileMode.Open, FileAccess.Read)
                    Using objStream
                        SOAPformatter = Nothing

                        Try
                            SOAPformatter = New XmlSerializer(GetType(Configuration))
                            ProductConfig = DirectCast(SOAPformatter.Deserialize(objStream), Configuration)
                            objStream.Close()
                        Catch ex As Exception
                            'Do not  throw exeption
                        End Try
                    End Using
                End If
            Catch ex As Exception
                'Do not  throw exeption
            End Try
        End Sub
    End Class

End Class
