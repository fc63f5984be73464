Imports System.IO

Namespace Pelvera.Windows.Application.Logging
    ''' <summary>The application's error log; ActiveErrorLogWriter is the writer in use.</summary>
    Public NotInheritable Class ErrorLog

        ''' <summary>
        ''' The single writer that every caller of ActiveErrorLogWriter shares; because all writes
        ''' go through this one instance, its lock keeps lines from different threads from
        ''' interleaving.
        ''' </summary>
        Private Shared ReadOnly s_ActiveErrorLogWriter As New ErrorLogWriter()

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property ActiveErrorLogWriter() As ErrorLogWriter
            Get
                Return s_ActiveErrorLogWriter
            End Get
        End Property
    End Class

    ''' <summary>Appends one dated line per entry to ErrorLog.log in the folder ErrorLogPath.</summary>
    Public Class ErrorLogWriter

        Public Const LogFileName As String = "ErrorLog.log"
        ''' <summary>
        ''' Defaults to the folder of the running executable; a new ErrorLogPath takes effect on the
        ''' next write.
        ''' </summary>
        Private m_ErrorLogPath As String = Global.System.Windows.Forms.Application.StartupPath
        Private ReadOnly m_Lock As New Object()

        Public Property ErrorLogPath() As String
            Get
                Return m_ErrorLogPath
            End Get
            Set(ByVal value As String)
                m_ErrorLogPath = value
            End Set
        End Property

        Public Sub WriteToLog(ByVal moduleName As String, ByVal methodName As String, ByVal ParamArray details As String())
            SyncLock m_Lock
                ' This creates the folder on the first write to a new path and does nothing when
                ' the folder already exists.
                Directory.CreateDirectory(m_ErrorLogPath)
                ' Columns are tab separated: local time, module, method, then each detail in its
                ' own column. With no details, the line ends in a tab after the method name.
                File.AppendAllText(Path.Combine(m_ErrorLogPath, LogFileName), String.Format("{0:yyyy-MM-dd HH:mm:ss}" & vbTab & "{1}" & vbTab & "{2}" & vbTab & "{3}", DateTime.Now, moduleName, methodName, String.Join(vbTab, details)) & Environment.NewLine)
            End SyncLock
        End Sub
    End Class
End Namespace
