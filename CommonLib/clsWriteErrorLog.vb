' Writes the error log: each call appends one line, with the time and the values it is given, to
' ErrorLog.txt in the working folder. Calls from several threads are taken one at a time.
Imports System.IO
Public Class clsWriteErrorLog
    Private Shared ReadOnly _lock As New Object
    Public Const LogFileName As String = "ErrorLog.txt"
    Public Shared Sub WriteLogFilethrd(ByVal strTitle As String, ByVal strStackTrace As String, ByVal strErrNumber As String, ByVal strMessage As String, ByVal strValue1 As String, ByVal strValue2 As String, ByVal strValue3 As String)
        Dim strLine As String = String.Join(" | ", Now.ToString("yyyy-MM-dd HH:mm:ss.fff"), strTitle, strStackTrace, strErrNumber, strMessage, strValue1, strValue2, strValue3)
        SyncLock _lock
            File.AppendAllText(LogFileName, strLine & Environment.NewLine)
        End SyncLock
    End Sub
End Class
