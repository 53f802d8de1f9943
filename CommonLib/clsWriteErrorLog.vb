' Appends error entries to the log file named by the ErrorLogPath setting. Callers write from
' several threads, so writes are serialised; a failure to log is swallowed, never thrown back.
Imports System.Configuration
Imports System.IO

Public Class clsWriteErrorLog

    Private Shared ReadOnly objLogLock As New Object

    Public Shared Sub WriteLogFilethrd(ByVal strTitle As String, ByVal strStackTrace As String, ByVal iErrNumber As Integer, ByVal strMessage As String)
        Try
            Dim strLogPath As String = ConfigurationManager.AppSettings("ErrorLogPath")
            If String.IsNullOrEmpty(strLogPath) Then Exit Sub
            Dim strEntry As String = Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & strTitle & vbCrLf &
                "Error Number : " & iErrNumber & vbCrLf &
                "Message : " & strMessage & vbCrLf &
                "Stack Trace : " & strStackTrace & vbCrLf & vbCrLf
            SyncLock objLogLock
                Dim strFolder As String = Path.GetDirectoryName(Path.GetFullPath(strLogPath))
                Directory.CreateDirectory(strFolder)
                File.AppendAllText(strLogPath, strEntry)
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

End Class
